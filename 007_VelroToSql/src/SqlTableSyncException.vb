' Thrown when a column type or constraint type cannot be turned into SQL; CheckTables catches it
' to roll back and rethrow.
Imports System.Runtime.Serialization

<Serializable()> _
Public Class SqlTableSyncException
    Inherits ApplicationException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    ''' <summary>
    ''' Deserialization constructor, which runtime serialization of this Serializable type uses to
    ''' rebuild the exception.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
