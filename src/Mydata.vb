Imports System.Data.SqlClient

''' <summary>Fills DataSet tables from the attendance database.</summary>
Public Class Mydata
    Private ReadOnly connectionString As String

    ''' <param name="typeDatabase">The registry's TypeDatabase; SQL Server is the only one.</param>
    ''' <param name="connection">A connection string, or "" for ModulClass.sqlcon.</param>
    Public Sub New(ByVal typeDatabase As Byte, ByVal connection As String)
        connectionString = If(connection = "", sqlcon, connection)
    End Sub

    ''' <param name="withKey">True to take the table's primary key along with the rows.</param>
    Public Sub GetDataset(ByVal ds As DataSet, ByVal sql As String, ByVal tableName As String, ByVal withKey As Boolean)
        Using adapter As New SqlDataAdapter(sql, connectionString)
            adapter.MissingSchemaAction = If(withKey, MissingSchemaAction.AddWithKey, MissingSchemaAction.Add)
            adapter.Fill(ds, tableName)
        End Using
    End Sub
End Class
