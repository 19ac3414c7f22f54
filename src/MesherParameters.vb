Imports System.Xml.XPath

''' <summary>
''' Holds the mesh settings and the list of local refinements, tracks when the refinement tree in
''' the manager must be rebuilt, and writes and reads everything as one mesher element.
''' </summary>
Friend Class MesherParameters
    Public ElementsPerCurve As Double
    Public ElementsPerEdge As Double
    Public Grading As Double = 0.3
    Private _volumeMesh As Boolean = True
    Private _quadDominated As Boolean
    Public secondOrder As Boolean
    Public globalSize As Double
    ''' <summary>
    ''' Owned list: outside code gets copies through Refinements and changes it only with
    ''' AddRefinement and DeleteRefinement.
    ''' </summary>
    Private _Refinements As New List(Of IRefinement)
    Private ViewChanges As ViewInvalidation


    ''' <summary>
    ''' Each refinement is cloned, so edits to one object's refinements never reach the other's.
    ''' </summary>
    Public Function DeepCopy() As MesherParameters
        Dim a As New MesherParameters
        a.ElementsPerCurve = Me.ElementsPerCurve
        a.ElementsPerEdge = Me.ElementsPerEdge
        a.Grading = Me.Grading
        a._volumeMesh = Me._volumeMesh
        a._quadDominated = Me._quadDominated
        a.secondOrder = Me.secondOrder
        a.globalSize = Me.globalSize
        a.ViewChanges = Me.ViewChanges
        a._Refinements = New List(Of IRefinement)
        For Each r In Me._Refinements
            a._Refinements.Add(r.DeepCopy)
        Next
        Return a
    End Function

    ''' <summary>
    ''' Each call returns a new list of clones, so changing a returned refinement leaves the stored
    ''' one untouched.
    ''' </summary>
    Public ReadOnly Property Refinements() As List(Of IRefinement)
        Get
            Dim tlist As New List(Of IRefinement)
            For Each r In _Refinements
                tlist.Add(r.DeepCopy)
            Next
            Return tlist
        End Get
    End Property
    ''' <summary>
    ''' For the classes shown, which don't override Equals, Remove matches by reference. The manager
    ''' is flagged for refresh even when nothing is removed.
    ''' </summary>
    Public Sub DeleteRefinement(ByVal refinement As IRefinement)
        Me.ViewChanges.Manager = True
        _Refinements.Remove(refinement)
    End Sub
    Public Sub AddRefinement(ByVal refinement As IRefinement)
        Me.ViewChanges.Manager = True
        _Refinements.Add(refinement)
    End Sub

    ''' <summary>
    ''' Builds one node per stored refinement, passing this instance and the callback so node
    ''' actions can edit it. It then clears the refresh flag that Add and DeleteRefinement set.
    ''' </summary>
    Public Function ManagerTreeNodes(ByVal afterChange As AfterChangeDelegate) As List(Of TreeNode)
        Dim vtreenodes As New List(Of TreeNode)
        For Each r In _Refinements
            vtreenodes.Add(r.ManagerTreeNode(Me, afterChange))
        Next
        Me.ViewChanges.Manager = False
        Return vtreenodes
    End Function
    Public Function DoesItNeedToRefreshManager() As Boolean
        Return Me.ViewChanges.Manager
    End Function

    Public Property VolumeMesh() As Boolean
        Get
            Return _volumeMesh
        End Get
        Set(ByVal value As Boolean)
            _volumeMesh = value
        End Set
    End Property
    Public Property QuadDominated() As Boolean
        Get
            Return _quadDominated
        End Get
        Set(ByVal value As Boolean)
            _quadDominated = value
        End Set
    End Property

    Public ReadOnly Property volumeMeshInt() As Integer
        Get
            If VolumeMesh Then
                Return 1
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property SecondOrderInt() As Integer
        Get
            If Me.secondOrder Then
                Return 1
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' maxsize is written only when positive. Each refinement then writes its own child element
    ''' inside mesher.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter)
        Writer.WriteStartElement("mesher")
        Writer.WriteAttributeString("elementspercurve", "", Me.ElementsPerCurve)
        Writer.WriteAttributeString("elementsperedge", "", Me.ElementsPerEdge)
        Writer.WriteAttributeString("grading", "", Me.Grading)
        Writer.WriteAttributeString("volume", "", BoolToWord(Me.VolumeMesh))
        Writer.WriteAttributeString("quaddominated", "", BoolToWord(Me.QuadDominated))
        Writer.WriteAttributeString("quadratic", "", BoolToWord(Me.secondOrder))
        If Me.globalSize > 0 Then
            Writer.WriteAttributeString("maxsize", "", Me.globalSize)
        End If
        For Each r In Me._Refinements
            r.WriteLimlFile(Writer)
        Next
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Expects the navigator on the parent of mesher and returns it there. Sphere refinements are
    ''' appended to the current list, so an instance that already holds refinements keeps them too.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As XPathNodeIterator)
        If xpiter.Current.MoveToChild("mesher", "") Then
            Me.ElementsPerCurve = valdbl(xpiter.Current.GetAttribute("elementspercurve", ""))
            Me.ElementsPerEdge = valdbl(xpiter.Current.GetAttribute("elementsperedge", ""))
            Me.Grading = valdbl(xpiter.Current.GetAttribute("grading", ""))
            Me.VolumeMesh = WordToBool(xpiter.Current.GetAttribute("volume", ""))
            Me.QuadDominated = WordToBool(xpiter.Current.GetAttribute("quaddominated", ""))
            Me.secondOrder = WordToBool(xpiter.Current.GetAttribute("quadratic", ""))
            Me.globalSize = valdbl(xpiter.Current.GetAttribute("maxsize", ""))

            ' Each SphereRefine reads the attributes at the current element. The first
            ' MoveToParent goes from the last sphere back to mesher, and the second from mesher to
            ' the start.
            If xpiter.Current.MoveToChild("refinesphere", "") Then
                Do
                    _Refinements.Add(New SphereRefine(xpiter))
                Loop While xpiter.Current.MoveToNext("refinesphere", "")
                xpiter.Current.MoveToParent()
            End If
            xpiter.Current.MoveToParent()
        End If
    End Sub
End Class
