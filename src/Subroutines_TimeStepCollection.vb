' Keeps a model's time steps keyed by integer ID, along with a time-sorted list of (time, ID)
' pairs and a summary field-value collection built from all steps. The indexed setters create a
' step on demand and also feed the summary. ReadLimlFile and the Generate and Delete methods
' finish with UpdateSummary, which rebuilds the summary from every step. A continuous active time,
' clamped to the duration, selects the nearest listed step; that step is the one rendered, queried
' for active values and labelled in the colour key. Animation moves the active time forward by
' elapsed real time and wraps at the end.
Imports Microsoft.Xna.Framework.Graphics

''' <summary>
''' Pairs a step's time with its ID for the sorted list kept by TimeStepCollection. Ordering and
''' equality look only at TimeValue, so a search can use any ID, and two pairs with the same time
''' count as equal.
''' </summary>
Friend Structure TimeValueStep
    Implements IComparable(Of TimeValueStep), IEquatable(Of TimeValueStep)

    Public TimeValue As Double
    Public TimeStepID As Integer

    Public Sub New(ByVal newTimeValue As Double, ByVal newTimeStepID As Integer)
        Me.TimeValue = newTimeValue
        Me.TimeStepID = newTimeStepID
    End Sub

    Public Function CompareTo _
           (other As TimeValueStep) As Integer Implements IComparable(Of TimeValueStep).CompareTo
        Return TimeValue.CompareTo(other.TimeValue)
    End Function

    Public Overloads Function Equals(other As TimeValueStep) As Boolean Implements IEquatable(Of TimeValueStep).Equals
        Return other.TimeValue = TimeValue
    End Function


End Structure

Friend Class TimeStepCollection : Implements IFieldValueGroup

#Region "Add Time Step"

    ''' <summary>
    ''' Requested count and size are used only by Duration when no steps exist, giving count times
    ''' size.
    ''' </summary>
    Dim RequestedNumberOfTimeSteps As Integer 'requested number of time steps
    Dim RequestedTimeStepSize As Double 'requested number of seconds between time steps
    ''' <summary>
    ''' Kept within 0 to Duration by the ActiveTimeValue setter; it may lie between two step times.
    ''' </summary>
    Dim _ActiveTimeValue As Double 'active time step
    ''' <summary>
    ''' Steps keyed by ID; enumeration order, not time order, drives writing, comparing, table
    ''' filling and the time graph.
    ''' </summary>
    Dim Items As New Dictionary(Of Integer, TimeStep)

    ''' <summary>
    ''' Creates an empty step only when the ID is new, so repeated calls from setters leave existing
    ''' values alone; it adds no pair to TimeValuesAndSteps, which only the TimeValue setter does.
    ''' </summary>
    Private Sub AddTimeStep(ByVal timeStepID As Integer)

        If Items.ContainsKey(timeStepID) = False Then Items.Add(timeStepID, New TimeStep)

    End Sub 'add a value

#End Region 'Add Time Step

#Region "DeepCopy"

    ''' <summary>
    ''' Each step and the summary are copied through their own DeepCopy, and the time list into a
    ''' new list of value-type pairs, so reordering one collection's list does not touch the
    ''' other's; animation and view-change state are carried over too.
    ''' </summary>
    Public Function DeepCopy() As TimeStepCollection

        Dim newTimeSteps As New TimeStepCollection 'time steps to store the copy
        For Each itemNo In Items.Keys
            newTimeSteps.Items.Add(itemNo, Items(itemNo).DeepCopy())
        Next
        newTimeSteps.FieldValuesSummary = FieldValuesSummary.DeepCopy
        newTimeSteps.TimeValuesAndSteps = New List(Of TimeValueStep)(TimeValuesAndSteps)
        newTimeSteps.RequestedNumberOfTimeSteps = RequestedNumberOfTimeSteps
        newTimeSteps.RequestedTimeStepSize = RequestedTimeStepSize
        newTimeSteps._ActiveTimeValue = _ActiveTimeValue
        newTimeSteps._AnimationDuration = _AnimationDuration
        newTimeSteps.AnimationPreviousRealTime = AnimationPreviousRealTime
        newTimeSteps.IsAnimating = IsAnimating
        newTimeSteps.ViewChanges = ViewChanges

        Return newTimeSteps 'return the deep copy


    End Function

#End Region 'DeepCopy

#Region "Count"

    ''' <summary>
    ''' Counts steps in Items, not entries of TimeValuesAndSteps.
    ''' </summary>
    Function Count() As Integer

        Return Items.Count

    End Function

