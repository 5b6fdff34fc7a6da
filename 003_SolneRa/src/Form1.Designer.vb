<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblOrdersLogFile = New System.Windows.Forms.Label()
        Me.lblMDFMsgLogFile = New System.Windows.Forms.Label()
        Me.lblMDFDataLogFile = New System.Windows.Forms.Label()
        Me.chcMDFMsgLogging = New System.Windows.Forms.CheckBox()
        Me.chcMDFDataLogging = New System.Windows.Forms.CheckBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lblViewWebsite = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.txtMDFPassword = New System.Windows.Forms.TextBox()
        Me.lblMDFVerificationNotification = New System.Windows.Forms.Label()
        Me.txtMDFUserName = New System.Windows.Forms.TextBox()
        Me.btnVerifyMDFSettings = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtMDFServerPort = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtMDFServerIP = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmboSelecteBServer = New System.Windows.Forms.ComboBox()
        Me.rdoCustomizeeBSettings = New System.Windows.Forms.RadioButton()
        Me.rdoLoadeBAutomaticSettings = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lbleBVerificationNotification = New System.Windows.Forms.Label()
        Me.btnVerifyeBSettings = New System.Windows.Forms.Button()
        Me.txteBPassword = New System.Windows.Forms.TextBox()
        Me.txteBUserName = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txteBPortNumber = New System.Windows.Forms.TextBox()
        Me.txteBServerIP = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tabNSeBConfig = New System.Windows.Forms.TabControl()
        Me.TabPage3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tabNSeBConfig.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(264, 173)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(93, 26)
        Me.btnApply.TabIndex = 17
        Me.btnApply.Text = "Save"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(149, 173)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(93, 26)
        Me.btnCancel.TabIndex = 16
        Me.btnCancel.Text = "Cancel+Exit"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(42, 173)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(93, 26)
        Me.btnOK.TabIndex = 15
        Me.btnOK.Text = "Save+Exit"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Controls.Add(Me.lblOrdersLogFile)
        Me.TabPage3.Controls.Add(Me.lblMDFMsgLogFile)
        Me.TabPage3.Controls.Add(Me.lblMDFDataLogFile)
        Me.TabPage3.Controls.Add(Me.chcMDFMsgLogging)
        Me.TabPage3.Controls.Add(Me.chcMDFDataLogging)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(394, 159)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Data Logging"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 112)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(76, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "MDF Log path"
        '
        'lblOrdersLogFile
        '
        Me.lblOrdersLogFile.AutoSize = True
        Me.lblOrdersLogFile.Location = New System.Drawing.Point(90, 112)
        Me.lblOrdersLogFile.Name = "lblOrdersLogFile"
        Me.lblOrdersLogFile.Size = New System.Drawing.Size(0, 13)
        Me.lblOrdersLogFile.TabIndex = 15
        '
        'lblMDFMsgLogFile
        '
        Me.lblMDFMsgLogFile.AutoSize = True
        Me.lblMDFMsgLogFile.Location = New System.Drawing.Point(216, 69)
        Me.lblMDFMsgLogFile.Name = "lblMDFMsgLogFile"
        Me.lblMDFMsgLogFile.Size = New System.Drawing.Size(0, 13)
        Me.lblMDFMsgLogFile.TabIndex = 14
        '
        'lblMDFDataLogFile
        '
        Me.lblMDFDataLogFile.AutoSize = True
        Me.lblMDFDataLogFile.Location = New System.Drawing.Point(190, 23)
        Me.lblMDFDataLogFile.Name = "lblMDFDataLogFile"
        Me.lblMDFDataLogFile.Size = New System.Drawing.Size(0, 13)
        Me.lblMDFDataLogFile.TabIndex = 13
        '
        'chcMDFMsgLogging
        '
        Me.chcMDFMsgLogging.AutoSize = True
        Me.chcMDFMsgLogging.Location = New System.Drawing.Point(9, 66)
        Me.chcMDFMsgLogging.Name = "chcMDFMsgLogging"
        Me.chcMDFMsgLogging.Size = New System.Drawing.Size(211, 17)
        Me.chcMDFMsgLogging.TabIndex = 5
        Me.chcMDFMsgLogging.Text = "Save MDF Server Messages into a LOG File"
        Me.chcMDFMsgLogging.UseVisualStyleBackColor = True
        '
        'chcMDFDataLogging
        '
        Me.chcMDFDataLogging.AutoSize = True
        Me.chcMDFDataLogging.Location = New System.Drawing.Point(9, 20)
        Me.chcMDFDataLogging.Name = "chcMDFDataLogging"
        Me.chcMDFDataLogging.Size = New System.Drawing.Size(186, 17)
        Me.chcMDFDataLogging.TabIndex = 12
        Me.chcMDFDataLogging.Text = "Save eB Exchange Orders to a LOG File"
        Me.chcMDFDataLogging.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lblViewWebsite)
        Me.TabPage2.Controls.Add(Me.GroupBox4)
        Me.TabPage2.Controls.Add(Me.cmboSelecteBServer)
        Me.TabPage2.Controls.Add(Me.rdoCustomizeeBSettings)
        Me.TabPage2.Controls.Add(Me.rdoLoadeBAutomaticSettings)
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(394, 129)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "eB Exchange"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lblViewWebsite
        '
        Me.lblViewWebsite.AutoSize = True
        Me.lblViewWebsite.Location = New System.Drawing.Point(283, 10)
        Me.lblViewWebsite.Name = "lblViewWebsite"
        Me.lblViewWebsite.Size = New System.Drawing.Size(69, 13)
        Me.lblViewWebsite.TabIndex = 19
        Me.lblViewWebsite.Text = "View Website"
        Me.lblViewWebsite.Visible = False
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.txtMDFPassword)
        Me.GroupBox4.Controls.Add(Me.lblMDFVerificationNotification)
        Me.GroupBox4.Controls.Add(Me.txtMDFUserName)
        Me.GroupBox4.Controls.Add(Me.btnVerifyMDFSettings)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.txtMDFServerPort)
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Controls.Add(Me.txtMDFServerIP)
        Me.GroupBox4.Controls.Add(Me.Label3)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 164)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(381, 101)
        Me.GroupBox4.TabIndex = 18
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "MDF ise Server"
        Me.GroupBox4.Visible = False
        '
        'txtMDFPassword
        '
        Me.txtMDFPassword.Location = New System.Drawing.Point(182, 95)
        Me.txtMDFPassword.Name = "txtMDFPassword"
        Me.txtMDFPassword.Size = New System.Drawing.Size(161, 20)
        Me.txtMDFPassword.TabIndex = 22
        Me.txtMDFPassword.UseSystemPasswordChar = True
        Me.txtMDFPassword.Visible = False
        '
        'lblMDFVerificationNotification
        '
        Me.lblMDFVerificationNotification.AutoSize = True
        Me.lblMDFVerificationNotification.Location = New System.Drawing.Point(25, 82)
        Me.lblMDFVerificationNotification.Name = "lblMDFVerificationNotification"
        Me.lblMDFVerificationNotification.Size = New System.Drawing.Size(0, 13)
        Me.lblMDFVerificationNotification.TabIndex = 23
        '
        'txtMDFUserName
        '
        Me.txtMDFUserName.Location = New System.Drawing.Point(182, 66)
        Me.txtMDFUserName.Name = "txtMDFUserName"
        Me.txtMDFUserName.Size = New System.Drawing.Size(161, 20)
        Me.txtMDFUserName.TabIndex = 21
        Me.txtMDFUserName.Visible = False
        '
        'btnVerifyMDFSettings
        '
        Me.btnVerifyMDFSettings.Location = New System.Drawing.Point(316, 64)
        Me.btnVerifyMDFSettings.Name = "btnVerifyMDFSettings"
        Me.btnVerifyMDFSettings.Size = New System.Drawing.Size(56, 22)
        Me.btnVerifyMDFSettings.TabIndex = 15
        Me.btnVerifyMDFSettings.Text = "Verify"
        Me.btnVerifyMDFSettings.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(5, 98)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(147, 13)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "MDF Server Password"
        Me.Label6.Visible = False
        '
        'txtMDFServerPort
        '
        Me.txtMDFServerPort.Location = New System.Drawing.Point(151, 39)
        Me.txtMDFServerPort.Name = "txtMDFServerPort"
        Me.txtMDFServerPort.Size = New System.Drawing.Size(215, 20)
        Me.txtMDFServerPort.TabIndex = 14
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(5, 69)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(151, 13)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "MDF Server User Name"
        Me.Label7.Visible = False
        '
        'txtMDFServerIP
        '
        Me.txtMDFServerIP.Location = New System.Drawing.Point(151, 13)
        Me.txtMDFServerIP.Name = "txtMDFServerIP"
        Me.txtMDFServerIP.Size = New System.Drawing.Size(215, 20)
        Me.txtMDFServerIP.TabIndex = 13
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(125, 13)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "MDF Server IP Address"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 44)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(145, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "MDF Server Port Number"
        '
        'cmboSelecteBServer
        '
        Me.cmboSelecteBServer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboSelecteBServer.FormattingEnabled = True
        Me.cmboSelecteBServer.Location = New System.Drawing.Point(154, 4)
        Me.cmboSelecteBServer.Name = "cmboSelecteBServer"
        Me.cmboSelecteBServer.Size = New System.Drawing.Size(113, 21)
        Me.cmboSelecteBServer.TabIndex = 15
        Me.cmboSelecteBServer.Visible = False
        '
        'rdoCustomizeeBSettings
        '
        Me.rdoCustomizeeBSettings.AutoSize = True
        Me.rdoCustomizeeBSettings.Location = New System.Drawing.Point(11, 8)
        Me.rdoCustomizeeBSettings.Name = "rdoCustomizeeBSettings"
        Me.rdoCustomizeeBSettings.Size = New System.Drawing.Size(115, 17)
        Me.rdoCustomizeeBSettings.TabIndex = 14
        Me.rdoCustomizeeBSettings.TabStop = True
        Me.rdoCustomizeeBSettings.Text = "Customize Settings"
        Me.rdoCustomizeeBSettings.UseVisualStyleBackColor = True
        Me.rdoCustomizeeBSettings.Visible = False
        '
        'rdoLoadeBAutomaticSettings
        '
        Me.rdoLoadeBAutomaticSettings.AutoSize = True
        Me.rdoLoadeBAutomaticSettings.Location = New System.Drawing.Point(11, 5)
        Me.rdoLoadeBAutomaticSettings.Name = "rdoLoadeBAutomaticSettings"
        Me.rdoLoadeBAutomaticSettings.Size = New System.Drawing.Size(139, 17)
        Me.rdoLoadeBAutomaticSettings.TabIndex = 13
        Me.rdoLoadeBAutomaticSettings.TabStop = True
        Me.rdoLoadeBAutomaticSettings.Text = "Load Automatic Settings"
        Me.rdoLoadeBAutomaticSettings.UseVisualStyleBackColor = True
        Me.rdoLoadeBAutomaticSettings.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lbleBVerificationNotification)
        Me.GroupBox1.Controls.Add(Me.btnVerifyeBSettings)
        Me.GroupBox1.Controls.Add(Me.txteBPassword)
        Me.GroupBox1.Controls.Add(Me.txteBUserName)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.txteBPortNumber)
        Me.GroupBox1.Controls.Add(Me.txteBServerIP)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(380, 111)
        Me.GroupBox1.TabIndex = 16
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "eB Exchange Settings"
        '
        'lbleBVerificationNotification
        '
        Me.lbleBVerificationNotification.AutoSize = True
        Me.lbleBVerificationNotification.Location = New System.Drawing.Point(12, 83)
        Me.lbleBVerificationNotification.Name = "lbleBVerificationNotification"
        Me.lbleBVerificationNotification.Size = New System.Drawing.Size(0, 13)
        Me.lbleBVerificationNotification.TabIndex = 19
        '
        'btnVerifyeBSettings
        '
        Me.btnVerifyeBSettings.Location = New System.Drawing.Point(318, 74)
        Me.btnVerifyeBSettings.Name = "btnVerifyeBSettings"
        Me.btnVerifyeBSettings.Size = New System.Drawing.Size(56, 22)
        Me.btnVerifyeBSettings.TabIndex = 18
        Me.btnVerifyeBSettings.Text = "Verify"
        Me.btnVerifyeBSettings.UseVisualStyleBackColor = True
        '
        'txteBPassword
        '
        Me.txteBPassword.Location = New System.Drawing.Point(153, 48)
        Me.txteBPassword.Name = "txteBPassword"
        Me.txteBPassword.Size = New System.Drawing.Size(217, 20)
        Me.txteBPassword.TabIndex = 17
        Me.txteBPassword.UseSystemPasswordChar = True
        '
        'txteBUserName
        '
        Me.txteBUserName.Location = New System.Drawing.Point(153, 19)
        Me.txteBUserName.Name = "txteBUserName"
        Me.txteBUserName.Size = New System.Drawing.Size(216, 20)
        Me.txteBUserName.TabIndex = 16
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 51)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(141, 13)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "eB Exchange Password"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(5, 22)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(145, 13)
        Me.Label10.TabIndex = 14
        Me.Label10.Text = "eB Exchange User Name"
        '
        'txteBPortNumber
        '
        Me.txteBPortNumber.Location = New System.Drawing.Point(149, 45)
        Me.txteBPortNumber.Name = "txteBPortNumber"
        Me.txteBPortNumber.Size = New System.Drawing.Size(108, 20)
        Me.txteBPortNumber.TabIndex = 10
        Me.txteBPortNumber.Visible = False
        '
        'txteBServerIP
        '
        Me.txteBServerIP.Location = New System.Drawing.Point(149, 17)
        Me.txteBServerIP.Name = "txteBServerIP"
        Me.txteBServerIP.Size = New System.Drawing.Size(216, 20)
        Me.txteBServerIP.TabIndex = 8
        Me.txteBServerIP.Visible = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(2, 20)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(98, 13)
        Me.Label13.TabIndex = 6
        Me.Label13.Text = "MDF User Name"
        Me.Label13.Visible = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(2, 48)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(124, 13)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "MDF User Password"
        Me.Label9.Visible = False
        '
        'tabNSeBConfig
        '
        Me.tabNSeBConfig.Controls.Add(Me.TabPage2)
        Me.tabNSeBConfig.Controls.Add(Me.TabPage3)
        Me.tabNSeBConfig.Location = New System.Drawing.Point(4, 6)
        Me.tabNSeBConfig.Name = "tabNSeBConfig"
        Me.tabNSeBConfig.SelectedIndex = 0
        Me.tabNSeBConfig.Size = New System.Drawing.Size(402, 155)
        Me.tabNSeBConfig.TabIndex = 0
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(411, 210)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.tabNSeBConfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.Text = "TaltaLor Bridge Server Configuration"
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tabNSeBConfig.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents txteBPortNumber As System.Windows.Forms.TextBox
    Friend WithEvents txteBServerIP As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents tabNSeBConfig As System.Windows.Forms.TabControl
    Friend WithEvents chcMDFMsgLogging As System.Windows.Forms.CheckBox
    Friend WithEvents chcMDFDataLogging As System.Windows.Forms.CheckBox
    Friend WithEvents lblOrdersLogFile As System.Windows.Forms.Label
    Friend WithEvents lblMDFMsgLogFile As System.Windows.Forms.Label
    Friend WithEvents lblMDFDataLogFile As System.Windows.Forms.Label
    Friend WithEvents rdoCustomizeeBSettings As System.Windows.Forms.RadioButton
    Friend WithEvents rdoLoadeBAutomaticSettings As System.Windows.Forms.RadioButton
    Friend WithEvents cmboSelecteBServer As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents btnVerifyMDFSettings As System.Windows.Forms.Button
    Friend WithEvents txtMDFServerPort As System.Windows.Forms.TextBox
    Friend WithEvents txtMDFServerIP As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblViewWebsite As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnVerifyeBSettings As System.Windows.Forms.Button
    Friend WithEvents txteBPassword As System.Windows.Forms.TextBox
    Friend WithEvents txteBUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtMDFPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtMDFUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lbleBVerificationNotification As System.Windows.Forms.Label
    Friend WithEvents lblMDFVerificationNotification As System.Windows.Forms.Label

End Class
