' Shared helpers that append SqlParameter objects to a caller-owned list, which is later passed to
' a database command. The private constructor stops instances from being created, so the helpers
' are reached only through the class name.
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Public Class clsUtility
    Private Sub New()
        MyBase.New()
    End Sub

    Public Shared Sub AddOutputParameter(ByVal list As Generic.List(Of SqlParameter), ByVal sParmName As String)
        Dim sOutput As New SqlParameter
        sOutput.ParameterName = sParmName
        sOutput.Direction = ParameterDirection.Output
        ' The output value is seeded with 0. Without a SqlDbType set, the parameter's type is
        ' inferred from that value.
        sOutput.Value = 0
        list.Add(sOutput)
    End Sub

    Public Shared Sub AddOutputParameter(ByVal list As Generic.List(Of SqlParameter), ByVal sParmName As Object)
        Dim sOutput As New SqlParameter
        sOutput.ParameterName = sParmName
        sOutput.Direction = ParameterDirection.Output
        sOutput.Value = 0
        list.Add(sOutput)
    End Sub

    Public Shared Sub AddOutputParameter(ByVal list As Generic.List(Of SqlParameter), ByVal sParmName As String, ByVal dbType As SqlDbType)
        Dim sOutput As New SqlParameter
        sOutput.ParameterName = sParmName
        sOutput.Direction = ParameterDirection.Output
        ' No Value is set here; the explicit type alone describes the output.
        sOutput.SqlDbType = dbType
        list.Add(sOutput)
    End Sub

    Public Shared Sub AddOutputParameter(ByVal list As Generic.List(Of SqlParameter), ByVal sParmName As String, ByVal iSize As Integer)
        Dim sOutput As New SqlParameter
        sOutput.ParameterName = sParmName
        sOutput.Direction = ParameterDirection.Output
        ' String outputs need a Size, or the returned text has no set length. The value is seeded
        ' with an empty string.
        sOutput.Value = ""
        sOutput.Size = iSize
        list.Add(sOutput)
    End Sub

    Public Shared Sub AddInputParameter(ByVal list As Generic.List(Of SqlParameter), ByVal sParmName As String, ByVal sParmValue As Object)
        ' A Nothing value would mean the parameter has no value at all, so it is replaced with
        ' DBNull.Value to send SQL NULL.
        If sParmValue Is Nothing Then
            sParmValue = DBNull.Value
        End If
        list.Add(New SqlParameter(sParmName, sParmValue))
    End Sub

End Class
