' Holds default settings as plain serializable field containers with no logic beyond construction
' and copying. BLDSTDxStructure nests cover distances and reinforcement options, MATESTDxStructure
' holds twenty concrete strength slots, MATETKSTDxStructure holds rebar size/material pairs in
' sets, and HIGHBARxStructure is a single bar record. Nested objects come from field initializers
' when the parent is constructed, so a fresh instance already carries its defaults; the three
' nested parts of BLDSTDxHARIHAIKIN are the exception and start as Nothing. The three Clone
' methods round-trip the whole object through BinaryFormatter in memory, giving a deep copy that
' shares no nested object with the source. That copy works only while every type reachable from
' the root keeps its Serializable attribute.
Namespace GarroLor
Partial Public Class FileFormat

    '======================================================
    Partial Public Class BLDSTDxStructure

        '----------------------------------------------------
        '構造設計の標準クラス
        '----------------------------------------------------
        <Serializable()> _
        Public Class BLDSTDxKABURI
            '柱かぶり
            <Serializable()> _
            Public Class BLDSTDxKABURIxLIST
                ''' <summary>
                ''' Column cover defaults are 40 for the hoop and 50 for each stirrup side, with
                ''' left and right sharing the single StpLR value.
                ''' </summary>
                Public Hoop As Double = 40
                Public StpU As Double = 50
                Public StpD As Double = 50
                Public StpLR As Double = 50
            End Class
            ''' <summary>
            ''' Created with the parent, so ListZu is not Nothing on a freshly constructed
            ''' BLDSTDxKABURI; assigning another instance replaces all four values at once.
            ''' </summary>
            Public ListZu As New BLDSTDxKABURIxLIST

            '梁かぶり
            <Serializable()> _
            Public Class CoverDistance
                ''' <summary>
                ''' All four sides default to 40, and each CoverDistance instance carries its own
                ''' copy of these values.
                ''' </summary>
                Public U As Double = 40
                Public D As Double = 40
                Public L As Double = 40
                Public R As Double = 40
            End Class
            ''' <summary>
            ''' These three cover values, all 70, sit directly on the class rather than in a
            ''' CoverDistance set; this Hoop is separate from ListZu.Hoop, although both default to
            ''' 40.
            ''' </summary>
            Public FCom As Double = 70
            Public FTop As Double = 70
            Public FBtm As Double = 70
            Public Hoop As Double = 40

            ''' <summary>
            ''' Each of the four cover sets is its own CoverDistance instance, so editing
            ''' GStpX leaves GStpY and the flange sets unchanged.
            ''' </summary>
            Public GStpX As New CoverDistance
            Public GStpY As New CoverDistance

            ''' <summary>
            ''' The flange pair mirrors GStpX and GStpY and likewise starts at 40 on every side.
            ''' </summary>
            Public FGStpX As New CoverDistance
            Public FGStpY As New CoverDistance


        End Class


        '----------------------------------------------------
        <Serializable()> _
        Public Class BLDSTDxFUKASIxHOKYO
            '補強筋
            Public Atu1 As Double = 70          '補強筋　端部位置
            Public Atu2 As Double = 200         '補強筋　中段　端部位置

            ''' <summary>
            ''' Diameters and pitches default to 0 for all three locations; as Integer and Double
            ''' fields, an unset value reads as 0 and cannot be told apart from one explicitly set
            ''' to 0.
            ''' </summary>
            Public Kei1 As Integer = 0          'ホゾ下　中段筋径
            Public Pitch1 As Double = 0            '〃　　　ピッチ
            Public Kei2 As Integer = 0          'ホゾ上　上中段筋径
            Public Pitch2 As Double = 0            '〃　　　ピッチ

            Public Kei3 As Integer = 0          'その他箇所（FG,FB,FBのB大梁）
            Public Pitch3 As Double = 0            '〃　　　ピッチ
            '段差箇所の場合の非充填率の補正
            Public TeiType As Integer = 1       '0:計算に拾わない
            '                                       1:スラブ厚さから自動計算
            '                                       2:寸法指定

            Public TeiD As Double = 20          '計算用段差寸法D
            ''' <summary>
            ''' With TeiD at 20 and TeiMM at 320, these defaults differ from BLDSTDxFUKASIxSUB,
            ''' which starts at 15 and 200, so Hokyo blocks and hoop/stirrup blocks begin with
            ''' different step dimensions.
            ''' </summary>
            Public TeiMM As Double = 320        '　　　　　　 〃　　　　H　
        End Class

        '----------------------------------------------------
        <Serializable()> _
        Public Class BLDSTDxFUKASIxSUB
            ''' <summary>
            ''' KeiFlag and PitchFlag are separate switches, so diameter and pitch can be fixed or
            ''' derived independently; both start at 0, the option the legend marks as derived from
            ''' beam depth.
            ''' </summary>
            Public KeiFlag As Integer = 0       '0:梁せいにより算定　1:指定径
            Public Kei As Integer = 0           'TypeがCの時
            Public PitchFlag As Integer = 0     '0:梁せいにより算定　1:指定ピッチ
            Public Pitch As Double = 0             '                   〃

            '段差箇所の場合の非充填率の補正
            Public TeiType As Integer = 1       '0:計算に拾わない
            '                                       1:スラブ厚さから自動計算
            '                                       2:寸法指定

            Public TeiD As Double = 15          '計算用段差寸法D
            Public TeiMM As Double = 200        '　　　　　　 〃　　　　H　
            ''' <summary>
            ''' No initializer, so Kaburi reads 0 until something assigns it.
            ''' </summary>
            Public Kaburi As Double                '梁かぶり　（計算表示用）

        End Class

        '----------------------------------------------------
        <Serializable()> _
        Public Class BLDSTDxFUKASIxHARA
            ''' <summary>
            ''' Same diameter switch as BLDSTDxFUKASIxSUB, but without the pitch or step-correction
            ''' fields.
            ''' </summary>
            Public KeiFlag As Integer = 0       '0:梁せいにより算定　1:指定径
            Public Kei As Integer = 0           'TypeがCの時
        End Class

        '----------------------------------------------------
        <Serializable()> _
        Public Class BLDSTDxCOLUMNFUKASI
            ''' <summary>
            ''' A column pairs one reinforcement block with one hoop block, both created with the
            ''' parent; a new column hoop therefore starts with TeiD 15 and TeiMM 200.
            ''' </summary>
            Public Hokyo As New BLDSTDxFUKASIxHOKYO '補強筋
            Public Hoop As New BLDSTDxFUKASIxSUB '帯筋
        End Class

        '----------------------------------------------------
        <Serializable()> _
        Public Class BLDSTDxGIRDERFUKASI
            ''' <summary>
            ''' Girders reuse the column's two block types and add a Hara block; each girder creates
            ''' its own instances, so they start with the same defaults as the column's but change
            ''' independently.
            ''' </summary>
            Public Hokyo As New BLDSTDxFUKASIxHOKYO '補強筋
            Public Stp As New BLDSTDxFUKASIxSUB     'あばら筋
            Public Hara As New BLDSTDxFUKASIxHARA   '腹筋
        End Class

        '----------------------------------------------------
        <Serializable()> _
        Public Class BLDSTDxBARJOINT
            ''' <summary>
            ''' Unlike the other integer settings in this file, these start nonzero: 19, 41 and 7.
            ''' </summary>
            Public Kei1 As Integer = 19
            Public Kei2 As Integer = 41
            Public Rank As Integer = 7
        End Class

        '----------------------------------------------------
        <Serializable()> _
        Public Class BLDSTDxGBTMANC
            Public Top As Integer = 0       '基礎梁天端のManc
            Public Btm As Integer = 0       '基礎梁下のManc
        End Class

        '----------------------------------------------------
        <Serializable()> _
        Public Class BLDSTDxHARIHAIKIN
            <Serializable()> _
            Public Class BLDSTDxHARIHAIKINxNIGE
                ''' <summary>
                ''' All six have no initializer and start at 0 when a BLDSTDxHARIHAIKINxNIGE is
                ''' created.
                ''' </summary>
                Public U1 As Double
                Public U2 As Double
                Public U3 As Double
                Public D1 As Double
                Public D2 As Double
                Public D3 As Double
            End Class
            ''' <summary>
            ''' Declared without New, so Nige is Nothing on a fresh BLDSTDxHARIHAIKIN; an instance
            ''' must be assigned before reading U1 or D1, or a NullReferenceException follows.
            ''' </summary>
            Public Nige As BLDSTDxHARIHAIKINxNIGE
            '----------------------------------------------------
            <Serializable()> _
            Public Class BLDSTDxHARIHAIKINxTOPYOCHO
                Public Tanbu As Double          '端部　
                Public Chuou As Double          '中央
            End Class
            ''' <summary>
            ''' Also Nothing at construction, like Nige and Hara; Tanbu and Chuou read 0 once an
            ''' instance exists.
            ''' </summary>
            Public TopYocho As BLDSTDxHARIHAIKINxTOPYOCHO

            ''' <summary>
            ''' A plain Double on the outer class, so unlike the three nested parts it can be read
            ''' at once and reads 0.
            ''' </summary>
            Public AnchorMinLength As Double          'アンカー

            '----------------------------------------------------
            <Serializable()> _
            Public Class BLDSTDxHARIHAIKINxHARA
                Public Yocho As Double            '腹筋用長さ
                Public MinKEI As Integer         'サンプル寸法を出すための最小径
                Public Teichaku As Double         '付加長さ
            End Class
            ''' <summary>
            ''' Third nested part left Nothing; all three must be created before this structure is
            ''' filled in.
            ''' </summary>
            Public Hara As BLDSTDxHARIHAIKINxHARA


        End Class
    End Class

    '======================================================
    <Serializable()> _
    Public Class MATESTDxStructure
        ''' <summary>
        ''' Each Grade field gets its own ConcreteStrength instance, so changing one grade's
        ''' Fc never alters another. All start at 24 with an empty FcShu.
        ''' </summary>
        Public Grade01 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade02 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade03 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade04 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade05 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade06 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade07 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade08 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade09 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade10 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade11 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade12 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade13 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade14 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade15 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade16 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade17 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade18 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        Public Grade19 As New ConcreteStrength With {.FcShu = "", .Fc = 24}
        ''' <summary>
        ''' VOID gets the same default of 24 and its own instance, so it can be edited without
        ''' touching any Grade field.
        ''' </summary>
        Public VOID As New ConcreteStrength With {.FcShu = "", .Fc = 24}

        '-----------------------------------------------------------------------------------       
        Public Function Clone() As MATESTDxStructure
            ' Makes a deep copy by serializing the whole object graph into memory and reading it
            ' back, so every ConcreteStrength is rebuilt and the copy's grades change without
            ' affecting the source; Using disposes the stream once the result is assigned.
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Rewind before reading: Serialize leaves the position at the end of the written
                ' data, and Deserialize would otherwise find nothing to read and throw.
                ms.Position = 0
                Dim cln_obj As Object = bf.Deserialize(ms)
                ' DirectCast cannot fail here because the graph's root was Me, a
                ' MATESTDxStructure; assigning to the function name sets the value returned when
                ' the function ends.
                Clone = DirectCast(cln_obj, MATESTDxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Clone depends on this attribute, because BinaryFormatter throws on reaching any object
        ''' whose type lacks it.
        ''' </summary>
        <Serializable()> _
        Public Class ConcreteStrength
            Public FcShu As String = ""
            ''' <summary>
            ''' A bare New ConcreteStrength gives Fc 0; the Grade initializers above then set it to
            ''' 24 after construction.
            ''' </summary>
            Public Fc As Double = 0

            ''' <summary>
            ''' Needed because declaring the two-argument constructor removes the implicit
            ''' parameterless one, and the New ConcreteStrength With {...} initializers above call
            ''' the parameterless form.
            ''' </summary>
            Sub New()

            End Sub

            ''' <summary>
            ''' Sets both fields in one call; for example, New ConcreteStrength(s, 30) gives Fc 30
            ''' with FcShu equal to s.
            ''' </summary>
            Sub New(ByVal Shubetu As String, ByVal FcValue As Double)

                FcShu = Shubetu
                Fc = FcValue

            End Sub

        End Class

    End Class


    '======================================================
    <Serializable()> _
    Public Class MATETKSTDxStructure
        ''' <summary>
        ''' Every rebar slot in this class starts as the pair "D10" and "SD295", each in its own
        ''' MATETKSTDxKEIMATE instance.
        ''' </summary>
        Public StandardRebar As New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}

        ''' <summary>
        ''' The With block replaces the three empty-string instances that MemberRebarSet's own
        ''' initializers create, so each set ends up with three fresh D10/SD295 objects shared with
        ''' no other set.
        ''' </summary>
        Public RebarSet01 As New MemberRebarSet With {
            .Hokyo = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Main = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Other = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public RebarSet02 As New MemberRebarSet With {
            .Hokyo = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Main = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Other = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public RebarSet03 As New MemberRebarSet With {
            .Hokyo = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Main = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Other = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public RebarSet04 As New MemberRebarSet With {
            .Hokyo = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Main = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Other = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public RebarSet05 As New MemberRebarSet With {
            .Hokyo = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Main = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Other = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public RebarSet06 As New MemberRebarSet With {
            .Hokyo = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Main = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Other = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public RebarSet07 As New MemberRebarSet With {
            .Hokyo = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Main = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Other = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}

        ''' <summary>
        ''' DirectionalRebarSet splits each of Main, Hokyo and Other into X and Y, giving six
        ''' D10/SD295 slots per set; these also replace the class's own empty defaults.
        ''' </summary>
        Public DirectionalSet01 As New DirectionalRebarSet With {
            .MainX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .MainY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public DirectionalSet02 As New DirectionalRebarSet With {
            .MainX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .MainY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public DirectionalSet03 As New DirectionalRebarSet With {
            .MainX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .MainY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public DirectionalSet04 As New DirectionalRebarSet With {
            .MainX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .MainY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public DirectionalSet05 As New DirectionalRebarSet With {
            .MainX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .MainY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public DirectionalSet06 As New DirectionalRebarSet With {
            .MainX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .MainY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public DirectionalSet07 As New DirectionalRebarSet With {
            .MainX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .MainY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public DirectionalSet08 As New DirectionalRebarSet With {
            .MainX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .MainY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .HokyoY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherX = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .OtherY = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        ''' <summary>
        ''' Declared after the directional sets, which only changes the order the initializers run;
        ''' built the same way as RebarSet01 to RebarSet07.
        ''' </summary>
        Public RebarSet08 As New MemberRebarSet With {
            .Hokyo = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Main = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Other = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}
        Public RebarSet09 As New MemberRebarSet With {
            .Hokyo = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Main = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"},
            .Other = New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}}

        ''' <summary>
        ''' Standalone pairs outside any set; like StandardRebar they start at D10 and SD295 as
        ''' independent objects.
        ''' </summary>
        Public Spec01 As New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}
        Public Spec02 As New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}
        Public VOID As New MATETKSTDxKEIMATE With {.BarKei = "D10", .BarMate = "SD295"}

        '-----------------------------------------------------------------------------------       
        Public Function Clone() As MATETKSTDxStructure
            ' Uses the same in-memory serialize, rewind and deserialize round trip as
            ' MATESTDxStructure.Clone; every set and pair is rebuilt, so edits to a copy's BarKei
            ' or BarMate do not reach the source.
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Dim cln_obj As Object = bf.Deserialize(ms)
                Clone = DirectCast(cln_obj, MATETKSTDxStructure)
            End Using
        End Function

        ''' <summary>
        ''' Both strings default to empty, which is what MemberRebarSet and DirectionalRebarSet hold
        ''' when created without a With block.
        ''' </summary>
        <Serializable()> _
        Public Class MATETKSTDxKEIMATE
            Public BarKei As String = ""
            Public BarMate As String = ""
        End Class

        <Serializable()> _
        Public Class MemberRebarSet
            Public Main As New MATETKSTDxKEIMATE
            Public Hokyo As New MATETKSTDxKEIMATE
            Public Other As New MATETKSTDxKEIMATE
        End Class

        <Serializable()> _
        Public Class DirectionalRebarSet
            Public MainX As New MATETKSTDxKEIMATE
            Public MainY As New MATETKSTDxKEIMATE
            Public HokyoX As New MATETKSTDxKEIMATE
            Public HokyoY As New MATETKSTDxKEIMATE
            Public OtherX As New MATETKSTDxKEIMATE
            Public OtherY As New MATETKSTDxKEIMATE

        End Class


    End Class

    '======================================================
    <Serializable()> _
    Public Class HIGHBARxStructure

        ''' <summary>
        ''' Every field starts empty or 0, so a new record carries no bar data until it is filled
        ''' in.
        ''' </summary>
        Public BarDiameter As String = ""
        Public NominalDiameter As Double = 0
        Public Mate As String = ""
        Public Area As Double = 0
        Public Weight As Double = 0

        ''' <summary>
        ''' Integer flag starting at 0; this class defines no other values for it.
        ''' </summary>
        Public ActiveFlag As Integer = 0


        ''' <summary>
        ''' Explicit but empty; with no other constructor declared, it behaves like the implicit one
        ''' and keeps New HIGHBARxStructure() available.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Uses the same BinaryFormatter round trip as the other Clone methods; since the fields
        ''' are only strings and numbers, the result holds equal values in a separate object.
        ''' </summary>
        Public Function Clone() As HIGHBARxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Dim cln_obj As Object = bf.Deserialize(ms)
                Clone = DirectCast(cln_obj, HIGHBARxStructure)
            End Using
        End Function
    End Class


End Class
End Namespace
