Public Class ZenveLiaTests
    <Fact>
    Public Sub ParseInputAsDateFillsFieldsAndRefusesDayZero()
        Dim d As New zenrazoDate
        d.ParseInputAsDate("07.03.2021", "ddmmyyyy", ".", 50)
        Assert.Equal({7, 3, 2021}, {d.Day, d.Month, d.Year})
        Dim ex = Assert.Throws(Of Exception)(Sub() d.ParseInputAsDate("00.03.2021", "ddmmyyyy", ".", 50))
        Assert.StartsWith("День даты некорректен: ", ex.Message)
    End Sub

    <Fact>
    Public Sub GetFileNameWithoutExtensionKeepsTheDirectory()
        Assert.Equal("/data/roads", FileDialogs.GetFileNameWithoutExtension("/data/roads.shp"))
    End Sub
End Class
