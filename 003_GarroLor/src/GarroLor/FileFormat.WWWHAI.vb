' Defines serializable record classes for FileFormat. One kind is a polygon record: a corner
' count, a point list and an array of opening records. Another kind is a member record with start
' and end node IDs. There are also rebar, joint and anchorage detail types nested in
' GGGHAIxStructure. Constructors reset every field to zero, an empty string or a new child object,
' so most children exist as soon as an instance is created. The top-level records expose Clone,
' which deep-copies the whole object graph by serializing it with BinaryFormatter into memory and
' reading it back; that is why each nested class is marked Serializable. Many nested type names
' repeat under different parents, but each is a distinct type.
Option Strict Off
Option Explicit On
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Namespace GarroLor
Partial Public Class FileFormat

    Partial Public Class GGGHAIxStructure
        Partial Public Class KABURIxStructure
            ''' <summary>
            ''' Sets all four values to zero, so a fresh instance never carries values left over
            ''' from an earlier use.
            ''' </summary>
            Public Sub New()
                L = 0 : D = 0 : R = 0 : U = 0
            End Sub
        End Class

        ''' <summary>
        ''' Holds two independent TEKTEICHAKUxStructureSE records, St and En. Field initializers
        ''' create both before the class's constructor body runs, so neither is Nothing on a new
        ''' instance, and changing one never affects the other.
        ''' </summary>
        <Serializable()> Public Class TEKTEICHAKUxStructure
            Public St As New TEKTEICHAKUxStructureSE
            Public En As New TEKTEICHAKUxStructureSE
            <Serializable()> Public Class TEKTEICHAKUxStructureSE
                ''' <summary>
                ''' The constructor leaves Flag at 0, so a new record does not carry the value 1
                ''' that this comment gives for no input; code must set 1 explicitly to mark that
                ''' state.
                ''' </summary>
                Public Flag As Integer '定着詳細（1:未入力）
                Public KEI As Integer ' 直角/直角以外（1:直角）
                Public U1 As Integer ' 余長分割数（上段）
                Public U2 As Integer ' 余長分割数（中段）
                Public U3 As Integer ' 余長分割数（下段）
                Public D1 As Integer  ' 余長分割数（上段）
                Public D2 As Integer  ' 余長分割数（中段）
                Public D3 As Integer ' 余長分割数（下段）
                Public Sub New()
                    Flag = 0 : KEI = 0 : U1 = 0 : U2 = 0 : U3 = 0
                    D1 = 0 : D2 = 0 : D3 = 0
                End Sub
            End Class
        End Class

        ''' <summary>
        ''' There is no explicit constructor. Field initializers create NigeS, NigeE, TopYocho and
        ''' Hara and set AnchorMinLength to 0, so all four child objects exist on every new
        ''' instance.
        ''' </summary>
        <Serializable()> Public Class RebarxStructure
            Public NigeS As New RebarxNigexStructure
            Public NigeE As New RebarxNigexStructure
            Public TopYocho As New RebarxTopYochoxStructure
            Public AnchorMinLength As Double = 0#
            Public Hara As New RebarxHaraxStructure

            ''' <summary>
            ''' NigeS and NigeE both use this type, but each is a separate instance, so the start
            ''' and end each get their own six lengths.
            ''' </summary>
            <Serializable()> Public Class RebarxNigexStructure
                Public U1 As Double ' 余長(1段目上部)
                Public U2 As Double ' 余長(2段目上部)
                Public U3 As Double ' 余長(3段目上部)
                Public D1 As Double ' 余長(1段目下部)
                Public D2 As Double ' 余長(2段目下部)
                Public D3 As Double ' 余長(3段目下部)
                Public Sub New()
                    U1 = 0 : U2 = 0 : U3 = 0 : D1 = 0 : D2 = 0 : D3 = 0
                End Sub
            End Class

            <Serializable()> Public Class RebarxTopYochoxStructure
                Public Tanbu As Double '端部
                Public Chuou As Double '中央
                Public Sub New()
                    Tanbu = 0 : Chuou = 0
                End Sub
            End Class

            <Serializable()> Public Class RebarxHaraxStructure
                Public Yocho As Double '余長
                Public MinKEI As Integer   '追加段鉄筋径
                Public Teichaku As Double '追加段定着長
                Public Sub New()
                    Yocho = 0 : MinKEI = 0 : Teichaku = 0
                End Sub
            End Class

        End Class

        ''' <summary>
        ''' The F fields are Integer kinds and the L fields are Double lengths; all four start at 0
        ''' rather than being left to defaults.
        ''' </summary>
        <Serializable()> Public Class JointxStructure
            Public SF As Integer '開始端部ジョイント種別
            Public SL As Double '開始端部ジョイント長さ
            Public EF As Integer '終了端部ジョイント種別
            Public EL As Double '終了端部ジョイント長さ
            Public Sub New()
                SF = 0 : SL = 0 : EF = 0 : EL = 0
            End Sub
        End Class

        <Serializable()> Public Class SiguxStructure
            Public S As Integer ' 開始端部仕口面
            Public E As Integer '終了端部仕口面
            Public Sub New()
                S = 0 : [E] = 0
            End Sub
        End Class

        ''' <summary>
        ''' Four independent FUGOPOSxSUB entries are created by field initializers. This type
        ''' belongs to GGGHAIxStructure and is distinct from the same-named types nested in
        ''' WWWHAIxStructure, XWTHAIxStructure, BRATHAIxStructure and KOBTHAIxStructure. A value of
        ''' one therefore cannot be assigned to a field of another; it must be copied field by
        ''' field.
        ''' </summary>
        <Serializable()> Public Class FUGOPOSxStructure
            Public FuseU As New FUGOPOSxSUB
            Public FuseD As New FUGOPOSxSUB
            Public JikuX As New FUGOPOSxSUB
            Public JikuY As New FUGOPOSxSUB
            <Serializable()> Public Class FUGOPOSxSUB
                Public Flag As String
                Public Xpos As Double
                Public Ypos As Double
                Public Sub New()
                    ' Flag starts as an empty string rather than Nothing, so string comparisons
                    ' and Length checks on a fresh entry need no null test.
                    Flag = "" : Xpos = 0 : Ypos = 0
                End Sub
            End Class
        End Class


    End Class

