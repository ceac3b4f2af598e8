<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConvert
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		IsInitializing = True
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		IsInitializing = False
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
	Public WithEvents OptnConvertEntireFile As System.Windows.Forms.RadioButton
	Public WithEvents TxtRecRange As System.Windows.Forms.TextBox
	Public WithEvents ButtonSelectSHP As System.Windows.Forms.Button
	Public WithEvents ButtonConvert As System.Windows.Forms.Button
	Public WithEvents OptnConvertRecRange As System.Windows.Forms.RadioButton
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConvert))
		Me.OptnConvertEntireFile = New System.Windows.Forms.RadioButton
		Me.TxtRecRange = New System.Windows.Forms.TextBox
		Me.ButtonSelectSHP = New System.Windows.Forms.Button
		Me.ButtonConvert = New System.Windows.Forms.Button
		Me.OptnConvertRecRange = New System.Windows.Forms.RadioButton
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.GroupBoxRecordNumbers = New System.Windows.Forms.GroupBox
		Me.ButtonLoadRecNumsFromClipboard = New System.Windows.Forms.Button
		Me.ButtonLoadReportFile = New System.Windows.Forms.Button
		Me.CheckSingleFile = New System.Windows.Forms.CheckBox
		Me.LabelSHPFileName = New System.Windows.Forms.Label
		Me.CheckBoxConvert = New System.Windows.Forms.CheckBox
		Me.Frame1.SuspendLayout()
		Me.GroupBoxRecordNumbers.SuspendLayout()
		Me.SuspendLayout()
		'
		'OptnConvertEntireFile
		'
		Me.OptnConvertEntireFile.BackColor = System.Drawing.SystemColors.Control
		Me.OptnConvertEntireFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.OptnConvertEntireFile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OptnConvertEntireFile.Location = New System.Drawing.Point(6, 19)
		Me.OptnConvertEntireFile.Name = "OptnConvertEntireFile"
		Me.OptnConvertEntireFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OptnConvertEntireFile.Size = New System.Drawing.Size(199, 18)
		Me.OptnConvertEntireFile.TabIndex = 3
		Me.OptnConvertEntireFile.TabStop = True
		Me.OptnConvertEntireFile.Text = "копировать весь файл целиком"
		Me.OptnConvertEntireFile.UseVisualStyleBackColor = False
		'
		'TxtRecRange
		'
		Me.TxtRecRange.AcceptsReturn = True
		Me.TxtRecRange.BackColor = System.Drawing.SystemColors.Window
		Me.TxtRecRange.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TxtRecRange.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TxtRecRange.Location = New System.Drawing.Point(6, 12)
		Me.TxtRecRange.MaxLength = 0
		Me.TxtRecRange.Name = "TxtRecRange"
		Me.TxtRecRange.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TxtRecRange.Size = New System.Drawing.Size(156, 20)
		Me.TxtRecRange.TabIndex = 2
		Me.TxtRecRange.Text = "1"
		Me.TxtRecRange.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'ButtonSelectSHP
		'
		Me.ButtonSelectSHP.BackColor = System.Drawing.SystemColors.Control
		Me.ButtonSelectSHP.Cursor = System.Windows.Forms.Cursors.Default
		Me.ButtonSelectSHP.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ButtonSelectSHP.Location = New System.Drawing.Point(101, 6)
		Me.ButtonSelectSHP.Name = "ButtonSelectSHP"
		Me.ButtonSelectSHP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ButtonSelectSHP.Size = New System.Drawing.Size(129, 21)
		Me.ButtonSelectSHP.TabIndex = 1
		Me.ButtonSelectSHP.Text = "Выбрать файл SHP"
		Me.ButtonSelectSHP.UseVisualStyleBackColor = False
		'
		'ButtonConvert
		'
		Me.ButtonConvert.BackColor = System.Drawing.SystemColors.Control
		Me.ButtonConvert.Cursor = System.Windows.Forms.Cursors.Default
		Me.ButtonConvert.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ButtonConvert.Location = New System.Drawing.Point(104, 358)
		Me.ButtonConvert.Name = "ButtonConvert"
		Me.ButtonConvert.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ButtonConvert.Size = New System.Drawing.Size(129, 21)
		Me.ButtonConvert.TabIndex = 0
		Me.ButtonConvert.Text = "Копировать"
		Me.ButtonConvert.UseVisualStyleBackColor = False
		'
		'OptnConvertRecRange
		'
		Me.OptnConvertRecRange.BackColor = System.Drawing.SystemColors.Control
		Me.OptnConvertRecRange.Cursor = System.Windows.Forms.Cursors.Default
		Me.OptnConvertRecRange.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OptnConvertRecRange.Location = New System.Drawing.Point(6, 55)
		Me.OptnConvertRecRange.Name = "OptnConvertRecRange"
		Me.OptnConvertRecRange.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OptnConvertRecRange.Size = New System.Drawing.Size(180, 18)
		Me.OptnConvertRecRange.TabIndex = 4
		Me.OptnConvertRecRange.TabStop = True
		Me.OptnConvertRecRange.Text = "только объект(ы) №"
		Me.OptnConvertRecRange.UseVisualStyleBackColor = False
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.GroupBoxRecordNumbers)
		Me.Frame1.Controls.Add(Me.CheckSingleFile)
		Me.Frame1.Controls.Add(Me.OptnConvertEntireFile)
		Me.Frame1.Controls.Add(Me.OptnConvertRecRange)
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(11, 144)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(309, 208)
		Me.Frame1.TabIndex = 5
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "Диапазон записей"
		'
		'GroupBoxRecordNumbers
		'
		Me.GroupBoxRecordNumbers.Controls.Add(Me.ButtonLoadRecNumsFromClipboard)
		Me.GroupBoxRecordNumbers.Controls.Add(Me.ButtonLoadReportFile)
		Me.GroupBoxRecordNumbers.Controls.Add(Me.TxtRecRange)
		Me.GroupBoxRecordNumbers.Location = New System.Drawing.Point(135, 43)
		Me.GroupBoxRecordNumbers.Name = "GroupBoxRecordNumbers"
		Me.GroupBoxRecordNumbers.Size = New System.Drawing.Size(168, 132)
		Me.GroupBoxRecordNumbers.TabIndex = 10
		Me.GroupBoxRecordNumbers.TabStop = False
		'
		'ButtonLoadRecNumsFromClipboard
		'
		Me.ButtonLoadRecNumsFromClipboard.BackColor = System.Drawing.SystemColors.Control
		Me.ButtonLoadRecNumsFromClipboard.Cursor = System.Windows.Forms.Cursors.Default
		Me.ButtonLoadRecNumsFromClipboard.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ButtonLoadRecNumsFromClipboard.Location = New System.Drawing.Point(6, 81)
		Me.ButtonLoadRecNumsFromClipboard.Name = "ButtonLoadRecNumsFromClipboard"
		Me.ButtonLoadRecNumsFromClipboard.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ButtonLoadRecNumsFromClipboard.Size = New System.Drawing.Size(156, 37)
		Me.ButtonLoadRecNumsFromClipboard.TabIndex = 10
		Me.ButtonLoadRecNumsFromClipboard.Text = "Загрузить номера записей из буфера обмена"
		Me.ButtonLoadRecNumsFromClipboard.UseVisualStyleBackColor = False
		'
		'ButtonLoadReportFile
		'
		Me.ButtonLoadReportFile.BackColor = System.Drawing.SystemColors.Control
		Me.ButtonLoadReportFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.ButtonLoadReportFile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.ButtonLoadReportFile.Location = New System.Drawing.Point(6, 38)
		Me.ButtonLoadReportFile.Name = "ButtonLoadReportFile"
		Me.ButtonLoadReportFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ButtonLoadReportFile.Size = New System.Drawing.Size(156, 37)
		Me.ButtonLoadReportFile.TabIndex = 9
		Me.ButtonLoadReportFile.Text = "Загрузить номера записей из файла отчёта"
		Me.ButtonLoadReportFile.UseVisualStyleBackColor = False
		'
		'CheckSingleFile
		'
		Me.CheckSingleFile.BackColor = System.Drawing.SystemColors.Control
		Me.CheckSingleFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.CheckSingleFile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CheckSingleFile.Location = New System.Drawing.Point(6, 181)
		Me.CheckSingleFile.Name = "CheckSingleFile"
		Me.CheckSingleFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CheckSingleFile.Size = New System.Drawing.Size(290, 21)
		Me.CheckSingleFile.TabIndex = 7
		Me.CheckSingleFile.Text = "слить все конвертированные записи в один файл"
		Me.CheckSingleFile.UseVisualStyleBackColor = False
		'
		'LabelSHPFileName
		'
		Me.LabelSHPFileName.Location = New System.Drawing.Point(11, 34)
		Me.LabelSHPFileName.Name = "LabelSHPFileName"
		Me.LabelSHPFileName.Size = New System.Drawing.Size(309, 84)
		Me.LabelSHPFileName.TabIndex = 8
		Me.LabelSHPFileName.Text = "Выбран файл:"
		Me.LabelSHPFileName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'CheckBoxConvert
		'
		Me.CheckBoxConvert.AutoSize = True
		Me.CheckBoxConvert.Checked = True
		Me.CheckBoxConvert.CheckState = System.Windows.Forms.CheckState.Checked
		Me.CheckBoxConvert.Location = New System.Drawing.Point(17, 121)
		Me.CheckBoxConvert.Name = "CheckBoxConvert"
		Me.CheckBoxConvert.Size = New System.Drawing.Size(304, 17)
		Me.CheckBoxConvert.TabIndex = 9
		Me.CheckBoxConvert.Text = "конвертировать из полигонов в полилинии и наоборот"
		Me.CheckBoxConvert.UseVisualStyleBackColor = True
		'
		'frmConvert
		'
		Me.AcceptButton = Me.ButtonConvert
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(330, 387)
		Me.Controls.Add(Me.CheckBoxConvert)
		Me.Controls.Add(Me.LabelSHPFileName)
		Me.Controls.Add(Me.ButtonSelectSHP)
		Me.Controls.Add(Me.ButtonConvert)
		Me.Controls.Add(Me.Frame1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 29)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmConvert"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Копировать SHP-файл"
		Me.Frame1.ResumeLayout(False)
		Me.GroupBoxRecordNumbers.ResumeLayout(False)
		Me.GroupBoxRecordNumbers.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents CheckSingleFile As System.Windows.Forms.CheckBox
	Friend WithEvents LabelSHPFileName As System.Windows.Forms.Label
	Public WithEvents ButtonLoadReportFile As System.Windows.Forms.Button
	Friend WithEvents GroupBoxRecordNumbers As System.Windows.Forms.GroupBox
	Public WithEvents ButtonLoadRecNumsFromClipboard As System.Windows.Forms.Button
	Friend WithEvents CheckBoxConvert As System.Windows.Forms.CheckBox
#End Region 
End Class
