''' <summary>
''' All materials of a model, in the order they were added. Components refer to the material
''' objects themselves, so a material keeps its identity through renames.
''' </summary>
Friend Class MaterialCollection
    Private Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure
    Private ViewChanges As ViewNotificationType
    Private ManagerNodeExpanded As Boolean
    Private Items As New List(Of MaterialProperties)

    Public Sub New()
        ViewChanges.Manager = True
        ManagerNodeExpanded = True
    End Sub

#Region "Material Modifications: Add, Delete, Copy"

    ''' <summary>
    ''' Adds an empty material. A blank name becomes "Material"; FixName makes it unique.
    ''' </summary>
    Public Function Add(ByVal newName As String) As MaterialProperties
        Dim material As New MaterialProperties
        If newName.Trim = "" Then newName = "Material"
        material.Rename(newName, Me)
        Items.Add(material)
        ViewChanges.Manager = True
        Return material
    End Function

    ''' <summary>
    ''' Adds a copy of an existing material under a unique variant of its name, e.g. "Steel(2)".
    ''' </summary>
    Public Function AddDuplicate(ByVal existingMaterial As MaterialProperties) As MaterialProperties
        Dim material As MaterialProperties = existingMaterial.DeepCopy
        material.Rename(material.Name, Me)
        Items.Add(material)
        ViewChanges.Manager = True
        Return material
    End Function

    ''' <summary>
    ''' Removes the material from the list only. The caller unassigns it from the components.
    ''' </summary>
    Public Sub Delete(ByVal material As MaterialProperties)
        Items.Remove(material)
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' Each material's DeepCopy sets its CopyOfMe, which ComponentCollection.DeepCopy then uses,
    ''' so this must run before the components are copied.
    ''' </summary>
    Public Function DeepCopy() As MaterialCollection
        Dim result As New MaterialCollection
        result.ViewChanges = ViewChanges
        result.ManagerNodeExpanded = ManagerNodeExpanded
        For Each material In Items
            result.Items.Add(material.DeepCopy)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Adds copies of all incoming materials, renamed on a clash. The incoming materials' CopyOfMe
    ''' then point at the copies, which ComponentCollection.MergeFrom assigns to its components.
    ''' </summary>
    Public Sub MergeFrom(ByVal incomingMaterials As MaterialCollection)
        For Each material In incomingMaterials.Items
            AddDuplicate(material)
        Next
    End Sub

    ''' <summary>
    ''' Isotropic material with Young's modulus and Poisson ratio. A nonzero thickness also makes it
    ''' a plate.
    ''' </summary>
    Public Function CreateIsotropicMaterial(ByVal youngsModulus As Double, ByVal poissonRatio As Double, ByVal thickness As Double) As MaterialProperties
        Dim material As MaterialProperties = Add("")
        material.MechanicalType = MechanicalPropertiesType.Isotropic
        material(MaterialProp.FirstMechanical) = youngsModulus
        material(MaterialProp.PoissonRatio) = poissonRatio
        If thickness <> 0 Then
            material.GeometricType = GeometricPropertiesType.Plate
            material(MaterialProp.FirstGeometric) = thickness
        End If
        Return material
    End Function

    Public Function CreateShellMaterial(ByVal thickness As Double) As MaterialProperties
        Dim material As MaterialProperties = Add("Shell")
        material.GeometricType = GeometricPropertiesType.Plate
        material(MaterialProp.FirstGeometric) = thickness
        Return material
    End Function

    ''' <summary>
    ''' For a 2D thermal or DC model turned into 3D shells, whose components are already split into
    ''' flat and other elements: the materials of flat elements become plates of thickness 1. A
    ''' material also used by line elements is duplicated first, because lines take sections.
    ''' </summary>
    Public Sub Convert2dThermalOrDcTo3d(ByVal model As ModelData)
        Dim usedByOthers As New Dictionary(Of MaterialProperties, Integer)
        Dim converted As New Dictionary(Of MaterialProperties, MaterialProperties)
        For i As Integer = 1 To model.NEGESGlobal
            If Not model.Element(i).IsFlat Then usedByOthers(model.Element(i).Material.ActualMaterial) = 0
        Next
        For i As Integer = 1 To model.NEGESGlobal
            Dim elem As ElementWrapper = model.Element(i)
            If elem.IsFlat AndAlso Not elem.Material.IsNothing Then
                Dim material As MaterialProperties = elem.Material.ActualMaterial
                If Not converted.ContainsKey(material) Then
                    If usedByOthers.ContainsKey(material) Then
                        converted(material) = AddDuplicate(material)
                    Else
                        converted(material) = material
                    End If
                    converted(material).Convert2dThermalOrDcShellTo3d()
                End If
                model.Components.Material(elem.ComponentId) = converted(material)
            End If
        Next
    End Sub

