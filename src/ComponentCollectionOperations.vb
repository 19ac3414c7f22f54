Imports System.Xml
Imports System.Xml.XPath

Class ComponentCollection
    Dim ViewChanges As ViewInvalidation
    Dim ManagerNodeExpanded As Boolean
    Dim Items As New List(Of Component)

    'The default Ctor needs to generate one component named "Default". 
    'This is used when creating a new model in the GUI
    Sub New(ByVal createDefault As Boolean)
        ' ViewChanges is never created with New, so it must be a structure. Setting its fields
        ' here therefore needs no instance.
        ViewChanges.Manager = True
        ManagerNodeExpanded = True
        If createDefault Then
            Me.Add("Default")
            Me.Items(0).Color = Color.FromArgb(&H999999)
        End If
    End Sub

#Region "Component Modifications: Add, Delete, Rename"
    ''' <summary>
    ''' ComponentCollection is a memeber of ComponentCollectionOperations,
    ''' Deep copy needed at ComponentCollectionOperations level
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function DeepCopy() As ComponentCollection

        Dim newComponentCollection As New ComponentCollection(False)
        ' Assigning the ViewChanges structure copies its flags.
        newComponentCollection.ViewChanges = Me.ViewChanges
        newComponentCollection.ManagerNodeExpanded = Me.ManagerNodeExpanded
        ' Replaces the list left empty by New(False) before the copies are added.
        newComponentCollection.Items = New List(Of Component)

        For Each item In Me.Items
            newComponentCollection.Items.Add(item.DeepCopy)
        Next

        Return newComponentCollection

    End Function

    ''' <summary>
    ''' Used for importing data from another model.
    ''' Could be a Component from a model smaller model, or an entire model when used inside a solution.
    ''' A dictionary is receives mapping order of components existing vs. imported (to the solution GUI)
    ''' When no names conflict, the end result is not changed.  When a name conflict with a different material occurs then 
    ''' a new Component is created to avoid conflict.  When a name conflict with a same material occurs then
    ''' the existing component name is used (as long as it is already present at the solution level)
    ''' </summary>
    ''' <returns>The oldIndex-to-newIndex Dictionary</returns>
    ''' <remarks></remarks>
    Function MergeFrom(ByVal incomingComponents As ComponentCollection, ByVal geometryIdMap As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)

        ViewChanges.Manager = True
        ViewChanges.LightGraphics = True


        Dim idToComponentMap As New Dictionary(Of Integer, Integer)

        For i As Integer = 0 To incomingComponents.Count - 1
            Dim newComponent As Component = incomingComponents.Items(i).DeepCopy

            ' Zero means not linked and is kept. Any positive id must be a key in geometryIdMap,
            ' or the lookup throws.
            If newComponent.LinkedGeomId > 0 Then
                newComponent.LinkedGeomId = geometryIdMap(newComponent.LinkedGeomId)
            End If

            'If conflict, Rename will change its name
            Rename(newComponent, newComponent.Name)
            Me.Items.Add(newComponent)
            ' Maps the incoming index to its new index here. Example: with 3 existing components,
            ' incoming 0 and 1 become 3 and 4.
            idToComponentMap(i) = Me.Items.Count - 1
        Next

        Return idToComponentMap

    End Function

    ''' <summary>
    ''' Add a component.
    ''' Private Sub to be used only from internally from Limlfile import
    ''' and from expanded component.
    ''' </summary>
    ''' <param name="newName"></param>
    ''' <remarks></remarks>
    Function Add(ByVal newName As String) As Integer

        Me.ViewChanges.Manager = True

        Dim newComp As New Component(True)
        Me.Items.Add(newComp)
        ' Blank or whitespace names become "Component" before the unique-name rule is applied.
        If newName.Trim = "" Then newName = "Component"
        Me.Rename(newComp, newName)

        ' The new component is always last, so its id is Count - 1.
        Return Me.Items.Count - 1

    End Function

    ''' <summary>
    ''' Add a duplicate of exisitng component.
    ''' Needed to copy a component that is linked to geometry.
    ''' </summary>
    ''' <param name="existingComponentId">The original component to copy from</param>
    ''' <param name="newName">Name of the duplicated component</param>
    ''' <remarks></remarks>
    Function AddDuplicate(ByVal existingComponentId As Integer, ByVal newName As String) As Integer

        ' Add already makes the name unique. Only material and colour are copied, and LinkedGeomId
        ' stays as Component(True) sets it.
        Dim addedCompId As Integer = Me.Add(newName)

        Me.Items(addedCompId).Material = Me.Items(existingComponentId).Material
        Me.Items(addedCompId).Color = Me.Items(existingComponentId).Color
        Return addedCompId

    End Function

    ''' <summary>
    ''' Rename a component.
    ''' Private Sub to be used only from internally from Limlfile import
    ''' and from expanded component.
    ''' </summary>
    ''' <param name="theComponent">Component to rename</param>
    ''' <param name="newName">Name change to</param>
    ''' <remarks></remarks>
    Sub Rename(ByVal theComponent As Component, ByVal newName As String)

        Me.ViewChanges.Manager = True
        Dim currentNamesList As New List(Of String)

        For Each compItem In Me.Items
            If compItem IsNot theComponent Then currentNamesList.Add(compItem.Name)
        Next

        ' Only the other components' names count as taken, so a component keeps its own name.
        ' MergeFrom calls this before adding, so there the incoming name is checked against all
        ' existing components.
        theComponent.Name = CommonCode.UniqueName(newName, currentNamesList)

    End Sub

#End Region
#Region "Component Manager Node Operations"

    Function Name(ByVal componentId As Integer) As String
        Return Me.Items(componentId).Name
    End Function

    ''' <summary>
    ''' Store the visibility state of the component expand node.
    ''' Needed before renaming a component.
    ''' This information needs to be stored within the model 
    ''' because there may be many components
    ''' with a model (or sub model) and this information cannot
    ''' be store in the GUI manager class
    ''' </summary>
    ''' <param name="isExpanded"></param>
    ''' <remarks></remarks>
    Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub

    Function ManagerNode(ByVal theProject As ProjectClass, ByVal model As ModelData) As TreeNode

        Dim OutlineNode As ManagerCustomTreeNode
        Dim elementNodeName As String

        ' A solution lists only components. Materials nodes, error checks and expansion apply only
        ' to a stand-alone model.
        If model.IsSolution Then
            elementNodeName = "Components"
        Else
            elementNodeName = "Components & Materials"
        End If

        OutlineNode = New ManagerCustomTreeNode(elementNodeName, New Lisa8.ComponentCollectionOperations(theProject, model, Me))
        OutlineNode.ImageIndex = 12
        OutlineNode.SelectedImageIndex = 12

        For i As Integer = 0 To Me.Items.Count - 1
            OutlineNode.Nodes.Add(Me.Items(i).ManagerNode(model, Me, i))
        Next

        If Not model.IsSolution Then
            OutlineNode.Nodes.AddRange(model.Materials.ManagerNodes(theProject, model).ToArray)

            ErrorCheck(OutlineNode, model)

            If Me.ManagerNodeExpanded Then
                OutlineNode.Expand()
            End If
        Else
            'wake up solution when looking at a saved model
            'without components
            model.Materials.ManagerNodes(theProject, model)

        End If
        ' Clears the collection's own flag only after the tree is built. Component flags are still
        ' checked by DoesItNeedToRefreshManager.
        Me.ViewChanges.Manager = False

        Return OutlineNode

    End Function

    Private Sub ErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData)

        ' A model with zero elements is reported as fatal.
        If model.NEGESGlobal = 0 Then outlineNode.ReportError("The model has no elements.", ErrorType.Fatal)

        If model.IsAxisymmetric Then
            ' Node ids are 1-based. The loop stops at the first negative value, so the error is
            ' reported once.
            For i As Integer = 1 To model.NNGESGlobal
                If model.XGlobal(i, False) < 0 Then
                    outlineNode.ReportError("One or more nodes has a negative X coordinate (radius)", ErrorType.Fatal)
                    Exit For
                End If
            Next
        End If

    End Sub

#End Region
#Region "Render Decisions"

    Public Function DoesItNeedToRefreshManager() As Boolean

        Dim change As Boolean

        ' There is no early exit, so every component's check is called.
        ' DoesItNeedToRebuidMeshInterior stops at the first true.
        For Each comp In Me.Items
            If comp.DoesItNeedToRefreshManager Then
                change = True
            End If
        Next

        Return change Or ViewChanges.Manager

    End Function

    ''' <summary>
    ''' Create Components and assign Elements from Limlfile.
    ''' </summary>
    ''' <param name="xpiter"></param>
    ''' <param name="model"></param>
    ''' <param name="matIdToName">A non null dictionary if this model is stand alone.  A null dictionary if this model is inside a solution</param>
    ''' <remarks></remarks>
    Sub ReadLimlFile(ByVal xpiter As XPathNodeIterator, ByVal model As ModelData, ByVal matIdToName As Dictionary(Of Integer, String))

        Dim newCompId, compColor, eid, mid As Integer
        Dim materialName As String
        Dim hasMaterial, foundElementsInMode As Boolean
        Dim mapMatIdToCompId As New Dictionary(Of Integer, Integer)

        If xpiter.Current.MoveToChild("elset", "") Then
            ' Existing components are cleared only when at least one elset is present. Otherwise
            ' the current list is left as it is.
            Me.Items.Clear()

            Do
                ' Cleared per elset, so equal mids in different elsets still give separate
                ' components.
                mapMatIdToCompId.Clear()
                Dim compName As String = xpiter.Current.GetAttribute("name", "")
                compColor = valint(xpiter.Current.GetAttribute("color", ""))
                hasMaterial = xpiter.Current.GetAttribute("material", "") <> ""
                If hasMaterial Then
                    materialName = xpiter.Current.GetAttribute("material", "")
                    newCompId = Me.Add(compName)
                    Me.Items(newCompId).Color = Color.FromArgb(compColor)
                    Me.Items(newCompId).Material = model.Materials.GetByName(materialName)
                    Me.Items(newCompId).LinkedGeomId = valint(xpiter.Current.GetAttribute("geomid", ""))
                End If

                foundElementsInMode = False
                If xpiter.Current.MoveToChild("elem", "") Then
                    foundElementsInMode = True
                    Do
                        eid = valint(xpiter.Current.GetAttribute("eid", ""))

                        If hasMaterial Then
                            model.Element(eid).ComponentId = newCompId
                        Else
                            ' Without a material attribute, one component is made per distinct mid
                            ' within this elset, all from the same name and colour. Example: elems
                            ' with mid 1, 2, 1 give two components, and the second gets a unique
                            ' variant of the name.
                            mid = valint(xpiter.Current.GetAttribute("mid", ""))
                            If Not mapMatIdToCompId.ContainsKey(mid) Then
                                newCompId = Me.Add(compName)
                                Me.Items(newCompId).Color = Color.FromArgb(compColor)
                                ' A mid of 0 gives a component with no material. A positive mid
                                ' must be a key in matIdToName.
                                If mid > 0 Then
                                    'This code is for 7.x import only
                                    'New code is always hasMaterial
                                    Me.Items(newCompId).Material = model.Materials.GetByName(matIdToName(mid))
                                End If
                                mapMatIdToCompId.Add(mid, newCompId)
                            End If

                            model.Element(eid).ComponentId = mapMatIdToCompId(mid)
                        End If
                    Loop Until Not xpiter.Current.MoveToNext("elem", "")

                    ' Returns from the last elem to its elset, so MoveToNext("elset") below moves
                    ' between siblings.
                    xpiter.Current.MoveToParent()
                End If

                ' An elset with neither material nor elements still yields one component, so its
                ' name and colour are not lost.
                If (Not hasMaterial) AndAlso Not foundElementsInMode Then
                    'This code is for 7.x import only
                    'New code is always hasMaterial
                    newCompId = Me.Add(compName)
                    Me.Items(newCompId).Color = Color.FromArgb(compColor)
                End If

            Loop Until Not xpiter.Current.MoveToNext("elset", "")
            ' Leaves the navigator back on the node it started on.
            xpiter.Current.MoveToParent()
        End If

    End Sub

    Sub WriteLimlFile(ByRef Writer As XmlWriter, ByVal model As ModelData, _
        ByVal materialNameToId As Dictionary(Of String, Integer), _
        ByVal fileFormatVersion As LimlFormatVersion)

        ' Only v7 calls ApplyReleasedDof before writing. Only v7 writes the per-element release
        ' flags below.
        If fileFormatVersion = LimlFormatVersion.v7 Then
            model.SelectionProperties.ApplyReleasedDof(model)
        End If

        For compIndex As Integer = 0 To Me.Items.Count - 1
            Writer.WriteStartElement("elset")
            Writer.WriteAttributeString("name", "", Me.Items(compIndex).Name)
            ' Colour is written as a signed ARGB integer, which ReadLimlFile passes back to
            ' Color.FromArgb.
            Writer.WriteAttributeString("color", "", CStr(Me.Items(compIndex).Color.ToArgb))

            If fileFormatVersion = LimlFormatVersion.v8 Then
                If Me.Items(compIndex).Material IsNot Nothing Then Writer.WriteAttributeString("material", "", Me.Items(compIndex).Material.Name)
                If Me.Items(compIndex).LinkedGeomId > 0 Then Writer.WriteAttributeString("geomid", "", CStr(Me.Items(compIndex).LinkedGeomId))
            End If

            ' Element ids run from 1 to NEGESGlobal. Every element is scanned for each component,
            ' so the cost is components times elements.
            For eid As Integer = 1 To model.NEGESGlobal
                Dim e As ElementWrapper = model.Element(eid)
                If e.ComponentId = compIndex Then
                    Writer.WriteStartElement("elem")
                    Writer.WriteAttributeString("eid", CStr(eid))
                    Writer.WriteAttributeString("shape", ElementWrapper.ShapeName(e.Shape))

                    Dim nodestring As String
                    nodestring = CStr(e.Links(1))
                    ' EType gives the node count, and nodes are space separated, e.g. "4 5 9".
                    For k As Integer = 2 To e.EType
                        nodestring = nodestring & " " & CStr(e.Links(k))
                    Next

                    Writer.WriteAttributeString("nodes", nodestring)

                    If fileFormatVersion = LimlFormatVersion.v7 AndAlso Me.Items(compIndex).Material IsNot Nothing Then
                        ' Every material used by a component must be a key in materialNameToId.
                        Writer.WriteAttributeString("mid", CStr(materialNameToId(Me.Items(compIndex).Material.Name)))
                    End If

                    If e.Truss Then Writer.WriteAttributeString("truss", BoolToWord(True))

                    If fileFormatVersion = LimlFormatVersion.v7 Then
                        Select Case e.Orientation.Way
                            Case OrientationType.DefaultWay
                                'There is nothing to do
                            Case OrientationType.OtherOrientation
                                Writer.WriteAttributeString("rotated", BoolToWord(True))
                            Case OrientationType.VectorU
                                Writer.WriteAttributeString("orientationx", CStr(e.Orientation.VectorX))
                                Writer.WriteAttributeString("orientationy", CStr(e.Orientation.VectorY))
                                Writer.WriteAttributeString("orientationz", CStr(e.Orientation.VectorZ))
                            Case OrientationType.VectorV
                                Dim matrix(3, 3) As Double
                                ElementMatrices.OrientationTransformMatrixLine2(e, matrix, True)
                                ' v7 stores a V orientation as row 2 of the transform matrix, a
                                ' vector with no angle.
                                Writer.WriteAttributeString("orientationx", CStr(matrix(2, 1)))
                                Writer.WriteAttributeString("orientationy", CStr(matrix(2, 2)))
                                Writer.WriteAttributeString("orientationz", CStr(matrix(2, 3)))
                        End Select

                        If e.ReleaseRotUNode1 Then Writer.WriteAttributeString("releaserotu1", CommonCode.BoolToWord(True))
                        If e.ReleaseRotVNode1 Then Writer.WriteAttributeString("releaserotv1", CommonCode.BoolToWord(True))
                        If e.ReleaseRotWNode1 Then Writer.WriteAttributeString("releaserotw1", CommonCode.BoolToWord(True))
                        If e.ReleaseRotUNode2 Then Writer.WriteAttributeString("releaserotu2", CommonCode.BoolToWord(True))
                        If e.ReleaseRotVNode2 Then Writer.WriteAttributeString("releaserotv2", CommonCode.BoolToWord(True))
                        If e.ReleaseRotWNode2 Then Writer.WriteAttributeString("releaserotw2", CommonCode.BoolToWord(True))

                    Else 'This is for 8.0 version or greater
                        Select Case e.Orientation.Way
                            Case OrientationType.DefaultWay
                                'There is nothing to do
                            Case OrientationType.OtherOrientation
                                Writer.WriteAttributeString("rotated", BoolToWord(True))
                            Case OrientationType.VectorU
                                ' Zero components are left out of v8 output. Only VectorV also
                                ' writes the angle.
                                If NonZero(e.Orientation.VectorX) Then Writer.WriteAttributeString("orientationux", CStr(e.Orientation.VectorX))
                                If NonZero(e.Orientation.VectorY) Then Writer.WriteAttributeString("orientationuy", CStr(e.Orientation.VectorY))
                                If NonZero(e.Orientation.VectorZ) Then Writer.WriteAttributeString("orientationuz", CStr(e.Orientation.VectorZ))
                            Case OrientationType.VectorV
                                If NonZero(e.Orientation.VectorX) Then Writer.WriteAttributeString("orientationvx", CStr(e.Orientation.VectorX))
                                If NonZero(e.Orientation.VectorY) Then Writer.WriteAttributeString("orientationvy", CStr(e.Orientation.VectorY))
                                If NonZero(e.Orientation.VectorZ) Then Writer.WriteAttributeString("orientationvz", CStr(e.Orientation.VectorZ))
                                Writer.WriteAttributeString("angle", CStr(e.Orientation.Angle))
                        End Select

                    End If
                    Writer.WriteEndElement()
                End If
            Next

            Writer.WriteEndElement()

        Next

    End Sub

