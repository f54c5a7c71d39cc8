' Saves an array of GJJPLAN records into the SQLite GJJPLAN table as part of the partial Database
' class. WriteGJJPLAN may open the connection, has the table prepared, builds one parameterized
' INSERT and runs it once per record through the shared _command. Failures become a single integer
' code and clear the shared _succeeded flag. Only when the code is zero does it then refresh job
' information and call WriteArrays, after any AutoAccess close.
Option Strict Off

Imports System.Data.SQLite
Imports SCLib4
Imports GarroLor.Funcs


Namespace GarroLor
Partial Public Class Database

#Region "GJJPLAN"
    ''' <summary>
    ''' Returns 0 on success or when there is nothing to write, the SQLite error code when the
    ''' provider throws, or 10000 for any other exception. Element 0 of the array is never written,
    ''' and record i is stored with ID i, so an array with UBound 3 yields rows with IDs 1, 2 and 3.
    ''' </summary>
    Public Function WriteGJJPLAN(ByVal GJJPLANdata() As FileFormat.GJJPLANxStructure) As Integer

        Dim errCode As Integer
        Dim sql As String

        Dim i As Integer

        ' Starting at 0 lets the empty-input path below report success.
        errCode = 0

        ' In AutoAccess mode the method manages the connection itself, and both return paths below
        ' close it again.
        If AutoAccess Then
            'データベースが未オープンの時オープンする.
            Me.Open()
        End If

        ' Runs before the empty check, so it is called even when no records are given.
        Call CreateGjjplanTable()
        ' UBound < 1 covers an array holding only element 0, which the loop would skip anyway; a
        ' zero-length array has UBound -1 and also ends here.
        If GJJPLANdata Is Nothing OrElse UBound(GJJPLANdata) < 1 Then
            'データなしの時終了
            If AutoAccess Then
                'データベースがオープンしている時クローズする.
                Me.Close()
            End If
            Return errCode
        End If


        'INSERT文の作成
        sql = "INSERT INTO GJJPLAN("  'GJJPLANテーブルに接続する
        ' Columns here must stay in the same order as the placeholders in the VALUES list, so
        ' adding or removing a column means editing both lists and the parameter block in the
        ' loop.
        sql = sql & "ID,"  'ID
        sql = sql & "KaiName,"  'KaiName
        sql = sql & "Fugo,"  'Fugo
        sql = sql & "prnFlag,"  'prnFlag
        sql = sql & "lockFlag,"  'lockFlag
        sql = sql & "Shape_KEI,"  'Shape_KEI
        sql = sql & "Shape_HH,"  'Shape_HH
        sql = sql & "Shape_BB,"  'Shape_BB
        sql = sql & "Shape_TW,"  'Shape_TW
        sql = sql & "Shape_TF,"  'Shape_TF
        sql = sql & "Shape_RR,"  'Shape_RR
        sql = sql & "Shape_MM,"  'Shape_MM
        sql = sql & "Shape_BltMei,"  'Shape_BltMei
        sql = sql & "Mritu,"  'Mritu
        sql = sql & "SoeZai,"  'SoeZai
        sql = sql & "BltZai,"  'BltZai
        sql = sql & "Fran_Blt_nf,"  'Fran_Blt_nf
        sql = sql & "Fran_Blt_mf,"  'Fran_Blt_mf
        sql = sql & "Fran_KubiLen,"  'Fran_KubiLen
        sql = sql & "Fran_g1,"  'Fran_g1
        sql = sql & "Fran_g2,"  'Fran_g2
        sql = sql & "Fran_PIT,"  'Fran_PIT
        sql = sql & "Fran_Aki,"  'Fran_Aki
        sql = sql & "Fran_chidori,"  'Fran_chidori
        sql = sql & "Fran_pl_Atu1,"  'Fran_pl_Atu1
        sql = sql & "Fran_pl_Wid1,"  'Fran_pl_Wid1
        sql = sql & "Fran_pl_Len1,"  'Fran_pl_Len1
        sql = sql & "Fran_pl_Atu2,"  'Fran_pl_Atu2
        sql = sql & "Fran_pl_Wid2,"  'Fran_pl_Wid2
        sql = sql & "Fran_pl_Len2,"  'Fran_pl_Len2
        sql = sql & "Web_Blt_mw,"  'Web_Blt_mw
        sql = sql & "Web_Blt_nw,"  'Web_Blt_nw
        sql = sql & "Web_KubiLen,"  'Web_KubiLen
        sql = sql & "Web_pc,"  'Web_pc
        sql = sql & "Web_pL,"  'Web_pL
        sql = sql & "Web_Aki,"  'Web_Aki
        sql = sql & "Web_Aki0,"  'Web_Aki0
        sql = sql & "Web_pl_Atu,"  'Web_pl_Atu
        sql = sql & "Web_pl_Wid,"  'Web_pl_Wid
        sql = sql & "Web_pl_Len,"  'Web_pl_Len
        sql = sql & "CalFlag,"  'CalFlag
        sql = sql & "H97flag,"  'H97flag
        sql = sql & "MrituHosei,"  'MrituHosei
        sql = sql & "AlfaJ,"  'AlfaJ
        sql = sql & "Hantei,"  'Hantei
        sql = sql & "ActiveFlag,"  'ActiveFlag
        sql = sql & "JGFugo)"  'JGFugo
        sql = sql & " VALUES (  "  '接続項目と関連付け
        ' Each placeholder name must match a name passed to Parameters.Add in the loop.
        sql = sql & "@ID,"  'ID
        sql = sql & "@KaiName,"  'KaiName
        sql = sql & "@Fugo,"  'Fugo
        sql = sql & "@prnFlag,"  'prnFlag
        sql = sql & "@lockFlag,"  'lockFlag
        sql = sql & "@Shape_KEI,"  'Shape_KEI
        sql = sql & "@Shape_HH,"  'Shape_HH
        sql = sql & "@Shape_BB,"  'Shape_BB
        sql = sql & "@Shape_TW,"  'Shape_TW
        sql = sql & "@Shape_TF,"  'Shape_TF
        sql = sql & "@Shape_RR,"  'Shape_RR
        sql = sql & "@Shape_MM,"  'Shape_MM
        sql = sql & "@Shape_BltMei,"  'Shape_BltMei
        sql = sql & "@Mritu,"  'Mritu
        sql = sql & "@SoeZai,"  'SoeZai
        sql = sql & "@BltZai,"  'BltZai
        sql = sql & "@Fran_Blt_nf,"  'Fran_Blt_nf
        sql = sql & "@Fran_Blt_mf,"  'Fran_Blt_mf
        sql = sql & "@Fran_KubiLen,"  'Fran_KubiLen
        sql = sql & "@Fran_g1,"  'Fran_g1
        sql = sql & "@Fran_g2,"  'Fran_g2
        sql = sql & "@Fran_PIT,"  'Fran_PIT
        sql = sql & "@Fran_Aki,"  'Fran_Aki
        sql = sql & "@Fran_chidori,"  'Fran_chidori
        sql = sql & "@Fran_pl_Atu1,"  'Fran_pl_Atu1
        sql = sql & "@Fran_pl_Wid1,"  'Fran_pl_Wid1
        sql = sql & "@Fran_pl_Len1,"  'Fran_pl_Len1
        sql = sql & "@Fran_pl_Atu2,"  'Fran_pl_Atu2
        sql = sql & "@Fran_pl_Wid2,"  'Fran_pl_Wid2
        sql = sql & "@Fran_pl_Len2,"  'Fran_pl_Len2
        sql = sql & "@Web_Blt_mw,"  'Web_Blt_mw
        sql = sql & "@Web_Blt_nw,"  'Web_Blt_nw
        sql = sql & "@Web_KubiLen,"  'Web_KubiLen
        sql = sql & "@Web_pc,"  'Web_pc
        sql = sql & "@Web_pL,"  'Web_pL
        sql = sql & "@Web_Aki,"  'Web_Aki
        sql = sql & "@Web_Aki0,"  'Web_Aki0
        sql = sql & "@Web_pl_Atu,"  'Web_pl_Atu
        sql = sql & "@Web_pl_Wid,"  'Web_pl_Wid
        sql = sql & "@Web_pl_Len,"  'Web_pl_Len
        sql = sql & "@CalFlag,"  'CalFlag
        sql = sql & "@H97flag,"  'H97flag
        sql = sql & "@MrituHosei,"  'MrituHosei
        sql = sql & "@AlfaJ,"  'AlfaJ
        sql = sql & "@Hantei,"  'Hantei
        sql = sql & "@ActiveFlag,"  'ActiveFlag
        sql = sql & "@JGFugo)"  'JGFugo

        ' An exception on any record ends the loop at that record; this method does nothing to
        ' undo records inserted before it.
        Try
            For i = 1 To UBound(GJJPLANdata)
                'パラメータに書き込むデータを設定する.
                _command.Parameters.Clear()

                ' Parameters are cleared and re-added for each record because the same shared
                ' _command is reused. The ID value is the loop index, not a field of the record,
                ' and it is bound as Int16.
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@KaiName", DbType.String).Value = GJJPLANdata(i).KaiName
                _command.Parameters.Add("@Fugo", DbType.String).Value = GJJPLANdata(i).Fugo
                _command.Parameters.Add("@prnFlag", DbType.Int16).Value = GJJPLANdata(i).prnFlag
                _command.Parameters.Add("@lockFlag", DbType.Int16).Value = GJJPLANdata(i).lockFlag

                _command.Parameters.Add("@Shape_KEI", DbType.String).Value = GJJPLANdata(i).Shape.KEI
                _command.Parameters.Add("@Shape_HH", DbType.Double).Value = GJJPLANdata(i).Shape.HH
                _command.Parameters.Add("@Shape_BB", DbType.Double).Value = GJJPLANdata(i).Shape.BB
                _command.Parameters.Add("@Shape_TW", DbType.Double).Value = GJJPLANdata(i).Shape.TW
                _command.Parameters.Add("@Shape_TF", DbType.Double).Value = GJJPLANdata(i).Shape.TF
                _command.Parameters.Add("@Shape_RR", DbType.Double).Value = GJJPLANdata(i).Shape.RR
                _command.Parameters.Add("@Shape_MM", DbType.Int16).Value = GJJPLANdata(i).Shape.MM
                _command.Parameters.Add("@Shape_BltMei", DbType.String).Value = GJJPLANdata(i).Shape.BltMei
                _command.Parameters.Add("@Mritu", DbType.Double).Value = GJJPLANdata(i).Mritu
                ' The column names do not follow the structure field names here: SoeZai takes
                ' ReinforcingMaterial and BltZai takes BoltMaterialName, so renames must keep this
                ' pairing.
                _command.Parameters.Add("@SoeZai", DbType.Int16).Value = GJJPLANdata(i).ReinforcingMaterial

                _command.Parameters.Add("@BltZai", DbType.String).Value = GJJPLANdata(i).BoltMaterialName

                _command.Parameters.Add("@Fran_Blt_nf", DbType.Int16).Value = GJJPLANdata(i).Fran.Blt_nf
                _command.Parameters.Add("@Fran_Blt_mf", DbType.Int16).Value = GJJPLANdata(i).Fran.Blt_mf
                _command.Parameters.Add("@Fran_KubiLen", DbType.Double).Value = GJJPLANdata(i).Fran.KubiLen
                _command.Parameters.Add("@Fran_g1", DbType.Double).Value = GJJPLANdata(i).Fran.g1
                _command.Parameters.Add("@Fran_g2", DbType.Double).Value = GJJPLANdata(i).Fran.g2
                _command.Parameters.Add("@Fran_PIT", DbType.Double).Value = GJJPLANdata(i).Fran.PIT
                _command.Parameters.Add("@Fran_Aki", DbType.Double).Value = GJJPLANdata(i).Fran.Aki
                _command.Parameters.Add("@Fran_chidori", DbType.Int16).Value = GJJPLANdata(i).Fran.chidori
                _command.Parameters.Add("@Fran_pl_Atu1", DbType.Double).Value = GJJPLANdata(i).Fran.pl_Atu1
                _command.Parameters.Add("@Fran_pl_Wid1", DbType.Double).Value = GJJPLANdata(i).Fran.pl_Wid1
                _command.Parameters.Add("@Fran_pl_Len1", DbType.Double).Value = GJJPLANdata(i).Fran.pl_Len1
                _command.Parameters.Add("@Fran_pl_Atu2", DbType.Double).Value = GJJPLANdata(i).Fran.pl_Atu2
                _command.Parameters.Add("@Fran_pl_Wid2", DbType.Double).Value = GJJPLANdata(i).Fran.pl_Wid2
                _command.Parameters.Add("@Fran_pl_Len2", DbType.Double).Value = GJJPLANdata(i).Fran.pl_Len2

                _command.Parameters.Add("@Web_Blt_mw", DbType.Int16).Value = GJJPLANdata(i).Web.Blt_mw
                _command.Parameters.Add("@Web_Blt_nw", DbType.Int16).Value = GJJPLANdata(i).Web.Blt_nw
                _command.Parameters.Add("@Web_KubiLen", DbType.Double).Value = GJJPLANdata(i).Web.KubiLen
                _command.Parameters.Add("@Web_pc", DbType.Int16).Value = GJJPLANdata(i).Web.Pc
                _command.Parameters.Add("@Web_pL", DbType.Double).Value = GJJPLANdata(i).Web.pL
                _command.Parameters.Add("@Web_Aki", DbType.Double).Value = GJJPLANdata(i).Web.Aki
                _command.Parameters.Add("@Web_Aki0", DbType.Double).Value = GJJPLANdata(i).Web.Aki0
                _command.Parameters.Add("@Web_pl_Atu", DbType.Double).Value = GJJPLANdata(i).Web.pl_Atu
                _command.Parameters.Add("@Web_pl_Wid", DbType.Double).Value = GJJPLANdata(i).Web.pl_Wid
                _command.Parameters.Add("@Web_pl_Len", DbType.Double).Value = GJJPLANdata(i).Web.pl_Len

                ' CalFlag and Hantei are bound as Boolean, while the other flags are bound as
                ' Int16.
                _command.Parameters.Add("@CalFlag", DbType.Boolean).Value = GJJPLANdata(i).CalFlag
                _command.Parameters.Add("@H97flag", DbType.Int16).Value = GJJPLANdata(i).H97Flag
                _command.Parameters.Add("@MrituHosei", DbType.Double).Value = GJJPLANdata(i).MrituHosei
                _command.Parameters.Add("@AlfaJ", DbType.Double).Value = GJJPLANdata(i).AlfaJ
                _command.Parameters.Add("@Hantei", DbType.Boolean).Value = GJJPLANdata(i).Hantei
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = GJJPLANdata(i).ActiveFlag
                ' JGFugo takes MemberName, another column whose name differs from its source
                ' field.
                _command.Parameters.Add("@JGFugo", DbType.String).Value = GJJPLANdata(i).MemberName

                'SQL文の設定
                _command.CommandText = sql

                '追加SQLの実行
                errCode = _command.ExecuteNonQuery()
                ' ExecuteNonQuery returns the count of affected rows, so one inserted row turns
                ' into code 0. The code is overwritten for each record, so after a loop with no
                ' exception it reflects only the last insert.
                If errCode > 0 Then
                    '正常終了時
                    errCode = 0
                End If

            Next i

        Catch ex As SQLiteException
            ' The provider's error code is returned as is, and the message is not kept in this
            ' branch.
            errCode = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            ' 10000 marks a non-SQLite failure; its text stays in _lastErrorMessage for the
            ' caller.
            errCode = 10000
        End Try

        If errCode <> 0 Then

            ' This method only ever clears the flag and never sets it back to true.
            _succeeded = False

        End If

        ' The close happens on the failure path too, and it comes before the follow-up calls
        ' below.
        If AutoAccess Then
            'データベースがオープンしている時クローズする.
            Me.Close()
        End If

        ' Job info and the arrays are updated only when errCode is 0, meaning every record was
        ' processed without an exception.
        If errCode = 0 Then
            'ジョブ情報更新
            Call Me.UpdateJobInfo()
            ' WriteArrays receives the inverse of StaChangePolyCalc1: False when that development
            ' flag is set, True otherwise.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 Then
                Call WriteArrays(False)
            Else
                Call WriteArrays(True)
            End If
        End If

        ' The result of UpdateJobInfo and WriteArrays is not checked here and does not change the
        ' returned code.
        Return errCode

    End Function

#End Region

End Class
End Namespace
