' Stand-in for SQL Server Management Objects' SmoApplication, written for this project: the
' served SMO package throws NotImplementedException under Mono when it enumerates servers. This
' one lists the SQL Server that answers on this machine's default port (1433), under this
' machine's name, with the columns the wizard reads (Name, IsLocal).
Imports System.Data
Imports System.Net.Sockets

Namespace Microsoft.SqlServer.Management.Smo

    Public NotInheritable Class SmoApplication

        Private Const DefaultPort As Integer = 1433

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Only this machine is looked at, so localOnly changes nothing.
        ''' </summary>
        Public Shared Function EnumAvailableSqlServers(ByVal localOnly As Boolean) As DataTable
            Dim dtServers As New DataTable("SqlServers")
            dtServers.Columns.Add("Name", GetType(String))
            dtServers.Columns.Add("IsLocal", GetType(Boolean))
            If Answers("localhost", DefaultPort) Then dtServers.Rows.Add(Environment.MachineName, True)
            Return dtServers
        End Function

        Private Shared Function Answers(ByVal host As String, ByVal port As Integer) As Boolean
            Try
                Using client As New TcpClient
                    Return client.ConnectAsync(host, port).Wait(2000) AndAlso client.Connected
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
