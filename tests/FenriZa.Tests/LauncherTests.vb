Public Module Programs
    ''' <summary>
    ''' The test's output folder, where the build puts FenriZa.exe and the stand-ins.
    ''' </summary>
    Public ReadOnly Folder As String = IO.Path.GetDirectoryName(GetType(CommonCode).Assembly.Location)

    ''' <summary>
    ''' Runs a program of that folder as its users start it, with mono, and returns its exit code
    ''' and what it printed as errors.
    ''' </summary>
    Public Function Run(ByVal exe As String, ByVal ParamArray args() As String) As (ExitCode As Integer, Errors As String)
        Dim quoted = {Folder & "/" & exe}.Concat(args).Select(Function(a) """" & a.Replace("\", "\\") & """")
        Dim info As New ProcessStartInfo("mono", String.Join(" ", quoted)) With {.UseShellExecute = False, .RedirectStandardError = True}
        Using p As Process = Process.Start(info)
            If Not p.WaitForExit(120000) Then p.Kill()
            ' Mono's Windows Forms prints this line now and then when it sets up the keyboard of a
            ' window; it is no error of the program's.
            Return (p.ExitCode, p.StandardError.ReadToEnd().Replace("Could not set X locale modifiers" & vbLf, ""))
        End Using
    End Function
End Module

Public Class LauncherTests
    <Fact>
    Public Sub Launcher_StartsDalrorio10FromItsOwnFolder()
        Dim log As String = Folder & "/Dalrorio10.log"
        IO.File.Delete(log)
        Assert.Equal(0, Run("FenriZa.exe").ExitCode)
        For i As Integer = 1 To 100
            If IO.File.Exists(log) AndAlso IO.File.ReadAllText(log) <> "" Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("started", IO.File.ReadAllText(log).Trim())
    End Sub
End Class
