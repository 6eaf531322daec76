''' <summary>
''' Checks a first start with no saved settings. Form1 keeps only TabPage1 and selects it, creates
''' the photo/pers/biophoto and userpic folders under the startup path, and raises the error box
''' asserted at the end.
''' </summary>
<Collection("Form1")>
Public Class StartTest
    <Fact>
    Public Sub OpensOnTheAttendanceTabWithTheHrTabHeldBack()
        Dim session As Ui = Ui.Run(
            Sub(s)
                StandIn.ClearRegistry()
                Dim main As Form = s.Open()
                Dim tabs As TabControl = Ui.Find(Of TabControl)(main, "TabControl1")
                Assert.Equal({"TabPage1"}, tabs.TabPages.Cast(Of TabPage)().Select(Function(p) p.Name))
                Assert.Equal("TabPage1", tabs.SelectedTab.Name)
                Assert.True(Directory.Exists(Path.Combine(Application.StartupPath, "photo", "pers", "biophoto")))
                Assert.True(Directory.Exists(Path.Combine(Application.StartupPath, "photo", "pers", "userpic")))
                main.Close()
            End Sub)
        Assert.Contains("Error: ตรวจสอบการติดต่อฐานข้อมูลก่อน", session.Boxes)
    End Sub
End Class
