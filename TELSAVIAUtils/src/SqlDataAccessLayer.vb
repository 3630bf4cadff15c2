' Wraps one SqlConnection, one SqlCommand and a lazily created SqlDataAdapter, so callers can set
' a stored procedure name or SQL text, add parameters, and run it as a data set, table, reader,
' scalar or non-query. CreateConnection must be called first, because the properties and execute
' methods all work on the command it builds. Each execute runs Prepare, which traces the call,
' checks Text-command parameter values against a pattern and opens the connection; it then traces
' the result and closes the connection unless a transaction is active. When the connection string
' names a failover partner, opening, transaction calls and execution go through WithMirrorRetry,
' and SqlException errors are turned into the library's own exception types.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Threading

''' <Summary>
''' Provides a building wrapper around the System.Data.SqlClient.Command method.
''' Allows you to set the stored procedure call, add parameters, open
''' the database connection, and execute the command.
''' </Summary>
Public NotInheritable Class SqlDataAccessLayer
	Implements ICloneable, IDisposable

#Region " Class Member Declarations "

	Private _dbConnection As SqlConnection
	Private _dbCommand As SqlCommand
	Private _dbAdapter As SqlDataAdapter
	''' <summary>
	''' True only when Open opened the connection itself; Close uses it so that it never closes a
	''' connection this instance did not open.
	''' </summary>
	Private _connectionOpened As Boolean
	''' <summary>
	''' True when CreateConnection got no live transaction, meaning this instance owns the
	''' transaction lifecycle; when False, BeginTransaction, CommitTransaction and
	''' RollbackTransaction do nothing.
	''' </summary>
	Private _startNewTransaction As Boolean
	''' <summary>
	''' Shared by all instances, so its switch level decides for every instance whether verbose
	''' parameter and result tracing runs.
	''' </summary>
	Public Shared ReadOnly TraceSource As New TraceSource("DataAccessLayer")
	''' <summary>
	''' Shared counter that tags all trace lines of one call with the same id; Prepare advances it.
	''' </summary>
	Private Shared _eventId As Integer = 0
	Private _isDisposed As Boolean	'// To detect redundant calls
	Private _regExObj As Regex
	''' <summary>
	''' SQL error numbers that WithMirrorRetry retries as they are, after a delay; any number not in
	''' either list is rethrown at once.
	''' </summary>
	Private Shared ReadOnly RetryErrorNumbers As New List(Of Integer) From {
		1608,
		10008,
		10010,
		10018,
		10025,
		10053,
		10054,
		10058,
		17824,
		17825,
		17832
	}

	''' <summary>
	''' Error numbers that, before the delay and retry, also clear the connection pool and rebind
	''' the command and adapter to the connection.
	''' </summary>
	Private Shared ReadOnly RetryWithModificationErrorNumbers As New List(Of Integer) From {
		11001
	}

#End Region

#Region " Class Properties "

	Public Property Query() As String
		Get
			CheckCommand()
			Return _dbCommand.CommandText
		End Get
		Set(ByVal value As String)
			CheckCommand()
			_dbCommand.CommandText = value
			' Every assignment first resets to a stored procedure with the default 300 second
			' timeout, so a Timeout set earlier is lost.
			_dbCommand.CommandType = CommandType.StoredProcedure
			_dbCommand.CommandTimeout = DefaultCommandTimeout
			' Only text longer than six characters is inspected, so a bare "SELECT" stays a stored
			' procedure name. For example, "select * from T" becomes Text with a 90 second
			' timeout, while "usp_GetT" stays a stored procedure with 300 seconds.
			If (Not value Is Nothing) AndAlso (value.Length > 6) Then
				Select Case value.Substring(0, 6).ToUpper
					Case "SELECT", "INSERT", "UPDATE", "DELETE", "BEGIN "
						_dbCommand.CommandType = CommandType.Text
						_dbCommand.CommandTimeout = 90
				End Select
			End If
			' Parameters belong to the previous query, so set Query before adding parameters or
			' they are dropped.
			Parameters.Clear()
		End Set
	End Property

	Public Property Timeout() As Integer
		Get
			CheckCommand()
			Return _dbCommand.CommandTimeout
		End Get
		Set(ByVal value As Integer)
			' Zero is allowed; on SqlCommand it means no time limit.
			If value < 0 Then
				Throw New ArgumentOutOfRangeException()
			End If

			CheckCommand()
			_dbCommand.CommandTimeout = value
		End Set
	End Property

	Public ReadOnly Property Command() As SqlCommand
		Get
			' No CheckCommand here, so this returns Nothing before CreateConnection instead of
			' throwing.
			Return _dbCommand
		End Get
	End Property

	Public ReadOnly Property Connection() As SqlConnection
		Get
			CheckConnection()
			Return _dbConnection
		End Get
	End Property

	Public Property Transaction() As SqlTransaction
		Get
			CheckCommand()
			Return _dbCommand.Transaction
		End Get
		Set(ByVal value As SqlTransaction)
			CheckCommand()
			_dbCommand.Transaction = value
		End Set
	End Property

	Public ReadOnly Property Parameters() As SqlParameterCollection
		Get
			CheckCommand()
			Return _dbCommand.Parameters
		End Get
	End Property

	Private _DisableSQLInjectionChecks As Boolean
	Public Property DisableSQLInjectionChecks() As Boolean
		Get
			Return _DisableSQLInjectionChecks
		End Get
		Set(ByVal Value As Boolean)
			_DisableSQLInjectionChecks = Value
		End Set
	End Property

#End Region

#Region " Construction and Init Code "

	Public Sub New()
		_dbConnection = Nothing
		_dbCommand = Nothing
		_dbAdapter = Nothing
		_connectionOpened = False
		_startNewTransaction = False
		Me.DisableSQLInjectionChecks = False
		_isDisposed = False
		_regExObj = Nothing
	End Sub

#End Region

#Region " Build the Command Object "

	Public Sub CreateConnection(ByVal connString As String)
		Me.CreateConnection(connString, Nothing)
	End Sub

	Public Sub CreateConnection(ByVal connString As String, ByVal existingTransaction As SqlTransaction)
		If Nothing Is connString Then
			Throw New ArgumentNullException()
		End If
		If connString.Length = 0 Then
			Throw New ArgumentOutOfRangeException()
		End If
		' A transaction that has already been committed or rolled back has no connection, so it is
		' treated as if none were passed and a fresh connection is made.
		If (Not existingTransaction Is Nothing) AndAlso (existingTransaction.Connection Is Nothing) Then
			existingTransaction = Nothing
		End If
		_startNewTransaction = existingTransaction Is Nothing
		' With a live transaction, connString is only checked for being non-empty; the
		' transaction's own connection, which may already be open, is reused.
		If existingTransaction IsNot Nothing Then
			_dbConnection = existingTransaction.Connection
		Else
			_dbConnection = New SqlConnection(connString)
		End If
		' Read from the connection actually in use, so a reused transaction's connection decides
		' whether retries apply.
		_hasFailoverPartner = Not String.IsNullOrEmpty(New SqlConnectionStringBuilder(_dbConnection.ConnectionString).FailoverPartner)
		_dbCommand = New SqlCommand(Nothing, _dbConnection, existingTransaction) With {
			.CommandTimeout = DefaultCommandTimeout,
			.CommandType = CommandType.StoredProcedure
		}
	End Sub

	Public Function AddParameter(ByVal parameterName As String, ByVal value As Object) As SqlParameter
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If
		If String.IsNullOrEmpty(parameterName) Then
			Throw New ArgumentNullException()
		End If

		Dim newParam As New SqlParameter(parameterName, value)

		' The check only runs when the command is already Text, so Query must be set before this
		' call; Prepare checks all values again at execute time anyway.
		If value IsNot Nothing AndAlso TypeOf value Is String AndAlso _dbCommand.CommandType = CommandType.Text Then
			ValidateValueForSqlInjection(CType(value, String))
		End If

		Me.Parameters.Add(newParam)
		Return newParam
	End Function

	Public Function AddParameter(ByVal parameterName As String, ByVal dbType As SqlDbType, ByVal size As Integer, ByVal direction As ParameterDirection) As SqlParameter
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If
		If parameterName Is Nothing Then
			Throw New ArgumentNullException()
		End If
		If parameterName.Length = 0 Then
			Throw New ArgumentOutOfRangeException()
		End If

		Dim newParam As New SqlParameter(parameterName, dbType) With {
			.Direction = direction
		}
		' A size of zero or less leaves Size unset, so SqlClient infers it from the value.
		If size > 0 Then newParam.Size = size

		Me.Parameters.Add(newParam)
		Return newParam
	End Function

	Public Function AddParameter(ByVal parameterName As String, ByVal dbType As SqlDbType, ByVal size As Integer, ByVal direction As ParameterDirection, ByVal value As Object) As SqlParameter
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If
		If String.IsNullOrEmpty(parameterName) Then
			Throw New ArgumentNullException()
		End If

		Dim newParam As SqlParameter = Me.AddParameter(parameterName, dbType, size, direction)

		' A Nothing value marks the parameter nullable and is still assigned below.
		If value Is Nothing Then
			newParam.IsNullable = True
		ElseIf (value IsNot Nothing) AndAlso (TypeOf value Is String) AndAlso (_dbCommand.CommandType = CommandType.Text) Then
			Me.ValidateValueForSqlInjection(value.ToString())
		End If

		newParam.Value = value
		Return newParam
	End Function
#End Region

#Region " Database Connection Related Code "

	Private Const DefaultCommandTimeout As Integer = 300
	Private ReadOnly _maxRetries As Integer = 3
	Private ReadOnly _delayBase As Double = 15
	Private _hasFailoverPartner As Boolean

	Public Sub Open()
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If
		If _dbConnection Is Nothing Then
			Throw New NullReferenceException()
		End If

		' Calling Open on an already open connection is a no-op, so Prepare can call this on every
		' execute, including inside a transaction.
		If _dbConnection.State <> ConnectionState.Open Then
			If _hasFailoverPartner Then
				WithMirrorRetry(AddressOf _dbConnection.Open)
			Else
				_dbConnection.Open()
			End If
			' Set only when this call opened the connection, so Close will not close one it found
			' already open.
			_connectionOpened = True
		End If
	End Sub

	Public Sub Close()
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If
		' While the command holds a transaction the connection must stay open, so executes inside
		' a transaction leave it open until CommitTransaction or RollbackTransaction.
		If _dbCommand.Transaction Is Nothing Then
			If _connectionOpened Then
				Me._dbConnection.Close()
				_connectionOpened = False
			End If
		End If
	End Sub

	Private Sub CheckCommand()
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If
		If _dbCommand Is Nothing Then
			Throw New InvalidOperationException("Command object does not exist. Call 'CreateConnection' first.", New NullReferenceException())
		End If
	End Sub

	Private Sub CheckConnection()
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If
		If _dbConnection Is Nothing Then
			Throw New ApplicationException("Connection object does not exist.  Call 'CreateConnection' first.", New NullReferenceException())
		End If
	End Sub

	Public Sub BeginTransaction()
		CheckConnection()
		CheckCommand()
		If _startNewTransaction Then
			' A transaction whose Connection is Nothing has already finished, so a new one may
			' start; a still-live transaction makes this call a no-op rather than a nested
			' transaction.
			If (_dbCommand.Transaction Is Nothing) OrElse (_dbCommand.Transaction.Connection Is Nothing) Then
					' BeginTransaction needs an open connection, so the connection is opened
					' first.
					Me.Open()
				If _hasFailoverPartner Then
					' The generic retry overload also calls Open before each attempt, so a dropped
					' connection is reopened before the transaction is begun again.
					_dbCommand.Transaction = WithMirrorRetry(AddressOf _dbConnection.BeginTransaction)
				Else
					_dbCommand.Transaction = _dbConnection.BeginTransaction()
				End If

			End If
		End If
	End Sub

	Public Sub BeginTransaction(ByVal iso As IsolationLevel)
		CheckConnection()
		CheckCommand()
		If _startNewTransaction Then
			If (_dbCommand.Transaction Is Nothing) OrElse (_dbCommand.Transaction.Connection Is Nothing) Then
					Me.Open()
				If _hasFailoverPartner Then
					_dbCommand.Transaction = WithMirrorRetry(AddressOf _dbConnection.BeginTransaction, iso)
				Else
					_dbCommand.Transaction = _dbConnection.BeginTransaction(iso)
				End If
			End If
		End If
	End Sub

	Public Sub CommitTransaction()
		' With a transaction passed in from outside, committing is left to the caller that owns
		' it.
		If _startNewTransaction Then
			CheckCommand()
			' Unlike RollbackTransaction, committing with no transaction is an error.
			If _dbCommand.Transaction Is Nothing Then
				Throw New InvalidOperationException("Transaction is not in a valid state for this operation.")
			End If
			If _hasFailoverPartner Then
				WithMirrorRetry(AddressOf _dbCommand.Transaction.Commit)
			Else
				_dbCommand.Transaction.Commit()
			End If
			Me.Close()
		End If
	End Sub

	Public Sub RollbackTransaction()
		If _startNewTransaction Then
			CheckCommand()
			' Rollback tolerates no transaction or one already finished, so it can run from
			' Dispose or from error handling after a failed commit.
			If (_dbCommand.Transaction IsNot Nothing) AndAlso
				(_dbCommand.Transaction.Connection IsNot Nothing) Then
				If _hasFailoverPartner Then
					WithMirrorRetry(AddressOf _dbCommand.Transaction.Rollback)
				Else
					_dbCommand.Transaction.Rollback()
				End If
			End If
			Me.Close()
		End If
	End Sub

	Public Sub Cancel()
		CheckCommand()
		_dbCommand.Cancel()
	End Sub

#End Region

#Region " Execute Database Methods "

	Public Function ExecuteDataSet() As DataSet
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If

		Dim ds As New DataSet() With {
			.Locale = CultureInfo.InvariantCulture
		}
		' A new DataSet gets the invariant culture, so sorting and filtering do not depend on the
		' server's locale.
		Me.ExecuteDataSet(ds)
		Return ds
	End Function

	Public Function ExecuteDataSet(ByVal existingDataSet As DataSet) As DataSet
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If
		If existingDataSet Is Nothing Then
			Throw New ArgumentNullException()
		End If

		Try
			Prepare("ExecuteDataSet")
			' The adapter is created once and bound to this command, so later calls reuse it with
			' whatever Query and parameters are current.
			If _dbAdapter Is Nothing Then
				_dbAdapter = New SqlDataAdapter(_dbCommand)
			End If
			If _hasFailoverPartner Then
				WithMirrorRetry(AddressOf _dbAdapter.Fill, existingDataSet)
			Else
				_dbAdapter.Fill(existingDataSet)
			End If
			TraceResult($"# Tables in DataSet = {existingDataSet.Tables.Count}")
		Catch ex As SqlException
			Throw TranslateException(ex)
		Finally
			Close()
		End Try
		Return existingDataSet
	End Function

	Public Function ExecuteDataTable() As DataTable
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If

		Try
			Prepare("ExecuteDataTable")
			If _dbAdapter Is Nothing Then
				_dbAdapter = New SqlDataAdapter(_dbCommand)
			End If
			Dim dtbl As New DataTable With {
				.Locale = CultureInfo.InvariantCulture
			}
			If _hasFailoverPartner Then
				WithMirrorRetry(AddressOf _dbAdapter.Fill, dtbl)
			Else
				_dbAdapter.Fill(dtbl)
			End If
			TraceResult($"# Rows in DataTable = {dtbl.Rows.Count}")
			Return dtbl
		Catch ex As SqlException
			Throw TranslateException(ex)
		Finally
			Close()
		End Try
	End Function

	Public Function ExecuteNonQuery() As Integer
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If

		Dim result As Integer
		Try
			Prepare("ExecuteNonQuery")
			If _hasFailoverPartner Then
				result = WithMirrorRetry(AddressOf _dbCommand.ExecuteNonQuery)
			Else
				result = _dbCommand.ExecuteNonQuery()
			End If
			TraceResult($"RowsAffected = {result}")
		Catch ex As SqlException
			Throw TranslateException(ex)
		Finally
			Close()
		End Try
		Return result
	End Function

	Public Function ExecuteReader() As SqlDataReader
		Return Me.ExecuteReader(CommandBehavior.Default)
	End Function

	Public Function ExecuteReader(ByVal behavior As CommandBehavior) As SqlDataReader
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If
		' IsDefined accepts only single named values, so combined flags such as CloseConnection Or
		' SingleRow are rejected here.
		If Not [Enum].IsDefined(GetType(CommandBehavior), behavior) Then
			Throw New ArgumentOutOfRangeException()
		End If

		Dim reader As SqlDataReader
		Try
			' After a successful call the connection stays open for the reader; unless
			' CloseConnection was asked for, the caller must close it through Close or Dispose.
			Prepare("ExecuteReader")
			If _hasFailoverPartner Then
				reader = WithMirrorRetry(AddressOf _dbCommand.ExecuteReader, behavior)
			Else
				reader = _dbCommand.ExecuteReader(behavior)
			End If
			TraceResult($"RecordsAffected = {reader.RecordsAffected}")
		Catch ex As SqlException
			Throw TranslateException(ex)
		Finally
			' A reader that was returned closes the connection itself when it is closed.
			If behavior = CommandBehavior.CloseConnection AndAlso reader Is Nothing Then
				Close()
			End If
		End Try
		Return reader
	End Function

	Public Function ExecuteScalar() As Object
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If

		Dim scalar As Object
		Try
			Prepare("ExecuteScalar")
			If _hasFailoverPartner Then
				scalar = WithMirrorRetry(AddressOf _dbCommand.ExecuteScalar)
			Else
				scalar = _dbCommand.ExecuteScalar()
			End If
			' Passing Nothing traces only the duration and output parameters, since the scalar
			' value is not logged.
			TraceResult(Nothing)
		Catch ex As SqlException
			Throw TranslateException(ex)
		Finally
			Close()
		End Try
		Return scalar
	End Function

	Public Function ExecuteScalarBool() As Boolean
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If
		' A Nothing result converts to False; a DBNull result makes Convert throw
		' InvalidCastException.
		Return Convert.ToBoolean(ExecuteScalar(), CultureInfo.InvariantCulture)
	End Function

	Public Function ExecuteScalarInt() As Integer
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If
		' A Nothing result converts to 0, so a query that returns no rows cannot be told from a
		' real zero.
		Return Convert.ToInt32(ExecuteScalar(), CultureInfo.InvariantCulture)
	End Function

	Public Function ExecuteScalarDecimal() As Decimal
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If
		Return Convert.ToDecimal(ExecuteScalar(), CultureInfo.InvariantCulture)
	End Function

#End Region

#Region " Disposal Code "

	''' <summary>
	''' Implement IDisposable.
	''' Do not make this method virtual.
	''' A derived class should not be able to override this method.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' Dispose(ByVal disposing As Boolean) executes in two distinct scenarios.
	''' If disposing equals true, the method has been called directly
	''' or indirectly by a user's code. Managed and unmanaged resources
	''' can be disposed.
	''' 
	''' If disposing equals false, the method has been called by the
	''' runtime from inside the finalizer and you should not reference
	''' other objects. Only unmanaged resources can be disposed.
	''' </summary>
	''' <param name="disposing"></param>
	Private Sub Dispose(disposing As Boolean)
		' Check to see if Dispose has already been called.
		If Not _isDisposed Then
			' If disposing equals true, dispose all managed
			' and unmanaged resources.
			If disposing Then
				' Dispose managed resources.
				If _dbCommand IsNot Nothing Then
					' Any transaction this instance began and did not commit is rolled back. This
					' must run before _isDisposed is set at the end, because RollbackTransaction
					' calls CheckCommand, which throws once the instance is marked disposed.
					If _startNewTransaction Then
						Me.RollbackTransaction()
					End If
					_dbCommand.Dispose()
				End If

				If (_connectionOpened) _
						 AndAlso (Not _startNewTransaction) _
						 AndAlso (_dbConnection IsNot Nothing) Then
					If _dbConnection.State <> ConnectionState.Closed Then
						_dbConnection.Close()
					End If
					_dbConnection.Dispose()
				End If

				If _dbAdapter IsNot Nothing Then
					_dbAdapter.Dispose()
					_dbAdapter = Nothing
				End If
			End If
		End If
		_isDisposed = True
	End Sub

	''' <summary>
	''' MemberwiseClone is shallow, so the clone shares the same connection, command and adapter,
	''' and disposing either one affects both.
	''' </summary>
	Protected Function Clone() As Object Implements ICloneable.Clone
		If _isDisposed Then
			Throw New ObjectDisposedException(Nothing)
		End If

		Return Me.MemberwiseClone()
	End Function

