''' <summary>
''' Shared string helpers: cleaning names, splitting, un-bracketing and checking field names against
''' map format rules.
''' </summary>
Public Module TextProcessing
#Region "Manipulations with strings and characters"
    ''' <summary>
    ''' Объединяет все символы из массива CharsArray в одну строку. Если в массиве встречается нулевой символ,
    ''' то он прекращает складывать строку вообще без завершения такового.
    ''' </summary>
    ''' <param name="CharsArray">Массив символов, которые требуется собрать в одной строке</param>
    ''' <returns>строка, собранная из символов массива CharsArray</returns>
    Public Function CharsArrayToString(ByVal CharsArray() As Char) As String
        Dim I As Integer
        Dim ReturningValue As String = String.Empty

        ' A Nothing array gives an empty string rather than an error.
        If CharsArray Is Nothing Then Return ReturningValue

        For I = 0 To CharsArray.Length - 1
            ' Copying stops at the first null character, and everything after it is dropped. This
            ' suits fixed-size buffers padded with nulls: {"A","B",Chr(0),"C"} gives "AB".
            If Asc(CharsArray(I)) <= 0 Then Exit For
            ReturningValue += CharsArray(I)
        Next I

        Return ReturningValue
    End Function

    ''' <summary>
    ''' Функция получает строку — имя файла или папки — и обеспечивает корректное имя файла или папка в
    ''' ОС Windows. Если в переданной строке содержатся недопустимые в именах файлов и папок в ОС Windows символы,
    ''' то они заменяются на символы, заданные во втором входном параметре
    ''' </summary>
    ''' <param name="FileName">Строка, которая будет преобразована в правильное имя файла или папки в ОС Windows.
    ''' Знаки \/:*?"<>| не будут включены в итоговую строку.</param>
    ''' <param name="PlaceholderForImproperCharacters">Строка, которой заменяются все недопустимые в имени файла
    ''' или папки символы</param>
    ''' <returns>Строка, содержащая правильное имя файла или папки в ОС Windows.</returns>
    Public Function GetProperFileName(ByVal FileName As String, ByVal PlaceholderForImproperCharacters As String) As String
        ' Список недопустимых в имени файла и папки в ОС Windows символов: \/:*?"<>|
        Dim ReturningValue As String = FileName
        Dim Denieds() As String = {"/", "\", ":", "*", "?", """", "<", ">", "|"}
        Dim I As Integer

        ' Select Case compares with the VB string "=", which treats Nothing as equal to
        ' String.Empty, so a Nothing name throws here too.
        Select Case ReturningValue
            Case String.Empty
                Throw New Exception("Строка, переданная в качестве имени файла или папки, имеет нулевую длину")
            Case Else
                ' do nothing
        End Select
        ' Each denied character is replaced everywhere by the placeholder. For example, "a:b?c"
        ' with "_" gives "a_b_c".
        For I = 0 To Denieds.Length - 1
            Do While ReturningValue.Contains(Denieds(I))
                ReturningValue = ReturningValue.Replace(Denieds(I), PlaceholderForImproperCharacters)
                ' A placeholder that holds the symbol puts it back, so one pass is all then.
                If InStr(PlaceholderForImproperCharacters, Denieds(I)) > 0 Then Exit Do
            Loop
        Next I
        ' The result can only be empty if the placeholder is empty and every character was denied.
        ' Callers get an exception instead of an empty name.
        Select Case ReturningValue
            Case String.Empty
                Throw New Exception("Все символы переданной строки являются недопустимыми в имени файла или папки")
            Case Else
                ' do nothing
        End Select
        Return ReturningValue
    End Function

    ''' <summary>
    ''' Функция убирает из переданной строки все пробельные символы — пробел и символ табуляции.
    ''' Фейс-контроля нет.
    ''' </summary>
    ''' <param name="TheString">Строка, из которой требуется убрать пробельные символы.
    ''' Если передан пустой объект строки, то возвращается пустое же значение.</param>
    ''' <returns>Строка с вычищенными пробелами. Это будет проверенный пустой объект.</returns>
    Public Function RemoveSpacesFromString(ByVal TheString As String, ByVal PlaceholderForImproperCharacters As String) As String
        ' Nothing and empty input both give String.Empty, so callers never receive Nothing.
        If TheString Is Nothing Then Return String.Empty

        Select Case TheString.Length
            Case 0
                Return String.Empty
            Case Else
                ' do nothing
        End Select

        Dim ReturningResult As String = TheString
        ' Only the plain space and the tab are replaced; other whitespace such as line breaks is
        ' kept. An empty placeholder removes them.
        Dim Denieds() As String = {" ", vbTab}
        Dim I As Integer
        For I = 0 To Denieds.Length - 1
            Do While ReturningResult.Contains(Denieds(I))
                ReturningResult = ReturningResult.Replace(Denieds(I), PlaceholderForImproperCharacters)
                If InStr(PlaceholderForImproperCharacters, Denieds(I)) > 0 Then Exit Do
            Loop
        Next I

        Return ReturningResult
    End Function

    ''' <summary>
    ''' Функция вычищает из строки все символы, представленные в коллекции массива
    ''' </summary>
    ''' <param name="TheString">Строка, которую требуется вычистить</param>
    ''' <param name="DeniedSymbols">Массив символов, которые необходимо вычистить</param>
    ''' <param name="PlaceholderForImproperCharacters">Строка, которой заменяются отфильтрованные символы</param>
    ''' <returns>Отфильтрованная строка. Это будет проверенный пустой объект. Строка не обязательно будет пустой никогда, потому что это могут быть символы в коллекции, которую нужно вычистить.</returns>
    Public Function RemoveDeniedSymbols(ByVal TheString As String, ByVal DeniedSymbols() As String, ByVal PlaceholderForImproperCharacters As String) As String
        ' Nothing and empty input both give String.Empty. DeniedSymbols itself must not be
        ' Nothing, because its Length is read below.
        If TheString Is Nothing Then Return String.Empty

        Select Case TheString.Length
            Case 0
                Return String.Empty
            Case Else
                ' do nothing
        End Select

        Dim ReturningResult As String = TheString
        Dim I As Integer
        ' Elements of DeniedSymbols must be non-empty, since String.Replace throws on an empty old
        ' value.
        For I = 0 To DeniedSymbols.Length - 1
            Do While ReturningResult.Contains(DeniedSymbols(I))
                ReturningResult = ReturningResult.Replace(DeniedSymbols(I), PlaceholderForImproperCharacters)
                If InStr(PlaceholderForImproperCharacters, DeniedSymbols(I)) > 0 Then Exit Do
            Loop
        Next I

        Return ReturningResult
    End Function

    ''' <summary>
    ''' Процедура проверяет, заключена ли переданная строка в переданные скобки. Если да, то скобки удаляются из строки.
    ''' Данная процедура работает только с одноуровневыми скобками. На скобки, являющиеся вложенными, не проверяется.
    ''' Значения NULL проверяются и обрабатываются корректно.
    ''' </summary>
    ''' <param name="OriginalString">Строка, из которой требуется удалить скобки. Это будет корректный объект.</param>
    ''' <param name="LeftBracket">Левая граница анализируемой подстроки. Если передан нулевой символ, то он преобразуется в пустую строку.</param>
    ''' <param name="RightBracket">Правая граница анализируемой подстроки. Если передан нулевой символ, то он преобразуется в пустую строку.</param>
    Public Function UnBrace(ByVal OriginalString As String, ByVal LeftBracket As String, ByVal RightBracket As String) As String
        ' Все значения преобразуются в не-NULL-значения, чтобы ниже по процедуре строковые функции работали корректно.
        If OriginalString Is Nothing Then OriginalString = String.Empty
        ' Empty input returns at once. Nothing brackets are turned into empty strings so Left and
        ' Right below always get real strings.
        If OriginalString = String.Empty Then Return String.Empty
        If LeftBracket Is Nothing Then LeftBracket = String.Empty
        If RightBracket Is Nothing Then RightBracket = String.Empty

        Dim ReturningValue As String = String.Empty

        ' The length check keeps the brackets from overlapping. "(" + ")" needs at least 2
        ' characters, so "()" gives "" and "(abc)" gives "abc". Empty brackets always match and
        ' return the string unchanged.
        If (OriginalString.Length >= LeftBracket.Length + RightBracket.Length) _
           And (Left(OriginalString, LeftBracket.Length) = LeftBracket) _
           And (Right(OriginalString, RightBracket.Length) = RightBracket) Then
            ' В нижеследующей строке используется разность длин: длина всей строки минус длина левой скобки. В итоге получится искомая строка и ЕЩЁ правая скобка, которую надо убрать на следующей строке.
            ReturningValue = Right(OriginalString, OriginalString.Length - LeftBracket.Length)
            ' Trims the right bracket from what is left after the left one was cut. For "[x]":
            ' "[x]" becomes "x]", then "x".
            ReturningValue = Left(ReturningValue, ReturningValue.Length - RightBracket.Length)
        Else
            ReturningValue = OriginalString
        End If

        Return ReturningValue
    End Function

    ''' <summary>
    ''' Функция разбивает строку на массив подстрок 
    ''' </summary>
    ''' <param name="QuotedString">Строка, которую следует разбить на массив подстрок</param>
    ''' <param name="Delimiter">Разделитель подстрок</param>
    ''' <param name="OpeningQuote">Открывающий символ кавычки</param>
    ''' <param name="ClosingQuote">Закрывающий символ кавычки</param>
    ''' <param name="RespectEmptyStrings">Определяет, нужно ли помещать пустые строки в полученный массив строк, если таковые встречаются</param>
    ''' <returns>Массив строк, который гарантированно НЕ является пустым, даже если в результате сплиттинга такового не получается</returns>
    Public Function SplitStringWithQuotes(ByVal QuotedString As String, _
                                          ByVal Delimiter As Char, _
                                          ByVal OpeningQuote As Char, _
                                          ByVal ClosingQuote As Char, _
                                          ByVal RespectEmptyStrings As Boolean) As String()

        Dim i As Integer
        Dim x As Integer
        Dim ReturningValue(-1) As String
        Dim tempStringsArray(-1) As String
        Dim tempDelimitersPointersArray(-1) As Integer
        ' isQuoted starts True and flips at every opening or closing quote. Delimiters are
        ' recorded only while it is True, which is the text outside quotes.
        Dim isQuoted As Boolean = True

        If QuotedString Is Nothing Then
            ReDim ReturningValue(0)
            ReturningValue(0) = String.Empty
            Return ReturningValue
        End If

        If QuotedString.Length = 0 Then
            ReDim ReturningValue(0)
            ReturningValue(0) = String.Empty
            Return ReturningValue
        End If

        ' Gather the positions of all unquoted delimiters to get the substrings
        For i = 0 To QuotedString.Length - 1
            ' The quote case is checked first, so a character that equals both a quote and the
            ' delimiter acts only as a quote.
            Select Case CChar(QuotedString.Substring(i, 1))
                Case OpeningQuote, ClosingQuote
                    isQuoted = Not (isQuoted)
                Case Delimiter
                    If isQuoted Then
                        ReDim Preserve tempDelimitersPointersArray(tempDelimitersPointersArray.Length)
                        tempDelimitersPointersArray(tempDelimitersPointersArray.Length - 1) = i
                    End If
            End Select
        Next

        ' Gather the temporary substrings [array of strings] to temp collection
        ReDim tempStringsArray(tempDelimitersPointersArray.Length)
        If tempDelimitersPointersArray.Length > 0 Then
            x = 0
            For i = 0 To tempDelimitersPointersArray.Length - 1
                tempStringsArray(i) = QuotedString.Substring(x, tempDelimitersPointersArray(i) - x)
                ' The next piece starts just past the delimiter. A Char always has length 1.
                x = tempDelimitersPointersArray(i) + Delimiter.ToString.Length
            Next
            ' The last piece runs from just past the last delimiter to the end of the string.
            tempStringsArray(tempDelimitersPointersArray.Length) = QuotedString.Substring(x, QuotedString.Length - x)
        Else
            tempStringsArray(0) = QuotedString
        End If

        ' Carefully transfer the data from tempStringsArray to returning value
        For i = 0 To tempStringsArray.Length - 1
            ' A piece is dropped only when it is empty and RespectEmptyStrings is False. Quote
            ' characters stay in the pieces: "a,'b,c',,d" gives {"a","'b,c'","d"}.
            If Not ((tempStringsArray(i).Length = 0) And Not (RespectEmptyStrings)) Then
                ReDim Preserve ReturningValue(ReturningValue.Length)
                ReturningValue(ReturningValue.Length - 1) = tempStringsArray(i)
            End If
        Next

        ' If every piece was empty and dropped, as with "," and RespectEmptyStrings False, one
        ' empty string is returned, as for Nothing or empty input.
        If ReturningValue.Length = 0 Then
            ReDim ReturningValue(0)
            ReturningValue(0) = String.Empty
        End If
        Return ReturningValue
    End Function

    ''' <summary>
    ''' Функция извлекает из строки OriginalString все подстроки, заключённые в открывающие и закрывающие скобки переданного уровня
    ''' </summary>
    ''' <param name="OriginalString">Строка, из которой извлекаются строки, заключённые в скобки заданного уровня</param>
    ''' <param name="OpeningBracket">Открывающая скобка</param>
    ''' <param name="ClosingBracket">Закрывающая скобка</param>
    ''' <param name="EnclosureLevel">Уровень, извлекаемых строк. Принимаются значения 1 и далее</param>
    Public Function ExtractFromBrackets(ByVal OriginalString As String, _
                                         ByVal OpeningBracket As Char, _
                                         ByVal ClosingBracket As Char, _
                                         ByVal EnclosureLevel As Integer) As String()

        ' Возвращаемая коллекция строк
        Dim strReturningCollection(-1) As String

        ' Уровень вхождения, на котором находится просмотр строки
        Dim intCurrentEnclosureLevel As Integer = 0

        ' True указывает, что заполняется строка контейнер переданного уровня. 
        ' False означает, что строка не найдена в контейнерах нужного уровня.
        Dim blStringContainer As Boolean = False

        ' Строка, заполненная посимвольно
        Dim stringFilled As String = String.Empty

        ' Защита от неправильного использования функции
        If OriginalString Is Nothing Then
            ' Growing the (-1) array by one gives a single empty string for Nothing input.
            ReDim Preserve strReturningCollection(strReturningCollection.Length)
            strReturningCollection(0) = String.Empty
            Return strReturningCollection
        End If

        If OriginalString.Length = 0 Then
            ReDim Preserve strReturningCollection(strReturningCollection.Length)
            strReturningCollection(0) = String.Empty
            Return strReturningCollection
        End If

        ' Посимвольный проход по строке
        For intCurrentStringIndex As Integer = 0 To OriginalString.Length - 1
            ' Bracket characters themselves are never added to the collected text, only the
            ' characters between them.
            Dim currentChar As Char = OriginalString.Substring(intCurrentStringIndex, 1)

            Select Case currentChar
                Case OpeningBracket
                    intCurrentEnclosureLevel += 1
                    ' Inner brackets deeper than EnclosureLevel keep collection going, so their
                    ' contents are joined in. For "a(b(c)d)e", level 1 gives "bcd" and level 2
                    ' gives "c".
                    If intCurrentEnclosureLevel >= EnclosureLevel Then
                        ' Если текущий символ — первая открывающая скобка опознанного 
                        ' уровня вложения в порядке их следования, то соответствующий 
                        ' блок таки найден, и посимвольная запись в него может быть
                        ' начата
                        If Not (blStringContainer) Then
                            ' Если посимвольная запись ещё не началась, то значит, что
                            ' символ открывающей скобки нужного уровня — первый, поэтому
                            ' строку можно очистить на будущее.
                            stringFilled = String.Empty
                        End If
                        ' Текущий символ является символом открывающей скобки 
                        ' нужного уровня, и поэтому точно знаем, что посимвольное 
                        ' заполнение строки для получения её текстового 
                        ' содержимого уже точно начато.
                        blStringContainer = True
                    End If

                Case ClosingBracket
                    intCurrentEnclosureLevel -= 1
                    ' The text is stored only when the level drops below the one wanted. Empty
                    ' pairs such as "()" add nothing, and text after an unclosed bracket is never
                    ' stored.
                    If intCurrentEnclosureLevel < EnclosureLevel Then
                        If (blStringContainer) And (stringFilled.Length > 0) Then
                            ' Если мы уже считали символы больше, чем предполагалось, 
                            ' но уровень текущего такового ниже предполагаемого,
                            ' то можно проиндексировать считанную строку в коллекцию строк
                            ReDim Preserve strReturningCollection(strReturningCollection.Length)
                            strReturningCollection(strReturningCollection.Length - 1) = stringFilled
                        End If
                        ' Мы знаем, что строка не соответствует нужному уровню вложения, 
                        ' и никакая строка-контейнер нужного уровня не начата в 
                        ' посимвольное (текстовое) заполнение.
                        blStringContainer = False
                    End If

                ' Characters outside an open container at the wanted level are ignored.
                Case Else
                    If blStringContainer Then
                        ' Символ подходит под принятые, плюс строка-контейнер существует
                        ' и открыта для посимвольного (текстового) наполнения. Поэтому
                        ' наполняем.
                        stringFilled += currentChar
                    End If

            End Select

        Next

        ' Готово. strReturningCollection заполнено; его и возвращаем клиентскому коду.
        Return strReturningCollection
    End Function

#End Region

#Region "Name validation"
    ''' <summary>
    ''' Проверяет, отвечает ли строка Name свойствам имени поля OLE DB
    ''' </summary>
    ''' <param name="Name">Имя, которое подлежит проверке</param>
    ''' <returns>Возвращает True, если строка отвечает требованиям имени поля OLE DB.</returns>
    Public Function ProperOLFieldName(ByVal Name As String) As Boolean
        ' Only Nothing and the empty string are refused here; any other text passes.
        If Name Is Nothing Then Return False
        Dim intFieldNameLength As Integer = Name.Length
        If intFieldNameLength = 0 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Проверяет, отвечает ли строка Name свойствам имени поля шейп-файла
    ''' </summary>
    ''' <param name="Name">Имя, которое подлежит проверке</param>
    ''' <returns>Возвращает True, если строка отвечает требованиям имени поля шейп-файла.</returns>
    Public Function ProperShpFieldName(ByVal Name As String) As Boolean
        If Name Is Nothing Then Return False
        Dim intFieldNameLength As Integer = Name.Length
        If intFieldNameLength = 0 Then Return False
        ' Shapefile rule applied here: 1 to 10 characters, not starting with a digit or
        ' underscore.
        If intFieldNameLength > 10 Then Return False
        Dim ReturningValue As Boolean = True
        If Mid(Name, 1, 1) Like "[0-9_]" Then ReturningValue = False
        For i As Integer = 1 To intFieldNameLength
            ' Every character is checked, with no early exit. Mid is 1-based, so i runs from 1 to
            ' the length.
            If Not (Mid(Name, i, 1) Like "[A-Za-z0-9_]") Then ReturningValue = False
        Next
        Return ReturningValue
    End Function

    ''' <summary>
    ''' Проверяет, отвечает ли строка Name свойствам имени поля атрибутов графики МИФ
    ''' </summary>
    ''' <param name="Name">Имя, которое подлежит проверке</param>
    ''' <returns>Возвращает True, если строка отвечает требованиям имени поля атрибутов графики МИФ.</returns>
    Public Function ProperMifFieldName(ByVal Name As String) As Boolean
        If Name Is Nothing Then Return False
        Dim intFieldNameLength As Integer = Name.Length
        If intFieldNameLength = 0 Then Return False
        ' MIF names may be up to 50 characters and may also use Cyrillic letters in the А-Я and
        ' а-я ranges.
        If intFieldNameLength > 50 Then Return False
        Dim ReturningValue As Boolean = True
        If Mid(Name, 1, 1) Like "[0-9_]" Then ReturningValue = False
        For i As Integer = 1 To intFieldNameLength
            If Not (Mid(Name, i, 1) Like "[A-Za-zА-Яа-я0-9_]") Then ReturningValue = False
        Next
        ' "DATA" is refused in any letter case, because the name is compared after ToUpper.
        If Name.ToUpper = "DATA" Then ReturningValue = False
        Return ReturningValue
    End Function

    ''' <summary>
    ''' Проверяет, отвечает ли строка Name свойствам имени текстового поля (атрибута) DXF-файла
    ''' </summary>
    ''' <param name="Name">Имя, которое подлежит проверке</param>
    ''' <returns>Возвращает True, если строка отвечает требованиям имени текстового поля (атрибута) DXF-файла.</returns>
    Public Function ProperDxfFieldName(ByVal Name As String) As Boolean
        If Name Is Nothing Then Return False
        Dim intFieldNameLength As Integer = Name.Length
        If intFieldNameLength = 0 Then Return False
        ' The same 10-character, Latin-letters-digits-underscore rule as for shapefile fields.
        If intFieldNameLength > 10 Then Return False
        Dim ReturningValue As Boolean = True
        If Mid(Name, 1, 1) Like "[0-9_]" Then ReturningValue = False
        For i As Integer = 1 To intFieldNameLength
            If Not (Mid(Name, i, 1) Like "[A-Za-z0-9_]") Then ReturningValue = False
        Next
        Return ReturningValue
    End Function

#End Region

End Module
