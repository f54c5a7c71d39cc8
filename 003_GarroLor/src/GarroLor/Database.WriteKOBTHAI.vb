' Writes KOBTHAI member records into an SQLite database through the shared command object of the
' Database class, and can also create and prepare a BRATHAI table. CreateBrathaiTable creates
' BRATHAI if it is absent. When execution reports a negative count, it appends three columns and
' then empties the table. WriteKOBTHAI opens the connection if needed and makes sure KOBTHAI and,
' under a development flag, four load tables exist. It then inserts one row per array element from
' index 1 upward with a single parameterized INSERT, followed by that element's load rows. Each
' step reports a status code where 0 means success, and the first nonzero code stops the loop,
' marks the object as failed and skips the job-info update.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Returns False only when an exception escapes to the outer Catch, meaning from the CREATE or
    ''' from ClearTable. Exceptions from the AddColumn calls are swallowed by their own Try blocks
    ''' and leave the result True.
    ''' </summary>
    Private Function CreateBrathaiTable() As Boolean
        Dim SQL As String
        Dim result As Boolean = True

        ' The If Not EXISTS guard means running this against a database that already has BRATHAI
        ' leaves the existing table and its rows as they are. SQLite accepts widths such as
        ' Integer(8) or TEXT(32) as type names but does not enforce them as limits.
        SQL = "CREATE TABLE  If Not EXISTS BRATHAI( "
        SQL += "GID Integer(8) Primary Key,"
        SQL += "SNodeID Integer(8) ,"
        SQL += "ENodeID Integer(8) ,"
        SQL += "Offset_SX REAL ,"
        SQL += "Offset_SY REAL ,"
        SQL += "Offset_EX REAL ,"
        SQL += "Offset_EY REAL ,"
        SQL += "Offset_SZ REAL ,"
        SQL += "Offset_EZ REAL ,"
        SQL += "Fugo TEXT(32) ,"
        SQL += "ATT_Flag Integer(1) ,"
        SQL += "ATT_HVID Integer(8) ,"
        SQL += "Sigu_S Integer(1) ,"
        SQL += "Sigu_E Integer(1) ,"
        SQL += "Angle REAL ,"
        SQL += "Stretch_S REAL ,"
        SQL += "Stretch_E REAL ,"
        SQL += "FugoPos_FuseU_Flag TEXT(1) ,"
        SQL += "FugoPos_FuseU_Xpos REAL ,"
        SQL += "FugoPos_FuseU_Ypos REAL ,"
        SQL += "FugoPos_FuseD_Flag TEXT(1) ,"
        SQL += "FugoPos_FuseD_Xpos REAL ,"
        SQL += "FugoPos_FuseD_Ypos REAL ,"
        SQL += "FugoPos_JikuX_Flag TEXT(1) ,"
        SQL += "FugoPos_JikuX_Xpos REAL ,"
        SQL += "FugoPos_JikuX_Ypos REAL ,"
        SQL += "FugoPos_JikuY_Flag TEXT(1) ,"
        SQL += "FugoPos_JikuY_Xpos REAL ,"
        SQL += "FugoPos_JikuY_Ypos REAL ,"
        SQL += "GUID TEXT(32),"
        SQL += "AutoFlagS INTEGER(1),"
        SQL += "AutoFlagE INTEGER(1),"
        ' Kind, Keijyo and GroupID are the same three columns the branch below adds one at a time,
        ' so a freshly created table already has them and a BRATHAI table lacking them receives
        ' them there.
        SQL += "Kind INTEGER(1),"
        SQL += "Keijyo INTEGER(1),"
        SQL += "GroupID INTEGER(8))"
        Try
            Me._command.CommandText = SQL
            ' Only a negative value returned from ExecuteNonQuery sends the code into the
            ' column-adding branch; zero or a positive count skips it and leaves the table's rows
            ' alone.
            Dim icount As Integer = Me._command.ExecuteNonQuery
            If icount < 0 Then
                Dim tblname As String = "BRATHAI"
                ' Each AddColumn call sits in its own Try, so an exception from one of them does
                ' not prevent the remaining two from being attempted.
                Try
                    Me.AddColumn(tblname, "Kind", "INTEGER(1)")
                Catch ex As Exception
                End Try
                Try
                    Me.AddColumn(tblname, "Keijyo", "INTEGER(1)")
                Catch ex As Exception
                End Try
                Try
                    Me.AddColumn(tblname, "GroupID", "INTEGER(8)")
                Catch ex As Exception
                End Try
                ' After the columns are added the table is emptied, so any rows BRATHAI held are
                ' discarded. If ClearTable throws, the outer Catch turns the result into False.
                ClearTable(tblname)
            End If
        Catch ex As Exception
            result = False
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Returns 0 on success, including when there is nothing to write. Otherwise it returns 10000
    ''' for a failed insert or a general exception, an SQLite error code, or the nonzero code from
    ''' one of the load-saving calls. The array is read from index 1, so element 0 is never written.
    ''' </summary>
    Public Function WriteKOBTHAI(ByVal wdata() As FileFormat.KOBTHAIxStructure) As Integer

        Dim SQL As String
        Dim result As Integer = 0
        ' When AutoAccess is True this method opens the connection itself and closes it on both
        ' the empty-input path and the normal path; when False the connection is left as the
        ' caller set it.
        If Me.AutoAccess = True Then
            '自動でオープンする
            Me.Open()
        End If

        '二次部材計算用のテーブルを作成する
        CreateKobthaiTable()

        ' The return values of the table-creation calls are not checked. The load tables are
        ' created only under this flag, the same flag that guards the load inserts inside the
        ' loop.
        If BasicTool.DevelopmentFlag.SecondaryMemberCalculationFlag = True Then
            'Ver1.4.2_Plus(89)
            '二次部材計算用テーブル作成
            CreatePointLoadTable()
            CreateLineLoadTable()
            CreateTriangleLoadTable()
            CreateTrapezoidLoadTable()
        End If

        ' OrElse keeps UBound from being called on Nothing. UBound below 1 counts as empty: an
        ' array holding only element 0 writes nothing and returns 0 without touching _succeeded or
        ' the job info.
        If wdata Is Nothing OrElse (UBound(wdata) < 1) Then
            '何もせず終了
            If Me.AutoAccess = True Then
                '自動でクローズする
                Me.Close()
            End If
        Else
            ' Column names here and placeholders in VALUES are paired by position. Adding a field
            ' means extending both lists and adding a parameter with the matching @ name in the
            ' loop.
            SQL = "INSERT INTO KOBTHAI("
            SQL += "GID,"
            SQL += "SNodeID,"
            SQL += "ENodeID,"
            SQL += "Fugo,"
            SQL += "OffsetRC_SX,"
            SQL += "OffsetRC_SY,"
            SQL += "OffsetRC_SZ,"
            SQL += "OffsetRC_EX,"
            SQL += "OffsetRC_EY,"
            SQL += "OffsetRC_EZ,"
            SQL += "Fks_LW,"
            SQL += "Fks_DW,"
            SQL += "Fks_RW,"
            SQL += "Fks_UW,"
            SQL += "Sigu_S,"
            SQL += "Sigu_E,"
            SQL += "Angle,"
            SQL += "OsaeS,"
            SQL += "FugoPos_FuseU_Flag,"
            SQL += "FugoPos_FuseU_Xpos,"
            SQL += "FugoPos_FuseU_Ypos,"
            SQL += "FugoPos_FuseD_Flag,"
            SQL += "FugoPos_FuseD_Xpos,"
            SQL += "FugoPos_FuseD_Ypos,"
            SQL += "GUID,"
            SQL += "AutoFlagS,"
            SQL += "AutoFlagE,"
            SQL += "Kbr_L,"
            SQL += "Kbr_D,"
            SQL += "Kbr_R,"
            SQL += "Kbr_U,"
            SQL += "Rebar_NigeS_U1,"
            SQL += "Rebar_NigeS_U2,"
            SQL += "Rebar_NigeS_U3,"
            SQL += "Rebar_NigeS_D1,"
            SQL += "Rebar_NigeS_D2,"
            SQL += "Rebar_NigeS_D3,"
            SQL += "Rebar_NigeE_U1,"
            SQL += "Rebar_NigeE_U2,"
            SQL += "Rebar_NigeE_U3,"
            SQL += "Rebar_NigeE_D1,"
            SQL += "Rebar_NigeE_D2,"
            SQL += "Rebar_NigeE_D3,"
            SQL += "Rebar_TopYocho_Tanbu,"
            SQL += "Rebar_TopYocho_Chuou,"
            SQL += "Rebar_AnchorMinLength,"
            SQL += "Rebar_Hara_Yocho,"
            SQL += "Rebar_Hara_MinKEI,"
            SQL += "Rebar_Hara_Teichaku)"

            SQL += " VALUES (  "
            SQL += "@GID,"
            SQL += "@SNodeID,"
            SQL += "@ENodeID,"
            SQL += "@Fugo,"
            SQL += "@OffsetRC_SX,"
            SQL += "@OffsetRC_SY,"
            SQL += "@OffsetRC_SZ,"
            SQL += "@OffsetRC_EX,"
            SQL += "@OffsetRC_EY,"
            SQL += "@OffsetRC_EZ,"
            SQL += "@Fks_LW,"
            SQL += "@Fks_DW,"
            SQL += "@Fks_RW,"
            SQL += "@Fks_UW,"
            SQL += "@Sigu_S,"
            SQL += "@Sigu_E,"
            SQL += "@Angle,"
            SQL += "@OsaeS,"
            SQL += "@FugoPos_FuseU_Flag,"
            SQL += "@FugoPos_FuseU_Xpos,"
            SQL += "@FugoPos_FuseU_Ypos,"
            SQL += "@FugoPos_FuseD_Flag,"
            SQL += "@FugoPos_FuseD_Xpos,"
            SQL += "@FugoPos_FuseD_Ypos,"
            SQL += "@GUID,"
            SQL += "@AutoFlagS,"
            SQL += "@AutoFlagE,"
            SQL += "@Kbr_L,"
            SQL += "@Kbr_D,"
            SQL += "@Kbr_R,"
            SQL += "@Kbr_U,"
            SQL += "@Rebar_NigeS_U1,"
            SQL += "@Rebar_NigeS_U2,"
            SQL += "@Rebar_NigeS_U3,"
            SQL += "@Rebar_NigeS_D1,"
            SQL += "@Rebar_NigeS_D2,"
            SQL += "@Rebar_NigeS_D3,"
            SQL += "@Rebar_NigeE_U1,"
            SQL += "@Rebar_NigeE_U2,"
            SQL += "@Rebar_NigeE_U3,"
            SQL += "@Rebar_NigeE_D1,"
            SQL += "@Rebar_NigeE_D2,"
            SQL += "@Rebar_NigeE_D3,"
            SQL += "@Rebar_TopYocho_Tanbu,"
            SQL += "@Rebar_TopYocho_Chuou,"
            SQL += "@Rebar_AnchorMinLength,"
            SQL += "@Rebar_Hara_Yocho,"
            SQL += "@Rebar_Hara_MinKEI,"
            SQL += "@Rebar_Hara_Teichaku)"

            ' This method begins no transaction of its own, and rows inserted before an early exit
            ' are not removed here.
            Try
                ' Example: with UBound 3, elements 1, 2 and 3 are inserted in turn. If element 2's
                ' insert reports 0 rows, result becomes 10000, element 3 is not attempted and
                ' element 1 stays as written.
                Dim count As Integer = UBound(wdata)
                Dim i As Integer


                For i = 1 To count
                    '検索SQLの設定
                    Me._command.Parameters.Clear()
                    ' Parameters are matched to placeholders by name, so the order of these Add
                    ' calls does not matter. The DbType given here decides how each value is
                    ' bound; for example, the Sigu, AutoFlag and MinKEI values are bound as Int16.
                    Me._command.Parameters.Add("@GID", DbType.Int32).Value = wdata(i).GID
                    Me._command.Parameters.Add("@SNodeID", DbType.Int32).Value = wdata(i).SNodeID
                    Me._command.Parameters.Add("@ENodeID", DbType.Int32).Value = wdata(i).ENodeID
                    Me._command.Parameters.Add("@Fugo", DbType.String).Value = wdata(i).Fugo
                    Me._command.Parameters.Add("@OffsetRC_SX", DbType.Double).Value = wdata(i).OffsetRC.SX
                    Me._command.Parameters.Add("@OffsetRC_SY", DbType.Double).Value = wdata(i).OffsetRC.SY
                    Me._command.Parameters.Add("@OffsetRC_SZ", DbType.Double).Value = wdata(i).OffsetRC.SZ
                    Me._command.Parameters.Add("@OffsetRC_EX", DbType.Double).Value = wdata(i).OffsetRC.EX
                    Me._command.Parameters.Add("@OffsetRC_EY", DbType.Double).Value = wdata(i).OffsetRC.EY
                    Me._command.Parameters.Add("@OffsetRC_EZ", DbType.Double).Value = wdata(i).OffsetRC.EZ
                    Me._command.Parameters.Add("@Fks_LW", DbType.Double).Value = wdata(i).Fks.LW
                    Me._command.Parameters.Add("@Fks_DW", DbType.Double).Value = wdata(i).Fks.DW
                    Me._command.Parameters.Add("@Fks_RW", DbType.Double).Value = wdata(i).Fks.RW
                    Me._command.Parameters.Add("@Fks_UW", DbType.Double).Value = wdata(i).Fks.UW
                    Me._command.Parameters.Add("@Sigu_S", DbType.Int16).Value = wdata(i).Sigu.S
                    Me._command.Parameters.Add("@Sigu_E", DbType.Int16).Value = wdata(i).Sigu.E
                    Me._command.Parameters.Add("@Angle", DbType.Double).Value = wdata(i).Angle
                    Me._command.Parameters.Add("@OsaeS", DbType.String).Value = wdata(i).OsaeS
                    Me._command.Parameters.Add("@FugoPos_FuseU_Flag", DbType.String).Value = wdata(i).FugoPos.FuseU.Flag
                    Me._command.Parameters.Add("@FugoPos_FuseU_Xpos", DbType.Double).Value = wdata(i).FugoPos.FuseU.Xpos
                    Me._command.Parameters.Add("@FugoPos_FuseU_Ypos", DbType.Double).Value = wdata(i).FugoPos.FuseU.Ypos
                    Me._command.Parameters.Add("@FugoPos_FuseD_Flag", DbType.String).Value = wdata(i).FugoPos.FuseD.Flag
                    Me._command.Parameters.Add("@FugoPos_FuseD_Xpos", DbType.Double).Value = wdata(i).FugoPos.FuseD.Xpos
                    Me._command.Parameters.Add("@FugoPos_FuseD_Ypos", DbType.Double).Value = wdata(i).FugoPos.FuseD.Ypos
                    Me._command.Parameters.Add("@GUID", DbType.String).Value = wdata(i).GUID
                    Me._command.Parameters.Add("@AutoFlagS", DbType.Int16).Value = wdata(i).AutoFlagS
                    Me._command.Parameters.Add("@AutoFlagE", DbType.Int16).Value = wdata(i).AutoFlagE
                    Me._command.Parameters.Add("@Kbr_L", DbType.Double).Value = wdata(i).Kbr.L
                    Me._command.Parameters.Add("@Kbr_D", DbType.Double).Value = wdata(i).Kbr.D
                    Me._command.Parameters.Add("@Kbr_R", DbType.Double).Value = wdata(i).Kbr.R
                    Me._command.Parameters.Add("@Kbr_U", DbType.Double).Value = wdata(i).Kbr.U


                    Me._command.Parameters.Add("@Rebar_NigeS_U1", DbType.Double).Value = wdata(i).Rebar.NigeS.U1
                    Me._command.Parameters.Add("@Rebar_NigeS_U2", DbType.Double).Value = wdata(i).Rebar.NigeS.U2
                    Me._command.Parameters.Add("@Rebar_NigeS_U3", DbType.Double).Value = wdata(i).Rebar.NigeS.U3
                    Me._command.Parameters.Add("@Rebar_NigeS_D1", DbType.Double).Value = wdata(i).Rebar.NigeS.D1
                    Me._command.Parameters.Add("@Rebar_NigeS_D2", DbType.Double).Value = wdata(i).Rebar.NigeS.D2
                    Me._command.Parameters.Add("@Rebar_NigeS_D3", DbType.Double).Value = wdata(i).Rebar.NigeS.D3

                    Me._command.Parameters.Add("@Rebar_NigeE_U1", DbType.Double).Value = wdata(i).Rebar.NigeE.U1
                    Me._command.Parameters.Add("@Rebar_NigeE_U2", DbType.Double).Value = wdata(i).Rebar.NigeE.U2
                    Me._command.Parameters.Add("@Rebar_NigeE_U3", DbType.Double).Value = wdata(i).Rebar.NigeE.U3
                    Me._command.Parameters.Add("@Rebar_NigeE_D1", DbType.Double).Value = wdata(i).Rebar.NigeE.D1
                    Me._command.Parameters.Add("@Rebar_NigeE_D2", DbType.Double).Value = wdata(i).Rebar.NigeE.D2
                    Me._command.Parameters.Add("@Rebar_NigeE_D3", DbType.Double).Value = wdata(i).Rebar.NigeE.D3

                    Me._command.Parameters.Add("@Rebar_TopYocho_Tanbu", DbType.Double).Value = wdata(i).Rebar.TopYocho.Tanbu
                    Me._command.Parameters.Add("@Rebar_TopYocho_Chuou", DbType.Double).Value = wdata(i).Rebar.TopYocho.Chuou
                    Me._command.Parameters.Add("@Rebar_AnchorMinLength", DbType.Double).Value = wdata(i).Rebar.AnchorMinLength


                    Me._command.Parameters.Add("@Rebar_Hara_Yocho", DbType.Double).Value = wdata(i).Rebar.Hara.Yocho
                    Me._command.Parameters.Add("@Rebar_Hara_MinKEI", DbType.Int16).Value = wdata(i).Rebar.Hara.MinKEI
                    Me._command.Parameters.Add("@Rebar_Hara_Teichaku", DbType.Double).Value = wdata(i).Rebar.Hara.Teichaku

                    ' The text is assigned on every pass, so the command carries this INSERT
                    ' whatever other calls on the shared command left in CommandText.
                    Me._command.CommandText = SQL
                    ' ExecuteNonQuery returns the number of inserted rows. One or more maps to 0
                    ' for success, while zero maps to the generic failure code 10000, which ends
                    ' the loop on the next line.
                    result = Me._command.ExecuteNonQuery
                    If result > 0 Then
                        result = 0
                    Else
                        result = 10000
                    End If
                    If result <> 0 Then Exit For

                    ' Under the development flag, each element's point, line, triangle and
                    ' trapezoid loads are written right after its own row, keyed by its GID. The
                    ' first nonzero code from these calls stops the loop and becomes the method's
                    ' result.
                    If BasicTool.DevelopmentFlag.SecondaryMemberCalculationFlag = True Then
                        'Ver1.4.2_Plus(89)
                        '二次部材計算
                        result = SaveBeamPoints(wdata(i).GID, wdata(i).LoadCase.LoadPoint)
                        If result <> 0 Then Exit For
                        result = InsertBeamLineLoads(wdata(i).GID, wdata(i).LoadCase.LoadLine)
                        If result <> 0 Then Exit For
                        result = InsertBeamTriangleLoads(wdata(i).GID, wdata(i).LoadCase.LoadTriangle)
                        If result <> 0 Then Exit For
                        result = InsertBeamTrapezoidLoads(wdata(i).GID, wdata(i).LoadCase.LoadTrapezoid)
                        If result <> 0 Then Exit For
                    End If
                Next
            Catch ex As SQLiteException
                ' An SQLite failure returns the provider's error code. _lastErrorMessage is not
                ' updated on this path, unlike the general exception path below.
                result = ex.ErrorCode
            Catch ex As Exception
                Me._lastErrorMessage = ex.Message
                result = 10000
            End Try
            ' This method only ever sets _succeeded to False, never to True, so one failed call
            ' leaves it False for the caller to inspect afterwards.
            If result <> 0 Then
                Me._succeeded = False
            End If

            If Me.AutoAccess = True Then
                '自動でクローズする
                Me.Close()
            End If
            ' UpdateJobInfo runs after the automatic close, and only when every element, together
            ' with its loads if enabled, was written without a nonzero code.
            If result = 0 Then UpdateJobInfo()
        End If
        Return result

    End Function

End Class
End Namespace
