' Reads and writes three tables in the job's SQLite file through the class's shared _command: a
' one-row ACCESS table recording which application, user and time last changed the data, a
' MENUONOFF table of per-menu values, and a KEI001 table. ReadJobInfo, WriteMENUONOFF,
' ReadMENUONOFF and WriteKEI001 open the connection themselves when AutoAccess is True and close
' it before returning. Callers that set AutoAccess False must open and close it around them, as
' UpdateJobInfoFromSysTbl does. The writers first make sure their table exists, then bind values
' as named parameters. The MENUONOFF and KEI001 writers then call UpdateJobInfo so the ACCESS
' stamp follows each successful change. Results are integer codes: 0 on success, the SQLite error
' code, or 10000 for any other failure, with _succeeded cleared on failure.
Imports System.Data.SQLite
Imports GarroLor.FileFormat

Namespace GarroLor
Partial Public Class Database


#Region "ACCESStable R/W"
    ''' <summary>
    ''' ACCESSテーブルからの読込み
    ''' </summary>
    ''' <param name="data">戻り値：読み込みデータ</param>
    ''' <returns>終了コード：正常=0</returns>
    ''' <remarks></remarks>
    Public Function ReadJobInfo(ByRef data As ACCESSxStructure) As Integer
        ' Fills data from the first ACCESS row only, matching columns by name so column order and
        ' extra columns do not matter, while NULL columns keep the structure's defaults. data is
        ' replaced with a new structure up front, so an empty table gives back defaults with code
        ' 0, and any failure gives back an empty structure with a nonzero code.
        Dim stSQL As String
        Dim emptyData As New ACCESSxStructure
        Dim errFlag As Integer = 0

        data = New ACCESSxStructure

        If (AutoAccess = True) Then
            Call Open()
        End If

        ' A row count below 1 is treated as success, so by return code alone a caller cannot tell
        ' an empty table from a row of defaults.
        If (GetRecordNumber("ACCESS", "") < 1) Then
            If (AutoAccess = True) Then
                Call Close()
            End If
            Return (0)
        End If

        stSQL = "SELECT * FROM ACCESS"

        Try
            _command.CommandText = stSQL
            Dim dr As SQLiteDataReader = _command.ExecuteReader()
            ' Read is called once, so only one stamp row is decoded and any later rows are
            ' ignored.
            dr.Read()
            If (dr.HasRows = True) Then
                For i As Integer = 0 To dr.FieldCount - 1
                    If (dr.IsDBNull(i) = True) Then
                        '解読するレコードがない場合は、なにもしない
                    Else
                        Select Case dr.GetName(i)
                            Case "AppName"
                                data.AppName = CStr(dr("AppName"))
                            Case "AppVersion"
                                data.AppVersion = CStr(dr("AppVersion"))
                            Case "UpdateDateTime"
                                data.UpdateDateTime = CStr(dr("UpdateDateTime"))
                            Case "UpDateUserName"
                                data.UpDateUserName = CStr(dr("UpDateUserName"))
                            Case "DataVersion"
                                data.DataVersion = CInt(dr("DataVersion"))
                            Case "TableAppVersion"
                                data.TableAppVersion = CStr(dr("TableAppVersion"))
                            Case "TableUpdateDateTime"
                                data.TableUpdateDateTime = CStr(dr("TableUpdateDateTime"))
                            Case "TableUpDateUserName"
                                data.TableUpDateUserName = CStr(dr("TableUpDateUserName"))
                            Case "TableVersion"
                                data.TableVersion = CInt(dr("TableVersion"))
                            Case "TableTitle"
                                data.TableTitle = CStr(dr("TableTitle"))
                            Case "TableComment"
                                data.TableComment = CStr(dr("TableComment"))
                            Case "PolyMakeVersion"
                                data.PolyMakeVersion = CInt(dr("PolyMakeVersion"))
                            Case "DetailMakeVersion"
                                data.DetailMakeVersion = CInt(dr("DetailMakeVersion"))
                        End Select
                    End If
                Next i
            End If
            ' Splits AppVersion into its three integer parts. A version string without '.' or '['
            ' makes the Substring or Parse calls throw, which lands in the general handler and
            ' yields 10000.
            Call ParseVersion(data.AppVersion, data.AppMajorVersion, data.AppMinorVersion, data.AppRevision)
            dr.Close()
        Catch ey As SQLiteException
            ' Only SQLite errors pass their own code back; _lastErrorMessage is set only for other
            ' exceptions.
            errFlag = ey.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errFlag = 10000       'unknown error
            _succeeded = False
        End Try

        If (AutoAccess = True) Then
            Call Close()
        End If

        If (errFlag <> 0) Then
            ' Swapping in the untouched emptyData means a partly filled structure never reaches
            ' the caller.
            data = emptyData
        End If

        Return (errFlag)
    End Function

    ''' <summary>
    ''' Returns False only when the CREATE statement itself throws. IF NOT EXISTS leaves an existing
    ''' table and its rows unchanged.
    ''' </summary>
    Private Function CreateAccessTable() As Boolean
        Dim stSQL As String
        Dim NoError As Boolean = True

        stSQL = "CREATE TABLE  IF NOT EXISTS ACCESS( "
        stSQL = stSQL & "AppName TEXT(10),"
        stSQL = stSQL & "AppVersion TEXT(15),"
        stSQL = stSQL & "UpdateDateTime TEXT(20),"
        stSQL = stSQL & "UpDateUserName TEXT(50),"
        stSQL = stSQL & "DataVersion INTEGER(3), "
        stSQL = stSQL & "TableAppVersion TEXT(15), "
        stSQL = stSQL & "TableUpdateDateTime TEXT(20), "
        stSQL = stSQL & "TableUpDateUserName TEXT(50), "
        stSQL = stSQL & "TableVersion INTEGER(3), "
        stSQL = stSQL & "TableTitle TEXT(50), "
        stSQL = stSQL & "TableComment TEXT(100), "
        stSQL = stSQL & "PolyMakeVersion INTEGER(10), "
        stSQL = stSQL & "DetailMakeVersion INTEGER(10) )"

        Try
            _command.CommandText = stSQL
            ' On a negative result the table is emptied and the two make-version columns are
            ' added. Exceptions from AddColumn are discarded, so a column that cannot be added
            ' does not fail the call.
            If (_command.ExecuteNonQuery() < 0) Then
                Call ClearTable("ACCESS")
                Try
                    Call AddColumn("ACCESS", "PolyMakeVersion", "INTEGER(10)")
                    Call AddColumn("ACCESS", "DetailMakeVersion", "INTEGER(10)")
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            NoError = False
        End Try

        Return (NoError)
    End Function

    ''' <summary>
    ''' ACCESSテーブルへの書込み
    ''' </summary>
    ''' <returns>エラー状態整数値(0=正常終了,0以外=異常終了)</returns>
    ''' <remarks></remarks>
    Public Function UpdateJobInfo() As Integer
        ' Reads the current row first so the Table* and make-version fields carry over unchanged,
        ' and only the application, time and user fields are restamped. ReadJobInfo's code is
        ' ignored; after a failed read the structure is empty, so those carried-over fields reach
        ' WriteJobInfo empty.
        Dim ACCESSdata As New ACCESSxStructure

        ReadJobInfo(ACCESSdata)

        ACCESSdata.AppName = "SSCSIRBIMv1"
        ACCESSdata.AppVersion = BasicTool.SystemVersion
        ' The 24-hour pattern yields 19 characters, which fits the TEXT(20) column.
        ACCESSdata.UpdateDateTime = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
        ACCESSdata.UpDateUserName = BasicTool.ScnpHaspUserName

        'SIRBIMtool.exeのバージョンv19対応で　2015/11
        If BasicTool.DevelopmentFlag.GirderBeamSideLeftRight = True Then
            ' DataVersion is 4 in both branches of the flag.
            ACCESSdata.DataVersion = 4
        Else
            ACCESSdata.DataVersion = 4
        End If

        ' The function returns WriteJobInfo's code.
        UpdateJobInfo = WriteJobInfo(ACCESSdata)

    End Function

    ''' <summary>
    ''' システムテーブルから移し込み
    ''' </summary>
    ''' <param name="TblAccessInfo"></param>
    Public Function UpdateJobInfoFromSysTbl(TblAccessInfo As TblAccessxStructure) As Integer
        ' Derives the .sirDB path from DBname. When the name contains .sirSys, its final seven
        ' characters (the length of .sirSys) are cut and .sirDB appended, so job.sirSys becomes
        ' job.sirDB. Any other name is used as is. If the cut would leave nothing, SysDBName stays
        ' empty.
        Dim SysDBName As String = ""
        Dim Index As Integer
        If (DBname.Contains(".sirSys") = True) Then
            Index = DBname.Length - 7
            If (Index > 0 And Index <= DBname.Length) Then
                SysDBName = Left(DBname, Index) & ".sirDB"
            End If
        Else
            SysDBName = DBname
        End If
        'テーブル　ACCESS　を更新
        Dim DBsir As New Database(SysDBName, "") With {.AutoAccess = False}
        ' The second Database on that file has AutoAccess False and is opened here. ReadJobInfo
        ' and WriteJobInfo therefore share one connection, which is closed only at the end.
        DBsir.Open()
        Dim ACCESSdata As New ACCESSxStructure
        ' This code is overwritten by the write below, so only WriteJobInfo's code is returned.
        ' The existing App fields pass through untouched, while the Table* fields are replaced
        ' from TblAccessInfo.
        UpdateJobInfoFromSysTbl = DBsir.ReadJobInfo(ACCESSdata)

        ACCESSdata.TableAppVersion = TblAccessInfo.AppVersion
        ACCESSdata.TableUpdateDateTime = TblAccessInfo.UpdateDateTime
        ACCESSdata.TableUpDateUserName = TblAccessInfo.UpDateUserName
        ACCESSdata.TableTitle = TblAccessInfo.Title
        ACCESSdata.TableVersion = TblAccessInfo.TableVersion
        ACCESSdata.TableComment = TblAccessInfo.Comment

        UpdateJobInfoFromSysTbl = DBsir.WriteJobInfo(ACCESSdata)
        DBsir.Close()
    End Function

    ''' <summary>
    ''' Splits wHundred into three integers: the text before the first '.', the text between that
    ''' '.' and the first '[', and the text starting four characters past the character after '['
    ''' and ending before the last character. For 10.5[xxxx7], wPos=3 and wPos2=5 give 10, 5 and 7.
    ''' An empty string leaves the outputs unchanged.
    ''' </summary>
    Private Sub ParseVersion(ByVal wHundred As String, ByRef oP1 As Integer, ByRef oP2 As Integer, ByRef oP3 As Integer)
        If (wHundred = "") Then
            Exit Sub
        End If

        Dim sLen As Integer = wHundred.Length
        ' InStr is 1-based while Substring is 0-based, so wPos is both the length of the first
        ' part plus one and the 0-based start of the second part, just after the '.'.
        Dim wPos As Integer = InStr(wHundred, ".")
        Dim wkFig As String = wHundred.Substring(0, wPos - 1)
        oP1 = Integer.Parse(wkFig)
        Dim wPos2 As Integer = InStr(wHundred, "[")
        wkFig = wHundred.Substring(wPos, wPos2 - wPos - 1)
        oP2 = Integer.Parse(wkFig)
        ' In the example, start wPos2+4=9 skips the four x characters after '[', and length
        ' sLen-wPos2-5=11-5-5=1 stops before the closing character.
        wkFig = wHundred.Substring(wPos2 + 4, sLen - wPos2 - 5)
        oP3 = Integer.Parse(wkFig)

        Return

        'wHundred  1.2.3  --> oP1, oP2, oP3 に分離する

    End Sub


    ''' <summary>
    ''' Creates ACCESS if needed and appends one row with every field bound as a named parameter. It
    ''' neither opens nor closes the connection, so the caller must have it open. The affected-row
    ''' count becomes the code: 1 or more maps to 0, and 0 or less maps to 10000.
    ''' </summary>
    Private Function InsertJobInfo(ByVal wdata As ACCESSxStructure) As Integer
        'データベースの作成
        Dim stSQL As String
        Dim errFlag As Integer = 0

        Call CreateAccessTable()

        stSQL = "INSERT INTO ACCESS( "
        stSQL = stSQL & "AppName,"
        stSQL = stSQL & "AppVersion,"
        stSQL = stSQL & "UpdateDateTime,"
        stSQL = stSQL & "UpDateUserName,"
        stSQL = stSQL & "DataVersion,"
        stSQL = stSQL & "TableAppVersion,"
        stSQL = stSQL & "TableUpdateDateTime,"
        stSQL = stSQL & "TableUpDateUserName,"
        stSQL = stSQL & "TableVersion,"
        stSQL = stSQL & "TableTitle,"
        stSQL = stSQL & "TableComment,"
        stSQL = stSQL & "PolyMakeVersion,"
        stSQL = stSQL & "DetailMakeVersion)"
        stSQL = stSQL & " VALUES ( "
        stSQL = stSQL & "@AppName,"                 '1
        stSQL = stSQL & "@AppVersion,"
        stSQL = stSQL & "@UpdateDateTime,"
        stSQL = stSQL & "@UpDateUserName,"
        stSQL = stSQL & "@DataVersion,"
        stSQL = stSQL & "@TableAppVersion,"
        stSQL = stSQL & "@TableUpdateDateTime,"
        stSQL = stSQL & "@TableUpDateUserName,"
        stSQL = stSQL & "@TableVersion,"
        stSQL = stSQL & "@TableTitle,"
        stSQL = stSQL & "@TableComment,"
        stSQL = stSQL & "@PolyMakeVersion,"
        stSQL = stSQL & "@DetailMakeVersion)"
        Try
            ' Parameters are added to the shared command without clearing it first.
            _command.Parameters.Add("@AppName", DbType.String).Value = wdata.AppName
            _command.Parameters.Add("@AppVersion", DbType.String).Value = wdata.AppVersion
            _command.Parameters.Add("@UpdateDateTime", DbType.String).Value = wdata.UpdateDateTime.ToString
            _command.Parameters.Add("@UpDateUserName", DbType.String).Value = wdata.UpDateUserName
            _command.Parameters.Add("@DataVersion", DbType.Int16).Value = wdata.DataVersion
            _command.Parameters.Add("@TableAppVersion", DbType.String).Value = wdata.TableAppVersion
            _command.Parameters.Add("@TableUpdateDateTime", DbType.String).Value = wdata.TableUpdateDateTime.ToString
            _command.Parameters.Add("@TableUpDateUserName", DbType.String).Value = wdata.TableUpDateUserName
            _command.Parameters.Add("@TableVersion", DbType.Int16).Value = wdata.TableVersion
            _command.Parameters.Add("@TableTitle", DbType.String).Value = wdata.TableTitle.ToString
            _command.Parameters.Add("@TableComment", DbType.String).Value = wdata.TableComment
            _command.Parameters.Add("@PolyMakeVersion", DbType.Int32).Value = wdata.PolyMakeVersion
            _command.Parameters.Add("@DetailMakeVersion", DbType.Int32).Value = wdata.DetailMakeVersion
            _command.CommandText = stSQL
            errFlag = _command.ExecuteNonQuery()
            If (errFlag > 0) Then 'errflag = 1 :正常動作
                errFlag = 0
            Else
                _succeeded = False
                errFlag = 10000
            End If

        Catch ey As SQLiteException
            errFlag = ey.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errFlag = 10000
            _succeeded = False
        End Try

        Return (errFlag)
    End Function


#End Region

#Region "MENUONOFFtable R/W"
    ''' <summary>
    ''' wdata is 1-based: element 0 is never written. An array that is Nothing or has an upper bound
    ''' below 1 returns 0 before any connection is opened.
    ''' </summary>
    Public Function WriteMENUONOFF(ByVal Category As String,
                                   ByVal wdata() As MENUONOFFxStructure) As Integer
        Dim stSQL As String
        Dim errFlag As Integer = 0
        Dim i As Integer

        If (wdata Is Nothing) OrElse (UBound(wdata) < 1) Then
            Return (errFlag)
        End If

        If (AutoAccess = True) Then
            Call Open()
        End If

        ' Creating the table here lets the first write to a new file succeed.
        Call CreateMenuOnOffTable(Category)
        If (wdata Is Nothing) OrElse (UBound(wdata) < 1) Then
            If (AutoAccess = True) Then
                Call Close()
            End If
            Return (errFlag)
        End If


        ' INSERT OR REPLACE works against the MenuName primary key. Writing a MenuName that
        ' already exists replaces that row, including its Category, instead of adding a second
        ' row.
        stSQL = "INSERT OR REPLACE INTO MENUONOFF("
        stSQL = stSQL & "Category,"
        stSQL = stSQL & "MenuName,"
        stSQL = stSQL & "Entered)"
        stSQL = stSQL & " VALUES (  "
        stSQL = stSQL & "@Category,"
        stSQL = stSQL & "@MenuName,"
        stSQL = stSQL & "@Entered)"

        Try
            For i = 1 To UBound(wdata)
                ' Clearing first leaves only this row's three parameters on the shared command for
                ' each execution.
                _command.Parameters.Clear()
                _command.Parameters.Add("@Category", DbType.String).Value = Category
                _command.Parameters.Add("@MenuName", DbType.String).Value = wdata(i).MenuName
                _command.Parameters.Add("@Entered", DbType.Int16).Value = wdata(i).Entered

                _command.CommandText = stSQL
                ' An exception leaves the loop early. Rows already executed stay written, since no
                ' transaction is opened here.
                errFlag = _command.ExecuteNonQuery()
                If (errFlag > 0) Then 'errflag = 1 :正常動作
                    errFlag = 0
                Else
                    _succeeded = False
                    errFlag = 10000
                End If
            Next i
        Catch ey As SQLiteException
            errFlag = ey.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errFlag = 10000       'unknown error
            _succeeded = False
        End Try

        If (AutoAccess = True) Then
            Call Close()
        End If

        ' The ACCESS stamp is refreshed only on success, and after Close, because under AutoAccess
        ' ReadJobInfo opens and closes the connection itself.
        If (errFlag = 0) Then
            Call UpdateJobInfo()

        End If

        Return (errFlag)
    End Function

    ''' <summary>
    ''' MENUONOFF テーブルからデータを読み込み
    ''' </summary>
    ''' <param name="Category">カテゴリー指定</param>
    ''' <param name="rdata">戻り値：読み込みデータ配列：１はじまり</param>
    ''' <returns>終了コード：正常=0</returns>
    ''' <remarks></remarks>
    Public Function ReadMENUONOFF(ByVal Category As String,
                                  ByRef rdata() As MENUONOFFxStructure,
                                  Optional ByVal MenuName As String = "") As Integer

        ' Returns rows in a 1-based array sized by a prior count, with rdata(0) unused. With no
        ' matching rows the array holds only element 0 and the code is 0. Category narrows the
        ' query only when it is nonempty, and MenuName narrows it further only when Category is
        ' also given.
        Dim stSQL As String
        Dim stWHERE As String = ""
        Dim NumData As Integer
        Dim errFlag As Integer = 0

        ReDim rdata(0)

        If (AutoAccess = True) Then
            Call Open()
        End If

        If (Category <> "") Then
            If (MenuName = "") Then
                ' Single quotes are doubled so the values sit safely inside SQL string literals.
                ' The same condition is built for the count and for the SELECT so both look at the
                ' same rows.
                stWHERE = " WHERE Category='" & Category.Replace("'", "''") & "'"
            Else
                stWHERE = " WHERE Category='" & Category.Replace("'", "''") & "' AND MenuName='" & MenuName.Replace("'", "''") & "'"
            End If
            NumData = GetRecordNumber("MENUONOFF", stWHERE)
            If (NumData < 1) Then
                If (AutoAccess = True) Then
                    Call Close()
                End If
                Return (0)
            End If
            ' Each slot gets a new structure before reading, so a row with NULL columns still
            ' leaves an object holding defaults.
            ReDim rdata(NumData)
            For i As Integer = 1 To NumData
                rdata(i) = New MENUONOFFxStructure
            Next i
            If (MenuName = "") Then
                stSQL = "SELECT * FROM MENUONOFF WHERE Category='" & Category.Replace("'", "''") & "'"
            Else
                stSQL = "SELECT * FROM MENUONOFF WHERE Category='" & Category.Replace("'", "''") & "' AND MenuName='" & MenuName.Replace("'", "''") & "'"
            End If
        Else
            NumData = GetRecordNumber("MENUONOFF", "")
            If (NumData < 1) Then
                If (AutoAccess = True) Then
                    Call Close()
                End If
                Return (0)
            End If
            ReDim rdata(NumData)
            For i As Integer = 1 To NumData
                rdata(i) = New MENUONOFFxStructure
            Next i
            stSQL = "SELECT * FROM MENUONOFF"
        End If


        Try
            _command.CommandText = stSQL
            Dim dr As SQLiteDataReader = _command.ExecuteReader()
            ' n starts at 1 to match the 1-based array.
            Dim n As Integer = 1
            Do
                dr.Read()
                If (dr.HasRows = False) Then
                    Exit Do
                End If
                For i As Integer = 0 To dr.FieldCount - 1
                    If (dr.IsDBNull(i) = True) Then
                        '解読するレコードがない場合は、なにもしない
                    Else
                        ' Only MenuName and Entered are copied; the Category column is not stored
                        ' in the structure.
                        Select Case dr.GetName(i)
                            Case "MenuName"
                                rdata(n).MenuName = CType(dr("MenuName"), String)
                            Case "Entered"
                                rdata(n).Entered = CType(dr("Entered"), Int32)

                        End Select
                    End If
                Next i
                n = n + 1
            Loop

            If (n < 1) Then
                errFlag = 10000
            End If
            dr.Close()
        Catch ey As SQLiteException
            errFlag = ey.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errFlag = 10000       'unknown error
            _succeeded = False
        End Try


        If (AutoAccess = True) Then
            Call Close()
        End If

        Return (errFlag)       '0は正常終了

    End Function

    ''' <summary>
    ''' MenuName is the primary key, so a menu name can appear only once across all categories.
    ''' Returns False only when the statement throws.
    ''' </summary>
    Private Function CreateMenuOnOffTable(ByVal Category As String) As Boolean
        Dim stSQL As String
        Dim NoError As Boolean = True

        stSQL = "CREATE TABLE  IF NOT EXISTS MENUONOFF( "
        stSQL = stSQL & "Category TEXT(5),"
        stSQL = stSQL & "MenuName TEXT(20) Primary Key,"
        stSQL = stSQL & "Entered INTEGER(1) )"

        Try
            _command.CommandText = stSQL
            Call _command.ExecuteNonQuery()
        Catch ex As Exception
            NoError = False
        End Try

        Return (NoError)
    End Function


#End Region


    Public Function WriteKEI001(ByVal wdata As KEI001xStructure) As Integer
        ' Appends one KEI001 row with a plain INSERT, so repeated calls add rows instead of
        ' replacing one. Each call also pushes another parameter set onto the shared command.
        Dim stSQL As String
        Dim errFlag As Integer = 0

        If (AutoAccess = True) Then
            Call Open()
        End If

        ' The table is created before the Nothing check, so a Nothing argument still leaves an
        ' empty KEI001 table behind and returns 0.
        Call CreateKei001Table()


        If (wdata Is Nothing) Then
            If (AutoAccess = True) Then
                Call Close()
            End If

            Return (errFlag)
        End If


        stSQL = "INSERT INTO KEI001("
        stSQL = stSQL & "Title,"
        stSQL = stSQL & "Type,"
        stSQL = stSQL & "Xspan,"
        stSQL = stSQL & "Yspan,"
        stSQL = stSQL & "Zkai1,"
        stSQL = stSQL & "Zkai2,"
        stSQL = stSQL & "Zkai3,"
        stSQL = stSQL & "KKAI,"
        stSQL = stSQL & "GL,"
        stSQL = stSQL & "NearL,"
        stSQL = stSQL & "MaxNID,"
        stSQL = stSQL & "MaxVID,"
        stSQL = stSQL & "MaxHID)"
        stSQL = stSQL & " VALUES (  "
        stSQL = stSQL & "@Title,"
        stSQL = stSQL & "@Type,"
        stSQL = stSQL & "@Xspan,"
        stSQL = stSQL & "@Yspan,"
        stSQL = stSQL & "@Zkai1,"
        stSQL = stSQL & "@Zkai2,"
        stSQL = stSQL & "@Zkai3,"
        stSQL = stSQL & "@KKAI,"
        stSQL = stSQL & "@GL,"
        stSQL = stSQL & "@NearL,"
        stSQL = stSQL & "@MaxNID,"
        stSQL = stSQL & "@MaxVID,"
        stSQL = stSQL & "@MaxHID)"

        Try
            _command.Parameters.Add("@Title", DbType.String).Value = wdata.Title
            _command.Parameters.Add("@Type", DbType.Int16).Value = wdata.Type
            _command.Parameters.Add("@Xspan", DbType.Int16).Value = wdata.Xspan
            _command.Parameters.Add("@Yspan", DbType.Int16).Value = wdata.Yspan
            _command.Parameters.Add("@Zkai1", DbType.Int16).Value = wdata.Zkai1
            _command.Parameters.Add("@Zkai2", DbType.Int16).Value = wdata.Zkai2
            _command.Parameters.Add("@Zkai3", DbType.Int16).Value = wdata.Zkai3
            _command.Parameters.Add("@KKAI", DbType.Int16).Value = wdata.KKAI
            ' GL and NearL are the only Double fields. The three Max*ID values bind as Int32 and
            ' the remaining numbers as Int16.
            _command.Parameters.Add("@GL", DbType.Double).Value = wdata.GL
            _command.Parameters.Add("@NearL", DbType.Double).Value = wdata.NearL
            _command.Parameters.Add("@MaxNID", DbType.Int32).Value = wdata.MaxNID
            _command.Parameters.Add("@MaxVID", DbType.Int32).Value = wdata.MaxVID
            _command.Parameters.Add("@MaxHID", DbType.Int32).Value = wdata.MaxHID

            _command.CommandText = stSQL
            errFlag = _command.ExecuteNonQuery()
            If (errFlag > 0) Then 'errflag = 1 :正常動作
                errFlag = 0
            Else
                _succeeded = False
                errFlag = 10000
            End If

        Catch ey As SQLiteException
            errFlag = ey.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errFlag = 10000
            _succeeded = False
        End Try

        If (AutoAccess = True) Then
            Call Close()
        End If

        ' Only after a successful insert and Close are the ACCESS stamp refreshed and
        ' WriteArrays(True) called. Their own result codes are not checked and do not change the
        ' value returned.
        If (errFlag = 0) Then
            Call UpdateJobInfo()

            Call WriteArrays(True)
        End If

        Return errFlag
    End Function

End Class
End Namespace
