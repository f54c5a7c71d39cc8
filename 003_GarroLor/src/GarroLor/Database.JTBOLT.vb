' Stores rows of bolt data in a SQLite JTBOLT table and reads them back, and also prepares an
' SPTHAI table, all within the shared Database class whose _command, AutoAccess, Open and Close
' are used throughout. Writing first runs CreateJtBoltTable, which creates the table if needed;
' when the CREATE reports a negative count, it clears the whole table or only the rows of the
' given Buzai value. New rows are then inserted with IDs above the current maximum. Reading counts
' the matching rows with GetRecordNumber, sizes the caller's array to that count, and fills it
' column by column. Both public methods use arrays with slot 0 unused, return 0 on success or an
' error code otherwise, and set _succeeded to False on failure.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports FileFormat
Imports BasicTool

Namespace GarroLor
Partial Public Class Database


#Region " Class-level Declarations " '================================================================== Class-level Declarations 


#End Region


#Region " JTBOLT "
    ''' <summary>
    ''' Builds SPTHAI with HojoNo as the primary key; returns False only when executing the
    ''' statement throws, and True otherwise, whether or not the table already existed.
    ''' </summary>
    Private Function CreateSptHaiTable() As Boolean
        Dim dbSQL As String
        Dim rtn As Boolean
        rtn = True
        dbSQL = "CREATE TABLE  If Not EXISTS SPTHAI( "
        dbSQL = dbSQL & "HojoNo Integer(4) Primary Key,"
        dbSQL = dbSQL & "FrameKind Integer(1) ,"
        dbSQL = dbSQL & "FrameID Integer(8) ,"
        dbSQL = dbSQL & "STX REAL ,"
        dbSQL = dbSQL & "STY REAL ,"
        dbSQL = dbSQL & "ENX REAL ,"
        dbSQL = dbSQL & "ENY REAL ,"
        dbSQL = dbSQL & "DRW Integer(1) )"
        Try
            _command.CommandText = dbSQL
            ' Only a negative result from the CREATE statement triggers ClearTable on SPTHAI; any
            ' other result leaves existing rows as they are.
            If _command.ExecuteNonQuery < 0 Then
                ClearTable("SPTHAI") '2024/04/01
            End If
        Catch ex As Exception
            rtn = False
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' JTBOLTデータの書き込み
    ''' </summary>
    ''' <param name="JTBOLTdata">データ</param>
    ''' <param name="BuzaiType">材種</param>
    ''' <returns>成否（0:成功、0以外：エラーコード）</returns>
    ''' <remarks></remarks>
    Public Function WriteJTBOLT(ByVal JTBOLTdata() As JTBOLTxStructure, Optional ByVal BuzaiType As String = "") As Integer
        Dim dbSQL As String
        Dim ecode As Integer = 0
        Dim lngCount1 As Integer

        ' With AutoAccess set, the method opens the connection itself and closes it on every
        ' return path below.
        If AutoAccess = True Then Call Open()

        ' Runs before the empty-input check, so a call with no data can still remove existing rows
        ' of this Buzai (or all rows when BuzaiType is empty) without inserting replacements.
        CreateJtBoltTable(BuzaiType)

        ' Element 0 is never written, so an array whose upper bound is 0 counts as empty; it
        ' returns 0 without touching _succeeded.
        If JTBOLTdata Is Nothing OrElse UBound(JTBOLTdata) < 1 Then
            If AutoAccess = True Then Call Close()
            Return ecode
        End If

        '**INSERT
        dbSQL = "INSERT INTO JTBOLT("  '2024/04/01 ExecuteNonQuery以外は通常通り
        dbSQL = dbSQL & "ID,"
        dbSQL = dbSQL & "Buzai,"
        dbSQL = dbSQL & "Dtype,"
        dbSQL = dbSQL & "BoltM,"
        dbSQL = dbSQL & "BoltK100,"
        dbSQL = dbSQL & "BoltK125,"
        dbSQL = dbSQL & "BoltK150,"
        dbSQL = dbSQL & "BoltK175,"
        dbSQL = dbSQL & "BoltK200,"
        dbSQL = dbSQL & "BoltK250,"
        dbSQL = dbSQL & "BoltK300,"
        dbSQL = dbSQL & "BoltK350,"
        dbSQL = dbSQL & "BoltK400,"
        dbSQL = dbSQL & "H34KEISAN,"
        dbSQL = dbSQL & "NotHaitiFag)"
        dbSQL = dbSQL & " VALUES (  "
        dbSQL = dbSQL & "@ID,"
        dbSQL = dbSQL & "@Buzai,"
        dbSQL = dbSQL & "@Dtype,"
        dbSQL = dbSQL & "@BoltM,"
        dbSQL = dbSQL & "@BoltK100,"
        dbSQL = dbSQL & "@BoltK125,"
        dbSQL = dbSQL & "@BoltK150,"
        dbSQL = dbSQL & "@BoltK175,"
        dbSQL = dbSQL & "@BoltK200,"
        dbSQL = dbSQL & "@BoltK250,"
        dbSQL = dbSQL & "@BoltK300,"
        dbSQL = dbSQL & "@BoltK350,"
        dbSQL = dbSQL & "@BoltK400,"
        dbSQL = dbSQL & "@H34KEISAN,"
        dbSQL = dbSQL & "@NotHaitiFag)"
        Try
            ' IDs continue after the highest ID already stored, so rows kept for other member
            ' types do not clash with the new rows.
            _command.Parameters.Clear()
            ' IFNULL makes the base 0 for an empty table, so the first batch gets IDs starting at
            ' 1.
            _command.CommandText = "SELECT IFNULL(MAX(ID), 0) FROM JTBOLT"
            Dim lngIdBase As Integer = CInt(_command.ExecuteScalar())
            For lngCount1 = 1 To UBound(JTBOLTdata)

                _command.Parameters.Clear()

                '***項目のセット
                _command.Parameters.Add("@ID", DbType.Int16).Value = lngIdBase + lngCount1

                ' A non-empty BuzaiType overrides each element's own Buzai, so the inserted rows
                ' match the rows CreateJtBoltTable removed for that type.
                If BuzaiType = "" Then
                    _command.Parameters.Add("@Buzai", DbType.String).Value = JTBOLTdata(lngCount1).Buzai
                Else
                    _command.Parameters.Add("@Buzai", DbType.String).Value = BuzaiType
                End If
                _command.Parameters.Add("@Dtype", DbType.Int16).Value = JTBOLTdata(lngCount1).Dtype
                _command.Parameters.Add("@BoltM", DbType.String).Value = JTBOLTdata(lngCount1).BoltM
                _command.Parameters.Add("@BoltK100", DbType.Int16).Value = JTBOLTdata(lngCount1).BoltK100
                _command.Parameters.Add("@BoltK125", DbType.Int16).Value = JTBOLTdata(lngCount1).BoltK125
                _command.Parameters.Add("@BoltK150", DbType.Int16).Value = JTBOLTdata(lngCount1).BoltK150
                _command.Parameters.Add("@BoltK175", DbType.Int16).Value = JTBOLTdata(lngCount1).BoltK175
                _command.Parameters.Add("@BoltK200", DbType.Int16).Value = JTBOLTdata(lngCount1).BoltK200
                _command.Parameters.Add("@BoltK250", DbType.Int16).Value = JTBOLTdata(lngCount1).BoltK250
                _command.Parameters.Add("@BoltK300", DbType.Int16).Value = JTBOLTdata(lngCount1).BoltK300
                _command.Parameters.Add("@BoltK350", DbType.Int16).Value = JTBOLTdata(lngCount1).BoltK350
                _command.Parameters.Add("@BoltK400", DbType.Int16).Value = JTBOLTdata(lngCount1).BoltK400
                _command.Parameters.Add("@H34KEISAN", DbType.Int16).Value = JTBOLTdata(lngCount1).H34KEISAN
                _command.Parameters.Add("@NotHaitiFag", DbType.Boolean).Value = JTBOLTdata(lngCount1).NotHaitiFag
                _command.CommandText = dbSQL
                ' ExecuteNonQuery returns the affected row count, so a successful insert gives 1,
                ' which the next line folds into the success code 0.
                ecode = _command.ExecuteNonQuery
                If ecode > 0 Then ecode = 0
            Next lngCount1
        Catch SQLexc As SQLiteException
            ecode = SQLexc.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ecode = 10000
        End Try
        If ecode <> 0 Then
            _succeeded = False
        End If

        ' The connection is closed before the follow-up work, and UpdateJobInfo and WriteArrays
        ' run only when every insert succeeded.
        If AutoAccess = True Then Call Close()
        If ecode = 0 Then
            UpdateJobInfo()
            ' WriteArrays gets True when DevelopmentFlag.StaChangePolyCalc1 is False, and False
            ' when it is set.
            If DevelopmentFlag.StaChangePolyCalc1 = False Then
                WriteArrays(True)
            Else
                WriteArrays(False)
            End If
        End If

        Return ecode
    End Function


    ''' <summary>
    ''' JTBOLTデータの読み込み
    ''' </summary>
    ''' <param name="JTBOLTdata">データ</param>
    ''' <param name="BuzaiType">材種</param>
    ''' <returns>成否（0:成功、0以外：エラーコード）</returns>
    ''' <remarks></remarks>
    Public Function ReadJTBOLT(ByRef JTBOLTdata() As JTBOLTxStructure, Optional ByVal BuzaiType As String = "") As Integer
        Dim dbSQL As String
        Dim dbReader As SQLiteDataReader
        Dim ecode As Integer = 0
        Dim lngCount1 As Integer
        Dim lngRecordNo As Integer '2006/07/18
        Dim iCnt As Integer
        Dim sFieldName As String

        ' Resetting to a single unused slot means callers get a non-Nothing array even when
        ' nothing matches.
        ReDim JTBOLTdata(0)

        If AutoAccess = True Then Call Open()

        Dim whereSTR As String = ""
        If BuzaiType <> "" Then
            ' Single quotes in BuzaiType are doubled so the value stays one string literal inside
            ' the WHERE clause.
            whereSTR = " WHERE Buzai='" & BuzaiType.Replace("'", "''") & "'"
            lngRecordNo = GetRecordNumber("JTBOLT", whereSTR)
            ' No matching rows is not an error: the method returns 0 with only slot 0 in the
            ' array.
            If lngRecordNo < 1 Then
                If AutoAccess = True Then Call Close()
                Return 0
            Else
                ' Slots 1 up to the counted number get fresh structures, so fields whose columns
                ' are NULL keep the structure's defaults; for example, a count of 3 gives an array
                ' with bounds 0 to 3.
                ReDim JTBOLTdata(lngRecordNo)
                For lngCount1 = 1 To lngRecordNo
                    JTBOLTdata(lngCount1) = New JTBOLTxStructure
                Next lngCount1
                dbSQL = "SELECT * FROM JTBOLT" & whereSTR
            End If
        Else
            lngRecordNo = GetRecordNumber("JTBOLT", "")
            If lngRecordNo < 1 Then
                If AutoAccess = True Then Call Close()
                Return 0
            Else
                ReDim JTBOLTdata(lngRecordNo)
                For lngCount1 = 1 To lngRecordNo
                    JTBOLTdata(lngCount1) = New JTBOLTxStructure
                Next lngCount1
                dbSQL = "SELECT * FROM JTBOLT"
            End If
        End If
        Try
            _command.CommandText = dbSQL
            dbReader = _command.ExecuteReader
            '****ﾚｺｰﾄﾞ数の検索(Start)
            lngRecordNo = 1
            Do
                dbReader.Read()
                '***該当レコードが存在した場合
                If dbReader.HasRows = True Then
                    ' Columns are matched by name, so their order does not matter; ID and any
                    ' unlisted column are ignored, and NULL columns are skipped.
                    For iCnt = 0 To dbReader.FieldCount - 1 Step 1 '2008/03/18
                        If dbReader.IsDBNull(iCnt) = False Then
                            sFieldName = dbReader.GetName(iCnt)
                            Select Case sFieldName
                                Case "Buzai"
                                    JTBOLTdata(lngRecordNo).Buzai = dbReader.Item("Buzai")
                                Case "Dtype"
                                    JTBOLTdata(lngRecordNo).Dtype = dbReader.Item("Dtype")
                                Case "BoltM"
                                    JTBOLTdata(lngRecordNo).BoltM = dbReader.Item("BoltM")
                                Case "BoltK100"
                                    JTBOLTdata(lngRecordNo).BoltK100 = dbReader.Item("BoltK100")
                                Case "BoltK125"
                                    JTBOLTdata(lngRecordNo).BoltK125 = dbReader.Item("BoltK125")
                                Case "BoltK150"
                                    JTBOLTdata(lngRecordNo).BoltK150 = dbReader.Item("BoltK150")
                                Case "BoltK175"
                                    JTBOLTdata(lngRecordNo).BoltK175 = dbReader.Item("BoltK175")
                                Case "BoltK200"
                                    JTBOLTdata(lngRecordNo).BoltK200 = dbReader.Item("BoltK200")
                                Case "BoltK250"
                                    JTBOLTdata(lngRecordNo).BoltK250 = dbReader.Item("BoltK250")
                                Case "BoltK300"
                                    JTBOLTdata(lngRecordNo).BoltK300 = dbReader.Item("BoltK300")
                                Case "BoltK350"
                                    JTBOLTdata(lngRecordNo).BoltK350 = dbReader.Item("BoltK350")
                                Case "BoltK400"
                                    JTBOLTdata(lngRecordNo).BoltK400 = dbReader.Item("BoltK400")
                                Case "H34KEISAN"
                                    JTBOLTdata(lngRecordNo).H34KEISAN = dbReader.Item("H34KEISAN")
                                Case "NotHaitiFag"
                                    JTBOLTdata(lngRecordNo).NotHaitiFag = dbReader.Item("NotHaitiFag")
                            End Select
                        End If
                    Next 'iCnt
                    lngRecordNo = lngRecordNo + 1
                Else
                    Exit Do
                End If
            Loop
            '****ﾚｺｰﾄﾞ数の検索(End)
            If lngRecordNo < 2 Then ecode = 10000
            dbReader.Close()
        Catch SQLexc As SQLiteException
            ecode = SQLexc.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ecode = 10000
        End Try
        If ecode <> 0 Then
            _succeeded = False
        End If
        If AutoAccess = True Then Call Close()

        Return ecode
    End Function

    ''' <summary>
    ''' Creates JTBOLT when absent; returns False only if the statement or the row removal throws.
    ''' </summary>
    Private Function CreateJtBoltTable(Optional ByVal BuzaiType As String = "") As Boolean
        Dim dbSQL As String
        Dim rtn As Boolean

        rtn = True
        dbSQL = "CREATE TABLE  If Not EXISTS JTBOLT( "
        dbSQL = dbSQL & "ID Integer(4) Primary Key,"
        dbSQL = dbSQL & "Buzai TEXT(1) ,"
        dbSQL = dbSQL & "Dtype Integer(1) ,"
        dbSQL = dbSQL & "BoltM TEXT(6) ,"
        dbSQL = dbSQL & "BoltK100 Integer(2) ,"
        dbSQL = dbSQL & "BoltK125 Integer(2) ,"
        dbSQL = dbSQL & "BoltK150 Integer(2) ,"
        dbSQL = dbSQL & "BoltK175 Integer(2) ,"
        dbSQL = dbSQL & "BoltK200 Integer(2) ,"
        dbSQL = dbSQL & "BoltK250 Integer(2) ,"
        dbSQL = dbSQL & "BoltK300 Integer(2) ,"
        dbSQL = dbSQL & "BoltK350 Integer(2) ,"
        dbSQL = dbSQL & "BoltK400 Integer(2) ,"
        dbSQL = dbSQL & "H34KEISAN Integer(1) ,"
        dbSQL = dbSQL & "NotHaitiFag Boolean )"
        Try
            _command.CommandText = dbSQL
            If _command.ExecuteNonQuery < 0 Then
                ' An empty BuzaiType clears the table; otherwise DeleteRows gets a WHERE condition
                ' with quotes doubled, so only rows of that Buzai are removed and rows of other
                ' member types stay.
                If BuzaiType = "" Then
                    ClearTable("JTBOLT") '2024/04/01
                Else
                    Dim whereSTR As String = " Buzai = '" & BuzaiType.Replace("'", "''") & "'"
                    DeleteRows("JTBOLT", whereSTR)
                End If
            End If
        Catch ex As Exception
            rtn = False
        End Try
        Return rtn
    End Function
#End Region

End Class
End Namespace
