Partial Class Globals

    ''' <summary>
    ''' True in the Solo flavour, where a client may stand for the master's own devices.
    ''' </summary>
    Public Shared ReadOnly Property isSolo() As Boolean
        Get
            Return ApplicationFlavour = IApplicationType.FunctionalityFlavour.SoloFlavour
        End Get
    End Property

End Class
