' Stores finite-element results for each field type (nodal values, values at each element's local
' nodes, and Gauss-point values), plus the coordinates of each element's Gauss points. Solvers and
' file readers fill it through the indexed properties, which create a field type's store on first
' write and flag the manager tree for rebuilding. GenerateElementValues then derives element
' quantities such as heat flux, fields, current densities, velocities and vorticity from the nodal
' primary field. WriteLimlFile and ReadLimlFile move the same data to and from node/elem XML with
' matching temperature offsets. ManagerTreeNodes turns the stored field types into tree nodes and
' clears the rebuild flag.
Partial Friend Class FieldValueCollection
    Implements IFieldValueGroup

    Private Const COLORKEYLEFT As Int16 = 50
    Private Const COLORKEYWIDTH As Int16 = 30
    Private Const COLORKEYTOP As Int16 = 50
    Private Const COLORKEYHEIGHT As Int16 = 20
    Private Const COLORKEYBOXHEIGHT As Int16 = 19
    ''' <summary>
    ''' One FieldValueClass per field type; a type has no key until a value of that type is first
    ''' written through one of the setters below.
    ''' </summary>
    Private Items As New Dictionary(Of FieldValueType, FieldValueClass)
    ''' <summary>
    ''' Gauss-point coordinates keyed by element id; they are kept apart from Items because they do
    ''' not depend on field type.
    ''' </summary>
    Private GaussPointInfo As New Dictionary(Of Integer, GaussPointInfoOneElement)
    Private _ActiveFieldValue As FieldValueType = 0
    ''' <summary>
    ''' Dirty flags; Manager stays True from any setter that adds a new field type until
    ''' ManagerTreeNodes rebuilds the tree.
    ''' </summary>
    Private ViewChanges As ViewInvalidation

    Public Sub New()
        ' A new collection starts dirty, so the first DoesItNeedToRefreshManager call reports that
        ' a refresh is needed.
        ViewChanges.LightGraphics = True
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Builds an independent copy: each field type's store and each element's Gauss-point record is
    ''' copied through its own DeepCopy, and the active type and view flags are carried over.
    ''' </summary>
    Public Function DeepCopy() As FieldValueCollection
        Dim returnValue As New FieldValueCollection
        returnValue._ActiveFieldValue = _ActiveFieldValue
        Dim fieldValue As FieldValueType
        Dim elemId As Integer

        For Each fieldValue In Items.Keys
            returnValue.Items.Add(fieldValue, Items(fieldValue).DeepCopy)
        Next
        For Each elemId In GaussPointInfo.Keys
            returnValue.GaussPointInfo.Add(elemId, GaussPointInfo(elemId).DeepCopy)
        Next
        returnValue.ViewChanges = ViewChanges
        Return returnValue
    End Function


    ''' <summary>
    ''' Default property, so collection(type, nodeId) reads or writes a nodal value through
    ''' FieldValueClass's own indexer.
    ''' </summary>
    Default Public Property NodeValue(ByVal fieldValue As FieldValueType, ByVal NodeID As Integer) As Double
        Get
            If Items.ContainsKey(fieldValue) Then
                Return Items(fieldValue)(NodeID)
            Else
                ' An unknown field type yields this large constant rather than an error;
                ' WriteLimlFile treats values equal to it as absent and leaves them out.
                Return 1.0633823966279327E+37
            End If
        End Get
        Set(ByVal value As Double)
            ' Creating the store on first write means callers never register a field type first,
            ' but a new type changes the manager tree, so the flag is raised.
            If Not Items.ContainsKey(fieldValue) Then
                ViewChanges.Manager = True
                Items.Add(fieldValue, New FieldValueClass)
            End If
            Items(fieldValue)(NodeID) = value
        End Set
    End Property


    ''' <summary>
    ''' Both Active* members ignore _ActiveFieldValue and use the type passed in; they only expose
    ''' the indexed properties through IFieldValueGroup.
    ''' </summary>
    Public Function ActiveNodeValue(ByVal fieldValue As FieldValueType, ByVal nodeId As Integer) As Double Implements IFieldValueGroup.ActiveNodeValue
        Return NodeValue(fieldValue, nodeId)
    End Function


    Public Function ActiveElementValue(ByVal fieldValue As FieldValueType, ByVal elemId As Integer, ByVal localNode As Integer) As Double Implements IFieldValueGroup.ActiveElementValue
        Return ElementValue(fieldValue, elemId, localNode)
    End Function

    ''' <summary>
    ''' Element values are keyed by element id and local node number (1 to the element's EType), so
    ''' a node shared by several elements can hold a different value in each.
    ''' </summary>
    Public Property ElementValue(ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            If Items.ContainsKey(fieldValue) Then
                Return Items(fieldValue).ElementValue(elemID, localNode)
            Else
                Return 1.0633823966279327E+37
            End If
        End Get
        Set(ByVal value As Double)
            If Not Items.ContainsKey(fieldValue) Then
                ViewChanges.Manager = True
                Items.Add(fieldValue, New FieldValueClass)
            End If
            Items(fieldValue).ElementValue(elemID, localNode) = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy-create and large-constant rules as NodeValue, keyed by element id and Gauss point
    ''' number.
    ''' </summary>
    Public Property GaussPointValue(ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal gpNo As Integer) As Double
        Get
            If Items.ContainsKey(fieldValue) Then
                Return Items(fieldValue).GaussPointValue(elemID, gpNo)
            Else
                Return 1.0633823966279327E+37
            End If
        End Get
        Set(ByVal value As Double)
            If Not Items.ContainsKey(fieldValue) Then
                ViewChanges.Manager = True
                Items.Add(fieldValue, New FieldValueClass)
            End If
            Items(fieldValue).GaussPointValue(elemID, gpNo) = value
        End Set
    End Property


    ''' <summary>
    ''' The x coordinate goes through GaussPointInfoOneElement's default indexer and y and z through
    ''' its Y and Z properties; WriteLimlFile reads them back the same way.
    ''' </summary>
    Public Sub SetGaussPointCoordinates(ByVal elemID As Integer, ByVal gpNo As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        ' The element's record is created on its first coordinate, so points can be added one at a
        ' time in any order.
        If Not GaussPointInfo.ContainsKey(elemID) Then
            GaussPointInfo.Add(elemID, New GaussPointInfoOneElement)
        End If
        GaussPointInfo(elemID)(gpNo) = x
        GaussPointInfo(elemID).Y(gpNo) = y
        GaussPointInfo(elemID).Z(gpNo) = z
    End Sub


    ''' <summary>
    ''' Returns the dictionary's live key collection, so a caller that enumerates it while a setter
    ''' adds a new type will see the collection change.
    ''' </summary>
    Public Function FieldValueTypes() As IEnumerable(Of FieldValueType) Implements IFieldValueGroup.FieldValueTypes
        Return Items.Keys
    End Function


    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges.Manager
    End Function


    ''' <summary>
    ''' Builds one tree node per stored field type, passing Me so each node can refer back to this
    ''' collection.
    ''' </summary>
    Public Function ManagerTreeNodes(Optional ByVal model As ModelData = Nothing) As List(Of TreeNode)
        Dim fieldValue As FieldValueType
        Dim returnValue As New List(Of TreeNode)

        For Each fieldValue In Items.Keys
            returnValue.Add(Items(fieldValue).ManagerTreeNode(Me, fieldValue, model))
        Next
        ' Clearing the flag here is what stops DoesItNeedToRefreshManager from asking again until
        ' a new field type appears.
        ViewChanges.Manager = False
        Return returnValue
    End Function

    ''' <summary>
    ''' Uses the largest node count across all field types, so WriteLimlFile visits every node that
    ''' any type has; for example, counts 8 and 12 give 12.
    ''' </summary>
    Private Function NumberOfNodes() As Integer
        Dim oneFieldValueClass As FieldValueClass
        Dim returnValue As Integer = 0

        For Each oneFieldValueClass In Items.Values
            returnValue = Math.Max(oneFieldValueClass.NumberOfNodes, returnValue)
        Next
        Return returnValue
    End Function

    ''' <summary>
    ''' Largest element count across all field types, used as the upper bound of the elem loop when
    ''' writing.
    ''' </summary>
    Private Function NumberOfElements() As Integer
        Dim oneFieldValueClass As FieldValueClass
        Dim returnValue As Integer = 0

        For Each oneFieldValueClass In Items.Values
            returnValue = Math.Max(oneFieldValueClass.NumberOfElements, returnValue)
        Next
        Return returnValue
    End Function

    ''' <summary>
    ''' Writes every node as a node element first, then every element as an elem element containing
    ''' localnode and gaussianpoint children; ReadLimlFile expects the same layout. Nothing is
    ''' written when no field type is stored.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal model As ModelData, Optional ByVal convertTemperatures As Boolean = False)
        Dim nodeId, elemId, localNode, gpId As Integer
        Dim oneFieldValue As FieldValueType

        If Items.Count > 0 Then
            For nodeId = 1 To NumberOfNodes()
                Writer.WriteStartElement("node")
                Writer.WriteAttributeString("nid", nodeId)
                For Each oneFieldValue In Items.Keys
                    ' Only values that differ from the large constant are written, so a node
                    ' missing from one field type gets no attribute for that type.
                    If Items(oneFieldValue)(nodeId) <> 1.0633823966279327E+37 Then
                        ' Stored temperatures are shifted down by 273.15 on output, e.g. 300
                        ' becomes 26.85; ReadLimlFile adds the same offset back. Only nodal
                        ' temperatures are shifted.
                        If convertTemperatures And oneFieldValue = FieldValueType.Temperature Then
                            Writer.WriteAttributeString(FieldValueShortName(oneFieldValue), Items(oneFieldValue)(nodeId) - 273.15)
                        Else
                            Writer.WriteAttributeString(FieldValueShortName(oneFieldValue), Items(oneFieldValue)(nodeId))
                        End If
                    End If
                Next
                Writer.WriteEndElement()
            Next
            For elemId = 1 To NumberOfElements()
                Writer.WriteStartElement("elem")
                Writer.WriteAttributeString("eid", elemId)
                ' The local-node count comes from the model's element EType, so model.element must
                ' hold an element for each id up to NumberOfElements.
                For localNode = 1 To model.element(elemId).EType
                    Writer.WriteStartElement("localnode")
                    Writer.WriteAttributeString("id", localNode)
                    For Each oneFieldValue In Items.Keys
                        If Items(oneFieldValue).ElementValue(elemId, localNode) <> 1.0633823966279327E+37 Then
                            Writer.WriteAttributeString(FieldValueShortName(oneFieldValue), Items(oneFieldValue).ElementValue(elemId, localNode))
                        End If
                    Next
                    Writer.WriteEndElement()
                Next
                ' Gauss points are written only for elements whose coordinates were recorded, with
                ' x, y and z before the field values at that point.
                If GaussPointInfo.ContainsKey(elemId) Then
                    For gpId = 1 To GaussPointInfo(elemId).Count
                        Writer.WriteStartElement("gaussianpoint")
                        Writer.WriteAttributeString("id", gpId)
                        Writer.WriteAttributeString("x", GaussPointInfo(elemId)(gpId))
                        Writer.WriteAttributeString("y", GaussPointInfo(elemId).Y(gpId))
                        Writer.WriteAttributeString("z", GaussPointInfo(elemId).Z(gpId))
                        For Each oneFieldValue In Items.Keys
                            If Items(oneFieldValue).GaussPointValue(elemId, gpId) <> 1.0633823966279327E+37 Then
                                Writer.WriteAttributeString(FieldValueShortName(oneFieldValue), Items(oneFieldValue).GaussPointValue(elemId, gpId))
                            End If
                        Next
                        Writer.WriteEndElement()
                    Next
                End If
                Writer.WriteEndElement()
            Next
        End If
    End Sub


    ''' <summary>
    ''' Expects xpiter to sit on the element that contains the node and elem children. After each
    ''' inner pass it returns to that element, because the following MoveToChild call searches from
    ''' the current position.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator, Optional ByVal convertTemperatures As Boolean = False, Optional ByVal swapVelXY As Boolean = False)
        Dim nodeId, elemId, localNode, gpId As Integer
        Dim oneFieldValueType As FieldValueType
        Dim value As Double

        If xpiter.Current.MoveToChild("node", "") Then
            Do
                ' The node id is read before the attribute walk because that walk moves the
                ' navigator off the element.
                nodeId = valint(xpiter.Current.GetAttribute("nid", ""))
                If xpiter.Current.MoveToFirstAttribute Then
                    Do
                        ' Every attribute, nid included, passes through the short-name lookup;
                        ' only results above zero are stored, which is how the id attribute stays
                        ' out of the data.
                        oneFieldValueType = FieldValueFromShortName(xpiter.Current.Name)
                        ' With swapVelXY, nodal X and Y velocity are swapped, e.g. a file
                        ' VelocityX of 2 is stored as VelocityY 2. Nodal VorticityZ is negated
                        ' below to match.
                        If swapVelXY Then
                            If oneFieldValueType = FieldValueType.VelocityX Then
                                oneFieldValueType = FieldValueType.VelocityY
                            ElseIf oneFieldValueType = FieldValueType.VelocityY Then
                                oneFieldValueType = FieldValueType.VelocityX
                            End If
                        End If
                        If oneFieldValueType > 0 Then
                            value = valdbl(xpiter.Current.Value)
                            If convertTemperatures And oneFieldValueType = FieldValueType.Temperature Then
                                ' Inverse of the shift in WriteLimlFile: 26.85 in the file becomes
                                ' 300 in memory, and only for nodal temperature.
                                value = value + 273.15
                            End If
                            If swapVelXY And oneFieldValueType = FieldValueType.VorticityZ Then
                                value = -value
                            End If
                            ' Storing through NodeValue creates each field type's store on first
                            ' sight and raises the manager rebuild flag.
                            NodeValue(oneFieldValueType, nodeId) = value
                        End If
                    Loop While xpiter.Current.MoveToNextAttribute()
                    ' Returns from the last attribute to the node element so MoveToNext can find
                    ' the next node sibling.
                    xpiter.Current.MoveToParent()
                End If
            Loop While xpiter.Current.MoveToNext("node", "")
            ' Back to the container so the elem search below starts at the right level.
            xpiter.Current.MoveToParent()
        End If

        If xpiter.Current.MoveToChild("elem", "") Then
            Do
                elemId = valint(xpiter.Current.GetAttribute("eid", ""))
                If xpiter.Current.MoveToChild("localnode", "") Then
                    Do
                        localNode = valint(xpiter.Current.GetAttribute("id", ""))
                        If xpiter.Current.MoveToFirstAttribute Then
                            Do
                                oneFieldValueType = FieldValueFromShortName(xpiter.Current.Name)
                                If oneFieldValueType > 0 Then
                                    value = valdbl(xpiter.Current.Value)
                                    ' Element values get no temperature or velocity adjustment;
                                    ' only the nodal values above are converted.
                                    ElementValue(oneFieldValueType, elemId, localNode) = value
                                End If
                            Loop While xpiter.Current.MoveToNextAttribute()
                            xpiter.Current.MoveToParent()
                        End If
                    Loop While xpiter.Current.MoveToNext("localnode", "")
                    xpiter.Current.MoveToParent()
                End If
                If xpiter.Current.MoveToChild("gaussianpoint", "") Then
                    ' Add requires that this element has no Gauss-point record yet, so each elem
                    ' may carry gaussianpoint children only once and the collection must not
                    ' already hold one for that id.
                    GaussPointInfo.Add(elemId, New GaussPointInfoOneElement)
                    Do
                        gpId = valint(xpiter.Current.GetAttribute("id", ""))
                        ' Coordinates are read as named attributes before the attribute walk; the
                        ' walk then visits id, x, y and z again, and they are stored only if they
                        ' map to a field type above zero.
                        GaussPointInfo(elemId)(gpId) = valdbl(xpiter.Current.GetAttribute("x", ""))
                        GaussPointInfo(elemId).Y(gpId) = valdbl(xpiter.Current.GetAttribute("y", ""))
                        GaussPointInfo(elemId).Z(gpId) = valdbl(xpiter.Current.GetAttribute("z", ""))
                        If xpiter.Current.MoveToFirstAttribute Then
                            Do
                                oneFieldValueType = FieldValueFromShortName(xpiter.Current.Name)
                                If oneFieldValueType > 0 Then
                                    value = valdbl(xpiter.Current.Value)
                                    GaussPointValue(oneFieldValueType, elemId, gpId) = value
                                End If
                            Loop While xpiter.Current.MoveToNextAttribute()
                            xpiter.Current.MoveToParent()
                        End If
                    Loop While xpiter.Current.MoveToNext("gaussianpoint", "")
                    xpiter.Current.MoveToParent()
                End If
            Loop While xpiter.Current.MoveToNext("elem", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub


    ''' <summary>
    ''' Derives element results from the stored nodal solution, choosing the method by analysis
    ''' type. Dynamic and static types use their stress routines; every other type picks its primary
    ''' nodal field and calls GenerateElementValuesOneElement for each element.
    ''' </summary>
    Public Sub GenerateElementValues(ByVal Model As ModelData, ByVal thermalStrainTemperatures As ThermalStrain)
        Dim analysisType As ModelDataBase.AnalysisTypeType = Model.AnalysisType
        Dim i, j As Integer
        Dim fieldValue As FieldValueType
        Dim uEtk(), vEtk(), wEtk() As Double
        Dim permitivityOfFreeSpace, permeabilityOfFreeSpace As Double

        If analysisType = ModelDataBase.AnalysisTypeType.DynResp2D Or analysisType = ModelDataBase.AnalysisTypeType.DynRespAxi _
            Or analysisType = ModelDataBase.AnalysisTypeType.DynResp3D Then
            ' Elements are numbered 1 to NEGESGlobal, the same range Model.element is indexed by.
            For i = 1 To Model.NEGESGlobal
                GenerateDynRespStresses(Model.element(i).Material, Model.AnalysisType, Model.element(i), i, Model.GetDOFsPerNode)
            Next

        ElseIf analysisType = ModelDataBase.AnalysisTypeType.Static2D Or analysisType = ModelDataBase.AnalysisTypeType.StaticAxi _
            Or analysisType = ModelDataBase.AnalysisTypeType.Static3D Then
            ' Static stresses need at least one displacement component; without one nothing is
            ' generated and the stress-stiffness matrices are not built.
            If Items.ContainsKey(FieldValueType.DisplacementX) Or Items.ContainsKey(FieldValueType.DisplacementY) _
                Or Items.ContainsKey(FieldValueType.DisplacementZ) Then
                For i = 1 To Model.NEGESGlobal
                    StaticStress(Model, i, Model.GetDOFsPerNode, Model.element(i).Material, Model.element(i), Model.AnalysisType, Model.IsAxisymmetric, thermalStrainTemperatures)
                Next
                ' Runs once after all elements, so every element's static stresses exist before
                ' the matrices are assembled.
                BuildStressStiffnessMatrices(Model)
            End If

        Else
            uEtk = New Double(20) {}
            vEtk = New Double(20) {}
            wEtk = New Double(20) {}
            permitivityOfFreeSpace = Model.PermittivityOfFreeSpace
            permeabilityOfFreeSpace = Model.PermeabilityOfFreeSpace

            ' Maps each analysis type to the nodal field its element results come from, e.g. DC
            ' current and electrostatics both use ElectricVoltage and Navier-Stokes uses
            ' VelocityX.
            If analysisType = ModelDataBase.AnalysisTypeType.ThermalSteady3D _
                Or analysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D Then
                fieldValue = FieldValueType.Temperature
            ElseIf analysisType = ModelDataBase.AnalysisTypeType.DCCurrent3D _
                Or analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic2D _
                Or analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic3D Then
                fieldValue = FieldValueType.ElectricVoltage
            ElseIf analysisType = ModelDataBase.AnalysisTypeType.MagnetoStatic2D Then
                fieldValue = FieldValueType.MagneticFluxLines
            ElseIf analysisType = ModelDataBase.AnalysisTypeType.PotentialFlow2D _
                Or analysisType = ModelDataBase.AnalysisTypeType.PotentialFlow3D Then
                fieldValue = FieldValueType.VelocityPotential
            ElseIf analysisType = ModelDataBase.AnalysisTypeType.HelmholtzAcoustic2D Then
                fieldValue = FieldValueType.Pressure
            ElseIf analysisType = ModelDataBase.AnalysisTypeType.HelmholtzMembrane Then
                fieldValue = FieldValueType.DisplacementZ
            ElseIf analysisType = ModelDataBase.AnalysisTypeType.NavierStokes2D _
                Or analysisType = ModelDataBase.AnalysisTypeType.NavierStokesAxi Then
                fieldValue = FieldValueType.VelocityX
            Else
                ' Unmatched types get zero, which the ContainsKey check below is expected to
                ' reject, so nothing is generated for them.
                fieldValue = 0
            End If

            ' If the primary field was never stored there is nothing to take the gradient of, so
            ' every element is skipped.
            If Items.ContainsKey(fieldValue) Then
                For j = 1 To Model.NEGESGlobal
                    GenerateElementValuesOneElement(fieldValue, j, analysisType, Model.element(j).Material, Model.Is3D, Model.element(j), _
                        Model.PermittivityOfFreeSpace, Model.PermeabilityOfFreeSpace, Model.Is2D Or Model.IsAxisymmetric)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works out the derived quantities for one element. GradOfFieldValue fills uEtk, vEtk and wEtk
    ''' with the gradient components at each local node, scaled by the three factors given; each
    ''' branch then writes the result under fixed field types.
    ''' </summary>
    Private Sub GenerateElementValuesOneElement(ByVal FieldValueToUse As FieldValueType, ByVal elemId As Integer, _
                        ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal material As MaterialWrapper, _
                        ByVal is3d As Boolean, ByVal thisElement As ElementWrapper, ByVal permitivityOfFreeSpace As Double, _
                        ByVal permeabilityOfFreeSpace As Double, ByVal is2dOrAxi As Boolean)

        Dim uEtk(), vEtk(), wEtk() As Double
        Dim current As Double

        ' Index 0 is unused and the loops run 1 to EType, so this supports elements with up to 20
        ' local nodes.
        uEtk = New Double(20) {}
        vEtk = New Double(20) {}
        wEtk = New Double(20) {}

        If (thisElement.Shape = ShapeType.LINE2 Or thisElement.Shape = ShapeType.LINE3) AndAlso analysisType = ModelDataBase.AnalysisTypeType.DCCurrent3D _
                    AndAlso material.EMType = ElectromagneticPropertiesType.Extensive Then
            ' For a 2-node or 3-node line element in a DC current analysis with an extensive
            ' material, current is (V at node 2 minus V at node 1) over Resistance. For example, 4
            ' minus 10 over 2 gives -3, stored at both ends.
            current = (NodeValue(FieldValueType.ElectricVoltage, thisElement(2)) _
                - NodeValue(FieldValueType.ElectricVoltage, thisElement(1))) / material(MaterialProp.Resistance)
            ElementValue(FieldValueType.ElectricCurrent, elemId, 1) = current
            ElementValue(FieldValueType.ElectricCurrent, elemId, 2) = current
        End If

        ' Gradient results are made only for volume and flat elements; line elements get nothing
        ' beyond the current above.
        If thisElement.IsVolume Or thisElement.IsFlat Then
            ' Thermal types scale the gradient by conductivity later, and Navier-Stokes takes two
            ' gradients of its own, so the plain unit-scaled gradient is skipped for them.
            If Not (analysisType = ModelDataBase.AnalysisTypeType.ThermalSteady3D _
                Or analysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D _
                Or analysisType = ModelDataBase.AnalysisTypeType.NavierStokes2D _
                Or analysisType = ModelDataBase.AnalysisTypeType.NavierStokesAxi) Then
                GradOfFieldValue(thisElement, uEtk, vEtk, wEtk, FieldValueToUse, material, _
                    analysisType, is3d, 1, 1, 1)
            End If

            If analysisType = ModelDataBase.AnalysisTypeType.ThermalSteady3D _
                Or analysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D Then
                Dim tempChangeFromNodes As Double = 0
                Dim kx, ky, kz As Double
                Dim i As Integer

                ' For temperature-dependent materials, conductivity is evaluated at the mean nodal
                ' temperature, e.g. 300, 310, 320 and 330 give 315. Otherwise the argument stays
                ' 0.
                If material.ThermalType = ThermalPropertiesType.TempDependent Then
                    For i = 1 To thisElement.EType
                        tempChangeFromNodes = tempChangeFromNodes + NodeValue(FieldValueType.Temperature, thisElement(i))
                    Next
                    tempChangeFromNodes = tempChangeFromNodes / thisElement.EType
                End If
                kx = material.CalcThermalConductivityU(tempChangeFromNodes)
                ky = material.CalcThermalConductivityV(tempChangeFromNodes)
                kz = material.CalcThermalConductivityW(tempChangeFromNodes)
                ' Scaling by -k makes the result heat flux directly, q = -k·grad T, per axis.
                GradOfFieldValue(thisElement, uEtk, vEtk, wEtk, FieldValueToUse, material, _
                    analysisType, is3d, -kx, -ky, -kz)

                For i = 1 To thisElement.EType
                    ElementValue(FieldValueType.HeatFluxX, elemId, i) = uEtk(i)
                    ElementValue(FieldValueType.HeatFluxY, elemId, i) = vEtk(i)
                    If Not is2dOrAxi Then
                        ElementValue(FieldValueType.HeatFluxZ, elemId, i) = wEtk(i)
                    End If
                Next

            ElseIf analysisType = ModelDataBase.AnalysisTypeType.DCCurrent3D Then
                Dim kx, ky, kz As Double
                Dim i As Integer

                ' With the unit-scaled gradient of voltage: field E = -grad V, current density J =
                ' -k·grad V, and power density = sum of k·g². For example kx = 2 and dV/dx = 3
                ' give Ex = -3, Jx = -6 and an x share of 18.
                kx = material.CalcConductivityX
                ky = material.CalcConductivityY
                kz = material.CalcConductivityZ
                For i = 1 To thisElement.EType
                    ElementValue(FieldValueType.ElectricFieldX, elemId, i) = -uEtk(i)
                    ElementValue(FieldValueType.ElectricFieldY, elemId, i) = -vEtk(i)
                    ' For 2D and axisymmetric models, the Z components are not written.
                    If Not is2dOrAxi Then
                        ElementValue(FieldValueType.ElectricFieldZ, elemId, i) = -wEtk(i)
                    End If
                Next
                For i = 1 To thisElement.EType
                    ElementValue(FieldValueType.CurrentDensityX, elemId, i) = uEtk(i) * -kx
                    ElementValue(FieldValueType.CurrentDensityY, elemId, i) = vEtk(i) * -ky
                    If Not is2dOrAxi Then
                        ElementValue(FieldValueType.CurrentDensityZ, elemId, i) = wEtk(i) * -kz
                    End If
                Next
                For i = 1 To thisElement.EType
                    ElementValue(FieldValueType.PowerDensity, elemId, i) = kx * uEtk(i) ^ 2 _
                        + ky * vEtk(i) ^ 2 + kz * wEtk(i) ^ 2
                Next

            ElseIf analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic2D _
                Or analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic3D Then
                Dim kx, ky, kz As Double
                Dim i As Integer

                ' Absolute permittivity is the free-space value times the material's relative
                ' value per axis; flux density D = -k·grad V and energy density = half the sum of
                ' k·g².
                kx = permitivityOfFreeSpace * material.CalcPermittivityX
                ky = permitivityOfFreeSpace * material.CalcPermittivityY
                kz = permitivityOfFreeSpace * material.CalcPermittivityZ
                For i = 1 To thisElement.EType
                    ElementValue(FieldValueType.ElectricFieldX, elemId, i) = -uEtk(i)
                    ElementValue(FieldValueType.ElectricFieldY, elemId, i) = -vEtk(i)
                    If Not is2dOrAxi Then
                        ElementValue(FieldValueType.ElectricFieldZ, elemId, i) = -wEtk(i)
                    End If
                Next
                For i = 1 To thisElement.EType
                    ElementValue(FieldValueType.ElectricFluxDensityX, elemId, i) = uEtk(i) * -kx
                    ElementValue(FieldValueType.ElectricFluxDensityY, elemId, i) = vEtk(i) * -ky
                    If Not is2dOrAxi Then
                        ElementValue(FieldValueType.ElectricFluxDensityZ, elemId, i) = wEtk(i) * -kz
                    End If
                Next
                For i = 1 To thisElement.EType
                    ElementValue(FieldValueType.EnergyDensity, elemId, i) = 0.5 _
                        * (kx * uEtk(i) ^ 2 + ky * vEtk(i) ^ 2 + kz * wEtk(i) ^ 2)
                Next

            ElseIf analysisType = ModelDataBase.AnalysisTypeType.MagnetoStatic2D Then
                Dim kx, ky, kz As Double
                Dim i As Integer

                ' The primary field here is MagneticFluxLines. B is its rotated gradient, Bx =
                ' d/dy and By = -d/dx, and H divides each by free-space permeability times the
                ' material's relative value.
                kx = 1 / (permeabilityOfFreeSpace * material.CalcPermeabilityX)
                ky = 1 / (permeabilityOfFreeSpace * material.CalcPermeabilityY)
                kz = 0
                For i = 1 To thisElement.EType
                    ElementValue(FieldValueType.MagneticFluxDensityX, elemId, i) = vEtk(i)
                    ElementValue(FieldValueType.MagneticFluxDensityY, elemId, i) = -uEtk(i)
                Next
                For i = 1 To thisElement.EType
                    ElementValue(FieldValueType.MagneticFieldIntensityX, elemId, i) = vEtk(i) / _
                        (permeabilityOfFreeSpace * material.CalcPermeabilityX)
                    ElementValue(FieldValueType.MagneticFieldIntensityY, elemId, i) = -uEtk(i) / _
                        (permeabilityOfFreeSpace * material.CalcPermeabilityY)
                Next

            ElseIf analysisType = ModelDataBase.AnalysisTypeType.PotentialFlow2D _
                Or analysisType = ModelDataBase.AnalysisTypeType.PotentialFlow3D Then
                Dim i As Integer

                ' Velocity is the negative gradient of the velocity potential; dynamic pressure is
                ' Density/2 times the squared gradient, e.g. 1000 and speed 2 give 2000.
                For i = 1 To thisElement.EType
                    ElementValue(FieldValueType.VelocityX, elemId, i) = -uEtk(i)
                    ElementValue(FieldValueType.VelocityY, elemId, i) = -vEtk(i)
                    If Not is2dOrAxi Then
                        ElementValue(FieldValueType.VelocityZ, elemId, i) = -wEtk(i)
                    End If
                Next
                For i = 1 To thisElement.EType
                    ElementValue(FieldValueType.DynamicPressure, elemId, i) = material(MaterialProp.Density) / 2.0 _
                        * (uEtk(i) ^ 2 + vEtk(i) ^ 2 + wEtk(i) ^ 2)
                Next

            ElseIf analysisType = ModelDataBase.AnalysisTypeType.NavierStokes2D _
                Or analysisType = ModelDataBase.AnalysisTypeType.NavierStokesAxi Then
                Dim i As Integer
                ' First call puts dVy/dx into uEtk and uses wEtk as scratch for the unused y and z
                ' parts. The second puts dVx/dy into vEtk, again discarding into wEtk. The order
                ' matters because wEtk is overwritten both times.
                GradOfFieldValue(thisElement, uEtk, wEtk, wEtk, FieldValueType.VelocityY, material, analysisType, is3d, 1, 1, 1)
                GradOfFieldValue(thisElement, wEtk, vEtk, wEtk, FieldValueType.VelocityX, material, analysisType, is3d, 1, 1, 1)
                For i = 1 To thisElement.EType
                    ' Vorticity about Z is dVy/dx minus dVx/dy, taken from the two gradients
                    ' above.
                    ElementValue(FieldValueType.VorticityZ, elemId, i) = uEtk(i) - vEtk(i)
                Next

            ElseIf analysisType = ModelDataBase.AnalysisTypeType.HelmholtzAcoustic2D Then
                Dim i As Integer

                For i = 1 To thisElement.EType
                    ' Acoustic pressure gradient, unscaled.
                    ElementValue(FieldValueType.dPdX, elemId, i) = uEtk(i)
                    ElementValue(FieldValueType.dPdY, elemId, i) = vEtk(i)
                Next

            ElseIf analysisType = ModelDataBase.AnalysisTypeType.HelmholtzMembrane Then
                Dim i As Integer

                For i = 1 To thisElement.EType
                    ' Membrane slopes, the unscaled gradient of DisplacementZ.
                    ElementValue(FieldValueType.dZdX, elemId, i) = uEtk(i)
                    ElementValue(FieldValueType.dZdY, elemId, i) = vEtk(i)
                Next

            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears element-level values in every field type's store; nodal values and the Gauss-point
    ''' coordinates in GaussPointInfo are not touched here.
    ''' </summary>
    Public Sub DeleteElementValues()
        Dim oneFieldValueClass As FieldValueClass

        For Each oneFieldValueClass In Items.Values
            oneFieldValueClass.DeleteElementValues()
        Next
    End Sub

End Class
