' Stores layout sheets in four SQLite tables, together with their drawings, axis-mark entries and
' story entries, and reads story entries back. WriteLayoutList creates any missing tables and
' inserts one LayoutList row per sheet. It then passes each sheet's drawing array to
' SaveZumenList, which inserts ZumenList rows and calls SaveFugoData and SaveKaiData for each
' drawing. All arrays are 1-based with slot 0 unused, and array positions become the ID, ZumenNo
' and OrderNo key values. Every method shares the one _command object and reports 0 on success, an
' SQLite error code, or 10000 for other failures, clearing _succeeded on error.
Option Strict Off

Imports System.Data.SQLite
Imports GarroLor.FileFormat
Imports FileIO = Microsoft.VisualBasic.FileIO

Namespace GarroLor
Partial Public Class Database

    '暗黙アクセス制御（true:Openメソッドが呼ばれていない場合自動的にオープンする）

    '内部変数'--------------------------------------------------------

    '公開メソッド''---------------------------------------------------

    '読み込み（階データ）
    Private Function LoadKaiData(ByVal LayoutListID As Integer, ByVal ZumenNo As Integer, ByRef KaiData() As LayoutListxStructure.ZumenListxStructure.KaiDataxStructure) As Integer
        ' Fills KaiData with the story rows of one sheet and drawing, indexed from 1. It returns 0
        ' on success, an SQLite error code, or 10000 when nothing was read or another error
        ' occurred.
        Dim sql As String
        Dim MyReader As SQLiteDataReader = Nothing
        Dim RecNo As Integer = 0
        ' The caller's array is reset first, so on an early return it holds only the unused slot
        ' 0.
        ReDim KaiData(0)
        If (AutoAccess = True) Then Open()

        Dim i As Integer
        ' The row count from GetRecordNumber sizes the array before reading; for example, 3
        ' matching rows give KaiData(0 To 3) with slots 1 to 3 filled.
        Dim Count As Integer = GetRecordNumber("KaiData", " WHERE ID=" & LayoutListID & " AND ZumenNo=" & ZumenNo)
        ' With no matching rows the method returns 0, not 10000, and the array keeps only slot 0.
        If (Count <= 0) Then
            ReDim KaiData(0)
            Return 0
        End If

        ReDim KaiData(Count)
        ' Each slot from 1 to Count gets a fresh instance before any column values are copied into
        ' it.
        For i = 1 To Count
            KaiData(i) = New LayoutListxStructure.ZumenListxStructure.KaiDataxStructure()
        Next

        sql = "Select * FROM KaiData WHERE ID=@ID AND ZumenNo=@ZumenNo"

        Try
            _command.CommandText = sql
            ' Parameters are cleared because _command is shared and may still hold those of an
            ' earlier statement.
            _command.Parameters.Clear()
            _command.Parameters.Add("@ID", DbType.Int32).Value = LayoutListID
            _command.Parameters.Add("@ZumenNo", DbType.Int32).Value = ZumenNo
            MyReader = _command.ExecuteReader()
            ' Count is reused from here on as the 1-based write index into KaiData.
            Count = 1
            Do
                If (MyReader.Read() = False) Then Exit Do
                Dim LoopCount As Integer = MyReader.FieldCount - 1
                ' Columns are matched by name, so their order in the table does not matter. ID,
                ' ZumenNo, OrderNo and any unknown columns are skipped, and NULL values leave the
                ' field at its default.
                For i = 0 To LoopCount
                    If (MyReader.IsDBNull(i) = False) Then
                        Select Case MyReader.GetName(i)    'テーブルの列名を得る
                            Case "Kai"
                                KaiData(Count).Kai = CInt(MyReader.Item("Kai"))
                            Case "WakuHeight"
                                KaiData(Count).WakuHeight = CDbl(MyReader.Item("WakuHeight"))
                            Case "MatomeKai"
                                KaiData(Count).MatomeKai = CInt(MyReader.Item("MatomeKai"))
                            Case "TableVersion"
                                KaiData(Count).TableVersion = CInt(MyReader.Item("TableVersion"))
                        End Select
                    End If
                Next i
                Count += 1
            Loop
            ' Count is still 1 only if no row was read; after three rows it is 4. A result that
            ' was counted but read back empty is therefore reported as 10000.
            If (Count < 2) Then RecNo = 10000
            MyReader.Close()            '必須
        Catch ex As SQLiteException
            ' SQLite errors return their own ErrorCode, while _lastErrorMessage is set only for
            ' other exceptions.
            RecNo = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RecNo = 10000
        Finally
            ' Closes the reader when an exception skipped the Close call in the Try block.
            If (MyReader IsNot Nothing) AndAlso (MyReader.IsClosed = False) Then MyReader.Close()
        End Try

        ' This method only clears _succeeded; it does not set it back to True on success.
        If (RecNo <> 0) Then
            _succeeded = False
        End If

        If (AutoAccess = True) Then Close()
        Return RecNo
    End Function

    '書き込み
    Public Function WriteLayoutList(ByVal LayoutListdata() As LayoutListxStructure) As Integer
        ' Inserts every sheet from slot 1 upward, along with its nested drawings, axis marks and
        ' stories. It returns 0 on success or the first error code met.
        Dim RecNo As Integer = 0
        Dim sql As String
        If (AutoAccess = True) Then Open()

        '実行されるSQLコマンドに必要なテーブルの作成（必要な場合）
        CreateLayoutListTable()
        ' The Boolean results of the create calls are not checked, so a table that could not be
        ' created shows up later as a failed insert.
        CreateZumenListTable()
        CreateFugoDataTable()
        CreateKaiDataTable()

        ' A Nothing array, or one holding only slot 0, writes nothing and returns 0, after the
        ' tables have already been created.
        If ((LayoutListdata Is Nothing = True) OrElse (UBound(LayoutListdata) < 1)) Then
            If (AutoAccess = True) Then Close()
            Return RecNo
        End If

        'ベース配置図のタイトル
        sql = "INSERT INTO LayoutList("
        sql += "ID,"
        sql += "LayoutName,"
        sql += "PaperSizeType,"
        sql += "PaperLandscape,"
        sql += "PaperSizeW,"
        sql += "PaperSizeH,"
        sql += "ZumenCount,"
        sql += "TableVersion)"
        sql += " VALUES (  "
        sql += "@ID,"
        sql += "@LayoutName,"
        sql += "@PaperSizeType,"
        sql += "@PaperLandscape,"
        sql += "@PaperSizeW,"
        sql += "@PaperSizeH,"
        sql += "@ZumenCount,"
        sql += "@TableVersion)"

        Try
            ' The sheet's ID column is its array position i, not a field of the structure, and the
            ' child rows below are keyed by the same i. Because this is a plain INSERT on a
            ' primary key, an ID already present in LayoutList raises a constraint error.
            For i As Integer = 1 To UBound(LayoutListdata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int32).Value = i
                _command.Parameters.Add("@LayoutName", DbType.String).Value = LayoutListdata(i).LayoutName
                _command.Parameters.Add("@PaperSizeType", DbType.Int16).Value = LayoutListdata(i).PaperSizeType
                _command.Parameters.Add("@PaperLandscape", DbType.Boolean).Value = LayoutListdata(i).PaperLandscape
                _command.Parameters.Add("@PaperSizeW", DbType.Double).Value = LayoutListdata(i).PaperSizeW
                _command.Parameters.Add("@PaperSizeH", DbType.Double).Value = LayoutListdata(i).PaperSizeH
                ' ZumenCount stores the upper bound of the 1-based drawing array, which equals the
                ' number of drawings.
                _command.Parameters.Add("@ZumenCount", DbType.Int16).Value = UBound(LayoutListdata(i).ZumenList)
                ' Sheet rows are always written with table version 1.
                _command.Parameters.Add("@TableVersion", DbType.Int32).Value = 1

                _command.CommandText = sql
                RecNo = _command.ExecuteNonQuery()
                ' ExecuteNonQuery returns the number of rows inserted, normally 1, which is mapped
                ' to the 0 success code.
                If (RecNo > 0) Then RecNo = 0
            Next

            ' Drawings are written only after every sheet row is in place. SaveZumenList catches
            ' its own exceptions and reports through its return value, so the loop checks that
            ' value and stops at the first nonzero code.
            For i As Integer = 1 To UBound(LayoutListdata)
                RecNo = SaveZumenList(i, LayoutListdata(i).ZumenList)
                If (RecNo <> 0) Then Exit For
            Next
        Catch ex As SQLiteException
            RecNo = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RecNo = 10000
        End Try

        ' Any nonzero code clears _succeeded; success leaves it unchanged.
        If (RecNo = 0) Then
        Else
            _succeeded = False
        End If

        If (AutoAccess = True) Then Close()
        If (RecNo = 0) Then
            ' UpdateJobInfo runs only after a fully successful write, and only after the automatic
            ' Close.
            UpdateJobInfo()
        End If
        Return RecNo
    End Function

    '書き込み（各図面設定）
    Private Function SaveZumenList(ByVal LayoutListID As Integer, ByVal ZumenList() As LayoutListxStructure.ZumenListxStructure) As Integer
        ' Inserts one ZumenList row per drawing of a sheet, keyed by LayoutListID and the
        ' drawing's 1-based position, then writes each drawing's axis marks and stories.
        Dim sql As String
        Dim RecNo As Integer = 0
        ' A Nothing array, or one holding only slot 0, returns 0 with no rows written.
        If ((ZumenList Is Nothing = True) OrElse (UBound(ZumenList) < 1)) Then
            Return RecNo
        End If
        sql = "INSERT INTO ZumenList("
        sql += "ID,"
        sql += "ZumenNo,"
        sql += "ZumenKind,"
        sql += "Ztitle,"
        sql += "Zxo,"
        sql += "Zyo,"
        sql += "Zwidth,"
        sql += "ZHeight,"
        sql += "Fugo1,"
        sql += "Fugo2,"
        sql += "CantiFlag,"
        sql += "Kai1,"
        sql += "Kai2,"
        sql += "FugoDataCount,"
        sql += "KaiDataCount,"
        sql += "TableVersion)"
        sql += " VALUES (  "
        sql += "@ID,"
        sql += "@ZumenNo,"
        sql += "@ZumenKind,"
        sql += "@Ztitle,"
        sql += "@Zxo,"
        sql += "@Zyo,"
        sql += "@ZWidth,"
        sql += "@ZHeight,"
        sql += "@Fugo1,"
        sql += "@Fugo2,"
        sql += "@CantiFlag,"
        sql += "@Kai1,"
        sql += "@Kai2,"
        sql += "@FugoDataCount,"
        sql += "@KaiDataCount,"
        sql += "@TableVersion)"

        Try
            For i As Integer = 1 To UBound(ZumenList)
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int32).Value = LayoutListID
                ' ZumenNo is the drawing's position i, which is the same value passed to
                ' SaveFugoData and SaveKaiData below.
                _command.Parameters.Add("@ZumenNo", DbType.Int16).Value = i
                _command.Parameters.Add("@ZumenKind", DbType.Int32).Value = ZumenList(i).ZumenKind
                _command.Parameters.Add("@Ztitle", DbType.String).Value = ZumenList(i).Ztitle
                ' The drawing's view origin, width and height go to the Zxo, Zyo, ZWidth and
                ' ZHeight columns; StoryFrom and StoryTo go to Kai1 and Kai2.
                _command.Parameters.Add("@Zxo", DbType.Double).Value = ZumenList(i).ViewOriginX
                _command.Parameters.Add("@Zyo", DbType.Double).Value = ZumenList(i).ViewOriginY
                _command.Parameters.Add("@ZWidth", DbType.Double).Value = ZumenList(i).ZWidth
                _command.Parameters.Add("@ZHeight", DbType.Double).Value = ZumenList(i).ZHeight
                _command.Parameters.Add("@Fugo1", DbType.Int32).Value = ZumenList(i).Fugo1
                _command.Parameters.Add("@Fugo2", DbType.Int32).Value = ZumenList(i).Fugo2
                _command.Parameters.Add("@CantiFlag", DbType.Int32).Value = ZumenList(i).CantiFlag
                _command.Parameters.Add("@Kai1", DbType.Int32).Value = ZumenList(i).StoryFrom
                _command.Parameters.Add("@Kai2", DbType.Int32).Value = ZumenList(i).StoryTo
                ' The stored counts are the upper bounds of the child arrays; for example,
                ' FugoData(0 To 4) records 4.
                _command.Parameters.Add("@FugoDataCount", DbType.Int32).Value = UBound(ZumenList(i).FugoData)
                _command.Parameters.Add("@KaiDataCount", DbType.Int32).Value = UBound(ZumenList(i).KaiData)
                _command.Parameters.Add("@TableVersion", DbType.Int32).Value = 1

                _command.CommandText = sql
                RecNo = _command.ExecuteNonQuery()
                If (RecNo > 0) Then RecNo = 0
            Next

            ' As with the sheets, child rows for all drawings are written only after all ZumenList
            ' rows, and for each drawing the axis marks are written before the stories.
            For i As Integer = 1 To UBound(ZumenList)
                ' The first failing call stops the loop and its result is kept in RecNo.
                RecNo = SaveFugoData(LayoutListID, i, ZumenList(i).FugoData)
                If (RecNo <> 0) Then Exit For
                RecNo = SaveKaiData(LayoutListID, i, ZumenList(i).KaiData)
                If (RecNo <> 0) Then Exit For
            Next
        Catch ex As SQLiteException
            RecNo = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RecNo = 10000
        End Try

        Return RecNo
    End Function

    '書き込み（通芯・符号）
    Private Function SaveFugoData(ByVal LayoutListID As Integer, ByVal ZumenNo As Integer, ByVal FugoData() As LayoutListxStructure.ZumenListxStructure.FugoDataxStructure) As Integer
        ' Inserts the axis-mark entries of one drawing. Each entry's 1-based array position is
        ' used as OrderNo, so the key (ID, ZumenNo, OrderNo) stays unique within a drawing.
        Dim sql As String
        Dim RecNo As Integer = 0
        ' A Nothing array, or one holding only slot 0, returns 0 with no rows written.
        If ((FugoData Is Nothing = True) OrElse (UBound(FugoData) < 1)) Then
            Return RecNo
        End If
        sql = "INSERT INTO FugoData("
        sql += "ID,"
        sql += "ZumenNo,"
        sql += "OrderNo,"
        sql += "Fugo,"
        sql += "WakuWidth,"
        sql += "isCanti,"
        sql += "TableVersion)"
        sql += " VALUES (  "
        sql += "@ID,"
        sql += "@ZumenNo,"
        sql += "@OrderNo,"
        sql += "@Fugo,"
        sql += "@WakuWidth,"
        sql += "@isCanti,"
        sql += "@TableVersion)"

        Try
            For i As Integer = 1 To UBound(FugoData)
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int32).Value = LayoutListID
                _command.Parameters.Add("@ZumenNo", DbType.Int16).Value = ZumenNo
                _command.Parameters.Add("@OrderNo", DbType.Int16).Value = i
                _command.Parameters.Add("@Fugo", DbType.String).Value = FugoData(i).Fugo
                _command.Parameters.Add("@WakuWidth", DbType.Double).Value = FugoData(i).WakuWidth
                _command.Parameters.Add("@isCanti", DbType.Int16).Value = FugoData(i).isCanti
                ' Unlike the sheet and drawing rows, the table version here comes from each entry
                ' rather than the constant 1.
                _command.Parameters.Add("@TableVersion", DbType.Int32).Value = FugoData(i).TableVersion

                _command.CommandText = sql
                RecNo = _command.ExecuteNonQuery()
                ' A successful insert reports one row, which is mapped to the 0 success code; a
                ' failure throws and is handled below.
                If (RecNo > 0) Then RecNo = 0
            Next

        Catch ex As SQLiteException
            RecNo = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RecNo = 10000
        End Try

        Return RecNo
    End Function

    '書き込み（階データ）
    Private Function SaveKaiData(ByVal LayoutListID As Integer, ByVal ZumenNo As Integer, ByVal KaiData() As LayoutListxStructure.ZumenListxStructure.KaiDataxStructure) As Integer
        ' Inserts the story entries of one drawing in the same way as SaveFugoData; LoadKaiData
        ' reads these rows back by ID and ZumenNo.
        Dim sql As String
        Dim RecNo As Integer = 0
        If ((KaiData Is Nothing = True) OrElse (UBound(KaiData) < 1)) Then
            Return RecNo
        End If
        sql = "INSERT INTO KaiData("
        sql += "ID,"
        sql += "ZumenNo,"
        sql += "OrderNo,"
        sql += "Kai,"
        sql += "WakuHeight,"
        sql += "MatomeKai,"
        sql += "TableVersion)"
        sql += " VALUES (  "
        sql += "@ID,"
        sql += "@ZumenNo,"
        sql += "@OrderNo,"
        sql += "@Kai,"
        sql += "@WakuHeight,"
        sql += "@MatomeKai,"
        sql += "@TableVersion)"

        Try
            For i As Integer = 1 To UBound(KaiData)
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int32).Value = LayoutListID
                _command.Parameters.Add("@ZumenNo", DbType.Int16).Value = ZumenNo
                ' OrderNo is the entry's array position; LoadKaiData does not copy this column
                ' back into the structure.
                _command.Parameters.Add("@OrderNo", DbType.Int16).Value = i
                _command.Parameters.Add("@Kai", DbType.Int16).Value = KaiData(i).Kai
                _command.Parameters.Add("@WakuHeight", DbType.Double).Value = KaiData(i).WakuHeight
                _command.Parameters.Add("@MatomeKai", DbType.Int16).Value = KaiData(i).MatomeKai
                ' The table version is taken from each entry, as in SaveFugoData.
                _command.Parameters.Add("@TableVersion", DbType.Int32).Value = KaiData(i).TableVersion

                _command.CommandText = sql
                RecNo = _command.ExecuteNonQuery()
                If (RecNo > 0) Then RecNo = 0
            Next

        Catch ex As SQLiteException
            RecNo = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RecNo = 10000
        End Try

        Return RecNo
    End Function

    'テーブル作成
