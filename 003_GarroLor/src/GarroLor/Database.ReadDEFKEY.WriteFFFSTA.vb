' Moves two kinds of records between an SQLite database and FileFormat structures. ReadDEFKEY
' loads the DEFKEY table's name/keyword/comment rows into one structure that has a fixed field per
' member name, and CreateDefkeyTable defines that table. WriteFFFSTA inserts a 1-based array of
' structures into FFFSTA, one parameterised row at a time. Both public methods open the connection
' on entry and close it before returning when AutoAccess is True, and they run their SQL through
' the shared _command. They return 0 for success, an SQLite error code, or 10000, and clear
' _succeeded on any nonzero result.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Fills rdata from DEFKEY and returns a status code; rdata is replaced with a fresh structure
    ''' first, so fields with no matching row keep the structure's default values and none of the
    ''' caller's earlier contents survive.
    ''' </summary>
    Public Function ReadDEFKEY(ByRef rdata As FileFormat.DEFKEYxStructure) As Integer
        Dim Code As Integer = 0
        Dim ColNo As Integer
        ' Receives the BuzaiName column, whose value decides which field of rdata the row is
        ' written into.
        Dim KousaName As String = String.Empty '工作名
        Dim BuzaiKey As String = String.Empty '図面上のキーワード
        Dim Comment As String = String.Empty 'コメント
        Dim Cnt As Integer
        Dim Sql As String
        rdata = New FileFormat.DEFKEYxStructure

        If AutoAccess = True Then Open()
        ' An empty table is not an error: when GetRecordNumber reports fewer than one record, the
        ' method closes under AutoAccess and returns 0 with rdata left at its defaults.
        Cnt = GetRecordNumber("DEFKEY", "")
        If Cnt < 1 Then
            If AutoAccess = True Then Close()
            Return 0
        End If

        ' The loop below picks values by column name, so the method does not depend on the column
        ' order SELECT * returns and ignores any extra columns.
        Sql = "SELECT * FROM DEFKEY"
        Try
            _command.CommandText = Sql
            Dim r As SQLiteDataReader = _command.ExecuteReader()
            ' Cnt is reused here as a row counter starting at 1; after the loop, a value below 2
            ' means no row was processed.
            Cnt = 1
            Do
                r.Read()
                If r.HasRows = False Then Exit Do
                ' Reset for each row so that a NULL column yields an empty string instead of the
                ' previous row's value.
                KousaName = String.Empty
                BuzaiKey = String.Empty
                Comment = String.Empty
                For ColNo = 0 To r.FieldCount - 1
                    ' NULL columns are skipped, which leaves the matching variable empty for this
                    ' row.
                    If r.IsDBNull(ColNo) = True Then Continue For
                    Select Case r.GetName(ColNo)
                        Case "BuzaiName"
                            KousaName = CStr(r("BuzaiName"))
                        Case "BuzaiKey"
                            BuzaiKey = CStr(r("BuzaiKey"))
                        Case "Comment"
                            Comment = CStr(r("Comment"))
                    End Select
                Next
                ' Each recognised name writes BuzaiKey and Comment into its own field of rdata,
                ' and a name not listed here is read but ignored. BuzaiName is the table's primary
                ' key, so each field receives at most one row; if a duplicate name did arrive, the
                ' later row would overwrite the earlier one.
                Select Case KousaName
                    Case "基礎"
                        rdata.Foundation.BuzaiKey = BuzaiKey
                        rdata.Foundation.Comment = Comment
                    Case "基礎柱"
                        rdata.FoundationColumn.BuzaiKey = BuzaiKey
                        rdata.FoundationColumn.Comment = Comment
                    Case "根巻"
                        rdata.ColumnBaseWrap.BuzaiKey = BuzaiKey
                        rdata.ColumnBaseWrap.Comment = Comment
                    Case "柱"
                        rdata.Column2.BuzaiKey = BuzaiKey
                        rdata.Column2.Comment = Comment
                    Case "間柱"
                        rdata.Stud.BuzaiKey = BuzaiKey
                        rdata.Stud.Comment = Comment
                    Case "基礎梁"
                        rdata.FoundationGirder.BuzaiKey = BuzaiKey
                        rdata.FoundationGirder.Comment = Comment
                    Case "片持基礎梁"
                        rdata.CantileverFoundationGirder.BuzaiKey = BuzaiKey
                        rdata.CantileverFoundationGirder.Comment = Comment
                    Case "梁"
                        rdata.Girder2.BuzaiKey = BuzaiKey
                        rdata.Girder2.Comment = Comment
                    Case "片持梁"
                        rdata.CantileverGirder.BuzaiKey = BuzaiKey
                        rdata.CantileverGirder.Comment = Comment
                    Case "基礎小梁"
                        rdata.FoundationBeam.BuzaiKey = BuzaiKey
                        rdata.FoundationBeam.Comment = Comment
                    Case "片持基礎小梁"
                        rdata.CantileverFoundationBeam.BuzaiKey = BuzaiKey
                        rdata.CantileverFoundationBeam.Comment = Comment
                    Case "小梁"
                        rdata.Beam2.BuzaiKey = BuzaiKey
                        rdata.Beam2.Comment = Comment
                    Case "片持小梁"
                        rdata.CantileverBeam.BuzaiKey = BuzaiKey
                        rdata.CantileverBeam.Comment = Comment
                    Case "一般壁"
                        rdata.Wall2.BuzaiKey = BuzaiKey
                        rdata.Wall2.Comment = Comment
                    Case "地下壁"
                        rdata.BasementWall.BuzaiKey = BuzaiKey
                        rdata.BasementWall.Comment = Comment
                    Case "開口"
                        rdata.Opening.BuzaiKey = BuzaiKey
                        rdata.Opening.Comment = Comment
                    Case "ブレース"
                        rdata.BRAC.BuzaiKey = BuzaiKey
                        rdata.BRAC.Comment = Comment
                    Case "一般スラブ"
                        rdata.Slab2.BuzaiKey = BuzaiKey
                        rdata.Slab2.Comment = Comment
                    Case "中空スラブ"
                        rdata.VOID.BuzaiKey = BuzaiKey
                        rdata.VOID.Comment = Comment
                    Case "床組"
                        rdata.FloorFraming.BuzaiKey = BuzaiKey
                        rdata.FloorFraming.Comment = Comment
                    Case "壁組"
                        rdata.KABEG.BuzaiKey = BuzaiKey
                        rdata.KABEG.Comment = Comment
                    Case "垂直ブレース組"
                        rdata.VerticalBraceFraming.BuzaiKey = BuzaiKey
                        rdata.VerticalBraceFraming.Comment = Comment
                    Case "柱継手"
                        rdata.ColumnSplice.BuzaiKey = BuzaiKey
                        rdata.ColumnSplice.Comment = Comment
                    Case "梁継手"
                        rdata.GirderSplice.BuzaiKey = BuzaiKey
                        rdata.GirderSplice.Comment = Comment
                    Case "小梁仕口"
                        rdata.BeamConnection.BuzaiKey = BuzaiKey
                        rdata.BeamConnection.Comment = Comment
                End Select
                Cnt = Cnt + 1
            Loop
            ' The record count already said at least one row exists, so reaching here with no
            ' processed row is reported as failure 10000.
            If Cnt < 2 Then
                Code = 10000
            End If
            r.Close()
        Catch ex1 As SQLiteException
            ' SQLite failures return the provider's error code; any other exception returns 10000
            ' and keeps its message in _lastErrorMessage for the caller.
            Code = ex1.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Code = 10000
        End Try
        If Code <> 0 Then _succeeded = False

        ' Every exception is caught above, so this close runs on every path after the query,
        ' failed or not.
        If AutoAccess = True Then Close()
        Return Code

    End Function
    ''' <summary>
    ''' Creates DEFKEY only if it is absent, so calling it on an existing database keeps the stored
    ''' rows. BuzaiName is the primary key, which enforces one keyword/comment pair per member name.
    ''' SQLite does not enforce the lengths in TEXT(n) and uses the declared type only for affinity.
    ''' Returns False if running the statement throws, and True otherwise.
    ''' </summary>
    Private Function CreateDefkeyTable() As Boolean
        Dim Sql As String
        CreateDefkeyTable = True
        Sql = "CREATE TABLE  IF NOT EXISTS DEFKEY( "
        Sql = Sql & "BuzaiName TEXT(4) Primary Key,"
        Sql = Sql & "BuzaiKey TEXT(8) ,"
        Sql = Sql & "Comment TEXT(10) )"
        Try
            _command.CommandText = Sql
            ' ClearTable runs only when ExecuteNonQuery reports a negative count.
            If _command.ExecuteNonQuery < 0 Then ClearTable("DEFKEY")
        Catch ex As Exception
            CreateDefkeyTable = False
        End Try

    End Function
    ''' <summary>
    ''' Inserts wdata(1) through wdata(UBound(wdata)) into FFFSTA; element 0 is never written.
    ''' Returns 0 on success, an SQLite error code, or 10000.
    ''' </summary>
    Public Function WriteFFFSTA(ByVal wdata() As FileFormat.FFFSTAxStructure, Optional HistoryFlag As Boolean = False) As Integer
        Dim i As Integer
        Dim Code As Integer = 0
        Dim Sql As String
        If AutoAccess = True Then Open()
        ' The table is ensured before the empty-input check, so even a call with no rows leaves
        ' FFFSTA in place.
        CreateFFFSTATable()
        ' A Nothing array, or one whose only element is index 0, writes nothing and returns 0, and
        ' the refresh at the end is skipped.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess = True Then Close()
            Return Code
        End If

        ' The column list and the placeholder list must stay the same length and in the same
        ' order; adding a column means adding it to both lists and adding a matching
        ' Parameters.Add in the loop.
        Sql = "INSERT INTO FFFSTA("
        Sql = Sql & "ID,"
        Sql = Sql & "Fugo,"
        Sql = Sql & "Type,"
        Sql = Sql & "KUIT,"
        Sql = Sql & "KEI,"
        Sql = Sql & "KEI2,"
        Sql = Sql & "KEI3,"
        Sql = Sql & "PIT,"
        Sql = Sql & "Aki,"
        Sql = Sql & "KUIL,"
        Sql = Sql & "KUIDep,"
        Sql = Sql & "KUIM,"
        Sql = Sql & "DXY,"
        Sql = Sql & "BB1,"
        Sql = Sql & "BB2,"
        Sql = Sql & "FH1,"
        Sql = Sql & "FH2,"
        Sql = Sql & "STE,"
        Sql = Sql & "GRI,"
        Sql = Sql & "DKIN_YNUM,"
        Sql = Sql & "DKIN_YKEI,"
        Sql = Sql & "DKIN_TNUM,"
        Sql = Sql & "DKIN_TKEI,"
        Sql = Sql & "DKIN_NNUM,"
        Sql = Sql & "DKIN_NKEI,"
        Sql = Sql & "UKIN_YNUM,"
        Sql = Sql & "UKIN_YKEI,"
        Sql = Sql & "UKIN_TNUM,"
        Sql = Sql & "UKIN_TKEI,"
        Sql = Sql & "UKIN_NNUM,"
        Sql = Sql & "UKIN_NKEI,"
        Sql = Sql & "CX,"
        Sql = Sql & "CY,"
        Sql = Sql & "ex,"
        Sql = Sql & "ey,"
        Sql = Sql & "Typ,"
        Sql = Sql & "KSOU,"
        Sql = Sql & "KLVL,"
        Sql = Sql & "ActiveFlag,"
        Sql = Sql & "TunagiKEI,"
        Sql = Sql & "TunagiNUM)"
        Sql = Sql & " VALUES (  "
        Sql = Sql & "@ID,"
        Sql = Sql & "@Fugo,"
        Sql = Sql & "@Type,"
        Sql = Sql & "@KUIT,"
        Sql = Sql & "@KEI,"
        Sql = Sql & "@KEI2,"
        Sql = Sql & "@KEI3,"
        Sql = Sql & "@PIT,"
        Sql = Sql & "@Aki,"
        Sql = Sql & "@KUIL,"
        Sql = Sql & "@KUIDep,"
        Sql = Sql & "@KUIM,"
        Sql = Sql & "@DXY,"
        Sql = Sql & "@BB1,"
        Sql = Sql & "@BB2,"
        Sql = Sql & "@FH1,"
        Sql = Sql & "@FH2,"
        Sql = Sql & "@STE,"
        Sql = Sql & "@GRI,"
        Sql = Sql & "@DKIN_YNUM,"
        Sql = Sql & "@DKIN_YKEI,"
        Sql = Sql & "@DKIN_TNUM,"
        Sql = Sql & "@DKIN_TKEI,"
        Sql = Sql & "@DKIN_NNUM,"
        Sql = Sql & "@DKIN_NKEI,"
        Sql = Sql & "@UKIN_YNUM,"
        Sql = Sql & "@UKIN_YKEI,"
        Sql = Sql & "@UKIN_TNUM,"
        Sql = Sql & "@UKIN_TKEI,"
        Sql = Sql & "@UKIN_NNUM,"
        Sql = Sql & "@UKIN_NKEI,"
        Sql = Sql & "@CX,"
        Sql = Sql & "@CY,"
        Sql = Sql & "@ex,"
        Sql = Sql & "@ey,"
        Sql = Sql & "@Typ,"
        Sql = Sql & "@KSOU,"
        Sql = Sql & "@KLVL,"
        Sql = Sql & "@ActiveFlag,"
        Sql = Sql & "@TunagiKEI,"
        Sql = Sql & "@TunagiNUM)"

        Try
            For i = 1 To UBound(wdata)
                ' The same command object is reused for each row, so the parameters are cleared
                ' first; without this, the previous row's parameter names would still be present
                ' when this row adds them again.
                _command.Parameters.Clear()
                ' ID is taken from the array index rather than from the structure, so wdata(3),
                ' for example, is stored with ID 3.
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(i).Fugo
                _command.Parameters.Add("@Type", DbType.Int16).Value = wdata(i).Type
                _command.Parameters.Add("@KUIT", DbType.Int16).Value = wdata(i).KUIT
                _command.Parameters.Add("@KEI", DbType.Double).Value = wdata(i).KEI
                _command.Parameters.Add("@KEI2", DbType.Double).Value = wdata(i).KEI2
                _command.Parameters.Add("@KEI3", DbType.Double).Value = wdata(i).KEI3
                _command.Parameters.Add("@PIT", DbType.Double).Value = wdata(i).PIT
                _command.Parameters.Add("@Aki", DbType.Double).Value = wdata(i).Aki
                _command.Parameters.Add("@KUIL", DbType.Double).Value = wdata(i).KUIL
                _command.Parameters.Add("@KUIDep", DbType.Double).Value = wdata(i).KUIDep
                _command.Parameters.Add("@KUIM", DbType.Int16).Value = wdata(i).KUIM
                _command.Parameters.Add("@DXY", DbType.String).Value = wdata(i).DXY
                _command.Parameters.Add("@BB1", DbType.Double).Value = wdata(i).BB1
                _command.Parameters.Add("@BB2", DbType.Double).Value = wdata(i).BB2
                _command.Parameters.Add("@FH1", DbType.Double).Value = wdata(i).FH1
                _command.Parameters.Add("@FH2", DbType.Double).Value = wdata(i).FH2
                _command.Parameters.Add("@STE", DbType.Double).Value = wdata(i).STE
                _command.Parameters.Add("@GRI", DbType.Double).Value = wdata(i).GRI
                ' The DKIN and UKIN sub-structures are flattened into six columns each: an Int16
                ' count and a text value for each of the Y, T and N pairs.
                _command.Parameters.Add("@DKIN_YNUM", DbType.Int16).Value = wdata(i).DKIN.YNUM
                _command.Parameters.Add("@DKIN_YKEI", DbType.String).Value = wdata(i).DKIN.YKEI
                _command.Parameters.Add("@DKIN_TNUM", DbType.Int16).Value = wdata(i).DKIN.TNUM
                _command.Parameters.Add("@DKIN_TKEI", DbType.String).Value = wdata(i).DKIN.TKEI
                _command.Parameters.Add("@DKIN_NNUM", DbType.Int16).Value = wdata(i).DKIN.NNUM
                _command.Parameters.Add("@DKIN_NKEI", DbType.String).Value = wdata(i).DKIN.NKEI
                _command.Parameters.Add("@UKIN_YNUM", DbType.Int16).Value = wdata(i).UKIN.YNUM
                _command.Parameters.Add("@UKIN_YKEI", DbType.String).Value = wdata(i).UKIN.YKEI
                _command.Parameters.Add("@UKIN_TNUM", DbType.Int16).Value = wdata(i).UKIN.TNUM
                _command.Parameters.Add("@UKIN_TKEI", DbType.String).Value = wdata(i).UKIN.TKEI
                _command.Parameters.Add("@UKIN_NNUM", DbType.Int16).Value = wdata(i).UKIN.NNUM
                _command.Parameters.Add("@UKIN_NKEI", DbType.String).Value = wdata(i).UKIN.NKEI
                _command.Parameters.Add("@CX", DbType.Double).Value = wdata(i).CX
                _command.Parameters.Add("@CY", DbType.Double).Value = wdata(i).CY
                _command.Parameters.Add("@ex", DbType.Double).Value = wdata(i).ex
                _command.Parameters.Add("@ey", DbType.Double).Value = wdata(i).ey
                _command.Parameters.Add("@Typ", DbType.String).Value = wdata(i).Typ
                _command.Parameters.Add("@KSOU", DbType.String).Value = wdata(i).KSOU
                _command.Parameters.Add("@KLVL", DbType.Double).Value = wdata(i).KLVL
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(i).ActiveFlag
                _command.Parameters.Add("@TunagiKEI", DbType.String).Value = wdata(i).TunagiKEI
                _command.Parameters.Add("@TunagiNUM", DbType.Int16).Value = wdata(i).TunagiNUM

                _command.CommandText = Sql
                ' ExecuteNonQuery returns the number of rows inserted. A positive count becomes 0,
                ' a count of 0 becomes 10000, and a negative value is kept as the return code.
                ' Code holds the result of the most recent row only.
                Code = _command.ExecuteNonQuery()
                If Code > 0 Then
                    Code = 0
                ElseIf Code = 0 Then
                    Code = 10000
                End If
            Next
        Catch ex1 As SQLiteException
            ' An exception stops the loop at the failing row, and rows inserted earlier in this
            ' call are not removed here.
            Code = ex1.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Code = 10000
        End Try

        If Code <> 0 Then _succeeded = False
        If AutoAccess = True Then Close()
        ' The refresh runs only on success and after the connection has been closed under
        ' AutoAccess, so it cannot rely on a connection opened by this method.
        If Code = 0 Then
            UpdateJobInfo()
            ' The development flag chooses the argument passed to WriteArrays: False when
            ' StaChangePolyCalc1 is set, and True otherwise.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 = True Then
                WriteArrays(False) 'ZC断面更新の追加による一括更新コスト増のため無効化
            Else
                WriteArrays(True)
            End If
        End If
        Return Code
    End Function

End Class
End Namespace
