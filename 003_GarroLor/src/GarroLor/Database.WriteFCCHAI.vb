Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "XXXデータ書込処理"

    ''' <summary>
    ''' FCCHAIデータの書込みを行う
    ''' </summary>
    ''' <param name="wdata">FCCHAIデータ</param>
    ''' <returns>0=書込み成功, 0以外=エラー</returns>
    ''' <remarks></remarks>
    Public Function WriteFCCHAI(ByVal wdata() As FileFormat.FCCHAIxStructure) As Integer
        ' Return contract: 0 on success or empty input, 10000 for a zero-row insert or a
        ' non-SQLite exception, otherwise the SQLite error code.
        Dim Error_Code As Integer = 0
        ' Built once and reused as the command text for every record.
        Dim sSQL As String

        ' データベース接続確認
        If AutoAccess Then Call Open()

        ' テーブルの準備
        Call CreateFCCHAITable()

        ' Slot 0 of wdata is never written, so an array holding only element 0 counts as empty.
        ' That case returns 0 without inserting anything and without calling UpdateJobInfo, even
        ' though the table has already been prepared.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            ' データなし
            If AutoAccess Then Call Close()
            ' Error_Code still holds its initial 0 here. Close is guarded by the same AutoAccess
            ' flag as the Open at the top, so when AutoAccess is False the connection is left
            ' exactly as the caller had it.
            Return Error_Code
        End If

        ' SQL文の設定
        sSQL = "INSERT INTO FCCHAI("
        ' The column list below and the VALUES list must keep the same count and order, because
        ' columns pair with placeholders by position. Parameters are bound by name, so the order
        ' of the Add calls does not matter.
        sSQL = sSQL & "GID,"
        ' Together with GID on the line above, these lines name 68 columns. The VALUES list below
        ' has 68 placeholders, and the loop adds 68 parameters, so a new column needs a line in
        ' all three places.
        sSQL = sSQL & "NodeID,"
        sSQL = sSQL & "Fugo,"
        sSQL = sSQL & "Angle,"
        ' Level_KKAI is bound as Int16 in the loop, while its two KLVL siblings are bound as
        ' Double.
        sSQL = sSQL & "Level_KKAI,"
        sSQL = sSQL & "Level_KLVL,"
        sSQL = sSQL & "Level_KLVL2,"
        sSQL = sSQL & "Offset_X,"
        sSQL = sSQL & "Offset_Y,"
        ' Every Fks_ column, these five widths and the Tek groups that follow, is read from the
        ' record's Thickness member.
        sSQL = sSQL & "Fks_LW,"
        sSQL = sSQL & "Fks_DW,"
        sSQL = sSQL & "Fks_RW,"
        sSQL = sSQL & "Fks_UW,"
        sSQL = sSQL & "Fks_MW,"
        ' Five Tek groups follow: M1, M2, M3, S1 and S2. Each is a KEI, NUM and LENG triple bound
        ' as String, Int16 and Double, which makes 15 columns in all.
        sSQL = sSQL & "Fks_TekM1_KEI,"
        sSQL = sSQL & "Fks_TekM1_NUM,"
        sSQL = sSQL & "Fks_TekM1_LENG,"
        sSQL = sSQL & "Fks_TekM2_KEI,"
        sSQL = sSQL & "Fks_TekM2_NUM,"
        sSQL = sSQL & "Fks_TekM2_LENG,"
        sSQL = sSQL & "Fks_TekM3_KEI,"
        sSQL = sSQL & "Fks_TekM3_NUM,"
        sSQL = sSQL & "Fks_TekM3_LENG,"
        sSQL = sSQL & "Fks_TekS1_KEI,"
        sSQL = sSQL & "Fks_TekS1_NUM,"
        sSQL = sSQL & "Fks_TekS1_LENG,"
        sSQL = sSQL & "Fks_TekS2_KEI,"
        sSQL = sSQL & "Fks_TekS2_NUM,"
        sSQL = sSQL & "Fks_TekS2_LENG,"
        ' The Teichaku block has two sides, Top and Btm, each with the same ten fields from KEI
        ' and EN through U1 to R2. All 20 of these columns are bound as Int16.
        sSQL = sSQL & "Teichaku_Top_KEI,"
        sSQL = sSQL & "Teichaku_Top_EN,"
        sSQL = sSQL & "Teichaku_Top_U1,"
        sSQL = sSQL & "Teichaku_Top_U2,"
        sSQL = sSQL & "Teichaku_Top_D1,"
        sSQL = sSQL & "Teichaku_Top_D2,"
        sSQL = sSQL & "Teichaku_Top_L1,"
        sSQL = sSQL & "Teichaku_Top_L2,"
        sSQL = sSQL & "Teichaku_Top_R1,"
        sSQL = sSQL & "Teichaku_Top_R2,"
        sSQL = sSQL & "Teichaku_Btm_KEI,"
        sSQL = sSQL & "Teichaku_Btm_EN,"
        sSQL = sSQL & "Teichaku_Btm_U1,"
        sSQL = sSQL & "Teichaku_Btm_U2,"
        sSQL = sSQL & "Teichaku_Btm_D1,"
        sSQL = sSQL & "Teichaku_Btm_D2,"
        sSQL = sSQL & "Teichaku_Btm_L1,"
        sSQL = sSQL & "Teichaku_Btm_L2,"
        sSQL = sSQL & "Teichaku_Btm_R1,"
        sSQL = sSQL & "Teichaku_Btm_R2,"
        ' Kbr_L, D, R, U and M take the five Double values of the record's Kbr member.
        sSQL = sSQL & "Kbr_L,"
        sSQL = sSQL & "Kbr_D,"
        sSQL = sSQL & "Kbr_R,"
        sSQL = sSQL & "Kbr_U,"
        sSQL = sSQL & "Kbr_M,"
        ' Four FugoPos groups follow: FuseU, FuseD, JikuX and JikuY. Each gives a Flag bound as
        ' String and an X and Y position bound as Double, so 12 columns in all.
        sSQL = sSQL & "FugoPos_FuseU_Flag,"
        sSQL = sSQL & "FugoPos_FuseU_Xpos,"
        sSQL = sSQL & "FugoPos_FuseU_Ypos,"
        sSQL = sSQL & "FugoPos_FuseD_Flag,"
        sSQL = sSQL & "FugoPos_FuseD_Xpos,"
        sSQL = sSQL & "FugoPos_FuseD_Ypos,"
        sSQL = sSQL & "FugoPos_JikuX_Flag,"
        sSQL = sSQL & "FugoPos_JikuX_Xpos,"
        sSQL = sSQL & "FugoPos_JikuX_Ypos,"
        sSQL = sSQL & "FugoPos_JikuY_Flag,"
        sSQL = sSQL & "FugoPos_JikuY_Xpos,"
        sSQL = sSQL & "FugoPos_JikuY_Ypos,"
        sSQL = sSQL & "GUID,"
        sSQL = sSQL & "AutoFlagB)"
        sSQL = sSQL & " VALUES (  "
        ' Each placeholder is its column name with @ in front. The Add calls in the loop must use
        ' exactly these names to bind a value to each one.
        sSQL = sSQL & "@GID,"
        sSQL = sSQL & "@NodeID,"
        sSQL = sSQL & "@Fugo,"
        sSQL = sSQL & "@Angle,"
        sSQL = sSQL & "@Level_KKAI,"
        sSQL = sSQL & "@Level_KLVL,"
        sSQL = sSQL & "@Level_KLVL2,"
        sSQL = sSQL & "@Offset_X,"
        sSQL = sSQL & "@Offset_Y,"
        sSQL = sSQL & "@Fks_LW,"
        sSQL = sSQL & "@Fks_DW,"
        sSQL = sSQL & "@Fks_RW,"
        sSQL = sSQL & "@Fks_UW,"
        sSQL = sSQL & "@Fks_MW,"
        sSQL = sSQL & "@Fks_TekM1_KEI,"
        sSQL = sSQL & "@Fks_TekM1_NUM,"
        sSQL = sSQL & "@Fks_TekM1_LENG,"
        sSQL = sSQL & "@Fks_TekM2_KEI,"
        sSQL = sSQL & "@Fks_TekM2_NUM,"
        sSQL = sSQL & "@Fks_TekM2_LENG,"
        sSQL = sSQL & "@Fks_TekM3_KEI,"
        sSQL = sSQL & "@Fks_TekM3_NUM,"
        sSQL = sSQL & "@Fks_TekM3_LENG,"
        sSQL = sSQL & "@Fks_TekS1_KEI,"
        sSQL = sSQL & "@Fks_TekS1_NUM,"
        sSQL = sSQL & "@Fks_TekS1_LENG,"
        sSQL = sSQL & "@Fks_TekS2_KEI,"
        sSQL = sSQL & "@Fks_TekS2_NUM,"
        sSQL = sSQL & "@Fks_TekS2_LENG,"
        sSQL = sSQL & "@Teichaku_Top_KEI,"
        sSQL = sSQL & "@Teichaku_Top_EN,"
        sSQL = sSQL & "@Teichaku_Top_U1,"
        sSQL = sSQL & "@Teichaku_Top_U2,"
        sSQL = sSQL & "@Teichaku_Top_D1,"
        sSQL = sSQL & "@Teichaku_Top_D2,"
        sSQL = sSQL & "@Teichaku_Top_L1,"
        sSQL = sSQL & "@Teichaku_Top_L2,"
        sSQL = sSQL & "@Teichaku_Top_R1,"
        sSQL = sSQL & "@Teichaku_Top_R2,"
        sSQL = sSQL & "@Teichaku_Btm_KEI,"
        sSQL = sSQL & "@Teichaku_Btm_EN,"
        sSQL = sSQL & "@Teichaku_Btm_U1,"
        sSQL = sSQL & "@Teichaku_Btm_U2,"
        sSQL = sSQL & "@Teichaku_Btm_D1,"
        sSQL = sSQL & "@Teichaku_Btm_D2,"
        sSQL = sSQL & "@Teichaku_Btm_L1,"
        sSQL = sSQL & "@Teichaku_Btm_L2,"
        sSQL = sSQL & "@Teichaku_Btm_R1,"
        sSQL = sSQL & "@Teichaku_Btm_R2,"
        sSQL = sSQL & "@Kbr_L,"
        sSQL = sSQL & "@Kbr_D,"
        sSQL = sSQL & "@Kbr_R,"
        sSQL = sSQL & "@Kbr_U,"
        sSQL = sSQL & "@Kbr_M,"
        sSQL = sSQL & "@FugoPos_FuseU_Flag,"
        sSQL = sSQL & "@FugoPos_FuseU_Xpos,"
        sSQL = sSQL & "@FugoPos_FuseU_Ypos,"
        sSQL = sSQL & "@FugoPos_FuseD_Flag,"
        sSQL = sSQL & "@FugoPos_FuseD_Xpos,"
        sSQL = sSQL & "@FugoPos_FuseD_Ypos,"
        sSQL = sSQL & "@FugoPos_JikuX_Flag,"
        sSQL = sSQL & "@FugoPos_JikuX_Xpos,"
        sSQL = sSQL & "@FugoPos_JikuX_Ypos,"
        sSQL = sSQL & "@FugoPos_JikuY_Flag,"
        sSQL = sSQL & "@FugoPos_JikuY_Xpos,"
        sSQL = sSQL & "@FugoPos_JikuY_Ypos,"
        sSQL = sSQL & "@GUID,"
        sSQL = sSQL & "@AutoFlagB)"

        ' Only the insert loop is inside this Try, and neither catch rethrows. Whatever the
        ' outcome, control reaches the _succeeded check, the Close and the return below.
        Try
            ' Records start at index 1. The loop continues after a zero-row result, and each pass
            ' overwrites Error_Code, so unless an exception occurs the returned code reflects only
            ' the last record. Rows inserted before a later record throws are kept, since nothing
            ' here undoes them.
            For ii As Integer = 1 To UBound(wdata)
                ' パラメータの設定
                Call _command.Parameters.Clear()
                ' The GID column takes the record's GroupId4 value.
                _command.Parameters.Add("@GID", DbType.Int32).Value = wdata(ii).GID
                ' Each Add creates a fresh parameter in the collection cleared just above, so
                ' every execution sees each of the 68 names once.
                _command.Parameters.Add("@NodeID", DbType.Int32).Value = wdata(ii).NodeID
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(ii).Fugo
                _command.Parameters.Add("@Angle", DbType.Double).Value = wdata(ii).Angle
                _command.Parameters.Add("@Level_KKAI", DbType.Int16).Value = wdata(ii).Level.KKAI
                _command.Parameters.Add("@Level_KLVL", DbType.Double).Value = wdata(ii).Level.KLVL
                _command.Parameters.Add("@Level_KLVL2", DbType.Double).Value = wdata(ii).Level.KLVL2
                _command.Parameters.Add("@Offset_X", DbType.Double).Value = wdata(ii).Offset.X
                _command.Parameters.Add("@Offset_Y", DbType.Double).Value = wdata(ii).Offset.Y
                _command.Parameters.Add("@Fks_LW", DbType.Double).Value = wdata(ii).Thickness.LW
                _command.Parameters.Add("@Fks_DW", DbType.Double).Value = wdata(ii).Thickness.DW
                _command.Parameters.Add("@Fks_RW", DbType.Double).Value = wdata(ii).Thickness.RW
                _command.Parameters.Add("@Fks_UW", DbType.Double).Value = wdata(ii).Thickness.UW
                _command.Parameters.Add("@Fks_MW", DbType.Double).Value = wdata(ii).Thickness.MW
                ' The Tek KEI fields are bound as String, while the Teichaku KEI fields below are
                ' bound as Int16, so the two kinds of KEI column do not share a type.
                _command.Parameters.Add("@Fks_TekM1_KEI", DbType.String).Value = wdata(ii).Thickness.TekM1.KEI
                _command.Parameters.Add("@Fks_TekM1_NUM", DbType.Int16).Value = wdata(ii).Thickness.TekM1.NUM
                _command.Parameters.Add("@Fks_TekM1_LENG", DbType.Double).Value = wdata(ii).Thickness.TekM1.LENG
                _command.Parameters.Add("@Fks_TekM2_KEI", DbType.String).Value = wdata(ii).Thickness.TekM2.KEI
                _command.Parameters.Add("@Fks_TekM2_NUM", DbType.Int16).Value = wdata(ii).Thickness.TekM2.NUM
                _command.Parameters.Add("@Fks_TekM2_LENG", DbType.Double).Value = wdata(ii).Thickness.TekM2.LENG
                _command.Parameters.Add("@Fks_TekM3_KEI", DbType.String).Value = wdata(ii).Thickness.TekM3.KEI
                _command.Parameters.Add("@Fks_TekM3_NUM", DbType.Int16).Value = wdata(ii).Thickness.TekM3.NUM
                _command.Parameters.Add("@Fks_TekM3_LENG", DbType.Double).Value = wdata(ii).Thickness.TekM3.LENG
                _command.Parameters.Add("@Fks_TekS1_KEI", DbType.String).Value = wdata(ii).Thickness.TekS1.KEI
                _command.Parameters.Add("@Fks_TekS1_NUM", DbType.Int16).Value = wdata(ii).Thickness.TekS1.NUM
                _command.Parameters.Add("@Fks_TekS1_LENG", DbType.Double).Value = wdata(ii).Thickness.TekS1.LENG
                _command.Parameters.Add("@Fks_TekS2_KEI", DbType.String).Value = wdata(ii).Thickness.TekS2.KEI
                _command.Parameters.Add("@Fks_TekS2_NUM", DbType.Int16).Value = wdata(ii).Thickness.TekS2.NUM
                _command.Parameters.Add("@Fks_TekS2_LENG", DbType.Double).Value = wdata(ii).Thickness.TekS2.LENG
                ' Top and Btm read from separate members of Teichaku with otherwise identical
                ' field names. A line copied between the two blocks needs both the parameter name
                ' and the member path changed.
                _command.Parameters.Add("@Teichaku_Top_KEI", DbType.Int16).Value = wdata(ii).Teichaku.Top.KEI
                _command.Parameters.Add("@Teichaku_Top_EN", DbType.Int16).Value = wdata(ii).Teichaku.Top.EN
                _command.Parameters.Add("@Teichaku_Top_U1", DbType.Int16).Value = wdata(ii).Teichaku.Top.U1
                _command.Parameters.Add("@Teichaku_Top_U2", DbType.Int16).Value = wdata(ii).Teichaku.Top.U2
                _command.Parameters.Add("@Teichaku_Top_D1", DbType.Int16).Value = wdata(ii).Teichaku.Top.D1
                _command.Parameters.Add("@Teichaku_Top_D2", DbType.Int16).Value = wdata(ii).Teichaku.Top.D2
                _command.Parameters.Add("@Teichaku_Top_L1", DbType.Int16).Value = wdata(ii).Teichaku.Top.L1
                _command.Parameters.Add("@Teichaku_Top_L2", DbType.Int16).Value = wdata(ii).Teichaku.Top.L2
                _command.Parameters.Add("@Teichaku_Top_R1", DbType.Int16).Value = wdata(ii).Teichaku.Top.R1
                _command.Parameters.Add("@Teichaku_Top_R2", DbType.Int16).Value = wdata(ii).Teichaku.Top.R2
                _command.Parameters.Add("@Teichaku_Btm_KEI", DbType.Int16).Value = wdata(ii).Teichaku.Btm.KEI
                _command.Parameters.Add("@Teichaku_Btm_EN", DbType.Int16).Value = wdata(ii).Teichaku.Btm.EN
                _command.Parameters.Add("@Teichaku_Btm_U1", DbType.Int16).Value = wdata(ii).Teichaku.Btm.U1
                _command.Parameters.Add("@Teichaku_Btm_U2", DbType.Int16).Value = wdata(ii).Teichaku.Btm.U2
                _command.Parameters.Add("@Teichaku_Btm_D1", DbType.Int16).Value = wdata(ii).Teichaku.Btm.D1
                _command.Parameters.Add("@Teichaku_Btm_D2", DbType.Int16).Value = wdata(ii).Teichaku.Btm.D2
                _command.Parameters.Add("@Teichaku_Btm_L1", DbType.Int16).Value = wdata(ii).Teichaku.Btm.L1
                _command.Parameters.Add("@Teichaku_Btm_L2", DbType.Int16).Value = wdata(ii).Teichaku.Btm.L2
                _command.Parameters.Add("@Teichaku_Btm_R1", DbType.Int16).Value = wdata(ii).Teichaku.Btm.R1
                _command.Parameters.Add("@Teichaku_Btm_R2", DbType.Int16).Value = wdata(ii).Teichaku.Btm.R2
                _command.Parameters.Add("@Kbr_L", DbType.Double).Value = wdata(ii).Kbr.L
                _command.Parameters.Add("@Kbr_D", DbType.Double).Value = wdata(ii).Kbr.D
                _command.Parameters.Add("@Kbr_R", DbType.Double).Value = wdata(ii).Kbr.R
                _command.Parameters.Add("@Kbr_U", DbType.Double).Value = wdata(ii).Kbr.U
                _command.Parameters.Add("@Kbr_M", DbType.Double).Value = wdata(ii).Kbr.M
                ' The Flag fields are bound as String, while their Xpos and Ypos siblings are
                ' bound as Double.
                _command.Parameters.Add("@FugoPos_FuseU_Flag", DbType.String).Value = wdata(ii).FugoPos.FuseU.Flag
                _command.Parameters.Add("@FugoPos_FuseU_Xpos", DbType.Double).Value = wdata(ii).FugoPos.FuseU.Xpos
                _command.Parameters.Add("@FugoPos_FuseU_Ypos", DbType.Double).Value = wdata(ii).FugoPos.FuseU.Ypos
                _command.Parameters.Add("@FugoPos_FuseD_Flag", DbType.String).Value = wdata(ii).FugoPos.FuseD.Flag
                _command.Parameters.Add("@FugoPos_FuseD_Xpos", DbType.Double).Value = wdata(ii).FugoPos.FuseD.Xpos
                _command.Parameters.Add("@FugoPos_FuseD_Ypos", DbType.Double).Value = wdata(ii).FugoPos.FuseD.Ypos
                _command.Parameters.Add("@FugoPos_JikuX_Flag", DbType.String).Value = wdata(ii).FugoPos.JikuX.Flag
                _command.Parameters.Add("@FugoPos_JikuX_Xpos", DbType.Double).Value = wdata(ii).FugoPos.JikuX.Xpos
                _command.Parameters.Add("@FugoPos_JikuX_Ypos", DbType.Double).Value = wdata(ii).FugoPos.JikuX.Ypos
                _command.Parameters.Add("@FugoPos_JikuY_Flag", DbType.String).Value = wdata(ii).FugoPos.JikuY.Flag
                _command.Parameters.Add("@FugoPos_JikuY_Xpos", DbType.Double).Value = wdata(ii).FugoPos.JikuY.Xpos
                _command.Parameters.Add("@FugoPos_JikuY_Ypos", DbType.Double).Value = wdata(ii).FugoPos.JikuY.Ypos
                ' GUID is passed through as a String; this method neither generates nor checks it.
                ' Any constraint the table raises on it would arrive through the SQLiteException
                ' branch.
                _command.Parameters.Add("@GUID", DbType.String).Value = wdata(ii).GUID
                _command.Parameters.Add("@AutoFlagB", DbType.Int16).Value = wdata(ii).AutoFlagB

                ' コマンドの設定
                _command.CommandText = sSQL

                ' コマンドの実行
                Error_Code = _command.ExecuteNonQuery()

                ' ExecuteNonQuery returns the number of rows affected. One inserted row becomes 0
                ' (success), and zero rows becomes 10000.
                If Error_Code > 0 Then
                    ' Any positive row count maps to success. For example, a count of 1 becomes 0.
                    Error_Code = 0
                ElseIf Error_Code = 0 Then
                    ' A negative result matches neither branch and is kept as it is. Because it is
                    ' nonzero, it later clears _succeeded and skips UpdateJobInfo, just like an
                    ' error code.
                    Error_Code = 10000
                End If
            Next

        Catch ex As SQLiteException
            ' The SQLite error code is returned unchanged, and _lastErrorMessage is not updated in
            ' this branch.
            Error_Code = ex.ErrorCode
        Catch ex As Exception
            ' Any other exception is reported as 10000, the same code used for an insert that
            ' affected no rows, so the caller cannot tell the two apart by code alone.
            _lastErrorMessage = ex.Message
            ' The loop is abandoned at the failing record, so the records after it are never
            ' attempted.
            Error_Code = 10000
        End Try

        ' This method only ever clears _succeeded and never sets it back to True, so a failure
        ' here stays recorded after later successful calls.
        If Error_Code <> 0 Then
            ' By this point Error_Code is 0, 10000, an SQLite error code, or a negative count left
            ' by the last insert.
            _succeeded = False            ' エラー発生
        End If

        ' データベースの切断
        If AutoAccess Then Call Close()

        ' 成功なら更新情報の書換え
        If Error_Code = 0 Then Call UpdateJobInfo()

        ' Close has already been called when AutoAccess is set, so UpdateJobInfo runs after this
        ' method's own connection handling is finished. It runs only when the last insert
        ' succeeded and no exception occurred.
        Return Error_Code
    End Function

#End Region

End Class
End Namespace
