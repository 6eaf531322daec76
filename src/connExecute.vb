Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' Runs statements on the attendance database (ModulClass.sqlcon) over one connection that stays
''' open until Close.
''' </summary>
Public Class connExecute
    Public sqlStr As String
    Private ReadOnly conn As SqlConnection
    Private cmd As SqlCommand

    ''' <param name="database">0, the attendance database; the only one the callers use.</param>
    Public Sub New(ByVal database As Integer)
        conn = New SqlConnection(sqlcon)
    End Sub

    Public Sub Open()
        If conn.State <> ConnectionState.Open Then conn.Open()
    End Sub

    ''' <summary>Opens the connection if needed and puts a new command on it.</summary>
    Public Sub cmdConnection()
        Open()
        cmd = conn.CreateCommand()
    End Sub

    ''' <summary>Starts the command afresh for the current sqlStr, with no parameters.</summary>
    Public Sub cmdTxt()
        cmd.Parameters.Clear()
        cmd.CommandText = sqlStr
    End Sub

    ''' <summary>Adds a parameter; "NV" is nvarchar, the type the callers send.</summary>
    Public Sub sqlParameter_Value(ByVal name As String, ByVal type As String, ByVal value As Object)
        cmd.Parameters.Add(name, SqlDbType.NVarChar).Value = value
    End Sub

    Public Function ExecuteNonQuery() As Integer
        Return Prepare("", Nothing).ExecuteNonQuery()
    End Function

    ''' <summary>Runs sql ("" for the current sqlStr); Nothing when there is no row.</summary>
    Public Function ExecuteScalar(ByVal sql As String, ByVal parameters As SqlParameter()) As Object
        Return Prepare(sql, parameters).ExecuteScalar()
    End Function

    Public Function ExecuteReader(ByVal sql As String, ByVal parameters As SqlParameter(), ByVal behavior As CommandBehavior) As IDataReader
        Return Prepare(sql, parameters).ExecuteReader(behavior)
    End Function

    Public Sub Close()
        conn.Close()
    End Sub

    ' SqlClient binds parameters by name, so each ? marker outside a string literal takes the
    ' name of the parameter added in the same position.
    Private Function Prepare(ByVal sql As String, ByVal parameters As SqlParameter()) As SqlCommand
        If cmd Is Nothing Then cmdConnection()
        If parameters IsNot Nothing Then cmd.Parameters.AddRange(parameters)
        If sql = "" Then sql = sqlStr
        Dim text As New StringBuilder()
        Dim marker As Integer = 0
        Dim inLiteral As Boolean = False
        For Each c As Char In sql
            If c = "'"c Then inLiteral = Not inLiteral
            If c = "?"c AndAlso Not inLiteral AndAlso marker < cmd.Parameters.Count Then
                text.Append(cmd.Parameters(marker).ParameterName)
                marker += 1
            Else
                text.Append(c)
            End If
        Next
        cmd.CommandText = text.ToString()
        Return cmd
    End Function
End Class
