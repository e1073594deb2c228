' A stand-in of SolidWorks, not SolidWorks itself: the SolidWorks.Interop.swpublished interface
' that an add-in implements.
Namespace SolidWorks.Interop.swpublished

    Public Interface ISwAddin
        Function ConnectToSW(ThisSW As Object, Cookie As Integer) As Boolean
        Function DisconnectFromSW() As Boolean
    End Interface

End Namespace
