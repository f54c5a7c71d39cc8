' Reads drawing-setting rows from the SQLite database into arrays and structures that the caller
' supplies. TempFlag picks either the plain table or its Tbl-prefixed counterpart. The array
' loaders first size their array with GetRecordNumber, using the same WHERE clause. They then run
' a Select * through the shared _command and copy each non-null column whose name they recognise.
' LoadTagStCtrlRecords closes its own reader before calling LoadTagStRecord six times per control
' row, so each nested query uses _command only after the outer result set is released. With Option
' Strict Off, the CType conversions of column values are resolved at run time.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports GarroLor.FileFormat

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Fills RData with the rows of ScadZuDim, or TblScadZuDim when TempFlag is True, whose TblID
    ''' equals kid. Slots are 1-based, so RData(1) holds the first row. When nothing matches, the
    ''' method returns 0 and RData has a single unused slot, so a caller that needs to detect "no
    ''' data" has to check the upper bound rather than the return code.
    ''' </summary>
    Private Function LoadZuDimRecords(ByVal kid As Integer, ByRef RData() As ScadZuDimxStructure, Optional ByVal TempFlag As Boolean = False) As Integer

        Dim ret As Integer
        Dim i As Integer
        Dim COUNTER As Integer
        Dim wData As ScadZuDimxStructure
        Dim SQLString As String
        Dim COND As String
        Dim tblNAME As String
        Dim Reader As SQLiteDataReader = Nothing
        Dim RecordNum As Integer
        Dim ColName As String

        ret = 0
        tblNAME = ""
        SQLString = ""
        COND = ""

        If TempFlag = True Then
            tblNAME = "TblScadZuDim"
        Else
            tblNAME = "ScadZuDim"
        End If

        ' kid is an Integer, so the concatenation gives a plain numeric condition such as " WHERE
        ' TblID=7". The same string is passed to GetRecordNumber, so the count and the read use
        ' the same filter.
        COND = " WHERE TblID=" & kid
        SQLString = "Select * FROM " & tblNAME & COND
        ' The count comes from a separate query, and the array is sized from it before any row is
        ' read.
        RecordNum = GetRecordNumber(tblNAME, COND)
        If RecordNum < 1 Then
            ReDim RData(0)
            LoadZuDimRecords = ret
            Exit Function
        Else
            ' For RecordNum = 3, ReDim gives indices 0 to 3. Rows go into 1 to 3, and index 0
            ' stays as ReDim created it.
            ReDim RData(RecordNum)
        End If
        ' Each slot gets a fresh instance, so columns that are NULL or have no matching Case keep
        ' whatever values New gives them.
        For i = 1 To RecordNum
            RData(i) = New ScadZuDimxStructure
        Next

        Try
            'SQL実行
            _command.CommandText = SQLString
            ' CommandText on the shared _command was just replaced, so this reader must be closed
            ' on every path before another method can run a query through the same command.
            Reader = _command.ExecuteReader

            COUNTER = 0

            ' The return value of Read is not used; the loop exits when HasRows reports False.
            ' COUNTER numbers the rows from 1 and also serves as the array index.
            Do
                Reader.Read()
                If Reader.HasRows = False Then
                    Exit Do
                End If

                COUNTER = COUNTER + 1
                ' Columns are matched by name, not by position, so their order in the table does
                ' not matter and columns without a Case are ignored.
                For i = 0 To Reader.FieldCount - 1

                    With wData
                        ' A NULL column is skipped, which leaves the field at the value it had
                        ' when the slot was created.
                        If Reader.IsDBNull(i) = False Then
                            ColName = Reader.GetName(i)
                            Select Case ColName
                                Case "TblID"
                                    ' CType converts the boxed column value at run time. A value
                                    ' that cannot be converted throws, and the general Catch
                                    ' reports it as 10000.
                                    RData(COUNTER).TblID = CType(Reader.Item("TblID"), Integer)
                                Case "ZumenKind"
                                    RData(COUNTER).ZumenKind = CType(Reader.Item("ZumenKind"), Integer)
                                Case "Param001"
                                    RData(COUNTER).Param001 = CType(Reader.Item("Param001"), String)
                                Case "Param002"
                                    RData(COUNTER).Param002 = CType(Reader.Item("Param002"), String)
                                Case "Param003"
                                    RData(COUNTER).Param003 = CType(Reader.Item("Param003"), String)
                                Case "Param004"
                                    RData(COUNTER).Param004 = CType(Reader.Item("Param004"), String)
                                Case "Param005"
                                    RData(COUNTER).Param005 = CType(Reader.Item("Param005"), String)
                                Case "Param006"
                                    RData(COUNTER).Param006 = CType(Reader.Item("Param006"), String)
                                Case "Param007"
                                    RData(COUNTER).Param007 = CType(Reader.Item("Param007"), String)
                                Case "Param008"
                                    RData(COUNTER).Param008 = CType(Reader.Item("Param008"), String)
                                Case "Param009"
                                    RData(COUNTER).Param009 = CType(Reader.Item("Param009"), String)
                                Case "Param010"
                                    RData(COUNTER).Param010 = CType(Reader.Item("Param010"), String)
                                Case "Param011"
                                    RData(COUNTER).Param011 = CType(Reader.Item("Param011"), String)
                                Case "Param012"
                                    RData(COUNTER).Param012 = CType(Reader.Item("Param012"), String)
                                Case "Param013"
                                    RData(COUNTER).Param013 = CType(Reader.Item("Param013"), String)
                                Case "Param014"
                                    RData(COUNTER).Param014 = CType(Reader.Item("Param014"), String)
                                Case "Param015"
                                    RData(COUNTER).Param015 = CType(Reader.Item("Param015"), String)
                                Case "Param016"
                                    RData(COUNTER).Param016 = CType(Reader.Item("Param016"), String)
                                Case "Param017"
                                    RData(COUNTER).Param017 = CType(Reader.Item("Param017"), String)
                                Case "Param018"
                                    RData(COUNTER).Param018 = CType(Reader.Item("Param018"), String)
                                Case "Param019"
                                    RData(COUNTER).Param019 = CType(Reader.Item("Param019"), String)
                                Case "Param020"
                                    RData(COUNTER).Param020 = CType(Reader.Item("Param020"), String)
                                Case "Param021"
                                    RData(COUNTER).Param021 = CType(Reader.Item("Param021"), String)
                                Case "Param022"
                                    RData(COUNTER).Param022 = CType(Reader.Item("Param022"), String)
                                Case "Param023"
                                    RData(COUNTER).Param023 = CType(Reader.Item("Param023"), String)

                            End Select
                        End If
                    End With


                Next i
            Loop
            Reader.Close()

            ' COUNTER stays 0 when the first read finds no rows even though the count query
            ' reported some, for example if rows changed between the two queries. That case
            ' returns 10000.
            If COUNTER = 0 Then
                ret = 10000
            End If

        Catch ex As SQLiteException
            ' The SQLite error code is returned unchanged, and _lastErrorMessage is not updated on
            ' this path. Only the general Catch records a message.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        Finally
            ' Closes the reader when an exception left it open. After the normal Close above this
            ' does nothing, because IsClosed is already True.
            If Reader IsNot Nothing AndAlso Not Reader.IsClosed Then Reader.Close()
        End Try

        LoadZuDimRecords = ret

    End Function
    ''' <summary>
    ''' Loads the tag-style control rows with TblID equal to kid, then the six member tag styles of
    ''' each row. Return codes follow LoadZuDimRecords, except that the first failing tag-style load sets ret.
    ''' </summary>
    Private Function LoadTagStCtrlRecords(ByVal kid As Integer, ByRef RData() As ScadTagStCtrlxStructure, Optional ByVal TempFlag As Boolean = False) As Integer

        Dim ret As Integer
        Dim i As Integer
        Dim COUNTER As Integer
        Dim wData As ScadTagStCtrlxStructure
        Dim SQLString As String
        Dim COND As String
        Dim tblNAME As String
        Dim Reader As SQLiteDataReader = Nothing
        Dim RecordNum As Integer
        Dim ColName As String

        ret = 0
        tblNAME = ""
        SQLString = ""
        COND = ""

        ' Uses the same table choice as LoadZuDimRecords. TempFlag is also passed on to every
        ' LoadTagStRecord call, so the control rows and their tag styles come from the same set of
        ' tables.
        If TempFlag = True Then
            tblNAME = "TblScadTagStCtrl"
        Else
            tblNAME = "ScadTagStCtrl"
        End If

        COND = " WHERE TblID=" & kid
        SQLString = "Select * FROM " & tblNAME & COND
        RecordNum = GetRecordNumber(tblNAME, COND)
        ' When nothing matches, the method returns 0 without loading any tag styles.
        If RecordNum < 1 Then
            ReDim RData(0)
            LoadTagStCtrlRecords = ret
            Exit Function
        Else
            ReDim RData(RecordNum)
        End If
        For i = 1 To RecordNum
            RData(i) = New ScadTagStCtrlxStructure
        Next

        Try
            'SQL実行
            _command.CommandText = SQLString
            Reader = _command.ExecuteReader

            COUNTER = 0

            Do
                Reader.Read()
                If Reader.HasRows = False Then
                    Exit Do
                End If

                COUNTER = COUNTER + 1
                For i = 0 To Reader.FieldCount - 1

                    With wData
                        If Reader.IsDBNull(i) = False Then
                            ColName = Reader.GetName(i)
                            ' Only the four control columns are copied here. The six tag-style
                            ' members of each row are filled afterwards from the ScadTagSt table.
                            Select Case ColName
                                Case "TblID"
                                    RData(COUNTER).TblID = CType(Reader.Item("TblID"), Integer)
                                Case "TableNo"
                                    RData(COUNTER).TableNo = CType(Reader.Item("TableNo"), Integer)
                                Case "TableName"
                                    RData(COUNTER).TableName = CType(Reader.Item("TableName"), String)
                                Case "UseFlag"
                                    RData(COUNTER).UseFlag = CType(Reader.Item("UseFlag"), String)

                            End Select
                        End If
                    End With


                Next i
            Loop
            ' The reader must be closed before the nested loads below, because LoadTagStRecord
            ' sets CommandText on the same _command and opens its own reader on it.
            Reader.Close()

            If COUNTER = 0 Then
                ret = 10000
            Else
                ' Each control row gets six tag styles, Kind 1 to 6, for foundation, column, beam,
                ' slab, curtain wall and opening. ret keeps the first nonzero result of these
                ' calls, so a 10000 or SQLite code from an earlier load is returned even when
                ' later loads succeed.
                Dim rc As Integer
                ' w runs over the rows actually read, 1 to COUNTER. Each row's TblID and TableNo,
                ' copied above, are the keys for its six lookups; if either column was NULL, the
                ' key is whatever value the fresh instance holds.
                For w = 1 To COUNTER
                    '基礎　TagStStructure
                    rc = LoadTagStRecord(RData(w).TblID, RData(w).TableNo, 1, RData(w).TagKiso, TempFlag)
                    ' LoadTagStRecord catches its own exceptions, so a failed style load never
                    ' reaches the Catch blocks here and shows up only in rc. For example, with two
                    ' control rows where row 1 has no Kind 3 style, ret becomes 10000 at that call
                    ' and stays 10000 while the remaining nine loads still run and fill their
                    ' members.
                    If ret = 0 Then ret = rc
                    '柱　TagStStructure
                    rc = LoadTagStRecord(RData(w).TblID, RData(w).TableNo, 2, RData(w).TagRChari, TempFlag)
                    If ret = 0 Then ret = rc
                    '梁　TagStStructure
                    rc = LoadTagStRecord(RData(w).TblID, RData(w).TableNo, 3, RData(w).TagShari, TempFlag)
                    If ret = 0 Then ret = rc
                    'スラブ　TagStStructure
                    rc = LoadTagStRecord(RData(w).TblID, RData(w).TableNo, 4, RData(w).TagSlab, TempFlag)
                    If ret = 0 Then ret = rc
                    '帳壁　TagStStructure
                    rc = LoadTagStRecord(RData(w).TblID, RData(w).TableNo, 5, RData(w).TagTeiban, TempFlag)
                    If ret = 0 Then ret = rc
                    '開口　TagStStructure
                    rc = LoadTagStRecord(RData(w).TblID, RData(w).TableNo, 6, RData(w).TagKaiko, TempFlag)
                    If ret = 0 Then ret = rc
                Next

            End If

        Catch ex As SQLiteException
            ' A SQLite failure in the control query ends up here, and in that case no tag style is
            ' loaded for any row.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        Finally
            If Reader IsNot Nothing AndAlso Not Reader.IsClosed Then Reader.Close()
        End Try

        LoadTagStCtrlRecords = ret

    End Function

    ''' <summary>
    ''' Fills one tag-style structure from the row that matches TblID, TableNo and Kind. RData is
    ''' ByRef, so a caller's member such as RData(w).TagSlab receives the values directly. Returns 0
    ''' when a row is found, 10000 when none matches or a non-SQLite exception occurs, and otherwise
    ''' the SQLite error code.
    ''' </summary>
    Private Function LoadTagStRecord(ByVal kid As Integer, ByVal TableNo As Integer, ByVal Kind As Integer, ByRef RData As ScadTagStxStructure, Optional ByVal TempFlag As Boolean = False) As Integer

        Dim ret As Integer
        Dim SQLString As String
        Dim COND As String
        Dim tblNAME As String
        Dim Reader As SQLiteDataReader = Nothing
        Dim FileExist As Boolean
        Dim ColName As String

        ret = 0
        tblNAME = ""
        SQLString = ""
        COND = ""
        FileExist = False

        ' The table choice follows the caller's TempFlag, so a style is read from TblScadTagSt
        ' only when the control rows came from TblScadTagStCtrl.
        If TempFlag = True Then
            tblNAME = "TblScadTagSt"
        Else
            tblNAME = "ScadTagSt"
        End If

        ' For kid 5, TableNo 2 and Kind 4, this builds " WHERE TblID=5 AND TableNo=2 AND Kind=4".
        COND = " WHERE TblID=" & kid & " AND " &
                            "TableNo=" & TableNo & " AND " &
                            "Kind=" & Kind
        SQLString = "Select * FROM " & tblNAME & COND

        Try
            'SQL実行
            _command.CommandText = SQLString
            Reader = _command.ExecuteReader
            ' Only the first result row is read; any further rows with the same three keys are
            ' ignored.
            Reader.Read()

            ' When no row matches, RData is left untouched and FileExist stays False, which turns
            ' into return code 10000 below.
            If Reader.HasRows = True Then
                For i = 0 To Reader.FieldCount - 1
                    With RData
                        If Reader.IsDBNull(i) = False Then
                            ColName = Reader.GetName(i)
                            Select Case ColName
                                Case "TblID"
                                    RData.TblID = CType(Reader.Item("TblID"), Integer)
                                Case "TableNo"
                                    RData.TableNo = CType(Reader.Item("TableNo"), Integer)
                                Case "Kind"
                                    RData.Kind = CType(Reader.Item("Kind"), Integer)
                                Case "MojiSizeB"
                                    RData.MojiSizeB = CType(Reader.Item("MojiSizeB"), Double)
                                Case "MojiSizeBspace"
                                    RData.MojiSizeBspace = CType(Reader.Item("MojiSizeBspace"), Double)
                                Case "MojiSizeBratio"
                                    RData.MojiSizeBratio = CType(Reader.Item("MojiSizeBratio"), Double)
                                Case "MojiSizeS"
                                    RData.MojiSizeS = CType(Reader.Item("MojiSizeS"), Double)
                                Case "MojiSizeSspace"
                                    RData.MojiSizeSspace = CType(Reader.Item("MojiSizeSspace"), Double)
                                Case "MojiSizeSratio"
                                    RData.MojiSizeSratio = CType(Reader.Item("MojiSizeSratio"), Double)
                                Case "MojiSizeN"
                                    RData.MojiSizeN = CType(Reader.Item("MojiSizeN"), Double)
                                Case "MojiSizeNspace"
                                    RData.MojiSizeNspace = CType(Reader.Item("MojiSizeNspace"), Double)
                                Case "MojiSizeNratio"
                                    RData.MojiSizeNratio = CType(Reader.Item("MojiSizeNratio"), Double)
                                Case "TagStyle1"
                                    RData.TagStyle1 = CType(Reader.Item("TagStyle1"), Integer)
                                Case "TagStyle2"
                                    RData.TagStyle2 = CType(Reader.Item("TagStyle2"), Integer)
                                Case "TagStyleSunpo"
                                    RData.TagStyleSunpo = CType(Reader.Item("TagStyleSunpo"), Double)
                                Case "ItemType1"
                                    RData.ItemType1 = CType(Reader.Item("ItemType1"), Integer)
                                Case "ItemType2"
                                    RData.ItemType2 = CType(Reader.Item("ItemType2"), Integer)
                                Case "ItemOnOff1"
                                    RData.ItemOnOff1 = CType(Reader.Item("ItemOnOff1"), Integer)
                                ' Several columns have short names that differ from the fields
                                ' they fill: T1 and T2 fill TagLength1 and TagLength2, H1 to H4
                                ' fill Height1 to Height4, and i1 and i2 fill IndentSize1 and
                                ' IndentSize2. TagLength1 and TagLength2 are converted to Integer,
                                ' while the heights and indents are converted to Double.
                                Case "T1"
                                    RData.TagLength1 = CType(Reader.Item("T1"), Integer)
                                Case "T2"
                                    RData.TagLength2 = CType(Reader.Item("T2"), Integer)
                                Case "H1"
                                    RData.Height1 = CType(Reader.Item("H1"), Double)
                                Case "H2"
                                    RData.Height2 = CType(Reader.Item("H2"), Double)
                                Case "H3"
                                    RData.Height3 = CType(Reader.Item("H3"), Double)
                                Case "H4"
                                    RData.Height4 = CType(Reader.Item("H4"), Double)
                                Case "i1"
                                    RData.IndentSize1 = CType(Reader.Item("i1"), Double)
                                Case "i2"
                                    RData.IndentSize2 = CType(Reader.Item("i2"), Double)
                                Case "Pos1"
                                    RData.Pos1 = CType(Reader.Item("Pos1"), Integer)
                                Case "Pos2"
                                    RData.Pos2 = CType(Reader.Item("Pos2"), Integer)

                            End Select
                        End If
                    End With
                Next
                ' This is set only after every column has been copied. A conversion failure above
                ' jumps to the Catch and leaves FileExist False, although fields copied before the
                ' failure remain in RData.
                FileExist = True

            End If

            Reader.Close()

            If FileExist = False Then
                ret = 10000
            End If

        Catch ex As SQLiteException
            ' The caller keeps the first nonzero code it receives, so this SQLite code can become
            ' the overall result of LoadTagStCtrlRecords.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        Finally
            If Reader IsNot Nothing AndAlso Not Reader.IsClosed Then Reader.Close()
        End Try


        LoadTagStRecord = ret

    End Function

End Class
End Namespace
