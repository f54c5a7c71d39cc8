' Fills a one-based array of per-diameter rebar records in three layers: defaults labelled from
' TableNames, then values cloned from the first MateTk control entry whose UseFlag is "1", then
' rows of the SQLite table MATETKSTD merged through SetBarValues. ReadMATETKSTD returns 0 on
' success or an error code, and shares _command, AutoAccess, _succeeded and _lastErrorMessage with
' the rest of the Database partial class. CreateMateTkStdTable defines the columns whose names the
' reader's Select Case matches. When AutoAccess is False, the reader relies on the connection
' already being open.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database
    ''' <summary>
    ''' MATETKSTD.SQL 読込
    ''' </summary>
    ''' <param name="DiaNumber">直径数(1～</param>
    ''' <param name="rdata"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadMATETKSTD(DiaNumber As Integer, ByRef rdata() As FileFormat.MATETKSTDxStructure) As Integer
        Dim Buzai As Integer
        Dim sql As String
        ' sw becomes the return value: 0 for success, 10000 when no row was grouped or a general
        ' exception occurred, or the SQLite error code.
        Dim sw As Integer = 0
        Dim BarNo As Integer
        Dim Ret As Integer
        ' These row values are not reset between rows, so a NULL column keeps the value read from
        ' the previous row.
        Dim BarIti As String = ""
        Dim BarDirc As String = ""
        Dim BarKei As String = String.Empty
        ' PreKei holds the previous row's BarKei and starts empty, so the first row with a
        ' non-empty BarKei opens slot 1.
        Dim PreKei As String = String.Empty
        Dim BarMate As String = ""

        ' Md has bounds 0 to DiaNumber; the loop fills only 1 to DiaNumber, mapping slot n to
        ' TableNames(n - 1). For example, with DiaNumber 3, Md(1) to Md(3) are labelled with
        ' TableNames(0) to TableNames(2).
        Dim Md(DiaNumber) As FileFormat.MATETKSTDxStructure
        Dim drd As SQLiteDataReader

        For BarNo = 1 To DiaNumber
            Md(BarNo) = New FileFormat.MATETKSTDxStructure
            ' Every sub-part of the record gets the same BarKei, and only StandardRebar gets a
            ' default BarMate.
            Md(BarNo).StandardRebar.BarKei = TableNames(BarNo - 1)
            Md(BarNo).StandardRebar.BarMate = "SD295"
            '
            Md(BarNo).RebarSet01.Hokyo.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet01.Main.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet01.Other.BarKei = TableNames(BarNo - 1)
            '
            Md(BarNo).RebarSet02.Hokyo.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet02.Main.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet02.Other.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet03.Hokyo.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet03.Main.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet03.Other.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet04.Hokyo.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet04.Main.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet04.Other.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet05.Hokyo.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet05.Main.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet05.Other.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet06.Hokyo.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet06.Main.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet06.Other.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet07.Hokyo.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet07.Main.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet07.Other.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet01.HokyoX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet01.HokyoY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet01.MainX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet01.MainY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet01.OtherX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet01.OtherY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet02.HokyoX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet02.HokyoY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet02.MainX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet02.MainY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet02.OtherX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet02.OtherY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet03.HokyoX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet03.HokyoY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet03.MainX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet03.MainY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet03.OtherX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet03.OtherY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet04.HokyoX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet04.HokyoY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet04.MainX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet04.MainY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet04.OtherX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet04.OtherY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet05.HokyoX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet05.HokyoY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet05.MainX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet05.MainY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet05.OtherX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet05.OtherY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet06.HokyoX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet06.HokyoY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet06.MainX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet06.MainY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet06.OtherX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet06.OtherY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet07.HokyoX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet07.HokyoY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet07.MainX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet07.MainY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet07.OtherX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet07.OtherY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet08.HokyoX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet08.HokyoY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet08.MainX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet08.MainY.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet08.OtherX.BarKei = TableNames(BarNo - 1)
            Md(BarNo).DirectionalSet08.OtherY.BarKei = TableNames(BarNo - 1)
            '
            Md(BarNo).RebarSet08.Hokyo.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet08.Main.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet08.Other.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet09.Hokyo.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet09.Main.BarKei = TableNames(BarNo - 1)
            Md(BarNo).RebarSet09.Other.BarKei = TableNames(BarNo - 1)
            Md(BarNo).Spec01.BarKei = TableNames(BarNo - 1)
            Md(BarNo).Spec02.BarKei = TableNames(BarNo - 1)
            Md(BarNo).VOID.BarKei = TableNames(BarNo - 1)
        Next
        ' After the assignment, rdata and Md refer to one array, so later writes through rdata
        ' also land in Md.
        ReDim rdata(DiaNumber)
        rdata = Md

        ' er is filled by ReadMateTkAll, and its entries are used only when that call returns 0.
        Dim er(0) As FileFormat.MateTkCtrlxStructure
        ReDim er(0)
        If ReadMateTkAll(er) = 0 Then
            ' The scan starts at index 1, so er(0) is never considered.
            For i As Integer = 1 To UBound(er)
                If er(i).UseFlag = "1" Then
                    ' Copies indexes 0 to UBound of that entry's MateTKStd into rdata, which
                    ' replaces the labelled defaults.
                    For j As Integer = 0 To UBound(er(i).MateTKStd)
                        rdata(j) = er(i).MateTKStd(j).Clone
                    Next
                    ' Only the first entry flagged "1" is applied.
                    Exit For
                End If
            Next
        End If

        ' Opens before GetRecordNumber because the count and the later SELECT both use the
        ' connection.
        If AutoAccess Then Call Open()
        Ret = GetRecordNumber("MATETKSTD", "")
        ' For an empty table, the method closes and jumps to ExitPath without assigning its
        ' result, so it returns 0 and rdata keeps the defaults and overrides.
        If Ret < 1 Then
            If AutoAccess Then Call Close()
            GoTo ExitPath
        End If
        ' There is no ORDER BY, so the grouping below depends on the order in which SQLite returns
        ' the rows.
        sql = "SELECT * FROM MATETKSTD"

        Try
            _command.CommandText = sql
            drd = _command.ExecuteReader() 'レコードをSELECT
            ' Ret is reused here as the current group index into rdata.
            Ret = 0
            Do
                If drd.Read() = False Then 'レコードを取り出す
                    Exit Do
                End If
                'レコードのフィールドの数だけループ
                For i As Integer = 0 To drd.FieldCount - 1
                    'フィールドがNULLかどうか調べる
                    If drd.IsDBNull(i) = False Then
                        'フィールドが空でない時、値を取得する
                        'Buzai,BarIti,BarDirc
                        'BarKei,BarMate
                        Select Case drd.GetName(i)
                            Case "Buzai"
                                Buzai = CInt(drd.Item("Buzai"))
                            Case "BarIti"
                                BarIti = CStr(drd.Item("BarIti"))
                            Case "BarDirc"
                                BarDirc = CStr(drd.Item("BarDirc"))
                            Case "BarKei"
                                BarKei = CStr(drd.Item("BarKei"))
                            Case "BarMate"
                                BarMate = CStr(drd.Item("BarMate"))
                        End Select
                    End If
                Next
                ' Each change of BarKei from the previous row starts the next slot. For example,
                ' rows with BarKei D10, D10, D13 go to rdata(1), rdata(1), rdata(2). A value that
                ' reappears after another one gets a new slot.
                If 0 <> String.Compare(BarKei, PreKei) Then
                    Ret += 1
                    PreKei = BarKei
                End If
                ' Merges the row's fields into the current slot. More BarKei runs than DiaNumber
                ' would index past rdata, which the general Catch turns into 10000. Rows whose
                ' BarKei is empty before any change are written to rdata(0).
                SetBarValues(rdata(Ret), Buzai, BarIti, BarDirc, BarKei, BarMate)
            Loop

            ' Ret below 1 means no row changed BarKei from empty, including the case where no row
            ' was read, and this is treated as failure.
            If Ret < 1 Then sw = 10000
            drd.Close() 'オブジェクトの破棄
        Catch ex As SQLiteException
            ' Returns SQLite's own error code, and _lastErrorMessage is left untouched.
            sw = ex.ErrorCode
        Catch ex As Exception   '例外が発生した時
            _lastErrorMessage = ex.Message '発生した例外のメッセージを取得
            sw = 10000
        End Try

        ' Because rdata and Md are the same array, rows applied before the error stay in it, so
        ' callers should rely on the return value.
        If sw <> 0 Then
            _succeeded = False
            ReDim rdata(DiaNumber)
            rdata = Md
        End If
        If AutoAccess Then Call Close()
        ReadMATETKSTD = sw
' Reached directly only from the empty-table branch, which skips the assignment above.
ExitPath:
    End Function

    '-------------------------------------------------------------------------------
    'データベース／テーブル作成(定着データ)
    '
    '   引数    なし
    '   戻り値  なし
    '-------------------------------------------------------------------------------
    Private Function CreateMateTkStdTable() As Boolean
        Dim sql As String
        CreateMateTkStdTable = True
        ' IF NOT EXISTS leaves an existing table and its rows unchanged when this is called again.
        sql = "CREATE TABLE  IF NOT EXISTS MATETKSTD( "

        ' SQLite does not enforce the lengths written in these type names; they only set type
        ' affinity.
        sql = sql & "Buzai INTEGER(2),"
        sql = sql & "BarIti TEXT(1),"
        sql = sql & "BarDirc TEXT(1),"
        sql = sql & "BarKei TEXT(3),"
        sql = sql & "BarMate TEXT(8),"
        ' The composite key allows one BarMate per Buzai, BarIti, BarDirc and BarKei combination,
        ' so a second insert of the same four values fails.
        sql = sql & "Primary Key(Buzai,BarIti,BarDirc,BarKei))"

        Try
            _command.CommandText = sql
            ' A negative result from ExecuteNonQuery triggers ClearTable with an empty argument.
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable("")
            End If
        Catch ex As Exception
            ' Any exception makes the function return False, with no message recorded in
            ' _lastErrorMessage.
            CreateMateTkStdTable = False
        End Try
    End Function

End Class
End Namespace
