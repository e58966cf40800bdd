Public Class FormUse1
    Inherits System.Windows.Forms.Form

    Dim iTimes As Short = 0
    Friend iAmax, iAmin, iBmax, iBmin As Short
    Private f As System.IO.StreamWriter
    Private Sub Form5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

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
        ' Stays disabled until guiUpdate runs.
        btnBegin.Enabled = False
        buildSiteList(cmbSite)
        ' Needs buildSiteList to leave a site selected; with an empty list SelectedValue is
        ' Nothing.
        strSiteCode = cmbSite.SelectedValue.ToString
        dtReadingsDate = Now
        strReadingsDate = dateToString(dtReadingsDate)


    End Sub
    Private Sub guiUpdate(ByVal sender As Object, ByVal e As System.EventArgs)
        MenuItem4.Enabled = True
        MenuItem5.Enabled = True
        Label3.Text = cProbe.ToString
        btnBegin.Enabled = True
        ' Adds the LastCalMessage column that checkCalDate reads, before saveCals runs.
        Dim strAlterTable As String = "alter table Calibration add LastCalMessage DateTime"
        commExec(strAlterTable)
        saveCals()
    End Sub

    Private Sub contactProbe()

        ' The handler is attached before the request, so a reply that arrives at once is still
        ' handled.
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
            blnRenewCals = IIf(dr(0) = "Y", True, False)
            dr.Close()
        Catch ex As SqlServerCe.SqlCeException
            ' Only error number 5 falls back to not allowing renewal; any other database error
            ' stops the check.
            If Err.Number = 5 Then
                blnRenewCals = False
            Else
                Throw New Exception("Error in database - problem checking cal date.")
            End If
        End Try
        strQuery = "select CalDate,LastCalMessage from Calibration where ProbeNo=" & CInt(cProbe)
        dr = readData(strQuery)
        dr.Read()
        dtCalDate = dr.GetDateTime(0)
        Dim dtLastCalMessage As Date
        ' With no LastCalMessage yet, no warning is shown; the date is only stamped, so the 7-day
        ' gap counts from this run.
        If Not dr.IsDBNull(1) Then
            dtLastCalMessage = dr.GetDateTime(1)
            dr.Close()
            ' Warns only when calibration is more than 365 days old and the last warning was at
            ' least 7 days ago. For example, a calibration 400 days old last warned 3 days ago
            ' shows nothing.
            If DateDiff(DateInterval.Day, dtCalDate, Now) > 365 And DateDiff(DateInterval.Day, dtLastCalMessage, Now) >= 7 Then
                If blnRenewCals Then
                    ' No is the default button. This branch never updates LastCalMessage, so
                    ' declining asks again at the next check.
                    If MessageBox.Show(resMgr.GetString("Caldate") & "Do you want to renew your calibration?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        strQuery = "Update calibration set caldate=getdate() where ProbeNo=" & CInt(cProbe)
                        commExec(strQuery)
                    End If
                Else
                    MessageBox.Show(resMgr.GetString("Caldate"))
                    Dim strUpdate = "update calibration set lastCalMessage = getdate()"
                    commExec(strUpdate)
                End If
            End If
        Else
            dr.Close()
            Dim strUpdate = "update calibration set lastCalMessage = getdate()"
            commExec(strUpdate)
        End If
        dr.Close()
    End Sub

    Private Sub cmbSite_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSite.SelectedIndexChanged
        strSiteCode = cmbSite.SelectedValue.ToString
    End Sub

    Private Sub btnBegin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBegin.Click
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
        btnBegin_Click(Me, New System.EventArgs())
    End Sub

End Class
