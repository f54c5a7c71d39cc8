' Creates the CCCHAI table in the SQLite database, if it does not already exist, by building one
' CREATE TABLE statement from string fragments and running it on the class's shared _command
' object. It reports success as True and any exception as False, so callers get a flag instead of
' an error.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

    Private Function CreateCccHaiTable() As Boolean

        ' The result starts as True and is changed only in the Catch block, so any run that throws
        ' nothing reports success.
        CreateCccHaiTable = True

        Dim sqlst As String

        ' With IF NOT EXISTS, an existing CCCHAI table and its rows are left untouched, and an
        ' existing table with other columns is not altered to match this list.
        sqlst = "CREATE TABLE  If Not EXISTS CCCHAI( "
        ' SQLite takes column affinity from the type name (INTEGER, TEXT, REAL) and does not
        ' enforce the sizes in parentheses, so TEXT(32) or Integer(8) does not cap stored values.
        sqlst = sqlst & "GID Integer(8) Primary Key,"
        sqlst = sqlst & "TNodeID Integer(8) ,"
        sqlst = sqlst & "BNodeID Integer(8) ,"
        sqlst = sqlst & "Fugo TEXT(32) ,"
        sqlst = sqlst & "AngleRC REAL ,"
        sqlst = sqlst & "OffsetRC_TX REAL ,"
        sqlst = sqlst & "OffsetRC_TY REAL ,"
        sqlst = sqlst & "OffsetRC_TZ REAL ,"
        sqlst = sqlst & "OffsetRC_BX REAL ,"
        sqlst = sqlst & "OffsetRC_BY REAL ,"
        sqlst = sqlst & "OffsetRC_BZ REAL ,"
        sqlst = sqlst & "Fks_LW REAL ,"
        sqlst = sqlst & "Fks_DW REAL ,"
        sqlst = sqlst & "Fks_RW REAL ,"
        sqlst = sqlst & "Fks_UW REAL ,"
        sqlst = sqlst & "Fks_MW REAL ,"
        ' The three M groups and the two S groups each use the same three columns: KEI as text,
        ' NUM as an integer and LENG as a real.
        sqlst = sqlst & "Fks_TekM1_KEI TEXT(10) ,"
        sqlst = sqlst & "Fks_TekM1_NUM Integer(3) ,"
        sqlst = sqlst & "Fks_TekM1_LENG REAL ,"
        sqlst = sqlst & "Fks_TekM2_KEI TEXT(10) ,"
        sqlst = sqlst & "Fks_TekM2_NUM Integer(3) ,"
        sqlst = sqlst & "Fks_TekM2_LENG REAL ,"
        sqlst = sqlst & "Fks_TekM3_KEI TEXT(10) ,"
        sqlst = sqlst & "Fks_TekM3_NUM Integer(3) ,"
        sqlst = sqlst & "Fks_TekM3_LENG REAL ,"
        sqlst = sqlst & "Fks_TekS1_KEI TEXT(10) ,"
        sqlst = sqlst & "Fks_TekS1_NUM Integer(3) ,"
        sqlst = sqlst & "Fks_TekS1_LENG REAL ,"
        sqlst = sqlst & "Fks_TekS2_KEI TEXT(10) ,"
        sqlst = sqlst & "Fks_TekS2_NUM Integer(3) ,"
        sqlst = sqlst & "Fks_TekS2_LENG REAL ,"
        sqlst = sqlst & "Kbr_L REAL ,"
        sqlst = sqlst & "Kbr_D REAL ,"
        sqlst = sqlst & "Kbr_R REAL ,"
        sqlst = sqlst & "Kbr_U REAL ,"
        sqlst = sqlst & "Kbr_M REAL ,"
        ' The Top and Btm sets each have the same ten integer columns: KEI, EN, then two each of
        ' U, D, L and R.
        sqlst = sqlst & "Teichaku_Top_KEI Integer(2) ,"
        sqlst = sqlst & "Teichaku_Top_EN Integer(1) ,"
        sqlst = sqlst & "Teichaku_Top_U1 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Top_U2 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Top_D1 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Top_D2 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Top_L1 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Top_L2 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Top_R1 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Top_R2 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Btm_KEI Integer(2) ,"
        sqlst = sqlst & "Teichaku_Btm_EN Integer(1) ,"
        sqlst = sqlst & "Teichaku_Btm_U1 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Btm_U2 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Btm_D1 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Btm_D2 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Btm_L1 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Btm_L2 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Btm_R1 Integer(1) ,"
        sqlst = sqlst & "Teichaku_Btm_R2 Integer(1) ,"
        sqlst = sqlst & "AngleS_X REAL ,"
        sqlst = sqlst & "AngleS_Y REAL ,"
        sqlst = sqlst & "Joint_Flag Integer(1) ,"
        sqlst = sqlst & "Joint_Pos REAL ,"
        sqlst = sqlst & "Sigu_T Integer(1) ,"
        sqlst = sqlst & "Sigu_B Integer(1) ,"
        ' The four FugoPos groups each pair a one-character Flag with an X and a Y position.
        sqlst = sqlst & "FugoPos_FuseU_Flag TEXT(1) ,"
        sqlst = sqlst & "FugoPos_FuseU_Xpos REAL ,"
        sqlst = sqlst & "FugoPos_FuseU_Ypos REAL ,"
        sqlst = sqlst & "FugoPos_FuseD_Flag TEXT(1) ,"
        sqlst = sqlst & "FugoPos_FuseD_Xpos REAL ,"
        sqlst = sqlst & "FugoPos_FuseD_Ypos REAL ,"
        sqlst = sqlst & "FugoPos_JikuX_Flag TEXT(1) ,"
        sqlst = sqlst & "FugoPos_JikuX_Xpos REAL ,"
        sqlst = sqlst & "FugoPos_JikuX_Ypos REAL ,"
        sqlst = sqlst & "FugoPos_JikuY_Flag TEXT(1) ,"
        sqlst = sqlst & "FugoPos_JikuY_Xpos REAL ,"
        sqlst = sqlst & "FugoPos_JikuY_Ypos REAL ,"
        sqlst = sqlst & "GUID TEXT(32),"
        sqlst = sqlst & "AutoFlagT INTEGER(1),"
        ' Only this fragment closes the column list, so any column added after it must take this
        ' closing parenthesis, and the line before it needs a trailing comma.
        sqlst = sqlst & "AutoFlagB INTEGER(1))"

        Try

            ' _command must already be tied to an open connection, because this method only sets
            ' its text and runs it.
            _command.CommandText = sqlst

            ' ClearTable("CCCHAI") runs only when the call returns a negative count.
            If _command.ExecuteNonQuery() < 0 Then ClearTable("CCCHAI")

        Catch ex As Exception

            ' The exception is not rethrown or logged, so the False result is the caller's only
            ' sign of the failure.
            CreateCccHaiTable = False

        End Try

    End Function

End Class
End Namespace
