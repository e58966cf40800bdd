' A form for creating or amending a site record (code, name, operator, borehole count), with menu
' entries for fob registration, download, users, site deletion, restart and exit. Picking New or
' Change sets NeworAmend and swaps which inputs are visible. With Change, the combo is filled by
' buildSiteList, a selection stores strSiteCode, and Read loads the shared site variables through
' readSite. Save checks fieldsOK, copies the inputs into the shared variables, calls saveSite with
' the mode and then shows frmSetup2. Fob registration sends "S" plus a carriage return and counts
' serial data events to reveal two messages in turn.
Imports System.IO.Ports
Imports System.Text.RegularExpressions

Public Class FormSet1
    ''' <summary>
    ''' Holds "N" for a new site or "A" for an amendment, and is passed to saveSite; it has no value
    ''' until a radio button is picked.
    ''' </summary>
    Private NeworAmend As Char
    ''' <summary>
    ''' Set only by a successful Read, so switching to New asks before discarding loaded data; a new
    ''' combo selection clears it.
    ''' </summary>
    Private blnSiteRead As Boolean = False

    Private Sub FormSet1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ControlBox = False
        Me.MinimizeBox = False
        mnuAdmin.Enabled = False
        frmSetup1.Show()
        txtBoreholes.Enabled = False
        txtSiteName.Enabled = False
        btnSetSave.Enabled = False
        txtFobMess.Visible = False
        txtFobMess2.Visible = False
        btnOK.Visible = False
    End Sub

    Private Sub btnSetSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetSave.Click
        If fieldsOK() Then
            If radNew.Checked Then
                ' When amending, strSiteCode already came from the combo selection, so the hidden
                ' code box is ignored.
                strSiteCode = txtSiteCode.Text
            End If
            strSiteName = txtSiteName.Text
            strOperator = txtOp.Text
            ' fieldsOK has already confirmed the text is numeric and non-zero.
            intBoreholes = CShort(txtBoreholes.Text)
            saveSite(NeworAmend)
            frmSetup2.Show()
        Else
            myBeep()
            MessageBox.Show(resMgr.GetString("Flds"))
        End If
    End Sub

    Private Function fieldsOK() As Boolean
        Dim blnTemp As Boolean = True
        ' Tested once so that OrElse below calls CShort only on numeric text.
        Dim blnCount As Boolean = IsNumeric(txtBoreholes.Text)

        If radNew.Checked Then
            ' The code must start with a letter, digit, hyphen, underscore or whitespace, and may
            ' contain dots after that. For example, "A1.2" passes but ".A1" fails.
            If txtSiteCode.Text = "" Or Not Regex.Match(txtSiteCode.Text, "^[a-zA-Z\-_\s0-9]+[a-zA-Z\-_\s0-9.]*$").Success Or
            txtSiteName.Text = "" Or (Not blnCount OrElse CShort(txtBoreholes.Text) = 0) Then
                blnTemp = False
            End If
        ElseIf radChange.Checked Then
            If txtSiteName.Text = "" Or (Not blnCount OrElse CShort(txtBoreholes.Text) = 0) Then
                blnTemp = False
            End If
        Else
            ' Neither mode is chosen, so nothing can be saved.
            blnTemp = False
        End If

        Return blnTemp
    End Function

    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click
        btnRead.Enabled = False
        ' On success readSite fills strSiteName, intBoreholes and strOperator. Save is enabled
        ' only then, while the edit boxes open either way.
        If readSite(strSiteCode) Then
            blnSiteRead = True
            txtSiteName.Text = strSiteName
            txtBoreholes.Text = intBoreholes.ToString
            txtOp.Text = strOperator
            btnSetSave.Enabled = True
        End If
        txtSiteName.Enabled = True
        txtBoreholes.Enabled = True
    End Sub

    Private Sub mnuRegFob_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRegFob.Click
        If Not commsOpened Then
            openComms()
        End If
        commSend("S" & Chr(13))
        AddHandler sPort.DataReceived, AddressOf commHandler
        EnableWait()
    End Sub

    Private Sub commHandler(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)
        ' DataReceived fires off the UI thread, so the update is marshalled through a control's
        ' Invoke.
        Label4.Invoke(New EventHandler(AddressOf FobMessUpdate))
    End Sub

    Private Sub FobMessUpdate(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The first data event shows the first message. A later one shows the second, pauses, and
        ' then offers OK.
        If txtFobMess.Visible Then
            txtFobMess2.Visible = True
            txtFobMess2.Refresh()
            wait(5)
            btnOK.Visible = True
        Else
            txtFobMess.Visible = True
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Hiding both messages makes the next registration start again from the first one.
        txtFobMess.Visible = False
        txtFobMess2.Visible = False
        btnOK.Visible = False
        DisableWait()
        closeComms()
    End Sub

    Private Sub MenuDLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDLoad.Click
        setupDumpForm()
    End Sub

    Private Sub cmbSite_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSite.SelectedIndexChanged
        ' Any new selection invalidates an earlier read and disables Save until Read succeeds
        ' again.
        strSiteCode = cmbSite.SelectedValue.ToString

        btnRead.Enabled = True
        blnSiteRead = False

        btnSetSave.Enabled = False
    End Sub

    Private Sub radNew_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radNew.CheckedChanged, radChange.CheckedChanged
        If radNew.Checked Then
            ' AndAlso binds tighter than OrElse, so this means (loaded and user confirms) or
            ' nothing loaded; the dialog defaults to No.
            If blnSiteRead AndAlso MessageBox.Show(resMgr.GetString("Newsite"), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes _
            OrElse Not blnSiteRead Then
                blnSiteRead = False
                radNew.Visible = False
                radChange.Visible = False
                txtSiteName.Text = ""
                NeworAmend = "N"c
                txtBoreholes.Text = "0"
                txtOp.Text = ""

                labNewSite.Visible = True
                txtSiteCode.Visible = True
                txtSiteCode.Focus()
                labChangeSite.Visible = False
                cmbSite.Visible = False

                txtSiteName.Enabled = True
                txtBoreholes.Enabled = True
                btnSetSave.Enabled = True
                btnRead.Visible = False
            Else
                ' Unchecking raises this handler again with neither radio checked, which restores
                ' radNew's visibility below.
                radNew.Checked = False
            End If
        Else
            If radChange.Checked Then
                If buildSiteList(cmbSite) Then
                    radNew.Checked = False
                    radChange.Visible = False

                    ' The first listed site becomes the current code until the user picks another.
                    strSiteCode = cmbSite.SelectedValue.ToString

                    NeworAmend = "A"c

                    labNewSite.Visible = False
                    txtSiteCode.Visible = False

                    btnRead.Visible = True
                    labChangeSite.Visible = True
                    cmbSite.Visible = True

                    Exit Sub
                End If
            End If

            ' Reached when Change is cleared or the site list could not be built, so New is
            ' offered again.
            radNew.Visible = True
        End If
    End Sub

    Private Sub mnuDeleteSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteSite.Click
        ' An empty name means no site has been read or entered.
        If strSiteName = "" Then
            MessageBox.Show(resMgr.GetString("Nosite"))
        ElseIf MessageBox.Show(resMgr.GetString("Delsure1") & strSiteName & resMgr.GetString("Delsure2"), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            deleteSite()

            txtBoreholes.Text = ""
            txtOp.Text = ""
            txtSiteCode.Text = ""
            txtSiteName.Text = ""

            ' Rebuild the list after deletion; if sites remain, the first becomes current.
            If buildSiteList(cmbSite) Then
                strSiteCode = cmbSite.SelectedValue.ToString

                btnRead.Enabled = True

            Else
                ' Otherwise return to the starting state, offering only New.
                cmbSite.Visible = False
                btnRead.Visible = False

                txtBoreholes.Text = "0"
                txtOp.Text = ""
                txtSiteName.Text = ""

                radNew.Visible = True
                radChange.Visible = False
                radChange.Checked = False

                labNewSite.Visible = False
                labChangeSite.Visible = False
            End If
        End If
    End Sub

    Private Sub MenuUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUser.Click
        setupUserForm()
    End Sub

    Private Sub mnuRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRestart.Click
        startAgain()
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        shutDown()
    End Sub

    Private Sub txtSiteName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSiteName.TextChanged
        Dim strTemp As String = ""

        ' Keeps the first 35 characters, so 40 typed characters become 35. Assigning Text raises
        ' this event again, but the length is then 35, so it stops.
        If txtSiteName.Text.Length > 35 Then
            For count As Integer = 0 To 34
                strTemp = strTemp & txtSiteName.Text(count)
            Next
            txtSiteName.Text = strTemp
        End If
    End Sub
End Class
