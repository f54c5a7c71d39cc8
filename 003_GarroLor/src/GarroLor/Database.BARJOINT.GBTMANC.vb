' Saves and loads two kinds of per-index records in the SQLite tables BARJOINT and GBTMANC, and
' writes KOZAI rows, as part of the Database class. Each writer spreads every array element over
' one row per member field, keyed by (Sou, Buzai), where Sou is the array index and Buzai a fixed
' code; each reader reverses that mapping and places every row's values into rdata(Sou) by its
' Buzai code. When AutoAccess is True each public method opens the connection first and closes it
' last; otherwise the caller must already have it open. All methods share the class's _command
' object, so one call must finish before the next starts. Each returns 0 on success, an SQLite
' error code, or 10000 for other failures, and clears _succeeded on any nonzero result. Writers
' create their table if it is missing and call UpdateJobInfo only after a fully successful write.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports GarroLor.BasicTool

Namespace GarroLor
Partial Public Class Database

#Region "Variable"

#End Region

#Region "Define BARJOINTTable"


    ''' <summary>
    ''' テーブルBARJOINTに書き込みを行う
    ''' </summary>
    Public Function WriteBARJOINT(ByVal wdata As FileFormat.BARJOINTxStructure()) As Integer
        ' Result code: 0 on success, the SQLite error code if a statement throws, or 10000 for any
        ' other exception.
        Dim count As Integer = 0
        Dim Sql As String

        ' When AutoAccess is True this method owns the connection for its whole span; otherwise
        ' _command is used on whatever connection the caller opened.
        If AutoAccess = True Then
            Open()
        End If
        ' The table is created before the empty check, so even a call with no data leaves a
        ' BARJOINT table in the database. The Boolean result is not checked here; a failed create
        ' surfaces as an SQLite error on the first insert.
        CreateBarjointTable()
        ' An array whose upper bound is 0 (one element) counts as empty and writes nothing. The
        ' call still returns 0 but does not call UpdateJobInfo.
        If wdata Is Nothing OrElse (UBound(wdata) < 1) Then
            If (AutoAccess = True) Then
                Close()
            End If
            Return count
        End If


        ' One parameterised statement is built once and reused for every row; only the parameter
        ' values change between executions.
        Sql = "INSERT INTO BARJOINT("
        Sql = Sql & "Sou,"
        Sql = Sql & "Buzai,"
        Sql = Sql & "Way,"
        Sql = Sql & "JointType,"
        Sql = Sql & "L1)"
        Sql = Sql & " VALUES (  "
        Sql = Sql & "@Sou,"
        Sql = Sql & "@Buzai,"
        Sql = Sql & "@Way,"
        Sql = Sql & "@JointType,"
        Sql = Sql & "@L1)"

        Try
            Dim i As Integer
            ' Each element becomes seven rows sharing Sou = i, with Buzai 1 to 7 taken from
            ' Column, Post, Wall, Girder, Beam, Slab and Kiso. An array with upper bound 2 yields
            ' 21 rows. Because (Sou, Buzai) is the primary key, an existing row for the same pair
            ' makes the insert throw, which jumps to the Catch and leaves the later rows
            ' unwritten.
            For i = 0 To UBound(wdata)

                ' Parameters are cleared before each row because the same _command object is
                ' shared with every other method of the class.
                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 1
                ' Only the Buzai 1 row carries a Way value; the other six rows store NULL in that
                ' column.
                _command.Parameters.Add("@Way", DbType.Int16).Value = wdata(i).Column.Way
                _command.Parameters.Add("@JointType", DbType.Int16).Value = wdata(i).Column.JointType
                _command.Parameters.Add("@L1", DbType.Int16).Value = wdata(i).Column.L1
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                ' A positive affected-row count is folded back to 0. The value is overwritten by
                ' each insert, so it ends nonzero only through the Catch blocks or a negative
                ' count from the last insert.
                If count > 0 Then
                    count = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 2
                _command.Parameters.Add("@Way", DbType.Int16).Value = DBNull.Value
                _command.Parameters.Add("@JointType", DbType.Int16).Value = wdata(i).Post.JointType
                _command.Parameters.Add("@L1", DbType.Int16).Value = wdata(i).Post.L1
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 3
                _command.Parameters.Add("@Way", DbType.Int16).Value = DBNull.Value
                _command.Parameters.Add("@JointType", DbType.Int16).Value = wdata(i).Wall.JointType
                _command.Parameters.Add("@L1", DbType.Int16).Value = wdata(i).Wall.L1
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 4
                _command.Parameters.Add("@Way", DbType.Int16).Value = DBNull.Value
                _command.Parameters.Add("@JointType", DbType.Int16).Value = wdata(i).Girder.JointType
                _command.Parameters.Add("@L1", DbType.Int16).Value = wdata(i).Girder.L1
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                End If


                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 5
                _command.Parameters.Add("@Way", DbType.Int16).Value = DBNull.Value
                _command.Parameters.Add("@JointType", DbType.Int16).Value = wdata(i).Beam.JointType
                _command.Parameters.Add("@L1", DbType.Int16).Value = wdata(i).Beam.L1
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 6
                _command.Parameters.Add("@Way", DbType.Int16).Value = DBNull.Value
                _command.Parameters.Add("@JointType", DbType.Int16).Value = wdata(i).Slab.JointType
                _command.Parameters.Add("@L1", DbType.Int16).Value = wdata(i).Slab.L1
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 7
                _command.Parameters.Add("@Way", DbType.Int16).Value = DBNull.Value
                _command.Parameters.Add("@JointType", DbType.Int16).Value = wdata(i).Kiso.JointType
                _command.Parameters.Add("@L1", DbType.Int16).Value = wdata(i).Kiso.L1
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                End If
            Next i

        Catch ex As SQLiteException
            ' On an SQLite failure the library's error code is returned, and _lastErrorMessage is
            ' not updated.
            count = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' Any other exception records its message and returns the fixed code 10000.
            count = 10000
        End Try
        If count <> 0 Then
            ' _succeeded is only cleared here, never set back to True, so it stays False after any
            ' failed call.
            _succeeded = False
        End If
        If AutoAccess = True Then
            Close()
        End If

        If count = 0 Then
            ' UpdateJobInfo runs only after a fully successful write, and after the connection has
            ' already been closed when AutoAccess is True.
            UpdateJobInfo()
        End If

        Return count
    End Function

    ''' <summary>
    ''' テーブルBARJOINTから梁柱継手情報を取り出す
    ''' </summary>
    Public Function ReadBARJOINT(ByRef rdata As FileFormat.BARJOINTxStructure()) As Integer
        Dim count As Integer = 0
        Dim Sql As String
        ' rdata is reset to one element first, so every early return hands back this one-element
        ' array instead of the caller's old contents.
        ReDim rdata(0)
        If AutoAccess = True Then
            Open()
        End If
        ' The returned row count is used as the highest index, which gives one more slot than
        ' there are rows.
        Dim iCon As Integer = GetRecordNumber("BARJOINT", "")
        Dim i As Integer
        ' With no rows there is nothing to load, and 0 is returned along with the one-element
        ' rdata from above.
        If (iCon) < 1 Then
            If (AutoAccess = True) Then
                Close()
            End If
            Return 0
        End If

        ' The buffer is sized by total rows rather than by distinct Sou values, and is trimmed
        ' after reading. Each slot gets a new structure so its member fields can be assigned.
        ReDim rdata(iCon)
        For i = 0 To iCon
            rdata(i) = New FileFormat.BARJOINTxStructure
        Next i

        Dim astr As String
        Dim SQRead As SQLiteDataReader = Nothing

        Sql = "SELECT * FROM BARJOINT"
        Try
            Dim j As Integer
            Dim iBuzaiColumnJ As Integer
            Dim rSou As Integer
            Dim rBuzai As Integer
            Dim rWay As Integer
            Dim rJointType As Integer
            Dim L1 As Integer
            _command.CommandText = Sql
            SQRead = _command.ExecuteReader()
            ' iCon is reused as a row counter that starts at 1, so a value below 2 after the loop
            ' means no row was read.
            iCon = 1
            iBuzaiColumnJ = 0
            ' The loop exits when Read returns False or HasRows is False.
            Do
                If SQRead.Read() = False Then
                    Exit Do
                End If

                If SQRead.HasRows = False Then
                    Exit Do
                End If

                ' Fields are matched by column name, so the column order of SELECT * does not
                ' matter. NULL fields are skipped, which leaves the variable holding the previous
                ' row's value (0 on the first row). Way is NULL on every row except Buzai 1, and
                ' only the Buzai 1 case reads rWay.
                For j = 0 To SQRead.FieldCount - 1
                    If SQRead.IsDBNull(j) = False Then
                        astr = SQRead.GetName(j)
                        Select Case astr
                            Case "Sou"
                                rSou = CInt(SQRead.Item("Sou"))
                            Case "Buzai"
                                rBuzai = CInt(SQRead.Item("Buzai"))
                            Case "Way"
                                rWay = CInt(SQRead.Item("Way"))
                            Case "JointType"
                                rJointType = CInt(SQRead.Item("JointType"))
                            Case "L1"
                                L1 = CInt(SQRead.Item("L1"))
                        End Select
                    End If
                Next

                ' Reverses the Buzai mapping of WriteBARJOINT, and a Buzai outside 1 to 7 is
                ' ignored. A Sou beyond the buffer's upper bound raises an index exception, which
                ' ends in the general Catch with code 10000.
                Select Case rBuzai
                    Case 1
                        rdata(rSou).Column.Way = rWay
                        rdata(rSou).Column.JointType = rJointType
                        rdata(rSou).Column.L1 = L1
                    Case 2
                        rdata(rSou).Post.JointType = rJointType
                        rdata(rSou).Post.L1 = L1
                    Case 3
                        rdata(rSou).Wall.JointType = rJointType
                        rdata(rSou).Wall.L1 = L1
                    Case 4
                        rdata(rSou).Girder.JointType = rJointType
                        rdata(rSou).Girder.L1 = L1
                    Case 5
                        rdata(rSou).Beam.JointType = rJointType
                        rdata(rSou).Beam.L1 = L1
                    Case 6
                        rdata(rSou).Slab.JointType = rJointType
                        rdata(rSou).Slab.L1 = L1
                    Case 7
                        rdata(rSou).Kiso.JointType = rJointType
                        rdata(rSou).Kiso.L1 = L1
                End Select
                ' Tracks the highest Sou seen so the buffer can be cut down to exactly the stored
                ' indices.
                If iBuzaiColumnJ < rSou Then
                    iBuzaiColumnJ = rSou
                End If
                iCon = iCon + 1
            Loop
            ' Trims the buffer while keeping its contents. Example: 21 rows for Sou 0 to 2 first
            ' allocate rdata(0 To 21), and this shrinks it to rdata(0 To 2).
            ReDim Preserve rdata(iBuzaiColumnJ)
            ' The count said rows existed but the reader returned none, and this is reported as
            ' 10000.
            If iCon < 2 Then
                count = 10000
            End If
            SQRead.Close()
        Catch ex As SQLiteException
            count = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            count = 10000
        Finally
            ' Closes the reader on every exit path, including exceptions, so the shared command is
            ' not left with an open reader.
            If SQRead IsNot Nothing AndAlso SQRead.IsClosed = False Then
                SQRead.Close()
            End If
        End Try
        If count <> 0 Then
            _succeeded = False
        End If
        If AutoAccess = True Then
            Close()
        End If
        Return count
    End Function

    ''' <summary>
    ''' Creates BARJOINT if it is absent, with a (Sou, Buzai) primary key, so each Sou holds at most
    ''' one row per Buzai code, and existing rows are kept. If the create call reports a negative
    ''' count, the table is emptied through ClearTable. Any exception is swallowed and only turns
    ''' the result into False.
    ''' </summary>
    Private Function CreateBarjointTable() As Boolean
        Dim Sql As String
        Dim retstatus As Boolean = True

        Sql = "CREATE TABLE  IF NOT EXISTS BARJOINT( "
        Sql = Sql & "Sou INTEGER(3),"
        Sql = Sql & "Buzai INTEGER(1),"
        Sql = Sql & "Way INTEGER(1) ,"
        Sql = Sql & "JointType INTEGER(1) ,"
        Sql = Sql & "L1 INTEGER(2),"
        Sql = Sql & "Primary Key(Sou,Buzai))"

        Try
            _command.CommandText = Sql
            If (_command.ExecuteNonQuery() < 0) Then
                ClearTable("BARJOINT")
            End If

        Catch ex As Exception
            retstatus = False
        End Try
        Return retstatus
    End Function
