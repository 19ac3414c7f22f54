' Holds one time step's field values, reaction forces and total time, and passes most calls
' straight to its FieldValueCollection or ReactionForcesClass. TimeStepCollection owns these
' objects: it sets the time, feeds a shared summary through UpdateSummary and draws one step at a
' time with that summary's settings. WriteLimlFile writes field values and then reaction forces
' inside a timestep element, and ReadLimlFile reads them back in the same order.
Imports Microsoft.Xna.Framework.Graphics

Friend Class TimeStep

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region 'Constructors

#Region "DeepCopy"

    ''' <summary>
    ''' Field values and reaction forces are copied through their own DeepCopy methods, along with
    ''' the time.
    ''' </summary>
    Public Function DeepCopy() As TimeStep

        Dim newTimeStep As New TimeStep 'time step to store the copy
        newTimeStep.FieldValues = FieldValues.DeepCopy
        newTimeStep.ReactionForces = ReactionForces.DeepCopy
        newTimeStep._TimeValue = _TimeValue

        Return newTimeStep 'return the deep copy

    End Function

#End Region 'DeepCopy

#Region "NodeValues"

    ''' <summary>
    ''' Field values of this step only; the collection's summary is a separate object.
    ''' </summary>
    Dim FieldValues As New FieldValueCollection

    Default Public Property NodeFieldValue(ByVal fieldValue As FieldValueType, ByVal NodeID As Integer) As Double
        Get
            Return FieldValues.NodeValue(fieldValue, NodeID)
        End Get
        Set(ByVal value As Double)
            FieldValues.NodeValue(fieldValue, NodeID) = value
        End Set
    End Property

#End Region 'NodeValues

#Region "ElementValues"

    Public Property ElementFieldValue(ByVal fieldValue As FieldValueType, ByVal elemID As Integer, ByVal localNode As Integer) As Double
        Get
            Return FieldValues.ElementValue(fieldValue, elemID, localNode)
        End Get
        Set(ByVal value As Double)
            FieldValues.ElementValue(fieldValue, elemID, localNode) = value
        End Set

    End Property

#End Region 'ElementValues

#Region "FieldValueLoop"

    ReadOnly Property FieldValueTypes() As System.Collections.IEnumerable
        Get
            Return FieldValues.FieldValueTypes
        End Get
    End Property

#End Region 'FieldValueLoop

#Region "TimeValue"

    ''' <summary>
    ''' Written by TimeStepCollection's TimeValue setter, which also maintains the sorted time list;
    ''' setting TimeValue here directly leaves that list as it was.
    ''' </summary>
    Dim _TimeValue As Double 'totaltime associated with this timestep

    Property TimeValue() As Double
        Get
            Return _TimeValue
        End Get
        Set(newValue As Double)
            _TimeValue = newValue
        End Set
    End Property 'set and get the totaltime for this timestep

#End Region 'TimeValue

#Region "GenerateElementValues"

    Public Sub GenerateElementValues(ByVal Model As ModelData)

        FieldValues.GenerateElementValues(Model, Nothing)

    End Sub 'calculate stresses, strains and things

#End Region 'GenerateElementValues

#Region "GenerateNodalAveragedFieldValues"

    Public Sub GenerateNodalAveragedFieldValues(ByVal model As ModelData)

        FieldValues.GenerateNodalAveragedFieldValues(model)

    End Sub 'calculate stresses, strains and things

#End Region 'GenerateNodalAveragedFieldValues

#Region "DeleteElementValues"

    Public Sub DeleteElementValues()

        FieldValues.DeleteElementValues()

    End Sub 'delete all element values

#End Region 'DeleteElementValues

#Region "GenerateMagnitudes"

    Public Sub GenerateVectorMagnitudes()

        FieldValues.GenerateVectorMagnitudes()

    End Sub 'generate magnitudes of vetor values

#End Region 'GenerateMagnitudes

#Region "RenderGraphics"

    ''' <summary>
    ''' Minimum and maximum come from the passed collection rather than from this step, so a caller
    ''' passing its summary draws every step on one scale.
    ''' </summary>
    Public Sub RenderGraphics(ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect, ByVal forceTextureRebuild As Boolean, sourceOfMinAndMax As FieldValueCollection)

        FieldValues.RenderGraphics(model, xnaDevice, effect, forceTextureRebuild, sourceOfMinAndMax)

    End Sub 'flag graphics to render

#End Region 'RenderGraphics

#Region "CopyActiveSettingsFrom"

    Public Sub CopyActiveSettingsFrom(sourceFieldValues As FieldValueCollection)

        FieldValues.CopyActiveSettingsFrom(sourceFieldValues)

    End Sub

#End Region 'CopyActiveSettingsFrom

#Region "UpdateSummary"

    ''' <summary>
    ''' Merges this step into a summary that the caller creates.
    ''' </summary>
    Public Sub UpdateSummary(fieldValuesSummary As FieldValueCollection)

        FieldValues.UpdateSummary(fieldValuesSummary)

    End Sub

#End Region 'UpdateSummary

#Region "FillTable"

    Public Sub FillTable(table As TableData, columnOffset As Integer)

        FieldValues.FillTable(table, columnOffset)

    End Sub

#End Region 'FillTable

#Region "WriteLimlFile"

    ''' <summary>
    ''' The id and time are written as attributes before the child content; the collection's
    ''' ReadLimlFile reads them back from there.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal timeStepNo As Integer, model As ModelData, convertTemperatures As Boolean)

        Writer.WriteStartElement("timestep")
        Writer.WriteAttributeString("id", timeStepNo)
        Writer.WriteAttributeString("time", _TimeValue)
        FieldValues.WriteLimlFile(Writer, model, convertTemperatures)
        ReactionForces.WriteLimlFile(Writer)
        Writer.WriteEndElement()


    End Sub 'write timesteps

#End Region 'WriteLimlFile

#Region "ReadLimlFile"

    ''' <summary>
    ''' The iterator is on this step's timestep element, whose id and time the collection has
    ''' already read.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator, convertTemperatures As Boolean)

        FieldValues.ReadLimlFile(xpiter, convertTemperatures, False)
        ReactionForces.ReadLimlFile(xpiter)

    End Sub


#End Region 'ReadLimlFile

#Region "Reaction Forces"

    Private ReactionForces As New ReactionForcesClass

    Public Property ReactionForce(nodeID As Integer, Type As PointLoadType) As Double
        Get
            Return ReactionForces(nodeID, Type)
        End Get
        Set(value As Double)
            ReactionForces(nodeID, Type) = value
        End Set
    End Property

#End Region 'Reaction Forces

#Region "CompareSolution"
    ''' <summary>
    ''' Field-value differences come first, then reaction-force differences, joined into one string.
    ''' </summary>
    Public Function CompareSolution _
            (ByVal trialTimeStep As TimeStep, ByVal numberOfNodes As Integer, ByVal leadingText As String) As String

        Dim message = FieldValues.CompareSolution(trialTimeStep.FieldValues, leadingText, False)
        message &= ReactionForces.CompareSolution(trialTimeStep.ReactionForces, numberOfNodes, leadingText)
        Return message
    End Function

#End Region 'CompareSolution

End Class 'TimeStep
