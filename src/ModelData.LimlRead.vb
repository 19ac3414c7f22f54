' Builds a model by walking the children of a LIML root element in a fixed order: analysis
' settings, physics constants, output file names, nodes, materials, elements, components, nodal
' and selection properties, initial conditions, load cases, loads, coupled DOFs, damping ratios,
' tables and stored results. Every section is entered with MoveToChild and left with MoveToParent,
' so each later lookup starts again from the root. Several readers share state built earlier: the
' dictionary returned by the material reader goes to the component reader, the named selections go
' to the selection, initial-condition and load-case readers, and the radiation flag goes to many
' of them. After everything is read, format 7 files get conversions that need the complete node
' and element tables.
Partial Friend Class ModelData
    Inherits ModelDataBase

#Region " limlfiletoclass "

    ''' <exclude/>
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal forPostPro As Boolean, ByVal fileFormatVersion As Integer)
        ' Runs the other constructor first to set up an empty model. VB requires this call to be
        ' the first statement, and every read below fills that model in place.
        Me.New(forPostPro)

        '----------------------------------------------------------------
        ' FIRST, EXTRACT ALL OF THE RELEVANT DATA FROM THE LIML SECTIONS
        '----------------------------------------------------------------

        Dim LegacyRadiationExists As Boolean = False
        ' Only the presence of a radiation child is tested; MoveToParent undoes the move at once.
        ' The resulting flag is passed to the materials, nodal properties, selection properties,
        ' initial conditions, field values and time steps readers.
        If xpiter.Current.MoveToChild("radiation", "") Then
            xpiter.Current.MoveToParent()
            FileReadError( _
"All temperature values will be converted from degrees Celsius to kelvin by adding 273.15." & vbCrLf & _
vbCrLf & _
"This model was created with a previous version of LISA and contains radiation boundary conditions on element faces. Previous versions of LISA required temperatures to be specified in degrees Celsius when radiation boundary conditions were present. This version of LISA requires temperatures to be specified in absolute units when radiation boundary conditions are present.")
            LegacyRadiationExists = True
        End If

        Dim ElemNum, NodeNum As Integer
        ' Stays unset unless one of the type codes below records it. Only the special-case Select
        ' Case at the end reads it.
        Dim OldAnalysisCode As String
        ' Indexed by node id. It marks which ids were really listed in the file, as opposed to ids
        ' filled in as padding.
        Dim NoAFlags() As Boolean
        Dim LCNumberOfLoadCases As Integer
        Dim IsLoadCaseSingular As Boolean

        Dim DampRatio As Double
        Dim TimeSet As Integer
        Dim Temp As String
        Dim ts As Double
        Dim ux, uy, uz As Double
        If xpiter.Current.MoveToChild("analysis", "") Then

            ' Every comparison below upper-cases this value, so a lowercase code such as "s21"
            ' matches too.
            Temp = xpiter.Current.GetAttribute("type", "")
            ' These first codes only produce a message; they do not set OldAnalysisCode. Any
            ' change of type for them comes only from SetAnalysisTypeByCode below.
            If Temp.ToUpper = "N21" Then
                FileReadError( _
"Analysis type ""2D Navier Stokes Quad8"" (N21) is no longer supported. " & _
"The loaded model will be converted to the enhanced ""2D Navier Stokes"".")
            End If
            If Temp.ToUpper = "NA1" Then
                FileReadError( _
"Analysis type ""Axisymmetric Navier Stokes Quad8"" (NA1) is no longer supported. " & _
"The loaded model will be converted to the enhanced ""Axisymmetric Navier Stokes"".")
            End If
            If Temp.ToUpper = "V23" Then
                FileReadError( _
"Analysis type ""Transverse Vibration of Membrane with Gradients"" (V32) is no longer supported. " & _
"The loaded model will be converted to the enhanced ""Transverse Vibration of Membrane"" " & _
"which provides the same functionality.")
            End If
            If Temp.ToUpper = "F26" Then
                FileReadError( _
"Analysis type ""Wave Motion in a Basin"" (F26) is no longer supported.")
            End If
            If Temp.ToUpper = "F27" Then
                FileReadError( _
"Analysis type ""Wave Motion in a Basin with Gradients"" (F27) is no longer supported.")
            End If
            If Temp.ToUpper = "E22" Then
                FileReadError( _
"Analysis type ""2D EM Waves in a Waveguide with Gradients"" (E22) is no longer supported. " & _
"The loaded model will be converted to the enhanced ""2D EM Waves in a Waveguide"" " & _
"which provides the same functionality.")
            End If
            If Temp.ToUpper = "A21" Then
                FileReadError( _
"Analysis type ""2D Acoustic Waves with Gradients"" (A21) is no longer supported. " & _
"The loaded model will be converted to the enhanced ""2D Acoustic Cavity Modes"" " & _
"which provides the same functionality.")
            End If
            ' Recording S21 makes the end section zero all Z coordinates and give every element a
            ' global X orientation vector.
            If Temp.ToUpper = "S21" Then
                OldAnalysisCode = "S21"
                FileReadError( _
"Analysis type ""2D Static - Plate"" (S21) is no longer supported. " & _
"The loaded model will be converted to ""3D Static - General"" " & _
"which provides equivalent functionality.")
            End If
            ' From here on, each removed code is recorded in OldAnalysisCode and also reported.
            If Temp.ToUpper = "F24" Then
                OldAnalysisCode = "F24"
                FileReadError( _
"Analysis type ""2D Fluid - Transient Porous"" (F24) is no longer supported.")
            End If
            If Temp.ToUpper = "F34" Then
                OldAnalysisCode = "F34"
                FileReadError( _
"Analysis type ""3D Fluid - Transient Porous"" (F34) is no longer supported.")
            End If
            If Temp.ToUpper = "FA4" Then
                OldAnalysisCode = "FA4"
                FileReadError( _
"Analysis type ""Axisymmetric Fluid - Transient Porous"" (FA4) is no longer supported.")
            End If
            If Temp.ToUpper = "D10" Then
                OldAnalysisCode = "D10"
                FileReadError( _
"Analysis type ""1D Dynamic Response - Bar"" (D10) is no longer supported.")
            End If
            If Temp.ToUpper = "V10" Then
                OldAnalysisCode = "V10"
                FileReadError( _
"Analysis type ""1D Modal Vibration - Bar"" (V10) is no longer supported.")
            End If
            If Temp.ToUpper = "M10" Then
                OldAnalysisCode = "M10"
                FileReadError( _
"Analysis type ""1D Modal Response - Bar"" (M10) is no longer supported.")
            End If
            If Temp.ToUpper = "V11" Then
                OldAnalysisCode = "V11"
                FileReadError( _
"Analysis type ""1D Modal Vibration - Beam"" (V11) is no longer supported.")
            End If
            If Temp.ToUpper = "M11" Then
                OldAnalysisCode = "M11"
                FileReadError( _
"Analysis type ""1D Modal Response - Beam"" (M11) is no longer supported.")
            End If
            If Temp.ToUpper = "F21" Then
                OldAnalysisCode = "F21"
                FileReadError( _
"Analysis type ""2D Fluid - Stream Function"" (F21) is no longer supported.")
            End If
            If Temp.ToUpper = "F10" Then
                OldAnalysisCode = "F10"
                FileReadError( _
"Analysis type ""1D Hydrodynamic Lubrication"" (F10) is no longer supported.")
            End If
            If Temp.ToUpper = "FA0" Then
                OldAnalysisCode = "FA0"
                FileReadError( _
"Analysis type ""Axisymmetric Fluid - Velocity Potential"" (FA0) is no longer supported.")
            End If
            If Temp.ToUpper = "EA0" Then
                OldAnalysisCode = "EA0"
                FileReadError( _
"Analysis type ""Axisymmetric - DC Current"" (EA0) is no longer supported.")
            End If
            If Temp.ToUpper = "EA3" Then
                OldAnalysisCode = "EA3"
                FileReadError( _
"Analysis type ""Axisymmetric - Electrostatic"" (EA3) is no longer supported.")
            End If
            If Temp.ToUpper = "EA4" Then
                OldAnalysisCode = "EA4"
                FileReadError( _
"Analysis type ""Axisymmetric - Magnetostatic"" (EA4) is no longer supported.")
            End If
            If Temp.ToUpper = "TA0" Then
                OldAnalysisCode = "TA0"
                FileReadError( _
"Analysis type ""Axisymmetric - Thermal Steady State"" (TA0) is no longer supported.")
            End If
            If Temp.ToUpper = "TA1" Then
                OldAnalysisCode = "TA1"
                FileReadError( _
"Analysis type ""Axisymmetric - Thermal Transient"" (TA1) is no longer supported.")
            End If
            ' T20, T21 and E20 are recorded so that the end section calls Convert2dThermalOrDCTo3d
            ' on the fully loaded model.
            If Temp.ToUpper = "T20" Then
                OldAnalysisCode = "T20"
                FileReadError( _
"Analysis type ""2D Thermal Steady State"" (T20) is no longer supported. " & _
"The loaded model will be converted to ""Thermal Steady State"" (3D) " & _
"which provides the same functionality.")
            End If
            If Temp.ToUpper = "T21" Then
                OldAnalysisCode = "T21"
                FileReadError( _
"Analysis type ""2D Thermal Transient"" (T21) is no longer supported. " & _
"The loaded model will be converted to ""Thermal Transient"" (3D) " & _
"which provides the same functionality.")
            End If
            If Temp.ToUpper = "E20" Then
                OldAnalysisCode = "E20"
                FileReadError( _
"Analysis type ""DC Current Flow 2D"" (E20) is no longer supported. " & _
"The loaded model will be converted to ""DC Current Flow"" (3D) " & _
"which provides the same functionality.")
            End If

            ' The raw attribute is passed here, not the upper-cased copy. AnalysisType, which many
            ' later readers receive as flags, is set by this call, so this section has to be read
            ' first.
            If SetAnalysisTypeByCode( _
                xpiter.Current.GetAttribute("type", "")) = False Then _
                FileReadError("Invalid analysis type '" & _
                xpiter.Current.GetAttribute("type", "") & "'")

            ' Only the exact lowercase words "direct" or "iterative" change the solver. Any other
            ' value, or a missing one, leaves whatever the base constructor set.
            Dim SolverTypeString As String = xpiter.Current.GetAttribute("eigensolver", "")
            If SolverTypeString = "direct" Then
                EigenMatrixSolver = EigenMatrixSolverType.DIRECT
            ElseIf SolverTypeString = "iterative" Then
                EigenMatrixSolver = EigenMatrixSolverType.ITERATIVE
            End If

            Temp = xpiter.Current.GetAttribute("dralgorithm", "")
            ' The value is trimmed and upper-cased before matching. An empty value or NEWMARK
            ' leaves the default. Houbolt and Wilson are reported and also fall back to the
            ' default, and only CENTRAL sets a flag.
            Select Case LTrim(RTrim(UCase(Temp)))
                Case "CENTRAL" : CentralDifference = True
                Case "HOUBOLT" : FileReadError("Houbolt solver is no longer supported. Newmark will be used instead")
                Case "WILSON" : FileReadError("Wilson solver is no longer supported. Newmark will be used instead")
                Case "NEWMARK", "" 'do nothing
                Case Else : FileReadError("Invalid value for dralgorithm: " & Temp)
            End Select

            'set NumberOfTimeSteps so TimeSets can be added if necessary
            NumberOfTimeSteps = Lisa8.valint(xpiter.Current.GetAttribute("timesteps", ""))

            ' The same attribute is kept in the local ts as well. ts is later passed to
            ' SelectionProperties.ReadLimlFile, while the single unnamed load case gets 0 instead.
            TimeStepSize = Lisa8.valdbl(xpiter.Current.GetAttribute("stepsize", ""))

            ts = Lisa8.valdbl(xpiter.Current.GetAttribute("stepsize", ""))

            ' In format 8 the output step count comes from decimationnumber. Format 7 takes it
            ' from numberoftimesteps in the output section below.
            If (fileFormatVersion = 8) Then
                Out_NumberOfTimeSteps = Lisa8.valint(xpiter.Current.GetAttribute("decimationnumber", ""))
            End If

            GPF_TOL = Lisa8.valdbl(xpiter.Current.GetAttribute("tol", ""))
            GPF_RELAX = Lisa8.valdbl(xpiter.Current.GetAttribute("relax", ""))
            ' The attribute name depends on the format: "modes" for 7 and "maxmode" for 8. Any
            ' other version leaves NumberOfModes untouched.
            If (fileFormatVersion = 7) Then
                NumberOfModes = CInt(Lisa8.valdbl(xpiter.Current.GetAttribute("modes", "")))
            ElseIf (fileFormatVersion = 8) Then
                NumberOfModes = CInt(Lisa8.valdbl(xpiter.Current.GetAttribute("maxmode", "")))
            End If
            EigenShiftPoint = Lisa8.valdbl(xpiter.Current.GetAttribute("shift", ""))

            ' Returns to the root so the next MoveToChild searches siblings of "analysis" rather
            ' than its children.
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild("physics", "") Then
            PermeabilityOfFreeSpace = Valdbl(xpiter.Current.GetAttribute("u0", ""))
            PermittivityOfFreeSpace = Valdbl(xpiter.Current.GetAttribute("e0", ""))
            StefanBoltzmann = Valdbl(xpiter.Current.GetAttribute("stefan", ""))
            ' In format 7 the ambient pressure is read only to warn when it is nonzero; it is not
            ' stored anywhere.
            If (fileFormatVersion = 7) Then
                Dim ambientpressure As Double = Lisa8.Valdbl(xpiter.Current.GetAttribute("ambientpressure", ""))
                If (ambientpressure <> 0) Then
                    FileReadError("Ambient pressure (" & ambientpressure & ") is no longer used and will be removed from the loaded model.")
                End If
            End If
            xpiter.Current.MoveToParent()
        End If

        'Collect data associated with old output solution files
        'The "output" LIML section is no longer available in version 8
        'This data will be salvaged from the "solutionfile", "stiffnessmatrixfile"... LIML sections
        If (fileFormatVersion = 7) Then
            ' Format 7 keeps all output file names in one element. A single matrixformat value
            ' sets both square-matrix flags together: both True for "dense" and both False for
            ' anything else.
            If xpiter.Current.MoveToChild("output", "") Then
                If CommonCode.WordToBool(xpiter.Current.GetAttribute("outfile", "")) Then FileReadError(
                    "Legacy .out file is no longer supported. Please use table to save the solution to a text file.")
                Out_solutionfile = xpiter.Current.GetAttribute("solutionfile", "")
                Out_stiffnessfile = xpiter.Current.GetAttribute("stiffnessmatrixfile", "")
                Out_massfile = xpiter.Current.GetAttribute("massmatrixfile", "")
                Out_loadvectorfile = xpiter.Current.GetAttribute("loadvectorfile", "")
                Out_DOFreorderfile = xpiter.Current.GetAttribute("dofnumberfile", "")
                'Se o código estiver operando em modo de álgebra linear densa, salvaremos matrizes na forma de matrizes densas!
                If xpiter.Current.GetAttribute("matrixformat", "").Trim().tolower() = "dense" Then
                    Out_SquareMatrixStiffness = True
                    Out_SquareMatrixMass = True
                Else
                    Out_SquareMatrixStiffness = False
                    Out_SquareMatrixMass = False
                End If
                Out_NumberOfTimeSteps = Lisa8.valint(xpiter.Current.GetAttribute("numberoftimesteps", ""))
                xpiter.Current.MoveToParent()
            End If
        ElseIf (fileFormatVersion = 8) Then
            ' Format 8 gives each output file its own element. Each element is optional, and a
            ' missing one leaves the matching field as the base constructor set it.
            If xpiter.Current.MoveToChild("solutionfile", "") Then
                Out_solutionfile = xpiter.Current.GetAttribute("filename", "")
                xpiter.Current.MoveToParent()
            End If
            If xpiter.Current.MoveToChild("stiffnessmatrixfile", "") Then
                Out_stiffnessfile = xpiter.Current.GetAttribute("filename", "")
                ' Here the flag is only ever set to True. A format value other than "dense" leaves
                ' its earlier value in place.
                If xpiter.Current.GetAttribute("format", "").Trim().tolower() = "dense" Then
                    Out_SquareMatrixStiffness = True
                End If
                xpiter.Current.MoveToParent()
            End If
            If xpiter.Current.MoveToChild("massmatrixfile", "") Then
                Out_massfile = xpiter.Current.GetAttribute("filename", "")
                If xpiter.Current.GetAttribute("format", "").Trim().tolower() = "dense" Then
                    Out_SquareMatrixMass = True
                End If
                xpiter.Current.MoveToParent()
            End If
            If xpiter.Current.MoveToChild("loadvectorfile", "") Then
                Out_loadvectorfile = xpiter.Current.GetAttribute("filename", "")
                xpiter.Current.MoveToParent()
            End If
            If xpiter.Current.MoveToChild("dofnumberfile", "") Then
                Out_DOFreorderfile = xpiter.Current.GetAttribute("filename", "")
                xpiter.Current.MoveToParent()
            End If
        End If

        ' Starts with indices 0 to 50000. The ReDim Preserve below doubles past the largest id
        ' seen; for example, nid 60000 grows the array to 0 to 120000.
        ReDim NoAFlags(50000)
        If xpiter.Current.MoveToChild("node", "") Then
            Do
                ' Ids may arrive out of order or with gaps. The loop adds blank nodes at (0,0,0)
                ' for every id from the current count + 1 up to NodeNum, so the indexers below
                ' have a slot. If NodeNum is already within the count, the loop does nothing.
                NodeNum = valint(xpiter.Current.GetAttribute("nid", ""))
                For n As Integer = NNGESGlobal + 1 To NodeNum
                    AddNode(0, 0, 0)
                Next
                ' The class's default indexer stores the first coordinate, next to YGlobal and
                ' ZGlobal. The axisymmetric swap at the end treats it as X.
                Me(NodeNum, False) = Valdbl(xpiter.Current.GetAttribute("x", ""))
                YGlobal(NodeNum, False) = Valdbl(xpiter.Current.GetAttribute("y", ""))
                ZGlobal(NodeNum, False) = Valdbl(xpiter.Current.GetAttribute("z", ""))
                If NodeNum > UBound(NoAFlags) Then _
                    ReDim Preserve NoAFlags(NodeNum * 2)
                ' Only ids that really appear are flagged; padding nodes stay False.
                NoAFlags(NodeNum) = True
            Loop While xpiter.Current.MoveToNext("node", "")
            xpiter.Current.MoveToParent()
        End If
        ' Checks every id up to the final count. For example, nids 1, 2 and 5 create padding nodes
        ' 3 and 4, and both are reported as missing.
        For n As Integer = 1 To NNGESGlobal
            If NoAFlags(n) = False Then _
                FileReadError("Node " & n & " is missing. " & _
                "Node numbers must be continuous.")
        Next

        ' Materials are read after the analysis type is known and before elements. The returned
        ' dictionary is handed to Components.ReadLimlFile further down.
        Dim Limls As Dictionary(Of Integer, String) = Materials.ReadLimlFile(xpiter, AnalysisType, LegacyRadiationExists, fileFormatVersion)

        ' Elements are nested in elset containers. The inner MoveToParent returns to the elset and
        ' the outer one returns to the root.
        If xpiter.Current.MoveToChild("elset", "") Then
            Do
                If xpiter.Current.MoveToChild("elem", "") Then
                    Do
                        ElemNum = Valint(xpiter.Current.GetAttribute("eid", ""))
                        ' Pads with empty elements in the same way as nodes, so that
                        ' ElementShape(ElemNum) and element(ElemNum) exist.
                        For n As Integer = NEGESGlobal + 1 To ElemNum
                            AddElement()
                        Next
                        'It is assumed that the element has the standard 
                        'orientation. (The orientation description as used 
                        'in ShellElementOrientation is discarded).
                        ElementShape(ElemNum) = _
                            ElementWrapper.ShapeByName(xpiter.Current.GetAttribute("shape", ""))

                        ' The QUAD12 to QUAD4 swap happens before SetLinksWithList. That way the
                        ' node list is attached to an element whose shape is already final.
                        If (fileFormatVersion = 7 AndAlso ElementShape(ElemNum) = ShapeType.QUAD12) Then
                            FileReadError("Element " & ElemNum & " is QUAD12. This is no longer available and will be converted to QUAD4.")
                            ElementShape(ElemNum) = ShapeType.QUAD4
                        End If

                        SetLinksWithList(ElemNum, _
                            xpiter.Current.GetAttribute("nodes", ""))

                        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        'These are the true values for truss and orientation
                        'If element is a truss, the shell orientation does not apply.

                        'Read in truss flag
                        'If truss flag is not present, then must be false. 
                        If (xpiter.Current.GetAttribute("truss", "").Trim().tolower() = CommonCode.BoolToWord(True)) Then
                            ' Truss is True only when the trimmed, lowercased attribute equals
                            ' BoolToWord(True). A missing attribute gives False.
                            element(ElemNum).Truss = True
                        Else
                            element(ElemNum).Truss = False
                        End If

                        'Correct trust flag if illegal combinations are detected
                        If (fileFormatVersion = 7) Then
                            ' In format 7, ValidityElemProps overrides the file. A shape that
                            ' requires the truss property is forced to truss, and a shape that
                            ' forbids it is cleared.
                            If ValidityElemProps(element(ElemNum).Shape, ElemPropID.Truss) = VALID.REQD Then
                                element(ElemNum).Truss = True
                            ElseIf ValidityElemProps(element(ElemNum).Shape, ElemPropID.Truss) = VALID.NOTALLOWED Then
                                element(ElemNum).Truss = False
                            End If

                            '3D Beams are orientated using the default method
                            'if no orientation values are found.
                            'So, if 3D analysis then do not read from Limls except for trusses.
                            If AnalysisType = ModelDataBase.AnalysisTypeType.Static3D And element(ElemNum).Shape = ShapeType.LINE2 Then
                                element(ElemNum).OrientationWay = OrientationType.VectorV
                                element(ElemNum).OrientationVectorX = 0
                                element(ElemNum).OrientationVectorY = 1
                                element(ElemNum).OrientationVectorZ = 0
                                element(ElemNum).OrientationAngle = 0
                            Else
                                element(ElemNum).OrientationWay = OrientationType.DefaultWay
                            End If

                            ' This is legacy orientation, version 5.1.
                            If xpiter.Current.GetAttribute("rotated", "").Trim().tolower() = CommonCode.BoolToWord(True) Then
                                element(ElemNum).OrientationWay = OrientationType.OtherOrientation

                                'This is legacy orientation, version 5.0
                            ElseIf xpiter.Current.GetAttribute("legacy", "").Trim().tolower() = CommonCode.BoolToWord(True) Then
                                ' The legacy description is turned into a U vector by
                                ' ElementMatrices. The result comes back through the ByRef locals
                                ' ux, uy and uz, which are then copied to the element.
                                Call ElementMatrices.ConvertLegacyShellOrientationToUVector(element(ElemNum), ux, uy, uz)
                                element(ElemNum).OrientationWay = OrientationType.VectorU
                                element(ElemNum).OrientationVectorX = ux
                                element(ElemNum).OrientationVectorY = uy
                                element(ElemNum).OrientationVectorZ = uz

                                'If we get here, this is the most current orientation description
                                'Variations of angle and vector can coexist in the file (it would be nice if they didn't.
                            ElseIf xpiter.Current.GetAttribute("angle", "") <> "" And xpiter.Current.GetAttribute("vertical", "").Trim().tolower() <> CommonCode.BoolToWord(True) Then

                                ' An angle without the vertical flag means a V vector of (0,1,0)
                                ' rotated by the given angle.
                                element(ElemNum).OrientationWay = OrientationType.VectorV
                                element(ElemNum).OrientationVectorX = 0
                                element(ElemNum).OrientationVectorY = 1
                                element(ElemNum).OrientationVectorZ = 0
                                element(ElemNum).OrientationAngle = Valdbl(xpiter.Current.GetAttribute("angle", ""))

                                'If we get here, this is the rarely used vertical option.
                            ElseIf xpiter.Current.GetAttribute("vertical", "").Trim().tolower() = CommonCode.BoolToWord(True) Then
                                ' The vertical option uses a V vector of (-1,0,0) and still reads
                                ' the angle attribute.
                                element(ElemNum).OrientationWay = OrientationType.VectorV
                                element(ElemNum).OrientationVectorX = -1
                                element(ElemNum).OrientationVectorY = 0
                                element(ElemNum).OrientationVectorZ = 0
                                element(ElemNum).OrientationAngle = Valdbl(xpiter.Current.GetAttribute("angle", ""))

                            ElseIf xpiter.Current.GetAttribute("orientationx", "") <> "" Or _
                                xpiter.Current.GetAttribute("orientationy", "") <> "" Or _
                                xpiter.Current.GetAttribute("orientationz", "") <> "" Then

                                ' One non-empty component is enough to take this branch. Line
                                ' elements treat the vector as V and all other shapes treat it as
                                ' U.
                                If element(ElemNum).Shape = ShapeType.LINE2 Then
                                    element(ElemNum).OrientationWay = OrientationType.VectorV
                                Else
                                    element(ElemNum).OrientationWay = OrientationType.VectorU
                                End If

                                element(ElemNum).OrientationVectorX = Valdbl(xpiter.Current.GetAttribute("orientationx", ""))
                                element(ElemNum).OrientationVectorY = Valdbl(xpiter.Current.GetAttribute("orientationy", ""))
                                element(ElemNum).OrientationVectorZ = Valdbl(xpiter.Current.GetAttribute("orientationz", ""))

                            Else


                                'If we get here there is no orientation.
                                element(ElemNum).OrientationWay = OrientationType.DefaultWay

                            End If
                        ElseIf (fileFormatVersion = 8) Then

                            ' In format 8 the attribute names state the vector kind directly. If
                            ' both U and V components are present, U wins because it is tested
                            ' first.
                            If (xpiter.Current.GetAttribute("rotated", "").Trim().tolower() = CommonCode.BoolToWord(True)) Then
                                element(ElemNum).OrientationWay = OrientationType.OtherOrientation
                            ElseIf xpiter.Current.GetAttribute("orientationux", "") <> "" Or _
                                xpiter.Current.GetAttribute("orientationuy", "") <> "" Or _
                                xpiter.Current.GetAttribute("orientationuz", "") <> "" Then

                                element(ElemNum).OrientationWay = OrientationType.VectorU

                                element(ElemNum).OrientationVectorX = Valdbl(xpiter.Current.GetAttribute("orientationux", ""))
                                element(ElemNum).OrientationVectorY = Valdbl(xpiter.Current.GetAttribute("orientationuy", ""))
                                element(ElemNum).OrientationVectorZ = Valdbl(xpiter.Current.GetAttribute("orientationuz", ""))


                            ElseIf xpiter.Current.GetAttribute("orientationvx", "") <> "" Or _
                                xpiter.Current.GetAttribute("orientationvy", "") <> "" Or _
                                xpiter.Current.GetAttribute("orientationvz", "") <> "" Then

                                ' Only the V vector form carries an angle; the U branch above
                                ' reads none.
                                element(ElemNum).OrientationWay = OrientationType.VectorV

                                element(ElemNum).OrientationVectorX = Valdbl(xpiter.Current.GetAttribute("orientationvx", ""))
                                element(ElemNum).OrientationVectorY = Valdbl(xpiter.Current.GetAttribute("orientationvy", ""))
                                element(ElemNum).OrientationVectorZ = Valdbl(xpiter.Current.GetAttribute("orientationvz", ""))
                                element(ElemNum).OrientationAngle = Valdbl(xpiter.Current.GetAttribute("angle", ""))

                            Else
                                element(ElemNum).OrientationWay = OrientationType.DefaultWay
                            End If
                        End If


                        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                    Loop While xpiter.Current.MoveToNext("elem", "")
                    xpiter.Current.MoveToParent()
                End If
            Loop While xpiter.Current.MoveToNext("elset", "")
            xpiter.Current.MoveToParent()
        End If
        ' A slot is still Nothing when its id was padded but never defined by an elem entry.
        For n As Integer = 1 To NEGESGlobal
            If (Me.element(n) Is Nothing) Then FileReadError("Element " & n & " is missing. " & _
                "Element numbers must be continuous.")
        Next

        ' At most one message is produced: Exit For stops at the first TRI3 element found.
        If fileFormatVersion = 7 AndAlso Me.AnalysisType = ModelDataBase.AnalysisTypeType.Static3D Then
            For n As Integer = 1 To NEGESGlobal
                If Me.element(n).Shape = ShapeType.TRI3 Then
                    FileReadError("This model contains tri3 thin shells. They are no longer supported. Please convert them to tri6 or other shapes.")
                    Exit For
                End If
            Next
        End If

        ' Receives the dictionary built by Materials.ReadLimlFile. It must therefore run after
        ' both materials and elements are loaded.
        Call Components.ReadLimlFile(xpiter, Me, Limls)


        'Reads in the body force limls.
        If (fileFormatVersion = 7) Then
            ' The body force sections are only detected and reported; their content is not read.
            If xpiter.Current.MoveToChild("bodyforcex", "") Then
                FileReadError("Body force X is no longer supported and will be removed from the loaded model.")
                xpiter.Current.MoveToParent()
            End If
            If xpiter.Current.MoveToChild("bodyforcey", "") Then
                FileReadError("Body force Y is no longer supported and will be removed from the loaded model.")
                xpiter.Current.MoveToParent()
            End If
        End If

        'Reads nodal properties
        Call NodeProperties.ReadLimlFile(xpiter, _
            AnalysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D, _
            LegacyRadiationExists, AnalysisType = ModelDataBase.AnalysisTypeType.NavierStokesAxi, fileFormatVersion)

        ' Named selections are read before the three readers that follow and before the load
        ' cases, because all of them take NamedSelections.
        Call NamedSelections.ReadLimlFile(xpiter)
        Call SelectionProperties.ReadLimlFile(xpiter, ts, NamedSelections, Me, LegacyRadiationExists, fileFormatVersion)
        ' NNGESGlobal is the node count after padding and the gap check.
        Call InitialConditions.ReadLimlFile( _
            xpiter, LegacyRadiationExists, NamedSelections, NNGESGlobal, fileFormatVersion)

        'Find out how many load cases there are
        LCNumberOfLoadCases = 0
        ' Each pass overwrites this flag, so it reflects the name of the last loadcase. The test
        ' below only trusts it together with a count of exactly 1.
        IsLoadCaseSingular = False
        If xpiter.Current.MoveToChild("loadcase", "") Then
            Do
                'If there is only one loadcase without a name,
                '      then it doesn't need a node
                IsLoadCaseSingular = _
                    xpiter.Current.GetAttribute("name", "") = ""
                LCNumberOfLoadCases = LCNumberOfLoadCases + 1
            Loop While xpiter.Current.MoveToNext("loadcase", "")
            xpiter.Current.MoveToParent()
        End If
        ' One loadcase with an empty name is read in place: nodal and selection properties are
        ' read from inside it with every flag False and a step size of 0. Two or more loadcases,
        ' or a single named one, go to LoadCases.ReadLimlFile.
        If LCNumberOfLoadCases = 1 And IsLoadCaseSingular = True Then
            'If the only loadcase has no name,
            'then don't expect a node.
            xpiter.Current.MoveToChild("loadcase", "")
            Call NodeProperties.ReadLimlFile(xpiter, False, False, False, fileFormatVersion)
            Call SelectionProperties.ReadLimlFile(xpiter, 0, NamedSelections, Me, False, fileFormatVersion)
            xpiter.Current.MoveToParent()
        Else
            'Otherwise, read them normally.
            LoadCases.ReadLimlFile(xpiter, NamedSelections, Me, fileFormatVersion)
        End If
        ' Gravity and centrifugal loads are built by factory methods on the same root position,
        ' with no moves here.
        Gravity = GravityLoad.FromFile(xpiter, fileFormatVersion)
        CentrifugalForce = CentrifugalLoad.FromFile(xpiter, fileFormatVersion)
        Call CoupledDOFs.ReadLimlFile(xpiter)
        'Modal damping ratios
        If xpiter.Current.MoveToChild("dampingratio", "") Then
            Do
                ' The mode number is the index into ModalDampingRatio. For example, mode="3"
                ' value="0.05" sets ModalDampingRatio(3) to 0.05. A repeated mode keeps the last
                ' value.
                TimeSet = valint(xpiter.Current.GetAttribute("mode", ""))
                DampRatio = valdbl(xpiter.Current.GetAttribute("value", ""))
                Me.ModalDampingRatio(TimeSet) = DampRatio
            Loop While xpiter.Current.MoveToNext("dampingratio", "")
            xpiter.Current.MoveToParent()
        End If
        Call Tables.ReadLimlFile(xpiter)

        'No need to worry about what the solution forder is
        'This option is a thing of the past
        If xpiter.Current.MoveToChild("results", "") Then
            ' Everything in this block reads children of the results element; the MoveToParent at
            ' the end returns to the root.
            Me.SolveStats = SolveStatsClass.ReadLimlFile(xpiter)
            ' The last argument is True only for an axisymmetric Navier Stokes model stored in
            ' format 7, the same case that gets the coordinate swap at the end.
            Call FieldValues.ReadLimlFile(xpiter, LegacyRadiationExists, AnalysisType = ModelDataBase.AnalysisTypeType.NavierStokesAxi And fileFormatVersion = 7)
            Call ReactionForces.ReadLimlFile(xpiter)
            ' ViewChanges.Manager is True only while the result readers run and is set back to
            ' False right after them.
            ViewChanges.Manager = True
            ' Load cases are read a second time, this time from inside the results element.
            LoadCases.ReadLimlFile(xpiter, NamedSelections, Me, fileFormatVersion)
            Call TimeSteps.ReadLimlFile(xpiter, LegacyRadiationExists)
            Call Modes.ReadLimlFile(xpiter)
            ViewChanges.Manager = False
            xpiter.Current.MoveToParent()
        End If

        '''''''''''''''''''''''
        ''SPECIAL CASE SECTION to be executed when loading old files.

        'These analysis types had Z coordinates in them.  No more!
        If fileFormatVersion = 7 Then
            ' These conversions run last because they loop over the complete node and element
            ' tables built above.
            Select Case OldAnalysisCode
                Case "S21"
                    'Recenter Z coordinates, set orientation to global X.
                    For n As Integer = 1 To NNGESGlobal
                        ' Every node is flattened onto Z = 0, including padding nodes.
                        ZGlobal(n, False) = 0
                    Next
                    For n As Integer = 1 To NEGESGlobal
                        ' Every element gets a U orientation vector of (1,0,0), replacing what the
                        ' element reader chose.
                        Me.element(n).OrientationWay = OrientationType.VectorU
                        Me.element(n).OrientationVectorX = 1
                        Me.element(n).OrientationVectorY = 0
                        Me.element(n).OrientationVectorZ = 0
                    Next
                ' T20, T21 and E20 share one conversion routine.
                Case "T20" : Call Convert2dThermalOrDCTo3d()
                Case "T21" : Call Convert2dThermalOrDCTo3d()
                Case "E20" : Call Convert2dThermalOrDCTo3d()
            End Select

            ' Applies only to 3D static, eigen and modal analysis types. Non-symmetric beam
            ' sections there are replaced by general sections with equivalent properties.
            If AnalysisType = ModelDataBase.AnalysisTypeType.Static3D Or AnalysisType = ModelDataBase.AnalysisTypeType.Eigen3D6 Or AnalysisType = ModelDataBase.AnalysisTypeType.Modal3D6 Then
                'In 3D analysis, we don't want to allow nonsymmetric sections.
                'So, we convert them to general sections which are effectively the same thing.
                'First, check for nonsymmetric sections, and collect them in a dictionary of materials.
                Dim material As MaterialProperties
                ' Used as a set: the value 0 is never read. Keys remove duplicates, so a material
                ' shared by many beams is reported and converted once.
                Dim sections As New Dictionary(Of MaterialProperties, Integer)
                Dim elem As ElementWrapper
                For i As Integer = 1 To NEGESGlobal
                    elem = Me.element(i)
                    ' Only non-truss LINE2 elements whose material is not a spring and whose
                    ' geometry is a C, T or L section are collected.
                    If elem.Shape = ShapeType.LINE2 And elem.Truss = False Then
                        If (elem.Material.MechanicalType <> MechanicalPropertiesType.Spring) Then
                            If elem.Material.GeometricType = GeometricPropertiesType.CSection _
                            Or elem.Material.GeometricType = GeometricPropertiesType.TSection _
                            Or elem.Material.GeometricType = GeometricPropertiesType.LSection Then
                                ' The key is ActualMaterial, so elements whose Material wrappers
                                ' point at the same underlying material collapse to one entry.
                                sections(Me.element(i).Material.ActualMaterial) = 0
                            End If
                        End If
                    End If
                Next
                'Now convert these materials to equivalent general sections.
                Dim wrapper As MaterialWrapper
                For Each material In sections.Keys
                    FileReadError("Material """ & material.Name & """ is a C, T or L section applied to a 3D beam element. " & _
                        "Non-symmetric section shapes are no longer supported for 3D beams. " & _
                        "The material will be converted to the equivalent general beam section.")
                    ' All five values are computed from the wrapper while the material still has
                    ' its C, T or L geometry. GeometricType is changed only after that.
                    wrapper = New MaterialWrapper(material)
                    material(MaterialProp.Iyy) = wrapper.CalcPrincIyy()
                    material(MaterialProp.Izz) = wrapper.CalcPrincIzz()
                    material(MaterialProp.TorsionConstant) = wrapper.CalcTorsionConstant()
                    material(MaterialProp.Area) = wrapper.CalcArea1()
                    material(MaterialProp.Perimeter) = wrapper.CalcPerimeter1()
                    material.GeometricType = GeometricPropertiesType.UniformGeneralSection
                Next
            End If

            ' Only node coordinates are swapped here. FieldValues.ReadLimlFile and
            ' NodeProperties.ReadLimlFile were both given flags that are True for this analysis
            ' type.
            If (AnalysisType = ModelDataBase.AnalysisTypeType.NavierStokesAxi) Then
                'In axisymmetric analysis the X and Y direction is reversed
                'Swap X and Y velocity and coordinates and change sign of vorticity
                CommonCode.FileReadError("The axis of symmetry for axisymmetric analysis types must now be the Y axis. " & _
                                        "The model will be automatically converted by swapping X and Y velocities and " & _
                                        "node coordinates and negating the Z component of vorticity.")
                Dim tmp As Double
                ' NodeNum is reused as the loop variable. For example, a node at (2,5) ends up at
                ' (5,2), and Z is left unchanged.
                For NodeNum = 1 To NNGESGlobal
                    tmp = Me(NodeNum, False)
                    Me(NodeNum, False) = YGlobal(NodeNum, False)
                    YGlobal(NodeNum, False) = tmp
                Next
            End If
        End If
    End Sub

#End Region

End Class
