Imports System.Runtime.Serialization

''' <summary>
''' Binds the types named in a command received from the network. Only the program's own types
''' and the plain framework types that the commands carry are let through, so the bytes can build
''' no other object graph.
''' </summary>
Friend Class CommandSerializationBinder
    Inherits SerializationBinder

    Private Shared ReadOnly _OwnAssemblies As String() = {"XScreen", "XScreen.Core", "VelroTo.SIP", "VelroTo.VX", "PhoneBOX.Audio"}
    Private Shared ReadOnly _FrameworkTypes As Type() = {GetType(String), GetType(Decimal), GetType(DateTime), GetType(TimeSpan), GetType(Guid), GetType(Version), GetType(EventArgs), GetType(Color), GetType(Net.IPAddress), GetType(Net.IPEndPoint), GetType(List(Of )), GetType(Dictionary(Of ,)), GetType(Queue(Of )), GetType(KeyValuePair(Of ,)), GetType(Nullable(Of ))}

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        Dim type As Type = Type.GetType(typeName & ", " & assemblyName)
        If type Is Nothing OrElse Not IsAllowed(type) Then Throw New SerializationException(String.Format("Type not allowed in a command - {0}, {1}", typeName, assemblyName))
        Return type
    End Function

    Private Shared Function IsAllowed(ByVal type As Type) As Boolean
        If type.IsArray Then Return IsAllowed(type.GetElementType())
        If type.IsGenericType AndAlso Not type.IsGenericTypeDefinition Then
            Return IsAllowed(type.GetGenericTypeDefinition()) AndAlso type.GetGenericArguments().All(AddressOf IsAllowed)
        End If
        ' Own types, plain framework types, and the equality comparers that a Dictionary writes with its entries.
        Return type.IsPrimitive OrElse type.IsEnum OrElse _FrameworkTypes.Contains(type) OrElse _OwnAssemblies.Contains(type.Assembly.GetName().Name) OrElse
            (type.Assembly Is GetType(Object).Assembly AndAlso type.Namespace = "System.Collections.Generic" AndAlso type.Name.EndsWith("EqualityComparer`1"))
    End Function

End Class
