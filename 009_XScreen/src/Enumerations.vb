' Declares the kinds of master handset and the kinds of Nx director button.
#Region "ENUMS"

Public Enum MasterHandsetType

    Softphone

    VSet

End Enum

Public Enum NxDirectorButtonType

    DelayDump

    Recording

    NXNext

End Enum

#End Region
