''' <summary>
''' Mono keeps each registry key that a program has opened in memory, and does not see another
''' program change or delete it afterwards. What the stand-ins and the installer write in their
''' own processes is therefore read in a new application domain.
''' </summary>
Public Class FreshRegistry
    Inherits MarshalByRefObject

    Public Shared Function Open() As FreshRegistry
        ' The new domain reuses this domain's setup, so it can load the test assembly and
        ' CommonCode from the same folder, while keeping none of the registry keys this domain has
        ' already opened.
        Dim domain As AppDomain = AppDomain.CreateDomain("FreshRegistry", Nothing, AppDomain.CurrentDomain.SetupInformation)
        ' FreshRegistry inherits MarshalByRefObject, so this returns a proxy and each later call
        ' to Targetdir or Read runs inside the new domain.
        Return CType(domain.CreateInstanceAndUnwrap(GetType(FreshRegistry).Assembly.FullName, GetType(FreshRegistry).FullName), FreshRegistry)
    End Function

    Public Function Targetdir() As String
        Return CommonCode.GetPath(CommonCode.Path.Targetdir)
    End Function

    Public Function Read(ByVal Name As String, ByVal Hive As CommonCode.レジストリ種別) As String
        ' A missing value comes back as "", which is what the tests compare against when a value
        ' was never written or has been removed.
        Return CStr(CommonCode.レジストリ読み込み("SOFTWARE\\Dalrorio\\Dalrorio10", Name, "", Hive))
    End Function
End Class

''' <summary>
''' Each test starts with a target folder that holds Act.ini and sub/data.txt and no old
''' UpdateStart.log. It ends with the install's key removed from both hives and Root deleted.
''' </summary>
Public Class InstallerTests
    Implements IDisposable

    Private ReadOnly Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "FenriZaInstall")
    Private ReadOnly TargetFolder As String = Root & "/Dalrorio/Dalrorio10"
    ''' <summary>
    ''' Target carries a trailing backslash; the refusal cases below show that a path without it is
    ''' rejected.
    ''' </summary>
    Private ReadOnly Target As String = TargetFolder & "\"
    Private ReadOnly AppData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

    Public Sub New()
        Dispose()
        IO.Directory.CreateDirectory(TargetFolder & "/sub")
        IO.File.WriteAllText(TargetFolder & "/Act.ini", "act")
        IO.File.WriteAllText(TargetFolder & "/sub/data.txt", "data")
        ' The old log is removed so that the check after an install sees only the line written by
        ' that install.
        IO.File.Delete(Folder & "/UpdateStart.log")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CommonCode.レジストリキー削除("SOFTWARE\\Dalrorio", "Dalrorio10", CommonCode.レジストリ種別.LocalMachine)
        CommonCode.レジストリキー削除("SOFTWARE\\Dalrorio", "Dalrorio10", CommonCode.レジストリ種別.CurrentUser)
        If IO.Directory.Exists(Root) Then IO.Directory.Delete(Root, True)
    End Sub

    Private Function Install(ByVal TargetParameter As String) As (ExitCode As Integer, Errors As String)
        ' Parameters go to InstallHost.exe as Name=value pairs, which it splits at the first "=".
        Return Run("InstallHost.exe", "install", "Target=" & TargetParameter, "SeihinVersion=10.2", "SubjectString=国語,Math")
    End Function

    ''' <summary>
    ''' Runs an install that must be refused, and returns what the installer's exception says.
    ''' </summary>
    Private Function Refusal(ByVal TargetParameter As String) As String
        Dim result = Install(TargetParameter)
        Assert.Equal(1, result.ExitCode)
        ' InstallHost prints the exception's full type name before its message and returns 1, so
        ' this prefix shows the installer threw InstallException.
        Assert.StartsWith("System.Configuration.Install.InstallException: ", result.Errors)
        Return result.Errors
    End Function

    <Fact>
    Public Sub Install_RecordsTargetAndRunsUpdateStart()
        ' SetupStart.exe writes the InstallSource value; without it, Install refuses, as the next
        ' test shows.
        Run("SetupStart.exe")
        Assert.Equal((0, ""), Install(Target))
        Dim registry As FreshRegistry = FreshRegistry.Open()
        Assert.Equal(Target, registry.Targetdir())
        ' Install removes InstallSource from CurrentUser, so it now reads as "".
        Assert.Equal("", registry.Read("InstallSource", CommonCode.レジストリ種別.CurrentUser))
        ' Install runs UpdateStart.exe with the single argument FirstInstall.
        Assert.Equal("started FirstInstall", IO.File.ReadAllText(Folder & "/UpdateStart.log").Trim())
        Using f As IO.Stream = IO.File.OpenRead(Folder & "/FenriZa.InstallState")
            Dim state As IDictionary = CType(New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(f), IDictionary)
            ' The state saved by InstallHost holds the three parameters under their own names.
            Assert.Equal({Target, "10.2", "国語,Math"}, {state("Target"), state("SeihinVersion"), state("SubjectString")})
        End Using
    End Sub

    <Fact>
    Public Sub Install_RefusedWithoutInstallSource()
        Assert.Contains("SetupStart.exe", Refusal(Target))
    End Sub

    ''' <summary>
    ''' The cases are a path without the trailing backslash, a wrong last folder, and a wrong parent
    ''' folder.
    ''' </summary>
    <Theory>
    <InlineData("/Dalrorio/Dalrorio10")>
    <InlineData("/Dalrorio/Other\")>
    <InlineData("/Other/Dalrorio10\")>
    Public Sub Install_RefusesOtherTargets(ByVal Path As String)
        ' Both wrong folders exist, so each refusal comes from the path itself rather than from a
        ' missing folder.
        IO.Directory.CreateDirectory(Root & "/Dalrorio/Other")
        IO.Directory.CreateDirectory(Root & "/Other/Dalrorio10")
        Run("SetupStart.exe")
        Assert.Contains("Dalrorio\Dalrorio10\", Refusal(Root & Path))
        ' A refused install leaves no Target value in LocalMachine.
        Assert.Equal("", FreshRegistry.Open().Read("Target", CommonCode.レジストリ種別.LocalMachine))
    End Sub

    <Fact>
    Public Sub Rollback_ReadsTheSavedStateAndNeverFails()
        Run("SetupStart.exe")
        Assert.Equal(0, Install(Target).ExitCode)
        Assert.Equal((0, ""), Run("InstallHost.exe", "rollback"))
        ' Rollback with no saved state at all must not throw.
        Call New CustomAction().Rollback(Nothing)
    End Sub

    <Fact>
    Public Sub Uninstall_KeepsActIniAndRemovesTheRest()
        Run("SetupStart.exe")
        Assert.Equal(0, Install(Target).ExitCode)
        ' Admin data under ApplicationData is created first, so the test can check that uninstall
        ' removes it.
        IO.Directory.CreateDirectory(AppData & "/Dalrorio/Dalrorio10")
        IO.File.WriteAllText(AppData & "/Dalrorio/Dalrorio10/admin.dat", "admin")
        Assert.Equal((0, ""), Run("InstallHost.exe", "uninstall"))
        ' Only Act.ini is left in the target folder; sub and data.txt are gone.
        Assert.Equal({TargetFolder & "/Act.ini"}, IO.Directory.GetFileSystemEntries(TargetFolder))
        Assert.Equal("act", IO.File.ReadAllText(TargetFolder & "/Act.ini"))
        Assert.False(IO.File.Exists(AppData & "/Act.ini"))
        Assert.False(IO.Directory.Exists(AppData & "/Dalrorio/Dalrorio10"))
        Assert.Null(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Dalrorio\\Dalrorio10"))
        Assert.Null(Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Dalrorio\\Dalrorio10"))
    End Sub
End Class
