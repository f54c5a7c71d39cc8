' Reads and creates the SQLite tables that hold 3D detail records for the Database class.
' ReadDetail3DArray counts the Detail3DArray rows (all rows, or one BzType when Flag is positive)
' and sizes a 1-based array from that count. It fills each element from its row by column name,
' then calls the child loaders for every row read, passing that row's RecID and BzType. The five
' Create...Table functions build Detail3DArray and its four child tables when absent. Each child
' table is keyed by RecID plus its own ID, and every table carries BzType so rows can be removed
' per Flag. All statements go through the shared _command, and when AutoAccess is True the read
' opens and closes the connection itself.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
    Partial Public Class Database

        ''' <summary>
        ''' Returns 0 on success or when nothing matches, the SQLite error code on an
        ''' SQLiteException, and 10000 on other failures. Records land in Detail3DArrayData(1) to
        ''' (count) and element 0 is not filled. A Flag of zero or less reads every row; a positive
        ''' Flag reads only rows whose BzType equals Flag.
        ''' </summary>
        Public Function ReadDetail3DArray(Flag As Integer, ByRef Detail3DArrayData() As FileFormat.Detail3DArrayxStructure) As Integer

            Dim Retu As Integer
            Dim SqlCmd3 As String
            Dim DBDR3 As SQLiteDataReader = Nothing
            Dim Rn As Integer
            Dim FieldCount As Integer
            Dim i As Integer, Kn As Integer
            Dim DBFName As String
            ' Parallel to Detail3DArrayData by index: each row's key is kept here rather than in
            ' the structure and is used only to find that row's child records.
            Dim RecID() As Integer

            Dim TR As Integer
            Dim SqlCmd As String
            Dim RecordN As Integer

            ' Resetting to a single element gives the caller a length-1 array whenever the
            ' function leaves before filling, including the empty-result return below.
            ReDim Detail3DArrayData(0)

            Retu = 0
            ' The connection is opened only under AutoAccess, and each exit path below closes it
            ' under the same condition.
            If AutoAccess = True Then
                Call Open()
            End If
            ' Flag is joined into the SQL as a number. The count and the select share the same
            ' WHERE clause so the array size matches the filtered set; for example, Flag 2 gives
            ' "Select * FROM Detail3DArray WHERE BzType=2".
            If Flag > 0 Then
                SqlCmd = " WHERE BzType=" & Flag
                TR = GetRecordNumber("Detail3DArray", SqlCmd)
                SqlCmd3 = "Select * FROM Detail3DArray" & SqlCmd
            Else
                TR = GetRecordNumber("Detail3DArray", "")
                SqlCmd3 = "Select * FROM Detail3DArray"
            End If
            ' No matching rows is not an error: the function returns 0 and leaves _succeeded
            ' untouched.
            If TR < 1 Then
                If AutoAccess = True Then
                    Call Close()
                End If
                Return 0
            End If
            ' Sized to TR so indices 1..TR are usable; with TR = 3 the array has elements 0..3 and
            ' only 1..3 get instances below.
            ReDim Detail3DArrayData(TR)
            ReDim RecID(TR)
            ' Each element gets its own new instance before the reader writes into its fields, so
            ' a column left NULL keeps the value set by New.
            For RecordN = 1 To TR
                Detail3DArrayData(RecordN) = New FileFormat.Detail3DArrayxStructure
            Next

            Try
                _command.CommandText = SqlCmd3
                DBDR3 = _command.ExecuteReader()

                ' Rn is the 1-based slot for the current row; after the loop it is one more than
                ' the number of rows taken.
                Rn = 1
                Do
                    DBDR3.Read()
                    ' The loop's only exit is HasRows reporting False; the Boolean returned by
                    ' Read is not consulted.
                    If DBDR3.HasRows() = False Then
                        Exit Do
                    End If

                    ' Turned into the last column index for the 0-based loop below.
                    FieldCount = DBDR3.FieldCount - 1
                    For i = 0 To FieldCount
                        ' NULL columns are skipped, leaving the matching field at its default.
                        If Not DBDR3.IsDBNull(i) Then
                            DBFName = DBDR3.GetName(i)
                            ' Columns are matched by name, so their order in the table does not
                            ' matter and a column with no Case is ignored. Several column names
                            ' differ from their fields: STX goes to StartX, Ho to Height and
                            ' KEIJYO to SectionShape. With Option Strict Off, each Object value
                            ' converts implicitly to the field's type, and a value that cannot
                            ' convert throws into the general Catch.
                            Select Case DBFName
                                Case "RecID"
                                    ' RecID goes to the parallel array, not the structure; the
                                    ' child loaders below rely on it.
                                    RecID(Rn) = DBDR3("RecID")
                                Case "BzType"
                                    Detail3DArrayData(Rn).BzType = DBDR3("BzType")
                                Case "Fugo"
                                    Detail3DArrayData(Rn).Fugo = DBDR3("Fugo")
                                Case "STX"
                                    Detail3DArrayData(Rn).StartX = DBDR3("STX")
                                Case "STY"
                                    Detail3DArrayData(Rn).StartY = DBDR3("STY")
                                Case "STZ"
                                    Detail3DArrayData(Rn).STZ = DBDR3("STZ")
                                Case "Ho"
                                    Detail3DArrayData(Rn).Height = DBDR3("Ho")
                                Case "ENX"
                                    Detail3DArrayData(Rn).EndX = DBDR3("ENX")
                                Case "ENY"
                                    Detail3DArrayData(Rn).EndY = DBDR3("ENY")
                                Case "ENZ"
                                    Detail3DArrayData(Rn).EndZ = DBDR3("ENZ")
                                Case "StPos_X"
                                    ' The point and vector members StPos, EdPos, XVec and YVec are
                                    ' each stored as three flattened _X/_Y/_Z columns.
                                    Detail3DArrayData(Rn).StPos.X = DBDR3("StPos_X")
                                Case "StPos_Y"
                                    Detail3DArrayData(Rn).StPos.Y = DBDR3("StPos_Y")
                                Case "StPos_Z"
                                    Detail3DArrayData(Rn).StPos.Z = DBDR3("StPos_Z")
                                Case "EdPos_X"
                                    Detail3DArrayData(Rn).EdPos.X = DBDR3("EdPos_X")
                                Case "EdPos_Y"
                                    Detail3DArrayData(Rn).EdPos.Y = DBDR3("EdPos_Y")
                                Case "EdPos_Z"
                                    Detail3DArrayData(Rn).EdPos.Z = DBDR3("EdPos_Z")
                                Case "Xvec_X"
                                    Detail3DArrayData(Rn).XVec.X = DBDR3("Xvec_X")
                                Case "Xvec_Y"
                                    Detail3DArrayData(Rn).XVec.Y = DBDR3("Xvec_Y")
                                Case "Xvec_Z"
                                    Detail3DArrayData(Rn).XVec.Z = DBDR3("Xvec_Z")
                                Case "Yvec_X"
                                    Detail3DArrayData(Rn).YVec.X = DBDR3("Yvec_X")
                                Case "Yvec_Y"
                                    Detail3DArrayData(Rn).YVec.Y = DBDR3("Yvec_Y")
                                Case "Yvec_Z"
                                    Detail3DArrayData(Rn).YVec.Z = DBDR3("Yvec_Z")
                                Case "STA1"
                                    Detail3DArrayData(Rn).StationName1 = DBDR3("STA1")
                                Case "STA2"
                                    Detail3DArrayData(Rn).StationName2 = DBDR3("STA2")
                                Case "STA3"
                                    Detail3DArrayData(Rn).StationName3 = DBDR3("STA3")
                                Case "HaiRec"
                                    Detail3DArrayData(Rn).HaiRec = DBDR3("HaiRec")
                                Case "KEIJYO"
                                    Detail3DArrayData(Rn).SectionShape = DBDR3("KEIJYO")
                                Case "Danm1_BB"
                                    ' Danm1 to Danm3 columns map to Danm(1) to Danm(3), so a new
                                    ' element must already have Danm sized to at least index 3;
                                    ' index 0 is not written here.
                                    Detail3DArrayData(Rn).Danm(1).Width = DBDR3("Danm1_BB")
                                Case "Danm1_DD"
                                    Detail3DArrayData(Rn).Danm(1).Depth = DBDR3("Danm1_DD")
                                Case "Danm2_BB"
                                    Detail3DArrayData(Rn).Danm(2).Width = DBDR3("Danm2_BB")
                                Case "Danm2_DD"
                                    Detail3DArrayData(Rn).Danm(2).Depth = DBDR3("Danm2_DD")
                                Case "Danm3_BB"
                                    Detail3DArrayData(Rn).Danm(3).Width = DBDR3("Danm3_BB")
                                Case "Danm3_DD"
                                    Detail3DArrayData(Rn).Danm(3).Depth = DBDR3("Danm3_DD")
                                Case "Kbr_Top"
                                    ' The four Kbr_ columns fill the four sides of Margin.
                                    Detail3DArrayData(Rn).Margin.Top = DBDR3("Kbr_Top")
                                Case "Kbr_Btm"
                                    Detail3DArrayData(Rn).Margin.Btm = DBDR3("Kbr_Btm")
                                Case "Kbr_Lft"
                                    Detail3DArrayData(Rn).Margin.Lft = DBDR3("Kbr_Lft")
                                Case "Kbr_Rgt"
                                    Detail3DArrayData(Rn).Margin.Rgt = DBDR3("Kbr_Rgt")
                                Case "HoopStpN"
                                    ' HoopStpN, ShukinN and PanelN are read as stored values; the
                                    ' child lists are filled separately by the loaders below and
                                    ' these counts are not used to size them here.
                                    Detail3DArrayData(Rn).HoopStpN = DBDR3("HoopStpN")
                                Case "ShukinN"
                                    Detail3DArrayData(Rn).ShukinN = DBDR3("ShukinN")
                                Case "PanelN"
                                    Detail3DArrayData(Rn).PanelN = DBDR3("PanelN")
                            End Select
                        End If
                    Next i
                    Rn = Rn + 1
                Loop

                ' If Rn is still 1, no row was taken. Retu then stays 10000 because the loop below
                ' runs from 1 to 0 and does not execute.
                If Rn < 2 Then
                    Retu = 10000
                End If
                ' The reader is closed here, before the per-record loads; Finally closes it again
                ' only if it is still open.
                DBDR3.Close()

                ' Runs once per row read. For example, three rows leave Rn at 4, so Kn runs 1..3,
                ' each time passing the element's BzType, its RecID and the element's list field
                ' to a loader.
                For Kn = 1 To Rn - 1
                    ' Hoop stops and panels share LoadHoopStops and are told apart only by the
                    ' second argument, "HoopStps" or "Panels".
                    Retu = Me.LoadHoopStops(Detail3DArrayData(Kn).BzType, "HoopStps", RecID(Kn), Detail3DArrayData(Kn).HoopStps)
                    Retu = Me.LoadHoopStops(Detail3DArrayData(Kn).BzType, "Panels", RecID(Kn), Detail3DArrayData(Kn).Panels)
                    Retu = Me.LoadShukinRecords(Detail3DArrayData(Kn).BzType, RecID(Kn), Detail3DArrayData(Kn).Shukins)
                    Retu = Me.LoadSubHoopRecords(Detail3DArrayData(Kn).BzType, RecID(Kn), Detail3DArrayData(Kn).SubHoopStp)
                    Retu = Me.LoadKisoKuiSubRecords(Detail3DArrayData(Kn).BzType, RecID(Kn), Detail3DArrayData(Kn).Teks)
                    ' Retu is set to 0 after each record, so the loaders' return values are not
                    ' what the function returns; once any row was read, Retu leaves this loop at
                    ' 0.
                    Retu = 0
                Next Kn

            Catch ex As SQLiteException
                ' The SQLite error code is passed back unchanged; _lastErrorMessage is not set on
                ' this path.
                Retu = ex.ErrorCode
            Catch ex As Exception
                ' Any other exception, such as a failed implicit conversion or one raised inside a
                ' loader, stores its message and returns 10000.
                _lastErrorMessage = ex.Message
                Retu = 10000
            Finally
                ' Covers the exception paths, where the reader may still be open when control
                ' leaves the Try.
                If DBDR3 IsNot Nothing AndAlso Not DBDR3.IsClosed Then DBDR3.Close()
            End Try

            ' _succeeded is only ever cleared here, never set to True, so a caller has to reset it
            ' before relying on it.
            If Retu <> 0 Then
                _succeeded = False
            End If
            ' Matches the Open at the start for callers that use AutoAccess.
            If AutoAccess Then
                Call Close()
            End If

            Return Retu

        End Function

        ''' <summary>
        ''' Creates Detail3DArray if it is absent. When ExecuteNonQuery returns a negative count, a
        ''' Flag of 0 clears the whole table and any other Flag deletes only rows with that BzType.
        ''' Returns False on any exception and True otherwise, without recording a message.
        ''' </summary>
        Private Function CreateDetail3DArrayTable(Flag As Integer) As Boolean
            Dim SqlCmd3 As String
            Dim SqlDelCmd3 As String
            Dim Rn As Integer
            Dim Result As Boolean

            Result = True

            ' The column names here must match the Case labels in ReadDetail3DArray; renaming a
            ' column here only leaves that field at its default on read. SQLite uses type
            ' affinity, so the sizes in parentheses are accepted but do not limit stored values.
            SqlCmd3 = "CREATE TABLE  If Not EXISTS Detail3DArray( "
            ' RecID is the key the four child tables use to point back to their parent row.
            SqlCmd3 = SqlCmd3 & "RecID Integer(8) Primary Key,"
            SqlCmd3 = SqlCmd3 & "BzType Integer(2) ,"

            SqlCmd3 = SqlCmd3 & "Fugo TEXT(32) ,"
            SqlCmd3 = SqlCmd3 & "STX Integer(3) ,"
            SqlCmd3 = SqlCmd3 & "STY Integer(3) ,"
            SqlCmd3 = SqlCmd3 & "STZ Integer(3) ,"
            SqlCmd3 = SqlCmd3 & "Ho Integer(1) ,"

            SqlCmd3 = SqlCmd3 & "ENX Integer(3) ,"
            SqlCmd3 = SqlCmd3 & "ENY Integer(3) ,"
            SqlCmd3 = SqlCmd3 & "ENZ Integer(3) ,"

            SqlCmd3 = SqlCmd3 & "StPos_X REAL ,"
            SqlCmd3 = SqlCmd3 & "StPos_Y REAL ,"
            SqlCmd3 = SqlCmd3 & "StPos_Z REAL ,"
            SqlCmd3 = SqlCmd3 & "EdPos_X REAL ,"
            SqlCmd3 = SqlCmd3 & "EdPos_Y REAL ,"
            SqlCmd3 = SqlCmd3 & "EdPos_Z REAL ,"

            SqlCmd3 = SqlCmd3 & "Xvec_X REAL ,"
            SqlCmd3 = SqlCmd3 & "Xvec_Y REAL ,"
            SqlCmd3 = SqlCmd3 & "Xvec_Z REAL ,"
            SqlCmd3 = SqlCmd3 & "Yvec_X REAL ,"
            SqlCmd3 = SqlCmd3 & "Yvec_Y REAL ,"
            SqlCmd3 = SqlCmd3 & "Yvec_Z REAL ,"

            SqlCmd3 = SqlCmd3 & "STA1 TEXT ,"
            SqlCmd3 = SqlCmd3 & "STA2 TEXT ,"
            SqlCmd3 = SqlCmd3 & "STA3 TEXT ,"
            SqlCmd3 = SqlCmd3 & "HaiRec Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "KEIJYO Integer(1) ,"

            SqlCmd3 = SqlCmd3 & "Danm1_BB REAL ,"
            SqlCmd3 = SqlCmd3 & "Danm1_DD REAL ,"
            SqlCmd3 = SqlCmd3 & "Danm2_BB REAL ,"
            SqlCmd3 = SqlCmd3 & "Danm2_DD REAL ,"
            SqlCmd3 = SqlCmd3 & "Danm3_BB REAL ,"
            SqlCmd3 = SqlCmd3 & "Danm3_DD REAL ,"

            SqlCmd3 = SqlCmd3 & "Kbr_Top Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "Kbr_Btm Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "Kbr_Lft Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "Kbr_Rgt Integer(4) ,"

            SqlCmd3 = SqlCmd3 & "HoopStpN Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "ShukinN Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "PanelN Integer(4) )"

            Try
                _command.CommandText = SqlCmd3
                Rn = _command.ExecuteNonQuery()
                ' Only a negative result triggers clearing; zero or a positive count leaves
                ' existing rows in place.
                If Rn < 0 Then
                    If Flag = 0 Then
                        Call ClearTable("Detail3DArray")
                    Else
                        ' Flag is joined into the condition as a number; for example, Flag 3
                        ' deletes rows matching " BzType = 3".
                        SqlDelCmd3 = " BzType = " & Flag
                        Call DeleteRows("Detail3DArray", SqlDelCmd3)
                    End If

                End If
            Catch ex As Exception
                ' Any failure, whether in the CREATE or in the clearing calls, is reduced to
                ' False.
                Result = False
            End Try

            Return Result

        End Function
        ''' <summary>
        ''' Creates Detail3DHoopStp with eight X/Y/Z point sets per row plus bar attributes,
        ''' following the same create-then-clear pattern as CreateDetail3DArrayTable.
        ''' </summary>
        Private Function CreateDetail3DHoopStpTable(Flag As Integer) As Boolean
            Dim SqlCmd3 As String
            Dim SqlDelCmd3 As String
            Dim Rn As Integer
            Dim Result As Boolean

            Result = True

            SqlCmd3 = "CREATE TABLE  If Not EXISTS Detail3DHoopStp( "
            SqlCmd3 = SqlCmd3 & "RecID Integer(8),"
            SqlCmd3 = SqlCmd3 & "HoopStpID Integer(4),"
            SqlCmd3 = SqlCmd3 & "HoopStpKind Integer(1),"

            SqlCmd3 = SqlCmd3 & "X1 REAL ,"
            SqlCmd3 = SqlCmd3 & "Y1 REAL ,"
            SqlCmd3 = SqlCmd3 & "Z1 REAL ,"
            SqlCmd3 = SqlCmd3 & "X2 REAL ,"
            SqlCmd3 = SqlCmd3 & "Y2 REAL ,"
            SqlCmd3 = SqlCmd3 & "Z2 REAL ,"

            SqlCmd3 = SqlCmd3 & "X3 REAL ,"
            SqlCmd3 = SqlCmd3 & "Y3 REAL ,"
            SqlCmd3 = SqlCmd3 & "Z3 REAL ,"
            SqlCmd3 = SqlCmd3 & "X4 REAL ,"
            SqlCmd3 = SqlCmd3 & "Y4 REAL ,"
            SqlCmd3 = SqlCmd3 & "Z4 REAL ,"

            SqlCmd3 = SqlCmd3 & "X5 REAL ,"
            SqlCmd3 = SqlCmd3 & "Y5 REAL ,"
            SqlCmd3 = SqlCmd3 & "Z5 REAL ,"
            SqlCmd3 = SqlCmd3 & "X6 REAL ,"
            SqlCmd3 = SqlCmd3 & "Y6 REAL ,"
            SqlCmd3 = SqlCmd3 & "Z6 REAL ,"

            SqlCmd3 = SqlCmd3 & "X7 REAL ,"
            SqlCmd3 = SqlCmd3 & "Y7 REAL ,"
            SqlCmd3 = SqlCmd3 & "Z7 REAL ,"
            SqlCmd3 = SqlCmd3 & "X8 REAL ,"
            SqlCmd3 = SqlCmd3 & "Y8 REAL ,"
            SqlCmd3 = SqlCmd3 & "Z8 REAL ,"

            SqlCmd3 = SqlCmd3 & "TekMark TEXT(3) ,"
            SqlCmd3 = SqlCmd3 & "Kei TEXT(10) ,"
            SqlCmd3 = SqlCmd3 & "Mate TEXT(8) ,"
            SqlCmd3 = SqlCmd3 & "SpFlag Integer(1) ,"
            SqlCmd3 = SqlCmd3 & "Typ Integer(2) ,"
            SqlCmd3 = SqlCmd3 & "PIT Integer(4) ,"

            SqlCmd3 = SqlCmd3 & "Num Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "BzType Integer(2) ,"

            ' The key includes HoopStpKind, so the same HoopStpID can appear twice under one RecID
            ' as long as the kind differs.
            SqlCmd3 = SqlCmd3 & "Primary Key(RecID,HoopStpID,HoopStpKind))"

            Try
                _command.CommandText = SqlCmd3
                Rn = _command.ExecuteNonQuery()
                ' Same clearing rule as the parent table: Flag 0 clears all rows, and any other
                ' value deletes only that BzType's rows.
                If Rn < 0 Then
                    If Flag = 0 Then
                        Call ClearTable("Detail3DHoopStp")
                    Else
                        SqlDelCmd3 = " BzType = " & Flag
                        Call DeleteRows("Detail3DHoopStp", SqlDelCmd3)
                    End If

                End If

            Catch ex As Exception
                Result = False
            End Try

            Return Result

        End Function
        ''' <summary>
        ''' Creates Detail3DShukin, keyed by (RecID, ShukinID), so each parent row can own many
        ''' shukin rows with distinct IDs.
        ''' </summary>
        Private Function CreateDetail3DShukinTable(Flag As Integer) As Boolean

            Dim SqlCmd3 As String
            Dim SqlDelCmd3 As String
            Dim Rn As Integer
            Dim Result As Boolean

            Result = True
            SqlCmd3 = "CREATE TABLE  If Not EXISTS Detail3DShukin( "
            SqlCmd3 = SqlCmd3 & "RecID Integer(8) ,"
            SqlCmd3 = SqlCmd3 & "ShukinID Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "TekMark TEXT(3) ,"
            SqlCmd3 = SqlCmd3 & "Kei TEXT(3) ,"
            SqlCmd3 = SqlCmd3 & "Mate TEXT(8) ,"
            SqlCmd3 = SqlCmd3 & "MainPointNum Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "MainPointFlag REAL ,"
            SqlCmd3 = SqlCmd3 & "MainPointNot Integer(1) ,"
            SqlCmd3 = SqlCmd3 & "MainVecX REAL ,"
            SqlCmd3 = SqlCmd3 & "MainVecY REAL ,"
            SqlCmd3 = SqlCmd3 & "MainVecZ REAL ,"
            SqlCmd3 = SqlCmd3 & "MainOrgDataBui Integer(1) ,"
            SqlCmd3 = SqlCmd3 & "MainOrgDataRot REAL ,"
            SqlCmd3 = SqlCmd3 & "TeiIndex Integer(8) ,"
            SqlCmd3 = SqlCmd3 & "TeiDanmenFlag Integer(8) ,"
            SqlCmd3 = SqlCmd3 & "TeiBlock1N Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "TeiBlock2N Integer(4) ,"

            SqlCmd3 = SqlCmd3 & "PlateFlg1 Integer(1) ,"
            SqlCmd3 = SqlCmd3 & "PlateFlg2 Integer(1) ,"
            ' BzType is repeated in the child table so per-Flag deletion works without a join to
            ' Detail3DArray.
            SqlCmd3 = SqlCmd3 & "BzType Integer(2) ,"
            SqlCmd3 = SqlCmd3 & "Primary Key(RecID,ShukinID))"

            Try
                _command.CommandText = SqlCmd3
                Rn = _command.ExecuteNonQuery()
                ' Same clearing rule and return value as the other Create functions.
                If Rn < 0 Then
                    If Flag = 0 Then
                        Call ClearTable("Detail3DShukin")
                    Else
                        SqlDelCmd3 = " BzType = " & Flag
                        Call DeleteRows("Detail3DShukin", SqlDelCmd3)
                    End If

                End If
            Catch ex As Exception
                Result = False
            End Try

            Return Result

        End Function
        ''' <summary>
        ''' Creates Detail3DSubHoopStp, keyed by (RecID, FukuID), with the same create-then-clear
        ''' rule driven by Flag.
        ''' </summary>
        Private Function CreateDetail3DSubHoopStpTable(Flag As Integer) As Boolean
            Dim SqlCmd3 As String
            Dim SqlDelCmd3 As String
            Dim Rn As Integer
            Dim Result As Boolean

            Result = True
            SqlCmd3 = "CREATE TABLE  If Not EXISTS Detail3DSubHoopStp( "
            SqlCmd3 = SqlCmd3 & "RecID Integer(8) ,"
            SqlCmd3 = SqlCmd3 & "FukuID Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "Num1 Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "Mate TEXT(8) ,"
            SqlCmd3 = SqlCmd3 & "Num2 Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "BzType Integer(2) ,"

            SqlCmd3 = SqlCmd3 & "Primary Key(RecID,FukuID))"

            Try
                _command.CommandText = SqlCmd3
                Rn = _command.ExecuteNonQuery()
                ' Clears the table or one BzType's rows only when the create statement reports a
                ' negative count.
                If Rn < 0 Then
                    If Flag = 0 Then
                        Call ClearTable("Detail3DSubHoopStp")
                    Else
                        SqlDelCmd3 = " BzType = " & Flag
                        Call DeleteRows("Detail3DSubHoopStp", SqlDelCmd3)
                    End If

                End If

            Catch ex As Exception
                Result = False
            End Try

            Return Result

        End Function
        ''' <summary>
        ''' Creates Detail3DKisoKuiSub, keyed by (RecID, TekID); its ID column is an ordinary field
        ''' and not part of the key.
        ''' </summary>
        Private Function CreateDetail3DKisoKuiSubTable(Flag As Integer) As Boolean
            Dim SqlCmd3 As String
            Dim SqlDelCmd3 As String
            Dim Rn As Integer
            Dim Result As Boolean

            Result = True
            SqlCmd3 = "CREATE TABLE  If Not EXISTS Detail3DKisoKuiSub( "
            SqlCmd3 = SqlCmd3 & "RecID Integer(8) ,"
            SqlCmd3 = SqlCmd3 & "TekID Integer(4) ,"
            SqlCmd3 = SqlCmd3 & "BzType Integer(2) ,"
            SqlCmd3 = SqlCmd3 & "ID Integer(1) ,"
            SqlCmd3 = SqlCmd3 & "Kei TEXT(3) ,"
            SqlCmd3 = SqlCmd3 & "BlockN Integer(4) ,"

            SqlCmd3 = SqlCmd3 & "Primary Key(RecID,TekID))"

            Try
                _command.CommandText = SqlCmd3
                Rn = _command.ExecuteNonQuery()
                ' Same rule as the other tables: negative result plus Flag 0 clears everything,
                ' and any other Flag deletes rows of that BzType.
                If Rn < 0 Then
                    If Flag = 0 Then
                        Call ClearTable("Detail3DKisoKuiSub")
                    Else
                        SqlDelCmd3 = " BzType = " & Flag
                        Call DeleteRows("Detail3DKisoKuiSub", SqlDelCmd3)
                    End If

                End If

            Catch ex As Exception
                ' Returns False without a stored message, so a caller cannot tell which step
                ' failed.
                Result = False
            End Try

            Return Result

        End Function
    End Class
End Namespace
