''' <summary>
''' XScreen.Core does not reference the program, so the program's IApplicationType is found by
''' reflection: the first public class with a parameterless constructor implementing it, in the
''' entry assembly or else in another loaded assembly that references XScreen.Core.
''' </summary>
Public NotInheritable Class ApplicationTypeFactory

    Public Shared Function CreateApplicationType() As IApplicationType
        Dim core As String = GetType(IApplicationType).Assembly.GetName().Name
        Dim assemblies As New List(Of Reflection.Assembly)
        If Reflection.Assembly.GetEntryAssembly() IsNot Nothing Then assemblies.Add(Reflection.Assembly.GetEntryAssembly())
        assemblies.AddRange(AppDomain.CurrentDomain.GetAssemblies())
        For Each candidate As Reflection.Assembly In assemblies
            If Not candidate.GetReferencedAssemblies().Any(Function(n) n.Name = core) Then Continue For
            For Each type As Type In candidate.GetExportedTypes()
                If type.IsClass AndAlso Not type.IsAbstract AndAlso GetType(IApplicationType).IsAssignableFrom(type) AndAlso type.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
                    Return CType(Activator.CreateInstance(type), IApplicationType)
                End If
            Next
        Next
        Throw New InvalidOperationException("No IApplicationType implementation was found.")
    End Function

End Class
