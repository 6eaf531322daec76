' Sets up the lookup table of command return codes and rebuilds three reporting views that read
' from it and from the command, machine, log and attendance tables. The single routine sends each
' statement through one connExecute object and wraps every statement in its own Try with an empty
' Catch, so one failure never stops the ones after it. The table is created if missing, emptied,
' and refilled with fixed code and text pairs. Then each view is dropped and recreated, so running
' the routine again replaces the view definitions.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Can be run more than once: each step either works on an existing database or fails silently
    ''' and the rest carry on.
    ''' </summary>
    Sub createReturn()
        Dim sql As New connExecute(0)
        ' The same sql object serves every statement below, each time by setting sqlStr, then
        ' calling cmdTxt, then ExecuteNonQuery, in that order.
        sql.cmdConnection()
        Try
            ' CREATE TABLE throws when the table already exists, and the empty Catch turns that
            ' into a no-op, so later runs keep the existing table.
            sql.sqlStr = "CREATE TABLE [ZFM_ReturnValues]([CmdReturn] [int] NOT NULL,[NoteTxt] [nvarchar](1000) NULL,CONSTRAINT [PK_ZFM_ReturnValues] PRIMARY KEY CLUSTERED ([CmdReturn] ASC ) ON [PRIMARY] ) ON [PRIMARY]"
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        Try
            ' Emptying the table first means the inserts below start from nothing; without it, a
            ' second run would break the CmdReturn primary key on every insert, the errors would
            ' be swallowed, and the old text would stay.
            sql.sqlStr = "truncate table ZFM_ReturnValues"
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' Code 0 is the success value; the acc branch of V_CommandToManchinePlus uses this
            ' same text for any positive code.
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(0,'indicates successful registration.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(1,'Incorrect user name or password.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(2,'No permission.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(3,'SDK is not initialized.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(4,'Incorrect channel No.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(5,'No more device can be added.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(6,'SDK and device version mismatched.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(7,'Connecting to device failed.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(8,'Sending failed.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(9,'Receiving data from device failed.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(10,'Receiving data from device time out.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(11,'Incorrect data.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(12,'Incorrect call order.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' Code 13 has the same text as code 2, which the table allows because the primary key
            ' covers only CmdReturn.
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(13,'No permission.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(14,'Device executing command timed out.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' The codes jump from 14 to 17, 23, 29, 40 and 41; a code with no row here is shown
            ' through the views' fallbacks, as a NULL or as the raw number.
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(17,'Invalid parameter.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(23,'Not supported by the device.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(29,'Operation failed.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(40,'Incorrect path.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values(41,'SDK resource allocation error.') "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' The quoted '30' is converted to the int column by SQL Server's implicit conversion,
            ' so it is stored as the number 30.
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values('30','401 Unauthorized')"
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values('31','Unable to connect to the remote server')"
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "insert into ZFM_ReturnValues(CmdReturn,NoteTxt) values('32','The hostname could not be parsed')"
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' Drop and create are sent as separate executions because SQL Server requires CREATE
            ' VIEW to be the first statement in its batch; on a first run the drop fails and is
            ' ignored.
            sql.sqlStr = "DROP VIEW [V_CommandToManchine] "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' The LEFT JOIN keeps commands whose code has no row here, with NoteTxt NULL, while
            ' the INNER JOIN leaves out commands whose MachID has no ZFM_Machine row.
            sql.sqlStr = " CREATE VIEW [V_CommandToManchine] AS SELECT ZFP_CommanManchine.MachID, ZFP_CommanManchine.Cmd_ID, ZFP_CommanManchine.CmdContent,ZFP_CommanManchine.CmdCommitTime, ZFP_CommanManchine.CmdTransTime, ZFP_CommanManchine.CmdOverTime,ZFM_Machine.MachName, ZFM_Machine.SN, ZFM_ReturnValues.NoteTxt, ZFM_Machine.ZoneID FROM ZFP_CommanManchine LEFT JOIN ZFM_ReturnValues ON ZFP_CommanManchine.CmdReturn = ZFM_ReturnValues.CmdReturn INNER JOIN ZFM_Machine ON ZFP_CommanManchine.MachID = ZFM_Machine.MachID"
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "DROP VIEW [V_RealTimeMonitor] "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' The first half lists operation log events with a NULL person, and the second lists
            ' check-in and check-out rows labelled 'Check In-Out'. The isnull calls keep a missing
            ' name from turning the whole text NULL, so card 1234 with first name A and no last
            ' name gives '1234 - A  '. The LEFT JOIN keeps punches whose card matches no person.
            ' UNION also removes duplicate rows.
            sql.sqlStr = "CREATE VIEW [V_RealTimeMonitor] AS SELECT NULL AS PersonCardID, ZFP_OpLogManchine.OPTime AS time, ZFM_Machine.MachName, ZFM_Machine.SN, ZFM_opLogtype.OpLog_type,ZFM_Machine.ZoneID FROM ZFP_OpLogManchine INNER JOIN ZFM_opLogtype ON ZFP_OpLogManchine.OptypeID = ZFM_opLogtype.OptypeID INNER JOIN ZFM_Machine ON ZFP_OpLogManchine.MachID = ZFM_Machine.MachID UNION SELECT  CONVERT(varchar, ZFP_TimeInOut.PersonCardID)  +' - '+isnull(FnameT,'')+'  '+isnull(LnameT,'') as PersonCardID, ZFP_TimeInOut.TimeInout AS time, ZFM_Machine.MachName, ZFM_Machine.SN, 'Check In-Out' AS T,ZFM_Machine.ZoneID FROM ZFP_TimeInOut INNER JOIN ZFM_Machine ON ZFP_TimeInOut.MachID = ZFM_Machine.MachID LEFT JOIN ZFP_Person ON CONVERT(varchar, ZFP_TimeInOut.PersonCardID) = ZFP_Person.PersonCardID "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            sql.sqlStr = "DROP VIEW [V_CommandToManchinePlus] "
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        Try
            ' Rows with DeviceType 'att' look up ZFM_ReturnValues, and isnull falls back to the
            ' code itself, converted to text because ISNULL takes the type of its first argument;
            ' code 99 with no row shows '99'. Rows with DeviceType 'acc' use ZFM_ReturnValuesBio
            ' instead: any code above 0 shows the success text, so code 5 reads 'indicates
            ' successful registration.', and an unmatched -3 shows '-3'. Other device types do not
            ' appear. SUBSTRING starting at 0 with length 120 returns the first 119 characters of
            ' CmdContent.
            sql.sqlStr = "CREATE VIEW [V_CommandToManchinePlus] AS SELECT ZFP_CommanManchine.MachID, ZFP_CommanManchine.Cmd_ID, SUBSTRING(CmdContent, 0, 120) AS CmdContent, ZFP_CommanManchine.CmdCommitTime, ZFP_CommanManchine.CmdTransTime,ZFP_CommanManchine.CmdOverTime, ZFM_Machine.MachName, ZFM_Machine.SN, isnull(ZFM_ReturnValues.NoteTxt, ZFP_CommanManchine.CmdReturn) AS NoteTxt, ZFM_Machine.ZoneID,ZFP_CommanManchine.User_id,ZFM_User.username FROM ZFP_CommanManchine LEFT JOIN ZFM_ReturnValues ON ZFP_CommanManchine.CmdReturn = ZFM_ReturnValues.CmdReturn INNER JOIN ZFM_Machine ON ZFP_CommanManchine.MachID = ZFM_Machine.MachID left JOIN ZFM_User ON  ZFP_CommanManchine.User_id = ZFM_User.User_id WHERE DeviceType = 'att' UNION SELECT ZFP_CommanManchine.MachID, ZFP_CommanManchine.Cmd_ID, SUBSTRING(CmdContent, 0, 120) AS CmdContent, ZFP_CommanManchine.CmdCommitTime, ZFP_CommanManchine.CmdTransTime,ZFP_CommanManchine.CmdOverTime, ZFM_Machine.MachName, ZFM_Machine.SN, CASE WHEN ZFP_CommanManchine.CmdReturn > 0 THEN 'indicates successful registration.' WHEN ZFM_ReturnValuesBio.NoteTxt IS NULL THEN CAST(ZFP_CommanManchine.CmdReturn AS varchar) ELSE ZFM_ReturnValuesBio.NoteTxt END AS NoteTxt, ZFM_Machine.ZoneID,ZFP_CommanManchine.User_id,ZFM_User.username FROM ZFP_CommanManchine LEFT JOIN ZFM_ReturnValuesBio ON ZFP_CommanManchine.CmdReturn = ZFM_ReturnValuesBio.CmdReturn INNER JOIN ZFM_Machine ON ZFP_CommanManchine.MachID = ZFM_Machine.MachID left JOIN ZFM_User ON  ZFP_CommanManchine.User_id = ZFM_User.User_id WHERE DeviceType = 'acc'"
            sql.cmdTxt()
            sql.ExecuteNonQuery()
        Catch ex As Exception

        End Try
        ' Reached after every statement has run, since each failure was caught inside its own Try.
        sql.Close()
    End Sub

End Class
