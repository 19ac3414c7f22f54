' Defines model properties that are bound to selections (voltage, temperature, a thermal reference
' temperature and tension per length), plus a table definition and the list that holds tables.
' Each property class implements ISelectionProperty. It is built from arguments or from a LIML XML
' element, edited through a dialog or input box, shown as a manager tree node and written back to
' LIML. When asked, it pushes its value into an ISolvable as loads or constraints. Voltage and
' temperature look up their nodes from a named selection every time they apply or render; the
' other two hold one number and no selection. Each class keeps a nested Manager flag: an accepted
' edit sets it and rebuilding the tree node clears it, and DoesItNeedToRefreshManager reports it
' to the caller. Tables hold only their options and, after a solve, write model data to a CSV file
' when a file name is set.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

''' <summary>
''' Holds one scalar value tied to one named selection and imposes it as a fixed voltage constraint
''' on each node of that selection. The load methods and the time-based constraint method are empty,
''' so only ApplyConstraints ever reaches the equations. NamedSelection can be Nothing, either when
''' built that way or after the selection is deleted.
''' </summary>
Friend Class spVoltage
    Implements ISelectionProperty
    ''' <summary>
    ''' Set by EditUI after an accepted edit and cleared by ManagerTreeNode.
    ''' DoesItNeedToRefreshManager returns it, so a true value means the tree node is out of date.
    ''' </summary>
    Private ViewChanges As ViewNotificationType
    ''' <summary>
    ''' Every constructor assigns a LoadScalar, and EditUI and DeepCopy replace it with a new one
    ''' rather than changing the existing object.
    ''' </summary>
    Private ScalarValue As LoadScalar
    Private NamedSelection As INamedSelection
    ''' <summary>
    ''' Written by StoreExpandedState and reapplied in ManagerTreeNode, so a rebuilt tree shows this
    ''' node open again if it was open before.
    ''' </summary>
    Private ManagerNodeExpanded As Boolean

Public Sub New(ByVal namedSelection As INamedSelection)
    Me.ScalarValue = New LoadScalar
    Me.NamedSelection = namedSelection
End Sub

''' <summary>
''' Reads the element the iterator points at. The "selection" attribute is resolved by name against
''' the given collection, and LoadScalar parses its own data under "value". These names mirror
''' WriteLimlFile and must change together with it.
''' </summary>
Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
    Dim nameval As String
    nameval = xpiter.Current.GetAttribute("selection", "")
    Me.NamedSelection = namedSelections.GetByName(nameval)
    Me.ScalarValue = New LoadScalar(xpiter, "value")
End Sub


Public Sub New(ByVal value As Double, ByVal namedSelection As INamedSelection) 'constructor
    Me.NamedSelection = namedSelection
    Me.ScalarValue = New LoadScalar(value)
End Sub

Public Sub ApplyConstraints(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable) Implements Lisa8.ISelectionProperty.ApplyConstraints
    ' Only the timeless value is used. The node list is fetched fresh from NodesInSelection on
    ' each call, so changing the selection's contents between solves changes which nodes are
    ' constrained.
    For Each nd As Integer In model.NamedSelections.NodesInSelection(model, False, True, Me.NamedSelection)
        equations.ApplyConstraint(nd, PointLoadType.Voltage, Me.ScalarValue.getValueTimeless)
    Next
End Sub

''' <summary>
''' No time-dependent constraint is applied, and both load methods below are also empty, so a
''' voltage never enters the equations as a load.
''' </summary>
Public Sub ApplyConstraintsAtTime(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal time As Double) Implements Lisa8.ISelectionProperty.ApplyConstraintsAtTime
End Sub

Public Sub ApplyLoads(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double) Implements Lisa8.ISelectionProperty.ApplyLoads

End Sub

Public Sub ApplyLoadsAtTime(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double) Implements Lisa8.ISelectionProperty.ApplyLoadsAtTime

End Sub

''' <summary>
''' Starts from the single-argument constructor with Nothing, then overwrites every field. The copy
''' therefore gets its own LoadScalar, and the selection is copied with CopyOfMe only when one is
''' present; otherwise it stays Nothing.
''' </summary>
Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy 'copies the data of type spVoltage
    Dim v As New spVoltage(Nothing)
    v.ViewChanges = Me.ViewChanges
    v.ScalarValue = Me.ScalarValue.DeepCopy
    If Me.NamedSelection IsNot Nothing Then v.NamedSelection = Me.NamedSelection.CopyOfMe
    v.ManagerNodeExpanded = Me.ManagerNodeExpanded
    Return v
End Function

