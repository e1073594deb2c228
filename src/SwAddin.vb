Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.swpublished

''' <summary>
''' The class that SolidWorks creates when it loads the add-in. It keeps the application in
''' Ckit.swApplication and adds one menu item for each command.
''' </summary>
<ComVisible(True), Guid("6B3C1E52-8F0D-4A57-9C21-3E5A7D04B9F1")>
Public Class SwAddin
    Implements ISwAddin

    Public Function ConnectToSW(ThisSW As Object, Cookie As Integer) As Boolean Implements ISwAddin.ConnectToSW
        Ckit.swApplication = ThisSW
        swApplication.SetAddinCallbackInfo2(0, Me, Cookie)
        ' 1: swDocPART
        swApplication.AddMenuItem5(1, Cookie, "公差率適用モデル作成ツール@ツール", -1, "KosaSetMenu", "", "公差率適用モデル作成ツール", Nothing)
        swApplication.AddMenuItem5(1, Cookie, "公差率表示をクリア@ツール", -1, "AllClearMenu", "", "公差率表示をクリア", Nothing)
        Return True
    End Function

    Public Function DisconnectFromSW() As Boolean Implements ISwAddin.DisconnectFromSW
        Ckit.swApplication = Nothing
        Return True
    End Function

    Public Sub KosaSetMenu()
        mKosa.KosaSet()
    End Sub

    Public Sub AllClearMenu()
        mKosa.AllClear()
    End Sub

End Class