#Region "CreateTable"

    'LayoutListテーブルを作る（存在しない場合）
    Private Function CreateLayoutListTable() As Boolean
        ' Creates LayoutList when it is missing and returns False only if the statement throws.
        ' With IF NOT EXISTS, an existing table and its rows are left in place.
        Dim sql As String
        Dim success As Boolean = True

        sql = "CREATE TABLE  IF NOT EXISTS LayoutList( "
        sql += "ID INTEGER(4) Primary Key,"
        sql += "LayoutName TEXT(50) ,"
        sql += "PaperSizeType INTEGER(1) ,"
        sql += "PaperLandscape Boolean ,"
        sql += "PaperSizeW REAL ,"
        sql += "PaperSizeH REAL ,"
        sql += "ZumenCount INTEGER(2) ,"
        sql += "TableVersion INTEGER(4) )"

        Try
            _command.CommandText = sql
            ' ClearTable runs only when ExecuteNonQuery reports a negative count.
            If (_command.ExecuteNonQuery() < 0) Then
                Call ClearTable("LayoutList")
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    'ZumenListテーブルを作る（存在しない場合）
    Private Function CreateZumenListTable() As Boolean
        ' Creates ZumenList when it is missing, keyed by sheet ID and drawing number, after first
        ' reading one existing row's TableVersion.
        Dim sql As String
        Dim success As Boolean = True

        sql = "CREATE TABLE  IF NOT EXISTS ZumenList( "
        sql += "ID INTEGER(4),"
        sql += "ZumenNo INTEGER(2),"
        sql += "ZumenKind INTEGER(4),"
        sql += "Ztitle TEXT(50) ,"
        sql += "Zxo REAL ,"
        sql += "Zyo REAL ,"
        sql += "ZWidth REAL ,"
        sql += "ZHeight REAL ,"
        sql += "Fugo1 INTEGER(3),"
        sql += "Fugo2 INTEGER(3),"
        sql += "CantiFlag INTEGER(1) ,"
        sql += "Kai1 INTEGER(3),"
        sql += "Kai2 INTEGER(3),"
        sql += "FugoDataCount INTEGER(2) ,"
        sql += "KaiDataCount INTEGER(2) ,"
        sql += "TableVersion INTEGER(4) ,"
        sql += "Primary Key(ID,ZumenNo) )"

        Dim i As Integer = 0
        ' When the table does not exist yet, this select throws and the empty handler swallows the
        ' error, so the creation step below still runs.
        _command.CommandText = "Select * FROM ZumenList"
        Dim GetRec As Boolean = False
        Try
            'テーブルからいくつかの属性を取得して変数にセットする
            Dim MyReader As SQLiteDataReader = _command.ExecuteReader()
            MyReader.Read()           '１行読み込む
            ' HasRows is tested after the first Read, so an empty table skips the column scan.
            If (MyReader.HasRows = True) Then
                Dim LoopCount As Integer = MyReader.FieldCount - 1
                For i = 0 To LoopCount
                    If (MyReader.IsDBNull(i) = False) Then
                        Dim Vname As String = MyReader.GetName(i)    'テーブルの列名を得る
                        If (Vname = "TableVersion") Then 'テーブルのバージョンを読み込む
                            Dim myTableVersion As Integer
                            myTableVersion = CType(MyReader.Item("TableVersion"), Integer)
                            Exit For
                        End If
                    End If
                Next i
                GetRec = True
            End If
            MyReader.Close()            '必須
        Catch ex As Exception

        End Try

        Try
            _command.CommandText = sql
            If (_command.ExecuteNonQuery() < 0) Then
                Call ClearTable("ZumenList")
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    'FugoDataテーブルを作る（存在しない場合）
    Private Function CreateFugoDataTable() As Boolean
        ' Creates FugoData when it is missing, with a composite key that allows one row per order
        ' number in each drawing of each sheet.
        Dim sql As String
        Dim success As Boolean = True

        sql = "CREATE TABLE  IF NOT EXISTS FugoData( "
        sql += "ID INTEGER(4),"
        sql += "ZumenNo INTEGER(2),"
        sql += "OrderNo INTEGER(2),"
        sql += "Fugo TEXT(32) ,"
        sql += "WakuWidth REAL ,"
        sql += "isCanti INTEGER(1),"
        sql += "TableVersion INTEGER(4) ,"
        sql += "Primary Key(ID,ZumenNo,OrderNo) )"

        Try
            _command.CommandText = sql
            If (_command.ExecuteNonQuery() < 0) Then
                Call ClearTable("FugoData")
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    'KaiDataテーブルを作る（存在しない場合）
    Private Function CreateKaiDataTable() As Boolean
        ' Creates KaiData when it is missing, with the same composite key layout as FugoData.
        Dim sql As String
        Dim success As Boolean = True

        sql = "CREATE TABLE  IF NOT EXISTS KaiData( "
        sql += "ID INTEGER(4),"
        sql += "ZumenNo INTEGER(2),"
        sql += "OrderNo INTEGER(2),"
        sql += "Kai INTEGER(2) ,"
        sql += "WakuHeight REAL ,"
        sql += "MatomeKai INTEGER(2) ,"
        sql += "TableVersion INTEGER(4) ,"
        sql += "Primary Key(ID,ZumenNo,OrderNo) )"

        Try
            _command.CommandText = sql
            If (_command.ExecuteNonQuery() < 0) Then
                Call ClearTable("KaiData")
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    'LayoutFuseJikuテーブルを作る（存在しない場合）
    Private Function CreateLayoutFuseJikuTable() As Boolean
        ' Creates LayoutFuseJiku when it is missing, with the same columns and single-column key
        ' as LayoutList, and returns False only if the statement throws.
        Dim sql As String
        Dim success As Boolean = True

        sql = "CREATE TABLE  IF NOT EXISTS LayoutFuseJiku( "
        sql += "ID INTEGER(4) Primary Key,"
        sql += "LayoutName TEXT(50) ,"
        sql += "PaperSizeType INTEGER(1) ,"
        sql += "PaperLandscape Boolean ,"
        sql += "PaperSizeW REAL ,"
        sql += "PaperSizeH REAL ,"
        sql += "ZumenCount INTEGER(2) ,"
        sql += "TableVersion INTEGER(4) )"

        Try
            _command.CommandText = sql
            If (_command.ExecuteNonQuery() < 0) Then
                Call ClearTable("LayoutFuseJiku")
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function
#End Region

End Class
End Namespace
