''' <summary>
''' Holds shared SQL Server query text that checks, through the SysObjects and SysColumns system
''' views, whether a table or one of its columns exists.
''' </summary>
Public Class clsSQL
    Public Shared CheckFieldInTable As String = "SELECT SO.Name AS TableName, SC.Name AS FieldName FROM SysObjects AS SO " & _
                                                "INNER JOIN SysColumns AS SC ON SO.ID=SC.ID " & _
                                                "WHERE SO.Name=@TableName " & _
                                                "AND SC.Name=@FieldName"
    ''' <summary>
    ''' There is no type filter, so any object with that name matches, not only tables.
    ''' </summary>
    Public Shared CheckTableInData As String = "SELECT * " & _
                                               "FROM SysObjects WHERE Name = @TableName"

End Class
