' Saves and loads steel member lists between in-memory arrays and an SQLite database, using two
' parallel table pairs: TblRolHCtrl with TblRolH, and RolHCtrl with RolH. Each pair has a control
' table with one row per list (TblID, TableName, UseFlag) and a detail table whose member rows are
' keyed by (TblID, ID). The writers create the tables if they are absent and insert one control
' row per array element from index 1. They then pass that element's member array to InsertTblRolH
' or InsertRolH. The readers fill the control rows first and then pass each row's TblID to
' ReadTblRolH2 or ReadRolH2; ReadTblRolH and ReadRolH load only the first list whose UseFlag is
' "1". All methods share the class's _command, open and close the connection only when AutoAccess
' is set, and return 0, an SQLite error code or 10000, clearing _succeeded on any nonzero result.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    '2020/02/16 Read対応済み
    '********************************************************
    '概要：鉄骨部材リストの保存
    '入力：「鉄骨部材リスト」構造体（全テーブル）
    '出力：なし
    '制約：
    '********************************************************
    Public Function WriteTblRolHAll(ByVal TblRolHCtrlData() As FileFormat.RolHCtrlxStructure) As Integer

        Dim Ret As Integer = 0
        ' The Tbl-prefixed methods fall back to BasicTool.TableFile when DBname is empty or lacks
        ' ".sirSys"; the RolH methods further down make no such check and use DBname as it stands.
        If Me.DBname = "" Or Not Me.DBname.Contains(".sirSys") Then
            Me.DBname = BasicTool.TableFile
        End If

        '自動アクセスの場合はデータベースを開く 2012/1/26
        If Me.AutoAccess Then Me.Open()

        '鉄骨部材リストテーブルの作成（存在しなかった場合）
        Me.CreateTblRolHCtrlTable()
        ' Both tables are created before the empty-input check, so even a call with no lists
        ' leaves the schema in place. The Boolean results of the create methods are not checked,
        ' so a failed create only shows up later as an error from the inserts.
        Me.CreateTblRolHTable()

        ' The arrays are 1-based and element 0 is never written. Nothing, or an array whose UBound
        ' is 0, returns 0 with no rows inserted, after the connection is closed under AutoAccess.
        If TblRolHCtrlData Is Nothing Then
            If Me.AutoAccess Then Me.Close()
            Return Ret
        ElseIf UBound(TblRolHCtrlData) < 1 Then
            If Me.AutoAccess Then Me.Close()
            Return Ret
        End If


        ' One parameterised statement is built once and reused for every control row; only the
        ' parameter values change on each pass.
        Dim SqlStr As String = "INSERT INTO TblRolHCtrl("
        SqlStr &= "TblID,"
        SqlStr &= "TableName,"
        SqlStr &= "UseFlag)"
        SqlStr &= " VALUES (  "
        SqlStr &= "@TblID,"
        SqlStr &= "@TableName,"
        SqlStr &= "@UseFlag)"

        Try
            ' Each element i gets its own control row. With UBound 3, elements 1, 2 and 3 are
            ' written with TblID 1, 2 and 3.
            For i As Integer = 1 To UBound(TblRolHCtrlData)

                '上で作成したSQL文をセット
                Me._command.Parameters.Clear()
                ' TblID comes from the array position, not from TblRolHCtrlData(i).TblID, so lists
                ' are renumbered from 1 on every write. Because TblID is the primary key,
                ' inserting a TblID that already exists raises an SQLiteException, which is caught
                ' below.
                Me._command.Parameters.Add("@TblID", DbType.Int16).Value = i
                Me._command.Parameters.Add("@TableName", DbType.String).Value = TblRolHCtrlData(i).TableName
                Me._command.Parameters.Add("@UseFlag", DbType.String).Value = TblRolHCtrlData(i).UseFlag

                '「鉄骨部材リスト」追加時のSQL文を発行
                Me._command.CommandText = SqlStr
                ' A positive count of inserted rows is folded into 0 so that 0 means success. Ret
                ' is then replaced by the result InsertTblRolH returns for this list's member
                ' rows.
                Ret = Me._command.ExecuteNonQuery        '追加した数を返す
                If Ret > 0 Then
                    Ret = 0
                End If

                '鉄骨部材リストテーブル情報をデータベースに書き込み 2012/10/11
                Ret = InsertTblRolH(i, TblRolHCtrlData(i).TblRolH)
            Next i

        Catch ex As SQLiteException 'SQLite関連のエラー 
            ' An exception from the control-row insert ends the loop at that list. Failures inside
            ' InsertTblRolH are caught there and come back as its return value instead.
            Ret = ex.ErrorCode
        Catch ex As Exception 'その他のエラー 
            Me._lastErrorMessage = ex.Message
            Ret = 10000
        End Try

        '書き込み失敗としてマーク
        If Ret <> 0 Then
            ' This method only clears _succeeded and never sets it back to True.
            Me._succeeded = False
        End If

        '自動アクセスの場合はデータベースを閉じる 2012/1/26
        If Me.AutoAccess Then Me.Close()

        '結果を返す
        Return Ret

    End Function

    '2024/02/01 Read When Only One Flag=1
    '********************************************************
    '概要：鉄骨部材リストの読み込み
    '入力：「鉄骨部材リスト」構造体（全テーブル）
    '出力：なし
    '制約：
    '********************************************************
    Public Function ReadTblRolHAll(ByRef TblRolHCtrlData() As FileFormat.RolHCtrlxStructure) As Integer
        ' The ByRef array is reset to a single unused element first, so every early return leaves
        ' the caller with UBound 0 and no lists.
        ReDim TblRolHCtrlData(0)
        If Me.DBname = "" Or Not Me.DBname.Contains(".sirSys") Then
            Me.DBname = BasicTool.TableFile
        End If

        '自動アクセスの場合はデータベースを開く 2009/2/06
        '同時複数アクセスの場合は予め開いておくこと,
        If Me.AutoAccess Then Me.Open()

        ' The row count sizes the array before reading. Zero rows returns 0, which the caller can
        ' only tell apart from a filled read by the array's UBound.
        Dim RecNum As Integer = GetRecordNumber("TblRolHCtrl", "")
        If RecNum < 1 Then                      '該当・レコードなし
            If Me.AutoAccess Then Me.Close()
            Return 0
        End If

        '読み込みデータ数が1以上の場合、インスタンス生成
        ReDim TblRolHCtrlData(RecNum)
        ' Every slot from 1 to RecNum gets a fresh structure, so columns skipped as NULL keep the
        ' structure's default values.
        For i As Integer = 1 To RecNum
            TblRolHCtrlData(i) = New FileFormat.RolHCtrlxStructure()
        Next i

        Dim SqlStr As String = "Select * FROM TblRolHCtrl"
        Dim Reader As SQLiteDataReader
        Dim Ret As Integer

        Try
            Me._command.CommandText = SqlStr                     'SQL文をセット
            Reader = Me._command.ExecuteReader                   ' Read()でSQL文を実行し、結果を1行ずつ返す
            ' RecNum is reused as the write position: it starts at 1 and ends one past the last
            ' filled slot. With two control rows it ends at 3.
            RecNum = 1

            ' Rows are stored in the order SQLite returns them, because the query has no ORDER BY.
            ' The loop leaves only through Exit Do or an exception.
            Do
                Reader.Read()                                   'データを1件読み込み
                If Not Reader.HasRows Then Exit Do              'データがない場合、ループを抜ける
                For i As Integer = 0 To Reader.FieldCount - 1   'フィールド数分繰り返し
                    ' Columns are matched by name, so their order in the table does not matter and
                    ' unknown columns are ignored. A NULL column is skipped and its field keeps
                    ' its default.
                    If Reader.IsDBNull(i) Then Continue For
                    Select Case Reader.GetName(i)                       'フィールド名で分岐
                        Case "TblID"
                            TblRolHCtrlData(RecNum).TblID = CInt(Reader("TblID"))
                        Case "TableName"
                            TblRolHCtrlData(RecNum).TableName = CStr(Reader("TableName"))
                        Case "UseFlag"
                            TblRolHCtrlData(RecNum).UseFlag = CStr(Reader("UseFlag"))
                    End Select
                Next i
                RecNum += 1
            Loop

            Reader.Close()

            ' If RecNum is still 1, no row was stored, and this is reported as 10000 even though
            ' the count above was at least 1.
            If RecNum < 2 Then      '読み込みレコードなし
                Ret = 10000
            Else
                'デフォルト値(１記録目)がある場合
                Ret = 0
                ' Each stored control row's TblID is passed to ReadTblRolH2 along with that row's
                ' TblRolH member. With RecNum at 3, this runs for rows 1 and 2. Ret is overwritten
                ' on each pass, so it holds the code from the last list read.
                For i As Integer = 1 To RecNum - 1
                    Ret = ReadTblRolH2(TblRolHCtrlData(i).TblID, TblRolHCtrlData(i).TblRolH)
                Next i
            End If

        Catch ex As SQLiteException 'SQLite関連のエラー 
            Ret = ex.ErrorCode
        Catch ex As Exception '上記以外のエラー
            Me._lastErrorMessage = ex.Message
            Ret = 10000
        End Try

        '読み込み失敗としてマーク
        If Ret <> 0 Then
            Me._succeeded = False
        End If

        '自動アクセスの場合はデータベースを閉じる 2012/1/26
        If Me.AutoAccess Then Me.Close()

        '結果を返す
        Return Ret

    End Function

    '2024/02/01 Read When Only One Flag=1
    Public Function ReadTblRolH(ByRef TblRolHData() As FileFormat.RolHxStructure) As Integer
        ' The result array is reset to one unused element. If no control row has UseFlag "1", it
        ' stays that way and the method still returns 0.
        ReDim TblRolHData(0)
        If Me.DBname = "" Or Not Me.DBname.Contains(".sirSys") Then
            Me.DBname = BasicTool.TableFile
        End If

        '自動アクセスの場合はデータベースを開く 2009/2/06
        '同時複数アクセスの場合は予め開いておくこと,
        If Me.AutoAccess Then Me.Open()

        Dim RecNum As Integer = GetRecordNumber("TblRolHCtrl", "")
        If RecNum < 1 Then                      '該当・レコードなし
            If Me.AutoAccess Then Me.Close()
            Return 0
        End If

        '読み込みデータ数が1以上の場合、インスタンス生成（レコード番号1〜RecNum）
        Dim TblRolHCtrlData(RecNum) As FileFormat.RolHCtrlxStructure
        For i As Integer = 1 To RecNum
            TblRolHCtrlData(i) = New FileFormat.RolHCtrlxStructure()
        Next i

        Dim SqlStr As String = "Select * FROM TblRolHCtrl"
        Dim Reader As SQLiteDataReader
        Dim Ret As Integer

        Try
            Me._command.CommandText = SqlStr                     'SQL文をセット
            Reader = Me._command.ExecuteReader                   ' Read()でSQL文を実行し、結果を1行ずつ返す
            RecNum = 1

            Do
                Reader.Read()                                   'データを1件読み込み
                If Not Reader.HasRows Then Exit Do              'データがない場合、ループを抜ける
                For i As Integer = 0 To Reader.FieldCount - 1   'フィールド数分繰り返し
                    If Reader.IsDBNull(i) Then Continue For
                    Select Case Reader.GetName(i)                       'フィールド名で分岐
                        Case "TblID"
                            TblRolHCtrlData(RecNum).TblID = CInt(Reader("TblID"))
                        Case "TableName"
                            TblRolHCtrlData(RecNum).TableName = CStr(Reader("TableName"))
                        Case "UseFlag"
                            TblRolHCtrlData(RecNum).UseFlag = CStr(Reader("UseFlag"))
                    End Select
                Next i
                RecNum += 1
            Loop

            Reader.Close()

            If RecNum < 2 Then      '読み込みレコードなし
                Ret = 10000
            Else
                'デフォルト値(１記録目)がある場合
                Ret = 0
                For i As Integer = 1 To RecNum - 1
                    ' Only the first row whose UseFlag is exactly the string "1" is used, in read
                    ' order. With flags "0", "1", "1", only the second row's list is loaded.
                    If TblRolHCtrlData(i).UseFlag = "1" Then
                        Ret = ReadTblRolH2(TblRolHCtrlData(i).TblID, TblRolHData)
                        Exit For
                    End If
                Next i
            End If

        Catch ex As SQLiteException 'SQLite関連のエラー 
            Ret = ex.ErrorCode
        Catch ex As Exception '上記以外のエラー
            Me._lastErrorMessage = ex.Message
            Ret = 10000
        End Try

        '読み込み失敗としてマーク
        If Ret <> 0 Then
            Me._succeeded = False
        End If

        '自動アクセスの場合はデータベースを閉じる 2012/1/26
        If Me.AutoAccess Then Me.Close()

        '結果を返す
        Return Ret

    End Function


