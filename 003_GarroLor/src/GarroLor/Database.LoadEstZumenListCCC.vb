' Reads one configuration row for a table ID from either a working SQLite table or the regular
' one, and copies its columns, matched by column name, into an EstZumenListCCCxStructure passed by
' reference. The caller gets the result through that ByRef argument and an integer status: 0 when
' a row was found, 10000 when no row matched or a non-SQLite exception occurred, and the
' provider's error code when a SQLiteException was raised. The query runs on the class's shared
' _command object, whose CommandText is overwritten on each call, and the reader is closed before
' returning on every path. Option Strict Off lets the Object values from the reader be assigned to
' typed structure fields, with the conversions decided at run time.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database


    '''==========================================================================
    ''' <summary>
    ''' 集計表の項目構成データの読込  2021.9
    ''' </summary>
    ''' <param name="TblID">(INTEGER) I/P </param>
    ''' <param name="pEstZumenListCCC">(EstZumenListCCCxStructure) O/P </param>
    ''' <param name="TmpFlg">(BOOLEAN) I/P True:作業用テーブル</param>
    ''' <returns>0:正常終了 10000:該当データ無し  10000以外はexceptionエラー発生</returns>
    ''' <remarks></remarks>
    Private Function LoadZumenListCCC(ByVal TblID As Integer, ByRef pEstZumenListCCC As FileFormat.EstZumenListCCCxStructure, ByVal TmpFlg As Boolean) As Integer

        ' Status returned to the caller; it stays 0 unless no row is found or an exception is
        ' caught.
        Dim rtn As Integer = 0
        Dim SQL As String
        Dim WhereStr As String
        ' Declared without a value, so it is still Nothing if ExecuteReader throws; the Finally
        ' block tests for that before closing.
        Dim myReader As SQLiteDataReader
        ' Set only after a row has been copied, so once the reader is closed it separates "row
        ' found" from "no row".
        Dim ExistFlg As Boolean = False
        Dim tblName As String

        '項目構成データ格納変数初期化
        pEstZumenListCCC = New FileFormat.EstZumenListCCCxStructure

        ' TmpFlg picks the working table over the regular one; both go through the same name-based
        ' mapping below, so a column missing from either table just leaves its field at the
        ' default.
        If TmpFlg = True Then
            tblName = "TblEstZumenListCCC"
        Else
            tblName = "EstZumenListCCC"
        End If

        ' TblID is an Integer, so the concatenation yields only its decimal digits with an
        ' optional minus sign; for example TblID = 5 with TmpFlg True gives "Select * FROM
        ' TblEstZumenListCCC WHERE TblID=5".
        WhereStr = " WHERE TblID=" & TblID
        SQL = "Select * FROM " & tblName & WhereStr

        ' Everything from running the query to closing the reader sits inside the Try, so a
        ' failure at any step becomes a status code instead of an exception reaching the caller.
        Try

            'SELECT実行
            _command.CommandText = SQL               'query
            ' The shared command's CommandText is replaced here, so any text another method left
            ' on _command is gone after this call.
            myReader = _command.ExecuteReader()   'SQL実行

            ' Only this one Read is done, so if several rows share the TblID, only the first row
            ' returned is copied; with no ORDER BY, SQLite decides which row that is.
            myReader.Read()      'データの取り出し

            ' HasRows is False when the WHERE matched nothing; then the structure keeps its
            ' freshly constructed defaults and ExistFlg stays False.
            If myReader.HasRows = True Then
                ' Walks every column of the row by ordinal; columns returned by * that have no
                ' Case below are skipped, so a new table column has no effect until a matching
                ' Case and structure field exist.
                For i As Integer = 0 To myReader.FieldCount - 1
                    ' A NULL column is skipped instead of assigned, so DBNull never goes through
                    ' the run-time conversion and the field keeps the value from the New
                    ' structure.
                    If myReader.IsDBNull(i) = True Then
                        'DB値がNULLの場合は、初期値のままとする。
                    Else
                        'フィールド名取得
                        Dim fldname As String = myReader.GetName(i)

                        '値取得
                        Select Case fldname

                            ' Each Case reads myReader.Item by name rather than by the ordinal i,
                            ' so the result does not depend on the order of the columns in the
                            ' table.
                            Case "TitleFCC"
                                'タイトル名
                                pEstZumenListCCC.TitleFCC = myReader.Item("TitleFCC")
                            Case "TitleCCC"
                                'タイトル名
                                pEstZumenListCCC.TitleCCC = myReader.Item("TitleCCC")
                            Case "TitlePPP"
                                'タイトル名
                                pEstZumenListCCC.TitlePPP = myReader.Item("TitlePPP")
                            ' Under Option Strict Off this assignment converts the reader's Object
                            ' to the field's declared type at run time; if a stored value cannot
                            ' be converted, the exception jumps to the generic Catch and the
                            ' caller gets 10000 with the structure only partly filled.
                            Case "Scale" 'スケール
                                pEstZumenListCCC.Scale = myReader.Item("Scale")
                            ' Widths and heights are copied as stored; no range or sign check is
                            ' made here, so zero or negative values reach the structure unchanged.
                            Case "WakuWidth1"
                                pEstZumenListCCC.WakuWidth1 = myReader.Item("WakuWidth1")
                            Case "WakuWidth2"
                                pEstZumenListCCC.WakuWidth2 = myReader.Item("WakuWidth2")
                            Case "WakuWidth3"
                                pEstZumenListCCC.WakuWidth3 = myReader.Item("WakuWidth3")
                            Case "WakuHeight1"
                                pEstZumenListCCC.WakuHeight1 = myReader.Item("WakuHeight1")
                            Case "WakuHeight2"
                                pEstZumenListCCC.WakuHeight2 = myReader.Item("WakuHeight2")
                            Case "WakuHeight3"
                                pEstZumenListCCC.WakuHeight3 = myReader.Item("WakuHeight3")
                            Case "NoDataDraw" 'データ無しは非表示
                                pEstZumenListCCC.NoDataDraw = myReader.Item("NoDataDraw")
                            ' ItemText1 to ItemText12 here and ItemText13 to ItemText23 further
                            ' down map one-to-one to structure fields of the same name; their
                            ' position in the Select Case has no effect on the result.
                            Case "ItemText1" '項目印字名1
                                pEstZumenListCCC.ItemText1 = myReader.Item("ItemText1")
                            Case "ItemText2" '項目印字名2
                                pEstZumenListCCC.ItemText2 = myReader.Item("ItemText2")
                            Case "ItemText3" '項目印字名3
                                pEstZumenListCCC.ItemText3 = myReader.Item("ItemText3")
                            Case "ItemText4" '項目印字名4
                                pEstZumenListCCC.ItemText4 = myReader.Item("ItemText4")
                            Case "ItemText5" '項目印字名5
                                pEstZumenListCCC.ItemText5 = myReader.Item("ItemText5")
                            Case "ItemText6" '項目印字名6
                                pEstZumenListCCC.ItemText6 = myReader.Item("ItemText6")
                            Case "ItemText7" '項目印字名7
                                pEstZumenListCCC.ItemText7 = myReader.Item("ItemText7")
                            Case "ItemText8" '項目印字名8
                                pEstZumenListCCC.ItemText8 = myReader.Item("ItemText8")
                            Case "ItemText9" '項目印字名9
                                pEstZumenListCCC.ItemText9 = myReader.Item("ItemText9")
                            Case "ItemText10" '項目印字名10
                                pEstZumenListCCC.ItemText10 = myReader.Item("ItemText10")
                            Case "ItemText11" '項目印字名11
                                pEstZumenListCCC.ItemText11 = myReader.Item("ItemText11")
                            Case "ItemText12" '項目印字名12
                                pEstZumenListCCC.ItemText12 = myReader.Item("ItemText12")
                            ' The DanOnOff, MojiOnOff, Waku2 and WakuWidth4 cases appear in no
                            ' numeric order; each name occurs in only one Case, so at most one
                            ' assignment runs per column.
                            Case "DanOnOff2" '段名表示
                                pEstZumenListCCC.DanOnOff2 = myReader.Item("DanOnOff2")
                            Case "MojiOnOff2"
                                pEstZumenListCCC.MojiOnOff2 = myReader.Item("MojiOnOff2")
                            Case "WakuWidth4"
                                pEstZumenListCCC.WakuWidth4 = myReader.Item("WakuWidth4")
                            Case "Waku2"
                                pEstZumenListCCC.Waku2 = myReader.Item("Waku2")
                            Case "MojiOnOff14"
                                pEstZumenListCCC.MojiOnOff14 = myReader.Item("MojiOnOff14")
                            Case "MojiOnOff11"
                                pEstZumenListCCC.MojiOnOff11 = myReader.Item("MojiOnOff11")
                            Case "MojiOnOff16"
                                pEstZumenListCCC.MojiOnOff16 = myReader.Item("MojiOnOff16")
                            ' The Item1OnOff flags go through the same run-time conversion as
                            ' every other field, so a value that cannot convert to the field's
                            ' type ends the loop early and leaves later columns at their defaults.
                            Case "Item1OnOff1"
                                pEstZumenListCCC.Item1OnOff1 = myReader.Item("Item1OnOff1")
                            Case "MojiOnOff15"
                                pEstZumenListCCC.MojiOnOff15 = myReader.Item("MojiOnOff15")
                            Case "Item1OnOff2"
                                pEstZumenListCCC.Item1OnOff2 = myReader.Item("Item1OnOff2")
                            Case "Item1OnOff3"
                                pEstZumenListCCC.Item1OnOff3 = myReader.Item("Item1OnOff3")
                            Case "Item1OnOff4"
                                pEstZumenListCCC.Item1OnOff4 = myReader.Item("Item1OnOff4")
                            Case "Item1OnOff5"
                                pEstZumenListCCC.Item1OnOff5 = myReader.Item("Item1OnOff5")
                            Case "Item1OnOff6"
                                pEstZumenListCCC.Item1OnOff6 = myReader.Item("Item1OnOff6")
                            Case "Item1OnOff7"
                                pEstZumenListCCC.Item1OnOff7 = myReader.Item("Item1OnOff7")
                            Case "Item1OnOff8"
                                pEstZumenListCCC.Item1OnOff8 = myReader.Item("Item1OnOff8")
                            Case "Item1OnOff9"
                                pEstZumenListCCC.Item1OnOff9 = myReader.Item("Item1OnOff9")
                            Case "Item1OnOff10"
                                pEstZumenListCCC.Item1OnOff10 = myReader.Item("Item1OnOff10")
                            Case "Item1OnOff11"
                                pEstZumenListCCC.Item1OnOff11 = myReader.Item("Item1OnOff11")
                            Case "Item1OnOff12"
                                pEstZumenListCCC.Item1OnOff12 = myReader.Item("Item1OnOff12")
                            Case "Item1OnOff13"
                                pEstZumenListCCC.Item1OnOff13 = myReader.Item("Item1OnOff13")
                            Case "Item1OnOff14"
                                pEstZumenListCCC.Item1OnOff14 = myReader.Item("Item1OnOff14")
                            Case "Item1OnOff15"
                                pEstZumenListCCC.Item1OnOff15 = myReader.Item("Item1OnOff15")
                            Case "Item1OnOff16"
                                pEstZumenListCCC.Item1OnOff16 = myReader.Item("Item1OnOff16")
                            ' The Item1Order values are copied independently of the Item1OnOff
                            ' flags; nothing here checks that order values are unique, in range or
                            ' paired with a flag.
                            Case "Item1Order1"
                                pEstZumenListCCC.Item1Order1 = myReader.Item("Item1Order1")
                            Case "Item1Order2"
                                pEstZumenListCCC.Item1Order2 = myReader.Item("Item1Order2")
                            Case "Item1Order3"
                                pEstZumenListCCC.Item1Order3 = myReader.Item("Item1Order3")
                            Case "Item1Order4"
                                pEstZumenListCCC.Item1Order4 = myReader.Item("Item1Order4")
                            Case "Item1Order5"
                                pEstZumenListCCC.Item1Order5 = myReader.Item("Item1Order5")
                            Case "Item1Order6"
                                pEstZumenListCCC.Item1Order6 = myReader.Item("Item1Order6")
                            Case "Item1Order7"
                                pEstZumenListCCC.Item1Order7 = myReader.Item("Item1Order7")
                            Case "Item1Order8"
                                pEstZumenListCCC.Item1Order8 = myReader.Item("Item1Order8")
                            Case "Item1Order9"
                                pEstZumenListCCC.Item1Order9 = myReader.Item("Item1Order9")
                            Case "Item1Order10"
                                pEstZumenListCCC.Item1Order10 = myReader.Item("Item1Order10")
                            Case "Item1Order11"
                                pEstZumenListCCC.Item1Order11 = myReader.Item("Item1Order11")
                            Case "Item1Order12"
                                pEstZumenListCCC.Item1Order12 = myReader.Item("Item1Order12")
                            Case "Item1Order13"
                                pEstZumenListCCC.Item1Order13 = myReader.Item("Item1Order13")
                            Case "Item1Order14"
                                pEstZumenListCCC.Item1Order14 = myReader.Item("Item1Order14")
                            Case "Item1Order15"
                                pEstZumenListCCC.Item1Order15 = myReader.Item("Item1Order15")
                            Case "Item1Order16"
                                pEstZumenListCCC.Item1Order16 = myReader.Item("Item1Order16")
                            Case "Item1Order17"
                                pEstZumenListCCC.Item1Order17 = myReader.Item("Item1Order17")
                            Case "ItemText13" '項目印字名13
                                pEstZumenListCCC.ItemText13 = myReader.Item("ItemText13")
                            Case "ItemText14" '項目印字名14
                                pEstZumenListCCC.ItemText14 = myReader.Item("ItemText14")
                            Case "ItemText15" '項目印字名15
                                pEstZumenListCCC.ItemText15 = myReader.Item("ItemText15")
                            Case "ItemText16" '項目印字名16
                                pEstZumenListCCC.ItemText16 = myReader.Item("ItemText16")
                            Case "ItemText17" '項目印字名17
                                pEstZumenListCCC.ItemText17 = myReader.Item("ItemText17")
                            Case "ItemText18" '項目印字名18
                                pEstZumenListCCC.ItemText18 = myReader.Item("ItemText18")
                            Case "ItemText19" '項目印字名19
                                pEstZumenListCCC.ItemText19 = myReader.Item("ItemText19")
                            Case "ItemText20" '項目印字名20
                                pEstZumenListCCC.ItemText20 = myReader.Item("ItemText20")
                            Case "ItemText21" '項目印字名21
                                pEstZumenListCCC.ItemText21 = myReader.Item("ItemText21")
                            Case "ItemText22" '項目印字名22
                                pEstZumenListCCC.ItemText22 = myReader.Item("ItemText22")
                            Case "ItemText23" '項目印字名23
                                pEstZumenListCCC.ItemText23 = myReader.Item("ItemText23")
                            Case "DanOnOff7" '段名表示
                                pEstZumenListCCC.DanOnOff7 = myReader.Item("DanOnOff7")
                            Case "DanOnOff8"
                                pEstZumenListCCC.DanOnOff8 = myReader.Item("DanOnOff8")
                            Case "DanOnOff9"
                                pEstZumenListCCC.DanOnOff9 = myReader.Item("DanOnOff9")
                            Case "Rebar17"
                                pEstZumenListCCC.Rebar17 = myReader.Item("Rebar17")
                            Case "DanOnOff11"
                                pEstZumenListCCC.DanOnOff11 = myReader.Item("DanOnOff11")
                            Case "DanOnOff5"
                                pEstZumenListCCC.DanOnOff5 = myReader.Item("DanOnOff5")
                            Case "DanOnOff6"
                                pEstZumenListCCC.DanOnOff6 = myReader.Item("DanOnOff6")

                            ' Because pEstZumenListCCC was replaced by a New structure at the
                            ' start, nothing from the caller's previous contents survives, even
                            ' for NULL or unmapped columns such as these Zprm values when absent.
                            Case "Zprm11"
                                pEstZumenListCCC.Zprm11 = myReader.Item("Zprm11")
                            Case "Zprm12"
                                pEstZumenListCCC.Zprm12 = myReader.Item("Zprm12")
                            Case "Zprm13"
                                pEstZumenListCCC.Zprm13 = myReader.Item("Zprm13")
                            Case "Zprm14"
                                pEstZumenListCCC.Zprm14 = myReader.Item("Zprm14")
                            Case "Zprm15"
                                pEstZumenListCCC.Zprm15 = myReader.Item("Zprm15")
                            Case "Zprm16"
                                pEstZumenListCCC.Zprm16 = myReader.Item("Zprm16")
                            Case "Zprm17"
                                pEstZumenListCCC.Zprm17 = myReader.Item("Zprm17")
                            Case "Zprm18"
                                pEstZumenListCCC.Zprm18 = myReader.Item("Zprm18")
                            Case "NoCountHosoKei"
                                pEstZumenListCCC.NoCountHosoKei = myReader.Item("NoCountHosoKei")
                            Case "ShinTekkinSunpo"
                                pEstZumenListCCC.ShinTekkinSunpo = myReader.Item("ShinTekkinSunpo")

                            Case "RebarNumberOnOff"
                                pEstZumenListCCC.RebarNumberOnOff = myReader.Item("RebarNumberOnOff")

                            Case "ListHoopKaburi"
                                pEstZumenListCCC.ListHoopKaburi = myReader.Item("ListHoopKaburi")

                            Case "ListRebarInterval"
                                pEstZumenListCCC.ListRebarInterval = myReader.Item("ListRebarInterval")

                            ' AutoCalcSize is the last mapped column; a table without it never
                            ' reaches this Case, and the field keeps its default.
                            Case "AutoCalcSize" '2021.5
                                pEstZumenListCCC.AutoCalcSize = myReader.Item("AutoCalcSize")

                        End Select
                    End If
                Next i

                'データ読込成功フラグ
                ExistFlg = True

            End If

            ' The reader is closed here when no exception was thrown. The error paths close it in
            ' the Finally block.
            myReader.Close()

            'データ読込失敗
            If ExistFlg = False Then
                ' 10000 here means the query ran but matched no row; the same value is used below
                ' for non-SQLite exceptions, so callers cannot tell the two apart by the return
                ' code alone.
                rtn = 10000
            End If

        Catch exc As SQLiteException
            ' The provider's ErrorCode is returned unchanged, for instance when the selected table
            ' does not exist; _lastErrorMessage is not updated on this path.
            rtn = exc.ErrorCode
        Catch e As Exception
            ' Other exceptions, such as a failed conversion in the Case assignments, leave their
            ' message in the class field _lastErrorMessage for the caller to read.
            _lastErrorMessage = e.Message
            rtn = 10000
        Finally
            ' Runs on every path; after a normal run the reader is already closed and IsClosed
            ' skips a second Close, and when ExecuteReader threw, the Nothing check keeps this
            ' from raising a NullReferenceException.
            If myReader IsNot Nothing AndAlso Not myReader.IsClosed Then myReader.Close()
        End Try

        ' With 0 the structure holds the copied row; with any other code it holds defaults, or
        ' values copied before the failure.
        Return rtn
    End Function

End Class
End Namespace
