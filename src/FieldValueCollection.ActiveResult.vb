' Maps related field value kinds onto one another, keeps track of which field value is active,
' compares results with another collection and draws the active value. The ActiveFieldValue getter
' and setter raise ViewChanges.LightGraphics, DoesItNeedToRenderGraphics reads that flag, and
' RenderGraphicsFake clears it, so the flag carries the pending-redraw state from a selection
' change to the next render. RenderGraphics looks up the active value's FieldValueClass, draws a
' contour plot or Gauss points according to that item's ActiveThing, optionally overlays vector
' arrows, and ends by calling RenderGraphicsFake. CompareSolution builds one text report by asking
' each item to compare itself against the matching item of a trial collection.
Option Strict On
Option Explicit On

Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Partial Friend Class FieldValueCollection
    Implements IFieldValueGroup

    ''' <summary>
    ''' Returns the X component kind for any magnitude or component of the same vector quantity, for
    ''' example VelocityMag or VelocityZ gives VelocityX. Input that matches no group returns
    ''' Nothing, which for this enum is its zero value. The two magnetic groups match only their
    ''' Mag, X and Y members.
    ''' </summary>
    Private Shared Function VectorXComponent(ByVal FieldValue As FieldValueType) As FieldValueType
        Select Case FieldValue
            Case FieldValueType.AccelerationMag, FieldValueType.AccelerationX, FieldValueType.AccelerationY, FieldValueType.AccelerationZ
                Return FieldValueType.AccelerationX
            Case FieldValueType.CurrentDensityMag, FieldValueType.CurrentDensityX, FieldValueType.CurrentDensityY, FieldValueType.CurrentDensityZ
                Return FieldValueType.CurrentDensityX
            Case FieldValueType.DisplacementMag, FieldValueType.DisplacementX, FieldValueType.DisplacementY, FieldValueType.DisplacementZ
                Return FieldValueType.DisplacementX
            Case FieldValueType.ElectricFieldMag, FieldValueType.ElectricFieldX, FieldValueType.ElectricFieldY, FieldValueType.ElectricFieldZ
                Return FieldValueType.ElectricFieldX
            Case FieldValueType.ElectricFluxDensityMag, FieldValueType.ElectricFluxDensityX, FieldValueType.ElectricFluxDensityY, FieldValueType.ElectricFluxDensityZ
                Return FieldValueType.ElectricFluxDensityX
            Case FieldValueType.HeatFluxMag, FieldValueType.HeatFluxX, FieldValueType.HeatFluxY, FieldValueType.HeatFluxZ
                Return FieldValueType.HeatFluxX
            Case FieldValueType.MagneticFluxDensityMag, FieldValueType.MagneticFluxDensityX, FieldValueType.MagneticFluxDensityY
                Return FieldValueType.MagneticFluxDensityX
            Case FieldValueType.MagneticFieldIntensityMag, FieldValueType.MagneticFieldIntensityX, FieldValueType.MagneticFieldIntensityY
                Return FieldValueType.MagneticFieldIntensityX
            Case FieldValueType.VelocityMag, FieldValueType.VelocityX, FieldValueType.VelocityY, FieldValueType.VelocityZ
                Return FieldValueType.VelocityX
            Case FieldValueType.VorticityMag, FieldValueType.VorticityX, FieldValueType.VorticityY, FieldValueType.VorticityZ
                Return FieldValueType.VorticityX
            Case Else : Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Same grouping as VectorXComponent but returns the Y component kind, so AccelerationX gives
    ''' AccelerationY. Unmatched input returns the enum's zero value.
    ''' </summary>
    Private Shared Function VectorYComponent(ByVal FieldValue As FieldValueType) As FieldValueType
        Select Case FieldValue
            Case FieldValueType.AccelerationMag, FieldValueType.AccelerationX, FieldValueType.AccelerationY, FieldValueType.AccelerationZ
                Return FieldValueType.AccelerationY
            Case FieldValueType.CurrentDensityMag, FieldValueType.CurrentDensityX, FieldValueType.CurrentDensityY, FieldValueType.CurrentDensityZ
                Return FieldValueType.CurrentDensityY
            Case FieldValueType.DisplacementMag, FieldValueType.DisplacementX, FieldValueType.DisplacementY, FieldValueType.DisplacementZ
                Return FieldValueType.DisplacementY
            Case FieldValueType.ElectricFieldMag, FieldValueType.ElectricFieldX, FieldValueType.ElectricFieldY, FieldValueType.ElectricFieldZ
                Return FieldValueType.ElectricFieldY
            Case FieldValueType.ElectricFluxDensityMag, FieldValueType.ElectricFluxDensityX, FieldValueType.ElectricFluxDensityY, FieldValueType.ElectricFluxDensityZ
                Return FieldValueType.ElectricFluxDensityY
            Case FieldValueType.HeatFluxMag, FieldValueType.HeatFluxX, FieldValueType.HeatFluxY, FieldValueType.HeatFluxZ
                Return FieldValueType.HeatFluxY
            Case FieldValueType.MagneticFluxDensityMag, FieldValueType.MagneticFluxDensityX, FieldValueType.MagneticFluxDensityY
                Return FieldValueType.MagneticFluxDensityY
            Case FieldValueType.MagneticFieldIntensityMag, FieldValueType.MagneticFieldIntensityX, FieldValueType.MagneticFieldIntensityY
                Return FieldValueType.MagneticFieldIntensityY
            Case FieldValueType.VelocityMag, FieldValueType.VelocityX, FieldValueType.VelocityY, FieldValueType.VelocityZ
                Return FieldValueType.VelocityY
            Case FieldValueType.VorticityMag, FieldValueType.VorticityX, FieldValueType.VorticityY, FieldValueType.VorticityZ
                Return FieldValueType.VorticityY
            Case Else : Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Same grouping as VectorXComponent but returns the Z component kind, for example HeatFluxMag
    ''' gives HeatFluxZ.
    ''' </summary>
    Private Shared Function VectorZComponent(ByVal FieldValue As FieldValueType) As FieldValueType
        Select Case FieldValue
            Case FieldValueType.AccelerationMag, FieldValueType.AccelerationX, FieldValueType.AccelerationY, FieldValueType.AccelerationZ
                Return FieldValueType.AccelerationZ
            Case FieldValueType.CurrentDensityMag, FieldValueType.CurrentDensityX, FieldValueType.CurrentDensityY, FieldValueType.CurrentDensityZ
                Return FieldValueType.CurrentDensityZ
            Case FieldValueType.DisplacementMag, FieldValueType.DisplacementX, FieldValueType.DisplacementY, FieldValueType.DisplacementZ
                Return FieldValueType.DisplacementZ
            Case FieldValueType.ElectricFieldMag, FieldValueType.ElectricFieldX, FieldValueType.ElectricFieldY, FieldValueType.ElectricFieldZ
                Return FieldValueType.ElectricFieldZ
            Case FieldValueType.ElectricFluxDensityMag, FieldValueType.ElectricFluxDensityX, FieldValueType.ElectricFluxDensityY, FieldValueType.ElectricFluxDensityZ
                Return FieldValueType.ElectricFluxDensityZ
            Case FieldValueType.HeatFluxMag, FieldValueType.HeatFluxX, FieldValueType.HeatFluxY, FieldValueType.HeatFluxZ
                Return FieldValueType.HeatFluxZ
            ' The magnetic groups get an explicit zero, which is the same value Case Else returns,
            ' so callers see no difference between these inputs and unmatched ones.
            Case FieldValueType.MagneticFluxDensityMag, FieldValueType.MagneticFluxDensityX, FieldValueType.MagneticFluxDensityY
                Return CType(0, FieldValueType)
            Case FieldValueType.MagneticFieldIntensityMag, FieldValueType.MagneticFieldIntensityX, FieldValueType.MagneticFieldIntensityY
                Return CType(0, FieldValueType)
            Case FieldValueType.VelocityMag, FieldValueType.VelocityX, FieldValueType.VelocityY, FieldValueType.VelocityZ
                Return FieldValueType.VelocityZ
            Case FieldValueType.VorticityMag, FieldValueType.VorticityX, FieldValueType.VorticityY, FieldValueType.VorticityZ
                Return FieldValueType.VorticityZ
            Case Else : Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Returns the magnitude kind for any member of a vector group, so DisplacementY gives
    ''' DisplacementMag. Unmatched input returns the enum's zero value.
    ''' </summary>
    Private Shared Function VectorMag(ByVal FieldValue As FieldValueType) As FieldValueType
        Select Case FieldValue
            Case FieldValueType.AccelerationMag, FieldValueType.AccelerationX, FieldValueType.AccelerationY, FieldValueType.AccelerationZ
                Return FieldValueType.AccelerationMag
            Case FieldValueType.CurrentDensityMag, FieldValueType.CurrentDensityX, FieldValueType.CurrentDensityY, FieldValueType.CurrentDensityZ
                Return FieldValueType.CurrentDensityMag
            Case FieldValueType.DisplacementMag, FieldValueType.DisplacementX, FieldValueType.DisplacementY, FieldValueType.DisplacementZ
                Return FieldValueType.DisplacementMag
            Case FieldValueType.ElectricFieldMag, FieldValueType.ElectricFieldX, FieldValueType.ElectricFieldY, FieldValueType.ElectricFieldZ
                Return FieldValueType.ElectricFieldMag
            Case FieldValueType.ElectricFluxDensityMag, FieldValueType.ElectricFluxDensityX, FieldValueType.ElectricFluxDensityY, FieldValueType.ElectricFluxDensityZ
                Return FieldValueType.ElectricFluxDensityMag
            Case FieldValueType.HeatFluxMag, FieldValueType.HeatFluxX, FieldValueType.HeatFluxY, FieldValueType.HeatFluxZ
                Return FieldValueType.HeatFluxMag
            Case FieldValueType.MagneticFluxDensityMag, FieldValueType.MagneticFluxDensityX, FieldValueType.MagneticFluxDensityY
                Return FieldValueType.MagneticFluxDensityMag
            Case FieldValueType.MagneticFieldIntensityMag, FieldValueType.MagneticFieldIntensityX, FieldValueType.MagneticFieldIntensityY
                Return FieldValueType.MagneticFieldIntensityMag
            Case FieldValueType.VelocityMag, FieldValueType.VelocityX, FieldValueType.VelocityY, FieldValueType.VelocityZ
                Return FieldValueType.VelocityMag
            Case FieldValueType.VorticityMag, FieldValueType.VorticityX, FieldValueType.VorticityY, FieldValueType.VorticityZ
                Return FieldValueType.VorticityMag
            Case Else : Return CType(Nothing, FieldValueType)
        End Select
    End Function
    ''' <summary>
    ''' Moves a principal or von Mises stress kind to its US or Upper variant, whether the input is
    ''' the Membrane, BS or Bottom form. Any other value, including one already in its US or Upper
    ''' form, is returned unchanged.
    ''' </summary>
    Private Shared Function ShellFrontFieldValue(ByVal FieldValue As FieldValueType) As FieldValueType
        Select Case FieldValue
            Case FieldValueType.StressPrincipal1Membrane, FieldValueType.StressPrincipal1BS
                Return FieldValueType.StressPrincipal1US
            Case FieldValueType.StressPrincipal2Membrane, FieldValueType.StressPrincipal2BS
                Return FieldValueType.StressPrincipal2US
            Case FieldValueType.StressVonMisesMembrane, FieldValueType.StressVonMisesBottom
                Return FieldValueType.StressVonMisesUpper
            Case Else
                Return FieldValue
        End Select
    End Function
    ''' <summary>
    ''' Moves a principal or von Mises stress kind from its BS, US, Bottom or Upper form to its
    ''' Membrane variant. All other values, including the Membrane forms themselves, come back
    ''' unchanged.
    ''' </summary>
    Private Shared Function ShellMiddleFieldValue(ByVal FieldValue As FieldValueType) As FieldValueType
        Select Case FieldValue
            Case FieldValueType.StressPrincipal1BS, FieldValueType.StressPrincipal1US
                Return FieldValueType.StressPrincipal1Membrane
            Case FieldValueType.StressPrincipal2BS, FieldValueType.StressPrincipal2US
                Return FieldValueType.StressPrincipal2Membrane
            Case FieldValueType.StressVonMisesBottom, FieldValueType.StressVonMisesUpper
                Return FieldValueType.StressVonMisesMembrane
            Case Else
                Return FieldValue
        End Select
    End Function
    ''' <summary>
    ''' Moves a principal or von Mises stress kind from its US, Upper or Membrane form to its BS or
    ''' Bottom variant. Other values pass through unchanged.
    ''' </summary>
    Private Shared Function ShellBackFieldValue(ByVal FieldValue As FieldValueType) As FieldValueType
        Select Case FieldValue
            Case FieldValueType.StressPrincipal1US, FieldValueType.StressPrincipal1Membrane
                Return FieldValueType.StressPrincipal1BS
            Case FieldValueType.StressPrincipal2US, FieldValueType.StressPrincipal2Membrane
                Return FieldValueType.StressPrincipal2BS
            Case FieldValueType.StressVonMisesUpper, FieldValueType.StressVonMisesMembrane
                Return FieldValueType.StressVonMisesBottom
            Case Else
                Return FieldValue
        End Select
    End Function

    ''' <summary>
    ''' The getter picks a default the first time it is read while no value is set. DisplacementMag
    ''' is preferred, then Temperature, then the first key in Items' enumeration order. Each of
    ''' these branches raises LightGraphics so the new choice is drawn. If Items is empty, the
    ''' getter returns the enum's zero value.
    ''' </summary>
    Public Property ActiveFieldValue As FieldValueType
        Get
            ' Nothing here is the enum's zero value, so this test is true whenever the backing
            ' field holds zero.
            If _ActiveFieldValue = Nothing Then
                ' used to display whatever is first on the list when none has been set
                If Items.ContainsKey(FieldValueType.DisplacementMag) Then
                    ViewChanges.LightGraphics = True
                    Me._ActiveFieldValue = FieldValueType.DisplacementMag
                ElseIf Items.ContainsKey(FieldValueType.Temperature) Then
                    ViewChanges.LightGraphics = True
                    Me._ActiveFieldValue = FieldValueType.Temperature
                Else
                    ViewChanges.LightGraphics = True
                    ' The loop runs at most once; Exit For keeps only the first key enumerated.
                    For Each item In Items.Keys
                        Me._ActiveFieldValue = item
                        Exit For
                    Next
                End If
            End If
            Return _ActiveFieldValue
        End Get
        Set(ByVal value As FieldValueType)
            ' The redraw flag is raised only on a real change, so assigning the current value
            ' again does not force new textures.
            If _ActiveFieldValue <> value Then
                ViewChanges.LightGraphics = True
                _ActiveFieldValue = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reading the source's ActiveFieldValue may make the source pick its own default first. The
    ''' ActiveThing (the plot type used by RenderGraphics) is copied only if this collection holds
    ''' that key, but the source is indexed without a check, so the source must hold the key as
    ''' well.
    ''' </summary>
    Public Sub CopyActiveSettingsFrom(ByVal sourceFieldValues As FieldValueCollection)
        ActiveFieldValue = sourceFieldValues.ActiveFieldValue
        If Items.ContainsKey(ActiveFieldValue) Then
            Items(ActiveFieldValue).ActiveThing = sourceFieldValues.Items(ActiveFieldValue).ActiveThing
        End If
    End Sub
    ''' <summary>
    ''' Forwards the summary collection and the key to each item, for every type that
    ''' FieldValueTypes returns. Every returned type must be present in Items.
    ''' </summary>
    Public Sub UpdateSummary(ByVal fieldValuesSummary As FieldValueCollection)
        For Each FieldValue In FieldValueTypes()
            Items(FieldValue).UpdateSummary(fieldValuesSummary, FieldValue)
        Next
    End Sub
    ''' <summary>
    ''' Works in two passes. The first pass finds the largest absolute value over all items, so that
    ''' each item is compared against one common scale. The second pass appends one entry per key of
    ''' this collection. Keys that appear only in trialFieldValues are not reported. If Items is
    ''' empty, the string is never assigned and Nothing is returned.
    ''' </summary>
    Public Function CompareSolution(ByVal trialFieldValues As FieldValueCollection, ByVal leadingText As String, Optional ByVal isModeShape As Boolean = False) As String
        Dim CompareString As String
        Dim maxValue As Double
        Dim PadText As String

        For Each thisFieldValue In Items.Keys
            ' maxValue starts at zero. For example, items whose largest absolute values are 3.0
            ' and 12.5 give 12.5, and that value is passed to every item's comparison.
            maxValue = Math.Max(maxValue, Items(thisFieldValue).MaxAbsoluteValue())
        Next
        For Each thisFieldValue In Items.Keys
            ' PadRight pads the label to at least 50 characters so the entries line up; longer
            ' labels are kept whole.
            PadText = (leadingText & CommonCode.FieldValueName(thisFieldValue) & " ").PadRight(50)
            If trialFieldValues.Items.ContainsKey(thisFieldValue) Then
                CompareString &= Items(thisFieldValue).CompareSolution(trialFieldValues.Items(thisFieldValue), PadText, maxValue, isModeShape)
            Else
                ' A key with no counterpart in the trial collection is reported with the same
                ' padded label followed by Absent.
                CompareString &= PadText & "Absent"
            End If
        Next
        Return CompareString
    End Function
    ''' <summary>
    ''' Returns True if the active item reports pending work or if the collection's redraw flag is
    ''' set. Reading ActiveFieldValue here can itself pick a default and raise the flag.
    ''' </summary>
    Public Function DoesItNeedToRenderGraphics() As Boolean
        If Items.ContainsKey(ActiveFieldValue) Then
            If Items(ActiveFieldValue).DoesItNeedToRenderGraphics Then
                Return True
            End If
        End If
        Return ViewChanges.LightGraphics
    End Function
    ''' <summary>
    ''' Lets the active item settle its own render state without drawing, then clears the flag.
    ''' After this, DoesItNeedToRenderGraphics stays False until something changes.
    ''' </summary>
    Public Sub RenderGraphicsFake()
        If Items.ContainsKey(ActiveFieldValue) Then
            Items(ActiveFieldValue).RenderGraphicsFake()
        End If
        ViewChanges.LightGraphics = False
    End Sub
    ''' <summary>
    ''' The interface entry point passes Nothing, so the colour range is taken from this collection.
    ''' </summary>
    Public Overloads Sub RenderGraphics(ByVal model As ModelData, ByVal xnaDevice As Graphics.GraphicsDevice, ByRef effect As Graphics.BasicEffect, ByVal forceTextureRebuild As Boolean) Implements IFieldValueGroup.RenderGraphics
        RenderGraphics(model, xnaDevice, effect, forceTextureRebuild, Nothing)
    End Sub
    ''' <summary>
    ''' sourceOfMinAndMax lets another collection supply the range, so that several collections can
    ''' be coloured on one shared scale.
    ''' </summary>
    Public Overloads Sub RenderGraphics(ByVal model As ModelData, ByVal xnaDevice As Graphics.GraphicsDevice, ByRef effect As Graphics.BasicEffect, ByVal forceTextureRebuild As Boolean, ByVal sourceOfMinAndMax As FieldValueCollection)
        Dim FieldValueClassInstance As FieldValueClass
        Dim highValue, lowValue As Double
        ' With no range source given, this collection's own values set the range.
        If sourceOfMinAndMax Is Nothing Then sourceOfMinAndMax = Me
        If Items.TryGetValue(ActiveFieldValue, FieldValueClassInstance) Then
            Select Case FieldValueClassInstance.ActiveThing
                Case DocumentData.ZonePlotTypeEnumerated.ContourPlot, DocumentData.ZonePlotTypeEnumerated.ContourPlotElementValue
                    ' Textures are rebuilt only when forced or when a redraw is pending; otherwise
                    ' the textures already held in Direct3D.ContourPlotTextures are drawn again.
                    If forceTextureRebuild OrElse DoesItNeedToRenderGraphics() Then
                        ' Fills lowValue and highValue from the range source for the current
                        ' display settings, and the textures are then built between these limits.
                        sourceOfMinAndMax.RangeOfFieldValues(model.DisplayInfo, lowValue, highValue)
                        ' Only the four longitudinal stress point kinds pass True to
                        ' CreateTextures; every other field value passes False.
                        If ActiveFieldValue = FieldValueType.StressLongitudinalPoint1 _
                            Or ActiveFieldValue = FieldValueType.StressLongitudinalPoint2 _
                            Or ActiveFieldValue = FieldValueType.StressLongitudinalPoint3 _
                            Or ActiveFieldValue = FieldValueType.StressLongitudinalPoint4 Then
                            Direct3D.ContourPlotTextures = CreateTextures(model, xnaDevice, FieldValueClassInstance, True, lowValue, highValue)
                        Else
                            Direct3D.ContourPlotTextures = CreateTextures(model, xnaDevice, FieldValueClassInstance, False, lowValue, highValue)
                        End If
                    End If
                    ' The contour plot is drawn on every call for contour modes, whether or not
                    ' the textures were rebuilt.
                    RenderContourPlot(model.DisplayInfo, xnaDevice, effect)
                ' In Gauss point mode, the item draws itself and uses the same range source as the
                ' contour path.
                Case DocumentData.ZonePlotTypeEnumerated.GaussPoints
                    FieldValueClassInstance.RenderGaussPoints(model, model.DisplayInfo, xnaDevice, effect, GaussPointInfo, sourceOfMinAndMax)
            End Select
            ' Arrows are overlaid for any plot type when VectorField is set. Lighting is turned
            ' off for the line list and turned back on afterwards, so later draws with this effect
            ' are lit again.
            If model.DisplayInfo.VectorField Then
                effect.LightingEnabled = False
                ' The arrow buffer is rebuilt on each call and disposed right after drawing, so
                ' none is kept between frames.
                Dim arrows As VertexBuffer = CreateVectorFieldArrows(model.DisplayInfo, model, xnaDevice, sourceOfMinAndMax)
                Direct3D.RenderAVertexBuffer(xnaDevice, effect, arrows, PrimitiveType.LineList, False)
                ' Disposal is skipped when no buffer was returned.
                If arrows IsNot Nothing Then arrows.Dispose()
                effect.LightingEnabled = True
            End If
        Else
            ' When the active value has no item, the shared textures are cleared so that none from
            ' a previous selection remain.
            Direct3D.ContourPlotTextures = Nothing
        End If
        ' Called on every path, so the redraw flag is always cleared once a render pass ends.
        RenderGraphicsFake()
    End Sub

End Class
