''' <summary>
''' Wraps a single LoadComponent and forwards each query, file write and graph request to it, so a
''' scalar load is a component under the default tag "value". The UI path returns a list holding one
''' editor, and the list-taking constructor reads back only that first editor, so the two must be
''' used as a pair.
''' </summary>
Public Class LoadScalar
    Private value As LoadComponent
    Public Sub New()
        Me.value = New LoadComponent
    End Sub
    Public Sub New(ByVal xpiter As Xml.XPath.XPathNodeIterator, Optional ByVal tagName As String = "value")
        Me.value = New LoadComponent(xpiter, tagName)
    End Sub
    Public Sub New(ByVal UiEditData As IList(Of LoadComponentEditor))
        ' Only the first editor is read, matching the single editor that UiEditControls returns.
        Me.value = New LoadComponent(UiEditData(0))
    End Sub
    Public Sub New(ByVal UiEditData As LoadComponentEditor)
        Me.value = New LoadComponent(UiEditData)
    End Sub
    Public Sub New(ByVal timeStepList As Dictionary(Of Integer, Double), ByVal timeStepSize As Double, ByVal constraint As Boolean)
        Me.value = New LoadComponent(timeStepList, timeStepSize, constraint)
    End Sub
    Public Sub New(ByVal timelessValue As Double)
        Me.value = New LoadComponent(timelessValue, Nothing)
    End Sub
    Public Function DeepCopy() As LoadScalar
        ' Starts from a fresh constant component and then replaces it with a deep copy, so the new
        ' scalar shares no table with this one.
        Dim out As New LoadScalar
        out.value = Me.value.DeepCopy()
        Return out
    End Function
    Public Function HasValueAtTime() As Boolean
        Return Me.value.HasValueAtTime()
    End Function
    Public Function HasValueTimeless() As Boolean
        Return Me.value.HasValueTimeless()
    End Function
    Public Function getValueAtTime(ByVal time As Double) As Double
        Return Me.value.GetValueByTime(time)
    End Function
    Public Function getValueTimeless() As Double
        ' Returns 0 unless the component is a constant.
        Return Me.value.ConstantValue
    End Function
    Public Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter, Optional ByVal tagName As String = "value")
        Me.value.WriteLimlFile(Writer, tagName)
    End Sub
    Public Function UiEditControls(ByVal allowTimeDependence As Boolean, ByVal allowNone As Boolean, Optional ByVal label As String = "") As IList(Of LoadComponentEditor)
        Dim EditControls As New List(Of LoadComponentEditor)
        Dim Control As LoadComponentEditor = Me.value.UiEditControl(label, allowTimeDependence, allowNone)
        ' Places the editor at a fixed position inside the parent form's layout.
        Control.Location = New Point(12, 115)
        EditControls.Add(Control)
        Return EditControls
    End Function
    Public Sub ShowGraph(ByVal label As String, ByVal minTime As Double, ByVal maxTime As Double)
        WindowView.AddTimeGraphCurve(label, Me.value.GraphPoints(minTime, maxTime), "", Nothing, "", Nothing)
    End Sub
End Class
