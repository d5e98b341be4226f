' Checks for and installs the ASP.NET application services schema (membership, profile and role
' manager) in the database named by the provider's connection string, and adds a database user to
' the matching full-access roles. Exists looks for the aspnet_SchemaVersions table. Each Add
' method builds a stored-procedure command, passes it to the provider's Execute and disposes it
' whether or not Execute throws. The private constructor means a provider must be supplied.
Imports VelroTo.Common
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class AspNetSchema

  Private ReadOnly _sqlDataProvider As SqlDataProvider

  ''' <summary>
  ''' Not callable from outside, so every instance gets its provider through the public constructor.
  ''' </summary>
  Private Sub New()
  End Sub

  Public Sub New(ByVal sqlDataProvider As SqlDataProvider)
    _sqlDataProvider = sqlDataProvider
  End Sub

  Public ReadOnly Property Exists() As Boolean
    Get
      ' This table is created by the schema install, so its presence is taken to mean the schema
      ' is there.
      Return _sqlDataProvider.TableExists("aspnet_SchemaVersions")
    End Get
  End Property

  Public Sub CreateSchema()
    ' The three feature flags are combined with Or, so one install call covers membership, profile
    ' and roles.
    System.Web.Management.SqlServices.Install(_sqlDataProvider.ConnectionString.Database, _
                                              System.Web.Management.SqlFeatures.Membership Or _
                                              System.Web.Management.SqlFeatures.Profile Or _
                                              System.Web.Management.SqlFeatures.RoleManager, _
                                              _sqlDataProvider.ConnectionString.ConnectionString)
  End Sub

  Public Sub AddUserToMembership(ByVal user As String)
    Dim cmd As New SqlCommand("sp_addrolemember")
    Try
      cmd.CommandType = CommandType.StoredProcedure
      ' This role is created by the schema install, so CreateSchema has to have run on this
      ' database first.
      cmd.Parameters.Add(New SqlParameter("@rolename", "aspnet_Membership_FullAccess"))
      cmd.Parameters.Add(New SqlParameter("@membername", user))
      _sqlDataProvider.Execute(cmd)
    Finally
      cmd.Dispose()
    End Try
  End Sub

  Public Sub AddUserToProfile(ByVal user As String)
    Dim cmd As New SqlCommand("sp_addrolemember")
    Try
      cmd.CommandType = CommandType.StoredProcedure
      cmd.Parameters.Add(New SqlParameter("@rolename", "aspnet_Profile_FullAccess"))
      cmd.Parameters.Add(New SqlParameter("@membername", user))
      _sqlDataProvider.Execute(cmd)
    Finally
      cmd.Dispose()
    End Try
  End Sub

  Public Sub AddUserToRoles(ByVal user As String)
    Dim cmd As New SqlCommand("sp_addrolemember")
    Try
      cmd.CommandType = CommandType.StoredProcedure
      cmd.Parameters.Add(New SqlParameter("@rolename", "aspnet_Roles_FullAccess"))
      cmd.Parameters.Add(New SqlParameter("@membername", user))
      _sqlDataProvider.Execute(cmd)
    Finally
      cmd.Dispose()
    End Try
  End Sub
End Class
