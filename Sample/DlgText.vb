''' <summary>
''' A modal dialog for entering a note. OK copies TextBoxMemo into Value and closes with an OK
''' result. Cancel closes without touching Value, so a fresh dialog's Value stays empty.
''' </summary>
Public Class DlgText

    Private _value As String = ""
    Public ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        _value = TextBoxMemo.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
