Imports Microsoft.Win32

''' <summary>
''' These tests share the Form1 collection, so they run one after another against the servers,
''' databases and registry folder that StandIn starts once. Each test sets the state it needs first.
''' </summary>
<Collection("Form1")>
Public Class AttendanceTabTests
    ''' <summary>
    ''' This is the caption and text of the box Button1 shows after a successful save, in the
    ''' "caption: text" form that Ui records.
    ''' </summary>
    Private Const Saved As String = "ข้อความ: บันทึกการติดตั้งค่า เรียบร้อย"

    <Fact>
    Public Sub TestConnectionReportsSuccessWrongPasswordAndOldServer()
        ' Button3 is pressed three times: with good settings, then with only the password wrong,
        ' then with the right password against OldServer, which StandIn starts as version 9.00.
        ' The boxes must come in this order.
        Dim session As Ui = Ui.Run(
            Sub(s)
                StandIn.ClearRegistry()
                Dim main As Form = s.Open()
                ' This drops the boxes raised while Form1 loads with an empty registry, so only
                ' the three test results remain.
                s.Boxes.Clear()
                StandIn.Fill(main, "zkServer", StandIn.Server, "zkDatabase", "Attend", "zkUser", StandIn.User, "zkPWD", StandIn.Password)
                Ui.Click(main, "Button3")
                StandIn.Fill(main, "zkPWD", "wrong")
                Ui.Click(main, "Button3")
                ' The password is set back here, so the alert can come only from the server
                ' version and not from a failed login.
                StandIn.Fill(main, "zkServer", StandIn.OldServer, "zkPWD", StandIn.Password)
                Ui.Click(main, "Button3")
                main.Close()
            End Sub)
        Assert.Equal({"Success: Connection Success", "Error: Connect Fail", "Alert: ไม่สามารถใช้กับ SQL Server ที่ต่ำกว่า SQL 2008 ได้"}, session.Boxes)
    End Sub

    <Fact>
    Public Sub SaveCreatesTheDatabaseAndASecondSaveAddsNoRowTwice()
        Dim session As Ui = Ui.Run(
            Sub(s)
                StandIn.ClearRegistry()
                Dim main As Form = s.Open()
                ' Button3 and Button1 are each pressed once on a password that cannot log in,
                ' before SaveAttendance runs the real test-then-save.
                StandIn.Fill(main, "zkServer", StandIn.Server, "zkDatabase", "Setup", "zkUser", StandIn.User, "zkPWD", "wrong")
                Ui.Click(main, "Button3")
                Ui.Click(main, "Button1")
                main.Close()
                ' The first real save creates the Setup objects, and each of its views must exist
                ' and hold no rows.
                StandIn.SaveAttendance(s, "Setup", "/srv/photo")
                For Each view As String In {"V_CommandToManchine", "V_RealTimeMonitor", "V_CommandToManchinePlus"}
                    Assert.Equal(0L, Convert.ToInt64(StandIn.Scalar("Setup", "select count(*) from " & view)))
                Next
                Dim before As Object() = RowCounts()
                ' This changes two end times of time zone 1, so the closing assertions can show
                ' that the second save writes them back, as 24:00 and 00:00.
                StandIn.Execute("Setup", "update ZFM_TimeZone set monday_end1='12:00',holidaytype3_end1='23:00' where TimeZoneID=1")
                StandIn.SaveAttendance(s, "Setup", "/srv/photo2")
                ' The same 14 counts as before the second save mean that saving onto an existing
                ' database inserts no row again.
                Assert.Equal(before, RowCounts())
            End Sub)
        ' The boxes are counted by text rather than matched as an exact list. Two saves give 2
        ' saved and 2 success boxes.
        Assert.Equal(2, session.Boxes.Where(Function(b) b = Saved).Count())
        Assert.Equal(2, session.Boxes.Where(Function(b) b = "Success: Connection Success").Count())
        Assert.Equal(2, session.Boxes.Where(Function(b) b = "Error: Connect Fail").Count())
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Tiger\Hikvision")
        Assert.Equal("Setup", key.GetValue("DatabaseName"))
        Dim stored As String = CStr(key.GetValue("Password"))
        ' A leading '#' marks an encrypted password, and Decrypt of the text after it must give
        ' back StandIn.Password.
        Assert.StartsWith("#", stored)
        Assert.Equal(StandIn.Password, New ConnectionDBTigerHikvision.MyCrypt().Decrypt(stored.Substring(1), "CHANGE_ME_DECRYPT_KEY"))
        ' The second save's path replaces the first in row ID 1, and the row counts show that no
        ' row was added.
        Assert.Equal("/srv/photo2", StandIn.Scalar("Setup", "select Path_server from ZFM_ConfigServer where ID=1"))
        Assert.Equal("24:00", StandIn.Scalar("Setup", "select monday_end1 from ZFM_TimeZone where TimeZoneID=1"))
        Assert.Equal("00:00", StandIn.Scalar("Setup", "select holidaytype3_end1 from ZFM_TimeZone where TimeZoneID=1"))
    End Sub

    ''' <summary>
    ''' This returns the row count of each of 14 tables in Setup, in a fixed order, so that two
    ''' calls compare element by element.
    ''' </summary>
    Private Shared Function RowCounts() As Object()
        Return {"ZFM_Cmb1", "ZFM_ConfigServer", "ZFM_opLogtype", "ZFM_User", "ZFP_ExportFormat", "ZFM_VerifyMode", "ZFM_DeviceEvent",
                "ZFM_BioType", "ZFM_TimeZone", "ZFM_VerifyDoor", "ZFM_SensorType", "ZFM_ReturnValues", "ZFM_ReturnValuesBio", "ZFM_tblLabel"}.
            Select(Function(t) StandIn.Scalar("Setup", "select count(*) from " & t)).ToArray()
    End Function

    <Fact>
    Public Sub StartReadsTheSavedSettingsWithAnEncryptedOrPlainPassword()
        ' The loop runs once for each stored form of the password: '#' plus the encrypted text,
        ' then the plain text. Both must load into zkPWD as StandIn.Password with no box.
        Ui.Run(
            Sub(s)
                StandIn.Attendance(s)
                For Each stored As String In {"#" & New ConnectionDBTigerHikvision.MyCrypt().Encrypt(StandIn.Password), StandIn.Password}
                    StandIn.SaveRegistry(stored)
                    s.Boxes.Clear()
                    Dim main As Form = s.Open()
                    Assert.Empty(s.Boxes)
                    Assert.Equal({StandIn.Server, "Attend", StandIn.User, StandIn.Password},
                                 {"zkServer", "zkDatabase", "zkUser", "zkPWD"}.Select(Function(n) Ui.Find(Of TextBox)(main, n).Text))
                    ' The registry key holds no path, so this value is read from Attend, where
                    ' StandIn.Attendance saved StandIn.Photos.
                    Assert.Equal(StandIn.Photos, Ui.Find(Of TextBox)(main, "txt_Path_server").Text)
                    Assert.Equal("http://localhost/tiger", Ui.Find(Of TextBox)(main, "txt_Path_Web").Text)
                    Assert.False(Ui.Find(Of CheckBox)(main, "ckDB").Checked)
                    main.Close()
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub StartWithTheHrDatabaseOnShowsTheHrTabAndOneErrorWhenItIsUnreachable()
        Dim session As Ui = Ui.Run(
            Sub(s)
                StandIn.Attendance(s)
                ' This turns the HR flag on before Form1 loads, with an HR key whose plain
                ' password cannot log in.
                StandIn.Execute("Attend", "update ZFM_ConfigServer set Ck_TigerDB=1 where ID=1")
                StandIn.SaveHrRegistry("wrong")
                s.Boxes.Clear()
                Dim main As Form = s.Open()
                ' The flag is reset right after the load, because Attend outlives this test and
                ' other tests expect ckDB unchecked.
                StandIn.Execute("Attend", "update ZFM_ConfigServer set Ck_TigerDB=0 where ID=1")
                Dim tabs As TabControl = Ui.Find(Of TabControl)(main, "TabControl1")
                Assert.Equal({"TabPage1", "TabPage2"}, tabs.TabPages.Cast(Of TabPage)().Select(Function(p) p.Name))
                ' The HR page is added second and selected even though its connection fails, and
                ' one error box results.
                Assert.Equal(1, tabs.SelectedIndex)
                Assert.True(Ui.Find(Of CheckBox)(main, "ckDB").Checked)
                Assert.Equal("", Ui.Find(Of TextBox)(main, "txtServerNameHR").Text)
                main.Close()
            End Sub)
        Assert.Equal({"Error: ตรวจสอบการติดต่อฐานข้อมูล (HR)"}, session.Boxes)
    End Sub

    <Fact>
    Public Sub ReIndexRunsAndReports()
        Dim session As Ui = Ui.Run(
            Sub(s)
                StandIn.Attendance(s)
                Dim main As Form = s.Open()
                ' After the first Button4, only zkPWD is changed while the registry still holds
                ' the right password. The second Button4 failure therefore shows that it uses what
                ' the form holds.
                Ui.Click(main, "Button4")
                StandIn.Fill(main, "zkPWD", "wrong")
                Ui.Click(main, "Button3")
                Ui.Click(main, "Button4")
                main.Close()
            End Sub)
        Assert.Equal({"ข้อความ: ReIndex เรียบร้อย", "Error: Connect Fail", "Error: Connect Fail"}, session.Boxes)
    End Sub

    <Fact>
    Public Sub CheckPhotosSetsThePathOfAnExistingPhotoAndClearsAMissingOne()
        ' StandIn.Attendance saves StandIn.Photos as the server path but creates no folder, so the
        ' test creates the folder and one photo for card 1001.
        Directory.CreateDirectory(StandIn.Photos)
        Dim photo As String = Path.Combine(StandIn.Photos, "1001.jpg")
        File.WriteAllBytes(photo, New Byte() {&HFF, &HD8})
        Dim session As Ui = Ui.Run(
            Sub(s)
                StandIn.Attendance(s)
                ' Card 1001 has a file but no path, and card 1002 has a path but no file.
                StandIn.Execute("Attend", "delete from ZFP_Person")
                StandIn.Execute("Attend", "insert into ZFP_Person(PersonID,PersonCardID,BioPhotoPath) values(1,'1001',NULL)")
                StandIn.Execute("Attend", "insert into ZFP_Person(PersonID,PersonCardID,BioPhotoPath) values(2,'1002','/pers/biophoto/1002.jpg')")
                Dim main As Form = s.Open()
                Ui.Click(main, "Button9")
                StandIn.Fill(main, "zkPWD", "wrong")
                Ui.Click(main, "Button3")
                ' With the wrong password, Button9 shows the SQL Server login error text itself,
                ' hence the StartsWith check.
                Ui.Click(main, "Button9")
                main.Close()
            End Sub)
        Assert.Equal(3, session.Boxes.Count)
        Assert.Equal({"ข้อความ: เช็ครูปภาพในพาท สำเร็จ", "Error: Connect Fail"}, session.Boxes.Take(2))
        Assert.StartsWith("Error: Login failed for user 'sa'.", session.Boxes(2))
        Assert.Equal("/pers/biophoto/1001.jpg", StandIn.Scalar("Attend", "select BioPhotoPath from ZFP_Person where PersonID=1"))
        ' Both times are formatted to whole seconds, so sub-second precision cannot break the
        ' match.
        Dim commitTime As Date = CDate(StandIn.Scalar("Attend", "select CommitTimeBioPhoto from ZFP_Person where PersonID=1"))
        Assert.Equal(File.GetCreationTime(photo).ToString("yyyy-MM-dd HH:mm:ss"), commitTime.ToString("yyyy-MM-dd HH:mm:ss"))
        ' The missing photo's path is cleared to an empty string, not NULL.
        Assert.Equal("", StandIn.Scalar("Attend", "select BioPhotoPath from ZFP_Person where PersonID=2"))
    End Sub

    <Fact>
    Public Sub CloseButtonClosesTheWindow()
        Ui.Run(
            Sub(s)
                Dim main As Form = s.Open()
                Ui.Click(main, "Button2")
                Assert.True(main.IsDisposed)
            End Sub)
    End Sub
End Class
