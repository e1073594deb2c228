Imports System.IO
Imports SolidWorks.Interop.sldworks

''' <summary>Connects the add-in to the stand-in application and drives its windows as a user would.</summary>
Module Harness

    ''' <summary>The sample part's records; a test adds or replaces lines.</summary>
    Function SamplePart() As List(Of String)
        Return File.ReadAllLines(Path.Combine(AppContext.BaseDirectory, "Part1.txt")).ToList()
    End Function

    Function Connect(PartLines As IEnumerable(Of String)) As SldWorks
        Dim partFile As String = Path.GetTempFileName()
        File.WriteAllLines(partFile, PartLines)
        Dim app As New SldWorks(partFile)
        File.Delete(partFile)
        Call New SwAddin().ConnectToSW(app, 1)
        Return app
    End Function

    ''' <summary>
    ''' Chooses menu item Index; while its windows are open, a timer hands the topmost one to the
    ''' next step, one step a tick. A window left over when the steps run out fails the test.
    ''' The step runs after the tick, so that the timer ticks on in a window that the step opens.
    ''' </summary>
    Sub Run(App As SldWorks, Index As Integer, ParamArray Steps As Action(Of Form)())
        Dim pending As New Queue(Of Action(Of Form))(Steps)
        Dim failure As Exception = Nothing
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    If Application.OpenForms.Count = 0 Then Return
                    Dim top As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                    timer.Stop()
                    top.BeginInvoke(
                        Sub()
                            timer.Start()
                            Try
                                If pending.Count = 0 Then Throw New InvalidOperationException("Window left open: " & top.Text)
                                pending.Dequeue()(top)
                            Catch ex As Exception
                                If failure Is Nothing Then failure = ex
                                top.Close()
                            End Try
                        End Sub)
                End Sub
            timer.Start()
            App.RunMenuItem(Index)
        End Using
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Assert.Empty(pending)
    End Sub

    ''' <summary>A step that answers a message box with this caption.</summary>
    Function Answer(Caption As String) As Action(Of Form)
        Return Sub(box)
                   Assert.IsNotType(Of ToleranceConfigForm)(box)
                   Assert.Equal(Caption, box.Text)
                   box.Close()
               End Sub
    End Function

    Function Dialog(Window As Form) As ToleranceConfigForm
        Return DirectCast(Window, ToleranceConfigForm)
    End Function

    Function Row(Window As Form, Name As String) As ListViewItem
        Return Dialog(Window).ListView1.Items.Cast(Of ListViewItem).Single(Function(item) item.Text = Name)
    End Function

    ''' <summary>The dialog's rows as the user sees them: the seven columns, joined by "|".</summary>
    Function Shown(Window As Form) As String()
        Return Dialog(Window).ListView1.Items.Cast(Of ListViewItem).Select(
            Function(item) String.Join("|", Enumerable.Range(0, 7).Select(Function(column) item.SubItems(column).Text))).ToArray()
    End Function

    Function Model(App As SldWorks) As ModelDoc2
        Return App.ActiveDoc
    End Function

    Function Find(App As SldWorks, FullName As String) As DisplayDimension
        Model(App).Extension.SelectByID2(FullName, "DIMENSION", 0, 0, 0, False, 0, Nothing, 0)
        Find = DirectCast(Model(App).SelectionManager, SelectionMgr).GetSelectedObject4(1)
        Model(App).ClearSelection2(True)
    End Function

    Function Precision(App As SldWorks, FullName As String) As Integer()
        Dim disp As DisplayDimension = Find(App, FullName)
        Return {disp.GetPrimaryPrecision2(), disp.GetAlternatePrecision2(), disp.GetPrimaryTolPrecision2(), disp.GetAlternateTolPrecision2()}
    End Function

End Module
