Public Module FormControls
    ''' <summary>
    ''' Throws unless Input is an integer from Min to Max; MinAllowed and MaxAllowed tell whether
    ''' the bounds themselves pass, so (0, 31, False, True) refuses 0 and passes 31.
    ''' </summary>
    Sub ValidInputAsInteger(ByVal Input As String, ByVal Min As Integer, ByVal Max As Integer, ByVal MinAllowed As Boolean, ByVal MaxAllowed As Boolean)
        Dim Value As Integer
        If Not Integer.TryParse(Input, Value) Then Throw New Exception("«" & Input & "» не является целым числом")
        If Value < Min Or (Value = Min And Not MinAllowed) Then Throw New Exception("число " & Value & " слишком мало")
        If Value > Max Or (Value = Max And Not MaxAllowed) Then Throw New Exception("число " & Value & " слишком велико")
    End Sub
End Module
