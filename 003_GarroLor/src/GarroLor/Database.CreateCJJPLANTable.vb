Option Strict Off
Option Explicit On

Imports SCLib4

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' 柱梁継手Table生成
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateSchema() As Boolean
        ' Each column clause is appended to one CREATE TABLE statement, which ends only when the
        ' last clause closes the parenthesis.
        Dim Cmd As String
        ' Only the outer Catch sets this to False, so True means the CREATE and the clear that
        ' follows raised no exception.
        Dim status As Boolean = True
        ''柱梁継手
        Cmd = "CREATE TABLE  IF NOT EXISTS CJJPLAN( "
        ' ID is the primary key, so inserting two rows with the same ID fails on the second.
        Cmd &= "ID INTEGER(4) Primary Key,"

        ' SQLite does not enforce the length in TEXT(4) or INTEGER(2). These declare column
        ' affinity only, so longer values are stored as given.
        Cmd &= "KaiName TEXT(4) ,"
        Cmd &= "Fugo TEXT(32) ,"
        Cmd &= "prnFlag INTEGER(1) ,"
        Cmd &= "lockFlag INTEGER(1) ,"

        Cmd &= "Pat TEXT(2) ,"

        ' The Xshape and Yshape groups use the same suffixes in the same order. A column added to
        ' one group usually needs its twin in the other.
        Cmd &= "Xshape_KEI TEXT(2) ,"
        Cmd &= "Xshape_HH REAL ,"
        Cmd &= "Xshape_BB REAL ,"
        Cmd &= "Xshape_TW  REAL ,"
        Cmd &= "Xshape_TF REAL ,"
        Cmd &= "Xshape_RR REAL ,"
        Cmd &= "Xshape_MM INTEGER(3) ,"
        Cmd &= "Xshape_h3 REAL ,"
        Cmd &= "Xshape_h4 REAL ,"
        Cmd &= "Xshape_BltMei TEXT(4) ,"

        Cmd &= "Yshape_KEI TEXT(2) ,"
        Cmd &= "Yshape_HH REAL ,"
        Cmd &= "Yshape_BB REAL ,"
        Cmd &= "Yshape_TW  REAL ,"
        Cmd &= "Yshape_TF REAL ,"
        Cmd &= "Yshape_RR REAL ,"
        Cmd &= "Yshape_MM INTEGER(3) ,"
        Cmd &= "Yshape_h3 REAL ,"
        Cmd &= "Yshape_h4 REAL ,"
        Cmd &= "Yshape_BltMei TEXT(4) ,"

        Cmd &= "Mritu REAL ,"
        Cmd &= "SoeZai INTEGER(3) ,"
        Cmd &= "BltZai TEXT(6) ,"


        ' The FranX, WebX1 and WebX2 blocks repeat below as FranY, WebY1 and WebY2 with the same
        ' suffixes. Each direction ends with its own h34 pair.
        Cmd &= "FranX_Blt_nf INTEGER(2) ,"
        Cmd &= "FranX_Blt_mf INTEGER(2) ,"
        Cmd &= "FranX_KubiLen REAL ,"
        Cmd &= "FranX_g1 REAL ,"
        Cmd &= "FranX_g2 REAL ,"
        Cmd &= "FranX_PIT REAL ,"
        Cmd &= "FranX_aki REAL ,"
        Cmd &= "FranX_chidori INTEGER ,"
        Cmd &= "FranX_pl_Atu1 REAL ,"
        Cmd &= "FranX_pl_Wid1 REAL ,"
        Cmd &= "FranX_pl_Len1 REAL ,"
        Cmd &= "FranX_pl_Atu2 REAL ,"
        Cmd &= "FranX_pl_Wid2 REAL ,"
        Cmd &= "FranX_pl_Len2 REAL ,"

        Cmd &= "WebX1_Blt_mw INTEGER(2) ,"
        Cmd &= "WebX1_Blt_nw INTEGER(2) ,"
        Cmd &= "WebX1_KubiLen REAL ,"
        Cmd &= "WebX1_Pc REAL ,"
        Cmd &= "WebX1_pL REAL ,"
        Cmd &= "WebX1_Aki REAL ,"
        Cmd &= "WebX1_Aki0 REAL ,"
        Cmd &= "WebX1_pl_Atu REAL ,"
        Cmd &= "WebX1_pl_Wid REAL ,"
        Cmd &= "WebX1_pl_Len REAL ,"

        Cmd &= "WebX2_Blt_mw INTEGER(2) ,"
        Cmd &= "WebX2_Blt_nw INTEGER(2) ,"
        Cmd &= "WebX2_KubiLen REAL ,"
        Cmd &= "WebX2_Pc REAL ,"
        Cmd &= "WebX2_pL REAL ,"
        Cmd &= "WebX2_Aki REAL ,"
        Cmd &= "WebX2_Aki0 REAL ,"
        Cmd &= "WebX2_pl_Atu REAL ,"
        Cmd &= "WebX2_pl_Wid REAL ,"
        Cmd &= "WebX2_pl_Len REAL ,"
        Cmd &= "h34xL INTEGER(2) ,"
        Cmd &= "h34xR INTEGER(2) ,"

        Cmd &= "FranY_Blt_nf INTEGER(2) ,"
        Cmd &= "FranY_Blt_mf INTEGER(2) ,"
        Cmd &= "FranY_KubiLen REAL ,"
        Cmd &= "FranY_g1 REAL ,"
        Cmd &= "FranY_g2 REAL ,"
        Cmd &= "FranY_PIT REAL ,"
        Cmd &= "FranY_aki REAL ,"
        Cmd &= "FranY_chidori INTEGER ,"
        Cmd &= "FranY_pl_Atu1 REAL ,"
        Cmd &= "FranY_pl_Wid1 REAL ,"
        Cmd &= "FranY_pl_Len1 REAL ,"
        Cmd &= "FranY_pl_Atu2 REAL ,"
        Cmd &= "FranY_pl_Wid2 REAL ,"
        Cmd &= "FranY_pl_Len2 REAL ,"

        Cmd &= "WebY1_Blt_mw INTEGER(2) ,"
        Cmd &= "WebY1_Blt_nw INTEGER(2) ,"
        Cmd &= "WebY1_KubiLen REAL ,"
        Cmd &= "WebY1_Pc REAL ,"
        Cmd &= "WebY1_pL REAL ,"
        Cmd &= "WebY1_Aki REAL ,"
        Cmd &= "WebY1_Aki0 REAL ,"
        Cmd &= "WebY1_pl_Atu REAL ,"
        Cmd &= "WebY1_pl_Wid REAL ,"
        Cmd &= "WebY1_pl_Len REAL ,"

        Cmd &= "WebY2_Blt_mw INTEGER(2) ,"
        Cmd &= "WebY2_Blt_nw INTEGER(2) ,"
        Cmd &= "WebY2_KubiLen REAL ,"
        Cmd &= "WebY2_Pc REAL ,"
        Cmd &= "WebY2_pL REAL ,"
        Cmd &= "WebY2_Aki REAL ,"
        Cmd &= "WebY2_Aki0 REAL ,"
        Cmd &= "WebY2_pl_Atu REAL ,"
        Cmd &= "WebY2_pl_Wid REAL ,"
        Cmd &= "WebY2_pl_Len REAL ,"
        Cmd &= "h34yL INTEGER(2) ,"
        Cmd &= "h34yR INTEGER(2) ,"

        ' SQLite has no boolean storage class, so these columns take NUMERIC affinity and hold
        ' whatever numeric or text value is inserted.
        Cmd &= "CalFlag boolean ,"
        Cmd &= "H97Flag INTEGER ,"
        Cmd &= "MrituHosei REAL ,"
        Cmd &= "AlfaJ REAL ,"
        Cmd &= "Hantei boolean ,"

        Cmd &= "CalFlagX boolean ,"
        Cmd &= "CalFlagY boolean ,"
        Cmd &= "H97FlagX INTEGER ,"
        Cmd &= "H97FlagY INTEGER ,"
        Cmd &= "MrituHoseiX REAL ,"
        Cmd &= "MrituHoseiY REAL ,"
        Cmd &= "AlfaJX REAL ,"
        Cmd &= "AlfaJY REAL ,"
        Cmd &= "HanteiX boolean ,"
        Cmd &= "HanteiY boolean ,"

        '20200407追加
        Cmd &= "ActiveFlag INTEGER(1) ,"    'アクティブフラグ 1:ｱｸﾃｨﾌﾞ, 0(NULL):非ｱｸﾃｨﾌﾞ
        ' The final column has no trailing comma because its clause also closes the column list.
        Cmd &= "JCFugo TEXT(32) )"                   '柱梁継手シンボル名称

        Try
            _command.CommandText = Cmd
            ' With IF NOT EXISTS, an existing table keeps its old columns and this statement
            ' changes nothing. That is why the AddColumn calls follow.
            If (_command.ExecuteNonQuery() >= 0) Then

                ''20200407
                Try
                    ' These calls matter only for a CJJPLAN that existed before without these two
                    ' columns. Any exception from them is ignored here and leaves status
                    ' unchanged.
                    AddColumn("CJJPLAN", "ActiveFlag", "INTEGER(1)")
                    AddColumn("CJJPLAN", "JCFugo", "Text(32)")
                Catch ex As Exception
                End Try
                ' ClearTable is reached on every successful path, including when the table was
                ' already there before this call.
                ClearTable("CJJPLAN")


            End If
        Catch ex As Exception
            ' A failure of the CREATE statement or of ClearTable is reported only as False. The
            ' exception message is not kept anywhere.
            status = False
        End Try

        ' Callers get True or False only and no error code.
        Return status

    End Function

End Class
End Namespace