''' <summary>
''' DefaultName is the text shown to the user, while TypeName is the XML element name. Both are
''' "voltage" here, but the other classes in this file use different strings for each, so the two
''' should not be merged.
''' </summary>
Public ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
    Get
        Return spVoltage.DefaultNameShared
    End Get
End Property

Public Shared ReadOnly Property DefaultNameShared() As String
    Get
        Return "voltage"
    End Get
End Property

Public Shared ReadOnly Property TypeName() As String
    Get
        Return "voltage"
    End Get
End Property

Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
    Return Me.ViewChanges.Manager
End Function

Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
    ' The combo box offers only the selection types from AllowedSelectionTypes. The load controls
    ' come from the current LoadScalar, so the dialog opens with today's value. The Using block
    ' disposes the form on both the OK and the cancel path.
    Using frm As New frmSelectionPropertyEditor
    frm.Text = Me.DefaultName
    namedSelections.PopulateComboBox(frm.cboNS, Me.NamedSelection, spVoltage.AllowedSelectionTypes)
    frm.SetLoadComponents(Me.ScalarValue.UiEditControls(allowTimeDependence, False, ""), allowTimeDependence)

    ' On OK, the selection and a freshly built LoadScalar replace the old ones, and the Manager
    ' flag asks for a tree rebuild. On cancel nothing changes and False is returned.
    If frm.ShowDialog = DialogResult.OK Then
        Me.ViewChanges.Manager = True
        Me.NamedSelection = CType(frm.cboNS.SelectedItem, NamedSelectionProvider).GetIt
        Me.ScalarValue = New Lisa8.LoadScalar(frm.LoadControls)
        Return True
    Else : Return False
    End If
    End Using
End Function

Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
    Return False
End Function

Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal NamedSelections As NamedSelectionCollection, ByVal model As Lisa8.ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
    ' The operations object links the node back to its container and to this property, so commands
    ' on the node act on this instance.
    Dim localTypeName As String = DefaultName
    Dim LoadNode As New ManagerCustomTreeNode(localTypeName, New SelectionPropertyOperations(container, Me, allowTimeDependence, NamedSelections))
    If Me.NamedSelection IsNot Nothing Then
        LoadNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, NamedSelections))
    End If
    ' Marks the node when the held selection's type is not among the allowed ones, or when the
    ' model's current analysis type does not permit a voltage.
    CommonCode.SelectionPropertyTypeErrorCheck(LoadNode, spVoltage.AllowedSelectionTypes, Me.NamedSelection, spVoltage.ValidityAnalysisType(model.AnalysisType))

    If Me.ManagerNodeExpanded Then LoadNode.Expand()

    ' Clearing the flag after building the node records that the manager view now matches this
    ' property.
    Me.ViewChanges.Manager = False
    Return LoadNode
End Function

''' <summary>
''' Gets NamedSelection Name as String
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
Public ReadOnly Property NsName() As String
    Get
        If Me.NamedSelection Is Nothing Then
            Return ""
        Else : Return Me.NamedSelection.Name
        End If
    End Get
End Property

Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
End Sub

Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
    ' Only the v8 format writes anything; any other version produces no element at all. The output
    ' is a voltage element whose selection attribute is the name, or empty when there is no
    ' selection, with the value written by LoadScalar under "value".
    Select Case fileFormatVersion
        Case LimlFormatVersion.v8
            Writer.WriteStartElement(spVoltage.TypeName)
            Writer.WriteAttributeString("selection", "", Me.NsName)
            Me.ScalarValue.WriteLimlFile(Writer, "value")
            Writer.WriteEndElement()
        Case Else
    End Select
End Sub


Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As Lisa8.INamedSelection) Implements Lisa8.ISelectionProperty.NamedSelectionWasDeleted
    ' Compares by reference, so only the exact instance held here is cleared; a different object
    ' with the same name is left in place.
    If Me.NamedSelection Is deletedNamedSelection Then Me.NamedSelection = Nothing
End Sub

Public Function HasNamedSelection(ByVal namedSelection As Lisa8.INamedSelection) As Boolean Implements ISelectionProperty.HasNamedSelection
    ' Uses the same reference comparison as NamedSelectionWasDeleted, so a copy made with CopyOfMe
    ' is matched only when it is the same object.
    Return namedSelection Is Me.NamedSelection
End Function

''' <summary>
''' Combines three selection-type flags with a bitwise Or; SelectionPropertyTypeErrorCheck and the
''' combo box use the result as a mask.
''' </summary>
Public Shared Function AllowedSelectionTypes() As SelectionType
    Return SelectionType.Nodes Or SelectionType.Faces Or SelectionType.Elements
End Function

Public Function DoesItNeedToRenderGraphics() As Boolean Implements ISelectionProperty.DoesItNeedToRenderGraphics
    Return True
End Function

Public Sub Render(ByRef Display As Lisa8.ViewSettings, ByVal model As Lisa8.ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements Lisa8.ISelectionProperty.Render
    ' Draws markers from CommonCode.VertexBufferCircles as a line list, but only when loads are
    ' shown. Lighting is switched off for the lines and back on afterwards, so later drawing sees
    ' lighting enabled. Time and isActive are ignored.
    If Display.ShowLoads Then
        effect.LightingEnabled = False
        Direct3D.RenderAVertexBuffer(xnaDevice, effect, CommonCode.VertexBufferCircles(Display, model, xnaDevice, NamedSelection), PrimitiveType.LineList, False)
        effect.LightingEnabled = True
    End If
End Sub

Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements Lisa8.ISelectionProperty.CanWriteLimlLoads
    Get
        Return True
    End Get
End Property

''' <summary>
''' Determines if this type of load/property/element is allowed with the current analysis type
''' </summary>
''' <param name="analysisType"></param>
''' <returns></returns>
''' <remarks></remarks>
Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
    ' Or on Booleans evaluates every comparison; the result is true only for the DC current 3D and
    ' the two electrostatic analysis types.
    Return analysisType = ModelDataBase.AnalysisTypeType.DCCurrent3D Or analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic3D Or analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic2D
End Function

''' <summary>
''' Allows the selection manager tree view to retain "expanded" and "collapsed" status of various nodes
''' </summary>
''' <param name="isExpanded"></param>
''' <remarks></remarks>
Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements Lisa8.ISelectionProperty.StoreExpandedState
    Me.ManagerNodeExpanded = isExpanded
End Sub

''' <summary>
''' Holds a single flag. Each class in this file declares its own nested copy, so the types are not
''' interchangeable between classes.
''' </summary>
Public Structure ViewNotificationType
    Public Manager As Boolean
End Structure

End Class

