' A stand-in for SQL Server, for this project's tests and tries.
' Column types as the client sees them, and the conversions between SQLite values and those types.
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Maps declared type names onto seven kinds and converts values between those kinds, SQLite
''' storage and text; unlike SQL Server, smallint, tinyint and int share one kind, money becomes
''' decimal(19,4), date and smalldatetime are datetime with a flag, and an unknown type name becomes
''' nvarchar rather than raising an error.
''' </summary>
Public Enum TypeKind
    Int
    BigInt
    Float
    [Decimal]
    Bit
    DateTime
    NVarChar
End Enum

''' <summary>A result or parameter type: the kind, and the precision/scale or length where it matters.</summary>
Public Class ColType
    Public Kind As TypeKind
    Public Precision As Integer = 38
    Public Scale As Integer = -1          ' -1: not declared, taken from the values
    Public Length As Integer = -1         ' character length for strings, -1 when not limited
    Public SmallDate As Boolean
    Public DateOnly As Boolean

    Public Sub New(kind As TypeKind)
        Me.Kind = kind
    End Sub

    Public Function IsNumeric() As Boolean
        Return Kind = TypeKind.Int OrElse Kind = TypeKind.BigInt OrElse Kind = TypeKind.Float OrElse Kind = TypeKind.Decimal OrElse Kind = TypeKind.Bit
    End Function

    ''' <summary>SQL Server's precedence, higher wins when two types meet.</summary>
    Public Function Rank() As Integer
        Select Case Kind
            Case TypeKind.DateTime : Return 7
            Case TypeKind.Float : Return 6
            Case TypeKind.Decimal : Return 5
            Case TypeKind.BigInt : Return 4
            Case TypeKind.Int : Return 3
            Case TypeKind.Bit : Return 2
            Case Else : Return 1
        End Select
    End Function

    Public Shared Function Higher(a As ColType, b As ColType) As ColType
        If a Is Nothing Then Return b
        If b Is Nothing Then Return a
        If b.Rank() > a.Rank() Then Return b
        Return a
    End Function

    ''' <summary>The type of a declared SQL type name such as "nvarchar(50)" or "decimal(18,4)"; Nothing for an empty name.</summary>
    Public Shared Function FromDeclared(decl As String) As ColType
        If String.IsNullOrWhiteSpace(decl) Then Return Nothing
        Dim d = decl.Trim().ToLowerInvariant()
        Dim m = Regex.Match(d, "^\s*([a-z_ ]+?)\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+)\s*)?\))?\s*$")
        Dim name = If(m.Success, m.Groups(1).Value.Trim(), d)
        Dim a1 = If(m.Success, m.Groups(2).Value, "")
        Dim a2 = If(m.Success, m.Groups(3).Value, "")
        Select Case name
            Case "int", "integer", "smallint", "tinyint", "mediumint", "int2", "int4"
                Return New ColType(TypeKind.Int)
            Case "bigint", "int8", "unsigned big int"
                Return New ColType(TypeKind.BigInt)
            Case "float", "real", "double", "double precision"
                Return New ColType(TypeKind.Float)
            Case "decimal", "numeric", "dec"
                Dim t As New ColType(TypeKind.Decimal)
                ' A bare decimal keeps precision 38 and an undeclared scale, unlike SQL Server,
                ' where decimal with no arguments means decimal(18,0).
                If a1 <> "" AndAlso IsDigits(a1) Then t.Precision = CInt(a1) : t.Scale = 0
                If a2 <> "" Then t.Scale = CInt(a2)
                Return t
            Case "money", "smallmoney"
                Dim t As New ColType(TypeKind.Decimal)
                t.Precision = 19 : t.Scale = 4
                Return t
            Case "bit", "boolean", "bool"
                Return New ColType(TypeKind.Bit)
            Case "datetime", "datetime2", "timestamp"
                Return New ColType(TypeKind.DateTime)
            Case "date"
                Dim t As New ColType(TypeKind.DateTime)
                t.DateOnly = True
                Return t
            Case "smalldatetime"
                Dim t As New ColType(TypeKind.DateTime)
                t.SmallDate = True
                Return t
            Case Else
                Dim t As New ColType(TypeKind.NVarChar)
                If a1 <> "" AndAlso IsDigits(a1) Then t.Length = CInt(a1)
                If (name = "char" OrElse name = "nchar" OrElse name = "varchar" OrElse name = "nvarchar") AndAlso a1 = "" Then t.Length = 1
                Return t
        End Select
    End Function

    Private Shared Function IsDigits(s As String) As Boolean
        Return s.Length > 0 AndAlso s.All(Function(c) Char.IsDigit(c))
    End Function
End Class

''' <summary>Dates as the stand-in stores them: text 'yyyy-MM-dd HH:mm:ss', with '.fff' only when the milliseconds are not zero.</summary>
Public Module Dates
    Public ReadOnly BaseDate As New DateTime(1900, 1, 1)

    Private ReadOnly Formats As String() = {
        "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd",
        "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss", "yyyyMMdd", "yyyyMMdd HH:mm:ss",
        "M/d/yyyy h:mm:ss tt", "M/d/yyyy h:mm tt", "M/d/yyyy H:mm:ss", "M/d/yyyy H:mm:ss.FFFFFFF", "M/d/yyyy H:mm", "M/d/yyyy",
        "M-d-yyyy", "M-d-yyyy H:mm:ss", "M.d.yyyy", "yyyy.MM.dd", "yyyy/MM/dd", "yyyy/MM/dd HH:mm:ss",
        "d-MMM-yyyy", "d-MMM-yyyy H:mm:ss", "d-MMM-yyyy h:mm:ss tt", "d MMM yyyy", "d MMM yyyy H:mm:ss",
        "MMM d yyyy h:mmtt", "MMM d yyyy h:mm tt", "MMM d yyyy", "d-MMM-yy", "M/d/yy"}

    Private ReadOnly DayFirstFormats As String() = {
        "d/M/yyyy h:mm:ss tt", "d/M/yyyy H:mm:ss", "d/M/yyyy H:mm", "d/M/yyyy", "d-M-yyyy", "d.M.yyyy", "d.M.yyyy H:mm:ss"}

    ''' <summary>String literals of these shapes are taken as dates wherever they appear in the SQL.</summary>
    Private ReadOnly DateLiteral As New Regex(
        "^(\d{1,2}/\d{1,2}/\d{4}|\d{4}-\d{2}-\d{2}|\d{1,2}-[A-Za-z]{3}-\d{4})([ T]\d{1,2}:\d{2}(:\d{2}(\.\d+)?)?( ?[AaPp][Mm])?)?$",
        RegexOptions.Compiled)

    Public Function LooksLikeDate(s As String) As Boolean
        Return s IsNot Nothing AndAlso DateLiteral.IsMatch(s.Trim())
    End Function

    ''' <summary>Reads a date the way SQL Server (us_english, mdy) reads a string; '' is 1900-01-01.</summary>
    Public Function TryParse(s As String, ByRef result As DateTime) As Boolean
        If s Is Nothing Then Return False
        Dim t = s.Trim()
        If t = "" Then result = BaseDate : Return True
        t = Regex.Replace(t, "\s+", " ")
        If DateTime.TryParseExact(t, Formats, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, result) Then Return True
        ' Text that fails every month-first form is retried day first and then with the general
        ' parser, so strings SQL Server rejects under mdy, such as '25/12/2020', are accepted
        ' here.
        If DateTime.TryParseExact(t, DayFirstFormats, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, result) Then Return True
        Return DateTime.TryParse(t, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, result)
    End Function

    Public Function Format(d As DateTime) As String
        If d.Millisecond <> 0 Then Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Any value to a date: text in the known forms, a DateTime, or a number of days since 1900-01-01.</summary>
    Public Function ToDate(v As Object, ByRef result As DateTime) As Boolean
        If TypeOf v Is DateTime Then result = CType(v, DateTime) : Return True
        If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Double OrElse TypeOf v Is Decimal Then
            result = BaseDate.AddDays(Convert.ToDouble(v)) : Return True
        End If
        Return TryParse(Convert.ToString(v, CultureInfo.InvariantCulture), result)
    End Function

    ''' <summary>The text SQL Server's CONVERT gives a date with the given style.</summary>
    Public Function FormatStyle(d As DateTime, style As Integer) As String
        Dim f As String
        Select Case style
            Case 1 : f = "MM/dd/yy"
            Case 101 : f = "MM/dd/yyyy"
            Case 2 : f = "yy.MM.dd"
            Case 102 : f = "yyyy.MM.dd"
            Case 3 : f = "dd/MM/yy"
            Case 103 : f = "dd/MM/yyyy"
            Case 4 : f = "dd.MM.yy"
            Case 104 : f = "dd.MM.yyyy"
            Case 5 : f = "dd-MM-yy"
            Case 105 : f = "dd-MM-yyyy"
            Case 6 : f = "dd MMM yy"
            Case 106 : f = "dd MMM yyyy"
            Case 7 : f = "MMM dd, yy"
            Case 107 : f = "MMM dd, yyyy"
            Case 8, 108 : f = "HH:mm:ss"
            Case 10 : f = "MM-dd-yy"
            Case 110 : f = "MM-dd-yyyy"
            Case 11 : f = "yy/MM/dd"
            Case 111 : f = "yyyy/MM/dd"
            Case 12 : f = "yyMMdd"
            Case 112 : f = "yyyyMMdd"
            Case 20, 120 : f = "yyyy-MM-dd HH:mm:ss"
            Case 21, 121 : f = "yyyy-MM-dd HH:mm:ss.fff"
            Case 23 : f = "yyyy-MM-dd"
            Case 126 : f = "yyyy-MM-ddTHH:mm:ss.fff"
            Case Else
                ' Any unlisted style falls back to the default form, where SQL Server raises an
                ' error, and the day is not padded to two places as SQL Server pads it.
                Return d.ToString("MMM d yyyy h:mmtt", CultureInfo.InvariantCulture).Replace("  ", " ")
        End Select
        Return d.ToString(f, CultureInfo.InvariantCulture)
    End Function
End Module

''' <summary>An error to send back to the client as a TDS ERROR token.</summary>
Public Class SqlError
    Inherits Exception
    Public Number As Integer
    Public Severity As Byte = 16
    Public State As Byte = 1

    Public Sub New(number As Integer, message As String, Optional severity As Byte = 16)
        MyBase.New(message)
        Me.Number = number
        Me.Severity = severity
    End Sub
