Option Strict On
Option Explicit On

Public Module FileSystem

    ''' <summary>
    ''' Wraps a StreamReader with a one-line push-back. CurrentLineNumber counts only lines actually
    ''' read, so a re-delivered line keeps its number.
    ''' </summary>
    Public Class TextFileReader
        Private objStreamReader As System.IO.StreamReader
        Private intCurrentLineNumber As Integer
        Private strBuffer As String
        Private boolAllowEndOfStream As Boolean
        Private boolUnGetFlag As Boolean

        Public ReadOnly Property EndOfStream() As Boolean
            Get
                ' After UnGet at the end of the stream this stays False, so a loop testing
                ' EndOfStream still receives the pushed-back line.
                Return boolAllowEndOfStream And objStreamReader.EndOfStream
            End Get
        End Property
        Public ReadOnly Property CurrentLineNumber() As Integer
            Get
                Return intCurrentLineNumber
            End Get
        End Property

        Public Function ReadLine() As String
            boolAllowEndOfStream = True
            If boolUnGetFlag Then 'если перед этим была вызвана процедура UnGet
                boolUnGetFlag = Not boolUnGetFlag 'то ничего не читаем, а просто возвращаем предыдущую (до этого считанную) строку
            Else
                ' At the end of the stream the StreamReader returns Nothing, and the counter still
                ' advances.
                strBuffer = objStreamReader.ReadLine
                intCurrentLineNumber += 1
            End If
            Return strBuffer
        End Function


        ''' <summary>
        ''' Only one line can be pushed back; a second UnGet before ReadLine still re-delivers the
        ''' same line just once.
        ''' </summary>
        Public Sub UnGet()
            'фактически, поток на 1 позицию назад не перематывается, а просто поднимается флаг повторной выдачи строки при следующем запросе чтения строки
            If boolUnGetFlag = False Then boolUnGetFlag = True
            If objStreamReader.EndOfStream Then
                boolAllowEndOfStream = False
            Else
                boolAllowEndOfStream = True
            End If
        End Sub

        Public Sub Close()
            Try : objStreamReader.Close() : Catch ex As Exception : End Try
            Finalize()
        End Sub

        'конструктор для класса открывания на чтение файла с указанием кодировки
        Public Sub New(ByVal FileName As String, ByVal Encoding As System.Text.Encoding)
            objStreamReader = My.Computer.FileSystem.OpenTextFileReader(FileName, Encoding)
            intCurrentLineNumber = 0
            ' An UnGet before the first ReadLine therefore re-delivers an empty string, not
            ' Nothing.
            strBuffer = String.Empty
            boolAllowEndOfStream = True
            boolUnGetFlag = False
        End Sub

    End Class
    ''' <summary> Максимальная допустимая длина имени файла с полным путём </summary>
    Public constMaxFullNameLength As Integer = 250


End Module
