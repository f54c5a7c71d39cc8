' Reads one steel-processing parameter row, chosen by TblID, from the SQLite table ScadKakoPar or
' its temporary counterpart TblScadKakoPar, and copies its columns into a structure the caller
' passes by reference. The query runs on the Database class's shared _command. The result is an
' integer status: 0 when a row was copied, 10000 when no row matched or a non-SQLite error
' occurred (its message is kept in _lastErrorMessage), and the SQLite error code when the database
' call itself failed. Option Strict Off lets the reader's Object values be assigned straight to
' the typed structure fields.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4

Namespace GarroLor
Partial Public Class Database

#Region "鋼材加工パラメータ"

    ''' <summary>
    ''' ScadKakoParデータベースの情報を読み込み
    ''' </summary>
    ''' <param name="TblID">対象レコード</param>
    ''' <param name="recP">データ格納用（参照渡し）</param>
    ''' <param name="TmpTbl">一時テーブルから読み込み</param>
    ''' <returns>0=正常終了 10000=レコードなし その他はエラー</returns>
    ''' <remarks></remarks>
    Private Function LoadParameterRow(ByVal TblID As Integer, ByRef recP As FileFormat.ScadKakoParxStructure, Optional ByVal TmpTbl As Boolean = False) As Integer
        ' The status stays 0 unless the no-row check or one of the Catch blocks overwrites it.
        LoadParameterRow = 0

        Dim strTblNm As String = ""
        Dim strSQL As String = ""
        Dim strWhere As String = ""

        Dim sqlReader As System.Data.SQLite.SQLiteDataReader = Nothing
        ' This flag is set only after a row's columns have been copied, so it separates "row
        ' found" from "no row" when the status is decided after the reader closes.
        Dim blnDef As Boolean = False

        '一時テーブルか判定
        If TmpTbl = True Then
            ' The temporary table is expected to have the same columns as ScadKakoPar, because the
            ' same name-based mapping below is applied to both.
            strTblNm = "TblScadKakoPar"
        Else
            strTblNm = "ScadKakoPar"
        End If

        '抽出条件
        strWhere = " WHERE TblID=" & TblID

        'データ取得
        strSQL = "Select * FROM " & strTblNm & strWhere

        Try
            ' _command is shared by the class, so its CommandText is replaced here, and the reader
            ' must be closed before the command is used for another query.
            _command.CommandText = strSQL

            sqlReader = _command.ExecuteReader

            '開始
            sqlReader.Read()

            ' HasRows reports whether the query returned any row at all. Only the first row, the
            ' one advanced to by the single Read call, is copied. For example, if two rows shared
            ' TblID 5, the second one would be ignored.
            If sqlReader.HasRows = True Then
                '要素毎に読み込み
                For i As Integer = 0 To sqlReader.FieldCount - 1
                    ' A NULL column is skipped and its field in recP keeps whatever value the
                    ' caller put there beforehand. Callers should therefore initialise recP if
                    ' they need defaults.
                    If sqlReader.IsDBNull(i) = False Then
                        ' Columns are matched by name rather than by position, so the table's
                        ' column order does not matter. A column not listed in the cases is
                        ' silently ignored.
                        Select Case sqlReader.GetName(i)
                            Case "TblID"
                                ' The reader returns an Object, and it is converted implicitly to
                                ' the field's type. A value that cannot be converted raises an
                                ' exception, which the general Catch turns into status 10000.
                                recP.TblID = sqlReader("TblID")
                            Case "Tkin1"
                                recP.Tkin1 = sqlReader("Tkin1")
                            Case "Tkin2"
                                recP.Tkin2 = sqlReader("Tkin2")
                            Case "HoopPit"
                                recP.HoopPit = sqlReader("HoopPit")
                            Case "HantTei"
                                recP.HantTei = sqlReader("HantTei")
                            Case "Hasi1"
                                recP.Hasi1 = sqlReader("Hasi1")
                            Case "Hasi2"
                                recP.Hasi2 = sqlReader("Hasi2")
                            Case "Hasi3"
                                recP.Hasi3 = sqlReader("Hasi3")
                            Case "Hasi4"
                                recP.Hasi4 = sqlReader("Hasi4")
                            Case "Hari1"
                                recP.Hari1 = sqlReader("Hari1")
                            Case "Hari2"
                                recP.Hari2 = sqlReader("Hari2")
                            Case "Hari3"
                                recP.Hari3 = sqlReader("Hari3")
                            Case "Hari4"
                                recP.Hari4 = sqlReader("Hari4")
                            Case "DSUN1"
                                recP.DSUN1 = sqlReader("DSUN1")
                            Case "DSUN2"
                                recP.DSUN2 = sqlReader("DSUN2")
                            Case "DSUN3"
                                recP.DSUN3 = sqlReader("DSUN3")
                            Case "DSUN4"
                                recP.DSUN4 = sqlReader("DSUN4")
                            Case "MojiW"
                                recP.MojiW = sqlReader("MojiW")
                            Case "Keibai"
                                recP.Keibai = sqlReader("Keibai")
                            Case "HariW"
                                recP.HariW = sqlReader("HariW")
                            Case "LinC1"
                                recP.LinC1 = sqlReader("LinC1")
                            Case "LinC2"
                                recP.LinC2 = sqlReader("LinC2")
                            Case "LinC3"
                                recP.LinC3 = sqlReader("LinC3")
                            Case "LinC4"
                                recP.LinC4 = sqlReader("LinC4")
                            Case "LinC5"
                                recP.LinC5 = sqlReader("LinC5")
                            Case "LinG1"
                                recP.LinG1 = sqlReader("LinG1")
                            Case "LinG2"
                                recP.LinG2 = sqlReader("LinG2")
                            Case "LinG3"
                                recP.LinG3 = sqlReader("LinG3")
                            Case "LinY"
                                recP.LinY = sqlReader("LinY")
                            Case "HariMageAge"
                                recP.HariMageAge = sqlReader("HariMageAge")
                            Case "HashiraHook"
                                recP.HashiraHook = sqlReader("HashiraHook")
                            Case "DtlHikC1"
                                recP.DtlHikC1 = sqlReader("DtlHikC1")
                            Case "DtlHikC2"
                                recP.DtlHikC2 = sqlReader("DtlHikC2")
                            Case "DtlHikG1"
                                recP.DtlHikG1 = sqlReader("DtlHikG1")
                            Case "DtlHikG2"
                                recP.DtlHikG2 = sqlReader("DtlHikG2")
                            Case "DtlHikG3"
                                recP.DtlHikG3 = sqlReader("DtlHikG3")
                            Case "HikItiC1"
                                recP.HikItiC1 = sqlReader("HikItiC1")
                            Case "HikItiC2"
                                recP.HikItiC2 = sqlReader("HikItiC2")
                            Case "HikItiC3"
                                recP.HikItiC3 = sqlReader("HikItiC3")
                            Case "HikItiC4"
                                recP.HikItiC4 = sqlReader("HikItiC4")
                            Case "HikItiG1"
                                recP.HikItiG1 = sqlReader("HikItiG1")
                            Case "HikItiG2"
                                recP.HikItiG2 = sqlReader("HikItiG2")
                            Case "HikItiG3"
                                recP.HikItiG3 = sqlReader("HikItiG3")
                            Case "HikItiG4"
                                recP.HikItiG4 = sqlReader("HikItiG4")
                            Case "HikItiG5"
                                recP.HikItiG5 = sqlReader("HikItiG5")
                            Case "HikItiG6"
                                recP.HikItiG6 = sqlReader("HikItiG6")
                            Case "HikLngC"
                                recP.HikLngC = sqlReader("HikLngC")
                            Case "HikLngG"
                                recP.HikLngG = sqlReader("HikLngG")
                            Case "MojiOffset"
                                recP.MojiOffset = sqlReader("MojiOffset")
                            Case "CutOffset"
                                recP.CutOffset = sqlReader("CutOffset")

                        End Select

                    End If
                Next
                ' This is reached only after every column of the first row has been visited.
                blnDef = True
            End If

            'クローズ
            sqlReader.Close()

            ' When no row matched TblID, recP is left untouched and the status becomes 10000.
            If blnDef = False Then
                '取得できなかった
                LoadParameterRow = 10000
            End If

        Catch ex As System.Data.SQLite.SQLiteException
            ' For database failures, the SQLite error code is returned directly, and
            ' _lastErrorMessage is not updated.
            LoadParameterRow = ex.ErrorCode
        Catch ex As Exception
            ' Any other failure records its message for the caller and reports 10000, the same
            ' status as "no row". The caller must read _lastErrorMessage to tell the two cases
            ' apart.
            _lastErrorMessage = ex.Message
            LoadParameterRow = 10000
        Finally
            ' If an exception was thrown before the normal Close, the reader is still open here.
            ' The IsClosed check avoids a second Close after the normal path.
            If sqlReader IsNot Nothing AndAlso sqlReader.IsClosed = False Then
                sqlReader.Close()
            End If
        End Try

    End Function

#End Region

End Class
End Namespace
