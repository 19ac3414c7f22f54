' Builds shell-element meshes for a cylindrical nozzle and for a cylinder wall with a round hole,
' adding nodes, four-node shell elements, inside-surface faces and a shell thickness to the given
' model. Nozzle computes its 32 by 13 nodes directly from closed-form coordinates.
' CylinderWithHole runs a fixed pipeline: ZYLMILOCHMasterElements lays out 20 eight-node master
' quads in a flat X-Y pattern, and ZYLMILOCHSchablone1 and ZYLMILOCHInterPol sample 21 points per
' quad through ZYLMILOCHSERENDIPITY. ZYLMILOCHDelDouble then drops coincident points and writes
' the rest to Zw.dat in the temp folder, and ZYLMILOCHGrundKoerper reads that file back and lifts
' the points onto a cylinder. Both public methods number their elements locally, then shift those
' numbers by the model's node count so they point at the nodes just added.
Partial Class MeshTools
#Region "zylindische Hülle"
    ''' <summary>
    ''' Meshes a tube of diameter DrmStut and height H_Stut as 32 angular strips of 12 four-node
    ''' shell elements, 384 in all, over 416 nodes. The bottom edge is shaped to sit on a shell of
    ''' diameter DrmShl, and ZYL selects how. The ByRef parameters are only read here.
    ''' </summary>
    Public Shared Sub Nozzle(ByVal model As ModelData, ByRef DrmStut As Double, ByRef DrmShl As Double, ByRef ZYL As Integer, ByRef H_Stut As Double, _
                    ByVal Thickness As Double, ByVal insideSurface As INamedSelection)

        ' NELEM is 32 strips times 12 elements per strip, and wanz is 32 strips times 13 nodes;
        ' the IZS and node loops below rely on both.
        Dim NELEM As Integer = 384
        Dim wanz As Integer = 416
        ' P9 holds the 13 axial offsets of a strip's node levels; index 0 is not used.
        Dim P9(13) As Double
        Dim H_stutz As Double
        Dim PHI As Double
        Dim I As Integer
        Dim XY As Double
        Dim shellElementNummern As List(Of Integer)

        H_stutz = H_Stut
        'Höhe in Teilabschnitte
        P9(1) = 0
        ' Axial spacing grows linearly: the k-th gap is k times H/78, and 1+2+...+12 = 78, so
        ' P9(13) equals the full height. With H_Stut = 78 the levels are 0, 1, 3, 6, 10, 15, 21,
        ' 28, 36, 45, 55, 66, 78, so the shortest elements sit at the bottom edge.
        P9(2) = P9(1) + H_stutz / 78
        P9(3) = P9(2) + H_stutz / 78 * 2
        P9(4) = P9(3) + H_stutz / 78 * 3
        P9(5) = P9(4) + H_stutz / 78 * 4
        P9(6) = P9(5) + H_stutz / 78 * 5
        P9(7) = P9(6) + H_stutz / 78 * 6
        P9(8) = P9(7) + H_stutz / 78 * 7
        P9(9) = P9(8) + H_stutz / 78 * 8
        P9(10) = P9(9) + H_stutz / 78 * 9
        P9(11) = P9(10) + H_stutz / 78 * 10
        P9(12) = P9(11) + H_stutz / 78 * 11
        P9(13) = P9(12) + H_stutz / 78 * 12

        'Koordinaten X,Y,Z N f NIJ inklusive R_Pad
        Dim R_Pad As Double
        ' R_Pad is the tube radius; every tube node lies at this distance from the Z axis.
        R_Pad = DrmStut / 2

        'Kreis mit 32 Knoten
        'x,y Schablone 11 Radialkoordinaten 1,2
        Dim X11(wanz), Y11(wanz) As Double
        Dim Z11(wanz) As Double
        Dim I_Zaehler, I_x, I_, J_ As Integer

        'Nummerieren auf der Schablone 1 von unten nach Oben
        I_Zaehler = 0
        PHI = 0
        ' Nodes are numbered strip by strip: node (J-1)*13 + level lies at angle (J-1)*11.25
        ' degrees, so the 13 nodes of a strip share X and Y and differ only in the Z set below.
        For J_ = 1 To 32
            For I_ = 1 To 13
                I_Zaehler = I_Zaehler + 1
                X11(I_Zaehler) = R_Pad * Math.Cos(PHI)
                Y11(I_Zaehler) = R_Pad * Math.Sin(PHI)

            Next I_
            ' Adds 360/32 degrees, converted to radians, which is 11.25 degrees per strip.
            PHI = PHI + 360.0# / 32.0# * Math.PI / 180.0#
        Next J_

        Dim IZS(384, 4), i_s As Integer
        I_Zaehler = 0
        ' Builds the 372 elements of strips 1 to 31. Corners 4 and 3 are consecutive nodes in one
        ' strip, and corners 1 and 2 are the same pair 13 numbers later in the next strip; element
        ' 1 is 14, 15, 2, 1.
        For i_s = 1 To NELEM - 12
            I_Zaehler = I_Zaehler + 1
            IZS(i_s, 4) = I_Zaehler
            I_Zaehler = I_Zaehler + 1
            IZS(i_s, 3) = I_Zaehler
            IZS(i_s, 2) = IZS(i_s, 3) + 13
            IZS(i_s, 1) = IZS(i_s, 4) + 13
            ' After each element the counter steps back one, so the next element starts on the
            ' current top node. The exception is when the counter has reached a strip's top node
            ' (a multiple of 13); then the next element starts at the bottom of the following
            ' strip. Element 12 ends on node 13, and element 13 starts at 14, 15.
            If (I_Zaehler Mod 13 <> 0) Then
                I_Zaehler = I_Zaehler - 1
            End If
        Next i_s
        'Randelement
        IZS(373, 4) = 404
        IZS(373, 3) = 405
        IZS(373, 2) = 2
        IZS(373, 1) = 1

        IZS(374, 4) = 405
        IZS(374, 3) = 406
        IZS(374, 2) = 3
        IZS(374, 1) = 2

        IZS(375, 4) = 406
        IZS(375, 3) = 407
        IZS(375, 2) = 4
        IZS(375, 1) = 3

        IZS(376, 4) = 407
        IZS(376, 3) = 408
        IZS(376, 2) = 5
        IZS(376, 1) = 4


        IZS(377, 4) = 408
        IZS(377, 3) = 409
        IZS(377, 2) = 6
        IZS(377, 1) = 5

        IZS(378, 4) = 409
        IZS(378, 3) = 410
        IZS(378, 2) = 7
        IZS(378, 1) = 6


        IZS(379, 4) = 410
        IZS(379, 3) = 411
        IZS(379, 2) = 8
        IZS(379, 1) = 7

        IZS(380, 4) = 411
        IZS(380, 3) = 412
        IZS(380, 2) = 9
        IZS(380, 1) = 8

        IZS(381, 4) = 412
        IZS(381, 3) = 413
        IZS(381, 2) = 10
        IZS(381, 1) = 9

        IZS(382, 4) = 413
        IZS(382, 3) = 414
        IZS(382, 2) = 11
        IZS(382, 1) = 10

        IZS(383, 4) = 414
        IZS(383, 3) = 415
        IZS(383, 2) = 12
        IZS(383, 1) = 11

        IZS(384, 4) = 415
        IZS(384, 3) = 416
        IZS(384, 2) = 13
        IZS(384, 1) = 12

        I_Zaehler = 0
        ' With ZYL = -1, every level except the top follows Z = sqrt((DrmShl/2)^2 - X^2) + P9. The
        ' bottom ring therefore lies on a cylinder whose axis runs along Y, and the upper levels
        ' are that curve lifted by P9. Level 13 is set flat at DrmShl/2 + H_Stut. Math.Sqrt
        ' returns NaN if the tube radius exceeds DrmShl/2.
        If (ZYL = -1) Then

            For I_x = 1 To wanz
                I_Zaehler = I_Zaehler + 1
                If (I_Zaehler <> 13) Then

                    Z11(I_x) = Math.Sqrt((DrmShl / 2) ^ 2 - (X11(I_x)) ^ 2) + P9(I_Zaehler)

                Else

                    Z11(I_x) = DrmShl / 2 + P9(I_Zaehler)

                End If

                ' I_Zaehler is the level within the current strip; it restarts after every 13th
                ' node.
                If (I_x Mod 13 = 0) Then
                    I_Zaehler = 0
                End If
            Next I_x

        Else

            For I_x = 1 To wanz
                I_Zaehler = I_Zaehler + 1
                ' Otherwise Z uses the node's distance from the Z axis, which is R_Pad for every
                ' node. Each level is thus a flat ring at sqrt(|(DrmShl/2)^2 - R_Pad^2|) + P9, and
                ' Math.Abs keeps the root real when R_Pad is the larger.
                XY = Math.Sqrt((X11(I_x)) ^ 2 + (Y11(I_x)) ^ 2)
                Z11(I_x) = Math.Sqrt(Math.Abs((DrmShl / 2) ^ 2 - (XY) ^ 2)) + P9(I_Zaehler)

                If (I_x Mod 13 = 0) Then
                    I_Zaehler = 0
                End If
            Next I_x

        End If

        'Koordinaten X,Y,Z N f NIJ Knotenvergabe

        For I = 1 To wanz
            ' Nodes are added in local order 1 to 416, so local node k becomes the k-th of the
            ' nodes just added.
            model.AddNode(X11(I), Y11(I), Z11(I))
        Next

        'Knotennummerierung Elemente
        shellElementNummern = New List(Of Integer)

        For I = 1 To NELEM

            ' Shifts local numbers onto global ones, reading NNGESGlobal as the number of the last
            ' node added. If NNGESGlobal is 1416 after adding, local node 1 becomes 1 + 1416 - 416
            ' = 1001.
            IZS(I, 1) = IZS(I, 1) + model.NNGESGlobal - wanz
            IZS(I, 2) = IZS(I, 2) + model.NNGESGlobal - wanz
            IZS(I, 3) = IZS(I, 3) + model.NNGESGlobal - wanz
            IZS(I, 4) = IZS(I, 4) + model.NNGESGlobal - wanz

            model.AddElement(ShapeType.shell, IZS(I, 1), IZS(I, 2), IZS(I, 3), IZS(I, 4))

            ' NEGESGlobal is read right after AddElement, so the list collects the number of each
            ' element created here for the thickness assignment below.
            shellElementNummern.Add(model.NEGESGlobal)

            ' Face 6 of each new element is added to insideSurface.
            model.NamedSelections.AddFace(insideSurface, New AFace(model.NEGESGlobal, 6))


        Next


        ' Thickness is assigned once, to the 384 elements of this tube.
        model.CreateShellMaterial(Thickness, shellElementNummern)

    End Sub

    ''' <summary>
    ''' Meshes a cylinder wall with a round hole of diameter DrmPad. A flat pattern is built,
    ''' densified and stripped of duplicate points, lifted onto a cylinder of diameter DrmShl,
    ''' passed through ZYLMILOCHCONNECTIVITY, and then added to the model as 376 nodes and 320 shell
    ''' elements.
    ''' </summary>
    Public Shared Sub CylinderWithHole(ByVal model As ModelData, ByRef DrmPad As Double, ByRef DrmShl As Double, ByRef Laenge As Double, ByRef LaengeposY As Double, _
                    ByVal Thickness As Double, ByVal insideSurface As INamedSelection)

        ' NELEM is the number of master elements and must not exceed the 20 defined in
        ' ZYLMILOCHMasterElements.
        Dim NELEM As Integer = 20 'Element harmonisieren
        Dim NNODE As Integer ' Globale Knoten Nummern ohne Doppelte.
        Dim coordinates As Double(,)
        ' NDIM is passed ByRef as ZYLMILOCHInterPol's point counter, which starts it at 0 and
        ' leaves the number of interpolated points in it.
        Dim NDIM As Integer = 376
        Dim Laenge_KOERPER As Double
        Dim T(,) As Integer
        Dim TAnzahl As Integer
        Dim I, J As Integer
        Dim PHI, DRM As Double

        Dim LPSI(,) As Integer
        Dim Schablone() As Integer
        Dim shellElementNummern As List(Of Integer)
        ' coordinatesOutSize is the number of master nodes (88), and basisSize is the number of
        ' sample points per master element (21). Together they size LPSI, PSI1, ETA1 and the
        ' X1/Y1/Z1 buffers.
        Dim coordinatesOutSize As Integer = 88
        Dim basisSize As Integer = 21
        Dim PSI1(), ETA1() As Double
        Dim R, S As Double
        Dim X1(coordinatesOutSize * 4 * basisSize) As Double
        Dim Y1(coordinatesOutSize * 4 * basisSize) As Double
        Dim Z1(coordinatesOutSize * 4 * basisSize) As Double
        Dim mittelPunkt As Integer
        ' Laenge_KOERPER and mittelPunkt hold the same difference, but mittelPunkt is an Integer.
        ' VB therefore rounds it to the nearest whole number, with halves going to even, so 2.5
        ' becomes 2.
        Laenge_KOERPER = Laenge - LaengeposY
        '************Zylinder und ZYL-Rohr zusammen*******************
        LPSI = New Integer(basisSize, coordinatesOutSize) {}
        T = New Integer(321, 4) {}
        Schablone = New Integer(32) {}
        PSI1 = New Double(basisSize) {}
        ETA1 = New Double(basisSize) {}
        ' R is the shell radius and S is the hole radius; the master pattern is expressed in terms
        ' of these.
        R = DrmShl / 2
        S = DrmPad / 2
        mittelPunkt = Laenge - LaengeposY
        ' The order matters: master nodes and elements first, then the sample pattern, then
        ' interpolation. ZYLMILOCHDelDouble must write Zw.dat before ZYLMILOCHGrundKoerper reopens
        ' it with the file number left in TAnzahl.
        ZYLMILOCHMasterElements(NELEM, coordinatesOutSize, X1, Y1, LPSI, R, S)

        ZYLMILOCHSchablone1(PSI1, ETA1)

        ' basisSize is passed as InterPol's per-element point count, and NDIM receives the running
        ' total, 20 x 21 = 420 after the call.
        coordinates = ZYLMILOCHInterPol(basisSize, NELEM, LPSI, X1, Y1, ETA1, PSI1, NDIM)

        ' TAnzahl receives the file number, and NDIM shrinks to the number of distinct points.
        ZYLMILOCHDelDouble(TAnzahl, NDIM, coordinates, DrmShl, Laenge)

        ' Reads the distinct points back into X1 and Y1 and fills Z1; entries after those, up to
        ' 504, are zero.
        ZYLMILOCHGrundKoerper(TAnzahl, NDIM, R, X1, Y1, Z1)
        ZYLMILOCHCONNECTIVITY(TAnzahl, NDIM, NELEM, coordinatesOutSize, X1, Y1, Z1, R, S, mittelPunkt, LaengeposY, Laenge_KOERPER, T)

        ' 36 + 340 = 376 nodes are added below, taken from X1/Y1/Z1 entries 1 to 376.
        NNODE = 36 + 340 'Globele Knoten Nummerierung

        ' From here on TAnzahl no longer holds the file number; it is the number of elements read
        ' from T.
        TAnzahl = 320

        'Koordinaten X, Y, Z und inklusive Radie DrmPad
        J = 0
        PHI = 0
        DRM = DrmPad / 2
        ' Schablone lists 32 node numbers in the order the angle advances; their coordinates are
        ' replaced by points on the hole edge.
        Schablone(1) = 86
        Schablone(2) = 218
        Schablone(3) = 221
        Schablone(4) = 226

        Schablone(5) = 205
        Schablone(6) = 204
        Schablone(7) = 203
        Schablone(8) = 202

        Schablone(9) = 189
        Schablone(10) = 188
        Schablone(11) = 187
        Schablone(12) = 186

        Schablone(13) = 169
        Schablone(14) = 164
        Schablone(15) = 161
        Schablone(16) = 156

        Schablone(17) = 153
        Schablone(18) = 148
        Schablone(19) = 145
        Schablone(20) = 140

        Schablone(21) = 122
        Schablone(22) = 123
        Schablone(23) = 124
        Schablone(24) = 125

        Schablone(25) = 110
        Schablone(26) = 111
        Schablone(27) = 112
        Schablone(28) = 113

        Schablone(29) = 70
        Schablone(30) = 75
        Schablone(31) = 78
        Schablone(32) = 83


        For I = 1 To 32
            J = J + 1

            ' Each listed node moves to radius DrmPad/2 in X-Y, at steps of 11.25 degrees, with Z
            ' on the cylinder X^2 + Z^2 = (DrmShl/2)^2. These are the same positions as Nozzle's
            ' bottom ring with ZYL = -1, provided DrmPad equals DrmStut and both use the same
            ' DrmShl.
            X1(Schablone(J)) = DRM * Math.Cos(PHI)
            Y1(Schablone(J)) = DRM * Math.Sin(PHI)
            Z1(Schablone(J)) = Math.Sqrt((DrmShl / 2) ^ 2 - (X1(Schablone(J))) ^ 2)
            PHI = PHI + 360.0# / 32.0# * Math.PI / 180.0#
        Next

        'Knotenvergabe
        For I = 1 To NNODE
            ' Each node is created at the origin and then moved: X through the model's default
            ' indexed property, and Y and Z through YGlobal and ZGlobal. All three address the
            ' node just added by NNGESGlobal.
            model.AddNode(0, 0, 0)
            model(model.NNGESGlobal, False) = X1(I)
            model.YGlobal(model.NNGESGlobal, False) = Y1(I)
            model.ZGlobal(model.NNGESGlobal, False) = Z1(I)
        Next I

        'Knotennummerierung der Elemente
        shellElementNummern = New List(Of Integer)
        For I = 1 To TAnzahl

            ' This is the same shift as in Nozzle: element node numbers 1 to 376 are moved onto
            ' the numbers of the nodes added above.
            T(I, 1) = T(I, 1) + model.NNGESGlobal - NNODE
            T(I, 2) = T(I, 2) + model.NNGESGlobal - NNODE
            T(I, 3) = T(I, 3) + model.NNGESGlobal - NNODE
            T(I, 4) = T(I, 4) + model.NNGESGlobal - NNODE
            model.AddElement(ShapeType.shell, T(I, 1), T(I, 2), T(I, 3), T(I, 4))
            shellElementNummern.Add(model.NEGESGlobal)
            ' As in Nozzle, face 6 of each element goes into insideSurface, and the element
            ' numbers are collected for a single thickness assignment.
            model.NamedSelections.AddFace(insideSurface, New AFace(model.NEGESGlobal, 6))


        Next

        model.CreateShellMaterial(Thickness, shellElementNummern)

    End Sub
    '******************MILOCH************************************
    '************Zylinder mit grossem Lock*********************
    Private Shared Sub ZYLMILOCHMasterElements(ByRef NELEM As Integer, ByRef NNODE As Integer, ByRef X As Double(), ByRef Y As Double(), ByRef LNODS As Integer(,), ByRef R As Double, ByRef S As Double)
        ' Fills X/Y entries 1 to 88 with a flat pattern spanning X from 0 to 2R and Y from R to
        ' 5R, with the hole centred at (R, 3R) and radius S. It also copies 20 eight-node elements
        ' into LNODS. LSQRT2 + LSQRT2H equals R, so with R = 1 the bottom-row corner nodes sit at
        ' X = 0, 0.293, 1, 1.707 and 2.
        Dim LSQRT2 As Double
        Dim LSQRT2H As Double
        Dim H As Double
        Dim NELEM2 As Integer
        Dim I As Integer

        LSQRT2 = R * (1.0# - 0.5 * Math.Sqrt(2.0#))
        LSQRT2H = R * (0.5 * Math.Sqrt(2.0#))
        ' H is S times cos 45 degrees, so (R ± H, 3R ± H) are the four diagonal points of the hole
        ' circle, nodes 35 to 38.
        H = S * (0.5 * Math.Sqrt(2.0#))
        '1-9
        X(1) = 0.0#
        Y(1) = R
        X(2) = LSQRT2 / 2
        Y(2) = R
        X(3) = LSQRT2
        Y(3) = R
        X(4) = LSQRT2 + LSQRT2H / 2.0#
        Y(4) = R
        X(5) = LSQRT2 + LSQRT2H
        Y(5) = R

        X(6) = R + LSQRT2H / 2
        Y(6) = R
        X(7) = R + LSQRT2H
        Y(7) = R

        X(8) = R + LSQRT2H + LSQRT2 / 2.0#
        Y(8) = R
        X(9) = 2.0 * R
        Y(9) = R

        '10-14
        X(10) = 0.0#
        Y(10) = 1.5 * R
        X(11) = LSQRT2
        Y(11) = R * 1.5
        X(12) = LSQRT2 + LSQRT2H
        Y(12) = R * 1.5
        X(13) = R + LSQRT2H
        Y(13) = R * 1.5
        X(14) = 2.0 * R
        Y(14) = R * 1.5

        '15-23
        X(15) = 0.0#
        Y(15) = 2.0 * R
        X(16) = LSQRT2 / 2.0#
        Y(16) = 2.0 * R
        X(17) = LSQRT2
        Y(17) = 2.0 * R
        X(18) = LSQRT2 + LSQRT2H / 2.0#
        Y(18) = 2.0 * R
        X(19) = LSQRT2 + LSQRT2H
        Y(19) = 2.0 * R
        X(20) = R + LSQRT2H / 2.0#
        Y(20) = 2.0 * R
        X(21) = R + LSQRT2H
        Y(21) = 2.0 * R
        X(22) = 2.0 * R - LSQRT2 / 2
        Y(22) = 2.0 * R
        X(23) = R * 2.0
        Y(23) = 2.0 * R

        'Hülle 24-34'#########
        X(24) = 0.0#
        Y(24) = 2.5 * R

        X(25) = (LSQRT2 + (R - H)) / 2.0#
        Y(25) = (2.0 * R + (3.0 * R - H)) / 2.0#

        X(26) = R
        Y(26) = (3.0 * R - S + 2.0 * R) / 2

        X(27) = (R + LSQRT2H + (R + H)) / 2.0#
        Y(27) = (2.0 * R + 3.0 * R - H) / 2.0#

        X(28) = R * 2.0
        Y(28) = 2.5 * R

        X(29) = 0.0#
        Y(29) = 3.0 * R
        X(30) = (R - S) / 4.5
        Y(30) = 3.0 * R
        X(31) = R - S
        Y(31) = 3.0 * R
        X(32) = R + S
        Y(32) = 3.0 * R
        X(33) = R * 2.0 - (R - S) / 4.5
        Y(33) = 3.0 * R
        X(34) = R * 2.0
        Y(34) = 3.0 * R

        X(35) = R - H
        Y(35) = 3.0 * R - H

        X(36) = R + H
        Y(36) = 3.0 * R - H

        X(67) = R
        Y(67) = 3.0 * R - S

        X(37) = R - H
        Y(37) = 3.0 * R + H

        X(38) = R + H
        Y(38) = 3.0 * R + H

        X(39) = 0.0#
        Y(39) = 3.0 * R + R / 2.0#

        X(40) = (LSQRT2 + R - H) / 2.0#
        Y(40) = (4.0 * R + 3.0 * R + H) / 2.0#

        X(68) = R
        Y(68) = 3.0 * R + S

        X(41) = R
        Y(41) = (3.0 * R + S + 4 * R) / 2
        X(42) = (R + LSQRT2H + R + H) / 2.0#
        Y(42) = (4.0 * R + 3.0 * R + H) / 2.0#

        X(43) = 2.0 * R
        Y(43) = 3.0 * R + R / 2.0#
        X(44) = 0.0#
        Y(44) = 4.0 * R
        X(45) = LSQRT2 / 2
        Y(45) = 4.0 * R
        X(46) = LSQRT2
        Y(46) = 4.0 * R
        X(47) = LSQRT2 + LSQRT2H / 2
        Y(47) = 4.0 * R
        X(48) = R
        Y(48) = 4.0 * R
        X(49) = R + LSQRT2H / 2
        Y(49) = 4.0 * R
        X(50) = R + LSQRT2H
        Y(50) = 4.0 * R
        X(51) = 2 * R - LSQRT2 / 2
        Y(51) = 4.0 * R
        X(52) = 2 * R
        Y(52) = 4.0 * R

        X(53) = 0.0#
        Y(53) = 4.0 * R + R / 2.0#
        X(54) = LSQRT2
        Y(54) = 4.0 * R + R / 2.0#
        X(55) = R
        Y(55) = 4.0 * R + R / 2.0#
        X(56) = 2 * R - LSQRT2
        Y(56) = 4.0 * R + R / 2.0#
        X(57) = 2 * R
        Y(57) = 4.0 * R + R / 2.0#

        X(58) = 0.0#
        Y(58) = 5.0 * R
        X(59) = LSQRT2 / 2
        Y(59) = 5.0 * R
        X(60) = LSQRT2
        Y(60) = 5.0 * R
        X(61) = LSQRT2 + LSQRT2H / 2
        Y(61) = 5.0 * R
        X(62) = R
        Y(62) = 5.0 * R
        X(63) = R + LSQRT2H / 2
        Y(63) = 5.0 * R
        X(64) = 2 * R - LSQRT2
        Y(64) = 5.0 * R
        X(65) = 2 * R - LSQRT2 / 2
        Y(65) = 5.0 * R
        X(66) = 2 * R
        Y(66) = 5.0 * R

        ' Whatever the angle given, nodes 69 to 72, 76, 78, 83 and 85 each lie at distance S from
        ' (R, 3R), because cos^2 + sin^2 = 1. The element table uses them as mid-side nodes on the
        ' hole edge.
        X(69) = R - S * Math.Cos(1289.1550390443522)
        Y(69) = 3.0 * R - S * Math.Sin(1289.1550390443522)

        X(70) = R + S * Math.Cos(1289.1550390443522)
        Y(70) = 3.0 * R - S * Math.Sin(1289.1550390443522)

        X(71) = R - S * Math.Cos(1289.1550390443522)
        Y(71) = 3.0 * R + S * Math.Sin(1289.1550390443522)

        X(72) = R + S * Math.Cos(1289.1550390443522)
        Y(72) = 3.0 * R + S * Math.Sin(1289.1550390443522)


        X(73) = 0.0#
        Y(73) = (2.0 * R + 2.5 * R) / 2.0#
        X(74) = (R - H + 0.0#) / 4.0#
        Y(74) = (2.5 * R + 3.0 * R - H) / 2.0#

        Dim tt As Double
        ' Node 74's Y is replaced by the point at X(74) on the straight line from node 24 (0,
        ' 2.5R) to node 35, so this mid-side node lies on that element edge. Node 81 reuses the
        ' same Y on the mirrored side, between nodes 36 and 28.
        tt = (Y(35) - Y(24)) / (X(35) - X(24)) * X(74) + Y(24)
        Y(74) = tt

        X(75) = 0.0#
        Y(75) = (2.5 * R + 3.0 * R) / 2.0#
        X(76) = R + S * Math.Sin(1289.1550390443522)
        Y(76) = 3.0 * R + S * Math.Cos(1289.1550390443522)
        X(77) = 0.0#
        Y(77) = 3.25 * R
        X(78) = R + S * Math.Sin(1289.1550390443522)
        Y(78) = 3.0 * R - S * Math.Cos(1289.1550390443522)
        X(79) = (0.0 + R - H) / 4.0#
        Y(79) = (3.0 * R + R / 2.0# + 3.0 * R + H) / 2.0#


        Dim n As Double
        ' Likewise, node 79 is placed on the line from node 39 (0, 3.5R) to node 37, and node 87
        ' mirrors it between nodes 38 and 43.
        n = (Y(37) - Y(39)) / (X(37) - X(39)) * X(79) + Y(39)
        Y(79) = n
        X(80) = 0.0#
        Y(80) = 3.75 * R
        X(81) = R * 2.0 - (R - H) / 4.0#
        Y(81) = (2.5 * R + 3.0 * R - H) / 2.0#

        Y(81) = tt


        X(82) = 2.0 * R
        Y(82) = (2.0 * R + 2.5 * R) / 2.0#
        X(83) = R - S * Math.Sin(1289.1550390443522)
        Y(83) = 3.0 * R + S * Math.Cos(1289.1550390443522)
        X(84) = 2.0 * R
        Y(84) = 2.75 * R

        X(85) = R - S * Math.Sin(1289.1550390443522)
        Y(85) = 3.0 * R - S * Math.Cos(1289.1550390443522)
        X(86) = 2.0 * R
        Y(86) = 3.25 * R

        X(87) = R * 2.0 - (R - H) / 4.0#
        Y(87) = (3.0 * R + H + 3.0 * R + R / 2.0#) / 2.0#


        Y(87) = n

        X(88) = 2.0 * R

        Y(88) = 3.75 * R

        'ELementnummerierung

        Dim HIERLNODS(19, 7) As Integer


        ' Each row lists one element's nodes alternating corner and mid-side around its edges, in
        ' the order ZYLMILOCHSERENDIPITY expects. The first entry is the corner that maps to PSI =
        ' 0, ETA = 0.
        HIERLNODS(0, 0) = 1
        HIERLNODS(0, 1) = 2
        HIERLNODS(0, 2) = 3
        HIERLNODS(0, 3) = 11
        HIERLNODS(0, 4) = 17
        HIERLNODS(0, 5) = 16
        HIERLNODS(0, 6) = 15
        HIERLNODS(0, 7) = 10


        HIERLNODS(1, 0) = 3
        HIERLNODS(1, 1) = 4
        HIERLNODS(1, 2) = 5
        HIERLNODS(1, 3) = 12
        HIERLNODS(1, 4) = 19
        HIERLNODS(1, 5) = 18
        HIERLNODS(1, 6) = 17
        HIERLNODS(1, 7) = 11


        HIERLNODS(2, 0) = 5
        HIERLNODS(2, 1) = 6
        HIERLNODS(2, 2) = 7
        HIERLNODS(2, 3) = 13
        HIERLNODS(2, 4) = 21
        HIERLNODS(2, 5) = 20
        HIERLNODS(2, 6) = 19
        HIERLNODS(2, 7) = 12


        HIERLNODS(3, 0) = 7
        HIERLNODS(3, 1) = 8
        HIERLNODS(3, 2) = 9
        HIERLNODS(3, 3) = 14
        HIERLNODS(3, 4) = 23
        HIERLNODS(3, 5) = 22
        HIERLNODS(3, 6) = 21
        HIERLNODS(3, 7) = 13


        HIERLNODS(4, 0) = 36
        HIERLNODS(4, 1) = 81
        HIERLNODS(4, 2) = 28

        HIERLNODS(4, 3) = 84
        HIERLNODS(4, 4) = 34
        HIERLNODS(4, 5) = 33
        HIERLNODS(4, 6) = 32
        HIERLNODS(4, 7) = 78

        HIERLNODS(5, 0) = 21
        HIERLNODS(5, 1) = 22
        HIERLNODS(5, 2) = 23

        HIERLNODS(5, 3) = 82

        HIERLNODS(5, 4) = 28

        HIERLNODS(5, 5) = 81
        HIERLNODS(5, 6) = 36

        HIERLNODS(5, 7) = 27


        HIERLNODS(6, 0) = 19
        HIERLNODS(6, 1) = 20
        HIERLNODS(6, 2) = 21

        HIERLNODS(6, 3) = 27
        HIERLNODS(6, 4) = 36
        HIERLNODS(6, 5) = 70
        HIERLNODS(6, 6) = 67

        HIERLNODS(6, 7) = 26

        HIERLNODS(7, 0) = 17
        HIERLNODS(7, 1) = 18
        HIERLNODS(7, 2) = 19
        HIERLNODS(7, 3) = 26
        HIERLNODS(7, 4) = 67
        HIERLNODS(7, 5) = 69
        HIERLNODS(7, 6) = 35
        HIERLNODS(7, 7) = 25


        HIERLNODS(8, 0) = 15
        HIERLNODS(8, 1) = 16
        HIERLNODS(8, 2) = 17
        HIERLNODS(8, 3) = 25
        HIERLNODS(8, 4) = 35
        HIERLNODS(8, 5) = 74
        HIERLNODS(8, 6) = 24
        HIERLNODS(8, 7) = 73


        HIERLNODS(9, 0) = 24
        HIERLNODS(9, 1) = 74
        HIERLNODS(9, 2) = 35
        HIERLNODS(9, 3) = 85
        HIERLNODS(9, 4) = 31
        HIERLNODS(9, 5) = 30
        HIERLNODS(9, 6) = 29
        HIERLNODS(9, 7) = 75

        HIERLNODS(10, 0) = 29
        HIERLNODS(10, 1) = 30
        HIERLNODS(10, 2) = 31
        HIERLNODS(10, 3) = 83
        HIERLNODS(10, 4) = 37
        HIERLNODS(10, 5) = 79
        HIERLNODS(10, 6) = 39
        HIERLNODS(10, 7) = 77


        HIERLNODS(11, 0) = 39
        HIERLNODS(11, 1) = 79
        HIERLNODS(11, 2) = 37
        HIERLNODS(11, 3) = 40
        HIERLNODS(11, 4) = 46
        HIERLNODS(11, 5) = 45
        HIERLNODS(11, 6) = 44
        HIERLNODS(11, 7) = 80


        HIERLNODS(12, 0) = 37
        HIERLNODS(12, 1) = 71
        HIERLNODS(12, 2) = 68
        HIERLNODS(12, 3) = 41
        HIERLNODS(12, 4) = 48
        HIERLNODS(12, 5) = 47
        HIERLNODS(12, 6) = 46
        HIERLNODS(12, 7) = 40

        HIERLNODS(13, 0) = 68
        HIERLNODS(13, 1) = 72
        HIERLNODS(13, 2) = 38
        HIERLNODS(13, 3) = 42
        HIERLNODS(13, 4) = 50
        HIERLNODS(13, 5) = 49
        HIERLNODS(13, 6) = 48
        HIERLNODS(13, 7) = 41

        HIERLNODS(14, 0) = 32
        HIERLNODS(14, 1) = 33
        HIERLNODS(14, 2) = 34
        HIERLNODS(14, 3) = 86
        HIERLNODS(14, 4) = 43
        HIERLNODS(14, 5) = 87
        HIERLNODS(14, 6) = 38
        HIERLNODS(14, 7) = 76


        HIERLNODS(15, 0) = 38
        HIERLNODS(15, 1) = 87
        HIERLNODS(15, 2) = 43
        HIERLNODS(15, 3) = 88
        HIERLNODS(15, 4) = 52
        HIERLNODS(15, 5) = 51
        HIERLNODS(15, 6) = 50
        HIERLNODS(15, 7) = 42

        HIERLNODS(16, 0) = 44
        HIERLNODS(16, 1) = 45
        HIERLNODS(16, 2) = 46

        HIERLNODS(16, 3) = 54
        HIERLNODS(16, 4) = 60
        HIERLNODS(16, 5) = 59
        HIERLNODS(16, 6) = 58

        HIERLNODS(16, 7) = 53

        ' ###########Hüllenelement################
        HIERLNODS(17, 0) = 46
        HIERLNODS(17, 1) = 47
        HIERLNODS(17, 2) = 48

        HIERLNODS(17, 3) = 55
        HIERLNODS(17, 4) = 62
        HIERLNODS(17, 5) = 61
        HIERLNODS(17, 6) = 60

        HIERLNODS(17, 7) = 54

        HIERLNODS(18, 0) = 48
        HIERLNODS(18, 1) = 49
        HIERLNODS(18, 2) = 50
        HIERLNODS(18, 3) = 56
        HIERLNODS(18, 4) = 64
        HIERLNODS(18, 5) = 63
        HIERLNODS(18, 6) = 62
        HIERLNODS(18, 7) = 55


        HIERLNODS(19, 0) = 50
        HIERLNODS(19, 1) = 51
        HIERLNODS(19, 2) = 52
        HIERLNODS(19, 3) = 57
        HIERLNODS(19, 4) = 66
        HIERLNODS(19, 5) = 65
        HIERLNODS(19, 6) = 64
        HIERLNODS(19, 7) = 56


        ' Copies the 0-based table into LNODS rows 1 to NELEM, columns 1 to 8; an NELEM above 20
        ' would read past HIERLNODS.
        For NELEM2 = 1 To NELEM
            For I = 1 To 8
                LNODS(NELEM2, I) = HIERLNODS(NELEM2 - 1, I - 1)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets the 21 (PSI, ETA) sample points: the 9 corners and 12 edge midpoints of a 2 x 2 split
    ''' of the unit square. They run row by row with ETA rising, so the rows hold 5, 3, 5, 3 and 5
    ''' points. These are the corner and mid-side positions of the four quarter squares.
    ''' </summary>
    Private Shared Sub ZYLMILOCHSchablone1(ByRef PSI1 As Double(), ByRef ETA1 As Double())
        PSI1(1) = 0.0#
        ETA1(1) = 0.0#
        PSI1(2) = 0.25
        ETA1(2) = 0.0#
        PSI1(3) = 0.5
        ETA1(3) = 0.0#
        PSI1(4) = 0.75
        ETA1(4) = 0.0#
        PSI1(5) = 1.0#
        ETA1(5) = 0.0#
        PSI1(6) = 0.0#
        ETA1(6) = 0.25
        PSI1(7) = 0.5
        ETA1(7) = 0.25
        PSI1(8) = 1.0#
        ETA1(8) = 0.25
        PSI1(9) = 0.0#
        ETA1(9) = 0.5
        PSI1(10) = 0.25
        ETA1(10) = 0.5
        PSI1(11) = 0.5
        ETA1(11) = 0.5
        PSI1(12) = 0.75
        ETA1(12) = 0.5
        PSI1(13) = 1.0#
        ETA1(13) = 0.5
        PSI1(14) = 0.0#
        ETA1(14) = 0.75
        PSI1(15) = 0.5
        ETA1(15) = 0.75
        PSI1(16) = 1.0#
        ETA1(16) = 0.75
        PSI1(17) = 0.0#
        ETA1(17) = 1.0#
        PSI1(18) = 0.25
        ETA1(18) = 1.0#
        PSI1(19) = 0.5
        ETA1(19) = 1.0#
        PSI1(20) = 0.75
        ETA1(20) = 1.0#
        PSI1(21) = 1.0#
        ETA1(21) = 1.0#

    End Sub

    ''' <summary>
    ''' Maps every sample point of every master element into X-Y. For each element, the 8 node
    ''' coordinates are gathered through LNODS and weighted by the serendipity shape values at (PSI,
    ''' ETA). Points are appended in element order, NDIM per element, to 1-based rows of the result,
    ''' and Anzahl returns the total, e.g. 20 x 21 = 420. Points on shared element edges are
    ''' produced once per element, so they appear more than once.
    ''' </summary>
    Private Shared Function ZYLMILOCHInterPol(ByRef NDIM As Integer, ByRef NELEM As Integer, ByRef LNODS As Integer(,), ByRef X As Double(), ByRef Y As Double(), ByRef ETA1 As Double(), ByRef PSI1 As Double(), ByRef Anzahl As Integer) As Double(,)
        Dim ETA, PSI As Double
        Dim IDIM, NELEM2, IN_ As Integer
        Dim XX(8), YY(8) As Double
        Dim SHAPE As Double()
        Dim interpolated As Double
        Dim Y1 As Double
        Dim coordinates(,) As Double
        SHAPE = New Double(8) {}
        coordinates = New Double((NDIM * NELEM), 2) {}
        Anzahl = 0 ' zum zaehlen der koordinaten.


        For NELEM2 = 1 To NELEM
            For IN_ = 1 To 8
                XX(IN_) = X(LNODS(NELEM2, IN_))
                YY(IN_) = Y(LNODS(NELEM2, IN_))
            Next

            For IDIM = 1 To NDIM
                ETA = ETA1(IDIM)
                PSI = PSI1(IDIM)
                ZYLMILOCHSERENDIPITY(ETA, PSI, SHAPE)
                interpolated = 0.0#
                Y1 = 0.0#

                ' At a node position one shape value is 1 and the others are 0, so the master node
                ' is reproduced exactly.
                For IN_ = 1 To 8
                    interpolated = interpolated + SHAPE(IN_) * XX(IN_)
                    Y1 = Y1 + SHAPE(IN_) * YY(IN_)
                Next
                Anzahl = Anzahl + 1 ' Punkte.
                coordinates(Anzahl, 1) = interpolated
                coordinates(Anzahl, 2) = Y1

            Next

        Next
        Return coordinates
    End Function

    ''' <summary>
    ''' Computes the quadratic 8-node serendipity shape functions on PSI and ETA in [0, 1].
    ''' SHAPE(1), (3), (5) and (7) belong to the corners (0,0), (1,0), (1,1) and (0,1), and the even
    ''' entries to the edge midpoints between them. At the centre (0.5, 0.5) the corners give -0.25
    ''' each and the midpoints 0.5 each, summing to 1.
    ''' </summary>
    Private Shared Sub ZYLMILOCHSERENDIPITY(ByRef ETA As Double, ByRef PSI As Double, ByRef SHAPE As Double())
        SHAPE(1) = (1.0# - PSI) * (1.0# - ETA) * (1.0# - 2.0# * PSI - 2.0# * ETA)
        SHAPE(2) = 4.0# * PSI * (1.0# - PSI) * (1.0# - ETA)
        SHAPE(3) = -PSI * (1.0# - ETA) * (1.0# - 2.0# * PSI + 2.0# * ETA)
        SHAPE(4) = 4.0# * PSI * ETA * (1.0# - ETA)
        SHAPE(5) = -PSI * ETA * (3.0# - 2.0# * PSI - 2.0# * ETA)
        SHAPE(6) = 4.0# * PSI * ETA * (1.0# - PSI)
        SHAPE(7) = -ETA * (1.0# - PSI) * (1.0# + 2.0# * PSI - 2.0# * ETA)
        SHAPE(8) = 4.0# * ETA * (1.0# - PSI) * (1.0# - ETA)

    End Sub

    ''' <summary>
    ''' Finds points closer than a tolerance in both X and Y, keeps the first occurrence and marks
    ''' later ones with the key "loesch". It writes the survivors to Zw.dat as "n,x , y", with n
    ''' counting from 1. The file number used is returned in A and the survivor count in Anzahl.
    ''' </summary>
    Private Shared Sub ZYLMILOCHDelDouble(ByRef A As Integer, ByRef Anzahl As Integer, ByVal coordinates As Double(,), ByVal drmShl As Double, ByVal laenge As Double)
        Dim IP, I_, IPGES, j As Integer
        Dim coords(Anzahl) As String
        Dim genauigkeit As Double

        For I_ = 1 To Anzahl
            ' Numbers are formatted with the invariant culture, so the decimal point is '.' and
            ' never clashes with the commas that separate fields in the file.
            coords(I_) = coordinates(I_, 1).ToString(System.Globalization.CultureInfo.InvariantCulture) & " , " & coordinates(I_, 2).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        ' The tolerance scales with model size: for drmShl = 3 and laenge = 4 it is 5 x 10^-8.
        genauigkeit = (Math.Sqrt((drmShl ^ 2 + laenge ^ 2)) * 0.00000001)

        ' All pairs are compared, so the cost grows with the square of Anzahl; a point that is
        ' already marked can still mark later ones.
        For I_ = 1 To Anzahl
            For j = I_ + 1 To Anzahl
                If (Math.Abs(coordinates(I_, 1) - coordinates(j, 1)) < genauigkeit AndAlso Math.Abs(coordinates(I_, 2) - coordinates(j, 2)) < genauigkeit) Then
                    coords(j) = "loesch"
                End If
            Next

        Next

        ' FreeFile gives an unused file number, which is returned through A so
        ' ZYLMILOCHGrundKoerper can reopen the same file with it.
        A = FreeFile()
        ' Output mode replaces any earlier Zw.dat.
        FileOpen(A, CommonCode.TempFolder & "Zw.dat", OpenMode.Output)

        IPGES = 0

        For I_ = 1 To Anzahl
            If (coords(I_) <> "loesch") Then
                IPGES = IPGES + 1
                PrintLine(A, IPGES & "," & coords(I_))
            End If
        Next

        FileClose(A)

        IP = 0

        For I_ = 1 To Anzahl

            If (coords(I_) = "loesch") Then
                IP = IP + 1
            End If

        Next

        ' IP counts the marked entries, so Anzahl ends equal to IPGES, the number of lines
        ' written.
        Anzahl = Anzahl - IP

    End Sub

    ''' <summary>
    ''' Clears X, Y and Z entries 1 to 504, then reads Anzahl records from Zw.dat through file
    ''' number A, discarding each record's index. Each flat point is lifted onto a cylinder of
    ''' radius R with Z = sqrt(R^2 - (X - R)^2): X = R gives Z = R, and X = 0 or 2R gives Z = 0.
    ''' </summary>
    Private Shared Sub ZYLMILOCHGrundKoerper(ByRef A As Integer, ByRef Anzahl As Integer, ByRef R As Double, ByRef X As Double(), ByRef Y As Double(), ByRef Z As Double())
        Dim lag As Double
        Dim IV As Integer
        Dim zs As Double
        ' The clear covers 504 entries, so the arrays passed in must be at least that long.
        For IV = 1 To 504 'NDIM2


            X(IV) = 0#
            Y(IV) = 0#
            Z(IV) = 0#
        Next

        FileOpen(A, CommonCode.TempFolder & "Zw.dat", OpenMode.Input)
        Dim fhdf As Integer

        For IV = 1 To Anzahl
            Input(A, fhdf)  'IPN
            Input(A, X(IV))
            Input(A, Y(IV))

            ' lag is the point's horizontal offset from X = R; any value above R makes Math.Sqrt
            ' return NaN.
            lag = Math.Abs(X(IV) - R)
            zs = Math.Sqrt((R ^ 2) - (lag ^ 2))

            Z(IV) = zs

        Next
        FileClose(A)


    End Sub
#End Region


End Class
