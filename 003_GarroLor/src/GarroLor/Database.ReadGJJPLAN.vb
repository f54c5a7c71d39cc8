Option Strict Off
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "ÅyGJJPLANÅzÇ…ÇÊÇÈåıï®èÓïÒ"
    ''' <summary>
    ''' Reads every row of GJJPLAN into a 1-based array and returns a code. It returns 0 on success
    ''' or when the table is empty. On a SQLite error it returns the library's error code. It
    ''' returns 10000 when no row is read or any other exception occurs.
    ''' </summary>
    Public Function ReadGJJPLAN(ByRef GJJPLANdata() As FileFormat.GJJPLANxStructure) As Integer

        ' RC stays 0 unless a missing-row check or one of the Catch blocks sets it, and its final
        ' value decides whether _succeeded is cleared.
        Dim RC As Integer = 0
        Dim sqlstr As String
        Dim sdr As SQLiteDataReader
        Dim recNum As Integer
        Dim k As Integer

        ' The array is reset first, so an empty table or early return leaves the caller with only
        ' slot 0 and no data from an earlier call.
        ReDim GJJPLANdata(0)
        ' With AutoAccess set, this method opens and later closes the connection itself; without
        ' it, no Open or Close happens here and the connection state is left as the caller set it.
        If AutoAccess Then Open()

        ' The count covers the whole table with no condition and is used only to size the array
        ' before any row is read.
        recNum = GetRecordNumber("GJJPLAN", "")
        ' An empty table is not treated as an error: the method returns 0 and leaves _succeeded as
        ' it was.
        If recNum < 1 Then
            If AutoAccess Then Call Close()
            Return 0
        End If

        ' The array stays 1-based with slot 0 unused. For example, a count of 4 gives
        ' GJJPLANdata(0 To 4), with slots 1 to 4 filled.
        ReDim GJJPLANdata(recNum)
        ' Every slot is created up front, so any field whose column is null or missing keeps the
        ' value set by New GJJPLANxStructure.
        For k = 1 To recNum
            GJJPLANdata(k) = New FileFormat.GJJPLANxStructure()
        Next

        ' No ORDER BY is given, so rows fill the array in whatever order SQLite returns them.
        sqlstr = "SELECT * FROM GJJPLAN"
        Try
            _command.CommandText = sqlstr
            sdr = _command.ExecuteReader()
            ' recNum is reused from here as the slot being filled, so after the loop it is one
            ' past the last filled slot.
            recNum = 1              'INDEX
            Do
                ' If the query yields more rows than the earlier count, recNum runs past the array
                ' bound, and the resulting exception is caught below and reported as 10000.
                sdr.Read()
                If sdr.HasRows = False Then
                    Exit Do
                End If

                ' Columns are matched by name rather than position, so the table's column order
                ' does not matter, columns not listed are ignored, and null columns are skipped.
                For k = 0 To sdr.FieldCount - 1
                    If sdr.IsDBNull(k) = False Then
                        Select Case sdr.GetName(k)
                            Case "KaiName"
                                ' With Option Strict Off, the Object from sdr.Item is converted to
                                ' the field's type at run time; a value that cannot be converted
                                ' throws and ends the read with 10000.
                                GJJPLANdata(recNum).KaiName = sdr.Item("KaiName")
                            Case "Fugo"
                                GJJPLANdata(recNum).Fugo = sdr.Item("Fugo")
                            Case "prnFlag"
                                GJJPLANdata(recNum).prnFlag = sdr.Item("prnFlag")
                            Case "lockFlag"
                                GJJPLANdata(recNum).lockFlag = sdr.Item("lockFlag")
                            Case "Shape_KEI"
                                GJJPLANdata(recNum).Shape.KEI = sdr.Item("Shape_KEI")
                            Case "Shape_HH"
                                GJJPLANdata(recNum).Shape.HH = sdr.Item("Shape_HH")
                            Case "Shape_BB"
                                GJJPLANdata(recNum).Shape.BB = sdr.Item("Shape_BB")
                            Case "Shape_TW"
                                GJJPLANdata(recNum).Shape.TW = sdr.Item("Shape_TW")
                            Case "Shape_TF"
                                GJJPLANdata(recNum).Shape.TF = sdr.Item("Shape_TF")
                            Case "Shape_RR"
                                GJJPLANdata(recNum).Shape.RR = sdr.Item("Shape_RR")
                            Case "Shape_MM"
                                GJJPLANdata(recNum).Shape.MM = sdr.Item("Shape_MM")
                            Case "Shape_BltMei"
                                GJJPLANdata(recNum).Shape.BltMei = sdr.Item("Shape_BltMei")
                            Case "Mritu"
                                GJJPLANdata(recNum).Mritu = sdr.Item("Mritu")
                            Case "SoeZai"
                                ' The SoeZai column fills the ReinforcingMaterial member; the
                                ' table and structure names differ here.
                                GJJPLANdata(recNum).ReinforcingMaterial = sdr.Item("SoeZai")
                            Case "BltZai"
                                ' The BltZai column fills BoltMaterialName.
                                GJJPLANdata(recNum).BoltMaterialName = sdr.Item("BltZai")
                            Case "Fran_Blt_nf"
                                GJJPLANdata(recNum).Fran.Blt_nf = sdr.Item("Fran_Blt_nf")
                            Case "Fran_Blt_mf"
                                GJJPLANdata(recNum).Fran.Blt_mf = sdr.Item("Fran_Blt_mf")
                            Case "Fran_KubiLen"
                                GJJPLANdata(recNum).Fran.KubiLen = sdr.Item("Fran_KubiLen")
                            Case "Fran_g1"
                                GJJPLANdata(recNum).Fran.g1 = sdr.Item("Fran_g1")
                            Case "Fran_g2"
                                GJJPLANdata(recNum).Fran.g2 = sdr.Item("Fran_g2")
                            Case "Fran_PIT"
                                GJJPLANdata(recNum).Fran.PIT = sdr.Item("Fran_PIT")
                            Case "Fran_Aki"
                                GJJPLANdata(recNum).Fran.Aki = sdr.Item("Fran_Aki")
                            Case "Fran_chidori"
                                GJJPLANdata(recNum).Fran.chidori = sdr.Item("Fran_chidori")
                            Case "Fran_pl_Atu1"
                                GJJPLANdata(recNum).Fran.pl_Atu1 = sdr.Item("Fran_pl_Atu1")
                            Case "Fran_pl_Wid1"
                                GJJPLANdata(recNum).Fran.pl_Wid1 = sdr.Item("Fran_pl_Wid1")
                            Case "Fran_pl_Len1"
                                GJJPLANdata(recNum).Fran.pl_Len1 = sdr.Item("Fran_pl_Len1")
                            Case "Fran_pl_Atu2"
                                GJJPLANdata(recNum).Fran.pl_Atu2 = sdr.Item("Fran_pl_Atu2")
                            Case "Fran_pl_Wid2"
                                GJJPLANdata(recNum).Fran.pl_Wid2 = sdr.Item("Fran_pl_Wid2")
                            Case "Fran_pl_Len2"
                                GJJPLANdata(recNum).Fran.pl_Len2 = sdr.Item("Fran_pl_Len2")
                            Case "Web_Blt_mw"
                                GJJPLANdata(recNum).Web.Blt_mw = sdr.Item("Web_Blt_mw")
                            Case "Web_Blt_nw"
                                GJJPLANdata(recNum).Web.Blt_nw = sdr.Item("Web_Blt_nw")
                            Case "Web_KubiLen"
                                GJJPLANdata(recNum).Web.KubiLen = sdr.Item("Web_KubiLen")
                            Case "Web_pc"
                                GJJPLANdata(recNum).Web.Pc = sdr.Item("Web_pc")
                            Case "Web_pL"
                                GJJPLANdata(recNum).Web.pL = sdr.Item("Web_pL")
                            Case "Web_Aki"
                                GJJPLANdata(recNum).Web.Aki = sdr.Item("Web_Aki")
                            Case "Web_Aki0"
                                GJJPLANdata(recNum).Web.Aki0 = sdr.Item("Web_Aki0")
                            Case "Web_pl_Atu"
                                GJJPLANdata(recNum).Web.pl_Atu = sdr.Item("Web_pl_Atu")
                            Case "Web_pl_Wid"
                                GJJPLANdata(recNum).Web.pl_Wid = sdr.Item("Web_pl_Wid")
                            Case "Web_pl_Len"
                                GJJPLANdata(recNum).Web.pl_Len = sdr.Item("Web_pl_Len")
                            Case "CalFlag"
                                GJJPLANdata(recNum).CalFlag = sdr.Item("CalFlag")
                            Case "H97flag"
                                GJJPLANdata(recNum).H97Flag = sdr.Item("H97flag")
                            Case "MrituHosei"
                                GJJPLANdata(recNum).MrituHosei = sdr.Item("MrituHosei")
                            Case "AlfaJ"
                                GJJPLANdata(recNum).AlfaJ = sdr.Item("AlfaJ")
                            Case "Hantei"
                                GJJPLANdata(recNum).Hantei = sdr.Item("Hantei")
                            Case "ActiveFlag"
                                GJJPLANdata(recNum).ActiveFlag = sdr.Item("ActiveFlag")
                            Case "JGFugo"
                                ' JGFugo fills MemberName; a table without this column leaves
                                ' MemberName at its default.
                                GJJPLANdata(recNum).MemberName = sdr.Item("JGFugo")
                        End Select
                    End If
                Next k
                ' The slot advances only after all columns of the current row are copied.
                recNum = recNum + 1
            Loop
            ' The count said rows exist but none were read, so this is reported as 10000 rather
            ' than 0.
            If recNum < 2 Then
                RC = 10000
            End If
            sdr.Close()
        Catch SQLex As SQLiteException
            ' SQLite errors return the library's own code and leave _lastErrorMessage untouched.
            RC = SQLex.ErrorCode
        Catch ex As Exception
            ' Any other exception, including an index past the array bound, stores its message and
            ' returns 10000.
            _lastErrorMessage = ex.Message
            RC = 10000
        End Try

        ' Failure only clears _succeeded; a later successful call never sets it back.
        If RC <> 0 Then
            _succeeded = False
        End If

        ' The close runs after both Catch blocks, so with AutoAccess the connection is closed on
        ' error paths as well as on success.
        If AutoAccess Then Call Close()
        Return RC
    End Function
#End Region

    ''' <summary>
    ''' Builds and runs the GJJPLAN creation statement, then adds JGFugo and calls ClearTable. It
    ''' returns False only when an exception escapes the create or ClearTable.
    ''' </summary>
    Private Function CreateGjjplanTable() As Boolean
        Dim sqlstr As String
        Dim sts As Boolean = True

        ' IF NOT EXISTS lets this run against a database that already holds the table without
        ' raising an error. SQLite does not enforce the lengths in parentheses.
        sqlstr = "CREATE TABLE  IF NOT EXISTS GJJPLAN( "
        sqlstr = sqlstr & "ID INTEGER(4) Primary Key,"  '   ID
        sqlstr = sqlstr & "KaiName TEXT(4) ,"
        sqlstr = sqlstr & "Fugo TEXT(32) ,"
        sqlstr = sqlstr & "prnFlag INTEGER(1) ,"
        sqlstr = sqlstr & "lockFlag INTEGER(1) ,"
        sqlstr = sqlstr & "Shape_KEI TEXT(2) ,"
        sqlstr = sqlstr & "Shape_HH REAL ,"
        sqlstr = sqlstr & "Shape_BB REAL ,"
        sqlstr = sqlstr & "Shape_TW REAL ,"
        sqlstr = sqlstr & "Shape_TF REAL ,"
        sqlstr = sqlstr & "Shape_RR REAL ,"
        sqlstr = sqlstr & "Shape_MM INTEGER(3) ,"
        sqlstr = sqlstr & "Shape_BltMei TEXT(4) ,"
        sqlstr = sqlstr & "Mritu REAL ,"
        sqlstr = sqlstr & "SoeZai INTEGER(3) ,"
        sqlstr = sqlstr & "BltZai TEXT(8) ,"
        sqlstr = sqlstr & "Fran_Blt_nf INTEGER(2) ,"
        sqlstr = sqlstr & "Fran_Blt_mf INTEGER(2) ,"
        sqlstr = sqlstr & "Fran_KubiLen REAL ,"
        sqlstr = sqlstr & "Fran_g1 REAL ,"
        sqlstr = sqlstr & "Fran_g2 REAL ,"
        sqlstr = sqlstr & "Fran_PIT REAL ,"
        sqlstr = sqlstr & "Fran_Aki REAL ,"
        sqlstr = sqlstr & "Fran_chidori INTEGER ,"
        sqlstr = sqlstr & "Fran_pl_Atu1 REAL ,"
        sqlstr = sqlstr & "Fran_pl_Wid1 REAL ,"
        sqlstr = sqlstr & "Fran_pl_Len1 REAL ,"
        sqlstr = sqlstr & "Fran_pl_Atu2 REAL ,"
        sqlstr = sqlstr & "Fran_pl_Wid2 REAL ,"
        sqlstr = sqlstr & "Fran_pl_Len2 REAL ,"
        sqlstr = sqlstr & "Web_Blt_mw INTEGER(2) ,"
        sqlstr = sqlstr & "Web_Blt_nw INTEGER(2) ,"
        sqlstr = sqlstr & "Web_KubiLen REAL ,"
        sqlstr = sqlstr & "Web_pc INTEGER(2) ,"
        sqlstr = sqlstr & "Web_pL REAL ,"
        sqlstr = sqlstr & "Web_Aki REAL ,"
        sqlstr = sqlstr & "Web_Aki0 REAL ,"
        sqlstr = sqlstr & "Web_pl_Atu REAL ,"
        sqlstr = sqlstr & "Web_pl_Wid REAL ,"
        sqlstr = sqlstr & "Web_pl_Len REAL ,"
        ' SQLite has no boolean type, so CalFlag and Hantei declared boolean get NUMERIC affinity.
        sqlstr = sqlstr & "CalFlag boolean ,"
        sqlstr = sqlstr & "H97flag INTEGER ,"
        sqlstr = sqlstr & "MrituHosei REAL ,"
        sqlstr = sqlstr & "AlfaJ REAL ,"
        sqlstr = sqlstr & "Hantei boolean ,"
        sqlstr = sqlstr & "ActiveFlag INTEGER(1) ,"
        sqlstr = sqlstr & "JGFugo TEXT(32) )"
        Try
            _command.CommandText = sqlstr
            ' AddColumn and ClearTable run only when ExecuteNonQuery returns zero or more.
            If _command.ExecuteNonQuery() >= 0 Then
                Try
                    ' Any exception from AddColumn is swallowed, so ClearTable still runs whatever
                    ' happened to the JGFugo column.
                    Call AddColumn("GJJPLAN", "JGFugo", "Text(32)")
                Catch ex As Exception
                End Try
                ' ClearTable runs on every pass through this branch, even when the table already
                ' existed before this call.
                Call ClearTable("GJJPLAN")
            End If
        Catch ex As Exception
            ' An exception from the create statement or from ClearTable makes the method return
            ' False.
            sts = False
        End Try

        Return sts
    End Function
End Class
End Namespace
