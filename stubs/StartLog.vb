' Stand-in for an outside program that is not in this repository: Dalrorio10.exe (the main
' program that the launcher starts) and UpdateStart.exe (the updater that Install runs). It only
' appends a line with its arguments to a log beside itself (Dalrorio10.log, UpdateStart.log) and exits.
Module StartLog
    Sub Main(ByVal CmdArgs() As String)
        Dim exe As String = Reflection.Assembly.GetEntryAssembly().Location
        IO.File.AppendAllText(IO.Path.ChangeExtension(exe, "log"), "started " & String.Join(" ", CmdArgs) & vbLf)
    End Sub
End Module
