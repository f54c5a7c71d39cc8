' Writes and reads reinforcing-bar diameter and material rows for one table ID in two SQLite
' tables, TblMateTk and MateTk, as part of the Database class. The two insert methods share one
' parameterised INSERT text and hand every array element to ExecuteTableCommand once for each
' sub-structure that is present, together with a numeric Buzai code. The two load methods read
' every row back, keep those whose TblID matches, and start a new array element whenever BarKei
' differs from the previous kept row. Both loaders first build a default array from TableNames,
' and return a copy of it through CopyRecords when there are no rows or an error occurs. Arrays
' are used from index 1, and each method returns 0, a SQLite error code, or 10000.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "### 基礎テーブル"

    ''' <summary>
    ''' [メソッド]基礎テーブルに鉄筋材料情報を登録する
    ''' </summary>
    ''' <param name="TblID">対象テーブルID</param>
    ''' <param name="DAN">鉄筋材料情報配列</param>
    ''' <returns>エラー番号</returns>
    ''' <remarks></remarks>
    Private Function InsertTableRecords(ByVal TblID As Integer, ByVal DAN() As FileFormat.MATETKSTDxStructure) As Integer
        ' The SQL text is built once and reused for every call below; its six named parameters,
        ' @TblID through @BarMate, are left for ExecuteTableCommand to bind, so those names are
        ' the contract between the two methods.
        Dim DBCommand As String
        ' Zero means success; each step below runs only while this is still zero, so the first
        ' nonzero code returned by ExecuteTableCommand is the one this method returns.
        Dim DBError As Integer = 0

        '配列要素数が初期値と同じなら終了
        If DAN Is Nothing OrElse
           UBound(DAN) < 1 Then '要素は(1)から使用
            ' A Nothing array, or one whose upper bound is 0 so that it holds only the unused slot
            ' 0, writes nothing and still reports success.
            Return DBError '正常終了
        End If

        ' Target is TblMateTk; InsertRecords builds the same statement for MateTk, so column
        ' changes must be made in both.
        DBCommand = "INSERT INTO TblMateTk("
        DBCommand = DBCommand & "TblID,"      'テーブルID
        DBCommand = DBCommand & "Buzai,"       '部材
        DBCommand = DBCommand & "BarIti,"          '位置
        DBCommand = DBCommand & "BarDirc,"          '向き
        DBCommand = DBCommand & "BarKei,"           '鉄筋径
        DBCommand = DBCommand & "BarMate)"          '材料
        DBCommand = DBCommand & " VALUES (  "
        DBCommand = DBCommand & "@TblID," '1
        DBCommand = DBCommand & "@Buzai," '2
        DBCommand = DBCommand & "@BarIti," '3
        DBCommand = DBCommand & "@BarDirc," '4
        DBCommand = DBCommand & "@BarKei," '5
        DBCommand = DBCommand & "@BarMate)" '6

        ' A single Try covers the whole loop, so an exception in any element stops the writing of
        ' that element and of every later one.
        Try
            ' Each element from 1 upward is examined in turn. Within one element the
            ' sub-structures are checked in a fixed order, and each one that is not Nothing
            ' produces one ExecuteTableCommand call with its own Buzai code. Example: an element
            ' with only StandardRebar and Spec01 set yields two calls, with Buzai -1 and 18.
            For i As Integer = 1 To UBound(DAN)


                '共通規格
                If DBError = 0 AndAlso DAN(i).StandardRebar IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    -1,                      '部材 StandardRebarは-1
                    DAN(i)
                    )
                End If

                ' RebarSet01 to RebarSet07 take codes 1 to 7, equal to their suffix. The whole
                ' element DAN(i) is passed on every call, so the Buzai code is the only argument
                ' that tells these calls apart.
                If DBError = 0 AndAlso DAN(i).RebarSet01 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    1,                      '部材 RebarSet01は1
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet02 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    2,                      '部材 RebarSet02は2
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet03 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    3,                      '部材 RebarSet03は3
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet04 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    4,                      '部材 RebarSet04は4
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet05 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    5,                      '部材 RebarSet05は5
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet06 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    6,                      '部材 RebarSet06は6
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet07 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    7,                      '部材 RebarSet07は7
                    DAN(i)
                    )
                End If

                ' The directional sets continue the numbering after RebarSet07: DirectionalSet01
                ' is 8, so DirectionalSetNN gets NN + 7, ending with DirectionalSet08 at 15.
                If DBError = 0 AndAlso DAN(i).DirectionalSet01 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    8,                      '部材 DirectionalSet01は8
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).DirectionalSet02 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    9,                      '部材 DirectionalSet02は9
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).DirectionalSet03 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    10,                      '部材 DirectionalSet03は10
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).DirectionalSet04 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    11,                      '部材 DirectionalSet04は11
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).DirectionalSet05 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    12,                      '部材 DirectionalSet05は12
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).DirectionalSet06 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    13,                      '部材 DirectionalSet06は13
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).DirectionalSet07 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    14,                      '部材 DirectionalSet07は14
                    DAN(i)
                    )
                End If


                If DBError = 0 AndAlso DAN(i).DirectionalSet08 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    15,                      '部材 DirectionalSet08は15
                    DAN(i)
                    )
                End If

                ' RebarSet08 and RebarSet09 do not follow the pattern of the first seven rebar
                ' sets; they take 16 and 17 because they come after the directional sets. Changing
                ' any code here changes the value stored in the Buzai column, which the load
                ' methods pass straight back to SetBarValues.
                If DBError = 0 AndAlso DAN(i).RebarSet08 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    16,                      '部材 RebarSet08は16
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet09 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    17,                      '部材 RebarSet09は17
                    DAN(i)
                    )
                End If


                ' Spec01 and Spec02 take codes 18 and 19.
                If DBError = 0 AndAlso DAN(i).Spec01 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    18,                      '部材 Spec01は18
                    DAN(i)
                    )
                End If


                If DBError = 0 AndAlso DAN(i).Spec02 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    19,                      '部材 Spec02は19
                    DAN(i)
                    )
                End If
                ' VOID takes the highest code, 20.
                If DBError = 0 AndAlso DAN(i).VOID IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    20,                      '部材 VOIDは20
                    DAN(i)
                    )
                End If

            Next i
        Catch ex As SQLiteException
            ' A SQLite failure returns that library's own error code.
            DBError = ex.ErrorCode
        Catch ex As Exception
            ' Any other exception is reported as 10000, the same code the loaders use, with its
            ' message kept in _lastErrorMessage for the caller; unlike the load methods, this path
            ' leaves _succeeded unchanged.
            _lastErrorMessage = ex.Message
            DBError = 10000
        End Try

        Return DBError
    End Function

    ''' <summary>
    ''' [メソッド]テンポラリテーブルに鉄筋材料情報を登録する
    ''' </summary>
    ''' <param name="TblID">対象テーブルID</param>
    ''' <param name="DAN">鉄筋材料情報配列</param>
    ''' <returns>エラー番号</returns>
    ''' <remarks></remarks>
    Private Function InsertRecords(ByVal TblID As Integer, ByVal DAN() As FileFormat.MATETKSTDxStructure) As Integer
        ' Same steps as InsertTableRecords, but the rows go into MateTk instead of TblMateTk; the
        ' two methods must be kept in step, including their Buzai codes.
        Dim DBCommand As String
        Dim DBError As Integer = 0

        '配列要素数が初期値と同じなら終了
        If DAN Is Nothing OrElse
           UBound(DAN) < 1 Then '要素は(1)から使用
            ' Nothing to write when the array is Nothing or has no element at index 1 or above;
            ' this still counts as success.
            Return DBError '正常終了
        End If

        DBCommand = "INSERT INTO MateTk("
        DBCommand = DBCommand & "TblID,"      'テーブルID
        DBCommand = DBCommand & "Buzai,"       '部材
        DBCommand = DBCommand & "BarIti,"          '位置
        DBCommand = DBCommand & "BarDirc,"          '向き
        DBCommand = DBCommand & "BarKei,"           '鉄筋径
        DBCommand = DBCommand & "BarMate)"           '材料
        DBCommand = DBCommand & " VALUES (  "
        DBCommand = DBCommand & "@TblID," '1
        DBCommand = DBCommand & "@Buzai," '2
        DBCommand = DBCommand & "@BarIti," '3
        DBCommand = DBCommand & "@BarDirc," '4
        DBCommand = DBCommand & "@BarKei," '5
        DBCommand = DBCommand & "@BarMate)" '6
        ' One Try around the whole loop: the first exception ends all remaining writes.
        Try
            ' Elements are scanned from 1, and each non-Nothing sub-structure causes one insert
            ' carrying its Buzai code.
            For i As Integer = 1 To UBound(DAN)


                '共通規格
                If DBError = 0 AndAlso DAN(i).StandardRebar IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    -1,                      '部材 StandardRebarは-1
                    DAN(i)
                    )
                End If

                ' RebarSet01 to RebarSet07 use codes 1 to 7.
                If DBError = 0 AndAlso DAN(i).RebarSet01 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    1,                      '部材 RebarSet01は1
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet02 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    2,                      '部材 RebarSet02は2
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet03 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    3,                      '部材 RebarSet03は3
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet04 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    4,                      '部材 RebarSet04は4
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet05 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    5,                      '部材 RebarSet05は5
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet06 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    6,                      '部材 RebarSet06は6
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet07 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    7,                      '部材 RebarSet07は7
                    DAN(i)
                    )
                End If

                ' DirectionalSet01 to DirectionalSet08 use codes 8 to 15.
                If DBError = 0 AndAlso DAN(i).DirectionalSet01 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    8,                      '部材 DirectionalSet01は8
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).DirectionalSet02 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    9,                      '部材 DirectionalSet02は9
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).DirectionalSet03 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    10,                      '部材 DirectionalSet03は10
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).DirectionalSet04 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    11,                      '部材 DirectionalSet04は11
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).DirectionalSet05 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    12,                      '部材 DirectionalSet05は12
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).DirectionalSet06 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    13,                      '部材 DirectionalSet06は13
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).DirectionalSet07 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    14,                      '部材 DirectionalSet07は14
                    DAN(i)
                    )
                End If


                If DBError = 0 AndAlso DAN(i).DirectionalSet08 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    15,                      '部材 DirectionalSet08は15
                    DAN(i)
                    )
                End If

                ' RebarSet08 and RebarSet09 take 16 and 17, after the directional sets, exactly as
                ' in InsertTableRecords.
                If DBError = 0 AndAlso DAN(i).RebarSet08 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    16,                      '部材 RebarSet08は16
                    DAN(i)
                    )
                End If

                If DBError = 0 AndAlso DAN(i).RebarSet09 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    17,                      '部材 RebarSet09は17
                    DAN(i)
                    )
                End If


                ' Spec01, Spec02 and VOID follow with 18, 19 and 20.
                If DBError = 0 AndAlso DAN(i).Spec01 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    18,                      '部材 Spec01は18
                    DAN(i)
                    )
                End If


                If DBError = 0 AndAlso DAN(i).Spec02 IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    19,                      '部材 Spec02は19
                    DAN(i)
                    )
                End If
                If DBError = 0 AndAlso DAN(i).VOID IsNot Nothing Then
                    '材料
                    DBError = ExecuteTableCommand(
                    DBCommand,
                    TblID,
                    20,                      '部材 VOIDは20
                    DAN(i)
                    )
                End If

            Next i
        Catch ex As SQLiteException
            ' SQLite failures pass their library error code through unchanged.
            DBError = ex.ErrorCode
        Catch ex As Exception
            ' Other exceptions become 10000, and their message is kept for the caller.
            _lastErrorMessage = ex.Message
            DBError = 10000
        End Try

        Return DBError
    End Function

    ''' <summary>
    ''' [メソッド]基礎テーブルから鉄筋材料情報を取得する
    ''' </summary>
    ''' <param name="TblID">対象テーブルID</param>
    ''' <param name="DANx">鉄筋材料情報配列 (出力)</param>
    ''' <returns>エラー番号</returns>
    ''' <remarks></remarks>
    Private Function LoadTableRecords(ByVal TblID As Integer, ByRef DANx() As FileFormat.MATETKSTDxStructure) As Integer
        ' DBCommand is reused: it ends up holding the SELECT text that is sent to the database.
        Dim DBCommand As String
        Dim DBReader As SQLiteDataReader = Nothing
        ' RecNum first holds the row count from GetRecordNumber, then is reset and reused as the
        ' index of the current output element.
        Dim RecNum As Integer = 0
        Dim DBError As Integer = 0
        Dim i As Integer

        ' These hold the current row's column values. They are declared outside the row loop, so a
        ' NULL column leaves the previous row's value in place.
        Dim TblIDIN As Integer = 0
        Dim BuzaiIN As Integer
        Dim BarItiIN As String = ""
        Dim BarDircIN As String = ""
        Dim BarKeiIN As String = String.Empty
        ' BarKeiINPre holds the BarKei of the last kept row; it starts empty, so the first
        ' matching row with a non-empty BarKei opens element 1.
        Dim BarKeiINPre As String = String.Empty
        Dim BarMateIN As String = ""

        'まず 既定値を入れた配列を準備。　文字列を入れる
        Dim DANI(TableCount) As FileFormat.MATETKSTDxStructure
        ' Builds the default result: element i gets TableNames(i - 1) as BarKei in every
        ' sub-structure. With TableCount 3, element 2 is labelled with TableNames(1). Slot 0 is
        ' declared but not filled.
        For i = 1 To TableCount
            DANI(i) = New FileFormat.MATETKSTDxStructure
            DANI(i).StandardRebar.BarKei = TableNames(i - 1)
            DANI(i).StandardRebar.BarMate = "SD295" '鉄コンの時記載漏れがある
            '共通規格
            DANI(i).RebarSet01.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet01.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet01.Other.BarKei = TableNames(i - 1)
            '共通規格
            DANI(i).RebarSet02.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet02.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet02.Other.BarKei = TableNames(i - 1)
            '共通規格
            DANI(i).RebarSet03.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet03.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet03.Other.BarKei = TableNames(i - 1)
            '共通規格
            DANI(i).RebarSet04.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet04.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet04.Other.BarKei = TableNames(i - 1)


            '共通規格
            DANI(i).RebarSet05.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet05.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet05.Other.BarKei = TableNames(i - 1)
            '共通規格
            DANI(i).RebarSet06.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet06.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet06.Other.BarKei = TableNames(i - 1)
            '共通規格
            DANI(i).RebarSet07.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet07.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet07.Other.BarKei = TableNames(i - 1)
            ' Each directional set carries six entries, Hokyo, Main and Other in X and in Y, all
            ' given the same diameter label.
            DANI(i).DirectionalSet01.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet01.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet01.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet01.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet01.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet01.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet02.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet02.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet02.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet02.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet02.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet02.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet03.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet03.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet03.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet03.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet03.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet03.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet04.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet04.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet04.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet04.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet04.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet04.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet05.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet05.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet05.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet05.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet05.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet05.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet06.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet06.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet06.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet06.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet06.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet06.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet07.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet07.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet07.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet07.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet07.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet07.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet08.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet08.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet08.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet08.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet08.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet08.OtherY.BarKei = TableNames(i - 1)

            '共通規格
            DANI(i).RebarSet08.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet08.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet08.Other.BarKei = TableNames(i - 1)
            '共通規格
            DANI(i).RebarSet09.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet09.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet09.Other.BarKei = TableNames(i - 1)
            ' Spec01, Spec02 and VOID each hold a single entry and receive the same label.
            DANI(i).Spec01.BarKei = TableNames(i - 1)
            DANI(i).Spec02.BarKei = TableNames(i - 1)
            DANI(i).VOID.BarKei = TableNames(i - 1)

        Next i

        DBCommand = " WHERE TblID=" & TblID

        '件数取得
        RecNum = Me.GetRecordNumber(
            "TblMateTk",
            ""
            )

        ' When GetRecordNumber reports no rows, the caller receives a copy of the defaults
        ' together with 0, not an error.
        If RecNum < 1 Then 'レコードが存在しない場合、終了
            '既定値を設定
            Call CopyRecords(
                   DANI,
                   DANx
                   )
            Return 0
        End If


        '全件取得
        DBCommand = "Select * FROM TblMateTk"


        ' Every row of the table is read; filtering by TblID happens row by row in code, not in
        ' the SELECT.
        Try

            'レコード位置セット
            _command.CommandText = DBCommand

            'データリーダー取得
            DBReader = _command.ExecuteReader

            ' From here RecNum counts output elements, not rows.
            RecNum = 0

            ' Each pass reads one row; the only exits are the HasRows test below and an exception
            ' caught by the Catch blocks.
            While True

                'データリーダーを1件読み込む
                DBReader.Read()

                If DBReader.HasRows = False Then _
                                                Exit While

                ' Columns are matched by name, so their order in the table does not matter, and
                ' NULL columns are skipped.
                For i = 0 To DBReader.FieldCount - 1

                    If DBReader.IsDBNull(i) = False Then

                        Select Case DBReader.GetName(i)

                            ' With Option Strict Off the reader's values are converted implicitly
                            ' to Integer or String; a value that cannot be converted raises an
                            ' exception, which ends the read with an error code.
                            Case "TblID"
                                'テーブルID
                                TblIDIN = DBReader("TblID")
                            Case "Buzai"
                                '部材
                                BuzaiIN = DBReader("Buzai")
                            Case "BarIti"
                                '位置
                                BarItiIN = DBReader("BarIti")
                            Case "BarDirc"
                                '向き
                                BarDircIN = DBReader("BarDirc")
                            Case "BarKei"
                                '鉄筋径
                                BarKeiIN = DBReader("BarKei")
                            Case "BarMate"
                                '材料
                                BarMateIN = DBReader("BarMate")
                        End Select
                    End If
                Next i
                'データ入力
                If TblIDIN = TblID Then
                    ' Consecutive kept rows with the same BarKei are merged into one element, and
                    ' a change starts a new one. Example: kept rows with BarKei D10, D10, D13 give
                    ' RecNum 1, 1, 2, so the first two rows fill element 1 and the third fills
                    ' element 2. A BarKei that returns after a different one opens another
                    ' element.
                    If String.Compare(BarKeiIN, BarKeiINPre) = 0 Then
                    Else

                        'リスト数字を変え、前を記録
                        RecNum += 1
                        'データの大きさを変えるオプション
                        ReDim Preserve DANx(RecNum)

                        ' The slot added by ReDim Preserve gets a fresh structure, so here the
                        ' output starts from the structure's own defaults rather than the
                        ' TableNames labels. The final array size equals the number of groups.
                        DANx(RecNum) = New FileFormat.MATETKSTDxStructure
                        BarKeiINPre = BarKeiIN
                    End If
                    ' Every kept row, including the first row of a group, is written into the
                    ' current element. SetBarValues receives the row's Buzai code, which is the
                    ' same code the insert methods stored, together with the other columns.
                    Call SetBarValues(
                        DANx(RecNum),
                        BuzaiIN,
                        BarItiIN,
                        BarDircIN,
                        BarKeiIN,
                        BarMateIN
                        )
                End If
            End While
            ' The table had rows but none were kept for this TblID; this is treated as an error,
            ' so the defaults are returned below.
            If RecNum < 1 Then
                DBError = 10000
            End If
            DBReader.Close()
        Catch ex As SQLiteException
            DBError = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            DBError = 10000
        Finally
            ' Closing again in Finally covers the exception paths, where the Close above is never
            ' reached.
            If DBReader IsNot Nothing Then DBReader.Close()
        End Try

        ' Any nonzero code, including 10000 for no kept rows, clears _succeeded and replaces
        ' whatever was built in DANx with a copy of the defaults, so after a failure reported here
        ' the caller does not get a partly filled array.
        If DBError <> 0 Then

            _succeeded = False

            Call CopyRecords(
                DANI,
                DANx
                )
        End If

        Return DBError

    End Function

    ''' <summary>
    ''' [メソッド]テンポラリテーブルから鉄筋材料情報を取得する
    ''' </summary>
    ''' <param name="TblID">対象テーブルID</param>
    ''' <param name="DANx">鉄筋材料情報配列 (出力)</param>
    ''' <returns>エラー番号</returns>
    ''' <remarks></remarks>
    Private Function LoadRecords(ByVal TblID As Integer, ByRef DANx() As FileFormat.MATETKSTDxStructure) As Integer
        ' Same reading logic as LoadTableRecords, but against MateTk. Here DANx is sized to
        ' TableCount up front and pre-filled with clones of the defaults, and groups are written
        ' into those existing slots instead of growing the array.
        Dim DBCommand As String
        Dim DBReader As SQLiteDataReader = Nothing
        Dim RecNum As Integer = 0
        Dim DBError As Integer = 0
        Dim i As Integer

        Dim TblIDIN As Integer = 0
        Dim BuzaiIN As Integer
        Dim BarItiIN As String = ""
        Dim BarDircIN As String = ""
        Dim BarKeiIN As String = String.Empty
        Dim BarKeiINPre As String = String.Empty
        Dim BarMateIN As String = ""

        'まず 既定値を入れた配列を準備。　文字列を入れる
        Dim DANI(TableCount) As FileFormat.MATETKSTDxStructure
        ' The output is allocated before any read, with a fresh structure in every slot including
        ' 0, so each index up to TableCount can be handed to SetBarValues.
        ReDim DANx(TableCount)
        For i = 0 To TableCount
            DANx(i) = New FileFormat.MATETKSTDxStructure
        Next i
        For i = 1 To TableCount
            DANI(i) = New FileFormat.MATETKSTDxStructure
            DANI(i).StandardRebar.BarKei = TableNames(i - 1)
            DANI(i).StandardRebar.BarMate = "SD295" '鉄コンの時記載漏れがある
            '共通規格
            DANI(i).RebarSet01.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet01.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet01.Other.BarKei = TableNames(i - 1)
            '共通規格
            DANI(i).RebarSet02.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet02.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet02.Other.BarKei = TableNames(i - 1)
            '共通規格
            DANI(i).RebarSet03.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet03.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet03.Other.BarKei = TableNames(i - 1)
            '共通規格
            DANI(i).RebarSet04.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet04.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet04.Other.BarKei = TableNames(i - 1)


            '共通規格
            DANI(i).RebarSet05.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet05.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet05.Other.BarKei = TableNames(i - 1)
            '共通規格
            DANI(i).RebarSet06.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet06.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet06.Other.BarKei = TableNames(i - 1)
            '共通規格
            DANI(i).RebarSet07.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet07.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet07.Other.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet01.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet01.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet01.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet01.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet01.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet01.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet02.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet02.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet02.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet02.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet02.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet02.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet03.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet03.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet03.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet03.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet03.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet03.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet04.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet04.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet04.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet04.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet04.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet04.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet05.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet05.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet05.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet05.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet05.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet05.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet06.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet06.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet06.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet06.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet06.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet06.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet07.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet07.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet07.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet07.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet07.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet07.OtherY.BarKei = TableNames(i - 1)

            DANI(i).DirectionalSet08.HokyoX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet08.HokyoY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet08.MainX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet08.MainY.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet08.OtherX.BarKei = TableNames(i - 1)
            DANI(i).DirectionalSet08.OtherY.BarKei = TableNames(i - 1)

            '共通規格
            DANI(i).RebarSet08.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet08.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet08.Other.BarKei = TableNames(i - 1)
            '共通規格
            DANI(i).RebarSet09.Hokyo.BarKei = TableNames(i - 1)
            DANI(i).RebarSet09.Main.BarKei = TableNames(i - 1)
            DANI(i).RebarSet09.Other.BarKei = TableNames(i - 1)
            DANI(i).Spec01.BarKei = TableNames(i - 1)
            DANI(i).Spec02.BarKei = TableNames(i - 1)
            DANI(i).VOID.BarKei = TableNames(i - 1)

            ' Each output slot starts as a clone of its default, so fields that no row touches
            ' keep the TableNames label and the SD295 material.
            DANx(i) = DANI(i).Clone

        Next i

        DBCommand = " WHERE TblID=" & TblID

        '件数取得
        RecNum = Me.GetRecordNumber(
            "MateTk",
            ""
            )

        ' No rows in MateTk: DANx, which already holds the defaults, is replaced by a fresh copy
        ' and 0 is returned.
        If RecNum < 1 Then 'レコードが存在しない場合、終了
            Call CopyRecords(
                   DANI,
                   DANx
                   )
            Return 0
        End If


        '全件取得
        DBCommand = "Select * FROM MateTk"


        ' Reads every row of MateTk and keeps only those whose TblID equals the argument.
        Try

            'レコード位置セット

            _command.CommandText = DBCommand

            'データリーダー取得
            DBReader = _command.ExecuteReader


            RecNum = 0

            While True

                'データリーダーを1件読み込む
                DBReader.Read()


                If DBReader.HasRows = False Then _
                                                Exit While

                ' Column handling matches LoadTableRecords: columns are matched by name, and a
                ' NULL leaves the previous row's value.
                For i = 0 To DBReader.FieldCount - 1

                    If DBReader.IsDBNull(i) = False Then

                        Select Case DBReader.GetName(i)

                            Case "TblID"
                                'テーブルID
                                TblIDIN = DBReader("TblID")
                            Case "Buzai"
                                '部材
                                BuzaiIN = DBReader("Buzai")
                            Case "BarIti"
                                BarItiIN = DBReader("BarIti")
                            Case "BarDirc"
                                BarDircIN = DBReader("BarDirc")
                            Case "BarKei"
                                BarKeiIN = DBReader("BarKei")
                            Case "BarMate"
                                BarMateIN = DBReader("BarMate")
                        End Select
                    End If
                Next i
                'データ入力
                If TblIDIN = TblID Then
                    ' A new BarKei moves to the next pre-allocated slot. No new structure is
                    ' created, so a group overwrites fields of the cloned default. With TableCount
                    ' 2, a third distinct group would need DANx(3), which is outside the array;
                    ' the resulting exception is reported as 10000.
                    If String.Compare(BarKeiIN, BarKeiINPre) = 0 Then
                    Else
                        'リスト数字を変え、前を記録
                        RecNum = RecNum + 1
                        BarKeiINPre = BarKeiIN
                    End If
                    ' The Buzai code stored by the insert methods is handed back here with the
                    ' row's other values.
                    Call SetBarValues(
                        DANx(RecNum),
                        BuzaiIN,
                        BarItiIN,
                        BarDircIN,
                        BarKeiIN,
                        BarMateIN
                        )
                End If
            End While
            ' With no kept rows the result is error 10000, so DANx is reset to the defaults below.
            If RecNum < 1 Then
                DBError = 10000
            End If
            DBReader.Close()
        Catch ex As SQLiteException
            DBError = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            DBError = 10000
        Finally
            ' Ensures the reader is closed when an exception skipped the Close above.
            If DBReader IsNot Nothing Then DBReader.Close()
        End Try

        ' On any error _succeeded is cleared and DANx is rebuilt from the defaults, discarding
        ' groups already written.
        If DBError <> 0 Then

            _succeeded = False

            Call CopyRecords(
                DANI,
                DANx
                )
        End If

        Return DBError

    End Function
    ''' <summary>
    ''' [メソッド]鉄筋材料情報を複製する
    ''' </summary>
    ''' <param name="DAN1">鉄筋材料情報配列 (入力)</param>
    ''' <param name="DAN2">鉄筋材料情報配列 (出力)</param>
    ''' <remarks></remarks>
    Private Sub CopyRecords(ByVal DAN1() As FileFormat.MATETKSTDxStructure, ByRef DAN2() As FileFormat.MATETKSTDxStructure)
        ' The target gets the same upper bound as the source, and its previous contents are
        ' dropped.
        ReDim DAN2(UBound(DAN1))

        ' Slot 0 is skipped, in line with the 1-based use everywhere else, so DAN2(0) is not
        ' copied.
        For i As Integer = 1 To UBound(DAN1)

            DAN2(i) = New FileFormat.MATETKSTDxStructure

            ' The Clone result replaces the structure created just above; each target element is
            ' whatever Clone returns for the source element.
            DAN2(i) = DAN1(i).Clone

        Next i
    End Sub
#End Region

End Class
End Namespace
