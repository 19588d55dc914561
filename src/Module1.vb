Module Module1
    Public Sub Main(ByVal CmdArgs() As String)
        'Dalrorio10.exeが存在するfoldelをApplication.StartupPathで指定
        If Dir(Application.StartupPath & "\Dalrorio10.exe", FileAttribute.Normal) <> "" Then
            ' Shell does not wait, so the launcher exits while Dalrorio10.exe keeps running.
            Shell(Application.StartupPath & "\Dalrorio10.exe", AppWinStyle.MinimizedFocus)
        Else
            MsgBox("Dalrorio10.exeが見つかりません", MsgBoxStyle.Information)
        End If
    End Sub
End Module
