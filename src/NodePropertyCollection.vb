' Stores per-node properties such as loads, constraints, masses and transforms, each keyed by a
' node number and a PointLoadType, in a growable 1-based array. They are reached through a default
' indexed property, a cursor-style iterator and lookup helpers. The same store feeds LIML XML
' reading and writing, the solver's constraints and loads, the manager tree and edit grid, and XNA
' vertex buffers for the 3D view. Two dirty flags record whether the tree and the graphics need
' refreshing; mutators such as the indexer, Delete and Clear raise them, and ManagerTreeNodes and
' Render clear them. Lookups and iteration share instance fields, so only one GetFirst/GetNext
' loop should run at a time.
Imports System.Xml
Imports System.Xml.XPath
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework
Imports Lisa8.Direct3D

Friend Class NodePropertyCollection
    ''' <summary>
    ''' Decides which property types are kept out of the manager tree, the edit rows and file
    ''' output. The first group is always hidden, the second group (forces, moments, displacements
    ''' and similar) is hidden unless allowForReactions is True, and every other type is shown.
    ''' Example: IsHidden(ForceX) is True, IsHidden(ForceX, True) is False and IsHidden(RotX) is
    ''' False.
    ''' </summary>
    Public Shared Function IsHidden(ByVal PropType As PointLoadType, Optional ByVal allowForReactions As Boolean = False) As Boolean
        Select Case PropType
            Case PointLoadType.StartPressure, PointLoadType.EffectiveViscosity, PointLoadType.MagneticFieldStrength, PointLoadType.Velocity, _
                PointLoadType.AngVelX, PointLoadType.AngVelY, PointLoadType.AngVelZ, PointLoadType.AccX, PointLoadType.AccY, PointLoadType.AccZ, _
                PointLoadType.NonNewtonianLoad, PointLoadType.MaxTypes, PointLoadType.StreamFunction
                Return True
            Case PointLoadType.Voltage, PointLoadType.PointCharge, PointLoadType.MagneticPotential, PointLoadType.FlowRate, _
                PointLoadType.Current, PointLoadType.HeatFlux, PointLoadType.ForceX, PointLoadType.ForceY, _
                PointLoadType.ForceZ, PointLoadType.MomX, PointLoadType.MomY, PointLoadType.MomZ, PointLoadType.DisplX, PointLoadType.DisplY, PointLoadType.DisplZ
                Return Not allowForReactions
            Case Else
                Return False
        End Select
    End Function



    ''' <summary>
    ''' Two dirty flags. Manager means the tree view counts may be stale, and Graphics means the 3D
    ''' symbols need rebuilding. Manager is cleared only by ManagerTreeNodes, and Graphics only by
    ''' Render.
    ''' </summary>
    Private Structure ViewNotificationType
        Dim Manager As Boolean
        Dim Graphics As Boolean
    End Structure
    Private ViewChanges As ViewNotificationType

    ''' <summary>
    ''' One stored entry: a node number, a property type and its value. Within a collection the
    ''' indexer keeps each Node/Type pair unique.
    ''' </summary>
    Structure APointLoad
        Dim Node As Integer
        Dim Type As PointLoadType
        Dim Value As Double

        Function TypeName() As String
            Return TypeToTypeName(Type)
        End Function
        ''' <summary>
        ''' Maps a type to the lowercase element name used by ReadLimlFile and WriteLimlFile, and to
        ''' the label in the manager tree. A type without a case returns an empty string, so it has
        ''' no element name of its own.
        ''' </summary>
        Shared Function TypeToTypeName(ByVal Type As PointLoadType) As String
            Select Case Type
                Case PointLoadType.ForceX : Return "forcex"
                Case PointLoadType.ForceY : Return "forcey"
                Case PointLoadType.ForceZ : Return "forcez"
                Case PointLoadType.MomX : Return "momx"
                Case PointLoadType.MomY : Return "momy"
                Case PointLoadType.MomZ : Return "momz"
                Case PointLoadType.DisplX : Return "displx"
                Case PointLoadType.DisplY : Return "disply"
                Case PointLoadType.DisplZ : Return "displz"
                Case PointLoadType.VelX : Return "velx"
                Case PointLoadType.VelY : Return "vely"
                Case PointLoadType.VelZ : Return "velz"
                Case PointLoadType.AccX : Return "accx"
                Case PointLoadType.AccY : Return "accy"
                Case PointLoadType.AccZ : Return "accz"
                ' Pressure and Temperature use the "node" prefixed names here; the version 7 file
                ' code also handles plain "pressure", "temperature" and "temperaturets" elements.
                Case PointLoadType.Pressure : Return "nodepressure"
                Case PointLoadType.StartVelX : Return "startvelx"
                Case PointLoadType.StartVelY : Return "startvely"
                Case PointLoadType.StartPressure : Return "startpressure"
                Case PointLoadType.EffectiveViscosity : Return "effectiveviscosity"
                Case PointLoadType.Velocity : Return "velocity"
                Case PointLoadType.FlowRate : Return "flowrate"
                Case PointLoadType.Voltage : Return "electricpotential"
                Case PointLoadType.Current : Return "current"
                Case PointLoadType.PointCharge : Return "charge"
                Case PointLoadType.StreamFunction : Return "streamfunction"
                Case PointLoadType.VelocityPotential : Return "velocitypotential"
                Case PointLoadType.Temperature : Return "nodetemperature"
                Case PointLoadType.HeatFlux : Return "heatflux"
                Case PointLoadType.RotX : Return "rotx"
                Case PointLoadType.RotY : Return "roty"
                Case PointLoadType.RotZ : Return "rotz"
                Case PointLoadType.AngVelX : Return "angvelx"
                Case PointLoadType.AngVelY : Return "angvely"
                Case PointLoadType.AngVelZ : Return "angvelz"
                Case PointLoadType.MagneticFieldStrength : Return "b"
                Case PointLoadType.MagneticPotential : Return "magneticpotential"
                Case PointLoadType.TransformRX : Return "transformrx"
                Case PointLoadType.TransformRY : Return "transformry"
                Case PointLoadType.TransformRZ : Return "transformrz"
                Case PointLoadType.PointMass : Return "mass"
                Case PointLoadType.RotationalInertiaX : Return "rotationalinertiax"
                Case PointLoadType.RotationalInertiaY : Return "rotationalinertiay"
                Case PointLoadType.RotationalInertiaZ : Return "rotationalinertiaz"

                Case Else : Return ""
            End Select
        End Function

        ''' <summary>
        ''' Used by GetEditingRows to build one grid row per stored entry, with the owning
        ''' collection passed alongside the entry's fields.
        ''' </summary>
        Function GetEditingRow(ByVal container As NodePropertyCollection) As NodeLoadEditingRow
            Dim result = New NodeLoadEditingRow(container, Node, Type, Value)

            Return result
        End Function
    End Structure

    ''' <summary>
    ''' Entries live in slots 1..NumberOfLoads and slot 0 is never used. Slots past NumberOfLoads
    ''' keep stale data after Clear or Delete until they are overwritten.
    ''' </summary>
    Private AllLoads() As APointLoad
    Private NumberOfLoads As Integer
    ''' <summary>
    ''' FoundIndex is the slot found by the last FindIndex call, or -1 when the pair is absent.
    ''' IteratorCount1 is the cursor shared by GetFirst and GetNext, so a nested loop over the same
    ''' collection would move the outer loop's position.
    ''' </summary>
    Private FoundIndex, IteratorCount1 As Integer

    ''' <summary>
    ''' Indexed by PointLoadType value. The constructor sets entries 1..MaxTypes-1 to True, and
    ''' index 0 stays False.
    ''' </summary>
    Private Visibilities(PointLoadType.MaxTypes - 1) As Boolean
    ''' <summary>
    ''' Set by Activate. Render draws the temperature symbols only while this equals Temperature.
    ''' </summary>
    Private ActiveProperty As PointLoadType

    Public Sub New()
        Dim a As Integer

        NumberOfLoads = 0
        ' An upper bound of 10 gives ten usable slots (1..10) before the indexer first grows the
        ' array.
        ReDim AllLoads(10)

        ' Both flags start set, so a new collection is drawn and listed on first use.
        ViewChanges.Manager = True
        ViewChanges.Graphics = True

        For a = 1 To PointLoadType.MaxTypes - 1
            Visibilities(a) = True
        Next a
    End Sub

    ''' <summary>
    ''' Only the count is reset. The array keeps its capacity and its old contents, which later
    ''' appends overwrite.
    ''' </summary>
    Sub Clear()
        ViewChanges.Manager = True
        ViewChanges.Graphics = True

        NumberOfLoads = 0
    End Sub

    ''' <summary>
    ''' Linear search over slots 1..NumberOfLoads that writes its answer to FoundIndex instead of
    ''' returning it, so callers must read FoundIndex right after the call. The first match is the
    ''' only one, because the indexer never stores a duplicate pair.
    ''' </summary>
    Private Sub FindIndex(ByVal NID As Integer, ByVal Type As PointLoadType)
        Dim a As Integer

        FoundIndex = -1
        For a = 1 To NumberOfLoads
            If AllLoads(a).Node = NID And AllLoads(a).Type = Type Then
                FoundIndex = a
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resets the shared cursor and returns slot 1. Callers loop until they receive an entry whose
    ''' Type is Invalid; an empty collection returns that marker at once.
    ''' </summary>
    Function GetFirst() As APointLoad
        IteratorCount1 = 0
        Return GetNext()
    End Function
    ''' <summary>
    ''' Advances the cursor first and then returns that slot, or a fresh entry with Type Invalid
    ''' once the cursor is past NumberOfLoads. Entries are structures returned by value, so changing
    ''' the returned copy does not change the stored entry.
    ''' </summary>
    Function GetNext() As APointLoad
        IteratorCount1 = IteratorCount1 + 1

        If IteratorCount1 <= NumberOfLoads Then
            Return AllLoads(IteratorCount1)
        Else
            Dim a As New APointLoad
            a.Type = PointLoadType.Invalid
            Return a
        End If
    End Function

    ''' <summary>
    ''' Reading an absent pair returns 0 without adding it, so a stored zero and a missing entry
    ''' look the same here; Exists tells them apart.
    ''' </summary>
    Default Property Value(ByVal nodeID As Integer, ByVal type As PointLoadType) As Double
        Get
            FindIndex(nodeID, type)
            If FoundIndex >= 0 Then
                Return AllLoads(FoundIndex).Value
            End If

            Return 0
        End Get
        Set(ByVal value As Double)
            ' Any write marks the graphics dirty, even when the value is unchanged.
            ViewChanges.Graphics = True

            FindIndex(nodeID, type)

            If FoundIndex < 0 Then
                ' Only a new pair changes the per-type counts shown in the tree, so the Manager
                ' flag is raised only here.
                ViewChanges.Manager = True

                NumberOfLoads = NumberOfLoads + 1
                ' Growth doubles from the new count. With slots 1..10 full, the 11th write gives
                ' NumberOfLoads 11 > UBound 10, so the array is resized to bound 22 and keeps
                ' slots 1..10.
                If NumberOfLoads > UBound(AllLoads) Then
                    ReDim Preserve AllLoads(NumberOfLoads * 2)
                End If
                ' New entries go at the end, so storage order is insertion order until Delete or
                ' DeleteNode moves the last entry into a hole.
                FoundIndex = NumberOfLoads
                AllLoads(FoundIndex).Node = nodeID
                AllLoads(FoundIndex).Type = type
            End If

            AllLoads(FoundIndex).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same search as the indexer's getter, but distinguishes a stored zero from no entry.
    ''' </summary>
    Function Exists(ByVal NID As Integer, ByVal Type As PointLoadType) As Boolean
        FindIndex(NID, Type)

        If FoundIndex >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Sub Delete(ByVal NID As Integer, ByVal Type As PointLoadType)
        FindIndex(NID, Type)

        If FoundIndex >= 0 Then
            ViewChanges.Manager = True
            ViewChanges.Graphics = True

            ' Fills the hole with the last entry and shrinks the count, so removal takes constant
            ' time but changes the order of entries. Example: deleting slot 2 of 5 moves slot 5
            ' into slot 2 and leaves 4 entries.
            AllLoads(FoundIndex) = AllLoads(NumberOfLoads)
            NumberOfLoads = NumberOfLoads - 1

            ' If the deleted entry is the one GetNext just returned, the cursor steps back. The
            ' next GetNext then visits the moved-in entry instead of skipping it, so the current
            ' entry can be deleted inside a GetFirst/GetNext loop.
            If FoundIndex = IteratorCount1 Then
                IteratorCount1 = IteratorCount1 - 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves every entry on OrigNID to NewNID. Entries already on NewNID are left as they are, and
    ''' the dirty flags are not touched.
    ''' </summary>
    Sub ReNumber(ByVal OrigNID As Integer, ByVal NewNID As Integer)
        Dim a As Integer

        For a = 1 To NumberOfLoads
            If AllLoads(a).Node = OrigNID Then
                AllLoads(a).Node = NewNID
            End If
        Next
    End Sub

    Sub DeleteNode(ByVal NID As Integer)
        Dim a As Integer
        ' Walks downward so that the entry swapped in from the end has already been examined,
        ' because it sits at an index at or above a. Example: removing slots 3 and 5 of 5 first
        ' copies slot 5 onto itself, then moves slot 4 into slot 3.
        For a = NumberOfLoads To 1 Step -1
            If AllLoads(a).Node = NID Then
                ViewChanges.Manager = True
                ViewChanges.Graphics = True

                AllLoads(a) = AllLoads(NumberOfLoads)
                NumberOfLoads = NumberOfLoads - 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns a copy of this object, with values.
    ''' </summary>
    Function DeepCopy() As NodePropertyCollection
        ' The constructor's initial state is replaced field by field below. Array.Clone gives a
        ' new array, and because APointLoad holds only value fields, the copied entries do not
        ' share state with the source. ActiveProperty is not copied and stays at its default
        ' value.
        Dim result As New NodePropertyCollection()

        result.AllLoads = AllLoads.Clone()
        ' The count and the cursor are copied too, so the copy's iteration position matches the
        ' source's.
        result.NumberOfLoads = NumberOfLoads
        result.FoundIndex = FoundIndex
        result.IteratorCount1 = IteratorCount1
        result.Visibilities = Visibilities.Clone()
        result.ViewChanges = ViewChanges

        Return result
    End Function


    ''' <summary>
    ''' Adds each incoming entry with its node number shifted by nodeOffset. It writes through the
    ''' indexer, so a pair already present here is overwritten, not duplicated. Example: an offset
    ''' of 100 turns an incoming (5, RotX) into (105, RotX). A Nothing argument leaves this
    ''' collection unchanged.
    ''' </summary>
    Sub MergeFrom(ByVal incomingNodeProperties As NodePropertyCollection, ByVal nodeOffset As Integer)
        If incomingNodeProperties Is Nothing Then
            Return
        End If

        ' Both flags are raised even when the incoming collection is empty.
        ViewChanges.Graphics = True
        ViewChanges.Manager = True

        ' Count is read once, when the loop starts. The other instance's private AllLoads can be
        ' read directly because access is checked per class.
        For a = 1 To incomingNodeProperties.Count
            Dim aPointLoad = incomingNodeProperties.AllLoads(a)

            Me(aPointLoad.Node + nodeOffset, aPointLoad.Type) = aPointLoad.Value
        Next
    End Sub


    ''' <summary>
    ''' Reads node properties from the children of the navigator's current element. For each type
    ''' from 1 to MaxTypes-1 it goes to the first child named by TypeToTypeName, reads the nid and
    ''' value attributes from each same-named sibling, and returns to the parent. Version 7 files
    ''' get extra conversions and the legacy temperature and pressure elements. Values are stored
    ''' through the indexer, so a repeated node/type pair keeps the last value read.
    ''' </summary>
    Sub ReadLimlFile(ByVal xpiter As XPathNodeIterator, ByVal thermalTransient As Boolean, ByVal convertTemperatures As Boolean, ByVal swapVelXY As Boolean, ByVal fileFormatVersion As Integer)
        Dim i, nid As Integer
        Dim value As Double

        For i = 1 To PointLoadType.MaxTypes - 1 'All but last are fixed names

            ' MoveToChild returns False and leaves the navigator in place when no such child
            ' exists, so a type absent from the file is simply skipped.
            If xpiter.Current.MoveToChild(APointLoad.TypeToTypeName(CType(i, PointLoadType)), "") Then
                Do
                    nid = valint(xpiter.Current.GetAttribute("nid", ""))
                    value = valdbl(xpiter.Current.GetAttribute("value", ""))

                    ' Version 7 handling: EffectiveViscosity is reported and not stored, Velocity
                    ' is moved to VelZ, and with swapVelXY the X and Y velocity and start velocity
                    ' values change places. Every other type is stored as read.
                    If fileFormatVersion = 7 Then
                        If i = PointLoadType.EffectiveViscosity Then
                            FileReadError("Effective viscosity (node " & nid & ") is no longer supported and will be removed from the loaded model.")
                        ElseIf i = PointLoadType.Velocity Then
                            FileReadError("Velocity node property (node " & nid & ") is no longer supported and will converted to the equivalent VelZ in the loaded model.")
                            Me(nid, PointLoadType.VelZ) = value   'even though Velocity is a magnitude, we assume here that it is in the Z direction
                        ElseIf swapVelXY And i = PointLoadType.VelX Then
                            Me(nid, PointLoadType.VelY) = value
                        ElseIf swapVelXY And i = PointLoadType.VelY Then
                            Me(nid, PointLoadType.VelX) = value
                        ElseIf swapVelXY And i = PointLoadType.StartVelX Then
                            Me(nid, PointLoadType.StartVelY) = value
                        ElseIf swapVelXY And i = PointLoadType.StartVelY Then
                            Me(nid, PointLoadType.StartVelX) = value
                        Else
                            Me(nid, CType(i, PointLoadType)) = value
                        End If
                    Else
                        Me(nid, CType(i, PointLoadType)) = value
                    End If

                Loop While xpiter.Current.MoveToNext(APointLoad.TypeToTypeName(CType(i, PointLoadType)), "")

                ' Without returning to the parent, the next type's MoveToChild would search below
                ' the last matched element instead of the properties element.
                xpiter.Current.MoveToParent()
            End If
        Next i

        ' The legacy version 7 elements are read after the per-type loop, so they can add to the
        ' values loaded above or be checked against them.
        If fileFormatVersion = 7 Then
            'temperature
            If Not thermalTransient Then
                ' Plain temperature elements are not read in thermal transient analyses.
                If xpiter.Current.MoveToChild("temperature", "") Then
                    Do
                        nid = valint(xpiter.Current.GetAttribute("nid", ""))
                        value = valdbl(xpiter.Current.GetAttribute("value", ""))

                        If convertTemperatures Then
                            ' Example: 20 becomes 293.15. WriteLimlFile subtracts the same offset
                            ' when it writes plain temperature elements.
                            value = value + 273.15
                        End If

                        Me(nid, PointLoadType.Temperature) = value

                    Loop While xpiter.Current.MoveToNext("temperature", "")

                    xpiter.Current.MoveToParent()
                End If
            End If

            If xpiter.Current.MoveToChild("temperaturets", "") Then
                Do
                    nid = valint(xpiter.Current.GetAttribute("nid", ""))
                    value = valdbl(xpiter.Current.GetAttribute("value", ""))

                    ' If the node already has a temperature, from a nodetemperature or a plain
                    ' temperature element, the thermal-strain value is reported and discarded, so
                    ' the earlier value is kept.
                    If Exists(nid, PointLoadType.Temperature) Then
                        FileReadError("More than one temperature is defined on node " & nid & ". Only one value will be retained. ")
                    Else
                        Me(nid, PointLoadType.Temperature) = value
                    End If
                Loop While xpiter.Current.MoveToNext("temperaturets", "")

                xpiter.Current.MoveToParent()
            End If

            'pressure
            If xpiter.Current.MoveToChild("pressure", "") Then
                Do
                    nid = valint(xpiter.Current.GetAttribute("nid", ""))
                    value = valdbl(xpiter.Current.GetAttribute("value", ""))

                    ' Written through the indexer, so this value replaces any nodepressure value
                    ' read earlier for the same node.
                    Me(nid, PointLoadType.Pressure) = value
                Loop While xpiter.Current.MoveToNext("pressure", "")

                xpiter.Current.MoveToParent()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes one element per visible entry, in storage order, named by TypeToTypeName and carrying
    ''' nid and value attributes. For version 7 it renames Temperature and Pressure to the legacy
    ''' elements and, when swapVelXY is set, swaps the X and Y velocity names; this is the
    ''' counterpart of ReadLimlFile's version 7 handling.
    ''' </summary>
    Sub WriteLimlFile(ByRef Writer As XmlWriter, ByVal allowForReactions As Boolean,
                      ByVal fileFormatVersion As LimlFormatVersion, ByVal mightHaveThermalStrain As Boolean, ByVal convertTemperatures As Boolean, Optional ByVal swapVelXY As Boolean = False)
        Dim CurProp As APointLoad
        Dim name As String
        Dim value As Double

        ' Uses the shared cursor, so this must not run inside another GetFirst/GetNext loop on the
        ' same collection.
        CurProp = GetFirst()
        Do While CurProp.Type <> PointLoadType.Invalid
            ' Hidden reaction-type entries are skipped unless allowForReactions is set.
            If Not IsHidden(CurProp.Type, allowForReactions) Then
                name = CurProp.TypeName()
                value = CurProp.Value

                If fileFormatVersion = LimlFormatVersion.v7 Then
                    ' With mightHaveThermalStrain set, the value is written unchanged under
                    ' temperaturets. Otherwise the plain temperature element is written, shifted
                    ' by -273.15 when convertTemperatures is set, so 293.15 is written as 20.
                    If (CurProp.Type = PointLoadType.Temperature) Then
                        If mightHaveThermalStrain Then
                            name = "temperaturets"
                        Else
                            name = "temperature"

                            If convertTemperatures Then
                                value = CurProp.Value - 273.15
                            End If
                        End If
                    End If

                    If (CurProp.Type = PointLoadType.Pressure) Then
                        name = "pressure"
                    End If

                    ' Only the element name changes and the value stays with the entry. Example: a
                    ' VelX of 2 is written as a vely element with value 2.
                    If swapVelXY Then
                        If (CurProp.Type = PointLoadType.VelX) Then
                            name = APointLoad.TypeToTypeName(PointLoadType.VelY)
                        ElseIf (CurProp.Type = PointLoadType.VelY) Then
                            name = APointLoad.TypeToTypeName(PointLoadType.VelX)
                        ElseIf (CurProp.Type = PointLoadType.StartVelX) Then
                            name = APointLoad.TypeToTypeName(PointLoadType.StartVelY)
                        ElseIf (CurProp.Type = PointLoadType.StartVelY) Then
                            name = APointLoad.TypeToTypeName(PointLoadType.StartVelX)
                        End If
                    End If
                End If

                ' Elements are written at the writer's current position, inside whatever element
                ' the writer has open.
                Writer.WriteStartElement(name)
                Writer.WriteAttributeString("nid", "", CurProp.Node)
                Writer.WriteAttributeString("value", "", value)
                Writer.WriteEndElement()
            End If

            CurProp = GetNext()
        Loop

    End Sub

    Function Count() As Integer
        Return NumberOfLoads
    End Function

