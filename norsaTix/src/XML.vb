Public Module XML
    ' This rudimentary and quite unoptimal procedure gets everything between 
    ' tags given in the "Tag" string parameter (the start tag "<" + Tag, with any
    ' attributes, up to its ">", and "</" + Tag  +  ">").
    Private Function ExtractXMLInnerContent(ByVal Source As String, ByVal Tag As String) As String
        If Source Is Nothing Then Source = String.Empty
        Dim strProcessing As String = Source
        If strProcessing.Length >= ("</" + Tag + ">").Length + ("<" + Tag + ">").Length Then
            strProcessing = Left(strProcessing, strProcessing.Length - ("</" + Tag + ">").Length)
            strProcessing = Mid(strProcessing, strProcessing.IndexOf(">") + 2)
        End If
        Return strProcessing
    End Function
    ' The function below extracts the value of the single XML tag from the XML string
    ' given with the string "Source" having the name given with the Tag parameter. The
    ' OnlyInnerContent parameter shows if that should be the "least-interfered" version
    ' of the surroundings of the XML tag in parameter.
    Public Function ReadSingleXMLTag(ByVal Source As String, ByVal Tag As String, ByVal OnlyInnerContent As Boolean) As String
        If Source Is Nothing Then Source = String.Empty
        ' This one splits full XML-string to get the starting point of the Tag; a longer
        ' tag name that begins with Tag is not a start
        Dim PartsByStartTag() As String = Text.RegularExpressions.Regex.Split(Source, "<" + Text.RegularExpressions.Regex.Escape(Tag) + "(?=[\s/>])")
        If PartsByStartTag.Length < 2 Then Throw New Exception(
            "Тэг " + Tag + " не найден в строке, переданной для разбора"
            )
        ' This one splits all parts of XML-string splitted with "<" + Tag 
        ' to get the parameter of the first instance of the Tag's end
        Dim PartsByEndTag() As String = PartsByStartTag(1).Split(New String() {"</" + Tag + ">"}, StringSplitOptions.None)
        ' This one gets everything between the start and end terminator of the Tag
        Dim FinalPart As String = "<" + Tag + PartsByEndTag(0) + "</" + Tag + ">"
        ' Here everything is got together and returned back
        If OnlyInnerContent Then FinalPart = ExtractXMLInnerContent(FinalPart, Tag)
        ' Repeating process for the non-paired tags (opened in <>, closed in />)
        If PartsByEndTag.Length < 2 Then
            ' With no closing tag, the text up to the first "/>" is returned. OnlyInnerContent
            ' does not apply to this form.
            PartsByEndTag = PartsByStartTag(1).Split(New String() {"/>"}, StringSplitOptions.None)
            FinalPart = "<" + Tag + PartsByEndTag(0) + "/>"
        End If
        ' Действительно бросать исключение, если тэг такой на различных уровнях по 
        ' сто раз открыт, и нет ни одного закрытия?
        If PartsByEndTag.Length < 2 Then Throw New Exception(
            "Не найден закрывающий тэг для тэга " + Tag
            )
        Return FinalPart
    End Function

    ' The next function gets all instances of a repeated XML tag with the name "Tag"
    ' from the XML string given with "Source" string variable. The OnlyInnerContent
    ' variable shows if that should be the "least-interfered" version of the surround-
    ' ings of the XML tag in parameter.
    Public Function ReadMultipleXMLTags(ByVal Source As String, ByVal Tag As String, ByVal OnlyInnerContent As Boolean) As ObjectModel.Collection(Of String)
        ' The collection is returned through the function name. Each start tag is handled on its
        ' own, in the order found.
        ReadMultipleXMLTags = New ObjectModel.Collection(Of String)
        If Source Is Nothing Then Source = String.Empty
        ' This one splits full XML-string to get the starting point of the Tag; a longer
        ' tag name that begins with Tag is not a start
        Dim PartsByStartTag() As String = Text.RegularExpressions.Regex.Split(Source, "<" + Text.RegularExpressions.Regex.Escape(Tag) + "(?=[\s/>])")
        If PartsByStartTag.Length < 2 Then Throw New Exception(
            "Тэг " + Tag + " не найден в строке, переданной для разбора"
            )
        ReadMultipleXMLTags.Clear()
        Dim FinalPart As String
        For i As Integer = 1 To PartsByStartTag.Length - 1
            ' This one splits all parts of XML-string splitted with "<" + Tag 
            ' to get the parameter of the first instance of the Tag's end
            Dim PartsByEndTag() As String = PartsByStartTag(i).Split(New String() {"</" + Tag + ">"}, StringSplitOptions.None)
            ' This one gets everything between the start and end terminator of the Tag
            FinalPart = "<" + Tag + PartsByEndTag(0) + "</" + Tag + ">"
            ' Here everything is got together and returned back
            If OnlyInnerContent Then FinalPart = ExtractXMLInnerContent(FinalPart, Tag)
            ' Repeating process for the non-paired tags (opened in <>, closed in />)
            If PartsByEndTag.Length < 2 Then
                PartsByEndTag = PartsByStartTag(i).Split(New String() {"/>"}, StringSplitOptions.None)
                FinalPart = "<" + Tag + PartsByEndTag(0) + "/>"
            End If
            ' Действительно бросать исключение, если тэг такой на различных уровнях по 
            ' сто раз открыт, и нет ни одного закрытия?
            If PartsByEndTag.Length < 2 Then Throw New Exception(
                "Не найден закрывающий тэг для тэга " + Tag
                )
            ReadMultipleXMLTags.Add(FinalPart)
        Next
    End Function

    ' This function reads the content of the Attribute of the XML tag in the Source
    ' XML string.
    Public Function ReadXMLAttribute(ByVal Source As String, ByVal Attribute As String) As String
        If Source Is Nothing Then Source = String.Empty
        ' Matches only the form Attribute="value" preceded by a space, with no spaces around "=",
        ' and takes the first such match.
        Dim AttrParts() As String = Source.Split(New String() {" " + Attribute + "="""}, StringSplitOptions.None)
        If AttrParts.Length < 2 Then Throw New Exception(
            "Атрибут «" + Attribute + "» не найден в строке, переданной для разбора"
            )
        ' The value ends at the next double quote. Its entity codes are then turned back into
        ' plain characters.
        AttrParts = (AttrParts(1)).Split(New String() {""""}, StringSplitOptions.None)
        ReadXMLAttribute = PrepareXMLContent(AttrParts(0), False)
    End Function

    ' Процедура возвращает заголовок XML-документа; то есть первую строку документа, в 
    ' которой отмечается, что данный файл является таковым и кодировка файла.
    Public Function WriteXMLHeader() As String
        ' Text using this header has to be saved in code page 1251 for the declaration to hold.
        Return "<?xml version='1.0' encoding='windows-1251' standalone='yes'?>" + vbCrLf
    End Function

    ' Процедура принимает на вход название тэга и содержимое его, а отдаёт сформированный 
    ' кусок XML-документа, являющейся элементом с тэгом TagName и содержимым Content.
    Public Function WriteXMLElement(ByVal TagName As String, ByVal Content As String) As String
        Dim ReturningValue As String = String.Empty
        ' Tags and content each go on their own line, so the inner content read back includes the
        ' line breaks.
        ReturningValue += "<" + TagName + ">" + vbCrLf
        ReturningValue += PrepareXMLContent(Content, True) + vbCrLf
        ReturningValue += "</" + TagName + ">" + vbCrLf
        Return ReturningValue
    End Function

    ''' <summary>
    ''' True selects the symbol-to-code direction and False the reverse. The two tables pair entries
    ''' by index, so they must keep the same length and order; "&" stands first, so that it is
    ''' coded first and, the table being read backwards, decoded last.
    ''' </summary>
    Public Function PrepareXMLContent(ByVal InputString As String, _
                                      ByVal PlainToXMLorViceVersa As Boolean) As String
        Dim SpecialSymbols() As String = {"&", "<", ">", """", "'"}
        Dim SpecialSymbolCodes() As String = {"&amp;", "&lt;", "&gt;", "&quot;", "&apos;"}
        ' Nothing is treated as an empty string.
        If InputString Is Nothing Then InputString = String.Empty
        PrepareXMLContent = InputString
        Dim Length As Integer = SpecialSymbols.Length
        For i As Integer = 0 To Length - 1
            If PlainToXMLorViceVersa Then
                PrepareXMLContent = PrepareXMLContent.Replace(SpecialSymbols(i), SpecialSymbolCodes(i))
            Else
                PrepareXMLContent = PrepareXMLContent.Replace(SpecialSymbolCodes(Length - 1 - i), SpecialSymbols(Length - 1 - i))
            End If
        Next
    End Function
End Module
