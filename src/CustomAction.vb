' Installer custom action run by setup. Install first requires an InstallSource value already in
' the registry and a valid target folder. It then saves three parameters into the installer state,
' records the target for GetPath, and runs an update program from the source folder, waiting for
' it to exit. Uninstall reads the saved target back and removes the install folder and the
' per-user data folder, keeping Act.ini across the deletion. It then deletes the registry key in
' both hives. Install wraps every error in InstallException, while Rollback and Uninstall swallow
' theirs.
Imports System.IO
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Collections
Imports System.Runtime.InteropServices
Imports System.Configuration.Install
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' RunInstaller(True) lets installer tooling discover this class and call its overrides.
''' </summary>
<RunInstaller(True)> _
Public Class CustomAction
    Inherits System.Configuration.Install.Installer

    Sub New()
        'コンポーネント デザイナの初期化に必要です。
        InitializeComponent()
    End Sub

    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        Try
            MyBase.Install(stateSaver)

            Dim InstallSource As String
            ' This value must exist before setup runs, and it also names the folder the update
            ' program is started from below.
            InstallSource = CStr(CommonCode.レジストリ読み込み("SOFTWARE\\Dalrorio\\Dalrorio10", "InstallSource", "", CommonCode.レジストリ種別.LocalMachine))
            If InstallSource = "" Then
                Throw New InstallException("インストーラーの起動方法が間違っています。SetupStart.exeを実行してください。")
            End If

            Dim Target, SeihinVersion, SubjectString As String
            ' Context.Parameters holds the parameters passed to the custom action; a name that is
            ' not present gives Nothing.
            Target = Context.Parameters("Target")
            SeihinVersion = Context.Parameters("SeihinVersion")
            SubjectString = Context.Parameters("SubjectString")
            ' Target is accepted only when it ends with a separator, its own folder name matches
            ' the next literal, and its parent's name matches the one after. For C:\P\A\B\, level
            ' 1 is C:\P\A\B and level 2 is C:\P\A. Both must exist for Dir to return their names.
            If Right(Target, 1) = "\" Then
                If Dir(CommonCode.指定した階層上のパス(Target, 1), FileAttribute.Directory) = "Dalrorio10" Then
                    If Dir(CommonCode.指定した階層上のパス(Target, 2), FileAttribute.Directory) = "Dalrorio" Then
                        'OK
                        GoTo TargetOK
                    End If
                End If
            End If
            Throw New InstallException("[インストール フォルダの選択]画面でインストールするフォルダを変更した場合は、「Dalrorio\Dalrorio10\」という文字を追加してください")
' Reached only through the GoTo; every other path hits the Throw before it.
TargetOK:
            ' Rollback and Uninstall read these entries back under the same keys.
            stateSaver.Add("Target", Target)
            stateSaver.Add("SeihinVersion", SeihinVersion)
            stateSaver.Add("SubjectString", SubjectString)
            ' Written to LocalMachine, the default hive, which is where GetPath looks for the
            ' install folder.
            CommonCode.レジストリ書き込み("SOFTWARE\\Dalrorio\\Dalrorio10", "Target", Target)
            ' Removed from both hives, so a later setup run fails the check above unless the value
            ' is written again.
            CommonCode.レジストリ削除("SOFTWARE\\Dalrorio\\Dalrorio10", "InstallSource", CommonCode.レジストリ種別.CurrentUser)
            CommonCode.レジストリ削除("SOFTWARE\\Dalrorio\\Dalrorio10", "InstallSource", CommonCode.レジストリ種別.LocalMachine)

            Dim P As New Process
            P.StartInfo.FileName = InstallSource + "\UpdateStart.exe"
            P.StartInfo.Arguments = "FirstInstall"
            P.Start()
            ' Setup does not finish until this process exits; its exit code is not examined.
            P.WaitForExit()

        Catch ex As Exception
            ' Every failure, including the InstallExceptions thrown above, is rewrapped with a
            ' prefix, the stack trace and the message; an InstallException makes the installation
            ' fail.
            Throw New InstallException("CustomAction：" + ex.Message + vbCrLf + ex.StackTrace)
        End Try
    End Sub

    Private Sub 解凍処理(ByVal ファイル名 As String, ByVal 解凍先 As String)
        Try
            If Dir(ファイル名, FileAttribute.Normal) <> "" Then '何故かDirに対して「*.lzh」とかを渡さないと動作しない。
                ' When no working directory is set, the started process inherits the current
                ' directory, so it runs in 解凍先.
                ChDir(解凍先) '解凍先にカレントディレクトリを設定（おまじない）
                Dim p As New Process
                p.StartInfo.FileName = ファイル名
                p.Start()
                ' WaitForInputIdle lets the main window exist before its handle is read and the
                ' window is moved to the top-left at 300 by 120 pixels.
                p.WaitForInputIdle()
                CommonCode.ウィンドウの位置とサイズの変更(p.MainWindowHandle, New Point(0, 0), New Size(300, 120))
                p.WaitForExit()
            End If
        Catch ex As Exception

        End Try
    End Sub


    Public Overrides Sub Rollback(ByVal savedState As System.Collections.IDictionary)
        ' Any error during rollback is swallowed, so rollback itself never throws.
        Try
            MyBase.Rollback(savedState)
            Dim Target, SeihinVersion, SubjectString As String
            Target = CStr(savedState("Target"))
            SeihinVersion = CStr(savedState("SeihinVersion"))
            SubjectString = CStr(savedState("SubjectString"))
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        Try
            MyBase.Uninstall(savedState)

            Dim Target, SeihinVersion, SubjectString As String
            Target = CStr(savedState("Target"))
            SeihinVersion = CStr(savedState("SeihinVersion"))
            SubjectString = CStr(savedState("SubjectString"))

            Dim App As Collections.ArrayList
            ' The folder deletion below would remove Act.ini, so it is parked in roaming
            ' application data first, and an older parked copy is removed so it cannot be restored
            ' by mistake.
            Dim ActPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Act.ini"
            'ActPathはアンインストール後も残るディレクトリ（actはアンインストール時に消されてしまうので一時的にAppDataに保存しておく）
            If Dir(ActPath, FileAttribute.Normal) <> "" Then Kill(ActPath)
            ' Install required Target to end with a separator, so plain concatenation names a file
            ' directly inside the install folder.
            If Dir(Target + "Act.ini") <> "" Then
                FileCopy(Target + "Act.ini", ActPath)
            End If

            App = New Collections.ArrayList
            ' One level up from Target with its trailing separator is the install folder itself,
            ' so the whole folder goes.
            App.Add(CommonCode.指定した階層上のパス(Target, 1))
            Call フォルダ削除処理(App)

            'Actファイルを戻す
            If Dir(ActPath, FileAttribute.Normal) <> "" Then
                ' The folder was just deleted, so it is recreated before the parked file is copied
                ' back and removed from application data.
                IO.Directory.CreateDirectory(CommonCode.指定した階層上のパス(Target, 1))
                FileCopy(ActPath, Target + "Act.ini")
                Kill(ActPath)
            End If

            'AppData内のフォルダを削除
            App = New Collections.ArrayList
            App.Add(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Dalrorio\Dalrorio10")
            Call フォルダ削除処理(App)

            ' Removes the subkey, including the Target value written at install, from both hives;
            ' a missing key is ignored.
            CommonCode.レジストリキー削除("SOFTWARE\\Dalrorio", "Dalrorio10", CommonCode.レジストリ種別.CurrentUser)
            CommonCode.レジストリキー削除("SOFTWARE\\Dalrorio", "Dalrorio10", CommonCode.レジストリ種別.LocalMachine)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub フォルダ削除処理(ByVal フォルダ名 As Collections.ArrayList)
        ' An empty list returns before any progress window is created.
        If フォルダ名.Count = 0 Then Exit Sub

        Dim サイズ As New サイズ情報c
        サイズ.フォルダ情報取得(フォルダ名)

        ' The window's range is the total size gathered above; each item reports its size and name
        ' to the window before it is deleted.
        Dim p As New Progress(0, サイズ.合計サイズ)
        p.Text = "フォルダ削除中です。しばらくお待ちください。"
        p.Show()
        ' DoEvents lets the window paint before the blocking deletion loop begins.
        Application.DoEvents()
        For Each i As サイズ情報 In サイズ
            p.処理開始(i.サイズ, i.名前)
            ' Missing folders are skipped, and a failure on one folder is swallowed so the
            ' remaining folders are still processed.
            If Dir(i.パス, FileAttribute.Directory) <> "" Then
                Try
                    CommonCode.フォルダを根こそぎ削除(New IO.DirectoryInfo(i.パス))
                Catch ex As Exception
                End Try
            End If
        Next
        p.Close()
    End Sub

    Private Sub ファイル削除処理(ByVal ファイル名 As Collections.ArrayList)
        ' Same flow as フォルダ削除処理, but sizes come from ファイル情報取得 and each existing file is removed
        ' with Kill, with errors ignored.
        If ファイル名.Count = 0 Then Exit Sub

        Dim サイズ As New サイズ情報c
        サイズ.ファイル情報取得(ファイル名)

        Dim p As New Progress(0, サイズ.合計サイズ)
        p.Text = "ファイル削除中です。しばらくお待ちください。"
        p.Show()
        Application.DoEvents()
        For Each i As サイズ情報 In サイズ
            p.処理開始(i.サイズ, i.名前)
            If Dir(i.パス, FileAttribute.Normal) <> "" Then
                Try
                    Kill(i.パス)
                Catch ex As Exception
                End Try
            End If
        Next
        p.Close()
    End Sub


    ' メモ 　:
    ' アンインストール中にアプリケーションとの相互動作を必要とする
    ' インストーラを設定するときには、Installerクラスを継承して
    ' 上の"RunInstaller(True)" 属性を付加し、overrideする必要がある 
    ' 変数　componentsはRunInstanllerメソッドで必要です。
    Private components As System.ComponentModel.IContainer
    'コンポーネント デザイナで必要です。
    'コンポーネント デザイナを使用して変更できます。
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Private Declare Function MoveWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Integer) As Integer

    ''' <summary>
    ''' リソースの破放
    ''' Disposeメソッドをオーバーライド
    ''' ここでコンポーネントを破放するコードを追加
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components is disposed only on an explicit Dispose call, while the Finally runs the
            ' base Dispose even if that throws.
            If disposing AndAlso Not components Is Nothing Then
                'コンポーネントの破放
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub


End Class