#End Region

#Region " Helper Methods "

	''' <summary>
	''' This method ensures that the value does not contain characters and combination of characters
	''' which can be used in a Sql Injection attack.
	''' </summary>
	Private Sub ValidateValueForSqlInjection(ByVal value As String)
		If Not String.IsNullOrEmpty(value) Then
			If Not DisableSQLInjectionChecks Then
				' The pattern is built once per instance on first use and cached, so instances
				' that never check values never build it.
				If _regExObj Is Nothing Then
					_regExObj = New Regex(";*'*(--)*(\057\052)*(\052\057)*(xp_)*", (RegexOptions.Compiled Or RegexOptions.IgnoreCase))
				End If
				' Every part of the pattern is optional, so it also finds empty matches at each
				' position; only a non-blank match counts. For example, "abc" yields only empty
				' matches and passes, while "O'Brien" matches the quote and throws.
				If _regExObj.IsMatch(value) Then
					Dim mc As MatchCollection = _regExObj.Matches(value)
					For Each m As Match In mc
						If m.Value.Trim <> String.Empty Then
							Throw New ArgumentException("Parameter value contains invalid characters.", value)
						End If
					Next
				End If
			End If
		End If
	End Sub

	Private Function TranslateException(ByVal ex As SqlException) As Exception
		If ex Is Nothing Then
			Throw New ArgumentNullException("ex")
		End If

		' The current Query is logged with the full exception under the call's event id, so the
		' failure can be tied to the Prepare trace lines.
		TraceSource.TraceEvent(TraceEventType.Error, _eventId, "{0} threw an exception: {1}", Query, ex.ToString)
		TraceSource.TraceEvent(TraceEventType.Error, _eventId, New String("-"c, 20))

		Dim result As Exception = Nothing
		' An error numbered 50000 or higher is a user-defined error raised by the SQL code, so its
		' own message is kept; if there are several such errors, the last one wins.
		For Each e As SqlError In ex.Errors
			If e.Number >= 50000 Then
				result = New DataAccessLayerException(e.Message, ex)
			End If
		Next

		If result Is Nothing Then
			' Without a user-defined error, the top-level number picks a specific exception type
			' from those listed, and any other number falls back to the general
			' DataAccessLayerException.
			Select Case ex.Number
				Case 17, 4060, 18456
					result = New DataAccessLayerLoginException(ex.Message, ex)
				Case 547
					result = New DataAccessLayerForeignKeyException(ex.Message, ex)
				Case 1205
					result = New DataAccessLayerDeadLockException(ex.Message, ex)
				Case 2627, 2601
					result = New DataAccessLayerUniqueConstraintException(ex.Message, ex)
				Case Else
					result = New DataAccessLayerException(ex.Message, ex)
			End Select
		End If
		If result Is Nothing Then
			result = New Exception("Unknown data access layer exception.", ex)
		End If
		Return result
	End Function

	Private _callDurationBegin As DateTime

	Private Sub Prepare(ByVal executeType As String)
		_eventId += 1
		' The id wraps from 65536 back to 0, so it always stays within the range of an unsigned
		' 16-bit number.
		If _eventId > UInt16.MaxValue Then _eventId = 0

		TraceSource.TraceEvent(TraceEventType.Information, _eventId, "{0}: {1}", executeType, Query)
		TraceParameters(input:=True)

		' Stored procedure parameters are not checked; Text values are converted with
		' Convert.ToString, so Nothing and DBNull become empty strings and are skipped by the
		' check.
		If _dbCommand.CommandType <> CommandType.StoredProcedure Then
			' Reject parameters that contain suspicious values...
			For Each p As SqlParameter In _dbCommand.Parameters
				Me.ValidateValueForSqlInjection(Convert.ToString(p.Value))
			Next
		End If

		' Timing starts before Open, so the traced duration includes opening the connection and
		' any failover retries.
		_callDurationBegin = DateTime.UtcNow()
		Me.Open()
	End Sub

	Private Sub TraceParameters(ByVal input As Boolean)
		If TraceSource.Switch.ShouldTrace(TraceEventType.Verbose) _
				AndAlso (Parameters.Count > 0) Then
			For Each p As SqlParameter In Parameters
				' InputOutput counts as both input and output, so it is traced before and after
				' execution; ReturnValue and Output are traced only after.
				Dim isInput As Boolean = (p.Direction <> ParameterDirection.ReturnValue) _
																		 AndAlso (p.Direction <> ParameterDirection.Output)
				Dim isOutput As Boolean = p.Direction <> ParameterDirection.Input
				If (input AndAlso isInput) OrElse (Not input AndAlso isOutput) Then
					TraceSource.TraceEvent(TraceEventType.Verbose, _eventId, "SqlParameter: Name = {0}, Value = '{1}', Type = {2}, Size = {3}",
					                       p.ParameterName, p.Value, p.DbType, p.Size)
				End If
			Next
		End If
	End Sub

	Private Sub TraceResult(ByVal result As String)
		If Not String.IsNullOrEmpty(result) Then
			TraceSource.TraceEvent(TraceEventType.Verbose, _eventId, "Result: {0}", result)
		End If
		' Measured from the start time Prepare stored, so the traced duration is only meaningful
		' after a Prepare on the same instance.
		Dim duration As TimeSpan = DateTime.UtcNow.Subtract(_callDurationBegin)
		TraceSource.TraceEvent(TraceEventType.Information, _eventId, "Duration: {0}ms", duration.TotalMilliseconds)
		TraceSource.TraceEvent(TraceEventType.Information, _eventId, New String("-"c, 20))
		' Output and return values are only filled in after execution, so they are traced here
		' rather than in Prepare.
		Me.TraceParameters(input:=False)
	End Sub

	''' <summary>
	''' Performs clean-up before performing a retry that involves modification to the connection string.
	''' </summary>
	Private Sub CleanUpConnectionAndPerformFailoverRetry()
		ModifyConnectionStringForFailoverRetry()

		If _dbCommand IsNot Nothing Then
			' Whatever connection _dbConnection now holds is pushed back onto the command and the
			' adapter's select command, so the next attempt uses it.
			_dbCommand.Connection = _dbConnection
		End If
		If _dbAdapter IsNot Nothing AndAlso _dbAdapter.SelectCommand IsNot Nothing Then
			_dbAdapter.SelectCommand.Connection = _dbConnection
		End If
	End Sub

	''' <summary>
	''' Prepares the current connection string to be modified for failover retry.
	''' </summary>
	Private Sub ModifyConnectionStringForFailoverRetry()
		' Clear the pool
		If _dbConnection IsNot Nothing Then
			' Clearing the pool discards pooled physical connections, so the next Open has to make
			' a fresh one instead of reusing a broken one.
			SqlConnection.ClearPool(_dbConnection)
		End If
		Dim newConnectionString As String = String.Empty
		If Not String.IsNullOrEmpty(newConnectionString) AndAlso _dbConnection IsNot Nothing Then
			_dbConnection.ConnectionString = newConnectionString
			SqlConnection.ClearPool(_dbConnection)
		End If
	End Sub

	Private Sub ConnectionStateChangeHandler(sender As Object, e As StateChangeEventArgs)
		' Retry in the case that the database is being failed over.
		If Not String.IsNullOrEmpty(New SqlConnectionStringBuilder(_dbConnection.ConnectionString).ApplicationName) _
				AndAlso (_dbConnection.State = ConnectionState.Broken OrElse _dbConnection.State = ConnectionState.Closed) Then
			CleanUpConnectionAndPerformFailoverRetry()
		End If
	End Sub

	Private Sub WithMirrorRetry(ByVal body As RetryBody)
		Dim tries As Integer = 0
		Dim delay As Double

		Do
			Try
				' Unlike the generic overloads this one does not call Open first, because it wraps
				' Open itself and Commit or Rollback, where reopening makes no sense.
				body()
				Exit Do
			Catch ex As SqlException
				' Tries starts at 0 and a throw happens once it reaches 3, so the body runs at
				' most four times.
				If tries >= Me._maxRetries Then
					Throw
				End If

				If RetryWithModificationErrorNumbers.Contains(ex.Number) Then
					ModifyConnectionStringForFailoverRetry()
				ElseIf Not RetryErrorNumbers.Contains(ex.Number) Then
					Throw
				End If
			End Try

			' The delay is 15 raised to the try count in milliseconds: 1, 15 and 225 ms before the
			' second, third and fourth attempt, about 241 ms in all.
			delay = Math.Pow(_delayBase, tries)
			Thread.Sleep(Convert.ToInt32(delay))
			tries += 1
		Loop While True
	End Sub

	Private Function WithMirrorRetry(Of TReturn)(ByVal body As RetryBody(Of TReturn)) As TReturn
		Dim result As TReturn
		Dim tries As Integer = 0
		Dim delay As Double

		Do
			Try
				' Open before every attempt reopens a connection that the previous failure closed;
				' when it is already open, Open does nothing.
				Open()
				result = body()
				Exit Do
			Catch ex As SqlException
				If tries >= Me._maxRetries Then
					Throw
				End If

				If RetryWithModificationErrorNumbers.Contains(ex.Number) Then
					' This overload also rebinds the command and adapter after clearing the pool,
					' while the non-generic overload only clears the pool.
					CleanUpConnectionAndPerformFailoverRetry()
				ElseIf Not RetryErrorNumbers.Contains(ex.Number) Then
					Throw
				End If
			End Try

			delay = Math.Pow(_delayBase, tries)
			Thread.Sleep(Convert.ToInt32(delay))
			tries += 1
		Loop While True

		Return result
	End Function

	Private Function WithMirrorRetry(Of T, TReturn)(ByVal body As RetryBody(Of T, TReturn), ByVal arg As T) As TReturn
		Dim result As TReturn
		Dim tries As Integer = 0
		Dim delay As Double

		Do
			Try
				Open()
				' The argument is captured once, so every retry passes the same DataSet,
				' DataTable, behavior or isolation level; a Fill retried after part of the data
				' has loaded refills the same object.
				result = body(arg)
				Exit Do
			Catch ex As SqlException
				If tries >= Me._maxRetries Then
					Throw
				End If

				If RetryWithModificationErrorNumbers.Contains(ex.Number) Then
					CleanUpConnectionAndPerformFailoverRetry()
				ElseIf Not RetryErrorNumbers.Contains(ex.Number) Then
					Throw
				End If
			End Try

			delay = Math.Pow(_delayBase, tries)
			Thread.Sleep(Convert.ToInt32(delay))
			tries += 1
		Loop While True

		Return result
	End Function

