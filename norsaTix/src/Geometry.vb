Option Strict On
Option Explicit On

Imports System.Math

Public Module Geometry

    ''' <summary>
    ''' A new point has NaN coordinates until assigned; CopyFrom with Nothing leaves them unchanged.
    ''' </summary>
    Public Class Point2D
        Public X As Double
        Public Y As Double
        Public Sub CopyFrom(ByVal Source As Point2D)
            If Source IsNot Nothing Then
                X = Source.X
                Y = Source.Y
            End If
        End Sub
        Public Sub New()
            X = Double.NaN : Y = Double.NaN
        End Sub
    End Class


    Public Function Distance2D(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        'возвращает расстояние между двумя точками, заданными своими координатами
        Dim deltaX As Double = x2 - x1
        Dim deltaY As Double = y2 - y1
        If deltaX = 0 And deltaY = 0 Then Return 0 'если совпадают, избегаем ненужных вычислений
        Return Sqrt(deltaX * deltaX + deltaY * deltaY)
    End Function

    ''' <summary> Вычисляет угол направления от первой точки ко второй; если точки совпадают, выдаёт ошибку </summary>
    ''' <param name="p1"> Первая точка, начальная </param>
    ''' <param name="p2"> Вторая точка, конечная </param>
    ''' <returns> Значение угла в интервале [0..360) </returns>
    Public Function AngleBetweenTwoPointsInDegrees(ByVal p1 As Point2D, ByVal p2 As Point2D) As Double
        'возвращает угол между двумя точками; отрицательных значений угол не может принимать,
        'результат в градусах [0..360)

        Dim p1x As Double, p2x As Double, p1y As Double, p2y As Double
        ' A Nothing point is reported as a general exception rather than a NullReferenceException.
        Try : p1x = p1.X : p1y = p1.Y : p2x = p2.X : p2y = p2.Y
        Catch ex As Exception : Throw New Exception("В функцию вычисления угла между двумя точками переданы неверные параметры") : End Try

        ' Equal coordinates are handled first so that the Atan below never divides by zero. Angles
        ' run counterclockwise from the positive X axis: from (0,0), the point (0,5) gives 90 and
        ' (0,-5) gives 270.
        If p1y = p2y Then
            If p2x < p1x Then
                Return 180 'вторая точка левее на той же горизонтали
            ElseIf p2x = p1x Then
                Throw New Exception("Geometry.AngleBetweenTwoPointsInDegrees: обе точки совпадают")
            Else : Return 0 : End If
        End If
        If p1x = p2x Then
            If p2y > p1y Then : Return 90 : Else : Return 270 : End If
        End If

        ' Both differences are non-zero here, so the quotient is defined and the angle lies
        ' strictly between 0 and 90 degrees.
        Dim AngleInRadians As Double = System.Math.Atan(Abs(p2y - p1y) / Abs(p2x - p1x)) 'угол между точками в радианах по модулю
        ' From (0,0): (1,1) gives 45, (-1,1) gives 135, (-1,-1) gives 225 and (1,-1) gives 315.
        If p2x > p1x And p2y > p1y Then Return AngleInRadians * 180 / PI  'первый квадрант, радианы перевод в градусы
        If p2x < p1x And p2y > p1y Then Return 180 - AngleInRadians * 180 / PI 'второй квадрант
        If p2x < p1x And p2y < p1y Then Return 180 + AngleInRadians * 180 / PI 'третий квадрант
        If p2x > p1x And p2y < p1y Then Return 360 - AngleInRadians * 180 / PI 'четвёртый квадрант
    End Function

    ''' <summary>
    ''' Fix truncates toward zero, so the result keeps the sign of Number: 725 gives 5 and -30 stays
    ''' -30, up to rounding.
    ''' </summary>
    Public Function DropLoops(ByVal Number As Double, ByVal LoopValue As Double) As Double
        'процедура вычисляет остаток от деления числа Number на значение LoopValue
        'используется ниже при вычислении угла
        Return (Number / LoopValue - Fix(Number / LoopValue)) * LoopValue
    End Function

    ''' <summary>
    ''' Uses the same counterclockwise-from-X convention as AngleBetweenTwoPointsInDegrees. From
    ''' (1,1), distance 2 at 90 degrees gives (1,3), with X off only by rounding in Cos.
    ''' </summary>
    Public Function Polar(ByVal Point As Point2D, ByVal Distance As Double, ByVal AngleInDegrees As Double) As Point2D
        'точка, расположенная от указанной на расстоянии Distance под углом AngleInDegrees (в градусах)
        Dim Theta As Double = DropLoops(AngleInDegrees, 360) * PI / 180
        Dim ResultPoint As New Point2D
        ResultPoint.X = Distance * Cos(Theta) + Point.X
        ResultPoint.Y = Distance * Sin(Theta) + Point.Y
        Return ResultPoint
    End Function

    ''' <summary>
    ''' Results come back through the ByRef arguments. R is the distance to the nearest point of the
    ''' segment. RightSideFromCut means the nearest end is T2, and AlignToEndsOfCut means the foot
    ''' of the perpendicular falls exactly on an end.
    ''' </summary>
    Public Sub DistanceBetweenPointAndLine2D(ByVal T1 As Point2D, ByVal T2 As Point2D, ByVal T0 As Point2D, ByRef LaysOnDirect As Boolean, ByRef LaysInsideCut As Boolean, ByRef RightSideFromDirect As Boolean, ByRef RightSideFromCut As Boolean, ByRef AlignToEndsOfCut As Boolean, ByRef R As Double)
        'процедура находит расстояние от точки T0 до отрезка с концами T1, T2

        LaysOnDirect = False : LaysInsideCut = False : RightSideFromDirect = False : RightSideFromCut = False : AlignToEndsOfCut = False

        'СТАДИЯ 1: ОПРЕДЕЛЕНИЕ, ЯВЛЯЕТСЯ ЛИ ТОЧКА ОПОРНОЙ И С КАКОЙ ЕЁ СТОРОНЫ:
        'найдём расстояния от искомой к опорным точкам
        Dim L1 As Double = Distance2D(T0.X, T0.Y, T1.X, T1.Y)
        Dim L2 As Double = Distance2D(T0.X, T0.Y, T2.X, T2.Y)
        Dim L3 As Double = Distance2D(T1.X, T1.Y, T2.X, T2.Y)
        ' This also rejects T0 coinciding with either end, not only a zero-length segment.
        If L1 * L2 * L3 = 0 Then Throw New Exception("Нахождение расстояния от точки до отрезка: отрезок нулевой длины, ошибка ввода данных")

        'найдём расстояния от искомой точки к перпендикулярам на концах отрезка
        'от Т1 до одного перпендикуляра и от Т2 до другого перпендикуляра
        Dim a1 As Double = Distance2D(L2, L3, 0, 0)
        Dim a2 As Double = Distance2D(L1, L3, 0, 0)

        If L1 > a1 Then : RightSideFromCut = True : AlignToEndsOfCut = False : R = L2 : End If
        If L1 = a1 Then : RightSideFromCut = True : AlignToEndsOfCut = True : R = L2 : End If
        ' L1 > a1 and L2 > a2 cannot both hold in one triangle, so at most one end is chosen.
        If L2 > a2 Then : RightSideFromCut = False : AlignToEndsOfCut = False : R = L1 : End If
        If L2 = a2 Then : RightSideFromCut = False : AlignToEndsOfCut = True : R = L1 : End If

        'СТАДИЯ 2: ОСУЩЕСТВЛЕНИЕ ВЫЧИСЛЕНИЙ ЕСЛИ ТОЧКА ОПОРНОЙ:
        If L1 < a1 And L2 < a2 Then
            LaysInsideCut = True : AlignToEndsOfCut = False
            'для нахождения расстояния от точки до линии найдём сначала коэффициенты ax+by+c для уравнения прямой:
            Dim dblParameterA As Double = T1.Y - T2.Y
            Dim dblParameterB As Double = T2.X - T1.X
            Dim dblParameterC As Double = T1.X * T2.Y - T2.X * T1.Y
            'подставим найденные коэффициенты в формулу нахождения расстояния до прямой:
            a1 = Distance2D(dblParameterA, dblParameterB, 0, 0)
            If a1 = 0 Then Throw New Exception("Нахождение расстояния от точки до отрезка: ошибка ввода данных")
            ' Making C not positive ties the sign to the origin: a negative R then means T0 is on
            ' the origin's side of the line. When the line passes through the origin, a negative R
            ' means T0 is to the right of the direction T1 to T2.
            If dblParameterC > 0 Then dblParameterA = -dblParameterA : dblParameterB = -dblParameterB : dblParameterC = -dblParameterC
            R = (dblParameterA * T0.X + dblParameterB * T0.Y + dblParameterC) / a1
            ' LaysOnDirect is set only here and only for an exact zero, so points outside the
            ' segment never get it.
            If R < 0 Then R = -R : RightSideFromDirect = True Else RightSideFromDirect = False : If R = 0 Then LaysOnDirect = True

        End If


    End Sub

    ''' <summary>
    ''' Anything other than a proper crossing throws. That covers touching at an end, an end within
    ''' 0.000001 of the other line, collinear, parallel or separate segments, and zero-length
    ''' segments.
    ''' </summary>
    Public Function IntersectionOfTwoLines(ByVal P1 As Point2D, ByVal P2 As Point2D, ByVal P3 As Point2D, ByVal P4 As Point2D, ByVal EndsOfCutsToo As Boolean) As Point2D
        'возвращает точку пересечения отрезков (P1, P2) и (P3, P4), если они пересекаются;
        'если они не пересекаются, отрезки (P1, P2) и (P3, P4) расположены на одной прямой или концевая точка одного из отрезков лежит на одной прямой со вторым отрезком, генерирует исключение
        'также не считает пересечением касание концевыми точками


        Dim FirstLineNormalLength, SecondLineNormalLength, LineA, LineB, LineC, DistancesProduct As Double
        Dim P1DistanceToSecondLine, P2DistanceToSecondLine, P3DistanceToFirstLine, P4DistanceToFirstLine As Double

        'коэффициенты уравнения прямой ax+by+c=0 для второго отрезка
        LineA = P3.Y - P4.Y
        LineB = P4.X - P3.X
        LineC = P3.X * P4.Y - P4.X * P3.Y
        'проверка совпадения концевых точек второго отрезка
        SecondLineNormalLength = Distance2D(LineA, LineB, 0, 0)
        If SecondLineNormalLength = 0 Then Throw New Exception("Пересечение отрезков: Конечные точки второго отрезка совпадают.")
        'приведение уравнения к виду с неположительным свободным членом
        If LineC > 0 Then
            LineA = -LineA
            LineB = -LineB
            LineC = -LineC
        End If
        'проверка, не лежит ли начальная точка первого отрезка на линии второго отрезка
        P1DistanceToSecondLine = (LineA * P1.X + LineB * P1.Y + LineC) / SecondLineNormalLength
        If Abs(P1DistanceToSecondLine) < 0.000001 Then
            Throw New Exception("Пересечение отрезков: Начальная точка первого отрезка лежит на линии второго отрезка.")
        End If
        'проверка, не лежит ли конечная точка первого отрезка на линии второго отрезка
        P2DistanceToSecondLine = (LineA * P2.X + LineB * P2.Y + LineC) / SecondLineNormalLength
        If Abs(P2DistanceToSecondLine) < 0.000001 Then
            Throw New Exception("Пересечение отрезков: Конечная точка первого отрезка лежит на линии второго отрезка.")
        End If
        'концы первого отрезка должны лежать по разные стороны от линии второго
        DistancesProduct = P1DistanceToSecondLine * P2DistanceToSecondLine
        If DistancesProduct > 0 Then
            Throw New Exception("Пересечение отрезков: Отрезки не пересекаются.")
        End If
        'коэффициенты уравнения прямой ax+by+c=0 для первого отрезка
        LineA = P1.Y - P2.Y
        LineB = P2.X - P1.X
        LineC = P1.X * P2.Y - P2.X * P1.Y
        'проверка совпадения концевых точек первого отрезка
        FirstLineNormalLength = Distance2D(LineA, LineB, 0, 0)
        If FirstLineNormalLength = 0 Then Throw New Exception("Пересечение отрезков: Конечные точки первого отрезка совпадают.")
        'приведение уравнения к виду с неположительным свободным членом
        If LineC > 0 Then
            LineA = -LineA
            LineB = -LineB
            LineC = -LineC
        End If
        'проверка, не лежит ли начальная точка второго отрезка на линии первого отрезка
        P3DistanceToFirstLine = (LineA * P3.X + LineB * P3.Y + LineC) / FirstLineNormalLength
        If Abs(P3DistanceToFirstLine) < 0.000001 Then
            Throw New Exception("Пересечение отрезков: Начальная точка второго отрезка лежит на линии первого отрезка.")
        End If
        'проверка, не лежит ли конечная точка второго отрезка на линии первого отрезка
        P4DistanceToFirstLine = (LineA * P4.X + LineB * P4.Y + LineC) / FirstLineNormalLength
        If Abs(P4DistanceToFirstLine) < 0.000001 Then
            Throw New Exception("Пересечение отрезков: Конечная точка второго отрезка лежит на линии первого отрезка.")
        End If
        'концы второго отрезка должны лежать по разные стороны от линии первого
        DistancesProduct = P3DistanceToFirstLine * P4DistanceToFirstLine
        If DistancesProduct > 0 Then
            Throw New Exception("Пересечение отрезков: Отрезки не пересекаются.")
        End If
        'пересечение есть, вычисляем, где оно
        If P3DistanceToFirstLine < 0 Then : P3DistanceToFirstLine = -P3DistanceToFirstLine : Else : P4DistanceToFirstLine = -P4DistanceToFirstLine : End If
        Dim Result As New Point2D
        Dim PartOfLine As Double = P3DistanceToFirstLine / (P3DistanceToFirstLine + P4DistanceToFirstLine)
        With Result
            .X = P3.X + (P4.X - P3.X) * PartOfLine
            .Y = P3.Y + (P4.Y - P3.Y) * PartOfLine
        End With
        'возвращается точка пересечения
        Return Result
    End Function


    Public Function CircleCoords(ByVal Center As Point2D, ByVal Diameter As Double, ByVal CoordsCount As Integer) As Point2D()
        'возвращает координаты точек окружности с заданными координатами центра, диаметром и числом точек
        If Diameter <= 0 Then Dim e As New Exception("Построение окружности: передано не положительное значение диаметра") : Throw e
        If CoordsCount < 3 Or CoordsCount > 1000 Then Dim e As New Exception("Построение окружности: передано недопустимое значение числа точек окружности: менее 3 или более 1000") : Throw e

        ' Points are spaced 360 / CoordsCount degrees apart, counterclockwise from the positive X
        ' axis; eight points give a 45-degree step.
        Dim Result(-1) As Point2D, AngleBetweenPoints As Double = 360 / CoordsCount
        Dim CurPoint As New Point2D, PrevPoint As New Point2D, i As Integer

        For i = 0 To CoordsCount - 1
            PrevPoint = CurPoint : CurPoint = Polar(Center, Diameter / 2, AngleBetweenPoints * i)
            ' A point identical to the previous one is skipped, so a tiny diameter can shorten the
            ' result. Fewer than three points then raises the error below.
            If i = 0 Or Distance2D(PrevPoint.X, PrevPoint.Y, CurPoint.X, CurPoint.Y) > 0 Then
                ReDim Preserve Result(Result.Length) : Result(Result.Length - 1) = CurPoint
            End If
        Next i

        If Result.Length < 3 Then Dim e As New Exception("Построение окружности: точки расположены слишком близко") : Throw e

        Return Result
    End Function

    ''' <summary>
    ''' Процедура вычисляет аргументы аффинного преобразования (параллельный перенос, поворот и растягивание\сжатие),
    ''' соответствующего переходу от последовательности точек SourcePoints к последовательности точек DestPoints
    ''' </summary>
    ''' <param name="SourcePoints">Массив координат по оси X и Y точек, к которым применяется трансформация. Координаты X и Y хранятся поочерёдно в одном массиве: например, значение под номером 2 указывает ординату первой точки. Если отвлечься от нулевого элемента, который присутствует только для выравнивания нумерации, последовательность формируется как X1, Y1, X2, Y2...; при этом в массиве не менее 9 элементов, то есть не менее 4 точек.</param>
    ''' <param name="DestPoints">Массив координат по оси X и Y точек после трансформации. Координаты X и Y хранятся поочерёдно в одном массиве: например, значение под номером 2 указывает ординату первой точки. Если отвлечься от нулевого элемента, который присутствует только для выравнивания нумерации, последовательность формируется как X1, Y1, X2, Y2...; при этом в массиве не менее 9 элементов, то есть не менее 4 точек.</param>
    ''' <param name="SourceCenter">Аргумент, не являющийся входным; содержит координаты X и Y центра масс точек до трансформации</param>
    ''' <param name="DestCenter">Аргумент, не являющийся входным; содержит координаты X и Y центра масс точек после трансформации</param>
    ''' <param name="RotationAngle">Угол поворота в градусах - среднее арифметическое изменений направлений от центра масс на точки</param>
    ''' <param name="Multiplyer">Коэффициент, на который нужно умножать отстояния точек от центра масс для того, чтобы получить отстояния после трансформации</param>
    ''' <remarks></remarks>
    Public Sub TransformCoefficients(ByRef SourcePoints() As Double, _
                                     ByRef DestPoints() As Double, _
                                     ByRef SourceCenter() As Double, _
                                     ByRef DestCenter() As Double, _
                                     ByRef RotationAngle As Double, _
                                     ByRef Multiplyer As Double)

        Dim PointAngleChange As Double, SourceDistance As Double
        Dim SourceCenterX As Double, SourceCenterY As Double, DestCenterX As Double, DestCenterY As Double, RotationAngleSummary As Double, i As Integer, SourceCurrentPoint As New Point2D, DestCurrentPoint As New Point2D, SourceBasePoint As New Point2D, DestBasePoint As New Point2D, PointCount As Integer

        ' Both arrays must have the same bounds because source and destination coordinates are
        ' paired by index.
        If Not (LBound(SourcePoints, 1) = LBound(DestPoints, 1) And UBound(SourcePoints, 1) = UBound(DestPoints, 1)) Then Throw New Exception("Geometry.TransformCoefficients: размерность массивов не совпадает")
        ' Amount counts the elements after the padding one and must be even. Bounds 0 to 8 give
        ' Amount 8 and PointCount 4. Since Amount is even, the check below demands at least 8
        ' coordinates, that is, four points.
        Dim Amount As Integer = UBound(SourcePoints, 1) - LBound(SourcePoints, 1)
        PointCount = Amount \ 2


        If Amount / 2 - PointCount <> 0 Then Throw New Exception("Geometry.TransformCoefficients: Внимание: нулевой элемент входных массивов координат игнорируется, поэтому они интерпретируются как последовательность абсцисс (нечётные элементы) и ординат (чётные элементы), дополненная в начале нулевым элементом.")
        If Amount < 7 Then Throw New Exception("Geometry.TransformCoefficients: передано слишком мало координат")

        'проверка правдоподобности координат
        For i = LBound(SourcePoints, 1) + 1 To UBound(SourcePoints, 1) Step 2
            ' A single coordinate beyond 100000000 in magnitude rejects the whole set.
            If Math.Abs(SourcePoints(i + 0)) > 100000000 Or Math.Abs(SourcePoints(i + 1)) > 100000000 Or Math.Abs(DestPoints(i + 0)) > 100000000 Or Math.Abs(DestPoints(i + 1)) > 100000000 Then Throw New Exception("Geometry.TransformCoefficients: в массиве координат найдены неправдоподобные данные")
        Next i : SourceCenterX = 0 : SourceCenterY = 0 : DestCenterX = 0 : DestCenterY = 0

        For i = LBound(SourcePoints, 1) + 1 To UBound(SourcePoints, 1) Step 2
            SourceCenterX += SourcePoints(i + 0) : SourceCenterY += SourcePoints(i + 1)
            DestCenterX += DestPoints(i + 0) : DestCenterY += DestPoints(i + 1)
        Next i
        ' Centres are plain means of the points, with every point weighted equally.
        SourceCenterX /= PointCount : SourceCenterY /= PointCount : DestCenterX /= PointCount : DestCenterY /= PointCount

        ReDim SourceCenter(2) : ReDim DestCenter(2)
        ' Element 0 is padding, matching the input layout; element 1 holds X and element 2 holds
        ' Y.
        SourceCenter = New Double() {0, SourceCenterX, SourceCenterY}
        DestCenter = New Double() {0, DestCenterX, DestCenterY}

        RotationAngleSummary = 0
        'найдём суммарное изменение угла между точками
        For i = LBound(SourcePoints, 1) + 1 To UBound(SourcePoints, 1) Step 2
            SourceBasePoint.X = SourceCenterX : SourceBasePoint.Y = SourceCenterY
            SourceCurrentPoint.X = SourcePoints(i + 0) : SourceCurrentPoint.Y = SourcePoints(i + 1)
            DestBasePoint.X = DestCenterX : DestBasePoint.Y = DestCenterY
            DestCurrentPoint.X = DestPoints(i + 0) : DestCurrentPoint.Y = DestPoints(i + 1)
            ' A point that coincides with a centre makes the angle function throw. It then adds
            ' zero but still counts in the divisor below.
            Try : PointAngleChange = AngleBetweenTwoPointsInDegrees(DestBasePoint, DestCurrentPoint) - AngleBetweenTwoPointsInDegrees(SourceBasePoint, SourceCurrentPoint)
                ' Each change is brought into (-180, 180], so a turn past 0 degrees is not 360 off.
                If PointAngleChange > 180 Then PointAngleChange -= 360
                If PointAngleChange <= -180 Then PointAngleChange += 360
                RotationAngleSummary += PointAngleChange
            Catch nfex As Exception : RotationAngleSummary += 0 : End Try
        Next i
        RotationAngle = RotationAngleSummary / PointCount
        'средний угол поворота

        Multiplyer = 0
        For i = LBound(SourcePoints, 1) + 1 To UBound(SourcePoints, 1) Step 2
            ' Each term is the ratio of a point's distance from the destination centre to its
            ' distance from the source centre; 2 before and 5 after gives 2.5.
            ' Dividing Doubles by zero does not throw, so a point on the source centre throws here.
            Try : SourceDistance = Distance2D(SourceCenterX, SourceCenterY, SourcePoints(i + 0), SourcePoints(i + 1))
                If SourceDistance = 0 Then Throw New DivideByZeroException()
                Multiplyer += Distance2D(DestCenterX, DestCenterY, DestPoints(i + 0), DestPoints(i + 1)) / SourceDistance
            Catch dbze As Exception : Multiplyer += 1 : End Try
        Next i

        ' The scale is the arithmetic mean of these ratios.
        Multiplyer /= PointCount


    End Sub
End Module
