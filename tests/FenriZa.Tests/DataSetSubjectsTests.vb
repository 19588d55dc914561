''' <summary>
''' Checks that 科目ID in 科目tbl is a unique key that cannot be null: a duplicate raises
''' ConstraintException and Nothing raises NoNullAllowedException, while an unknown ID makes
''' FindBy科目ID return Nothing. After a WriteXml/ReadXml round trip, both rows come back, and a
''' Version that was never set is still null.
''' </summary>
Public Class DataSetSubjectsTests
    <Fact>
    Public Sub Subjects_FoundBy科目IDAndReadBackFromXml()
        Dim subjects As New DataSetSubjects
        subjects.科目tbl.Add科目tblRow("国語", "1.0")
        Dim row As DataSetSubjects.科目tblRow = subjects.科目tbl.New科目tblRow()
        row.科目ID = "算数"
        subjects.科目tbl.Add科目tblRow(row)
        Assert.Throws(Of ConstraintException)(Sub() subjects.科目tbl.Add科目tblRow("国語", "2.0"))
        Assert.Throws(Of NoNullAllowedException)(Sub() subjects.科目tbl.Add科目tblRow(Nothing, "2.0"))
        Assert.Null(subjects.科目tbl.FindBy科目ID("理科"))

        Dim xml As New IO.StringWriter
        subjects.WriteXml(xml)
        Dim back As New DataSetSubjects
        back.ReadXml(New IO.StringReader(xml.ToString()))
        Assert.Equal(2, back.科目tbl.Count)
        Assert.Equal("1.0", back.科目tbl.FindBy科目ID("国語").Version)
        Assert.True(back.科目tbl.FindBy科目ID("算数").IsVersionNull())
    End Sub
End Class