#Region "View"


    ''' <summary>
    ''' Returns the Graphics flag, which mutators raise and Render clears at its end.
    ''' </summary>
    Function DoesItNeedToRenderGraphics() As Boolean
        Return ViewChanges.Graphics
    End Function

    ''' <summary>
    ''' Each frame it rebuilds the line and triangle buffers from the stored entries, draws them and
    ''' disposes of them in the same call. When ActiveProperty is Temperature, it also draws
    ''' textured triangles from VertexBufferTemperatures at each visible node that holds a
    ''' temperature.
    ''' </summary>
    Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect)
        'Builds the vertex buffers and renders them, if loads are shown
        If Display.ShowLoads Then
            ' Lighting is off for the unshaded line symbols and is turned back on before the
            ' shaded triangle symbols.
            effect.LightingEnabled = False
            Dim lines As VertexBuffer = VertexBufferLines(Display, model, xnaDevice)
            RenderAVertexBuffer(xnaDevice, effect, lines, PrimitiveType.LineList, False)
            ' Either builder returns Nothing when there is nothing to draw or ZoomFactor is 0,
            ' hence the checks before Dispose.
            If lines IsNot Nothing Then lines.Dispose()
            effect.LightingEnabled = True
            Dim triangles As VertexBuffer = VertexBufferTriangles(Display, model, xnaDevice)
            RenderAVertexBuffer(xnaDevice, effect, triangles, PrimitiveType.TriangleList, False)
            If triangles IsNot Nothing Then triangles.Dispose()

            'Temperatures
            If ActiveProperty = PointLoadType.Temperature Then
                Dim CurProp As APointLoad
                Dim NodeList As New List(Of Vector3)
                Dim ValueList As New List(Of Double)()

                CurProp = GetFirst()
                Do While CurProp.Type <> PointLoadType.Invalid
                    ' Positions and values are appended together, so index i in both lists refers
                    ' to the same node.
                    If CurProp.Type = PointLoadType.Temperature And model.NodeVisible(CurProp.Node) Then
                        NodeList.Add(New Vector3(model.XGlobal(CurProp.Node, False), model.YGlobal(CurProp.Node, False), model.ZGlobal(CurProp.Node, False)))
                        ValueList.Add(CurProp.Value)
                    End If

                    CurProp = GetNext()
                Loop

                Dim tempVB = VertexBufferTemperatures(Display, xnaDevice, NodeList, ValueList)
                If Not (tempVB Is Nothing) Then
                    ' Switches the effect to the font texture for this draw only, and restores
                    ' vertex colouring afterwards so later draws are unaffected.
                    effect.TextureEnabled = True
                    effect.VertexColorEnabled = False
                    Dim tempDeclaration As New VertexDeclaration(xnaDevice, VertexPositionNormalTexture.VertexElements)
                    xnaDevice.VertexDeclaration = tempDeclaration
                    xnaDevice.Vertices(0).SetSource(tempVB, 0, tempDeclaration.GetVertexStrideSize(0))
                    effect.Texture = Tex_Font
                    ' The vertex count is the buffer's size in bytes divided by the stride of
                    ' VertexPositionNormalTexture.
                    DrawVertices(effect, PrimitiveType.TriangleList, 0, tempVB.SizeInBytes \ tempDeclaration.GetVertexStrideSize(0))
                    effect.TextureEnabled = False
                    effect.VertexColorEnabled = True
                    tempDeclaration.Dispose()
                    tempVB.Dispose()
                End If
            End If

        End If

        ' Cleared even when ShowLoads is off, so hidden loads do not keep requesting a redraw.
        ViewChanges.Graphics = False
    End Sub

    'Rotation constraints, velocity constraints and rotational inertias
    Private Function VertexBufferTriangles(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal xnaDevice As GraphicsDevice) As VertexBuffer
        ' Builds the shaded symbols in four groups: disks for rotation constraints, arrowheads for
        ' X, Y and Z velocities, and rings for rotational inertias. Each group first counts its
        ' visible entries to grow Vertices with ReDim Preserve, then generates them. Each helper
        ' advances VertexIndex by the count it returns, so the block just added is VertexIndex -
        ' AddedVertices to VertexIndex - 1. Returning Nothing at ZoomFactor 0 keeps the scaling
        ' below from dividing by zero.
        If Display.ZoomFactor = 0 Then
            Return Nothing
        End If

        Dim Vertices() As Direct3D.VertexPositionNormalColor
        Dim aLoad As APointLoad
        Dim Directions(Model.NNGESGlobal) As Vector3
        Dim AxisTemp, NormalAxis As Vector3
        Dim AngleTemp As Double
        Dim NodeAxisOrientation As Matrix
        Dim VertexNumber As Integer = 0
        Dim DirectionIndex As Integer
        Dim VertexIndex As Integer = 0
        Dim AddedVertices As Integer
        Dim a As Integer

        'Moment axes and rotational axes need to be rotated by the model's "special conditions"
        'Create an array to store the default transform angle for each node
        Dim DefaultAng(Model.NNGESGlobal, 3) As Double

        'Get the node angles for nodes that have angles defined at them
        aLoad = GetFirst()
        Do While aLoad.Type <> PointLoadType.Invalid
            If aLoad.Type = PointLoadType.TransformRX Then
                ' Converts degrees to radians, so 90 becomes about 1.5708. Only TransformRX,
                ' TransformRY and TransformRZ entries fill this table; columns 1 to 3 hold the X,
                ' Y and Z angles.
                DefaultAng(aLoad.Node, 1) = aLoad.Value * Math.PI / 180
            ElseIf aLoad.Type = PointLoadType.TransformRY Then
                DefaultAng(aLoad.Node, 2) = aLoad.Value * Math.PI / 180
            ElseIf aLoad.Type = PointLoadType.TransformRZ Then
                DefaultAng(aLoad.Node, 3) = aLoad.Value * Math.PI / 180
            End If

            aLoad = GetNext()
        Loop

        'Make any nodes that were not defined have the same rotation as the last closest node along the chain
        'that did have a transform defined on it
        Model.CyclicTransformAngles(DefaultAng)

        'Rotations
        ReDim Directions(Model.NNGESGlobal * 3)
        ' First pass: each visible rotation constraint records an arrow along the negative
        ' constrained axis and reserves 48 vertices. The second pass uses the directions in the
        ' same order, which holds because both passes use the same iterator and filter.
        DirectionIndex = 1
        aLoad = GetFirst()
        Do While aLoad.Type <> PointLoadType.Invalid
            If Model.NodeVisible(aLoad.Node) Then
                If aLoad.Type = PointLoadType.RotX Then
                    Directions(DirectionIndex).X = -1
                    DirectionIndex += 1
                    VertexNumber += 48
                ElseIf aLoad.Type = PointLoadType.RotY Then
                    Directions(DirectionIndex).Y = -1
                    DirectionIndex += 1
                    VertexNumber += 48
                ElseIf aLoad.Type = PointLoadType.RotZ Then
                    Directions(DirectionIndex).Z = -1
                    DirectionIndex += 1
                    VertexNumber += 48
                End If
            End If

            aLoad = GetNext()
        Loop

        ' With no rotation entries VertexNumber is 0 and this gives an empty array, which the
        ' later groups grow.
        ReDim Preserve Vertices(VertexNumber - 1)
        DirectionIndex = 1
        aLoad = GetFirst()
        Do While aLoad.Type <> PointLoadType.Invalid
            If Model.NodeVisible(aLoad.Node) Then
                If aLoad.Type = PointLoadType.RotX Or aLoad.Type = PointLoadType.RotY Or aLoad.Type = PointLoadType.RotZ Then

                    ' The 48 vertices reserved above must equal what MakeDisk adds, or later
                    ' writes would go past the end of the array.
                    AddedVertices = MakeDisk(Vertices, VertexIndex)

                    'Shrink on the right side (arrows)
                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        ' Dividing by ZoomFactor makes the symbol smaller in model units as the
                        ' zoom factor grows. At ZoomFactor 4 each coordinate is multiplied by 0.5.
                        Vertices(a).position.X = Vertices(a).position.X / Display.ZoomFactor * 2
                        Vertices(a).position.Y = Vertices(a).position.Y / Display.ZoomFactor * 2
                        Vertices(a).position.Z = Vertices(a).position.Z / Display.ZoomFactor * 2
                    Next a

                    ' Under XNA's row-vector convention, this product turns a direction about Z
                    ' first, then Y, then X, giving the constrained axis as oriented at that node.
                    NodeAxisOrientation = Matrix.CreateRotationX(DefaultAng(aLoad.Node, 1))
                    NodeAxisOrientation = Matrix.Multiply(Matrix.CreateRotationY(DefaultAng(aLoad.Node, 2)), NodeAxisOrientation)
                    NodeAxisOrientation = Matrix.Multiply(Matrix.CreateRotationZ(DefaultAng(aLoad.Node, 3)), NodeAxisOrientation)
                    Directions(DirectionIndex) = Vector3.Transform(Directions(DirectionIndex), NodeAxisOrientation)

                    'Rotate all vertices to the orientation of the arrow
                    NormalAxis.X = 1
                    NormalAxis.Y = 0
                    NormalAxis.Z = 0
                    ' The disk is treated as pointing along +X and is turned onto the direction by
                    ' rotating about X cross direction, through the angle between the two.
                    ' Example: direction (0,-1,0) gives axis (0,0,-1) and an angle of pi/2;
                    ' direction (-1,0,0) gives a zero cross product, so Y is used and the angle is
                    ' pi.
                    AxisTemp = Vector3.Cross(NormalAxis, Directions(DirectionIndex))
                    If AxisTemp.Length = 0 Then
                        'If they are 180 degrees apart, then use a 90 degree axis instead
                        AxisTemp.Y = 1
                    End If
                    AxisTemp.Normalize()

                    AngleTemp = ArcCos(Vector3.Dot(NormalAxis, Directions(DirectionIndex)) / Directions(DirectionIndex).Length)
                    NodeAxisOrientation = Matrix.CreateFromAxisAngle(AxisTemp, AngleTemp)

                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        Vertices(a).position = Vector3.Transform(Vertices(a).position, NodeAxisOrientation)
                        ' Normals get the same rotation, so the lighting follows the turned disk.
                        Vertices(a).normal = Vector3.Transform(Vertices(a).normal, NodeAxisOrientation)
                    Next a

                    'Translate vertices to the node
                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        ' Translation comes last, so the scaling and rotation above act about the
                        ' node and not about the model origin.
                        Vertices(a).position.X = Vertices(a).position.X + Model.XGlobal(aLoad.Node, False)
                        Vertices(a).position.Y = Vertices(a).position.Y + Model.YGlobal(aLoad.Node, False)
                        Vertices(a).position.Z = Vertices(a).position.Z + Model.ZGlobal(aLoad.Node, False)
                    Next a

                    DirectionIndex += 1
                End If
            End If

            aLoad = GetNext()
        Loop

        'Velocity X
        Array.Clear(Directions, 0, Model.NNGESGlobal + 1)
        ' Counts 12 vertices per visible VelX entry, on top of the vertices already reserved by
        ' the earlier groups.
        aLoad = GetFirst()
        Do While aLoad.Type <> PointLoadType.Invalid
            If Model.NodeVisible(aLoad.Node) Then
                If aLoad.Type = PointLoadType.VelX Then
                    VertexNumber += 12
                End If
            End If

            aLoad = GetNext()
        Loop

        ReDim Preserve Vertices(VertexNumber - 1)

        aLoad = GetFirst()
        Do While aLoad.Type <> PointLoadType.Invalid
            If Model.NodeVisible(aLoad.Node) Then
                If aLoad.Type = PointLoadType.VelX Then
                    ' Each arrowhead was reserved 12 vertices, so MakeArrowHead must add exactly
                    ' that many.
                    AddedVertices = MakeArrowHead(Vertices, VertexIndex)

                    ' The arrowhead points opposite to the sign of the value, and a zero value is
                    ' drawn like a positive one. Examples: value 5 gives -1, value -3 gives +1,
                    ' and value 0 gives a sign of 0 and then -1.
                    Dim directionFactor As Double = -Math.Sign(aLoad.Value)
                    If Not NonZero(directionFactor) Then
                        directionFactor = -1
                    End If

                    'Shrink on the right side (arrows)
                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        ' X is stretched by 1.5 and Y and Z by 0.8 on top of the zoom scale.
                        ' Multiplying both X and Y by directionFactor is a half turn about Z and
                        ' leaves the arrowhead's Z untouched.
                        Vertices(a).position.X = Vertices(a).position.X / Display.ZoomFactor * 2 * 1.5 * directionFactor
                        Vertices(a).position.Y = Vertices(a).position.Y / Display.ZoomFactor * 2 * 0.8 * directionFactor
                        Vertices(a).position.Z = Vertices(a).position.Z / Display.ZoomFactor * 2 * 0.8
                    Next a

                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        Vertices(a).position.X = Vertices(a).position.X + Model.XGlobal(aLoad.Node, False)
                        Vertices(a).position.Y = Vertices(a).position.Y + Model.YGlobal(aLoad.Node, False)
                        Vertices(a).position.Z = Vertices(a).position.Z + Model.ZGlobal(aLoad.Node, False)
                        ' Replaces the colour MakeArrowHead gave. The same packed value colours
                        ' the start-velocity lines.
                        Vertices(a).color.PackedValue = &HFFFF6600UI
                    Next a
                End If
            End If

            aLoad = GetNext()
        Loop

        'Velocity Y
        Array.Clear(Directions, 0, Model.NNGESGlobal + 1)
        aLoad = GetFirst()
        Do While aLoad.Type <> PointLoadType.Invalid
            If Model.NodeVisible(aLoad.Node) Then
                If aLoad.Type = PointLoadType.VelY Then
                    ' Counted the same way as VelX; generation differs only in the axis swap
                    ' below.
                    VertexNumber += 12
                End If
            End If

            aLoad = GetNext()
        Loop

        ReDim Preserve Vertices(VertexNumber - 1)

        aLoad = GetFirst()
        Do While aLoad.Type <> PointLoadType.Invalid
            If Model.NodeVisible(aLoad.Node) Then
                If aLoad.Type = PointLoadType.VelY Then
                    AddedVertices = MakeArrowHead(Vertices, VertexIndex)

                    Dim directionFactor As Double = -Math.Sign(aLoad.Value)
                    If Not NonZero(directionFactor) Then
                        directionFactor = -1
                    End If

                    'Shrink on the right side (arrows)
                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        Vertices(a).position.X = Vertices(a).position.X / Display.ZoomFactor * 2 * 1.5 * directionFactor
                        Vertices(a).position.Y = Vertices(a).position.Y / Display.ZoomFactor * 2 * 0.8 * directionFactor
                        Vertices(a).position.Z = Vertices(a).position.Z / Display.ZoomFactor * 2 * 0.8
                    Next a

                    'Swap x and y
                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        ' After the swap, an arrowhead laid along X lies along Y, and
                        ' directionFactor now flips it along Y.
                        Dim temp As Single = Vertices(a).position.X
                        Vertices(a).position.X = Vertices(a).position.Y
                        Vertices(a).position.Y = temp
                    Next a

                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        Vertices(a).position.X = Vertices(a).position.X + Model.XGlobal(aLoad.Node, False)
                        Vertices(a).position.Y = Vertices(a).position.Y + Model.YGlobal(aLoad.Node, False)
                        Vertices(a).position.Z = Vertices(a).position.Z + Model.ZGlobal(aLoad.Node, False)
                        Vertices(a).color.PackedValue = &HFFFF6600UI
                    Next a
                End If
            End If

            aLoad = GetNext()
        Loop

        'Velocity Z
        Array.Clear(Directions, 0, Model.NNGESGlobal + 1)
        aLoad = GetFirst()
        Do While aLoad.Type <> PointLoadType.Invalid
            If Model.NodeVisible(aLoad.Node) Then
                If aLoad.Type = PointLoadType.VelZ Then
                    VertexNumber += 12
                End If
            End If

            aLoad = GetNext()
        Loop

        ReDim Preserve Vertices(VertexNumber - 1)

        aLoad = GetFirst()
        Do While aLoad.Type <> PointLoadType.Invalid
            If Model.NodeVisible(aLoad.Node) Then
                If aLoad.Type = PointLoadType.VelZ Then
                    AddedVertices = MakeArrowHead(Vertices, VertexIndex)

                    Dim directionFactor As Double = -Math.Sign(aLoad.Value)
                    If Not NonZero(directionFactor) Then
                        directionFactor = -1
                    End If

                    'Shrink on the right side (arrows)
                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        Vertices(a).position.X = Vertices(a).position.X / Display.ZoomFactor * 2 * 1.5 * directionFactor
                        Vertices(a).position.Y = Vertices(a).position.Y / Display.ZoomFactor * 2 * 0.8 * directionFactor
                        Vertices(a).position.Z = Vertices(a).position.Z / Display.ZoomFactor * 2 * 0.8
                    Next a

                    'Swap x and z
                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        ' The X extent, including the sign flip, moves to Z, so the arrowhead lies
                        ' along Z.
                        Dim temp As Single = Vertices(a).position.X
                        Vertices(a).position.X = Vertices(a).position.Z
                        Vertices(a).position.Z = temp
                    Next a

                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        Vertices(a).position.X = Vertices(a).position.X + Model.XGlobal(aLoad.Node, False)
                        Vertices(a).position.Y = Vertices(a).position.Y + Model.YGlobal(aLoad.Node, False)
                        Vertices(a).position.Z = Vertices(a).position.Z + Model.ZGlobal(aLoad.Node, False)
                        Vertices(a).color.PackedValue = &HFFFF6600UI
                    Next a
                End If
            End If

            aLoad = GetNext()
        Loop

        'Rotational Inertias
        Array.Clear(Directions, 0, Model.NNGESGlobal + 1)
        aLoad = GetFirst()
        Do While aLoad.Type <> PointLoadType.Invalid
            If Model.NodeVisible(aLoad.Node) Then
                If aLoad.Type = PointLoadType.RotationalInertiaX Or aLoad.Type = PointLoadType.RotationalInertiaY Or aLoad.Type = PointLoadType.RotationalInertiaZ Then
                    ' Each visible inertia on any axis reserves 72 vertices, the 24 triangles
                    ' MakeRing emits.
                    VertexNumber += 72
                End If
            End If

            aLoad = GetNext()
        Loop

        ReDim Preserve Vertices(VertexNumber - 1)

        aLoad = GetFirst()
        Do While aLoad.Type <> PointLoadType.Invalid
            If Model.NodeVisible(aLoad.Node) Then
                If aLoad.Type = PointLoadType.RotationalInertiaX Or aLoad.Type = PointLoadType.RotationalInertiaY Or aLoad.Type = PointLoadType.RotationalInertiaZ Then
                    AddedVertices = MakeRing(Vertices, VertexIndex)

                    'Shrink on the right side
                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        ' Scaled by 8 / ZoomFactor with no extra stretch. At ZoomFactor 4 the
                        ' ring's outer radius of 1.4 becomes 2.8.
                        Vertices(a).position.X = Vertices(a).position.X / Display.ZoomFactor * 8
                        Vertices(a).position.Y = Vertices(a).position.Y / Display.ZoomFactor * 8
                        Vertices(a).position.Z = Vertices(a).position.Z / Display.ZoomFactor * 8
                    Next a

                    'Rotate
                    Select Case aLoad.Type
                        ' The ring is built flat in XY. For X the old X coordinates move to Z and
                        ' X is zeroed, so the ring lies in the YZ plane. For Y it lies in XZ, and
                        ' for Z it stays in XY. Only the axis component of each normal is set to
                        ' -1.
                        Case PointLoadType.RotationalInertiaX
                            For a = VertexIndex - AddedVertices To VertexIndex - 1
                                Vertices(a).position.Z = Vertices(a).position.X
                                Vertices(a).position.X = 0
                                Vertices(a).normal.X = -1
                            Next a
                        Case PointLoadType.RotationalInertiaY
                            For a = VertexIndex - AddedVertices To VertexIndex - 1
                                Vertices(a).position.Z = Vertices(a).position.Y
                                Vertices(a).position.Y = 0
                                Vertices(a).normal.Y = -1
                            Next a
                        Case PointLoadType.RotationalInertiaZ
                            For a = VertexIndex - AddedVertices To VertexIndex - 1
                                Vertices(a).normal.Z = -1
                            Next a
                    End Select

                    'Translate
                    For a = VertexIndex - AddedVertices To VertexIndex - 1
                        Vertices(a).position.X = Vertices(a).position.X + Model.XGlobal(aLoad.Node, False)
                        Vertices(a).position.Y = Vertices(a).position.Y + Model.YGlobal(aLoad.Node, False)
                        Vertices(a).position.Z = Vertices(a).position.Z + Model.ZGlobal(aLoad.Node, False)
                    Next a
                End If
            End If

            aLoad = GetNext()
        Loop

        ' The buffer's vertex count matches the array length, because every group grew Vertices to
        ' exactly VertexNumber entries.
        If VertexNumber > 0 Then
            VertexBufferTriangles = New VertexBuffer(xnaDevice, GetType(VertexPositionNormalColor), VertexNumber, BufferUsage.None)
            VertexBufferTriangles.SetData(Vertices)
        Else
            VertexBufferTriangles = Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds the line-list symbols: circles for pressure and velocity-potential entries, one line
    ''' for each node with a start velocity, and a weight outline for point masses. MaxLines counts
    ''' the vertices actually written, while NumberOfTriangles is extra room reserved ahead of a
    ''' group. The array is trimmed back to MaxLines before the buffer is made.
    ''' </summary>
    Private Function VertexBufferLines(ByRef Display As ViewSettings, ByRef Model As ModelData, ByVal xnaDevice As GraphicsDevice) As VertexBuffer
        Dim CurProp As APointLoad
        Dim startDirection() As Vector3
        Dim AngleTemp As Double
        Dim NodeAxisOrientation As Matrix
        Dim MaxLines, NumberOfTriangles As Integer
        Dim CurLine As APointLoad

        If Display.ZoomFactor = 0 Then
            Return Nothing
        End If

        Dim VertexIndex, VertexNumber As Integer
        Dim Vertices As VertexPositionColor()
        Dim NumLinesTemp As Integer
        Dim AxisTemp As Vector3
        ' Starts as (0,0,0). ProjectPoint below turns it into the screen position of the model
        ' origin, which the screen-sized symbols are offset from before being unprojected.
        Dim ScreenOrigin As Vector3

        'Screen position of the origin
        Display.ProjectPoint(ScreenOrigin, ScreenOrigin)

        MaxLines = 0
        VertexIndex = 0

        'Verify the number of points necessary to store the pressure and velocity potential symbols
        CurLine = GetFirst()
        NumberOfTriangles = 0
        Do While CurLine.Type <> PointLoadType.Invalid
            If Model.NodeVisible(CurLine.Node) And (CurLine.Type = PointLoadType.Pressure Or CurLine.Type = PointLoadType.VelocityPotential) Then
                ' Reserves 16 vertices per symbol ahead of MakeCircle; the vertices actually
                ' written are counted in MaxLines.
                NumberOfTriangles += 8 + 4 + 4
            End If

            CurLine = GetNext()
        Loop

        ReDim Preserve Vertices(MaxLines + NumberOfTriangles - 1)

        CurLine = GetFirst()
        Dim NormalAxis As Vector3
        Dim node, nodeIndex As Integer
        Do While CurLine.Type <> PointLoadType.Invalid
            If Model.NodeVisible(CurLine.Node) And (CurLine.Type = PointLoadType.Pressure Or CurLine.Type = PointLoadType.VelocityPotential) Then

                Dim radius As Single = 6
                ' The radius of 6 is in screen units, because these vertices are offset from the
                ' origin's screen position and unprojected below.
                NumLinesTemp = MakeCircle(Vertices, VertexIndex, radius)
                MaxLines += NumLinesTemp

                'Move to the screen position of the origin
                For VertexNumber = VertexIndex - NumLinesTemp To VertexIndex - 1
                    Vertices(VertexNumber).Position.X = Vertices(VertexNumber).Position.X + ScreenOrigin.X
                    Vertices(VertexNumber).Position.Y = Vertices(VertexNumber).Position.Y + ScreenOrigin.Y
                    ' Every vertex takes the origin's screen depth, so it unprojects at the same
                    ' depth as the model origin. The result is a model-space offset from the
                    ' origin, which the next loop moves to the node.
                    Vertices(VertexNumber).Position.Z = ScreenOrigin.Z

                    Display.UnProject(Vertices(VertexNumber).Position, Vertices(VertexNumber).Position)
                Next

                'Translate the symbol to the node
                For VertexNumber = VertexIndex - NumLinesTemp To VertexIndex - 1
                    Vertices(VertexNumber).Position.X = Vertices(VertexNumber).Position.X + Model.XGlobal(CurLine.Node, False)
                    Vertices(VertexNumber).Position.Y = Vertices(VertexNumber).Position.Y + Model.YGlobal(CurLine.Node, False)
                    Vertices(VertexNumber).Position.Z = Vertices(VertexNumber).Position.Z + Model.ZGlobal(CurLine.Node, False)
                    Vertices(VertexNumber).Color = Color.DarkRed
                Next
            End If

            CurLine = GetNext()
        Loop

        'Starting velocities
        ReDim startDirection(Model.NNGESGlobal)
        ' Each node's start direction holds the negated StartVelX and StartVelY values. A node
        ' with neither stays zero and gets no line.
        Array.Clear(startDirection, 0, Model.NNGESGlobal + 1)
        CurProp = GetFirst()
        Do While CurProp.Type <> PointLoadType.Invalid
            If Model.NodeVisible(CurProp.Node) Then
                If CurProp.Type = PointLoadType.StartVelX Then
                    startDirection(CurProp.Node).X = -CurProp.Value
                ElseIf CurProp.Type = PointLoadType.StartVelY Then
                    startDirection(CurProp.Node).Y = -CurProp.Value
                End If
            End If
            CurProp = GetNext()
        Loop
        ' Normalised so only the direction matters: StartVelX 3 and StartVelY 4 give (-3,-4) and
        ' then (-0.6,-0.8). Each such node adds 2 vertices.
        For nodeIndex = 1 To Model.NNGESGlobal
            If startDirection(nodeIndex).Length <> 0 Then
                startDirection(nodeIndex).Normalize()
                MaxLines += 2
            End If
        Next nodeIndex

        ' Drops the leftover reserve from the circle pass and leaves exactly enough room for the
        ' start-velocity lines.
        ReDim Preserve Vertices(MaxLines - 1)
        ' Visits nodes in number order, the same order used when counting them above, so each line
        ' lands in the space reserved for it.
        For node = 1 To Model.NNGESGlobal
            If startDirection(node).Length <> 0 Then
                NumLinesTemp = MakeSimpleLine(Vertices, VertexIndex)
                For VertexNumber = VertexIndex - NumLinesTemp To VertexIndex - 1
                    ' Uses the same zoom scaling and stretch factors as the velocity arrowheads in
                    ' VertexBufferTriangles.
                    Vertices(VertexNumber).Position.X = Vertices(VertexNumber).Position.X / Display.ZoomFactor * 2 * 1.5
                    Vertices(VertexNumber).Position.Y = Vertices(VertexNumber).Position.Y / Display.ZoomFactor * 2 * 0.8
                    Vertices(VertexNumber).Position.Z = Vertices(VertexNumber).Position.Z / Display.ZoomFactor * 2 * 0.8
                Next
                NormalAxis.X = 1
                NormalAxis.Y = 0
                NormalAxis.Z = 0
                ' The same +X-to-direction rotation as the rotation disks: a direction of (-1,0,0)
                ' falls back to the Y axis with an angle of pi.
                AxisTemp = Vector3.Cross(NormalAxis, startDirection(node))
                If AxisTemp.LengthSquared = 0.0F Then
                    AxisTemp.Y = 1
                End If
                AxisTemp.Normalize()
                AngleTemp = ArcCos(Vector3.Dot(NormalAxis, startDirection(node)) / startDirection(node).Length)
                NodeAxisOrientation = Matrix.CreateFromAxisAngle(AxisTemp, AngleTemp)
                For VertexNumber = VertexIndex - NumLinesTemp To VertexIndex - 1
                    Vertices(VertexNumber).Position = Vector3.Transform(Vertices(VertexNumber).Position, NodeAxisOrientation)
                Next

                'Translate the arrow line to the node
                For VertexNumber = VertexIndex - NumLinesTemp To VertexIndex - 1
                    Vertices(VertexNumber).Position.X = Vertices(VertexNumber).Position.X + Model.XGlobal(node, False)
                    Vertices(VertexNumber).Position.Y = Vertices(VertexNumber).Position.Y + Model.YGlobal(node, False)
                    Vertices(VertexNumber).Position.Z = Vertices(VertexNumber).Position.Z + Model.ZGlobal(node, False)
                    Vertices(VertexNumber).Color.PackedValue = &HFFFF6600UI
                Next
            End If
        Next node

        'Point Mass
        CurLine = GetFirst()
        NumberOfTriangles = 0
        Do While CurLine.Type <> PointLoadType.Invalid
            If Model.NodeVisible(CurLine.Node) And (CurLine.Type = PointLoadType.PointMass) Then
                ' Reserves 18 vertices per point mass, the count MakePointMass writes.
                NumberOfTriangles += ((8 + 1) + 9)
            End If

            CurLine = GetNext()
        Loop

        ReDim Preserve Vertices(MaxLines + NumberOfTriangles - 1)
        CurLine = GetFirst()
        Do While CurLine.Type <> PointLoadType.Invalid
            If Model.NodeVisible(CurLine.Node) And (CurLine.Type = PointLoadType.PointMass) Then

                NumLinesTemp = MakePointMass(Vertices, VertexIndex)
                MaxLines += NumLinesTemp

                'Move to the screen position of the origin
                For VertexNumber = VertexIndex - NumLinesTemp To VertexIndex - 1
                    Vertices(VertexNumber).Position.X = Vertices(VertexNumber).Position.X + ScreenOrigin.X
                    Vertices(VertexNumber).Position.Y = Vertices(VertexNumber).Position.Y + ScreenOrigin.Y
                    Vertices(VertexNumber).Position.Z = ScreenOrigin.Z

                    Display.UnProject(Vertices(VertexNumber).Position, Vertices(VertexNumber).Position)
                Next

                'Translate the symbol to the node
                For VertexNumber = VertexIndex - NumLinesTemp To VertexIndex - 1
                    Vertices(VertexNumber).Position.X = Vertices(VertexNumber).Position.X + Model.XGlobal(CurLine.Node, False)
                    Vertices(VertexNumber).Position.Y = Vertices(VertexNumber).Position.Y + Model.YGlobal(CurLine.Node, False)
                    Vertices(VertexNumber).Position.Z = Vertices(VertexNumber).Position.Z + Model.ZGlobal(CurLine.Node, False)
                    Vertices(VertexNumber).Color = Color.Blue
                Next
            End If

            CurLine = GetNext()
        Loop

        ' Trims the unused reserve so the array length equals the vertex count given to the
        ' buffer. With MaxLines 0 this gives an empty array.
        ReDim Preserve Vertices(MaxLines - 1)

        If MaxLines > 0 Then
            VertexBufferLines = New VertexBuffer(xnaDevice, GetType(VertexPositionColor), MaxLines, BufferUsage.None)
            VertexBufferLines.SetData(Vertices)
        Else
            VertexBufferLines = Nothing
        End If
    End Function


    'Makes a flat ring of triangles in the XY plane
    Private Function MakeRing(ByRef Vertices As VertexPositionNormalColor(), ByRef VertexIndex As Integer) As Integer
        'Returns the number of vertices added
        Const NumPoints As Integer = 24

        ' Twelve outer points (2 to 13, radius 2, every 30 degrees) and twelve inner points (1 and
        ' 14 to 24, radius 1.3) are joined into 24 triangles covering the band between them. Slot
        ' 0 is not used.
        Dim PointList(NumPoints) As VertexPositionNormalColor
        Dim a As Integer

        PointList(1).position.X = 1.3
        PointList(1).position.Y = 0
        PointList(1).position.Z = 0
        PointList(2).position.X = 2
        PointList(2).position.Y = 0
        PointList(2).position.Z = 0
        PointList(3).position.X = 1.7320508
        PointList(3).position.Y = 1.0000001
        PointList(3).position.Z = 0
        PointList(4).position.X = 0.9999992
        PointList(4).position.Y = 1.7320513
        PointList(4).position.Z = 0
        PointList(5).position.X = -0.000000675532502
        PointList(5).position.Y = 2
        PointList(5).position.Z = 0
        PointList(6).position.X = -1.0000004
        PointList(6).position.Y = 1.7320505
        PointList(6).position.Z = 0
        PointList(7).position.X = -1.7320509
        PointList(7).position.Y = 0.99999976
        PointList(7).position.Z = 0
        PointList(8).position.X = -2
        PointList(8).position.Y = -0.000000047699523
        PointList(8).position.Z = 0
        PointList(9).position.X = -1.73205
        PointList(9).position.Y = -1.0000015
        PointList(9).position.Z = 0
        PointList(10).position.X = -1.0000004
        PointList(10).position.Y = -1.7320507
        PointList(10).position.Z = 0
        PointList(11).position.X = 0.0000013272152
        PointList(11).position.Y = -2
        PointList(11).position.Z = 0
        PointList(12).position.X = 0.99999934
        PointList(12).position.Y = -1.7320513
        PointList(12).position.Z = 0
        PointList(13).position.X = 1.7320513
        PointList(13).position.Y = -0.9999992
        PointList(13).position.Z = 0
        PointList(14).position.X = 1.1258333
        PointList(14).position.Y = -0.6499995
        PointList(14).position.Z = 0
        PointList(15).position.X = 1.1258329
        PointList(15).position.Y = 0.65000004
        PointList(15).position.Z = 0
        PointList(16).position.X = 0.6499995
        PointList(16).position.Y = 1.1258333
        PointList(16).position.Z = 0
        PointList(17).position.X = -0.00000043909608
        PointList(17).position.Y = 1.3
        PointList(17).position.Z = 0
        PointList(18).position.X = -0.6500002
        PointList(18).position.Y = 1.1258328
        PointList(18).position.Z = 0
        PointList(19).position.X = -1.125833
        PointList(19).position.Y = 0.6499998
        PointList(19).position.Z = 0
        PointList(20).position.X = -1.3
        PointList(20).position.Y = -0.00000003100469
        PointList(20).position.Z = 0
        PointList(21).position.X = -1.1258324
        PointList(21).position.Y = -0.650001
        PointList(21).position.Z = 0
        PointList(22).position.X = -0.6500002
        PointList(22).position.Y = -1.1258329
        PointList(22).position.Z = 0
        PointList(23).position.X = 0.00000086268983
        PointList(23).position.Y = -1.3
        PointList(23).position.Z = 0
        PointList(24).position.X = 0.64999956
        PointList(24).position.Y = -1.1258333
        PointList(24).position.Z = 0

        For a = 1 To 24
            ' Scaling by 0.7 gives radii of 1.4 and 0.91. Z stays 0 and the normals keep their
            ' default, for the caller to set.
            PointList(a).position.X = PointList(a).position.X * 0.7
            PointList(a).position.Y = PointList(a).position.Y * 0.7
            PointList(a).color = Color.Blue
        Next

        ' Each inner/outer pair of neighbours forms two triangles. The walk runs around the band
        ' from 150 degrees through 180 degrees and back to 150 degrees to close the ring.
        MakeLittleTriangle(Vertices, VertexIndex, PointList(19), PointList(7), PointList(8))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(19), PointList(8), PointList(20))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(20), PointList(8), PointList(9))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(20), PointList(9), PointList(21))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(21), PointList(9), PointList(10))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(21), PointList(10), PointList(22))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(22), PointList(10), PointList(11))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(22), PointList(11), PointList(23))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(23), PointList(11), PointList(12))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(23), PointList(12), PointList(24))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(24), PointList(12), PointList(13))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(24), PointList(13), PointList(14))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(14), PointList(13), PointList(2))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(14), PointList(2), PointList(1))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(1), PointList(2), PointList(3))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(1), PointList(3), PointList(15))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(15), PointList(3), PointList(4))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(15), PointList(4), PointList(16))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(16), PointList(4), PointList(5))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(16), PointList(5), PointList(17))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(17), PointList(5), PointList(6))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(17), PointList(6), PointList(18))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(18), PointList(6), PointList(7))
        MakeLittleTriangle(Vertices, VertexIndex, PointList(18), PointList(7), PointList(19))

        ' 24 triangles of 3 vertices each.
        Return 72
    End Function

    Private Function MakePointMass(ByRef Vertices As VertexPositionColor(), ByRef VertexIndex As Integer) As Integer

        'Makes a weight symbol as a line list. Returns the number of vertices added

        Dim PointList(10) As VertexPositionColor
        Dim a As Integer

        ' Points 1 to 4 outline the trapezoid body, and points 5 to 10 an open hook below it.
        ' After scaling by 100, the body spans 16 units across the top and 10 across the bottom,
        ' in screen units since the caller unprojects them.
        PointList(1).Position.X = -0.08
        PointList(1).Position.Y = 0.06
        PointList(2).Position.X = 0.08
        PointList(2).Position.Y = 0.06
        PointList(3).Position.X = 0.05
        PointList(3).Position.Y = -0.05
        PointList(4).Position.X = -0.05
        PointList(4).Position.Y = -0.05
        PointList(5).Position.X = -0.015
        PointList(5).Position.Y = -0.05
        PointList(6).Position.X = -0.028
        PointList(6).Position.Y = -0.075
        PointList(7).Position.X = -0.015
        PointList(7).Position.Y = -0.1
        PointList(8).Position.X = 0.015
        PointList(8).Position.Y = -0.1
        PointList(9).Position.X = 0.028
        PointList(9).Position.Y = -0.075
        PointList(10).Position.X = 0.015
        PointList(10).Position.Y = -0.05

        For a = 1 To 10
            PointList(a).Position.X = PointList(a).Position.X * 100
            PointList(a).Position.Y = PointList(a).Position.Y * 100
        Next


        ' Consecutive pairs form line segments: four edges close the body and five segments trace
        ' the hook from point 5 to point 10, 18 vertices in all. Z stays 0.
        Vertices(VertexIndex + 0) = PointList(1)
        Vertices(VertexIndex + 1) = PointList(2)
        Vertices(VertexIndex + 2) = PointList(2)
        Vertices(VertexIndex + 3) = PointList(3)
        Vertices(VertexIndex + 4) = PointList(3)
        Vertices(VertexIndex + 5) = PointList(4)
        Vertices(VertexIndex + 6) = PointList(4)
        Vertices(VertexIndex + 7) = PointList(1)
        Vertices(VertexIndex + 8) = PointList(5)
        Vertices(VertexIndex + 9) = PointList(6)
        Vertices(VertexIndex + 10) = PointList(6)
        Vertices(VertexIndex + 11) = PointList(7)
        Vertices(VertexIndex + 12) = PointList(7)
        Vertices(VertexIndex + 13) = PointList(8)
        Vertices(VertexIndex + 14) = PointList(8)
        Vertices(VertexIndex + 15) = PointList(9)
        Vertices(VertexIndex + 16) = PointList(9)
        Vertices(VertexIndex + 17) = PointList(10)

        VertexIndex = VertexIndex + 18

        Return 18
    End Function

    Private Function MakeTriangle(ByRef Vertices As VertexPositionColor(), ByRef VertexIndex As Integer, ByVal UpDown As Integer) As Integer
        'Makes the outline of an equilateral triangle with center at (0,0,0). Returns the number of vertices added
        'UpDown is the direction the triangle points; 0 is treated as -1

        Dim length As Double = 7

        Dim PointList(3) As VertexPositionColor

        If UpDown = 0 Then
            UpDown = -1
        End If
        PointList(1).Position.X = -1 * length
        ' With UpDown set to 1, the top edge sits at y about 4.04 and the apex at y about -8.09,
        ' so the triangle points down; -1 mirrors it. The factors 0.577 and 1.155 put the centroid
        ' at the origin.
        PointList(1).Position.Y = 0.577 * length * UpDown
        PointList(2).Position.X = 1 * length
        PointList(2).Position.Y = 0.577 * length * UpDown
        PointList(3).Position.X = 0 * length
        PointList(3).Position.Y = -1.155 * length * UpDown

        ' Three edges as a line list, 6 vertices, closing back to point 1.
        Vertices(VertexIndex + 0) = PointList(1)
        Vertices(VertexIndex + 1) = PointList(2)
        Vertices(VertexIndex + 2) = PointList(2)
        Vertices(VertexIndex + 3) = PointList(3)
        Vertices(VertexIndex + 4) = PointList(3)
        Vertices(VertexIndex + 5) = PointList(1)

        VertexIndex = VertexIndex + 6

        Return 6
    End Function

#End Region

#Region "Manager Tree View"
    ''' <summary>
    ''' Reports whether the per-type counts may have changed since ManagerTreeNodes last ran.
    ''' </summary>
    Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Builds one tree node for each visible type, labelled with its entry count, for example "rotx
    ''' &lt;3 nodes&gt;". Because each node/type pair is stored once, the entry count equals the
    ''' number of nodes. It clears the Manager flag.
    ''' </summary>
    Function ManagerTreeNodes(ByVal model As ModelData) As List(Of TreeNode)
        Dim result As New List(Of TreeNode)

        'Create a count of all node loads.
        Dim counts As New Dictionary(Of PointLoadType, Integer)()
        Dim count As Integer

        For valueIndex = 1 To NumberOfLoads
            'Skip reactions (they are being displayed with Results)
            If Not IsHidden(AllLoads(valueIndex).Type) Then
                ' TryGetValue leaves count at 0 for a type not seen yet, so the first entry of a
                ' type stores 1.
                counts.TryGetValue(AllLoads(valueIndex).Type, count)
                counts(AllLoads(valueIndex).Type) = count + 1
            End If
        Next

        'Add a treenode for each.
        Dim loadType As PointLoadType
        For Each loadType In counts.Keys
            result.Add(New ManagerCustomTreeNode(APointLoad.TypeToTypeName(loadType) & " <" & counts(loadType) & " nodes>",
                                   New NodePropertyOperations(model, Me, loadType),
                                   ManagerTreeNodeImageIndexes.BoundaryCondition))
        Next

        ViewChanges.Manager = False

        Return result
    End Function

    ''' <summary>
    ''' Returns one editing row per visible entry and marks the rows whose node is in selectedNodes.
    ''' When nodes is Nothing, every entry is listed in storage order. Otherwise rows are grouped in
    ''' the order of nodes, and a node repeated in nodes gets its rows twice.
    ''' </summary>
    Function GetEditingRows(ByVal nodes As IEnumerable(Of Integer), ByVal selectedNodes As IEnumerable(Of Integer)) As List(Of IEditListRow)
        Dim result = New List(Of IEditListRow)

        'Add all non-empty existing loads.
        '  a) each node+LoadType pair will show up only once.
        '  b) only types that have been set at least once will appear.
        Dim index, node, nextnode As Integer
        Dim selected = New Dictionary(Of Integer, Integer)()
        For Each node In selectedNodes
            ' Dictionary.Add throws on a duplicate key, so selectedNodes must not repeat a node.
            ' The dictionary makes the membership tests below constant-time.
            selected.Add(node, 0)
        Next

        'If nodes is nothing, then this means fill in all nodes.
        If nodes Is Nothing Then
            For index = 1 To Count()
                If Not IsHidden(AllLoads(index).Type) Then
                    Dim editingRow = AllLoads(index).GetEditingRow(Me)

                    If selected.ContainsKey(AllLoads(index).Node) Then
                        editingRow.Selected = True
                    End If

                    result.Add(editingRow)
                End If
            Next
        Else
            For Each node In nodes
                ' A full scan for each requested node, so the cost is the number of nodes times
                ' the number of entries.
                For nextnode = 1 To Count()
                    If AllLoads(nextnode).Node = node AndAlso Not IsHidden(AllLoads(nextnode).Type) Then
                        Dim editingRow = AllLoads(nextnode).GetEditingRow(Me)

                        If selected.ContainsKey(AllLoads(nextnode).Node) Then
                            editingRow.Selected = True
                        End If

                        result.Add(editingRow)
                    End If
                Next
            Next
        End If

        Return result
    End Function

