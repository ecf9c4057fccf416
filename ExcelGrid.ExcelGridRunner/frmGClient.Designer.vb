Partial Class frmGClient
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

    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdRun As System.Windows.Forms.Button
    Friend WithEvents lblInputExec As System.Windows.Forms.Label
    Friend WithEvents txtInputExec As System.Windows.Forms.TextBox
    Friend WithEvents cmdSelExecutable As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtInput As System.Windows.Forms.TextBox
    Friend WithEvents txtOutput As System.Windows.Forms.TextBox
    Friend WithEvents cmdInputSel As System.Windows.Forms.Button
    Friend WithEvents cmdOutputSel As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents radParam As System.Windows.Forms.RadioButton
    Friend WithEvents radFile As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents radRow As System.Windows.Forms.RadioButton
    Friend WithEvents radColumn As System.Windows.Forms.RadioButton
    Friend WithEvents lv As System.Windows.Forms.ListView
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdAddMapping As System.Windows.Forms.Button
    Friend WithEvents openfilDlg As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cmdEditMapping As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents ch1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ch2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ch3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents tab1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents grpServers As System.Windows.Forms.GroupBox
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents txtPORT As System.Windows.Forms.TextBox
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents radAlchemi As System.Windows.Forms.RadioButton
    Friend WithEvents radGridbus As System.Windows.Forms.RadioButton
    Friend WithEvents cmdAddOPF As System.Windows.Forms.Button
    Friend WithEvents lvOP As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmdRemOPF As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdRun = New System.Windows.Forms.Button
        Me.lblInputExec = New System.Windows.Forms.Label
        Me.txtInputExec = New System.Windows.Forms.TextBox
        Me.cmdSelExecutable = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtInput = New System.Windows.Forms.TextBox
        Me.txtOutput = New System.Windows.Forms.TextBox
        Me.cmdInputSel = New System.Windows.Forms.Button
        Me.cmdOutputSel = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.radParam = New System.Windows.Forms.RadioButton
        Me.radFile = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.radRow = New System.Windows.Forms.RadioButton
        Me.radColumn = New System.Windows.Forms.RadioButton
        Me.lv = New System.Windows.Forms.ListView
        Me.ch1 = New System.Windows.Forms.ColumnHeader
        Me.ch2 = New System.Windows.Forms.ColumnHeader
        Me.ch3 = New System.Windows.Forms.ColumnHeader
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdAddMapping = New System.Windows.Forms.Button
        Me.openfilDlg = New System.Windows.Forms.OpenFileDialog
        Me.cmdEditMapping = New System.Windows.Forms.Button
        Me.cmdRemove = New System.Windows.Forms.Button
        Me.tab1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.cmdRemOPF = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.cmdAddOPF = New System.Windows.Forms.Button
        Me.lvOP = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.grpServers = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtUsername = New System.Windows.Forms.TextBox
        Me.txtPORT = New System.Windows.Forms.TextBox
        Me.txtServer = New System.Windows.Forms.TextBox
        Me.radGridbus = New System.Windows.Forms.RadioButton
        Me.radAlchemi = New System.Windows.Forms.RadioButton
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.tab1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.grpServers.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdRun
        '
        Me.cmdRun.Location = New System.Drawing.Point(352, 464)
        Me.cmdRun.Name = "cmdRun"
        Me.cmdRun.TabIndex = 0
        Me.cmdRun.Text = "Run"
        '
        'lblInputExec
        '
        Me.lblInputExec.Location = New System.Drawing.Point(8, 8)
        Me.lblInputExec.Name = "lblInputExec"
        Me.lblInputExec.Size = New System.Drawing.Size(120, 16)
        Me.lblInputExec.TabIndex = 1
        Me.lblInputExec.Text = "Input Executable Cell"
        '
        'txtInputExec
        '
        Me.txtInputExec.HideSelection = False
        Me.txtInputExec.Location = New System.Drawing.Point(160, 8)
        Me.txtInputExec.Name = "txtInputExec"
        Me.txtInputExec.Size = New System.Drawing.Size(72, 20)
        Me.txtInputExec.TabIndex = 2
        Me.txtInputExec.Text = "A1"
        Me.txtInputExec.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cmdSelExecutable
        '
        Me.cmdSelExecutable.Location = New System.Drawing.Point(224, 8)
        Me.cmdSelExecutable.Name = "cmdSelExecutable"
        Me.cmdSelExecutable.Size = New System.Drawing.Size(24, 20)
        Me.cmdSelExecutable.TabIndex = 3
        Me.cmdSelExecutable.Text = "..."
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 177)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Select Input Cell Range"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(256, 178)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Select Output Cell Range"
        '
        'txtInput
        '
        Me.txtInput.HideSelection = False
        Me.txtInput.Location = New System.Drawing.Point(144, 176)
        Me.txtInput.Name = "txtInput"
        Me.txtInput.Size = New System.Drawing.Size(72, 20)
        Me.txtInput.TabIndex = 6
        Me.txtInput.Text = "A2"
        Me.txtInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtOutput
        '
        Me.txtOutput.HideSelection = False
        Me.txtOutput.Location = New System.Drawing.Point(400, 176)
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.Size = New System.Drawing.Size(72, 20)
        Me.txtOutput.TabIndex = 7
        Me.txtOutput.Text = "A3"
        Me.txtOutput.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cmdInputSel
        '
        Me.cmdInputSel.Location = New System.Drawing.Point(216, 176)
        Me.cmdInputSel.Name = "cmdInputSel"
        Me.cmdInputSel.Size = New System.Drawing.Size(24, 20)
        Me.cmdInputSel.TabIndex = 11
        Me.cmdInputSel.Text = "..."
        '
        'cmdOutputSel
        '
        Me.cmdOutputSel.Location = New System.Drawing.Point(472, 176)
        Me.cmdOutputSel.Name = "cmdOutputSel"
        Me.cmdOutputSel.Size = New System.Drawing.Size(24, 20)
        Me.cmdOutputSel.TabIndex = 12
        Me.cmdOutputSel.Text = "..."
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(432, 464)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "Cancel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.radParam)
        Me.GroupBox1.Controls.Add(Me.radFile)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 208)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(240, 48)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Input Type"
        '
        'radParam
        '
        Me.radParam.Checked = True
        Me.radParam.Location = New System.Drawing.Point(128, 16)
        Me.radParam.Name = "radParam"
        Me.radParam.Size = New System.Drawing.Size(88, 24)
        Me.radParam.TabIndex = 12
        Me.radParam.TabStop = True
        Me.radParam.Text = "Parameter"
        '
        'radFile
        '
        Me.radFile.Enabled = False
        Me.radFile.Location = New System.Drawing.Point(64, 16)
        Me.radFile.Name = "radFile"
        Me.radFile.Size = New System.Drawing.Size(48, 24)
        Me.radFile.TabIndex = 11
        Me.radFile.Text = "File"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.radRow)
        Me.GroupBox2.Controls.Add(Me.radColumn)
        Me.GroupBox2.Location = New System.Drawing.Point(256, 208)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(240, 48)
        Me.GroupBox2.TabIndex = 16
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Create New Job For  Each:"
        '
        'radRow
        '
        Me.radRow.Checked = True
        Me.radRow.Location = New System.Drawing.Point(80, 16)
        Me.radRow.Name = "radRow"
        Me.radRow.Size = New System.Drawing.Size(48, 24)
        Me.radRow.TabIndex = 1
        Me.radRow.TabStop = True
        Me.radRow.Text = "Row"
        '
        'radColumn
        '
        Me.radColumn.Location = New System.Drawing.Point(144, 16)
        Me.radColumn.Name = "radColumn"
        Me.radColumn.Size = New System.Drawing.Size(72, 24)
        Me.radColumn.TabIndex = 0
        Me.radColumn.Text = "Column"
        '
        'lv
        '
        Me.lv.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ch1, Me.ch2, Me.ch3})
        Me.lv.FullRowSelect = True
        Me.lv.HideSelection = False
        Me.lv.LabelEdit = True
        Me.lv.Location = New System.Drawing.Point(16, 40)
        Me.lv.MultiSelect = False
        Me.lv.Name = "lv"
        Me.lv.Size = New System.Drawing.Size(400, 128)
        Me.lv.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lv.TabIndex = 17
        Me.lv.View = System.Windows.Forms.View.Details
        '
        'ch1
        '
        Me.ch1.Text = "Logical / Friendly Name"
        Me.ch1.Width = 90
        '
        'ch2
        '
        Me.ch2.Text = "File Name"
        Me.ch2.Width = 80
        '
        'ch3
        '
        Me.ch3.Text = "Full Path"
        Me.ch3.Width = 200
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 16)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Executable File Mappings"
        '
        'cmdAddMapping
        '
        Me.cmdAddMapping.Location = New System.Drawing.Point(424, 48)
        Me.cmdAddMapping.Name = "cmdAddMapping"
        Me.cmdAddMapping.TabIndex = 19
        Me.cmdAddMapping.Text = "Add..."
        '
        'openfilDlg
        '
        Me.openfilDlg.Filter = "Executables (*.exe)|*.exe"
        Me.openfilDlg.Title = "Select Executable"
        '
        'cmdEditMapping
        '
        Me.cmdEditMapping.Location = New System.Drawing.Point(424, 80)
        Me.cmdEditMapping.Name = "cmdEditMapping"
        Me.cmdEditMapping.TabIndex = 20
        Me.cmdEditMapping.Text = "Edit..."
        '
        'cmdRemove
        '
        Me.cmdRemove.Location = New System.Drawing.Point(424, 112)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.TabIndex = 21
        Me.cmdRemove.Text = "Remove"
        '
        'tab1
        '
        Me.tab1.Controls.Add(Me.TabPage1)
        Me.tab1.Controls.Add(Me.TabPage2)
        Me.tab1.Location = New System.Drawing.Point(8, 8)
        Me.tab1.Name = "tab1"
        Me.tab1.SelectedIndex = 0
        Me.tab1.Size = New System.Drawing.Size(520, 496)
        Me.tab1.TabIndex = 22
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.cmdRemOPF)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.cmdAddOPF)
        Me.TabPage1.Controls.Add(Me.lvOP)
        Me.TabPage1.Controls.Add(Me.txtOutput)
        Me.TabPage1.Controls.Add(Me.txtInput)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.cmdSelExecutable)
        Me.TabPage1.Controls.Add(Me.txtInputExec)
        Me.TabPage1.Controls.Add(Me.lblInputExec)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.lv)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.cmdAddMapping)
        Me.TabPage1.Controls.Add(Me.cmdEditMapping)
        Me.TabPage1.Controls.Add(Me.cmdRemove)
        Me.TabPage1.Controls.Add(Me.cmdOutputSel)
        Me.TabPage1.Controls.Add(Me.cmdInputSel)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(512, 470)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Jobs"
        '
        'cmdRemOPF
        '
        Me.cmdRemOPF.Location = New System.Drawing.Point(424, 328)
        Me.cmdRemOPF.Name = "cmdRemOPF"
        Me.cmdRemOPF.TabIndex = 25
        Me.cmdRemOPF.Text = "Remove"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(16, 264)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 16)
        Me.Label8.TabIndex = 24
        Me.Label8.Text = "Output Files"
        '
        'cmdAddOPF
        '
        Me.cmdAddOPF.Location = New System.Drawing.Point(424, 296)
        Me.cmdAddOPF.Name = "cmdAddOPF"
        Me.cmdAddOPF.TabIndex = 23
        Me.cmdAddOPF.Text = "Add..."
        '
        'lvOP
        '
        Me.lvOP.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvOP.FullRowSelect = True
        Me.lvOP.LabelEdit = True
        Me.lvOP.Location = New System.Drawing.Point(16, 288)
        Me.lvOP.Name = "lvOP"
        Me.lvOP.Size = New System.Drawing.Size(400, 128)
        Me.lvOP.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvOP.TabIndex = 22
        Me.lvOP.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Output File name"
        Me.ColumnHeader1.Width = 380
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.grpServers)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(512, 470)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Servers"
        '
        'grpServers
        '
        Me.grpServers.Controls.Add(Me.Label7)
        Me.grpServers.Controls.Add(Me.Label6)
        Me.grpServers.Controls.Add(Me.Label5)
        Me.grpServers.Controls.Add(Me.Label4)
        Me.grpServers.Controls.Add(Me.txtPassword)
        Me.grpServers.Controls.Add(Me.txtUsername)
        Me.grpServers.Controls.Add(Me.txtPORT)
        Me.grpServers.Controls.Add(Me.txtServer)
        Me.grpServers.Controls.Add(Me.radGridbus)
        Me.grpServers.Controls.Add(Me.radAlchemi)
        Me.grpServers.Location = New System.Drawing.Point(8, 8)
        Me.grpServers.Name = "grpServers"
        Me.grpServers.Size = New System.Drawing.Size(488, 264)
        Me.grpServers.TabIndex = 0
        Me.grpServers.TabStop = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(16, 120)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(38, 16)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "Server"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 144)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(36, 16)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "PORT"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 200)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(54, 16)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Password"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 176)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Username"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(104, 200)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.TabIndex = 5
        Me.txtPassword.Text = "<password>"
        '
        'txtUsername
        '
        Me.txtUsername.Location = New System.Drawing.Point(104, 176)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.TabIndex = 4
        Me.txtUsername.Text = "griduser"
        '
        'txtPORT
        '
        Me.txtPORT.Location = New System.Drawing.Point(104, 144)
        Me.txtPORT.Name = "txtPORT"
        Me.txtPORT.Size = New System.Drawing.Size(40, 20)
        Me.txtPORT.TabIndex = 3
        Me.txtPORT.Text = "9090"
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(104, 120)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(152, 20)
        Me.txtServer.TabIndex = 2
        Me.txtServer.Text = "gridmanager.example"
        '
        'radGridbus
        '
        Me.radGridbus.Location = New System.Drawing.Point(16, 64)
        Me.radGridbus.Name = "radGridbus"
        Me.radGridbus.Size = New System.Drawing.Size(464, 24)
        Me.radGridbus.TabIndex = 1
        Me.radGridbus.Text = "Use Global GridServers (GridBus / Globus)"
        '
        'radAlchemi
        '
        Me.radAlchemi.Checked = True
        Me.radAlchemi.Location = New System.Drawing.Point(16, 24)
        Me.radAlchemi.Name = "radAlchemi"
        Me.radAlchemi.Size = New System.Drawing.Size(464, 24)
        Me.radAlchemi.TabIndex = 0
        Me.radAlchemi.TabStop = True
        Me.radAlchemi.Text = "Use Enterprise Grid Servers (Alchemi)"
        '
        'frmGClient
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(538, 511)
        Me.Controls.Add(Me.cmdRun)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.tab1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmGClient"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ExcelGrid Add-In"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.tab1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.grpServers.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
