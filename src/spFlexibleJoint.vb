''' <summary>
''' Releases chosen rotations (about U, V and/or W) at the end faces of two-node line elements,
''' using one named selection of faces. A joint is built from a .liml element, from explicit flags
''' or through the editor dialog, and it writes each flag back in the v8 format as an empty child
''' element. The loading constructors and a confirmed edit raise ViewChanges.Manager;
''' ManagerTreeNode clears it when it rebuilds the node and reports any face that is not a beam end.
''' ApplyReleasedDof copies the flags onto the model's elements, and Render draws one cylinder for
''' each released rotation at each visible end; the load and constraint hooks do nothing.
''' </summary>
Friend Class spFlexibleJoint
    Implements ISelectionProperty


#Region " State "

    ''' <summary>
    ''' Holds the refresh flag that DoesItNeedToRefreshManager reports; because it is a structure,
    ''' assigning it copies it by value, so DeepCopy's copy gets its own flag.
    ''' </summary>
    Structure ViewNotificationType
        Dim Manager As Boolean
    End Structure
    Private ViewChanges As ViewNotificationType
    Private NamedSelection As INamedSelection
    ''' <summary>
    ''' Each flag marks one rotation as released, with U labelled axial in the editor; all three
    ''' start as False.
    ''' </summary>
    Private rotU, rotV, rotW As Boolean
    ''' <summary>
    ''' Expansion state recorded by StoreExpandedState and restored by ManagerTreeNode on the next
    ''' rebuild.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean
#End Region


#Region " Define Selection Property "

    ''' <summary>
    ''' Leaves every rotation flag False and ViewChanges.Manager False, so unlike the other two
    ''' constructors this one does not ask for a tree refresh; DeepCopy uses it and then overwrites
    ''' every field.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
    End Sub
#End Region


