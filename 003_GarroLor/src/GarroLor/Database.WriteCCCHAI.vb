' Writes an array of CCCHAI records to the SQLite database and can log per-field change history
' before doing so. It also builds the schema for the FCCHAI table. WriteCCCHAI is the entry point.
' When history is requested, it compares each incoming record with the stored row that matches it
' by GID or by its BNodeID/TNodeID pair, then checks JobData.CChai for entries that have no match
' in the incoming set, and passes the collected changes to WriteHISTORYINFO. It then makes sure
' the CCCHAI table exists and inserts every record through the shared _command object with named
' parameters. Record arrays are read from index 1 upward, so slot 0 is never used.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "<<同定>>"

    ''' <summary>
    ''' Builds the CREATE TABLE statement for FCCHAI as one string and runs it on the shared
    ''' _command. Returns True unless running it throws. The column set is not the same as the
    ''' CCCHAI insert below: it has NodeID, Angle, Level_* and Offset_X/Y, and it has no
    ''' TNodeID/BNodeID or OffsetRC columns, so the two tables cannot be swapped.
    ''' </summary>
    Private Function CreateFCCHAITable() As Boolean

        Dim SQLStr As String
        Dim Result As Boolean = True

        ' IF NOT EXISTS makes repeated calls harmless, because an existing FCCHAI table keeps its
        ' rows. GID is the primary key, so two FCCHAI rows cannot share a GID.
        SQLStr = "CREATE TABLE  If Not EXISTS FCCHAI( "
        SQLStr += "GID Integer(8) Primary Key,"
        SQLStr += "NodeID Integer(8) ,"
        SQLStr += "Fugo TEXT(32) ,"
        SQLStr += "Angle REAL ,"
        SQLStr += "Level_KKAI Integer(3) ,"
        SQLStr += "Level_KLVL REAL ,"
        SQLStr += "Level_KLVL2 REAL ,"
        SQLStr += "Offset_X REAL ,"
        SQLStr += "Offset_Y REAL ,"
        SQLStr += "Fks_LW REAL ,"
        SQLStr += "Fks_DW REAL ,"
        SQLStr += "Fks_RW REAL ,"
        SQLStr += "Fks_UW REAL ,"
        SQLStr += "Fks_MW REAL ,"
        SQLStr += "Fks_TekM1_KEI TEXT(10) ,"
        SQLStr += "Fks_TekM1_NUM Integer(3) ,"
        SQLStr += "Fks_TekM1_LENG REAL ,"
        SQLStr += "Fks_TekM2_KEI TEXT(10) ,"
        SQLStr += "Fks_TekM2_NUM Integer(3) ,"
        SQLStr += "Fks_TekM2_LENG REAL ,"
        SQLStr += "Fks_TekM3_KEI TEXT(10) ,"
        SQLStr += "Fks_TekM3_NUM Integer(3) ,"
        SQLStr += "Fks_TekM3_LENG REAL ,"
        SQLStr += "Fks_TekS1_KEI TEXT(10) ,"
        SQLStr += "Fks_TekS1_NUM Integer(3) ,"
        SQLStr += "Fks_TekS1_LENG REAL ,"
        SQLStr += "Fks_TekS2_KEI TEXT(10) ,"
        SQLStr += "Fks_TekS2_NUM Integer(3) ,"
        SQLStr += "Fks_TekS2_LENG REAL ,"

        SQLStr += "Teichaku_Top_KEI Integer(2) ,"
        SQLStr += "Teichaku_Top_EN Integer(1) ,"
        SQLStr += "Teichaku_Top_U1 Integer(1) ,"
        SQLStr += "Teichaku_Top_U2 Integer(1) ,"
        SQLStr += "Teichaku_Top_D1 Integer(1) ,"
        SQLStr += "Teichaku_Top_D2 Integer(1) ,"
        SQLStr += "Teichaku_Top_L1 Integer(1) ,"
        SQLStr += "Teichaku_Top_L2 Integer(1) ,"
        SQLStr += "Teichaku_Top_R1 Integer(1) ,"
        SQLStr += "Teichaku_Top_R2 Integer(1) ,"
        SQLStr += "Teichaku_Btm_KEI Integer(2) ,"
        SQLStr += "Teichaku_Btm_EN Integer(1) ,"
        SQLStr += "Teichaku_Btm_U1 Integer(1) ,"
        SQLStr += "Teichaku_Btm_U2 Integer(1) ,"
        SQLStr += "Teichaku_Btm_D1 Integer(1) ,"
        SQLStr += "Teichaku_Btm_D2 Integer(1) ,"
        SQLStr += "Teichaku_Btm_L1 Integer(1) ,"
        SQLStr += "Teichaku_Btm_L2 Integer(1) ,"
        SQLStr += "Teichaku_Btm_R1 Integer(1) ,"
        SQLStr += "Teichaku_Btm_R2 Integer(1) ,"

        SQLStr += "Kbr_L REAL ,"
        SQLStr += "Kbr_D REAL ,"
        SQLStr += "Kbr_R REAL ,"
        SQLStr += "Kbr_U REAL ,"
        SQLStr += "Kbr_M REAL ,"

        SQLStr += "FugoPos_FuseU_Flag TEXT(1) ,"
        SQLStr += "FugoPos_FuseU_Xpos REAL ,"
        SQLStr += "FugoPos_FuseU_Ypos REAL ,"
        SQLStr += "FugoPos_FuseD_Flag TEXT(1) ,"
        SQLStr += "FugoPos_FuseD_Xpos REAL ,"
        SQLStr += "FugoPos_FuseD_Ypos REAL ,"
        SQLStr += "FugoPos_JikuX_Flag TEXT(1) ,"
        SQLStr += "FugoPos_JikuX_Xpos REAL ,"
        SQLStr += "FugoPos_JikuX_Ypos REAL ,"
        SQLStr += "FugoPos_JikuY_Flag TEXT(1) ,"
        SQLStr += "FugoPos_JikuY_Xpos REAL ,"
        SQLStr += "FugoPos_JikuY_Ypos REAL ,"

        SQLStr += "GUID TEXT(32),"
        SQLStr += "AutoFlagB INTEGER(1))"

        Try
            _command.CommandText = SQLStr    'SQL文
            ' ClearTable("FCCHAI") runs only when ExecuteNonQuery reports a negative count. A zero
            ' or positive result leaves the table as it is.
            If _command.ExecuteNonQuery() < 0 Then ' SQLの実行
                ClearTable("FCCHAI")
            End If
        Catch ex As Exception
            ' Any exception is swallowed here and becomes a False result. No error message is
            ' stored and _succeeded is not touched, so callers must check the return value.
            Result = False
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Returns 0 on success. On failure it returns 10000 or the SQLite error code. Rows are
    ''' inserted with a plain INSERT, and nothing in this method deletes existing CCCHAI rows first.
    ''' When HistoryFlag is True, history entries are written before any insert runs, so they are
    ''' already stored even if an insert later fails.
    ''' </summary>
    Public Function WriteCCCHAI(ByVal wdata() As FileFormat.CCCHAIxStructure,
                                Optional ByVal HistoryFlag As Boolean = False) As Integer

        Dim SQLStr As String
        Dim rc As Integer = 0
        Dim i As Integer

        ' An array that is Nothing, or that holds only slot 0 (UBound 0), counts as no data. The
        ' method only makes sure the CCCHAI table exists and returns 0. It skips history, the
        ' insert, _succeeded and UpdateJobInfo.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Open()
            CreateCccHaiTable()
            If AutoAccess Then Close()
            Return rc
        End If

        '更新履歴
        If HistoryFlag = True Then
            ' ib starts with one element and is passed to AppendColumnChanges together with jjj,
            ' which starts at 1. data_old has slots 0 and 1, and slot 1 holds the stored row
            ' compared with each incoming record.
            Dim iid As Integer
            Dim ib(0) As FileFormat.HISTORYINFOxStructure
            Dim data_old(1) As FileFormat.CCCHAIxStructure
            Dim i_max As Integer
            Dim jjj As Integer

            If AutoAccess Then Open()
            ' Counts the CCCHAI records once, up front. If the table is empty (iid < 1), every
            ' incoming record is compared against Nothing and no per-record SELECT is run. When
            ' AutoAccess is set, the connection is closed again before the loop.
            iid = GetRecordNumber("CCCHAI", "")
            If AutoAccess Then Close()

            i_max = UBound(wdata)
            jjj = 1

            ' The timestamp is taken once, so every history entry produced by this call carries
            ' the same time string.
            Dim ts As String = Date.Now.ToString()
            For i = 1 To i_max
                If iid < 1 Then
                    data_old(1) = Nothing
                Else
                    ' The numeric IDs are joined into the WHERE clause directly. Example: GroupId
                    ' 5, BNodeID 12 and TNodeID 30 give "SELECT * FROM CCCHAI WHERE GID=5 OR
                    ' (BNodeID=12 AND TNodeID=30)". A stored row therefore matches on either its
                    ' GID or its node pair.
                    SQLStr = "SELECT * FROM CCCHAI" _
                            & " WHERE GID=" & wdata(i).GroupId _
                            & " OR (BNodeID=" & wdata(i).BNodeID & " AND TNodeID=" & wdata(i).TNodeID & ")"
                    rc = ReadCCCHAI(data_old, SQLStr)
                End If
                ' When the table is empty, rc still holds the last AppendColumnChanges result. In
                ' that case data_old(1) is already Nothing, so this line changes nothing. After a
                ' read, any nonzero rc treats the record as new, so it is compared against
                ' Nothing.
                If rc <> 0 Then data_old(1) = Nothing
                ' Compares the old row with the incoming one and records the differences into ib.
                ' It passes the current jjj, which the later jjj > 1 test uses to decide whether
                ' anything was recorded.
                rc = AppendColumnChanges(ts, data_old(1), wdata(i), ib, jjj)
            Next i

            ' Second pass: looks for entries in the job's in-memory CChai list that are absent
            ' from the incoming array. Those are logged with Nothing as the new value.
            If JobData.CChai IsNot Nothing Then
                ' A CChai array whose upper bound is 0 holds only the unused slot 0. It is treated
                ' as empty and skipped.
                If UBound(JobData.CChai) <> 0 Then
                    Dim flg2 As Integer
                    Dim j As Integer
                    For i = 1 To UBound(JobData.CChai)
                        flg2 = 0
                        For j = 1 To i_max
                            ' In VB, And binds tighter than Or, so this reads as "GroupId equal,
                            ' OR (BNodeID equal AND TNodeID equal)". Example: an entry with GID 7
                            ' and nodes 12/30 matches an incoming record with GID 9 and nodes
                            ' 12/30. Both operators evaluate every operand; they do not
                            ' short-circuit.
                            If JobData.CChai(i).GroupId = wdata(j).GroupId Or
                                JobData.CChai(i).BNodeID = wdata(j).BNodeID And JobData.CChai(i).TNodeID = wdata(j).TNodeID Then
                                flg2 = 1
                                Exit For
                            End If
                        Next j
                        If flg2 = 0 Then
                            ' No incoming record matched this CChai entry, so it is logged with
                            ' the old entry and Nothing as the new value.
                            rc = AppendColumnChanges(ts, JobData.CChai(i), Nothing, ib, jjj)
                        End If
                    Next i
                End If
            End If

            ' History is written only when jjj has moved past its starting value of 1. A history
            ' pass that found no differences writes nothing.
            If jjj > 1 Then
                rc = WriteHISTORYINFO(ib)
            End If
        End If

        If AutoAccess Then Open()
        ' Makes sure the CCCHAI table exists before inserting. This runs inside the Open/Close
        ' pair used when AutoAccess is set, so the connection is open at this point.
        CreateCccHaiTable()      '登録テーブル生成

        '書き込み用SQL作成
        SQLStr = "INSERT INTO CCCHAI("
        ' The column list here and the VALUES placeholder list further down must stay in the same
        ' order and have the same length. Each placeholder name must also match a parameter added
        ' in the loop, otherwise SQLite rejects the statement or binds a null.
        SQLStr += "GID,"
        SQLStr += "TNodeID,"
        SQLStr += "BNodeID,"
        SQLStr += "Fugo,"

        SQLStr += "AngleRC,"
        SQLStr += "OffsetRC_TX,"
        SQLStr += "OffsetRC_TY,"
        SQLStr += "OffsetRC_TZ,"
        SQLStr += "OffsetRC_BX,"
        SQLStr += "OffsetRC_BY,"
        SQLStr += "OffsetRC_BZ,"

        SQLStr += "Fks_LW,"
        SQLStr += "Fks_DW,"
        SQLStr += "Fks_RW,"
        SQLStr += "Fks_UW,"
        SQLStr += "Fks_MW,"
        SQLStr += "Fks_TekM1_KEI,"
        SQLStr += "Fks_TekM1_NUM,"
        SQLStr += "Fks_TekM1_LENG,"
        SQLStr += "Fks_TekM2_KEI,"
        SQLStr += "Fks_TekM2_NUM,"
        SQLStr += "Fks_TekM2_LENG,"
        SQLStr += "Fks_TekM3_KEI,"
        SQLStr += "Fks_TekM3_NUM,"
        SQLStr += "Fks_TekM3_LENG,"
        SQLStr += "Fks_TekS1_KEI,"
        SQLStr += "Fks_TekS1_NUM,"
        SQLStr += "Fks_TekS1_LENG,"
        SQLStr += "Fks_TekS2_KEI,"
        SQLStr += "Fks_TekS2_NUM,"
        SQLStr += "Fks_TekS2_LENG,"

        SQLStr += "Kbr_L,"
        SQLStr += "Kbr_D,"
        SQLStr += "Kbr_R,"
        SQLStr += "Kbr_U,"
        SQLStr += "Kbr_M,"
        SQLStr += "Teichaku_Top_KEI,"
        SQLStr += "Teichaku_Top_EN,"
        SQLStr += "Teichaku_Top_U1,"
        SQLStr += "Teichaku_Top_U2,"
        SQLStr += "Teichaku_Top_D1,"
        SQLStr += "Teichaku_Top_D2,"
        SQLStr += "Teichaku_Top_L1,"
        SQLStr += "Teichaku_Top_L2,"
        SQLStr += "Teichaku_Top_R1,"
        SQLStr += "Teichaku_Top_R2,"
        SQLStr += "Teichaku_Btm_KEI,"
        SQLStr += "Teichaku_Btm_EN,"
        SQLStr += "Teichaku_Btm_U1,"
        SQLStr += "Teichaku_Btm_U2,"
        SQLStr += "Teichaku_Btm_D1,"
        SQLStr += "Teichaku_Btm_D2,"
        SQLStr += "Teichaku_Btm_L1,"
        SQLStr += "Teichaku_Btm_L2,"
        SQLStr += "Teichaku_Btm_R1,"
        SQLStr += "Teichaku_Btm_R2,"

        SQLStr += "AngleS_X,"
        SQLStr += "AngleS_Y,"
        SQLStr += "Joint_Flag,"
        SQLStr += "Joint_Pos,"
        SQLStr += "Sigu_T,"
        SQLStr += "Sigu_B,"

        SQLStr += "FugoPos_FuseU_Flag,"
        SQLStr += "FugoPos_FuseU_Xpos,"
        SQLStr += "FugoPos_FuseU_Ypos,"
        SQLStr += "FugoPos_FuseD_Flag,"
        SQLStr += "FugoPos_FuseD_Xpos,"
        SQLStr += "FugoPos_FuseD_Ypos,"
        SQLStr += "FugoPos_JikuX_Flag,"
        SQLStr += "FugoPos_JikuX_Xpos,"
        SQLStr += "FugoPos_JikuX_Ypos,"
        SQLStr += "FugoPos_JikuY_Flag,"
        SQLStr += "FugoPos_JikuY_Xpos,"
        SQLStr += "FugoPos_JikuY_Ypos,"

        SQLStr += "GUID,"
        SQLStr += "AutoFlagT,"
        SQLStr += "AutoFlagB)"

        ' Each @name here is filled by a _command.Parameters.Add call with exactly the same name
        ' inside the insert loop.
        SQLStr += " VALUES (  "
        SQLStr += "@GID,"
        SQLStr += "@TNodeID,"
        SQLStr += "@BNodeID,"
        SQLStr += "@Fugo,"

        SQLStr += "@AngleRC,"
        SQLStr += "@OffsetRC_TX,"
        SQLStr += "@OffsetRC_TY,"
        SQLStr += "@OffsetRC_TZ,"
        SQLStr += "@OffsetRC_BX,"
        SQLStr += "@OffsetRC_BY,"
        SQLStr += "@OffsetRC_BZ,"

        SQLStr += "@Fks_LW,"
        SQLStr += "@Fks_DW,"
        SQLStr += "@Fks_RW,"
        SQLStr += "@Fks_UW,"
        SQLStr += "@Fks_MW,"
        SQLStr += "@Fks_TekM1_KEI,"
        SQLStr += "@Fks_TekM1_NUM,"
        SQLStr += "@Fks_TekM1_LENG,"
        SQLStr += "@Fks_TekM2_KEI,"
        SQLStr += "@Fks_TekM2_NUM,"
        SQLStr += "@Fks_TekM2_LENG,"
        SQLStr += "@Fks_TekM3_KEI,"
        SQLStr += "@Fks_TekM3_NUM,"
        SQLStr += "@Fks_TekM3_LENG,"
        SQLStr += "@Fks_TekS1_KEI,"
        SQLStr += "@Fks_TekS1_NUM,"
        SQLStr += "@Fks_TekS1_LENG,"
        SQLStr += "@Fks_TekS2_KEI,"
        SQLStr += "@Fks_TekS2_NUM,"
        SQLStr += "@Fks_TekS2_LENG,"

        SQLStr += "@Kbr_L,"
        SQLStr += "@Kbr_D,"
        SQLStr += "@Kbr_R,"
        SQLStr += "@Kbr_U,"
        SQLStr += "@Kbr_M,"

        SQLStr += "@Teichaku_Top_KEI,"
        SQLStr += "@Teichaku_Top_EN,"
        SQLStr += "@Teichaku_Top_U1,"
        SQLStr += "@Teichaku_Top_U2,"
        SQLStr += "@Teichaku_Top_D1,"
        SQLStr += "@Teichaku_Top_D2,"
        SQLStr += "@Teichaku_Top_L1,"
        SQLStr += "@Teichaku_Top_L2,"
        SQLStr += "@Teichaku_Top_R1,"
        SQLStr += "@Teichaku_Top_R2,"

        SQLStr += "@Teichaku_Btm_KEI,"
        SQLStr += "@Teichaku_Btm_EN,"
        SQLStr += "@Teichaku_Btm_U1,"
        SQLStr += "@Teichaku_Btm_U2,"
        SQLStr += "@Teichaku_Btm_D1,"
        SQLStr += "@Teichaku_Btm_D2,"
        SQLStr += "@Teichaku_Btm_L1,"
        SQLStr += "@Teichaku_Btm_L2,"
        SQLStr += "@Teichaku_Btm_R1,"
        SQLStr += "@Teichaku_Btm_R2,"

        SQLStr += "@AngleS_X,"
        SQLStr += "@AngleS_Y,"
        SQLStr += "@Joint_Flag,"
        SQLStr += "@Joint_Pos,"
        SQLStr += "@Sigu_T,"
        SQLStr += "@Sigu_B,"

        SQLStr += "@FugoPos_FuseU_Flag,"
        SQLStr += "@FugoPos_FuseU_Xpos,"
        SQLStr += "@FugoPos_FuseU_Ypos,"
        SQLStr += "@FugoPos_FuseD_Flag,"
        SQLStr += "@FugoPos_FuseD_Xpos,"
        SQLStr += "@FugoPos_FuseD_Ypos,"
        SQLStr += "@FugoPos_JikuX_Flag,"
        SQLStr += "@FugoPos_JikuX_Xpos,"
        SQLStr += "@FugoPos_JikuX_Ypos,"
        SQLStr += "@FugoPos_JikuY_Flag,"
        SQLStr += "@FugoPos_JikuY_Xpos,"
        SQLStr += "@FugoPos_JikuY_Ypos,"

        SQLStr += "@GUID,"
        SQLStr += "@AutoFlagT,"
        SQLStr += "@AutoFlagB)"

        Try
            ' Inserts records 1 through UBound(wdata), one INSERT per record, with no explicit
            ' transaction around them. If an exception is thrown, the loop stops there, and rows
            ' already inserted stay in the table.
            Dim id As Integer = UBound(wdata)
            For i = 1 To id
                ' Parameters are cleared for every record. Otherwise the previous record's
                ' parameters would pile up, and adding duplicate names would clash.
                _command.Parameters.Clear()

                ' GID, TNodeID and BNodeID are bound as Int32. The text, real and small-integer
                ' fields below use String, Double and Int16, following the declared type of each
                ' column group.
                _command.Parameters.Add("@GID", System.Data.DbType.Int32).Value = wdata(i).GroupId
                _command.Parameters.Add("@TNodeID", System.Data.DbType.Int32).Value = wdata(i).TNodeID
                _command.Parameters.Add("@BNodeID", System.Data.DbType.Int32).Value = wdata(i).BNodeID
                _command.Parameters.Add("@Fugo", System.Data.DbType.String).Value = wdata(i).Fugo

                _command.Parameters.Add("@AngleRC", System.Data.DbType.Double).Value = wdata(i).AngleRC
                _command.Parameters.Add("@OffsetRC_TX", System.Data.DbType.Double).Value = wdata(i).OffsetRC.TX
                _command.Parameters.Add("@OffsetRC_TY", System.Data.DbType.Double).Value = wdata(i).OffsetRC.TY
                _command.Parameters.Add("@OffsetRC_TZ", System.Data.DbType.Double).Value = wdata(i).OffsetRC.TZ
                _command.Parameters.Add("@OffsetRC_BX", System.Data.DbType.Double).Value = wdata(i).OffsetRC.BX
                _command.Parameters.Add("@OffsetRC_BY", System.Data.DbType.Double).Value = wdata(i).OffsetRC.BY
                _command.Parameters.Add("@OffsetRC_BZ", System.Data.DbType.Double).Value = wdata(i).OffsetRC.BZ

                _command.Parameters.Add("@Fks_LW", System.Data.DbType.Double).Value = wdata(i).Thickness.LW
                _command.Parameters.Add("@Fks_DW", System.Data.DbType.Double).Value = wdata(i).Thickness.DW
                _command.Parameters.Add("@Fks_RW", System.Data.DbType.Double).Value = wdata(i).Thickness.RW
                _command.Parameters.Add("@Fks_UW", System.Data.DbType.Double).Value = wdata(i).Thickness.UW
                _command.Parameters.Add("@Fks_MW", System.Data.DbType.Double).Value = wdata(i).Thickness.MW
                _command.Parameters.Add("@Fks_TekM1_KEI", System.Data.DbType.String).Value = wdata(i).Thickness.TekM1.KEI
                ' Count fields such as NUM are bound as Int16. A value outside -32768..32767 fails
                ' when the parameter value is converted, and that failure is caught by the general
                ' Exception handler.
                _command.Parameters.Add("@Fks_TekM1_NUM", System.Data.DbType.Int16).Value = wdata(i).Thickness.TekM1.NUM
                _command.Parameters.Add("@Fks_TekM1_LENG", System.Data.DbType.Double).Value = wdata(i).Thickness.TekM1.LENG
                _command.Parameters.Add("@Fks_TekM2_KEI", System.Data.DbType.String).Value = wdata(i).Thickness.TekM2.KEI
                _command.Parameters.Add("@Fks_TekM2_NUM", System.Data.DbType.Int16).Value = wdata(i).Thickness.TekM2.NUM
                _command.Parameters.Add("@Fks_TekM2_LENG", System.Data.DbType.Double).Value = wdata(i).Thickness.TekM2.LENG
                _command.Parameters.Add("@Fks_TekM3_KEI", System.Data.DbType.String).Value = wdata(i).Thickness.TekM3.KEI
                _command.Parameters.Add("@Fks_TekM3_NUM", System.Data.DbType.Int16).Value = wdata(i).Thickness.TekM3.NUM
                _command.Parameters.Add("@Fks_TekM3_LENG", System.Data.DbType.Double).Value = wdata(i).Thickness.TekM3.LENG
                _command.Parameters.Add("@Fks_TekS1_KEI", System.Data.DbType.String).Value = wdata(i).Thickness.TekS1.KEI
                _command.Parameters.Add("@Fks_TekS1_NUM", System.Data.DbType.Int16).Value = wdata(i).Thickness.TekS1.NUM
                _command.Parameters.Add("@Fks_TekS1_LENG", System.Data.DbType.Double).Value = wdata(i).Thickness.TekS1.LENG
                _command.Parameters.Add("@Fks_TekS2_KEI", System.Data.DbType.String).Value = wdata(i).Thickness.TekS2.KEI
                _command.Parameters.Add("@Fks_TekS2_NUM", System.Data.DbType.Int16).Value = wdata(i).Thickness.TekS2.NUM
                _command.Parameters.Add("@Fks_TekS2_LENG", System.Data.DbType.Double).Value = wdata(i).Thickness.TekS2.LENG

                _command.Parameters.Add("@Kbr_L", System.Data.DbType.Double).Value = wdata(i).Kbr.L
                _command.Parameters.Add("@Kbr_D", System.Data.DbType.Double).Value = wdata(i).Kbr.D
                _command.Parameters.Add("@Kbr_R", System.Data.DbType.Double).Value = wdata(i).Kbr.R
                _command.Parameters.Add("@Kbr_U", System.Data.DbType.Double).Value = wdata(i).Kbr.U
                _command.Parameters.Add("@Kbr_M", System.Data.DbType.Double).Value = wdata(i).Kbr.M

                ' The Top and Bottom Teichaku groups each bind ten Int16 values in the same order:
                ' Kind, Number, then the First/Second pairs for Up, Down, Left and Right. These
                ' map onto the KEI, EN and U1..R2 columns.
                _command.Parameters.Add("@Teichaku_Top_KEI", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Top.Kind
                _command.Parameters.Add("@Teichaku_Top_EN", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Top.Number
                _command.Parameters.Add("@Teichaku_Top_U1", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Top.UpFirst
                _command.Parameters.Add("@Teichaku_Top_U2", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Top.UpSecond
                _command.Parameters.Add("@Teichaku_Top_D1", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Top.DownFirst
                _command.Parameters.Add("@Teichaku_Top_D2", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Top.DownSecond
                _command.Parameters.Add("@Teichaku_Top_L1", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Top.LeftFirst
                _command.Parameters.Add("@Teichaku_Top_L2", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Top.LeftSecond
                _command.Parameters.Add("@Teichaku_Top_R1", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Top.RightFirst
                _command.Parameters.Add("@Teichaku_Top_R2", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Top.RightSecond

                _command.Parameters.Add("@Teichaku_Btm_KEI", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Bottom.Kind
                _command.Parameters.Add("@Teichaku_Btm_EN", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Bottom.Number
                _command.Parameters.Add("@Teichaku_Btm_U1", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Bottom.UpFirst
                _command.Parameters.Add("@Teichaku_Btm_U2", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Bottom.UpSecond
                _command.Parameters.Add("@Teichaku_Btm_D1", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Bottom.DownFirst
                _command.Parameters.Add("@Teichaku_Btm_D2", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Bottom.DownSecond
                _command.Parameters.Add("@Teichaku_Btm_L1", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Bottom.LeftFirst
                _command.Parameters.Add("@Teichaku_Btm_L2", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Bottom.LeftSecond
                _command.Parameters.Add("@Teichaku_Btm_R1", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Bottom.RightFirst
                _command.Parameters.Add("@Teichaku_Btm_R2", System.Data.DbType.Int16).Value = wdata(i).Teichaku.Bottom.RightSecond

                _command.Parameters.Add("@AngleS_X", System.Data.DbType.Double).Value = wdata(i).AngleS.X
                _command.Parameters.Add("@AngleS_Y", System.Data.DbType.Double).Value = wdata(i).AngleS.Y
                _command.Parameters.Add("@Joint_Flag", System.Data.DbType.Int16).Value = wdata(i).Joint.Flag
                _command.Parameters.Add("@Joint_Pos", System.Data.DbType.Double).Value = wdata(i).Joint.Pos
                _command.Parameters.Add("@Sigu_T", System.Data.DbType.Int16).Value = wdata(i).Sigu.T
                _command.Parameters.Add("@Sigu_B", System.Data.DbType.Int16).Value = wdata(i).Sigu.B

                ' The four FugoPos groups each bind a String flag followed by X and Y positions as
                ' Doubles.
                _command.Parameters.Add("@FugoPos_FuseU_Flag", System.Data.DbType.String).Value = wdata(i).FugoPos.FuseU.Flag
                _command.Parameters.Add("@FugoPos_FuseU_Xpos", System.Data.DbType.Double).Value = wdata(i).FugoPos.FuseU.Xpos
                _command.Parameters.Add("@FugoPos_FuseU_Ypos", System.Data.DbType.Double).Value = wdata(i).FugoPos.FuseU.Ypos
                _command.Parameters.Add("@FugoPos_FuseD_Flag", System.Data.DbType.String).Value = wdata(i).FugoPos.FuseD.Flag
                _command.Parameters.Add("@FugoPos_FuseD_Xpos", System.Data.DbType.Double).Value = wdata(i).FugoPos.FuseD.Xpos
                _command.Parameters.Add("@FugoPos_FuseD_Ypos", System.Data.DbType.Double).Value = wdata(i).FugoPos.FuseD.Ypos
                _command.Parameters.Add("@FugoPos_JikuX_Flag", System.Data.DbType.String).Value = wdata(i).FugoPos.JikuX.Flag
                _command.Parameters.Add("@FugoPos_JikuX_Xpos", System.Data.DbType.Double).Value = wdata(i).FugoPos.JikuX.Xpos
                _command.Parameters.Add("@FugoPos_JikuX_Ypos", System.Data.DbType.Double).Value = wdata(i).FugoPos.JikuX.Ypos
                _command.Parameters.Add("@FugoPos_JikuY_Flag", System.Data.DbType.String).Value = wdata(i).FugoPos.JikuY.Flag
                _command.Parameters.Add("@FugoPos_JikuY_Xpos", System.Data.DbType.Double).Value = wdata(i).FugoPos.JikuY.Xpos
                _command.Parameters.Add("@FugoPos_JikuY_Ypos", System.Data.DbType.Double).Value = wdata(i).FugoPos.JikuY.Ypos

                _command.Parameters.Add("@GUID", System.Data.DbType.String).Value = wdata(i).GUID
                _command.Parameters.Add("@AutoFlagT", System.Data.DbType.Int16).Value = wdata(i).AutoFlagT
                _command.Parameters.Add("@AutoFlagB", System.Data.DbType.Int16).Value = wdata(i).AutoFlagB

                '登録
                _command.CommandText = SQLStr    'SQL文
                ' CommandText is reassigned on every pass, but it holds the same statement each
                ' time.
                rc = _command.ExecuteNonQuery()
                ' One or more affected rows maps to 0 (success). Anything else maps to 10000. rc
                ' is overwritten on each pass, so after the loop it reflects only the last record,
                ' unless an exception ended the loop early.
                If rc > 0 Then
                    rc = 0
                Else
                    rc = 10000
                End If

            Next i

        Catch ex As SQLiteException
            ' For SQLite failures, the provider's error code becomes the return value.
            ' _lastErrorMessage is not set on this path.
            rc = ex.ErrorCode
        Catch ex As Exception
            ' For any other failure, the message is kept in _lastErrorMessage and the return value
            ' is 10000.
            _lastErrorMessage = ex.Message
            rc = 10000
        End Try
        ' Any nonzero result clears _succeeded. A zero result does not set it back to True.
        If rc <> 0 Then _succeeded = False
        If AutoAccess Then Close()
        ' UpdateJobInfo runs only after a fully successful insert pass, and only after the
        ' connection has been closed when AutoAccess is set.
        If rc = 0 Then UpdateJobInfo()

        ' Returns 0 on success. Otherwise it returns 10000 or the SQLite error code from the
        ' failing insert.
        Return rc
    End Function

#End Region

End Class
End Namespace
