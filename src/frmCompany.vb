Imports System.Data.SqlClient

''' <summary>
''' Lists the HR database's companies (COM_Company, through sqlconHR). The box of each company
''' is ChkSendPersonToFingerScan: the HR trigger logs a person's changes only for a ticked company.
''' </summary>
Public Class frmCompany
    ''' <summary>
    ''' Filled once on Load and bound to the grid; Button1 reads the RowState of its rows to know
    ''' which companies to write back.
    ''' </summary>
    Private ReadOnly companies As New DataTable

    Private Sub frmCompany_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Using adapter As New SqlDataAdapter("select * from COM_Company", sqlconHR)
            adapter.Fill(companies)
        End Using
        DataGridView1.DataSource = companies
        ' Every column except the one bound to ChkSendPersonToFingerScan is read-only, so a
        ' Modified row can differ only in that box.
        For Each column As DataGridViewColumn In DataGridView1.Columns
            column.ReadOnly = column.DataPropertyName <> "ChkSendPersonToFingerScan"
        Next
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Both calls push a cell still being edited into its DataRow; without them a box ticked
        ' just before the click would stay unsaved.
        DataGridView1.EndEdit()
        BindingContext(companies).EndCurrentEdit()
        Try
            Using conSQLHR As New SqlConnection(sqlconHR)
                conSQLHR.Open()
                For Each row As DataRow In companies.Rows
                    If row.RowState = DataRowState.Modified Then
                        Dim cmd As SqlCommand = conSQLHR.CreateCommand
                        cmd.CommandText = "update COM_Company set ChkSendPersonToFingerScan=@chk where ID_Company=@id"
                        cmd.Parameters.AddWithValue("@chk", row("ChkSendPersonToFingerScan"))
                        cmd.Parameters.AddWithValue("@id", row("ID_Company"))
                        cmd.ExecuteNonQuery()
                    End If
                Next
            End Using
            ' Reached only when every update ran; it sets the rows back to Unchanged. The updates
            ' share no transaction, so after a failure the rows already written stay in the
            ' database and stay Modified here, and a second click sends them again.
            companies.AcceptChanges()
            MessageBox.Show("บันทึกการติดตั้งค่า เรียบร้อย", "ข้อความ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("บันทึกไม่สำเร็จ", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