#Region " Load Limlfile "

    ''' <summary>
    ''' Reads the joint element under xpiter.Current: the selection attribute is resolved by name
    ''' through namedSelections, and each rotation flag is True only if a child element of that name
    ''' exists; the child's content is ignored.
    ''' </summary>
    Sub New(ByVal xpiter As System.Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim ns As String = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(ns)
        ' MoveToChild moves the shared navigator onto the child when it succeeds, so MoveToParent
        ' must follow to return to the joint element; without it the next lookup would search the
        ' child's children and the caller's iterator would be left on the wrong node.
        If xpiter.Current.MoveToChild("rotu", "") Then
            rotU = True
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("rotv", "") Then
            rotV = True
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("rotw", "") Then
            rotW = True
            xpiter.Current.MoveToParent()
        End If
        ' A freshly loaded joint needs its tree node built.
        ViewChanges.Manager = True
    End Sub
#End Region


#Region " Constructor "
    ''' <summary>
    ''' Builds a joint directly from its selection and three release flags and marks the tree node
    ''' for a rebuild.
    ''' </summary>
    Sub New(ByVal namedSelection As INamedSelection, ByVal rotU As Boolean, ByVal rotV As Boolean, ByVal rotW As Boolean)
        Me.NamedSelection = namedSelection
        Me.rotU = rotU
        Me.rotV = rotV
        Me.rotW = rotW
        ViewChanges.Manager = True
    End Sub
#End Region


#Region " Deep Copy and Compare "

    ''' <summary>
    ''' Copies each field onto a selection-less instance; the named selection becomes whatever
    ''' CopyOfMe returns, and a missing selection stays Nothing.
    ''' </summary>
    Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim spCopy As New spFlexibleJoint(Nothing)
        spCopy.ViewChanges = Me.ViewChanges


        If Me.NamedSelection IsNot Nothing Then spCopy.NamedSelection = Me.NamedSelection.CopyOfMe

        spCopy.rotU = Me.rotU
        spCopy.rotV = Me.rotV
        spCopy.rotW = Me.rotW

        spCopy.ManagerNodeExpanded = Me.ManagerNodeExpanded


        Return spCopy
    End Function

#End Region


#Region " Tree Node Population "

    ''' <summary>
    ''' True after construction from XML or flags, or after a confirmed edit, until ManagerTreeNode
    ''' next runs.
    ''' </summary>
    Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Attaches the selection's own node when one is set, then runs the shared check with faces as
    ''' the only allowed type and Static3D as the only valid analysis, before checking for beam
    ''' ends. Finally it restores the expansion state and clears the refresh flag, so
    ''' DoesItNeedToRefreshManager reports False until something changes.
    ''' </summary>
    Function ManagerTreeNode( _
    ByVal container As SelectionPropertyCollection, _
    ByVal allowTimeDependence As Boolean, _
    ByVal namedSelections As NamedSelectionCollection, _
    ByVal model As ModelData) _
    As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim ManagerNode As New ManagerCustomTreeNode(DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        If Me.NamedSelection IsNot Nothing Then
            ManagerNode.Nodes.Add(Me.NamedSelection.ManagerTreeNode(model, namedSelections))
        End If
        CommonCode.SelectionPropertyTypeErrorCheck(ManagerNode, AllowedSelectionTypes, Me.NamedSelection, ValidityAnalysisType(model.AnalysisType))

        If Me.NamedSelection IsNot Nothing Then
            'Check that it applies to beam element end faces
            For Each face As AFace In NamedSelection.Faces
                ' A face passes only if its FaceID is 2 or 3 and its element is LINE2; for example
                ' face 1 of a LINE2 element, or face 2 of any other shape, fails. And and Or
                ' evaluate both sides, so ElementShape is called for every face.
                If (face.FaceID <> 2 And face.FaceID <> 3) Or model.ElementShape(face.ElemID) <> ShapeType.LINE2 Then
                    ManagerNode.ReportError("The named selection for this flexible joint contains faces which are not the end faces of beam elements. One of them is on element " & face.ElemID & ". A flexible joint can only be applied to beam end faces.", ErrorType.Fatal)
                    ' Only the first offending face is reported, so the node gets one fatal error
                    ' however many faces are wrong.
                    Exit For
                End If
            Next
        End If


        If Me.ManagerNodeExpanded Then ManagerNode.Expand()
        ViewChanges.Manager = False
        Return ManagerNode
    End Function

    ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return spFlexibleJoint.DefaultNameShared
        End Get
    End Property

    ''' <summary>
    ''' Shared so the name can be read without an instance; DefaultName forwards to it.
    ''' </summary>
    Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "flexible joint"
        End Get
    End Property
#End Region


