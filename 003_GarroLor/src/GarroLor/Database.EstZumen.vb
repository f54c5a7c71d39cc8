' Reads and writes estimate drawing control records in a SQLite database, using the system table
' "TblEstZumenCtrl" or the user table "EstZumenCtrl" depending on SystemFlag. Each read first
' takes the control columns (TblID, TableName, UseFlag, TableVersion) from the control table, then
' passes each record's TblID to a series of loader methods that fill its Common, HariPosName,
' TekName and list members. The write path inserts control rows and calls matching save methods
' keyed by the same number. All three methods share the connection state (_command, DBname,
' AutoAccess) and report failure through _succeeded and _lastErrorMessage. They return 0 on
' success, 10000 for a general failure, or the SQLite error code, and the arrays they use are
' 1-based with element 0 unused.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4.SingleDATA
Imports SCLib4.DoubleDATA
Imports SCLib4.FixDataType
Imports SCLib4.DataAdapter

Namespace GarroLor
    Partial Public Class Database



        ''' <summary>
        ''' Loads every control row into EstZumenCtrl(1..N) and then the sub-data of each record,
        ''' returning 0 on success.
        ''' </summary>
        Public Function ReadEstZumenAll(ByRef EstZumenCtrl() As FileFormat.EstZumenCtrlxStructure, Optional ByVal SystemFlag As Boolean = False) As Integer
            Dim sqlRet As Integer
            Dim sql As String
            Dim rd As SQLite.SQLiteDataReader
            Dim TableName As String
            Dim DefaultEstZumen As FileFormat.EstZumenCtrlxStructure()
            ' The default set is built before any database access so it can be handed back both
            ' for an empty table and after a failure.
            DefaultEstZumen = DefaultDataSet.SetDefaultEstZumen()
            ReDim EstZumenCtrl(0)

            If SystemFlag = True Then
                TableName = "TblEstZumenCtrl"
            Else
                TableName = "EstZumenCtrl"
            End If

            ' For system data, DBname is switched to BasicTool.TableFile when it is empty or lacks
            ' ".sirSys", so a system read does not hit a user database file.
            If SystemFlag = True AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
                DBname = BasicTool.TableFile
            End If
            'Connect to Server (if is not connected)
            If AutoAccess = True Then Open()

            Dim RecordNumber As Integer
            ' The row count is taken up front only to size the array before the reader runs.
            RecordNumber = GetRecordNumber(TableName, "")

            ' An empty table counts as success: the caller gets the default set and a return value
            ' of 0, not an empty array.
            If RecordNumber < 1 Then
                ' 該当データなしの場合
                If AutoAccess = True Then Close()
                EstZumenCtrl = DefaultEstZumen
                ReadEstZumenAll = 0
                Exit Function
            End If

            'Initialization of Definition Data
            ReDim EstZumenCtrl(RecordNumber)
            ' Slot 0 stays unconstructed; only indices 1 through RecordNumber get fresh
            ' structures.
            For i As Integer = 1 To RecordNumber
                EstZumenCtrl(i) = New FileFormat.EstZumenCtrlxStructure
            Next

            sql = "Select * FROM " & TableName

            Try
                _command.CommandText = sql
                rd = _command.ExecuteReader()
                ' RecordNumber is reset and reused as the write index while reading, so afterwards
                ' it holds the number of rows actually read.
                RecordNumber = 0
                Do
                    rd.Read()
                    If rd.HasRows = False Then Exit Do
                    RecordNumber += 1
                    ' Columns are matched by name rather than position, so column order in the
                    ' table does not matter; NULL columns are skipped and leave the field at its
                    ' structure default.
                    For i As Integer = 0 To rd.FieldCount - 1
                        If rd.IsDBNull(i) = True Then Continue For
                        Select Case rd.GetName(i)
                            Case "TblID" : EstZumenCtrl(RecordNumber).TblID = CInt(rd("TblID"))
                            Case "TableName" : EstZumenCtrl(RecordNumber).TableName = CStr(rd("TableName"))
                            Case "UseFlag" : EstZumenCtrl(RecordNumber).UseFlag = CStr(rd("UseFlag"))
                            Case "TableVersion" : EstZumenCtrl(RecordNumber).TableVersion = CInt(rd("TableVersion"))
                        End Select
                    Next
                Loop
                rd.Close()

                ' No rows read at all is reported with the general failure code 10000.
                If RecordNumber = 0 Then
                    sqlRet = 10000
                Else
                    sqlRet = 0
                    ' Each loader fills one member of the record, selected by the record's stored
                    ' TblID; sqlRet is overwritten by every call, so only the last call,
                    ' LoadTekkinName, decides the value checked below.
                    For i As Integer = 1 To RecordNumber
                        sqlRet = LoadEstZumenCommon(EstZumenCtrl(i).TblID, EstZumenCtrl(i).Common, SystemFlag)
                        sqlRet = LoadEstZumenHariPosName(EstZumenCtrl(i).TblID, EstZumenCtrl(i).HariPosName, SystemFlag)

                        sqlRet = LoadZumenList(EstZumenCtrl(i).TblID, EstZumenCtrl(i).ListFFF, SystemFlag)
                        sqlRet = LoadZumenList(EstZumenCtrl(i).TblID, EstZumenCtrl(i).ListKUI, SystemFlag)
                        sqlRet = LoadZumenListCCC(EstZumenCtrl(i).TblID, EstZumenCtrl(i).ListCCC, SystemFlag)
                        sqlRet = LoadZumenRecord(EstZumenCtrl(i).TblID, EstZumenCtrl(i).ListGGG, SystemFlag)
                        sqlRet = LoadBraRecord(EstZumenCtrl(i).TblID, EstZumenCtrl(i).ListBRA, SystemFlag)
                        sqlRet = LoadPage(EstZumenCtrl(i).TblID, EstZumenCtrl(i).ListWW2, SystemFlag)
                        sqlRet = LoadZumenList(EstZumenCtrl(i).TblID, EstZumenCtrl(i).ListBWW, SystemFlag)
                        sqlRet = ReadZumenList(EstZumenCtrl(i).TblID, EstZumenCtrl(i).ListCJJ, SystemFlag)
                        sqlRet = LoadEstZumenListGJJ(EstZumenCtrl(i).TblID, EstZumenCtrl(i).ListGJJ, SystemFlag)

                        sqlRet = LoadEstZumenListSSS(EstZumenCtrl(i).TblID, EstZumenCtrl(i).ListSSS, SystemFlag)

                        sqlRet = LoadTekkinName(EstZumenCtrl(i).TblID, EstZumenCtrl(i).TekName, SystemFlag)
                    Next
                End If
            Catch f As SQLite.SQLiteException
                ' On a SQLite error its code becomes the return value; _lastErrorMessage is set
                ' only on the general exception path.
                sqlRet = f.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                sqlRet = 10000
            End Try
            ' Any nonzero result replaces the whole array with the default set and clears
            ' _succeeded; this method never sets _succeeded back to True.
            If sqlRet <> 0 Then
                EstZumenCtrl = DefaultEstZumen
                _succeeded = False
            End If
            ' The connection is closed only when AutoAccess opened it above.
            If AutoAccess = True Then Close()

            ReadEstZumenAll = sqlRet

        End Function
        ''' <summary>
        ''' Loads a single record: the first control row whose UseFlag is '1', followed by all of
        ''' its sub-data.
        ''' </summary>
        Public Function ReadEstZumen(ByRef EstZumen As FileFormat.EstZumenCtrlxStructure, Optional ByVal SystemFlag As Boolean = False) As Integer
            Dim sqlRet As Integer
            Dim sql As String
            Dim rd As SQLite.SQLiteDataReader
            Dim TableName As String

            Dim TblID As Integer = 0
            Dim TableVersion As Integer = 0

            Dim DataExist As Boolean = False

            Dim DefaultEstZumen As FileFormat.EstZumenCtrlxStructure()
            DefaultEstZumen = DefaultDataSet.SetDefaultEstZumen()

            If SystemFlag = True Then
                TableName = "TblEstZumenCtrl"
            Else
                TableName = "EstZumenCtrl"
            End If

            If SystemFlag = True AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
                DBname = BasicTool.TableFile
            End If

            'Connect to Server (if is not connected)
            If AutoAccess = True Then Open()

            sql = "Select * FROM " & TableName
            sql += " WHERE UseFlag='1'"

            Try
                _command.CommandText = sql
                rd = _command.ExecuteReader()
                ' Only the first row returned is read; any further rows with UseFlag '1' are
                ' ignored.
                rd.Read()
                If rd.HasRows = True Then
                    For i As Integer = 0 To rd.FieldCount - 1
                        If rd.IsDBNull(i) = True Then Continue For
                        Select Case rd.GetName(i)
                            Case "TblID" : TblID = CInt(rd("TblID"))
                            Case "TableVersion" : TableVersion = CInt(rd("TableVersion"))
                        End Select
                    Next
                    EstZumen.TblID = TblID
                    EstZumen.TableVersion = TableVersion
                    DataExist = True
                End If
                rd.Close()
                ' A TblID of 0 is treated as "not found", because it stays 0 when the column is
                ' NULL.
                If DataExist = False Or TblID = 0 Then
                    sqlRet = 10000
                Else
                    ' As in ReadEstZumenAll, each call overwrites sqlRet, so the LoadTekkinName
                    ' result decides success.
                    sqlRet = LoadEstZumenCommon(TblID, EstZumen.Common, SystemFlag)
                    sqlRet = LoadEstZumenHariPosName(TblID, EstZumen.HariPosName, SystemFlag)
                    sqlRet = LoadZumenList(TblID, EstZumen.ListFFF, SystemFlag)
                    sqlRet = LoadZumenList(TblID, EstZumen.ListKUI, SystemFlag)
                    sqlRet = LoadZumenListCCC(TblID, EstZumen.ListCCC, SystemFlag)
                    sqlRet = LoadZumenRecord(TblID, EstZumen.ListGGG, SystemFlag)
                    sqlRet = LoadBraRecord(TblID, EstZumen.ListBRA, SystemFlag)
                    sqlRet = LoadPage(TblID, EstZumen.ListWW2, SystemFlag)
                    sqlRet = LoadZumenList(TblID, EstZumen.ListBWW, SystemFlag)
                    sqlRet = ReadZumenList(TblID, EstZumen.ListCJJ, SystemFlag)
                    sqlRet = LoadEstZumenListGJJ(TblID, EstZumen.ListGJJ, SystemFlag)
                    sqlRet = LoadEstZumenListSSS(TblID, EstZumen.ListSSS, SystemFlag)
                    sqlRet = LoadTekkinName(TblID, EstZumen.TekName, SystemFlag)
                End If
            Catch f As SQLite.SQLiteException
                sqlRet = f.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                sqlRet = 10000
            End Try
            If sqlRet <> 0 Then
                ' On failure the caller gets element 1 of the default set, since element 0 is the
                ' unused slot.
                EstZumen = DefaultEstZumen(1)
                _succeeded = False
            End If
            If AutoAccess = True Then Close()

            ReadEstZumen = sqlRet

        End Function

        ''' <summary>
        ''' Inserts one control row per element EstZumenCtrl(1..N) and saves each element's sub-data
        ''' under the same number.
        ''' </summary>
        Public Function WriteEstZumenAll(ByRef EstZumenCtrl() As FileFormat.EstZumenCtrlxStructure, Optional ByVal SystemFlag As Boolean = False) As Integer
            Dim sqlRet As Integer = 0
            Dim sql As String
            Dim TableName As String

            If SystemFlag = True Then
                TableName = "TblEstZumenCtrl"
            Else
                TableName = "EstZumenCtrl"
            End If

            If SystemFlag = True AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
                DBname = BasicTool.TableFile
            End If

            'Connect to Server (if is not connected)
            If AutoAccess = True Then Open()

            ' A Nothing array, or one holding only slot 0, returns 0 without creating tables or
            ' writing anything.
            If EstZumenCtrl Is Nothing OrElse UBound(EstZumenCtrl) < 1 Then
                ' 該当データなしの場合
                If AutoAccess = True Then Close()
                WriteEstZumenAll = sqlRet
                Exit Function
            End If

            ' The tables are created before the INSERT so it has a target.
            CreateEstZumenTables(SystemFlag)

            sql = "INSERT INTO " & TableName & "("
            sql += "TblID,"
            sql += "TableName,"
            sql += "UseFlag,"
            sql += "TableVersion)"
            sql += " VALUES (  "
            sql += "@TblID,"
            sql += "@TableName,"
            sql += "@UseFlag,"
            sql += "@TableVersion)"

            Try
                For i As Integer = 1 To UBound(EstZumenCtrl)
                    With _command
                        .Parameters.Clear()
                        ' TblID is written as the array index i, not the element's own TblID
                        ' field, and the same i keys every save call below. Records are therefore
                        ' renumbered on save: elements holding TblIDs 3 and 7 are stored as 1 and
                        ' 2, and a later read loads them by those new numbers.
                        .Parameters.Add("@TblID", DbType.Int16).Value = i
                        .Parameters.Add("@TableName", DbType.String).Value = EstZumenCtrl(i).TableName
                        .Parameters.Add("@UseFlag", DbType.String).Value = EstZumenCtrl(i).UseFlag
                        ' TableVersion is always stored as 10, whatever value the element carries.
                        .Parameters.Add("@TableVersion", DbType.Int16).Value = 10
                        .CommandText = sql
                        sqlRet = .ExecuteNonQuery()
                    End With

                    ' ExecuteNonQuery returns the affected row count; a positive count is mapped
                    ' to success before the save calls reassign sqlRet.
                    If sqlRet > 0 Then sqlRet = 0

                    ' Each save call overwrites sqlRet, so the final result of an iteration
                    ' reflects only SaveTekkinNameRecord.
                    sqlRet = SaveCommon(i, EstZumenCtrl(i).Common, SystemFlag)
                    sqlRet = SaveHariPosName(i, EstZumenCtrl(i).HariPosName, SystemFlag)
                    sqlRet = SaveListFFF(i, EstZumenCtrl(i).ListFFF, SystemFlag)
                    sqlRet = InsertEstZumenListKUI(i, EstZumenCtrl(i).ListKUI, SystemFlag)
                    sqlRet = InsertEstZumenListCCC(i, EstZumenCtrl(i).ListCCC, SystemFlag)
                    sqlRet = WriteDBData(i, EstZumenCtrl(i).ListGGG, SystemFlag)
                    sqlRet = WriteDBData(i, EstZumenCtrl(i).ListBRA, SystemFlag)
                    sqlRet = InsertEstZumenListWw2(i, EstZumenCtrl(i).ListWW2, SystemFlag)
                    sqlRet = InsertEstZumenListBww(i, EstZumenCtrl(i).ListBWW, SystemFlag)
                    sqlRet = SaveCjjRecord(i, EstZumenCtrl(i).ListCJJ, SystemFlag)
                    sqlRet = SaveGjjRecord(i, EstZumenCtrl(i).ListGJJ, SystemFlag)
                    sqlRet = SaveSssRecord(i, EstZumenCtrl(i).ListSSS, SystemFlag)
                    sqlRet = SaveTekkinNameRecord(i, EstZumenCtrl(i).TekName, SystemFlag)
                Next
            Catch f As SQLite.SQLiteException
                ' A SQLite failure stops the loop, so elements after the failing one are not
                ' written.
                sqlRet = f.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                sqlRet = 10000
            End Try
            ' The ordering of these steps matters: a failure clears _succeeded, the connection is
            ' closed if AutoAccess opened it, and WriteSystemInfo then runs on both success and
            ' failure.
            If sqlRet <> 0 Then _succeeded = False
            If AutoAccess = True Then Close()
            WriteSystemInfo(SystemFlag)
            WriteEstZumenAll = sqlRet

        End Function

    End Class
End Namespace
