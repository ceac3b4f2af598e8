''' <summary>
''' Shows modal message boxes of three severities (critical error, warning, information), each with
''' a Russian default title and default text used when the matching argument is an empty string or
''' Nothing, since VB string equality treats Nothing as empty. SystemModal keeps each box above
''' other windows until it is dismissed.
''' </summary>
Public Module Messages
    Sub ErrorMessage(ByVal Message As String, ByVal Title As String)
        If Title = String.Empty Then Title = "Ошибка"
        If Message = String.Empty Then Message = "Недокументированная ошибка. Свяжитесь с разработчиком."
        MsgBox(Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, Title)
    End Sub
    ''' <summary>
    ''' Defaults are filled in either way, but the box appears only when the caller passes FirstTime
    ''' as True, so the caller decides whether the error was already reported.
    ''' </summary>
    Sub ErrorMessageOnce(ByVal Message As String, ByVal Title As String, ByVal FirstTime As Boolean)
        If Title = String.Empty Then Title = "Ошибка"
        If Message = String.Empty Then Message = "Недокументированная ошибка. Свяжитесь с разработчиком."
        If FirstTime Then
            MsgBox(Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, Title)
        End If
    End Sub
    Sub WarningMessage(ByVal Message As String, ByVal Title As String)
        If Title = String.Empty Then Title = "Предупреждение"
        If Message = String.Empty Then Message = "Недокументированное предупреждение. Свяжитесь с разработчиком."
        MsgBox(Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, Title)
    End Sub
    Sub InfoMessage(ByVal Message As String, ByVal Title As String)
        If Title = String.Empty Then Title = "Сообщение"
        If Message = String.Empty Then Message = "Недокументированное сообщение. Свяжитесь с разработчиком."
        MsgBox(Message, MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, Title)
    End Sub
End Module
