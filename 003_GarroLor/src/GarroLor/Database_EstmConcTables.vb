' Creates the SQLite tables used for concrete, formwork and opening quantity tests, reads
' EstmConcDupF rows into a 1-based structure array, and inserts EstmRebar rows from one. Every
' method shares the class's single _command object, replacing its CommandText (and, when writing,
' its Parameters) before each execution. Results use one convention: 0 means success, 10000 is a
' general failure whose exception text goes to _lastErrorMessage, and any other value is a
' SQLiteException error code. WriteEstmRebar opens and closes the connection itself when
' AutoAccess is True; the reader and table builders use whatever connection is already open.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    'EstmRebar-------------------------------------------------------------------------------------------

    Private Function ReadConcDupFRecords(ByRef rdata() As FileFormat.EstmConcDupFxStructure, Optional selectSql As String = "Select * FROM EstmConcDupF") As Integer

        ' Returns 0 on success or an empty table, 10000 when no row is read or a non-SQLite error
        ' occurs, and otherwise the SQLite error code.
        Dim iRet As Integer = 0
        Dim I As Integer
        Dim num As Integer
        Dim TableName As String = "EstmConcDupF"

        ' Ensures the caller gets a one-element array, not Nothing, on every early return.
        ReDim rdata(0)

        ' The count covers the whole table, so the array is sized for every row even when
        ' selectSql filters some out.
        num = GetRecordNumber(TableName, "")
        If (num < 1) Then
            Return 0
        End If

        ' Index 0 is never filled; records are 1-based. With 3 rows the array is rdata(0 To 3),
        ' and slots 1 to 3 are pre-created so columns that are absent or NULL keep the structure's
        ' defaults.
        ReDim rdata(num)
        For I = 1 To num
            rdata(I) = New FileFormat.EstmConcDupFxStructure
        Next

        Try
            _command.CommandText = selectSql
            Dim reader As SQLiteDataReader = _command.ExecuteReader()
            ' num now becomes the index of the next slot to fill, starting at 1.
            num = 1
            Do
                reader.Read()
                If Not reader.HasRows Then Exit Do

                ' Columns are matched by name, so selectSql may return them in any order or as a
                ' subset; unknown columns are ignored and NULL values are skipped.
                For I = 0 To reader.FieldCount - 1
                    If Not reader.IsDBNull(I) Then
                        Select Case reader.GetName(I)
                            Case "ConcID"
                                rdata(num).ConcID = CInt(reader("ConcID"))
                            Case "ID"
                                rdata(num).ID = CInt(reader("ID"))
                            Case "DupFFFFugo"
                                rdata(num).DupFFFFugo = CStr(reader("DupFFFFugo"))
                            Case "DupFFFB1"
                                rdata(num).DupFFFB1 = CDbl(reader("DupFFFB1"))
                            Case "DupFFFB2"
                                rdata(num).DupFFFB2 = CDbl(reader("DupFFFB2"))
                            Case "DupFFFD"
                                rdata(num).DupFFFD = CDbl(reader("DupFFFD"))
                            Case "DupFFFLeng"
                                rdata(num).DupFFFLeng = CDbl(reader("DupFFFLeng"))
                        End Select
                    End If
                Next
                num += 1
            Loop

            ' Shrinks the array to the rows actually read: after three rows num is 4, so the array
            ' ends at index 3.
            ReDim Preserve rdata(num - 1)
            reader.Close()

            ' num below 2 means no row was read, which counts as a failure even though the table
            ' count was positive.
            If (num < 2) Then iRet = 10000

        Catch ex As System.Data.SQLite.SQLiteException
            ' On failure the partly filled array is dropped and replaced by a single empty
            ' element.
            iRet = ex.ErrorCode
            ReDim rdata(0)
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
            ReDim rdata(0)
        End Try

        Return iRet
    End Function

    ''' <summary>
    ''' EstmConc-Private-コンクリート（型枠）数量算出試験用
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateEstmConcTable() As Boolean


        Dim sql As String
        Dim bRet As Boolean = True
        Dim TableName As String = "EstmConc"

        ' SQLite accepts the sizes in INTEGER(n) and TEXT(n) but does not enforce them as limits;
        ' they only give the columns their type affinity.
        sql = "CREATE TABLE  IF NOT EXISTS " & TableName & "( "
        sql = sql + "ID INTEGER(8) Primary Key,"
        sql = sql + "BuzaiType INTEGER(2) ,"
        sql = sql + "Fugo TEXT(32) ,"
        sql = sql + "Kai INTEGER(3) ,"
        sql = sql + "X1 INTEGER(3) ,"
        sql = sql + "Y1 INTEGER(3) ,"
        sql = sql + "X2 INTEGER(3) ,"
        sql = sql + "Y2 INTEGER(3) ,"
        sql = sql + "Offset_X1 REAL ,"
        sql = sql + "Offset_Y1 REAL ,"
        sql = sql + "Offset_X2 REAL ,"
        sql = sql + "Offset_Y2 REAL ,"
        sql = sql + "BB REAL ,"
        sql = sql + "DD REAL ,"
        sql = sql + "HH1 REAL ,"
        sql = sql + "HH2 REAL ,"
        sql = sql + "Leng REAL ,"
        sql = sql + "LengHan REAL ,"
        sql = sql + "LengDeltGGG REAL ,"
        sql = sql + "AREA REAL ,"
        sql = sql + "Volume_Fks REAL ,"
        sql = sql + "Volume_Han REAL ,"
        sql = sql + "Volume_DeltCFT REAL ,"
        sql = sql + "Volume_DupFFFNum INTEGER(3) ,"
        sql = sql + "Volume_DeltFGG REAL ,"
        sql = sql + "OpenArea REAL ,"
        sql = sql + "OpenNum INTEGER(3) ,"
        sql = sql + "Volume REAL ,"
        sql = sql + "Katawaku_L REAL ,"
        sql = sql + "Katawaku_H REAL ,"
        sql = sql + "Katawaku_DeltFFFG REAL ,"
        sql = sql + "Katawaku_DeltCCC REAL ,"
        sql = sql + "Katawaku_GGGt1 REAL ,"
        sql = sql + "Katawaku_GGGt2 REAL ,"
        sql = sql + "Katawaku_DeltGGG REAL ,"
        sql = sql + "Katawaku_GGGLD REAL ,"
        sql = sql + "Katawaku_GGGLB REAL ,"
        sql = sql + "Katawaku_Han REAL ,"
        sql = sql + "KatawakuArea REAL ,"
        sql = sql + "Fc TEXT(10) )"


        Try
            ' Schema is created only if missing; an existing EstmConc table keeps its columns and
            ' rows unchanged.
            _command.CommandText = sql
            ' A negative result from ExecuteNonQuery makes the method empty the table through
            ' ClearTable instead of reporting failure.
            If (_command.ExecuteNonQuery() < 0) Then
                ClearTable(TableName)
            End If
        Catch ex As Exception
            '失敗
            bRet = False
        End Try

        ' False is returned only when the CREATE statement or ClearTable throws.
        Return bRet
    End Function

    Private Function CreateEstmConcOpenTable() As Boolean

        Dim sql As String
        Dim bRet As Boolean = True
        Dim TableName As String = "EstmConcOpen"

        sql = "CREATE TABLE  If Not EXISTS " & TableName & "( "
        ' ConcID has no key or uniqueness constraint, so many opening rows may carry the same
        ' ConcID value; only ID must be unique.
        sql += "ConcID INTEGER(8) ,"
        sql += "ID INTEGER(4) Primary Key,"
        sql += "Fugo TEXT(32) ,"
        sql += "L REAL ,"
        sql += "H REAL ,"
        sql += "DelAreaFlag INTEGER(1) ,"
        sql += "DelVolFlag INTEGER(1) )"

        Try
            _command.CommandText = sql
            If (_command.ExecuteNonQuery() < 0) Then
                ClearTable(TableName)
            End If
        Catch ex As Exception
            '失敗
            bRet = False
        End Try

        Return bRet
    End Function

    Private Function CreateEstmConcDupFTable() As Boolean

        Dim sql As String
        Dim bRet As Boolean = True
        Dim TableName As String = "EstmConcDupF"

        sql = "CREATE TABLE  If Not EXISTS " & TableName & "( "
        ' As in EstmConcOpen, ConcID may repeat across rows while ID is the primary key.
        sql += "ConcID INTEGER(8) ,"
        sql += "ID INTEGER(4) Primary Key,"
        sql += "DupFFFFugo TEXT(32) ,"
        sql += "DupFFFB1 REAL ,"
        sql += "DupFFFB2 REAL ,"
        sql += "DupFFFD REAL ,"
        sql += "DupFFFLeng REAL )"

        Try
            _command.CommandText = sql
            If (_command.ExecuteNonQuery() < 0) Then
                ClearTable(TableName)
            End If
        Catch ex As Exception
            '失敗
            bRet = False
        End Try

        Return bRet
    End Function


    ''' <summary>
    ''' EstmRebar-----配筋数量算出試験用
    ''' </summary>
    ''' <param name="wdata"></param>
    ''' <returns></returns>
    Public Function WriteEstmRebar(wdata() As FileFormat.EstmRebarxStructure) As Integer

        Dim sql As String
        Dim iRet As Integer = 0
        Dim tblName As String = "EstmRebar"

        ' With AutoAccess the method owns the connection and must close it on every return path
        ' below.
        If (AutoAccess = True) Then Open()

        ' Called before the empty-input checks, so it runs even when nothing is written.
        CreateEstmRebarTable()

        If (wdata Is Nothing) Then
            If (AutoAccess = True) Then Close()
            Return iRet
        End If
        ' Element 0 is never written, so an array holding only index 0 counts as empty and returns
        ' 0.
        If (UBound(wdata) < 1) Then
            If (AutoAccess = True) Then Close()
            Return iRet
        End If

        ' The statement is built once and parameterised; only the parameter values change from row
        ' to row.
        sql = "INSERT INTO " & tblName & "("
        sql += "ID,"
        sql += "BuzaiType,"
        sql += "FugoR,"
        sql += "Kai,"
        sql += "X1,"
        sql += "Y1,"
        sql += "X2,"
        sql += "Y2,"
        sql += "Offset_X1,"
        sql += "Offset_Y1,"
        sql += "Offset_X2,"
        sql += "Offset_Y2,"
        sql += "KEI,"
        sql += "LL,"
        sql += "NN,"
        sql += "WeightUnit,"
        sql += "WeightHon,"
        sql += "Weight,"
        sql += "Pat,"
        sql += "BarMate,"
        sql += "Setuzoku_KEI,"
        sql += "Setuzoku_BarMate,"
        sql += "Tugi_Num,"
        sql += "Asetu_MainTan1Num,"
        sql += "Asetu_MainNakaNum,"
        sql += "Asetu_MainTan2Num,"
        sql += "Asetu_ToshiNum,"
        sql += "Asetu_SpanNum,"
        sql += "Asetu_HariLeng,"
        sql += "Asetu_KijyunLeng,"
        sql += "Asetu_Rate,"
        sql += "Asetu_Keisu1,"
        sql += "Asetu_Keisu2,"
        sql += "Asetu_Num,"
        sql += "Asetu_Bikou)"
        sql += " VALUES (  "
        sql += "@ID,"
        sql += "@BuzaiType,"
        sql += "@FugoR,"
        sql += "@Kai,"
        sql += "@X1,"
        sql += "@Y1,"
        sql += "@X2,"
        sql += "@Y2,"
        sql += "@Offset_X1,"
        sql += "@Offset_Y1,"
        sql += "@Offset_X2,"
        sql += "@Offset_Y2,"
        sql += "@KEI,"
        sql += "@LL,"
        sql += "@NN,"
        sql += "@WeightUnit,"
        sql += "@WeightHon,"
        sql += "@Weight,"
        sql += "@Pat,"
        sql += "@BarMate,"
        sql += "@Setuzoku_KEI,"
        sql += "@Setuzoku_BarMate,"
        sql += "@Tugi_Num,"
        sql += "@Asetu_MainTan1Num,"
        sql += "@Asetu_MainNakaNum,"
        sql += "@Asetu_MainTan2Num,"
        sql += "@Asetu_ToshiNum,"
        sql += "@Asetu_SpanNum,"
        sql += "@Asetu_HariLeng,"
        sql += "@Asetu_KijyunLeng,"
        sql += "@Asetu_Rate,"
        sql += "@Asetu_Keisu1,"
        sql += "@Asetu_Keisu2,"
        sql += "@Asetu_Num,"
        sql += "@Asetu_Bikou)"

        Try

            ' Rows 1 to UBound are inserted one statement at a time, in array order.
            For J As Integer = 1 To UBound(wdata)

                ' Parameters are cleared and re-added for each row so values from the previous row
                ' cannot carry over.
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int32).Value = wdata(J).ID
                _command.Parameters.Add("@BuzaiType", DbType.Int16).Value = wdata(J).BuzaiType
                _command.Parameters.Add("@FugoR", DbType.String).Value = wdata(J).FugoR
                _command.Parameters.Add("@Kai", DbType.Int16).Value = wdata(J).Kai
                _command.Parameters.Add("@X1", DbType.Int16).Value = wdata(J).X1
                _command.Parameters.Add("@Y1", DbType.Int16).Value = wdata(J).Y1
                _command.Parameters.Add("@X2", DbType.Int16).Value = wdata(J).X2
                _command.Parameters.Add("@Y2", DbType.Int16).Value = wdata(J).Y2
                ' The nested Offset and Asetu members are flattened into columns prefixed Offset_
                ' and Asetu_.
                _command.Parameters.Add("@Offset_X1", DbType.Double).Value = wdata(J).Offset.X1
                _command.Parameters.Add("@Offset_Y1", DbType.Double).Value = wdata(J).Offset.Y1
                _command.Parameters.Add("@Offset_X2", DbType.Double).Value = wdata(J).Offset.X2
                _command.Parameters.Add("@Offset_Y2", DbType.Double).Value = wdata(J).Offset.Y2
                _command.Parameters.Add("@KEI", DbType.String).Value = wdata(J).KEI
                _command.Parameters.Add("@LL", DbType.Double).Value = wdata(J).LL
                _command.Parameters.Add("@NN", DbType.Double).Value = wdata(J).NN
                _command.Parameters.Add("@WeightUnit", DbType.Double).Value = wdata(J).WeightUnit
                _command.Parameters.Add("@WeightHon", DbType.Double).Value = wdata(J).WeightHon
                _command.Parameters.Add("@Weight", DbType.Double).Value = wdata(J).Weight
                _command.Parameters.Add("@Pat", DbType.String).Value = wdata(J).Pat
                _command.Parameters.Add("@BarMate", DbType.String).Value = wdata(J).BarMate

                _command.Parameters.Add("@Setuzoku_KEI", DbType.String).Value = wdata(J).Setuzoku_KEI
                _command.Parameters.Add("@Setuzoku_BarMate", DbType.String).Value = wdata(J).Setuzoku_BarMate
                _command.Parameters.Add("@Tugi_Num", DbType.Double).Value = wdata(J).Tugi_Num

                _command.Parameters.Add("@Asetu_MainTan1Num", DbType.Int32).Value = wdata(J).Asetu.MainTan1Num
                _command.Parameters.Add("@Asetu_MainNakaNum", DbType.Int32).Value = wdata(J).Asetu.MainNakaNum
                _command.Parameters.Add("@Asetu_MainTan2Num", DbType.Int32).Value = wdata(J).Asetu.MainTan2Num
                _command.Parameters.Add("@Asetu_ToshiNum", DbType.Int32).Value = wdata(J).Asetu.ToshiNum
                _command.Parameters.Add("@Asetu_SpanNum", DbType.Int32).Value = wdata(J).Asetu.SpanNum
                _command.Parameters.Add("@Asetu_HariLeng", DbType.Double).Value = wdata(J).Asetu.HariLeng
                _command.Parameters.Add("@Asetu_KijyunLeng", DbType.Double).Value = wdata(J).Asetu.KijyunLeng
                _command.Parameters.Add("@Asetu_Rate", DbType.Double).Value = wdata(J).Asetu.Rate
                _command.Parameters.Add("@Asetu_Keisu1", DbType.Double).Value = wdata(J).Asetu.Keisu1
                _command.Parameters.Add("@Asetu_Keisu2", DbType.Double).Value = wdata(J).Asetu.Keisu2
                _command.Parameters.Add("@Asetu_Num", DbType.Double).Value = wdata(J).Asetu.Num
                _command.Parameters.Add("@Asetu_Bikou", DbType.String).Value = wdata(J).Asetu.Bikou

                _command.CommandText = sql
                ' iRet is overwritten for every row, so after the loop it holds the outcome of the
                ' last row executed; an exception stops the loop at the failing row.
                iRet = _command.ExecuteNonQuery
                If (iRet > 0) Then
                    iRet = 0
                Else
                    iRet = 10000
                End If
            Next

        Catch ex As System.Data.SQLite.SQLiteException
            ' A SQLite failure returns the provider's error code and leaves _lastErrorMessage
            ' untouched.
            iRet = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try

        ' Any nonzero result clears the shared success flag; a zero result never sets it back.
        If (iRet <> 0) Then _succeeded = False

        If (AutoAccess = True) Then Close()

        ' UpdateJobInfo runs only after a fully successful write, and only after the connection
        ' has been closed when AutoAccess is set.
        If (iRet = 0) Then UpdateJobInfo()

        Return iRet

    End Function

End Class
End Namespace
