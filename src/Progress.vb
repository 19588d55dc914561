' Shows a progress form whose bar advances by the running total of sizes passed to 処理開始, capped at
' the bar's Maximum, while a label names the item being processed.
Option Strict On
Option Explicit On
Imports Microsoft.VisualBasic

Public Class Progress
    Dim m_処理サイズ As Integer

    Dim m_処理済サイズ As Integer

    Private Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()
        
    End Sub

    Public Sub New(ByVal Minimum As Integer, ByVal Maximum As Integer)
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        ProgressBar1.Minimum = Minimum
        ProgressBar1.Maximum = Maximum
    End Sub

#Region "インストール"
    Public Sub 処理開始(ByVal 処理サイズ As Integer, ByVal メッセージ As String)
        Try
            メッセージラベル.Text = メッセージ & " を処理しています。"
            Me.m_処理サイズ = 処理サイズ
            ' The total carries over between calls, so with Maximum 100, calls with 60 then 50
            ' leave the bar at 100 instead of 110.
            Me.m_処理済サイズ += Me.m_処理サイズ
            If Me.m_処理済サイズ >= ProgressBar1.Maximum Then
                ProgressBar1.Value = ProgressBar1.Maximum
            Else
                ProgressBar1.Value = Me.m_処理済サイズ
            End If
            ' Lets the form repaint while the caller keeps working.
            Application.DoEvents()
            Me.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.SystemModal Or MsgBoxStyle.OkOnly)
        End Try
    End Sub

#End Region

End Class
