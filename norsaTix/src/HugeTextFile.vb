' Loads a whole text file into memory as a list of lines and returns them by 1-based number. Open
' must run before lines are read: it replaces any earlier contents and sets the count that the
' indexer checks. Close empties the list and resets the count.
Option Strict On
Option Explicit On

Public Class HugeTextFile
    Private intStringCount As Integer
    Private lstStrings As New Generic.List(Of String)

    Private objTextEncoding As System.Text.Encoding
    Public Sub Open(ByVal FileName As String)
        If My.Computer.FileSystem.FileExists(FileName) Then
            lstStrings.Clear()
            ' The code page 1251 default applies only when no encoding was set, so setting
            ' TextEncoding first overrides it for the next Open.
            If objTextEncoding Is Nothing Then objTextEncoding = System.Text.Encoding.GetEncoding(1251)


            Dim intStringCounter As Integer
            Dim objFileReader As System.IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(FileName, objTextEncoding)

            intStringCounter = 0
            Dim strLine As String
            'считываем строки файла до тех пор, пока не дойдём до конца
            While Not objFileReader.EndOfStream
                strLine = objFileReader.ReadLine()
                lstStrings.Add(strLine)
                intStringCounter += 1
            End While
            objFileReader.Close()
            intStringCount = intStringCounter
        Else
            ' A missing file throws before anything is cleared, so any lines loaded earlier stay
            ' available.
            Dim e As New Exception("Файл " & FileName & " не найден.") : Throw e
        End If

    End Sub
    Public ReadOnly Property StringCount() As Integer
        Get
            Return intStringCount
        End Get
    End Property
    Default Public ReadOnly Property GetStringByNumber(ByVal Number As Integer) As String
        Get
            ' Line numbers map to list index Number - 1; with 3 lines, 3 reads index 2 and 4
            ' throws.
            If Number > intStringCount Then Dim e As New Exception("Задан номер строки, превышающий количество строк в файле.") : Throw e
            If Number < 1 Then Dim e As New Exception("Нумерация строк начинается с единицы.") : Throw e

            Dim strResult As String
            strResult = lstStrings.Item(Number - 1)
            If strResult.Length > 0 Then
                ' A leading line-feed is removed only from the returned string; the stored line
                ' stays unchanged.
                If strResult.Chars(0) = ControlChars.Lf Then strResult = strResult.Substring(1, strResult.Length - 1)
            End If
            Return strResult


        End Get
    End Property


    Public Property TextEncoding() As System.Text.Encoding
        Get
            Return objTextEncoding
        End Get
        Set(ByVal value As System.Text.Encoding)
            objTextEncoding = value
        End Set
    End Property


    Public Sub New()
        lstStrings = New Generic.List(Of String)
        intStringCount = 0
    End Sub


    Public Sub Close()
        Try
            lstStrings.Clear()
            intStringCount = 0
        Catch ex As Exception
        End Try
    End Sub

End Class
