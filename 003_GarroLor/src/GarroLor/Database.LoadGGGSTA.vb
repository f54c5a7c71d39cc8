' Reads rows of the GGGSTA table, or of another structure table such as BBBSTA, into a 1-based
' array of FileFormat.GGGSTAxStructure, mapping each non-null column by name onto the matching
' field or nested member. The single function works in one of two ways. It either builds a
' KIND-filtered SELECT from a mode number and sizes the array from a prior GetRecordNumber count,
' or it runs a caller-supplied query into a one-slot array. It shares the class's _command,
' AutoAccess, _succeeded and _lastErrorMessage state, and when AutoAccess is True it opens the
' connection on entry and closes it before each return. Records come back through the ByRef array,
' with an integer status as the return value.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Fills GGG starting at index 1 and returns a status: 0 on success, 10000 when no row is read
    ''' or a non-SQLite exception occurs, or the SQLiteException ErrorCode. Index 0 is never filled,
    ''' so on the counted path the number of records is UBound(GGG). An sSql exactly equal to
    ''' "SELECT * FROM " plus Tbl_Name selects the mode path; any other text is executed unchanged.
    ''' </summary>
    Private Function LoadStructures(mode As Integer, Tbl_Name As String, ByRef GGG() As FileFormat.GGGSTAxStructure, _
                               sSql As String) As Integer
        ' Holds the GetRecordNumber count first, then is reused as the 1-based write index while
        ' rows are read.
        Dim rowsNo As Integer
        Dim i As Integer, j As Integer
        ' Filter value for the KIND column; an empty string after the mode branch means no WHERE
        ' clause is appended.
        Dim sKIND As String = "GGG"
        ' Status returned at the end; stays 0 unless the read finds no row or an exception is
        ' caught.
        Dim kErr As Integer = 0
        ' Declared outside Try so Finally can close it; stays Nothing if ExecuteReader throws.
        Dim SQLdr As SQLiteDataReader = Nothing

        ' Resets the caller's array to a lone unused index 0, so an early return leaves no entries
        ' from a previous call.
        ReDim GGG(0)

        ' Opened here and closed before both returns below, so with AutoAccess the connection
        ' lives only for this call.
        If AutoAccess = True Then Open()

        ' The default text a caller passes for a full-table load, and also the base to which a
        ' mode filter is appended.
        Dim tSql As String = "SELECT * FROM " + Tbl_Name
        ' Only an exact string match takes the mode path; a trailing space or different casing
        ' sends the text to the custom-query branch instead.
        If sSql = tSql Then
            ' Mode 0 means no filter, and modes 1 to 4 filter KIND by a fixed literal, so no
            ' caller text reaches the WHERE clause; for example, mode 2 here gives WHERE
            ' KIND='CGG'.
            If Tbl_Name = "GGGSTA" Then
                If mode = 0 Then
                    sKIND = ""
                    sSql = ""
                    rowsNo = GetRecordNumber("GGGSTA", "")
                ElseIf mode = 1 Then
                    sKIND = "GGG"
                    sSql = " WHERE KIND='" + sKIND + "'"
                    rowsNo = GetRecordNumber("GGGSTA", sSql)
                ElseIf mode = 2 Then
                    sKIND = "CGG"
                    sSql = " WHERE KIND='" + sKIND + "'"
                    rowsNo = GetRecordNumber("GGGSTA", sSql)
                ElseIf mode = 3 Then
                    sKIND = "FGG"
                    sSql = " WHERE KIND='" + sKIND + "'"
                    rowsNo = GetRecordNumber("GGGSTA", sSql)
                ElseIf mode = 4 Then
                    sKIND = "CFG"
                    sSql = " WHERE KIND='" + sKIND + "'"
                    rowsNo = GetRecordNumber("GGGSTA", sSql)
                End If
            Else
                ' Any table name other than GGGSTA takes its row count from BBBSTA, using the
                ' B-series KIND values in the same mode order.
                If mode = 0 Then
                    sKIND = ""
                    sSql = ""
                    rowsNo = GetRecordNumber("BBBSTA", "")
                ElseIf mode = 1 Then
                    sKIND = "BBB"
                    sSql = " WHERE KIND='" + sKIND + "'"
                    rowsNo = GetRecordNumber("BBBSTA", sSql)
                ElseIf mode = 2 Then
                    sKIND = "CBB"
                    sSql = " WHERE KIND='" + sKIND + "'"
                    rowsNo = GetRecordNumber("BBBSTA", sSql)
                ElseIf mode = 3 Then
                    sKIND = "FBB"
                    sSql = " WHERE KIND='" + sKIND + "'"
                    rowsNo = GetRecordNumber("BBBSTA", sSql)
                ElseIf mode = 4 Then
                    sKIND = "CFB"
                    sSql = " WHERE KIND='" + sKIND + "'"
                    rowsNo = GetRecordNumber("BBBSTA", sSql)
                End If
            End If

            ' Also reached when mode is outside 0 to 4, since rowsNo then keeps its initial 0. The
            ' function returns 0 here, the same code as a successful load, with GGG holding only
            ' index 0.
            If rowsNo < 1 Then
                If kErr <> 0 Then _succeeded = False
                If AutoAccess = True Then Close()
                LoadStructures = 0
                Exit Function
            End If

            ' Sized so indices 1 to rowsNo hold records: a count of 3 gives GGG(0 to 3), and the
            ' loop below creates GGG(1) to GGG(3).
            ReDim GGG(rowsNo)

            ' Every slot from 1 gets a fresh instance before reading, so a column that is null or
            ' has no Case leaves that field at its value from New.
            For i = 1 To rowsNo
                GGG(i) = New FileFormat.GGGSTAxStructure
            Next

            ' Appends the mode's WHERE clause; for example, mode 1 on GGGSTA runs SELECT * FROM
            ' GGGSTA WHERE KIND='GGG', while mode 0 keeps the full-table query.
            If sKIND <> "" Then
                tSql = tSql + sSql
            End If
        Else
            ' A custom query gets one record slot at index 1. A second returned row would index
            ' past the array and end in the general handler with 10000.
            ReDim GGG(1)
            GGG(1) = New FileFormat.GGGSTAxStructure

            ' The caller's query text is executed as given.
            tSql = sSql
        End If

        Try
            ' _command is the class's shared command object, so each call overwrites its
            ' CommandText.
            _command.CommandText = tSql
            SQLdr = _command.ExecuteReader()

            ' The write index restarts at 1 on both paths, independent of the count taken earlier.
            rowsNo = 1

            While True
                ' The Boolean from Read is not used; the HasRows check just after it is what ends
                ' the loop.
                SQLdr.Read()

                If SQLdr.HasRows = False Then
                    Exit While
                End If

                ' Columns are matched by name rather than position, so column order in the table
                ' doesn't matter and columns without a Case are ignored.
                For j = 0 To SQLdr.FieldCount - 1
                    ' Null columns are skipped, leaving the field as it was after New.
                    If SQLdr.IsDBNull(j) = False Then
                        Select Case SQLdr.GetName(j)
                            Case "Bkai"
                                ' Block and segment numbers are taken only from GGGSTA rows; other
                                ' tables leave them untouched even if the column exists.
                                If Tbl_Name = "GGGSTA" Then 'AAA
                                    ' CInt rounds a .5 fraction to the nearest even integer, so a
                                    ' stored 2.5 becomes 2 and 3.5 becomes 4. Text that won't
                                    ' convert throws and is caught as a general exception.
                                    GGG(rowsNo).BlockNumber = CInt(SQLdr.Item("Bkai"))
                                End If

                            Case "Tkai"
                                If Tbl_Name = "GGGSTA" Then 'AAA
                                    GGG(rowsNo).SegmentNumber = CInt(SQLdr.Item("Tkai"))
                                End If

                            Case "Fugo"
                                GGG(rowsNo).Fugo = CStr(SQLdr.Item("Fugo"))

                            Case "KIND"
                                GGG(rowsNo).KIND = CStr(SQLdr.Item("KIND"))

                            Case "ST"
                                GGG(rowsNo).StageNumber = CInt(SQLdr.Item("ST"))

                            Case "TypeRC"
                                GGG(rowsNo).TypeRC = CStr(SQLdr.Item("TypeRC"))

                            Case "LBB"
                                GGG(rowsNo).LeftBottomWidth = CDbl(SQLdr.Item("LBB"))

                            Case "LDD"
                                GGG(rowsNo).LeftDeckDepth = CDbl(SQLdr.Item("LDD"))

                            Case "CBB"
                                GGG(rowsNo).CenterBottomWidth = CDbl(SQLdr.Item("CBB"))

                            Case "CDD"
                                GGG(rowsNo).CenterDeckDepth = CDbl(SQLdr.Item("CDD"))

                            Case "RBB"
                                GGG(rowsNo).RightBottomWidth = CDbl(SQLdr.Item("RBB"))

                            Case "RDD"
                                GGG(rowsNo).RightDeckDepth = CDbl(SQLdr.Item("RDD"))

                            Case "LLLRC"
                                GGG(rowsNo).LeftLengthRc = CDbl(SQLdr.Item("LLLRC"))

                            Case "RLLRC"
                                GGG(rowsNo).RightLengthRc = CDbl(SQLdr.Item("RLLRC"))

                            ' The LTEK, CTEK and RTEK groups map a column prefix to the nested
                            ' member of the same name; for example, LTEK_u1futo goes to
                            ' GGG(rowsNo).LTEK.u1futo.
                            Case "LTEK_FKEI"
                                GGG(rowsNo).LTEK.FKEI = CStr(SQLdr.Item("LTEK_FKEI"))

                            Case "LTEK_HKEI"
                                GGG(rowsNo).LTEK.HKEI = CStr(SQLdr.Item("LTEK_HKEI"))

                            Case "LTEK_u1futo"
                                GGG(rowsNo).LTEK.u1futo = CInt(SQLdr.Item("LTEK_u1futo"))

                            Case "LTEK_u1hoso"
                                GGG(rowsNo).LTEK.u1hoso = CInt(SQLdr.Item("LTEK_u1hoso"))

                            Case "LTEK_u2futo"
                                GGG(rowsNo).LTEK.u2futo = CInt(SQLdr.Item("LTEK_u2futo"))

                            Case "LTEK_u2hoso"
                                GGG(rowsNo).LTEK.u2hoso = CInt(SQLdr.Item("LTEK_u2hoso"))

                            Case "LTEK_u3futo"
                                GGG(rowsNo).LTEK.u3futo = CInt(SQLdr.Item("LTEK_u3futo"))

                            Case "LTEK_u3hoso"
                                GGG(rowsNo).LTEK.u3hoso = CInt(SQLdr.Item("LTEK_u3hoso"))

                            Case "LTEK_d1futo"
                                GGG(rowsNo).LTEK.d1futo = CInt(SQLdr.Item("LTEK_d1futo"))

                            Case "LTEK_d1hoso"
                                GGG(rowsNo).LTEK.d1hoso = CInt(SQLdr.Item("LTEK_d1hoso"))

                            Case "LTEK_d2futo"
                                GGG(rowsNo).LTEK.d2futo = CInt(SQLdr.Item("LTEK_d2futo"))

                            Case "LTEK_d2hoso"
                                GGG(rowsNo).LTEK.d2hoso = CInt(SQLdr.Item("LTEK_d2hoso"))

                            Case "LTEK_d3futo"
                                GGG(rowsNo).LTEK.d3futo = CInt(SQLdr.Item("LTEK_d3futo"))

                            Case "LTEK_d3hoso"
                                GGG(rowsNo).LTEK.d3hoso = CInt(SQLdr.Item("LTEK_d3hoso"))


                            Case "CTEK_FKEI"
                                GGG(rowsNo).CTEK.FKEI = CStr(SQLdr.Item("CTEK_FKEI"))

                            Case "CTEK_HKEI"
                                GGG(rowsNo).CTEK.HKEI = CStr(SQLdr.Item("CTEK_HKEI"))

                            Case "CTEK_u1futo"
                                GGG(rowsNo).CTEK.u1futo = CInt(SQLdr.Item("CTEK_u1futo"))

                            Case "CTEK_u1hoso"
                                GGG(rowsNo).CTEK.u1hoso = CInt(SQLdr.Item("CTEK_u1hoso"))

                            Case "CTEK_u2futo"
                                GGG(rowsNo).CTEK.u2futo = CInt(SQLdr.Item("CTEK_u2futo"))

                            Case "CTEK_u2hoso"
                                GGG(rowsNo).CTEK.u2hoso = CInt(SQLdr.Item("CTEK_u2hoso"))

                            Case "CTEK_u3futo"
                                GGG(rowsNo).CTEK.u3futo = CInt(SQLdr.Item("CTEK_u3futo"))

                            Case "CTEK_u3hoso"
                                GGG(rowsNo).CTEK.u3hoso = CInt(SQLdr.Item("CTEK_u3hoso"))

                            Case "CTEK_d1futo"
                                GGG(rowsNo).CTEK.d1futo = CInt(SQLdr.Item("CTEK_d1futo"))

                            Case "CTEK_d1hoso"
                                GGG(rowsNo).CTEK.d1hoso = CInt(SQLdr.Item("CTEK_d1hoso"))

                            Case "CTEK_d2futo"
                                GGG(rowsNo).CTEK.d2futo = CInt(SQLdr.Item("CTEK_d2futo"))

                            Case "CTEK_d2hoso"
                                GGG(rowsNo).CTEK.d2hoso = CInt(SQLdr.Item("CTEK_d2hoso"))

                            Case "CTEK_d3futo"
                                GGG(rowsNo).CTEK.d3futo = CInt(SQLdr.Item("CTEK_d3futo"))

                            Case "CTEK_d3hoso"
                                GGG(rowsNo).CTEK.d3hoso = CInt(SQLdr.Item("CTEK_d3hoso"))


                            Case "RTEK_FKEI"
                                GGG(rowsNo).RTEK.FKEI = CStr(SQLdr.Item("RTEK_FKEI"))

                            Case "RTEK_HKEI"
                                GGG(rowsNo).RTEK.HKEI = CStr(SQLdr.Item("RTEK_HKEI"))

                            Case "RTEK_u1futo"
                                GGG(rowsNo).RTEK.u1futo = CInt(SQLdr.Item("RTEK_u1futo"))

                            Case "RTEK_u1hoso"
                                GGG(rowsNo).RTEK.u1hoso = CInt(SQLdr.Item("RTEK_u1hoso"))

                            Case "RTEK_u2futo"
                                GGG(rowsNo).RTEK.u2futo = CInt(SQLdr.Item("RTEK_u2futo"))

                            Case "RTEK_u2hoso"
                                GGG(rowsNo).RTEK.u2hoso = CInt(SQLdr.Item("RTEK_u2hoso"))

                            Case "RTEK_u3futo"
                                GGG(rowsNo).RTEK.u3futo = CInt(SQLdr.Item("RTEK_u3futo"))

                            Case "RTEK_u3hoso"
                                GGG(rowsNo).RTEK.u3hoso = CInt(SQLdr.Item("RTEK_u3hoso"))

                            Case "RTEK_d1futo"
                                GGG(rowsNo).RTEK.d1futo = CInt(SQLdr.Item("RTEK_d1futo"))

                            Case "RTEK_d1hoso"
                                GGG(rowsNo).RTEK.d1hoso = CInt(SQLdr.Item("RTEK_d1hoso"))

                            Case "RTEK_d2futo"
                                GGG(rowsNo).RTEK.d2futo = CInt(SQLdr.Item("RTEK_d2futo"))

                            Case "RTEK_d2hoso"
                                GGG(rowsNo).RTEK.d2hoso = CInt(SQLdr.Item("RTEK_d2hoso"))

                            Case "RTEK_d3futo"
                                GGG(rowsNo).RTEK.d3futo = CInt(SQLdr.Item("RTEK_d3futo"))

                            Case "RTEK_d3hoso"
                                GGG(rowsNo).RTEK.d3hoso = CInt(SQLdr.Item("RTEK_d3hoso"))

                            ' Stiffener prefixes map to differently named members: LSTP goes to
                            ' LeftStiffener and RSTP to RightStiffener, while CSTP keeps the name
                            ' CSTP.
                            Case "LSTP_KEI"
                                GGG(rowsNo).LeftStiffener.KEI = CStr(SQLdr.Item("LSTP_KEI"))

                            Case "LSTP_NUM"
                                GGG(rowsNo).LeftStiffener.NUM = CInt(SQLdr.Item("LSTP_NUM"))

                            Case "LSTP_TYPS"
                                GGG(rowsNo).LeftStiffener.TYPS = CStr(SQLdr.Item("LSTP_TYPS"))

                            Case "LSTP_PIT"
                                GGG(rowsNo).LeftStiffener.PIT = CDbl(SQLdr.Item("LSTP_PIT"))

                            Case "CSTP_KEI"
                                GGG(rowsNo).CSTP.KEI = CStr(SQLdr.Item("CSTP_KEI"))

                            Case "CSTP_NUM"
                                GGG(rowsNo).CSTP.NUM = CInt(SQLdr.Item("CSTP_NUM"))

                            Case "CSTP_TYPS"
                                GGG(rowsNo).CSTP.TYPS = CStr(SQLdr.Item("CSTP_TYPS"))

                            Case "CSTP_PIT"
                                GGG(rowsNo).CSTP.PIT = CDbl(SQLdr.Item("CSTP_PIT"))

                            Case "RSTP_KEI"
                                GGG(rowsNo).RightStiffener.KEI = CStr(SQLdr.Item("RSTP_KEI"))

                            Case "RSTP_NUM"
                                GGG(rowsNo).RightStiffener.NUM = CInt(SQLdr.Item("RSTP_NUM"))

                            Case "RSTP_TYPS"
                                GGG(rowsNo).RightStiffener.TYPS = CStr(SQLdr.Item("RSTP_TYPS"))

                            Case "RSTP_PIT"
                                GGG(rowsNo).RightStiffener.PIT = CDbl(SQLdr.Item("RSTP_PIT"))

                            Case "HARD"
                                GGG(rowsNo).HARD = CInt(SQLdr.Item("HARD"))

                            Case "HARK"
                                GGG(rowsNo).HARK = CStr(SQLdr.Item("HARK"))

                            Case "STRS"
                                GGG(rowsNo).StiffenerCount = CInt(SQLdr.Item("STRS"))

                            Case "SCUTOFF"
                                GGG(rowsNo).SCUTOFF = CDbl(SQLdr.Item("SCUTOFF"))

                            Case "ECUTOFF"
                                GGG(rowsNo).ECUTOFF = CDbl(SQLdr.Item("ECUTOFF"))

                            Case "TypeS"
                                GGG(rowsNo).TypeS = CStr(SQLdr.Item("TypeS"))


                            ' Shape columns split at the underscore: the part before it names the
                            ' member (LShape, CShape, RShape) and the part after it names that
                            ' member's field.
                            Case "LShape_KEI"
                                GGG(rowsNo).LShape.KEI = CStr(SQLdr.Item("LShape_KEI"))

                            Case "LShape_HH"
                                GGG(rowsNo).LShape.HH = CDbl(SQLdr.Item("LShape_HH"))

                            Case "LShape_BB"
                                GGG(rowsNo).LShape.BB = CDbl(SQLdr.Item("LShape_BB"))

                            Case "LShape_TW"
                                GGG(rowsNo).LShape.TW = CDbl(SQLdr.Item("LShape_TW"))

                            Case "LShape_TF"
                                GGG(rowsNo).LShape.TF = CDbl(SQLdr.Item("LShape_TF"))

                            Case "LShape_RR"
                                GGG(rowsNo).LShape.RR = CDbl(SQLdr.Item("LShape_RR"))

                            Case "LShape_MM"
                                GGG(rowsNo).LShape.MM = CInt(SQLdr.Item("LShape_MM"))


                            Case "CShape_KEI"
                                GGG(rowsNo).CShape.KEI = CStr(SQLdr.Item("CShape_KEI"))

                            Case "CShape_HH"
                                GGG(rowsNo).CShape.HH = CDbl(SQLdr.Item("CShape_HH"))

                            Case "CShape_BB"
                                GGG(rowsNo).CShape.BB = CDbl(SQLdr.Item("CShape_BB"))

                            Case "CShape_TW"
                                GGG(rowsNo).CShape.TW = CDbl(SQLdr.Item("CShape_TW"))

                            Case "CShape_TF"
                                GGG(rowsNo).CShape.TF = CDbl(SQLdr.Item("CShape_TF"))

                            Case "CShape_RR"
                                GGG(rowsNo).CShape.RR = CDbl(SQLdr.Item("CShape_RR"))

                            Case "CShape_MM"
                                GGG(rowsNo).CShape.MM = CInt(SQLdr.Item("CShape_MM"))


                            Case "RShape_KEI"
                                GGG(rowsNo).RShape.KEI = CStr(SQLdr.Item("RShape_KEI"))

                            Case "RShape_HH"
                                GGG(rowsNo).RShape.HH = CDbl(SQLdr.Item("RShape_HH"))

                            Case "RShape_BB"
                                GGG(rowsNo).RShape.BB = CDbl(SQLdr.Item("RShape_BB"))

                            Case "RShape_TW"
                                GGG(rowsNo).RShape.TW = CDbl(SQLdr.Item("RShape_TW"))

                            Case "RShape_TF"
                                GGG(rowsNo).RShape.TF = CDbl(SQLdr.Item("RShape_TF"))

                            Case "RShape_RR"
                                GGG(rowsNo).RShape.RR = CDbl(SQLdr.Item("RShape_RR"))

                            Case "RShape_MM"
                                GGG(rowsNo).RShape.MM = CInt(SQLdr.Item("RShape_MM"))

                            Case "LLLS"
                                GGG(rowsNo).LeftLengthS = CDbl(SQLdr.Item("LLLS"))

                            Case "RLLS"
                                GGG(rowsNo).RightLengthS = CDbl(SQLdr.Item("RLLS"))

                            ' The Kbr columns fill LeftBracing, CenterBracing and RightBracing,
                            ' keeping e1 and e2 as field names.
                            Case "LKbr_e1"
                                GGG(rowsNo).LeftBracing.e1 = CDbl(SQLdr.Item("LKbr_e1"))

                            Case "LKbr_e2"
                                GGG(rowsNo).LeftBracing.e2 = CDbl(SQLdr.Item("LKbr_e2"))

                            Case "CKbr_e1"
                                GGG(rowsNo).CenterBracing.e1 = CDbl(SQLdr.Item("CKbr_e1"))

                            Case "CKbr_e2"
                                GGG(rowsNo).CenterBracing.e2 = CDbl(SQLdr.Item("CKbr_e2"))

                            Case "RKbr_e1"
                                GGG(rowsNo).RightBracing.e1 = CDbl(SQLdr.Item("RKbr_e1"))

                            Case "RKbr_e2"
                                GGG(rowsNo).RightBracing.e2 = CDbl(SQLdr.Item("RKbr_e2"))

                            Case "ActiveFlag"
                                GGG(rowsNo).ActiveFlag = CInt(SQLdr.Item("ActiveFlag"))

                            ' SRot is read only for tables other than GGGSTA, the opposite of Bkai
                            ' and Tkai.
                            Case "SRot"
                                If Tbl_Name <> "GGGSTA" Then 'AAA
                                    GGG(rowsNo).SRot = CDbl(SQLdr.Item("SRot"))
                                End If

                            Case "JGFugo"
                                ' JGFugo needs both the GGGSTA table and the ColGirJointSTA
                                ' development flag; with the flag off, JointGroupMark keeps its
                                ' value from New.
                                If Tbl_Name = "GGGSTA" Then 'AAA
                                    If BasicTool.DevelopmentFlag.ColGirJointSTA = True Then
                                        GGG(rowsNo).JointGroupMark = CStr(SQLdr.Item("JGFugo"))
                                    End If
                                End If

                            Case "JBFugo"
                                ' JBFugo is the counterpart for tables other than GGGSTA, gated by
                                ' the BeamConSpecSTA flag instead.
                                If Tbl_Name <> "GGGSTA" Then
                                    If BasicTool.DevelopmentFlag.BeamConSpecSTA = True Then '2024/1/24
                                        GGG(rowsNo).JointBoltMark = CStr(SQLdr.Item("JBFugo"))
                                    End If

                                End If

                        End Select
                    End If
                Next j

                ' Advances once per row read, so after 3 rows it stands at 4.
                rowsNo = rowsNo + 1
            End While

            ' A value of 1 means no row was read, which is reported as 10000 even when the mode
            ' path already saw a nonzero count.
            If rowsNo < 2 Then
                kErr = 10000
            End If

            ' Closes the reader on the normal path; Finally below covers the exception paths.
            SQLdr.Close()

        Catch oExcept4 As SQLiteException
            ' SQLite errors return the engine's error code as the status; _lastErrorMessage is not
            ' updated in this branch.
            kErr = oExcept4.ErrorCode

        Catch oExcept3 As Exception
            ' Other exceptions, such as a failed conversion or an index past the array, store
            ' their message and return 10000.
            _lastErrorMessage = oExcept3.Message
            kErr = 10000

        Finally
            ' Runs on every path, including after a caught exception, so the reader is closed
            ' before the connection is closed below.
            If SQLdr IsNot Nothing Then SQLdr.Close()

        End Try

        ' This function only ever sets _succeeded to False, never to True.
        If kErr <> 0 Then _succeeded = False
        If AutoAccess = True Then Close()

        ' A nonzero status doesn't clear GGG, so records written before a failure stay in the
        ' array.
        LoadStructures = kErr
    End Function

End Class
End Namespace
