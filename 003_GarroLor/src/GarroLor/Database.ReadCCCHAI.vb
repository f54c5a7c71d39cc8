' Loads rows of the CCCHAI table into a caller-supplied array of CCCHAIxStructure, one row per
' element starting at index 1. ReadCCCHAI runs a SQL statement through a SQLiteDataReader on the
' shared _command and copies each non-null column into the field that matches its column name. It
' sizes the array from GetRecordNumber before reading and trims it to the rows read afterwards.
' When AutoAccess is set, it opens the connection first and closes it on both return paths.
' Failures are reported through the integer result and _succeeded, and also through
' _lastErrorMessage for exceptions that are not SQLiteException.
Imports System.Data.SQLite
Imports GarroLor.FileFormat

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' テーブルからデータを読込む(TABLE: CCCHAI)
    ''' </summary>
    ''' <param name="rdata">CCCHAIスキーマのデータ構造体を指定する</param>
    ''' <returns>エラーコード = 0:正常終了</returns>
    Public Function ReadCCCHAI(ByRef rdata() As CCCHAIxStructure, Optional ByVal whereinfo As String = "SELECT * FROM CCCHAI") As Integer
        'SQL文を設定する
        Dim dr As SQLiteDataReader = Nothing
        ' Stays 0 unless a catch block or the empty-result check sets it. Its final value is both
        ' the return value and the trigger for clearing _succeeded.
        Dim errorcode As Integer = 0
        ' Holds the row count of the whole table and is used only to size the array.
        Dim aryCount As Integer
        ' Row cursor. Slot 0 of rdata is never filled, so the first row lands at index 1 and ri
        ' ends one past the last row written.
        Dim ri As Integer
        Dim ci As Integer
        Dim colname As String

        '構造体を定義
        ReDim rdata(0)

        ' Open and GetRecordNumber run outside the Try, so an exception from either reaches the
        ' caller without setting errorcode or _succeeded.
        If Me.AutoAccess Then
            Me.Open()
        End If

        ' The count covers the whole table and ignores whereinfo. The array is sized from this
        ' count and trimmed to the rows read, when there are any. A query returning
        ' more rows than the table count runs past the array bound and ends with &H2710.
        aryCount = Me.GetRecordNumber("CCCHAI", "")
        ' An empty table returns 0, which is success, and leaves rdata holding only the single
        ' element from ReDim rdata(0). A non-empty table whose query returns no rows yields &H2710
        ' instead.
        If aryCount < 1 Then
            If Me.AutoAccess Then
                Me.Close()
            End If

            Return 0
        End If

        ' An upper bound of aryCount gives slots 0 to aryCount. With a count of 5 the array has
        ' six elements, and slots 1 to 5 receive rows.
        ReDim rdata(aryCount)

        ' Each row slot gets a fresh instance before reading, so fields the query leaves out or
        ' returns as NULL keep the values set by New.
        For ri = 1 To aryCount
            rdata(ri) = New CCCHAIxStructure
        Next

        Try
            ' whereinfo is run as the complete command text, so despite its name it must be a full
            ' statement. It may select a subset of columns or a filtered set of rows.
            Me._command.CommandText = whereinfo
            dr = Me._command.ExecuteReader()

            ' The For loop above left ri at aryCount + 1, so it is reset to the first row slot
            ' here.
            ri = 1

            Do
                dr.Read()

                ' With an empty result set this exits on the first pass, leaving ri at 1 so that
                ' the check after the loop reports &H2710.
                If Not dr.HasRows Then
                    Exit Do
                End If

                ' Columns are matched by name, not position. Column order in the statement does
                ' not matter, names not listed below are ignored, and NULL values are skipped.
                For ci = 0 To dr.FieldCount - 1
                    If Not dr.IsDBNull(ci) Then
                        colname = dr.GetName(ci)
                        Select Case colname
                            Case "GID"
                                ' The GID column goes into GroupId.
                                rdata(ri).GroupId = CInt(dr("GID"))
                            ' CInt rounds a REAL value to the nearest integer with ties to even,
                            ' so 2.5 becomes 2. It throws on text that is not numeric or on a
                            ' value outside the Int32 range, and either failure ends in the
                            ' general catch as &H2710.
                            Case "TNodeID"
                                rdata(ri).TNodeID = CInt(dr("TNodeID"))
                            Case "BNodeID"
                                rdata(ri).BNodeID = CInt(dr("BNodeID"))
                            Case "Fugo"
                                rdata(ri).Fugo = CStr(dr("Fugo"))
                            Case "AngleRC"
                                rdata(ri).AngleRC = CDbl(dr("AngleRC"))
                            ' Any non-null X offset also sets YoriRC.XDirection to "C" and copies
                            ' the value into YoriRC. For example, OffsetRC_TX = 12.5 with
                            ' OffsetRC_BX NULL gives TopX 12.5 and XDirection "C", and BottomX
                            ' keeps its constructed value.
                            Case "OffsetRC_TX"
                                rdata(ri).OffsetRC.TX = CDbl(dr("OffsetRC_TX"))
                                rdata(ri).YoriRC.XDirection = "C"
                                rdata(ri).YoriRC.TopX = rdata(ri).OffsetRC.TX
                            ' The Y offsets mirror the X ones: each non-null value sets
                            ' YoriRC.YDirection to "C" and is copied to TopY or BottomY.
                            Case "OffsetRC_TY"
                                rdata(ri).OffsetRC.TY = CDbl(dr("OffsetRC_TY"))
                                rdata(ri).YoriRC.YDirection = "C"
                                rdata(ri).YoriRC.TopY = rdata(ri).OffsetRC.TY
                            ' The Z offsets fill only OffsetRC; nothing in YoriRC is set from
                            ' them.
                            Case "OffsetRC_TZ"
                                rdata(ri).OffsetRC.TZ = CDbl(dr("OffsetRC_TZ"))
                            Case "OffsetRC_BX"
                                rdata(ri).OffsetRC.BX = CDbl(dr("OffsetRC_BX"))
                                rdata(ri).YoriRC.XDirection = "C"
                                rdata(ri).YoriRC.BottomX = rdata(ri).OffsetRC.BX
                            Case "OffsetRC_BY"
                                rdata(ri).OffsetRC.BY = CDbl(dr("OffsetRC_BY"))
                                rdata(ri).YoriRC.YDirection = "C"
                                rdata(ri).YoriRC.BottomY = rdata(ri).OffsetRC.BY
                            Case "OffsetRC_BZ"
                                rdata(ri).OffsetRC.BZ = CDbl(dr("OffsetRC_BZ"))

                            Case "Fks_LW"
                                rdata(ri).Thickness.LW = CDbl(dr("Fks_LW"))
                            Case "Fks_DW"
                                rdata(ri).Thickness.DW = CDbl(dr("Fks_DW"))
                            Case "Fks_RW"
                                rdata(ri).Thickness.RW = CDbl(dr("Fks_RW"))
                            Case "Fks_UW"
                                rdata(ri).Thickness.UW = CDbl(dr("Fks_UW"))
                            Case "Fks_MW"
                                rdata(ri).Thickness.MW = CDbl(dr("Fks_MW"))

                            ' Each TekM and TekS group is read as three columns: KEI as text, NUM
                            ' with CInt and LENG with CDbl.
                            Case "Fks_TekM1_KEI"
                                rdata(ri).Thickness.TekM1.KEI = CStr(dr("Fks_TekM1_KEI"))
                            Case "Fks_TekM1_NUM"
                                rdata(ri).Thickness.TekM1.NUM = CInt(dr("Fks_TekM1_NUM"))
                            Case "Fks_TekM1_LENG"
                                rdata(ri).Thickness.TekM1.LENG = CDbl(dr("Fks_TekM1_LENG"))

                            Case "Fks_TekM2_KEI"
                                rdata(ri).Thickness.TekM2.KEI = CStr(dr("Fks_TekM2_KEI"))
                            Case "Fks_TekM2_NUM"
                                rdata(ri).Thickness.TekM2.NUM = CInt(dr("Fks_TekM2_NUM"))
                            Case "Fks_TekM2_LENG"
                                rdata(ri).Thickness.TekM2.LENG = CDbl(dr("Fks_TekM2_LENG"))

                            Case "Fks_TekM3_KEI"
                                rdata(ri).Thickness.TekM3.KEI = CStr(dr("Fks_TekM3_KEI"))
                            Case "Fks_TekM3_NUM"
                                rdata(ri).Thickness.TekM3.NUM = CInt(dr("Fks_TekM3_NUM"))
                            Case "Fks_TekM3_LENG"
                                rdata(ri).Thickness.TekM3.LENG = CDbl(dr("Fks_TekM3_LENG"))

                            Case "Fks_TekS1_KEI"
                                rdata(ri).Thickness.TekS1.KEI = CStr(dr("Fks_TekS1_KEI"))
                            Case "Fks_TekS1_NUM"
                                rdata(ri).Thickness.TekS1.NUM = CInt(dr("Fks_TekS1_NUM"))
                            Case "Fks_TekS1_LENG"
                                rdata(ri).Thickness.TekS1.LENG = CDbl(dr("Fks_TekS1_LENG"))

                            Case "Fks_TekS2_KEI"
                                rdata(ri).Thickness.TekS2.KEI = CStr(dr("Fks_TekS2_KEI"))
                            Case "Fks_TekS2_NUM"
                                rdata(ri).Thickness.TekS2.NUM = CInt(dr("Fks_TekS2_NUM"))
                            Case "Fks_TekS2_LENG"
                                rdata(ri).Thickness.TekS2.LENG = CDbl(dr("Fks_TekS2_LENG"))

                            Case "Kbr_L"
                                rdata(ri).Kbr.L = CDbl(dr("Kbr_L"))
                            Case "Kbr_D"
                                rdata(ri).Kbr.D = CDbl(dr("Kbr_D"))
                            Case "Kbr_R"
                                rdata(ri).Kbr.R = CDbl(dr("Kbr_R"))
                            Case "Kbr_U"
                                rdata(ri).Kbr.U = CDbl(dr("Kbr_U"))
                            Case "Kbr_M"
                                rdata(ri).Kbr.M = CDbl(dr("Kbr_M"))

                            ' In both the Top and Bottom groups, KEI goes to Kind, EN goes to
                            ' Number, and the eight U, D, L and R columns go to the First and
                            ' Second fields of each direction, all converted with CInt.
                            Case "Teichaku_Top_KEI"
                                rdata(ri).Teichaku.Top.Kind = CInt(dr("Teichaku_Top_KEI"))
                            Case "Teichaku_Top_EN"
                                rdata(ri).Teichaku.Top.Number = CInt(dr("Teichaku_Top_EN"))
                            Case "Teichaku_Top_U1"
                                rdata(ri).Teichaku.Top.UpFirst = CInt(dr("Teichaku_Top_U1"))
                            Case "Teichaku_Top_U2"
                                rdata(ri).Teichaku.Top.UpSecond = CInt(dr("Teichaku_Top_U2"))
                            Case "Teichaku_Top_D1"
                                rdata(ri).Teichaku.Top.DownFirst = CInt(dr("Teichaku_Top_D1"))
                            Case "Teichaku_Top_D2"
                                rdata(ri).Teichaku.Top.DownSecond = CInt(dr("Teichaku_Top_D2"))
                            Case "Teichaku_Top_L1"
                                rdata(ri).Teichaku.Top.LeftFirst = CInt(dr("Teichaku_Top_L1"))
                            Case "Teichaku_Top_L2"
                                rdata(ri).Teichaku.Top.LeftSecond = CInt(dr("Teichaku_Top_L2"))
                            Case "Teichaku_Top_R1"
                                rdata(ri).Teichaku.Top.RightFirst = CInt(dr("Teichaku_Top_R1"))
                            Case "Teichaku_Top_R2"
                                rdata(ri).Teichaku.Top.RightSecond = CInt(dr("Teichaku_Top_R2"))

                            Case "Teichaku_Btm_KEI"
                                rdata(ri).Teichaku.Bottom.Kind = CInt(dr("Teichaku_Btm_KEI"))
                            Case "Teichaku_Btm_EN"
                                rdata(ri).Teichaku.Bottom.Number = CInt(dr("Teichaku_Btm_EN"))
                            Case "Teichaku_Btm_U1"
                                rdata(ri).Teichaku.Bottom.UpFirst = CInt(dr("Teichaku_Btm_U1"))
                            Case "Teichaku_Btm_U2"
                                rdata(ri).Teichaku.Bottom.UpSecond = CInt(dr("Teichaku_Btm_U2"))
                            Case "Teichaku_Btm_D1"
                                rdata(ri).Teichaku.Bottom.DownFirst = CInt(dr("Teichaku_Btm_D1"))
                            Case "Teichaku_Btm_D2"
                                rdata(ri).Teichaku.Bottom.DownSecond = CInt(dr("Teichaku_Btm_D2"))
                            Case "Teichaku_Btm_L1"
                                rdata(ri).Teichaku.Bottom.LeftFirst = CInt(dr("Teichaku_Btm_L1"))
                            Case "Teichaku_Btm_L2"
                                rdata(ri).Teichaku.Bottom.LeftSecond = CInt(dr("Teichaku_Btm_L2"))
                            Case "Teichaku_Btm_R1"
                                rdata(ri).Teichaku.Bottom.RightFirst = CInt(dr("Teichaku_Btm_R1"))
                            Case "Teichaku_Btm_R2"
                                rdata(ri).Teichaku.Bottom.RightSecond = CInt(dr("Teichaku_Btm_R2"))

                            Case "AngleS_X"
                                rdata(ri).AngleS.X = CDbl(dr("AngleS_X"))
                            Case "AngleS_Y"
                                rdata(ri).AngleS.Y = CDbl(dr("AngleS_Y"))

                            Case "Joint_Flag"
                                rdata(ri).Joint.Flag = CInt(dr("Joint_Flag"))
                            Case "Joint_Pos"
                                rdata(ri).Joint.Pos = CDbl(dr("Joint_Pos"))

                            Case "Sigu_T"
                                rdata(ri).Sigu.T = CInt(dr("Sigu_T"))
                            Case "Sigu_B"
                                rdata(ri).Sigu.B = CInt(dr("Sigu_B"))

                            ' Each FugoPos group keeps Flag as text and Xpos and Ypos as Double.
                            Case "FugoPos_FuseU_Flag"
                                rdata(ri).FugoPos.FuseU.Flag = CStr(dr("FugoPos_FuseU_Flag"))
                            Case "FugoPos_FuseU_Xpos"
                                rdata(ri).FugoPos.FuseU.Xpos = CDbl(dr("FugoPos_FuseU_Xpos"))
                            Case "FugoPos_FuseU_Ypos"
                                rdata(ri).FugoPos.FuseU.Ypos = CDbl(dr("FugoPos_FuseU_Ypos"))

                            Case "FugoPos_FuseD_Flag"
                                rdata(ri).FugoPos.FuseD.Flag = CStr(dr("FugoPos_FuseD_Flag"))
                            Case "FugoPos_FuseD_Xpos"
                                rdata(ri).FugoPos.FuseD.Xpos = CDbl(dr("FugoPos_FuseD_Xpos"))
                            Case "FugoPos_FuseD_Ypos"
                                rdata(ri).FugoPos.FuseD.Ypos = CDbl(dr("FugoPos_FuseD_Ypos"))

                            Case "FugoPos_JikuX_Flag"
                                rdata(ri).FugoPos.JikuX.Flag = CStr(dr("FugoPos_JikuX_Flag"))
                            Case "FugoPos_JikuX_Xpos"
                                rdata(ri).FugoPos.JikuX.Xpos = CDbl(dr("FugoPos_JikuX_Xpos"))
                            Case "FugoPos_JikuX_Ypos"
                                rdata(ri).FugoPos.JikuX.Ypos = CDbl(dr("FugoPos_JikuX_Ypos"))

                            Case "FugoPos_JikuY_Flag"
                                rdata(ri).FugoPos.JikuY.Flag = CStr(dr("FugoPos_JikuY_Flag"))
                            Case "FugoPos_JikuY_Xpos"
                                rdata(ri).FugoPos.JikuY.Xpos = CDbl(dr("FugoPos_JikuY_Xpos"))
                            Case "FugoPos_JikuY_Ypos"
                                rdata(ri).FugoPos.JikuY.Ypos = CDbl(dr("FugoPos_JikuY_Ypos"))

                            Case "GUID" 'GUID
                                rdata(ri).GUID = CStr(dr("GUID"))

                            Case "AutoFlagT"
                                rdata(ri).AutoFlagT = CInt(dr("AutoFlagT"))
                            Case "AutoFlagB"
                                rdata(ri).AutoFlagB = CInt(dr("AutoFlagB"))

                        End Select
                    End If
                Next ci

                ' ri advances after every row, however many of its columns were non-null, so a row
                ' of all NULLs still takes a slot.
                ri = ri + 1
            Loop
            ' A value of ri below 2 means no row was copied.
            If ri < 2 Then
                errorcode = &H2710
            Else
                ' Trims the array so its upper bound is the last row written, and Preserve keeps
                ' the filled rows. If the table count is 5 and three rows were read, ri is 4 and
                ' rdata is cut to indices 0 to 3.
                ReDim Preserve rdata(ri - 1)
            End If

            ' Closes the reader on the normal path; the Finally block covers the case where an
            ' exception skips this line.
            dr.Close()

        Catch ex1 As SQLiteException
            ' A SQLite failure returns the provider's error code unchanged and leaves
            ' _lastErrorMessage as it was.
            errorcode = ex1.ErrorCode
        Catch ex As Exception
            ' Any other exception, including cast and overflow failures and an index past the
            ' array bound, keeps its message and maps to &H2710.
            _lastErrorMessage = ex.Message
            errorcode = &H2710
        Finally
            ' Closes the reader only when an exception skipped the Close inside the Try.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
        End Try
        ' This method only ever clears _succeeded and never sets it back to True, so an earlier
        ' failure stays recorded.
        If errorcode <> 0 Then
            _succeeded = False
        End If
        ' Mirrors the Open at the top. The connection is closed here after both success and caught
        ' errors.
        If Me.AutoAccess Then
            Me.Close()
        End If

        ' Returns 0 on success; &H2710 for a query that produced no rows or for an exception that
        ' is not SQLiteException; otherwise the SQLite error code.
        Return errorcode
    End Function

End Class
End Namespace
