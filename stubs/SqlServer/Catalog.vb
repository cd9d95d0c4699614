' A stand-in for SQL Server, for this project's tests and tries.
' The server's databases: DIR/<name>.mdf files (SQLite files), the implicit master, and files
' attached with sp_attach_db (kept in DIR/attached.txt so they stay attached after a restart).
Imports System.IO

Public Class Catalog
    Public ReadOnly DataDir As String
    Private ReadOnly gate As New Object()
    Private ReadOnly attached As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(dataDir As String)
        Me.DataDir = Path.GetFullPath(dataDir)
        Directory.CreateDirectory(Me.DataDir)
        Dim list = AttachedList()
        If File.Exists(list) Then
            For Each line In File.ReadAllLines(list)
                Dim parts = line.Split(ControlChars.Tab)
                If parts.Length = 2 AndAlso parts(0) <> "" Then attached(parts(0)) = parts(1)
            Next
        End If
    End Sub

    Private Function AttachedList() As String
        Return Path.Combine(DataDir, "attached.txt")
    End Function

    Public Shared Function IsMaster(name As String) As Boolean
        Return String.Equals(name, "master", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Database name (as listed) to its file; Nothing when there is no such database. Master has no file.</summary>
    Public Function Find(name As String, ByRef canonical As String) As String
        If String.IsNullOrEmpty(name) Then Return Nothing
        SyncLock gate
            If IsMaster(name) Then canonical = "master" : Return ""
            For Each kv In attached
                If String.Equals(kv.Key, name, StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(kv.Value) Then
                    canonical = kv.Key : Return kv.Value
                End If
            Next
            For Each f In Directory.GetFiles(DataDir, "*.mdf")
                Dim n = Path.GetFileNameWithoutExtension(f)
                If String.Equals(n, name, StringComparison.OrdinalIgnoreCase) Then canonical = n : Return f
            Next
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>All databases: name and file (master has none).</summary>
    Public Function List() As List(Of KeyValuePair(Of String, String))
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        SyncLock gate
            result("master") = ""
            For Each f In Directory.GetFiles(DataDir, "*.mdf")
                result(Path.GetFileNameWithoutExtension(f)) = f
            Next
            For Each kv In attached
                If File.Exists(kv.Value) Then result(kv.Key) = kv.Value
            Next
        End SyncLock
        Return result.OrderBy(Function(kv) kv.Key, StringComparer.OrdinalIgnoreCase).ToList()
    End Function

    ''' <summary>sp_attach_db: a Windows-looking path (backslashes) is read as the same path with slashes.</summary>
    Public Sub Attach(name As String, filePath As String)
        Dim canonical As String = Nothing
        If Find(name, canonical) IsNot Nothing Then
            Throw New SqlError(1801, "Database '" & name & "' already exists. Choose a different database name.")
        End If
        Dim p = ResolvePath(filePath)
        If p Is Nothing Then
            Throw New SqlError(5120, "Unable to open the physical file """ & filePath & """. Operating system error 2: ""2(The system cannot find the file specified.)"".")
        End If
        SyncLock gate
            attached(name) = p
            File.WriteAllLines(AttachedList(), attached.Select(Function(kv) kv.Key & ControlChars.Tab & kv.Value).ToArray())
        End SyncLock
    End Sub

    ''' <summary>The file a client's path names: backslashes become slashes, and each part is matched without regard to case.</summary>
    Public Shared Function ResolvePath(filePath As String) As String
        Dim p = filePath.Trim().Replace("\"c, "/"c)
        Do While p.Contains("//")
            p = p.Replace("//", "/")
        Loop
        If File.Exists(p) Then Return Path.GetFullPath(p)
        If Not p.StartsWith("/") Then p = Path.GetFullPath(p)
        Dim current = "/"
        For Each part In p.Split("/"c).Where(Function(x) x <> "")
            Dim nextPath = Path.Combine(current, part)
            If Not Directory.Exists(nextPath) AndAlso Not File.Exists(nextPath) Then
                If Not Directory.Exists(current) Then Return Nothing
                Dim match = Directory.GetFileSystemEntries(current).FirstOrDefault(
                    Function(e) String.Equals(Path.GetFileName(e), part, StringComparison.OrdinalIgnoreCase))
                If match Is Nothing Then Return Nothing
                nextPath = match
            End If
            current = nextPath
        Next
        If File.Exists(current) Then Return current
        Return Nothing
    End Function
End Class