' ReSharper disable once UnusedMember.Global
	Public Shared Function ModifyConnectionStringForFailoverRetry(connectionStringToModify As String, retryCount As Integer) As String
		If String.IsNullOrEmpty(connectionStringToModify) Then Throw New ArgumentNullException("connectionStringToModify")
		Dim connectionStringBuilder As New SqlConnectionStringBuilder(connectionStringToModify)
		' Any earlier suffix is cut off first, so repeated calls replace the count instead of
		' stacking. For example, "App-Failover #1" with retryCount 2 gives "App-Failover #2", and
		' "App" also gives "App-Failover #2".
		If connectionStringBuilder.ApplicationName.Contains("-Failover #") Then
			connectionStringBuilder.ApplicationName = connectionStringBuilder.ApplicationName.Substring(0, connectionStringBuilder.ApplicationName.IndexOf("-Failover #"))
		End If
		connectionStringBuilder.ApplicationName &= "-Failover #" & retryCount
		Return connectionStringBuilder.ToString()
	End Function

	''' <summary>
	''' The three delegates share a name and differ by generic arity, so each WithMirrorRetry
	''' overload picks the shape that matches the method passed to it: no result, a result, or one
	''' argument and a result.
	''' </summary>
	Private Delegate Sub RetryBody()
	Private Delegate Function RetryBody(Of Out TResult)() As TResult
	Private Delegate Function RetryBody(Of In T, Out TResult)(ByVal arg As T) As TResult
#End Region

End Class
