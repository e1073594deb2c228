' Builds a tolerance-rate model for a SolidWorks part, in which each toleranced driving dimension
' gets a value at a chosen fraction of its tolerance band, held in a companion configuration named
' after the base one plus "_公差率適用モデル". KosaSet works out the base and rate-model configuration
' names from the active configuration and stores them in g_Hensu. When no selected item passes
' ChgDimKSbret, it calls Sunpo_Syutoku. Sunpo_Syutoku walks every feature's display dimensions in
' the base configuration, measures each one's current rate and fills a ToleranceConfigForm list,
' with lengths in millimetres and angles in degrees. Missing rate-model values come from
' ChangeDimValtoMKS, which gets the value from DimValKirisage and widens display precision through
' ZeroAwaseDim_new; that step reads document defaults that GetPrecisionSetting must store first.
' AllClear is a separate pass that empties the text shown above toleranced dimensions.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports SolidWorks.Interop.swconst

''' <summary>
''' Much of this module relies on Option Strict Off: tolValVar is indexed late-bound, and Double
''' values flow into String columns and string functions without explicit conversion.
''' </summary>
Friend Module mKosa
    ' ; SolidWorks
    Public swActiveDoc As SolidWorks.Interop.sldworks.ModelDoc2
    ''' <summary>
    ''' Reset to Nothing together with swActiveDoc at the end of KosaSet.
    ''' </summary>
    Public g_DisplayDimObj As SolidWorks.Interop.sldworks.DisplayDimension
    Public g_DimObj As SolidWorks.Interop.sldworks.Dimension

    ''' <summary>
    ''' Filled by GetPrecisionSetting and read by ZeroAwaseDim_new when a dimension's own precision
    ''' is -2 (follow the document). The tolerance default may itself be -3 (follow the value
    ''' precision), in which case it resolves through ds_DimPrecision.
    ''' </summary>
    Private ds_DimPrecision As Integer        '寸法精度
    Private ds_TolPrecision As Integer        '公差精度
    Private ds_AngularDecimalPlaces As Integer'角度単位精度

    '##################################################
    '  処理名: ChgDimKSbret()
    '  機能名: 公差率適用モデルへ変換する公差の確認
    '##################################################
    Public Function ChgDimKSbret(ByVal SelMgrObj As SolidWorks.Interop.sldworks.SelectionMgr, ByVal ObjNo As Short) As Boolean
        ' Returns True only when the selection at ObjNo is a display dimension whose model
        ' dimension is not a reference, not read-only and not driven, and whose tolerance is
        ' bilateral, fit, fit with tolerance or symmetric. KosaSet calls it for each selection
        ' index from 1 upward.
        Dim DispDimObj As SolidWorks.Interop.sldworks.DisplayDimension
        Dim DimObj As SolidWorks.Interop.sldworks.Dimension

        '寸法以外の場合
        If SelMgrObj.GetSelectedObjectType2(ObjNo) <> 14 Then
            Return False
        End If

        ' Once the type check passes, the object is used as a DisplayDimension, and GetDimension
        ' reaches the model dimension that holds the reference, read-only, driven and tolerance
        ' state.
        DispDimObj = SelMgrObj.GetSelectedObject4(ObjNo)
        '基準寸法か判定
        DimObj = DispDimObj.GetDimension
        '参照寸法なら
        If DimObj.IsReference Then
            Return False
        End If
        'ReadOnly（ライブラリ部品内等）
        If DimObj.ReadOnly Then
            Return False
        End If

        '被駆動寸法は許容差処理なし
        If DimObj.DrivenState = swDrivenState_e.swDriven Then
            Return False
        End If

        '「基本、許容差、はめ合い許容差」 or「はめ合い許容差のみ」以外なら
        Select Case DimObj.GetToleranceType
            Case swTolType_e.swTolBILAT, swTolType_e.swTolFIT, swTolType_e.swTolFITWITHTOL, swTolType_e.swTolSYMMETRIC
                Return True
            Case Else
                Return False
        End Select
    End Function

    '##################################################
    '  処理名: ChangeDimValtoSK()
    '  機能名: 寸法の許容差の値を公差率適用モデル
    '##################################################
    Public Function ChangeDimValtoSK(ByVal swPartDoc As SolidWorks.Interop.sldworks.ModelDoc2, _
                                     ByVal DisplayDimObj As SolidWorks.Interop.sldworks.DisplayDimension, _
                                     ByVal ConfBSNameStr As String, _
                                     ByVal ConfKSNameStr As String) As Double
        ' Copies the system value that the dimension has in the base configuration into the
        ' current configuration, clears the text above the dimension and returns the copied value.
        Dim DimObj As SolidWorks.Interop.sldworks.Dimension
        Dim dimNewVal As Double

        DimObj = DisplayDimObj.GetDimension
        dimNewVal = DimObj.GetSystemValue2(ConfBSNameStr)

        ' The InThisConfiguration option limits the write to the active configuration, so the
        ' value stored in the base configuration stays as it was.
        DimObj.SetSystemValue3(dimNewVal, swSetValueInConfiguration_e.swSetValue_InThisConfiguration, Nothing)  'New Value
        DisplayDimObj.SetText(swDimensionTextParts_e.swDimensionTextCalloutAbove, "")  'クリア
        ChangeDimValtoSK = dimNewVal
    End Function

    '##################################################
    '  処理名: ChangeDimValtoMKS
    '  機能名: 寸法の許容差の値を公差率適用モデル
    '##################################################
    Public Function ChangeDimValtoMKS(ByVal swPartDoc As SolidWorks.Interop.sldworks.ModelDoc2, _
                                      ByVal DisplayDimObj As SolidWorks.Interop.sldworks.DisplayDimension, _
                                      ByVal ConfBSNameStr As String, _
                                      ByVal ConfKSNameStr As String, _
                                      ByVal HizyuDbl As Double, _
                                      ByVal tolValVar As Object) As Double
        ' Computes one dimension's rate-model value. The base-configuration value is moved by
        ' DimValKirisage to the lower limit plus HizyuDbl times the band width. Display precision
        ' is then widened and the tolerance rewritten from tolValVar, which holds the lower and
        ' upper limits in system units. The new value is only returned, not written to the
        ' dimension; Sunpo_Syutoku shows it in its list.
        Dim DimObj As SolidWorks.Interop.sldworks.Dimension
        Dim dimRanKSVal As Double

        DimObj = DisplayDimObj.GetDimension
        Dim dimBSVal As Double = DimObj.GetSystemValue2(ConfBSNameStr)
        ' A zero base value is treated as missing and replaced by the value from the rate-model
        ' configuration.
        If dimBSVal = 0 Then
            dimBSVal = DimObj.GetSystemValue2(ConfKSNameStr)
        End If

        Dim dimType As Integer
        '寸法の種類、単位の取得
        dimType = DisplayDimObj.GetType

        ' Document units and the dimension's own units matter to DimValKirisage only for choosing
        ' its angular truncation branch.
        Dim units As Integer = swPartDoc.Extension.GetUserPreferenceInteger(51, 0)
        ' KetaInt 8, passed below, makes DimValKirisage round non-angular values at 10^9, that is,
        ' to nine decimals of a millimetre.
        Dim intUnits As Integer = DisplayDimObj.GetUnits '単位

        '新寸法
        dimRanKSVal = DimValKirisage(dimBSVal, tolValVar(0), tolValVar(1), 8, HizyuDbl, dimType, units, intUnits)    ' (Toleranceではなく、必ずPrecisionをMaxに設定する)

        'Zero合わせ
        ZeroAwaseDim_new(dimRanKSVal, DisplayDimObj, DimObj.GetToleranceValues, True)

        ' This runs after ZeroAwaseDim_new has sized precision from the tolerance values read
        ' before this write; only then is the tolerance replaced by tolValVar's lower and upper
        ' values.
        DimObj.SetToleranceValues(tolValVar(0), tolValVar(1))
        ChangeDimValtoMKS = dimRanKSVal
    End Function

    '##################################################
    '  処理名: DimValKirisage()
    '  機能名: 寸法値を切上
    '##################################################
    Public Function DimValKirisage(ByVal DimValDbl As Double, _
                                   ByVal TolVal0Dbl As Double, _
                                   ByVal TolVal1Dbl As Double, _
                                   ByVal KetaInt As Integer, _
                                   ByVal HizyuDbl As Double, _
                                   ByVal DimType As Integer, _
                                   ByVal intDocUnits As Integer, _
                                   ByVal intUnits As Integer) As Double
        ' Returns the lower limit plus HizyuDbl times the tolerance band, in system units. The
        ' lower limit and the band are scaled by 1000 (metres to millimetres for lengths), added,
        ' scaled by 10^(KetaInt+1), cut to an integer and scaled back. Example: a 10 mm dimension
        ' (0.01) with tolerances -0.00005 and +0.00005 and HizyuDbl 0.5 gives tmp1 9.95 and band
        ' share 0.05, so the sum is 10.0 and the result 0.01.
        Dim tmp1Dbl As Double, tmp2Dbl As Double
        Dim TKosaDbl As Double
        Dim WKosaDbl As Double
        Dim tmp3Str As String
        Dim tmp4Str As String
        Dim tmp5Str As String
        Dim txtCount1 As Integer = 0
        '最小値
        tmp1Dbl = (DimValDbl + TolVal0Dbl) * 1000
        '上下許容差の差分
        tmp2Dbl = TolVal1Dbl - TolVal0Dbl
        '上下許容差の差分の指定比率
        tmp2Dbl = tmp2Dbl * 1000 / 100 * (HizyuDbl * 100)

        TKosaDbl = tmp1Dbl + tmp2Dbl
        WKosaDbl = TKosaDbl * (10 ^ (KetaInt + 1))
        tmp3Str = ""
        tmp4Str = ""
        tmp5Str = ""

        ' 角度単位の寸法以外は任意の桁数まで考慮
        If (DimType = swDimensionType_e.swAngularDimension AndAlso intDocUnits = 2 AndAlso intUnits = -1) OrElse (DimType = swDimensionType_e.swAngularDimension AndAlso intUnits = 2) Then
            tmp3Str = VB.Mid(WKosaDbl, VB.InStr(WKosaDbl, ".") + 1)
            txtCount1 = WKosaDbl.ToString.IndexOf(".") - 1

            For i As Integer = 0 To txtCount1
                If WKosaDbl.ToString.Chars(txtCount1) <> "0" Then
                    Exit For
                Else
                    tmp5Str = tmp5Str & "0"
                    txtCount1 = txtCount1 - 1
                End If
            Next
        Else
            ' Other dimensions round half up. With KetaInt 8, 10.0000000004 mm becomes
            ' 10000000000.4; adding 0.5 and taking Int gives 10000000000, which scales back to 10
            ' mm.
            WKosaDbl = WKosaDbl + 0.5
        End If

        WKosaDbl = Int(WKosaDbl)
        WKosaDbl = WKosaDbl / (10 ^ (KetaInt + 1))
        ' Dividing by 1000 turns millimetres back into system units.
        WKosaDbl = WKosaDbl / 1000

        ' Only the angular branch fills tmp3Str. Its digits are appended to the text of the
        ' truncated result and parsed back, and the parsed value is kept only when the joined text
        ' is numeric.
        If tmp3Str <> "" Then
            If tmp5Str <> "" Then
                tmp4Str = WKosaDbl.ToString & tmp5Str & tmp3Str
            Else
                tmp4Str = WKosaDbl.ToString & tmp3Str
            End If
            If IsNumeric(tmp4Str) Then
                WKosaDbl = CDbl(tmp4Str)
            End If
        End If

        Return WKosaDbl
    End Function

    '##################################################
    '  処理名: ChangeAglDim()
    '  機能名: 小数点の単位を入れ替える()
    '##################################################
    Public Function ChangeAglDim(ByVal DimValDbl As Double, ByVal KetaInt As Short) As Double
        ' Converts radians to degrees, rounded half up to KetaInt+1 decimals. Example: 1 rad with
        ' KetaInt 1 gives 57.2957795 * 100 = 5729.578; adding 0.5 and taking Int gives 5730,
        ' returned as 57.3.
        Return (Int((DimValDbl * 180 / 3.14159265358979 * (10 ^ (KetaInt + 1))) + 0.5) / (10 ^ (KetaInt + 1)))
    End Function
    ''' <summary>
    ''' Inverse of ChangeAglDim, from degrees to radians with the same rounding. Example: 30 degrees
    ''' with KetaInt 8 gives 523598775.6 + 0.5, cut to 523598776, returned as 0.523598776.
    ''' </summary>
    Public Function ChangeDimAgl(ByVal DimValDbl As Double, ByVal KetaInt As Short) As Double
        Return (Int((DimValDbl * 3.14159265358979 / 180 * (10 ^ (KetaInt + 1))) + 0.5) / (10 ^ (KetaInt + 1)))
    End Function

    ''' <summary>
    ''' Sets display precision from the tolerance precision p alone. It checks whether the value
    ''' times 1000 times 10^p has a fraction of about 0.1 or more, that is, whether Int of it plus
    ''' 0.9 differs from Int of it. Example with p = 2: 0.0125 gives 1250.0, so value and tolerance
    ''' precision both become 2 and True is returned. 0.012345 gives 1234.5, so primary and
    ''' alternate value precision rise by one and False is returned.
    ''' </summary>
    Public Function ZeroAwaseDim(ByVal DimValDbl As Double, ByVal DisplayDimObj As SolidWorks.Interop.sldworks.DisplayDimension) As Boolean

        Dim swPrimaryPrecision As Integer '寸法の小数点位置
        Dim swPrimaryTolPrecision As Integer '公差の小数点位置

        swPrimaryTolPrecision = DisplayDimObj.GetPrimaryTolPrecision

        ' Value precision is the tolerance precision, so both end up equal.
        swPrimaryPrecision = swPrimaryTolPrecision

        Dim swAltPre As Integer = DisplayDimObj.GetAlternatePrecision
        Dim swAltTolPre As Integer = DisplayDimObj.GetAlternateTolPrecision

        Dim tmpA, tmpB As Double
        tmpA = DimValDbl * 1000 * (10 ^ swPrimaryTolPrecision)
        tmpB = Int(tmpA)    '少数点を含めて返す
        If tmpB = Int(tmpA + 0.9) Then
            '小数点が出ない場合

            'Zeroをあわせる
            DisplayDimObj.SetPrecision(False, swPrimaryTolPrecision, swAltPre, swPrimaryPrecision, swAltTolPre)
            Return True
        Else
            '小数点があらわれた場合
            '1つ小数点を増やす
            DisplayDimObj.SetPrecision(False, swPrimaryPrecision + 1, swAltPre + 1, swPrimaryPrecision, swAltTolPre)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Raises display precision so that the value and the limits in disMaxMin, all in system units,
    ''' can be shown. Each required digit count is compared with the dimension's current setting,
    ''' the larger one is written, and both alternate precisions are kept. A current setting of -2
    ''' resolves to ds_DimPrecision or ds_TolPrecision, and a tolerance setting of -3 resolves to
    ''' the value precision.
    ''' </summary>
    Public Function ZeroAwaseDim_new(ByVal DimValDbl As Double, ByVal DisplayDimObj As SolidWorks.Interop.sldworks.DisplayDimension, ByVal disMaxMin() As Double, ByVal ChangeAngle As Boolean) As Boolean

        Dim swPrimaryPrecision As Integer   '寸法の小数点位置
        Dim swPrimaryTolPrecision As Integer  '公差の小数点位置

        If DisplayDimObj.GetType <> swDimensionType_e.swAngularDimension Then
            ' For non-angular dimensions, GetLength counts decimals in millimetres, and the
            ' tolerance needs as many as the longer of the two limits. Example: 0.012345 needs 3,
            ' while limits -0.00005 and 0.0001 need 2 and 1, so the tolerance needs 2.
            swPrimaryPrecision = GetLength(DimValDbl)

            swPrimaryTolPrecision = GetLength(disMaxMin(0))
            If swPrimaryTolPrecision < GetLength(disMaxMin(1)) Then
                swPrimaryTolPrecision = GetLength(disMaxMin(1))
            End If
        Else
            ' 公差の小数点位置
            Dim tmpIntDimPc As Integer
            ' This resolves the precision used to round the angle: -3 follows the value precision,
            ' and -2 follows the document tolerance default, which may itself point to the
            ' document value precision.
            If DisplayDimObj.GetPrimaryTolPrecision2 = -3 Then
                If DisplayDimObj.GetPrimaryPrecision2 = -2 Then
                    tmpIntDimPc = ds_DimPrecision
                Else
                    tmpIntDimPc = DisplayDimObj.GetPrimaryPrecision2
                End If
            ElseIf DisplayDimObj.GetPrimaryTolPrecision2 = -2 Then
                If ds_TolPrecision = -3 Then
                    tmpIntDimPc = ds_DimPrecision
                ElseIf ds_TolPrecision = -2 Then
                    Debugger.Break()
                Else
                    tmpIntDimPc = ds_TolPrecision
                End If
            Else
                tmpIntDimPc = DisplayDimObj.GetPrimaryTolPrecision2
            End If

            ' The angle is counted in degrees rounded to tmpIntDimPc+1 decimals; dividing by 1000
            ' cancels the scaling inside GetLength.
            swPrimaryPrecision = GetLength(ChangeAglDim(DimValDbl, tmpIntDimPc) / 1000)

            'Zero合わせ
            If ChangeAngle Then
                ' With ChangeAngle, the limits are radians and are converted to degrees rounded to
                ' 9 decimals before counting, so that digits from the radian form do not inflate
                ' the count.
                swPrimaryTolPrecision = GetLength(ChangeAglDim(disMaxMin(0) / 1000, 8))
                If swPrimaryTolPrecision < GetLength(ChangeAglDim(disMaxMin(1) / 1000, 8)) Then
                    swPrimaryTolPrecision = GetLength(ChangeAglDim(disMaxMin(1) / 1000, 8))
                End If
            Else
                swPrimaryTolPrecision = GetLength(disMaxMin(0))
                If swPrimaryTolPrecision < GetLength(disMaxMin(1)) Then
                    swPrimaryTolPrecision = GetLength(disMaxMin(1))
                End If
                ' Without conversion, the limits are counted as given, and the value precision is
                ' set two above the tolerance precision, replacing the count taken from the degree
                ' value.
                swPrimaryPrecision = swPrimaryTolPrecision + 2
            End If
        End If

        Dim swNewPrimaryPrecision As Integer
        Dim swNewPrimaryTolPrecision As Integer

        swNewPrimaryPrecision = swPrimaryPrecision
        swNewPrimaryTolPrecision = swPrimaryPrecision

        Dim swPrimaryPrecision2 As Integer '*** 元寸法精度
        If DisplayDimObj.GetPrimaryPrecision2 = -2 Then
            swPrimaryPrecision2 = ds_DimPrecision
        Else
            swPrimaryPrecision2 = DisplayDimObj.GetPrimaryPrecision2
        End If

        ' Keeps the larger of the required and current value precision. Example: required 3
        ' against current 2 gives 3, while required 1 against current 2 keeps 2.
        If swPrimaryPrecision > swPrimaryPrecision2 Then
            swNewPrimaryPrecision = swPrimaryPrecision
        Else
            swNewPrimaryPrecision = swPrimaryPrecision2
        End If

        Dim swPrimaryTolPrecision2 As Integer = swNewPrimaryTolPrecision '*** 元公差精度
        ' A tolerance setting of -3 follows the value precision, so it takes the raised value
        ' precision from above, not the current one.
        If DisplayDimObj.GetPrimaryTolPrecision2 = -3 Then
            swPrimaryTolPrecision2 = swNewPrimaryPrecision
        ElseIf DisplayDimObj.GetPrimaryTolPrecision2 = -2 Then
            If ds_TolPrecision = -3 Then
                swPrimaryTolPrecision2 = ds_DimPrecision
            ElseIf ds_TolPrecision = -2 Then
                Debugger.Break()
            Else
                swPrimaryTolPrecision2 = ds_TolPrecision
            End If
        Else
            swPrimaryTolPrecision2 = DisplayDimObj.GetPrimaryTolPrecision2
        End If

        If swPrimaryTolPrecision > swPrimaryTolPrecision2 Then
            swNewPrimaryTolPrecision = swPrimaryTolPrecision
        Else
            swNewPrimaryTolPrecision = swPrimaryTolPrecision2
        End If

        Dim swAltPrecision2 As Integer '代替単位の数値精度
        Dim swAltTolPrecision2 As Integer '代替単位の公差精度

        swAltPrecision2 = DisplayDimObj.GetAlternatePrecision2
        swAltTolPrecision2 = DisplayDimObj.GetAlternateTolPrecision2

        ' Arguments go in the order primary value, alternate value, primary tolerance, alternate
        ' tolerance; the alternate pair is written back as read, so only the primary precisions
        ' change.
        DisplayDimObj.SetPrecision3(swNewPrimaryPrecision, swAltPrecision2, swNewPrimaryTolPrecision, swAltTolPrecision2)

        Return True
    End Function

    ''' <summary>
    ''' 小数点以下の桁数を返す
    ''' </summary>
    Private Function GetLength(ByVal pValue As Double) As Integer
        ' Counts the significant decimals of pValue*1000 (millimetres when pValue is in metres),
        ' up to the eight that F8 keeps. Trailing zeros are stripped one character at a time, and
        ' the count includes the last nonzero digit. Example: 0.012345 formats as 12.34500000;
        ' stripping stops at the 5, leaving 34, so 3 is returned.
        If pValue = 0 Then Return 0
        Dim tmpStr() As String = (pValue * 1000).ToString("F8").Split(".")
        ' A zero or all-zero fraction returns 0 here, which also ensures that the loop below meets
        ' a nonzero digit before the string runs out.
        If tmpStr(1).Replace("0", "") = "" Then Return 0
        Dim tmpEnd As String = tmpStr(1).Substring(tmpStr(1).Length - 1, 1)
        tmpStr(1) = tmpStr(1).Substring(0, tmpStr(1).Length - 1)
        While CDbl(tmpEnd) = 0
            tmpEnd = tmpStr(1).Substring(tmpStr(1).Length - 1, 1)
            tmpStr(1) = tmpStr(1).Substring(0, tmpStr(1).Length - 1)
        End While
        Return tmpStr(1).Length + 1
    End Function

    ''' <summary>
    ''' 寸法値の小数点の桁数を取得
    ''' </summary>
    Public Function GetPrecision(ByVal DisplayDimObj As SolidWorks.Interop.sldworks.DisplayDimension) As Integer()
        ' Snapshot in the order primary value, alternate value, primary tolerance, alternate
        ' tolerance, with the -2 and -3 codes left unresolved.
        Return {DisplayDimObj.GetPrimaryPrecision2, DisplayDimObj.GetAlternatePrecision2, DisplayDimObj.GetPrimaryTolPrecision2, DisplayDimObj.GetAlternateTolPrecision2}
    End Function

    ''' <summary>
    ''' 寸法値の小数点の桁数をセット
    ''' </summary>
    Public Sub SetPrecision(ByVal DisplayDimObj As SolidWorks.Interop.sldworks.DisplayDimension, ByVal Precision() As Integer)
        ' Writes element 0 to both value precisions and element 2 to both tolerance precisions;
        ' elements 1 and 3 are not read.
        DisplayDimObj.SetPrecision3(Precision(0), Precision(0), Precision(2), Precision(2))
    End Sub

    Public Sub Sunpo_Syutoku()
        ' Adds one row per qualifying display dimension of the base configuration to a new
        ' ToleranceConfigForm: name, tolerance label, nominal, upper, lower, rate in percent and
        ' rate-model value. It needs swActiveDoc and the g_Hensu configuration names set by
        ' KosaSet. Afterwards it shows the rate-model configuration and rebuilds, then either
        ' opens the form modally or, if a rate fell outside 0..1, reports that dimension instead.
        Dim swModelDoc As SolidWorks.Interop.sldworks.ModelDoc2 = Ckit.swApplication.ActiveDoc
        Dim swDispDim As SolidWorks.Interop.sldworks.DisplayDimension
        Dim swDim As SolidWorks.Interop.sldworks.Dimension
        Dim swFtr As SolidWorks.Interop.sldworks.Feature

        Dim swSwTol As SolidWorks.Interop.sldworks.IDimensionTolerance
        Dim strDimName As String
        Dim decDimVal As Decimal
        Dim BSConfNameStr As String
        Dim strTolTyp As String = ""
        Dim dblTolUp As Double
        Dim dblTolDn As Double
        Dim KosaOverFg As Boolean
        Dim sform As New ToleranceConfigForm

        Dim c As Integer = 0
        Dim KSConfNameStr As String

        '--チェックした寸法名称を表示する

        GetPrecisionSetting()

        '表示関連を全てON
        g_Hensu.g_DispAnn = swModelDoc.GetUserPreferenceToggle(31)
        ' The previous states of toggles 31 and 32 are stored in g_Hensu before both are switched
        ' on. GetPrecisionSetting, called above, must run before any call to ChangeDimValtoMKS,
        ' because ZeroAwaseDim_new reads the defaults it stores.
        g_Hensu.g_DispDim = swModelDoc.GetUserPreferenceToggle(32)
        swModelDoc.SetUserPreferenceToggle(31, True)
        swModelDoc.SetUserPreferenceToggle(32, True)

        swFtr = swModelDoc.IFirstFeature
        KosaOverFg = False
        Dim cnt As Integer
        Dim findFg As Boolean

        '公差率適用モデルを一番下に配置必要なし

        KSConfNameStr = g_Hensu.g_ConfKSNameStr
        BSConfNameStr = g_Hensu.g_ConfBSNameStr
        ' Showing the base configuration makes it the active one, so GetActiveConfiguration below
        ' returns it and angular values are read from the base.
        swActiveDoc.ShowConfiguration2(BSConfNameStr)

        Do Until swFtr Is Nothing
            swDispDim = swFtr.GetFirstDisplayDimension
            Do Until swDispDim Is Nothing
                swDim = swDispDim.GetDimension

                strDimName = swDim.FullName
                swSwTol = swDim.Tolerance

                '既に存在する場合は次へ
                cnt = sform.ListView1.Items.Count
                findFg = False
                ' Rows stay unique by FullName: column 0 of every existing row is compared, and a
                ' name that is already listed is skipped.
                For c = 0 To cnt - 1
                    If sform.ListView1.Items.Item(c).SubItems(0).Text = strDimName Then
                        findFg = True
                        Exit For
                    End If
                Next

                ' Only driving, writable dimensions with some tolerance type get a row; all others
                ' go straight to the advance at the end of the inner loop.
                If findFg = False AndAlso swDim.DrivenState = swDrivenState_e.swDriving AndAlso (swSwTol.Type <> swTolType_e.swTolNONE And swDim.ReadOnly = False) Then
                    strDimName = swDim.FullName
                    ' Lengths are converted from system units to millimetres, and a zero base
                    ' value falls back to swDim.Value.
                    decDimVal = swDim.GetSystemValue2(BSConfNameStr) * 1000
                    If decDimVal = 0 Then
                        decDimVal = swDim.Value
                    End If
                    Dim strDimVal As String

                    If swDispDim.GetType = swDimensionType_e.swAngularDimension Then
                        '角度のデータの場合,苦の　BSと取得
                        Dim swConfig As SolidWorks.Interop.sldworks.Configuration
                        swConfig = swModelDoc.GetActiveConfiguration

                        Dim pre As Integer
                        Dim tolpre As Integer
                        ' Angular precision codes are resolved here, not through the ds_ fields:
                        ' -2 takes document setting 52, and a tolerance setting of -3 takes the
                        ' resolved value precision.
                        pre = swDispDim.GetPrimaryPrecision2
                        tolpre = swDispDim.GetPrimaryTolPrecision2    '公差の精度

                        If pre = -2 Then '-2:は文書の精度設定と同じ
                            pre = swModelDoc.Extension.GetUserPreferenceInteger(52, 0)
                        End If

                        If tolpre = -3 Then '-3:は寸法の精度と同じ
                            tolpre = pre
                        ElseIf tolpre = -2 Then
                            tolpre = swModelDoc.Extension.GetUserPreferenceInteger(52, 0)
                        End If

                        Dim ktAngle As Double
                        ' Example: 0.5235987756 rad with pre 2 becomes 30.0 degrees, rounded to 3
                        ' decimals.
                        ktAngle = ChangeAglDim(swDim.GetSystemValue2(swConfig.Name), pre)

                        ' A zero degree value falls back to the rate-model configuration only when
                        ' the unrounded system value is also zero.
                        If ktAngle = 0 Then
                            If swDim.GetSystemValue2(swConfig.Name) = 0 Then
                                strDimVal = swDim.GetSystemValue2(KSConfNameStr)
                                strDimVal = ChangeAglDim(CDbl(strDimVal), pre)
                            End If
                        Else
                            strDimVal = ktAngle.ToString
                        End If

                        ' For a symmetric tolerance, the lower limit is taken as the negative of
                        ' the maximum value.
                        If swSwTol.Type = swTolType_e.swTolSYMMETRIC Then
                            dblTolUp = ChangeAglDim(swSwTol.GetMaxValue, tolpre)
                            dblTolDn = -1 * ChangeAglDim(swSwTol.GetMaxValue, tolpre)
                        Else
                            dblTolUp = ChangeAglDim(swSwTol.GetMaxValue, tolpre)
                            dblTolDn = ChangeAglDim(swSwTol.GetMinValue, tolpre)
                        End If
                    Else

                        ' Non-angular rows show the value and limits in millimetres, scaled by
                        ' 1000.
                        strDimVal = decDimVal
                        If swSwTol.Type = swTolType_e.swTolSYMMETRIC Then
                            dblTolUp = swSwTol.GetMaxValue * 1000
                            dblTolDn = -1 * swSwTol.GetMaxValue * 1000
                        Else
                            dblTolUp = swSwTol.GetMaxValue * 1000
                            dblTolDn = swSwTol.GetMinValue * 1000
                        End If
                    End If

                    Select Case swSwTol.Type
                        Case swTolType_e.swTolBILAT
                            strTolTyp = "上下寸法許容差"
                        Case swTolType_e.swTolSYMMETRIC
                            strTolTyp = "普通許容差"
                        Case swTolType_e.swTolFIT
                            strTolTyp = "はめあい公差"
                        Case swTolType_e.swTolFITWITHTOL
                            strTolTyp = "はめあい(公差のみ)"
                        Case Else
                            ' Continue Do skips the advance at the bottom of the loop, so the next
                            ' display dimension has to be fetched here; otherwise the same
                            ' dimension would come up again and again.
                            swDispDim = swFtr.GetNextDisplayDimension(swDispDim)
                            Continue Do
                    End Select

                    Dim array1(1) As Double
                    KSConfNameStr = g_Hensu.g_ConfKSNameStr

                    Dim kosa As Double
                    Dim kosa0 As Double

                    ' A zero rate-model value is taken as having no value yet; the rate is then
                    ' the mid-band 0.5, and ChangeDimValtoMKS computes the value below.
                    kosa0 = swDim.GetSystemValue2(KSConfNameStr) * 1000

                    If kosa0 = 0 Then
                        kosa = 0.5
                    Else
                        If swDispDim.GetType = swDimensionType_e.swAngularDimension Then
                            Dim tmp As Integer
                            ' For angles, kosa0 is radians times 1000. ChangeAglDim turns it into
                            ' degrees times 1000, and the division by 1000 leaves degrees,
                            ' matching strDimVal and the limits.
                            tmp = swDispDim.GetPrimaryTolPrecision
                            '公差の小数点位置
                            kosa0 = ChangeAglDim(kosa0, tmp) / 1000
                        End If

                        ' GetKosa returns hundredths of a percent, so the two divisions by 100
                        ' give a fraction in which 0 is the lower limit and 1 the upper.
                        kosa = GetKosa(kosa0, CDbl(strDimVal), dblTolDn, dblTolUp) / 100 / 100


                        ' A value outside its band stops the whole scan. KosaOverFg makes the outer
                        ' loop exit too, and the message names this dimension.
                        If kosa > 1 Or kosa < 0 Then
                            KosaOverFg = True
                            Exit Do
                        End If
                    End If

                    ' array1 holds the limits in system units (metres or radians), for
                    ' ChangeDimValtoMKS and for angular columns 9 and 10.
                    If swSwTol.Type = swTolType_e.swTolSYMMETRIC Then
                        array1(0) = -1 * swSwTol.GetMaxValue
                        array1(1) = swSwTol.GetMaxValue
                    Else
                        array1(0) = swSwTol.GetMinValue
                        array1(1) = swSwTol.GetMaxValue
                    End If

                    Dim KSMaster As Double

                    Dim arr1(3) As Integer

                    ' Precision is captured before ChangeDimValtoMKS changes it through
                    ' ZeroAwaseDim_new, so the row's Tag keeps the original settings.
                    arr1 = GetPrecision(swDispDim)

                    ' Without a rate-model value, the mid-band value is computed. Otherwise kosa0
                    ' is reused, giving metres for lengths and degrees/1000 for angles, and column
                    ' 6 multiplies it back by 1000.
                    If kosa0 = 0 Then
                        KSMaster = ChangeDimValtoMKS(swActiveDoc, swDispDim, BSConfNameStr, KSConfNameStr, kosa, array1)
                    Else
                        KSMaster = kosa0 / 1000
                    End If

                    '########################################################################
                    Dim tmpTPre As Integer
                    Dim tmpTol0Str As String
                    Dim tmpTol1Str As String

                    ' Double.ToString switches to exponent form for small values, so those are
                    ' reformatted with exactly their significant decimals. Example: 0.00001 prints
                    ' as 1E-05, GetLength(0.00001/1000) returns 5, and F5 gives 0.00001.
                    If dblTolUp.ToString.Contains("E") Then
                        tmpTPre = GetLength(CDbl(dblTolUp.ToString("F8")) / 1000)
                        tmpTol0Str = dblTolUp.ToString("F" & tmpTPre.ToString)
                    Else
                        tmpTol0Str = dblTolUp.ToString
                    End If

                    If dblTolDn.ToString.Contains("E") Then
                        tmpTPre = GetLength(CDbl(dblTolDn.ToString("F8")) / 1000)
                        tmpTol1Str = dblTolDn.ToString("F" & tmpTPre.ToString)
                    Else
                        tmpTol1Str = dblTolDn.ToString
                    End If

                    '########################################################################
                    '####################################################################
                    Dim gridArray() As String = {strDimName, strTolTyp, strDimVal, tmpTol0Str, tmpTol1Str, kosa * 100, KSMaster * 1000}
                    '####################################################################
                    Dim tmpDocUnits As Integer
                    ' gridArray so far holds columns 0 name, 1 tolerance label, 2 nominal, 3
                    ' upper, 4 lower, 5 rate in percent and 6 rate-model value.
                    Dim tmpUnits As Integer
                    tmpDocUnits = swActiveDoc.Extension.GetUserPreferenceInteger(51, 0)
                    tmpUnits = swDispDim.GetUnits

                    If swDispDim.GetType = swDimensionType_e.swAngularDimension Then
                        ' 寸法の小数点位置
                        Dim tmpIntDimPc As Integer
                        ' The angular display and column 8 use the primary value precision.
                        tmpIntDimPc = swDispDim.GetPrimaryPrecision

                        If kosa0 = 0 Then
                            ' Here KSMaster is radians from ChangeDimValtoMKS, shown in degrees
                            ' rounded to tmpIntDimPc+2 decimals.
                            gridArray(6) = ChangeAglDim(KSMaster, tmpIntDimPc + 1)
                        Else
                            gridArray(6) = KSMaster * 1000
                        End If

                        ' Angular rows add the rate-model value in radians, a
                        ' "type,docUnits,units,precision" string, and the lower and upper limits
                        ' in system units.
                        ReDim Preserve gridArray(10)
                        gridArray(7) = If(kosa0 = 0, KSMaster, ChangeDimAgl(KSMaster * 1000, 8))

                        gridArray(8) = String.Format("{0},{1},{2},{3}", swDispDim.GetType.ToString, tmpDocUnits, tmpUnits, tmpIntDimPc)
                        gridArray(9) = array1(0)
                        gridArray(10) = array1(1)

                    Else
                        ' Non-angular rows end at column 8, the numeric dimension type, and leave
                        ' column 7 unset.
                        ReDim Preserve gridArray(8)
                        gridArray(8) = swDispDim.GetType.ToString
                    End If

                    ' Both limits zero means there is no band, so the rate column shows a dash
                    ' instead of the 50 that the mid-band rules would give.
                    If dblTolUp = 0 And dblTolDn = 0 Then
                        gridArray(5) = "-"
                    End If

                    sform.ListView1.Items.Add(New System.Windows.Forms.ListViewItem(gridArray))
                    sform.ListView1.Items.Item(sform.ListView1.Items.Count - 1).Tag = arr1

                End If

                swDispDim = swFtr.GetNextDisplayDimension(swDispDim)
            Loop
            If KosaOverFg = True Then
                Exit Do
            End If

            swFtr = swFtr.GetNextFeature
        Loop

        ' The switch to the rate-model configuration and the rebuild happen whether or not the
        ' scan was stopped early.
        swActiveDoc.ShowConfiguration2(KSConfNameStr)
        swActiveDoc.EditRebuild3()
        If KosaOverFg = False Then

            ' ShowDialog blocks until the form closes, and the form is disposed on both paths.
            sform.ShowDialog()
        Else
            MsgBox(strDimName & vbCrLf & "の公差率が0~100の範囲を超えているため起動できません", MsgBoxStyle.Critical, "公差率適用モデル作成ツール")
        End If
        sform.Dispose()
    End Sub

    ''' <summary>
    ''' 寸法値の小数点の桁数を取得
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetPrecisionSetting()
        ' Reads the document defaults into the module fields; ZeroAwaseDim_new uses
        ' ds_DimPrecision and ds_TolPrecision when a dimension's own setting is -2.
        ds_DimPrecision = swActiveDoc.Extension.GetUserPreferenceInteger(24, 200)
        ds_TolPrecision = swActiveDoc.Extension.GetUserPreferenceInteger(25, 200)
        ds_AngularDecimalPlaces = swActiveDoc.Extension.GetUserPreferenceInteger(52, 0)
    End Sub

    Private Function GetKosa(ByVal pValue As Double, ByVal pSetValue As Double, ByVal pMin As Double, ByVal pMax As Double) As Integer
        ' Gives the rate in hundredths of a percent, rounded to Integer: value 10.02, nominal 10,
        ' limits -0.05/+0.05 gives (10.02 - 9.95) / 0.1 * 10000 = 7000. The caller divides by
        ' 10000 to get 0.7. A zero-width band (pMax = pMin) has no rate and is taken as mid-band.
        If pMax = pMin Then Return 5000
        ' The Integer return rounds the result, so rates move in steps of 0.0001 after the
        ' caller's division.
        Return (pValue - (pSetValue + pMin)) / (pMax - pMin) * 100 * 100
    End Function

    Public Sub KosaSet()
        ' Entry point. It derives the base and rate-model configuration names from the active
        ' configuration's name, stores them in g_Hensu, and runs Sunpo_Syutoku when no selected
        ' item passes ChgDimKSbret. The rate-model name is the base name plus "_公差率適用モデル", and
        ' g_AddConfbret is True when the active configuration is the base.
        Dim swConfig As SolidWorks.Interop.sldworks.Configuration
        Dim PConfStr As String
        Dim KSConfNameStr As String
        Dim BSConfNameStr As String
        Dim swSelMgr As SolidWorks.Interop.sldworks.SelectionMgr
        Dim ilngCount As Short
        Dim KSNo As Short
        Dim strChg As String = ""
        Dim dblArray(2) As Double
        Dim iin As Short
        Dim StartLenStr As Short

        swActiveDoc = Ckit.swApplication.ActiveDoc
        swActiveDoc.ClearSelection2(True)       '全ての選択を解除

        '--カレントコンフィグレーション名称取得
        swConfig = swActiveDoc.GetActiveConfiguration
        ' Without an active configuration there is nothing to resolve, so no state is changed.
        If swConfig Is Nothing Then
            Exit Sub
        Else
            '現在のコンフィグ名称設定
            PConfStr = swConfig.Name
            '公差率適用コンフィグレーション名
            KSConfNameStr = PConfStr & "_公差率適用モデル"

            '公差率適用モデルが存在する場合は処理中止
            If swActiveDoc.GetConfigurationByName(KSConfNameStr) IsNot Nothing Then
                MsgBox("公差率適用モデルコンフィグレーション「" & KSConfNameStr & "」をアクティブにしてから実行してください。", MsgBoxStyle.Critical, "公差率適用モデル作成ツール")
                Exit Sub
            End If

            '基礎コンフィグ名を求める
            StartLenStr = InStrRev(PConfStr, "_公差率適用モデル")
            If StartLenStr <> 0 Then
                Dim before As String = VB.Left(PConfStr, StartLenStr - 1)
                Dim after As String = VB.Mid(PConfStr, StartLenStr)

                If swActiveDoc.GetConfigurationByName(before) Is Nothing Or after <> "_公差率適用モデル" Then
                    MsgBox("「_公差率適用モデル」が含まれないコンフィグレーションをアクティブにしてから実行してください。", MsgBoxStyle.Critical, "公差率適用モデル作成ツール")
                    Exit Sub
                End If
            End If

        End If

        g_Hensu.g_sform = False

        '一時的に選択条件の取得
        swActiveDoc = Ckit.swApplication.ActiveDoc
        swSelMgr = swActiveDoc.SelectionManager
        ilngCount = swSelMgr.GetSelectedObjectCount

        '寸法選択のチェック
        strChg = ""
        KSNo = 0
        ' ChgDimKSbret takes 1-based indices; strChg collects the qualifying indices as text such
        ' as 1_3_, and KSNo counts them.
        For iin = 1 To ilngCount
            If ChgDimKSbret(swSelMgr, iin) = True Then '寸法の場合
                'バッファに現在の位置データセット
                strChg = strChg & CStr(iin) & "_"
                KSNo = KSNo + 1
            End If
        Next iin

        'コンフィグレーション名の調査が必要に
        StartLenStr = InStrRev(PConfStr, "_公差率適用モデル")
        ' The same suffix test decides the pair: from a base configuration, the rate-model name
        ' built above is kept; from a rate-model configuration, the base is its prefix.
        If StartLenStr = 0 Then
            g_Hensu.g_AddConfbret = True    '基本コンフィグレーションの設定が無い場合
            BSConfNameStr = PConfStr
        Else
            g_Hensu.g_AddConfbret = False
            KSConfNameStr = PConfStr
            BSConfNameStr = VB.Left(PConfStr, StartLenStr - 1)     '元のコンフィグレーション＝公差率適用モデルから作成された場合
        End If

        g_Hensu.g_ConfBSNameStr = BSConfNameStr
        g_Hensu.g_ConfKSNameStr = KSConfNameStr

        ' Sunpo_Syutoku reads the names stored just above.
        If KSNo = 0 Then    '寸法がない場合
            Sunpo_Syutoku()
            g_Hensu.g_sform = True
            ' On cancel the method returns before the shared references below are released.
            If g_Hensu.g_Cancel Then
                Exit Sub
            End If
        End If

        g_DimObj = Nothing
        g_DisplayDimObj = Nothing
        swActiveDoc = Nothing
    End Sub

    ' ****************************************************
    '　関数　：AllClear
    '　機能　：公差の許容差値をクリアする 
    ' ****************************************************
    Public Sub AllClear()
        ' Empties the text above each toleranced display dimension, skipping features whose type
        ' name is ProfileFeature. It works in the base configuration, then restores the original
        ' configuration and rebuilds.
        Dim swConfig As SolidWorks.Interop.sldworks.Configuration = Nothing
        Dim PConfStr As String, BSConfNameStr As String, StartLenSig As Short

        Dim swFtr As SolidWorks.Interop.sldworks.Feature = Nothing
        Dim swDispDim As SolidWorks.Interop.sldworks.DisplayDimension = Nothing

        swActiveDoc = Ckit.swApplication.ActiveDoc

        '--カレントコンフィグレーション名称取得
        swConfig = swActiveDoc.GetActiveConfiguration
        If swConfig IsNot Nothing Then
            PConfStr = swConfig.Name
            StartLenSig = InStrRev(PConfStr, "_公差率適用モデル")
            If StartLenSig <> 0 Then
                BSConfNameStr = VB.Left(PConfStr, StartLenSig - 1) '--基準のコンフィグレーション
            Else
                BSConfNameStr = PConfStr
            End If

            '一旦、基準のコンフィグレーションをShowする
            If BSConfNameStr <> PConfStr Then
                swActiveDoc.ShowConfiguration2(BSConfNameStr)
            End If

            '全ての選択を解除
            swActiveDoc.ClearSelection2(True)

            'ツリーを走査
            swFtr = swActiveDoc.IFirstFeature
            Dim swTol As SolidWorks.Interop.sldworks.DimensionTolerance
            Dim FtrTypNameStr As String

            Do Until swFtr Is Nothing
                swDispDim = swFtr.GetFirstDisplayDimension
                Do Until swDispDim Is Nothing

                    swTol = swDispDim.GetDimension.Tolerance

                    FtrTypNameStr = swFtr.GetTypeName
                    If swTol.Type <> swTolType_e.swTolNONE _
                        And FtrTypNameStr <> "ProfileFeature" Then
                        ' Text is written only where some exists, so dimensions that are already
                        ' empty are left untouched.
                        If swDispDim.GetText(swDimensionTextParts_e.swDimensionTextCalloutAbove) <> "" Then
                            '値をクリア
                            swDispDim.SetText(swDimensionTextParts_e.swDimensionTextCalloutAbove, "")
                        End If
                    End If

                    swDispDim = swFtr.GetNextDisplayDimension(swDispDim)
                Loop
                swFtr = swFtr.GetNextFeature
            Loop

            '元に戻す
            If BSConfNameStr <> PConfStr Then
                swActiveDoc.ShowConfiguration2(PConfStr)
            End If

            swActiveDoc.EditRebuild3()
        End If
    End Sub

    ''' <summary>
    ''' Returns True for the same angular case that DimValKirisage truncates instead of rounding;
    ''' the unit codes are compared as given.
    ''' </summary>
    Private Function KiriageAngleSub(ByVal DimType As Integer, ByVal intDocUnits As Integer, ByVal intUnits As Integer) As Boolean
        '角度単位の寸法以外は任意の桁数まで考慮
        If (DimType = swDimensionType_e.swAngularDimension AndAlso intDocUnits = 2 AndAlso intUnits = -1) OrElse (DimType = swDimensionType_e.swAngularDimension AndAlso intUnits = 2) Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
