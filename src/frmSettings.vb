' A settings dialog that keeps its values under the Search-n-Mark key in the current user's
' SOFTWARE registry hive. Load fills the controls from that key and records the main form's
' current opacity. Save checks any password change and writes the values back, while Cancel puts
' the recorded opacity back. Links in the topic bar switch among four panels stacked in one spot.
' The dialog can also run a bookmark import for the chosen browser and preview opacity on the main
' form as the slider moves.
Imports Microsoft.Win32
Public Class frmSettings
    ''' <summary>
    ''' Main form opacity as a percent, taken at load so Cancel can undo slider previews.
    ''' </summary>
    Private nOpacity As Integer = 100
    Private sOriginalPassword As String = ""

    Private Sub frmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pnlImportExport.Visible = True
        ' All four panels share the import panel's location, so only the one made visible shows.
        pnlShow160.Location = pnlImportExport.Location
        pnlShow160.Visible = False
        pnlSocialMarkers.Location = pnlImportExport.Location
        pnlSocialMarkers.Visible = False
        pnlAppearance.Location = pnlImportExport.Location
        pnlAppearance.Visible = False
        'Load Settings
        Dim temp As String
        Dim oReg As RegistryKey
        Dim oRegKey As RegistryKey
        oReg = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
        ' CreateSubKey opens the key if it exists and creates it otherwise, so a first run still
        ' gets a usable key.
        oRegKey = oReg.CreateSubKey("Search-n-Mark")

        ' The stored password is never put in a textbox; it is only compared with what the user
        ' types in when saving.
        temp = oRegKey.GetValue("s160Pass")
        If Not String.IsNullOrEmpty(temp) Then
            sOriginalPassword = temp
        End If
        temp = oRegKey.GetValue("smPass")
        If Not String.IsNullOrEmpty(temp) Then
            txtPassword.Text = temp
        End If
        temp = oRegKey.GetValue("smEmail")
        If Not String.IsNullOrEmpty(temp) Then
            txtEmail.Text = temp
        End If
        temp = oRegKey.GetValue("smUser")
        If Not String.IsNullOrEmpty(temp) Then
            txtUsername.Text = temp
        End If
        temp = oRegKey.GetValue("s160Chk")
        If Not String.IsNullOrEmpty(temp) Then
            chkPassword.Checked = ("True" = temp)
            ' Keeps the new-password box usable only while the password option is checked, the
            ' same rule the CheckedChanged handler applies.
            tbxNewPass160.Enabled = chkPassword.Checked
        End If

        ' Converts the fraction to a percent, e.g. 0.85 becomes 85.
        nOpacity = CInt(frmMain.Opacity * 100)
        ' A missing value defaults to 100; setting Value in code does not raise Scroll, so loading
        ' does not change the main form's opacity.
        Dim intSavedOpacity As Integer = CInt(oRegKey.GetValue("Opacity", 100))
        OpacityTrackBar.Value = intSavedOpacity
        oRegKey.Close()
        oReg.Close()
    End Sub

    Private Sub C1Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Button1.Click
        'Save Settings
        Dim oReg As RegistryKey
        Dim oRegKey As RegistryKey
        oReg = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
        oRegKey = oReg.CreateSubKey("Search-n-Mark")
        ' Closing the parent key leaves the separately opened subkey handle usable for the writes
        ' below.
        oReg.Close()

        ' The flag is stored as the string "True", which compares equal to the Boolean True here.
        Dim original As Boolean = oRegKey.GetValue("s160Chk") = True

        Dim bSkip160 As Boolean = False

        ' The password step is skipped only when no new password was typed and the checkbox still
        ' matches the saved state; e.g. unchecking a checked box with the new box empty still runs
        ' the disable branch.
        If String.IsNullOrEmpty(tbxNewPass160.Text) Then
            If original = chkPassword.Checked Then
                bSkip160 = True
            Else
                bSkip160 = False
            End If
        End If

        If Not bSkip160 Then
            If chkPassword.Checked Then
                ' The current password is demanded only when one is already stored.
                If String.IsNullOrEmpty(txtPassShow160.Text) And Not String.IsNullOrEmpty(sOriginalPassword) Then
                    MessageBox.Show(Me, "Please enter your current password.", "Error", MessageBoxButtons.OK)
                    Return
                End If
                If String.IsNullOrEmpty(tbxNewPass160.Text) Then
                    MessageBox.Show(Me, "Please enter a new password.", "Error", MessageBoxButtons.OK)
                    Return
                End If
                ' With no stored password, sOriginalPassword is empty, so an empty
                ' current-password box passes this check.
                If Not sOriginalPassword = txtPassShow160.Text Then
                    MessageBox.Show(Me, "Invalid Password", "Error", MessageBoxButtons.OK)
                    Return
                End If
                oRegKey.SetValue("s160Pass", tbxNewPass160.Text)
                oRegKey.SetValue("s160Chk", "True")
            Else
                ' Turning protection off also requires the current password, and afterwards the
                ' stored password is cleared.
                If Not sOriginalPassword = txtPassShow160.Text Then
                    MessageBox.Show(Me, "Invalid Password", "Error", MessageBoxButtons.OK)
                    Return
                End If
                oRegKey.SetValue("s160Chk", "False")
                oRegKey.SetValue("s160Pass", "")
            End If
        End If

        oRegKey.SetValue("smUser", txtUsername.Text)
        oRegKey.SetValue("smPass", txtPassword.Text)
        oRegKey.SetValue("smEmail", txtEmail.Text)

        ' Only the slider value is saved here; the live opacity on the main form was already set
        ' while scrolling.
        oRegKey.SetValue("Opacity", OpacityTrackBar.Value)
        oRegKey.Close()

        Me.Close()
    End Sub

    Private Sub C1TopicBar1_LinkClick(ByVal sender As Object, ByVal e As C1.Win.C1Command.C1TopicBarClickEventArgs) Handles C1TopicBar1.LinkClick
        ' Only links on the first topic bar page are handled; link text that matches no case
        ' leaves the panels as they are.
        If e.Page.Index = 0 Then
            If e.Link.Text = "Import" Then
                pnlShow160.Visible = False
                pnlSocialMarkers.Visible = False
                pnlAppearance.Visible = False
                pnlImportExport.Visible = True
            ElseIf e.Link.Text = "CloudMarkers" Then
                pnlImportExport.Visible = False
                pnlShow160.Visible = False
                pnlAppearance.Visible = False
                pnlSocialMarkers.Visible = True
            ElseIf e.Link.Text = "Password" Then
                pnlImportExport.Visible = False
                pnlSocialMarkers.Visible = False
                pnlAppearance.Visible = False
                pnlShow160.Visible = True
            ElseIf e.Link.Text = "Appearance" Then
                pnlImportExport.Visible = False
                pnlSocialMarkers.Visible = False
                pnlShow160.Visible = False
                pnlAppearance.Visible = True
            End If
        End If
    End Sub

    Private Sub C1Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1Button2.Click
        ' Restores the opacity recorded at load, e.g. 85 becomes 0.85, discarding any slider
        ' preview.
        frmMain.Opacity = nOpacity / 100
        Me.Close()
    End Sub

    Private Sub C1BImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C1BImport.Click

        Dim sBrowser As String = ""
        Dim sBrowserVersion As String = ""
        If radInternetExplorer.Checked Then
            sBrowser = radInternetExplorer.Text
        ElseIf radFirefox12.Checked Then
            sBrowser = radFirefox12.Text
            ' The version string is passed only to the Firefox importer, which handles both
            ' Firefox choices.
            sBrowserVersion = "2.x"
        ElseIf radFirefox3.Checked Then
            sBrowser = radFirefox3.Text
            sBrowserVersion = "3.x"
        ElseIf radChrome.Checked Then
            sBrowser = radChrome.Text
        ElseIf radOpera.Checked Then
            sBrowser = radOpera.Text
        End If
        Try
            lblImport.Visible = True
            ' If the user cancels, no import runs and the label is hidden again below.
            If MessageBox.Show(Me, "Be sure and close all open browsers before performing this function.", "Import Bookmarks", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                Cursor.Current = Cursors.WaitCursor
                If radInternetExplorer.Checked Then
                    ' Each importer is disposed by Using once its import returns or throws.
                    Using clsIE As New clsImportIE
                        clsIE.BeginImport()
                    End Using
                ElseIf radFirefox12.Checked Or radFirefox3.Checked Then
                    Using clsG As New clsImportFF
                        clsG.BeginImport(sBrowserVersion)
                    End Using
                ElseIf radChrome.Checked Then
                    Using clsC As New clsImportChrome
                        clsC.BeginImport()
                    End Using
                ElseIf radOpera.Checked Then
                    Using clsOpera As New clsImportOpera
                        clsOpera.BeginImport()
                    End Using
                End If

                Cursor.Current = Cursors.Default
                MessageBox.Show("Import complete.", "Search-N-Mark", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ' Any importer exception resets the cursor and shows its message instead of the
            ' completion notice.
            Cursor.Current = Cursors.Default
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Runs on success, cancel and error alike.
        lblImport.Visible = False
    End Sub
    Private Sub chkPassword_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPassword.CheckedChanged
        tbxNewPass160.Enabled = chkPassword.Checked
    End Sub

    Private Sub OpacityTrackBar_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpacityTrackBar.Scroll
        If frmMain.ActiveStage = CalsaVelState.Show1 Then
            ' The preview applies only in the Show1 stage and adds 0.1, so a slider value of 90
            ' gives full opacity 1.0.
            frmMain.Opacity = 0.1 + (OpacityTrackBar.Value / 100)
        End If
    End Sub

End Class
