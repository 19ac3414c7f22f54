' Keeps a centrifugal load as an angular velocity vector. When it is set through the dialog or
' read from a version 7 file, only one component is set. Axis and AngularVelocity derive the axis
' and magnitude from the first non-zero component in X, Y, Z order. Those values prefill the edit
' dialog and are written in the version 7 format. Version 8 instead nests the whole vector in an
' angularvelocity element that LoadVector reads and writes itself.
Imports System.Xml, System.Xml.XPath

Friend Class CentrifugalLoad

    Private _AngularVelocity As LoadVector  ' Stores velocity units in X, Y, or Z
    Sub New()
        ' set up an empty load vector.
        _AngularVelocity = New LoadVector(False)
    End Sub
    ''' <summary>
    ''' The stored vector is copied through LoadVector.DeepCopy rather than shared, so the two loads
    ''' hold separate vectors.
    ''' </summary>
    Public Function DeepCopy() As CentrifugalLoad
        ' Make a new centrifugal load and deep copy the stored load vector.
        Dim newLoad As New CentrifugalLoad
        newLoad._AngularVelocity = Me._AngularVelocity.DeepCopy
        DeepCopy = newLoad
    End Function
    Public Function ManagerTreeNode(ByVal model As ModelData) As TreeNode
        Dim CentrifugalNode As New ManagerCustomTreeNode("Centrifugal Force", New CentrifugalForceOperations(Me, model))
        Return CentrifugalNode
    End Function
    ''' <summary>
    ''' Returns True when the user confirms the dialog and False when the input box returns Nothing.
    ''' The dialog is prefilled with the axis and magnitude derived from the current vector.
    ''' </summary>
    Public Function Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As Boolean
        Dim Inputs() As String
        Dim xAxis As Double
        Dim xNum As Double
        Inputs = CustomInputBox("Centrifugal Force", _
                                Nothing, _
                                New String() {"Rotation Axis (1=X,2=Y,3=Z)", Axis, "Angular Velocity", AngularVelocity})
        ' extract data from smart strings
        If Not Inputs Is Nothing Then
            xAxis = valint(Inputs(0))
            xNum = valdbl(Inputs(1))
            ' Any axis other than 1 or 2 falls through to Z. For example, entering 5 with velocity
            ' 100 stores (0, 0, 100).
            Select Case xAxis
                Case 1
                    _AngularVelocity = New LoadVector(xNum, 0.0, 0.0, False)
                Case 2
                    _AngularVelocity = New LoadVector(0.0, xNum, 0.0, False)
                Case Else   ' default to 3
                    _AngularVelocity = New LoadVector(0.0, 0.0, xNum, False)
            End Select
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no centrifugal child, because aLoad is then never assigned. A
    ''' version other than 7 or 8 keeps the empty vector made by New.
    ''' </summary>
    Public Shared Function FromFile(ByVal xpiter As XPathNodeIterator, ByVal fileFormatVersion As Integer) As Object
        Dim aLoad As CentrifugalLoad
        If xpiter.Current.MoveToChild("centrifugal", "") Then
            aLoad = New CentrifugalLoad
            If fileFormatVersion = 7 Then
                ' The version 7 axis attribute is parsed as a number and mapped like the dialog:
                ' "2" with velocity 50 becomes (0, 50, 0).
                Dim xAxis As Double = valdbl(xpiter.Current.GetAttribute("axis", ""))
                Dim xNum As Double = valdbl(xpiter.Current.GetAttribute("angularvelocity", ""))
                Select Case xAxis
                    Case 1
                        aLoad._AngularVelocity = New LoadVector(xNum, 0.0, 0.0, False)
                    Case 2
                        aLoad._AngularVelocity = New LoadVector(0.0, xNum, 0.0, False)
                    Case Else   ' default to 3
                        aLoad._AngularVelocity = New LoadVector(0.0, 0.0, xNum, False)
                End Select
            ElseIf fileFormatVersion = 8 Then
                ' A missing angularvelocity child gives an empty vector rather than failing.
                If xpiter.Current.MoveToChild("angularvelocity", "") Then
                    aLoad._AngularVelocity = New LoadVector(xpiter, False)
                    ' This steps back from angularvelocity to centrifugal, so the MoveToParent
                    ' below returns the navigator to where the caller left it.
                    xpiter.Current.MoveToParent()
                Else
                    aLoad._AngularVelocity = New LoadVector(False)
                End If
            End If
            xpiter.Current.MoveToParent()
        End If
        Return aLoad
    End Function
    ''' <summary>
    ''' Version 7 writes only the derived axis and magnitude, so any second non-zero component is
    ''' lost. Version 8 writes the full vector.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)
        Select Case fileFormatVersion
            Case LimlFormatVersion.v7
                Writer.WriteStartElement("centrifugal")
                Writer.WriteAttributeString("axis", Axis)
                Writer.WriteAttributeString("angularvelocity", "", AngularVelocity)
                Writer.WriteEndElement()
            Case LimlFormatVersion.v8
                Writer.WriteStartElement("centrifugal")
                Writer.WriteStartElement("angularvelocity")
                _AngularVelocity.WriteLimlFile(Writer)
                Writer.WriteEndElement()
                Writer.WriteEndElement()
        End Select
    End Sub

    ''' <summary>
    ''' The magnitude comes from the first non-zero component, checked in X, Y, Z order, and is 0
    ''' when all three are zero. For example, (0, 12.5, 0) gives 12.5.
    ''' </summary>
    Public ReadOnly Property AngularVelocity() As Double
        Get
            If NonZero(_AngularVelocity.getXtimeless) Then
                AngularVelocity = _AngularVelocity.getXtimeless
            ElseIf NonZero(_AngularVelocity.getYtimeless) Then
                AngularVelocity = _AngularVelocity.getYtimeless
            ElseIf NonZero(_AngularVelocity.getZtimeless) Then
                AngularVelocity = _AngularVelocity.getZtimeless
            Else
                Return 0.0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Uses the same X, Y, Z order as AngularVelocity, so (0, 12.5, 0) gives 2. An all-zero vector
    ''' gives 3, matching the dialog's default axis.
    ''' </summary>
    Public ReadOnly Property Axis() As Integer
        Get
            If NonZero(_AngularVelocity.getXtimeless) Then
                Axis = 1
            ElseIf NonZero(_AngularVelocity.getYtimeless) Then
                Axis = 2
            Else
                Axis = 3
            End If
        End Get
    End Property
    ''' <summary>
    ''' True only for the six analysis types listed, where a centrifugal load is accepted.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        ValidityAnalysisType = (analysisType = ModelDataBase.AnalysisTypeType.Static2D _
        Or analysisType = ModelDataBase.AnalysisTypeType.Static3D _
        Or analysisType = ModelDataBase.AnalysisTypeType.StaticAxi _
        Or analysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 _
        Or analysisType = ModelDataBase.AnalysisTypeType.BucklingBeam2D _
        Or analysisType = ModelDataBase.AnalysisTypeType.MaxCode)
    End Function
End Class
