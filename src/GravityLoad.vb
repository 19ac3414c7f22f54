' Holds one gravity load as a force-per-mass vector, with its manager node, edit dialog and file
' input and output. The vector is set by Edit_Click or FromFile and replaced whole each time.
' Format 7 stores flat x, y and z attributes; format 8 lets LoadVector read or write its own
' content. ManagerTreeNode wraps the load in a GravityOperations handler, so context-menu actions
' call back into Edit_Click. The X, Y and Z properties feed both the dialog and the format 7
' writer.
Partial Class GravityLoad

    Private _ForcePerMass As New LoadVector(False)

    ''' <summary>
    ''' The vector is copied through LoadVector.DeepCopy, so the copy and the original never share a
    ''' vector.
    ''' </summary>
    Function DeepCopy() As GravityLoad

        Dim other As New GravityLoad()

        ''--- make a full and complete copy
        other._ForcePerMass = _ForcePerMass.DeepCopy()

        Return other

    End Function
    Public Function ManagerTreeNode(ByVal model As ModelData) As TreeNode
        ' The node's handler is a new GravityOperations bound to this load and to the given model.
        Dim myNode As New ManagerCustomTreeNode("Gravity", New GravityOperations(Me, model), 23)

        Return myNode
    End Function

    ''' <summary>
    ''' Opens a dialog for editing the properties of this gravity load
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Function Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As Boolean

        ' The dialog is prefilled with label/value pairs for the current components. A non-Nothing
        ' result is read as three strings in X, Y, Z order. The method returns True only when the
        ' vector was replaced, which lets the caller mark the model modified.
        Dim result As String() = CustomInputBox("Gravity", Nothing, _
          New String() {"X", ForcePerMassX, _
           "Y", ForcePerMassY, _
           "Z", ForcePerMassZ})


        If Not result Is Nothing Then
            _ForcePerMass = New LoadVector(valdbl(result(0)), valdbl(result(1)), valdbl(result(2)), False)  '-no time dependency
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Reads a liml structure to create a gravity load
    ''' </summary>
    ''' <param name="xpiter"></param>
    ''' <param name="fileFormatVersion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FromFile(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal fileFormatVersion As Integer)

        ' Has no As clause, so it returns Object and callers cast. When there is no gravity child
        ' it returns Nothing and leaves the navigator unmoved. Any version other than 7 or 8 keeps
        ' the vector the constructor creates.
        If xpiter.Current.MoveToChild("gravity", "") Then

            Dim thenode As New GravityLoad()

            If fileFormatVersion = 7 Then

                thenode._ForcePerMass = New LoadVector( _
                  valdbl(xpiter.Current.GetAttribute("x", "")), _
                  valdbl(xpiter.Current.GetAttribute("y", "")), _
                  valdbl(xpiter.Current.GetAttribute("z", "")), False)

            ElseIf fileFormatVersion = 8 Then

                thenode._ForcePerMass = New LoadVector(xpiter, False)

            End If

            ' Returns the navigator to the element that was current on entry.
            xpiter.Current.MoveToParent()

            Return thenode
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Writes the gravity load to the liml file
    ''' </summary>
    ''' <param name="Writer">output stream</param>
    ''' <remarks></remarks>
    Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal fileFormatVersion As LimlFormatVersion)

        ' Both formats sit inside one gravity element. A version other than v7 or v8 writes an
        ' empty element.
        Writer.WriteStartElement("gravity")


        Select Case fileFormatVersion
            Case LimlFormatVersion.v7
                Writer.WriteAttributeString("x", "", CStr(ForcePerMassX))
                Writer.WriteAttributeString("y", "", CStr(ForcePerMassY))
                Writer.WriteAttributeString("z", "", CStr(ForcePerMassZ))

            Case LimlFormatVersion.v8
                _ForcePerMass.WriteLimlFile(Writer)

        End Select

        Writer.WriteEndElement()

    End Sub
    Public ReadOnly Property ForcePerMassX() As Double
        Get
            Return _ForcePerMass.getXtimeless
        End Get
    End Property
    Public ReadOnly Property ForcePerMassY() As Double
        Get
            Return _ForcePerMass.getYtimeless
        End Get
    End Property
    Public ReadOnly Property ForcePerMassZ() As Double
        Get
            Return _ForcePerMass.getZtimeless
        End Get
    End Property


    ''' <summary>
    ''' Returns True only for the nine analysis types listed, MaxCode among them. Or evaluates every
    ''' comparison, which does not change the result.
    ''' </summary>
    Public Shared Function ValidityAnalysisType(ByVal analysisType As ModelDataBase.AnalysisTypeType) As Boolean
        Return (analysisType = ModelDataBase.AnalysisTypeType.Static2D _
                Or analysisType = ModelDataBase.AnalysisTypeType.Static3D _
                Or analysisType = ModelDataBase.AnalysisTypeType.StaticAxi _
                Or analysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 _
                Or analysisType = ModelDataBase.AnalysisTypeType.DynResp2D _
                Or analysisType = ModelDataBase.AnalysisTypeType.DynResp3D _
                Or analysisType = ModelDataBase.AnalysisTypeType.DynRespAxi _
                Or analysisType = ModelDataBase.AnalysisTypeType.BucklingBeam2D _
                Or analysisType = ModelDataBase.AnalysisTypeType.MaxCode)
    End Function

End Class
