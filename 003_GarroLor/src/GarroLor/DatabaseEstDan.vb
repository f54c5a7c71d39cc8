' Writes estimate drawing layout and drawing-list settings into SQLite through the shared _command
' of the partial Database class. WriteEstDanmenLayoutC is the only public entry point here. It
' opens and closes the connection itself when AutoAccess is set, prepares its table, and inserts
' the rows whose KIND matches Flag. It then either clears _succeeded or calls UpdateJobInfo. The
' private Save*Record helpers each insert one structure into one of two table names chosen by tmp,
' and they need a connection the caller has already opened. Every method refills the same _command
' parameter collection, so two inserts must never run at the same time.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    '社内図面印刷レイアウト|書込み|Ｃ断面表写真（内）寸法
    Public Function WriteEstDanmenLayoutC(ByVal Flag As Integer, ByVal wdata() As FileFormat.EstDanLayWidCxStructure) As Integer
        ' tblname holds the KIND code used both as the argument to CreateEstDanmenLayoutCTable and
        ' as the row filter below; a Flag outside 1 to 3 leaves it as String.Empty.
        Dim tblname As String = String.Empty
        Dim str As String
        ' The INSERT always targets this fixed table whatever Flag is; Flag only decides which
        ' rows are written and which name goes to CreateEstDanmenLayoutCTable.
        Dim SysTblName As String = "EstDanLayWidC"
        ' Return convention shared by every method in this file: 0 for success, the
        ' SQLiteException ErrorCode for a database error, and 10000 for any other exception (or,
        ' here only, for an insert that affected zero rows).
        Dim myErr As Integer = 0
        ' Example: Flag 2 gives tblname "CCC", so only elements whose KIND is "CCC" are inserted.
        Select Case Flag
            Case 1
                tblname = "FCC"
            Case 2
                tblname = "CCC"
            Case 3
                tblname = "PPP"
        End Select
        ' With AutoAccess the method owns the connection lifetime, so each exit path below closes
        ' what is opened here: the early return and the normal end.
        If AutoAccess Then Open()
        ' The table call comes before the data check, so it runs even when wdata turns out to be
        ' empty and nothing is inserted.
        CreateEstDanmenLayoutCTable(tblname)
        ' The array is read as 1-based and slot 0 is never written. A Nothing array or one with
        ' UBound 0 (a single element) returns 0 at once, without touching _succeeded and without
        ' calling UpdateJobInfo.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            Return myErr
        End If
        ' The SQL text is built once and reused for every row, and values go in only as named
        ' parameters; each column pairs with a placeholder by position in the two lists, so any
        ' edit must change both lists the same way.
        str = "INSERT INTO " & SysTblName & "("
        str = str & "ID,"
        str = str & "KIND,"
        str = str & "OrderNo,"
        str = str & "Fugo,"
        str = str & "Width)"
        str = str & " VALUES (  "
        str = str & "@ID,"
        str = str & "@KIND,"
        str = str & "@OrderNo,"
        str = str & "@Fugo,"
        str = str & "@Width)"
        Try
            ' n2 is the last valid index, so the loop below visits wdata(1) through wdata(n2)
            ' inclusive.
            Dim n2 As Integer = UBound(wdata)
            Dim zz As Integer = 0
            For i As Integer = 1 To n2
                ' With Flag above 0, rows whose KIND differs from tblname are skipped; with Flag 0
                ' or negative every row is written. VB's And evaluates both sides, so wdata(i) is
                ' read even when Flag is not positive.
                If Flag > 0 And wdata(i).KIND <> tblname Then
                    Continue For
                End If
                ' zz counts only the rows actually written, so IDs run 1, 2, 3 with no gaps.
                ' Example: KINDs "FCC", "CCC", "FCC" in slots 1 to 3 with Flag 1 insert two rows
                ' with IDs 1 and 2; the "CCC" row is skipped and uses no number.
                zz += 1
                ' Clearing is required because _command is shared; without it each Add would pile
                ' up another parameter of the same name left from the previous row or from another
                ' method.
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int16).Value = zz
                _command.Parameters.Add("@KIND", DbType.String).Value = wdata(i).KIND
                ' OrderNo is sent as DbType.Int16, and so is @ID just above.
                _command.Parameters.Add("@OrderNo", DbType.Int16).Value = wdata(i).OrderNo
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(i).Fugo
                _command.Parameters.Add("@Width", DbType.Double).Value = wdata(i).Width
                '
                _command.CommandText = str
                ' ExecuteNonQuery returns the number of rows affected, which the code below maps
                ' to a status code.
                myErr = _command.ExecuteNonQuery()
                ' The status is overwritten on every pass, so after a full loop it reflects the
                ' last row executed. An exception leaves the loop at once, and rows inserted
                ' before it stay written.
                If myErr > 0 Then
                    myErr = 0
                ElseIf myErr = 0 Then
                    myErr = 10000
                End If
            Next i
        Catch ex As SQLiteException
            ' A SQLiteException sets only the code, so _lastErrorMessage keeps whatever it held
            ' before.
            myErr = ex.ErrorCode
        Catch ex As Exception
            ' Only non-SQLite exceptions record their message, and they share the single code
            ' 10000.
            _lastErrorMessage = ex.Message
            myErr = 10000
        End Try
        ' This method only ever clears _succeeded; it never sets it back to True.
        If myErr <> 0 Then
            _succeeded = False
        End If
        ' Close runs before UpdateJobInfo, so with AutoAccess that call happens after the
        ' connection used for the inserts has been closed.
        If AutoAccess Then Close()
        ' UpdateJobInfo runs only when the final status is 0, so a failed or zero-row write leaves
        ' the job information as it was.
        If myErr = 0 Then
            UpdateJobInfo()
        End If
        ' Assigning to the function name returns the status; the value is the same one that
        ' decided _succeeded and UpdateJobInfo above.
        WriteEstDanmenLayoutC = myErr
    End Function

    ''' <summary>
    ''' Inserts one drawing-list record into the CJJ table. It neither opens nor closes the
    ''' connection and never touches _succeeded, so the caller must open the connection first and
    ''' interpret the returned code itself.
    ''' </summary>
    Private Function SaveCjjRecord(ByVal tID As Integer, ByVal xdata As FileFormat.EstZumenListCJJxStructure, ByVal tmp As Boolean) As Integer
        Dim rtn As Integer
        Dim myErr As Integer = 0
        Dim str As String
        Dim tbl As String

        ' The table name always comes from one of two fixed literals, never from input: tmp True
        ' selects the Tbl-prefixed table, False the plain one.
        If tmp Then
            tbl = "TblEstZumenListCJJ"
        Else
            tbl = "EstZumenListCJJ"
        End If

        ' A Nothing record returns 0 and inserts nothing, so the caller sees the same result as a
        ' successful insert.
        If xdata Is Nothing Then
            rtn = myErr
        Else
            ' Columns and placeholders pair by position. Adding a field means editing the column
            ' list, the VALUES list and the parameter block below, all three in step.
            str = "INSERT INTO " & tbl & "("
            str = str & "TblID,"
            str = str & "Title,"
            str = str & "Scale,"
            str = str & "WakuWidth1,"
            str = str & "WakuWidth2,"
            str = str & "WakuHeight1,"
            str = str & "WakuHeight2,"
            str = str & "WakuHeight3,"
            str = str & "WakuHeight4,"
            str = str & "Item1OnOff1,"
            str = str & "Item1OnOff2,"
            str = str & "Item1OnOff3,"
            str = str & "Item1OnOff4,"
            str = str & "Item1OnOff5,"
            str = str & "Item1OnOff6,"
            str = str & "Item1OnOff7,"
            str = str & "Item1OnOff8,"
            str = str & "Item1OnOff9,"
            str = str & "Item1OnOff10,"
            str = str & "Item1Order1,"
            str = str & "Item1Order2,"
            str = str & "Item1Order3,"
            str = str & "Item1Order4,"
            str = str & "Item1Order5,"
            str = str & "Item1Order6,"
            str = str & "Item1Order7,"
            str = str & "Item1Order8,"
            str = str & "Item1Order9,"
            str = str & "Item1Order10,"
            str = str & "ItemText1,"
            str = str & "ItemText2,"
            str = str & "ItemText3,"
            str = str & "ItemText4,"
            str = str & "ItemText5,"
            str = str & "ItemText6,"
            str = str & "ItemText7,"
            str = str & "ItemText8,"
            str = str & "ItemText9,"
            str = str & "ItemText10,"
            str = str & "ItemText11,"
            str = str & "ItemText12,"
            str = str & "ItemText13,"
            str = str & "ItemText14,"
            str = str & "ItemText15,"
            str = str & "ItemText16,"
            str = str & "ItemText17,"
            str = str & "ItemText18,"
            str = str & "ItemText19,"
            str = str & "DanMsize,"
            str = str & "AutoCalcSize)"
            str = str & " VALUES (  "
            str = str & "@TblID,"
            str = str & "@Title,"
            str = str & "@Scale,"
            str = str & "@WakuWidth1,"
            str = str & "@WakuWidth2,"
            str = str & "@WakuHeight1,"
            str = str & "@WakuHeight2,"
            str = str & "@WakuHeight3,"
            str = str & "@WakuHeight4,"
            str = str & "@Item1OnOff1,"
            str = str & "@Item1OnOff2,"
            str = str & "@Item1OnOff3,"
            str = str & "@Item1OnOff4,"
            str = str & "@Item1OnOff5,"
            str = str & "@Item1OnOff6,"
            str = str & "@Item1OnOff7,"
            str = str & "@Item1OnOff8,"
            str = str & "@Item1OnOff9,"
            str = str & "@Item1OnOff10,"
            str = str & "@Item1Order1,"
            str = str & "@Item1Order2,"
            str = str & "@Item1Order3,"
            str = str & "@Item1Order4,"
            str = str & "@Item1Order5,"
            str = str & "@Item1Order6,"
            str = str & "@Item1Order7,"
            str = str & "@Item1Order8,"
            str = str & "@Item1Order9,"
            str = str & "@Item1Order10,"
            str = str & "@ItemText1,"
            str = str & "@ItemText2,"
            str = str & "@ItemText3,"
            str = str & "@ItemText4,"
            str = str & "@ItemText5,"
            str = str & "@ItemText6,"
            str = str & "@ItemText7,"
            str = str & "@ItemText8,"
            str = str & "@ItemText9,"
            str = str & "@ItemText10,"
            str = str & "@ItemText11,"
            str = str & "@ItemText12,"
            str = str & "@ItemText13,"
            str = str & "@ItemText14,"
            str = str & "@ItemText15,"
            str = str & "@ItemText16,"
            str = str & "@ItemText17,"
            str = str & "@ItemText18,"
            str = str & "@ItemText19,"
            str = str & "@DanMsize,"
            str = str & "@AutoCalcSize)"
            Try
                ' Parameters are cleared first because _command is shared with every other writer
                ' in this class.
                _command.Parameters.Clear()
                ' tID is stored in TblID unchanged; this method does not check its value.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = tID
                _command.Parameters.Add("@Title", DbType.String).Value = xdata.Title
                _command.Parameters.Add("@Scale", DbType.Double).Value = xdata.Scale
                _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = xdata.WakuWidth1
                _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = xdata.WakuWidth2
                _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = xdata.WakuHeight1
                _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = xdata.WakuHeight2
                _command.Parameters.Add("@WakuHeight3", DbType.Double).Value = xdata.WakuHeight3
                _command.Parameters.Add("@WakuHeight4", DbType.Double).Value = xdata.WakuHeight4
                ' The on/off and order fields are all sent as DbType.Int16, while sizes such as
                ' Scale and the Waku values are sent as Double.
                _command.Parameters.Add("@Item1OnOff1", DbType.Int16).Value = xdata.Item1OnOff1
                _command.Parameters.Add("@Item1OnOff2", DbType.Int16).Value = xdata.Item1OnOff2
                _command.Parameters.Add("@Item1OnOff3", DbType.Int16).Value = xdata.Item1OnOff3
                _command.Parameters.Add("@Item1OnOff4", DbType.Int16).Value = xdata.Item1OnOff4
                _command.Parameters.Add("@Item1OnOff5", DbType.Int16).Value = xdata.Item1OnOff5
                _command.Parameters.Add("@Item1OnOff6", DbType.Int16).Value = xdata.Item1OnOff6
                _command.Parameters.Add("@Item1OnOff7", DbType.Int16).Value = xdata.Item1OnOff7
                _command.Parameters.Add("@Item1OnOff8", DbType.Int16).Value = xdata.Item1OnOff8
                _command.Parameters.Add("@Item1OnOff9", DbType.Int16).Value = xdata.Item1OnOff9
                _command.Parameters.Add("@Item1OnOff10", DbType.Int16).Value = xdata.Item1OnOff10
                _command.Parameters.Add("@Item1Order1", DbType.Int16).Value = xdata.Item1Order1
                _command.Parameters.Add("@Item1Order2", DbType.Int16).Value = xdata.Item1Order2
                _command.Parameters.Add("@Item1Order3", DbType.Int16).Value = xdata.Item1Order3
                _command.Parameters.Add("@Item1Order4", DbType.Int16).Value = xdata.Item1Order4
                _command.Parameters.Add("@Item1Order5", DbType.Int16).Value = xdata.Item1Order5
                _command.Parameters.Add("@Item1Order6", DbType.Int16).Value = xdata.Item1Order6
                _command.Parameters.Add("@Item1Order7", DbType.Int16).Value = xdata.Item1Order7
                _command.Parameters.Add("@Item1Order8", DbType.Int16).Value = xdata.Item1Order8
                _command.Parameters.Add("@Item1Order9", DbType.Int16).Value = xdata.Item1Order9
                _command.Parameters.Add("@Item1Order10", DbType.Int16).Value = xdata.Item1Order10
                _command.Parameters.Add("@ItemText1", DbType.String).Value = xdata.ItemText1
                _command.Parameters.Add("@ItemText2", DbType.String).Value = xdata.ItemText2
                _command.Parameters.Add("@ItemText3", DbType.String).Value = xdata.ItemText3
                _command.Parameters.Add("@ItemText4", DbType.String).Value = xdata.ItemText4
                _command.Parameters.Add("@ItemText5", DbType.String).Value = xdata.ItemText5
                _command.Parameters.Add("@ItemText6", DbType.String).Value = xdata.ItemText6
                _command.Parameters.Add("@ItemText7", DbType.String).Value = xdata.ItemText7
                _command.Parameters.Add("@ItemText8", DbType.String).Value = xdata.ItemText8
                _command.Parameters.Add("@ItemText9", DbType.String).Value = xdata.ItemText9
                _command.Parameters.Add("@ItemText10", DbType.String).Value = xdata.ItemText10
                _command.Parameters.Add("@ItemText11", DbType.String).Value = xdata.ItemText11
                _command.Parameters.Add("@ItemText12", DbType.String).Value = xdata.ItemText12
                _command.Parameters.Add("@ItemText13", DbType.String).Value = xdata.ItemText13
                _command.Parameters.Add("@ItemText14", DbType.String).Value = xdata.ItemText14
                _command.Parameters.Add("@ItemText15", DbType.String).Value = xdata.ItemText15
                _command.Parameters.Add("@ItemText16", DbType.String).Value = xdata.ItemText16
                _command.Parameters.Add("@ItemText17", DbType.String).Value = xdata.ItemText17
                _command.Parameters.Add("@ItemText18", DbType.String).Value = xdata.ItemText18
                _command.Parameters.Add("@ItemText19", DbType.String).Value = xdata.ItemText19
                _command.Parameters.Add("@DanMsize", DbType.Double).Value = xdata.DanMsize
                _command.Parameters.Add("@AutoCalcSize", DbType.Int16).Value = xdata.AutoCalcSize
                _command.CommandText = str
                ' ExecuteNonQuery returns the affected-row count; any positive count becomes 0.
                myErr = _command.ExecuteNonQuery()
                ' A zero affected-row count also stays 0 and is reported as success, unlike
                ' WriteEstDanmenLayoutC, which turns zero into 10000.
                If myErr > 0 Then
                    myErr = 0
                End If
            Catch ex As SQLiteException
                ' The SQLite error code is returned unchanged, and _lastErrorMessage is not
                ' updated for this case.
                myErr = ex.ErrorCode
            Catch ex As Exception
                ' Other exceptions record their message and return 10000, the same code
                ' WriteEstDanmenLayoutC uses.
                _lastErrorMessage = ex.Message
                myErr = 10000
            End Try
            rtn = myErr
        End If
        ' rtn is 0 for a Nothing record or a successful insert, and otherwise the error code from
        ' the Try block.
        SaveCjjRecord = rtn
    End Function

    ''' <summary>
    ''' Same insert pattern as SaveCjjRecord but for the GJJ structure, which has three WakuHeight
    ''' fields, nine on/off and nine order fields, and fourteen item texts; the caller must already
    ''' hold an open connection.
    ''' </summary>
    Private Function SaveGjjRecord(ByVal tID As Integer, ByVal xdata As FileFormat.EstZumenListGJJxStructure, ByVal tmp As Boolean) As Integer
        Dim rtn As Integer
        Dim myErr As Integer = 0
        Dim str As String
        Dim tbl As String

        ' tmp again picks between the Tbl-prefixed table and the plain one, using fixed literals
        ' only.
        If tmp Then
            tbl = "TblEstZumenListGJJ"
        Else
            tbl = "EstZumenListGJJ"
        End If

        ' A Nothing record returns 0 with no insert, which the caller cannot tell apart from
        ' success.
        If xdata Is Nothing Then
            rtn = myErr
        Else
            ' The column and placeholder lists must stay the same length and in the same order;
            ' they differ from the CJJ lists, so code cannot be copied between the two unchanged.
            str = "INSERT INTO " & tbl & "("
            str = str & "TblID,"
            str = str & "Title,"
            str = str & "Scale,"
            str = str & "WakuWidth1,"
            str = str & "WakuWidth2,"
            str = str & "WakuHeight1,"
            str = str & "WakuHeight2,"
            str = str & "WakuHeight3,"
            str = str & "Item1OnOff1,"
            str = str & "Item1OnOff2,"
            str = str & "Item1OnOff3,"
            str = str & "Item1OnOff4,"
            str = str & "Item1OnOff5,"
            str = str & "Item1OnOff6,"
            str = str & "Item1OnOff7,"
            str = str & "Item1OnOff8,"
            str = str & "Item1OnOff9,"
            str = str & "Item1Order1,"
            str = str & "Item1Order2,"
            str = str & "Item1Order3,"
            str = str & "Item1Order4,"
            str = str & "Item1Order5,"
            str = str & "Item1Order6,"
            str = str & "Item1Order7,"
            str = str & "Item1Order8,"
            str = str & "Item1Order9,"
            str = str & "ItemText1,"
            str = str & "ItemText2,"
            str = str & "ItemText3,"
            str = str & "ItemText4,"
            str = str & "ItemText5,"
            str = str & "ItemText6,"
            str = str & "ItemText7,"
            str = str & "ItemText8,"
            str = str & "ItemText9,"
            str = str & "ItemText10,"
            str = str & "ItemText11,"
            str = str & "ItemText12,"
            str = str & "ItemText13,"
            str = str & "ItemText14,"
            str = str & "DanMsize,"
            str = str & "AutoCalcSize)"
            str = str & " VALUES (  "
            str = str & "@TblID,"
            str = str & "@Title,"
            str = str & "@Scale,"
            str = str & "@WakuWidth1,"
            str = str & "@WakuWidth2,"
            str = str & "@WakuHeight1,"
            str = str & "@WakuHeight2,"
            str = str & "@WakuHeight3,"
            str = str & "@Item1OnOff1,"
            str = str & "@Item1OnOff2,"
            str = str & "@Item1OnOff3,"
            str = str & "@Item1OnOff4,"
            str = str & "@Item1OnOff5,"
            str = str & "@Item1OnOff6,"
            str = str & "@Item1OnOff7,"
            str = str & "@Item1OnOff8,"
            str = str & "@Item1OnOff9,"
            str = str & "@Item1Order1,"
            str = str & "@Item1Order2,"
            str = str & "@Item1Order3,"
            str = str & "@Item1Order4,"
            str = str & "@Item1Order5,"
            str = str & "@Item1Order6,"
            str = str & "@Item1Order7,"
            str = str & "@Item1Order8,"
            str = str & "@Item1Order9,"
            str = str & "@ItemText1,"
            str = str & "@ItemText2,"
            str = str & "@ItemText3,"
            str = str & "@ItemText4,"
            str = str & "@ItemText5,"
            str = str & "@ItemText6,"
            str = str & "@ItemText7,"
            str = str & "@ItemText8,"
            str = str & "@ItemText9,"
            str = str & "@ItemText10,"
            str = str & "@ItemText11,"
            str = str & "@ItemText12,"
            str = str & "@ItemText13,"
            str = str & "@ItemText14,"
            str = str & "@DanMsize,"
            str = str & "@AutoCalcSize)"
            Try
                ' The shared parameter collection is emptied before this record's values are
                ' bound.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = tID
                _command.Parameters.Add("@Title", DbType.String).Value = xdata.Title
                _command.Parameters.Add("@Scale", DbType.Double).Value = xdata.Scale
                _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = xdata.WakuWidth1
                _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = xdata.WakuWidth2
                _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = xdata.WakuHeight1
                _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = xdata.WakuHeight2
                _command.Parameters.Add("@WakuHeight3", DbType.Double).Value = xdata.WakuHeight3
                _command.Parameters.Add("@Item1OnOff1", DbType.Int16).Value = xdata.Item1OnOff1
                _command.Parameters.Add("@Item1OnOff2", DbType.Int16).Value = xdata.Item1OnOff2
                _command.Parameters.Add("@Item1OnOff3", DbType.Int16).Value = xdata.Item1OnOff3
                _command.Parameters.Add("@Item1OnOff4", DbType.Int16).Value = xdata.Item1OnOff4
                _command.Parameters.Add("@Item1OnOff5", DbType.Int16).Value = xdata.Item1OnOff5
                _command.Parameters.Add("@Item1OnOff6", DbType.Int16).Value = xdata.Item1OnOff6
                _command.Parameters.Add("@Item1OnOff7", DbType.Int16).Value = xdata.Item1OnOff7
                _command.Parameters.Add("@Item1OnOff8", DbType.Int16).Value = xdata.Item1OnOff8
                _command.Parameters.Add("@Item1OnOff9", DbType.Int16).Value = xdata.Item1OnOff9
                _command.Parameters.Add("@Item1Order1", DbType.Int16).Value = xdata.Item1Order1
                _command.Parameters.Add("@Item1Order2", DbType.Int16).Value = xdata.Item1Order2
                _command.Parameters.Add("@Item1Order3", DbType.Int16).Value = xdata.Item1Order3
                _command.Parameters.Add("@Item1Order4", DbType.Int16).Value = xdata.Item1Order4
                _command.Parameters.Add("@Item1Order5", DbType.Int16).Value = xdata.Item1Order5
                _command.Parameters.Add("@Item1Order6", DbType.Int16).Value = xdata.Item1Order6
                _command.Parameters.Add("@Item1Order7", DbType.Int16).Value = xdata.Item1Order7
                _command.Parameters.Add("@Item1Order8", DbType.Int16).Value = xdata.Item1Order8
                _command.Parameters.Add("@Item1Order9", DbType.Int16).Value = xdata.Item1Order9
                _command.Parameters.Add("@ItemText1", DbType.String).Value = xdata.ItemText1
                _command.Parameters.Add("@ItemText2", DbType.String).Value = xdata.ItemText2
                _command.Parameters.Add("@ItemText3", DbType.String).Value = xdata.ItemText3
                _command.Parameters.Add("@ItemText4", DbType.String).Value = xdata.ItemText4
                _command.Parameters.Add("@ItemText5", DbType.String).Value = xdata.ItemText5
                _command.Parameters.Add("@ItemText6", DbType.String).Value = xdata.ItemText6
                _command.Parameters.Add("@ItemText7", DbType.String).Value = xdata.ItemText7
                _command.Parameters.Add("@ItemText8", DbType.String).Value = xdata.ItemText8
                _command.Parameters.Add("@ItemText9", DbType.String).Value = xdata.ItemText9
                _command.Parameters.Add("@ItemText10", DbType.String).Value = xdata.ItemText10
                _command.Parameters.Add("@ItemText11", DbType.String).Value = xdata.ItemText11
                _command.Parameters.Add("@ItemText12", DbType.String).Value = xdata.ItemText12
                _command.Parameters.Add("@ItemText13", DbType.String).Value = xdata.ItemText13
                _command.Parameters.Add("@ItemText14", DbType.String).Value = xdata.ItemText14
                _command.Parameters.Add("@DanMsize", DbType.Double).Value = xdata.DanMsize
                _command.Parameters.Add("@AutoCalcSize", DbType.Int16).Value = xdata.AutoCalcSize
                _command.CommandText = str
                ' Any positive row count and a zero count both end as 0, so only an exception
                ' yields a nonzero result.
                myErr = _command.ExecuteNonQuery()
                If myErr > 0 Then
                    myErr = 0
                End If
            Catch ex As SQLiteException
                ' A database error returns its SQLite code without setting _lastErrorMessage.
                myErr = ex.ErrorCode
            Catch ex As Exception
                ' Any other exception stores its message and maps to 10000.
                _lastErrorMessage = ex.Message
                myErr = 10000
            End Try
            rtn = myErr
        End If
        ' The result is 0, a SQLite error code or 10000, and the caller decides whether it counts
        ' as failure.
        SaveGjjRecord = rtn
    End Function

    ''' <summary>
    ''' Inserts one SSS record. Unlike the CJJ and GJJ helpers it has no Scale, DanMsize,
    ''' AutoCalcSize, on/off or order columns, only a title, four widths, two heights and eleven
    ''' texts.
    ''' </summary>
    Private Function SaveSssRecord(ByVal tID As Integer, ByVal xdata As FileFormat.EstZumenListSSSxStructure, ByVal tmp As Boolean) As Integer
        Dim rtn As Integer
        Dim myErr As Integer = 0
        Dim str As String
        Dim tbl As String

        ' The Tbl-prefixed table is used when tmp is True, and the plain table otherwise.
        If tmp Then
            tbl = "TblEstZumenListSSS"
        Else
            tbl = "EstZumenListSSS"
        End If

        ' A Nothing record is treated as nothing to save and returns 0.
        If xdata Is Nothing Then
            rtn = myErr
        Else
            ' The eleven ItemText columns pair by position with the eleven placeholders after
            ' VALUES.
            str = "INSERT INTO " & tbl & "("
            str = str & "TblID,"
            str = str & "Title,"
            str = str & "WakuWidth1,"
            str = str & "WakuWidth2,"
            str = str & "WakuWidth3,"
            str = str & "WakuWidth4,"
            str = str & "WakuHeight1,"
            str = str & "WakuHeight2,"
            str = str & "ItemText1,"
            str = str & "ItemText2,"
            str = str & "ItemText3,"
            str = str & "ItemText4,"
            str = str & "ItemText5,"
            str = str & "ItemText6,"
            str = str & "ItemText7,"
            str = str & "ItemText8,"
            str = str & "ItemText9,"
            str = str & "ItemText10,"
            str = str & "ItemText11)"
            str = str & " VALUES (  "
            str = str & "@TblID,"
            str = str & "@Title,"
            str = str & "@WakuWidth1,"
            str = str & "@WakuWidth2,"
            str = str & "@WakuWidth3,"
            str = str & "@WakuWidth4,"
            str = str & "@WakuHeight1,"
            str = str & "@WakuHeight2,"
            str = str & "@ItemText1,"
            str = str & "@ItemText2,"
            str = str & "@ItemText3,"
            str = str & "@ItemText4,"
            str = str & "@ItemText5,"
            str = str & "@ItemText6,"
            str = str & "@ItemText7,"
            str = str & "@ItemText8,"
            str = str & "@ItemText9,"
            str = str & "@ItemText10,"
            str = str & "@ItemText11)"
            Try
                ' _command is shared, so stale parameters from an earlier insert are removed
                ' before binding.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = tID
                _command.Parameters.Add("@Title", DbType.String).Value = xdata.Title
                ' Every Waku value is bound as DbType.Double, and the title and texts as
                ' DbType.String.
                _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = xdata.WakuWidth1
                _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = xdata.WakuWidth2
                _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = xdata.WakuWidth3
                _command.Parameters.Add("@WakuWidth4", DbType.Double).Value = xdata.WakuWidth4
                _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = xdata.WakuHeight1
                _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = xdata.WakuHeight2
                _command.Parameters.Add("@ItemText1", DbType.String).Value = xdata.ItemText1
                _command.Parameters.Add("@ItemText2", DbType.String).Value = xdata.ItemText2
                _command.Parameters.Add("@ItemText3", DbType.String).Value = xdata.ItemText3
                _command.Parameters.Add("@ItemText4", DbType.String).Value = xdata.ItemText4
                _command.Parameters.Add("@ItemText5", DbType.String).Value = xdata.ItemText5
                _command.Parameters.Add("@ItemText6", DbType.String).Value = xdata.ItemText6
                _command.Parameters.Add("@ItemText7", DbType.String).Value = xdata.ItemText7
                _command.Parameters.Add("@ItemText8", DbType.String).Value = xdata.ItemText8
                _command.Parameters.Add("@ItemText9", DbType.String).Value = xdata.ItemText9
                _command.Parameters.Add("@ItemText10", DbType.String).Value = xdata.ItemText10
                _command.Parameters.Add("@ItemText11", DbType.String).Value = xdata.ItemText11
                _command.CommandText = str
                ' ExecuteNonQuery returns the affected-row count, which is then mapped to a status
                ' code.
                myErr = _command.ExecuteNonQuery()
                ' Only positive counts are reset explicitly; a zero count already equals 0 and
                ' also reads as success.
                If myErr > 0 Then
                    myErr = 0
                End If
            Catch ex As SQLiteException
                ' The SQLite error code is passed back unchanged.
                myErr = ex.ErrorCode
            Catch ex As Exception
                ' Non-SQLite failures keep their message in _lastErrorMessage and return 10000.
                _lastErrorMessage = ex.Message
                myErr = 10000
            End Try
            rtn = myErr
        End If
        SaveSssRecord = rtn
    End Function

    ''' <summary>
    ''' Inserts one record of bar names keyed by the D-number suffix of each field, bound as
    ''' DbType.String next to TblID, into the table chosen by tmp; the connection must already be
    ''' open.
    ''' </summary>
    Private Function SaveTekkinNameRecord(ByVal tID As Integer, ByVal xdata As FileFormat.EstZumenTekkinNamexStructure, ByVal tmp As Boolean) As Integer
        Dim rtn As Integer
        Dim myErr As Integer = 0
        Dim str As String
        Dim tbl As String

        ' The same tmp rule as the other helpers: the Tbl prefix when True, the plain name when
        ' False.
        If tmp Then
            tbl = "TblEstZumenTekkinName"
        Else
            tbl = "EstZumenTekkinName"
        End If

        ' A Nothing record skips the insert and reports 0.
        If xdata Is Nothing Then
            rtn = myErr
        Else
            ' Each TekName column must sit at the same position as its placeholder after VALUES,
            ' or the values would land in the wrong columns.
            str = "INSERT INTO " & tbl & "("
            str = str & "TblID,"
            str = str & "TekNameD10,"
            str = str & "TekNameD13,"
            str = str & "TekNameD16,"
            str = str & "TekNameD19,"
            str = str & "TekNameD22,"
            str = str & "TekNameD25,"
            str = str & "TekNameD29,"
            str = str & "TekNameD32,"
            str = str & "TekNameD35,"
            str = str & "TekNameD38,"
            str = str & "TekNameD41,"
            str = str & "TekNameD51)"
            str = str & " VALUES (  "
            str = str & "@TblID,"
            str = str & "@TekNameD10,"
            str = str & "@TekNameD13,"
            str = str & "@TekNameD16,"
            str = str & "@TekNameD19,"
            str = str & "@TekNameD22,"
            str = str & "@TekNameD25,"
            str = str & "@TekNameD29,"
            str = str & "@TekNameD32,"
            str = str & "@TekNameD35,"
            str = str & "@TekNameD38,"
            str = str & "@TekNameD41,"
            str = str & "@TekNameD51)"
            Try
                ' The shared parameter collection is cleared so that no parameter left from
                ' another insert is bound here.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = tID
                _command.Parameters.Add("@TekNameD10", DbType.String).Value = xdata.TekNameD10
                _command.Parameters.Add("@TekNameD13", DbType.String).Value = xdata.TekNameD13
                _command.Parameters.Add("@TekNameD16", DbType.String).Value = xdata.TekNameD16
                _command.Parameters.Add("@TekNameD19", DbType.String).Value = xdata.TekNameD19
                _command.Parameters.Add("@TekNameD22", DbType.String).Value = xdata.TekNameD22
                _command.Parameters.Add("@TekNameD25", DbType.String).Value = xdata.TekNameD25
                _command.Parameters.Add("@TekNameD29", DbType.String).Value = xdata.TekNameD29
                _command.Parameters.Add("@TekNameD32", DbType.String).Value = xdata.TekNameD32
                _command.Parameters.Add("@TekNameD35", DbType.String).Value = xdata.TekNameD35
                _command.Parameters.Add("@TekNameD38", DbType.String).Value = xdata.TekNameD38
                _command.Parameters.Add("@TekNameD41", DbType.String).Value = xdata.TekNameD41
                _command.Parameters.Add("@TekNameD51", DbType.String).Value = xdata.TekNameD51
                _command.CommandText = str
                ' ExecuteNonQuery returns the number of rows inserted.
                myErr = _command.ExecuteNonQuery()
                ' Zero and positive counts both end as 0, so a nonzero result here always comes
                ' from an exception.
                If myErr > 0 Then
                    myErr = 0
                End If
            Catch ex As SQLiteException
                ' The SQLite error code is returned as the status without a stored message.
                myErr = ex.ErrorCode
            Catch ex As Exception
                ' Any other exception stores its message and returns 10000.
                _lastErrorMessage = ex.Message
                myErr = 10000
            End Try
            rtn = myErr
        End If
        ' The status goes back to the caller, which decides how to treat a failure, since this
        ' helper leaves _succeeded as it is.
        SaveTekkinNameRecord = rtn
    End Function
End Class
End Namespace
