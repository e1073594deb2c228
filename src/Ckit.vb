''' <summary>
''' The SolidWorks application that loaded the add-in; SwAddin.ConnectToSW sets it.
''' </summary>
Module Ckit
Public swApplication As SolidWorks.Interop.sldworks.SldWorks
End Module
