Namespace Contacts
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmContactSelect
    Inherits System.Windows.Forms.Form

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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.chIcon = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chCompany = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chCity = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chState = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chContractor = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chCustomer = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chSupport = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chEmpty = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chkSupport = New System.Windows.Forms.CheckBox()
        Me.chkContractor = New System.Windows.Forms.CheckBox()
        Me.chkCustomer = New System.Windows.Forms.CheckBox()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.PanelMessage = New System.Windows.Forms.Panel()
        Me.pbNewEntry = New System.Windows.Forms.PictureBox()
        Me.pbModifiedEntry = New System.Windows.Forms.PictureBox()
        Me.lblNewEntry = New System.Windows.Forms.Label()
        Me.lblModifiedEntry = New System.Windows.Forms.Label()
        Me.PanelMessage.SuspendLayout()
        CType(Me.pbNewEntry, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbModifiedEntry, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lv1
        '
        Me.lv1.CheckBoxes = True
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chIcon, Me.chCompany, Me.chCity, Me.chState, Me.chContractor, Me.chCustomer, Me.chSupport, Me.chEmpty})
        Me.lv1.FullRowSelect = True
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(14, 116)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(614, 263)
        Me.lv1.TabIndex = 0
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chIcon
        '
        Me.chIcon.Text = ""
        Me.chIcon.Width = 45
        '
        'chCompany
        '
        Me.chCompany.Text = "Company"
        Me.chCompany.Width = 165
        '
        'chCity
        '
        Me.chCity.Text = "City"
        Me.chCity.Width = 125
        '
        'chState
        '
        Me.chState.Text = "State"
        Me.chState.Width = 125
        '
        'chContractor
        '
        Me.chContractor.Text = "Con"
        Me.chContractor.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.chContractor.Width = 40
        '
        'chCustomer
        '
        Me.chCustomer.Text = "Cus"
        Me.chCustomer.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.chCustomer.Width = 40
        '
        'chSupport
        '
        Me.chSupport.Text = "Sup"
        Me.chSupport.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.chSupport.Width = 40
        '
        'chEmpty
        '
        Me.chEmpty.Text = ""
        Me.chEmpty.Width = 30
        '
        'chkSupport
        '
        Me.chkSupport.AutoSize = True
        Me.chkSupport.Location = New System.Drawing.Point(404, 90)
        Me.chkSupport.Name = "chkSupport"
        Me.chkSupport.Size = New System.Drawing.Size(63, 17)
        Me.chkSupport.TabIndex = 3
        Me.chkSupport.Text = "Support"
        Me.chkSupport.UseVisualStyleBackColor = True
        '
        'chkContractor
        '
        Me.chkContractor.AutoSize = True
        Me.chkContractor.Location = New System.Drawing.Point(175, 90)
        Me.chkContractor.Name = "chkContractor"
        Me.chkContractor.Size = New System.Drawing.Size(80, 17)
        Me.chkContractor.TabIndex = 1
        Me.chkContractor.Text = "Contractors"
        Me.chkContractor.UseVisualStyleBackColor = True
        '
        'chkCustomer
        '
        Me.chkCustomer.AutoSize = True
        Me.chkCustomer.Location = New System.Drawing.Point(292, 90)
        Me.chkCustomer.Name = "chkCustomer"
        Me.chkCustomer.Size = New System.Drawing.Size(75, 17)
        Me.chkCustomer.TabIndex = 2
        Me.chkCustomer.Text = "Customers"
        Me.chkCustomer.UseVisualStyleBackColor = True
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(96, 392)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(75, 23)
        Me.cmdNone.TabIndex = 5
        Me.cmdNone.Text = "None"
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(14, 392)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdAll.TabIndex = 4
        Me.cmdAll.Text = "All"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(553, 392)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(473, 392)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "OK"
        '
        'lblMessage
        '
        Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMessage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(0, 0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.lblMessage.Size = New System.Drawing.Size(610, 30)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "Please select the entries that should be included."
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblWarning
        '
        Me.lblWarning.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblWarning.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.Location = New System.Drawing.Point(0, 36)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lblWarning.Size = New System.Drawing.Size(610, 30)
        Me.lblWarning.TabIndex = 1
        Me.lblWarning.Text = "Warning Message"
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblWarning.Visible = False
        '
        'PanelMessage
        '
        Me.PanelMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelMessage.Controls.Add(Me.lblMessage)
        Me.PanelMessage.Controls.Add(Me.lblWarning)
        Me.PanelMessage.Location = New System.Drawing.Point(14, 12)
        Me.PanelMessage.Name = "PanelMessage"
        Me.PanelMessage.Size = New System.Drawing.Size(614, 70)
        Me.PanelMessage.TabIndex = 8
        '
        'pbNewEntry
        '
        Me.pbNewEntry.Image = Global.VIP102BTool.My.Resources.Resources.GreenPlusSmall
        Me.pbNewEntry.Location = New System.Drawing.Point(218, 395)
        Me.pbNewEntry.Name = "pbNewEntry"
        Me.pbNewEntry.Size = New System.Drawing.Size(16, 16)
        Me.pbNewEntry.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbNewEntry.TabIndex = 9
        Me.pbNewEntry.TabStop = False
        Me.pbNewEntry.Visible = False
        '
        'pbModifiedEntry
        '
        Me.pbModifiedEntry.Image = Global.VIP102BTool.My.Resources.Resources.PencilSmall
        Me.pbModifiedEntry.Location = New System.Drawing.Point(335, 395)
        Me.pbModifiedEntry.Name = "pbModifiedEntry"
        Me.pbModifiedEntry.Size = New System.Drawing.Size(16, 16)
        Me.pbModifiedEntry.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbModifiedEntry.TabIndex = 10
        Me.pbModifiedEntry.TabStop = False
        Me.pbModifiedEntry.Visible = False
        '
        'lblNewEntry
        '
        Me.lblNewEntry.AutoSize = True
        Me.lblNewEntry.Location = New System.Drawing.Point(240, 397)
        Me.lblNewEntry.Name = "lblNewEntry"
        Me.lblNewEntry.Size = New System.Drawing.Size(56, 13)
        Me.lblNewEntry.TabIndex = 9
        Me.lblNewEntry.Text = "New Entry"
        Me.lblNewEntry.Visible = False
        '
        'lblModifiedEntry
        '
        Me.lblModifiedEntry.AutoSize = True
        Me.lblModifiedEntry.Location = New System.Drawing.Point(357, 397)
        Me.lblModifiedEntry.Name = "lblModifiedEntry"
        Me.lblModifiedEntry.Size = New System.Drawing.Size(74, 13)
        Me.lblModifiedEntry.TabIndex = 10
        Me.lblModifiedEntry.Text = "Modified Entry"
        Me.lblModifiedEntry.Visible = False
        '
        'frmContactSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(643, 427)
        Me.Controls.Add(Me.lblModifiedEntry)
        Me.Controls.Add(Me.lblNewEntry)
        Me.Controls.Add(Me.pbModifiedEntry)
        Me.Controls.Add(Me.pbNewEntry)
        Me.Controls.Add(Me.PanelMessage)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdNone)
        Me.Controls.Add(Me.cmdAll)
        Me.Controls.Add(Me.chkSupport)
        Me.Controls.Add(Me.chkContractor)
        Me.Controls.Add(Me.chkCustomer)
        Me.Controls.Add(Me.lv1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmContactSelect"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Entries"
        Me.PanelMessage.ResumeLayout(False)
        CType(Me.pbNewEntry, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbModifiedEntry, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents chCompany As System.Windows.Forms.ColumnHeader
    Friend WithEvents chCity As System.Windows.Forms.ColumnHeader
    Friend WithEvents chState As System.Windows.Forms.ColumnHeader
    Friend WithEvents chContractor As System.Windows.Forms.ColumnHeader
    Friend WithEvents chCustomer As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSupport As System.Windows.Forms.ColumnHeader
    Friend WithEvents chEmpty As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkSupport As System.Windows.Forms.CheckBox
    Friend WithEvents chkContractor As System.Windows.Forms.CheckBox
    Friend WithEvents chkCustomer As System.Windows.Forms.CheckBox
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents PanelMessage As System.Windows.Forms.Panel
    Friend WithEvents pbNewEntry As System.Windows.Forms.PictureBox
    Friend WithEvents pbModifiedEntry As System.Windows.Forms.PictureBox
    Friend WithEvents lblNewEntry As System.Windows.Forms.Label
    Friend WithEvents lblModifiedEntry As System.Windows.Forms.Label
    Friend WithEvents chIcon As System.Windows.Forms.ColumnHeader

End Class
End Namespace
