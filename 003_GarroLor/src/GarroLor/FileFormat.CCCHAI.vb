' Declares the serializable record classes nested in FileFormat, each holding integer node ids and
' coordinates, a Fugo string and a set of grouped sub-objects. Every sub-object field is created
' with New at declaration, so a freshly constructed record never has a Nothing group. The five
' records differ in shape: NNNHAI and FCCHAI carry one NodeID and a Z, CCCHAI and PPTHAI carry a
' T/B node pair with top and bottom stages, and GGGHAI carries S/E node ids with start and end
' coordinates. Each outer class declares its own nested types, even where the layout repeats, and
' its Clone makes a deep copy through a BinaryFormatter round trip in memory.
Namespace GarroLor
Partial Public Class FileFormat

    ''' <summary>
    ''' One record per single node, with integer X, Y and Z. GID and NodeID default to 0, and each
    ''' group field below starts as its own empty instance.
    ''' </summary>
    <Serializable()> Public Class NNNHAIxStructure
        Public GID As Integer = 0
        Public NodeID As Integer = 0
        Public X As Integer = 0
        Public Y As Integer = 0
        Public Z As Integer = 0
        Public Fugo As String = ""
        Public Yori As New YORIxStructure
        Public Angle As Double = 0
        Public Level As New LevelxStructure
        Public Offset As New OffsetxStructure
        Public Fks As New FUKASIxStructure
        Public Cover As New KABURIxStructure
        Public FugoPos As New FUGOPOSxStructure

        Public GUID As String = ""
        ''' <summary>
        ''' AutoFlagB starts at 1 while the other numeric fields start at 0; Clone copies whatever
        ''' value it holds at the time.
        ''' </summary>
        Public AutoFlagB As Integer = 1
        ''' <summary>
        ''' Gets a deep copy by serializing the whole object graph into a memory stream and reading
        ''' it back, so nested groups come back as new instances. Changing clone.Level.Stage
        ''' therefore leaves the source record unchanged. Every type reachable from the fields must
        ''' carry Serializable, or Serialize throws a SerializationException, so a new field of an
        ''' unmarked type breaks Clone.
        ''' </summary>
        Public Function Clone() As NNNHAIxStructure
            Dim ReturnValue As NNNHAIxStructure
            Using ms As New System.IO.MemoryStream()
                Dim f As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                'シリアル化
                f.Serialize(ms, Me)
                ' Serialize leaves the stream positioned at its end. Rewinding lets Deserialize
                ' read from the first byte; without it there is nothing left to read and
                ' Deserialize throws.
                ms.Position = 0
                'デシリアル化して返す（Objectoを返す）
                ReturnValue = DirectCast(f.Deserialize(ms), NNNHAIxStructure)
            End Using
            ' The copy is fully built before the Using block disposes the stream, so returning it
            ' after disposal is fine.
            Return ReturnValue
        End Function

        ''' <summary>
        ''' This nested type is distinct from FCCHAIxStructure.YORIxStructure even though the two
        ''' share a name and fields. Moving values between the two record kinds has to be done field
        ''' by field, not by assigning the object.
        ''' </summary>
        <Serializable()> Public Class YORIxStructure
            Public Fx As String = ""
            Public Fy As String = ""
            Public X As Double = 0
            Public Y As Double = 0
        End Class
        <Serializable()> Public Class LevelxStructure
            Public Stage As Integer = 0
            Public LevelValue As Double = 0
        End Class
        <Serializable()> Public Class OffsetxStructure
            Public X As Double = 0
            Public Y As Double = 0
            Public Z As Double = 0
        End Class
        <Serializable()> Public Class FUKASIxStructure
            Public LW As Double = 0
            Public DW As Double = 0
            Public RW As Double = 0
            Public UW As Double = 0
            Public MW As Double = 0
        End Class
        <Serializable()> Public Class KABURIxStructure
            Public Com As Double = 0
            Public Top As Double = 0
            Public Bottom As Double = 0
        End Class

        ''' <summary>
        ''' Holds four FUGOPOSxSUB entries, each a flag string plus an X/Y pair of doubles. The same
        ''' layout is redeclared inside every record class as a separate type.
        ''' </summary>
        <Serializable()> Public Class FUGOPOSxStructure
            Public FuseU As New FUGOPOSxSUB
            Public FuseD As New FUGOPOSxSUB
            Public JikuX As New FUGOPOSxSUB
            Public JikuY As New FUGOPOSxSUB
            <Serializable()> Public Class FUGOPOSxSUB
                Public Flag As String = ""
                Public Xpos As Double = 0
                Public Ypos As Double = 0
            End Class
        End Class
    End Class

    ''' <summary>
    ''' Single-node record with the same basic shape as NNNHAIxStructure. It adds SectionType and
    ''' Teichaku, and its own Level, FUKASI and KABURI types have different fields.
    ''' </summary>
    <Serializable()> Public Class FCCHAIxStructure
        Public GID As Integer = 0
        Public NodeID As Integer = 0
        Public X As Integer = 0
        Public Y As Integer = 0
        Public Z As Integer = 0
        Public Fugo As String = ""
        ''' <summary>
        ''' SectionType has no initializer, so it starts at 0 like the initialized integers.
        ''' </summary>
        Public SectionType As Integer
        Public Yori As New YORIxStructure
        Public Angle As Double = 0
        Public Level As New LevelxStructure
        Public Offset As New OffsetxStructure
        Public Thickness As New FUKASIxStructure
        Public Kbr As New KABURIxStructure
        Public Teichaku As New TEKTEICHAKUxStructure
        Public FugoPos As New FUGOPOSxStructure

        Public GUID As String = ""
        Public AutoFlagB As Integer = 1
        ''' <summary>
        ''' Uses the same serialize-and-rewind round trip as NNNHAIxStructure.Clone. The nested
        ''' rebar entries and both Teichaku halves come back as fresh objects as well.
        ''' </summary>
        Public Function Clone() As FCCHAIxStructure
            Dim ReturnValue As FCCHAIxStructure
            Using ms As New System.IO.MemoryStream()
                Dim f As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                'シリアル化
                f.Serialize(ms, Me)
                ms.Position = 0
                'デシリアル化して返す（Objectoを返す）
                ReturnValue = DirectCast(f.Deserialize(ms), FCCHAIxStructure)
            End Using
            Return ReturnValue
        End Function
        ''' <summary>
        ''' The field order here (Fx, X, Fy, Y) differs from the NNNHAI version. BinaryFormatter
        ''' matches fields by name, so the order has no effect on Clone.
        ''' </summary>
        <Serializable()> Public Class YORIxStructure
            Public Fx As String = ""
            Public X As Double = 0
            Public Fy As String = ""
            Public Y As Double = 0
        End Class
        ''' <summary>
        ''' Holds one integer and two doubles, unlike NNNHAI's Stage/LevelValue pair, so level data
        ''' cannot be copied straight across.
        ''' </summary>
        <Serializable()> Public Class LevelxStructure
            Public KKAI As Integer = 0
            Public KLVL As Double = 0
            Public KLVL2 As Double = 0
        End Class
        <Serializable()> Public Class OffsetxStructure
            Public X As Double = 0
            Public Y As Double = 0
            Public Z As Double = 0
        End Class
        <Serializable()> Public Class FUKASIxStructure
            Public LW As Double = 0
            Public DW As Double = 0
            Public RW As Double = 0
            Public UW As Double = 0
            Public MW As Double = 0

            ''' <summary>
            ''' Five rebar entries, each with a KEI string, a NUM count and a LENG double. All of
            ''' them start empty or at 0.
            ''' </summary>
            Public TekM1 As New FUKASIxSURYO
            Public TekM2 As New FUKASIxSURYO
            Public TekM3 As New FUKASIxSURYO
            Public TekS1 As New FUKASIxSURYO
            Public TekS2 As New FUKASIxSURYO
            <Serializable()> Public Class FUKASIxSURYO
                Public KEI As String = ""
                Public NUM As Integer = 0
                Public LENG As Double = 0
            End Class
        End Class
        <Serializable()> Public Class KABURIxStructure
            Public L As Double = 0
            Public D As Double = 0
            Public R As Double = 0
            Public U As Double = 0
            Public M As Double = 0
        End Class
        ''' <summary>
        ''' Top and Btm each hold ten integers. The CCCHAI version keeps the same count but names
        ''' them Kind, Number, UpFirst and so on, and uses Bottom instead of Btm. Code that maps
        ''' between the two must pair the fields by position.
        ''' </summary>
        <Serializable()> Public Class TEKTEICHAKUxStructure
            Public Top As New TEKTEICHAKUxStructureTB
            Public Btm As New TEKTEICHAKUxStructureTB
            <Serializable()> Public Class TEKTEICHAKUxStructureTB
                Public KEI As Integer = 0
                Public EN As Integer = 0
                Public U1 As Integer = 0
                Public U2 As Integer = 0
                Public D1 As Integer = 0
                Public D2 As Integer = 0
                Public L1 As Integer = 0
                Public L2 As Integer = 0
                Public R1 As Integer = 0
                Public R2 As Integer = 0
            End Class
        End Class
        <Serializable()> Public Class FUGOPOSxStructure
            Public FuseU As New FUGOPOSxSUB
            Public FuseD As New FUGOPOSxSUB
            Public JikuX As New FUGOPOSxSUB
            Public JikuY As New FUGOPOSxSUB
            <Serializable()> Public Class FUGOPOSxSUB
                Public Flag As String = ""
                Public Xpos As Double = 0
                Public Ypos As Double = 0
            End Class
        End Class
    End Class

    ''' <summary>
    ''' Spans a pair of nodes, TNodeID and BNodeID, with TopStage and BottomStage. Several groups
    ''' (YoriRC, OffsetRC, Teichaku, Sigu) store matching top and bottom values side by side.
    ''' </summary>
    <Serializable()> Public Class CCCHAIxStructure
        Public GroupId As Integer = 0
        Public TNodeID As Integer = 0
        Public BNodeID As Integer = 0
        Public X As Integer = 0
        Public Y As Integer = 0
        Public TopStage As Integer = 0
        Public BottomStage As Integer = 0
        Public Fugo As String = ""
        Public SectionType As Integer
        Public YoriRC As New YoriRCxStructure
        Public AngleRC As Double = 0
        Public OffsetRC As New OFFSETxStructure
        Public Thickness As New FUKASIxStructure
        Public Kbr As New KABURIxStructure
        Public Teichaku As New TEKTEICHAKUxStructure
        Public AngleS As New AnglexStructure
        Public Joint As New JointxStructure
        Public Sigu As New SiguxStructure
        Public FugoPos As New FUGOPOSxStructure

        Public GUID As String = ""
        ''' <summary>
        ''' AutoFlagT and AutoFlagB are separate top and bottom flags, and both default to 1.
        ''' </summary>
        Public AutoFlagT As Integer = 1
        Public AutoFlagB As Integer = 1
        ''' <summary>
        ''' Deep copy by the same BinaryFormatter round trip. The AngleS, Joint and Sigu groups are
        ''' copied as new instances too.
        ''' </summary>
        Public Function Clone() As CCCHAIxStructure
            Dim ReturnValue As CCCHAIxStructure
            Using ms As New System.IO.MemoryStream()
                Dim f As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                'シリアル化
                f.Serialize(ms, Me)
                ms.Position = 0
                'デシリアル化して返す（Object）
                ReturnValue = DirectCast(f.Deserialize(ms), CCCHAIxStructure)
            End Using
            Return ReturnValue
        End Function
        ''' <summary>
        ''' Each direction string is followed by a top and a bottom double. For example, XDirection
        ''' pairs with TopX and BottomX.
        ''' </summary>
        <Serializable()> Public Class YoriRCxStructure
            Public XDirection As String = ""
            Public TopX As Double = 0
            Public BottomX As Double = 0
            Public YDirection As String = ""
            Public TopY As Double = 0
            Public BottomY As Double = 0
        End Class
        ''' <summary>
        ''' The T-prefixed triple and the B-prefixed triple are independent offsets, all starting at
        ''' 0.
        ''' </summary>
        <Serializable()> Public Class OFFSETxStructure
            Public TX As Double = 0
            Public TY As Double = 0
            Public TZ As Double = 0
            Public BX As Double = 0
            Public BY As Double = 0
            Public BZ As Double = 0
        End Class
        <Serializable()> Public Class FUKASIxStructure
            Public LW As Double = 0
            Public DW As Double = 0
            Public RW As Double = 0
            Public UW As Double = 0
            Public MW As Double = 0
            Public TekM1 As New FUKASIxSURYO
            Public TekM2 As New FUKASIxSURYO
            Public TekM3 As New FUKASIxSURYO
            Public TekS1 As New FUKASIxSURYO
            Public TekS2 As New FUKASIxSURYO
            <Serializable()> Public Class FUKASIxSURYO
                Public KEI As String = ""
                Public NUM As Integer = 0
                Public LENG As Double = 0
            End Class
        End Class
        <Serializable()> Public Class KABURIxStructure
            Public L As Double = 0
            Public D As Double = 0
            Public R As Double = 0
            Public U As Double = 0
            Public M As Double = 0
        End Class
        ''' <summary>
        ''' The ten integer fields per half follow a fixed up/down/left/right order with a first and
        ''' second value each, after Kind and Number.
        ''' </summary>
        <Serializable()> Public Class TEKTEICHAKUxStructure
            Public Top As New TEKTEICHAKUxStructureTB
            Public Bottom As New TEKTEICHAKUxStructureTB
            <Serializable()> Public Class TEKTEICHAKUxStructureTB
                Public Kind As Integer = 0
                Public Number As Integer = 0
                Public UpFirst As Integer = 0
                Public UpSecond As Integer = 0
                Public DownFirst As Integer = 0
                Public DownSecond As Integer = 0
                Public LeftFirst As Integer = 0
                Public LeftSecond As Integer = 0
                Public RightFirst As Integer = 0
                Public RightSecond As Integer = 0
            End Class
        End Class
        <Serializable()> Public Class AnglexStructure
            Public X As Double = 0
            Public Y As Double = 0
        End Class
        ''' <summary>
        ''' Flag is an integer and Pos a double, both 0 on a new record.
        ''' </summary>
        <Serializable()> Public Class JointxStructure
            Public Flag As Integer = 0
            Public Pos As Double = 0
        End Class
        ''' <summary>
        ''' The T and B integers parallel the record's top/bottom pairs elsewhere.
        ''' </summary>
        <Serializable()> Public Class SiguxStructure
            Public T As Integer = 0
            Public B As Integer = 0
        End Class
        <Serializable()> Public Class FUGOPOSxStructure
            Public FuseU As New FUGOPOSxSUB
            Public FuseD As New FUGOPOSxSUB
            Public JikuX As New FUGOPOSxSUB
            Public JikuY As New FUGOPOSxSUB
            <Serializable()> Public Class FUGOPOSxSUB
                Public Flag As String = ""
                Public Xpos As Double = 0
                Public Ypos As Double = 0
            End Class
        End Class
    End Class
    ''' <summary>
    ''' Uses the same node pair, stage and AutoFlagT/B fields as CCCHAIxStructure. It has no
    ''' SectionType, Thickness, Kbr, Teichaku or Joint, and its YoriRC holds only two doubles with
    ''' no direction strings.
    ''' </summary>
    <Serializable()> Public Class PPTHAIxStructure
        Public GID As Integer = 0
        Public TNodeID As Integer = 0
        Public BNodeID As Integer = 0
        Public X As Integer = 0
        Public Y As Integer = 0
        Public TopStage As Integer = 0
        Public BottomStage As Integer = 0
        Public Fugo As String = ""
        Public YoriRC As New YoriRCxStructure
        Public AngleRC As Double = 0
        Public OffsetRC As New OFFSETxStructure
        Public AngleS As New AnglexStructure
        Public Sigu As New SiguxStructure
        Public FugoPos As New FUGOPOSxStructure

        Public GUID As String = ""
        Public AutoFlagT As Integer = 1
        Public AutoFlagB As Integer = 1
        ''' <summary>
        ''' Deep copy by the same serialize, rewind and deserialize sequence as the other records.
        ''' </summary>
        Public Function Clone() As PPTHAIxStructure
            Dim ReturnValue As PPTHAIxStructure
            Using ms As New System.IO.MemoryStream()
                Dim f As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                'シリアル化
                f.Serialize(ms, Me)
                ms.Position = 0
                'デシリアル化して返す（Object）
                ReturnValue = DirectCast(f.Deserialize(ms), PPTHAIxStructure)
            End Using
            Return ReturnValue
        End Function
        <Serializable()> Public Class YoriRCxStructure
            Public X As Double = 0
            Public Y As Double = 0
        End Class
        <Serializable()> Public Class OFFSETxStructure
            Public TX As Double = 0
            Public TY As Double = 0
            Public TZ As Double = 0
            Public BX As Double = 0
            Public BY As Double = 0
            Public BZ As Double = 0
        End Class
        <Serializable()> Public Class AnglexStructure
            Public X As Double = 0
            Public Y As Double = 0
        End Class
        <Serializable()> Public Class SiguxStructure
            Public T As Integer = 0
            Public B As Integer = 0
        End Class
        <Serializable()> Public Class FUGOPOSxStructure
            Public FuseU As New FUGOPOSxSUB
            Public FuseD As New FUGOPOSxSUB
            Public JikuX As New FUGOPOSxSUB
            Public JikuY As New FUGOPOSxSUB
            <Serializable()> Public Class FUGOPOSxSUB
                Public Flag As String = ""
                Public Xpos As Double = 0
                Public Ypos As Double = 0
            End Class
        End Class
    End Class

    '基礎梁 ver.3.0対応
    <Serializable()> Partial Public Class GGGHAIxStructure
        ''' <summary>
        ''' Describes a span from SNodeID to ENodeID with start and end X/Y but a single Z.
        ''' Correction is a plain integer that starts at 0.
        ''' </summary>
        Public GroupId As Integer = 0
        Public SNodeID As Integer = 0
        Public ENodeID As Integer = 0
        Public StartX As Integer = 0
        Public StartY As Integer = 0
        Public EndX As Integer = 0
        Public EndY As Integer = 0
        Public Z As Integer = 0
        Public Correction As Integer = 0
        Public Fugo As String = ""
        ''' <summary>
        ''' Flag and HVID are integers grouped under ATT, both 0 by default.
        ''' </summary>
        Public ATT As New ATTxStructure
        Public OutIn As New OutInxStructure
        Public Level As Double = 0
        Public YoriRC As New YORIxStructure
        ''' <summary>
        ''' RcSlope and SUIHEIS share one type but are separate New instances, so writing one never
        ''' changes the other. BinaryFormatter keeps object identity, so if a caller points both
        ''' fields at one object, the clone shares one object too.
        ''' </summary>
        Public RcSlope As New SUIHEIxStructure
        Public DeLengRC As Double = 0
        Public OffsetRC As New OFFSETxStructure
        Public Cutoff As New CutoffxStructure
        Public Thickness As New FUKASIxStructure
        Public Kbr As New KABURIxStructure
        Public Teichaku As New TEKTEICHAKUxStructure
        Public Rebar As New RebarxStructure
        Public SideHold As String = ""
        Public SUIHEIS As New SUIHEIxStructure
        Public DeLengS As Double = 0
        Public Joint As New JointxStructure
        Public Sigu As New SiguxStructure
        Public FugoPos As New FUGOPOSxStructure

        Public GUID As String = ""
        ''' <summary>
        ''' AutoFlagS and AutoFlagE are separate start and end flags, each defaulting to 1.
        ''' </summary>
        Public AutoFlagS As Integer = 1
        Public AutoFlagE As Integer = 1
        ''' <summary>
        ''' Same round trip as the other Clone methods. It carries over the TekH entry along with
        ''' the five shared rebar entries.
        ''' </summary>
        Public Function Clone() As GGGHAIxStructure
            Dim ReturnValue As GGGHAIxStructure
            Using ms As New System.IO.MemoryStream()
                Dim f As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                'シリアル化
                f.Serialize(ms, Me)
                ms.Position = 0
                'デシリアル化して返す（Object）
                ReturnValue = DirectCast(f.Deserialize(ms), GGGHAIxStructure)
            End Using
            Return ReturnValue
        End Function
        <Serializable()> Public Class ATTxStructure
            Public Flag As Integer = 0
            Public HVID As Integer = 0
        End Class
        <Serializable()> Public Class OutInxStructure
            Public S As String = ""
            Public E As String = ""
        End Class
        <Serializable()> Public Class YORIxStructure
            ''' <summary>
            ''' T defaults to "C", the only string field in these records with a non-empty default.
            ''' Code that tests T on a new record sees that value rather than an empty string.
            ''' </summary>
            Public T As String = "C"
            Public S As Double = 0
        End Class
        <Serializable()> Public Class SUIHEIxStructure
            Public S As Double = 0
            Public E As Double = 0
        End Class
        <Serializable()> Public Class OFFSETxStructure
            Public SX As Double = 0
            Public SY As Double = 0
            Public SZ As Double = 0
            Public EX As Double = 0
            Public EY As Double = 0
            Public EZ As Double = 0
        End Class
        <Serializable()> Public Class CutoffxStructure
            Public S As Double = 0
            Public E As Double = 0
        End Class
        ''' <summary>
        ''' Holds four widths, LW, DW, RW and UW, with no MW, unlike the column-style FUKASI types
        ''' above.
        ''' </summary>
        <Serializable()> Public Class FUKASIxStructure
            Public LW As Double = 0
            Public DW As Double = 0
            Public RW As Double = 0
            Public UW As Double = 0
            '鉄筋量
            Public TekM1 As New FUKASIxSURYO
            Public TekM2 As New FUKASIxSURYO
            Public TekM3 As New FUKASIxSURYO
            Public TekS1 As New FUKASIxSURYO
            Public TekS2 As New FUKASIxSURYO
            ''' <summary>
            ''' Only this record's rebar quantities include TekH, in addition to the five entries
            ''' shared with the column and footing records.
            ''' </summary>
            Public TekH As New FUKASIxSURYO
            <Serializable()> Public Class FUKASIxSURYO
                Public KEI As String = ""
                Public NUM As Integer = 0          '本数
                Public LENG As Double = 0          '長さ
            End Class
        End Class
        <Serializable()> Partial Public Class KABURIxStructure
            Public L As Double
            Public D As Double
            Public R As Double
            Public U As Double
        End Class
    End Class

End Class
End Namespace
