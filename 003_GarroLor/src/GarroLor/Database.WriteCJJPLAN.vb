' Writes an array of plan structures into the SQLite table CJJPLAN, one row per element from index
' 1 up to the upper bound; element 0 is never written. One parameterized INSERT string naming
' every column is built once. For each element, the shared _command then has its parameters
' cleared and re-added from the structure's top-level and nested fields, and is executed. When
' AutoAccess is set, the method opens the connection itself and closes it on both the early-return
' and the normal path, and CreateSchema always runs first. An exception during the inserts stops
' the loop, becomes a nonzero result code and clears _succeeded; a fully successful write is
' followed by UpdateJobInfo and then WriteArrays.
Imports SCU.CommonConst
Imports SCU.DBCommon
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database
#Region "定数/変数"

#End Region
#Region "CJJPLAN　書き込み"
    ''' <summary>
    '''　CJJPLAN書き込み
    ''' </summary>
    ''' <param name="CJJPLANdata">書き込み内容を格納した構造体</param>
    ''' <returns>結果コード</returns>
    Public Function WriteCJJPLAN(ByVal CJJPLANdata() As FileFormat.CJJPLANxStructure) As Integer

        ' Result code returned to the caller. 0 means every row was inserted; a SQLite error code
        ' or 10000 means the loop stopped on an exception. Inside the loop it also briefly holds
        ' ExecuteNonQuery's row count, which is folded back to 0 after each successful insert.
        Dim lngResult As Integer = 0
        ' The INSERT text is built once before the loop and reused for every row; only the
        ' parameter values change from row to row.
        Dim strSQL As String
        ' Besides driving the loop, this index is the value written to the ID column, so IDs come
        ' from array positions and not from any field of the structure.
        Dim intLoop As Integer

        '自動access対応
        If AutoAccess = True Then
            ' With AutoAccess set, the method owns the connection for this one call: it opens here
            ' and closes both on the early return and after the loop. With AutoAccess off, the
            ' caller must already have the connection open and is left to close it.
            Open()
        End If

        ' Runs before the empty-input check, so the schema step happens even when no row is going
        ' to be written.
        CreateSchema()
        ' Element 0 is never written, so an array whose upper bound is 0 counts as empty, just
        ' like Nothing. Example: an array with upper bound 0 returns 0 at once, while one with
        ' upper bound 3 writes elements 1, 2 and 3.
        If CJJPLANdata Is Nothing OrElse UBound(CJJPLANdata) < 1 Then
            ' Closing here keeps the AutoAccess open/close pairing balanced on the early exit.
            If AutoAccess = True Then Call Me.Close()
            ' Returns 0 without calling UpdateJobInfo or WriteArrays, so empty input skips those
            ' follow-up steps and leaves _succeeded untouched.
            Return lngResult
        End If
        ' The column list and the VALUES placeholder list below must keep the same order and the
        ' same count, because SQL pairs them by position. Adding a column means editing this list,
        ' the placeholder list and the parameter block in the loop together.
        strSQL = "INSERT INTO CJJPLAN("
        strSQL = strSQL & "ID,"
        strSQL = strSQL & "KaiName,"
        strSQL = strSQL & "Fugo,"
        strSQL = strSQL & "prnFlag,"
        strSQL = strSQL & "lockFlag,"
        strSQL = strSQL & "Pat,"
        ' The Xshape_ columns and the later Yshape_ columns form two groups with the same layout,
        ' filled from the XShape and YShape members of the structure.
        strSQL = strSQL & "Xshape_KEI,"
        strSQL = strSQL & "Xshape_HH,"
        strSQL = strSQL & "Xshape_BB,"
        strSQL = strSQL & "Xshape_TW,"
        strSQL = strSQL & "Xshape_TF,"
        strSQL = strSQL & "Xshape_RR,"
        strSQL = strSQL & "Xshape_MM,"
        strSQL = strSQL & "Xshape_h3,"
        strSQL = strSQL & "Xshape_h4,"
        strSQL = strSQL & "Xshape_BltMei,"
        strSQL = strSQL & "Yshape_KEI,"
        strSQL = strSQL & "Yshape_HH,"
        strSQL = strSQL & "Yshape_BB,"
        strSQL = strSQL & "Yshape_TW,"
        strSQL = strSQL & "Yshape_TF,"
        strSQL = strSQL & "Yshape_RR,"
        strSQL = strSQL & "Yshape_MM,"
        strSQL = strSQL & "Yshape_h3,"
        strSQL = strSQL & "Yshape_h4,"
        strSQL = strSQL & "Yshape_BltMei,"
        strSQL = strSQL & "Mritu,"
        strSQL = strSQL & "SoeZai,"
        strSQL = strSQL & "BltZai,"
        ' The FranX_, WebX1_ and WebX2_ groups have the same layout as the FranY_, WebY1_ and
        ' WebY2_ groups further down, and each is taken from the matching nested member of the
        ' structure.
        strSQL = strSQL & "FranX_Blt_nf,"
        strSQL = strSQL & "FranX_Blt_mf,"
        strSQL = strSQL & "FranX_KubiLen,"
        strSQL = strSQL & "FranX_g1,"
        strSQL = strSQL & "FranX_g2,"
        strSQL = strSQL & "FranX_PIT,"
        strSQL = strSQL & "FranX_aki,"
        strSQL = strSQL & "FranX_chidori,"
        strSQL = strSQL & "FranX_pl_Atu1,"
        strSQL = strSQL & "FranX_pl_Wid1,"
        strSQL = strSQL & "FranX_pl_Len1,"
        strSQL = strSQL & "FranX_pl_Atu2,"
        strSQL = strSQL & "FranX_pl_Wid2,"
        strSQL = strSQL & "FranX_pl_Len2,"
        strSQL = strSQL & "WebX1_Blt_mw,"
        strSQL = strSQL & "WebX1_Blt_nw,"
        strSQL = strSQL & "WebX1_KubiLen,"
        strSQL = strSQL & "WebX1_Pc,"
        strSQL = strSQL & "WebX1_pL,"
        strSQL = strSQL & "WebX1_Aki,"
        strSQL = strSQL & "WebX1_Aki0,"
        strSQL = strSQL & "WebX1_pl_Atu,"
        strSQL = strSQL & "WebX1_pl_Wid,"
        strSQL = strSQL & "WebX1_pl_Len,"
        strSQL = strSQL & "WebX2_Blt_mw,"
        strSQL = strSQL & "WebX2_Blt_nw,"
        strSQL = strSQL & "WebX2_KubiLen,"
        strSQL = strSQL & "WebX2_Pc,"
        strSQL = strSQL & "WebX2_pL,"
        strSQL = strSQL & "WebX2_Aki,"
        strSQL = strSQL & "WebX2_Aki0,"
        strSQL = strSQL & "WebX2_pl_Atu,"
        strSQL = strSQL & "WebX2_pl_Wid,"
        strSQL = strSQL & "WebX2_pl_Len,"
        ' h34xL and h34xR, like h34yL and h34yR later, are top-level fields of the structure even
        ' though they sit between the nested groups.
        strSQL = strSQL & "h34xL,"
        strSQL = strSQL & "h34xR,"
        strSQL = strSQL & "FranY_Blt_nf,"
        strSQL = strSQL & "FranY_Blt_mf,"
        strSQL = strSQL & "FranY_KubiLen,"
        strSQL = strSQL & "FranY_g1,"
        strSQL = strSQL & "FranY_g2,"
        strSQL = strSQL & "FranY_PIT,"
        strSQL = strSQL & "FranY_aki,"
        strSQL = strSQL & "FranY_chidori,"
        strSQL = strSQL & "FranY_pl_Atu1,"
        strSQL = strSQL & "FranY_pl_Wid1,"
        strSQL = strSQL & "FranY_pl_Len1,"
        strSQL = strSQL & "FranY_pl_Atu2,"
        strSQL = strSQL & "FranY_pl_Wid2,"
        strSQL = strSQL & "FranY_pl_Len2,"
        strSQL = strSQL & "WebY1_Blt_mw,"
        strSQL = strSQL & "WebY1_Blt_nw,"
        strSQL = strSQL & "WebY1_KubiLen,"
        strSQL = strSQL & "WebY1_Pc,"
        strSQL = strSQL & "WebY1_pL,"
        strSQL = strSQL & "WebY1_Aki,"
        strSQL = strSQL & "WebY1_Aki0,"
        strSQL = strSQL & "WebY1_pl_Atu,"
        strSQL = strSQL & "WebY1_pl_Wid,"
        strSQL = strSQL & "WebY1_pl_Len,"
        strSQL = strSQL & "WebY2_Blt_mw,"
        strSQL = strSQL & "WebY2_Blt_nw,"
        strSQL = strSQL & "WebY2_KubiLen,"
        strSQL = strSQL & "WebY2_Pc,"
        strSQL = strSQL & "WebY2_pL,"
        strSQL = strSQL & "WebY2_Aki,"
        strSQL = strSQL & "WebY2_Aki0,"
        strSQL = strSQL & "WebY2_pl_Atu,"
        strSQL = strSQL & "WebY2_pl_Wid,"
        strSQL = strSQL & "WebY2_pl_Len,"
        strSQL = strSQL & "h34yL,"
        strSQL = strSQL & "h34yR,"
        ' From here on, most flag and value columns appear once as a general value and again as
        ' separate X and Y values.
        strSQL = strSQL & "CalFlag,"
        strSQL = strSQL & "H97Flag,"
        strSQL = strSQL & "MrituHosei,"
        strSQL = strSQL & "AlfaJ,"
        strSQL = strSQL & "Hantei,"
        strSQL = strSQL & "CalFlagX,"
        strSQL = strSQL & "CalFlagY,"
        strSQL = strSQL & "H97FlagX,"
        strSQL = strSQL & "H97FlagY,"
        strSQL = strSQL & "MrituHoseiX,"
        strSQL = strSQL & "MrituHoseiY,"
        strSQL = strSQL & "AlfaJX,"
        strSQL = strSQL & "AlfaJY,"
        strSQL = strSQL & "HanteiX,"
        strSQL = strSQL & "HanteiY,"
        strSQL = strSQL & "ActiveFlag,"
        strSQL = strSQL & "JCFugo)"
        ' Each placeholder name must match exactly the name used in the Parameters.Add calls in
        ' the loop, because the values are bound by name and not by position.
        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@ID,"
        strSQL = strSQL & "@KaiName,"
        strSQL = strSQL & "@Fugo,"
        strSQL = strSQL & "@prnFlag,"
        strSQL = strSQL & "@lockFlag,"
        strSQL = strSQL & "@Pat,"
        strSQL = strSQL & "@Xshape_KEI,"
        strSQL = strSQL & "@Xshape_HH,"
        strSQL = strSQL & "@Xshape_BB,"
        strSQL = strSQL & "@Xshape_TW,"
        strSQL = strSQL & "@Xshape_TF,"
        strSQL = strSQL & "@Xshape_RR,"
        strSQL = strSQL & "@Xshape_MM,"
        strSQL = strSQL & "@Xshape_h3,"
        strSQL = strSQL & "@Xshape_h4,"
        strSQL = strSQL & "@Xshape_BltMei,"
        strSQL = strSQL & "@Yshape_KEI,"
        strSQL = strSQL & "@Yshape_HH,"
        strSQL = strSQL & "@Yshape_BB,"
        strSQL = strSQL & "@Yshape_TW,"
        strSQL = strSQL & "@Yshape_TF,"
        strSQL = strSQL & "@Yshape_RR,"
        strSQL = strSQL & "@Yshape_MM,"
        strSQL = strSQL & "@Yshape_h3,"
        strSQL = strSQL & "@Yshape_h4,"
        strSQL = strSQL & "@Yshape_BltMei,"
        strSQL = strSQL & "@Mritu,"
        strSQL = strSQL & "@SoeZai,"
        strSQL = strSQL & "@BltZai,"
        strSQL = strSQL & "@FranX_Blt_nf,"
        strSQL = strSQL & "@FranX_Blt_mf,"
        strSQL = strSQL & "@FranX_KubiLen,"
        strSQL = strSQL & "@FranX_g1,"
        strSQL = strSQL & "@FranX_g2,"
        strSQL = strSQL & "@FranX_PIT,"
        strSQL = strSQL & "@FranX_aki,"
        strSQL = strSQL & "@FranX_chidori,"
        strSQL = strSQL & "@FranX_pl_Atu1,"
        strSQL = strSQL & "@FranX_pl_Wid1,"
        strSQL = strSQL & "@FranX_pl_Len1,"
        strSQL = strSQL & "@FranX_pl_Atu2,"
        strSQL = strSQL & "@FranX_pl_Wid2,"
        strSQL = strSQL & "@FranX_pl_Len2,"
        strSQL = strSQL & "@WebX1_Blt_mw,"
        strSQL = strSQL & "@WebX1_Blt_nw,"
        strSQL = strSQL & "@WebX1_KubiLen,"
        strSQL = strSQL & "@WebX1_Pc,"
        strSQL = strSQL & "@WebX1_pL,"
        strSQL = strSQL & "@WebX1_Aki,"
        strSQL = strSQL & "@WebX1_Aki0,"
        strSQL = strSQL & "@WebX1_pl_Atu,"
        strSQL = strSQL & "@WebX1_pl_Wid,"
        strSQL = strSQL & "@WebX1_pl_Len,"
        strSQL = strSQL & "@WebX2_Blt_mw,"
        strSQL = strSQL & "@WebX2_Blt_nw,"
        strSQL = strSQL & "@WebX2_KubiLen,"
        strSQL = strSQL & "@WebX2_Pc,"
        strSQL = strSQL & "@WebX2_pL,"
        strSQL = strSQL & "@WebX2_Aki,"
        strSQL = strSQL & "@WebX2_Aki0,"
        strSQL = strSQL & "@WebX2_pl_Atu,"
        strSQL = strSQL & "@WebX2_pl_Wid,"
        strSQL = strSQL & "@WebX2_pl_Len,"
        strSQL = strSQL & "@h34xL,"
        strSQL = strSQL & "@h34xR,"
        strSQL = strSQL & "@FranY_Blt_nf,"
        strSQL = strSQL & "@FranY_Blt_mf,"
        strSQL = strSQL & "@FranY_KubiLen,"
        strSQL = strSQL & "@FranY_g1,"
        strSQL = strSQL & "@FranY_g2,"
        strSQL = strSQL & "@FranY_PIT,"
        strSQL = strSQL & "@FranY_aki,"
        strSQL = strSQL & "@FranY_chidori,"
        strSQL = strSQL & "@FranY_pl_Atu1,"
        strSQL = strSQL & "@FranY_pl_Wid1,"
        strSQL = strSQL & "@FranY_pl_Len1,"
        strSQL = strSQL & "@FranY_pl_Atu2,"
        strSQL = strSQL & "@FranY_pl_Wid2,"
        strSQL = strSQL & "@FranY_pl_Len2,"
        strSQL = strSQL & "@WebY1_Blt_mw,"
        strSQL = strSQL & "@WebY1_Blt_nw,"
        strSQL = strSQL & "@WebY1_KubiLen,"
        strSQL = strSQL & "@WebY1_Pc,"
        strSQL = strSQL & "@WebY1_pL,"
        strSQL = strSQL & "@WebY1_Aki,"
        strSQL = strSQL & "@WebY1_Aki0,"
        strSQL = strSQL & "@WebY1_pl_Atu,"
        strSQL = strSQL & "@WebY1_pl_Wid,"
        strSQL = strSQL & "@WebY1_pl_Len,"
        strSQL = strSQL & "@WebY2_Blt_mw,"
        strSQL = strSQL & "@WebY2_Blt_nw,"
        strSQL = strSQL & "@WebY2_KubiLen,"
        strSQL = strSQL & "@WebY2_Pc,"
        strSQL = strSQL & "@WebY2_pL,"
        strSQL = strSQL & "@WebY2_Aki,"
        strSQL = strSQL & "@WebY2_Aki0,"
        strSQL = strSQL & "@WebY2_pl_Atu,"
        strSQL = strSQL & "@WebY2_pl_Wid,"
        strSQL = strSQL & "@WebY2_pl_Len,"
        strSQL = strSQL & "@h34yL,"
        strSQL = strSQL & "@h34yR,"
        strSQL = strSQL & "@CalFlag,"
        strSQL = strSQL & "@H97Flag,"
        strSQL = strSQL & "@MrituHosei,"
        strSQL = strSQL & "@AlfaJ,"
        strSQL = strSQL & "@Hantei,"
        strSQL = strSQL & "@CalFlagX,"
        strSQL = strSQL & "@CalFlagY,"
        strSQL = strSQL & "@H97FlagX,"
        strSQL = strSQL & "@H97FlagY,"
        strSQL = strSQL & "@MrituHoseiX,"
        strSQL = strSQL & "@MrituHoseiY,"
        strSQL = strSQL & "@AlfaJX,"
        strSQL = strSQL & "@AlfaJY,"
        strSQL = strSQL & "@HanteiX,"
        strSQL = strSQL & "@HanteiY,"
        strSQL = strSQL & "@ActiveFlag,"
        strSQL = strSQL & "@JCFugo)"

        ' Only the insert loop is inside the Try. The open, CreateSchema and the follow-up calls
        ' after End Try are not covered by these handlers.
        Try
            ' Rows are inserted one statement at a time, and the first exception ends the loop.
            ' Nothing in this method removes rows that were already inserted before the failure.
            For intLoop = 1 To UBound(CJJPLANdata)
                ' Parameters.Add appends to the shared _command's collection. Clearing first keeps
                ' each row from carrying the previous row's parameters along under duplicate
                ' names.
                _command.Parameters.Clear()
                ' ID is the loop index bound as Int16, so the third element written gets ID 3
                ' whatever its content.
                _command.Parameters.Add("@ID", DbType.Int16).Value = intLoop
                _command.Parameters.Add("@KaiName", DbType.String).Value = CJJPLANdata(intLoop).KaiName
                _command.Parameters.Add("@Fugo", DbType.String).Value = CJJPLANdata(intLoop).Fugo
                _command.Parameters.Add("@prnFlag", DbType.Int16).Value = CJJPLANdata(intLoop).prnFlag
                _command.Parameters.Add("@lockFlag", DbType.Int16).Value = CJJPLANdata(intLoop).lockFlag
                _command.Parameters.Add("@Pat", DbType.String).Value = CJJPLANdata(intLoop).Pat
                ' Each Add states the DbType used to send that field. If a field's type in the
                ' structure changes, the matching DbType here has to change with it.
                _command.Parameters.Add("@Xshape_KEI", DbType.String).Value = CJJPLANdata(intLoop).XShape.KEI
                _command.Parameters.Add("@Xshape_HH", DbType.Double).Value = CJJPLANdata(intLoop).XShape.HH
                _command.Parameters.Add("@Xshape_BB", DbType.Double).Value = CJJPLANdata(intLoop).XShape.BB
                _command.Parameters.Add("@Xshape_TW", DbType.Double).Value = CJJPLANdata(intLoop).XShape.TW
                _command.Parameters.Add("@Xshape_TF", DbType.Double).Value = CJJPLANdata(intLoop).XShape.TF
                _command.Parameters.Add("@Xshape_RR", DbType.Double).Value = CJJPLANdata(intLoop).XShape.RR
                _command.Parameters.Add("@Xshape_MM", DbType.Int16).Value = CJJPLANdata(intLoop).XShape.MM
                _command.Parameters.Add("@Xshape_h3", DbType.Double).Value = CJJPLANdata(intLoop).XShape.h3
                _command.Parameters.Add("@Xshape_h4", DbType.Double).Value = CJJPLANdata(intLoop).XShape.h4
                _command.Parameters.Add("@Xshape_BltMei", DbType.String).Value = CJJPLANdata(intLoop).XShape.BltMei
                _command.Parameters.Add("@Yshape_KEI", DbType.String).Value = CJJPLANdata(intLoop).YShape.KEI
                _command.Parameters.Add("@Yshape_HH", DbType.Double).Value = CJJPLANdata(intLoop).YShape.HH
                _command.Parameters.Add("@Yshape_BB", DbType.Double).Value = CJJPLANdata(intLoop).YShape.BB
                _command.Parameters.Add("@Yshape_TW", DbType.Double).Value = CJJPLANdata(intLoop).YShape.TW
                _command.Parameters.Add("@Yshape_TF", DbType.Double).Value = CJJPLANdata(intLoop).YShape.TF
                _command.Parameters.Add("@Yshape_RR", DbType.Double).Value = CJJPLANdata(intLoop).YShape.RR
                _command.Parameters.Add("@Yshape_MM", DbType.Int16).Value = CJJPLANdata(intLoop).YShape.MM
                _command.Parameters.Add("@Yshape_h3", DbType.Double).Value = CJJPLANdata(intLoop).YShape.h3
                _command.Parameters.Add("@Yshape_h4", DbType.Double).Value = CJJPLANdata(intLoop).YShape.h4
                _command.Parameters.Add("@Yshape_BltMei", DbType.String).Value = CJJPLANdata(intLoop).YShape.BltMei
                _command.Parameters.Add("@Mritu", DbType.Double).Value = CJJPLANdata(intLoop).Mritu
                _command.Parameters.Add("@SoeZai", DbType.Int16).Value = CJJPLANdata(intLoop).SoeZai
                _command.Parameters.Add("@BltZai", DbType.String).Value = CJJPLANdata(intLoop).BltZai
                ' Int16 and Double parameters are mixed within each nested group, so the DbType of
                ' each Add has to be checked one by one when editing a group.
                _command.Parameters.Add("@FranX_Blt_nf", DbType.Int16).Value = CJJPLANdata(intLoop).FranX.Blt_nf
                _command.Parameters.Add("@FranX_Blt_mf", DbType.Int16).Value = CJJPLANdata(intLoop).FranX.Blt_mf
                _command.Parameters.Add("@FranX_KubiLen", DbType.Double).Value = CJJPLANdata(intLoop).FranX.KubiLen
                _command.Parameters.Add("@FranX_g1", DbType.Double).Value = CJJPLANdata(intLoop).FranX.g1
                _command.Parameters.Add("@FranX_g2", DbType.Double).Value = CJJPLANdata(intLoop).FranX.g2
                _command.Parameters.Add("@FranX_PIT", DbType.Double).Value = CJJPLANdata(intLoop).FranX.PIT
                _command.Parameters.Add("@FranX_aki", DbType.Double).Value = CJJPLANdata(intLoop).FranX.Aki
                _command.Parameters.Add("@FranX_chidori", DbType.Int16).Value = CJJPLANdata(intLoop).FranX.chidori
                _command.Parameters.Add("@FranX_pl_Atu1", DbType.Double).Value = CJJPLANdata(intLoop).FranX.pl_Atu1
                _command.Parameters.Add("@FranX_pl_Wid1", DbType.Double).Value = CJJPLANdata(intLoop).FranX.pl_Wid1
                _command.Parameters.Add("@FranX_pl_Len1", DbType.Double).Value = CJJPLANdata(intLoop).FranX.pl_Len1
                _command.Parameters.Add("@FranX_pl_Atu2", DbType.Double).Value = CJJPLANdata(intLoop).FranX.pl_Atu2
                _command.Parameters.Add("@FranX_pl_Wid2", DbType.Double).Value = CJJPLANdata(intLoop).FranX.pl_Wid2
                _command.Parameters.Add("@FranX_pl_Len2", DbType.Double).Value = CJJPLANdata(intLoop).FranX.pl_Len2
                _command.Parameters.Add("@WebX1_Blt_mw", DbType.Int16).Value = CJJPLANdata(intLoop).WebX1.Blt_mw
                _command.Parameters.Add("@WebX1_Blt_nw", DbType.Int16).Value = CJJPLANdata(intLoop).WebX1.Blt_nw
                _command.Parameters.Add("@WebX1_KubiLen", DbType.Double).Value = CJJPLANdata(intLoop).WebX1.KubiLen
                _command.Parameters.Add("@WebX1_Pc", DbType.Double).Value = CJJPLANdata(intLoop).WebX1.Pc
                _command.Parameters.Add("@WebX1_pL", DbType.Double).Value = CJJPLANdata(intLoop).WebX1.pL
                _command.Parameters.Add("@WebX1_Aki", DbType.Double).Value = CJJPLANdata(intLoop).WebX1.Aki
                _command.Parameters.Add("@WebX1_Aki0", DbType.Double).Value = CJJPLANdata(intLoop).WebX1.Aki0
                _command.Parameters.Add("@WebX1_pl_Atu", DbType.Double).Value = CJJPLANdata(intLoop).WebX1.pl_Atu
                _command.Parameters.Add("@WebX1_pl_Wid", DbType.Double).Value = CJJPLANdata(intLoop).WebX1.pl_Wid
                _command.Parameters.Add("@WebX1_pl_Len", DbType.Double).Value = CJJPLANdata(intLoop).WebX1.pl_Len
                _command.Parameters.Add("@WebX2_Blt_mw", DbType.Int16).Value = CJJPLANdata(intLoop).WebX2.Blt_mw
                _command.Parameters.Add("@WebX2_Blt_nw", DbType.Int16).Value = CJJPLANdata(intLoop).WebX2.Blt_nw
                _command.Parameters.Add("@WebX2_KubiLen", DbType.Double).Value = CJJPLANdata(intLoop).WebX2.KubiLen
                _command.Parameters.Add("@WebX2_Pc", DbType.Double).Value = CJJPLANdata(intLoop).WebX2.Pc
                _command.Parameters.Add("@WebX2_pL", DbType.Double).Value = CJJPLANdata(intLoop).WebX2.pL
                _command.Parameters.Add("@WebX2_Aki", DbType.Double).Value = CJJPLANdata(intLoop).WebX2.Aki
                _command.Parameters.Add("@WebX2_Aki0", DbType.Double).Value = CJJPLANdata(intLoop).WebX2.Aki0
                _command.Parameters.Add("@WebX2_pl_Atu", DbType.Double).Value = CJJPLANdata(intLoop).WebX2.pl_Atu
                _command.Parameters.Add("@WebX2_pl_Wid", DbType.Double).Value = CJJPLANdata(intLoop).WebX2.pl_Wid
                _command.Parameters.Add("@WebX2_pl_Len", DbType.Double).Value = CJJPLANdata(intLoop).WebX2.pl_Len
                ' These two come straight from the structure, not from WebX2, even though they
                ' follow the WebX2 block.
                _command.Parameters.Add("@h34xL", DbType.Int16).Value = CJJPLANdata(intLoop).h34xL
                _command.Parameters.Add("@h34xR", DbType.Int16).Value = CJJPLANdata(intLoop).h34xR
                _command.Parameters.Add("@FranY_Blt_nf", DbType.Int16).Value = CJJPLANdata(intLoop).FranY.Blt_nf
                _command.Parameters.Add("@FranY_Blt_mf", DbType.Int16).Value = CJJPLANdata(intLoop).FranY.Blt_mf
                _command.Parameters.Add("@FranY_KubiLen", DbType.Double).Value = CJJPLANdata(intLoop).FranY.KubiLen
                _command.Parameters.Add("@FranY_g1", DbType.Double).Value = CJJPLANdata(intLoop).FranY.g1
                _command.Parameters.Add("@FranY_g2", DbType.Double).Value = CJJPLANdata(intLoop).FranY.g2
                _command.Parameters.Add("@FranY_PIT", DbType.Double).Value = CJJPLANdata(intLoop).FranY.PIT
                _command.Parameters.Add("@FranY_aki", DbType.Double).Value = CJJPLANdata(intLoop).FranY.Aki
                _command.Parameters.Add("@FranY_chidori", DbType.Int16).Value = CJJPLANdata(intLoop).FranY.chidori
                _command.Parameters.Add("@FranY_pl_Atu1", DbType.Double).Value = CJJPLANdata(intLoop).FranY.pl_Atu1
                _command.Parameters.Add("@FranY_pl_Wid1", DbType.Double).Value = CJJPLANdata(intLoop).FranY.pl_Wid1
                _command.Parameters.Add("@FranY_pl_Len1", DbType.Double).Value = CJJPLANdata(intLoop).FranY.pl_Len1
                _command.Parameters.Add("@FranY_pl_Atu2", DbType.Double).Value = CJJPLANdata(intLoop).FranY.pl_Atu2
                _command.Parameters.Add("@FranY_pl_Wid2", DbType.Double).Value = CJJPLANdata(intLoop).FranY.pl_Wid2
                _command.Parameters.Add("@FranY_pl_Len2", DbType.Double).Value = CJJPLANdata(intLoop).FranY.pl_Len2
                _command.Parameters.Add("@WebY1_Blt_mw", DbType.Int16).Value = CJJPLANdata(intLoop).WebY1.Blt_mw
                _command.Parameters.Add("@WebY1_Blt_nw", DbType.Int16).Value = CJJPLANdata(intLoop).WebY1.Blt_nw
                _command.Parameters.Add("@WebY1_KubiLen", DbType.Double).Value = CJJPLANdata(intLoop).WebY1.KubiLen
                _command.Parameters.Add("@WebY1_Pc", DbType.Double).Value = CJJPLANdata(intLoop).WebY1.Pc
                _command.Parameters.Add("@WebY1_pL", DbType.Double).Value = CJJPLANdata(intLoop).WebY1.pL
                _command.Parameters.Add("@WebY1_Aki", DbType.Double).Value = CJJPLANdata(intLoop).WebY1.Aki
                _command.Parameters.Add("@WebY1_Aki0", DbType.Double).Value = CJJPLANdata(intLoop).WebY1.Aki0
                _command.Parameters.Add("@WebY1_pl_Atu", DbType.Double).Value = CJJPLANdata(intLoop).WebY1.pl_Atu
                _command.Parameters.Add("@WebY1_pl_Wid", DbType.Double).Value = CJJPLANdata(intLoop).WebY1.pl_Wid
                _command.Parameters.Add("@WebY1_pl_Len", DbType.Double).Value = CJJPLANdata(intLoop).WebY1.pl_Len
                _command.Parameters.Add("@WebY2_Blt_mw", DbType.Int16).Value = CJJPLANdata(intLoop).WebY2.Blt_mw
                _command.Parameters.Add("@WebY2_Blt_nw", DbType.Int16).Value = CJJPLANdata(intLoop).WebY2.Blt_nw
                _command.Parameters.Add("@WebY2_KubiLen", DbType.Double).Value = CJJPLANdata(intLoop).WebY2.KubiLen
                _command.Parameters.Add("@WebY2_Pc", DbType.Double).Value = CJJPLANdata(intLoop).WebY2.Pc
                _command.Parameters.Add("@WebY2_pL", DbType.Double).Value = CJJPLANdata(intLoop).WebY2.pL
                _command.Parameters.Add("@WebY2_Aki", DbType.Double).Value = CJJPLANdata(intLoop).WebY2.Aki
                _command.Parameters.Add("@WebY2_Aki0", DbType.Double).Value = CJJPLANdata(intLoop).WebY2.Aki0
                _command.Parameters.Add("@WebY2_pl_Atu", DbType.Double).Value = CJJPLANdata(intLoop).WebY2.pl_Atu
                _command.Parameters.Add("@WebY2_pl_Wid", DbType.Double).Value = CJJPLANdata(intLoop).WebY2.pl_Wid
                _command.Parameters.Add("@WebY2_pl_Len", DbType.Double).Value = CJJPLANdata(intLoop).WebY2.pl_Len
                _command.Parameters.Add("@h34yL", DbType.Int16).Value = CJJPLANdata(intLoop).h34yL
                _command.Parameters.Add("@h34yR", DbType.Int16).Value = CJJPLANdata(intLoop).h34yR
                ' CalFlag, Hantei and their X and Y variants are bound as Boolean, while the
                ' H97Flag family and ActiveFlag are bound as Int16.
                _command.Parameters.Add("@CalFlag", DbType.Boolean).Value = CJJPLANdata(intLoop).CalFlag
                _command.Parameters.Add("@H97Flag", DbType.Int16).Value = CJJPLANdata(intLoop).H97Flag
                _command.Parameters.Add("@MrituHosei", DbType.Double).Value = CJJPLANdata(intLoop).MrituHosei
                _command.Parameters.Add("@AlfaJ", DbType.Double).Value = CJJPLANdata(intLoop).AlfaJ
                _command.Parameters.Add("@Hantei", DbType.Boolean).Value = CJJPLANdata(intLoop).Hantei
                _command.Parameters.Add("@CalFlagX", DbType.Boolean).Value = CJJPLANdata(intLoop).CalFlagX
                _command.Parameters.Add("@CalFlagY", DbType.Boolean).Value = CJJPLANdata(intLoop).CalFlagY
                _command.Parameters.Add("@H97FlagX", DbType.Int16).Value = CJJPLANdata(intLoop).H97FlagX
                _command.Parameters.Add("@H97FlagY", DbType.Int16).Value = CJJPLANdata(intLoop).H97FlagY
                _command.Parameters.Add("@MrituHoseiX", DbType.Double).Value = CJJPLANdata(intLoop).MrituHoseiX
                _command.Parameters.Add("@MrituHoseiY", DbType.Double).Value = CJJPLANdata(intLoop).MrituHoseiY
                _command.Parameters.Add("@AlfaJX", DbType.Double).Value = CJJPLANdata(intLoop).AlfaJX
                _command.Parameters.Add("@AlfaJY", DbType.Double).Value = CJJPLANdata(intLoop).AlfaJY
                _command.Parameters.Add("@HanteiX", DbType.Boolean).Value = CJJPLANdata(intLoop).HanteiX
                _command.Parameters.Add("@HanteiY", DbType.Boolean).Value = CJJPLANdata(intLoop).HanteiY
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = CJJPLANdata(intLoop).ActiveFlag
                _command.Parameters.Add("@JCFugo", DbType.String).Value = CJJPLANdata(intLoop).JCFugo
                ' The same string is reassigned on every pass; it must be in place before
                ' ExecuteNonQuery runs.
                _command.CommandText = strSQL
                ' ExecuteNonQuery returns the number of rows affected, which is 1 for a normal
                ' single-row insert.
                lngResult = _command.ExecuteNonQuery
                ' A positive row count is turned back into 0, so that after the loop lngResult
                ' reads as the success code and not as the last row count. Example: three inserts
                ' each returning 1 leave lngResult at 0.
                If lngResult > 0 Then
                    lngResult = 0
                End If
            Next
        Catch Ex As SQLiteException
            ' SQLite failures return the provider's error code as the result; _lastErrorMessage is
            ' not set on this path.
            lngResult = Ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' Any other exception gets the fixed code 10000, and its message is kept in
            ' _lastErrorMessage for the caller.
            lngResult = 10000
        End Try
        If lngResult <> 0 Then
            ' This method only clears _succeeded and never sets it back to True.
            _succeeded = False
        End If
        ' The connection is closed before UpdateJobInfo and WriteArrays run, so in AutoAccess mode
        ' those calls start with the connection this method opened already closed.
        If AutoAccess = True Then
            Call Me.Close()
        End If
        ' Follow-up work runs only when every row was inserted; any error code skips both calls.
        If lngResult = 0 Then
            Call UpdateJobInfo()
            ' WriteArrays receives the inverse of the development flag: a True flag gives
            ' WriteArrays(False), and anything else gives WriteArrays(True).
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 = True Then
                Call WriteArrays(False)
            Else
                Call WriteArrays(True)
            End If
        End If
        ' Returns 0 on success or on empty input, otherwise the SQLite error code or 10000.
        Return lngResult
    End Function
#End Region
End Class
End Namespace
