Imports System.Reflection
Imports System.Runtime.Serialization


' Due to serialisation using a synthesised constructor, product component objects Type info is not being set correctly
' Using this base class to help get the type set 

Public Class SerializeNoEvents
    Implements ISerializable
    ''' <summary>
    ''' Events of the runtime type, used to spot their backing fields through the VB naming pattern
    ''' of event name plus Event.
    ''' </summary>
    Private EvtInfos() As EventInfo
    Private FldInfos() As FieldInfo

    ''' <summary>
    ''' Derived types chain to this; both cached lists describe the derived runtime type, not this
    ''' base.
    ''' </summary>
    Protected Sub New()
        EvtInfos = Me.GetType.GetEvents
        FldInfos = Me.GetType.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
    End Sub


    ''' <summary>
    ''' A derived type must declare a constructor with this signature and call this one; it restores
    ''' each field that GetObjectData wrote, looked up by field name.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        EvtInfos = Me.GetType.GetEvents
        FldInfos = Me.GetType.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)

        Dim Fld As FieldInfo

        For Each Fld In FldInfos
            If Not Fld.IsNotSerialized Then
                Dim Found As Boolean
                Dim Evt As EventInfo

                Found = False
                For Each Evt In EvtInfos
                    ' Example: an event named Changed has a backing field ChangedEvent, which is
                    ' skipped, so subscribers are neither written nor restored.
                    If Evt.Name & "Event" = Fld.Name Then
                        Found = True
                        Exit For
                    End If
                Next Evt

                ' SerializationInfo.GetValue throws when a name is missing, so data without a
                ' value for some current field cannot be read back.
                If Not Found Then Fld.SetValue(Me, info.GetValue(Fld.Name, Fld.FieldType))
            End If
        Next Fld
    End Sub


    ''' <summary>
    ''' Writes every field not marked NonSerialized except event backing fields; GetFields does not
    ''' return private fields declared in base classes, so those are not written.
    ''' </summary>
    Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
       ByVal context As System.Runtime.Serialization.StreamingContext) _
       Implements System.Runtime.Serialization.ISerializable.GetObjectData

        Dim Fld As FieldInfo

        For Each Fld In FldInfos
            If Not Fld.IsNotSerialized Then
                Dim Found As Boolean
                Dim Evt As EventInfo

                Found = False
                For Each Evt In EvtInfos
                    If Evt.Name & "Event" = Fld.Name Then
                        Found = True
                        Exit For
                    End If
                Next Evt

                If Not Found Then info.AddValue(Fld.Name, Fld.GetValue(Me))
            End If
        Next Fld
    End Sub

End Class
