' Holds the serializable settings records for estimate drawings: tag presets chosen by kind
' number, drawing-insert presets chosen by base-kind number, and a drawing property record that
' owns a FuseJikuPropDrawDataxStructure of lines, circles, texts, dimensions and tag blocks. Each
' preset constructor dispatches through Select Case to a public method that assigns a fixed set of
' fields, so a number with no matching case leaves the fields at their type defaults. Every Clone
' here copies by a BinaryFormatter round trip through a MemoryStream, so the copy shares no nested
' lists, arrays or objects with its source. FuseJikuPropertyxStructure.New creates a fresh
' DrawData, so a new property record starts with five empty item lists.
Option Strict Off

Imports System.IO

Namespace GarroLor
Partial Public Class FileFormat

#Region "●■改変してはいけないもの ***********************************************************"

#Region "積算タグ拡張その２"

    Partial Public Class EstSekoTagCtrlxStructure
        ''' <summary>
        ''' Copies the whole object graph by serializing Me with BinaryFormatter and reading it
        ''' back. This needs this class, and every object it references, to be marked Serializable
        ''' in its declaration; otherwise Serialize throws a SerializationException.
        ''' </summary>
        Public Function Clone() As EstSekoTagCtrlxStructure
            Using st As New MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(st, Me)
                ' Rewinds to the first byte so Deserialize reads what was just written; left at
                ' the end, the stream has nothing to read and deserialization throws.
                st.Position = 0
                ' Assigning to the function name sets the return value; the cast holds because the
                ' stream contains only the graph serialized from Me.
                Clone = CType(bf.Deserialize(st), EstSekoTagCtrlxStructure)
            End Using
        End Function
    End Class
    ''' <summary>
    ''' Serializable lets the Clone below, and the Clone of any container holding an instance, run
    ''' the BinaryFormatter round trip.
    ''' </summary>
    <Serializable()>
    Public Class EstSekoTagxStructure
        ''' <summary>
        ''' Every NewTag method stores the No it is given here, so an instance built through New
        ''' holds 1 to 6, and any other number given to New leaves it 0.
        ''' </summary>
        Public Kind As Integer
        ''' <summary>
        ''' All six presets set the three MojiSize fields to 2.0.
        ''' </summary>
        Public MojiSizeB As Double
        Public MojiSizeS As Double
        Public MojiSizeN As Double
        ''' <summary>
        ''' Presets use 1 for kinds 1 to 3, 2 for kinds 4 and 5, and 0 for kind 6.
        ''' </summary>
        Public TagStyle As Integer
        ''' <summary>
        ''' Only the kind 1 preset sets a nonzero value, 0.3.
        ''' </summary>
        Public TagStyleSunpo As Double
        ''' <summary>
        ''' Only the kind 2 preset sets 1; every other preset sets 0.
        ''' </summary>
        Public ItemType As Integer
        ''' <summary>
        ''' Every preset sets 0.
        ''' </summary>
        Public ItemOnOff1 As Integer
        ''' <summary>
        ''' T1 and T2 come in two pairs: 5 and 8 for kinds 1, 2, 4 and 5, and 13 and 0 for kinds 3
        ''' and 6.
        ''' </summary>
        Public T1 As Integer
        Public T2 As Integer
        ''' <summary>
        ''' The presets fill H1 to H4 with 3.25 from the front: four values for kind 2, three for
        ''' kind 3, two for kinds 1, 4 and 5, and none for kind 6, leaving the rest 0.
        ''' </summary>
        Public H1 As Double
        Public H2 As Double
        Public H3 As Double
        Public H4 As Double
        ''' <summary>
        ''' I1 is 1.0 for kinds 1, 2, 3 and 6 and 0 for kinds 4 and 5; I2 is 5.0 only for kind 1.
        ''' </summary>
        Public I1 As Double
        Public I2 As Double

        ''' <summary>
        ''' As the only constructor, it routes every New through this dispatch. For a No outside 1
        ''' to 6 no case runs, so all sixteen fields, Kind included, stay 0.
        ''' </summary>
        Public Sub New(No As Integer)
            Select Case No
                Case 1
                    ' No is passed through so that Kind records the case that was taken.
                    NewTagKiso(No)
                Case 2
                    NewTagRCHari(No)
                Case 3
                    NewTagSHari(No)
                Case 4
                    NewTagSlab(No)
                Case 5
                    NewTagTeiban(No)
                Case 6
                    NewTagKaiko(No)
            End Select
        End Sub
        ''' <summary>
        ''' Public, so it can also be called on an existing instance; it overwrites all sixteen
        ''' fields and sets Kind to the argument, even when that argument is not 1.
        ''' </summary>
        Public Sub NewTagKiso(No As Integer)
            Kind = No
            MojiSizeB = 2.0#
            MojiSizeS = 2.0#
            MojiSizeN = 2.0#
            TagStyle = 1
            ' The only preset with a nonzero TagStyleSunpo.
            TagStyleSunpo = 0.3
            ItemType = 0
            ItemOnOff1 = 0
            T1 = 5
            T2 = 8
            H1 = 3.25#
            H2 = 3.25#
            H3 = 0.0#
            H4 = 0.0#
            I1 = 1.0#
            ' The only preset with a nonzero I2.
            I2 = 5.0#
        End Sub
        ''' <summary>
        ''' Differs from the kind 1 preset only in TagStyleSunpo 0, ItemType 1, H3 and H4 at 3.25,
        ''' and I2 0.
        ''' </summary>
        Public Sub NewTagRCHari(No As Integer)
            Kind = No
            MojiSizeB = 2.0#
            MojiSizeS = 2.0#
            MojiSizeN = 2.0#
            TagStyle = 1
            TagStyleSunpo = 0.0#
            ItemType = 1
            ItemOnOff1 = 0
            T1 = 5
            T2 = 8
            H1 = 3.25#
            H2 = 3.25#
            H3 = 3.25#
            H4 = 3.25#
            I1 = 1.0#
            I2 = 0.0#
        End Sub
        ''' <summary>
        ''' Differs from the kind 2 preset in ItemType 0, T1 13 with T2 0, and H4 0.
        ''' </summary>
        Public Sub NewTagSHari(No As Integer)
            Kind = No
            MojiSizeB = 2.0#
            MojiSizeS = 2.0#
            MojiSizeN = 2.0#
            TagStyle = 1
            TagStyleSunpo = 0.0#
            ItemType = 0
            ItemOnOff1 = 0
            T1 = 13
            T2 = 0
            H1 = 3.25#
            H2 = 3.25#
            H3 = 3.25#
            H4 = 0.0#
            I1 = 1.0#
            I2 = 0.0#
        End Sub
        ''' <summary>
        ''' Same as the kind 1 preset except TagStyle 2, TagStyleSunpo 0, and I1 and I2 at 0.
        ''' </summary>
        Public Sub NewTagSlab(No As Integer)
            Kind = No
            MojiSizeB = 2.0#
            MojiSizeS = 2.0#
            MojiSizeN = 2.0#
            TagStyle = 2
            TagStyleSunpo = 0.0#
            ItemType = 0
            ItemOnOff1 = 0
            T1 = 5
            T2 = 8
            H1 = 3.25#
            H2 = 3.25#
            H3 = 0.0#
            H4 = 0.0#
            I1 = 0.0#
            I2 = 0.0#
        End Sub
        ''' <summary>
        ''' Assigns the same values as NewTagSlab, so kinds 4 and 5 differ only in Kind.
        ''' </summary>
        Public Sub NewTagTeiban(No As Integer)
            Kind = No
            MojiSizeB = 2.0#
            MojiSizeS = 2.0#
            MojiSizeN = 2.0#
            TagStyle = 2
            TagStyleSunpo = 0.0#
            ItemType = 0
            ItemOnOff1 = 0
            T1 = 5
            T2 = 8
            H1 = 3.25#
            H2 = 3.25#
            H3 = 0.0#
            H4 = 0.0#
            I1 = 0.0#
            I2 = 0.0#
        End Sub
        ''' <summary>
        ''' The only preset with TagStyle 0 and all four H values at 0; it keeps I1 at 1.0.
        ''' </summary>
        Public Sub NewTagKaiko(No As Integer)
            Kind = No
            MojiSizeB = 2.0#
            MojiSizeS = 2.0#
            MojiSizeN = 2.0#
            TagStyle = 0
            TagStyleSunpo = 0.0#
            ItemType = 0
            ItemOnOff1 = 0
            T1 = 13
            T2 = 0
            H1 = 0.0#
            H2 = 0.0#
            H3 = 0.0#
            H4 = 0.0#
            I1 = 1.0#
            I2 = 0.0#
        End Sub

        ''' <summary>
        ''' The class holds only value fields, so this round trip gives the same result as a
        ''' field-by-field copy.
        ''' </summary>
        Public Function Clone() As EstSekoTagxStructure
            Using st As New MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Clone = CType(bf.Deserialize(st), EstSekoTagxStructure)
            End Using
        End Function
    End Class
#End Region

#Region "積算図面*********************************************************************************"
    ''' <summary>
    ''' Base kind numbers select a preset of drawing settings; Clone below depends on the
    ''' Serializable attribute.
    ''' </summary>
    <Serializable()>
    Public Class EstDrawInsertFuseJikuxStructure
        '図面新規作成・・・図面基本タイプ毎に各設定値をセット、他図面が比較的近い条件でセットする。
        Public TableVersion As Integer
        Public ID As Integer
        ''' <summary>
        ''' Each preset method writes its own number here. Inside New(ZumenBaseKind), the parameter
        ''' of the same name hides this field, so the Select there tests the argument, and this
        ''' field stays 0 when the argument is 3, 4 or unmatched.
        ''' </summary>
        Public ZumenBaseKind As Integer 'ZumenBaseKind
        ''' <summary>
        ''' Presets set 2 for kinds 1 and 5 and 1 for every other kind; New() sets 0.
        ''' </summary>
        Public Ipos As Integer 'I_POS
        ''' <summary>
        ''' Presets and New() set the three titles to "", but the early exit for kinds 3 and 4
        ''' leaves them Nothing.
        ''' </summary>
        Public Title1 As String
        Public Title2 As String
        Public Title3 As String
        ''' <summary>
        ''' Every preset sets all of Xs through Ze to 1; New() sets them to 0.
        ''' </summary>
        Public Xs As Integer '通り芯選択2  軸間
        Public Xe As Integer
        Public Ys As Integer
        Public Ye As Integer
        Public XXs As Integer '通り芯選択3  交点数
        Public XXe As Integer
        Public XYs As Integer
        Public XYe As Integer
        Public YXs As Integer
        Public YXe As Integer
        Public YYs As Integer
        Public YYe As Integer
        Public Zs As Integer
        Public Ze As Integer
        ''' <summary>
        ''' Set to 1 only by the kind 5 preset.
        ''' </summary>
        Public ViewRCZ As Integer
        Public ViewSZ As Integer
        ''' <summary>
        ''' Presets set 100 for kind 1, 1.0 for kind 5 and 1000 for every other kind.
        ''' </summary>
        Public Idst As Double 'I_DST
        Public Ikyori As Double ' I_KYORI
        ''' <summary>
        ''' Scale1 is 0 in every preset; Scale2 is 30 only for kind 5.
        ''' </summary>
        Public Scale1 As Double ' S_1,
        Public Scale2 As Double ' S_2,
        ''' <summary>
        ''' Presets set ZumenOnOff1 and ZumenOnOff2 to 1, except kinds 2, 801 and 804, which set 0.
        ''' </summary>
        Public ZumenOnOff1 As Integer
        Public ZumenOnOff2 As Integer
        ''' <summary>
        ''' Set to 1 only by the kind 5 preset.
        ''' </summary>
        Public ZumenOnOff3 As Integer
        ''' <summary>
        ''' All four side switches are 0 in New() and in every preset.
        ''' </summary>
        Public SpaceOnOffL As Integer
        Public SpaceOnOffD As Integer
        Public SpaceOnOffR As Integer
        Public SpaceOnOffU As Integer
        ''' <summary>
        ''' New() sets all six switches to 1. New(ZumenBaseKind) does not run New(), so they are 1
        ''' only for kind 2 and 0 for every other kind.
        ''' </summary>
        Public LevelOnOffFGG As Integer
        Public LevelOnOffFBB As Integer
        Public LevelOnOffGGG As Integer
        Public LevelOnOffBBB As Integer
        Public LevelOnOffFSS As Integer
        Public LevelOnOffSSS As Integer
        ''' <summary>
        ''' No preset assigns the level values, so they are 0 whichever constructor runs.
        ''' </summary>
        Public LevelFGG As Double ' TXT_FGG_N,
        Public LevelFBB As Double ' TXT_FBB_N,
        Public LevelGGG As Double ' TXT_GGG_N,
        Public LevelBBB As Double ' TXT_BBB_N,
        Public LevelFSS As Double ' TXT_FSS_N,
        Public LevelSSS As Double ' TXT_SSS_N,
        ''' <summary>
        ''' Set to 1 only by the kind 2 and 801 presets; 0 otherwise.
        ''' </summary>
        Public BoxROnOff As Integer
        ''' <summary>
        ''' Set to 1 by New() and by every preset, but stays 0 when New(ZumenBaseKind) exits early
        ''' or matches no case.
        ''' </summary>
        Public NotDrawHidden As Integer

        '新規作成、セット
        Public Sub New()
            ' The only place TableVersion is assigned in this class; through the other constructor
            ' it keeps its type default, also 0.
            TableVersion = 0
            ID = 0
            ZumenBaseKind = 0 'ZumenBaseKind
            Ipos = 0 'I_POS
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Xs = 0 '通り芯選択2  軸間
            Xe = 0
            Ys = 0
            Ye = 0
            XXs = 0 '通り芯選択3  交点数
            XXe = 0
            XYs = 0
            XYe = 0
            YXs = 0
            YXe = 0
            YYs = 0
            YYe = 0
            Zs = 0
            Ze = 0
            ViewRCZ = 0
            ViewSZ = 0
            Idst = 0.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            Scale2 = 0.0# ' S_2,
            ZumenOnOff1 = 0
            ZumenOnOff2 = 0
            ZumenOnOff3 = 0
            SpaceOnOffL = 0
            SpaceOnOffD = 0
            SpaceOnOffR = 0
            SpaceOnOffU = 0
            ' These 1 values are the only difference from the type defaults that the presets also
            ' rely on; only ZumenBaseKind2 sets them again.
            LevelOnOffFGG = 1
            LevelOnOffFBB = 1
            LevelOnOffGGG = 1
            LevelOnOffBBB = 1
            LevelOnOffFSS = 1
            LevelOnOffSSS = 1
            LevelFGG = 0.0# ' TXT_FGG_N,
            LevelFBB = 0.0# ' TXT_FBB_N,
            LevelGGG = 0.0# ' TXT_GGG_N,
            LevelBBB = 0.0# ' TXT_BBB_N,
            LevelFSS = 0.0# ' TXT_FSS_N,
            LevelSSS = 0.0# ' TXT_SSS_N,
            BoxROnOff = 0
            NotDrawHidden = 1
        End Sub
        ''' <summary>
        ''' It does not chain to New(), so each field the chosen preset skips keeps its type
        ''' default. For example, New(1) yields LevelOnOffFGG = 0 while New() yields 1. Unlisted
        ''' numbers behave like 3 and 4: every field stays at its default.
        ''' </summary>
        Public Sub New(ZumenBaseKind As Integer)
            Select Case ZumenBaseKind
                Case 1
                    Call ZumenBaseKind1()
                Case 2
                    Call ZumenBaseKind2()
                Case 5
                    Call ZumenBaseKind5()
                Case 101
                    Call ZumenBaseKind101()
                Case 102
                    Call ZumenBaseKind102()
                Case 103
                    Call ZumenBaseKind103()
                Case 801
                    Call ZumenBaseKind801()
                Case 804
                    Call ZumenBaseKind804()
                Case 810
                    Call ZumenBaseKind810()
                Case 811
                    Call ZumenBaseKind811()
                Case 812
                    Call ZumenBaseKind812()
                ' Leaving here gives the same state as an unmatched number: numbers 0, strings
                ' Nothing, ZumenBaseKind field 0.
                Case 3, 4 '杭伏図、配筋図
                    Exit Sub
            End Select
        End Sub
        ''' <summary>
        ''' Public, so it can be applied to an existing instance; it overwrites only the fields it
        ''' lists. New() followed by ZumenBaseKind1() therefore keeps the level switches at 1,
        ''' unlike New(1).
        ''' </summary>
        Public Sub ZumenBaseKind1()
            ID = 0
            ZumenBaseKind = 1 'ZumenBaseKind
            Ipos = 2 'I_POS
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Xs = 1 '通り芯選択2  軸間
            Xe = 1
            Ys = 1
            Ye = 1
            XXs = 1 '通り芯選択3  交点数
            XXe = 1
            XYs = 1
            XYe = 1
            YXs = 1
            YXe = 1
            YYs = 1
            YYe = 1
            Zs = 1
            Ze = 1
            ViewRCZ = 0
            ViewSZ = 0
            ' The only preset with Idst 100.
            Idst = 100.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            Scale2 = 0.0# ' S_2,
            ZumenOnOff1 = 1
            ZumenOnOff2 = 1
            ZumenOnOff3 = 0
            SpaceOnOffL = 0
            SpaceOnOffD = 0
            SpaceOnOffR = 0
            SpaceOnOffU = 0
            NotDrawHidden = 1
        End Sub
        '復活のデフォルトと同じ設定
        Public Sub ZumenBaseKind2()
            ' The only preset that turns on the six level switches, and one of the two that set
            ' BoxROnOff; it also sets ZumenOnOff1 and ZumenOnOff2 to 0.
            ID = 0
            ZumenBaseKind = 2 'ZumenBaseKind
            Ipos = 1 'I_POS
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Xs = 1 '通り芯選択2  軸間
            Xe = 1
            Ys = 1
            Ye = 1
            XXs = 1 '通り芯選択3  交点数
            XXe = 1
            XYs = 1
            XYe = 1
            YXs = 1
            YXe = 1
            YYs = 1
            YYe = 1
            Zs = 1
            Ze = 1
            ViewRCZ = 0
            ViewSZ = 0
            Idst = 1000.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            Scale2 = 0.0# ' S_2,
            ZumenOnOff1 = 0
            ZumenOnOff2 = 0
            ZumenOnOff3 = 0
            SpaceOnOffL = 0
            SpaceOnOffD = 0
            SpaceOnOffR = 0
            SpaceOnOffU = 0
            LevelOnOffFGG = 1
            LevelOnOffFBB = 1
            LevelOnOffGGG = 1
            LevelOnOffBBB = 1
            LevelOnOffFSS = 1
            LevelOnOffSSS = 1
            BoxROnOff = 1
            NotDrawHidden = 1
        End Sub
        '詳細図
        Public Sub ZumenBaseKind5()
            ' Unlike the other presets, it switches on ZumenOnOff3, ViewRCZ and ViewSZ and sets a
            ' nonzero Scale2.
            ID = 0
            ZumenBaseKind = 5 'ZumenBaseKind
            Ipos = 2 'I_POS
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Xs = 1 '通り芯選択2  軸間
            Xe = 1
            Ys = 1
            Ye = 1
            XXs = 1 '通り芯選択3  交点数
            XXe = 1
            XYs = 1
            XYe = 1
            YXs = 1
            YXe = 1
            YYs = 1
            YYe = 1
            Zs = 1
            Ze = 1
            ViewRCZ = 1
            ViewSZ = 1
            ' The only preset with Idst 1.0 rather than 100 or 1000.
            Idst = 1.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            ' The only preset that sets a nonzero Scale2.
            Scale2 = 30.0# ' S_2,
            ZumenOnOff1 = 1
            ZumenOnOff2 = 1
            ZumenOnOff3 = 1
            SpaceOnOffL = 0
            SpaceOnOffD = 0
            SpaceOnOffR = 0
            SpaceOnOffU = 0
            NotDrawHidden = 1
        End Sub

        ''' <summary>
        ''' Assigns the same values as the 102, 103, 810, 811 and 812 presets, which differ only in
        ''' the kind number written to ZumenBaseKind.
        ''' </summary>
        Public Sub ZumenBaseKind101()
            ID = 0
            ZumenBaseKind = 101 'ZumenBaseKind
            Ipos = 1 'I_POS
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Xs = 1 '通り芯選択2  軸間
            Xe = 1
            Ys = 1
            Ye = 1
            XXs = 1 '通り芯選択3  交点数
            XXe = 1
            XYs = 1
            XYe = 1
            YXs = 1
            YXe = 1
            YYs = 1
            YYe = 1
            Zs = 1
            Ze = 1
            ViewRCZ = 0
            ViewSZ = 0
            Idst = 1000.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            Scale2 = 0.0# ' S_2,
            ZumenOnOff1 = 1
            ZumenOnOff2 = 1
            ZumenOnOff3 = 0
            SpaceOnOffL = 0
            SpaceOnOffD = 0
            SpaceOnOffR = 0
            SpaceOnOffU = 0
            NotDrawHidden = 1
        End Sub
        ''' <summary>
        ''' Identical to ZumenBaseKind101 apart from the kind number.
        ''' </summary>
        Public Sub ZumenBaseKind102()
            ID = 0
            ZumenBaseKind = 102 'ZumenBaseKind
            Ipos = 1 'I_POS
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Xs = 1 '通り芯選択2  軸間
            Xe = 1
            Ys = 1
            Ye = 1
            XXs = 1 '通り芯選択3  交点数
            XXe = 1
            XYs = 1
            XYe = 1
            YXs = 1
            YXe = 1
            YYs = 1
            YYe = 1
            Zs = 1
            Ze = 1
            ViewRCZ = 0
            ViewSZ = 0
            Idst = 1000.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            Scale2 = 0.0# ' S_2,
            ZumenOnOff1 = 1
            ZumenOnOff2 = 1
            ZumenOnOff3 = 0
            SpaceOnOffL = 0
            SpaceOnOffD = 0
            SpaceOnOffR = 0
            SpaceOnOffU = 0
            NotDrawHidden = 1
        End Sub
        ''' <summary>
        ''' Identical to ZumenBaseKind101 apart from the kind number.
        ''' </summary>
        Public Sub ZumenBaseKind103()
            ID = 0
            ZumenBaseKind = 103 'ZumenBaseKind
            Ipos = 1 'I_POS
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Xs = 1 '通り芯選択2  軸間
            Xe = 1
            Ys = 1
            Ye = 1
            XXs = 1 '通り芯選択3  交点数
            XXe = 1
            XYs = 1
            XYe = 1
            YXs = 1
            YXe = 1
            YYs = 1
            YYe = 1
            Zs = 1
            Ze = 1
            ViewRCZ = 0
            ViewSZ = 0
            Idst = 1000.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            Scale2 = 0.0# ' S_2,
            ZumenOnOff1 = 1
            ZumenOnOff2 = 1
            ZumenOnOff3 = 0
            SpaceOnOffL = 0
            SpaceOnOffD = 0
            SpaceOnOffR = 0
            SpaceOnOffU = 0
            NotDrawHidden = 1
        End Sub
        '801 石柱
        Public Sub ZumenBaseKind801()
            ' Identical to ZumenBaseKind804 apart from the kind number and BoxROnOff = 1.
            ID = 0
            ZumenBaseKind = 801 'ZumenBaseKind
            Ipos = 1 'I_POS
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Xs = 1 '通り芯選択2  軸間
            Xe = 1
            Ys = 1
            Ye = 1
            XXs = 1 '通り芯選択3  交点数
            XXe = 1
            XYs = 1
            XYe = 1
            YXs = 1
            YXe = 1
            YYs = 1
            YYe = 1
            Zs = 1
            Ze = 1
            ViewRCZ = 0
            ViewSZ = 0
            Idst = 1000.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            Scale2 = 0.0# ' S_2,
            ZumenOnOff1 = 0
            ZumenOnOff2 = 0
            ZumenOnOff3 = 0
            SpaceOnOffL = 0
            SpaceOnOffD = 0
            SpaceOnOffR = 0
            SpaceOnOffU = 0
            BoxROnOff = 1
            NotDrawHidden = 1
        End Sub

        ''' <summary>
        ''' Differs from the 101 group only in ZumenOnOff1 and ZumenOnOff2 at 0.
        ''' </summary>
        Public Sub ZumenBaseKind804()
            ID = 0
            ZumenBaseKind = 804 'ZumenBaseKind
            Ipos = 1 'I_POS
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Xs = 1 '通り芯選択2  軸間
            Xe = 1
            Ys = 1
            Ye = 1
            XXs = 1 '通り芯選択3  交点数
            XXe = 1
            XYs = 1
            XYe = 1
            YXs = 1
            YXe = 1
            YYs = 1
            YYe = 1
            Zs = 1
            Ze = 1
            ViewRCZ = 0
            ViewSZ = 0
            Idst = 1000.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            Scale2 = 0.0# ' S_2,
            ZumenOnOff1 = 0
            ZumenOnOff2 = 0
            ZumenOnOff3 = 0
            SpaceOnOffL = 0
            SpaceOnOffD = 0
            SpaceOnOffR = 0
            SpaceOnOffU = 0
            NotDrawHidden = 1
        End Sub
        ''' <summary>
        ''' Identical to ZumenBaseKind101 apart from the kind number.
        ''' </summary>
        Public Sub ZumenBaseKind810()
            ID = 0
            ZumenBaseKind = 810 'ZumenBaseKind
            Ipos = 1 'I_POS
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Xs = 1 '通り芯選択2  軸間
            Xe = 1
            Ys = 1
            Ye = 1
            XXs = 1 '通り芯選択3  交点数
            XXe = 1
            XYs = 1
            XYe = 1
            YXs = 1
            YXe = 1
            YYs = 1
            YYe = 1
            Zs = 1
            Ze = 1
            ViewRCZ = 0
            ViewSZ = 0
            Idst = 1000.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            Scale2 = 0.0# ' S_2,
            ZumenOnOff1 = 1
            ZumenOnOff2 = 1
            ZumenOnOff3 = 0
            SpaceOnOffL = 0
            SpaceOnOffD = 0
            SpaceOnOffR = 0
            SpaceOnOffU = 0
            NotDrawHidden = 1
        End Sub

        ''' <summary>
        ''' Identical to ZumenBaseKind101 apart from the kind number.
        ''' </summary>
        Public Sub ZumenBaseKind811()
            ID = 0
            ZumenBaseKind = 811 'ZumenBaseKind
            Ipos = 1 'I_POS
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Xs = 1 '通り芯選択2  軸間
            Xe = 1
            Ys = 1
            Ye = 1
            XXs = 1 '通り芯選択3  交点数
            XXe = 1
            XYs = 1
            XYe = 1
            YXs = 1
            YXe = 1
            YYs = 1
            YYe = 1
            Zs = 1
            Ze = 1
            ViewRCZ = 0
            ViewSZ = 0
            Idst = 1000.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            Scale2 = 0.0# ' S_2,
            ZumenOnOff1 = 1
            ZumenOnOff2 = 1
            ZumenOnOff3 = 0
            SpaceOnOffL = 0
            SpaceOnOffD = 0
            SpaceOnOffR = 0
            SpaceOnOffU = 0
            NotDrawHidden = 1
        End Sub
        '補助図
        Public Sub ZumenBaseKind812()
            ' Identical to ZumenBaseKind101 apart from the kind number.
            ID = 0
            ZumenBaseKind = 812 'ZumenBaseKind
            Ipos = 1 'I_POS
            Title1 = ""
            Title2 = ""
            Title3 = ""
            Xs = 1 '通り芯選択2  軸間
            Xe = 1
            Ys = 1
            Ye = 1
            XXs = 1 '通り芯選択3  交点数
            XXe = 1
            XYs = 1
            XYe = 1
            YXs = 1
            YXe = 1
            YYs = 1
            YYe = 1
            Zs = 1
            Ze = 1
            ViewRCZ = 0
            ViewSZ = 0
            Idst = 1000.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            Scale2 = 0.0# ' S_2,
            ZumenOnOff1 = 1
            ZumenOnOff2 = 1
            ZumenOnOff3 = 0
            SpaceOnOffL = 0
            SpaceOnOffD = 0
            SpaceOnOffR = 0
            SpaceOnOffU = 0
            NotDrawHidden = 1
        End Sub
        ''' <summary>
        ''' The round trip keeps Nothing titles as Nothing and copies the strings and numbers as
        ''' they stand.
        ''' </summary>
        Public Function Clone() As EstDrawInsertFuseJikuxStructure
            Using st As New MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Clone = CType(bf.Deserialize(st), EstDrawInsertFuseJikuxStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' 図面プロパティ構造体（伏承用）
    ''' </summary>
    <Serializable()>
    Public Class FuseJikuPropertyxStructure
        '図面プロパティ　固有データ
        Public TableVersion As Integer '構造体とＸＳＤの同一性を表すナンバー

        '図面プロパティx 、基本仕様
        Public ID As Integer            'P_ID
        ''' <summary>
        ''' Holds the numeric drawing kind for this property record.
        ''' </summary>
        Public ZumenKind As Integer    'Z_ORIGINAL
        Public AutoPosition As Integer '図面位置自動       0:OFF  1:ON
        Public Zxo As Double      '図面位置x  (P_ZX)
        Public Zyo As Double      '図面位置y　(P_ZY)
        Public Rot As Double      '図面回転x　(P_ZROT)
        Public Ipos As Integer 'Ｘ通り芯表示                1:上  2:下　I_POS
        Public Ztitle As String        '図面タイトル
        Public TitleHeight As Double    '図面タイトル高さ    Z_TT_H
        Public FrameXYZ As String      '図面切り出し枠の座標XY
        Public FrameNo As Integer       '図面切り出し枠のタグNo
        ''' <summary>
        ''' Uses the same names as EstDrawInsertFuseJikuxStructure for these axis ranges but has no
        ''' XX, XY, YX or YY intersection fields.
        ''' </summary>
        Public Xs As Integer '通り芯選択2  軸間　    X_S
        Public Xe As Integer
        Public Ys As Integer
        Public Ye As Integer
        Public Zs As Integer
        Public Ze As Integer
        Public ViewRCZ As Integer
        Public ViewSZ As Integer
        Public Idst As Double 'I_DST
        Public Ikyori As Double ' I_KYORI
        Public Scale1 As Double ' S_1, 
        Public Scale2 As Double ' S_2, 
        Public AutoCalcAki As Integer
        Public AkiL As Double
        Public AkiD As Double
        Public AkiR As Double
        Public AkiU As Double
        ''' <summary>
        ''' Each side, L, D, R and U, has an on/off switch followed by two area widths, and all
        ''' start at 0.
        ''' </summary>
        Public SpaceOnOffL As Integer
        Public TnameAreaL As Double
        Public SunpoAreaL As Double
        Public SpaceOnOffD As Integer
        Public TnameAreaD As Double
        Public SunpoAreaD As Double
        Public SpaceOnOffR As Integer
        Public TnameAreaR As Double
        Public SunpoAreaR As Double
        Public SpaceOnOffU As Integer
        Public TnameAreaU As Double
        Public SunpoAreaU As Double
        ''' <summary>
        ''' Level switches and values come in pairs, as in EstDrawInsertFuseJikuxStructure; New()
        ''' turns the switches on and sets the values to 0.
        ''' </summary>
        Public LevelOnOffFGG As Integer
        Public LevelFGG As Double
        Public LevelOnOffFBB As Integer
        Public LevelFBB As Double
        Public LevelOnOffGGG As Integer
        Public LevelGGG As Double
        Public LevelOnOffBBB As Integer
        Public LevelBBB As Double
        Public LevelOnOffFSS As Integer
        Public LevelFSS As Double
        Public LevelOnOffSSS As Integer
        Public LevelSSS As Double
        Public BoxROnOff As Integer
        ''' <summary>
        ''' Unlike every other numeric field in this class, the four minimums start at -1.0.
        ''' </summary>
        Public MinAkiL As Double
        Public MinAkiD As Double
        Public MinAkiR As Double
        Public MinAkiU As Double

        '図面プロパティに固有の描画データ
        Public DrawData As FuseJikuPropDrawDataxStructure
        ''' <summary>
        ''' Besides zeroing, it differs from EstDrawInsertFuseJikuxStructure.New() in BoxROnOff = 1
        ''' and in the -1.0 minimums, and it allocates DrawData so the record never starts with a
        ''' Nothing drawing list.
        ''' </summary>
        Public Sub New()
            TableVersion = 0
            ID = 0
            ZumenKind = 0 'Z_ORIGINAL
            AutoPosition = 0
            Zxo = 0.0#
            Zyo = 0.0#
            Rot = 0.0#
            Ipos = 0 'I_POS
            Ztitle = "" 'Z_TITLENAME
            TitleHeight = 0.0#
            FrameXYZ = ""
            FrameNo = 0
            Xs = 0 '通り芯選択2  軸間
            Xe = 0
            Ys = 0
            Ye = 0
            Zs = 0
            Ze = 0
            ViewRCZ = 0
            ViewSZ = 0
            Idst = 0.0# 'I_DST
            Ikyori = 0.0# ' I_KYORI
            Scale1 = 0.0# ' S_1,
            Scale2 = 0.0# ' S_2,
            AutoCalcAki = 0
            AkiL = 0.0#
            AkiD = 0.0#
            AkiR = 0.0#
            AkiU = 0.0#
            SpaceOnOffL = 0
            TnameAreaL = 0.0#
            SunpoAreaL = 0.0#
            SpaceOnOffD = 0
            TnameAreaD = 0.0#
            SunpoAreaD = 0.0#
            SpaceOnOffR = 0
            TnameAreaR = 0.0#
            SunpoAreaR = 0.0#
            SpaceOnOffU = 0
            TnameAreaU = 0.0#
            SunpoAreaU = 0.0#
            LevelOnOffFGG = 1
            LevelFGG = 0.0# ' TXT_FGG_N,
            LevelOnOffFBB = 1
            LevelFBB = 0.0# ' TXT_FBB_N,
            LevelOnOffGGG = 1
            LevelGGG = 0.0# ' TXT_GGG_N,
            LevelOnOffBBB = 1
            LevelBBB = 0.0# ' TXT_BBB_N,
            LevelOnOffFSS = 1
            LevelFSS = 0.0# ' TXT_FSS_N,
            LevelOnOffSSS = 1
            LevelSSS = 0.0# ' TXT_SSS_N,
            ' Starts at 1 here, whereas EstDrawInsertFuseJikuxStructure.New() starts it at 0.
            BoxROnOff = 1
            MinAkiL = -1.0#
            MinAkiD = -1.0#
            MinAkiR = -1.0#
            MinAkiU = -1.0#
            ' A new, separate DrawData per record, so two records never share item lists unless
            ' one is assigned to the other.
            DrawData = New FuseJikuPropDrawDataxStructure
        End Sub
        ''' <summary>
        ''' 図面オブジェクトコピー用
        ''' </summary>
        Public Function Clone() As FuseJikuPropertyxStructure
            ' Serializes DrawData and all its item lists with the record, so adding to or editing
            ' the clone's lists leaves the source unchanged; every referenced item type must be
            ' Serializable for this to succeed.
            Using st As New MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Clone = CType(bf.Deserialize(st), FuseJikuPropertyxStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' 図面プロパティの個別描画コンポネントタイプ
    ''' </summary>
    <Serializable()>
    Public Class FuseJikuPropDrawDataxStructure
        '寸法を含む図面枠を外れていないことを確認する線分、円、文字が必要。
        Public LineItem As New List(Of FuseJikuPropLinexStructure)
        ''' <summary>
        ''' The field initializers create each list when an instance is constructed, so Add works at
        ''' once without a null check.
        ''' </summary>
        Public CircleItem As New List(Of FuseJikuPropCirclexStructure)
        Public TextItem As New List(Of FuseJikuPropTextxStructure)
        Public SunpoItem As New List(Of FuseJikuPropSunpoxStructure)
        ''' <summary>
        ''' Serializing this list also serializes each tag block and its Item array, so all those
        ''' types must be Serializable for Clone to work.
        ''' </summary>
        Public SekoTagBlock As New List(Of FuseJikuPropSekoTagxStructure)

        ''' <summary>
        ''' Produces a copy whose five lists and their items are separate from the source's.
        ''' </summary>
        Public Function Clone() As FuseJikuPropDrawDataxStructure
            Using st As New MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Clone = CType(bf.Deserialize(st), FuseJikuPropDrawDataxStructure)
            End Using
        End Function

    End Class

    ''' <summary>
    ''' 図面プロパティ　線分
    ''' </summary>
    <Serializable()>
    Public Class FuseJikuPropLinexStructure
        ''' <summary>
        ''' LayerID, LineNo and LineWidth are plain integers with no range check in this class.
        ''' </summary>
        Public LayerID As Integer
        Public LineNo As Integer
        Public LineWidth As Integer
        ''' <summary>
        ''' The segment runs from (X1, Y1) to (X2, Y2); New() places both ends at the origin.
        ''' </summary>
        Public X1 As Double
        Public Y1 As Double
        Public X2 As Double
        Public Y2 As Double
        Public Scale As Double
        Public TagID As Integer
        ''' <summary>
        ''' Sets every field to 0, the same values the type defaults would give.
        ''' </summary>
        Public Sub New()
            LayerID = 0
            LineNo = 0
            LineWidth = 0
            X1 = 0.0#
            Y1 = 0.0#
            X2 = 0.0#
            Y2 = 0.0#
            Scale = 0.0#
            TagID = 0
        End Sub
        ''' <summary>
        ''' Holds value fields only, so the copy matches a field-by-field copy.
        ''' </summary>
        Public Function Clone() As FuseJikuPropLinexStructure
            Using st As New MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Clone = CType(bf.Deserialize(st), FuseJikuPropLinexStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' 図面プロパティの円
    ''' </summary>
    <Serializable()>
    Public Class FuseJikuPropCirclexStructure
        Public LayerID As Integer
        Public LineNo As Integer
        Public LineWidth As Integer

        ''' <summary>
        ''' CircleType is an integer with no checked range here; AngleS and AngleE start at 0 along
        ''' with the centre and Radius.
        ''' </summary>
        Public CircleType As Integer
        Public Cx As Double
        Public Cy As Double
        Public Radius As Double
        Public AngleS As Double
        Public AngleE As Double
        Public Scale As Double

        Public TagID As Integer
        Public Sub New()
            LayerID = 0
            LineNo = 0
            LineWidth = 0
            CircleType = 0
            Cx = 0.0#
            Cy = 0.0#
            Radius = 0.0#
            AngleS = 0.0#
            AngleE = 0.0#
            Scale = 0.0#
            TagID = 0
        End Sub

        ''' <summary>
        ''' Copies all value fields through the same BinaryFormatter round trip.
        ''' </summary>
        Public Function Clone() As FuseJikuPropCirclexStructure
            Using st As New MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Clone = CType(bf.Deserialize(st), FuseJikuPropCirclexStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' 図面プロパティの文字
    ''' </summary>
    <Serializable()>
    Public Class FuseJikuPropTextxStructure
        Public LayerID As Integer
        ''' <summary>
        ''' Pos is an integer code kept apart from the Px, Py position.
        ''' </summary>
        Public Pos As Integer
        Public Px As Double
        Public Py As Double
        Public Deg As Double
        Public MojiHeight As Double
        ''' <summary>
        ''' Starts as "" rather than Nothing, so text code can read it on a new instance without a
        ''' null check.
        ''' </summary>
        Public Txt As String
        Public Scale As Double
        Public TagID As Integer
        Public Sub New()
            LayerID = 0
            Pos = 0
            Px = 0.0#
            Py = 0.0#
            Deg = 0.0#
            MojiHeight = 0.0#
            Txt = ""
            Scale = 0.0#
            TagID = 0
        End Sub
        ''' <summary>
        ''' Copies the text string along with the numeric fields.
        ''' </summary>
        Public Function Clone() As FuseJikuPropTextxStructure
            Using st As New MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Clone = CType(bf.Deserialize(st), FuseJikuPropTextxStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' 図面プロパティの寸法
    ''' </summary>
    <Serializable()>
    Public Class FuseJikuPropSunpoxStructure
        ''' <summary>
        ''' Lines and text carry separate layer IDs, unlike the single LayerID of the line, circle
        ''' and text items.
        ''' </summary>
        Public LineLayerID As Integer
        Public MojiLayerID As Integer
        Public LineNo As Integer
        Public LineWidth As Integer
        Public X1 As Double
        Public Y1 As Double
        Public X2 As Double
        Public Y2 As Double
        ''' <summary>
        ''' Each end, S and E, has an integer flag paired with its own coordinates; New() sets all
        ''' of them to 0.
        ''' </summary>
        Public AssistSflag As Integer
        Public AssistSx As Double
        Public AssistSy As Double
        Public AssistEflag As Integer
        Public AssistEx As Double
        Public AssistEy As Double

        ''' <summary>
        ''' Pos, Offset and MojiHeight describe the dimension text, which starts as "".
        ''' </summary>
        Public Pos As Integer
        Public Offset As Double
        Public MojiHeight As Double
        Public Txt As String
        Public Scale As Double
        Public Sub New()
            LineLayerID = 0
            MojiLayerID = 0
            LineNo = 0
            LineWidth = 0
            X1 = 0.0#
            Y1 = 0.0#
            X2 = 0.0#
            Y2 = 0.0#
            AssistSflag = 0
            AssistSx = 0.0#
            AssistSy = 0.0#
            AssistEflag = 0
            AssistEx = 0.0#
            AssistEy = 0.0#

            Pos = 0
            Offset = 0.0#
            MojiHeight = 0.0#
            Txt = ""
            Scale = 0.0#
        End Sub
        ''' <summary>
        ''' Copies both layer IDs, the assist-point data and the text through the round trip.
        ''' </summary>
        Public Function Clone() As FuseJikuPropSunpoxStructure
            Using st As New MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Clone = CType(bf.Deserialize(st), FuseJikuPropSunpoxStructure)
            End Using
        End Function
    End Class

    ''' <summary>
    ''' 図面プロパティの積算タグ
    ''' </summary>
    <Serializable()>
    Partial Public Class FuseJikuPropSekoTagxStructure
        ''' <summary>
        ''' Instances are held in FuseJikuPropDrawDataxStructure.SekoTagBlock, so this Serializable
        ''' attribute lets that container's Clone run; the same rule then applies to the
        ''' FuseJikuPropTagItemxStructure elements in Item.
        ''' </summary>
        Public LayerID As Integer
        Public Pos As Integer
        Public X As Double
        Public Y As Double
        Public VecX As Double
        Public VecY As Double

        Public ItemNum As Integer
        Public Item As FuseJikuPropTagItemxStructure()
        Public RecLineS As Integer
        Public RecLineE As Integer
        Public RecCircleS As Integer
        Public RecCircleE As Integer
        Public RecTextS As Integer
        Public RecTextE As Integer
        Public Scale As Double '２６．０．６_NEW

    End Class

#End Region

#End Region


End Class
End Namespace
