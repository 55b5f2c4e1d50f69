Imports Microsoft.DirectX.Direct3D

' Runs Form1 as the program does: the default instance, shown, so that Form1_Load fills the
' DDS header templates and creates the device, and Dialog1 reads the same instance.
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Key As String = "TMtoImage_" & GetType(Form1).Assembly.GetName().Version.ToString(3)
    Private Form As Form1

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then Form.Close()
        Directory.Delete(Dir, True)
    End Sub

    Private Sub Start()
        Form = TMtoImage.My.MyProject.Forms.Form1
        Form.Show()
    End Sub

    Private Function WriteTm(ByVal name As String, ByVal width As Integer, ByVal height As Integer, ByVal sixteenBit As Boolean, ByVal data() As Byte) As String
        Dim head(75) As Byte
        BitConverter.GetBytes(width).CopyTo(head, 0)
        BitConverter.GetBytes(height).CopyTo(head, 4)
        head(16) = If(sixteenBit, 0, 1)
        File.WriteAllBytes(Path.Combine(Dir, name), head.Concat(data).ToArray())
        Return Path.Combine(Dir, name)
    End Function

    ' What Button1 and ComboBox1 leave behind: the dialog's file names and the chosen format.
    Private Sub Choose(ByVal format As String, ByVal ParamArray files() As String)
        GetType(FileDialog).GetField("fileNames", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Form.OpenFileDialog1, files)
        Form.MultiselectFile = files
        Form.ComboBox1.SelectedItem = format
    End Sub

    Private Shared ReadOnly Colours() As UShort = {&HFF00US, &HF0F0US, &HF00FUS, &H8421US}

    Private Function Write16Bit(ByVal name As String) As String
        Return WriteTm(name, 2, 2, True, Colours.SelectMany(Function(c) BitConverter.GetBytes(c)).ToArray())
    End Function

    <Fact()> _
    Public Sub StartRestoresTheSettingsAndCloseSavesWhatItShows()
        SaveSetting(Key, "Setting", "SaveFileType", "PNG")
        SaveSetting(Key, "Setting", "OpenDialogDir", Dir & "/")
        SaveSetting(Key, "Setting", "SaveRootFolder", Dir)
        Start()
        Assert.Equal("PNG", Form.ComboBox1.SelectedItem)
        Assert.Equal(Dir, Form.TextBox2.Text)
        Assert.Equal(Dir & "/", Form.OpenFileDialog1.InitialDirectory)
        Form.OpenFileDialog1.FileName = Dir & "/a.tm"
        Form.ComboBox1.SelectedItem = "HDR"
        Form.Close()
        Form = Nothing
        Assert.Equal("HDR", GetSetting(Key, "Setting", "SaveFileType"))
        Assert.Equal(Dir & "/", GetSetting(Key, "Setting", "OpenDialogDir"))
        Assert.Equal(Dir, GetSetting(Key, "Setting", "SaveRootFolder"))
    End Sub

    <Fact()> _
    Public Sub SixteenBitTmConvertsToPngWithItsColours()
        Start()
        Dim tm As String = Write16Bit("a.tm")
        Choose("PNG", tm)
        Form.ConvertMultiply({tm}, Dir)
        Assert.Equal(0, Form.IError)
        Using png As New Bitmap(Path.Combine(Dir, "a.png"))
            For i As Integer = 0 To 3
                Dim c As Integer = Colours(i)
                Assert.Equal(Color.FromArgb((c >> 12) * 17, (c >> 8 And 15) * 17, (c >> 4 And 15) * 17, (c And 15) * 17).ToArgb(), png.GetPixel(i Mod 2, i \ 2).ToArgb())
            Next
        End Using
    End Sub

    <Fact()> _
    Public Sub Dxt5TmConvertsToTgaWithItsColours()
        Start()
        ' Two 4x4 blocks, opaque: red and blue columns in turn, then all green.
        Dim red_blue() As Byte = {255, 255, 0, 0, 0, 0, 0, 0, &H0, &HF8, &H1F, &H0, &H44, &H44, &H44, &H44}
        Dim green() As Byte = {255, 255, 0, 0, 0, 0, 0, 0, &HE0, &H7, &H0, &H0, 0, 0, 0, 0}
        Dim tm As String = WriteTm("d.tm", 8, 4, False, red_blue.Concat(green).ToArray())
        Choose("TGA", tm)
        Form.ConvertMultiply({tm}, Dir)
        Using tga As Pfim.IImage = Pfim.Pfim.FromFile(Path.Combine(Dir, "d.tga"))
            Assert.Equal(8, tga.Width)
            For y As Integer = 0 To 3
                For x As Integer = 0 To 7
                    Dim bgra() As Byte = If(x >= 4, {0, 255, 0, 255}, If(x Mod 2 = 0, {0, 0, 255, 255}, New Byte() {255, 0, 0, 255}))
                    Assert.Equal(bgra, tga.Data.Skip(y * tga.Stride + x * 4).Take(4).ToArray())
                Next
            Next
        End Using
    End Sub

    <Fact()> _
    Public Sub FileTypeMapsTheNineEndingsInEitherCase()
        Start()
        For Each format As ImageFileFormat In [Enum].GetValues(GetType(ImageFileFormat))
            Assert.Equal(format, Form.FileType(Dir & "\x." & format.ToString.ToLower))
            Assert.Equal(format, Form.FileType(Dir & "\X." & format.ToString.ToUpper))
        Next
    End Sub

    <Fact()> _
    Public Sub BatchConvertsEveryFileShowingItsCounterAndStopsBeforeTheNextFile()
        Start()
        Dim files() As String = {Write16Bit("1.tm"), Write16Bit("2.tm"), Write16Bit("3.tm")}
        Choose("PNG", files)
        Dim shown As New List(Of Boolean)
        AddHandler Form.Label3.TextChanged, Sub() shown.Add(Form.Label3.Visible)
        Form.Label3.Visible = False
        Form.IsConverting = True
        Form.ConvertMultiply(files, Dir)
        Assert.Equal("3/3", Form.Label3.Text)
        Assert.Equal({True, True, True}, shown)
        Assert.Equal(3, Directory.GetFiles(Dir, "*.png").Length)

        For Each png As String In Directory.GetFiles(Dir, "*.png")
            File.Delete(png)
        Next
        Form.IsConverting = False
        Form.ConvertMultiply(files, Dir)
        Assert.Equal(1, Form.numAbort)
        Assert.Empty(Directory.GetFiles(Dir, "*.png"))
    End Sub

    <Fact()> _
    Public Sub UnreadableFileIsLoggedAndCountedAndTheBatchGoesOn()
        Start()
        Dim log As String = Application.CommonAppDataPath & "/error.log"
        Dim before As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        Dim files() As String = {WriteTm("bad.tm", 64, 64, True, New Byte(7) {}), Write16Bit("good.tm")}
        Choose("PNG", files)
        Form.IsConverting = True
        Form.ConvertMultiply(files, Dir)
        Assert.Equal(1, Form.IError)
        Dim block As String = File.ReadAllText(log).Substring(before)
        Assert.Contains("DirectX: 0009000", block)
        Assert.Contains("Int: " & Dir & "\bad.png", block)
        Assert.True(File.Exists(Path.Combine(Dir, "good.png")))
        Assert.False(File.Exists(Path.Combine(Dir, "bad.png")))
    End Sub

    <Fact()> _
    Public Sub DialogReportsAFinishedAndAStoppedBatch()
        Start()
        Dim files() As String = {Write16Bit("1.tm"), WriteTm("bad.tm", 64, 64, True, New Byte(7) {})}
        Choose("TGA", files)
        Form.IsConverting = True
        Form.ConvertMultiply(files, Dir)
        Dim report As String = ShowReport()
        Assert.Contains("Время конвертации: " & Form.DeltaTime & " мс", report)
        Assert.Contains("Не сконвертировано файлов: 1", report)
        Assert.Contains("error.log", report)
        Assert.DoesNotContain("Остановлено", report)

        Form.IsConverting = False
        Form.ConvertMultiply(files, Dir)
        report = ShowReport()
        Assert.Contains("Не сконвертировано файлов: 0", report)
        Assert.Contains("Остановлено на файле 1 из 2", report)

        ' A later run that leaves no file unconverted shows no stop line, stopped or not.
        Form.ConvertMultiply({files(0)}, Dir)
        Assert.DoesNotContain("Остановлено", ShowReport())
    End Sub

    ' A click on "Конвертировать" as a user makes it: the worker converts, reaching the controls
    ' only through their own thread, then the report, or the worker's error in its place.
    <Fact()> _
    Public Sub ConvertButtonRunsTheWorkerThenReportsOrShowsItsError()
        Start()
        Control.CheckForIllegalCrossThreadCalls = True
        Dim shown As New List(Of String)
        Dim closer As New Timer With {.Interval = 50, .Enabled = True}
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                        If f IsNot Form Then shown.Add(f.Text) : f.Close()
                                    Next
                                End Sub
        ' A batch, then a file too short to hold a TM header: reading it throws in the worker.
        Dim batch() As String = {Write16Bit("1.tm"), Write16Bit("2.tm")}
        File.WriteAllBytes(Path.Combine(Dir, "short.tm"), New Byte(9) {})
        For Each run As String() In {batch, New String() {Path.Combine(Dir, "short.tm")}}
            Choose("PNG", run)
            Form.TextBox1.Text = run(0)
            Form.TextBox2.Text = Dir
            Form.Button3.PerformClick()
            Dim until As Date = Now.AddSeconds(20)
            Do While Form.IsConverting And Now < until
                Application.DoEvents()
            Loop
        Next
        closer.Dispose()
        Control.CheckForIllegalCrossThreadCalls = False
        Assert.Equal(2, Directory.GetFiles(Dir, "*.png").Length)
        Assert.Equal({"Конвертация завершена", "Критическая ошибка"}, shown)
    End Sub

    Private Function ShowReport() As String
        Dim dialog As Dialog1 = TMtoImage.My.MyProject.Forms.Dialog1
        dialog.Show()
        ShowReport = dialog.Label1.Text
        dialog.Close()
    End Function
End Class
