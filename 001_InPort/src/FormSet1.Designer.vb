<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSet1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSet1))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuAdmin = New System.Windows.Forms.MenuItem
        Me.mnuUser = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuRegFob = New System.Windows.Forms.MenuItem
        Me.mnuDLoad = New System.Windows.Forms.MenuItem
        Me.mnuRestart = New System.Windows.Forms.MenuItem
        Me.mnuDeleteSite = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.radNew = New System.Windows.Forms.RadioButton
        Me.radChange = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.labNewSite = New System.Windows.Forms.Label
        Me.txtSiteCode = New System.Windows.Forms.TextBox
        Me.labChangeSite = New System.Windows.Forms.Label
        Me.cmbSite = New System.Windows.Forms.ComboBox
        Me.txtSiteName = New System.Windows.Forms.TextBox
        Me.txtOp = New System.Windows.Forms.TextBox
        Me.txtBoreholes = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnSetSave = New System.Windows.Forms.Button
        Me.txtFobMess = New System.Windows.Forms.TextBox
        Me.txtFobMess2 = New System.Windows.Forms.TextBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnRead = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.mainMenu1.MenuItems.Add(Me.MenuItem2)
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.Add(Me.mnuAdmin)
        Me.MenuItem1.MenuItems.Add(Me.mnuUser)
        resources.ApplyResources(Me.MenuItem1, "MenuItem1")
        '
        'mnuAdmin
        '
        resources.ApplyResources(Me.mnuAdmin, "mnuAdmin")
        '
        'mnuUser
        '
        resources.ApplyResources(Me.mnuUser, "mnuUser")
        '
        'MenuItem2
        '
        Me.MenuItem2.MenuItems.Add(Me.mnuRegFob)
        Me.MenuItem2.MenuItems.Add(Me.mnuDLoad)
        Me.MenuItem2.MenuItems.Add(Me.mnuRestart)
        Me.MenuItem2.MenuItems.Add(Me.mnuDeleteSite)
        Me.MenuItem2.MenuItems.Add(Me.mnuExit)
        resources.ApplyResources(Me.MenuItem2, "MenuItem2")
        '
        'mnuRegFob
        '
        resources.ApplyResources(Me.mnuRegFob, "mnuRegFob")
        '
        'mnuDLoad
        '
        resources.ApplyResources(Me.mnuDLoad, "mnuDLoad")
        '
        'mnuRestart
        '
        resources.ApplyResources(Me.mnuRestart, "mnuRestart")
        '
        'mnuDeleteSite
        '
        resources.ApplyResources(Me.mnuDeleteSite, "mnuDeleteSite")
        '
        'mnuExit
        '
        resources.ApplyResources(Me.mnuExit, "mnuExit")
        '
        'radNew
        '
        resources.ApplyResources(Me.radNew, "radNew")
        Me.radNew.Name = "radNew"
        '
        'radChange
        '
        resources.ApplyResources(Me.radChange, "radChange")
        Me.radChange.ForeColor = System.Drawing.Color.Black
        Me.radChange.Name = "radChange"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'labNewSite
        '
        resources.ApplyResources(Me.labNewSite, "labNewSite")
        Me.labNewSite.Name = "labNewSite"
        '
        'txtSiteCode
        '
        resources.ApplyResources(Me.txtSiteCode, "txtSiteCode")
        Me.txtSiteCode.Name = "txtSiteCode"
        '
        'labChangeSite
        '
        resources.ApplyResources(Me.labChangeSite, "labChangeSite")
        Me.labChangeSite.Name = "labChangeSite"
        '
        'cmbSite
        '
        resources.ApplyResources(Me.cmbSite, "cmbSite")
        Me.cmbSite.Name = "cmbSite"
        '
        'txtSiteName
        '
        resources.ApplyResources(Me.txtSiteName, "txtSiteName")
        Me.txtSiteName.Name = "txtSiteName"
        '
        'txtOp
        '
        resources.ApplyResources(Me.txtOp, "txtOp")
        Me.txtOp.Name = "txtOp"
        '
        'txtBoreholes
        '
        resources.ApplyResources(Me.txtBoreholes, "txtBoreholes")
        Me.txtBoreholes.Name = "txtBoreholes"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'btnSetSave
        '
        resources.ApplyResources(Me.btnSetSave, "btnSetSave")
        Me.btnSetSave.Name = "btnSetSave"
        '
        'txtFobMess
        '
        Me.txtFobMess.BackColor = System.Drawing.Color.MediumBlue
        resources.ApplyResources(Me.txtFobMess, "txtFobMess")
        Me.txtFobMess.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.txtFobMess.Name = "txtFobMess"
        '
        'txtFobMess2
        '
        Me.txtFobMess2.BackColor = System.Drawing.Color.MediumBlue
        resources.ApplyResources(Me.txtFobMess2, "txtFobMess2")
        Me.txtFobMess2.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.txtFobMess2.Name = "txtFobMess2"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'btnRead
        '
        resources.ApplyResources(Me.btnRead, "btnRead")
        Me.btnRead.Name = "btnRead"
        '
        'FormSet1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtFobMess2)
        Me.Controls.Add(Me.txtFobMess)
        Me.Controls.Add(Me.btnSetSave)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtBoreholes)
        Me.Controls.Add(Me.txtOp)
        Me.Controls.Add(Me.txtSiteName)
        Me.Controls.Add(Me.cmbSite)
        Me.Controls.Add(Me.labChangeSite)
        Me.Controls.Add(Me.txtSiteCode)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.radChange)
        Me.Controls.Add(Me.radNew)
        Me.Controls.Add(Me.labNewSite)
        Me.Menu = Me.mainMenu1
        Me.Name = "FormSet1"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents radNew As System.Windows.Forms.RadioButton
    Friend WithEvents radChange As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents labNewSite As System.Windows.Forms.Label
    Friend WithEvents txtSiteCode As System.Windows.Forms.TextBox
    Friend WithEvents labChangeSite As System.Windows.Forms.Label
    Friend WithEvents cmbSite As System.Windows.Forms.ComboBox
    Friend WithEvents txtSiteName As System.Windows.Forms.TextBox
    Friend WithEvents txtOp As System.Windows.Forms.TextBox
    Friend WithEvents txtBoreholes As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnSetSave As System.Windows.Forms.Button
    Friend WithEvents txtFobMess As System.Windows.Forms.TextBox
    Friend WithEvents txtFobMess2 As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAdmin As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUser As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRegFob As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDLoad As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteSite As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRestart As System.Windows.Forms.MenuItem
    Friend WithEvents btnRead As System.Windows.Forms.Button
End Class
