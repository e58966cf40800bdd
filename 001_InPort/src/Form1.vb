''' <summary>
''' Start form that shows the assembly version, opens the database and then lets the user pick a
''' mode. Menu items and the Go button hand off to MiscRoutines for the user form, the setup form or
''' shutdown. This form is stored in MiscRoutines.frmWelcome before the database opens.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Set to the current culture on load; Nothing until then.
    ''' </summary>
    Public ci As System.Globalization.CultureInfo

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ci = System.Globalization.CultureInfo.CurrentCulture

        Dim aVersion As String = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.Major & "." & _
        System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.Minor & "." & _
        System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.Build

        labVersion.Text = "Version " & aVersion

        ' With no control box the window has no close button, so mnuExit is the exit offered here.
        ControlBox = False
        MinimizeBox = False

        mnuAdmin.Enabled = True
        mnuUser.Enabled = True
        ' Shows the form before the database is opened, so the screen appears during connOpen.
        Show()

        MiscRoutines.frmWelcome = Me

        DataRoutines.connOpen()
        ' The radio buttons are enabled only after connOpen returns without throwing.
        radUser.Enabled = True
        radAdmin.Enabled = True

    End Sub

    Private Sub MenuActionExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        MiscRoutines.shutDown()
    End Sub

    Private Sub MenuModeUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUser.Click
        MiscRoutines.setupUserForm()
    End Sub

    Private Sub MenuModeSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAdmin.Click
        MiscRoutines.setupSetupForm()
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click


        ' Admin is checked first; with neither button checked, the Choosemode resource text is
        ' shown and no form opens.
        If Me.radAdmin.Checked Then
            MiscRoutines.setupSetupForm()
        ElseIf Me.radUser.Checked Then
            MiscRoutines.setupUserForm()
        Else
            MessageBox.Show(MiscRoutines.resMgr.GetString("Choosemode"))
        End If
    End Sub

End Class
