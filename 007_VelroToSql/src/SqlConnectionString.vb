Imports System.Security.Principal
Imports System.Globalization

''' <summary>
''' Reads single settings out of a connection string by splitting on ';' and '='. Each property
''' throws SqlConnectionStringException when none of its accepted key names is present, except
''' TrustedConnection, which falls back to False.
''' </summary>
Public Class SqlConnectionString
    Private _ConnectionString As String

    Public Sub New(ByVal connectionString As String)
        Me._ConnectionString = connectionString
    End Sub

    Public ReadOnly Property ConnectionString() As String
        Get
            Return Me._ConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Return the name of the server in the connection string
    ''' </summary>
    Public ReadOnly Property Server() As String
        Get
            ' "Data Source" is tried before "Server", so if both appear the Data Source value
            ' is used.
            Dim s As String = GetParameter("Data Source")
            If s Is Nothing Then s = GetParameter("Server")
            If s Is Nothing Then Throw New SqlConnectionStringException(String.Format(CultureInfo.CurrentCulture, "Connection string parameter {0} not specified", "Data Source OR Server"))
            Return s
        End Get
    End Property

    ''' <summary>
    ''' Return the name initial catalog in the connection string
    ''' </summary>
    Public ReadOnly Property Database() As String
        Get
            Dim s As String = GetParameter("Initial Catalog")
            If s Is Nothing Then s = GetParameter("Database")
            If s Is Nothing Then Throw New SqlConnectionStringException(String.Format(CultureInfo.CurrentCulture, "Connection string parameter {0} not specified", "Initial Catalog OR Database"))
            Return s
        End Get
    End Property

    ''' <summary>
    ''' If the connection string has a user id specified, return the user id specified here.
    ''' If, however, trusted connection is specified, return the currently logged on user id.
    ''' </summary>
    Public ReadOnly Property Username() As String
        Get
            ' With integrated security the user comes from the Windows identity running this
            ' code, and any User Id in the string is ignored.
            If TrustedConnection Then
                Return WindowsIdentity.GetCurrent.Name
            Else
                Dim s As String = GetParameter("User id")
                If s Is Nothing Then s = GetParameter("Userid")
                If s Is Nothing Then s = GetParameter("Uid")
                If s Is Nothing Then Throw New SqlConnectionStringException(String.Format(CultureInfo.CurrentCulture, "Connection string parameter {0} not specified", "User Id OR Userid OR Uid"))
                Return s
            End If
        End Get
    End Property

    ''' <summary>
    ''' Return the password specified in the connection string. Throws if no password specified.
    ''' </summary>
    Public ReadOnly Property Password() As String
        Get
            Dim s As String = GetParameter("Pwd")
            If s Is Nothing Then s = GetParameter("Password")
            If s Is Nothing Then Throw New SqlConnectionStringException(String.Format(CultureInfo.CurrentCulture, "Connection string parameter {0} not specified", "Pwd OR Password"))
            Return s
        End Get
    End Property

    Public ReadOnly Property TrustedConnection() As Boolean
        Get
            ' Trusted_Connection takes precedence; Integrated Security is only read when
            ' Trusted_Connection is absent.
            Dim s As String = GetParameter("Trusted_Connection")
            If s Is Nothing Then s = GetParameter("Integrated Security")
            If s Is Nothing Then Return False
            Dim ss As String = s.Trim.ToLower(CultureInfo.InvariantCulture)
            ' Compared case-insensitively, so "SSPI" or "True" count; any other value,
            ' including "false" or "no", gives False.
            If ss = "sspi" OrElse ss = "yes" OrElse ss = "true" Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Private function to get a particular option from the supplied connection 
    ''' string based on its name. Will return null if the option is not found
    ''' </summary>
    Private Function GetParameter(ByVal parameterName As String) As String

        ' The string is split again on every call, so each property read scans the whole
        ' connection string.
        Dim parameters() As String = Me._ConnectionString.Split(";"c)
        Dim parameter As String
        Dim items() As String
        parameterName = parameterName.ToLower(CultureInfo.InvariantCulture)

        For Each parameter In parameters
            items = parameter.Split(New Char() {"="c}, 2)
            ' Names match ignoring case and surrounding spaces, the first matching entry wins,
            ' and its value comes back untrimmed, e.g. "Server = db1" yields " db1".
            If items(0).Trim.ToLower(CultureInfo.InvariantCulture) = parameterName Then Return items(1)
        Next
        Return Nothing
    End Function

End Class

''' <summary>
''' Serializable, with the streaming constructor, so the exception can be carried across
''' serialization boundaries.
''' </summary>
<Serializable()> _
Public Class SqlConnectionStringException
    Inherits System.ApplicationException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
