''' <summary>
''' TextBox that accepts only keystrokes leaving a number (or a lone "-") in the box. Control
''' characters such as Backspace always pass.
''' </summary>
Public Class Sac_Txt_Number
    Inherits TextBox

    Dim Masudung As String = "100"
    <System.ComponentModel.Description("Masudung")>
    Public Property _Masudung() As String
        Get
            Return Masudung
        End Get
        Set(ByVal value As String)
            Masudung = value
        End Set
    End Property

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not Char.IsControl(e.KeyChar) Then
            ' The text as it will be after the keystroke: the selected run replaced by the key.
            Dim searchText As String = Me.Text.Remove(Me.SelectionStart, Me.SelectionLength).Insert(Me.SelectionStart, e.KeyChar)
            Dim so As Double
            If Not (searchText = "-" OrElse Double.TryParse(searchText, so)) Then
                e.Handled = True
            End If
        End If
        MyBase.OnKeyPress(e)
    End Sub

End Class
