Imports SolidWorks.Interop.sldworks

''' <summary>SolidWorks loads the add-in.</summary>
Public Class AddinTests

    <Fact>
    Public Sub ConnectToSWAddsBothCommandsAndDisconnectLetsTheApplicationGo()
        Dim app As SldWorks = Connect(SamplePart())
        Assert.Same(app, Ckit.swApplication)
        Assert.Equal({"公差率適用モデル作成ツール@ツール", "公差率表示をクリア@ツール"}, app.MenuItems.Select(Function(item) item(0)))
        For Each item As Object() In app.MenuItems
            ' Each item's callback must be a public method of SwAddin, because the application
            ' calls it by name on the object that ConnectToSW registered.
            Assert.NotNull(GetType(SwAddin).GetMethod(item(1)))
        Next
        ' A fresh instance is enough, since DisconnectFromSW clears the shared module field.
        Assert.True(New SwAddin().DisconnectFromSW())
        Assert.Null(Ckit.swApplication)
    End Sub

End Class
