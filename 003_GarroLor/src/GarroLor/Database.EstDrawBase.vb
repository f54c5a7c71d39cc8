' Creates, upgrades, reads and writes the drawing-layout tables of a SQLite database for two
' drawing kinds: "Kozo" with five tables and any other kind with three. Each kind has one base
' table holding a TableVersion marker and several list tables, where one row per TblID holds
' titles, scale, margins, side areas and circle settings. EnsureTables must run before the others:
' it creates any missing tables and adds columns that older files lack. ReadDrawList then fills an
' EstDrawBasexStructure from one list row, and InsertDrawList writes one. All three share the
' class's _command object.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
    Partial Public Class Database

    #Region "Fld"

    #End Region ' Fld

    #Region "関数 内部処理用"

    #Region "関数"

    #Region "Create / Drop Table"


        ''' <summary>
        ''' 図面基本(Kozo・Seko)テーブルの作成
        ''' </summary>
        ''' <param name="useTblPrefix">True:テーブル名の先頭に"Tbl"を付ける</param>
        ''' <param name="kind">"Kozo":躯体  それ以外:施工</param>
        Private Function EnsureTables(ByVal useTblPrefix As Boolean, ByVal kind As String) As Boolean

            ' *****************************************************
            ' *  CREATE    TABLE定義
            ' *****************************************************
            Dim ret As Boolean = True

            ' tno is both the number of tables for the kind and the upper bound of the table and
            ' sql arrays, which are used from index 1 up.
            Dim tno As Integer
            Dim table(), sql(), s1 As String
            Dim i As Integer

            ' Only the exact string "Kozo" selects the five structural tables; any other value,
            ' including Nothing or an empty string, selects the three construction tables.
            If kind = "Kozo" Then

                '躯体
                tno = 5

                ' ReDim table(5) gives six slots (0 to 5); slot 0 is never filled, so the names
                ' sit at indices 1 to tno to match the For loops below.
                ReDim table(tno)

                ' With the prefix the names gain a leading "Tbl". The base table must stay at
                ' index 1, because the version query and sql(1) both assume it is there.
                If useTblPrefix = True Then

                    i = 0
                    i += 1 : table(i) = "TblEstDrawBaseKozo"
                    i += 1 : table(i) = "TblEstDrawListBaseKozoCommon"
                    i += 1 : table(i) = "TblEstDrawListBaseKozoFusezu"
                    i += 1 : table(i) = "TblEstDrawListBaseKozoJikugumizu"
                    i += 1 : table(i) = "TblEstDrawListBaseKozoShosaizu"

                Else

                    i = 0
                    i += 1 : table(i) = "EstDrawBaseKozo"
                    i += 1 : table(i) = "EstDrawListBaseKozoCommon"
                    i += 1 : table(i) = "EstDrawListBaseKozoFusezu"
                    i += 1 : table(i) = "EstDrawListBaseKozoJikugumizu"
                    i += 1 : table(i) = "EstDrawListBaseKozoShosaizu"

                End If

            Else

                '施工
                tno = 3

                ' Same layout as the Kozo branch: three slots are used (1 to 3) and slot 0 stays
                ' empty.
                ReDim table(tno)

                If useTblPrefix = True Then

                    i = 0
                    i += 1 : table(i) = "TblEstDrawBaseSeko"
                    i += 1 : table(i) = "TblEstDrawListBaseSekoFusezu"
                    i += 1 : table(i) = "TblEstDrawListBaseSekoDanmenzu"

                Else

                    i = 0
                    i += 1 : table(i) = "EstDrawBaseSeko"
                    i += 1 : table(i) = "EstDrawListBaseSekoFusezu"
                    i += 1 : table(i) = "EstDrawListBaseSekoDanmenzu"

                End If

            End If

            ' sql(i) holds the CREATE statement for table(i), so the two arrays must keep the same
            ' indices.
            ReDim sql(tno)

            i = 0
            ' Base(１レコードのみ)
            i += 1 : sql(i) = "CREATE TABLE  If Not EXISTS " & table(i) & "( "
            ' Base table definition: the version lookup reads the one row whose UseFlag is '1'.
            sql(i) += "TblID Integer(4) Primary Key,"       'ID
            sql(i) += "TableName TEXT(50) ,"                'テーブル名
            sql(i) += "UseFlag TEXT(1)  ,"
            sql(i) += "TableVersion Integer(4) )"          'テーブルのバージョン番号

            ' i is 1 after the base statement, so this loop fills indices 2 to tno with the same
            ' list-table layout (for Kozo, 2 to 5). The column names here must match the Select
            ' Case in ReadDrawList and the column list in InsertDrawList.
            For i = i + 1 To tno
                sql(i) = "CREATE TABLE  If Not EXISTS " & table(i) & "( "
                sql(i) += "TblID Integer(4) Primary Key,"       'ID
                sql(i) += "ZumenBaseKind Integer(1) ,"
                sql(i) += "Title1 TEXT(50) ,"
                sql(i) += "Title2 TEXT(50) ,"
                sql(i) += "Title3 TEXT(50) ,"
                sql(i) += "Title4 TEXT(50) ,"
                sql(i) += "Title5 TEXT(50) ,"
                sql(i) += "Title6 TEXT(50) ,"
                sql(i) += "Title7 TEXT(50) ,"
                sql(i) += "Scale REAL ,"
                sql(i) += "BoxROnOff Integer(1) ,"
                sql(i) += "TitleHeight REAL ,"
                sql(i) += "AutoCalcAki Integer(1) ,"
                sql(i) += "AkiL REAL ,"
                sql(i) += "AkiD REAL ,"
                sql(i) += "AkiR REAL ,"
                sql(i) += "AkiU REAL ,"
                sql(i) += "SpaceOnOffL Integer(1) ,"
                sql(i) += "TnameAreaL REAL ,"
                sql(i) += "SunpoAreaL REAL ,"
                sql(i) += "SpaceOnOffD Integer(1) ,"
                sql(i) += "TnameAreaD REAL ,"
                sql(i) += "SunpoAreaD REAL ,"
                sql(i) += "SpaceOnOffR Integer(1) ,"
                sql(i) += "TnameAreaR REAL ,"
                sql(i) += "SunpoAreaR REAL ,"
                sql(i) += "SpaceOnOffU Integer(1) ,"
                sql(i) += "TnameAreaU REAL ,"
                sql(i) += "SunpoAreaU REAL ,"
                sql(i) += "CircleOnOff Integer(1) ,"
                sql(i) += "CircleD REAL )"


            Next


            ' *****************************************************
            ' *  テーブルのバージョン番号を取得
            ' *****************************************************
            Dim ver As Integer = 2

            ' cf records whether the base table returned a row with UseFlag='1'. Without such a
            ' row, ver is forced back to 2 below and no upgrade columns are added.
            Dim cf As Boolean = False

            Try

                ' table(1) is always the base table for the chosen kind and prefix.
                s1 = "Select * FROM " & table(1)

                s1 += " WHERE UseFlag='1'"

                Me._command.CommandText = s1
                Dim rdr As SQLiteDataReader = Me._command.ExecuteReader()
                ' ver is reset to 0 before reading. A row that has no TableVersion column, or has
                ' it as NULL, therefore counts as version 0 and gets both upgrade steps.
                ver = 0
                ' Only the first row that matches UseFlag='1' is examined; any further rows are
                ' ignored.
                rdr.Read()

                If rdr.HasRows Then

                    For i = 0 To rdr.FieldCount - 1

                        If rdr.IsDBNull(i) = False Then

                            Dim fldname As String = rdr.GetName(i)

                            If fldname = "TableVersion" Then
                                ' With Option Strict Off, the object from the reader is converted
                                ' to Integer implicitly.
                                ver = rdr("TableVersion")
                                Exit For
                            End If
                        End If

                    Next
                    ' cf is set even if TableVersion was not found, so the version stays at 0.
                    cf = True
                End If

                rdr.Close()

            Catch ex As Exception

                ' A failing query leaves cf False, so ver becomes 2 at the next check. For
                ' example, when the base table does not exist yet, this path is taken.
                ver = 0

            End Try


            ' Examples: a new file with no base table gives ver 2 (no AddColumn calls); a row
            ' without TableVersion gives ver 0 (all three upgrades); TableVersion 1 gives only the
            ' Circle columns.
            If cf = False Then

                ver = 2

            End If

            ' *****************************************************
            ' *  CREATE    TABLE定義
            ' *****************************************************

            Try

                ' Each table is created (if missing) and then upgraded straight away, so AddColumn
                ' always runs against a table that exists. Any exception stops the loop, and the
                ' remaining tables are left untouched.
                For i = 1 To tno

                    Me._command.CommandText = sql(i)
                    ' ClearTable is called with the table name only when the provider reports a
                    ' negative count for the CREATE statement.
                    If Me._command.ExecuteNonQuery() < 0 Then
                        ClearTable(table(i))
                    End If

                    ' *****************************************************
                    ' *  テーブルのバージョン番号が更新されていたら、テーブルの更新を行う
                    ' *****************************************************
                    If ver < 1 Then

                        ' These substrings match only the base tables, with or without the "Tbl"
                        ' prefix. "EstDrawListBaseKozo" does not contain "EstDrawBaseKozo", so
                        ' list tables never get TableVersion.
                        If InStr(table(i), "EstDrawBaseKozo") > 0 OrElse InStr(table(i), "EstDrawBaseSeko") > 0 Then
                            AddColumn(table(i), "TableVersion", "Integer(4)")
                        End If

                        ' These match only the list tables, which are the ones that carry the
                        ' layout columns.
                        If InStr(table(i), "EstDrawListBaseKozo") > 0 OrElse InStr(table(i), "EstDrawListBaseSeko") > 0 Then
                            AddColumn(table(i), "BoxROnOff", "Integer(1)")
                        End If

                    End If

                    ' Independent of the ver < 1 block, so version 0 gets both blocks in order and
                    ' version 1 gets only this one.
                    If ver < 2 Then

                        If InStr(table(i), "EstDrawListBaseKozo") > 0 OrElse InStr(table(i), "EstDrawListBaseSeko") > 0 Then
                            AddColumn(table(i), "CircleOnOff", "Integer(1)")
                            AddColumn(table(i), "CircleD", "REAL")
                        End If

                    End If

                Next


            Catch ex As Exception
                ' Any failure during creation or upgrade is reported only as False; the exception
                ' is discarded.
                ret = False
            End Try

            Return ret

        End Function

    #End Region

    #Region "Select"


        ''' <summary>
        ''' TblEstDrawListBase・EstDrawListBaseから該当レコードを読み込む
        ''' </summary>
        Private Function ReadDrawList(ByVal tblid As Integer, ByRef blinfo As FileFormat.EstDrawBasexStructure, ByVal wtab As String, ByVal dtable As Boolean) As Integer

            ' Returns 0 when a row was read, 10000 when no row exists or a non-SQLite error
            ' occurs, and the SQLite error code for an SQLiteException.
            Dim result As Integer = 0
            Dim sqlstr As String
            Dim rdr As SQLiteDataReader
            Dim s1 As String
            Dim flag As Boolean = False

            ' blinfo is replaced with a fresh structure that keeps only its ZumenBaseKind. Fields
            ' whose columns are NULL or missing therefore keep the constructor defaults rather
            ' than the caller's earlier values.
            blinfo = New FileFormat.EstDrawBasexStructure(blinfo.ZumenBaseKind)

            ' wtab is the table-name suffix, for example "KozoFusezu" becomes
            ' "TblEstDrawListBaseKozoFusezu" when dtable is True, or "EstDrawListBaseKozoFusezu"
            ' otherwise.
            If dtable = True Then
                wtab = "TblEstDrawListBase" & wtab
            Else
                wtab = "EstDrawListBase" & wtab
            End If

            ' tblid is an Integer and is concatenated straight into the SQL text.
            s1 = " WHERE TblID=" & tblid
            sqlstr = "Select * FROM " & wtab & s1

            Try

                Me._command.CommandText = sqlstr
                rdr = Me._command.ExecuteReader
                ' Only the first row is read; TblID is the primary key, so at most one row can
                ' match.
                rdr.Read()

                If rdr.HasRows Then

                    For i = 0 To rdr.FieldCount - 1

                        ' NULL columns are skipped, which also covers BoxROnOff or the Circle
                        ' columns of rows added before the upgrade in EnsureTables.
                        If rdr.IsDBNull(i) = False Then

                            Dim fldname As String = rdr.GetName(i)

                            ' Matching is by column name, so column order does not matter. TblID,
                            ' ZumenBaseKind and any unknown columns are not copied; assignments
                            ' rely on Option Strict Off for implicit conversion.
                            Select Case fldname
                                Case "Title1"
                                    blinfo.Title1 = rdr("Title1")
                                Case "Title2"
                                    blinfo.Title2 = rdr("Title2")
                                Case "Title3"
                                    blinfo.Title3 = rdr("Title3")
                                Case "Title4"
                                    blinfo.Title4 = rdr("Title4")
                                Case "Title5"
                                    blinfo.Title5 = rdr("Title5")
                                Case "Title6"
                                    blinfo.Title6 = rdr("Title6")
                                Case "Title7"
                                    blinfo.Title7 = rdr("Title7")
                                Case "Scale"
                                    blinfo.Scale = rdr("Scale")
                                Case "BoxROnOff"
                                    blinfo.BoxROnOff = rdr("BoxROnOff")
                                Case "TitleHeight"
                                    blinfo.TitleHeight = rdr("TitleHeight")
                                Case "AutoCalcAki"
                                    blinfo.AutoCalcAki = rdr("AutoCalcAki")
                                Case "AkiL"
                                    blinfo.AkiL = rdr("AkiL")
                                Case "AkiD"
                                    blinfo.AkiD = rdr("AkiD")
                                Case "AkiR"
                                    blinfo.AkiR = rdr("AkiR")
                                Case "AkiU"
                                    blinfo.AkiU = rdr("AkiU")
                                Case "SpaceOnOffL"
                                    blinfo.SpaceOnOffL = rdr("SpaceOnOffL")
                                Case "TnameAreaL"
                                    blinfo.TnameAreaL = rdr("TnameAreaL")
                                Case "SunpoAreaL"
                                    blinfo.SunpoAreaL = rdr("SunpoAreaL")
                                Case "SpaceOnOffD"
                                    blinfo.SpaceOnOffD = rdr("SpaceOnOffD")
                                Case "TnameAreaD"
                                    blinfo.TnameAreaD = rdr("TnameAreaD")
                                Case "SunpoAreaD"
                                    blinfo.SunpoAreaD = rdr("SunpoAreaD")
                                Case "SpaceOnOffR"
                                    blinfo.SpaceOnOffR = rdr("SpaceOnOffR")
                                Case "TnameAreaR"
                                    blinfo.TnameAreaR = rdr("TnameAreaR")
                                Case "SunpoAreaR"
                                    blinfo.SunpoAreaR = rdr("SunpoAreaR")
                                Case "SpaceOnOffU"
                                    blinfo.SpaceOnOffU = rdr("SpaceOnOffU")
                                Case "TnameAreaU"
                                    blinfo.TnameAreaU = rdr("TnameAreaU")
                                Case "SunpoAreaU"
                                    blinfo.SunpoAreaU = rdr("SunpoAreaU")
                                Case "CircleOnOff"
                                    blinfo.CircleOnOff = rdr("CircleOnOff")
                                Case "CircleD"
                                    blinfo.CircleD = rdr("CircleD")
                            End Select

                        End If
                    Next
                    flag = True

                End If

                rdr.Close()

                ' flag stays False when no row matched TblID, and callers see that as 10000, the
                ' same code used for general failures.
                If flag = False Then
                    result = 10000
                End If

            Catch ex As SQLiteException

                ' The reader is not closed on this path.
                result = ex.ErrorCode

            Catch ex As Exception

                ' Only the non-SQLite path records the message in _lastErrorMessage.
                Me._lastErrorMessage = ex.Message
                result = 10000

            End Try

            Return result

        End Function

    #End Region

    #Region "Insert"

        ''' <summary>
        ''' TblEstDrawListBase・EstDrawListBaseへレコードを追加する
        ''' </summary>
        Private Function InsertDrawList(ByVal tblid As Integer, ByVal blinfo As FileFormat.EstDrawBasexStructure, ByVal wtab As String, ByVal dtable As Boolean) As Integer

            ' Returns 0 on success, the SQLite error code for an SQLiteException (for example, a
            ' duplicate TblID violates the primary key), or 10000 for other errors.
            Dim result As Integer = 0
            Dim sqlstr As String

            If dtable = True Then
                wtab = "TblEstDrawListBase" & wtab
            Else
                wtab = "EstDrawListBase" & wtab
            End If

            ' A Nothing blinfo returns 0 without writing anything, which callers cannot tell apart
            ' from a successful insert.
            If blinfo Is Nothing = True Then
                Return result
            End If

            ' The column list and the parameter names below must stay in step with each other and
            ' with the CREATE statement in EnsureTables.
            sqlstr = "INSERT INTO " & wtab & "("

            sqlstr += "TblID,"
            sqlstr += "ZumenBaseKind,"
            sqlstr += "Title1,"
            sqlstr += "Title2,"
            sqlstr += "Title3,"
            sqlstr += "Title4,"
            sqlstr += "Title5,"
            sqlstr += "Title6,"
            sqlstr += "Title7,"
            sqlstr += "Scale,"
            sqlstr += "BoxROnOff,"
            sqlstr += "TitleHeight,"
            sqlstr += "AutoCalcAki,"
            sqlstr += "AkiL,"
            sqlstr += "AkiD,"
            sqlstr += "AkiR,"
            sqlstr += "AkiU,"
            sqlstr += "SpaceOnOffL,"
            sqlstr += "TnameAreaL,"
            sqlstr += "SunpoAreaL,"
            sqlstr += "SpaceOnOffD,"
            sqlstr += "TnameAreaD,"
            sqlstr += "SunpoAreaD,"
            sqlstr += "SpaceOnOffR,"
            sqlstr += "TnameAreaR,"
            sqlstr += "SunpoAreaR,"
            sqlstr += "SpaceOnOffU,"
            sqlstr += "TnameAreaU,"
            sqlstr += "SunpoAreaU,"
            sqlstr += "CircleOnOff,"
            sqlstr += "CircleD)"

            sqlstr += " VALUES (  "
            sqlstr += "@TblID,"
            sqlstr += "@ZumenBaseKind,"
            sqlstr += "@Title1,"
            sqlstr += "@Title2,"
            sqlstr += "@Title3,"
            sqlstr += "@Title4,"
            sqlstr += "@Title5,"
            sqlstr += "@Title6,"
            sqlstr += "@Title7,"
            sqlstr += "@Scale,"
            sqlstr += "@BoxROnOff,"
            sqlstr += "@TitleHeight,"
            sqlstr += "@AutoCalcAki,"
            sqlstr += "@AkiL,"
            sqlstr += "@AkiD,"
            sqlstr += "@AkiR,"
            sqlstr += "@AkiU,"
            sqlstr += "@SpaceOnOffL,"
            sqlstr += "@TnameAreaL,"
            sqlstr += "@SunpoAreaL,"
            sqlstr += "@SpaceOnOffD,"
            sqlstr += "@TnameAreaD,"
            sqlstr += "@SunpoAreaD,"
            sqlstr += "@SpaceOnOffR,"
            sqlstr += "@TnameAreaR,"
            sqlstr += "@SunpoAreaR,"
            sqlstr += "@SpaceOnOffU,"
            sqlstr += "@TnameAreaU,"
            sqlstr += "@SunpoAreaU,"
            sqlstr += "@CircleOnOff,"
            sqlstr += "@CircleD)"

            Try

                'パラメータのクリア
                Me._command.Parameters.Clear()

                ' Parameters are cleared first because _command is shared across the class and may
                ' still hold parameters from an earlier call.
                Me._command.Parameters.Add("@TblID", DbType.Int16).Value = tblid
                Me._command.Parameters.Add("@ZumenBaseKind", DbType.String).Value = blinfo.ZumenBaseKind
                Me._command.Parameters.Add("@Title1", DbType.String).Value = blinfo.Title1
                Me._command.Parameters.Add("@Title2", DbType.String).Value = blinfo.Title2
                Me._command.Parameters.Add("@Title3", DbType.String).Value = blinfo.Title3
                Me._command.Parameters.Add("@Title4", DbType.String).Value = blinfo.Title4
                Me._command.Parameters.Add("@Title5", DbType.String).Value = blinfo.Title5
                Me._command.Parameters.Add("@Title6", DbType.String).Value = blinfo.Title6
                Me._command.Parameters.Add("@Title7", DbType.String).Value = blinfo.Title7
                Me._command.Parameters.Add("@Scale", DbType.Double).Value = blinfo.Scale
                Me._command.Parameters.Add("@BoxROnOff", DbType.Int16).Value = blinfo.BoxROnOff
                Me._command.Parameters.Add("@TitleHeight", DbType.Double).Value = blinfo.TitleHeight
                Me._command.Parameters.Add("@AutoCalcAki", DbType.Int16).Value = blinfo.AutoCalcAki
                Me._command.Parameters.Add("@AkiL", DbType.Double).Value = blinfo.AkiL
                Me._command.Parameters.Add("@AkiD", DbType.Double).Value = blinfo.AkiD
                Me._command.Parameters.Add("@AkiR", DbType.Double).Value = blinfo.AkiR
                Me._command.Parameters.Add("@AkiU", DbType.Double).Value = blinfo.AkiU
                Me._command.Parameters.Add("@SpaceOnOffL", DbType.Int16).Value = blinfo.SpaceOnOffL
                Me._command.Parameters.Add("@TnameAreaL", DbType.Double).Value = blinfo.TnameAreaL
                Me._command.Parameters.Add("@SunpoAreaL", DbType.Double).Value = blinfo.SunpoAreaL
                Me._command.Parameters.Add("@SpaceOnOffD", DbType.Int16).Value = blinfo.SpaceOnOffD
                Me._command.Parameters.Add("@TnameAreaD", DbType.Double).Value = blinfo.TnameAreaD
                Me._command.Parameters.Add("@SunpoAreaD", DbType.Double).Value = blinfo.SunpoAreaD
                Me._command.Parameters.Add("@SpaceOnOffR", DbType.Int16).Value = blinfo.SpaceOnOffR
                Me._command.Parameters.Add("@TnameAreaR", DbType.Double).Value = blinfo.TnameAreaR
                Me._command.Parameters.Add("@SunpoAreaR", DbType.Double).Value = blinfo.SunpoAreaR
                Me._command.Parameters.Add("@SpaceOnOffU", DbType.Int16).Value = blinfo.SpaceOnOffU
                Me._command.Parameters.Add("@TnameAreaU", DbType.Double).Value = blinfo.TnameAreaU
                Me._command.Parameters.Add("@SunpoAreaU", DbType.Double).Value = blinfo.SunpoAreaU
                Me._command.Parameters.Add("@CircleOnOff", DbType.Int16).Value = blinfo.CircleOnOff
                Me._command.Parameters.Add("@CircleD", DbType.Double).Value = blinfo.CircleD

                Me._command.CommandText = sqlstr

                ' ExecuteNonQuery returns the number of rows inserted. Any positive count is
                ' turned into 0, so 0 means success, matching ReadDrawList.
                result = Me._command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If

            Catch ex As SQLiteException
                result = ex.ErrorCode
            Catch ex As Exception
                Me._lastErrorMessage = ex.Message
                ' Same failure code as ReadDrawList, with the message kept in _lastErrorMessage.
                result = 10000
            End Try

            Return result

        End Function

    #End Region

    #End Region

    #End Region ' 関数

    End Class
End Namespace