''' <summary>
''' Holds one reference temperature with no named selection. It is not rendered, reports that it
''' cannot be written as a LIML load, and IsUnique returns True for it.
''' </summary>
Friend Class spThermalStrain
    Implements ISelectionProperty
    Private ViewChanges As ViewNotificationType
    ''' <summary>
    ''' Written by the constructors and by EditUI, and read through ReferenceTemperature and by
    ''' ApplyLoads.
    ''' </summary>
    Private _ReferenceTemperature As Double

    Public Sub New()

    End Sub

    Public Sub New(ByVal referenceTemperature As Double)
        Me._ReferenceTemperature = referenceTemperature
    End Sub

    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        ' Parses the "referencetemperature" attribute with valdbl; WriteLimlFile writes the same
        ' attribute using CStr.
        Me._ReferenceTemperature = valdbl(xpiter.Current.GetAttribute("referencetemperature", ""))
    End Sub

    Public Sub ApplyConstraints(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable) Implements Lisa8.ISelectionProperty.ApplyConstraints
    End Sub

    Public Sub ApplyConstraintsAtTime(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal time As Double) Implements Lisa8.ISelectionProperty.ApplyConstraintsAtTime
    End Sub

    ''' <summary>
    ''' model and nodalTemperatures are ignored. The same value is passed on every call for
    ''' whichever load case is given, with no selection involved.
    ''' </summary>
    Public Sub ApplyLoads(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double) Implements Lisa8.ISelectionProperty.ApplyLoads
        'apply the load to node 1
        equations.ApplyLoad(1, PointLoadType.MaxTypes, Me._ReferenceTemperature, loadCaseId)
    End Sub

    Public Sub ApplyLoadsAtTime(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double) Implements Lisa8.ISelectionProperty.ApplyLoadsAtTime
    End Sub

    ''' <summary>
    ''' Copies only the reference temperature. The copy's Manager flag starts at its default value.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim myCopy As New spThermalStrain
        myCopy._ReferenceTemperature = Me._ReferenceTemperature
        Return myCopy
    End Function

    Public ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return spThermalStrain.DefaultNameShared
        End Get
    End Property

    ''' <summary>
    ''' The display name "thermal stress" has a space, but the XML element name in TypeName does
    ''' not, so a reader must match TypeName.
    ''' </summary>
    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "thermal stress"
        End Get
    End Property

    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "thermalstress"
        End Get
    End Property

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return Me.ViewChanges.Manager
    End Function

    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As Lisa8.NamedSelectionCollection) As Boolean Implements Lisa8.ISelectionProperty.EditUI
        ' InputBox returns an empty string both on cancel and on a blank entry. Either way the
        ' value stays unchanged and False is returned. Otherwise valdbl parses the text and the
        ' Manager flag is set.
        Dim rslt As String
        rslt = InputBox("Reference Temperature", Me.DefaultName, CStr(Me._ReferenceTemperature))
        If rslt <> "" Then
            Me._ReferenceTemperature = valdbl(rslt)
            Me.ViewChanges.Manager = True
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds a bare node: no selection child, no type check, and no expansion restore, since
    ''' StoreExpandedState stores nothing for this class.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As Lisa8.ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        Dim spNode As New ManagerCustomTreeNode(Me.DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections))
        Me.ViewChanges.Manager = False
        Return spNode
    End Function

    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
    End Sub

    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements Lisa8.ISelectionProperty.WriteLimlFile
        ' Only v8 writes an element, carrying just the reference temperature as an attribute;
        ' other versions write nothing.
        Select Case fileFormatVersion
            Case LimlFormatVersion.v8
                Writer.WriteStartElement(spThermalStrain.TypeName)
                Writer.WriteAttributeString("referencetemperature", "", CStr(Me._ReferenceTemperature))
                Writer.WriteEndElement()
            Case Else

        End Select
    End Sub

    Public Function IsUnique() As Boolean Implements Lisa8.ISelectionProperty.IsUnique
        Return True
    End Function

    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As Lisa8.INamedSelection) Implements Lisa8.ISelectionProperty.NamedSelectionWasDeleted
    End Sub

    Public Function HasNamedSelection(ByVal namedSelection As Lisa8.INamedSelection) As Boolean Implements Lisa8.ISelectionProperty.HasNamedSelection
        Return False 'specific to node applied BC Has no named selection
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements Lisa8.ISelectionProperty.DoesItNeedToRenderGraphics
        Return False
    End Function

    Public Sub Render(ByRef Display As Lisa8.ViewSettings, ByVal model As Lisa8.ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements Lisa8.ISelectionProperty.Render
    End Sub

    Public Function ReferenceTemperature() As Double
        Return Me._ReferenceTemperature
    End Function

    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements Lisa8.ISelectionProperty.CanWriteLimlLoads
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Determines if this type of load/property/element is allowed with the current analysis type
    ''' </summary>
    ''' <param name="analysisType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        ' True for six of the listed analysis types; each comparison is evaluated because Or does
        ' not short-circuit.
        Return analysisType = ModelDataBase.AnalysisTypeType.Static2D Or analysisType = ModelDataBase.AnalysisTypeType.Static3D Or analysisType = ModelDataBase.AnalysisTypeType.StaticAxi Or analysisType = ModelDataBase.AnalysisTypeType.BucklingBeam2D Or analysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 Or analysisType = ModelDataBase.AnalysisTypeType.MaxCode
    End Function

    ''' <summary>
    ''' Allows the selection manager tree view to retain "expanded" and "collapsed" status of various nodes
    ''' </summary>
    ''' <param name="isExpanded"></param>
    ''' <remarks></remarks>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements Lisa8.ISelectionProperty.StoreExpandedState
    End Sub

    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure

End Class

