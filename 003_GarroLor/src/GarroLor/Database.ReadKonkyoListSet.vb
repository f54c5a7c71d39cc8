' Reads and writes tables in an SQLite database through the shared _command object of the Database
' class. The read and save routines open the connection when AutoAccess is set and build their SQL
' text. They then run it and reduce the outcome to a numeric status: 0 for success, an SQLite
' error code, or 10000. They record failure in _succeeded and close the connection again when
' AutoAccess is set. ReadKonkyoListSet copies the KonkyoListSet columns into a structure by column
' name, and CreateKonkyoListSetTable defines that table. The two Save routines insert array
' elements from index 1 onward and call UpdateJobInfo after a successful write.
Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    '''  根拠リスト出力選択を読み込む
    ''' </summary>
    ''' <param name="rdata">   読みこんだデータを返す </param>
    ''' <returns>   0:正常
    ''' 0以外：失敗
    '''  </returns>
    Public Function ReadKonkyoListSet(ByRef rdata As FileFormat.KonkyoListSetxStructure) As Integer
        ' Status starts at 0 and is later overwritten with an SQLite error code or 10000. Any
        ' nonzero value makes the method hand back the empty structure built on the next lines.
        ReadKonkyoListSet = 0
        Dim tablename As String = "KonkyoListSet"
        ' data stays an untouched new structure and serves as the fallback result for an empty
        ' table and for every failure path.
        Dim data As New FileFormat.KonkyoListSetxStructure
        ' With AutoAccess the method opens and closes the connection itself; otherwise the
        ' connection state is left to the caller.
        If AutoAccess Then
            Open()
        End If
        rdata = New FileFormat.KonkyoListSetxStructure
        ' An empty table is not an error. With no records the method closes the connection (when
        ' it opened it) and returns 0 with a default structure.
        Dim rcount = GetRecordNumber(tablename, "")
        If rcount < 1 Then
            If AutoAccess Then
                Close()
            End If
            rdata = data
            Return 0
        End If

        ' Selects every column so the Select Case below can match columns by name; a field whose
        ' column is absent from the table never reaches its Case and keeps its default.
        Dim sql = "Select * FROM " + tablename
        Try
            _command.CommandText = sql        ' set the passed query
            Dim resultSet As SQLite.SQLiteDataReader
            resultSet = _command.ExecuteReader()
            Dim inCount As Integer
            rcount = 0
            ' Each pass reads one row, and the loop stops once HasRows reports False. If several
            ' rows come back, later rows overwrite fields set by earlier ones.
            Do While True
                resultSet.Read()
                If resultSet.HasRows = False Then
                    Exit Do
                End If
                For inCount = 0 To resultSet.FieldCount - 1
                    ' A NULL column is skipped, so the field keeps the default of the freshly
                    ' created structure. For example, a NULL SheetOnOffRebar21 leaves
                    ' rdata.SheetOnOffRebar21 at its default.
                    If resultSet.IsDBNull(inCount) Then Continue For
                    Dim sname = resultSet.GetName(inCount)
                    ' Matching by name makes the mapping independent of column order, and columns
                    ' with no Case are ignored. Each assignment relies on Visual Basic's implicit
                    ' conversion from the stored value to the field's type.
                    Select Case sname
                        Case "FirstFlag"
                            rdata.FirstFlag = resultSet.Item("FirstFlag")
                        Case "SheetOnOffConc4"
                            rdata.SheetOnOffConc4 = resultSet.Item("SheetOnOffConc4")
                        Case "SheetOnOffConc5"
                            rdata.SheetOnOffConc5 = resultSet.Item("SheetOnOffConc5")
                        Case "SheetOnOffConc6"
                            rdata.SheetOnOffConc6 = resultSet.Item("SheetOnOffConc6")
                        Case "SheetOnOffConc7"
                            rdata.SheetOnOffConc7 = resultSet.Item("SheetOnOffConc7")
                        Case "SheetOnOffConc8"
                            rdata.SheetOnOffConc8 = resultSet.Item("SheetOnOffConc8")
                        Case "SheetOnOffConc9"
                            rdata.SheetOnOffConc9 = resultSet.Item("SheetOnOffConc9")
                        Case "SheetOnOffConc10"
                            rdata.SheetOnOffConc10 = resultSet.Item("SheetOnOffConc10")
                        Case "SheetOnOffConc11"
                            rdata.SheetOnOffConc11 = resultSet.Item("SheetOnOffConc11")
                        Case "SheetOnOffConc12"
                            rdata.SheetOnOffConc12 = resultSet.Item("SheetOnOffConc12")
                        Case "SheetOnOffConc13"
                            rdata.SheetOnOffConc13 = resultSet.Item("SheetOnOffConc13")
                        Case "SheetOnOffConc14"
                            rdata.SheetOnOffConc14 = resultSet.Item("SheetOnOffConc14")
                        Case "SheetOnOffConc15"
                            rdata.SheetOnOffConc15 = resultSet.Item("SheetOnOffConc15")
                        Case "SheetOnOffRebar4"
                            rdata.SheetOnOffRebar4 = resultSet.Item("SheetOnOffRebar4")
                        Case "SheetOnOffRebar5"
                            rdata.SheetOnOffRebar5 = resultSet.Item("SheetOnOffRebar5")
                        Case "SheetOnOffRebar6"
                            rdata.SheetOnOffRebar6 = resultSet.Item("SheetOnOffRebar6")
                        Case "SheetOnOffRebar7"
                            rdata.SheetOnOffRebar7 = resultSet.Item("SheetOnOffRebar7")
                        Case "SheetOnOffRebar8"
                            rdata.SheetOnOffRebar8 = resultSet.Item("SheetOnOffRebar8")
                        Case "SheetOnOffRebar9"
                            rdata.SheetOnOffRebar9 = resultSet.Item("SheetOnOffRebar9")
                        Case "SheetOnOffRebar10"
                            rdata.SheetOnOffRebar10 = resultSet.Item("SheetOnOffRebar10")
                        Case "SheetOnOffRebar11"
                            rdata.SheetOnOffRebar11 = resultSet.Item("SheetOnOffRebar11")
                        Case "SheetOnOffRebar12"
                            rdata.SheetOnOffRebar12 = resultSet.Item("SheetOnOffRebar12")
                        Case "SheetOnOffRebar13"
                            rdata.SheetOnOffRebar13 = resultSet.Item("SheetOnOffRebar13")
                        Case "SheetOnOffRebar14"
                            rdata.SheetOnOffRebar14 = resultSet.Item("SheetOnOffRebar14")
                        Case "SheetOnOffRebar15"
                            rdata.SheetOnOffRebar15 = resultSet.Item("SheetOnOffRebar15")
                        Case "SheetOnOffRebar16"
                            rdata.SheetOnOffRebar16 = resultSet.Item("SheetOnOffRebar16")
                        Case "SheetOnOffRebar17"
                            rdata.SheetOnOffRebar17 = resultSet.Item("SheetOnOffRebar17")
                        Case "SheetOnOffRebar18"
                            rdata.SheetOnOffRebar18 = resultSet.Item("SheetOnOffRebar18")
                        Case "SheetOnOffRebar19"
                            rdata.SheetOnOffRebar19 = resultSet.Item("SheetOnOffRebar19")
                        Case "SheetOnOffRebar20"
                            rdata.SheetOnOffRebar20 = resultSet.Item("SheetOnOffRebar20")
                        Case "SheetOnOffRebar21"
                            rdata.SheetOnOffRebar21 = resultSet.Item("SheetOnOffRebar21")
                        Case "SheetOnOffSteel10"
                            rdata.SheetOnOffSteel10 = resultSet.Item("SheetOnOffSteel10")
                        Case "SheetOnOffSteel11"
                            rdata.SheetOnOffSteel11 = resultSet.Item("SheetOnOffSteel11")
                        Case "SheetOnOffSteel12"
                            rdata.SheetOnOffSteel12 = resultSet.Item("SheetOnOffSteel12")
                        Case "SheetOnOffSteel13"
                            rdata.SheetOnOffSteel13 = resultSet.Item("SheetOnOffSteel13")
                        Case "SheetOnOffSteel14"
                            rdata.SheetOnOffSteel14 = resultSet.Item("SheetOnOffSteel14")
                        Case "SheetOnOffSteel15"
                            rdata.SheetOnOffSteel15 = resultSet.Item("SheetOnOffSteel15")
                        Case "SheetOnOffSteel16"
                            rdata.SheetOnOffSteel16 = resultSet.Item("SheetOnOffSteel16")
                        Case "ZeroViewFlag"
                            rdata.ZeroViewFlag = resultSet.Item("ZeroViewFlag")
                    End Select
                Next
                ' rcount is reused here as the number of rows actually read; it no longer holds
                ' the count from GetRecordNumber.
                rcount = rcount + 1
            Loop
            ' Reading no rows here, even though GetRecordNumber reported some, is reported as
            ' 10000. This path does not touch _succeeded.
            If rcount < 1 Then
                ReadKonkyoListSet = 10000
            End If
            resultSet.Close()

        Catch ex As SQLite.SQLiteException
            ' The SQLite error code becomes the return value; unlike the general branch, this one
            ' does not update _lastErrorMessage.
            ReadKonkyoListSet = ex.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadKonkyoListSet = 10000
            _succeeded = False
        End Try
        ' Closing happens after both success and a caught failure, because the Try covers only the
        ' query.
        If AutoAccess Then
            Close()
        End If
        ' Any failure discards partly filled fields by replacing rdata with the empty structure,
        ' so callers do not get a mix of read and default values.
        If ReadKonkyoListSet <> 0 Then
            rdata = data
        End If
    End Function

    ''' <summary>
    ''' Builds a CREATE TABLE IF NOT EXISTS statement with one Integer(1) column per field read by
    ''' ReadKonkyoListSet. It returns False only if executing that statement throws. It uses
    ''' _command as it stands and does not open or close the connection.
    ''' </summary>
    Private Function CreateKonkyoListSetTable() As Boolean
        CreateKonkyoListSetTable = True
        Dim strsql As String
        Dim tablename As String = "KonkyoListSet"
        ' IF NOT EXISTS leaves an existing table and its rows unchanged when the statement runs
        ' again.
        strsql = "CREATE TABLE  If Not EXISTS " + tablename + "( "
        strsql = strsql & "FirstFlag Integer(1) ,"
        strsql = strsql & "SheetOnOffConc4 Integer(1) ,"
        strsql = strsql & "SheetOnOffConc5 Integer(1) ,"
        strsql = strsql & "SheetOnOffConc6 Integer(1) ,"
        strsql = strsql & "SheetOnOffConc7 Integer(1) ,"
        strsql = strsql & "SheetOnOffConc8 Integer(1) ,"
        strsql = strsql & "SheetOnOffConc9 Integer(1) ,"
        strsql = strsql & "SheetOnOffConc10 Integer(1) ,"
        strsql = strsql & "SheetOnOffConc11 Integer(1) ,"
        strsql = strsql & "SheetOnOffConc12 Integer(1) ,"
        strsql = strsql & "SheetOnOffConc13 Integer(1) ,"
        strsql = strsql & "SheetOnOffConc14 Integer(1) ,"
        strsql = strsql & "SheetOnOffConc15 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar4 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar5 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar6 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar7 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar8 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar9 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar10 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar11 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar12 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar13 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar14 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar15 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar16 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar17 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar18 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar19 Integer(1) ,"
        strsql = strsql & "SheetOnOffRebar20 Integer(1) ,"
        strsql = strsql & "SheetOnOffSteel10 Integer(1) ,"
        strsql = strsql & "SheetOnOffSteel11 Integer(1) ,"
        strsql = strsql & "SheetOnOffSteel12 Integer(1) ,"
        strsql = strsql & "SheetOnOffSteel13 Integer(1) ,"
        strsql = strsql & "SheetOnOffSteel14 Integer(1) ,"
        strsql = strsql & "SheetOnOffSteel15 Integer(1) ,"
        strsql = strsql & "SheetOnOffSteel16 Integer(1) ,"
        strsql = strsql & "ZeroViewFlag Integer(1) ,"
        ' SheetOnOffRebar21 comes last, after ZeroViewFlag, and is the same column that AddColumn
        ' adds in the branch below.
        strsql = strsql & "SheetOnOffRebar21 Integer(1)  )"

        Try
            _command.CommandText = strsql
            Dim nRtn As Integer = _command.ExecuteNonQuery()
            ' When ExecuteNonQuery reports a negative count, the table is emptied with ClearTable
            ' and SheetOnOffRebar21 is added. Any exception from AddColumn is swallowed, so the
            ' method still returns True.
            If nRtn < 0 Then
                ClearTable(tablename)
                Try
                    AddColumn(tablename, "SheetOnOffRebar21", "Integer(1)")
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            ' Any exception while creating the table yields False; the message is not stored in
            ' _lastErrorMessage.
            CreateKonkyoListSetTable = False
        End Try

    End Function

    ''' <summary>
    '''  コンクリートの部材登録
    ''' </summary>
    ''' <param name="rdata"> 部材データ </param>
    ''' <returns>   0:正常
    ''' 0以外：失敗
    '''  </returns>
    Private Function SaveEstmConcOpen(ByVal rdata() As FileFormat.EstmConcOpenxStructure) As Integer
        ' Returns 0 on success, an SQLite error code, or 10000. UpdateJobInfo runs only when the
        ' final status is 0.
        SaveEstmConcOpen = 0
        Dim tablename As String = "EstmConcOpen"
        If AutoAccess Then
            Open()
        End If
        ' CreateEstmConcOpenTable runs before the empty-input check, so it is called even when
        ' nothing is written.
        CreateEstmConcOpenTable()

        ' The array is treated as 1-based, and element 0 is never written. Nothing, or an array
        ' whose upper bound is 0, returns 0 without inserting anything or calling UpdateJobInfo.
        If rdata Is Nothing OrElse UBound(rdata) < 1 Then
            If AutoAccess Then
                Close()
            End If
            Return 0
        End If
        Dim sqlstr As String
        ' INSERT OR REPLACE makes SQLite delete a row that conflicts on a unique or primary key
        ' before inserting the new one, so saving the same key twice keeps the latest values.
        sqlstr = "INSERT  OR REPLACE  INTO " + tablename + "("
        sqlstr = sqlstr & "ConcID,"
        sqlstr = sqlstr & "ID,"
        sqlstr = sqlstr & "Fugo,"
        sqlstr = sqlstr & "L,"
        sqlstr = sqlstr & "H,"
        sqlstr = sqlstr & "DelAreaFlag,"
        sqlstr = sqlstr & "DelVolFlag)"
        sqlstr = sqlstr & " VALUES (  "
        sqlstr = sqlstr & "@ConcID,"
        sqlstr = sqlstr & "@ID,"
        sqlstr = sqlstr & "@Fugo,"
        sqlstr = sqlstr & "@L,"
        sqlstr = sqlstr & "@H,"
        sqlstr = sqlstr & "@DelAreaFlag,"
        sqlstr = sqlstr & "@DelVolFlag)"
        Try
            Dim i As Integer
            ' Example: with UBound 3 and IDs 5, 0 and 7 at indices 1 to 3, rows 1 and 3 are
            ' written and index 2 is skipped.
            For i = 1 To UBound(rdata)
                'データが設定されている場合 
                If rdata(i).ID = 0 Then Continue For
                ' The shared _command keeps its parameters between uses, so they are cleared
                ' before each row's seven values are bound.
                _command.Parameters.Clear()
                _command.Parameters.Add("@ConcID", DbType.Int32).Value = rdata(i).ConcID
                _command.Parameters.Add("@ID", DbType.Int32).Value = rdata(i).ID
                _command.Parameters.Add("@Fugo", DbType.String).Value = rdata(i).Fugo
                _command.Parameters.Add("@L", DbType.Double).Value = rdata(i).L
                _command.Parameters.Add("@H", DbType.Double).Value = rdata(i).H
                _command.Parameters.Add("@DelAreaFlag", DbType.Int16).Value = rdata(i).DelAreaFlag
                _command.Parameters.Add("@DelVolFlag", DbType.Int16).Value = rdata(i).DelVolFlag

                _command.CommandText = sqlstr        ' set the passed query
                ' The status is overwritten for every row, so after the loop it reflects the last
                ' row executed. One or more affected rows map to 0, zero rows to 10000, and a
                ' negative count stays as a nonzero status. An exception leaves the loop at once.
                SaveEstmConcOpen = _command.ExecuteNonQuery()
                If SaveEstmConcOpen > 0 Then
                    SaveEstmConcOpen = 0
                ElseIf SaveEstmConcOpen = 0 Then
                    SaveEstmConcOpen = 10000
                End If
            Next i
        Catch ex As SQLite.SQLiteException
            SaveEstmConcOpen = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            SaveEstmConcOpen = 10000
        End Try
        ' Failure is recorded in _succeeded before closing. UpdateJobInfo is called only for a
        ' zero status, and only after the connection is closed when AutoAccess is set.
        If SaveEstmConcOpen <> 0 Then
            _succeeded = False
        End If
        If AutoAccess Then
            Close()
        End If
        If SaveEstmConcOpen = 0 Then
            Call UpdateJobInfo()
        End If
    End Function

    ''' <summary>
    '''  コンクリートの部材登録
    ''' </summary>
    ''' <param name="rdata"> 部材データ </param>
    ''' <returns>   0:正常
    ''' 0以外：失敗
    '''  </returns>
    Private Function SaveEstmConcDupF(ByVal rdata() As FileFormat.EstmConcDupFxStructure) As Integer
        ' Follows the same sequence as SaveEstmConcOpen for the DupFFF columns of EstmConcDupF:
        ' create the table, skip element 0 and ID 0, bind, insert or replace, then call
        ' UpdateJobInfo on success.
        SaveEstmConcDupF = 0
        Dim tablename As String = "EstmConcDupF"
        If AutoAccess Then
            Open()
        End If
        CreateEstmConcDupFTable()

        ' Nothing or an upper bound of 0 returns 0 after the table creation call, with no insert
        ' and no UpdateJobInfo.
        If rdata Is Nothing OrElse UBound(rdata) < 1 Then
            If AutoAccess Then
                Close()
            End If
            Return 0
        End If
        Dim sqlstr As String
        sqlstr = "INSERT  OR REPLACE  INTO " + tablename + "("
        sqlstr = sqlstr & "ConcID,"
        sqlstr = sqlstr & "ID,"
        sqlstr = sqlstr & "DupFFFFugo,"
        sqlstr = sqlstr & "DupFFFB1,"
        sqlstr = sqlstr & "DupFFFB2,"
        sqlstr = sqlstr & "DupFFFD,"
        sqlstr = sqlstr & "DupFFFLeng)"
        sqlstr = sqlstr & " VALUES (  "
        sqlstr = sqlstr & "@ConcID,"
        sqlstr = sqlstr & "@ID,"
        sqlstr = sqlstr & "@DupFFFFugo,"
        sqlstr = sqlstr & "@DupFFFB1,"
        sqlstr = sqlstr & "@DupFFFB2,"
        sqlstr = sqlstr & "@DupFFFD,"
        sqlstr = sqlstr & "@DupFFFLeng)"
        Try
            Dim i As Integer
            ' Index 0 is not written and elements with ID 0 are skipped, exactly as in
            ' SaveEstmConcOpen.
            For i = 1 To UBound(rdata)
                'データが設定されている場合 
                If rdata(i).ID = 0 Then Continue For
                ' Parameters are cleared each time because the same _command object is reused for
                ' every row.
                _command.Parameters.Clear()
                _command.Parameters.Add("@ConcID", DbType.Int32).Value = rdata(i).ConcID
                _command.Parameters.Add("@ID", DbType.Int32).Value = rdata(i).ID
                _command.Parameters.Add("@DupFFFFugo", DbType.String).Value = rdata(i).DupFFFFugo
                _command.Parameters.Add("@DupFFFB1", DbType.Double).Value = rdata(i).DupFFFB1
                _command.Parameters.Add("@DupFFFB2", DbType.Double).Value = rdata(i).DupFFFB2
                _command.Parameters.Add("@DupFFFD", DbType.Double).Value = rdata(i).DupFFFD
                _command.Parameters.Add("@DupFFFLeng", DbType.Double).Value = rdata(i).DupFFFLeng

                _command.CommandText = sqlstr        ' set the passed query
                ' Each row overwrites the status, so the value after the loop comes from the last
                ' row executed, with zero affected rows mapped to 10000.
                SaveEstmConcDupF = _command.ExecuteNonQuery()
                If SaveEstmConcDupF > 0 Then
                    SaveEstmConcDupF = 0
                ElseIf SaveEstmConcDupF = 0 Then
                    SaveEstmConcDupF = 10000
                End If
            Next i
        Catch ex As SQLite.SQLiteException
            SaveEstmConcDupF = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            SaveEstmConcDupF = 10000
        End Try
        If SaveEstmConcDupF <> 0 Then
            _succeeded = False
        End If
        If AutoAccess Then
            Close()
        End If
        ' UpdateJobInfo follows only a zero status, after the connection has been closed when
        ' AutoAccess is set.
        If SaveEstmConcDupF = 0 Then
            Call UpdateJobInfo()
        End If
    End Function

End Class
End Namespace
