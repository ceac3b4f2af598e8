Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.shp_convert.frmConvert
        End Sub
    End Class
End Namespace
