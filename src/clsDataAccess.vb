Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Collections.Generic
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql


Imports System.IO.Compression


''' <summary>
''' Every method is Shared. Each one takes either a Database the caller already created, or a
''' connection string from which a new SqlDatabase is built for that call alone.
''' </summary>
Public Class clsDataAccess

    ''' <summary>
    ''' No connection is opened here. Each Execute call on the result acquires its own connection,
    ''' and a returned reader keeps its connection until it is closed.
    ''' </summary>
    Private Shared Function CreateConnection(ByVal sConnString As String) As Database
        Return New SqlDatabase(sConnString)
    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand that does not return a resultset and takes no parameters against a database.
    ' Used to execute a text command.
    ' ************************************************************************************************************
    Public Shared Function ExecuteNonQuery(ByVal cnTemp As Database, ByVal sCommandText As String) As Integer
        ' This overload keeps the default 30-second command timeout and passes every error to the
        ' caller.
        Return cnTemp.ExecuteNonQuery(CommandType.Text, sCommandText)
    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand that does not return a resultset and takes no parameters against a database.
    ' Used to execute a text command.
    ' ************************************************************************************************************
    Public Shared Function ExecuteNonQuery(ByVal sConnString As String, ByVal sCommandText As String) As Integer
        ' Create the Database object using the connection string
        Dim db As Database = CreateConnection(sConnString)

        ' Create a sql command that does not return a resultset.
        Dim cmKPCommand As DbCommand = db.GetSqlStringCommand(sCommandText)

        ' Set the command time out.
        cmKPCommand.CommandTimeout = 10 * 60 '600 secs

        ' Execute the command.
        Dim iAffectedRows As Integer = db.ExecuteNonQuery(cmKPCommand)

        ' Release the resource.
        cmKPCommand = Nothing
        ' This only drops the reference; nothing is disposed or closed by it.
        db = Nothing

        ' Return Number of Rows Affected.
        Return iAffectedRows

    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand that does not return a resultset and takes a collection of parameters 
    ' against a database.
    ' Used to execute stored procedure.
    ' ************************************************************************************************************
    Public Shared Function ExecuteNonQuery(ByVal cnTemp As Database, ByVal spName As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As Integer

        Dim iAffectedRows As Integer = 0
        If (String.IsNullOrEmpty(spName) = True) Then
            Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
        End If

        Dim kpCommand As DbCommand = cnTemp.GetStoredProcCommand(spName)
        Try

            ' If sqlParams is Nothing, the loop below throws NullReferenceException. Pass an empty
            ' list when there are no parameters, as the IsStoredProc overloads do.
            kpCommand.CommandTimeout = 10 * 60 '600 secs

            ' Add the parameters to the command.
            For Each param As SqlParameter In sqlParams
                ' A SqlParameter can belong to only one parameter collection at a time. Adding one
                ' that is already attached to another command throws ArgumentException. After this
                ' call the objects stay attached to this command, so callers must build fresh
                ' parameters for every call and must not reuse the list that comes back.
                kpCommand.Parameters.Add(param)
            Next

            ' Execute the Stored Procedure.
            iAffectedRows = cnTemp.ExecuteNonQuery(kpCommand)

            ' Make space to receive output parameters.
            sqlParams.Clear()

            ' After the Clear, the list holds exactly the command's parameters in command order:
            ' inputs as well as output and return-value ones. Callers read output values by name
            ' from the same list they passed in. If execution throws, this point is never reached
            ' and the list keeps its original entries.
            For Each param As SqlParameter In kpCommand.Parameters
                ' Add Output Parameters back to the list.
                sqlParams.Add(param)
            Next

        Finally
            ' Release the resource.
            If kpCommand IsNot Nothing Then
                ' The command is disposed only after the list has been refilled. The parameter
                ' objects stay readable afterwards.
                DirectCast(kpCommand, IDisposable).Dispose()
            End If
        End Try
        list.Clear()
        ' SqlClient returns -1 for statements that are not INSERT, UPDATE or DELETE, and when SET
        ' NOCOUNT ON is in effect.
        Return iAffectedRows

    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand that does not return a resultset and takes a collection of parameters 
    ' against a database.
    ' Used to execute stored procedure.
    ' ************************************************************************************************************
    Public Shared Function ExecuteNonQuery(ByVal sConnString As String, ByVal spName As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As Integer

        ' This matches the Database overload above, but builds its own SqlDatabase from the
        ' connection string.
        Dim iAffectedRows As Integer = 0
        If (String.IsNullOrEmpty(spName) = True) Then
            Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
        End If

        ' Create the Database object using the connection string
        Dim db As Database = CreateConnection(sConnString)

        ' Create the command
        Dim kpCommand As DbCommand = db.GetStoredProcCommand(spName)

        Try

            ' Set the command time out.
            kpCommand.CommandTimeout = 10 * 60 '600 secs

            ' Add the parameters to the command.
            For Each param As SqlParameter In sqlParams
                kpCommand.Parameters.Add(param)
            Next

            ' Execute the Stored Procedure.
            iAffectedRows = db.ExecuteNonQuery(kpCommand)

            ' Make space to receive output parameters.
            sqlParams.Clear()

            For Each param As SqlParameter In kpCommand.Parameters
                ' Add Output Parameters back to the list.
                sqlParams.Add(param)
            Next

        Finally
            ' Release the resource.
            If kpCommand IsNot Nothing Then
                DirectCast(kpCommand, IDisposable).Dispose()
            End If
        End Try
        db = Nothing
        list.Clear()
        Return iAffectedRows

    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand that does not return a resultset against a database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteNonQuery(ByVal cnTemp As Database, ByVal IsStoredProc As Boolean, ByVal sCommandText As String) As Integer

        ' Empty text throws before the branch, so both paths share the check.
        If (String.IsNullOrEmpty(sCommandText) = True) Then
            Throw New ArgumentException("Sql Command Name cannot be null or empty string.")
        End If

        Dim iAffectedRows As Integer = 0
        ' An empty list lets the stored-procedure overload run its parameter loop, which would
        ' throw on Nothing.
        Dim sqlParams As New List(Of SqlParameter)()
        If (IsStoredProc = True) Then
            iAffectedRows = ExecuteNonQuery(cnTemp, sCommandText, sqlParams)
        Else
            ' The text path uses the no-parameter overload, which keeps the 30-second default
            ' timeout rather than 600 seconds.
            iAffectedRows = ExecuteNonQuery(cnTemp, sCommandText)
        End If
        Return iAffectedRows

    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand that does not return a resultset against a database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteNonQuery(ByVal sConnString As String, ByVal IsStoredProc As Boolean, ByVal sCommandText As String) As Integer

        If (String.IsNullOrEmpty(sCommandText) = True) Then
            Throw New ArgumentException("Sql Command Name cannot be null or empty string.")
        End If

        Dim iAffectedRows As Integer = 0
        Dim sqlParams As New List(Of SqlParameter)()
        If (IsStoredProc = True) Then
            iAffectedRows = ExecuteNonQuery(sConnString, sCommandText, sqlParams)
        Else
            ' The string overload sets its own 600-second timeout.
            iAffectedRows = ExecuteNonQuery(sConnString, sCommandText)
        End If
        Return iAffectedRows

    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand that does not return a resultset and takes a collection of parameters 
    ' against a database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteNonQuery(ByVal cnTemp As Database, ByVal isStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As Integer

        If (String.IsNullOrEmpty(sCommandText) = True) Then
            Throw New ArgumentException("Command name cannot be null or empty string.")
        End If

        Dim iAffectedRows As Integer = 0
        If isStoredProc = True Then
            iAffectedRows = ExecuteNonQuery(cnTemp, sCommandText, sqlParams)
        Else
            ' The parameters bind by name to the @-prefixed markers inside sCommandText.
            Dim kpTextCommand As DbCommand = cnTemp.GetSqlStringCommand(sCommandText)

            Try

                kpTextCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    kpTextCommand.Parameters.Add(param)
                Next

                ' Execute the command.
                iAffectedRows = cnTemp.ExecuteNonQuery(kpTextCommand)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In kpTextCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

            Finally
                ' Release the resource.
                If kpTextCommand IsNot Nothing Then
                    DirectCast(kpTextCommand, IDisposable).Dispose()
                End If
            End Try
        End If
        list.Clear()
        Return iAffectedRows

    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand that does not return a resultset and takes a collection of parameters 
    ' against a database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteNonQuery(ByVal sConnString As String, ByVal isStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As Integer

        If (String.IsNullOrEmpty(sCommandText) = True) Then
            Throw New ArgumentException("Command name cannot be null or empty string.")
        End If

        Dim iAffectedRows As Integer = 0
        If isStoredProc = True Then
            ' The stored-procedure path builds its own SqlDatabase inside the called overload.
            iAffectedRows = ExecuteNonQuery(sConnString, sCommandText, sqlParams)
        Else
            ' Create the Database object using the connection string
            Dim db As Database = CreateConnection(sConnString)

            Dim kpTextCommand As DbCommand = db.GetSqlStringCommand(sCommandText)

            Try

                kpTextCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    kpTextCommand.Parameters.Add(param)
                Next

                ' Execute the command.
                iAffectedRows = db.ExecuteNonQuery(kpTextCommand)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In kpTextCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

            Finally
                ' Release the resource.
                If kpTextCommand IsNot Nothing Then
                    DirectCast(kpTextCommand, IDisposable).Dispose()
                End If
            End Try
            db = Nothing
        End If

        list.Clear()
        Return iAffectedRows

    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a resultset) against a database.
    ' Used to execute a text command.
    ' ************************************************************************************************************
    Public Shared Function ExecuteReader(ByVal cnTemp As Database, ByVal sCommandText As String) As IDataReader
        ' The caller owns the returned reader and must close it, because its connection stays open
        ' until then. This overload keeps the default command timeout of 30 seconds rather than
        ' the 600 seconds set elsewhere.
        Return cnTemp.ExecuteReader(CommandType.Text, sCommandText)
    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a resultset) against a database.
    ' Used to execute a text command.
    ' ************************************************************************************************************
    Public Shared Function ExecuteReader(ByVal sConnString As String, ByVal sCommandText As String) As IDataReader
        ' Create the Database object using the connection string
        Dim db As Database = CreateConnection(sConnString)

        ' Create a sql command that returns a resultset.
        Dim cmKPCommand As DbCommand = db.GetSqlStringCommand(sCommandText)

        ' Set the command time out.
        cmKPCommand.CommandTimeout = 10 * 60 '600 secs

        ' Execute the command.
        Dim KPDataReader As SqlDataReader = DirectCast(db.ExecuteReader(cmKPCommand), SqlDataReader)

        ' Release the resource.
        cmKPCommand = Nothing
        db = Nothing

        ' Return the DataReader
        Return KPDataReader

    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a resultset and takes a collection of parameters) against 
    ' the database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteReader(ByVal cnTemp As Database, ByVal spName As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As IDataReader

        ' The reader stays Nothing when anything in the Try fails, and Nothing is what is
        ' returned. The empty-name check sits inside the Try, so its ArgumentException is caught
        ' below and never reaches the caller.
        Dim KPDataReader As IDataReader = Nothing

        Try
            If (String.IsNullOrEmpty(spName) = True) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If

            Dim kpCommand As DbCommand = cnTemp.GetStoredProcCommand(spName)

            Try
                kpCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    kpCommand.Parameters.Add(param)
                Next

                ' Execute the Stored Procedure.
                KPDataReader = cnTemp.ExecuteReader(kpCommand)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                ' SqlClient fills output and return-value parameters only when the reader is
                ' closed. When this method returns, these list entries do not yet hold results.
                For Each param As SqlParameter In kpCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

            Finally
                ' Release the resource.
                If kpCommand IsNot Nothing Then
                    DirectCast(kpCommand, IDisposable).Dispose()
                End If
            End Try
            list.Clear()

        Catch ex As Exception


            list.Clear()
        End Try
        ' Nothing means the call failed. Callers must test for it before reading, and must close a
        ' returned reader to release its connection.
        Return KPDataReader


    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a resultset and takes a collection of parameters) against 
    ' the database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteReader(ByVal sConnString As String, ByVal spName As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As IDataReader

        Dim KPDataReader As IDataReader = Nothing

        Try
            If (String.IsNullOrEmpty(spName) = True) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If

            ' Create the Database object using the connection string
            Dim db As Database = CreateConnection(sConnString)

            Dim kpCommand As DbCommand = db.GetStoredProcCommand(spName)

            Try
                kpCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    kpCommand.Parameters.Add(param)
                Next

                ' Execute the Stored Procedure.
                KPDataReader = db.ExecuteReader(kpCommand)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In kpCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

                ' Release the resource.
                db = Nothing

            Finally
                ' Release the resource.
                If kpCommand IsNot Nothing Then
                    DirectCast(kpCommand, IDisposable).Dispose()
                End If
            End Try

            list.Clear()

        Catch ex As Exception


            list.Clear()
        End Try
        Return KPDataReader


    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a resultset and takes a collection of parameters) against 
    ' the database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteReader(ByVal cnTemp As Database, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As IDataReader

        Dim KPDataReader As IDataReader = Nothing

        Try
            If (String.IsNullOrEmpty(sCommandText) = True) Then
                Throw New ArgumentException("Command name cannot be null or empty string.")
            End If

            If (IsStoredProc = True) Then
                ' Execute the Stored Procedure.
                KPDataReader = ExecuteReader(cnTemp, sCommandText, sqlParams)
            Else
                Dim kpCommand As DbCommand = cnTemp.GetSqlStringCommand(sCommandText)

                Try
                    kpCommand.CommandTimeout = 10 * 60 '600 secs

                    ' Add the parameters to the command.
                    For Each param As SqlParameter In sqlParams
                        kpCommand.Parameters.Add(param)
                    Next

                    ' Execute the command.
                    KPDataReader = cnTemp.ExecuteReader(kpCommand)

                    ' Make space to receive output parameters.
                    sqlParams.Clear()

                    For Each param As SqlParameter In kpCommand.Parameters
                        ' Add Output Parameters back to the list.
                        sqlParams.Add(param)
                    Next

                Finally
                    ' Release the resource.
                    If kpCommand IsNot Nothing Then
                        DirectCast(kpCommand, IDisposable).Dispose()
                    End If
                End Try
            End If
            list.Clear()

        Catch ex As Exception


            list.Clear()
        End Try
        Return KPDataReader


    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a resultset and takes a collection of parameters) 
    ' against the database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteReader(ByVal sConnString As String, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As IDataReader

        Dim KPDataReader As IDataReader = Nothing

        Try
            If (String.IsNullOrEmpty(sCommandText) = True) Then
                Throw New ArgumentException("Command name cannot be null or empty string.")
            End If

            If (IsStoredProc = True) Then
                ' Execute the Stored Procedure.
                KPDataReader = ExecuteReader(sConnString, sCommandText, sqlParams)
            Else
                ' Create the Database object using the connection string
                Dim db As Database = CreateConnection(sConnString)

                Dim kpCommand As DbCommand = db.GetSqlStringCommand(sCommandText)

                Try
                    kpCommand.CommandTimeout = 10 * 60 '600 secs

                    ' Add the parameters to the command.
                    For Each param As SqlParameter In sqlParams
                        kpCommand.Parameters.Add(param)
                    Next

                    ' Execute the command.
                    KPDataReader = db.ExecuteReader(kpCommand)

                    ' Make space to receive output parameters.
                    sqlParams.Clear()

                    For Each param As SqlParameter In kpCommand.Parameters
                        ' Add Output Parameters back to the list.
                        sqlParams.Add(param)
                    Next

                Finally
                    ' Release the resource.
                    If kpCommand IsNot Nothing Then
                        DirectCast(kpCommand, IDisposable).Dispose()
                    End If
                End Try

                db = Nothing
            End If

            list.Clear()

        Catch ex As Exception

            list.Clear()
        End Try
        Return KPDataReader
    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a 1x1 resultset) against the database.
    ' Used to execute a text command.
    ' ************************************************************************************************************
    Public Shared Function ExecuteScalar(ByVal cnTemp As Database, ByVal commandText As String) As Object
        ' This returns the first column of the first row. The result is Nothing when there are no
        ' rows and DBNull.Value when that cell is NULL. The default timeout of 30 seconds applies.
        Return cnTemp.ExecuteScalar(CommandType.Text, commandText)
    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a 1x1 resultset) against the database.
    ' Used to execute a text command.
    ' ************************************************************************************************************
    Public Shared Function ExecuteScalar(ByVal sConnString As String, ByVal commandText As String) As Object
        ' Create the Database object using the connection string
        Dim db As Database = CreateConnection(sConnString)

        ' Create the DbCommand.
        Dim kpCommand As DbCommand = db.GetSqlStringCommand(commandText)

        ' Set the command time out.
        kpCommand.CommandTimeout = 10 * 60 '600 secs

        ' Execute the command.
        Dim oResult As Object = db.ExecuteScalar(kpCommand)

        ' Release the resource.
        kpCommand = Nothing
        db = Nothing

        Return oResult

    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a 1x1 resultset) against the database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteScalar(ByVal cnTemp As Database, ByVal spName As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As Object
        ' The empty-name check and execution errors are both caught below. Callers see Nothing,
        ' never an exception.
        Dim oResult As Object = Nothing

        Try
            If (String.IsNullOrEmpty(spName) = True) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If

            Dim kpCommand As DbCommand = cnTemp.GetStoredProcCommand(spName)

            Try
                kpCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    kpCommand.Parameters.Add(param)
                Next

                ' Execute the Stored Procedure.
                oResult = cnTemp.ExecuteScalar(kpCommand)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In kpCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

            Finally
                ' Release the resource.
                If kpCommand IsNot Nothing Then
                    DirectCast(kpCommand, IDisposable).Dispose()
                End If
            End Try

            list.Clear()

        Catch ex As Exception

            list.Clear()
        End Try

        Return oResult
    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a 1x1 resultset) against the database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteScalar(ByVal sConnString As String, ByVal spName As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As Object
        Dim oResult As Object = Nothing

        Try
            If (String.IsNullOrEmpty(spName) = True) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If

            ' Create the Database object using the connection string
            Dim db As Database = CreateConnection(sConnString)

            Dim kpCommand As DbCommand = db.GetStoredProcCommand(spName)

            Try
                kpCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    kpCommand.Parameters.Add(param)
                Next

                ' Execute the Stored Procedure.
                oResult = db.ExecuteScalar(kpCommand)
                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In kpCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

            Finally
                ' Release the resource.
                If kpCommand IsNot Nothing Then
                    DirectCast(kpCommand, IDisposable).Dispose()
                End If
            End Try

            ' Release the resource.
            db = Nothing
            list.Clear()

        Catch ex As Exception

            list.Clear()
        End Try

        Return oResult
    End Function

    ''' <summary>
    ''' The value returned comes from the output parameter named strOutput, not from the scalar
    ''' result; the next call's result is overwritten right after. strOutput must match a parameter
    ''' name as it is held in the command's collection, or the indexer throws. This overload has no
    ''' Catch, so every failure reaches the caller.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal sConnString As String, ByVal spName As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter), ByVal strOutput As String) As Object
        Dim oResult As Object = Nothing

        If (String.IsNullOrEmpty(spName) = True) Then
            Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
        End If

        ' Create the Database object using the connection string
        Dim db As Database = CreateConnection(sConnString)

        Dim kpCommand As DbCommand = db.GetStoredProcCommand(spName)

        Try
            kpCommand.CommandTimeout = 10 * 60 '600 secs

            ' Add the parameters to the command.
            For Each param As SqlParameter In sqlParams
                kpCommand.Parameters.Add(param)
            Next

            ' Execute the Stored Procedure.
            oResult = db.ExecuteScalar(kpCommand)

            ' ExecuteScalar has already finished reading at this point, so SqlClient has filled
            ' the output values. This is unlike the ExecuteReader overloads.
            oResult = kpCommand.Parameters(strOutput).Value

            ' Make space to receive output parameters.
            sqlParams.Clear()

            For Each param As SqlParameter In kpCommand.Parameters
                ' Add Output Parameters back to the list.
                sqlParams.Add(param)
            Next

        Finally
            ' Release the resource.
            If kpCommand IsNot Nothing Then
                DirectCast(kpCommand, IDisposable).Dispose()
            End If
        End Try

        ' Release the resource.
        db = Nothing
        list.Clear()

        Return oResult
    End Function
    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a 1x1 resultset) against the database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteScalar(ByVal cnTemp As Database, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As Object

        ' The text path has no Catch, so its errors reach the caller. The stored-procedure path
        ' goes to an overload that catches every error and returns Nothing instead.
        Dim oResult As Object = Nothing

        If (String.IsNullOrEmpty(sCommandText) = True) Then
            Throw New ArgumentException("Command name cannot be null or empty string.")
        End If
        If (IsStoredProc = True) Then
            ' Execute the Stored Procedure.
            oResult = ExecuteScalar(cnTemp, sCommandText, sqlParams)
        Else
            Dim kpCommand As DbCommand = cnTemp.GetSqlStringCommand(sCommandText)

            Try
                kpCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    kpCommand.Parameters.Add(param)
                Next

                ' Execute the command.
                oResult = cnTemp.ExecuteScalar(kpCommand)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In kpCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next
            Finally
                ' Release the resource.
                If kpCommand IsNot Nothing Then
                    DirectCast(kpCommand, IDisposable).Dispose()
                End If
            End Try
        End If
        list.Clear()

        Return oResult

    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a 1x1 resultset) against the database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteScalar(ByVal sConnString As String, ByVal isStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As Object
        ' Validation and execution errors are all caught below, and Nothing is returned.
        Dim oResult As Object = Nothing

        Try
            If (String.IsNullOrEmpty(sCommandText) = True) Then
                Throw New ArgumentException("Command name cannot be null or empty string.")
            End If

            If (isStoredProc = True) Then
                ' Execute the Stored Procedure.
                oResult = ExecuteScalar(sConnString, sCommandText, sqlParams)
            Else

                ' Create the Database object using the connection string
                Dim db As Database = CreateConnection(sConnString)

                Dim kpCommand As DbCommand = db.GetSqlStringCommand(sCommandText)

                Try
                    kpCommand.CommandTimeout = 10 * 60 '600 secs

                    ' Add the parameters to the command.
                    For Each param As SqlParameter In sqlParams
                        kpCommand.Parameters.Add(param)
                    Next

                    ' Execute the command.
                    oResult = db.ExecuteScalar(kpCommand)

                    ' Make space to receive output parameters.
                    sqlParams.Clear()

                    For Each param As SqlParameter In kpCommand.Parameters
                        ' Add Output Parameters back to the list.
                        sqlParams.Add(param)
                    Next

                    db = Nothing
                Finally
                    ' Release the resource.
                    If kpCommand IsNot Nothing Then
                        DirectCast(kpCommand, IDisposable).Dispose()
                    End If
                End Try

            End If

            list.Clear()

        Catch ex As Exception


            list.Clear()

        End Try

        Return oResult

    End Function
    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a resultset) against the database.
    ' Used to execute a text command.
    ' ************************************************************************************************************
    Public Shared Function ExecuteDataSet(ByVal cnTemp As Database, ByVal sCommandText As String) As System.Data.DataSet
        ' The default 30-second timeout applies here, not 600 seconds.
        Return cnTemp.ExecuteDataSet(CommandType.Text, sCommandText)
    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a resultset) against the database.
    ' Used to execute a text command.
    ' ************************************************************************************************************
    Public Shared Function ExecuteDataSet(ByVal sConnString As String, ByVal sCommandText As String) As System.Data.DataSet
        ' Create the Database object using the connection string
        Dim db As Database = CreateConnection(sConnString)

        ' Create a sql command that returns a resultset.
        Dim cmKPCommand As SqlCommand = DirectCast(db.GetSqlStringCommand(sCommandText), SqlCommand)

        ' Set the command time out.
        cmKPCommand.CommandTimeout = 10 * 60 '600 secs

        ' Execute the command.
        Dim ds As DataSet = db.ExecuteDataSet(cmKPCommand)

        ' Release the resource.
        cmKPCommand = Nothing
        db = Nothing

        ' Return the DataSet
        Return ds

    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a resultset and takes a collection of parameters) against 
    ' the database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteDataSet(ByVal cnTemp As Database, ByVal spName As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As System.Data.DataSet

        ' The empty-name check and execution errors are caught below, and Nothing is returned.
        Dim ds As DataSet = Nothing
        Try
            If (String.IsNullOrEmpty(spName) = True) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If
            Dim kpCommand As DbCommand = cnTemp.GetStoredProcCommand(spName)

            Try
                kpCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    kpCommand.Parameters.Add(param)
                Next

                ' Execute the Stored Procedure.
                ds = cnTemp.ExecuteDataSet(kpCommand)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In kpCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

            Finally
                ' Release the resource.
                If kpCommand IsNot Nothing Then
                    DirectCast(kpCommand, IDisposable).Dispose()
                End If
            End Try

            list.Clear()

        Catch ex As Exception

            list.Clear()

        End Try

        Return ds
    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a resultset and takes a collection of parameters) against 
    ' the database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteDataSet(ByVal sConnString As String, ByVal spName As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As System.Data.DataSet
        Dim ds As DataSet = Nothing
        Try
            If (String.IsNullOrEmpty(spName) = True) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If

            ' Create the Database object using the connection string
            Dim db As Database = CreateConnection(sConnString)

            Dim kpCommand As DbCommand = db.GetStoredProcCommand(spName)

            Try
                kpCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    kpCommand.Parameters.Add(param)
                Next

                ' Execute the Stored Procedure.
                ds = db.ExecuteDataSet(kpCommand)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In kpCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

            Finally
                ' Release the resource.
                If kpCommand IsNot Nothing Then
                    DirectCast(kpCommand, IDisposable).Dispose()
                End If
            End Try

            ' Release the resource.
            db = Nothing
            list.Clear()

        Catch ex As Exception


            list.Clear()
        End Try

        Return ds
    End Function


    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a resultset and takes a collection of parameters) against 
    ' the database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteDataSet(ByVal cnTemp As Database, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As System.Data.DataSet

        Dim ds As DataSet = Nothing
        Try

            ' No empty-text check is made here. On the text path, cnTemp must hand out SqlCommand
            ' objects (a SqlDatabase), or the cast fails. Either way the failure is caught and
            ' Nothing is returned.
            If (IsStoredProc = True) Then
                ' Execute the Stored Procedure.
                ds = ExecuteDataSet(cnTemp, sCommandText, sqlParams)

            Else
                ' Get the SQL String as a DbCommand.
                Dim dbCommand As SqlCommand = DirectCast(cnTemp.GetSqlStringCommand(sCommandText), SqlCommand)

                dbCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    dbCommand.Parameters.Add(param)
                Next

                ' Execute the command.
                ds = cnTemp.ExecuteDataSet(dbCommand)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In dbCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

            End If

            list.Clear()

        Catch ex As Exception


            list.Clear()
        End Try

        Return ds
    End Function

    ' ************************************************************************************************************
    ' Execute a SqlCommand (that returns a resultset and takes a collection of parameters) against 
    ' the database.
    ' ************************************************************************************************************
    Public Shared Function ExecuteDataSet(ByVal sConnString As String, ByVal IsStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter)) As System.Data.DataSet
        Dim ds As DataSet = Nothing
        Try
            ' Every occurrence of the exact text ", 106" is rewritten before anything runs, and
            ' this includes stored procedure names and any ", 106" outside a date conversion. The
            ' setting is appended right after the comma, so the space is dropped. For example,
            ' with a setting of 103, "CONVERT(varchar(11), d, 106)" becomes "CONVERT(varchar(11),
            ' d,103)". Text written as ",106" or ",  106" is left unchanged. If sCommandText is
            ' Nothing, the Replace throws, the Catch below handles it, and the method returns
            ' Nothing.
            sCommandText = sCommandText.Replace(", 106", "," & GLOBAL_HashTable(HTKey.MainDateSqlFormat))
            ds = Nothing
            If (IsStoredProc = True) Then
                ' Execute the Stored Procedure.
                ds = ExecuteDataSet(sConnString, sCommandText, sqlParams)
            Else

                ' Create the Database object using the connection string
                Dim db As Database = CreateConnection(sConnString)

                ' Get the SQL String as a DbCommand.
                Dim dbCommand As SqlCommand = DirectCast(db.GetSqlStringCommand(sCommandText), SqlCommand)

                ' Set the command time out.
                dbCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    dbCommand.Parameters.Add(param)
                Next

                ' Execute the command.
                ds = db.ExecuteDataSet(dbCommand)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In dbCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

                ' Release the resource.
                db = Nothing

            End If

            list.Clear()

            ' The result is returned from inside the Try, so only the Catch path reaches the
            ' return below.
            Return ds
        Catch ex As Exception
            If ex.Message.Contains("provider: TCP Provider, error: 0 - An existing connection was forcibly closed by the remote host") Then
            End If
            ' Every failure ends here, whatever its message, and the caller receives Nothing with
            ' no exception.
            ds = Nothing
            Return ds
        End Try

    End Function
    ' ************************************************************************************************************
    ' Execute a SqlCommand that loads results into a dataset.
    ' ************************************************************************************************************
    Public Shared Sub LoadDataSet(ByVal cnTemp As Database, ByVal sCommandText As String, ByVal dataset As DataSet, ByVal tableName As String())

        ' Unlike the stored-procedure overloads, these checks and any execution error propagate to
        ' the caller.
        If (String.IsNullOrEmpty(sCommandText) = True) Then
            Throw New ArgumentException("Sql Command Text cannot be null or empty string.")
        End If

        If (dataset Is Nothing) Then
            Throw New ArgumentNullException("Dataset cannot be null.")
        End If

        ' The names are matched to result sets in order, so the first name receives the first
        ' result set.
        If (tableName Is Nothing) Then
            Throw New ArgumentException("Table names cannot be null.")
        End If

        Dim KPCommand As DbCommand = cnTemp.GetSqlStringCommand(sCommandText)

        Try
            KPCommand.CommandTimeout = 10 * 60 '600 secs

            ' Execute the command.
            cnTemp.LoadDataSet(KPCommand, dataset, tableName)
        Finally
            ' Release the resource.
            If KPCommand IsNot Nothing Then
                DirectCast(KPCommand, IDisposable).Dispose()
            End If
        End Try

    End Sub
    ' ************************************************************************************************************
    ' Execute a SqlCommand that loads results into a dataset.
    ' ************************************************************************************************************
    Public Shared Sub LoadDataSet(ByVal sConnString As String, ByVal sCommandText As String, ByVal dataset As DataSet, ByVal tableName As String())

        If (String.IsNullOrEmpty(sCommandText) = True) Then
            Throw New ArgumentException("Sql Command Text cannot be null or empty string.")
        End If

        If (dataset Is Nothing) Then
            Throw New ArgumentNullException("Dataset cannot be null.")
        End If

        If (tableName Is Nothing) Then
            Throw New ArgumentException("Table names cannot be null.")
        End If

        ' Create the Database object using the connection string
        Dim db As Database = CreateConnection(sConnString)

        Dim KPCommand As DbCommand = db.GetSqlStringCommand(sCommandText)

        Try
            KPCommand.CommandTimeout = 10 * 60 '600 secs

            ' Execute the command.
            db.LoadDataSet(KPCommand, dataset, tableName)
        Finally
            ' Release the resource.
            If KPCommand IsNot Nothing Then
                DirectCast(KPCommand, IDisposable).Dispose()
            End If
        End Try
        db = Nothing
    End Sub
    ' ************************************************************************************************************
    ' Execute a SqlCommand that loads results into a dataset.
    ' ************************************************************************************************************
    Public Shared Sub LoadDataSet(ByVal cnTemp As Database, ByVal spName As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter), ByVal dataset As DataSet, ByVal tableName As String())

        ' The checks sit inside the Try, so a null dataset, null table names or an empty name are
        ' caught below. The method then returns with nothing loaded and no error raised.
        Try
            If (String.IsNullOrEmpty(spName) = True) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If

            If (dataset Is Nothing) Then
                Throw New ArgumentNullException("Dataset cannot be null.")
            End If

            If (tableName Is Nothing) Then
                Throw New ArgumentException("Table names cannot be null.")
            End If

            Dim kpCommand As DbCommand = cnTemp.GetStoredProcCommand(spName)

            Try
                kpCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    kpCommand.Parameters.Add(param)
                Next

                ' Execute the Stored Procedure.
                cnTemp.LoadDataSet(kpCommand, dataset, tableName)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In kpCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next
            Finally
                ' Release the resource.
                If kpCommand IsNot Nothing Then
                    DirectCast(kpCommand, IDisposable).Dispose()
                End If
            End Try

            list.Clear()

        Catch ex As Exception


            list.Clear()
        End Try
    End Sub

    ' ************************************************************************************************************
    ' Execute a SqlCommand that loads results into a dataset.
    ' ************************************************************************************************************
    Public Shared Sub LoadDataSet(ByVal sConnString As String, ByVal spName As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter), ByVal dataset As DataSet, ByVal tableName As String())

        Try
            If (String.IsNullOrEmpty(spName) = True) Then
                Throw New ArgumentException("Stored procedure name cannot be null or empty string.")
            End If

            If (dataset Is Nothing) Then
                Throw New ArgumentNullException("Dataset cannot be null.")
            End If

            If (tableName Is Nothing) Then
                Throw New ArgumentException("Table names cannot be null.")
            End If

            ' Create the Database object using the connection string
            Dim db As Database = CreateConnection(sConnString)

            Dim kpCommand As DbCommand = db.GetStoredProcCommand(spName)

            Try
                kpCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    kpCommand.Parameters.Add(param)
                Next

                ' Execute the Stored Procedure.
                db.LoadDataSet(kpCommand, dataset, tableName)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In kpCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

            Finally
                ' Release the resource.
                If kpCommand IsNot Nothing Then
                    DirectCast(kpCommand, IDisposable).Dispose()
                End If
            End Try

            ' Release the resource.
            db = Nothing
            list.Clear()

        Catch ex As Exception


            list.Clear()
        End Try
    End Sub
    ' ************************************************************************************************************
    ' Execute a SqlCommand that loads results into a dataset.
    ' ************************************************************************************************************
    Public Shared Sub LoadDataSet(ByVal cnTemp As Database, ByVal isStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter), ByVal dataset As DataSet, ByVal tableName As String())

        Dim KPCommand As DbCommand = Nothing
        Try
            If (String.IsNullOrEmpty(sCommandText) = True) Then
                Throw New ArgumentException("Command Text name cannot be null or empty string.")
            End If

            If (dataset Is Nothing) Then
                Throw New ArgumentNullException("Dataset cannot be null.")
            End If

            If (tableName Is Nothing) Then
                Throw New ArgumentException("Table names cannot be null.")
            End If

            ' The stored-procedure path delegates to an overload that swallows its own errors.
            If (isStoredProc = True) Then
                ' Execute the Stored Procedure.
                LoadDataSet(cnTemp, sCommandText, sqlParams, dataset, tableName)
            Else
                KPCommand = cnTemp.GetSqlStringCommand(sCommandText)

                KPCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    KPCommand.Parameters.Add(param)
                Next

                ' Execute the command.
                cnTemp.LoadDataSet(KPCommand, dataset, tableName)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In KPCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

                KPCommand = Nothing
            End If

            list.Clear()

        Catch ex As Exception


            list.Clear()
        End Try
    End Sub

    ' ************************************************************************************************************
    ' Execute a SqlCommand that loads results into a dataset.
    ' ************************************************************************************************************
    Public Shared Sub LoadDataSet(ByVal sConnString As String, ByVal isStoredProc As Boolean, ByVal sCommandText As String, ByVal sqlParams As System.Collections.Generic.IList(Of SqlParameter), ByVal dataset As DataSet, ByVal tableName As String())

        Dim KPCommand As DbCommand = Nothing
        Try
            If (String.IsNullOrEmpty(sCommandText) = True) Then
                Throw New ArgumentException("Command Text name cannot be null or empty string.")
            End If

            If (dataset Is Nothing) Then
                Throw New ArgumentNullException("Dataset cannot be null.")
            End If

            If (tableName Is Nothing) Then
                Throw New ArgumentException("Table names cannot be null.")
            End If

            If (isStoredProc = True) Then
                ' Execute the Stored Procedure.
                LoadDataSet(sConnString, sCommandText, sqlParams, dataset, tableName)
            Else

                ' Create the Database object using the connection string
                Dim db As Database = CreateConnection(sConnString)

                KPCommand = db.GetSqlStringCommand(sCommandText)

                KPCommand.CommandTimeout = 10 * 60 '600 secs

                ' Add the parameters to the command.
                For Each param As SqlParameter In sqlParams
                    KPCommand.Parameters.Add(param)
                Next

                ' Execute the command.
                db.LoadDataSet(KPCommand, dataset, tableName)

                ' Make space to receive output parameters.
                sqlParams.Clear()

                For Each param As SqlParameter In KPCommand.Parameters
                    ' Add Output Parameters back to the list.
                    sqlParams.Add(param)
                Next

                KPCommand = Nothing

                ' Release the resource.
                db = Nothing

            End If

            list.Clear()

        Catch ex As Exception


            list.Clear()
        End Try
    End Sub


    Public Shared Function UpdateDllGAC(ByVal CorePath As String, ByVal LinqPath As String, ByVal UtilityName As String) As Boolean
        Try
            ' The owner change runs before any drop or create. Like every statement below, if it
            ' fails the rest of the sequence is skipped.
            ExecuteNonQuery(MainConnectionString, "EXEC sp_changedbowner 'sa'")
            ' Procedures are dropped before assemblies because SQL Server refuses to drop an
            ' assembly that a procedure or another assembly still references. Each DROP runs only
            ' when its object exists. Any failing statement jumps to the Catch, and the statements
            ' after it never run.
            ExecuteNonQuery(MainConnectionString, "IF OBJECT_ID(N'SaveXMLData') IS NOT NULL DROP Procedure SaveXMLData")
            ExecuteNonQuery(MainConnectionString, "IF OBJECT_ID(N'SaveDataToInbox') IS NOT NULL DROP Procedure SaveDataToInbox")
            ' Closing brackets are doubled so the name stays one bracketed identifier. For
            ' example, "a]b" becomes [a]]b].
            ExecuteNonQuery(MainConnectionString, False, "IF EXISTS (SELECT * FROM sys.assemblies WHERE name = @UtilityName) DROP Assembly [" & Replace(UtilityName, "]", "]]") & "]", New List(Of SqlParameter) From {New SqlParameter("@UtilityName", UtilityName)})
            ExecuteNonQuery(MainConnectionString, "IF EXISTS (SELECT * FROM sys.assemblies WHERE name = N'SYSTEM.XML.Linq') DROP ASSEMBLY [SYSTEM.XML.Linq]")
            ExecuteNonQuery(MainConnectionString, "IF EXISTS (SELECT * FROM sys.assemblies WHERE name = N'SYSTEM.Core') DROP ASSEMBLY [SYSTEM.Core]")
            ' Creates run in the reverse of the drop order. Single quotes are doubled inside the
            ' path literal, so C:\a'b\x.dll is sent as 'C:\a''b\x.dll'. The SQL Server service
            ' opens this path, so the file must be readable from the server machine.
            ExecuteNonQuery(MainConnectionString, "CREATE ASSEMBLY [system.core]FROM '" & Replace(CorePath, "'", "''") & "' WITH Permission_Set = Unsafe")
            ExecuteNonQuery(MainConnectionString, "CREATE ASSEMBLY [system.xml.linq] FROM '" & Replace(LinqPath, "'", "''") & "' WITH Permission_Set = Unsafe")
            ' The path is the client application's own folder, and the server must still be able
            ' to read it. The procedures below bind to this fixed assembly name in EXTERNAL NAME.
            ExecuteNonQuery(MainConnectionString, "Create assembly [Fr6.Xml.Utility.v1.0] from '" & Replace(My.Application.Info.DirectoryPath, "'", "''") & "\Fr6.Xml.Utility.v1.0.dll' WITH Permission_Set = Unsafe")
            ' Parameter names, types and order must match the signature of the CLR method named in
            ' EXTERNAL NAME. A mismatch makes CREATE PROCEDURE fail.
            ExecuteNonQuery(MainConnectionString, "CREATE PROCEDURE [dbo].[SaveXmlData]@sXML [nvarchar](MAX), @sExportTableName [nvarchar](50), @sExportTableColumnName [nvarchar](50), @sEndPointColumnName [nvarchar](50), @bFromFrontEnd [bit], @iMLDataType [int], @iCreateLocationID [int], @iModifyLocationID [int], @iForOrToLocationID [int], @iFromLocationID [int], @strReturnKey [nvarchar](50), @Output1 [sql_variant] OUTPUT WITH EXECUTE AS CALLER AS EXTERNAL NAME [Fr6.Xml.Utility.v1.0].[XMLUtility.clsXmlUtility].[SaveXmlData] ")
            ' @iOutboxID is decimal(18,4), so a value is held to 4 decimal places; for example,
            ' 12.34567 arrives as 12.3457. SaveDataToInbox below passes parameter names matching
            ' this list.
            ExecuteNonQuery(MainConnectionString, "CREATE PROCEDURE [dbo].[SaveDataToInbox] @iCurrentLocationID [int], @strXML [nvarchar](MAX), @iOutboxID decimal(18,4), @iFromLocationID [int] WITH EXECUTE AS CALLER AS EXTERNAL NAME [Fr6.Xml.Utility.v1.0].[XMLUtility.clsXmlUtility].[SaveDataToInbox] ")
            ' True is returned only when all eleven statements have run.
            Return True
        Catch ex As Exception
            ' Objects dropped before the failing statement stay dropped. Only the message of that
            ' statement is logged.
            frmTransfer.CreateLog("Error in UpdateDllGAC -- " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This passes its four values to the procedure created in UpdateDllGAC. The string overload it
    ''' calls sets a 600-second timeout.
    ''' </summary>
    Public Shared Sub SaveDataToInbox(ByVal iCurrentLocationID As Integer, ByVal strData As String, ByVal dblOutboxID As Double, ByVal iFromLocationID As Integer)
        Dim lstSQLParam As New List(Of SqlParameter)
        Try
            clsUtility.AddInputParameter(lstSQLParam, "iCurrentLocationID", iCurrentLocationID)
            clsUtility.AddInputParameter(lstSQLParam, "strXML", strData)
            ' The server converts this Double to decimal(18,4).
            clsUtility.AddInputParameter(lstSQLParam, "iOutboxID", dblOutboxID)
            clsUtility.AddInputParameter(lstSQLParam, "iFromLocationID", iFromLocationID)
            ' The stored-procedure overload throws on error, and the Catch here turns that error
            ' into a message box.
            ExecuteNonQuery(GLOBAL_HashTable(HTKey.ConnectionString).ToString, "SaveDataToInbox", lstSQLParam)
            ' After the call the list holds the command's parameters; clearing it releases them.
            lstSQLParam.Clear()
        Catch ex As Exception
            lstSQLParam.Clear()
            ' MessageBox.Show is modal. The calling thread waits until the box is closed, and the
            ' error is not passed on to the caller.
            MessageBox.Show(ex.Message, "SQL Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Checks one XML batch (an Sql element holding Insert, Update, Delete and sql elements) with
    ''' XMLValidator.ValidateXML and saves it through clsXmlUtility.SaveXmlData in this process, in
    ''' one transaction with iCommandTimeout seconds per command. A refused batch writes nothing.
    ''' Every error, a refused batch included, reaches the caller. The batch is used up either way:
    ''' xElement is Nothing afterwards, so the caller's next batch starts empty.
    ''' bSendToOutBox, bSQLFound, bForAllLocation and bMLOutbox are the outbox options of the
    ''' batch; this program keeps no outbox, so they are taken and not acted on.
    ''' </summary>
    Public Shared Sub InsertUpdateDelete(ByRef xElement As XElement, ByVal bSendToOutBox As Boolean, ByVal iMLDataType As MLExportImportDataType, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal sExportTableName As String, ByVal sExportTableColumnName As String, ByVal bSQLFound As Boolean, ByVal bForAllLocation As Boolean, ByVal bMLOutbox As Boolean, ByVal iCommandTimeout As Integer)
        Dim objXMLValidator As New XMLValidator
        Dim objOutput As Object = Nothing
        Try
            ' ValidateXML throws on the first failed check.
            If objXMLValidator.ValidateXML(xElement, iMLDataType) Then
                clsXmlUtility.SaveXmlData(xElement.ToString(SaveOptions.DisableFormatting), sExportTableName, sExportTableColumnName, "", True, iMLDataType, iCreateLocationID, iModifyLocationID, iForOrToLocationID, iFromLocationID, "", objOutput, iCommandTimeout)
            End If
        Finally
            xElement = Nothing
        End Try
    End Sub

End Class