#Region "鉄骨部材リスト"
    '***********************************************************
    '製品としての鉄骨部材リスト読み込み、書き込み
    '***********************************************************
    '********************************************************
    '概要：鉄骨部材リストの保存
    '入力：「鉄骨部材リスト」構造体（全テーブル）
    '出力：なし
    '制約：
    '********************************************************
    Public Function WriteRolHAll(ByVal RolHCtrlData() As FileFormat.RolHCtrlxStructure) As Integer

        '自動アクセスの場合はデータベースを開く 2012/1/26
        Dim Ret As Integer = 0
        ' Unlike WriteTblRolHAll, this writer and the two RolH readers below do not check or
        ' replace DBname.
        If Me.AutoAccess Then Me.Open()

        '鉄骨部材リストテーブルの作成（存在しなかった場合）
        Me.CreateRolHCtrlTable()
        Me.CreateRolHTable()

        If RolHCtrlData Is Nothing Then
            If Me.AutoAccess Then Me.Close()
            Return Ret
        ElseIf UBound(RolHCtrlData) < 1 Then
            If Me.AutoAccess Then Me.Close()
            Return Ret
        End If


        Dim SqlStr As String = "INSERT INTO RolHCtrl("
        SqlStr &= "TblID,"
        SqlStr &= "TableName,"
        SqlStr &= "UseFlag)"
        SqlStr &= " VALUES (  "
        SqlStr &= "@TblID,"
        SqlStr &= "@TableName,"
        SqlStr &= "@UseFlag)"

        Try
            ' This is the same per-list loop as WriteTblRolHAll, but it writes to RolHCtrl and to
            ' RolH through InsertRolH.
            For i As Integer = 1 To UBound(RolHCtrlData)

                '上で作成したSQL文をセット
                Me._command.Parameters.Clear()
                ' Position i, not RolHCtrlData(i).TblID, becomes the key. Writing again into a
                ' table that already holds these TblIDs makes the insert fail on the primary key.
                Me._command.Parameters.Add("@TblID", DbType.Int16).Value = i
                Me._command.Parameters.Add("@TableName", DbType.String).Value = RolHCtrlData(i).TableName
                Me._command.Parameters.Add("@UseFlag", DbType.String).Value = RolHCtrlData(i).UseFlag

                '「鉄骨部材リスト」追加時のSQL文を発行
                Me._command.CommandText = SqlStr
                Ret = Me._command.ExecuteNonQuery        '追加した数を返す
                If Ret > 0 Then
                    Ret = 0
                End If

                '鉄骨部材リストテーブル情報をデータベースに書き込み 2012/10/11
                Ret = InsertRolH(i, RolHCtrlData(i).TblRolH)
            Next i

        Catch ex As SQLiteException 'SQLite関連のエラー 
            Ret = ex.ErrorCode
        Catch ex As Exception 'その他のエラー 
            Me._lastErrorMessage = ex.Message
            Ret = 10000
        End Try

        '書き込み失敗としてマーク
        If Ret <> 0 Then
            Me._succeeded = False
        End If

        '自動アクセスの場合はデータベースを閉じる 2012/1/26
        If Me.AutoAccess Then Me.Close()

        ' UpdateJobInfo and WriteArrays(True) run only when the final Ret is 0, and only after the
        ' connection has been closed under AutoAccess. Their results are not folded into the
        ' return value.
        If Ret = 0 Then
            '作成日時、データ書き込み日時更新
            Me.UpdateJobInfo()

            Me.WriteArrays(True)
        End If

        '結果を返す
        Return Ret

    End Function


    '***********************************************************
    '「鉄骨部材リスト」読み込み
    '  入力：「鉄骨部材リスト」構造体（全テーブル）
    ' 戻り：正常終了の場合０
    '***********************************************************
    Public Function ReadRolHAll(ByRef RolHCtrlData() As FileFormat.RolHCtrlxStructure) As Integer
        ' The array is reset to a single unused element so that the no-rows path returns UBound 0.
        ReDim RolHCtrlData(0)

        '自動アクセスの場合はデータベースを開く 2009/2/06
        '同時複数アクセスの場合は予め開いておくこと,
        If Me.AutoAccess Then Me.Open()

        ' This path counts and reads RolHCtrl and RolH, while the Tbl-prefixed readers use
        ' TblRolHCtrl and TblRolH.
        Dim RecNum As Integer = Me.GetRecordNumber("RolHCtrl", "")
        If RecNum < 1 Then                      '該当・レコードなし
            If Me.AutoAccess Then Me.Close()
            Return 0
        End If

        '読み込みデータ数が1以上の場合、インスタンス生成（レコード番号1〜RecNum）
        ReDim RolHCtrlData(RecNum)
        For i As Integer = 1 To RecNum
            RolHCtrlData(i) = New FileFormat.RolHCtrlxStructure()
        Next i

        Dim SqlStr As String = "Select * FROM RolHCtrl"
        Dim Reader As SQLiteDataReader
        Dim Ret As Integer

        Try
            Me._command.CommandText = SqlStr                     'SQL文をセット
            Reader = Me._command.ExecuteReader                   ' Read()でSQL文を実行し、結果を1行ずつ返す
            RecNum = 1

            Do
                Reader.Read()                                   'データを1件読み込み
                If Not Reader.HasRows Then Exit Do              'データがない場合、ループを抜ける
                For i As Integer = 0 To Reader.FieldCount - 1   'フィールド数分繰り返し
                    If Reader.IsDBNull(i) Then Continue For
                    Select Case Reader.GetName(i)                       'フィールド名で分岐
                        Case "TblID"
                            RolHCtrlData(RecNum).TblID = CInt(Reader("TblID"))
                        Case "TableName"
                            RolHCtrlData(RecNum).TableName = CStr(Reader("TableName"))
                        Case "UseFlag"
                            RolHCtrlData(RecNum).UseFlag = CStr(Reader("UseFlag"))
                    End Select
                Next i
                RecNum += 1
            Loop

            Reader.Close()

            If RecNum < 2 Then      '読み込みレコードなし
                Ret = 10000
            Else
                'デフォルト値(１記録目)がある場合
                Ret = 0
                ' This follows the same rule as the other readers: each stored row's list is
                ' loaded through ReadRolH2, and Ret keeps the code from the last call.
                For i As Integer = 1 To RecNum - 1
                    Ret = Me.ReadRolH2(RolHCtrlData(i).TblID, RolHCtrlData(i).TblRolH)
                Next i
            End If

        Catch ex As SQLiteException 'SQLite関連のエラー 
            Ret = ex.ErrorCode
        Catch ex As Exception '上記以外のエラー
            Me._lastErrorMessage = ex.Message
            Ret = 10000
        End Try

        '読み込み失敗としてマーク
        If Ret <> 0 Then
            Me._succeeded = False
        End If

        '自動アクセスの場合はデータベースを閉じる 2012/1/26
        If Me.AutoAccess Then Me.Close()

        '結果を返す
        Return Ret

    End Function


    '2024/02/01 Read When Only One flag=1
    Public Function ReadRolH(ByRef RolHData() As FileFormat.RolHxStructure) As Integer
        ' The one-element declaration is replaced by ReDim once the row count is known, and is
        ' unused on the early return.
        Dim RolHCtrlData(0) As FileFormat.RolHCtrlxStructure
        ReDim RolHData(0)

        '自動アクセスの場合はデータベースを開く 2009/2/06
        '同時複数アクセスの場合は予め開いておくこと,
        If Me.AutoAccess Then Me.Open()

        Dim RecNum As Integer = Me.GetRecordNumber("RolHCtrl", "")
        If RecNum < 1 Then                      '該当・レコードなし
            If Me.AutoAccess Then Me.Close()
            Return 0
        End If

        '読み込みデータ数が1以上の場合、インスタンス生成（レコード番号1〜RecNum）
        ReDim RolHCtrlData(RecNum)
        For i As Integer = 1 To RecNum
            RolHCtrlData(i) = New FileFormat.RolHCtrlxStructure()
        Next i

        Dim SqlStr As String = "Select * FROM RolHCtrl"
        Dim Reader As SQLiteDataReader
        Dim Ret As Integer

        Try
            Me._command.CommandText = SqlStr                     'SQL文をセット
            Reader = Me._command.ExecuteReader                   ' Read()でSQL文を実行し、結果を1行ずつ返す
            RecNum = 1

            Do
                Reader.Read()                                   'データを1件読み込み
                If Not Reader.HasRows Then Exit Do              'データがない場合、ループを抜ける
                For i As Integer = 0 To Reader.FieldCount - 1   'フィールド数分繰り返し
                    If Reader.IsDBNull(i) Then Continue For
                    Select Case Reader.GetName(i)                       'フィールド名で分岐
                        Case "TblID"
                            RolHCtrlData(RecNum).TblID = CInt(Reader("TblID"))
                        Case "TableName"
                            RolHCtrlData(RecNum).TableName = CStr(Reader("TableName"))
                        Case "UseFlag"
                            RolHCtrlData(RecNum).UseFlag = CStr(Reader("UseFlag"))
                    End Select
                Next i
                RecNum += 1
            Loop

            Reader.Close()

            If RecNum < 2 Then      '読み込みレコードなし
                Ret = 10000
            Else
                'デフォルト値(１記録目)がある場合
                Ret = 0
                For i As Integer = 1 To RecNum - 1
                    ' The loop stops at the first row flagged "1". With no flagged row, RolHData
                    ' keeps its single unused element and Ret stays 0.
                    If RolHCtrlData(i).UseFlag = "1" Then
                        Ret = Me.ReadRolH2(RolHCtrlData(i).TblID, RolHData)
                        Exit For
                    End If
                Next i
            End If

        Catch ex As SQLiteException 'SQLite関連のエラー 
            Ret = ex.ErrorCode
        Catch ex As Exception '上記以外のエラー
            Me._lastErrorMessage = ex.Message
            Ret = 10000
        End Try

        '読み込み失敗としてマーク
        If Ret <> 0 Then
            Me._succeeded = False
        End If

        '自動アクセスの場合はデータベースを閉じる 2012/1/26
        If Me.AutoAccess Then Me.Close()

        '結果を返す
        Return Ret

    End Function