#End Region
#Region "Material Accessors"

    ''' <summary>
    ''' The requested name made usable and unique among the current names (CommonCode.UniqueName);
    ''' the name of the material being renamed does not count.
    ''' </summary>
    Public Function FixName(ByVal newName As String, Optional ByVal renamed As MaterialProperties = Nothing) As String
        Dim names As New List(Of String)
        For Each material In Items
            If material IsNot renamed Then names.Add(material.Name)
        Next
        Return CommonCode.UniqueName(newName, names)
    End Function

    ''' <summary>
    ''' Nothing when no material has this exact name.
    ''' </summary>
    Public Function GetByName(ByVal materialName As String) As MaterialProperties
        For Each material In Items
            If material.Name = materialName Then Return material
        Next
        Return Nothing
    End Function

    Public Function IsEmpty() As Boolean
        Return Items.Count = 0
    End Function

    ''' <summary>
    ''' True when any material has temperature dependent thermal properties, which makes the
    ''' thermal solver iterate.
    ''' </summary>
    Public Function HasTempDepProperties() As Boolean
        For Each material In Items
            If material.ThermalType = ThermalPropertiesType.TempDependent Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The largest plate thickness, so thick shells drawn around their midplane are not clipped.
    ''' </summary>
    Public Function PaddingDist() As Double
        Dim result As Double = 0
        For Each material In Items
            result = Math.Max(result, material(MaterialProp.FirstGeometric))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Lists every material and selects the given one, if it is in the list.
    ''' </summary>
    Public Sub PopulateListBox(ByVal listBox As ListBox, ByVal selectedMaterial As MaterialProperties)
        listBox.Items.Clear()
        For Each material In Items
            Dim wrapper As New MaterialWrapper(material)
            listBox.Items.Add(wrapper)
            If material Is selectedMaterial Then listBox.SelectedItem = wrapper
        Next
    End Sub

#End Region
#Region "Manager and Rendering"

    ''' <summary>
    ''' The "Materials" folder with one node per material. Building the nodes runs each
    ''' material's error checks and clears the manager flags.
    ''' </summary>
    Public Function ManagerNodes(ByVal theProject As ProjectClass, ByVal model As ModelData) As List(Of TreeNode)
        Dim folderNode As New ManagerCustomTreeNode("Materials", New MaterialCollectionOperations(theProject, model, Me), 11)
        For Each material In Items
            folderNode.Nodes.Add(material.ManagerTreeNode(model, Me, material.Name))
        Next
        If ManagerNodeExpanded Then folderNode.Expand()
        ViewChanges.Manager = False
        Return New List(Of TreeNode) From {folderNode}
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub

    Public Function DoesItNeedToRefreshManager() As Boolean
        Dim change As Boolean = ViewChanges.Manager
        For Each material In Items
            If material.DoesItNeedToRefreshManager Then change = True
        Next
        Return change
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean
        For Each material In Items
            If material.DoesItNeedToRenderGraphics Then Return True
        Next
        Return False
    End Function

    Public Sub RenderGraphics()
        For Each material In Items
            material.RenderGraphics()
        Next
    End Sub

#End Region
#Region "File Read/Write"

    ''' <summary>
    ''' Reads every "mat" child of the current node, leaving the navigator where it was. Returns
    ''' each file mid with the name the material got, for v7 elements that refer to materials by
    ''' mid. The model reader's version 7 or 8 is passed to the materials as LimlFormatVersion.
    ''' Legacy radiation means the temperature tables are in Celsius.
    ''' </summary>
    Public Function ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal analysisType As ModelDataBase.AnalysisTypeType, ByRef legacyRadiation As Boolean, ByVal fileFormatVersion As Integer) As Dictionary(Of Integer, String)
        Dim idToName As New Dictionary(Of Integer, String)
        Dim version As LimlFormatVersion = LimlFormatVersion.v8
        If fileFormatVersion = 7 Then version = LimlFormatVersion.v7
        If xpiter.Current.MoveToChild("mat", "") Then
            Do
                Dim material As MaterialProperties = Add(xpiter.Current.GetAttribute("name", ""))
                idToName(valint(xpiter.Current.GetAttribute("mid", ""))) = material.Name
                material.ReadLimlFile(xpiter, analysisType, legacyRadiation, version)
            Loop While xpiter.Current.MoveToNext("mat", "")
            xpiter.Current.MoveToParent()
        End If
        Return idToName
    End Function

    ''' <summary>
    ''' Material IDs as written to the file: 1 to Count in list order.
    ''' </summary>
    Public Function CreateNameToIdMapping() As Dictionary(Of String, Integer)
        Dim nameToId As New Dictionary(Of String, Integer)
        For i As Integer = 0 To Items.Count - 1
            nameToId(Items(i).Name) = i + 1
        Next
        Return nameToId
    End Function

    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal nameToId As Dictionary(Of String, Integer), ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal fileFormatVersion As LimlFormatVersion)
        For Each material In Items
            material.WriteLimlFile(Writer, nameToId(material.Name), analysisType, fileFormatVersion)
        Next
    End Sub

