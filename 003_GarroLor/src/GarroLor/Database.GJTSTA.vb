' Stores arrays of GJTSTAxStructure records in the SQLite table GJTSTA and reads them back,
' flattening each record's nested Flange and Web members into columns prefixed Flange_ and Web_.
' WriteGJTSTA first makes sure the table exists through CreateGjtstaTable, then inserts one row
' per array element, and ReadGJTSTA sizes its array from GetRecordNumber before filling it from a
' SELECT. Both run on the class's shared _command; when AutoAccess is set they open the connection
' on entry and close it before returning. Both use arrays that start at index 1, leaving element 0
' unused, and report failure as an integer code while clearing _succeeded. A separate region
' defines the BSIGSTA table schema.
Option Strict On

Imports SBIMcalc.Basic
Imports SBIMcalc.TypeLib
Imports SBIMcalc.TypeLib.FileFormat
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "------------------GJTSTA---------------------------"

    ''' <summary>
    ''' Returns False only when executing the DDL throws; the table already existing is not an error
    ''' because of IF NOT EXISTS.
    ''' </summary>
    Private Function CreateGjtstaTable() As Boolean

        Dim bRet As Boolean = True

        Dim sql As String

        ' Column names here must match the INSERT column list and the Case labels in ReadGJTSTA,
        ' because reading maps columns by name.
        sql = "CREATE TABLE  IF NOT EXISTS GJTSTA( "
        sql += "ID INTEGER(4) Primary Key,"

        sql += "Fugo TEXT(32) ,"
        sql += "BoltKEI TEXT(3) ,"
        sql += "BoltMate TEXT(5) ,"
        sql += "PlateMM INTEGER(3) ,"
        sql += "ShapeClearance REAL ,"

        sql += "Flange_isZigzag INTEGER(1) ,"
        sql += "Flange_nf INTEGER(2) ,"
        sql += "Flange_mf INTEGER(2) ,"
        sql += "Flange_KubiL REAL ,"
        sql += "Flange_g1 REAL ,"
        sql += "Flange_g2 REAL ,"
        sql += "Flange_pitch REAL ,"
        sql += "Flange_e1 REAL ,"
        sql += "Flange_OutsideThickness REAL ,"
        sql += "Flange_OutsideWidth REAL ,"
        sql += "Flange_OutsideLength REAL ,"
        sql += "Flange_InsideThickness REAL ,"
        sql += "Flange_InsideWidth REAL ,"
        sql += "Flange_InsideLength REAL ,"

        sql += "Web_mw INTEGER(2) ,"
        sql += "Web_nw INTEGER(2) ,"
        sql += "Web_KubiL REAL ,"
        sql += "Web_pC REAL ,"
        sql += "Web_pL REAL ,"
        sql += "Web_e1 REAL ,"
        sql += "Web_PlateThickness REAL ,"
        sql += "Web_PlateWidth REAL ,"
        sql += "Web_PlateLength REAL ,"

        sql += "ActiveFlag INTEGER(1) )"

        Try
            _command.CommandText = sql
            ' A negative result from ExecuteNonQuery leads to ClearTable being called with an
            ' empty table name.
            If _command.ExecuteNonQuery() < 0 Then ClearTable("")

        Catch ex As Exception
            bRet = False
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Rows go in with IDs equal to their array index, so element 3 becomes ID 3. Returns 0 on
    ''' success or for empty input, the SQLite error code, or 10000 for any other exception.
    ''' </summary>
    Function WriteGJTSTA(ByVal GJTSTAdata() As GJTSTAxStructure) As Integer
        Dim sql As String
        Dim ret As Integer = 0
        If AutoAccess Then Open()

        ' Its Boolean result is ignored; if the table could not be created, the inserts below fail
        ' and that failure is reported instead.
        CreateGjtstaTable()


        ' UBound below 1 means only the unused slot 0 exists, or the array is missing, so nothing
        ' is written and 0 is returned without touching _succeeded.
        If GJTSTAdata Is Nothing OrElse UBound(GJTSTAdata) < 1 Then
            If AutoAccess Then Close()
            Return ret
        End If
        ' The column list and the VALUES list pair up by position, and each placeholder is bound
        ' by name below, so a new field needs an entry in both lists and a matching
        ' Parameters.Add.
        sql = "INSERT INTO GJTSTA("

        sql &= "ID,"

        sql &= "Fugo,"
        sql &= "BoltKEI,"
        sql &= "BoltMate,"
        sql &= "PlateMM,"
        sql &= "ShapeClearance,"

        sql &= "Flange_isZigzag,"
        sql &= "Flange_nf,"
        sql &= "Flange_mf,"
        sql &= "Flange_KubiL,"
        sql &= "Flange_g1,"
        sql &= "Flange_g2,"
        sql &= "Flange_pitch,"
        sql &= "Flange_e1,"
        sql &= "Flange_OutsideThickness,"
        sql &= "Flange_OutsideWidth,"
        sql &= "Flange_OutsideLength,"
        sql &= "Flange_InsideThickness,"
        sql &= "Flange_InsideWidth,"
        sql &= "Flange_InsideLength,"

        sql &= "Web_mw,"
        sql &= "Web_nw,"
        sql &= "Web_KubiL,"
        sql &= "Web_pC,"
        sql &= "Web_pL,"
        sql &= "Web_e1,"
        sql &= "Web_PlateThickness,"
        sql &= "Web_PlateWidth,"
        sql &= "Web_PlateLength,"

        sql &= "ActiveFlag)"
        sql &= " VALUES (  "
        sql &= "@ID,"

        sql &= "@Fugo,"
        sql &= "@BoltKEI,"
        sql &= "@BoltMate,"
        sql &= "@PlateMM,"
        sql &= "@ShapeClearance,"


        sql &= "@Flange_isZigzag,"
        sql &= "@Flange_nf,"
        sql &= "@Flange_mf,"
        sql &= "@Flange_KubiL,"
        sql &= "@Flange_g1,"
        sql &= "@Flange_g2,"
        sql &= "@Flange_pitch,"
        sql &= "@Flange_e1,"
        sql &= "@Flange_OutsideThickness,"
        sql &= "@Flange_OutsideWidth,"
        sql &= "@Flange_OutsideLength,"
        sql &= "@Flange_InsideThickness,"
        sql &= "@Flange_InsideWidth,"
        sql &= "@Flange_InsideLength,"

        sql &= "@Web_mw,"
        sql &= "@Web_nw,"
        sql &= "@Web_KubiL,"
        sql &= "@Web_pC,"
        sql &= "@Web_pL,"
        sql &= "@Web_e1,"
        sql &= "@Web_PlateThickness,"
        sql &= "@Web_PlateWidth,"
        sql &= "@Web_PlateLength,"

        sql &= "@ActiveFlag)"

        Try

            ' Element 0 is skipped. For an array with UBound 3, elements 1 to 3 are inserted as
            ' IDs 1, 2 and 3.
            For i As Integer = 1 To UBound(GJTSTAdata)
                ' The parameters are rebuilt for every row so that values from the previous
                ' element are not carried over.
                _command.Parameters.Clear()
                ' ID is the primary key, so inserting an index already present in the table fails
                ' and ends up in the SQLiteException branch.
                _command.Parameters.Add("@ID", System.Data.DbType.Int16).Value = i
                _command.Parameters.Add("@Fugo", System.Data.DbType.String).Value = GJTSTAdata(i).Fugo
                _command.Parameters.Add("@BoltKEI", System.Data.DbType.String).Value = GJTSTAdata(i).BoltKEI
                _command.Parameters.Add("@BoltMate", System.Data.DbType.String).Value = GJTSTAdata(i).BoltMate
                _command.Parameters.Add("@PlateMM", System.Data.DbType.Int32).Value = GJTSTAdata(i).PlateMM
                _command.Parameters.Add("@ShapeClearance", System.Data.DbType.Double).Value = GJTSTAdata(i).ShapeClearance

                ' Nested Flange and Web values are written to their prefixed columns, so each
                ' struct member maps to exactly one column.
                _command.Parameters.Add("@Flange_isZigzag", System.Data.DbType.Int16).Value = GJTSTAdata(i).Flange.isZigzag
                _command.Parameters.Add("@Flange_nf", System.Data.DbType.Int16).Value = GJTSTAdata(i).Flange.nf
                _command.Parameters.Add("@Flange_mf", System.Data.DbType.Int16).Value = GJTSTAdata(i).Flange.mf
                _command.Parameters.Add("@Flange_KubiL", System.Data.DbType.Double).Value = GJTSTAdata(i).Flange.KubiL
                _command.Parameters.Add("@Flange_g1", System.Data.DbType.Double).Value = GJTSTAdata(i).Flange.g1
                _command.Parameters.Add("@Flange_g2", System.Data.DbType.Double).Value = GJTSTAdata(i).Flange.g2
                _command.Parameters.Add("@Flange_pitch", System.Data.DbType.Double).Value = GJTSTAdata(i).Flange.pitch
                _command.Parameters.Add("@Flange_e1", System.Data.DbType.Double).Value = GJTSTAdata(i).Flange.e1
                _command.Parameters.Add("@Flange_OutsideThickness", System.Data.DbType.Double).Value = GJTSTAdata(i).Flange.OutsideThickness
                _command.Parameters.Add("@Flange_OutsideWidth", System.Data.DbType.Double).Value = GJTSTAdata(i).Flange.OutsideWidth
                _command.Parameters.Add("@Flange_OutsideLength", System.Data.DbType.Double).Value = GJTSTAdata(i).Flange.OutsideLength
                _command.Parameters.Add("@Flange_InsideThickness", System.Data.DbType.Double).Value = GJTSTAdata(i).Flange.InsideThickness
                _command.Parameters.Add("@Flange_InsideWidth", System.Data.DbType.Double).Value = GJTSTAdata(i).Flange.InsideWidth
                _command.Parameters.Add("@Flange_InsideLength", System.Data.DbType.Double).Value = GJTSTAdata(i).Flange.InsideLength


                _command.Parameters.Add("@Web_mw", System.Data.DbType.Int16).Value = GJTSTAdata(i).Web.mw
                _command.Parameters.Add("@Web_nw", System.Data.DbType.Int16).Value = GJTSTAdata(i).Web.nw
                _command.Parameters.Add("@Web_KubiL", System.Data.DbType.Double).Value = GJTSTAdata(i).Web.KubiL
                _command.Parameters.Add("@Web_pC", System.Data.DbType.Double).Value = GJTSTAdata(i).Web.pC
                _command.Parameters.Add("@Web_pL", System.Data.DbType.Double).Value = GJTSTAdata(i).Web.pL
                _command.Parameters.Add("@Web_e1", System.Data.DbType.Double).Value = GJTSTAdata(i).Web.e1
                _command.Parameters.Add("@Web_PlateThickness", System.Data.DbType.Double).Value = GJTSTAdata(i).Web.PlateThickness
                _command.Parameters.Add("@Web_PlateWidth", System.Data.DbType.Double).Value = GJTSTAdata(i).Web.PlateWidth
                _command.Parameters.Add("@Web_PlateLength", System.Data.DbType.Double).Value = GJTSTAdata(i).Web.PlateLength

                _command.Parameters.Add("@ActiveFlag", System.Data.DbType.Int16).Value = GJTSTAdata(i).ActiveFlag

                _command.CommandText = sql
                ' A successful insert returns 1 affected row, which the next line turns back into
                ' 0. ret then holds 0 after every successful row, and any non-zero value can only
                ' come from a catch.
                ret = _command.ExecuteNonQuery()
                If ret > 0 Then ret = 0
            Next

        Catch ex2 As SQLiteException
            ' The first failure leaves the loop, so rows inserted before it stay in the table and
            ' later elements are not written.
            ret = ex2.ErrorCode
        Catch ex As Exception

            ' Only non-SQLite exceptions record a message; SQLite failures keep just their error
            ' code.
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        ' _succeeded is only ever cleared here and never set back to True.
        If ret <> 0 Then _succeeded = False

        ' The connection is closed before the follow-up calls below, so when AutoAccess is set
        ' they run without this method's open connection.
        If AutoAccess Then Close()
        ' UpdateJobInfo and WriteArrays run only when every row was inserted.
        If ret = 0 Then
            UpdateJobInfo()
            ' WriteArrays gets the opposite of the StaChangePolyCalc1 development flag.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 Then
                WriteArrays(False)
            Else
                WriteArrays(True)
            End If
        End If

        Return ret
    End Function
    ''' <summary>
    ''' The caller's array is replaced. Rows land at indices 1 to N in the order SELECT returns
    ''' them, and the ID column is not used to place them.
    ''' </summary>
    Function ReadGJTSTA(ByRef GJTSTAdata() As GJTSTAxStructure) As Integer
        Dim sql As String
        Dim dr As SQLiteDataReader
        Dim nRecord As Integer
        '戻り値 エラーコード 0=正常
        Dim ret As Integer = 0
        ' Resetting to a single element means an empty table, or an early return, leaves the
        ' caller with UBound 0, the same shape WriteGJTSTA treats as empty.
        ReDim GJTSTAdata(0)

        If AutoAccess Then Open()

        ' The record count sizes the array before reading, so the table must not gain rows between
        ' this count and the SELECT.
        nRecord = GetRecordNumber("GJTSTA", "")
        ' An empty table is not an error: the method returns 0 with the one-element array.
        If nRecord < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If

        ' Every slot from 1 to N gets a fresh structure, so columns that are NULL or not listed
        ' below keep that structure's defaults.
        ReDim GJTSTAdata(nRecord)
        For i As Integer = 1 To nRecord
            GJTSTAdata(i) = New GJTSTAxStructure
        Next

        ' No ORDER BY is given, so the row order is whatever SQLite returns.
        sql = "SELECT * FROM GJTSTA"


        Try
            _command.CommandText = sql
            dr = _command.ExecuteReader()

            ' nRecord is reused as the write index. After reading 3 rows it ends at 4, one past
            ' the last filled slot.
            nRecord = 1
            Do
                dr.Read()
                ' The loop stops when the reader reports no rows.
                If dr.HasRows = False Then Exit Do
                For i As Integer = 0 To dr.FieldCount - 1
                    ' NULL columns are skipped, so the field keeps the value from the fresh
                    ' structure.
                    If dr.IsDBNull(i) Then Continue For

                    ' Columns are matched by name, so column order in the table does not matter.
                    ' ID and any unknown column fall through without a Case and are ignored.
                    Select Case dr.GetName(i)

                        Case "Fugo"
                            GJTSTAdata(nRecord).Fugo = CStr(dr("Fugo"))
                        Case "BoltKEI"
                            GJTSTAdata(nRecord).BoltKEI = CStr(dr("BoltKEI"))
                        Case "BoltMate"
                            GJTSTAdata(nRecord).BoltMate = CStr(dr("BoltMate"))
                        Case "PlateMM"
                            GJTSTAdata(nRecord).PlateMM = CInt(dr("PlateMM"))
                        Case "ShapeClearance"
                            GJTSTAdata(nRecord).ShapeClearance = CDbl(dr("ShapeClearance"))

                        Case "Flange_isZigzag"
                            GJTSTAdata(nRecord).Flange.isZigzag = CInt(dr("Flange_isZigzag"))
                        Case "Flange_nf"
                            GJTSTAdata(nRecord).Flange.nf = CInt(dr("Flange_nf"))
                        Case "Flange_mf"
                            GJTSTAdata(nRecord).Flange.mf = CInt(dr("Flange_mf"))
                        Case "Flange_KubiL"
                            GJTSTAdata(nRecord).Flange.KubiL = CDbl(dr("Flange_KubiL"))
                        Case "Flange_g1"
                            GJTSTAdata(nRecord).Flange.g1 = CDbl(dr("Flange_g1"))
                        Case "Flange_g2"
                            GJTSTAdata(nRecord).Flange.g2 = CDbl(dr("Flange_g2"))
                        Case "Flange_pitch"
                            GJTSTAdata(nRecord).Flange.pitch = CDbl(dr("Flange_pitch"))
                        Case "Flange_e1"
                            GJTSTAdata(nRecord).Flange.e1 = CDbl(dr("Flange_e1"))
                        Case "Flange_OutsideThickness"
                            GJTSTAdata(nRecord).Flange.OutsideThickness = CDbl(dr("Flange_OutsideThickness"))
                        Case "Flange_OutsideWidth"
                            GJTSTAdata(nRecord).Flange.OutsideWidth = CDbl(dr("Flange_OutsideWidth"))
                        Case "Flange_OutsideLength"
                            GJTSTAdata(nRecord).Flange.OutsideLength = CDbl(dr("Flange_OutsideLength"))
                        Case "Flange_InsideThickness"
                            GJTSTAdata(nRecord).Flange.InsideThickness = CDbl(dr("Flange_InsideThickness"))
                        Case "Flange_InsideWidth"
                            GJTSTAdata(nRecord).Flange.InsideWidth = CDbl(dr("Flange_InsideWidth"))
                        Case "Flange_InsideLength"
                            GJTSTAdata(nRecord).Flange.InsideLength = CDbl(dr("Flange_InsideLength"))

                        Case "Web_mw"
                            GJTSTAdata(nRecord).Web.mw = CInt(dr("Web_mw"))
                        Case "Web_nw"
                            GJTSTAdata(nRecord).Web.nw = CInt(dr("Web_nw"))
                        Case "Web_KubiL"
                            GJTSTAdata(nRecord).Web.KubiL = CDbl(dr("Web_KubiL"))
                        Case "Web_pC"
                            GJTSTAdata(nRecord).Web.pC = CDbl(dr("Web_pC"))
                        Case "Web_pL"
                            GJTSTAdata(nRecord).Web.pL = CDbl(dr("Web_pL"))
                        Case "Web_e1"
                            GJTSTAdata(nRecord).Web.e1 = CDbl(dr("Web_e1"))
                        Case "Web_PlateThickness"
                            GJTSTAdata(nRecord).Web.PlateThickness = CDbl(dr("Web_PlateThickness"))
                        Case "Web_PlateWidth"
                            GJTSTAdata(nRecord).Web.PlateWidth = CDbl(dr("Web_PlateWidth"))
                        Case "Web_PlateLength"
                            GJTSTAdata(nRecord).Web.PlateLength = CDbl(dr("Web_PlateLength"))

                        Case "ActiveFlag"
                            GJTSTAdata(nRecord).ActiveFlag = CInt(dr("ActiveFlag"))

                    End Select
                Next
                nRecord += 1
            Loop
            ' If the count was positive but no row was stored, nRecord is still 1 and the read is
            ' reported as failing with 10000.
            If nRecord < 2 Then
                ret = 10000
            End If
            ' The reader is closed only on the normal path; after an exception the catch blocks do
            ' not close it.
            dr.Close()

        Catch ex2 As SQLiteException
            ' Same code scheme as WriteGJTSTA: the SQLite error code, or 10000 with
            ' _lastErrorMessage set.
            ret = ex2.ErrorCode
        Catch ex As Exception

            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        If ret <> 0 Then _succeeded = False
        If AutoAccess Then Close()
        Return ret
    End Function