#End Region

#Region "鉄骨部材リスト"
    'テーブル作成(鉄骨部材リスト管理）
    Private Function CreateTblRolHCtrlTable() As Boolean
        Dim SqlStr As String

        CreateTblRolHCtrlTable = True

        ' IF NOT EXISTS makes this statement a no-op when the table is already there, so each
        ' write call can run it without losing data. SQLite keywords are case-insensitive, so the
        ' mixed case is accepted.
        SqlStr = "CREATE TABLE " & " If Not EXISTS TblRolHCtrl( "
        ' SQLite ignores sizes in parentheses such as Integer(4) and TEXT(50); they only set the
        ' column's type affinity, so longer text is stored unchanged. TblID as primary key allows
        ' one row per list.
        SqlStr &= "TblID Integer(4) Primary Key,"
        SqlStr &= "TableName TEXT(50) ,"
        SqlStr &= "UseFlag TEXT(1) )"

        Try
            Me._command.CommandText = SqlStr

            ' A negative result from ExecuteNonQuery calls ClearTable with an empty name. Any
            ' exception makes the function return False instead of True.
            If Me._command.ExecuteNonQuery < 0 Then
                Me.ClearTable("")
            End If
        Catch ex As Exception
            CreateTblRolHCtrlTable = False
        End Try
    End Function

    'テーブル作成(鉄骨部材リスト管理）
    Private Function CreateRolHCtrlTable() As Boolean
        Dim SqlStr As String

        CreateRolHCtrlTable = True

        SqlStr = "CREATE TABLE " & " If Not EXISTS RolHCtrl( "
        SqlStr &= "TblID Integer(4) Primary Key,"
        SqlStr &= "TableName TEXT(50) ,"
        SqlStr &= "UseFlag TEXT(1) )"

        Try
            Me._command.CommandText = SqlStr

            ' Creation and result handling are the same as in CreateTblRolHCtrlTable, but for the
            ' RolHCtrl table.
            If Me._command.ExecuteNonQuery < 0 Then
                Me.ClearTable("")
            End If
        Catch ex As Exception
            CreateRolHCtrlTable = False
        End Try
    End Function

    'テーブル作成(鉄骨部材リスト)
    Private Function CreateTblRolHTable() As Boolean
        Dim SqlStr As String

        CreateTblRolHTable = True

        ' Each detail row holds one member: KEI as text, the REAL columns HH, BB, TW, TF and RR,
        ' and the integer MM.
        SqlStr = "CREATE TABLE " & " If Not EXISTS TblRolH( "
        SqlStr &= "TblID Integer(4),"
        SqlStr &= "ID Integer(4),"
        SqlStr &= "KEI TEXT(2) ,"     'KEI  2014/01/25
        SqlStr &= "HH REAL ,"         'HH
        SqlStr &= "BB REAL ,"         'BB
        SqlStr &= "TW REAL ,"         'TW
        SqlStr &= "TF REAL ,"         'TF
        SqlStr &= "RR REAL ,"         'RR
        SqlStr &= "MM Integer(3) ,"    'Mark
        ' The composite key (TblID, ID) allows the same ID in different lists but only once within
        ' a list. Inserting an existing pair raises an SQLiteException.
        SqlStr &= "Primary Key(TblID,ID))"

        Try
            Me._command.CommandText = SqlStr

            If Me._command.ExecuteNonQuery < 0 Then
                Me.ClearTable("")
            End If
        Catch ex As Exception
            CreateTblRolHTable = False
        End Try
    End Function

    'テーブル作成(鉄骨部材リスト)
    Private Function CreateRolHTable() As Boolean
        Dim SqlStr As String

        CreateRolHTable = True

        SqlStr = "CREATE TABLE " & " If Not EXISTS RolH( "
        SqlStr &= "TblID Integer(4),"
        SqlStr &= "ID Integer(4),"
        SqlStr &= "KEI TEXT(2) ,"     'KEI  2014/01/25
        SqlStr &= "HH REAL ,"         'HH
        SqlStr &= "BB REAL ,"         'BB
        SqlStr &= "TW REAL ,"         'TW
        SqlStr &= "TF REAL ,"         'TF
        SqlStr &= "RR REAL ,"         'RR
        SqlStr &= "MM Integer(3) ,"   'Mark
        SqlStr &= "Primary Key(TblID,ID))"

        Try
            Me._command.CommandText = SqlStr

            If Me._command.ExecuteNonQuery < 0 Then
                ' This variant passes "RolH" to ClearTable, where the other three create methods
                ' pass an empty string.
                Me.ClearTable("RolH")
            End If
        Catch ex As Exception
            CreateRolHTable = False
        End Try
    End Function

    '***********************************************************
    '個別テーブル情報の書き込み
    '  入力：テーブルID、「鉄骨部材リスト」構造体
    ' 戻り：正常終了の場合０
    '***********************************************************
    Private Function InsertTblRolH(ByVal TblID As Integer,
                                   ByVal TblRolHData() As FileFormat.RolHxStructure) As Integer

        Dim Ret As Integer = 0

        ' Nothing, or UBound 0, means there are no member rows: 0 is returned and nothing is
        ' inserted.
        If TblRolHData Is Nothing Then
            Return Ret
        ElseIf UBound(TblRolHData) < 1 Then
            Return Ret
        End If


        Dim SqlStr As String = "INSERT INTO TblRolH("
        SqlStr &= "TblID,"
        SqlStr &= "ID,"
        SqlStr &= "KEI,"      'KEI  2014/01/25
        SqlStr &= "HH,"       'HH
        SqlStr &= "BB,"       'BB
        SqlStr &= "TW,"       'TW
        SqlStr &= "TF,"       'TF
        SqlStr &= "RR,"       'RR
        SqlStr &= "MM)"       'Mark
        SqlStr &= " VALUES (  "
        SqlStr &= "@TblID,"
        SqlStr &= "@ID,"
        SqlStr &= "@KEI,"     'KEI  2014/01/25
        SqlStr &= "@HH,"      'HH
        SqlStr &= "@BB,"      'BB
        SqlStr &= "@TW,"      'TW
        SqlStr &= "@TF,"      'TF
        SqlStr &= "@RR,"      'RR
        SqlStr &= "@MM)"      'Mark

        Try
            ' Members are written from index 1, and ID is the member's array position. A list of 4
            ' members gets IDs 1 to 4 under the given TblID.
            For i As Integer = 1 To UBound(TblRolHData)

                '上で作成したSQL文をセット
                Me._command.Parameters.Clear()
                ' TblID, ID and MM are bound as Int16, HH to RR as Double, and KEI as String.
                Me._command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                Me._command.Parameters.Add("@ID", DbType.Int16).Value = i
                Me._command.Parameters.Add("@KEI", DbType.String).Value = TblRolHData(i).KEI
                Me._command.Parameters.Add("@HH", DbType.Double).Value = TblRolHData(i).HH
                Me._command.Parameters.Add("@BB", DbType.Double).Value = TblRolHData(i).BB
                Me._command.Parameters.Add("@TW", DbType.Double).Value = TblRolHData(i).TW
                Me._command.Parameters.Add("@TF", DbType.Double).Value = TblRolHData(i).TF
                Me._command.Parameters.Add("@RR", DbType.Double).Value = TblRolHData(i).RR
                Me._command.Parameters.Add("@MM", DbType.Int16).Value = TblRolHData(i).MM

                '「鉄骨部材リスト」追加時のSQL文を発行
                Me._command.CommandText = SqlStr
                ' A positive insert count becomes 0, so after the loop Ret is 0 when every row was
                ' inserted.
                Ret = Me._command.ExecuteNonQuery        '追加した数を返す
                If Ret > 0 Then
                    Ret = 0
                End If
            Next i

        Catch ex As SQLiteException 'SQLite関連のエラー 
            ' An exception ends the loop, and rows inserted before it are not removed here. The
            ' code is returned to the calling writer rather than rethrown, and this method does
            ' not touch _succeeded.
            Ret = ex.ErrorCode
        Catch ex As Exception 'その他のエラー 
            Me._lastErrorMessage = ex.Message
            Ret = 10000
        End Try

        Return Ret

    End Function

    '***********************************************************
    '個別テーブル情報の書き込み
    '  入力：テーブルID、「鉄骨部材リスト」構造体
    ' 戻り：正常終了の場合０
    '***********************************************************
    Private Function InsertRolH(ByVal TblID As Integer,
                                ByVal RolHData() As FileFormat.RolHxStructure) As Integer

        Dim Ret As Integer = 0

        If RolHData Is Nothing Then
            Return Ret
        ElseIf UBound(RolHData) < 1 Then
            Return Ret
        End If


        Dim SqlStr As String = "INSERT INTO RolH("
        SqlStr &= "TblID,"
        SqlStr &= "ID,"
        SqlStr &= "KEI,"       'KEI  2014/01/25
        SqlStr &= "HH,"        'HH
        SqlStr &= "BB,"        'BB
        SqlStr &= "TW,"        'TW
        SqlStr &= "TF,"        'TF
        SqlStr &= "RR,"        'RR
        SqlStr &= "MM)"        'Mark
        SqlStr &= " VALUES (  "
        SqlStr &= "@TblID,"
        SqlStr &= "@ID,"
        SqlStr &= "@KEI,"      'KEI  2014/01/25
        SqlStr &= "@HH,"       'HH
        SqlStr &= "@BB,"       'BB
        SqlStr &= "@TW,"       'TW
        SqlStr &= "@TF,"       'TF
        SqlStr &= "@RR,"       'RR
        SqlStr &= "@MM)"       'Mark

        Try
            ' This mirrors InsertTblRolH for the RolH table: IDs run from 1 to UBound by position
            ' under the given TblID.
            For i As Integer = 1 To UBound(RolHData)

                '上で作成したSQL文をセット
                Me._command.Parameters.Clear()
                Me._command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                Me._command.Parameters.Add("@ID", DbType.Int16).Value = i
                Me._command.Parameters.Add("@KEI", DbType.String).Value = RolHData(i).KEI
                Me._command.Parameters.Add("@HH", DbType.Double).Value = RolHData(i).HH
                Me._command.Parameters.Add("@BB", DbType.Double).Value = RolHData(i).BB
                Me._command.Parameters.Add("@TW", DbType.Double).Value = RolHData(i).TW
                Me._command.Parameters.Add("@TF", DbType.Double).Value = RolHData(i).TF
                Me._command.Parameters.Add("@RR", DbType.Double).Value = RolHData(i).RR
                Me._command.Parameters.Add("@MM", DbType.Int16).Value = RolHData(i).MM

                '「鉄骨部材リスト」追加時のSQL文を発行
                Me._command.CommandText = SqlStr
                Ret = Me._command.ExecuteNonQuery        '追加した数を返す
                If Ret > 0 Then
                    Ret = 0
                End If
            Next i

        Catch ex As SQLiteException 'SQLite関連のエラー 
            ' Errors map the same way as in InsertTblRolH: the SQLite error code, or 10000 with
            ' the message kept in _lastErrorMessage.
            Ret = ex.ErrorCode
        Catch ex As Exception 'その他のエラー 
            Me._lastErrorMessage = ex.Message
            Ret = 10000
        End Try

        Return Ret

    End Function

#End Region


End Class
End Namespace
