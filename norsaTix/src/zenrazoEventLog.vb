''' <summary>
''' Writes a plain-text log to a numbered series of files in code page 1251. StartLog has to run
''' before LogEvent, because it sets the base name, the encoding and the file number that LogEvent
''' uses, and it creates the first file. LogEvent appends titled entries and moves to the next
''' number once the current file is over the size limit. Errors are shown in a message box together
''' with the entry that was lost, until the user presses Cancel.
''' </summary>
Public Class zenrazoEventLog
    ' Максимальный размер записываемого файла
    Private Const constLogFileMaxSize As Int64 = 1000000
    ''' <summary>
    ''' Numbering starts at 1, so the first file is the base name with 0001 inserted before the
    ''' extension.
    ''' </summary>
    Private Const constNumberOfFirstLogFile As Integer = 1

    ''' <summary>
    ''' Base name given to StartLog; the real file names are always built from it by
    ''' GenerateNextFileName.
    ''' </summary>
    Private strLogFileFullName As String
    ''' <summary>
    ''' Number of the file now being written; it only grows.
    ''' </summary>
    Private intLogFileNumber As Integer
    ' If the log cannot write then no more message boxes should be shown
    Private boolDontEcho As Boolean = False
    ' Отдельная строка-префикс вставляется для удобства чтения лога в Notepad.exe
    Private strTitlePrefix As String = vbCrLf + "===== "
    Private objEncoding As System.Text.Encoding

    ''' <summary>
    ''' Inserts the number, zero-padded to four digits, before the extension: "C:\logs\app.log" with
    ''' 7 gives "C:\logs\app0007.log", and "C:\logs\app" gives "C:\logs\app0007".
    ''' </summary>
    Private Function GenerateNextFileName(ByVal OriginalFullName As String, ByVal NumberOfFile As Integer) As String
        ' Получение расширения файла
        Dim arrFileNameParts() As String = OriginalFullName.Split("\/".ToCharArray)
        Dim strFileNameWithoutPath As String = arrFileNameParts(arrFileNameParts.Length - 1)
        Dim arrFileNameAndFormat() As String = strFileNameWithoutPath.Split(".".ToCharArray)
        ' The text after the last dot; with no dot it is the whole name, which the test below
        ' detects.
        Dim strFileFormat As String = arrFileNameAndFormat(arrFileNameAndFormat.Length - 1)
        If strFileFormat.Length = strFileNameWithoutPath.Length Then
            ' With no extension the whole name, path included, is kept, and no dot is added.
            strFileFormat = String.Empty
            strFileNameWithoutPath = OriginalFullName
        Else
            ' Cuts the extension and its dot from the full name, so the folder part stays.
            strFileNameWithoutPath = Left(OriginalFullName, OriginalFullName.Length - (strFileFormat.Length + 1))
        End If

        ' Создание нового имени файла 
        Dim strNumberOfNextFile As String = NumberOfFile
        ' 12 becomes "0012".
        strNumberOfNextFile = StrDup(4 - strNumberOfNextFile.Length, "0") + strNumberOfNextFile
        Return strFileNameWithoutPath + strNumberOfNextFile + If(strFileFormat = String.Empty, "", "." + strFileFormat)
    End Function

    ''' <summary>
    ''' Text put before every title in LogEvent; by default it is a blank line and "===== ".
    ''' </summary>
    Public Property TitlePrefix() As String
        Get
            Return strTitlePrefix
        End Get
        Set(ByVal value As String)
            strTitlePrefix = value
        End Set
    End Property

    Public Sub StartLog(ByVal LogFileFullName As String, ByVal InitialMessage As String)
        Me.objEncoding = System.Text.Encoding.GetEncoding(1251)

        Me.strLogFileFullName = LogFileFullName
        ' If 0001 and 0002 exist, 0003 is chosen; existing files are never reused at start.
        Dim intFileNumber As Integer = constNumberOfFirstLogFile

        ' Circle through the files with name built with GenerateNextFileName() 
        ' until find that does not exist. When a file is no more, this said file
        ' is used as a log file.
        Do While My.Computer.FileSystem.FileExists(
            GenerateNextFileName(strLogFileFullName, intFileNumber)
            )
            intFileNumber += 1
        Loop
        Me.intLogFileNumber = intFileNumber

        ' Write initial line.
        Try
            ' Overwrite mode; the loop above made sure the file did not exist, so this creates it.
            My.Computer.FileSystem.WriteAllText(
                GenerateNextFileName(strLogFileFullName, intLogFileNumber),
                InitialMessage,
                False,
                Me.objEncoding
                )

            ' Пойти на следующую строку
            My.Computer.FileSystem.WriteAllText(
                GenerateNextFileName(strLogFileFullName, intLogFileNumber),
                vbCrLf,
                True,
                Me.objEncoding
                )
        Catch ex As Exception
            ' Shown whatever boolDontEcho holds; nothing is rethrown.
            MsgBox(
                "При создании нового файла отчёта произошла ошибка:" + vbCrLf + ex.Message,
                MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical,
                "Ошибка создания файла отчёта"
                )
        End Try

    End Sub

    Public Sub LogEvent(ByVal strTitle As String, ByVal strEvent As String)
        ' Layout: prefix, title, line break, event text, line break.
        Dim strEventWithTitle As String = strTitlePrefix + strTitle + vbCrLf + strEvent + vbCrLf
        Try
            ' The size is checked before writing, so a file can pass the limit by one entry. If
            ' the current file is missing, reading Length fails and the catch below runs, but the
            ' write still goes ahead.
            If My.Computer.FileSystem.GetFileInfo(
                GenerateNextFileName(strLogFileFullName, intLogFileNumber)
                ).Length > constLogFileMaxSize Then

                ' One step per call; if that numbered file already exists, the entry is appended
                ' to it.
                intLogFileNumber += 1
            End If
        Catch exGetFileInfo As Exception
            If Not (boolDontEcho) Then
                Dim result As MsgBoxResult
                result = MsgBox(
                    "Произошла ошибка при получении информации о предыдущем файле отчёта:" + vbCrLf + exGetFileInfo.Message +
                         vbCrLf +
                         "======================" + vbCrLf +
                         "Сообщение, не записанное в файл отчёта, выводится ниже:" + vbCrLf +
                         vbCrLf +
                         strEventWithTitle +
                         vbCrLf +
                         "======================" + vbCrLf +
                         "ЧТОБЫ ПОСЛЕДУЮЩИЕ СООБЩЕНИЯ НЕ ВЫВОДИЛИСЬ НА ЭКРАН, нажмите кнопку «Отмена» (Cancel).",
                    MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal Or MsgBoxStyle.OkCancel,
                    "Ошибка получения данных о файле отчёта")
                ' Cancel silences both kinds of error message for the rest of the object's life;
                ' no member resets it.
                If result = vbCancel Then
                    boolDontEcho = True
                End If
            End If
        End Try
        Try
            ' Append mode creates the file if it is not there yet.
            My.Computer.FileSystem.WriteAllText(
                GenerateNextFileName(Me.strLogFileFullName, Me.intLogFileNumber),
                strEventWithTitle,
                True,
                Me.objEncoding
            )
        Catch exWriteAllText As Exception
            If Not (boolDontEcho) Then
                Dim result As MsgBoxResult
                result = MsgBox(
                    "При записи файла отчёта произошла ошибка:" + vbCrLf + exWriteAllText.Message +
                         vbCrLf +
                         "======================" + vbCrLf +
                         "Сообщение, не записанное в файл отчёта, выводится ниже:" + vbCrLf +
                         vbCrLf +
                         strEventWithTitle +
                         vbCrLf +
                         "======================" + vbCrLf +
                         "ЧТОБЫ ПОСЛЕДУЮЩИЕ СООБЩЕНИЯ НЕ ВЫВОДИЛИСЬ НА ЭКРАН, нажмите кнопку «Отмена» (Cancel).",
                    MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal Or MsgBoxStyle.OkCancel,
                    "Ошибка записи файла отчёта")
                If result = vbCancel Then
                    boolDontEcho = True
                End If
            End If
        End Try

    End Sub

End Class
