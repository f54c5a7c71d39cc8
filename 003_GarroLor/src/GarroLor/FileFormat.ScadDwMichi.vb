' Defines serializable settings holders: font choices, Yoko/Tate number pairs grouped under Fuse,
' Jiku, FuseColumn and JikuDetail, a SlitMark text setting, rotation angle ranges, a long table of
' processing parameters, and groups of Wsun values. Owner classes create their nested holders in
' field initializers and fill default numbers in their constructors, so a newly built owner needs
' no further setup before use. Each nested class has a Clone that round-trips the object through a
' BinaryFormatter in memory, giving a deep copy of the whole nested graph. Every holder gets its
' own child instances, so no two owners share state.
Namespace GarroLor
Partial Public Class FileFormat

    Partial Public Class ScadDwMfontxItemxStructure
        ''' <summary>
        ''' Puts the font fields at an empty name and zero flags. A constructor runs only on New;
        ''' BinaryFormatter does not call it when Clone deserializes, so a clone keeps the source's
        ''' current values instead of these defaults.
        ''' </summary>
        Public Sub New()
            FontName = ""
            Style = 0
            UnderLine = 0
            Strikethrough = 0
        End Sub

        ''' <summary>
        ''' Makes a deep copy by serializing the whole object graph into memory and reading it back.
        ''' Nested objects come back as new instances. This works only if every type reachable from
        ''' the instance is marked Serializable, or Serialize throws.
        ''' </summary>
        Public Function Clone() As ScadDwMfontxItemxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Serialize leaves the stream positioned at its end, and Deserialize reads from
                ' the current position. Without this rewind it would find no data and throw.
                ms.Position = 0
                ' Deserialize returns Object, so the result is cast back to the concrete type. The
                ' Using block disposes the memory stream after the value is returned.
                Return CType(bf.Deserialize(ms), ScadDwMfontxItemxStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadDwMfontxKanjiANxStructure
        ''' <summary>
        ''' Kanji and AN each get their own item instance, so a change to one font never shows in
        ''' the other. Clone duplicates both.
        ''' </summary>
        Public Kanji As New ScadDwMfontxItemxStructure
        Public AN As New ScadDwMfontxItemxStructure

        Public Function Clone() As ScadDwMfontxKanjiANxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadDwMfontxKanjiANxStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadDwMichixStructure
        ''' <summary>
        ''' TblID starts at 0. Nothing in these classes assigns it.
        ''' </summary>
        Public TblID As Integer = 0
        Public Fuse As New ScadDwMichixFusexStructure
        Public Jiku As New ScadDwMichixJikuxStructure
        Public FuseColumn As New ScadDwMichixFuseColumnxStructure
        Public JikuDetail As New ScadDwMichixJikuDetailxStructure

        ''' <summary>
        ''' Fills the default pairs. Jiku and JikuDetail receive identical numbers: F 2.5/1, C
        ''' 2.0/1.2, G 1.2/0.2, W 2.3/2.3. Fuse uses different C values (0.5/0.5) and splits G and W
        ''' into X and Y pairs with the same numbers for both. Its W pair has Tate 0.2, while Jiku.W
        ''' has 2.3. Changing a default here affects only objects created with New, not clones or
        ''' deserialized data.
        ''' </summary>
        Public Sub New()
            Fuse.F.Yoko = 2.5
            Fuse.F.Tate = 1
            Fuse.C.Yoko = 0.5
            Fuse.C.Tate = 0.5
            Fuse.GX.Yoko = 1.2
            Fuse.GX.Tate = 0.2
            Fuse.GY.Yoko = 1.2
            Fuse.GY.Tate = 0.2
            Fuse.WX.Yoko = 2.3
            Fuse.WX.Tate = 0.2
            Fuse.WY.Yoko = 2.3
            Fuse.WY.Tate = 0.2
            Jiku.F.Yoko = 2.5
            Jiku.F.Tate = 1
            Jiku.C.Yoko = 2.0
            Jiku.C.Tate = 1.2
            Jiku.G.Yoko = 1.2
            Jiku.G.Tate = 0.2
            Jiku.W.Yoko = 2.3
            Jiku.W.Tate = 2.3
            ' FuseColumn has only a C pair, set to 2.5 in both directions.
            FuseColumn.C.Yoko = 2.5
            FuseColumn.C.Tate = 2.5
            JikuDetail.F.Yoko = 2.5
            JikuDetail.F.Tate = 1
            JikuDetail.C.Yoko = 2.0
            JikuDetail.C.Tate = 1.2
            JikuDetail.G.Yoko = 1.2
            JikuDetail.G.Tate = 0.2
            JikuDetail.W.Yoko = 2.3
            JikuDetail.W.Tate = 2.3
        End Sub

        Public Function Clone() As ScadDwMichixStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadDwMichixStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadDwMichixItemxStructure
        ''' <summary>
        ''' A pair of Doubles that starts at 0 when built on its own. ScadDwMichixStructure
        ''' overwrites every pair it owns in its constructor.
        ''' </summary>
        Public Yoko As Double = 0
        Public Tate As Double = 0
        Public Function Clone() As ScadDwMichixItemxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadDwMichixItemxStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadDwMichixFusexStructure
        ''' <summary>
        ''' Unlike the Jiku classes, which have single G and W pairs, Fuse holds separate X and Y
        ''' variants, so it has six pairs instead of four.
        ''' </summary>
        Public F As New ScadDwMichixItemxStructure
        Public C As New ScadDwMichixItemxStructure
        Public GX As New ScadDwMichixItemxStructure
        Public GY As New ScadDwMichixItemxStructure
        Public WX As New ScadDwMichixItemxStructure
        Public WY As New ScadDwMichixItemxStructure

        Public Function Clone() As ScadDwMichixFusexStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadDwMichixFusexStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadDwMichixJikuxStructure
        ''' <summary>
        ''' Same shape as ScadDwMichixJikuDetailxStructure. The two are distinct types, so an
        ''' instance of one cannot be assigned to a field of the other.
        ''' </summary>
        Public F As New ScadDwMichixItemxStructure
        Public C As New ScadDwMichixItemxStructure
        Public G As New ScadDwMichixItemxStructure
        Public W As New ScadDwMichixItemxStructure

        Public Function Clone() As ScadDwMichixJikuxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadDwMichixJikuxStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadDwMichixFuseColumnxStructure
        ''' <summary>
        ''' The only pair in this class. ScadDwMichixStructure sets it to 2.5/2.5.
        ''' </summary>
        Public C As New ScadDwMichixItemxStructure

        Public Function Clone() As ScadDwMichixFuseColumnxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadDwMichixFuseColumnxStructure)
            End Using
        End Function
    End Class
    <Serializable()>
    Public Class ScadDwMichixJikuDetailxStructure
        ''' <summary>
        ''' Holds its own four pairs, separate from Jiku. Editing Jiku never changes JikuDetail,
        ''' even though their defaults match.
        ''' </summary>
        Public F As New ScadDwMichixItemxStructure
        Public C As New ScadDwMichixItemxStructure
        Public G As New ScadDwMichixItemxStructure
        Public W As New ScadDwMichixItemxStructure

        Public Function Clone() As ScadDwMichixJikuDetailxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadDwMichixJikuDetailxStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadDwMsltxStructure
        Public TblID As Integer = 0
        ''' <summary>
        ''' Defaults for a new object: SlitMark is a one-character string, the two sizes are 3.0 and
        ''' 85.0, and the style, underline and strikethrough flags are 0. These values are set by
        ''' field initializers, which BinaryFormatter skips, so a clone carries the source's values.
        ''' </summary>
        Public SlitMark As String = "▲"
        Public SizeTate As Double = 3.0
        Public SizeHi As Double = 85.0
        ''' <summary>
        ''' The default font name is stored as a literal string. It is not checked against installed
        ''' fonts anywhere in these classes.
        ''' </summary>
        Public FontName As String = "ＭＳ ゴシック"
        Public Style As Integer = 0
        Public UnderLine As Integer = 0
        Public Strikethrough As Integer = 0

        Public Function Clone() As ScadDwMsltxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadDwMsltxStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadDwMrotxStructure
        Public TblID As Integer = 0
        ''' <summary>
        ''' RotOnOff starts at 1. RecNum starts at 1, which matches the single area entry the
        ''' constructor creates.
        ''' </summary>
        Public RotOnOff As Integer = 1
        Public RecNum As Integer = 1
        ''' <summary>
        ''' The array is used 1-based. Entries are read from index 1 up to RecNum, and slot 0 is
        ''' left unused.
        ''' </summary>
        Public RotArea() As ScadDwMrotAreaxStructure
        Public Sub New()
            ' ReDim RotArea(1) allocates indexes 0 and 1. Only index 1 receives an object, so
            ' RotArea(0) stays Nothing, and Clone preserves that Nothing. For example, after New,
            ' RotArea.Length is 2, RotArea(1).StartAngle is 132.7, and RotArea(1).EndAngle is
            ' 224.4.
            ReDim RotArea(1)
            RotArea(1) = New ScadDwMrotAreaxStructure(132.7, 224.4)
        End Sub
        ''' <summary>
        ''' The deep copy includes the array and each area object in it. Resizing or editing the
        ''' clone's RotArea leaves the original array untouched.
        ''' </summary>
        Public Function Clone() As ScadDwMrotxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadDwMrotxStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadDwMrotAreaxStructure
        Public StartAngle As Double = 0
        Public EndAngle As Double = 0
        ''' <summary>
        ''' This parameterless constructor leaves both angles at 0. It exists alongside the
        ''' two-argument overload, so code can still call New with no arguments.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' SR becomes StartAngle and ER becomes EndAngle without any check. Nothing here requires
        ''' the start angle to be smaller than the end angle.
        ''' </summary>
        Public Sub New(ByVal SR As Double, ByVal ER As Double)
            Me.StartAngle = SR
            Me.EndAngle = ER
        End Sub
        Public Function Clone() As ScadDwMrotAreaxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadDwMrotAreaxStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadKakoParxStructure
        Public TblID As Integer = 0
        ''' <summary>
        ''' Every field has its default set by a field initializer. All are Doubles except
        ''' HariMageAge and HashiraHook, which are Integers that start at 1.
        ''' </summary>
        Public Tkin1 As Double = 40.0
        Public Tkin2 As Double = 35.0
        Public HoopPit As Double = 150.0
        Public HantTei As Double = 0.0
        Public Hasi1 As Double = 15.0
        Public Hasi2 As Double = 0.0
        Public Hasi3 As Double = 6.0
        Public Hasi4 As Double = 1.0
        Public Hari1 As Double = 8.0
        Public Hari2 As Double = 8.0
        Public Hari3 As Double = 6.0
        Public Hari4 As Double = 1.0
        Public DSUN1 As Double = 1.0
        Public DSUN2 As Double = 8.0
        Public DSUN3 As Double = 1.0
        Public DSUN4 As Double = 8.0
        Public MojiW As Double = 1.0
        Public Keibai As Double = 1.5
        Public HariW As Double = 200.0
        Public LinC1 As Double = 0.2
        Public LinC2 As Double = 0.2
        Public LinC3 As Double = 60.0
        Public LinC4 As Double = 10.0
        Public LinC5 As Double = 6.0
        Public LinG1 As Double = 0.2
        Public LinG2 As Double = 60.0
        Public LinG3 As Double = 10.0
        Public LinY As Double = 2.0
        Public HariMageAge As Integer = 1
        Public HashiraHook As Integer = 1
        Public DtlHikC1 As Double = 90.0
        Public DtlHikC2 As Double = 30.0
        Public DtlHikG1 As Double = 90.0
        Public DtlHikG2 As Double = 30.0
        Public DtlHikG3 As Double = 5.0
        ''' <summary>
        ''' The HikIti values, and the HikLng values just below, default to negative numbers. They
        ''' are stored as given, with no range check in this class.
        ''' </summary>
        Public HikItiC1 As Double = -0.1
        Public HikItiC2 As Double = -0.1
        Public HikItiC3 As Double = -0.2
        Public HikItiC4 As Double = -0.2
        Public HikItiG1 As Double = -0.1
        Public HikItiG2 As Double = -0.4
        Public HikItiG3 As Double = -0.1
        Public HikItiG4 As Double = -0.2
        Public HikItiG5 As Double = -0.2
        Public HikItiG6 As Double = -0.2
        Public HikLngC As Double = -1.0
        Public HikLngG As Double = -1.0
        Public MojiOffset As Double = 1.0
        ''' <summary>
        ''' CutOffset defaults to 20.0. It is the last field, so it is the last value written into
        ''' the binary stream when the object is cloned.
        ''' </summary>
        Public CutOffset As Double = 20.0

        Public Function Clone() As ScadKakoParxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadKakoParxStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadMListWxStructure
        ''' <summary>
        ''' Fifteen Wsun groups of six sizes. SCC, SPP, SGG, SCG, SBB and SCB hold one value each,
        ''' and the others hold 6 to 18 values, as their type names show.
        ''' </summary>
        Public TblID As Integer = 0
        Public SCC As New ScadMListWxWsun1xStructure
        Public SPP As New ScadMListWxWsun1xStructure
        Public SGG As New ScadMListWxWsun1xStructure
        Public SCG As New ScadMListWxWsun1xStructure
        Public SBB As New ScadMListWxWsun1xStructure
        Public SCB As New ScadMListWxWsun1xStructure
        Public SCJ As New ScadMListWxWsun18xStructure
        Public SGJ As New ScadMListWxWsun9xStructure
        Public SLAB As New ScadMListWxWsun8xStructure
        Public WALL As New ScadMListWxWsun10xStructure
        Public KUI As New ScadMListWxWsun8xStructure
        Public BWW As New ScadMListWxWsun10xStructure
        Public KUIS As New ScadMListWxWsun7xStructure
        Public SBBSG As New ScadMListWxWsun6xStructure
        Public SCBSG As New ScadMListWxWsun6xStructure

        ''' <summary>
        ''' Overwrites every Wsun field of all fifteen members with -1. A group created here
        ''' therefore reads -1 throughout, while the same group type built on its own reads 0. Clone
        ''' keeps whatever values are current, because the constructor does not run during
        ''' deserialization.
        ''' </summary>
        Public Sub New()
            ' All six one-value members are set on this line. The multi-value groups follow below,
            ' one group per line or pair of lines.
            SCC.Wsun1 = -1 : SPP.Wsun1 = -1 : SGG.Wsun1 = -1 : SCG.Wsun1 = -1 : SBB.Wsun1 = -1 : SCB.Wsun1 = -1
            ' SCJ is the only 18-value group, so it needs three lines.
            SCJ.Wsun1 = -1 : SCJ.Wsun2 = -1 : SCJ.Wsun3 = -1 : SCJ.Wsun4 = -1 : SCJ.Wsun5 = -1 : SCJ.Wsun6 = -1
            SCJ.Wsun7 = -1 : SCJ.Wsun8 = -1 : SCJ.Wsun9 = -1 : SCJ.Wsun10 = -1 : SCJ.Wsun11 = -1 : SCJ.Wsun12 = -1
            SCJ.Wsun13 = -1 : SCJ.Wsun14 = -1 : SCJ.Wsun15 = -1 : SCJ.Wsun16 = -1 : SCJ.Wsun17 = -1 : SCJ.Wsun18 = -1
            SGJ.Wsun1 = -1 : SGJ.Wsun2 = -1 : SGJ.Wsun3 = -1 : SGJ.Wsun4 = -1 : SGJ.Wsun5 = -1 : SGJ.Wsun6 = -1
            SGJ.Wsun7 = -1 : SGJ.Wsun8 = -1 : SGJ.Wsun9 = -1
            SLAB.Wsun1 = -1 : SLAB.Wsun2 = -1 : SLAB.Wsun3 = -1 : SLAB.Wsun4 = -1 : SLAB.Wsun5 = -1 : SLAB.Wsun6 = -1
            SLAB.Wsun7 = -1 : SLAB.Wsun8 = -1
            WALL.Wsun1 = -1 : WALL.Wsun2 = -1 : WALL.Wsun3 = -1 : WALL.Wsun4 = -1 : WALL.Wsun5 = -1 : WALL.Wsun6 = -1
            WALL.Wsun7 = -1 : WALL.Wsun8 = -1 : WALL.Wsun9 = -1 : WALL.Wsun10 = -1
            KUI.Wsun1 = -1 : KUI.Wsun2 = -1 : KUI.Wsun3 = -1 : KUI.Wsun4 = -1 : KUI.Wsun5 = -1 : KUI.Wsun6 = -1
            KUI.Wsun7 = -1 : KUI.Wsun8 = -1
            BWW.Wsun1 = -1 : BWW.Wsun2 = -1 : BWW.Wsun3 = -1 : BWW.Wsun4 = -1 : BWW.Wsun5 = -1 : BWW.Wsun6 = -1
            BWW.Wsun7 = -1 : BWW.Wsun8 = -1 : BWW.Wsun9 = -1 : BWW.Wsun10 = -1
            KUIS.Wsun1 = -1 : KUIS.Wsun2 = -1 : KUIS.Wsun3 = -1 : KUIS.Wsun4 = -1 : KUIS.Wsun5 = -1 : KUIS.Wsun6 = -1
            KUIS.Wsun7 = -1
            ' SBBSG and SCBSG are the two 6-value groups. Each line sets all six fields of one
            ' group.
            SBBSG.Wsun1 = -1 : SBBSG.Wsun2 = -1 : SBBSG.Wsun3 = -1 : SBBSG.Wsun4 = -1 : SBBSG.Wsun5 = -1 : SBBSG.Wsun6 = -1
            SCBSG.Wsun1 = -1 : SCBSG.Wsun2 = -1 : SCBSG.Wsun3 = -1 : SCBSG.Wsun4 = -1 : SCBSG.Wsun5 = -1 : SCBSG.Wsun6 = -1

        End Sub
        Public Function Clone() As ScadMListWxStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadMListWxStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadMListWxWsun1xStructure
        Public Wsun1 As Double = 0
        Public Function Clone() As ScadMListWxWsun1xStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadMListWxWsun1xStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadMListWxWsun6xStructure
        ''' <summary>
        ''' Six-value group used by SBBSG and SCBSG.
        ''' </summary>
        Public Wsun1 As Double = 0
        Public Wsun2 As Double = 0
        Public Wsun3 As Double = 0
        Public Wsun4 As Double = 0
        Public Wsun5 As Double = 0
        Public Wsun6 As Double = 0
        Public Function Clone() As ScadMListWxWsun6xStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadMListWxWsun6xStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadMListWxWsun7xStructure
        ''' <summary>
        ''' Seven-value group used only by KUIS.
        ''' </summary>
        Public Wsun1 As Double = 0
        Public Wsun2 As Double = 0
        Public Wsun3 As Double = 0
        Public Wsun4 As Double = 0
        Public Wsun5 As Double = 0
        Public Wsun6 As Double = 0
        Public Wsun7 As Double = 0

        Public Function Clone() As ScadMListWxWsun7xStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadMListWxWsun7xStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadMListWxWsun8xStructure
        ''' <summary>
        ''' Eight-value group shared by SLAB and KUI. Each owner field gets a separate instance.
        ''' </summary>
        Public Wsun1 As Double = 0
        Public Wsun2 As Double = 0
        Public Wsun3 As Double = 0
        Public Wsun4 As Double = 0
        Public Wsun5 As Double = 0
        Public Wsun6 As Double = 0
        Public Wsun7 As Double = 0
        Public Wsun8 As Double = 0
        Public Function Clone() As ScadMListWxWsun8xStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadMListWxWsun8xStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadMListWxWsun9xStructure
        ''' <summary>
        ''' Nine-value group used only by SGJ.
        ''' </summary>
        Public Wsun1 As Double = 0
        Public Wsun2 As Double = 0
        Public Wsun3 As Double = 0
        Public Wsun4 As Double = 0
        Public Wsun5 As Double = 0
        Public Wsun6 As Double = 0
        Public Wsun7 As Double = 0
        Public Wsun8 As Double = 0
        Public Wsun9 As Double = 0
        Public Function Clone() As ScadMListWxWsun9xStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadMListWxWsun9xStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadMListWxWsun10xStructure
        ''' <summary>
        ''' Ten-value group used by WALL and BWW.
        ''' </summary>
        Public Wsun1 As Double = 0
        Public Wsun2 As Double = 0
        Public Wsun3 As Double = 0
        Public Wsun4 As Double = 0
        Public Wsun5 As Double = 0
        Public Wsun6 As Double = 0
        Public Wsun7 As Double = 0
        Public Wsun8 As Double = 0
        Public Wsun9 As Double = 0
        Public Wsun10 As Double = 0
        Public Function Clone() As ScadMListWxWsun10xStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadMListWxWsun10xStructure)
            End Using
        End Function
    End Class

    <Serializable()>
    Public Class ScadMListWxWsun18xStructure
        ''' <summary>
        ''' Eighteen-value group used only by SCJ. It is the largest group here, and every field
        ''' starts at 0 until ScadMListWxStructure sets it to -1.
        ''' </summary>
        Public Wsun1 As Double = 0
        Public Wsun2 As Double = 0
        Public Wsun3 As Double = 0
        Public Wsun4 As Double = 0
        Public Wsun5 As Double = 0
        Public Wsun6 As Double = 0
        Public Wsun7 As Double = 0
        Public Wsun8 As Double = 0
        Public Wsun9 As Double = 0
        Public Wsun10 As Double = 0
        Public Wsun11 As Double = 0
        Public Wsun12 As Double = 0
        Public Wsun13 As Double = 0
        Public Wsun14 As Double = 0
        Public Wsun15 As Double = 0
        Public Wsun16 As Double = 0
        Public Wsun17 As Double = 0
        Public Wsun18 As Double = 0
        Public Function Clone() As ScadMListWxWsun18xStructure
            Using ms As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ms.Position = 0
                Return CType(bf.Deserialize(ms), ScadMListWxWsun18xStructure)
            End Using
        End Function
    End Class

End Class
End Namespace
