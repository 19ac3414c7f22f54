Option Strict Off
Option Explicit On

Partial Friend Class ModelData

    Inherits ModelDataBase

    Public Sub ReadCOSMOS(ByVal COSMOS_File_Name As String)

        'This is a routine to read a COSMOS input file.
        Dim COSMOS_File_Number As Long
        Dim strRow As String
        Dim LineArray() As String
        ReDim LineArray(1)
        Dim TheTotalNodes As Long
        Dim TheNodeNumbers() As Integer
        Dim TheNode As Integer
        Dim TheElement As Integer
        Dim CoordinateSystem As Boolean
        Dim Modulus As Double
        Dim Poisson As Double
        Dim TheRunOn As Double
        Dim TheThickness As Double
        Dim ElementCounter As Integer
        Dim CosmosNodeNumber As Long

        ' Any runtime error in either pass jumps to MsgError. That includes a line with too few
        ' comma fields for the indexes read below, or a node number beyond the bounds of
        ' TheNodeNumbers.
        On Error GoTo MsgError

        'Open the input file.
        COSMOS_File_Number = FreeFile()
        Microsoft.VisualBasic.FileOpen(COSMOS_File_Number, COSMOS_File_Name, OpenMode.Input)

        ' Read the COSMOS data. Read it once to get an idea of how big the
        ' arrays are that we will need. We are forced to do this because
        ' COSMOS node numbers and element numbers can be anything, whereas LISA
        '8 zerobase from 1 upwards so that we can take advantage of the 
        'speed of zerobased node and element arrays. So to avoid total chaos,
        'we have to know how few or how many nodes and elements are in the COSMOS
        'file. In some files, the nodes and elements wont be sequential, so
        'we want to save memory where we can.

        'Reset all the counters.
        Me.Reset()

        'Set the analysis type to comply with the COSMOS file.
        Me.AnalysisType = AnalysisTypeType.Static3D

        'First, find out how many nodes and elements there are and if
        'the nodes are defined at global rectangular coordinates.

        'Purely for speed, make an array to hold the COSMOS node
        'numbers so that we can retrieve them later. 
        'This is an array that will hold the COSMOS node numbers
        'so that later on we can find the array index, which is the
        'corresponding LISA 8 node number. Element numbers do not
        'need to be held in a similar array because the LISA 8
        'element number and COSMOS element number are introduced
        'sequentially and uniquely.
        ReDim TheNodeNumbers(1000)

        ' Index n is given to the nth ND line in file order, starting at 1. If a COSMOS node
        ' number appears twice, the later index overwrites the earlier one, but both lines still
        ' count toward TheTotalNodes.
        Dim CurrentIndex As Integer = 1
        ' Every EL line is counted, including shapes the second pass does not handle. Those
        ' elements are still added, but no shape or nodes are written for them.
        Dim TotalCosmoslElements As Long = 0

        While Not EOF(COSMOS_File_Number)

            'Read a line from COSMOS.
            strRow = LineInput(COSMOS_File_Number)

            'Remove unwanted parts of the line.
            LineArray = Split(strRow, ",")
            ' An empty line gives an array with no elements. One empty slot is made so that
            ' LineArray(0) can be tested without an error.
            If UBound(LineArray) < 0 Then
                ReDim LineArray(0)
            End If

            'If there is material property information.
            If LineArray(0) = "MPROP" Then

                'If this is Young's modulus or Poisson ratio.
                If LineArray(1) = "1" And LineArray(2) = "EX" Then

                    'Read the Young's modulus.
                    Modulus = CommonCode.valdbl(LineArray(3))
                End If

                ' And evaluates both sides, so an MPROP line with fewer than three fields raises
                ' an error even when the first test fails.
                If LineArray(1) = "1" And LineArray(2) = "NUXY" Then

                    'Read Poisson's ratio.
                    Poisson = CommonCode.valdbl(LineArray(3))
                End If
            End If

            'If this is a change of coordinate frame.
            If LineArray(0) = "ACTSET" Then
                ' This flag is never cleared. Because the whole file is scanned before any
                ' coordinates are set, one ACTSET,CS line anywhere makes every node read as
                ' cylindrical.
                If LineArray(1) = "CS" Then

                    'If the coordinate frame is not global rectangular,
                    'then the nodes are read as cylindrical coordinates.
                    CoordinateSystem = True
                End If
            End If


            'If there are Real Constants.
            If LineArray(0) = "RCONST" Then

                'Read the runon.
                TheRunOn = Val(LineArray(5))
            End If

            'If the line is a node.
            If LineArray(0) = "ND" Then

                'Increase the number of Nodes by 1.
                TheTotalNodes = TheTotalNodes + 1

                'Get the COSMOS node number.
                CosmosNodeNumber = CType(Val(LineArray(1)), Long)

                ' The array is indexed by the COSMOS number itself. For example, node 1500 against
                ' a bound of 1000 grows the bound to 3000. COSMOS numbers never listed keep the
                ' index 0.
                If CosmosNodeNumber > UBound(TheNodeNumbers) Then
                    ReDim Preserve TheNodeNumbers(CosmosNodeNumber * 2)
                End If

                'Save the COSMOS node number for fast access later.
                TheNodeNumbers(CosmosNodeNumber) = CurrentIndex

                'Increment the node index counter
                CurrentIndex = CurrentIndex + 1

            End If

            'If there is an element on the line.
            If LineArray(0) = "EL" Then

                'Increase the number of COSMOS elements by 1.
                TotalCosmoslElements = TotalCosmoslElements + 1
            End If
        End While

        'Close the COSMOS file.
        Microsoft.VisualBasic.FileClose(COSMOS_File_Number)

        'Add the nodes and elements in the COSMOS file to LISA 8.
        For TheNode = 1 To TheTotalNodes
            ' Nodes are created at the origin and their coordinates are filled in on the second
            ' pass. The count must match CurrentIndex - 1, or the saved indexes would point past
            ' the nodes.
            Me.AddNode(0, 0, 0)
        Next

        For TheElement = 1 To TotalCosmoslElements
            Me.AddElement()
        Next

        'Open the COSMOS file to extract the rest of the data.
        COSMOS_File_Number = FreeFile()
        ' Reopening starts again at the top of the file. Because TheNodeNumbers is complete by
        ' now, an EL line can refer to a node defined later in the file.
        Microsoft.VisualBasic.FileOpen(COSMOS_File_Number, COSMOS_File_Name, OpenMode.Input)

        'Read each element of the COSMOS file.
        ElementCounter = 1
        ' ElementCounter advances only when one of the handled shapes below is matched, so
        ' elements are filled in the order they appear.
        While Not EOF(COSMOS_File_Number)

            'Read a line from COSMOS.
            strRow = LineInput(COSMOS_File_Number)

            'Remove unwanted parts of the line.
            LineArray = Split(strRow, ",")
            If UBound(LineArray) < 0 Then
                ReDim LineArray(0)
            End If

            'If the line is a node.
            If LineArray(0) = "ND" Then

                'Get the COSMOS node number.
                CosmosNodeNumber = CType(Val(LineArray(1)), Long)

                'Get the coordinates of the node.
                If CoordinateSystem Then

                    ' Field 2 is the radius and field 3 the angle in degrees. The first coordinate
                    ' is r*cos and Y is r*sin. For example, r = 10 and angle 30 give 8.660 and 5.
                    ' Field 4 is used as Z unchanged.
                    Me(TheNodeNumbers(CosmosNodeNumber), False) = CType(Val(LineArray(2)) * Math.Cos(Math.PI / 180 * Val(LineArray(3))), Double)
                    YGlobal(TheNodeNumbers(CosmosNodeNumber), False) = CType(Val(LineArray(2)) * Math.Sin(Math.PI / 180 * Val(LineArray(3))), Double)
                    ZGlobal(TheNodeNumbers(CosmosNodeNumber), False) = CType(Val(LineArray(4)), Double)
                Else
                    Me(TheNodeNumbers(CosmosNodeNumber), False) = CType(Val(LineArray(2)), Double)
                    YGlobal(TheNodeNumbers(CosmosNodeNumber), False) = CType(Val(LineArray(3)), Double)
                    ZGlobal(TheNodeNumbers(CosmosNodeNumber), False) = CType(Val(LineArray(4)), Double)
                End If

            ElseIf LineArray(0) = "EL" Then
                'If there is an element on the line.

                If LineArray(2) = "SF" And LineArray(4) = "6" Then
                    ' Only shell elements copy the RCONST value into the thickness, and the last
                    ' RCONST line in the file wins. With no SF element, the thickness passed to
                    ' the material stays 0.
                    ElementShape(ElementCounter) = ShapeType.TRI6
                    'Read the element nodes.
                    ElementNode(ElementCounter, 1) = TheNodeNumbers(CType(Val(LineArray(5)), Integer))
                    ' Fields 5-7 fill positions 1, 3 and 5, and fields 8-10 fill positions 2, 4
                    ' and 6, interleaving the two groups.
                    ElementNode(ElementCounter, 2) = TheNodeNumbers(CType(Val(LineArray(8)), Integer))
                    ElementNode(ElementCounter, 3) = TheNodeNumbers(CType(Val(LineArray(6)), Integer))
                    ElementNode(ElementCounter, 4) = TheNodeNumbers(CType(Val(LineArray(9)), Integer))
                    ElementNode(ElementCounter, 5) = TheNodeNumbers(CType(Val(LineArray(7)), Integer))
                    ElementNode(ElementCounter, 6) = TheNodeNumbers(CType(Val(LineArray(10)), Integer))

                    'Read the run on.
                    TheThickness = TheRunOn
                    'Increase the number of element by 1.
                    ElementCounter += 1
                End If

                ' Same interleaving for eight nodes: fields 5-8 go to positions 1, 3, 5 and 7, and
                ' fields 9-12 to positions 2, 4, 6 and 8.
                If LineArray(2) = "SF" And LineArray(4) = "8" Then
                    ElementShape(ElementCounter) = ShapeType.QUAD8
                    'Read the element nodes.
                    ElementNode(ElementCounter, 1) = TheNodeNumbers(CType(Val(LineArray(5)), Integer))
                    ElementNode(ElementCounter, 2) = TheNodeNumbers(CType(Val(LineArray(9)), Integer))
                    ElementNode(ElementCounter, 3) = TheNodeNumbers(CType(Val(LineArray(6)), Integer))
                    ElementNode(ElementCounter, 4) = TheNodeNumbers(CType(Val(LineArray(10)), Integer))
                    ElementNode(ElementCounter, 5) = TheNodeNumbers(CType(Val(LineArray(7)), Integer))
                    ElementNode(ElementCounter, 6) = TheNodeNumbers(CType(Val(LineArray(11)), Integer))
                    ElementNode(ElementCounter, 7) = TheNodeNumbers(CType(Val(LineArray(8)), Integer))
                    ElementNode(ElementCounter, 8) = TheNodeNumbers(CType(Val(LineArray(12)), Integer))

                    'Read the run on.
                    TheThickness = TheRunOn
                    'Increase the number of element by 1.
                    ElementCounter += 1
                End If

                If LineArray(2) = "VL" And LineArray(4) = "4" Then
                    'Store the element nodes.
                    ElementShape(ElementCounter) = ShapeType.TET4
                    'Read the element nodes.
                    ElementNode(ElementCounter, 1) = TheNodeNumbers(CType(Val(LineArray(5)), Integer))
                    ElementNode(ElementCounter, 2) = TheNodeNumbers(CType(Val(LineArray(6)), Integer))
                    ElementNode(ElementCounter, 3) = TheNodeNumbers(CType(Val(LineArray(7)), Integer))
                    ElementNode(ElementCounter, 4) = TheNodeNumbers(CType(Val(LineArray(8)), Integer))
                    'Increase the number of element by 1.
                    ElementCounter += 1

                End If

                ' The pyramid test runs first. An element whose fields 7=8, 9=10 and 11=12 all
                ' match is taken as a pyramid, not a wedge. The fields are compared as numbers, so
                ' "05" equals "5".
                If LineArray(2) = "VL" And LineArray(4) = "8" Then

                    'Store the element nodes.
                    'This section will require the use of other
                    'storage variables and elements depending on the
                    'shape of the element.

                    'If there are two points that are reapeated in the
                    'node list for the eight nodes, then the model
                    'contains a pyramid shape. If there is only one point
                    'which is repeated, then it is a trianguar wedge. If
                    'there are no points that are repeated, then it is a
                    'hexhedral shape.

                    'Is it a pyramid?
                    If Val(LineArray(9)) = Val(LineArray(10)) And _
                       Val(LineArray(11)) = Val(LineArray(12)) Then
                        ' Five nodes are kept from fields 5-9. Field 9 stands for the repeated
                        ' pair 9 and 10.
                        ElementShape(ElementCounter) = ShapeType.PYR5
                        'Read the element nodes.
                        ElementNode(ElementCounter, 1) = TheNodeNumbers(CType(Val(LineArray(5)), Integer))
                        ElementNode(ElementCounter, 2) = TheNodeNumbers(CType(Val(LineArray(6)), Integer))
                        ElementNode(ElementCounter, 3) = TheNodeNumbers(CType(Val(LineArray(7)), Integer))
                        ElementNode(ElementCounter, 4) = TheNodeNumbers(CType(Val(LineArray(8)), Integer))
                        ElementNode(ElementCounter, 5) = TheNodeNumbers(CType(Val(LineArray(9)), Integer))
                        'Is it a wedge?
                    ElseIf Val(LineArray(7)) = Val(LineArray(8)) And _
                            Val(LineArray(11)) = Val(LineArray(12)) Then
                        ' Fields 5-7 and 9-11 are kept. Fields 8 and 12 are dropped as the repeats
                        ' of 7 and 11.
                        ElementShape(ElementCounter) = ShapeType.WEDGE6
                        'Read the element nodes.
                        ElementNode(ElementCounter, 1) = TheNodeNumbers(CType(Val(LineArray(5)), Integer))
                        ElementNode(ElementCounter, 2) = TheNodeNumbers(CType(Val(LineArray(6)), Integer))
                        ElementNode(ElementCounter, 3) = TheNodeNumbers(CType(Val(LineArray(7)), Integer))
                        ElementNode(ElementCounter, 4) = TheNodeNumbers(CType(Val(LineArray(9)), Integer))
                        ElementNode(ElementCounter, 5) = TheNodeNumbers(CType(Val(LineArray(10)), Integer))
                        ElementNode(ElementCounter, 6) = TheNodeNumbers(CType(Val(LineArray(11)), Integer))
                        'Presume it is a hex.
                    Else
                        ' Fields 9-12 become nodes 1-4 and fields 5-8 become nodes 5-8, so the two
                        ' faces swap places.
                        ElementShape(ElementCounter) = ShapeType.HEX8
                        'Read the element nodes.
                        ElementNode(ElementCounter, 1) = TheNodeNumbers(CType(Val(LineArray(9)), Integer))
                        ElementNode(ElementCounter, 2) = TheNodeNumbers(CType(Val(LineArray(10)), Integer))
                        ElementNode(ElementCounter, 3) = TheNodeNumbers(CType(Val(LineArray(11)), Integer))
                        ElementNode(ElementCounter, 4) = TheNodeNumbers(CType(Val(LineArray(12)), Integer))
                        ElementNode(ElementCounter, 5) = TheNodeNumbers(CType(Val(LineArray(5)), Integer))
                        ElementNode(ElementCounter, 6) = TheNodeNumbers(CType(Val(LineArray(6)), Integer))
                        ElementNode(ElementCounter, 7) = TheNodeNumbers(CType(Val(LineArray(7)), Integer))
                        ElementNode(ElementCounter, 8) = TheNodeNumbers(CType(Val(LineArray(8)), Integer))
                    End If

                    ElementCounter += 1
                End If

                ' The ten fields 5-14 are copied in the same order.
                If LineArray(2) = "VL" And LineArray(4) = "10" Then

                    'Store the element nodes.
                    ElementShape(ElementCounter) = ShapeType.TET10
                    ElementNode(ElementCounter, 1) = TheNodeNumbers(CType(Val(LineArray(5)), Integer))
                    ElementNode(ElementCounter, 2) = TheNodeNumbers(CType(Val(LineArray(6)), Integer))
                    ElementNode(ElementCounter, 3) = TheNodeNumbers(CType(Val(LineArray(7)), Integer))
                    ElementNode(ElementCounter, 4) = TheNodeNumbers(CType(Val(LineArray(8)), Integer))
                    ElementNode(ElementCounter, 5) = TheNodeNumbers(CType(Val(LineArray(9)), Integer))
                    ElementNode(ElementCounter, 6) = TheNodeNumbers(CType(Val(LineArray(10)), Integer))
                    ElementNode(ElementCounter, 7) = TheNodeNumbers(CType(Val(LineArray(11)), Integer))
                    ElementNode(ElementCounter, 8) = TheNodeNumbers(CType(Val(LineArray(12)), Integer))
                    ElementNode(ElementCounter, 9) = TheNodeNumbers(CType(Val(LineArray(13)), Integer))
                    ElementNode(ElementCounter, 10) = TheNodeNumbers(CType(Val(LineArray(14)), Integer))

                    'Increase the number of element by 1.
                    ElementCounter += 1
                End If

                ' The corner groups swap as in HEX8. Fields 17-24 become nodes 9-16 and fields
                ' 13-16 become nodes 17-20.
                If LineArray(2) = "VL" And LineArray(4) = "20" Then

                    ElementShape(ElementCounter) = ShapeType.HEX20
                    'Store the element nodes.
                    ElementNode(ElementCounter, 1) = TheNodeNumbers(CType(Val(LineArray(9)), Integer))
                    ElementNode(ElementCounter, 2) = TheNodeNumbers(CType(Val(LineArray(10)), Integer))
                    ElementNode(ElementCounter, 3) = TheNodeNumbers(CType(Val(LineArray(11)), Integer))
                    ElementNode(ElementCounter, 4) = TheNodeNumbers(CType(Val(LineArray(12)), Integer))
                    ElementNode(ElementCounter, 5) = TheNodeNumbers(CType(Val(LineArray(5)), Integer))
                    ElementNode(ElementCounter, 6) = TheNodeNumbers(CType(Val(LineArray(6)), Integer))
                    ElementNode(ElementCounter, 7) = TheNodeNumbers(CType(Val(LineArray(7)), Integer))
                    ElementNode(ElementCounter, 8) = TheNodeNumbers(CType(Val(LineArray(8)), Integer))
                    ElementNode(ElementCounter, 9) = TheNodeNumbers(CType(Val(LineArray(17)), Integer))
                    ElementNode(ElementCounter, 10) = TheNodeNumbers(CType(Val(LineArray(18)), Integer))
                    ElementNode(ElementCounter, 11) = TheNodeNumbers(CType(Val(LineArray(19)), Integer))
                    ElementNode(ElementCounter, 12) = TheNodeNumbers(CType(Val(LineArray(20)), Integer))
                    ElementNode(ElementCounter, 13) = TheNodeNumbers(CType(Val(LineArray(21)), Integer))
                    ElementNode(ElementCounter, 14) = TheNodeNumbers(CType(Val(LineArray(22)), Integer))
                    ElementNode(ElementCounter, 15) = TheNodeNumbers(CType(Val(LineArray(23)), Integer))
                    ElementNode(ElementCounter, 16) = TheNodeNumbers(CType(Val(LineArray(24)), Integer))
                    ElementNode(ElementCounter, 17) = TheNodeNumbers(CType(Val(LineArray(13)), Integer))
                    ElementNode(ElementCounter, 18) = TheNodeNumbers(CType(Val(LineArray(14)), Integer))
                    ElementNode(ElementCounter, 19) = TheNodeNumbers(CType(Val(LineArray(15)), Integer))
                    ElementNode(ElementCounter, 20) = TheNodeNumbers(CType(Val(LineArray(16)), Integer))

                    'Increase the number of element by 1.
                    ElementCounter += 1
                End If
            End If
        End While

        'Close the COSMOS file.
        Microsoft.VisualBasic.FileClose(COSMOS_File_Number)

        'Set the properties for all the elements
        Materials.CreateIsotropicMaterial(Modulus, Poisson, TheThickness)
        Exit Sub

MsgError:
        MsgBox("COSMOS File Conversion Error ", MsgBoxStyle.Critical)
        Microsoft.VisualBasic.FileClose(COSMOS_File_Number)
        ' Unqualified Reset() binds to the class member, so the same Reset called at the start
        ' runs again after the message.
        Reset()
    End Sub

    ''' <summary>
    ''' An override of 0 means "use the current AnalysisType". An analysis type whose value is 0
    ''' therefore cannot be chosen through the override. The stored Integer is converted to VALID on
    ''' return.
    ''' </summary>
    Public Function ValidityGlobal(ByVal TheProperty As PropID, Optional ByVal overrideAnalysisType As AnalysisTypeType = 0) As VALID
        If overrideAnalysisType = 0 Then
            Return Validities(AnalysisType, TheProperty)
        End If
        Return Validities(overrideAnalysisType, TheProperty)
    End Function

End Class