#End Region

    ''' <summary>
    ''' Passes only rotation, pressure, temperature, velocity potential and X/Y/Z velocity entries
    ''' to the solver as prescribed values; all other types are ignored here. It uses the shared
    ''' cursor.
    ''' </summary>
    Sub ApplyConstraints(ByVal equations As ISolvable)
        Dim curprop As APointLoad = GetFirst()
        Do While curprop.Type <> PointLoadType.Invalid
            Select Case curprop.Type
                Case PointLoadType.RotX
                    equations.ApplyConstraint(curprop.Node, PointLoadType.RotX, curprop.Value)
                Case PointLoadType.RotY
                    equations.ApplyConstraint(curprop.Node, PointLoadType.RotY, curprop.Value)
                Case PointLoadType.RotZ
                    equations.ApplyConstraint(curprop.Node, PointLoadType.RotZ, curprop.Value)
                Case PointLoadType.Pressure
                    equations.ApplyConstraint(curprop.Node, PointLoadType.Pressure, curprop.Value)
                Case PointLoadType.Temperature
                    equations.ApplyConstraint(curprop.Node, PointLoadType.Temperature, curprop.Value)
                Case PointLoadType.VelocityPotential
                    equations.ApplyConstraint(curprop.Node, PointLoadType.VelocityPotential, curprop.Value)
                Case PointLoadType.VelX
                    equations.ApplyConstraint(curprop.Node, PointLoadType.VelX, curprop.Value)
                Case PointLoadType.VelY
                    equations.ApplyConstraint(curprop.Node, PointLoadType.VelY, curprop.Value)
                Case PointLoadType.VelZ
                    equations.ApplyConstraint(curprop.Node, PointLoadType.VelZ, curprop.Value)
            End Select

            curprop = GetNext()
        Loop
    End Sub

    ''' <summary>
    ''' Temperature is also passed as a load for the given load case, so a stored temperature
    ''' reaches the solver both here and in ApplyConstraints.
    ''' </summary>
    Sub ApplyLoads(ByVal equations As ISolvable, ByVal loadCaseId As Integer)
        Dim curprop As APointLoad = GetFirst()
        Do While curprop.Type <> PointLoadType.Invalid
            Select Case curprop.Type
                Case PointLoadType.Temperature
                    equations.ApplyLoad(curprop.Node, PointLoadType.Temperature, curprop.Value, loadCaseId)
            End Select

            curprop = GetNext()
        Loop
    End Sub


    ''' <summary>
    ''' Used in transient coupled thermal structural analysis: copies the node temperatures
    ''' of the solution model into this object as temperature constraints.
    ''' </summary>
    ''' <param name="model">The model that owns this object.</param>
    ''' <param name="solutionModel">The model holding the solved node temperatures.</param>
    ''' <returns>False if the two models have a different number of nodes.</returns>
    Public Function CopyTemperatureFromSolution(ByVal model As ModelData, ByVal solutionModel As ModelData) As Boolean
        'Catch issues with the two models being misaligned
        If model.NNGESGlobal <> solutionModel.NNGESGlobal Then
            Return False
        End If

        ' Nodes whose solved value equals the constant are skipped and keep whatever this
        ' collection held. All other nodes overwrite or add their Temperature entry.
        For node As Integer = 1 To model.NNGESGlobal
            If solutionModel.ActiveNodeFieldValue(FieldValueType.Temperature, node) <> 1.0633823966279327E+37 Then
                Me(node, PointLoadType.Temperature) = solutionModel.ActiveNodeFieldValue(FieldValueType.Temperature, node)
            End If
        Next node

        Return True
    End Function

    ''' <summary>
    ''' Follows the same pattern as CopyTemperatureFromSolution, filling StartVelX and StartVelY
    ''' from the solution's X and Y velocity fields. Each component is skipped on its own when it
    ''' equals the constant. Returns False, with no changes, if the node counts differ.
    ''' </summary>
    Public Function CopyStartVelFromSolution(ByVal model As ModelData, ByVal solutionModel As ModelData) As Boolean
        'Catch issues with the two models being misaligned
        If model.NNGESGlobal <> solutionModel.NNGESGlobal Then
            Return False
        End If

        For node As Integer = 1 To model.NNGESGlobal
            If solutionModel.ActiveNodeFieldValue(FieldValueType.VelocityX, node) <> 1.0633823966279327E+37 Then
                Me(node, PointLoadType.StartVelX) = solutionModel.ActiveNodeFieldValue(FieldValueType.VelocityX, node)
            End If

            If solutionModel.ActiveNodeFieldValue(FieldValueType.VelocityY, node) <> 1.0633823966279327E+37 Then
                Me(node, PointLoadType.StartVelY) = solutionModel.ActiveNodeFieldValue(FieldValueType.VelocityY, node)
            End If
        Next node

        Return True
    End Function

    ''' <summary>
    ''' Chooses which property Render treats as active; only Temperature changes what is drawn.
    ''' </summary>
    Public Sub Activate(ByVal propType As PointLoadType)
        ActiveProperty = propType
    End Sub
End Class
