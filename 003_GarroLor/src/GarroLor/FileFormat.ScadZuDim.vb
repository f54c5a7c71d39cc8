' Holds the serializable settings records for drawing frames and tag display, nested in
' FileFormat. ScadZuDimxStructure stores a table ID, a drawing kind and 23 string parameters. Its
' kind-taking constructor fills those parameters from hard-coded defaults chosen by that kind, and
' Clone copies the fields. ScadTagStCtrlxStructure groups six ScadTagStxStructure blocks under a
' table number, name and use flag. Its Clone makes a deep copy through a BinaryFormatter round
' trip, which works only because every class here is marked Serializable.
Imports SCADCommon
Imports SCLib4
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports GarroLor

Namespace GarroLor
Partial Public Class FileFormat

    '図面枠設定ファイル ZUMENKAKU.DIM ※新標準1.3
    <Serializable()>
    Public Class ScadZuDimxStructure
        ''' <summary>
        ''' Set from the TableID argument by the keyed constructor and 0 by the parameterless one;
        ''' nothing in this class checks it for uniqueness.
        ''' </summary>
        Public TblID As Integer         '通り軸組図共通の通し番号
        ''' <summary>
        ''' Records the Kind that chose the defaults in the keyed constructor. The class never reads
        ''' it again, so assigning a new value later does not refill the Param fields.
        ''' </summary>
        Public ZumenKind As Integer   '図面枠種類

        '枠情報(型)
        Public Param001 As String     ' 用紙サイズ
        ''' <summary>
        ''' All 23 Param fields are strings even when they hold numbers such as "25" or "-1000", so
        ''' readers must parse them. After the keyed constructor, any slot that the chosen kind does
        ''' not assign is Nothing, not "".
        ''' </summary>
        Public Param002 As String      ' オフセットX
        Public Param003 As String      ' オフセットY
        Public Param004 As String     ' 回転角
        '文字列1
        Public Param005 As String     ' 文字列1
        ''' <summary>
        ''' The trailing labels fit only some kinds, because what a slot holds depends on the kind.
        ''' Param005 holds "5" for kind 1 but a text value for kinds 101, 102 and 801, and for kind
        ''' 201 the text sits in Param001.
        ''' </summary>
        Public Param006 As String     ' 文字列2
        Public Param007 As String      ' 描画スケール
        '枠内余白（上下左右）
        Public Param008 As String     ' 枠内余白(上
        Public Param009 As String     ' 枠内余白(下
        Public Param010 As String     ' 枠内余白(右
        Public Param011 As String     ' 枠内余白(左

        '枠内余白調整
        Public Param012 As String     ' 枠内余白調整（上）
        ''' <summary>
        ''' The defaults set Param012 to Param015 as plain numeric strings such as "25" or "0". For
        ''' list kinds such as 202, the same slots carry other values like "6", "0", "500" and
        ''' "900".
        ''' </summary>
        Public Param013 As String     ' 枠内余白調整（下）
        Public Param014 As String     ' 枠内余白調整（右）
        Public Param015 As String     ' 枠内余白に調整（左）

        '文字位置調節
        Public Param016 As String     ' 文字位置縦
        Public Param017 As String     ' 文字位置横

        '印刷範囲内余白
        Public Param018 As String     ' 枠内余白(上
        ''' <summary>
        ''' These four fields use the same labels as Param008 to Param011 but are separate slots.
        ''' The defaults often differ between the two groups; kind 202, for example, puts "6", "15",
        ''' "8", "10" in Param008-011 and "0", "500", "900", "700" in Param018-021.
        ''' </summary>
        Public Param019 As String     ' 枠内余白(下
        Public Param020 As String     ' 枠内余白(右
        Public Param021 As String     ' 枠内余白(左

        '印刷範囲内余白調整
        Public Param022 As String     ' 印刷範囲内余白 調整（上）
        ''' <summary>
        ''' Only kinds 202, 204, 206 and 208 assign Param023. Param022 is also assigned by kinds
        ''' 203, 205, 207, 209, 210, 211 and 221, so for every other kind both stay Nothing after
        ''' the keyed constructor.
        ''' </summary>
        Public Param023 As String     ' 印刷範囲内余白 調整（下）


        ''' <summary>
        ''' Sets every field to 0 or "", so no string field is Nothing. BinaryFormatter
        ''' deserialization does not run this constructor; a deserialized object's values come only
        ''' from the stream.
        ''' </summary>
        Public Sub New()
            TblID = 0
            ZumenKind = 0

            '枠情報(型)
            Param001 = ""
            Param002 = ""
            Param003 = ""
            Param004 = ""
            '文字列1
            Param005 = ""
            Param006 = ""
            Param007 = ""
            '枠内余白（上下左右）
            Param008 = ""
            Param009 = ""
            Param010 = ""
            Param011 = ""
            Param012 = ""
            Param013 = ""
            Param014 = ""
            Param015 = ""
            '文字位置調節
            Param016 = ""
            Param017 = ""
            '印刷範囲内余白
            Param018 = ""
            Param019 = ""
            Param020 = ""
            Param021 = ""
            '印刷範囲内余白調整
            Param022 = ""
            Param023 = ""

        End Sub

        ''' <summary>
        ''' Stores both arguments, then fills a kind-specific run of Param fields starting at
        ''' Param001. Fields outside that run keep the String default Nothing. For example, Kind 201
        ''' assigns only Param001 to Param008, leaving Param009 to Param023 as Nothing, while Kind
        ''' 202 assigns all 23.
        ''' </summary>
        Public Sub New(ByVal TableID As Integer, ByVal Kind As Integer)

            TblID = TableID
            ZumenKind = Kind

            ' Matches Kind exactly, and no two cases share a value. There is no Case Else, so an
            ' unlisted kind such as 0 or 999 raises no error and leaves all 23 Params as Nothing
            ' while TblID and ZumenKind are still stored.
            Select Case Kind
                ' Assigns Param001 to Param018, with the text value in Param003; Param019 to
                ' Param023 stay Nothing.
                Case 1
                    Param001 = "100"
                    Param002 = "0"
                    Param003 = "基礎伏図"
                    Param004 = "100"
                    Param005 = "5"
                    Param006 = "10"
                    Param007 = "25"
                    Param008 = "25"
                    Param009 = "25"
                    Param010 = "25"
                    Param011 = "0"
                    Param012 = "0"
                    Param013 = "25"
                    Param014 = "25"
                    Param015 = "25"
                    Param016 = "25"
                    Param017 = "0"
                    Param018 = "0"
                ' Assigns Param001 to Param021, with two text pieces in Param005 and Param006.
                ' Their leading and trailing spaces are part of the stored value.
                Case 2
                    Param001 = "0"
                    Param002 = "-1000"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = " 階柱壁  "
                    Param006 = " 階床伏図"
                    Param007 = "100"
                    Param008 = "5"
                    Param009 = "10"
                    Param010 = "25"
                    Param011 = "25"
                    Param012 = "25"
                    Param013 = "25"
                    Param014 = "0"
                    Param015 = "0"
                    Param016 = "25"
                    Param017 = "25"
                    Param018 = "25"
                    Param019 = "25"
                    Param020 = "0"
                    Param021 = "0"
                ' Assigns Param001 to Param017. The text value moves to Param002, and the run
                ' "100", "5", "10", "25" starts one slot earlier than in kind 1 (Param003 instead
                ' of Param004).
                Case 4
                    Param001 = "0"
                    Param002 = "杭伏図"
                    Param003 = "100"
                    Param004 = "5"
                    Param005 = "10"
                    Param006 = "25"
                    Param007 = "25"
                    Param008 = "25"
                    Param009 = "25"
                    Param010 = "0"
                    Param011 = "0"
                    Param012 = "25"
                    Param013 = "25"
                    Param014 = "25"
                    Param015 = "25"
                    Param016 = "0"
                    Param017 = "0"
                ' Assigns Param001 to Param019, with the text in Param003. The run "100", "30",
                ' "5", "10" matches kinds 6 and 7, but one slot later.
                Case 5
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = " 階伏図形式柱リスト"
                    Param004 = "100"
                    Param005 = "30"
                    Param006 = "5"
                    Param007 = "10"
                    Param008 = "25"
                    Param009 = "25"
                    Param010 = "25"
                    Param011 = "25"
                    Param012 = "0"
                    Param013 = "0"
                    Param014 = "25"
                    Param015 = "25"
                    Param016 = "25"
                    Param017 = "25"
                    Param018 = "0"
                    Param019 = "0"
                ' Assigns Param001 to Param018. Kind 7 below carries the same numbers and differs
                ' only in the Param002 text.
                Case 6
                    Param001 = "0"
                    Param002 = "柱芯関係図"
                    Param003 = "100"
                    Param004 = "30"
                    Param005 = "5"
                    Param006 = "10"
                    Param007 = "25"
                    Param008 = "25"
                    Param009 = "25"
                    Param010 = "25"
                    Param011 = "0"
                    Param012 = "0"
                    Param013 = "25"
                    Param014 = "25"
                    Param015 = "25"
                    Param016 = "25"
                    Param017 = "0"
                    Param018 = "0"
                Case 7
                    Param001 = "0"
                    Param002 = "伏図形式柱脚リスト"
                    Param003 = "100"
                    Param004 = "30"
                    Param005 = "5"
                    Param006 = "10"
                    Param007 = "25"
                    Param008 = "25"
                    Param009 = "25"
                    Param010 = "25"
                    Param011 = "0"
                    Param012 = "0"
                    Param013 = "25"
                    Param014 = "25"
                    Param015 = "25"
                    Param016 = "25"
                    Param017 = "0"
                    Param018 = "0"
                ' Assigns Param001 to Param020, with the text in Param005. It matches kinds 801
                ' and 812 except that Param006 is "100" here and "50" there.
                Case 101
                    Param001 = "0"
                    Param002 = "1000"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = " 通り軸組図"
                    Param006 = "100"
                    Param007 = "5"
                    Param008 = "10"
                    Param009 = "25"
                    Param010 = "25"
                    Param011 = "25"
                    Param012 = "25"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "25"
                    Param016 = "25"
                    Param017 = "40"
                    Param018 = "25"
                    Param019 = "0"
                    Param020 = "0"

                ' Kinds 102 and 103 assign identical numbers to Param001 to Param020 and differ
                ' only in the Param005 text.
                Case 102
                    Param001 = "0"
                    Param002 = "1000"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "通り配筋詳細図"
                    Param006 = "30"
                    Param007 = "5"
                    Param008 = "10"
                    Param009 = "25"
                    Param010 = "25"
                    Param011 = "40"
                    Param012 = "40"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "25"
                    Param016 = "25"
                    Param017 = "75"
                    Param018 = "25"
                    Param019 = "0"
                    Param020 = "0"

                Case 103
                    Param001 = "0"
                    Param002 = "1000"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "通り鉄骨詳細図"
                    Param006 = "30"
                    Param007 = "5"
                    Param008 = "10"
                    Param009 = "25"
                    Param010 = "25"
                    Param011 = "40"
                    Param012 = "40"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "25"
                    Param016 = "25"
                    Param017 = "75"
                    Param018 = "25"
                    Param019 = "0"
                    Param020 = "0"
                ' Same numbers as kind 812 in Param001 to Param020; only the Param005 text
                ' differs.
                Case 801 '階躯体図
                    Param001 = "0"
                    Param002 = "-1000"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = " 階躯体図"
                    Param006 = "50"
                    Param007 = "5"
                    Param008 = "10"
                    Param009 = "25"
                    Param010 = "25"
                    Param011 = "25"
                    Param012 = "25"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "25"
                    Param016 = "25"
                    Param017 = "40"
                    Param018 = "25"
                    Param019 = "0"
                    Param020 = "0"

                ' Follows the kind 2 layout through Param021. It differs from kind 2 in the
                ' Param006 text, in Param007 ("50" instead of "100") and in Param018 ("40" instead
                ' of "25").
                Case 804 '階床図(鉄骨)
                    Param001 = "0"
                    Param002 = "-1000"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = " 階柱壁  "
                    Param006 = " 階床鉄骨伏図"
                    Param007 = "50"
                    Param008 = "5"
                    Param009 = "10"
                    Param010 = "25"
                    Param011 = "25"
                    Param012 = "25"
                    Param013 = "25"
                    Param014 = "0"
                    Param015 = "0"
                    Param016 = "25"
                    Param017 = "25"
                    Param018 = "40"
                    Param019 = "25"
                    Param020 = "0"
                    Param021 = "0"

                ' Kinds 810 and 811 both assign Param001 to Param020 and differ in the Param005
                ' text and in Param017, which is "50" here and "0" for kind 811.
                Case 810 '施工断面図(基礎)
                    Param001 = "0"
                    Param002 = "1000"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = " 施工断面図（基礎）"
                    Param006 = "50"
                    Param007 = "5"
                    Param008 = "10"
                    Param009 = "30"
                    Param010 = "30"
                    Param011 = "30"
                    Param012 = "30"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "30"
                    Param016 = "30"
                    Param017 = "50"
                    Param018 = "10"
                    Param019 = "10"
                    Param020 = "0"

                Case 811
                    Param001 = "0"
                    Param002 = "1000"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = " 施工断面図"
                    Param006 = "50"
                    Param007 = "5"
                    Param008 = "10"
                    Param009 = "30"
                    Param010 = "30"
                    Param011 = "30"
                    Param012 = "30"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "30"
                    Param016 = "30"
                    Param017 = "0"
                    Param018 = "10"
                    Param019 = "10"
                    Param020 = "0"
                Case 812
                    Param001 = "0"
                    Param002 = "1000"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = " 通り鉄骨軸組図"
                    Param006 = "50"
                    Param007 = "5"
                    Param008 = "10"
                    Param009 = "25"
                    Param010 = "25"
                    Param011 = "25"
                    Param012 = "25"
                    Param013 = "0"
                    Param014 = "0"
                    Param015 = "25"
                    Param016 = "25"
                    Param017 = "40"
                    Param018 = "25"
                    Param019 = "0"
                    Param020 = "0"
                ' Assigns only Param001 to Param008, with the text value first; Param009 to
                ' Param023 stay Nothing.
                Case 201
                    Param001 = "基礎リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "10"
                    Param007 = "10"
                    Param008 = "10"
                ' Assigns all 23 slots with the text in Param002; kinds 204, 206 and 208 repeat
                ' these numbers with other text. Kind 203 and its group hold the same numbers one
                ' slot earlier. "30" is in Param003 here and in Param002 for kind 203, so their
                ' last assigned slot is Param022.
                Case 202
                    Param001 = "0"
                    Param002 = "大梁リスト"
                    Param003 = "30"
                    Param004 = "0"
                    Param005 = "20"
                    Param006 = "10"
                    Param007 = "13"
                    Param008 = "6"
                    Param009 = "15"
                    Param010 = "8"
                    Param011 = "10"
                    Param012 = "5"
                    Param013 = "6"

                    Param014 = "0"
                    Param015 = "500"
                    Param016 = "900"
                    Param017 = "700"
                    Param018 = "0"
                    Param019 = "500"
                    Param020 = "900"
                    Param021 = "700"
                    Param022 = "0"
                    Param023 = "0"

                ' Shares the layout of kinds 205, 207, 209, 210, 211 and 221: text in Param001 and
                ' numbers through Param022, leaving Param023 Nothing.
                Case 203
                    Param001 = "片持梁リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "13"
                    Param007 = "6"
                    Param008 = "15"
                    Param009 = "8"
                    Param010 = "10"
                    Param011 = "5"
                    Param012 = "6"
                    Param013 = "0"
                    Param014 = "500"
                    Param015 = "900"
                    Param016 = "700"
                    Param017 = "0"
                    Param018 = "500"
                    Param019 = "900"
                    Param020 = "700"
                    Param021 = "0"
                    Param022 = "0"

                Case 204
                    Param001 = "0"
                    Param002 = "小梁リスト"
                    Param003 = "30"
                    Param004 = "0"
                    Param005 = "20"
                    Param006 = "10"
                    Param007 = "13"
                    Param008 = "6"
                    Param009 = "15"
                    Param010 = "8"
                    Param011 = "10"
                    Param012 = "5"
                    Param013 = "6"
                    Param014 = "0"
                    Param015 = "500"
                    Param016 = "900"
                    Param017 = "700"
                    Param018 = "0"
                    Param019 = "500"
                    Param020 = "900"
                    Param021 = "700"
                    Param022 = "0"
                    Param023 = "0"

                Case 205
                    Param001 = "片持小梁リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "13"
                    Param007 = "6"
                    Param008 = "15"
                    Param009 = "8"
                    Param010 = "10"
                    Param011 = "5"
                    Param012 = "6"
                    Param013 = "0"
                    Param014 = "500"
                    Param015 = "900"
                    Param016 = "700"
                    Param017 = "0"
                    Param018 = "500"
                    Param019 = "900"
                    Param020 = "700"
                    Param021 = "0"
                    Param022 = "0"

                Case 206
                    Param001 = "0"
                    Param002 = "地中梁リスト"
                    Param003 = "30"
                    Param004 = "0"
                    Param005 = "20"
                    Param006 = "10"
                    Param007 = "13"
                    Param008 = "6"
                    Param009 = "15"
                    Param010 = "8"
                    Param011 = "10"
                    Param012 = "5"
                    Param013 = "6"
                    Param014 = "0"
                    Param015 = "500"
                    Param016 = "900"
                    Param017 = "700"
                    Param018 = "0"
                    Param019 = "500"
                    Param020 = "900"
                    Param021 = "700"
                    Param022 = "0"
                    Param023 = "0"

                Case 207
                    Param001 = "片持地中梁リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "13"
                    Param007 = "6"
                    Param008 = "15"
                    Param009 = "8"
                    Param010 = "10"
                    Param011 = "5"
                    Param012 = "6"
                    Param013 = "0"
                    Param014 = "500"
                    Param015 = "900"
                    Param016 = "700"
                    Param017 = "0"
                    Param018 = "500"
                    Param019 = "900"
                    Param020 = "700"
                    Param021 = "0"
                    Param022 = "0"

                Case 208
                    Param001 = "0"
                    Param002 = "地中小梁リスト"
                    Param003 = "30"
                    Param004 = "0"
                    Param005 = "20"
                    Param006 = "10"
                    Param007 = "13"
                    Param008 = "6"
                    Param009 = "15"
                    Param010 = "8"
                    Param011 = "10"
                    Param012 = "5"
                    Param013 = "6"
                    Param014 = "0"
                    Param015 = "500"
                    Param016 = "900"
                    Param017 = "700"
                    Param018 = "0"
                    Param019 = "500"
                    Param020 = "900"
                    Param021 = "700"
                    Param022 = "0"
                    Param023 = "0"

                Case 209
                    Param001 = "片持地中小梁リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "13"
                    Param007 = "6"
                    Param008 = "15"
                    Param009 = "8"
                    Param010 = "10"
                    Param011 = "5"
                    Param012 = "6"
                    Param013 = "0"
                    Param014 = "500"
                    Param015 = "900"
                    Param016 = "700"
                    Param017 = "0"
                    Param018 = "500"
                    Param019 = "900"
                    Param020 = "700"
                    Param021 = "0"
                    Param022 = "0"

                Case 210
                    Param001 = "柱リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "13"
                    Param007 = "6"
                    Param008 = "15"
                    Param009 = "8"
                    Param010 = "10"
                    Param011 = "5"
                    Param012 = "6"
                    Param013 = "0"
                    Param014 = "500"
                    Param015 = "900"
                    Param016 = "700"
                    Param017 = "0"
                    Param018 = "500"
                    Param019 = "900"
                    Param020 = "700"
                    Param021 = "0"
                    Param022 = "0"

                Case 211
                    Param001 = "間柱リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "13"
                    Param007 = "6"
                    Param008 = "15"
                    Param009 = "8"
                    Param010 = "10"
                    Param011 = "5"
                    Param012 = "6"
                    Param013 = "0"
                    Param014 = "500"
                    Param015 = "900"
                    Param016 = "700"
                    Param017 = "0"
                    Param018 = "500"
                    Param019 = "900"
                    Param020 = "700"
                    Param021 = "0"
                    Param022 = "0"

                Case 221
                    Param001 = "基礎柱リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "13"
                    Param007 = "6"
                    Param008 = "15"
                    Param009 = "8"
                    Param010 = "10"
                    Param011 = "5"
                    Param012 = "6"
                    Param013 = "0"
                    Param014 = "500"
                    Param015 = "900"
                    Param016 = "700"
                    Param017 = "0"
                    Param018 = "500"
                    Param019 = "900"
                    Param020 = "700"
                    Param021 = "0"
                    Param022 = "0"

                ' The remaining list kinds each stop at their own slot: 212 and 217 at Param012,
                ' 213, 216 and 219 at Param013, 218 at Param011, and 220 at Param012.
                Case 212
                    Param001 = "壁リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "6"
                    Param007 = "15"
                    Param008 = "10"
                    Param009 = "5"
                    Param010 = "6"
                    Param011 = "50"
                    Param012 = "0"
                Case 213
                    Param001 = "地下外壁リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "6"
                    Param007 = "15"
                    Param008 = "8"
                    Param009 = "10"
                    Param010 = "5"
                    Param011 = "6"
                    Param012 = "50"
                    Param013 = "0"
                Case 216
                    Param001 = "杭リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "8"
                    Param007 = "6"
                    Param008 = "15"
                    Param009 = "10"
                    Param010 = "8"
                    Param011 = "5"
                    Param012 = "6"
                    Param013 = "0"
                Case 217
                    Param001 = "垂直ブレース組リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "6"
                    Param007 = "15"
                    Param008 = "10"
                    Param009 = "5"
                    Param010 = "6"
                    Param011 = "0"
                    Param012 = "0"
                Case 218
                    Param001 = "ブレースリスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "20"
                    Param005 = "10"
                    Param006 = "6"
                    Param007 = "15"
                    Param008 = "10"
                    Param009 = "5"
                    Param010 = "6"
                    Param011 = "0"
                Case 219
                    Param001 = "柱継手リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "30"
                    Param005 = "10"
                    Param006 = "13"
                    Param007 = "6"
                    Param008 = "15"
                    Param009 = "8"
                    Param010 = "10"
                    Param011 = "5"
                    Param012 = "6"
                    Param013 = "0"
                Case 220
                    Param001 = "梁継手リスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "30"
                    Param005 = "10"
                    Param006 = "6"
                    Param007 = "15"
                    Param008 = "10"
                    Param009 = "13"
                    Param010 = "5"
                    Param011 = "6"
                    Param012 = "0"
                ' Kinds 3011 and 3012 assign Param001 to Param016 with the text in Param003 and
                ' identical numbers.
                Case 3011
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "柱リスト"
                    Param004 = "20"
                    Param005 = "14"
                    Param006 = "2"
                    Param007 = "10"
                    Param008 = "10"
                    Param009 = "12"
                    Param010 = "6"
                    Param011 = "10"
                    Param012 = "6"
                    Param013 = "10"
                    Param014 = "5"
                    Param015 = "3"
                    Param016 = "0"
                Case 3012
                    Param001 = "0"
                    Param002 = "0"
                    Param003 = "間柱リスト"
                    Param004 = "20"
                    Param005 = "14"
                    Param006 = "2"
                    Param007 = "10"
                    Param008 = "10"
                    Param009 = "12"
                    Param010 = "6"
                    Param011 = "10"
                    Param012 = "6"
                    Param013 = "10"
                    Param014 = "5"
                    Param015 = "3"
                    Param016 = "0"
                ' Kinds 3021 and 3022 fill Param001 to Param012; kinds 3023 and 3024 below use the
                ' same first nine values and stop at Param009.
                Case 3021
                    Param001 = "大梁リスト"
                    Param002 = "3"
                    Param003 = "20"
                    Param004 = "14"
                    Param005 = "2"
                    Param006 = "10"
                    Param007 = "10"
                    Param008 = "12"
                    Param009 = "6"
                    Param010 = "0"
                    Param011 = "10"
                    Param012 = "0"
                Case 3022
                    Param001 = "片持大梁リスト"
                    Param002 = "3"
                    Param003 = "20"
                    Param004 = "14"
                    Param005 = "2"
                    Param006 = "10"
                    Param007 = "10"
                    Param008 = "12"
                    Param009 = "6"
                    Param010 = "0"
                    Param011 = "10"
                    Param012 = "0"
                Case 3023
                    Param001 = "小梁リスト"
                    Param002 = "3"
                    Param003 = "20"
                    Param004 = "14"
                    Param005 = "2"
                    Param006 = "10"
                    Param007 = "10"
                    Param008 = "12"
                    Param009 = "6"
                Case 3024
                    Param001 = "片持小梁リスト"
                    Param002 = "3"
                    Param003 = "20"
                    Param004 = "14"
                    Param005 = "2"
                    Param006 = "10"
                    Param007 = "10"
                    Param008 = "12"
                    Param009 = "6"
                ' Kinds 303, 304, 3101 and 3102 assign the same numbers to Param002 to Param009.
                ' Kind 305 differs from them only in the text and in Param003 and Param004, which
                ' are "0".
                Case 303
                    Param001 = "柱継ぎ手リスト"
                    Param002 = "30"
                    Param003 = "5"
                    Param004 = "5"
                    Param005 = "2"
                    Param006 = "30"
                    Param007 = "10"
                    Param008 = "10"
                    Param009 = "7"
                Case 304 '梁継ぎ手リスト
                    Param001 = "梁継ぎ手リスト"
                    Param002 = "30"
                    Param003 = "5"
                    Param004 = "5"
                    Param005 = "2"
                    Param006 = "30"
                    Param007 = "10"
                    Param008 = "10"
                    Param009 = "7"
                Case 305 '床リスト
                    Param001 = "スラブリスト"
                    Param002 = "30"
                    Param003 = "0"
                    Param004 = "0"
                    Param005 = "2"
                    Param006 = "30"
                    Param007 = "10"
                    Param008 = "10"
                    Param009 = "7"
                ' Only five slots are assigned, and Param003 to Param005 are "-1". Like the other
                ' short cases, the rest stay Nothing.
                Case 306 '壁リスト
                    Param001 = "壁リスト"
                    Param002 = "9"
                    Param003 = "-1"
                    Param004 = "-1"
                    Param005 = "-1"
                ' Kinds 307, 308 and 309 assign only two or three slots, a text value and one or
                ' two numbers.
                Case 307 '杭リスト
                    Param001 = "杭リスト"
                    Param002 = "2"
                    Param003 = "8"
                Case 308 '地下外壁リスト
                    Param001 = "地下外壁リスト"
                    Param002 = "9"
                Case 309 '杭集計表
                    Param001 = "杭集計表"
                    Param002 = "8"
                ' An empty case: kind 310 gets the same result as an unlisted kind, with every
                ' Param left Nothing.
                Case 310
                Case 3101
                    Param001 = "小梁仕口リスト"
                    Param002 = "30"
                    Param003 = "5"
                    Param004 = "5"
                    Param005 = "2"
                    Param006 = "30"
                    Param007 = "10"
                    Param008 = "10"
                    Param009 = "7"
                Case 3102
                    Param001 = "片持小梁仕口リスト"
                    Param002 = "30"
                    Param003 = "5"
                    Param004 = "5"
                    Param005 = "2"
                    Param006 = "30"
                    Param007 = "10"
                    Param008 = "10"
                    Param009 = "7"
                ' Kinds 311 and 312 assign identical numbers to Param002 to Param007 and differ
                ' only in the Param001 text.
                Case 311
                    Param001 = "垂直ブレース組リスト"
                    Param002 = "30"
                    Param003 = "50"
                    Param004 = "2"
                    Param005 = "10"
                    Param006 = "10"
                    Param007 = "7"
                Case 312
                    Param001 = "ブレースリスト"
                    Param002 = "30"
                    Param003 = "50"
                    Param004 = "2"
                    Param005 = "10"
                    Param006 = "10"
                    Param007 = "7"
                ' Kinds 3, 214 and 215 match a case but assign nothing, so like kind 310 all
                ' Params stay Nothing.
                Case 3
                Case 214
                Case 215

            End Select

        End Sub

        ''' <summary>
        ''' A shallow copy is enough here because every field is an Integer or an immutable String.
        ''' Assigning a field on the copy never changes the original.
        ''' </summary>
        Public Function Clone() As ScadZuDimxStructure

            Dim cln As ScadZuDimxStructure

            ' The cast cannot fail, because MemberwiseClone returns an object of the instance's
            ' own runtime type.
            cln = DirectCast(Me.MemberwiseClone(), ScadZuDimxStructure)

            Return cln

        End Function


    End Class

    'タグ設定ファイル 指示用ファイル(ZTAG_SIJI.ST)
    <Serializable()>
    Public Class ScadTagStCtrlxStructure
        ''' <summary>
        ''' TblID and TableNo are independent integers; the constructors set them from separate
        ''' arguments and nothing here keeps them equal.
        ''' </summary>
        Public TblID As Integer         '(図面区分整理No)
        Public TableNo As Integer     '図面区分整理No
        ''' <summary>
        ''' Stored exactly as passed to the keyed constructor, including Nothing. The parameterless
        ''' constructor sets it to "".
        ''' </summary>
        Public TableName As String     '図面区分名称
        ''' <summary>
        ''' Kept as a string with no validation; the parameterless constructor leaves it "".
        ''' </summary>
        Public UseFlag As String     '利用区分
        '=================================================================
        '★所属：1.基礎 2.Rチャリ 3.シャリ 4.スラブ 5.ていばん 6階段N
        '★2018/10/15クラス訂正（順序変更）
        Public TagKiso As FileFormat.ScadTagStxStructure
        ''' <summary>
        ''' Both constructors create all six blocks, so none is Nothing after construction. After
        ''' deserialization, though, their state comes only from the stream.
        ''' </summary>
        Public TagRChari As FileFormat.ScadTagStxStructure
        Public TagShari As FileFormat.ScadTagStxStructure
        Public TagSlab As FileFormat.ScadTagStxStructure
        Public TagTeiban As FileFormat.ScadTagStxStructure
        Public TagKaiko As FileFormat.ScadTagStxStructure

        ''' <summary>
        ''' Sets the scalar fields to 0 or "" and gives each block field its own new instance, so
        ''' editing one block never changes another.
        ''' </summary>
        Public Sub New()
            Me.TblID = 0
            Me.TableNo = 0
            Me.TableName = ""
            Me.UseFlag = ""
            ' The integer argument runs 1 through 6 in the same order as the fields, and the keyed
            ' constructor repeats this exact sequence. A change to the order has to be made in
            ' both constructors.
            Me.TagKiso = New FileFormat.ScadTagStxStructure(1)        '★2018/10/15クラス訂正（順序キソなど変更）
            Me.TagRChari = New FileFormat.ScadTagStxStructure(2)      '★2018/10/15クラス訂正（順序キソなど変更）
            Me.TagShari = New FileFormat.ScadTagStxStructure(3)       '★2018/10/15クラス訂正（順序キソなど変更）
            Me.TagSlab = New FileFormat.ScadTagStxStructure(4)        '★2018/10/15クラス訂正（順序キソなど変更）
            Me.TagTeiban = New FileFormat.ScadTagStxStructure(5)      '★2018/10/15クラス訂正（順序キソなど変更）
            Me.TagKaiko = New FileFormat.ScadTagStxStructure(6)       '★2018/10/15クラス訂正（順序キソなど変更）
        End Sub

        ''' <summary>
        ''' Stores the four arguments unchecked, then builds the six blocks exactly as the
        ''' parameterless constructor does.
        ''' </summary>
        Public Sub New(ByVal TableID As Integer, ByVal No As Integer, ByVal TblName As String, ByVal UseFlg As String)
            Me.TblID = TableID
            Me.TableNo = No
            Me.TableName = TblName
            Me.UseFlag = UseFlg

            '==============================================================
            '★2018/10/15クラス訂正（順序キソなど変更／スターラブも対応）
            '===============================================================
            Me.TagKiso = New FileFormat.ScadTagStxStructure(1)
            Me.TagRChari = New FileFormat.ScadTagStxStructure(2)
            Me.TagShari = New FileFormat.ScadTagStxStructure(3)
            Me.TagSlab = New FileFormat.ScadTagStxStructure(4)
            Me.TagTeiban = New FileFormat.ScadTagStxStructure(5)
            Me.TagKaiko = New FileFormat.ScadTagStxStructure(6)


        End Sub

        ''' <summary>
        ''' Makes a deep copy: the new object gets its own six ScadTagStxStructure blocks instead of
        ''' sharing references, unlike the MemberwiseClone used by ScadZuDimxStructure.
        ''' </summary>
        Public Function Clone() As ScadTagStCtrlxStructure

            Dim cln As ScadTagStCtrlxStructure

            ' Using disposes the MemoryStream even when Serialize or Deserialize throws; the
            ' exception still reaches the caller.
            Using st As New System.IO.MemoryStream()
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                ' Walks the whole object graph reachable from Me. If any object in it belongs to a
                ' type not marked Serializable, this throws a SerializationException.
                bf.Serialize(st, Me)
                ' Serialize leaves the position at the end of the stream, so it must be rewound
                ' first. Without this, Deserialize would start at the end and fail.
                st.Position = 0
                ' The root object read back has the same runtime type as Me, so the cast succeeds.
                cln = DirectCast(bf.Deserialize(st), ScadTagStCtrlxStructure)
            End Using

            ' Only the copy returned here survives the Using block; the stream and formatter are
            ' discarded.
            Return cln

        End Function

    End Class

    <Serializable()>
    Partial Public Class ScadTagStxStructure
        ''' <summary>
        ''' Like the same-named pair in ScadTagStCtrlxStructure, these are plain integers that
        ''' nothing here ties together.
        ''' </summary>
        Public TblID As Integer         '(図面区分整理No)
        Public TableNo As Integer     '図面区分整理No

        '===================================================
        '新タグ軸文字ファイル（★2018/09/19新標準ファイル指定）
        '===================================================
        Public Kind As Integer    'データ種類	SAS.TAGXサフィックスが付く項目を共通に使用する場合は、先頭3区画は"999"で記述する。

        '===========================================================
        '①	通り芯記号・伏図符号・断面符号・大梁符号・柱リスト・接合部符号
        '===============================================================
        Public MojiSizeB As Double     '	符号文字のサイズ
        ''' <summary>
        ''' The B, S and N groups each follow the same pattern of size, spacing and width ratio, all
        ''' stored as Double and zeroed by the constructor.
        ''' </summary>
        Public MojiSizeBspace As Double     '	符号文字の間隔
        ''' <summary>
        ''' The constructor leaves this width ratio at 0.0; nothing in this class changes it
        ''' afterwards.
        ''' </summary>
        Public MojiSizeBratio As Double     '	符号文字のヨコ率
        '===========================================================
        '②	部材符号（通りリスト・間柱リスト・片G・小Gリスト・継ぎ手リスト・スラブリストのタイトル・ブレース杭リスト）
        '===============================================================
        Public MojiSizeS As Double     '	部材符号のサイズ
        ''' <summary>
        ''' Second group, same size, spacing and ratio pattern as the B group above.
        ''' </summary>
        Public MojiSizeSspace As Double     '	部材符号の間隔
        Public MojiSizeSratio As Double     '	部材符号のヨコ率
        '===========================================================
        '③	部材情報（通りリスト・間柱リスト・片G・小Gリスト・継ぎ手リスト・スラブリストの各項目データ）
        '===============================================================
        Public MojiSizeN As Double     '	部材情報のサイズ
        ''' <summary>
        ''' Third group, same pattern again; these three doubles are set only by whoever fills the
        ''' object.
        ''' </summary>
        Public MojiSizeNspace As Double     '	部材情報の間隔
        Public MojiSizeNratio As Double     '	部材情報のヨコ率
        '===========================================================
        '④	共通
        '===============================================================
        Public TagStyle1 As Integer   '符号スタイル1(TAG-STYLE-1未使用)	1/丸 2/角
        ''' <summary>
        ''' An Integer code like TagStyle1; its trailing comment lists the values 1 and 0, but
        ''' nothing in this class checks the range.
        ''' </summary>
        Public TagStyle2 As Integer 'TAG-STYLE-2       符号スタイル2	1:二重0:一重
        ''' <summary>
        ''' A Double, unlike the two integer style codes beside it; it starts at 0.0.
        ''' </summary>
        Public TagStyleSunpo As Double  '符号寸法(TAG-STYLE-SUNPO未使用)	
        '===========================================================
        '⑤		
        '===============================================================
        Public ItemType1 As Integer     '項目種類	1/符合　4/位置　1～3/項目（字体  符号種類1〜3が対応でΩ）
        ''' <summary>
        ''' ItemType1, ItemType2, ItemOnOff1, TagLength1, TagLength2, Pos1 and Pos2 are Integer
        ''' codes, while the Height and IndentSize fields are Doubles. All start at zero.
        ''' </summary>
        Public ItemType2 As Integer     '項目種類	4.位置は左右それぞれに振り分け
        ''' <summary>
        ''' Its trailing comment gives 0 and 1 as the values; the field is a plain Integer, so any
        ''' other value is stored as is.
        ''' </summary>
        Public ItemOnOff1 As Integer     '	ON/OFF	0/OFF  1/ON
        Public TagLength1 As Integer     ' 文字上	0/センタリング 1/ラインサイズ比率 2/文字サイズ比率

        ''' <summary>
        ''' Paired with TagLength1: fields ending in 1 and 2 form upper and lower pairs, and the
        ''' pairs are stored independently.
        ''' </summary>
        Public TagLength2 As Integer     '	種類下	0/センタリング 1/ラインサイズ比率 2/文字サイズ比率
        Public Height1 As Double     '	文字上	サイズ
        Public Height2 As Double     '	種類下	サイズ
        ''' <summary>
        ''' Height1 and Height2 are sizes while Height3 and Height4 are spaces, so the four are not
        ''' one series; they are separate values that are all zero at start.
        ''' </summary>
        Public Height3 As Double     '	文字上	スペース
        Public Height4 As Double     '	種類下	スペース
        ''' <summary>
        ''' Width ratios for the upper and lower item, held as Doubles separate from the MojiSize
        ''' ratios above.
        ''' </summary>
        Public IndentSize1 As Double     '	種類上	横率
        Public IndentSize2 As Double     '	種類下	横率
        ''' <summary>
        ''' Integer position codes for the upper and lower item; the constructor sets both to 0.
        ''' </summary>
        Public Pos1 As Integer     '	上	位置4（左右）
        Public Pos2 As Integer     '	下	No-使用（左右）


        ''' <summary>
        ''' Explicitly sets every field to zero, the same values the .NET runtime already gives new
        ''' Integer and Double fields. Kind therefore starts at 0, and all sizes, spacings and
        ''' ratios start at 0.0.
        ''' </summary>
        Public Sub New()
            Me.TblID = 0
            Me.TableNo = 0
            Me.Kind = 0
            Me.MojiSizeB = 0.0
            Me.MojiSizeBspace = 0.0
            Me.MojiSizeBratio = 0.0
            Me.MojiSizeS = 0.0
            Me.MojiSizeSspace = 0.0
            Me.MojiSizeSratio = 0.0
            Me.MojiSizeN = 0.0
            Me.MojiSizeNspace = 0.0
            Me.MojiSizeNratio = 0.0
            Me.TagStyle1 = 0
            Me.TagStyle2 = 0
            Me.TagStyleSunpo = 0.0
            Me.ItemType1 = 0
            Me.ItemType2 = 0
            Me.ItemOnOff1 = 0
            Me.TagLength1 = 0
            Me.TagLength2 = 0
            Me.Height1 = 0.0
            Me.Height2 = 0.0
            Me.Height3 = 0.0
            Me.Height4 = 0.0
            Me.IndentSize1 = 0.0
            Me.IndentSize2 = 0.0
            Me.Pos1 = 0
            Me.Pos2 = 0
        End Sub


    End Class

End Class
End Namespace
