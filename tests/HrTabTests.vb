Imports Microsoft.Win32

''' <summary>
''' These tests are in the Form1 collection too. The HR database keeps its tables between them,
''' which is why HrProgramTables runs once.
''' </summary>
<Collection("Form1")>
Public Class HrTabTests
    ''' <summary>
    ''' This returns the HR boxes in the order server, database, user, password, matching
    ''' SaveHrRegistry's values.
    ''' </summary>
    Private Shared Function HrFields(ByVal main As Form) As String()
        Return {"txtServerNameHR", "txtDBNameHR", "txtUserNameHR", "txtPWDHR"}.Select(Function(n) Ui.Find(Of TextBox)(main, n).Text).ToArray()
    End Function

    ''' <summary>
    ''' The hidden HR page is removed from TabPages, so its absence shows in these names.
    ''' </summary>
    Private Shared Function Pages(ByVal main As Form) As String()
        Return Ui.Find(Of TabControl)(main, "TabControl1").TabPages.Cast(Of TabPage)().Select(Function(p) p.Name).ToArray()
    End Function

    <Fact>
    Public Sub CheckingTheBoxShowsTheHrTabWithItsSettingsAndUncheckingHidesIt()
        Dim session As Ui = Ui.Run(
            Sub(s)
                StandIn.Attendance(s)
                StandIn.SaveHrRegistry("#" & New ConnectionDBTigerHikvision.MyCrypt().Encrypt(StandIn.Password))
                Dim main As Form = s.Open()
                Dim ckDB As CheckBox = Ui.Find(Of CheckBox)(main, "ckDB")
                ' Setting Checked in code raises the form's handler, so no click is needed.
                ckDB.Checked = True
                Assert.Equal({"TabPage1", "TabPage2"}, Pages(main))
                Assert.Equal({StandIn.Server, "HR", StandIn.User, StandIn.Password}, HrFields(main))
                Assert.Empty(s.Boxes)
                ckDB.Checked = False
                Assert.Equal({"TabPage1"}, Pages(main))

                ' The key is rewritten while the form stays open. Ticking again rereads it,
                ' selects the HR page and blanks all four boxes, with one error box.
                StandIn.SaveHrRegistry("wrong")
                ckDB.Checked = True
                Assert.Equal(1, Ui.Find(Of TabControl)(main, "TabControl1").SelectedIndex)
                Assert.Equal({"", "", "", ""}, HrFields(main))
                main.Close()
            End Sub)
        Assert.Equal({"Error: ตรวจสอบการติดต่อฐานข้อมูล (HR)"}, session.Boxes)
    End Sub

    ''' <summary>Opens Form1 with the HR tab shown and filled in, its own settings not saved.</summary>
    Private Shared Function OpenHrTab(ByVal s As Ui) As Form
        StandIn.Attendance(s)
        ' Both keys are removed, so ticking finds no HR settings. The attendance key is then
        ' restored with a plain password.
        StandIn.ClearRegistry()
        StandIn.SaveRegistry(StandIn.Password)
        Dim main As Form = s.Open()
        Ui.Find(Of CheckBox)(main, "ckDB").Checked = True
        ' This drops the boxes raised by opening and ticking.
        s.Boxes.Clear()
        StandIn.Fill(main, "txtServerNameHR", StandIn.Server, "txtDBNameHR", "HR", "txtUserNameHR", StandIn.User, "txtPWDHR", StandIn.Password)
        Return main
    End Function

    ''' <summary>
    ''' This is set once the HR tables exist, because a second CREATE TABLE in the same run would
    ''' fail.
    ''' </summary>
    Private Shared hrTables As Boolean

    ''' <summary>The HR program's own COM_Company and PNT_Person in the HR database, made once.</summary>
    Private Shared Sub HrProgramTables()
        If hrTables Then Return
        StandIn.Execute("HR", "CREATE TABLE [COM_Company]([ID_Company] [numeric](18, 0) NOT NULL,[CompanyName] [nvarchar](100) NULL,[ChkSendPersonToFingerScan] [bit] NULL)")
        ' Company 1 has ChkSendPersonToFingerScan 0 and company 2 has 1, and the trigger checks
        ' rely on this split.
        StandIn.Execute("HR", "insert into COM_Company(ID_Company,CompanyName,ChkSendPersonToFingerScan) values(1,'บริษัท ก',0)")
        StandIn.Execute("HR", "insert into COM_Company(ID_Company,CompanyName,ChkSendPersonToFingerScan) values(2,'บริษัท ข',1)")
        StandIn.Execute("HR", "CREATE TABLE [PNT_Person]([PersonID] [numeric](18, 0) NOT NULL,[PersonCode] [nvarchar](50) NULL,[PersonCardID] [nvarchar](50) NULL," &
                        "[FnameT] [nvarchar](100) NULL,[LnameT] [nvarchar](100) NULL,[FnameE] [nvarchar](100) NULL,[LnameE] [nvarchar](100) NULL,[Cmb1ID] [numeric](18, 0) NULL," &
                        "[Cmb2ID] [numeric](18, 0) NULL,[PositionID] [numeric](18, 0) NULL,[CompanyID] [numeric](18, 0) NULL,[resignstatus] [bit] NULL)")
        ' Person 1 is in company 1, persons 2 and 3 are in company 2, and person 4 is in company
        ' 9, which has no COM_Company row.
        For Each person As String In {"1,'1001',1", "2,'1002',2", "3,'1003',2", "4,'1004',9"}
            StandIn.Execute("HR", "insert into PNT_Person(PersonID,PersonCardID,CompanyID) values(" & person & ")")
        Next
        hrTables = True
    End Sub

    <Fact>
    Public Sub SaveHrWritesTheSettingsAndCreatesTheChangeLogTable()
        HrProgramTables()
        Dim session As Ui = Ui.Run(
            Sub(s)
                Dim main As Form = OpenHrTab(s)
                ' The four Button5 presses give, in order, a connect failure, the PNT_Person error
                ' from OldServer, and then two successful saves.
                StandIn.Fill(main, "txtPWDHR", "wrong")
                Ui.Click(main, "Button5")
                ' The other stand-in's HR database has no PNT_Person, so the trigger cannot be made.
                StandIn.Fill(main, "txtServerNameHR", StandIn.OldServer, "txtPWDHR", StandIn.Password)
                Ui.Click(main, "Button5")
                StandIn.Fill(main, "txtServerNameHR", StandIn.Server)
                Ui.Click(main, "Button5")
                Ui.Click(main, "Button5")
                main.Close()
            End Sub)
        Assert.Equal(4, session.Boxes.Count)
        Assert.Equal("Error: Connect (HR) Fail", session.Boxes(0))
        Assert.StartsWith("Error: The object 'PNT_Person' does not exist or is invalid for this operation.", session.Boxes(1))
        Assert.Equal({"ข้อความ: บันทึกการติดตั้งค่า เรียบร้อย", "ข้อความ: บันทึกการติดตั้งค่า เรียบร้อย"}, session.Boxes.Skip(2))
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Tiger\HR")
        Assert.Equal("HR", key.GetValue("DatabaseName"))
        ' The HR password sits in Password2, in the same '#' plus encrypted form as the attendance
        ' key.
        Dim stored As String = CStr(key.GetValue("Password2"))
        Assert.StartsWith("#", stored)
        Assert.Equal(StandIn.Password, New ConnectionDBTigerHikvision.MyCrypt().Decrypt(stored.Substring(1), "CHANGE_ME_DECRYPT_KEY"))
        Assert.Equal(0L, Convert.ToInt64(StandIn.Scalar("HR", "select count(*) from PNT_PersonForTigerWeb")))

        ' One update of several persons logs each of them; an 'update' only where the company sends them.
        StandIn.Execute("HR", "update PNT_Person set resignstatus=1")
        ' CompanyID<>1 picks persons 2, 3 and 4 and keeps the count apart from company 1's flag,
        ' which CompaniesSavesTheTickedBoxes sets. Only 2 and 3 are logged; person 4, whose
        ' company has no row, is not.
        StandIn.Execute("HR", "update PNT_Person set FnameT=N'ชื่อ' where CompanyID<>1")
        ' The resignstatus update logs all four persons as 'delete', including persons 1 and 4.
        Assert.Equal(4L, Convert.ToInt64(StandIn.Scalar("HR", "select count(*) from PNT_PersonForTigerWeb where Action_='delete'")))
        Assert.Equal(2L, Convert.ToInt64(StandIn.Scalar("HR", "select count(*) from PNT_PersonForTigerWeb where Action_='update' and personid in (2,3) and FnameT=N'ชื่อ'")))
        Assert.Equal(2L, Convert.ToInt64(StandIn.Scalar("HR", "select count(*) from PNT_PersonForTigerWeb where Action_='update'")))
    End Sub

    <Fact>
    Public Sub TestHrReportsBlankFieldSuccessWrongPasswordAndOldServer()
        Dim session As Ui = Ui.Run(
            Sub(s)
                Dim main As Form = OpenHrTab(s)
                ' A single space counts as blank and gives the setup prompt.
                StandIn.Fill(main, "txtDBNameHR", " ")
                Ui.Click(main, "Button7")
                StandIn.Fill(main, "txtDBNameHR", "HR")
                Ui.Click(main, "Button7")
                StandIn.Fill(main, "txtPWDHR", "wrong")
                Ui.Click(main, "Button7")
                StandIn.Fill(main, "txtServerNameHR", StandIn.OldServer, "txtPWDHR", StandIn.Password)
                Ui.Click(main, "Button7")
                main.Close()
            End Sub)
        Assert.Equal({"ข้อความ: กรุณาตั้งค่าฐานข้อมูล HR", "Success: Connection (HR) Success", "Error: Connect (HR) Fail",
                      "Alert: ไม่สามารถใช้กับ SQL Server ที่ต่ำกว่า SQL 2008 ได้"}, session.Boxes)
    End Sub

    <Fact>
    Public Sub CompaniesSavesTheTickedBoxes()
        HrProgramTables()
        Dim names As New List(Of String)
        Dim session As Ui = Ui.Run(
            Sub(s)
                Dim main As Form = OpenHrTab(s)
                ' Button8 opens a modal dialog, which Ui's timer hands to this handler. The
                ' handler records the names, ticks the first row and presses the dialog's Button1.
                s.OnDialog =
                    Sub(dialog)
                        Dim grid As DataGridView = Ui.Find(Of DataGridView)(dialog, "DataGridView1")
                        names.AddRange(grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("CompanyName").Value)))
                        ' Row 0 is company 1, which was stored unticked, so only this change can
                        ' make its flag true.
                        grid.Rows(0).Cells("ChkSendPersonToFingerScan").Value = True
                        Ui.Find(Of Button)(dialog, "Button1").PerformClick()
                    End Sub
                Ui.Click(main, "Button8")
                main.Close()
            End Sub)
        Assert.Equal({"บริษัท ก", "บริษัท ข"}, names)
        Assert.Equal({"ข้อความ: บันทึกการติดตั้งค่า เรียบร้อย"}, session.Boxes)
        Assert.Equal(True, StandIn.Scalar("HR", "select ChkSendPersonToFingerScan from COM_Company where ID_Company=1"))
        ' Company 2 keeps the true it was inserted with.
        Assert.Equal(True, StandIn.Scalar("HR", "select ChkSendPersonToFingerScan from COM_Company where ID_Company=2"))
    End Sub

    <Fact>
    Public Sub CloseButtonOnTheHrTabClosesTheWindow()
        Ui.Run(
            Sub(s)
                Dim main As Form = OpenHrTab(s)
                ' Ui.Click first brings TabPage2 forward, and that page exists only because
                ' OpenHrTab ticked ckDB.
                Ui.Click(main, "Button6")
                Assert.True(main.IsDisposed)
            End Sub)
    End Sub
End Class
