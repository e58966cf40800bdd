Imports System.Windows.Forms
Imports In_Port
Imports In_Port.MiscRoutines
Imports In_Port.DataRoutines

' The probe jobs through the forms' own code, with the test playing the probe on a pty pair.
Public Class ProbeTests
    Implements IDisposable

    ''' <summary>
    ''' Each test starts from a fresh database holding one saved site with a single borehole, and
    ''' the site globals are set before saveSite stores them.
    ''' </summary>
    Public Sub New()
        FreshDatabase()
        strSiteCode = "P1"
        strSiteName = "Probe site"
        strOperator = "Bo"
        intBoreholes = 1
        saveSite("N"c)
    End Sub

    ''' <summary>
    ''' Closing the forms here stops a screen shown by one test from carrying into the next.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        closeForms()
    End Sub

    ' Probe 1234, units M, calibrated on the given day, 10 samples; AP0 = -125, AP1 = 50,
    ' AP2 = 0.5, BP1 = 50, the rest 0; A0Offset -0.15, B0Offset 0.
    Private Shared Function CalFrame(ByVal calDate As Date) As Byte()
        ' An upper bound of 115 gives 116 bytes, and every byte not set below stays zero, which is
        ' how the unlisted coefficients come out as 0.
        Dim ba(115) As Byte
        ba(0) = Asc("C") : ba(1) = &H4 : ba(2) = &HD2 : ba(3) = Asc("M")
        ' The year goes out high byte first, so 2025 is sent as 7 then 233.
        ba(5) = CByte(calDate.Day) : ba(7) = CByte(calDate.Month) : ba(8) = CByte(calDate.Year \ 256) : ba(9) = CByte(calDate.Year Mod 256)
        ba(11) = 10
        ba(12) = &HFD                                               ' AP0 -125
        ba(16) = 50                                                 ' AP1 50
        ba(21) = &H4C : ba(22) = &H4B : ba(23) = &H40               ' AP2 0.5
        ba(40) = 50                                                 ' BP1 50
        ba(108) = &H80 : ba(109) = &H1 : ba(110) = &H13 : ba(111) = &H88 ' A0Offset -0.15
        Return ba
    End Function

    ''' <summary>
    ''' Showing the form must be what sends the "C" command, and the frame is answered only after
    ''' that, so the form reads its calibration during start-up.
    ''' </summary>
    Private Function StartUser(ByVal link As ProbeLink, ByVal calDate As Date) As FormUse1
        Dim frm As New FormUse1
        frm.Show()
        Assert.Equal("C", link.Command())
        link.Answer(CalFrame(calDate))
        Return frm
    End Function

    <Fact>
    Public Sub UserStartTakesTheCalibrationFromTheProbe()
        Using link As New ProbeLink
            Dim frm As FormUse1 = StartUser(link, New Date(2025, 6, 5))
            Assert.Equal(1234S, cProbe)
            Assert.Equal("M"c, cUnits)
            Assert.Equal(New Date(2025, 6, 5), cCalDate)
            Assert.Equal(10S, intSamples)
            Assert.Equal({-125.0, 50.0, 0.5, 0.0, 50.0, -0.15, 0.0}, {AP0, AP1, AP2, BP0, BP1, A0Offset, B0Offset})
            Assert.Equal("1234", frm.Label3.Text)
            Assert.True(frm.btnBegin.Enabled)
            ' Besides loading the globals, the start writes one Calibration row for the probe
            ' number it was sent.
            Assert.Equal(1L, Query("select count(*) from Calibration where ProbeNo = 1234"))
            Assert.Empty(Messages)
        End Using
    End Sub

    ''' <summary>
    ''' No ProbeLink is opened here, so nothing answers the form's request.
    ''' </summary>
    <Fact>
    Public Sub NoProbeIsReported()
        Dim frm As New FormUse1
        frm.Show()
        Assert.Equal({resMgr.GetString("Noprobe")}, Messages)
        Assert.False(frm.btnBegin.Enabled)
        ' With no site set up either, the screen still opens.
        commExec("delete from Site")
        frm = New FormUse1
        frm.Show()
        Assert.True(frm.Visible)
        ' The second opening adds one more message, so the site being gone raises nothing extra.
        Assert.Equal(2, Messages.Count)
    End Sub

    <Fact>
    Public Sub CalibrationOverAYearOldIsWarnedOfWeekly()
        ' Two years back puts the calibration past the one-year limit.
        Dim calDate As Date = Today.AddYears(-2)
        cProbe = 0
        ' The column is added before the insert below uses it.
        commExec("alter table Calibration add LastCalMessage DateTime")
        ' The last warning is 8 days old, so the first start is due a new one; dates are written
        ' month-day-year.
        commExec("insert into Calibration (ProbeNo, CalDate, LastCalMessage) values (1234, '" & calDate.ToString("M-d-yyyy") & "', '" & Today.AddDays(-8).ToString("M-d-yyyy") & "')")
        Using link As New ProbeLink
            StartUser(link, calDate)
            Assert.Equal({resMgr.GetString("Caldate")}, Messages)
            closeForms()
            ' On the same day the warning is not shown again, so Messages still holds only the
            ' first one.
            StartUser(link, calDate)
            Assert.Single(Messages)
            commExec("update Admin set AllowRenewCals = 'Y'")
            ' A last warning exactly 7 days old is due again, and with renewals allowed the
            ' warning carries the renewal question as the second message.
            commExec("update Calibration set LastCalMessage = '" & Today.AddDays(-7).ToString("M-d-yyyy") & "'")
            closeForms()
            StartUser(link, calDate)
            Assert.Equal(resMgr.GetString("Caldate") & "Do you want to renew your calibration?", Messages(1))
            ' After the renewal the latest CalDate for the probe is today.
            Assert.Equal(Today, CDate(Query("select max(CalDate) from Calibration where ProbeNo = 1234")).Date)
        End Using
    End Sub

    ''' <summary>
    ''' The frame is "R" followed by four counts, each split high byte first (36002 gives 140 then
    ''' 162), then four zero bytes and 56, for 14 bytes in all; each count must lie in 0 to 65535 or
    ''' CByte throws.
    ''' </summary>
    Private Shared Function ReadingFrame(ByVal a0 As Integer, ByVal a180 As Integer, ByVal b0 As Integer, ByVal b180 As Integer) As Byte()
        Return {Asc("R"), CByte(a0 \ 256), CByte(a0 Mod 256), CByte(a180 \ 256), CByte(a180 Mod 256), CByte(b0 \ 256), CByte(b0 Mod 256), CByte(b180 \ 256), CByte(b180 Mod 256), 0, 0, 0, 0, 56}
    End Function

    ' The survey screen on the first hole, with the port open.
    Private Function Survey() As FormUse2
        ' The port is opened before the form is built, because the survey screen reads through it.
        openComms()
        Survey = New FormUse2
        Survey.Show()
        ' Index 1 puts the screen on the first hole, which here is B1 or I1.
        Survey.cmbBorehole.SelectedIndex = 1
    End Function

    ''' <summary>
    ''' When a180 is left at -1 both A channels carry the same count, and b is always sent on both B
    ''' channels; a different a180 makes the channels disagree.
    ''' </summary>
    Private Sub Read(ByVal frm As FormUse2, ByVal link As ProbeLink, ByVal a As Integer, ByVal b As Integer, Optional ByVal a180 As Integer = -1)
        frm.btnRead.PerformClick()
        Assert.Equal("D", link.Command())
        link.Answer(ReadingFrame(a, If(a180 < 0, a, a180), b, b))
    End Sub

    <Fact>
    Public Sub SurveyRunsBothPassesAndChecksTheFaces()
        cUnits = "M"c
        cProbe = 1234
        AP0 = -125 : AP1 = 50 : AP2 = 0 : BP0 = -125 : BP1 = 50
        ' As the assertions below show, B1 is read at depth 2 and then depth 1 on each pass.
        SaveHole("B1", "2", "1", "1.0", "N", "M"c, "V", "N"c)
        Using link As New ProbeLink
            Dim frm As FormUse2 = Survey()
            ' A0 pass: counts 36002 and 31926 show as 12.34 and -3.21 at depth 2, the frame coming
            ' in two pieces.
            frm.btnRead.PerformClick()
            Assert.Equal("D", link.Command())
            Dim frame As Byte() = ReadingFrame(36002, 36002, 31926, 31926)
            ' The first 5 bytes alone change nothing on screen, and the depth stays 2 until the
            ' rest of the frame arrives.
            link.Answer(frame.Take(5).ToArray())
            Assert.Equal({"", "2"}, {frm.txtA.Text, frm.txtDepth.Text})
            link.Answer(frame.Skip(5).ToArray())
            Assert.Equal({"12.34", "-3.21", "1", "2"}, {frm.txtA.Text, frm.txtB.Text, frm.txtDepth.Text, frm.txtReading.Text})
            ' The backup row stores the reading in hundredths, so 12.34 becomes 1234.
            Assert.Equal(1234, CInt(Query("select A0Reading from ReadingBackup where ReadingNo = 1")))
            ' Back to depth 2 repeats it.
            frm.dudBack.SelectedIndex = 0
            ' Going back asks for confirmation twice and then returns to depth 2 with the reading
            ' number reset to 1.
            frm.btnBack.PerformClick()
            Assert.StartsWith("Are you sure?", Messages(0))
            Assert.Equal(resMgr.GetString("Makesure"), Messages(1))
            Assert.Equal({"2", "1"}, {frm.txtDepth.Text, frm.txtReading.Text})
            Read(frm, link, 36002, 31926)
            ' The second depth ends the A0 pass, and the screen switches itself to A180.
            Read(frm, link, 33291, 33606)
            Assert.Equal(resMgr.GetString("A0done1"), Messages.Last())
            Assert.True(frm.radA180.Checked)
            ' A180 pass: -12.30 against 12.34 sums to 0.04.
            Read(frm, link, 29543, 33606)
            Assert.Equal("0.04", frm.labAFace.Text)
            ' A face sum of 0.04 passes the check.
            Assert.Equal(resMgr.GetString("Checksum"), frm.labCheck.Text)
            ' Channels that disagree: the reading is refused and the depth stays.
            Answer = DialogResult.No
            ' With the two A channels at 36002 and 29543 and the prompt answered No, the reading
            ' is not taken.
            Read(frm, link, 36002, 31926, 29543)
            Assert.Equal("ATTENTION - " & vbNewLine & resMgr.GetString("Notstable"), Messages.Last())
            Assert.Equal("1", frm.txtDepth.Text)
            ' -9.00 against 2.00 sums to -7, more than icheckDiff.
            Answer = DialogResult.Yes
            Read(frm, link, 30408, 32505)
            Assert.Equal("-7.00", frm.labAFace.Text)
            ' The failed check names the depth and units, "1 M".
            Assert.Equal(resMgr.GetString("Faceerror") & "1 M", frm.labCheck.Text)
            Assert.Equal(resMgr.GetString("Bholedone"), Messages.Last())
        End Using
        ' A0 gave 12.34 and 2.00 and A180 gave -12.30 and -9.00; stored in hundredths, they add up
        ' to this total.
        Assert.Equal(1234 - 1230 + 200 - 900, CInt(Query("select sum(A0Reading + A180Reading) from Reading where BoreholeNo = 'B1'")))
        ' Finishing the hole empties ReadingBackup and marks the borehole ReadOK.
        Assert.Equal(0L, Query("select count(*) from ReadingBackup"))
        Assert.Equal("Y", Query("select ReadOK from Borehole"))
    End Sub

    <Fact>
    Public Sub TheFrameAfterTheStabilisationWaitIsDroppedAndReadComesBackOn()
        cUnits = "M"c
        AP0 = -125 : AP1 = 50 : AP2 = 0 : BP0 = -125 : BP1 = 50
        SaveHole("B1", "2", "1", "1.0", "N", "M"c, "V", "N"c)
        Using link As New ProbeLink
            Dim frm As FormUse2 = Survey()
            ' The private flag is set by reflection so that the next frame arrives during the
            ' stabilisation wait.
            GetType(FormUse2).GetField("blnStabilising", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frm, True)
            Read(frm, link, 36002, 31926)
            ' That frame is dropped, so nothing is shown, the depth stays at 2, and Read can be
            ' pressed again.
            Assert.Equal({"", "2"}, {frm.txtA.Text, frm.txtDepth.Text})
            Assert.True(frm.btnRead.Enabled)
            Read(frm, link, 36002, 31926)
            Assert.Equal({"12.34", "1"}, {frm.txtA.Text, frm.txtDepth.Text})
        End Using
    End Sub

    <Fact>
    Public Sub InclinedHoleReadsOnePassAgainstTheDummyCrossAxis()
        cUnits = "M"c
        AP0 = -125 : AP1 = 50 : AP2 = 0 : AC0 = 0 : AC1 = 0.1
        SaveHole("I1", "1", "1", "1.0", "N", "M"c, "I", "N"c)
        Using link As New ProbeLink
            Dim frm As FormUse2 = Survey()
            ' 36002 counts are 2.7468 V, less AC1 x 2.5 V of zero tilt: -125 + 50 x 2.4968 = -0.16.
            Read(frm, link, 36002, 0)
            Assert.Equal("-0.16", frm.txtA.Text)
            Assert.Equal({resMgr.GetString("Bholedone")}, Messages)
        End Using
        ' AC1 is a shared global, so it is put back to 0 for the tests that follow.
        AC1 = 0
        ' The stored reading is -0.16 in hundredths.
        Assert.Equal(-16, CInt(Query("select A0Reading from Reading where BoreholeNo = 'I1'")))
    End Sub
End Class
