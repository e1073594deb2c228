' A stand-in of the SolidWorks program, not SolidWorks itself: it opens a part file, loads an add-in
' and shows the add-in's menu items over a text view of the part.
' Use: mono SolidWorks.exe <part file> <add-in dll>
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished

Module Host

    <STAThread>
    Sub Main(args As String())
        Dim app As New SldWorks(args(0))
        Dim model As ModelDoc2 = app.ActiveDoc
        Dim addins As New List(Of ISwAddin)
        For Each t As Type In Assembly.LoadFrom(args(1)).GetExportedTypes()
            If t.IsClass AndAlso GetType(ISwAddin).IsAssignableFrom(t) Then
                Dim addin As ISwAddin = Activator.CreateInstance(t)
                addin.ConnectToSW(app, addins.Count + 1)
                addins.Add(addin)
            End If
        Next

        Dim window As New Form With {.Text = "SolidWorks (stand-in) - " & model.PartName, .Size = New Size(900, 500)}
        Dim view As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
                                      .Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 9), .Text = model.Describe()}
        Dim menu As New MenuStrip With {.Dock = DockStyle.Top}
        For i As Integer = 0 To app.MenuItems.Count - 1
            Dim index As Integer = i
            ' Only the first and last parts of the "item@menu" string are used, so any submenu
            ' named between them is dropped, unlike SolidWorks, which builds each submenu in the
            ' path.
            Dim names As String() = CStr(app.MenuItems(i)(0)).Split("@"c)
            Dim top As ToolStripMenuItem = menu.Items.OfType(Of ToolStripMenuItem).FirstOrDefault(Function(m) m.Text = names.Last())
            If top Is Nothing Then
                top = New ToolStripMenuItem(names.Last())
                menu.Items.Add(top)
            End If
            top.DropDownItems.Add(names(0), Nothing, Sub()
                                                         app.RunMenuItem(index)
                                                         view.Text = model.Describe()
                                                         Console.Write(view.Text)
                                                     End Sub)
        Next
        AddHandler model.Rebuilt, Sub() view.Text = model.Describe()
        AddHandler window.Shown, Sub() view.Select(0, 0)
        AddHandler window.FormClosed, Sub() addins.ForEach(Function(a) a.DisconnectFromSW())
        window.Controls.Add(view)
        window.Controls.Add(menu)
        window.MainMenuStrip = menu
        Application.Run(window)
    End Sub

End Module
