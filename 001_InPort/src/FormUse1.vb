Public Class FormUse1
    Inherits System.Windows.Forms.Form

    Dim iTimes As Short = 0
    Friend iAmax, iAmin, iBmax, iBmin As Short
    Private f As System.IO.StreamWriter
    ''' <summary>
    ''' Load opens the serial link only when commsOpened is False, and shows any failure without
    ''' stopping. It still goes on to contactProbe, so the probe request is sent even after a failed
    ''' open.
    ''' </summary>
    Private Sub FormUse1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.ControlBox = False
        Me.MinimizeBox = False
        MenuItem5.Enabled = True
        cmbSite.Enabled = True
        txtOp.Enabled = True
        Try
            If commsOpened = False Then
                openComms()
            End If
        Catch ex As Exception
            MessageBox.Show("Error - " & ex.Message)
        End Try
        contactProbe()
        ' Begin stays disabled until guiUpdate runs, which happens only after a full calibration
        ' frame has been parsed.
        btnBegin.Enabled = False
        buildSiteList(cmbSite)
        ' With no site in the list SelectedValue is Nothing, and strSiteCode is left as it was.
        If cmbSite.SelectedValue IsNot Nothing Then strSiteCode = cmbSite.SelectedValue.ToString
        ' The readings date is fixed once, when the form loads.
        dtReadingsDate = Now
        strReadingsDate = dateToString(dtReadingsDate)


    End Sub
    ''' <summary>
    ''' guiUpdate runs on the UI thread through Invoke from calsHandler. The LastCalMessage column
    ''' is added before checkCalDate, because checkCalDate selects that column.
    ''' </summary>
    Private Sub guiUpdate(ByVal sender As Object, ByVal e As System.EventArgs)
        MenuItem4.Enabled = True
        MenuItem5.Enabled = True
        Label3.Text = cProbe.ToString
        btnBegin.Enabled = True
        Dim strAlterTable As String = "alter table Calibration add LastCalMessage DateTime"
        commExec(strAlterTable)
        saveCals()
        checkCalDate()
    End Sub

    ''' <summary>
    ''' Takes the probe's reply to "C", the calibration frame of 116 bytes, words big-endian:
    ''' 0 "C"; 1-2 probe number; 3 units, M or E; 4-5 day, 6-7 month, 8-9 year of calibration;
    ''' 10-11 samples; 12-35 AP0-AP5, 36-59 BP0-BP5, 60-83 AC0-AC5, 84-107 BC0-BC5, four bytes
    ''' each as getFromHiLoMed reads them; 108-111 A0Offset, 112-115 B0Offset, as
    ''' get4BytesFromInput reads them. Later frames are the readings, for FormUse2 alone.
    ''' </summary>
    Private Sub calsHandler(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)
        Dim ba(115) As Byte
        ' DataReceived can fire while only part of the frame has arrived. The handler stays
        ' attached and returns, then checks again on the next event until all 116 bytes are
        ' buffered.
        If sPort.BytesToRead < ba.Length Then Exit Sub
        ' The handler is detached before reading, so the frames that follow reach FormUse2's
        ' handling instead of being parsed as calibration.
        RemoveHandler sPort.DataReceived, AddressOf calsHandler
        sPort.Read(ba, 0, ba.Length)
        cProbe = getWordFromString2(ba, 1)
        cUnits = Chr(ba(3))
        ' Date takes year, month, day, so the words are read from offsets 8, 6 and 4 in that
        ' order.
        cCalDate = New Date(getWordFromString2(ba, 8), getWordFromString2(ba, 6), getWordFromString2(ba, 4))
        intSamples = getWordFromString2(ba, 10)
        AP0 = getFromHiLoMed(ba, 12) : AP1 = getFromHiLoMed(ba, 16) : AP2 = getFromHiLoMed(ba, 20) : AP3 = getFromHiLoMed(ba, 24) : AP4 = getFromHiLoMed(ba, 28) : AP5 = getFromHiLoMed(ba, 32)
        BP0 = getFromHiLoMed(ba, 36) : BP1 = getFromHiLoMed(ba, 40) : BP2 = getFromHiLoMed(ba, 44) : BP3 = getFromHiLoMed(ba, 48) : BP4 = getFromHiLoMed(ba, 52) : BP5 = getFromHiLoMed(ba, 56)
        AC0 = getFromHiLoMed(ba, 60) : AC1 = getFromHiLoMed(ba, 64) : AC2 = getFromHiLoMed(ba, 68) : AC3 = getFromHiLoMed(ba, 72) : AC4 = getFromHiLoMed(ba, 76) : AC5 = getFromHiLoMed(ba, 80)
        BC0 = getFromHiLoMed(ba, 84) : BC1 = getFromHiLoMed(ba, 88) : BC2 = getFromHiLoMed(ba, 92) : BC3 = getFromHiLoMed(ba, 96) : BC4 = getFromHiLoMed(ba, 100) : BC5 = getFromHiLoMed(ba, 104)
        A0Offset = get4BytesFromInput(ba, 108)
        B0Offset = get4BytesFromInput(ba, 112)
        ' Serial events arrive off the UI thread, so control updates are marshalled through
        ' Invoke.
        Label3.Invoke(New EventHandler(AddressOf guiUpdate))
    End Sub

    Private Sub contactProbe()

        ' The handler is attached before connReqCals sends the request, so the reply cannot arrive
        ' before anything is listening for it.
        AddHandler sPort.DataReceived, AddressOf calsHandler
        If connReqCals() Then
            EnableWait()
        Else
            myBeep()
            MessageBox.Show(resMgr.GetString("Noprobe"), "", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1)
        End If
    End Sub
    Private Sub checkCalDate()
        Dim dtCalDate As Date
        Dim strQuery As String
        Dim dr As SqlServerCe.SqlCeDataReader
        Try
            strQuery = "select AllowRenewCals from Admin"
            dr = readData(strQuery)
            dr.Read()
            ' Any value other than "Y" leaves renewal disabled.
            blnRenewCals = IIf(dr(0) = "Y", True, False)
            dr.Close()
        Catch ex As SqlServerCe.SqlCeException
            ' Only error number 5 is treated as renewal not allowed. Any other database error is
            ' replaced by a generic exception.
            If Err.Number = 5 Then
                blnRenewCals = False
            Else
                Throw New Exception("Error in database - problem checking cal date.")
            End If
        End Try
        strQuery = "select CalDate,LastCalMessage from Calibration where ProbeNo=" & cProbe
        dr = readData(strQuery)
        dr.Read()
        dtCalDate = dr.GetDateTime(0)
        Dim dtLastCalMessage As Date
        If Not dr.IsDBNull(1) Then
            dtLastCalMessage = dr.GetDateTime(1)
            dr.Close()
            ' A warning needs both conditions to hold. For example, a calibration 400 days old
            ' with the last message 3 days ago shows nothing; once the last message is 7 days old,
            ' it warns.
            If DateDiff(DateInterval.Day, dtCalDate, Now) > 365 And DateDiff(DateInterval.Day, dtLastCalMessage, Now) >= 7 Then
                ' When renewal is allowed, answering Yes resets CalDate for this probe only.
                ' LastCalMessage is not stamped in this branch.
                If blnRenewCals Then
                    If MessageBox.Show(resMgr.GetString("Caldate") & "Do you want to renew your calibration?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        strQuery = "Update calibration set caldate=getdate() where ProbeNo=" & cProbe
                        commExec(strQuery)
                    End If
                Else
                    MessageBox.Show(resMgr.GetString("Caldate"))
                    ' With no where clause, this stamps LastCalMessage on every Calibration row.
                    Dim strUpdate = "update calibration set lastCalMessage = getdate()"
                    commExec(strUpdate)
                End If
            End If
        Else
            ' When LastCalMessage is null, no warning is shown on this run. The column is only
            ' stamped so later runs have a date to compare against.
            dr.Close()
            Dim strUpdate = "update calibration set lastCalMessage = getdate()"
            commExec(strUpdate)
        End If
        dr.Close()
    End Sub

    Private Sub cmbSite_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSite.SelectedIndexChanged
        ' This assumes the list has a selected value; unlike in Load, Nothing is not checked here.
        strSiteCode = cmbSite.SelectedValue.ToString
    End Sub

    Private Sub btnBegin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBegin.Click
        ' The wait option and the operator name go into shared state before FormUse2 opens.
        If chkWait.Checked = True Then
            blnStableWait = True
        Else
            blnStableWait = False
        End If
        strOperator = txtOp.Text
        frmUse2.Show()
    End Sub

    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        shutDown()
    End Sub

    Private Sub MenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        startAgain()
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        ' MenuItem4 reuses the Begin handler. guiUpdate enables it at the same time as the button.
        btnBegin_Click(Me, New System.EventArgs())
    End Sub

End Class