' *******************************************

    <Serializable()> Public Class WWWHAIxStructure
        Public GroupId As Integer '配置ID
        Public BuildingId As Integer '部位
        Public BHID As Integer
        Public THID As Integer
        Public WFugo As String
        ''' <summary>
        ''' The parameterless constructor makes this a one-element array whose single slot is
        ''' Nothing, so code that reads Open(0) must test it for Nothing before using it.
        ''' </summary>
        Public Open() As WWKHAIxStructure
        ''' <summary>
        ''' Right after either constructor, Point.Length equals Corner + 1. With the parameterless
        ''' constructor Corner is 0 and Point has one empty slot; with ncorner = 3, Point has four
        ''' filled slots, Point(0) to Point(3). Nothing here keeps the two in step if either is
        ''' changed later.
        ''' </summary>
        Public Corner As Integer
        Public Point() As WWWPOINTxStructure
        Public Attribute As ATTxStructure
        Public Slit As SLITxStructure
        Public Thickness As FUKASIxStructure
        Public SideType As SideTypexStructure '片側仕口  0 は両側仕口
        Public FugoPos As FUGOPOSxStructure
        Public GUID As String

        Public Sub New()
            GroupId = 0 : BHID = 0 : THID = 0 : WFugo = ""
            ' The (0) is an upper bound, not a length, so this creates one element rather than an
            ' empty array; that element stays Nothing until assigned.
            Open = New WWKHAIxStructure(0) {}
            Corner = 0
            ' Unlike the ncorner overload, this only allocates the single slot and does not create
            ' a point in it.
            Point = New WWWPOINTxStructure(0) {}
            Attribute = New ATTxStructure
            Slit = New SLITxStructure
            Thickness = New FUKASIxStructure
            FugoPos = New FUGOPOSxStructure
            GUID = ""
            BuildingId = 0
            SideType = New SideTypexStructure
        End Sub
        ''' <summary>
        ''' Allocates Corner + 1 slots and fills each one with a new point, whose AutoFlag is 1. For
        ''' ncorner = 4 the array holds five points, Point(0) to Point(4). With ncorner = -1, ReDim
        ''' yields an empty array and the loop body never runs.
        ''' </summary>
        Public Sub New(ByVal ncorner As Integer)
            GroupId = 0 : BHID = 0 : THID = 0
            Open = New WWKHAIxStructure(0) {}
            Corner = ncorner
            ReDim Point(Corner)
            ' The loop bound is inclusive, matching ReDim's upper bound, so every slot from 0 to
            ' Corner receives its own instance and none is left Nothing.
            For idx = 0 To Corner
                Point(idx) = New WWWPOINTxStructure
            Next
            WFugo = ""
            Attribute = New ATTxStructure
            Slit = New SLITxStructure
            Thickness = New FUKASIxStructure
            FugoPos = New FUGOPOSxStructure
            GUID = ""
            BuildingId = 0
            SideType = New SideTypexStructure
        End Sub

        ''' <summary>
        ''' Makes a deep copy. BinaryFormatter writes the whole graph, including the Open and Point
        ''' arrays and every nested object, into a memory stream and reads it back, so the result
        ''' shares no mutable object with Me. Nothing slots in the arrays come back as Nothing.
        ''' Serialize throws a SerializationException if any object it reaches has a type without
        ''' the Serializable attribute.
        ''' </summary>
        Public Function Clone() As WWWHAIxStructure
            Using ms As MemoryStream = New MemoryStream()
                Dim bf = New BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Serialize leaves the stream positioned at its end. Without rewinding to 0,
                ' Deserialize would find no data and throw.
                ms.Position = 0
                ' The cast always matches, because the stream holds exactly the object just
                ' written. Using disposes the stream after the return value has been built.
                Return DirectCast(bf.Deserialize(ms), WWWHAIxStructure)
            End Using
        End Function

        <Serializable()> Public Class WWWPOINTxStructure
            Public NodeID As Integer  '節点番号
            Public Offset As OffsetxStructure
            ''' <summary>
            ''' Defaults to 1, not 0, unlike the other numeric fields of this record.
            ''' </summary>
            Public AutoFlag As Integer '自動取込フラグ
            Public Sub New()
                NodeID = 0
                Offset = New OffsetxStructure
                AutoFlag = 1
            End Sub

            <Serializable()> Public Class OffsetxStructure
                Public X As Double
                Public Y As Double
                Public Z As Double
                Public Sub New()
                    X = 0 : Y = 0 : Z = 0
                End Sub
                ''' <summary>
                ''' Copies the three coordinates into a new, independent offset, so later edits to
                ''' either object do not affect the other. Passing Nothing throws a
                ''' NullReferenceException when offdata.X is read.
                ''' </summary>
                Public Sub New(ByVal offdata As WWWPOINTxStructure.OffsetxStructure)
                    X = offdata.X
                    Y = offdata.Y
                    Z = offdata.Z
                End Sub
                Public Sub New(ByVal ox As Double, ByVal oy As Double, ByVal oz As Double)
                    X = ox
                    Y = oy
                    Z = oz
                End Sub
            End Class
        End Class

        <Serializable()> Public Class ATTxStructure
            Public Flag As Integer '属性フラグ '0:未定義 1:共通 2:指定
            Public HVID As Integer  '  開口ID番号
            Public Sub New()
                Flag = 0 : HVID = 0
            End Sub
        End Class

        ' スリット
        <Serializable()> Public Class SLITxStructure
            Public Sflag As Integer '壁開始
            Public Eflag As Integer '壁終了
            Public Bflag As Integer '梁開始と終了の位置はシェルよりスリット部が大きく無いとエラーになる可能性があるので追加
            Public SodeSflag As Integer '袖壁開始
            Public SodeEflag As Integer '袖壁終了
            Public OpenSflag As Integer '開口開始
            Public OpenEflag As Integer '開口終了
            Public Sub New()
                Bflag = 0 : Sflag = 0 : Sflag = 0
                SodeSflag = 0 : SodeEflag = 0 : OpenSflag = 0 : OpenEflag = 0
            End Sub
        End Class

        ''' <summary>
        ''' Holds only LW and RW. The type of the same name in KOBTHAIxStructure also has DW and UW,
        ''' and the two are distinct types.
        ''' </summary>
        <Serializable()> Public Class FUKASIxStructure
            Public LW As Double
            Public RW As Double
            Public Sub New()
                LW = 0 : RW = 0
            End Sub
        End Class

        <Serializable()> Public Class SideTypexStructure
            Public Left As Integer '左片側仕口
            Public Right As Integer '右片側仕口
            Public Sub New()
                Left = 0 : Right = 0
            End Sub
        End Class

        ''' <summary>
        ''' Field for field it matches GGGHAIxStructure.FUGOPOSxStructure, but it is a separate
        ''' type, and Clone restores values as this nested type.
        ''' </summary>
        <Serializable()> Public Class FUGOPOSxStructure
            Public FuseU As New FUGOPOSxSUB
            Public FuseD As New FUGOPOSxSUB
            Public JikuX As New FUGOPOSxSUB
            Public JikuY As New FUGOPOSxSUB
            <Serializable()> Public Class FUGOPOSxSUB
                Public Flag As String
                Public Xpos As Double
                Public Ypos As Double
                Public Sub New()
                    Flag = "" : Xpos = 0 : Ypos = 0
                End Sub
            End Class
        End Class

    End Class

    ''' <summary>
    ''' Element type of WWWHAIxStructure.Open. It has its own Clone, so a single opening can be
    ''' deep-copied without copying its parent record.
    ''' </summary>
    <Serializable()> Public Class WWKHAIxStructure
        Public GroupId As Integer  '通り芯ID
        Public WallID As Integer '壁心線ID
        Public Fugo As String
        Public Type As String
        Public Category As Integer
        Public StartX As Double
        Public StartY As Double
        Public StartXMode As String
        Public StartYMode As String
        Public Width As Double
        Public Height As Double
        Public OpenTTEK As WWWHAIxOPENTEK
        Public OpenYTEK As WWWHAIxOPENTEK
        Public OpenNTEK As WWWHAIxOPENTEK
        Public GUID As String

        Public Sub New()
            GroupId = 0 : WallID = 0 : Fugo = "" : Type = "" : Category = 0
            StartX = 0 : StartY = 0
            ' Both position modes start as the string J, not empty, unlike the other string fields
            ' of this class.
            StartXMode = "J" : StartYMode = "J" : Width = 0 : Height = 0
            ' All three WWWHAIxOPENTEK records are created here, so none of them is Nothing on a
            ' new opening, and each is a separate instance.
            OpenTTEK = New WWWHAIxOPENTEK : OpenYTEK = New WWWHAIxOPENTEK
            OpenNTEK = New WWWHAIxOPENTEK : GUID = ""
        End Sub

        Public Function Clone() As WWKHAIxStructure
            Using ms As MemoryStream = New MemoryStream()
                Dim bf = New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), WWKHAIxStructure)
            End Using
        End Function

        <Serializable()> Public Class WWWHAIxOPENTEK
            Public NUM As Integer
            Public KEI As String
            Public Length As Double
            Public Sub New()
                NUM = 0 : KEI = "" : Length = 0
            End Sub
        End Class

    End Class