#End Region

#Region "------------------BSIGSTA---------------------------"

    ''' <summary>
    ''' Builds the BSIGSTA schema with an integer ID primary key, a Fugo text column, gusset and rib
    ''' columns, and ActiveFlag. Returns False only when execution throws.
    ''' </summary>
    Public Function CreateTable_BSIGSTA() As Boolean

        Dim bRet As Boolean = True

        Dim sql As String

        sql = "CREATE TABLE  IF NOT EXISTS BSIGSTA( "
        sql += "ID INTEGER(4) Primary Key,"

        sql += "Fugo TEXT(32) ,"

        ' Gusset bolt columns follow the same pattern as GJTSTA's bolt and web columns: integer
        ' counts such as Gusset_Bolt_m and Gusset_Bolt_n beside real pitches and edge distances.
        sql += "Gusset_connectiontype INTEGER(2) ,"
        sql += "Gusset_flangetype INTEGER(2) ,"
        sql += "Gusset_strengthplate INTEGER(3) ,"
        sql += "Gusset_thickness REAL ,"
        sql += "Gusset_Bolt_name TEXT(3) ,"
        sql += "Gusset_Bolt_strength TEXT(5) ,"
        sql += "Gusset_Bolt_m INTEGER(2) ,"
        sql += "Gusset_Bolt_pC REAL ,"
        sql += "Gusset_Bolt_n INTEGER(2) ,"
        sql += "Gusset_Bolt_pL REAL ,"
        sql += "Gusset_Bolt_kubiL REAL ,"
        sql += "Gusset_Clearance REAL ,"
        sql += "Gusset_flangecut REAL ,"
        sql += "Gusset_e1 REAL ,"
        sql += "Gusset_e2 REAL ,"
        sql += "Gusset_e3 REAL ,"
        sql += "Gusset_e4 REAL ,"
        sql += "Gusset_h1 REAL ,"
        sql += "Gusset_h2 REAL ,"
        sql += "Gusset_ey REAL ,"
        sql += "Gusset_ez REAL ,"
        sql += "Gusset_R REAL ,"


        sql += "Rib_strengthplate INTEGER(3) ,"
        sql += "Rib_thickness REAL ,"


        sql += "ActiveFlag INTEGER(1) )"

        Try
            _command.CommandText = sql
            ' Unlike CreateGjtstaTable, a negative result here passes the table's own name to
            ' ClearTable.
            If _command.ExecuteNonQuery() < 0 Then ClearTable("BSIGSTA")

        Catch ex As Exception
            bRet = False
        End Try

        Return bRet
    End Function

#End Region

End Class
End Namespace
