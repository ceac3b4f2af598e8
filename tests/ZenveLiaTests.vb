''' <summary>
''' Checks the shared zenveLia helpers from outside: message boxes, date parsing and writing, file
''' dialogs and integer bounds. Boxes answers every modal window a call opens and records it as
''' "title: text", so the tests compare the default titles and texts and the order in which the
''' boxes are shown. The dialog test works in a temporary folder of its own and deletes it
''' afterwards.
''' </summary>
Public Class ZenveLiaTests
    <Fact>
    Public Sub MessagesShowTheirBoxWithDefaultTitleAndText()
        Assert.Equal({"Ошибка: Недокументированная ошибка. Свяжитесь с разработчиком.",
                      "Предупреждение: Осторожно",
                      "Итог: Недокументированное сообщение. Свяжитесь с разработчиком.",
                      "Ошибка: Снова"},
                     Boxes.Answer(Sub()
                                      ' Nothing or empty text and title fall back to defaults;
                                      ' ErrorMessageOnce with False shows nothing, so only four
                                      ' boxes appear.
                                      Messages.ErrorMessage(Nothing, "")
                                      Messages.WarningMessage("Осторожно", Nothing)
                                      Messages.InfoMessage("", "Итог")
                                      Messages.ErrorMessageOnce("Скрыто", "", False)
                                      Messages.ErrorMessageOnce("Снова", "", True)
                                  End Sub))
    End Sub

    <Fact>
    Public Sub ParseInputAsDateFillsFieldsAndRefusesDayZero()
        Dim d As New zenrazoDate
        d.ParseInputAsDate("07.03.2021", "ddmmyyyy", ".", 50)
        Assert.Equal({7, 3, 2021}, {d.Day, d.Month, d.Year})
        Dim ex = Assert.Throws(Of Exception)(Sub() d.ParseInputAsDate("00.03.2021", "ddmmyyyy", ".", 50))
        Assert.StartsWith("День даты некорректен: ", ex.Message)
    End Sub

    <Fact>
    Public Sub DateWritesComparesAndRefusesBadInput()
        Dim d As New zenrazoDate With {.Day = 7, .Month = 3, .Year = 2021}
        ' The date is written year first, whatever order the format string names.
        Assert.Equal("2021-03-07", d.AsString("ddmmyyyy", "-", 50))
        Assert.True(d.IsEqual(New zenrazoDate With {.Day = 7, .Month = 3, .Year = 2021}))
        Assert.False(d.IsEqual(New zenrazoDate With {.Day = 7, .Month = 4, .Year = 2021}))
        For Each Bad In {Nothing, "7.3.2", "07.03", "07.03.year"}
            Assert.Throws(Of Exception)(Sub() d.ParseInputAsDate(Bad, "ddmmyyyy", ".", 50))
        Next
        Assert.StartsWith("Месяц даты некорректен: ", Assert.Throws(Of Exception)(Sub() d.ParseInputAsDate("07.13.2021", "ddmmyyyy", ".", 50)).Message)
        Assert.Throws(Of Exception)(Sub() d.ParseInputAsDate("07.03.2021", "ddmmyyyy", ".", 100))
        Assert.Throws(Of Exception)(Sub() d.AsString("ddmm", "-", 50))
        ' The failed parses leave the fields from the last good value.
        Assert.Equal({7, 3, 2021}, {d.Day, d.Month, d.Year})
    End Sub

    <Fact>
    Public Sub GetExistingFileNameReturnsTheChosenFileAndThrowsOnCancel()
        ' A folder of its own, so that the dialog is never left standing in the temporary folder,
        ' where images would make Mono's dialog hang as it makes their thumbnails.
        Dim Chosen = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName, "chosen.txt")
        File.WriteAllText(Chosen, "")
        Dim Result As String = Nothing
        ' Boxes answers the first dialog with Chosen; the second gets no file name and is
        ' cancelled, which must throw.
        Boxes.Answer(Sub() Result = FileDialogs.GetExistingFileName("Выбор", "Все файлы|*.*", Nothing), Chosen)
        Assert.Equal(Chosen, Result)
        Boxes.Answer(Sub() Assert.Throws(Of Exception)(Function() FileDialogs.GetExistingFileName("Выбор", "Все файлы|*.*", Chosen)))
        Directory.Delete(Path.GetDirectoryName(Chosen), True)
    End Sub

    <Fact>
    Public Sub GetFileNameWithoutExtensionKeepsTheDirectory()
        Assert.Equal("/data/roads", FileDialogs.GetFileNameWithoutExtension("/data/roads.shp"))
    End Sub

    <Fact>
    Public Sub ValidInputAsIntegerHonoursItsBounds()
        ' MinAllowed and MaxAllowed decide whether the bound values themselves pass.
        FormControls.ValidInputAsInteger("31", 0, 31, False, True)
        FormControls.ValidInputAsInteger("0", 0, 31, True, False)
        For Each Refused In {"0", "32", "x", "", "2.5"}
            Assert.Throws(Of Exception)(Sub() FormControls.ValidInputAsInteger(Refused, 0, 31, False, True))
        Next
        Assert.Throws(Of Exception)(Sub() FormControls.ValidInputAsInteger("31", 0, 31, True, False))
    End Sub
End Class
