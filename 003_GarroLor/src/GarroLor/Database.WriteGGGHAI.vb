' Appends beam records from a 1-based array of structures to the GGGHAI table in SQLite, and can
' record a change history first. With HistoryFlag set, each incoming record is matched against
' stored rows by GID, or by its node pair in either direction. The match and the new record go to
' RecordBeamChanges. Stored beams in JobData.GGhai that no incoming record matches go to
' RecordBeamChanges as removals, and the collected entries go to WriteHISTORYINFO. Each record is
' then bound to one named-parameter INSERT on the shared _command. The method returns 0 on
' success, or a SQLite error code or 10000 on failure; a failure clears _succeeded and a success
' triggers UpdateJobInfo.
Option Strict Off
Option Explicit On

Imports SCLib4

Imports System.Data
Imports System.Data.SQLite
Imports System.Runtime.InteropServices
Namespace GarroLor
Partial Public Class Database


    'SQLite関連


#Region "GGGHAI Write GGGHAIマスターの書込み"

    '機能:GGGHAIデータを新規にレコード追加する
    '引数:wdata     :追加するデータがセットされたxxxStructure型配列
    '   :HistoryFlag : True:変更履歴情報を残す False:変更履歴情報を残さない
    '戻値:0:正常 それ以外:エラー
    '---------------------------------------------------------------------
    Public Function WriteGGGHAI(ByVal wdata() As FileFormat.GGGHAIxStructure, Optional ByVal HistoryFlag As Boolean = False) As Integer

        ' Shared return code for every phase: 0 means success, 10000 means a failed insert or a
        ' non-SQLite exception, and any other value is a SQLite error code. When records exist,
        ' the insert phase always assigns it last, so that phase's outcome is what the caller
        ' sees.
        Dim RtnCode As Integer = 0
        ' Holds the per-record lookup query during the history phase, then the INSERT text.
        Dim Sql As String

        'データがセットされているか？
        If (wdata Is Nothing) OrElse (UBound(wdata) < 1) Then
            ' Arrays here are 1-based with slot 0 unused, so a one-element array also counts as
            ' empty. Open and Close wrap the work only when AutoAccess is set; otherwise the
            ' connection state the caller set up is used as it stands.
            If AutoAccess Then Open()
            ' The empty path also goes through EnsureGgghaiTable, just as a full write does. It
            ' returns 0 without calling UpdateJobInfo.
            EnsureGgghaiTable()
            If AutoAccess Then Close()
            Return RtnCode
        End If

        ' History is built before anything is inserted, so each incoming record is compared with
        ' rows already in the table.
        If HistoryFlag = True Then
            Dim i As Integer
            Dim s As String
            ' Starts with only slot 0. It is handed to every RecordBeamChanges call together with
            ' the counter i, and it is written by WriteHISTORYINFO only if i has moved past 1.
            Dim wHistoryInfo(0) As FileFormat.HISTORYINFOxStructure

            ' Receives each lookup result. Slot 1 holds the stored record taken as the old
            ' version, following the 1-based convention; a read that finds several rows may leave
            ' further matches after it.
            Dim GGhaiO(1) As FileFormat.GGGHAIxStructure

            'データがセットされている場合は、対象データがDB上に存在するか？
            '履歴登録が必要な場合は、旧データの読込も行う
            If AutoAccess Then Open()
            ' The count only decides whether a lookup is worth running. With no rows, every
            ' incoming record goes to RecordBeamChanges with no old version.
            Dim recs As Integer = GetRecordNumber("GGGHAI", "")
            If AutoAccess Then Close()

            Dim x As Integer
            Dim y As Integer
            ' y is kept for the removal pass below, which scans all incoming records for each
            ' stored beam.
            y = UBound(wdata)

            ' i changes only through RecordBeamChanges, and its final value decides whether any
            ' history is written. The time string taken next is shared by every history entry of
            ' this call and uses the current culture's default format.
            i = 1

            '変更時刻の保存
            s = DateTime.Now.ToString
            'wdata の１レコード毎に回す
            For x = 1 To y
                'GGGHAIにレコードがない場合にはREADクラスを呼ばない
                If recs < 1 Then
                    ' Clearing the slot keeps a record left from an earlier iteration from being
                    ' taken as this record's old version.
                    GGhaiO(1) = Nothing
                Else
                    ' WHERE
                    Sql = "SELECT * FROM GGGHAI WHERE GID=" & wdata(x).GroupId
                    '   GID=@GID または
                    Sql &= " OR (SNodeID=" & wdata(x).SNodeID
                    '   (@SNodeID=SNodeID AND @ENodeID=ENodeID) または
                    Sql &= " AND ENodeID=" & wdata(x).ENodeID & ")"
                    '   (@SNodeID=ENodeID AND @ENodeID=SNodeID)する。
                    Sql &= " OR (SNodeID=" & wdata(x).ENodeID
                    '   WHEREに該当するGGGHAIレコードがない場合はGGHAI()はNullにする
                    Sql &= " And ENodeID=" & wdata(x).SNodeID & ")"
                    ' Values are concatenated into the text. For GroupId 5, SNodeID 10 and ENodeID
                    ' 20 the query reads SELECT * FROM GGGHAI WHERE GID=5 OR (SNodeID=10 AND
                    ' ENodeID=20) OR (SNodeID=20 And ENodeID=10), so a stored beam with the same
                    ' nodes in reverse order also matches.
                    RtnCode = ReadGGGHAI(GGhaiO, Sql)
                End If

                ' A failed read is treated like no match, so the record is logged as new instead
                ' of ending the method. On the no-rows path, RtnCode still holds the previous
                ' iteration's result, and a nonzero value there only clears a slot that is already
                ' empty.
                If RtnCode <> 0 Then GGhaiO(1) = Nothing

                ' Only a found record goes through the Correction check; a missing one is passed
                ' on as Nothing.
                If Not (GGhaiO(1) Is Nothing) Then
                    ' When the first match has a different Correction and the read returned a
                    ' second row, the second row is used instead. Example: incoming Correction 2,
                    ' with stored rows read as Correction 1 then 2, makes row 2 the old version.
                    ' If only one row came back, the mismatched row is kept.
                    If GGhaiO(1).Correction <> wdata(x).Correction Then
                        If UBound(GGhaiO) > 1 Then GGhaiO(1) = GGhaiO(2)    '2つ目以降に削除対象外が読まれる場合がある
                    End If
                End If

                '変更項目のチェックおよびHistoryLog転送MSG作成
                RtnCode = RecordBeamChanges(s, GGhaiO(1), wdata(x), wHistoryInfo, i)

            Next
            '同一GIDの削除情報を記録（IN用の場合）
            If Not JobData.GGhai Is Nothing Then
                ' A UBound of 0 means only the unused slot exists, so there are no stored beams to
                ' check for removal.
                If UBound(JobData.GGhai) <> 0 Then
                    Dim y2 As Integer
                    Dim j2 As Integer
                    Dim x2 As Integer
                    ' The stored side of this pass comes from JobData.GGhai, not from the table
                    ' lookups above, so it only covers beams already loaded there.
                    y2 = UBound(JobData.GGhai)
                    For x = 1 To y2
                        ' x2 becomes 1 as soon as any incoming record matches this stored beam.
                        x2 = 0
                        For j2 = 1 To y
                            ' A stored beam counts as kept when its GID matches, or when its node
                            ' pair matches in either direction. As in the lookup query, a
                            ' reversed pair is treated as a match here.
                            If JobData.GGhai(x).GroupId = wdata(j2).GroupId Or _
                               ((JobData.GGhai(x).SNodeID = wdata(j2).SNodeID) And _
                               (JobData.GGhai(x).ENodeID = wdata(j2).ENodeID)) Or _
                               ((JobData.GGhai(x).SNodeID = wdata(j2).ENodeID) And _
                               (JobData.GGhai(x).ENodeID = wdata(j2).SNodeID)) Then
                                ' One match is enough to keep the beam, so the inner scan stops.
                                x2 = 1
                                Exit For
                            End If
                        Next
                        ' Example: stored beams GID 1, 2 and 3 against incoming GID 1 and 3, with
                        ' no node-pair match for beam 2. Only GID 2 reaches this branch.
                        If x2 = 0 Then
                            ' Passing Nothing as the new record marks the stored beam as absent
                            ' from the incoming set.
                            RtnCode = RecordBeamChanges(s, JobData.GGhai(x), Nothing, wHistoryInfo, i)
                        End If
                    Next
                End If
            End If
            '変更履歴転送MSG作成がある場合は転送
            If i > 1 Then
                ' The code returned here is replaced during the insert phase below.
                RtnCode = WriteHISTORYINFO(wHistoryInfo)
            End If

        End If
        '追加登録の実行-------------------------------
        If AutoAccess Then Open()

        ' Runs inside the same AutoAccess Open/Close pair as the inserts.
        EnsureGgghaiTable()

        ' The column list and the VALUES list both name 105 fields in the same order. Adding a
        ' field needs a column here, a placeholder below and a matching Parameters.Add in the
        ' loop. Rows are only appended; nothing here removes earlier rows with the same GID or
        ' node pair.
        Sql = "INSERT INTO GGGHAI("
        Sql &= "GID,"
        Sql &= "SNodeID,"
        Sql &= "ENodeID,"
        Sql &= "Ho,"
        Sql &= "Fugo,"
        Sql &= "ATT_Flag,"
        Sql &= "ATT_HVID,"
        Sql &= "SUIHEIRC_S,"
        Sql &= "SUIHEIRC_E,"
        Sql &= "DeLengRC,"
        Sql &= "OffsetRC_SX,"
        Sql &= "OffsetRC_SY,"
        Sql &= "OffsetRC_SZ,"
        Sql &= "OffsetRC_EX,"
        Sql &= "OffsetRC_EY,"
        Sql &= "OffsetRC_EZ,"
        Sql &= "Cutoff_S,"
        Sql &= "Cutoff_E,"
        Sql &= "OutIn_S,"
        Sql &= "OutIn_E,"
        Sql &= "Fks_LW,"
        Sql &= "Fks_DW,"
        Sql &= "Fks_RW,"
        Sql &= "Fks_UW,"
        Sql &= "Fks_TekM1_KEI,"
        Sql &= "Fks_TekM1_NUM,"
        Sql &= "Fks_TekM1_LENG,"
        Sql &= "Fks_TekM2_KEI,"
        Sql &= "Fks_TekM2_NUM,"
        Sql &= "Fks_TekM2_LENG,"
        Sql &= "Fks_TekM3_KEI,"
        Sql &= "Fks_TekM3_NUM,"
        Sql &= "Fks_TekM3_LENG,"
        Sql &= "Fks_TekS1_KEI,"
        Sql &= "Fks_TekS1_NUM,"
        Sql &= "Fks_TekS1_LENG,"
        Sql &= "Fks_TekS2_KEI,"
        Sql &= "Fks_TekS2_NUM,"
        Sql &= "Fks_TekS2_LENG,"
        Sql &= "Fks_TekH_KEI,"
        Sql &= "Fks_TekH_NUM,"
        Sql &= "Fks_TekH_LENG,"
        Sql &= "Kbr_L,"
        Sql &= "Kbr_D,"
        Sql &= "Kbr_R,"
        Sql &= "Kbr_U,"
        Sql &= "Teichaku_St_Flag,"
        Sql &= "Teichaku_En_Flag,"
        Sql &= "Teichaku_St_KEI,"
        Sql &= "Teichaku_St_U1,"
        Sql &= "Teichaku_St_U2,"
        Sql &= "Teichaku_St_U3,"
        Sql &= "Teichaku_St_D1,"
        Sql &= "Teichaku_St_D2,"
        Sql &= "Teichaku_St_D3,"
        Sql &= "Teichaku_En_KEI,"
        Sql &= "Teichaku_En_U1,"
        Sql &= "Teichaku_En_U2,"
        Sql &= "Teichaku_En_U3,"
        Sql &= "Teichaku_En_D1,"
        Sql &= "Teichaku_En_D2,"
        Sql &= "Teichaku_En_D3,"
        Sql &= "OsaeS,"
        Sql &= "SUIHEIS_S,"
        Sql &= "SUIHEIS_E,"
        Sql &= "DeLengS,"
        Sql &= "Joint_SF,"
        Sql &= "Joint_SL,"
        Sql &= "Joint_EF,"
        Sql &= "Joint_EL,"
        Sql &= "Sigu_S,"
        Sql &= "Sigu_E,"
        Sql &= "FugoPos_FuseU_Flag,"
        Sql &= "FugoPos_FuseU_Xpos,"
        Sql &= "FugoPos_FuseU_Ypos,"
        Sql &= "FugoPos_FuseD_Flag,"
        Sql &= "FugoPos_FuseD_Xpos,"
        Sql &= "FugoPos_FuseD_Ypos,"
        Sql &= "FugoPos_JikuX_Flag,"
        Sql &= "FugoPos_JikuX_Xpos,"
        Sql &= "FugoPos_JikuX_Ypos,"
        Sql &= "FugoPos_JikuY_Flag,"
        Sql &= "FugoPos_JikuY_Xpos,"
        Sql &= "FugoPos_JikuY_Ypos,"
        Sql &= "GUID,"
        Sql &= "AutoFlagS,"
        Sql &= "AutoFlagE,"
        Sql &= "Rebar_NigeS_U1,"
        Sql &= "Rebar_NigeS_U2,"
        Sql &= "Rebar_NigeS_U3,"
        Sql &= "Rebar_NigeS_D1,"
        Sql &= "Rebar_NigeS_D2,"
        Sql &= "Rebar_NigeS_D3,"
        Sql &= "Rebar_NigeE_U1,"
        Sql &= "Rebar_NigeE_U2,"
        Sql &= "Rebar_NigeE_U3,"
        Sql &= "Rebar_NigeE_D1,"
        Sql &= "Rebar_NigeE_D2,"
        Sql &= "Rebar_NigeE_D3,"
        Sql &= "Rebar_TopYocho_Tanbu,"
        Sql &= "Rebar_TopYocho_Chuou,"
        Sql &= "Rebar_AnchorMinLength,"
        Sql &= "Rebar_Hara_Yocho,"
        Sql &= "Rebar_Hara_MinKEI,"
        Sql &= "Rebar_Hara_Teichaku)"

        ' Placeholders are bound by name, so the order of Parameters.Add in the loop need not
        ' follow this list, but every name here must be added.
        Sql &= " VALUES (  "
        Sql &= "@GID,"
        Sql &= "@SNodeID,"
        Sql &= "@ENodeID,"
        Sql &= "@Ho,"
        Sql &= "@Fugo,"
        Sql &= "@ATT_Flag,"
        Sql &= "@ATT_HVID,"
        Sql &= "@SUIHEIRC_S,"
        Sql &= "@SUIHEIRC_E,"
        Sql &= "@DeLengRC,"
        Sql &= "@OffsetRC_SX,"
        Sql &= "@OffsetRC_SY,"
        Sql &= "@OffsetRC_SZ,"
        Sql &= "@OffsetRC_EX,"
        Sql &= "@OffsetRC_EY,"
        Sql &= "@OffsetRC_EZ,"
        Sql &= "@Cutoff_S,"
        Sql &= "@Cutoff_E,"
        Sql &= "@OutIn_S,"
        Sql &= "@OutIn_E,"
        Sql &= "@Fks_LW,"
        Sql &= "@Fks_DW,"
        Sql &= "@Fks_RW,"
        Sql &= "@Fks_UW,"
        Sql &= "@Fks_TekM1_KEI,"
        Sql &= "@Fks_TekM1_NUM,"
        Sql &= "@Fks_TekM1_LENG,"
        Sql &= "@Fks_TekM2_KEI,"
        Sql &= "@Fks_TekM2_NUM,"
        Sql &= "@Fks_TekM2_LENG,"
        Sql &= "@Fks_TekM3_KEI,"
        Sql &= "@Fks_TekM3_NUM,"
        Sql &= "@Fks_TekM3_LENG,"
        Sql &= "@Fks_TekS1_KEI,"
        Sql &= "@Fks_TekS1_NUM,"
        Sql &= "@Fks_TekS1_LENG,"
        Sql &= "@Fks_TekS2_KEI,"
        Sql &= "@Fks_TekS2_NUM,"
        Sql &= "@Fks_TekS2_LENG,"
        Sql &= "@Fks_TekH_KEI,"
        Sql &= "@Fks_TekH_NUM,"
        Sql &= "@Fks_TekH_LENG,"
        Sql &= "@Kbr_L,"
        Sql &= "@Kbr_D,"
        Sql &= "@Kbr_R,"
        Sql &= "@Kbr_U,"
        Sql &= "@Teichaku_St_Flag,"
        Sql &= "@Teichaku_En_Flag,"
        Sql &= "@Teichaku_St_KEI,"
        Sql &= "@Teichaku_St_U1,"
        Sql &= "@Teichaku_St_U2,"
        Sql &= "@Teichaku_St_U3,"
        Sql &= "@Teichaku_St_D1,"
        Sql &= "@Teichaku_St_D2,"
        Sql &= "@Teichaku_St_D3,"
        Sql &= "@Teichaku_En_KEI,"
        Sql &= "@Teichaku_En_U1,"
        Sql &= "@Teichaku_En_U2,"
        Sql &= "@Teichaku_En_U3,"
        Sql &= "@Teichaku_En_D1,"
        Sql &= "@Teichaku_En_D2,"
        Sql &= "@Teichaku_En_D3,"
        Sql &= "@OsaeS,"
        Sql &= "@SUIHEIS_S,"
        Sql &= "@SUIHEIS_E,"
        Sql &= "@DeLengS,"
        Sql &= "@Joint_SF,"
        Sql &= "@Joint_SL,"
        Sql &= "@Joint_EF,"
        Sql &= "@Joint_EL,"
        Sql &= "@Sigu_S,"
        Sql &= "@Sigu_E,"
        Sql &= "@FugoPos_FuseU_Flag,"
        Sql &= "@FugoPos_FuseU_Xpos,"
        Sql &= "@FugoPos_FuseU_Ypos,"
        Sql &= "@FugoPos_FuseD_Flag,"
        Sql &= "@FugoPos_FuseD_Xpos,"
        Sql &= "@FugoPos_FuseD_Ypos,"
        Sql &= "@FugoPos_JikuX_Flag,"
        Sql &= "@FugoPos_JikuX_Xpos,"
        Sql &= "@FugoPos_JikuX_Ypos,"
        Sql &= "@FugoPos_JikuY_Flag,"
        Sql &= "@FugoPos_JikuY_Xpos,"
        Sql &= "@FugoPos_JikuY_Ypos,"
        Sql &= "@GUID,"
        Sql &= "@AutoFlagS,"
        Sql &= "@AutoFlagE,"
        Sql &= "@Rebar_NigeS_U1,"
        Sql &= "@Rebar_NigeS_U2,"
        Sql &= "@Rebar_NigeS_U3,"
        Sql &= "@Rebar_NigeS_D1,"
        Sql &= "@Rebar_NigeS_D2,"
        Sql &= "@Rebar_NigeS_D3,"
        Sql &= "@Rebar_NigeE_U1,"
        Sql &= "@Rebar_NigeE_U2,"
        Sql &= "@Rebar_NigeE_U3,"
        Sql &= "@Rebar_NigeE_D1,"
        Sql &= "@Rebar_NigeE_D2,"
        Sql &= "@Rebar_NigeE_D3,"
        Sql &= "@Rebar_TopYocho_Tanbu,"
        Sql &= "@Rebar_TopYocho_Chuou,"
        Sql &= "@Rebar_AnchorMinLength,"
        Sql &= "@Rebar_Hara_Yocho,"
        Sql &= "@Rebar_Hara_MinKEI,"
        Sql &= "@Rebar_Hara_Teichaku)"

        Try

            ' Uses the same 1-based bound as the history phase. These recs and i are new variables
            ' local to the Try block.
            Dim recs As Integer = UBound(wdata)
            Dim i As Integer

            'SQLステートメント生成
            For i = 1 To recs

                'パラメーター初期化
                _command.Parameters.Clear()

                ' The single shared _command is reused for each record, so its parameters are
                ' cleared and added again on each pass; without the clear, names from the previous
                ' record would repeat.
                _command.Parameters.Add("@GID", DbType.Int32).Value = wdata(i).GroupId
                _command.Parameters.Add("@SNodeID", DbType.Int32).Value = wdata(i).SNodeID
                _command.Parameters.Add("@ENodeID", DbType.Int32).Value = wdata(i).ENodeID
                ' Column and field names differ here. Ho takes Correction, GID takes GroupId, and
                ' OsaeS takes SideHold.
                _command.Parameters.Add("@Ho", DbType.Int16).Value = wdata(i).Correction
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(i).Fugo
                _command.Parameters.Add("@ATT_Flag", DbType.Int16).Value = wdata(i).ATT.Flag
                _command.Parameters.Add("@ATT_HVID", DbType.Int32).Value = wdata(i).ATT.HVID
                _command.Parameters.Add("@SUIHEIRC_S", DbType.Double).Value = wdata(i).RcSlope.S
                _command.Parameters.Add("@SUIHEIRC_E", DbType.Double).Value = wdata(i).RcSlope.E
                _command.Parameters.Add("@DeLengRC", DbType.Double).Value = wdata(i).DeLengRC
                _command.Parameters.Add("@OffsetRC_SX", DbType.Double).Value = wdata(i).OffsetRC.SX
                _command.Parameters.Add("@OffsetRC_SY", DbType.Double).Value = wdata(i).OffsetRC.SY
                _command.Parameters.Add("@OffsetRC_SZ", DbType.Double).Value = wdata(i).OffsetRC.SZ
                _command.Parameters.Add("@OffsetRC_EX", DbType.Double).Value = wdata(i).OffsetRC.EX
                _command.Parameters.Add("@OffsetRC_EY", DbType.Double).Value = wdata(i).OffsetRC.EY
                _command.Parameters.Add("@OffsetRC_EZ", DbType.Double).Value = wdata(i).OffsetRC.EZ
                _command.Parameters.Add("@Cutoff_S", DbType.Double).Value = wdata(i).Cutoff.S
                _command.Parameters.Add("@Cutoff_E", DbType.Double).Value = wdata(i).Cutoff.E
                _command.Parameters.Add("@OutIn_S", DbType.String).Value = wdata(i).OutIn.S
                _command.Parameters.Add("@OutIn_E", DbType.String).Value = wdata(i).OutIn.E
                _command.Parameters.Add("@Fks_LW", DbType.Double).Value = wdata(i).Thickness.LW
                _command.Parameters.Add("@Fks_DW", DbType.Double).Value = wdata(i).Thickness.DW
                _command.Parameters.Add("@Fks_RW", DbType.Double).Value = wdata(i).Thickness.RW
                _command.Parameters.Add("@Fks_UW", DbType.Double).Value = wdata(i).Thickness.UW
                _command.Parameters.Add("@Fks_TekM1_KEI", DbType.String).Value = wdata(i).Thickness.TekM1.KEI
                _command.Parameters.Add("@Fks_TekM1_NUM", DbType.Int16).Value = wdata(i).Thickness.TekM1.NUM
                _command.Parameters.Add("@Fks_TekM1_LENG", DbType.Double).Value = wdata(i).Thickness.TekM1.LENG
                _command.Parameters.Add("@Fks_TekM2_KEI", DbType.String).Value = wdata(i).Thickness.TekM2.KEI
                _command.Parameters.Add("@Fks_TekM2_NUM", DbType.Int16).Value = wdata(i).Thickness.TekM2.NUM
                _command.Parameters.Add("@Fks_TekM2_LENG", DbType.Double).Value = wdata(i).Thickness.TekM2.LENG
                _command.Parameters.Add("@Fks_TekM3_KEI", DbType.String).Value = wdata(i).Thickness.TekM3.KEI
                _command.Parameters.Add("@Fks_TekM3_NUM", DbType.Int16).Value = wdata(i).Thickness.TekM3.NUM
                _command.Parameters.Add("@Fks_TekM3_LENG", DbType.Double).Value = wdata(i).Thickness.TekM3.LENG
                _command.Parameters.Add("@Fks_TekS1_KEI", DbType.String).Value = wdata(i).Thickness.TekS1.KEI
                _command.Parameters.Add("@Fks_TekS1_NUM", DbType.Int16).Value = wdata(i).Thickness.TekS1.NUM
                _command.Parameters.Add("@Fks_TekS1_LENG", DbType.Double).Value = wdata(i).Thickness.TekS1.LENG
                _command.Parameters.Add("@Fks_TekS2_KEI", DbType.String).Value = wdata(i).Thickness.TekS2.KEI
                _command.Parameters.Add("@Fks_TekS2_NUM", DbType.Int16).Value = wdata(i).Thickness.TekS2.NUM
                _command.Parameters.Add("@Fks_TekS2_LENG", DbType.Double).Value = wdata(i).Thickness.TekS2.LENG
                _command.Parameters.Add("@Fks_TekH_KEI", DbType.String).Value = wdata(i).Thickness.TekH.KEI
                _command.Parameters.Add("@Fks_TekH_NUM", DbType.Int16).Value = wdata(i).Thickness.TekH.NUM
                _command.Parameters.Add("@Fks_TekH_LENG", DbType.Double).Value = wdata(i).Thickness.TekH.LENG
                _command.Parameters.Add("@Kbr_L", DbType.Double).Value = wdata(i).Kbr.L
                _command.Parameters.Add("@Kbr_D", DbType.Double).Value = wdata(i).Kbr.D
                _command.Parameters.Add("@Kbr_R", DbType.Double).Value = wdata(i).Kbr.R
                _command.Parameters.Add("@Kbr_U", DbType.Double).Value = wdata(i).Kbr.U
                _command.Parameters.Add("@Teichaku_St_Flag", DbType.Int16).Value = wdata(i).Teichaku.St.Flag
                _command.Parameters.Add("@Teichaku_En_Flag", DbType.Int16).Value = wdata(i).Teichaku.En.Flag
                _command.Parameters.Add("@Teichaku_St_KEI", DbType.Int16).Value = wdata(i).Teichaku.St.KEI
                _command.Parameters.Add("@Teichaku_St_U1", DbType.Int16).Value = wdata(i).Teichaku.St.U1
                _command.Parameters.Add("@Teichaku_St_U2", DbType.Int16).Value = wdata(i).Teichaku.St.U2
                _command.Parameters.Add("@Teichaku_St_U3", DbType.Int16).Value = wdata(i).Teichaku.St.U3
                _command.Parameters.Add("@Teichaku_St_D1", DbType.Int16).Value = wdata(i).Teichaku.St.D1
                _command.Parameters.Add("@Teichaku_St_D2", DbType.Int16).Value = wdata(i).Teichaku.St.D2
                _command.Parameters.Add("@Teichaku_St_D3", DbType.Int16).Value = wdata(i).Teichaku.St.D3
                _command.Parameters.Add("@Teichaku_En_KEI", DbType.Int16).Value = wdata(i).Teichaku.En.KEI
                _command.Parameters.Add("@Teichaku_En_U1", DbType.Int16).Value = wdata(i).Teichaku.En.U1
                _command.Parameters.Add("@Teichaku_En_U2", DbType.Int16).Value = wdata(i).Teichaku.En.U2
                _command.Parameters.Add("@Teichaku_En_U3", DbType.Int16).Value = wdata(i).Teichaku.En.U3
                _command.Parameters.Add("@Teichaku_En_D1", DbType.Int16).Value = wdata(i).Teichaku.En.D1
                _command.Parameters.Add("@Teichaku_En_D2", DbType.Int16).Value = wdata(i).Teichaku.En.D2
                _command.Parameters.Add("@Teichaku_En_D3", DbType.Int16).Value = wdata(i).Teichaku.En.D3
                _command.Parameters.Add("@OsaeS", DbType.String).Value = wdata(i).SideHold
                _command.Parameters.Add("@SUIHEIS_S", DbType.Double).Value = wdata(i).SUIHEIS.S
                _command.Parameters.Add("@SUIHEIS_E", DbType.Double).Value = wdata(i).SUIHEIS.E
                _command.Parameters.Add("@DeLengS", DbType.Double).Value = wdata(i).DeLengS
                _command.Parameters.Add("@Joint_SF", DbType.Int16).Value = wdata(i).Joint.SF
                _command.Parameters.Add("@Joint_SL", DbType.Double).Value = wdata(i).Joint.SL
                _command.Parameters.Add("@Joint_EF", DbType.Int16).Value = wdata(i).Joint.EF
                _command.Parameters.Add("@Joint_EL", DbType.Double).Value = wdata(i).Joint.EL
                _command.Parameters.Add("@Sigu_S", DbType.Int16).Value = wdata(i).Sigu.S
                _command.Parameters.Add("@Sigu_E", DbType.Int16).Value = wdata(i).Sigu.E
                _command.Parameters.Add("@FugoPos_FuseU_Flag", DbType.String).Value = wdata(i).FugoPos.FuseU.Flag
                _command.Parameters.Add("@FugoPos_FuseU_Xpos", DbType.Double).Value = wdata(i).FugoPos.FuseU.Xpos
                _command.Parameters.Add("@FugoPos_FuseU_Ypos", DbType.Double).Value = wdata(i).FugoPos.FuseU.Ypos
                _command.Parameters.Add("@FugoPos_FuseD_Flag", DbType.String).Value = wdata(i).FugoPos.FuseD.Flag
                _command.Parameters.Add("@FugoPos_FuseD_Xpos", DbType.Double).Value = wdata(i).FugoPos.FuseD.Xpos
                _command.Parameters.Add("@FugoPos_FuseD_Ypos", DbType.Double).Value = wdata(i).FugoPos.FuseD.Ypos
                _command.Parameters.Add("@FugoPos_JikuX_Flag", DbType.String).Value = wdata(i).FugoPos.JikuX.Flag
                _command.Parameters.Add("@FugoPos_JikuX_Xpos", DbType.Double).Value = wdata(i).FugoPos.JikuX.Xpos
                _command.Parameters.Add("@FugoPos_JikuX_Ypos", DbType.Double).Value = wdata(i).FugoPos.JikuX.Ypos
                _command.Parameters.Add("@FugoPos_JikuY_Flag", DbType.String).Value = wdata(i).FugoPos.JikuY.Flag
                _command.Parameters.Add("@FugoPos_JikuY_Xpos", DbType.Double).Value = wdata(i).FugoPos.JikuY.Xpos
                _command.Parameters.Add("@FugoPos_JikuY_Ypos", DbType.Double).Value = wdata(i).FugoPos.JikuY.Ypos
                _command.Parameters.Add("@GUID", DbType.String).Value = wdata(i).GUID
                _command.Parameters.Add("@AutoFlagS", DbType.Int16).Value = wdata(i).AutoFlagS
                _command.Parameters.Add("@AutoFlagE", DbType.Int16).Value = wdata(i).AutoFlagE
                _command.Parameters.Add("@Rebar_NigeS_U1", DbType.Double).Value = wdata(i).Rebar.NigeS.U1
                _command.Parameters.Add("@Rebar_NigeS_U2", DbType.Double).Value = wdata(i).Rebar.NigeS.U2
                _command.Parameters.Add("@Rebar_NigeS_U3", DbType.Double).Value = wdata(i).Rebar.NigeS.U3
                _command.Parameters.Add("@Rebar_NigeS_D1", DbType.Double).Value = wdata(i).Rebar.NigeS.D1
                _command.Parameters.Add("@Rebar_NigeS_D2", DbType.Double).Value = wdata(i).Rebar.NigeS.D2
                _command.Parameters.Add("@Rebar_NigeS_D3", DbType.Double).Value = wdata(i).Rebar.NigeS.D3
                _command.Parameters.Add("@Rebar_NigeE_U1", DbType.Double).Value = wdata(i).Rebar.NigeE.U1
                _command.Parameters.Add("@Rebar_NigeE_U2", DbType.Double).Value = wdata(i).Rebar.NigeE.U2
                _command.Parameters.Add("@Rebar_NigeE_U3", DbType.Double).Value = wdata(i).Rebar.NigeE.U3
                _command.Parameters.Add("@Rebar_NigeE_D1", DbType.Double).Value = wdata(i).Rebar.NigeE.D1
                _command.Parameters.Add("@Rebar_NigeE_D2", DbType.Double).Value = wdata(i).Rebar.NigeE.D2
                _command.Parameters.Add("@Rebar_NigeE_D3", DbType.Double).Value = wdata(i).Rebar.NigeE.D3
                _command.Parameters.Add("@Rebar_TopYocho_Tanbu", DbType.Double).Value = wdata(i).Rebar.TopYocho.Tanbu
                _command.Parameters.Add("@Rebar_TopYocho_Chuou", DbType.Double).Value = wdata(i).Rebar.TopYocho.Chuou
                _command.Parameters.Add("@Rebar_AnchorMinLength", DbType.Double).Value = wdata(i).Rebar.AnchorMinLength
                _command.Parameters.Add("@Rebar_Hara_Yocho", DbType.Double).Value = wdata(i).Rebar.Hara.Yocho
                _command.Parameters.Add("@Rebar_Hara_MinKEI", DbType.Int16).Value = wdata(i).Rebar.Hara.MinKEI
                _command.Parameters.Add("@Rebar_Hara_Teichaku", DbType.Double).Value = wdata(i).Rebar.Hara.Teichaku

                ' The same INSERT text is set on every pass; only the parameter values change
                ' between records.
                _command.CommandText = Sql

                'レコード追加実行
                RtnCode = _command.ExecuteNonQuery

                ' ExecuteNonQuery returns the number of affected rows, which is 1 for a successful
                ' single-row INSERT, so 1 becomes 0 and 0 becomes 10000. Each pass overwrites
                ' RtnCode, so after the loop it reflects the last record.
                If RtnCode > 0 Then
                    RtnCode = 0
                Else
                    RtnCode = 10000
                End If

            Next

        Catch ex As SQLiteException
            ' The SQLite error code is returned unchanged, and unlike the branch below, no message
            ' is stored in _lastErrorMessage. Either exception ends the loop, so records after the
            ' failing one are not inserted.
            RtnCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RtnCode = 10000
        End Try

        If RtnCode <> 0 Then
            ' This method only ever clears _succeeded and never sets it to True, so one failure
            ' stays recorded across later successful calls here.
            _succeeded = False
        End If

        '後処理
        If AutoAccess Then Close()

        ' UpdateJobInfo runs only after a fully successful insert phase, and after the connection
        ' has been closed when AutoAccess is set.
        If RtnCode = 0 Then UpdateJobInfo()

        Return RtnCode

    End Function

#End Region

End Class
End Namespace
