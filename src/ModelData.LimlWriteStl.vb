' Builds a 3D shell model from a 2D thermal or DC model, writes the model as LIML XML in either
' the v7 or v8 layout, and reads and writes triangle meshes as binary or ASCII STL. All methods
' work on the 1-based global node arrays XGlobal, YGlobal and ZGlobal (count NNGESGlobal) and on
' the element list (count NEGESGlobal). The STL readers call Reset and then add three fresh nodes
' and one TRI3 element per facet, so facets never share nodes. The STL writers work on a deep copy
' that has been converted to TRI3, so this model is left as it was. WriteLimlFile emits its XML
' elements in a fixed order, from analysis settings through nodes, components, properties and
' materials to an optional results block.
Imports System.IO

Partial Friend Class ModelData
    Inherits ModelDataBase

    ''' <summary>
    ''' First records, for each original component ID, whether it holds flat elements, other
    ''' elements or both, then splits mixed components. Next it converts the materials and gives
    ''' every flat element a u-vector. Finally it handles z-coordinates: zeroed when the model is
    ''' all flat, checked for flatness when it is mixed, and left alone when there are no flat
    ''' elements.
    ''' </summary>
    Private Sub Convert2dThermalOrDCTo3d()
        ' Assign shell components a new or existing component ID.
        Dim ComponentsInUse As New Dictionary(Of Integer, ComponentUse)
        For i = 1 To NEGESGlobal
            Dim OldId As Integer = element(i).ComponentId
            ' Entries are created on first sight, so a component with only flat elements ends with
            ' Shell True and Other False and keeps its ID.
            If Not ComponentsInUse.ContainsKey(OldId) Then ComponentsInUse(OldId) = New ComponentUse
            If element(i).IsFlat Then
                ComponentsInUse(OldId).Shell = True
            Else
                ComponentsInUse(OldId).Other = True
            End If
        Next i
        For Each OldId In ComponentsInUse.Keys
            ' Only components flagged both ways are duplicated; NewId is never a key in
            ' ComponentsInUse, so reassigned elements are not visited again by this loop.
            If ComponentsInUse(OldId).Shell And ComponentsInUse(OldId).Other Then
                ' Cannot have both shell and solid elements in the same component.
                ' So, duplicate this component and use the new ID for the shell part.
                Dim NewId As Integer = Components.AddDuplicate(OldId, Components.Name(OldId))
                ' Every element is rescanned and only the flat ones of OldId move. For example,
                ' component 3 holding 2 flat elements and 5 solids ends with the 5 solids still in
                ' 3 and the 2 flat ones in NewId.
                For i = 1 To NEGESGlobal
                    If element(i).ComponentId = OldId And element(i).IsFlat Then
                        element(i).ComponentId = NewId
                    End If
                Next i
            End If
        Next OldId

        ' Runs after the split, so the shell and solid parts of a mixed component already have
        ' separate IDs when the materials are converted.
        Materials.Convert2dThermalOrDcTo3d(Me)

        For i = 1 To NEGESGlobal
            ' Overwrites whatever orientation a flat element had before with a u-vector of (1, 0,
            ' 0).
            If element(i).IsFlat Then
                ' Shell elements need a second orientation vector.
                ' The default u-vector is not parallel to a default x-axis.
                element(i).OrientationWay = OrientationType.VectorU
                element(i).OrientationVectorX = 1
                element(i).OrientationVectorY = 0
                element(i).OrientationVectorZ = 0
            End If
        Next i

        ' Rescans instead of reusing ComponentsInUse because the flags are needed for the whole
        ' model. An empty model leaves both flags False, so no z-coordinates change.
        Dim AnyFlatElements As Boolean = False
        Dim AnyOtherElements As Boolean = False
        For i = 1 To NEGESGlobal
            If element(i).IsFlat Then
                AnyFlatElements = True
            Else
                AnyOtherElements = True
            End If
        Next i
        If AnyFlatElements And Not AnyOtherElements Then
            ' All elements are flat. Zero out the z-coordinates.
            ' This is important even for temperatures because they impact the geometric stiffness.
            For i = 1 To NNGESGlobal
                ' Every node is zeroed, which is correct here because every element is flat.
                ZGlobal(i) = 0
            Next i
        End If

        If AnyFlatElements And AnyOtherElements Then
            ' There is a mixture of flat and other elements.
            Dim zmin As Double = Double.MaxValue
            ' Double.MinValue is the most negative Double, so the first flat node's z replaces
            ' both starting values.
            Dim zmax As Double = Double.MinValue
            For i = 1 To NEGESGlobal
                If element(i).IsFlat Then
                    ' EType is used as the number of nodes to visit on each flat element.
                    For j = 1 To element(i).EType
                        zmin = Math.Min(zmin, element(i).GetZ(j))
                        zmax = Math.Max(zmax, element(i).GetZ(j))
                    Next j
                End If
            Next i
            Dim xmin As Double, ymin As Double, zzmin As Double
            Dim xmax As Double, ymax As Double, zzmax As Double
            ' Gives the x and y spans of the whole model; the z spread used below is measured over
            ' flat elements only.
            BoundingBox(xmin, ymin, zzmin, xmax, ymax, zzmax, True)
            ' The tolerance is a millionth of either in-plane span. For example, an x span of 2.0
            ' gives a limit of 2e-6, so a z spread of 1e-5 triggers the warning. Because the test
            ' uses Or, a model with zero y span warns on any nonzero z spread.
            If zmax - zmin > (xmax - xmin) * 0.000001 Or zmax - zmin > (ymax - ymin) * 0.000001 Then
                ' The flat elements are not in a plane.
                FileReadError("Warning: Some 2D plane elements are distorted out of the 2D plane. Their behaviour may change after they are converted to 3D shell elements because their z-coordinates will no longer be ignored.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one XML fragment per model part in a fixed order. Most attributes are written only
    ''' when their value is nonzero or set. Several elements and attribute names depend on
    ''' fileFormatVersion, and versions other than v7 and v8 skip those branches entirely.
    ''' </summary>
    Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        Writer.WriteStartElement("analysis")
        ' AnalysisTypeCode turns the analysis enum into the string the file stores.
        Writer.WriteAttributeString("type", AnalysisTypeCode(AnalysisType))
        If CentralDifference Then
            Writer.WriteAttributeString("dralgorithm", "central")
        End If
        ' Solver values other than DIRECT and ITERATIVE write no eigensolver attribute.
        Select Case EigenMatrixSolver
            Case EigenMatrixSolverType.DIRECT
                Writer.WriteAttributeString("eigensolver", "direct")
            Case EigenMatrixSolverType.ITERATIVE
                Writer.WriteAttributeString("eigensolver", "iterative")
        End Select
        ' Zero step counts and sizes are left out of the file instead of being written as 0.
        If NumberOfTimeSteps <> 0 Then
            Writer.WriteAttributeString("timesteps", NumberOfTimeSteps)
        End If
        If NonZero(TimeStepSize) Then
            Writer.WriteAttributeString("stepsize", TimeStepSize)
        End If
        ' In v7 the same value goes into the output element as numberoftimesteps instead.
        If fileFormatVersion = LimlFormatVersion.v8 AndAlso Out_NumberOfTimeSteps > 0 Then
            ' Don't write this if it is 0 because 0 might have just been how old format files
            ' were written to indicate that there are no decimation levels.
            Writer.WriteAttributeString("decimationnumber", Out_NumberOfTimeSteps)
        End If
        If NonZero(GPF_TOL) Then
            Writer.WriteAttributeString("tol", GPF_TOL)
        End If
        If NonZero(GPF_RELAX) Then
            Writer.WriteAttributeString("relax", GPF_RELAX)
        End If
        ' The attribute name differs by version: "modes" in v7 and "maxmode" in v8.
        If NumberOfModes <> 0 Then
            If fileFormatVersion = LimlFormatVersion.v7 Then
                Writer.WriteAttributeString("modes", NumberOfModes)
            ElseIf fileFormatVersion = LimlFormatVersion.v8 Then
                Writer.WriteAttributeString("maxmode", NumberOfModes)
            End If
        End If
        If NonZero(EigenShiftPoint) Then
            Writer.WriteAttributeString("shift", EigenShiftPoint)
        End If
        ' Written only in v7 and only when true, so a false setting leaves no attribute.
        If fileFormatVersion = LimlFormatVersion.v7 AndAlso StressStiffening Then
            Writer.WriteAttributeString("stressstiffening", BoolToWord(True))
        End If
        Writer.WriteEndElement()

        ' In v7 the physics element is always written, even with all three constants zero, because
        ' tension and t0 may go inside it. In v8 it appears only when a constant is nonzero.
        If Not PermeabilityOfFreeSpace = 0 Or Not PermittivityOfFreeSpace = 0 _
                Or Not StefanBoltzmann = 0 _
                Or fileFormatVersion = LimlFormatVersion.v7 Then
            Writer.WriteStartElement("physics")
            If Not PermeabilityOfFreeSpace = 0 Then Writer.WriteAttributeString("u0", PermeabilityOfFreeSpace)
            If Not PermittivityOfFreeSpace = 0 Then Writer.WriteAttributeString("e0", PermittivityOfFreeSpace)
            If Not StefanBoltzmann = 0 Then Writer.WriteAttributeString("stefan", StefanBoltzmann)
            If fileFormatVersion = LimlFormatVersion.v7 Then
                If TensionPerLength2() <> 0 Then Writer.WriteAttributeString("tensionperlength", TensionPerLength2)
                ' in v8 format, the reference temperature is a selection property.
                Dim sp As ISelectionProperty = SelectionProperties.FindByType(GetType(spThermalStrain))
                ' Uses the spThermalStrain selection property found by type; when there is none,
                ' no t0 attribute is written.
                If sp IsNot Nothing Then Writer.WriteAttributeString("t0", CType(sp, spThermalStrain).ReferenceTemperature)
            End If
            Writer.WriteEndElement()
        End If

        ' v7 puts everything in one output element with four flags fixed to true. v8 writes a
        ' separate element per output file, and the dense flag sits on its own matrix file.
        If fileFormatVersion = LimlFormatVersion.v7 Then
            Writer.WriteStartElement("output")
            Writer.WriteAttributeString("stress", BoolToWord(True))
            Writer.WriteAttributeString("reaction", BoolToWord(True))
            Writer.WriteAttributeString("inmodel", BoolToWord(True))
            Writer.WriteAttributeString("elementvalues", BoolToWord(True))
            If Out_solutionfile <> "" Then Writer.WriteAttributeString("solutionfile", Out_solutionfile)
            If Out_stiffnessfile <> "" Then Writer.WriteAttributeString("stiffnessmatrixfile", Out_stiffnessfile)
            If Out_massfile <> "" Then Writer.WriteAttributeString("massmatrixfile", Out_massfile)
            If Out_loadvectorfile <> "" Then Writer.WriteAttributeString("loadvectorfile", Out_loadvectorfile)
            If Out_DOFreorderfile <> "" Then Writer.WriteAttributeString("dofnumberfile", Out_DOFreorderfile)
            ' In v7 the format for the stiffness and mass matrix depends on how many time steps there are. Sort of.
            If Out_SquareMatrixMass Or Out_SquareMatrixStiffness Then Writer.WriteAttributeString("matrixformat", "dense")
            ' A zero count writes no attribute, matching the v8 decimationnumber rule above.
            If Out_NumberOfTimeSteps > 0 Then Writer.WriteAttributeString("numberoftimesteps", Out_NumberOfTimeSteps)
            Writer.WriteEndElement()
        ElseIf fileFormatVersion = LimlFormatVersion.v8 Then
            If Out_solutionfile <> "" Then
                Writer.WriteStartElement("solutionfile")
                Writer.WriteAttributeString("filename", Out_solutionfile)
                Writer.WriteEndElement()
            End If
            If Out_stiffnessfile <> "" Then
                Writer.WriteStartElement("stiffnessmatrixfile")
                Writer.WriteAttributeString("filename", Out_stiffnessfile)
                If Out_SquareMatrixStiffness Then Writer.WriteAttributeString("format", "dense")
                Writer.WriteEndElement()
            End If
            If Out_massfile <> "" Then
                Writer.WriteStartElement("massmatrixfile")
                Writer.WriteAttributeString("filename", Out_massfile)
                If Out_SquareMatrixMass Then Writer.WriteAttributeString("format", "dense")
                Writer.WriteEndElement()
            End If
            If Out_loadvectorfile <> "" Then
                Writer.WriteStartElement("loadvectorfile")
                Writer.WriteAttributeString("filename", Out_loadvectorfile)
                Writer.WriteEndElement()
            End If
            If Out_DOFreorderfile <> "" Then
                Writer.WriteStartElement("dofnumberfile")
                Writer.WriteAttributeString("filename", Out_DOFreorderfile)
                Writer.WriteEndElement()
            End If
        End If

        ' Axisymmetric solutions have to be converted back to undeformed coordinates
        ' because deformed coordinates have y being radial, not x.
        Dim DontChangeAxiYToXForNodesAndElements As Boolean = (AnalysisType = AnalysisTypeType.NavierStokesAxi _
                                                                   And fileFormatVersion = LimlFormatVersion.v7 _
                                                                   And Not IsSolution)
        ' When the flag is true, XGlobal is written as y and YGlobal as x. The same flag is passed
        ' to NodeProperties.WriteLimlFile below so node properties follow the same rule.
        If DontChangeAxiYToXForNodesAndElements Then
            For i = 1 To NNGESGlobal
                Writer.WriteStartElement("node")
                Writer.WriteAttributeString("nid", "", i)
                Writer.WriteAttributeString("x", "", YGlobal(i))
                Writer.WriteAttributeString("y", "", XGlobal(i))
                Writer.WriteAttributeString("z", "", ZGlobal(i))
                Writer.WriteEndElement()
            Next i
        Else
            For i = 1 To NNGESGlobal
                Writer.WriteStartElement("node")
                Writer.WriteAttributeString("nid", "", i)
                Writer.WriteAttributeString("x", "", XGlobal(i))
                Writer.WriteAttributeString("y", "", YGlobal(i))
                Writer.WriteAttributeString("z", "", ZGlobal(i))
                Writer.WriteEndElement()
            Next i
        End If

        ' Built once and passed to both Components and Materials so that both write the same
        ' material IDs.
        Dim NameToIdMap As Dictionary(Of String, Integer) = Materials.CreateNameToIdMapping
        Components.WriteLimlFile(Writer, Me, NameToIdMap, fileFormatVersion)

        ' Radiation view data is output only for v7 models that have radiations. The flag is
        ' passed on to the selection property, field value and time step writers.
        Dim OutputRadiationView As Boolean = HasRadiations() And fileFormatVersion = LimlFormatVersion.v7

        If fileFormatVersion = LimlFormatVersion.v7 _
                AndAlso ((AnalysisType = AnalysisTypeType.Static2D Or AnalysisType = AnalysisTypeType.Static3D Or AnalysisType = AnalysisTypeType.StaticAxi) _
                And LoadCases.Count = 0) Then
            ' The v7 version of the limlfile always has a default loadcase for static analyses.
            ' In the case of v7 format or higher, the UI does not allow users to change the default
            ' loadcase and the default loadcase data is not stored in the ModelData element.
            Writer.WriteStartElement("loadcase")
            ' Fills the default loadcase from the same node and selection property collections
            ' that are written again below, outside any loadcase, with different flag values.
            NodeProperties.WriteLimlFile(Writer, False, LimlFormatVersion.v7, True, False, False)
            SelectionProperties.WriteLimlFile(Writer, Me, LimlFormatVersion.v7, True, False)
            Writer.WriteEndElement()
        End If

        ' The fourth argument is true for the three static analysis types.
        NodeProperties.WriteLimlFile(Writer, False, fileFormatVersion,
                                     (AnalysisType = AnalysisTypeType.Static2D Or AnalysisType = AnalysisTypeType.Static3D Or AnalysisType = AnalysisTypeType.StaticAxi),
                                     OutputRadiationView,
                                     DontChangeAxiYToXForNodesAndElements)
        SelectionProperties.WriteLimlFile(Writer, Me, fileFormatVersion, False, OutputRadiationView)
        If Gravity IsNot Nothing Then Gravity.WriteLimlFile(Writer, fileFormatVersion)
        If CentrifugalForce IsNot Nothing Then CentrifugalForce.WriteLimlFile(Writer, fileFormatVersion)
        CoupledDOFs.WriteLimlFile(Writer)
        InitialConditions.WriteLimlFile(Writer)
        ' Load cases are written here without field values and again inside results with them.
        LoadCases.WriteLimlFileWithoutFieldValues(Writer, Me, fileFormatVersion)
        Materials.WriteLimlFile(Writer, NameToIdMap, AnalysisType, fileFormatVersion)
        ' A key of zero or less writes no mode attribute. For example, keys {0, 3} give one
        ' dampingratio with only a value and one with mode="3".
        For Each Mode As Integer In DampingRatios.Keys
            Writer.WriteStartElement("dampingratio")
            If Mode > 0 Then
                Writer.WriteAttributeString("mode", Mode)
            End If
            Writer.WriteAttributeString("value", DampingRatios(Mode))
            Writer.WriteEndElement()
        Next Mode
        ' Named selections are written only in the v8 layout.
        If fileFormatVersion = LimlFormatVersion.v8 Then
            NamedSelections.WriteLimlFile(Writer)
        End If

        Tables.WriteLimlFile(Writer)

        ' The results element is written only when at least one part has content. Once it is
        ' opened, every child writer is called, including those for parts that are empty.
        If SolveStats IsNot Nothing _
          Or Not FieldValues.IsEmpty _
          Or Not ReactionForces.IsEmpty _
          Or LoadCases.Count > 0 _
          Or Modes.Count > 0 _
          Or TimeSteps.Count > 0 Then
            Writer.WriteStartElement("results")
            If SolveStats IsNot Nothing Then SolveStats.WriteLimlFile(Writer)
            FieldValues.WriteLimlFile(Writer, Me, OutputRadiationView)
            ReactionForces.WriteLimlFile(Writer)
            LoadCases.WriteLimlFileWithFieldValues(Writer, Me, fileFormatVersion)
            Modes.WriteLimlFile(Writer, Me)
            TimeSteps.WriteLimlFile(Writer, Me, OutputRadiationView)
            Writer.WriteEndElement()
        End If
    End Sub


    ''' <summary>
    ''' Reads the whole file into memory and rejects anything shorter than the 80-byte header plus
    ''' the 4-byte facet count. Reset runs only after that first check, so a file that is too short
    ''' leaves the current model untouched.
    ''' </summary>
    Sub ReadSTLBinaryFile(ByVal FileName As String)
        Dim AllTheBytes() As Byte
        AllTheBytes = My.Computer.FileSystem.ReadAllBytes(FileName)
        If AllTheBytes.Length < 84 Then
            Throw New InvalidDataException("The file is too short to be a binary STL file.")
        End If
        Reset(False)
        ' The binary reader forces a static 3D analysis on the loaded mesh.
        AnalysisType = AnalysisTypeType.Static3D

        ' Ignore the top 80 bytes and convert the rest to printable characters.
        For i = 0 To 79
            ' Bytes below 32 become spaces, except tab, line feed and carriage return.
            If AllTheBytes(i) < 32 And Not AllTheBytes(i) = 9 And Not AllTheBytes(i) = 10 And Not AllTheBytes(i) = 13 Then
                AllTheBytes(i) = 32
            End If
        Next i

        ' Read number of facets and convert bytes to the actual faces.
        Dim UI32 As UInteger = BitConverter.ToUInt32(AllTheBytes, 80)
        ' (Length - 84) \ 50 is the number of whole 50-byte facet records. For example, a 184-byte
        ' file allows 2 facets, so a count of 3 throws before any node is added.
        If UI32 > CUInt((AllTheBytes.Length - 84) \ 50) Then
            Throw New InvalidDataException("The binary STL file is shorter than its facet count indicates.")
        End If
        Dim p As Integer = 84
        ' The check above bounds UI32 by the file length divided by 50, so CInt cannot overflow
        ' here.
        For f As Integer = 1 To CInt(UI32)
            ' The check above assumes 50 bytes per facet, and p advances by 50 per facet below.
            ' Each facet is still checked again. The p < 0 test catches Integer
            ' wrap-around.
            If p < 0 OrElse p > AllTheBytes.Length - 50 Then
                Throw New InvalidDataException("The binary STL file is shorter than its facet count indicates.")
            End If
            ' Three new nodes per facet, with no merging of shared corners: n facets give 3n
            ' nodes. Offsets 12 to 44 skip the 12-byte facet normal at p, which is not read.
            AddNode(0, 0, 0)
            AddNode(0, 0, 0)
            AddNode(0, 0, 0)
            ' Each vertex is three single-precision floats of 4 bytes each, so vertex k of the
            ' facet starts at p + 12 + 12(k - 1).
            XGlobal(NNGESGlobal - 2) = BitConverter.ToSingle(AllTheBytes, p + 12)
            YGlobal(NNGESGlobal - 2) = BitConverter.ToSingle(AllTheBytes, p + 16)
            ZGlobal(NNGESGlobal - 2) = BitConverter.ToSingle(AllTheBytes, p + 20)
            XGlobal(NNGESGlobal - 1) = BitConverter.ToSingle(AllTheBytes, p + 24)
            YGlobal(NNGESGlobal - 1) = BitConverter.ToSingle(AllTheBytes, p + 28)
            ZGlobal(NNGESGlobal - 1) = BitConverter.ToSingle(AllTheBytes, p + 32)
            XGlobal(NNGESGlobal - 0) = BitConverter.ToSingle(AllTheBytes, p + 36)
            YGlobal(NNGESGlobal - 0) = BitConverter.ToSingle(AllTheBytes, p + 40)
            ZGlobal(NNGESGlobal - 0) = BitConverter.ToSingle(AllTheBytes, p + 44)
            AddElement()
            ElementShape(f) = ShapeType.TRI3
            ElementNode(f, 1) = NNGESGlobal - 2
            ElementNode(f, 2) = NNGESGlobal - 1
            ElementNode(f, 3) = NNGESGlobal - 0
            Dim UI16 As UShort = BitConverter.ToUInt16(AllTheBytes, p + 48)
            ' The two-byte attribute field is the last part of the 50-byte facet record and may
            ' hold data such as colour, so it does not move the next record.
            p = p + 50
        Next f
    End Sub

    ''' <summary>
    ''' Expects one header line and then seven lines per facet: facet, outer loop, three vertex
    ''' lines, endloop and endfacet. The facet normal is not read. The loop stops at the first line
    ''' after a facet that does not start with "facet" (case-insensitive, ignoring surrounding
    ''' spaces), such as endsolid.
    ''' </summary>
    Sub ReadSTLasciiFile(ByVal FileName As String)
        Dim Line As String
        Dim iis As Integer
        Dim SplitArray() As String
        Dim SplitList As New ArrayList
        Dim SR As StreamReader

        SR = New StreamReader(FileName, System.Text.Encoding.ASCII)
        Try
        Reset(False)
        SR.ReadLine()       ' header
        Line = SR.ReadLine()
        Do While Line.Trim.ToLower.StartsWith("facet")
            SR.ReadLine()       ' outer loop
            For i As Integer = 1 To 3
                Line = SR.ReadLine()
                SplitList.Clear()
                ' Splitting on single spaces leaves empty tokens wherever there are repeated
                ' spaces. These are dropped, so token 0 is the keyword "vertex" and tokens 1 to 3
                ' are the coordinates. Tabs are not split.
                SplitArray = Split(Line, " ")
                For iis = 0 To UBound(SplitArray)
                    If SplitArray(iis).Trim.Length > 0 Then SplitList.Add(SplitArray(iis))
                Next iis
                AddNode(valdbl(SplitList(1)), valdbl(SplitList(2)), valdbl(SplitList(3)))
            Next i

            SR.ReadLine()       ' end loop
            SR.ReadLine()       ' endfacet
            Line = SR.ReadLine()       ' start line for next facet

            ' The element is added after the next line has been read, but it still refers to the
            ' last three nodes added.
            AddElement()
            ElementShape(NEGESGlobal) = ShapeType.TRI3
            ElementNode(NEGESGlobal, 1) = NNGESGlobal - 2
            ElementNode(NEGESGlobal, 2) = NNGESGlobal - 1
            ElementNode(NEGESGlobal, 3) = NNGESGlobal - 0
        Loop

        Finally
            ' The reader is closed even when parsing throws.
            SR.Close()
        End Try
    End Sub

    ' Writes STL file.
    Sub WriteSTLBinaryFile(ByVal FileName As String)
        Dim bytes() As Byte
        Dim Size As Integer
        Dim FacetCount As UInteger
        Dim S As String
        Dim length As Double
        Dim nx, ny, nz As Double
        Dim i As Integer
        Dim q As Integer
        Dim TempModelData As ModelData

        ' Create a new ModelData out of this model.
        TempModelData = Me.DeepCopy
        ' Converting the copy to TRI3 makes each element exactly one STL facet and leaves this
        ' model's elements unchanged.
        MeshTools.ConvertAllToTri3(TempModelData)
        FacetCount = CUInt(TempModelData.NEGESGlobal)

        ' 80-byte header, 4-byte count, then 50 bytes per facet. For example, 10 triangles give 84
        ' + 500 = 584 bytes.
        Size = 84 + 50 * FacetCount
        bytes = New Byte(Size - 1) {}

        ' The header text is copied one character at a time. Anything past 80 characters is
        ' dropped, and unused header bytes stay zero from the new array.
        S = "binary STL file created by MESH3D (c) J. Example 2010-12"

        For i = 0 To S.Length - 1
            If i < 80 Then bytes(i) = System.Text.Encoding.ASCII.GetBytes(CStr(S.Chars(i)))(0)
        Next i

        ' The count is stored as four bytes in BitConverter's byte order, the same order the
        ' reader uses with ToUInt32.
        bytes(80) = BitConverter.GetBytes(CUInt(FacetCount))(0)
        bytes(81) = BitConverter.GetBytes(CUInt(FacetCount))(1)
        bytes(82) = BitConverter.GetBytes(CUInt(FacetCount))(2)
        bytes(83) = BitConverter.GetBytes(CUInt(FacetCount))(3)

        i = 84
        For f As Integer = 1 To TempModelData.NEGESGlobal
            ' The face normal is scaled to unit length before it is stored.
            TempModelData.FaceNormal(f, 5, nx, ny, nz)
            length = Math.Sqrt(nx ^ 2 + ny ^ 2 + nz ^ 2)
            nx = nx / length
            ny = ny / length
            nz = nz / length

            ' Each component is stored as the 4 bytes of a single-precision float, so
            ' double-precision values are rounded here.
            bytes(i + 0) = BitConverter.GetBytes(CSng(nx))(0)
            bytes(i + 1) = BitConverter.GetBytes(CSng(nx))(1)
            bytes(i + 2) = BitConverter.GetBytes(CSng(nx))(2)
            bytes(i + 3) = BitConverter.GetBytes(CSng(nx))(3)

            bytes(i + 4) = BitConverter.GetBytes(CSng(ny))(0)
            bytes(i + 5) = BitConverter.GetBytes(CSng(ny))(1)
            bytes(i + 6) = BitConverter.GetBytes(CSng(ny))(2)
            bytes(i + 7) = BitConverter.GetBytes(CSng(ny))(3)

            bytes(i + 8) = BitConverter.GetBytes(CSng(nz))(0)
            bytes(i + 9) = BitConverter.GetBytes(CSng(nz))(1)
            bytes(i + 10) = BitConverter.GetBytes(CSng(nz))(2)
            bytes(i + 11) = BitConverter.GetBytes(CSng(nz))(3)

            i += 12
            ' The three corners come from the element's own coordinates, in the order q = 1, 2, 3,
            ' which sets the facet's winding.
            For q = 1 To 3
                bytes(i + 0) = BitConverter.GetBytes(CSng(TempModelData.element(f).GetX(q)))(0)
                bytes(i + 1) = BitConverter.GetBytes(CSng(TempModelData.element(f).GetX(q)))(1)
                bytes(i + 2) = BitConverter.GetBytes(CSng(TempModelData.element(f).GetX(q)))(2)
                bytes(i + 3) = BitConverter.GetBytes(CSng(TempModelData.element(f).GetX(q)))(3)

                bytes(i + 4) = BitConverter.GetBytes(CSng(TempModelData.element(f).GetY(q)))(0)
                bytes(i + 5) = BitConverter.GetBytes(CSng(TempModelData.element(f).GetY(q)))(1)
                bytes(i + 6) = BitConverter.GetBytes(CSng(TempModelData.element(f).GetY(q)))(2)
                bytes(i + 7) = BitConverter.GetBytes(CSng(TempModelData.element(f).GetY(q)))(3)

                bytes(i + 8) = BitConverter.GetBytes(CSng(TempModelData.element(f).GetZ(q)))(0)
                bytes(i + 9) = BitConverter.GetBytes(CSng(TempModelData.element(f).GetZ(q)))(1)
                bytes(i + 10) = BitConverter.GetBytes(CSng(TempModelData.element(f).GetZ(q)))(2)
                bytes(i + 11) = BitConverter.GetBytes(CSng(TempModelData.element(f).GetZ(q)))(3)

                i += 12
            Next q

            ' Skips the 2-byte attribute field and leaves it zero, so i ends at 84 + 50 times
            ' FacetCount.
            i += 2
        Next f

        ' Append is False, so an existing file is overwritten.
        My.Computer.FileSystem.WriteAllBytes(FileName, bytes, False)
    End Sub

    ' Writes STL file.
    Sub WriteSTLasciiFile(ByVal FileName As String)
        Dim length As Double
        Dim nx, ny, nz As Double
        Dim SW As StreamWriter
        Dim Q As Integer
        Dim TempModelData As ModelData

        ' Create a new ModelData out of this model.
        TempModelData = Me.DeepCopy
        MeshTools.ConvertAllToTri3(TempModelData)

        ' Overwrites any existing file. The solid name after "solid" is left empty.
        SW = New StreamWriter(FileName, False, System.Text.Encoding.ASCII)
        SW.WriteLine("solid ")
        For i = 1 To TempModelData.NEGESGlobal
            TempModelData.FaceNormal(i, 5, nx, ny, nz)
            length = Math.Sqrt(nx ^ 2 + ny ^ 2 + nz ^ 2)
            nx = nx / length
            ny = ny / length
            nz = nz / length

            ' The "e" format with the invariant culture gives scientific notation with a period as
            ' the decimal separator whatever the machine's locale, for example 1.000000e+000.
            ' Values are first rounded to single precision, the same as in the binary writer.
            SW.WriteLine(" facet normal " & CSng(nx).ToString("e", Globalization.CultureInfo.InvariantCulture) & " " & CSng(ny).ToString("e", Globalization.CultureInfo.InvariantCulture) & " " & CSng(nz).ToString("e", Globalization.CultureInfo.InvariantCulture))
            SW.WriteLine("  outer loop")
            For Q = 1 To 3
                ' Vertex lines separate fields with single spaces, which matches the splitting
                ' rule in ReadSTLasciiFile.
                SW.WriteLine("   vertex " & CSng(TempModelData.element(i).GetX(Q)).ToString("e", Globalization.CultureInfo.InvariantCulture) & " " & CSng(TempModelData.element(i).GetY(Q)).ToString("e", Globalization.CultureInfo.InvariantCulture) & " " & CSng(TempModelData.element(i).GetZ(Q)).ToString("e", Globalization.CultureInfo.InvariantCulture))
            Next Q
            SW.WriteLine("  endloop")
            SW.WriteLine(" endfacet")
        Next i
        SW.WriteLine("endsolid ")
        ' Closing flushes the buffered text to the file.
        SW.Close()
    End Sub

End Class
