<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRouterDest
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents lblAddr As System.Windows.Forms.Label
    Friend WithEvents cboType As System.Windows.Forms.ComboBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents txtAddr As System.Windows.Forms.TextBox
    Friend WithEvents lvDevices As System.Windows.Forms.ListView
    Friend WithEvents chDesc As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAddr As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents gbDevices As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.gbSettings = New System.Windows.Forms.GroupBox
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.lblPort = New System.Windows.Forms.Label
        Me.lblAddr = New System.Windows.Forms.Label
        Me.cboType = New System.Windows.Forms.ComboBox
        Me.lblType = New System.Windows.Forms.Label
        Me.txtAddr = New System.Windows.Forms.TextBox
        Me.cmdAll = New System.Windows.Forms.Button
        Me.cmdNone = New System.Windows.Forms.Button
        Me.lvDevices = New System.Windows.Forms.ListView
        Me.chDesc = New System.Windows.Forms.ColumnHeader
        Me.chAddr = New System.Windows.Forms.ColumnHeader
        Me.gbDevices = New System.Windows.Forms.GroupBox
        Me.gbSettings.SuspendLayout()
        Me.gbDevices.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(214, 447)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(133, 447)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        '
        'gbSettings
        '
        Me.gbSettings.Controls.Add(Me.txtPort)
        Me.gbSettings.Controls.Add(Me.lblPort)
        Me.gbSettings.Controls.Add(Me.lblAddr)
        Me.gbSettings.Controls.Add(Me.cboType)
        Me.gbSettings.Controls.Add(Me.lblType)
        Me.gbSettings.Controls.Add(Me.txtAddr)
        Me.gbSettings.Location = New System.Drawing.Point(14, 13)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(395, 123)
        Me.gbSettings.TabIndex = 0
        Me.gbSettings.TabStop = False
        Me.gbSettings.Text = "Settings"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(124, 82)
        Me.txtPort.MaxLength = 5
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(254, 20)
        Me.txtPort.TabIndex = 2
        '
        'lblPort
        '
        Me.lblPort.Location = New System.Drawing.Point(15, 82)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(97, 20)
        Me.lblPort.TabIndex = 5
        Me.lblPort.Text = "Port:"
        Me.lblPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAddr
        '
        Me.lblAddr.Location = New System.Drawing.Point(15, 56)
        Me.lblAddr.Name = "lblAddr"
        Me.lblAddr.Size = New System.Drawing.Size(97, 20)
        Me.lblAddr.TabIndex = 4
        Me.lblAddr.Text = "Address:"
        Me.lblAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboType
        '
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.Location = New System.Drawing.Point(124, 29)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(254, 21)
        Me.cboType.TabIndex = 0
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(15, 29)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(97, 21)
        Me.lblType.TabIndex = 3
        Me.lblType.Text = "Address Type:"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAddr
        '
        Me.txtAddr.Location = New System.Drawing.Point(124, 56)
        Me.txtAddr.MaxLength = 15
        Me.txtAddr.Name = "txtAddr"
        Me.txtAddr.Size = New System.Drawing.Size(254, 20)
        Me.txtAddr.TabIndex = 1
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(222, 19)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdAll.TabIndex = 1
        Me.cmdAll.Text = "&All"
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(303, 19)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(75, 23)
        Me.cmdNone.TabIndex = 2
        Me.cmdNone.Text = "&None"
        '
        'lvDevices
        '
        Me.lvDevices.CheckBoxes = True
        Me.lvDevices.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDesc, Me.chAddr})
        Me.lvDevices.FullRowSelect = True
        Me.lvDevices.Location = New System.Drawing.Point(18, 56)
        Me.lvDevices.Name = "lvDevices"
        Me.lvDevices.Size = New System.Drawing.Size(360, 206)
        Me.lvDevices.TabIndex = 0
        Me.lvDevices.UseCompatibleStateImageBehavior = False
        Me.lvDevices.View = System.Windows.Forms.View.Details
        '
        'chDesc
        '
        Me.chDesc.Text = "Description"
        Me.chDesc.Width = 201
        '
        'chAddr
        '
        Me.chAddr.Text = "Address"
        Me.chAddr.Width = 155
        '
        'gbDevices
        '
        Me.gbDevices.Controls.Add(Me.cmdNone)
        Me.gbDevices.Controls.Add(Me.cmdAll)
        Me.gbDevices.Controls.Add(Me.lvDevices)
        Me.gbDevices.Location = New System.Drawing.Point(14, 151)
        Me.gbDevices.Name = "gbDevices"
        Me.gbDevices.Size = New System.Drawing.Size(395, 281)
        Me.gbDevices.TabIndex = 1
        Me.gbDevices.TabStop = False
        Me.gbDevices.Text = "Destination Devices"
        '
        'frmRouterDest
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(423, 483)
        Me.Controls.Add(Me.gbDevices)
        Me.Controls.Add(Me.gbSettings)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRouterDest"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add Route Destination"
        Me.gbSettings.ResumeLayout(False)
        Me.gbSettings.PerformLayout()
        Me.gbDevices.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
