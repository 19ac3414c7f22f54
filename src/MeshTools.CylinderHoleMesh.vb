' Builds a structured mesh of 376 nodes and 320 four-node cells whose nodes lie on the upper half
' of a cylinder of radius R with its axis along Y. A fixed table of 80 eight-node boundary
' elements is written to a temporary file and read back into an array, and each element gets an
' extra centre node numbered 296 plus its element number. The centre nodes take the average of the
' caller's X and Y for their element. Each element is then split into four cells in LINKS. After
' that, X is snapped to cosine positions, Z is put on the cylinder surface, and Y is set in rows
' scaled by the two Y lengths. The steps must run in this order: centroids use the unshifted
' input, RANDX reads X(331) before overwriting it, and Z needs every X already final.
Partial Class MeshTools

    ''' <summary>
    ''' Everything is passed ByRef and changed in place. X, Y and Z must hold at least 376 entries,
    ''' and on entry nodes 1 to 296 need their planar X and Y. LINKS must allow rows 1 to 320 and
    ''' columns 1 to 4. R is divided into the Y scaling, so a zero R gives non-finite Y values.
    ''' </summary>
    Private Shared Sub ZYLMILOCHCONNECTIVITY(ByRef A As Integer, _
        ByRef Anzahl As Integer, ByRef NELEM As Integer, ByRef NNODE As Integer, ByRef X() As Double, _
        ByRef Y() As Double, ByRef Z() As Double, ByRef R As Double, ByRef S As Double, _
        ByRef Hoehe As Object, ByRef LaengeposY As Double, ByRef LaengenegY As Double, _
        ByRef LINKS(,) As Integer)

        Dim DUMMY As Integer
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim MULT As Integer
        Dim MULT1 As Integer
        Dim C1 As Double
        Dim C2 As Double
        Dim MITTELX As Double
        Dim SUMMEX As Double
        Dim SUMMEY As Double
        Dim RANDX As Double
        Dim WINKELALPHA As Double
        Dim WINKELBETA As Double
        Dim WINKELGAMMA As Double
        Dim WINKELDELTA As Double
        Dim WINKELEPSILON As Double
        Dim WINKELZETA As Double
        Dim WINKELETA As Double
        Dim ACHTVIER As Double
        Dim ZEHNEINS As Double
        Dim ZEHNVIER As Double
        Dim ZWEIDREI As Double
        Dim VIERFUENF As Double
        Dim ZWEIVIER As Double
        Dim FUENFUNDACHT As Double
        Dim A1 As Double
        Dim B1 As Double
        Dim C11 As Double
        Dim E1 As Double
        Dim I1 As Double
        Dim K1 As Double
        Dim M1 As Double
        Dim N1 As Double
        Dim FARBE1 As Integer


        ' The connectivity table goes through a temporary file so that the comma-separated lines
        ' below can be parsed by Input. Any existing Zw.dat in the temp folder is overwritten and
        ' later deleted.
        Dim FILENUMMER As Integer
        FILENUMMER = FreeFile()
        FileOpen(FILENUMMER, CommonCode.TempFolder & "Zw.dat", OpenMode.Output)

        Dim ELEMENTCONNECT(80, 9) As Integer 'Elemente mit Randknoten

        ' Each line gives the element number, a node count of 8, and then eight node numbers going
        ' round the element. The order is corner, edge-middle, corner, side-middle, corner,
        ' edge-middle, corner, side-middle. For example, element 1 runs through nodes
        ' 1,2,3,7,11,10,9,6.
        PrintLine(FILENUMMER, "1,8,1,2,3,7,11,10,9,6")
        PrintLine(FILENUMMER, "2, 8, 3, 4, 5, 8, 13, 12, 11, 7")
        PrintLine(FILENUMMER, "3, 8, 5, 22, 23, 26, 29, 28, 13, 8")
        PrintLine(FILENUMMER, "4, 8, 23, 24, 25, 27, 31, 30, 29, 26")
        PrintLine(FILENUMMER, "5, 8, 25, 38, 39, 42, 45, 44, 31, 27")
        PrintLine(FILENUMMER, "6, 8, 39, 40, 41, 43, 47, 46, 45, 42")
        PrintLine(FILENUMMER, "7, 8, 41, 54, 55, 58, 61, 60, 47, 43")
        PrintLine(FILENUMMER, "8, 8, 55, 56, 57, 59, 63, 62, 61, 58")
        PrintLine(FILENUMMER, "9, 8, 9, 10, 11, 15, 19, 18, 17, 14")
        PrintLine(FILENUMMER, "10, 8, 11, 12, 13, 16, 21, 20, 19, 15")
        PrintLine(FILENUMMER, "11, 8, 13, 28, 29, 32, 35, 34, 21, 16")
        PrintLine(FILENUMMER, "12, 8, 29, 30, 31, 33, 37, 36, 35, 32")
        PrintLine(FILENUMMER, "13, 8, 31, 44, 45, 48, 51, 50, 37, 33")
        PrintLine(FILENUMMER, "14, 8, 45, 46, 47, 49, 53, 52, 51, 48")
        PrintLine(FILENUMMER, "15, 8, 47, 60, 61, 64, 67, 66, 53, 49")
        PrintLine(FILENUMMER, "16, 8, 61, 62, 63, 65, 69, 68, 67, 64")
        PrintLine(FILENUMMER, "17, 8, 17, 18, 19, 127, 130, 129, 128, 126")
        PrintLine(FILENUMMER, "18, 8, 19, 20, 21, 114, 116, 131, 130, 127")
        PrintLine(FILENUMMER, "19, 8, 21, 34, 35, 115, 118, 117, 116, 114")
        PrintLine(FILENUMMER, "20, 8, 35, 36, 37, 102, 104, 119, 118, 115")
        PrintLine(FILENUMMER, "21, 8, 37, 50, 51, 103, 106, 105, 104, 102")
        PrintLine(FILENUMMER, "22, 8, 51, 52, 53, 91, 94, 107, 106, 103")
        PrintLine(FILENUMMER, "23, 8, 53, 66, 67, 92, 96, 95, 94, 91")
        PrintLine(FILENUMMER, "24, 8, 67, 68, 69, 93, 98, 97, 96, 92")
        PrintLine(FILENUMMER, "25, 8, 128, 129, 130, 133, 136, 135, 134, 132")
        PrintLine(FILENUMMER, "26, 8, 130, 131, 116, 120, 122, 137, 136, 133")
        PrintLine(FILENUMMER, "27, 8, 116, 117, 118, 121, 124, 123, 122, 120")
        PrintLine(FILENUMMER, "28, 8, 118, 119, 104, 108, 110, 125, 124, 121")
        PrintLine(FILENUMMER, "29, 8, 104, 105, 106, 109, 112, 111, 110, 108")
        PrintLine(FILENUMMER, "30, 8, 106, 107, 94, 99, 70, 113, 112, 109")
        PrintLine(FILENUMMER, "31, 8, 94, 95, 96, 100, 72, 71, 70, 99")
        PrintLine(FILENUMMER, "32, 8, 96, 97, 98, 101, 74, 73, 72, 100")
        PrintLine(FILENUMMER, "33, 8, 134, 135, 136, 139, 143, 142, 141, 138")
        PrintLine(FILENUMMER, "34, 8, 136, 137, 122, 140, 145, 144, 143, 139")
        PrintLine(FILENUMMER, "35, 8, 141, 142, 143, 147, 151, 150, 149, 146")
        PrintLine(FILENUMMER, "36, 8, 143, 144, 145, 148, 153, 152, 151, 147")
        PrintLine(FILENUMMER, "37, 8, 70, 71, 72, 76, 80, 79, 78, 75")
        PrintLine(FILENUMMER, "38, 8, 72, 73, 74, 77, 82, 81, 80, 76")
        PrintLine(FILENUMMER, "39, 8, 78, 79, 80, 84, 88, 87, 86, 83")
        PrintLine(FILENUMMER, "40, 8, 80, 81, 82, 85, 90, 89, 88, 84")
        PrintLine(FILENUMMER, "41, 8, 149, 150, 151, 155, 159, 158, 157, 154")
        PrintLine(FILENUMMER, "42, 8, 151, 152, 153, 156, 161, 160, 159, 155")
        PrintLine(FILENUMMER, "43, 8, 157, 158, 159, 163, 167, 166, 165, 162")
        PrintLine(FILENUMMER, "44, 8, 159, 160, 161, 164, 169, 168, 167, 163")
        PrintLine(FILENUMMER, "45, 8, 86, 87, 88, 219, 223, 222, 221, 218")
        PrintLine(FILENUMMER, "46, 8, 88, 89, 90, 220, 225, 224, 223, 219")
        PrintLine(FILENUMMER, "47, 8, 221, 222, 223, 227, 230, 229, 205, 226")
        PrintLine(FILENUMMER, "48, 8, 223, 224, 225, 228, 232, 231, 230, 227")
        PrintLine(FILENUMMER, "49, 8, 165, 166, 167, 171, 175, 174, 173, 170")
        PrintLine(FILENUMMER, "50, 8, 167, 168, 169, 172, 177, 176, 175, 171")
        PrintLine(FILENUMMER, "51, 8, 169, 186, 187, 190, 193, 192, 177, 172")
        PrintLine(FILENUMMER, "52, 8, 187, 188, 189, 191, 195, 194, 193, 190")
        PrintLine(FILENUMMER, "53, 8, 189, 202, 203, 206, 209, 208, 195, 191")
        PrintLine(FILENUMMER, "54, 8, 203, 204, 205, 207, 211, 210, 209, 206")
        PrintLine(FILENUMMER, "55, 8, 205, 229, 230, 233, 236, 235, 211, 207")
        PrintLine(FILENUMMER, "56, 8, 230, 231, 232, 234, 238, 237, 236, 233")
        PrintLine(FILENUMMER, "57, 8, 173, 174, 175, 179, 183, 182, 181, 178")
        PrintLine(FILENUMMER, "58, 8, 175, 176, 177, 180, 185, 184, 183, 179")
        PrintLine(FILENUMMER, "59, 8, 177, 192, 193, 196, 199, 198, 185, 180")
        PrintLine(FILENUMMER, "60, 8, 193, 194, 195, 197, 201, 200, 199, 196")
        PrintLine(FILENUMMER, "61, 8, 195, 208, 209, 212, 215, 214, 201, 197")
        PrintLine(FILENUMMER, "62, 8, 209, 210, 211, 213, 217, 216, 215, 212")
        PrintLine(FILENUMMER, "63, 8, 211, 235, 236, 239, 242, 241, 217, 213")
        PrintLine(FILENUMMER, "64, 8, 236, 237, 238, 240, 244, 243, 242, 239")
        PrintLine(FILENUMMER, "65, 8, 181, 182, 183, 246, 250, 249, 248, 245")
        PrintLine(FILENUMMER, "66, 8, 183, 184, 185, 247, 252, 251, 250, 246")
        PrintLine(FILENUMMER, "67, 8, 185, 198, 199, 261, 264, 263, 252, 247")
        PrintLine(FILENUMMER, "68, 8, 199, 200, 201, 262, 266, 265, 264, 261")
        PrintLine(FILENUMMER, "69, 8, 201, 214, 215, 273, 276, 275, 266, 262")
        PrintLine(FILENUMMER, "70, 8, 215, 216, 217, 274, 278, 277, 276, 273")
        PrintLine(FILENUMMER, "71, 8, 217, 241, 242, 285, 288, 287, 278, 274")
        PrintLine(FILENUMMER, "72, 8, 242, 243, 244, 286, 290, 289, 288, 285")
        PrintLine(FILENUMMER, "73, 8, 248, 249, 250, 254, 258, 257, 256, 253")
        PrintLine(FILENUMMER, "74, 8, 250, 251, 252, 255, 260, 259, 258, 254")
        PrintLine(FILENUMMER, "75, 8, 252, 263, 264, 267, 270, 269, 260, 255")
        PrintLine(FILENUMMER, "76, 8, 264, 265, 266, 268, 272, 271, 270, 267")
        PrintLine(FILENUMMER, "77, 8, 266, 275, 276, 279, 282, 281, 272, 268")
        PrintLine(FILENUMMER, "78, 8, 276, 277, 278, 280, 284, 283, 282, 279")
        PrintLine(FILENUMMER, "79, 8, 278, 287, 288, 291, 294, 293, 284, 280")
        PrintLine(FILENUMMER, "80, 8, 288, 289, 290, 292, 296, 295, 294, 291")

        ' The file is reopened for reading under a new FreeFile number because it must be closed
        ' before Input can read what PrintLine wrote.
        FileClose(FILENUMMER)
        FILENUMMER = FreeFile()
        FileOpen(FILENUMMER, CommonCode.TempFolder & "Zw.dat", OpenMode.Input)

        For I = 1 To 80
            Input(FILENUMMER, DUMMY)
            Input(FILENUMMER, FARBE1)
            For J = 1 To FARBE1
                Input(FILENUMMER, ELEMENTCONNECT(I, J))
            Next J
            ELEMENTCONNECT(I, J) = 296 + I
        Next I
        FileClose(FILENUMMER)
        ' The temporary file is removed as soon as the table is in memory, so nothing else can
        ' rely on it.
        Kill(CommonCode.TempFolder & "Zw.dat")

        Dim X1(80) As Double
        Dim Y1(80) As Double
        '**************berechnung der Koordinaten der Elemente mit 8 Node
        For I = 1 To 80
            SUMMEX = 0
            SUMMEY = 0
            For J = 1 To 8
                SUMMEX = SUMMEX + X(ELEMENTCONNECT(I, J))
                SUMMEY = SUMMEY + Y(ELEMENTCONNECT(I, J))
            Next J
            X1(I) = SUMMEX / 8
            Y1(I) = SUMMEY / 8
        Next I

        ' Stores the averages as nodes 297 to 376. The Z computed here uses |X−R| because X has
        ' not yet been shifted. These Z values are replaced later when Z is recomputed for all 376
        ' nodes.
        For J = 1 To 80
            K = J + 296
            X(K) = X1(J)
            Y(K) = Y1(J)
            MITTELX = X(K)
            ' If the centroid X is more than R away from R, the square root argument is negative
            ' and Math.Sqrt returns NaN.
            C1 = Math.Abs(MITTELX - R)
            C2 = Math.Sqrt(R ^ 2 - C1 ^ 2)
            Z(K) = C2
        Next J

        MULT1 = 0
        MULT = 448

        ' Splits each element into four cells around its centre node c, with positions 1 to 8
        ' going round the perimeter. For element 1, with c=297, rows 1 to 4 become (1,2,297,6),
        ' (2,3,7,297), (6,297,10,9) and (297,7,11,10). Element J fills rows 4J−3 to 4J, so 320
        ' rows are used in total.
        For J = 1 To 80

            MULT1 = MULT1 + 1
            LINKS(MULT1, 1) = ELEMENTCONNECT(J, 1)
            LINKS(MULT1, 2) = ELEMENTCONNECT(J, 2)
            LINKS(MULT1, 3) = ELEMENTCONNECT(J, 9)
            LINKS(MULT1, 4) = ELEMENTCONNECT(J, 8)
            MULT1 = MULT1 + 1
            LINKS(MULT1, 1) = ELEMENTCONNECT(J, 2)
            LINKS(MULT1, 2) = ELEMENTCONNECT(J, 3)
            LINKS(MULT1, 3) = ELEMENTCONNECT(J, 4)
            LINKS(MULT1, 4) = ELEMENTCONNECT(J, 9)
            MULT1 = MULT1 + 1
            LINKS(MULT1, 1) = ELEMENTCONNECT(J, 8)
            LINKS(MULT1, 2) = ELEMENTCONNECT(J, 9)
            LINKS(MULT1, 3) = ELEMENTCONNECT(J, 6)
            LINKS(MULT1, 4) = ELEMENTCONNECT(J, 7)
            MULT1 = MULT1 + 1
            LINKS(MULT1, 1) = ELEMENTCONNECT(J, 9)
            LINKS(MULT1, 2) = ELEMENTCONNECT(J, 4)
            LINKS(MULT1, 3) = ELEMENTCONNECT(J, 5)
            LINKS(MULT1, 4) = ELEMENTCONNECT(J, 6)

        Next J

        ' Shifts every node, centres included, by −R in X and −3R in Y. The cylinder axis then
        ' sits at X=0, which the Z formula further down assumes.
        For J = 1 To 376

            X(J) = X(J) - R
            Y(J) = Y(J) - 3 * R

        Next J


        ' The seven angles are kπ/16 for k=1 to 7. They place node columns at equal angular steps
        ' across the half circle.
        WINKELALPHA = Math.PI / 16
        WINKELBETA = Math.PI / 8
        WINKELGAMMA = 3 * Math.PI / 16
        WINKELDELTA = Math.PI / 4
        WINKELEPSILON = 5 * Math.PI / 16
        WINKELZETA = 3 * Math.PI / 8
        WINKELETA = 7 * Math.PI / 16

        ' Each value is R·cos(kπ/16). For R=10, ZWEIDREI = 10·cos(π/4) ≈ 7.071, so a node moved to
        ' X=−7.071 later gets Z ≈ 7.071, which is the point at 135° on the circle.
        ACHTVIER = R * Math.Cos(WINKELALPHA)
        ZEHNEINS = R * Math.Cos(WINKELBETA)
        ZEHNVIER = R * Math.Cos(WINKELGAMMA)
        ZWEIDREI = R * Math.Cos(WINKELDELTA)
        VIERFUENF = R * Math.Cos(WINKELEPSILON)
        ZWEIVIER = R * Math.Cos(WINKELZETA)
        FUENFUNDACHT = R * Math.Cos(WINKELETA)

        ' Each group of ten nodes, perimeter and centre nodes alike, is placed on one column at a
        ' negative X. This overrides the averaged or input X, so these nodes lie exactly at their
        ' angle.
        X(2) = -ACHTVIER
        X(10) = -ACHTVIER
        X(18) = -ACHTVIER
        X(182) = -ACHTVIER
        X(249) = -ACHTVIER
        X(257) = -ACHTVIER
        X(297) = -ACHTVIER
        X(305) = -ACHTVIER
        X(361) = -ACHTVIER
        X(369) = -ACHTVIER

        X(3) = -ZEHNEINS
        X(7) = -ZEHNEINS
        X(11) = -ZEHNEINS
        X(15) = -ZEHNEINS
        X(19) = -ZEHNEINS
        X(183) = -ZEHNEINS
        X(246) = -ZEHNEINS
        X(250) = -ZEHNEINS
        X(254) = -ZEHNEINS
        X(258) = -ZEHNEINS

        X(4) = -ZEHNVIER
        X(12) = -ZEHNVIER
        X(20) = -ZEHNVIER
        X(184) = -ZEHNVIER
        X(251) = -ZEHNVIER
        X(259) = -ZEHNVIER
        X(298) = -ZEHNVIER
        X(306) = -ZEHNVIER
        X(362) = -ZEHNVIER
        X(370) = -ZEHNVIER

        X(5) = -ZWEIDREI
        X(8) = -ZWEIDREI
        X(13) = -ZWEIDREI
        X(16) = -ZWEIDREI
        X(21) = -ZWEIDREI
        X(185) = -ZWEIDREI
        X(247) = -ZWEIDREI
        X(252) = -ZWEIDREI
        X(255) = -ZWEIDREI
        X(260) = -ZWEIDREI

        X(22) = -VIERFUENF
        X(28) = -VIERFUENF
        X(34) = -VIERFUENF
        X(198) = -VIERFUENF
        X(263) = -VIERFUENF
        X(269) = -VIERFUENF
        X(299) = -VIERFUENF
        X(307) = -VIERFUENF
        X(363) = -VIERFUENF
        X(371) = -VIERFUENF

        X(23) = -ZWEIVIER
        X(26) = -ZWEIVIER
        X(29) = -ZWEIVIER
        X(32) = -ZWEIVIER
        X(35) = -ZWEIVIER
        X(199) = -ZWEIVIER
        X(261) = -ZWEIVIER
        X(264) = -ZWEIVIER
        X(267) = -ZWEIVIER
        X(270) = -ZWEIVIER

        X(24) = -FUENFUNDACHT
        X(30) = -FUENFUNDACHT
        X(36) = -FUENFUNDACHT
        X(200) = -FUENFUNDACHT
        X(265) = -FUENFUNDACHT
        X(271) = -FUENFUNDACHT
        X(300) = -FUENFUNDACHT
        X(308) = -FUENFUNDACHT
        X(364) = -FUENFUNDACHT
        X(372) = -FUENFUNDACHT


        ' This mirrors the negative groups onto the positive-X side of the cylinder.
        X(56) = ACHTVIER
        X(62) = ACHTVIER
        X(68) = ACHTVIER
        X(243) = ACHTVIER
        X(289) = ACHTVIER
        X(295) = ACHTVIER
        X(304) = ACHTVIER
        X(312) = ACHTVIER
        X(368) = ACHTVIER
        X(376) = ACHTVIER

        X(55) = ZEHNEINS
        X(58) = ZEHNEINS
        X(61) = ZEHNEINS
        X(64) = ZEHNEINS
        X(67) = ZEHNEINS
        X(242) = ZEHNEINS
        X(285) = ZEHNEINS
        X(288) = ZEHNEINS
        X(291) = ZEHNEINS
        X(294) = ZEHNEINS

        X(54) = ZEHNVIER
        X(60) = ZEHNVIER
        X(66) = ZEHNVIER
        X(241) = ZEHNVIER
        X(287) = ZEHNVIER
        X(293) = ZEHNVIER
        X(303) = ZEHNVIER
        X(311) = ZEHNVIER
        X(367) = ZEHNVIER
        X(375) = ZEHNVIER

        X(41) = ZWEIDREI
        X(43) = ZWEIDREI
        X(47) = ZWEIDREI
        X(49) = ZWEIDREI
        X(53) = ZWEIDREI
        X(217) = ZWEIDREI
        X(274) = ZWEIDREI
        X(278) = ZWEIDREI
        X(280) = ZWEIDREI
        X(284) = ZWEIDREI

        X(40) = VIERFUENF
        X(46) = VIERFUENF
        X(52) = VIERFUENF
        X(302) = VIERFUENF
        X(310) = VIERFUENF
        X(366) = VIERFUENF
        X(374) = VIERFUENF
        X(216) = VIERFUENF
        X(277) = VIERFUENF
        X(283) = VIERFUENF

        X(39) = ZWEIVIER
        X(42) = ZWEIVIER
        X(45) = ZWEIVIER
        X(48) = ZWEIVIER
        X(51) = ZWEIVIER
        X(215) = ZWEIVIER
        X(273) = ZWEIVIER
        X(276) = ZWEIVIER
        X(279) = ZWEIVIER
        X(282) = ZWEIVIER

        X(38) = FUENFUNDACHT
        X(44) = FUENFUNDACHT
        X(50) = FUENFUNDACHT
        X(214) = FUENFUNDACHT
        X(275) = FUENFUNDACHT
        X(281) = FUENFUNDACHT
        X(301) = FUENFUNDACHT
        X(309) = FUENFUNDACHT
        X(365) = FUENFUNDACHT
        X(373) = FUENFUNDACHT



        ' Sets the X of the outer columns next to the cylinder edge. If R/S > 2, they take
        ' −R·cos(π/16). For example, R=10 and S=4 give 2.5 > 2, so RANDX ≈ −9.808. Otherwise they
        ' take the current X of node 331, which is the shifted centroid of element 35, because it
        ' is not in any group above.
        If R / S > 2 Then
            RANDX = -ACHTVIER
        Else
            RANDX = X(331)
        End If
        X(129) = RANDX
        X(321) = RANDX
        X(135) = RANDX
        X(329) = RANDX
        X(142) = RANDX
        X(331) = RANDX
        X(150) = RANDX
        X(337) = RANDX
        X(158) = RANDX
        X(339) = RANDX
        X(166) = RANDX
        X(345) = RANDX
        X(174) = RANDX
        X(353) = RANDX
        X(313) = RANDX
        ' Negating RANDX gives the mirror column at +|RANDX| for the second list of nodes.
        RANDX = -RANDX
        X(320) = RANDX
        X(97) = RANDX
        X(328) = RANDX
        X(73) = RANDX
        X(334) = RANDX
        X(81) = RANDX
        X(336) = RANDX
        X(89) = RANDX
        X(342) = RANDX
        X(224) = RANDX
        X(344) = RANDX
        X(231) = RANDX
        X(352) = RANDX
        X(237) = RANDX
        X(360) = RANDX
        ' This recomputes Z for every node from its final X as sqrt(R²−X²), which is R·sin θ when
        ' X = R·cos θ. The result puts all nodes on the upper half of the cylinder. It must run
        ' after all the X assignments above.
        For J = 1 To 376
            MITTELX = X(J)
            C1 = Math.Abs(MITTELX)
            ' Any node whose X is larger in size than R would get NaN from Math.Sqrt. Nodes whose
            ' X was not reassigned keep their shifted centroid or input value.
            C2 = Math.Sqrt(R ^ 2 - C1 ^ 2)
            Z(J) = C2
        Next J

        ' A1 and B1 are the lengths beyond R on the positive and negative Y sides. For example,
        ' LaengenegY=30 and R=10 give B1=20.
        A1 = Math.Abs(Math.Abs(LaengeposY) - R)
        B1 = Math.Abs(Math.Abs(LaengenegY) - R)
        C11 = -R
        E1 = R
        ' I1, K1, M1 and N1 are row fractions 0.15, 0.4, 0.68 and 1 of R. Dividing by E1=R leaves
        ' fractions of A1 or B1, so rows are spaced by the same ratios whatever R is.
        I1 = R * 0.15
        K1 = 0.4 * R
        M1 = 0.68 * R
        N1 = R

        ' This is the outermost negative row, at −(B1+R). With R=10 and B1=20 it gives −30.
        Y(1) = -((B1 / E1) * N1 + R)
        Y(2) = -((B1 / E1) * N1 + R)
        Y(3) = -((B1 / E1) * N1 + R)
        Y(4) = -((B1 / E1) * N1 + R)
        Y(5) = -((B1 / E1) * N1 + R)
        Y(22) = -((B1 / E1) * N1 + R)
        Y(23) = -((B1 / E1) * N1 + R)
        Y(24) = -((B1 / E1) * N1 + R)
        Y(25) = -((B1 / E1) * N1 + R)
        Y(38) = -((B1 / E1) * N1 + R)
        Y(39) = -((B1 / E1) * N1 + R)
        Y(40) = -((B1 / E1) * N1 + R)
        Y(41) = -((B1 / E1) * N1 + R)
        Y(54) = -((B1 / E1) * N1 + R)
        Y(55) = -((B1 / E1) * N1 + R)
        Y(56) = -((B1 / E1) * N1 + R)
        Y(57) = -((B1 / E1) * N1 + R)

        ' This row is at −(0.68·B1+R), which is −23.6 for R=10 and B1=20. It includes centre nodes
        ' 297 to 304.
        Y(6) = -((B1 / E1) * M1 + R)
        Y(7) = -((B1 / E1) * M1 + R)
        Y(8) = -((B1 / E1) * M1 + R)
        Y(26) = -((B1 / E1) * M1 + R)
        Y(27) = -((B1 / E1) * M1 + R)
        Y(42) = -((B1 / E1) * M1 + R)
        Y(43) = -((B1 / E1) * M1 + R)
        Y(58) = -((B1 / E1) * M1 + R)
        Y(59) = -((B1 / E1) * M1 + R)
        Y(297) = -((B1 / E1) * M1 + R)
        Y(298) = -((B1 / E1) * M1 + R)
        Y(299) = -((B1 / E1) * M1 + R)
        Y(300) = -((B1 / E1) * M1 + R)
        Y(301) = -((B1 / E1) * M1 + R)
        Y(302) = -((B1 / E1) * M1 + R)
        Y(303) = -((B1 / E1) * M1 + R)
        Y(304) = -((B1 / E1) * M1 + R)

        ' This row is at −(0.4·B1+R), which is −18 for R=10 and B1=20.
        Y(9) = -((B1 / E1) * K1 + R)
        Y(10) = -((B1 / E1) * K1 + R)
        Y(11) = -((B1 / E1) * K1 + R)
        Y(12) = -((B1 / E1) * K1 + R)
        Y(13) = -((B1 / E1) * K1 + R)
        Y(28) = -((B1 / E1) * K1 + R)
        Y(29) = -((B1 / E1) * K1 + R)
        Y(30) = -((B1 / E1) * K1 + R)
        Y(31) = -((B1 / E1) * K1 + R)
        Y(44) = -((B1 / E1) * K1 + R)
        Y(45) = -((B1 / E1) * K1 + R)
        Y(46) = -((B1 / E1) * K1 + R)
        Y(47) = -((B1 / E1) * K1 + R)
        Y(60) = -((B1 / E1) * K1 + R)
        Y(61) = -((B1 / E1) * K1 + R)
        Y(62) = -((B1 / E1) * K1 + R)
        Y(63) = -((B1 / E1) * K1 + R)

        ' This innermost negative row is at −(0.15·B1+R), which is −13 for R=10 and B1=20. It
        ' includes centre nodes 305 to 312. Nodes not listed in any row keep their shifted Y.
        Y(14) = -((B1 / E1) * I1 + R)
        Y(15) = -((B1 / E1) * I1 + R)
        Y(16) = -((B1 / E1) * I1 + R)
        Y(32) = -((B1 / E1) * I1 + R)
        Y(33) = -((B1 / E1) * I1 + R)
        Y(48) = -((B1 / E1) * I1 + R)
        Y(49) = -((B1 / E1) * I1 + R)
        Y(64) = -((B1 / E1) * I1 + R)
        Y(65) = -((B1 / E1) * I1 + R)
        Y(305) = -((B1 / E1) * I1 + R)
        Y(306) = -((B1 / E1) * I1 + R)
        Y(307) = -((B1 / E1) * I1 + R)
        Y(308) = -((B1 / E1) * I1 + R)
        Y(309) = -((B1 / E1) * I1 + R)
        Y(310) = -((B1 / E1) * I1 + R)
        Y(311) = -((B1 / E1) * I1 + R)
        Y(312) = -((B1 / E1) * I1 + R)

        ' On the positive side the rows mirror the negative ones using A1. This outermost row is
        ' at A1+R.
        Y(256) = (A1 / E1) * N1 + R
        Y(257) = (A1 / E1) * N1 + R
        Y(258) = (A1 / E1) * N1 + R
        Y(259) = (A1 / E1) * N1 + R
        Y(260) = (A1 / E1) * N1 + R
        Y(269) = (A1 / E1) * N1 + R
        Y(270) = (A1 / E1) * N1 + R
        Y(271) = (A1 / E1) * N1 + R
        Y(272) = (A1 / E1) * N1 + R
        Y(281) = (A1 / E1) * N1 + R
        Y(282) = (A1 / E1) * N1 + R
        Y(283) = (A1 / E1) * N1 + R
        Y(284) = (A1 / E1) * N1 + R
        Y(293) = (A1 / E1) * N1 + R
        Y(294) = (A1 / E1) * N1 + R
        Y(295) = (A1 / E1) * N1 + R
        Y(296) = (A1 / E1) * N1 + R

        ' This row is at 0.68·A1+R and includes centre nodes 369 to 376.
        Y(253) = (A1 / E1) * M1 + R
        Y(254) = (A1 / E1) * M1 + R
        Y(255) = (A1 / E1) * M1 + R
        Y(267) = (A1 / E1) * M1 + R
        Y(268) = (A1 / E1) * M1 + R
        Y(279) = (A1 / E1) * M1 + R
        Y(280) = (A1 / E1) * M1 + R
        Y(291) = (A1 / E1) * M1 + R
        Y(292) = (A1 / E1) * M1 + R
        Y(369) = (A1 / E1) * M1 + R
        Y(370) = (A1 / E1) * M1 + R
        Y(371) = (A1 / E1) * M1 + R
        Y(372) = (A1 / E1) * M1 + R
        Y(373) = (A1 / E1) * M1 + R
        Y(374) = (A1 / E1) * M1 + R
        Y(375) = (A1 / E1) * M1 + R
        Y(376) = (A1 / E1) * M1 + R

        ' This row is at 0.4·A1+R. For example, A1=20 and R=10 give 18.
        Y(248) = (A1 / E1) * K1 + R
        Y(249) = (A1 / E1) * K1 + R
        Y(250) = (A1 / E1) * K1 + R
        Y(251) = (A1 / E1) * K1 + R
        Y(252) = (A1 / E1) * K1 + R
        Y(263) = (A1 / E1) * K1 + R
        Y(264) = (A1 / E1) * K1 + R
        Y(265) = (A1 / E1) * K1 + R
        Y(266) = (A1 / E1) * K1 + R
        Y(275) = (A1 / E1) * K1 + R
        Y(276) = (A1 / E1) * K1 + R
        Y(277) = (A1 / E1) * K1 + R
        Y(278) = (A1 / E1) * K1 + R
        Y(287) = (A1 / E1) * K1 + R
        Y(288) = (A1 / E1) * K1 + R
        Y(289) = (A1 / E1) * K1 + R
        Y(290) = (A1 / E1) * K1 + R

        ' This innermost positive row is at 0.15·A1+R and includes centre nodes 361 to 368. The
        ' band from −R to +R between the two inner rows keeps its shifted input Y.
        Y(245) = (A1 / E1) * I1 + R
        Y(246) = (A1 / E1) * I1 + R
        Y(247) = (A1 / E1) * I1 + R
        Y(261) = (A1 / E1) * I1 + R
        Y(262) = (A1 / E1) * I1 + R
        Y(273) = (A1 / E1) * I1 + R
        Y(274) = (A1 / E1) * I1 + R
        Y(285) = (A1 / E1) * I1 + R
        Y(286) = (A1 / E1) * I1 + R
        Y(361) = (A1 / E1) * I1 + R
        Y(362) = (A1 / E1) * I1 + R
        Y(363) = (A1 / E1) * I1 + R
        Y(364) = (A1 / E1) * I1 + R
        Y(365) = (A1 / E1) * I1 + R
        Y(366) = (A1 / E1) * I1 + R
        Y(367) = (A1 / E1) * I1 + R
        Y(368) = (A1 / E1) * I1 + R

    End Sub

End Class
