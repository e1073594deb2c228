''' <summary>
''' Holds module-level public variables shared across the whole project; any code can read or write
''' them without qualification.
''' </summary>
Module g_Hensu
Public g_ActChgConfbret As Boolean
Public g_Cancel As Boolean
Public g_sform As Boolean
Public g_AddConfbret As Boolean
''' <summary>
''' Until assigned, these String fields hold Nothing rather than an empty string.
''' </summary>
Public g_ActConfNameStr As String
Public g_ConfKSNameStr As String
Public g_ConfBSNameStr As String
Public g_Kosa As Integer
Public m_HizyuDbl As Double
Public m_DimTypeLng As Integer
Public m_AglDimKSValDbl As Double
Public m_AglDimBSValDbl As Double
Public m_AglTolVal1Dbl As Double
Public m_AglTolVal2Dbl As Double
Public g_DispAnn As Boolean
Public g_DispDim As Boolean
End Module
