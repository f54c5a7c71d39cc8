' Loads rows of the GGGHAI table, or of any query the caller passes in, into a 1-based array of
' FileFormat.GGGHAIxStructure using the Database class's shared SQLite command. The method first
' counts the table to preallocate slots, then runs the query. It copies each non-null column into
' the matching structure field by column name, sets two derived YoriRC values per row and trims
' the array to the rows actually read. The connection is opened and closed around the whole call
' only when AutoAccess is True. Errors become an integer result and clear the class's success flag
' instead of propagating.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Returns 0 when the table is empty or rows were loaded, 10000 when the query yielded no rows
    ''' or a non-SQLite exception occurred, and the SQLite error code otherwise. whereinfo is run as
    ''' the entire command text, not appended as a clause, so it must be a complete SELECT. rdatas
    ''' is always replaced; index 0 is never filled, and loaded records sit at 1 through UBound.
    ''' </summary>
    Public Function ReadGGGHAI(ByRef rdatas() As FileFormat.GGGHAIxStructure, Optional ByVal whereinfo As String = "SELECT * FROM GGGHAI") As Integer
        ' Holds the 1-based slot for the row being read; after the loop it is one past the last
        ' filled slot.
        Dim cnt_r As Integer
        ' Stays 0 unless the no-row check or a catch block sets it.
        Dim result As Integer = 0
        Dim i As Integer
        Dim reccnt As Integer
        Dim sqlColName As String
        ' Declared outside the Try so the Finally block can still close it after a failure.
        Dim sqlValue As SQLiteDataReader = Nothing

        ' Gives the caller a valid one-element array even on the early empty-table return.
        ReDim rdatas(0)

        ' With AutoAccess off, the method neither opens nor closes and relies on the connection
        ' state the caller set up.
        If Me.AutoAccess = True Then Call Me.Open()
        '레코드 수 확인.
        reccnt = Me.GetRecordNumber("GGGHAI", "")
        ' The count covers the whole table with an empty condition, not whereinfo, so it is only a
        ' sizing hint; a filtered query may return fewer rows, and the array is trimmed later.
        If reccnt < 1 Then
            ' This early exit skips the _succeeded update, so an empty table counts as success
            ' with result 0.
            If Me.AutoAccess = True Then Call Me.Close()
            Return 0
        End If

        '데이터가 있을때 객체공간 Redim
        ReDim rdatas(reccnt)

        ' Preallocates every slot so the field assignments in the loop never hit an unset element;
        ' for example, reccnt = 3 gives slots 0..3 with 1..3 created.
        For i = 1 To reccnt
            rdatas(i) = New FileFormat.GGGHAIxStructure()
        Next


        Try
            ' _command is shared instance state, so this call overwrites whatever CommandText it
            ' held.
            _command.CommandText = whereinfo
            ' Running the reader inside the Try means a malformed whereinfo comes back as a SQLite
            ' error code rather than an exception to the caller.
            sqlValue = _command.ExecuteReader
            ' Starts at slot 1 to keep the 1-based layout that the preallocation used.
            cnt_r = 1
            Do
                ' Each pass of the loop reads one row and fills slot cnt_r from it.
                sqlValue.Read()
                If sqlValue.HasRows = False Then Exit Do
                ' Handles a query that returns more rows than the count predicted by growing the
                ' array one slot per extra row; with reccnt = 3, the fourth row makes cnt_r 4, so
                ' the array grows to 0..4 and slot 4 gets a new instance.
                If cnt_r > UBound(rdatas) Then
                    ReDim Preserve rdatas(cnt_r)
                    rdatas(cnt_r) = New FileFormat.GGGHAIxStructure()
                End If
                ' Columns are matched by name rather than position, so the query's column order
                ' does not matter, and a SELECT listing only some columns fills just those fields.
                For i = 0 To sqlValue.FieldCount - 1
                    ' Null columns are skipped and the field keeps whatever value the constructor
                    ' gave it, so a NULL never reaches a typed field.
                    If sqlValue.IsDBNull(i) = False Then
                        sqlColName = sqlValue.GetName(i)
                        ' Columns not named in any Case are ignored. Conversion relies on Option
                        ' Strict Off: Item returns Object, and each assignment is converted at run
                        ' time to the field's type, so a value that cannot convert throws and is
                        ' reported through the generic catch as 10000.
                        Select Case sqlColName
                            Case "GID"
                                ' Several column names differ from their field names: GID maps to
                                ' GroupId, Ho to Correction, Fks_ to Thickness, Kbr_ to Cover,
                                ' and OsaeS to SideHold.
                                rdatas(cnt_r).GroupId = sqlValue.Item("GID")
                            Case "SNodeID"
                                rdatas(cnt_r).SNodeID = sqlValue.Item("SNodeID")
                            Case "ENodeID"
                                rdatas(cnt_r).ENodeID = sqlValue.Item("ENodeID")
                            Case "Ho"
                                rdatas(cnt_r).Correction = sqlValue.Item("Ho")
                            Case "Fugo"
                                rdatas(cnt_r).Fugo = sqlValue.Item("Fugo")
                            Case "ATT_Flag"
                                ' Underscore-separated column names map to nested members, here
                                ' the ATT sub-structure's Flag; the same pattern is used for the
                                ' start/end, offset and cutoff groups that follow.
                                rdatas(cnt_r).ATT.Flag = sqlValue.Item("ATT_Flag")
                            Case "ATT_HVID"
                                rdatas(cnt_r).ATT.HVID = sqlValue.Item("ATT_HVID")
                            Case "SUIHEIRC_S"
                                rdatas(cnt_r).RcSlope.S = sqlValue.Item("SUIHEIRC_S")
                            Case "SUIHEIRC_E"
                                rdatas(cnt_r).RcSlope.E = sqlValue.Item("SUIHEIRC_E")
                            Case "DeLengRC"
                                rdatas(cnt_r).DeLengRC = sqlValue.Item("DeLengRC")
                            Case "OffsetRC_SX"
                                rdatas(cnt_r).OffsetRC.SX = sqlValue.Item("OffsetRC_SX")
                            Case "OffsetRC_SY"
                                rdatas(cnt_r).OffsetRC.SY = sqlValue.Item("OffsetRC_SY")
                            Case "OffsetRC_SZ"
                                rdatas(cnt_r).OffsetRC.SZ = sqlValue.Item("OffsetRC_SZ")
                            Case "OffsetRC_EX"
                                rdatas(cnt_r).OffsetRC.EX = sqlValue.Item("OffsetRC_EX")
                            Case "OffsetRC_EY"
                                rdatas(cnt_r).OffsetRC.EY = sqlValue.Item("OffsetRC_EY")
                            Case "OffsetRC_EZ"
                                rdatas(cnt_r).OffsetRC.EZ = sqlValue.Item("OffsetRC_EZ")
                            Case "Cutoff_S"
                                rdatas(cnt_r).Cutoff.S = sqlValue.Item("Cutoff_S")
                            Case "Cutoff_E"
                                rdatas(cnt_r).Cutoff.E = sqlValue.Item("Cutoff_E")
                            Case "OutIn_S"
                                rdatas(cnt_r).OutIn.S = sqlValue.Item("OutIn_S")
                            Case "OutIn_E"
                                rdatas(cnt_r).OutIn.E = sqlValue.Item("OutIn_E")

                            Case "Fks_LW"
                                ' All Fks_ columns land inside the Thickness member, and the
                                ' Fks_TekXX_ groups go one level deeper into its TekM1 to TekH
                                ' sub-records.
                                rdatas(cnt_r).Thickness.LW = sqlValue.Item("Fks_LW")
                            Case "Fks_DW"
                                rdatas(cnt_r).Thickness.DW = sqlValue.Item("Fks_DW")
                            Case "Fks_RW"
                                rdatas(cnt_r).Thickness.RW = sqlValue.Item("Fks_RW")
                            Case "Fks_UW"
                                rdatas(cnt_r).Thickness.UW = sqlValue.Item("Fks_UW")

                            Case "Fks_TekM1_KEI"
                                rdatas(cnt_r).Thickness.TekM1.KEI = sqlValue.Item("Fks_TekM1_KEI")
                            Case "Fks_TekM1_NUM"
                                rdatas(cnt_r).Thickness.TekM1.NUM = sqlValue.Item("Fks_TekM1_NUM")
                            Case "Fks_TekM1_LENG"
                                rdatas(cnt_r).Thickness.TekM1.LENG = sqlValue.Item("Fks_TekM1_LENG")
                            Case "Fks_TekM2_KEI"
                                rdatas(cnt_r).Thickness.TekM2.KEI = sqlValue.Item("Fks_TekM2_KEI")
                            Case "Fks_TekM2_NUM"
                                rdatas(cnt_r).Thickness.TekM2.NUM = sqlValue.Item("Fks_TekM2_NUM")
                            Case "Fks_TekM2_LENG"
                                rdatas(cnt_r).Thickness.TekM2.LENG = sqlValue.Item("Fks_TekM2_LENG")
                            Case "Fks_TekM3_KEI"
                                rdatas(cnt_r).Thickness.TekM3.KEI = sqlValue.Item("Fks_TekM3_KEI")
                            Case "Fks_TekM3_NUM"
                                rdatas(cnt_r).Thickness.TekM3.NUM = sqlValue.Item("Fks_TekM3_NUM")
                            Case "Fks_TekM3_LENG"
                                rdatas(cnt_r).Thickness.TekM3.LENG = sqlValue.Item("Fks_TekM3_LENG")
                            Case "Fks_TekS1_KEI"
                                rdatas(cnt_r).Thickness.TekS1.KEI = sqlValue.Item("Fks_TekS1_KEI")
                            Case "Fks_TekS1_NUM"
                                rdatas(cnt_r).Thickness.TekS1.NUM = sqlValue.Item("Fks_TekS1_NUM")
                            Case "Fks_TekS1_LENG"
                                rdatas(cnt_r).Thickness.TekS1.LENG = sqlValue.Item("Fks_TekS1_LENG")
                            Case "Fks_TekS2_KEI"
                                rdatas(cnt_r).Thickness.TekS2.KEI = sqlValue.Item("Fks_TekS2_KEI")
                            Case "Fks_TekS2_NUM"
                                rdatas(cnt_r).Thickness.TekS2.NUM = sqlValue.Item("Fks_TekS2_NUM")
                            Case "Fks_TekS2_LENG"
                                rdatas(cnt_r).Thickness.TekS2.LENG = sqlValue.Item("Fks_TekS2_LENG")
                            Case "Fks_TekH_KEI"
                                rdatas(cnt_r).Thickness.TekH.KEI = sqlValue.Item("Fks_TekH_KEI")
                            Case "Fks_TekH_NUM"
                                rdatas(cnt_r).Thickness.TekH.NUM = sqlValue.Item("Fks_TekH_NUM")
                            Case "Fks_TekH_LENG"
                                rdatas(cnt_r).Thickness.TekH.LENG = sqlValue.Item("Fks_TekH_LENG")

                            Case "Kbr_L"
                                ' The Kbr_ columns are stored in the record's Kbr member, one
                                ' field per side letter.
                                rdatas(cnt_r).Kbr.L = sqlValue.Item("Kbr_L")
                            Case "Kbr_D"
                                rdatas(cnt_r).Kbr.D = sqlValue.Item("Kbr_D")
                            Case "Kbr_R"
                                rdatas(cnt_r).Kbr.R = sqlValue.Item("Kbr_R")
                            Case "Kbr_U"
                                rdatas(cnt_r).Kbr.U = sqlValue.Item("Kbr_U")

                            Case "Teichaku_St_Flag"
                                ' Teichaku columns are split into the St and En sub-records
                                ' according to the middle part of the column name.
                                rdatas(cnt_r).Teichaku.St.Flag = sqlValue.Item("Teichaku_St_Flag")
                            Case "Teichaku_En_Flag"
                                rdatas(cnt_r).Teichaku.En.Flag = sqlValue.Item("Teichaku_En_Flag")
                            Case "Teichaku_St_KEI"
                                rdatas(cnt_r).Teichaku.St.KEI = sqlValue.Item("Teichaku_St_KEI")
                            Case "Teichaku_St_U1"
                                rdatas(cnt_r).Teichaku.St.U1 = sqlValue.Item("Teichaku_St_U1")
                            Case "Teichaku_St_U2"
                                rdatas(cnt_r).Teichaku.St.U2 = sqlValue.Item("Teichaku_St_U2")
                            Case "Teichaku_St_U3"
                                rdatas(cnt_r).Teichaku.St.U3 = sqlValue.Item("Teichaku_St_U3")
                            Case "Teichaku_St_D1"
                                rdatas(cnt_r).Teichaku.St.D1 = sqlValue.Item("Teichaku_St_D1")
                            Case "Teichaku_St_D2"
                                rdatas(cnt_r).Teichaku.St.D2 = sqlValue.Item("Teichaku_St_D2")
                            Case "Teichaku_St_D3"
                                rdatas(cnt_r).Teichaku.St.D3 = sqlValue.Item("Teichaku_St_D3")
                            Case "Teichaku_En_KEI"
                                rdatas(cnt_r).Teichaku.En.KEI = sqlValue.Item("Teichaku_En_KEI")
                            Case "Teichaku_En_U1"
                                rdatas(cnt_r).Teichaku.En.U1 = sqlValue.Item("Teichaku_En_U1")
                            Case "Teichaku_En_U2"
                                rdatas(cnt_r).Teichaku.En.U2 = sqlValue.Item("Teichaku_En_U2")
                            Case "Teichaku_En_U3"
                                rdatas(cnt_r).Teichaku.En.U3 = sqlValue.Item("Teichaku_En_U3")
                            Case "Teichaku_En_D1"
                                rdatas(cnt_r).Teichaku.En.D1 = sqlValue.Item("Teichaku_En_D1")
                            Case "Teichaku_En_D2"
                                rdatas(cnt_r).Teichaku.En.D2 = sqlValue.Item("Teichaku_En_D2")
                            Case "Teichaku_En_D3"
                                rdatas(cnt_r).Teichaku.En.D3 = sqlValue.Item("Teichaku_En_D3")
                            Case "OsaeS"
                                rdatas(cnt_r).SideHold = sqlValue.Item("OsaeS")

                            Case "SUIHEIS_S"
                                rdatas(cnt_r).SUIHEIS.S = sqlValue.Item("SUIHEIS_S")
                            Case "SUIHEIS_E"
                                rdatas(cnt_r).SUIHEIS.E = sqlValue.Item("SUIHEIS_E")
                            Case "DeLengS"
                                rdatas(cnt_r).DeLengS = sqlValue.Item("DeLengS")


                            Case "Joint_SF"
                                rdatas(cnt_r).Joint.SF = sqlValue.Item("Joint_SF")
                            Case "Joint_SL"
                                rdatas(cnt_r).Joint.SL = sqlValue.Item("Joint_SL")
                            Case "Joint_EF"
                                rdatas(cnt_r).Joint.EF = sqlValue.Item("Joint_EF")
                            Case "Joint_EL"
                                rdatas(cnt_r).Joint.EL = sqlValue.Item("Joint_EL")

                            Case "Sigu_S"
                                rdatas(cnt_r).Sigu.S = sqlValue.Item("Sigu_S")
                            Case "Sigu_E"
                                rdatas(cnt_r).Sigu.E = sqlValue.Item("Sigu_E")

                            Case "FugoPos_FuseU_Flag"
                                ' FugoPos columns fill four sub-records, FuseU, FuseD, JikuX and
                                ' JikuY, each with a Flag, Xpos and Ypos.
                                rdatas(cnt_r).FugoPos.FuseU.Flag = sqlValue.Item("FugoPos_FuseU_Flag")
                            Case "FugoPos_FuseU_Xpos"
                                rdatas(cnt_r).FugoPos.FuseU.Xpos = sqlValue.Item("FugoPos_FuseU_Xpos")
                            Case "FugoPos_FuseU_Ypos"
                                rdatas(cnt_r).FugoPos.FuseU.Ypos = sqlValue.Item("FugoPos_FuseU_Ypos")
                            Case "FugoPos_FuseD_Flag"
                                rdatas(cnt_r).FugoPos.FuseD.Flag = sqlValue.Item("FugoPos_FuseD_Flag")
                            Case "FugoPos_FuseD_Xpos"
                                rdatas(cnt_r).FugoPos.FuseD.Xpos = sqlValue.Item("FugoPos_FuseD_Xpos")
                            Case "FugoPos_FuseD_Ypos"
                                rdatas(cnt_r).FugoPos.FuseD.Ypos = sqlValue.Item("FugoPos_FuseD_Ypos")
                            Case "FugoPos_JikuX_Flag"
                                rdatas(cnt_r).FugoPos.JikuX.Flag = sqlValue.Item("FugoPos_JikuX_Flag")
                            Case "FugoPos_JikuX_Xpos"
                                rdatas(cnt_r).FugoPos.JikuX.Xpos = sqlValue.Item("FugoPos_JikuX_Xpos")
                            Case "FugoPos_JikuX_Ypos"
                                rdatas(cnt_r).FugoPos.JikuX.Ypos = sqlValue.Item("FugoPos_JikuX_Ypos")
                            Case "FugoPos_JikuY_Flag"
                                rdatas(cnt_r).FugoPos.JikuY.Flag = sqlValue.Item("FugoPos_JikuY_Flag")
                            Case "FugoPos_JikuY_Xpos"
                                rdatas(cnt_r).FugoPos.JikuY.Xpos = sqlValue.Item("FugoPos_JikuY_Xpos")
                            Case "FugoPos_JikuY_Ypos"
                                rdatas(cnt_r).FugoPos.JikuY.Ypos = sqlValue.Item("FugoPos_JikuY_Ypos")

                            Case "GUID"
                                ' GUID is the only column converted explicitly; every other column
                                ' uses the implicit late-bound conversion.
                                rdatas(cnt_r).GUID = CType(sqlValue.Item("GUID"), String)

                            Case "AutoFlagS"
                                rdatas(cnt_r).AutoFlagS = sqlValue.Item("AutoFlagS")
                            Case "AutoFlagE"
                                rdatas(cnt_r).AutoFlagE = sqlValue.Item("AutoFlagE")

                            Case "Rebar_NigeS_U1"
                                ' Rebar columns feed the nested sub-records NigeS, NigeE, TopYocho
                                ' and Hara, plus the direct AnchorMinLength field.
                                rdatas(cnt_r).Rebar.NigeS.U1 = sqlValue.Item("Rebar_NigeS_U1")
                            Case "Rebar_NigeS_U2"
                                rdatas(cnt_r).Rebar.NigeS.U2 = sqlValue.Item("Rebar_NigeS_U2")
                            Case "Rebar_NigeS_U3"
                                rdatas(cnt_r).Rebar.NigeS.U3 = sqlValue.Item("Rebar_NigeS_U3")
                            Case "Rebar_NigeS_D1"
                                rdatas(cnt_r).Rebar.NigeS.D1 = sqlValue.Item("Rebar_NigeS_D1")
                            Case "Rebar_NigeS_D2"
                                rdatas(cnt_r).Rebar.NigeS.D2 = sqlValue.Item("Rebar_NigeS_D2")
                            Case "Rebar_NigeS_D3"
                                rdatas(cnt_r).Rebar.NigeS.D3 = sqlValue.Item("Rebar_NigeS_D3")

                            Case "Rebar_NigeE_U1"
                                rdatas(cnt_r).Rebar.NigeE.U1 = sqlValue.Item("Rebar_NigeE_U1")
                            Case "Rebar_NigeE_U2"
                                rdatas(cnt_r).Rebar.NigeE.U2 = sqlValue.Item("Rebar_NigeE_U2")
                            Case "Rebar_NigeE_U3"
                                rdatas(cnt_r).Rebar.NigeE.U3 = sqlValue.Item("Rebar_NigeE_U3")
                            Case "Rebar_NigeE_D1"
                                rdatas(cnt_r).Rebar.NigeE.D1 = sqlValue.Item("Rebar_NigeE_D1")
                            Case "Rebar_NigeE_D2"
                                rdatas(cnt_r).Rebar.NigeE.D2 = sqlValue.Item("Rebar_NigeE_D2")
                            Case "Rebar_NigeE_D3"
                                rdatas(cnt_r).Rebar.NigeE.D3 = sqlValue.Item("Rebar_NigeE_D3")

                            Case "Rebar_TopYocho_Tanbu"
                                rdatas(cnt_r).Rebar.TopYocho.Tanbu = sqlValue.Item("Rebar_TopYocho_Tanbu")
                            Case "Rebar_TopYocho_Chuou"
                                rdatas(cnt_r).Rebar.TopYocho.Chuou = sqlValue.Item("Rebar_TopYocho_Chuou")

                            Case "Rebar_AnchorMinLength"
                                rdatas(cnt_r).Rebar.AnchorMinLength = sqlValue.Item("Rebar_AnchorMinLength")


                            Case "Rebar_Hara_Yocho"
                                rdatas(cnt_r).Rebar.Hara.Yocho = sqlValue.Item("Rebar_Hara_Yocho")
                            Case "Rebar_Hara_MinKEI"
                                rdatas(cnt_r).Rebar.Hara.MinKEI = sqlValue.Item("Rebar_Hara_MinKEI")
                            Case "Rebar_Hara_Teichaku"
                                rdatas(cnt_r).Rebar.Hara.Teichaku = sqlValue.Item("Rebar_Hara_Teichaku")

                        End Select
                    End If

                Next
                '仮置き
                rdatas(cnt_r).YoriRC.T = "C"
                ' YoriRC.S is the mean of the start and end Z offsets; for example, SZ = 100 and
                ' EZ = 50 give 75. Because it runs after the column loop, it uses this row's
                ' values, or the defaults when those columns were null or absent from the query.
                rdatas(cnt_r).YoriRC.S = (rdatas(cnt_r).OffsetRC.SZ + rdatas(cnt_r).OffsetRC.EZ) / 2 '仮!!!


                ' Moves to the next slot only after the current record is complete, so the no-row
                ' check and the trim below can both work from cnt_r.
                cnt_r = cnt_r + 1
            Loop

            ' Closed before the trim so the reader is released on the normal path; the Finally
            ' block acts only when an exception left it open.
            sqlValue.Close()

            ' cnt_r still at 1 means the query produced no rows, even though the table count was
            ' positive, and this is reported as 10000.
            If cnt_r < 2 Then
                result = 10000
            Else
                ' Shrinks the array to the rows actually read; if reccnt = 5 but the query returns
                ' 2 rows, cnt_r is 3 and the array becomes 0..2. On the no-row and error paths,
                ' the array keeps its preallocated or partly grown size.
                ReDim Preserve rdatas(cnt_r - 1)
            End If
        Catch ex As SQLiteException
            ' For SQLite failures only the error code is kept; _lastErrorMessage is set only in
            ' the generic branch below.
            result = ex.ErrorCode
        Catch ex2 As Exception
            ' Stores the message for callers that read the last error, and uses the same 10000
            ' code as the no-row case.
            _lastErrorMessage = ex2.Message
            result = 10000
        Finally
            ' Covers both a reader that was never created because ExecuteReader threw and one
            ' already closed on the normal path.
            If sqlValue IsNot Nothing AndAlso Not sqlValue.IsClosed Then sqlValue.Close()
        End Try
        ' This method only clears _succeeded and never sets it, so a successful call here leaves
        ' the flag as it was.
        If result <> 0 Then _succeeded = False
        ' Runs on every path that gets past the early return, so an AutoAccess connection is
        ' closed even when the query failed.
        If Me.AutoAccess = True Then Call Me.Close()
        Return result
    End Function
End Class

End Namespace