''' <summary>
''' Holds one tension value with no named selection. All apply methods are empty, so its value
''' reaches other code only through Value.
''' </summary>
Friend Class spTensionPerLength
    Implements ISelectionProperty
    Private ViewChanges As ViewNotificationType
    ''' <summary>
    ''' Set by the constructors and by EditUI; Value returns it unchanged.
    ''' </summary>
    Private TensionPerLength As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal tensionperlength As Double)
        Me.TensionPerLength = tensionperlength
    End Sub

    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        ' Parses the "tensionperlength" attribute, which WriteLimlFile writes with CStr.
        Me.TensionPerLength = CommonCode.valdbl(xpiter.Current.GetAttribute("tensionperlength", ""))
    End Sub

    Public Sub ApplyConstraints(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable) Implements Lisa8.ISelectionProperty.ApplyConstraints
        'no action
    End Sub

    Public Sub ApplyConstraintsAtTime(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal time As Double) Implements Lisa8.ISelectionProperty.ApplyConstraintsAtTime

    End Sub

    Public Sub ApplyLoads(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double) Implements Lisa8.ISelectionProperty.ApplyLoads

    End Sub

    Public Sub ApplyLoadsAtTime(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double) Implements Lisa8.ISelectionProperty.ApplyLoadsAtTime

    End Sub

    ''' <summary>
    ''' Copies only the tension value into a new instance; the Manager flag in the copy starts at
    ''' its default.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy
        Dim myGravity As New spTensionPerLength
        myGravity.TensionPerLength = Me.TensionPerLength
        Return myGravity
    End Function

    Public ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return spTensionPerLength.DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "tension per length"
        End Get
    End Property


    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "tensionperlength"
        End Get
    End Property

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return Me.ViewChanges.Manager
    End Function

    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As Lisa8.NamedSelectionCollection) As Boolean Implements Lisa8.ISelectionProperty.EditUI
        Dim rslt As String
        ' A cancelled or blank InputBox gives an empty string, which keeps the old value and
        ' returns False. Any other text is parsed by CommonCode.valdbl and flags the manager for a
        ' rebuild.
        rslt = InputBox("Tension per length", Me.DefaultName, CStr(Me.TensionPerLength))
        If rslt <> "" Then
            Me.TensionPerLength = CommonCode.valdbl(rslt)
            Me.ViewChanges.Manager = True
            Return True
        Else
            Return False
        End If
    End Function

    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal NamedSelections As NamedSelectionCollection, ByVal model As Lisa8.ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        ' Builds a bare node with no children and no validity check, then clears the Manager flag.
        Dim spNode As New ManagerCustomTreeNode(Me.DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, NamedSelections))
        Me.ViewChanges.Manager = False
        Return spNode
    End Function

    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
    End Sub

    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements Lisa8.ISelectionProperty.WriteLimlFile
        ' Only v8 produces an element with the single attribute; other versions write nothing.
        Select Case fileFormatVersion
            Case LimlFormatVersion.v8
                Writer.WriteStartElement(spTensionPerLength.TypeName)
                Writer.WriteAttributeString("tensionperlength", "", CStr(Me.TensionPerLength))
                Writer.WriteEndElement()

            Case Else

        End Select
    End Sub

    Public Function IsUnique() As Boolean Implements Lisa8.ISelectionProperty.IsUnique
        Return True
    End Function

    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As Lisa8.INamedSelection) Implements Lisa8.ISelectionProperty.NamedSelectionWasDeleted
    End Sub

    Public Function HasNamedSelection(ByVal namedSelection As Lisa8.INamedSelection) As Boolean Implements Lisa8.ISelectionProperty.HasNamedSelection
        Return False
    End Function

    Public Function DoesItNeedToRenderGraphics() As Boolean Implements Lisa8.ISelectionProperty.DoesItNeedToRenderGraphics
        Return False
    End Function

    Public Sub Render(ByRef Display As Lisa8.ViewSettings, ByVal model As Lisa8.ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements Lisa8.ISelectionProperty.Render

    End Sub

    ''' <summary>
    ''' Exposes the stored tension to callers, since none of the ISelectionProperty apply methods
    ''' use it.
    ''' </summary>
    Public Function Value() As Double
        Return Me.TensionPerLength
    End Function

    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements Lisa8.ISelectionProperty.CanWriteLimlLoads
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Determines if this type of load/property/element is allowed with the current analysis type
    ''' </summary>
    ''' <param name="analysisType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        ' This property is valid only for the Helmholtz membrane analysis type.
        Return analysisType = ModelDataBase.AnalysisTypeType.HelmholtzMembrane
    End Function

    ''' <summary>
    ''' Allows the selection manager tree view to retain "expanded" and "collapsed" status of various nodes
    ''' </summary>
    ''' <param name="isExpanded"></param>
    ''' <remarks></remarks>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements Lisa8.ISelectionProperty.StoreExpandedState
    End Sub

    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure

End Class

''' <summary>
''' Applies a scalar temperature to the nodes of one named selection, either as a load or as a
''' constraint, and either timelessly or at a given time. It acts only while the time lies within
''' StartTime to EndTime, bounds included. A window from 0 to positive infinity means the
''' temperature applies at all times.
''' </summary>
Friend Class spTemperature
    Implements ISelectionProperty
    Private ViewChanges As ViewNotificationType
    ''' <summary>
    ''' Together with EndTime, sets the inclusive time window checked by ApplyLoadsAtTime,
    ''' ApplyConstraintsAtTime and Render, and passed to ShowGraph.
    ''' </summary>
    Private StartTime As Double
    Private EndTime As Double
    Private ScalarValue As LoadScalar
    Private NamedSelection As INamedSelection
    Private ManagerNodeExpanded As Boolean

    Public Sub New(ByVal namedSelection As INamedSelection)
        Me.ScalarValue = New LoadScalar
        Me.NamedSelection = namedSelection
        ' Sets the window to 0 through positive infinity, so a new temperature applies at all
        ' times until it is edited.
        ApplyToAllTimes = True
    End Sub

    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal namedSelections As NamedSelectionCollection)
        Dim nmslct As String
        nmslct = xpiter.Current.GetAttribute("selection", "")
        Me.NamedSelection = namedSelections.GetByName(nmslct)
        ' A missing or empty starttime attribute means all times. Otherwise both bounds are
        ' parsed. WriteLimlFile leaves out both attributes exactly when the window is all times,
        ' so a save and reload keeps the window.
        If xpiter.Current.GetAttribute("starttime", "") = "" Then
            Me.ApplyToAllTimes = True
        Else
            Me.StartTime = valdbl(xpiter.Current.GetAttribute("starttime", ""))
            Me.EndTime = valdbl(xpiter.Current.GetAttribute("endtime", ""))
        End If
        Me.ScalarValue = New LoadScalar(xpiter, "value")
    End Sub

    ''' <summary>
    ''' Derives the window from the smallest and largest step numbers among the dictionary keys,
    ''' scaled by the step size, and hands the whole dictionary to LoadScalar.
    ''' </summary>
    Public Sub New(ByVal timeStepList As Dictionary(Of Integer, Double), ByVal timestepsize As Double, ByVal namedSelection As INamedSelection) 'constuctor

        Me.NamedSelection = namedSelection
        Dim maxloadstep As Integer = 0
        Dim minloadstep As Integer = Integer.MaxValue
        For Each lds As Integer In timeStepList.Keys
            minloadstep = Math.Min(minloadstep, lds)
            maxloadstep = Math.Max(maxloadstep, lds)
        Next
        ' A single nonzero step gives a window one step wide, centred on that step. For example,
        ' keys {3} with a step size of 0.5 give a start of max(1.5 - 0.25, 0) = 1.25 and an end of
        ' 1.5 + 0.25 = 1.75.
        If minloadstep = maxloadstep And maxloadstep <> 0 Then
            Me.StartTime = Math.Max(minloadstep * timestepsize - timestepsize / 2, 0.0)
            Me.EndTime = minloadstep * timestepsize + timestepsize / 2
        Else
            ' Otherwise the window runs from the first step to the last step. For example, keys
            ' {2, 5} with a step size of 0.1 give 0.2 to 0.5. A lone key 0 also lands here, giving
            ' 0 to 0. With an empty dictionary, the minimum stays Integer.MaxValue and the maximum
            ' stays 0.
            Me.StartTime = minloadstep * timestepsize
            Me.EndTime = maxloadstep * timestepsize
        End If
        Me.ScalarValue = New LoadScalar(timeStepList, timestepsize, True)
    End Sub

    ''' <summary>
    ''' Builds a two-entry table under keys 0 and 1, holding the initial and the ongoing
    ''' temperature. startTime goes to LoadScalar in the position the step-list constructor uses for
    ''' the step size, while the window here stays all times.
    ''' </summary>
    Public Sub New(ByVal initialTemperature As Double, ByVal ongoingTemperature As Double, ByVal startTime As Double, ByVal namedSelection As INamedSelection)
        Me.NamedSelection = namedSelection
        Me.ApplyToAllTimes = True
        Dim vbls As New System.Collections.Generic.Dictionary(Of Integer, Double)
        vbls(0) = initialTemperature
        vbls(1) = ongoingTemperature
        Me.ScalarValue = New LoadScalar(vbls, startTime, True)
    End Sub

    Public Sub New(ByVal temperature As Double, ByVal namedSelection As INamedSelection)
        Me.ScalarValue = New LoadScalar(temperature)
        Me.ApplyToAllTimes = True
        Me.NamedSelection = namedSelection
    End Sub

    ''' <summary>
    ''' The getter is true only when StartTime is exactly 0 and EndTime is positive infinity, so a
    ''' large but finite end time counts as a limited window. The setter always resets the window to
    ''' 0 through infinity, and every assignment in this class passes True.
    ''' </summary>
    Private Property ApplyToAllTimes() As Boolean
        Get
            Return Me.StartTime = 0 And [Double].IsPositiveInfinity(Me.EndTime)
        End Get
        Set(ByVal value As Boolean)
            Me.StartTime = 0
            Me.EndTime = Double.PositiveInfinity
        End Set
    End Property


    ''' <summary>
    ''' Copies the window fields directly, so a limited window survives the copy, and gives the copy
    ''' its own LoadScalar and, when present, a copy of the selection.
    ''' </summary>
    Public Function DeepCopy() As ISelectionProperty Implements ISelectionProperty.DeepCopy 'copies the data of type spTemperature
        Dim v As New spTemperature(Nothing)
        v.ViewChanges = Me.ViewChanges
        v.ScalarValue = Me.ScalarValue.DeepCopy
        v.StartTime = Me.StartTime
        v.EndTime = Me.EndTime
        If Me.NamedSelection IsNot Nothing Then v.NamedSelection = Me.NamedSelection.CopyOfMe
        v.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return v
    End Function

    ''' <summary>
    ''' Writes the element under TypeName, "temperature2", which differs from the display name. The
    ''' start and end attributes are added only for a limited window, matching the check in the XML
    ''' constructor.
    ''' </summary>
    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion) Implements ISelectionProperty.WriteLimlFile
        Select Case fileFormatVersion
            Case LimlFormatVersion.v8
                Writer.WriteStartElement(TypeName)
                Writer.WriteAttributeString("selection", "", Me.NsName)
                If Not Me.ApplyToAllTimes Then
                    Writer.WriteAttributeString("starttime", "", CStr(Me.StartTime))
                    Writer.WriteAttributeString("endtime", "", CStr(Me.EndTime))
                End If
                Me.ScalarValue.WriteLimlFile(Writer, "value")
                Writer.WriteEndElement()
            Case Else
        End Select
    End Sub

    Public Sub ApplyLoads(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double) Implements Lisa8.ISelectionProperty.ApplyLoads
        ' Applies only when the window is all times and LoadScalar has a timeless value. A
        ' temperature limited in time adds nothing here and acts only through the AtTime methods.
        If Me.ApplyToAllTimes And Me.ScalarValue.HasValueTimeless Then
            For Each nd As Integer In model.NamedSelections.NodesInSelection(model, False, True, Me.NamedSelection)
                equations.ApplyLoad(nd, PointLoadType.Temperature, Me.ScalarValue.getValueTimeless, loadCaseId)
            Next
        End If
    End Sub

    Public Sub ApplyLoadsAtTime(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal time As Double, ByVal nodalTemperatures() As Double) Implements Lisa8.ISelectionProperty.ApplyLoadsAtTime
        ' The window check includes both bounds. The value at the given time is looked up once per
        ' node, and the load always goes to load case 1, whatever cases exist.
        If time >= Me.StartTime And time <= Me.EndTime And Me.ScalarValue.HasValueAtTime Then
            For Each nd As Integer In model.NamedSelections.NodesInSelection(model, False, True, Me.NamedSelection)
                equations.ApplyLoad(nd, PointLoadType.Temperature, Me.ScalarValue.getValueAtTime(time), 1)
            Next
        End If
    End Sub

    Public Sub ApplyConstraints(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable) Implements Lisa8.ISelectionProperty.ApplyConstraints
        ' Uses the same all-times test as ApplyLoads, but imposes the value as a fixed nodal
        ' temperature through ApplyIt instead of adding a load.
        If Me.ApplyToAllTimes And Me.ScalarValue.HasValueTimeless Then
            Me.ApplyIt(model, equations, Me.ScalarValue.getValueTimeless)
        End If
    End Sub

    Public Sub ApplyConstraintsAtTime(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal time As Double) Implements Lisa8.ISelectionProperty.ApplyConstraintsAtTime
        If time >= Me.StartTime And time <= Me.EndTime And Me.ScalarValue.HasValueAtTime Then
            Me.ApplyIt(model, equations, Me.ScalarValue.getValueAtTime(time))
        End If
    End Sub

    ''' <summary>
    ''' Shared by both constraint methods. It fetches the selection's nodes again on each call and
    ''' constrains each one to the same value.
    ''' </summary>
    Private Sub ApplyIt(ByVal model As Lisa8.ModelData, ByVal equations As Lisa8.ISolvable, ByVal value As Double)
        For Each nd As Integer In model.NamedSelections.NodesInSelection(model, False, True, Me.NamedSelection)
            equations.ApplyConstraint(nd, PointLoadType.Temperature, value)
        Next
    End Sub

    Public Function ManagerTreeNode(ByVal container As SelectionPropertyCollection, ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection, ByVal model As Lisa8.ModelData) As System.Windows.Forms.TreeNode Implements ISelectionProperty.ManagerTreeNode
        ' Follows the same pattern as spVoltage: a selection child when one is set, a type and
        ' analysis validity check, the expansion state restored, then the Manager flag cleared.
        Dim LoadNode As New ManagerCustomTreeNode(Me.DefaultName, New SelectionPropertyOperations(container, Me, allowTimeDependence, namedSelections), 22)
        If Me.NamedSelection IsNot Nothing Then
            LoadNode.Nodes.Add(NamedSelection.ManagerTreeNode(model, namedSelections))
        End If
        CommonCode.SelectionPropertyTypeErrorCheck(LoadNode, spTemperature.AllowedSelectionTypes, Me.NamedSelection, spTemperature.ValidityAnalysisType(model.AnalysisType))

        If Me.ManagerNodeExpanded Then LoadNode.Expand()

        Me.ViewChanges.Manager = False
        Return LoadNode
    End Function

    Public Function DoesItNeedToRefreshManager() As Boolean Implements ISelectionProperty.DoesItNeedToRefreshManager
        Return Me.ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Gets NamedSelection Name as String
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NsName() As String
        Get
            If Me.NamedSelection Is Nothing Then
                Return ""
            Else
                Return Me.NamedSelection.Name
            End If
        End Get
    End Property

    Public ReadOnly Property DefaultName() As String Implements ISelectionProperty.DefaultName
        Get
            Return spTemperature.DefaultNameShared
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNameShared() As String
        Get
            Return "temperature"
        End Get
    End Property

    ''' <summary>
    ''' The XML element name "temperature2" is what the reader must match; DefaultNameShared gives
    ''' the text shown to the user.
    ''' </summary>
    Public Shared ReadOnly Property TypeName() As String
        Get
            Return "temperature2"
        End Get
    End Property
    Public Function EditUI(ByVal allowTimeDependence As Boolean, ByVal namedSelections As NamedSelectionCollection) As Boolean Implements ISelectionProperty.EditUI
        Using frm As New frmSelectionPropertyEditor
        frm.Text = Me.DefaultName
        namedSelections.PopulateComboBox(frm.cboNS, Me.NamedSelection, spTemperature.AllowedSelectionTypes)

        ' The time panel is shown when time dependence is allowed, and also whenever the window is
        ' already limited, so an existing window can still be seen and changed.
        If allowTimeDependence Or Me.ApplyToAllTimes = False Then
            frm.pnlTimeOptions.Visible = True
        End If
        If Me.ApplyToAllTimes Then
            frm.chkTimeless.Checked = True
        Else
            frm.chkTimeless.Checked = False
            frm.txtStart.Text = CStr(Me.StartTime)
            frm.txtEnd.Text = CStr(Me.EndTime)
        End If
        frm.SetLoadComponents(Me.ScalarValue.UiEditControls(allowTimeDependence, False, ""), allowTimeDependence)

        If frm.ShowDialog = DialogResult.OK Then
            Me.ViewChanges.Manager = True
            Me.NamedSelection = CType(frm.cboNS.SelectedItem, NamedSelectionProvider).GetIt
            ' Checking "timeless" resets the window to all times. Otherwise the start and end text
            ' boxes are parsed with valdbl, and their order is not checked here.
            If frm.chkTimeless.Checked Then
                Me.ApplyToAllTimes = True
            Else
                Me.StartTime = valdbl(frm.txtStart.Text)
                Me.EndTime = valdbl(frm.txtEnd.Text)
            End If
            Me.ScalarValue = New LoadScalar(frm.LoadControls)
            Return True
        Else : Return False
        End If
        End Using
    End Function

    Public Sub ShowGraph() Implements ISelectionProperty.ShowGraph
        ' Passes the current window to the graph; for an all-times temperature, EndTime is
        ' positive infinity.
        Me.ScalarValue.ShowGraph(Me.DefaultName, Me.StartTime, Me.EndTime)
    End Sub

    Public Function IsUnique() As Boolean Implements ISelectionProperty.IsUnique
        Return False
    End Function

    Public Sub NamedSelectionWasDeleted(ByVal deletedNamedSelection As Lisa8.INamedSelection) Implements Lisa8.ISelectionProperty.NamedSelectionWasDeleted
        If Me.NamedSelection Is deletedNamedSelection Then Me.NamedSelection = Nothing
    End Sub

    Public Function HasNamedSelection(ByVal namedSelection As Lisa8.INamedSelection) As Boolean Implements Lisa8.ISelectionProperty.HasNamedSelection
        Return namedSelection Is Me.NamedSelection
    End Function


    Public Shared Function AllowedSelectionTypes() As Lisa8.SelectionType
        'faces used for structural, elements used for thermal
        Return Lisa8.SelectionType.Nodes Or Lisa8.SelectionType.Faces Or Lisa8.SelectionType.Elements
    End Function


    Public Function DoesItNeedToRenderGraphics() As Boolean Implements Lisa8.ISelectionProperty.DoesItNeedToRenderGraphics
        Return True
    End Function

    ''' <summary>
    ''' Draws temperature labels at visible selected nodes only when loads are shown, this property
    ''' is active, the time is inside the window and LoadScalar has a value at that time.
    ''' </summary>
    Public Sub Render(ByRef Display As Lisa8.ViewSettings, ByVal model As Lisa8.ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean) Implements Lisa8.ISelectionProperty.Render
        If Display.ShowLoads = True Then
            If isActive Then
                If time >= Me.StartTime And time <= Me.EndTime Then
                    If Me.ScalarValue.HasValueAtTime Then
                        Dim vb As VertexBuffer
                        Dim points As New List(Of Vector3)
                        Dim values As New List(Of Double)
                        For Each nd As Integer In model.NamedSelections.NodesInSelection(model, False, True, Me.NamedSelection)
                            If model.NodeVisible(nd) Then 'Leave this on the BCs
                                ' The model's default indexer supplies the first coordinate
                                ' alongside YGlobal and ZGlobal; all three are narrowed to Single
                                ' for Vector3.
                                points.Add(New Vector3(CSng(model(nd, False)), CSng(model.YGlobal(nd, False)), CSng(model.ZGlobal(nd, False))))
                                ' Every point gets the same value, the temperature at this time,
                                ' since the value does not vary across nodes.
                                values.Add(Me.ScalarValue.getValueAtTime(time))
                            End If
                        Next
                        vb = Direct3D.VertexBufferTemperatures(Display, xnaDevice, points, values)
                        ' When VertexBufferTemperatures returns Nothing, nothing is drawn and the
                        ' effect state is left as it was.
                        If vb IsNot Nothing Then
                            effect.TextureEnabled = True
                            effect.VertexColorEnabled = False

                            ' A declaration is created for each draw and disposed right after it,
                            ' together with the vertex buffer, so nothing is kept between frames.
                            Dim basicVertexDeclaration As New VertexDeclaration(xnaDevice, VertexPositionNormalTexture.VertexElements)
                            xnaDevice.VertexDeclaration = basicVertexDeclaration
                            xnaDevice.Vertices(0).SetSource(vb, 0, basicVertexDeclaration.GetVertexStrideSize(0))
                            ' The vertex count is the buffer size divided by the stride.
                            ' VertexPositionNormalTexture uses 32 bytes per vertex, so a 960-byte
                            ' buffer gives 30 vertices, which a triangle list draws as 10
                            ' triangles.
                            effect.Texture = Direct3D.Tex_Font : Direct3D.DrawVertices(effect, PrimitiveType.TriangleList, 0, vb.SizeInBytes \ basicVertexDeclaration.GetVertexStrideSize(0))
                            basicVertexDeclaration.Dispose()
                            vb.Dispose()

                            ' Turns texturing off and vertex colour back on after drawing, so
                            ' later drawing does not inherit the texture setup.
                            effect.TextureEnabled = False
                            effect.VertexColorEnabled = True
                        End If

                    End If
                End If
            End If 'If isActive Then
        End If
    End Sub

    Public ReadOnly Property CanWriteLimlLoads() As Boolean Implements Lisa8.ISelectionProperty.CanWriteLimlLoads
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Determines if this type of load/property/element is allowed with the current analysis type
    ''' </summary>
    ''' <param name="analysisType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        ' True for eight listed analysis types, including the steady and transient thermal ones
        ' for which spThermalStrain is not valid.
        Return analysisType = ModelDataBase.AnalysisTypeType.Static2D Or analysisType = ModelDataBase.AnalysisTypeType.Static3D Or analysisType = ModelDataBase.AnalysisTypeType.StaticAxi Or analysisType = ModelDataBase.AnalysisTypeType.BucklingBeam2D Or analysisType = ModelDataBase.AnalysisTypeType.ThermalSteady3D Or analysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D Or analysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 Or analysisType = ModelDataBase.AnalysisTypeType.MaxCode
    End Function

    ''' <summary>
    ''' Allows the selection manager tree view to retain "expanded" and "collapsed" status of various nodes
    ''' </summary>
    ''' <param name="isExpanded"></param>
    ''' <remarks></remarks>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean) Implements Lisa8.ISelectionProperty.StoreExpandedState
        ' Stored here and reapplied by ManagerTreeNode on the next rebuild.
        Me.ManagerNodeExpanded = isExpanded
    End Sub

    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure

End Class
''' <summary>
''' Represents a (tabular) table and its options
''' </summary>
''' <remarks>A table is a variety of column name (currently node number) and fields</remarks>
Friend Class Table
    ''' <summary>
    ''' A table holds only its options. All other behaviour delegates to TableOptions, frmTable or
    ''' TableData.
    ''' </summary>
    Private Options As New TableOptions

    ''' <summary>
    ''' Gives the copy its own options object, so editing one table's options does not affect the
    ''' other.
    ''' </summary>
    Public Function DeepCopy() As Table
        Dim tbl As New Table
        'create a deep copy
        tbl.Options = Me.Options.DeepCopy
        Return tbl
    End Function

    Public Sub EditUI(ByVal model As ModelData)
        ' The options are replaced only when the dialog returns OK; on cancel the old options
        ' stay. Using disposes the form either way.
        Using frm As New frmTable
        frm.Setup(model, Me.Options)
        If frm.ShowDialog = DialogResult.OK Then
            Me.Options = frm.ReadOptionsFromForm
        End If
        End Using
    End Sub

    Public Function ManagerTreeNode(ByVal model As ModelData) As TreeNode
        ' Unlike the selection properties, this node has no children and clears no refresh flag.
        Dim LoadNode As New ManagerCustomTreeNode("Table", New TableOperations(model, Me), 25)
        Return LoadNode
    End Function

    ''' <summary>
    ''' Writes one table element around whatever TableOptions writes; ReadLimlFile expects to be
    ''' positioned on that same element.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement("table")
        Options.WriteLimlFile(Writer)
        Writer.WriteEndElement()

    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        Options.ReadLimlFile(xpiter)
    End Sub

    Public Sub SaveOnSolve(ByVal theProject As ProjectClass, ByVal model As ModelData)
        ' An empty file name turns saving off. Otherwise the model fills a new TableData built
        ' from these options, and the result goes to a CSV file at the path resolved by the
        ' project's UserPathify.
        If Me.Options.SaveOnSolveFileName <> "" Then
            Dim tblData As New TableData(Options)
            model.FillTable(tblData)
            tblData.ToCsvFile(theProject.UserPathify(Me.Options.SaveOnSolveFileName))
        End If
    End Sub
