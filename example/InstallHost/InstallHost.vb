' An example that does the installer host's part, as Windows Installer does in a real install:
'   InstallHost.exe install|rollback|uninstall Name=value ...
' It gives CustomAction the parameters as typed. Install starts with a new state, which is kept in
' FenriZa.InstallState beside FenriZa.exe; rollback and uninstall read that state back.
Module InstallHost
    Function Main(ByVal CmdArgs() As String) As Integer
        Dim installer As New FenriZa.CustomAction
        installer.Context = New Configuration.Install.InstallContext()
        For Each parameter As String In CmdArgs.Skip(1)
            Dim i As Integer = parameter.IndexOf("="c)
            installer.Context.Parameters(parameter.Substring(0, i)) = parameter.Substring(i + 1)
        Next
        Dim stateFile As String = IO.Path.ChangeExtension(GetType(FenriZa.CustomAction).Assembly.Location, "InstallState")
        Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Try
            If CmdArgs(0) = "install" Then
                Dim state As New Hashtable
                installer.Install(state)
                Using f As IO.Stream = IO.File.Create(stateFile)
                    formatter.Serialize(f, state)
                End Using
            Else
                Dim state As IDictionary
                Using f As IO.Stream = IO.File.OpenRead(stateFile)
                    state = CType(formatter.Deserialize(f), IDictionary)
                End Using
                If CmdArgs(0) = "rollback" Then installer.Rollback(state) Else installer.Uninstall(state)
            End If
        Catch ex As Exception
            Console.Error.WriteLine(ex.GetType().FullName & ": " & ex.Message)
            Return 1
        End Try
        Return 0
    End Function
End Module
