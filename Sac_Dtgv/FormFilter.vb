Public Class FormFilter
    Private Sub Filter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TextBox1.Focus()
        Me.TextBox1.Select()

    End Sub

    ''' <summary>
    ''' KeyPreview lets these keys reach the form while TextBox1 has focus. Enter keeps the typed
    ''' text; Escape cancels with an empty one. Closing (not disposing) ends a ShowDialog the same way
    ''' on Mono, whose owner form is enabled again only on FormClosed; that handler disposes.
    ''' </summary>
    Private Sub Filter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                SearchText = TextBox1.Text
                Me.Close()
            Case Keys.Escape
                SearchText = ""
                Me.Close()
        End Select
    End Sub

    Private Sub Filter_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub
End Class
