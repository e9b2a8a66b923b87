Partial Class frmRegister
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents btnPurchase As System.Windows.Forms.Button
	Friend WithEvents txtRegName As System.Windows.Forms.TextBox
	Friend WithEvents txtSerialNo As System.Windows.Forms.TextBox
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents ttpfrmRegister As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmRegister))
		Me.lblRegName = New System.Windows.Forms.Label
		Me.txtRegName = New System.Windows.Forms.TextBox
		Me.lblSerialNo = New System.Windows.Forms.Label
		Me.txtSerialNo = New System.Windows.Forms.TextBox
		Me.btnRegister = New System.Windows.Forms.Button
		Me.btnCancel = New System.Windows.Forms.Button
		Me.ttpfrmRegister = New System.Windows.Forms.ToolTip(Me.components)
		Me.btnPurchase = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'lblRegName
		'
		Me.lblRegName.Location = New System.Drawing.Point(8, 8)
		Me.lblRegName.Name = "lblRegName"
		Me.lblRegName.Size = New System.Drawing.Size(152, 16)
		Me.lblRegName.TabIndex = 0
		Me.lblRegName.Text = "Registration Name"
		'
		'txtRegName
		'
		Me.txtRegName.Location = New System.Drawing.Point(168, 8)
		Me.txtRegName.Name = "txtRegName"
		Me.txtRegName.Size = New System.Drawing.Size(312, 21)
		Me.txtRegName.TabIndex = 1
		Me.txtRegName.Text = ""
		'
		'lblSerialNo
		'
		Me.lblSerialNo.Location = New System.Drawing.Point(8, 40)
		Me.lblSerialNo.Name = "lblSerialNo"
		Me.lblSerialNo.Size = New System.Drawing.Size(152, 16)
		Me.lblSerialNo.TabIndex = 2
		Me.lblSerialNo.Text = "Serial No."
		'
		'txtSerialNo
		'
		Me.txtSerialNo.Location = New System.Drawing.Point(168, 40)
		Me.txtSerialNo.Multiline = True
		Me.txtSerialNo.Name = "txtSerialNo"
		Me.txtSerialNo.ScrollBars = System.Windows.Forms.ScrollBars.Both
		Me.txtSerialNo.Size = New System.Drawing.Size(312, 88)
		Me.txtSerialNo.TabIndex = 2
		Me.txtSerialNo.Text = ""
		'
		'btnRegister
		'
		Me.btnRegister.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnRegister.Location = New System.Drawing.Point(280, 144)
		Me.btnRegister.Name = "btnRegister"
		Me.btnRegister.Size = New System.Drawing.Size(96, 32)
		Me.btnRegister.TabIndex = 4
		Me.btnRegister.Text = "&Register"
		'
		'btnCancel
		'
		Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnCancel.Location = New System.Drawing.Point(384, 144)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(96, 32)
		Me.btnCancel.TabIndex = 5
		Me.btnCancel.Text = "&Cancel"
		'
		'btnPurchase
		'
		Me.btnPurchase.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.btnPurchase.Location = New System.Drawing.Point(176, 144)
		Me.btnPurchase.Name = "btnPurchase"
		Me.btnPurchase.Size = New System.Drawing.Size(96, 32)
		Me.btnPurchase.TabIndex = 3
		Me.btnPurchase.Text = "&Online Purchase"
		'
		'frmRegister
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
		Me.ClientSize = New System.Drawing.Size(490, 184)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnPurchase, Me.btnCancel, Me.btnRegister, Me.txtSerialNo, Me.lblSerialNo, Me.txtRegName, Me.lblRegName})
		Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "frmRegister"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "frmRegister"
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents lblRegName As System.Windows.Forms.Label
	Friend WithEvents lblSerialNo As System.Windows.Forms.Label
	Friend WithEvents btnRegister As System.Windows.Forms.Button
#End Region

End Class
