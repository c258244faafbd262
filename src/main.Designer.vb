<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(main))
        Me.ip_text = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.mask_text = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.axis_text = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.update_button = New System.Windows.Forms.Button
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.use_dhcp = New System.Windows.Forms.CheckBox
        Me.progress_firmware = New System.Windows.Forms.ProgressBar
        Me.select_text = New System.Windows.Forms.TextBox
        Me.baud_text = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.but_update_firmware = New System.Windows.Forms.Button
        Me.status_text = New System.Windows.Forms.TextBox
        Me.scan_button = New System.Windows.Forms.Button
        Me.ip_list = New System.Windows.Forms.ListBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.log = New System.Windows.Forms.RichTextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ip_text
        '
        Me.ip_text.Location = New System.Drawing.Point(104, 86)
        Me.ip_text.Name = "ip_text"
        Me.ip_text.Size = New System.Drawing.Size(113, 20)
        Me.ip_text.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(81, 89)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(17, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "IP"
        '
        'mask_text
        '
        Me.mask_text.Location = New System.Drawing.Point(104, 116)
        Me.mask_text.Name = "mask_text"
        Me.mask_text.Size = New System.Drawing.Size(113, 20)
        Me.mask_text.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 119)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "SubNet Mask"
        '
        'axis_text
        '
        Me.axis_text.Location = New System.Drawing.Point(104, 146)
        Me.axis_text.Name = "axis_text"
        Me.axis_text.Size = New System.Drawing.Size(113, 20)
        Me.axis_text.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(58, 149)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Axis ID"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(23, 179)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(75, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "CAN Baudrate"
        '
        'update_button
        '
        Me.update_button.Enabled = False
        Me.update_button.Location = New System.Drawing.Point(130, 203)
        Me.update_button.Name = "update_button"
        Me.update_button.Size = New System.Drawing.Size(87, 23)
        Me.update_button.TabIndex = 0
        Me.update_button.Text = "Update Setup"
        Me.update_button.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.use_dhcp)
        Me.Panel2.Controls.Add(Me.progress_firmware)
        Me.Panel2.Controls.Add(Me.select_text)
        Me.Panel2.Controls.Add(Me.baud_text)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.axis_text)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.mask_text)
        Me.Panel2.Controls.Add(Me.ip_text)
        Me.Panel2.Controls.Add(Me.but_update_firmware)
        Me.Panel2.Controls.Add(Me.update_button)
        Me.Panel2.Location = New System.Drawing.Point(506, 12)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(248, 252)
        Me.Panel2.TabIndex = 5
        '
        'use_dhcp
        '
        Me.use_dhcp.AutoSize = True
        Me.use_dhcp.Location = New System.Drawing.Point(39, 63)
        Me.use_dhcp.Name = "use_dhcp"
        Me.use_dhcp.Size = New System.Drawing.Size(78, 17)
        Me.use_dhcp.TabIndex = 9
        Me.use_dhcp.Text = "Use DHCP"
        Me.use_dhcp.UseVisualStyleBackColor = True
        '
        'progress_firmware
        '
        Me.progress_firmware.Location = New System.Drawing.Point(3, 229)
        Me.progress_firmware.Name = "progress_firmware"
        Me.progress_firmware.Size = New System.Drawing.Size(214, 13)
        Me.progress_firmware.TabIndex = 8
        Me.progress_firmware.Visible = False
        '
        'select_text
        '
        Me.select_text.Location = New System.Drawing.Point(104, 37)
        Me.select_text.Name = "select_text"
        Me.select_text.ReadOnly = True
        Me.select_text.Size = New System.Drawing.Size(113, 20)
        Me.select_text.TabIndex = 6
        '
        'baud_text
        '
        Me.baud_text.FormattingEnabled = True
        Me.baud_text.Items.AddRange(New Object() {"", "125k", "250k", "500k", "800k", "1000k"})
        Me.baud_text.Location = New System.Drawing.Point(104, 176)
        Me.baud_text.Name = "baud_text"
        Me.baud_text.Size = New System.Drawing.Size(113, 21)
        Me.baud_text.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 13)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(237, 13)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Update setup for selected Ethernet-CAN Adapter"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(36, 40)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 13)
        Me.Label9.TabIndex = 3
        Me.Label9.Text = "Selected IP"
        '
        'but_update_firmware
        '
        Me.but_update_firmware.Enabled = False
        Me.but_update_firmware.Location = New System.Drawing.Point(3, 203)
        Me.but_update_firmware.Name = "but_update_firmware"
        Me.but_update_firmware.Size = New System.Drawing.Size(100, 23)
        Me.but_update_firmware.TabIndex = 0
        Me.but_update_firmware.Text = "Update Firmware"
        Me.but_update_firmware.UseVisualStyleBackColor = True
        Me.but_update_firmware.Visible = False
        '
        'status_text
        '
        Me.status_text.Location = New System.Drawing.Point(93, 10)
        Me.status_text.Name = "status_text"
        Me.status_text.ReadOnly = True
        Me.status_text.Size = New System.Drawing.Size(242, 20)
        Me.status_text.TabIndex = 2
        '
        'scan_button
        '
        Me.scan_button.Location = New System.Drawing.Point(5, 8)
        Me.scan_button.Name = "scan_button"
        Me.scan_button.Size = New System.Drawing.Size(80, 23)
        Me.scan_button.TabIndex = 0
        Me.scan_button.Text = "Scan"
        Me.scan_button.UseVisualStyleBackColor = True
        '
        'ip_list
        '
        Me.ip_list.FormattingEnabled = True
        Me.ip_list.Location = New System.Drawing.Point(5, 86)
        Me.ip_list.Name = "ip_list"
        Me.ip_list.Size = New System.Drawing.Size(485, 121)
        Me.ip_list.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.ip_list)
        Me.Panel1.Controls.Add(Me.scan_button)
        Me.Panel1.Controls.Add(Me.status_text)
        Me.Panel1.Location = New System.Drawing.Point(7, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(493, 228)
        Me.Panel1.TabIndex = 4
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(4, 41)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(147, 13)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Eternet-CAN Adapters found :"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(2, 61)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(451, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "IP Address | Subnet Mask | Axis ID | CAN Baudrate | MAC Address | DHCP Status |" & _
            " FW version"
        '
        'log
        '
        Me.log.Location = New System.Drawing.Point(7, 270)
        Me.log.Name = "log"
        Me.log.Size = New System.Drawing.Size(744, 122)
        Me.log.TabIndex = 6
        Me.log.Text = ""
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(7, 251)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "Info :"
        '
        'main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(766, 404)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.log)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "main"
        Me.Text = "Belnonix Ethernet-CAN Adapter Configurator"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ip_text As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents mask_text As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents axis_text As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents update_button As System.Windows.Forms.Button
    Friend WithEvents status_text As System.Windows.Forms.TextBox
    Friend WithEvents scan_button As System.Windows.Forms.Button
    Friend WithEvents ip_list As System.Windows.Forms.ListBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents log As System.Windows.Forms.RichTextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents baud_text As System.Windows.Forms.ComboBox
    Friend WithEvents select_text As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents but_update_firmware As System.Windows.Forms.Button
    Friend WithEvents progress_firmware As System.Windows.Forms.ProgressBar
    Friend WithEvents use_dhcp As System.Windows.Forms.CheckBox

End Class