#End Region

#Region "Define GBTMANCTable"

    ''' <summary>
    ''' テーブルGBTMANCに柱脚固定度のデータを書き込む
    ''' </summary>
    Public Function WriteGBTMANC(ByVal wdata As FileFormat.GBTMANCxStructure()) As Integer
        Dim count As Integer = 0
        Dim Sql As String

        If AutoAccess = True Then
            Open()
        End If
        ' As in WriteBARJOINT, the table is created before the empty check, and a one-element
        ' array writes nothing and returns 0.
        CreateGbtmancTable()
        If wdata Is Nothing OrElse (UBound(wdata) < 1) Then
            If (AutoAccess = True) Then
                Close()
            End If
            Return count
        End If

        Sql = "INSERT INTO GBTMANC("
        Sql = Sql & "Sou,"
        Sql = Sql & "Buzai,"
        Sql = Sql & "GBtmAnc)"
        Sql = Sql & " VALUES (  "
        Sql = Sql & "@Sou,"
        Sql = Sql & "@Buzai,"
        Sql = Sql & "@GBtmAnc)"

        Try
            Dim i As Integer
            ' Each element becomes eight rows with Sou = i and Buzai 1 to 8, in the order
            ' GirderMomentGroupA/B, FoundationGirderMomentA/B, BeamMomentGroupA/B and
            ' FoundationBeamMomentA/B. ReadGBTMANC relies on this fixed count of eight rows per
            ' index.
            For i = 0 To UBound(wdata)

                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 1
                _command.Parameters.Add("@GBtmAnc", DbType.Int16).Value = wdata(i).GirderMomentGroupA
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                ' A positive row count maps to 0 and zero affected rows maps to 10000, while a
                ' negative value passes through. Each insert overwrites count, so without an
                ' exception the return reflects the last insert executed.
                If count > 0 Then
                    count = 0
                ElseIf count = 0 Then
                    count = 10000
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 2
                _command.Parameters.Add("@GBtmAnc", DbType.Int16).Value = wdata(i).GirderMomentGroupB
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                ElseIf count = 0 Then
                    count = 10000
                End If


                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 3
                _command.Parameters.Add("@GBtmAnc", DbType.Int16).Value = wdata(i).FoundationGirderMomentA
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                ElseIf count = 0 Then
                    count = 10000
                End If

                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 4
                _command.Parameters.Add("@GBtmAnc", DbType.Int16).Value = wdata(i).FoundationGirderMomentB
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                ElseIf count = 0 Then
                    count = 10000
                End If


                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 5
                _command.Parameters.Add("@GBtmAnc", DbType.Int16).Value = wdata(i).BeamMomentGroupA
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                End If


                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 6
                _command.Parameters.Add("@GBtmAnc", DbType.Int16).Value = wdata(i).BeamMomentGroupB
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                ElseIf count = 0 Then
                    count = 10000
                End If


                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 7
                _command.Parameters.Add("@GBtmAnc", DbType.Int16).Value = wdata(i).FoundationBeamMomentA
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                ElseIf count = 0 Then
                    count = 10000
                End If


                _command.Parameters.Clear()
                _command.Parameters.Add("@Sou", DbType.Int16).Value = i
                _command.Parameters.Add("@Buzai", DbType.Int16).Value = 8
                _command.Parameters.Add("@GBtmAnc", DbType.Int16).Value = wdata(i).FoundationBeamMomentB
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                If count > 0 Then
                    count = 0
                ElseIf count = 0 Then
                    count = 10000
                End If
            Next i
        Catch ex As SQLiteException
            ' An SQLite failure returns its error code and stops writing the remaining rows.
            count = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            count = 10000
        End Try
        If count <> 0 Then
            _succeeded = False
        End If
        If AutoAccess = True Then
            Close()
        End If
        If count = 0 Then
            UpdateJobInfo()
        End If
        Return count
    End Function

    ''' <summary>
    ''' テーブルGBTMANCから柱脚固定度を読み込む
    ''' </summary>
    Public Function ReadGBTMANC(ByRef rdata As FileFormat.GBTMANCxStructure()) As Integer
        Dim count As Integer = 0
        Dim Sql As String
        ' The same reset as ReadBARJOINT, so early returns leave a one-element array.
        ReDim rdata(0)
        If AutoAccess = True Then
            Open()
        End If

        ' Derives the highest index from the row count, assuming eight rows per Sou. Example: 24
        ' rows gives 24 / 8 - 1 = 2, so rdata(0 To 2). CInt rounds halves to even, so 20 rows
        ' gives 1.5, which becomes 2. With 8 rows or fewer the result is 0 or less, and the method
        ' returns 0 without reading any row.
        Dim iCon As Integer = CInt((GetRecordNumber("GBTMANC", "") / 8) - 1)
        Dim i As Integer
        If iCon <= 0 Then
            If (AutoAccess = True) Then
                Close()
            End If
            Return 0
        End If

        ' Unlike ReadBARJOINT, this buffer is never trimmed, and its size comes only from the row
        ' count.
        ReDim rdata(iCon)
        For i = 0 To iCon
            rdata(i) = New FileFormat.GBTMANCxStructure
        Next i

        Dim astr As String
        Dim SQRead As SQLiteDataReader = Nothing

        Sql = "SELECT * FROM GBTMANC"
        Try
            Dim j As Integer
            Dim rSou As Integer
            Dim rBuzai As Integer
            Dim rGBtmAnc As Integer
            _command.CommandText = Sql
            SQRead = _command.ExecuteReader()
            iCon = 1
            Do
                If SQRead.Read() = False Then
                    Exit Do
                End If
                If SQRead.HasRows = False Then
                    Exit Do
                End If
                ' Fields are matched by name, and a NULL field keeps the previous row's value.
                For j = 0 To SQRead.FieldCount - 1
                    If SQRead.IsDBNull(j) = False Then
                        astr = SQRead.GetName(j)
                        Select Case astr
                            Case "Sou"
                                rSou = CInt(SQRead.Item("Sou"))
                            Case "Buzai"
                                rBuzai = CInt(SQRead.Item("Buzai"))
                            Case "GBtmAnc"
                                rGBtmAnc = CInt(SQRead.Item("GBtmAnc"))
                        End Select
                    End If
                Next

                ' Reverses the Buzai codes of WriteGBTMANC, and codes outside 1 to 8 are ignored.
                ' A Sou past the computed upper bound throws and ends with 10000.
                Select Case rBuzai
                    Case 1
                        rdata(rSou).GirderMomentGroupA = rGBtmAnc
                    Case 2
                        rdata(rSou).GirderMomentGroupB = rGBtmAnc
                    Case 3
                        rdata(rSou).FoundationGirderMomentA = rGBtmAnc
                    Case 4
                        rdata(rSou).FoundationGirderMomentB = rGBtmAnc
                    Case 5
                        rdata(rSou).BeamMomentGroupA = rGBtmAnc
                    Case 6
                        rdata(rSou).BeamMomentGroupB = rGBtmAnc
                    Case 7
                        rdata(rSou).FoundationBeamMomentA = rGBtmAnc
                    Case 8
                        rdata(rSou).FoundationBeamMomentB = rGBtmAnc
                End Select
                iCon = iCon + 1
            Loop
            ' iCon counts rows from 1, so a value below 2 means the reader returned nothing after
            ' the count reported rows.
            If iCon < 2 Then
                count = 10000
            End If
            SQRead.Close()
        Catch ex As SQLiteException
            count = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            count = 10000
        Finally
            If SQRead IsNot Nothing AndAlso SQRead.IsClosed = False Then
                SQRead.Close()
            End If
        End Try
        If count <> 0 Then
            _succeeded = False
        End If
        If AutoAccess = True Then
            Close()
        End If


        Return count
    End Function

    ''' <summary>
    ''' Creates GBTMANC with the same (Sou, Buzai) key as BARJOINT. Existing rows are kept, a
    ''' negative result from the create empties the table, and errors only make the result False.
    ''' </summary>
    Private Function CreateGbtmancTable() As Boolean
        Dim Sql As String
        Dim retstatus As Boolean = True

        Sql = "CREATE TABLE  IF NOT EXISTS GBTMANC( "
        Sql = Sql & "Sou INTEGER(3),"
        Sql = Sql & "Buzai INTEGER(1),"
        Sql = Sql & "GBtmAnc INTEGER(1),"
        Sql = Sql & "Primary Key(Sou,Buzai))"

        Try
            _command.CommandText = Sql
            If (_command.ExecuteNonQuery() < 0) Then
                ClearTable("GBTMANC")
            End If

        Catch ex As Exception
            retstatus = False
        End Try
        Return retstatus
    End Function
