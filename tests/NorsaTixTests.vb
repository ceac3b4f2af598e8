''' <summary>
''' Exercises the shared helpers through their public calls: text-file readers, plane geometry, XML
''' reading and writing, string cleaning and splitting, field-name checks, the event log and the
''' nested string trees. Each test builds its own input, asserts exact outputs and checks which
''' malformed inputs throw. P builds the points used by the geometry tests. TempFile writes lines in
''' a chosen encoding, so the readers are checked against bytes of a known code page. The event-log
''' test makes its own folder and deletes it at the end.
''' </summary>
Public Class NorsaTixTests
    ''' <summary>
    ''' Lets point literals fit inline in the geometry asserts.
    ''' </summary>
    Private Shared Function P(ByVal X As Double, ByVal Y As Double) As Point2D
        Return New Point2D With {.X = X, .Y = Y}
    End Function

    ''' <summary>
    ''' The caller picks the encoding, so the same lines can be stored as code page 1251 or UTF-8
    ''' and read back by a reader told to expect it.
    ''' </summary>
    Private Shared Function TempFile(ByVal Lines() As String, ByVal Encoding As Text.Encoding) As String
        Dim Name = Path.GetTempFileName()
        File.WriteAllLines(Name, Lines, Encoding)
        Return Name
    End Function

    <Fact>
    Public Sub TextFileReaderCountsLinesAndUnGetRepeatsOne()
        ' Writing and reading both use code page 1251, so the Cyrillic lines compare equal only if
        ' the reader decodes with the encoding it was given.
        Dim Reader As New TextFileReader(TempFile({"один", "два"}, Text.Encoding.GetEncoding(1251)), Text.Encoding.GetEncoding(1251))
        Assert.Equal("один", Reader.ReadLine())
        ' UnGet steps back only one line, however often it is called in a row: after two calls the
        ' next read is still the first line.
        Reader.UnGet()
        Reader.UnGet()
        Assert.Equal("один", Reader.ReadLine())
        Assert.Equal("два", Reader.ReadLine())
        Assert.True(Reader.EndOfStream)
        ' UnGet after the last line clears EndOfStream and repeats that line, yet
        ' CurrentLineNumber stays 2, counting lines rather than reads.
        Reader.UnGet()
        Assert.False(Reader.EndOfStream)
        Assert.Equal("два", Reader.ReadLine())
        Assert.Equal(2, Reader.CurrentLineNumber)
        ' Past the end ReadLine gives Nothing instead of throwing.
        Assert.Null(Reader.ReadLine())
        Reader.Close()
    End Sub

    <Fact>
    Public Sub HugeTextFileNumbersLinesFromOneInItsEncoding()
        ' Lines are numbered from 1; the instance below sets no encoding and still reads this 1251
        ' file correctly.
        Dim Name = TempFile({"первая", "вторая", "третья"}, Text.Encoding.GetEncoding(1251))
        Dim Huge As New HugeTextFile
        Huge.Open(Name)
        Assert.Equal(3, Huge.StringCount)
        Assert.Equal("вторая", Huge.GetStringByNumber(2))
        Assert.Equal("третья", Huge(3))
        ' 0 and StringCount + 1 are both out of range and throw.
        Assert.Throws(Of Exception)(Function() Huge(0))
        Assert.Throws(Of Exception)(Function() Huge(4))
        ' A failed Open must leave the file that is already open in place, so StringCount is still
        ' 3 afterwards, and Close brings it to 0.
        Assert.Throws(Of Exception)(Sub() Huge.Open(Name & ".absent"))
        Assert.Equal(3, Huge.StringCount)
        Huge.Close()
        Assert.Equal(0, Huge.StringCount)
        ' TextEncoding is set before Open, because the file is decoded when it is opened.
        Dim Utf As New HugeTextFile With {.TextEncoding = Text.Encoding.UTF8}
        Utf.Open(TempFile({"ёж"}, Text.Encoding.UTF8))
        Assert.Equal("ёж", Utf(1))
    End Sub

    <Fact>
    Public Sub PointsGiveDistancesAnglesAndPolarPoints()
        ' dx = 3 and dy = 4, so the distance is 5.
        Assert.Equal(5, Distance2D(1, 1, 4, 5))
        ' Angles run counterclockwise from the positive X axis in the range 0 to 360, so (0, -5)
        ' gives 270 rather than -90; the targets lie at different distances to show that only
        ' direction counts.
        Dim Expected = {0, 45, 90, 135, 180, 225, 270, 315}
        Dim Targets = {P(2, 0), P(1, 1), P(0, 5), P(-1, 1), P(-3, 0), P(-1, -1), P(0, -5), P(1, -1)}
        For i = 0 To 7
            Assert.Equal(Expected(i), AngleBetweenTwoPointsInDegrees(P(0, 0), Targets(i)), 9)
        Next
        ' Coincident points, or a Nothing point, have no direction and must throw.
        Assert.Throws(Of Exception)(Function() AngleBetweenTwoPointsInDegrees(P(2, 3), P(2, 3)))
        Assert.Throws(Of Exception)(Function() AngleBetweenTwoPointsInDegrees(Nothing, P(2, 3)))
        ' Whole turns are removed while the sign is kept: 725 - 2 * 360 = 5, and -30 stays -30
        ' rather than becoming 330.
        Assert.Equal(5, DropLoops(725, 360), 9)
        Assert.Equal(-30, DropLoops(-30, 360), 9)
        ' 450 degrees acts as 90, so going 2 from (1, 1) straight up gives (1, 3).
        Dim Result = Polar(P(1, 1), 2, 450)
        Assert.Equal(1, Result.X, 9)
        Assert.Equal(3, Result.Y, 9)
    End Sub

    <Fact>
    Public Sub DistanceFromPointToSegmentSetsItsFlags()
        ' The flags and R are ByRef outputs, refilled by every call below.
        Dim OnDirect, Inside, RightOfDirect, RightOfCut, AtEnd As Boolean, R As Double
        ' (4, -3) lies 3 below the segment from (0, 0) to (10, 0), with its foot inside the
        ' segment; heading along +X, negative Y is the right-hand side.
        DistanceBetweenPointAndLine2D(P(0, 0), P(10, 0), P(4, -3), OnDirect, Inside, RightOfDirect, RightOfCut, AtEnd, R)
        Assert.Equal({True, True, False}, {Inside, RightOfDirect, OnDirect})
        Assert.Equal(3, R, 9)
        ' A point on the segment is OnDirect and Inside, and it is not on the right.
        DistanceBetweenPointAndLine2D(P(0, 0), P(10, 0), P(5, 0), OnDirect, Inside, RightOfDirect, RightOfCut, AtEnd, R)
        Assert.Equal({True, True, False}, {Inside, OnDirect, RightOfDirect})
        ' (13, 4) lies beyond the end (10, 0), so R is its distance to that end, sqrt(3² + 4²) =
        ' 5. RightOfCut marks points past the end, and AtEnd stays False.
        DistanceBetweenPointAndLine2D(P(0, 0), P(10, 0), P(13, 4), OnDirect, Inside, RightOfDirect, RightOfCut, AtEnd, R)
        Assert.Equal({False, True, False}, {Inside, RightOfCut, AtEnd})
        Assert.Equal(5, R, 9)
        ' (-3, -4) lies before the start, so RightOfCut is False and R = 5 is the distance to (0,
        ' 0).
        DistanceBetweenPointAndLine2D(P(0, 0), P(10, 0), P(-3, -4), OnDirect, Inside, RightOfDirect, RightOfCut, AtEnd, R)
        Assert.Equal({False, False}, {Inside, RightOfCut})
        Assert.Equal(5, R, 9)
        ' (10, 2) falls exactly at the end point, which sets AtEnd together with RightOfCut.
        DistanceBetweenPointAndLine2D(P(0, 0), P(10, 0), P(10, 2), OnDirect, Inside, RightOfDirect, RightOfCut, AtEnd, R)
        Assert.True(AtEnd And RightOfCut)
        ' A zero-length segment has no direction and must throw.
        Assert.Throws(Of Exception)(Sub() DistanceBetweenPointAndLine2D(P(0, 0), P(0, 0), P(1, 1), OnDirect, Inside, RightOfDirect, RightOfCut, AtEnd, R))
    End Sub

    <Fact>
    Public Sub IntersectionOfTwoLinesFindsOnlyProperCrossings()
        ' y = x / 2 and y = 2 - x / 2 meet at x = 2, which gives (2, 1) inside both segments.
        Dim Cross = IntersectionOfTwoLines(P(0, 0), P(4, 2), P(0, 2), P(4, 0), False)
        Assert.Equal(2, Cross.X, 9)
        Assert.Equal(1, Cross.Y, 9)
        ' A vertical and a horizontal segment cross at (2, 1), a point inside both of them.
        Cross = IntersectionOfTwoLines(P(1, 1), P(3, 1), P(2, 5), P(2, 0), False)
        Assert.Equal(2, Cross.X, 9)
        Assert.Equal(1, Cross.Y, 9)
        ' Refused, in order: segments that only share the end point (2, 2); parallel segments;
        ' lines y = x and y = 3 - x, which meet at (1.5, 1.5) outside both segments; and a
        ' zero-length second segment.
        For Each Refused In {({P(0, 0), P(2, 2), P(2, 2), P(4, 0)}), ({P(0, 0), P(2, 0), P(0, 1), P(2, 1)}),
                             ({P(0, 0), P(1, 1), P(3, 0), P(2, 1)}), ({P(0, 0), P(2, 2), P(1, 0), P(1, 0)})}
            Assert.Throws(Of Exception)(Function() IntersectionOfTwoLines(Refused(0), Refused(1), Refused(2), Refused(3), False))
        Next
    End Sub

    <Fact>
    Public Sub CircleCoordsGivesEveryPointFromAngleZero()
        ' The expected points lie at distance 1 from (1, 2), so the 2 passed acts as a diameter;
        ' point i lies at i * 45 degrees, starting at angle 0 and turning counterclockwise.
        Dim Points = CircleCoords(P(1, 2), 2, 8)
        Assert.Equal(8, Points.Length)
        For i = 0 To 7
            Assert.Equal(1 + Math.Cos(i * Math.PI / 4), Points(i).X, 9)
            Assert.Equal(2 + Math.Sin(i * Math.PI / 4), Points(i).Y, 9)
        Next
        ' Refused: a size of zero, fewer than 3 points, more than 1000 points, and a 1e-12 circle
        ' at a centre near 1e6, where Double spacing (about 1e-10) cannot keep the points apart.
        Assert.Throws(Of Exception)(Function() CircleCoords(P(0, 0), 0, 8))
        Assert.Throws(Of Exception)(Function() CircleCoords(P(0, 0), 2, 2))
        Assert.Throws(Of Exception)(Function() CircleCoords(P(0, 0), 2, 1001))
        Assert.Throws(Of Exception)(Function() CircleCoords(P(1000000, 1000000), 0.000000000001, 3))
    End Sub

    <Fact>
    Public Sub TransformCoefficientsFindsCentresTurnAndScale()
        ' Element 0 is unused; the pairs from index 1 give the four points (1, 0), (0, 1), (-1,
        ' 0), (0, -1), centred on the origin.
        Dim Source() As Double = {0, 1, 0, 0, 1, -1, 0, 0, -1}
        For Each Turn In {30.0, -10.0, 90.0}
            Dim Dest(8) As Double
            For i = 1 To 7 Step 2
                ' Each destination point is its source point turned by Turn, put at distance 2 and
                ' moved to centre (5, 7), so the expected centres, angle and scale are known
                ' exactly.
                Dim Moved = Polar(P(5, 7), 2, AngleBetweenTwoPointsInDegrees(P(0, 0), P(Source(i), Source(i + 1))) + Turn)
                Dest(i) = Moved.X : Dest(i + 1) = Moved.Y
            Next
            Dim SourceCenter() As Double = Nothing, DestCenter() As Double = Nothing, Angle, Scale As Double
            ' The centres come back as arrays in the same 1-based layout, with X at 1 and Y at 2.
            TransformCoefficients(Source, Dest, SourceCenter, DestCenter, Angle, Scale)
            Assert.Equal(0, SourceCenter(1), 9) : Assert.Equal(0, SourceCenter(2), 9)
            Assert.Equal(5, DestCenter(1), 9) : Assert.Equal(7, DestCenter(2), 9)
            Assert.Equal(Turn, Angle, 9)
            Assert.Equal(2, Scale, 9)
        Next
        ' A point on the source centre counts 1 in the scale.
        Dim Square() As Double = {0, 0, 0, 2, 0, 2, 2, 0, 2, 1, 1}
        ' The five points are the corners of a square plus its centre (1, 1). The corners move
        ' from sqrt 2 to 2 * sqrt 2 from the centre, a scale of 2, and the centre point counts 1,
        ' so the scale is (4 * 2 + 1) / 5 = 1.8.
        Dim Grown() As Double = {0, -1, -1, 3, -1, 3, 3, -1, 3, 1, 1}
        Dim Centre() As Double = Nothing, Turned, Grew As Double
        TransformCoefficients(Square, Grown, Centre, Nothing, Turned, Grew)
        Assert.Equal(1.8, Grew, 9)
        ' Seven elements hold only three points; three points are refused even when both sides
        ' match, and so are sides of different lengths.
        Dim Few() As Double = {0, 1, 0, 0, 1, -1, 0}
        Assert.Throws(Of Exception)(Sub() TransformCoefficients(Few, Few, Nothing, Nothing, 0, 0))
        Assert.Throws(Of Exception)(Sub() TransformCoefficients(Source, Few, Nothing, Nothing, 0, 0))
    End Sub

    <Fact>
    Public Sub ReadingXMLFindsTagsAndAttributes()
        ' The first match is returned; with False the whole element comes back, tags included.
        Assert.Equal("<a>1</a>", ReadSingleXMLTag("<r><a>1</a><a>2</a></r>", "a", False))
        ' With True only the content is returned; "ab" is not taken for "a", and attributes on the
        ' opening tag are allowed.
        Assert.Equal("1", ReadSingleXMLTag("<r><ab>0</ab><a id=""7"">1</a><a>2</a></r>", "a", True))
        Assert.Equal("", ReadSingleXMLTag("<r><p></p></r>", "p", True))
        ' An empty element gives "", while a self-closing element comes back whole even when only
        ' its content is asked for.
        Assert.Equal("<p a=""1""/>", ReadSingleXMLTag("<r><p a=""1""/></r>", "p", True))
        ' A missing tag and a tag with no closing tag both throw.
        Assert.Throws(Of Exception)(Function() ReadSingleXMLTag("<r></r>", "p", False))
        Assert.Throws(Of Exception)(Function() ReadSingleXMLTag("<r><p></r>", "p", False))
        ' Every match comes back in document order, and names that only start with the tag are
        ' skipped; no match throws instead of giving an empty array.
        Assert.Equal({"1", "2"}, ReadMultipleXMLTags("<r><a>1</a><ab>0</ab><a id=""7"">2</a></r>", "a", True))
        Assert.Equal({"<p a=""1""/>", "<p a=""2""/>"}, ReadMultipleXMLTags("<r><p a=""1""/><p a=""2""/></r>", "p", False))
        Assert.Throws(Of Exception)(Function() ReadMultipleXMLTags("<r></r>", "p", False))
        ' Attribute values are found among other attributes and decoded, so &lt; becomes <; a
        ' missing attribute throws.
        Assert.Equal("x<y", ReadXMLAttribute("<p b=""0"" a=""x&lt;y""/>", "a"))
        Assert.Throws(Of Exception)(Function() ReadXMLAttribute("<p b=""0""/>", "a"))
    End Sub

    <Fact>
    Public Sub WritingXMLCodesSpecialSymbolsBothWays()
        ' The header is a fixed line ending in CRLF.
        Assert.Equal("<?xml version='1.0' encoding='windows-1251' standalone='yes'?>" & vbCrLf, WriteXMLHeader())
        ' The opening tag, the encoded content and the closing tag each take their own CRLF-ended
        ' line.
        Assert.Equal("<t>" & vbCrLf & "a&lt;b&amp;c&gt;&apos;d&quot;" & vbCrLf & "</t>" & vbCrLf, WriteXMLElement("t", "a<b&c>'d"""))
        Assert.Equal("a&lt;b&amp;c&gt;&apos;d&quot;", PrepareXMLContent("a<b&c>'d""", True))
        Assert.Equal("a<b&c>'d""", PrepareXMLContent("a&lt;b&amp;c&gt;&apos;d&quot;", False))
        ' Encoding "&lt;" gives "&amp;lt;", and decoding must undo one level only, giving back
        ' "&lt;" and not "<".
        Assert.Equal("&lt;", PrepareXMLContent(PrepareXMLContent("&lt;", True), False))
        Assert.Equal("", PrepareXMLContent(Nothing, True))
    End Sub

    <Fact>
    Public Sub StringHelpersCleanAndUnbrace()
        ' Reading stops at the first Chr(0), so "C" after it is dropped; Nothing gives "".
        Assert.Equal("AB", CharsArrayToString({"A"c, "B"c, Chr(0), "C"c}))
        Assert.Equal("", CharsArrayToString(Nothing))
        ' Each forbidden character is replaced by the placeholder. An empty name throws, and so
        ' does "<>" with an empty placeholder, since nothing would be left.
        Assert.Equal("a_b_c_d", GetProperFileName("a:b?c|d", "_"))
        Assert.Throws(Of Exception)(Function() GetProperFileName("", "_"))
        Assert.Throws(Of Exception)(Function() GetProperFileName("<>", ""))
        ' Spaces and tabs are replaced, and the line feed is kept.
        Assert.Equal("a-b-c" & vbLf, RemoveSpacesFromString("a b" & vbTab & "c" & vbLf, "-"))
        Assert.Equal("", RemoveSpacesFromString(Nothing, "-"))
        Assert.Equal("a.b.c", RemoveDeniedSymbols("a-b+c", {"-", "+"}, "."))
        ' A placeholder that holds the symbol itself, as a doubled quote does.
        Dim Doubled = Task.Run(Function() RemoveDeniedSymbols("it's", {"'"}, "''"))
        ' The call runs on a task with a 10-second limit, so a replacement that keeps finding its
        ' own placeholder makes the test fail instead of hang.
        Assert.True(Doubled.Wait(10000))
        Assert.Equal("it''s", Doubled.Result)
        ' Only a matching pair at both ends is removed; an unpaired or lone bracket leaves the
        ' text as it is.
        Assert.Equal("abc", UnBrace("(abc)", "(", ")"))
        Assert.Equal("", UnBrace("()", "(", ")"))
        Assert.Equal("(abc", UnBrace("(abc", "(", ")"))
        Assert.Equal(")", UnBrace(")", "(", ")"))
    End Sub

    <Fact>
    Public Sub SplittingKeepsQuotedDelimitersAndNeverGivesAnEmptyArray()
        ' A delimiter inside quotes stays in its field together with the quotes; the last argument
        ' decides whether empty fields are kept.
        Assert.Equal({"a", "'b,c'", "d"}, SplitStringWithQuotes("a,'b,c',,d", ","c, "'"c, "'"c, False))
        Assert.Equal({"a", "'b,c'", "", "d"}, SplitStringWithQuotes("a,'b,c',,d", ","c, "'"c, "'"c, True))
        ' Input with no non-empty fields, and Nothing, give one empty string, never an empty
        ' array.
        Assert.Equal({""}, SplitStringWithQuotes(",", ","c, "'"c, "'"c, False))
        Assert.Equal({""}, SplitStringWithQuotes(Nothing, ","c, "'"c, "'"c, False))
        ' At depth 1 each outer pair gives its content with the inner brackets removed, and the
        ' empty "()" is skipped. Depth 2 gives only the inner content, an unclosed "(f" is
        ' ignored, and empty input gives one empty string.
        Assert.Equal({"bcd", "f"}, ExtractFromBrackets("a(b(c)d)e(f)()", "("c, ")"c, 1))
        Assert.Equal({"c"}, ExtractFromBrackets("a(b(c)d)e(f", "("c, ")"c, 2))
        Assert.Equal({""}, ExtractFromBrackets("", "("c, ")"c, 1))
    End Sub

    <Fact>
    Public Sub FieldNamesFollowEachFormatsRules()
        ' Any non-empty name passes for OL. Shp names need a leading Latin letter, then letters,
        ' digits or underscores, up to 10 characters, so the 11-character name fails. Mif names
        ' may be Cyrillic but must not be "Data", longer than 50 characters or contain spaces. Dxf
        ' names need a leading letter and no hyphen.
        Assert.Equal({True, False, False}, {ProperOLFieldName("любое имя"), ProperOLFieldName(""), ProperOLFieldName(Nothing)})
        Assert.Equal({True, False, False, False, False},
                     {ProperShpFieldName("NAME_1"), ProperShpFieldName("1NAME"), ProperShpFieldName("_NAME"), ProperShpFieldName("NAME_12345X"), ProperShpFieldName("ИМЯ")})
        Assert.Equal({True, False, False, False},
                     {ProperMifFieldName("Имя_поля"), ProperMifFieldName("Data"), ProperMifFieldName(New String("a"c, 51)), ProperMifFieldName("имя поля")})
        Assert.Equal({True, False, False}, {ProperDxfFieldName("LAYER_1"), ProperDxfFieldName("9LAYER"), ProperDxfFieldName("LAY-ER")})
    End Sub

    <Fact>
    Public Sub EventLogOpensTheNextFreeFileAndMovesOnPastTheSizeLimit()
        ' A folder of its own, so that the numbered log names start from 0001.
        Dim Folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim Cp1251 = Text.Encoding.GetEncoding(1251)
        Dim First As New zenrazoEventLog
        ' The log is never written under the name given: StartLog takes the first free numbered
        ' name, run0001.txt. The start text and a blank line come first, then each event as a
        ' "===== " title line followed by its text.
        First.StartLog(Path.Combine(Folder, "run.txt"), "Начало")
        First.LogEvent("Заголовок", "Событие")
        Assert.Equal("Начало" & vbCrLf & vbCrLf & "===== Заголовок" & vbCrLf & "Событие" & vbCrLf,
                     File.ReadAllText(Path.Combine(Folder, "run0001.txt"), Cp1251))
        ' run0001.txt exists, so this log takes run0002.txt; TitlePrefix replaces "===== ".
        Dim Second As New zenrazoEventLog With {.TitlePrefix = "# "}
        Second.StartLog(Path.Combine(Folder, "run.txt"), "Снова")
        ' A million bytes push run0002.txt past the size limit, so the next event goes to
        ' run0003.txt, which holds only that event and no start text.
        File.AppendAllText(Path.Combine(Folder, "run0002.txt"), New String("x"c, 1000000))
        Second.LogEvent("T", "E")
        Assert.Equal("# T" & vbCrLf & "E" & vbCrLf, File.ReadAllText(Path.Combine(Folder, "run0003.txt"), Cp1251))
        ' A name with no extension keeps its folder and gets no dot.
        Second.StartLog(Path.Combine(Folder, "run"), "Без")
        ' The numbered name is built without a dot and sits in the same folder.
        Assert.True(File.Exists(Path.Combine(Folder, "run0001")))
        Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub TreesHoldHeadsAndTails()
        ' Each level's Tail is a list of the level below, four levels deep, and a Head that is
        ' never set stays Nothing.
        Dim Leaf As New TrainOfStrings With {.Head = "лист"}
        Leaf.Tail.Add("a")
        Dim Branch As New TrainOfTrainsOfStrings With {.Head = "ветвь"}
        Branch.Tail.Add(Leaf)
        Dim Bough As New TrainOfTrainsOfTrainsOfStrings
        Bough.Tail.Add(Branch)
        Dim Tree As New TrainOfTrainsOfTrainsOfTrainsOfStrings
        Tree.Tail.Add(Bough)
        ' The collection holds the very instance added, not a copy.
        Dim Train As New ColOfTrainsOfStrings
        Train.Collection.Add(Leaf)
        Assert.Equal("a", Tree.Tail(0).Tail(0).Tail(0).Tail(0))
        Assert.Equal("ветвь", Tree.Tail(0).Tail(0).Head)
        Assert.Null(Tree.Head)
        Assert.Same(Leaf, Train.Collection(0))
    End Sub
End Class
