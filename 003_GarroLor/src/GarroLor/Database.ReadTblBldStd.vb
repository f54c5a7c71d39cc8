Option Strict Off
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region " I/O datas for MonthlyQData "
    ''' <summary>
    ''' Returns 0 on success or when the table has no rows, the SQLite error code on an SQLite
    ''' failure, or 10000 otherwise. rdata is replaced by a new structure before anything else, so
    ''' an empty table yields its defaults.
    ''' </summary>
    Public Function ReadTblBldStd(ByRef rdata As FileFormat.BLDSTDxStructure) As Integer

        Dim i As Integer
        Dim cmndtext As String
        Dim ErrCode As Integer = 0
        Dim iName = ""
        Dim iValue = ""
        Dim iValueType As String
        ReadTblBldStd = 0
        rdata = New FileFormat.BLDSTDxStructure
        ' A database name that is empty or lacks ".sirSys" is switched to BasicTool.TableFile
        ' before the connection opens.
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile '　拡張書式設定情報DB、及び更新リスト兼工事記録DBに接続        
        End If
        If AutoAccess = True Then Call Open()
        If GetRecordNumber("TblBldStd", "") < 1 Then
            If AutoAccess = True Then Call Close()
            Return 0
        End If

        cmndtext = "Select * FROM TblBldStd"
        Try
            _command.CommandText = cmndtext
            Dim reader As SQLiteDataReader = _command.ExecuteReader()
            ' Each row is read as an ItemName and Value pair and handed to ApplyRebarSetting
            ' together with rdata.
            Do
                reader.Read()
                If Not reader.HasRows Then Exit Do
                For i = 0 To reader.FieldCount - 1 Step +1
                    If Not reader.IsDBNull(i) Then
                        Select Case (reader.GetName(i))
                            Case "ItemName"
                                ' iName and iValue are declared outside the loop and never reset,
                                ' so a NULL column carries over the previous row's value.
                                iName = reader.Item("ItemName")
                            Case "Value"
                                iValue = reader.Item("Value")
                            Case "ValueType"
                                iValueType = reader.Item("ValueType")
                        End Select
                    End If
                Next i
                Call ApplyRebarSetting(iName, iValue, rdata)
            Loop
            reader.Close()
        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
            _succeeded = False
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            ErrCode = 10000
            _succeeded = False
        End Try
        ' The connection is closed only when AutoAccess is set, and any error has already cleared
        ' _succeeded.
        If AutoAccess Then Call Close()
        Return ErrCode

    End Function

    ''' <summary>
    ''' ItemName has no key or unique constraint, so duplicate names can be stored. A negative
    ''' ExecuteNonQuery result calls ClearTable, and any exception returns False.
    ''' </summary>
    Private Function CreateTblBldStdTable() As Boolean

        Dim cmndtext As String
        CreateTblBldStdTable = True

        cmndtext = "CREATE TABLE  If Not EXISTS TblBldStd( "
        cmndtext = cmndtext & "ItemName TEXT(50) ,"
        cmndtext = cmndtext & "Value TEXT(10) ,"
        cmndtext = cmndtext & "ValueType TEXT(8) ,"
        cmndtext = cmndtext & "Comment TEXT(40) )"

        Try
            _command.CommandText = cmndtext
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable("")
            End If
        Catch ex As Exception
            CreateTblBldStdTable = False
        End Try

    End Function

    ''' <summary>
    ''' Uses _command without opening the connection, so the caller must already have it open.
    ''' Returns 0 when a row is inserted, 8 when none is, and the SQLite error code or 10000 on
    ''' failure, clearing _succeeded in every case except success.
    ''' </summary>
    Private Function InsertItem(ByVal iName As String, ByVal iValue As String, ByVal iValueType As String, ByVal iCommnt As String) As Integer

        Dim cmndtext As String
        Dim tmpint As Integer
        cmndtext = "INSERT INTO TblBldStd("
        cmndtext = cmndtext & "ItemName,"
        cmndtext = cmndtext & "Value,"
        cmndtext = cmndtext & "ValueType,"
        cmndtext = cmndtext & "Comment)"
        cmndtext = cmndtext & " VALUES (  "
        cmndtext = cmndtext & "@ItemName,"
        cmndtext = cmndtext & "@Value,"
        cmndtext = cmndtext & "@ValueType,"
        cmndtext = cmndtext & "@Comment)"

        Try
            _command.Parameters.Add("@ItemName", DbType.String).Value = iName
            _command.Parameters.Add("@Value", DbType.String).Value = iValue
            _command.Parameters.Add("@ValueType", DbType.String).Value = iValueType
            _command.Parameters.Add("@Comment", DbType.String).Value = iCommnt
            _command.CommandText = cmndtext
            tmpint = _command.ExecuteNonQuery()
            If tmpint > 0 Then
                InsertItem = 0
            Else
                _succeeded = False
                InsertItem = 8
            End If
        Catch ex As SQLiteException
            InsertItem = ex.ErrorCode
            _succeeded = False
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            InsertItem = 10000
            _succeeded = False
        End Try

    End Function

#End Region


End Class
End Namespace
