Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FormSet2
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSet2))
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbBorehole = New System.Windows.Forms.ComboBox
        Me.txtStart = New System.Windows.Forms.TextBox
        Me.txtEnd = New System.Windows.Forms.TextBox
        Me.dudInt = New System.Windows.Forms.DomainUpDown
        Me.dudUnits = New System.Windows.Forms.DomainUpDown
        Me.cmbType = New System.Windows.Forms.ComboBox
        Me.txtA0Dir = New System.Windows.Forms.TextBox
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuAdmin = New System.Windows.Forms.MenuItem
        Me.mnuUser = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuShow = New System.Windows.Forms.MenuItem
        Me.mnuBack = New System.Windows.Forms.MenuItem
        Me.mnuRestart = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.btnAmend = New System.Windows.Forms.Button
        Me.txtBorehole = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'cmbBorehole
        '
        resources.ApplyResources(Me.cmbBorehole, "cmbBorehole")
        Me.cmbBorehole.Name = "cmbBorehole"
        '
        'txtStart
        '
        resources.ApplyResources(Me.txtStart, "txtStart")
        Me.txtStart.Name = "txtStart"
        '
        'txtEnd
        '
        resources.ApplyResources(Me.txtEnd, "txtEnd")
        Me.txtEnd.Name = "txtEnd"
        '
        'dudInt
        '
        resources.ApplyResources(Me.dudInt, "dudInt")
        Me.dudInt.Name = "dudInt"
        '
        'dudUnits
        '
        Me.dudUnits.Items.Add(resources.GetString("dudUnits.Items"))
        Me.dudUnits.Items.Add(resources.GetString("dudUnits.Items1"))
        resources.ApplyResources(Me.dudUnits, "dudUnits")
        Me.dudUnits.Name = "dudUnits"
        '
        'cmbType
        '
        resources.ApplyResources(Me.cmbType, "cmbType")
        Me.cmbType.Name = "cmbType"
        '
        'txtA0Dir
        '
        resources.ApplyResources(Me.txtA0Dir, "txtA0Dir")
        Me.txtA0Dir.Name = "txtA0Dir"
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        '
        'btnDelete
        '
        Me.btnDelete.BackColor = System.Drawing.Color.Tomato
        Me.btnDelete.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Name = "btnDelete"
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
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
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
        Me.MenuItem2.MenuItems.Add(Me.mnuShow)
        Me.MenuItem2.MenuItems.Add(Me.mnuBack)
        Me.MenuItem2.MenuItems.Add(Me.mnuRestart)
        Me.MenuItem2.MenuItems.Add(Me.mnuExit)
        resources.ApplyResources(Me.MenuItem2, "MenuItem2")
        '
        'mnuShow
        '
        resources.ApplyResources(Me.mnuShow, "mnuShow")
        '
        'mnuBack
        '
        resources.ApplyResources(Me.mnuBack, "mnuBack")
        '
        'mnuRestart
        '
        resources.ApplyResources(Me.mnuRestart, "mnuRestart")
        '
        'mnuExit
        '
        resources.ApplyResources(Me.mnuExit, "mnuExit")
        '
        'btnAmend
        '
        resources.ApplyResources(Me.btnAmend, "btnAmend")
        Me.btnAmend.Name = "btnAmend"
        '
        'txtBorehole
        '
        resources.ApplyResources(Me.txtBorehole, "txtBorehole")
        Me.txtBorehole.Name = "txtBorehole"
        '
        'FormSet2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.cmbBorehole)
        Me.Controls.Add(Me.txtBorehole)
        Me.Controls.Add(Me.btnAmend)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.txtA0Dir)
        Me.Controls.Add(Me.cmbType)
        Me.Controls.Add(Me.dudUnits)
        Me.Controls.Add(Me.dudInt)
        Me.Controls.Add(Me.txtEnd)
        Me.Controls.Add(Me.txtStart)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label5)
        Me.KeyPreview = True
        Me.Menu = Me.mainMenu1
        Me.Name = "FormSet2"
        Me.ResumeLayout(False)

    End Sub
#End Region
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbBorehole As System.Windows.Forms.ComboBox
    Friend WithEvents txtStart As System.Windows.Forms.TextBox
    Friend WithEvents txtEnd As System.Windows.Forms.TextBox
    Friend WithEvents dudInt As System.Windows.Forms.DomainUpDown
    Friend WithEvents dudUnits As System.Windows.Forms.DomainUpDown
    Friend WithEvents cmbType As System.Windows.Forms.ComboBox
    Friend WithEvents txtA0Dir As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAdmin As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUser As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents btnAmend As System.Windows.Forms.Button
    Friend WithEvents txtBorehole As System.Windows.Forms.TextBox
    Friend WithEvents mnuBack As System.Windows.Forms.MenuItem
    Friend WithEvents mnuShow As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRestart As System.Windows.Forms.MenuItem
End Class
