' Reads rows of the FCCHAI table from SQLite into a 1-based array of FCCHAIxStructure records,
' matching each result column by name to a field or nested field of the record. ReadFCCHAI first
' sizes the array from GetRecordNumber's count for the table, then runs the query text it is given
' and fills one record per row. When AutoAccess is set, the connection is opened before the count
' and closed on every path out. The Integer result is 0 on success, an SQLite error code, or
' 10000. A nonzero result also clears _succeeded.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4.CLib4

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' FCCHAIテーブル読込
    ''' </summary>
    ''' <param name="rdatas">読込データ</param>
    Public Function ReadFCCHAI(ByRef rdatas() As FileFormat.FCCHAIxStructure, Optional ByVal whereinfo As String = "SELECT * FROM FCCHAI") As Integer
        ' rc stays 0 unless a row-less result or an exception sets it; that value becomes the
        ' function result.
        Dim rc As Integer = 0
        Dim i As Integer
        ' Starts the output as a single unused element, so callers get a non-Nothing array even on
        ' the early return.
        ReDim rdatas(0)

        If AutoAccess Then Open()

        ' The count covers the whole FCCHAI table with no condition, regardless of any filter in
        ' whereinfo.
        Dim rn As Integer = GetRecordNumber("FCCHAI", "")

        ' An empty table returns 0, the same code as a successful read, so callers must check the
        ' array length to tell the two apart.
        If rn < 1 Then
            If AutoAccess Then Close()
            ReadFCCHAI = 0
            Exit Function
        End If
        ' ReDim takes an upper bound, so a count of 3 gives indices 0 to 3; index 0 is left empty
        ' and records live at 1 to rn.
        ReDim rdatas(rn)
        ' Each slot gets a fresh instance, so columns that are NULL or missing from the query keep
        ' the defaults of the new record.
        For i = 1 To rn
            rdatas(i) = New FileFormat.FCCHAIxStructure
        Next


        Try
            ' The whole statement is taken from whereinfo, not just a WHERE clause; callers may
            ' select fewer columns or filter rows, and the column-name switch fills only what
            ' comes back.
            _command.CommandText = whereinfo
            Dim dr As SQLiteDataReader = _command.ExecuteReader()

            'FCCHAIレコード毎にループ
            rn = 1
            ' rn is reused from here on as the 1-based index of the record being filled, no longer
            ' as the table count.
            Do
                dr.Read()
                ' The loop is left once HasRows reports no rows.
                If Not dr.HasRows Then
                    Exit Do
                End If
                For i = 0 To dr.FieldCount - 1
                    ' NULL columns are skipped before the switch, so a NULL leaves the field at
                    ' its default rather than raising a conversion error.
                    If dr.IsDBNull(i) Then Continue For
                    ' Fields are matched by column name, not position, so column order in the
                    ' query does not matter.
                    Dim sname As String = dr.GetName(i)

                    ' Names not listed here fall through with no Case Else and are ignored.
                    ' Assignments rely on Option Strict Off for implicit conversion from the
                    ' reader's Object values.
                    Select Case sname
                        Case "GID"
                            rdatas(rn).GID = dr("GID")
                        Case "NodeID"
                            rdatas(rn).NodeID = dr("NodeID")

                        '-----------------------------------------------------------------
                        Case "Fugo"
                            rdatas(rn).Fugo = dr("Fugo")
                        Case "Angle"
                            rdatas(rn).Angle = dr("Angle")

                        '-----------------------------------------------------------------
                        Case "Level_KKAI"
                            ' Underscored column names map onto nested members, such as Level_KKAI
                            ' onto Level.KKAI.
                            rdatas(rn).Level.KKAI = dr("Level_KKAI")
                        Case "Level_KLVL"
                            rdatas(rn).Level.KLVL = dr("Level_KLVL")
                        Case "Level_KLVL2"
                            rdatas(rn).Level.KLVL2 = dr("Level_KLVL2")

                        '-----------------------------------------------------------------
                        Case "Offset_X"
                            ' A non-NULL Offset_X also sets Yori.Fx to "C" and copies the same
                            ' value into Yori.X. When Offset_X is NULL the earlier skip leaves
                            ' Yori at its defaults.
                            rdatas(rn).Offset.X = dr("Offset_X")
                            rdatas(rn).Yori.Fx = "C"
                            rdatas(rn).Yori.X = rdatas(rn).Offset.X
                        Case "Offset_Y"
                            ' Same pairing for Y: a read Offset_Y sets Yori.Fy to "C" and copies
                            ' the value into Yori.Y.
                            rdatas(rn).Offset.Y = dr("Offset_Y")
                            rdatas(rn).Yori.Fy = "C"
                            rdatas(rn).Yori.Y = rdatas(rn).Offset.Y

                        '-----------------------------------------------------------------
                        Case "Fks_LW"
                            ' The Fks_ columns fill the Thickness member, whose name differs from
                            ' the column prefix.
                            rdatas(rn).Thickness.LW = dr("Fks_LW")
                        Case "Fks_DW"
                            rdatas(rn).Thickness.DW = dr("Fks_DW")
                        Case "Fks_RW"
                            rdatas(rn).Thickness.RW = dr("Fks_RW")
                        Case "Fks_UW"
                            rdatas(rn).Thickness.UW = dr("Fks_UW")
                        Case "Fks_MW"
                            rdatas(rn).Thickness.MW = dr("Fks_MW")

                        '-----------------------------------------------------------------
                        Case "Fks_TekM1_KEI"
                            ' The TekM1 to TekM3 and TekS1 to TekS2 groups each take KEI, NUM and
                            ' LENG from columns named by group and suffix.
                            rdatas(rn).Thickness.TekM1.KEI = dr("Fks_TekM1_KEI")
                        Case "Fks_TekM1_NUM"
                            rdatas(rn).Thickness.TekM1.NUM = dr("Fks_TekM1_NUM")
                        Case "Fks_TekM1_LENG"
                            rdatas(rn).Thickness.TekM1.LENG = dr("Fks_TekM1_LENG")
                        Case "Fks_TekM2_KEI"
                            rdatas(rn).Thickness.TekM2.KEI = dr("Fks_TekM2_KEI")
                        Case "Fks_TekM2_NUM"
                            rdatas(rn).Thickness.TekM2.NUM = dr("Fks_TekM2_NUM")
                        Case "Fks_TekM2_LENG"
                            rdatas(rn).Thickness.TekM2.LENG = dr("Fks_TekM2_LENG")
                        Case "Fks_TekM3_KEI"
                            rdatas(rn).Thickness.TekM3.KEI = dr("Fks_TekM3_KEI")
                        Case "Fks_TekM3_NUM"
                            rdatas(rn).Thickness.TekM3.NUM = dr("Fks_TekM3_NUM")
                        Case "Fks_TekM3_LENG"
                            rdatas(rn).Thickness.TekM3.LENG = dr("Fks_TekM3_LENG")

                        '-----------------------------------------------------------------
                        Case "Fks_TekS1_KEI"
                            rdatas(rn).Thickness.TekS1.KEI = dr("Fks_TekS1_KEI")
                        Case "Fks_TekS1_NUM"
                            rdatas(rn).Thickness.TekS1.NUM = dr("Fks_TekS1_NUM")
                        Case "Fks_TekS1_LENG"
                            rdatas(rn).Thickness.TekS1.LENG = dr("Fks_TekS1_LENG")
                        Case "Fks_TekS2_KEI"
                            rdatas(rn).Thickness.TekS2.KEI = dr("Fks_TekS2_KEI")
                        Case "Fks_TekS2_NUM"
                            rdatas(rn).Thickness.TekS2.NUM = dr("Fks_TekS2_NUM")
                        Case "Fks_TekS2_LENG"
                            rdatas(rn).Thickness.TekS2.LENG = dr("Fks_TekS2_LENG")

                        '-----------------------------------------------------------------
                        Case "Teichaku_Top_KEI"
                            ' The Top and Btm groups of Teichaku take the same ten suffixes, KEI,
                            ' EN, U1, U2, D1, D2, L1, L2, R1 and R2.
                            rdatas(rn).Teichaku.Top.KEI = dr("Teichaku_Top_KEI")
                        Case "Teichaku_Top_EN"
                            rdatas(rn).Teichaku.Top.EN = dr("Teichaku_Top_EN")
                        Case "Teichaku_Top_U1"
                            rdatas(rn).Teichaku.Top.U1 = dr("Teichaku_Top_U1")
                        Case "Teichaku_Top_U2"
                            rdatas(rn).Teichaku.Top.U2 = dr("Teichaku_Top_U2")
                        Case "Teichaku_Top_D1"
                            rdatas(rn).Teichaku.Top.D1 = dr("Teichaku_Top_D1")
                        Case "Teichaku_Top_D2"
                            rdatas(rn).Teichaku.Top.D2 = dr("Teichaku_Top_D2")
                        Case "Teichaku_Top_L1"
                            rdatas(rn).Teichaku.Top.L1 = dr("Teichaku_Top_L1")
                        Case "Teichaku_Top_L2"
                            rdatas(rn).Teichaku.Top.L2 = dr("Teichaku_Top_L2")
                        Case "Teichaku_Top_R1"
                            rdatas(rn).Teichaku.Top.R1 = dr("Teichaku_Top_R1")
                        Case "Teichaku_Top_R2"
                            rdatas(rn).Teichaku.Top.R2 = dr("Teichaku_Top_R2")

                        '-----------------------------------------------------------------
                        Case "Teichaku_Btm_KEI"
                            rdatas(rn).Teichaku.Btm.KEI = dr("Teichaku_Btm_KEI")
                        Case "Teichaku_Btm_EN"
                            rdatas(rn).Teichaku.Btm.EN = dr("Teichaku_Btm_EN")
                        Case "Teichaku_Btm_U1"
                            rdatas(rn).Teichaku.Btm.U1 = dr("Teichaku_Btm_U1")
                        Case "Teichaku_Btm_U2"
                            rdatas(rn).Teichaku.Btm.U2 = dr("Teichaku_Btm_U2")
                        Case "Teichaku_Btm_D1"
                            rdatas(rn).Teichaku.Btm.D1 = dr("Teichaku_Btm_D1")
                        Case "Teichaku_Btm_D2"
                            rdatas(rn).Teichaku.Btm.D2 = dr("Teichaku_Btm_D2")
                        Case "Teichaku_Btm_L1"
                            rdatas(rn).Teichaku.Btm.L1 = dr("Teichaku_Btm_L1")
                        Case "Teichaku_Btm_L2"
                            rdatas(rn).Teichaku.Btm.L2 = dr("Teichaku_Btm_L2")
                        Case "Teichaku_Btm_R1"
                            rdatas(rn).Teichaku.Btm.R1 = dr("Teichaku_Btm_R1")
                        Case "Teichaku_Btm_R2"
                            rdatas(rn).Teichaku.Btm.R2 = dr("Teichaku_Btm_R2")

                        '-----------------------------------------------------------------
                        Case "Kbr_L"
                            rdatas(rn).Kbr.L = dr("Kbr_L")
                        Case "Kbr_D"
                            rdatas(rn).Kbr.D = dr("Kbr_D")
                        Case "Kbr_R"
                            rdatas(rn).Kbr.R = dr("Kbr_R")
                        Case "Kbr_U"
                            rdatas(rn).Kbr.U = dr("Kbr_U")
                        Case "Kbr_M"
                            rdatas(rn).Kbr.M = dr("Kbr_M")

                        '-----------------------------------------------------------------
                        Case "FugoPos_FuseU_Flag"
                            ' Each FugoPos group, FuseU, FuseD, JikuX and JikuY, takes a Flag and
                            ' an Xpos/Ypos pair.
                            rdatas(rn).FugoPos.FuseU.Flag = dr("FugoPos_FuseU_Flag")
                        Case "FugoPos_FuseU_Xpos"
                            rdatas(rn).FugoPos.FuseU.Xpos = dr("FugoPos_FuseU_Xpos")
                        Case "FugoPos_FuseU_Ypos"
                            rdatas(rn).FugoPos.FuseU.Ypos = dr("FugoPos_FuseU_Ypos")

                        '-----------------------------------------------------------------
                        Case "FugoPos_FuseD_Flag"
                            rdatas(rn).FugoPos.FuseD.Flag = dr("FugoPos_FuseD_Flag")
                        Case "FugoPos_FuseD_Xpos"
                            rdatas(rn).FugoPos.FuseD.Xpos = dr("FugoPos_FuseD_Xpos")
                        Case "FugoPos_FuseD_Ypos"
                            rdatas(rn).FugoPos.FuseD.Ypos = dr("FugoPos_FuseD_Ypos")

                        '-----------------------------------------------------------------
                        Case "FugoPos_JikuX_Flag"
                            rdatas(rn).FugoPos.JikuX.Flag = dr("FugoPos_JikuX_Flag")
                        Case "FugoPos_JikuX_Xpos"
                            rdatas(rn).FugoPos.JikuX.Xpos = dr("FugoPos_JikuX_Xpos")
                        Case "FugoPos_JikuX_Ypos"
                            rdatas(rn).FugoPos.JikuX.Ypos = dr("FugoPos_JikuX_Ypos")

                        '-----------------------------------------------------------------
                        Case "FugoPos_JikuY_Flag"
                            rdatas(rn).FugoPos.JikuY.Flag = dr("FugoPos_JikuY_Flag")
                        Case "FugoPos_JikuY_Xpos"
                            rdatas(rn).FugoPos.JikuY.Xpos = dr("FugoPos_JikuY_Xpos")
                        Case "FugoPos_JikuY_Ypos"
                            rdatas(rn).FugoPos.JikuY.Ypos = dr("FugoPos_JikuY_Ypos")

                        '-----------------------------------------------------------------
                        Case "GUID"
                            rdatas(rn).GUID = dr("GUID")

                            '-----------------------------------------------------------------
                        Case "AutoFlagB"
                            rdatas(rn).AutoFlagB = dr("AutoFlagB")
                    End Select
                Next
                ' Moves to the next record slot after all columns of the current row are handled.
                rn += 1
            Loop
            dr.Close()
            ' rn starts at 1 and grows once per row, so a value below 2 means no row was read, and
            ' that is reported as 10000. For example, 3 rows leave rn at 4.
            If rn < 2 Then rc = 10000

        Catch ex As SQLiteException
            ' An SQLite failure returns its own error code and leaves _lastErrorMessage unchanged.
            rc = ex.ErrorCode
        Catch ex As Exception
            ' Any other exception records its message and returns 10000, the same code as an empty
            ' result.
            _lastErrorMessage = ex.Message
            rc = 10000
        End Try

        ' Under Option Strict Off a nonzero Integer converts to True, so every nonzero code marks
        ' the object as failed. A zero code leaves _succeeded unchanged.
        If rc Then _succeeded = False
        ' Closes here only after the reader was closed on the normal path, pairing with the Open
        ' at the start.
        If AutoAccess Then Close()
        ReadFCCHAI = rc
    End Function

End Class
End Namespace
