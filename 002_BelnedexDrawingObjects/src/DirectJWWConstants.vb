' Holds the in-memory model of a JWW drawing: a header of drawing-wide settings filled with
' default tables, and draw data whose DataSet keeps one array per element kind plus a DrawOrder
' array recording, for each element added, its kind and its index in that kind's array. Every
' array starts as Nothing, so Initialize must run before anything else; the Add methods then
' append an element and its DrawOrder entry together. CombineDataSet, ClearTypeData and the delete
' functions rewrite those indexes so each DrawOrder entry keeps pointing at its own element. The
' remaining shared functions copy sets or layer tables and remap pen colors onto a few standard
' indexes.
Option Strict On

Public Class DirectJWWConstants
    ''' <summary>
    ''' Full, quarter and three-quarter turns in radians, written as double literals.
    ''' </summary>
    Public Const PAI2 As Double = 6.283185307179586
    Public Const PAI0R5 As Double = 1.5707963267948966
    Public Const PAI1R5 As Double = 4.71238898038469
    Public Const [ZERO] As Double = 0.00001

    ''' <summary>
    ''' Top-level container for one drawing: file name, header settings and element data. Initialize
    ''' resets all three in place and must run before any Header or DrawData array is indexed.
    ''' </summary>
    Public Structure JwwDataFile
        Public FileName As String
        Public Header As DirectJWWHeader
        Public DrawData As DrawData
        Public Sub Initialize()
            FileName = ""
            Header.Initialize()
            DrawData.Initialize()
        End Sub
    End Structure
    ''' <summary>
    ''' Drawing-wide settings. Each array field is Nothing until Initialize allocates it, and
    ''' ClearHeader and ClearLayer write into those arrays by index, so calling either before
    ''' Initialize throws a NullReferenceException. The two-dimensional layer tables share their
    ''' first index with the one-dimensional Glay-style arrays.
    ''' </summary>
    Public Structure DirectJWWHeader
        Public JwwFile As String
        Public JwDataVersion As Integer
        Public strMemo As String
        Public ZumenSize As Integer
        Public WriteGLay As Integer
        Public Glay() As Integer
        Public WriteLay() As Integer
        Public Scale() As Double
        Public GlayProtect() As Integer
        Public Lay(,) As Integer
        Public LayProtect(,) As Integer
        Public Sunpou1 As Integer
        Public Sunpou2 As Integer
        Public Sunpou3 As Integer
        Public Sunpou4 As Integer
        Public Sunpou5 As Integer
        Public MaxDrawWid As Integer
        Public PrtGentenX As Double
        Public PrtGentenY As Double
        Public PrtBairitsu As Double
        Public PrtSet As Integer
        Public MemoriMode As Integer
        Public MemoriHyoujiMin As Double
        Public MemoriX As Double
        Public MemoriY As Double
        Public MemoriKijunTenX As Double
        Public MemoriKijunTenY As Double
        ''' <summary>
        ''' StrLayName follows the layout of Lay and LayProtect, and StrGLayName that of Glay.
        ''' </summary>
        Public StrLayName(,) As String
        Public StrGLayName() As String
        Public KageLevel As Double
        Public KageSdo As Double
        Public Kage9_15JiFlg As Integer
        Public KabeKageLevel As Double
        Public TenkuuZuLeve As Double
        Public TenkuuZuEnkoR As Double
        Public MMTani3D As Integer
        Public Bairitsu As Double
        Public DPGentenX As Double
        Public DPGentenY As Double
        Public HanniBairitsu As Double
        Public DPHanniGentenX As Double
        Public DPHanniGentenY As Double
        Public ZoomJumpBairitsu() As Double
        Public DPZoomJumpGentenX() As Double
        Public DPZoomJumpGentenY() As Double
        Public ZoomJumpGLay() As Integer
        Public MojiBGDbl As Double
        Public MojiBGInt As Integer
        Public FukusenSuuchi() As Double
        Public RyoygawaFukusenTomeDe As Double
        Public PenColor() As Integer
        Public PenWidth() As Integer
        Public UDColorName() As String
        Public PrtPenColor() As Integer
        Public PrtPenWidth() As Integer
        Public PrtTenHankei() As Double
        Public LType() As Integer
        Public TokushuSenUintDot() As Integer
        Public TokushuSenPich() As Integer
        Public PrtTokushuSenPich() As Integer
        Public RandSenWide() As Integer
        Public PrtRandSenWide() As Integer
        Public UDLTypeName() As String
        Public UDLTypeSegment() As Integer
        Public UDLTypePitch(,) As Double
        Public DrawGamenTen As Integer
        Public DrawPrtTen As Integer
        Public BitMapFirstDraw As Integer
        Public GyakuDraw As Integer
        Public GyakuSearch As Integer
        Public ColorPrint As Integer
        Public LayJunPrint As Integer
        Public ColJunPrint As Integer
        Public PrtRenzoku As Integer
        Public PrtKyoutuuGray As Integer
        Public PrtDispOnlyNonDraw As Integer
        Public DrawTime As Integer
        Public EyeInit As Integer
        Public Eye_H_Ichi_1 As Integer
        Public Eye_H_Ichi_2 As Integer
        Public Eye_H_Ichi_3 As Integer
        Public Eye_Z_Ichi_1 As Double
        Public Eye_Y_Ichi_1 As Double
        Public Eye_Z_Ichi_2 As Double
        Public Eye_Y_Ichi_2 As Double
        Public Eye_V_Ichi_3 As Double
        Public SenNagasaSnpou As Double
        Public BoxSunpouX As Double
        Public BoxSunpouY As Double
        Public EnHankeiSunpou As Double
        Public SolidNinniColor As Integer
        Public SolidColor As Integer
        Public MojiX() As Double
        Public MojiY() As Double
        Public MojiD() As Double
        Public MojiCol() As Integer
        Public MojiSizeX As Double
        Public MojiSizeY As Double
        Public MojiKankaku As Double
        Public MojiColor As Integer
        Public MojiShu As Integer
        Public MojiSeiriGyouKan As Double
        Public MojiSeiriSuu As Double
        Public MojiKijunZureOn As Integer
        Public MojiKijunZureX() As Double
        Public MojiKijunZureY() As Double
        Public DummyInt() As Integer
        Public DummyDbl() As Double
        ''' <summary>
        ''' Allocates every array with its fixed upper bound and then fills defaults through
        ''' ClearHeader and ClearLayer. ReDim gives fresh zeroed arrays, so entries those two
        ''' methods never assign, such as PenColor(10) to PenColor(99), are 0 after this call.
        ''' </summary>
        Public Sub Initialize()
            ' VB upper bounds are inclusive: 15 gives 16 slots, 0 to 15, which is the range the
            ' loops in ClearLayer and CopyLayer walk.
            ReDim Glay(15)
            ReDim WriteLay(15)
            ReDim Scale(15)
            ReDim GlayProtect(15)
            ReDim Lay(15, 15)
            ReDim LayProtect(15, 15)
            ReDim StrLayName(15, 15)
            ReDim StrGLayName(15)
            ' The zoom jump tables get 9 slots, but ClearHeader sets only 1 to 8, so slot 0 keeps
            ' its zero value.
            ReDim ZoomJumpBairitsu(8)
            ReDim DPZoomJumpGentenX(8)
            ReDim DPZoomJumpGentenY(8)
            ReDim ZoomJumpGLay(8)
            ReDim FukusenSuuchi(9)
            ' Pen tables hold 357 slots, 0 to 356, while UDColorName holds 257; ClearHeader fills
            ' pens 0 to 9 and 100 to 356 and leaves 10 to 99 as allocated.
            ReDim PenColor(356)
            ReDim PenWidth(356)
            ReDim UDColorName(256)
            ReDim PrtPenColor(356)
            ReDim PrtPenWidth(356)
            ReDim PrtTenHankei(356)
            ' Line type tables use indexes 0 to 62; UDLTypePitch is 33 rows by 11 columns, and
            ' ClearHeader fills only columns 1 to 10.
            ReDim LType(62)
            ReDim TokushuSenUintDot(62)
            ReDim TokushuSenPich(62)
            ReDim PrtTokushuSenPich(62)
            ReDim RandSenWide(19)
            ReDim PrtRandSenWide(19)
            ReDim UDLTypeName(32)
            ReDim UDLTypeSegment(32)
            ReDim UDLTypePitch(32, 10)
            ReDim MojiX(10)
            ReDim MojiY(10)
            ReDim MojiD(10)
            ReDim MojiCol(10)
            ReDim MojiKijunZureX(2)
            ReDim MojiKijunZureY(2)
            ReDim DummyInt(15)
            ReDim DummyDbl(4)

            ' These calls must follow the ReDims because both write into the arrays just
            ' allocated.
            ClearHeader()
            ClearLayer()

        End Sub
        ''' <summary>
        ''' Resets the non-layer settings to fixed defaults without reallocating. Only the indexes
        ''' named below are written, so when this runs on its own after a header has been used,
        ''' slots such as PenColor(10) to PenColor(99), LType(0), LType(1), LType(10) and LType(20)
        ''' to LType(29) keep their previous values.
        ''' </summary>
        Public Sub ClearHeader()
            Dim i As Integer
            Dim j As Integer
            JwwFile = "JwwData."
            JwDataVersion = 600
            strMemo = ""
            ZumenSize = 1
            Sunpou1 = 2002111
            Sunpou2 = 5
            Sunpou3 = 50150030
            Sunpou4 = 11000000
            Sunpou5 = 4100
            MaxDrawWid = 100
            PrtGentenX = 0.0#
            PrtGentenY = 0.0#
            PrtBairitsu = 1.0#
            PrtSet = 0
            MemoriMode = 0
            MemoriHyoujiMin = 15.0#
            MemoriX = 5.0#
            MemoriY = 5.0#
            MemoriKijunTenX = 0.0#
            MemoriKijunTenY = 0.0#
            KageLevel = 1.5
            KageSdo = 36.0#
            Kage9_15JiFlg = 0
            KabeKageLevel = 0.0#
            TenkuuZuLeve = 0.0#
            TenkuuZuEnkoR = 50.0#
            MMTani3D = 0
            Bairitsu = 1.0#
            DPGentenX = 1.0#
            DPGentenY = 0.0#
            HanniBairitsu = 1.0#
            DPHanniGentenX = 0.0#
            DPHanniGentenY = 0.0#
            ' Index 0 of the zoom jump arrays is skipped; each jump from 1 to 8 starts at factor
            ' 1, origin 0,0 and ZoomJumpGLay -1.
            For i = 1 To 8
                ZoomJumpBairitsu(i) = 1.0#
                DPZoomJumpGentenX(i) = 0.0#
                DPZoomJumpGentenY(i) = 0.0#
                ZoomJumpGLay(i) = -1
            Next i
            MojiBGDbl = 1.0#
            MojiBGInt = 1
            FukusenSuuchi(0) = 100.0#
            FukusenSuuchi(1) = 200.0#
            FukusenSuuchi(2) = 300.0#
            FukusenSuuchi(3) = 400.0#
            FukusenSuuchi(4) = 500.0#
            FukusenSuuchi(5) = 1000.0#
            FukusenSuuchi(6) = 2000.0#
            FukusenSuuchi(7) = 3000.0#
            FukusenSuuchi(8) = 4000.0#
            FukusenSuuchi(9) = 5000.0#
            RyoygawaFukusenTomeDe = 0.0#
            ' Pens 0 to 9 all get width 1 here, with their colors set one by one below; pens 100
            ' to 356 are handled separately and 10 to 99 are not touched.
            For i = 0 To 9
                PenWidth(i) = 1
            Next i
            PenColor(0) = &HFFFFFF
            PenColor(1) = &HC0C000
            PenColor(2) = &H0
            PenColor(3) = &HC168
            PenColor(4) = &HC0C0
            PenColor(5) = &HC000C0
            PenColor(6) = &HFF0000
            PenColor(7) = &H808000
            PenColor(8) = &H8000FF
            PenColor(9) = &HC0C0C0
            ' Pens 100 to 356 get width 18 first; colors for 100 to 132 are then set one by one,
            ' and 133 to 356 are zeroed by the later loop.
            For i = 100 To 356
                PenWidth(i) = 18
            Next i
            PenColor(100) = &H0
            PenColor(101) = &H0
            PenColor(102) = &HFF
            PenColor(103) = &HFF00
            PenColor(104) = &HFF0000
            PenColor(105) = &HFFFF
            PenColor(106) = &HFF00FF
            PenColor(107) = &HFFFF00
            PenColor(108) = &HFFFFFF
            PenColor(109) = &H8000C0
            PenColor(110) = &H4080C0
            PenColor(111) = &H80FF
            PenColor(112) = &H80C080
            PenColor(113) = &HFF8000
            PenColor(114) = &HFF4080
            PenColor(115) = &HC0C0C0
            PenColor(116) = &H808080
            PenColor(117) = &HC0C0C0
            PenColor(118) = &HC0C0C0
            PenColor(119) = &HC0C0C0
            PenColor(120) = &HC0C0C0
            PenColor(121) = &HC0C0C0
            PenColor(122) = &HC0C0C0
            PenColor(123) = &HC0C0C0
            PenColor(124) = &HC0C0C0
            PenColor(125) = &HC0C0C0
            PenColor(126) = &HC0C0C0
            PenColor(127) = &HC0C0C0
            PenColor(128) = &HC0C0C0
            PenColor(129) = &HC0C0C0
            PenColor(130) = &HC0C0C0
            PenColor(131) = &HC0C0C0
            PenColor(132) = &HC0C0C0
            For i = 133 To 356
                PenColor(i) = &H0
            Next i
            PrtPenColor(0) = &HFFFFFF
            PrtPenWidth(0) = 1
            PrtTenHankei(0) = 1.0#
            PrtPenColor(1) = &HFFFF00
            PrtPenWidth(1) = 1
            PrtTenHankei(1) = 0.2
            PrtPenColor(2) = &H0
            PrtPenWidth(2) = 2
            PrtTenHankei(2) = 0.3
            PrtPenColor(3) = &HFF00
            PrtPenWidth(3) = 3
            PrtTenHankei(3) = 0.4
            PrtPenColor(4) = &HFFFF
            PrtPenWidth(4) = 4
            PrtTenHankei(4) = 0.5
            PrtPenColor(5) = &HFF00FF
            PrtPenWidth(5) = 5
            PrtTenHankei(5) = 0.5
            PrtPenColor(6) = &HFF0000
            PrtPenWidth(6) = 6
            PrtTenHankei(6) = 0.5
            PrtPenColor(7) = &H808000
            PrtPenWidth(7) = 7
            PrtTenHankei(7) = 0.5
            PrtPenColor(8) = &HFF
            PrtPenWidth(8) = 8
            PrtTenHankei(8) = 0.5
            PrtPenColor(9) = &HC0C0C0
            PrtPenWidth(9) = 1
            PrtTenHankei(9) = 1.0#
            ' User color names occupy indexes 1 to 16; index 0 and 17 to 256 are set to empty
            ' strings.
            UDColorName(0) = ""
            UDColorName(1) = "black"
            UDColorName(2) = "red"
            UDColorName(3) = "green"
            UDColorName(4) = "blue"
            UDColorName(5) = "yellow"
            UDColorName(6) = "magenta"
            UDColorName(7) = "cyan"
            UDColorName(8) = "white"
            UDColorName(9) = "deeppink"
            UDColorName(10) = "brown"
            UDColorName(11) = "orange"
            UDColorName(12) = "lightgreen"
            UDColorName(13) = "lightblue"
            UDColorName(14) = "lavender"
            UDColorName(15) = "lightgray"
            UDColorName(16) = "darkgray"
            For i = 17 To 256
                UDColorName(i) = ""
            Next i
            ' Print pens 100 to 356 follow the screen pens' layout: width 18 and point radius 0.18
            ' for all, colors for 100 to 116 set one by one, 117 to 132 given one shared value,
            ' and 133 to 356 zeroed.
            For i = 100 To 356
                PrtPenWidth(i) = 18
                PrtTenHankei(i) = 0.18
            Next i
            PrtPenColor(100) = &H0
            PrtPenColor(101) = &H0
            PrtPenColor(102) = &HFF
            PrtPenColor(103) = &HFF00
            PrtPenColor(104) = &HFF0000
            PrtPenColor(105) = &HFFFF
            PrtPenColor(106) = &HFF00FF
            PrtPenColor(107) = &HFFFF00
            PrtPenColor(108) = &HFFFFFF
            PrtPenColor(109) = &H8000C0
            PrtPenColor(110) = &H4080C0
            PrtPenColor(111) = &H80FF
            PrtPenColor(112) = &H80C080
            PrtPenColor(113) = &HFF8000
            PrtPenColor(114) = &HFF4080
            PrtPenColor(115) = &HC0C0C0
            PrtPenColor(116) = &H808080
            For i = 117 To 132
                PrtPenColor(i) = &HC0C0C0
            Next i
            For i = 133 To 356
                PrtPenColor(i) = &H0
            Next i
            ' Line types 2 to 9 and 16 to 19 each get a bit pattern, a dot count and screen and
            ' print pitches; types 11 to 15 share one pattern and differ only in RandSenWide and
            ' the two pitches.
            LType(2) = &H99999999
            TokushuSenUintDot(2) = 4
            TokushuSenPich(2) = 1
            PrtTokushuSenPich(2) = 10
            LType(3) = &HC3C3C3C3
            TokushuSenUintDot(3) = 8
            TokushuSenPich(3) = 1
            PrtTokushuSenPich(3) = 10
            LType(4) = &HE7E7E7E7
            TokushuSenUintDot(4) = 8
            TokushuSenPich(4) = 1
            PrtTokushuSenPich(4) = 10
            LType(5) = &HF99FF99F
            TokushuSenUintDot(5) = 16
            TokushuSenPich(5) = 1
            PrtTokushuSenPich(5) = 10
            LType(6) = &HFFF99FFF
            TokushuSenUintDot(6) = 32
            TokushuSenPich(6) = 1
            PrtTokushuSenPich(6) = 10
            LType(7) = &HF24FF24F
            TokushuSenUintDot(7) = 16
            TokushuSenPich(7) = 1
            PrtTokushuSenPich(7) = 10
            LType(8) = &HFFF24FFF
            TokushuSenUintDot(8) = 32
            TokushuSenPich(8) = 1
            PrtTokushuSenPich(8) = 10
            LType(9) = &H22222222
            TokushuSenUintDot(9) = 4
            TokushuSenPich(9) = 1
            PrtTokushuSenPich(9) = 10
            LType(11) = &HCCB2B32A
            RandSenWide(11) = 1
            TokushuSenPich(11) = 3
            PrtRandSenWide(11) = 1
            PrtTokushuSenPich(11) = 5
            LType(12) = &HCCB2B32A
            RandSenWide(12) = 1
            TokushuSenPich(12) = 4
            PrtRandSenWide(12) = 1
            PrtTokushuSenPich(12) = 10
            LType(13) = &HCCB2B32A
            RandSenWide(13) = 2
            TokushuSenPich(13) = 5
            PrtRandSenWide(13) = 2
            PrtTokushuSenPich(13) = 15
            LType(14) = &HCCB2B32A
            RandSenWide(14) = 2
            TokushuSenPich(14) = 6
            PrtRandSenWide(14) = 2
            PrtTokushuSenPich(14) = 20
            LType(15) = &HCCB2B32A
            RandSenWide(15) = 2
            TokushuSenPich(15) = 7
            PrtRandSenWide(15) = 2
            PrtTokushuSenPich(15) = 25
            LType(16) = &HFFF99FFF
            TokushuSenUintDot(16) = 32
            TokushuSenPich(16) = 2
            PrtTokushuSenPich(16) = 20
            LType(17) = &HFFF24FFF
            TokushuSenUintDot(17) = 32
            TokushuSenPich(17) = 2
            PrtTokushuSenPich(17) = 20
            LType(18) = &HFFFE7FFF
            TokushuSenUintDot(18) = 32
            TokushuSenPich(18) = 2
            PrtTokushuSenPich(18) = 20
            LType(19) = &HFFFE7FFF
            TokushuSenUintDot(19) = 32
            TokushuSenPich(19) = 4
            PrtTokushuSenPich(19) = 40
            ' Types 30 to 62 first get a common default here; the assignments after this loop
            ' override single entries, so the loop has to stay ahead of them or the overrides
            ' would be lost.
            For i = 30 To 62
                LType(i) = 0
                TokushuSenUintDot(i) = 32
                TokushuSenPich(i) = 1
                PrtTokushuSenPich(i) = 10
            Next i
            ' Each assignment replaces the 0 the loop wrote; entries 47 to 62 keep LType 0.
            LType(31) = -1
            LType(32) = -29360577
            LType(33) = -267390961
            LType(34) = -278529
            LType(35) = -1118209
            LType(36) = -4473857
            LType(37) = 269488144
            LType(38) = -147457
            LType(39) = -598017
            LType(40) = -2063361
            LType(41) = -58724065
            LType(42) = -8117761
            LType(43) = -117471089
            LType(44) = -32472001
            LType(45) = -100719457
            LType(46) = -1
            ' Type 30 ends with dot count and both pitches at 0; the other listed indexes replace
            ' the loop's dot count of 32 with 16 or 8.
            TokushuSenUintDot(30) = 0
            TokushuSenUintDot(32) = 16
            TokushuSenUintDot(33) = 16
            TokushuSenUintDot(37) = 8
            TokushuSenUintDot(48) = 16
            TokushuSenUintDot(49) = 16
            TokushuSenUintDot(53) = 8
            TokushuSenPich(30) = 0
            PrtTokushuSenPich(30) = 0
            PrtTokushuSenPich(32) = 15
            PrtTokushuSenPich(33) = 24
            PrtTokushuSenPich(34) = 15
            PrtTokushuSenPich(35) = 17
            PrtTokushuSenPich(36) = 19
            PrtTokushuSenPich(37) = 7
            PrtTokushuSenPich(38) = 19
            PrtTokushuSenPich(39) = 24
            PrtTokushuSenPich(40) = 9
            PrtTokushuSenPich(41) = 17
            PrtTokushuSenPich(42) = 11
            PrtTokushuSenPich(43) = 19
            PrtTokushuSenPich(44) = 13
            PrtTokushuSenPich(45) = 20
            ' Clears all 33 user line type rows, but only pitch columns 1 to 10; column 0 of
            ' UDLTypePitch is never written here.
            For i = 0 To 32
                UDLTypeName(i) = ""
                UDLTypeSegment(i) = 0
                For j = 1 To 10
                    UDLTypePitch(i, j) = 0.0#
                Next j
            Next i
            ' Names 1 to 16 are fixed; rows 0 and 17 to 32 stay empty from the loop above.
            UDLTypeName(1) = "continuous"
            UDLTypeName(2) = "dashed"
            UDLTypeName(3) = "dashed spaced"
            UDLTypeName(4) = "long dashed dotted"
            UDLTypeName(5) = "long dashed double-dotted"
            UDLTypeName(6) = "long dashed triplicate-dotted"
            UDLTypeName(7) = "dotted"
            UDLTypeName(8) = "chain"
            UDLTypeName(9) = "chain double dash"
            UDLTypeName(10) = "dashed dotted"
            UDLTypeName(11) = "double-dashed dotted"
            UDLTypeName(12) = "dashed double-dotted"
            UDLTypeName(13) = "double-dashed double-dotted"
            UDLTypeName(14) = "dashed triplicate-dotted"
            UDLTypeName(15) = "double-dashed triplicate-dotted"
            UDLTypeName(16) = "undefined"
            ' Segment counts are set for rows 2 to 15; rows 0, 1 and 16 to 32 stay at 0.
            UDLTypeSegment(2) = 2
            UDLTypeSegment(3) = 2
            UDLTypeSegment(4) = 4
            UDLTypeSegment(5) = 6
            UDLTypeSegment(6) = 8
            UDLTypeSegment(7) = 2
            UDLTypeSegment(8) = 4
            UDLTypeSegment(9) = 6
            UDLTypeSegment(10) = 4
            UDLTypeSegment(11) = 6
            UDLTypeSegment(12) = 6
            UDLTypeSegment(13) = 8
            UDLTypeSegment(14) = 8
            UDLTypeSegment(15) = 10
            ' Pitch rows are filled from column 1 upward; any column not listed keeps the 0 from
            ' the clearing loop.
            UDLTypePitch(3, 1) = 6.0#
            UDLTypePitch(3, 2) = 1.5
            UDLTypePitch(4, 1) = 6.0#
            UDLTypePitch(4, 2) = 6.0#
            UDLTypePitch(5, 1) = 12.0#
            UDLTypePitch(5, 2) = 1.5
            UDLTypePitch(5, 3) = 0.25
            UDLTypePitch(5, 4) = 1.5
            UDLTypePitch(6, 1) = 12.0#
            UDLTypePitch(6, 2) = 1.5
            UDLTypePitch(6, 3) = 0.25
            UDLTypePitch(6, 4) = 1.5
            UDLTypePitch(6, 5) = 0.25
            UDLTypePitch(6, 6) = 1.5
            UDLTypePitch(7, 1) = 12.0#
            UDLTypePitch(7, 2) = 1.5
            UDLTypePitch(7, 3) = 0.25
            UDLTypePitch(7, 4) = 1.5
            UDLTypePitch(7, 5) = 0.25
            UDLTypePitch(7, 6) = 1.5
            UDLTypePitch(7, 7) = 0.25
            UDLTypePitch(7, 8) = 1.5
            UDLTypePitch(8, 1) = 0.25
            UDLTypePitch(8, 2) = 1.5
            UDLTypePitch(9, 1) = 12.0#
            UDLTypePitch(9, 2) = 1.5
            UDLTypePitch(9, 3) = 3.5
            UDLTypePitch(9, 4) = 1.5
            UDLTypePitch(10, 1) = 12.0#
            UDLTypePitch(10, 2) = 1.5
            UDLTypePitch(10, 3) = 3.5
            UDLTypePitch(10, 4) = 1.5
            UDLTypePitch(10, 5) = 3.5
            UDLTypePitch(10, 6) = 1.5
            UDLTypePitch(11, 1) = 6.0#
            UDLTypePitch(11, 2) = 1.5
            UDLTypePitch(11, 3) = 0.25
            UDLTypePitch(11, 4) = 1.5
            UDLTypePitch(12, 1) = 6.0#
            UDLTypePitch(12, 2) = 1.5
            UDLTypePitch(12, 3) = 6.0#
            UDLTypePitch(12, 4) = 1.5
            UDLTypePitch(12, 5) = 0.25
            UDLTypePitch(12, 6) = 1.5
            UDLTypePitch(13, 1) = 6.0#
            UDLTypePitch(13, 2) = 1.5
            UDLTypePitch(13, 3) = 0.25
            UDLTypePitch(13, 4) = 1.5
            UDLTypePitch(13, 5) = 0.25
            UDLTypePitch(13, 6) = 1.5
            UDLTypePitch(14, 1) = 6.0#
            UDLTypePitch(14, 2) = 1.5
            UDLTypePitch(14, 3) = 6.0#
            UDLTypePitch(14, 4) = 1.5
            UDLTypePitch(14, 5) = 0.25
            UDLTypePitch(14, 6) = 1.5
            UDLTypePitch(14, 7) = 0.25
            UDLTypePitch(14, 8) = 1.5
            UDLTypePitch(15, 1) = 6.0#
            UDLTypePitch(15, 2) = 1.5
            UDLTypePitch(15, 3) = 0.25
            UDLTypePitch(15, 4) = 1.5
            UDLTypePitch(15, 5) = 0.25
            UDLTypePitch(15, 6) = 1.5
            UDLTypePitch(15, 7) = 0.25
            UDLTypePitch(15, 8) = 1.5
            UDLTypePitch(16, 1) = 6.0#
            UDLTypePitch(16, 2) = 1.5
            UDLTypePitch(16, 3) = 6.0#
            UDLTypePitch(16, 4) = 1.5
            UDLTypePitch(16, 5) = 0.25
            UDLTypePitch(16, 6) = 1.5
            UDLTypePitch(16, 7) = 0.25
            UDLTypePitch(16, 8) = 1.5
            UDLTypePitch(16, 9) = 0.25
            UDLTypePitch(16, 10) = 1.5
            DrawGamenTen = 0
            DrawPrtTen = 0
            BitMapFirstDraw = 0
            GyakuDraw = 0
            GyakuSearch = 0
            ColorPrint = 0
            LayJunPrint = 0
            ColJunPrint = 0
            PrtRenzoku = 0
            PrtKyoutuuGray = 0
            PrtDispOnlyNonDraw = 0
            DrawTime = 0
            EyeInit = 0
            Eye_H_Ichi_1 = -4500
            Eye_H_Ichi_2 = -4500
            Eye_H_Ichi_3 = -4500
            Eye_Z_Ichi_1 = 2000.0#
            Eye_Y_Ichi_1 = 1000000.0#
            Eye_Z_Ichi_2 = 1000000.0#
            Eye_Y_Ichi_2 = 1000000.0#
            Eye_V_Ichi_3 = 35.2643896827547
            SenNagasaSnpou = 0.0#
            BoxSunpouX = 0.0#
            BoxSunpouY = 0.0#
            EnHankeiSunpou = 0.0#
            SolidNinniColor = 0
            SolidColor = &H808080
            ' Text presets 1 to 10 are filled; index 0 of MojiX, MojiY, MojiD and MojiCol keeps
            ' whatever it already held.
            MojiX(1) = 2.0#
            MojiY(1) = 2.0#
            MojiD(1) = 0.0#
            MojiCol(1) = 1
            MojiX(2) = 2.5
            MojiY(2) = 2.5
            MojiD(2) = 0.0#
            MojiCol(2) = 1
            MojiX(3) = 3.0#
            MojiY(3) = 3.0#
            MojiD(3) = 0.5
            MojiCol(3) = 2
            MojiX(4) = 4.0#
            MojiY(4) = 4.0#
            MojiD(4) = 0.5
            MojiCol(4) = 2
            MojiX(5) = 5.0#
            MojiY(5) = 5.0#
            MojiD(5) = 0.5
            MojiCol(5) = 3
            MojiX(6) = 6.0#
            MojiY(6) = 6.0#
            MojiD(6) = 0.5
            MojiCol(6) = 3
            MojiX(7) = 7.0#
            MojiY(7) = 7.0#
            MojiD(7) = 1.0#
            MojiCol(7) = 4
            MojiX(8) = 8.0#
            MojiY(8) = 8.0#
            MojiD(8) = 1.0#
            MojiCol(8) = 4
            MojiX(9) = 9.0#
            MojiY(9) = 9.0#
            MojiD(9) = 1.0#
            MojiCol(9) = 5
            MojiX(10) = 10.0#
            MojiY(10) = 10.0#
            MojiD(10) = 1.0#
            MojiCol(10) = 5
            MojiSizeX = 3.0#
            MojiSizeY = 3.0#
            MojiKankaku = 0.5
            MojiColor = 2
            MojiShu = 3
            MojiSeiriGyouKan = 0.0#
            MojiSeiriSuu = 0.0#
            MojiKijunZureOn = 0
            ' Indexes 0, 1 and 2 of both offset arrays hold -1, 0 and 1 in that order.
            MojiKijunZureX(0) = -1.0#
            MojiKijunZureX(1) = 0.0#
            MojiKijunZureX(2) = 1.0#
            MojiKijunZureY(0) = -1.0#
            MojiKijunZureY(1) = 0.0#
            MojiKijunZureY(2) = 1.0#
            For i = 0 To 15
                DummyInt(i) = 0
            Next i
            For i = 0 To 4
                DummyDbl(i) = 0.0#
            Next i
        End Sub
        ''' <summary>
        ''' Resets only the layer tables: WriteGLay and every WriteLay to 0, every name empty, every
        ''' scale 1 and every protect flag 0, across all 16 first-level entries and their 16
        ''' second-level entries. Requires the arrays from Initialize.
        ''' </summary>
        Public Sub ClearLayer()
            Dim i, j As Integer
            WriteGLay = 0
            For i = 0 To 15
                StrGLayName(i) = ""
                ' Entry 0 gets 3, the value of LAYER_STATUS_WRITE, and the rest get 2,
                ' LAYER_STATUS_EDIT, so the only entry at 3 is the one WriteGLay names.
                If i = 0 Then
                    Glay(i) = 3
                Else
                    Glay(i) = 2
                End If
                WriteLay(i) = 0
                Scale(i) = 1.0#
                GlayProtect(i) = 0
                For j = 0 To 15
                    StrLayName(i, j) = ""
                    ' Same rule inside each first-level entry: layer 0 gets 3 and the rest 2,
                    ' matching WriteLay(i) = 0.
                    If j = 0 Then
                        Lay(i, j) = 3
                    Else
                        Lay(i, j) = 2
                    End If
                    LayProtect(i, j) = 0
                Next j
            Next i
        End Sub
    End Structure

    ''' <summary>
    ''' One drawing's elements, one array per kind. Elements are stored from index 1 up; the Add
    ''' methods append at the old Length, so slot 0 from Initialize holds no element and each
    ''' array's UBound equals its element count. DrawOrder lists every element in the order it was
    ''' added, as a kind code and an index into that kind's array.
    ''' </summary>
    Public Structure DataSet
        Public LineData() As LineData
        Public CircleArcData() As CircleArcData
        Public PointData() As PointData
        Public TextData() As TextData
        Public SunpouData() As SunpouData
        Public SolidData() As SolidData
        Public BlockData() As BlockData
        Public DrawOrder() As DrawOrder
        ''' <summary>
        ''' Count getters return UBound, which equals the element count only because slot 0 is not
        ''' counted; reading one before Initialize throws, since UBound rejects a Nothing array.
        ''' Setters resize with ReDim Preserve, keeping existing elements and trimming or
        ''' zero-filling the tail, and leave DrawOrder as it is.
        ''' </summary>
        Public Property LineDataCount As Integer
            Get
                Return UBound(LineData)
            End Get
            Set(value As Integer)
                ReDim Preserve LineData(value)
            End Set
        End Property
        Public Property CircleArcDataCount As Integer
            Get
                Return UBound(CircleArcData)
            End Get
            Set(value As Integer)
                ReDim Preserve CircleArcData(value)
            End Set
        End Property
        Public Property PointDataCount As Integer
            Get
                Return UBound(PointData)
            End Get
            Set(value As Integer)
                ReDim Preserve PointData(value)
            End Set
        End Property
        Public Property TextDataCount As Integer
            Get
                Return UBound(TextData)
            End Get
            Set(value As Integer)
                ReDim Preserve TextData(value)
            End Set
        End Property
        Public Property SunpouDataCount As Integer
            Get
                Return UBound(SunpouData)
            End Get
            Set(value As Integer)
                ReDim Preserve SunpouData(value)
            End Set
        End Property
        Public Property SolidDataCount As Integer
            Get
                Return UBound(SolidData)
            End Get
            Set(value As Integer)
                ReDim Preserve SolidData(value)
            End Set
        End Property
        Public Property BlockDataCount As Integer
            Get
                Return UBound(BlockData)
            End Get
            Set(value As Integer)
                ReDim Preserve BlockData(value)
            End Set
        End Property
        ''' <summary>
        ''' Read-only count; the public DrawOrder field itself is resized by the functions below.
        ''' </summary>
        Public ReadOnly Property DrawOrderCount As Integer
            Get
                Return UBound(DrawOrder)
            End Get
        End Property

        ''' <summary>
        ''' Allocates every array, DrawOrder included, with upper bound Value and discards existing
        ''' contents. DrawData.Initialize passes 0, giving each array only slot 0 and every count 0;
        ''' a larger Value yields zeroed slots that the counts report as elements although no
        ''' DrawOrder entries describe them.
        ''' </summary>
        Public Sub Initialize(Value As Integer)
            ReDim LineData(Value)
            ReDim CircleArcData(Value)
            ReDim PointData(Value)
            ReDim TextData(Value)
            ReDim SunpouData(Value)
            ReDim SolidData(Value)
            ReDim BlockData(Value)
            ReDim DrawOrder(Value)
        End Sub
        ''' <summary>
        ''' Resizes DrawOrder to the sum of all per-kind counts, one slot per stored element; ReDim
        ''' Preserve keeps existing entries and leaves any new ones zeroed.
        ''' </summary>
        Private Sub SetDrawOrderNumber()
            ReDim Preserve DrawOrder(LineDataCount + CircleArcDataCount + PointDataCount + TextDataCount + SunpouDataCount + SolidDataCount + BlockDataCount)
        End Sub
    End Structure
    ''' <summary>
    ''' One step of the drawing sequence: DataType holds a DATA_ code and DataTypeOrder the
    ''' element's index in the array of that kind.
    ''' </summary>
    Public Structure DrawOrder
        Public DataType As Integer
        Public DataTypeOrder As Long
    End Structure
    ''' <summary>
    ''' The main element set plus ListData, where each entry carries its own DataSet in DataSetList.
    ''' </summary>
    Public Structure DrawData
        Public DataSet As DataSet
        Public ListData() As ListData
        Public ListIndex() As Integer
        Public Sub Initialize()
            ' Each array gets the single slot 0, so the Add methods can append at once.
            DataSet.Initialize(0)
            ReDim ListData(0)
            ReDim ListIndex(0)
        End Sub
    End Structure
    Public Structure JWWPoint
        Public X As Double
        Public Y As Double
        Public Infomation As Short
    End Structure
    ''' <summary>
    ''' One SerialValueData counter per element kind and one for the data list, all reset together
    ''' by Initialize.
    ''' </summary>
    Public Structure SerialValueDataSet
        Public Line As SerialValueData
        Public CircleArc As SerialValueData
        Public Point As SerialValueData
        Public Text As SerialValueData
        Public Sunpou As SerialValueData
        Public Solid As SerialValueData
        Public Block As SerialValueData
        Public DataList As SerialValueData
        Public Sub Initialize()
            Line.Initialize()
            CircleArc.Initialize()
            Point.Initialize()
            Text.Initialize()
            Sunpou.Initialize()
            Solid.Initialize()
            Block.Initialize()
            DataList.Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' Kind codes stored in DrawOrder.DataType and matched by the Select Case blocks in
    ''' CombineDataSet and ClearTypeData.
    ''' </summary>
    Public Const DATA_LINE As Integer = 1
    Public Const DATA_ARC_CIRCLE As Integer = 2
    Public Const DATA_POINT As Integer = 3
    Public Const DATA_TEXT As Integer = 4
    Public Const DATA_SUNPOU As Integer = 5
    Public Const DATA_SOLID As Integer = 6
    Public Const DATA_BLOCK As Integer = 7
    ''' <summary>
    ''' Layer states; ClearLayer writes 3 (WRITE) for entry 0 and 2 (EDIT) for every other entry.
    ''' </summary>
    Public Const LAYER_STATUS_HIDE As Integer = 0
    Public Const LAYER_STATUS_READONLY As Integer = 1
    Public Const LAYER_STATUS_EDIT As Integer = 2
    Public Const LAYER_STATUS_WRITE As Integer = 3
    ''' <summary>
    ''' A two-part counter: CountSerialNumber first moves DataSht upward from its start value and
    ''' only then starts stepping DataInt.
    ''' </summary>
    Public Structure SerialValueData
        Public DataSht As Short
        Public DataInt As Integer

        ''' <summary>
        ''' DataSht starts at the smallest Short, -32768; the DataInt literal has its top bit set,
        ''' so VB reads it as a negative Integer.
        ''' </summary>
        Public Sub Initialize()
            DataSht = &H8000S
            DataInt = &H80007FFE
        End Sub

    End Structure

    ''' <summary>
    ''' Appends one line and records it in DrawOrder. The draw-order index is taken from Length
    ''' before the array grows, which is exactly the slot the line lands in: with only slot 0
    ''' present, Length is 1, the entry is (DATA_LINE, 1) and the line goes to LineData(1). Calling
    ''' AddDataOrder after the ReDim would record one too many. The array must already exist, since
    ''' Length on Nothing throws.
    ''' </summary>
    Public Sub AddLineData(ByRef dataSet As DataSet, ByRef lineData As LineData)

        AddDataOrder(dataSet, DATA_LINE, dataSet.LineData.Length)

        ReDim Preserve dataSet.LineData(dataSet.LineData.Length)
        dataSet.LineData(UBound(dataSet.LineData)) = lineData

    End Sub
    ''' <summary>
    ''' Same append pattern as AddLineData, for CircleArcData under kind DATA_ARC_CIRCLE.
    ''' </summary>
    Public Sub AddCircleData(ByRef dataSet As DataSet, ByRef circleArcData As CircleArcData)

        AddDataOrder(dataSet, DATA_ARC_CIRCLE, dataSet.CircleArcData.Length)

        ReDim Preserve dataSet.CircleArcData(dataSet.CircleArcData.Length)
        dataSet.CircleArcData(UBound(dataSet.CircleArcData)) = circleArcData

    End Sub
    ''' <summary>
    ''' Same append pattern, for PointData under kind DATA_POINT.
    ''' </summary>
    Public Sub AddDotData(ByRef dataSet As DataSet, ByRef pointData As PointData)

        AddDataOrder(dataSet, DATA_POINT, dataSet.PointData.Length)

        ReDim Preserve dataSet.PointData(dataSet.PointData.Length)
        dataSet.PointData(UBound(dataSet.PointData)) = pointData

    End Sub

    ''' <summary>
    ''' Same append pattern, for TextData under kind DATA_TEXT.
    ''' </summary>
    Public Sub AddTextData(ByRef dataSet As DataSet, ByRef textData As TextData)

        AddDataOrder(dataSet, DATA_TEXT, dataSet.TextData.Length)

        ReDim Preserve dataSet.TextData(dataSet.TextData.Length)
        dataSet.TextData(UBound(dataSet.TextData)) = textData

    End Sub

    ''' <summary>
    ''' Same append pattern, for SunpouData under kind DATA_SUNPOU.
    ''' </summary>
    Public Sub AddMeasureData(ByRef dataSet As DataSet, ByRef sunpouData As SunpouData)

        AddDataOrder(dataSet, DATA_SUNPOU, dataSet.SunpouData.Length)

        ReDim Preserve dataSet.SunpouData(dataSet.SunpouData.Length)
        dataSet.SunpouData(UBound(dataSet.SunpouData)) = sunpouData

    End Sub

    ''' <summary>
    ''' Same append pattern, for SolidData under kind DATA_SOLID.
    ''' </summary>
    Public Sub AddSolidData(ByRef dataSet As DataSet, ByRef solidData As SolidData)

        AddDataOrder(dataSet, DATA_SOLID, dataSet.SolidData.Length)

        ReDim Preserve dataSet.SolidData(dataSet.SolidData.Length)
        dataSet.SolidData(UBound(dataSet.SolidData)) = solidData

    End Sub


    ''' <summary>
    ''' Same append pattern, for BlockData under kind DATA_BLOCK.
    ''' </summary>
    Public Sub AddBlockData(ByRef dataSet As DataSet, ByRef blockData As BlockData)

        AddDataOrder(dataSet, DATA_BLOCK, dataSet.BlockData.Length)

        ReDim Preserve dataSet.BlockData(dataSet.BlockData.Length)
        dataSet.BlockData(UBound(dataSet.BlockData)) = blockData

    End Sub

    ''' <summary>
    ''' Grows DrawOrder by one and fills the new last slot; on an initialized DataSet the first call
    ''' writes DrawOrder(1), so slot 0 holds no entry, like the element arrays. Callers pass the
    ''' element's future index, so this has to run before the element array grows.
    ''' </summary>
    Public Sub AddDataOrder(ByRef dataSet As DataSet, ByRef dataType As Integer, ByRef dataOrder As Long)

        ReDim Preserve dataSet.DrawOrder(dataSet.DrawOrder.Length)
        dataSet.DrawOrder(UBound(dataSet.DrawOrder)).DataType = dataType
        dataSet.DrawOrder(UBound(dataSet.DrawOrder)).DataTypeOrder = dataOrder

    End Sub

    ''' <summary>
    ''' Builds a set holding dataSet1's elements followed by dataSet2's, with dataSet2's DrawOrder
    ''' appended after dataSet1's and each appended index shifted by dataSet1's count of that kind.
    ''' Both inputs are expected to use the slot-0 layout, and dataSet2's slot 0 is never copied.
    ''' ReDim Preserve gives the result new arrays, so dataSet1's arrays keep their sizes and
    ''' contents.
    ''' </summary>
    Public Shared Function CombineDataSet(ByRef dataSet1 As DataSet, ByRef dataSet2 As DataSet) As DataSet
        Dim i As Integer
        Dim dataSet As DataSet

        dataSet = dataSet1
        ' dataSet1's upper bounds serve both as its element counts and as the offsets added to
        ' dataSet2's indexes.
        Dim lineCount As Integer = UBound(dataSet1.LineData)
        Dim circleArcCount As Integer = UBound(dataSet1.CircleArcData)
        Dim pointCount As Integer = UBound(dataSet1.PointData)
        Dim textCount As Integer = UBound(dataSet1.TextData)
        Dim solidCount As Integer = UBound(dataSet1.SolidData)
        Dim sunpouCount As Integer = UBound(dataSet1.SunpouData)
        Dim blockCount As Integer = UBound(dataSet1.BlockData)
        Dim drawOrderCount As Integer = UBound(dataSet1.DrawOrder)

        ' Each new bound is the plain sum of both bounds, because the two slot 0s collapse into
        ' one: 3 lines plus 2 lines give bound 5, slots 1 to 5.
        ReDim Preserve dataSet.LineData(lineCount + UBound(dataSet2.LineData))
        ReDim Preserve dataSet.CircleArcData(circleArcCount + UBound(dataSet2.CircleArcData))
        ReDim Preserve dataSet.PointData(pointCount + UBound(dataSet2.PointData))
        ReDim Preserve dataSet.TextData(textCount + UBound(dataSet2.TextData))
        ReDim Preserve dataSet.SolidData(solidCount + UBound(dataSet2.SolidData))
        ReDim Preserve dataSet.SunpouData(sunpouCount + UBound(dataSet2.SunpouData))
        ReDim Preserve dataSet.BlockData(blockCount + UBound(dataSet2.BlockData))
        ReDim Preserve dataSet.DrawOrder(drawOrderCount + UBound(dataSet2.DrawOrder))

        ' Walks dataSet2's entries 1 to n and writes them to the positions after dataSet1's last
        ' entry. Elements are copied only through DrawOrder, so a dataSet2 element that no entry
        ' points at leaves its target slot zeroed.
        For i = drawOrderCount + 1 To drawOrderCount + UBound(dataSet2.DrawOrder)
            dataSet.DrawOrder(i) = dataSet2.DrawOrder(i - drawOrderCount)
            ' An entry whose DataType is none of the seven codes is copied unchanged and copies no
            ' element.
            Select Case dataSet2.DrawOrder(i - drawOrderCount).DataType
                Case DATA_LINE
                    ' Example: with 3 lines in dataSet1, dataSet2's entry (DATA_LINE, 2) becomes
                    ' (DATA_LINE, 5) and dataSet2.LineData(2) is copied into LineData(5); the
                    ' source index is read from dataSet2's unshifted entry.
                    dataSet.DrawOrder(i).DataTypeOrder = dataSet.DrawOrder(i).DataTypeOrder + lineCount
                    dataSet.LineData(CInt(dataSet.DrawOrder(i).DataTypeOrder)) = dataSet2.LineData(CInt(dataSet2.DrawOrder(i - drawOrderCount).DataTypeOrder))
                Case DATA_ARC_CIRCLE
                    dataSet.DrawOrder(i).DataTypeOrder = dataSet.DrawOrder(i).DataTypeOrder + circleArcCount
                    dataSet.CircleArcData(CInt(dataSet.DrawOrder(i).DataTypeOrder)) = dataSet2.CircleArcData(CInt(dataSet2.DrawOrder(i - drawOrderCount).DataTypeOrder))
                Case DATA_POINT
                    dataSet.DrawOrder(i).DataTypeOrder = dataSet.DrawOrder(i).DataTypeOrder + pointCount
                    dataSet.PointData(CInt(dataSet.DrawOrder(i).DataTypeOrder)) = dataSet2.PointData(CInt(dataSet2.DrawOrder(i - drawOrderCount).DataTypeOrder))
                Case DATA_TEXT
                    dataSet.DrawOrder(i).DataTypeOrder = dataSet.DrawOrder(i).DataTypeOrder + textCount
                    dataSet.TextData(CInt(dataSet.DrawOrder(i).DataTypeOrder)) = dataSet2.TextData(CInt(dataSet2.DrawOrder(i - drawOrderCount).DataTypeOrder))
                Case DATA_SUNPOU
                    dataSet.DrawOrder(i).DataTypeOrder = dataSet.DrawOrder(i).DataTypeOrder + sunpouCount
                    dataSet.SunpouData(CInt(dataSet.DrawOrder(i).DataTypeOrder)) = dataSet2.SunpouData(CInt(dataSet2.DrawOrder(i - drawOrderCount).DataTypeOrder))
                Case DATA_SOLID
                    dataSet.DrawOrder(i).DataTypeOrder = dataSet.DrawOrder(i).DataTypeOrder + solidCount
                    dataSet.SolidData(CInt(dataSet.DrawOrder(i).DataTypeOrder)) = dataSet2.SolidData(CInt(dataSet2.DrawOrder(i - drawOrderCount).DataTypeOrder))
                Case DATA_BLOCK
                    dataSet.DrawOrder(i).DataTypeOrder = dataSet.DrawOrder(i).DataTypeOrder + blockCount
                    dataSet.BlockData(CInt(dataSet.DrawOrder(i).DataTypeOrder)) = dataSet2.BlockData(CInt(dataSet2.DrawOrder(i - drawOrderCount).DataTypeOrder))
            End Select
        Next i

        Return dataSet
    End Function
    ''' <summary>
    ''' Returns a copy whose eight arrays are new arrays of the same upper bounds. The plain
    ''' assignment alone would share the arrays, so the ReDims replace them before CopyTo fills
    ''' them; because the element structures hold no arrays, writing an element of the result leaves
    ''' the source unchanged.
    ''' </summary>
    Public Shared Function CopyToDataSet(ByRef dataSet As DataSet) As DataSet

        Dim newDataSet As DataSet = dataSet

        ReDim newDataSet.LineData(UBound(dataSet.LineData))
        ReDim newDataSet.CircleArcData(UBound(dataSet.CircleArcData))
        ReDim newDataSet.PointData(UBound(dataSet.PointData))
        ReDim newDataSet.TextData(UBound(dataSet.TextData))
        ReDim newDataSet.SunpouData(UBound(dataSet.SunpouData))
        ReDim newDataSet.SolidData(UBound(dataSet.SolidData))
        ReDim newDataSet.BlockData(UBound(dataSet.BlockData))
        ReDim newDataSet.DrawOrder(UBound(dataSet.DrawOrder))

        ' CopyTo needs each destination to be at least as long as its source, which the matching
        ' upper bounds give; slot 0 is copied too.
        dataSet.LineData.CopyTo(newDataSet.LineData, 0)
        dataSet.CircleArcData.CopyTo(newDataSet.CircleArcData, 0)
        dataSet.PointData.CopyTo(newDataSet.PointData, 0)
        dataSet.TextData.CopyTo(newDataSet.TextData, 0)
        dataSet.SunpouData.CopyTo(newDataSet.SunpouData, 0)
        dataSet.SolidData.CopyTo(newDataSet.SolidData, 0)
        dataSet.BlockData.CopyTo(newDataSet.BlockData, 0)
        dataSet.DrawOrder.CopyTo(newDataSet.DrawOrder, 0)

        Return newDataSet
    End Function
    ''' <summary>
    ''' Returns a copy with every element of one kind removed. That kind's array is cut back to slot
    ''' 0 and its old count kept in typeCount; the other DrawOrder entries move down from index 1 in
    ''' their original order, and DrawOrder is shortened by typeCount. Entries of other kinds keep
    ''' their indexes because their arrays are untouched, and the input set is not changed.
    ''' </summary>
    Public Shared Function ClearTypeData(ByRef dataSet As DataSet, ByRef dataType As Integer) As DataSet
        Dim newDataSet As DataSet = CopyToDataSet(dataSet)
        Dim typeCount As Integer = 0
        Select Case dataType
            Case DATA_LINE
                typeCount = UBound(newDataSet.LineData)
                ReDim newDataSet.LineData(0)
            Case DATA_ARC_CIRCLE
                typeCount = UBound(newDataSet.CircleArcData)
                ReDim newDataSet.CircleArcData(0)
            Case DATA_POINT
                typeCount = UBound(newDataSet.PointData)
                ReDim newDataSet.PointData(0)
            Case DATA_TEXT
                typeCount = UBound(newDataSet.TextData)
                ReDim newDataSet.TextData(0)
            Case DATA_SOLID
                typeCount = UBound(newDataSet.SolidData)
                ReDim newDataSet.SolidData(0)
            Case DATA_SUNPOU
                typeCount = UBound(newDataSet.SunpouData)
                ReDim newDataSet.SunpouData(0)
            Case DATA_BLOCK
                typeCount = UBound(newDataSet.BlockData)
                ReDim newDataSet.BlockData(0)
        End Select

        ' Example: entries (L,1),(C,1),(L,2),(T,1),(L,3) with DATA_LINE give typeCount 3; (C,1)
        ' and (T,1) move to 1 and 2, and DrawOrder is cut to bound 5 - 3 = 2. The length comes out
        ' right when DrawOrder holds exactly typeCount entries of that kind, as the Add methods
        ' keep it.
        Dim drawCount As Integer = 1

        ' Reads from the source set, whose DrawOrder is a separate array from the copy's, and
        ' packs the kept entries from index 1.
        For i As Integer = 1 To UBound(dataSet.DrawOrder)
            If dataSet.DrawOrder(i).DataType <> dataType Then
                newDataSet.DrawOrder(drawCount) = dataSet.DrawOrder(i)
                drawCount += 1
            End If
        Next i

        ' A dataType matching no Case leaves typeCount at 0, so no array is reset and DrawOrder
        ' keeps its length.
        ReDim Preserve newDataSet.DrawOrder(UBound(dataSet.DrawOrder) - typeCount)

        Return newDataSet
    End Function

    ''' <summary>
    ''' A list entry: the shared pen and layer fields plus its own DataSet in DataSetList, which
    ''' ChangeJwwDataStandardColor recolors apart from the main set.
    ''' </summary>
    Public Structure ListData
        Public GroupNo As Integer
        Public PenStyle As Byte
        Public PenColor As Short
        Public PenWidth As Short
        Public Layer As Short
        Public GLayer As Short
        Public Flg As Short
        Public Number As Integer
        Public Reffered As Integer
        Public Time As Integer
        Public Name As String
        Public DataSetList As DataSet
    End Structure
    ''' <summary>
    ''' The element structures all open with the same seven fields from GroupNo to Flg; the
    ''' standard-color functions rewrite only PenColor among them.
    ''' </summary>
    Public Structure LineData
        Public GroupNo As Integer
        Public PenStyle As Byte
        Public PenColor As Short
        Public PenWidth As Short
        Public Layer As Short
        Public GLayer As Short
        Public Flg As Short
        Public StartX As Double
        Public StartY As Double
        Public EndX As Double
        Public EndY As Double
    End Structure
    Public Structure CircleArcData
        Public GroupNo As Integer
        Public PenStyle As Byte
        Public PenColor As Short
        Public PenWidth As Short
        Public Layer As Short
        Public GLayer As Short
        Public Flg As Short
        Public StartX As Double
        Public StartY As Double
        Public Hankei As Double
        Public KaishiKaku As Double
        Public EnkoKaku As Double
        Public KatamukiKaku As Double
        Public Henpeiritsu As Double
        Public ZenEnFlg As Integer
    End Structure
    Public Structure PointData
        Public GroupNo As Integer
        Public PenStyle As Byte
        Public PenColor As Short
        Public PenWidth As Short
        Public Layer As Short
        Public GLayer As Short
        Public Flg As Short
        Public StartX As Double
        Public StartY As Double
        Public Kariten As Integer
        Public Code As Integer
        Public KaitenKaku As Double
        Public Bairitsu As Double
    End Structure
    Public Structure TextData
        Public GroupNo As Integer
        Public PenStyle As Byte
        Public PenColor As Short
        Public PenWidth As Short
        Public Layer As Short
        Public GLayer As Short
        Public Flg As Short
        Public StartX As Double
        Public StartY As Double
        Public EndX As Double
        Public EndY As Double
        Public MojiShu As Integer
        Public SizeX As Double
        Public SizeY As Double
        Public Kankaku As Double
        Public Kakudo As Double
        Public FontName As String
        Public Text As String
    End Structure
    ''' <summary>
    ''' A Sunpou element embeds full line, text and point records; ChangeDataSetStandardColor
    ''' recolors its own PenColor and each of the seven embedded records.
    ''' </summary>
    Public Structure SunpouData
        Public GroupNo As Integer
        Public PenStyle As Byte
        Public PenColor As Short
        Public PenWidth As Short
        Public Layer As Short
        Public GLayer As Short
        Public Flg As Short
        Public LineMember As LineData
        Public TextMember As TextData
        Public SxfMode As Short
        Public SenHo1 As LineData
        Public SenHo2 As LineData
        Public Ten1 As PointData
        Public Ten2 As PointData
        Public TenHo1 As PointData
        Public TenHo2 As PointData
    End Structure
    Public Structure SolidData
        Public GroupNo As Integer
        Public PenStyle As Byte
        Public PenColor As Short
        Public PenWidth As Short
        Public Layer As Short
        Public GLayer As Short
        Public Flg As Short
        Public StartX As Double
        Public StartY As Double
        Public EndX As Double
        Public EndY As Double
        Public X2 As Double
        Public Y2 As Double
        Public X3 As Double
        Public Y3 As Double
        Public PaintColor As Integer
    End Structure
    Public Structure BlockData
        Public GroupNo As Integer
        Public PenStyle As Byte
        Public PenColor As Short
        Public PenWidth As Short
        Public Layer As Short
        Public GLayer As Short
        Public Flg As Short
        Public BaseX As Double
        Public BaseY As Double
        Public ScaleX As Double
        Public ScaleY As Double
        Public Rotation As Double
        Public DataListNumber As Integer
    End Structure

    ''' <summary>
    ''' Removes the block at index dataNumber and its DrawOrder entry. Returns Nothing when
    ''' dataNumber is 0 or above the block count, leaving the set as it was, and True otherwise.
    ''' </summary>
    Public Shared Function DeleteBlockData(ByRef dataSet As DataSet, ByRef dataNumber As Integer) As Object

        Dim result As Object = True

        Dim count As Integer = dataSet.BlockDataCount
        If (dataNumber = 0) OrElse (count < dataNumber) Then
            Return Nothing
        End If

        ' Shifts later blocks down one slot: with 4 blocks and dataNumber 2, slot 2 takes block 3
        ' and slot 3 takes block 4, then the ReDim drops slot 4.
        For i As Integer = dataNumber To count - 1
            dataSet.BlockData(i) = dataSet.BlockData(i + 1)
        Next i

        ReDim Preserve dataSet.BlockData(count - 1)
        ' Runs after the array shrinks; DeleteDrawOrder removes the (DATA_BLOCK, dataNumber) entry
        ' and lowers the indexes of later block entries so they follow the shift above.
        DeleteDrawOrder(dataSet, DATA_BLOCK, dataNumber)
        Return result
    End Function
    ''' <summary>
    ''' Removes the first DrawOrder entry matching dataType and dataNumber, then lowers by one the
    ''' index of every later entry of the same kind. Returns False, changing nothing, when no entry
    ''' matches.
    ''' </summary>
    Public Shared Function DeleteDrawOrder(ByRef dataSet As DataSet, ByRef dataType As Integer, ByRef dataNumber As Integer) As Boolean
        Dim number As Boolean = True
        Dim i As Integer = 0

        ' The search starts at position dataNumber: an element with index k has k - 1 elements of
        ' its kind added before it, so in the sequence the Add methods build its entry sits no
        ' earlier than position k.
        For i = dataNumber To UBound(dataSet.DrawOrder)
            If dataNumber = dataSet.DrawOrder(i).DataTypeOrder Then
                If dataSet.DrawOrder(i).DataType = dataType Then
                    Exit For
                End If
            End If
        Next i

        ' A For loop that ends without Exit For leaves i one past its end value, so i above UBound
        ' means no match; this also covers a dataNumber beyond the last position, where the loop
        ' never runs.
        If UBound(dataSet.DrawOrder) < i Then
            number = False
            Return number
        End If

        ' Shifts the tail down over the removed entry. Example: (B,1),(L,1),(B,2),(B,3) with block
        ' 2 removed: the match is at 3, (B,3) moves to 3 and becomes (B,2), and the ReDim drops
        ' position 4. If the match is the last entry, the loop runs zero times and only the ReDim
        ' removes it.
        For i = i To UBound(dataSet.DrawOrder) - 1
            dataSet.DrawOrder(i) = dataSet.DrawOrder(i + 1)
            ' Only entries after the removed one are lowered, which keeps them in step with the
            ' element array when those entries hold the higher indexes.
            If dataSet.DrawOrder(i).DataType = dataType Then
                dataSet.DrawOrder(i).DataTypeOrder = dataSet.DrawOrder(i).DataTypeOrder - 1
            End If
        Next i
        ReDim Preserve dataSet.DrawOrder(UBound(dataSet.DrawOrder) - 1)
        Return number

    End Function
    ''' <summary>
    ''' Returns the counter's next value; the argument is passed ByVal and a changed copy comes
    ''' back. From -32768 up to -3, DataSht rises by one and DataInt is kept, so -3 becomes -2. At
    ''' -2 or 32767, DataSht is set to 32767 and DataInt rises by one, so every later call keeps
    ''' DataSht at 32767 and steps only DataInt. A DataSht from -1 to 32766 matches no Case and
    ''' comes back unchanged.
    ''' </summary>
    Public Shared Function CountSerialNumber(ByVal serialValueData As SerialValueData) As SerialValueData
        Dim serialData As SerialValueData
        serialData = serialValueData

        Select Case serialValueData.DataSht
            ' Both bounds of the range are inclusive; CShort is needed because adding 1 widens the
            ' sum to Integer under Option Strict, and the result is at most -2, so it fits.
            Case &H8000S To -3S
                serialData.DataSht = CShort(serialValueData.DataSht + 1)
                serialData.DataInt = serialValueData.DataInt
            Case -2S, &H7FFFS
                serialData.DataSht = &H7FFFS
                serialData.DataInt = serialValueData.DataInt + 1
        End Select

        Return serialData

    End Function

    ''' <summary>
    ''' Returns a fresh header with default settings in which only the layer state of header is
    ''' copied: WriteGLay plus every name, status, write index, scale and protect value across the
    ''' 16 by 16 tables. Initialize allocates new arrays first, so the result shares no array with
    ''' header; header itself must already be initialized, since its arrays are read by index.
    ''' </summary>
    Public Shared Function CopyLayer(ByVal header As DirectJWWHeader) As DirectJWWHeader
        ' New on a structure only zero-fills it; Initialize is what allocates the arrays the loop
        ' writes into.
        Dim layer As New DirectJWWHeader
        layer.Initialize()

        layer.WriteGLay = header.WriteGLay
        For i As Integer = 0 To 15
            layer.StrGLayName(i) = header.StrGLayName(i)
            layer.Glay(i) = header.Glay(i)
            layer.WriteLay(i) = header.WriteLay(i)
            layer.Scale(i) = header.Scale(i)
            layer.GlayProtect(i) = header.GlayProtect(i)
            For j As Integer = 0 To 15
                layer.StrLayName(i, j) = header.StrLayName(i, j)
                layer.Lay(i, j) = header.Lay(i, j)
                layer.LayProtect(i, j) = header.LayProtect(i, j)
            Next j
        Next i
        Return layer
    End Function
    ''' <summary>
    ''' Maps a pen color index to the nearest standard index. Without jwc, any index up to 9,
    ''' negatives included, is returned unchanged. Otherwise the color at header.PenColor(penColor)
    ''' is compared with entries 1 to 8, or 1 to 6 when jwc is True, and the index at the smallest
    ''' distance wins. penColor must lie within 0 to 356 when this lookup runs, or the array access
    ''' throws.
    ''' </summary>
    Public Shared Function GetStandardPenColor(ByRef header As DirectJWWHeader, ByRef penColor As Short, ByRef jwc As Boolean) As Short
        Dim stdPenColor As Short = 0

        If (penColor <= 9 AndAlso jwc = False) Then
            stdPenColor = penColor
        Else
            Dim endIndex As Short
            ' jwc narrows the search to entries 1 to 6 and turns off both the pass-through for
            ' small indexes and the complement step below.
            If jwc Then
                endIndex = 6
            Else
                endIndex = 8
            End If
            Dim color As Integer = header.PenColor(penColor)
            ' Without jwc, a color equal to entry 0's is replaced by its complement against
            ' &HFFFFFF before matching, so a pen sharing entry 0's color is matched by the
            ' opposite color.
            If (color = header.PenColor(0) AndAlso jwc = False) Then
                color = &HFFFFFF - color
            End If
            ' Sized for the larger search range; slot 0 is never filled.
            Dim penStd(8) As Integer
            For i As Short = 1 To endIndex
                ' The distance adds the absolute differences of the three low bytes: each byte is
                ' masked in place, and the middle and high differences are divided by 256 and
                ' 65536 to bring them to the 0 to 255 scale. Example: &H000010 against &H000030
                ' scores 32, and against &H010010 scores 1.
                penStd(i) = Math.Abs((255 And header.PenColor(i)) - (255 And color)) + Math.Abs((65280 And header.PenColor(i)) - (65280 And color)) \ 256 + Math.Abs((16711680 And header.PenColor(i)) - (16711680 And color)) \ 65536
            Next i

            ' Starts from entry 1 and replaces it only on a strictly smaller distance, so among
            ' equal distances the lowest index is kept.
            Dim minValue As Integer = penStd(1)
            stdPenColor = 1

            For i As Short = 2 To endIndex
                If penStd(i) < minValue Then
                    minValue = penStd(i)
                    stdPenColor = i
                End If
            Next i
        End If
        Return stdPenColor
    End Function
    ''' <summary>
    ''' Runs GetStandardPenColor over the pen color of each element from index 1 in the line, arc,
    ''' point, text, Sunpou and block arrays. tempDataSet is a plain structure copy, so its arrays
    ''' are the caller's own arrays: the colors change in dataSet as well, and the returned set
    ''' shares those arrays.
    ''' </summary>
    Public Shared Function ChangeDataSetStandardColor(ByRef header As DirectJWWHeader, ByRef dataSet As DataSet, ByRef jwc As Boolean) As DataSet

        Dim tempDataSet As DataSet = dataSet

        For i As Integer = 1 To UBound(dataSet.LineData)
            tempDataSet.LineData(i).PenColor = GetStandardPenColor(header, dataSet.LineData(i).PenColor, jwc)
        Next i

        For i As Integer = 1 To UBound(dataSet.CircleArcData)
            tempDataSet.CircleArcData(i).PenColor = GetStandardPenColor(header, dataSet.CircleArcData(i).PenColor, jwc)
        Next i

        For i As Integer = 1 To UBound(dataSet.PointData)
            tempDataSet.PointData(i).PenColor = GetStandardPenColor(header, dataSet.PointData(i).PenColor, jwc)
        Next i

        For i As Integer = 1 To UBound(dataSet.TextData)
            tempDataSet.TextData(i).PenColor = GetStandardPenColor(header, dataSet.TextData(i).PenColor, jwc)
        Next i

        ' For Sunpou elements the outer color and each of the seven embedded records are converted
        ' independently.
        For i As Integer = 1 To UBound(dataSet.SunpouData)
            tempDataSet.SunpouData(i).PenColor = GetStandardPenColor(header, dataSet.SunpouData(i).PenColor, jwc)
            tempDataSet.SunpouData(i).LineMember.PenColor = GetStandardPenColor(header, dataSet.SunpouData(i).LineMember.PenColor, jwc)
            tempDataSet.SunpouData(i).TextMember.PenColor = GetStandardPenColor(header, dataSet.SunpouData(i).TextMember.PenColor, jwc)
            tempDataSet.SunpouData(i).SenHo1.PenColor = GetStandardPenColor(header, dataSet.SunpouData(i).SenHo1.PenColor, jwc)
            tempDataSet.SunpouData(i).SenHo2.PenColor = GetStandardPenColor(header, dataSet.SunpouData(i).SenHo2.PenColor, jwc)
            tempDataSet.SunpouData(i).Ten1.PenColor = GetStandardPenColor(header, dataSet.SunpouData(i).Ten1.PenColor, jwc)
            tempDataSet.SunpouData(i).Ten2.PenColor = GetStandardPenColor(header, dataSet.SunpouData(i).Ten2.PenColor, jwc)
            tempDataSet.SunpouData(i).TenHo1.PenColor = GetStandardPenColor(header, dataSet.SunpouData(i).TenHo1.PenColor, jwc)
            tempDataSet.SunpouData(i).TenHo2.PenColor = GetStandardPenColor(header, dataSet.SunpouData(i).TenHo2.PenColor, jwc)
        Next i

        For i As Integer = 1 To UBound(dataSet.BlockData)
            tempDataSet.BlockData(i).PenColor = GetStandardPenColor(header, dataSet.BlockData(i).PenColor, jwc)
        Next i

        Return tempDataSet
    End Function

    ''' <summary>
    ''' Applies the standard-color mapping to the main data set and to every list entry from index
    ''' 1, both the entry's own PenColor and its DataSetList, always using jwwData.Header's pen
    ''' table. As in ChangeDataSetStandardColor, the structure copy shares arrays, so jwwData's
    ''' element and ListData arrays are changed as well as returned.
    ''' </summary>
    Public Shared Function ChangeJwwDataStandardColor(ByRef jwwData As JwwDataFile, Optional ByRef jwc As Boolean = False) As JwwDataFile

        Dim tempJwwData As JwwDataFile = jwwData

        ' The main set is converted before the loop; ListData(0) is skipped, like slot 0
        ' elsewhere.
        tempJwwData.DrawData.DataSet = ChangeDataSetStandardColor(jwwData.Header, jwwData.DrawData.DataSet, jwc)

        For i As Integer = 1 To UBound(jwwData.DrawData.ListData)
            tempJwwData.DrawData.ListData(i).PenColor = GetStandardPenColor(jwwData.Header, jwwData.DrawData.ListData(i).PenColor, jwc)
            tempJwwData.DrawData.ListData(i).DataSetList = ChangeDataSetStandardColor(jwwData.Header, jwwData.DrawData.ListData(i).DataSetList, jwc)
        Next i

        Return tempJwwData
    End Function

End Class
