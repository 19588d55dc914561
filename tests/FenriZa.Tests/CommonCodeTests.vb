Imports FenriZa.CommonCode

''' <summary>
''' Every test gets a new class instance, so each one starts with an empty Root holding only
''' src/sub, and Dispose removes Root afterwards.
''' </summary>
Public Class CommonCodeTests
    Implements IDisposable

    Private ReadOnly Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "FenriZaCommon")

    Public Sub New()
        ' Dispose is called first so that anything left under Root by an earlier run that stopped
        ' before cleanup cannot affect the assertions.
        Dispose()
        IO.Directory.CreateDirectory(Root & "/src/sub")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If IO.Directory.Exists(Root) Then IO.Directory.Delete(Root, True)
    End Sub

    <Fact>
    Public Sub GetPath_AdminDataLearningRootAndTargetdir()
        ' The AdminData path is built under the ApplicationData folder of whichever account runs
        ' the tests.
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Dalrorio\Narro10\DalrorioAdminData", GetPath(Path.AdminData))
        ' The test host's own folder is no Debug or Release build folder, so it is the root itself.
        Assert.Equal(Application.StartupPath, GetPath(Path.LearningRoot))
        レジストリキー削除("SOFTWARE\\Dalrorio", "Dalrorio10")
        ' With the install's registry key deleted just before, GetPath(Path.Targetdir) is expected
        ' to throw ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() GetPath(Path.Targetdir))
    End Sub

    <Fact>
    Public Sub フォルダのコピー_CopiesSubfoldersOverwritesAndResetsAttributes()
        IO.File.WriteAllText(Root & "/src/a.txt", "new")
        ' The source file is read-only, so the copy has to overwrite an existing file, and the
        ' check below shows the copied file no longer carries the ReadOnly attribute.
        IO.File.SetAttributes(Root & "/src/a.txt", IO.FileAttributes.ReadOnly)
        IO.File.WriteAllText(Root & "/src/sub/b.txt", "b")
        IO.Directory.CreateDirectory(Root & "/dest")
        ' dest/a.txt already holds "old", so reading "new" afterwards proves フォルダのコピー overwrites
        ' the file instead of skipping it.
        IO.File.WriteAllText(Root & "/dest/a.txt", "old")
        フォルダのコピー(Root & "/src", Root & "/dest")
        Assert.Equal("new", IO.File.ReadAllText(Root & "/dest/a.txt"))
        Assert.Equal("b", IO.File.ReadAllText(Root & "/dest/sub/b.txt"))
        Assert.False(IO.File.GetAttributes(Root & "/dest/a.txt").HasFlag(IO.FileAttributes.ReadOnly))
        ' A source folder that does not exist raises ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() フォルダのコピー(Root & "/missing", Root & "/dest2"))
    End Sub

    <Fact>
    Public Sub フォルダを根こそぎ削除_RemovesReadOnlyFilesAndSubfolders()
        IO.File.WriteAllText(Root & "/src/a.txt", "a")
        IO.File.WriteAllText(Root & "/src/sub/b.txt", "b")
        IO.File.SetAttributes(Root & "/src/a.txt", IO.FileAttributes.ReadOnly)
        ' Read-only files at both the top level and in the subfolder have to be removed for the
        ' whole folder to go.
        IO.File.SetAttributes(Root & "/src/sub/b.txt", IO.FileAttributes.ReadOnly)
        フォルダを根こそぎ削除(New IO.DirectoryInfo(Root & "/src"))
        Assert.False(IO.Directory.Exists(Root & "/src"))
    End Sub

    <Theory>
    <InlineData(レジストリ種別.LocalMachine)>
    <InlineData(レジストリ種別.CurrentUser)>
    Public Sub Registry_WritesReadsAndDeletes(ByVal Hive As レジストリ種別)
        Const Key As String = "SOFTWARE\DalrorioTests\Key"
        ' Before anything is written, a missing value reads back as the default that was passed
        ' in.
        Assert.Equal("none", レジストリ読み込み(Key, "Name", "none", Hive))
        レジストリ書き込み(Key, "Name", "値", Hive)
        レジストリ書き込み(Key & "\Sub", "Name", "sub", Hive)
        Assert.Equal("値", レジストリ読み込み(Key, "Name", "none", Hive))
        ' A name that is absent under a key that does exist also returns the default.
        Assert.Equal("none", レジストリ読み込み(Key, "Other", "none", Hive))
        レジストリ削除(Key, "Name", Hive)
        Assert.Equal("none", レジストリ読み込み(Key, "Name", "none", Hive))
        ' Deleting one value leaves the values of subkeys untouched.
        Assert.Equal("sub", レジストリ読み込み(Key & "\Sub", "Name", "none", Hive))
        レジストリキー削除("SOFTWARE", "DalrorioTests", Hive)
        ' レジストリキー削除 takes a parent path and a child name, and removing the child also removes its
        ' subkeys.
        Assert.Equal("none", レジストリ読み込み(Key & "\Sub", "Name", "none", Hive))
    End Sub

    <Fact>
    Public Sub 指定した階層上のパス_GoesUpEachLevel()
        ' A trailing separator counts as one level, so "/a/b/c/" up 1 gives "/a/b/c"; "/a/b/c" up
        ' 2 gives "/a", 0 leaves the path unchanged, and going past the root gives "".
        Assert.Equal("/a/b/c", 指定した階層上のパス("/a/b/c/", 1))
        Assert.Equal("/a", 指定した階層上のパス("/a/b/c", 2))
        Assert.Equal("/a/b", 指定した階層上のパス("/a/b", 0))
        Assert.Equal("", 指定した階層上のパス("/a", 5))
    End Sub
End Class
