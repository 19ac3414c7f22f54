' Holds one field quantity over a mesh in up to three stores (per node, per element-local node and
' per Gauss point), each created by the first write through its indexed property. Readers get
' 1.0633823966279327E+37 back when the requested store is absent, and nodal averaging skips
' entries equal to that value. ActiveThing selects which store drives Value, Maximum, Minimum and
' the redraw flags. A drawing cycle calls DoesItNeedToRenderGraphics, draws, then calls
' RenderGraphicsFake to clear the flags. GaussPointInfoOneElement separately keeps X, Y and Z
' values for up to 28 Gauss point slots of one element.
#Region "Imports"
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Collections

Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

#End Region

Class FieldValueClass
    ''' <summary>
    ''' Each store stays Nothing until a setter writes to it or DeepCopy fills it, so most members
    ''' test for Nothing before using one.
    ''' </summary>
    Private NodeValues As NodeFieldValue
    Private ElementValues As ElementFieldValue
    Private GaussPointValues As GaussPointFieldValue
    ''' <summary>
    ''' Starts True so a new instance reports that it needs drawing; it is set True again whenever
    ''' ActiveThing changes and cleared only by RenderGraphicsFake.
    ''' </summary>
    Private ViewChanges As Boolean = True

    ''' <summary>
    ''' Copies each present store through its own DeepCopy, plus the expansion and redraw flags.
    ''' _ActiveThing is not copied, so the copy starts at 0 and picks its active store again on the
    ''' first read of ActiveThing.
    ''' </summary>
    Public Function DeepCopy() As FieldValueClass
        Dim aFieldValue As New FieldValueClass

        If Not NodeValues Is Nothing Then
            aFieldValue.NodeValues = NodeValues.DeepCopy()
        End If
        If Not ElementValues Is Nothing Then
            aFieldValue.ElementValues = ElementValues.DeepCopy()
        End If
        If Not GaussPointValues Is Nothing Then
            aFieldValue.GaussPointValues = GaussPointValues.DeepCopy()
        End If
        aFieldValue.ManagerNodeExpanded = ManagerNodeExpanded
        aFieldValue.ViewChanges = ViewChanges
        Return aFieldValue
    End Function
    ''' <summary>
    ''' As the default property, obj(5) reads or writes node 5. Reading never allocates; the first
    ''' write creates the NodeFieldValue store.
    ''' </summary>
    Default Property NodeValue(ByVal NodeID As Integer) As Double
        Get
            If Not NodeValues Is Nothing Then
                Return NodeValues.Value(NodeID)
            Else
                Return 1.0633823966279327E+37
            End If
        End Get
        Set(ByVal value As Double)
            If NodeValues Is Nothing Then
                NodeValues = New NodeFieldValue()
            End If
            NodeValues.Value(NodeID) = value
        End Set
    End Property
    ''' <summary>
    ''' Indexed by element and local node; it allocates lazily on write, like NodeValue.
    ''' </summary>
    Public Property ElementValue(ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            If Not ElementValues Is Nothing Then
                Return ElementValues.Value(elemID, localNode)
            Else
                Return 1.0633823966279327E+37
            End If
        End Get
        Set(ByVal value As Double)
            If ElementValues Is Nothing Then
                ElementValues = New ElementFieldValue()
            End If
            ElementValues.Value(elemID, localNode) = value
        End Set
    End Property
    ''' <summary>
    ''' Indexed by element and Gauss point number; it allocates lazily on write, like NodeValue.
    ''' </summary>
    Public Property GaussPointValue(ByVal elemID As Integer, ByVal gpNo As Integer) As Double
        Get
            If Not GaussPointValues Is Nothing Then
                Return GaussPointValues.Value(elemID, gpNo)
            Else
                Return 1.0633823966279327E+37
            End If
        End Get
        Set(ByVal value As Double)
            If GaussPointValues Is Nothing Then
                GaussPointValues = New GaussPointFieldValue()
            End If
            GaussPointValues.Value(elemID, gpNo) = value
        End Set
    End Property
    Private _ActiveThing As Integer = 0
    Private ManagerNodeExpanded As Boolean
    ''' <summary>
    ''' Builds the manager tree entry with image 3 and adds child entries only for the node and
    ''' element stores. It re-expands the entry when StoreExpandedState last recorded True.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal fieldValues As FieldValueCollection, ByVal fieldValue As FieldValueType, ByVal model As ModelData) As TreeNode
        Dim newNode As New ManagerCustomTreeNode(FieldValueName(fieldValue), New FieldValueOperations(fieldValues, fieldValue, Me, model))
        newNode.ImageIndex = 3
        newNode.SelectedImageIndex = 3
        If Not NodeValues Is Nothing Then
            newNode.Nodes.Add(NodeValues.ManagerTreeNode(Me, fieldValues, fieldValue))
        End If
        If Not ElementValues Is Nothing Then
            newNode.Nodes.Add(ElementValues.ManagerTreeNode(Me, fieldValues, fieldValue))
        End If
        If ManagerNodeExpanded Then
            newNode.Expand()
        End If

        Return newNode
    End Function
    Public Function NumberOfNodes() As Integer
        If NodeValues Is Nothing Then
            Return 0
        Else
            Return NodeValues.Count()
        End If
    End Function
    ''' <summary>
    ''' Reports the larger of the element and Gauss point counts; for example, 40 element entries
    ''' and 50 Gauss entries give 50.
    ''' </summary>
    Public Function NumberOfElements() As Integer
        Dim eCount As Integer, gpCount As Integer
        If ElementValues Is Nothing Then
            eCount = 0
        Else
            eCount = ElementValues.Count()
        End If
        If GaussPointValues Is Nothing Then
            gpCount = 0
        Else
            gpCount = GaussPointValues.Count()
        End If
        Return Math.Max(eCount, gpCount)
    End Function
    ''' <summary>
    ''' Averages the element-local values that meet at each global node. For example, if node 5 is
    ''' local node 2 of element 2 with value 10 and local node 1 of element 3 with value 20, node 5
    ''' receives 15. Nothing happens when there are no element values.
    ''' </summary>
    Public Sub GenerateNodalAveragedFieldValues(ByVal model As ModelData)
        If ElementValues Is Nothing Then
            Exit Sub
        End If
        Dim tmp As Double
        ' A VB array declared with upper bound NNGESGlobal holds NNGESGlobal + 1 slots; slot 0 is
        ' left unused because the loops run from 1.
        Dim avStress(model.NNGESGlobal) As System.Collections.ArrayList
        Dim iNode As Integer, iElem As Integer, ilNode As Integer
        For iNode = 1 To model.NNGESGlobal
            avStress(iNode) = New ArrayList
        Next
        For iElem = 1 To model.NEGESGlobal
            For ilNode = 1 To model.Element(iElem).EType
                ' Entries still holding the absent value are left out so they cannot distort the
                ' average.
                If Me.ElementValue(iElem, ilNode) <> 1.0633823966279327E+37 Then
                    avStress(model.Element(iElem).Links(ilNode)).Add(Me.ElementValue(iElem, ilNode))
                End If
            Next
        Next
        For iNode = 1 To model.NNGESGlobal
            ' Nodes that no element contributes to keep any node value they already had.
            If avStress(iNode).Count > 0 Then
                Dim Value As Double = 0
                Dim tElem As Object
                For Each tElem In avStress(iNode)
                    tmp = tElem
                    Value += tmp
                Next
                Value /= avStress(iNode).Count
                ' The first assignment here creates the node store through the default property.
                Me.NodeValue(iNode) = Value
            End If
        Next
    End Sub
    ''' <summary>
    ''' In node mode, the local node is mapped to its global node through the element's Links before
    ''' the lookup. In element mode, the element store is read directly. Gauss point mode and absent
    ''' stores fall through to the absent value.
    ''' </summary>
    Public ReadOnly Property Value(ByVal model As ModelData, ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            Select Case ActiveThing
                Case FieldValueThingActive.ActiveNode
                    If Not NodeValues Is Nothing Then
                        Return NodeValues(model.Element(elemID).Links(localNode))
                    End If
                Case FieldValueThingActive.ActiveElement
                    If Not ElementValues Is Nothing Then
                        Return ElementValues.Value(elemID, localNode)
                    End If
            End Select
            Return 1.0633823966279327E+37
        End Get
    End Property
    ''' <summary>
    ''' Reads the display limit of the active store, so that store must exist; the same holds for
    ''' Minimum.
    ''' </summary>
    Public ReadOnly Property Maximum() As Double
        Get
            Select Case ActiveThing
                Case FieldValueThingActive.ActiveNode
                    Return NodeValues.MaxAndMin.DisplayMax
                Case FieldValueThingActive.ActiveElement
                    Return ElementValues.MaxAndMin.DisplayMax
                Case FieldValueThingActive.ActiveGaussPoints
                    Return GaussPointValues.MaxAndMin.DisplayMax
            End Select
        End Get
    End Property
    Public ReadOnly Property Minimum() As Double
        Get
            Select Case ActiveThing
                Case FieldValueThingActive.ActiveNode
                    Return NodeValues.MaxAndMin.DisplayMin
                Case FieldValueThingActive.ActiveElement
                    Return ElementValues.MaxAndMin.DisplayMin
                Case FieldValueThingActive.ActiveGaussPoints
                    Return GaussPointValues.MaxAndMin.DisplayMin
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Takes the larger magnitude of the automatic limits across the node and element stores. For
    ''' example, node limits of -30 and 12 and element limits of -5 and 25 give 30. It returns 0
    ''' when neither store exists.
    ''' </summary>
    Public Function MaxAbsoluteValue() As Double
        'Returns the largest absolute value of the candidates, regardless of sign
        Dim tmp As Double
        If Not NodeValues Is Nothing Then
            MaxAbsoluteValue = Math.Max(Math.Abs(NodeValues.MaxAndMin.AutoMax), Math.Abs(NodeValues.MaxAndMin.AutoMin))
        End If
        If Not ElementValues Is Nothing Then
            tmp = Math.Max(Math.Abs(ElementValues.MaxAndMin.AutoMax), Math.Abs(ElementValues.MaxAndMin.AutoMin))
            MaxAbsoluteValue = Math.Max(tmp, MaxAbsoluteValue)
        End If
    End Function
    ''' <summary>
    ''' A stored value of FieldValueThingActive.None is resolved on read to the first existing store
    ''' in node, element, Gauss point order and is kept once resolved. The setter marks the view as
    ''' changed only when the value actually differs.
    ''' </summary>
    Public Shadows Property ActiveThing() As Integer
        Get
            If _ActiveThing = FieldValueThingActive.None Then
                If Not NodeValues Is Nothing Then
                    _ActiveThing = FieldValueThingActive.ActiveNode
                ElseIf Not ElementValues Is Nothing Then
                    _ActiveThing = FieldValueThingActive.ActiveElement
                ElseIf Not GaussPointValues Is Nothing Then
                    _ActiveThing = FieldValueThingActive.ActiveGaussPoints
                End If
            End If
            Return _ActiveThing
        End Get
        Set(ByVal value As Integer)
            If _ActiveThing <> value Then
                ViewChanges = True
            End If
            _ActiveThing = value
        End Set
    End Property
    ''' <summary>
    ''' Passes each present store's automatic maximum and minimum to the summary collection under
    ''' theFieldValue and that store's kind. Element and Gauss point entries are written at index 1.
    ''' </summary>
    Public Sub UpdateSummary(ByVal fieldValuesSummary As FieldValueCollection, ByVal theFieldValue As FieldValueType)
        If Not NodeValues Is Nothing Then
            fieldValuesSummary.NodeValue(theFieldValue, FieldValueThingActive.ActiveNode) = NodeValues.MaxAndMin.AutoMax
            fieldValuesSummary.NodeValue(theFieldValue, FieldValueThingActive.ActiveNode) = NodeValues.MaxAndMin.AutoMin
        End If
        If Not ElementValues Is Nothing Then
            fieldValuesSummary.ElementValue(theFieldValue, FieldValueThingActive.ActiveElement, 1) = ElementValues.MaxAndMin.AutoMax
            fieldValuesSummary.ElementValue(theFieldValue, FieldValueThingActive.ActiveElement, 1) = ElementValues.MaxAndMin.AutoMin
        End If
        If Not GaussPointValues Is Nothing Then
            fieldValuesSummary.GaussPointValue(theFieldValue, FieldValueThingActive.ActiveGaussPoints, 1) = GaussPointValues.MaxAndMin.AutoMax
            fieldValuesSummary.GaussPointValue(theFieldValue, FieldValueThingActive.ActiveGaussPoints, 1) = GaussPointValues.MaxAndMin.AutoMin
        End If
    End Sub
    ''' <summary>
    ''' Delegates to the Gauss point store, which must already exist.
    ''' </summary>
    Public Sub RenderGaussPoints( _
   ByVal model As ModelData, _
   ByRef Display As ViewSettings, _
   ByVal xnaDevice As GraphicsDevice, _
   ByRef effect As BasicEffect, _
   ByVal gaussPointInfo As Dictionary(Of Integer, GaussPointInfoOneElement), _
   ByVal sourceOfMinAndMax As FieldValueCollection)
        GaussPointValues.Render(model, Display, xnaDevice, effect, gaussPointInfo, sourceOfMinAndMax)
    End Sub
    ''' <summary>
    ''' Clears this object's flag and the active store's MaxAndMin flag, so the next
    ''' DoesItNeedToRenderGraphics call returns False until something changes.
    ''' </summary>
    Public Sub RenderGraphicsFake()
        ViewChanges = False
        Select Case ActiveThing
            Case FieldValueThingActive.ActiveNode
                NodeValues.MaxAndMin.ViewChanges = False
            Case FieldValueThingActive.ActiveElement
                ElementValues.MaxAndMin.ViewChanges = False
            Case FieldValueThingActive.ActiveGaussPoints
                GaussPointValues.MaxAndMin.ViewChanges = False
        End Select
    End Sub
    ''' <summary>
    ''' Returns True if ActiveThing changed since the last clear or if the active store's limits
    ''' report a change.
    ''' </summary>
    Public Function DoesItNeedToRenderGraphics() As Boolean
        If ViewChanges Then
            Return True
        End If
        Select Case ActiveThing
            Case FieldValueThingActive.ActiveNode
                Return NodeValues.MaxAndMin.ViewChanges
            Case FieldValueThingActive.ActiveElement
                Return ElementValues.MaxAndMin.ViewChanges
            Case FieldValueThingActive.ActiveGaussPoints
                Return GaussPointValues.MaxAndMin.ViewChanges
        End Select
    End Function
    ''' <summary>
    ''' Concatenates the node and element comparison texts. If this object has a store that the
    ''' trial object lacks, it appends an "absent" note instead. isModeShape reaches only the node
    ''' comparison, and the Gauss point store is not compared.
    ''' </summary>
    Public Function CompareSolution(ByVal trialFieldValue As FieldValueClass, ByVal leadingText As String, ByVal maxAbsVal As Double, ByVal isModeShape As Boolean) As String
        Dim tmp As String
        If Not NodeValues Is Nothing Then
            If Not trialFieldValue.NodeValues Is Nothing Then
                tmp += NodeValues.CompareSolution(trialFieldValue.NodeValues, leadingText, maxAbsVal, isModeShape)
            Else
                tmp += leadingText & "Node values absent "
            End If
        End If
        If Not ElementValues Is Nothing Then
            If Not trialFieldValue.ElementValues Is Nothing Then
                tmp += ElementValues.CompareSolution(trialFieldValue.ElementValues, leadingText, maxAbsVal)
            Else
                tmp += leadingText & "Element values absent "
            End If
        End If
        CompareSolution = tmp
    End Function
    ''' <summary>
    ''' Afterwards ElementValue reads return the absent value and NumberOfElements counts only Gauss
    ''' points.
    ''' </summary>
    Sub DeleteElementValues()
        ElementValues = Nothing
    End Sub
    Sub StoreExpandedState(ByVal isExpanded As Boolean)
        ManagerNodeExpanded = isExpanded
    End Sub
    ''' <summary>
    ''' Chooses element or node values from table.Options.ElementValues. When the chosen store is
    ''' missing, it fills the column with the absent value for NumberOfAnyNodes rows; row = iNode +
    ''' startRow - 1, so with startRow 10, node 1 lands in row 10.
    ''' </summary>
    Sub FillTable(ByVal table As TableData, ByVal columnNo As Integer, ByVal startRow As Integer)
        Dim iNode As Integer
        If table.Options.ElementValues Then
            If Not ElementValues Is Nothing Then
                ElementValues.FillTable(table, columnNo, startRow)
            Else
                For iNode = 1 To table.Options.NumberOfAnyNodes
                    table.ValueAt(iNode + startRow - 1, columnNo) = 1.0633823966279327E+37
                Next
            End If
        Else
            If Not NodeValues Is Nothing Then
                NodeValues.FillTable(table, columnNo, startRow)
            Else
                For iNode = 1 To table.Options.NumberOfAnyNodes
                    table.ValueAt(iNode + startRow - 1, columnNo) = 1.0633823966279327E+37
                Next
            End If
        End If
    End Sub
End Class
Class GaussPointInfoOneElement
    Private _Count As Integer
    Public ReadOnly Property Count As Integer
        Get
            Return _Count
        End Get
    End Property
    ''' <summary>
    ''' Upper bound 27 gives slots 0 through 27, so a gpNo above 27 throws IndexOutOfRangeException.
    ''' </summary>
    Private _X(27) As Double
    Private _Y(27) As Double
    Private _Z(27) As Double
    ''' <summary>
    ''' Clone produces separate arrays, so later writes to the copy leave the original unchanged.
    ''' </summary>
    Public Function DeepCopy() As GaussPointInfoOneElement
        Dim theCopy As New GaussPointInfoOneElement
        theCopy._Count = _Count
        theCopy._X = _X.Clone
        theCopy._Y = _Y.Clone
        theCopy._Z = _Z.Clone()
        Return theCopy
    End Function

    ''' <summary>
    ''' Count tracks the highest gpNo written on any axis; for example, writing X(3) and then Y(8)
    ''' makes Count 8.
    ''' </summary>
    Default Public Property X(ByVal gpNo As Integer) As Double
        Get
            Return _X(gpNo)
        End Get
        Set(ByVal value As Double)
            _X(gpNo) = value
            _Count = Math.Max(_Count, gpNo)
        End Set
    End Property
    Public Property Y(ByVal gpNo As Integer) As Double
        Get
            Return _Y(gpNo)
        End Get
        Set(ByVal value As Double)
            _Y(gpNo) = value
            _Count = Math.Max(_Count, gpNo)
        End Set
    End Property
    Public Property Z(ByVal gpNo As Integer) As Double
        Get
            Return _Z(gpNo)
        End Get
        Set(ByVal value As Double)
            _Z(gpNo) = value
            _Count = Math.Max(_Count, gpNo)
        End Set
    End Property
End Class
