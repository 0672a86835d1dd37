<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FlexHTMLGen
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FlexHTMLGen))
        Me.txTime = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txColumns = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.dgImages = New System.Windows.Forms.DataGridView()
        Me.Image = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Description = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txHTML = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txDescription = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txHeader = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txFile = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txTitle = New System.Windows.Forms.TextBox()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.cmdPath = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txPath = New System.Windows.Forms.TextBox()
        CType(Me.dgImages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txTime
        '
        Me.txTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txTime.Location = New System.Drawing.Point(404, 478)
        Me.txTime.Name = "txTime"
        Me.txTime.Size = New System.Drawing.Size(94, 20)
        Me.txTime.TabIndex = 10
        Me.txTime.Text = "15"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(240, 481)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(151, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Auto-refreshing interval time (s)"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(284, 519)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(92, 24)
        Me.cmdOK.TabIndex = 11
        Me.cmdOK.Text = "Save"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(402, 519)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 24)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "Exit"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(240, 455)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(135, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Number of images per rows"
        '
        'txColumns
        '
        Me.txColumns.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txColumns.Location = New System.Drawing.Point(404, 452)
        Me.txColumns.Name = "txColumns"
        Me.txColumns.Size = New System.Drawing.Size(94, 20)
        Me.txColumns.TabIndex = 9
        Me.txColumns.Text = "2"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 146)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Images"
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.Location = New System.Drawing.Point(404, 409)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(94, 24)
        Me.cmdAdd.TabIndex = 8
        Me.cmdAdd.Text = "Add Images"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'dgImages
        '
        Me.dgImages.AllowUserToAddRows = False
        Me.dgImages.AllowUserToDeleteRows = False
        Me.dgImages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgImages.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgImages.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Image, Me.Description})
        Me.dgImages.Location = New System.Drawing.Point(14, 162)
        Me.dgImages.Name = "dgImages"
        Me.dgImages.Size = New System.Drawing.Size(484, 235)
        Me.dgImages.TabIndex = 7
        '
        'Image
        '
        Me.Image.HeaderText = "Image"
        Me.Image.Name = "Image"
        Me.Image.ReadOnly = True
        Me.Image.Width = 180
        '
        'Description
        '
        Me.Description.HeaderText = "Description (show on webpage)"
        Me.Description.Name = "Description"
        Me.Description.Width = 230
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 409)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(342, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "(Select entire row and press ""Delete"" key to remove image from the list)"
        '
        'txHTML
        '
        Me.txHTML.Location = New System.Drawing.Point(15, 440)
        Me.txHTML.Multiline = True
        Me.txHTML.Name = "txHTML"
        Me.txHTML.Size = New System.Drawing.Size(170, 97)
        Me.txHTML.TabIndex = 11
        Me.txHTML.Text = resources.GetString("txHTML.Text")
        Me.txHTML.Visible = False
        Me.txHTML.WordWrap = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 93)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Page Description"
        '
        'txDescription
        '
        Me.txDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txDescription.Location = New System.Drawing.Point(113, 90)
        Me.txDescription.Name = "txDescription"
        Me.txDescription.Size = New System.Drawing.Size(382, 20)
        Me.txDescription.TabIndex = 5
        Me.txDescription.Text = "..."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 119)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(42, 13)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Header"
        '
        'txHeader
        '
        Me.txHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txHeader.Location = New System.Drawing.Point(113, 119)
        Me.txHeader.Name = "txHeader"
        Me.txHeader.Size = New System.Drawing.Size(382, 20)
        Me.txHeader.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 15)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(84, 13)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Report file name"
        '
        'txFile
        '
        Me.txFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txFile.Location = New System.Drawing.Point(113, 12)
        Me.txFile.Name = "txFile"
        Me.txFile.Size = New System.Drawing.Size(294, 20)
        Me.txFile.TabIndex = 0
        Me.txFile.Text = "..."
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 67)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(27, 13)
        Me.Label8.TabIndex = 19
        Me.Label8.Text = "Title"
        '
        'txTitle
        '
        Me.txTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txTitle.Location = New System.Drawing.Point(113, 64)
        Me.txTitle.Name = "txTitle"
        Me.txTitle.Size = New System.Drawing.Size(382, 20)
        Me.txTitle.TabIndex = 4
        Me.txTitle.Text = "FENROTOR FlexReport Summary"
        '
        'cmdOpen
        '
        Me.cmdOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOpen.Location = New System.Drawing.Point(413, 9)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(82, 24)
        Me.cmdOpen.TabIndex = 1
        Me.cmdOpen.Text = "Open other"
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'cmdPath
        '
        Me.cmdPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPath.Location = New System.Drawing.Point(465, 35)
        Me.cmdPath.Name = "cmdPath"
        Me.cmdPath.Size = New System.Drawing.Size(30, 24)
        Me.cmdPath.TabIndex = 3
        Me.cmdPath.Text = "..."
        Me.cmdPath.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 41)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(79, 13)
        Me.Label9.TabIndex = 22
        Me.Label9.Text = "Report file path"
        '
        'txPath
        '
        Me.txPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txPath.Location = New System.Drawing.Point(113, 38)
        Me.txPath.Name = "txPath"
        Me.txPath.Size = New System.Drawing.Size(346, 20)
        Me.txPath.TabIndex = 2
        Me.txPath.Text = "..."
        '
        'FlexHTMLGen
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(507, 549)
        Me.Controls.Add(Me.cmdPath)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txPath)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txTitle)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txFile)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txHeader)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txDescription)
        Me.Controls.Add(Me.txHTML)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.dgImages)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txColumns)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txTime)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(523, 588)
        Me.Name = "FlexHTMLGen"
        Me.ShowIcon = False
        Me.Text = "FENROTOR FlexReport HTML Creator"
        CType(Me.dgImages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txTime As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents txColumns As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents cmdAdd As Button
    Friend WithEvents dgImages As DataGridView
    Friend WithEvents Image As DataGridViewTextBoxColumn
    Friend WithEvents Description As DataGridViewTextBoxColumn
    Friend WithEvents Label4 As Label
    Friend WithEvents txHTML As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txDescription As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txHeader As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txFile As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents txTitle As TextBox
    Friend WithEvents cmdOpen As Button
    Friend WithEvents cmdPath As Button
    Friend WithEvents Label9 As Label
    Friend WithEvents txPath As TextBox
End Class
