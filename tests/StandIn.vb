Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32

''' <summary>
''' The SQL Server stand-in of stubs/, started once for the test run on a port and data folder of
''' its own, and Mono's registry moved to a folder of the run's own.
''' </summary>
Public Module StandIn
    Public Const User As String = "sa"
    Public Const Password As String = "secret"
    Public ReadOnly Server As String
    Public ReadOnly OldServer As String
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "tiger-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly processes As New List(Of Process)
    Private prepared As Boolean

    Sub New()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(folder, "registry"))
        Server = Start("10.50.1600.1")
        OldServer = Start("9.00.5000.00")
    End Sub

    Private Function Start(ByVal version As String) As String
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServerStandIn.exe")
        Dim process As Process = Process.Start(New ProcessStartInfo("mono", String.Format(
            """{0}"" --port {1} --data ""{2}"" --user {3} --password {4} --database Attend --database Setup --database HR --version {5}",
            exe, port, Path.Combine(folder, "data-" & port), User, Password, version)) With {.UseShellExecute = False})
        processes.Add(process)
        For attempt As Integer = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", port)
                    Exit For
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Return "127.0.0.1," & port
    End Function

    Public Sub [Stop]()
        For Each process As Process In processes
            process.Kill()
        Next
        Directory.Delete(folder, True)
    End Sub

    Public Function Connection(ByVal database As String) As String
        Return "server=" & Server & ";database=" & database & ";uid=" & User & ";pwd=" & Password
    End Function

    Public Function Scalar(ByVal database As String, ByVal sql As String) As Object
        Using con As New SqlConnection(Connection(database))
            con.Open()
            Return New SqlCommand(sql, con).ExecuteScalar()
        End Using
    End Function

    Public Sub Execute(ByVal database As String, ByVal sql As String)
        Using con As New SqlConnection(Connection(database))
            con.Open()
            Call New SqlCommand(sql, con).ExecuteNonQuery()
        End Using
    End Sub

    Public Sub ClearRegistry()
        Registry.LocalMachine.DeleteSubKeyTree("Software\Tiger", False)
    End Sub

    Public Sub Fill(ByVal form As Form, ByVal ParamArray fields As String())
        For i As Integer = 0 To fields.Length - 1 Step 2
            Ui.Find(Of TextBox)(form, fields(i)).Text = fields(i + 1)
        Next
    End Sub

    ''' <summary>Saves the settings of database on Form1 as a user does: test, then save.</summary>
    Public Sub SaveAttendance(ByVal session As Ui, ByVal database As String, ByVal pathServer As String)
        Dim main As Form = session.Open()
        Fill(main, "zkServer", Server, "zkDatabase", database, "zkUser", User, "zkPWD", Password,
             "txt_Path_server", pathServer, "txt_Path_Web", "http://localhost/tiger")
        Ui.Click(main, "Button3")
        Ui.Click(main, "Button1")
        main.Close()
    End Sub

    ''' <summary>
    ''' The Attend database, set up once by Form1's save, and its settings saved; the message boxes
    ''' of the setting up are left out of the session's.
    ''' </summary>
    Public Sub Attendance(ByVal session As Ui)
        If Not prepared Then
            SaveAttendance(session, "Attend", Path.Combine(folder, "photos"))
            prepared = True
        End If
        SaveRegistry("#" & New ConnectionDBTigerHikvision.MyCrypt().Encrypt(Password))
        session.Boxes.Clear()
    End Sub

    ''' <summary>The attendance key as Button1 writes it, for the Attend database.</summary>
    Public Sub SaveRegistry(ByVal storedPassword As String)
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Tiger\Hikvision")
        key.SetValue("ServerName", Server)
        key.SetValue("DatabaseName", "Attend")
        key.SetValue("UserID", User)
        key.SetValue("Password", storedPassword)
    End Sub

    ''' <summary>The HR key as Button5 writes it, for the HR database.</summary>
    Public Sub SaveHrRegistry(ByVal storedPassword As String)
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Tiger\HR")
        key.SetValue("ServerName", Server)
        key.SetValue("DatabaseName", "HR")
        key.SetValue("UserID", User)
        key.SetValue("Password2", storedPassword)
    End Sub

    Public ReadOnly Property Photos As String
        Get
            Return Path.Combine(folder, "photos")
        End Get
    End Property
End Module

''' <summary>The tests that share the stand-in, one after another; it stops after the last.</summary>
<CollectionDefinition("Form1")>
Public Class Form1Collection
    Implements ICollectionFixture(Of StandInLifetime)
End Class

Public Class StandInLifetime
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        StandIn.Stop()
    End Sub
End Class
