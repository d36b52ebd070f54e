''' <summary>
''' The form's folder picker: shows a Windows Forms folder dialog under Title and keeps the chosen
''' folder in Path.
''' </summary>
Public Class FolderSelectDialog

    Public Property Title As String
    Public Property Path As String

    Public Function ShowDialog() As DialogResult
        Using dialog As New FolderBrowserDialog With {.Description = Title}
            Dim result As DialogResult = dialog.ShowDialog()
            If result = DialogResult.OK Then
                Path = dialog.SelectedPath
            End If
            Return result
        End Using
    End Function

End Class
