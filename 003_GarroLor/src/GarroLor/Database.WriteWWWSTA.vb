' Writes an array of WWWSTA records into the SQLite database, one INSERT per record, and picks one
' of three column layouts from a Flag value. WriteWWWSTA first prepares the table through
' CreateWwwstaTable. It then builds a parameterized INSERT whose column list and placeholder list
' grow in the same order for the chosen layout. For each record it fills the shared _command's
' parameters and executes the statement. The connection is opened and closed around the work only
' when AutoAccess is set, and a zero result leads on to UpdateJobInfo and WriteArrays.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "メンバ変数"

#End Region

#Region "WWWSTAテーブル"
    ''' <summary>
    ''' Returns 0 on success, the SQLiteException error code on a database error, or 10000 when an
    ''' insert reports no rows or another exception occurs. Flag 0 writes the full layout of every
    ''' record. Flag 1 writes only records with KIND 'WWW', using the first detail group, and Flag 2
    ''' writes only 'OWW' records, using the second group. wdata is read from index 1 upward, so
    ''' element 0 is never written.
    ''' </summary>
    Public Function WriteWWWSTA(ByVal Flag As Integer, ByVal wdata() As FileFormat.WWWSTAxStructure) As Integer

        ' Starting at 0 means both the early exits below and a run in which the filter skips every
        ' record report success.
        WriteWWWSTA = 0

        'テーブル名セット
        Dim Tbl As String = ""

        '自動開閉する設定なら開く
        If AutoAccess = True Then
            ' Every return path below closes the connection again when AutoAccess is set.
            Open()
        End If

        ' Tbl is the KIND value a record must carry to be written under Flag 1 or 2, and it is
        ' also what CreateWwwstaTable receives; Flag 0 passes an empty string and applies no KIND
        ' filter.
        If Flag = 0 Then
            Tbl = ""
        ElseIf Flag = 1 Then
            Tbl = "WWW"
        ElseIf Flag = 2 Then
            Tbl = "OWW"
        End If

        ' Called before the input checks, so a null or empty wdata still leaves the table
        ' prepared.
        CreateWwwstaTable(Tbl)

        ' A null array returns 0 without executing anything. It also skips UpdateJobInfo and
        ' WriteArrays, because the function exits before reaching them.
        If wdata Is Nothing Then
            If AutoAccess = True Then
                Close()
            End If
            Exit Function
        End If
        ' A UBound below 1 means the array holds at most element 0, which the loop never reads;
        ' for example, a one-element array (UBound 0) returns 0 here.
        If UBound(wdata) < 1 Then
            If AutoAccess = True Then
                Close()
            End If
            Exit Function
        End If

        Dim sSQL As String
        ' The target is WWWSTA for every Flag. The column list and the VALUES list are built by
        ' parallel If blocks, so a column added to one block must be added at the same position in
        ' the matching placeholder block and in the parameter block below.
        sSQL = "INSERT INTO WWWSTA("
        sSQL = sSQL & "ID,"
        sSQL = sSQL & "Fugo,"
        sSQL = sSQL & "KIND,"
        sSQL = sSQL & "OIB,"
        sSQL = sSQL & "ATU,"
        sSQL = sSQL & "JYU,"
        sSQL = sSQL & "HTyp,"
        ' Flag 1 layout: the seven common columns plus 19 more, ending with ActiveFlag, for 26
        ' columns in all.
        If Flag = 1 Then
            sSQL = sSQL & "TOTEK_KEI1,"
            sSQL = sSQL & "TOTEK_KEI2,"
            sSQL = sSQL & "TOTEK_PIT,"
            sSQL = sSQL & "YOTEK_KEI1,"
            sSQL = sSQL & "YOTEK_KEI2,"
            sSQL = sSQL & "YOTEK_PIT,"
            sSQL = sSQL & "TITEK_KEI1,"
            sSQL = sSQL & "TITEK_KEI2,"
            sSQL = sSQL & "TITEK_PIT,"
            sSQL = sSQL & "YITEK_KEI1,"
            sSQL = sSQL & "YITEK_KEI2,"
            sSQL = sSQL & "YITEK_PIT,"
            sSQL = sSQL & "OpenTTEK_NUM,"
            sSQL = sSQL & "OpenTTEK_KEI,"
            sSQL = sSQL & "OpenYTEK_NUM,"
            sSQL = sSQL & "OpenYTEK_KEI,"
            sSQL = sSQL & "OpenNTEK_NUM,"
            sSQL = sSQL & "OpenNTEK_KEI,"
            sSQL = sSQL & "ActiveFlag)"
        ElseIf Flag = 0 Then
            sSQL = sSQL & "TOTEK_KEI1,"
            sSQL = sSQL & "TOTEK_KEI2,"
            sSQL = sSQL & "TOTEK_PIT,"
            sSQL = sSQL & "YOTEK_KEI1,"
            sSQL = sSQL & "YOTEK_KEI2,"
            sSQL = sSQL & "YOTEK_PIT,"
            sSQL = sSQL & "TITEK_KEI1,"
            sSQL = sSQL & "TITEK_KEI2,"
            sSQL = sSQL & "TITEK_PIT,"
            sSQL = sSQL & "YITEK_KEI1,"
            sSQL = sSQL & "YITEK_KEI2,"
            sSQL = sSQL & "YITEK_PIT,"
            sSQL = sSQL & "OpenTTEK_NUM,"
            sSQL = sSQL & "OpenTTEK_KEI,"
            sSQL = sSQL & "OpenYTEK_NUM,"
            sSQL = sSQL & "OpenYTEK_KEI,"
            sSQL = sSQL & "OpenNTEK_NUM,"
            sSQL = sSQL & "OpenNTEK_KEI,"
            sSQL = sSQL & "ActiveFlag,"
            sSQL = sSQL & "SYU,"
            sSQL = sSQL & "T1OTEK_KEI1,"
            sSQL = sSQL & "T1OTEK_KEI2,"
            sSQL = sSQL & "T1OTEK_PIT,"
            sSQL = sSQL & "T2OTEK_KEI1,"
            sSQL = sSQL & "T2OTEK_KEI2,"
            sSQL = sSQL & "T2OTEK_PIT,"
            sSQL = sSQL & "T3OTEK_KEI1,"
            sSQL = sSQL & "T3OTEK_KEI2,"
            sSQL = sSQL & "T3OTEK_PIT,"
            sSQL = sSQL & "Y1OTEK_KEI1,"
            sSQL = sSQL & "Y1OTEK_KEI2,"
            sSQL = sSQL & "Y1OTEK_PIT,"
            sSQL = sSQL & "Y2OTEK_KEI1,"
            sSQL = sSQL & "Y2OTEK_KEI2,"
            sSQL = sSQL & "Y2OTEK_PIT,"
            sSQL = sSQL & "Y3OTEK_KEI1,"
            sSQL = sSQL & "Y3OTEK_KEI2,"
            sSQL = sSQL & "Y3OTEK_PIT,"
            sSQL = sSQL & "T1ITEK_KEI1,"
            sSQL = sSQL & "T1ITEK_KEI2,"
            sSQL = sSQL & "T1ITEK_PIT,"
            sSQL = sSQL & "T2ITEK_KEI1,"
            sSQL = sSQL & "T2ITEK_KEI2,"
            sSQL = sSQL & "T2ITEK_PIT,"
            sSQL = sSQL & "T3ITEK_KEI1,"
            sSQL = sSQL & "T3ITEK_KEI2,"
            sSQL = sSQL & "T3ITEK_PIT,"
            sSQL = sSQL & "Y1ITEK_KEI1,"
            sSQL = sSQL & "Y1ITEK_KEI2,"
            sSQL = sSQL & "Y1ITEK_PIT,"
            sSQL = sSQL & "Y2ITEK_KEI1,"
            sSQL = sSQL & "Y2ITEK_KEI2,"
            sSQL = sSQL & "Y2ITEK_PIT,"
            sSQL = sSQL & "Y3ITEK_KEI1,"
            sSQL = sSQL & "Y3ITEK_KEI2,"
            sSQL = sSQL & "Y3ITEK_PIT)"
        ElseIf Flag = 2 Then
            sSQL = sSQL & "SYU,"
            sSQL = sSQL & "T1OTEK_KEI1,"
            sSQL = sSQL & "T1OTEK_KEI2,"
            sSQL = sSQL & "T1OTEK_PIT,"
            sSQL = sSQL & "T2OTEK_KEI1,"
            sSQL = sSQL & "T2OTEK_KEI2,"
            sSQL = sSQL & "T2OTEK_PIT,"
            sSQL = sSQL & "T3OTEK_KEI1,"
            sSQL = sSQL & "T3OTEK_KEI2,"
            sSQL = sSQL & "T3OTEK_PIT,"
            sSQL = sSQL & "Y1OTEK_KEI1,"
            sSQL = sSQL & "Y1OTEK_KEI2,"
            sSQL = sSQL & "Y1OTEK_PIT,"
            sSQL = sSQL & "Y2OTEK_KEI1,"
            sSQL = sSQL & "Y2OTEK_KEI2,"
            sSQL = sSQL & "Y2OTEK_PIT,"
            sSQL = sSQL & "Y3OTEK_KEI1,"
            sSQL = sSQL & "Y3OTEK_KEI2,"
            sSQL = sSQL & "Y3OTEK_PIT,"
            sSQL = sSQL & "T1ITEK_KEI1,"
            sSQL = sSQL & "T1ITEK_KEI2,"
            sSQL = sSQL & "T1ITEK_PIT,"
            sSQL = sSQL & "T2ITEK_KEI1,"
            sSQL = sSQL & "T2ITEK_KEI2,"
            sSQL = sSQL & "T2ITEK_PIT,"
            sSQL = sSQL & "T3ITEK_KEI1,"
            sSQL = sSQL & "T3ITEK_KEI2,"
            sSQL = sSQL & "T3ITEK_PIT,"
            sSQL = sSQL & "Y1ITEK_KEI1,"
            sSQL = sSQL & "Y1ITEK_KEI2,"
            sSQL = sSQL & "Y1ITEK_PIT,"
            sSQL = sSQL & "Y2ITEK_KEI1,"
            sSQL = sSQL & "Y2ITEK_KEI2,"
            sSQL = sSQL & "Y2ITEK_PIT,"
            sSQL = sSQL & "Y3ITEK_KEI1,"
            sSQL = sSQL & "Y3ITEK_KEI2,"
            sSQL = sSQL & "Y3ITEK_PIT)"
        End If

        ' Placeholders repeat the column names with an @ prefix in the same order, and the
        ' parameters added in the loop use these exact names.
        sSQL = sSQL & " VALUES (  "
        sSQL = sSQL & "@ID,"
        sSQL = sSQL & "@Fugo,"
        sSQL = sSQL & "@KIND,"
        sSQL = sSQL & "@OIB,"
        sSQL = sSQL & "@ATU,"
        sSQL = sSQL & "@JYU,"
        sSQL = sSQL & "@HTyp,"
        If Flag = 1 Then
            sSQL = sSQL & "@TOTEK_KEI1,"
            sSQL = sSQL & "@TOTEK_KEI2,"
            sSQL = sSQL & "@TOTEK_PIT,"
            sSQL = sSQL & "@YOTEK_KEI1,"
            sSQL = sSQL & "@YOTEK_KEI2,"
            sSQL = sSQL & "@YOTEK_PIT,"
            sSQL = sSQL & "@TITEK_KEI1,"
            sSQL = sSQL & "@TITEK_KEI2,"
            sSQL = sSQL & "@TITEK_PIT,"
            sSQL = sSQL & "@YITEK_KEI1,"
            sSQL = sSQL & "@YITEK_KEI2,"
            sSQL = sSQL & "@YITEK_PIT,"
            sSQL = sSQL & "@OpenTTEK_NUM,"
            sSQL = sSQL & "@OpenTTEK_KEI,"
            sSQL = sSQL & "@OpenYTEK_NUM,"
            sSQL = sSQL & "@OpenYTEK_KEI,"
            sSQL = sSQL & "@OpenNTEK_NUM,"
            sSQL = sSQL & "@OpenNTEK_KEI,"
            sSQL = sSQL & "@ActiveFlag)"
        ElseIf Flag = 0 Then
            sSQL = sSQL & "@TOTEK_KEI1,"
            sSQL = sSQL & "@TOTEK_KEI2,"
            sSQL = sSQL & "@TOTEK_PIT,"
            sSQL = sSQL & "@YOTEK_KEI1,"
            sSQL = sSQL & "@YOTEK_KEI2,"
            sSQL = sSQL & "@YOTEK_PIT,"
            sSQL = sSQL & "@TITEK_KEI1,"
            sSQL = sSQL & "@TITEK_KEI2,"
            sSQL = sSQL & "@TITEK_PIT,"
            sSQL = sSQL & "@YITEK_KEI1,"
            sSQL = sSQL & "@YITEK_KEI2,"
            sSQL = sSQL & "@YITEK_PIT,"
            sSQL = sSQL & "@OpenTTEK_NUM,"
            sSQL = sSQL & "@OpenTTEK_KEI,"
            sSQL = sSQL & "@OpenYTEK_NUM,"
            sSQL = sSQL & "@OpenYTEK_KEI,"
            sSQL = sSQL & "@OpenNTEK_NUM,"
            sSQL = sSQL & "@OpenNTEK_KEI,"
            sSQL = sSQL & "@ActiveFlag,"
            sSQL = sSQL & "@SYU,"
            sSQL = sSQL & "@T1OTEK_KEI1,"
            sSQL = sSQL & "@T1OTEK_KEI2,"
            sSQL = sSQL & "@T1OTEK_PIT,"
            sSQL = sSQL & "@T2OTEK_KEI1,"
            sSQL = sSQL & "@T2OTEK_KEI2,"
            sSQL = sSQL & "@T2OTEK_PIT,"
            sSQL = sSQL & "@T3OTEK_KEI1,"
            sSQL = sSQL & "@T3OTEK_KEI2,"
            sSQL = sSQL & "@T3OTEK_PIT,"
            sSQL = sSQL & "@Y1OTEK_KEI1,"
            sSQL = sSQL & "@Y1OTEK_KEI2,"
            sSQL = sSQL & "@Y1OTEK_PIT,"
            sSQL = sSQL & "@Y2OTEK_KEI1,"
            sSQL = sSQL & "@Y2OTEK_KEI2,"
            sSQL = sSQL & "@Y2OTEK_PIT,"
            sSQL = sSQL & "@Y3OTEK_KEI1,"
            sSQL = sSQL & "@Y3OTEK_KEI2,"
            sSQL = sSQL & "@Y3OTEK_PIT,"
            sSQL = sSQL & "@T1ITEK_KEI1,"
            sSQL = sSQL & "@T1ITEK_KEI2,"
            sSQL = sSQL & "@T1ITEK_PIT,"
            sSQL = sSQL & "@T2ITEK_KEI1,"
            sSQL = sSQL & "@T2ITEK_KEI2,"
            sSQL = sSQL & "@T2ITEK_PIT,"
            sSQL = sSQL & "@T3ITEK_KEI1,"
            sSQL = sSQL & "@T3ITEK_KEI2,"
            sSQL = sSQL & "@T3ITEK_PIT,"
            sSQL = sSQL & "@Y1ITEK_KEI1,"
            sSQL = sSQL & "@Y1ITEK_KEI2,"
            sSQL = sSQL & "@Y1ITEK_PIT,"
            sSQL = sSQL & "@Y2ITEK_KEI1,"
            sSQL = sSQL & "@Y2ITEK_KEI2,"
            sSQL = sSQL & "@Y2ITEK_PIT,"
            sSQL = sSQL & "@Y3ITEK_KEI1,"
            sSQL = sSQL & "@Y3ITEK_KEI2,"
            sSQL = sSQL & "@Y3ITEK_PIT)"
        ElseIf Flag = 2 Then
            sSQL = sSQL & "@SYU,"
            sSQL = sSQL & "@T1OTEK_KEI1,"
            sSQL = sSQL & "@T1OTEK_KEI2,"
            sSQL = sSQL & "@T1OTEK_PIT,"
            sSQL = sSQL & "@T2OTEK_KEI1,"
            sSQL = sSQL & "@T2OTEK_KEI2,"
            sSQL = sSQL & "@T2OTEK_PIT,"
            sSQL = sSQL & "@T3OTEK_KEI1,"
            sSQL = sSQL & "@T3OTEK_KEI2,"
            sSQL = sSQL & "@T3OTEK_PIT,"
            sSQL = sSQL & "@Y1OTEK_KEI1,"
            sSQL = sSQL & "@Y1OTEK_KEI2,"
            sSQL = sSQL & "@Y1OTEK_PIT,"
            sSQL = sSQL & "@Y2OTEK_KEI1,"
            sSQL = sSQL & "@Y2OTEK_KEI2,"
            sSQL = sSQL & "@Y2OTEK_PIT,"
            sSQL = sSQL & "@Y3OTEK_KEI1,"
            sSQL = sSQL & "@Y3OTEK_KEI2,"
            sSQL = sSQL & "@Y3OTEK_PIT,"
            sSQL = sSQL & "@T1ITEK_KEI1,"
            sSQL = sSQL & "@T1ITEK_KEI2,"
            sSQL = sSQL & "@T1ITEK_PIT,"
            sSQL = sSQL & "@T2ITEK_KEI1,"
            sSQL = sSQL & "@T2ITEK_KEI2,"
            sSQL = sSQL & "@T2ITEK_PIT,"
            sSQL = sSQL & "@T3ITEK_KEI1,"
            sSQL = sSQL & "@T3ITEK_KEI2,"
            sSQL = sSQL & "@T3ITEK_PIT,"
            sSQL = sSQL & "@Y1ITEK_KEI1,"
            sSQL = sSQL & "@Y1ITEK_KEI2,"
            sSQL = sSQL & "@Y1ITEK_PIT,"
            sSQL = sSQL & "@Y2ITEK_KEI1,"
            sSQL = sSQL & "@Y2ITEK_KEI2,"
            sSQL = sSQL & "@Y2ITEK_PIT,"
            sSQL = sSQL & "@Y3ITEK_KEI1,"
            sSQL = sSQL & "@Y3ITEK_KEI2,"
            sSQL = sSQL & "@Y3ITEK_PIT)"
        End If

        Try
            Dim c As Integer
            ' MaxID counts only the records that pass the KIND filter, so IDs run consecutively
            ' from 1 whatever the gaps in wdata. For example, with Flag 1 and KIND values 'WWW',
            ' 'OWW', 'WWW' at indexes 1 to 3, indexes 1 and 3 are written with IDs 1 and 2.
            Dim MaxID As Integer = 0
            For c = 1 To UBound(wdata)
                ' With Flag 0 the first test is false, so every record is written whatever its
                ' KIND; with Flag 1 or 2 only an exact match with Tbl passes.
                If Flag > 0 And wdata(c).KIND <> Tbl Then
                    Continue For
                Else
                    MaxID = MaxID + 1
                End If

                ' The same _command object is reused for every record, so its parameters are
                ' cleared first; otherwise each Add would append a second parameter with the same
                ' name.
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int16).Value = MaxID
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(c).Fugo
                _command.Parameters.Add("@KIND", DbType.String).Value = wdata(c).KIND
                ' Several columns take a differently named field: OIB from Position, ATU from
                ' UpperLength, JYU from LowerLength and HTyp from HeadType.
                _command.Parameters.Add("@OIB", DbType.String).Value = wdata(c).Position
                _command.Parameters.Add("@ATU", DbType.Double).Value = wdata(c).UpperLength
                _command.Parameters.Add("@JYU", DbType.Double).Value = wdata(c).LowerLength
                _command.Parameters.Add("@HTyp", DbType.String).Value = wdata(c).HeadType
                ' Flags 0 and 1 both need this group, and YOTEK and YITEK are filled from
                ' BottomOuterPlate and BottomInnerPlate. Each plate group carries two string KEI
                ' values and a double PIT.
                If Flag <> 2 Then
                    _command.Parameters.Add("@TOTEK_KEI1", DbType.String).Value = wdata(c).TOTEK.KEI1
                    _command.Parameters.Add("@TOTEK_KEI2", DbType.String).Value = wdata(c).TOTEK.KEI2
                    _command.Parameters.Add("@TOTEK_PIT", DbType.Double).Value = wdata(c).TOTEK.PIT
                    _command.Parameters.Add("@YOTEK_KEI1", DbType.String).Value = wdata(c).BottomOuterPlate.KEI1
                    _command.Parameters.Add("@YOTEK_KEI2", DbType.String).Value = wdata(c).BottomOuterPlate.KEI2
                    _command.Parameters.Add("@YOTEK_PIT", DbType.Double).Value = wdata(c).BottomOuterPlate.PIT
                    _command.Parameters.Add("@TITEK_KEI1", DbType.String).Value = wdata(c).TITEK.KEI1
                    _command.Parameters.Add("@TITEK_KEI2", DbType.String).Value = wdata(c).TITEK.KEI2
                    _command.Parameters.Add("@TITEK_PIT", DbType.Double).Value = wdata(c).TITEK.PIT
                    _command.Parameters.Add("@YITEK_KEI1", DbType.String).Value = wdata(c).BottomInnerPlate.KEI1
                    _command.Parameters.Add("@YITEK_KEI2", DbType.String).Value = wdata(c).BottomInnerPlate.KEI2
                    _command.Parameters.Add("@YITEK_PIT", DbType.Double).Value = wdata(c).BottomInnerPlate.PIT
                    _command.Parameters.Add("@OpenTTEK_NUM", DbType.Int16).Value = wdata(c).OpenTTEK.NUM
                    _command.Parameters.Add("@OpenTTEK_KEI", DbType.String).Value = wdata(c).OpenTTEK.KEI
                    _command.Parameters.Add("@OpenYTEK_NUM", DbType.Int16).Value = wdata(c).OpenYTEK.NUM
                    _command.Parameters.Add("@OpenYTEK_KEI", DbType.String).Value = wdata(c).OpenYTEK.KEI
                    _command.Parameters.Add("@OpenNTEK_NUM", DbType.Int16).Value = wdata(c).OpenNTEK.NUM
                    _command.Parameters.Add("@OpenNTEK_KEI", DbType.String).Value = wdata(c).OpenNTEK.KEI
                    _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(c).ActiveFlag
                End If
                ' Flags 0 and 2 both need this group, so Flag 0 gets both groups and its parameter
                ' count matches its 63 placeholders; SYU comes from SteelKind.
                If Flag <> 1 Then
                    _command.Parameters.Add("@SYU", DbType.String).Value = wdata(c).SteelKind
                    _command.Parameters.Add("@T1OTEK_KEI1", DbType.String).Value = wdata(c).T1OTEK.KEI1
                    _command.Parameters.Add("@T1OTEK_KEI2", DbType.String).Value = wdata(c).T1OTEK.KEI2
                    _command.Parameters.Add("@T1OTEK_PIT", DbType.Double).Value = wdata(c).T1OTEK.PIT
                    _command.Parameters.Add("@T2OTEK_KEI1", DbType.String).Value = wdata(c).T2OTEK.KEI1
                    _command.Parameters.Add("@T2OTEK_KEI2", DbType.String).Value = wdata(c).T2OTEK.KEI2
                    _command.Parameters.Add("@T2OTEK_PIT", DbType.Double).Value = wdata(c).T2OTEK.PIT
                    _command.Parameters.Add("@T3OTEK_KEI1", DbType.String).Value = wdata(c).T3OTEK.KEI1
                    _command.Parameters.Add("@T3OTEK_KEI2", DbType.String).Value = wdata(c).T3OTEK.KEI2
                    _command.Parameters.Add("@T3OTEK_PIT", DbType.Double).Value = wdata(c).T3OTEK.PIT
                    _command.Parameters.Add("@Y1OTEK_KEI1", DbType.String).Value = wdata(c).Y1OTEK.KEI1
                    _command.Parameters.Add("@Y1OTEK_KEI2", DbType.String).Value = wdata(c).Y1OTEK.KEI2
                    _command.Parameters.Add("@Y1OTEK_PIT", DbType.Double).Value = wdata(c).Y1OTEK.PIT
                    _command.Parameters.Add("@Y2OTEK_KEI1", DbType.String).Value = wdata(c).Y2OTEK.KEI1
                    _command.Parameters.Add("@Y2OTEK_KEI2", DbType.String).Value = wdata(c).Y2OTEK.KEI2
                    _command.Parameters.Add("@Y2OTEK_PIT", DbType.Double).Value = wdata(c).Y2OTEK.PIT
                    _command.Parameters.Add("@Y3OTEK_KEI1", DbType.String).Value = wdata(c).Y3OTEK.KEI1
                    _command.Parameters.Add("@Y3OTEK_KEI2", DbType.String).Value = wdata(c).Y3OTEK.KEI2
                    _command.Parameters.Add("@Y3OTEK_PIT", DbType.Double).Value = wdata(c).Y3OTEK.PIT
                    _command.Parameters.Add("@T1ITEK_KEI1", DbType.String).Value = wdata(c).T1ITEK.KEI1
                    _command.Parameters.Add("@T1ITEK_KEI2", DbType.String).Value = wdata(c).T1ITEK.KEI2
                    _command.Parameters.Add("@T1ITEK_PIT", DbType.Double).Value = wdata(c).T1ITEK.PIT
                    _command.Parameters.Add("@T2ITEK_KEI1", DbType.String).Value = wdata(c).T2ITEK.KEI1
                    _command.Parameters.Add("@T2ITEK_KEI2", DbType.String).Value = wdata(c).T2ITEK.KEI2
                    _command.Parameters.Add("@T2ITEK_PIT", DbType.Double).Value = wdata(c).T2ITEK.PIT
                    _command.Parameters.Add("@T3ITEK_KEI1", DbType.String).Value = wdata(c).T3ITEK.KEI1
                    _command.Parameters.Add("@T3ITEK_KEI2", DbType.String).Value = wdata(c).T3ITEK.KEI2
                    _command.Parameters.Add("@T3ITEK_PIT", DbType.Double).Value = wdata(c).T3ITEK.PIT
                    _command.Parameters.Add("@Y1ITEK_KEI1", DbType.String).Value = wdata(c).Y1ITEK.KEI1
                    _command.Parameters.Add("@Y1ITEK_KEI2", DbType.String).Value = wdata(c).Y1ITEK.KEI2
                    _command.Parameters.Add("@Y1ITEK_PIT", DbType.Double).Value = wdata(c).Y1ITEK.PIT
                    _command.Parameters.Add("@Y2ITEK_KEI1", DbType.String).Value = wdata(c).Y2ITEK.KEI1
                    _command.Parameters.Add("@Y2ITEK_KEI2", DbType.String).Value = wdata(c).Y2ITEK.KEI2
                    _command.Parameters.Add("@Y2ITEK_PIT", DbType.Double).Value = wdata(c).Y2ITEK.PIT
                    _command.Parameters.Add("@Y3ITEK_KEI1", DbType.String).Value = wdata(c).Y3ITEK.KEI1
                    _command.Parameters.Add("@Y3ITEK_KEI2", DbType.String).Value = wdata(c).Y3ITEK.KEI2
                    _command.Parameters.Add("@Y3ITEK_PIT", DbType.Double).Value = wdata(c).Y3ITEK.PIT
                End If

                _command.CommandText = sSQL
                ' ExecuteNonQuery returns the number of rows the INSERT affected.
                WriteWWWSTA = _command.ExecuteNonQuery()

                '終端処理
                If WriteWWWSTA > 0 Then
                    ' The result is overwritten on every record, so after the loop it reflects the
                    ' last record executed: a positive row count becomes 0, and a zero count
                    ' becomes 10000.
                    WriteWWWSTA = 0
                ElseIf WriteWWWSTA = 0 Then
                    WriteWWWSTA = 10000
                End If
            Next c

        Catch ex As SQLiteException
            ' Any exception ends the loop at the failing record, and records inserted before it
            ' are not removed by this method. A database error returns the SQLite error code.
            WriteWWWSTA = ex.ErrorCode
        Catch ex As Exception
            ' Other failures keep their message in _lastErrorMessage and return the general
            ' failure code 10000.
            _lastErrorMessage = ex.Message
            WriteWWWSTA = 10000
        End Try

        ' Only failure is recorded here, because this method never sets _succeeded to True; an
        ' earlier failure therefore stays flagged.
        If WriteWWWSTA <> 0 Then _succeeded = False

        '自動開閉する設定なら閉じる
        If AutoAccess = True Then
            ' Closed before the follow-up calls below, so when AutoAccess is set, UpdateJobInfo
            ' and WriteArrays run after the connection has been closed.
            Call Close()
        End If

        '正常登録の場合はアップデート
        If WriteWWWSTA = 0 Then
            ' Runs only for a zero result, which includes a run where no record matched the
            ' filter.
            Call UpdateJobInfo()

            ' The argument to WriteArrays is the inverse of StaChangePolyCalc1: False when the
            ' development flag is set, True otherwise.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 = True Then
                WriteArrays(False)
            Else
                WriteArrays(True)
            End If

        End If

    End Function

#End Region

End Class
End Namespace
