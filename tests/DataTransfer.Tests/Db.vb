Imports System.Data.SqlClient

''' <summary>Reads and writes the SQL Server stand-in's databases the way the program reaches them.</summary>
Public Module Db

    Public Function Query(ByVal database As String, ByVal sql As String) As DataTable
        Using cn As New SqlConnection("Data Source=localhost;Initial Catalog=" & database & ";uid=sa;pwd=")
            Dim dt As New DataTable
            Using adapter As New SqlDataAdapter(sql, cn)
                adapter.Fill(dt)
            End Using
            Return dt
        End Using
    End Function

    Public Function Scalar(ByVal database As String, ByVal sql As String) As Object
        Dim dt As DataTable = Query(database, sql)
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)(0)
    End Function

    ''' <summary>A database name no earlier test has used.</summary>
    Public Function NewName(ByVal prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

End Module