#End Region
#Region "Validity of material types"
    ' Each rule says whether a material type suits an element shape in an analysis. USEFUL types
    ' are offered in frmMaterial, which greys out all others. NOTALLOWED is reported as an error
    ' on the material: the element cannot use that type and would compute with missing values.
    ' IGNORED means the analysis does not read that kind of property here. NoType is always
    ' USEFUL, since a kind of property may be left out. REQD is not used for types, because
    ' frmMaterial would grey it out. Lines are LINE2 and LINE3, volumes TET4 to HEX20, and every
    ' other shape counts as flat.

    ''' <summary>
    ''' Beams take sections, flat elements take plate thickness and volumes take no geometry.
    ''' Sections are those whose dimensions the analysis reads; C, T and L on 3D beams (not
    ''' trusses) are checked by the callers.
    ''' </summary>
    Public Shared Function ValidityGeometricType(ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal shape As ShapeType, ByVal propertyType As GeometricPropertiesType) As VALID
        If propertyType = GeometricPropertiesType.NoType Then Return VALID.USEFUL
        Select Case shape
            Case ShapeType.LINE2, ShapeType.LINE3
                If propertyType = GeometricPropertiesType.Plate Then Return VALID.NOTALLOWED
                Select Case analysisType
                    Case ModelDataBase.AnalysisTypeType.Static2D
                        ' 2D beams bend about one axis; L and tapered sections are not computed.
                        If propertyType = GeometricPropertiesType.LSection Or propertyType = GeometricPropertiesType.TaperedGeneralSection Then Return VALID.NOTALLOWED
                        Return VALID.USEFUL
                    Case ModelDataBase.AnalysisTypeType.Static3D, ModelDataBase.AnalysisTypeType.Eigen3D6, ModelDataBase.AnalysisTypeType.Modal3D6
                        If propertyType = GeometricPropertiesType.TaperedGeneralSection Then Return VALID.NOTALLOWED
                        Return VALID.USEFUL
                    Case ModelDataBase.AnalysisTypeType.ThermalSteady3D, ModelDataBase.AnalysisTypeType.ThermalTransient3D, ModelDataBase.AnalysisTypeType.DCCurrent3D
                        ' Fins and resistors read both end areas (and perimeters).
                        Return VALID.USEFUL
                    Case ModelDataBase.AnalysisTypeType.Eigen2D, ModelDataBase.AnalysisTypeType.Modal2D, ModelDataBase.AnalysisTypeType.DynResp2D, _
                         ModelDataBase.AnalysisTypeType.Eigen3D3, ModelDataBase.AnalysisTypeType.Modal3D3, ModelDataBase.AnalysisTypeType.DynResp3D, _
                         ModelDataBase.AnalysisTypeType.MaxCode, ModelDataBase.AnalysisTypeType.EigenBeam2D, ModelDataBase.AnalysisTypeType.ModalBeam2D, _
                         ModelDataBase.AnalysisTypeType.BucklingBeam2D
                        ' These read only area (and Izz), given as a general section.
                        If propertyType = GeometricPropertiesType.UniformGeneralSection Then Return VALID.USEFUL
                        Return VALID.NOTALLOWED
                End Select
                Return VALID.IGNORED
            Case ShapeType.TET4 To ShapeType.HEX20
                Return VALID.NOTALLOWED
            Case Else
                If propertyType <> GeometricPropertiesType.Plate Then Return VALID.NOTALLOWED
                Select Case analysisType
                    Case ModelDataBase.AnalysisTypeType.Static2D, ModelDataBase.AnalysisTypeType.Eigen2D, ModelDataBase.AnalysisTypeType.Modal2D, _
                         ModelDataBase.AnalysisTypeType.DynResp2D, ModelDataBase.AnalysisTypeType.Static3D, ModelDataBase.AnalysisTypeType.Eigen3D6, _
                         ModelDataBase.AnalysisTypeType.Modal3D6, ModelDataBase.AnalysisTypeType.ThermalSteady3D, ModelDataBase.AnalysisTypeType.ThermalTransient3D, _
                         ModelDataBase.AnalysisTypeType.DCCurrent3D, ModelDataBase.AnalysisTypeType.HelmholtzMembrane, _
                         ModelDataBase.AnalysisTypeType.ElectroStatic2D, ModelDataBase.AnalysisTypeType.PotentialFlow2D
                        Return VALID.USEFUL
                End Select
                Return VALID.IGNORED
        End Select
    End Function

    ''' <summary>
    ''' Structural analyses read stiffness: volumes take the solid elasticity matrix, shells the
    ''' shell stiffness, planes and axisymmetric solids the plane matrix, lines E (or a spring
    ''' constant). Other analyses read at most density or speed of sound, from isotropic.
    ''' </summary>
    Public Shared Function ValidityMechType(ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal shape As ShapeType, ByVal propertyType As MechanicalPropertiesType) As VALID
        If propertyType = MechanicalPropertiesType.NoType Then Return VALID.USEFUL
        Select Case analysisType
            Case ModelDataBase.AnalysisTypeType.Static2D, ModelDataBase.AnalysisTypeType.StaticAxi, ModelDataBase.AnalysisTypeType.Static3D, _
                 ModelDataBase.AnalysisTypeType.EigenBeam2D, ModelDataBase.AnalysisTypeType.Eigen2D, ModelDataBase.AnalysisTypeType.Eigen3D3, _
                 ModelDataBase.AnalysisTypeType.Eigen3D6, ModelDataBase.AnalysisTypeType.ModalBeam2D, ModelDataBase.AnalysisTypeType.Modal2D, _
                 ModelDataBase.AnalysisTypeType.Modal3D3, ModelDataBase.AnalysisTypeType.Modal3D6, ModelDataBase.AnalysisTypeType.DynResp2D, _
                 ModelDataBase.AnalysisTypeType.DynRespAxi, ModelDataBase.AnalysisTypeType.DynResp3D, ModelDataBase.AnalysisTypeType.BucklingBeam2D, _
                 ModelDataBase.AnalysisTypeType.MaxCode
                If propertyType = MechanicalPropertiesType.Isotropic Then Return VALID.USEFUL
                Select Case shape
                    Case ShapeType.LINE2, ShapeType.LINE3
                        ' Springs are trusses; the beam-only analyses have no trusses.
                        If propertyType = MechanicalPropertiesType.Spring Then
                            Select Case analysisType
                                Case ModelDataBase.AnalysisTypeType.Static2D, ModelDataBase.AnalysisTypeType.Static3D, ModelDataBase.AnalysisTypeType.Eigen2D, _
                                     ModelDataBase.AnalysisTypeType.Eigen3D3, ModelDataBase.AnalysisTypeType.Modal2D, ModelDataBase.AnalysisTypeType.Modal3D3, _
                                     ModelDataBase.AnalysisTypeType.DynResp2D, ModelDataBase.AnalysisTypeType.DynResp3D, ModelDataBase.AnalysisTypeType.MaxCode
                                    Return VALID.USEFUL
                            End Select
                        End If
                    Case ShapeType.TET4 To ShapeType.HEX20
                        If analysisType = ModelDataBase.AnalysisTypeType.Static3D And (propertyType = MechanicalPropertiesType.Orthotropic Or propertyType = MechanicalPropertiesType.AnisotropicSolid) Then Return VALID.USEFUL
                    Case Else
                        Select Case propertyType
                            Case MechanicalPropertiesType.Orthotropic
                                If analysisType = ModelDataBase.AnalysisTypeType.Static2D Or analysisType = ModelDataBase.AnalysisTypeType.Static3D Or analysisType = ModelDataBase.AnalysisTypeType.Eigen3D6 Then Return VALID.USEFUL
                            Case MechanicalPropertiesType.AnisotropicPlate
                                If analysisType = ModelDataBase.AnalysisTypeType.Static2D Then Return VALID.USEFUL
                            Case MechanicalPropertiesType.Laminate
                                If analysisType = ModelDataBase.AnalysisTypeType.Static3D Then Return VALID.USEFUL
                        End Select
                End Select
                Return VALID.NOTALLOWED
            Case ModelDataBase.AnalysisTypeType.ThermalTransient3D, ModelDataBase.AnalysisTypeType.NavierStokes2D, ModelDataBase.AnalysisTypeType.NavierStokesAxi, _
                 ModelDataBase.AnalysisTypeType.HelmholtzMembrane, ModelDataBase.AnalysisTypeType.HelmholtzAcoustic2D, ModelDataBase.AnalysisTypeType.HelmholtzAcoustic3D, _
                 ModelDataBase.AnalysisTypeType.PotentialFlow2D, ModelDataBase.AnalysisTypeType.PotentialFlow3D
                If propertyType = MechanicalPropertiesType.Isotropic Then Return VALID.USEFUL
        End Select
        Return VALID.IGNORED
    End Function

    ''' <summary>
    ''' Only the thermal analyses read thermal types. Fins use a single conductivity, so they cannot
    ''' be orthotropic.
    ''' </summary>
    Public Shared Function ValidityThermalType(ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal shape As ShapeType, ByVal propertyType As ThermalPropertiesType) As VALID
        If propertyType = ThermalPropertiesType.NoType Then Return VALID.USEFUL
        Select Case analysisType
            Case ModelDataBase.AnalysisTypeType.ThermalSteady3D, ModelDataBase.AnalysisTypeType.ThermalTransient3D
                If propertyType = ThermalPropertiesType.OrthotropicLocal And (shape = ShapeType.LINE2 Or shape = ShapeType.LINE3) Then Return VALID.NOTALLOWED
                Return VALID.USEFUL
        End Select
        Return VALID.IGNORED
    End Function

    ''' <summary>
    ''' Navier-Stokes reads the Newtonian dynamic viscosity, the non-Newtonian analysis the
    ''' Herschel-Bulkley constants; any other fluid type has none of these.
    ''' </summary>
    Public Shared Function ValidityFluidType(ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal shape As ShapeType, ByVal propertyType As FluidPropertiesType) As VALID
        If propertyType = FluidPropertiesType.NoType Then Return VALID.USEFUL
        Select Case analysisType
            Case ModelDataBase.AnalysisTypeType.NavierStokes2D, ModelDataBase.AnalysisTypeType.NavierStokesAxi
                If propertyType = FluidPropertiesType.Newtonian Then Return VALID.USEFUL
                Return VALID.NOTALLOWED
            Case ModelDataBase.AnalysisTypeType.NonNewtonianVelocity
                If propertyType = FluidPropertiesType.HerschelBulkley Then Return VALID.USEFUL
                Return VALID.NOTALLOWED
        End Select
        Return VALID.IGNORED
    End Function

    ''' <summary>
    ''' DC lines (resistors) read one conductivity or, when extensive, a resistance; other elements
    ''' read isotropic or orthotropic conductivity, permittivity or permeability.
    ''' </summary>
    Public Shared Function ValidityEMType(ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal shape As ShapeType, ByVal propertyType As ElectromagneticPropertiesType) As VALID
        If propertyType = ElectromagneticPropertiesType.NoType Then Return VALID.USEFUL
        Select Case analysisType
            Case ModelDataBase.AnalysisTypeType.DCCurrent3D, ModelDataBase.AnalysisTypeType.ElectroStatic2D, ModelDataBase.AnalysisTypeType.ElectroStatic3D, _
                 ModelDataBase.AnalysisTypeType.MagnetoStatic2D
                Dim isResistor As Boolean = analysisType = ModelDataBase.AnalysisTypeType.DCCurrent3D And (shape = ShapeType.LINE2 Or shape = ShapeType.LINE3)
                Select Case propertyType
                    Case ElectromagneticPropertiesType.Isotropic
                        Return VALID.USEFUL
                    Case ElectromagneticPropertiesType.Extensive
                        If isResistor Then Return VALID.USEFUL
                    Case ElectromagneticPropertiesType.Orthotropic
                        If Not isResistor Then Return VALID.USEFUL
                End Select
                Return VALID.NOTALLOWED
        End Select
        Return VALID.IGNORED
    End Function

#End Region
End Class
