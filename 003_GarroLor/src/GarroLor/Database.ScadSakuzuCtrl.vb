' Reads and writes a drawing-control record and its child sections in SQLite, using either the
' system table file or the working database depending on SystemFlag. The read path takes the one
' row flagged UseFlag '1', then fills the structure's sub-collections through Load helpers keyed
' by that row's TblID. The write path inserts each array element from index 1 up, using the
' element's index as TblID, then writes each child section through matching Insert helpers. Both
' methods depend on state shared by the partial Database class: DBname, Open/Close under
' AutoAccess, the reused _command, and _succeeded, which is cleared whenever the result code is
' nonzero.
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database
#Region "ScadSakuzuCtrl"
    ''' <summary>
    ''' Fills the ByRef structure and returns 0, an SQLite error code, or 10000; on any nonzero
    ''' result the caller gets a blank structure back.
    ''' </summary>
    Public Function ReadScadSakuzuCtrl(
                    ByRef ScadSakuzuCtrl As FileFormat.ScadSakuzuCtrlxStructure,
                    Optional ByVal SystemFlag As Boolean = False) As Integer
        Dim errcode As Integer = 0
        Dim table As String, sql As String

        Dim reader As SQLiteDataReader
        Dim vldFlag As Boolean = False

        Dim m_TblID As Integer = 0
        ' A freshly built structure kept as the reset value, so a failed read returns an empty
        ' structure rather than a partly filled one.
        Dim bkScadSakuzuCtrl As New FileFormat.ScadSakuzuCtrlxStructure
        '-------------------------------------------------------------------
        If SystemFlag = True Then
            'システム用DBから取得
            table = "TblScadSakuzuCtrl"
        Else
            'データベースから取得
            table = "ScadSakuzuCtrl"
        End If
        '-------------------------------------------------------------------
        If SystemFlag AndAlso (DBname = "" Or Not DBname.Contains(".sirSys")) Then
            ' In system mode, a DBname that is empty or lacks ".sirSys" is replaced by
            ' BasicTool.TableFile; this changes the shared DBname for later calls too.
            DBname = BasicTool.TableFile
        End If
        '-------------------------------------------------------------------
        If AutoAccess Then Open()
        '-------
        sql = "Select * FROM " & table
        '-------
        sql &= " WHERE UseFlag='1'"

        Try
            '-------
            _command.CommandText = sql
            reader = _command.ExecuteReader()
            '--------
            reader.Read()
            ' Read is called only once, so when several rows have UseFlag '1' only the first is
            ' used; HasRows decides whether any row matched.
            If reader.HasRows() Then
                ' Columns are matched by name, so column order does not matter and unknown columns
                ' are skipped; a NULL column leaves whatever value the passed-in structure already
                ' held.
                For j As Integer = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(j) Then
                        Continue For
                    End If
                    Select Case reader.GetName(j)
                        Case "TblID"
                            ScadSakuzuCtrl.TblID = CInt(reader.Item("TblID"))
                        Case "St3Title"
                            ScadSakuzuCtrl.St3Title = CStr(reader.Item("St3Title"))
                        Case "St3Comment"
                            ScadSakuzuCtrl.St3Comment = CStr(reader.Item("St3Comment"))
                        Case "St3FileName"
                            ScadSakuzuCtrl.St3FileName = CStr(reader.Item("St3FileName"))
                        Case "MgrTableName"
                            ScadSakuzuCtrl.MgrTableName = CStr(reader.Item("MgrTableName"))
                        Case "MgrTableComment"
                            ScadSakuzuCtrl.MgrTableComment = CStr(reader.Item("MgrTableComment"))
                        Case "SakuzuTableMgrID"
                            ScadSakuzuCtrl.SakuzuTableMgrID = CInt(reader.Item("SakuzuTableMgrID"))
                        Case "UseFlag"
                            ScadSakuzuCtrl.UseFlag = CStr(reader.Item("UseFlag"))
                    End Select
                Next
                ' This takes the TblID the structure holds after the loop, which may be a value
                ' from the caller if the column was NULL; zero is treated below the same as no
                ' row.
                m_TblID = ScadSakuzuCtrl.TblID
                vldFlag = True
            End If
            '-------
            reader.Close()
            '-------
            If Not vldFlag Or m_TblID = 0 Then
                ' A missing row, or a TblID of 0, fails before any child table is read.
                errcode = 10000
            Else
                ' Child sections load in a fixed order, each keyed by m_TblID and given the same
                ' SystemFlag, so they read the matching system or user tables.
                errcode = 0
                '-------
                errcode = LoadDwMsize(m_TblID, ScadSakuzuCtrl.DwMsize, SystemFlag)
                errcode = LoadFontRecord(m_TblID, ScadSakuzuCtrl.DwMfont, SystemFlag)
                errcode = LoadMichi(m_TblID, ScadSakuzuCtrl.DwMichi, SystemFlag)
                errcode = LoadMslt(m_TblID, ScadSakuzuCtrl.DwMslt, SystemFlag)
                errcode = LoadMrot(m_TblID, ScadSakuzuCtrl.DwMrot, SystemFlag)
                errcode = LoadParameterRow(m_TblID, ScadSakuzuCtrl.KakoPar, SystemFlag)
                errcode = LoadScadMListW(m_TblID, ScadSakuzuCtrl.MListW, SystemFlag)
                errcode = LoadZuDimRecords(m_TblID, ScadSakuzuCtrl.ZuDim, SystemFlag)
                errcode = LoadTagStCtrlRecords(m_TblID, ScadSakuzuCtrl.TagStCtrl, SystemFlag)
                errcode = LoadParamCsv(m_TblID, ScadSakuzuCtrl.TagDef, SystemFlag)
                errcode = LoadRecords(m_TblID, ScadSakuzuCtrl.DwJyoken, SystemFlag)
                errcode = LoadControlTables(m_TblID, ScadSakuzuCtrl.TekkinCtrl, SystemFlag)
                errcode = LoadTekName(m_TblID, ScadSakuzuCtrl.TekName, SystemFlag)
                errcode = LoadKouzaiList(m_TblID, ScadSakuzuCtrl.SKouzai, SystemFlag)
                errcode = LoadTcorner(m_TblID, ScadSakuzuCtrl.Tcorner, SystemFlag)
                errcode = LoadLayerControls(m_TblID, ScadSakuzuCtrl.LayerCtrl, SystemFlag)
                errcode = LoadScadLayZoku(m_TblID, ScadSakuzuCtrl.LayZoku, SystemFlag)
                errcode = LoadScadLineKind(m_TblID, ScadSakuzuCtrl.LineKind, SystemFlag)
                errcode = LoadScadSakuzuEdit(m_TblID, ScadSakuzuCtrl.SakuzuEdit, SystemFlag)
                ' Each loader's code overwrites the previous one and is then replaced here, so the
                ' result is 0 once the header row was found; only an exception thrown by a loader
                ' becomes an error code.
                errcode = 0
            End If
        Catch ex As SQLiteException
            ' SQLite failures return the library's error code; any other exception stores its
            ' message and returns 10000.
            errcode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errcode = 10000
        End Try
        '-------
        If errcode <> 0 Then
            ScadSakuzuCtrl = bkScadSakuzuCtrl
            _succeeded = False
        End If
        ' Close runs after the reset, so the connection is released on both the success and
        ' failure paths.
        If AutoAccess Then Close()
        ReadScadSakuzuCtrl = errcode
    End Function

    ''' <summary>
    ''' Returns 0 when nothing needs writing, otherwise 0, an SQLite error code, or 10000 from the
    ''' first failing insert.
    ''' </summary>
    Public Function WriteScadSakuzuCtrl(ByVal ScadSakuzuCtrl() As FileFormat.ScadSakuzuCtrlxStructure,
                    Optional ByVal SystemFlag As Boolean = False) As Integer
        Dim errcode As Integer = 0
        Dim sql As String, table As String

        ' Element 0 is never written. Example: an array with upper bound 3 writes elements 1, 2
        ' and 3.
        Dim StartIDX As Integer = 1
        '-------------------------------------------------------------------
        If SystemFlag = True Then
            'システム用DBに書込
            table = "TblScadSakuzuCtrl"
        Else
            'データベースに書込
            table = "ScadSakuzuCtrl"
        End If
        '-------------------------------------------------------------------
        If SystemFlag AndAlso (DBname = "" Or Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If
        '-------------------------------------------------------------------
        If AutoAccess Then Open()
        '-------
        CreateScadTables(SystemFlag)
        '-------
        If ScadSakuzuCtrl Is Nothing OrElse UBound(ScadSakuzuCtrl, 1) < StartIDX Then
            '-------
            If AutoAccess Then Close()
            '-------
            WriteScadSakuzuCtrl = errcode
            ' This early exit closes the connection but skips WriteSystemInfo, which the normal
            ' path calls at the end.
            Exit Function
        End If

        ' The column list and parameter names must stay in step; values are bound as parameters,
        ' and only the table name, taken from a fixed literal, is concatenated.
        sql = "INSERT INTO " & table & "("
        sql &= "TblID ,"
        sql &= "St3Title ,"
        sql &= "St3Comment ,"
        sql &= "St3FileName ,"
        sql &= "MgrTableName ,"
        sql &= "MgrTableComment ,"
        sql &= "SakuzuTableMgrID ,"
        sql &= "UseFlag )"
        sql &= " VALUES (  "
        sql &= "@TblID ,"
        sql &= "@St3Title ,"
        sql &= "@St3Comment ,"
        sql &= "@St3FileName ,"
        sql &= "@MgrTableName ,"
        sql &= "@MgrTableComment ,"
        sql &= "@SakuzuTableMgrID ,"
        sql &= "@UseFlag )"

        Try
            ' The TblID stored is the loop index i, not the element's own TblID field, so stored
            ' IDs follow array position; every child insert is keyed with the same i.
            For i As Integer = StartIDX To UBound(ScadSakuzuCtrl, 1)

                '-------
                _command.Parameters.Clear()
                '-------
                _command.Parameters.Add("@TblID", DbType.Int32).Value = i
                ' Parameters are cleared on each pass because _command is shared and reused;
                ' otherwise the previous element's parameters would remain attached.
                _command.Parameters.Add("@St3Title", DbType.String).Value = ScadSakuzuCtrl(i).St3Title
                _command.Parameters.Add("@St3Comment", DbType.String).Value = ScadSakuzuCtrl(i).St3Comment
                _command.Parameters.Add("@St3FileName", DbType.String).Value = ScadSakuzuCtrl(i).St3FileName
                _command.Parameters.Add("@MgrTableName", DbType.String).Value = ScadSakuzuCtrl(i).MgrTableName
                _command.Parameters.Add("@MgrTableComment", DbType.String).Value = ScadSakuzuCtrl(i).MgrTableComment
                _command.Parameters.Add("@SakuzuTableMgrID", DbType.Int32).Value = ScadSakuzuCtrl(i).SakuzuTableMgrID
                _command.Parameters.Add("@UseFlag", DbType.String).Value = ScadSakuzuCtrl(i).UseFlag

                '-------
                _command.CommandText = sql
                ' ExecuteNonQuery returns the number of affected rows; one or more counts as
                ' success (0), and zero rows becomes 10000.
                errcode = _command.ExecuteNonQuery()
                If errcode > 0 Then
                    errcode = 0
                Else
                    errcode = 10000
                End If
                '-------
                If errcode = 0 Then errcode = InsertScadDwMsize(i, ScadSakuzuCtrl(i).DwMsize, SystemFlag)
                ' Each child insert runs only while errcode is still 0, so the first failure skips
                ' the remaining sections of that element; the check below then stops the loop,
                ' leaving later elements unwritten.
                If errcode = 0 Then errcode = InsertFontRecord(i, ScadSakuzuCtrl(i).DwMfont, SystemFlag)
                If errcode = 0 Then errcode = InsertMichiRecord(i, ScadSakuzuCtrl(i).DwMichi, SystemFlag)
                If errcode = 0 Then errcode = InsertMsltRecord(i, ScadSakuzuCtrl(i).DwMslt, SystemFlag)
                If errcode = 0 Then errcode = InsertRotRecord(i, ScadSakuzuCtrl(i).DwMrot, SystemFlag)
                If errcode = 0 Then errcode = InsertKakoParRecord(i, ScadSakuzuCtrl(i).KakoPar, SystemFlag)
                If errcode = 0 Then errcode = InsertMListW(i, ScadSakuzuCtrl(i).MListW, SystemFlag)
                If errcode = 0 Then errcode = InsertZuDim(i, ScadSakuzuCtrl(i).ZuDim, SystemFlag)
                If errcode = 0 Then errcode = InsertTagStCtrl(i, ScadSakuzuCtrl(i).TagStCtrl, SystemFlag)
                If errcode = 0 Then errcode = InsertScadTagDef(i, ScadSakuzuCtrl(i).TagDef, SystemFlag)
                If errcode = 0 Then errcode = InsertDwJyokenRecords(i, ScadSakuzuCtrl(i).DwJyoken, SystemFlag)
                If errcode = 0 Then errcode = InsertTekkinCtrlRecords(i, ScadSakuzuCtrl(i).TekkinCtrl, SystemFlag)
                If errcode = 0 Then errcode = InsertScadTekName(i, ScadSakuzuCtrl(i).TekName, SystemFlag)
                If errcode = 0 Then errcode = InsertScadSKouzai(i, ScadSakuzuCtrl(i).SKouzai, SystemFlag)
                If errcode = 0 Then errcode = InsertScadTcorner(i, ScadSakuzuCtrl(i).Tcorner, SystemFlag)
                If errcode = 0 Then errcode = InsertLayerCtrlRows(i, ScadSakuzuCtrl(i).LayerCtrl, SystemFlag)
                If errcode = 0 Then errcode = InsertLayZokuRows(i, ScadSakuzuCtrl(i).LayZoku, SystemFlag)
                If errcode = 0 Then errcode = InsertLineKindRow(i, ScadSakuzuCtrl(i).LineKind, SystemFlag)
                If errcode = 0 Then errcode = InsertSakuzuEditRows(i, ScadSakuzuCtrl(i).SakuzuEdit, SystemFlag)
                If errcode <> 0 Then Exit For
            Next
        Catch ex As SQLiteException
            ' Exceptions are mapped the same way as in the reader. Afterward, a nonzero code
            ' clears _succeeded, the connection closes under AutoAccess, and WriteSystemInfo runs
            ' whatever the outcome.
            errcode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errcode = 10000
        End Try
        '-------
        If errcode <> 0 Then
            'コミットを中断
            _succeeded = False
        End If
        '-------
        If AutoAccess Then Close()
        '-------
        WriteSystemInfo(SystemFlag)
        '-------
        WriteScadSakuzuCtrl = errcode
    End Function
#End Region

End Class
End Namespace
