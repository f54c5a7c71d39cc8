' Stores conversion settings in the SQLite table TblConvComn and reads them back, and writes one
' 3D view settings record into TblView3D, all through the shared command object _command of the
' Database class. CreateTblConvComnTable has to run before SaveTblConvComn, since the insert
' assumes the table exists. SaveTblConvComn turns four 1-based arrays into rows keyed by TblID, a
' row index and a Buzai code from 1 to 4, and copies the four on/off flags onto every row.
' LoadTblConvComn counts the rows for each Buzai code, sizes and fills the arrays, and then
' assigns values from each row it reads. WriteTblView3D opens and closes the connection itself
' when AutoAccess is set. Results are 0 on success, the SQLite error code, or 10000 for any other
' exception.
Imports SCDrawTools
Imports SCLib4
Imports SCDrawTools.ZumenListInfo


Namespace GarroLor
Partial Public Class Database


    ''' <summary>CnvComnテーブルの作成</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateTblConvComnTable() As Boolean
        Dim SQLstr As String
        Dim RetBool As Boolean = True

        ' The composite key (TblID, ID, Buzai) allows only one row per element of each array, so
        ' inserting the same triple twice fails with a key violation. Because of "If Not EXISTS",
        ' running this again keeps the table and its rows.
        SQLstr = "CREATE TABLE  If Not EXISTS TblConvComn( "
        SQLstr += "TblID Integer(4),"
        SQLstr += "ID Integer(4),"
        SQLstr += "Buzai Integer(1),"
        SQLstr += "GGGHaraOnOff Integer(1) ,"
        SQLstr += "FGGHaraOnOff Integer(1) ,"
        SQLstr += "BBBHaraOnOff Integer(1) ,"
        SQLstr += "FBBHaraOnOff Integer(1) ,"
        SQLstr += "DD REAL ,"
        SQLstr += "HARD Integer(3) ,"
        SQLstr += "HARK TEXT(3) ,"
        SQLstr += "Primary Key(TblID,ID,Buzai))"
        Try
            Me._command.CommandText = SQLstr
            ' ClearTable runs only when ExecuteNonQuery returns a negative count. A zero or
            ' positive count leaves any existing rows untouched.
            If Me._command.ExecuteNonQuery() < 0 Then Call ClearTable("TblConvComn")

        Catch ex As Exception
            ' Every exception becomes False here, and the exception itself is dropped without
            ' being recorded in _lastErrorMessage.
            RetBool = False
        End Try

        Return RetBool

    End Function

    ''' <summary>断面形状のレコードを作成する関数</summary>
    ''' <param name="TblID">データ種別StrDan,WallA(壁)等</param>
    ''' <param name="ConvComndata">書き込むConvComnクラスデータ</param>
    ''' <returns>0: 正常,1以上:ファイルエラー</returns>
    ''' 
    Private Function SaveTblConvComn(
               ByVal TblID As Integer, ByVal ConvComndata As FileFormat.TblConvComnxStructure) As Integer
        Dim SQLstr As String
        Dim RetValue As Integer = 0
        Dim iCount As Integer


        ' Exit Function returns the default Integer 0, so a Nothing argument gives the same result
        ' as a successful save with no rows written.
        If ConvComndata Is Nothing Then Exit Function
        'データ挿入用のSQL文の設定
        SQLstr = "INSERT INTO TblConvComn("
        SQLstr += "TblID,"
        SQLstr += "ID,"
        SQLstr += "Buzai,"
        SQLstr += "GGGHaraOnOff,"
        SQLstr += "FGGHaraOnOff,"
        SQLstr += "BBBHaraOnOff,"
        SQLstr += "FBBHaraOnOff,"
        SQLstr += "DD,"
        SQLstr += "HARD,"
        SQLstr += "HARK)"
        SQLstr += " VALUES (  "
        SQLstr += "@TblID,"
        SQLstr += "@ID,"
        SQLstr += "@Buzai,"
        SQLstr += "@GGGHaraOnOff,"
        SQLstr += "@FGGHaraOnOff,"
        SQLstr += "@BBBHaraOnOff,"
        SQLstr += "@FBBHaraOnOff,"
        SQLstr += "@DD,"
        SQLstr += "@HARD,"
        SQLstr += "@HARK)"

        Try
            ' The four blocks below match except for the source array and the Buzai code (1
            ' GGGHara, 2 FGGHara, 3 BBBHara, 4 FBBHara), and LoadTblConvComn uses that code to
            ' send rows back to the right array.
            If Not ConvComndata.GGGHara Is Nothing Then
                ' Slot 0 is never written. An array whose upper bound is 0 holds only that slot
                ' and produces no rows, while an upper bound of 3 produces rows with ID 1, 2 and 3
                ' under Buzai 1.
                If UBound(ConvComndata.GGGHara) <> 0 Then
                    For iCount = 1 To UBound(ConvComndata.GGGHara)
                        ' Parameters.Add appends to the collection on the shared _command, so
                        ' without this Clear each pass would add a second set of parameters with
                        ' the same names.
                        Me._command.Parameters.Clear()
                        Me._command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                        Me._command.Parameters.Add("@ID", DbType.Int16).Value = iCount
                        Me._command.Parameters.Add("@Buzai", DbType.Int16).Value = 1
                        Me._command.Parameters.Add("@DD", DbType.Double).Value = ConvComndata.GGGHara(iCount).DD
                        Me._command.Parameters.Add("@HARD", DbType.Int16).Value = ConvComndata.GGGHara(iCount).HARD
                        Me._command.Parameters.Add("@HARK", DbType.String).Value = ConvComndata.GGGHara(iCount).HARK
                        ' No separate header row holds the four on/off flags, so every row stores
                        ' the same four values. LoadTblConvComn reads them back from any row.
                        Me._command.Parameters.Add("@GGGHaraOnOff", DbType.Int16).Value = ConvComndata.GGGHaraOnOff
                        Me._command.Parameters.Add("@FGGHaraOnOff", DbType.Int16).Value = ConvComndata.FGGHaraOnOff
                        Me._command.Parameters.Add("@BBBHaraOnOff", DbType.Int16).Value = ConvComndata.BBBHaraOnOff
                        Me._command.Parameters.Add("@FBBHaraOnOff", DbType.Int16).Value = ConvComndata.FBBHaraOnOff
                        Me._command.CommandText = SQLstr
                        ' Each row is executed on its own, with no transaction. If a later row
                        ' throws, the rows already inserted stay in the table.
                        RetValue = Me._command.ExecuteNonQuery()
                        ' A positive affected-row count is turned into 0, which is the success
                        ' code. Failures arrive as exceptions rather than as return values.
                        If RetValue > 0 Then RetValue = 0
                    Next iCount
                End If
            End If
            If Not ConvComndata.FGGHara Is Nothing Then
                If UBound(ConvComndata.FGGHara) <> 0 Then
                    For iCount = 1 To UBound(ConvComndata.FGGHara)
                        Me._command.Parameters.Clear()
                        Me._command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                        Me._command.Parameters.Add("@ID", DbType.Int16).Value = iCount
                        ' Buzai 2 marks rows that come from FGGHara.
                        Me._command.Parameters.Add("@Buzai", DbType.Int16).Value = 2
                        Me._command.Parameters.Add("@DD", DbType.Double).Value = ConvComndata.FGGHara(iCount).DD
                        Me._command.Parameters.Add("@HARD", DbType.Int16).Value = ConvComndata.FGGHara(iCount).HARD
                        Me._command.Parameters.Add("@HARK", DbType.String).Value = ConvComndata.FGGHara(iCount).HARK
                        Me._command.Parameters.Add("@GGGHaraOnOff", DbType.Int16).Value = ConvComndata.GGGHaraOnOff
                        Me._command.Parameters.Add("@FGGHaraOnOff", DbType.Int16).Value = ConvComndata.FGGHaraOnOff
                        Me._command.Parameters.Add("@BBBHaraOnOff", DbType.Int16).Value = ConvComndata.BBBHaraOnOff
                        Me._command.Parameters.Add("@FBBHaraOnOff", DbType.Int16).Value = ConvComndata.FBBHaraOnOff
                        Me._command.CommandText = SQLstr
                        RetValue = Me._command.ExecuteNonQuery()
                        If RetValue > 0 Then RetValue = 0
                    Next iCount
                End If
            End If
            If Not ConvComndata.BBBHara Is Nothing Then
                If UBound(ConvComndata.BBBHara) <> 0 Then
                    For iCount = 1 To UBound(ConvComndata.BBBHara)
                        Me._command.Parameters.Clear()
                        Me._command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                        Me._command.Parameters.Add("@ID", DbType.Int16).Value = iCount
                        ' Buzai 3 marks rows that come from BBBHara.
                        Me._command.Parameters.Add("@Buzai", DbType.Int16).Value = 3
                        Me._command.Parameters.Add("@DD", DbType.Double).Value = ConvComndata.BBBHara(iCount).DD
                        Me._command.Parameters.Add("@HARD", DbType.Int16).Value = ConvComndata.BBBHara(iCount).HARD
                        Me._command.Parameters.Add("@HARK", DbType.String).Value = ConvComndata.BBBHara(iCount).HARK
                        Me._command.Parameters.Add("@GGGHaraOnOff", DbType.Int16).Value = ConvComndata.GGGHaraOnOff
                        Me._command.Parameters.Add("@FGGHaraOnOff", DbType.Int16).Value = ConvComndata.FGGHaraOnOff
                        Me._command.Parameters.Add("@BBBHaraOnOff", DbType.Int16).Value = ConvComndata.BBBHaraOnOff
                        Me._command.Parameters.Add("@FBBHaraOnOff", DbType.Int16).Value = ConvComndata.FBBHaraOnOff
                        Me._command.CommandText = SQLstr
                        RetValue = Me._command.ExecuteNonQuery()
                        If RetValue > 0 Then RetValue = 0
                    Next iCount
                End If
            End If
            If Not ConvComndata.FBBHara Is Nothing Then
                If UBound(ConvComndata.FBBHara) <> 0 Then
                    For iCount = 1 To UBound(ConvComndata.FBBHara)
                        Me._command.Parameters.Clear()
                        Me._command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                        Me._command.Parameters.Add("@ID", DbType.Int16).Value = iCount
                        ' Buzai 4 marks rows that come from FBBHara.
                        Me._command.Parameters.Add("@Buzai", DbType.Int16).Value = 4
                        Me._command.Parameters.Add("@DD", DbType.Double).Value = ConvComndata.FBBHara(iCount).DD
                        Me._command.Parameters.Add("@HARD", DbType.Int16).Value = ConvComndata.FBBHara(iCount).HARD
                        Me._command.Parameters.Add("@HARK", DbType.String).Value = ConvComndata.FBBHara(iCount).HARK
                        Me._command.Parameters.Add("@GGGHaraOnOff", DbType.Int16).Value = ConvComndata.GGGHaraOnOff
                        Me._command.Parameters.Add("@FGGHaraOnOff", DbType.Int16).Value = ConvComndata.FGGHaraOnOff
                        Me._command.Parameters.Add("@BBBHaraOnOff", DbType.Int16).Value = ConvComndata.BBBHaraOnOff
                        Me._command.Parameters.Add("@FBBHaraOnOff", DbType.Int16).Value = ConvComndata.FBBHaraOnOff
                        Me._command.CommandText = SQLstr
                        RetValue = Me._command.ExecuteNonQuery()
                        If RetValue > 0 Then RetValue = 0
                    Next iCount
                End If
            End If
        Catch ex As System.Data.SQLite.SQLiteException
            ' The SQLite error code goes back unchanged, and _lastErrorMessage is left as it was
            ' in this branch.
            RetValue = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' 10000 stands for any non-SQLite failure, and the message is kept in
            ' _lastErrorMessage.
            RetValue = 10000
        End Try

        Return RetValue
    End Function

    ''' <summary>データレコードから断面情報を読み込む関数</summary>
    ''' <param name="TblID">対象部材名称に対応する値</param>
    ''' <param name="ConvComndata">読み込んだデータをセットするConvComnクラス変数</param>
    ''' <returns>0:正常
    '''   10000:該当レコードがありません
    ''' 　その他:異常終了</returns>
    Private Function LoadTblConvComn(
                        ByVal TblID As Integer,
                         ByRef ConvComndata As FileFormat.TblConvComnxStructure) As Integer
        Dim RetValue As Integer = 0
        Dim Str As String
        Dim SQLstr As String
        Dim Record As SQLite.SQLiteDataReader = Nothing
        Dim colCount As Integer, i As Integer, recCount As Integer, BuzaiCode As Integer
        Dim tmpBuuzai As Integer = -1
        Dim st1, st2, st3, st4, Ret1, Ret2, Ret3, Ret4 As Integer

        ' The caller's structure is always replaced, even when nothing is found, so earlier
        ' contents are never merged with the loaded ones.
        ConvComndata = New FileFormat.TblConvComnxStructure
        Str = " WHERE TblID=" & TblID
        recCount = Me.GetRecordNumber("TblConvComn", Str)
        ' If TblID has no rows, the result is 0 and a new structure whose four arrays were never
        ' sized here.
        If recCount < 1 Then Return 0

        ' The count for each Buzai code gives the size of the matching array, so the IDs that Save
        ' wrote (1 to count) fit as indexes.
        Str = " WHERE TblID=" & TblID.ToString() & " And Buzai=" & 1
        st1 = GetRecordNumber("TblConvComn", Str)
        Str = " WHERE TblID=" & TblID.ToString() & " And Buzai=" & 2
        st2 = GetRecordNumber("TblConvComn", Str)
        Str = " WHERE TblID=" & TblID.ToString() & " And Buzai=" & 3
        st3 = GetRecordNumber("TblConvComn", Str)
        Str = " WHERE TblID=" & TblID.ToString() & " And Buzai=" & 4
        st4 = GetRecordNumber("TblConvComn", Str)
        ' ReDim to a count gives indexes 0 to count. For example, st1 = 3 gives GGGHara(0..3),
        ' where slot 0 stays Nothing and slots 1 to 3 are filled below.
        ReDim Preserve ConvComndata.GGGHara(st1)
        ReDim Preserve ConvComndata.FGGHara(st2)
        ReDim Preserve ConvComndata.BBBHara(st3)
        ReDim Preserve ConvComndata.FBBHara(st4)


        ' Each slot gets an instance before any fields are assigned, because the reading loop
        ' assigns DD, HARD and HARK on the element in place.
        For Ret1 = 1 To st1
            ConvComndata.GGGHara(Ret1) = New FileFormat.TblConvComnxStructure.HarakinxStructure
        Next Ret1

        For Ret2 = 1 To st2
            ConvComndata.FGGHara(Ret2) = New FileFormat.TblConvComnxStructure.HarakinxStructure
        Next Ret2

        For Ret3 = 1 To st3
            ConvComndata.BBBHara(Ret3) = New FileFormat.TblConvComnxStructure.HarakinxStructure
        Next Ret3

        For Ret4 = 1 To st4
            ConvComndata.FBBHara(Ret4) = New FileFormat.TblConvComnxStructure.HarakinxStructure
        Next Ret4


        Str = " WHERE TblID=" & TblID
        ' There is no ORDER BY, so rows arrive in whatever order SQLite returns them. Placement
        ' relies on each row's ID and Buzai, not on that order.
        SQLstr = "Select * FROM TblConvComn" & Str

        Try
            Me._command.CommandText = SQLstr
            Record = Me._command.ExecuteReader()
            i = 1
            Do
                Record.Read()
                If Record.HasRows = False Then Exit Do
                ' SELECT * returns the columns in the order they were defined (TblID, ID, Buzai,
                ' flags, DD, HARD, HARK). That order is why ID and Buzai are already set for the
                ' current row when DD, HARD and HARK are handled.
                For colCount = 0 To Record.FieldCount - 1
                    ' カラム名,データの形式,値の表示
                    If Not Record.IsDBNull(colCount) Then
                        Dim rName As String
                        rName = Record.GetName(colCount)
                        Select Case rName
                            Case "ID"
                                ' ID serves directly as the array index, so it must lie between 1
                                ' and the count found for its Buzai code, as it does for rows
                                ' written by SaveTblConvComn.
                                i = Record.Item("ID")
                            Case "Buzai"
                                BuzaiCode = Record.Item("Buzai")
                                ' recCount is reset to 0 whenever the Buzai code changes, so after
                                ' the loop it holds the number of rows read since the last change
                                ' of code.
                                If tmpBuuzai <> BuzaiCode Then
                                    recCount = 0
                                    tmpBuuzai = BuzaiCode
                                End If
                            Case "DD"
                                ' Only codes 1 to 4 are handled. A row with any other Buzai value
                                ' has its DD, HARD and HARK ignored.
                                If BuzaiCode = 1 Then ConvComndata.GGGHara(i).DD = Record.Item("DD")
                                If BuzaiCode = 2 Then ConvComndata.FGGHara(i).DD = Record.Item("DD")
                                If BuzaiCode = 3 Then ConvComndata.BBBHara(i).DD = Record.Item("DD")
                                If BuzaiCode = 4 Then ConvComndata.FBBHara(i).DD = Record.Item("DD")
                            Case "HARD"
                                If BuzaiCode = 1 Then ConvComndata.GGGHara(i).HARD = Record.Item("HARD")
                                If BuzaiCode = 2 Then ConvComndata.FGGHara(i).HARD = Record.Item("HARD")
                                If BuzaiCode = 3 Then ConvComndata.BBBHara(i).HARD = Record.Item("HARD")
                                If BuzaiCode = 4 Then ConvComndata.FBBHara(i).HARD = Record.Item("HARD")
                            Case "HARK"
                                If BuzaiCode = 1 Then ConvComndata.GGGHara(i).HARK = Record.Item("HARK")
                                If BuzaiCode = 2 Then ConvComndata.FGGHara(i).HARK = Record.Item("HARK")
                                If BuzaiCode = 3 Then ConvComndata.BBBHara(i).HARK = Record.Item("HARK")
                                If BuzaiCode = 4 Then ConvComndata.FBBHara(i).HARK = Record.Item("HARK")
                            Case "GGGHaraOnOff"
                                ' Each row overwrites the flag, so the last row read sets the
                                ' value. This matters only if rows disagree, which SaveTblConvComn
                                ' never causes.
                                ConvComndata.GGGHaraOnOff = Record.Item("GGGHaraOnOff")
                            Case "FGGHaraOnOff"
                                ConvComndata.FGGHaraOnOff = Record.Item("FGGHaraOnOff")
                            Case "BBBHaraOnOff"
                                ConvComndata.BBBHaraOnOff = Record.Item("BBBHaraOnOff")
                            Case "FBBHaraOnOff"
                                ConvComndata.FBBHaraOnOff = Record.Item("FBBHaraOnOff")
                        End Select
                    End If
                Next colCount
                recCount += 1
            Loop
            ' When no row was counted, the result is 10000, the "no matching record" code.
            If recCount < 1 Then
                RetValue = 10000
            End If
            ' The reader is closed before the early return on success. The Finally block still
            ' checks IsClosed, so it is not closed twice.
            Record.Close()
            Return RetValue
        Catch ex As System.Data.SQLite.SQLiteException
            ' The SQLite error code is returned, and any fields already assigned stay in
            ' ConvComndata.
            RetValue = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RetValue = 10000
        Finally
            ' If an exception left the reader open, it is closed here so the shared _command can
            ' run another command afterwards.
            If Record IsNot Nothing AndAlso Not Record.IsClosed Then Record.Close()
        End Try
        Return RetValue
    End Function

    ''' <summary>
    ''' Writes one row into TblView3D. The result is 0 on success, an SQLite error code, or 10000.
    ''' If AutoAccess is set, the connection opened here is closed on every return path.
    ''' </summary>
    Public Function WriteTblView3D(VIEW3Ddata As FileFormat.VIEW3DxStructure) As Integer
        Dim RetValue As Integer = 0
        Dim SQLstr As String

        ' DBname falls back to BasicTool.TableFile when it is empty or does not contain ".sirSys",
        ' so the connection opened next uses a file of that kind.
        If DBname = "" Or Not DBname.Contains(".sirSys") = True Then DBname = BasicTool.TableFile
        If AutoAccess Then Call Me.Open()
        ' The table is ensured before the Nothing check, so even a call that inserts nothing
        ' leaves TblView3D in place.
        Call Me.CreateTblView3D()

        ' A Nothing argument returns 0 without inserting anything, and it closes the connection
        ' first when AutoAccess opened it.
        If VIEW3Ddata Is Nothing Then
            If AutoAccess Then Call Me.Close()
            Return RetValue
        End If
        'データ挿入用のSQL文の設定
        SQLstr = "INSERT INTO TblView3D("
        SQLstr += "ViewApp,"
        SQLstr += "ViewArea,"
        SQLstr += "ViewXs,"
        SQLstr += "ViewXe,"
        SQLstr += "ViewYs,"
        SQLstr += "ViewYe,"
        SQLstr += "ViewZs,"
        SQLstr += "ViewZe,"
        SQLstr += "DrawFlagTori,"
        SQLstr += "DrawFlagRC,"
        SQLstr += "DrawFlagS,"
        SQLstr += "DrawFlagTekkin,"
        SQLstr += "DrawFlagPlateBolt,"
        SQLstr += "SegFlagRC,"
        SQLstr += "SegFlagS,"
        SQLstr += "SegFlagTekkin,"
        SQLstr += "DrawFlagSinTekkin,"
        SQLstr += "UseFlagMechRebar,"
        SQLstr += "DrawFlagMechRebar,"
        SQLstr += "SegFlagPlateBolt,"
        SQLstr += "TransparentRC,"
        SQLstr += "TransparentWall,"
        SQLstr += "TransparentSlab,"
        SQLstr += "RateKui,"
        SQLstr += "RateTekkin,"
        SQLstr += "XvlApp,"
        SQLstr += "XvlCircleDiv,"
        SQLstr += "FileNameVRML,"
        SQLstr += "FileNameXVL,"
        SQLstr += "FileNameSCviewer,"
        SQLstr += "FileName3DDXF)"
        SQLstr += " VALUES (  "
        SQLstr += "@ViewApp,"
        SQLstr += "@ViewArea,"
        SQLstr += "@ViewXs,"
        SQLstr += "@ViewXe,"
        SQLstr += "@ViewYs,"
        SQLstr += "@ViewYe,"
        SQLstr += "@ViewZs,"
        SQLstr += "@ViewZe,"
        SQLstr += "@DrawFlagTori,"
        SQLstr += "@DrawFlagRC,"
        SQLstr += "@DrawFlagS,"
        SQLstr += "@DrawFlagTekkin,"
        SQLstr += "@DrawFlagPlateBolt,"
        SQLstr += "@SegFlagRC,"
        SQLstr += "@SegFlagS,"
        SQLstr += "@SegFlagTekkin,"
        SQLstr += "@DrawFlagSinTekkin,"
        SQLstr += "@UseFlagMechRebar,"
        SQLstr += "@DrawFlagMechRebar,"
        SQLstr += "@SegFlagPlateBolt,"
        SQLstr += "@TransparentRC,"
        SQLstr += "@TransparentWall,"
        SQLstr += "@TransparentSlab,"
        SQLstr += "@RateKui,"
        SQLstr += "@RateTekkin,"
        SQLstr += "@XvlApp,"
        SQLstr += "@XvlCircleDiv,"
        SQLstr += "@FileNameVRML,"
        SQLstr += "@FileNameXVL,"
        SQLstr += "@FileNameSCviewer,"
        SQLstr += "@FileName3DDXF)"

        Try
            ' The shared _command may still hold parameters from an earlier call, such as
            ' SaveTblConvComn, so they are removed before this insert adds its own.
            Me._command.Parameters.Clear()

            ' The view mode, area and coordinate bounds are bound as Int16, the drawing and
            ' segment switches as Boolean, the transparency and rate values as Double, and the
            ' file names as String.
            Me._command.Parameters.Add("@ViewApp", DbType.Int16).Value = VIEW3Ddata.ViewApp
            Me._command.Parameters.Add("@ViewArea", DbType.Int16).Value = VIEW3Ddata.ViewArea     '表示範囲
            Me._command.Parameters.Add("@ViewXs", DbType.Int16).Value = VIEW3Ddata.ViewXs  '座標範囲
            Me._command.Parameters.Add("@ViewXe", DbType.Int16).Value = VIEW3Ddata.ViewXe  '座標範囲
            Me._command.Parameters.Add("@ViewYs", DbType.Int16).Value = VIEW3Ddata.ViewYs  '座標範囲
            Me._command.Parameters.Add("@ViewYe", DbType.Int16).Value = VIEW3Ddata.ViewYe  '座標範囲
            Me._command.Parameters.Add("@ViewZs", DbType.Int16).Value = VIEW3Ddata.ViewZs  '座標範囲
            Me._command.Parameters.Add("@ViewZe", DbType.Int16).Value = VIEW3Ddata.ViewZe  '座標範囲
            Me._command.Parameters.Add("@DrawFlagTori", DbType.Boolean).Value = VIEW3Ddata.DrawFlagTori
            Me._command.Parameters.Add("@DrawFlagRC", DbType.Boolean).Value = VIEW3Ddata.DrawFlagRC
            Me._command.Parameters.Add("@DrawFlagS", DbType.Boolean).Value = VIEW3Ddata.DrawFlagS
            Me._command.Parameters.Add("@DrawFlagTekkin", DbType.Boolean).Value = VIEW3Ddata.DrawFlagTekkin
            Me._command.Parameters.Add("@DrawFlagPlateBolt", DbType.Boolean).Value = VIEW3Ddata.DrawFlagPlateBolt
            Me._command.Parameters.Add("@SegFlagRC", DbType.Boolean).Value = VIEW3Ddata.SegFlagRC
            Me._command.Parameters.Add("@SegFlagS", DbType.Boolean).Value = VIEW3Ddata.SegFlagS
            Me._command.Parameters.Add("@SegFlagTekkin", DbType.Boolean).Value = VIEW3Ddata.SegFlagTekkin
            Me._command.Parameters.Add("@DrawFlagSinTekkin", DbType.Boolean).Value = VIEW3Ddata.DrawFlagSinTekkin
            Me._command.Parameters.Add("@UseFlagMechRebar", DbType.Boolean).Value = VIEW3Ddata.UseFlagMechRebar  'メカ定着プレートの利用設定
            Me._command.Parameters.Add("@DrawFlagMechRebar", DbType.Boolean).Value = VIEW3Ddata.DrawFlagMechRebar  'メカ定着プレートの本体図形表示設定
            Me._command.Parameters.Add("@SegFlagPlateBolt", DbType.Boolean).Value = VIEW3Ddata.SegFlagPlateBolt
            Me._command.Parameters.Add("@TransparentRC", DbType.Double).Value = VIEW3Ddata.TransparentRC
            Me._command.Parameters.Add("@TransparentWall", DbType.Double).Value = VIEW3Ddata.TransparentWall
            Me._command.Parameters.Add("@TransparentSlab", DbType.Double).Value = VIEW3Ddata.TransparentSlab
            Me._command.Parameters.Add("@RateKui", DbType.Double).Value = VIEW3Ddata.RateKui
            Me._command.Parameters.Add("@RateTekkin", DbType.Double).Value = VIEW3Ddata.RateTekkin
            Me._command.Parameters.Add("@XvlApp", DbType.String).Value = VIEW3Ddata.XvlApp
            Me._command.Parameters.Add("@XvlCircleDiv", DbType.Int16).Value = VIEW3Ddata.XvlCircleDiv
            Me._command.Parameters.Add("@FileNameVRML", DbType.String).Value = VIEW3Ddata.FileNameVRML  '図形出力ファイル名
            Me._command.Parameters.Add("@FileNameXVL", DbType.String).Value = VIEW3Ddata.FileNameXVL
            Me._command.Parameters.Add("@FileNameSCviewer", DbType.String).Value = VIEW3Ddata.FileNameSCviewer
            Me._command.Parameters.Add("@FileName3DDXF", DbType.String).Value = VIEW3Ddata.FileName3DDXF
            Me._command.CommandText = SQLstr
            ' Each call appends a new row, and this method does nothing to remove existing rows in
            ' TblView3D.
            RetValue = Me._command.ExecuteNonQuery()
            ' A positive affected-row count becomes 0, so callers check only for zero.
            If RetValue > 0 Then RetValue = 0

        Catch ex As SQLite.SQLiteException
            ' The SQLite error code is returned, and _lastErrorMessage is not updated on this
            ' path.
            RetValue = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RetValue = 10000
        Finally
        End Try
        ' Any nonzero result clears _succeeded. A success never sets it back, so a failure from
        ' earlier is still visible afterwards.
        If Not RetValue = 0 Then _succeeded = False
        ' When AutoAccess is set, the connection opened at the start is closed on both the success
        ' and the failure paths.
        If AutoAccess Then Call Me.Close()
        Return RetValue
    End Function

End Class
End Namespace
