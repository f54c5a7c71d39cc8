' Loads every row of the SQLite CJJPLAN table into a caller-supplied array of
' FileFormat.CJJPLANxStructure and returns a status code. ReadCJJPLAN first asks GetRecordNumber
' for the row count, sizes the array to that count plus an unused slot 0, then streams SELECT *
' through the shared _command. It copies each non-NULL column into the matching field by column
' name. When AutoAccess is on, the method opens the connection itself and closes it on each return
' path. Errors are reported through the return value and the shared _succeeded and
' _lastErrorMessage fields, not by throwing.
Namespace GarroLor
Partial Public Class Database
    '********************************************************************************
    'CJJPLANデータ取得(SQLite)
    '
    'レコード数＝CJJPLANdata.Count-1
    '********************************************************************************
    Public Function ReadCJJPLAN(ByRef CJJPLANdata() As FileFormat.CJJPLANxStructure) As Integer

        ' Status returned to the caller: 0 on success, an SQLiteException error code, or 10000
        ' when no row was read or any other exception occurred.
        Dim errFlg As Integer = 0
        ' The array is reset before anything else, so even the early return below hands back a
        ' one-element array (Count-1 = 0 records) and never leaves stale rows from a previous
        ' call.
        ReDim CJJPLANdata(0)

        ' With AutoAccess the method owns the connection for this call only, so every exit path
        ' below must call Close again; a caller that leaves AutoAccess off must have opened the
        ' connection beforehand.
        If AutoAccess Then Open()

        ' The count is taken before the query so the array can be sized up front; the empty second
        ' argument passes no filter condition, matching the unfiltered SELECT below.
        Dim Ncnt As Integer = GetRecordNumber("CJJPLAN", "")
        ' A count of zero or less returns 0 (success) rather than 10000, and _succeeded is left
        ' untouched, so an empty table is not treated as an error here.
        If Ncnt < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If

        ' Records are 1-based: ReDim to Ncnt gives Ncnt+1 elements with slot 0 unused. For
        ' example, 3 rows give an array of length 4, and Count-1 yields 3 as the header describes.
        ReDim CJJPLANdata(Ncnt)
        ' Every record slot is constructed before reading. Fields whose column is NULL, or missing
        ' from the table, therefore keep the constructor's defaults instead of being left unset.
        For i = 1 To Ncnt
            CJJPLANdata(i) = New FileFormat.CJJPLANxStructure()
        Next

        ' SELECT * is safe against column order because the mapping below is by column name, not
        ' by position; extra columns that no Case matches are silently ignored.
        Dim strSql As String = "SELECT * FROM CJJPLAN"
        Dim sdr As SQLite.SQLiteDataReader = Nothing
        Try
            ' The class-level _command is reused, so it runs on whatever connection that command
            ' is bound to.
            _command.CommandText = strSql

            sdr = _command.ExecuteReader

            'フィールドの値を取得できるようにする
            Dim rowcnt As Integer = 1
            ' rowcnt starts at 1 to line up with the 1-based slots. If more rows come back than
            ' GetRecordNumber counted, indexing past Ncnt throws, and the general Catch turns that
            ' into 10000.
            Do
                sdr.Read()
                If sdr.HasRows = False Then Exit Do

                ' Fields are walked by ordinal and dispatched on GetName(i); each Case then
                ' re-reads the value via Item(name), which yields the same column's value.
                For i = 0 To sdr.FieldCount - 1
                    ' Skipping NULLs matters because CType on DBNull to Integer, Double or Boolean
                    ' would throw and abort the whole read.
                    If sdr.IsDBNull(i) = False Then 'プライマリキーの時のため
                        Select Case sdr.GetName(i)
                            ' CType performs runtime conversion from the stored object. SQLite
                            ' integers arrive as Int64, so an Integer target overflows if the
                            ' value exceeds Integer range, and a non-numeric string in a numeric
                            ' column throws InvalidCastException. Both cases end in the general
                            ' Catch with status 10000.
                            Case "KaiName" : CJJPLANdata(rowcnt).KaiName = CType(sdr.Item("KaiName"), String)
                            Case "Fugo" : CJJPLANdata(rowcnt).Fugo = CType(sdr.Item("Fugo"), String)
                            Case "prnFlag" : CJJPLANdata(rowcnt).prnFlag = CType(sdr.Item("prnFlag"), Integer)
                            Case "lockFlag" : CJJPLANdata(rowcnt).lockFlag = CType(sdr.Item("lockFlag"), Integer)
                            Case "Pat" : CJJPLANdata(rowcnt).Pat = CType(sdr.Item("Pat"), String)
                            ' Case labels compare with the exact casing of the table's column
                            ' names, so the lowercase "Xshape_" prefix must match the schema; a
                            ' column spelled "XShape_KEI" would fall through and the field would
                            ' keep its default.
                            Case "Xshape_KEI" : CJJPLANdata(rowcnt).XShape.KEI = CType(sdr.Item("Xshape_KEI"), String)
                            Case "Xshape_HH" : CJJPLANdata(rowcnt).XShape.HH = CType(sdr.Item("Xshape_HH"), Double)
                            Case "Xshape_BB" : CJJPLANdata(rowcnt).XShape.BB = CType(sdr.Item("Xshape_BB"), Double)
                            Case "Xshape_TW" : CJJPLANdata(rowcnt).XShape.TW = CType(sdr.Item("Xshape_TW"), Double)
                            Case "Xshape_TF" : CJJPLANdata(rowcnt).XShape.TF = CType(sdr.Item("Xshape_TF"), Double)
                            Case "Xshape_RR" : CJJPLANdata(rowcnt).XShape.RR = CType(sdr.Item("Xshape_RR"), Double)
                            Case "Xshape_MM" : CJJPLANdata(rowcnt).XShape.MM = CType(sdr.Item("Xshape_MM"), Integer)
                            Case "Xshape_h3" : CJJPLANdata(rowcnt).XShape.h3 = CType(sdr.Item("Xshape_h3"), Double)
                            Case "Xshape_h4" : CJJPLANdata(rowcnt).XShape.h4 = CType(sdr.Item("Xshape_h4"), Double)
                            Case "Xshape_BltMei" : CJJPLANdata(rowcnt).XShape.BltMei = CType(sdr.Item("Xshape_BltMei"), String)
                            Case "Yshape_KEI" : CJJPLANdata(rowcnt).YShape.KEI = CType(sdr.Item("Yshape_KEI"), String)
                            Case "Yshape_HH" : CJJPLANdata(rowcnt).YShape.HH = CType(sdr.Item("Yshape_HH"), Double)
                            Case "Yshape_BB" : CJJPLANdata(rowcnt).YShape.BB = CType(sdr.Item("Yshape_BB"), Double)
                            Case "Yshape_TW" : CJJPLANdata(rowcnt).YShape.TW = CType(sdr.Item("Yshape_TW"), Double)
                            Case "Yshape_TF" : CJJPLANdata(rowcnt).YShape.TF = CType(sdr.Item("Yshape_TF"), Double)
                            Case "Yshape_RR" : CJJPLANdata(rowcnt).YShape.RR = CType(sdr.Item("Yshape_RR"), Double)
                            Case "Yshape_MM" : CJJPLANdata(rowcnt).YShape.MM = CType(sdr.Item("Yshape_MM"), Integer)
                            Case "Yshape_h3" : CJJPLANdata(rowcnt).YShape.h3 = CType(sdr.Item("Yshape_h3"), Double)
                            Case "Yshape_h4" : CJJPLANdata(rowcnt).YShape.h4 = CType(sdr.Item("Yshape_h4"), Double)
                            Case "Yshape_BltMei" : CJJPLANdata(rowcnt).YShape.BltMei = CType(sdr.Item("Yshape_BltMei"), String)
                            Case "Mritu" : CJJPLANdata(rowcnt).Mritu = CType(sdr.Item("Mritu"), Double)
                            Case "SoeZai" : CJJPLANdata(rowcnt).SoeZai = CType(sdr.Item("SoeZai"), Integer)
                            Case "BltZai" : CJJPLANdata(rowcnt).BltZai = CType(sdr.Item("BltZai"), String)
                            ' The FranX group uses the column prefix "FranX_" mapped onto the
                            ' nested FranX member; note that "FranX_aki" (lowercase) feeds the Aki
                            ' field, so renaming either side breaks that one mapping silently.
                            Case "FranX_Blt_nf" : CJJPLANdata(rowcnt).FranX.Blt_nf = CType(sdr.Item("FranX_Blt_nf"), Integer)
                            Case "FranX_Blt_mf" : CJJPLANdata(rowcnt).FranX.Blt_mf = CType(sdr.Item("FranX_Blt_mf"), Integer)
                            Case "FranX_KubiLen" : CJJPLANdata(rowcnt).FranX.KubiLen = CType(sdr.Item("FranX_KubiLen"), Double)
                            Case "FranX_g1" : CJJPLANdata(rowcnt).FranX.g1 = CType(sdr.Item("FranX_g1"), Double)
                            Case "FranX_g2" : CJJPLANdata(rowcnt).FranX.g2 = CType(sdr.Item("FranX_g2"), Double)
                            Case "FranX_PIT" : CJJPLANdata(rowcnt).FranX.PIT = CType(sdr.Item("FranX_PIT"), Double)
                            Case "FranX_aki" : CJJPLANdata(rowcnt).FranX.Aki = CType(sdr.Item("FranX_aki"), Double)
                            Case "FranX_chidori" : CJJPLANdata(rowcnt).FranX.chidori = CType(sdr.Item("FranX_chidori"), Integer)
                            Case "FranX_pl_Atu1" : CJJPLANdata(rowcnt).FranX.pl_Atu1 = CType(sdr.Item("FranX_pl_Atu1"), Double)
                            Case "FranX_pl_Wid1" : CJJPLANdata(rowcnt).FranX.pl_Wid1 = CType(sdr.Item("FranX_pl_Wid1"), Double)
                            Case "FranX_pl_Len1" : CJJPLANdata(rowcnt).FranX.pl_Len1 = CType(sdr.Item("FranX_pl_Len1"), Double)
                            Case "FranX_pl_Atu2" : CJJPLANdata(rowcnt).FranX.pl_Atu2 = CType(sdr.Item("FranX_pl_Atu2"), Double)
                            Case "FranX_pl_Wid2" : CJJPLANdata(rowcnt).FranX.pl_Wid2 = CType(sdr.Item("FranX_pl_Wid2"), Double)
                            Case "FranX_pl_Len2" : CJJPLANdata(rowcnt).FranX.pl_Len2 = CType(sdr.Item("FranX_pl_Len2"), Double)

                            ' WebX1 and WebX2 share the same ten-column layout, differing only in
                            ' prefix; a new web field has to be added to both blocks (and to the Y
                            ' blocks) to stay symmetric.
                            Case "WebX1_Blt_mw" : CJJPLANdata(rowcnt).WebX1.Blt_mw = CType(sdr.Item("WebX1_Blt_mw"), Integer)
                            Case "WebX1_Blt_nw" : CJJPLANdata(rowcnt).WebX1.Blt_nw = CType(sdr.Item("WebX1_Blt_nw"), Integer)
                            Case "WebX1_KubiLen" : CJJPLANdata(rowcnt).WebX1.KubiLen = CType(sdr.Item("WebX1_KubiLen"), Double)
                            Case "WebX1_Pc" : CJJPLANdata(rowcnt).WebX1.Pc = CType(sdr.Item("WebX1_Pc"), Double)
                            Case "WebX1_pL" : CJJPLANdata(rowcnt).WebX1.pL = CType(sdr.Item("WebX1_pL"), Double)
                            Case "WebX1_Aki" : CJJPLANdata(rowcnt).WebX1.Aki = CType(sdr.Item("WebX1_Aki"), Double)
                            Case "WebX1_Aki0" : CJJPLANdata(rowcnt).WebX1.Aki0 = CType(sdr.Item("WebX1_Aki0"), Double)
                            Case "WebX1_pl_Atu" : CJJPLANdata(rowcnt).WebX1.pl_Atu = CType(sdr.Item("WebX1_pl_Atu"), Double)
                            Case "WebX1_pl_Wid" : CJJPLANdata(rowcnt).WebX1.pl_Wid = CType(sdr.Item("WebX1_pl_Wid"), Double)
                            Case "WebX1_pl_Len" : CJJPLANdata(rowcnt).WebX1.pl_Len = CType(sdr.Item("WebX1_pl_Len"), Double)

                            Case "WebX2_Blt_mw" : CJJPLANdata(rowcnt).WebX2.Blt_mw = CType(sdr.Item("WebX2_Blt_mw"), Integer)
                            Case "WebX2_Blt_nw" : CJJPLANdata(rowcnt).WebX2.Blt_nw = CType(sdr.Item("WebX2_Blt_nw"), Integer)
                            Case "WebX2_KubiLen" : CJJPLANdata(rowcnt).WebX2.KubiLen = CType(sdr.Item("WebX2_KubiLen"), Double)
                            Case "WebX2_Pc" : CJJPLANdata(rowcnt).WebX2.Pc = CType(sdr.Item("WebX2_Pc"), Double)
                            Case "WebX2_pL" : CJJPLANdata(rowcnt).WebX2.pL = CType(sdr.Item("WebX2_pL"), Double)
                            Case "WebX2_Aki" : CJJPLANdata(rowcnt).WebX2.Aki = CType(sdr.Item("WebX2_Aki"), Double)
                            Case "WebX2_Aki0" : CJJPLANdata(rowcnt).WebX2.Aki0 = CType(sdr.Item("WebX2_Aki0"), Double)
                            Case "WebX2_pl_Atu" : CJJPLANdata(rowcnt).WebX2.pl_Atu = CType(sdr.Item("WebX2_pl_Atu"), Double)
                            Case "WebX2_pl_Wid" : CJJPLANdata(rowcnt).WebX2.pl_Wid = CType(sdr.Item("WebX2_pl_Wid"), Double)
                            Case "WebX2_pl_Len" : CJJPLANdata(rowcnt).WebX2.pl_Len = CType(sdr.Item("WebX2_pl_Len"), Double)
                            ' h34xL and h34xR are stored directly on the record, not inside the
                            ' WebX groups, even though they sit between the X and Y blocks.
                            Case "h34xL" : CJJPLANdata(rowcnt).h34xL = CType(sdr.Item("h34xL"), Integer)
                            Case "h34xR" : CJJPLANdata(rowcnt).h34xR = CType(sdr.Item("h34xR"), Integer)

                            ' The FranY block mirrors FranX column for column, including the
                            ' lowercase "FranY_aki" feeding Aki.
                            Case "FranY_Blt_nf" : CJJPLANdata(rowcnt).FranY.Blt_nf = CType(sdr.Item("FranY_Blt_nf"), Integer)
                            Case "FranY_Blt_mf" : CJJPLANdata(rowcnt).FranY.Blt_mf = CType(sdr.Item("FranY_Blt_mf"), Integer)
                            Case "FranY_KubiLen" : CJJPLANdata(rowcnt).FranY.KubiLen = CType(sdr.Item("FranY_KubiLen"), Double)
                            Case "FranY_g1" : CJJPLANdata(rowcnt).FranY.g1 = CType(sdr.Item("FranY_g1"), Double)
                            Case "FranY_g2" : CJJPLANdata(rowcnt).FranY.g2 = CType(sdr.Item("FranY_g2"), Double)
                            Case "FranY_PIT" : CJJPLANdata(rowcnt).FranY.PIT = CType(sdr.Item("FranY_PIT"), Double)
                            Case "FranY_aki" : CJJPLANdata(rowcnt).FranY.Aki = CType(sdr.Item("FranY_aki"), Double)
                            Case "FranY_chidori" : CJJPLANdata(rowcnt).FranY.chidori = CType(sdr.Item("FranY_chidori"), Integer)
                            Case "FranY_pl_Atu1" : CJJPLANdata(rowcnt).FranY.pl_Atu1 = CType(sdr.Item("FranY_pl_Atu1"), Double)
                            Case "FranY_pl_Wid1" : CJJPLANdata(rowcnt).FranY.pl_Wid1 = CType(sdr.Item("FranY_pl_Wid1"), Double)
                            Case "FranY_pl_Len1" : CJJPLANdata(rowcnt).FranY.pl_Len1 = CType(sdr.Item("FranY_pl_Len1"), Double)
                            Case "FranY_pl_Atu2" : CJJPLANdata(rowcnt).FranY.pl_Atu2 = CType(sdr.Item("FranY_pl_Atu2"), Double)
                            Case "FranY_pl_Wid2" : CJJPLANdata(rowcnt).FranY.pl_Wid2 = CType(sdr.Item("FranY_pl_Wid2"), Double)
                            Case "FranY_pl_Len2" : CJJPLANdata(rowcnt).FranY.pl_Len2 = CType(sdr.Item("FranY_pl_Len2"), Double)

                            ' WebY1 and WebY2 follow the same layout as WebX1 and WebX2.
                            Case "WebY1_Blt_mw" : CJJPLANdata(rowcnt).WebY1.Blt_mw = CType(sdr.Item("WebY1_Blt_mw"), Integer)
                            Case "WebY1_Blt_nw" : CJJPLANdata(rowcnt).WebY1.Blt_nw = CType(sdr.Item("WebY1_Blt_nw"), Integer)
                            Case "WebY1_KubiLen" : CJJPLANdata(rowcnt).WebY1.KubiLen = CType(sdr.Item("WebY1_KubiLen"), Double)
                            Case "WebY1_Pc" : CJJPLANdata(rowcnt).WebY1.Pc = CType(sdr.Item("WebY1_Pc"), Double)
                            Case "WebY1_pL" : CJJPLANdata(rowcnt).WebY1.pL = CType(sdr.Item("WebY1_pL"), Double)
                            Case "WebY1_Aki" : CJJPLANdata(rowcnt).WebY1.Aki = CType(sdr.Item("WebY1_Aki"), Double)
                            Case "WebY1_Aki0" : CJJPLANdata(rowcnt).WebY1.Aki0 = CType(sdr.Item("WebY1_Aki0"), Double)
                            Case "WebY1_pl_Atu" : CJJPLANdata(rowcnt).WebY1.pl_Atu = CType(sdr.Item("WebY1_pl_Atu"), Double)
                            Case "WebY1_pl_Wid" : CJJPLANdata(rowcnt).WebY1.pl_Wid = CType(sdr.Item("WebY1_pl_Wid"), Double)
                            Case "WebY1_pl_Len" : CJJPLANdata(rowcnt).WebY1.pl_Len = CType(sdr.Item("WebY1_pl_Len"), Double)

                            Case "WebY2_Blt_mw" : CJJPLANdata(rowcnt).WebY2.Blt_mw = CType(sdr.Item("WebY2_Blt_mw"), Integer)
                            Case "WebY2_Blt_nw" : CJJPLANdata(rowcnt).WebY2.Blt_nw = CType(sdr.Item("WebY2_Blt_nw"), Integer)
                            Case "WebY2_KubiLen" : CJJPLANdata(rowcnt).WebY2.KubiLen = CType(sdr.Item("WebY2_KubiLen"), Double)
                            Case "WebY2_Pc" : CJJPLANdata(rowcnt).WebY2.Pc = CType(sdr.Item("WebY2_Pc"), Double)
                            Case "WebY2_pL" : CJJPLANdata(rowcnt).WebY2.pL = CType(sdr.Item("WebY2_pL"), Double)
                            Case "WebY2_Aki" : CJJPLANdata(rowcnt).WebY2.Aki = CType(sdr.Item("WebY2_Aki"), Double)
                            Case "WebY2_Aki0" : CJJPLANdata(rowcnt).WebY2.Aki0 = CType(sdr.Item("WebY2_Aki0"), Double)
                            Case "WebY2_pl_Atu" : CJJPLANdata(rowcnt).WebY2.pl_Atu = CType(sdr.Item("WebY2_pl_Atu"), Double)
                            Case "WebY2_pl_Wid" : CJJPLANdata(rowcnt).WebY2.pl_Wid = CType(sdr.Item("WebY2_pl_Wid"), Double)
                            Case "WebY2_pl_Len" : CJJPLANdata(rowcnt).WebY2.pl_Len = CType(sdr.Item("WebY2_pl_Len"), Double)
                            Case "h34yL" : CJJPLANdata(rowcnt).h34yL = CType(sdr.Item("h34yL"), Integer)
                            Case "h34yR" : CJJPLANdata(rowcnt).h34yR = CType(sdr.Item("h34yR"), Integer)
                            ' Boolean columns go through CType to Boolean, so any nonzero stored
                            ' integer reads as True and 0 as False.
                            Case "CalFlag" : CJJPLANdata(rowcnt).CalFlag = CType(sdr.Item("CalFlag"), Boolean)
                            Case "H97Flag" : CJJPLANdata(rowcnt).H97Flag = CType(sdr.Item("H97Flag"), Integer)
                            Case "MrituHosei" : CJJPLANdata(rowcnt).MrituHosei = CType(sdr.Item("MrituHosei"), Double)
                            Case "AlfaJ" : CJJPLANdata(rowcnt).AlfaJ = CType(sdr.Item("AlfaJ"), Double)
                            Case "Hantei" : CJJPLANdata(rowcnt).Hantei = CType(sdr.Item("Hantei"), Boolean)
                            Case "CalFlagX" : CJJPLANdata(rowcnt).CalFlagX = CType(sdr.Item("CalFlagX"), Boolean)
                            Case "CalFlagY" : CJJPLANdata(rowcnt).CalFlagY = CType(sdr.Item("CalFlagY"), Boolean)
                            ' The X and Y variants of the flags and correction values are separate
                            ' columns read independently of the unsuffixed CalFlag, H97Flag,
                            ' MrituHosei, AlfaJ and Hantei above; nothing here derives one from
                            ' another.
                            Case "H97FlagX" : CJJPLANdata(rowcnt).H97FlagX = CType(sdr.Item("H97FlagX"), Integer)
                            Case "H97FlagY" : CJJPLANdata(rowcnt).H97FlagY = CType(sdr.Item("H97FlagY"), Integer)
                            Case "MrituHoseiX" : CJJPLANdata(rowcnt).MrituHoseiX = CType(sdr.Item("MrituHoseiX"), Double)
                            Case "MrituHoseiY" : CJJPLANdata(rowcnt).MrituHoseiY = CType(sdr.Item("MrituHoseiY"), Double)
                            Case "AlfaJX" : CJJPLANdata(rowcnt).AlfaJX = CType(sdr.Item("AlfaJX"), Double)
                            Case "AlfaJY" : CJJPLANdata(rowcnt).AlfaJY = CType(sdr.Item("AlfaJY"), Double)
                            Case "HanteiX" : CJJPLANdata(rowcnt).HanteiX = CType(sdr.Item("HanteiX"), Boolean)
                            Case "HanteiY" : CJJPLANdata(rowcnt).HanteiY = CType(sdr.Item("HanteiY"), Boolean)
                            Case "ActiveFlag" : CJJPLANdata(rowcnt).ActiveFlag = CType(sdr.Item("ActiveFlag"), Integer)
                            Case "JCFugo" : CJJPLANdata(rowcnt).JCFugo = CType(sdr.Item("JCFugo"), String)

                        End Select
                    End If
                Next i

                'NEXTレコード（ロウ）へ
                rowcnt += 1
            Loop

            ' rowcnt is still 1 only if the loop exited before storing any row. This flags the
            ' case where the count was positive but the query returned nothing, unlike the early
            ' return above, which reports 0.
            If rowcnt < 2 Then
                errFlg = 10000 'データーなし
            End If

            ' Closing the reader inside the Try releases it before the connection is closed
            ' further down.
            sdr.Close()
        Catch exSQ As SQLite.SQLiteException
            ' The SQLite error code is returned as-is, and _lastErrorMessage is not updated on
            ' this path, so callers must not rely on that message after an SQLiteException.
            errFlg = exSQ.ErrorCode
        Catch ex As Exception
            ' Any other failure, such as a conversion error or an index past Ncnt, keeps its
            ' message for the caller and is reported with the same 10000 code used for an empty
            ' result.
            _lastErrorMessage = ex.Message
            errFlg = 10000
        Finally
            ' Runs after either Catch, so a reader left open by an exception is still closed
            ' before the connection is released.
            If sdr IsNot Nothing AndAlso Not sdr.IsClosed Then sdr.Close()
        End Try

        ' This method only ever clears _succeeded; it does not set it back to True on success, so
        ' its value after a clean read depends on earlier calls.
        If errFlg <> 0 Then _succeeded = False
        ' The connection is closed only after the reader has been closed in the Try or Finally,
        ' and only when this method opened it.
        If AutoAccess Then Close()

        ' Slots already filled before an error stay in the array; the caller should check the
        ' return value before trusting the contents.
        Return errFlg
    End Function
End Class
End Namespace
