' Builds element-level boundary and inertia loads for a finite element model. These are a
' Robin-type face integral that yields a matrix and load vector, distributed line loads, and
' gravity and centrifugal nodal forces for membrane, axisymmetric, shell, beam and solid elements.
' Membrane and face routines integrate shape functions at Gauss points, while shell and beam
' routines split a total force over the nodes with fixed factors. GravityLoadVectors and
' CentrifugalLoadVectors loop over every element and pick a routine from the analysis type and the
' element kind. They then pass each node's x, y and z components to the solver for every load
' step, reading three slots per node from index 1.
Partial Friend Class ElementMatrices

    ''' <summary>
    ''' Integrates over one face of the element to get a matrix c0·∫Ni·Nj dA and a load -c1·∫Ni dA,
    ''' both with one degree of freedom per node, then scatters them onto the parent element's node
    ''' numbering. AreaOutput returns the face area, which is the sum of all weighted area factors.
    ''' </summary>
    Private Shared Function RobinBoundarySurface(ByVal Thiselement As ElementWrapper, ByVal FaceID As Integer, ByRef P() As Double, ByVal c0 As Double, ByVal c1 As Double, ByVal is2D As Boolean, Optional ByRef AreaOutput As Double = 0) As ElementMatrix

        Dim GaussP, GaussQ, GP(9), GQ(9), GWEIGHT(9), XD(9), YD(9), DNDP(9), DNDQ(9), Area As Double
        Dim xnorm, ynorm, znorm As Double
        Dim g(9) As Double
        Dim Jaco(Thiselement.EType, Thiselement.EType), KBULK(Thiselement.EType, Thiselement.EType) As Double
        Dim PLocal(Thiselement.EType) As Double
        Dim XYZ(2, 2), JACOB(2, 2), JACBAR(2, 2), PRIM(2, 3) As Double
        Dim FaceNodes() As Integer, NFaceNodes As Integer, Gps As Integer
        Dim Shp As ShapeType

        Dim Z(9) As Double

        '--- FaceNodes(n) contains the n'th node number of the face in canonical order
        '                           (i.e. starting at one of the corner points and working around)
        NFaceNodes = Thiselement.NumFaceNodes(FaceID)
        ' Arrays are used from index 1 and index 0 stays unused; XD, YD, Z and the shape arrays
        ' hold at most nine face nodes.
        ReDim FaceNodes(NFaceNodes)
        For n = 1 To NFaceNodes
            FaceNodes(n) = Thiselement.FaceAnyNode(n, FaceID)
            XD(n) = Thiselement.GetX(FaceNodes(n))
            YD(n) = Thiselement.GetY(FaceNodes(n))
            ' In 2D the z coordinates are zero, so in the cross product below only znorm can be
            ' nonzero.
            If Not is2D Then
                Z(n) = Thiselement.GetZ(FaceNodes(n))
            Else
                Z(n) = 0
            End If
        Next n

        '--- Set the integration scheme details
        Select Case Thiselement.FaceShape(FaceID)
            ' 7-point rule on the reference triangle. Its weights sum to 0.5 (0.1125 +
            ' 3×0.0661970764 + 3×0.0629695903), the reference triangle's area, so the summed fm
            ' comes out as the physical face area.
            Case FaceShapeType.Tri3, FaceShapeType.Tri6
                If Thiselement.FaceShape(FaceID) = FaceShapeType.Tri3 Then
                    Shp = ShapeType.TRI3
                Else
                    Shp = ShapeType.TRI6
                End If
                Gps = 7
                GP(1) = 0.3333333333333333
                GP(2) = 0.470142064
                GP(3) = 0.059715872
                GP(4) = 0.470142064
                GP(5) = 0.101286507
                GP(6) = 0.797426985
                GP(7) = 0.101286507

                GQ(1) = 0.3333333333333333
                GQ(2) = 0.470142064
                GQ(3) = 0.470142064
                GQ(4) = 0.059715872
                GQ(5) = 0.101286507
                GQ(6) = 0.101286507
                GQ(7) = 0.797426985

                GWEIGHT(1) = 0.1125
                GWEIGHT(2) = 0.0661970764
                GWEIGHT(3) = 0.0661970764
                GWEIGHT(4) = 0.0661970764
                GWEIGHT(5) = 0.0629695903
                GWEIGHT(6) = 0.0629695903
                GWEIGHT(7) = 0.0629695903

            ' 2×2 points at 0.5 ± 0.5/√3 on the unit square. The four 0.25 weights sum to 1, the
            ' square's area.
            Case FaceShapeType.Quad4
                Shp = ShapeType.QUAD4
                Gps = 4
                GP(1) = 0.5 - 0.5 / Math.Sqrt(3)
                GP(2) = 0.5 + 0.5 / Math.Sqrt(3)
                GP(3) = 0.5 - 0.5 / Math.Sqrt(3)
                GP(4) = 0.5 + 0.5 / Math.Sqrt(3)

                GQ(1) = 0.5 - 0.5 / Math.Sqrt(3)
                GQ(2) = 0.5 - 0.5 / Math.Sqrt(3)
                GQ(3) = 0.5 + 0.5 / Math.Sqrt(3)
                GQ(4) = 0.5 + 0.5 / Math.Sqrt(3)

                GWEIGHT(1) = 0.25
                GWEIGHT(2) = 0.25
                GWEIGHT(3) = 0.25
                GWEIGHT(4) = 0.25

            ' 3×3 product rule on the unit square, listed with P varying fastest and then Q. The
            ' nine weights sum to 1 (4×0.0771604938 + 4×0.1234567901 + 0.1975308642).
            Case FaceShapeType.Quad8, FaceShapeType.Quad9
                If Thiselement.FaceShape(FaceID) = FaceShapeType.Quad8 Then
                    Shp = ShapeType.QUAD8
                Else
                    Shp = ShapeType.QUAD9
                End If
                Gps = 9
                GP(1) = 0.1127016654
                GP(2) = 0.5
                GP(3) = 0.8872983346
                GP(4) = 0.1127016654
                GP(5) = 0.5
                GP(6) = 0.8872983346
                GP(7) = 0.1127016654
                GP(8) = 0.5
                GP(9) = 0.8872983346

                GQ(1) = 0.1127016654
                GQ(2) = 0.1127016654
                GQ(3) = 0.1127016654
                GQ(4) = 0.5
                GQ(5) = 0.5
                GQ(6) = 0.5
                GQ(7) = 0.8872983346
                GQ(8) = 0.8872983346
                GQ(9) = 0.8872983346

                GWEIGHT(1) = 0.07716049382716049
                GWEIGHT(2) = 0.12345679012345678
                GWEIGHT(3) = 0.07716049382716049
                GWEIGHT(4) = 0.12345679012345678
                GWEIGHT(5) = 0.19753086419753085
                GWEIGHT(6) = 0.12345679012345678
                GWEIGHT(7) = 0.07716049382716049
                GWEIGHT(8) = 0.12345679012345678
                GWEIGHT(9) = 0.07716049382716049
        End Select

        ' Any face shape not matched above leaves Gps at 0, so the loop below does not run and the
        ' matrix, the face loads and the area all come back zero.
        Dim fm As Double

        '--- Loop over the integration points
        For Gauss = 1 To Gps
            GaussP = GP(Gauss)
            GaussQ = GQ(Gauss)

            '--- Calculate shape functions etc
            Thiselement.ShapeFunctions(GaussP, GaussQ, 0, g, Shp)
            Thiselement.ShapeFunctionDerivatives(GaussP, GaussQ, 0, DNDP, DNDQ, Nothing, Shp)
            ' PRIM must be cleared at each point because it accumulates. Row 1 is the tangent
            ' d(x,y,z)/dP and row 2 is d(x,y,z)/dQ, each a sum of nodal coordinates times shape
            ' derivatives.
            Array.Clear(PRIM, 0, PRIM.Length)
            For n = 1 To NFaceNodes
                PRIM(1, 1) = PRIM(1, 1) + XD(n) * DNDP(n)
                PRIM(1, 2) = PRIM(1, 2) + YD(n) * DNDP(n)
                PRIM(1, 3) = PRIM(1, 3) + Z(n) * DNDP(n)
                PRIM(2, 1) = PRIM(2, 1) + XD(n) * DNDQ(n)
                PRIM(2, 2) = PRIM(2, 2) + YD(n) * DNDQ(n)
                PRIM(2, 3) = PRIM(2, 3) + Z(n) * DNDQ(n)
            Next n

            ' This is the cross product of the two tangents; its length is the ratio of physical
            ' to reference area at this point. Example: tangents (2,0,0) and (0,3,0) give (0,0,6),
            ' so a Quad4 face with those tangents throughout gives Area = 4 × 0.25 × 6 = 6.
            xnorm = PRIM(1, 2) * PRIM(2, 3) - PRIM(1, 3) * PRIM(2, 2)
            ynorm = PRIM(1, 3) * PRIM(2, 1) - PRIM(1, 1) * PRIM(2, 3)
            znorm = PRIM(1, 1) * PRIM(2, 2) - PRIM(1, 2) * PRIM(2, 1)

            fm = GWEIGHT(Gauss) * Math.Sqrt(xnorm ^ 2 + ynorm ^ 2 + znorm ^ 2)
            Area += fm

            '--- Add contribution to P and K
            For n = 1 To NFaceNodes
                ' Each node's load is -c1 times the integral of its shape function. c0 scales the
                ' matrix of shape-function products, which is symmetric in n and node2.
                PLocal(n) = PLocal(n) + fm * g(n) * -c1
                For node2 = 1 To NFaceNodes
                    KBULK(n, node2) = KBULK(n, node2) + fm * g(n) * g(node2) * c0
                Next node2

            Next n
        Next Gauss

        '--- Expand to the dimensions of the parent element
        For n = 1 To NFaceNodes
            ' P is assigned, not added, so earlier values at face nodes are replaced and entries
            ' for nodes off the face keep whatever they held.
            P(FaceNodes(n)) = PLocal(n)
        Next n

        ' Jaco starts at zero, so after adding KBULK at parent indices the only nonzero entries of
        ' the EType-by-EType matrix couple face nodes.
        For n = 1 To NFaceNodes
            For nParent = 1 To NFaceNodes
                Jaco(FaceNodes(n), FaceNodes(nParent)) = Jaco(FaceNodes(n), FaceNodes(nParent)) + KBULK(n, nParent)
            Next nParent
        Next n

        ' One degree of freedom per node with symmetry enforcement off, so each ValueByIndex write
        ' lands only at (i, j).
        Dim ans As New ElementMatrix(Thiselement.EType, 1, Thiselement.Links, False)
        For i = 1 To Thiselement.EType
            For j = 1 To Thiselement.EType
                ans.ValueByIndex(i, j) = Jaco(i, j)
            Next j
        Next i

        AreaOutput = Area
        Return ans
    End Function

    ''' <summary>
    ''' Turns a uniform load per unit length in the U, V, W directions into end forces for a
    ''' two-node line. The total force per direction is load times length; it is rotated through the
    ''' transpose of TM and split equally, with ans(1..3) for node 1 and ans(4..6) for node 2.
    ''' </summary>
    Public Shared Function LoadVectorForcePerLengthLocal(ByVal model As ModelData, ByVal elemId As Integer, ByVal linePressureU As Double, ByVal linePressureV As Double, ByVal linePressureW As Double) As Double()

        Dim ans(6) As Double
        Dim mag(3) As Double
        Dim TM(3, 3) As Double

        Dim el As ElementWrapper = model.Element(elemId)
        Dim length As Double = el.Length3D

        ' Example: linePressureU = 10 on a length of 2 gives mag(1) = 20. If TM is the identity,
        ' ans(1) and ans(4) both end at 10.
        mag(1) = linePressureU * length
        mag(2) = linePressureV * length
        mag(3) = linePressureW * length

        OrientationTransformMatrixLine2(el, TM, model.Is3D)

        'apply TMT
        For i = 1 To 3
            For j = 1 To 3
                ans(i) = ans(i) + TM(j, i) * mag(j)
            Next j
        Next i
        ' Halving comes after the rotation, and the copy to slots 4-6 comes after the halving, so
        ' both ends get the same share.
        ans(1) = ans(1) / 2
        ans(2) = ans(2) / 2
        ans(3) = ans(3) / 2
        ans(4) = ans(1)
        ans(5) = ans(2)
        ans(6) = ans(3)

        Return ans
    End Function

    ''' <summary>
    ''' Accumulates consistent gravity loads for a plane or axisymmetric element by Gauss
    ''' integration of density × gravity × shape function. PL is added to and never cleared, so the
    ''' caller must pass a zeroed array. It uses three slots per node, with x at 3n-2 and y at 3n-1,
    ''' and leaves the z slot untouched.
    ''' </summary>
    Public Shared Sub GravityLoadVectorMembrane(ByVal thisElement As ElementWrapper, ByRef PL() As Double, ByRef gravX As Double, ByRef gravY As Double, ByVal material As MaterialWrapper, ByVal isAxi As Boolean)
        Dim II As Integer, J As Integer, GPS As Integer, THICK As Double
        Dim GP As Double, GQ As Double, GWEIGHT As Double, WST As Double
        Dim XD(2, 12) As Double, [function](4, 24) As Double, FP(12) As Double, DNDP(12) As Double, DNDQ(12) As Double, INDEX As Integer
        Dim AREA As Double

        For J = 1 To thisElement.EType
            XD(1, J) = thisElement.GetX(J) : XD(2, J) = thisElement.GetY(J)
        Next J

        ' WST is the material's first geometric property and serves as the plane thickness below.
        WST = material(MaterialProp.FirstGeometric)

        If isAxi Then
            INDEX = 4
        Else
            INDEX = 3
        End If

        ' The element supplies its own rule through NumberOfGaussianPoints(False), GP_R, GP_S and
        ' GaussWeight.
        For GPS = 1 To thisElement.NumberOfGaussianPoints(False)
            GP = thisElement.GP_R(GPS) : GQ = thisElement.GP_S(GPS)

            'Get the shape functions...
            thisElement.ShapeFunctions(GP, GQ, 0, FP)
            thisElement.ShapeFunctionDerivatives(GP, GQ, 0, DNDP, DNDQ)
            If thisElement.Inverted Then 'account for inverted isoparametric elements
                thisElement.InvertNodeValues(FP)
                thisElement.InvertNodeValues(DNDP)
                thisElement.InvertNodeValues(DNDQ)
            End If

            'Get the detJaco (Area) and the 'Function' matrix...
            If isAxi Then
                ' STDM2D returns the area scale in AREA. In the axisymmetric branch THICK keeps
                ' whatever STDM2D returns, while in the plane branch it is replaced by WST right
                ' after the call.
                Call STDM2D(FP, DNDP, DNDQ, XD, [function], AREA, THICK, 0, thisElement.EType)
            Else
                Call STDM2D(FP, DNDP, DNDQ, XD, [function], AREA, THICK, 1, thisElement.EType)
                THICK = WST
            End If

            GWEIGHT = thisElement.GaussWeight(GPS) * THICK * AREA

            For II = 1 To thisElement.EType
                ' Example: with FP(II) = 0.25, GWEIGHT = 2, gravY = -9.81 and density 1000, this
                ' point adds -4905 to node II's y slot.
                PL((II * 3) - 2) = PL((II * 3) - 2) + FP(II) * GWEIGHT * gravX * material(MaterialProp.Density)
                PL((II * 3) - 1) = PL((II * 3) - 1) + FP(II) * GWEIGHT * gravY * material(MaterialProp.Density)
            Next II
        Next GPS

        ' The 2π scaling of every node's x and y loads happens once, after all Gauss points.
        ' Moving it inside the Gauss loop would compound it.
        If isAxi Then
            'Apply correction for axisymmetry across centreline
            For II = 1 To thisElement.EType
                PL((II - 1) * 3 + 1) = PL((II - 1) * 3 + 1) * 2 * Math.PI
                PL((II - 1) * 3 + 2) = PL((II - 1) * 3 + 2) * 2 * Math.PI
            Next II
        End If
    End Sub


    ''' <summary>
    ''' Lumps a 2D beam's weight ρ·A·L half onto each end: slots 1-2 and 4-5 take x and y, and slots
    ''' 3 and 6 stay zero. Example: ρ = 2, A = 3, L = 4 and GY = -10 give ans(2) = ans(5) = -120.
    ''' </summary>
    Public Shared Function GravityLoadVector2dBeam(ByVal ThisElement As ElementWrapper, ByRef A As Double, ByRef RHO As Double, ByRef GX As Double, ByRef GY As Double) As Double()
        Dim ans(6) As Double
        ans(1) = RHO * A * ThisElement.Length2D / 2 * GX
        ans(2) = RHO * A * ThisElement.Length2D / 2 * GY
        ans(4) = RHO * A * ThisElement.Length2D / 2 * GX
        ans(5) = RHO * A * ThisElement.Length2D / 2 * GY
        Return ans
    End Function

    ''' <summary>
    ''' Splits a shell's total body force (volume × gravity × density) over its nodes with fixed
    ''' factors and adds it into LoadVector, which the caller sees changed because arrays are
    ''' references. For each listed shape the factors sum to one, so the nodal forces add back to
    ''' the total. For example, QUAD8 gives 4×(-1/12) + 4×(1/3) = 1, and TRI6 corners get nothing.
    ''' </summary>
    Public Shared Sub GravityLoadVectorShell(ByVal Model As ModelData, ByVal ThisElement As ElementWrapper, ByVal Volumina As Double, ByVal LoadVector As Double(), ByVal material As MaterialWrapper)
        Dim node As Integer
        Dim NodalFactor As Double
        Dim rx, ry, rz As Double

        'Finds fx etc on nodes given CMs body force.
        rx = Volumina * Model.GPS_gravX * material(MaterialProp.Density)
        ry = Volumina * Model.GPS_gravY * material(MaterialProp.Density)
        rz = Volumina * Model.GPS_gravZ * material(MaterialProp.Density)

        For node = 1 To ThisElement.EType
            Select Case ThisElement.Shape
                Case ShapeType.TRI6
                    If node = 2 Or node = 4 Or node = 6 Then
                        NodalFactor = 0.3333333333333333
                    Else
                        NodalFactor = 0.0#
                    End If
                Case ShapeType.QUAD4
                    NodalFactor = 0.25
                Case ShapeType.QUAD8
                    If node = 1 Or node = 3 Or node = 5 Or node = 7 Then
                        NodalFactor = -0.08333333333333333
                    Else
                        NodalFactor = 0.3333333333333333
                    End If
                Case ShapeType.QUAD9
                    NodalFactor = 0.1111111111111111
            End Select

            LoadVector((node - 1) * 3 + 1) += rx * NodalFactor
            LoadVector((node - 1) * 3 + 2) += ry * NodalFactor
            LoadVector((node - 1) * 3 + 3) += rz * NodalFactor
        Next node
    End Sub

    ''' <summary>
    ''' Uses the same half-and-half lumping as the 2D beam but in three directions, with area from
    ''' CalcArea1 and the 3D length. c is half the element mass.
    ''' </summary>
    Public Shared Function GravityLoadVector3dBeam(ByVal ThisElement As ElementWrapper, ByRef GX As Double, ByRef GY As Double, ByRef GZ As Double, material As MaterialWrapper) As Double()
        Dim ans(6) As Double
        Dim c = material(MaterialProp.Density) * material.CalcArea1() * ThisElement.Length3D / 2
        ans(1) = c * GX
        ans(2) = c * GY
        ans(3) = c * GZ
        ans(4) = c * GX
        ans(5) = c * GY
        ans(6) = c * GZ
        Return ans
    End Function

    ''' <summary>
    ''' Drives gravity loading. For each element it builds a fresh vector, fills it by analysis type
    ''' and element kind, then applies each node's x, y and z components once per load step.
    ''' Elements matching no branch, such as springs, still pass through the apply loop but
    ''' contribute only zeros.
    ''' </summary>
    Public Shared Sub GravityLoadVectors(model As ModelData, ByVal equations As ISolvable)
        Dim PL(60) As Double
        For elem As Integer = 1 To model.NEGESGlobal
            Dim ThisElement = model.Element(elem)
            Dim ThisMaterial As MaterialWrapper = ThisElement.Material
            ' A new 61-slot array per element keeps one element's loads out of the next, since the
            ' membrane and shell routines add rather than assign. Slots 1-60 allow up to twenty
            ' nodes.
            PL = New Double(60) {}
            Select Case model.AnalysisType
                Case ModelDataBase.AnalysisTypeType.Static2D, ModelDataBase.AnalysisTypeType.DynResp2D
                    If ThisElement.IsFlat Then
                        GravityLoadVectorMembrane(ThisElement, PL, model.GPS_gravX, model.GPS_gravY, ThisMaterial, False)
                    ElseIf ThisElement.IsLine And ThisMaterial.MechanicalType <> MechanicalPropertiesType.Spring Then
                        ' Routines that return arrays replace PL outright, so for beams and solids
                        ' the array size comes from those routines.
                        PL = GravityLoadVector2dBeam(ThisElement, ThisMaterial.CalcArea1, ThisMaterial(MaterialProp.Density), model.GPS_gravX, model.GPS_gravY)
                    End If
                Case ModelDataBase.AnalysisTypeType.StaticAxi, ModelDataBase.AnalysisTypeType.DynRespAxi
                    ' In axisymmetric analyses every element goes through the membrane routine
                    ' with the 2π correction, whatever its shape.
                    GravityLoadVectorMembrane(ThisElement, PL, model.GPS_gravX, model.GPS_gravY, ThisMaterial, True)
                Case ModelDataBase.AnalysisTypeType.Static3D, ModelDataBase.AnalysisTypeType.DynResp3D
                    If ThisElement.IsVolume Then
                        PL = GravityCentrifugalLoadVectorSolid(model, ThisElement, ThisMaterial(MaterialProp.Density), True)
                    ElseIf ThisElement.IsFlat Then
                        GravityLoadVectorShell(model, ThisElement, model.ElementVolume(elem), PL, ThisMaterial)
                    ElseIf ThisElement.Shape = ShapeType.LINE2 And ThisMaterial.MechanicalType <> MechanicalPropertiesType.Spring Then
                        PL = GravityLoadVector3dBeam(ThisElement, model.GPS_gravX, model.GPS_gravY, model.GPS_gravZ, ThisMaterial)
                    End If
            End Select
            ' The same element load is applied at every step, and ThisElement(node) gives the node
            ' number passed to the solver.
            For step_ As Integer = 1 To model.NSTEPGlobal
                For node = 1 To ThisElement.EType
                    equations.ApplyLoad(ThisElement(node), PointLoadType.ForceX, PL((node - 1) * 3 + 1), step_)
                    equations.ApplyLoad(ThisElement(node), PointLoadType.ForceY, PL((node - 1) * 3 + 2), step_)
                    equations.ApplyLoad(ThisElement(node), PointLoadType.ForceZ, PL((node - 1) * 3 + 3), step_)
                Next node
            Next step_
        Next elem
    End Sub


    ''' <summary>
    ''' Centrifugal counterpart of the shell gravity routine. The scalar volume·ρ·ω² is used for all
    ''' three directions, then the component matching CentrifugalAxis (1 = x, 2 = y, 3 = z) is
    ''' zeroed. Each node gets that scalar times its own coordinate times the shape factor, so the
    ''' force grows with the coordinate.
    ''' </summary>
    Public Shared Sub CentrifugalLoadVectorShell(ByVal Model As ModelData, ByVal ThisElement As ElementWrapper, ByVal Volumina As Double, ByVal LoadVector As Double(), ByVal material As MaterialWrapper)
        Dim node As Integer
        Dim NodalFactor As Double
        Dim px, py, pz As Double  'Actual forces at centre of mass

        px = Volumina * material(MaterialProp.Density) * Model.AngularVelocity ^ 2
        py = px
        pz = px
        Select Case Model.CentrifugalAxis
            Case 1
                px = 0
            Case 2
                py = 0
            Case 3
                pz = 0
        End Select

        For node = 1 To ThisElement.EType
            Select Case ThisElement.Shape
                Case ShapeType.TRI6
                    If node = 2 Or node = 4 Or node = 6 Then
                        NodalFactor = 0.3333333333333333
                    Else
                        NodalFactor = 0
                    End If
                Case ShapeType.QUAD4
                    NodalFactor = 0.25
                Case ShapeType.QUAD8
                    If node = 1 Or node = 3 Or node = 5 Or node = 7 Then
                        NodalFactor = -0.08333333333333333
                    Else
                        NodalFactor = 0.3333333333333333
                    End If
                Case ShapeType.QUAD9
                    NodalFactor = 0.1111111111111111
            End Select
            ' Example: axis 3 on a QUAD4 with volume·ρ·ω² = 8 gives a node at x = 2 an x force of
            ' 8 × 2 × 0.25 = 4 and no z force.
            LoadVector((node - 1) * 3 + 1) += px * ThisElement.GetX(node) * NodalFactor
            LoadVector((node - 1) * 3 + 2) += py * ThisElement.GetY(node) * NodalFactor
            LoadVector((node - 1) * 3 + 3) += pz * ThisElement.GetZ(node) * NodalFactor
        Next node
    End Sub

    ''' <summary>
    ''' Integrates ρ·ω²·r·N over a plane or axisymmetric element, where r is the x or y coordinate
    ''' interpolated at each Gauss point. It adds into PPL1 with the same three-slot layout and the
    ''' same rule that the caller must pass a zeroed array as the gravity membrane routine.
    ''' </summary>
    Public Shared Sub CentrifugalLoadVectorMembrane(ByVal model As ModelData, ByVal thisElement As ElementWrapper, ByRef PPL1() As Double, ByVal material As MaterialWrapper, ByVal isAxi As Boolean)
        Dim II As Integer, J As Integer, GPS As Integer, index As Integer
        Dim GP As Double, GQ As Double, GWEIGHT As Double
        Dim XD(2, 12) As Double, jacobian(4, 24) As Double, FP(12) As Double, BodyForce(24) As Double, DNDP(12) As Double, DNDQ(12) As Double
        Dim detJaco As Double, WST As Double, AREA As Double
        Dim rx As Double, ry As Double, Rbar As Double, R As Double

        For J = 1 To thisElement.EType
            XD(1, J) = thisElement.GetX(J) : XD(2, J) = thisElement.GetY(J)
        Next J

        WST = material(MaterialProp.FirstGeometric)
        If isAxi Then
            index = 4
        Else
            index = 3
        End If

        'Calculate Body force vector contributions...
        For GPS = 1 To thisElement.NumberOfGaussianPoints(False)
            GP = thisElement.GP_R(GPS) : GQ = thisElement.GP_S(GPS)

            'Get the shape functions...
            thisElement.ShapeFunctions(GP, GQ, 0, FP)
            thisElement.ShapeFunctionDerivatives(GP, GQ, 0, DNDP, DNDQ)
            If thisElement.Inverted Then 'account for inverted isoparametric elements
                thisElement.InvertNodeValues(FP)
                thisElement.InvertNodeValues(DNDP)
                thisElement.InvertNodeValues(DNDQ)
            End If

            'Get the detJaco (Area) and the 'Function' matrix...
            If isAxi Then
                Call STDM2D(FP, DNDP, DNDQ, XD, jacobian, AREA, detJaco, 0, thisElement.EType)
            Else
                Call STDM2D(FP, DNDP, DNDQ, XD, jacobian, AREA, detJaco, 1, thisElement.EType)
                ' As in the gravity routine, plane elements replace the STDM2D factor with the
                ' material thickness WST.
                detJaco = WST
            End If

            'Calculate the total weight for the element...
            GWEIGHT = thisElement.GaussWeight(GPS) * detJaco * AREA

            'Add to the body force vector for the element...
            rx = 0 : ry = 0
            ' And binds tighter than Or here, so rx is computed for axis 2 in any model, but for
            ' axis 3 only when the model is not axisymmetric. Rbar is the x coordinate
            ' interpolated from the shape functions.
            If model.CentrifugalAxis = 2 Or model.CentrifugalAxis = 3 And Not model.IsAxisymmetric Then
                Rbar = 0
                For J = 1 To thisElement.EType
                    Rbar += FP(J) * XD(1, J)
                Next J
                rx = material(MaterialProp.Density) * model.AngularVelocity ^ 2 * Rbar
            End If
            ' ry needs axis 1 or 3 together with a non-axisymmetric model. With axis 3 both rx and
            ' ry act, giving a pull in the x-y plane.
            If model.CentrifugalAxis = 1 And Not model.IsAxisymmetric Or model.CentrifugalAxis = 3 And Not model.IsAxisymmetric Then
                R = 0
                For J = 1 To thisElement.EType
                    R += FP(J) * XD(2, J)
                Next J
                ry = material(MaterialProp.Density) * model.AngularVelocity ^ 2 * R
            End If

            For II = 1 To thisElement.EType
                PPL1((II * 3) - 2) = PPL1((II * 3) - 2) + FP(II) * GWEIGHT * rx
                PPL1((II * 3) - 1) = PPL1((II * 3) - 1) + FP(II) * GWEIGHT * ry
            Next II
        Next GPS

        ' Applies the same single 2π scaling of x and y loads as the gravity membrane routine,
        ' after integration.
        If isAxi Then
            'Apply correction for axisymmetry across centreline
            For II = 1 To thisElement.EType
                PPL1((II - 1) * 3 + 1) = PPL1((II - 1) * 3 + 1) * 2 * Math.PI
                PPL1((II - 1) * 3 + 2) = PPL1((II - 1) * 3 + 2) * 2 * Math.PI
            Next II
        End If
    End Sub


    ''' <summary>
    ''' Lumps a 2D beam's centrifugal load. Each end gets half the mass dv at a point a quarter of
    ''' the way in from that end, and the force is ω² times that point's coordinate times dv/2.
    ''' Example: x1 = 0 and x2 = 4 give xlocal1 = 1 and xlocal2 = 3, so with axis 2 node 2 carries
    ''' three times node 1's x force.
    ''' </summary>
    Public Shared Function CentrifugalLoadVectorBeam2d(ByVal ThisElement As ElementWrapper, ByVal Model As ModelData, ByVal material As MaterialWrapper) As Double()
        Dim dv As Double
        Dim ans(6) As Double

        dv = ThisElement.Length2D * material(MaterialProp.Density) * material.CalcArea1

        '18/2/05 error when distributed from centre of mass
        Dim xlocal1 As Double = 0.75 * ThisElement.GetX(1) + 0.25 * ThisElement.GetX(2)
        Dim xlocal2 As Double = 0.75 * ThisElement.GetX(2) + 0.25 * ThisElement.GetX(1)

        Dim ylocal1 As Double = 0.75 * ThisElement.GetY(1) + 0.25 * ThisElement.GetY(2)
        Dim ylocal2 As Double = 0.75 * ThisElement.GetY(2) + 0.25 * ThisElement.GetY(1)

        ' Axis 1 loads only y, axis 2 only x, and axis 3 both. Any other axis value returns all
        ' zeros.
        Select Case Model.CentrifugalAxis
            Case 1
                ans(2) += (Model.AngularVelocity ^ 2) * ylocal1 * dv / 2
                ans(5) += (Model.AngularVelocity ^ 2) * ylocal2 * dv / 2
            Case 2
                ans(1) += (Model.AngularVelocity ^ 2) * xlocal1 * dv / 2
                ans(4) += (Model.AngularVelocity ^ 2) * xlocal2 * dv / 2
            Case 3
                ans(1) += (Model.AngularVelocity ^ 2) * xlocal1 * dv / 2
                ans(2) += (Model.AngularVelocity ^ 2) * ylocal1 * dv / 2
                ans(4) += (Model.AngularVelocity ^ 2) * xlocal2 * dv / 2
                ans(5) += (Model.AngularVelocity ^ 2) * ylocal2 * dv / 2
        End Select

        Return ans
    End Function

    ''' <summary>
    ''' 3D version of the beam routine. Axes 1 and 2 load the two components other than their own,
    ''' while axis 3 loads only x and y, so zlocal values matter only for axes 1 and 2.
    ''' </summary>
    Public Shared Function CentrifugalLoadVectorBeam3d(ByVal ThisElement As ElementWrapper, ByVal Model As ModelData, ByVal ElemID As Integer, ByVal material As MaterialWrapper) As Double()
        Dim dv As Double
        Dim ans(6) As Double

        dv = ThisElement.Length3D * material(MaterialProp.Density) * material.CalcArea1

        '18/2/05 error when distributed from centre of mass
        Dim xlocal1 As Double = 0.75 * ThisElement.GetX(1) + 0.25 * ThisElement.GetX(2)
        Dim xlocal2 As Double = 0.75 * ThisElement.GetX(2) + 0.25 * ThisElement.GetX(1)

        Dim ylocal1 As Double = 0.75 * ThisElement.GetY(1) + 0.25 * ThisElement.GetY(2)
        Dim ylocal2 As Double = 0.75 * ThisElement.GetY(2) + 0.25 * ThisElement.GetY(1)

        Dim zlocal1 As Double = 0.75 * ThisElement.GetZ(1) + 0.25 * ThisElement.GetZ(2)
        Dim zlocal2 As Double = 0.75 * ThisElement.GetZ(2) + 0.25 * ThisElement.GetZ(1)

        Select Case Model.CentrifugalAxis
            Case 1
                ans(2) += (Model.AngularVelocity ^ 2) * ylocal1 * dv / 2
                ans(3) += (Model.AngularVelocity ^ 2) * zlocal1 * dv / 2
                ans(5) += (Model.AngularVelocity ^ 2) * ylocal2 * dv / 2
                ans(6) += (Model.AngularVelocity ^ 2) * zlocal2 * dv / 2
            Case 2
                ans(1) += (Model.AngularVelocity ^ 2) * xlocal1 * dv / 2
                ans(3) += (Model.AngularVelocity ^ 2) * zlocal1 * dv / 2
                ans(4) += (Model.AngularVelocity ^ 2) * xlocal2 * dv / 2
                ans(6) += (Model.AngularVelocity ^ 2) * zlocal2 * dv / 2
            Case 3
                ans(1) += (Model.AngularVelocity ^ 2) * xlocal1 * dv / 2
                ans(2) += (Model.AngularVelocity ^ 2) * ylocal1 * dv / 2
                ans(4) += (Model.AngularVelocity ^ 2) * xlocal2 * dv / 2
                ans(5) += (Model.AngularVelocity ^ 2) * ylocal2 * dv / 2
        End Select

        Return ans
    End Function

    ''' <summary>
    ''' Drives centrifugal loading the same way as GravityLoadVectors: a fresh array per element,
    ''' dispatch on analysis type, then the same x, y and z values applied at every step. Only
    ''' Static2D, StaticAxi and Static3D fill loads, and other analysis types apply zeros.
    ''' </summary>
    Public Shared Sub CentrifugalLoadVectors(ByRef Model As ModelData, ByVal Equations As ISolvable)
        Dim PPL1(60) As Double
        For elemnum As Integer = 1 To Model.NEGESGlobal
            Dim ThisElement = Model.Element(elemnum)
            Dim ThisMaterial = ThisElement.Material
            PPL1 = New Double(60) {}
            Select Case Model.AnalysisType
                Case ModelDataBase.AnalysisTypeType.Static2D, ModelDataBase.AnalysisTypeType.StaticAxi
                    'Check it's a membrane element, calculate...
                    If ThisElement.IsFlat Then
                        ' isAxi comes from Model.IsAxisymmetric rather than from the analysis
                        ' type, so the 2π correction follows that flag.
                        CentrifugalLoadVectorMembrane(Model, ThisElement, PPL1, ThisMaterial, Model.IsAxisymmetric)
                    ElseIf ThisElement.Shape = ShapeType.LINE2 And ThisMaterial.MechanicalType <> MechanicalPropertiesType.Spring Then
                        PPL1 = CentrifugalLoadVectorBeam2d(ThisElement, Model, ThisMaterial)
                    End If
                Case ModelDataBase.AnalysisTypeType.Static3D
                    If ThisElement.IsVolume Then
                        PPL1 = GravityCentrifugalLoadVectorSolid(Model, ThisElement, ThisMaterial(MaterialProp.Density), False)
                    ElseIf ThisElement.IsFlat Then
                        CentrifugalLoadVectorShell(Model, ThisElement, Model.ElementVolume(elemnum), PPL1, ThisMaterial)
                    ElseIf ThisElement.Shape = ShapeType.LINE2 And ThisMaterial.MechanicalType <> MechanicalPropertiesType.Spring Then
                        PPL1 = CentrifugalLoadVectorBeam3d(ThisElement, Model, elemnum, ThisMaterial)
                    End If
            End Select

            For StepN As Integer = 1 To Model.NSTEPGlobal
                For iloc = 1 To ThisElement.EType

                    'Global addressing...
                    Equations.ApplyLoad(ThisElement(iloc), PointLoadType.ForceX, PPL1((iloc - 1) * 3 + 1), StepN)
                    Equations.ApplyLoad(ThisElement(iloc), PointLoadType.ForceY, PPL1((iloc - 1) * 3 + 2), StepN)
                    Equations.ApplyLoad(ThisElement(iloc), PointLoadType.ForceZ, PPL1((iloc - 1) * 3 + 3), StepN)

                Next iloc
            Next StepN
        Next elemnum
    End Sub

