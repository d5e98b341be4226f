' Base for remote interfaces, sharing the GPI SwitchLog. It implements the dispose pattern so
' CleanUp runs once, on explicit Dispose, and never from finalization.
Imports VelroTo.Common

Friend MustInherit Class RemoteInterface

Implements IDisposable

Friend Shared Log As New SwitchLog(
    "GPI", "GPI", TraceLevel.Info, VelroTo.Common.Log.Instance)

Private disposedValue As Boolean = False

Protected MustOverride Sub CleanUp()

Protected Overridable Sub Dispose(ByVal disposing As Boolean)
If (Not Me.disposedValue) Then
If (disposing) Then CleanUp()
End If
Me.disposedValue = True
End Sub

Public Sub Dispose() Implements IDisposable.Dispose
Dispose(True)
GC.SuppressFinalize(Me)
End Sub

End Class
