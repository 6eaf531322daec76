<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.zkServer = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.zkDatabase = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.zkUser = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.zkPWD = New System.Windows.Forms.TextBox()
        Me.ckDB = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txt_Path_server = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txt_Path_Web = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtServerNameHR = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtDBNameHR = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtUserNameHR = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtPWDHR = New System.Windows.Forms.TextBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(520, 360)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.zkServer)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.zkDatabase)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.zkUser)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.zkPWD)
        Me.TabPage1.Controls.Add(Me.ckDB)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.txt_Path_server)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.txt_Path_Web)
        Me.TabPage1.Controls.Add(Me.Button3)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.Button4)
        Me.TabPage1.Controls.Add(Me.Button9)
        Me.TabPage1.Controls.Add(Me.Button2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(512, 334)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "ฐานข้อมูล Tiger (Attendance)"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = False
        Me.Label1.Location = New System.Drawing.Point(12, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(125, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Server Name"
        '
        'zkServer
        '
        Me.zkServer.Location = New System.Drawing.Point(145, 16)
        Me.zkServer.Name = "zkServer"
        Me.zkServer.Size = New System.Drawing.Size(340, 20)
        Me.zkServer.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = False
        Me.Label2.Location = New System.Drawing.Point(12, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(125, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Database Name"
        '
        'zkDatabase
        '
        Me.zkDatabase.Location = New System.Drawing.Point(145, 44)
        Me.zkDatabase.Name = "zkDatabase"
        Me.zkDatabase.Size = New System.Drawing.Size(340, 20)
        Me.zkDatabase.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = False
        Me.Label3.Location = New System.Drawing.Point(12, 75)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(125, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "User ID"
        '
        'zkUser
        '
        Me.zkUser.Location = New System.Drawing.Point(145, 72)
        Me.zkUser.Name = "zkUser"
        Me.zkUser.Size = New System.Drawing.Size(340, 20)
        Me.zkUser.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = False
        Me.Label4.Location = New System.Drawing.Point(12, 103)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(125, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Password"
        '
        'zkPWD
        '
        Me.zkPWD.Location = New System.Drawing.Point(145, 100)
        Me.zkPWD.Name = "zkPWD"
        Me.zkPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.zkPWD.Size = New System.Drawing.Size(340, 20)
        Me.zkPWD.TabIndex = 7
        '
        'ckDB
        '
        Me.ckDB.Location = New System.Drawing.Point(145, 128)
        Me.ckDB.Name = "ckDB"
        Me.ckDB.Size = New System.Drawing.Size(340, 20)
        Me.ckDB.TabIndex = 8
        Me.ckDB.Text = "ใช้ฐานข้อมูล HR (HR database)"
        Me.ckDB.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = False
        Me.Label5.Location = New System.Drawing.Point(12, 159)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(125, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Path Server (photo)"
        '
        'txt_Path_server
        '
        Me.txt_Path_server.Location = New System.Drawing.Point(145, 156)
        Me.txt_Path_server.Name = "txt_Path_server"
        Me.txt_Path_server.Size = New System.Drawing.Size(340, 20)
        Me.txt_Path_server.TabIndex = 10
        '
        'Label6
        '
        Me.Label6.AutoSize = False
        Me.Label6.Location = New System.Drawing.Point(12, 187)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(125, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Path Web"
        '
        'txt_Path_Web
        '
        Me.txt_Path_Web.Location = New System.Drawing.Point(145, 184)
        Me.txt_Path_Web.Name = "txt_Path_Web"
        Me.txt_Path_Web.Size = New System.Drawing.Size(340, 20)
        Me.txt_Path_Web.TabIndex = 12
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(12, 224)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(200, 28)
        Me.Button3.TabIndex = 13
        Me.Button3.Text = "ทดสอบการเชื่อมต่อ (Test Connection)"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(220, 224)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(130, 28)
        Me.Button1.TabIndex = 14
        Me.Button1.Text = "บันทึก (Save)"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(358, 224)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(130, 28)
        Me.Button4.TabIndex = 15
        Me.Button4.Text = "ReIndex"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(12, 260)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(200, 28)
        Me.Button9.TabIndex = 16
        Me.Button9.Text = "เช็ครูปภาพ (Check Photos)"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(358, 260)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(130, 28)
        Me.Button2.TabIndex = 17
        Me.Button2.Text = "ปิด (Close)"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.txtServerNameHR)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.txtDBNameHR)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.txtUserNameHR)
        Me.TabPage2.Controls.Add(Me.Label10)
        Me.TabPage2.Controls.Add(Me.txtPWDHR)
        Me.TabPage2.Controls.Add(Me.Button7)
        Me.TabPage2.Controls.Add(Me.Button5)
        Me.TabPage2.Controls.Add(Me.Button8)
        Me.TabPage2.Controls.Add(Me.Button6)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(512, 334)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "ฐานข้อมูล HR"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = False
        Me.Label7.Location = New System.Drawing.Point(12, 19)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(125, 13)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Server Name"
        '
        'txtServerNameHR
        '
        Me.txtServerNameHR.Location = New System.Drawing.Point(145, 16)
        Me.txtServerNameHR.Name = "txtServerNameHR"
        Me.txtServerNameHR.Size = New System.Drawing.Size(340, 20)
        Me.txtServerNameHR.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.AutoSize = False
        Me.Label8.Location = New System.Drawing.Point(12, 47)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(125, 13)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "Database Name"
        '
        'txtDBNameHR
        '
        Me.txtDBNameHR.Location = New System.Drawing.Point(145, 44)
        Me.txtDBNameHR.Name = "txtDBNameHR"
        Me.txtDBNameHR.Size = New System.Drawing.Size(340, 20)
        Me.txtDBNameHR.TabIndex = 3
        '
        'Label9
        '
        Me.Label9.AutoSize = False
        Me.Label9.Location = New System.Drawing.Point(12, 75)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(125, 13)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = "User ID"
        '
        'txtUserNameHR
        '
        Me.txtUserNameHR.Location = New System.Drawing.Point(145, 72)
        Me.txtUserNameHR.Name = "txtUserNameHR"
        Me.txtUserNameHR.Size = New System.Drawing.Size(340, 20)
        Me.txtUserNameHR.TabIndex = 5
        '
        'Label10
        '
        Me.Label10.AutoSize = False
        Me.Label10.Location = New System.Drawing.Point(12, 103)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(125, 13)
        Me.Label10.TabIndex = 6
        Me.Label10.Text = "Password"
        '
        'txtPWDHR
        '
        Me.txtPWDHR.Location = New System.Drawing.Point(145, 100)
        Me.txtPWDHR.Name = "txtPWDHR"
        Me.txtPWDHR.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPWDHR.Size = New System.Drawing.Size(340, 20)
        Me.txtPWDHR.TabIndex = 7
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(12, 152)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(200, 28)
        Me.Button7.TabIndex = 8
        Me.Button7.Text = "ทดสอบการเชื่อมต่อ (Test HR)"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(220, 152)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(130, 28)
        Me.Button5.TabIndex = 9
        Me.Button5.Text = "บันทึก (Save HR)"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(12, 188)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(200, 28)
        Me.Button8.TabIndex = 10
        Me.Button8.Text = "เลือกบริษัท (Companies)"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(358, 188)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(130, 28)
        Me.Button6.TabIndex = 11
        Me.Button6.Text = "ปิด (Close)"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(520, 360)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ConnectionDB Tiger Hikvision"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
