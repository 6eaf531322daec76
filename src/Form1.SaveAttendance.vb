' Button1's click handler saves the connection settings typed on the form to the registry. It then
' uses one connExecute connection to create or extend the tables, columns, defaults and indexes of
' the T-SQL database, and to fill their lookup rows. Most schema steps sit in their own Try with
' an empty Catch, so a step that fails because its object already exists is skipped and the
' handler can be run again on a database that is already set up. Seed rows arrive in several ways:
' inside the CREATE's Try, checked key by key, or truncated and reinserted every run. After the
' setup connection closes, CreateReturnBio and createReturn run, and a second connection writes
' the server and web paths into ZFM_ConfigServer last.
Imports Microsoft.Win32

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the save in a fixed order: registry first, then the schema work on one connection, then
    ''' CreateReturnBio and createReturn, and last the path update on a second connection. The
    ''' registry values are written before any database work starts, so they persist even when a
    ''' later step throws and ends the handler early.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' TypeDatabase is a shared field of the form and is set before anything else runs, so it
        ' holds 1 even if the registry or database work below fails. The same value goes to the
        ' registry as the text "1".
        TypeDatabase = 1
        Dim regkey As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the subkey if it already exists or creates it, and returns a writable
        ' key. Nothing here catches its exceptions, so a failure to open it ends the handler
        ' before any database work begins.
        regkey = Registry.LocalMachine.CreateSubKey("Software\Tiger\Hikvision")

        ' Trim drops leading and trailing spaces, so a server typed as "  db01 " is stored as
        ' "db01". An empty box stores an empty string.
        Dim zServerDB_tmp As String = Trim(zkServer.Text)
        Dim zDatabaseDB_tmp As String = Trim(zkDatabase.Text)
        Dim zUserDB_tmp As String = Trim(zkUser.Text)
        Dim zPwdDB_tmp As String = Trim(zkPWD.Text)

        ' Only a non-empty password is encrypted and given the "#" prefix. An empty box skips both
        ' steps and is written as an empty string, so the stored value begins with "#" exactly
        ' when MyCrypt.Encrypt ran.
        If zPwdDB_tmp.Length > 0 Then
            Dim crypt As New MyCrypt
            zPwdDB_tmp = crypt.Encrypt(zPwdDB_tmp)
            zPwdDB_tmp = "#" + zPwdDB_tmp
        End If

        ' SetValue receives a String each time, so every entry is stored as a string value;
        ' TypeDatabase is written as the text "1", not as a number.
        regkey.SetValue("TypeDatabase", "1")
        regkey.SetValue("ServerName", zServerDB_tmp)
        regkey.SetValue("DatabaseName", zDatabaseDB_tmp)
        regkey.SetValue("UserID", zUserDB_tmp)
        regkey.SetValue("Password", zPwdDB_tmp)
        ' Closing the key releases the handle. The five values are already set, so a failure in
        ' the database work below does not undo them.
        regkey.Close()

        '------------------------------------------------------------------------------------------------
        '20161220
        Dim existingUserName As String

        ' This one connection object is used for every schema step down to the Close call below.
        ' It uses the shared sqlcon of the start or of the last Test Connection; when it cannot
        ' open, the failure is shown and nothing more is done.
        Dim zoconn As New connExecute(0)
        ' cmdConnection is the only call made on this object before the schema work starts. If it
        ' throws, one message box is shown and the handler returns; the registry values and
        ' TypeDatabase stay as already written.
        Try
            zoconn.cmdConnection()
        Catch ex As Exception
            MessageBox.Show("Connect Fail", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        ' Creates ZFM_Cmb1 and gives it a placeholder row with ID 1 and "-" in each text column.
        ' The insert shares the Try with the CREATE. On a rerun the CREATE fails because the table
        ' exists, and control jumps to the empty Catch. The seed row is therefore added only when
        ' the table is new, and any later edits to row 1 survive each save.
        Try

            '=============== Create table master data
            zoconn.sqlStr = "CREATE TABLE [ZFM_Cmb1]([Cmb1ID] [numeric](18, 0) NOT NULL,[Cmb1Code] [nvarchar](50) NULL,[Cmb1NameT] [nvarchar](150) NULL,[Cmb1NameE] [nvarchar](150) NULL," & _
                            " CONSTRAINT [PK_WFM_Cmb1] PRIMARY KEY CLUSTERED ([Cmb1ID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            ' Every statement in this handler follows the same order: assign sqlStr, call cmdTxt,
            ' add any parameters, then execute. New statements should keep that order.
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            ' Running this insert on its own against an existing table would hit the primary key
            ' on Cmb1ID 1. Because it follows the CREATE inside the same Try, it is never
            ' attempted in that case.
            zoconn.sqlStr = " insert into ZFM_Cmb1(Cmb1ID,Cmb1Code,Cmb1NameT,Cmb1NameE) values(1,'-','-','-') "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        ' ZFM_Cmb2 repeats the Cmb1 create-and-seed pattern with its own placeholder row 1. Here
        ' Cmb2Code is nvarchar(20) rather than 50.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFM_Cmb2]([Cmb2ID] [numeric](18, 0) NOT NULL,[Cmb2Code] [nvarchar](20) NULL,[Cmb2NameT] [nvarchar](150) NULL,[Cmb2NameE] [nvarchar](150) NULL,CONSTRAINT [PK_WFM_Cmb2] PRIMARY KEY CLUSTERED ([Cmb2ID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = " insert into ZFM_Cmb2(Cmb2ID,Cmb2Code,Cmb2NameT,Cmb2NameE) values(1,'-','-','-') "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' ZFM_Position uses the same create-and-seed pattern, again with a placeholder row at ID
        ' 1.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFM_Position]([PositionID] [numeric](18, 0) NOT NULL,[PositionCode] [nvarchar](50) NULL,[PositionNameT] [nvarchar](150) NULL,[PositionNameE] [nvarchar](150) NULL,CONSTRAINT [PK_WFM_Position] PRIMARY KEY CLUSTERED ([PositionID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = " insert into ZFM_Position(PositionID,PositionCode,PositionNameT,PositionNameE) values(1,'-','-','-') "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' ZFM_ConfigServer holds one settings row with ID 1, created here with Ck_TigerDB 0,
        ' LastUpdateDB 1 and SendLang 'T'. The update at the end of the handler selects this row
        ' by ID=1. On a database where the table already existed without that row, that update
        ' changes nothing.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFM_ConfigServer]([ID] [int] NOT NULL,[Path_server] [nvarchar](1000) NULL,[Path_Web] [nvarchar](1000) NULL,[Ck_TigerDB] [bit] NULL,LastUpdateDB int null,SendLang [nvarchar](1),CONSTRAINT [PK_ZFM_ConfigServer] PRIMARY KEY CLUSTERED ([ID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = " insert into ZFM_ConfigServer(ID,Ck_TigerDB,LastUpdateDB,SendLang) values(1,0,1,'T') "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' ZFM_Machine gets an identity MachID that starts at 1 and steps by 1, so inserts do not
        ' supply an ID. No row is seeded, and many later ALTERs add columns to this table.
        Try

            zoconn.sqlStr = "CREATE TABLE [ZFM_Machine]([MachID] [numeric](18, 0) IDENTITY(1,1) NOT NULL,[MachName] [nvarchar](50) NULL,[SN] [nvarchar](20) NULL,[SN_Code] [nvarchar](50) NULL,[Last_Time] [datetime] NULL,[ATTLOGStamp] [nvarchar](20) NULL,[OPERLOGStamp] [nvarchar](20) NULL,[USERINFOStamp] [nvarchar](20) NULL,[PHOTOStamp] [nvarchar](20) NULL,[BIODATAStamp] [nvarchar](20) NULL," & _
             "[FWVersion] [nvarchar](30) NULL," & _
             "[FPCount] [int] NULL,[TransactionCount] [int] NULL,[UserCount] [int] NULL," & _
             "[MainTime] [nvarchar](20) NULL,[FlashSize] [nvarchar](10) NULL,[FreeFlashSize] [nvarchar](10) NULL,[Language] [nvarchar](30) NULL,[IPAddress] [nvarchar](20) NULL,[ZoneID] [numeric](18, 0) NULL,	[Remark] [nvarchar](250) NULL," & _
             " CONSTRAINT [PK_WFM_Machine_1] PRIMARY KEY CLUSTERED ([MachID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try


        ' ZFM_opLogtype is created only if absent, but its rows are rebuilt on every save: the
        ' truncate below empties the table and the loop refills it.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFM_opLogtype]([OptypeID] [int] NOT NULL,[OpLog_type] [nvarchar](50) NULL,[OpLog_typeTh] [nvarchar](50) NULL,CONSTRAINT [PK_WFM_opLogtype] PRIMARY KEY CLUSTERED ([OptypeID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' The truncate has its own Try, so the refill does not depend on whether the CREATE ran.
        ' Once the table is empty, the loop's IDs 0 to 32 cannot collide with old rows on the
        ' OptypeID key.
        Try
            zoconn.sqlStr = "truncate table ZFM_opLogtype"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' An upper bound of 39 gives slots 0 through 39. The loop below fills and reads 0 through
        ' 32, and each index becomes the OptypeID stored for that text.
        Dim i_OpLogtype(39) As String

        '0 Power ON Device 
        i_OpLogtype(0) = "Power ON Device"
        '1 Power OFF Device 
        i_OpLogtype(1) = "Power OFF Device"
        '2 Fail Verification 
        i_OpLogtype(2) = "Fail Verification"
        '3 Generate an Alarm  
        i_OpLogtype(3) = "Generate an Alarm"
        '4 Entering Menu 
        i_OpLogtype(4) = "Enter Menu"
        '5 Modify Configuration 
        i_OpLogtype(5) = "Modify Configuration"
        '6 Enroll Fingerprint 
        i_OpLogtype(6) = "Enroll FingerPrint"
        '7 Enroll Password 
        i_OpLogtype(7) = "Enroll Password"
        '8 Enroll HID Card 
        i_OpLogtype(8) = "Enroll HID Card"
        '9 Delete a User
        i_OpLogtype(9) = "Delete one User"
        '10 Delete a Fingerprint 
        i_OpLogtype(10) = "Delete FingerPrint"
        '11 Delete Password 
        i_OpLogtype(11) = "Delete Password"
        '12 Delete RF Card 
        i_OpLogtype(12) = "Delete RF Card"
        '13 Purge Data
        i_OpLogtype(13) = "Purge Data"
        '14 Create MF Card 
        i_OpLogtype(14) = "Create MF Card"
        '15 Enroll MF Card 
        i_OpLogtype(15) = "Enroll MF Card"
        '16 Register MF Card  
        i_OpLogtype(16) = "Register MF Card"
        '17 Delete MF Card  
        i_OpLogtype(17) = "Delete MF Card"
        '18 Clean MF Card 
        i_OpLogtype(18) = "Clean MF Card"
        '19 Copy Data to Card
        i_OpLogtype(19) = "Copy Data to Card"
        '20 Copy C. D. to Device 
        i_OpLogtype(20) = "Copy C. D. to Device"
        '21 Set New Time 
        i_OpLogtype(21) = "Set New Time"
        '22 Factory Setting 
        i_OpLogtype(22) = "Factory Setting"
        '23 Delete Att. Records 
        i_OpLogtype(23) = "Delete Att. Records"
        '24 Clean Admin. Privilege 
        i_OpLogtype(24) = "Clean Admin. Privilege"
        '25 Modify Group Settings 
        i_OpLogtype(25) = "Modify Group Settings"
        '26 Modify User AC Settings 
        i_OpLogtype(26) = "Modify User AC Settings"
        '27 Modify Time Zone 
        i_OpLogtype(27) = "Modify Time Zone"
        '28 Modify Unlock Settings 
        i_OpLogtype(28) = "Modify Unlock Settings"
        '29 Open Door Lock  
        i_OpLogtype(29) = "Open Door Lock"
        '30 Enroll one User
        i_OpLogtype(30) = "Enroll one User"
        '31 Modify Fp template
        i_OpLogtype(31) = "Modify FP Template"
        '32 Duress Alarm
        i_OpLogtype(32) = "Duress Alarm"

        ' The loop counter doubles as the OptypeID value in each insert.
        Dim ic_OpLogtype As Integer = 0

        ' Each insert is built by concatenating the index and text straight into the SQL, and the
        ' same English text is written to both OpLog_type and OpLog_typeTh. This works because
        ' none of the 33 texts contains a single quote; a new entry with an apostrophe would need
        ' it doubled. The loop is not inside a Try, so an insert error leaves the handler and
        ' skips every step after it.
        For ic_OpLogtype = 0 To 32
            zoconn.sqlStr = "insert into ZFM_opLogtype(OptypeID,OpLog_type,OpLog_typeTh) values(" & ic_OpLogtype & ",'" & i_OpLogtype(ic_OpLogtype) & "','" & i_OpLogtype(ic_OpLogtype) & "') "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Next

        ' ZFM_User gets an identity User_id, and the ALTER in the same Try adds a getdate()
        ' default on DateCreate. On a rerun the CREATE fails first, so the ALTER is skipped as
        ' well and never meets the constraint name that already exists.
        Try

            zoconn.sqlStr = "CREATE TABLE [ZFM_User]([User_id] [numeric](18, 0) IDENTITY(1,1) NOT NULL,[UserName] [nvarchar](50) NULL,[PWD] [nvarchar](50) NULL,[DateCreate] [datetime] NULL,[email] [nvarchar](50) NULL,[IsTiger] [bit] NULL,CONSTRAINT [PK_ZFM_User] PRIMARY KEY CLUSTERED ([User_id] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "ALTER TABLE [ZFM_User] ADD  CONSTRAINT [DF_ZFM_User_DateCreate]  DEFAULT (getdate()) FOR [DateCreate]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        ' The query has no WHERE clause, so it returns the UserName of whatever row comes first.
        ' The check below looks only at whether that one value is empty.
        zoconn.sqlStr = " SELECT UserName From ZFM_User "
        zoconn.cmdTxt()
        existingUserName = zoconn.ExecuteScalar("", Nothing)

        ' If the table has no rows, the scalar is Nothing, and Nothing compares equal to "" here.
        ' The password comes from the DefaultAdminPassword setting of the program's .config file.
        If existingUserName = "" Then
            ' The single ? placeholder takes the one value added by sqlParameter_Value after
            ' cmdTxt. IsTiger is set to 0, and DateCreate falls back to its getdate() default.
            zoconn.sqlStr = "INSERT INTO  [ZFM_User] ([UserName],[PWD],[IsTiger]) values('admin',?,0)"
            zoconn.cmdTxt()
            zoconn.sqlParameter_Value("@PWD", "NV", My.Settings.DefaultAdminPassword)
            zoconn.ExecuteNonQuery()
        End If

        ' ZFM_Zone is created with no seed rows.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFM_Zone]([ZoneID] [numeric](18, 0) NOT NULL,[ZoneCode] [nvarchar](50) NULL,[ZoneNameT] [nvarchar](250) NULL,[ZoneNameE] [nvarchar](250) NULL,CONSTRAINT [PK_ZFM_Zone] PRIMARY KEY CLUSTERED ([ZoneID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' ZFP_CommanManchine gets an identity Cmd_ID and a getdate() default on CmdCommitTime. A
        ' new command row is stamped with its insert time unless the insert gives a value.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_CommanManchine]([Cmd_ID] [numeric](18, 0) IDENTITY(1,1) NOT NULL,[MachID] [numeric](18, 0) NOT NULL,[CmdContent] [nvarchar](max) NOT NULL,[CmdCommitTime] [datetime] NULL,[CmdTransTime] [datetime] NULL,[CmdOverTime] [datetime] NULL,[CmdReturn] [int] NULL,[User_id] [int] NULL," & _
                            "CONSTRAINT [PK_WFP_CommanManchine] PRIMARY KEY CLUSTERED ([Cmd_ID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "ALTER TABLE [ZFP_CommanManchine] ADD  CONSTRAINT [DF_WFP_CommanManchine_CmdCommitTime]  DEFAULT (getdate()) FOR [CmdCommitTime]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' statusDel is added in its own Try so that it also reaches tables created before the
        ' column existed. The column is nullable and the ADD has no WITH VALUES, so rows already
        ' present keep NULL; only rows inserted afterwards get the default 0.
        Try
            zoconn.sqlStr = "ALTER TABLE [ZFP_CommanManchine] ADD [statusDel] [bit] NULL CONSTRAINT [DF_ZFP_CommanManchine_statusDel]  DEFAULT ((0))"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' ZFP_ExportFormat is created empty; the checks below fill its rows one ID at a time.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_ExportFormat]([ExportID] [int] NOT NULL,[Column_Name] [nvarchar](50) NULL,[FormatText] [nvarchar](50) NULL,[order_] [int] NULL,[ShowText] [bit] NULL,[spec_] [int] NULL,CONSTRAINT [PK_ZFP_ExportFormat] PRIMARY KEY CLUSTERED ([ExportID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' existingExportID is reused for each of the IDs 0 through 16 below.
        Dim existingExportID As String

        ' Each of the seventeen IDs gets its own SELECT, and the row is inserted only if
        ' ExecuteScalar comes back empty. A rerun therefore restores just the missing rows and
        ' leaves existing ones untouched, including values a user changed. For example, if only
        ' row 5 was deleted, the next save inserts row 5 and skips the other sixteen. None of
        ' these checks or inserts is inside a Try.
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 0 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            ' In every row order_ equals ExportID, from 0 to 16. ShowText is 0 for rows 0, 14, 15
            ' and 16 and -1 for rows 1 to 13. spec_ is 1 in every row except row 16.
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(0,'ปี พ.ศ./ค.ศ.','US',0,0,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If

        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 1 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            ' Column_Name usually holds a Thai label and an English label separated by '/'. Rows
            ' 10 and 11 carry only the Thai text, and rows 12 to 14 carry only English.
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(1,'วันที่/Date','dd/MM/yyyy',1,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 2 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            ' FormatText holds text of different kinds across the rows: patterns such as
            ' 'dd/MM/yyyy' and 'HH:mm', digit strings such as '00' and '00000', and plain numbers
            ' such as '10' or '20'. It is stored exactly as written.
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(2,'เวลา/Time','HH:mm',2,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From ZFP_ExportFormat  Where ExportID = 3 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(3,'รหัสเครื่อง/MachCode','00',3,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 4 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(4,'รหัสบัตรรูด/PersonCardID','00000',4,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 5 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(5,'ชื่อ/Name','10',5,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 6 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(6,'นามสกุล/Surname','10',6,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 7 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(7,'รหัสพนักงาน/PersonCode','10',7,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 8 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(8,'ฝ่าย/Section','20',8,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 9 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(9,'แผนก/Department','20',9,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 10 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(10,'ชื่อเครื่อง','20',10,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 11 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(11,'โซน','20',11,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 12 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(12,'In/Out','1',12,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 13 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(13,'Serial number','13',13,-1,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 14 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            ' Rows 14 and 15 are the first with ShowText 0 since row 0, and row 16 also sets spec_
            ' to 0.
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(14,'WorkCode','9',14,0,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 15 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(15,'รูปแบบสแกน/VerifyMode','8',15,0,1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If
        zoconn.sqlStr = " SELECT ExportID From  ZFP_ExportFormat  Where ExportID = 16 "
        zoconn.cmdTxt()
        existingExportID = zoconn.ExecuteScalar("", Nothing)

        If existingExportID = "" Then
            zoconn.sqlStr = " insert into [ZFP_ExportFormat](ExportID,Column_Name,FormatText,order_,ShowText,spec_) values(16,'อุณหภูมิ/Temperature','4',16,0,0) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        End If

        ' ZFP_OpLogManchine is keyed on MachID, OPTime and OptypeID together, so a second entry of
        ' the same type from the same machine at the same time is rejected. Opt_ID is an identity
        ' column but is not part of the key.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_OpLogManchine]([MachID] [numeric](18, 0) NOT NULL,[OPTime] [datetime] NOT NULL,[OptypeID] [int] NOT NULL,[Opt_ID] [numeric](18, 0) IDENTITY(1,1) NOT NULL,CONSTRAINT [PK_WFP_OpLogManchine] PRIMARY KEY CLUSTERED ([MachID] ASC,[OPTime] ASC,[OptypeID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' ZFP_PersonID is not the right name: ZFP_Person keys on a supplied PersonID rather than
        ' an identity. PersonCardID is the column that the link tables below use, and it gets its
        ' own index further down. Cmb1ID, Cmb2ID and PositionID are numeric like the keys of the
        ' three master tables above, but no foreign keys are declared.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_Person]([PersonID] [numeric](18, 0) NOT NULL,[PersonCode] [nvarchar](50) NULL,[PersonCardID] [nvarchar](50) NULL,[FnameT] [nvarchar](50) NULL,[LnameT] [nvarchar](50) NULL,[FnameE] [nvarchar](50) NULL,[LnameE] [nvarchar](50) NULL,[pass_Word] [nvarchar](50) NULL,[privilege_] [numeric](18, 0) NULL,[CardProx] [nvarchar](50) NULL,[TZ] [nvarchar](100) NULL,[Cmb1ID] [numeric](18, 0) NULL,[Cmb2ID] [numeric](18, 0) NULL,[PositionID] [numeric](18, 0) NULL,[CompanyID] [numeric](18, 0) NULL,[group_] [nvarchar](100) NULL,[PersonPic] [image] NULL,[PicPath] [nvarchar](250) NULL,CONSTRAINT [PK_WFP_Person] PRIMARY KEY CLUSTERED ([PersonID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' ZFP_Person_Machine pairs a card ID with a machine. The two-column key lets one card
        ' appear on many machines, but only once per machine.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_Person_Machine]([PersonCardID] [nvarchar](50) NOT NULL,[MachID] [numeric](18, 0) NOT NULL,CONSTRAINT [PK_WFP_Person_Machine] PRIMARY KEY CLUSTERED ([PersonCardID] ASC,[MachID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' ZFP_PersonFinger stores one template per card ID and fingerID. TEXTIMAGE_ON puts the
        ' ntext data on the same PRIMARY filegroup as the rows.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_PersonFinger]([PersonCardID] [nvarchar](50) NOT NULL,[fingerID] [int] NOT NULL,[Template] [ntext] NULL,CONSTRAINT [PK_WFP_PersonFinger] PRIMARY KEY CLUSTERED ([PersonCardID] ASC,[fingerID] ASC ) ON [PRIMARY] ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' ZFP_TimeInOut is keyed on card, machine and time. A second insert for card 'A1' on
        ' machine 3 at the same datetime as an existing row fails on the key. ID_TimeInout is an
        ' identity column outside the key.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_TimeInOut]([PersonCardID] [nvarchar](50) NOT NULL,[MachID] [numeric](18, 0) NOT NULL,[TimeInout] [datetime] NOT NULL,[InOutMode] [nvarchar](10) NULL,[ID_TimeInout] [numeric](18, 0) IDENTITY(1,1) NOT NULL,CONSTRAINT [PK_WFP_TimeInOut] PRIMARY KEY CLUSTERED ([PersonCardID] ASC,[MachID] ASC,[TimeInout] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' ZFP_User_Zone is a link table with one row per user and zone pair.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_User_Zone]([User_id] [numeric](18, 0) NOT NULL,[ZoneID] [numeric](18, 0) NOT NULL,CONSTRAINT [PK_ZFP_User_Zone] PRIMARY KEY CLUSTERED ([User_id] ASC,[ZoneID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' ZFP_TmpMach and ZFP_TmpEmp both key on a pair that includes User_id, so each user has a
        ' separate set of machine or card rows in them.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_TmpMach]([MachID] [numeric](18, 0) NOT NULL,[User_id] [numeric](18, 0) NOT NULL,CONSTRAINT [PK_ZFP_TmpMach] PRIMARY KEY CLUSTERED ([MachID] ASC,[User_id] ASC  ) ON [PRIMARY] ) ON [PRIMARY] "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_TmpEmp]([PersonCardID] [nvarchar](50) NOT NULL,[User_id] [numeric](18, 0) NOT NULL,CONSTRAINT [PK_ZFP_TmpEmp] PRIMARY KEY CLUSTERED ([PersonCardID] ASC,[User_id] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' ZFM_WebNews has an identity key and a text column for New_Detail, which is why the
        ' CREATE carries a TEXTIMAGE_ON clause.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFM_WebNews]([New_ID] [numeric](18, 0) IDENTITY(1,1) NOT NULL,[New_Head] [nvarchar](1000) NULL,[New_Detail] [text] NULL,[New_Person] [nvarchar](100) NULL,[New_email] [nvarchar](100) NULL,[New_date] [datetime] NULL,[New_pic] [nvarchar](50) NULL,[New_Ip] [nvarchar](50) NULL,[companyid] [numeric](18, 0) NULL,[PersonID] [numeric](18, 0) NULL,CONSTRAINT [PK_ZFM_WebNews] PRIMARY KEY CLUSTERED ( [New_ID] ASC ) ON [PRIMARY] ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' ZFP_ShowPhoto is keyed on SN and DateI, so a serial number can hold one row per
        ' datetime.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_ShowPhoto]([SN] [nvarchar](50) NOT NULL,[DateI] [datetime] NOT NULL,[PersonCardID] [nvarchar](50) NULL,[PathFile] [nvarchar](300) NULL,[MachID] [numeric](18, 0) NULL,CONSTRAINT [PK_ZFP_ShowPhoto] PRIMARY KEY CLUSTERED ([SN] ASC,[DateI] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' From here on most steps add columns to tables created earlier. Where the column already
        ' exists the ADD fails and the empty Catch skips it. Each ALTER must therefore come after
        ' the CREATE of its table.
        Try
            zoconn.sqlStr = "Alter table ZFP_TimeInOut add VerifyMode [numeric](18, 0)"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' chkCompany is nullable with no default, so existing users get NULL.
        Try
            zoconn.sqlStr = "Alter table ZFM_User add chkCompany [nvarchar](100) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' The CREATE and the ALTER that adds the getdate() default on LUP are sent together as a
        ' single batch in one call.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_Logfile]([LogID] [numeric](18, 0) IDENTITY(1,1) NOT NULL,[PersonID] [numeric](18, 0) NULL,[EditType] [nvarchar](150) NULL,[OldValue] [nvarchar](200) NULL,[NewValue] [nvarchar](200) NULL,[User_id] [numeric](18, 0) NULL,[LUP]  [datetime] NULL,  CONSTRAINT [PK_ZFP_Logfile] PRIMARY KEY CLUSTERED  ( [LogID] ASC ) ON [PRIMARY] ) ON [PRIMARY] " & _
                             "ALTER TABLE [ZFP_Logfile] ADD  CONSTRAINT [DF_ZFP_Logfile_LUP]  DEFAULT (getdate()) FOR [LUP]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' ZFM_tblLabel is seeded with IDs 1 and 2, each holding a Thai and an English label. As in
        ' the other create-and-seed blocks, the two inserts run only when the CREATE succeeds.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFM_tblLabel](" & _
                " [ID] [numeric](18, 0) NOT NULL,[tblLabelT] [nvarchar](50) NULL,[tblLabelE] [nvarchar](50) NULL," & _
                " CONSTRAINT [PK_ZFM_tblLabel] PRIMARY KEY CLUSTERED ([ID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"

            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = " insert into [ZFM_tblLabel](ID,tblLabelT,tblLabelE) values(1,'ฝ่าย','Section') "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = " insert into [ZFM_tblLabel](ID,tblLabelT,tblLabelE) values(2,'แผนก','Department') "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' chkNewFW is NOT NULL with DEFAULT 0, so SQL Server fills 0 into every existing
            ' machine row when the column is added.
            zoconn.sqlStr = "Alter table ZFM_Machine add chkNewFW BIT NOT NULL DEFAULT 0"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' ZFM_Case holds a single row with Tcase 1, added only when the table is created.
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFM_Case]([Tcase] [int] NOT NULL," & _
                            " CONSTRAINT [PK_ZFM_Case] PRIMARY KEY CLUSTERED ([Tcase] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = " insert into [ZFM_Case](Tcase) values(1) "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

        Catch ex As Exception

        End Try
        Try
            ' The three indexes cover lookups by machine serial number, by machine and transmit
            ' time on commands, and by card ID on persons. On a rerun each CREATE INDEX fails
            ' because the name exists, and the step is skipped.
            zoconn.sqlStr = "CREATE NONCLUSTERED INDEX [IX_ZFM_Machine] ON [ZFM_Machine] ([SN] ASC ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "CREATE NONCLUSTERED INDEX [IX_ZFP_CommanManchine] ON [ZFP_CommanManchine] ([MachID] ASC,[CmdTransTime] ASC ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "CREATE NONCLUSTERED INDEX [IX_ZFP_Person] ON [ZFP_Person] ([PersonCardID] ASC ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' casegroup is a nullable one-character column, so settings rows that existed before
            ' the column was added get NULL.
            zoconn.sqlStr = "Alter table ZFM_ConfigServer add casegroup [nvarchar](1) NULL "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' One ALTER here adds two columns. An ALTER TABLE statement succeeds or fails as a
            ' whole, so if either column already exists, neither is added by this step.
            zoconn.sqlStr = "Alter table ZFP_PersonFinger add fingerNo [nvarchar](2) NULL , [PicFP] [image] NULL "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "Alter table ZFM_Machine add MachCode [nvarchar](50) NULL "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "Alter table ZFP_TimeInOut add WorkCode [nvarchar](50) NULL "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' ZFP_TimeFingerTmp is dropped and rebuilt on every save, so any rows in it are lost
            ' each time. On the very first run the DROP fails because the table does not exist
            ' yet, and that error is ignored.
            zoconn.sqlStr = "drop table ZFP_TimeFingerTmp"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' The rebuilt table has no key and no identity. It holds name and section text, ten
            ' datetime slots from Time1 to Time10, and a smallint CountT.
            zoconn.sqlStr = "CREATE TABLE [ZFP_TimeFingerTmp]([PersonCardID] [nvarchar](50) NULL,[PersonCode] [nvarchar](50) NULL,[FnameT] [nvarchar](150) NULL,[LnameT] [nvarchar](150) NULL,[FnameE] [nvarchar](150) NULL,[LnameE] [nvarchar](150) NULL,[Cmb1NameT] [nvarchar](150) NULL,[Cmb2NameT] [nvarchar](150) NULL,[PositionNameT] [nvarchar](150) NULL,[TimeInoutT] [datetime] NULL,[Time1] [datetime] NULL,[Time2] [datetime] NULL,[Time3] [datetime] NULL,[Time4] [datetime] NULL,[Time5] [datetime] NULL,[Time6] [datetime] NULL,[Time7] [datetime] NULL,[Time8] [datetime] NULL,[Time9] [datetime] NULL,[Time10] [datetime] NULL,[CountT] [smallint] NULL ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' Pwd2 is nvarchar(1000), far wider than the 50 characters of PWD.
            zoconn.sqlStr = "Alter table ZFM_User add Pwd2 [nvarchar](1000) NULL "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-------------------------------------------------------------
        Try
            ' ZFP_TimeFingerTmp2 is dropped and rebuilt the same way with the same columns, so
            ' both scratch tables start empty after each save that gets this far.
            zoconn.sqlStr = "drop table ZFP_TimeFingerTmp2"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_TimeFingerTmp2]([PersonCardID] [nvarchar](50) NULL,[PersonCode] [nvarchar](50) NULL,[FnameT] [nvarchar](150) NULL,[LnameT] [nvarchar](150) NULL,[FnameE] [nvarchar](150) NULL,[LnameE] [nvarchar](150) NULL,[Cmb1NameT] [nvarchar](150) NULL,[Cmb2NameT] [nvarchar](150) NULL,[PositionNameT] [nvarchar](150) NULL,[TimeInoutT] [datetime] NULL,[Time1] [datetime] NULL,[Time2] [datetime] NULL,[Time3] [datetime] NULL,[Time4] [datetime] NULL,[Time5] [datetime] NULL,[Time6] [datetime] NULL,[Time7] [datetime] NULL,[Time8] [datetime] NULL,[Time9] [datetime] NULL,[Time10] [datetime] NULL,[CountT] [smallint] NULL ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '-------------------------------------------------------------
        Try
            ' CommitTime is added as a nullable column, and a second ALTER in the same Try gives
            ' it a getdate() default. Existing time records keep NULL, while new inserts that omit
            ' the column get the insert time. On a rerun the ADD fails first, so the constraint is
            ' not added a second time.
            zoconn.sqlStr = "alter table ZFP_TimeInOut add CommitTime datetime NULL "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "ALTER TABLE [ZFP_TimeInOut] ADD  CONSTRAINT [DF_PK_WFP_TimeInOut_CommitTime]  DEFAULT (getdate()) FOR [CommitTime] "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' FaceCount is added on its own. The next step adds the palm count and the four
            ' maximum counters together, so that step is all or nothing.
            zoconn.sqlStr = "Alter TABLE [ZFM_Machine] add FaceCount int Null"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "Alter TABLE [ZFM_Machine] add PvCount int Null, MaxFingerCount int Null,MaxFaceCount int Null,MaxFvCount int Null,MaxPvCount int Null"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' ZFP_BioTemplate keeps raw template bytes as varbinary(max) under an identity BioID.
            ' Its BioType int column shares its name and type with the key of ZFM_BioType seeded
            ' below.
            zoconn.sqlStr = "CREATE TABLE [ZFP_BioTemplate]([BioID] [numeric](18, 0) IDENTITY(1,1) NOT NULL,[PersonCardID] [nvarchar](50) NULL,[TemplateNo] [nvarchar](50) NULL,[TemplateIndex] [int] NULL,[ValidFlag] [nvarchar](10) NULL,[IsDuress] [nvarchar](10) NULL,[BioType] [int] NULL,[MajorVer] [nvarchar](50) NULL,[MinorVer] [nvarchar](50) NULL,[DataFormat] [int] NULL,[Template] [varbinary](max) NULL,CONSTRAINT [PK_ZFP_BioTemplate] PRIMARY KEY CLUSTERED ([BioID] ASC ) ON [PRIMARY] ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try


        Try
            ' DeviceType is stored as text of up to ten characters.
            zoconn.sqlStr = "Alter table ZFM_Machine add DeviceType [nvarchar](10) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try

            ' ZFM_VerifyMode is created if missing and then, like ZFM_opLogtype, emptied and
            ' refilled on every save.
            zoconn.sqlStr = "CREATE TABLE [ZFM_VerifyMode]([VerifyID] [int] NOT NULL,[VerifyName] [nvarchar](250) NULL," & _
                            " CONSTRAINT [PK_ZFM_VerifyMode] PRIMARY KEY CLUSTERED ([VerifyID] ASC  ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        Try
            zoconn.sqlStr = "truncate table ZFM_VerifyMode"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' These inserts, VerifyID 0 through 29 and then 200, sit outside any Try. They rely on the
        ' truncate above having emptied the table, and any error leaves the handler before the
        ' later tables and the path update.
        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(0,'Automatic Identification') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(1,'Only Fingerprint') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(2,'Only Pin') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(3,'Only Password') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(4,'Only Card') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(5,'Fingerprint or Password') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(6,'Fingerprint and Card') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(7,'Card and Password') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(8,'Pin and Fingerprint') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(9,'Fingerprint and Password') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(10,'Card and Fingerprint') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        ' VerifyName does not have to be unique: IDs 7 and 11 carry the same text, and only
        ' VerifyID is the key.
        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(11,'Card and Password') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(12,'Fingerprint and Password and Card') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(13,'Pin and Password and Fingerprint') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(14,'Pin and Fingerprint or Card and Fingerprint') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(15,'Face') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(16,'Face and Finger') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(17,'Face and Password') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(18,'Face and Card') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(19,'Face and Finger and Card') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(20,'Face and Finger and Password') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(21,'Finger vein') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(22,'Finger vein and Password') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(23,'Finger vein and Card') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(24,'Finger vein and Password and Card') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(25,'Palm') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(26,'Palm and Card') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(27,'Palm and Face') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(28,'Palm and Fingerprint') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(29,'Palm and Fingerprint and Face') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        ' ID 200 is stored with the name 'Others', well past the 0 to 29 run.
        zoconn.sqlStr = "insert into ZFM_VerifyMode(VerifyID,VerifyName) values(200,'Others') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        Try
            ' ZFM_DeviceEvent follows the same pattern: create if missing, truncate, then refill
            ' with inserts outside any Try.
            zoconn.sqlStr = "CREATE TABLE [ZFM_DeviceEvent]([EventID] [int] NOT NULL,[EventName] [nvarchar](250) NULL,[EventLevel] [int] NULL,CONSTRAINT [PK_ZFM_DeviceEvent] PRIMARY KEY CLUSTERED ([EventID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        Try
            zoconn.sqlStr = "truncate table ZFM_DeviceEvent"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' The EventIDs are not contiguous; 6 and 12 to 20, for example, do not appear. EventLevel
        ' is 2 for rows 28, 100, 101, 102 and 700. It is 1 for 21 to 24, 26, 27, 29, 36, 37 and
        ' 48, and 0 for the rest.
        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(0,'Normal Verify Open',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(1,'Verify During Passage Mode Time Zone',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(2,'First-Personnel Open',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(3,'Multi-Personnel Open',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(4,'Emergency Password Open',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(5,'Open during Passage Mode Time Zone',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(7,'Cancel Alarm',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(8,'Remote Opening',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(9,'Remote Closing',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(10,'Disable Intraday Passage Mode Time Zone',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(11,'Enable Intraday Passage Mode Time Zone',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(21,'Door Inactive Time Zone Verify Open',1) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(22,'Illegal Time Zone',1) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(23,'Access Denied',1) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(24,'Anti-Passback',1) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(26,'Multi-Personnel Authentication Wait',1) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(27,'Unregistered Personnel',1) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(28,'Extended Open Door Timeout',2) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(29,'Personnel Expired',1) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(36,'Door Inactive Time Zone(Press Exit Button)',1) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(37,'Failed to Close during Passage Mode Time Zone',1) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(48,'Multi-Personnel Verify Failed',1) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(100,'Tamper alarm',2) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(101,'Duress Open Alarm',2) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(102,'Door Opened Forcefully',2) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(200,'Door Opened Correctly',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(201,'Door Closed Correctly',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(202,'Exit Button Open',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(204,'Passage Mode Time Zone Over',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(205,'Remote Normal Opening',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(206,'Device Started',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(214,'Connected to the server',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(221,'Auxiliary Input Shorted (Closed)',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(224,'Ring the bell',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(300,'Trigger Global Linkage',0) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_DeviceEvent(EventID,EventName,EventLevel) values(700,'Disconnected',2) "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()
        '0	universal
        'Fingerprint	1
        'Face	2
        'Voiceprint (1 parameter)	3
        'Iris	4
        'Retina	5
        'Palmprint	6
        'Finger vein	7
        'Palm	8
        'light visible face	9

        Try
            ' ZFM_BioType is refilled on each save with codes 0 to 9, one for each line of the
            ' list above. TypeNameT holds Thai text for codes 1, 2, 6, 7 and 8 and repeats the
            ' English name for the others.
            zoconn.sqlStr = "CREATE TABLE [ZFM_BioType]([BioType] [int] NOT NULL,[TypeNameT] [nvarchar](50) NULL,[TypeNameE] [nvarchar](50) NULL," & _
                            " CONSTRAINT [PK_ZFM_BioType] PRIMARY KEY CLUSTERED ([BioType] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        Try
            ' The truncate runs on every save, so any change made to these rows outside this
            ' handler is replaced by the ten rows below.
            zoconn.sqlStr = "truncate table ZFM_BioType"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        zoconn.sqlStr = "insert into ZFM_BioType(BioType,TypeNameT,TypeNameE) values(0,'universal','universal') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_BioType(BioType,TypeNameT,TypeNameE) values(1,'ลายนิ้วมือ','fingerprint') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_BioType(BioType,TypeNameT,TypeNameE) values(2,'หน้า','face') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_BioType(BioType,TypeNameT,TypeNameE) values(3,'voiceprint','voiceprint') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_BioType(BioType,TypeNameT,TypeNameE) values(4,'iris','iris') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_BioType(BioType,TypeNameT,TypeNameE) values(5,'retina','retina') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_BioType(BioType,TypeNameT,TypeNameE) values(6,'ภาพฝ่ามือ','palm print') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_BioType(BioType,TypeNameT,TypeNameE) values(7,'เส้นเลือดดำ','finger vein') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_BioType(BioType,TypeNameT,TypeNameE) values(8,'ฝ่ามือ','palm') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        zoconn.sqlStr = "insert into ZFM_BioType(BioType,TypeNameT,TypeNameE) values(9,'light visible face','light visible face') "
        zoconn.cmdTxt()
        zoconn.ExecuteNonQuery()

        Try
            ' ZFP_ShowPhoto gets the same nullable CommitTime column and getdate() default that
            ' ZFP_TimeInOut received above, with the default added only on the save that adds the
            ' column.
            zoconn.sqlStr = "alter table ZFP_ShowPhoto add CommitTime datetime NULL "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "ALTER TABLE [ZFP_ShowPhoto] ADD  CONSTRAINT [DF_PK_ZFP_ShowPhoto_CommitTime]  DEFAULT (getdate()) FOR [CommitTime] "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' ADM_LabelxFrom uses a four-column key, so there is one row per form, language, order
            ' number and object name.
            zoconn.sqlStr = "CREATE TABLE [ADM_LabelxFrom]([xFrom] [nvarchar](250) NOT NULL,[Lang] [nvarchar](2) NOT NULL,[OrderNo] [int] NOT NULL,[object_] [nvarchar](50) NOT NULL,[LabelName] [nvarchar](250) NULL,[text_] [nvarchar](250) NULL, CONSTRAINT [PK_ADM_LabelxFrom] PRIMARY KEY CLUSTERED ([xFrom] ASC,[Lang] ASC,[OrderNo] ASC,[object_] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

        Catch ex As Exception

        End Try
        Try
            ' inbio is NOT NULL with DEFAULT 0, which already fills existing rows, and the update
            ' then sets every machine's inbio to 0 again. Both run only on the save that adds the
            ' column; on later runs the ADD fails and the update is skipped.
            zoconn.sqlStr = "Alter TABLE [ZFM_Machine] add inbio BIT NOT NULL DEFAULT 0"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "update [ZFM_Machine] set inbio=0 "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

        Catch ex As Exception

        End Try
        Try
            ' For each weekday and each of three holiday types, ZFM_TimeZone has three start and
            ' end pairs stored as five-character text, plus three convert columns. The insert in
            ' the same Try seeds row 1, named '24hr', when the table is first created.
            zoconn.sqlStr = "CREATE TABLE [ZFM_TimeZone]([TimeZoneID] [numeric](18, 0) NOT NULL,[NameT] [nvarchar](255) NULL,[Remark] [nvarchar](500) NULL,[sunday_start1] [nvarchar](5) NULL,[sunday_end1] [nvarchar](5) NULL," & _
                            "[sunday_start2] [nvarchar](5) NULL,[sunday_end2] [nvarchar](5) NULL,[sunday_start3] [nvarchar](5) NULL,[sunday_end3] [nvarchar](5) NULL,[sunday_convert1] [nvarchar](50) NULL,[sunday_convert2] [nvarchar](50) NULL,[sunday_convert3] [nvarchar](50) NULL," & _
                            "[monday_start1] [nvarchar](5) NULL,[monday_end1] [nvarchar](5) NULL,[monday_start2] [nvarchar](5) NULL,[monday_end2] [nvarchar](5) NULL,[monday_start3] [nvarchar](5) NULL,[monday_end3] [nvarchar](5) NULL,[monday_convert1] [nvarchar](50) NULL,[monday_convert2] [nvarchar](50) NULL,[monday_convert3] [nvarchar](50) NULL," & _
                            "[tuesday_start1] [nvarchar](5) NULL,[tuesday_end1] [nvarchar](5) NULL,[tuesday_start2] [nvarchar](5) NULL,[tuesday_end2] [nvarchar](5) NULL,[tuesday_start3] [nvarchar](5) NULL,[tuesday_end3] [nvarchar](5) NULL,[tuesday_convert1] [nvarchar](50) NULL,[tuesday_convert2] [nvarchar](50) NULL,[tuesday_convert3] [nvarchar](50) NULL," & _
                            "[wednesday_start1] [nvarchar](5) NULL,[wednesday_end1] [nvarchar](5) NULL,[wednesday_start2] [nvarchar](5) NULL,[wednesday_end2] [nvarchar](5) NULL,[wednesday_start3] [nvarchar](5) NULL,[wednesday_end3] [nvarchar](5) NULL,[wednesday_convert1] [nvarchar](50) NULL,[wednesday_convert2] [nvarchar](50) NULL,[wednesday_convert3] [nvarchar](50) NULL," & _
                            "[thursday_start1] [nvarchar](5) NULL,[thursday_end1] [nvarchar](5) NULL,[thursday_start2] [nvarchar](5) NULL,[thursday_end2] [nvarchar](5) NULL,[thursday_start3] [nvarchar](5) NULL,[thursday_end3] [nvarchar](5) NULL,[thursday_convert1] [nvarchar](50) NULL,[thursday_convert2] [nvarchar](50) NULL,[thursday_convert3] [nvarchar](50) NULL," & _
                            "[friday_start1] [nvarchar](5) NULL,[friday_end1] [nvarchar](5) NULL,[friday_start2] [nvarchar](5) NULL,[friday_end2] [nvarchar](5) NULL,[friday_start3] [nvarchar](5) NULL,[friday_end3] [nvarchar](5) NULL,[friday_convert1] [nvarchar](50) NULL,[friday_convert2] [nvarchar](50) NULL,[friday_convert3] [nvarchar](50) NULL," & _
                           "[saturday_start1] [nvarchar](5) NULL,[saturday_end1] [nvarchar](5) NULL,[saturday_start2] [nvarchar](5) NULL,[saturday_end2] [nvarchar](5) NULL,	[saturday_start3] [nvarchar](5) NULL,	[saturday_end3] [nvarchar](5) NULL,[saturday_convert1] [nvarchar](50) NULL,[saturday_convert2] [nvarchar](50) NULL,[saturday_convert3] [nvarchar](50) NULL," & _
                           "[holidaytype1_start1] [nvarchar](5) NULL,[holidaytype1_end1] [nvarchar](5) NULL,[holidaytype1_start2] [nvarchar](5) NULL,[holidaytype1_end2] [nvarchar](5) NULL,[holidaytype1_start3] [nvarchar](5) NULL,[holidaytype1_end3] [nvarchar](5) NULL,[holidaytype1_convert1] [nvarchar](50) NULL,[holidaytype1_convert2] [nvarchar](50) NULL,[holidaytype1_convert3] [nvarchar](50) NULL," & _
                           "[holidaytype2_start1] [nvarchar](5) NULL,[holidaytype2_end1] [nvarchar](5) NULL,[holidaytype2_start2] [nvarchar](5) NULL,[holidaytype2_end2] [nvarchar](5) NULL,[holidaytype2_start3] [nvarchar](5) NULL,[holidaytype2_end3] [nvarchar](5) NULL,[holidaytype2_convert1] [nvarchar](50) NULL,[holidaytype2_convert2] [nvarchar](50) NULL,[holidaytype2_convert3] [nvarchar](50) NULL," & _
                           "[holidaytype3_start1] [nvarchar](5) NULL,[holidaytype3_end1] [nvarchar](5) NULL,[holidaytype3_start2] [nvarchar](5) NULL,[holidaytype3_end2] [nvarchar](5) NULL,[holidaytype3_start3] [nvarchar](5) NULL,[holidaytype3_end3] [nvarchar](5) NULL,[holidaytype3_convert1] [nvarchar](50) NULL,[holidaytype3_convert2] [nvarchar](50) NULL,[holidaytype3_convert3] [nvarchar](50) NULL," & _
                           " CONSTRAINT [PK_ZFM_TimeZone] PRIMARY KEY CLUSTERED ([TimeZoneID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"

            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            ' In row 1 each weekday's first slot runs from '00:00' to '24:00', and the ten
            ' convert1 columns get '2359', four digits with no colon, unlike the 'HH:mm' slots.
            ' The column list and the value list must stay the same length and in the same order.
            zoconn.sqlStr = "insert into ZFM_TimeZone(TimeZoneID,NameT,sunday_start1,sunday_end1,sunday_start2,sunday_end2,sunday_start3,sunday_end3,monday_start1,monday_end1,monday_start2,monday_end2,monday_start3,monday_end3,tuesday_start1,tuesday_end1,tuesday_start2,tuesday_end2,tuesday_start3,tuesday_end3,wednesday_start1,wednesday_end1,wednesday_start2,wednesday_end2,wednesday_start3,wednesday_end3,thursday_start1,thursday_end1,thursday_start2,thursday_end2,thursday_start3,thursday_end3,friday_start1,friday_end1,friday_start2,friday_end2,friday_start3,friday_end3,saturday_start1,saturday_end1,saturday_start2,saturday_end2,saturday_start3,saturday_end3,holidaytype1_start1,holidaytype1_end1,holidaytype1_start2,holidaytype1_end2,holidaytype1_start3,holidaytype1_end3,holidaytype2_start1,holidaytype2_end1,holidaytype2_start2,holidaytype2_end2,holidaytype2_start3,holidaytype2_end3,holidaytype3_start1,holidaytype3_end1,holidaytype3_start2,holidaytype3_end2,holidaytype3_start3,holidaytype3_end3,sunday_convert1,monday_convert1,tuesday_convert1,wednesday_convert1,thursday_convert1,friday_convert1,saturday_convert1,holidaytype1_convert1,holidaytype2_convert1,holidaytype3_convert1)" & _
                            " values(1,'24hr','00:00','24:00','00:00','00:00','00:00','00:00','00:00','24:00','00:00','00:00','00:00','00:00','00:00','24:00','00:00','00:00','00:00','00:00','00:00','24:00','00:00','00:00','00:00','00:00','00:00','24:00','00:00','00:00','00:00','00:00','00:00','24:00','00:00','00:00','00:00','00:00','00:00','24:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','2359','2359','2359','2359','2359','2359','2359','2359','2359','2359') "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        '------------------------------------------------
        Dim existingTimeZoneID As String
        ' dayEnd1 supplies the end time written into the seven weekday first slots of row 1 when
        ' the row is rewritten below.
        Dim dayEnd1 As String

        dayEnd1 = "24:00"
        ' This check runs on every save. On the first run the Try above has just inserted row 1,
        ' so the SELECT finds it and the Else branch rewrites the end times with the same values.
        ' The If branch inserts row 1 only when the table exists without it.
        zoconn.sqlStr = " SELECT TimeZoneID From ZFM_TimeZone  Where TimeZoneID = 1 "
        zoconn.cmdTxt()
        existingTimeZoneID = zoconn.ExecuteScalar("", Nothing)

        If existingTimeZoneID = "" Then
            Try
                ' This insert repeats the seed from the create block word for word, so a restored
                ' row 1 matches a freshly created one.
                zoconn.sqlStr = "insert into ZFM_TimeZone(TimeZoneID,NameT,sunday_start1,sunday_end1,sunday_start2,sunday_end2,sunday_start3,sunday_end3,monday_start1,monday_end1,monday_start2,monday_end2,monday_start3,monday_end3,tuesday_start1,tuesday_end1,tuesday_start2,tuesday_end2,tuesday_start3,tuesday_end3,wednesday_start1,wednesday_end1,wednesday_start2,wednesday_end2,wednesday_start3,wednesday_end3,thursday_start1,thursday_end1,thursday_start2,thursday_end2,thursday_start3,thursday_end3,friday_start1,friday_end1,friday_start2,friday_end2,friday_start3,friday_end3,saturday_start1,saturday_end1,saturday_start2,saturday_end2,saturday_start3,saturday_end3,holidaytype1_start1,holidaytype1_end1,holidaytype1_start2,holidaytype1_end2,holidaytype1_start3,holidaytype1_end3,holidaytype2_start1,holidaytype2_end1,holidaytype2_start2,holidaytype2_end2,holidaytype2_start3,holidaytype2_end3,holidaytype3_start1,holidaytype3_end1,holidaytype3_start2,holidaytype3_end2,holidaytype3_start3,holidaytype3_end3,sunday_convert1,monday_convert1,tuesday_convert1,wednesday_convert1,thursday_convert1,friday_convert1,saturday_convert1,holidaytype1_convert1,holidaytype2_convert1,holidaytype3_convert1)" & _
                                   " values(1,'24hr','00:00','24:00','00:00','00:00','00:00','00:00','00:00','24:00','00:00','00:00','00:00','00:00','00:00','24:00','00:00','00:00','00:00','00:00','00:00','24:00','00:00','00:00','00:00','00:00','00:00','24:00','00:00','00:00','00:00','00:00','00:00','24:00','00:00','00:00','00:00','00:00','00:00','24:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','2359','2359','2359','2359','2359','2359','2359','2359','2359','2359') "
                zoconn.cmdTxt()
                zoconn.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        Else
            Try
                ' Row 1 already exists, so its first-slot end times are rewritten on every run.
                ' The ten values are added in the same order as the ten columns in the SET list.
                ' The seven day ends get dayEnd1 ("24:00") and the three holiday-type ends
                ' get "00:00". Keep the calls in that order when editing the list.
                zoconn.sqlStr = "update ZFM_TimeZone set sunday_end1=?,monday_end1=?,tuesday_end1=?,wednesday_end1=?,thursday_end1=?,friday_end1=?,saturday_end1=?,holidaytype1_end1=?,holidaytype2_end1=?,holidaytype3_end1=? where TimeZoneID = 1"
                zoconn.cmdTxt()
                zoconn.sqlParameter_Value("@p1", "NV", dayEnd1)
                zoconn.sqlParameter_Value("@p2", "NV", dayEnd1)
                zoconn.sqlParameter_Value("@p3", "NV", dayEnd1)
                zoconn.sqlParameter_Value("@p4", "NV", dayEnd1)
                zoconn.sqlParameter_Value("@p5", "NV", dayEnd1)
                zoconn.sqlParameter_Value("@p6", "NV", dayEnd1)
                zoconn.sqlParameter_Value("@p7", "NV", dayEnd1)
                zoconn.sqlParameter_Value("@p8", "NV", "00:00")
                zoconn.sqlParameter_Value("@p9", "NV", "00:00")
                zoconn.sqlParameter_Value("@p10", "NV", "00:00")

                zoconn.ExecuteNonQuery()
            Catch ex As Exception

            End Try

        End If

        Try
            ' Row 2, 'Denies All-day', has every slot at '00:00' and every convert column at
            ' '0000'. It sits in its own Try outside the create block, so it is attempted on every
            ' save. The first attempt succeeds; later ones fail on the TimeZoneID key and are
            ' ignored, and if row 2 was deleted, it is restored.
            zoconn.sqlStr = "insert into ZFM_TimeZone(TimeZoneID,NameT,sunday_start1,sunday_end1,sunday_start2,sunday_end2,sunday_start3,sunday_end3,monday_start1,monday_end1,monday_start2,monday_end2,monday_start3,monday_end3,tuesday_start1,tuesday_end1,tuesday_start2,tuesday_end2,tuesday_start3,tuesday_end3,wednesday_start1,wednesday_end1,wednesday_start2,wednesday_end2,wednesday_start3,wednesday_end3,thursday_start1,thursday_end1,thursday_start2,thursday_end2,thursday_start3,thursday_end3,friday_start1,friday_end1,friday_start2,friday_end2,friday_start3,friday_end3,saturday_start1,saturday_end1,saturday_start2,saturday_end2,saturday_start3,saturday_end3,holidaytype1_start1,holidaytype1_end1,holidaytype1_start2,holidaytype1_end2,holidaytype1_start3,holidaytype1_end3,holidaytype2_start1,holidaytype2_end1,holidaytype2_start2,holidaytype2_end2,holidaytype2_start3,holidaytype2_end3,holidaytype3_start1,holidaytype3_end1,holidaytype3_start2,holidaytype3_end2,holidaytype3_start3,holidaytype3_end3,sunday_convert1,monday_convert1,tuesday_convert1,wednesday_convert1,thursday_convert1,friday_convert1,saturday_convert1,holidaytype1_convert1,holidaytype2_convert1,holidaytype3_convert1)" & _
                                   " values(2,'Denies All-day','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','00:00','0000','0000','0000','0000','0000','0000','0000','0000','0000','0000') "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' ZFM_Holiday uses an identity HolidayID. It stores HolidayType as an int and the
            ' dates as datetime; later steps add per-day time slots to it.
            zoconn.sqlStr = "CREATE TABLE [ZFM_Holiday]([HolidayID] [numeric](18, 0) IDENTITY(1,1) NOT NULL,[HolidayName] [nvarchar](255) NULL,[HolidayType] [int] NULL,[StartDate] [datetime] NULL,[EndDate] [datetime] NULL,[Loop_by_year] [int] NULL,[Remark] [nvarchar](500) NULL,CONSTRAINT [PK_ZFM_Holiday] PRIMARY KEY CLUSTERED ([HolidayID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' ZFP_Door has an identity DoorID. Its two time-zone columns are numeric(18, 0) like
            ' the ZFM_TimeZone key, and VerifyMode and DoorSensorType are ints.
            zoconn.sqlStr = "CREATE TABLE [ZFP_Door]([DoorID] [numeric](18, 0) IDENTITY(1,1) NOT NULL,[MachID] [numeric](18, 0) NULL,[DoorNo] [int] NULL,[LockOpenDuration] [int] NULL,[Sensor_delay] [int] NULL,[VerifyMode] [int] NULL,[DoorActiveTimeZone] [numeric](18, 0) NULL,[DoorPassageModeTimeZone] [numeric](18, 0) NULL,[DoorSensorType] [int] NULL,CONSTRAINT [PK_ZFP_Door] PRIMARY KEY CLUSTERED ([DoorID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        Try
            ' ZFM_VerifyDoor is keyed on VerifyID and TypeV together; every row seeded below uses
            ' TypeV 1.
            zoconn.sqlStr = "CREATE TABLE [ZFM_VerifyDoor]([VerifyID] [numeric](18, 0) NOT NULL,[TypeV] [int] NOT NULL,[NameT] [nvarchar](250) NULL,[NameE] [nvarchar](250) NULL, " & _
                            "CONSTRAINT [PK_ZFM_VerifyDoor] PRIMARY KEY CLUSTERED ([VerifyID] ASC,[TypeV] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

        Catch ex As Exception

        End Try
        Try
            ' Unlike the other refilled tables, each insert below has its own Try. One failing row
            ' does not stop the rest, and no error from these steps leaves the handler.
            zoconn.sqlStr = "truncate table ZFM_VerifyDoor"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' VerifyIDs 0 through 11 each pair a Thai name in NameT with an English name in NameE
            ' that uses '/' and '+' the same way.
            zoconn.sqlStr = "insert into ZFM_VerifyDoor(VerifyID,TypeV,NameT,NameE) values(0,1,'นิ้ว/รหัสผ่าน/ใบหน้า','Finger/Password/Face')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "insert into ZFM_VerifyDoor(VerifyID,TypeV,NameT,NameE) values(1,1,'นิ้ว','Finger')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "insert into ZFM_VerifyDoor(VerifyID,TypeV,NameT,NameE) values(2,1,'รหัสพนักงาน','Pin')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "insert into ZFM_VerifyDoor(VerifyID,TypeV,NameT,NameE) values(3,1,'รหัสผ่าน','Password')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "insert into ZFM_VerifyDoor(VerifyID,TypeV,NameT,NameE) values(4,1,'นิ้ว/รหัสผ่าน','Finger/Password')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "insert into ZFM_VerifyDoor(VerifyID,TypeV,NameT,NameE) values(5,1,'รหัสพนักงาน+นิ้ว','Pin+Finger')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "insert into ZFM_VerifyDoor(VerifyID,TypeV,NameT,NameE) values(6,1,'นิ้ว+รหัสผ่าน','Finger+Password')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "insert into ZFM_VerifyDoor(VerifyID,TypeV,NameT,NameE) values(7,1,'นิ้ว+รหัสพนักงาน+รหัสผ่าน','Finger+Pin+Password')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "insert into ZFM_VerifyDoor(VerifyID,TypeV,NameT,NameE) values(8,1,'ใบหน้า','Face')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "insert into ZFM_VerifyDoor(VerifyID,TypeV,NameT,NameE) values(9,1,'ใบหน้า+นิ้ว','Face+Finger')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "insert into ZFM_VerifyDoor(VerifyID,TypeV,NameT,NameE) values(10,1,'ใบหน้า+รหัสผ่าน','Face+Password')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "insert into ZFM_VerifyDoor(VerifyID,TypeV,NameT,NameE) values(11,1,'ใบหน้า+นิ้ว+รหัสผ่าน','Face+Finger+Password')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' ZFM_SensorType gets None, Normal Open and Normal Close as IDs 0, 1 and 2, and only
            ' when the table is created.
            zoconn.sqlStr = "CREATE TABLE [ZFM_SensorType]([SensorTypeID] [numeric](18, 0) NOT NULL,[NameT] [nvarchar](50) NULL,[NameE] [nvarchar](50) NULL,CONSTRAINT [PK_ZFM_SensorType] PRIMARY KEY CLUSTERED ([SensorTypeID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "insert into ZFM_SensorType(SensorTypeID,NameT,NameE) values(0,'ไม่มี','None')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "insert into ZFM_SensorType(SensorTypeID,NameT,NameE) values(1,'เปิด','Normal Open')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "insert into ZFM_SensorType(SensorTypeID,NameT,NameE) values(2,'ปิด','Normal Close')"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' ZFP_Level pairs an identity LevelID with a TimeZoneID, and both columns make up the
            ' key.
            zoconn.sqlStr = "CREATE TABLE [ZFP_Level]([LevelID] [numeric](18, 0) IDENTITY(1,1) NOT NULL,[TimeZoneID] [numeric](18, 0) NOT NULL,[LevelName] [nvarchar](250) NULL,[Remark] [nvarchar](250) NULL,CONSTRAINT [PK_ZFP_Level] PRIMARY KEY CLUSTERED ([LevelID] ASC,[TimeZoneID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

        Catch ex As Exception

        End Try
        Try
            ' ZFP_Level_Door and ZFP_Level_Person link a level to doors and to card IDs, one row
            ' per pair.
            zoconn.sqlStr = "CREATE TABLE [ZFP_Level_Door]([LevelID] [numeric](18, 0) NOT NULL,[DoorID] [numeric](18, 0) NOT NULL,CONSTRAINT [PK_ZFP_Level_Door] PRIMARY KEY CLUSTERED ([LevelID] ASC,[DoorID] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "CREATE TABLE [ZFP_Level_Person]([PersonCardID] [nvarchar](50) NOT NULL,[LevelID] [numeric](18, 0) NOT NULL,CONSTRAINT [PK_ZFP_Level_Person] PRIMARY KEY CLUSTERED ([PersonCardID] ASC,[LevelID] ASC) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' Both machine columns are added in one statement, so they are added together or not
            ' at all.
            zoconn.sqlStr = "Alter TABLE [ZFM_Machine] add FPVersion [nvarchar](50) NULL,DeviceName [nvarchar](250) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' The photo paths and their commit times are added to ZFP_Person as nullable columns
            ' in one statement; existing persons get NULL in all four.
            zoconn.sqlStr = "alter table [ZFP_Person] add BioPhotoPath [nvarchar](250) NULL,UserPicPath [nvarchar](250) NULL,CommitTimeBioPhoto datetime NULL ,CommitTimeUserPic datetime NULL "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' Port is stored as text of up to five characters, not as a number, next to the
            ' machine's own UserName and PWD columns.
            zoconn.sqlStr = "Alter TABLE [ZFM_Machine] add Port nvarchar(5) NULL,UserName nvarchar(50) NULL,PWD nvarchar(50) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            zoconn.sqlStr = "Alter TABLE [ZFM_ConfigServer] add SetURL nvarchar(250) NULL "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' StartDate and EndDate are nullable, so persons that existed before the columns were
            ' added have no range set.
            zoconn.sqlStr = "ALTER TABLE ZFP_Person add StartDate datetime NULL,EndDate datetime NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' ZFP_Evenlog declares its CommitTime default inline in the CREATE, so one statement
            ' creates both the column and its getdate() default.
            zoconn.sqlStr = "CREATE TABLE [ZFP_Evenlog]([ID_TimeInout] [numeric](18, 0) IDENTITY(1,1) NOT NULL,[MachID] [numeric](18, 0) NULL,[TimeInout] [datetime] NULL,[LogName] [nvarchar](50) NULL,[PersonCardID] [nvarchar](50) NULL," & _
                            "[CommitTime] [datetime] NULL CONSTRAINT [DF_ZFP_Evenlog_CommitTime]  DEFAULT (getdate()),CONSTRAINT [PK_ZFP_Evenlog] PRIMARY KEY CLUSTERED ([ID_TimeInout] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' ZFM_Temperature sends its CREATE and the ALTER for the CommitTime default as one
            ' batch. Temperature, TemperaturePic and Mask are varchar here, while the same columns
            ' added to ZFP_Evenlog below are nvarchar.
            zoconn.sqlStr = "CREATE TABLE [ZFM_Temperature]([ID_TimeInout] [numeric](18, 0) IDENTITY(1,1) NOT NULL,[MachID] [numeric](18, 0) NULL,[TimeInout] [datetime] NULL," & _
            "[LogName] [nvarchar](50) NULL,[PersonCardID] [nvarchar](50) NULL,[CommitTime] [datetime] NULL,[Temperature] [varchar](20) NULL, [TemperaturePic] [varchar](100) NULL, " & _
            "[Mask] [varchar](20) NULL, CONSTRAINT [PK_ZFM_Temperature] PRIMARY KEY CLUSTERED ( [ID_TimeInout] ASC ) ON [PRIMARY] ) ON [PRIMARY] ALTER TABLE [ZFM_Temperature] " & _
            "ADD  CONSTRAINT [DF_ZFM_Temperature_CommitTime] DEFAULT (getdate()) FOR [CommitTime]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' Temperature on ZFP_TimeInOut is text, nvarchar(20), not a numeric type.
            zoconn.sqlStr = "Alter table ZFP_TimeInOut add Temperature [nvarchar](20) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' ZFM_InOutMode is keyed on a text code of the same size as ZFP_TimeInOut.InOutMode,
            ' nvarchar(10); no rows are seeded.
            zoconn.sqlStr = "CREATE TABLE [ZFM_InOutMode]([InOutMode] [nvarchar](10) NOT NULL," & _
                            "[InOutName] [nvarchar](50) NULL,CONSTRAINT [PK_ZFM_InOutMode] " & _
                            "PRIMARY KEY CLUSTERED ([InOutMode] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' UID is a nullable nvarchar(200) column on machines; ZFP_Person gets a column of the
            ' same name and size next.
            zoconn.sqlStr = "Alter TABLE [ZFM_Machine] add UID [nvarchar](200) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            zoconn.sqlStr = "Alter TABLE [ZFP_Person] add UID [nvarchar](200) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' The three temperature columns go onto ZFP_Evenlog in one statement, so they are
            ' added together or not at all.
            zoconn.sqlStr = "Alter TABLE [ZFP_Evenlog] add [Temperature] [nvarchar](20) NULL, [TemperaturePic] [nvarchar](100) NULL, [Mask] [nvarchar](20) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' ZFM_Holiday gets three start and end pairs, each five characters wide like the slots
            ' in ZFM_TimeZone.
            zoconn.sqlStr = "Alter TABLE [ZFM_Holiday] add time_start1 [nvarchar](5) NULL,time_start2 [nvarchar](5) NULL,time_start3 [nvarchar](5) NULL,time_end1 [nvarchar](5) NULL,time_end2 [nvarchar](5) NULL,time_end3 [nvarchar](5) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' chkUseHolidayType2 is NOT NULL DEFAULT 0. The update in the same Try runs only on
            ' the save that adds the column.
            zoconn.sqlStr = "Alter TABLE [ZFM_TimeZone] add chkUseHolidayType2 BIT NOT NULL DEFAULT 0"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "update ZFM_TimeZone set chkUseHolidayType2=0"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' UseSecound is a nullable bit with no default, so rows that already exist would hold
            ' NULL. The update in the same Try sets them to 0, but only on the save that adds the
            ' column; rows inserted later hold NULL unless they set it.
            zoconn.sqlStr = "alter table ZFM_ConfigServer add UseSecound bit"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "update ZFM_ConfigServer set UseSecound=0"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

        Catch ex As Exception

        End Try

        Try
            ' ZFM_Cmb1 gets the same nullable nvarchar(200) UID column as machines and persons.
            zoconn.sqlStr = "alter table ZFM_Cmb1 add UID nvarchar(200) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            zoconn.sqlStr = "alter table ZFP_Person add UID nvarchar(200) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '----------------------------------------------------------------
        Try
            ' Five nullable bits are added together and then set to 0 in one update. As with
            ' UseSecound, the update runs only when the ADD succeeds.
            zoconn.sqlStr = "alter table ZFM_ConfigServer add chkLinePerson bit,chkLineCmb bit,chkLineMach bit,chkUnRegisPerson bit,Ck_LineNotifyImage bit "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "update ZFM_ConfigServer set chkLinePerson=0,chkLineCmb=0,chkLineMach=0,chkUnRegisPerson=0,Ck_LineNotifyImage=0 "
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' Remark_ is nullable with no default, so existing commands keep NULL.
            zoconn.sqlStr = "alter table ZFP_CommanManchine add [Remark_] nvarchar(250) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            zoconn.sqlStr = "Alter TABLE [ZFM_TimeZone] add chkUseHolidayType2 BIT NOT NULL DEFAULT 0"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "update ZFM_TimeZone set chkUseHolidayType2=0"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' IPAddress2 has the same nvarchar(20) size as IPAddress on ZFM_Machine.
            zoconn.sqlStr = "alter table ZFM_Machine add [IPAddress2] nvarchar(20) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        '------------------------
        Try
            ' Path_WebBioPhoto is nvarchar(1000), the same width as Path_server and Path_Web.
            zoconn.sqlStr = "alter table ZFM_ConfigServer add [Path_WebBioPhoto] nvarchar(1000) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' chkCard and chkFinger are nullable bits, set to 0 for existing machines only on the
            ' save that adds them.
            zoconn.sqlStr = "Alter table ZFM_Machine add chkCard bit, chkFinger bit"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()

            zoconn.sqlStr = "update ZFM_Machine set chkCard=0 , chkFinger=0"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' ZFP_TmpRelog is keyed on Cmd_ID, which has the same name and type as the
            ' ZFP_CommanManchine key. The getdate() default on CreateDate is added in the same
            ' batch as the CREATE.
            zoconn.sqlStr = "CREATE TABLE [ZFP_TmpRelog]([Cmd_ID] [numeric](18, 0) NOT NULL,[no_] [smallint] NULL,[CreateDate] [datetime] NULL,CONSTRAINT [PK_ZFP_TmpRelog] PRIMARY KEY CLUSTERED ([Cmd_ID] ASC ) ON [PRIMARY] ) ON [PRIMARY] " & _
                            "ALTER TABLE [ZFP_TmpRelog] ADD  CONSTRAINT [DF_ZFP_TmpRelog_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' CmdName is a nullable nvarchar(50) on commands.
            zoconn.sqlStr = "ALTER TABLE ZFP_CommanManchine add [CmdName] [nvarchar](50) NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' MachCode2 is an int, unlike the nvarchar MachCode added earlier.
            zoconn.sqlStr = "ALTER TABLE ZFM_Machine add [MachCode2] [int] NULL"
            zoconn.cmdTxt()
            zoconn.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' Close ends the setup connection, and setting the variable to Nothing keeps the code
        ' below from reusing it.
        zoconn.Close()
        zoconn = Nothing

        ' ZFM_ReturnValuesBio comes first: createReturn's V_CommandToManchinePlus reads it.
        CreateReturnBio()
        ' Both calls run only if the handler gets this far. That requires the initial connection
        ' to have opened and every unwrapped insert above to have succeeded.
        createReturn()

        '28/9/65
        '-- update  tiger database
        Dim zUpdate As New connExecute(0)
        ' The final update uses a second connection. Here Open is called before cmdConnection,
        ' while the setup connection called only cmdConnection. Neither call is guarded, so a
        ' failure here leaves the handler after the schema work is already done.
        zUpdate.Open()
        zUpdate.cmdConnection()
        Dim chkvalueDB As Integer = 0
        ' The checkbox sets both the shared ModulClass.Ck_TigerDB flag and the value written to
        ' the database, 1 when checked and 0 otherwise, so the two match after the save.
        If ckDB.Checked = True Then
            'แยกกันทำงาน
            ModulClass.Ck_TigerDB = True
            chkvalueDB = 1
        Else
            ModulClass.Ck_TigerDB = False
        End If
        ' The path boxes are written untrimmed, with each single quote doubled. A path typed as
        ' D:\a'b becomes 'D:\a''b' in the SQL and is stored as D:\a'b. Ck_TigerDB is concatenated
        ' as the integer 1 or 0, and the WHERE selects the settings row with ID 1, seeded when
        ' ZFM_ConfigServer was created.
        zUpdate.sqlStr = "update ZFM_ConfigServer set Ck_TigerDB=" & chkvalueDB & " ,Path_server='" & Replace(txt_Path_server.Text, "'", "''") & "',Path_Web='" & Replace(txt_Path_Web.Text, "'", "''") & "' Where ID=1"
        zUpdate.cmdTxt()
        zUpdate.ExecuteNonQuery()
        ' This closes the second connection. The information box below appears only when every
        ' step above finished without an uncaught exception.
        zUpdate.Close()

        MessageBox.Show("บันทึกการติดตั้งค่า เรียบร้อย", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

End Class
