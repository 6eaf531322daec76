Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' Runs a test body as the UI thread of its own and answers every message box that opens
''' meanwhile, keeping "caption: text" of each. A form the program shows as a dialog is handed
''' to OnDialog once.
''' </summary>
Public Class Ui
    Public ReadOnly Boxes As New List(Of String)
    Public OnDialog As Action(Of Form)
    Private ReadOnly seen As New HashSet(Of Form)
    Private dialogFailure As Exception

    Public Shared Function Run(ByVal body As Action(Of Ui)) As Ui
        Dim session As New Ui()
        Dim failure As Exception = Nothing
        Dim thread As New Thread(
            Sub()
                Using watcher As New System.Windows.Forms.Timer With {.Interval = 100}
                    AddHandler watcher.Tick, Sub() session.Answer()
                    watcher.Start()
                    Try
                        body(session)
                    Catch ex As Exception
                        failure = ex
                    End Try
                End Using
            End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        thread.Join()
        failure = If(session.dialogFailure, failure)
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
        Return session
    End Function

    Private Sub Answer()
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If form.GetType().Name = "MessageBoxForm" Then
                Dim text As Object = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
                Boxes.Add(form.Text & ": " & CStr(text))
                form.Close()
            ElseIf form.Modal AndAlso OnDialog IsNot Nothing AndAlso seen.Add(form) Then
                ' Outside this tick, so that the timer can answer the dialog's own message boxes.
                Dim dialog As Form = form
                form.BeginInvoke(New MethodInvoker(
                    Sub()
                        Try
                            OnDialog(dialog)
                        Catch ex As Exception
                            dialogFailure = ex
                            dialog.Close()
                        End Try
                    End Sub))
            End If
        Next
    End Sub

    ''' <summary>Shows a new Form1 as the program does, which runs Form1_Load.</summary>
    Public Function Open() As Form
        Dim main As New ConnectionDBTigerHikvision.Form1()
        main.Show()
        Return main
    End Function

    Public Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return DirectCast(form.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Brings the button's tab to the front and clicks it, as a user would.</summary>
    Public Shared Sub Click(ByVal form As Form, ByVal name As String)
        Dim button As Button = Find(Of Button)(form, name)
        Dim page As TabPage = DirectCast(button.Parent, TabPage)
        DirectCast(page.Parent, TabControl).SelectedTab = page
        button.PerformClick()
    End Sub
End Class
