<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the shpconvert main form by reflection: each test gets a fresh folder holding a
''' three-record shapefile, sets the form's controls and private fields, calls its private steps or
''' clicks its buttons, and compares the files it writes byte for byte with Shapefile's output. The
''' assembly attribute keeps the tests serial, so the open forms that Boxes scans and the clipboard
''' belong to one test at a time.
''' </summary>
Public Class ShpConvertTests
    Implements IDisposable

    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    ''' <summary>
    ''' The form type is looked up by name once; its private members are reached with Hidden.
    ''' </summary>
    Private Shared ReadOnly FormType As Type = Assembly.Load("shpconvert").GetType("shp_convert.frmConvert")
    Private Shared ReadOnly Extensions() As String = {".shp", ".shx", ".dbf"}
    ''' <summary>
    ''' xUnit makes a new instance for every test, so every test gets its own folder, filled by the
    ''' constructor and deleted by Dispose.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The path has no extension, as strSHPFileName holds it; the extensions are appended for each
    ''' of the three files.
    ''' </summary>
    Private ReadOnly Source As String = Path.Combine(Folder, "roads")
    Private Form As Form

    Public Sub New()
        Directory.CreateDirectory(Folder)
        WriteSource(5)
    End Sub

    ''' <summary>
    ''' The form is disposed before the folder is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Form?.Dispose()
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Shapefile headers store their lengths and record numbers big-endian; reversing
    ''' BitConverter's bytes gives that order on a little-endian machine.
    ''' </summary>
    Private Shared Function BigEndian(ByVal Number As Integer) As Byte()
        Return BitConverter.GetBytes(Number).Reverse().ToArray()
    End Function

    ''' <summary>
    ''' The .shp, .shx and .dbf of a shapefile holding the given source records (1 to 3), numbered
    ''' 1, 2, 3... in that order, all of ShapeType. Record n has 8 * n bytes equal to n after its
    ''' type, so the records differ in length, and the .dbf row " recn ".
    ''' </summary>
    Private Shared Function Shapefile(ByVal Records() As Integer, ByVal ShapeType As Integer) As Byte()()
        ' For records {1, 2, 3} each .shp record takes 8 + 4 + 8n bytes (20, 28, 36), so the .shp
        ' is 184 bytes and the .shx 100 + 3 * 8 = 124.
        Dim Shp As New List(Of Byte), Shx As New List(Of Byte), Dbf As New List(Of Byte)
        For Each Part In {Shp, Shx}
            Part.AddRange(BigEndian(9994)) : Part.AddRange(New Byte(19) {})
            ' File length is counted in 16-bit words: 184 \ 2 = 92 for the .shp, 124 \ 2 = 62 for
            ' the .shx.
            Part.AddRange(BigEndian(If(Part Is Shp, 100 + Records.Sum(Function(n) 12 + 8 * n), 100 + 8 * Records.Length) \ 2))
            ' 4 + 20 + 4 + 4 + 4 + 64 bytes make the 100-byte header; the bounding box is left
            ' zero.
            Part.AddRange(BitConverter.GetBytes(1000)) : Part.AddRange(BitConverter.GetBytes(ShapeType)) : Part.AddRange(New Byte(63) {})
        Next
        ' dBASE header of 65 bytes: records of 6 bytes, one character field NAME of 5.
        Dbf.AddRange({3, 126, 1, 1}) : Dbf.AddRange(BitConverter.GetBytes(Records.Length)) : Dbf.AddRange({65, 0, 6, 0})
        ' The field name is padded to 11 bytes; 67 is "C", the character type, and the 13 ends the
        ' descriptors, so 32 + 32 + 1 = 65.
        Dbf.AddRange(New Byte(19) {}) : Dbf.AddRange(Text.Encoding.ASCII.GetBytes("NAME")) : Dbf.AddRange(New Byte(6) {})
        Dbf.AddRange({67, 0, 0, 0, 0, 5}) : Dbf.AddRange(New Byte(14) {}) : Dbf.Add(13)
        For i = 0 To Records.Length - 1
            Dim n = Records(i)
            ' The .shx entry is written before the record grows Shp, so it gets that record's
            ' offset in words; the first record gives 100 \ 2 = 50. The content is 2 + 4n words: 4
            ' type bytes plus 8n bytes.
            Shx.AddRange(BigEndian(Shp.Count \ 2)) : Shx.AddRange(BigEndian(2 + 4 * n))
            ' The record number is the position i + 1, not n, so records picked as 3, 2, 1 come
            ' out numbered 1, 2, 3.
            Shp.AddRange(BigEndian(i + 1)) : Shp.AddRange(BigEndian(2 + 4 * n))
            Shp.AddRange(BitConverter.GetBytes(ShapeType)) : Shp.AddRange(Enumerable.Repeat(CByte(n), 8 * n))
            ' A blank deletion flag plus five characters fill the 6-byte record.
            Dbf.AddRange(Text.Encoding.ASCII.GetBytes(" rec" & n & " "))
        Next
        ' 26 closes the .dbf.
        Dbf.Add(26)
        Return {Shp.ToArray(), Shx.ToArray(), Dbf.ToArray()}
    End Function

    ''' <summary>
    ''' The constructor writes polygons (type 5); tests that need another type write the source
    ''' again.
    ''' </summary>
    Private Sub WriteSource(ByVal ShapeType As Integer)
        Dim Files = Shapefile({1, 2, 3}, ShapeType)
        For k = 0 To 2
            File.WriteAllBytes(Source & Extensions(k), Files(k))
        Next
    End Sub

    ''' <summary>
    ''' The expected files come from the same builder, so header lengths, offsets, numbering, type
    ''' and .dbf rows are all checked at once.
    ''' </summary>
    Private Sub AssertWritten(ByVal Suffix As String, ByVal Records() As Integer, ByVal ShapeType As Integer)
        Dim Files = Shapefile(Records, ShapeType)
        For k = 0 To 2
            Assert.Equal(Files(k), File.ReadAllBytes(Source & Suffix & Extensions(k)))
        Next
    End Sub

    Private Function NewForm() As Form
        ' The form is kept in the Form field, so Ctl and Run act on it and Dispose closes it.
        Form = CType(Activator.CreateInstance(FormType), Form)
        Form.Show()
        Return Form
    End Function

    Private Function Ctl(ByVal Name As String) As Object
        ' Searches nested containers and returns Object, so callers can set Checked or Text
        ' late-bound; an unknown name throws on the index.
        Return Form.Controls.Find(Name, True)(0)
    End Function

    Private Sub Run(ByVal StepName As String)
        Try
            ' Reflection wraps whatever the step throws, so the inner exception is thrown again
            ' for the asserts to see it.
            FormType.GetMethod(StepName, Hidden).Invoke(Form, Nothing)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Sub

    ''' <summary>
    ''' Runs the two private steps directly, in this order, after setting every option, so no button
    ''' or confirmation is involved.
    ''' </summary>
    Private Sub Convert(ByVal Range As String, ByVal WholeFile As Boolean, ByVal Swap As Boolean, ByVal Merge As Boolean)
        If Form Is Nothing Then NewForm()
        Ctl("OptnConvertEntireFile").Checked = WholeFile
        Ctl("OptnConvertRecRange").Checked = Not WholeFile
        Ctl("CheckBoxConvert").Checked = Swap
        Ctl("CheckSingleFile").Checked = Merge
        Ctl("TxtRecRange").Text = Range
        ' The path is stored without extension, as the file dialog would leave it.
        FormType.GetField("strSHPFileName", Hidden).SetValue(Form, Source)
        Run("FillArrayRecordRange")
        Run("ConvertFiles")
    End Sub

    <Fact>
    Public Sub StartOpensTheMainWindowWithRecordNumberOne()
        ' The application object builds the main form the way startup does, so the test sees its
        ' initial state.
        Dim AppType = FormType.Assembly.GetType("shp_convert.My.MyApplication")
        Dim App = Activator.CreateInstance(AppType)
        AppType.GetMethod("OnCreateMainForm", Hidden).Invoke(App, Nothing)
        Form = CType(AppType.GetProperty("MainForm", Hidden).GetValue(App), Form)
        Form.Show()
        Assert.Equal("Копировать SHP-файл", Form.Text)
        Assert.Equal("Файл не выбран. Выберите файл.", Ctl("LabelSHPFileName").Text)
        Assert.True(Ctl("OptnConvertRecRange").Checked)
        Assert.Equal("1", Ctl("TxtRecRange").Text)
        ' The main window is the default instance that UI writes its banner to.
        FormType.Assembly.GetType("shp_convert.UI").GetMethod("BannerSay").Invoke(Nothing, {"Подождите..."})
        ' The banner text becomes the window title.
        Assert.Equal("Подождите...", Form.Text)
    End Sub

    <Fact>
    Public Sub ChoosingAShapefileShowsItsPathAndRefusesOtherFiles()
        NewForm()
        ' Boxes answers the dialog with the .shp; skipping its own entry, no other box may appear.
        Assert.Empty(Boxes.Answer(Sub() Ctl("ButtonSelectSHP").PerformClick(), Source & ".shp").Skip(1))
        Assert.Equal("Выбран файл: " & Source & ".shp", Ctl("LabelSHPFileName").Text)
        Assert.Equal(Source, FormType.GetField("strSHPFileName", Hidden).GetValue(Form))
        ' A .dbf is refused with an error, and the label and the stored name are reset to their
        ' empty state.
        Assert.Contains("Ошибка выбора SHP-файла: Выбранный файл, судя по его расширению, не является файлом формата .SHP",
                        Boxes.Answer(Sub() Ctl("ButtonSelectSHP").PerformClick(), Source & ".dbf"))
        Assert.Equal("Файл не выбран. Выберите файл.", Ctl("LabelSHPFileName").Text)
        Assert.Equal("", FormType.GetField("strSHPFileName", Hidden).GetValue(Form))
        ' The label is made to look as if a file were chosen, so the test can show that cancelling
        ' resets it.
        Ctl("LabelSHPFileName").Text = "Выбран файл:"
        Assert.Contains("Ошибка выбора SHP-файла: Файл не выбран", Boxes.Answer(Sub() Ctl("ButtonSelectSHP").PerformClick()))
        Assert.Equal("Файл не выбран. Выберите файл.", Ctl("LabelSHPFileName").Text)
    End Sub

    <Fact>
    Public Sub CopyingTheWholeFileSwapsTheTypesOnlyWhenAsked()
        ' The whole file goes to roads_converted; with swapping on, the polygons (5) become
        ' polylines (3), and with it off they stay 5.
        Convert("", True, True, False)
        AssertWritten("_converted", {1, 2, 3}, 3)
        Convert("", True, False, False)
        AssertWritten("_converted", {1, 2, 3}, 5)
    End Sub

    <Fact>
    Public Sub SwappingPairsPolygonsWithPolylinesAndLeavesOtherTypes()
        ' 3 and 5 swap, 13 and 15 swap, and points (1) are left as they are.
        For Each Pair In {({3, 5}), ({13, 15}), ({15, 13}), ({1, 1})}
            WriteSource(Pair(0))
            Convert("", True, True, False)
            AssertWritten("_converted", {1, 2, 3}, Pair(1))
        Next
    End Sub

    <Fact>
    Public Sub CopyingChosenRecordsWritesOneFileEach()
        ' Without merging, every record gets its own file with a ten-digit suffix, renumbered as
        ' record 1, and no _converted file is made.
        Convert("3,1-2", False, True, False)
        For Each n In {1, 2, 3}
            AssertWritten("_000000000" & n, {n}, 3)
        Next
        Assert.False(File.Exists(Source & "_converted.shp"))
    End Sub

    <Fact>
    Public Sub MergingChosenRecordsRenumbersThemInTheOrderNamed()
        ' Spaces and a descending range are accepted; merging keeps the order named, 3, 2, 1, and
        ' renumbers the records.
        Convert("3, 2-1", False, False, True)
        AssertWritten("_converted", {3, 2, 1}, 5)
        ' With no .shx and no .dbf beside it, the .shp alone is written.
        For Each Name In Directory.GetFiles(Folder).Where(Function(f) Not f.EndsWith("roads.shp"))
            File.Delete(Name)
        Next
        ' No box appears, and only the source and the converted .shp remain in the folder.
        Assert.Empty(Boxes.Answer(Sub() Convert("3, 2-1", False, False, True)))
        Assert.Equal(Shapefile({3, 2, 1}, 5)(0), File.ReadAllBytes(Source & "_converted.shp"))
        Assert.Equal(2, Directory.GetFiles(Folder).Length)
    End Sub

    <Fact>
    Public Sub WrongRecordNumbersAreRefusedBeforeAnythingIsWritten()
        NewForm()
        ' With no file chosen, clicking gives exactly one warning.
        Assert.Equal("Предупреждение: Сначала выберите SHP-файл для конвертации",
                     Boxes.Answer(Sub() Ctl("ButtonConvert").PerformClick()).Single())
        FormType.GetField("strSHPFileName", Hidden).SetValue(Form, Source)
        ' Refused: empty text, two dashes, zero, a non-number after a dash, and a bare non-number.
        For Each Range In {"", "1-2-3", "0", "2-x", "x"}
            Ctl("TxtRecRange").Text = Range
            Assert.StartsWith("Ошибка при вводе строки номеров: ", Boxes.Answer(Sub() Ctl("ButtonConvert").PerformClick()).First())
        Next
        ' 4 exceeds the 3 records; afterwards only the three source files exist, so nothing was
        ' written.
        Ctl("TxtRecRange").Text = "1,4"
        Assert.StartsWith("Ошибка при конвертации: Указан слишком большой номер записи. " & vbCrLf & "Номер записи не должен превышать 3.",
                          Boxes.Answer(Sub() Ctl("ButtonConvert").PerformClick()).First())
        Assert.Equal(3, Directory.GetFiles(Folder).Length)
    End Sub

    <Fact>
    Public Sub LoadingFromAReportTakesTheSecondWordOfEachPolygonLineOnce()
        Dim Report = Path.Combine(Folder, "import.ims")
        ' Only lines mentioning a polygon that is not simple count; their second number is taken,
        ' tabs also separate, and the repeated 5 is kept once, giving "5,7".
        File.WriteAllLines(Report, {"1 5 нет простоты полигона", "2 9 самопересечение", vbTab & "3" & vbTab & "7 нет простоты полигона", "4 5 нет простоты полигона"},
                           Text.Encoding.GetEncoding(1251))
        NewForm()
        Assert.Empty(Boxes.Answer(Sub() Ctl("ButtonLoadReportFile").PerformClick(), Report).Skip(1))
        Assert.Equal("5,7", Ctl("TxtRecRange").Text)
        ' A report without such lines gives a message and leaves the earlier range in place.
        File.WriteAllLines(Report, {"2 9 самопересечение"})
        Assert.Equal("Не найдено номеров записей: В файле «" & Report & "» не найдено ни одного номера записи.",
                     Boxes.Answer(Sub() Ctl("ButtonLoadReportFile").PerformClick(), Report).Last())
        Assert.Equal("5,7", Ctl("TxtRecRange").Text)
    End Sub

    <Fact>
    Public Sub LoadingFromTheClipboardReadsEveryLineAndRefusesOtherText()
        NewForm()
        ' Clipboard text is parsed the same way as a report.
        Clipboard.SetText("1 5 нет простоты полигона" & vbCrLf & "2 7 нет простоты полигона")
        Assert.Empty(Boxes.Answer(Sub() Ctl("ButtonLoadRecNumsFromClipboard").PerformClick()))
        Assert.Equal("5,7", Ctl("TxtRecRange").Text)
        Clipboard.SetText("2 9 самопересечение" & vbCrLf)
        Assert.Equal({"Не найдено номеров записей: В буфере обмена не найдено ни одного номера записи."},
                     Boxes.Answer(Sub() Ctl("ButtonLoadRecNumsFromClipboard").PerformClick()))
        ' A single line with no line break is refused, and so is text over 300 KB (307200 bytes),
        ' each with the same message.
        For Each Refused In {"1 5 нет простоты полигона", New String("x"c, 307200) & vbCrLf}
            Clipboard.SetText(Refused)
            Assert.Equal({"Ошибка загрузки номеров записей: В буфере обмена должен содержаться текст, скопированный туда из файла отчёта об импорте. Длина текста не должна превышать 300 килобайт. Попробуйте ещё раз."},
                         Boxes.Answer(Sub() Ctl("ButtonLoadRecNumsFromClipboard").PerformClick()))
        Next
        ' An empty clipboard gives the message without the length note; the range is still
        ' unchanged.
        Clipboard.Clear()
        Assert.Equal({"Ошибка загрузки номеров записей: В буфере обмена должен содержаться текст, скопированный туда из файла отчёта об импорте. Попробуйте ещё раз."},
                     Boxes.Answer(Sub() Ctl("ButtonLoadRecNumsFromClipboard").PerformClick()))
        Assert.Equal("5,7", Ctl("TxtRecRange").Text)
    End Sub

    <Fact>
    Public Sub TheOptionsSwitchTheRecordNumbersAndTheMergeBox()
        NewForm()
        ' Copying the whole file disables the record numbers and the merge box; choosing a range
        ' enables both again.
        Ctl("OptnConvertEntireFile").Checked = True
        Assert.False(Ctl("GroupBoxRecordNumbers").Enabled Or Ctl("CheckSingleFile").Enabled)
        Ctl("OptnConvertRecRange").Checked = True
        Assert.True(Ctl("GroupBoxRecordNumbers").Enabled And Ctl("CheckSingleFile").Enabled)
    End Sub
End Class
