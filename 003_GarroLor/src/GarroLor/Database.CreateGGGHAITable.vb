' Builds one SQLite CREATE TABLE IF NOT EXISTS statement for the GGGHAI table by string
' concatenation and runs it through the class's shared _command. When that run reports a negative
' result, the function tries to add eighteen Rebar columns in three separately guarded groups,
' then calls ClearTable on the table. The Boolean result is False only when an exception escapes
' that outer path. Failures inside the column groups are swallowed and leave the result True.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database
    '20220819 火打データの追加


    Private Function EnsureGgghaiTable() As Boolean
        Dim SQL As String
        ' Starts True and is lowered only by the outer Catch, so callers see False just for errors
        ' in setting or running the command or in ClearTable.
        Dim Flag As Boolean = True

        'データテーブルの作成
        SQL = "CREATE TABLE  If Not EXISTS GGGHAI( "

        ' SQLite reads the lengths in types such as Integer(8) or TEXT(32) only as part of the
        ' type name. They choose column affinity but do not limit the size of stored values.
        SQL = SQL & "GID Integer(8) Primary Key,"
        SQL = SQL & "SNodeID Integer(8) ,"
        SQL = SQL & "ENodeID Integer(8) ,"
        SQL = SQL & "Ho Integer(1) ,"
        SQL = SQL & "Fugo TEXT(32) ,"
        SQL = SQL & "ATT_Flag Integer(1) ,"
        SQL = SQL & "ATT_HVID Integer(8) ,"
        SQL = SQL & "SUIHEIRC_S REAL ,"
        SQL = SQL & "SUIHEIRC_E REAL ,"
        SQL = SQL & "DeLengRC REAL ,"
        SQL = SQL & "OffsetRC_SX REAL ,"
        SQL = SQL & "OffsetRC_SY REAL ,"
        SQL = SQL & "OffsetRC_SZ REAL ,"
        SQL = SQL & "OffsetRC_EX REAL ,"
        SQL = SQL & "OffsetRC_EY REAL ,"
        SQL = SQL & "OffsetRC_EZ REAL ,"
        SQL = SQL & "Cutoff_S REAL ,"
        SQL = SQL & "Cutoff_E REAL ,"
        SQL = SQL & "OutIn_S TEXT(1) ,"
        SQL = SQL & "OutIn_E TEXT(1) ,"

        SQL = SQL & "Fks_LW REAL ,"
        SQL = SQL & "Fks_DW REAL ,"
        SQL = SQL & "Fks_RW REAL ,"
        SQL = SQL & "Fks_UW REAL ,"
        SQL = SQL & "Fks_TekM1_KEI TEXT(10) ,"
        SQL = SQL & "Fks_TekM1_NUM Integer(3) ,"
        SQL = SQL & "Fks_TekM1_LENG REAL ,"
        SQL = SQL & "Fks_TekM2_KEI TEXT(10) ,"
        SQL = SQL & "Fks_TekM2_NUM Integer(3) ,"
        SQL = SQL & "Fks_TekM2_LENG REAL ,"
        SQL = SQL & "Fks_TekM3_KEI TEXT(10) ,"
        SQL = SQL & "Fks_TekM3_NUM Integer(3) ,"
        SQL = SQL & "Fks_TekM3_LENG REAL ,"
        SQL = SQL & "Fks_TekS1_KEI TEXT(10) ,"
        SQL = SQL & "Fks_TekS1_NUM Integer(3) ,"
        SQL = SQL & "Fks_TekS1_LENG REAL ,"
        SQL = SQL & "Fks_TekS2_KEI TEXT(10) ,"
        SQL = SQL & "Fks_TekS2_NUM Integer(3) ,"
        SQL = SQL & "Fks_TekS2_LENG REAL ,"
        SQL = SQL & "Fks_TekH_KEI TEXT(10) ,"
        SQL = SQL & "Fks_TekH_NUM Integer(3) ,"
        SQL = SQL & "Fks_TekH_LENG REAL ,"

        SQL = SQL & "Kbr_L REAL ,"
        SQL = SQL & "Kbr_D REAL ,"
        SQL = SQL & "Kbr_R REAL ,"
        SQL = SQL & "Kbr_U REAL ,"

        SQL = SQL & "Teichaku_St_Flag Integer(1) ,"
        SQL = SQL & "Teichaku_En_Flag Integer(1) ,"

        ' The St block here and the En block below list the same seven column suffixes (KEI, U1 to
        ' U3, D1 to D3) in the same order.
        SQL = SQL & "Teichaku_St_KEI Integer(2) ,"
        SQL = SQL & "Teichaku_St_U1 Integer(1) ,"
        SQL = SQL & "Teichaku_St_U2 Integer(1) ,"
        SQL = SQL & "Teichaku_St_U3 Integer(1) ,"
        SQL = SQL & "Teichaku_St_D1 Integer(1) ,"
        SQL = SQL & "Teichaku_St_D2 Integer(1) ,"
        SQL = SQL & "Teichaku_St_D3 Integer(1) ,"

        SQL = SQL & "Teichaku_En_KEI Integer(2) ,"
        SQL = SQL & "Teichaku_En_U1 Integer(1) ,"
        SQL = SQL & "Teichaku_En_U2 Integer(1) ,"
        SQL = SQL & "Teichaku_En_U3 Integer(1) ,"
        SQL = SQL & "Teichaku_En_D1 Integer(1) ,"
        SQL = SQL & "Teichaku_En_D2 Integer(1) ,"
        SQL = SQL & "Teichaku_En_D3 Integer(1) ,"

        SQL = SQL & "OsaeS TEXT(1) ,"
        SQL = SQL & "SUIHEIS_S REAL ,"
        SQL = SQL & "SUIHEIS_E REAL ,"
        SQL = SQL & "DeLengS REAL ,"

        SQL = SQL & "Joint_SF Integer(1) ,"
        SQL = SQL & "Joint_SL REAL ,"
        SQL = SQL & "Joint_EF Integer(1) ,"
        SQL = SQL & "Joint_EL REAL ,"
        SQL = SQL & "Sigu_S Integer(1) ,"
        SQL = SQL & "Sigu_E Integer(1) ,"

        SQL = SQL & "FugoPos_FuseU_Flag TEXT(1) ,"
        SQL = SQL & "FugoPos_FuseU_Xpos REAL ,"
        SQL = SQL & "FugoPos_FuseU_Ypos REAL ,"
        SQL = SQL & "FugoPos_FuseD_Flag TEXT(1) ,"
        SQL = SQL & "FugoPos_FuseD_Xpos REAL ,"
        SQL = SQL & "FugoPos_FuseD_Ypos REAL ,"
        SQL = SQL & "FugoPos_JikuX_Flag TEXT(1) ,"
        SQL = SQL & "FugoPos_JikuX_Xpos REAL ,"
        SQL = SQL & "FugoPos_JikuX_Ypos REAL ,"
        SQL = SQL & "FugoPos_JikuY_Flag TEXT(1) ,"
        SQL = SQL & "FugoPos_JikuY_Xpos REAL ,"
        SQL = SQL & "FugoPos_JikuY_Ypos REAL ,"
        SQL = SQL & "GUID TEXT(32),"

        SQL = SQL & "AutoFlagS INTEGER(1) ,"
        SQL = SQL & "AutoFlagE INTEGER(1) ,"

        ' The eighteen Rebar columns from here to the end are the same ones the negative-result
        ' branch passes to AddColumn, with the same types and in the same order.
        SQL = SQL & "Rebar_NigeS_U1 REAL ,"
        SQL = SQL & "Rebar_NigeS_U2 REAL ,"
        SQL = SQL & "Rebar_NigeS_U3 REAL ,"
        SQL = SQL & "Rebar_NigeS_D1 REAL ,"
        SQL = SQL & "Rebar_NigeS_D2 REAL ,"
        SQL = SQL & "Rebar_NigeS_D3 REAL ,"
        SQL = SQL & "Rebar_NigeE_U1 REAL ,"
        SQL = SQL & "Rebar_NigeE_U2 REAL ,"
        SQL = SQL & "Rebar_NigeE_U3 REAL ,"
        SQL = SQL & "Rebar_NigeE_D1 REAL ,"
        SQL = SQL & "Rebar_NigeE_D2 REAL ,"
        SQL = SQL & "Rebar_NigeE_D3 REAL ,"
        SQL = SQL & "Rebar_TopYocho_Tanbu REAL ,"
        SQL = SQL & "Rebar_TopYocho_Chuou REAL ,"
        SQL = SQL & "Rebar_AnchorMinLength REAL ,"
        SQL = SQL & "Rebar_Hara_Yocho REAL ,"
        SQL = SQL & "Rebar_Hara_MinKEI INTEGER(1) ,"
        ' The closing parenthesis sits on the last column's line, so appending a column means
        ' moving it to the new last line. Otherwise the statement fails and the function returns
        ' False.
        SQL = SQL & "Rebar_Hara_Teichaku REAL)"

        Try

            ' The shared _command's CommandText is overwritten here and is not restored
            ' afterwards.
            _command.CommandText = SQL
            ' Only a negative value from ExecuteNonQuery enters this branch; zero or positive
            ' counts skip AddColumn and ClearTable entirely.
            If _command.ExecuteNonQuery < 0 Then
                Dim tn As String = "GGGHAI"

                ' In each of the three Try groups, an exception from one AddColumn skips the rest
                ' of that group only. The next group still runs, and the error neither reaches the
                ' outer Catch nor changes Flag.
                Try
                    AddColumn(tn, "Rebar_NigeS_U1", "REAL") '20240305追加
                    AddColumn(tn, "Rebar_NigeS_U2", "REAL")
                    AddColumn(tn, "Rebar_NigeS_U3", "REAL")
                    AddColumn(tn, "Rebar_NigeS_D1", "REAL")
                    AddColumn(tn, "Rebar_NigeS_D2", "REAL")
                    AddColumn(tn, "Rebar_NigeS_D3", "REAL")
                    AddColumn(tn, "Rebar_NigeE_U1", "REAL")
                    AddColumn(tn, "Rebar_NigeE_U2", "REAL")
                    AddColumn(tn, "Rebar_NigeE_U3", "REAL")
                    AddColumn(tn, "Rebar_NigeE_D1", "REAL")
                    AddColumn(tn, "Rebar_NigeE_D2", "REAL")
                    AddColumn(tn, "Rebar_NigeE_D3", "REAL")
                Catch ex As Exception
                End Try
                Try
                    AddColumn(tn, "Rebar_TopYocho_Tanbu", "REAL") '20240722追加
                    AddColumn(tn, "Rebar_TopYocho_Chuou", "REAL")
                    AddColumn(tn, "Rebar_AnchorMinLength", "REAL")
                Catch ex As Exception
                End Try
                Try
                    AddColumn(tn, "Rebar_Hara_Yocho", "REAL") '20241023追加
                    AddColumn(tn, "Rebar_Hara_MinKEI", "INTEGER(1)")
                    AddColumn(tn, "Rebar_Hara_Teichaku", "REAL")
                Catch ex As Exception
                End Try

                ' Runs after all three groups whether or not any AddColumn call failed. An
                ' exception here is caught by the outer handler and makes the function return
                ' False.
                ClearTable(tn)
            End If

        Catch ex As Exception
            Flag = False
        End Try

        Return Flag
    End Function

End Class
End Namespace
