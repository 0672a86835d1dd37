<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub btnSQLBkpLoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSQLBkpLoc.Click
        Using bckPath As New FolderBrowserDialog()

            If bckPath.ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtSQLBkpLoc.Text = bckPath.SelectedPath()
            End If
        End Using

    End Sub

    Private Sub txtSQLBkpLoc_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSQLBkpLoc.TextChanged
        Try
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core", "MDFDBA", txtSQLBkpLoc.Text)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core", "DBType", "MSSQL")
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core", "SQLServerName", txtServerName.Text.Trim)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core", "SQLDBName", txtDBName.Text.Trim)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core", "SQLDBUserId", txtUsrId.Text.Trim)
            ' The password is kept protected for the current Windows user; Form1_Load unprotects it.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core", "SQLDBPwd", Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(txtUsrPwd.Text.Trim), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)))
        Catch ex As Exception
        End Try

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Button3 = New System.Windows.Forms.Button
        Me.ButtonExit = New System.Windows.Forms.Button
        Me.TextBoxMain = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button4 = New System.Windows.Forms.Button
        Me.TextBoxBackup = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.LabelFileSize1 = New System.Windows.Forms.Label
        Me.LabelLogData = New System.Windows.Forms.Label
        Me.LabelDetailedLogData = New System.Windows.Forms.Label
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.DateTimePicker2 = New System.Windows.Forms.DateTimePicker
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.CheckedListBoxApplications = New System.Windows.Forms.CheckedListBox
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Label3 = New System.Windows.Forms.Label
        Me.CheckBoxDelete = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.ButtonMove = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CheckBoxDelete0 = New System.Windows.Forms.CheckBox
        Me.grpBoxSQL = New System.Windows.Forms.GroupBox
        Me.rbtnSrvrAuth = New System.Windows.Forms.RadioButton
        Me.rbtnWinAuth = New System.Windows.Forms.RadioButton
        Me.btnSQLBkpLoc = New System.Windows.Forms.Button
        Me.txtSQLBkpLoc = New System.Windows.Forms.TextBox
        Me.lblSQLBkpLoc = New System.Windows.Forms.Label
        Me.txtBackupDBName = New System.Windows.Forms.TextBox
        Me.lblBackupDBName = New System.Windows.Forms.Label
        Me.txtUsrPwd = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtUsrId = New System.Windows.Forms.TextBox
        Me.txtDBName = New System.Windows.Forms.TextBox
        Me.txtServerName = New System.Windows.Forms.TextBox
        Me.lblUserId = New System.Windows.Forms.Label
        Me.lblDBName = New System.Windows.Forms.Label
        Me.lblServerName = New System.Windows.Forms.Label
        Me.gpxBoxDBSelection = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.rbtnDBAccess = New System.Windows.Forms.RadioButton
        Me.rbtnDBSQL = New System.Windows.Forms.RadioButton
        Me.grpBoxAccess = New System.Windows.Forms.GroupBox
        Me.GroupBox1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.grpBoxSQL.SuspendLayout()
        Me.gpxBoxDBSelection.SuspendLayout()
        Me.grpBoxAccess.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button3
        '
        Me.Button3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button3.Location = New System.Drawing.Point(531, 29)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(24, 19)
        Me.Button3.TabIndex = 10
        Me.Button3.Text = "..."
        Me.Button3.UseVisualStyleBackColor = True
        '
        'ButtonExit
        '
        Me.ButtonExit.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ButtonExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonExit.Location = New System.Drawing.Point(505, 420)
        Me.ButtonExit.Name = "ButtonExit"
        Me.ButtonExit.Size = New System.Drawing.Size(75, 23)
        Me.ButtonExit.TabIndex = 7
        Me.ButtonExit.Text = "Exit"
        '
        'TextBoxMain
        '
        Me.TextBoxMain.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TextBoxMain.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.TextBoxMain.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.TextBoxMain.Location = New System.Drawing.Point(20, 29)
        Me.TextBoxMain.Name = "TextBoxMain"
        Me.TextBoxMain.Size = New System.Drawing.Size(501, 20)
        Me.TextBoxMain.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(17, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(230, 21)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Path and Name to the Main Database"
        '
        'Button4
        '
        Me.Button4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button4.Location = New System.Drawing.Point(531, 75)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(24, 19)
        Me.Button4.TabIndex = 12
        Me.Button4.Text = "..."
        Me.Button4.UseVisualStyleBackColor = True
        '
        'TextBoxBackup
        '
        Me.TextBoxBackup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxBackup.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.TextBoxBackup.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.TextBoxBackup.Location = New System.Drawing.Point(20, 75)
        Me.TextBoxBackup.Name = "TextBoxBackup"
        Me.TextBoxBackup.Size = New System.Drawing.Size(501, 20)
        Me.TextBoxBackup.TabIndex = 11
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.Location = New System.Drawing.Point(20, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(230, 17)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Path and Name to the Backup Database"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = "MDB-files (*.mdb)|*.mdb"
        Me.OpenFileDialog1.SupportMultiDottedExtensions = True
        Me.OpenFileDialog1.Title = "Select Database (*.MDB)"
        '
        'LabelFileSize1
        '
        Me.LabelFileSize1.AutoSize = True
        Me.LabelFileSize1.Location = New System.Drawing.Point(21, 338)
        Me.LabelFileSize1.Name = "LabelFileSize1"
        Me.LabelFileSize1.Size = New System.Drawing.Size(49, 13)
        Me.LabelFileSize1.TabIndex = 13
        Me.LabelFileSize1.Text = "File Size:"
        '
        'LabelLogData
        '
        Me.LabelLogData.AutoSize = True
        Me.LabelLogData.Location = New System.Drawing.Point(21, 362)
        Me.LabelLogData.Name = "LabelLogData"
        Me.LabelLogData.Size = New System.Drawing.Size(75, 13)
        Me.LabelLogData.TabIndex = 15
        Me.LabelLogData.Text = "Log data from:"
        '
        'LabelDetailedLogData
        '
        Me.LabelDetailedLogData.AutoSize = True
        Me.LabelDetailedLogData.Location = New System.Drawing.Point(21, 386)
        Me.LabelDetailedLogData.Name = "LabelDetailedLogData"
        Me.LabelDetailedLogData.Size = New System.Drawing.Size(117, 13)
        Me.LabelDetailedLogData.TabIndex = 16
        Me.LabelDetailedLogData.Text = "Detailed Log data from:"
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker1.Location = New System.Drawing.Point(88, 22)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(200, 20)
        Me.DateTimePicker1.TabIndex = 13
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(19, 23)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 13)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Between"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(57, 52)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(25, 13)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "and"
        '
        'DateTimePicker2
        '
        Me.DateTimePicker2.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker2.Location = New System.Drawing.Point(88, 48)
        Me.DateTimePicker2.Name = "DateTimePicker2"
        Me.DateTimePicker2.Size = New System.Drawing.Size(200, 20)
        Me.DateTimePicker2.TabIndex = 14
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.GroupBox1.Controls.Add(Me.CheckedListBoxApplications)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.CheckBoxDelete)
        Me.GroupBox1.Controls.Add(Me.CheckBox2)
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        Me.GroupBox1.Controls.Add(Me.DateTimePicker1)
        Me.GroupBox1.Controls.Add(Me.DateTimePicker2)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Location = New System.Drawing.Point(586, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(311, 431)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Move data between these dates to the backup database"
        '
        'CheckedListBoxApplications
        '
        Me.CheckedListBoxApplications.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CheckedListBoxApplications.CheckOnClick = True
        Me.CheckedListBoxApplications.ContextMenuStrip = Me.ContextMenuStrip1
        Me.CheckedListBoxApplications.FormattingEnabled = True
        Me.CheckedListBoxApplications.HorizontalScrollbar = True
        Me.CheckedListBoxApplications.Location = New System.Drawing.Point(19, 141)
        Me.CheckedListBoxApplications.Name = "CheckedListBoxApplications"
        Me.CheckedListBoxApplications.Size = New System.Drawing.Size(270, 274)
        Me.CheckedListBoxApplications.Sorted = True
        Me.CheckedListBoxApplications.TabIndex = 3
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectAllToolStripMenuItem, Me.DeseToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(138, 48)
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.SelectAllToolStripMenuItem.Text = "Check All"
        '
        'DeseToolStripMenuItem
        '
        Me.DeseToolStripMenuItem.Name = "DeseToolStripMenuItem"
        Me.DeseToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.DeseToolStripMenuItem.Text = "Uncheck All"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(22, 119)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(116, 13)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Features/Applications: "
        '
        'CheckBoxDelete
        '
        Me.CheckBoxDelete.AutoSize = True
        Me.CheckBoxDelete.Location = New System.Drawing.Point(232, 74)
        Me.CheckBoxDelete.Name = "CheckBoxDelete"
        Me.CheckBoxDelete.Size = New System.Drawing.Size(57, 17)
        Me.CheckBoxDelete.TabIndex = 17
        Me.CheckBoxDelete.Text = "Delete"
        Me.ToolTip1.SetToolTip(Me.CheckBoxDelete, "Delete data permanently from the database between the selected dates and the chec" & _
                "ked applications")
        Me.CheckBoxDelete.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Checked = True
        Me.CheckBox2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox2.Location = New System.Drawing.Point(116, 74)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(110, 17)
        Me.CheckBox2.TabIndex = 16
        Me.CheckBox2.Text = "Detailed Log data"
        Me.ToolTip1.SetToolTip(Me.CheckBox2, "Detailed Log data is used by the graphic reports")
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Location = New System.Drawing.Point(42, 74)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(68, 17)
        Me.CheckBox1.TabIndex = 15
        Me.CheckBox1.Text = "Log data"
        Me.ToolTip1.SetToolTip(Me.CheckBox1, "Log data is used by the graphic reports")
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'ButtonMove
        '
        Me.ButtonMove.Location = New System.Drawing.Point(348, 421)
        Me.ButtonMove.Name = "ButtonMove"
        Me.ButtonMove.Size = New System.Drawing.Size(75, 23)
        Me.ButtonMove.TabIndex = 2
        Me.ButtonMove.Text = "Move"
        Me.ToolTip1.SetToolTip(Me.ButtonMove, "Toggle between Move and Delete using the Delete checkbox on the right side")
        Me.ButtonMove.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(12, 420)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(120, 23)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Update information"
        Me.ToolTip1.SetToolTip(Me.Button2, "Update the information about file size, oldest and newest dates and the features " & _
                "list")
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(144, 420)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(190, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Compact Main and Temp Database"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'CheckBoxDelete0
        '
        Me.CheckBoxDelete0.AutoSize = True
        Me.CheckBoxDelete0.Location = New System.Drawing.Point(242, 337)
        Me.CheckBoxDelete0.Name = "CheckBoxDelete0"
        Me.CheckBoxDelete0.Size = New System.Drawing.Size(180, 17)
        Me.CheckBoxDelete0.TabIndex = 17
        Me.CheckBoxDelete0.Text = "Delete rows with 0 licenses used"
        Me.ToolTip1.SetToolTip(Me.CheckBoxDelete0, "See the documentation how this affects the chart reports")
        Me.CheckBoxDelete0.UseVisualStyleBackColor = True
        '
        'grpBoxSQL
        '
        Me.grpBoxSQL.Controls.Add(Me.rbtnSrvrAuth)
        Me.grpBoxSQL.Controls.Add(Me.rbtnWinAuth)
        Me.grpBoxSQL.Controls.Add(Me.btnSQLBkpLoc)
        Me.grpBoxSQL.Controls.Add(Me.txtSQLBkpLoc)
        Me.grpBoxSQL.Controls.Add(Me.lblSQLBkpLoc)
        Me.grpBoxSQL.Controls.Add(Me.txtBackupDBName)
        Me.grpBoxSQL.Controls.Add(Me.lblBackupDBName)
        Me.grpBoxSQL.Controls.Add(Me.txtUsrPwd)
        Me.grpBoxSQL.Controls.Add(Me.lblPassword)
        Me.grpBoxSQL.Controls.Add(Me.txtUsrId)
        Me.grpBoxSQL.Controls.Add(Me.txtDBName)
        Me.grpBoxSQL.Controls.Add(Me.txtServerName)
        Me.grpBoxSQL.Controls.Add(Me.lblUserId)
        Me.grpBoxSQL.Controls.Add(Me.lblDBName)
        Me.grpBoxSQL.Controls.Add(Me.lblServerName)
        Me.grpBoxSQL.Enabled = False
        Me.grpBoxSQL.Location = New System.Drawing.Point(12, 63)
        Me.grpBoxSQL.Name = "grpBoxSQL"
        Me.grpBoxSQL.Size = New System.Drawing.Size(568, 118)
        Me.grpBoxSQL.TabIndex = 18
        Me.grpBoxSQL.TabStop = False
        Me.grpBoxSQL.Text = "SQL Server"
        '
        'rbtnSrvrAuth
        '
        Me.rbtnSrvrAuth.AutoSize = True
        Me.rbtnSrvrAuth.Checked = True
        Me.rbtnSrvrAuth.Location = New System.Drawing.Point(434, 66)
        Me.rbtnSrvrAuth.Name = "rbtnSrvrAuth"
        Me.rbtnSrvrAuth.Size = New System.Drawing.Size(117, 17)
        Me.rbtnSrvrAuth.TabIndex = 7
        Me.rbtnSrvrAuth.TabStop = True
        Me.rbtnSrvrAuth.Text = "SQL Authentication"
        Me.rbtnSrvrAuth.UseVisualStyleBackColor = True
        '
        'rbtnWinAuth
        '
        Me.rbtnWinAuth.AutoSize = True
        Me.rbtnWinAuth.Location = New System.Drawing.Point(294, 66)
        Me.rbtnWinAuth.Name = "rbtnWinAuth"
        Me.rbtnWinAuth.Size = New System.Drawing.Size(140, 17)
        Me.rbtnWinAuth.TabIndex = 6
        Me.rbtnWinAuth.Text = "Windows Authentication"
        Me.rbtnWinAuth.UseVisualStyleBackColor = True
        '
        'btnSQLBkpLoc
        '
        Me.btnSQLBkpLoc.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnSQLBkpLoc.Location = New System.Drawing.Point(531, 90)
        Me.btnSQLBkpLoc.Name = "btnSQLBkpLoc"
        Me.btnSQLBkpLoc.Size = New System.Drawing.Size(24, 19)
        Me.btnSQLBkpLoc.TabIndex = 8
        Me.btnSQLBkpLoc.Text = "..."
        Me.btnSQLBkpLoc.UseVisualStyleBackColor = True
        '
        'txtSQLBkpLoc
        '
        Me.txtSQLBkpLoc.Location = New System.Drawing.Point(104, 89)
        Me.txtSQLBkpLoc.Name = "txtSQLBkpLoc"
        Me.txtSQLBkpLoc.Size = New System.Drawing.Size(417, 20)
        Me.txtSQLBkpLoc.TabIndex = 17
        '
        'lblSQLBkpLoc
        '
        Me.lblSQLBkpLoc.AutoSize = True
        Me.lblSQLBkpLoc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSQLBkpLoc.Location = New System.Drawing.Point(17, 92)
        Me.lblSQLBkpLoc.Name = "lblSQLBkpLoc"
        Me.lblSQLBkpLoc.Size = New System.Drawing.Size(88, 13)
        Me.lblSQLBkpLoc.TabIndex = 16
        Me.lblSQLBkpLoc.Text = "Backup Location"
        '
        'txtBackupDBName
        '
        Me.txtBackupDBName.Location = New System.Drawing.Point(104, 63)
        Me.txtBackupDBName.Name = "txtBackupDBName"
        Me.txtBackupDBName.Size = New System.Drawing.Size(170, 20)
        Me.txtBackupDBName.TabIndex = 3
        '
        'lblBackupDBName
        '
        Me.lblBackupDBName.AutoSize = True
        Me.lblBackupDBName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBackupDBName.Location = New System.Drawing.Point(17, 66)
        Me.lblBackupDBName.Name = "lblBackupDBName"
        Me.lblBackupDBName.Size = New System.Drawing.Size(78, 13)
        Me.lblBackupDBName.TabIndex = 14
        Me.lblBackupDBName.Text = "New DB Name"
        '
        'txtUsrPwd
        '
        Me.txtUsrPwd.Location = New System.Drawing.Point(353, 40)
        Me.txtUsrPwd.Name = "txtUsrPwd"
        Me.txtUsrPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtUsrPwd.Size = New System.Drawing.Size(168, 20)
        Me.txtUsrPwd.TabIndex = 5
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassword.Location = New System.Drawing.Point(295, 43)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(53, 13)
        Me.lblPassword.TabIndex = 10
        Me.lblPassword.Text = "Password"
        '
        'txtUsrId
        '
        Me.txtUsrId.Location = New System.Drawing.Point(352, 17)
        Me.txtUsrId.Name = "txtUsrId"
        Me.txtUsrId.Size = New System.Drawing.Size(170, 20)
        Me.txtUsrId.TabIndex = 4
        '
        'txtDBName
        '
        Me.txtDBName.Location = New System.Drawing.Point(104, 40)
        Me.txtDBName.Name = "txtDBName"
        Me.txtDBName.Size = New System.Drawing.Size(170, 20)
        Me.txtDBName.TabIndex = 2
        '
        'txtServerName
        '
        Me.txtServerName.Location = New System.Drawing.Point(104, 17)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.Size = New System.Drawing.Size(170, 20)
        Me.txtServerName.TabIndex = 1
        '
        'lblUserId
        '
        Me.lblUserId.AutoSize = True
        Me.lblUserId.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserId.Location = New System.Drawing.Point(295, 20)
        Me.lblUserId.Name = "lblUserId"
        Me.lblUserId.Size = New System.Drawing.Size(43, 13)
        Me.lblUserId.TabIndex = 4
        Me.lblUserId.Text = "User ID"
        '
        'lblDBName
        '
        Me.lblDBName.AutoSize = True
        Me.lblDBName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDBName.Location = New System.Drawing.Point(17, 43)
        Me.lblDBName.Name = "lblDBName"
        Me.lblDBName.Size = New System.Drawing.Size(84, 13)
        Me.lblDBName.TabIndex = 1
        Me.lblDBName.Text = "Database Name"
        '
        'lblServerName
        '
        Me.lblServerName.AutoSize = True
        Me.lblServerName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServerName.Location = New System.Drawing.Point(17, 22)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.Size = New System.Drawing.Size(69, 13)
        Me.lblServerName.TabIndex = 0
        Me.lblServerName.Text = "Server Name"
        '
        'gpxBoxDBSelection
        '
        Me.gpxBoxDBSelection.Controls.Add(Me.Label6)
        Me.gpxBoxDBSelection.Controls.Add(Me.rbtnDBAccess)
        Me.gpxBoxDBSelection.Controls.Add(Me.rbtnDBSQL)
        Me.gpxBoxDBSelection.Location = New System.Drawing.Point(12, 12)
        Me.gpxBoxDBSelection.Name = "gpxBoxDBSelection"
        Me.gpxBoxDBSelection.Size = New System.Drawing.Size(568, 45)
        Me.gpxBoxDBSelection.TabIndex = 19
        Me.gpxBoxDBSelection.TabStop = False
        Me.gpxBoxDBSelection.Text = "Database"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(19, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Database Type"
        '
        'rbtnDBAccess
        '
        Me.rbtnDBAccess.AutoSize = True
        Me.rbtnDBAccess.Checked = True
        Me.rbtnDBAccess.Location = New System.Drawing.Point(298, 19)
        Me.rbtnDBAccess.Name = "rbtnDBAccess"
        Me.rbtnDBAccess.Size = New System.Drawing.Size(79, 17)
        Me.rbtnDBAccess.TabIndex = 1
        Me.rbtnDBAccess.TabStop = True
        Me.rbtnDBAccess.Text = "MS Access"
        Me.rbtnDBAccess.UseVisualStyleBackColor = True
        '
        'rbtnDBSQL
        '
        Me.rbtnDBSQL.AutoSize = True
        Me.rbtnDBSQL.Location = New System.Drawing.Point(158, 19)
        Me.rbtnDBSQL.Name = "rbtnDBSQL"
        Me.rbtnDBSQL.Size = New System.Drawing.Size(80, 17)
        Me.rbtnDBSQL.TabIndex = 0
        Me.rbtnDBSQL.Text = "SQL Server"
        Me.rbtnDBSQL.UseVisualStyleBackColor = True
        '
        'grpBoxAccess
        '
        Me.grpBoxAccess.Controls.Add(Me.TextBoxMain)
        Me.grpBoxAccess.Controls.Add(Me.Label1)
        Me.grpBoxAccess.Controls.Add(Me.Button3)
        Me.grpBoxAccess.Controls.Add(Me.TextBoxBackup)
        Me.grpBoxAccess.Controls.Add(Me.Label2)
        Me.grpBoxAccess.Controls.Add(Me.Button4)
        Me.grpBoxAccess.Location = New System.Drawing.Point(12, 196)
        Me.grpBoxAccess.Name = "grpBoxAccess"
        Me.grpBoxAccess.Size = New System.Drawing.Size(568, 111)
        Me.grpBoxAccess.TabIndex = 20
        Me.grpBoxAccess.TabStop = False
        Me.grpBoxAccess.Text = "MS Access"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonExit
        Me.ClientSize = New System.Drawing.Size(907, 455)
        Me.Controls.Add(Me.grpBoxAccess)
        Me.Controls.Add(Me.gpxBoxDBSelection)
        Me.Controls.Add(Me.grpBoxSQL)
        Me.Controls.Add(Me.CheckBoxDelete0)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ButtonMove)
        Me.Controls.Add(Me.LabelDetailedLogData)
        Me.Controls.Add(Me.LabelLogData)
        Me.Controls.Add(Me.LabelFileSize1)
        Me.Controls.Add(Me.ButtonExit)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(923, 494)
        Me.MinimumSize = New System.Drawing.Size(923, 494)
        Me.Name = "Form1"
        Me.Text = "FENROTOR FlexReport Database Administration"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.grpBoxSQL.ResumeLayout(False)
        Me.grpBoxSQL.PerformLayout()
        Me.gpxBoxDBSelection.ResumeLayout(False)
        Me.gpxBoxDBSelection.PerformLayout()
        Me.grpBoxAccess.ResumeLayout(False)
        Me.grpBoxAccess.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents ButtonExit As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents TextBoxBackup As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents LabelFileSize1 As System.Windows.Forms.Label
    Friend WithEvents LabelLogData As System.Windows.Forms.Label
    Friend WithEvents LabelDetailedLogData As System.Windows.Forms.Label
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DateTimePicker2 As System.Windows.Forms.DateTimePicker
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxDelete As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonMove As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CheckBoxDelete0 As System.Windows.Forms.CheckBox
    Friend WithEvents rbtnSrvrAuth As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnWinAuth As System.Windows.Forms.RadioButton
    Friend WithEvents btnSQLBkpLoc As System.Windows.Forms.Button
    Friend WithEvents txtSQLBkpLoc As System.Windows.Forms.TextBox
    Friend WithEvents lblSQLBkpLoc As System.Windows.Forms.Label
    Friend WithEvents txtBackupDBName As System.Windows.Forms.TextBox
    Friend WithEvents lblBackupDBName As System.Windows.Forms.Label
    Friend WithEvents txtUsrPwd As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtUsrId As System.Windows.Forms.TextBox
    Friend WithEvents txtDBName As System.Windows.Forms.TextBox
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents lblUserId As System.Windows.Forms.Label
    Friend WithEvents lblDBName As System.Windows.Forms.Label
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents gpxBoxDBSelection As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label

End Class
