' Holds the default text-size and font settings for drawing output as two trees of plain objects.
' The size root creates groups whose sections (Fuse, Jiku, FuseColumn, JikuDetail and List, in a
' different subset per group) hold Kanji and AN slots of type ScadDwMsizexItemxStructure, each
' carrying Tate, Aida and Hi. It then overwrites every leaf with its default, and the font root
' does the same with font-name and style fields. Objects only reference downward and every
' constructor allocates its own children, so two instances never share a leaf. Each class with a
' Clone method copies its whole subtree by a BinaryFormatter round trip through a MemoryStream, so
' a clone can be edited without touching the source.
Imports System.Runtime.Serialization.Formatters.Binary

Namespace GarroLor
Partial Public Class FileFormat

    '--------------------------------------------------------------------------------
    '複線図作図方法設定
    '--------------------------------------------------------------------------------
    Partial Public Class ScadDwMsizexStructure

        'タイトル大きさ
        '縮尺大きさ
        '取り出し寸法大きさ
        '取り出し符号大きさ
        '改符号大きさ
        '部材符号大きさ取出位置符号
        '部材寸法文字大きさ
        '部品表記大きさ
        'アイテム表記大きさ

        '一括組寸法マーク幅
        '一括組寸法マーク高さ
        '一括組寸法タイプ，１：一括組寸法集計に対する通芯単位, 2:一括組寸法集計に対する建物単位

        Public Sub New()
            ' The constructor keeps a fixed order for each group. It first assigns a new group
            ' object, whose constructor creates every section and leaf with Tate 0, Aida 0 and Hi
            ' 100, and only then writes the defaults below. A leaf assignment moved above its
            ' group's New would either fail on a Nothing group or be discarded when the New
            ' replaces the group.
            Me.TblID = 0

            'タイトル大きさ
            Me.Title = New ScadDwMsizexTitlexStructure
            ' Title sizes: every Kanji leaf gets equal Tate and Aida of 5.5, except Jiku, which
            ' gets 5. Hi stays 100. Changing a value here affects only objects built afterwards;
            ' existing objects and their clones keep whatever they already hold.
            Me.Title.Fuse.Kanji.Tate = 5.5
            Me.Title.Fuse.Kanji.Aida = 5.5
            Me.Title.Fuse.Kanji.Hi = 100
            Me.Title.Jiku.Kanji.Tate = 5
            Me.Title.Jiku.Kanji.Aida = 5
            Me.Title.Jiku.Kanji.Hi = 100
            Me.Title.FuseColumn.Kanji.Tate = 5.5
            Me.Title.FuseColumn.Kanji.Aida = 5.5
            Me.Title.FuseColumn.Kanji.Hi = 100
            Me.Title.JikuDetail.Kanji.Tate = 5.5
            Me.Title.JikuDetail.Kanji.Aida = 5.5
            Me.Title.JikuDetail.Kanji.Hi = 100
            Me.Title.List.Kanji.Tate = 5.5
            Me.Title.List.Kanji.Aida = 5.5
            Me.Title.List.Kanji.Hi = 100
            ' The AN leaves of all five Title sections get 5 for both Tate and Aida. Hi is written
            ' as 100 again even though the leaf constructor already gave it 100, so these three
            ' lines fully define the leaf whatever the leaf constructor's defaults are.
            Me.Title.Fuse.AN.Tate = 5
            Me.Title.Fuse.AN.Aida = 5
            Me.Title.Fuse.AN.Hi = 100
            Me.Title.Jiku.AN.Tate = 5
            Me.Title.Jiku.AN.Aida = 5
            Me.Title.Jiku.AN.Hi = 100
            Me.Title.FuseColumn.AN.Tate = 5
            Me.Title.FuseColumn.AN.Aida = 5
            Me.Title.FuseColumn.AN.Hi = 100
            Me.Title.JikuDetail.AN.Tate = 5
            Me.Title.JikuDetail.AN.Aida = 5
            Me.Title.JikuDetail.AN.Hi = 100
            Me.Title.List.AN.Tate = 5
            Me.Title.List.AN.Aida = 5
            Me.Title.List.AN.Hi = 100

            '縮尺大きさ
            Me.Scale = New ScadDwMsizexScalexStructure
            ' Scale sections are ScadDwMsizexANxStructure, which has only an AN leaf, so Scale has
            ' no Kanji sizes to set. All five sections get Tate 3, Aida 3 and Hi 100.
            Me.Scale.Fuse.AN.Tate = 3
            Me.Scale.Fuse.AN.Aida = 3
            Me.Scale.Fuse.AN.Hi = 100
            Me.Scale.Jiku.AN.Tate = 3
            Me.Scale.Jiku.AN.Aida = 3
            Me.Scale.Jiku.AN.Hi = 100
            Me.Scale.FuseColumn.AN.Tate = 3
            Me.Scale.FuseColumn.AN.Aida = 3
            Me.Scale.FuseColumn.AN.Hi = 100
            Me.Scale.JikuDetail.AN.Tate = 3
            Me.Scale.JikuDetail.AN.Aida = 3
            Me.Scale.JikuDetail.AN.Hi = 100
            Me.Scale.List.AN.Tate = 3
            Me.Scale.List.AN.Aida = 3
            Me.Scale.List.AN.Hi = 100

            '取り出し寸法大きさ
            Me.ToriSunpo = New ScadDwMsizexToriSunpoxStructure
            ' ToriSunpo is the only group whose defaults are all zero, Hi included, which
            ' overrides the leaf constructor's 100. For example, after New, ToriSunpo.Jiku.AN.Hi
            ' reads 0, while a leaf built by its own constructor reads 100. The group has four
            ' sections, and its class declares no List field, so there is no List to set.
            Me.ToriSunpo.Fuse.AN.Tate = 0
            Me.ToriSunpo.Fuse.AN.Aida = 0
            Me.ToriSunpo.Fuse.AN.Hi = 0
            Me.ToriSunpo.Jiku.AN.Tate = 0
            Me.ToriSunpo.Jiku.AN.Aida = 0
            Me.ToriSunpo.Jiku.AN.Hi = 0
            Me.ToriSunpo.FuseColumn.AN.Tate = 0
            Me.ToriSunpo.FuseColumn.AN.Aida = 0
            Me.ToriSunpo.FuseColumn.AN.Hi = 0
            Me.ToriSunpo.JikuDetail.AN.Tate = 0
            Me.ToriSunpo.JikuDetail.AN.Aida = 0
            Me.ToriSunpo.JikuDetail.AN.Hi = 0

            '取り出し符号大きさ
            Me.ToriFugo = New ScadDwMsizexToriFugoxStructure
            ' ToriFugo has the same four sections as ToriSunpo, but its leaves get 3, 3 and 100
            ' instead of zeros.
            Me.ToriFugo.Fuse.AN.Tate = 3
            Me.ToriFugo.Fuse.AN.Aida = 3
            Me.ToriFugo.Fuse.AN.Hi = 100
            Me.ToriFugo.Jiku.AN.Tate = 3
            Me.ToriFugo.Jiku.AN.Aida = 3
            Me.ToriFugo.Jiku.AN.Hi = 100
            Me.ToriFugo.FuseColumn.AN.Tate = 3
            Me.ToriFugo.FuseColumn.AN.Aida = 3
            Me.ToriFugo.FuseColumn.AN.Hi = 100
            Me.ToriFugo.JikuDetail.AN.Tate = 3
            Me.ToriFugo.JikuDetail.AN.Aida = 3
            Me.ToriFugo.JikuDetail.AN.Hi = 100

            '改符号大きさ
            Me.KaiFugo = New ScadDwMsizexKaiFugoxStructure
            ' KaiFugo mixes section types. List is a ScadDwMsizexKanjiANxStructure and so has a
            ' Kanji leaf, while Jiku and JikuDetail hold only AN, and the class has no Fuse or
            ' FuseColumn. List.Kanji and List.AN are separate objects, so writing List.Kanji
            ' before List.AN has no ordering effect. All four leaves get 3, 3 and 100.
            Me.KaiFugo.List.Kanji.Tate = 3
            Me.KaiFugo.List.Kanji.Aida = 3
            Me.KaiFugo.List.Kanji.Hi = 100
            Me.KaiFugo.Jiku.AN.Tate = 3
            Me.KaiFugo.Jiku.AN.Aida = 3
            Me.KaiFugo.Jiku.AN.Hi = 100
            Me.KaiFugo.JikuDetail.AN.Tate = 3
            Me.KaiFugo.JikuDetail.AN.Aida = 3
            Me.KaiFugo.JikuDetail.AN.Hi = 100
            Me.KaiFugo.List.AN.Tate = 3
            Me.KaiFugo.List.AN.Aida = 3
            Me.KaiFugo.List.AN.Hi = 100

            '部材符号大きさ取出位置符号
            Me.BuzaiFugo = New ScadDwMsizexBuzaiFugoxStructure
            ' BuzaiFugo covers all five sections with AN leaves only, each set to 2.5, 2.5 and
            ' 100.
            Me.BuzaiFugo.Fuse.AN.Tate = 2.5
            Me.BuzaiFugo.Fuse.AN.Aida = 2.5
            Me.BuzaiFugo.Fuse.AN.Hi = 100
            Me.BuzaiFugo.Jiku.AN.Tate = 2.5
            Me.BuzaiFugo.Jiku.AN.Aida = 2.5
            Me.BuzaiFugo.Jiku.AN.Hi = 100
            Me.BuzaiFugo.FuseColumn.AN.Tate = 2.5
            Me.BuzaiFugo.FuseColumn.AN.Aida = 2.5
            Me.BuzaiFugo.FuseColumn.AN.Hi = 100
            Me.BuzaiFugo.JikuDetail.AN.Tate = 2.5
            Me.BuzaiFugo.JikuDetail.AN.Aida = 2.5
            Me.BuzaiFugo.JikuDetail.AN.Hi = 100
            Me.BuzaiFugo.List.AN.Tate = 2.5
            Me.BuzaiFugo.List.AN.Aida = 2.5
            Me.BuzaiFugo.List.AN.Hi = 100

            '部材寸法文字大きさ
            Me.BuzaiSunpo = New ScadDwMsizexBuzaiSunpoxStructure
            ' BuzaiSunpo has the same shape and values as BuzaiFugo: five AN-only sections at 2.5,
            ' 2.5 and 100. The two groups are separate objects, so editing one never changes the
            ' other.
            Me.BuzaiSunpo.Fuse.AN.Tate = 2.5
            Me.BuzaiSunpo.Fuse.AN.Aida = 2.5
            Me.BuzaiSunpo.Fuse.AN.Hi = 100
            Me.BuzaiSunpo.Jiku.AN.Tate = 2.5
            Me.BuzaiSunpo.Jiku.AN.Aida = 2.5
            Me.BuzaiSunpo.Jiku.AN.Hi = 100
            Me.BuzaiSunpo.FuseColumn.AN.Tate = 2.5
            Me.BuzaiSunpo.FuseColumn.AN.Aida = 2.5
            Me.BuzaiSunpo.FuseColumn.AN.Hi = 100
            Me.BuzaiSunpo.JikuDetail.AN.Tate = 2.5
            Me.BuzaiSunpo.JikuDetail.AN.Aida = 2.5
            Me.BuzaiSunpo.JikuDetail.AN.Hi = 100
            Me.BuzaiSunpo.List.AN.Tate = 2.5
            Me.BuzaiSunpo.List.AN.Aida = 2.5
            Me.BuzaiSunpo.List.AN.Hi = 100

            '部品表記大きさ
            Me.BuzaiHyoji = New ScadDwMsizexBuzaiHyojixStructure
            ' BuzaiHyoji has Kanji and AN leaves for FuseColumn, JikuDetail and List only. All six
            ' leaves get 2.5, 2.5 and 100, with the Kanji leaves written first.
            Me.BuzaiHyoji.FuseColumn.Kanji.Tate = 2.5
            Me.BuzaiHyoji.FuseColumn.Kanji.Aida = 2.5
            Me.BuzaiHyoji.FuseColumn.Kanji.Hi = 100
            Me.BuzaiHyoji.JikuDetail.Kanji.Tate = 2.5
            Me.BuzaiHyoji.JikuDetail.Kanji.Aida = 2.5
            Me.BuzaiHyoji.JikuDetail.Kanji.Hi = 100
            Me.BuzaiHyoji.List.Kanji.Tate = 2.5
            Me.BuzaiHyoji.List.Kanji.Aida = 2.5
            Me.BuzaiHyoji.List.Kanji.Hi = 100
            Me.BuzaiHyoji.FuseColumn.AN.Tate = 2.5
            Me.BuzaiHyoji.FuseColumn.AN.Aida = 2.5
            Me.BuzaiHyoji.FuseColumn.AN.Hi = 100
            Me.BuzaiHyoji.JikuDetail.AN.Tate = 2.5
            Me.BuzaiHyoji.JikuDetail.AN.Aida = 2.5
            Me.BuzaiHyoji.JikuDetail.AN.Hi = 100
            Me.BuzaiHyoji.List.AN.Tate = 2.5
            Me.BuzaiHyoji.List.AN.Aida = 2.5
            Me.BuzaiHyoji.List.AN.Hi = 100

            'アイテム表記大きさ
            Me.ItemHyoji = New ScadDwMsizexItemHyojixStructure
            ' ItemHyoji holds a single List section with both leaves, and both get 2.5, 2.5 and
            ' 100. With this, every leaf the constructor created has had all three values written,
            ' and Tate equals Aida in each of them.
            Me.ItemHyoji.List.Kanji.Tate = 2.5
            Me.ItemHyoji.List.Kanji.Aida = 2.5
            Me.ItemHyoji.List.Kanji.Hi = 100
            Me.ItemHyoji.List.AN.Tate = 2.5
            Me.ItemHyoji.List.AN.Aida = 2.5
            Me.ItemHyoji.List.AN.Hi = 100

            '一括組寸法マーク幅
            Me.HopStpMarkW = 100
            '一括組寸法マーク高さ
            Me.HopStpMarkH = 100
            '一括組寸法タイプ，１：一括組寸法集計に対する通芯単位, 2:一括組寸法集計に対する建物単位
            Me.HopStpType2 = 1
        End Sub

        ''' <summary>
        ''' Returns a deep copy of the whole size tree. Serializing Me writes every reachable group
        ''' and leaf into memory, and deserializing builds fresh objects with the same field values.
        ''' For example, clone.Title.Fuse.Kanji is a different object from the source's, so setting
        ''' its Tate to 7 leaves the source at 5.5. Every object reachable from Me must be
        ''' serializable; if one is not, Serialize throws and the exception reaches the caller.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexStructure

            ' The three locals start as Nothing so the Finally block can tell which of them were
            ' actually created when an exception interrupts the Try.
            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexStructure = Nothing

            ' Stream creation, serialization and deserialization all run in one Try, so the single
            ' Finally below cleans up after a failure at any of these steps.
            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                ' Serialize leaves the stream position at the end of the bytes it wrote. Rewinding
                ' to 0 is required; otherwise Deserialize would start at the end and throw instead
                ' of rebuilding the object.
                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexStructure)

            Catch ex As Exception
                ' A bare Throw rethrows the caught exception with its original stack trace, so a
                ' failure reaches the caller exactly as raised and no partial copy is returned.
                ' The Finally block still runs first.
                Throw
            Finally
                ' This runs on success and on failure alike. The IsNothing test covers a failure
                ' before the MemoryStream was assigned; otherwise the stream is closed and the
                ' local cleared.
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                ' BinaryFormatter has no Close or Dispose, so clearing the local reference is the
                ' only cleanup it gets.
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            ' This is reached only when both serialization and deserialization succeeded, so buff
            ' holds the new copy rather than its initial Nothing.
            Return buff
        End Function

    End Class

    ''' <summary>
    ''' The Serializable attribute lets BinaryFormatter write this leaf. Every Clone in this file
    ''' that reaches a size leaf depends on it, because the whole subtree is serialized, not only
    ''' the top object.
    ''' </summary>
    <System.Serializable()> _
    Public Class ScadDwMsizexItemxStructure

        ''' <summary>
        ''' Tate, Aida and Hi are the three numbers stored per size leaf. The root constructor
        ''' writes all three on every leaf it creates, with Tate equal to Aida in each default.
        ''' </summary>
        Public Tate As Double
        Public Aida As Double
        ''' <summary>
        ''' Hi defaults to 100 here. The root constructor keeps 100 for every leaf except those
        ''' under ToriSunpo, which it sets to 0.
        ''' </summary>
        Public Hi As Double

        ''' <summary>
        ''' These are the leaf defaults used when container constructors allocate leaves. In a
        ''' root-built tree they are overwritten at once, so they only persist for leaves created on
        ''' their own.
        ''' </summary>
        Public Sub New()
            Me.Tate = 0
            Me.Aida = 0
            Me.Hi = 100
        End Sub

        ''' <summary>
        ''' Copies the leaf by the same serialize, rewind and deserialize round trip as the other
        ''' Clone methods. With only three Double fields, the result equals a field-by-field copy: a
        ''' leaf holding 2.5, 2.5 and 100 comes back as a new object holding 2.5, 2.5 and 100.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexItemxStructure
            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexItemxStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                ' Without this rewind, Deserialize would read from the end of the stream and fail
                ' rather than return the copy.
                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexItemxStructure)

            Catch ex As Exception
                ' The exception is rethrown unchanged, so a failed leaf copy never yields Nothing
                ' silently to the caller.
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            Return buff
        End Function
    End Class

    ''' <summary>
    ''' Pairs a Kanji leaf with an AN leaf for one section. Groups whose sections need both slots
    ''' use this type; the others use ScadDwMsizexANxStructure.
    ''' </summary>
    <System.Serializable()> _
    Public Class ScadDwMsizexKanjiANxStructure

        Public Kanji As ScadDwMsizexItemxStructure
        Public AN As ScadDwMsizexItemxStructure

        ''' <summary>
        ''' Both leaves are created here, so code that reaches through Kanji or AN on a newly
        ''' constructed pair never meets Nothing. The root constructor relies on this when it
        ''' writes, for example, Title.List.Kanji.Tate directly.
        ''' </summary>
        Public Sub New()
            Me.Kanji = New ScadDwMsizexItemxStructure
            Me.AN = New ScadDwMsizexItemxStructure
        End Sub

        ''' <summary>
        ''' Makes a deep copy of the pair. The returned object owns two new leaves, so its Kanji and
        ''' AN are never the same objects as the source's, and editing one side of the copy changes
        ''' neither source leaf.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexKanjiANxStructure
            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexKanjiANxStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                ' Rewinds to the start so Deserialize reads the bytes just written for this pair.
                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexKanjiANxStructure)

            Catch ex As Exception
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            Return buff
        End Function
    End Class


    ''' <summary>
    ''' A section with a single AN leaf, used by groups that store no Kanji size for that section.
    ''' </summary>
    <System.Serializable()> _
    Public Class ScadDwMsizexANxStructure

        Public AN As ScadDwMsizexItemxStructure

        Public Sub New()
            ' Allocating the leaf here is what lets the root constructor write, for example,
            ' Scale.Fuse.AN.Tate without a Nothing check.
            Me.AN = New ScadDwMsizexItemxStructure
        End Sub

        ''' <summary>
        ''' Same round trip as the other Clone methods. The copy's AN is a new leaf holding the
        ''' source's three values.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexANxStructure
            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexANxStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                ' After Serialize the position is at the end of the data; resetting it is needed
                ' for Deserialize to read the section back.
                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexANxStructure)

            Catch ex As Exception
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            Return buff
        End Function
    End Class


    '--------------------------------------------------------------------------------
    ''' <param name="Fuse">筋</param>
    ''' <param name="Jiku">軸</param>
    ''' <param name="FuseColumn">筋欄</param>
    ''' <param name="JikuDetail">軸詳細欄</param>
    ''' <param name="List">リスト</param>
    '--------------------------------------------------------------------------------
    <System.Serializable()> _
    Public Class ScadDwMsizexTitlexStructure

        ''' <summary>
        ''' Five sections, each with both Kanji and AN leaves, giving ten leaves that the root
        ''' constructor fills.
        ''' </summary>
        Public Fuse As ScadDwMsizexKanjiANxStructure
        Public Jiku As ScadDwMsizexKanjiANxStructure
        Public FuseColumn As ScadDwMsizexKanjiANxStructure
        Public JikuDetail As ScadDwMsizexKanjiANxStructure
        Public List As ScadDwMsizexKanjiANxStructure


        ''' <summary>
        ''' Creates all five sections at once, so the root constructor can write
        ''' Title.Fuse.Kanji.Tate and its siblings without allocating anything itself.
        ''' </summary>
        Public Sub New()
            Me.Fuse = New ScadDwMsizexKanjiANxStructure
            Me.Jiku = New ScadDwMsizexKanjiANxStructure
            Me.FuseColumn = New ScadDwMsizexKanjiANxStructure
            Me.JikuDetail = New ScadDwMsizexKanjiANxStructure
            Me.List = New ScadDwMsizexKanjiANxStructure
        End Sub

        ''' <summary>
        ''' Copies all ten leaves in one pass. The sections stay independent in the copy, as they
        ''' are in the source.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexTitlexStructure
            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexTitlexStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexTitlexStructure)

            Catch ex As Exception
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            Return buff
        End Function

    End Class

    '--------------------------------------------------------------------------------
    ''' <param name="Fuse">筋</param>
    ''' <param name="Jiku">軸</param>
    ''' <param name="FuseColumn">筋欄</param>
    ''' <param name="JikuDetail">軸詳細欄</param>
    ''' <param name="List">リスト</param>
    '--------------------------------------------------------------------------------
    <System.Serializable()> _
    Public Class ScadDwMsizexScalexStructure

        ''' <summary>
        ''' Same five section names as Title, but each holds only AN, so Scale has five leaves in
        ''' total.
        ''' </summary>
        Public Fuse As ScadDwMsizexANxStructure
        Public Jiku As ScadDwMsizexANxStructure
        Public FuseColumn As ScadDwMsizexANxStructure
        Public JikuDetail As ScadDwMsizexANxStructure
        Public List As ScadDwMsizexANxStructure

        ''' <summary>
        ''' Each section gets its own ScadDwMsizexANxStructure, so the five sections never share a
        ''' leaf.
        ''' </summary>
        Public Sub New()
            Me.Fuse = New ScadDwMsizexANxStructure
            Me.Jiku = New ScadDwMsizexANxStructure
            Me.FuseColumn = New ScadDwMsizexANxStructure
            Me.JikuDetail = New ScadDwMsizexANxStructure
            Me.List = New ScadDwMsizexANxStructure
        End Sub

        ''' <summary>
        ''' Deep copy of the five Scale sections, using the same stream round trip. A failure is
        ''' rethrown after the stream is closed.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexScalexStructure

            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexScalexStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexScalexStructure)

            Catch ex As Exception
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            Return buff
        End Function

    End Class
    '--------------------------------------------------------------------------------
    ''' <param name="Fuse">筋</param>
    ''' <param name="Jiku">軸</param>
    ''' <param name="FuseColumn">筋欄</param>
    ''' <param name="JikuDetail">軸詳細欄</param>
    '--------------------------------------------------------------------------------
    <System.Serializable()> _
    Public Class ScadDwMsizexToriSunpoxStructure

        ''' <summary>
        ''' Four sections, unlike Title and Scale, so a reference to ToriSunpo.List does not
        ''' compile. All four AN leaves are set to zero by the root constructor.
        ''' </summary>
        Public Fuse As ScadDwMsizexANxStructure
        Public Jiku As ScadDwMsizexANxStructure
        Public FuseColumn As ScadDwMsizexANxStructure
        Public JikuDetail As ScadDwMsizexANxStructure

        Public Sub New()
            Me.Fuse = New ScadDwMsizexANxStructure
            Me.Jiku = New ScadDwMsizexANxStructure
            Me.FuseColumn = New ScadDwMsizexANxStructure
            Me.JikuDetail = New ScadDwMsizexANxStructure
        End Sub

        ''' <summary>
        ''' Copies the four ToriSunpo sections. Zero values, including Hi, are carried over as they
        ''' are.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexToriSunpoxStructure

            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexToriSunpoxStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                ' The stream must be rewound between writing and reading, or deserialization of
                ' this group fails.
                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexToriSunpoxStructure)

            Catch ex As Exception
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            Return buff
        End Function
    End Class


    '--------------------------------------------------------------------------------
    ''' <param name="Fuse">筋</param>
    ''' <param name="Jiku">軸</param>
    ''' <param name="FuseColumn">筋欄</param>
    ''' <param name="JikuDetail">軸詳細欄</param>
    '--------------------------------------------------------------------------------
    <System.Serializable()> _
    Public Class ScadDwMsizexToriFugoxStructure

        ''' <summary>
        ''' Same four sections as ScadDwMsizexToriSunpoxStructure. In a root-built tree, the two
        ''' classes differ only in the defaults the root constructor writes: 3, 3 and 100 here,
        ''' zeros for ToriSunpo.
        ''' </summary>
        Public Fuse As ScadDwMsizexANxStructure
        Public Jiku As ScadDwMsizexANxStructure
        Public FuseColumn As ScadDwMsizexANxStructure
        Public JikuDetail As ScadDwMsizexANxStructure

        Public Sub New()
            Me.Fuse = New ScadDwMsizexANxStructure
            Me.Jiku = New ScadDwMsizexANxStructure
            Me.FuseColumn = New ScadDwMsizexANxStructure
            Me.JikuDetail = New ScadDwMsizexANxStructure
        End Sub

        ''' <summary>
        ''' Deep copy of the ToriFugo group via the shared serialize-and-rebuild pattern.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexToriFugoxStructure

            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexToriFugoxStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexToriFugoxStructure)

            Catch ex As Exception
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            Return buff
        End Function

    End Class


    ''' <summary>
    ''' Only three sections, of two types: Jiku and JikuDetail hold only an AN leaf, while List
    ''' holds both Kanji and AN.
    ''' </summary>
    <System.Serializable()> _
    Public Class ScadDwMsizexKaiFugoxStructure

        Public Jiku As ScadDwMsizexANxStructure
        Public JikuDetail As ScadDwMsizexANxStructure
        ''' <summary>
        ''' List is the only section in this group with a Kanji leaf, matching the single Kanji line
        ''' in the root constructor's KaiFugo block.
        ''' </summary>
        Public List As ScadDwMsizexKanjiANxStructure

        Public Sub New()
            Me.Jiku = New ScadDwMsizexANxStructure
            Me.JikuDetail = New ScadDwMsizexANxStructure
            Me.List = New ScadDwMsizexKanjiANxStructure
        End Sub

        ''' <summary>
        ''' Copies the mixed sections. Each comes back as a new object of its own declared type, so
        ''' List in the copy still has both leaves.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexKaiFugoxStructure

            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexKaiFugoxStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexKaiFugoxStructure)

            Catch ex As Exception
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            Return buff
        End Function

    End Class

    '--------------------------------------------------------------------------------
    ''' <param name="Fuse">筋</param>
    ''' <param name="Jiku">軸</param>
    ''' <param name="FuseColumn">筋欄</param>
    ''' <param name="JikuDetail">軸詳細欄</param>
    ''' <param name="List">リスト</param>
    '--------------------------------------------------------------------------------
    <System.Serializable()> _
    Public Class ScadDwMsizexBuzaiFugoxStructure

        ''' <summary>
        ''' Five AN-only sections, like Scale, which the root constructor sets to 2.5, 2.5 and 100.
        ''' </summary>
        Public Fuse As ScadDwMsizexANxStructure
        Public Jiku As ScadDwMsizexANxStructure
        Public FuseColumn As ScadDwMsizexANxStructure
        Public JikuDetail As ScadDwMsizexANxStructure
        Public List As ScadDwMsizexANxStructure

        Public Sub New()
            Me.Fuse = New ScadDwMsizexANxStructure
            Me.Jiku = New ScadDwMsizexANxStructure
            Me.FuseColumn = New ScadDwMsizexANxStructure
            Me.JikuDetail = New ScadDwMsizexANxStructure
            Me.List = New ScadDwMsizexANxStructure
        End Sub

        ''' <summary>
        ''' Deep copy of BuzaiFugo; the result shares no section or leaf with the source.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexBuzaiFugoxStructure

            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexBuzaiFugoxStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexBuzaiFugoxStructure)

            Catch ex As Exception
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            Return buff
        End Function

    End Class

    '--------------------------------------------------------------------------------
    ''' <param name="Fuse">筋</param>
    ''' <param name="Jiku">軸</param>
    ''' <param name="FuseColumn">筋欄</param>
    ''' <param name="JikuDetail">軸詳細欄</param>
    ''' <param name="List">リスト</param>
    '--------------------------------------------------------------------------------
    <System.Serializable()> _
    Public Class ScadDwMsizexBuzaiSunpoxStructure

        ''' <summary>
        ''' Field layout identical to ScadDwMsizexBuzaiFugoxStructure. The two are distinct types,
        ''' so an instance of one cannot be assigned to the other's field.
        ''' </summary>
        Public Fuse As ScadDwMsizexANxStructure
        Public Jiku As ScadDwMsizexANxStructure
        Public FuseColumn As ScadDwMsizexANxStructure
        Public JikuDetail As ScadDwMsizexANxStructure
        Public List As ScadDwMsizexANxStructure

        Public Sub New()
            Me.Fuse = New ScadDwMsizexANxStructure
            Me.Jiku = New ScadDwMsizexANxStructure
            Me.FuseColumn = New ScadDwMsizexANxStructure
            Me.JikuDetail = New ScadDwMsizexANxStructure
            Me.List = New ScadDwMsizexANxStructure
        End Sub

        ''' <summary>
        ''' Deep copy of BuzaiSunpo using the same round trip. Any exception is rethrown after the
        ''' stream is closed.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexBuzaiSunpoxStructure

            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexBuzaiSunpoxStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexBuzaiSunpoxStructure)

            Catch ex As Exception
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            Return buff
        End Function

    End Class

    '--------------------------------------------------------------------------------
    ''' <param name="FuseColumn">筋欄</param>
    ''' <param name="JikuDetail">軸詳細欄</param>
    ''' <param name="List">リスト</param>
    '--------------------------------------------------------------------------------
    <System.Serializable()> _
    Public Class ScadDwMsizexBuzaiHyojixStructure

        ''' <summary>
        ''' Three sections with both Kanji and AN, with no Fuse or Jiku field, giving six leaves.
        ''' </summary>
        Public FuseColumn As ScadDwMsizexKanjiANxStructure
        Public JikuDetail As ScadDwMsizexKanjiANxStructure
        Public List As ScadDwMsizexKanjiANxStructure

        Public Sub New()
            Me.FuseColumn = New ScadDwMsizexKanjiANxStructure
            Me.JikuDetail = New ScadDwMsizexKanjiANxStructure
            Me.List = New ScadDwMsizexKanjiANxStructure
        End Sub

        ''' <summary>
        ''' Copies the six BuzaiHyoji leaves; the returned sections are new objects with the
        ''' source's values.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexBuzaiHyojixStructure

            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexBuzaiHyojixStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexBuzaiHyojixStructure)
            Catch ex As Exception
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            Return buff
        End Function

    End Class


    '--------------------------------------------------------------------------------
    ''' <param name="List">リスト</param>
    '--------------------------------------------------------------------------------
    <System.Serializable()> _
    Public Class ScadDwMsizexItemHyojixStructure

        ''' <summary>
        ''' A single List section with both Kanji and AN leaves.
        ''' </summary>
        Public List As ScadDwMsizexKanjiANxStructure

        Public Sub New()
            Me.List = New ScadDwMsizexKanjiANxStructure
        End Sub

        ''' <summary>
        ''' Deep copy of ItemHyoji, two leaves in total, via the same stream round trip.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMsizexItemHyojixStructure

            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMsizexItemHyojixStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMsizexItemHyojixStructure)

            Catch ex As Exception
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            Return buff
        End Function

    End Class


    '--------------------------------------------------------------------------------
    '■構造体定義
    '--------------------------------------------------------------------------------
    <System.Serializable()> _
    Public Class ScadDwMfontxStructure

        ''' <summary>
        ''' Identifier field that the constructor sets to 0. Clone carries whatever value it holds
        ''' into the copy.
        ''' </summary>
        Public TblID As Integer
        'タイトルフォント
        Public Title As ScadDwMfontxKanjiANxStructure
        '縮尺フォント
        Public Scale As ScadDwMfontxKanjiANxStructure
        '取り出し寸法フォント
        Public ToriSunpo As ScadDwMfontxKanjiANxStructure
        '取り出し符号フォント
        Public ToriFugo As ScadDwMfontxKanjiANxStructure
        '改符号フォント
        Public KaiFugo As ScadDwMfontxKanjiANxStructure
        '部材符号フォント
        Public BuzaiFugo As ScadDwMfontxKanjiANxStructure
        '部材寸法文字フォント
        Public BuzaiSunpo As ScadDwMfontxKanjiANxStructure
        '部品表記フォント
        Public BuzaiHyoji As ScadDwMfontxKanjiANxStructure
        'アイテム表記フォント
        Public ItemHyoji As ScadDwMfontxKanjiANxStructure
        'コメントフォント
        Public Comment As ScadDwMfontxKanjiANxStructure

        ''' <summary>
        ''' Builds ten font groups. Each group gets a new object, then its Kanji and AN leaves each
        ''' receive the same font-name literal and zero for Style, UnderLine and Strikethrough.
        ''' Every font group here has both a Kanji and an AN slot, including Scale and ToriSunpo,
        ''' which are AN-only on the size side. Comment is a font group with no counterpart among
        ''' the size groups built above.
        ''' </summary>
        Public Sub New()
            Me.TblID = 0

            'タイトルフォント
            Me.Title = New ScadDwMfontxKanjiANxStructure
            ' Kanji and AN are written separately, so they can later hold different fonts even
            ' though every default written here is identical.
            Me.Title.Kanji.FontName = "ＭＳ ゴシック"
            Me.Title.Kanji.Style = 0    '標準
            Me.Title.Kanji.UnderLine = 0    'アンダーラインOFF
            Me.Title.Kanji.Strikethrough = 0    '取り消し線OFF
            Me.Title.AN.FontName = "ＭＳ ゴシック"
            Me.Title.AN.Style = 0    '標準
            Me.Title.AN.UnderLine = 0    'アンダーラインOFF
            Me.Title.AN.Strikethrough = 0    '取り消し線OFF

            '縮尺フォント
            Me.Scale = New ScadDwMfontxKanjiANxStructure
            Me.Scale.Kanji.FontName = "ＭＳ ゴシック"
            Me.Scale.Kanji.Style = 0    '標準
            Me.Scale.Kanji.UnderLine = 0    'アンダーラインOFF
            Me.Scale.Kanji.Strikethrough = 0    '取り消し線OFF
            Me.Scale.AN.FontName = "ＭＳ ゴシック"
            Me.Scale.AN.Style = 0    '標準
            Me.Scale.AN.UnderLine = 0    'アンダーラインOFF
            Me.Scale.AN.Strikethrough = 0    '取り消し線OFF

            '取り出し寸法フォント
            Me.ToriSunpo = New ScadDwMfontxKanjiANxStructure
            Me.ToriSunpo.Kanji.FontName = "ＭＳ ゴシック"
            Me.ToriSunpo.Kanji.Style = 0    '標準
            Me.ToriSunpo.Kanji.UnderLine = 0    'アンダーラインOFF
            Me.ToriSunpo.Kanji.Strikethrough = 0    '取り消し線OFF
            Me.ToriSunpo.AN.FontName = "ＭＳ ゴシック"
            Me.ToriSunpo.AN.Style = 0    '標準
            Me.ToriSunpo.AN.UnderLine = 0    'アンダーラインOFF
            Me.ToriSunpo.AN.Strikethrough = 0    '取り消し線OFF

            '取り出し符号フォント
            Me.ToriFugo = New ScadDwMfontxKanjiANxStructure
            Me.ToriFugo.Kanji.FontName = "ＭＳ ゴシック"
            Me.ToriFugo.Kanji.Style = 0    '標準
            Me.ToriFugo.Kanji.UnderLine = 0    'アンダーラインOFF
            Me.ToriFugo.Kanji.Strikethrough = 0    '取り消し線OFF
            Me.ToriFugo.AN.FontName = "ＭＳ ゴシック"
            Me.ToriFugo.AN.Style = 0    '標準
            Me.ToriFugo.AN.UnderLine = 0    'アンダーラインOFF
            Me.ToriFugo.AN.Strikethrough = 0    '取り消し線OFF

            '改符号フォント
            Me.KaiFugo = New ScadDwMfontxKanjiANxStructure
            Me.KaiFugo.Kanji.FontName = "ＭＳ ゴシック"
            Me.KaiFugo.Kanji.Style = 0    '標準
            Me.KaiFugo.Kanji.UnderLine = 0    'アンダーラインOFF
            Me.KaiFugo.Kanji.Strikethrough = 0    '取り消し線OFF
            Me.KaiFugo.AN.FontName = "ＭＳ ゴシック"
            Me.KaiFugo.AN.Style = 0    '標準
            Me.KaiFugo.AN.UnderLine = 0    'アンダーラインOFF
            Me.KaiFugo.AN.Strikethrough = 0    '取り消し線OFF

            '部材符号フォント
            Me.BuzaiFugo = New ScadDwMfontxKanjiANxStructure
            Me.BuzaiFugo.Kanji.FontName = "ＭＳ ゴシック"
            Me.BuzaiFugo.Kanji.Style = 0    '標準
            Me.BuzaiFugo.Kanji.UnderLine = 0    'アンダーラインOFF
            Me.BuzaiFugo.Kanji.Strikethrough = 0    '取り消し線OFF
            Me.BuzaiFugo.AN.FontName = "ＭＳ ゴシック"
            Me.BuzaiFugo.AN.Style = 0    '標準
            Me.BuzaiFugo.AN.UnderLine = 0    'アンダーラインOFF
            Me.BuzaiFugo.AN.Strikethrough = 0    '取り消し線OFF

            '部材寸法文字フォント
            Me.BuzaiSunpo = New ScadDwMfontxKanjiANxStructure
            Me.BuzaiSunpo.Kanji.FontName = "ＭＳ ゴシック"
            Me.BuzaiSunpo.Kanji.Style = 0    '標準
            Me.BuzaiSunpo.Kanji.UnderLine = 0    'アンダーラインOFF
            Me.BuzaiSunpo.Kanji.Strikethrough = 0    '取り消し線OFF
            Me.BuzaiSunpo.AN.FontName = "ＭＳ ゴシック"
            Me.BuzaiSunpo.AN.Style = 0    '標準
            Me.BuzaiSunpo.AN.UnderLine = 0    'アンダーラインOFF
            Me.BuzaiSunpo.AN.Strikethrough = 0    '取り消し線OFF

            '部品表記フォント
            Me.BuzaiHyoji = New ScadDwMfontxKanjiANxStructure
            Me.BuzaiHyoji.Kanji.FontName = "ＭＳ ゴシック"
            Me.BuzaiHyoji.Kanji.Style = 0    '標準
            Me.BuzaiHyoji.Kanji.UnderLine = 0    'アンダーラインOFF
            Me.BuzaiHyoji.Kanji.Strikethrough = 0    '取り消し線OFF
            Me.BuzaiHyoji.AN.FontName = "ＭＳ ゴシック"
            Me.BuzaiHyoji.AN.Style = 0    '標準
            Me.BuzaiHyoji.AN.UnderLine = 0    'アンダーラインOFF
            Me.BuzaiHyoji.AN.Strikethrough = 0    '取り消し線OFF

            'アイテム表記フォント
            Me.ItemHyoji = New ScadDwMfontxKanjiANxStructure
            Me.ItemHyoji.Kanji.FontName = "ＭＳ ゴシック"
            Me.ItemHyoji.Kanji.Style = 0    '標準
            Me.ItemHyoji.Kanji.UnderLine = 0    'アンダーラインOFF
            Me.ItemHyoji.Kanji.Strikethrough = 0    '取り消し線OFF
            Me.ItemHyoji.AN.FontName = "ＭＳ ゴシック"
            Me.ItemHyoji.AN.Style = 0    '標準
            Me.ItemHyoji.AN.UnderLine = 0    'アンダーラインOFF
            Me.ItemHyoji.AN.Strikethrough = 0    '取り消し線OFF

            'コメントフォント
            Me.Comment = New ScadDwMfontxKanjiANxStructure
            ' Comment is written last. Like every other group, it needs its new object before its
            ' leaves are written.
            Me.Comment.Kanji.FontName = "ＭＳ ゴシック"
            Me.Comment.Kanji.Style = 0    '標準
            Me.Comment.Kanji.UnderLine = 0    'アンダーラインOFF
            Me.Comment.Kanji.Strikethrough = 0    '取り消し線OFF
            Me.Comment.AN.FontName = "ＭＳ ゴシック"
            Me.Comment.AN.Style = 0    '標準
            Me.Comment.AN.UnderLine = 0    'アンダーラインOFF
            Me.Comment.AN.Strikethrough = 0    '取り消し線OFF
        End Sub

        ''' <summary>
        ''' Deep copy of the whole font tree: all ten groups and their leaves are rebuilt from the
        ''' serialized bytes. Every object reachable from these fields must be serializable, or
        ''' Serialize throws and the exception is rethrown to the caller.
        ''' </summary>
        Public Overloads Function Clone() As ScadDwMfontxStructure

            Dim tstream As System.IO.MemoryStream = Nothing
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = Nothing
            Dim buff As ScadDwMfontxStructure = Nothing

            Try
                'オブジェクトをシリアル化する MemoryStream を作成
                tstream = New System.IO.MemoryStream

                'BinaryFormatter を作成
                bf = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                'シリアル化
                bf.Serialize(tstream, Me)

                ' Rewind after writing so Deserialize reads the font tree from its first byte.
                tstream.Position = 0

                'デシリアル化
                buff = DirectCast(bf.Deserialize(tstream), ScadDwMfontxStructure)

            Catch ex As Exception
                ' Rethrows unchanged, so the caller sees the original error and never gets a
                ' half-built copy.
                Throw
            Finally
                If IsNothing(tstream) = False Then
                    tstream.Close()
                    tstream = Nothing
                End If
                If IsNothing(bf) = False Then
                    bf = Nothing
                End If
            End Try

            ' Returned only after a successful round trip; the caller owns a tree that shares
            ' nothing with this instance.
            Return buff
        End Function

    End Class

    '--------------------------------------------------------------------------------
    '■構造体定義
    '--------------------------------------------------------------------------------
    <System.Serializable()> _
    Partial Public Class ScadDwMfontxItemxStructure
        ''' <summary>
        ''' FontName holds the font name string that the font constructor writes for each leaf.
        ''' </summary>
        Public FontName As String      'フォント名称
        ''' <summary>
        ''' Style, UnderLine and Strikethrough are integer codes, and the font constructor sets each
        ''' of them to 0 for every leaf it fills.
        ''' </summary>
        Public Style As Integer          'スタイル
        Public UnderLine As Integer           'アンダーライン
        Public Strikethrough As Integer           '取消し線
    End Class

End Class

End Namespace
