''' <summary>
''' Holds a date as three public integers, fills them by splitting delimited text read in day,
''' month, year order, and writes them back in year, month, day order with zero padding. Each entry
''' point checks its Format, Delimiter and CenturyThreshold arguments first and throws plain
''' Exceptions with Russian messages. IsEqual compares instances field by field.
''' </summary>
Public Class zenrazoDate
    Public Day As Integer
    Public Month As Integer
    Public Year As Integer

    Public Sub ParseInputAsDate(ByVal StringToParse As String, ByVal Format As String, ByVal Delimiter As String, ByVal CenturyThreshold As Integer)
        If StringToParse Is Nothing Then
            Throw New Exception("Строка даты не инициализирована")
        End If
        ' The minimum of six characters includes delimiters, so "1.2.03" passes.
        If StringToParse.Length < "ddmmyy".Length Then
            Throw New Exception("Строка даты слишком коротка")
        End If

        If Format Is Nothing Then
            Throw New Exception("Строка формата не инициализирована")
        End If
        If Format.Length < "ddmmyy".Length Then
            Throw New Exception("Строка формата слишком коротка")
        End If

        If Delimiter Is Nothing Then
            Throw New Exception("Разделитель полей не инициализирован")
        End If

        If CenturyThreshold < 0 Or CenturyThreshold > 99 Then
            Throw New Exception("Год-разделитель столетий должен иметь значение от 0 до 99 включительно")
        End If

        '
        ' Теперь непосредственно скусывание
        '
        Dim Fields() As String
        ' RemoveEmptyEntries drops empty pieces, so "01..02.2003" split on "." still gives three
        ' fields.
        Fields = StringToParse.Split(New String() {Delimiter}, StringSplitOptions.RemoveEmptyEntries)

        If Fields.Length <> 3 Then
            Throw New Exception("Некорректное число полей даты, должно быть равно трём")
        End If

        Dim Day, Month, Year As String
        Day = Fields(0)
        Month = Fields(1)
        Year = Fields(2)


        Try
            ' Each failure from FormControls.ValidInputAsInteger is rethrown with a prefix naming
            ' the field, keeping the original message.
            FormControls.ValidInputAsInteger(Day, 0, 31, False, True)
        Catch ex As Exception
            Throw New Exception("День даты некорректен: " & ex.Message)
        End Try
        Try
            FormControls.ValidInputAsInteger(Month, 0, 12, False, True)
        Catch ex As Exception
            Throw New Exception("Месяц даты некорректен: " & ex.Message)
        End Try
        Try
            FormControls.ValidInputAsInteger(Year, 0, Integer.MaxValue, False, True)
        Catch ex As Exception
            Throw New Exception("Год даты некорректен: " & ex.Message)
        End Try

        ' Fields are assigned only after all three parts validate, so a failed parse leaves the
        ' previous date intact; Me distinguishes the fields from the same-named locals.
        Me.Day = CInt(Day)
        Me.Month = CInt(Month)
        Me.Year = CInt(Year)
    End Sub

    ''' <summary>
    ''' Produces year, month, day joined by Delimiter, e.g. Year 5, Month 3, Day 7 with "." gives
    ''' "0005.03.07".
    ''' </summary>
    Public Function AsString(ByVal Format As String, ByVal Delimiter As String, ByVal CenturyThreshold As Integer) As String
        If Format Is Nothing Then
            Throw New Exception("Строка формата не инициализирована")
        End If
        If Format.Length < "ddmmyy".Length Then
            Throw New Exception("Строка формата слишком коротка")
        End If

        If Delimiter Is Nothing Then
            Throw New Exception("Разделитель полей не инициализирован")
        End If

        If CenturyThreshold < 0 Or CenturyThreshold > 99 Then
            Throw New Exception("Год-разделитель столетий должен иметь значение от 0 до 99 включительно")
        End If

        '
        ' Теперь непосредственно форматирование в строку
        '
        Return (StrDup(Math.Max(0, "YYYY".Length - CStr(Me.Year).Length), "0") & CStr(Me.Year)) & _
           (Delimiter) & _
           (StrDup("MM".Length - CStr(Me.Month).Length, "0") & CStr(Me.Month)) & _
           (Delimiter) & _
           (StrDup("DD".Length - CStr(Me.Day).Length, "0") & CStr(Me.Day))

    End Function

    ''' <summary>
    ''' Equal only when day, month and year all match; And evaluates all three comparisons.
    ''' </summary>
    Public Function IsEqual(ByVal DateToCompare As zenrazoDate) As Boolean
        Return Me.Day = DateToCompare.Day And _
            Me.Month = DateToCompare.Month And _
            Me.Year = DateToCompare.Year
    End Function

End Class
