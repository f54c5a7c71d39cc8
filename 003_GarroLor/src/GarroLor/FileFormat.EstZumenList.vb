' Defines the settings that the list classes carry: plain classes of public fields whose
' initializers supply the default titles, scales, sizes, item flags, item order values and texts
' for each list. Also defines small row records for layer widths and slab cover values, and a
' control record that bundles a table id, name, flag and version with one nested EstMojiList
' settings object per list. No method here reads these values; the classes only hold them. Each
' class that defines Clone deep-copies itself by writing Me to a MemoryStream with BinaryFormatter
' and reading it straight back, so the copy can be edited without touching the original. That copy
' works only while the class and every type reachable from its fields stay marked serializable.
Namespace GarroLor
    Partial Public Class FileFormat

        Partial Public Class EstZumenListGGGxStructure

            ''' <summary>
            ''' Returns a deep copy. Me is serialized into an in-memory stream and read back at
            ''' once, so the result shares no field objects with the original. Assigning to the
            ''' function name Clone sets the return value, and the Using block disposes the stream
            ''' once the copy exists. Deserialization fills the fields from the stream without
            ''' running field initializers, so the copy keeps the current values, not the defaults.
            ''' </summary>
            Public Function Clone() As EstZumenListGGGxStructure
                ' Each call builds its own stream and formatter, so no buffer or formatter state
                ' is shared between calls.
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    ' Serialize walks the whole object graph reachable from Me, so nested objects
                    ' are written as well, not just references to them.
                    bf.Serialize(st, Me)
                    ' Serialize leaves the position at the end of the written bytes. Rewinding to
                    ' 0 lets Deserialize read the object from its start; without it, Deserialize
                    ' would hit the end of the stream and fail.
                    st.Position = 0
                    ' Deserialize returns Object. DirectCast casts it back without conversion,
                    ' which is valid here because the bytes were just produced from this same
                    ' instance.
                    Clone = DirectCast(bf.Deserialize(st), EstZumenListGGGxStructure)
                End Using
            End Function
        End Class

        ''' <summary>
        ''' The Serializable attribute is what lets BinaryFormatter in Clone accept this instance;
        ''' without it, Serialize throws a SerializationException.
        ''' </summary>
        <Serializable()>
        Public Class EstZumenListBRAxStructure
            ''' <summary>
            ''' The string initializers run on New, so every new instance starts with this default
            ''' text until a caller overwrites it.
            ''' </summary>
            Public Title As String = "ブレースリスト"
            ''' <summary>
            ''' Scale, the two WakuWidth values and the three WakuHeight values are Doubles
            ''' defaulting to 50, 25/50 and 6/50/6. Nothing in this class limits their range or
            ''' sign.
            ''' </summary>
            Public Scale As Double = 50.0
            Public WakuWidth1 As Double = 25.0
            Public WakuWidth2 As Double = 50.0
            Public WakuHeight1 As Double = 6.0
            Public WakuHeight2 As Double = 50.0
            Public WakuHeight3 As Double = 6.0

            Public ItemText1 As String = "符　号"
            Public ItemText2 As String = "断　面"
            Public ItemText3 As String = "鉄　骨"

            ''' <summary>
            ''' There are seven Item1OnOff flags. The first two default to 1 and the other five to
            ''' 0. They are Integers rather than Booleans, so any integer can be stored, not just 0
            ''' and 1.
            ''' </summary>
            Public Item1OnOff1 As Integer = 1
            Public Item1OnOff2 As Integer = 1
            Public Item1OnOff3 As Integer = 0
            Public Item1OnOff4 As Integer = 0
            Public Item1OnOff5 As Integer = 0
            Public Item1OnOff6 As Integer = 0
            Public Item1OnOff7 As Integer = 0
            ''' <summary>
            ''' The seven Item1Order values default to the plain sequence 1 to 7. Nothing here
            ''' checks them for duplicates or gaps.
            ''' </summary>
            Public Item1Order1 As Integer = 1
            Public Item1Order2 As Integer = 2
            Public Item1Order3 As Integer = 3
            Public Item1Order4 As Integer = 4
            Public Item1Order5 As Integer = 5
            Public Item1Order6 As Integer = 6
            Public Item1Order7 As Integer = 7

            ''' <summary>
            ''' With these five, the class holds eight ItemText fields against seven
            ''' Item1OnOff/Item1Order pairs.
            ''' </summary>
            Public ItemText4 As String = "備考１"
            Public ItemText5 As String = "備考２"
            Public ItemText6 As String = "備考３"
            Public ItemText7 As String = "備考４"
            Public ItemText8 As String = "備考５"
            Public AutoCalcSize As Integer = 0  '自動サイズ
            ''' <summary>
            ''' Uses the same stream round trip as the other Clone methods. Every field is a String,
            ''' Double or Integer, so the copy is fully independent of the original.
            ''' </summary>
            Public Function Clone() As EstZumenListBRAxStructure
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Clone = DirectCast(bf.Deserialize(st), EstZumenListBRAxStructure)
                End Using
            End Function
        End Class

        ''' <summary>
        ''' Unlike the other wall settings classes, this one carries two titles, TitleWWW and
        ''' TitleBWW. It has no Item1OnOff or Item1Order fields and no AutoCalcSize.
        ''' </summary>
        <Serializable()>
        Public Class EstZumenListWWWxStructure
            Public TitleWWW As String = "壁リスト"
            Public TitleBWW As String = "地下壁リスト"
            Public Scale As Double = 50.0
            Public DrawHeight As Double = 50.0
            ''' <summary>
            ''' This class has three widths and four heights. WakuHeight3 defaults to 60, while the
            ''' heights around it default to 6.
            ''' </summary>
            Public WakuWidth1 As Double = 25.0
            Public WakuWidth2 As Double = 50.0
            Public WakuWidth3 As Double = 7.0
            Public WakuHeight1 As Double = 6.0
            Public WakuHeight2 As Double = 6.0
            Public WakuHeight3 As Double = 60.0
            Public WakuHeight4 As Double = 6.0
            ''' <summary>
            ''' Twenty ItemText fields hold default text only; this class has no per-item flag or
            ''' order values to go with them.
            ''' </summary>
            Public ItemText1 As String = "符　号"
            Public ItemText2 As String = "位　置"
            Public ItemText3 As String = "断　面"
            Public ItemText4 As String = "壁　種"
            Public ItemText5 As String = "壁　厚"
            Public ItemText6 As String = "縦　筋"
            Public ItemText7 As String = "横　筋"
            Public ItemText8 As String = "開　口"
            Public ItemText9 As String = "補強筋"
            Public ItemText10 As String = "縦"
            Public ItemText11 As String = "横"
            Public ItemText12 As String = "斜"
            Public ItemText13 As String = "シングル"
            Public ItemText14 As String = "ダブル"
            Public ItemText15 As String = "チドリ"
            Public ItemText16 As String = "外"
            Public ItemText17 As String = "内"
            Public ItemText18 As String = "上　部"
            Public ItemText19 As String = "中央部"
            Public ItemText20 As String = "下　部"

            ''' <summary>
            ''' Since the class holds only value fields and strings, the round-tripped copy can be
            ''' changed freely without affecting the instance it came from.
            ''' </summary>
            Public Function Clone() As EstZumenListWWWxStructure
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Clone = DirectCast(bf.Deserialize(st), EstZumenListWWWxStructure)
                End Using
            End Function
        End Class

        ''' <summary>
        ''' A second wall settings class, with one Title, three widths and three heights, eleven
        ''' Item1OnOff/Item1Order pairs and twenty ItemText fields.
        ''' </summary>
        <Serializable()>
        Public Class EstZumenListWW2xStructure
            Public Title As String = "壁リスト"
            Public Scale As Double = 50.0
            Public DrawHeight As Double = 50.0
            Public WakuWidth1 As Double = 25.0
            Public WakuWidth2 As Double = 50.0
            Public WakuWidth3 As Double = 7.0
            Public WakuHeight1 As Double = 6.0
            Public WakuHeight2 As Double = 80.0
            Public WakuHeight3 As Double = 6.0

            ''' <summary>
            ''' The first six flags default to 1 and the last five to 0, so a new instance starts
            ''' with six items switched on.
            ''' </summary>
            Public Item1OnOff1 As Integer = 1
            Public Item1OnOff2 As Integer = 1
            Public Item1OnOff3 As Integer = 1
            Public Item1OnOff4 As Integer = 1
            Public Item1OnOff5 As Integer = 1
            Public Item1OnOff6 As Integer = 1
            Public Item1OnOff7 As Integer = 0
            Public Item1OnOff8 As Integer = 0
            Public Item1OnOff9 As Integer = 0
            Public Item1OnOff10 As Integer = 0
            Public Item1OnOff11 As Integer = 0
            Public Item1Order1 As Integer = 1
            Public Item1Order2 As Integer = 2
            Public Item1Order3 As Integer = 3
            Public Item1Order4 As Integer = 4
            Public Item1Order5 As Integer = 5
            Public Item1Order6 As Integer = 6
            Public Item1Order7 As Integer = 7
            Public Item1Order8 As Integer = 8
            Public Item1Order9 As Integer = 9
            Public Item1Order10 As Integer = EstZumenCtrlxTableVersion
            Public Item1Order11 As Integer = 11

            ''' <summary>
            ''' ItemText1 to ItemText12 come first, and ItemText13 to ItemText20 form a separate
            ''' second group of default texts.
            ''' </summary>
            Public ItemText1 As String = "符　号"
            Public ItemText2 As String = "断　面"
            Public ItemText3 As String = "壁　種"
            Public ItemText4 As String = "壁　厚"
            Public ItemText5 As String = "縦　筋"
            Public ItemText6 As String = "横　筋"
            Public ItemText7 As String = "開口補強筋"
            Public ItemText8 As String = "備考１"
            Public ItemText9 As String = "備考２"
            Public ItemText10 As String = "備考３"
            Public ItemText11 As String = "備考４"
            Public ItemText12 As String = "備考５"
            Public ItemText13 As String = "縦"
            Public ItemText14 As String = "横"
            Public ItemText15 As String = "斜"
            Public ItemText16 As String = "シングル"
            Public ItemText17 As String = "ダブル"
            Public ItemText18 As String = "チドリ"
            Public ItemText19 As String = "外"
            Public ItemText20 As String = "内"
            Public AutoCalcSize As Integer = 0  '自動サイズ

            ''' <summary>
            ''' Produces an independent copy through the same serialize-rewind-deserialize sequence,
            ''' typed as this class.
            ''' </summary>
            Public Function Clone() As EstZumenListWW2xStructure
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Clone = DirectCast(bf.Deserialize(st), EstZumenListWW2xStructure)
                End Using
            End Function
        End Class

        ''' <summary>
        ''' Same shape as the wall settings above, but with two widths, four heights, an extra
        ''' MojiOnOff2 flag, ten Item1OnOff/Item1Order pairs and nineteen ItemText fields.
        ''' </summary>
        <Serializable()>
        Public Class EstZumenListBWWxStructure
            Public Title As String = "地下壁リスト"
            Public Scale As Double = 50.0
            Public DrawHeight As Double = 50.0
            Public WakuWidth1 As Double = 25.0
            Public WakuWidth2 As Double = 50.0
            Public WakuHeight1 As Double = 6.0
            Public WakuHeight2 As Double = 6.0
            Public WakuHeight3 As Double = 80.0
            Public WakuHeight4 As Double = 6.0
            ''' <summary>
            ''' MojiOnOff2 defaults to 0. It sits outside the Item1OnOff group and is the only field
            ''' of its kind in these classes.
            ''' </summary>
            Public MojiOnOff2 As Integer = 0

            ''' <summary>
            ''' Of the ten Item1OnOff flags, the first five default to 1 and the rest to 0.
            ''' </summary>
            Public Item1OnOff1 As Integer = 1
            Public Item1OnOff2 As Integer = 1
            Public Item1OnOff3 As Integer = 1
            Public Item1OnOff4 As Integer = 1
            Public Item1OnOff5 As Integer = 1
            Public Item1OnOff6 As Integer = 0
            Public Item1OnOff7 As Integer = 0
            Public Item1OnOff8 As Integer = 0
            Public Item1OnOff9 As Integer = 0
            Public Item1OnOff10 As Integer = 0
            Public Item1Order1 As Integer = 1
            Public Item1Order2 As Integer = 2
            Public Item1Order3 As Integer = 3
            Public Item1Order4 As Integer = 4
            Public Item1Order5 As Integer = 5
            Public Item1Order6 As Integer = 6
            Public Item1Order7 As Integer = 7
            Public Item1Order8 As Integer = 8
            Public Item1Order9 As Integer = 9
            Public Item1Order10 As Integer = EstZumenCtrlxTableVersion

            ''' <summary>
            ''' ItemText1 to ItemText11 come first, and ItemText12 to ItemText19 form a second group
            ''' of default texts.
            ''' </summary>
            Public ItemText1 As String = "符　号"
            Public ItemText2 As String = "位　置"
            Public ItemText3 As String = "断　面"
            Public ItemText4 As String = "壁　厚"
            Public ItemText5 As String = "縦　筋"
            Public ItemText6 As String = "横　筋"
            Public ItemText7 As String = "備考１"
            Public ItemText8 As String = "備考２"
            Public ItemText9 As String = "備考３"
            Public ItemText10 As String = "備考４"
            Public ItemText11 As String = "備考５"
            Public ItemText12 As String = "シングル"
            Public ItemText13 As String = "ダブル"
            Public ItemText14 As String = "チドリ"
            Public ItemText15 As String = "外"
            Public ItemText16 As String = "内"
            Public ItemText17 As String = "上　部"
            Public ItemText18 As String = "中央部"
            Public ItemText19 As String = "下　部"
            Public AutoCalcSize As Integer = 0  '自動サイズ

            ''' <summary>
            ''' Creates a field-for-field copy through BinaryFormatter, so edits to the copy's
            ''' flags, orders or texts stay out of the original.
            ''' </summary>
            Public Function Clone() As EstZumenListBWWxStructure
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Clone = DirectCast(bf.Deserialize(st), EstZumenListBWWxStructure)
                End Using
            End Function
        End Class
        ''' <summary>
        ''' 柱継手リストのレイアウト設定
        ''' </summary>
        <Serializable()>
        Public Class EstZumenListCJJxStructure
            ''' <summary>
            ''' Defaults here differ from the lists above: Scale is 30 and the widths are 32 and 80.
            ''' They are written as integer literals, which widen to Double on assignment.
            ''' </summary>
            Public Title As String = "柱継手リスト"
            Public Scale As Double = 30
            Public WakuWidth1 As Double = 32
            Public WakuWidth2 As Double = 80
            Public WakuHeight1 As Double = 6
            Public WakuHeight2 As Double = 6
            Public WakuHeight3 As Double = 70
            Public WakuHeight4 As Double = 6

            ''' <summary>
            ''' Ten Item1OnOff flags, with the first five defaulting to 1 and the other five to 0.
            ''' </summary>
            Public Item1OnOff1 As Integer = 1
            Public Item1OnOff2 As Integer = 1
            Public Item1OnOff3 As Integer = 1
            Public Item1OnOff4 As Integer = 1
            Public Item1OnOff5 As Integer = 1
            Public Item1OnOff6 As Integer = 0
            Public Item1OnOff7 As Integer = 0
            Public Item1OnOff8 As Integer = 0
            Public Item1OnOff9 As Integer = 0
            Public Item1OnOff10 As Integer = 0
            Public Item1Order1 As Integer = 1
            Public Item1Order2 As Integer = 2
            Public Item1Order3 As Integer = 3
            Public Item1Order4 As Integer = 4
            Public Item1Order5 As Integer = 5
            Public Item1Order6 As Integer = 6
            Public Item1Order7 As Integer = 7
            Public Item1Order8 As Integer = 8
            Public Item1Order9 As Integer = 9
            Public Item1Order10 As Integer = EstZumenCtrlxTableVersion

            ''' <summary>
            ''' ItemText1 to ItemText11 form the first group of default texts in this class.
            ''' </summary>
            Public ItemText1 As String = "符　号"
            Public ItemText2 As String = "方　向"
            Public ItemText3 As String = "部　材"
            Public ItemText4 As String = "断　面"
            Public ItemText5 As String = "フランジ"
            Public ItemText6 As String = "ウェブ"
            Public ItemText7 As String = "備考１"
            Public ItemText8 As String = "備考２"
            Public ItemText9 As String = "備考３"
            Public ItemText10 As String = "備考４"
            Public ItemText11 As String = "備考５"

            ''' <summary>
            ''' ItemText12 to ItemText19 form a second group. ItemText14/15 and ItemText18/19 hold
            ''' the same pair of strings, so a reader can tell those pairs apart only by which field
            ''' it reads, not by their text.
            ''' </summary>
            Public ItemText12 As String = "X方向"
            Public ItemText13 As String = "Y方向"
            Public ItemText14 As String = "添　板"
            Public ItemText15 As String = "ボルト"
            Public ItemText16 As String = "h3"
            Public ItemText17 As String = "h4"
            Public ItemText18 As String = "添　板"
            Public ItemText19 As String = "ボルト"
            ''' <summary>
            ''' DanMsize defaults to 2.0, the same default used by EstZumenListGJJxStructure.
            ''' </summary>
            Public DanMsize As Double = 2.0
            Public AutoCalcSize As Integer = 0  '自動サイズ

            ''' <summary>
            ''' Copies this class, DanMsize and AutoCalcSize included, by the usual in-memory
            ''' serialize and deserialize round trip.
            ''' </summary>
            Public Function Clone() As EstZumenListCJJxStructure
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Clone = DirectCast(bf.Deserialize(st), EstZumenListCJJxStructure)
                End Using
            End Function
        End Class
        ''' <summary>
        ''' Mirrors EstZumenListCJJxStructure with less: three heights instead of four, nine
        ''' Item1OnOff/Item1Order pairs of which the first four default to 1, and fourteen ItemText
        ''' fields.
        ''' </summary>
        <Serializable()>
        Public Class EstZumenListGJJxStructure
            ''' <summary>
            ''' Scale defaults to 30 here, as in the CJJ class, and the widths to 20 and 70.
            ''' </summary>
            Public Title As String = "梁継手リスト"
            Public Scale As Double = 30
            Public WakuWidth1 As Double = 20
            Public WakuWidth2 As Double = 70
            Public WakuHeight1 As Double = 6
            Public WakuHeight2 As Double = 60
            Public WakuHeight3 As Double = 6

            Public Item1OnOff1 As Integer = 1
            Public Item1OnOff2 As Integer = 1
            Public Item1OnOff3 As Integer = 1
            Public Item1OnOff4 As Integer = 1
            Public Item1OnOff5 As Integer = 0
            Public Item1OnOff6 As Integer = 0
            Public Item1OnOff7 As Integer = 0
            Public Item1OnOff8 As Integer = 0
            Public Item1OnOff9 As Integer = 0
            Public Item1Order1 As Integer = 1
            Public Item1Order2 As Integer = 2
            Public Item1Order3 As Integer = 3
            Public Item1Order4 As Integer = 4
            Public Item1Order5 As Integer = 5
            Public Item1Order6 As Integer = 6
            Public Item1Order7 As Integer = 7
            Public Item1Order8 As Integer = 8
            Public Item1Order9 As Integer = 9

            Public ItemText1 As String = "符　号"
            Public ItemText2 As String = "部　材"
            Public ItemText3 As String = "断　面"
            Public ItemText4 As String = "フランジ"
            Public ItemText5 As String = "ウェブ"
            Public ItemText6 As String = "備考１"
            Public ItemText7 As String = "備考２"
            Public ItemText8 As String = "備考３"
            Public ItemText9 As String = "備考４"
            Public ItemText10 As String = "備考５"

            ''' <summary>
            ''' ItemText11/12 and ItemText13/14 repeat the same pair of default strings, as the
            ''' second text group of the CJJ class does.
            ''' </summary>
            Public ItemText11 As String = "添　板"
            Public ItemText12 As String = "ボルト"
            Public ItemText13 As String = "添　板"
            Public ItemText14 As String = "ボルト"
            Public DanMsize As Double = 2.0
            Public AutoCalcSize As Integer = 0  '自動サイズ

            ''' <summary>
            ''' Returns a separate instance built from the serialized bytes, so the nine flag/order
            ''' pairs can be edited on the copy alone.
            ''' </summary>
            Public Function Clone() As EstZumenListGJJxStructure
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Clone = DirectCast(bf.Deserialize(st), EstZumenListGJJxStructure)
                End Using
            End Function
        End Class
        ''' <summary>
        ''' The slab settings carry no Scale, DrawHeight, Item1OnOff, Item1Order or AutoCalcSize
        ''' fields. They hold only the title, four widths, two heights and eleven ItemText defaults.
        ''' </summary>
        <Serializable()>
        Public Class EstZumenListSSSxStructure
            Public Title As String = "スラブリスト"
            ''' <summary>
            ''' The four widths default to 20, 25, 25 and 30, and the two heights below both default
            ''' to 6.
            ''' </summary>
            Public WakuWidth1 As Double = 20.0
            Public WakuWidth2 As Double = 25.0
            Public WakuWidth3 As Double = 25.0
            Public WakuWidth4 As Double = 30.0
            Public WakuHeight1 As Double = 6.0
            Public WakuHeight2 As Double = 6.0
            Public ItemText1 As String = "符　号"
            Public ItemText2 As String = "床　厚"
            Public ItemText3 As String = "位　置"
            Public ItemText4 As String = "上端筋"
            Public ItemText5 As String = "下端筋"
            Public ItemText6 As String = "短辺方向配筋"
            Public ItemText7 As String = "長辺方向配筋"
            Public ItemText8 As String = "端部"
            Public ItemText9 As String = "中央"
            Public ItemText10 As String = "Ａｘ"
            Public ItemText11 As String = "Ａｙ"

            ''' <summary>
            ''' Deep-copies the slab settings. Because every field is a String or Double, the copy
            ''' behaves exactly like a field-by-field assignment would.
            ''' </summary>
            Public Function Clone() As EstZumenListSSSxStructure
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Clone = DirectCast(bf.Deserialize(st), EstZumenListSSSxStructure)
                End Using
            End Function
        End Class
        ''' <summary>
        ''' Twelve name strings, each defaulting to the same text as its own field suffix. For
        ''' example, TekNameD22 starts as "D22". A caller can overwrite any of them to change the
        ''' stored text without renaming the field.
        ''' </summary>
        <Serializable()>
        Public Class EstZumenTekkinNamexStructure
            Public TekNameD10 As String = "D10"
            Public TekNameD13 As String = "D13"
            Public TekNameD16 As String = "D16"
            Public TekNameD19 As String = "D19"
            Public TekNameD22 As String = "D22"
            Public TekNameD25 As String = "D25"
            Public TekNameD29 As String = "D29"
            Public TekNameD32 As String = "D32"
            Public TekNameD35 As String = "D35"
            Public TekNameD38 As String = "D38"
            Public TekNameD41 As String = "D41"
            Public TekNameD51 As String = "D51"

            ''' <summary>
            ''' Copies the twelve name strings into a new instance through the serializer.
            ''' </summary>
            Public Function Clone() As EstZumenTekkinNamexStructure
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Clone = DirectCast(bf.Deserialize(st), EstZumenTekkinNamexStructure)
                End Using
            End Function
        End Class
        ''' <summary>
        ''' One row record made of KIND, OrderNo, Fugo, ST, DAN and Width. It has exactly the same
        ''' six fields as EstDanLayWidGxStructure, yet the two are distinct types, so one cannot be
        ''' assigned to the other without copying field by field.
        ''' </summary>
        <Serializable()>
        Public Class EstDanLayWidCxStructure
            '部材種類
            Public KIND As String = ""
            '順番
            Public OrderNo As Integer = 0
            '符号
            Public Fugo As String = ""
            '上端下端別
            Public ST As String = ""
            '段
            Public DAN As Integer = 0
            'フランジ幅
            Public Width As Double = 0.0

            ''' <summary>
            ''' A row holds only value fields and strings, so the round trip yields a fully separate
            ''' row. Copying many rows this way creates one stream and one formatter per row.
            ''' </summary>
            Public Function Clone() As EstDanLayWidCxStructure
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Clone = DirectCast(bf.Deserialize(st), EstDanLayWidCxStructure)
                End Using
            End Function
        End Class

        ''' <summary>
        ''' This class is field-for-field identical to EstDanLayWidCxStructure and also needs this
        ''' attribute for its Clone to work.
        ''' </summary>
        <Serializable()>
        Public Class EstDanLayWidGxStructure
            '部材種類
            Public KIND As String = ""
            '順番
            Public OrderNo As Integer = 0
            '符号
            Public Fugo As String = ""
            '上端下端別
            Public ST As String = ""
            '段
            Public DAN As Integer = 0
            'フランジ幅
            Public Width As Double = 0.0

            ''' <summary>
            ''' Returns an independent copy of the row. Since its six fields match
            ''' EstDanLayWidCxStructure, the same copy behaviour holds for both row types.
            ''' </summary>
            Public Function Clone() As EstDanLayWidGxStructure
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Clone = DirectCast(bf.Deserialize(st), EstDanLayWidGxStructure)
                End Using
            End Function
        End Class
        ''' <summary>
        ''' スラブ上端筋の段組リスト構造体(スラブ梁かぶり幅用）
        ''' </summary>
        <Serializable()>
        Public Class EstDanGListSlabKaburixStructure
            'ユニークID
            Public ID As Integer = 0
            '部材種類
            Public KIND As String = ""
            '順番
            Public OrderNo As Integer = 0
            '符号
            Public Fugo As String = ""
            '階
            Public Kai As Integer = 0
            'スラブ左厚さ
            Public SlabAtuL As Double = 0.0
            'スラブ右厚さ
            Public SlabAtuR As Double = 0.0
            'スラブ左上端
            Public SlabLevelL As Double = 0.0
            'スラブ右上端
            Public SlabLevelR As Double = 0.0
            '梁左厚さ
            Public TeibanAtuL As Double
            '梁右厚さ
            Public TeibanAtuR As Double
            '左上端
            Public TeibanLevelL As Double
            '右上端
            Public TeibanLevelR As Double
            'かぶり幅上筋
            Public StpKaburiU As Double
            'かぶり幅下筋
            Public StpKaburiD As Double
            'かぶり幅左筋
            Public StpKaburiL As Double
            'かぶり幅右筋
            Public StpKaburiR As Double

            ''' <summary>
            ''' The TeibanAtu, TeibanLevel and StpKaburi fields have no initializer, but they still
            ''' start at 0.0, the Double default, just like the slab fields set explicitly to 0.0.
            ''' The clone carries over whatever values have been set since.
            ''' </summary>
            Public Function Clone() As EstDanGListSlabKaburixStructure
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Clone = DirectCast(bf.Deserialize(st), EstDanGListSlabKaburixStructure)
                End Using
            End Function
        End Class

        ''' <summary>
        ''' 文字リストCtrl構造体
        ''' </summary>
        <Serializable()>
        Public Class EstMojiListCtrlxStructure
            '表ID
            Public TableId As Integer = 0
            'テーブル名
            Public TableName As String = ""
            '適用
            Public UseFlag As String = ""
            'テーブルバージョン
            Public TableVersion As Integer = 0
            '共通
            Public Common As New EstMojiListCommonxStructure
            '梁位置名
            Public HariPosName As New EstMojiListHariPosNamexStructure
            '鉄筋名
            Public TekName As New EstMojiListTekkinNamexStructure
            'Cリスト
            Public ListCCC As New EstMojiListCCCxStructure
            'Gリスト
            Public ListGGG As New EstMojiListGGGxStructure
            'ブレースリスト
            Public ListBRA As New EstMojiListBRAxStructure
            '壁リスト
            Public ListWWW As New EstMojiListWWWxStructure
            '地下壁リスト
            Public ListBWW As New EstMojiListBWWxStructure
            'スラブリスト
            Public ListSSS As New EstMojiListSSSxStructure
            '開口補強リスト(配筋要領:梁貫通)
            Public ListKUI As New EstMojiListKUIxStructure
            '開口補強リスト(配筋要領:スラブ)
            Public ListKUS As New EstMojiListKUSxStructure
            '柱継手リスト
            Public ListCJJ As New EstMojiListCJJxStructure
            '梁継手リスト
            Public ListGJJ As New EstMojiListGJJxStructure

            ''' <summary>
            ''' Declaring the parameterized New below removes the implicit parameterless
            ''' constructor, so this empty one keeps New EstMojiListCtrlxStructure() available. The
            ''' field initializers still run for it, creating every nested list object.
            ''' </summary>
            Public Sub New()

            End Sub
            ''' <summary>
            ''' VB runs the field initializers before this body, so the nested list objects are
            ''' never Nothing after either constructor. TblVer is optional and defaults to 0, the
            ''' same as the field default. No access modifier is given, which makes a class
            ''' constructor Public.
            ''' </summary>
            Sub New(ByVal no As Integer, ByVal TblName As String, ByVal use As String, Optional TblVer As Integer = 0)
                ' Only the four header fields are taken from the arguments; every nested settings
                ' object keeps its own defaults.
                TableId = no
                TableName = TblName
                UseFlag = use
                TableVersion = TblVer
            End Sub

            ''' <summary>
            ''' Deep-copies the whole record, including every nested EstMojiList object, so changing
            ''' the copy's ListCCC, for example, leaves the original's ListCCC untouched. Serialize
            ''' succeeds only if each nested type is marked serializable as well; otherwise it
            ''' throws a SerializationException.
            ''' </summary>
            Public Function Clone() As EstMojiListCtrlxStructure
                Using st As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Clone = DirectCast(bf.Deserialize(st), EstMojiListCtrlxStructure)
                End Using
            End Function
        End Class
        ''' <summary>
        ''' 共通
        ''' </summary>
        <Serializable>
        Partial Public Class EstMojiListCommonxStructure
            'タイトル
            Public TitleOnOff As Integer = 1
            'タイトル高さ
            Public TitleHeight As Double = 15
            ''' <summary>
            ''' TitleAki defaults to 5, next to a title height of 15. Like the other sizes, it is a
            ''' Double with no range check here.
            ''' </summary>
            Public TitleAki As Double = 5
            ''' <summary>
            ''' The six KozaiMark strings start empty. The Serializable attribute on this class is
            ''' what lets it be copied as part of EstMojiListCtrlxStructure.Clone through that
            ''' record's Common field.
            ''' </summary>
            Public KozaiMark1 As String = ""
            Public KozaiMark2 As String = ""
            Public KozaiMark3 As String = ""
            Public KozaiMark4 As String = ""
            Public KozaiMark5 As String = ""
            Public KozaiMark6 As String = ""
        End Class

    End Class
End Namespace
