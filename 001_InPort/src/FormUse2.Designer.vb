<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormUse2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents txtDepth As System.Windows.Forms.TextBox
    Friend WithEvents cmbBorehole As System.Windows.Forms.ComboBox
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents txtA As System.Windows.Forms.TextBox
    Friend WithEvents txtB As System.Windows.Forms.TextBox
    Friend WithEvents labAFace As System.Windows.Forms.Label
    Friend WithEvents labBface As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents labDir As System.Windows.Forms.Label
    Friend WithEvents txtReading As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents dudBack As System.Windows.Forms.DomainUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents labBReading As System.Windows.Forms.Label
    Friend WithEvents labCheck As System.Windows.Forms.Label
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuShow As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents radA0 As System.Windows.Forms.RadioButton
    Friend WithEvents radA180 As System.Windows.Forms.RadioButton
    Friend WithEvents mnuDownload As System.Windows.Forms.MenuItem
    Friend WithEvents panDepth As System.Windows.Forms.Panel
    Friend WithEvents labStableCheck As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents pbBattery As System.Windows.Forms.ProgressBar

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormUse2))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuShow = New System.Windows.Forms.MenuItem
        Me.mnuDownload = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.txtDepth = New System.Windows.Forms.TextBox
        Me.cmbBorehole = New System.Windows.Forms.ComboBox
        Me.btnRead = New System.Windows.Forms.Button
        Me.txtA = New System.Windows.Forms.TextBox
        Me.txtB = New System.Windows.Forms.TextBox
        Me.labAFace = New System.Windows.Forms.Label
        Me.labBface = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.labDir = New System.Windows.Forms.Label
        Me.txtReading = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnBack = New System.Windows.Forms.Button
        Me.dudBack = New System.Windows.Forms.DomainUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.labBReading = New System.Windows.Forms.Label
        Me.labCheck = New System.Windows.Forms.Label
        Me.radA0 = New System.Windows.Forms.RadioButton
        Me.radA180 = New System.Windows.Forms.RadioButton
        Me.panDepth = New System.Windows.Forms.Panel
        Me.labStableCheck = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.pbBattery = New System.Windows.Forms.ProgressBar
        Me.panDepth.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.MenuItem5)
        '
        'MenuItem5
        '
        resources.ApplyResources(Me.MenuItem5, "MenuItem5")
        Me.MenuItem5.MenuItems.Add(Me.mnuShow)
        Me.MenuItem5.MenuItems.Add(Me.mnuDownload)
        Me.MenuItem5.MenuItems.Add(Me.MenuItem9)
        Me.MenuItem5.MenuItems.Add(Me.mnuExit)
        '
        'mnuShow
        '
        resources.ApplyResources(Me.mnuShow, "mnuShow")
        '
        'mnuDownload
        '
        resources.ApplyResources(Me.mnuDownload, "mnuDownload")
        '
        'MenuItem9
        '
        resources.ApplyResources(Me.MenuItem9, "MenuItem9")
        '
        'mnuExit
        '
        resources.ApplyResources(Me.mnuExit, "mnuExit")
        '
        'txtDepth
        '
        resources.ApplyResources(Me.txtDepth, "txtDepth")
        Me.txtDepth.Name = "txtDepth"
        Me.txtDepth.ReadOnly = True
        '
        'cmbBorehole
        '
        resources.ApplyResources(Me.cmbBorehole, "cmbBorehole")
        Me.cmbBorehole.Name = "cmbBorehole"
        '
        'btnRead
        '
        resources.ApplyResources(Me.btnRead, "btnRead")
        Me.btnRead.Name = "btnRead"
        '
        'txtA
        '
        resources.ApplyResources(Me.txtA, "txtA")
        Me.txtA.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.txtA.Name = "txtA"
        Me.txtA.ReadOnly = True
        '
        'txtB
        '
        resources.ApplyResources(Me.txtB, "txtB")
        Me.txtB.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.txtB.Name = "txtB"
        Me.txtB.ReadOnly = True
        '
        'labAFace
        '
        resources.ApplyResources(Me.labAFace, "labAFace")
        Me.labAFace.Name = "labAFace"
        '
        'labBface
        '
        resources.ApplyResources(Me.labBface, "labBface")
        Me.labBface.Name = "labBface"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'labDir
        '
        resources.ApplyResources(Me.labDir, "labDir")
        Me.labDir.Name = "labDir"
        '
        'txtReading
        '
        resources.ApplyResources(Me.txtReading, "txtReading")
        Me.txtReading.Name = "txtReading"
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
        'btnBack
        '
        resources.ApplyResources(Me.btnBack, "btnBack")
        Me.btnBack.Name = "btnBack"
        '
        'dudBack
        '
        resources.ApplyResources(Me.dudBack, "dudBack")
        Me.dudBack.Name = "dudBack"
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
        'labBReading
        '
        resources.ApplyResources(Me.labBReading, "labBReading")
        Me.labBReading.Name = "labBReading"
        '
        'labCheck
        '
        resources.ApplyResources(Me.labCheck, "labCheck")
        Me.labCheck.Name = "labCheck"
        '
        'radA0
        '
        resources.ApplyResources(Me.radA0, "radA0")
        Me.radA0.Name = "radA0"
        '
        'radA180
        '
        resources.ApplyResources(Me.radA180, "radA180")
        Me.radA180.Name = "radA180"
        '
        'panDepth
        '
        resources.ApplyResources(Me.panDepth, "panDepth")
        Me.panDepth.BackColor = System.Drawing.Color.White
        Me.panDepth.Controls.Add(Me.txtDepth)
        Me.panDepth.Name = "panDepth"
        '
        'labStableCheck
        '
        resources.ApplyResources(Me.labStableCheck, "labStableCheck")
        Me.labStableCheck.Name = "labStableCheck"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'pbBattery
        '
        resources.ApplyResources(Me.pbBattery, "pbBattery")
        Me.pbBattery.Maximum = 1350
        Me.pbBattery.Minimum = 1100
        Me.pbBattery.Name = "pbBattery"
        Me.pbBattery.Value = 1100
        '
        'FormUse2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.pbBattery)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.labStableCheck)
        Me.Controls.Add(Me.panDepth)
        Me.Controls.Add(Me.radA180)
        Me.Controls.Add(Me.radA0)
        Me.Controls.Add(Me.labCheck)
        Me.Controls.Add(Me.labBReading)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.dudBack)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.cmbBorehole)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtReading)
        Me.Controls.Add(Me.labDir)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.labBface)
        Me.Controls.Add(Me.labAFace)
        Me.Controls.Add(Me.txtB)
        Me.Controls.Add(Me.txtA)
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.Label4)
        Me.Menu = Me.mainMenu1
        Me.Name = "FormUse2"
        Me.panDepth.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
