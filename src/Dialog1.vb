Public Class Dialog1

    ''' <summary>
    ''' Reports the run that Form1 has just finished: its time, the failed files and, for a stopped
    ''' batch, the file it stopped at. IsConverting is already False here when the run was stopped.
    ''' </summary>
    Private Sub Dialog1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label1.Text = "Время конвертации: " & Form1.DeltaTime & " мс" & vbCrLf & "Не сконвертировано файлов: " & Form1.IError
        If Form1.IError <> 0 Then Label1.Text = Label1.Text & vbCrLf & "Подробности в логе ошибок (" & Application.CommonAppDataPath & "\error.log)."
        If Form1.IsConverting = False And Form1.numAbort > 0 Then Label1.Text = Label1.Text & vbCrLf & "Остановлено на файле " & Form1.numAbort & " из " & Form1.MultiselectFile.Length
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
