' Wraps one ADO.NET command so the data classes can build SQL without knowing which database
' provider is in use. The constructor picks OleDbCommand or SqlCommand from Globals.DataProvider.
' Callers then set CommandTimeout or CommandType, add parameters through the typed AddParameter
' overloads, and hand Instance to CoreDataProvider for execution. Every property and overload
' casts the stored command back by reading Globals.DataProvider again, so that setting must not
' change while an instance is alive or the cast fails. Instances are used in Using blocks, where
' disposal releases the underlying command and clears Instance.
Imports System.Data.Common

Namespace Data

Public Class KiteCommandProvider
	Implements System.IDisposable

	''' <summary>
	''' Set by the first Dispose call, so later calls skip releasing the command again.
	''' </summary>
	Private disposedValue As Boolean

	'Use Property for compatibity with database libaray

	Private _instance As DbCommand
	''' <summary>
	''' Exposes the provider-specific command as a DbCommand for CoreDataProvider. Assigning a
	''' different command replaces the one this wrapper will later dispose.
	''' </summary>
	Public Property Instance() As DbCommand
		Get
			Return _instance
		End Get
		Set(ByVal Value As DbCommand)
			_instance = Value
		End Set
	End Property

	''' <summary>
	''' cmdText is plain SQL, or a procedure name once CommandType is set to StoredProcedure.
	''' </summary>
	Public Sub New(ByVal cmdText As String)
		If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
			_instance = New System.Data.OleDb.OleDbCommand(cmdText)
		Else
			_instance = New System.Data.SqlClient.SqlCommand(cmdText)
		End If
	End Sub

	''' <summary>
	''' The number of seconds the provider waits for the command to finish. The value is read from
	''' and written to the underlying command directly.
	''' </summary>
	Public Property CommandTimeout() As Integer
		Get
			If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
				Return CType(_instance, System.Data.OleDb.OleDbCommand).CommandTimeout
			Else
				Return CType(_instance, System.Data.SqlClient.SqlCommand).CommandTimeout
			End If
		End Get
		Set(ByVal Value As Integer)
			If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
				CType(_instance, System.Data.OleDb.OleDbCommand).CommandTimeout = Value
			Else
				CType(_instance, System.Data.SqlClient.SqlCommand).CommandTimeout = Value
			End If
		End Set
	End Property

	''' <summary>
	''' Defaults to Text on both providers. GetInternationalLocation sets StoredProcedure so that
	''' cmdText is run as a procedure name.
	''' </summary>
	Public Property CommandType() As System.Data.CommandType
		Get
			If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
				Return CType(_instance, System.Data.OleDb.OleDbCommand).CommandType
			Else
				Return CType(_instance, System.Data.SqlClient.SqlCommand).CommandType
			End If
		End Get
		Set(ByVal Value As System.Data.CommandType)
			If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
				CType(_instance, System.Data.OleDb.OleDbCommand).CommandType = Value
			Else
				CType(_instance, System.Data.SqlClient.SqlCommand).CommandType = Value
			End If
		End Set
	End Property

	''' <summary>
	''' Each typed overload pairs a .NET type with the matching column type of the active provider,
	''' so the parameter type is fixed rather than inferred. For example, Guid maps to
	''' OleDbType.Guid on OleDb and to SqlDbType.UniqueIdentifier on SQL Server.
	''' </summary>
	Public Sub AddParameter(ByVal paramName As String, ByVal paramValue As System.Guid)
		If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
			CType(_instance, System.Data.OleDb.OleDbCommand).Parameters.Add(paramName, System.Data.OleDb.OleDbType.Guid).Value = paramValue
		Else
			CType(_instance, System.Data.SqlClient.SqlCommand).Parameters.Add(paramName, System.Data.SqlDbType.UniqueIdentifier).Value = paramValue
		End If
	End Sub

	''' <summary>
	''' Strings are sent as VarChar on both providers.
	''' </summary>
	Public Sub AddParameter(ByVal paramName As String, ByVal paramValue As String)
		If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
			CType(_instance, System.Data.OleDb.OleDbCommand).Parameters.Add(paramName, System.Data.OleDb.OleDbType.VarChar).Value = paramValue
		Else
			CType(_instance, System.Data.SqlClient.SqlCommand).Parameters.Add(paramName, System.Data.SqlDbType.VarChar).Value = paramValue
		End If
	End Sub

	Public Sub AddParameter(ByVal paramName As String, ByVal paramValue As Integer)
		If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
			CType(_instance, System.Data.OleDb.OleDbCommand).Parameters.Add(paramName, System.Data.OleDb.OleDbType.Integer).Value = paramValue
		Else
			CType(_instance, System.Data.SqlClient.SqlCommand).Parameters.Add(paramName, System.Data.SqlDbType.Int).Value = paramValue
		End If
	End Sub

	Public Sub AddParameter(ByVal paramName As String, ByVal paramValue As Boolean)
		If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
			CType(_instance, System.Data.OleDb.OleDbCommand).Parameters.Add(paramName, System.Data.OleDb.OleDbType.Boolean).Value = paramValue
		Else
			CType(_instance, System.Data.SqlClient.SqlCommand).Parameters.Add(paramName, System.Data.SqlDbType.Bit).Value = paramValue
		End If
	End Sub

	''' <summary>
	''' Double maps to Float on SQL Server, its 8-byte floating-point type.
	''' </summary>
	Public Sub AddParameter(ByVal paramName As String, ByVal paramValue As Double)
		If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
			CType(_instance, System.Data.OleDb.OleDbCommand).Parameters.Add(paramName, System.Data.OleDb.OleDbType.Double).Value = paramValue
		Else
			CType(_instance, System.Data.SqlClient.SqlCommand).Parameters.Add(paramName, System.Data.SqlDbType.Float).Value = paramValue
		End If
	End Sub

	Public Sub AddParameter(ByVal paramName As String, ByVal paramValue As DateTime)
		If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
			CType(_instance, System.Data.OleDb.OleDbCommand).Parameters.Add(paramName, System.Data.OleDb.OleDbType.Date).Value = paramValue
		Else
			CType(_instance, System.Data.SqlClient.SqlCommand).Parameters.Add(paramName, System.Data.SqlDbType.DateTime).Value = paramValue
		End If
	End Sub

	''' <summary>
	''' Fallback for any other value, including DBNull.Value. AddWithValue infers the database type
	''' from the runtime value. Locations relies on this to pass a null country, because the IIf
	''' result it passes is typed as Object.
	''' </summary>
	Public Sub AddParameter(ByVal paramName As String, ByVal paramValue As Object)
		If Globals.DataProvider = IApplicationType.DataProvider.OleDb Then
			CType(_instance, System.Data.OleDb.OleDbCommand).Parameters.AddWithValue(paramName, paramValue)
		Else
			CType(_instance, System.Data.SqlClient.SqlCommand).Parameters.AddWithValue(paramName, paramValue)
		End If
	End Sub

	''' <summary>
	''' Drops the reference without disposing the command. Dispose calls this after releasing the
	''' command, which leaves Instance as Nothing.
	''' </summary>
	Public Sub Close()
		_instance = Nothing
	End Sub

	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' Only the first call with disposing set releases the command. The flag is set afterwards
		' in either case.
		If Not Me.disposedValue Then
			If disposing Then
				If _instance IsNot Nothing Then _instance.Dispose()
				Me.Close()
			End If
		End If
		Me.disposedValue = True
	End Sub

#Region " IDisposable Support "

	''' <summary>
	''' The IDisposable entry point that each Using block calls when it ends.
	''' </summary>
	Public Sub Dispose() Implements System.IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

#End Region

End Class

End Namespace
