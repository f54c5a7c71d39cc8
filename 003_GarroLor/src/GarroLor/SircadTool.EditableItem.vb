Option Explicit On

Imports System.IO
Imports System.Text

Namespace GarroLor

Partial Public Class SircadTool

#Region "ScadTable設定項目"

    ''' <summary>
    ''' Builds the catalogue of editable table settings as a 1-based array of sections. Each section
    ''' holds a 1-based array of setting files, and each file a 1-based array of numbered items;
    ''' slot 0 of every array stays empty. When AllItemFlag is False and ScadTblEdit.ini supplies at
    ''' least one valid item, the file's content replaces this catalogue entirely rather than being
    ''' merged into it. MrotNum sets how many angle ranges DW-MROT offers and must be 0 or more.
    ''' </summary>
    Public Shared Function SetScadTableEditableItem(Optional ByVal MrotNum As Integer = 1, Optional ByVal AllItemFlag As Boolean = False) As ScadTableEditableClass()
        ' Bound 9 gives slots 1 to 9 for the nine sections filled below. Adding a section needs a
        ' larger bound, or the assignment to slot 10 throws IndexOutOfRangeException.
        Dim cAllData(9) As ScadTableEditableClass
        ' i, j and k index the section, file and item arrays while the catalogue is built. The ini
        ' reader further down reuses them for the same three levels of tDat, resetting each to 0
        ' for every parsed item line.
        Dim i, j, k As Integer

        ' i is raised before each section is stored, so the first section lands in slot 1 and slot
        ' 0 stays empty.
        i = 0
        i += 1
        ' The argument is the section title. When the ini file replaces this catalogue, its
        ' sections are built from their Bunrui text instead. Nothing requires that text to equal
        ' any title here, because no merge takes place.
        cAllData(i) = New ScadTableEditableClass("文字の設定")

        'リスト
        j = 0
        ' Bound 3 holds exactly this section's three files: DW-MICHI, DW-MSLT and DW-MROT.
        ReDim cAllData(i).File(3)
        ' j is raised before each store, just as i is, so files occupy File(1) upward and File(0)
        ' stays empty.
        j += 1
        ' A file entry pairs a setting file name with its description. In the ini file, lines of
        ' one section that repeat a name join a single file entry. The built-in names here are not
        ' consulted when the file is read.
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-MICHI", "符号の位置")
        '1.文字の設定：DW-MICHI.符号の位置
        k = 0
        ' Every EditableItem bound in this method equals the number of items added after it,
        ' because k starts from 0, is raised before each store, and ends on the bound. Adding an
        ' item without raising the bound throws; removing one leaves a Nothing slot at the end. k
        ' is the array position, while the first constructor argument is the item Index; here both
        ' run from 1 to 30, but in most other files they differ.
        ReDim cAllData(i).File(j).EditableItem(30)

        ' Each item takes an Index and a description, in the same order as the ItemIndex and
        ' ItemDesc attributes of an ini line. No code here checks that two items of one file have
        ' different Index values.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "伏図：基礎：横位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "伏図：基礎：縦位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "伏図：柱：横位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "伏図：柱：縦位置")
        ' This label marks the horizontal position as a proportion of member length, while the
        ' vertical position that follows carries no such note. The same pattern recurs on the
        ' other beam and wall pairs below.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "伏図：梁（X方向）：横位置（部材長に対する割合）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "伏図：梁（X方向）：縦位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(7, "伏図：梁（Y方向）：横位置（部材長に対する割合）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(8, "伏図：梁（Y方向）：縦位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "伏図：壁（X方向）：横位置（部材長に対する割合）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "伏図：壁（X方向）：縦位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "伏図：壁（Y方向）：横位置（部材長に対する割合）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "伏図：壁（Y方向）：縦位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(13, "軸組図：基礎：横位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(14, "軸組図：基礎：縦位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(15, "軸組図：柱：横位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(16, "軸組図：柱：縦位置（部材長に対する割合）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(17, "軸組図：梁：横位置（部材長に対する割合）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(18, "軸組図：梁：縦位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(19, "軸組図：壁：横位置（部材長に対する割合）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(20, "軸組図：壁：縦位置（部材長に対する割合）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(21, "伏図形式柱リスト：柱：横位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(22, "伏図形式柱リスト：柱：縦位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(23, "架構詳細図：基礎：横位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(24, "架構詳細図：基礎：縦位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(25, "架構詳細図：柱：横位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(26, "架構詳細図：柱：縦位置（部材長に対する割合）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(27, "架構詳細図：梁：横位置（部材長に対する割合）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(28, "架構詳細図：梁：縦位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(29, "架構詳細図：壁：横位置（部材長に対する割合）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(30, "架構詳細図：壁：縦位置（部材長に対する割合）")

        ' j becomes 2 here and 3 at DW-MROT, which ends exactly on the bound of 3 given to this
        ' section's File array.
        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-MSLT", "スリットマーク記号")
        '1.文字の設定：DW-MSLT.スリットマーク記号
        k = 0
        ' Bound 2 matches the two items below; k runs from 1 to 2 and equals Index for both.
        ReDim cAllData(i).File(j).EditableItem(2)

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "スリットマーク記号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "文字サイズ：縦")

        j += 1
        ' DW-MROT is the only file in the catalogue whose item count depends on a parameter; every
        ' other EditableItem bound in this method is a fixed number.
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-MROT", "回転角度の反転")
        '1.文字の設定：DW-MROT.回転角度の反転
        k = 0
        ' The bound is two fixed items plus a start and an end angle for each range. MrotNum = 3
        ' gives bound 8: items 1 and 2, then ranges at Index 3-4, 5-6 and 7-8. MrotNum = 0 gives
        ' bound 2 and the loop below adds nothing. A negative value makes this ReDim or the
        ' assignments below fail.
        ReDim cAllData(i).File(j).EditableItem(2 + 2 * MrotNum)

        ' The two fixed items always take positions 1 and 2, whatever MrotNum is, so the range
        ' items always start at position 3 with Index 3.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "文字回転角度反転機能を使用する")
        ' The label names a range count, the quantity MrotNum fixes in the bound above. This item
        ' is added whatever that count is, including 0.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "範囲指定数")

        ' A single range is labelled without a number. With ii = 1 the loop would produce the same
        ' Index values 3 and 4, so only the labels differ.
        If MrotNum = 1 Then
            ' With one range, k reaches 4 here, which fills the whole bound of 2 + 2 * 1.
            k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "反転指定範囲：開始角度")
            k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "反転指定範囲：終了角度")
        Else
            ' For MrotNum of 2 or more, each pass adds two items, so k climbs from 3 to 2 + 2 *
            ' MrotNum and stops exactly on the bound. Example, MrotNum = 2: passes ii = 1 and ii =
            ' 2 store positions 3, 4, 5 and 6 with Index 3, 4, 5 and 6. With MrotNum = 0 the range
            ' 1 To 0 is empty and the loop does not run.
            For ii As Integer = 1 To MrotNum
                ' Range ii takes Index 2*ii+1 for its start angle and 2*ii+2 for its end angle,
                ' following directly after the two fixed items. Example: ii = 2 gives 5 and 6.
                k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2 + (ii - 1) * 2 + 1, "反転指定範囲" & ii.ToString & "：開始角度")
                ' ii.ToString writes the range number in plain ASCII digits with no padding, so
                ' the labels read 反転指定範囲1, 反転指定範囲2 and so on, and range 10 gets two digits.
                k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2 + (ii - 1) * 2 + 2, "反転指定範囲" & ii.ToString & "：終了角度")
            Next
        End If

        '2.架構詳細図の設定
        i += 1
        ' Sections two to nine all follow one pattern: raise i, construct the section, ReDim its
        ' File array to the number of files, then fill each file's items with k counting up from
        ' 1.
        cAllData(i) = New ScadTableEditableClass("架構詳細図の設定")

        'リスト
        j = 0
        ' This section has a single file.
        ReDim cAllData(i).File(1)
        j += 1
        ' KAKO-PR2 is the single file of this section, so j stays at 1 for all 22 items below.
        cAllData(i).File(j) = New ScadTableEditableFileClass("KAKO-PR2", "引出線等の設定")

        '2.架構詳細図の設定：KAKO-PR2.引出線等の設定
        k = 0
        ' Bound 22 holds 22 items whose Index values start at 23 and skip 25, 26 and 28 to 30. The
        ' ini lookup matches on Index, not on the position k.
        ReDim cAllData(i).File(j).EditableItem(22)

        ' Here position and Index part ways: position 1 holds Index 23. The gap widens wherever
        ' Index skips; position 3, for instance, holds Index 27.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(23, "柱引出下線と柱面との距離")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(24, "２断面時の引出下線の間隔")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(27, "梁引出下線と梁面との距離")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(31, "柱引出角度")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(32, "柱引出矢印角度")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(33, "梁引出角度")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(34, "梁引出矢印角度")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(35, "梁２段筋の引出位置間隔")
        ' The label says a negative value is read as a ratio of column length. This method
        ' supplies only the Index and the label, so how the value is read is decided elsewhere.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(36, "<RC>柱脚部開始位置：梁面からの距離：（－：柱長比率）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(37, "<RC>柱頭部開始位置：梁面からの距離：（－：柱長比率）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(38, "<S>柱脚部開始位置：柱脚上面からの距離：（－：柱長比率）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(39, "<S>柱頭部開始位置：柱頭下面からの距離：（－：柱長比率）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(40, "<RC>梁左側断面部開始位置：柱面からの距離：（－：梁長比率）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(41, "<RC>梁中央断面部開始位置：柱面からの距離：（－：梁長比率）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(42, "<RC>梁右側断面部開始位置：柱面からの距離：（－：梁長比率）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(43, "<S>梁左側断面部開始位置：梁左断面の左面からの距離：（－：梁長比率）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(44, "<S>梁中央断面部開始位置：梁中央断面の左面からの距離：（－：梁長比率）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(45, "<S>梁右側断面部開始位置：梁右断面の左面からの距離：（－：梁長比率）")
        ' The label names -1 as the value meaning text length. This method passes no default or
        ' allowed range for any item, only an Index and a label.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(46, "柱引出下線長：（-1：文字列長）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(47, "梁引出線長：（-1：文字列長）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(48, "引出線分と文字の間隔")
        ' Index 49 at position 22 ends this file exactly on its bound.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(49, "主筋カットオフ寸法の線分と梁面の距離")

        '3.作図設定共通事項（ON/OFF）
        i += 1
        ' The title marks these as ON/OFF settings, as do the titles of sections four, five, six
        ' and eight. Sections one, two, seven and nine carry no such mark.
        cAllData(i) = New ScadTableEditableClass("作図設定共通事項（ON/OFF）")

        'リスト
        j = 0
        ' This section has a single file.
        ReDim cAllData(i).File(1)
        j += 1
        ' DW-CMN is the only file of section three, so j is 1 and File bound 1 is filled.
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-CMN", "共通事項")

        '3.作図設定共通事項（ON/OFF）：DW-CMN.共通事項
        k = 0
        ' Two items, Index 1 and 2.
        ReDim cAllData(i).File(j).EditableItem(2)

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "共通事項：タイトル枠")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "立面図切断面：絶対座標系に平行に切断")

        '4.作図設定伏図関係（ON/OFF）
        i += 1
        cAllData(i) = New ScadTableEditableClass("作図設定伏図関係（ON/OFF）")

        'リスト
        j = 0
        ' Bound 3 holds DW-FUSE, DW-HEIM and DW-SHIN.
        ReDim cAllData(i).File(3)
        j += 1
        ' DW-FUSE and DP-FUSE in section eight share Index 1 to 12 with nearly the same labels,
        ' yet each file keeps its own list; 11 reads RC優先SRC here and RC描画優先SRC there.
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-FUSE", "伏図")

        '4.作図設定伏図関係（ON/OFF）：DW-FUSE.伏図
        k = 0
        ' 26 items. Index jumps from 12 to 20 and has further gaps up to 39.
        ReDim cAllData(i).File(j).EditableItem(26)

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "部材符号：基礎")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "部材符号：柱")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "部材符号：壁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "部材符号：梁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "部材符号：小梁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "部材符号：スラブ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(7, "部材符号：間柱")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(8, "部材符号：雑壁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "描画設定：RC描画")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "描画設定：S描画")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "描画設定：RC優先SRC")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "描画設定：透明床")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(20, "詳細設定：基礎伏図杭")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(21, "詳細設定：通り名軸上")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(22, "詳細設定：RC実線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(23, "詳細設定：S実線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(24, "詳細設定：梁継手寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(25, "詳細設定：配置寸法線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(28, "詳細設定：B999点線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(29, "詳細設定：B888実線")
        ' Index 32 comes at position 21, right after Index 29; positions 19 to 21 hold Index 28,
        ' 29 and 32.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(32, "部材符号：ブレース")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(33, "詳細設定：スリット記号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(34, "詳細設定：２次小梁分割時符号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(37, "詳細設定：梁レベル")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(38, "詳細設定：スラブレベル")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(39, "詳細設定：継手：母材隙間")

        j += 1
        ' j = 2: DW-HEIM is the second of the three files of section four.
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-HEIM", "伏図形式柱リスト")

        '4.作図設定伏図関係（ON/OFF）：DW-HEIM.伏図形式柱リスト
        k = 0
        ' 5 items. Index 3 is not offered.
        ReDim cAllData(i).File(j).EditableItem(5)

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "伏図形式柱リスト：寸法線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "伏図形式柱リスト：部材表示")
        ' Index 4 follows Index 2 at position 3, so the built-in list has no item with Index 3 for
        ' this file.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "アンカープラン：RC躯体")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "アンカープラン：鉄筋")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "アンカープラン：部材表示")

        j += 1
        ' DW-SHIN takes j = 3, filling the File bound of 3.
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-SHIN", "柱芯関係図")

        '4.作図設定伏図関係（ON/OFF）：DW-SHIN.柱芯関係図
        k = 0
        ' A single item.
        ReDim cAllData(i).File(j).EditableItem(1)

        ' Index 1 at position 1 fills the single-item bound.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "柱芯関係図：寸法線")

        '5.作図設定軸組図関係（ON/OFF）
        i += 1
        cAllData(i) = New ScadTableEditableClass("作図設定軸組図関係（ON/OFF）")

        'リスト
        j = 0
        ' Bound 3 holds DW-JIKU, DW-RKAK and DW-SKAK.
        ReDim cAllData(i).File(3)
        j += 1
        ' DW-JIKU shares several labels with DW-FUSE under different Index values. 詳細設定：RC実線 is
        ' Index 19 here and 22 there, and 詳細設定：配置寸法線 is 28 here and 25 there.
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-JIKU", "軸組図")

        '5.作図設定軸組図関係（ON/OFF）：DW-JIKU.軸組図
        k = 0
        ' 25 items, with the highest Index being 39.
        ReDim cAllData(i).File(j).EditableItem(25)

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "部材符号：基礎")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "部材符号：柱")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "部材符号：壁")
        ' Index 4 is skipped, so position 4 holds Index 5, and positions 5 and 6 hold Index 6 and
        ' 9.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "部材符号：梁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "部材符号：垂直ブレース")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "描画設定：RC描画")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "描画設定：S描画")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "描画設定：RC優先SRC")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "描画設定：透明壁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(19, "詳細設定：RC実線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(20, "詳細設定：S実線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(21, "詳細設定：壁開口の✕")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(25, "詳細設定：柱継手寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(26, "詳細設定：梁継手寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(27, "詳細設定：ハンチ寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(28, "詳細設定：配置寸法線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(29, "部材符号：小梁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(30, "部材符号：間柱")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(31, "詳細設定：スリット記号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(32, "詳細設定：水平スチフナ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(33, "詳細設定：柱継手プレート")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(34, "詳細設定：柱継手ボルト")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(35, "詳細設定：梁継手プレート")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(36, "詳細設定：梁継手ボルト")
        ' Position 25, holding Index 39, ends DW-JIKU on its bound.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(39, "詳細設定：継手：母材隙間")

        j += 1
        ' DW-RKAK and DW-SKAK below both begin with 部材符号 labels at Index 1 to 3 but then diverge.
        ' An Index therefore names a setting only together with its file.
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-RKAK", "RC架構詳細図")

        '5.作図設定軸組図関係（ON/OFF）：DW-RKAK.RC架構詳細図
        k = 0
        ' 27 items in groups of 8, 8 and 11, separated by the blank lines below.
        ReDim cAllData(i).File(j).EditableItem(27)

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "部材符号：基礎")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "部材符号：柱")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "部材符号：梁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "部材符号：壁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "部材表示：基礎")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "部材表示：壁開口")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(7, "部材表示：壁開口の✕")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(8, "部材表示：直交部材点線")

        ' The blank lines between groups change nothing: k carries on from 8 to 9, and position 9
        ' holds Index 11.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "柱関係：機械式鉄筋定着")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "柱関係：鉄筋文字リスト")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(14, "梁関係：ヒゲ筋")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(15, "梁関係：機械式鉄筋定着")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(16, "梁関係：鉄筋文字リスト")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(19, "梁関係：ハンチ寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(21, "その他：スリット記号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(22, "その他：機械式鉄筋定着使用")

        ' Position 17 opens the last group at Index 25. The eleven items through Index 35 bring k
        ' to the bound of 27.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(25, "柱関係：躯体寸法文字リスト")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(26, "柱関係：帯筋を主筋で止める")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(27, "梁関係：躯体寸法文字リスト")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(28, "梁関係：肋筋を主筋で止める")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(29, "その他：基礎地業文字リスト")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(30, "梁関係：腹筋引き出し線分")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(31, "梁関係：全段主筋文字リスト中央のみ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(32, "梁関係：梁成寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(33, "梁関係：肋筋文字リスト躯体外部表示")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(34, "梁関係：主筋カットオフ寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(35, "柱関係：仕口部帯筋文字リスト")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-SKAK", "S架構詳細図")

        '5.作図設定軸組図関係（ON/OFF）：DW-SKAK.S架構詳細図
        k = 0
        ' 22 items in groups of 7, 9 and 6.
        ReDim cAllData(i).File(j).EditableItem(22)

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "部材符号：基礎")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "部材符号：柱")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "部材符号：梁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "部材符号：垂直ブレース組")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "部材表示：基礎")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "部材表示：根巻き")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(8, "部材表示：直交部材点線")

        ' The second group starts at position 8 with Index 9, since Index 7 is absent from the
        ' first group.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "柱関係：継手詳細")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "柱関係：パネルゾーン")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "柱関係：鉄骨文字リスト")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(13, "梁関係：継手詳細")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(14, "梁関係：継手文字")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(16, "梁関係：鉄骨文字リスト")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(17, "柱関係：継手寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(18, "梁関係：継手寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(19, "梁関係：ハンチ寸法")

        ' Position 17 takes Index 23; the last group then jumps to 28, 29, 30, 32 and 33.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(23, "梁関係：スカラップ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(28, "垂直ブレース組関係：鉄骨文字リスト")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(29, "部材符号：小梁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(30, "部材符号：間柱")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(32, "その他：仕口：水平スチフナ文字リスト")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(33, "その他：継手：母材隙間")

        '6.断面リスト基本設定（ON/OFF）
        i += 1
        ' The seven files here and the seven in section seven pair up in the same order, from 基礎
        ' to ブレース. Their descriptions are marked 基本 here and 詳細 there.
        cAllData(i) = New ScadTableEditableClass("断面リスト基本設定（ON/OFF）")

        'リスト
        j = 0
        ' Bound 7 holds the seven basic list files, DW-LSTF2 to DW-LISTB.
        ReDim cAllData(i).File(7)
        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LSTF2", "基礎リスト（基本）")

        '6.断面リスト基本設定（ON/OFF）：DW-LSTF2
        '基礎リスト
        k = 0
        ' 23 items in groups of 4, 11, 3 and 5. Index 1, 4, 7, 8 and 23 are not offered.
        ReDim cAllData(i).File(j).EditableItem(23)

        ' Index 1 is absent, so position 1 holds Index 2 and k differs from Index from the first
        ' item on.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "一般設定：符号欄")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "一般設定：項目欄")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "一般設定：符号○表示")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "一般設定：柱寄り")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "断面：GL記号軸上")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "断面：躯体合計寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "断面：躯体内訳寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "断面：躯体内訳杭頭")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(13, "断面：躯体内訳（D1-D2）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(14, "断面：GL躯体下端寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(15, "断面：GL躯体上端寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(16, "断面：地業合計寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(17, "断面：地業内訳寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(18, "断面：杭径寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(19, "断面：上端筋カギ寸法")

        ' The third group starts at position 16 with Index 20. Its split from the previous group
        ' is layout only, since Index runs on from 19 without a gap.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(20, "断面：下端筋カギ寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(21, "断面：地業引き出し線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(22, "断面：地業マーク")

        ' Position 19 holds Index 24, after the skipped Index 23, and Index 28 at position 23 ends
        ' the file on its bound.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(24, "平面：主筋端部を直交主筋で止める")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(25, "平面：躯体中心線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(26, "平面：躯体寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(27, "平面：杭芯寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(28, "平面：鉄筋リスト")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LISTC", "柱リスト（基本）")

        '6.断面リスト基本設定（ON/OFF）：DW-LISTC
        '柱リスト
        k = 0
        ' 11 items in groups of 9 and 2.
        ReDim cAllData(i).File(j).EditableItem(11)

        ' DW-LISTC starts at Index 3; Index 1, 2 and 11 are absent from its first group.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "文字：柱符号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "文字：項目名")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "文字：RC文字")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "文字：S文字")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(7, "文字：主筋値まとめ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(8, "文字：帯筋値まとめ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "文字：鉄骨値まとめ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "文字：鉄筋本数１桁ブランク")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "文字：芯鉄筋値まとめ")

        ' The second group holds two items with far-apart Index values, 20 and 32, at positions 10
        ' and 11.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(20, "断面：全断面作図")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(32, "断面：鋼材のR")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LISTG", "梁リスト（基本）")

        '6.断面リスト基本設定（ON/OFF）：DW-LISTG
        '梁リスト（全体）
        k = 0
        ' 29 items in groups of 11, 2, 15 and 1.
        ReDim cAllData(i).File(j).EditableItem(29)

        ' Index 4 at position 1 begins DW-LISTG. Its Index values run from 4 to 16 without gaps
        ' across the first two groups.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "文字：仕切線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "文字：梁符号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "文字：位置名")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(7, "文字：項目名")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(8, "文字：RC文字")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "文字：S文字")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "文字：BxD値まとめ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "文字：主筋値まとめ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "文字：肋筋値まとめ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(13, "文字：腹筋値まとめ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(14, "文字：鉄骨値まとめ")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(15, "文字：鉄筋本数１桁ブランク")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(16, "文字：腹筋合計本数")

        ' The third group begins at position 14 with Index 21 and skips 25, 26, 28 and 37 on its
        ' way to 39.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(21, "断面：全断面作図")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(22, "断面：躯体中心")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(23, "断面：中吊筋")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(24, "断面：幅止筋")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(27, "断面：断面毎寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(29, "断面：大梁スラブ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(30, "断面：小梁スラブ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(31, "断面：基礎梁スラブ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(32, "断面：基礎小梁スラブ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(33, "断面：基礎梁底盤")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(34, "断面：基礎小梁底盤")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(35, "断面：基礎梁地業")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(36, "断面：基礎小梁地業")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(38, "断面：ロールHのR")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(39, "断面：余剰肋筋作図")

        ' Index 42 forms the last group alone and sits at position 29, the bound.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(42, "文字：カットオフ")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LISTW", "壁リスト（基本）")

        '6.断面リスト基本設定（ON/OFF）：DW-LISTW
        '壁リスト（全体）
        k = 0
        ' 8 items in groups of 4 and 4.
        ReDim cAllData(i).File(j).EditableItem(8)

        ' DW-LISTW and DW-LSTOW share most labels at different Index values. 文字：壁符号 is Index 2
        ' here and 3 in DW-LSTOW, and 断面：躯体中心 is 6 here and 8 there.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "文字：壁符号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "文字：項目名")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "文字：項目文字")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "文字：配筋文字を詰めて表示")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "断面：躯体中心")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(7, "断面：壁厚寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(8, "断面：横筋ピッチ寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "断面：同一寸法省略")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LSTOW", "地下外壁リスト（基本）")

        '6.断面リスト基本設定（ON/OFF）：DW-LSTOW
        '地下外壁リスト
        k = 0
        ' 9 items in groups of 5 and 4.
        ReDim cAllData(i).File(j).EditableItem(9)

        ' DW-LSTOW adds 文字：位置名 at Index 4, which pushes every later shared label two Index values
        ' above its DW-LISTW counterpart.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "文字：壁符号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "文字：位置名")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "文字：項目名")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "文字：項目文字")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(7, "文字：配筋文字を詰めて表示")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(8, "断面：躯体中心")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "断面：壁厚寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "断面：横筋ピッチ寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "断面：同一寸法省略")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LTKUI", "杭リスト（基本）")

        '6.断面リスト基本設定（ON/OFF）：DW-LTKUI
        '杭リスト
        k = 0
        ' 11 items in groups of 5 and 6.
        ReDim cAllData(i).File(j).EditableItem(11)

        ' Index 2 at position 1 begins DW-LTKUI, and its Index values then run without gaps to 12.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "文字：基礎符号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "文字：位置名")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "文字：項目名")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "文字：項目文字")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "文字：杭径リストにカンマ付加")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(7, "断面：杭頭杭下部１枠")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(8, "断面：躯体中心（縦）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "断面：躯体中心（横）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "断面：躯体寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "断面：鉄筋かぶり寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "断面：同一寸法省略")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LISTB", "ブレースリスト（基本）")

        '6.断面リスト基本設定（ON/OFF）：DW-LISTB
        k = 0
        ' 8 items in groups of 3 and 5.
        ReDim cAllData(i).File(j).EditableItem(8)

        ' DW-LISTB lacks Index 1, 5 and 6; its eight items span Index 2 to 11.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "文字：ブレース符号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "文字：項目名")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "文字：項目文字")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(7, "断面：躯体中心（縦）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(8, "断面：躯体中心（横）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "断面：躯体寸法")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "断面：同一寸法省略")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "断面：鋼材のR")

        '7.断面リスト詳細設定
        i += 1
        cAllData(i) = New ScadTableEditableClass("断面リスト詳細設定")

        'リスト
        j = 0
        ' Bound 7 holds the seven detailed list files, DW-LTPF2 to DW-LTPRB.
        ReDim cAllData(i).File(7)
        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LTPF2", "基礎リスト（詳細）")

        '7.断面リスト詳細設定：DW-LTPF2
        '基礎リスト
        k = 0
        ' 61 items in groups of 1, 2, 20, 9, 10, 3, 4, 10 and 2, with Index reaching 103.
        ReDim cAllData(i).File(j).EditableItem(61)

        ' This one-item group is the only place in DW-LTPF2 where k equals Index: Index 1 at
        ' position 1.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "一般設定：リスト表示順位")

        ' Index jumps from 1 to 5, so positions 2 and 3 hold Index 5 and 6.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "一般設定：符号○表示の○サイズ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "一般設定：杭径寸法表示タイプ")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(15, "断面設定（断面）：位置合わせ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(16, "断面設定（断面）：GL記号種類")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(17, "断面設定（断面）：GL記号場所")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(18, "断面設定（断面）：GL固定表示時サイズ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(19, "断面設定（断面）：左側杭タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(20, "断面設定（断面）：右側杭タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(21, "断面設定（断面）：捨てマークピッチ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(22, "断面設定（断面）：ワリマークピッチ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(23, "断面設定（断面）：ワリマークタイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(24, "断面設定（断面）：左側配筋")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(25, "断面設定（断面）：右側配筋")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(26, "断面設定（断面）：直接基礎下端筋直交鉄筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(27, "断面設定（断面）：直接基礎上端筋カギ位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(28, "断面設定（断面）：１本杭基礎下端筋直交鉄筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(29, "断面設定（断面）：１本杭基礎下端筋カギ位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(30, "断面設定（断面）：１本杭基礎上端筋カギ位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(31, "断面設定（断面）：他杭基礎下端筋直交鉄筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(32, "断面設定（断面）：他杭基礎下端筋カギ位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(33, "断面設定（断面）：他杭基礎上端筋カギ位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(34, "断面設定（断面）：フックのR表示倍率")

        ' Over these items Index steps by 3 from 35 to 53, then by 1 for 54 and 55.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(35, "寸法設定（断面）：躯体合計寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(38, "寸法設定（断面）：躯体内訳寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(41, "寸法設定（断面）：GL躯体下端寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(44, "寸法設定（断面）：GL躯体上端寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(47, "寸法設定（断面）：地業合計寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(50, "寸法設定（断面）：地業内訳寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(53, "寸法設定（断面）：杭径寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(54, "寸法設定（断面）：GL記号位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(55, "寸法設定（断面）：上端筋カギ寸法位置")

        ' The leader-line group takes the unbroken run of Index 60 to 69, at positions 33 to 42.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(60, "引出線設定（断面）：捨てコン引出線作図位置杭無")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(61, "引出線設定（断面）：捨てコン引出線作図位置杭有")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(62, "引出線設定（断面）：捨てコン引出線作図距離")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(63, "引出線設定（断面）：捨てコン引出線引出角度")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(64, "引出線設定（断面）：捨てコン引出線長さ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(65, "引出線設定（断面）：割り栗引出線作図位置杭無")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(66, "引出線設定（断面）：割り栗引出線作図位置杭有")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(67, "引出線設定（断面）：割り栗引出線作図距離")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(68, "引出線設定（断面）：割り栗引出線引出角度")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(69, "引出線設定（断面）：割り栗引出線長さ")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(70, "断面設定（平面）：位置合わせ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(71, "断面設定（平面）：左側配筋")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(72, "断面設定（平面）：右側配筋")

        ' Index again steps by 3 here, 76, 79, 82 and 85, at positions 46 to 49.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(76, "寸法設定（平面）：躯体B1寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(79, "寸法設定（平面）：躯体B2寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(82, "寸法設定（平面）：杭芯B1寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(85, "寸法設定（平面）：杭芯B2寸法位置")

        ' Index 88 then jumps to 91, and the run from 91 to 99 completes this group of ten at
        ' position 59.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(88, "寸法設定（平面）：鉄筋リスト矢印タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(91, "寸法設定（平面）：鉄筋リストB1上端筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(92, "寸法設定（平面）：鉄筋リストB2上端筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(93, "寸法設定（平面）：鉄筋リスト斜め上端筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(94, "寸法設定（平面）：鉄筋リストB1下端筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(95, "寸法設定（平面）：鉄筋リストB2下端筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(96, "寸法設定（平面）：鉄筋リスト斜め下端筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(97, "寸法設定（平面）：鉄筋リストB1表示順位")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(98, "寸法設定（平面）：鉄筋リストB2表示順位")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(99, "寸法設定（平面）：鉄筋リスト斜め表示順位")

        ' Index 102 and 103, at positions 60 and 61, end DW-LTPF2 on its bound.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(102, "引出線設定（断面）：捨てコン引出線表示位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(103, "引出線設定（断面）：割り栗引出線表示位置")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LTPC2", "柱リスト（詳細）")

        '7.断面リスト詳細設定：DW-LTPC2
        '柱リスト
        k = 0
        ' 37 items in groups of 5, 10, 6, 4 and 12.
        ReDim cAllData(i).File(j).EditableItem(37)

        ' DW-LTPC2 starts at Index 2, and its first group runs without gaps to 6.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "枠設定：S文字表示")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "枠設定：S文字XY枠")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "枠設定：断面まとめ時あき")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "枠設定：断面まとめ時枠幅")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "枠設定：文字位置")

        ' Position 6 holds Index 19; the run from 19 to 28 has no gaps and ends at position 15.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(19, "寸法設定：D寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(20, "寸法設定：B寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(21, "寸法設定：Xウェブ芯寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(22, "寸法設定：Yウェブ芯寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(23, "寸法設定：Xフランジ芯寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(24, "寸法設定：Yフランジ芯寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(25, "寸法設定：横方向表示順位（RC+S）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(26, "寸法設定：縦方向表示順位（RC+S）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(27, "寸法設定：D鉄骨寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(28, "寸法設定：B鉄骨寸法位置")

        ' Index 81 to 86 occupy positions 16 to 21.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(81, "鉄筋設定：２段筋位置（左側）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(82, "鉄筋設定：２段筋位置（右側）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(83, "鉄筋設定：２段筋位置（上側）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(84, "鉄筋設定：２段筋位置（下側）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(85, "鉄筋設定：Ｓかぶり最低厚（Ｘ）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(86, "鉄筋設定：Ｓかぶり最低厚（Ｙ）")

        ' Index 95 to 98 occupy positions 22 to 25, between the two 鉄筋設定 groups.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(95, "寸法設定：dsx寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(96, "寸法設定：dsy寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(97, "寸法設定：横方向表示順位")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(98, "寸法設定：縦方向表示順位")

        ' These twelve labels number their settings with full-width digits １ to １２, unlike the
        ' ASCII digits the DW-MROT loop writes. Index 112 at position 37 ends the file on its
        ' bound.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(101, "鉄筋設定：鉄筋本数表記１")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(102, "鉄筋設定：鉄筋本数表記２")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(103, "鉄筋設定：鉄筋本数表記３")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(104, "鉄筋設定：鉄筋本数表記４")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(105, "鉄筋設定：鉄筋本数表記５")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(106, "鉄筋設定：鉄筋本数表記６")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(107, "鉄筋設定：鉄筋本数表記７")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(108, "鉄筋設定：鉄筋本数表記８")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(109, "鉄筋設定：鉄筋本数表記９")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(110, "鉄筋設定：鉄筋本数表記１０")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(111, "鉄筋設定：鉄筋本数表記１１")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(112, "鉄筋設定：鉄筋本数表記１２")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LTPRG", "梁リスト（詳細）")

        '7.断面リスト詳細設定：DW-LTPRG
        '梁リスト
        k = 0
        ' 19 items in groups of 2, 6, 2 and 9.
        ReDim cAllData(i).File(j).EditableItem(19)

        ' DW-LTPRG starts at Index 2; positions 1 and 2 hold Index 2 and 3.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "枠設定：S文字表示")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "枠設定：文字位置")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(21, "寸法設定：D寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(22, "寸法設定：B寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(23, "寸法設定：フランジ寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(24, "寸法設定：ウェブ芯寸法位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(25, "寸法設定：横方向表示順位")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(26, "寸法設定：縦方向表示順位")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(81, "断面設定：位置合わせ梁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(82, "断面設定：位置合わせ基礎梁")

        ' The last group runs from 92 to 96, then jumps to 101 through 104; Index 104 at position
        ' 19 fills the bound.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(92, "鉄筋設定：上端２段筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(93, "鉄筋設定：下端２段筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(94, "鉄筋設定：上端３段筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(95, "鉄筋設定：下端３段筋位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(96, "鉄筋設定：Ｓかぶり最低厚")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(101, "鉄筋設定：鉄筋本数表記（左上）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(102, "鉄筋設定：鉄筋本数表記（右上）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(103, "鉄筋設定：鉄筋本数表記（左下）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(104, "鉄筋設定：鉄筋本数表記（右下）")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LTPRW", "壁リスト（詳細）")

        '7.断面リスト詳細設定：DW-LTPRW
        '壁リスト
        k = 0
        ' 21 items in groups of 5, 2, 2 and 12.
        ReDim cAllData(i).File(j).EditableItem(21)

        ' DW-LTPRW starts at Index 3, and its first group skips Index 5 and 7 to 12.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "枠設定：文字位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "枠設定：開口補強筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "枠設定：外内配筋時表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(13, "枠設定：配筋タイプ表示位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(14, "枠設定：縦横配筋文字表示タイプ")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(17, "寸法設定：壁厚寸法表示位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(20, "寸法設定：横筋ピッチ寸法表示位置")

        ' Index 48 and 49, at positions 8 and 9, carry the same two labels that DW-LPROW puts at
        ' Index 43 and 44.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(48, "鉄筋設定：鉄筋かぶり厚（実寸）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(49, "鉄筋設定：横筋作図開始位置：（上端からの実寸値）")

        ' Index 50 to 61 form a three-by-four grid of labels: three wall kinds, each followed by
        ' the same four arrangement types in the same order.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(50, "鉄筋設定：外壁－シングル配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(51, "鉄筋設定：外壁－ダブル配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(52, "鉄筋設定：外壁－チドリ配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(53, "鉄筋設定：外壁－外内配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(54, "鉄筋設定：内壁－シングル配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(55, "鉄筋設定：内壁－ダブル配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(56, "鉄筋設定：内壁－チドリ配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(57, "鉄筋設定：内壁－外内配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(58, "鉄筋設定：ﾌﾞﾛｯｸ－シングル配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(59, "鉄筋設定：ﾌﾞﾛｯｸ－ダブル配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(60, "鉄筋設定：ﾌﾞﾛｯｸ－チドリ配筋表示タイプ")
        ' Index 61 at position 21 ends the file on its bound.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(61, "鉄筋設定：ﾌﾞﾛｯｸ－外内配筋表示タイプ")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LPROW", "地下外壁リスト（詳細）")

        '7.断面リスト詳細設定：DW-LPROW
        '地下外壁リスト
        k = 0
        ' 12 items in groups of 4, 2, 2 and 4.
        ReDim cAllData(i).File(j).EditableItem(12)

        ' DW-LPROW keeps four of DW-LTPRW's five 枠設定 labels, dropping 開口補強筋表示タイプ, and places them
        ' at Index 3, 4, 11 and 12.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "枠設定：文字位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "枠設定：外内配筋時表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "枠設定：配筋タイプ表示位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "枠設定：縦横配筋文字表示タイプ")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(18, "寸法設定：壁厚寸法表示位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(21, "寸法設定：横筋ピッチ寸法表示位置")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(43, "鉄筋設定：鉄筋かぶり厚（実寸）")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(44, "鉄筋設定：横筋作図開始位置：（上端からの実寸値）")

        ' Here a single set of four arrangement types sits at Index 45 to 48, where DW-LTPRW has
        ' three sets.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(45, "鉄筋設定：シングル配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(46, "鉄筋設定：ダブル配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(47, "鉄筋設定：チドリ配筋表示タイプ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(48, "鉄筋設定：外内配筋表示タイプ")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LRKUI", "杭リスト（詳細）")

        '7.断面リスト詳細設定：DW-LRKUI
        '杭リスト
        k = 0
        ' 6 items in groups of 1, 3 and 2.
        ReDim cAllData(i).File(j).EditableItem(6)

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "枠設定：文字位置")

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "寸法設定：躯体寸法表示位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "寸法設定：鉄筋かぶり寸法表示位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(13, "寸法設定：寸法表示順位")

        ' Index 52 and 53 close the file at position 6, the bound.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(52, "鉄筋設定：鉄筋かぶり厚")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(53, "鉄筋設定：主筋作図開始位置")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-LTPRB", "ブレースリスト（詳細）")

        '7.断面リスト詳細設定：DW-LTPRB
        'ブレースリスト
        k = 0
        ' 4 items.
        ReDim cAllData(i).File(j).EditableItem(4)

        ' No blank line separates the two pairs here, but Index jumps from 5 to 10 between them.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "枠設定：文字位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "枠設定：２丁使い部材のアキ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "寸法設定：D寸法表示位置")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "寸法設定：B寸法表示位置")

        ' This eighth section goes into slot 8.
        i += 1
        cAllData(i) = New ScadTableEditableClass("作図設定躯体図関係（ON/OFF）")

        'リスト
        j = 0
        ' Bound 2 holds DP-FUSE and DP-JIKU.
        ReDim cAllData(i).File(2)
        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DP-FUSE", "躯体図")

        '作図設定躯体図関係（ON/OFF）：DP-FUSE.躯体図
        k = 0
        ' 21 items.
        ReDim cAllData(i).File(j).EditableItem(21)

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "部材符号：基礎")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "部材符号：柱")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "部材符号：壁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(4, "部材符号：梁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "部材符号：小梁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "部材符号：スラブ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(7, "部材符号：間柱")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(8, "部材符号：雑壁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "描画設定：RC描画")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "描画設定：S描画")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "描画設定：RC描画優先SRC")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "描画設定：透明床")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(21, "詳細設定：通り名軸上")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(22, "詳細設定：RC実線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(23, "詳細設定：S実線")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(24, "詳細設定：梁継手寸法")
        ' 符号レイアウト at Index 26 has no counterpart in DW-FUSE, and 配置寸法線 sits at 27 here but at 25
        ' there.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(26, "詳細設定：符号レイアウト")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(27, "詳細設定：配置寸法線")
        ' Index 30 follows 27, and Index 32 and 33 close DP-FUSE at position 21.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(30, "詳細設定：開口符号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(32, "部材符号：ブレース")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(33, "詳細設定：スリット記号")

        j += 1
        cAllData(i).File(j) = New ScadTableEditableFileClass("DP-JIKU", "断面図")

        '作図設定躯体図関係（ON/OFF）：DP-JIKU.断面図
        k = 0
        ' 18 items in groups of 10 and 8.
        ReDim cAllData(i).File(j).EditableItem(18)

        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "部材符号：基礎")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "部材符号：柱")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(3, "部材符号：壁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(5, "部材符号：梁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(6, "部材符号：垂直ブレース組")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(9, "描画設定：RC描画")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(10, "描画設定：S描画")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(11, "描画設定：RC描画優先SRC")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(12, "描画設定：透明壁")
        ' 詳細設定：配置寸法線 is Index 13 here against 28 in DW-JIKU, so an entry with a given label cannot
        ' be moved between the two files without changing its Index.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(13, "詳細設定：配置寸法線")

        ' The second group, Index 29 to 36, repeats the DW-JIKU labels at the same Index values.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(29, "部材符号：小梁")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(30, "部材符号：間柱")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(31, "詳細設定：スリット記号")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(32, "詳細設定：水平スチフナ")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(33, "詳細設定：柱継手プレート")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(34, "詳細設定：柱継手ボルト")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(35, "詳細設定：梁継手プレート")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(36, "詳細設定：梁継手ボルト")

        ' This ninth section fills the last slot allowed by the bound of 9.
        i += 1
        cAllData(i) = New ScadTableEditableClass("その他の設定")

        'リスト
        j = 0
        ' This section has a single file.
        ReDim cAllData(i).File(1)
        j += 1
        ' DW-SSPAR is the single file of the last section. With i now at 9, the bound of cAllData,
        ' every slot except 0 holds a section.
        cAllData(i).File(j) = New ScadTableEditableFileClass("DW-SSPAR", "鉄骨フランジ・ウェブ厚の表示設定")

        'その他の設定：DW-SSPAR.鉄骨フランジ・ウェブ厚の表示設定
        k = 0
        ' Two items, Index 1 and 2.
        ReDim cAllData(i).File(j).EditableItem(2)

        ' Both items have Index equal to their position. These are the last items of the built-in
        ' catalogue.
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(1, "断面リスト作図時最低値：フランジ厚")
        k += 1 : cAllData(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(2, "断面リスト作図時最低値：ウェブ厚")


        ' With AllItemFlag set, the built-in catalogue is returned as built and the ini file is
        ' never opened.
        If AllItemFlag Then
            ' The array built above is returned as it is. Each call allocates a new cAllData, so
            ' separate calls never hand back the same array.
            SetScadTableEditableItem = cAllData
        Else
            ' The file name is appended to BasicTool.ExecutiveFullpath directly, with no separator
            ' inserted between them.
            Dim DefPath_File As String = BasicTool.ExecutiveFullpath & "ScadTblEdit.ini"
            ' tDat follows cAllData's layout, with sections from slot 1 and slot 0 unused, but it
            ' is filled only from the ini lines.
            Dim tDat() As SircadTool.ScadTableEditableClass
            ' Starting as Nothing lets the Finally block tell whether the reader was ever opened.
            Dim s As System.IO.StreamReader = Nothing
            ' tLine holds only the first line; every later line is read straight into tTrimLin.
            Dim tLine As String

            ' If the file does not exist, the built-in catalogue is returned unchanged.
            If File.Exists(DefPath_File) Then
                ' Every read and parse step runs inside this Try, so one bad line ends the whole
                ' read. Control then passes to Finally with cAllData not yet replaced.
                Try
                    '===============================================================================
                    '基本ファイルを読み込んで配列にする
                    ReDim tDat(0)
                    ' The file is decoded as Shift-JIS, so section, file and item descriptions
                    ' must be saved in that encoding to match the built-in texts.
                    s = New StreamReader(DefPath_File, Encoding.GetEncoding("shift_jis"))
                    ' An empty file makes ReadLine return Nothing, so the Equals call below
                    ' throws. The Catch then leaves the built-in catalogue in place.
                    tLine = s.ReadLine()
                    ' The opening tag must be the very first line. It is compared without trimming
                    ' but case-insensitively. Any other first line leaves tDat with only slot 0,
                    ' so the built-in catalogue is kept.
                    If tLine.Equals("<ScadSakuzuTableEditItem>", StringComparison.CurrentCultureIgnoreCase) Then
                        ' Peek returns -1 at the end of the stream, which ends the loop even when
                        ' no closing tag is present.
                        Do While s.Peek() > -1
                            ' Trimming allows indentation before a tag. It also guarantees the "
                            ' />" check sees the real end of the line.
                            Dim tTrimLin As String = s.ReadLine().Trim()

                            ' The closing tag stops reading at once. Lines after it, item lines
                            ' included, are never read.
                            If tTrimLin.Equals("</ScadSakuzuTableEditItem>", StringComparison.CurrentCultureIgnoreCase) Then
                                Exit Do
                            End If
                            '# 形式以外の行はすべて無視する
                            If tTrimLin.StartsWith("<ScadEditItem ", StringComparison.CurrentCultureIgnoreCase) AndAlso tTrimLin.EndsWith(" />", StringComparison.CurrentCultureIgnoreCase) Then
                                ' This strips the tag and appends one space, so every attribute
                                ' value, including the last, ends with a quote followed by a
                                ' space. Example result: `Bunrui="A" FileName="B" FileDesc="C"
                                ' ItemIndex="5" ItemDesc="D" `.
                                tTrimLin = (tTrimLin.Replace("<ScadEditItem ", "").Replace(" />", "")).Trim & " "
                                ' tSep is the two-character closer, a quote then a space, that
                                ' ends every attribute value in the string above.
                                Dim tSep As String = """" & " "
                                ' StartsWith accepted the tag in any letter case, but the Replace
                                ' above matches it case-sensitively, so a line opening with
                                ' <scadedititem keeps that text, and it ends up at the front of
                                ' lpBunrui. A bare <ScadEditItem /> passes both checks but leaves
                                ' /> with no quote in it, so the first Remove below throws.
                                Dim lpBunrui As String = ""
                                Dim lpFileName As String = ""
                                Dim lpFileDesc As String = ""
                                Dim lpItemIndx As Integer = 0
                                Dim lpItemDesc As String = ""

                                ' Attributes are read by position, not by name. They must appear
                                ' in the order Bunrui, FileName, FileDesc, ItemIndex, ItemDesc,
                                ' each separated by a single space. A value that contains a quote
                                ' followed by a space is cut short at that point. The name prefix
                                ' is removed with a case-sensitive Replace, so it must be spelled
                                ' exactly as written here. With the example above, Remove keeps
                                ' `Bunrui="A` and Replace reduces it to A.
                                lpBunrui = tTrimLin.Remove(tTrimLin.IndexOf(tSep)).Replace("Bunrui=""", "")
                                ' Adding 2 steps past the closing quote and its space, so the next
                                ' Remove starts at the next attribute name.
                                tTrimLin = tTrimLin.Substring(tTrimLin.IndexOf(tSep) + 2)
                                ' FileName is read the same way, from the text left after Bunrui
                                ' and its closer have been cut off.
                                lpFileName = tTrimLin.Remove(tTrimLin.IndexOf(tSep)).Replace("FileName=""", "")
                                tTrimLin = tTrimLin.Substring(tTrimLin.IndexOf(tSep) + 2)
                                lpFileDesc = tTrimLin.Remove(tTrimLin.IndexOf(tSep)).Replace("FileDesc=""", "")
                                tTrimLin = tTrimLin.Substring(tTrimLin.IndexOf(tSep) + 2)
                                ' If ItemIndex is not numeric, CInt throws. If a separator is
                                ' missing, IndexOf returns -1 and Remove throws. Either error
                                ' abandons the whole file: items parsed from earlier lines are
                                ' discarded and the built-in catalogue is returned.
                                lpItemIndx = CInt(tTrimLin.Remove(tTrimLin.IndexOf(tSep)).Replace("ItemIndex=""", ""))
                                tTrimLin = tTrimLin.Substring(tTrimLin.IndexOf(tSep) + 2)
                                ' ItemDesc's closer is the space appended after the tag was
                                ' stripped, so this value is cut at its closing quote like the
                                ' others. Anything after that closer on the line is ignored.
                                lpItemDesc = tTrimLin.Remove(tTrimLin.IndexOf(tSep)).Replace("ItemDesc=""", "")

                                ' Slot 0 of tDat is never filled, so i = 0 doubles as "no section
                                ' with this Bunrui yet". Sections keep the order in which their
                                ' Bunrui first appears in the file.
                                i = 0
                                ' A linear search over the sections collected so far, comparing
                                ' Bunrui with VB string equality. A new section is added only when
                                ' this search misses, so each Bunrui has exactly one section.
                                For lpFor1 As Integer = 1 To UBound(tDat)
                                    If tDat(lpFor1).Bunrui = lpBunrui Then
                                        i = lpFor1
                                        Exit For
                                    End If
                                Next
                                ' The new section is added at the end. ReDim Preserve keeps the
                                ' sections already collected.
                                If i = 0 Then
                                    ' Example: with two sections collected, UBound is 2, so the
                                    ' new section goes into slot 3.
                                    i = UBound(tDat) + 1
                                    ReDim Preserve tDat(i)
                                    tDat(i) = New ScadTableEditableClass(lpBunrui)
                                End If

                                j = 0
                                ' UBound needs File to be an array even on a section constructed a
                                ' moment ago; UBound on Nothing throws and abandons the file.
                                For lpFor2 As Integer = 1 To UBound(tDat(i).File)
                                    ' FileName is matched case-sensitively within the current
                                    ' section only. A repeated FileName keeps the FileDesc from
                                    ' its first line, and later descriptions are ignored.
                                    If tDat(i).File(lpFor2).FileName = lpFileName Then
                                        j = lpFor2
                                        Exit For
                                    End If
                                Next
                                If j = 0 Then
                                    ' As with sections, a new file entry goes one past the current
                                    ' UBound of this section's File array.
                                    j = UBound(tDat(i).File) + 1
                                    ReDim Preserve tDat(i).File(j)
                                    tDat(i).File(j) = New ScadTableEditableFileClass(lpFileName, lpFileDesc)
                                End If

                                ' As with File above, EditableItem must already be an array on a
                                ' newly created file entry, or UBound throws and the file is
                                ' abandoned.
                                k = 0
                                ' Items are keyed by Index within one file. The same Index may
                                ' appear again under a different file or section.
                                For lpFor3 As Integer = 1 To UBound(tDat(i).File(j).EditableItem)
                                    ' Index is compared as an integer after CInt, so
                                    ' ItemIndex="05" and ItemIndex="5" name the same item.
                                    If tDat(i).File(j).EditableItem(lpFor3).Index = lpItemIndx Then
                                        k = lpFor3
                                        Exit For
                                    End If
                                Next
                                ' A repeated Index in the same file is dropped, so the ItemDesc
                                ' from its first line wins.
                                If k = 0 Then
                                    ' A new item goes one past the current UBound; on a file whose
                                    ' EditableItem bound is still 0, that is position 1.
                                    k = UBound(tDat(i).File(j).EditableItem) + 1
                                    ReDim Preserve tDat(i).File(j).EditableItem(k)
                                    ' Items keep the order of their lines in the file, not Index
                                    ' order. A file listing Index 9 before Index 3 stores them at
                                    ' positions 1 and 2 in that order.
                                    tDat(i).File(j).EditableItem(k) = New ScadTableEditableItemClass(lpItemIndx, lpItemDesc)
                                End If


                            End If
                        Loop
                    End If

                    '===============================================================================
                    If UBound(tDat) > 0 Then
                        ' This is reached only when the whole file was read without error and
                        ' produced at least one section. A file with a correct header but no
                        ' usable item lines keeps the built-in catalogue. The file's sections
                        ' replace the built-in ones completely, with slot 0 left empty as before.
                        ReDim cAllData(UBound(tDat))
                        ' Each parsed section is passed through Clone into cAllData, and tDat is
                        ' dropped when the method returns. The result has exactly as many sections
                        ' as there are distinct Bunrui values, so a file where every line shares
                        ' one Bunrui yields a single section.
                        For lpFor1 As Integer = 1 To UBound(tDat)
                            cAllData(lpFor1) = tDat(lpFor1).Clone
                        Next
                    End If
                Catch ex As Exception
                Finally
                    ' The reader is closed on success and on failure alike. s stays Nothing if
                    ' opening the file threw, so the check prevents a second exception here.
                    If Not s Is Nothing Then
                        ' Close releases the file handle that the reader held.
                        s.Close()
                    End If
                End Try
            End If

            ' Without a usable file this returns the built-in catalogue, and MrotNum only shapes
            ' that built-in version. Any error while reading is caught above and leads here with
            ' the built-in data unchanged.
            SetScadTableEditableItem = cAllData
        End If
    End Function

#End Region

End Class

End Namespace
