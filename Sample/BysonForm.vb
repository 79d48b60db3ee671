' Left-clicking the canvas opens DlgText, and the text typed there becomes a Text placed at the
' click point with the font size and color currently selected. Notes collect in _document, and
' every paint of the canvas draws them. Open and Save move the whole document through _storage.
' The shared _filename makes the save dialog suggest the name last opened or saved. Load must fill
' both combo boxes first, because each new note takes their selected items.
Imports System.IO

Public Class BysonForm
    Private Const FILE_FILTER As String = "my file(*.dat)|*.dat|all(*.*)|*.*"
    ''' <summary>
    ''' Only the name part of this is used, as the default in the save dialog; Open and Save replace
    ''' it.
    ''' </summary>
    Private _filename As String = "nontitle"
    ''' <summary>
    ''' Open replaces this whole object, so code must always reach the notes through the field and
    ''' never keep a reference to the old list.
    ''' </summary>
    Private _document As New Document
    Private _storage As New MyStorage

    ''' <summary>
    ''' This alias lets the Handles clauses below bind to the canvas events, and they begin firing
    ''' only once Load assigns PictureBoxCanvas to it.
    ''' </summary>
    Private WithEvents clientPanel As PictureBox
    Private Sub BysonForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.clientPanel = PictureBoxCanvas
        PictureBoxCanvas.Cursor = Cursors.Hand

        For Each size As FontSize In {New FontSize("Small", 8), _
                                      New FontSize("Normal", 14), _
                                      New FontSize("Large", 20)}
            ComboBoxFont.Items.Add(size)
        Next
        ' Selecting index 0 means SelectedItem is never Nothing when the first click builds a
        ' Text.
        ComboBoxFont.SelectedIndex = 0

        For Each col As FontColor In {New FontColor("Red", Color.Red), _
                                      New FontColor("Green", Color.Green), _
                                      New FontColor("Blue", Color.Blue)}
            ComboBoxColor.Items.Add(col)
        Next
        ComboBoxColor.SelectedIndex = 0
    End Sub

    Private Sub Canvas_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles clientPanel.Paint
        ' Notes are drawn in list order, so a later note paints over an earlier one that overlaps
        ' it.
        For Each v As Text In _document.List
            v.draw(e.Graphics)
        Next
    End Sub

    Private Sub Canvas_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles clientPanel.MouseClick
        ' The button value is treated as flags, so this masks out the left-button bit.
        If (e.Button And MouseButtons.Left) = MouseButtons.Left Then
            Dim dlg As New DlgText
            If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim text As New Text(ComboBoxFont.SelectedItem, ComboBoxColor.SelectedItem)
                text.X = e.X
                text.Y = e.Y
                text.Content = dlg.Value
                _document.List.Add(text)
            End If
            ' A form shown with ShowDialog is only hidden when it closes, so it is disposed here.
            dlg.Dispose()
        End If
        ' The canvas is redrawn even after a cancel or a non-left click, which causes Canvas_Paint
        ' to run again.
        PictureBoxCanvas.Invalidate()
    End Sub

    Private Sub ButtonExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonExit.Click
        Me.Close()
    End Sub

    Private Sub ButtonOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOpen.Click
        Dim dlg As New OpenFileDialog
        dlg.Filter = FILE_FILTER
        dlg.FilterIndex = 1
        dlg.Title = "open me"

        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The name is kept before the IsMyFile check, so a rejected file still becomes the
            ' default for the next save.
            _filename = dlg.FileName
            If _storage.IsMyFile(_filename) Then
                ' The loaded document replaces the current one, and unsaved notes are dropped.
                ' A file cut short keeps the current notes and says so.
                Try
                    _document = _storage.Read(_filename)
                Catch ex As EndOfStreamException
                    MessageBox.Show(ex.Message, "byson", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
                PictureBoxCanvas.Invalidate()
            Else
                MessageBox.Show("It is not my file !", "byson", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    Private Sub ButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSave.Click
        Dim dlg As New SaveFileDialog
        ' For example, "C:\notes\a.dat" becomes "a.dat", because the dialog takes only the bare
        ' name as its default.
        dlg.FileName = Path.GetFileName(_filename)
        dlg.Filter = FILE_FILTER
        dlg.FilterIndex = 1
        dlg.Title = "save me"
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            _filename = dlg.FileName
            ' The chosen name is also kept as the default for later saves.
            _storage.Write(_filename, _document)
        End If
    End Sub
End Class
