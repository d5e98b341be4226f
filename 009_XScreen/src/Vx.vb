Imports System.Net
Imports VelroTo.VX

''' <summary>
''' The master's system connection to the VX: a VxSystem, which connects at once and throws when
''' the VX can't be reached. It lists the studios on connecting and holds the studio CallProviderVx
''' attaches to. Studios and shows seen in this process are kept Shared for the settings page.
''' </summary>
Public Class Vx
    Inherits VxSystem

    ''' <summary>Studio id → studio name, from the last connection.</summary>
    Public Shared AllStudios As New Dictionary(Of String, String)
    ''' <summary>Studio name → (show id → show name), filled as each studio's shows are read.</summary>
    Public Shared AllShows As New Dictionary(Of String, Dictionary(Of Integer, String))

    Public ReadOnly VxIpAddress As IPAddress
    Public ReadOnly VxUser, VxPassword As String
    Public Property Studio As VxService

    Public Sub New(ByVal vxIp As IPAddress, ByVal user As String, ByVal password As String)
        MyBase.New(vxIp, user, password)
        VxIpAddress = vxIp
        VxUser = user
        VxPassword = password
        AllStudios = GetStudioList()
    End Sub

    Public ReadOnly Property Connected As Boolean
        Get
            Return IsConnected
        End Get
    End Property

    ''' <summary>The shows of the attached studio, as last read into AllShows.</summary>
    Public ReadOnly Property Shows As Dictionary(Of Integer, String)
        Get
            Return AllShows(Studio.StudioDescription)
        End Get
    End Property

    ''' <summary>Hybrids of the attached studio, as its studio event reported them.</summary>
    Public ReadOnly Property Hybrids As Integer
        Get
            Return Studio.VxStudio.NumberOfHybrids
        End Get
    End Property

    ''' <summary>The attached studio's connection goes first, then this one.</summary>
    Public Overrides Sub Dispose()
        If Studio IsNot Nothing Then Studio.VxStudio.Dispose()
        MyBase.Dispose()
    End Sub

End Class
