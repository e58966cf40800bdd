<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDump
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDump))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuRestart = New System.Windows.Forms.MenuItem()
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbSite = New System.Windows.Forms.ComboBox()
        Me.radAll = New System.Windows.Forms.RadioButton()
        Me.radNew = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.labDone1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.radYesAll = New System.Windows.Forms.RadioButton()
        Me.radYesDL = New System.Windows.Forms.RadioButton()
        Me.radNo = New System.Windows.Forms.RadioButton()
        Me.btnDel = New System.Windows.Forms.Button()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.MenuItem1)
        resources.ApplyResources(Me.MenuItem1, "MenuItem1")
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.Add(Me.mnuRestart)
        Me.MenuItem1.MenuItems.Add(Me.mnuExit)
        '
        'mnuRestart
        '
        resources.ApplyResources(Me.mnuRestart, "mnuRestart")
        '
        'mnuExit
        '
        resources.ApplyResources(Me.mnuExit, "mnuExit")
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'cmbSite
        '
        resources.ApplyResources(Me.cmbSite, "cmbSite")
        Me.cmbSite.Name = "cmbSite"
        '
        'radAll
        '
        resources.ApplyResources(Me.radAll, "radAll")
        Me.radAll.Name = "radAll"
        '
        'radNew
        '
        resources.ApplyResources(Me.radNew, "radNew")
        Me.radNew.Name = "radNew"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'labDone1
        '
        resources.ApplyResources(Me.labDone1, "labDone1")
        Me.labDone1.ForeColor = System.Drawing.Color.ForestGreen
        Me.labDone1.Name = "labDone1"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.radYesAll)
        Me.Panel1.Controls.Add(Me.radYesDL)
        Me.Panel1.Controls.Add(Me.radNo)
        Me.Panel1.Name = "Panel1"
        '
        'radYesAll
        '
        resources.ApplyResources(Me.radYesAll, "radYesAll")
        Me.radYesAll.Name = "radYesAll"
        '
        'radYesDL
        '
        resources.ApplyResources(Me.radYesDL, "radYesDL")
        Me.radYesDL.Name = "radYesDL"
        '
        'radNo
        '
        resources.ApplyResources(Me.radNo, "radNo")
        Me.radNo.Name = "radNo"
        '
        'btnDel
        '
        resources.ApplyResources(Me.btnDel, "btnDel")
        Me.btnDel.Name = "btnDel"
        '
        'btnStart
        '
        resources.ApplyResources(Me.btnStart, "btnStart")
        Me.btnStart.Name = "btnStart"
        '
        'FormDump
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.btnDel)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.radNew)
        Me.Controls.Add(Me.radAll)
        Me.Controls.Add(Me.cmbSite)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.labDone1)
        Me.Menu = Me.mainMenu1
        Me.Name = "FormDump"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbSite As System.Windows.Forms.ComboBox
    Friend WithEvents radAll As System.Windows.Forms.RadioButton
    Friend WithEvents radNew As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents labDone1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents radYesAll As System.Windows.Forms.RadioButton
    Friend WithEvents radYesDL As System.Windows.Forms.RadioButton
    Friend WithEvents radNo As System.Windows.Forms.RadioButton
    Friend WithEvents btnDel As System.Windows.Forms.Button
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRestart As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
End Class
