' Reads and writes three SQLite tables for the Database class: a bolt-spec table whose name the
' caller passes in, TblKoBoltST and TblSccSigP. Writers first make sure the table exists with
' CREATE TABLE IF NOT EXISTS, then insert elements 1 to UBound of a 1-based array through the
' shared _command with bound parameters. Readers count rows with GetRecordNumber, size a 1-based
' array to that count, then copy each non-NULL column into the matching field by column name. When
' AutoAccess is set, each public method opens the connection itself and closes it before every
' return. Each returns 0 on success, the SQLite error code on a SQLiteException, or 10000 for
' other failures, and any non-zero result sets _succeeded to False.
Option Strict Off
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database
#Region "CDS  Tables "
    ''' <summary>
    ''' Fills rdata(1..n) from every row of TblName, whatever table that is; element 0 is never
    ''' filled. An empty table returns 0 with a one-element array, because of the ReDim just below.
    ''' With Option Strict Off, each rs("...") Object value is converted to the field's type at run
    ''' time.
    ''' </summary>
    Public Function ReadCG400490520(ByRef rdata() As FileFormat.CG400490520xStructure, ByVal TblName As String) As Integer
        ReadCG400490520 = 0
        ReDim rdata(0)
        If AutoAccess Then Call Open()

        Dim i As Integer
        ' The count sizes the array before the query runs, so rows are never appended one by one.
        Dim n As Integer = GetRecordNumber(TblName, "")
        If n < 1 Then
            If AutoAccess Then Call Close()
            Return 0
        End If
        ' ReDim to n gives indices 0..n; for example n = 3 gives four slots, and rows go into 1, 2
        ' and 3.
        ReDim rdata(n)
        For i = 1 To n : rdata(i) = New FileFormat.CG400490520xStructure : Next

        Dim stt As String = "SELECT * FROM " & TblName
        Dim rs As SQLiteDataReader = Nothing
        Try
            _command.CommandText = stt
            rs = _command.ExecuteReader()

            n = 1
            ' The loop has no row limit of its own: it stops only when the HasRows check fails
            ' after a Read. If the table held more rows than counted, rdata(n) would go out of
            ' range, and the general Catch would return 10000.
            Do
                rs.Read()
                If Not rs.HasRows Then Exit Do

                Dim tmp As String
                For i = 0 To rs.FieldCount - 1
                    ' NULL columns are skipped, so the field keeps whatever value the new element
                    ' started with.
                    If rs.IsDBNull(i) = True Then Continue For
                    tmp = rs.GetName(i)
                    ' Matching by name makes column order irrelevant; columns with no Case, such
                    ' as ID, are ignored.
                    Select Case tmp 'for database
                        Case "HH" : rdata(n).HH = rs("HH")
                        Case "BB" : rdata(n).BB = rs("BB")
                        Case "TW" : rdata(n).TW = rs("TW")
                        Case "TF" : rdata(n).TF = rs("TF")
                        Case "BoltK" : rdata(n).BoltK = rs("BoltK")
                        Case "Nf" : rdata(n).Nf = rs("Nf")
                        Case "Mf" : rdata(n).Mf = rs("Mf")
                        Case "g1" : rdata(n).g1 = rs("g1")
                        Case "g2" : rdata(n).g2 = rs("g2")
                        Case "OA" : rdata(n).OA = rs("OA")
                        Case "OL" : rdata(n).OL = rs("OL")
                        Case "IA" : rdata(n).IA = rs("IA")
                        Case "IH" : rdata(n).IH = rs("IH")
                        Case "mW" : rdata(n).mW = rs("mW")
                        Case "nW" : rdata(n).nW = rs("nW")
                        Case "Pc" : rdata(n).Pc = rs("Pc")
                        Case "WA" : rdata(n).WA = rs("WA")
                        Case "WH" : rdata(n).WH = rs("WH")
                        Case "WL" : rdata(n).WL = rs("WL")
                        Case "FK" : rdata(n).FK = rs("FK")
                        Case "WK" : rdata(n).WK = rs("WK")
                    End Select
                Next
                n = n + 1
            Loop
            ' After the loop n is the number of rows read plus one, so n < 2 means no row was
            ' read: 3 rows leave n = 4 and a result of 0.
            If n < 2 Then ReadCG400490520 = 10000
            rs.Close()
        Catch exSQL As SQLiteException
            ReadCG400490520 = exSQL.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadCG400490520 = 10000
        Finally
            ' The Close above covers the normal path; this one covers a reader left open by an
            ' exception.
            If rs IsNot Nothing AndAlso Not rs.IsClosed Then rs.Close()
        End Try

        ' _succeeded is only cleared here, never set back to True, so it stays False after the
        ' first failure until other code resets it.
        If ReadCG400490520 <> 0 Then _succeeded = False
        If AutoAccess Then Call Close()
    End Function
    ''' <summary>
    ''' Column names match the Case labels in ReadCG400490520. The table name is concatenated into
    ''' the SQL, not bound, so it must be a valid identifier. Returns False on any exception and
    ''' True otherwise.
    ''' </summary>
    Private Function CreateBoltSpecTable(ByVal TblName As String) As Boolean
        CreateBoltSpecTable = True
        Dim stt As String

        stt = "CREATE TABLE  IF NOT EXISTS " & TblName & " ("

        stt = stt & "ID INTEGER(4) Primary Key,"
        stt = stt & "HH REAL ,"
        stt = stt & "BB REAL ,"
        stt = stt & "TW REAL ,"
        stt = stt & "TF REAL ,"
        stt = stt & "BoltK INTEGER(2) ,"
        stt = stt & "Nf INTEGER(2) ,"
        stt = stt & "Mf INTEGER(2) ,"
        stt = stt & "g1 REAL ,"
        stt = stt & "g2 REAL ,"
        stt = stt & "OA REAL ,"
        stt = stt & "OL REAL ,"
        stt = stt & "IA REAL ,"
        stt = stt & "IH REAL ,"
        stt = stt & "mW INTEGER(2) ,"
        stt = stt & "nW INTEGER(2) ,"
        stt = stt & "Pc REAL ,"
        stt = stt & "WA REAL ,"
        stt = stt & "WH REAL ,"
        stt = stt & "WL REAL ,"
        stt = stt & "FK REAL ,"
        stt = stt & "WK REAL )"

        Try
            _command.CommandText = stt
            Dim i As Integer = _command.ExecuteNonQuery
            ' ClearTable runs only when ExecuteNonQuery reports a negative count.
            If i < 0 Then ClearTable(TblName)
        Catch ex As Exception
            CreateBoltSpecTable = False
        End Try
    End Function
    ''' <summary>
    ''' Builds and runs the same statement as CreateBoltSpecTable, with the same negative-count
    ''' ClearTable step and the same False-on-exception result.
    ''' </summary>
    Private Function CreateBoltSpecTableFallback(ByVal TblName As String) As Boolean
        CreateBoltSpecTableFallback = True

        Dim stt As String

        stt = "CREATE TABLE  IF NOT EXISTS " & TblName & " ("

        stt = stt & "ID INTEGER(4) Primary Key,"
        stt = stt & "HH REAL ,"
        stt = stt & "BB REAL ,"
        stt = stt & "TW REAL ,"
        stt = stt & "TF REAL ,"
        stt = stt & "BoltK INTEGER(2) ,"
        stt = stt & "Nf INTEGER(2) ,"
        stt = stt & "Mf INTEGER(2) ,"
        stt = stt & "g1 REAL ,"
        stt = stt & "g2 REAL ,"
        stt = stt & "OA REAL ,"
        stt = stt & "OL REAL ,"
        stt = stt & "IA REAL ,"
        stt = stt & "IH REAL ,"
        stt = stt & "mW INTEGER(2) ,"
        stt = stt & "nW INTEGER(2) ,"
        stt = stt & "Pc REAL ,"
        stt = stt & "WA REAL ,"
        stt = stt & "WH REAL ,"
        stt = stt & "WL REAL ,"
        stt = stt & "FK REAL ,"
        stt = stt & "WK REAL )"

        Try
            _command.CommandText = stt
            Dim i As Integer = _command.ExecuteNonQuery
            If i < 0 Then ClearTable(TblName)
        Catch ex As Exception
            CreateBoltSpecTableFallback = False
        End Try
    End Function
    ''' <summary>
    ''' Inserts KOBOLTSTdata(1..UBound) into TblKoBoltST. If DBname is empty or lacks ".sirSys", it
    ''' is first replaced with BasicTool.TableFile, so the rows go to that file.
    ''' </summary>
    Public Function WriteTblKoBoltST(ByVal KOBOLTSTdata() As FileFormat.KOBOLTSTxStructure) As Integer
        WriteTblKoBoltST = 0
        If DBname = "" Or DBname.Contains(".sirSys") = False Then DBname = BasicTool.TableFile
        If AutoAccess Then Call Open()

        ' The table is created before the empty-input check, so even an empty call leaves
        ' TblKoBoltST in place; the Boolean result is not checked.
        CreateKoBoltSTTable()

        ' Nothing, or an array holding only element 0, writes no rows and returns 0.
        If KOBOLTSTdata Is Nothing OrElse UBound(KOBOLTSTdata) < 1 Then
            If AutoAccess Then Call Close()
            Return WriteTblKoBoltST
        End If

        Dim stt As String
        stt = "INSERT INTO TblKoBoltST("
        stt = stt & "BltMat,"
        stt = stt & "ft,"
        stt = stt & "fs,"
        stt = stt & "N,"
        stt = stt & "Sy,"
        stt = stt & "Comment)"
        stt = stt & " VALUES (  "
        stt = stt & "@BltMat,"
        stt = stt & "@ft,"
        stt = stt & "@fs,"
        stt = stt & "@N,"
        stt = stt & "@Sy,"
        stt = stt & "@Comment)"
        Try
            Dim i As Integer

            ' Rows are inserted one statement at a time with no transaction. If row 3 fails, rows
            ' 1 and 2 stay written and the rest are skipped. For example, a BoltMaterialName that
            ' already exists breaks the BltMat primary key and returns the SQLite error code.
            For i = 1 To UBound(KOBOLTSTdata)
                ' Clearing before each Add stops parameters from the previous row from piling up
                ' on the shared command.
                _command.Parameters.Clear()
                _command.Parameters.Add("@BltMat", DbType.String).Value = KOBOLTSTdata(i).BoltMaterialName
                _command.Parameters.Add("@ft", DbType.Double).Value = KOBOLTSTdata(i).TensileStrength
                _command.Parameters.Add("@fs", DbType.Double).Value = KOBOLTSTdata(i).ShearStrength
                _command.Parameters.Add("@N", DbType.Double).Value = KOBOLTSTdata(i).SafetyFactor
                _command.Parameters.Add("@Sy", DbType.Double).Value = KOBOLTSTdata(i).YieldStrength
                _command.Parameters.Add("@Comment", DbType.String).Value = KOBOLTSTdata(i).Comment

                _command.CommandText = stt
                WriteTblKoBoltST = _command.ExecuteNonQuery
                ' ExecuteNonQuery gives the affected row count (1 per insert), which is turned
                ' into the 0 success code; only the last row's result survives the loop.
                If WriteTblKoBoltST > 0 Then WriteTblKoBoltST = 0
            Next
        Catch exSQL As SQLiteException
            WriteTblKoBoltST = exSQL.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            WriteTblKoBoltST = 10000
        End Try
        If WriteTblKoBoltST <> 0 Then _succeeded = False
        If AutoAccess Then Call Close()
    End Function
    ''' <summary>
    ''' Returns TblKoBoltST rows in KOBOLTSTdata(1..n). When the table has no rows, it hands back
    ''' DefaultDataSet.KoboltsTxDefaults instead, still with result 0, and writes none of those
    ''' defaults to the database.
    ''' </summary>
    Public Function ReadTblKoBoltST(ByRef KOBOLTSTdata() As FileFormat.KOBOLTSTxStructure) As Integer
        ReadTblKoBoltST = 0
        Dim i As Integer, n As Integer

        ReDim KOBOLTSTdata(0)
        If DBname = "" Or DBname.Contains(".sirSys") = False Then DBname = BasicTool.TableFile
        If AutoAccess Then Call Open()

        ' The declared size of 6 does not last: the next line replaces the array with the one
        ' KoboltsTxDefaults returns.
        Dim dsKOBOLTST(6) As FileFormat.KOBOLTSTxStructure
        dsKOBOLTST = DefaultDataSet.KoboltsTxDefaults()

        n = GetRecordNumber("TblKoBoltST", "")
        If n < 1 Then
            If AutoAccess Then Call Close()
            ' This ReDim is also replaced at once; the caller receives the defaults array itself,
            ' so its length comes from KoboltsTxDefaults.
            ReDim KOBOLTSTdata(6)
            KOBOLTSTdata = dsKOBOLTST
            Return ReadTblKoBoltST
        End If

        ReDim KOBOLTSTdata(n)
        For i = 1 To n : KOBOLTSTdata(i) = New FileFormat.KOBOLTSTxStructure : Next

        ' Reading follows the same path as ReadCG400490520: count, pre-size, then match columns by
        ' name, leaving NULL columns at their initial values.
        Dim stt As String = "SELECT * FROM TblKoBoltST"
        Dim rs As SQLiteDataReader = Nothing
        Try
            _command.CommandText = stt
            rs = _command.ExecuteReader()

            Dim tmp As String, j As Integer
            n = 1
            Do
                rs.Read()
                If Not rs.HasRows Then Exit Do
                For j = 0 To rs.FieldCount - 1
                    If rs.IsDBNull(j) = True Then Continue For

                    tmp = rs.GetName(j) 'for database
                    Select Case tmp
                        Case "BltMat" : KOBOLTSTdata(n).BoltMaterialName = rs("BltMat")
                        Case "ft" : KOBOLTSTdata(n).TensileStrength = rs("ft")
                        Case "fs" : KOBOLTSTdata(n).ShearStrength = rs("fs")
                        Case "N" : KOBOLTSTdata(n).SafetyFactor = rs("N")
                        Case "Sy" : KOBOLTSTdata(n).YieldStrength = rs("Sy")
                        Case "Comment" : KOBOLTSTdata(n).Comment = rs("Comment")
                    End Select
                Next
                n = n + 1
            Loop
            ' A count that was positive but a read that returned no rows ends up here as 10000.
            If n < 2 Then ReadTblKoBoltST = 10000
            rs.Close()
        Catch exSQL As SQLiteException
            ReadTblKoBoltST = exSQL.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadTblKoBoltST = 10000
        Finally
            ' Closes the reader only on the exception path, since the normal path has already
            ' closed it.
            If rs IsNot Nothing AndAlso Not rs.IsClosed Then rs.Close()
        End Try

        If ReadTblKoBoltST <> 0 Then _succeeded = False
        If AutoAccess Then Call Close()
    End Function

    ''' <summary>
    ''' BltMat is the primary key, so each material name can appear only once. This is what makes a
    ''' second write of the same data fail in WriteTblKoBoltST.
    ''' </summary>
    Private Function CreateKoBoltSTTable() As Boolean
        CreateKoBoltSTTable = True

        Dim stt As String

        stt = "CREATE TABLE  IF NOT EXISTS TblKoBoltST( "
        stt = stt & "BltMat TEXT(8) Primary Key,"
        stt = stt & " ft REAL ,"
        stt = stt & " fs REAL ,"
        stt = stt & "N REAL ,"
        stt = stt & "Sy REAL ,"
        stt = stt & "Comment TEXT(100) )"

        Try
            _command.CommandText = stt
            Dim i As Integer = _command.ExecuteNonQuery
            ' As in the other create routines, the table is cleared only when the count is
            ' negative.
            If i < 0 Then ClearTable("TblKoBoltST")
        Catch ex As Exception
            CreateKoBoltSTTable = False
        End Try
    End Function
    ''' <summary>
    ''' Inserts SCCSIGPdata(1..UBound) into TblSccSigP, using the same DBname fallback, create-first
    ''' order and empty-input early return as WriteTblKoBoltST.
    ''' </summary>
    Public Function WriteTblSccSigP(ByVal SCCSIGPdata() As FileFormat.SCCSIGPxStructure) As Integer
        WriteTblSccSigP = 0
        If DBname = "" Or DBname.Contains(".sirSys") = False Then DBname = BasicTool.TableFile
        If AutoAccess Then Call Open()

        CreateSccSigPTable()

        If SCCSIGPdata Is Nothing OrElse UBound(SCCSIGPdata) < 1 Then
            If AutoAccess Then Call Close()
            Return WriteTblSccSigP
        End If

        Dim stt As String
        stt = "INSERT INTO TblSccSigP("
        stt = stt & "Pat,"
        stt = stt & "TOSI,"
        stt = stt & "Ghou,"
        stt = stt & "SJIN,"
        stt = stt & "SFE,"
        stt = stt & "SFTp,"
        stt = stt & "TPTp)"
        stt = stt & " VALUES (  "
        stt = stt & "@Pat,"
        stt = stt & "@TOSI,"
        stt = stt & "@Ghou,"
        stt = stt & "@SJIN,"
        stt = stt & "@SFE,"
        stt = stt & "@SFTp,"
        stt = stt & "@TPTp)"
        Try
            Dim i As Integer
            For i = 1 To UBound(SCCSIGPdata)
                _command.Parameters.Clear()
                ' Pat is bound as text and is the primary key. The six other fields are bound as
                ' DbType.Int16, although their columns are declared INTEGER(4).
                _command.Parameters.Add("@Pat", DbType.String).Value = SCCSIGPdata(i).Pat
                _command.Parameters.Add("@TOSI", DbType.Int16).Value = SCCSIGPdata(i).TOSI
                _command.Parameters.Add("@Ghou", DbType.Int16).Value = SCCSIGPdata(i).Ghou
                _command.Parameters.Add("@SJIN", DbType.Int16).Value = SCCSIGPdata(i).SJIN
                _command.Parameters.Add("@SFE", DbType.Int16).Value = SCCSIGPdata(i).SFE
                _command.Parameters.Add("@SFTp", DbType.Int16).Value = SCCSIGPdata(i).SFTp
                _command.Parameters.Add("@TPTp", DbType.Int16).Value = SCCSIGPdata(i).TPTp

                _command.CommandText = stt
                ' Each row is a separate insert, so a duplicate Pat stops the loop after the rows
                ' before it are already stored.
                WriteTblSccSigP = _command.ExecuteNonQuery
                If WriteTblSccSigP > 0 Then WriteTblSccSigP = 0
            Next
        Catch exSQL As SQLiteException
            WriteTblSccSigP = exSQL.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            WriteTblSccSigP = 10000
        End Try
        If WriteTblSccSigP <> 0 Then _succeeded = False
        If AutoAccess Then Call Close()
    End Function
    ''' <summary>
    ''' Returns TblSccSigP rows in SCCSIGPdata(1..n), or the array from
    ''' DefaultDataSet.SccSigpDefaults with result 0 when the table has no rows.
    ''' </summary>
    Public Function ReadTblSccSigP(ByRef SCCSIGPdata() As FileFormat.SCCSIGPxStructure) As Integer
        ReadTblSccSigP = 0
        Dim i As Integer, n As Integer

        ReDim SCCSIGPdata(0)
        If DBname = "" Or DBname.Contains(".sirSys") = False Then DBname = BasicTool.TableFile
        If AutoAccess Then Call Open()

        ' The size of 8 is replaced by whatever SccSigpDefaults returns.
        Dim ds(8) As FileFormat.SCCSIGPxStructure
        ds = DefaultDataSet.SccSigpDefaults()

        n = GetRecordNumber("TblSccSigP", "")
        If n < 1 Then
            If AutoAccess Then Call Close()
            ' Overwritten at once by the assignment; the caller gets the defaults array, and the
            ' table stays empty.
            ReDim SCCSIGPdata(8)
            SCCSIGPdata = ds
            Return ReadTblSccSigP
        End If
        ReDim SCCSIGPdata(n)
        For i = 1 To n : SCCSIGPdata(i) = New FileFormat.SCCSIGPxStructure : Next

        Dim stt As String = "SELECT * FROM TblSccSigP"
        Dim rs As SQLiteDataReader = Nothing
        Try
            _command.CommandText = stt
            rs = _command.ExecuteReader()

            Dim tmp As String, j As Integer
            n = 1
            Do
                rs.Read()
                If Not rs.HasRows Then Exit Do
                For j = 0 To rs.FieldCount - 1
                    If rs.IsDBNull(j) = True Then Continue For

                    tmp = rs.GetName(j) 'for database
                    ' Only the seven named columns are copied; any other column in the table is
                    ' ignored.
                    Select Case tmp
                        Case "Pat" : SCCSIGPdata(n).Pat = rs("Pat")
                        Case "TOSI" : SCCSIGPdata(n).TOSI = rs("TOSI")
                        Case "Ghou" : SCCSIGPdata(n).Ghou = rs("Ghou")
                        Case "SJIN" : SCCSIGPdata(n).SJIN = rs("SJIN")
                        Case "SFE" : SCCSIGPdata(n).SFE = rs("SFE")
                        Case "SFTp" : SCCSIGPdata(n).SFTp = rs("SFTp")
                        Case "TPTp" : SCCSIGPdata(n).TPTp = rs("TPTp")
                    End Select
                Next
                n = n + 1
            Loop
            ' n < 2 means no row was read even though GetRecordNumber reported at least one.
            If n < 2 Then ReadTblSccSigP = 10000
            rs.Close()
        Catch exSQL As SQLiteException
            ReadTblSccSigP = exSQL.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadTblSccSigP = 10000
        Finally
            If rs IsNot Nothing AndAlso Not rs.IsClosed Then rs.Close()
        End Try

        If ReadTblSccSigP <> 0 Then _succeeded = False
        If AutoAccess Then Call Close()
    End Function
    ''' <summary>
    ''' Pat is a TEXT primary key, so each Pat value can be stored only once. The integer columns
    ''' match the names WriteTblSccSigP binds and ReadTblSccSigP reads.
    ''' </summary>
    Private Function CreateSccSigPTable() As Boolean
        CreateSccSigPTable = True

        Dim stt As String

        stt = "CREATE TABLE  IF NOT EXISTS TblSccSigP( "

        stt = stt & "Pat TEXT(150) Primary Key,"
        stt = stt & "TOSI INTEGER(4) ,"
        stt = stt & "Ghou INTEGER(4) ,"
        stt = stt & "SJIN INTEGER(4) ,"
        stt = stt & "SFE INTEGER(4) ,"
        stt = stt & "SFTp INTEGER(4) ,"
        stt = stt & "TPTp INTEGER(4) )"

        Try
            _command.CommandText = stt
            Dim i As Integer = _command.ExecuteNonQuery
            If i < 0 Then ClearTable("TblSccSigP")
        Catch ex As Exception
            CreateSccSigPTable = False
        End Try
    End Function


#End Region

End Class
End Namespace
