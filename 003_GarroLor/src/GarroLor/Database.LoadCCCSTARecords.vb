' Reads rows of a shape table from the SQLite database into a 1-based array of
' FileFormat.CCCSTAxStructure records, copying each non-null column onto the record field named
' after it. LoadRecords sizes the array first: from a row count for a whole-table query, or to a
' single slot for any other query. It then runs the query on the shared _command and fills slots
' 1, 2, 3 and so on in row order. When AutoAccess is set it opens and closes the connection around
' the read itself. Failures are reported through the return code, through _succeeded and, for
' non-SQLite errors, through _lastErrorMessage.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database


#Region "ÅyÉÅÉ\ÉbÉhÅzÉeÅ[ÉuÉãÇ©ÇÁÉÑÅ[ÉìÉOâñêîÇÃÉfÅ[É^ì«çûÇ›ÅiÉÑÅ[ÉìÉOâñêîÇ™âÑéZÅj"

    ''' <summary>
    ''' Returns 0 when rows were read, and also when a whole-table query finds the table empty.
    ''' Returns 10000 when any other query yields no row or when a non-SQLite exception occurs.
    ''' Returns the SQLite error code when the database raises one. ShapeYoung is replaced on every
    ''' call, and slot 0 is never filled, so callers read from index 1 upward.
    ''' </summary>
    Private Function LoadRecords(ByVal TABLENAME As String,
                                 ByVal sql As String,
                                 ByRef ShapeYoung() As FileFormat.CCCSTAxStructure) As Integer
        ' ì«çûâñêîÇÕâΩâÒÇ†ÇÈÇ©é©ìÆîªï ÇµÇƒì«Ç›çûÇﬁÉ^ÉCÉv

        'OUTÅF0âÒÇ‹ÇΩÇ√10000
        Dim intRet As Integer             '0ÅFê≥èÌèIóπÅA7,18Å@  ÉG
        ' Holds the table's row count at first, then is reused as the 1-based slot index of the
        ' row being copied.
        Dim intRecNum As Integer          'ì«L^É⁄âÒêî
        Dim intFldNum As Integer
        ' Declared outside the Try so that the Finally block can close it whatever happens inside.
        Dim rs As SQLiteDataReader     'ÉfÅ[É^é˚ì¸ÉèÅ[Éã

        intRet = 0
        rs = Nothing
        ' Discards whatever array the caller passed in, so an early return leaves only an empty
        ' slot 0 and never stale records.
        ReDim ShapeYoung(0)

        ' When AutoAccess is off, the connection is left as the caller set it, so the caller must
        ' open it before this call and close it afterwards.
        If AutoAccess Then
            Open()
        End If

        ' This is an exact text comparison. Any other text, even an equivalent query with
        ' different spacing or case, takes the single-record path below.
        If sql = "SELECT * FROM " & TABLENAME Then
            ' The count is taken before the query runs and fixes the array size. For example, 3
            ' rows gives ReDim ShapeYoung(3), which holds indices 0 to 3 with slots 1 to 3 used.
            intRecNum = GetRecordNumber(TABLENAME, "")
            ' An empty table returns 0 rather than 10000, with the array holding only slot 0.
            If intRecNum < 1 Then
                If AutoAccess Then
                    Close()
                End If
                LoadRecords = 0
                Exit Function
            Else
                ReDim ShapeYoung(intRecNum)
                ' Every slot gets a fresh record before reading, so the field assignments below
                ' have an object to write into. Fields whose column is null or absent keep the
                ' values of a new record.
                For intFldNum = 1 To intRecNum
                    ShapeYoung(intFldNum) = New FileFormat.CCCSTAxStructure
                Next intFldNum
            End If
        Else
            ' Any other query is expected to return one row. A second row would move intRecNum to
            ' 2 and index past this array. The general catch then turns that exception into 10000,
            ' leaving row 1 already copied.
            ReDim ShapeYoung(1)
            ShapeYoung(1) = New FileFormat.CCCSTAxStructure
        End If

        Try
            '---- É}ÉXÉ^ÉfÅ[É^é˚ì¸ ----
            _command.CommandText = sql
            ' _command is shared by the class, and its CommandText is overwritten by each call.
            rs = _command.ExecuteReader()
            ' Rows are stored from slot 1, matching the slots created above.
            intRecNum = 1
            Do
                rs.Read()
                ' HasRows tells whether the result set has any rows at all. For an empty result
                ' the loop ends on its first pass with intRecNum still 1, which the check after
                ' the loop turns into 10000.
                If Not rs.HasRows Then
                    Exit Do
                End If
                For intFldNum = 0 To rs.FieldCount - 1 'Å@ÉtÉBÅ[ÉãÉhèáÇÃÉãÅ[Év
                    ' A null column is skipped, so the field keeps the value it had in the freshly
                    ' created record.
                    If rs.IsDBNull(intFldNum) = True Then
                    Else
                        Dim FildName As String
                        FildName = rs.GetName(intFldNum)

                        ' Columns are matched by exact name. Any column not listed here is
                        ' ignored, and a listed field whose column is missing from the result
                        ' keeps its default.
                        Select Case FildName
                            Case "Bkai"
                                ' For the FCCSTA table the Bkai column is read past and left at
                                ' its default. Tkai below is handled the same way.
                                If TABLENAME = "FCCSTA" Then
                                Else
                                    ShapeYoung(intRecNum).Bkai = rs.Item("Bkai")
                                End If
                            Case "Tkai"
                                If TABLENAME = "FCCSTA" Then
                                Else
                                    ShapeYoung(intRecNum).Tkai = rs.Item("Tkai")
                                End If
                            Case "Fugo" : ShapeYoung(intRecNum).Fugo = rs.Item("Fugo")
                            Case "ST" : ShapeYoung(intRecNum).ST = rs.Item("ST")
                            Case "KEIJYO" : ShapeYoung(intRecNum).KEIJYO = rs.Item("KEIJYO")
                            Case "DX" : ShapeYoung(intRecNum).DX = rs.Item("DX")
                            Case "DY" : ShapeYoung(intRecNum).DY = rs.Item("DY")
                            Case "TypeRC" : ShapeYoung(intRecNum).TypeRC = rs.Item("TypeRC")

                            ' With Option Strict Off, the Object returned by rs.Item is converted
                            ' to the field's type at run time. A value that cannot convert throws
                            ' an InvalidCastException, which the general catch turns into 10000.
                            ' The explicit CType to Integer on some of these lines follows the
                            ' same rule.
                            Case "TKIN_FKEI" : ShapeYoung(intRecNum).TKIN.FKEI = rs.Item("TKIN_FKEI")
                            Case "TKIN_HKEI" : ShapeYoung(intRecNum).TKIN.HKEI = rs.Item("TKIN_HKEI")
                            Case "TKIN_x1futo" : ShapeYoung(intRecNum).TKIN.x1futo = CType(rs.Item("TKIN_x1futo"), Integer)
                            Case "TKIN_x1hoso" : ShapeYoung(intRecNum).TKIN.x1hoso = CType(rs.Item("TKIN_x1hoso"), Integer)
                            Case "TKIN_x2futo" : ShapeYoung(intRecNum).TKIN.x2futo = CType(rs.Item("TKIN_x2futo"), Integer)
                            Case "TKIN_x2hoso" : ShapeYoung(intRecNum).TKIN.x2hoso = CType(rs.Item("TKIN_x2hoso"), Integer)
                            Case "TKIN_y1futo" : ShapeYoung(intRecNum).TKIN.y1futo = CType(rs.Item("TKIN_y1futo"), Integer)
                            Case "TKIN_y1hoso" : ShapeYoung(intRecNum).TKIN.y1hoso = rs.Item("TKIN_y1hoso")
                            Case "TKIN_y2futo" : ShapeYoung(intRecNum).TKIN.y2futo = rs.Item("TKIN_y2futo")
                            Case "TKIN_y2hoso" : ShapeYoung(intRecNum).TKIN.y2hoso = rs.Item("TKIN_y2hoso")

                            Case "BKIN_FKEI" : ShapeYoung(intRecNum).BKIN.FKEI = rs.Item("BKIN_FKEI")
                            Case "BKIN_HKEI" : ShapeYoung(intRecNum).BKIN.HKEI = rs.Item("BKIN_HKEI")
                            Case "BKIN_x1futo" : ShapeYoung(intRecNum).BKIN.x1futo = rs.Item("BKIN_x1futo")
                            Case "BKIN_x1hoso" : ShapeYoung(intRecNum).BKIN.x1hoso = rs.Item("BKIN_x1hoso")
                            Case "BKIN_x2futo" : ShapeYoung(intRecNum).BKIN.x2futo = rs.Item("BKIN_x2futo")
                            Case "BKIN_x2hoso" : ShapeYoung(intRecNum).BKIN.x2hoso = rs.Item("BKIN_x2hoso")
                            Case "BKIN_y1futo" : ShapeYoung(intRecNum).BKIN.y1futo = rs.Item("BKIN_y1futo")
                            Case "BKIN_y1hoso" : ShapeYoung(intRecNum).BKIN.y1hoso = rs.Item("BKIN_y1hoso")
                            Case "BKIN_y2futo" : ShapeYoung(intRecNum).BKIN.y2futo = rs.Item("BKIN_y2futo")
                            Case "BKIN_y2hoso" : ShapeYoung(intRecNum).BKIN.y2hoso = rs.Item("BKIN_y2hoso")

                            Case "THOOP_KEI" : ShapeYoung(intRecNum).THOOP.KEI = rs.Item("THOOP_KEI")
                            Case "THOOP_XNUM" : ShapeYoung(intRecNum).THOOP.XNUM = rs.Item("THOOP_XNUM")
                            Case "THOOP_YNUM" : ShapeYoung(intRecNum).THOOP.YNUM = rs.Item("THOOP_YNUM")
                            Case "THOOP_TYPS" : ShapeYoung(intRecNum).THOOP.TYPS = rs.Item("THOOP_TYPS")
                            Case "THOOP_PIT" : ShapeYoung(intRecNum).THOOP.PIT = rs.Item("THOOP_PIT")
                            Case "BHOOP_KEI" : ShapeYoung(intRecNum).BHOOP.KEI = rs.Item("BHOOP_KEI")
                            Case "BHOOP_XNUM" : ShapeYoung(intRecNum).BHOOP.XNUM = rs.Item("BHOOP_XNUM")
                            Case "BHOOP_YNUM" : ShapeYoung(intRecNum).BHOOP.YNUM = rs.Item("BHOOP_YNUM")
                            Case "BHOOP_TYPS" : ShapeYoung(intRecNum).BHOOP.TYPS = rs.Item("BHOOP_TYPS")
                            Case "BHOOP_PIT" : ShapeYoung(intRecNum).BHOOP.PIT = rs.Item("BHOOP_PIT")

                            Case "TSIN_FKEI" : ShapeYoung(intRecNum).TSIN.FKEI = rs.Item("TSIN_FKEI")
                            Case "TSIN_HKEI" : ShapeYoung(intRecNum).TSIN.HKEI = rs.Item("TSIN_HKEI")
                            Case "TSIN_xfuto" : ShapeYoung(intRecNum).TSIN.xfuto = rs.Item("TSIN_xfuto")
                            Case "TSIN_xhoso" : ShapeYoung(intRecNum).TSIN.xhoso = rs.Item("TSIN_xhoso")
                            Case "TSIN_yfuto" : ShapeYoung(intRecNum).TSIN.yfuto = rs.Item("TSIN_yfuto")
                            Case "TSIN_yhoso" : ShapeYoung(intRecNum).TSIN.yhoso = rs.Item("TSIN_yhoso")
                            Case "TSIN_Dsx" : ShapeYoung(intRecNum).TSIN.Dsx = rs.Item("TSIN_Dsx")
                            Case "TSIN_Dsy" : ShapeYoung(intRecNum).TSIN.Dsy = rs.Item("TSIN_Dsy")

                            Case "BSIN_FKEI" : ShapeYoung(intRecNum).BSIN.FKEI = rs.Item("BSIN_FKEI")
                            Case "BSIN_HKEI" : ShapeYoung(intRecNum).BSIN.HKEI = rs.Item("BSIN_HKEI")
                            Case "BSIN_xfuto" : ShapeYoung(intRecNum).BSIN.xfuto = rs.Item("BSIN_xfuto")
                            Case "BSIN_xhoso" : ShapeYoung(intRecNum).BSIN.xhoso = rs.Item("BSIN_xhoso")
                            Case "BSIN_yfuto" : ShapeYoung(intRecNum).BSIN.yfuto = rs.Item("BSIN_yfuto")
                            Case "BSIN_yhoso" : ShapeYoung(intRecNum).BSIN.yhoso = rs.Item("BSIN_yhoso")
                            Case "BSIN_Dsx" : ShapeYoung(intRecNum).BSIN.Dsx = rs.Item("BSIN_Dsx")
                            Case "BSIN_Dsy" : ShapeYoung(intRecNum).BSIN.Dsy = rs.Item("BSIN_Dsy")

                            Case "THABA_KEI" : ShapeYoung(intRecNum).THABA.KEI = rs.Item("THABA_KEI")
                            Case "THABA_PIT" : ShapeYoung(intRecNum).THABA.PIT = rs.Item("THABA_PIT")
                            Case "BHABA_KEI" : ShapeYoung(intRecNum).BHABA.KEI = rs.Item("BHABA_KEI")
                            Case "BHABA_PIT" : ShapeYoung(intRecNum).BHABA.PIT = rs.Item("BHABA_PIT")

                            Case "TypeS" : ShapeYoung(intRecNum).TypeS = rs.Item("TypeS")
                            Case "Tpat" : ShapeYoung(intRecNum).TPat = rs.Item("Tpat")
                            Case "TCFT" : ShapeYoung(intRecNum).TCFT = rs.Item("TCFT")
                            Case "TXShape_KEI" : ShapeYoung(intRecNum).TXShape.KEI = rs.Item("TXShape_KEI")
                            Case "TXShape_HH" : ShapeYoung(intRecNum).TXShape.HH = rs.Item("TXShape_HH")
                            Case "TXShape_BB" : ShapeYoung(intRecNum).TXShape.BB = rs.Item("TXShape_BB")
                            Case "TXShape_TW" : ShapeYoung(intRecNum).TXShape.TW = rs.Item("TXShape_TW")
                            Case "TXShape_TF" : ShapeYoung(intRecNum).TXShape.TF = rs.Item("TXShape_TF")
                            Case "TXShape_RR" : ShapeYoung(intRecNum).TXShape.RR = rs.Item("TXShape_RR")
                            Case "TXShape_MM" : ShapeYoung(intRecNum).TXShape.MM = rs.Item("TXShape_MM")
                            Case "TYShape_KEI" : ShapeYoung(intRecNum).TYShape.KEI = rs.Item("TYShape_KEI")
                            Case "TYShape_HH" : ShapeYoung(intRecNum).TYShape.HH = rs.Item("TYShape_HH")
                            Case "TYShape_BB" : ShapeYoung(intRecNum).TYShape.BB = rs.Item("TYShape_BB")
                            Case "TYShape_TW" : ShapeYoung(intRecNum).TYShape.TW = rs.Item("TYShape_TW")
                            Case "TYShape_TF" : ShapeYoung(intRecNum).TYShape.TF = rs.Item("TYShape_TF")
                            Case "TYShape_RR" : ShapeYoung(intRecNum).TYShape.RR = rs.Item("TYShape_RR")
                            Case "TYShape_MM" : ShapeYoung(intRecNum).TYShape.MM = rs.Item("TYShape_MM")

                            Case "Bpat" : ShapeYoung(intRecNum).BPat = rs.Item("Bpat")
                            Case "BCFT" : ShapeYoung(intRecNum).BCFT = rs.Item("BCFT")
                            Case "BXShape_KEI" : ShapeYoung(intRecNum).BXShape.KEI = rs.Item("BXShape_KEI")
                            Case "BXShape_HH" : ShapeYoung(intRecNum).BXShape.HH = rs.Item("BXShape_HH")
                            Case "BXShape_BB" : ShapeYoung(intRecNum).BXShape.BB = rs.Item("BXShape_BB")
                            Case "BXShape_TW" : ShapeYoung(intRecNum).BXShape.TW = rs.Item("BXShape_TW")
                            Case "BXShape_TF" : ShapeYoung(intRecNum).BXShape.TF = rs.Item("BXShape_TF")
                            Case "BXShape_RR" : ShapeYoung(intRecNum).BXShape.RR = rs.Item("BXShape_RR")
                            Case "BXShape_MM" : ShapeYoung(intRecNum).BXShape.MM = rs.Item("BXShape_MM")
                            Case "BYShape_KEI" : ShapeYoung(intRecNum).BYShape.KEI = rs.Item("BYShape_KEI")
                            Case "BYShape_HH" : ShapeYoung(intRecNum).BYShape.HH = rs.Item("BYShape_HH")
                            Case "BYShape_BB" : ShapeYoung(intRecNum).BYShape.BB = rs.Item("BYShape_BB")
                            Case "BYShape_TW" : ShapeYoung(intRecNum).BYShape.TW = rs.Item("BYShape_TW")
                            Case "BYShape_TF" : ShapeYoung(intRecNum).BYShape.TF = rs.Item("BYShape_TF")
                            Case "BYShape_RR" : ShapeYoung(intRecNum).BYShape.RR = rs.Item("BYShape_RR")
                            Case "BYShape_MM" : ShapeYoung(intRecNum).BYShape.MM = rs.Item("BYShape_MM")

                            Case "TOSI" : ShapeYoung(intRecNum).TOSI = rs.Item("TOSI")

                            Case "TKbr_WX" : ShapeYoung(intRecNum).TKbr.WX = rs.Item("TKbr_WX")
                            Case "TKbr_FX" : ShapeYoung(intRecNum).TKbr.FX = rs.Item("TKbr_FX")
                            Case "TKbr_WY" : ShapeYoung(intRecNum).TKbr.WY = rs.Item("TKbr_WY")
                            Case "TKbr_FY" : ShapeYoung(intRecNum).TKbr.FY = rs.Item("TKbr_FY")
                            Case "BKbr_WX" : ShapeYoung(intRecNum).BKbr.WX = rs.Item("BKbr_WX")
                            Case "BKbr_FX" : ShapeYoung(intRecNum).BKbr.FX = rs.Item("BKbr_FX")
                            Case "BKbr_WY" : ShapeYoung(intRecNum).BKbr.WY = rs.Item("BKbr_WY")
                            Case "BKbr_FY" : ShapeYoung(intRecNum).BKbr.FY = rs.Item("BKbr_FY")

                            Case "ActiveFlag" : ShapeYoung(intRecNum).ActiveFlag = rs.Item("ActiveFlag")
                            Case "TSiguHoop_KEI" : ShapeYoung(intRecNum).TSiguHoop.KEI = rs.Item("TSiguHoop_KEI")
                            Case "TSiguHoop_XNUM" : ShapeYoung(intRecNum).TSiguHoop.XNUM = rs.Item("TSiguHoop_XNUM")
                            Case "TSiguHoop_YNUM" : ShapeYoung(intRecNum).TSiguHoop.YNUM = rs.Item("TSiguHoop_YNUM")
                            Case "TSiguHoop_PIT" : ShapeYoung(intRecNum).TSiguHoop.PIT = rs.Item("TSiguHoop_PIT")
                            Case "TSiguHoop_Mate" : ShapeYoung(intRecNum).TSiguHoop.Mate = rs.Item("TSiguHoop_Mate")
                            Case "BSiguHoop_KEI" : ShapeYoung(intRecNum).BSiguHoop.KEI = rs.Item("BSiguHoop_KEI")
                            Case "BSiguHoop_XNUM" : ShapeYoung(intRecNum).BSiguHoop.XNUM = rs.Item("BSiguHoop_XNUM")
                            Case "BSiguHoop_YNUM" : ShapeYoung(intRecNum).BSiguHoop.YNUM = rs.Item("BSiguHoop_YNUM")
                            Case "BSiguHoop_PIT" : ShapeYoung(intRecNum).BSiguHoop.PIT = rs.Item("BSiguHoop_PIT")
                            Case "BSiguHoop_Mate" : ShapeYoung(intRecNum).BSiguHoop.Mate = rs.Item("BSiguHoop_Mate")

                            Case "JCFugo" : ShapeYoung(intRecNum).JCFugo = rs.Item("JCFugo")
                        End Select
                    End If
                Next
                ' Moves to the next slot only after every column of the current row has been
                ' copied.
                intRecNum = intRecNum + 1
            Loop
            ' An intRecNum still at 1 means no row was copied.
            If intRecNum < 2 Then
                intRet = 10000
            End If

        Catch ex As SQLiteException
            ' The SQLite error code is passed back unchanged as the return value, and
            ' _lastErrorMessage is not updated on this path.
            intRet = ex.ErrorCode
        Catch ex As Exception
            ' Because this path also returns 10000, the same code an empty result gives, the
            ' stored message is the only way to tell the two apart.
            _lastErrorMessage = ex.Message
            intRet = 10000
        Finally
            ' rs is still Nothing if ExecuteReader itself threw, so there is no reader to close.
            If rs IsNot Nothing Then
                rs.Close()
            End If
        End Try

        ' _succeeded is only ever set to False here. A successful load leaves it as it was, so an
        ' earlier failure stays flagged.
        If intRet <> 0 Then
            _succeeded = False
        End If

        ' This runs on every path, including error paths, because every exception is caught above.
        ' The reader has already been closed in Finally before the connection is closed.
        If AutoAccess Then
            Close()
        End If

        ' Returns 0, 10000 or a SQLite error code, as described at the top of the method.
        LoadRecords = intRet
    End Function
#End Region

End Class
End Namespace
