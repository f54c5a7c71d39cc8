' Loads every row of the CCCHP table from the shared SQLite connection into a caller-supplied,
' 1-based array of FileFormat.CCCHPxStructure. It counts the rows first, sizes and pre-fills the
' array, then copies each non-NULL column into the matching field by column name. The result is 0
' on success, 10000 when nothing could be read or an unexpected exception occurs, or the SQLite
' error code for a database failure. In auto-access mode the connection is opened and closed
' around the read, so the caller does not need to manage it.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.IO.File
Imports System.Data.SQLite
Imports SCLib
Namespace GarroLor
Partial Public Class Database

    '#######################################################
    ' 断面性状テーブル CCCHP 読み込み
    '
    '   CCCHPdata()  :  断面性状情報
    '
    '#######################################################

    Public Function ReadCCCHP(ByRef CCCHPdata() As FileFormat.CCCHPxStructure) As Integer

        ' Start from success; each failure path below overwrites this value, and only a nonzero
        ' value clears _succeeded at the end.
        ReadCCCHP = 0
        ' The caller always gets a valid array, even on an early return; with no rows it holds
        ' only the unused slot 0.
        ReDim CCCHPdata(0)

        ' ****** オートオープンモード *****
        If AutoAccess = True Then Open()

        Dim N As Integer
        ' The row count sizes the array in advance, so rows are counted before the SELECT below
        ' runs.
        Dim recordnum As Integer = GetRecordNumber("CCCHP", "")
        ' An empty table is not treated as an error: the function returns 0 with the one-slot
        ' array and leaves _succeeded unchanged.
        If recordnum < 1 Then
            ' ****** オートオープンモード *****
            If AutoAccess = True Then Close()
            ' Close is called above first so that auto-access mode does not leave the connection
            ' open on this early exit.
            Return 0
        End If
        ' Slot 0 is unused and data starts at index 1; for example, a count of 3 gives indices 0
        ' to 3, and rows fill 1 to 3.
        ReDim CCCHPdata(recordnum)
        For N = 1 To recordnum
            ' Each slot gets a fresh instance, so any column that is NULL or absent keeps the
            ' value set by New rather than being left unset.
            CCCHPdata(N) = New FileFormat.CCCHPxStructure
        Next

        ' Columns are matched by name below, so the column order returned by SELECT * does not
        ' matter.
        Dim query As String = "SELECT * FROM CCCHP"

        Dim dr As SQLiteDataReader = Nothing
        Try

            ' This reuses the class's shared _command object, so the connection behind it must
            ' already be open here.
            _command.CommandText = query
            dr = _command.ExecuteReader()

            ' recordnum is reused from here as the 1-based write cursor into CCCHPdata.
            recordnum = 1
            Do
                ' The return value of Read is not checked; the loop relies only on the HasRows
                ' test that follows.
                dr.Read()
                ' HasRows is False only when the result set is empty, and in that case the loop
                ' ends before any row is stored.
                If dr.HasRows = False Then Exit Do

                ' Each row is scanned column by column, so adding a column to the table only
                ' requires a new Case here.
                For N = 0 To dr.FieldCount - 1
                    ' A NULL value is skipped, so the field keeps its default from the constructor
                    ' instead of failing on conversion.
                    If dr.IsDBNull(N) = True Then Continue For
                    ' Column names are compared exactly as written. Any column without a matching
                    ' Case is ignored.
                    Select Case dr.GetName(N)

                        Case "ZKAI"
                            ' With Option Strict Off, the Object returned by the reader is
                            ' converted implicitly to the field's type; a value that cannot be
                            ' converted throws and is handled by the general Catch.
                            CCCHPdata(recordnum).ZKAI = dr("ZKAI")

                        Case "Fugo"
                            CCCHPdata(recordnum).Fugo = dr("Fugo")

                        Case "DX"
                            CCCHPdata(recordnum).DX = dr("DX")

                        Case "DY"
                            CCCHPdata(recordnum).DY = dr("DY")

                        Case "Htype"
                            CCCHPdata(recordnum).Htype = dr("Htype")

                        Case "TH_Kei"
                            ' Columns with a prefix and underscore, such as TH_Kei, map to the
                            ' same-named member of a nested field, here TH.Kei.
                            CCCHPdata(recordnum).TH.Kei = dr("TH_Kei")

                        Case "TH_TypX"
                            CCCHPdata(recordnum).TH.TypX = dr("TH_TypX")

                        Case "TH_TypY"
                            CCCHPdata(recordnum).TH.TypY = dr("TH_TypY")

                        Case "TH_TypS"
                            CCCHPdata(recordnum).TH.TypS = dr("TH_TypS")

                        Case "TH_PIT"
                            CCCHPdata(recordnum).TH.PIT = dr("TH_PIT")

                        Case "BH_Kei"
                            CCCHPdata(recordnum).BH.Kei = dr("BH_Kei")

                        Case "BH_TypX"
                            CCCHPdata(recordnum).BH.TypX = dr("BH_TypX")

                        Case "BH_TypY"
                            CCCHPdata(recordnum).BH.TypY = dr("BH_TypY")

                        Case "BH_TypS"
                            CCCHPdata(recordnum).BH.TypS = dr("BH_TypS")

                        Case "BH_PIT"
                            CCCHPdata(recordnum).BH.PIT = dr("BH_PIT")

                        Case "JType"
                            CCCHPdata(recordnum).JType = dr("JType")

                        Case "TJ_Kei"
                            CCCHPdata(recordnum).TJ.Kei = dr("TJ_Kei")

                        Case "TJ_TypX"
                            CCCHPdata(recordnum).TJ.TypX = dr("TJ_TypX")

                        Case "TJ_TypY"
                            CCCHPdata(recordnum).TJ.TypY = dr("TJ_TypY")

                        Case "TJ_TypS"
                            CCCHPdata(recordnum).TJ.TypS = dr("TJ_TypS")

                        Case "TJ_PIT"
                            CCCHPdata(recordnum).TJ.PIT = dr("TJ_PIT")

                        Case "BJ_Kei"
                            CCCHPdata(recordnum).BJ.Kei = dr("BJ_Kei")

                        Case "BJ_TypX"
                            CCCHPdata(recordnum).BJ.TypX = dr("BJ_TypX")

                        Case "BJ_TypY"
                            CCCHPdata(recordnum).BJ.TypY = dr("BJ_TypY")

                        Case "BJ_TypS"
                            CCCHPdata(recordnum).BJ.TypS = dr("BJ_TypS")

                        Case "BJ_PIT"
                            CCCHPdata(recordnum).BJ.PIT = dr("BJ_PIT")

                        Case "Hflag"
                            CCCHPdata(recordnum).Hflag = dr("Hflag")

                        Case "Jflag"
                            CCCHPdata(recordnum).Jflag = dr("Jflag")

                        ' The Ans groups of columns each fill seven members (A, n, Aw, b, X, Pw,
                        ' Judg) of their matching nested field.
                        Case "AnsTHX_A"
                            CCCHPdata(recordnum).AnsTHX.A = dr("AnsTHX_A")

                        Case "AnsTHX_n"
                            CCCHPdata(recordnum).AnsTHX.n = dr("AnsTHX_n")

                        Case "AnsTHX_Aw"
                            CCCHPdata(recordnum).AnsTHX.Aw = dr("AnsTHX_Aw")

                        Case "AnsTHX_b"
                            CCCHPdata(recordnum).AnsTHX.b = dr("AnsTHX_b")

                        Case "AnsTHX_X"
                            CCCHPdata(recordnum).AnsTHX.X = dr("AnsTHX_X")

                        Case "AnsTHX_Pw"
                            CCCHPdata(recordnum).AnsTHX.Pw = dr("AnsTHX_Pw")

                        Case "AnsTHX_Judg"
                            CCCHPdata(recordnum).AnsTHX.Judg = dr("AnsTHX_Judg")

                        Case "AnsTHY_A"
                            CCCHPdata(recordnum).AnsTHY.A = dr("AnsTHY_A")

                        Case "AnsTHY_n"
                            CCCHPdata(recordnum).AnsTHY.n = dr("AnsTHY_n")

                        Case "AnsTHY_Aw"
                            CCCHPdata(recordnum).AnsTHY.Aw = dr("AnsTHY_Aw")

                        Case "AnsTHY_b"
                            CCCHPdata(recordnum).AnsTHY.b = dr("AnsTHY_b")

                        Case "AnsTHY_X"
                            CCCHPdata(recordnum).AnsTHY.X = dr("AnsTHY_X")

                        Case "AnsTHY_Pw"
                            CCCHPdata(recordnum).AnsTHY.Pw = dr("AnsTHY_Pw")

                        Case "AnsTHY_Judg"
                            CCCHPdata(recordnum).AnsTHY.Judg = dr("AnsTHY_Judg")

                        Case "AnsBHX_A"
                            CCCHPdata(recordnum).AnsBHX.A = dr("AnsBHX_A")

                        Case "AnsBHX_n"
                            CCCHPdata(recordnum).AnsBHX.n = dr("AnsBHX_n")

                        Case "AnsBHX_Aw"
                            CCCHPdata(recordnum).AnsBHX.Aw = dr("AnsBHX_Aw")

                        Case "AnsBHX_b"
                            CCCHPdata(recordnum).AnsBHX.b = dr("AnsBHX_b")

                        Case "AnsBHX_X"
                            CCCHPdata(recordnum).AnsBHX.X = dr("AnsBHX_X")

                        Case "AnsBHX_Pw"
                            CCCHPdata(recordnum).AnsBHX.Pw = dr("AnsBHX_Pw")

                        Case "AnsBHX_Judg"
                            CCCHPdata(recordnum).AnsBHX.Judg = dr("AnsBHX_Judg")

                        Case "AnsBHY_A"
                            CCCHPdata(recordnum).AnsBHY.A = dr("AnsBHY_A")

                        Case "AnsBHY_n"
                            CCCHPdata(recordnum).AnsBHY.n = dr("AnsBHY_n")

                        Case "AnsBHY_Aw"
                            CCCHPdata(recordnum).AnsBHY.Aw = dr("AnsBHY_Aw")

                        Case "AnsBHY_b"
                            CCCHPdata(recordnum).AnsBHY.b = dr("AnsBHY_b")

                        Case "AnsBHY_X"
                            CCCHPdata(recordnum).AnsBHY.X = dr("AnsBHY_X")

                        Case "AnsBHY_Pw"
                            CCCHPdata(recordnum).AnsBHY.Pw = dr("AnsBHY_Pw")

                        Case "AnsBHY_Judg"
                            CCCHPdata(recordnum).AnsBHY.Judg = dr("AnsBHY_Judg")

                        Case "AnsTJX_A"
                            CCCHPdata(recordnum).AnsTJX.A = dr("AnsTJX_A")

                        Case "AnsTJX_n"
                            CCCHPdata(recordnum).AnsTJX.n = dr("AnsTJX_n")

                        Case "AnsTJX_Aw"
                            CCCHPdata(recordnum).AnsTJX.Aw = dr("AnsTJX_Aw")

                        Case "AnsTJX_b"
                            CCCHPdata(recordnum).AnsTJX.b = dr("AnsTJX_b")

                        Case "AnsTJX_X"
                            CCCHPdata(recordnum).AnsTJX.X = dr("AnsTJX_X")

                        Case "AnsTJX_Pw"
                            CCCHPdata(recordnum).AnsTJX.Pw = dr("AnsTJX_Pw")

                        Case "AnsTJX_Judg"
                            CCCHPdata(recordnum).AnsTJX.Judg = dr("AnsTJX_Judg")

                        Case "AnsTJY_A"
                            CCCHPdata(recordnum).AnsTJY.A = dr("AnsTJY_A")

                        Case "AnsTJY_n"
                            CCCHPdata(recordnum).AnsTJY.n = dr("AnsTJY_n")

                        Case "AnsTJY_Aw"
                            CCCHPdata(recordnum).AnsTJY.Aw = dr("AnsTJY_Aw")

                        Case "AnsTJY_b"
                            CCCHPdata(recordnum).AnsTJY.b = dr("AnsTJY_b")

                        Case "AnsTJY_X"
                            CCCHPdata(recordnum).AnsTJY.X = dr("AnsTJY_X")

                        Case "AnsTJY_Pw"
                            CCCHPdata(recordnum).AnsTJY.Pw = dr("AnsTJY_Pw")

                        Case "AnsTJY_Judg"
                            CCCHPdata(recordnum).AnsTJY.Judg = dr("AnsTJY_Judg")

                        Case "AnsBJX_A"
                            CCCHPdata(recordnum).AnsBJX.A = dr("AnsBJX_A")

                        Case "AnsBJX_n"
                            CCCHPdata(recordnum).AnsBJX.n = dr("AnsBJX_n")

                        Case "AnsBJX_Aw"
                            CCCHPdata(recordnum).AnsBJX.Aw = dr("AnsBJX_Aw")

                        Case "AnsBJX_b"
                            CCCHPdata(recordnum).AnsBJX.b = dr("AnsBJX_b")

                        Case "AnsBJX_X"
                            CCCHPdata(recordnum).AnsBJX.X = dr("AnsBJX_X")

                        Case "AnsBJX_Pw"
                            CCCHPdata(recordnum).AnsBJX.Pw = dr("AnsBJX_Pw")

                        Case "AnsBJX_Judg"
                            CCCHPdata(recordnum).AnsBJX.Judg = dr("AnsBJX_Judg")

                        Case "AnsBJY_A"
                            CCCHPdata(recordnum).AnsBJY.A = dr("AnsBJY_A")

                        Case "AnsBJY_n"
                            CCCHPdata(recordnum).AnsBJY.n = dr("AnsBJY_n")

                        Case "AnsBJY_Aw"
                            CCCHPdata(recordnum).AnsBJY.Aw = dr("AnsBJY_Aw")

                        Case "AnsBJY_b"
                            CCCHPdata(recordnum).AnsBJY.b = dr("AnsBJY_b")

                        Case "AnsBJY_X"
                            CCCHPdata(recordnum).AnsBJY.X = dr("AnsBJY_X")

                        Case "AnsBJY_Pw"
                            CCCHPdata(recordnum).AnsBJY.Pw = dr("AnsBJY_Pw")

                        Case "AnsBJY_Judg"
                            CCCHPdata(recordnum).AnsBJY.Judg = dr("AnsBJY_Judg")

                        ' ActiveFlag is the last mapped column; any column listed after it in the
                        ' table is not loaded.
                        Case "ActiveFlag"
                            CCCHPdata(recordnum).ActiveFlag = dr("ActiveFlag")

                    End Select
                Next N

                ' The cursor moves forward once per row. If more rows come back than were counted
                ' earlier, the next write goes past the array's end and lands in the general Catch
                ' with 10000.
                recordnum += 1

            Loop

            ' A cursor still at 1 means no row was stored, and this is reported as 10000 even
            ' though the earlier count was positive.
            If recordnum < 2 Then ReadCCCHP = 10000

            ' The reader is closed on the normal path; the Finally block covers the paths where an
            ' exception skipped this line.
            dr.Close()

        Catch e1 As SQLiteException
            ' Database failures return the SQLite error code itself, so callers can tell them
            ' apart from the fixed value 10000.
            ReadCCCHP = e1.ErrorCode
        Catch e0 As Exception
            ' The message is kept in _lastErrorMessage for callers to inspect, since the return
            ' value alone is always 10000 here.
            _lastErrorMessage = e0.Message
            ReadCCCHP = 10000
        Finally
            ' The IsClosed check avoids closing the reader twice after the normal path above has
            ' already closed it.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
        ' Only a failure changes _succeeded; a successful read leaves whatever value earlier calls
        ' set.
        If ReadCCCHP <> 0 Then _succeeded = False

        ' ****** オートオープンモード *****
        If AutoAccess = True Then Close()

    End Function

End Class
End Namespace
