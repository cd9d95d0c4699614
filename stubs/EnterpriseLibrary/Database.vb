' Stand-in for Enterprise Library Data's Database and Sql.SqlDatabase, written for this project:
' the members clsDataAccess.vb calls, doing the work with System.Data.SqlClient. Each call opens
' its own connection and closes it when done; a reader closes its connection when it is closed.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace Microsoft.Practices.EnterpriseLibrary.Data

    ''' <summary>
    ''' Every Execute overload builds its command with CommandFor and the subclass's command
    ''' factories, and takes a new open connection from OpenFor, which sets the command's Connection
    ''' and so replaces any connection the caller had set.
    ''' </summary>
    Public MustInherit Class Database

        Private ReadOnly m_ConnectionString As String

        Protected Sub New(ByVal connectionString As String)
            m_ConnectionString = connectionString
        End Sub

        Public ReadOnly Property ConnectionString() As String
            Get
                Return m_ConnectionString
            End Get
        End Property

        Public MustOverride Function CreateConnection() As DbConnection

        Public MustOverride Function GetSqlStringCommand(ByVal query As String) As DbCommand

        Public MustOverride Function GetStoredProcCommand(ByVal storedProcedureName As String) As DbCommand

        Public Function ExecuteNonQuery(ByVal command As DbCommand) As Integer
            Using cn As DbConnection = OpenFor(command)
                Return command.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteNonQuery(ByVal commandType As CommandType, ByVal commandText As String) As Integer
            Return ExecuteNonQuery(CommandFor(commandType, commandText))
        End Function

        Public Function ExecuteReader(ByVal command As DbCommand) As IDataReader
            OpenFor(command)
            Return command.ExecuteReader(CommandBehavior.CloseConnection)
        End Function

        Public Function ExecuteReader(ByVal commandType As CommandType, ByVal commandText As String) As IDataReader
            Return ExecuteReader(CommandFor(commandType, commandText))
        End Function

        Public Function ExecuteScalar(ByVal command As DbCommand) As Object
            Using cn As DbConnection = OpenFor(command)
                Return command.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteScalar(ByVal commandType As CommandType, ByVal commandText As String) As Object
            Return ExecuteScalar(CommandFor(commandType, commandText))
        End Function

        Public Function ExecuteDataSet(ByVal command As DbCommand) As DataSet
            Dim ds As New DataSet
            LoadDataSet(command, ds, New String() {"Table"})
            Return ds
        End Function

        Public Function ExecuteDataSet(ByVal commandType As CommandType, ByVal commandText As String) As DataSet
            Return ExecuteDataSet(CommandFor(commandType, commandText))
        End Function

        ''' <summary>
        ''' Fills the data set; the first result set is named tableNames(0), the next ones
        ''' tableNames(1) and so on.
        ''' </summary>
        Public Sub LoadDataSet(ByVal command As DbCommand, ByVal dataSet As DataSet, ByVal tableNames As String())
            Using cn As DbConnection = OpenFor(command)
                ' The command is cast to SqlCommand, so any other DbCommand throws
                ' InvalidCastException here, whereas the library's Database builds its data
                ' adapter from its provider factory.
                Using adapter As New SqlDataAdapter(DirectCast(command, SqlCommand))
                    For i As Integer = 0 To tableNames.Length - 1
                        adapter.TableMappings.Add(If(i = 0, "Table", "Table" & i), tableNames(i))
                    Next
                    adapter.Fill(dataSet)
                End Using
            End Using
        End Sub

        Private Function CommandFor(ByVal commandType As CommandType, ByVal commandText As String) As DbCommand
            If commandType = CommandType.StoredProcedure Then Return GetStoredProcCommand(commandText)
            Return GetSqlStringCommand(commandText)
        End Function

        Private Function OpenFor(ByVal command As DbCommand) As DbConnection
            Dim cn As DbConnection = CreateConnection()
            cn.Open()
            command.Connection = cn
            Return cn
        End Function

    End Class

End Namespace

Namespace Microsoft.Practices.EnterpriseLibrary.Data.Sql

    Public Class SqlDatabase
        Inherits Microsoft.Practices.EnterpriseLibrary.Data.Database

        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub

        Public Overrides Function CreateConnection() As DbConnection
            Return New SqlConnection(ConnectionString)
        End Function

        Public Overrides Function GetSqlStringCommand(ByVal query As String) As DbCommand
            Return New SqlCommand(query) With {.CommandType = CommandType.Text}
        End Function

        Public Overrides Function GetStoredProcCommand(ByVal storedProcedureName As String) As DbCommand
            Return New SqlCommand(storedProcedureName) With {.CommandType = CommandType.StoredProcedure}
        End Function

    End Class

End Namespace