#End Region 'Count

#Region "WriteLimlFile"

    ''' <summary>
    ''' Writes one timestep element per step, in Items order; each step writes its own ID and time
    ''' attributes.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal model As ModelData, convertTemperatures As Boolean)

        For Each timeStepNo In Items.Keys
            Items(timeStepNo).WriteLimlFile(Writer, timeStepNo, model, convertTemperatures)
        Next

    End Sub 'write timesteps

#End Region 'WriteLimlFile

#Region "ReadLimlFile"

    ''' <summary>
    ''' Expects the iterator's current node to be the parent of the timestep elements; it steps into
    ''' the first child, walks its timestep siblings, then moves back to the parent so the caller's
    ''' position is restored.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator, convertTemperatures As Boolean)

        If xpiter.Current.MoveToChild("timestep", "") = True Then
            Do
                ' Each step is created and given its time before its contents are read, so the
                ' sorted time list is built as the file is read.
                Dim timeStepNo As Integer = valint(xpiter.Current.GetAttribute("id", ""))
                AddTimeStep(timeStepNo)
                TimeValue(timeStepNo) = valdbl(xpiter.Current.GetAttribute("time", ""))
                Items(timeStepNo).ReadLimlFile(xpiter, convertTemperatures)
            Loop While xpiter.Current.MoveToNext("timestep", "") = True
            xpiter.Current.MoveToParent()
        End If
        ' Runs even when no timestep child was found, rebuilding the summary from every step held,
        ' including any that existed before the read.
        UpdateSummary()
    End Sub


#End Region 'ReadLimlFile


    ''' <summary>
    ''' Delegates to the summary that all steps feed, not to any single step.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean

        Return FieldValuesSummary.DoesItNeedToRefreshManager

    End Function

    Public Function ManagerTreeNodes(model As ModelData) As Collections.Generic.List(Of TreeNode)

        Return (FieldValuesSummary.ManagerTreeNodes(model))

    End Function

#Region "TimeStep"

    ''' <summary>
    ''' Reading an unknown step throws, while writing creates the step and also writes the value
    ''' into the summary so it stays current without a full UpdateSummary.
    ''' </summary>
    Default Public Property NodeFieldValue(ByVal timeStepNo As Integer, ByVal fieldValue As FieldValueType, ByVal NodeID As Integer) As Double
        Get
            If Items.ContainsKey(timeStepNo) = True Then
                Return Items(timeStepNo).NodeFieldValue(fieldValue, NodeID)
            Else
                Throw New Exception("E698535")
            End If
        End Get
        Set(ByVal value As Double)
            AddTimeStep(timeStepNo)
            Items(timeStepNo).NodeFieldValue(fieldValue, NodeID) = value
            FieldValuesSummary.NodeValue(fieldValue, NodeID) = value

        End Set
    End Property 'set the value for a particular node ID at a particular time

#End Region 'TimeStep

#Region "ElementValues"

    ''' <summary>
    ''' Same read and write rules as NodeFieldValue, keyed by element ID and local node number.
    ''' </summary>
    Public Property ElementFieldValue(ByVal timeStepNo As Integer, ByVal fieldValue As FieldValueType, _
                                              ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            If Items.ContainsKey(timeStepNo) = True Then
                Return Items(timeStepNo).ElementFieldValue(fieldValue, elemID, localNode)
            Else
                Throw New Exception("E698135")
            End If
        End Get
        Set(ByVal value As Double)
            AddTimeStep(timeStepNo)
            Items(timeStepNo).ElementFieldValue(fieldValue, elemID, localNode) = value
            FieldValuesSummary.ElementValue(fieldValue, elemID, localNode) = value

        End Set
    End Property 'set the value for a particular node ID at a particular time

#End Region 'ElementValues

#Region "ReactionForces"

    ''' <summary>
    ''' Reading an unknown step throws; writing creates the step but, unlike the field-value
    ''' setters, leaves the summary untouched.
    ''' </summary>
    Public Property ReactionForce(ByVal timeStepNo As Integer, ByVal nodeID As Integer, ByVal Type As PointLoadType) As Double
        Get
            If Items.ContainsKey(timeStepNo) = True Then
                Return Items(timeStepNo).ReactionForce(nodeID, Type)
            Else
                Throw New Exception("E871335")
            End If
        End Get
        Set(value As Double)
            AddTimeStep(timeStepNo)
            Items(timeStepNo).ReactionForce(nodeID, Type) = value


        End Set
    End Property


#End Region 'ReactionForces


#Region "FieldValueLoop"

    ''' <summary>
    ''' Field types come from the summary, so they cover every step rather than only the active one.
    ''' </summary>
    Public Function FieldValueTypes() As System.Collections.Generic.IEnumerable(Of FieldValueType) _
    Implements IFieldValueGroup.FieldValueTypes

        Return FieldValuesSummary.FieldValueTypes

    End Function

#End Region 'FieldValueLoop

#Region "TimeValue"

    ''' <summary>
    ''' Pairs kept in ascending time order by the TimeValue setter; the last entry is the largest
    ''' time, which Duration uses, and ActiveTimeStep binary-searches the list.
    ''' </summary>
    Dim TimeValuesAndSteps As New List(Of TimeValueStep)

    ''' <summary>
    ''' Keeps the step's own time and the sorted list in agreement: any old pair for this ID is
    ''' removed first, then the new pair is appended or inserted at its sorted position.
    ''' </summary>
    WriteOnly Property TimeValue(ByVal timeStepNo As Integer) As Double

        Set(ByVal value As Double)
            AddTimeStep(timeStepNo) 'add the step if it's not already there

            Items(timeStepNo).TimeValue = value 'set the time value for this step

            'drop any earlier pair for this step so only its current time is listed
            TimeValuesAndSteps.RemoveAll(Function(pair) pair.TimeStepID = timeStepNo)

            'insert the timevalue, ID pair into the list
            If TimeValuesAndSteps.Count > 0 Then
                Dim position As Integer
                ' Appending skips the search when the new time is past the last one, the usual
                ' case when steps arrive in time order.
                If value > TimeValuesAndSteps(TimeValuesAndSteps.Count - 1).TimeValue Then
                    TimeValuesAndSteps.Add(New TimeValueStep(value, timeStepNo))
                Else
                    position = TimeValuesAndSteps.BinarySearch(New TimeValueStep(value, timeStepNo))

                    ' A non-negative result means another step already has exactly this time, and
                    ' no pair is added for this ID.
                    If position < 0 Then
                        ' Xor -1 is the bitwise complement, turning the negative search result
                        ' into the index of the first larger time. Example: times 0 and 10,
                        ' setting step 3 to 5 gives -2, complement 1, and the list becomes 0, 5,
                        ' 10.
                        position = position Xor -1
                        TimeValuesAndSteps.Insert(position, New TimeValueStep(value, timeStepNo))
                    End If

                End If
            Else
                TimeValuesAndSteps.Add(New TimeValueStep(value, timeStepNo))
            End If

        End Set

    End Property 'set the time for a specified time step ID

#End Region 'TimeValue

#Region "GenerateElementValues"

    ''' <summary>
    ''' Each step computes its own values, then the summary is rebuilt once from all steps.
    ''' </summary>
    Public Sub GenerateElementValues(ByVal Model As ModelData)

        For Each currentStep In Items.Values
            currentStep.GenerateElementValues(Model) 'calculate stresses, strains and things for each time step
        Next
        UpdateSummary()

    End Sub 'calculate stress strains for all time steps

#End Region 'GenerateElementValues

#Region "GenerateNodalAveragedFieldValues"

    ''' <summary>
    ''' Same pattern as GenerateElementValues: work per step, then one summary rebuild.
    ''' </summary>
    Public Sub GenerateNodalAveragedFieldValues(ByVal model As ModelData)

        For Each currentStep In Items.Values
            currentStep.GenerateNodalAveragedFieldValues(model) 'calculate stresses, strains and things for each time step
        Next
        UpdateSummary()

    End Sub 'calculate stress strains for all time steps

#End Region 'GenerateNodalAveragedFieldValues

#Region "DeleteElementValues"

    ''' <summary>
    ''' Rebuilding the summary afterwards drops the deleted values from it as well.
    ''' </summary>
    Public Sub DeleteElementValues()

        For Each currentStep In Items.Values
            currentStep.DeleteElementValues() 'delete all element values for each time step
        Next
        UpdateSummary()

    End Sub 'delete all element values

#End Region 'DeleteElementValues

#Region "GenerateMagnitudes"

    ''' <summary>
    ''' Magnitudes are added per step first, so the rebuilt summary includes them.
    ''' </summary>
    Public Sub GenerateVectorMagnitudes()

        For Each currentStep In Items.Values
            currentStep.GenerateVectorMagnitudes() 'generate vector magnitudes for each time step
        Next
        UpdateSummary()

    End Sub 'generate magnitudes of vetor values

#End Region 'GenerateMagnitudes

#Region "UpdateSummary"

    ''' <summary>
    ''' Merged view of all steps; it supplies field types, manager nodes, the colour key and the
    ''' minimum and maximum used when rendering any step.
    ''' </summary>
    Private FieldValuesSummary As New FieldValueCollection


    ''' <summary>
    ''' Replaces the summary with a fresh collection and lets each step merge into it, so values
    ''' written earlier through the setters and values since deleted are reconciled with the steps.
    ''' </summary>
    Private Sub UpdateSummary()

        FieldValuesSummary = New FieldValueCollection

        'add the summary of all time steps and update the range of values
        For Each currentStep In Items.Values
            currentStep.UpdateSummary(FieldValuesSummary)
        Next

    End Sub


#End Region 'UpdateSummary

#Region "ViewChanges"
    ''' <summary>
    ''' Pending redraw flags, raised when the active time changes; Graphics is cleared after
    ''' RenderGraphics, and Mesh is cleared by RebuiltMesh.
    ''' </summary>
    Structure ViewNotificationType
        Dim Graphics As Boolean
        Dim Mesh As Boolean
    End Structure 'view changes


    Dim ViewChanges As ViewNotificationType 'summary of the view changes

    ''' <summary>
    ''' True when either flag is pending or the summary asks for a render; otherwise control falls
    ''' through and the default False is returned.
    ''' </summary>
    Function DoesItNeedToRenderGraphics() As Boolean

        If ViewChanges.Graphics = True Or ViewChanges.Mesh = True _
        Or FieldValuesSummary.DoesItNeedToRenderGraphics = True Then Return True

    End Function 'check if graphics need rendering

#End Region 'ViewChanges

#Region "RenderGraphics"

    ''' <summary>
    ''' Only the step nearest the active time is drawn. It first takes the summary's active
    ''' settings, then renders with the summary as the source of minimum and maximum so colours
    ''' match across steps; a pending view change forces a rebuild even when the caller did not ask
    ''' for one.
    ''' </summary>
    Public Sub RenderGraphics(ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, _
                              ByRef effect As BasicEffect, _
                              ByVal forceTextureRebuild As Boolean) Implements IFieldValueGroup.RenderGraphics

        Dim activeStep As Integer = ActiveTimeStep()
        If Items.ContainsKey(activeStep) Then
            Items(activeStep).CopyActiveSettingsFrom(FieldValuesSummary)
            Items(activeStep).RenderGraphics(model, xnaDevice, effect, _
                                                 forceTextureRebuild Or DoesItNeedToRenderGraphics, FieldValuesSummary)
        End If
        ' Called on the summary on every call, whether or not a step was drawn; only the Graphics
        ' flag is cleared here, since the Mesh flag waits for RebuiltMesh.
        FieldValuesSummary.RenderGraphicsFake()
        ViewChanges.Graphics = False
    End Sub 'render the graphics of active time step


#End Region 'RenderGraphics

#Region "RenderControls"

    ''' <summary>
    ''' Moves the graph cursor to the continuous active time and stretches the x axis to Duration.
    ''' The axis is changed and refreshed only when its maximum differs, so repeated calls while
    ''' idle cause no redraw.
    ''' </summary>
    Public Sub RenderControls(ByVal timeGraph As ZedGraph.ZedGraphControl)

        WindowView.SetCursorPosition(ActiveTimeValue)

        Dim graphMaxRange As Double = CType(timeGraph.GraphPane.XAxis, ZedGraph.Axis).Scale.Max
        If Not Duration = graphMaxRange Then
            CType(timeGraph.GraphPane.XAxis, ZedGraph.Axis).Scale.Max = Duration
            timeGraph.AxisChange()
            timeGraph.Refresh()
        End If
    End Sub ' set the controls on the graph


#End Region 'RenderControls

#Region "RenderColorKey"

    ''' <summary>
    ''' The label shows the time of the nearest step, not the continuous active time, and that time
    ''' divided by 60; with no active step both labels are empty. Example: a step at 120 gives Time
    ''' = 120 and = 2 in the second label.
    ''' </summary>
    Public Sub RenderColorKey(ByRef Display As ViewSettings, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect)


        Dim discreteTimeValue As Double = ActiveTimeValueDiscrete()
        If discreteTimeValue <> 1.0633823966279327E+37 Then
            FieldValuesSummary.RenderColorKey(Display, xnaDevice, effect, _
                                              "Time = " & CType(discreteTimeValue, Single), _
                                              "= " & CType(discreteTimeValue / 60, Single) & " " _
                                              & Chr(128) & " 60")
        Else
            FieldValuesSummary.RenderColorKey(Display, xnaDevice, effect, "", "")
        End If
    End Sub ' set up the coloures

#End Region 'RenderColorKey


#Region "TimeStepSize"

    Property TimeStepSize() As Double
        Get
            Return RequestedTimeStepSize
        End Get
        Set(ByVal value As Double)
            RequestedTimeStepSize = value
        End Set
    End Property

#End Region 'TimeStepSize

#Region "NumberOfTimeSteps"

    Property NumberOfTimeSteps() As Integer
        Get
            Return RequestedNumberOfTimeSteps
        End Get
        Set(ByVal value As Integer)
            RequestedNumberOfTimeSteps = value
        End Set
    End Property

#End Region 'NumberOfTimeSteps

#Region "FindTimeStep"

    Public Function ExistingTimeSteps() As IEnumerable(Of Integer)

        Return Items.Keys

    End Function 'number of time steps, whether they be solved time steps or requested time steps

#End Region 'FindTimeStep

#Region "Duration"

    ''' <summary>
    ''' With steps present, this is the largest listed time; with none, it is the requested count
    ''' times size, for example 10 steps of 0.5 gives 5.
    ''' </summary>
    Private ReadOnly Property Duration As Double
        Get
            If Count() > 0 Then
                Return TimeValuesAndSteps(TimeValuesAndSteps.Count - 1).TimeValue
            Else
                Return RequestedNumberOfTimeSteps * RequestedTimeStepSize
            End If
        End Get
    End Property 'duration of time steps

#End Region 'Duration

#Region "ActiveTimePercent"

    ''' <summary>
    ''' Active time as a fraction of Duration, used by animation. A zero duration gives NaN or
    ''' infinity, which is returned as 0, and fractions above 1 are capped. The setter scales back
    ''' by Duration, and the ActiveTimeValue setter then clamps.
    ''' </summary>
    Private Property ActiveTimePercent() As Double
        Get
            Dim value As Double = ActiveTimeValue() / Duration()
            If Double.IsNaN(value) Or Double.IsInfinity(value) = True Then
                Return 0
            ElseIf value > 1 Then
                Return 1
            Else
                Return value
            End If
        End Get
        Set(value As Double)
            ActiveTimeValue() = value * Duration
        End Set
    End Property

#End Region 'ActiveTimePercent

#Region "ActiveTimeStep"

    ''' <summary>
    ''' Returns -1 when Duration is 0; callers look the result up with ContainsKey. An exact time
    ''' match returns that pair's ID. Otherwise the nearer neighbour wins, and a tie goes to the
    ''' later step. Example: times 0, 10, 20 for IDs 1, 2, 3 with active time 14 give -3, complement
    ''' 2, and 6 &gt; 4, so ID 2.
    ''' </summary>
    Private Function ActiveTimeStep() As Integer
        If Duration() = 0 Then Return -1

        ' ID 0 is harmless in the probe because pairs compare by time only.
        Dim position As Integer = _
            TimeValuesAndSteps.BinarySearch(New TimeValueStep(ActiveTimeValue(), 0))

        If position >= 0 Then Return TimeValuesAndSteps(position).TimeStepID

        position = position Xor -1

        Dim stepAtOrAfter, stepBefore As TimeValueStep
        If position < TimeValuesAndSteps.Count Then stepAtOrAfter = TimeValuesAndSteps(position)
        If position > 0 Then stepBefore = TimeValuesAndSteps(position - 1)

        If stepAtOrAfter.TimeValue - ActiveTimeValue > ActiveTimeValue - stepBefore.TimeValue Then
            Return stepBefore.TimeStepID
        Else
            Return stepAtOrAfter.TimeStepID
        End If

    End Function 'find the active time step


#End Region 'ActiveTimeStep

#Region "ActiveTimeValue"

    ''' <summary>
    ''' The setter clamps to the range 0 through Duration and raises both view flags only on a real
    ''' change, so setting the same value repeatedly causes no redraw.
    ''' </summary>
    Property ActiveTimeValue() As Double
        Get
            Return _ActiveTimeValue
        End Get
        Set(value As Double)
            If value > Duration Then
                value = Duration
            ElseIf value < 0 Then
                value = 0
            End If
            If value <> _ActiveTimeValue Then
                ViewChanges.Graphics = True
                ViewChanges.Mesh = True
                _ActiveTimeValue = value
            End If
        End Set
    End Property 'set the active time value, displayed in the model

#End Region 'ActiveTimeValue

#Region "ActiveTimeValueDiscrete"

    ''' <summary>
    ''' Calls ActiveTimeStep once for the check and again for the lookup; when no step matches, it
    ''' returns the constant that RenderColorKey tests for.
    ''' </summary>
    Private Function ActiveTimeValueDiscrete() As Double
        If Items.ContainsKey(ActiveTimeStep()) Then
            Return Items(ActiveTimeStep()).TimeValue
        Else
            Return 1.0633823966279327E+37
        End If

    End Function 'time value of the active time step

#End Region 'ActiveTimeValueDiscrete

#Region "Animate"

    ''' <summary>
    ''' Animation state: the real time of the last update, and by default 5 seconds of real time per
    ''' pass over the whole duration.
    ''' </summary>
    Private IsAnimating As Boolean

    Private AnimationPreviousRealTime As Date

    Private _AnimationDuration As TimeSpan = TimeSpan.FromSeconds(5)

    ''' <summary>
    ''' Starting records the current time, so the first update advances only by time elapsed since
    ''' the toggle, not since an earlier run.
    ''' </summary>
    Public Sub AnimationToggle()

        If IsAnimating = True Then
            IsAnimating = False
        Else
            AnimationPreviousRealTime = Now
            IsAnimating = True
        End If

    End Sub 'toggle animation

#End Region 'Animate

#Region "Stop Animation"

    ''' <summary>
    ''' Unlike AnimationToggle, this always leaves animation off, and the active time stays where it
    ''' is.
    ''' </summary>
    Public Sub StopAnimation()

        IsAnimating = False

    End Sub 'stop animation

#End Region 'Stop Animation

#Region "AnimationDuration"

    Public ReadOnly Property AnimationDuration() As Double
        Get
            Return _AnimationDuration.TotalSeconds
        End Get
    End Property 'get the duration for one revolution

#End Region 'AnimationDuration


#Region "AnimateUpdate"

    ''' <summary>
    ''' Advances the active time in proportion to elapsed real time and returns True while
    ''' animating, even if the time did not move. Example: 250 ms elapsed over a 5 s pass adds 0.05;
    ''' from 0.98 this gives 1.03, and Mod 1 wraps it to 0.03.
    ''' </summary>
    Public Function AnimateUpdate() As Boolean

        If IsAnimating = True Then

            Dim currentRealTime As Date = Now 'current real time 

            Dim deltaTimePercent As Double = _
                (currentRealTime.Subtract(AnimationPreviousRealTime).TotalMilliseconds) / _AnimationDuration.TotalMilliseconds
            ' Storing the new time at once means each elapsed interval is counted only once.
            AnimationPreviousRealTime = currentRealTime

            Dim currentActiveTimePercent As Double = ActiveTimePercent()

            currentActiveTimePercent += deltaTimePercent

            currentActiveTimePercent = currentActiveTimePercent Mod 1 'in case it cycles around once or more at a time
            ActiveTimePercent = currentActiveTimePercent

            Return True

        End If
        Return False
    End Function 'update the animation

#End Region 'AnimateUpdate


#Region "CompareSolution"
    ''' <summary>
    ''' Walks only this collection's steps. A step with no match in the trial is reported as Absent,
    ''' while steps found only in the trial go unreported; each entry is prefixed with the leading
    ''' text and the step ID.
    ''' </summary>
    Public Function CompareSolution _
        (ByVal trialTimeSteps As TimeStepCollection, ByVal numberOfNodes As Integer, ByVal leadingText As String) _
         As String

        Dim message As New Text.StringBuilder

        For Each timeStepNo In Items.Keys

            Dim leadingtext1 As String = leadingText & "Time step " & CStr(timeStepNo) & vbTab
            If trialTimeSteps.Items.ContainsKey(timeStepNo) Then
                message.Append(Items(timeStepNo).CompareSolution _
                                     (trialTimeSteps.Items(timeStepNo), numberOfNodes, leadingtext1))
            Else
                message.Append(leadingtext1 & "Absent")
            End If

        Next
        Return message.ToString
    End Function

#End Region 'CompareSolution

#Region "ActiveValue"

    ''' <summary>
    ''' Values come from the step nearest the active time; without one, the same constant as
    ''' ActiveTimeValueDiscrete is returned.
    ''' </summary>
    Public Function ActiveNodeValue(fieldValue As FieldValueType, nodeId As Integer) As Double Implements IFieldValueGroup.ActiveNodeValue

        If Items.ContainsKey(ActiveTimeStep) Then
            Return Items(ActiveTimeStep).NodeFieldValue(fieldValue, nodeId)
        Else
            Return 1.0633823966279327E+37
        End If

    End Function

    ''' <summary>
    ''' Element counterpart of ActiveNodeValue, with the same fallback.
    ''' </summary>
    Public Function ActiveElementValue(fieldValue As FieldValueType, elemId As Integer, localNode As Integer) _
    As Double Implements IFieldValueGroup.ActiveElementValue

        If Items.ContainsKey(ActiveTimeStep) Then
            Return Items(ActiveTimeStep).ElementFieldValue(fieldValue, elemId, localNode)
        Else
            Return 1.0633823966279327E+37
        End If
    End Function 'active value

#End Region 'ActiveValue

#Region "ShowTimeGraph"

    ''' <summary>
    ''' Builds one curve of the active field at a node, one point per step in Items order with the
    ''' step's time on x. A step value equal to the fallback constant is plotted as Double.MaxValue,
    ''' and nothing is drawn when the summary has no active field.
    ''' </summary>
    Public Sub ShowTimeGraph(nodeId As Integer)
        Dim timeGraphData As New ZedGraph.PointPairList
        If FieldValuesSummary.ActiveFieldValue <> Nothing Then
            For Each currentStep In Items.Values
                If currentStep.NodeFieldValue(FieldValuesSummary.ActiveFieldValue, nodeId) = 1.0633823966279327E+37 Then
                    timeGraphData.Add(currentStep.TimeValue, Double.MaxValue)
                Else
                    timeGraphData.Add(currentStep.TimeValue, currentStep.NodeFieldValue(FieldValuesSummary.ActiveFieldValue, nodeId))
                End If
            Next

            WindowView.AddTimeGraphCurve(FieldValueName(FieldValuesSummary.ActiveFieldValue) & " at node " & CStr(nodeId), timeGraphData, "", Nothing, "", Nothing)
        End If
    End Sub 'show the graph telling the history of the value at a particular node

#End Region 'ShowTimeGraph

#Region "ViewChanges"

    ''' <summary>
    ''' A mesh rebuild is reported only for a deformed display with the Mesh flag pending.
    ''' </summary>
    Function DoesItNeedToRebuildMesh(ByVal isDeformed As Boolean) As Boolean _
        Implements IFieldValueGroup.DoesItNeedToRebuildMesh

        Return ViewChanges.Mesh And isDeformed

    End Function 'check if graphics need mesh rebuild

    Public Sub RebuiltMesh() Implements IFieldValueGroup.RebuiltMesh
        ViewChanges.Mesh = False
    End Sub

#End Region 'ViewChanges

#Region "FillTable"

    ''' <summary>
    ''' Columns 1 and 2 hold step ID and time, and each step's own columns start at columnOffset +
    ''' 2. A step is included when its time is at least StartTime and, unless EndTime is the
    ''' fallback constant, at most EndTime.
    ''' </summary>
    Public Function FillTable(ByVal table As TableData, ByVal columnOffset As Integer) As Integer _
    Implements IFieldValueGroup.FillTable

        'fill in the titles of the data columns
        table.HeaderName(1) = "Time step"
        table.HeaderName(2) = "Time"

        'fill in the values of the data
        For Each timeStepNo In Items.Keys

            If Items(timeStepNo).TimeValue >= table.Options.StartTime And (table.Options.EndTime = 1.0633823966279327E+37 Or Items(timeStepNo).TimeValue <= table.Options.EndTime) Then

                ' Rows the step adds start after this count; the loop writes ID and time into the
                ' first max(NumberOfAnyNodes, 1) of them, so with 3 nodes after 10 rows it fills
                ' rows 11 to 13.
                Dim startRow As Integer = table.NumberOfRows 'get the current count of rows
                Items(timeStepNo).FillTable(table, columnOffset + 2)
                For NodeCount = 1 To Math.Max(table.Options.NumberOfAnyNodes, 1)
                    table.ValueAt(startRow + NodeCount, 1) = timeStepNo
                    table.ValueAt(startRow + NodeCount, 2) = Items(timeStepNo).TimeValue
                Next
            End If
        Next
        ' Returns 3 whatever was filled.
        Return 3

    End Function 'fill in the table

#End Region 'FillTable

#Region "MaximumDisplacement"

    ''' <summary>
    ''' Taken from the summary, so it spans all steps, not just the active one.
    ''' </summary>
    Public Function MaximumDisplacement(XFieldValue As FieldValueType, YFieldValue As FieldValueType, _
                                        ZFieldValue As FieldValueType) As Double Implements IFieldValueGroup.MaximumDisplacement

        Return FieldValuesSummary.MaximumDisplacement(XFieldValue, YFieldValue, ZFieldValue)

    End Function

#End Region 'MaximumDisplacement

#Region "ActiveFieldValue"

    ''' <summary>
    ''' Reported from the summary, whose active settings each render copies into the step being
    ''' drawn.
    ''' </summary>
    Public Function ActiveFieldValueType() As FieldValueType _
    Implements IFieldValueGroup.ActiveFieldValueType

        Return FieldValuesSummary.ActiveFieldValueType
 End Function

#End Region 'ActiveFieldValue

End Class 'TimeSteps
