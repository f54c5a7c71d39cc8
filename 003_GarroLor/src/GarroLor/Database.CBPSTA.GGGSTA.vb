Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database


    ''' <summary>
    ''' Loads every CBPSTA row into rdata as 1-based entries (slot 0 is unused) and returns 0 on
    ''' success or on an empty table. Otherwise it returns the SQLite error code, or 10000 when a
    ''' row was expected but none was copied or a non-SQLite exception occurred.
    ''' </summary>
    Public Function ReadCBPSTA(ByRef rdata() As FileFormat.CBPSTAxStructure) As Integer
        Dim ErrNo As Integer = 0

        ' An empty table leaves the caller with this one-element array, upper bound 0, so callers
        ' can treat UBound(rdata) as the record count.
        ReDim rdata(0)
        ' When AutoAccess is set, the connection is opened here and closed again on each of the
        ' two return paths below.
        If AutoAccess Then Open()

        Dim nR As Integer
        ' The record count sizes the array before any row is read, so the reader loop writes into
        ' slots that already exist.
        nR = GetRecordNumber("CBPSTA", "")

        ' Zero rows is not an error; the function returns 0 with rdata still holding only slot 0.
        If nR < 1 Then
            If AutoAccess Then Close()
            ReadCBPSTA = 0
            Exit Function
        End If

        Dim i As Integer
        ' Bounds are 0..nR. With 3 rows the array has 4 elements and rows go into indices 1, 2 and
        ' 3.
        ReDim rdata(nR)
        ' Only elements 1..nR are initialized with New; element 0 is left at its default.
        For i = 1 To nR
            rdata(i) = New FileFormat.CBPSTAxStructure
        Next

        Dim sqlcmd As String
        sqlcmd = "SELECT * FROM CBPSTA"

        Try
            _command.CommandText = sqlcmd

            Dim sqlr As SQLiteDataReader
            sqlr = _command.ExecuteReader()
            ' nR now serves as the write index for the next row, starting at 1 to match the
            ' 1-based layout.
            nR = 1
            Do While True
                sqlr.Read()
                If sqlr.HasRows = False Then Exit Do
                Dim j As Integer
                ' Columns are matched by name rather than position, so the order of columns in the
                ' table does not matter. A NULL column is skipped, and its field keeps the value
                ' it was given when the element was created.
                For j = 0 To sqlr.FieldCount - 1
                    If sqlr.IsDBNull(j) = False Then
                        Dim Seek As String
                        Seek = sqlr.GetName(j)
                        ' BPL-prefixed columns fill the nested Plate and ANK-prefixed columns fill
                        ' the nested Bolt. ID and any unlisted column are ignored. Each assignment
                        ' converts the Object returned by the reader to the field's type
                        ' implicitly.
                        Select Case Seek
                            Case "Kai"
                                rdata(nR).Kai = sqlr("Kai")
                            Case "Fugo"
                                rdata(nR).Fugo = sqlr("Fugo")
                            Case "ProductName"
                                rdata(nR).ProductName = sqlr("ProductName")
                            Case "ModelName"
                                rdata(nR).ModelName = sqlr("ModelName")
                            Case "LV"
                                rdata(nR).LV = sqlr("LV")
                            Case "Pat"
                                rdata(nR).Pat = sqlr("Pat")
                            Case "BPLType"
                                rdata(nR).Plate.Type = sqlr("BPLType")
                            Case "BPLBx"
                                rdata(nR).Plate.Bx = sqlr("BPLBx")
                            Case "BPLBy"
                                rdata(nR).Plate.By = sqlr("BPLBy")
                            Case "BPLTT"
                                rdata(nR).Plate.TT = sqlr("BPLTT")
                            Case "BPLdx"
                                rdata(nR).Plate.dx = sqlr("BPLdx")
                            Case "BPLdy"
                                rdata(nR).Plate.dy = sqlr("BPLdy")
                            Case "BPLex"
                                rdata(nR).Plate.ex = sqlr("BPLex")
                            Case "BPLey"
                                rdata(nR).Plate.ey = sqlr("BPLey")
                            Case "BPLMM"
                                rdata(nR).Plate.MM = sqlr("BPLMM")
                            Case "ANKex1"
                                rdata(nR).Bolt.ex1 = sqlr("ANKex1")
                            Case "ANKex2"
                                rdata(nR).Bolt.ex2 = sqlr("ANKex2")
                            Case "ANKex3"
                                rdata(nR).Bolt.ex3 = sqlr("ANKex3")
                            Case "ANKey1"
                                rdata(nR).Bolt.ey1 = sqlr("ANKey1")
                            Case "ANKey2"
                                rdata(nR).Bolt.ey2 = sqlr("ANKey2")
                            Case "ANKey3"
                                rdata(nR).Bolt.ey3 = sqlr("ANKey3")
                            Case "ANKAB"
                                rdata(nR).Bolt.AB = sqlr("ANKAB")
                            Case "ANKLL"
                                rdata(nR).Bolt.LL = sqlr("ANKLL")
                            Case "ANKLT"
                                rdata(nR).Bolt.LT = sqlr("ANKLT")
                            Case "ANKMM"
                                rdata(nR).Bolt.MM = sqlr("ANKMM")
                            Case "ActiveFlag"
                                rdata(nR).ActiveFlag = sqlr("ActiveFlag")
                        End Select
                    End If
                Next
                ' After a row is copied, nR points one past the last filled slot. Once the loop
                ' ends, nR - 1 is the number of rows read.
                nR += 1
            Loop
            ' nR still at 1 means the count said rows existed but none were copied, so the generic
            ' error code is returned.
            If nR < 2 Then
                ErrNo = 10000
            End If
            sqlr.Close()
        Catch ex As SQLiteException
            ErrNo = ex.ErrorCode
        Catch ex As Exception
            ' Any other failure records its message and maps to 10000, the same code used when no
            ' row was read.
            _lastErrorMessage = ex.Message
            ErrNo = 10000
        End Try
        ' Any nonzero ErrNo counts as True here and clears _succeeded. This method never sets it
        ' back to True.
        If ErrNo Then _succeeded = False
        If AutoAccess Then Close()

        ReadCBPSTA = ErrNo
    End Function

    ''' <summary>
    ''' Issues CREATE TABLE IF NOT EXISTS for CBPSTA and returns False only when executing or
    ''' clearing throws. The exception detail is discarded.
    ''' </summary>
    Private Function CreateCbpstaTable() As Boolean
        CreateCbpstaTable = True

        Dim sqlcmd As String

        sqlcmd = "CREATE TABLE  IF NOT EXISTS CBPSTA( "
        ' SQLite does not enforce the sizes written in parentheses; only the type name sets each
        ' column's affinity.
        sqlcmd &= "ID INTEGER(4) Primary Key,"
        sqlcmd &= "Kai INTEGER(3) ,"
        sqlcmd &= "Fugo TEXT(32) ,"
        sqlcmd &= "ProductName TEXT(30) ,"
        sqlcmd &= "ModelName TEXT(60) ,"
        sqlcmd &= "LV REAL ,"
        sqlcmd &= "Pat TEXT(2) ,"
        sqlcmd &= "BPLType TEXT(2) ,"
        sqlcmd &= "BPLBx Real ,"
        sqlcmd &= "BPLBy Real ,"
        sqlcmd &= "BPLTT Real ,"
        sqlcmd &= "BPLdx Real ,"
        sqlcmd &= "BPLdy Real ,"
        sqlcmd &= "BPLex Real ,"
        sqlcmd &= "BPLey Real ,"
        sqlcmd &= "BPLMM TEXT(30) ,"
        sqlcmd &= "ANKex1 Real ,"
        sqlcmd &= "ANKex2 Real ,"
        sqlcmd &= "ANKex3 Real ,"
        sqlcmd &= "ANKey1 Real ,"
        sqlcmd &= "ANKey2 Real ,"
        sqlcmd &= "ANKey3 Real ,"
        sqlcmd &= "ANKAB TEXT(5) ,"
        sqlcmd &= "ANKLL Real ,"
        sqlcmd &= "ANKLT Real ,"
        sqlcmd &= "ANKMM TEXT(20) ,"
        sqlcmd &= "ActiveFlag INTEGER(1) )"

        Try
            _command.CommandText = sqlcmd
            ' The table is cleared only when ExecuteNonQuery reports a negative value.
            ' CreateFccstaTable and CreateTable instead clear on a result of zero or more.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("")
            End If
        Catch ex As Exception
            CreateCbpstaTable = False
        End Try
    End Function

    ''' <summary>
    ''' When HistoryFlag is set, the history copy is written before the insert and regardless of its
    ''' outcome. The return value is InsertStructures' result alone, with Flag passed through
    ''' unchanged.
    ''' </summary>
    Public Function WriteGGGSTA(Flag As Integer, wdata() As FileFormat.GGGSTAxStructure, Optional HistoryFlag As Boolean = False) As Integer
        If HistoryFlag Then
            SaveStructuresWithHistory("GGGSTA", wdata)
        End If
        Return InsertStructures(Flag, "GGGSTA", wdata)
    End Function

    ''' <summary>
    ''' The default whereinfo is a complete SELECT statement, not just a WHERE clause, and it is
    ''' handed to LoadStructures as is.
    ''' </summary>
    Public Function ReadGGGSTA(Flag As Integer, ByRef rdata() As FileFormat.GGGSTAxStructure, Optional whereinfo As String = "SELECT * FROM GGGSTA") As Integer
        Return LoadStructures(Flag, "GGGSTA", rdata, whereinfo)
    End Function

    ''' <summary>
    ''' BBBSTA reuses the GGGSTA structure type even though its table layout differs: it has no
    ''' Bkai/Tkai and adds SRot and, optionally, JBFugo.
    ''' </summary>
    Public Function WriteBBBSTA(Flag As Integer, wdata() As FileFormat.GGGSTAxStructure) As Integer
        Return InsertStructures(Flag, "BBBSTA", wdata)
    End Function

    Public Function ReadBBBSTA(Flag As Integer, ByRef rdata() As FileFormat.GGGSTAxStructure, Optional whereinfo As String = "SELECT * FROM BBBSTA") As Integer
        Return LoadStructures(Flag, "BBBSTA", rdata, whereinfo)
    End Function

    ''' <summary>
    ''' Builds one schema for GGGSTA and another for every other name, keyed by (ID, KIND) so an ID
    ''' may repeat once per KIND. After creation it either empties the table or deletes only the
    ''' rows of one KIND.
    ''' </summary>
    Private Function CreateStructureTable(tname As String, Kind As String) As Boolean
        CreateStructureTable = True

        Dim sqlcmd As String
        ' tname goes into the statement unquoted, so it must be a plain table name.
        sqlcmd = "CREATE TABLE  IF NOT EXISTS " & tname & "( "
        sqlcmd &= "ID INTEGER(4),"
        ' Only GGGSTA gets the Bkai and Tkai columns, placed right after ID.
        If tname = "GGGSTA" Then
            sqlcmd &= "Bkai INTEGER(3) ,"
            sqlcmd &= "Tkai INTEGER(3) ,"
        End If
        sqlcmd &= "Fugo TEXT(32) ,"
        sqlcmd &= "ST INTEGER(1) ,"
        sqlcmd &= "KIND TEXT(3) ,"
        sqlcmd &= "TypeRC TEXT(1) ,"
        sqlcmd &= "LBB REAL ,"
        sqlcmd &= "LDD REAL ,"
        sqlcmd &= "CBB REAL ,"
        sqlcmd &= "CDD REAL ,"
        sqlcmd &= "RBB REAL ,"
        sqlcmd &= "RDD REAL ,"
        sqlcmd &= "LLLRC REAL ,"
        sqlcmd &= "RLLRC REAL ,"
        sqlcmd &= "LTEK_FKEI TEXT(3) ,"
        sqlcmd &= "LTEK_HKEI TEXT(3) ,"
        sqlcmd &= "LTEK_u1futo INTEGER(4) ,"
        sqlcmd &= "LTEK_u1hoso INTEGER(4) ,"
        sqlcmd &= "LTEK_u2futo INTEGER(4) ,"
        sqlcmd &= "LTEK_u2hoso INTEGER(4) ,"
        sqlcmd &= "LTEK_u3futo INTEGER(4) ,"
        sqlcmd &= "LTEK_u3hoso INTEGER(4) ,"
        sqlcmd &= "LTEK_d1futo INTEGER(4) ,"
        sqlcmd &= "LTEK_d1hoso INTEGER(4) ,"
        sqlcmd &= "LTEK_d2futo INTEGER(4) ,"
        sqlcmd &= "LTEK_d2hoso INTEGER(4) ,"
        sqlcmd &= "LTEK_d3futo INTEGER(4) ,"
        sqlcmd &= "LTEK_d3hoso INTEGER(4) ,"
        sqlcmd &= "CTEK_FKEI TEXT(3) ,"
        sqlcmd &= "CTEK_HKEI TEXT(3) ,"
        sqlcmd &= "CTEK_u1futo INTEGER(4) ,"
        sqlcmd &= "CTEK_u1hoso INTEGER(4) ,"
        sqlcmd &= "CTEK_u2futo INTEGER(4) ,"
        sqlcmd &= "CTEK_u2hoso INTEGER(4) ,"
        sqlcmd &= "CTEK_u3futo INTEGER(4) ,"
        sqlcmd &= "CTEK_u3hoso INTEGER(4) ,"
        sqlcmd &= "CTEK_d1futo INTEGER(4) ,"
        sqlcmd &= "CTEK_d1hoso INTEGER(4) ,"
        sqlcmd &= "CTEK_d2futo INTEGER(4) ,"
        sqlcmd &= "CTEK_d2hoso INTEGER(4) ,"
        sqlcmd &= "CTEK_d3futo INTEGER(4) ,"
        sqlcmd &= "CTEK_d3hoso INTEGER(4) ,"
        sqlcmd &= "RTEK_FKEI TEXT(3) ,"
        sqlcmd &= "RTEK_HKEI TEXT(3) ,"
        sqlcmd &= "RTEK_u1futo INTEGER(4) ,"
        sqlcmd &= "RTEK_u1hoso INTEGER(4) ,"
        sqlcmd &= "RTEK_u2futo INTEGER(4) ,"
        sqlcmd &= "RTEK_u2hoso INTEGER(4) ,"
        sqlcmd &= "RTEK_u3futo INTEGER(4) ,"
        sqlcmd &= "RTEK_u3hoso INTEGER(4) ,"
        sqlcmd &= "RTEK_d1futo INTEGER(4) ,"
        sqlcmd &= "RTEK_d1hoso INTEGER(4) ,"
        sqlcmd &= "RTEK_d2futo INTEGER(4) ,"
        sqlcmd &= "RTEK_d2hoso INTEGER(4) ,"
        sqlcmd &= "RTEK_d3futo INTEGER(4) ,"
        sqlcmd &= "RTEK_d3hoso INTEGER(4) ,"
        sqlcmd &= "LSTP_KEI TEXT(10) ,"
        sqlcmd &= "LSTP_NUM INTEGER(4) ,"
        sqlcmd &= "LSTP_TYPS TEXT(1) ,"
        sqlcmd &= "LSTP_PIT REAL ,"
        sqlcmd &= "CSTP_KEI TEXT(10) ,"
        sqlcmd &= "CSTP_NUM INTEGER(4) ,"
        sqlcmd &= "CSTP_TYPS TEXT(1) ,"
        sqlcmd &= "CSTP_PIT REAL ,"
        sqlcmd &= "RSTP_KEI TEXT(10) ,"
        sqlcmd &= "RSTP_NUM INTEGER(4) ,"
        sqlcmd &= "RSTP_TYPS TEXT(1) ,"
        sqlcmd &= "RSTP_PIT REAL ,"
        sqlcmd &= "HARD INTEGER(4) ,"
        sqlcmd &= "HARK TEXT(3) ,"
        sqlcmd &= "STRS INTEGER(4) ,"
        sqlcmd &= "SCUTOFF REAL ,"
        sqlcmd &= "ECUTOFF REAL ,"
        sqlcmd &= "TypeS TEXT(1) ,"
        sqlcmd &= "LShape_KEI TEXT(2) ,"
        sqlcmd &= "LShape_HH REAL ,"
        sqlcmd &= "LShape_BB REAL ,"
        sqlcmd &= "LShape_TW REAL ,"
        sqlcmd &= "LShape_TF REAL ,"
        sqlcmd &= "LShape_RR REAL ,"
        sqlcmd &= "LShape_MM INTEGER(3) ,"
        sqlcmd &= "CShape_KEI TEXT(2) ,"
        sqlcmd &= "CShape_HH REAL ,"
        sqlcmd &= "CShape_BB REAL ,"
        sqlcmd &= "CShape_TW REAL ,"
        sqlcmd &= "CShape_TF REAL ,"
        sqlcmd &= "CShape_RR REAL ,"
        sqlcmd &= "CShape_MM INTEGER(3) ,"
        sqlcmd &= "RShape_KEI TEXT(2) ,"
        sqlcmd &= "RShape_HH REAL ,"
        sqlcmd &= "RShape_BB REAL ,"
        sqlcmd &= "RShape_TW REAL ,"
        sqlcmd &= "RShape_TF REAL ,"
        sqlcmd &= "RShape_RR REAL ,"
        sqlcmd &= "RShape_MM INTEGER(3) ,"
        sqlcmd &= "LLLS REAL ,"
        sqlcmd &= "RLLS REAL ,"
        sqlcmd &= "LKbr_e1 REAL ,"
        sqlcmd &= "LKbr_e2 REAL ,"
        sqlcmd &= "CKbr_e1 REAL ,"
        sqlcmd &= "CKbr_e2 REAL ,"
        sqlcmd &= "RKbr_e1 REAL ,"
        sqlcmd &= "RKbr_e2 REAL ,"
        ' ActiveFlag ends with a comma, so exactly one of the branches below must add the PRIMARY
        ' KEY clause and the closing parenthesis.
        sqlcmd &= "ActiveFlag INTEGER(1),"
        If tname <> "GGGSTA" Then
            sqlcmd &= "SRot REAL,"
            ' For non-GGGSTA tables, JBFugo is part of a freshly created table only when
            ' BeamConSpecSTA is set.
            If BasicTool.DevelopmentFlag.BeamConSpecSTA Then
                sqlcmd &= "JBFugo TEXT(32),"
                sqlcmd &= "Primary Key(ID,KIND))"
            Else
                sqlcmd &= "Primary Key(ID,KIND))"
            End If
        End If
        If tname = "GGGSTA" Then
            ' For GGGSTA, JGFugo is part of a freshly created table only when ColGirJointSTA is
            ' set.
            If BasicTool.DevelopmentFlag.ColGirJointSTA Then
                sqlcmd &= "JGFugo TEXT(32),"
                sqlcmd &= "Primary Key(ID,KIND))"
            Else
                sqlcmd &= "Primary Key(ID,KIND))"
            End If
        End If

        Try
            _command.CommandText = sqlcmd
            ' A negative result leads to adding the newer columns to an existing table and then
            ' clearing rows. Each AddColumn failure is swallowed, so the clearing step below still
            ' runs.
            If _command.ExecuteNonQuery() < 0 Then

                If tname = "GGGSTA" Then
                    If BasicTool.DevelopmentFlag.ColGirJointSTA Then
                        Try
                            ' Any exception from adding JGFugo is ignored and GGGSTA keeps its
                            ' current columns.
                            AddColumn(tname, "JGFugo", "Text(32)")
                        Catch ex As Exception
                        End Try
                    End If
                Else
                    Try
                        ' If SRot cannot be added, the jump to Alter skips the JBFugo attempt as
                        ' well.
                        AddColumn(tname, "SRot", "Real")
                    Catch ex As Exception
                        GoTo Alter
                    End Try
                    ' In the existing-table path, JBFugo is added when ColGirJointSTA is set.
                    If BasicTool.DevelopmentFlag.ColGirJointSTA Then
                        Try
                            AddColumn(tname, "JBFugo", "Text(32)")
                        Catch ex As Exception
                        End Try
                    End If
Alter:
                End If

                ' An empty Kind clears the whole table; otherwise only rows whose KIND equals Kind
                ' are removed.
                If Kind = "" Then
                    ClearTable(tname)
                Else
                    ' Single quotes are doubled to form a valid SQL string literal: Kind A'B
                    ' becomes the condition KIND = 'A''B'.
                    Dim wsql As String = "KIND = '" & Kind.Replace("'", "''") & "'"
                    DeleteRows(tname, wsql)
                End If
            End If
        Catch ex As Exception
            ' An exception from CREATE, ClearTable or DeleteRows returns False without recording
            ' the error.
            CreateStructureTable = False
        End Try
    End Function

End Class
End Namespace
