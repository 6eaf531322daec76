' Saves HR database connection settings and checks photo files against person records. Button5
' writes the settings to the registry first, then opens a SQL Server connection and creates a
' change-log table and an update trigger on PNT_Person. Each stage that fails shows an error and
' stops the later stages. Button9 loads ZFP_Person card IDs, looks for a matching .jpg in a
' folder, and sets or clears each person's photo path. A failed row update does not stop the loop.
Imports System.Data.Common
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Hikvision"

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim RegKey As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key when it exists and creates it otherwise, so each save
        ' overwrites the same named values.
        RegKey = Registry.LocalMachine.CreateSubKey("Software\Tiger\HR")
        Dim ConStr, serverName, dbName, uID, pwd As String


        serverName = Trim(txtServerNameHR.Text)
        dbName = Trim(txtDBNameHR.Text)
        uID = Trim(txtUserNameHR.Text)
        pwd = Trim(txtPWDHR.Text)
        ' A non-empty password is stored as "#" followed by the MyCrypt result. An empty one is
        ' stored empty, with no prefix.
        If pwd.Length > 0 Then
            Dim crypt As New MyCrypt
            pwd = crypt.Encrypt(pwd)
            pwd = "#" & pwd
        End If

        RegKey.SetValue("TypeDatabase", "1")
        RegKey.SetValue("ServerName", serverName)
        RegKey.SetValue("DatabaseName", dbName)
        RegKey.SetValue("UserID", uID)
        RegKey.SetValue("Password2", pwd)
        RegKey.Close()


        ' The connection uses the plain trimmed text box password, not the encrypted registry
        ' value.
        ConStr = "server=" & serverName & ";database=" & dbName & ";uid=" & uID & ";pwd=" & Trim(txtPWDHR.Text)
        Dim objConnection As New SqlConnection(ConStr)
        Dim objCommand As DbCommand
        objCommand = objConnection.CreateCommand

        ' The registry values are already written here, so if the connection fails to open they
        ' stay saved, and the failure is shown.
        Try
            If objConnection.State = ConnectionState.Closed Then objConnection.Open()
        Catch ex As Exception
            MessageBox.Show("Connect (HR) Fail", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        ' A rerun against an existing table fails at CREATE with 2714, which is passed over, and the
        ' two default constraints are not added again. Any other error is shown and ends the save.
        Try
            ' PID is an identity key. isUpdate and CommitDate get their defaults only from the two
            ' ALTER statements that follow.
            objCommand.CommandText = "CREATE TABLE [PNT_PersonForTigerWeb]([PID] [numeric](18, 0) IDENTITY(1,1) NOT NULL,[personid] [numeric](18, 0) NULL,[PersonCode] [nvarchar](50) NULL,[PersonCardID] [nvarchar](50) NULL,[FnameT] [nvarchar](250) NULL,[LnameT] [nvarchar](250) NULL,[FnameE] [nvarchar](250) NULL,[LnameE] [nvarchar](250) NULL,[Cmb1ID] [numeric](18, 0) NULL,[Cmb2ID] [numeric](18, 0) NULL,[PositionID] [numeric](18, 0) NULL,[CompanyID] [numeric](18, 0) NULL,[Action_] [nvarchar](50) NULL,[isUpdate] [bit] NULL,[CommitDate] [datetime] NULL,CONSTRAINT [PK_PNT_PersonForTigerWeb] PRIMARY KEY CLUSTERED ([PID] ASC) ON [PRIMARY] ) ON [PRIMARY]"
            objCommand.ExecuteNonQuery()
            ' If CREATE TABLE succeeds but this ALTER fails, the table stays without its defaults.
            ' A later save then stops at 2714 before reaching the ALTERs.
            objCommand.CommandText = "ALTER TABLE [PNT_PersonForTigerWeb] ADD CONSTRAINT [DF_PNT_PersonForTigerWeb_isUpdate] DEFAULT ((0)) FOR [isUpdate]"
            objCommand.ExecuteNonQuery()
            objCommand.CommandText = "ALTER TABLE [PNT_PersonForTigerWeb] ADD CONSTRAINT [DF_PNT_PersonForTigerWeb_CommitDate] DEFAULT (getdate()) FOR [CommitDate]"
            objCommand.ExecuteNonQuery()
        Catch ex As SqlException When ex.Number = 2714
        Catch ex As Exception
            objConnection.Close()
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        Try
            ' A resignstatus change logs a 'delete' row for each person the update changes. A change
            ' to the listed fields logs an 'update' row for each of those persons whose company has
            ' ChkSendPersonToFingerScan=1.
            objCommand.CommandText = "CREATE trigger [Person_TriggerForTigerweb] on [PNT_Person] after UPDATE " & _
            "as " & _
            "SET NOCOUNT ON; " & _
            "IF UPDATE(resignstatus) BEGIN " & _
            "INSERT into PNT_PersonForTigerWeb(personid,PersonCardID,Action_) " & _
            "SELECT PersonID,PersonCardID,'delete' from deleted i; END " & _
            "IF UPDATE(PersonCode) or UPDATE(PersonCardID) or Update(FnameT) or UPDATE(LnameT) or UPDATE(FnameE) or UPDATE(LnameE) or UPDATE(Cmb1ID) or UPDATE(Cmb2ID) or UPDATE(PositionID) " & _
            "BEGIN INSERT into PNT_PersonForTigerWeb(personid,PersonCode,PersonCardID,FnameT,LnameT,FnameE,LnameE,Cmb1ID,Cmb2ID,PositionID,CompanyID,Action_) " & _
            "SELECT PersonID,PersonCode,PersonCardID,FnameT,LnameT,FnameE,LnameE,Cmb1ID,Cmb2ID,PositionID,CompanyID,'update' from inserted i where exists (SELECT * from COM_Company b where ChkSendPersonToFingerScan=1 and i.CompanyID = b.ID_Company); " & _
            "END"

            objCommand.ExecuteNonQuery()
        Catch ex As SqlException When ex.Number = 2714
        Catch ex As Exception
            objConnection.Close()
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        objConnection.Close()

        ' Shown whenever both stages end without an unhandled error, including when both were
        ' skipped as already existing.
        MessageBox.Show("บันทึกการติดตั้งค่า เรียบร้อย", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub





#End Region
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Dim ds As New DataSet
        Dim mydata As New Mydata(TypeDatabase, "")
        Try
            ' A new DataSet has no ZFP_Person table, so this throws. The empty catch ignores it.
            ds.Tables.Item("ZFP_Person").Clear()
        Catch ex As Exception

        End Try
        Try
            mydata.GetDataset(ds, "select PersonID,PersonCardID from ZFP_Person", "ZFP_Person", False)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        ' One connExecute is reused for every row. cmdConnection is called before each
        ' ExecuteNonQuery.
        Dim cmd As New connExecute(0)

        Dim createTimeText As String
        Dim failure As String = ""
        For Each itm As DataRow In ds.Tables("ZFP_Person").Rows
            Dim strFile As String
            ' For example, a folder of D:\photos and card ID A12 give D:\photos\A12.jpg.
            strFile = txt_Path_server.Text & "\" & itm("PersonCardID") & "" & ".jpg"
            If System.IO.File.Exists(strFile) = True Then
                Dim myinfo As New DirectoryInfo(strFile)
                Dim createtime As Date = myinfo.CreationTime
                ' The fixed pattern and cultureEnUS keep the text independent of the machine's
                ' regional settings.
                createTimeText = createtime.ToString("yyyy-MM-dd HH:mm:ss", cultureEnUS)
                Try
                    ' The stored path is a fixed '/pers/biophoto/<card>.jpg' form, not the local
                    ' file path. Quotes in the card ID are doubled. Val turns a non-numeric
                    ' PersonID into 0.
                    cmd.sqlStr = "update ZFP_Person set BioPhotoPath='/pers/biophoto/" & Replace(itm("PersonCardID") & "", "'", "''") & ".jpg',CommitTimeBioPhoto='" & createTimeText & "' where personid=" & Val(itm("PersonID") & "") & ""
                    cmd.cmdConnection()
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    ' Only the latest error message is kept, and the loop goes on to the next
                    ' person.
                    failure = ex.Message
                End Try
            Else
                Try
                    ' A missing file clears BioPhotoPath but leaves CommitTimeBioPhoto as it was.
                    cmd.sqlStr = "update ZFP_Person set BioPhotoPath='' where personid=" & Val(itm("PersonID") & "") & ""
                    cmd.cmdConnection()
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    failure = ex.Message
                End Try
            End If

        Next
        cmd.Close()
        ' One error dialog is shown after all rows, with the last failure only.
        If failure <> "" Then
            MessageBox.Show(failure, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("เช็ครูปภาพในพาท สำเร็จ", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
End Class
