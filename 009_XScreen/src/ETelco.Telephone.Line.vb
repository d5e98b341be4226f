' Lists the line commands: drop, call, hold and unhold, the lock variants and take line.
#Region "USINGS"

Imports VelroTo.Common

#End Region

#Region "ENUMERATIONS"

Public Enum LineCommandType

    OnDrop

    OnCall

    OnHold

    OnUnHold

    OnToggleLock

    OnLock

    OnUnLock

    OnTakeLine

End Enum

#End Region
