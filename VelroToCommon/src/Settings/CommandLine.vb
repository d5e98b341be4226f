Namespace Settings

    ''' <summary>The program's command-line arguments.</summary>
    Public NotInheritable Class CommandLine
        Private Sub New()
        End Sub

        ''' <summary>True when an argument equals arg (case ignored); the program path is not an argument.</summary>
        Public Shared Function HasArgument(arg As String) As Boolean
            Return Environment.GetCommandLineArgs().Skip(1).Any(Function(a) String.Equals(a, arg, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

End Namespace
