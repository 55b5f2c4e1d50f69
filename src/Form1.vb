' Converts TM image files into ordinary image formats through Direct3D. Form1_Load builds two
' template DDS headers and a windowed Direct3D device. Button1 and Button2 collect the source
' files and the output folder, and Button3 starts BackgroundWorker1, whose DoWork runs
' ConvertMultiply off the UI thread. For each file, ConvertMultiply writes temp.dds: one template
' header with the TM dimensions patched in, followed by the TM data after its 76-byte header.
' ConvDDStoImage then loads that file as a texture and saves it in the format chosen in ComboBox1.
' IsConverting is the shared stop flag, IError, numAbort and DeltaTime hold the run's results, and
' the folders and format carry over between sessions through SaveSetting and GetSetting.
Imports Microsoft.DirectX.Direct3D
Imports System.Runtime.InteropServices
Imports Microsoft.DirectX
Imports Microsoft.Win32.Registry
Imports Microsoft.VisualBasic

Public Class Form1

    ''' <summary>
    ''' Elapsed time of the last run in milliseconds, kept as text; both the normal end and the stop
    ''' path of ConvertMultiply set it.
    ''' </summary>
    Public DeltaTime As String
    ''' <summary>
    ''' Full paths chosen in Button1_Click; output names are taken from
    ''' OpenFileDialog1.SafeFileNames(i), so entry i here must be the same file as entry i there.
    ''' </summary>
    Public MultiselectFile() As String
    ''' <summary>
    ''' Psapi's EmptyWorkingSet asks Windows to trim the working set of the given process.
    ''' </summary>
    <DllImportAttribute("Psapi.dll")> _
    Private Shared Function EmptyWorkingSet(ByVal hProcess As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' The second Collect reclaims objects whose finalizers ran during WaitForPendingFinalizers;
    ''' only then is the working set trimmed.
    ''' </summary>
    Private Shared Sub FreeMemory()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        EmptyWorkingSet(System.Diagnostics.Process.GetCurrentProcess().Handle)
    End Sub
    ''' <summary>
    ''' Runs on the BackgroundWorker thread, so every control read or write goes through Me.Invoke.
    ''' The one-file branch reports progress in fixed steps and never looks at IsConverting, while
    ''' the many-file branch checks the flag before each file. Every path that returns gives True,
    ''' and I/O exceptions are not caught here, so they reach RunWorkerCompleted as e.Error.
    ''' </summary>
    Public Function ConvertMultiply(ByVal Files() As String, ByVal SaveFolder As String) As Boolean
        Dim i As Integer 'счетчик
        Dim x As Integer 'счетчик
        Dim ImageFile As String 'полный путь к получаемому изображению
        Dim Header As Byte
        Dim TimeArray(1) As Date
        ' Reset per run. numAbort is set only when a batch is stopped, and ConvDDStoImage adds one
        ' to IError for each file whose save throws a DirectXException.
        IError = 0
        numAbort = 0
        ' Start time; TimeArray(1) is taken just before DeltaTime is computed.
        TimeArray(0) = Now()
        If Files.Length = 1 Then
            Using TMfileStream As New IO.FileStream(Files(0), IO.FileMode.Open, IO.FileAccess.Read)
                ' FileMode.Create truncates temp.dds, so each file starts from an empty temp file
                ' at the one path that ConvDDStoImage reads and FormClosed deletes.
                Using ddsfs As New IO.FileStream(Application.CommonAppDataPath & "\temp.dds", IO.FileMode.Create)
                    ' Tells FormClosed that temp.dds exists and should be deleted.
                    IsCreateTemp = True
                    Dim TMFile(TMfileStream.Length - 1) As Byte
                    ' For a 1076-byte file this is TMData(1000), which holds the 1000 bytes after the
                    ' 76-byte TM header.
                    Dim TMData(TMfileStream.Length - 76) As Byte
                    Me.Invoke(New MethodInvoker(Sub() ProgressBar1.Value = ProgressBar1.Maximum * 0.1))
                    ' The whole TM file is read with a single Read call into TMFile.
                    TMfileStream.Read(TMFile, 0, TMfileStream.Length)
                    ' Byte 16 of the TM header chooses the template: zero picks column 1, any
                    ' other value picks column 0, which carries the DXT5 code.
                    If TMFile(16) = 0 Then Header = 1 Else Header = 0
                    ' In the DDS header layout, offset 12 is height and offset 16 is width, so TM
                    ' bytes 4–7 become the height and bytes 0–3 the width. The template is patched
                    ' in place, and these eight bytes are overwritten before every write.
                    DDS_head_Reader_buff(12, Header) = TMFile(4)
                    DDS_head_Reader_buff(13, Header) = TMFile(5)
                    DDS_head_Reader_buff(14, Header) = TMFile(6)
                    DDS_head_Reader_buff(15, Header) = TMFile(7)
                    DDS_head_Reader_buff(16, Header) = TMFile(0)
                    DDS_head_Reader_buff(17, Header) = TMFile(1)
                    DDS_head_Reader_buff(18, Header) = TMFile(2)
                    DDS_head_Reader_buff(19, Header) = TMFile(3)
                    Me.Invoke(New MethodInvoker(Sub() ProgressBar1.Value = ProgressBar1.Maximum * 0.3))
                    ' For a 1076-byte file, i runs 0..999 and copies TMFile(76..1075).
                    For i = 0 To TMfileStream.Length - 77
                        TMData(i) = TMFile(i + 76)
                    Next
                    Me.Invoke(New MethodInvoker(Sub() ProgressBar1.Value = ProgressBar1.Maximum * 0.4))
                    ' Writes the 128 header bytes, the 4-byte magic plus the 124-byte header body,
                    ' from the chosen column.
                    For i = 0 To 128 - 1
                        ddsfs.WriteByte(DDS_head_Reader_buff(i, Header))
                    Next i
                    For i = 0 To TMfileStream.Length - 77
                        ddsfs.WriteByte(TMData(i))
                    Next
                    ' The streams are closed before ConvDDStoImage below opens temp.dds, so the
                    ' texture loader sees the complete file.
                    ddsfs.Close()
                    TMfileStream.Close()
                End Using
            End Using
            Me.Invoke(New MethodInvoker(Sub() ProgressBar1.Value = ProgressBar1.Maximum * 0.55))
            ' For a selection "rock.tm" with TGA chosen: removing the last two characters gives
            ' "rock.", and appending "tga" gives SaveFolder\rock.tga. The name assumes the
            ' two-character "tm" extension.
            ImageFile = SaveFolder & "\" & OpenFileDialog1.SafeFileName.Remove(OpenFileDialog1.SafeFileName.Length - 2, 2) & Me.Invoke(New Func(Of Object)(Function() ComboBox1.SelectedItem)).ToString.ToLower
            Me.Invoke(New MethodInvoker(Sub() ProgressBar1.Value = ProgressBar1.Maximum * 0.6))
            ' A DirectX failure here is logged and counted in IError and does not raise.
            ConvDDStoImage(Application.CommonAppDataPath & "\temp.dds", ImageFile)
            Me.Invoke(New MethodInvoker(Sub() ProgressBar1.Value = ProgressBar1.Maximum))
            FreeMemory()
        End If
        If Files.Length > 1 Then
            Me.Invoke(New MethodInvoker(Sub() Label3.Visible = True))
            For i = 0 To Files.Length - 1
                ' The stop flag is read once per file, so a file already in progress is finished
                ' before the loop exits.
                If IsConverting = True Then
                    ' Shows the position as "3/10" for the third of ten files.
                    Me.Invoke(New MethodInvoker(Sub() Label3.Text = i + 1 & "/" & Files.Length))
                    Using TMfileStream As New IO.FileStream(Files(i), IO.FileMode.Open, IO.FileAccess.Read)
                        Using ddsfs As New IO.FileStream(Application.CommonAppDataPath & "\temp.dds", IO.FileMode.Create)
                            IsCreateTemp = True
                            Dim TMFile(TMfileStream.Length - 1) As Byte
                            Dim TMData(TMfileStream.Length - 76) As Byte
                            TMfileStream.Read(TMFile, 0, TMfileStream.Length)
                            If TMFile(16) = 0 Then Header = 1 Else Header = 0
                            ' Same eight-byte patch as in the one-file branch, written in a
                            ' different order with the same result.
                            DDS_head_Reader_buff(16, Header) = TMFile(0)
                            DDS_head_Reader_buff(17, Header) = TMFile(1)
                            DDS_head_Reader_buff(18, Header) = TMFile(2)
                            DDS_head_Reader_buff(19, Header) = TMFile(3)
                            DDS_head_Reader_buff(12, Header) = TMFile(4)
                            DDS_head_Reader_buff(13, Header) = TMFile(5)
                            DDS_head_Reader_buff(14, Header) = TMFile(6)
                            DDS_head_Reader_buff(15, Header) = TMFile(7)
                            For x = 0 To TMfileStream.Length - 77
                                TMData(x) = TMFile(x + 76)
                            Next
                            For x = 0 To 128 - 1
                                ddsfs.WriteByte(DDS_head_Reader_buff(x, Header))
                            Next x
                            For x = 0 To TMfileStream.Length - 77
                                ddsfs.WriteByte(TMData(x))
                            Next
                            ddsfs.Close()
                            TMfileStream.Close()
                        End Using
                    End Using
                    ImageFile = SaveFolder & "\" & OpenFileDialog1.SafeFileNames(i).Remove(OpenFileDialog1.SafeFileNames(i).Length - 2, 2) & Me.Invoke(New Func(Of Object)(Function() ComboBox1.SelectedItem)).ToString.ToLower
                    ConvDDStoImage(Application.CommonAppDataPath & "\temp.dds", ImageFile)
                    ' Progress after file i: with 4 files and Maximum 100, the values are 0, 25,
                    ' 50 and 75, and the final 100 is set after the loop.
                    Me.Invoke(New MethodInvoker(Sub() ProgressBar1.Value = i * ProgressBar1.Maximum / Files.Length))
                    ' True for i = 0, 5, 10, …, so memory is freed after the 1st, 6th, 11th file
                    ' and so on.
                    If Math.Truncate(i / 5) = i / 5 Then FreeMemory()
                Else
                    Me.Invoke(New MethodInvoker(Sub() ProgressBar1.Value = ProgressBar1.Maximum))
                    TimeArray(1) = Now()
                    Me.Invoke(New MethodInvoker(Sub() Label3.Visible = False))
                    DeltaTime = (TimeArray(1) - TimeArray(0)).TotalMilliseconds
                    ' i is the index of the first file not converted. If Stop is clicked during
                    ' file index 2, the check fails at i = 3 and numAbort becomes 4 after three
                    ' files were written.
                    numAbort = i + 1
                    Return True
                End If
            Next
        End If
        Me.Invoke(New MethodInvoker(Sub() ProgressBar1.Value = ProgressBar1.Maximum))
        TimeArray(1) = Now()
        Me.Invoke(New MethodInvoker(Sub() Label3.Visible = False))
        DeltaTime = (TimeArray(1) - TimeArray(0)).TotalMilliseconds
        Return True
    End Function
    ''' <summary>
    ''' Fills columns 0 and 1 of buff with two full DDS headers. Both share the magic, the size 124
    ''' (&amp;H7C), the flags and a 40×40 placeholder size. Column 0 sets the DXT5 code at bytes
    ''' 84–87, while column 1 leaves those bytes zero and sets other values at 80–107. buff is
    ''' indexed late-bound, so it must be a two-dimensional byte array of at least 128×2. This must
    ''' run before any conversion, because ConvertMultiply patches only bytes 12–19.
    ''' </summary>
    Public Sub Head_create(ByVal buff As Array)
        buff(0, 0) = &H44 'D
        buff(1, 0) = &H44 'D
        buff(2, 0) = &H53 'S
        buff(3, 0) = &H20 'Space
        buff(4, 0) = &H7C
        buff(8, 0) = &H7
        buff(9, 0) = &H10
        buff(10, 0) = &H8
        buff(12, 0) = &H28
        buff(16, 0) = &H28
        buff(20, 0) = &H40 '64
        buff(21, 0) = &H6
        buff(76, 0) = &H20 '32
        buff(80, 0) = &H4
        buff(84, 0) = &H44 'D
        buff(85, 0) = &H58 'X
        buff(86, 0) = &H54 'T
        buff(87, 0) = &H35 '5
        buff(109, 0) = &H10 '16
        ' Column 1 repeats the shared opening bytes before its own pixel-format values.
        buff(0, 1) = &H44 'D
        buff(1, 1) = &H44 'D
        buff(2, 1) = &H53 'S
        buff(3, 1) = &H20 'Space
        buff(4, 1) = &H7C
        buff(8, 1) = &H7
        buff(9, 1) = &H10
        buff(10, 1) = &H8
        buff(12, 1) = &H28
        buff(16, 1) = &H28
        buff(20, 1) = &H80
        buff(22, 1) = &H8
        buff(76, 1) = &H20 '32
        buff(80, 1) = &H41 '65
        buff(88, 1) = &H10 '16
        buff(93, 1) = &HF
        buff(96, 1) = &HF0
        buff(100, 1) = &HF
        buff(105, 1) = &HF0
        buff(109, 1) = &H10 '16
    End Sub


    ''' <summary>
    ''' Settings are keyed by product name plus version, so a new version starts from the defaults
    ''' in Form1_Load. OpenDialogDir is the last file's path with its name removed: "C:\tex\a.tm"
    ''' becomes "C:\tex\".
    ''' </summary>
    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        SaveSetting(Application.ProductName & "_" & Application.ProductVersion, "Setting", "OpenDialogDir", OpenFileDialog1.FileName.Remove(OpenFileDialog1.FileName.Length - OpenFileDialog1.SafeFileName.Length, OpenFileDialog1.SafeFileName.Length))
        SaveSetting(Application.ProductName & "_" & Application.ProductVersion, "Setting", "SaveRootFolder", FolderBrowserDialog1.SelectedPath)
        SaveSetting(Application.ProductName & "_" & Application.ProductVersion, "Setting", "SaveFileType", ComboBox1.SelectedItem)
        ' The temp file is deleted only if a conversion created it in this session.
        If IsCreateTemp = True Then Kill(Application.CommonAppDataPath & "\temp.dds")
        device = Nothing
    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FolderBrowserDialog1.Description = "Выберите папку для получаемого(ых) файла(ов):"
        ' Defaults when nothing is saved: TGA as the format and C:\ for both folders.
        ComboBox1.SelectedItem = GetSetting(Application.ProductName & "_" & Application.ProductVersion, "Setting", "SaveFileType", "TGA")
        OpenFileDialog1.InitialDirectory = GetSetting(Application.ProductName & "_" & Application.ProductVersion, "Setting", "OpenDialogDir", "C:\")
        FolderBrowserDialog1.SelectedPath = GetSetting(Application.ProductName & "_" & Application.ProductVersion, "Setting", "SaveRootFolder", "C:\")
        TextBox2.Text = GetSetting(Application.ProductName & "_" & Application.ProductVersion, "Setting", "SaveRootFolder", "C:\")
        ToolTip1.SetToolTip(LinkLabel1, "Для получения помощи зайдите на форум SkyRiver.")
        ToolTip1.SetToolTip(Button1, "Выберите файл или файлы для конвертации.")
        ToolTip1.SetToolTip(Button2, "Выберите папку, куда будут помещены сконвертированые изображения.")
        ToolTip1.SetToolTip(Button3, "Нажмите для конвертации (если вы уже выбрали файлы и папку для размещения).")
        ToolTip1.SetToolTip(ComboBox1, "Выберите формат конвертации.")
        ' Both header templates must be built before the first conversion reads them.
        Head_create(DDS_head_Reader_buff)
        Try
            Dim param As New PresentParameters()
            param.Windowed = True
            param.SwapEffect = SwapEffect.Discard
            param.AutoDepthStencilFormat = DepthFormat.D16
            param.EnableAutoDepthStencil = True
            ' Adapter 0, hardware device, windowed on this form. TextureLoader needs this device,
            ' and if creation fails it stays Nothing.
            device = New Device(0, DeviceType.Hardware, Me, CreateFlags.SoftwareVertexProcessing, param)
        Catch msg As DirectXException
            MsgBox(msg.Message & " Подробности в логе ошибок (" & Application.CommonAppDataPath & "\error.log).", MsgBoxStyle.Critical, "Критическая ошибка")
            Dim DXver(7) As Byte
            Dim i As Integer
            Dim Ver As String
            For i = 0 To 7
                ' Reads the InstalledVersion registry value one element at a time into eight
                ' bytes.
                DXver(i) = GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\DirectX", "InstalledVersion", "0")(i)
            Next
            ' Joins the first seven bytes as decimal numbers with no separators; for example,
            ' 1,2,3,0,0,0,0 gives "1230000".
            Ver = DXver(0) & DXver(1) & DXver(2) & DXver(3) & DXver(4) & DXver(5) & DXver(6)
            ' Log lines are appended to error.log through file number 1, which each handler opens
            ' and closes itself.
            FileOpen(1, Application.CommonAppDataPath & "\error.log", OpenMode.Append)
            PrintLine(1)
            PrintLine(1)
            PrintLine(1, "#######" & Now() & "#######")
            PrintLine(1, "Тип ошибки: DirectX")
            PrintLine(1, "ОС: " & Environment.OSVersion.ToString)
            PrintLine(1, ".NET: " & Environment.Version.ToString)
            PrintLine(1, "DirectX: " & Ver)
            PrintLine(1, msg.Message)
            PrintLine(1, msg.Source)
            PrintLine(1, msg.StackTrace)
            PrintLine(1, msg.ErrorCode)
            PrintLine(1, msg.ErrorString)
            PrintLine(1, "############################")
            FileClose(1)
        End Try
    End Sub
    ''' <summary>
    ''' Only DirectXException is caught, so any other exception goes on to the caller and, through
    ''' ConvertMultiply, to RunWorkerCompleted.
    ''' </summary>
    Public Sub ConvDDStoImage(ByVal DdsFile As String, ByVal ImageFile As String)
        Try
            Dim Texture1 As Microsoft.DirectX.Direct3D.Texture
            Texture1 = TextureLoader.FromFile(device, DdsFile) ' открываем файл dds
            ' The output format comes from the extension of ImageFile through FileType.
            TextureLoader.Save(ImageFile, FileType(ImageFile), Texture1) ' сохраняем 
            ' Disposing the texture after each file releases its Direct3D resources before the
            ' next load.
            Texture1.Dispose()
            Texture1 = Nothing
        Catch msg As DirectXException
            Dim DXver(7) As Byte
            Dim i As Integer
            Dim Ver As String
            For i = 0 To 7
                DXver(i) = GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\DirectX", "InstalledVersion", "0")(i)
            Next
            Ver = DXver(0) & DXver(1) & DXver(2) & DXver(3) & DXver(4) & DXver(5) & DXver(6)
            FileOpen(1, Application.CommonAppDataPath & "\error.log", OpenMode.Append)
            PrintLine(1)
            PrintLine(1)
            PrintLine(1, "#######" & Now() & "#######")
            PrintLine(1, "Тип ошибки: DirectX")
            PrintLine(1, "ОС: " & Environment.OSVersion.ToString)
            PrintLine(1, ".NET: " & Environment.Version.ToString)
            PrintLine(1, "DirectX: " & Ver)
            PrintLine(1, "Out: " & DdsFile)
            PrintLine(1, "Int: " & ImageFile)
            PrintLine(1, msg.Message)
            PrintLine(1, msg.Source)
            PrintLine(1, msg.StackTrace)
            PrintLine(1, msg.ErrorCode)
            PrintLine(1, msg.ErrorString)
            PrintLine(1, "############################")
            FileClose(1)
            ' Counts failed files in this run; ConvertMultiply resets the count to zero at the
            ' start of each run.
            IError = IError + 1
        End Try
    End Sub


    ''' <summary>
    ''' Maps the last three characters of a path, compared case-insensitively, to an
    ''' ImageFileFormat.
    ''' </summary>
    Public Function FileType(ByVal src As String) As ImageFileFormat
        ' "C:\out\rock.TGA" becomes "TGA", which matches "tga" after ToLower; a path shorter than
        ' three characters makes Remove throw.
        src = src.Remove(0, src.Length - 3)
        Dim res As ImageFileFormat
        Select Case src.ToLower
            Case "bmp" : res = ImageFileFormat.Bmp
            Case "dds" : res = ImageFileFormat.Dds
            Case "dib" : res = ImageFileFormat.Dib
            Case "hdr" : res = ImageFileFormat.Hdr
            Case "jpg" : res = ImageFileFormat.Jpg
            Case "pfm" : res = ImageFileFormat.Pfm
            Case "png" : res = ImageFileFormat.Png
            Case "ppm" : res = ImageFileFormat.Ppm
            Case "tga" : res = ImageFileFormat.Tga
        End Select
        If res < 0 Or res > 8 Then
            MsgBox("Не определен тип сохраняемого файла. Операция не завершена.", MsgBoxStyle.Exclamation, "Ошибка")
        End If
        Return res
    End Function
#Region "Разгребаем"
    'Разгребаем:
    Dim device As Microsoft.DirectX.Direct3D.Device = Nothing
    ''' <summary>
    ''' 128 rows, one per header byte, by 3 columns, one per template; Head_create fills columns 0
    ''' and 1.
    ''' </summary>
    Dim DDS_head_Reader_buff(128 - 1, 3 - 1) As Byte
    ''' <summary>
    ''' Number of files whose save raised a DirectXException in the current run.
    ''' </summary>
    Public IError As Integer
    ''' <summary>
    ''' Set on the UI thread by Button3_Click and RunWorkerCompleted, and read by the worker between
    ''' files.
    ''' </summary>
    Public IsConverting As Boolean
    ''' <summary>
    ''' Zero unless the last run was stopped; otherwise the index of the first unconverted file plus
    ''' one.
    ''' </summary>
    Public numAbort As Integer
    ''' <summary>
    ''' Set once a temp.dds has been created; FormClosed deletes the file only when this is True.
    ''' </summary>
    Private IsCreateTemp As Boolean = False
#End Region

    ''' <summary>
    ''' e.Argument is the output folder passed from TextBox2.Text in Button3_Click; the Boolean
    ''' result is discarded.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ConvertMultiply(MultiselectFile, e.Argument)
    End Sub


    ''' <summary>
    ''' Runs when the batch ends, is stopped or fails; a failure is shown in place of the report.
    ''' It re-enables the controls that Button3_Click disabled and clears IsConverting.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Button1.Enabled = True
        Button2.Enabled = True
        ComboBox1.Enabled = True
        ' The bar is filled on every outcome, including a stopped run or an error.
        ProgressBar1.Value = ProgressBar1.Maximum
        Button3.Text = "Конвертировать"
        If e.Error IsNot Nothing Then MsgBox(e.Error.Message, MsgBoxStyle.Critical, "Критическая ошибка") Else Dialog1.ShowDialog()
        ToolTip1.SetToolTip(Button3, "Нажмите для конвертации (если вы уже выбрали файлы и папку для размещения).")
        IsConverting = False
    End Sub

    ''' <summary>
    ''' Multiple selection is allowed; one file and several files differ only in what the labels,
    ''' descriptions and TextBox1 show.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            OpenFileDialog1.Multiselect = True
            OpenFileDialog1.Filter = "Изображение в TM|*.tm"
            OpenFileDialog1.ShowDialog()
            If OpenFileDialog1.FileNames.Length = 1 Then
                MultiselectFile = OpenFileDialog1.FileNames
                TextBox1.Text = OpenFileDialog1.FileName
                ' Points the next dialog at the selected file's folder: "C:\tex\a.tm" gives
                ' "C:\tex\".
                OpenFileDialog1.InitialDirectory = OpenFileDialog1.FileName.Remove(OpenFileDialog1.FileName.Length - OpenFileDialog1.SafeFileName.Length, OpenFileDialog1.SafeFileName.Length)
                Label2.Text = "Папка для сохраняемого изображения и его формат:"
                FolderBrowserDialog1.Description = "Выберите папку для получаемого файла:"
            End If
            If OpenFileDialog1.FileNames.Length > 1 Then
                MultiselectFile = OpenFileDialog1.FileNames
                ' Shows the first and last names, as in "a.tm <...> d.tm".
                TextBox1.Text = OpenFileDialog1.SafeFileNames(0) & " <...> " & OpenFileDialog1.SafeFileNames(OpenFileDialog1.FileNames.Length - 1)
                OpenFileDialog1.InitialDirectory = OpenFileDialog1.FileName.Remove(OpenFileDialog1.FileName.Length - OpenFileDialog1.SafeFileName.Length, OpenFileDialog1.SafeFileName.Length)
                Label2.Text = "Папка для сохраняемых изображений и их формат:"
                FolderBrowserDialog1.Description = "Выберите папку для получаемых файлов:"
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " Подробности в логе ошибок (" & Application.CommonAppDataPath & "\error.log).", MsgBoxStyle.Critical, "Критическая ошибка")
            FileOpen(1, Application.CommonAppDataPath & "\error.log", OpenMode.Append)
            PrintLine(1)
            PrintLine(1)
            PrintLine(1, "#######" & Now() & "#######")
            PrintLine(1, "Тип ошибки: Общая")
            PrintLine(1, "ОС: " & Environment.OSVersion.ToString)
            PrintLine(1, ".NET: " & Environment.Version.ToString)
            PrintLine(1, ex.Message)
            PrintLine(1, ex.Source)
            PrintLine(1, ex.StackTrace)
            PrintLine(1, "############################")
            FileClose(1)
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            FolderBrowserDialog1.ShowNewFolderButton = True
            FolderBrowserDialog1.ShowDialog()
            ' An empty SelectedPath leaves the previous folder in TextBox2.
            If Not FolderBrowserDialog1.SelectedPath = "" Then TextBox2.Text = FolderBrowserDialog1.SelectedPath
        Catch ex As Exception
            MsgBox(ex.Message & " Подробности в логе ошибок (" & Application.CommonAppDataPath & "\error.log).", MsgBoxStyle.Critical, "Критическая ошибка")
            FileOpen(1, Application.CommonAppDataPath & "\error.log", OpenMode.Append)
            PrintLine(1)
            PrintLine(1)
            PrintLine(1, "#######" & Now() & "#######")
            PrintLine(1, "Тип ошибки: Общая")
            PrintLine(1, "ОС: " & Environment.OSVersion.ToString)
            PrintLine(1, ".NET: " & Environment.Version.ToString)
            PrintLine(1, ex.Message)
            PrintLine(1, ex.Source)
            PrintLine(1, ex.StackTrace)
            PrintLine(1, "############################")
            FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' The same button starts a run or asks it to stop, depending on IsConverting.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            If IsConverting = False Then
                If TextBox2.Text = "" Or TextBox1.Text = "" Then MsgBox("Не указан путь к файлу", MsgBoxStyle.Exclamation, "Ошибка") : Exit Sub
                ProgressBar1.Value = 0
                Button1.Enabled = False
                Button2.Enabled = False
                ComboBox1.Enabled = False
                ' Set before RunWorkerAsync so that the worker's first per-file check sees True.
                IsConverting = True
                BackgroundWorker1.RunWorkerAsync(TextBox2.Text)
                Button3.Text = "Остановить"
                ToolTip1.SetToolTip(Button3, "Нажмите для остановки текущей конвертации (уже сконвертированные файлы не будут удалены).")
            Else
                ' Stopping only clears the flag; the worker ends after its current file, and
                ' RunWorkerCompleted re-enables the controls.
                IsConverting = False
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox(ex.Message & " Подробности в логе ошибок (" & Application.CommonAppDataPath & "\error.log).", MsgBoxStyle.Critical, "Критическая ошибка")
            Dim DXver(7) As Byte
            Dim i As Integer
            Dim Ver As String
            For i = 0 To 7
                DXver(i) = GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\DirectX", "InstalledVersion", "0")(i)
            Next
            Ver = DXver(0) & DXver(1) & DXver(2) & DXver(3) & DXver(4) & DXver(5) & DXver(6)
            FileOpen(1, Application.CommonAppDataPath & "\error.log", OpenMode.Append)
            PrintLine(1)
            PrintLine(1)
            PrintLine(1, "#######" & Now() & "#######")
            PrintLine(1, "Тип ошибки: Общая")
            PrintLine(1, "ОС: " & Environment.OSVersion.ToString)
            PrintLine(1, ".NET: " & Environment.Version.ToString)
            PrintLine(1, "DirectX: " & Ver)
            PrintLine(1, ex.Message)
            PrintLine(1, ex.Source)
            PrintLine(1, ex.StackTrace)
            PrintLine(1, "############################")
            FileClose(1)
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Opens the help forum topic with the system's default handler for the link.
        Process.Start("http://forum.skyriver.ru/viewtopic.php?t=3573")
    End Sub
End Class
