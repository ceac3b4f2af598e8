''' <summary>
''' Answers the modal windows that a step opens, from a timer on the step's own thread, so that no
''' box is left open: a file dialog gets FileName and Open once (or Cancel when FileName is
''' Nothing), any other window is closed. Gives back each window as "title: text".
''' </summary>
Friend Module Boxes
    Function Answer(ByVal StepToRun As Action, Optional ByVal FileName As String = Nothing) As List(Of String)
        Dim Shown As New List(Of String)
        Using Closer As New Timer With {.Interval = 100}
            AddHandler Closer.Tick,
                Sub()
                    For Each Box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList()
                        Dim Text = Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(Box)
                        Shown.Add(Box.Text & ": " & CStr(Text))
                        Dim NameBox = Box.Controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                        If NameBox IsNot Nothing And FileName IsNot Nothing Then
                            ' Mono's dialog first checks the folder it stands in, which may be gone.
                            NameBox.Text = Path.GetDirectoryName(FileName)
                            CType(Box.AcceptButton, Button).PerformClick()
                            NameBox.Text = FileName
                            FileName = Nothing
                            Box.BeginInvoke(New Action(AddressOf CType(Box.AcceptButton, Button).PerformClick))
                        Else
                            Box.Close()
                        End If
                    Next
                End Sub
            Closer.Start()
            StepToRun()
        End Using
        Return Shown
    End Function
End Module
