' Converts a shapefile set, meaning the chosen .shp and any .shx index and .dbf table beside it.
' The set is either copied whole or cut down to the records listed in TxtRecRange.
' ButtonSelectSHP_Click stores the base path, and ButtonLoadRecordNumbers_Click can fill
' TxtRecRange from an import report or from the clipboard. ButtonConvert_Click then runs
' FillArrayRecordRange, which parses that text into arrRecordRange, followed by ConvertFiles,
' which reads it. All byte work is done on whole-file arrays with hand-written big- and
' little-endian helpers, and CheckBoxConvert swaps polyline and polygon shape types along the way.
Option Explicit On
Imports norsaTix
Friend Class frmConvert

	Private IsInitializing As Boolean

	''' <summary>
	''' Appended to the base path for whole-file output and for the single combined file. Per-record
	''' files use an underscore and a 10-digit record number instead.
	''' </summary>
	Private Const constNewFilesPostFix As String = "_converted"
	Private Const constLabelFileNotChosen As String = "Файл не выбран. Выберите файл."
	''' <summary>
	''' Position of the shape type inside a record, right after the 8-byte record header that holds
	''' the record number and content length. Only its low byte is rewritten, which is enough
	''' because every type swapped by ConvertGeometryType is below 256.
	''' </summary>
	Private Const constGeometryIdentifierOffset As Integer = 8
	''' <summary>
	''' Base path of the chosen file; ConvertFiles appends suffixes and extensions to it. An empty
	''' value means no valid file is chosen.
	''' </summary>
	Private strSHPFileName As String


	''' <summary>
	''' Start position and full size in bytes, 8-byte header included, of one record in the source
	''' .shp, as found by the record walk in ConvertFiles.
	''' </summary>
	Private Structure RecData
		Dim intRecOffset As Integer
		Dim intRecLength As Integer
	End Structure

	''' <summary>
	''' One item of the record list. A single number N is stored as N..N, and the start may exceed
	''' the end, in which case ConvertFiles takes the records in descending order.
	''' </summary>
	Private Structure TheRange
		Dim intRangeStart As Integer
		Dim intRangeEnd As Integer
	End Structure
	''' <summary>
	''' Filled from index 1 by FillArrayRecordRange; index 0 stays unused, matching the 1-based
	''' loops in ConvertFiles.
	''' </summary>
	Dim arrRecordRange() As TheRange

	Dim boolBadRecordRange As Boolean


	''' <summary>
	''' Pads by prefixing the full count of zeros and keeping the rightmost CountOfZeroes
	''' characters, e.g. 42 with 10 gives "0000000042". A number with more digits than that loses
	''' digits from the left.
	''' </summary>
	Private Function AddLeadingZeroes(ByVal Number As Integer, ByVal CountOfZeroes As Integer) As String
		Dim strZeroes As String = New String("0"c, CountOfZeroes)
		AddLeadingZeroes = Strings.Right(strZeroes & Number, CountOfZeroes)
	End Function

	''' <summary>
	''' Swaps shapefile shape types 3 (PolyLine) and 5 (Polygon), and 13 and 15 (their Z variants).
	''' Every other type passes through unchanged, so applying it twice restores the original value.
	''' </summary>
	Private Function ConvertGeometryType(ByVal OriginalType As Byte) As Byte
		Select Case OriginalType
			Case 3 'polyline -> polygon
				Return 5
			Case 5 'polygon -> polyline
				Return 3
			Case 13 'polyline2 -> polygon2
				Return 15
			Case 15 'polygon2 -> polyline2
				Return 13
			Case Else
				Return OriginalType
		End Select
	End Function

	''' <summary>
	''' Builds a 32-bit value from four bytes, most significant first, which is how the shapefile
	''' file length, record number and content length are stored. For example, bytes 00 00 01 2C
	''' give 300.
	''' </summary>
	Private Function ReadAsBigEndian(ByVal arrBytes() As Byte, _
									 ByVal Offset As Integer) As Integer

		Dim By1, By2, By3, By4 As Byte
		Dim Bse2 As Integer = 256
		Dim Bse3 As Integer = Bse2 * 256
		Dim Bse4 As Integer = Bse3 * 256

		By1 = arrBytes(Offset)
		By2 = arrBytes(Offset + 1)
		By3 = arrBytes(Offset + 2)
		By4 = arrBytes(Offset + 3)

		ReadAsBigEndian = By1 * Bse4 + By2 * Bse3 + By3 * Bse2 + By4

	End Function

	''' <summary>
	''' Splits Number into base-256 digits by integer division after subtracting the higher digits,
	''' storing the most significant byte first; e.g. 300 gives 0, 0, 1, 44. Number must be
	''' non-negative, since CByte of a negative digit fails.
	''' </summary>
	Private Sub WriteAsBigEndian(ByVal arrBytes() As Byte, ByVal Offset As Integer, ByVal Number As Integer)
		Dim By1, By2, By3, By4 As Byte
		Dim Bse2 As Integer = 256
		Dim Bse3 As Integer = Bse2 * 256
		Dim Bse4 As Integer = Bse3 * 256
		By1 = CByte(Number \ Bse4)
		By2 = CByte((Number - By1 * Bse4) \ Bse3)
		By3 = CByte((Number - By1 * Bse4 - By2 * Bse3) \ Bse2)
		By4 = CByte(Number - By1 * Bse4 - By2 * Bse3 - By3 * Bse2)
		arrBytes(Offset) = By1
		arrBytes(Offset + 1) = By2
		arrBytes(Offset + 2) = By3
		arrBytes(Offset + 3) = By4
	End Sub

	''' <summary>
	''' Same digit split as WriteAsBigEndian, but stored least significant first, as the DBF record
	''' count at offset 4 expects; e.g. 300 gives 44, 1, 0, 0.
	''' </summary>
	Private Sub WriteAsLittleEndian(ByVal arrBytes() As Byte, ByVal Offset As Integer, ByVal Number As Integer)
		Dim By1, By2, By3, By4 As Byte
		Dim Bse2 As Integer = 256
		Dim Bse3 As Integer = Bse2 * 256
		Dim Bse4 As Integer = Bse3 * 256
		By4 = CByte(Number \ Bse4)
		By3 = CByte((Number - By4 * Bse4) \ Bse3)
		By2 = CByte((Number - By4 * Bse4 - By3 * Bse3) \ Bse2)
		By1 = CByte(Number - By4 * Bse4 - By3 * Bse3 - By2 * Bse2)
		arrBytes(Offset) = By1
		arrBytes(Offset + 1) = By2
		arrBytes(Offset + 2) = By3
		arrBytes(Offset + 3) = By4
	End Sub

	''' <summary>
	''' Parses TxtRecRange text such as "14,32-81,193" into arrRecordRange, storing each
	''' comma-separated item as one TheRange at i + 1. Does nothing in whole-file mode. Any error is
	''' shown as a warning and then a bare exception is thrown, so ButtonConvert_Click stops before
	''' ConvertFiles.
	''' </summary>
	Private Sub FillArrayRecordRange()

		If OptnConvertEntireFile.Checked = False Then

			Try

				'Если поле пустое - значит бросить исключение и выйти из процедуры, нечего её запускать!
				Dim strTempString As String = Trim(TxtRecRange.Text)

				If strTempString = String.Empty Then
					Dim exPass As New Exception("В поле для номеров объектов введена пустая строка. Введите одно либо несколько положительных целых чисел, разделённых запятыми. Можно также использовать дефис для задания закрытых интервалов чисел, интервалы тоже разделены запятыми и следуют в строке наравне с отдельными номерами.")
					Throw exPass
				End If

				Dim arrOneOrMoreRangesOrNumbers() As String
				arrOneOrMoreRangesOrNumbers = Split(strTempString, ",")
				' The upper bound equals the item count, giving slots 1..N plus the unused slot 0.
				' For example, "5,7-9" yields slot 1 = 5..5 and slot 2 = 7..9.
				ReDim arrRecordRange(arrOneOrMoreRangesOrNumbers.Length)
				Dim i As Integer
				Dim arrOneNumberOrRange() As String
				Dim lngTempChoice As Integer
				For i = 0 To arrOneOrMoreRangesOrNumbers.Length - 1
					arrOneOrMoreRangesOrNumbers(i) = Trim(arrOneOrMoreRangesOrNumbers(i))
					'Разделить строку и потом проверять каждый элемент. Если 2 элемента, то сохранять каждый как начало-конец диапазона, а если 1, то в начальное и в конечное одно и то же.
					arrOneNumberOrRange = Split(arrOneOrMoreRangesOrNumbers(i), "-")
					' More than one hyphen, as in "1-2-3", is rejected. A leading minus, as in
					' "-5", splits into an empty part and "5", so CInt fails on the empty part and
					' the item is reported as a bad number.
					If arrOneNumberOrRange.Length > 2 Then
						Dim exLongRange As New Exception("Неправильно набрана строка номеров записей. " & _
														 ControlChars.CrLf & _
														 "Требуется что-то вроде: «14,32-81,193,196-201,205,208».")
						Throw exLongRange
					ElseIf arrOneNumberOrRange.Length = 2 Then
						'Диапазон типа «N1-N2»
						Try
							' The inner Throw for values below 1 is caught by this same Try, so
							' zero, negative and non-numeric text all end in one message. CInt
							' also accepts decimal text and rounds it.
							lngTempChoice = CInt(arrOneNumberOrRange(0))
							If lngTempChoice < 1 Then
								Throw New Exception()
							End If
						Catch ex As Exception
							Dim exWrongNumber As New Exception("Номера записей должны быть целыми положительными числами, " & _
															   ControlChars.NewLine & _
															   "нумерация начинается с единицы")
							Throw exWrongNumber
						End Try
						arrRecordRange(i + 1).intRangeStart = lngTempChoice
						Try
							lngTempChoice = CInt(arrOneNumberOrRange(1))
							If lngTempChoice < 1 Then
								Throw New Exception()
							End If
						Catch ex As Exception
							Dim exWrongNumber As New Exception("Номера записей должны быть целыми положительными числами, " & _
															   ControlChars.NewLine & _
															   "нумерация начинается с единицы")

							Throw exWrongNumber
						End Try
						arrRecordRange(i + 1).intRangeEnd = lngTempChoice
					End If

					If arrOneNumberOrRange.Length = 1 Then
						'Диапазон типа «N»
						Try
							' Parses the whole trimmed item, which for a single number is the same
							' text as its only part.
							lngTempChoice = CInt(arrOneOrMoreRangesOrNumbers(i))
							If lngTempChoice < 1 Then
								Throw New Exception()
							End If
						Catch ex As Exception
							Dim exWrongNumber As New Exception("Номера записей должны быть целыми положительными числами, " & _
															   ControlChars.NewLine & _
															   "нумерация начинается с единицы")

							Throw exWrongNumber
						End Try
						arrRecordRange(i + 1).intRangeStart = lngTempChoice
						arrRecordRange(i + 1).intRangeEnd = lngTempChoice
					End If
				Next

			Catch ex As Exception

				zenveLia.Messages.WarningMessage(ex.Message, "Ошибка при вводе строки номеров")

				Throw New Exception

			End Try
		End If

	End Sub

	''' <summary>
	''' Walks the .shp records from offset 100, using each record header's content length to step to
	''' the next, so Records(k) holds record k. It then checks the requested numbers against the
	''' record count and copies the 100-byte .shp and .shx headers and the variable-length DBF
	''' header. After that it either copies whole files or assembles records from arrRecordRange.
	''' Errors are shown, then rethrown as a bare exception.
	''' </summary>
	Private Sub ConvertFiles()

		Dim Records(-1) As RecData
		Dim bytesSHP(-1), bytesSHX(-1), bytesDBF(-1), bytesNewSHP(-1) As Byte
		Dim DBFHeaderLength As Integer
		Dim bytesNewSHX(-1), bytesNewDBF(-1) As Byte

		Dim i, intSHPFileLength, intCurrentRecContentLen, intCurrentRecOffset, intCurrentRecLength, intOffset, intCurrentDBFRecordLength, intNewDBFOffset As Integer
		Dim boolHasSHX, boolHasDBF As Boolean
		Dim intProgress As Integer
		Dim lngDBFRecCount As Integer

		Try

			bytesSHP = My.Computer.FileSystem.ReadAllBytes(strSHPFileName & ".shp")
			' Header offset 24 holds the file length in 16-bit words, so doubling gives bytes. The
			' record walk stops at this length rather than at the array end.
			intSHPFileLength = 2 * (ReadAsBigEndian(bytesSHP, 24))

			i = 1
			intCurrentRecOffset = 100
			Do Until intCurrentRecOffset >= intSHPFileLength
				' Content length at record offset 4 is also in words; adding the 8-byte header
				' gives the whole record, e.g. 20 words make a 48-byte record.
				intCurrentRecContentLen = ReadAsBigEndian(bytesSHP, intCurrentRecOffset + 4) * 2
				intCurrentRecLength = 8 + intCurrentRecContentLen
				ReDim Preserve Records(i)
				Records(i).intRecOffset = intCurrentRecOffset
				Records(i).intRecLength = intCurrentRecLength
				i += 1
				intCurrentRecOffset += intCurrentRecLength
			Loop

			If OptnConvertEntireFile.Checked = False Then
				' Checks both ends of every range against the last record number. Zero and
				' negatives were already refused by FillArrayRecordRange.
				For i = 1 To arrRecordRange.Length - 1
					If arrRecordRange(i).intRangeStart > Records.Length - 1 Or _
					arrRecordRange(i).intRangeEnd > Records.Length - 1 Then
						Dim exPass As New Exception("Указан слишком большой номер записи. " & _
													ControlChars.NewLine & _
													"Номер записи не должен превышать " & _
													(Records.Length - 1) & _
													".")
						Throw exPass
					End If
				Next
			End If

			'Перенесём заголовок новых файлов по шаблону существующего:
			ReDim bytesNewSHP(99)
			' The new SHP starts as a copy of the 100-byte main header, and in per-record mode
			' records are appended to it.
			For i = 0 To 99
				bytesNewSHP(i) = bytesSHP(i)
			Next
			If CheckBoxConvert.Checked = True Then
				' Byte 32 is the low byte of the file-wide shape type, changed here to stay
				' consistent with the per-record types changed below.
				bytesNewSHP(32) = ConvertGeometryType(bytesSHP(32))
			End If

			boolHasSHX = My.Computer.FileSystem.FileExists(strSHPFileName & ".shx")
			If boolHasSHX = True Then
				bytesSHX = My.Computer.FileSystem.ReadAllBytes(strSHPFileName & ".shx")
				ReDim bytesNewSHX(99)
				For i = 0 To 99
					bytesNewSHX(i) = bytesSHX(i)
				Next
				If CheckBoxConvert.Checked = True Then
					bytesNewSHX(32) = ConvertGeometryType(bytesSHX(32))
				End If
			End If

			boolHasDBF = My.Computer.FileSystem.FileExists(strSHPFileName & ".dbf")
			If boolHasDBF = True Then
				'Перенесём заголовок DBF-файла, здесь читаем его:
				bytesDBF = My.Computer.FileSystem.ReadAllBytes(strSHPFileName & ".dbf")
				' The DBF header size is a little-endian 16-bit value at bytes 8 and 9. The header
				' is copied as is, so its record count at offset 4 keeps the source value until
				' the per-record branch overwrites it.
				DBFHeaderLength = bytesDBF(8) + bytesDBF(9) * 256
				ReDim Preserve bytesNewDBF(DBFHeaderLength - 1)
				For i = 0 To DBFHeaderLength - 1
					bytesNewDBF(i) = bytesDBF(i)
				Next
			End If
			'А здесь пишем в новые (в объявленные выше массивы):
			If OptnConvertEntireFile.Checked = True Then
				'Преобразование однозначно только одного файла целиком.

				If boolHasSHX = True Then
					'Открываем вообще другой файл, SHX, вместо SHP:
					intOffset = bytesSHX.Length
					' Record sizes never change in whole-file mode, so the index entries after the
					' header stay valid and are copied unchanged.
					ReDim Preserve bytesNewSHX(intOffset - 1)
					For i = 100 To intOffset - 1
						bytesNewSHX(i) = bytesSHX(i)
					Next
					My.Computer.FileSystem.WriteAllBytes(strSHPFileName & constNewFilesPostFix & ".shx", bytesNewSHX, False)
				End If

				'Перенесём ещё и DBF-файл, просто потому, что могу:
				If boolHasDBF = True Then
					My.Computer.FileSystem.WriteAllBytes(strSHPFileName & constNewFilesPostFix & ".dbf", bytesDBF, False)
				End If

				'OK, а теперь то, для чего мы и затеяли всю эту малафью, ради чего код адаптировался из другой существующей проги, для чего задавали частные вопросы!
				'ШЕЙПФАЙЛ!
				intOffset = bytesSHP.Length
				ReDim Preserve bytesNewSHP(intOffset - 1)
				For i = 100 To intOffset - 1
					bytesNewSHP(i) = bytesSHP(i)
				Next
				If CheckBoxConvert.Checked = True Then
					For i = 1 To Records.Length - 1
						' Only each record's shape type byte changes; the offsets come from the
						' earlier record walk.
						intCurrentRecOffset = Records(i).intRecOffset + constGeometryIdentifierOffset
						bytesNewSHP(intCurrentRecOffset) = ConvertGeometryType(bytesSHP(intCurrentRecOffset))
					Next
				End If
				My.Computer.FileSystem.WriteAllBytes(strSHPFileName & constNewFilesPostFix & ".shp", bytesNewSHP, False)

			Else
				'Будем копировать по одной записи:

				Dim intByteIndex As Integer
				Dim j As Integer
				Dim Incremento As Integer
				lngDBFRecCount = 0
				intProgress = 1
				For i = 1 To arrRecordRange.Length - 1

					'Выставим счётчик для цикла
					If arrRecordRange(i).intRangeStart > arrRecordRange(i).intRangeEnd Then
						Incremento = -1
					Else
						Incremento = 1
					End If
					' Duplicate or overlapping numbers are not filtered, so such a record is
					' appended once for each time it is listed.
					For j = arrRecordRange(i).intRangeStart To arrRecordRange(i).intRangeEnd Step Incremento
						intCurrentRecLength = Records(j).intRecLength
						intCurrentRecOffset = Records(j).intRecOffset
						intOffset = bytesNewSHP.Length
						' Grows the array by exactly one record and copies the record to its end.
						' intOffset marks where it landed and is reused for the index entry.
						ReDim Preserve bytesNewSHP(intOffset - 1 + intCurrentRecLength)
						For intByteIndex = 0 To intCurrentRecLength - 1
							bytesNewSHP(intOffset + intByteIndex) = bytesSHP(intCurrentRecOffset + intByteIndex)
						Next
						If CheckBoxConvert.Checked = True Then
							bytesNewSHP(intOffset + constGeometryIdentifierOffset) = ConvertGeometryType(bytesSHP(intCurrentRecOffset + constGeometryIdentifierOffset))
						End If
						' With one file set per record, the record is renumbered 1 and the word
						' length is set at offset 24 before writing. The array is then cut back to
						' its 100-byte header, so the next record again starts at offset 100.
						If CheckSingleFile.Checked = False Then
							WriteAsBigEndian(bytesNewSHP, intOffset, 1)
							WriteAsBigEndian(bytesNewSHP, 24, CInt(bytesNewSHP.Length / 2))
							My.Computer.FileSystem.WriteAllBytes(strSHPFileName & "_" & AddLeadingZeroes(j, 10) & ".shp", bytesNewSHP, False)
							ReDim Preserve bytesNewSHP(99)
						Else
							' In the combined file, records are renumbered 1, 2, 3 in output
							' order; the file length is written once, after the loop.
							WriteAsBigEndian(bytesNewSHP, intOffset, intProgress)
						End If

						If boolHasSHX = True Then
							' Appends one 8-byte index entry: the record's offset in the new .shp
							' and its content length, both in words. A 48-byte record placed at
							' byte 100 gives 50 and 20.
							ReDim Preserve bytesNewSHX(bytesNewSHX.Length - 1 + 2 * 4)
							WriteAsBigEndian(bytesNewSHX, 24, CInt(bytesNewSHX.Length / 2))
							WriteAsBigEndian(bytesNewSHX, bytesNewSHX.Length - 8, CInt(intOffset / 2))
							WriteAsBigEndian(bytesNewSHX, bytesNewSHX.Length - 4, CInt((intCurrentRecLength - 8) / 2))

							If CheckSingleFile.Checked = False Then
								My.Computer.FileSystem.WriteAllBytes(strSHPFileName & "_" & AddLeadingZeroes(j, 10) & ".shx", bytesNewSHX, False)
								ReDim Preserve bytesNewSHX(99)
							End If
						End If
						If boolHasDBF = True Then
							' The DBF record size is the little-endian 16-bit value at bytes 10
							' and 11, and record j (1-based) starts at the header length plus j -
							' 1 record sizes.
							intCurrentDBFRecordLength = bytesDBF(10) + bytesDBF(11) * 256
							intNewDBFOffset = bytesNewDBF.Length
							ReDim Preserve bytesNewDBF(intNewDBFOffset - 1 + intCurrentDBFRecordLength)
							For intByteIndex = 0 To intCurrentDBFRecordLength - 1
								bytesNewDBF(intNewDBFOffset + intByteIndex) = bytesDBF(DBFHeaderLength + (j - 1) * intCurrentDBFRecordLength + intByteIndex)
							Next
							If CheckSingleFile.Checked = False Then
								' Sets the record count to 1, appends the byte 26 end-of-file
								' marker and writes the file, then trims back to the header for
								' the next record.
								WriteAsLittleEndian(bytesNewDBF, 4, 1)
								ReDim Preserve bytesNewDBF(bytesNewDBF.Length)
								bytesNewDBF(bytesNewDBF.Length - 1) = 26
								My.Computer.FileSystem.WriteAllBytes(strSHPFileName & "_" & AddLeadingZeroes(j, 10) & ".dbf", bytesNewDBF, False)
								ReDim Preserve bytesNewDBF(DBFHeaderLength - 1)
							End If
						End If
						intProgress += 1
						' intProgress starts at 1 and gives the next record number. lngDBFRecCount
						' starts at 0 and ends as the number of records written.
						lngDBFRecCount += 1
					Next


				Next
				If CheckSingleFile.Checked = True Then
					' Lengths are always even (a 100-byte header plus records of 8 bytes and whole
					' words), so halving gives an exact word count.
					WriteAsBigEndian(bytesNewSHP, 24, CInt(bytesNewSHP.Length / 2))
					My.Computer.FileSystem.WriteAllBytes(strSHPFileName & constNewFilesPostFix & ".shp", bytesNewSHP, False)

					If boolHasSHX = True Then
						WriteAsBigEndian(bytesNewSHX, 24, CInt(bytesNewSHX.Length / 2))
						My.Computer.FileSystem.WriteAllBytes(strSHPFileName & constNewFilesPostFix & ".shx", bytesNewSHX, False)
					End If

					If boolHasDBF = True Then
						' The final count covers every record appended, duplicates included,
						' followed by the same byte 26 end marker.
						WriteAsLittleEndian(bytesNewDBF, 4, lngDBFRecCount)
						ReDim Preserve bytesNewDBF(bytesNewDBF.Length)
						bytesNewDBF(bytesNewDBF.Length - 1) = 26
						My.Computer.FileSystem.WriteAllBytes(strSHPFileName & constNewFilesPostFix & ".dbf", bytesNewDBF, False)
					End If
				End If
				UI.BannerRestore()
			End If


		Catch ex As Exception
			UI.BannerRestore()
			zenveLia.Messages.ErrorMessage(ex.Message, "Ошибка при конвертации")
			Throw New Exception
		End Try
	End Sub

	''' <summary>
	''' Collects record numbers from an import report, read either from a chosen file or from
	''' clipboard text. In each line containing "нет простоты полигона", tabs become spaces, the
	''' line is trimmed, and the second space-separated word is taken as a number. Duplicates are
	''' skipped and order of first appearance is kept, then the list is written into TxtRecRange.
	''' </summary>
	Private Sub ButtonLoadRecordNumbers_Click(ByVal sender As System.Object, _
											  ByVal e As System.EventArgs) Handles _
		ButtonLoadReportFile.Click, _
		ButtonLoadRecNumsFromClipboard.Click

		Dim FileWithReport As New HugeTextFile
		Dim arrFileWithReportLines As New Collections.ObjectModel.Collection(Of String)
		' Static, so the dialog opens on the report chosen at the previous click.
		Static strReportFileName As String

		Try

			If sender.Equals(ButtonLoadReportFile) Then

				'-------------------------------------- с файлом отчёта ------------------------------------------------

				Try
					strReportFileName = zenveLia.FileDialogs.GetExistingFileName( _
											"Выберите файл отчёта об импорте:", _
											"*.ims - файлы IMS|*.ims|*.txt - текстовые файлы|*.txt|Все файлы|*.*", _
											strReportFileName)
				Catch ex As Exception
					zenveLia.Messages.ErrorMessage(ex.Message, _
											"Ошибка выбора файла отчёта об импорте")
					Exit Sub
				End Try

				arrFileWithReportLines.Clear()

				FileWithReport.Open(strReportFileName)

				Dim intCurrentStringNumber As Integer
				Dim strCurrentfileString As String
				Dim arrWords() As String
				' HugeTextFile lines are fetched by 1-based number, up to StringCount.
				For intCurrentStringNumber = 1 To FileWithReport.StringCount
					strCurrentfileString = FileWithReport.GetStringByNumber(intCurrentStringNumber)
					strCurrentfileString = Replace(strCurrentfileString, vbTab, " ")
					strCurrentfileString = Trim(strCurrentfileString)
					If strCurrentfileString.Contains("нет простоты полигона") = True Then
						' Splits on single spaces, so two spaces in a row would put an empty word
						' at index 1.
						arrWords = Split(strCurrentfileString, " ")
						If Not arrFileWithReportLines.Contains(arrWords(1)) Then
							arrFileWithReportLines.Add(arrWords(1))
						End If
					End If
				Next

			End If

			If sender.Equals(ButtonLoadRecNumsFromClipboard) Then

				'----------------------------------- с буфером обмена ------------------------------

				If My.Computer.Clipboard.ContainsText(TextDataFormat.UnicodeText) = True Then

					Dim strClipboardText As String
					strClipboardText = My.Computer.Clipboard.GetText(TextDataFormat.UnicodeText)

					' Text of 307200 characters or more is refused with the message below.
					If strClipboardText.Length < 307200 Then 'т. е. менее 300 килобайт

						Dim arrClipboardLines() As String = Split(strClipboardText, vbCrLf)

						' Text with no CRLF at all is treated as not copied from a report.
						If arrClipboardLines.Length = 1 Then
							Dim exNotProperClipboardText As New Exception("В буфере обмена должен содержаться текст, скопированный туда из файла отчёта об импорте. Длина текста не должна превышать 300 килобайт. Попробуйте ещё раз.")
							Throw exNotProperClipboardText
						End If

						arrFileWithReportLines.Clear()

						Dim intCurrentStringNumber As Integer
						Dim strCurrentLine As String
						Dim arrWords() As String
						For intCurrentStringNumber = 0 To arrClipboardLines.GetUpperBound(0)
							strCurrentLine = arrClipboardLines(intCurrentStringNumber)
							strCurrentLine = Replace(strCurrentLine, vbTab, " ")
							strCurrentLine = Trim(strCurrentLine)
							If strCurrentLine.Contains("нет простоты полигона") = True Then
								arrWords = Split(strCurrentLine, " ")
								If Not arrFileWithReportLines.Contains(arrWords(1)) Then
									arrFileWithReportLines.Add(arrWords(1))
								End If
							End If
						Next

					Else

						Dim exNotProperClipboard As New Exception("В буфере обмена должен содержаться текст, скопированный туда из файла отчёта об импорте. Длина текста не должна превышать 300 килобайт. Попробуйте ещё раз.")
						Throw exNotProperClipboard

					End If

				Else

					Dim exNoTextInClipboard As New Exception("В буфере обмена должен содержаться текст, скопированный туда из файла отчёта об импорте. Попробуйте ещё раз.")
					Throw exNoTextInClipboard

				End If

			End If

			If arrFileWithReportLines.Count > 0 Then

				Me.TxtRecRange.Clear()

				Dim strNumber As String
				For Each strNumber In arrFileWithReportLines
					Me.TxtRecRange.Text &= strNumber & ","
				Next

				' Removes the trailing comma left by the loop, e.g. "12,40," becomes "12,40".
				Me.TxtRecRange.Text = Strings.Left(Me.TxtRecRange.Text, Me.TxtRecRange.Text.Length - 1)
				Me.TxtRecRange.Refresh()

			Else

				' Names the source in the message, depending on which button raised the event.
				Dim strMostPriorityPartOfMessage As String = String.Empty

				If sender.Equals(ButtonLoadReportFile) Then
					strMostPriorityPartOfMessage = "В файле «" & strReportFileName & "»"
				End If

				If sender.Equals(ButtonLoadRecNumsFromClipboard) Then
					strMostPriorityPartOfMessage = "В буфере обмена"
				End If

				zenveLia.Messages.InfoMessage(strMostPriorityPartOfMessage & _
											" не найдено ни одного номера записи.", _
											"Не найдено номеров записей")

			End If

		Catch ex As Exception

			zenveLia.Messages.ErrorMessage(ex.Message, "Ошибка загрузки номеров записей")

		End Try

	End Sub

	''' <summary>
	''' FillArrayRecordRange must run before ConvertFiles, because ConvertFiles reads
	''' arrRecordRange. An exception from either one skips the completion message.
	''' </summary>
	Private Sub ButtonConvert_Click(ByVal eventSender As System.Object, _
									 ByVal eventArgs As System.EventArgs) Handles _
	 ButtonConvert.Click

		' -------------------- Здесь проверяем, что всё нормально... --------------------

		If strSHPFileName = String.Empty Then
			' VB compares a Nothing string as equal to String.Empty, so this also stops the state
			' before any file was ever chosen.
			zenveLia.Messages.WarningMessage("Сначала выберите SHP-файл для конвертации", String.Empty)
			Exit Sub
		End If

		Try

			' -------------------- Вызываем процедуру, тут всё и делается: ------------

			FillArrayRecordRange()

			UI.BannerSay("Подождите...")

			ConvertFiles()

			UI.BannerRestore()

			zenveLia.Messages.InfoMessage("Конвертация завершена!", _
										"Всё готово")

		Catch ex As Exception

			UI.BannerRestore()
			zenveLia.Messages.ErrorMessage(ex.Message, String.Empty)

		End Try
	End Sub

	''' <summary>
	''' Accepts a picked file only if its upper-cased extension contains SHP. On any failure,
	''' strSHPFileName is cleared and the label reset, so ButtonConvert_Click will refuse to run.
	''' </summary>
	Private Sub ButtonSelectSHP_Click(ByVal eventSender As System.Object, _
										ByVal eventArgs As System.EventArgs) Handles _
	 ButtonSelectSHP.Click

		' Static, so the dialog starts from the previously chosen file.
		Static strTempFileName As String

		Try
			strTempFileName = zenveLia.FileDialogs.GetExistingFileName("Выберите SHP-файл:", _
																	 "*.shp - файлы SHP|*.shp|Все файлы|*.*", _
																	 strTempFileName)
			If My.Computer.FileSystem.GetFileInfo(strTempFileName).Extension.ToUpper.Contains("SHP") = False Then
				Throw New Exception("Выбранный файл, судя по его расширению, не является файлом формата .SHP")
			End If

			strSHPFileName = strTempFileName
			LabelSHPFileName.Text = "Выбран файл: " & strSHPFileName
			' The label keeps the full name, while the stored value is what ConvertFiles extends
			' with suffixes and extensions.
			strSHPFileName = zenveLia.FileDialogs.GetFileNameWithoutExtension(strSHPFileName)

		Catch ex As Exception
			strSHPFileName = String.Empty
			LabelSHPFileName.Text = constLabelFileNotChosen
			zenveLia.Messages.ErrorMessage(ex.Message, "Ошибка выбора SHP-файла")
		End Try
	End Sub

	Private Sub frmConvert_Load(ByVal eventSender As System.Object, _
										ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		' Starts in record-range mode, matching the enabled TxtRecRange.
		OptnConvertEntireFile.Checked = False
		OptnConvertRecRange.Checked = True
		TxtRecRange.Enabled = True
		LabelSHPFileName.Text = constLabelFileNotChosen
	End Sub

	Private Sub OptnConvertEntireFile_CheckedChanged(ByVal eventSender As System.Object, _
														   ByVal eventArgs As System.EventArgs) Handles OptnConvertEntireFile.CheckedChanged
		' Each radio handler acts only on the button that became checked; the one losing its check
		' does nothing. Whole-file mode disables the record list and the single-file option, which
		' only the per-record branch of ConvertFiles reads.
		If eventSender.Checked Then
			GroupBoxRecordNumbers.Enabled = False
			CheckSingleFile.Enabled = False
		End If
	End Sub

	Private Sub OptnConvertRecRange_CheckedChanged(ByVal eventSender As System.Object, _
														 ByVal eventArgs As System.EventArgs) Handles OptnConvertRecRange.CheckedChanged
		If eventSender.Checked Then
			GroupBoxRecordNumbers.Enabled = True
			CheckSingleFile.Enabled = True
		End If
	End Sub
End Class
