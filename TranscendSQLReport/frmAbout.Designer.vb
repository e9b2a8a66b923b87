Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblLicCap As System.Windows.Forms.Label
    Friend WithEvents lstLang As System.Windows.Forms.ListBox
    Friend WithEvents lblLangCap As System.Windows.Forms.Label
    Friend WithEvents panInfo As System.Windows.Forms.Panel
    Friend WithEvents lblProductCap As System.Windows.Forms.Label
    Friend WithEvents ttpfrmAbout As System.Windows.Forms.ToolTip
    Friend WithEvents lblProduct As System.Windows.Forms.Label
    Friend WithEvents lblVersionCap As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents btnPurchase As System.Windows.Forms.Button
    Friend WithEvents lblBuildVerCap As System.Windows.Forms.Label
    Friend WithEvents lblbuildVersion As System.Windows.Forms.Label
    Friend WithEvents btnOkay As System.Windows.Forms.Button
    Friend WithEvents lblRegName As System.Windows.Forms.Label
    Friend WithEvents lblSerialCap As System.Windows.Forms.Label
    Friend WithEvents lblCopyRight As System.Windows.Forms.Label
    Friend WithEvents lblSerialNo As System.Windows.Forms.Label

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAbout))
        Me.panInfo = New System.Windows.Forms.Panel()
        Me.lblCopyRight = New System.Windows.Forms.Label()
        Me.lblSerialNo = New System.Windows.Forms.Label()
        Me.lblSerialCap = New System.Windows.Forms.Label()
        Me.lblRegName = New System.Windows.Forms.Label()
        Me.lblLicCap = New System.Windows.Forms.Label()
        Me.lblbuildVersion = New System.Windows.Forms.Label()
        Me.lblBuildVerCap = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblVersionCap = New System.Windows.Forms.Label()
        Me.lblProduct = New System.Windows.Forms.Label()
        Me.lblProductCap = New System.Windows.Forms.Label()
        Me.btnOkay = New System.Windows.Forms.Button()
        Me.btnPurchase = New System.Windows.Forms.Button()
        Me.ttpfrmAbout = New System.Windows.Forms.ToolTip(Me.components)
        Me.lstLang = New System.Windows.Forms.ListBox()
        Me.lblLangCap = New System.Windows.Forms.Label()
        Me.panInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'panInfo
        '
        Me.panInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panInfo.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblCopyRight, Me.lblSerialNo, Me.lblSerialCap, Me.lblRegName, Me.lblLicCap, Me.lblbuildVersion, Me.lblBuildVerCap, Me.lblVersion, Me.lblVersionCap, Me.lblProduct, Me.lblProductCap})
        Me.panInfo.Location = New System.Drawing.Point(8, 8)
        Me.panInfo.Name = "panInfo"
        Me.panInfo.Size = New System.Drawing.Size(504, 256)
        Me.panInfo.TabIndex = 0
        '
        'lblCopyRight
        '
        Me.lblCopyRight.Font = New System.Drawing.Font("PMingLiU", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblCopyRight.Location = New System.Drawing.Point(8, 224)
        Me.lblCopyRight.Name = "lblCopyRight"
        Me.lblCopyRight.Size = New System.Drawing.Size(488, 24)
        Me.lblCopyRight.TabIndex = 10
        Me.lblCopyRight.Text = "Copyright(c) 2002 Example Software Company.  All rights reserved" & _
        "."
        '
        'lblSerialNo
        '
        Me.lblSerialNo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSerialNo.Location = New System.Drawing.Point(184, 136)
        Me.lblSerialNo.Name = "lblSerialNo"
        Me.lblSerialNo.Size = New System.Drawing.Size(312, 64)
        Me.lblSerialNo.TabIndex = 9
        '
        'lblSerialCap
        '
        Me.lblSerialCap.Location = New System.Drawing.Point(8, 136)
        Me.lblSerialCap.Name = "lblSerialCap"
        Me.lblSerialCap.Size = New System.Drawing.Size(168, 24)
        Me.lblSerialCap.TabIndex = 8
        Me.lblSerialCap.Text = "Serial No.:"
        '
        'lblRegName
        '
        Me.lblRegName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRegName.Font = New System.Drawing.Font("PMingLiU", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblRegName.Location = New System.Drawing.Point(184, 104)
        Me.lblRegName.Name = "lblRegName"
        Me.lblRegName.Size = New System.Drawing.Size(312, 24)
        Me.lblRegName.TabIndex = 7
        '
        'lblLicCap
        '
        Me.lblLicCap.Location = New System.Drawing.Point(8, 104)
        Me.lblLicCap.Name = "lblLicCap"
        Me.lblLicCap.Size = New System.Drawing.Size(168, 24)
        Me.lblLicCap.TabIndex = 6
        Me.lblLicCap.Text = "This product is licensed to:"
        '
        'lblbuildVersion
        '
        Me.lblbuildVersion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblbuildVersion.Location = New System.Drawing.Point(184, 72)
        Me.lblbuildVersion.Name = "lblbuildVersion"
        Me.lblbuildVersion.Size = New System.Drawing.Size(312, 24)
        Me.lblbuildVersion.TabIndex = 5
        '
        'lblBuildVerCap
        '
        Me.lblBuildVerCap.Location = New System.Drawing.Point(8, 72)
        Me.lblBuildVerCap.Name = "lblBuildVerCap"
        Me.lblBuildVerCap.Size = New System.Drawing.Size(168, 24)
        Me.lblBuildVerCap.TabIndex = 4
        Me.lblBuildVerCap.Text = "Build Version"
        '
        'lblVersion
        '
        Me.lblVersion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblVersion.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.Blue
        Me.lblVersion.Location = New System.Drawing.Point(184, 40)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(312, 24)
        Me.lblVersion.TabIndex = 3
        '
        'lblVersionCap
        '
        Me.lblVersionCap.Location = New System.Drawing.Point(8, 40)
        Me.lblVersionCap.Name = "lblVersionCap"
        Me.lblVersionCap.Size = New System.Drawing.Size(168, 24)
        Me.lblVersionCap.TabIndex = 2
        Me.lblVersionCap.Text = "Version"
        '
        'lblProduct
        '
        Me.lblProduct.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblProduct.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProduct.ForeColor = System.Drawing.Color.Red
        Me.lblProduct.Location = New System.Drawing.Point(184, 8)
        Me.lblProduct.Name = "lblProduct"
        Me.lblProduct.Size = New System.Drawing.Size(312, 24)
        Me.lblProduct.TabIndex = 1
        Me.lblProduct.Text = "TranscendSQL Report"
        '
        'lblProductCap
        '
        Me.lblProductCap.Location = New System.Drawing.Point(8, 8)
        Me.lblProductCap.Name = "lblProductCap"
        Me.lblProductCap.Size = New System.Drawing.Size(168, 24)
        Me.lblProductCap.TabIndex = 0
        Me.lblProductCap.Text = "Product Name:"
        '
        'btnOkay
        '
        Me.btnOkay.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnOkay.Location = New System.Drawing.Point(424, 272)
        Me.btnOkay.Name = "btnOkay"
        Me.btnOkay.Size = New System.Drawing.Size(88, 32)
        Me.btnOkay.TabIndex = 3
        Me.btnOkay.Text = "&OK"
        '
        'btnPurchase
        '
        Me.btnPurchase.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnPurchase.Location = New System.Drawing.Point(328, 272)
        Me.btnPurchase.Name = "btnPurchase"
        Me.btnPurchase.Size = New System.Drawing.Size(88, 32)
        Me.btnPurchase.TabIndex = 2
        Me.btnPurchase.Text = "Online &Buy"
        '
        'lstLang
        '
        Me.lstLang.ItemHeight = 12
        Me.lstLang.Items.AddRange(New Object() {"English (en-US)", "Traditional Chinese (zh-CHT)", "Simplified Chinese (zh-CHS)", "German (de-DE)", "French (fr-FR)"})
        Me.lstLang.Location = New System.Drawing.Point(152, 272)
        Me.lstLang.Name = "lstLang"
        Me.lstLang.Size = New System.Drawing.Size(168, 28)
        Me.lstLang.TabIndex = 1
        '
        'lblLangCap
        '
        Me.lblLangCap.Location = New System.Drawing.Point(8, 272)
        Me.lblLangCap.Name = "lblLangCap"
        Me.lblLangCap.Size = New System.Drawing.Size(136, 24)
        Me.lblLangCap.TabIndex = 4
        Me.lblLangCap.Text = "Language Selection:"
        '
        'frmAbout
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 15)
        Me.ClientSize = New System.Drawing.Size(522, 312)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblLangCap, Me.lstLang, Me.btnPurchase, Me.btnOkay, Me.panInfo})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAbout"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About"
        Me.panInfo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
