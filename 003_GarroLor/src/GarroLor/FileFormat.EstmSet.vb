' Holds the data classes for drawing layouts and for estimate settings and records, all plain
' public fields with defaults set by initializers. Each class with a Clone method deep-copies
' itself by writing the whole object graph to a MemoryStream with BinaryFormatter and reading it
' back, so every nested object and array element it reaches is copied too. This works only if each
' reachable type is marked Serializable. EstmSetxStructure nests three groups of settings, created
' eagerly. EstmConcxStructure links to EstmConcOpenxStructure items through its Open array and to
' EstmConcDupFxStructure items through Volume_.DupFFF, and both child types carry a ConcID next to
' their own ID.
Option Explicit On
Option Strict On
Imports SCLib
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

Namespace GarroLor
Partial Public Class FileFormat

    Partial Public Class LayoutListxStructure

        Partial Public Class ZumenListxStructure
            Public ZumenKind As Integer = 0 '図面種類(0:一般/1:梁せい機能)
            Public Ztitle As String = ""
            Public ViewOriginX As Double = 0.0R
            Public ViewOriginY As Double = 0.0R
            Public ZWidth As Double = 0.0R
            Public ZHeight As Double = 0.0R
            Public Fugo1 As Integer = 0
            Public Fugo2 As Integer = 0
            Public CantiFlag As Integer = 0
            Public StoryFrom As Integer = 0
            Public StoryTo As Integer = 0
            ''' <summary>
            ''' Declaring with upper bound 0 gives a one-element array, and the initializer puts no
            ''' object in that slot, so FugoData(0) and KaiData(0) are Nothing until something
            ''' assigns them.
            ''' </summary>
            Public FugoData(0) As FugoDataxStructure
            Public KaiData(0) As KaiDataxStructure
            Public TableVersion As Integer = 0 'テーブルバージョン

            ''' <summary>
            ''' Serializing Me and deserializing from the same stream builds a new graph that shares
            ''' no references with this one, including the FugoData and KaiData elements. If any
            ''' object it reaches is not serializable, Serialize throws and nothing is returned.
            ''' </summary>
            Public Function Clone() As ZumenListxStructure
                Using st As New MemoryStream()
                    Dim bf As New BinaryFormatter()
                    bf.Serialize(st, Me)
                    ' After Serialize the stream sits at its end, so it has to be rewound; without
                    ' this Deserialize would find no data and throw.
                    st.Position = 0
                    Return DirectCast(bf.Deserialize(st), ZumenListxStructure)
                End Using
            End Function

            <System.Serializable()>
            Public Class FugoDataxStructure
                Public Fugo As String = ""
                Public WakuWidth As Double = 0.0R
                Public isCanti As Integer = 0
                Public TableVersion As Integer = 0 'テーブルバージョン
                ''' <summary>
                ''' Field initializers run when New is called. BinaryFormatter rebuilds objects
                ''' without calling this constructor, so a clone takes every value from the stream,
                ''' including any that differ from the defaults.
                ''' </summary>
                Public Sub New()

                End Sub
                Public Function Clone() As FugoDataxStructure
                    Using st As New MemoryStream()
                        Dim bf As New BinaryFormatter()
                        bf.Serialize(st, Me)
                        st.Position = 0
                        Return DirectCast(bf.Deserialize(st), FugoDataxStructure)
                    End Using
                End Function
            End Class

            <System.Serializable()>
            Public Class KaiDataxStructure
                Public Kai As Integer = 0
                Public WakuHeight As Double = 0.0R
                Public MatomeKai As Integer = 0
                Public TableVersion As Integer = 0 'テーブルバージョン
                Public Sub New()

                End Sub
                Public Function Clone() As KaiDataxStructure
                    Using st As New MemoryStream()
                        Dim bf As New BinaryFormatter()
                        bf.Serialize(st, Me)
                        st.Position = 0
                        Return DirectCast(bf.Deserialize(st), KaiDataxStructure)
                    End Using
                End Function
            End Class

        End Class

    End Class

    ''' <summary>
    ''' One layout record that holds paper settings plus an array of drawing placements.
    ''' PaperLandscape starts True while the other numeric fields start at zero.
    ''' </summary>
    <System.Serializable()>
    Public Class LayoutFuseJikuxStructure
        Public LayoutName As String = ""
        Public PaperSizeType As Integer = 0
        Public PaperLandscape As Boolean = True
        Public PaperSizeW As Double = 0.0R
        Public PaperSizeH As Double = 0.0R
        ''' <summary>
        ''' Like the arrays above, this starts with length 1 and its single slot is Nothing.
        ''' </summary>
        Public ZumenFuseJiku(0) As ZumenFuseJikuxStructure
        Public TableVersion As Integer = 0 'テーブルバージョン

        Public Function Clone() As LayoutFuseJikuxStructure
            Using st As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Return DirectCast(bf.Deserialize(st), LayoutFuseJikuxStructure)
            End Using
        End Function

        <System.Serializable()>
        Public Class ZumenFuseJikuxStructure
            Public ZumenKind As Integer = 0 '図面種類(0:一般/1:梁せい機能)
            Public Ztitle As String = ""
            Public Zxo As Double = 0.0R
            Public Zyo As Double = 0.0R
            Public KijyunPos As Integer = 0
            Public Pos1x As Double = 0.0R
            Public Pos1y As Double = 0.0R
            Public Pos2x As Double = 0.0R
            Public Pos2y As Double = 0.0R
            Public ZWidth As Double = 0.0R
            Public ZHeight As Double = 0.0R
            Public Rot As Double = 0.0R
            Public Ipos As Integer = 0
            Public TitleHeight As Double = 0.0R
            Public FrameXYZ As String = ""
            Public FrameNo As Integer = 0
            Public Xs As Integer = 0
            Public Xe As Integer = 0
            Public Ys As Integer = 0
            Public Ye As Integer = 0
            Public Zs As Integer = 0
            Public Ze As Integer = 0
            Public ViewRCZ As Integer = 0
            Public ViewSZ As Integer = 0
            Public Idst As Double = 0.0R
            Public Ikyori As Double = 0.0R
            Public Scale1 As Double = 0.0R
            Public Scale2 As Double = 0.0R
            Public AutoCalcAki As Integer = 0
            Public AkiL As Double = 0.0R
            Public AkiD As Double = 0.0R
            Public AkiR As Double = 0.0R
            Public AkiU As Double = 0.0R
            Public SpaceOnOffL As Integer = 0
            Public TnameAreaL As Double = 0.0R
            Public SunpoAreaL As Double = 0.0R
            Public SpaceOnOffD As Integer = 0
            Public TnameAreaD As Double = 0.0R
            Public SunpoAreaD As Double = 0.0R
            Public SpaceOnOffR As Integer = 0
            Public TnameAreaR As Double = 0.0R
            Public SunpoAreaR As Double = 0.0R
            Public SpaceOnOffU As Integer = 0
            Public TnameAreaU As Double = 0.0R
            Public SunpoAreaU As Double = 0.0R
            ''' <summary>
            ''' Each LevelOnOff flag is paired with the Level value that follows it. All six flags
            ''' start at 1 while every value starts at 0.0, and BoxROnOff also starts at 1.
            ''' </summary>
            Public LevelOnOffFGG As Integer = 1
            Public LevelFGG As Double = 0.0R
            Public LevelOnOffFBB As Integer = 1
            Public LevelFBB As Double = 0.0R
            Public LevelOnOffGGG As Integer = 1
            Public LevelGGG As Double = 0.0R
            Public LevelOnOffBBB As Integer = 1
            Public LevelBBB As Double = 0.0R
            Public LevelOnOffFSS As Integer = 1
            Public LevelFSS As Double = 0.0R
            Public LevelOnOffSSS As Integer = 1
            Public LevelSSS As Double = 0.0R
            Public BoxROnOff As Integer = 1
            ''' <summary>
            ''' OrgTreeNo and the OrgAki fields are separate from AkiL/AkiD/AkiR/AkiU above. Nothing
            ''' in this class copies values between the two sets.
            ''' </summary>
            Public OrgTreeNo As Integer = 0
            Public OrgAkiL As Double = 0.0R
            Public OrgAkiD As Double = 0.0R
            Public OrgAkiR As Double = 0.0R
            Public OrgAkiU As Double = 0.0R
            Public TableVersion As Integer = 0 'テーブルバージョン
            ''' <summary>
            ''' Created at construction, so DrawData is not Nothing on a new placement, and Clone
            ''' copies it along with the rest. Its type must therefore be serializable too.
            ''' </summary>
            Public DrawData As New FuseJikuPropDrawDataxStructure
            Public Function Clone() As ZumenFuseJikuxStructure
                Using st As New MemoryStream()
                    Dim bf As New BinaryFormatter()
                    bf.Serialize(st, Me)
                    st.Position = 0
                    Return DirectCast(bf.Deserialize(st), ZumenFuseJikuxStructure)
                End Using
            End Function
        End Class

    End Class

    ''' <summary>
    ''' Groups the estimate settings under Conc, Rebar and Steel. Each is created with New, so a
    ''' fresh object can be read down to the leaf fields without a Nothing check, and Clone copies
    ''' all three subtrees.
    ''' </summary>
    <System.Serializable()>
    Public Class EstmSetxStructure
        Public Conc As New EstmSetxConcxStructure
        Public Rebar As New EstmSetxRebarxStructure
        Public Steel As New EstmSetxSteelxStructure

        Public Function Clone() As EstmSetxStructure
            Using st As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Return DirectCast(bf.Deserialize(st), EstmSetxStructure)
            End Using
        End Function

        <System.Serializable()>
        Public Class EstmSetxConcxStructure
            Public Hasi As New EstmSetxConcxHasixStructure
            Public Hari As New EstmSetxConcxHarixStructure
            Public KabeFormwork As New EstmSetxConcxKabeFormworkxStructure
            Public KabeVolume As New EstmSetxConcxKabeVolumexStructure

            <System.Serializable()>
            Public Class EstmSetxConcxHasixStructure

                ''' <summary>
                ''' Fields come in Flag/Area pairs. Each flag starts at 0 and each area at 1.0, so a
                ''' new object holds a full area value even while its flag is off.
                ''' </summary>
                Public HariDuplicateFlag As Integer = 0
                Public HariDuplicateArea As Double = 1.0R
                Public KabeDuplicateFlag As Integer = 0
                Public KabeDuplicateArea As Double = 1.0R

            End Class
            <System.Serializable()>
            Public Class EstmSetxConcxHarixStructure

                ''' <summary>
                ''' Same Flag/Area pairing and defaults as the class above, with a Kabe pair and a
                ''' Slab pair.
                ''' </summary>
                Public KabeDuplicateFlag As Integer = 0
                Public KabeDuplicateArea As Double = 1.0R
                Public SlabDuplicateFlag As Integer = 0
                Public SlabDuplicateArea As Double = 1.0R

            End Class
            <System.Serializable()>
            Public Class EstmSetxConcxKabeFormworkxStructure

                Public OpenFlag As Integer = 0
                ''' <summary>
                ''' Default is 0.5 with the flag at 0. The value is only an initializer and is not
                ''' checked against any range here.
                ''' </summary>
                Public OpenArea As Double = 0.5R

            End Class
            <System.Serializable()>
            Public Class EstmSetxConcxKabeVolumexStructure

                Public OpenFlag As Integer = 0
                ''' <summary>
                ''' Default is 0.05 with the flag at 0, set only by the initializer like OpenArea
                ''' above.
                ''' </summary>
                Public OpenVolume As Double = 0.05R

            End Class

        End Class
        <System.Serializable()>
        Public Class EstmSetxRebarxStructure
            Public Teishaku As New EstmSetxRebarxTeishakuxStructure
            ''' <summary>
            ''' HoopStpType starts at 1 and CapUseType at 0. Both are plain Integers with no range
            ''' check here.
            ''' </summary>
            Public HoopStpType As Integer = 1
            Public Tugite As New EstmSetxRebarxTugitexStructure
            Public CapUseType As Integer = 0

            <System.Serializable()>
            Public Class EstmSetxRebarxTeishakuxStructure
                ''' <summary>
                ''' Defaults are the string "D16", 7000.0 and 6000.0. The same three defaults appear
                ''' again as FutoKEI, FutoLength and HosoLength in both Tugite types below.
                ''' </summary>
                Public KEI As String = "D16"
                Public Length1 As Double = 7000.0R
                Public Length2 As Double = 6000.0R

            End Class
            <System.Serializable()>
            Public Class EstmSetxRebarxTugitexStructure
                ''' <summary>
                ''' Default is a reserved word in Visual Basic, so this field is spelled Default_,
                ''' and code elsewhere must use that spelling or brackets. Default_, GGG and FGG use
                ''' the Tugite1 type, while BBB and FBB use Tugite2, which has fewer fields.
                ''' </summary>
                Public Default_ As New EstmSetxRebarxTugite1xStructure
                Public GGG As New EstmSetxRebarxTugite1xStructure
                Public FGG As New EstmSetxRebarxTugite1xStructure
                Public BBB As New EstmSetxRebarxTugite2xStructure
                Public FBB As New EstmSetxRebarxTugite2xStructure

                <System.Serializable()>
                Public Class EstmSetxRebarxTugite1xStructure
                    ''' <summary>
                    ''' Tugite1 has OneNum, LengLength and LengNum, which Tugite2 lacks. Its other
                    ''' five fields match Tugite2 in name, type and default, so values can be copied
                    ''' field by field between the two only for those five.
                    ''' </summary>
                    Public OneNum As Double = 0.5R
                    Public LengLength As Double = 5000.0R
                    Public LengNum As Double = 0.5R
                    Public FutoKEI As String = "D16"
                    Public FutoLength As Double = 7000.0R
                    Public HosoLength As Double = 6000.0R
                    Public FutoNum As Double = 1.0R
                    Public HosoNum As Double = 1.0R
                End Class
                <System.Serializable()>
                Public Class EstmSetxRebarxTugite2xStructure
                    Public FutoKEI As String = "D16"
                    Public FutoLength As Double = 7000.0R
                    Public HosoLength As Double = 6000.0R
                    Public FutoNum As Double = 1.0R
                    Public HosoNum As Double = 1.0R
                End Class
            End Class

        End Class
        <System.Serializable()>
        Public Class EstmSetxSteelxStructure
            ''' <summary>
            ''' Both settings are Integers that start at 1. This class has no nested objects.
            ''' </summary>
            Public HariOsae As Integer = 1
            Public KobariOsae As Integer = 1
        End Class
    End Class
    ''' <summary>
    ''' Holds the header values and sheet switches for the estimate list. Kaisu, AvrHeight,
    ''' FoundDepth and the other descriptive fields are stored as strings, so no numeric parsing
    ''' happens here, while the five area fields are Doubles starting at 0.0.
    ''' </summary>
    <System.Serializable()>
    Public Class EstmListSetxStructure
        Public FirstFlag As Integer = 0
        Public Title As String = ""
        Public KozoKind As String = ""
        Public KozoType As String = ""
        Public Kaisu As String = ""
        Public AvrHeight As String = ""
        Public BuildArea As Double = 0.0R
        Public FloorArea As Double = 0.0R
        Public FoundArea As Double = 0.0R
        Public UnderArea As Double = 0.0R
        Public GroundArea As Double = 0.0R
        Public SpanName As String = ""
        Public FoundType As String = ""
        Public FoundDepth As String = ""
        Public KUIType As String = ""
        Public HirituTableType As Integer = 0
        ''' <summary>
        ''' Every SheetOnOff flag in this class starts at 1, and FirstFlag starts at 0.
        ''' </summary>
        Public SheetOnOff1 As Integer = 1
        Public SheetOnOff2 As Integer = 1
        Public SheetOnOff3 As Integer = 1
        Public SheetOnOff4 As Integer = 1
        Public SheetOnOff5 As Integer = 1
        Public SheetOnOff6 As Integer = 1
        Public SheetOnOff7 As Integer = 1
        Public SheetOnOff8 As Integer = 1
        Public SheetOnOff9 As Integer = 1
        Public SheetOnOff10 As Integer = 1
        Public SheetOnOff11 As Integer = 1
        Public SheetOnOff12 As Integer = 1
        Public SheetOnOff13 As Integer = 1
        Public SheetOnOff14 As Integer = 1
        Public SheetOnOff15 As Integer = 1
        Public SheetOnOff16 As Integer = 1
        Public SheetOnOffConc1 As Integer = 1
        Public SheetOnOffConc2 As Integer = 1
        Public SheetOnOffConc3 As Integer = 1
        Public SheetOnOffRebar1 As Integer = 1
        Public SheetOnOffRebar2 As Integer = 1
        Public SheetOnOffRebar3 As Integer = 1
        Public SheetOnOffSteel1 As Integer = 1
        Public SheetOnOffSteel2 As Integer = 1
        Public SheetOnOffSteel3 As Integer = 1
        Public SheetOnOffSteel4 As Integer = 1
        Public SheetOnOffSteel5 As Integer = 1
        Public SheetOnOffSteel6 As Integer = 1
        Public SheetOnOffSteel7 As Integer = 1
        Public SheetOnOffSteel8 As Integer = 1
        Public SheetOnOffSteel9 As Integer = 1
        Public Function Clone() As EstmListSetxStructure
            Using st As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Return DirectCast(bf.Deserialize(st), EstmListSetxStructure)
            End Using
        End Function
    End Class
    ''' <summary>
    ''' The numbering here picks up where EstmListSetxStructure leaves off: Conc4 follows Conc3,
    ''' Rebar4 follows Rebar3 and Steel10 follows Steel9, so the two classes together cover
    ''' Conc1–15, Rebar1–21 and Steel1–16.
    ''' </summary>
    <System.Serializable()>
    Public Class KonkyoListSetxStructure
        Public FirstFlag As Integer = 0
        Public SheetOnOffConc4 As Integer = 1
        Public SheetOnOffConc5 As Integer = 1
        Public SheetOnOffConc6 As Integer = 1
        Public SheetOnOffConc7 As Integer = 1
        Public SheetOnOffConc8 As Integer = 1
        Public SheetOnOffConc9 As Integer = 1
        Public SheetOnOffConc10 As Integer = 1
        Public SheetOnOffConc11 As Integer = 1
        Public SheetOnOffConc12 As Integer = 1
        Public SheetOnOffConc13 As Integer = 1
        Public SheetOnOffConc14 As Integer = 1
        Public SheetOnOffConc15 As Integer = 1
        Public SheetOnOffRebar4 As Integer = 1
        Public SheetOnOffRebar5 As Integer = 1
        Public SheetOnOffRebar6 As Integer = 1
        Public SheetOnOffRebar7 As Integer = 1
        Public SheetOnOffRebar8 As Integer = 1
        Public SheetOnOffRebar9 As Integer = 1
        Public SheetOnOffRebar10 As Integer = 1
        Public SheetOnOffRebar11 As Integer = 1
        Public SheetOnOffRebar12 As Integer = 1
        Public SheetOnOffRebar13 As Integer = 1
        Public SheetOnOffRebar14 As Integer = 1
        Public SheetOnOffRebar15 As Integer = 1
        Public SheetOnOffRebar16 As Integer = 1
        Public SheetOnOffRebar17 As Integer = 1
        Public SheetOnOffRebar18 As Integer = 1
        Public SheetOnOffRebar19 As Integer = 1
        Public SheetOnOffRebar20 As Integer = 1
        Public SheetOnOffRebar21 As Integer = 1
        Public SheetOnOffSteel10 As Integer = 1
        Public SheetOnOffSteel11 As Integer = 1
        Public SheetOnOffSteel12 As Integer = 1
        Public SheetOnOffSteel13 As Integer = 1
        Public SheetOnOffSteel14 As Integer = 1
        Public SheetOnOffSteel15 As Integer = 1
        Public SheetOnOffSteel16 As Integer = 1
        ''' <summary>
        ''' Starts at 1, the same as every SheetOnOff flag in this class, while FirstFlag starts at
        ''' 0.
        ''' </summary>
        Public ZeroViewFlag As Integer = 1
        Public Function Clone() As KonkyoListSetxStructure
            Using st As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Return DirectCast(bf.Deserialize(st), KonkyoListSetxStructure)
            End Using
        End Function
    End Class
    ''' <summary>
    ''' One concrete estimate record. The Layer1 and Layer2 tags mark which fields belong to which
    ''' level, and the Layer2 data sits in the Open array and in Volume_.DupFFF. Both child types
    ''' carry a ConcID, but nothing in this class sets it or checks it against ID.
    ''' </summary>
    <System.Serializable()>
    Public Class EstmConcxStructure
        Public ID As Integer = 0
        Public BuzaiType As Integer = 0
        Public Fugo As String = ""
        Public Kai As Integer = 0
        ''' <summary>
        ''' The grid positions X1/Y1/X2/Y2 are Integers, while Offset holds Double fields with the
        ''' same four names. They are separate values.
        ''' </summary>
        Public X1 As Integer = 0
        Public Y1 As Integer = 0
        Public X2 As Integer = 0
        Public Y2 As Integer = 0
        ''' <summary>
        ''' Created with New, so Offset is never Nothing on a new record, unlike the Offset field of
        ''' EstmRebarxStructure further down.
        ''' </summary>
        Public Offset As New OffsetxStructure
        Public BB As Double = 0R 'Layer1
        Public DD As Double = 0R 'Layer1
        Public HH1 As Double = 0R
        Public HH2 As Double = 0R
        Public Leng As Double = 0R
        Public LengHan As Double = 0R
        Public LengDeltGGG As Double = 0R
        Public AREA As Double = 0R 'Layer1
        ''' <summary>
        ''' Volume_ is an object holding Fks, Han, DeltCFT, DupFFF and DeltFGG, while Volume below
        ''' is a single Double. Visual Basic names ignore case, so the underscore is what tells them
        ''' apart, and nothing here works out one from the other.
        ''' </summary>
        Public Volume_ As New VolumexStructure 'Layer1
        Public OpenArea As Double = 0R 'Layer1
        ''' <summary>
        ''' On a new record OpenNum is 0 while Open.Length is 1, so the count and the array length
        ''' already differ at construction.
        ''' </summary>
        Public OpenNum As Integer = 0 'Layer1
        ''' <summary>
        ''' This is one slot that starts as Nothing. It is not pre-filled the way DupFFF is.
        ''' </summary>
        Public Open(0) As EstmConcOpenxStructure 'Layer2
        Public Volume As Double = 0R 'Layer1
        ''' <summary>
        ''' Katawaku is an object and KatawakuArea is a separate Double. No code in this class
        ''' computes the area from L and H.
        ''' </summary>
        Public Katawaku As New KatawakuxStructure 'Layer1
        Public KatawakuArea As Double = 0R 'Layer1
        Public Fc As String = ""

        ''' <summary>
        ''' The copy includes the Open elements, Volume_ with its DupFFF, Offset and Katawaku.
        ''' All of their types must be serializable.
        ''' </summary>
        Public Function Clone() As EstmConcxStructure
            ' An empty Open slot is written as a null element and comes back as Nothing in the
            ' copy. The filled DupFFF(0) comes back as a new object.
            Using st As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Return DirectCast(bf.Deserialize(st), EstmConcxStructure)
            End Using
        End Function

        <System.Serializable()>
        Public Class OffsetxStructure

            Public X1 As Double = 0R
            Public Y1 As Double = 0R
            Public X2 As Double = 0R
            Public Y2 As Double = 0R

        End Class

        <System.Serializable()>
        Public Class VolumexStructure
            ''' <summary>
            ''' All values start at 0. DupFFFNum and the DupFFF array sit between them, and DeltFGG
            ''' is declared after the array.
            ''' </summary>
            Public Fks As Double = 0R
            Public Han As Double = 0R
            Public DeltCFT As Double = 0R
            ''' <summary>
            ''' DupFFFNum is stored separately from DupFFF. Nothing here keeps the two in
            ''' step.
            ''' </summary>
            Public DupFFFNum As Integer = 0 'Layer2
            ''' <summary>
            ''' Upper bound 0 gives length 1, and the constructor below fills the slot. Code that
            ''' resizes it decides for itself whether later slots get objects.
            ''' </summary>
            Public DupFFF(0) As EstmConcDupFxStructure 'Layer2
            Public DeltFGG As Double = 0R
            ''' <summary>
            ''' Filling index 0 here means DupFFF(0) is not Nothing on a newly constructed
            ''' object. A BinaryFormatter copy does not run this constructor, but it keeps whatever
            ''' element was stored.
            ''' </summary>
            Public Sub New()
                DupFFF(0) = New EstmConcDupFxStructure
            End Sub
        End Class

        <System.Serializable()>
        Public Class KatawakuxStructure
            ''' <summary>
            ''' Ten Double fields, all starting at 0. This class has no Clone of its own and is
            ''' copied only as part of EstmConcxStructure.Clone.
            ''' </summary>
            Public L As Double = 0R
            Public H As Double = 0R
            Public DeltFFFG As Double = 0R
            Public DeltCCC As Double = 0R
            Public GGGt1 As Double = 0R
            Public GGGt2 As Double = 0R
            Public DeltGGG As Double = 0R
            Public GGGLD As Double = 0R
            Public GGGLB As Double = 0R
            Public Han As Double = 0R
        End Class

    End Class

    ''' <summary>
    ''' One Layer2 item for the Open array of a concrete record. ConcID is tagged Layer1 while the
    ''' other fields are tagged Layer2.
    ''' </summary>
    <System.Serializable()>
    Public Class EstmConcOpenxStructure 'Layer2
        Public ConcID As Integer = 0 'Layer1
        Public ID As Integer = 0  'Layer2
        Public Fugo As String = "" 'Layer2
        Public L As Double = 0R 'Layer2
        Public H As Double = 0R 'Layer2
        ''' <summary>
        ''' Both flags are Integers that start at 0. They are stored per item and not checked here.
        ''' </summary>
        Public DelAreaFlag As Integer = 0 'Layer2
        Public DelVolFlag As Integer = 0 'Layer2
        Public Function Clone() As EstmConcOpenxStructure
            Using st As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Return DirectCast(bf.Deserialize(st), EstmConcOpenxStructure)
            End Using
        End Function
    End Class

    <System.Serializable()>
    Public Class EstmConcDupFxStructure 'Layer2
        ''' <summary>
        ''' As in EstmConcOpenxStructure, ConcID is tagged Layer1 next to this item's own ID, and
        ''' nothing here keeps it equal to a record's ID.
        ''' </summary>
        Public ConcID As Integer = 0 'Layer1
        Public ID As Integer = 0 'Layer2
        Public DupFFFFugo As String = "" 'Layer2
        ''' <summary>
        ''' The DupFFF fields are Doubles that start at 0, and DupFFFFugo starts as an empty string.
        ''' </summary>
        Public DupFFFB1 As Double = 0R 'Layer2
        Public DupFFFB2 As Double = 0R 'Layer2
        Public DupFFFD As Double = 0R 'Layer2
        Public DupFFFLeng As Double = 0R 'Layer2
        Public Function Clone() As EstmConcDupFxStructure
            Using st As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(st, Me)
                st.Position = 0
                Return DirectCast(bf.Deserialize(st), EstmConcDupFxStructure)
            End Using
        End Function
    End Class

    <System.Serializable()>
    Partial Public Class EstmRebarxStructure
        ''' <summary>
        ''' None of these fields has an initializer, so on a new instance the Integers and Doubles
        ''' are 0, while the Strings, Offset and Asetu are Nothing. Reading FugoR.Length or
        ''' Offset.X1 before assigning them throws a NullReferenceException.
        ''' </summary>
        Public ID As Integer
        Public BuzaiType As Integer
        Public FugoR As String
        Public Kai As Integer
        Public X1 As Integer
        Public Y1 As Integer
        Public X2 As Integer
        Public Y2 As Integer
        ''' <summary>
        ''' Offset here is left as Nothing, unlike EstmConcxStructure, which creates its Offset with
        ''' New.
        ''' </summary>
        Public Offset As OffsetxStructure
        Public KEI As String
        Public LL As Double
        Public NN As Double
        Public WeightUnit As Double
        Public WeightHon As Double
        Public Weight As Double
        Public Pat As String
        Public BarMate As String
        Public Setuzoku_KEI As String
        Public Setuzoku_BarMate As String
        ''' <summary>
        ''' Tugi_Num is a Double, the same type as NN, and not an Integer like the grid positions
        ''' above.
        ''' </summary>
        Public Tugi_Num As Double
        Public Asetu As AsetuxStructure

    End Class

End Class
End Namespace
