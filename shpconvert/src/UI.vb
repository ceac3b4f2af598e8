' Shows a status message in the conversion form's title bar; BannerRestore puts the fixed title
' back.
Option Explicit On
Option Strict On

Module UI

    Const constAppTitle As String      = "Копировать SHP-файл"

    Public Sub BannerSay(ByVal Message As String)
        With shp_convert.frmConvert
            .Text = Message
            ' Refresh repaints immediately, so the message appears even before control returns to
            ' the message loop.
            .Refresh()
        End With
    End Sub

    Public Sub BannerRestore()
        With shp_convert.frmConvert
            .Text = constAppTitle
            .Refresh()
        End With
    End Sub

End Module
