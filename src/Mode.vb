' Holds one eigen solution: a single EigenValue, a flag that says whether it is a buckling factor
' or an angular frequency, and a FieldValueCollection with the node and element values of the mode
' shape. Most members pass straight through to that collection, so Mode adds only the eigenvalue
' logic and the Manager refresh flag. Setting either eigenvalue property sets or clears IsBuckling
' and marks the tree node as changed, and ManagerTreeNode clears that mark when it rebuilds the
' node. Any getter for the kind that is not stored returns the constant 1.0633823966279327E+37,
' and RenderColorKey and ModeCollection compare values against it.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports System.Xml

Friend Class Mode
    Private FieldValues As New FieldValueCollection
    ''' <summary>
    ''' Stores either an angular frequency or a buckling factor, and IsBuckling says which, so a
    ''' mode never holds both at once.
    ''' </summary>
    Private EigenValue As Double
    Private IsBuckling As Boolean
    ''' <summary>
    ''' Raised whenever the eigenvalue changes, so DoesItNeedToRefreshManager reports true until
    ''' ManagerTreeNode rebuilds the node.
    ''' </summary>
    Private ViewChanges As ViewNotificationType
    Private ManagerNodeExpanded As Boolean

    Public Structure ViewNotificationType
        Public Manager As Boolean
    End Structure


    ''' <summary>
    ''' The two setters run in order, so the final state is IsBuckling = True with EigenValue equal
    ''' to the constant. A new mode therefore returns the constant from AngularFrequency, Frequency
    ''' and BucklingFactor alike until one of the setters is called.
    ''' </summary>
    Public Sub New()
        AngularFrequency = 1.0633823966279327E+37
        BucklingFactor = 1.0633823966279327E+37
        ViewChanges.Manager = True
    End Sub

    ''' <summary>
    ''' FieldValues is copied through its own DeepCopy, so later edits to the copy do not reach this
    ''' mode.
    ''' </summary>
    Public Function DeepCopy() As Mode
        Dim newDeepCopy As New Mode
        If Me.FieldValues IsNot Nothing Then
            newDeepCopy.FieldValues = Me.FieldValues.DeepCopy()
        End If
        newDeepCopy.EigenValue = Me.EigenValue
        newDeepCopy.IsBuckling = Me.IsBuckling
        newDeepCopy.ManagerNodeExpanded = ManagerNodeExpanded
        newDeepCopy.ViewChanges = ViewChanges 'Booleans are copyed by values.
        Return newDeepCopy
    End Function

    Public ReadOnly Property FieldValueTypes() As IEnumerable(Of FieldValueType)
        Get
            Return Me.FieldValues.FieldValueTypes()
        End Get
    End Property

    ''' <summary>
    ''' Default property, so callers write mode(type, nodeId) and the lookup goes straight to the
    ''' field value collection.
    ''' </summary>
    Default Public Property NodeFieldValue(ByVal fieldValue As FieldValueType, ByVal NodeID As Integer) As Double
        Get
            Return Me.FieldValues(fieldValue, NodeID)
        End Get
        Set(ByVal Value As Double)
            Me.FieldValues(fieldValue, NodeID) = Value
        End Set
    End Property
    Public Property ElementFieldValue(ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            Return Me.FieldValues.ElementValue(fieldValue, elemID, localNode)
        End Get
        Set(ByVal value As Double)
            Me.FieldValues.ElementValue(fieldValue, elemID, localNode) = value
        End Set
    End Property

    ''' <summary>
    ''' Reading returns the constant while the mode holds a buckling factor. Writing replaces the
    ''' eigenvalue and turns this into a frequency mode.
    ''' </summary>
    Public Property AngularFrequency() As Double
        Get
            If IsBuckling Then
                Return 1.0633823966279327E+37
            Else
                Return EigenValue
            End If
        End Get
        Set(ByVal Value As Double)
            EigenValue = Value
            IsBuckling = False
            ViewChanges.Manager = True
        End Set
    End Property

    Public ReadOnly Property Frequency() As Double
        Get
            If IsBuckling Then
                Return 1.0633823966279327E+37
            Else
                ' Converts radians per unit time to cycles: an angular frequency of 2π·10 gives
                ' 10.
                Return (EigenValue / (2.0R * Math.PI))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Mirror of AngularFrequency: reading returns the constant for a frequency mode, and writing
    ''' turns the mode into a buckling mode.
    ''' </summary>
    Public Property BucklingFactor() As Double
        Get
            If IsBuckling Then
                Return EigenValue
            Else
                Return 1.0633823966279327E+37
            End If
        End Get
        Set(ByVal Value As Double)
            EigenValue = Value
            IsBuckling = True
            ViewChanges.Manager = True
        End Set
    End Property

    ''' <summary>
    ''' True when either the eigenvalue changed or the field values report their own change, so a
    ''' change from either source rebuilds the tree.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        Return Me.ViewChanges.Manager Or Me.FieldValues.DoesItNeedToRefreshManager()
    End Function

    ''' <summary>
    ''' The label uses the buckling factor or the frequency, never the angular frequency, cast to
    ''' Single to shorten it, e.g. mode 2 with angular frequency 2π·10 gives "Mode 2 &lt;10&gt;".
    ''' Child nodes come from the field value collection and the saved expanded state is applied
    ''' again. The changed flag is cleared here, so calling this is what makes
    ''' DoesItNeedToRefreshManager return false again.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal modes As ModeCollection, ByVal modeNo As Integer) As TreeNode
        Dim modeText As String
        If IsBuckling Then
            modeText = ("Mode " & modeNo & " <" & CStr(CSng(Me.BucklingFactor)) & ">")
        Else
            modeText = ("Mode " & modeNo & " <" & CStr(CSng(Me.Frequency)) & ">")
        End If

        Dim node As New ManagerCustomTreeNode(modeText, New ModeOperations(modes, modeNo, Me))

        For Each item As TreeNode In Me.FieldValues.ManagerTreeNodes(Nothing)
            node.Nodes.Add(item)
        Next
        If ManagerNodeExpanded Then node.Expand()

        Me.ViewChanges.Manager = False
        Return node
    End Function

    ''' <summary>
    ''' Writes a mode element with its id and either bucklingfactor or angularfrequency plus the
    ''' derived frequency, then the field values as children. ReadLimlFile reads back only
    ''' bucklingfactor or angularfrequency.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As XmlWriter, ByVal modeNo As Integer, ByVal model As ModelData)
        Writer.WriteStartElement("mode")

        Writer.WriteAttributeString("id", CStr(modeNo))
        If IsBuckling Then
            Writer.WriteAttributeString("bucklingfactor", CStr(BucklingFactor))
        Else
            Writer.WriteAttributeString("angularfrequency", CStr(AngularFrequency))
            Writer.WriteAttributeString("frequency", CStr(AngularFrequency / (2.0R * Math.PI)))
        End If
        FieldValues.WriteLimlFile(Writer, model, False)

        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Expects the iterator to sit on a mode element. Buckling wins when both attributes exist, and
    ''' if neither is present the state from the constructor stays.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        If xpiter.Current.GetAttribute("bucklingfactor", "") <> String.Empty Then
            BucklingFactor = valdbl(xpiter.Current.GetAttribute("bucklingfactor", ""))
        ElseIf xpiter.Current.GetAttribute("angularfrequency", "") <> String.Empty Then
            AngularFrequency = valdbl(xpiter.Current.GetAttribute("angularfrequency", ""))
        End If
        FieldValues.ReadLimlFile(xpiter, False, False)
    End Sub

    Public Sub GenerateElementValues(ByVal Model As ModelData)
        Me.FieldValues.GenerateElementValues(Model, Nothing)
    End Sub
    Public Sub GenerateNodalAveragedFieldValues(ByVal model As ModelData)
        Me.FieldValues.GenerateNodalAveragedFieldValues(model)
    End Sub
    Public Sub DeleteElementValues()
        Me.FieldValues.DeleteElementValues()
    End Sub

    Public Sub GenerateVectorMagnitudes()
        Me.FieldValues.GenerateVectorMagnitudes()
    End Sub

    Public Function DoesItNeedToRenderGraphics() As Boolean
        If Me.FieldValues.DoesItNeedToRenderGraphics() Then Return True
        Return False
    End Function
    Public Sub RenderGraphics(ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect, ByVal forceTextureRebuild As Boolean)
        Me.FieldValues.RenderGraphics(model, xnaDevice, effect, forceTextureRebuild, Nothing)
    End Sub
    ''' <summary>
    ''' A frequency mode gets both the angular frequency and frequency captions. A buckling mode
    ''' fails the first test, because AngularFrequency returns the constant, and gets only the
    ''' buckling factor caption, with Ffra left unset.
    ''' </summary>
    Public Sub RenderColorKey(ByRef Display As ViewSettings, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect)
        Dim AgFstr As String
        Dim Ffra As String
        If Me.AngularFrequency <> 1.0633823966279327E+37 Then
            AgFstr = "Angular freq. = " & CStr(CSng(Me.AngularFrequency))
            Ffra = "Frequency = " & CStr(CSng(Me.Frequency))
        End If
        If Me.BucklingFactor <> 1.0633823966279327E+37 Then AgFstr = "Buckling factor = " & CStr(CSng(Me.BucklingFactor))

        Me.FieldValues.RenderColorKey(Display, xnaDevice, effect, AgFstr, Ffra)
    End Sub


    Public Function CompareSolution(ByVal trialMode As Mode, ByVal leadingText As String) As String
        Return Me.FieldValues.CompareSolution(trialMode.FieldValues, leadingText, True)
    End Function

    ''' <summary>
    ''' Called from outside to remember whether the tree node was expanded, because ManagerTreeNode
    ''' creates a new node on each rebuild.
    ''' </summary>
    Public Sub StoreExpandedState(ByVal isExpanded As Boolean)
        Me.ManagerNodeExpanded = isExpanded
    End Sub

    Public Sub FillTable(ByVal table As TableData, ByVal columnOffset As Integer)
        FieldValues.FillTable(table, columnOffset)
    End Sub


    Public Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, ByVal YFieldValue As FieldValueType, ByVal ZFieldValue As FieldValueType) As Double
        Return FieldValues.MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)
    End Function

    Public Function ActiveFieldValueType() As FieldValueType
        Return Me.FieldValues.ActiveFieldValueType()
    End Function

End Class
