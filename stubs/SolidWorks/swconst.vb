' A stand-in of SolidWorks, not SolidWorks itself: the SolidWorks.Interop.swconst enum members that
' WelroRen names, with SolidWorks' numbers.
Namespace SolidWorks.Interop.swconst

    Public Enum swTolType_e
        swTolNONE = 0
        swTolBILAT = 2
        swTolSYMMETRIC = 4
        swTolFIT = 7
        swTolFITWITHTOL = 8
    End Enum

    Public Enum swDimensionType_e
        swAngularDimension = 3
    End Enum

    Public Enum swDimensionTextParts_e
        swDimensionTextCalloutAbove = 3
    End Enum

    Public Enum swInConfigurationOpts_e
        swThisConfiguration = 1
    End Enum

    Public Enum swSetValueInConfiguration_e
        swSetValue_InThisConfiguration = 1
    End Enum

    Public Enum swDrivenState_e
        swDriven = 1
        swDriving = 2
    End Enum

    Public Enum swRebuildOptions_e
        swForceRebuildAll = 2
    End Enum

End Namespace
