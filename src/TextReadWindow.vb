''' <summary>
''' The map editor's text dialog, for a name, a message or an action's lines. OK returns
''' DialogResult.OK; Cancel and the Esc key return DialogResult.Cancel. The editor may show the
''' same window twice, so the last answer starts selected and typing replaces it.
''' </summary>
Public Class TextReadWindow
    Private Sub TextReadWindow_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        TextBox1.Focus()
        TextBox1.SelectAll()
    End Sub
End Class