End Class
''' <summary>
''' List of tables
''' </summary>
''' <remarks></remarks>
Friend Class TableCollection
    ''' <summary>
    ''' Holds the tables in insertion order. Add is the only place in this class that adds items,
    ''' and nothing here removes them.
    ''' </summary>
    Private Items As New List(Of Table)
    ''' <summary>
    ''' Its Manager flag is set by Add and cleared by ManagerTreeNodes, which
    ''' DoesItNeedToRefreshManager reports.
    ''' </summary>
    Private ViewChanges As ViewInvalidation

    Public Function DeepCopy() As TableCollection
        Dim coll As New TableCollection
        For Each tbl As Table In Me.Items
            ' Each table is copied on its own, so the new collection shares no Table or
            ' TableOptions objects with this one.
            coll.Items.Add(tbl.DeepCopy)
        Next
        Return coll
    End Function

    Public Sub Add()
        Items.Add(New Table)
        ' Adding a table changes the tree, so the flag asks the manager to rebuild.
        Me.ViewChanges.Manager = True
    End Sub

    Public Function DoesItNeedToRefreshManager() As Boolean
        Return Me.ViewChanges.Manager
    End Function

    ''' <summary>
    ''' Returns one node for each table, in list order, and clears the flag because the caller is
    ''' rebuilding the tree from these nodes.
    ''' </summary>
    Public Function ManagerTreeNodes(ByVal model As ModelData) As List(Of TreeNode)
        Dim NewNode As TreeNode
        Dim rslt As New List(Of TreeNode)
        For Each lc As Table In Items
            NewNode = lc.ManagerTreeNode(model)
            rslt.Add(NewNode)
        Next
        Me.ViewChanges.Manager = False
        Return rslt
    End Function

    ''' <summary>
    ''' Writes the table elements one after another with no wrapping element; the caller supplies
    ''' the parent.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)
        For Each tbl As Table In Items
            tbl.WriteLimlFile(Writer)
        Next
    End Sub

    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator)
        ' Moves to the first "table" child only. That table's data is read into the first item, so
        ' at least one table must already be in Items, or Items(0) throws. Moving back to the
        ' parent afterwards leaves the iterator where the caller expects it.
        If xpiter.Current.MoveToChild("table", "") Then
            'only support one table right now
            Items(0).ReadLimlFile(xpiter)
            xpiter.Current.MoveToParent()
        End If
    End Sub

    ''' <summary>
    ''' Each table decides for itself whether to write a file, based on its own save file name.
    ''' </summary>
    Public Sub SaveOnSolve(ByVal theProject As ProjectClass, ByVal model As ModelData)
        For Each tbl As Table In Items
            tbl.SaveOnSolve(theProject, model)
        Next
    End Sub

End Class
