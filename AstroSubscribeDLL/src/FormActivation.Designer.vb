<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormActivation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormActivation))
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSubscription = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbProductID = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSerialKey = New System.Windows.Forms.TextBox()
        Me.txtDeviceID = New System.Windows.Forms.TextBox()
        Me.btnActivateKey = New System.Windows.Forms.Button()
        Me.txtActivationKey = New System.Windows.Forms.TextBox()
        Me.lblActivationKey = New System.Windows.Forms.Label()
        Me.lnkCopySerialKey = New System.Windows.Forms.LinkLabel()
        Me.lnkCopyCustomerID = New System.Windows.Forms.LinkLabel()
        Me.lblSerialKey = New System.Windows.Forms.Label()
        Me.lblCustomerID = New System.Windows.Forms.Label()
        Me.lblUserID = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 31)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(581, 141)
        Me.Label3.TabIndex = 37
        Me.Label3.Text = resources.GetString("Label3.Text")
        '
        'txtSubscription
        '
        Me.txtSubscription.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSubscription.Location = New System.Drawing.Point(379, 526)
        Me.txtSubscription.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.txtSubscription.Name = "txtSubscription"
        Me.txtSubscription.Size = New System.Drawing.Size(415, 44)
        Me.txtSubscription.TabIndex = 36
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.875!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(36, 526)
        Me.Label2.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(287, 33)
        Me.Label2.TabIndex = 35
        Me.Label2.Text = "Subscription Period"
        '
        'cmbProductID
        '
        Me.cmbProductID.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbProductID.FormattingEnabled = True
        Me.cmbProductID.Items.AddRange(New Object() {"Trial", "Pearl", "Diamond", "Full"})
        Me.cmbProductID.Location = New System.Drawing.Point(379, 181)
        Me.cmbProductID.Name = "cmbProductID"
        Me.cmbProductID.Size = New System.Drawing.Size(415, 45)
        Me.cmbProductID.TabIndex = 34
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.875!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(36, 186)
        Me.Label1.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(162, 33)
        Me.Label1.TabIndex = 33
        Me.Label1.Text = "Product ID"
        '
        'txtSerialKey
        '
        Me.txtSerialKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSerialKey.Location = New System.Drawing.Point(379, 350)
        Me.txtSerialKey.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.txtSerialKey.Name = "txtSerialKey"
        Me.txtSerialKey.Size = New System.Drawing.Size(415, 44)
        Me.txtSerialKey.TabIndex = 32
        '
        'txtDeviceID
        '
        Me.txtDeviceID.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDeviceID.Location = New System.Drawing.Point(379, 286)
        Me.txtDeviceID.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.txtDeviceID.Name = "txtDeviceID"
        Me.txtDeviceID.Size = New System.Drawing.Size(415, 44)
        Me.txtDeviceID.TabIndex = 31
        '
        'btnActivateKey
        '
        Me.btnActivateKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnActivateKey.Location = New System.Drawing.Point(221, 647)
        Me.btnActivateKey.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.btnActivateKey.Name = "btnActivateKey"
        Me.btnActivateKey.Size = New System.Drawing.Size(432, 77)
        Me.btnActivateKey.TabIndex = 30
        Me.btnActivateKey.Text = "Activate"
        Me.btnActivateKey.UseVisualStyleBackColor = True
        '
        'txtActivationKey
        '
        Me.txtActivationKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtActivationKey.Location = New System.Drawing.Point(379, 442)
        Me.txtActivationKey.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.txtActivationKey.Name = "txtActivationKey"
        Me.txtActivationKey.Size = New System.Drawing.Size(415, 44)
        Me.txtActivationKey.TabIndex = 29
        '
        'lblActivationKey
        '
        Me.lblActivationKey.AutoSize = True
        Me.lblActivationKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.875!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActivationKey.Location = New System.Drawing.Point(44, 442)
        Me.lblActivationKey.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.lblActivationKey.Name = "lblActivationKey"
        Me.lblActivationKey.Size = New System.Drawing.Size(232, 33)
        Me.lblActivationKey.TabIndex = 28
        Me.lblActivationKey.Text = "Activation Key :"
        '
        'lnkCopySerialKey
        '
        Me.lnkCopySerialKey.AutoSize = True
        Me.lnkCopySerialKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.125!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkCopySerialKey.Location = New System.Drawing.Point(51, 389)
        Me.lnkCopySerialKey.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.lnkCopySerialKey.Name = "lnkCopySerialKey"
        Me.lnkCopySerialKey.Size = New System.Drawing.Size(225, 31)
        Me.lnkCopySerialKey.TabIndex = 27
        Me.lnkCopySerialKey.TabStop = True
        Me.lnkCopySerialKey.Text = "Copy to clipboard"
        '
        'lnkCopyCustomerID
        '
        Me.lnkCopyCustomerID.AutoSize = True
        Me.lnkCopyCustomerID.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.125!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkCopyCustomerID.Location = New System.Drawing.Point(51, 323)
        Me.lnkCopyCustomerID.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.lnkCopyCustomerID.Name = "lnkCopyCustomerID"
        Me.lnkCopyCustomerID.Size = New System.Drawing.Size(225, 31)
        Me.lnkCopyCustomerID.TabIndex = 26
        Me.lnkCopyCustomerID.TabStop = True
        Me.lnkCopyCustomerID.Text = "Copy to clipboard"
        '
        'lblSerialKey
        '
        Me.lblSerialKey.AutoSize = True
        Me.lblSerialKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.875!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSerialKey.Location = New System.Drawing.Point(36, 352)
        Me.lblSerialKey.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.lblSerialKey.Name = "lblSerialKey"
        Me.lblSerialKey.Size = New System.Drawing.Size(176, 33)
        Me.lblSerialKey.TabIndex = 25
        Me.lblSerialKey.Text = "Serial Key :"
        '
        'lblCustomerID
        '
        Me.lblCustomerID.AutoSize = True
        Me.lblCustomerID.Location = New System.Drawing.Point(207, 59)
        Me.lblCustomerID.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.lblCustomerID.Name = "lblCustomerID"
        Me.lblCustomerID.Size = New System.Drawing.Size(0, 25)
        Me.lblCustomerID.TabIndex = 24
        '
        'lblUserID
        '
        Me.lblUserID.AutoSize = True
        Me.lblUserID.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.875!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserID.Location = New System.Drawing.Point(36, 288)
        Me.lblUserID.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.lblUserID.Name = "lblUserID"
        Me.lblUserID.Size = New System.Drawing.Size(142, 33)
        Me.lblUserID.TabIndex = 23
        Me.lblUserID.Text = "DeviceID"
        '
        'FormActivation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 25.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(873, 833)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtSubscription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbProductID)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtSerialKey)
        Me.Controls.Add(Me.txtDeviceID)
        Me.Controls.Add(Me.btnActivateKey)
        Me.Controls.Add(Me.txtActivationKey)
        Me.Controls.Add(Me.lblActivationKey)
        Me.Controls.Add(Me.lnkCopySerialKey)
        Me.Controls.Add(Me.lnkCopyCustomerID)
        Me.Controls.Add(Me.lblSerialKey)
        Me.Controls.Add(Me.lblCustomerID)
        Me.Controls.Add(Me.lblUserID)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(6)
        Me.Name = "FormActivation"
        Me.Text = "Astro Activation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label3 As Label
    Friend WithEvents txtSubscription As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents cmbProductID As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents txtSerialKey As TextBox
    Friend WithEvents txtDeviceID As TextBox
    Friend WithEvents btnActivateKey As Button
    Friend WithEvents txtActivationKey As TextBox
    Friend WithEvents lblActivationKey As Label
    Friend WithEvents lnkCopySerialKey As LinkLabel
    Friend WithEvents lnkCopyCustomerID As LinkLabel
    Friend WithEvents lblSerialKey As Label
    Friend WithEvents lblCustomerID As Label
    Friend WithEvents lblUserID As Label
End Class