#End Region

#Region "Define KOZAITable"

    ''' <summary>
    ''' テーブルKOZAIに書き込みを行う
    ''' </summary>
    ''' <param name="wdata">書き込むデータ</param>
    ''' <returns>エラーコード（正常時は0）</returns>
    Public Function WriteKOZAI(ByVal wdata As FileFormat.KOZAIxStructure()) As Integer

        ' #### DATABASE転送 ####

        Dim count As Integer = 0
        Dim Sql As String

        If AutoAccess = True Then
            Open()
        End If
        ' The table is created before the empty check, as in the other writers.
        CreateKozaiTable()
        ' The loop below starts at index 1, so element 0 is never written, and an array whose
        ' upper bound is below 1 has nothing to insert.
        If wdata Is Nothing OrElse (UBound(wdata) < 1) Then
            If (AutoAccess = True) Then
                Close()
            End If
            Return count
        End If

        Sql = "INSERT INTO KOZAI("
        Sql = Sql & "MM,"
        Sql = Sql & "Kozai,"
        Sql = Sql & "Suffix,"
        ' DevelopmentFlag.TblKozaiFlag chooses between a four-column insert (MM, Kozai, Suffix,
        ' UnChange) and a twelve-column insert that adds Koshu, SigmaU, ft1 to ft3, alfaM, alfaQ
        ' and DataVersion. The flag is read again when binding, so it must not change during the
        ' call or the statement and its parameters will differ.
        If DevelopmentFlag.TblKozaiFlag = True Then
            Sql = Sql & "UnChange,"
            Sql = Sql & "Koshu,"
            Sql = Sql & "SigmaU,"
            Sql = Sql & "ft1,"
            Sql = Sql & "ft2,"
            Sql = Sql & "ft3,"
            Sql = Sql & "alfaM,"
            Sql = Sql & "alfaQ,"
            Sql = Sql & "DataVersion)"
        Else
            Sql = Sql & "UnChange)"
        End If
        Sql = Sql & " VALUES (  "
        Sql = Sql & "@MM,"
        Sql = Sql & "@Kozai,"
        Sql = Sql & "@Suffix,"
        If DevelopmentFlag.TblKozaiFlag = True Then
            Sql = Sql & "@UnChange,"
            Sql = Sql & "@Koshu,"
            Sql = Sql & "@SigmaU,"
            Sql = Sql & "@ft1,"
            Sql = Sql & "@ft2,"
            Sql = Sql & "@ft3,"
            Sql = Sql & "@alfaM,"
            Sql = Sql & "@alfaQ,"
            Sql = Sql & "@DataVersion)"
        Else
            Sql = Sql & "@UnChange)"
        End If

        Try
            Dim i As Integer
            For i = 1 To UBound(wdata)

                _command.Parameters.Clear()
                _command.Parameters.Add("@MM", DbType.Int16).Value = wdata(i).MM
                _command.Parameters.Add("@Kozai", DbType.String).Value = wdata(i).Kozai
                _command.Parameters.Add("@Suffix", DbType.String).Value = wdata(i).Suffix
                ' @UnChange is bound in both modes because both column lists include it.
                _command.Parameters.Add("@UnChange", DbType.Boolean).Value = wdata(i).UnChange
                If DevelopmentFlag.TblKozaiFlag = True Then
                    _command.Parameters.Add("@Koshu", DbType.String).Value = wdata(i).Koshu
                    _command.Parameters.Add("@SigmaU", DbType.Double).Value = wdata(i).SigmaU
                    _command.Parameters.Add("@ft1", DbType.Double).Value = wdata(i).ft1
                    _command.Parameters.Add("@ft2", DbType.Double).Value = wdata(i).ft2
                    _command.Parameters.Add("@ft3", DbType.Double).Value = wdata(i).ft3
                    _command.Parameters.Add("@alfaM", DbType.Double).Value = wdata(i).alfaM
                    _command.Parameters.Add("@alfaQ", DbType.Double).Value = wdata(i).alfaQ
                    _command.Parameters.Add("@DataVersion", DbType.Int16).Value = wdata(i).DataVersion
                End If
                _command.CommandText = Sql
                count = _command.ExecuteNonQuery()
                ' A positive count becomes 0 and zero becomes 10000. The value is overwritten for
                ' each row, so without an exception the result reflects the last insert.
                If count > 0 Then
                    count = 0
                ElseIf count = 0 Then
                    count = 10000
                End If
            Next i
        Catch ex As SQLiteException
            count = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            count = 10000
        End Try
        If count <> 0 Then
            _succeeded = False
        End If
        If AutoAccess = True Then
            Close()
        End If
        ' As in the other writers, job info is updated only after a fully successful write.
        If count = 0 Then
            UpdateJobInfo()
        End If

        Return count
    End Function

#End Region

End Class
End Namespace
