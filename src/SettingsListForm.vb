Imports System.Windows.Forms

Public Class SettingsListForm

    ''' <summary>
    ''' Fill this before the form loads; items are copied into the list only on Load, so later
    ''' additions are not shown.
    ''' </summary>
    Public m_SelectionColl As New Collection
    '*************************************************************
    '* SEE DEVELOPER'S GUIDE, EVENT E, PROCEDURE 1
    '* handles load
    '* on load procedure, adds all the strings in the collection
    '* to the check box list
    '************************************************************
    Private Sub SettingsListForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strValue As String

        ' Each item must convert to String, or loading throws.
        For Each strValue In m_SelectionColl
            SettingsListBox.Items.Add(strValue)
        Next

    End Sub
    '*************************************************************
    '* SEE DEVELOPER'S GUIDE, EVENT F, PROCEDURE 1
    '* handles click
    '* return's the dialog result and the close command
    '************************************************************
    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        ' SelectedIndex is -1 when nothing is chosen, so OK without a choice returns Cancel and
        ' callers can rely on OK meaning a selection exists.
        If (SettingsListBox.SelectedIndex <> -1) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
        Me.Close()

    End Sub
    '*************************************************************
    '* SEE DEVELOPER'S GUIDE, EVENT G, PROCEDURE 1
    '* handles click
    '* return's the dialog result and the close command
    '************************************************************
    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub
End Class