#End Region
#Region "Component Modifications: Delete"

    Sub Delete(ByVal componentId As Integer)
        ' Index 0 is never deleted, so the collection always keeps its first component.
        If componentId < 1 Then Exit Sub 'do not try to delete the "Default component
        ViewChanges.Manager = True
        ' The last component is moved into the deleted slot and the list is shortened by one, so
        ' order is not kept and the moved component's id changes from Count - 1 to componentId.
        ' Example: with ids 0..4, deleting 2 leaves the old id 4 at index 2.
        Me.Items(componentId) = Me.Items(Me.Items.Count - 1)
        Me.Items.RemoveAt(Me.Items.Count - 1)
    End Sub

#End Region
#Region "Rendering"

    Function Count() As Integer
        Return Me.Items.Count
    End Function

    Function DoesItNeedToRenderGraphics() As Boolean
        Dim change As Boolean
        For Each comp In Me.Items
            If comp.DoesItNeedToRenderGraphics Then
                change = True
            End If
        Next

        Return change

    End Function

    Sub RenderGraphics()
        For Each comp In Me.Items
            comp.RenderGraphics()
        Next
    End Sub

    Function DoesItNeedToRebuidMeshInterior() As Boolean
        For Each comp In Me.Items
            If comp.DoesItNeedToRebuidMeshInterior Then
                Return True
            End If
        Next
        Return False
    End Function

    Sub RebuiltMeshInterior()
        For Each comp In Me.Items
            comp.RebuitMeshInterior()
        Next
    End Sub
