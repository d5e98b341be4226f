' Holds one address book contact as a serializable record of id, name, number and level text, plus
' a Guid made at construction. Entries are built from plain values or copied from an
' AddressBookEntry.
Imports VelroTo.VX

<Serializable()> _
Public Class CallProviderAddressBookEntry

    Private _id As Integer
    Private _name As String
    Private _number As String
    Private _level As String
    ''' <summary>
    ''' Set only in the constructor, so two entries with equal Id still differ here.
    ''' </summary>
    Private _internalId As Guid

    Public Sub New(ByVal Id As Integer, ByVal name As String, ByVal number As String, ByVal level As String)
        _id = Id
        _name = name
        _number = number
        _level = level
        _internalId = Guid.NewGuid
    End Sub

    Public Sub New(ByVal address As AddressBookEntry)
        ' Chains to the value constructor, so each copy gets its own new Guid; Level is stored as
        ' its string form.
        Me.new(address.Id, address.Name, address.Number, address.Level.ToString)
    End Sub

    Public Property Id() As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property Number() As String
        Get
            Return _number
        End Get
        Set(ByVal value As String)
            _number = value
        End Set
    End Property

    Public Property Level() As String
        Get
            Return _level
        End Get
        Set(ByVal value As String)
            _level = value
        End Set
    End Property

    ''' <summary>
    ''' Has no setter, so the Guid stays fixed once the entry is built.
    ''' </summary>
    Public ReadOnly Property InternalId() As Guid
        Get
            Return _internalId
        End Get
    End Property

End Class
