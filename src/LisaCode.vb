' Exposes the program to COM automation clients as a thin facade that keeps no state of its own.
' Each member forwards to the shared Project (its MDLmodel or GPHModel) or to the frmModel,
' frmSolver and WindowView objects. Model edits go through MDLmodel, and the add methods report
' the new item's number by reading the global count straight afterwards. Result queries go through
' GPHModel and choose their data source by the runtime type of its active field-value group.
' Client enum values are cast by number to the internal FieldValueType and ShapeType, so those
' numberings must stay aligned.
Option Strict On


''' <summary>
''' The fixed Guid is the class's COM identity, so changing it breaks existing client registrations.
''' ClassInterfaceType.None generates no class interface, so with no explicit interfaces, clients
''' reach members only late-bound through IDispatch.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True), _
 System.Runtime.InteropServices.Guid("D1EC32C6-8715-4203-AF29-F5FBBBDA9FA4"), _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class LisaCode

    Public Sub LisaAction(ByVal ActNo As Integer, ByVal ParameterList As String)
        ' Both arguments are ignored, and the call only shows this message box to the user.
        MsgBox("LisaAction() is not supported by this version." & vbCrLf & "Either install LISA version 7.5 or earlier or migrate the client code to the newer interface.", MsgBoxStyle.OkOnly, "LISA Version " & LISA_Version_String)
    End Sub

    Public Sub New()
        ' Every instance a client creates runs Init() before any other member can be called.
        Init()
    End Sub
    
    ' File Actions
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Enum FieldValue
        ''' <summary>
        ''' NodeValue casts these numbers straight to FieldValueType, so inserting or reordering
        ''' members here changes which quantity an existing client value selects.
        ''' </summary>
        DisplacementMag = 1
        DisplacementX
        DisplacementY
        DisplacementZ
        RotationX
        RotationY
        RotationZ

        VelocityMag
        VelocityX
        VelocityY
        VelocityZ

        AccelerationMag
        AccelerationX
        AccelerationY
        AccelerationZ

        StressXX
        StressYY
        StressZZ
        StressXY
        StressYZ
        StressZX
        StressRR
        StressRZ
        StressNormal
        StressVonMises
        StressVonMisesUpper
        StressVonMisesBottom
        StressVonMisesMembrane
        StressVonMisesMax
        StressTresca
        StressPrincipal1
        StressPrincipal2
        StressPrincipal3
        StressPrincipal1US
        StressPrincipal2US
        StressPrincipal1BS
        StressPrincipal2BS
        StressPrincipal1Membrane
        StressPrincipal2Membrane
        MomentX
        MomentY
        MomentXY
        MomentMaxPrincipal
        MomentMinPrincipal
        ShearXZ
        ShearYZ
        Angle
        Temperature
        ForceTensile
        ForceShearLocalY
        ForceShearLocalZ
        Torsion
        BendingMomentLocalY
        BendingMomentLocalZ
        StressLongitudinalPoint1
        StressLongitudinalPoint2
        StressLongitudinalPoint3
        StressLongitudinalPoint4
        StressLongitudinalUserDefined

        AverageVelocity
        ''' <summary>
        ''' The explicit values here, at ElectricVoltage and at HeatFluxMag skip 61, 66 and 73 to
        ''' 75, and later members count on from each one. For example, Pressure is 63 and
        ''' DynamicPressure ends at 115.
        ''' </summary>
        FlowRate = 62
        Pressure
        VelocityPotential
        StreamFunction

        ElectricVoltage = 67
        ElectricCurrent
        dPdX
        dPdY
        dZdX
        dZdY

        HeatFluxMag = 76
        HeatFluxX
        HeatFluxY
        HeatFluxZ

        CurrentDensityMag
        CurrentDensityX
        CurrentDensityY
        CurrentDensityZ

        ElectricFieldMag
        ElectricFieldX
        ElectricFieldY
        ElectricFieldZ

        ElectricFluxDensityMag
        ElectricFluxDensityX
        ElectricFluxDensityY
        ElectricFluxDensityZ

        MagneticFluxLines
        MagneticFluxDensityMag
        MagneticFluxDensityX
        MagneticFluxDensityY

        MagneticFieldIntensityMag
        MagneticFieldIntensityX
        MagneticFieldIntensityY

        PowerDensity
        EnergyDensity

        TwistAngle
        Custom1
        VorticityMag
        VorticityX
        VorticityY
        VorticityZ
        StressUU
        StressVV
        StressUV
        MomentU
        MomentV
        MomentUV
        ShearUW
        ShearVW
        DynamicPressure
    End Enum

    Public Sub Open(ByVal FileName As String)
        frmModel.OpenFile(FileName)
    End Sub

    Public Sub SaveAs(ByVal FileName As String)
        ' Saving goes through Project directly, while opening goes through the main form.
        Project.SaveToFile(FileName)
    End Sub

    ' main window mode changes
    Public Sub PreProc()
        frmModel.WindowState = FormWindowState.Normal
        frmModel.Show()
        ' The mode flag is set before RefreshAll so the views redraw for the new mode.
        Project.IsPostPro = False
        WindowView.RefreshAll()
    End Sub
    Public Sub PostProc()
        frmModel.WindowState = FormWindowState.Normal
        frmModel.Show()
        Project.IsPostPro = True
        WindowView.RefreshAll()
    End Sub

    ' Solver
    Public Sub Solve()
        ' The flag is set before the modal ShowDialog, which blocks this call until the solver
        ' dialog closes.
        AutoCloseSolver = True
        frmSolver.ShowDialog()
    End Sub

    ' Postprocessing
    Public Function NodeValue(ByVal NodeID As Integer, ByVal FieldValue As FieldValue, ByVal StepNo As Integer) As Double
        ' If no branch below matches, tmp keeps its default of 0, and that is what is returned.
        Dim tmp As Double
        If TypeOf Project.GPHModel.ActiveFieldValueGroup Is FieldValueCollection Then
            ' In this branch StepNo is not used, and the value comes from the group's active set.
            tmp = Project.GPHModel.ActiveFieldValueGroup.ActiveNodeValue(CType(FieldValue, FieldValueType), NodeID)
        ElseIf TypeOf Project.GPHModel.ActiveFieldValueGroup Is ModeCollection Then
            tmp = Project.GPHModel.Modes(StepNo, CType(FieldValue, FieldValueType), NodeID)
        ElseIf TypeOf Project.GPHModel.ActiveFieldValueGroup Is LoadCaseCollection Then
            ' Load cases are looked up by name, so the step number is first turned into a name.
            tmp = Project.GPHModel.LoadCases.NodeFieldValue(Project.GPHModel.LoadCases.NameFromNumber(StepNo), CType(FieldValue, FieldValueType), NodeID)
        ElseIf TypeOf Project.GPHModel.ActiveFieldValueGroup Is TimeStepCollection Then
            tmp = Project.GPHModel.TimeSteps(StepNo, CType(FieldValue, FieldValueType), NodeID)
        End If
        ' A result equal to this exact stored value is reported to the client as 0.
        If tmp = 1.0633823966279327E+37 Then tmp = 0
        NodeValue = tmp
    End Function
    Public Function AngularFrequency(ByVal Mode As Integer) As Double
        ' Without a GPHModel the function returns its default of 0 instead of failing.
        If Not Project.GPHModel Is Nothing Then
            AngularFrequency = Project.GPHModel.Modes.AngularFrequency(Mode)
        End If
    End Function
    Public Property NumberOfModes() As Integer
        Get
            ' The mode count is read and written on MDLmodel, while frequencies are read from
            ' GPHModel.
            NumberOfModes = Project.MDLmodel.NumberOfModes
        End Get
        Set(ByVal value As Integer)
            Project.MDLmodel.NumberOfModes = value
        End Set
    End Property

    ' Model Creation Commands
    Public Function NumberOfNodes() As Integer
        ' The global node count, which AddNode also uses as the number of the node just added.
        NumberOfNodes = Project.MDLmodel.NNGESGlobal
    End Function
    Public Function NumberOfElements() As Integer
        NumberOfElements = Project.MDLmodel.NEGESGlobal
    End Function
    Public Property X(ByVal NodeID As Integer) As Double
        Get
            X = Project.MDLmodel.XGlobal(NodeID)
        End Get
        Set(ByVal value As Double)
            Project.MDLmodel.XGlobal(NodeID) = value
        End Set
    End Property
    Public Property Y(ByVal NodeID As Integer) As Double
        Get
            Y = Project.MDLmodel.YGlobal(NodeID)
        End Get
        Set(ByVal value As Double)
            Project.MDLmodel.YGlobal(NodeID) = value
        End Set
    End Property
    Public Property Z(ByVal NodeID As Integer) As Double
        Get
            Z = Project.MDLmodel.ZGlobal(NodeID)
        End Get
        Set(ByVal value As Double)
            Project.MDLmodel.ZGlobal(NodeID) = value
        End Set
    End Property
    Public Function ElementNumberOfNodes(ByVal ElemID As Integer) As Integer
        ' The element's EType value is returned as its node count.
        ElementNumberOfNodes = Project.MDLmodel.Element(ElemID).EType
    End Function
    Public Property ElementNode(ByVal ElemID As Integer, ByVal LocalNode As Integer) As Integer
        Get
            ElementNode = Project.MDLmodel.Element(ElemID).Links(LocalNode)
        End Get
        Set(ByVal value As Integer)
            ' The getter reads Links directly, but the setter goes through the model's ElementNode
            ' property.
            Project.MDLmodel.ElementNode(ElemID, LocalNode) = value
        End Set
    End Property
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Enum Shape
        ''' <summary>
        ''' These values are cast to ShapeType by number in both add methods, so their order must
        ''' match.
        ''' </summary>
        Line2 = 1
        Line3
        Tri3
        Tri6
        Quad4
        Quad8
        Quad9
        Tet4
        Tet10
        Pyr5
        Pyr13
        Wedge6
        Wedge15
        Hex8
        Hex20
    End Enum
    Public Function AddNode(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Integer
        Project.MDLmodel.AddNode(X, Y, Z)
        ' The count right after the add is returned as the new node's number.
        AddNode = Project.MDLmodel.NNGESGlobal
    End Function
    Public Sub Import(ByVal FileName As String)
        ' A second project is loaded from the file and merged into the current one, rather than
        ' replacing it.
        Project.MergeFrom(New ProjectClass(FileName))
    End Sub

    Public Function Version() As String
        Version = LISA_Version_String
    End Function

    Public Function AddElement8(ByVal Shape As Shape, ByVal N1 As Integer, ByVal N2 As Integer, ByVal N3 As Integer, ByVal N4 As Integer, ByVal N5 As Integer, ByVal N6 As Integer, ByVal N7 As Integer, ByVal N8 As Integer) As Object
        Select Case Shape
            ' Only shapes with at most eight nodes are accepted here. Quad9, Tet10, Pyr13, Wedge15
            ' and Hex20 fall to Case Else.
            Case Shape.Line2, Shape.Line3, Shape.Tri3, Shape.Tri6, Shape.Quad4, Shape.Quad8, _
                Shape.Tet4, Shape.Pyr5, Shape.Wedge6, Shape.Hex8
                Project.MDLmodel.AddElement(CType(Shape, ShapeType), N1, N2, N3, N4, N5, N6, N7, N8)
                ' The new element's number is returned boxed in an Object because the function is
                ' declared As Object.
                AddElement8 = Project.MDLmodel.NEGESGlobal
            Case Else
                ' A value of 0 tells the client that nothing was added.
                AddElement8 = 0
        End Select
        
    End Function


    Public Function AddElement(ByVal Shape As Shape, ByVal N1 As Integer, ByVal N2 As Integer, ByVal N3 As Integer, ByVal N4 As Integer, ByVal N5 As Integer, ByVal N6 As Integer, ByVal N7 As Integer, ByVal N8 As Integer, ByVal N9 As Integer, ByVal N10 As Integer, ByVal N11 As Integer, ByVal N12 As Integer, ByVal N13 As Integer, ByVal N14 As Integer, ByVal N15 As Integer, ByVal N16 As Integer, ByVal N17 As Integer, ByVal N18 As Integer, ByVal N19 As Integer, ByVal N20 As Integer) As Integer
        ' All twenty node arguments are passed for every shape, so clients fill the unused ones
        ' for smaller elements.
        Project.MDLmodel.AddElement(CType(Shape, ShapeType), N1, N2, N3, N4, N5, N6, N7, N8, N9, N10, N11, N12, N13, N14, N15, N16, N17, N18, N19, N20)
        AddElement = Project.MDLmodel.NEGESGlobal
    End Function

End Class
