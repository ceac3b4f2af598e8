Public Module FileDialogs
    ''' <summary>
    ''' Shows an open-file dialog that accepts only an existing file and returns its full path.
    ''' Cancelling throws.
    ''' </summary>
    Function GetExistingFileName(ByVal Title As String, ByVal Filter As String, ByVal DefaultFileName As String) As String
        Using Dialog As New System.Windows.Forms.OpenFileDialog
            Dialog.Title = Title
            Dialog.Filter = Filter
            Dialog.FileName = DefaultFileName
            Dialog.CheckFileExists = True
            If Dialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Throw New Exception("Файл не выбран")
            Return Dialog.FileName
        End Using
    End Function
    ''' <summary>
    ''' The full path less its extension: "/data/roads.shp" gives "/data/roads".
    ''' </summary>
    Function GetFileNameWithoutExtension(ByVal FileName As String) As String
        Return System.IO.Path.ChangeExtension(FileName, Nothing)
    End Function
End Module
