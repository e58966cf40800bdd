Imports System.Data.SqlServerCe
Imports Microsoft.WindowsCE.Forms
Imports System.Threading
Imports System.IO.Ports

Public Class FormUse2

    Public Shared strCurrentHole As String
    Dim decStart As Decimal
    Dim decEnd As Decimal
    Dim decInterval As Decimal
    ''' <summary>
    ''' Status read from the borehole record; any value other than "Y" makes initReadings offer to
    ''' resume the hole.
    ''' </summary>
    Dim bholeStat As Char
    ''' <summary>
    ''' Direction read from the borehole record, 0 or 180; reloadReadings uses it to pick which pass
    ''' to resume.
    ''' </summary>
    Dim bholeDir As Short
    ''' <summary>
    ''' One-based reading number in the current pass; the depth of reading n is decStart - (n-1) *
    ''' decInterval.
    ''' </summary>
    Dim iCurrentReading As Short
    Dim iCurrentTemp As Short
    Dim decCurrentDepth As Decimal
    ''' <summary>
    ''' Largest gap allowed between the calibrated 0 and 180 values of one axis before showReading
    ''' asks whether to accept the reading.
    ''' </summary>
    Dim dblDiffAllowed As Double = 0.15
    Friend strAmax, strAmin, strBmax, strBmin As String
    Friend dblAmax, dblAmin, dblBmax, dblBmin As Double
    Friend iAmax, iAmin, iBmax, iBmin As Short
    Friend iAReading, iBReading As Short
    Friend dblAReading, dblBReading As Double
    Friend bReadingFlag As Char
    Friend Start As Double
    Friend Finish As Double
    ''' <summary>
    ''' Holds Reading entries at index SeqNo - 1; the A0 pass inserts them and the A180 pass updates
    ''' the same entries.
    ''' </summary>
    Friend alReadings As New ArrayList
    Dim dblLastA0, dblLastB0 As Double
    ''' <summary>
    ''' Set while the hole combo is filled, so the selection events raised by the fill are ignored.
    ''' </summary>
    Dim blnLoading As Boolean = False
    ''' <summary>
    ''' Set on each hole selection so that initReadings offers to resume only once per hole, not
    ''' again when the A180 pass starts.
    ''' </summary>
    Dim blnStartingHole As Boolean = True
    ''' <summary>
    ''' Set by Back; while it is set, saving an A180 value does not reset the hole status.
    ''' </summary>
    Dim blnRepeating As Boolean = False
    Dim decShowDepth As Decimal
    ''' <summary>
    ''' Latch for the face warning: while True, unSetFaceWarn may restore the label; setFaceWarn
    ''' writes the warning and clears it.
    ''' </summary>
    Dim blnFirstErr As Boolean = True
    ''' <summary>
    ''' Tells showReading to drop the next frame after a stabilisation wait instead of storing it.
    ''' </summary>
    Dim blnStabilising As Boolean = False
    Friend dblCheckLast As Double
    Friend blnLowShown As Boolean = False
    Friend blnVERYLowShown As Boolean = False
    Friend sngBattery As Single
    ' Single-axis probes have no B channel: zero tilt (32767 counts) and AC0 stand in for it.
    Dim dummyVolt As Double = convToVolts(32767)
    ''' <summary>
    ''' Used in place of AC0 in dummyCrossAxis.
    ''' </summary>
    Dim dummyCoeff As Double = 0

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Hides the title-bar buttons, so the form is left through its menus.
    ''' </summary>
    Private Sub FormUse2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ControlBox = False
        Me.MinimizeBox = False

        MenuItem5.Enabled = True
        mnuExit.Enabled = True
        Try
            frmUse1.Close()
        Catch ex As Exception
            'just ignore this - will happen if this screen is the initial one that user has seen.
        End Try

        If strProbeType = "H" Then
            labDir.Text = resMgr.GetString("APlug")
        End If

        ' Stores this instance in the shared frmUse2 reference before the hole list is built.
        frmUse2 = Me
        frmUse2.Show()
        pbBattery.Visible = False

        blnLoading = True
        popBoreholeCombo(cmbBorehole)
        blnLoading = False
        If cmbBorehole.Items.Count > 0 Then
            cmbBorehole.SelectedIndex = 0
            ' The change handler ignores index 0, so this call only leaves Read disabled until the
            ' user picks another entry.
            cmbBorehole_SelectedIndexChanged(Me, New System.EventArgs)
        Else
            myBeep()
            MessageBox.Show(resMgr.GetString("Noholes"))
        End If


    End Sub


    ''' <summary>
    ''' DataReceived is raised on the serial port's worker thread, so all form work is passed to the
    ''' form thread through Label2.Invoke.
    ''' </summary>
    Private Sub commReadingsHandler(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)

        ' A reading frame is 14 bytes; one that has only partly come waits, still attached, for
        ' the rest.
        If sPort.BytesToRead > 0 And sPort.BytesToRead < 14 Then Exit Sub


        ' Detached before the frame is handled so a second frame cannot start another pass through
        ' showReading; showReading, processReading and the other paths attach it again when the
        ' next reading is wanted.
        RemoveHandler sPort.DataReceived, AddressOf commReadingsHandler
        If sPort.BytesToRead > 0 Then
            Label2.Invoke(New EventHandler(AddressOf unSetFaceWarn))
            If sPort.BytesToRead <> 0 Then
                Label2.Invoke(New EventHandler(AddressOf showReading))
            End If
        End If


    End Sub

    ''' <summary>
    ''' Reads the buffered frame: byte 0 is the flag, the words at offsets 1 and 3 go to the A
    ''' channel, the words at 5 and 7 go to B for type V probes, and byte 13 gives the battery
    ''' value.
    ''' </summary>
    Private Sub showReading(ByVal sender As Object, ByVal e As EventArgs)
        Dim bReadingRecd(255) As Byte
        Dim dblAHigh, dblALow, dblBHigh, dblBLow As Double
        Dim dblA0Low, dblB0Low, dblA180Low, dblB180Low As Double
        Dim dblAAvg, dblBAvg As Double

        sPort.Read(bReadingRecd, 0, 255)

        If bReadingRecd Is Nothing Then
            Exit Sub
        End If
        ' After a stabilisation wait, the first frame that arrives is dropped with no display and
        ' no save; Read comes on again for the next one.
        If blnStabilising Then
            blnStabilising = False
            btnRead.Enabled = True

        Else
            MenuItem5.Enabled = True
            mnuExit.Enabled = True
            mnuShow.Enabled = False

            ' Only frames whose first byte is "R" are processed; any other frame changes nothing
            ' on screen.
            bReadingFlag = Chr(bReadingRecd(0))
            If bReadingFlag = "R" Then
                txtA.Text = ""
                txtB.Text = ""
                cmbBorehole.Enabled = False
                Label2.Invoke(New EventHandler(AddressOf unSetFaceWarn))
                ' Example: byte 13 = 60 gives 65 / 5.12 ≈ 12.70, which is kept; results are
                ' clamped to 11.2..13, so the gauge and warnings never see values outside that
                ' range.
                sngBattery = (bReadingRecd(13) + 5) / 5.12

                If sngBattery > 13 Then
                    sngBattery = 13
                End If

                If sngBattery < 11.2 Then
                    sngBattery = 11.2
                End If

                Label2.Invoke(New EventHandler(AddressOf showBattery))

                dblA0Low = convToVolts(getWordFromString2(bReadingRecd, 1))
                dblA180Low = convToVolts(getWordFromString2(bReadingRecd, 3))
                If strProbeType = "V" Then
                    dblB0Low = convToVolts(getWordFromString2(bReadingRecd, 5))
                    dblB180Low = convToVolts(getWordFromString2(bReadingRecd, 7))
                End If
                ' Each direction is calibrated on its own so the two can be compared below; for
                ' other probe types dblBHigh and dblBLow stay 0, so the B test always passes.
                If strProbeType = "V" Then
                    dblAHigh = applyAPolynomial(dblA0Low)
                    dblALow = applyAPolynomial(dblA180Low)
                    dblBHigh = applyBPolynomial(dblB0Low)
                    dblBLow = applyBPolynomial(dblB180Low)
                Else
                    dblAHigh = applyAPolynomial(dblA0Low)
                    dblALow = applyAPolynomial(dblA180Low)
                End If
                ' Averaging is done on the raw voltages; the stored value is the calibration
                ' polynomial applied to the cross-axis-corrected average.
                dblAAvg = average(dblA0Low, dblA180Low)
                If strProbeType = "V" Then
                    dblBAvg = average(dblB0Low, dblB180Low)
                End If

                If strProbeType = "V" Then
                    ' A is corrected by the B voltage and B by the A voltage; single-axis probes
                    ' use dummyCrossAxis instead.
                    dblAReading = applyAPolynomial(ACrossAxis(dblAAvg, dblBAvg))
                    dblBReading = applyBPolynomial(BCrossAxis(dblBAvg, dblAAvg))
                Else
                    dblAReading = applyAPolynomial(dummyCrossAxis(dblAAvg))
                End If

                DisableWait()

                RemoveHandler sPort.DataReceived, AddressOf commReadingsHandler
                ' Example: a calibrated A0 of 1.20 and A180 of 1.32 differ by 0.12, within 0.15,
                ' so the reading is taken; a gap of 0.20 leads to the question below.
                If Math.Abs(dblAHigh - dblALow) <= dblDiffAllowed And Math.Abs(dblBHigh - dblBLow) <= dblDiffAllowed Then
                    DisableWait()

                    ' Metric values are shown with two decimals, others with three.
                    If cUnits = "M" Then
                        txtA.Text = dblAReading.ToString("##0.00")
                        If strProbeType = "V" Then
                            txtB.Text = dblBReading.ToString("##0.00")
                        End If
                    Else
                        txtA.Text = dblAReading.ToString("##0.000")
                        If strProbeType = "V" Then
                            txtB.Text = dblBReading.ToString("##0.000")
                        End If
                    End If
                    ' Spins on DateAndTime.Timer for 2.5 seconds with the values on screen,
                    ' holding the form thread, then stores them and moves to the next depth.
                    Start = DateAndTime.Timer
                    Finish = Start + 2.5
                    Do While DateAndTime.Timer < Finish
                    Loop
                    processReading()

                    AddHandler sPort.DataReceived, AddressOf commReadingsHandler

                Else
                    myBeep()


                    ' No is the default button; No attaches the handler again and re-enables Read,
                    ' so the same depth is read again without storing anything.
                    If MessageBox.Show("ATTENTION - " & vbNewLine & resMgr.GetString("Notstable"), "", _
                    MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Exclamation, _
                    MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                        If cUnits = "M" Then
                            txtA.Text = dblAReading.ToString("##0.00")
                            If strProbeType = "V" Then
                                txtB.Text = dblBReading.ToString("##0.00")
                            End If
                        Else
                            txtA.Text = dblAReading.ToString("##0.000")
                            If strProbeType = "V" Then
                                txtB.Text = dblBReading.ToString("##0.000")
                            End If
                        End If
                        ' Same display and store as the accepted path, but with a 2-second pause.
                        Start = DateAndTime.Timer
                        Finish = Start + 2
                        Do While DateAndTime.Timer < Finish
                        Loop
                        processReading()
                        AddHandler sPort.DataReceived, AddressOf commReadingsHandler

                    Else
                        AddHandler sPort.DataReceived, AddressOf commReadingsHandler
                        EnableWait()
                        btnRead.Enabled = True
                    End If


                End If



            End If

        End If
    End Sub

    ''' <summary>
    ''' Stores dblAReading and dblBReading for the current depth, then advances the counter and
    ''' decides whether the pass continues, switches to A180 or ends the hole.
    ''' </summary>
    Private Sub processReading()

        Dim intDir As Short
        Dim rThisReading As Reading
        Dim strMsg As String
        ' On the A180 pass the entry from the A0 pass is updated; values are scaled by 100 for
        ' metric and 1000 otherwise, so 0.37 is stored as 37.
        If radA180.Checked Then
            rThisReading = alReadings.Item(iCurrentReading - 1)
            intDir = 180
            If cUnits = "M" Then
                rThisReading.A180Reading = dblAReading * 100
                rThisReading.B180Reading = dblBReading * 100
            Else
                rThisReading.A180Reading = dblAReading * 1000
                rThisReading.B180Reading = dblBReading * 1000
            End If
            saveReading(rThisReading, intDir)
            ' While a depth is being repeated through Back, the hole status is left as it is.
            If Not blnRepeating Then
                setBHoleStatus("N", rThisReading.Borehole, 180)
            End If
            clearBackup(rThisReading)
            ' Computed before the counter moves, so the face warning names the depth just read.
            decShowDepth = decStart - (iCurrentReading - 1) * decInterval
            faceCheck(rThisReading)


        Else
            ' On the A0 pass a new entry is inserted at position n - 1, with its A180 and B180
            ' values held at 0 until the second pass.
            intDir = 0
            rThisReading.Borehole = strCurrentHole
            rThisReading.SeqNo = iCurrentReading
            rThisReading.RDate = strReadingsDate
            If cUnits = "M" Then
                rThisReading.A0Reading = dblAReading * 100
                rThisReading.B0Reading = dblBReading * 100
            Else
                rThisReading.A0Reading = dblAReading * 1000
                rThisReading.B0Reading = dblBReading * 1000
            End If
            rThisReading.A180Reading = 0
            rThisReading.B180Reading = 0
            alReadings.Insert((iCurrentReading - 1), rThisReading)
            backupReading(rThisReading, intDir)
            setBHoleStatus("N", rThisReading.Borehole, 0)
            labAFace.Text = ""
            labBface.Text = ""
            'if probetype is "I" - save already
            If strProbeType = "I" Then
                saveReading(rThisReading, intDir)
            End If
        End If

        Try
            ' The depth just read joins the Back list and is selected there.
            dudBack.Items.Add(decCurrentDepth)
            dudBack.SelectedIndex = dudBack.Items.Count - 1
            iCurrentReading = iCurrentReading + 1
            ' Example: start 30, interval 0.5, after reading 3 the counter is 4 and the depth is
            ' 28.5.
            decCurrentDepth = decStart - (iCurrentReading - 1) * decInterval


            ' The pass continues while the next depth is at or below... above the end depth; with
            ' end 20, depth 20.0 is still read and 19.5 ends the pass.
            If decCurrentDepth >= decEnd Then
                Label2.Invoke(New EventHandler(AddressOf updateDetails))
                If iCurrentReading >= 2 Then
                    btnBack.Enabled = True
                    dudBack.Enabled = True
                End If
                AddHandler sPort.DataReceived, AddressOf commReadingsHandler
                EnableWait()
                btnRead.Enabled = True
                Exit Sub
            End If

            ' At the end of an A0 pass for a non-I probe the form switches to A180 and restarts at
            ' the start depth through initReadings; otherwise the hole is finished.
            If radA0.Checked And strProbeType <> "I" Then
                If strProbeType = "H" Then
                    MessageBox.Show(resMgr.GetString("A0DoneHz"))
                Else
                    MessageBox.Show(resMgr.GetString("A0done1"))
                End If

                radA180.Checked = True
                labDir.Text = "(A180 Dir)"
                If strProbeType = "H" Then
                    labDir.Text = resMgr.GetString("BPlug")
                End If
                initReadings()

                AddHandler sPort.DataReceived, AddressOf commReadingsHandler

                ' The handler is removed during polling because waitForStable reads the port
                ' itself and attaches the handler when the values settle; blnStabilising then
                ' makes showReading drop the first frame.
                If blnStableWait Then
                    'do wait
                    blnStabilising = True
                    DisableWait()
                    RemoveHandler sPort.DataReceived, AddressOf commReadingsHandler
                    labStableCheck.Visible = True
                    Me.Refresh()
                    wait(90)
                    dblthis = -999 'high value to eliminate chance of constant reading
                    Do While Not waitForStable()
                    Loop
                    labStableCheck.Visible = False
                    wait(2)
                End If

                btnRead.Enabled = True
                blnFirstErr = True

            Else
                strMsg = resMgr.GetString("Bholedone")
                ' Yes clears the list, marks the hole done and frees the hole combo; No marks it
                ' "Y" for 180 and leaves Read disabled.
                If MessageBox.Show(strMsg, "", _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Question, _
                MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    alReadings.Clear()
                    blnRepeating = False
                    setBHoleStatus("Y", rThisReading.Borehole, 0)
                    cmbBorehole.Enabled = True
                    MenuItem5.Enabled = True
                    mnuExit.Enabled = True
                    If strProbeType = "V" Then
                        mnuShow.Enabled = True
                    End If
                    btnRead.Enabled = False
                    Label2.Invoke(New EventHandler(AddressOf unSetFaceWarn))
                    RemoveHandler sPort.DataReceived, AddressOf commReadingsHandler
                    DisableWait()
                Else
                    setBHoleStatus("Y", strCurrentHole, 180)
                    AddHandler sPort.DataReceived, AddressOf commReadingsHandler
                    EnableWait()
                    btnRead.Enabled = False
                End If
            End If

            ' Runs after both branches of the pass-end handling as well.
            AddHandler sPort.DataReceived, AddressOf commReadingsHandler
            EnableWait()
        Catch ex As Exception
            Dim strInner As String = ""
            If ex.InnerException IsNot Nothing Then
                strInner = vbNewLine & ex.InnerException.Message
            End If
            MessageBox.Show("Problem! " & ex.Message & strInner)
        End Try


    End Sub



    ''' <summary>
    ''' Writes the warning only while blnFirstErr is True and then clears it, so the label stays red
    ''' until a new hole, a new pass or Back sets the flag again.
    ''' </summary>
    Private Sub setFaceWarn()

        If blnFirstErr Then
            labCheck.Text = resMgr.GetString("Faceerror") & decShowDepth & " " & cUnits
            labCheck.BackColor = Color.Red
            labCheck.ForeColor = Color.White
            blnFirstErr = False
        End If

    End Sub
    ''' <summary>
    ''' Restores the checksum label only while no face error is latched; its signature lets it be
    ''' passed to Invoke as an EventHandler.
    ''' </summary>
    Private Sub unSetFaceWarn(ByVal sender As Object, ByVal e As EventArgs)

        If blnFirstErr Then
            labCheck.Text = resMgr.GetString("Checksum")
            labCheck.BackColor = Color.White
            labCheck.ForeColor = Color.Black
        End If

    End Sub
    ''' <summary>
    ''' Resets the pass to reading 1 at the start depth and empties the Back list; when a hole has
    ''' just been selected it first offers to resume unfinished work, then attaches the handler and
    ''' enables waiting.
    ''' </summary>
    Private Sub initReadings()

        decCurrentDepth = decStart
        iCurrentReading = 1
        dudBack.Text = 0
        dudBack.SelectedIndex = -1 ' Mono keeps the old index through Items.Clear, and the next SelectedIndex then throws.
        dudBack.Items.Clear()
        dudBack.Enabled = False
        btnBack.Enabled = False
        If blnStartingHole Then
            'ignore this if currently doing a repeat
            If bholeStat <> "Y" Then
                If MessageBox.Show(resMgr.GetString("Interrupted1"), "", _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Question, _
                MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    reloadReadings()
                    MessageBox.Show(resMgr.GetString("Interrupted2") & decCurrentDepth & IIf(cUnits = "M", "m", "feet") & resMgr.GetString("Interrupted3"))
                Else
                    ' Declining marks the hole "Y" in the 0 direction and calls deleteInterrupted
                    ' for it, so the hole starts fresh.
                    setBHoleStatus("Y", strCurrentHole, 0)
                    deleteInterrupted(strCurrentHole)
                End If
            End If
            blnStartingHole = False
        End If

        txtA.Text = ""
        txtB.Text = ""

        AddHandler sPort.DataReceived, AddressOf commReadingsHandler
        EnableWait()
        Label2.Invoke(New EventHandler(AddressOf updateDetails))
    End Sub

    ''' <summary>
    ''' Loads depths, interval, probe type, status and direction from the Borehole record for the
    ''' current site; strProbeType is set here, so every later type check follows the selected hole.
    ''' </summary>
    Private Sub readBorehole(ByVal strHole As String)

        Dim bh As New Borehole(strSiteCode, strHole)
        bh.read()
        With bh
            decStart = .StartDepth
            decEnd = .EndDepth
            decInterval = .Interval
            strProbeType = .Type
            bholeStat = .status
            bholeDir = .currentDir
        End With

        ' A new hole always starts in the A0 direction with the face latch reset.
        radA0.Checked = True
        blnFirstErr = True
        Label2.Invoke(New EventHandler(AddressOf unSetFaceWarn))
        labDir.Text = "(A0 Dir)"
        If strProbeType = "H" Then
            labDir.Text = resMgr.GetString("APlug")
        End If

        blnRepeating = False
        initReadings()


    End Sub

    ''' <summary>
    ''' Example: in metric, depth 25 gives Mod 5 = 0 and a red panel, while 27.5 gives white;
    ''' otherwise depth 40 turns the depth box red. Metric colours panDepth and the other units
    ''' colour txtDepth.
    ''' </summary>
    Private Sub updateDetails(ByVal sender As Object, ByVal e As EventArgs)
        If cUnits = "M" Then
            If decCurrentDepth Mod 5 = 0 Then
                panDepth.BackColor = Color.Red
            Else
                panDepth.BackColor = Color.White
            End If

        Else
            If decCurrentDepth Mod 20 = 0 Then
                txtDepth.BackColor = Color.Red
                txtDepth.ForeColor = Color.White
            Else
                txtDepth.BackColor = Color.White
                txtDepth.ForeColor = Color.Black
            End If

        End If
        Me.Refresh()
        txtReading.Text = iCurrentReading
        txtDepth.Text = decCurrentDepth
    End Sub


    ''' <summary>
    ''' Scales both directions back and adds them; example in metric, A0 37 and A180 -35 give 0.37 +
    ''' -0.35 = 0.02. Only the A face is compared with icheckDiff; the B face is just shown.
    ''' </summary>
    Private Sub faceCheck(ByVal aReading As Reading)

        Dim dblAface, dblBface As Double
        If cUnits = "M" Then
            dblAface = (aReading.A0Reading / 100) + (aReading.A180Reading / 100)
            dblBface = (aReading.B0Reading / 100) + (aReading.B180Reading / 100)
        Else
            dblAface = (aReading.A0Reading / 1000) + (aReading.A180Reading / 1000)
            dblBface = (aReading.B0Reading / 1000) + (aReading.B180Reading / 1000)
        End If
        labAFace.Text = dblAface.ToString("##0.00")
        If strProbeType = "V" Then
            labBface.Text = dblBface.ToString("##0.00")
        End If

        If Math.Abs(dblAface) > icheckDiff Then

            setFaceWarn()
        Else
            Label2.Invoke(New EventHandler(AddressOf unSetFaceWarn))

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds alReadings from the ReadingBackup rows for the current site and hole; single quotes
    ''' are doubled to keep the SQL literals intact.
    ''' </summary>
    Private Sub reloadReadings()
        Dim blnFirst As Boolean = True
        Dim drBackups As SqlCeDataReader
        Dim iFirstRec As Short
        Dim strSQL As String
        Dim rBU As Reading
        Dim i As Short
        Dim fStart, fEnd, fStep, f As Single

        strSQL = "select * from ReadingBackup where sitecode='" & _
                Replace(strSiteCode, "'", "''") & "' and BoreholeNo='" & Replace(strCurrentHole, "'", "''") & "'"
        drBackups = readData(strSQL)
        alReadings.Clear()

        Do While drBackups.Read

            rBU.Borehole = drBackups("BoreholeNo")
            rBU.Probe = drBackups("ProbeNo")
            rBU.Op = drBackups("Operator")
            rBU.RDate = drBackups("ReadingDate")
            rBU.SeqNo = drBackups("ReadingNo")
            rBU.Temp = drBackups("Temperature")
            rBU.SiteCode = drBackups("SiteCode")
            rBU.A0Reading = drBackups("A0Reading")
            rBU.A180Reading = drBackups("A180Reading")
            rBU.B0Reading = drBackups("B0Reading")
            rBU.B180Reading = drBackups("B180Reading")

            ' For the first row, copies of it pad the lower indices so that Insert at SeqNo - 1 is
            ' valid; example: first SeqNo 4 fills indices 0 to 2, then index 3. ArrayList.Insert
            ' throws when the index passes Count, so each later SeqNo may be at most one more than
            ' the last.
            If blnFirst Then
                For i = 0 To rBU.SeqNo - 2
                    alReadings.Insert(i, rBU)
                Next
                blnFirst = False
                iFirstRec = rBU.SeqNo - 1

            End If
            alReadings.Insert((rBU.SeqNo - 1), rBU)
            ' The readings date comes from the backups, with the last row's date kept, so resumed
            ' readings keep the original date.
            dtReadingsDate = Date.Parse(rBU.RDate)
            strReadingsDate = dateToString(dtReadingsDate)
        Loop
        drBackups.Close()
        '  must have at least ONE backup to be here!

        decCurrentDepth = decStart - (rBU.SeqNo * decInterval)
        ' rBU now holds the last row, so this is the depth of the next A0 reading; example: start
        ' 30, interval 0.5, last SeqNo 21 gives 19.5, which is below an end of 20, so the A0 pass
        ' was complete.
        If bholeDir = 0 And decCurrentDepth < decEnd Then
            'stopped without doing the A180 dir for the last backup.
            bholeDir = 180
            setBHoleStatus("N", rBU.Borehole, 180)
        End If
        ' Direction 0 continues the A0 pass at the reading after the last backup.
        If bholeDir = 0 Then
            iCurrentReading = rBU.SeqNo + 1
            radA0.Checked = True

            labDir.Text = "(A0 dir)"
            If strProbeType = "H" Then
                labDir.Text = resMgr.GetString("APlug")
            End If
            txtDepth.Text = decCurrentDepth
            txtReading.Text = iCurrentReading
        Else
            'back up to second last one
            rBU = alReadings.Item(iFirstRec)
            ' Resumes the A180 pass at the earliest row read from the backup, found through
            ' iFirstRec.
            decCurrentDepth = decStart - ((rBU.SeqNo - 1) * decInterval)
            iCurrentReading = rBU.SeqNo
            radA180.Checked = True
            labDir.Text = "(A180 dir)"
            If strProbeType = "H" Then
                labDir.Text = resMgr.GetString("BPlug")
            End If
            txtDepth.Text = decCurrentDepth
            txtReading.Text = iCurrentReading
        End If

        ' Rebuilds the Back list with each depth from the start down to one interval above the
        ' current depth; example: start 30, interval 0.5, current 28 gives 30, 29.5, 29, 28.5.
        fStart = decStart
        fEnd = decCurrentDepth + decInterval
        fStep = decInterval * -1
        For f = fStart To fEnd Step fStep
            dudBack.Items.Add(f)
        Next
        dudBack.SelectedIndex = dudBack.Items.Count - 1
        dudBack.Enabled = True
        btnBack.Enabled = True
    End Sub

    Private Function average(ByVal iHigh As Short, ByVal iLow As Short) As Double

        average = (iHigh + iLow) / 2

    End Function

    Private Function average(ByVal iHigh As Double, ByVal iLow As Double) As Double

        average = (iHigh + iLow) / 2

    End Function

    ''' <summary>
    ''' Subtracts a fifth-degree polynomial of the B voltage, with coefficients AC0 to AC5, from the
    ''' A voltage; the result then goes through applyAPolynomial.
    ''' </summary>
    Private Function ACrossAxis(ByVal aVolts As Double, ByVal bVolts As Double) As Double

        Dim dblA As Double
        dblA = AC0 + (AC1 * bVolts) + (AC2 * bVolts ^ 2) + (AC3 * bVolts ^ 3) + (AC4 * bVolts ^ 4) + (AC5 * bVolts ^ 5)
        Return aVolts - dblA
    End Function

    ''' <summary>
    ''' Mirror of ACrossAxis: subtracts the BC0..BC5 polynomial of the A voltage from the B voltage.
    ''' </summary>
    Private Function BCrossAxis(ByVal bVolts As Double, ByVal aVolts As Double) As Double

        Dim dblB As Double
        dblB = BC0 + (BC1 * aVolts) + (BC2 * aVolts ^ 2) + (BC3 * aVolts ^ 3) + (BC4 * aVolts ^ 4) + (BC5 * aVolts ^ 5)
        Return bVolts - dblB
    End Function

    ''' <summary>
    ''' Same as ACrossAxis with dummyVolt as the B voltage and dummyCoeff instead of AC0, so
    ''' single-axis probes get a fixed offset.
    ''' </summary>
    Private Function dummyCrossAxis(ByVal aVolts As Double) As Double

        Dim dblA As Double
        dblA = dummyCoeff + (AC1 * dummyVolt) + (AC2 * dummyVolt ^ 2) + (AC3 * dummyVolt ^ 3) + (AC4 * dummyVolt ^ 4) + (AC5 * dummyVolt ^ 5)
        Return aVolts - dblA

    End Function

    ''' <summary>
    ''' Fifth-degree calibration with AP0 to AP5 that turns volts into the reading units shown.
    ''' </summary>
    Private Function applyAPolynomial(ByVal dblValue As Double) As Double

        Return AP0 + (AP1 * dblValue) + (AP2 * dblValue ^ 2) + (AP3 * dblValue ^ 3) + (AP4 * dblValue ^ 4) + (AP5 * dblValue ^ 5)

    End Function

    ''' <summary>
    ''' Fifth-degree calibration with BP0 to BP5 for the B channel.
    ''' </summary>
    Private Function applyBPolynomial(ByVal dblValue As Double) As Double

        Return BP0 + (BP1 * dblValue) + (BP2 * dblValue ^ 2) + (BP3 * dblValue ^ 3) + (BP4 * dblValue ^ 4) + (BP5 * dblValue ^ 5)

    End Function

    ''' <summary>
    ''' Waits 30 seconds, asks the probe for a frame, and lets checkReading put its A value in
    ''' dblthis; myLast is Static, so the first comparison of a new wait uses the last value of the
    ''' previous wait, or 0 on the very first.
    ''' </summary>
    Private Function waitForStable() As Boolean
        Static myLast As Double

        wait(30)
        sPort.WriteLine("D")
        wait(1)
        If sPort.BytesToRead <> 0 Then
            Label2.Invoke(New EventHandler(AddressOf checkReading))
        End If
        ' Absolute values are compared, so 1.5 and -1.5 count as equal; example: 1.53 after 1.61
        ' differs by 0.08 and ends the wait.
        If Math.Abs(Math.Abs(dblthis) - Math.Abs(myLast)) <= 0.2 Then
            ' Leftover bytes are discarded before the handler is attached again, so no stale frame
            ' reaches showReading.
            sPort.DiscardInBuffer()
            AddHandler sPort.DataReceived, AddressOf commReadingsHandler
            EnableWait()
            waitForStable = True
        Else
            myLast = dblthis
            waitForStable = False
        End If

    End Function

    ''' <summary>
    ''' Decodes a frame the same way as showReading but only puts the A reading in dblthis, with no
    ''' display, battery or save; it still overwrites dblAReading and dblBReading, and a frame not
    ''' starting with "R" leaves dblthis unchanged.
    ''' </summary>
    Private Sub checkReading(ByVal sender As Object, ByVal e As EventArgs)
        Dim bReadingRecd(255) As Byte
        Dim blnMore As Boolean = False
        Dim dblAHigh, dblALow, dblBHigh, dblBLow As Double
        Dim dblA0Low, dblB0Low, dblA180Low, dblB180Low As Double
        Dim dblAAvg, dblBAvg As Double

        wait(1)
        sPort.Read(bReadingRecd, 0, 255)

        If bReadingRecd Is Nothing Then
            dblthis = -999 'same as waiting
        Else

            If Chr(bReadingRecd(0)) = "R" Then
                blnMore = True
                dblA0Low = convToVolts(getWordFromString2(bReadingRecd, 1))
                dblA180Low = convToVolts(getWordFromString2(bReadingRecd, 3))
                If strProbeType = "V" Then
                    dblB0Low = convToVolts(getWordFromString2(bReadingRecd, 5))
                    dblB180Low = convToVolts(getWordFromString2(bReadingRecd, 7))
                End If
                If strProbeType = "V" Then
                    dblAHigh = applyAPolynomial(dblA0Low)
                    dblALow = applyAPolynomial(dblA180Low)
                    dblBHigh = applyBPolynomial(dblB0Low)
                    dblBLow = applyBPolynomial(dblB180Low)
                Else
                    dblAHigh = applyAPolynomial(dblA0Low)
                    dblALow = applyAPolynomial(dblA180Low)
                End If
                dblAAvg = average(dblA0Low, dblA180Low)
                If strProbeType = "V" Then
                    dblBAvg = average(dblB0Low, dblB180Low)
                End If
                If strProbeType = "V" Then
                    dblAReading = applyAPolynomial(ACrossAxis(dblAAvg, dblBAvg))
                    dblBReading = applyBPolynomial(BCrossAxis(dblBAvg, dblAAvg))
                Else
                    dblAReading = applyAPolynomial(dummyCrossAxis(dblAAvg))
                End If

                dblthis = dblAReading
            End If
        End If
        wait(0.5)

    End Sub

    ''' <summary>
    ''' The bar value is volts times 100, so 12.5 gives 1250; each warning shows once because
    ''' nothing here resets its flag, and a reading clamped to 11.2 always takes the very-low
    ''' branch.
    ''' </summary>
    Private Sub showBattery(ByVal sender As Object, ByVal e As EventArgs)
        If sngBattery >= 11 Then
            pbBattery.Value = sngBattery * 100
        End If

        pbBattery.Visible = True
        If sngBattery <= 11.2 Then
            If Not blnVERYLowShown Then
                MessageBox.Show("WARNING! Battery is close to running out!!")
                blnVERYLowShown = True
            End If
        ElseIf sngBattery <= 11.8 Then
            If Not blnLowShown Then
                MessageBox.Show("Warning! Battery is getting low!")
                blnLowShown = True
            End If
        End If

    End Sub


    Private Sub MenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        startAgain()

    End Sub

    ''' <summary>
    ''' Index 0 or below only disables Read; the combo fill is skipped through blnLoading.
    ''' </summary>
    Private Sub cmbBorehole_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBorehole.SelectedIndexChanged
        If Not blnLoading Then
            If cmbBorehole.SelectedIndex > 0 Then
                strCurrentHole = cmbBorehole.SelectedValue.ToString
                ' A new hole is dated now; reloadReadings replaces this date when a hole is
                ' resumed.
                dtReadingsDate = Now
                strReadingsDate = dateToString(dtReadingsDate)

                blnFirstErr = True
                Label2.Invoke(New EventHandler(AddressOf unSetFaceWarn))

                ' Waits 90 seconds, then polls until two successive A values agree, before the
                ' hole is loaded.
                If blnStableWait Then
                    blnStabilising = True
                    labStableCheck.Visible = True
                    Me.Refresh()
                    wait(90)
                    dblthis = -999 'high value to eliminate chance of constant reading
                    RemoveHandler sPort.DataReceived, AddressOf commReadingsHandler
                    Do While Not waitForStable()
                    Loop
                    labStableCheck.Visible = False

                End If
                ' Set before readBorehole so that its initReadings call offers to resume the hole
                ' once.
                blnStartingHole = True
                readBorehole(strCurrentHole)

                MenuItem5.Enabled = True
                mnuExit.Enabled = True

                ' The B reading controls show only for type V probes.
                If strProbeType = "V" Then
                    labBReading.Visible = True
                    txtB.Visible = True
                    labBface.Visible = True
                Else
                    labBReading.Visible = False
                    txtB.Visible = False
                    labBface.Visible = False
                End If

                btnRead.Enabled = True
                labAFace.Text = ""
                labBface.Text = ""
            Else
                btnRead.Enabled = False

            End If
        End If

    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click

        shutDown()

    End Sub

    ''' <summary>
    ''' The handler is removed before startAgain so no frame reaches this form afterwards.
    ''' </summary>
    Private Sub MenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        RemoveHandler sPort.DataReceived, AddressOf commReadingsHandler
        startAgain()

    End Sub

    ''' <summary>
    ''' The hole to show is passed to FormShow through strHoleToShow.
    ''' </summary>
    Private Sub MnuShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShow.Click

        If strProbeType = "V" Then
            strHoleToShow = strCurrentHole
            Dim frmShow As New FormShow
            frmShow.Show()
        Else
            myBeep()
            MessageBox.Show("You can omly do this for Vertical boreholes")

        End If


    End Sub

    ''' <summary>
    ''' The handler is attached before "D" is sent so the reply is caught; Read stays disabled until
    ''' the frame has been handled.
    ''' </summary>
    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click

        AddHandler sPort.DataReceived, AddressOf commReadingsHandler
        EnableWait()
        Label2.Invoke(New EventHandler(AddressOf unSetFaceWarn))
        btnRead.Enabled = False
        sPort.WriteLine("D")


    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If MessageBox.Show(resMgr.GetString("Sure"), "", _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Hand, _
                MessageBoxDefaultButton.Button1) = DialogResult.Yes Then

            decCurrentDepth = dudBack.Text
            ' Example: reading 7 at depth 27 with interval 0.5, choosing 28.5, gives 7 - (28.5 -
            ' 27) / 0.5 = 4, and reading 4 lies at 30 - 3 * 0.5 = 28.5.
            iCurrentReading = Convert.ToInt16(CDec(txtReading.Text) - (decCurrentDepth - CDec(txtDepth.Text)) / decInterval)
            txtReading.Text = iCurrentReading
            txtDepth.Text = decCurrentDepth
            txtA.Text = ""
            txtB.Text = ""
            MessageBox.Show(resMgr.GetString("Makesure"))
            btnRead.Enabled = True
            ' blnRepeating stops processReading from changing the hole status when an A180 value
            ' is saved.
            blnRepeating = True
            blnFirstErr = True
            Label2.Invoke(New EventHandler(AddressOf unSetFaceWarn))

        End If
        ' Runs even when the user answers No.
        Label2.Invoke(New EventHandler(AddressOf updateDetails))

    End Sub

    Private Sub mnuDownload_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDownload.Click
        setupDumpForm()

    End Sub
End Class
