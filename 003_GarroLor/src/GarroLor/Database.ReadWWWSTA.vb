' Loads rows of the WWWSTA table from the SQLite connection held by Database into a 1-based array
' of WWWSTAxStructure, optionally filtered by KIND. It first counts the matching rows with
' GetRecordNumber to size the array, then runs a SELECT and copies each non-null column into the
' element at a moving cursor, with Flag choosing which column names are mapped. When AutoAccess is
' set it opens the connection before counting, and both the early return and the normal end call
' Close. Failures come back as the return value rather than as exceptions, and they also clear the
' shared _succeeded flag. Option Strict Off lets the Object values read from the reader be
' assigned to typed fields with implicit conversion.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database
    ''' <summary>
    ''' WWWSTAテーブルからデータを読み込む
    ''' </summary>
    ''' <param name="Flag">0:すべて、1:WWWデータのみ、2:OWWデータのみ</param>
    ''' <param name="rdata">読み込みデータの返却先</param>
    ''' <returns>エラー番号</returns>
    Public Function ReadWWWSTA(ByVal Flag As Integer, ByRef rdata() As FileFormat.WWWSTAxStructure) As Integer

        ' Holds the row count from GetRecordNumber, then is reused as the 1-based write cursor, so
        ' after the loop it equals rows read plus one.
        Dim MaxWAC As Integer
        ' sKIND only feeds sWhere; sWhere stays empty for Flag 0 and for any unrecognised Flag, so
        ' those cases read the whole table.
        Dim sKIND As String = "", sSQL As String, sWhere As String = ""
        Dim i As Integer
        ' Starts as Nothing so the Finally block can tell whether ExecuteReader ever produced a
        ' reader.
        Dim rc As SQLiteDataReader = Nothing
        ' Stays 0 unless the read finds no rows or an exception is caught; it is the function's
        ' result.
        Dim ErrorNo As Integer = 0

        ' Gives the caller a one-element array even when nothing is read, so rdata is never left
        ' as the caller passed it.
        ReDim rdata(0)
        ' With AutoAccess the method manages its own connection; otherwise the caller must already
        ' have called Open.
        If AutoAccess Then
            Call Open()
        End If
        ' Flag 0 reads every kind, 1 only KIND='WWW' rows and 2 only KIND='OWW' rows; the same
        ' sWhere is used for the count and for the SELECT so both see the same rows.
        If Flag = 0 Then
            sKIND = ""
            sWhere = ""
            ' An empty condition makes GetRecordNumber count the whole table.
            MaxWAC = GetRecordNumber("WWWSTA", "")
        ElseIf Flag = 1 Then
            sKIND = "WWW"
            ' The filter is built from a fixed literal, for example " WHERE KIND='WWW'", and is
            ' appended directly to the table name in the SELECT.
            sWhere = " WHERE KIND='" & sKIND & "'"
            MaxWAC = GetRecordNumber("WWWSTA", sWhere)
        ElseIf Flag = 2 Then
            sKIND = "OWW"
            sWhere = " WHERE KIND='" & sKIND & "'"
            MaxWAC = GetRecordNumber("WWWSTA", sWhere)
        End If
        ' Covers an empty table, no rows of the requested kind, and any Flag other than 0, 1 or 2,
        ' because MaxWAC then keeps its default of 0.
        If MaxWAC < 1 Then
            If AutoAccess Then
                Call Close()
            End If
            ' An empty result is not an error: it returns 0 with rdata holding only slot 0, and
            ' _succeeded is left untouched.
            ReadWWWSTA = 0
            Exit Function
        End If

        ' Index 0 is allocated but never filled, so for 3 counted rows rdata runs 0..3 and the
        ' data sits in rdata(1) to rdata(3).
        ReDim rdata(MaxWAC)
        ' Each used slot gets a fresh instance so columns skipped later as NULL or unmapped keep
        ' that instance's default values.
        For i = 1 To MaxWAC
            rdata(i) = New FileFormat.WWWSTAxStructure
        Next i

        '全データを読み込む
        sSQL = "Select * FROM WWWSTA" & sWhere
        Try
            ' The shared _command object is reused for this query, so its CommandText is
            ' overwritten here.
            _command.CommandText = sSQL
            ' Any exception from here to the end of the loop lands in the Catch blocks below,
            ' leaving rdata partly filled.
            rc = _command.ExecuteReader()
            ' Resets MaxWAC from a count to the write position, so the first row read goes into
            ' rdata(1).
            MaxWAC = 1
            Do
                ' The Boolean result of Read is not used; the only exit from the loop is the
                ' HasRows test that follows.
                rc.Read()
                If Not rc.HasRows Then
                    Exit Do
                End If

                ' Walks every returned column by position and dispatches on its name, so column
                ' order in the table does not matter.
                For i = 0 To rc.FieldCount - 1
                    ' NULL columns are skipped rather than converted, leaving the target field at
                    ' its initial value.
                    If Not rc.IsDBNull(i) Then
                        ' The Select Case chosen here decides which columns are copied; a column
                        ' whose name is absent from the chosen block is ignored silently.
                        If Flag = 2 Then
                            Select Case rc.GetName(i)
                                ' The value is fetched again by name rather than by index i;
                                ' either way it is an Object converted implicitly to the field's
                                ' type, and a failed conversion is caught as a general exception.
                                Case "Fugo" : rdata(MaxWAC).Fugo = rc("Fugo")
                                Case "KIND" : rdata(MaxWAC).KIND = rc("KIND")
                                ' Several table columns map to differently named fields: OIB to
                                ' Position, ATU to UpperLength, JYU to LowerLength and HTyp to
                                ' HeadType.
                                Case "OIB" : rdata(MaxWAC).Position = rc("OIB")
                                Case "ATU" : rdata(MaxWAC).UpperLength = rc("ATU")
                                Case "JYU" : rdata(MaxWAC).LowerLength = rc("JYU")
                                Case "HTyp" : rdata(MaxWAC).HeadType = rc("HTyp")
                                Case "ActiveFlag" : rdata(MaxWAC).ActiveFlag = rc("ActiveFlag")
                                ' The OWW mapping adds SYU as SteelKind plus the numbered T1 to T3
                                ' and Y1 to Y3 groups, each split into KEI1, KEI2 and PIT parts
                                ' for both OTEK and ITEK.
                                Case "SYU" : rdata(MaxWAC).SteelKind = rc("SYU")
                                Case "T1OTEK_KEI1" : rdata(MaxWAC).T1OTEK.KEI1 = rc("T1OTEK_KEI1")
                                Case "T1OTEK_KEI2" : rdata(MaxWAC).T1OTEK.KEI2 = rc("T1OTEK_KEI2")
                                Case "T1OTEK_PIT" : rdata(MaxWAC).T1OTEK.PIT = rc("T1OTEK_PIT")
                                Case "T2OTEK_KEI1" : rdata(MaxWAC).T2OTEK.KEI1 = rc("T2OTEK_KEI1")
                                Case "T2OTEK_KEI2" : rdata(MaxWAC).T2OTEK.KEI2 = rc("T2OTEK_KEI2")
                                Case "T2OTEK_PIT" : rdata(MaxWAC).T2OTEK.PIT = rc("T2OTEK_PIT")
                                Case "T3OTEK_KEI1" : rdata(MaxWAC).T3OTEK.KEI1 = rc("T3OTEK_KEI1")
                                Case "T3OTEK_KEI2" : rdata(MaxWAC).T3OTEK.KEI2 = rc("T3OTEK_KEI2")
                                Case "T3OTEK_PIT" : rdata(MaxWAC).T3OTEK.PIT = rc("T3OTEK_PIT")
                                Case "Y1OTEK_KEI1" : rdata(MaxWAC).Y1OTEK.KEI1 = rc("Y1OTEK_KEI1")
                                Case "Y1OTEK_KEI2" : rdata(MaxWAC).Y1OTEK.KEI2 = rc("Y1OTEK_KEI2")
                                Case "Y1OTEK_PIT" : rdata(MaxWAC).Y1OTEK.PIT = rc("Y1OTEK_PIT")
                                Case "Y2OTEK_KEI1" : rdata(MaxWAC).Y2OTEK.KEI1 = rc("Y2OTEK_KEI1")
                                Case "Y2OTEK_KEI2" : rdata(MaxWAC).Y2OTEK.KEI2 = rc("Y2OTEK_KEI2")
                                Case "Y2OTEK_PIT" : rdata(MaxWAC).Y2OTEK.PIT = rc("Y2OTEK_PIT")
                                Case "Y3OTEK_KEI1" : rdata(MaxWAC).Y3OTEK.KEI1 = rc("Y3OTEK_KEI1")
                                Case "Y3OTEK_KEI2" : rdata(MaxWAC).Y3OTEK.KEI2 = rc("Y3OTEK_KEI2")
                                Case "Y3OTEK_PIT" : rdata(MaxWAC).Y3OTEK.PIT = rc("Y3OTEK_PIT")
                                Case "T1ITEK_KEI1" : rdata(MaxWAC).T1ITEK.KEI1 = rc("T1ITEK_KEI1")
                                Case "T1ITEK_KEI2" : rdata(MaxWAC).T1ITEK.KEI2 = rc("T1ITEK_KEI2")
                                Case "T1ITEK_PIT" : rdata(MaxWAC).T1ITEK.PIT = rc("T1ITEK_PIT")
                                Case "T2ITEK_KEI1" : rdata(MaxWAC).T2ITEK.KEI1 = rc("T2ITEK_KEI1")
                                Case "T2ITEK_KEI2" : rdata(MaxWAC).T2ITEK.KEI2 = rc("T2ITEK_KEI2")
                                Case "T2ITEK_PIT" : rdata(MaxWAC).T2ITEK.PIT = rc("T2ITEK_PIT")
                                Case "T3ITEK_KEI1" : rdata(MaxWAC).T3ITEK.KEI1 = rc("T3ITEK_KEI1")
                                Case "T3ITEK_KEI2" : rdata(MaxWAC).T3ITEK.KEI2 = rc("T3ITEK_KEI2")
                                Case "T3ITEK_PIT" : rdata(MaxWAC).T3ITEK.PIT = rc("T3ITEK_PIT")
                                Case "Y1ITEK_KEI1" : rdata(MaxWAC).Y1ITEK.KEI1 = rc("Y1ITEK_KEI1")
                                Case "Y1ITEK_KEI2" : rdata(MaxWAC).Y1ITEK.KEI2 = rc("Y1ITEK_KEI2")
                                Case "Y1ITEK_PIT" : rdata(MaxWAC).Y1ITEK.PIT = rc("Y1ITEK_PIT")
                                Case "Y2ITEK_KEI1" : rdata(MaxWAC).Y2ITEK.KEI1 = rc("Y2ITEK_KEI1")
                                Case "Y2ITEK_KEI2" : rdata(MaxWAC).Y2ITEK.KEI2 = rc("Y2ITEK_KEI2")
                                Case "Y2ITEK_PIT" : rdata(MaxWAC).Y2ITEK.PIT = rc("Y2ITEK_PIT")
                                Case "Y3ITEK_KEI1" : rdata(MaxWAC).Y3ITEK.KEI1 = rc("Y3ITEK_KEI1")
                                Case "Y3ITEK_KEI2" : rdata(MaxWAC).Y3ITEK.KEI2 = rc("Y3ITEK_KEI2")
                                Case "Y3ITEK_PIT" : rdata(MaxWAC).Y3ITEK.PIT = rc("Y3ITEK_PIT")
                            End Select
                        ElseIf Flag = 1 Then
                            ' The WWW mapping shares the first six columns with the OWW one but
                            ' uses the unnumbered TOTEK, YOTEK, TITEK and YITEK groups and the
                            ' Open groups instead.
                            Select Case rc.GetName(i)
                                Case "Fugo" : rdata(MaxWAC).Fugo = rc("Fugo")
                                Case "KIND" : rdata(MaxWAC).KIND = rc("KIND")
                                Case "OIB" : rdata(MaxWAC).Position = rc("OIB")
                                Case "ATU" : rdata(MaxWAC).UpperLength = rc("ATU")
                                Case "JYU" : rdata(MaxWAC).LowerLength = rc("JYU")
                                Case "HTyp" : rdata(MaxWAC).HeadType = rc("HTyp")
                                Case "TOTEK_KEI1" : rdata(MaxWAC).TOTEK.KEI1 = rc("TOTEK_KEI1")
                                Case "TOTEK_KEI2" : rdata(MaxWAC).TOTEK.KEI2 = rc("TOTEK_KEI2")
                                Case "TOTEK_PIT" : rdata(MaxWAC).TOTEK.PIT = rc("TOTEK_PIT")
                                ' YOTEK columns fill BottomOuterPlate and, further down, YITEK
                                ' columns fill BottomInnerPlate.
                                Case "YOTEK_KEI1" : rdata(MaxWAC).BottomOuterPlate.KEI1 = rc("YOTEK_KEI1")
                                Case "YOTEK_KEI2" : rdata(MaxWAC).BottomOuterPlate.KEI2 = rc("YOTEK_KEI2")
                                Case "YOTEK_PIT" : rdata(MaxWAC).BottomOuterPlate.PIT = rc("YOTEK_PIT")
                                Case "TITEK_KEI1" : rdata(MaxWAC).TITEK.KEI1 = rc("TITEK_KEI1")
                                Case "TITEK_KEI2" : rdata(MaxWAC).TITEK.KEI2 = rc("TITEK_KEI2")
                                Case "TITEK_PIT" : rdata(MaxWAC).TITEK.PIT = rc("TITEK_PIT")
                                Case "YITEK_KEI1" : rdata(MaxWAC).BottomInnerPlate.KEI1 = rc("YITEK_KEI1")
                                Case "YITEK_KEI2" : rdata(MaxWAC).BottomInnerPlate.KEI2 = rc("YITEK_KEI2")
                                Case "YITEK_PIT" : rdata(MaxWAC).BottomInnerPlate.PIT = rc("YITEK_PIT")
                                ' The Open groups have only NUM and KEI parts, unlike the
                                ' KEI1/KEI2/PIT triples above.
                                Case "OpenTTEK_NUM" : rdata(MaxWAC).OpenTTEK.NUM = rc("OpenTTEK_NUM")
                                Case "OpenTTEK_KEI" : rdata(MaxWAC).OpenTTEK.KEI = rc("OpenTTEK_KEI")
                                Case "OpenYTEK_NUM" : rdata(MaxWAC).OpenYTEK.NUM = rc("OpenYTEK_NUM")
                                Case "OpenYTEK_KEI" : rdata(MaxWAC).OpenYTEK.KEI = rc("OpenYTEK_KEI")
                                Case "OpenNTEK_NUM" : rdata(MaxWAC).OpenNTEK.NUM = rc("OpenNTEK_NUM")
                                Case "OpenNTEK_KEI" : rdata(MaxWAC).OpenNTEK.KEI = rc("OpenNTEK_KEI")
                                Case "ActiveFlag" : rdata(MaxWAC).ActiveFlag = rc("ActiveFlag")
                            End Select
                        Else
                            ' With no KIND filter the rows may be of either kind, so this block
                            ' maps the union of the WWW and OWW column sets.
                            Select Case rc.GetName(i)
                                Case "Fugo" : rdata(MaxWAC).Fugo = rc("Fugo")
                                Case "KIND" : rdata(MaxWAC).KIND = rc("KIND")
                                Case "OIB" : rdata(MaxWAC).Position = rc("OIB")
                                Case "ATU" : rdata(MaxWAC).UpperLength = rc("ATU")
                                Case "JYU" : rdata(MaxWAC).LowerLength = rc("JYU")
                                Case "HTyp" : rdata(MaxWAC).HeadType = rc("HTyp")
                                Case "TOTEK_KEI1" : rdata(MaxWAC).TOTEK.KEI1 = rc("TOTEK_KEI1")
                                Case "TOTEK_KEI2" : rdata(MaxWAC).TOTEK.KEI2 = rc("TOTEK_KEI2")
                                Case "TOTEK_PIT" : rdata(MaxWAC).TOTEK.PIT = rc("TOTEK_PIT")
                                Case "YOTEK_KEI1" : rdata(MaxWAC).BottomOuterPlate.KEI1 = rc("YOTEK_KEI1")
                                Case "YOTEK_KEI2" : rdata(MaxWAC).BottomOuterPlate.KEI2 = rc("YOTEK_KEI2")
                                Case "YOTEK_PIT" : rdata(MaxWAC).BottomOuterPlate.PIT = rc("YOTEK_PIT")
                                Case "TITEK_KEI1" : rdata(MaxWAC).TITEK.KEI1 = rc("TITEK_KEI1")
                                Case "TITEK_KEI2" : rdata(MaxWAC).TITEK.KEI2 = rc("TITEK_KEI2")
                                Case "TITEK_PIT" : rdata(MaxWAC).TITEK.PIT = rc("TITEK_PIT")
                                Case "YITEK_KEI1" : rdata(MaxWAC).BottomInnerPlate.KEI1 = rc("YITEK_KEI1")
                                Case "YITEK_KEI2" : rdata(MaxWAC).BottomInnerPlate.KEI2 = rc("YITEK_KEI2")
                                Case "YITEK_PIT" : rdata(MaxWAC).BottomInnerPlate.PIT = rc("YITEK_PIT")
                                Case "OpenTTEK_NUM" : rdata(MaxWAC).OpenTTEK.NUM = rc("OpenTTEK_NUM")
                                Case "OpenTTEK_KEI" : rdata(MaxWAC).OpenTTEK.KEI = rc("OpenTTEK_KEI")
                                Case "OpenYTEK_NUM" : rdata(MaxWAC).OpenYTEK.NUM = rc("OpenYTEK_NUM")
                                Case "OpenYTEK_KEI" : rdata(MaxWAC).OpenYTEK.KEI = rc("OpenYTEK_KEI")
                                Case "OpenNTEK_NUM" : rdata(MaxWAC).OpenNTEK.NUM = rc("OpenNTEK_NUM")
                                Case "OpenNTEK_KEI" : rdata(MaxWAC).OpenNTEK.KEI = rc("OpenNTEK_KEI")
                                Case "ActiveFlag" : rdata(MaxWAC).ActiveFlag = rc("ActiveFlag")
                                ' From here on the cases match the OWW-only columns mapped in the
                                ' Flag 2 block.
                                Case "SYU" : rdata(MaxWAC).SteelKind = rc("SYU")
                                Case "T1OTEK_KEI1" : rdata(MaxWAC).T1OTEK.KEI1 = rc("T1OTEK_KEI1")
                                Case "T1OTEK_KEI2" : rdata(MaxWAC).T1OTEK.KEI2 = rc("T1OTEK_KEI2")
                                Case "T1OTEK_PIT" : rdata(MaxWAC).T1OTEK.PIT = rc("T1OTEK_PIT")
                                Case "T2OTEK_KEI1" : rdata(MaxWAC).T2OTEK.KEI1 = rc("T2OTEK_KEI1")
                                Case "T2OTEK_KEI2" : rdata(MaxWAC).T2OTEK.KEI2 = rc("T2OTEK_KEI2")
                                Case "T2OTEK_PIT" : rdata(MaxWAC).T2OTEK.PIT = rc("T2OTEK_PIT")
                                Case "T3OTEK_KEI1" : rdata(MaxWAC).T3OTEK.KEI1 = rc("T3OTEK_KEI1")
                                Case "T3OTEK_KEI2" : rdata(MaxWAC).T3OTEK.KEI2 = rc("T3OTEK_KEI2")
                                Case "T3OTEK_PIT" : rdata(MaxWAC).T3OTEK.PIT = rc("T3OTEK_PIT")
                                Case "Y1OTEK_KEI1" : rdata(MaxWAC).Y1OTEK.KEI1 = rc("Y1OTEK_KEI1")
                                Case "Y1OTEK_KEI2" : rdata(MaxWAC).Y1OTEK.KEI2 = rc("Y1OTEK_KEI2")
                                Case "Y1OTEK_PIT" : rdata(MaxWAC).Y1OTEK.PIT = rc("Y1OTEK_PIT")
                                Case "Y2OTEK_KEI1" : rdata(MaxWAC).Y2OTEK.KEI1 = rc("Y2OTEK_KEI1")
                                Case "Y2OTEK_KEI2" : rdata(MaxWAC).Y2OTEK.KEI2 = rc("Y2OTEK_KEI2")
                                Case "Y2OTEK_PIT" : rdata(MaxWAC).Y2OTEK.PIT = rc("Y2OTEK_PIT")
                                Case "Y3OTEK_KEI1" : rdata(MaxWAC).Y3OTEK.KEI1 = rc("Y3OTEK_KEI1")
                                Case "Y3OTEK_KEI2" : rdata(MaxWAC).Y3OTEK.KEI2 = rc("Y3OTEK_KEI2")
                                Case "Y3OTEK_PIT" : rdata(MaxWAC).Y3OTEK.PIT = rc("Y3OTEK_PIT")
                                Case "T1ITEK_KEI1" : rdata(MaxWAC).T1ITEK.KEI1 = rc("T1ITEK_KEI1")
                                Case "T1ITEK_KEI2" : rdata(MaxWAC).T1ITEK.KEI2 = rc("T1ITEK_KEI2")
                                Case "T1ITEK_PIT" : rdata(MaxWAC).T1ITEK.PIT = rc("T1ITEK_PIT")
                                Case "T2ITEK_KEI1" : rdata(MaxWAC).T2ITEK.KEI1 = rc("T2ITEK_KEI1")
                                Case "T2ITEK_KEI2" : rdata(MaxWAC).T2ITEK.KEI2 = rc("T2ITEK_KEI2")
                                Case "T2ITEK_PIT" : rdata(MaxWAC).T2ITEK.PIT = rc("T2ITEK_PIT")
                                Case "T3ITEK_KEI1" : rdata(MaxWAC).T3ITEK.KEI1 = rc("T3ITEK_KEI1")
                                Case "T3ITEK_KEI2" : rdata(MaxWAC).T3ITEK.KEI2 = rc("T3ITEK_KEI2")
                                Case "T3ITEK_PIT" : rdata(MaxWAC).T3ITEK.PIT = rc("T3ITEK_PIT")
                                Case "Y1ITEK_KEI1" : rdata(MaxWAC).Y1ITEK.KEI1 = rc("Y1ITEK_KEI1")
                                Case "Y1ITEK_KEI2" : rdata(MaxWAC).Y1ITEK.KEI2 = rc("Y1ITEK_KEI2")
                                Case "Y1ITEK_PIT" : rdata(MaxWAC).Y1ITEK.PIT = rc("Y1ITEK_PIT")
                                Case "Y2ITEK_KEI1" : rdata(MaxWAC).Y2ITEK.KEI1 = rc("Y2ITEK_KEI1")
                                Case "Y2ITEK_KEI2" : rdata(MaxWAC).Y2ITEK.KEI2 = rc("Y2ITEK_KEI2")
                                Case "Y2ITEK_PIT" : rdata(MaxWAC).Y2ITEK.PIT = rc("Y2ITEK_PIT")
                                Case "Y3ITEK_KEI1" : rdata(MaxWAC).Y3ITEK.KEI1 = rc("Y3ITEK_KEI1")
                                Case "Y3ITEK_KEI2" : rdata(MaxWAC).Y3ITEK.KEI2 = rc("Y3ITEK_KEI2")
                                Case "Y3ITEK_PIT" : rdata(MaxWAC).Y3ITEK.PIT = rc("Y3ITEK_PIT")
                            End Select
                        End If
                    End If
                Next i
                ' Advances the cursor once per row, whichever columns were copied.
                MaxWAC = MaxWAC + 1
            Loop
            ' A cursor still at 1 means no row was written, which is reported as 10000 even though
            ' the earlier count was at least 1.
            If MaxWAC < 2 Then
                ErrorNo = 10000
            End If
            ' Closes the reader on the normal path; the Finally block covers paths where an
            ' exception skipped this line.
            rc.Close()
        Catch ex As SQLiteException
            ' SQLite failures pass the provider's error code straight to the caller and do not
            ' update _lastErrorMessage.
            ErrorNo = ex.ErrorCode
        Catch ex As Exception
            ' Other failures, such as a value that cannot be converted to its field, keep their
            ' message for the caller and use the shared code 10000.
            _lastErrorMessage = ex.Message
            ErrorNo = 10000
        Finally
            ' IsClosed is checked so a reader already closed on the normal path is not closed
            ' twice.
            If rc IsNot Nothing AndAlso Not rc.IsClosed Then
                rc.Close()
            End If
        End Try
        ' Only failure is recorded in _succeeded; a successful read does not set it back to True.
        If ErrorNo <> 0 Then
            _succeeded = False
        End If
        ' Closing here runs after the Try block whatever its outcome, so an AutoAccess call does
        ' not leave the connection open after a caught error.
        If AutoAccess Then
            Call Close()
        End If
        ' Returns 0 on success, a SQLite error code, or 10000; rdata holds whatever rows were
        ' filled before any failure.
        ReadWWWSTA = ErrorNo
    End Function

End Class
End Namespace
