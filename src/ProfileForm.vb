''' <summary>
''' Lets the user choose, create or delete profiles, each stored as a ".pro" file in the data folder
''' and named after its file. LoadProfileList fills the list from that folder and puts the current
''' profile's name back in the box. Adding and deleting both rebuild the list afterwards. A shared
''' inEvent flag makes the OK, add and delete handlers ignore clicks while one of them is still
''' running. OK loads the typed or selected profile before closing.
''' </summary>
Public Class ProfileForm
    Dim inEvent As Boolean = False

    Private Sub ProfileForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = Color.FromArgb(142, 207, 245)
        Me.Text = GetLangString(g_ProfileStrings, ProfileStrings.TITLE)
        SetToolTips()
        LoadProfileList()
    End Sub

    Private Sub OKPic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKPic.Click
        If inEvent = True Then Exit Sub
        inEvent = True
        ' Len returns a number, and any nonzero length counts as True. With empty text but a
        ' non-empty list, the first item is selected but not loaded, and the form still closes.
        If Len(ProfileList.Text) Then
            g_Profile.Load(g_DataPath & ProfileList.Text & ".pro")
            g_Profile.SaveLast()
        ElseIf ProfileList.Items.Count > 0 Then
            ProfileList.SelectedIndex = 0
        End If
        Me.Close()
        inEvent = False
    End Sub

    Private Sub AddPic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddPic.Click
        Dim n As String, fi As IO.FileInfo, l As Boolean = False

        '// Added to allow program to exit cleanly for too many requests
        If inEvent = True Then Exit Sub
        inEvent = True
        If g_Licence.ISDEMO Then
            MsgBox("DEMO - DEMO - DEMO", MsgBoxStyle.Information, g_Title)
            inEvent = False
            Exit Sub
        End If

        ' A cancelled InputBox returns an empty string. That string still goes through the
        ' character check below before the length test ends the handler quietly.
        n = InputBox(GetLangString(g_ProfileStrings, ProfileStrings.NEWNAME), GetLangString(g_ProfileStrings, ProfileStrings.TITLE))
        If CheckCharacterInput(n, l) = False Then
            MsgBox(GetLangString(g_ProfileStrings, ProfileStrings.PRO_STR_ILLEGAL), MsgBoxStyle.Exclamation, g_Title)
            inEvent = False
            Exit Sub
        End If

        If n.Length = 0 Then
            inEvent = False
            Exit Sub
        End If

        ' The path is built as data folder plus name plus ".pro", so "Bob" becomes g_DataPath &
        ' "Bob.pro". An existing file stops the handler rather than being overwritten.
        fi = New IO.FileInfo(g_DataPath & n & ".pro")
        If fi.Exists = True Then
            MsgBox(GetLangString(g_ProfileStrings, ProfileStrings.PRO_STR_EXISTS), MsgBoxStyle.Exclamation, g_Title)
            inEvent = False
            Exit Sub
        End If

        ' Writes a new profile with default settings, then reloads the list so the new name exists
        ' before it is shown in the box.
        g_Profile.SetDefault(n)
        g_Profile.Save(fi.FullName)
        LoadProfileList()
        ProfileList.Text = n
        inEvent = False
    End Sub

    Private Sub DelPic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DelPic.Click
        Dim f As IO.FileInfo

        If inEvent = True Then Exit Sub
        ' These guards run before inEvent is set, so they can exit without clearing it. They
        ' protect empty text, the program title and the three localized difficulty names from
        ' deletion.
        If Len(ProfileList.Text) = 0 Then Exit Sub
        If ProfileList.Text = g_Title Then Exit Sub
        If ProfileList.Text = GetLangString(g_ProfileStrings, ProfileStrings.EASY) Then Exit Sub
        If ProfileList.Text = GetLangString(g_ProfileStrings, ProfileStrings.MEDIUM) Then Exit Sub
        If ProfileList.Text = GetLangString(g_ProfileStrings, ProfileStrings.HARD) Then Exit Sub

        '// Added to allow program to exit cleanly for too many requests
        inEvent = True

        f = New IO.FileInfo(g_DataPath & ProfileList.Text & ".pro")
        ' A typed name with no matching file is skipped rather than deleted.
        If f.Exists = True Then f.Delete()
        LoadProfileList()
        inEvent = False
    End Sub


    Private Sub StopPic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StopPic.Click
        Me.Close()
    End Sub

    Private Sub ProfileForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub LoadProfileList()
        Dim i As Long, n As String, di As New IO.DirectoryInfo(g_DataPath), fi() As IO.FileInfo

        ProfileList.Items.Clear()
        fi = di.GetFiles
        For i = 0 To fi.Length - 1
            n = fi(i).Name
            ' The test is case-sensitive, so a file ending in ".PRO" is not listed. Cutting four
            ' characters removes ".pro", so "Hard.pro" becomes "Hard".
            If n.EndsWith(".pro") Then
                n = n.Substring(0, n.Length - 4)
                ProfileList.Items.Add(n)
            End If
        Next
        ' Any error while restoring the current name is ignored, leaving the filled list usable.
        Try
            ProfileList.Text = g_Profile.m_Name
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SetToolTips()
        ToolTip1.SetToolTip(AddPic, GetLangString(g_ProfileStrings, ProfileStrings.NEWNAME))
        ToolTip1.SetToolTip(DelPic, GetLangString(g_ProfileStrings, ProfileStrings.PRO_STR_DEL))
        ToolTip1.SetToolTip(StopPic, GetLangString(g_ProfileStrings, ProfileStrings.PRO_STR_CANCEL))
        ToolTip1.SetToolTip(OKPic, GetLangString(g_ProfileStrings, ProfileStrings.PRO_STR_OK))
    End Sub
End Class
