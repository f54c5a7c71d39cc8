' Reads estimate concrete records from a SQLite database into 1-based arrays of FileFormat
' structures, together with each record's opening rows and DupF rows. ReadEstmConc sizes its array
' from the table's record count, runs the caller's SELECT on the shared _command and copies each
' non-null column into the matching field by column name. After closing that reader, it fills each
' record's Open array through ReadEstmConcOpen and its Volume_.DupFFF through ReadConcDupFRecords,
' both keyed by the record's ID. Only ReadEstmConc opens and closes the connection when AutoAccess
' is set, so ReadEstmConcOpen must run while a connection is already open.
Namespace GarroLor
Partial Public Class Database

    ' 見積コンクリート設定テーブル
    Public Function ReadEstmConc(ByRef rdatas() As FileFormat.EstmConcxStructure, Optional whereinfo As String = "SELECT * FROM EstmConc") As Integer

        ' Return code is 0 on success or an empty table, the SQLiteException ErrorCode on a
        ' database error, or 10000 when no row was read or another exception occurred.
        Dim result As Integer = 0
        Dim index As Integer, rcy As Integer
        Dim tablename As String

        tablename = "EstmConc"
        ' Gives the caller a one-element array even on the early return; element 0 is never
        ' filled, so records always start at index 1.
        ReDim rdatas(0)

        '自動的にOpenする場合
        If AutoAccess Then Call Open()

        'データがなければ終了
        rcy = GetRecordNumber(tablename, "")
        ' The count covers the whole table whatever whereinfo says, so the array is sized for
        ' every row even when the query filters. An empty table returns 0, not an error code.
        If rcy < 1 Then
            '自動的にCloseする場合
            If AutoAccess Then Call Close()
            Return 0
        End If
        ReDim rdatas(rcy)

        ' Every slot from 1 to rcy gets a fresh structure, so a field whose column is NULL or
        ' missing from the SELECT keeps the constructor's default.
        For index = 1 To rcy
            rdatas(index) = New FileFormat.EstmConcxStructure
        Next

        Try
            'SELECT句の設定
            _command.CommandText = whereinfo
            Dim oReader As System.Data.SQLite.SQLiteDataReader = _command.ExecuteReader()

            ' From here rcy is reused as the next slot to fill, starting at 1.
            rcy = 1

            Do
                oReader.Read()

                If Not oReader.HasRows Then Exit Do

                For i As Integer = 0 To oReader.FieldCount - 1
                    If oReader.IsDBNull(i) = False Then
                        ' Columns are matched by name, so their order in the SELECT does not
                        ' matter and unknown columns are skipped. Names with the prefixes Offset_,
                        ' Volume_ and Katawaku_ go into the nested members of the same name.
                        Select Case oReader.GetName(i)
                            Case "ID"
                                rdatas(rcy).ID = oReader("ID")
                            Case "BuzaiType"
                                rdatas(rcy).BuzaiType = oReader("BuzaiType")
                            Case "Fugo"
                                rdatas(rcy).Fugo = oReader("Fugo")
                            Case "Kai"
                                rdatas(rcy).Kai = oReader("Kai")
                            Case "X1"
                                rdatas(rcy).X1 = oReader("X1")
                            Case "Y1"
                                rdatas(rcy).Y1 = oReader("Y1")
                            Case "X2"
                                rdatas(rcy).X2 = oReader("X2")
                            Case "Y2"
                                rdatas(rcy).Y2 = oReader("Y2")
                            Case "Offset_X1"
                                rdatas(rcy).Offset.X1 = oReader("Offset_X1")
                            Case "Offset_Y1"
                                rdatas(rcy).Offset.Y1 = oReader("Offset_Y1")
                            Case "Offset_X2"
                                rdatas(rcy).Offset.X2 = oReader("Offset_X2")
                            Case "Offset_Y2"
                                rdatas(rcy).Offset.Y2 = oReader("Offset_Y2")
                            Case "BB"
                                rdatas(rcy).BB = oReader("BB")
                            Case "DD"
                                rdatas(rcy).DD = oReader("DD")
                            Case "HH1"
                                rdatas(rcy).HH1 = oReader("HH1")
                            Case "HH2"
                                rdatas(rcy).HH2 = oReader("HH2")
                            Case "Leng"
                                rdatas(rcy).Leng = oReader("Leng")
                            Case "LengHan"
                                rdatas(rcy).LengHan = oReader("LengHan")
                            Case "LengDeltGGG"
                                rdatas(rcy).LengDeltGGG = oReader("LengDeltGGG")
                            Case "AREA"
                                rdatas(rcy).AREA = oReader("AREA")
                            Case "Volume_Fks"
                                rdatas(rcy).Volume_.Fks = oReader("Volume_Fks")
                            Case "Volume_Han"
                                rdatas(rcy).Volume_.Han = oReader("Volume_Han")
                            Case "Volume_DeltCFT"
                                rdatas(rcy).Volume_.DeltCFT = oReader("Volume_DeltCFT")
                            Case "Volume_DupFFFNum"
                                rdatas(rcy).Volume_.DupFFFNum = oReader("Volume_DupFFFNum")
                            Case "Volume_DeltFGG"
                                rdatas(rcy).Volume_.DeltFGG = oReader("Volume_DeltFGG")
                            Case "OpenArea"
                                rdatas(rcy).OpenArea = oReader("OpenArea")
                            Case "OpenNum"
                                rdatas(rcy).OpenNum = oReader("OpenNum")
                            Case "Volume"
                                rdatas(rcy).Volume = oReader("Volume")
                            Case "Katawaku_L"
                                rdatas(rcy).Katawaku.L = oReader("Katawaku_L")
                            Case "Katawaku_H"
                                rdatas(rcy).Katawaku.H = oReader("Katawaku_H")
                            Case "Katawaku_DeltFFFG"
                                rdatas(rcy).Katawaku.DeltFFFG = oReader("Katawaku_DeltFFFG")
                            Case "Katawaku_DeltCCC"
                                rdatas(rcy).Katawaku.DeltCCC = oReader("Katawaku_DeltCCC")
                            Case "Katawaku_GGGt1"
                                rdatas(rcy).Katawaku.GGGt1 = oReader("Katawaku_GGGt1")
                            Case "Katawaku_GGGt2"
                                rdatas(rcy).Katawaku.GGGt2 = oReader("Katawaku_GGGt2")
                            Case "Katawaku_DeltGGG"
                                rdatas(rcy).Katawaku.DeltGGG = oReader("Katawaku_DeltGGG")
                            Case "Katawaku_GGGLD"
                                rdatas(rcy).Katawaku.GGGLD = oReader("Katawaku_GGGLD")
                            Case "Katawaku_GGGLB"
                                rdatas(rcy).Katawaku.GGGLB = oReader("Katawaku_GGGLB")
                            Case "Katawaku_Han"
                                rdatas(rcy).Katawaku.Han = oReader("Katawaku_Han")
                            Case "KatawakuArea"
                                rdatas(rcy).KatawakuArea = oReader("KatawakuArea")
                            Case "Fc"
                                rdatas(rcy).Fc = oReader("Fc")
                        End Select
                    End If
                Next
                ' Once the loop ends, rcy minus 1 is the number of rows stored.
                rcy += 1
            Loop

            ' The reader is closed before the child loops below because those loops reuse the same
            ' _command for their own queries.
            oReader.Close()

            ' An rcy of 1 means no row was stored, and this is reported as 10000 even though an
            ' empty table returned 0 earlier. For example, a WHERE clause that matches nothing in
            ' a non-empty table gives 10000.
            If rcy < 2 Then
                result = 10000
            Else

                Dim row As Integer
                For row = 1 To rcy - 1
                    ' The return codes of the child reads are discarded. A record without openings
                    ' makes ReadEstmConcOpen return 10000, but result does not change.
                    Dim bstr As String = "SELECT * FROM EstmConcOpen WHERE ConcID=" & rdatas(row).ID
                    Call ReadEstmConcOpen(rdatas(row).Open, bstr)
                Next

                For row = 1 To rcy - 1
                    Dim bstr As String = "SELECT * FROM EstmConcDupF WHERE ConcID=" & rdatas(row).ID
                    Call ReadConcDupFRecords(rdatas(row).Volume_.DupFFF, bstr)
                Next

            End If

        Catch ex As System.Data.SQLite.SQLiteException
            result = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try

        ' This method only ever clears _succeeded and never sets it back to True.
        If result <> 0 Then
            _succeeded = False
        End If

        '自動的にCloseする場合
        If AutoAccess Then Call Close()

        Return result
    End Function

    ' 見積コンクリート開口テーブル
    Private Function ReadEstmConcOpen(ByRef rdatas() As FileFormat.EstmConcOpenxStructure, Optional whereinfo As String = "Select * FROM EstmConcOpen") As Integer

        ' Uses the same return code scheme as ReadEstmConc. It never opens or closes the
        ' connection itself, so it relies on the caller's open connection and _command.
        Dim result As Integer = 0
        Dim index As Integer, rcy As Integer
        Dim tablename As String

        tablename = "EstmConcOpen"
        ReDim rdatas(0)

        'データがなければ終了
        rcy = GetRecordNumber(tablename, "")
        ' The count is for the whole EstmConcOpen table, not just the caller's ConcID. The array
        ' is therefore oversized until it is trimmed below.
        If rcy < 1 Then Return 0

        ReDim rdatas(rcy)

        For index = 1 To rcy
            rdatas(index) = New FileFormat.EstmConcOpenxStructure
        Next

        Try
            'SELECT句の設定
            _command.CommandText = whereinfo
            Dim oReader As System.Data.SQLite.SQLiteDataReader = _command.ExecuteReader()

            rcy = 1

            Do
                oReader.Read()

                If Not oReader.HasRows Then Exit Do

                For i As Integer = 0 To oReader.FieldCount - 1
                    If oReader.IsDBNull(i) = False Then
                        Select Case oReader.GetName(i)
                            Case "ConcID"
                                rdatas(rcy).ConcID = oReader("ConcID")
                            Case "ID"
                                rdatas(rcy).ID = oReader("ID")
                            Case "Fugo"
                                rdatas(rcy).Fugo = oReader("Fugo")
                            Case "L"
                                rdatas(rcy).L = oReader("L")
                            Case "H"
                                rdatas(rcy).H = oReader("H")
                            Case "DelAreaFlag"
                                rdatas(rcy).DelAreaFlag = oReader("DelAreaFlag")
                            Case "DelVolFlag"
                                rdatas(rcy).DelVolFlag = oReader("DelVolFlag")
                        End Select
                    End If
                Next
                rcy += 1
            Loop

            ' Trims the array to the rows actually stored. For example, with three rows read rcy
            ' is 4, so the array becomes indices 0 to 3 with 1 to 3 filled.
            ReDim Preserve rdatas(rcy - 1)

            oReader.Close()

            ' When no row matches the query, the result is 10000, and ReadEstmConc ignores that
            ' value.
            If rcy < 2 Then
                result = 10000
            End If

        Catch ex As System.Data.SQLite.SQLiteException
            result = ex.ErrorCode
            ' On failure the caller gets a one-element array, so no partly filled data from a
            ' failed query is kept.
            ReDim rdatas(0)
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
            ReDim rdatas(0)
        End Try

        Return result
    End Function

End Class
End Namespace
