' Sets up and maintains the databases behind the main form. One method fills a SQL Server table
' that maps device return codes to text. One button rebuilds indexes on a fixed set of tables, and
' other buttons check and test the HR database settings typed into the form. The code-table and
' reindex paths use the connExecute helper the same way: call cmdConnection, then for each
' statement assign sqlStr, call cmdTxt and call ExecuteNonQuery, and finish with Close. The HR
' paths build their own SqlConnection from four text boxes, store the connection string in
' sqlconHR, and reject servers whose major version is below 10.
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds ZFM_ReturnValuesBio as a lookup of code to note: 0 for successful registration and
    ''' negative values for failures. It first tries to create the table, then empties it, then
    ''' inserts one fixed row per code. It can be run again and again: on a second run the CREATE
    ''' fails because the table exists, that error is swallowed, the truncate empties the table, and
    ''' the inserts no longer collide with the CmdReturn primary key.
    ''' </summary>
    Public Sub CreateReturnBio()
        Dim dt As New connExecute(0)
        ' cmdConnection is called outside any Try, so if it throws, the exception reaches the
        ' caller before any table work starts.
        dt.cmdConnection()

        Try
            ' CmdReturn is the clustered primary key, so each code may appear only once. NoteTxt
            ' holds up to 1000 characters and may be null. Any error here is ignored, including
            ' the table already existing, and execution moves on to the truncate.
            dt.sqlStr = "CREATE TABLE [ZFM_ReturnValuesBio]([CmdReturn] [int] NOT NULL,[NoteTxt] [nvarchar](1000) NULL,CONSTRAINT [PK_ZFM_ReturnValuesBio] PRIMARY KEY CLUSTERED ([CmdReturn] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' Emptying the table first is what lets the fixed inserts below run again without
            ' duplicate-key errors. If the truncate itself fails, the error is ignored, and the
            ' first insert of a code that is already stored will then throw.
            dt.sqlStr = "truncate table ZFM_ReturnValuesBio"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' From here on the inserts are not guarded. An exception from any one of them leaves the
        ' method, so the rows after it are not written and dt.Close is not reached. Each statement
        ' is a string literal, so a note containing a single quote would need that quote doubled
        ' to keep the SQL valid.
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(0,'indicates successful registration.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-1 ,'indicates Command failed to send.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-2 ,'indicates Command no response.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-3 ,'indicates Insuffcient caching required.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-4,'indicates Decompression failed.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-5,'indicates Wrong length of data read.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-6 ,'Indicates The length of decompression is inconsistent with then expected length.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-7 ,'Indicates Command repeat.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-8 ,'Indicates Connection no authorized.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-9,'indicates data error,CRC check failed.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-10 ,'indicates data error,dataapi cannot resolve.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-11,'indicates data parameter error.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-12,'indicates command execution error.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-13,'indicates command error,no command.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-14,'indicates error of communication password.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-15,'indicates write file failed.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-16,'indicates read file failed.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-17,'indicates file does not exist.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-18,'indicates No room for equipment.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-19,'indicates Checksum error.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-20,'indicates The length of data received is not consistent with the length of data given.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-21,'indicates Platform parameters are not set in the device.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-22,'indicates Firmware upgrades,incoming firmware platforms are inconsistent with local platforms.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-23,'indicates Firmware upgrades,firmware versions older than firmware versions in devices.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-24,'indicates Upgraded file identification error.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-25,'indicates Firmware upgrade,incoming file name is wrong,that is not emfw.cfg.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-26,'indicates The length of the fingerprint template is 0.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-27,'indicates The incoming fingerprint template PIN number is wrong and no user can be found.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-28,'indicates Execution of opening order during opening period.') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        ' The codes are sparse (-28 jumps to -100, -108 jumps to -201, and so on), so anything
        ' reading this table has to match exact CmdReturn values rather than assume a continuous
        ' range.
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-100,'Table structure does not exist') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-101,'In table structure,condition fields do not exist') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-102,'The total number of fields is inconsistent') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-103,'Inconsistent field ranking') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-104,'Real-time event data error') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-105,'Data error when parsing data') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-106,'Data overflow,download data over 4M') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-107,'Fail to obtain table tructure') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-108,'Invalid OPTIONS option') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-201,'LoadLibrary failed') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-202,'Invoke interface filed') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-203,'Communication Initialization Failed') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-206,'Serial port proxy fails to start because the serial port does not exist or the serial port s occupied') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-301,'Failed to get TCP/IP version') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-400,'pullsdk Internal return value') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-600,'Return value unique to push communication [Some of the above return values can not be redefined]') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-601,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-603,'Internal error:handle invaled') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-604,'Insufficient device memory') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-609,'Internal error:handle invalid') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-612,'Failure to save device parameters') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-614,'Failure to cancel alarm remotely') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-615,'Remote restart failed') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-616,'Remote normal open or cancel normal open failure') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-618,'URL format error') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-619,'Firmware internal error:null entry') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-620,'Error indata format sent by server') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-621,'Table structure does not support this field') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-628,'Main Failed to load fingerprints into memory') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-629,'Table name error') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-630,'Failed to execute shell command') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        ' Several codes in the -700 range share the same note text. Only CmdReturn has to be
        ' unique, so repeated NoteTxt values are accepted.
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-701,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-702,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-703,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-704,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-705,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-706,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-707,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-708,'Firmware does not support this command') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-709,'Failed to upload options') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-720,'Failure to upgrade firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-721,'Device download file') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-722,'Failure to upload data to software') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-723,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-724,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-725,'Equipment waiting result timeout') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-726,'Server returns HTTP error') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-727,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-728,'Failure to upload table data number') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-729,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-730,'Server no response') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-731,'Data exception received by server') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-732,'Retention,internal use of firmware') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()
        ' Last row. To add a code, copy the three-step pattern with a value not already used; a
        ' used value is rejected by the primary key, and that exception ends the method.
        dt.sqlStr = "insert into ZFM_ReturnValuesBio(CmdReturn,NoteTxt) values(-801,'Command format error,command format[cmd:serial number:command]') "
        dt.cmdTxt()
        dt.ExecuteNonQuery()


        ' Reached only when every insert above has succeeded, since nothing in this method catches
        ' insert errors.
        dt.Close()

    End Sub

    ''' <summary>
    ''' Closes the form and does nothing else; Button6 behaves the same way.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds a fixed list of indexes on ZFM_ and ZFP_ tables through one connExecute instance.
    ''' If the connection fails, it shows an error and returns before running any statement. After
    ''' that each rebuild is independent, so a missing index or table only skips that one statement
    ''' and the rest still run.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim dt As New connExecute(0)
        Try
            ' This is the only guarded call in the handler whose failure stops the work; every
            ' later failure is ignored.
            dt.cmdConnection()
        Catch ex As Exception
            MessageBox.Show("Connect Fail", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try


        Try
            ' Each rebuild sits in its own Try with an empty Catch. Errors are neither shown nor
            ' recorded, so the final message cannot tell whether a given rebuild actually ran.
            dt.sqlStr = "ALTER INDEX [PK_WFM_Machine_1] ON [ZFM_Machine] REBUILD"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try

            dt.sqlStr = "ALTER INDEX [IX_ZFM_Machine] ON [ZFM_Machine] REBUILD"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try

            dt.sqlStr = "ALTER INDEX [PK_WFP_CommanManchine] ON [ZFP_CommanManchine] REBUILD"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try

            dt.sqlStr = "ALTER INDEX [IX_ZFP_CommanManchine] ON [ZFP_CommanManchine] REBUILD"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try

            dt.sqlStr = "ALTER INDEX [PK_WFP_OpLogManchine] ON [ZFP_OpLogManchine] REBUILD"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try

            dt.sqlStr = "ALTER INDEX [PK_WFP_Person] ON [ZFP_Person] REBUILD"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try

            dt.sqlStr = "ALTER INDEX [IX_ZFP_Person] ON [ZFP_Person] REBUILD"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            dt.sqlStr = "ALTER INDEX [PK_WFP_Person_Machine] ON [ZFP_Person_Machine] REBUILD"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            dt.sqlStr = "ALTER INDEX [PK_WFP_PersonFinger] ON [ZFP_PersonFinger] REBUILD"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            dt.sqlStr = "ALTER INDEX [PK_ZFP_ShowPhoto] ON [ZFP_ShowPhoto] REBUILD"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            dt.sqlStr = "ALTER INDEX [PK_WFP_TimeInOut] ON [ZFP_TimeInOut] REBUILD"
            dt.cmdTxt()
            dt.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' Reached after all eleven rebuild blocks, whether each one succeeded or failed.
        dt.Close()

        ' This information message appears whenever the connection step succeeded, whatever the
        ' rebuild statements returned.
        MessageBox.Show("ReIndex เรียบร้อย", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' When ckDB becomes checked, TabPage2 is inserted as the second tab; when it is cleared, the
    ''' tab at index 1 is removed. The two branches rely on alternating: RemoveAt(1) drops whatever
    ''' page sits at index 1, so if another page were inserted there, that page would be removed
    ''' instead.
    ''' </summary>
    Private Sub ckDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckDB.CheckedChanged

        ' While ckFormLoad equals 1 the handler returns at once. Code that sets ckDB.Checked in
        ' that state changes the box without adding or removing a tab.
        If ckFormLoad = 1 Then
            Exit Sub
        End If


        If ckDB.Checked = True Then
            Me.TabControl1.TabPages.Insert(1, Me.TabPage2)
            ' LoadRegistryHR runs only on the checked branch, after TabPage2 is back in the tab
            ' control.
            LoadRegistryHR()
        Else
            Me.TabControl1.TabPages.RemoveAt(1)
        End If
    End Sub

    ''' <summary>
    ''' Checks that all four HR fields are filled in, tries a connection with them and checks the
    ''' server version. If every step passes, it opens frmCompany as a modal dialog.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' Trim makes a field that holds only spaces count as empty, so such input gets the
        ' settings message and no connection is attempted.
        If txtServerNameHR.Text.Trim = "" Or _
            txtDBNameHR.Text.Trim = "" Or _
            txtUserNameHR.Text.Trim = "" Or _
            txtPWDHR.Text.Trim = "" Then
            MessageBox.Show("กรุณาตั้งค่าฐานข้อมูล HR", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else

            Try

                ' The check above trims the fields, but this SQL Server login string uses the raw
                ' text box values as typed. The string is stored in the form-level sqlconHR before
                ' it is tried, so the field keeps the new value even when the open below fails.
                sqlconHR = "server=" + txtServerNameHR.Text + ";database=" + txtDBNameHR.Text + ";uid=" + txtUserNameHR.Text + ";pwd=" + txtPWDHR.Text

                Dim conSQLHR As New SqlConnection(sqlconHR)
                conSQLHR.Open()
                Dim comSQLHR As SqlCommand = conSQLHR.CreateCommand
                ' SERVERPROPERTY('ProductVersion') returns the version as a dotted string of
                ' numeric parts, with the major version first.
                comSQLHR.CommandText = "SELECT SERVERPROPERTY('ProductVersion') AS 'ProductVersion'"

                ' Appending an empty string turns the Object result into a String, and a Nothing
                ' result becomes an empty string.
                Dim versionSQL As String = comSQLHR.ExecuteScalar & ""
                conSQLHR.Close()

                ' Val reads the leading number and stops at the second dot. A version beginning
                ' 10.50 gives 10.5 and passes. One beginning 9.00 gives 9 and is rejected, and an
                ' empty string gives 0 and is also rejected. Exit Sub then leaves without opening
                ' frmCompany.
                If Val(versionSQL) < 10 Then
                    MessageBox.Show("ไม่สามารถใช้กับ SQL Server ที่ต่ำกว่า SQL 2008 ได้", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' The dialog is shown inside the Try, so an exception raised while it runs is
                ' reported with the same HR settings message as a failed connection.
                Dim frm As New frmCompany
                frm.ShowDialog()

            Catch ex As Exception
                ' Any failure in opening, querying or the dialog ends here with one generic
                ' message, and the exception detail is not shown.
                MessageBox.Show("กรุณาตั้งค่าฐานข้อมูล HR ก่อน", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try


        End If
    End Sub

    ''' <summary>
    ''' Runs the same field check, connection and version test as Button8. On success it only
    ''' reports the result instead of opening a dialog, so it tests the typed HR settings and also
    ''' overwrites sqlconHR.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        If txtServerNameHR.Text.Trim = "" Or _
           txtDBNameHR.Text.Trim = "" Or _
           txtUserNameHR.Text.Trim = "" Or _
           txtPWDHR.Text.Trim = "" Then
            MessageBox.Show("กรุณาตั้งค่าฐานข้อมูล HR", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else

            Try

                ' Assigned before Open, as in the Button8 path, so a failed test still leaves
                ' these settings in sqlconHR.
                sqlconHR = "server=" + txtServerNameHR.Text + ";database=" + txtDBNameHR.Text + ";uid=" + txtUserNameHR.Text + ";pwd=" + txtPWDHR.Text

                Dim conSQLHR As New SqlConnection(sqlconHR)
                conSQLHR.Open()
                Dim comSQLHR As SqlCommand = conSQLHR.CreateCommand
                comSQLHR.CommandText = "SELECT SERVERPROPERTY('ProductVersion') AS 'ProductVersion'"

                Dim versionSQL As String = comSQLHR.ExecuteScalar & ""
                conSQLHR.Close()

                ' Same Val rule as Button8: a major version below 10 stops here with a message,
                ' and the success message below is never shown.
                If Val(versionSQL) < 10 Then
                    MessageBox.Show("ไม่สามารถใช้กับ SQL Server ที่ต่ำกว่า SQL 2008 ได้", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                MessageBox.Show("Connection (HR) Success", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Catch ex As Exception
                ' Reached for any exception from building the connection, opening it, creating the
                ' command or running ExecuteScalar.
                MessageBox.Show("Connect (HR) Fail", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try


        End If
    End Sub

    ''' <summary>
    ''' Same as Button2: closes the form with no other work.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Me.Close()
    End Sub
End Class
