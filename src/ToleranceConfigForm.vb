' Lets the user give selected SolidWorks dimensions a tolerance rate from 0 to 100 and write
' rate-adjusted or nominal values into a separate configuration of the active document. Each list
' row holds the dimension's full name, its nominal value, its upper and lower tolerance in display
' units, the rate ("-" when none applies), the computed value, an angular conversion and a
' comma-separated field whose first entry is the dimension type. Selecting one row loads its rate
' into NumericUpDown1, whose change handler recomputes the selected rows. Button3 and Button4 set
' g_Kosa, call SetDimention and set g_Cancel before closing, and the closing handler reads
' g_Cancel to decide which rows get their precision restored. State passes through module-level
' variables such as swActiveDoc, g_AddConfbret, g_ConfKSNameStr, g_Kosa and g_Cancel rather than
' form fields.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Public Class ToleranceConfigForm

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' With g_Cancel False, FormClosing restores precision on every row, checked or not.
        g_Cancel = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Int truncates the spinner value, so 37.6 becomes 37, and only values outside 0 to 100 are
    ''' rejected; the rate reaches DimValKirisage as a fraction (37 gives 0.37).
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown1.ValueChanged
        Dim myTextChange As Boolean = False
        Dim KosaVal As Double
        If IsNumeric(Me.NumericUpDown1.Value) = True Then
            KosaVal = CDbl(Int(Me.NumericUpDown1.Value))
            If KosaVal < 0 Or KosaVal > 100 Then
                myTextChange = True
            End If
        Else
            myTextChange = True
        End If
        If myTextChange Then
            MsgBox("公差率入力が正しくありません", MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End If

        For Each lvitem As ListViewItem In ListView1.SelectedItems
            Dim DimType As Integer
            Dim getHenkenAry As String() = lvitem.SubItems(8).Text.Split(",")
            ' The first comma-separated entry of column 8 is the dimension type, converted
            ' implicitly to Integer.
            DimType = getHenkenAry(0)
            ' Columns hold millimetres, so each value is divided by 1000, with lower (column 4)
            ' passed before upper (column 3); the result is multiplied back by 1000 for display.
            Dim AfterVal As Double = DimValKirisage(CDbl(lvitem.SubItems(2).Text) / 1000, CDbl(lvitem.SubItems(4).Text) / 1000, CDbl(lvitem.SubItems(3).Text) / 1000, 8, KosaVal / 100, DimType, 1, 1)

            lvitem.SubItems(5).Text = KosaVal

            ' Angular rows also get column 7 from ChangeDimAgl, which SetDimention later uses as
            ' the value to set.
            If DimType = swDimensionType_e.swAngularDimension Then
                lvitem.SubItems(6).Text = AfterVal * 1000
                lvitem.SubItems(7).Text = ChangeDimAgl(AfterVal * 1000, 8)
            Else
                lvitem.SubItems(6).Text = AfterVal * 1000
            End If
        Next

    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        ' Only a single selection syncs the spinner, so with several rows selected the current
        ' spinner value can be applied to all of them.
        If Me.ListView1.SelectedItems.Count = 1 Then
            ' "-" marks a row without a rate and locks the spinner.
            If Me.ListView1.Items(Me.ListView1.SelectedItems(0).Index).SubItems(5).Text = "-" Then
                Me.NumericUpDown1.Enabled = False
            Else
                Me.NumericUpDown1.Enabled = True
                ' When the new value differs, this raises ValueChanged, which rewrites the
                ' selected row from the same rate.
                Me.NumericUpDown1.Value = CInt(Me.ListView1.Items(Me.ListView1.SelectedItems(0).Index).SubItems(5).Text)
            End If
        End If
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If ListView1.CheckedItems.Count = 0 Then
            MsgBox("寸法が選択されていません。", MsgBoxStyle.Critical, "公差率適用モデル作成ツール")
            Exit Sub
        End If
        ' 400 makes SetDimention use the computed values in columns 6 and 7; g_Cancel True then
        ' tells FormClosing to leave checked rows' precision alone.
        g_Kosa = 400
        Me.SetDimention()
        g_Cancel = True
        Me.Close()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        If ListView1.CheckedItems.Count = 0 Then
            MsgBox("寸法が選択されていません。", MsgBoxStyle.Critical, "公差率適用モデル作成ツール")
            Exit Sub
        End If
        ' 200 makes SetDimention set the nominal value instead of the rate-adjusted one.
        g_Kosa = 200
        Me.SetDimention()
        g_Cancel = True
        Me.Close()
    End Sub


    ''' <summary>
    ''' Rows are handled only if checked and carrying a rate; each is written into its "_公差率適用モデル"
    ''' configuration, while its tolerances are read from the base configuration.
    ''' </summary>
    Private Sub SetDimention()

        Dim ConfNameHead As String
        Dim Swfeat As Feature
        Dim SwDisdim As DisplayDimension
        Dim swDim As Dimension

        Dim KosaVal As Double
        Dim KosaRitu As Double
        Dim dimGetVal As Double
        Dim dimSetVal As Double
        Dim ConfName As String

        Dim DimType As Integer
        Dim dimStr As String
        Dim ConfHenkoStr As String
        Dim pos As Short

        Dim FeatNameStr As String

        For i As Integer = 0 To ListView1.Items.Count - 1
            If Not (ListView1.Items(i).SubItems(5).Text = "-") AndAlso ListView1.Items(i).Checked Then

                ' The flag is reset further down from the then-active configuration name, so it
                ' decides whether a configuration is created for the following row.
                If g_AddConfbret Then

                    'Configuration作成
                    swActiveDoc.AddConfiguration3(g_ConfKSNameStr, "公差用", "", 16)
                    swActiveDoc.ShowConfiguration2(g_ConfKSNameStr)
                    g_ActChgConfbret = False

                End If

                Dim swConf2 As Configuration = swActiveDoc.GetActiveConfiguration
                ' Jumps past the closing activation and rebuild.
                If swConf2 Is Nothing Then
                    GoTo NextConfigSet
                End If
                ConfName = swConf2.Name

                ConfHenkoStr = ConfName + "_公差率適用モデル"

                ' The feature name is the text between the first and second "@", e.g.
                ' "D1@Boss-Extrude1@Part1" gives "Boss-Extrude1".
                FeatNameStr = ListView1.Items(i).Text
                pos = InStr(FeatNameStr, "@")
                FeatNameStr = Microsoft.VisualBasic.Mid(FeatNameStr, pos + 1)
                pos = InStr(FeatNameStr, "@")
                FeatNameStr = Microsoft.VisualBasic.Left(FeatNameStr, pos - 1)
                Swfeat = swActiveDoc.FeatureByName(FeatNameStr)
                SwDisdim = Swfeat.GetFirstDisplayDimension
                swDim = SwDisdim.GetDimension

                ' If the active name already contains the suffix, it is the target and the text
                ' before the last suffix is the base, e.g. "Default_公差率適用モデル" gives "Default";
                ' otherwise the target is name plus suffix and g_AddConfbret is set.
                pos = InStrRev(ConfName, "_公差率適用モデル")
                If pos = 0 Then
                    g_AddConfbret = True
                    ConfNameHead = ConfName
                Else
                    g_AddConfbret = False
                    ConfHenkoStr = ConfName
                    ConfNameHead = Microsoft.VisualBasic.Left(ConfName, pos - 1)
                End If

                '選択寸法の取得
                Do While ListView1.Items(i).Text <> swDim.FullName

                    ' Walks the feature's display dimensions until the full name matches the row;
                    ' if they run out, Continue For skips the row unchanged.
                    SwDisdim = Swfeat.GetNextDisplayDimension(SwDisdim) '次の寸法
                    If SwDisdim Is Nothing Then
                        Continue For
                    End If
                    swDim = SwDisdim.GetDimension
                Loop

                swActiveDoc.ShowConfiguration2(ConfHenkoStr)

                ' Read from the base configuration and read once more if zero; with g_Kosa 200 an
                ' angular dimension gets this value.
                dimGetVal = swDim.GetSystemValue2(ConfNameHead)
                If dimGetVal = 0 Then
                    dimGetVal = swDim.GetSystemValue2(ConfNameHead)
                End If

                Dim dimUpLow(2) As Double
                ' Symmetric tolerances come from the model as minus and plus the maximum, angular
                ' ones through ChangeAglDim divided by 1000; other types take columns 4 and 3 in
                ' metres. Only the first two of the three slots are filled.
                If swDim.Tolerance.Type = swTolType_e.swTolSYMMETRIC Then
                    If SwDisdim.GetType <> swDimensionType_e.swAngularDimension Then
                        dimUpLow(0) = swDim.Tolerance.GetMaxValue * -1
                        dimUpLow(1) = swDim.Tolerance.GetMaxValue

                    Else
                        dimUpLow(0) = ChangeAglDim(swDim.Tolerance.GetMaxValue, 8) / 1000 * -1
                        dimUpLow(1) = ChangeAglDim(swDim.Tolerance.GetMaxValue, 8) / 1000
                    End If
                Else
                    '全寸法の上下差が入らないときは、下で変換するよう（角度寸法に対応し2014/8/8）
                    dimUpLow(0) = CType(ListView1.Items(i).SubItems(4).Text, Double) / 1000
                    dimUpLow(1) = CType(ListView1.Items(i).SubItems(3).Text, Double) / 1000
                End If

                '公差率取得
                KosaVal = CDbl(ListView1.Items(i).SubItems(5).Text)

                swActiveDoc.ShowConfiguration2(ConfHenkoStr)

                'Configuration毎処理（プロパティは標準公差）
                If Me.CheckBox1.Checked Then
                    ' For a rate of 37 the callout reads "公差率:0.37"; the rebuild makes it visible.
                    KosaRitu = KosaVal / 100
                    dimStr = KosaRitu
                    SwDisdim.SetText(swDimensionTextParts_e.swDimensionTextCalloutAbove, "公差率:" & dimStr)
                    swActiveDoc.EditRebuild3()
                End If

                DimType = SwDisdim.GetType
                ' Linear values are in millimetres, so they are divided by 1000; column 7 is used
                ' as stored.
                dimSetVal = CDbl(ListView1.Items(i).SubItems(6).Text) / 1000

                If DimType = swDimensionType_e.swAngularDimension Then
                    dimSetVal = ListView1.Items(i).SubItems(7).Text
                End If

                If g_Kosa = 200 Then
                    dimSetVal = CDbl(ListView1.Items(i).SubItems(2).Text) / 1000
                    If DimType = swDimensionType_e.swAngularDimension Then
                        dimSetVal = dimGetVal
                    End If
                End If

                ' swThisConfiguration limits the change to the activated target configuration,
                ' leaving the base configuration's value as it was.
                swDim.SetSystemValue3(dimSetVal, swInConfigurationOpts_e.swThisConfiguration, Nothing)

                ' The set value, display dimension and tolerance pair go to ZeroAwaseDim_new with
                ' False.
                Call ZeroAwaseDim_new(dimSetVal, SwDisdim, dimUpLow, False)

                swActiveDoc.ClearSelection2(True)
                swActiveDoc.Rebuild(swRebuildOptions_e.swForceRebuildAll)

            End If

        Next

        swActiveDoc.ClearSelection2(True)
        ' After all rows, the last target configuration is shown and rebuilt.
        swActiveDoc.ShowConfiguration2(ConfHenkoStr)
        swActiveDoc.EditRebuild3()
        swActiveDoc.ForceRebuild3(False)

NextConfigSet:


    End Sub

    ''' <summary>
    ''' Writes each rated row's nominal value (column 2) and tolerances (column 4 lower, column 3
    ''' upper) back in metres to the first display dimension of its feature in the active
    ''' configuration, without matching the full name or checking Checked.
    ''' </summary>
    Private Sub CancelDimention()

        Dim swFeat As Feature
        Dim DimPos As Short
        Dim swDisDim As DisplayDimension
        Dim swDim As Dimension
        Dim DimHenkoStr As String
        Dim dimUpLow(2) As Double

        For i As Integer = 0 To ListView1.Items.Count - 1
            If Not (ListView1.Items(i).SubItems(5).Text = "-") Then

                DimHenkoStr = ListView1.Items(i).Text
                DimPos = InStr(DimHenkoStr, "@")
                DimHenkoStr = Microsoft.VisualBasic.Mid(DimHenkoStr, DimPos + 1)
                DimPos = InStr(DimHenkoStr, "@")
                DimHenkoStr = Microsoft.VisualBasic.Left(DimHenkoStr, DimPos - 1)
                swFeat = swActiveDoc.FeatureByName(DimHenkoStr)
                swDisDim = swFeat.GetFirstDisplayDimension
                swDim = swDisDim.GetDimension

                dimUpLow(0) = CDbl(ListView1.Items(i).SubItems(4).Text) / 1000
                dimUpLow(1) = CDbl(ListView1.Items(i).SubItems(3).Text) / 1000

                swDim.SetSystemValue3(CDbl(ListView1.Items(i).SubItems(2).Text) / 1000, swInConfigurationOpts_e.swThisConfiguration, Nothing)
                swDim.SetToleranceValues(dimUpLow(0), dimUpLow(1))

                swActiveDoc.ClearSelection2(True)

            End If

        Next

    End Sub

    Private Sub NumericUpDown1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles NumericUpDown1.KeyPress
        ' Drops every keystroke except digits, Backspace and ".", so a minus sign cannot be typed;
        ' the 0 to 100 range is still checked in ValueChanged.
        If e.KeyChar < "0"c OrElse "9"c < e.KeyChar Then
            If e.KeyChar <> ControlChars.Back AndAlso e.KeyChar <> "." Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Skips a row only when applying (g_Cancel True) and the row is checked; every other row whose
    ''' dimension can be selected gets SetPrecision with its Tag, then the list is emptied and the
    ''' model redrawn and rebuilt.
    ''' </summary>
    Private Sub ToleranceConfigForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Dim swModelDoc As ModelDoc2 = swApplication.ActiveDoc
        Dim strDimName As String

        For i As Integer = 0 To ListView1.Items.Count - 1
            If g_Cancel AndAlso ListView1.Items(i).Checked = True Then
                Continue For
            End If
            strDimName = ListView1.Items(i).SubItems(0).Text
            ' Selection is appended, and its result only decides whether the row's precision is
            ' restored.
            If swModelDoc.Extension.SelectByID2(strDimName, "DIMENSION", 0.0#, 0.0#, 0.0#, True, 0, Nothing, 0) Then

                Dim DimPos As Short
                Dim DimHenkoStr As String
                Dim swFeat As Feature
                Dim SwDisdim As DisplayDimension
                Dim swDim As Dimension

                DimHenkoStr = ListView1.Items(i).Text
                DimPos = InStr(DimHenkoStr, "@")
                DimHenkoStr = Microsoft.VisualBasic.Mid(DimHenkoStr, DimPos + 1)
                DimPos = InStr(DimHenkoStr, "@")
                DimHenkoStr = Microsoft.VisualBasic.Left(DimHenkoStr, DimPos - 1)
                swFeat = swActiveDoc.FeatureByName(DimHenkoStr)
                SwDisdim = swFeat.GetFirstDisplayDimension
                swDim = SwDisdim.GetDimension

                'スインググリップなどで変わっていることがあるので、寸法全名でチェック
                Do While Not (ListView1.Items(i).Text = swDim.FullName)
                    SwDisdim = swFeat.GetNextDisplayDimension(SwDisdim)
                    swDim = SwDisdim.GetDimension
                Loop
                ' Tag carries the row's precision setting, handed unchanged to SetPrecision.
                SetPrecision(SwDisdim, ListView1.Items(i).Tag)

                swModelDoc.Extension.SelectByID2(strDimName, "DIMENSION", 0.0#, 0.0#, 0.0#, True, 0, Nothing, 0)
            End If
        Next


        ListView1.Items.Clear()
        swModelDoc.GraphicsRedraw2()
        swModelDoc.ForceRebuild3(True)

    End Sub

End Class