#Region " Edit User Inteface "
    ''' <summary>
    ''' Element name written by WriteLimlFile; the XPath constructor reads the attribute and
    ''' children of that same element.
    ''' </summary>
    Shared ReadOnly Property TypeName() As String
        Get
            Return "flexiblejoint"
        End Get
    End Property

    ''' <summary>
    ''' Shows the shared property editor with a face-only selection list and three checkboxes filled
    ''' from the current flags; no load components are supplied. Only on OK are the selection and
    ''' flags replaced, the refresh flag raised and True returned; Cancel leaves every field as it
    ''' was and returns False. The Using block disposes the form in both cases.
    ''' </summary>
    Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI

        'UI Editor
        Using eFlexJoint As New frmSelectionPropertyEditor

        eFlexJoint.Text = DefaultName

        'Pick the appropriate named selection
        namedSelections.PopulateComboBox(eFlexJoint.cboNS, NamedSelection, spFlexibleJoint.AllowedSelectionTypes)


        eFlexJoint.chk1.Text = "Free rotation about U (axial)"
        eFlexJoint.chk2.Text = "Free rotation about V"
        eFlexJoint.chk3.Text = "Free rotation about W"

        eFlexJoint.chk1.Checked = rotU
        eFlexJoint.chk2.Checked = rotV
        eFlexJoint.chk3.Checked = rotW

        eFlexJoint.pnlCheckboxes.Visible = True

        ' Raises the minimum height to 180 and keeps the form's existing minimum width.
        eFlexJoint.MinimumSize = New System.Drawing.Size(eFlexJoint.MinimumSize.Width, 180)

        eFlexJoint.SetLoadComponents(Nothing, allowTimeDependence)

        If eFlexJoint.ShowDialog = DialogResult.OK Then
            ViewChanges.Manager = True
            ' The combo's items are NamedSelectionProviders; GetIt yields the selection to store.
            NamedSelection = CType(eFlexJoint.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            rotU = eFlexJoint.chk1.Checked
            rotV = eFlexJoint.chk2.Checked
            rotW = eFlexJoint.chk3.Checked
            Return True
        Else
            Return False
        End If
        End Using
    End Function

#End Region


#Region " .liml File Output "

    ''' <summary>
    ''' Writes nothing for any format other than v8. Each released rotation becomes an empty child
    ''' element, and the XPath constructor looks only at whether it is present, so a False flag is
    ''' expressed by leaving the element out.
    ''' </summary>
    Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        If fileFormatVersion = LimlFormatVersion.v8 Then
            Writer.WriteStartElement(TypeName)

            Writer.WriteAttributeString("selection", "", Me.NsName)

            If rotU Then Writer.WriteElementString("rotu", "")
            If rotV Then Writer.WriteElementString("rotv", "")
            If rotW Then Writer.WriteElementString("rotw", "")

            Writer.WriteEndElement()
        End If
    End Sub
    ''' <summary>
    ''' Returns an empty string when no selection is set, so WriteLimlFile always has a selection
    ''' attribute to write.
    ''' </summary>
    ReadOnly Property NsName() As String
        Get
            If NamedSelection Is Nothing Then
                Return ""
            Else
                Return NamedSelection.Name
            End If
        End Get
    End Property

#End Region


#Region " Apply Loads and Constraints "

    ''' <summary>
    ''' None of these four hooks does anything; in this class the joint changes the model only
    ''' through ApplyReleasedDof.
    ''' </summary>
    Sub ApplyConstraintsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double) Implements ISelectionProperty.ApplyConstraintsAtTime
        'Nothing here
    End Sub

    Sub ApplyConstraints(ByVal model As ModelData, ByVal equations As ISolvable) Implements ISelectionProperty.ApplyConstraints
        'Nothing here
    End Sub

    Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoadsAtTime
        'nothing here
    End Sub

    Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures As Double()) Implements ISelectionProperty.ApplyLoads
        'nothing here
    End Sub

#End Region


#Region " Show Graph "
    Sub ShowGraph() Implements ISelectionProperty.ShowGraph
        'nothing here
    End Sub
#End Region

#Region " Named Selections "
    ''' <summary>
    ''' Returns False; the two methods below compare selections by reference, not by name.
    ''' </summary>
    Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

    ''' <summary>
    ''' Drops the selection only when the deleted one is this very object; after that
    ''' ManagerTreeNode attaches no child node and Render draws nothing.
    ''' </summary>
    Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As INamedSelection) Implements ISelectionProperty.NamedSelectionWasDeleted
        If NamedSelection Is deletedNamedSelection Then
            Me.NamedSelection = Nothing
        End If
    End Sub

    Function HasNamedSelection(ByVal namedSelection As INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
        Return namedSelection Is Me.NamedSelection
    End Function

    ''' <summary>
    ''' Faces only; used both to fill the editor's combo and for the tree error check.
    ''' </summary>
    Shared Function AllowedSelectionTypes() As SelectionType
        Return SelectionType.Faces
    End Function


#End Region


#Region " Graphics "

    ''' <summary>
    ''' Always True; Render itself decides whether anything is drawn.
    ''' </summary>
    Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    Sub Render(ByRef Display As ViewSettings, _
           ByVal model As ModelData, _
           ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, _
           ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, _
           ByVal time As Double, _
           ByVal isActive As Boolean) _
           Implements ISelectionProperty.Render

        ' Nothing is drawn without a selection or when load display is off, which also keeps
        ' CreateReleasedDOFs from reading the Faces of Nothing.
        If Me.NamedSelection Is Nothing OrElse Display.ShowLoads = False Then Exit Sub
        ' The buffer passed here is Nothing when the zoom factor is zero or no face qualifies.
        Direct3D.RenderAVertexBuffer(xnaDevice, effect, CreateReleasedDOFs(Display, model, xnaDevice), Microsoft.Xna.Framework.Graphics.PrimitiveType.TriangleList, False)
    End Sub

    ''' <summary>
    ''' Builds one triangle-list buffer holding a cylinder for each released rotation at each
    ''' selected, visible LINE2 end face. A first pass sizes the array and a second fills it; both
    ''' apply the same filters, so the vertices written match the array length. Example: two
    ''' qualifying faces with rotU and rotW set need 2 × 2 × 96 = 384 vertices.
    ''' </summary>
    Private Function CreateReleasedDOFs(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice) As Microsoft.Xna.Framework.Graphics.VertexBuffer
        ' A zero zoom would divide by zero in the scaling step, so the function returns Nothing
        ' instead.
        If Display.ZoomFactor = 0 Then Exit Function
        Dim VertexIndex As Integer = 0

        Dim rotationMatrix(3, 3) As Double
        Dim xnaTransformationMatrix As Microsoft.Xna.Framework.Matrix
        Dim Node1Or2 As Integer

        'Count the number of vertices required
        Dim Vertices As Direct3D.VertexPositionNormalColor()
        Dim Count As Integer
        Dim j, k As Integer
        ' Each released rotation costs 96 vertices, the fixed number MakeCylinder returns.
        For Each aface As AFace In NamedSelection.Faces
            If aface.FaceID = 2 Or aface.FaceID = 3 Then
                If Model.element(aface.ElemID).Shape = ShapeType.LINE2 AndAlso Model.element(aface.ElemID).Visible Then
                    If rotU Then
                        Count += 96
                    End If
                    If rotV Then
                        Count += 96
                    End If
                    If rotW Then
                        Count += 96
                    End If
                End If
            End If
        Next
        ' With no qualifying face Count is 0 and this gives an empty array; Count is then reused
        ' as the running total of vertices written.
        ReDim Vertices(Count - 1)
        Count = 0

        'Make symbols for each 1d element with a selected face.
        For Each aface As AFace In NamedSelection.Faces
            If aface.FaceID = 2 Or aface.FaceID = 3 Then
                If Model.element(aface.ElemID).Shape = ShapeType.LINE2 AndAlso Model.element(aface.ElemID).Visible Then
                    ' Face 2 is the element's first node and face 3 its second, the same mapping
                    ' ApplyReleasedDof uses.
                    If aface.FaceID = 2 Then Node1Or2 = 1
                    If aface.FaceID = 3 Then Node1Or2 = 2
                    'DOF's
                    For dof As Integer = 1 To 3
                        If (rotU And dof = 1) Or (rotV And dof = 2) Or (rotW And dof = 3) Then

                            'Make a cylinder to symbolize that this is a pinned joint 
                            Dim countAdded As Integer = MakeCylinder(Vertices, VertexIndex)
                            Count += countAdded

                            'Orient the cylinder along the element
                            ElementMatrices.OrientationTransformMatrixLine2(Model.element(aface.ElemID), rotationMatrix, Model.Is3D)
                            xnaTransformationMatrix.M11 = CSng(rotationMatrix(1, 1))
                            xnaTransformationMatrix.M12 = CSng(rotationMatrix(1, 2))
                            xnaTransformationMatrix.M13 = CSng(rotationMatrix(1, 3))
                            xnaTransformationMatrix.M21 = CSng(rotationMatrix(2, 1))
                            xnaTransformationMatrix.M22 = CSng(rotationMatrix(2, 2))
                            xnaTransformationMatrix.M23 = CSng(rotationMatrix(2, 3))
                            xnaTransformationMatrix.M31 = CSng(rotationMatrix(3, 1))
                            xnaTransformationMatrix.M32 = CSng(rotationMatrix(3, 2))
                            xnaTransformationMatrix.M33 = CSng(rotationMatrix(3, 3))
                            xnaTransformationMatrix.M44 = 1


                            'Translate the cylinder so that it starts at the face node
                            Dim tmp As Single
                            For j = VertexIndex - countAdded To VertexIndex - 1

                                'Center it on the origin
                                Vertices(j).position.X -= 5

                                'Distribute evenly over a half (so that things line up)
                                Select Case dof
                                    Case 1
                                        ' Halves the axial cylinder so it spans -2.5 to 2.5 in
                                        ' local X; at node 2 it is mirrored, normal included.
                                        Vertices(j).position.X = Vertices(j).position.X / 2
                                        If Node1Or2 = 2 Then
                                            Vertices(j).position.X = -Vertices(j).position.X
                                            Vertices(j).normal.X = -Vertices(j).normal.X
                                        End If
                                    Case 2
                                        'switch the x and y components
                                        tmp = Vertices(j).position.X
                                        Vertices(j).position.X = Vertices(j).position.Y
                                        Vertices(j).position.Y = tmp

                                        tmp = Vertices(j).normal.X
                                        Vertices(j).normal.X = Vertices(j).normal.Y
                                        Vertices(j).normal.Y = tmp
                                    Case 3
                                        'switch the x and z components
                                        tmp = Vertices(j).position.X
                                        Vertices(j).position.X = Vertices(j).position.Z
                                        Vertices(j).position.Z = tmp

                                        tmp = Vertices(j).normal.X
                                        Vertices(j).normal.X = Vertices(j).normal.Z
                                        Vertices(j).normal.Z = tmp
                                End Select

                                'translate them over to the end
                                'If they're at node 1, just translate them to where they would end up if they were simple unscaled displacement components
                                'If they're at node 2, a translation is required to make it appear that these components end at the node
                                If dof = 1 Then
                                    If Node1Or2 = 1 Then
                                        Vertices(j).position.X += 4
                                    Else
                                        Vertices(j).position.X -= 4
                                    End If
                                Else
                                    If Node1Or2 = 1 Then
                                        Vertices(j).position.X += 2
                                    Else
                                        Vertices(j).position.X -= 2
                                    End If
                                End If

                                'orientational translation
                                Vertices(j).position = Microsoft.Xna.Framework.Vector3.Transform(Vertices(j).position, xnaTransformationMatrix)
                                Vertices(j).normal = Microsoft.Xna.Framework.Vector3.TransformNormal(Vertices(j).normal, xnaTransformationMatrix)
                            Next


                            'Scale so that they are bigger than elements but not unreasonably big
                            For k = VertexIndex - countAdded To VertexIndex - 1
                                ' Scales by 4 / ZoomFactor, so the symbol gets smaller in model
                                ' units as the zoom grows; with ZoomFactor 2 a point 6.5 from the
                                ' origin ends up 13 away.
                                Vertices(k).position = Microsoft.Xna.Framework.Vector3.Multiply(Vertices(k).position, CSng(4 / Display.ZoomFactor))
                            Next

                            'Translate to the applied location
                            'Translate them to the end node of the one-dimensional element 
                            For k = VertexIndex - countAdded To VertexIndex - 1
                                ' Moves the symbol from the origin to the chosen end node's
                                ' coordinates after scaling, so this offset is not scaled.
                                Vertices(k).position.X += CSng(Model.element(aface.ElemID).GetX(Node1Or2))
                                Vertices(k).position.Y += CSng(Model.element(aface.ElemID).GetY(Node1Or2))
                                Vertices(k).position.Z += CSng(Model.element(aface.ElemID).GetZ(Node1Or2))

                                ' Every vertex of the symbol gets the same fixed packed colour.
                                Vertices(k).color.PackedValue = &HFF55AAAAUI
                            Next


                        End If
                    Next
                End If
            End If
        Next

        'Create the vertex buffer
        If Count > 0 Then

            'Copy the list into the vertex buffer
            Dim vb As New Microsoft.Xna.Framework.Graphics.VertexBuffer(xnaDevice, _
                GetType(Direct3D.VertexPositionNormalColor), Count, Microsoft.Xna.Framework.Graphics.BufferUsage.None)

            ' SetData uploads the whole array, whose length equals Count because both passes use
            ' the same filters.
            vb.SetData(Vertices)

            Return vb
        Else : Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Appends a closed cylinder of radius 0.8 along X from X = 0 to X = 10: 16 side triangles and
    ''' two end caps of 8 triangles each, 32 in all. Each MakeLittleTriangle call adds three
    ''' vertices at VertexIndex. Returns 96, the count CreateReleasedDOFs uses both to size its
    ''' array and to find the block just written.
    ''' </summary>
    Private Function MakeCylinder(ByRef Vertices() As Direct3D.VertexPositionNormalColor, ByRef VertexIndex As Integer) As Integer

        ' Indices 1 to 8 are a ring at X = 0, 9 to 16 the matching ring at X = 10, and 17 and 18
        ' the cap centres; index 0 is not used.
        Dim Cone(18) As Direct3D.VertexPositionNormalColor

        Cone(1).position.X = 0
        Cone(2).position.X = 0
        Cone(3).position.X = 0
        Cone(4).position.X = 0
        Cone(5).position.X = 0
        Cone(6).position.X = 0
        Cone(7).position.X = 0
        Cone(8).position.X = 0

        Cone(9).position.X = 10
        Cone(10).position.X = 10
        Cone(11).position.X = 10
        Cone(12).position.X = 10
        Cone(13).position.X = 10
        Cone(14).position.X = 10
        Cone(15).position.X = 10
        Cone(16).position.X = 10

        Cone(1).position.Y = 0.8
        ' 0.56568545 is 0.8 times the cosine of 45°, which places the eight ring points every 45°
        ' on a circle of radius 0.8.
        Cone(2).position.Y = 0.56568545
        Cone(3).position.Y = 0
        Cone(4).position.Y = -0.56568545
        Cone(5).position.Y = -0.8
        Cone(6).position.Y = -0.56568545
        Cone(7).position.Y = 0
        Cone(8).position.Y = 0.56568545

        Cone(9).position.Y = 0.8
        Cone(10).position.Y = 0.56568545
        Cone(11).position.Y = 0
        Cone(12).position.Y = -0.56568545
        Cone(13).position.Y = -0.8
        Cone(14).position.Y = -0.56568545
        Cone(15).position.Y = 0
        Cone(16).position.Y = 0.56568545

        Cone(1).position.Z = 0
        Cone(2).position.Z = 0.56568545
        Cone(3).position.Z = 0.8
        Cone(4).position.Z = 0.56568545
        Cone(5).position.Z = 0
        Cone(6).position.Z = -0.56568545
        Cone(7).position.Z = -0.8
        Cone(8).position.Z = -0.56568545

        Cone(9).position.Z = 0
        Cone(10).position.Z = 0.56568545
        Cone(11).position.Z = 0.8
        Cone(12).position.Z = 0.56568545
        Cone(13).position.Z = 0
        Cone(14).position.Z = -0.56568545
        Cone(15).position.Z = -0.8
        Cone(16).position.Z = -0.56568545

        'Centers of the ends.
        Cone(17).position.X = 0
        Cone(17).position.Y = 0
        Cone(17).position.Z = 0

        Cone(18).position.X = 10
        Cone(18).position.Y = 0
        Cone(18).position.Z = 0

        'Face normals (of small triangles)
        Dim fn As Microsoft.Xna.Framework.Vector3
        ' Each ring vertex gets the normalized vector (0, -Y, -Z), pointing from its point to the
        ' axis; the cap centres keep zero normals, but every triangle that uses them has its
        ' normals overwritten below.
        For i As Integer = 1 To 16
            fn.X = 0
            fn.Y = -Cone(i).position.Y
            fn.Z = -Cone(i).position.Z
            fn = Microsoft.Xna.Framework.Vector3.Normalize(fn)
            Cone(i).normal = fn
        Next


        'Create the side of the cylinder
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(1), Cone(9), Cone(2))
        ' Each quad between the two rings, such as points 1, 2, 9 and 10, is split into two
        ' triangles.
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(2), Cone(9), Cone(10))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(2), Cone(10), Cone(3))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(3), Cone(10), Cone(11))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(3), Cone(11), Cone(4))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(4), Cone(11), Cone(12))

        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(4), Cone(12), Cone(5))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(5), Cone(12), Cone(13))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(5), Cone(13), Cone(6))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(6), Cone(13), Cone(14))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(6), Cone(14), Cone(7))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(7), Cone(14), Cone(15))

        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(7), Cone(15), Cone(8))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(8), Cone(15), Cone(16))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(8), Cone(16), Cone(1))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(1), Cone(16), Cone(9))


        'Make the triangles on the ends
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(1), Cone(2), Cone(17))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(2), Cone(3), Cone(17))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(3), Cone(4), Cone(17))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(4), Cone(5), Cone(17))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(5), Cone(6), Cone(17))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(6), Cone(7), Cone(17))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(7), Cone(8), Cone(17))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(8), Cone(1), Cone(17))

        'Normals
        For i As Integer = VertexIndex - 24 To VertexIndex - 1
            ' These 24 vertices are the eight X = 0 cap triangles just appended, so the ring
            ' normals they carried are replaced by +X.
            Vertices(i).normal.X = 1
            Vertices(i).normal.Y = 0
            Vertices(i).normal.Z = 0
        Next

        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(9), Cone(16), Cone(18))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(16), Cone(15), Cone(18))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(15), Cone(14), Cone(18))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(14), Cone(13), Cone(18))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(13), Cone(12), Cone(18))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(12), Cone(11), Cone(18))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(11), Cone(10), Cone(18))
        Direct3D.MakeLittleTriangle(Vertices, VertexIndex, Cone(10), Cone(9), Cone(18))

        'Normals
        For i As Integer = VertexIndex - 24 To VertexIndex - 1
            ' Likewise the 24 vertices of the X = 10 cap get -X.
            Vertices(i).normal.X = -1
            Vertices(i).normal.Y = 0
            Vertices(i).normal.Z = 0
        Next

        ' 32 triangles times three vertices.
        Return 96

    End Function

    ReadOnly Property CanWriteLimlLoads() As Boolean Implements ISelectionProperty.CanWriteLimlLoads
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Valid only in Static3D analyses; ManagerTreeNode passes the result to the shared error
    ''' check.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        Return analysisType = ModelDataBase.AnalysisTypeType.Static3D
    End Function

#End Region

#Region " Apply Released DOF "
    ''' <summary>
    ''' Sets the element release flags for each selected face: face 2 releases at node 1, face 3 at
    ''' node 2, and other face IDs are skipped. Flags are only ever set to True here, so a rotation
    ''' that is not released leaves the element's flag as it was.
    ''' </summary>
    Sub ApplyReleasedDof(ByVal model As ModelData)
        If Me.NamedSelection Is Nothing Then Exit Sub
        For Each aface As AFace In Me.NamedSelection.Faces
            If aface.FaceID = 2 Then
                If rotU Then model.element(aface.ElemID).ReleaseRotUNode1 = True
                If rotV Then model.element(aface.ElemID).ReleaseRotVNode1 = True
                If rotW Then model.element(aface.ElemID).ReleaseRotWNode1 = True
            ElseIf aface.FaceID = 3 Then
                If rotU Then model.element(aface.ElemID).ReleaseRotUNode2 = True
                If rotV Then model.element(aface.ElemID).ReleaseRotVNode2 = True
                If rotW Then model.element(aface.ElemID).ReleaseRotWNode2 = True
            End If
        Next
    End Sub
#End Region

#Region " Store Expanded State "
    ''' <summary>
    ''' DeepCopy carries the stored value over, and ManagerTreeNode restores it on the next rebuild.
    ''' </summary>
    Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements ISelectionProperty.StoreExpandedState
        Me.ManagerNodeExpanded = isExpanded
    End Sub
#End Region
End Class