End Class


''' <summary>
''' Dense element matrix with DofsPerNode rows and columns per node, addressed from 1, together with
''' the element's node links.
''' </summary>
Public Class ElementMatrix

    Private Matrix(,) As Double
    Private _NumberOfNodes As Integer
    Private _DofsPerNode As Integer
    Private Links() As Integer
    Private EnforceSymmetry As Boolean

    Public Sub New(ByVal numberOfNodes As Integer, ByVal dofPerNode As Integer, ByVal links As Integer(), Optional ByVal enforceSymmetry As Boolean = True)
        _NumberOfNodes = numberOfNodes
        _DofsPerNode = dofPerNode
        Me.Links = links
        Me.EnforceSymmetry = enforceSymmetry
        ' Sized n·d in each direction as a 0-based array, so row and column 0 exist but go unused.
        ' For 8 nodes at 3 dofs, indices 1..24 are valid.
        ReDim Matrix(numberOfNodes * dofPerNode, numberOfNodes * dofPerNode)
    End Sub

    ''' <summary>
    ''' Returns the stored link for a local node. Links holds the array passed to the constructor by
    ''' reference, so later changes to that array show here.
    ''' </summary>
    Public ReadOnly Property GlobalNode(ByVal localNode As Integer) As Integer
        Get
            Return Links(localNode)
        End Get
    End Property

    ''' <summary>
    ''' The setter writes (row, col) and, when symmetry is enforced, mirrors the value to (col,
    ''' row), so writing one triangle fills both.
    ''' </summary>
    Default Public Property ValueByIndex(ByVal row As Integer, ByVal col As Integer) As Double
        Get
            Return Matrix(row, col)
        End Get
        Set(ByVal value As Double)
            Matrix(row, col) = value
            If EnforceSymmetry Then Matrix(col, row) = value
        End Set
    End Property

    Public ReadOnly Property NumberOfNodes() As Integer
        Get
            Return _NumberOfNodes
        End Get
    End Property
    Public ReadOnly Property DofsPerNode() As Integer
        Get
            Return _DofsPerNode
        End Get
    End Property
End Class
