''' <summary>
''' Checks that サイズ情報c reports sizes in thousands of bytes with banker's rounding: folder a
''' (1000+500=1500 bytes) gives 1.5→2, and folder b and three.bin (2500 bytes each) give 2.5→2.
''' Missing entries count 0, names lose their extension, and 合計 is 6. Remove rejects index 5 (of
''' five entries) and -1. Progress over 0–10 moves by each item's count and stays at 10 when 4+7
''' overshoots.
''' </summary>
Public Class SizeAndProgressTests
    <Fact>
    Public Sub Sizes_InThousandsOfBytesWithBankersRounding()
        Dim root As String = IO.Path.Combine(IO.Path.GetTempPath(), "FenriZaSizes")
        IO.Directory.CreateDirectory(root & "/a/sub")
        IO.Directory.CreateDirectory(root & "/b")
        IO.File.WriteAllBytes(root & "/a/one", New Byte(999) {})
        IO.File.WriteAllBytes(root & "/a/sub/two", New Byte(499) {})
        IO.File.WriteAllBytes(root & "/b/three.bin", New Byte(2499) {})
        Dim sizes As New サイズ情報c
        sizes.フォルダ情報取得(New ArrayList From {root & "/a", root & "/b", root & "/missing"})
        sizes.ファイル情報取得(New ArrayList From {root & "/b/three.bin", root & "/none.bin"})
        IO.Directory.Delete(root, True)
        Assert.Equal(6, sizes.合計サイズ)
        Assert.Equal("a(2)" & vbCrLf & "b(2)" & vbCrLf & "missing(0)" & vbCrLf & "three(2)" & vbCrLf & "none(0)" & vbCrLf & "合計(6)", sizes.ToString())
        Assert.Throws(Of ArgumentException)(Sub() sizes.Remove(5))
        Assert.Throws(Of ArgumentException)(Sub() sizes.Remove(-1))
    End Sub

    <Fact>
    Public Sub Progress_MovesByEachItemAndPinsFullOnOvershoot()
        Using p As New Progress(0, 10)
            Dim bar As ProgressBar = p.Controls.OfType(Of ProgressBar)().Single()
            p.処理開始(4, "data")
            Assert.Equal(4, bar.Value)
            Assert.Equal("data を処理しています。", p.Controls.OfType(Of Label)().Single().Text)
            p.処理開始(7, "log")
            Assert.Equal(10, bar.Value)
        End Using
    End Sub
End Class
