' Keeps the modes of an eigen analysis, keyed by mode number, and presents them to the rest of the
' program as one field value group. Setters create a mode on first use, while getters throw when
' the mode number is absent. One mode at a time is active: rendering, the color key, active node
' and element values, maximum displacement and the active field type all go to that mode, and each
' falls back to a default when it is missing. Changing the active mode raises the Graphics and
' Mesh flags; RenderGraphics clears Graphics and RebuiltMesh clears Mesh, so each is redone once
' after a switch.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports System.Xml


Friend Class ModeCollection
    Implements IFieldValueGroup
    ''' <summary>
    ''' Keys are whatever mode numbers callers or the file supply, so they need not start at 1 or be
    ''' contiguous.
    ''' </summary>
    Private Items As New Dictionary(Of Integer, Mode)

    Public ManagerNodeExpanded As Boolean = True

    ''' <summary>
    ''' Starts at 0, so until ActiveModeNo is set every active-mode member uses its fallback unless
    ''' a mode 0 exists.
    ''' </summary>
    Private _ActiveModeNo As Integer

    Private ViewChanges As ViewNotificationType
    Public Structure ViewNotificationType
        Public Graphics As Boolean
        Public Mesh As Boolean
    End Structure

    ''' <summary>
    ''' Both flags start raised, so the first pass renders and, for deformed views, builds the mesh.
    ''' </summary>
    Public Sub New()
        Me.ViewChanges.Graphics = True
        Me.ViewChanges.Mesh = True
    End Sub

    ''' <summary>
    ''' Each mode is deep-copied, but the active mode number and the view flags are not. The copy
    ''' therefore starts at mode 0 with both flags raised by its constructor.
    ''' </summary>
    Public Function DeepCopy() As ModeCollection
        Dim newDeepCopy As New ModeCollection
        For Each modeNo As Integer In Me.Items.Keys
            newDeepCopy.Items.Add(modeNo, Me.Items(modeNo).DeepCopy())
        Next
        newDeepCopy.ManagerNodeExpanded = Me.ManagerNodeExpanded
        Return newDeepCopy
    End Function

    Public ReadOnly Property ModesNumbers() As IEnumerable
        Get
            Return Me.Items.Keys
        End Get
    End Property

    Public Function Count() As Integer
        Return Me.Items.Count
    End Function

    ''' <summary>
    ''' Default property indexed by mode number first. Reading a missing mode throws, while writing
    ''' creates it, so results can be filled mode by mode without creating modes beforehand.
    ''' </summary>
    Default Public Property NodeFieldValue(ByVal modeNo As Integer, ByVal fieldValue As FieldValueType, ByVal NodeID As Integer) As Double
        Get
            If Me.Items.ContainsKey(modeNo) Then
                Return Me.Items(modeNo).NodeFieldValue(fieldValue, NodeID)
            Else
                Throw New Exception("E698136") 'Code to assure that the mode number is valid.
                'If the Mode is not valid this shall throw an error, but we shall rely on what is calling it for mode number validation 
                'so this exception should never fire once all calls are functional.
            End If
        End Get
        Set(ByVal Value As Double)
            Me.CreateModeIfNotPresent(modeNo)
            Me.Items(modeNo).NodeFieldValue(fieldValue, NodeID) = Value
        End Set
    End Property
    Public Property ElementFieldValue(ByVal modeNo As Integer, ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            If Me.Items.ContainsKey(modeNo) Then
                Return Me.Items(modeNo).ElementFieldValue(fieldValue, elemID, localNode)
            Else
                Throw New Exception("E698137")
            End If
        End Get
        Set(ByVal value As Double)
            Me.CreateModeIfNotPresent(modeNo)
            Me.Items(modeNo).ElementFieldValue(fieldValue, elemID, localNode) = value
        End Set
    End Property

    ''' <summary>
    ''' Reading a missing mode throws. FillTable avoids this by checking ContainsKey before it calls
    ''' this.
    ''' </summary>
    Public Property BucklingFactor(ByVal modeNo As Integer) As Double
        Get
            If Me.Items.ContainsKey(modeNo) Then
                Return Me.Items(modeNo).BucklingFactor
            Else
                Throw New Exception("E698636")
            End If
        End Get
        Set(ByVal Value As Double)
            Me.CreateModeIfNotPresent(modeNo)
            Me.Items(modeNo).BucklingFactor = Value
        End Set
    End Property
    Public Property AngularFrequency(ByVal modeNo As Integer) As Double
        Get
            If Me.Items.ContainsKey(modeNo) Then
                Return Me.Items(modeNo).AngularFrequency
            Else
                Throw New Exception("E698636")
            End If
        End Get
        Set(ByVal Value As Double)
            Me.CreateModeIfNotPresent(modeNo)
            Me.Items(modeNo).AngularFrequency = Value
        End Set
    End Property

    ''' <summary>
    ''' A new mode starts in its constructor state, where every eigenvalue getter returns the
    ''' constant until a setter runs.
    ''' </summary>
    Private Sub CreateModeIfNotPresent(ByVal modeNo As Integer)
        If Not Me.Items.ContainsKey(modeNo) Then
            Me.Items.Add(modeNo, New Mode())
        End If
    End Sub

    ''' <summary>
    ''' True if any mode needs its tree node rebuilt. The loop visits every mode, but the result is
    ''' the same as stopping at the first true.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        Dim refresh As Boolean
        For Each item As Mode In Me.Items.Values
            If item.DoesItNeedToRefreshManager() Then refresh = True
        Next
        Return refresh
    End Function

    ''' <summary>
    ''' Rebuilds every mode node, which also clears each mode's refresh flag.
    ''' </summary>
    Public Function ManagerTreeNodes() As List(Of TreeNode)
        Dim nodes As New List(Of TreeNode)
        For Each modeNumber As Integer In Me.ModesNumbers
            nodes.Add(Me.Items(modeNumber).ManagerTreeNode(Me, modeNumber))
        Next
        Return nodes
    End Function

    Public Sub WriteLimlFile(ByRef Writer As XmlWriter, ByVal model As ModelData)
        For Each modeNo As Integer In Me.Items.Keys
            Me.Items(modeNo).WriteLimlFile(Writer, modeNo, model)
        Next
    End Sub

    ''' <summary>
    ''' Moves to the first mode child, reads each sibling mode element in turn, then moves back to
    ''' the parent so the caller's position is unchanged. If no mode child exists the navigator does
    ''' not move. A repeated id is read into the existing mode.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As System.Xml.XPath.XPathNodeIterator)
        If xpiter.Current.MoveToChild("mode", "") Then
            Do
                Dim modeNo As Integer = valint(xpiter.Current.GetAttribute("id", ""))
                Me.CreateModeIfNotPresent(modeNo)
                Me.Items(modeNo).ReadLimlFile(xpiter)
            Loop While xpiter.Current.MoveToNext("mode", "")
            xpiter.Current.MoveToParent()
        End If
    End Sub
    Public Sub GenerateElementValues(ByVal Model As ModelData)
        For Each modeItem As Mode In Me.Items.Values
            modeItem.GenerateElementValues(Model)
        Next
    End Sub
    Public Sub GenerateNodalAveragedFieldValues(ByVal model As ModelData)
        For Each modeItem As Mode In Me.Items.Values
            modeItem.GenerateNodalAveragedFieldValues(model)
        Next
    End Sub
    Public Sub DeleteElementValues()
        For Each modeItem As Mode In Me.Items.Values
            modeItem.DeleteElementValues()
        Next
    End Sub
    Public Sub GenerateVectorMagnitudes()
        For Each modeItem As Mode In Me.Items.Values
            modeItem.GenerateVectorMagnitudes()
        Next
    End Sub

    ''' <summary>
    ''' Builds a text report. First comes each mode's field value comparison, or "Absent" when the
    ''' trial lacks that mode, then the eigenvalue differences. When the mode counts differ only a
    ''' note is added. Otherwise, for each mode and each of the two quantities, a line is written
    ''' whenever CompValues returns a positive value, shown as a percentage rounded to four places.
    ''' </summary>
    Public Function CompareSolution(ByVal trialModes As ModeCollection, ByVal leadingText As String) As String
        Dim valOrg, valTrial, gVal, Comper As Double
        Dim txt_str, leadTxt As String
        Dim Mde As Integer
        Dim text As New System.Text.StringBuilder

        For Each Mde In Me.Items.Keys
            leadTxt = leadingText & "Mode " & CStr(Mde) & vbTab
            If trialModes.Items.ContainsKey(Mde) Then
                txt_str = Me.Items(Mde).CompareSolution(trialModes.Items(Mde), leadTxt)
            Else
                txt_str = leadTxt & "Absent"
            End If

            text.Append(txt_str)
        Next
        txt_str = text.ToString()

        'Find maximum values to adjust error comparison. 
        gVal = 0.0#
        For Each Mde In Me.Items.Keys
            ' Values equal to the constant are skipped so that the kind a mode does not hold
            ' cannot set the scale, e.g. frequencies 3 and 12 give gVal = 12 and then 12000 after
            ' scaling.
            If Math.Abs(Me.Items(Mde).AngularFrequency) > gVal And Me.Items(Mde).AngularFrequency <> 1.0633823966279327E+37 Then
                gVal = Math.Abs(Me.Items(Mde).AngularFrequency)
            End If
            If Math.Abs(Me.Items(Mde).BucklingFactor) > gVal And Me.Items(Mde).BucklingFactor <> 1.0633823966279327E+37 Then
                gVal = Math.Abs(Me.Items(Mde).BucklingFactor)
            End If
        Next
        gVal *= 1000.0#

        If Me.Count <> trialModes.Count Then
            txt_str = txt_str & "Different numbers of modes"

        Else
            For Each Mde In Me.Items.Keys
                leadTxt = leadingText & "Mode " & CStr(Mde) & vbTab
                valOrg = Me.Items(Mde).AngularFrequency

                valTrial = trialModes.Items(Mde).AngularFrequency
                ' NaN becomes 0 before comparison, and only for the angular frequency.
                If Double.IsNaN(valOrg) Then valOrg = 0
                If Double.IsNaN(valTrial) Then valTrial = 0
                Comper = CompValues(valOrg, valTrial, gVal)
                If Comper > 0.0# Then
                    txt_str = txt_str & (leadTxt & "Angular frequency ").PadRight(50)
                    txt_str = txt_str & CStr(Math.Round(Comper * 100.0#, 4)) & "% error"
                    txt_str = txt_str & " was " & ResultToText(Me.Items(Mde).AngularFrequency)
                    txt_str = txt_str & ", is now " & ResultToText(trialModes.Items(Mde).AngularFrequency)
                End If

                Comper = CompValues(Me.Items(Mde).BucklingFactor, trialModes.Items(Mde).BucklingFactor, gVal)
                If Comper > 0.0# Then
                    txt_str = txt_str & (leadTxt & "Buckling factor ").PadRight(50)
                    txt_str = txt_str & CStr(Math.Round(Comper * 100.0#, 4)) & "% error"
                    txt_str = txt_str & " was " & ResultToText(Me.Items(Mde).BucklingFactor)
                    txt_str = txt_str & ", is now " & ResultToText(trialModes.Items(Mde).BucklingFactor)
                End If
            Next

        End If

        Return txt_str
    End Function

    ''' <summary>
    ''' Only a real change raises both flags, so assigning the same number again forces neither a
    ''' redraw nor a mesh rebuild.
    ''' </summary>
    Public WriteOnly Property ActiveModeNo() As Integer
        Set(ByVal Value As Integer)
            If Me._ActiveModeNo <> Value Then
                Me.ViewChanges.Graphics = True
                Me.ViewChanges.Mesh = True
            End If
            Me._ActiveModeNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Pending flags decide first. Otherwise the active mode decides, and with no active mode
    ''' nothing is rendered.
    ''' </summary>
    Public Function DoesItNeedToRenderGraphics() As Boolean
        If Me.ViewChanges.Graphics Or Me.ViewChanges.Mesh Then Return True
        If Me.Items.ContainsKey(Me._ActiveModeNo) Then
            Return Me.Items(Me._ActiveModeNo).DoesItNeedToRenderGraphics()
        End If
        Return False
    End Function
    ''' <summary>
    ''' The collection's Graphics flag is merged into forceTextureRebuild so that a mode switch
    ''' rebuilds textures. The flag is then cleared, even when no active mode exists.
    ''' </summary>
    Public Sub RenderGraphics(ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect, ByVal forceTextureRebuild As Boolean) Implements IFieldValueGroup.RenderGraphics
        If Me.Items.ContainsKey(Me._ActiveModeNo) Then
            Me.Items(Me._ActiveModeNo).RenderGraphics(model, xnaDevice, effect, forceTextureRebuild Or Me.ViewChanges.Graphics)
        End If

        Me.ViewChanges.Graphics = False
    End Sub
    Public Sub RenderColorKey(ByRef Display As ViewSettings, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect)
        If Me.Items.ContainsKey(Me._ActiveModeNo) Then Me.Items(Me._ActiveModeNo).RenderColorKey(Display, xnaDevice, effect)
    End Sub


    ''' <summary>
    ''' A dictionary serves as a set to merge the field types of all modes without duplicates; the
    ''' stored 0 is never read.
    ''' </summary>
    Public Function FieldValueTypes() As System.Collections.Generic.IEnumerable(Of FieldValueType) Implements IFieldValueGroup.FieldValueTypes
        Dim fieldValues As New Dictionary(Of FieldValueType, Integer)
        For Each modeItem As Mode In Me.Items.Values
            For Each valueType As FieldValueType In modeItem.FieldValueTypes
                fieldValues(valueType) = 0
            Next
        Next
        Return fieldValues.Keys
    End Function

    ''' <summary>
    ''' Returns the constant when no active mode exists instead of throwing like the indexer.
    ''' </summary>
    Public Function ActiveNodeValue(ByVal fieldValue As FieldValueType, ByVal nodeId As Integer) As Double Implements IFieldValueGroup.ActiveNodeValue
        If Me.Items.ContainsKey(Me._ActiveModeNo) Then
            Return Me.Items(Me._ActiveModeNo).NodeFieldValue(fieldValue, nodeId)
        Else
            Return 1.0633823966279327E+37
        End If
    End Function

    Public Function ActiveElementValue(ByVal fieldValue As FieldValueType, ByVal elemId As Integer, ByVal localNode As Integer) As Double Implements IFieldValueGroup.ActiveElementValue
        If Me.Items.ContainsKey(Me._ActiveModeNo) Then
            Return Me.Items(Me._ActiveModeNo).ElementFieldValue(fieldValue, elemId, localNode)
        Else
            Return 1.0633823966279327E+37
        End If
    End Function

    ''' <summary>
    ''' A rebuild is requested only for a deformed display. The flag stays raised until RebuiltMesh,
    ''' so an undeformed view leaves it pending.
    ''' </summary>
    Public Function DoesItNeedToRebuildMesh(ByVal isDeformed As Boolean) As Boolean Implements IFieldValueGroup.DoesItNeedToRebuildMesh
        Return (Me.ViewChanges.Mesh And isDeformed)
    End Function

    Public Sub RebuiltMesh() Implements IFieldValueGroup.RebuiltMesh
        Me.ViewChanges.Mesh = False
    End Sub

    ''' <summary>
    ''' Column 1 gets the mode number and column 2 the buckling factor or frequency, while each
    ''' mode's own values start at columnOffset + 2. rowStart is read before the mode fills the
    ''' table, and the loop then writes rows rowStart+1 onward: two chosen nodes give two rows, and
    ''' none still gives one. The column 2 header is rewritten for each mode, so the last mode
    ''' filled decides it. If neither kind applies, value stays 0.
    ''' </summary>
    Public Function FillTable(ByVal table As TableData, ByVal columnOffset As Integer) As Integer Implements IFieldValueGroup.FillTable
        table(1) = "Mode"
        For Each item As Integer In table.Options.GetModes()
            If Me.Items.ContainsKey(item) Then
                Dim rowStart As Integer = table.NumberOfRows
                Me.Items(item).FillTable(table, columnOffset + 2)
                Dim value As Double
                If Me.BucklingFactor(item) <> 1.0633823966279327E+37 Then
                    table(2) = "Buckling factor"
                    value = Me.BucklingFactor(item)
                ElseIf Me.AngularFrequency(item) <> 1.0633823966279327E+37 Then
                    table(2) = "Frequency"
                    value = Me.Items(item).Frequency
                End If
                For j As Integer = 1 To Math.Max(table.Options.NumberOfAnyNodes(), 1)
                    table.ValueAt(rowStart + j, 1) = item
                    table.ValueAt(rowStart + j, 2) = value
                Next

            End If
        Next
        Return 3
    End Function

    ''' <summary>
    ''' Returns 0 rather than the constant when no active mode exists.
    ''' </summary>
    Public Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, ByVal YFieldValue As FieldValueType, ByVal ZFieldValue As FieldValueType) As Double Implements IFieldValueGroup.MaximumDisplacement
        If Me.Items.ContainsKey(Me._ActiveModeNo) Then
            Return Me.Items(Me._ActiveModeNo).MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)
        Else
            Return 0.0R
        End If
    End Function

    Public Function ActiveFieldValueType() As FieldValueType Implements IFieldValueGroup.ActiveFieldValueType
        If Me.Items.ContainsKey(Me._ActiveModeNo) Then
            Return Me.Items(Me._ActiveModeNo).ActiveFieldValueType()
        Else
            Return Nothing
        End If
    End Function

End Class
