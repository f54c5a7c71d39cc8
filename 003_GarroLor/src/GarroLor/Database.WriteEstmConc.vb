' Writes an array of estimation records into the SQLite table EstmConc with one parameterized
' INSERT per record. It then gathers every record's nested opening entries and duplicate entries
' into two flat arrays and passes them to SaveEstmConcOpen and SaveEstmConcDupF, and finally calls
' UpdateJobInfo. Each stage runs only while the running result is still 0, so the first nonzero
' code skips all later stages and is returned. All arrays here are used from index 1, and the
' shared _command, _succeeded and _lastErrorMessage members of Database carry the statement and
' error state.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Imports SCLib4
Namespace GarroLor
Partial Public Class Database

    'SQL実行用変数
    'エラーメーセージ用


#Region "積算入力データ作成 EstmConc"


    ''' <summary>
    ''' 積算入力データファイルEstmConcマスターテーブルに1レコードを書き込む
    ''' </summary>
    ''' <param name="wdata">1レコードに書き込むデータ(EstmConcVectorレコード)</param>
    ''' <returns>0=正常終了、0以外-異常終了</returns>
    Public Function WriteEstmConc(ByVal wdata() As FileFormat.EstmConcxStructure) As Integer

        Dim strSQL As String
        ' Result code: 0 means success; 10000 or an SQLite error code means failure. The later
        ' stages test this value.
        Dim iRet As Integer = 0
        Dim strTable As String = "EstmConc"

        ' With AutoAccess set, this method opens the connection itself and closes it again after
        ' the insert loop.
        If AutoAccess Then
            Call Open()
        End If

        ' Both tables are created before the input check, so they exist even when there is nothing
        ' to write.
        Call CreateEstmConcTable()
        Call CreateEstmConcOpenTable()


        Dim n As Integer
        Dim nMax As Integer

        ' Records start at index 1, so UBound(wdata) = 0 (for example after ReDim wdata(0)) means
        ' no records. The method then returns 0 without inserting anything, and the opening,
        ' duplicate and job-info steps are skipped.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then
                Call Close()
            End If
            Return iRet
        End If

        '書き込みデータ作成
        '1行経過枠 -------------------------------------------------------
        '1行経過枠 -------------------------------------------------------
        '1行経過枠 -------------------------------------------------------
        '1行経過枠 -------------------------------------------------------
        strSQL = "INSERT INTO " & strTable & "("
        ' The column list and the VALUES placeholder list below must stay in the same order and
        ' have the same count. Underscored columns such as Offset_X1 or Volume_Fks hold members of
        ' nested structures in the record.
        strSQL = strSQL & "ID,"
        strSQL = strSQL & "BuzaiType,"
        strSQL = strSQL & "Fugo,"
        strSQL = strSQL & "Kai,"
        strSQL = strSQL & "X1,"
        strSQL = strSQL & "Y1,"
        strSQL = strSQL & "X2,"
        strSQL = strSQL & "Y2,"
        strSQL = strSQL & "Offset_X1,"
        strSQL = strSQL & "Offset_Y1,"
        strSQL = strSQL & "Offset_X2,"
        strSQL = strSQL & "Offset_Y2,"
        strSQL = strSQL & "BB,"
        strSQL = strSQL & "DD,"
        strSQL = strSQL & "HH1,"
        strSQL = strSQL & "HH2,"
        strSQL = strSQL & "Leng,"
        strSQL = strSQL & "LengHan,"
        strSQL = strSQL & "LengDeltGGG,"
        strSQL = strSQL & "AREA,"
        strSQL = strSQL & "Volume_Fks,"
        strSQL = strSQL & "Volume_Han,"
        strSQL = strSQL & "Volume_DeltCFT,"
        strSQL = strSQL & "Volume_DupFFFNum,"
        strSQL = strSQL & "Volume_DeltFGG,"
        strSQL = strSQL & "OpenArea,"
        strSQL = strSQL & "OpenNum,"
        strSQL = strSQL & "Volume,"
        strSQL = strSQL & "Katawaku_L,"
        strSQL = strSQL & "Katawaku_H,"
        strSQL = strSQL & "Katawaku_DeltFFFG,"
        strSQL = strSQL & "Katawaku_DeltCCC,"
        strSQL = strSQL & "Katawaku_GGGt1,"
        strSQL = strSQL & "Katawaku_GGGt2,"
        strSQL = strSQL & "Katawaku_DeltGGG,"
        strSQL = strSQL & "Katawaku_GGGLD,"
        strSQL = strSQL & "Katawaku_GGGLB,"
        strSQL = strSQL & "Katawaku_Han,"
        strSQL = strSQL & "KatawakuArea,"
        strSQL = strSQL & "Fc)"
        ' Every placeholder name here must match a name added to _command.Parameters in the loop,
        ' or the insert cannot bind that value.
        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@ID,"
        strSQL = strSQL & "@BuzaiType,"
        strSQL = strSQL & "@Fugo,"
        strSQL = strSQL & "@Kai,"
        strSQL = strSQL & "@X1,"
        strSQL = strSQL & "@Y1,"
        strSQL = strSQL & "@X2,"
        strSQL = strSQL & "@Y2,"
        strSQL = strSQL & "@Offset_X1,"
        strSQL = strSQL & "@Offset_Y1,"
        strSQL = strSQL & "@Offset_X2,"
        strSQL = strSQL & "@Offset_Y2,"
        strSQL = strSQL & "@BB,"
        strSQL = strSQL & "@DD,"
        strSQL = strSQL & "@HH1,"
        strSQL = strSQL & "@HH2,"
        strSQL = strSQL & "@Leng,"
        strSQL = strSQL & "@LengHan,"
        strSQL = strSQL & "@LengDeltGGG,"
        strSQL = strSQL & "@AREA,"
        strSQL = strSQL & "@Volume_Fks,"
        strSQL = strSQL & "@Volume_Han,"
        strSQL = strSQL & "@Volume_DeltCFT,"
        strSQL = strSQL & "@Volume_DupFFFNum,"
        strSQL = strSQL & "@Volume_DeltFGG,"
        strSQL = strSQL & "@OpenArea,"
        strSQL = strSQL & "@OpenNum,"
        strSQL = strSQL & "@Volume,"
        strSQL = strSQL & "@Katawaku_L,"
        strSQL = strSQL & "@Katawaku_H,"
        strSQL = strSQL & "@Katawaku_DeltFFFG,"
        strSQL = strSQL & "@Katawaku_DeltCCC,"
        strSQL = strSQL & "@Katawaku_GGGt1,"
        strSQL = strSQL & "@Katawaku_GGGt2,"
        strSQL = strSQL & "@Katawaku_DeltGGG,"
        strSQL = strSQL & "@Katawaku_GGGLD,"
        strSQL = strSQL & "@Katawaku_GGGLB,"
        strSQL = strSQL & "@Katawaku_Han,"
        strSQL = strSQL & "@KatawakuArea,"
        strSQL = strSQL & "@Fc)"

        '部材数分繰り返し
        Try
            ' Index 0 of wdata is skipped; records 1 to nMax are inserted in order.
            nMax = UBound(wdata)
            For n = 1 To nMax

                ' One command object is reused for every record, so the previous record's
                ' parameters are cleared before this record's values are added.
                _command.Parameters.Clear()

                ' X1, Y1, X2, Y2, Kai, BuzaiType, OpenNum and Volume_DupFFFNum are bound as Int16.
                ' Fugo and Fc are bound as strings, and all other values as Double.
                _command.Parameters.Add("@ID", DbType.Int32).Value = wdata(n).ID
                _command.Parameters.Add("@BuzaiType", DbType.Int16).Value = wdata(n).BuzaiType
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(n).Fugo
                _command.Parameters.Add("@Kai", DbType.Int16).Value = wdata(n).Kai
                _command.Parameters.Add("@X1", DbType.Int16).Value = wdata(n).X1
                _command.Parameters.Add("@Y1", DbType.Int16).Value = wdata(n).Y1
                _command.Parameters.Add("@X2", DbType.Int16).Value = wdata(n).X2
                _command.Parameters.Add("@Y2", DbType.Int16).Value = wdata(n).Y2
                _command.Parameters.Add("@Offset_X1", DbType.Double).Value = wdata(n).Offset.X1
                _command.Parameters.Add("@Offset_Y1", DbType.Double).Value = wdata(n).Offset.Y1
                _command.Parameters.Add("@Offset_X2", DbType.Double).Value = wdata(n).Offset.X2
                _command.Parameters.Add("@Offset_Y2", DbType.Double).Value = wdata(n).Offset.Y2
                _command.Parameters.Add("@BB", DbType.Double).Value = wdata(n).BB
                _command.Parameters.Add("@DD", DbType.Double).Value = wdata(n).DD
                _command.Parameters.Add("@HH1", DbType.Double).Value = wdata(n).HH1
                _command.Parameters.Add("@HH2", DbType.Double).Value = wdata(n).HH2
                _command.Parameters.Add("@Leng", DbType.Double).Value = wdata(n).Leng
                _command.Parameters.Add("@LengHan", DbType.Double).Value = wdata(n).LengHan
                _command.Parameters.Add("@LengDeltGGG", DbType.Double).Value = wdata(n).LengDeltGGG
                _command.Parameters.Add("@AREA", DbType.Double).Value = wdata(n).AREA
                _command.Parameters.Add("@Volume_Fks", DbType.Double).Value = wdata(n).Volume_.Fks
                _command.Parameters.Add("@Volume_Han", DbType.Double).Value = wdata(n).Volume_.Han
                _command.Parameters.Add("@Volume_DeltCFT", DbType.Double).Value = wdata(n).Volume_.DeltCFT
                ' DupFFFNum is stored with the record and is also the count of DupFFF entries
                ' copied later.
                _command.Parameters.Add("@Volume_DupFFFNum", DbType.Int16).Value = wdata(n).Volume_.DupFFFNum
                _command.Parameters.Add("@Volume_DeltFGG", DbType.Double).Value = wdata(n).Volume_.DeltFGG
                _command.Parameters.Add("@OpenArea", DbType.Double).Value = wdata(n).OpenArea
                _command.Parameters.Add("@OpenNum", DbType.Int16).Value = wdata(n).OpenNum
                _command.Parameters.Add("@Volume", DbType.Double).Value = wdata(n).Volume
                _command.Parameters.Add("@Katawaku_L", DbType.Double).Value = wdata(n).Katawaku.L
                _command.Parameters.Add("@Katawaku_H", DbType.Double).Value = wdata(n).Katawaku.H
                _command.Parameters.Add("@Katawaku_DeltFFFG", DbType.Double).Value = wdata(n).Katawaku.DeltFFFG
                _command.Parameters.Add("@Katawaku_DeltCCC", DbType.Double).Value = wdata(n).Katawaku.DeltCCC
                _command.Parameters.Add("@Katawaku_GGGt1", DbType.Double).Value = wdata(n).Katawaku.GGGt1
                _command.Parameters.Add("@Katawaku_GGGt2", DbType.Double).Value = wdata(n).Katawaku.GGGt2
                _command.Parameters.Add("@Katawaku_DeltGGG", DbType.Double).Value = wdata(n).Katawaku.DeltGGG
                _command.Parameters.Add("@Katawaku_GGGLD", DbType.Double).Value = wdata(n).Katawaku.GGGLD
                _command.Parameters.Add("@Katawaku_GGGLB", DbType.Double).Value = wdata(n).Katawaku.GGGLB
                _command.Parameters.Add("@Katawaku_Han", DbType.Double).Value = wdata(n).Katawaku.Han
                _command.Parameters.Add("@KatawakuArea", DbType.Double).Value = wdata(n).KatawakuArea
                _command.Parameters.Add("@Fc", DbType.String).Value = wdata(n).Fc


                'SQLコマンドテキスト設定
                _command.CommandText = strSQL
                'SQL実行 
                iRet = _command.ExecuteNonQuery()

                ' Each iteration overwrites iRet. After the loop it holds the result of the last
                ' insert unless an exception ended the loop early.
                If iRet > 0 Then
                    iRet = 0
                Else
                    iRet = 10000
                End If

            Next

        Catch ex1 As SQLiteException
            '例外が発生した時
            iRet = ex1.ErrorCode
        Catch ex As Exception
            ' Any other exception keeps its message in _lastErrorMessage and is reported as 10000.
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try

        ' A failure is also recorded in the shared _succeeded flag. A result of 0 leaves that flag
        ' as it was.
        If iRet <> 0 Then _succeeded = False

        ' The connection is closed before the opening and duplicate tables are saved, so those
        ' Save methods run after this method's own connection handling.
        If AutoAccess Then
            Call Close()
        End If

        ' Builds one flat, 1-based array of openings from all records. For example, record 1 with
        ' OpenNum 2 and record 2 with OpenNum 1 produce Open(1) to Open(3), with Open(0) left as
        ' an unused placeholder.
        If iRet = 0 Then
            '開口テーブル作成
            Dim n1, n2 As Integer
            Dim Open() As FileFormat.EstmConcOpenxStructure
            n1 = 0
            ReDim Open(0)
            For n = 1 To nMax
                ' A record adds entries only when its Open array exists and has a UBound other
                ' than 0. Then OpenNum entries are taken, starting at index 1.
                If wdata(n).Open IsNot Nothing AndAlso UBound(wdata(n).Open) <> 0 Then
                    For n2 = 1 To wdata(n).OpenNum
                        n1 += 1
                        ' The array grows by one element for each entry copied, and ReDim Preserve
                        ' keeps the entries already collected.
                        ReDim Preserve Open(n1)
                        ' Clone is called on each element before it is stored in the flat array.
                        Open(n1) = wdata(n).Open(n2).Clone()
                    Next
                End If
            Next
            ' SaveEstmConcOpen's result replaces iRet, so a failure here stops the duplicate table
            ' and UpdateJobInfo from running.
            iRet = SaveEstmConcOpen(Open)
        End If

        ' The duplicate entries are collected the same way, from Volume_.DupFFF and counted by
        ' Volume_.DupFFFNum.
        If iRet = 0 Then
            '重複FFFテーブル作成
            Dim n1, n2 As Integer
            Dim DupFFF() As FileFormat.EstmConcDupFxStructure
            n1 = 0
            ReDim DupFFF(0)
            For n = 1 To nMax
                If wdata(n).Volume_.DupFFF IsNot Nothing AndAlso UBound(wdata(n).Volume_.DupFFF) <> 0 Then
                    For n2 = 1 To wdata(n).Volume_.DupFFFNum
                        n1 += 1
                        ReDim Preserve DupFFF(n1)
                        DupFFF(n1) = wdata(n).Volume_.DupFFF(n2).Clone()
                    Next
                End If
            Next
            ' SaveEstmConcDupF's result becomes the result code that decides the final step.
            iRet = SaveEstmConcDupF(DupFFF)
        End If

        ' Job information is updated only after the inserts and both table saves have all returned
        ' 0.
        If iRet = 0 Then
            Call Me.UpdateJobInfo()
        End If

        Return iRet

    End Function



#End Region


End Class
End Namespace