End Class

''' <summary>Conversions of values read from SQLite (or received as parameters) to the .NET value of a client type.</summary>
Public Module Values
    Public Function Describe(v As Object) As String
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    Public Function ToLong(v As Object, typeName As String) As Long
        If TypeOf v Is Long Then Return CLng(v)
        If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return Convert.ToInt64(v)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Double OrElse TypeOf v Is Single Then Return CLng(Math.Truncate(Convert.ToDouble(v)))
        If TypeOf v Is Decimal Then Return CLng(Math.Truncate(CDec(v)))
        If TypeOf v Is DateTime Then Return CLng(Math.Floor((CType(v, DateTime) - BaseDate).TotalDays))
        Dim s = Describe(v).Trim()
        If s = "" Then Return 0
        Dim l As Long
        If Long.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, l) Then Return l
        ' Text such as '1.5' is read as a float and truncated to 1, where SQL Server raises error
        ' 245 for text that is not a whole number; the int range is not checked either.
        Dim d As Double
        If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return CLng(Math.Truncate(d))
        Throw New SqlError(245, "Conversion failed when converting the nvarchar value '" & s & "' to data type " & typeName & ".")
    End Function

    Public Function ToDouble(v As Object) As Double
        If TypeOf v Is String Then
            Dim s = CStr(v).Trim()
            If s = "" Then Return 0
            Dim d As Double
            If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            Throw New SqlError(8114, "Error converting data type nvarchar to float.")
        End If
        If TypeOf v Is Boolean Then Return If(CBool(v), 1.0, 0.0)
        If TypeOf v Is DateTime Then Return (CType(v, DateTime) - BaseDate).TotalDays
        Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
    End Function

    Public Function ToDecimal(v As Object) As Decimal
        If TypeOf v Is Decimal Then Return CDec(v)
        If TypeOf v Is Long OrElse TypeOf v Is Integer Then Return Convert.ToDecimal(v)
        If TypeOf v Is Double OrElse TypeOf v Is Single Then Return Convert.ToDecimal(Convert.ToDouble(v))
        If TypeOf v Is Boolean Then Return If(CBool(v), 1D, 0D)
        Dim s = Describe(v).Trim()
        Dim d As Decimal
        If Decimal.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
        Throw New SqlError(8114, "Error converting data type nvarchar to numeric.")
    End Function

    Public Function ToBool(v As Object) As Boolean
        If TypeOf v Is Boolean Then Return CBool(v)
        If TypeOf v Is String Then
            Dim s = CStr(v).Trim().ToLowerInvariant()
            If s = "true" Then Return True
            If s = "false" OrElse s = "" Then Return False
        End If
        Return ToDouble(v) <> 0
    End Function

    Public Function ToDateValue(v As Object) As DateTime
        Dim d As DateTime
        If Dates.ToDate(v, d) Then Return d
        Throw New SqlError(241, "Conversion failed when converting date and/or time from character string.")
    End Function

    Public Function ToText(v As Object) As String
        If TypeOf v Is String Then Return CStr(v)
        ' Dates become 'yyyy-MM-dd HH:mm:ss' text, while SQL Server's default datetime-to-text
        ' conversion gives the month-name form of style 0.
        If TypeOf v Is DateTime Then Return Dates.Format(CType(v, DateTime))
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf v Is Byte() Then Return "0x" & BitConverter.ToString(CType(v, Byte())).Replace("-", "")
        Return Describe(v)
    End Function

    ''' <summary>A value as the given client type (Nothing stays Nothing).</summary>
    Public Function Coerce(v As Object, t As ColType) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
        Select Case t.Kind
            Case TypeKind.Int, TypeKind.BigInt : Return ToLong(v, If(t.Kind = TypeKind.Int, "int", "bigint"))
            Case TypeKind.Float : Return ToDouble(v)
            Case TypeKind.Decimal : Return ToDecimal(v)
            Case TypeKind.Bit : Return ToBool(v)
            Case TypeKind.DateTime : Return ToDateValue(v)
            Case Else : Return ToText(v)
        End Select
    End Function

    ''' <summary>A value as SQLite should store or compare it (dates as text, decimals as doubles, flags as 0/1).</summary>
    Public Function ToSqlite(v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        If TypeOf v Is DateTime Then Return Dates.Format(CType(v, DateTime))
        If TypeOf v Is Decimal Then
            Dim d = CDec(v)
            If d = Math.Truncate(d) AndAlso Math.Abs(d) < 9.0E+18D Then Return CLng(d)
            Return CDbl(d)
        End If
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Single Then Return CDbl(CSng(v))
        If TypeOf v Is Guid Then Return v.ToString()
        If TypeOf v Is DateTimeOffset Then Return Dates.Format(CType(v, DateTimeOffset).DateTime)
        If TypeOf v Is TimeSpan Then Return CType(v, TimeSpan).ToString()
        Return v
    End Function
End Module
