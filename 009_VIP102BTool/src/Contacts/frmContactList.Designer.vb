Imports System.Windows.Forms
Namespace Contacts
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmContactList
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
        Me.components = New System.ComponentModel.Container()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.chCompany = New System.Windows.Forms.ColumnHeader()
        Me.chCity = New System.Windows.Forms.ColumnHeader()
        Me.chState = New System.Windows.Forms.ColumnHeader()
        Me.chContractor = New System.Windows.Forms.ColumnHeader()
        Me.chCustomer = New System.Windows.Forms.ColumnHeader()
        Me.chSupport = New System.Windows.Forms.ColumnHeader()
        Me.chEmpty = New System.Windows.Forms.ColumnHeader()
        Me.chkSupport = New System.Windows.Forms.CheckBox()
        Me.chkContractor = New System.Windows.Forms.CheckBox()
        Me.chkCustomer = New System.Windows.Forms.CheckBox()
        Me.lblView = New System.Windows.Forms.Label()
        Me.cmdSelect = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdLoad = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdMerge = New System.Windows.Forms.Button()
        Me.cmdDefaults = New System.Windows.Forms.Button()
        Me.cmdNew = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.OFD1 = New System.Windows.Forms.OpenFileDialog()
        Me.SFD1 = New System.Windows.Forms.SaveFileDialog()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.tsbLocate = New System.Windows.Forms.ToolStripDropDownButton()
        Me.lblPath = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lv1
        '
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chCompany, Me.chCity, Me.chState, Me.chContractor, Me.chCustomer, Me.chSupport, Me.chEmpty})
        Me.lv1.FullRowSelect = True
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(14, 45)
        Me.lv1.MultiSelect = False
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(679, 362)
        Me.lv1.TabIndex = 0
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chCompany
        '
        Me.chCompany.Text = "Company"
        Me.chCompany.Width = 214
        '
        'chCity
        '
        Me.chCity.Text = "City"
        Me.chCity.Width = 150
        '
        'chState
        '
        Me.chState.Text = "State"
        Me.chState.Width = 150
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
        Me.chEmpty.Width = 40
        '
        'chkSupport
        '
        Me.chkSupport.AutoSize = True
        Me.chkSupport.Location = New System.Drawing.Point(278, 18)
        Me.chkSupport.Name = "chkSupport"
        Me.chkSupport.Size = New System.Drawing.Size(63, 17)
        Me.chkSupport.TabIndex = 3
        Me.chkSupport.Text = "Support"
        Me.chkSupport.UseVisualStyleBackColor = True
        '
        'chkContractor
        '
        Me.chkContractor.AutoSize = True
        Me.chkContractor.Location = New System.Drawing.Point(67, 18)
        Me.chkContractor.Name = "chkContractor"
        Me.chkContractor.Size = New System.Drawing.Size(80, 17)
        Me.chkContractor.TabIndex = 1
        Me.chkContractor.Text = "Contractors"
        Me.chkContractor.UseVisualStyleBackColor = True
        '
        'chkCustomer
        '
        Me.chkCustomer.AutoSize = True
        Me.chkCustomer.Location = New System.Drawing.Point(175, 18)
        Me.chkCustomer.Name = "chkCustomer"
        Me.chkCustomer.Size = New System.Drawing.Size(75, 17)
        Me.chkCustomer.TabIndex = 2
        Me.chkCustomer.Text = "Customers"
        Me.chkCustomer.UseVisualStyleBackColor = True
        '
        'lblView
        '
        Me.lblView.AutoSize = True
        Me.lblView.Location = New System.Drawing.Point(15, 20)
        Me.lblView.Name = "lblView"
        Me.lblView.Size = New System.Drawing.Size(33, 13)
        Me.lblView.TabIndex = 15
        Me.lblView.Text = "View:"
        '
        'cmdSelect
        '
        Me.cmdSelect.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSelect.ForeColor = System.Drawing.Color.DodgerBlue
        Me.cmdSelect.Location = New System.Drawing.Point(390, 14)
        Me.cmdSelect.Name = "cmdSelect"
        Me.cmdSelect.Size = New System.Drawing.Size(131, 23)
        Me.cmdSelect.TabIndex = 4
        Me.cmdSelect.Text = "Select Entry"
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(14, 418)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(65, 23)
        Me.cmdAdd.TabIndex = 7
        Me.cmdAdd.Text = "Add"
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(85, 418)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(65, 23)
        Me.cmdEdit.TabIndex = 8
        Me.cmdEdit.Text = "Edit"
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(156, 418)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(65, 23)
        Me.cmdDelete.TabIndex = 9
        Me.cmdDelete.Text = "Delete"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(628, 418)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(65, 23)
        Me.cmdClose.TabIndex = 14
        Me.cmdClose.Text = "Close"
        '
        'cmdLoad
        '
        Me.cmdLoad.Location = New System.Drawing.Point(361, 418)
        Me.cmdLoad.Name = "cmdLoad"
        Me.cmdLoad.Size = New System.Drawing.Size(65, 23)
        Me.cmdLoad.TabIndex = 11
        Me.cmdLoad.Text = "Load"
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(503, 418)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(65, 23)
        Me.cmdSave.TabIndex = 13
        Me.cmdSave.Text = "Save"
        '
        'cmdMerge
        '
        Me.cmdMerge.Location = New System.Drawing.Point(432, 418)
        Me.cmdMerge.Name = "cmdMerge"
        Me.cmdMerge.Size = New System.Drawing.Size(65, 23)
        Me.cmdMerge.TabIndex = 12
        Me.cmdMerge.Text = "Merge"
        '
        'cmdDefaults
        '
        Me.cmdDefaults.Location = New System.Drawing.Point(527, 14)
        Me.cmdDefaults.Name = "cmdDefaults"
        Me.cmdDefaults.Size = New System.Drawing.Size(131, 23)
        Me.cmdDefaults.TabIndex = 5
        Me.cmdDefaults.Text = "Set Defaults"
        '
        'cmdNew
        '
        Me.cmdNew.Location = New System.Drawing.Point(290, 418)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(65, 23)
        Me.cmdNew.TabIndex = 10
        Me.cmdNew.Text = "New"
        '
        'lblMessage
        '
        Me.lblMessage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(14, 365)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(679, 42)
        Me.lblMessage.TabIndex = 16
        Me.lblMessage.Text = "Error Message"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblMessage.Visible = False
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Image = My.Resources.RefreshSmall
        Me.cmdRefresh.Location = New System.Drawing.Point(664, 14)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(29, 23)
        Me.cmdRefresh.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.cmdRefresh, "Refresh")
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbLocate, Me.lblPath})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 451)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.ShowItemToolTips = True
        Me.StatusStrip1.Size = New System.Drawing.Size(707, 26)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 17
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'tsbLocate
        '
        Me.tsbLocate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbLocate.Image = My.Resources.OpenFolderSmall
        Me.tsbLocate.Name = "tsbLocate"
        Me.tsbLocate.Padding = New System.Windows.Forms.Padding(2)
        Me.tsbLocate.ShowDropDownArrow = False
        Me.tsbLocate.Size = New System.Drawing.Size(24, 24)
        Me.tsbLocate.ToolTipText = "Locate File..."
        '
        'lblPath
        '
        Me.lblPath.Margin = New System.Windows.Forms.Padding(2, 3, 0, 2)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(635, 21)
        Me.lblPath.Spring = True
        Me.lblPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmContactList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(707, 477)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.cmdNew)
        Me.Controls.Add(Me.cmdDefaults)
        Me.Controls.Add(Me.cmdMerge)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdLoad)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdSelect)
        Me.Controls.Add(Me.lblView)
        Me.Controls.Add(Me.chkSupport)
        Me.Controls.Add(Me.chkContractor)
        Me.Controls.Add(Me.chkCustomer)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.lv1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmContactList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Address Book"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents chCompany As System.Windows.Forms.ColumnHeader
    Friend WithEvents chCity As System.Windows.Forms.ColumnHeader
    Friend WithEvents chState As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkSupport As System.Windows.Forms.CheckBox
    Friend WithEvents chkContractor As System.Windows.Forms.CheckBox
    Friend WithEvents chkCustomer As System.Windows.Forms.CheckBox
    Friend WithEvents lblView As System.Windows.Forms.Label
    Friend WithEvents cmdSelect As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdLoad As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdMerge As System.Windows.Forms.Button
    Friend WithEvents chContractor As System.Windows.Forms.ColumnHeader
    Friend WithEvents chCustomer As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSupport As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdDefaults As System.Windows.Forms.Button
    Friend WithEvents cmdNew As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents chEmpty As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents OFD1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SFD1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents tsbLocate As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents lblPath As System.Windows.Forms.ToolStripStatusLabel
End Class
End Namespace