#End Region
#Region "Component Accessors"
    'Component details can be Queried from the OpenGl Window
    'Pass the component ID and a color is returned
    Default Public ReadOnly Property ElementColor(ByVal componentId As Integer) As Color
        Get
            Return Me.Items(componentId).Color()
        End Get
    End Property

    Public WriteOnly Property Material(ByVal componentId As Integer) As MaterialProperties
        Set(ByVal value As MaterialProperties)
            Me.Items(componentId).Material = value
        End Set
    End Property

    Public ReadOnly Property MaterialWrapper(ByVal componentId As Integer) As MaterialWrapper
        Get
            ' A new wrapper is made on each call.
            Return New MaterialWrapper(Me.Items(componentId).Material)
        End Get
    End Property

    Public Function UsedMaterials() As List(Of MaterialProperties)
        Dim materialsUsed As New List(Of MaterialProperties)
        For Each comp In Items
            ' One entry per component, so the list may hold duplicates and Nothing.
            materialsUsed.Add(comp.Material)
        Next
        Return materialsUsed
    End Function

    ''' <summary>
    ''' Give the geometry Id of a component that is properly
    ''' linked to geometry.  Returns zero of the component is not
    ''' linked to geometry.
    ''' </summary>
    ''' <param name="componentId">A component id</param>
    ''' <returns>The geometry id linked to that component</returns>
    ''' <remarks></remarks>
    Public Property LinkedGeomId(ByVal componentId As Integer) As Integer
        Get
            Return Me.Items(componentId).LinkedGeomId
        End Get
        Set(ByVal value As Integer)
            Me.Items(componentId).LinkedGeomId = value
        End Set
    End Property

    ''' <summary>
    ''' Determines the visibility of a component.
    ''' </summary>
    ''' <param name="componentId">The component in question</param>
    ''' <returns>True if the component is visible and interactive.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Visible(ByVal componentId As Integer) As Boolean
        Get
            Return Me.Items(componentId).Visible
        End Get
    End Property

    Sub RemoveMaterial(ByVal removedMaterial As MaterialProperties)
        For Each comp In Items
            comp.RemoveMaterial(removedMaterial)
        Next

    End Sub

    Sub UnlinkGeometry(ByVal geomId As Integer)
        For Each comp In Items
            ' Zero is the value LinkedGeomId uses for not linked.
            If comp.LinkedGeomId = geomId Then
                comp.LinkedGeomId = 0
            End If
        Next
    End Sub
#End Region

    Public ReadOnly Property Names() As IEnumerable(Of String)
        Get
            ' A new list is built on each call, a snapshot that later changes do not update.
            Dim compNames As New List(Of String)
            For Each comp In Items
                compNames.Add(comp.Name)
            Next
            Return compNames
        End Get
    End Property
End Class

''' <summary>
''' As a structure it compares by SlaveNode and SlaveDOF, so equal pairs count as one key.
''' </summary>
Structure CoupledDofKey
    Public SlaveNode As Integer
    Public SlaveDOF As PointLoadType

    Sub New(ByVal Node As Integer, ByVal Dof As PointLoadType)
        Me.SlaveNode = Node
        Me.SlaveDOF = Dof
    End Sub

End Structure
