' Records file and folder sizes in units of 1000 bytes. サイズ情報 pairs a path with a size. サイズ情報c is
' a typed collection that fills itself from lists of paths, sums the sizes and formats them as
' text. A path that is not found gets size 0.
Imports System.Math
Imports System.IO
Public Class サイズ情報
    Private m_パス As String
    Private m_サイズ As Long

    Public Property パス() As String
        Get
            Return m_パス
        End Get
        Set(ByVal Value As String)
            m_パス = Value
        End Set
    End Property

    ''' <summary>
    ''' The String value is converted implicitly to and from the Long field, so a non-numeric string
    ''' fails on set.
    ''' </summary>
    Public Property サイズ() As String
        Get
            Return m_サイズ
        End Get
        Set(ByVal Value As String)
            m_サイズ = Value
        End Set
    End Property

    Public ReadOnly Property 名前() As String
        Get
            Return Path.GetFileNameWithoutExtension(m_パス)
        End Get
    End Property

End Class


Public Class サイズ情報c
    Inherits System.Collections.CollectionBase

    Default Public Property Item(ByVal ID As Integer) As サイズ情報
        Get
            Return CType(List(ID), サイズ情報)
        End Get
        Set(ByVal Value As サイズ情報)
            List(ID) = Value
        End Set
    End Property

    Public Sub Add(ByVal サイズ情報 As サイズ情報)
        List.Add(サイズ情報)
    End Sub

    Public Sub Remove(ByVal ID As Integer)
        ' Valid IDs run from 0 to Count - 1.
        If (ID > Count - 1 Or ID < 0) Then
            Throw New ArgumentException("このIDはサイズ情報cにありません")
        End If
        List.RemoveAt(ID)
    End Sub

    Public ReadOnly Property 合計サイズ() As Long
        Get
            Dim サイズ情報 As サイズ情報
            Dim サイズ As Long
            For Each サイズ情報 In List
                サイズ += サイズ情報.サイズ
            Next
            Return サイズ
        End Get
    End Property

    ''' <summary>
    ''' Two items a(5) and b(3) give "a(5)", "b(3)" and "合計(8)" on separate lines; an empty list
    ''' gives a line break followed by "合計(0)".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim サイズ情報 As サイズ情報
        Dim 結果 As String = ""
        For Each サイズ情報 In List
            If 結果 = "" Then
                結果 &= サイズ情報.名前 & "(" & サイズ情報.サイズ & ")"
            Else
                結果 &= vbCrLf & サイズ情報.名前 & "(" & サイズ情報.サイズ & ")"
            End If
        Next
        結果 &= vbCrLf & "合計(" & 合計サイズ & ")"
        Return 結果
    End Function

    Public Sub フォルダ情報取得(ByVal フォルダ名 As ArrayList)
        Dim Fso = CreateObject("Scripting.FileSystemObject")
        Dim folder
        Dim サイズ情報 As サイズ情報
        Dim I As Integer

        For I = 0 To フォルダ名.Count - 1
            サイズ情報 = New サイズ情報()
            サイズ情報.パス = CType(フォルダ名(I), String)
            ' Dir returns an empty string when the path is not found.
            If Dir(サイズ情報.パス, vbDirectory) <> "" Then
                folder = Fso.Getfolder(サイズ情報.パス)
                サイズ情報.サイズ = Math.Round(folder.size / 1000, 0)
            Else
                サイズ情報.サイズ = 0
            End If
            Me.Add(サイズ情報)
        Next
    End Sub

    Public Sub ファイル情報取得(ByVal ファイル名 As ArrayList)
        Dim Fso = CreateObject("Scripting.FileSystemObject")
        Dim サイズ情報 As サイズ情報
        Dim I As Integer

        For I = 0 To ファイル名.Count - 1
            サイズ情報 = New サイズ情報()
            サイズ情報.パス = CType(ファイル名(I), String)
            ' Files are measured with FileInfo.Length, using the same 1000 divisor and rounding as
            ' folders.
            If Dir(サイズ情報.パス, vbNormal) <> "" Then
                サイズ情報.サイズ = Math.Round(New FileInfo(サイズ情報.パス).Length / 1000, 0)
            Else
                サイズ情報.サイズ = 0
            End If
            Me.Add(サイズ情報)
        Next
    End Sub

End Class
