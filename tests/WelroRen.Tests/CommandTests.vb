Imports SolidWorks.Interop.sldworks

''' <summary>The add-in's commands, run from its menu items on the stand-in's sample part.</summary>
Public Class CommandTests

    ''' <summary>
    ''' Indexes into app.MenuItems, in the order in which ConnectToSW adds the two items.
    ''' </summary>
    Private Const Tool As Integer = 0
    Private Const ClearText As Integer = 1
    ''' <summary>
    ''' The configuration that the tool writes rates into: the base configuration's name, Default,
    ''' followed by the tool's suffix.
    ''' </summary>
    Private Const Rated As String = "Default_公差率適用モデル"
    ''' <summary>
    ''' The caption of the tool's message boxes, which Answer checks.
    ''' </summary>
    Private Const Caption As String = "公差率適用モデル作成ツール"

    ''' <summary>
    ''' Sets Selected on every row, so the named row ends up the only selected one and the rate box
    ''' edits it alone.
    ''' </summary>
    Private Shared Sub SelectOnly(Window As Form, Name As String)
        For Each item As ListViewItem In Dialog(Window).ListView1.Items
            item.Selected = item.Text = Name
        Next
    End Sub

    Private Shared Sub SetRate(Window As Form, Name As String, Rate As Decimal)
        SelectOnly(Window, Name)
        ' The rate box applies to the selected row, so the row must be selected before the value
        ' is set.
        Dialog(Window).NumericUpDown1.Value = Rate
    End Sub

    ''' <summary>D1 at 100 % and D3 at 75 %, both checked and applied.</summary>
    Private Shared Sub ApplyRates(App As SldWorks)
        Run(App, Tool, Sub(window)
                           SetRate(window, "D1@Sketch1@Part1", 100)
                           SetRate(window, "D3@Sketch1@Part1", 75)
                           Row(window, "D1@Sketch1@Part1").Checked = True
                           Row(window, "D3@Sketch1@Part1").Checked = True
                           ' Button3 applies the checked rows and closes the dialog, so Run finds
                           ' no window left over after this single step.
                           Dialog(window).Button3.PerformClick()
                       End Sub)
    End Sub

    <Fact>
    Public Sub ListingShowsEachDrivingToleranceDimensionAtMidBand()
        Dim app As SldWorks = Connect(SamplePart())
        Dim rows As String() = Nothing
        Run(app, Tool, Sub(window)
                           ' Columns are name, tolerance label, design value, the two deviations,
                           ' rate in percent and the value at that rate. With no rate set, each
                           ' row shows 50: D1 runs from 49.98 to 50.05, so 49.98 + 0.07 × 50 % =
                           ' 50.015.
                           rows = Shown(window)
                           ' Button2 closes the dialog without writing anything.
                           Dialog(window).Button2.PerformClick()
                       End Sub)
        Assert.Equal({"D1@Sketch1@Part1|上下寸法許容差|50|0.05|-0.02|50|50.015",
                      "D2@Sketch1@Part1|普通許容差|30|0.1|-0.1|50|30",
                      "D3@Sketch1@Part1|上下寸法許容差|30|0.5|-0.5|50|30",
                      "D1@Boss-Extrude1@Part1|上下寸法許容差|12|0.2|0|50|12.1"}, rows)
    End Sub

    <Fact>
    Public Sub ChangingTheRateRecomputesTheSelectedRow()
        Dim app As SldWorks = Connect(SamplePart())
        Dim rows As String() = Nothing
        Run(app, Tool, Sub(window)
                           SetRate(window, "D1@Sketch1@Part1", 100)
                           SelectOnly(window, "D3@Sketch1@Part1")
                           ' Selecting D3 loads its own rate, still 50, into the box, so D1's 100
                           ' did not spread to the other rows.
                           Assert.Equal(50D, Dialog(window).NumericUpDown1.Value)
                           Dialog(window).NumericUpDown1.Value = 0
                           rows = Shown(window)
                           Dialog(window).Button2.PerformClick()
                       End Sub)
        Assert.Equal("D1@Sketch1@Part1|上下寸法許容差|50|0.05|-0.02|100|50.05", rows(0))
        ' D3 at 0 % sits on its lower limit, 30 − 0.5 = 29.5, while D1 keeps its 100 % and 50.05.
        Assert.Equal("D3@Sketch1@Part1|上下寸法許容差|30|0.5|-0.5|0|29.5", rows(2))
    End Sub

    <Fact>
    Public Sub ApplyWritesTheCheckedRowsIntoTheRateConfigurationOnly()
        Dim app As SldWorks = Connect(SamplePart())
        ApplyRates(app)
        ' Apply leaves the rate configuration active.
        Assert.Equal(Rated, Model(app).GetActiveConfiguration().Name)
        Dim d1 As Dimension = Find(app, "D1@Sketch1@Part1").GetDimension()
        Dim d3 As Dimension = Find(app, "D3@Sketch1@Part1").GetDimension()
        ' D1 at 100 % is its upper limit, 50.05 mm, which is stored in metres as 0.05005.
        Assert.Equal(0.05005, d1.GetSystemValue2(Rated), 12)
        ' D3 is an angle stored in radians; 75 % of its band from 29.5 to 30.5 degrees gives
        ' 30.25.
        Assert.Equal(30.25, d3.GetSystemValue2(Rated) * 180 / Math.PI, 6)
        Assert.Equal(0.05, d1.GetSystemValue2("Default"), 12)
        Assert.Equal(Math.PI / 6, d3.GetSystemValue2("Default"), 12)
        ' Unchecked rows keep, in the rate configuration, the design values that it took over when
        ' it was made.
        Assert.Equal(0.03, Find(app, "D2@Sketch1@Part1").GetDimension().GetSystemValue2(Rated), 12)
        Assert.Equal(0.012, Find(app, "D1@Boss-Extrude1@Part1").GetDimension().GetSystemValue2(Rated), 12)
        ' Precision raised where the value was written, and restored on the other rows.
        Assert.Equal({3, 2, 3, 3}, Precision(app, "D1@Sketch1@Part1"))
        Assert.Equal({3, 1, 1, 1}, Precision(app, "D3@Sketch1@Part1"))
        Assert.Equal({-2, -2, -2, -2}, Precision(app, "D2@Sketch1@Part1"))
        Assert.Equal({1, 1, 1, 1}, Precision(app, "D1@Boss-Extrude1@Part1"))
    End Sub

    <Fact>
    Public Sub RunAgainOnTheRateConfigurationTheRatesComeFromItsValues()
        ' D6 has a zero-width band: it has no rate.
        Dim part As List(Of String) = SamplePart()
        ' Inserted just before Boss-Extrude1's feature record, so D6 becomes Sketch1's last
        ' dimension: 20 mm, with both limits 0.
        part.Insert(part.IndexOf("feature Boss-Extrude1 Extrusion"), "dim D6 type=2 value=0.02 tol=2 min=0 max=0 prec=2,2,2,2")
        Dim app As SldWorks = Connect(part)
        ApplyRates(app)
        Dim rows As String() = Nothing
        ' ApplyRates left the rate configuration active, so the tool reads its values back as
        ' rates: D1 at 50.05 gives 100, D3 at 30.25 gives 75, and Boss-Extrude1's D1 at 12, its
        ' lower limit, gives 0.
        Run(app, Tool, Sub(window)
                           rows = Shown(window)
                           ' Applied again unchanged, the angle keeps its value.
                           Row(window, "D3@Sketch1@Part1").Checked = True
                           Dialog(window).Button3.PerformClick()
                       End Sub)
        Assert.Equal({"D1@Sketch1@Part1|上下寸法許容差|50|0.05|-0.02|100|50.05",
                      "D2@Sketch1@Part1|普通許容差|30|0.1|-0.1|50|30",
                      "D3@Sketch1@Part1|上下寸法許容差|30|0.5|-0.5|75|30.25",
                      "D6@Sketch1@Part1|上下寸法許容差|20|0|0|-|20",
                      "D1@Boss-Extrude1@Part1|上下寸法許容差|12|0.2|0|0|12"}, rows)
        Assert.Equal(30.25, Find(app, "D3@Sketch1@Part1").GetDimension().GetSystemValue2(Rated) * 180 / Math.PI, 6)
    End Sub

    <Fact>
    Public Sub ReturnToDesignWritesTheDesignValuesIntoTheRateConfiguration()
        Dim app As SldWorks = Connect(SamplePart())
        ApplyRates(app)
        Run(app, Tool, Sub(window)
                           Row(window, "D1@Sketch1@Part1").Checked = True
                           Row(window, "D3@Sketch1@Part1").Checked = True
                           Dialog(window).Button4.PerformClick()
                       End Sub)
        ' Both are back to their Default values, 0.05 m and π/6 radians.
        Assert.Equal(0.05, Find(app, "D1@Sketch1@Part1").GetDimension().GetSystemValue2(Rated), 12)
        Assert.Equal(Math.PI / 6, Find(app, "D3@Sketch1@Part1").GetDimension().GetSystemValue2(Rated), 12)
    End Sub

    <Fact>
    Public Sub CloseRestoresThePrecisionAndWritesNothing()
        Dim app As SldWorks = Connect(SamplePart())
        Run(app, Tool, Sub(window)
                           Row(window, "D1@Sketch1@Part1").Checked = True
                           ' Checking a row and then closing must not apply it.
                           Dialog(window).Button2.PerformClick()
                       End Sub)
        Assert.Null(Model(app).GetConfigurationByName(Rated))
        Assert.Equal(0.05, Find(app, "D1@Sketch1@Part1").GetDimension().GetSystemValue2("Default"), 12)
        Assert.Equal({2, 2, 3, 3}, Precision(app, "D1@Sketch1@Part1"))
        Assert.Equal({1, 1, 1, 1}, Precision(app, "D3@Sketch1@Part1"))
    End Sub

    <Fact>
    Public Sub ClearTextEmptiesTheCalloutOfFeatureDimensionsButNotOfSketches()
        Dim part As List(Of String) = SamplePart()
        ' Inserted before Default, so the rate configuration is the first one read and therefore
        ' the active one.
        part.Insert(part.IndexOf("config Default"), "config " & Rated)
        ' The prefix matches only Sketch1's D1, since Boss-Extrude1's D1 has a different value;
        ' that callout must survive the clear.
        part(part.FindIndex(Function(line) line.StartsWith("dim D1 type=2 value=0.05"))) &= " callout=sketch"
        Dim app As SldWorks = Connect(part)
        Run(app, ClearText)
        Assert.Equal("", Find(app, "D1@Boss-Extrude1@Part1").GetText(3))
        Assert.Equal("sketch", Find(app, "D1@Sketch1@Part1").GetText(3))
        ' The clear leaves the active configuration as it was.
        Assert.Equal(Rated, Model(app).GetActiveConfiguration().Name)
    End Sub

    <Fact>
    Public Sub ApplyWithNoCheckedRowKeepsTheDialogOpen()
        Dim app As SldWorks = Connect(SamplePart())
        ' Apply with nothing checked opens a message box over the dialog; Answer closes it, and
        ' the dialog, still open, becomes the third step's window.
        Run(app, Tool, Sub(window) Dialog(window).Button3.PerformClick(),
                       Answer(Caption),
                       Sub(window) Dialog(window).Button2.PerformClick())
        Assert.Null(Model(app).GetConfigurationByName(Rated))
    End Sub

    <Fact>
    Public Sub ToolRefusesWithAMessageWhereItCannotWork()
        ' The base configuration already has its rate configuration.
        Dim part As List(Of String) = SamplePart()
        ' Inserted after Default, so Default stays active while its rate configuration already
        ' exists.
        part.Insert(part.IndexOf("config Default") + 1, "config " & Rated)
        ' Each case must end in a single message box; Answer also fails if the dialog opens
        ' instead.
        Run(Connect(part), Tool, Answer(Caption))
        ' The active name carries the suffix, but there is no base configuration.
        Run(Connect(SamplePart().Select(Function(line) If(line = "config Default", "config " & Rated, line))), Tool, Answer(Caption))
        ' A value outside its band.
        part = SamplePart()
        part.Insert(part.IndexOf("config Default"), "config " & Rated)
        Dim app As SldWorks = Connect(part)
        ' With the rate configuration active, option 1 writes 0.06 m (60 mm) into it alone, above
        ' D1's upper limit of 50.05 mm.
        Find(app, "D1@Sketch1@Part1").GetDimension().SetSystemValue3(0.06, 1, Nothing)
        Run(app, Tool, Answer(Caption))
    End Sub

End Class
