<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHybridInputs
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
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.GroupBoxMain = New System.Windows.Forms.GroupBox()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.cboGroupID = New System.Windows.Forms.ComboBox()
        Me.lblGroupID = New System.Windows.Forms.Label()
        Me.cboRelayNum = New System.Windows.Forms.ComboBox()
        Me.lblRelayNum = New System.Windows.Forms.Label()
        Me.cboFunction = New System.Windows.Forms.ComboBox()
        Me.lblFunction = New System.Windows.Forms.Label()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.PanelCtrls = New System.Windows.Forms.Panel()
        Me.dtpSetSysTime = New System.Windows.Forms.DateTimePicker()
        Me.lblSetSysTime = New System.Windows.Forms.Label()
        Me.GroupBoxMain.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.PanelCtrls.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdApply
        '
        Me.cmdApply.Image = My.Resources.Resources.ApplySmall
        Me.cmdApply.Location = New System.Drawing.Point(359, 5)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(78, 24)
        Me.cmdApply.TabIndex = 0
        Me.cmdApply.Text = "&Apply"
        Me.cmdApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCancel
        '
        Me.cmdCancel.Image = My.Resources.Resources.CancelSmall
        Me.cmdCancel.Location = New System.Drawing.Point(443, 5)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(78, 24)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'TabControl1
        '
        Me.TabControl1.ItemSize = New System.Drawing.Size(45, 18)
        Me.TabControl1.Location = New System.Drawing.Point(6, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(515, 333)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 1
        '
        'GroupBoxMain
        '
        Me.GroupBoxMain.Controls.Add(Me.PanelMain)
        Me.GroupBoxMain.Location = New System.Drawing.Point(23, 34)
        Me.GroupBoxMain.Name = "GroupBoxMain"
        Me.GroupBoxMain.Size = New System.Drawing.Size(480, 282)
        Me.GroupBoxMain.TabIndex = 0
        Me.GroupBoxMain.TabStop = False
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.dtpSetSysTime)
        Me.PanelMain.Controls.Add(Me.lblSetSysTime)
        Me.PanelMain.Controls.Add(Me.cboGroupID)
        Me.PanelMain.Controls.Add(Me.lblGroupID)
        Me.PanelMain.Controls.Add(Me.cboRelayNum)
        Me.PanelMain.Controls.Add(Me.lblRelayNum)
        Me.PanelMain.Controls.Add(Me.cboFunction)
        Me.PanelMain.Controls.Add(Me.lblFunction)
        Me.PanelMain.Location = New System.Drawing.Point(8, 16)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(464, 216)
        Me.PanelMain.TabIndex = 0
        '
        'cboGroupID
        '
        Me.cboGroupID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroupID.Location = New System.Drawing.Point(152, 72)
        Me.cboGroupID.Name = "cboGroupID"
        Me.cboGroupID.Size = New System.Drawing.Size(304, 21)
        Me.cboGroupID.TabIndex = 2
        Me.cboGroupID.Visible = False
        '
        'lblGroupID
        '
        Me.lblGroupID.Location = New System.Drawing.Point(8, 74)
        Me.lblGroupID.Name = "lblGroupID"
        Me.lblGroupID.Size = New System.Drawing.Size(136, 16)
        Me.lblGroupID.TabIndex = 6
        Me.lblGroupID.Text = "Audio Group:"
        Me.lblGroupID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblGroupID.Visible = False
        '
        'cboRelayNum
        '
        Me.cboRelayNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRelayNum.Location = New System.Drawing.Point(152, 40)
        Me.cboRelayNum.Name = "cboRelayNum"
        Me.cboRelayNum.Size = New System.Drawing.Size(304, 21)
        Me.cboRelayNum.TabIndex = 1
        Me.cboRelayNum.Visible = False
        '
        'lblRelayNum
        '
        Me.lblRelayNum.Location = New System.Drawing.Point(8, 42)
        Me.lblRelayNum.Name = "lblRelayNum"
        Me.lblRelayNum.Size = New System.Drawing.Size(136, 16)
        Me.lblRelayNum.TabIndex = 5
        Me.lblRelayNum.Text = "Relay Number:"
        Me.lblRelayNum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRelayNum.Visible = False
        '
        'cboFunction
        '
        Me.cboFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFunction.Location = New System.Drawing.Point(152, 8)
        Me.cboFunction.Name = "cboFunction"
        Me.cboFunction.Size = New System.Drawing.Size(304, 21)
        Me.cboFunction.TabIndex = 0
        '
        'lblFunction
        '
        Me.lblFunction.Location = New System.Drawing.Point(8, 10)
        Me.lblFunction.Name = "lblFunction"
        Me.lblFunction.Size = New System.Drawing.Size(136, 16)
        Me.lblFunction.TabIndex = 4
        Me.lblFunction.Text = "Input Function:"
        Me.lblFunction.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.cmdCancel)
        Me.PanelButtons.Controls.Add(Me.cmdApply)
        Me.PanelButtons.Location = New System.Drawing.Point(10, 356)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(526, 32)
        Me.PanelButtons.TabIndex = 1
        '
        'PanelCtrls
        '
        Me.PanelCtrls.Controls.Add(Me.GroupBoxMain)
        Me.PanelCtrls.Controls.Add(Me.TabControl1)
        Me.PanelCtrls.Location = New System.Drawing.Point(10, 14)
        Me.PanelCtrls.Name = "PanelCtrls"
        Me.PanelCtrls.Size = New System.Drawing.Size(526, 338)
        Me.PanelCtrls.TabIndex = 0
        '
        'dtpSetSysTime
        '
        Me.dtpSetSysTime.CustomFormat = "hh:mm tt"
        Me.dtpSetSysTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpSetSysTime.Location = New System.Drawing.Point(152, 104)
        Me.dtpSetSysTime.Name = "dtpSetSysTime"
        Me.dtpSetSysTime.ShowUpDown = True
        Me.dtpSetSysTime.Size = New System.Drawing.Size(96, 20)
        Me.dtpSetSysTime.TabIndex = 3
        Me.dtpSetSysTime.Visible = False
        '
        'lblSetSysTime
        '
        Me.lblSetSysTime.Location = New System.Drawing.Point(8, 106)
        Me.lblSetSysTime.Name = "lblSetSysTime"
        Me.lblSetSysTime.Size = New System.Drawing.Size(136, 16)
        Me.lblSetSysTime.TabIndex = 7
        Me.lblSetSysTime.Text = "Time To Set:"
        Me.lblSetSysTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSetSysTime.Visible = False
        '
        'frmHybridInputs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(543, 397)
        Me.Controls.Add(Me.PanelButtons)
        Me.Controls.Add(Me.PanelCtrls)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmHybridInputs"
        Me.ShowInTaskbar = False
        Me.Text = "frmHybridInputs"
        Me.GroupBoxMain.ResumeLayout(False)
        Me.PanelMain.ResumeLayout(False)
        Me.PanelButtons.ResumeLayout(False)
        Me.PanelCtrls.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents GroupBoxMain As System.Windows.Forms.GroupBox
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents cboFunction As System.Windows.Forms.ComboBox
    Friend WithEvents lblFunction As System.Windows.Forms.Label
    Friend WithEvents cboRelayNum As System.Windows.Forms.ComboBox
    Friend WithEvents lblRelayNum As System.Windows.Forms.Label
    Friend WithEvents lblGroupID As System.Windows.Forms.Label
    Friend WithEvents cboGroupID As System.Windows.Forms.ComboBox
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents PanelCtrls As System.Windows.Forms.Panel
    Friend WithEvents dtpSetSysTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblSetSysTime As System.Windows.Forms.Label
End Class
