''' <summary>
''' Lets the user pick a site, download that site's readings (all or only new ones), and then delete
''' readings. On load it fills the site combo and reselects the saved site code. Every selection
''' change copies the chosen value into strSiteCode and shows the download controls again. A
''' finished download hides those controls until another site is chosen, then asks about deleting;
''' the deletion itself runs from its own button.
''' </summary>
Public Class FormDump


    Private Sub FormDump_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ControlBox = False
        Me.MinimizeBox = False
        Dim i As Short, ind As Short

        labDone1.Visible = False  ' just to be safe

        buildSiteList(cmbSite)

        ind = -1
        ' Each selection below runs cmbSite_SelectedIndexChanged, which moves strSiteCode.
        Dim strCurrent As String = strSiteCode

        ' Try each entry until its value matches the saved code; if none match, ind stays -1.
        For i = 0 To cmbSite.Items.Count - 1

            cmbSite.SelectedIndex = i       ' index selected

            If cmbSite.SelectedValue = strCurrent Then
                ind = i
                Exit For
            End If

        Next i

        ' An unknown or empty saved code falls back to the first site.
        If ind = -1 Then
            ind = 0
        End If

        cmbSite.SelectedIndex = ind       ' index selected
        ' Set explicitly because selecting the index the loop already stopped on changes nothing
        ' and raises no event.
        strSiteCode = cmbSite.SelectedValue.ToString

    End Sub


    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        If radAll.Checked = True Or radNew.Checked = True Then      ' can download

            If radAll.Checked = True Then
                downloadReadings("ALL")
            Else
                downloadReadings("NEW")
            End If

            btnStart.Visible = False
            radAll.Visible = False
            radNew.Visible = False

            myBeep()
            labDone1.Text = resMgr.GetString("Dloaded")     ' "Download complete"
            labDone1.Visible = True
            Me.Refresh()

            ' Pauses so the done label is seen before the delete prompt covers it.
            wait(1.5)

            ' No is the default button, so pressing Enter does not lead on to deleting.
            If MessageBox.Show(resMgr.GetString("Delquestion"), ("Delete?"), _
            MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
            MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                labDone1.Text = resMgr.GetString("Delchoose")
            End If


        Else        ' must make choice

            MessageBox.Show(resMgr.GetString("Allordownloaded"))

        End If

    End Sub

    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        ' With neither option checked, nothing is deleted.
        If radYesAll.Checked = True Then
            deleteReadings("ALL")
        ElseIf radYesDL.Checked = True Then
            deleteReadings("DL")
        Else
            myBeep()
            MessageBox.Show("You must choose 'All' or 'Downloaded' to delete readings")
        End If

    End Sub

    ''' <summary>
    ''' Choosing any site hides the old done label and allows a new download.
    ''' </summary>
    Private Sub cmbSite_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSite.SelectedIndexChanged
        strSiteCode = cmbSite.SelectedValue.ToString
        labDone1.Visible = False
        btnStart.Visible = True
        radAll.Visible = True
        radNew.Visible = True
    End Sub


    Private Sub MenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        shutDown()
    End Sub

    Private Sub MnuRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRestart.Click
        startAgain()
    End Sub

End Class
