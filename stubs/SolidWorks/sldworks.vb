' A stand-in of SolidWorks, not SolidWorks itself: the members of SolidWorks.Interop.sldworks that
' WelroRen calls, working on an in-memory part read from a small text file (see Part1.txt).
Imports System.IO

Namespace SolidWorks.Interop.sldworks

    Public Class SldWorks
        ''' <summary>What AddMenuItem5 added: {"item@menu", callback method, cookie}.</summary>
        Public ReadOnly MenuItems As New List(Of Object())
        Private ReadOnly Callbacks As New Dictionary(Of Integer, Object)

        Public Property ActiveDoc As Object

        Public Sub New(PartFile As String)
            ActiveDoc = New ModelDoc2(PartFile)
        End Sub

        Public Function SetAddinCallbackInfo2(ModuleHandle As Long, AddinCallbacks As Object, Cookie As Integer) As Boolean
            Callbacks(Cookie) = AddinCallbacks
            Return True
        End Function

        ''' <summary>
        ''' DocumentType, Position, MenuEnableMethod, HintString and ImageList are ignored here, so
        ''' every item shows for any document and is always enabled, unlike SolidWorks, which uses
        ''' them.
        ''' </summary>
        Public Function AddMenuItem5(DocumentType As Integer, Cookie As Integer, MenuItem As String, Position As Integer, MenuCallback As String, MenuEnableMethod As String, HintString As String, ImageList As Object) As Integer
            MenuItems.Add({MenuItem, MenuCallback, Cookie})
            Return MenuItems.Count
        End Function

        ''' <summary>Choosing a menu item: calls its callback on the object its add-in registered.</summary>
        Public Sub RunMenuItem(Index As Integer)
            CallByName(Callbacks(MenuItems(Index)(2)), MenuItems(Index)(1), CallType.Method)
        End Sub
    End Class

    Public Class Configuration
        Public Property Name As String
    End Class

    Public Class ModelDoc2
        Friend PartName As String
        Friend ReadOnly Configs As New List(Of Configuration)
        Friend Active As Configuration
        Friend ReadOnly Features As New List(Of Feature)
        Friend ReadOnly Prefs As New Dictionary(Of Integer, Integer)
        Friend ReadOnly Toggles As New Dictionary(Of Integer, Boolean)
        Friend ReadOnly Selected As New List(Of DisplayDimension)
        Public ReadOnly Property Extension As ModelDocExtension
        Public ReadOnly Property SelectionManager As Object
        ''' <summary>Raised by the rebuild and redraw calls, so that the host can refresh its view.</summary>
        Friend Event Rebuilt()

        ''' <summary>Reads the part file: one record a line, fields split by blanks, "#" starts a comment.</summary>
        Public Sub New(PartFile As String)
            Extension = New ModelDocExtension With {.Model = Me}
            SelectionManager = New SelectionMgr With {.Model = Me}
            For Each line As String In File.ReadAllLines(PartFile)
                If line.Contains("#") Then line = line.Substring(0, line.IndexOf("#"))
                Dim f As String() = line.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If f.Length = 0 Then Continue For
                Select Case f(0)
                    Case "part" : PartName = f(1)
                    Case "config"
                        Configs.Add(New Configuration With {.Name = f(1)})
                        If Active Is Nothing Then Active = Configs(0)
                    Case "pref" : Prefs(CInt(f(1))) = CInt(f(2))
                    Case "toggle" : Toggles(CInt(f(1))) = f(2) = "1"
                    Case "feature" : Features.Add(New Feature With {.Model = Me, .Name = f(1), .TypeName = f(2)})
                    Case "dim" : Features(Features.Count - 1).Dims.Add(ReadDim(f))
                    Case Else : Throw New InvalidDataException("Unknown record: " & line)
                End Select
            Next
        End Sub

        Private Function ReadDim(f As String()) As DisplayDimension
            Dim feat As Feature = Features(Features.Count - 1)
            Dim dimObj As New Dimension With {.Model = Me, .FullName = f(1) & "@" & feat.Name & "@" & PartName, .DrivenState = 2}
            Dim disp As New DisplayDimension With {.Model = Me, .Dimension = dimObj}
            dimObj.Display = disp
            For Each field As String In f.Skip(2)
                Dim kv As String() = field.Split({"="c}, 2)
                Select Case kv(0)
                    Case "type" : disp.DimType = CInt(kv(1))
                    Case "value" : For Each c As Configuration In Configs : dimObj.Values(c.Name) = Val(kv(1)) : Next
                    Case "tol" : dimObj.Tolerance.TolType = CInt(kv(1))
                    Case "min" : dimObj.Tolerance.Min = Val(kv(1))
                    Case "max" : dimObj.Tolerance.Max = Val(kv(1))
                    Case "prec" : disp.Precision = Array.ConvertAll(kv(1).Split(","c), Function(p) CInt(p))
                    Case "units" : disp.Units = CInt(kv(1))
                    Case "callout" : disp.Texts(3) = kv(1)
                    Case "driven" : dimObj.DrivenState = 1
                    Case "reference" : dimObj.Reference = True
                    Case "readonly" : dimObj.[ReadOnly] = True
                    Case Else : Throw New InvalidDataException("Unknown dim field: " & field)
                End Select
            Next
            Return disp
        End Function

        Friend Iterator Function AllDims() As IEnumerable(Of DisplayDimension)
            For Each feat As Feature In Features
                For Each d As DisplayDimension In feat.Dims
                    Yield d
                Next
            Next
        End Function

        Public Function GetActiveConfiguration() As Object
            Return Active
        End Function

        Public Function GetConfigurationByName(Name As String) As Object
            Return Configs.Find(Function(c) c.Name = Name)
        End Function

        Public Function ShowConfiguration2(Name As String) As Boolean
            Dim conf As Configuration = GetConfigurationByName(Name)
            If conf Is Nothing Then Return False
            Active = conf
            Return True
        End Function

        ''' <summary>
        ''' Comment, AlternateName and Options are ignored in this stub, unlike SolidWorks.
        ''' </summary>
        Public Function AddConfiguration3(Name As String, Comment As String, AlternateName As String, Options As Integer) As Object
            If GetConfigurationByName(Name) IsNot Nothing Then Return Nothing
            Dim conf As New Configuration With {.Name = Name}
            For Each d As DisplayDimension In AllDims()
                d.Dimension.Values(Name) = d.Dimension.Values(Active.Name)
            Next
            Configs.Add(conf)
            Active = conf
            Return conf
        End Function

        Public Function ClearSelection2(All As Boolean) As Boolean
            Selected.Clear()
            Return True
        End Function

        Public Function IFirstFeature() As Feature
            Return Features.FirstOrDefault()
        End Function

        Public Function FeatureByName(Name As String) As Object
            Return Features.Find(Function(feat) feat.Name = Name)
        End Function

        ''' <summary>
        ''' A toggle that the part file does not set reads as False here, whatever SolidWorks would
        ''' report for it.
        ''' </summary>
        Public Function GetUserPreferenceToggle(UserPreferenceValue As Integer) As Boolean
            Return Toggles.ContainsKey(UserPreferenceValue) AndAlso Toggles(UserPreferenceValue)
        End Function

        Public Sub SetUserPreferenceToggle(UserPreferenceValue As Integer, OnFlag As Boolean)
            Toggles(UserPreferenceValue) = OnFlag
        End Sub

        ''' <summary>
        ''' Neither this nor the other rebuild calls recompute anything; they only raise Rebuilt,
        ''' unlike SolidWorks, which rebuilds the model.
        ''' </summary>
        Public Function EditRebuild3() As Boolean
            RaiseEvent Rebuilt()
            Return True
        End Function

        Public Function ForceRebuild3(TopOnly As Boolean) As Boolean
            RaiseEvent Rebuilt()
            Return True
        End Function

        Public Sub Rebuild(Options As Integer)
            RaiseEvent Rebuilt()
        End Sub

        Public Sub GraphicsRedraw2()
            RaiseEvent Rebuilt()
        End Sub

        ''' <summary>The host's text view of the part: values in mm, or degrees for angles.</summary>
        Friend Function Describe() As String
            Dim text As New Text.StringBuilder("active configuration: " & Active?.Name & vbCrLf)
            For Each d As DisplayDimension In AllDims()
                Dim dimObj As Dimension = d.Dimension
                text.Append(dimObj.FullName)
                For Each c As Configuration In Configs
                    text.Append("  " & c.Name & "=" & Shown(dimObj.Values(c.Name), d))
                Next
                text.Append("  tol=" & dimObj.Tolerance.Type & " " & Shown(dimObj.Tolerance.Min, d) & "/" & Shown(dimObj.Tolerance.Max, d))
                text.Append("  prec=" & String.Join(",", d.Precision) & "  callout=""" & d.GetText(3) & """" & vbCrLf)
            Next
            Return text.ToString()
        End Function

        Private Shared Function Shown(Value As Double, d As DisplayDimension) As String
            Return (Value * If(d.DimType = 3, 180 / Math.PI, 1000)).ToString("0.##########")
        End Function
    End Class

    Public Class ModelDocExtension
        Friend Model As ModelDoc2

        ''' <summary>
        ''' Only dimensions, matched by full name, can be selected; any other Type gives False, and
        ''' X, Y, Z, Mark, Callout and SelectOption are ignored, unlike SolidWorks, which selects
        ''' other entity types too.
        ''' </summary>
        Public Function SelectByID2(Name As String, Type As String, X As Double, Y As Double, Z As Double, Append As Boolean, Mark As Integer, Callout As Object, SelectOption As Integer) As Boolean
            If Type <> "DIMENSION" Then Return False
            Dim d As DisplayDimension = Model.AllDims().FirstOrDefault(Function(candidate) candidate.Dimension.FullName = Name)
            If d Is Nothing Then Return False
            If Not Append Then Model.Selected.Clear()
            If Append AndAlso Model.Selected.Contains(d) Then
                Model.Selected.Remove(d)
            Else
                Model.Selected.Add(d)
            End If
            Return True
        End Function

        ''' <summary>
        ''' A preference that the part file does not set reads as 0, and UserPreferenceOption is
        ''' ignored, unlike SolidWorks, which returns the document's actual setting.
        ''' </summary>
        Public Function GetUserPreferenceInteger(UserPreferenceValue As Integer, UserPreferenceOption As Integer) As Integer
            Dim value As Integer
            Model.Prefs.TryGetValue(UserPreferenceValue, value)
            Return value
        End Function
    End Class

    Public Class SelectionMgr
        Friend Model As ModelDoc2

        Public Function GetSelectedObjectCount() As Integer
            Return Model.Selected.Count
        End Function

        ''' <summary>
        ''' Gives 14 for any index, even one past the selection, unlike SolidWorks, which reports
        ''' the type of the object at that index.
        ''' </summary>
        Public Function GetSelectedObjectType2(Index As Integer) As Integer
            Return 14
        End Function

        Public Function GetSelectedObject4(Index As Integer) As Object
            Return Model.Selected(Index - 1)
        End Function
    End Class

    Public Class Feature
        Friend Model As ModelDoc2
        Friend TypeName As String
        Friend ReadOnly Dims As New List(Of DisplayDimension)
        Public Property Name As String

        Public Function GetTypeName() As String
            Return TypeName
        End Function

        Public Function GetFirstDisplayDimension() As Object
            Return Dims.FirstOrDefault()
        End Function

        Public Function GetNextDisplayDimension(DispDim As Object) As Object
            Return Dims.ElementAtOrDefault(Dims.IndexOf(DispDim) + 1)
        End Function

        Public Function GetNextFeature() As Object
            Return Model.Features.ElementAtOrDefault(Model.Features.IndexOf(Me) + 1)
        End Function
    End Class

    Public Class DisplayDimension
        Friend Model As ModelDoc2
        Friend Dimension As Dimension
        Friend DimType As Integer
        Friend Units As Integer
        ''' <summary>Primary, alternate, primary tolerance, alternate tolerance: places, -2 or -3.</summary>
        Friend Precision As Integer() = {-2, -2, -2, -2}
        Friend ReadOnly Texts As New Dictionary(Of Integer, String)

        Public Function GetDimension() As Dimension
            Return Dimension
        End Function

        Public Shadows Function [GetType]() As Integer
            Return DimType
        End Function

        Public Function GetUnits() As Integer
            Return Units
        End Function

        Public Function GetPrimaryPrecision2() As Integer
            Return Precision(0)
        End Function

        Public Function GetAlternatePrecision2() As Integer
            Return Precision(1)
        End Function

        Public Function GetPrimaryTolPrecision2() As Integer
            Return Precision(2)
        End Function

        Public Function GetAlternateTolPrecision2() As Integer
            Return Precision(3)
        End Function

        Public Function GetPrimaryPrecision() As Integer
            Return Places(0)
        End Function

        Public Function GetAlternatePrecision() As Integer
            Return Places(1)
        End Function

        Public Function GetPrimaryTolPrecision() As Integer
            Return Places(2)
        End Function

        Public Function GetAlternateTolPrecision() As Integer
            Return Places(3)
        End Function

        ' -2 follows the document (24 for values, 25 for tolerances); a tolerance's -3 follows its value.
        Private Function Places(Index As Integer) As Integer
            Dim setting As Integer = Precision(Index)
            If setting = -2 Then setting = Model.Extension.GetUserPreferenceInteger(If(Index < 2, 24, 25), 0)
            If setting = -3 AndAlso Index >= 2 Then Return Places(Index - 2)
            Return setting
        End Function

        Public Function SetPrecision3(Primary As Integer, Dual As Integer, PrimaryTol As Integer, DualTol As Integer) As Integer
            Precision = {Primary, Dual, PrimaryTol, DualTol}
            Return 0
        End Function

        Public Function SetPrecision(UseDoc As Boolean, Primary As Integer, Alternate As Integer, PrimaryTol As Integer, AlternateTol As Integer) As Integer
            If UseDoc Then Return SetPrecision3(-2, -2, -2, -2)
            Return SetPrecision3(Primary, Alternate, PrimaryTol, AlternateTol)
        End Function

        Public Function GetText(WhichText As Integer) As String
            Return If(Texts.ContainsKey(WhichText), Texts(WhichText), "")
        End Function

        Public Sub SetText(WhichText As Integer, Text As String)
            Texts(WhichText) = Text
        End Sub
    End Class

    Public Class Dimension
        Friend Model As ModelDoc2
        Friend Display As DisplayDimension
        Friend ReadOnly Values As New Dictionary(Of String, Double)
        Friend Reference As Boolean
        Public Property FullName As String
        Public Property [ReadOnly] As Boolean
        Public Property DrivenState As Integer
        Public ReadOnly Property Tolerance As New DimensionTolerance

        Public Function IsReference() As Boolean
            Return Reference
        End Function

        Public Function GetSystemValue2(ConfigName As String) As Double
            Dim value As Double
            Values.TryGetValue(ConfigName, value)
            Return value
        End Function

        ''' <summary>
        ''' Only WhichConfigurations = 2 writes every configuration; any other value, the
        ''' specific-configurations option included, writes the active one alone, and Config_names
        ''' is ignored. Driven and read-only dimensions are not checked and 0 is always returned,
        ''' unlike SolidWorks.
        ''' </summary>
        Public Function SetSystemValue3(NewValue As Double, WhichConfigurations As Integer, Config_names As Object) As Integer
            For Each name As String In Values.Keys.ToList()
                If WhichConfigurations = 2 OrElse name = Model.Active.Name Then Values(name) = NewValue
            Next
            Return 0
        End Function

        ''' <summary>The active configuration's value in mm, or degrees for an angular dimension.</summary>
        Public ReadOnly Property Value As Double
            Get
                Return GetSystemValue2(Model.Active.Name) * If(Display.DimType = 3, 180 / Math.PI, 1000)
            End Get
        End Property

        Public Function GetToleranceType() As Integer
            Return Tolerance.Type
        End Function

        Public Function GetToleranceValues() As Object
            Return New Double() {Tolerance.Min, Tolerance.Max}
        End Function

        Public Function SetToleranceValues(TolMin As Double, TolMax As Double) As Boolean
            Tolerance.Min = TolMin
            Tolerance.Max = TolMax
            Return True
        End Function
    End Class

    Public Interface IDimensionTolerance
        ReadOnly Property [Type] As Integer
        Function GetMinValue() As Double
        Function GetMaxValue() As Double
    End Interface

    ''' <summary>Limits in system units; a symmetric tolerance holds its ± value in Max.</summary>
    Public Class DimensionTolerance
        Implements IDimensionTolerance
        Friend Min, Max As Double
        Friend TolType As Integer

        Public ReadOnly Property [Type] As Integer Implements IDimensionTolerance.Type
            Get
                Return TolType
            End Get
        End Property

        Public Function GetMinValue() As Double Implements IDimensionTolerance.GetMinValue
            Return Min
        End Function

        Public Function GetMaxValue() As Double Implements IDimensionTolerance.GetMaxValue
            Return Max
        End Function
    End Class

End Namespace
