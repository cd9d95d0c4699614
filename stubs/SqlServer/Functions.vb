' A stand-in for SQL Server, for this project's tests and tries.
' SQLite functions for the T-SQL behaviour SQLite lacks: date conversion and arithmetic,
' '+' on values whose type is only known at run time, and length checks on written text.
Imports System.Globalization
Imports Mono.Data.Sqlite

Public Module SqliteFunctions
    Public Sub Register()
        SqliteFunction.RegisterFunction(GetType(TsqlDateTime))
        SqliteFunction.RegisterFunction(GetType(TsqlSmallDateTime))
        SqliteFunction.RegisterFunction(GetType(TsqlStr))
        SqliteFunction.RegisterFunction(GetType(TsqlPlus))
        SqliteFunction.RegisterFunction(GetType(TsqlFormatDate))
        SqliteFunction.RegisterFunction(GetType(TsqlDateAdd))
        SqliteFunction.RegisterFunction(GetType(TsqlDateDiff))
        SqliteFunction.RegisterFunction(GetType(TsqlDatePart))
    End Sub

    Friend Function IsNull(v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    Friend Function DatePartName(v As Object) As String
        Dim p = Convert.ToString(v, CultureInfo.InvariantCulture).ToLowerInvariant()
        Select Case p
            Case "yy", "yyyy", "year" : Return "year"
            Case "qq", "q", "quarter" : Return "quarter"
            Case "mm", "m", "month" : Return "month"
            Case "dd", "d", "day", "dy", "y", "dayofyear" : Return If(p = "dy" OrElse p = "y" OrElse p = "dayofyear", "dayofyear", "day")
            Case "wk", "ww", "week" : Return "week"
            Case "dw", "weekday" : Return "weekday"
            Case "hh", "hour" : Return "hour"
            Case "mi", "n", "minute" : Return "minute"
            Case "ss", "s", "second" : Return "second"
            Case "ms", "millisecond" : Return "millisecond"
            ' An unrecognised part name is returned as it is, and the callers then treat it as
            ' day, whereas SQL Server rejects it. This includes w, so DATEPART(w, ...) gives the
            ' day of the month here instead of SQL Server's weekday.
            Case Else : Return p
        End Select
    End Function
End Module

''' <summary>tsql_datetime(x): x as the stored date text; '' is 1900-01-01; text that is no date is an error.</summary>
<SqliteFunction(Name:="tsql_datetime", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class TsqlDateTime
    Inherits SqliteFunction
    Public Overrides Function Invoke(args() As Object) As Object
        If IsNull(args(0)) Then Return DBNull.Value
        Return Dates.Format(Values.ToDateValue(args(0)))
    End Function
End Class

''' <summary>tsql_smalldatetime(x): as tsql_datetime, within smalldatetime's range.</summary>
<SqliteFunction(Name:="tsql_smalldatetime", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class TsqlSmallDateTime
    Inherits SqliteFunction
    Public Overrides Function Invoke(args() As Object) As Object
        If IsNull(args(0)) Then Return DBNull.Value
        Dim d = Values.ToDateValue(args(0))
        If d < Dates.BaseDate OrElse d >= New DateTime(2079, 6, 7) Then
            Throw New SqlError(242, "The conversion of a varchar data type to a smalldatetime data type resulted in an out-of-range value.")
        End If
        ' Seconds are dropped, whereas SQL Server rounds a smalldatetime to the nearest minute.
        ' For example, 10:29:40 becomes 10:29 here but 10:30 in SQL Server.
        Return Dates.Format(New DateTime(d.Year, d.Month, d.Day, d.Hour, d.Minute, 0))
    End Function
End Class

''' <summary>tsql_str(x, n): x as text, an error when it is longer than the column's n characters.</summary>
<SqliteFunction(Name:="tsql_str", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class TsqlStr
    Inherits SqliteFunction
    Public Overrides Function Invoke(args() As Object) As Object
        If IsNull(args(0)) Then Return DBNull.Value
        Dim s = Values.ToText(args(0))
        Dim n = Convert.ToInt32(args(1))
        If n > 0 AndAlso s.TrimEnd(" "c).Length > n Then
            Throw New SqlError(8152, "String or binary data would be truncated.")
        End If
        If n > 0 AndAlso s.Length > n Then s = s.Substring(0, n)
        Return s
    End Function
End Class

''' <summary>tsql_plus(a, b): T-SQL '+': text and text concatenate, anything with a number adds.</summary>
<SqliteFunction(Name:="tsql_plus", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class TsqlPlus
    Inherits SqliteFunction
    Public Overrides Function Invoke(args() As Object) As Object
        Dim a = args(0), b = args(1)
        If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
        If TypeOf a Is String AndAlso TypeOf b Is String Then Return CStr(a) & CStr(b)
        If TypeOf a Is Long AndAlso TypeOf b Is Long Then Return CLng(a) + CLng(b)
        If TypeOf a Is Long AndAlso TypeOf b Is String AndAlso Long.TryParse(CStr(b).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, Nothing) Then
            Return CLng(a) + Long.Parse(CStr(b).Trim(), CultureInfo.InvariantCulture)
        End If
        If TypeOf b Is Long AndAlso TypeOf a Is String AndAlso Long.TryParse(CStr(a).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, Nothing) Then
            Return Long.Parse(CStr(a).Trim(), CultureInfo.InvariantCulture) + CLng(b)
        End If
        Return Values.ToDouble(a) + Values.ToDouble(b)
    End Function
End Class

''' <summary>tsql_fmtdate(x, style): CONVERT(varchar, date, style). Text that is no date stays as it is.</summary>
<SqliteFunction(Name:="tsql_fmtdate", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class TsqlFormatDate
    Inherits SqliteFunction
    Public Overrides Function Invoke(args() As Object) As Object
        If IsNull(args(0)) Then Return DBNull.Value
        Dim d As DateTime
        If TypeOf args(0) Is String AndAlso Not Dates.LooksLikeDate(CStr(args(0))) AndAlso Not Dates.TryParse(CStr(args(0)), d) Then Return args(0)
        If Not Dates.ToDate(args(0), d) Then Return Values.ToText(args(0))
        Return Dates.FormatStyle(d, If(IsNull(args(1)), 0, Convert.ToInt32(args(1))))
    End Function
End Class

''' <summary>tsql_dateadd(part, n, date).</summary>
<SqliteFunction(Name:="tsql_dateadd", Arguments:=3, FuncType:=FunctionType.Scalar)>
Public Class TsqlDateAdd
    Inherits SqliteFunction
    Public Overrides Function Invoke(args() As Object) As Object
        If IsNull(args(1)) OrElse IsNull(args(2)) Then Return DBNull.Value
        Dim d = Values.ToDateValue(args(2))
        Dim n = Values.ToLong(args(1), "int")
        Select Case DatePartName(args(0))
            Case "year" : d = d.AddYears(CInt(n))
            Case "quarter" : d = d.AddMonths(CInt(n) * 3)
            Case "month" : d = d.AddMonths(CInt(n))
            Case "week" : d = d.AddDays(n * 7)
            Case "hour" : d = d.AddHours(n)
            Case "minute" : d = d.AddMinutes(n)
            Case "second" : d = d.AddSeconds(n)
            Case "millisecond" : d = d.AddMilliseconds(n)
            Case Else : d = d.AddDays(n)
        End Select
        Return Dates.Format(d)
    End Function
End Class

''' <summary>tsql_datediff(part, start, end): boundaries crossed, as SQL Server counts them.</summary>
<SqliteFunction(Name:="tsql_datediff", Arguments:=3, FuncType:=FunctionType.Scalar)>
Public Class TsqlDateDiff
    Inherits SqliteFunction
    Public Overrides Function Invoke(args() As Object) As Object
        If IsNull(args(1)) OrElse IsNull(args(2)) Then Return DBNull.Value
        Dim a = Values.ToDateValue(args(1)), b = Values.ToDateValue(args(2))
        Select Case DatePartName(args(0))
            Case "year" : Return CLng(b.Year - a.Year)
            Case "quarter" : Return CLng((b.Year * 4 + (b.Month - 1) \ 3) - (a.Year * 4 + (a.Month - 1) \ 3))
            Case "month" : Return CLng((b.Year * 12 + b.Month) - (a.Year * 12 + a.Month))
            Case "week" : Return CLng(Math.Floor((b.Date.AddDays(-CInt(b.DayOfWeek)) - a.Date.AddDays(-CInt(a.DayOfWeek))).TotalDays / 7))
            ' Hours, minutes and seconds count whole elapsed units, whereas SQL Server counts
            ' boundaries crossed. For example, 10:59 to 11:01 gives 0 hours here but 1 in SQL
            ' Server.
            Case "hour" : Return CLng(Math.Floor((b - a).TotalHours))
            Case "minute" : Return CLng(Math.Floor((b - a).TotalMinutes))
            Case "second" : Return CLng(Math.Floor((b - a).TotalSeconds))
            Case "millisecond" : Return CLng((b - a).TotalMilliseconds)
            Case Else : Return CLng((b.Date - a.Date).TotalDays)
        End Select
    End Function
End Class

''' <summary>tsql_datepart(part, date): YEAR, MONTH, DAY and DATEPART.</summary>
<SqliteFunction(Name:="tsql_datepart", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class TsqlDatePart
    Inherits SqliteFunction
    Public Overrides Function Invoke(args() As Object) As Object
        If IsNull(args(1)) Then Return DBNull.Value
        Dim d = Values.ToDateValue(args(1))
        Select Case DatePartName(args(0))
            Case "year" : Return CLng(d.Year)
            Case "quarter" : Return CLng((d.Month - 1) \ 3 + 1)
            Case "month" : Return CLng(d.Month)
            Case "dayofyear" : Return CLng(d.DayOfYear)
            ' Week and weekday follow SQL Server's default DATEFIRST of 7, so weeks start on
            ' Sunday and Sunday is 1. SET DATEFIRST changes both in SQL Server, but nothing here
            ' reads it.
            Case "week" : Return CLng(CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday))
            Case "weekday" : Return CLng(CInt(d.DayOfWeek) + 1)
            Case "hour" : Return CLng(d.Hour)
            Case "minute" : Return CLng(d.Minute)
            Case "second" : Return CLng(d.Second)
            Case "millisecond" : Return CLng(d.Millisecond)
            Case Else : Return CLng(d.Day)
        End Select
    End Function
End Class
