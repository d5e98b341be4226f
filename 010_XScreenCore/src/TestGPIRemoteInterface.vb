''' <summary>
''' GPI remote interface that hooks the call provider through Hook, yet leaves cleanup and both
''' contact-state overrides empty, discarding every occupied and ringing request.
''' </summary>
Class TestGPIRemoteInterface
	Inherits GPIRemoteInterface

	Sub New(ByVal callProvider As CallProvider)
		Me.Hook(callProvider)
	End Sub

	Protected Overrides Sub CleanUp()
	End Sub

	Public Overrides Sub SetOccupiedState(ByVal deviceIndex As Integer, ByVal contactClosed As Boolean)
	End Sub

	Public Overrides Sub SetRingingState(ByVal providerIndex As Integer, ByVal contactClosed As Boolean)
	End Sub

End Class
