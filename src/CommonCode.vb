' Shared helpers for the installer and the application. GetPath finds data locations in three
' ways: from roaming application data, from the executable's folder, or from an install folder
' recorded in the registry. The registry helpers read, write and delete values and keys in a
' chosen hive. The folder helpers copy a tree recursively, or delete a tree after clearing its
' read-only flags, and 指定した階層上のパス walks a path upward by a given number of levels. The
' install-folder lookup needs the Target value that CustomAction.Install writes with レジストリ書き込み,
' and it throws until that value exists.
Option Strict On
Option Explicit On

Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' ネストに使用するサブルーチン群です
''' </summary>
''' <remarks></remarks>
Public Class CommonCode

    ''' <summary>
    ''' Selects which value GetPath returns; Encrypt_PW is not a path.
    ''' </summary>
    Public Enum Path
        ''' <summary>
        ''' 管理者データのパス
        ''' </summary>
        ''' <remarks></remarks>
        AdminData
        ''' <summary>
        ''' 学習用データのパス
        ''' </summary>
        ''' <remarks></remarks>
        LearningRoot
        ''' <summary>
        ''' アプリケーションのファイルがおいてあるディレクトリ
        ''' </summary>
        ''' <remarks></remarks>
        Targetdir
        ''' <summary>
        ''' 暗号化用パスワード
        ''' </summary>
        ''' <remarks></remarks>
        Encrypt_PW
    End Enum
    ''' <summary>
    ''' 用途別のパスを返します
    ''' </summary>
    ''' <param name="Path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPath(ByVal Path As CommonCode.Path) As String
        Select Case Path
            Case CommonCode.Path.AdminData
                ' This is per-user roaming application data with a fixed subfolder appended; the
                ' folder is not created here.
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Dalrorio\Narro10\DalrorioAdminData"
            Case CommonCode.Path.LearningRoot
                Dim 実行されているアプリケーションの場所 As String
                実行されているアプリケーションの場所 = Application.StartupPath
                ' Given the Directory attribute and an existing path, Dir returns just the last
                ' folder name, so this detects running from a build output folder. For example,
                ' C:\work\app\bin\Debug gives "Debug", and three levels up yields C:\work. Any
                ' other startup folder comes back unchanged, because zero levels leaves the path
                ' as it is.
                If Dir(実行されているアプリケーションの場所, FileAttribute.Directory) = "Debug" OrElse Dir(実行されているアプリケーションの場所, FileAttribute.Directory) = "Release" Then
                    Return 指定した階層上のパス(実行されているアプリケーションの場所, 3)
                Else
                    Return 指定した階層上のパス(実行されているアプリケーションの場所, 0)
                End If
            Case CommonCode.Path.Targetdir
                ' レジストリ読み込み returns the empty default when the key or the value is missing, and
                ' that case becomes an exception, so callers never receive an empty install
                ' folder.
                Dim r As String = CStr(レジストリ読み込み("SOFTWARE\\Dalrorio\\Dalrorio10", "Target", ""))
                If r = "" Then
                    Throw New ArgumentException("ナレローがインストールされていません")
                Else
                    Return r
                End If
            Case CommonCode.Path.Encrypt_PW
                ' Returns a fixed string used as the password for encryption and decryption, not a
                ' path.
                Return "<ENCRYPTION_PASSWORD>" '暗号化 復号化のパスワード
            Case Else
                ' Only reached by undefined enum values cast from integers, which get an empty
                ' string.
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' フォルダを読み取り専用ファイルも含め根こそぎ削除します。
    ''' </summary>
    ''' <param name="dirInfo"></param>
    ''' <remarks></remarks>
    Public Shared Sub フォルダを根こそぎ削除(ByVal dirInfo As DirectoryInfo)
        ' A recursive Directory.Delete fails on read-only files, so the whole tree is cleared of
        ' that flag first; failures in either step reach the caller.
        RemoveReadonlyAttribute(dirInfo)
        dirInfo.Delete(True)
    End Sub
    ''' <summary>
    ''' フォルダ・ファイルの読み取り専用属性を削除する
    ''' </summary>
    ''' <param name="dirInfo"></param>
    ''' <remarks></remarks>
    Private Shared Sub RemoveReadonlyAttribute(ByVal dirInfo As DirectoryInfo)
        'ディレクトリの属性を変更
        If (dirInfo.Attributes And FileAttributes.ReadOnly) > 0 Then
            ' Assigning Normal replaces the whole attribute set, so hidden and system flags are
            ' cleared along with read-only.
            dirInfo.Attributes = FileAttributes.Normal
        End If
        'ディレクトリ内のすべてのファイルの属性を変更
        Dim f As FileInfo
        For Each f In dirInfo.GetFiles()
            If (f.Attributes And FileAttributes.ReadOnly) > 0 Then
                f.Attributes = FileAttributes.Normal
            End If
        Next
        'サブディレクトリに対して再帰的に呼び出す
        Dim d As DirectoryInfo
        ' Each level clears its own files before descending, so recursion depth follows the folder
        ' nesting.
        For Each d In dirInfo.GetDirectories()
            RemoveReadonlyAttribute(d)
        Next
    End Sub
    ''' <summary>
    ''' 指定したディレクトリの配下にある、全てのファイルおよびサブディレクトリを、
    ''' 指定し たディレクトリの配下にコピーする 
    ''' </summary>
    ''' <param name="SourceDirectory">コピーしたいフォルダパス</param>
    ''' <param name="DestDirectory">コピー先</param>
    ''' <remarks></remarks>
    Public Shared Sub フォルダのコピー(ByVal SourceDirectory As String, ByVal DestDirectory As String)
        Try
            Dim Separator As String
            Separator = ""
            ' The separator is added only when DestDirectory lacks a trailing one, so names join
            ' correctly either way.
            If Right(DestDirectory, 1) <> System.IO.Path.DirectorySeparatorChar Then
                Separator = System.IO.Path.DirectorySeparatorChar
            End If
            If Not System.IO.Directory.Exists(DestDirectory) Then '存在しない場合
                ' フォルダを作成する
                System.IO.Directory.CreateDirectory(DestDirectory)
            End If
            ' The destination folder's attributes are reset to Normal whether it was just created
            ' or already existed.
            System.IO.File.SetAttributes(DestDirectory, System.IO.FileAttributes.Normal) '復活
            Dim fileInfo As System.IO.FileInfo
            Dim directoryInfo As System.IO.DirectoryInfo
            'フォルダの配下のファイルのコピー
            directoryInfo = New System.IO.DirectoryInfo(SourceDirectory)
            For Each fileInfo In directoryInfo.GetFiles()
                ' Overwrite is True, so files of the same name are replaced; destination files
                ' with no source counterpart stay in place.
                System.IO.File.Copy(fileInfo.FullName, DestDirectory & Separator & fileInfo.Name, True)
                ' A copy keeps the source attributes, so each copy is reset to Normal and no
                ' read-only flag carries over.
                System.IO.File.SetAttributes(DestDirectory & Separator & fileInfo.Name, System.IO.FileAttributes.Normal) '復活
            Next
            'フォルダの配下のフォルダに対する再帰呼び出し
            directoryInfo = New System.IO.DirectoryInfo(SourceDirectory)
            ' Each subfolder recurses with the matching destination path, and the recursive call
            ' creates that folder; copying C:\a to D:\b puts C:\a\x\f.txt at D:\b\x\f.txt.
            For Each subDirectoryInfo As System.IO.DirectoryInfo In directoryInfo.GetDirectories()
                フォルダのコピー(subDirectoryInfo.FullName, DestDirectory & Separator & subDirectoryInfo.Name)
            Next
        Catch ex As Exception
            ' A failure at any depth is caught at every outer level and rethrown as this
            ' ArgumentException with a fixed message, so the caller sees the same type and text
            ' whatever failed.
            Throw New ArgumentException("フォルダコピー中の例外")
        End Try
    End Sub
    ''' <summary>
    ''' レジストリの値を読み込みます。
    ''' </summary>
    ''' <param name="フォルダのパス"></param>
    ''' <param name="レジストリ名"></param>
    ''' <param name="既定値"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function レジストリ読み込み(ByVal フォルダのパス As String, ByVal レジストリ名 As String, Optional ByVal 既定値 As Object = "Not Found", Optional ByVal レジストリ種別 As CommonCode.レジストリ種別 = CommonCode.レジストリ種別.LocalMachine) As Object
        ' OpenSubKey returns Nothing for a missing subkey, and Using accepts Nothing. The GetValue
        ' call below then throws, and the Catch turns that into the default, which is "Not Found"
        ' when the caller omits 既定値.
        Try
            Dim Key As RegistryKey
            Select Case レジストリ種別
                Case CommonCode.レジストリ種別.LocalMachine
                    ' A read-only open is enough for GetValue.
                    Key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(フォルダのパス)
                Case CommonCode.レジストリ種別.CurrentUser
                    Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(フォルダのパス)
                Case Else
                    Key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(フォルダのパス)
            End Select
            Using Key
                ' A missing value in an existing key yields 既定値 without an exception; a found
                ' value keeps its registry type, so callers convert it, for example with CStr.
                Return Key.GetValue(レジストリ名, 既定値)
            End Using
        Catch ex As Exception
            Return 既定値
        End Try
    End Function
    ''' <summary>
    ''' Selects the hive; every registry helper treats an undefined value as LocalMachine.
    ''' </summary>
    Public Enum レジストリ種別
        LocalMachine
        CurrentUser
    End Enum
    ''' <summary>
    ''' レジストリに値を書き込みます
    ''' </summary>
    ''' <param name="フォルダのパス"></param>
    ''' <param name="レジストリ名"></param>
    ''' <param name="値"></param>
    ''' <remarks></remarks>
    Public Shared Sub レジストリ書き込み(ByVal フォルダのパス As String, ByVal レジストリ名 As String, ByVal 値 As Object, Optional ByVal レジストリ種別 As CommonCode.レジストリ種別 = CommonCode.レジストリ種別.LocalMachine)
        Dim Hive As RegistryKey
        Select Case レジストリ種別
            Case CommonCode.レジストリ種別.LocalMachine
                Hive = Microsoft.Win32.Registry.LocalMachine
            Case CommonCode.レジストリ種別.CurrentUser
                Hive = Microsoft.Win32.Registry.CurrentUser
            Case Else
                Hive = Microsoft.Win32.Registry.LocalMachine
        End Select
        ' CreateSubKey opens the key writable and creates it and any missing parents. Unlike the
        ' read and delete helpers there is no Catch here, so permission failures reach the caller.
        Using Key As RegistryKey = Hive.CreateSubKey(フォルダのパス)
            ' SetValue infers the registry kind from the .NET type, so a String is stored as a
            ' string value.
            Key.SetValue(レジストリ名, 値)
        End Using
    End Sub
    ''' <summary>
    ''' レジストリの値を削除します。
    ''' </summary>
    ''' <param name="フォルダのパス"></param>
    ''' <param name="レジストリ名"></param>
    ''' <remarks></remarks>
    Public Shared Sub レジストリ削除(ByVal フォルダのパス As String, ByVal レジストリ名 As String, Optional ByVal レジストリ種別 As CommonCode.レジストリ種別 = CommonCode.レジストリ種別.LocalMachine)
        Try
            Dim Key As RegistryKey
            Select Case レジストリ種別
                Case CommonCode.レジストリ種別.LocalMachine
                    ' Opened writable because DeleteValue needs write access.
                    Key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(フォルダのパス, True)
                Case CommonCode.レジストリ種別.CurrentUser
                    Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(フォルダのパス, True)
                Case Else
                    Key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(フォルダのパス, True)
            End Select
            ' False makes an absent value no error; an absent key leaves Key as Nothing, and the
            ' resulting exception is swallowed like every other failure here.
            Key.DeleteValue(レジストリ名, False)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' レジストリキーを削除します
    ''' </summary>
    ''' <param name="フォルダのパス"></param>
    ''' <param name="キー"></param>
    ''' <remarks></remarks>
    Public Shared Sub レジストリキー削除(ByVal フォルダのパス As String, ByVal キー As String, Optional ByVal レジストリ種別 As CommonCode.レジストリ種別 = CommonCode.レジストリ種別.LocalMachine)
        Try
            Select Case レジストリ種別
                Case CommonCode.レジストリ種別.LocalMachine
                    ' DeleteSubKeyTree removes キー and everything below it; a missing parent or
                    ' subkey, or missing rights, ends silently in the empty Catch.
                    Microsoft.Win32.Registry.LocalMachine.OpenSubKey(フォルダのパス, True).DeleteSubKeyTree(キー)
                Case CommonCode.レジストリ種別.CurrentUser
                    Microsoft.Win32.Registry.CurrentUser.OpenSubKey(フォルダのパス, True).DeleteSubKeyTree(キー)
                Case Else
                    Microsoft.Win32.Registry.LocalMachine.OpenSubKey(フォルダのパス, True).DeleteSubKeyTree(キー)
            End Select
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' 指定した階層上のパスを返します
    ''' </summary>
    ''' <param name="FileOrFolderPath"></param>
    ''' <param name="階層"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function 指定した階層上のパス(ByVal FileOrFolderPath As String, ByVal 階層 As Integer) As String
        Dim 現在のパス As String = FileOrFolderPath, i As Integer
        ' When 階層 is zero or less the loop does not run and the input comes back unchanged.
        For i = 0 To 階層 - 1
            現在のパス = System.IO.Path.GetDirectoryName(現在のパス)
            ' GetDirectoryName returns Nothing above a root. C:\a\b\ gives C:\a\b at level 1,
            ' because the trailing separator counts as an empty last segment, and C:\a at level 2;
            ' C:\ gives an empty string at level 1.
            If 現在のパス Is Nothing Then
                Return ""
            End If
        Next
        Return 現在のパス
    End Function
    ''' <summary>
    ''' 指定したハンドルのウインドウの位置とサイズを変更します
    ''' </summary>
    ''' <param name="ハンドル"></param>
    ''' <param name="位置"></param>
    ''' <param name="サイズ"></param>
    ''' <remarks></remarks>
    Public Shared Sub ウィンドウの位置とサイズの変更(ByVal ハンドル As IntPtr, ByVal 位置 As Point, ByVal サイズ As Size)
        ' Passing 1 as bRepaint asks for a redraw after the move; the success flag MoveWindow
        ' returns is discarded.
        MoveWindow(ハンドル, 位置.X, 位置.Y, サイズ.Width, サイズ.Height, 1)
    End Sub
    ''' <summary>
    ''' 指定したハンドルのウィンドウの位置とサイズを変更します
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <param name="nWidth"></param>
    ''' <param name="nHeight"></param>
    ''' <param name="bRepaint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Declare Function MoveWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Integer) As Integer
End Class
