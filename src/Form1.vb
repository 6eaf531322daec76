' Reads SQL Server connection settings for two databases from the registry and checks each by
' opening a connection, then lets the user edit and retest them in a tabbed form. On load the form
' loads the first set into shared fields and text boxes, then reads row 1 of ZFM_ConfigServer for
' the server and web paths and the flag that decides whether the HR tab is shown. The HR settings
' are loaded and tested only when that flag is set. The shared connection strings sqlcon and
' sqlconHR are rebuilt both at load and when the user tests a connection.
Imports System.IO
Imports System.Data.SqlClient
Imports Microsoft.Win32

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These four boxes show the first connection's settings, filled from the shared fields after
    ''' LoadRegistryZK and read back by Button3_Click.
    ''' </summary>
    Friend WithEvents zkServer As System.Windows.Forms.TextBox
    Friend WithEvents zkDatabase As System.Windows.Forms.TextBox
    Friend WithEvents zkUser As System.Windows.Forms.TextBox
    Friend WithEvents zkPWD As System.Windows.Forms.TextBox
    Friend WithEvents ckDB As System.Windows.Forms.CheckBox
    Friend WithEvents txt_Path_server As System.Windows.Forms.TextBox
    Friend WithEvents txt_Path_Web As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' These boxes show the HR connection's settings; they are filled only after a successful
    ''' LoadRegistryHR and cleared when it fails.
    ''' </summary>
    Friend WithEvents txtPWDHR As System.Windows.Forms.TextBox
    Friend WithEvents txtUserNameHR As System.Windows.Forms.TextBox
    Friend WithEvents txtDBNameHR As System.Windows.Forms.TextBox
    Friend WithEvents txtServerNameHR As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button

    ''' <summary>
    ''' Set from the registry value TypeDatabase, or 2 when reading that value throws.
    ''' </summary>
    Public TypeDatabase As Byte
    ''' <summary>
    ''' Returns True on failure, after showing an error box. A missing registry key leaves reg as
    ''' Nothing, so the first GetValue throws and the outer handler catches it.
    ''' </summary>
    Function LoadRegistryZK() As Boolean
        Dim fail As Boolean = False

        Try
            Dim reg As RegistryKey
            reg = Registry.LocalMachine.OpenSubKey("Software\Tiger\Hikvision")
            Dim svName As String = reg.GetValue("ServerName")
            Dim dbName As String = reg.GetValue("DatabaseName") & ""
            Dim uid As String = reg.GetValue("UserID")
            Dim pw As String = reg.GetValue("Password")
            Dim ipadd As String
            ' A password stored with a leading "#" is taken as encrypted; the marker is stripped
            ' before decrypting.
            If pw.StartsWith("#") AndAlso pw.Length > 0 Then
                Dim crypt As New MyCrypt()
                pw = pw.Substring(1)
                pw = crypt.Decrypt(pw, "CHANGE_ME_DECRYPT_KEY")
            End If
            Try
                TypeDatabase = Val(reg.GetValue("TypeDatabase"))
            Catch ex As Exception
                TypeDatabase = 2
            End Try

            Try
                ipadd = reg.GetValue("IPAddress")
            Catch ex As Exception
                ipadd = ""
            End Try
            ' The shared fields are set before the connection test, so they hold the registry
            ' values even when the test fails.
            TSVName = svName
            TDBName = dbName
            TUID = uid
            TPW = pw
            TIP = ipadd
            ' The test opens and immediately closes a connection; any exception from building or
            ' opening it makes the function return True.
            sqlcon = "server=" & TSVName & ";database=" & TDBName & ";uid=" & TUID & ";pwd=" & TPW
            Dim conEx As New SqlConnection(sqlcon)
            conEx.Open()
            conEx.Close()
        Catch ex As Exception
            MessageBox.Show("ตรวจสอบการติดต่อฐานข้อมูลก่อน", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            fail = True
        End Try

        Return fail
    End Function

    ''' <summary>
    ''' Works like LoadRegistryZK but reads the HR key and its Password2 value, and builds sqlconHR
    ''' instead of sqlcon. It never sets the shared fields or TypeDatabase.
    ''' </summary>
    Function LoadRegistryHR() As Boolean
        Dim fail As Boolean = False

        Try
            Dim reg As RegistryKey
            reg = Registry.LocalMachine.OpenSubKey("Software\Tiger\HR")
            Dim svName As String = reg.GetValue("ServerName")
            Dim dbName As String = reg.GetValue("DatabaseName") & ""
            Dim uid As String = reg.GetValue("UserID")
            Dim pw As String = reg.GetValue("Password2")
            Dim ipadd As String
            If pw.StartsWith("#") AndAlso pw.Length > 0 Then
                Dim crypt As New MyCrypt()
                pw = pw.Substring(1)
                pw = crypt.Decrypt(pw, "CHANGE_ME_DECRYPT_KEY")
            End If
            Try
                ipadd = reg.GetValue("IPAddress")
            Catch ex As Exception
                ipadd = ""
            End Try
            sqlconHR = "server=" & svName & ";database=" & dbName & ";uid=" & uid & ";pwd=" & pw
            Dim conEx As New SqlConnection(sqlconHR)
            conEx.Open()
            conEx.Close()
            ' The text boxes are filled only after the connection opens, so they never show
            ' settings that failed the test.
            txtServerNameHR.Text = svName
            txtDBNameHR.Text = dbName
            txtUserNameHR.Text = uid
            txtPWDHR.Text = pw
        Catch ex As Exception
            MessageBox.Show("ตรวจสอบการติดต่อฐานข้อมูล (HR)", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            fail = True
            ' This switches to the HR tab so the user can enter the settings, which assumes
            ' Form1_Load has already reinserted that tab at index 1.
            TabControl1.SelectedIndex = 1
            txtServerNameHR.Text = ""
            txtDBNameHR.Text = ""
            txtUserNameHR.Text = ""
            txtPWDHR.Text = ""
        End Try

        Return fail
    End Function

    Public Sub CreatePathPhoto()

        If Not Directory.Exists(Application.StartupPath & "\photo") Then
            Directory.CreateDirectory(Application.StartupPath & "\photo")
        End If
        If Not Directory.Exists(Application.StartupPath & "\photo\pers") Then
            Directory.CreateDirectory(Application.StartupPath & "\photo\pers")
        End If
        If Not Directory.Exists(Application.StartupPath & "\photo\pers\biophoto") Then
            Directory.CreateDirectory(Application.StartupPath & "\photo\pers\biophoto")
        End If
        If Not Directory.Exists(Application.StartupPath & "\photo\pers\userpic") Then
            Directory.CreateDirectory(Application.StartupPath & "\photo\pers\userpic")
        End If
    End Sub
    ''' <summary>
    ''' Holds 1 while Form1_Load runs and 2 once it finishes.
    ''' </summary>
    Dim ckFormLoad As Integer

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ckDB_CheckedChanged leaves the tabs alone while the load sets the box.
        ckFormLoad = 1
        ' The HR tab starts hidden and comes back only when the stored flag is set.
        TabControl1.TabPages.RemoveAt(1)
        Try : CreatePathPhoto()
        Catch ex As Exception
        End Try

        Try
            ' The return value is ignored, so the boxes below get whatever the shared fields hold
            ' even after a failed test.
            LoadRegistryZK()
            zkServer.Text = TSVName
            zkDatabase.Text = TDBName
            zkUser.Text = TUID
            zkPWD.Text = TPW
            Dim conDB As connExecute = Nothing
            Try
                conDB = New connExecute(0)
                conDB.Open()
                Dim reader As IDataReader
                reader = conDB.ExecuteReader("select * from ZFM_ConfigServer Where  id=1", Nothing, CommandBehavior.Default)
                ' Only the row with id=1 is requested; with no row, the paths stay empty and ckDB
                ' keeps its designer value.
                While reader.Read
                    txt_Path_server.Text = reader("Path_server") & ""
                    txt_Path_Web.Text = reader("Path_Web") & ""
                    ' The checkbox and the shared Ck_TigerDB flag are kept in step from the same
                    ' column.
                    If reader("Ck_TigerDB") = True Then
                        ckDB.Checked = True
                        Ck_TigerDB = True
                    Else
                        ckDB.Checked = False
                        Ck_TigerDB = False
                    End If
                End While
                reader.Close()
                conDB.Close()
                If ckDB.Checked = True Then
                    ' The tab must be inserted before LoadRegistryHR, because that method selects
                    ' index 1 on failure.
                    TabControl1.TabPages.Insert(1, TabPage2)
                    LoadRegistryHR()
                End If
            Catch ex As Exception
                If conDB IsNot Nothing Then conDB.Close()
                txt_Path_server.Text = ""
                txt_Path_Web.Text = ""
                ckDB.Checked = False
            End Try
            ckFormLoad = 2
        Catch ex As Exception
            MessageBox.Show("กรุณาตั้งค่าฐานข้อมูล", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Tests the settings typed into the four boxes. sqlcon is overwritten before the test, so it
    ''' keeps the typed values even when the connection fails.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            sqlcon = "server=" & zkServer.Text & ";database=" & zkDatabase.Text & ";uid=" & zkUser.Text & ";pwd=" & zkPWD.Text
            Dim conEX As New SqlConnection(sqlcon)

            conEX.Open()
            Dim cmd As SqlCommand = conEX.CreateCommand
            cmd.CommandText = "SELECT SERVERPROPERTY('ProductVersion') AS 'ProductVersion'"
            Dim VersionSQL As String = cmd.ExecuteScalar & ""
            conEX.Close()
            ' Val reads the version only up to the second dot, so "10.50.1600.1" gives 10.5 and
            ' passes, while "9.00.5000" gives 9 and is rejected.
            If Val(VersionSQL) < 10 Then
                MessageBox.Show("ไม่สามารถใช้กับ SQL Server ที่ต่ำกว่า SQL 2008 ได้", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            MessageBox.Show("Connection Success", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Connect Fail", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
