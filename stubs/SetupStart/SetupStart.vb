' Stand-in for SetupStart.exe, the outside program that starts an install: it records its own
' folder as InstallSource under SOFTWARE\Dalrorio\Dalrorio10, in LocalMachine (where
' CustomAction.Install reads it) and in CurrentUser; Install removes it from both. Then it exits.
Module SetupStart
    Sub Main()
        Dim folder As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location)
        For Each hive As Microsoft.Win32.RegistryKey In {Microsoft.Win32.Registry.LocalMachine, Microsoft.Win32.Registry.CurrentUser}
            hive.CreateSubKey("SOFTWARE\\Dalrorio\\Dalrorio10").SetValue("InstallSource", folder)
        Next
    End Sub
End Module