' *******************************************

    <Serializable()> Public Class XWTHAIxStructure
        Public GroupId As Integer
        Public BuildingId As Integer '部位
        Public BHID As Integer
        Public THID As Integer
        Public WFugo As String
        ''' <summary>
        ''' Only the parameterless constructor allocates this array. The ncorner overload leaves it
        ''' Nothing, so code that uses that overload must assign Open before indexing or reading its
        ''' Length.
        ''' </summary>
        Public Open() As XWKHAIxStructure
        Public Corner As Integer
        Public Point() As XWWPOINTxStructure
        ''' <summary>
        ''' This record has no Attribute or Slit fields, unlike WWWHAIxStructure, so code moving
        ''' data between the two must drop or supply them.
        ''' </summary>
        Public Thickness As FUKASIxStructure
        Public SideType As SideTypexStructure '片側仕口  0 は両側仕口
        Public FugoPos As FUGOPOSxStructure
        Public GUID As String

        Public Sub New()
            GroupId = 0 : BHID = 0 : THID = 0 : WFugo = ""
            Open = New XWKHAIxStructure(0) {}
            Corner = 0
            Point = New XWWPOINTxStructure(0) {}
            Thickness = New FUKASIxStructure
            FugoPos = New FUGOPOSxStructure
            GUID = ""
            BuildingId = 0
            SideType = New SideTypexStructure
        End Sub
        ''' <summary>
        ''' Allocates Corner + 1 points as WWWHAIxStructure does; for ncorner = 2 that is Point(0)
        ''' to Point(2). Open is not assigned here.
        ''' </summary>
        Public Sub New(ByVal ncorner As Integer)
            GroupId = 0 : BHID = 0 : THID = 0 : Corner = ncorner
            ReDim Point(Corner)
            For idx = 0 To Corner
                Point(idx) = New XWWPOINTxStructure
            Next
            WFugo = ""
            Thickness = New FUKASIxStructure
            FugoPos = New FUGOPOSxStructure
            GUID = ""
            BuildingId = 0
            SideType = New SideTypexStructure
        End Sub

        ''' <summary>
        ''' Uses the same in-memory BinaryFormatter round trip as the other Clone methods; an Open
        ''' left Nothing is written as Nothing and comes back as Nothing.
        ''' </summary>
        Public Function Clone() As XWTHAIxStructure
            Using ms As MemoryStream = New MemoryStream()
                Dim bf = New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), XWTHAIxStructure)
            End Using
        End Function
        <Serializable()> Public Class XWWPOINTxStructure
            Public NodeID As Integer
            Public Offset As OffsetxStructure
            Public AutoFlag As Integer '自動取込フラグ
            Public Sub New()
                NodeID = 0
                Offset = New OffsetxStructure
                AutoFlag = 1
            End Sub

            ''' <summary>
            ''' Offers only the zeroing constructor, with no copy or three-value overload, so
            ''' copying an offset means assigning X, Y and Z one by one or cloning the parent
            ''' record.
            ''' </summary>
            <Serializable()> Public Class OffsetxStructure
                Public X As Double
                Public Y As Double
                Public Z As Double
                Public Sub New()
                    X = 0 : Y = 0 : Z = 0
                End Sub
            End Class

        End Class

        <Serializable()> Public Class FUKASIxStructure
            Public LW As Double
            Public RW As Double
            Public Sub New()
                LW = 0 : RW = 0
            End Sub
        End Class

        <Serializable()> Public Class SideTypexStructure
            Public Left As Integer '左片側仕口
            Public Right As Integer '右片側仕口
            Public Sub New()
                Left = 0 : Right = 0
            End Sub
        End Class
        <Serializable()> Public Class FUGOPOSxStructure
            Public FuseU As New FUGOPOSxSUB
            Public FuseD As New FUGOPOSxSUB
            Public JikuX As New FUGOPOSxSUB
            Public JikuY As New FUGOPOSxSUB
            <Serializable()> Public Class FUGOPOSxSUB
                Public Flag As String
                Public Xpos As Double
                Public Ypos As Double
                Public Sub New()
                    Flag = "" : Xpos = 0 : Ypos = 0
                End Sub
            End Class
        End Class

    End Class

    ''' <summary>
    ''' Mirrors WWKHAIxStructure field for field, but it is a distinct type used as the element of
    ''' XWTHAIxStructure.Open, so instances of one cannot stand in for the other.
    ''' </summary>
    <Serializable()> Public Class XWKHAIxStructure
        Public GroupId As Integer  '通り芯ID
        Public WallID As Integer '壁心線ID
        Public Fugo As String
        Public Type As String
        Public Category As Integer
        Public StartX As Double
        Public StartY As Double
        Public StartXMode As String
        Public StartYMode As String
        Public Width As Double
        Public Height As Double
        Public OpenTTEK As XWWHAIxOPENTEK
        Public OpenYTEK As XWWHAIxOPENTEK
        Public OpenNTEK As XWWHAIxOPENTEK
        Public GUID As String

        Public Sub New()
            GroupId = 0 : WallID = 0 : Fugo = "" : Type = "" : Category = 0
            StartX = 0 : StartY = 0
            ' As in WWKHAIxStructure, both modes start as J while the other strings start empty.
            StartXMode = "J" : StartYMode = "J" : Width = 0 : Height = 0
            OpenTTEK = New XWWHAIxOPENTEK : OpenYTEK = New XWWHAIxOPENTEK
            OpenNTEK = New XWWHAIxOPENTEK : GUID = ""
        End Sub

        Public Function Clone() As XWKHAIxStructure
            Using ms As MemoryStream = New MemoryStream()
                Dim bf = New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), XWKHAIxStructure)
            End Using
        End Function

        <Serializable()> Public Class XWWHAIxOPENTEK
            Public NUM As Integer
            Public KEI As String
            Public Length As Double
            Public Sub New()
                NUM = 0 : KEI = "" : Length = 0
            End Sub
        End Class

    End Class

    ''' <summary>
    ''' A record that runs from SNodeID to ENodeID with its own nested offset, attribute, level,
    ''' sigu, stretch and FUGOPOS types. Clone deep-copies all of them together.
    ''' </summary>
    <Serializable()> Public Class BRATHAIxStructure
        Public GID As Integer
        Public SNodeID As Integer
        Public ENodeID As Integer
        ''' <summary>
        ''' These start and end coordinates are Integer. With Option Strict Off, assigning a Double
        ''' compiles and is silently rounded to the nearest even integer on ties, so fractional
        ''' positions are lost.
        ''' </summary>
        Public StartX As Integer
        Public StartY As Integer
        Public EndX As Integer
        Public EndY As Integer
        Public Skai As Integer
        Public EndFloor As Integer
        Public Fugo As String
        Public Kind As Integer
        Public Shape As Integer
        Public GroupID As Integer
        Public Offset As OFFSETxStructure
        Public Attribute As ATTxStructure
        Public Level As LevelxStructure
        ''' <summary>
        ''' Uses BRATHAIxStructure.SiguxStructure, not the GGGHAIxStructure type of the same name,
        ''' even though both hold Integer S and E.
        ''' </summary>
        Public Sigu As SiguxStructure
        Public Angle As Double
        Public Stretch As StretchxStructure
        Public FugoPos As FUGOPOSxStructure
        Public GUID As String
        Public AutoFlagS As Integer  '自動取込フラグ 0:自動 1:手動
        Public AutoFlagE As Integer  '自動取込フラグ 0:自動 1:手動
        Public Sub New()
            GID = 0 : SNodeID = 0 : ENodeID = 0 : StartX = 0 : StartY = 0 : Skai = 0
            EndX = 0 : EndY = 0 : EndFloor = 0 : Fugo = ""
            Offset = New OFFSETxStructure
            Attribute = New ATTxStructure
            Level = New LevelxStructure
            Sigu = New SiguxStructure
            Angle = 0 : Stretch = New StretchxStructure
            FugoPos = New FUGOPOSxStructure : GUID = ""
            ' Both flags start at 1, the manual setting according to the comments on their fields,
            ' so a new record is not treated as auto-imported until a flag is set to 0.
            AutoFlagS = 1 : AutoFlagE = 1
            Kind = 0 : Shape = 0
        End Sub

        Public Function Clone() As BRATHAIxStructure
            Using ms As MemoryStream = New MemoryStream()
                Dim bf = New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), BRATHAIxStructure)
            End Using
        End Function

        <Serializable()> Public Class OFFSETxStructure
            Public SX As Double
            Public SY As Double
            Public SZ As Double
            Public EX As Double
            Public EY As Double
            Public EZ As Double
            Public Sub New()
                SX = 0 : SY = 0 : SZ = 0
                EX = 0 : EY = 0 : EZ = 0
            End Sub
        End Class

        <Serializable()> Public Class ATTxStructure
            Public Flag As Integer '属性フラグ '0:未定義 1:共通 2:指定
            Public HVID As Integer '開口ID番号
            Public Sub New()
                Flag = 0 : HVID = 0
            End Sub
        End Class

        ''' <summary>
        ''' S and E here are Double levels paired with the Osae string, while the sibling
        ''' SiguxStructure keeps S and E as Integer.
        ''' </summary>
        <Serializable()> Public Class LevelxStructure
            Public Osae As String
            Public S As Double
            Public E As Double
            Public Sub New()
                Osae = ""
                S = 0 : [E] = 0
            End Sub
        End Class

        <Serializable()> Public Class SiguxStructure
            Public S As Integer
            Public E As Integer
            Public Sub New()
                S = 0 : [E] = 0
            End Sub
        End Class

        <Serializable()> Public Class StretchxStructure
            Public S As Double
            Public E As Double
            Public Sub New()
                S = 0 : [E] = 0
            End Sub
        End Class

        <Serializable()> Public Class FUGOPOSxStructure
            Public FuseU As New FUGOPOSxSUB
            Public FuseD As New FUGOPOSxSUB
            Public JikuX As New FUGOPOSxSUB
            Public JikuY As New FUGOPOSxSUB
            <Serializable()> Public Class FUGOPOSxSUB
                Public Flag As String
                Public Xpos As Double
                Public Ypos As Double
                Public Sub New()
                    Flag = "" : Xpos = 0 : Ypos = 0
                End Sub
            End Class

        End Class

    End Class

    <Serializable()> Partial Public Class KOBTHAIxStructure

        ''' <summary>
        ''' STX, STY, ENX and ENY are Integer, while STXP, STYP, ENXP and ENYP are
        ''' Double. Under Option Strict Off, a fractional value stored in an Integer field is
        ''' rounded to even, so 2.5 becomes 2 and 3.5 becomes 4.
        ''' </summary>
        Public GID As Integer
        Public SNodeID As Integer
        Public ENodeID As Integer
        Public STX As Integer
        Public STY As Integer
        Public ENX As Integer
        Public ENY As Integer
        Public Z As Integer
        ''' <summary>
        ''' No code in this class keeps these Double coordinates in step with STX, STY, ENX and ENY;
        ''' the constructor zeroes both sets, and after that each set is written independently.
        ''' </summary>
        Public STXP As Double
        Public STYP As Double
        Public ENXP As Double
        Public ENYP As Double
        Public Fugo As String
        Public YoriRC As YORIxStructure
        Public Level As Double
        Public OffsetRC As OFFSETxStructure
        Public Fks As FUKASIxStructure
        ''' <summary>
        ''' This refers to KOBTHAIxStructure.KABURIxStructure, whose four values are Double.
        ''' </summary>
        Public Kbr As KABURIxStructure
        ''' <summary>
        ''' This is KOBTHAIxStructure.RebarxStructure. Its layout matches
        ''' GGGHAIxStructure.RebarxStructure, but the two are separate types.
        ''' </summary>
        Public Rebar As RebarxStructure
        Public Sigu As SiguxStructure
        Public Angle As Double
        Public OsaeS As String
        ''' <summary>
        ''' KOBTHAIxStructure.FUGOPOSxStructure declares only FuseU and FuseD here.
        ''' </summary>
        Public FugoPos As FUGOPOSxStructure
        Public GUID As String
        Public AutoFlagS As Integer  '自動取込フラグ 0:自動 1:手動
        Public AutoFlagE As Integer  '自動取込フラグ 0:自動 1:手動
        Public LoadCase As LoadCasexStructure
        Public Sub New()
            GID = 0 : SNodeID = 0 : ENodeID = 0 : STX = 0 : STXP = 0.0#
            STY = 0 : STYP = 0 : ENX = 0 : ENXP = 0 : ENY = 0 : ENYP = 0 : Z = 0 : Fugo = ""
            YoriRC = New YORIxStructure : Level = 0
            OffsetRC = New OFFSETxStructure : Fks = New FUKASIxStructure
            Kbr = New KABURIxStructure : Rebar = New RebarxStructure
            Sigu = New SiguxStructure : Angle = 0 : OsaeS = ""
            FugoPos = New FUGOPOSxStructure : GUID = ""
            AutoFlagS = 1 : AutoFlagE = 1
            LoadCase = New LoadCasexStructure
        End Sub

        ''' <summary>
        ''' The BinaryFormatter round trip reaches LoadCase and every other child, so each of their
        ''' types must be serializable for the copy to succeed; otherwise Serialize throws before
        ''' any object is returned.
        ''' </summary>
        Public Function Clone() As KOBTHAIxStructure
            Using ms As MemoryStream = New MemoryStream()
                Dim bf = New BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), KOBTHAIxStructure)
            End Using
        End Function

        <Serializable()> Public Class YORIxStructure
            Public T As String '位置
            Public S As Double '寄り量

            Public Sub New()
                T = "" : S = 0
            End Sub
        End Class

        <Serializable()> Public Class OFFSETxStructure
            Public SX As Double
            Public SY As Double
            Public SZ As Double
            Public EX As Double
            Public EY As Double
            Public EZ As Double

            Public Sub New()
                SX = 0 : SY = 0 : SZ = 0
                EX = 0 : EY = 0 : EZ = 0
            End Sub
        End Class

        ''' <summary>
        ''' Holds four values, LW, DW, RW and UW, all zeroed by the constructor, compared with two
        ''' in the types of the same name under WWWHAIxStructure and XWTHAIxStructure.
        ''' </summary>
        <Serializable()> Public Class FUKASIxStructure

            Public LW As Double
            Public DW As Double
            Public RW As Double
            Public UW As Double
            Public Sub New()
                LW = 0 : DW = 0 : RW = 0 : UW = 0
            End Sub
        End Class

        <Serializable()> Public Class KABURIxStructure

            Public L As Double
            Public D As Double
            Public R As Double
            Public U As Double
            Public Sub New()
                L = 0 : D = 0 : R = 0 : U = 0
            End Sub

        End Class

        ''' <summary>
        ''' As in the GGGHAIxStructure version, field initializers create every child and set
        ''' AnchorMinLength to 0 before any constructor code runs.
        ''' </summary>
        <Serializable()> Public Class RebarxStructure
            Public NigeS As New RebarxNigexStructure
            Public NigeE As New RebarxNigexStructure
            Public TopYocho As New RebarxTopYochoxStructure
            Public AnchorMinLength As Double = 0.0# ' 239：アンカー式の柱においてアンカーの見込み長さをオプション設定する
            Public Hara As New RebarxHaraxStructure

            <Serializable()> Public Class RebarxNigexStructure

                Public U1 As Double
                Public U2 As Double
                Public U3 As Double
                Public D1 As Double
                Public D2 As Double
                Public D3 As Double

                Public Sub New()
                    U1 = 0 : U2 = 0 : U3 = 0
                    D1 = 0 : D2 = 0 : D3 = 0
                End Sub
            End Class

            <Serializable()> Public Class RebarxTopYochoxStructure

                Public Tanbu As Double '端部
                Public Chuou As Double '中央

                Public Sub New()
                    Tanbu = 0 : Chuou = 0
                End Sub
            End Class

            <Serializable()> Public Class RebarxHaraxStructure

                Public Yocho As Double '余長
                Public MinKEI As Integer   '追加段鉄筋径
                Public Teichaku As Double '追加段定着長

                Public Sub New()
                    Yocho = 0 : MinKEI = 0 : Teichaku = 0
                End Sub

            End Class

        End Class

        <Serializable()> Public Class SiguxStructure

            Public S As Integer
            Public E As Integer

            Public Sub New()
                S = 0 : [E] = 0
            End Sub

        End Class

        <Serializable()> Partial Public Class FUGOPOSxStructure
            ''' <summary>
            ''' Field initializers create FuseU and FuseD, so both exist on a new instance before
            ''' any constructor code runs.
            ''' </summary>
            Public FuseU As New FUGOPOSxSUB
            Public FuseD As New FUGOPOSxSUB
            <Serializable()> Partial Public Class FUGOPOSxSUB
                Public Flag As String
                Public Xpos As Double
                Public Ypos As Double
            End Class
        End Class

    End Class

End Class
End Namespace
