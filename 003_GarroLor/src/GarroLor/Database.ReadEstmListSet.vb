' Reads the single-record EstmListSet table into an EstmListSetxStructure and creates that table
' when it is absent, both through the class's shared _command. ReadEstmListSet first builds a
' fallback structure whose Title comes from KEI001. It then opens the connection if AutoAccess is
' set, checks the row count and copies each non-null column into the caller's structure by column
' name. An empty table or any failure hands back the fallback instead. CreateEstmListSetTable
' declares the same column names the reader matches, so a column added to one must also be added
' to the other and to EstmListSetxStructure.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' EstmListSetテーブルのデータを読み込む
    ''' </summary>
    ''' <param name="rdata">読み込んだ内容を格納する構造体</param>
    ''' <returns>0:正常終了、0以外:エラー</returns>
    Public Function ReadEstmListSet(ByRef rdata As FileFormat.EstmListSetxStructure) As Integer

        Dim ErrorCode As Integer = 0
        Dim rs As SQLiteDataReader = Nothing
        Dim Sql As String
        Dim rNumber As Integer
        Dim sts As Integer
        Dim TableName As String = "EstmListSet"
        ' Fallback returned for an empty table or on any error; only its Title is filled, the rest
        ' keep the structure's defaults.
        Dim defdata As New FileFormat.EstmListSetxStructure
        Dim KEI001data As New FileFormat.KEI001xStructure
        ' ReadKEI001's return code is ignored, so whatever Title it leaves in KEI001data is used
        ' even if that read failed.
        ReadKEI001(KEI001data)
        defdata.Title = KEI001data.Title

        ' Open and Close bracket the method only when AutoAccess is set; otherwise the caller must
        ' already have the connection open, because _command is used directly.
        If AutoAccess Then Open()
        ' Resets the ByRef argument so no values the caller passed in survive into the result.
        rdata = New FileFormat.EstmListSetxStructure '構造体初期化対策データ

        rNumber = GetRecordNumber(TableName, "")

        ' An empty table is not an error: for a new file the method returns 0 with the KEI001
        ' title, zero areas and zero flags.
        If rNumber < 1 Then  'データがない場合
            If AutoAccess Then Close()
            rdata = defdata
            ReadEstmListSet = 0
            Exit Function
        End If

        Sql = "Select * FROM " & TableName

        Try
            _command.CommandText = Sql
            rs = _command.ExecuteReader
            ' rNumber is reused here to count the rows the reader actually yields, separate from
            ' the count GetRecordNumber reported.
            rNumber = 0
            While True
                rs.Read()
                If rs.HasRows = False Then Exit While
                For sts = 0 To rs.FieldCount - 1
                    ' Null columns are skipped, so the field keeps its default or the value an
                    ' earlier row set.
                    If rs.IsDBNull(sts) = False Then
                        ' Columns are matched by name, so their order in the table does not matter
                        ' and unknown columns are ignored; each row overwrites the fields, so with
                        ' several rows the last non-null value wins.
                        Select Case rs.GetName(sts)
                            ' CInt, CDbl and CStr throw if a stored value cannot be converted,
                            ' which lands in the general Catch and yields 10000.
                            Case "FirstFlag" : rdata.FirstFlag = CInt(rs.Item("FirstFlag"))
                            Case "Title" : rdata.Title = CStr(rs.Item("Title"))
                            Case "KozoKind" : rdata.KozoKind = CStr(rs.Item("KozoKind"))
                            Case "KozoType" : rdata.KozoType = CStr(rs.Item("KozoType"))
                            Case "Kaisu" : rdata.Kaisu = CStr(rs.Item("Kaisu"))
                            Case "AvrHeight" : rdata.AvrHeight = CStr(rs.Item("AvrHeight"))
                            Case "BuildArea" : rdata.BuildArea = CDbl(rs.Item("BuildArea"))
                            Case "FloorArea" : rdata.FloorArea = CDbl(rs.Item("FloorArea"))
                            Case "FoundArea" : rdata.FoundArea = CDbl(rs.Item("FoundArea"))
                            Case "UnderArea" : rdata.UnderArea = CDbl(rs.Item("UnderArea"))
                            Case "GroundArea" : rdata.GroundArea = CDbl(rs.Item("GroundArea"))
                            Case "SpanName" : rdata.SpanName = CStr(rs.Item("SpanName"))
                            Case "FoundType" : rdata.FoundType = CStr(rs.Item("FoundType"))
                            Case "FoundDepth" : rdata.FoundDepth = CStr(rs.Item("FoundDepth"))
                            Case "KUIType" : rdata.KUIType = CStr(rs.Item("KUIType"))
                            Case "HirituTableType" : rdata.HirituTableType = CInt(rs.Item("HirituTableType"))
                            Case "SheetOnOff1" : rdata.SheetOnOff1 = CInt(rs.Item("SheetOnOff1"))
                            Case "SheetOnOff2" : rdata.SheetOnOff2 = CInt(rs.Item("SheetOnOff2"))
                            Case "SheetOnOff3" : rdata.SheetOnOff3 = CInt(rs.Item("SheetOnOff3"))
                            Case "SheetOnOff4" : rdata.SheetOnOff4 = CInt(rs.Item("SheetOnOff4"))
                            Case "SheetOnOff5" : rdata.SheetOnOff5 = CInt(rs.Item("SheetOnOff5"))
                            Case "SheetOnOff6" : rdata.SheetOnOff6 = CInt(rs.Item("SheetOnOff6"))
                            Case "SheetOnOff7" : rdata.SheetOnOff7 = CInt(rs.Item("SheetOnOff7"))
                            Case "SheetOnOff8" : rdata.SheetOnOff8 = CInt(rs.Item("SheetOnOff8"))
                            Case "SheetOnOff9" : rdata.SheetOnOff9 = CInt(rs.Item("SheetOnOff9"))
                            Case "SheetOnOff10" : rdata.SheetOnOff10 = CInt(rs.Item("SheetOnOff10"))
                            Case "SheetOnOff11" : rdata.SheetOnOff11 = CInt(rs.Item("SheetOnOff11"))
                            Case "SheetOnOff12" : rdata.SheetOnOff12 = CInt(rs.Item("SheetOnOff12"))
                            Case "SheetOnOff13" : rdata.SheetOnOff13 = CInt(rs.Item("SheetOnOff13"))
                            Case "SheetOnOff14" : rdata.SheetOnOff14 = CInt(rs.Item("SheetOnOff14"))
                            Case "SheetOnOff15" : rdata.SheetOnOff15 = CInt(rs.Item("SheetOnOff15"))
                            Case "SheetOnOff16" : rdata.SheetOnOff16 = CInt(rs.Item("SheetOnOff16"))
                            Case "SheetOnOffConc1" : rdata.SheetOnOffConc1 = CInt(rs.Item("SheetOnOffConc1"))
                            Case "SheetOnOffConc2" : rdata.SheetOnOffConc2 = CInt(rs.Item("SheetOnOffConc2"))
                            Case "SheetOnOffConc3" : rdata.SheetOnOffConc3 = CInt(rs.Item("SheetOnOffConc3"))
                            Case "SheetOnOffRebar1" : rdata.SheetOnOffRebar1 = CInt(rs.Item("SheetOnOffRebar1"))
                            Case "SheetOnOffRebar2" : rdata.SheetOnOffRebar2 = CInt(rs.Item("SheetOnOffRebar2"))
                            Case "SheetOnOffRebar3" : rdata.SheetOnOffRebar3 = CInt(rs.Item("SheetOnOffRebar3"))
                            Case "SheetOnOffSteel1" : rdata.SheetOnOffSteel1 = CInt(rs.Item("SheetOnOffSteel1"))
                            Case "SheetOnOffSteel2" : rdata.SheetOnOffSteel2 = CInt(rs.Item("SheetOnOffSteel2"))
                            Case "SheetOnOffSteel3" : rdata.SheetOnOffSteel3 = CInt(rs.Item("SheetOnOffSteel3"))
                            Case "SheetOnOffSteel4" : rdata.SheetOnOffSteel4 = CInt(rs.Item("SheetOnOffSteel4"))
                            Case "SheetOnOffSteel5" : rdata.SheetOnOffSteel5 = CInt(rs.Item("SheetOnOffSteel5"))
                            Case "SheetOnOffSteel6" : rdata.SheetOnOffSteel6 = CInt(rs.Item("SheetOnOffSteel6"))
                            Case "SheetOnOffSteel7" : rdata.SheetOnOffSteel7 = CInt(rs.Item("SheetOnOffSteel7"))
                            Case "SheetOnOffSteel8" : rdata.SheetOnOffSteel8 = CInt(rs.Item("SheetOnOffSteel8"))
                            Case "SheetOnOffSteel9" : rdata.SheetOnOffSteel9 = CInt(rs.Item("SheetOnOffSteel9"))
                        End Select
                    End If
                Next
                rNumber = rNumber + 1
            End While
            ' GetRecordNumber found rows but the reader produced none; 10000 makes the caller
            ' receive defdata.
            If rNumber < 1 Then
                ErrorCode = 10000
            End If
            rs.Close()

        Catch ex As SQLiteException
            ' SQLite's own error code is returned, and _lastErrorMessage is not set in this
            ' branch, unlike the general one.
            ErrorCode = ex.ErrorCode
            _succeeded = False

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
            _succeeded = False
        Finally
            ' Closes the reader when an exception skipped the Close above; the IsClosed check
            ' avoids closing it twice.
            If rs IsNot Nothing AndAlso Not rs.IsClosed Then rs.Close()
        End Try

        ' The reader is already closed at this point, so the connection is not closed underneath
        ' an open reader.
        If AutoAccess Then Close()

        If ErrorCode <> 0 Then
            ' Partly filled data is thrown away, so the caller never gets a mix of read values and
            ' defaults.
            rdata = defdata
        End If

        ReadEstmListSet = ErrorCode
    End Function

    ''' <summary>
    ''' Creates EstmListSet if it does not exist and returns False only when executing the statement
    ''' throws. It never calls Open, so the connection behind _command must already be open.
    ''' </summary>
    Private Function CreateEstmListSetTable() As Boolean
        Dim SqlText As String
        Dim CreateFlag As Boolean = True
        Dim TableName As String = "EstmListSet"

        SqlText = "CREATE TABLE  If Not EXISTS " & TableName & "( "
        ' SQLite treats sizes such as (1) and (40) as part of the type name and does not enforce
        ' them; Integer, TEXT and REAL only set each column's affinity. Each name here must match
        ' a Case string in ReadEstmListSet.
        SqlText = SqlText & "FirstFlag Integer(1) ,"
        SqlText = SqlText & "Title TEXT(40) ,"
        SqlText = SqlText & "KozoKind TEXT(20) ,"
        SqlText = SqlText & "KozoType TEXT(20) ,"
        SqlText = SqlText & "Kaisu TEXT(20) ,"
        SqlText = SqlText & "AvrHeight TEXT(20) ,"
        SqlText = SqlText & "BuildArea REAL ,"
        SqlText = SqlText & "FloorArea REAL ,"
        SqlText = SqlText & "FoundArea REAL ,"
        SqlText = SqlText & "UnderArea REAL ,"
        SqlText = SqlText & "GroundArea REAL ,"
        SqlText = SqlText & "SpanName TEXT(20) ,"
        SqlText = SqlText & "FoundType TEXT(20) ,"
        SqlText = SqlText & "FoundDepth TEXT(20) ,"
        SqlText = SqlText & "KUIType TEXT(20) ,"
        SqlText = SqlText & "HirituTableType Integer(1) ,"
        SqlText = SqlText & "SheetOnOff1 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff2 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff3 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff4 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff5 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff6 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff7 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff8 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff9 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff10 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff11 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff12 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff13 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff14 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff15 Integer(1) ,"
        SqlText = SqlText & "SheetOnOff16 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffConc1 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffConc2 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffConc3 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffRebar1 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffRebar2 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffRebar3 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffSteel1 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffSteel2 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffSteel3 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffSteel4 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffSteel5 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffSteel6 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffSteel7 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffSteel8 Integer(1) ,"
        SqlText = SqlText & "SheetOnOffSteel9 Integer(1) )"


        Try
            _command.CommandText = SqlText
            ' ClearTable runs only on a negative result; otherwise an existing table keeps its
            ' rows.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable(TableName)
            End If
        Catch ex As Exception
            ' The exception text is discarded and no error state is recorded, so the return value
            ' is the only sign of failure.
            CreateFlag = False
        End Try
        Return CreateFlag
    End Function

End Class
End Namespace
