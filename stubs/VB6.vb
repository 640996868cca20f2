' Stand-in for the two members of the VB6 compatibility library (Microsoft.VisualBasic.Compatibility)
' that the program calls; that library can't be had here. ShowForm hands on to Windows Forms and
' Format to Microsoft.VisualBasic's Strings.Format.
Namespace Global.Microsoft.VisualBasic.Compatibility
    Public Module VB6
        ' Modal 1 shows the window as a dialog and returns when it closes.
        Public Sub ShowForm(ByVal form As Form, Optional ByVal modal As Integer = 0)
            If modal = 1 Then
                form.ShowDialog()
            Else
                form.Show()
            End If
        End Sub

        Public Function Format(ByVal expression As Object, Optional ByVal style As String = "") As String
            Return Strings.Format(expression, style)
        End Function
    End Module
End Namespace
