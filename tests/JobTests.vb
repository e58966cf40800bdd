Imports System.Windows.Forms
Imports In_Port
Imports In_Port.MiscRoutines
Imports In_Port.DataRoutines

' The welcome, setup, fob, download and restart jobs through the forms' own code.
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' Every test gets a newly built database, and Dispose closes the forms it opened.
    ''' </summary>
    Public Sub New()
        FreshDatabase()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        closeForms()
    End Sub

    ''' <summary>
    ''' Saves a new site through the shared globals, which leaves it as the current site; when this
    ''' is called twice, the second site is current.
    ''' </summary>
    Private Shared Sub Site(ByVal code As String, Optional ByVal holes As Short = 2)
        strSiteCode = code
        strSiteName = code & " site"
        strOperator = "Jo"
        intBoreholes = holes
        saveSite("N"c)
    End Sub

    ''' <summary>
    ''' Expected messages come from the program's own resources, so the asserts match whatever text
    ''' they hold.
    ''' </summary>
    Private Shared Function Msg(ByVal name As String) As String
        Return resMgr.GetString(name)
    End Function

    <Fact>
    Public Sub WelcomeShowsItsVersionAndGoOpensTheChosenMode()
        Site("W1")
        Using w As New Form1
            w.Show()
            Dim v As Version = GetType(Form1).Assembly.GetName().Version
            ' The label carries the major, minor and build parts of the assembly version, without
            ' the revision.
            Assert.Equal("Version " & v.Major & "." & v.Minor & "." & v.Build, w.labVersion.Text)
            Assert.True(w.radAdmin.Enabled AndAlso w.radUser.Enabled)
            ' With neither mode chosen, Go shows Choosemode.
            w.btnGo.PerformClick()
            Assert.Equal({Msg("Choosemode")}, Messages)
            w.radAdmin.Checked = True
            w.btnGo.PerformClick()
            Assert.True(frmSetup1.Visible)
            ' User mode disposes the setup screen opened above, shows frmUse1 and adds the Noprobe
            ' message.
            w.radUser.Checked = True
            w.btnGo.PerformClick()
            Assert.True(frmSetup1.IsDisposed)
            Assert.True(frmUse1.Visible)
            Assert.Equal({Msg("Choosemode"), Msg("Noprobe")}, Messages)
        End Using
    End Sub

    <Fact>
    Public Sub SetupSavesANewSiteThenListsReadsAndAmendsOne()
        Site("A1")
        setupSetupForm()
        Dim f As FormSet1 = CType(frmSetup1, FormSet1)
        f.radNew.Checked = True
        f.txtSiteCode.Text = "N1"
        ' A 40-character name is cut to 35 on save, as the query below checks.
        f.txtSiteName.Text = New String("x"c, 30) & "0123456789"
        f.txtOp.Text = "Al"
        ' A non-numeric hole count stops the save with the Flds message.
        f.txtBoreholes.Text = "none"
        f.btnSetSave.PerformClick()
        Assert.Equal({Msg("Flds")}, Messages)
        f.txtBoreholes.Text = "3"
        f.btnSetSave.PerformClick()
        Assert.Equal(New String("x"c, 30) & "01234", Query("select SiteName from Site where SiteCode = 'N1' and Operator = 'Al' and Boreholes = 3"))
        ' A saved new site goes on to the borehole screen.
        Assert.True(frmSetup2.Visible)
        ' Change lists the sites by name; Read loads A1, the first.
        setupSetupForm()
        f = CType(frmSetup1, FormSet1)
        f.radChange.Checked = True
        ' Both sites, A1 and N1, are listed.
        Assert.Equal(2, f.cmbSite.Items.Count)
        f.cmbSite.SelectedIndex = 0
        f.btnRead.PerformClick()
        Assert.Equal({"A1 site", "2", "Jo"}, {f.txtSiteName.Text, f.txtBoreholes.Text, f.txtOp.Text})
        f.txtSiteName.Text = "Renamed"
        f.txtBoreholes.Text = "4"
        ' Amend changes the name and count in place, so there are still two sites and no message
        ' beyond the first Flds.
        f.btnSetSave.PerformClick()
        Assert.Equal("Renamed4", Query("select SiteName || Boreholes from Site where SiteCode = 'A1'"))
        Assert.Equal(2L, Query("select count(*) from Site"))
        Assert.Single(Messages)
    End Sub

    <Fact>
    Public Sub DeletingASiteTakesItsHolesAndReadings()
        Site("K1")
        Site("D1")
        ' The hole and one reading go under D1, the current site, and a second reading goes under
        ' K1. K1 has no hole.
        SaveHole("B1", "3", "1", "1.0", "N", "M"c, "V", "N"c)
        Dim r As Reading
        r.Borehole = "B1"
        r.SeqNo = 1
        r.RDate = dateToString(Now)
        saveReading(r, 0)
        strSiteCode = "K1"
        saveReading(r, 0)
        strSiteCode = "D1"
        ' With the name blanked, the first delete finds no site read and shows Nosite. Read then
        ' loads D1 for the second delete.
        strSiteName = ""
        setupSetupForm()
        Dim f As FormSet1 = CType(frmSetup1, FormSet1)
        f.mnuDeleteSite.PerformClick()
        f.radChange.Checked = True
        f.btnRead.PerformClick()
        ' The harness answers the confirmation Yes, and D1's site, hole and reading all go.
        f.mnuDeleteSite.PerformClick()
        ' K1's site row and its one reading remain.
        Assert.Equal("K1,K1", Query("select group_concat(SiteCode) from (select SiteCode from Site union all select SiteCode from Borehole union all select SiteCode from Reading)"))
        ' The list is rebuilt with the site left.
        Assert.Equal("K1", strSiteCode)
        Assert.Equal(1, f.cmbSite.Items.Count)
        f.btnRead.PerformClick()
        f.mnuDeleteSite.PerformClick()
        Assert.Equal(0L, Query("select count(*) from Site"))
        ' No site left: build_combo leaves the list as it was and the form offers only a new site.
        Assert.Equal(1, f.cmbSite.Items.Count)
        Assert.True(f.radNew.Visible)
        Assert.False(f.cmbSite.Visible)
        Assert.Equal({Msg("Nosite"), Msg("Delsure1") & "D1 site" & Msg("Delsure2"), "Site D1 site deleted",
                      Msg("Delsure1") & "K1 site" & Msg("Delsure2"), "Site K1 site deleted"}, Messages)
    End Sub

    <Fact>
    Public Sub RegisteringAFobShowsBothRepliesThenOKClosesThePort()
        Site("F1")
        setupSetupForm()
        Dim f As FormSet1 = CType(frmSetup1, FormSet1)
        Using link As New ProbeLink
            f.mnuRegFob.PerformClick()
            ' Register sends S, ending with the carriage return that Command reads up to. commSend
            ' succeeds while the port is open.
            Assert.Equal("S", link.Command())
            Assert.True(commSend("S"))
            link.Answer(Text.Encoding.ASCII.GetBytes("FOB1" & vbCr))
            ' The first reply shows only the first message; the second reply shows the second
            ' message and OK.
            Assert.Equal({True, False, False}, {f.txtFobMess.Visible, f.txtFobMess2.Visible, f.btnOK.Visible})
            link.Answer(Text.Encoding.ASCII.GetBytes("FOB2" & vbCr))
            Assert.Equal({True, True}, {f.txtFobMess2.Visible, f.btnOK.Visible})
            f.btnOK.PerformClick()
            ' OK closes the port and hides the message, so a later commSend fails.
            Assert.False(CommRoutines.sPort.IsOpen)
            Assert.False(f.txtFobMess.Visible)
            Assert.False(commSend("S"))
        End Using
    End Sub

    <Fact>
    Public Sub BoreholesAreAddedUpToTheCountThenAmendedAndDeleted()
        ' H1 has two holes, so the second hole saved completes the set.
        Site("H1")
        setupSetupForm()
        frmSetup2.Show()
        Dim f As FormSet2 = CType(frmSetup2, FormSet2)
        ' Fills in a new hole with start 10, end 1 and the given A0 direction, then saves it.
        Dim hole = Sub(no As String, a0 As String)
                       f.txtBorehole.Text = no
                       f.txtStart.Text = "10"
                       f.txtEnd.Text = "1"
                       f.txtA0Dir.Text = a0
                       f.btnSave.PerformClick()
                   End Sub
        ' An empty direction fails with Flds, and a repeated B1 fails with the duplicate message.
        hole("B1", "")
        hole("B1", "N")
        hole("B1", "N")
        ' B2 gets English units and the second type. With no interval entered, the query shows 0.5
        ' for the metric hole and 2 for the English one.
        f.dudUnits.SelectedIndex = 1
        f.cmbType.SelectedIndex = 1
        hole("B2", "E")
        Assert.Equal({Msg("Flds"), "Borehole already exists", "All holes are now set up."}, Messages)
        Assert.Equal("B1 0.5 M V,B2 2 E I", Query("select group_concat(BoreholeNo || ' ' || Interval || ' ' || Units || ' ' || Type) from Borehole"))
        ' With all holes set up, the list of holes to amend is shown.
        Assert.True(f.cmbBorehole.Visible)
        ' Amend: pick B1 (index 0 is the empty entry), change its end depth, save.
        f.cmbBorehole.SelectedIndex = 1
        ' The list shows each hole with its A0 direction in brackets.
        Assert.Equal({"B1(N)", "N"}, {f.cmbBorehole.Text, f.txtA0Dir.Text})
        f.txtEnd.Text = "2"
        f.dudInt.Text = "1.0"
        f.btnSave.PerformClick()
        Assert.Equal(2, CInt(Query("select EndDepth from Borehole where BoreholeNo = 'B1'")))
        ' A metric hole picked after an English one keeps its interval.
        f.cmbBorehole.SelectedIndex = 2
        f.cmbBorehole.SelectedIndex = 1
        ' Here that is the 1 saved above for B1, rather than B2's 2.
        Assert.Equal(1D, CDec(f.dudInt.Text))
        ' Delete B2; with a hole to add again, Save of an amended hole goes back to new holes and
        ' Amend loads the hole the list still shows.
        f.cmbBorehole.SelectedIndex = 2
        f.btnDelete.PerformClick()
        f.btnAmend.PerformClick()
        f.cmbBorehole.SelectedIndex = 1
        f.btnSave.PerformClick()
        f.btnAmend.PerformClick()
        f.txtEnd.Text = "3"
        f.btnSave.PerformClick()
        ' The second Amend loaded B1 again, so the new end depth of 3 lands on it.
        Assert.Equal(3, CInt(Query("select EndDepth from Borehole where BoreholeNo = 'B1'")))
        ' Then the last hole: two can be added again.
        f.btnAmend.PerformClick()
        ' Deleting B1 empties the table, and each of the two deletes showed one Deleted message.
        f.btnDelete.PerformClick()
        Assert.Equal(0L, Query("select count(*) from Borehole"))
        Assert.Equal(2, Messages.Where(Function(m) m = Msg("Deleted")).Count())
        Assert.True(f.txtBorehole.Visible)
        hole("B3", "N")
        ' After B3 one more hole can still be added, so the new-hole field stays and the all-set
        ' message is not shown a second time.
        Assert.True(f.txtBorehole.Visible)
        Assert.Single(Messages.Where(Function(m) m = "All holes are now set up."))
    End Sub

    <Fact>
    Public Sub DumpWritesTheFilesMarksTheReadingsThenDeletesThem()
        Site("U1")
        ' Two readings on one run give one file, named by site, hole, a literal 1 and the run
        ' time.
        cProbe = 5
        SaveHole("V1", "2", "1", "1.0", "N", "M"c, "V", "N"c)
        Dim run As New Date(2026, 4, 5, 10, 20, 0)
        Dim r As Reading
        r.Borehole = "V1"
        r.RDate = dateToString(run)
        For n As Short = 1 To 2
            r.SeqNo = n
            saveReading(r, 0)
        Next
        Dim rpp As String = "\" & getStorageDeviceName() & "\RPP Files\U1V11" & run.ToString("yyyyMMddhhmm") & ".rpp"
        setupDumpForm()
        Dim f As FormDump = CType(frmDump, FormDump)
        Try
            ' Start and Delete with no choice made each show their own prompt.
            f.btnStart.PerformClick()
            f.btnDel.PerformClick()
            Assert.Equal({Msg("Allordownloaded"), "You must choose 'All' or 'Downloaded' to delete readings"}, Messages)
            f.radAll.Checked = True
            ' With All chosen, Start writes the file, marks every reading, asks Delquestion and
            ' shows Delchoose.
            f.btnStart.PerformClick()
            Assert.Equal("HOLE # = V1", File.ReadAllLines(rpp)(3))
            Assert.Equal(0L, Query("select count(*) from Reading where Downloaded = 'N'"))
            Assert.Equal(Msg("Delquestion"), Messages.Last())
            Assert.Equal(Msg("Delchoose"), f.labDone1.Text)
            f.radYesDL.Checked = True
            ' Answering yes to deleting downloaded readings removes both and reports 2.
            f.btnDel.PerformClick()
            Assert.Equal(0L, Query("select count(*) from Reading"))
            Assert.Equal(Msg("Deldone1") & "2" & Msg("Deldone2"), Messages.Last())
        Finally
            ' The file is removed even when an assert fails.
            File.Delete(rpp)
        End Try
    End Sub

    <Fact>
    Public Sub DownloadScreenOpensOnTheCurrentSite()
        ' L2, saved last, is the current site; the download screen selects it and strSiteCode
        ' stays L2.
        Site("L1")
        Site("L2")
        setupDumpForm()
        Assert.Equal("L2", CType(frmDump, FormDump).cmbSite.SelectedValue)
        Assert.Equal("L2", strSiteCode)
    End Sub

    <Fact>
    Public Sub RestartBringsTheWelcomeScreenBack()
        ' Restart from either screen shows the hidden welcome form again and disposes the screen
        ' it came from.
        Site("R1")
        Using w As New Form1
            w.Show()
            w.Hide()
            setupSetupForm()
            Dim screen As Form = frmSetup1
            CType(screen, FormSet1).mnuRestart.PerformClick()
            Assert.True(w.Visible)
            Assert.True(screen.IsDisposed)
            w.Hide()
            setupDumpForm()
            screen = frmDump
            CType(screen, FormDump).mnuRestart.PerformClick()
            Assert.True(w.Visible)
            Assert.True(screen.IsDisposed)
        End Using
    End Sub
End Class
