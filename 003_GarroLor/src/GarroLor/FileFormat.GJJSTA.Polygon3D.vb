Namespace GarroLor
Partial Public Class FileFormat
    Partial Public Class CJTSTAxStructure
        ''' <summary>
        ''' フランジ情報
        ''' </summary>
        Partial Public Class FlangexStructure
            ''' <summary>
            ''' ジッグザグ設定フラグ
            ''' 0:未/1:済
            ''' </summary>
            ''' <remarks></remarks>
            Public isZigzag As Integer = 0
            ''' <summary>
            ''' フランジ接合用横列数
            ''' </summary>
            ''' <remarks></remarks>
            Public nf As Integer = 0
            ''' <summary>
            ''' フランジ接合用縦列数
            ''' </summary>
            ''' <remarks></remarks>
            Public mf As Integer = 0
            ''' <summary>
            ''' フランジ接合用鼓型部長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public KubiL As Double = 0
            ''' <summary>
            ''' フランジ接合用鋼材端距離
            ''' </summary>
            ''' <remarks></remarks>
            Public g1 As Double = 0
            ''' <summary>
            ''' フランジ接合用鋼材縁距離
            ''' </summary>
            ''' <remarks></remarks>
            Public g2 As Double = 0
            ''' <summary>
            ''' フランジ接合用ピッチ
            ''' </summary>
            ''' <remarks></remarks>
            Public pitch As Double = 0
            ''' <summary>
            ''' フランジ接合用裏板天端距離
            ''' </summary>
            ''' <remarks></remarks>
            Public e1 As Double = 0
            ''' <summary>
            ''' 外側プレート厚
            ''' </summary>
            ''' <remarks></remarks>
            Public OutsideThickness As Double = 0
            ''' <summary>
            ''' 外側せい(積層接合ｐﾚｰﾄせい2)
            ''' </summary>
            ''' <remarks></remarks>
            Public OutsideWidth As Double = 0
            ''' <summary>
            ''' 外側プレート長さ(積層接合ｐﾚｰﾄ長さ2)
            ''' </summary>
            ''' <remarks></remarks>
            Public OutsideLength As Double = 0
            ''' <summary>
            ''' 内側プレート厚
            ''' </summary>
            ''' <remarks></remarks>
            Public InsideThickness As Double = 0
            ''' <summary>
            ''' 内側せい(積層接合ぷれーとせい1)
            ''' </summary>
            ''' <remarks></remarks>
            Public InsideWidth As Double = 0
            ''' <summary>
            ''' 内側プレート長さ(積層接合ぷれーと長さ1)
            ''' </summary>
            ''' <remarks></remarks>
            Public InsideLength As Double = 0


            ''' <summary>
            ''' Makes a deep copy by writing this record to memory in binary form and reading it
            ''' back. Every field, nested object and array comes back as a new instance, so editing
            ''' the copy never changes this record. Serialize throws SerializationException unless
            ''' this class and every object it references are marked Serializable. For a partial
            ''' class the attribute may sit on any of its declarations.
            ''' </summary>
            Public Function Clone() As FlangexStructure
                Dim newBin As FlangexStructure
                ' The Using block disposes the memory stream even when Serialize or Deserialize
                ' throws, and the exception still reaches the caller.
                Using ms As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(ms, Me)
                    ' Serialize leaves the stream positioned after the last byte written. Without
                    ' this rewind, Deserialize would start reading at the end and throw instead of
                    ' returning the record.
                    ms.Position = 0
                    ' Deserialize builds the object without running Sub New or field initializers,
                    ' so every value in the copy comes from the stream. The result has the runtime
                    ' type of Me, so the DirectCast holds.
                    newBin = DirectCast(bf.Deserialize(ms), FlangexStructure)
                End Using
                Return newBin
            End Function
        End Class
        ''' <summary>
        ''' ウエブ情報(H300高用)
        ''' </summary>
        <Serializable()>
        Public Class WebH3xStructure

            ''' <summary>
            ''' ボルト配列Ｍ
            ''' </summary>
            ''' <remarks></remarks>
            Public mw As Integer = 0
            ''' <summary>
            ''' ボルト配列Ｎ　(Ｍ・Ｎ共に２ＪＯＩＮを基本とする。）
            ''' </summary>
            ''' <remarks></remarks>
            Public BoltColumnCount As Integer = 0
            ''' <summary>
            ''' 鼓型部長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public KubiL As Double = 0
            ''' <summary>
            ''' 鋼材縁　状況に応じて値を設定する
            ''' </summary>
            ''' <remarks></remarks>
            Public pC As Double = 0
            ''' <summary>
            ''' 鋼材端
            ''' </summary>
            ''' <remarks></remarks>
            Public pL As Double = 0
            ''' <summary>
            ''' 端鋼材～ボルトの作用縁
            ''' </summary>
            ''' <remarks></remarks>
            Public EdgeDistance As Double = 0
            ''' <summary>
            ''' プレート厚
            ''' </summary>
            ''' <remarks></remarks>
            Public PlateThickness As Double = 0
            ''' <summary>
            ''' せい
            ''' </summary>
            ''' <remarks></remarks>
            Public PlateWidth As Double = 0
            ''' <summary>
            ''' 長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public PlateLength As Double = 0

            ''' <summary>
            ''' Uses the same round-trip copy as the other Clone methods. WebH3xStructure and
            ''' WebH4xStructure carry identical fields but are unrelated types. A value of one
            ''' cannot be assigned or cast to the other, so moving data between them has to be done
            ''' field by field.
            ''' </summary>
            Public Function Clone() As WebH3xStructure
                Dim newBin As WebH3xStructure
                Using ms As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(ms, Me)
                    ' Rewind so Deserialize reads from the first byte written.
                    ms.Position = 0
                    newBin = DirectCast(bf.Deserialize(ms), WebH3xStructure)
                End Using
                Return newBin
            End Function
        End Class
        ''' <summary>
        ''' ウエブ情報(H400以上用)
        ''' </summary>
        <Serializable()>
        Public Class WebH4xStructure

            ''' <summary>
            ''' ボルト配列Ｍ
            ''' </summary>
            ''' <remarks></remarks>
            Public mw As Integer = 0
            ''' <summary>
            ''' ボルト配列Ｎ　(Ｍ・Ｎ共に２ＪＯＩＮを基本とする。）
            ''' </summary>
            ''' <remarks></remarks>
            Public BoltColumnCount As Integer = 0
            ''' <summary>
            ''' 鼓型部長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public KubiL As Double = 0
            ''' <summary>
            ''' 鋼材縁　状況に応じて値を設定する
            ''' </summary>
            ''' <remarks></remarks>
            Public pC As Double = 0
            ''' <summary>
            ''' 鋼材端
            ''' </summary>
            ''' <remarks></remarks>
            Public pL As Double = 0
            ''' <summary>
            ''' 端鋼材～ボルトの作用縁
            ''' </summary>
            ''' <remarks></remarks>
            Public EdgeDistance As Double = 0
            ''' <summary>
            ''' プレート厚
            ''' </summary>
            ''' <remarks></remarks>
            Public PlateThickness As Double = 0
            ''' <summary>
            ''' せい
            ''' </summary>
            ''' <remarks></remarks>
            Public PlateWidth As Double = 0
            ''' <summary>
            ''' 長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public PlateLength As Double = 0

            ''' <summary>
            ''' This is the H400-and-up web record, copied the same way as the H300 one. The copy
            ''' holds only Integer and Double fields, so nothing in it is shared with this record.
            ''' </summary>
            Public Function Clone() As WebH4xStructure
                Dim newBin As WebH4xStructure
                Using ms As New IO.MemoryStream()
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(ms, Me)
                    ' Rewind so Deserialize reads from the first byte written.
                    ms.Position = 0
                    newBin = DirectCast(bf.Deserialize(ms), WebH4xStructure)
                End Using
                Return newBin
            End Function
        End Class
    End Class
    ''' <summary>
    ''' ガセット情報
    ''' </summary>
    <Serializable()>
    Public Class GJJPLANxStructure
        ''' <summary>
        ''' ガセット名称
        ''' </summary>
        ''' <remarks></remarks>
        Public KaiName As String = ""
        ''' <summary>
        ''' 符号
        ''' </summary>
        ''' <remarks></remarks>
        Public Fugo As String = ""
        ''' <summary>
        ''' 継手符号
        ''' </summary>
        ''' <remarks></remarks>
        Public MemberName As String
        ''' <summary>
        ''' 印刷判断フラグ
        ''' </summary>
        ''' <remarks></remarks>
        Public prnFlag As Integer = 0
        ''' <summary>
        ''' 編集許可フラグ
        ''' </summary>
        ''' <remarks></remarks>
        Public lockFlag As Integer = 0
        ''' <summary>
        ''' 形状情報
        ''' </summary>
        <Serializable()>
        Public Class ShapexStructure
            ''' <summary>
            ''' 形鋼の種類
            ''' </summary>
            ''' <remarks></remarks>
            Public KEI As String = ""
            ''' <summary>
            ''' H[500
            ''' </summary>
            ''' <remarks></remarks>
            Public HH As Double = 0.0
            ''' <summary>
            ''' B  270
            ''' </summary>
            ''' <remarks></remarks>
            Public BB As Double = 0.0
            ''' <summary>
            ''' tw  12
            ''' </summary>
            ''' <remarks></remarks>
            Public TW As Double = 0.0
            ''' <summary>
            ''' tf  19
            ''' </summary>
            ''' <remarks></remarks>
            Public TF As Double = 0.0
            ''' <summary>
            ''' R   13
            ''' </summary>
            ''' <remarks></remarks>
            Public RR As Double = 0.0
            ''' <summary>
            ''' 形鋼の材質図番
            ''' </summary>
            ''' <remarks></remarks>
            Public MM As Integer = 0
            ''' <summary>
            ''' ボルト等級(参照用）
            ''' </summary>
            ''' <remarks></remarks>
            Public BltMei As String = ""
        End Class
        ''' <summary>
        ''' 形状情報
        ''' </summary>
        ''' <remarks></remarks>
        Public Shape As New ShapexStructure
        ''' <summary>
        ''' 材料質量
        ''' </summary>
        ''' <remarks></remarks>
        Public Mritu As Double = 0.0
        ''' <summary>
        ''' 施工時期
        ''' </summary>
        ''' <remarks>0=現場,1=工場接合</remarks>
        Public ReinforcingMaterial As Integer = 0
        ''' <summary>
        ''' ボルト等級(参照用）
        ''' </summary>
        ''' <remarks></remarks>
        Public BoltMaterialName As String = ""
        ''' <summary>
        ''' フランジ情報
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable()>
        Public Class FRANGExStructure
            ''' <summary>
            ''' Ｍ・Ｎ共に２ＪＯＩＮを基本とする。ジグザグを考慮した場合はそれ以上となる。
            ''' </summary>
            ''' <remarks></remarks>
            Public Blt_nf As Integer = 0
            ''' <summary>
            ''' Ｍ・Ｎ共に２ＪＯＩＮを基本とする。ジグザグを考慮した場合はそれ以上となる。
            ''' </summary>
            ''' <remarks></remarks>
            Public Blt_mf As Integer = 0
            ''' <summary>
            ''' 鼓型部長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public KubiLen As Double = 0.0
            ''' <summary>
            ''' 鋼材縁　状況に応じて値を設定する
            ''' </summary>
            ''' <remarks></remarks>
            Public g1 As Double = 0.0
            ''' <summary>
            ''' 鋼材端	70mm固定
            ''' </summary>
            ''' <remarks></remarks>
            Public g2 As Double = 0.0
            ''' <summary>
            ''' ボルトの欠孔ピッチ
            ''' </summary>
            ''' <remarks></remarks>
            Public PIT As Double = 0.0
            ''' <summary>
            ''' フランジ開口部　建地の材軸間隔からフランジ形鋼を引く
            ''' </summary>
            ''' <remarks></remarks>
            Public Aki As Double = 0.0
            ''' <summary>
            ''' ジグザグ指示
            ''' </summary>
            ''' <remarks>０＝指示なし、１＝指示あり</remarks>
            Public chidori As Integer = 0
            ''' <summary>
            ''' 作用縁	e1	12.5、16.5、20.5、24.5、47.5、39.5
            ''' プレートの情報
            ''' </summary>
            ''' <remarks></remarks>
            Public pl_Atu1 As Double = 0.0 '厚さ
            ''' <summary>
            ''' プレートの情報
            ''' </summary>
            ''' <remarks></remarks>
            Public pl_Wid1 As Double = 0.0 '幅
            ''' <summary>
            ''' プレートの情報
            ''' </summary>
            ''' <remarks></remarks>
            Public pl_Len1 As Double = 0.0 '長さ
            ''' <summary>
            ''' プレートの情報
            ''' </summary>
            ''' <remarks></remarks>
            Public pl_Atu2 As Double = 0.0 '厚さ
            ''' <summary>
            ''' プレートの情報
            ''' </summary>
            ''' <remarks></remarks>
            Public pl_Wid2 As Double = 0.0 '幅
            ''' <summary>
            ''' プレートの情報
            ''' </summary>
            ''' <remarks></remarks>
            Public pl_Len2 As Double = 0.0 '長さ

        End Class
        ''' <summary>
        ''' ウエブ情報
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable()>
        Public Class WEBxStructure
            ''' <summary>
            ''' ボルト配列Ｍ
            ''' </summary>
            ''' <remarks>１列</remarks>
            Public Blt_mw As Integer = 0
            ''' <summary>
            ''' ボルト配列Ｎ　(Ｍ・Ｎ共に２ＪＯＩＮを基本とする。）
            ''' </summary>
            ''' <remarks></remarks>
            Public Blt_nw As Integer = 0
            ''' <summary>
            ''' 鼓型部長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public KubiLen As Double = 0.0
            ''' <summary>
            ''' 鋼材縁　状況に応じて値を設定する
            ''' </summary>
            ''' <remarks></remarks>
            Public Pc As Double = 0.0
            ''' <summary>
            ''' 鋼材端	70mm固定
            ''' </summary>
            ''' <remarks></remarks>
            Public pL As Double = 0.0
            ''' <summary>
            ''' 欠損控除量qは使用ボルト径に応じて定まる係数。７０　（Ｍ２０以下）　８０（Ｍ２２以上）
            ''' </summary>
            ''' <remarks></remarks>
            Public Aki As Double = 0.0
            ''' <summary>
            ''' 欠損控除量qは使用ボルト径に応じて定まる係数。７０　（Ｍ２０以下）　８０（Ｍ２２以上）
            ''' </summary>
            ''' <remarks></remarks>
            Public Aki0 As Double = 0.0
            ''' <summary>
            ''' 作用縁	e1	47.5、51.5
            ''' プレートの情報
            ''' </summary>
            ''' <remarks></remarks>
            Public pl_Atu As Double = 0.0 '厚さ
            ''' <summary>
            ''' プレートの情報
            ''' </summary>
            ''' <remarks></remarks>
            Public pl_Wid As Double = 0.0 '幅
            ''' <summary>
            ''' プレートの情報
            ''' </summary>
            ''' <remarks></remarks>
            Public pl_Len As Double = 0.0 '長さ
        End Class
        ''' <summary>
        ''' フランジ情報
        ''' </summary>
        ''' <remarks></remarks>
        Public Fran As New FRANGExStructure
        ''' <summary>
        ''' ウエブ情報
        ''' </summary>
        ''' <remarks></remarks>
        Public Web As New WEBxStructure
        ''' <summary>
        ''' 計算フラグ
        ''' </summary>
        ''' <remarks>0=未計算,1=計算済</remarks>
        Public CalFlag As Boolean = False
        ''' <summary>
        ''' 限界状態設計法フラグ
        ''' </summary>
        ''' <remarks>0=単一設計法,1=H97年限界状態設計法</remarks>
        Public H97Flag As Integer = 0
        ''' <summary>
        ''' 係数
        ''' </summary>
        ''' <remarks></remarks>
        Public MrituHosei As Double = 1.0
        ''' <summary>
        ''' 施工係数
        ''' </summary>
        ''' <remarks></remarks>
        Public AlfaJ As Double = 0.0
        ''' <summary>
        ''' 許容箇所
        ''' </summary>
        ''' <remarks></remarks>
        Public Hantei As Boolean = False
        ''' <summary>
        ''' 有効フラグ
        ''' </summary>
        ''' <remarks>0:初期状態,1:ｶｼ付登録済</remarks>
        Public ActiveFlag As Integer = 0

        ''' <summary>
        ''' Copies Shape, Fran and Web as new objects along with the scalar fields, so nested
        ''' settings on the copy can be edited independently. Each of these nested classes is marked
        ''' Serializable here; without that the Serialize call would throw. MemberName has no
        ''' initializer and is Nothing on a new record, and in that case the copy also holds
        ''' Nothing.
        ''' </summary>
        Public Function Clone() As GJJPLANxStructure
            Dim newBin As GJJPLANxStructure
            Using ms As New IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Rewind so Deserialize reads from the first byte written.
                ms.Position = 0
                newBin = DirectCast(bf.Deserialize(ms), GJJPLANxStructure)
            End Using
            Return newBin
        End Function

    End Class
    ''' <summary>
    ''' 無補剛腹板継手のヒールプレート設計
    ''' </summary>
    <Serializable()>
    Public Class GJJSTAxStructure
        ''' <summary>
        ''' Starts as an empty string rather than Nothing, so a new record can be compared or joined
        ''' to other text without a null check.
        ''' </summary>
        Public Fugo As String = ""
        ''' <summary>
        ''' 柱形鋼情報
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable()>
        Public Class ShapexStructure
            ''' <summary>
            ''' 形鋼の種類(図記号の番号)
            ''' </summary>
            ''' <remarks></remarks>
            Public SectionName As String = ""
            ''' <summary>
            ''' H 
            ''' </summary>
            ''' <remarks></remarks>
            Public Height As Double = 0.0
            ''' <summary>
            ''' B  
            ''' </summary>
            ''' <remarks></remarks>
            Public Width As Double = 0.0
            ''' <summary>
            ''' tw  
            ''' </summary>
            ''' <remarks></remarks>
            Public WebThickness As Double = 0.0
            ''' <summary>
            ''' tf  
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangeThickness As Double = 0.0
            ''' <summary>
            ''' R   
            ''' </summary>
            ''' <remarks></remarks>
            Public RR As Double = 0.0
            ''' <summary>
            ''' 材質図番号
            ''' </summary>
            ''' <remarks></remarks>
            Public Count As Integer = 0
        End Class
        ''' <summary>
        ''' 接合部(フランジ側,ウェブ側）情報
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable()>
        Public Class JOINxStructure
            ''' <summary>
            ''' フランジ接合用横列数
            ''' </summary>
            ''' <remarks>Ｍ・Ｎ共に２ＪＯＩＮを基本とする。ジグザグを考慮した場合はそれ以上となることがある。</remarks>
            Public FlangeBoltRows As Integer = 0
            ''' <summary>
            ''' フランジ接合用縦列数
            ''' </summary>
            ''' <remarks>Ｍ・Ｎ共に２ＪＯＩＮを基本とする。ジグザグを考慮した場合はそれ以上となることがある。</remarks>
            Public FlangeBoltCount As Integer = 0
            ''' <summary>
            ''' ボルト形鋼の種類
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangeBoltSection As String = ""
            ''' <summary>
            ''' フランジ接合用ゲージの数
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangeThickness1 As Double = 0.0
            ''' <summary>
            ''' フランジ接合用鼓型部長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangeThickness2 As Double = 0.0
            ''' <summary>
            ''' フランジ接合用鋼材端距離
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangePlateCount As Integer = 0
            ''' <summary>
            ''' フランジ接合用応力方向ピッチ
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangePlatePitch As Double = 0.0
            ''' <summary>
            ''' フランジ接合用鋼材縁距離
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangePlateEdge As Double = 0.0
            ''' <summary>
            ''' フランジ接合用芯ずらし量(ゲージ方向)	
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangePlateEdgeSpacing As Double = 0.0
            ''' <summary>
            ''' フランジ接合用ジグザグ鋼材端距離	
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangeGussetCount As Integer = 0
            ''' <summary>
            ''' フランジ接合用ジグザグ応力方向ピッチ	
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangeGussetPitch As Double = 0.0
            ''' <summary>
            ''' フランジ接合用ジグザグ鋼材縁距離	
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangeGussetEdge As Double = 0.0
            ''' <summary>
            ''' フランジ接合用ジグザグ芯ずらし量(ゲージ方向)	
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangeGussetEdgeSpacing As Double = 0.0
            ''' <summary>
            ''' フランジ接合用裏板天端距離
            ''' </summary>
            ''' <remarks></remarks>
            Public FlangeBoltHeight As Double = 0.0
            ''' <summary>
            ''' ウェブ接合用横列数
            ''' </summary>
            ''' <remarks></remarks>
            Public WebBoltRows As Integer = 0
            ''' <summary>
            ''' ウェブ接合用縦列数	Ｍ・Ｎ共に２ＪＯＩＮを基本とする。ジグザグを考慮した場合はそれ以上となることがある。
            ''' </summary>
            ''' <remarks></remarks>
            Public WebBoltCount As Integer = 0
            ''' <summary>
            ''' ウェブ接合用形鋼の種類
            ''' </summary>
            ''' <remarks></remarks>
            Public WebBoltSection As String = ""
            ''' <summary>
            ''' ウェブ接合用鼓型部長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public WebPitch As Double = 0.0
            ''' <summary>
            ''' 鼓型部長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public WebThickness As Double = 0.0
            ''' <summary>
            ''' ウェブ接合用鋼材端距離
            ''' </summary>
            ''' <remarks></remarks>
            Public WebPN As Integer = 0
            ''' <summary>
            ''' ウェブ接合用応力方向ピッチ
            ''' </summary>
            ''' <remarks></remarks>
            Public WebPP As Double = 0.0
            ''' <summary>
            ''' ウェブ接合用鋼材縁距離
            ''' </summary>
            ''' <remarks></remarks>
            Public WebPE As Double = 0.0
            ''' <summary>
            '''ウェブ接合用芯ずらし量(ゲージ方向)	
            ''' </summary>
            ''' <remarks></remarks>
            Public WebPES As Double = 0.0
            ''' <summary>
            ''' ウェブ接合用ジグザグ鋼材端距離	
            ''' </summary>
            ''' <remarks></remarks>
            Public WebGN As Integer = 0
            ''' <summary>
            ''' ウェブ接合用ジグザグ応力方向ピッチ	
            ''' </summary>
            ''' <remarks></remarks>
            Public WebGP As Double = 0.0
            ''' <summary>
            ''' ウェブ接合用ジグザグ鋼材縁距離	
            ''' </summary>
            ''' <remarks></remarks>
            Public WebGE As Double = 0.0
            ''' <summary>
            ''' ウェブ接合用ジグザグ芯ずらし量(ゲージ方向)
            ''' </summary>
            ''' <remarks></remarks>
            Public WebGES As Double = 0.0
            ''' <summary>
            ''' ウェブ接合用裏板天端距離
            ''' </summary>
            ''' <remarks></remarks>
            Public WebBH As Double = 0.0
        End Class
        ''' <summary>
        ''' 柱形鋼情報
        ''' </summary>
        ''' <remarks></remarks>
        Public Shape As New ShapexStructure
        ''' <summary>
        ''' フランジ及びウェブ情報
        ''' </summary>
        ''' <remarks></remarks>
        Public JOIN As New JOINxStructure
        ''' <summary>
        ''' 有効フラグ
        ''' </summary>
        ''' <remarks>0:初期状態,1:ｶｼ付登録済</remarks>
        Public ActiveFlag As Integer = 0

        ''' <summary>
        ''' Copies Shape and JOIN as new objects, so changes to the copy's column section or joint
        ''' layout leave this record unchanged.
        ''' </summary>
        Public Function Clone() As GJJSTAxStructure
            Dim newBin As GJJSTAxStructure
            Using ms As New IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Rewind so Deserialize reads from the first byte written.
                ms.Position = 0
                newBin = DirectCast(bf.Deserialize(ms), GJJSTAxStructure)
            End Using
            Return newBin
        End Function
    End Class
    ''' <summary>
    ''' 重ね継手の設計
    ''' </summary>
    <Serializable()>
    Public Class GJTSTAxStructure
        ''' <summary>
        ''' 図番号
        ''' </summary>
        ''' <remarks></remarks>
        Public Fugo As String = ""
        ''' <summary>
        ''' ボルト規格
        ''' </summary>
        ''' <remarks></remarks>
        Public BoltKEI As String = ""
        ''' <summary>
        ''' ボルト材質
        ''' </summary>
        ''' <remarks></remarks>
        Public BoltMate As String = ""
        ''' <summary>
        ''' 板厚係数
        ''' </summary>
        ''' <remarks></remarks>
        Public PlateMM As Integer = 0
        ''' <summary>
        ''' 首下距離
        ''' </summary>
        ''' <remarks></remarks>
        Public ShapeClearance As Double = 10
        ''' <summary>
        '''フランジ情報
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable()>
        Public Class FlangexStructure
            ''' <summary>
            ''' ジッグザグ設定フラグ
            ''' 0:未/1:済
            ''' </summary>
            ''' <remarks></remarks>
            Public isZigzag As Integer = 0
            ''' <summary>
            ''' フランジ接合用横列数
            ''' </summary>
            ''' <remarks></remarks>
            Public nf As Integer = 0
            ''' <summary>
            ''' フランジ接合用縦列数
            ''' </summary>
            ''' <remarks></remarks>
            Public mf As Integer = 0
            ''' <summary>
            ''' フランジ接合用鼓型部長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public KubiL As Double = 0
            ''' <summary>
            ''' フランジ接合用鋼材端距離
            ''' </summary>
            ''' <remarks></remarks>
            Public g1 As Double = 0
            ''' <summary>
            ''' フランジ接合用鋼材縁距離
            ''' </summary>
            ''' <remarks></remarks>
            Public g2 As Double = 0
            ''' <summary>
            ''' フランジ接合用ピッチ
            ''' </summary>
            ''' <remarks></remarks>
            Public pitch As Double = 0
            ''' <summary>
            ''' フランジ接合用裏板天端距離
            ''' </summary>
            ''' <remarks></remarks>
            Public e1 As Double = 0
            ''' <summary>
            ''' 外側プレート厚
            ''' </summary>
            ''' <remarks></remarks>
            Public OutsideThickness As Double = 0
            ''' <summary>
            ''' 外側プレート幅(積層接合ｐﾚｰﾄせい2)
            ''' </summary>
            ''' <remarks></remarks>
            Public OutsideWidth As Double = 0
            ''' <summary>
            ''' 外側プレート長さ(積層接合ｐﾚｰﾄ長さ2)
            ''' </summary>
            ''' <remarks></remarks>
            Public OutsideLength As Double = 0
            ''' <summary>
            ''' 内側プレート厚
            ''' </summary>
            ''' <remarks></remarks>
            Public InsideThickness As Double = 0
            ''' <summary>
            ''' 内側プレート幅(積層接合ぷれーとせい1)
            ''' </summary>
            ''' <remarks></remarks>
            Public InsideWidth As Double = 0
            ''' <summary>
            ''' 内側プレート長さ(積層接合ぷれーと長さ1)
            ''' </summary>
            ''' <remarks></remarks>
            Public InsideLength As Double = 0
        End Class
        ''' <summary>
        ''' ウエブ情報
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable()>
        Public Class WebxStructure
            ''' <summary>
            ''' ボルト配列Ｍ
            ''' </summary>
            ''' <remarks></remarks>
            Public mw As Integer = 0
            ''' <summary>
            ''' ボルト配列Ｎ　(Ｍ・Ｎ共に２ＪＯＩＮを基本とする。）
            ''' </summary>
            ''' <remarks></remarks>
            Public nw As Integer = 0
            ''' <summary>
            ''' 鼓型部長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public KubiL As Double = 0
            ''' <summary>
            ''' 鋼材縁　状況に応じて値を設定する
            ''' </summary>
            ''' <remarks></remarks>
            Public pC As Double = 0
            ''' <summary>
            ''' 鋼材端	70mm固定
            ''' </summary>
            ''' <remarks></remarks>
            Public pL As Double = 0
            ''' <summary>
            ''' 端鋼材～ボルトの作用縁
            ''' </summary>
            ''' <remarks></remarks>
            Public e1 As Double = 0
            ''' <summary>
            ''' プレート厚
            ''' </summary>
            ''' <remarks></remarks>
            Public PlateThickness As Double = 0
            ''' <summary>
            ''' せい
            ''' </summary>
            ''' <remarks></remarks>
            Public PlateWidth As Double = 0
            ''' <summary>
            ''' 長さ
            ''' </summary>
            ''' <remarks></remarks>
            Public PlateLength As Double = 0
        End Class
        ''' <summary>
        '''フランジ情報
        ''' </summary>
        ''' <remarks></remarks>
        Public Flange As New FlangexStructure
        ''' <summary>
        ''' ウエブ情報
        ''' </summary>
        ''' <remarks></remarks>
        Public Web As New WebxStructure
        ''' <summary>
        ''' 有効フラグ0:初期状態,1:ｶｼ付登録済
        ''' </summary>
        ''' <remarks></remarks>
        Public ActiveFlag As Integer

        ''' <summary>
        ''' Copies Flange and Web as new objects. ShapeClearance is the only field here that starts
        ''' nonzero (10). A copy made here does not take that default; it gets whatever value this
        ''' record holds. ActiveFlag has no initializer but still starts at 0, the Integer default.
        ''' </summary>
        Public Function Clone() As GJTSTAxStructure
            Dim newBin As GJTSTAxStructure
            Using ms As New IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Rewind so Deserialize reads from the first byte written.
                ms.Position = 0
                newBin = DirectCast(bf.Deserialize(ms), GJTSTAxStructure)
            End Using
            Return newBin
        End Function

    End Class
    ''' <summary>
    ''' ブラケット・柱、斜材継手の設計のガセット及びリブ
    ''' </summary>
    <Serializable()>
    Public Class BSIGSTAxStructure
        ''' <summary>
        ''' 図番号
        ''' </summary>
        ''' <remarks></remarks>
        Public Fugo As String = ""
        ''' <summary>
        ''' ガセット情報
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable()>
        Public Class GussetxStructure

            ''' <summary>
            ''' 胴板とガセットの接合部の設計区分（0が純せん断,1が偏心,2が偏心)
            ''' </summary>
            ''' <remarks></remarks>
            Public connectiontype As Integer = 0

            ''' <summary>
            ''' フランジ（胴板）の照査区分 0:偏心如何に関わらず行う/1:偏心した場合のみ
            ''' </summary>
            ''' <remarks></remarks>
            Public flangetype As Integer = 0

            ''' <summary>
            ''' 強度計算に使用する板厚	0:設定値/1:1段目の板厚/2…
            ''' </summary>
            ''' <remarks></remarks>
            Public strengthplate As Integer = 0

            ''' <summary>
            ''' 板厚
            ''' </summary>
            ''' <remarks></remarks>
            Public thickness As Double = 0
            ''' <summary>
            ''' ボルト情報
            ''' </summary>
            ''' <remarks></remarks>
            <Serializable()>
            Public Class BoltxStructure
                ''' <summary>
                ''' ボルト種類
                ''' </summary>
                ''' <remarks></remarks>
                Public name As String = ""
                ''' <summary>
                ''' ボルト規格
                ''' </summary>
                ''' <remarks></remarks>
                Public strength As String = ""
                ''' <summary>
                ''' ボルト列
                ''' </summary>
                ''' <remarks></remarks>
                Public m As Integer = 0
                ''' <summary>
                ''' ボルト横ピッチ
                ''' </summary>
                ''' <remarks></remarks>
                Public pC As Double = 0
                ''' <summary>
                ''' ボルト段数
                ''' </summary>
                ''' <remarks></remarks>
                Public n As Integer = 0
                ''' <summary>
                ''' ボルト縦ピッチ
                ''' </summary>
                ''' <remarks></remarks>
                Public pL As Double = 0
                ''' <summary>
                ''' ボルト鼓型部長さ
                ''' </summary>
                ''' <remarks></remarks>
                Public KubiL As Double = 0
            End Class
            ''' <summary>
            ''' ボルト情報
            ''' </summary>
            ''' <remarks></remarks>
            Public Bolt As New BoltxStructure
            ''' <summary>
            ''' ガセットのせい
            ''' </summary>
            ''' <remarks></remarks>
            Public Clearance As Double = 10
            ''' <summary>
            ''' フランジの切り欠き
            ''' </summary>
            ''' <remarks></remarks>
            Public flangecut As Double = 0
            ''' <summary>
            ''' ボルト応力直交方向最外縁と砂測地との距離
            ''' </summary>
            ''' <remarks></remarks>
            Public e1 As Double = 0
            ''' <summary>
            ''' ボルト応力直交方向ボルト間距離
            ''' </summary>
            ''' <remarks></remarks>
            Public e2 As Double = 0
            ''' <summary>
            ''' ボルト応力直交方向最外縁と弦材端部との距離
            ''' </summary>
            ''' <remarks></remarks>
            Public e3 As Double = 0
            ''' <summary>
            ''' ボルトが2群合計で4列以上の場合の応力直交方向最外縁と砂測地との距離
            ''' </summary>
            ''' <remarks></remarks>
            Public e4 As Double = 0
            ''' <summary>
            ''' ボルト応力方向最外縁と砂測地との距離
            ''' </summary>
            ''' <remarks></remarks>
            Public h1 As Double = 0
            ''' <summary>
            ''' ボルト応力方向ピッチ
            ''' </summary>
            ''' <remarks></remarks>
            Public h2 As Double = 0
            ''' <summary>
            ''' リベット応力方向偏心量
            ''' </summary>
            ''' <remarks></remarks>
            Public ey As Double = 0
            ''' <summary>
            ''' リベット軸方向偏心量
            ''' </summary>
            ''' <remarks></remarks>
            Public ez As Double = 0
            ''' <summary>
            ''' ガセットの応力方向の曲げ半径
            ''' </summary>
            ''' <remarks></remarks>
            Public R As Double = 0
        End Class
        ''' <summary>
        ''' リブ情報
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable()>
        Public Class RibxStructure
            ''' <summary>
            ''' 強度計算に使用する板厚	0:設定値/1:…
            ''' </summary>
            ''' <remarks></remarks>
            Public strengthplate As Integer = 0
            ''' <summary>
            ''' リブ厚
            ''' </summary>
            ''' <remarks></remarks>
            Public thickness As Double = 0
        End Class
        ''' <summary>
        ''' ガセット情報
        ''' </summary>
        ''' <remarks></remarks>
        Public Gusset As New GussetxStructure
        ''' <summary>
        ''' リブ情報
        ''' </summary>
        ''' <remarks></remarks>
        Public RibSpec As New RibxStructure
        ''' <summary>
        ''' 有効フラグ	0:初期状態,1:ｶｼ付登録済
        ''' </summary>
        ''' <remarks></remarks>
        Public ActiveFlag As Integer = 0

        ''' <summary>
        ''' Copies Gusset, including its nested Bolt object, and RibSpec. Gusset.Clearance starts at
        ''' 10 on a new record, but the copy takes the value this record holds.
        ''' </summary>
        Public Function Clone() As BSIGSTAxStructure
            Dim newBin As BSIGSTAxStructure
            Using ms As New IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Rewind so Deserialize reads from the first byte written.
                ms.Position = 0
                newBin = DirectCast(bf.Deserialize(ms), BSIGSTAxStructure)
            End Using
            Return newBin
        End Function
    End Class
    ''' <summary>
    ''' Bolt material record holding tensile, shear and yield strength, a safety factor and a free
    ''' comment. All numbers start at zero and both strings start empty until set.
    ''' </summary>
    <Serializable()>
    Public Class KOBOLTSTxStructure
        ''' <summary>
        ''' ボルト材質
        ''' </summary>
        ''' <remarks></remarks>
        Public BoltMaterialName As String = ""
        ''' <summary>
        ''' 引張強度
        ''' </summary>
        ''' <remarks></remarks>
        Public TensileStrength As Double = 0
        ''' <summary>
        ''' せん断強度
        ''' </summary>
        ''' <remarks></remarks>
        Public ShearStrength As Double = 0
        ''' <summary>
        ''' 安全率
        ''' </summary>
        ''' <remarks></remarks>
        Public SafetyFactor As Double = 0
        ''' <summary>
        ''' 降伏応力
        ''' </summary>
        ''' <remarks></remarks>
        Public YieldStrength As Double = 0
        ''' <summary>
        ''' コメント
        ''' </summary>
        ''' <remarks></remarks>
        Public Comment As String = ""

        ''' <summary>
        ''' The fields are only Strings and Doubles, so a field-by-field copy would give an
        ''' equivalent result because strings cannot be changed in place. The round trip still
        ''' returns a fully separate object.
        ''' </summary>
        Public Function Clone() As KOBOLTSTxStructure
            Dim newBin As KOBOLTSTxStructure
            Using ms As New IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Rewind so Deserialize reads from the first byte written.
                ms.Position = 0
                newBin = DirectCast(bf.Deserialize(ms), KOBOLTSTxStructure)
            End Using
            Return newBin
        End Function
    End Class
    ''' <summary>
    ''' 作図済ソリッド3D情報(Polygon3D用)
    ''' </summary>
    <Serializable()>
    Public Class Polygon3DArrayxStructure
        ''' <summary>
        ''' ソリッド線分定義RecNo
        ''' </summary>
        Public LineID As Integer = 0
        ''' <summary>
        ''' ソリッドオブジェクトFgoID
        ''' </summary>
        Public JointId As Integer = 0
        ''' <summary>
        ''' 登録時の図形Fugo
        ''' </summary>
        ''' <remarks></remarks>
        Public FgoName As String = ""
        ''' <summary>
        ''' 開始対象部材Kaiｎo(物件構成ファイル)
        ''' </summary>
        ''' <remarks>柱梁は両端入力</remarks>
        Public FloorFrom As Integer = 0
        ''' <summary>
        ''' 終了対象部材Kaiｎo(物件構成ファイル)
        ''' </summary>
        ''' <remarks>柱梁は両端入力</remarks>
        Public FloorTo As Integer = 0
        ''' <summary>
        ''' 対象始点部材HaiFile(物件管理テーブル)
        ''' </summary>
        Public HaiFile As String = ""
        ''' <summary>
        ''' 対象始点部材のHaiRecno(物件管理テーブル)
        ''' </summary>
        Public HaiRec As Integer = 0
        ''' <summary>
        ''' 対象終点部材HaiFile(物件管理テーブル)
        ''' </summary>
        ''' <remarks>柱梁の場合</remarks>
        Public StaFile As String = ""
        ''' <summary>
        ''' 対象終点部材のHaiRecno(物件管理テーブル)
        ''' </summary>
        ''' <remarks></remarks>
        Public StaRec As Integer = 0
        ''' <summary>
        ''' 1端部の考慮
        ''' </summary>
        ''' <remarks>負=>除く、0=>基準点、正=>オフセット</remarks>
        Public Buzai1 As Double = 0
        ''' <summary>
        ''' 2端部の考慮
        ''' </summary>
        ''' <remarks>負=>除く、0=>基準点、正=>オフセット</remarks>
        Public Buzai2 As Double = 0
        ''' <summary>
        ''' 作図作成フラグ
        ''' </summary>
        ''' <remarks>1:作図方法(FgoRec)作図データ(Det3DRec)
        ''' 2:ソリッド
        ''' 3:作図方法に関連ろうるソリッド
        ''' 4:データ情報</remarks>
        Public SakuzuFlag As Integer = 0
        ''' <summary>
        ''' 作図済みHaiRecno
        ''' </summary>
        Public Det3DRec As Integer = 0
        ''' <summary>
        '''  算出始点X座標
        ''' </summary>
        Public SinSx As Double = 0
        ''' <summary>
        ''' 算出始点Y座標
        ''' </summary>
        Public SinSy As Double = 0
        ''' <summary>
        ''' 算出始点z座標
        ''' </summary>
        Public SinSz As Double = 0
        ''' <summary>
        ''' 算出終点x座標
        ''' </summary>
        Public SinEx As Double = 0
        ''' <summary>
        ''' 算出終点y座標
        ''' </summary>
        Public SinEy As Double = 0
        ''' <summary>
        ''' 算出終点z座標
        ''' </summary>
        Public SinEz As Double = 0
        ''' <summary>
        ''' GUID
        ''' </summary>
        ''' <remarks></remarks>
        Public GUID As String = ""
        ''' <summary>
        ''' 形状種類
        ''' </summary>
        ''' <remarks>
        '''     三角テーパーの場合
        '''         0:三角の頂点が始点側
        '''         1:三角の頂点が終点側
        ''' </remarks>
        Public ShapeType As Integer = 0
        ''' <summary>
        ''' ShapeType codes named by the builders. Type_PolySolid marks a solid given by a free
        ''' polygon outline (slab pieces); its code stands apart from the taper (0, 1), footing
        ''' (11-16) and steel section (101-103, 171-178) codes.
        ''' </summary>
        Public Enum Polygon3DShape
            Type_PolySolid = 200
        End Enum
        ''' <summary>
        ''' ソリッド数
        ''' </summary>
        Public SolidNum As Integer = 0
        ''' <summary>
        ''' ソリッドレコード
        ''' </summary>
        Public Solids() As Polygon3DSolid = {New Polygon3DSolid} '! 立体定義（１２個）
        ''' <summary>
        ''' Starts with one element holding BUI 0 and ConnectHaiRec 0, so index 0 can be read
        ''' on a new record without a null check.
        ''' </summary>
        Public Connect() As Polygon3DConnect = {New Polygon3DConnect}

        ''' <summary>
        ''' Field initializers run before this body. Solids already holds one Polygon3DSolid, and
        ''' its own Sub New has made a one-point Points array. This body replaces that array with
        ''' another one-point array, so Solids(0) ends with one point at index 0 while PointNum
        ''' stays 0. Objects produced by Clone do not pass through here.
        ''' </summary>
        Public Sub New()
            Solids(0).Points = New Polygon3DPoint(0) {}
            ' Element 0 has to be created explicitly, because a new array of a class type holds
            ' Nothing in every slot.
            Solids(0).Points(0) = New Polygon3DPoint
        End Sub

        ''' <summary>
        ''' Copies the Solids and Connect arrays together with every Points array they hold. Point
        ''' edits on the copy leave this record unchanged.
        ''' </summary>
        Public Function Clone() As Polygon3DArrayxStructure
            Dim newBin As Polygon3DArrayxStructure
            Using ms As New IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Rewind so Deserialize reads from the first byte written.
                ms.Position = 0
                newBin = DirectCast(bf.Deserialize(ms), Polygon3DArrayxStructure)
            End Using
            Return newBin
        End Function
        ''' <summary>
        ''' 三角壁面の線分情報
        ''' </summary>
        <Serializable()>
        Public Class Polygon3DSolid
            ''' <summary>
            ''' 界ポイント数
            ''' </summary>
            Public PointNum As Integer = 0
            ''' <summary>
            ''' Pointレコード
            ''' </summary>
            Public Points() As Polygon3DPoint '! 界点（８個）
            ''' <summary>
            ''' ポイント作成(通常:0、作成:1、削除:9以上}
            ''' </summary>
            Public PointFlag As Double = 0
            ''' <summary>
            ''' "のみフラグ
            ''' </summary>
            Public PointNot As Boolean = False
            ''' <summary>
            ''' Default form: one point at index 0 and PointNum 0. Points.Length is PointNum + 1,
            ''' the same relation the sized constructor keeps.
            ''' </summary>
            Public Sub New()
                ReDim Points(0)
                Points(0) = New Polygon3DPoint
                PointFlag = 0
                PointNot = False
            End Sub
            ''' <summary>
            ''' Points is allocated with upper bound PointN, so it holds PointN + 1 points at
            ''' indices 0 through PointN. For example, PointN = 8 gives 9 points. PointN = -1 gives
            ''' an empty array and the loop does not run.
            ''' </summary>
            Public Sub New(ByVal PointN As Integer)
                PointNum = PointN
                ReDim Points(PointN)
                ' Index 0 is filled as well, so no slot is left Nothing.
                For i As Integer = 0 To PointN
                    Points(i) = New Polygon3DPoint
                Next i
                PointFlag = 0
                PointNot = False

            End Sub
        End Class
        ''' <summary>
        ''' 界点の座標
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable()>
        Public Class Polygon3DPoint
            Public Sub New()
                x = 0
                y = 0
                z = 0
            End Sub
            ''' <summary>
            ''' Stores the arguments as x, y, z in that order, with no checking of range or
            ''' value.
            ''' </summary>
            Public Sub New(ByVal px As Double, ByVal py As Double, ByVal pz As Double)
                x = px
                y = py
                z = pz
            End Sub
            ''' <summary>
            ''' x座標
            ''' </summary>
            Public x As Double = 0
            ''' <summary>
            ''' y座標
            ''' </summary>
            Public y As Double = 0
            ''' <summary>
            ''' z座標
            ''' </summary>
            Public z As Double = 0

        End Class
        ''' <summary>
        ''' ジョイント部材
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable()>
        Public Class Polygon3DConnect
            Public Sub New()
                BUI = 0
                ConnectHaiRec = 0
            End Sub
            Public Sub New(ByVal nBUI As Integer, ByVal nConnectHaiRec As Integer)
                BUI = nBUI
                ConnectHaiRec = nConnectHaiRec
            End Sub
            Public BUI As Integer = 0
            ''' <summary>
            ''' ジョイント部材HaiRecno
            ''' </summary>
            Public ConnectHaiRec As Integer = 0
        End Class
    End Class
    ''' <summary>
    ''' 寸法表示ソリッド情報(Detail3D用)
    ''' </summary>
    <Serializable()>
    Public Class Detail3DArrayxStructure
        ''' <summary>
        ''' 1:斜材,2:柱,3:スチフナ,4:間柱（斜材有り）,5:間柱（斜材なし）
        '''  ,6:弦材フープ,7:弦材フープサブ,8:弦材中折れフープ,9:弦材シュキン,10:弦材シュキンサブ
        '''  ,11:高欄キソ,25:面外座
        ''' </summary>
        ''' <remarks></remarks>
        Public BzType As Integer = 0
        ''' <summary>
        ''' 1File内のFUGO id(BzType>5:物件管理Fugoを使用)
        ''' </summary>
        ''' <remarks></remarks>
        Public Fugo As String = ""
        ''' <summary>
        ''' 寸法補助線の開始端点(BzType>5:寸法補助線座標を使用)
        ''' </summary>
        ''' <remarks></remarks>
        Public StartX As Integer = 0
        ''' <summary>
        ''' StartY and STZ complete the start point described for StartX and follow the same
        ''' BzType &gt; 5 rule. They are Integer, so only whole numbers are stored, while StPos,
        ''' EdPos and the vectors hold Doubles.
        ''' </summary>
        Public StartY As Integer = 0
        Public STZ As Integer = 0
        ''' <summary>
        ''' 寸法補助線の終点端(BzType>5:寸法補助線座標を使用)
        ''' </summary>
        ''' <remarks></remarks>
        Public EndX As Integer = 0
        ''' <summary>
        ''' EndY and EndZ complete the end point described for EndX and follow the same BzType &gt;
        ''' 5 rule. Like the start point, they store whole numbers only.
        ''' </summary>
        Public EndY As Integer = 0
        Public EndZ As Integer = 0
        ''' <summary>
        ''' 寸法を描く方向(BzType>5:未使用)
        ''' </summary>
        ''' <remarks></remarks>
        Public Height As Integer = 0
        ''' <summary>
        ''' 単品の寸法タイプ(BzType>5:未使用)
        ''' </summary>
        ''' <remarks></remarks>
        Public StPos As New Detail3DArrayxCoord
        ''' <summary>
        ''' 距離寸法の終点座標(BzType>5:寸法補助線座標を使用)
        ''' </summary>
        ''' <remarks></remarks>
        Public EdPos As New Detail3DArrayxCoord
        ''' <summary>
        ''' ソリッドの方向ベクトルの成分(BzType>5:寸法補助線座標を使用)
        ''' </summary>
        ''' <remarks></remarks>
        Public XVec As New Detail3DArrayxCoord
        ''' <summary>
        ''' 不使用(BzType>5:寸法補助線座標を使用)
        ''' </summary>
        ''' <remarks></remarks>
        Public YVec As New Detail3DArrayxCoord
        ''' <summary>
        ''' 表示ファイル名
        ''' </summary>
        ''' <remarks>Det3D%ID名.IMD</remarks>
        Public StationName1 As String = "" '作図ファイル1 "ＨＡＩX###.IMD"
        ''' <summary>
        ''' 表示ファイル名
        ''' </summary>
        ''' <remarks>Det3D%ID名.IMD</remarks>
        Public StationName2 As String = "" '作図ファイル2
        ''' <summary>
        ''' 表示ファイル名
        ''' </summary>
        ''' <remarks>Det3D%ID名.IMD</remarks>
        Public StationName3 As String = "" '作図ファイル3
        ''' <summary>
        ''' 表示レコードＩＤ
        ''' </summary>
        ''' <remarks>BzType&lt;5:Polygon3Dの対象RecNo BzType>5:未使用</remarks>
        Public HaiRec As Integer = 0
        ''' <summary>
        ''' 形鋼種別
        ''' </summary>
        ''' <remarks></remarks>
        Public SectionShape As Integer = 0
        ''' <summary>
        ''' 寸法テキスト
        ''' </summary>
        ''' <remarks>Det3D%SetDan(SubNo&lt;=3).Texに格納</remarks>
        Public Danm(3) As Detail3DArrayxDanm
        ''' <summary>
        ''' マーク作成エリア設定
        ''' </summary>
        Public Margin As New Detail3DArrayxKbr
        ''' <summary>
        ''' 中折れフープの数量(BzType=8)
        ''' </summary>
        Public HoopStpN As Integer = 0
        ''' <summary>
        '''中折れフープ形状
        ''' </summary>
        Public HoopStps() As Detail3DHoopStpxStructure = {New Detail3DHoopStpxStructure}
        ''' <summary>
        ''' シュキン部材数
        ''' </summary>
        Public ShukinN As Integer = 0
        ''' <summary>
        ''' シュキン部材情報
        ''' </summary>
        Public Shukins() As Detail3DShukinxStructure = {New Detail3DShukinxStructure}
        ''' <summary>
        ''' (シュキン)座金形状
        ''' </summary>
        Public SubHoopStp() As Detail3DSubHoopStpxStructure = {New Detail3DSubHoopStpxStructure}
        ''' <summary>
        ''' 面外座形状数量(BzType=25)
        ''' </summary>
        Public PanelN As Integer = 0
        ''' <summary>
        '''面外座情報
        ''' </summary>
        Public Panels() As Detail3DHoopStpxStructure = {New Detail3DHoopStpxStructure}
        ''' <summary>
        ''' 高欄キソ部材(BzType=11)
        ''' </summary>
        Public Teks() As Detail3DKisoKuiSubxStructure = {New Detail3DKisoKuiSubxStructure}

        ''' <summary>
        ''' Danm is declared with upper bound 3, so it has four slots. Only slots 1 to 3 are filled
        ''' here, and Danm(0) stays Nothing, in line with the SubNo &lt;= 3 use noted on the field.
        ''' Code that loops from 0 must skip or create that slot first.
        ''' </summary>
        Public Sub New()
            Danm(1) = New Detail3DArrayxDanm
            Danm(2) = New Detail3DArrayxDanm
            Danm(3) = New Detail3DArrayxDanm
        End Sub

        ''' <summary>
        ''' Copies the coordinate objects, Danm, Margin and every member array with the objects they
        ''' hold. An element left as Nothing, such as Danm(0), is copied as Nothing. Serialize
        ''' throws if any object reachable from these fields belongs to a type not marked
        ''' Serializable.
        ''' </summary>
        Public Function Clone() As Detail3DArrayxStructure
            Dim newBin As Detail3DArrayxStructure
            Using ms As New IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Rewind so Deserialize reads from the first byte written.
                ms.Position = 0
                newBin = DirectCast(bf.Deserialize(ms), Detail3DArrayxStructure)
            End Using
            Return newBin
        End Function
        ''' <summary>
        ''' 寸法設定テキスト
        ''' </summary>
        <Serializable()>
        Public Class Detail3DArrayxCoord
            Public X As Double = 0.0
            Public Y As Double = 0.0
            Public Z As Double = 0.0
        End Class
        ''' <summary>
        ''' 寸法設定テキスト
        ''' </summary>
        <Serializable()>
        Public Class Detail3DArrayxDanm
            ''' <summary>
            ''' 寸法作成距離
            ''' </summary>
            Public Width As Double = 0 '! 寸法作成距離
            ''' <summary>
            ''' 寸法テキスト
            ''' </summary>
            Public Depth As Double = 0 '! 寸法テキスト
        End Class
        ''' <summary>
        ''' マーク作成エリア設定
        ''' </summary>
        <Serializable()>
        Public Class Detail3DArrayxKbr
            Public Top As Integer = 0 '! 上空きエリア
            Public Btm As Integer = 0 '! 下空きエリア
            Public Lft As Integer = 0 '! 左空きエリア
            Public Rgt As Integer = 0 '! 右空きエリア
        End Class
    End Class
    ''' <summary>
    ''' 中折れフープ形状1
    ''' </summary>
    <Serializable()>
    Public Class Detail3DHoopStpxStructure
        ''' <summary>
        ''' フープ系部材
        ''' </summary>
        Public HoopStpKind As Integer = 0
        ''' <summary>
        ''' points() 作成用点情報
        ''' </summary>
        Public Points(8) As Detail3DPointxStructure '! 作成用点情報
        ''' <summary>
        ''' テクメモ
        ''' </summary>
        Public TekMark As String = ""
        ''' <summary>
        ''' 形状
        ''' </summary>
        Public Kei As String = ""
        ''' <summary>
        ''' 材質
        ''' </summary>
        Public Mate As String = ""
        ''' <summary>
        ''' 表裏フラグ
        ''' </summary>
        Public SpFlag As Integer = 0
        ''' <summary>
        ''' タイプ 0:三角ベース/1:三角立材
        ''' </summary>
        Public Type As Integer = 0
        ''' <summary>
        ''' 連結部ピッチ
        ''' </summary>
        Public Pitch As Integer = 0
        ''' <summary>
        ''' 幅本数
        ''' </summary>
        Public Num As Integer = 0
        ''' <summary>
        ''' 作成数
        ''' </summary>
        Public Solids() As Detail3DSolidxStructure = {New Detail3DSolidxStructure} '! 立体定義（１２個）
        ''' <summary>
        ''' 0:直交/1：斜材平行
        ''' </summary>
        Public BzType As Integer = 0

        ''' <summary>
        ''' Points(8) has nine slots, but the loop fills only 1 to 8. Points(0) stays Nothing, and
        ''' the eight creation points are addressed from index 1.
        ''' </summary>
        Public Sub New()
            For i As Integer = 1 To 8
                Points(i) = New Detail3DPointxStructure
            Next i
        End Sub
        ''' <summary>
        ''' 複製を作成する
        ''' </summary>
        ''' <returns>Detail3DHoopStpxStructure</returns>
        ''' <remarks></remarks>
        Public Function Clone() As Detail3DHoopStpxStructure
            ' Copies Points, including the empty slot 0 as Nothing, and the Solids array as new
            ' objects.
            Dim newBin As Detail3DHoopStpxStructure
            Using ms As New IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Rewind so Deserialize reads from the first byte written.
                ms.Position = 0
                newBin = DirectCast(bf.Deserialize(ms), Detail3DHoopStpxStructure)
            End Using
            Return newBin
        End Function
    End Class
    ''' <summary>
    ''' シュキン部材形状
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class Detail3DShukinxStructure
        ''' <summary>
        ''' 形状
        ''' </summary>
        Public TekMark As String = ""
        ''' <summary>
        ''' 形状
        ''' </summary>
        Public Kei As String = ""
        ''' <summary>
        ''' 材質
        ''' </summary>
        Public Mate As String = ""
        ''' <summary>
        ''' 本体の点数
        ''' </summary>
        Public MainPointNum As Integer = 0
        ''' <summary>
        ''' 本体の点情報 未使用
        ''' </summary>
        Public MainPoints() As Detail3DPointxStructure = {New Detail3DPointxStructure}
        ''' <summary>
        ''' 本体の有無フラグ(Index=0のときのみ有効)
        ''' </summary>
        Public MainPointFlag As Double = 0
        ''' <summary>
        ''' "のみ"の時のフラグ0:次点情報/1;この点のみ
        ''' </summary>
        Public MainPointNot As Integer = 0
        ''' <summary>
        ''' 本体の切断面方向ベクトルX
        ''' </summary>
        Public MainVecX As Double = 0.0
        ''' <summary>
        ''' 本体の切断面方向ベクトルY
        ''' </summary>
        Public MainVecY As Double = 0.0
        ''' <summary>
        ''' 本体の切断面方向ベクトルZ
        ''' </summary>
        Public MainVecZ As Double = 0.0
        ''' <summary>
        ''' シュキン材設置建地元データ(1:HAIX###.RANデータ0:HAIX###.PANデータ)
        ''' </summary>
        Public MainOrgDataBui As Integer = 0
        ''' <summary>
        ''' シュキン材設置建地元データ回転情報
        ''' </summary>
        Public MainOrgDataRot As Double = 0
        ''' <summary>
        ''' Tei index
        ''' </summary>
        Public TeiIndex As Integer = 0
        ''' <summary>
        ''' DanmenFlag
        ''' </summary>
        Public TeiDanmenFlag As Integer = 0
        ''' <summary>
        ''' ブロックA数
        ''' </summary>
        Public TeiBlock1N As Integer = 0
        ''' <summary>
        ''' ブロックB数
        ''' </summary>
        Public TeiBlock2N As Integer = 0
        ''' <summary>
        ''' プレートA種類:(0:無、1:あり、2:なし、-1:無効)
        ''' </summary>
        Public PlateFlg1 As Integer = 0
        ''' <summary>
        ''' プレートB種類:(0:無、1:あり、2:なし、-1:無効)
        ''' </summary>
        Public PlateFlg2 As Integer = 0
        ''' <summary>
        ''' A幅のポイントレコード
        ''' </summary>
        Public TeiSolid1() As Detail3DSolidxStructure = {New Detail3DSolidxStructure}
        ''' <summary>
        ''' B幅のポイントレコード
        ''' </summary>
        Public TeiSolid2() As Detail3DSolidxStructure = {New Detail3DSolidxStructure}
        ''' <summary>
        ''' プレートA情報
        ''' </summary>
        Public Plate1() As Detail3DPlatexStructrue = {New Detail3DPlatexStructrue}
        ''' <summary>
        ''' プレートB情報
        ''' </summary>
        Public Plate2() As Detail3DPlatexStructrue = {New Detail3DPlatexStructrue}
        ''' <summary>
        ''' 0:部材直線上に配置/1：部材上の立上り面に対し平行な位置に配置(腹斜材)
        ''' </summary>
        Public BzType As Integer = 0
        ''' <summary>
        ''' 複製を作成する
        ''' </summary>
        ''' <returns>Detail3DShukinxStructure</returns>
        ''' <remarks></remarks>
        Public Function Clone() As Detail3DShukinxStructure
            ' Copies MainPoints, both Tei solid arrays and both plate arrays as new arrays. On a
            ' new record each of them starts with one element.
            Dim newBin As Detail3DShukinxStructure
            Using ms As New IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                bf.Serialize(ms, Me)
                ' Rewind so Deserialize reads from the first byte written.
                ms.Position = 0
                newBin = DirectCast(bf.Deserialize(ms), Detail3DShukinxStructure)
            End Using
            Return newBin
        End Function
    End Class
    ''' <summary>
    ''' 中折れフープ形状2
    ''' </summary>
    <Serializable()>
    Partial Public Class Detail3DSubHoopStpxStructure
        ''' <summary>
        ''' number of lines
        ''' </summary>
        Public Num1 As Integer = 0 '線数1
        ''' <summary>
        ''' start points
        ''' </summary>
        Public StartPoints1() As Detail3DPointxStructure = {New Detail3DPointxStructure}
        ''' <summary>
        ''' end points
        ''' </summary>
        Public EndPoints1() As Detail3DPointxStructure = {New Detail3DPointxStructure}
        ''' <summary>
        ''' xyz1 point
        ''' </summary>
        Public Info_XYZ1() As Detail3DPointxStructure = {New Detail3DPointxStructure}
        ''' <summary>
        ''' mat
        ''' </summary>
        Public Mate As String = "" '材質
        ''' <summary>
        ''' number of lines
        ''' </summary>
        Public Num2 As Integer = 0 '線数2
        ''' <summary>
        ''' start points
        ''' </summary>
        Public StartPoints2() As Detail3DPointxStructure = {New Detail3DPointxStructure}
        ''' <summary>
        ''' end points
        ''' </summary>
        Public EndPoints2() As Detail3DPointxStructure = {New Detail3DPointxStructure}
        ''' <summary>
        ''' xyz2
        ''' </summary>
        Public Info_XYZ2() As Detail3DPointxStructure = {New Detail3DPointxStructure}
        ''' <summary>
        ''' 0:直交/1：斜材平行
        ''' </summary>
        Public BzType As Integer = 0
    End Class
End Class
End Namespace
