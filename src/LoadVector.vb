' Holds a load as three LoadComponent values, one per axis, and tags it as using either x/y/z or
' u/v/w axis names. The constructors build the components from an XML node iterator, from three UI
' editors, from per-time-step dictionaries, or from three constant values, and each one sets the
' naming first. The naming flag only chooses labels: lowercase names for XML reading and writing,
' uppercase for editor captions, and suffixes for graph curves. Whatever the naming, the three
' fields always hold the first, second and third axis. Value queries, XML output, editor creation
' and graphing all forward to the components in that fixed order.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.XPath

Public Class LoadVector
    Private XComponent As LoadComponent
    Private YComponent As LoadComponent
    Private ZComponent As LoadComponent

    ''' <summary>
    ''' Selects only the axis labels used when reading, writing, editing and graphing; the stored
    ''' components are the same in both cases.
    ''' </summary>
    Private Enum coordinateType
        Xyz
        Uvw
    End Enum
    Private coordinateSystem As coordinateType

    Public Sub New(Optional ByVal uvw As Boolean = False)
        XComponent = New LoadComponent()
        YComponent = New LoadComponent()
        ZComponent = New LoadComponent()
        If uvw Then
            coordinateSystem = coordinateType.Uvw
        Else
            coordinateSystem = coordinateType.Xyz
        End If
    End Sub

    ''' <summary>
    ''' Reads each component from the iterator under its lowercase axis name, so a file written with
    ''' u/v/w names must be read back with uvw set to True, and one written with x/y/z names with
    ''' uvw set to False.
    ''' </summary>
    Public Sub New(ByVal xpiter As XPathNodeIterator, Optional ByVal uvw As Boolean = False)
        If uvw Then
            coordinateSystem = coordinateType.Uvw
        Else
            coordinateSystem = coordinateType.Xyz
        End If
        Dim XName As String = Nothing
        Dim YName As String = Nothing
        Dim ZName As String = Nothing
        Select Case coordinateSystem
            Case coordinateType.Xyz
                XName = "x"
                YName = "y"
                ZName = "z"
            Case coordinateType.Uvw
                XName = "u"
                YName = "v"
                ZName = "w"
        End Select
        XComponent = New LoadComponent(xpiter, XName)
        YComponent = New LoadComponent(xpiter, YName)
        ZComponent = New LoadComponent(xpiter, ZName)
    End Sub

    ''' <summary>
    ''' Expects at least three editors, taken by position as the first, second and third axis, which
    ''' is the order UiEditControls returns them in.
    ''' </summary>
    Public Sub New(ByVal UiEditData As IList(Of LoadComponentEditor), Optional ByVal uvw As Boolean = False)
        If uvw Then
            coordinateSystem = coordinateType.Uvw
        Else
            coordinateSystem = coordinateType.Xyz
        End If
        XComponent = New LoadComponent(UiEditData(0))
        YComponent = New LoadComponent(UiEditData(1))
        ZComponent = New LoadComponent(UiEditData(2))
    End Sub

    Public Sub New(ByVal timeStepListX As Dictionary(Of Integer, Double), ByVal timeStepListY As Dictionary(Of Integer, Double), ByVal timeStepListZ As Dictionary(Of Integer, Double), ByVal timeStepSize As Double, ByVal constraint As Boolean, Optional ByVal uvw As Boolean = False)
        If uvw Then
            coordinateSystem = coordinateType.Uvw
        Else
            coordinateSystem = coordinateType.Xyz
        End If
        XComponent = New LoadComponent(timeStepListX, timeStepSize, constraint)
        YComponent = New LoadComponent(timeStepListY, timeStepSize, constraint)
        ZComponent = New LoadComponent(timeStepListZ, timeStepSize, constraint)
    End Sub

    Public Sub New(ByVal timelessValueX As Double, ByVal timelessValueY As Double, ByVal timelessValueZ As Double, Optional ByVal uvw As Boolean = False)
        If uvw Then
            coordinateSystem = coordinateType.Uvw
        Else
            coordinateSystem = coordinateType.Xyz
        End If
        ' The Nothing is cast to InterpolationTable so the call binds to the LoadComponent
        ' overload that takes a value and a table.
        XComponent = New LoadComponent(timelessValueX, CType(Nothing, InterpolationTable))
        YComponent = New LoadComponent(timelessValueY, CType(Nothing, InterpolationTable))
        ZComponent = New LoadComponent(timelessValueZ, CType(Nothing, InterpolationTable))
    End Sub

    Public Function DeepCopy() As LoadVector
        ' The fresh components made by this constructor are replaced below. The coordinate system
        ' is copied explicitly because this constructor always starts with x/y/z.
        Dim NewLoadVector As New LoadVector(False)
        NewLoadVector.coordinateSystem = Me.coordinateSystem
        NewLoadVector.XComponent = XComponent.DeepCopy
        NewLoadVector.YComponent = YComponent.DeepCopy
        NewLoadVector.ZComponent = ZComponent.DeepCopy
        Return NewLoadVector
    End Function

    Public Function getXatTime(ByVal time As Double) As Double
        Return XComponent.GetValueByTime(time)
    End Function
    Public Function getYatTime(ByVal time As Double) As Double
        Return YComponent.GetValueByTime(time)
    End Function
    Public Function getZatTime(ByVal time As Double) As Double
        Return ZComponent.GetValueByTime(time)
    End Function
    Public Function getXtimeless() As Double
        Return XComponent.ConstantValue
    End Function
    Public Function getYtimeless() As Double
        Return YComponent.ConstantValue
    End Function
    Public Function getZtimeless() As Double
        Return ZComponent.ConstantValue
    End Function

    ''' <summary>
    ''' Writes the three components in order under the same lowercase names that the XML-reading
    ''' constructor looks up.
    ''' </summary>
    Public Sub WriteLimlFile(ByVal Writer As XmlWriter)
        Select Case coordinateSystem
            Case coordinateType.Xyz
                XComponent.WriteLimlFile(Writer, "x")
                YComponent.WriteLimlFile(Writer, "y")
                ZComponent.WriteLimlFile(Writer, "z")
            Case coordinateType.Uvw
                XComponent.WriteLimlFile(Writer, "u")
                YComponent.WriteLimlFile(Writer, "v")
                ZComponent.WriteLimlFile(Writer, "w")
        End Select

    End Sub

    Public Function UiEditControls(ByVal allowTimeDependence As Boolean, ByVal allowNone As Boolean) As IList(Of LoadComponentEditor)
        Dim UiEdit As New List(Of LoadComponentEditor)
        Dim XName As String = Nothing
        Dim YName As String = Nothing
        Dim ZName As String = Nothing
        Select Case coordinateSystem
            Case coordinateType.Xyz
                XName = "X"
                YName = "Y"
                ZName = "Z"
            Case coordinateType.Uvw
                XName = "U"
                YName = "V"
                ZName = "W"
        End Select
        Dim LoadComponentEditor As LoadComponentEditor = XComponent.UiEditControl(XName, allowTimeDependence, allowNone)
        ' The first editor sits at a left margin of 12, and each later editor starts at the
        ' previous editor's right edge plus that margin. With editors 200 wide, Y lands at 12 +
        ' 200 + 12 = 224 and Z at 224 + 200 + 12 = 436.
        LoadComponentEditor.Location = New Point(12, 115)
        UiEdit.Add(LoadComponentEditor)

        LoadComponentEditor = YComponent.UiEditControl(YName, allowTimeDependence, allowNone)
        LoadComponentEditor.Location = New Point(UiEdit(0).Left + UiEdit(0).Width + UiEdit(0).Left, 115)
        UiEdit.Add(LoadComponentEditor)

        LoadComponentEditor = ZComponent.UiEditControl(ZName, allowTimeDependence, allowNone)
        LoadComponentEditor.Location = New Point(UiEdit(1).Left + UiEdit(1).Width + UiEdit(0).Left, 115)
        UiEdit.Add(LoadComponentEditor)

        Return UiEdit
    End Function

    ''' <summary>
    ''' Sends all three curves in one call, each labelled with the given text plus a space and an
    ''' uppercase axis letter, such as label &amp; " U" for the first axis in u/v/w naming.
    ''' </summary>
    Public Sub ShowGraph(ByVal label As String, ByVal minTime As Double, ByVal maxTime As Double)
        Select Case coordinateSystem
            Case coordinateType.Xyz
                WindowView.AddTimeGraphCurve(label & " X", XComponent.GraphPoints(minTime, maxTime), label & " Y", YComponent.GraphPoints(minTime, maxTime), label & " Z", ZComponent.GraphPoints(minTime, maxTime))
            Case coordinateType.Uvw
                WindowView.AddTimeGraphCurve(label & " U", XComponent.GraphPoints(minTime, maxTime), label & " V", YComponent.GraphPoints(minTime, maxTime), label & " W", ZComponent.GraphPoints(minTime, maxTime))
        End Select
    End Sub
End Class
