' Drives a form for entering new borehole set-ups for the current site (strSiteCode) and for
' amending or deleting ones already stored. The NeworAmend flag, 'N' or 'A', decides whether the
' name box or the hole combo is shown, which checks checkFields runs and how SaveHole is called.
' Load fills the combo and counts the holes already set up, and once that count reaches
' intBoreholes the form stays in amend mode until a delete. Saving runs checkFields, then
' SaveHole, then updates the count and the screen. Picking a hole from the combo runs getHole,
' which reads a Borehole and fills the fields.
Imports System.Data.SqlServerCe
Imports System.Text.RegularExpressions
Public Class FormSet2
    Dim strNextHole As String
    Dim strMaxBorehole As String
    ''' <summary>
    ''' Count of holes stored for the site: set from countBoreholes on load, raised after each new
    ''' save and lowered after each delete, then compared with intBoreholes to decide whether new
    ''' holes may still be added.
    ''' </summary>
    Dim intHolesSetUp As Int16
    Dim objBorehole As Borehole
    ''' <summary>
    ''' 'N' while a new hole is typed into txtBorehole, 'A' while an existing hole picked in
    ''' cmbBorehole is amended.
    ''' </summary>
    Dim NeworAmend As Char
    Dim strLastHole As String
    ''' <summary>
    ''' Set by enterAmendMode; while True, a successful amend keeps the form in amend mode instead
    ''' of going back to new-hole entry. A delete clears it.
    ''' </summary>
    Dim blnAllDone As Boolean = False
    ''' <summary>
    ''' 'M' for Metric or 'E' for English, kept in step with dudUnits and passed to SaveHole.
    ''' </summary>
    Dim chUnits As Char
    ''' <summary>
    ''' Stops cmbType_SelectedIndexChanged from writing strProbeType while the type list is being
    ''' bound during load.
    ''' </summary>
    Dim blnLoading As Boolean = True
    ''' <summary>
    ''' Number of the hole last loaded by getHole; mnuShow uses it to choose the hole to display.
    ''' </summary>
    Dim strborehole As String
    ''' <summary>
    ''' Set by checkFields for btnSave_Click to show when a check fails.
    ''' </summary>
    Dim strErrMess As String
    Private Sub FormSet2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim bhType As New ArrayList

        Me.ControlBox = False
        Me.MinimizeBox = False
        Me.mnuAdmin.Enabled = False
        mnuShow.Enabled = False
        NeworAmend = "N"
        Try
            ' A failure here is shown but does not stop loading; if the combo fill throws, the
            ' count is never read, so intHolesSetUp stays 0 and Amend stays disabled.
            popBoreholeCombo(Me.cmbBorehole)
            intHolesSetUp = countBoreholes(strSiteCode)
            If intHolesSetUp > 0 Then
                Me.btnAmend.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        blnLoading = True

        ' Each entry pairs the stored one-letter code (elCode) with its shown text (elDesc);
        ' getHole matches a hole's stored Type against these codes.
        bhType.Add(New Controls.ComboEntry("V", "Vertical"))
        bhType.Add(New Controls.ComboEntry("I", "Inclined"))
        bhType.Add(New Controls.ComboEntry("H", "Horizontal"))
        Me.cmbType.DataSource = bhType
        cmbType.DisplayMember = "elDesc"
        cmbType.ValueMember = "elCode"
        cmbType.SelectedIndex = 0
        ' Read directly because blnLoading is still True, so the change handler did not set it.
        strProbeType = cmbType.SelectedValue
        blnLoading = False

        ' Example: with intBoreholes 3 and 3 holes already stored, no new hole may be added and
        ' the form opens in amend mode.
        If intHolesSetUp >= intBoreholes Then
            NeworAmend = "A"
            myBeep()
            MessageBox.Show(resMgr.GetString("Holesdone"))
            enterAmendMode()

        End If
        clearScreen()
    End Sub
    ''' <summary>
    ''' Leaves the message of the last failing check in strErrMess. Both modes need an A0 direction,
    ''' an interval, and start and end depths of digits with at most one '.' or ',' before the last
    ''' digit, so '12', '1.5' and ',5' pass but '1.' and '-2' fail.
    ''' </summary>
    Private Function checkFields() As Boolean
        checkFields = True
        If NeworAmend = "N" Then
            If txtA0Dir.Text = "" Then
                checkFields = False
                strErrMess = resMgr.GetString("Flds")
            ElseIf txtBorehole.Text = "" Then
                checkFields = False
                strErrMess = resMgr.GetString("Flds")
            ElseIf Regex.Match(txtBorehole.Text, "^[a-zA-Z\-_\s0-9]+[a-zA-Z\-_\s0-9.]*$").Success = False Then
                checkFields = False
                strErrMess = resMgr.GetString("Flds")
            ElseIf dudInt.Text = "" Then
                checkFields = False
                strErrMess = resMgr.GetString("Flds")
            ElseIf Regex.Match(txtStart.Text, "^[0-9]*[.,]?[0-9]+$").Success = False Then
                checkFields = False
                strErrMess = resMgr.GetString("Flds")
            ElseIf Regex.Match(txtEnd.Text, "^[0-9]*[.,]?[0-9]+$").Success = False Then
                checkFields = False
                strErrMess = resMgr.GetString("Flds")
            End If
        Else
            If txtA0Dir.Text = "" Then
                checkFields = False
                strErrMess = resMgr.GetString("Flds")
            ElseIf Me.cmbBorehole.SelectedValue.ToString = "" Then
                checkFields = False
                strErrMess = resMgr.GetString("Flds")
            ElseIf dudInt.Text = "" Then
                checkFields = False
                strErrMess = resMgr.GetString("Flds")
            ElseIf Regex.Match(txtStart.Text, "^[0-9]*[.,]?[0-9]+$").Success = False Then
                checkFields = False
                strErrMess = resMgr.GetString("Flds")
            ElseIf Regex.Match(txtEnd.Text, "^[0-9]*[.,]?[0-9]+$").Success = False Then
                checkFields = False
                strErrMess = resMgr.GetString("Flds")
            End If
        End If
        ' The duplicate check runs even after a field check has failed, and its message then
        ' replaces the field message. Quotes in the hole number and site code are doubled so they
        ' stay inside the SQL literals.
        If NeworAmend = "N" Then
            Dim dr As SqlCeDataReader
            Dim intCount As Int16
            Dim strSQL As String
            strSQL = "select count(*) from borehole where Boreholeno = '" & Replace(txtBorehole.Text, "'", "''") _
                & "' and SiteCode='" & Replace(strSiteCode, "'", "''") & "'"
            dr = readData(strSQL)
            dr.Read()
            ' count(*) returns a single row, so one Read gives the count.
            intCount = dr(0)
            dr.Close()
            If intCount > 0 Then
                strErrMess = "Borehole already exists"
                checkFields = False
            End If
        End If
        Return checkFields
    End Function
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim strHoleNo As String
        ' A new hole takes its number from the text box, an amended one from the combo's value.
        If NeworAmend = "N" Then
            strHoleNo = txtBorehole.Text
        Else
            strHoleNo = cmbBorehole.SelectedValue.ToString
        End If
        Try
            If checkFields() Then
                If SaveHole(strHoleNo, txtStart.Text, txtEnd.Text, dudInt.Text _
                    , txtA0Dir.Text, chUnits, strProbeType, Me.NeworAmend) Then
                    If NeworAmend = "N" Then
                        intHolesSetUp += 1
                        popBoreholeCombo(Me.cmbBorehole)
                        ' Reads as Not (intHolesSetUp >= intBoreholes): while holes remain, the
                        ' form stays ready for another new hole, and on reaching the limit it
                        ' locks into amend mode.
                        If intHolesSetUp >= intBoreholes = False Then
                            clearScreen()
                            btnAmend.Enabled = True
                        Else
                            MessageBox.Show("All holes are now set up.")
                            enterAmendMode()
                        End If
                    Else
                        ' After an amend while holes are still outstanding, the form returns to
                        ' new-hole entry; once all are done it stays in amend mode.
                        If blnAllDone = False Then
                            cmbBorehole.Visible = False
                            txtBorehole.Visible = True
                            NeworAmend = "N"
                            btnAmend.Enabled = True
                            btnDelete.Visible = False
                        End If
                    End If
                    clearScreen()
                Else
                    MessageBox.Show("Error on save")
                End If
            Else
                myBeep()

                MessageBox.Show(strErrMess)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the hole selected in cmbBorehole and copies its fields to the screen; a hole that
    ''' cannot be read sends the form back to new-hole entry.
    ''' </summary>
    Private Sub getHole()
        Dim ctr As Int16

        objBorehole = New Borehole(strSiteCode, cmbBorehole.SelectedValue.ToString)
        If objBorehole.read = True Then
            With objBorehole
                txtStart.Text = .StartDepth
                txtEnd.Text = .EndDepth
                txtA0Dir.Text = .A0Dir
                ' Each index change also fires cmbType_SelectedIndexChanged, which sets
                ' strProbeType, so if no code matches, Horizontal stays selected and strProbeType
                ' ends as 'H'.
                For ctr = 0 To 2
                    cmbType.SelectedIndex = ctr
                    If cmbType.SelectedValue = .Type Then
                        strProbeType = .Type
                        Exit For
                    End If
                Next
                ' Any units value other than 'M' is shown as English.
                If .units = "M" Then
                    Me.dudUnits.SelectedIndex = 0
                    dudUnits.Text = "Metric"
                    chUnits = "M"
                Else
                    dudUnits.SelectedIndex = 1
                    dudUnits.Text = "English"
                    chUnits = "E"
                End If
                ' Set after the units, as a change of units resets the interval list.
                dudInt.Text = .Interval
                strborehole = .BoreholeNo
                mnuShow.Enabled = True
            End With
            NeworAmend = "A"
        Else
            myBeep()
            MessageBox.Show(resMgr.GetString("Bhnotdone"))
            txtStart.Text = ""
            txtEnd.Text = ""
            dudInt.Text = "1.0"
            txtA0Dir.Text = ""
            NeworAmend = "N"
            txtBorehole.Visible = True
            cmbBorehole.Visible = False
            btnAmend.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Restores the new-hole defaults: Metric units, interval choices 1.0 and 0.5 with 0.5
    ''' selected, empty fields, and focus on the name box.
    ''' </summary>
    Private Sub clearScreen()
        txtStart.Text = ""
        txtEnd.Text = ""
        ' Selecting Metric may also fire dudUnits_SelectedItemChanged, but the interval list is
        ' rebuilt just below, so the end state is the same either way.
        dudUnits.SelectedIndex = 0
        dudUnits.Text = "Metric"
        chUnits = "M"
        dudInt.SelectedIndex = -1 ' Mono keeps the old index through Items.Clear, and the next SelectedIndex then throws.
        dudInt.Items.Clear()
        dudInt.Items.Add("1.0")
        dudInt.Items.Add("0.5")
        dudInt.Text = "0.5"
        dudInt.SelectedIndex = 1
        txtA0Dir.Text = ""
        txtBorehole.Text = ""
        txtBorehole.Focus()
    End Sub
    Private Sub btnAmend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAmend.Click
        txtBorehole.Visible = False
        cmbBorehole.Visible = True
        btnAmend.Enabled = False
        ' A hole the combo already shows raises no SelectedIndexChanged, so it is loaded here.
        If cmbBorehole.SelectedIndex > 0 Then cmbBorehole_SelectedIndexChanged(sender, e)
    End Sub
    ''' <summary>
    ''' Puts the combo in place of the name box, disables Amend and shows Delete; blnAllDone stays
    ''' True until a delete clears it.
    ''' </summary>
    Private Sub enterAmendMode()
        Me.btnAmend.Enabled = False
        Me.txtBorehole.Visible = False
        Me.cmbBorehole.Visible = True
        btnDelete.Visible = True
        blnAllDone = True
        ' Index 0 is the empty entry, so no hole is loaded until one is picked.
        cmbBorehole.SelectedIndex = 0
        mnuUser.Enabled = True
    End Sub
    Private Sub mnuUser_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUser.Click
        setupUserForm()
    End Sub
    Private Sub cmbBorehole_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBorehole.SelectedIndexChanged
        ' Acts only while the combo is visible, so refilling it through popBoreholeCombo in
        ' new-hole mode loads no hole.
        If cmbBorehole.Visible = True Then
            getHole()
            btnDelete.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Returns to new-hole entry; clearScreen then replaces the interval set here with 0.5.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtBorehole.Visible = True
        cmbBorehole.Visible = False
        txtStart.Text = ""
        txtEnd.Text = ""
        dudInt.Text = "1.0"
        txtA0Dir.Text = ""
        clearScreen()
        NeworAmend = "N"
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' An empty value is the blank first entry, which only beeps.
        If cmbBorehole.SelectedValue.ToString <> "" Then
            deleteHole(cmbBorehole.SelectedValue.ToString)
            ' Lowering the count and clearing blnAllDone lets new holes be entered again after the
            ' form had been locked in amend mode.
            intHolesSetUp -= 1
            MessageBox.Show(resMgr.GetString("Deleted"))
            popBoreholeCombo(Me.cmbBorehole)

            blnAllDone = False
            cmbBorehole.Visible = False
            txtBorehole.Visible = True
            NeworAmend = "N"
            btnAmend.Enabled = True
            btnDelete.Visible = False
            clearScreen()
        Else
            myBeep()
        End If
    End Sub
    Private Sub MenuItem3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        startAgain()
    End Sub

    ''' <summary>
    ''' Rebuilds the interval choices for the chosen units: Metric offers 1.0 and 0.5 and defaults
    ''' to 0.5, while English offers only 2.0.
    ''' </summary>
    Private Sub dudUnits_SelectedItemChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dudUnits.SelectedItemChanged
        dudInt.SelectedIndex = -1 ' Mono keeps the old index through Items.Clear, and the next SelectedIndex then throws.
        dudInt.Items.Clear()
        If dudUnits.Text = "Metric" Then
            chUnits = "M"
            dudInt.Items.Add("1.0")
            dudInt.Items.Add("0.5")
            dudInt.Text = "0.5"
            dudInt.SelectedIndex = 1
        Else
            chUnits = "E"
            dudInt.Items.Add("2.0")
            dudInt.Text = "2.0"
            dudInt.SelectedIndex = 0
        End If
    End Sub

    Private Sub cmbType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbType.SelectedIndexChanged
        If blnLoading = False Then
            strProbeType = cmbType.SelectedValue
        End If
    End Sub
    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        shutDown()
    End Sub
    Private Sub mnuBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBack.Click
        closeForms()
        setupSetupForm()
    End Sub
    Private Sub mnuShow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuShow.Click
        ' strProbeType holds the type of the last hole loaded or the type last picked, and only
        ' vertical holes open the display form.
        If strborehole <> "" Then
            strHoleToShow = strborehole
            If strProbeType = "V" Then
                frmShow = New FormShow
                frmShow.Show()
            Else
                myBeep()
                MessageBox.Show("You can only do this for Vertical Boreholes")
            End If
        Else
            myBeep()
        End If
    End Sub
    Private Sub mnuRestart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRestart.Click
        startAgain()
    End Sub

    Private Sub Label7_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label7.ParentChanged

    End Sub
End Class
