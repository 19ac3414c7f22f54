''' <summary>
''' Holds one model component's name, color, visibility, material and linked geometry id, and builds
''' the component's node in the manager tree along with its validation errors. The Color, Material,
''' Visible and LinkedGeomId setters raise flags in ViewChanges. Callers poll those flags through
''' the DoesItNeed functions and clear them through RenderGraphics, RebuitMeshInterior, or by
''' building the node with ManagerNode. The Color setter tints a copy of a jigsaw icon, and
''' ManagerNode appends that icon to the tree's image list on every call. ErrorCheck scans every
''' model element and checks only those whose ComponentId matches.
''' </summary>
Friend Class Component

    ''' <summary>
    ''' Starts True so a new component's node appears expanded; StoreExpandedState records the
    ''' user's choice so later rebuilds in ManagerNode restore it.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean = True

    ''' <summary>
    ''' Dirty flags: HeavyGraphics and MeshInterior are cleared by RenderGraphics and
    ''' RebuitMeshInterior, and Manager is cleared at the end of ManagerNode.
    ''' </summary>
    Private ViewChanges As ViewInvalidation

    Private _Color As System.Drawing.Color
    Private _Name As String
    Private _Visible As Boolean = True
    Private _Material As MaterialProperties

    Private Icon As System.Drawing.Bitmap
    Private _LinkedGeomId As Integer

    ''' <summary>
    ''' With assignColor False, no color is set and Icon stays unset until Color is assigned;
    ''' DeepCopy uses this to skip the random pick.
    ''' </summary>
    Public Sub New(ByVal assignColor As Boolean)

        If assignColor = True Then
            Dim rndred, rndgrn, rndblue As Integer
            rndred = Rnd() * 255
            rndgrn = Rnd() * 255
            rndblue = Rnd() * 255
            Dim r0, g0, b0 As Integer
            r0 = 0
            g0 = 0
            b0 = 255
            Dim dist As Double
            ' A random color within distance 100 of pure blue (0,0,255) is inverted. Example:
            ' (20,30,200) gives sqrt(400+900+3025) ≈ 65.8, so it becomes (235,225,55).
            dist = Math.Sqrt((rndred - r0) ^ 2 + (rndgrn - g0) ^ 2 + (rndblue - b0) ^ 2)
            If dist < 100 Then
                rndred = 255 - rndred
                rndgrn = 255 - rndgrn
                rndblue = 255 - rndblue
            End If
            ' Assigned through the property so the icon is tinted and the view flags are raised.
            Color = Color.FromArgb(rndred, rndgrn, rndblue)
        End If

    End Sub

    Public Property Name() As String
        Get
            Name = _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Color() As System.Drawing.Color
        Get
            Color = _Color
        End Get
        Set(ByVal value As System.Drawing.Color)
            ViewChanges.HeavyGraphics = True
            ViewChanges.Manager = True
            ' Alpha is forced to 255, so any transparency in the value passed in is dropped.
            _Color = Color.FromArgb(255, value.R, value.G, value.B)
            ' The icon is rebuilt from the resource each time, so tints never stack.
            Icon = New System.Drawing.Bitmap(My.Resources.JigsawPiece)
            Dim lightLines As Color = System.Drawing.Color.FromArgb(255, 160, 160, 160)
            Dim grey0 As Color = System.Drawing.Color.FromArgb(255, 204, 204, 204) 'Default color in the icon
            ' Each channel is c*160\256 + c*204\256, capped at 255, using Integer math so Byte
            ' channels cannot overflow. Example: R=100 gives 62+79=141, while R=200 gives
            ' 125+159=284, which is capped to 255.
            Dim grey1 As Color = System.Drawing.Color.FromArgb(255, Math.Min(CInt(_Color.R) * lightLines.R \ 256 + CInt(_Color.R) * grey0.R \ 256, 255), Math.Min(CInt(_Color.G) * lightLines.G \ 256 + CInt(_Color.G) * grey0.G \ 256, 255), Math.Min(CInt(_Color.B) * lightLines.B \ 256 + CInt(_Color.B) * grey0.B \ 256, 255))
            ' An exact fuchsia result is shifted to blue 254 so the tint never equals that color.
            If grey1.ToArgb = Color.Fuchsia.ToArgb Then grey1 = Color.FromArgb(255, 255, 0, 254)
            For i As Integer = 0 To Icon.Width - 1
                For j As Integer = 0 To Icon.Height - 1
                    ' Only pixels that exactly match this green are recolored; all other icon
                    ' pixels keep their resource colors.
                    If Icon.GetPixel(i, j) = Color.FromArgb(255, 34, 177, 76) Then
                        Icon.SetPixel(i, j, grey1)
                    End If
                Next
            Next
        End Set
    End Property

    Public Property Material() As MaterialProperties
        Get
            Material = _Material
        End Get
        Set(ByVal value As MaterialProperties)
            ViewChanges.HeavyGraphics = True
            ViewChanges.Manager = True
            _Material = value
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Visible = _Visible
        End Get
        Set(ByVal value As Boolean)
            ViewChanges.HeavyGraphics = True
            ViewChanges.MeshInterior = True
            _Visible = value
        End Set
    End Property

    Public Function DoesItNeedToRefreshManager() As Boolean
        DoesItNeedToRefreshManager = ViewChanges.Manager
    End Function

    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub

    ''' <summary>
    ''' Builds a fresh node on every call, labelled for example "Plate &lt;12 elements linked&gt;"
    ''' when 12 elements carry componentId and LinkedGeomId is positive. Elements are indexed 1
    ''' through NEGESGlobal.
    ''' </summary>
    Public Function ManagerNode(ByVal model As ModelData, ByVal components As ComponentCollection, ByVal componentId As Integer) As System.Windows.Forms.TreeNode

        Dim numberOfElements As Integer
        For i = 1 To model.NEGESGlobal
            If model.element(i).ComponentId = componentId Then
                numberOfElements += 1
            End If
        Next

        Dim elementsTxt As String = "<" & numberOfElements & " elements"

        If _LinkedGeomId > 0 Then
            elementsTxt += " linked"
        End If

        elementsTxt += ">"
        Dim outlineNode As New ManagerCustomTreeNode(_Name & " " & elementsTxt, New ComponentOperations(model, components, componentId, Me))
        ' The icon is appended rather than reused, so the image list grows by one on each rebuild,
        ' and the node points at the last entry.
        frmModel.tvManager.ImageList.Images.Add(Icon)
        outlineNode.ImageIndex = frmModel.tvManager.ImageList.Images.Count - 1
        outlineNode.SelectedImageIndex = frmModel.tvManager.ImageList.Images.Count - 1

        If _Material IsNot Nothing Then
            ' For a solution model, the material's ManagerTreeNode is still called, but its node
            ' is not attached under the component.
            If Not model.IsSolution Then
                outlineNode.Nodes.Add(Material.ManagerTreeNode(model, model.Materials, Material.Name))
            Else
                Material.ManagerTreeNode(model, model.Materials, Material.Name)
            End If
        End If

        If ManagerNodeExpanded Then outlineNode.Expand()

        ErrorCheck(outlineNode, model, componentId)

        ' Cleared only after the node and its errors are complete, so DoesItNeedToRefreshManager
        ' reports False until a setter marks it again.
        ViewChanges.Manager = False

        Return outlineNode

    End Function

    ''' <summary>
    ''' Runs independent checks and attaches each failure to the node as a Fatal error, listing the
    ''' offending element numbers through GenerateCompactList. The bag list is reused and cleared
    ''' before each later check.
    ''' </summary>
    Private Sub ErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData, ByVal componentId As Integer)
        Dim bag As New List(Of Integer)
        Dim numOfElem As Integer

        ' Used as a set of unsupported shapes; the stored values are never read.
        Dim shapesFound As New Dictionary(Of ShapeType, Integer)

        bag.Clear()
        For i = 1 To model.NEGESGlobal
            If model.element(i).ComponentId = componentId Then
                numOfElem += 1
                ' A shape counts as unsupported by the analysis type when ShapeMeaning returns an
                ' empty string for it.
                If model.ShapeMeaning(model.element(i).Shape) = "" Then
                    bag.Add(i)
                    shapesFound(model.element(i).Shape) = 0
                End If

            End If
        Next

        If bag.Count > 0 Then
            Dim shapesFoundTxt As String = Nothing
            Dim n As Integer = 0
            ' Joins the shape names as "A, B and C": nothing precedes the first name, " and "
            ' precedes the last, and ", " precedes the rest.
            For Each kvp In shapesFound.Keys
                If n <> 0 Then
                    If n = shapesFound.Count - 1 Then
                        shapesFoundTxt += " and "
                    Else
                        shapesFoundTxt += ", "
                    End If

                End If
                shapesFoundTxt += ElementWrapper.ShapeName(kvp)
                n += 1
            Next
            If shapesFound.Count > 1 Then
                shapesFoundTxt += " which are"
            Else
                shapesFoundTxt += " which is"

            End If

            Dim allTxt As String = Nothing
            ' Lists every shape code from 1 to 15 that has a meaning; the leading ", " is stripped
            ' afterwards.
            For i As Integer = 1 To 15
                If (model.ShapeMeaning(i) <> "") Then
                    allTxt += ", " & ElementWrapper.ShapeName(i)
                End If

            Next
            If allTxt.Length >= 2 Then allTxt = allTxt.Remove(0, 2)

            outlineNode.ReportError("Some elements in this component are of shape " & shapesFoundTxt & " not supported by the analysis type. Supported shapes are " & allTxt & ". Incorrect elements are numbered: " & CommonCode.GenerateCompactList(bag), ErrorType.Fatal)

        End If

        ' A missing material is reported only when the component actually has elements.
        If numOfElem > 0 And Me.Material Is Nothing Then outlineNode.ReportError("This component has no material assigned to it.", ErrorType.Fatal)

        If model.AnalysisType = ModelDataBase.AnalysisTypeType.Static3D Or model.AnalysisType = ModelDataBase.AnalysisTypeType.Modal3D6 Or model.AnalysisType = ModelDataBase.AnalysisTypeType.Eigen3D6 Then
            Dim bag1 As New List(Of Integer)
            Dim bag2 As New List(Of Integer)
            For i = 1 To model.NEGESGlobal
                Dim el1 As ElementWrapper = model.element(i)
                Dim mm As MaterialWrapper = el1.Material
                ' Orientation rules apply to two-node line elements that are neither truss
                ' elements nor springs.
                If el1.ComponentId = componentId And el1.Shape = ShapeType.LINE2 And Not el1.Truss And mm.MechanicalType <> MechanicalPropertiesType.Spring Then
                    If el1.Orientation.Way <> OrientationType.DefaultWay And el1.Orientation.Way <> OrientationType.VectorV Then
                        bag1.Add(i)
                    End If
                    If el1.Orientation.Way = OrientationType.VectorV Then
                        Dim vec0(3), vec(3) As Double
                        vec0(1) = el1.Orientation.VectorX
                        vec0(2) = el1.Orientation.VectorY
                        vec0(3) = el1.Orientation.VectorZ
                        vec(1) = el1.GetX(2) - el1.GetX(1)
                        vec(2) = el1.GetY(2) - el1.GetY(1)
                        vec(3) = el1.GetZ(2) - el1.GetZ(1)
                        Dim cos0 As Double
                        ' The cosine between the orientation vector and the element axis from node
                        ' 1 to node 2; array index 0 is unused.
                        cos0 = vec0(1) * vec(1) + vec0(2) * vec(2) + vec0(3) * vec(3)
                        cos0 /= Math.Sqrt(vec0(1) ^ 2 + vec0(2) ^ 2 + vec0(3) ^ 2)
                        cos0 /= Math.Sqrt(vec(1) ^ 2 + vec(2) ^ 2 + vec(3) ^ 2)
                        ' Abs also flags vectors that are antiparallel to the element. Example:
                        ' orientation (1,0,0) on an element from (0,0,0) to (2,0,0.001) gives cos
                        ' ≈ 0.99999988, which is above the limit, so it is flagged. A zero-length
                        ' vector gives NaN, which fails this test.
                        If Math.Abs(cos0) > 0.999998 Then
                            bag2.Add(i)
                        End If
                    End If
                End If
            Next
            If bag1.Count > 0 Then
                outlineNode.ReportError("Some beam elements in this component do not have their orientation specified. They are elements numbered: " & CommonCode.GenerateCompactList(bag1), ErrorType.Fatal)
            End If
            If bag2.Count > 0 Then
                outlineNode.ReportError("Some beam elements have their orientation vector almost parallel to themselves (within 0.1 degrees). The orientation vector must not be parallel to the element. They are elements numbered: " & CommonCode.GenerateCompactList(bag2), ErrorType.Fatal)
            End If
        End If

        bag.Clear()
        For i = 1 To model.NEGESGlobal
            ' Flags elements whose shape requires the truss flag when that flag is not set.
            If model.element(i).ComponentId = componentId And model.ValidityElemProps(model.element(i).Shape, ModelData.ElemPropID.Truss) = VALID.REQD And Not model.element(i).Truss Then
                bag.Add(i)
            End If
        Next
        If bag.Count > 0 Then
            outlineNode.ReportError("Some beam elements do not have their 'truss' flag set. It is required for this analyis type. They are elements numbered: " & CommonCode.GenerateCompactList(bag), ErrorType.Fatal)
        End If

        bag.Clear()
        For i = 1 To model.NEGESGlobal
            ' Flags elements that have the truss flag set although their shape does not allow it.
            If model.element(i).ComponentId = componentId And model.ValidityElemProps(model.element(i).Shape, ModelData.ElemPropID.Truss) = VALID.NOTALLOWED And model.element(i).Truss Then
                bag.Add(i)
            End If
        Next
        If bag.Count > 0 Then
            outlineNode.ReportError("Some beam elements have their 'truss' flag set. It is not allowed for this analyis type. They are elements numbered: " & CommonCode.GenerateCompactList(bag), ErrorType.Fatal)
        End If

    End Sub

    ''' <summary>
    ''' Fields are copied directly, bypassing the setters. The icon and material are duplicated so
    ''' later changes to the copy leave the original alone. ManagerNodeExpanded is not copied, so
    ''' the copy starts expanded.
    ''' </summary>
    Public Function DeepCopy() As Component
        Dim copy As Component = New Component(False)
        copy._Name = Me._Name
        copy._Color = Me._Color
        copy._Visible = Me._Visible
        copy.ViewChanges = Me.ViewChanges
        copy.Icon = New System.Drawing.Bitmap(Me.Icon)
        copy._LinkedGeomId = Me._LinkedGeomId
        If Me._Material IsNot Nothing Then
            copy._Material = Me._Material.CopyOfMe
        End If
        Return copy
    End Function

    Public Sub ChangeMaterialUI(ByVal materials As MaterialCollection)
        Using frm As New frmComponentMaterial
        frm.Text = "Assign Material to Component " & Me.Name
        materials.PopulateListBox(frm.lstMaterials, Me.Material)
        ' The material changes only on OK with a selection; assigning through Material raises the
        ' graphics and manager flags.
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            If frm.lstMaterials.SelectedItem IsNot Nothing Then
                Me.Material = CType(frm.lstMaterials.SelectedItem, MaterialWrapper).ActualMaterial
            End If
        End If
        End Using
    End Sub

    Public Function DoesItNeedToRenderGraphics() As Boolean
        DoesItNeedToRenderGraphics = ViewChanges.HeavyGraphics
    End Function

    Public Sub RenderGraphics()
        ViewChanges.HeavyGraphics = False
    End Sub

    Public Function DoesItNeedToRebuidMeshInterior() As Boolean
        DoesItNeedToRebuidMeshInterior = ViewChanges.MeshInterior
    End Function

    Public Sub RebuitMeshInterior()
        ViewChanges.MeshInterior = False
    End Sub

    Public Sub RemoveMaterial(ByVal removedMaterial As MaterialProperties)
        ' Compares by reference, so only this exact instance is cleared, and going through the
        ' setter marks the views for refresh.
        If _Material Is removedMaterial Then
            Material = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Only the manager flag is raised, because the id affects just the " linked" label, which
    ''' appears when the id is greater than zero.
    ''' </summary>
    Public Property LinkedGeomId() As Integer
        Get
            LinkedGeomId = _LinkedGeomId
        End Get
        Set(ByVal value As Integer)
            ViewChanges.Manager = True
            _LinkedGeomId = value
        End Set
    End Property

End Class
