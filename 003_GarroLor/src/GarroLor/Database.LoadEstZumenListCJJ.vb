' Loads one record of list-report layout settings (title, scale, frame widths and heights, item
' on/off flags, item order, item texts and size options) from SQLite into an
' EstZumenListCJJxStructure. A Boolean flag picks which of two tables is queried, and the record
' is selected by TblID. Each non-null column is copied into the structure field of the same name.
' The shared _command must already be bound to an open connection before the call, and failures
' are reported through the return code and, in the general case, _lastErrorMessage.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "縦横断図リスト帳票データベース処理"

    ''' <summary>
    ''' 縦横断図リスト帳票データベースファイル読込
    ''' </summary>
    ''' <param name="id">縦横断図リストデータID</param>
    ''' <param name="DataStr">縦横断図リストデータ</param>
    ''' <param name="bScrap">スクラップフラグ　0:PJT、1:スクラップ</param>
    ''' <returns>処理結果</returns>
    ''' <remarks></remarks>
    Private Function ReadZumenList(ByVal Id As Integer, ByRef DataStr As FileFormat.EstZumenListCJJxStructure, ByVal bScrap As Boolean) As Integer
        ' Starts as 0, the success code, and stays 0 only when a row is found and no exception
        ' occurs.
        Dim ret As Integer = 0
        Dim sql As String
        Dim where As String
        Dim reader As SQLiteDataReader = Nothing
        Dim table As String
        ' Stays False when the query finds no row; that case is turned into the 10000 result after
        ' the reader is closed.
        Dim bRet As Boolean = False

        ' DataStr is replaced before the query runs. On a missing row or an error the caller gets
        ' a default structure rather than its previous contents, and any NULL column keeps its
        ' default value.
        DataStr = New FileFormat.EstZumenListCJJxStructure
        ' The flag only selects the table name; both tables are read with the same query and the
        ' same column mapping below.
        If bScrap = True Then
            table = "TblEstZumenListCJJ"
        Else
            table = "EstZumenListCJJ"
        End If
        ' Id is an Integer, so it is concatenated as plain digits. For example, Id 7 with bScrap
        ' False gives "Select * FROM EstZumenListCJJ WHERE TblID=7".
        where = " WHERE TblID=" & Id
        sql = "Select * FROM " & table & where

        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader()
            ' The return value of Read is ignored and HasRows decides instead. If several rows
            ' share the TblID, only the first is copied.
            reader.Read()
            If reader.HasRows Then
                ' Columns are walked by position but matched by name, so column order in the table
                ' does not matter. Columns with no Case, such as TblID, are skipped.
                For index As Integer = 0 To reader.FieldCount - 1 Step 1
                    ' NULL values are skipped because CStr, CDbl or CInt on DBNull would throw,
                    ' and that would turn the whole read into the 10000 error.
                    If reader.IsDBNull(index) = False Then
                        Select Case (reader.GetName(index))
                            Case "Title"
                                DataStr.Title = CStr(reader("Title"))
                            Case "Scale"
                                ' CDbl and CInt convert whatever type SQLite returns for the
                                ' column; a value that cannot be converted throws into the general
                                ' Catch, leaving the fields copied so far in DataStr.
                                DataStr.Scale = CDbl(reader("Scale"))
                            Case "WakuWidth1"
                                DataStr.WakuWidth1 = CDbl(reader("WakuWidth1"))
                            Case "WakuWidth2"
                                DataStr.WakuWidth2 = CDbl(reader("WakuWidth2"))
                            Case "WakuHeight1"
                                DataStr.WakuHeight1 = CDbl(reader("WakuHeight1"))
                            Case "WakuHeight2"
                                DataStr.WakuHeight2 = CDbl(reader("WakuHeight2"))
                            Case "WakuHeight3"
                                DataStr.WakuHeight3 = CDbl(reader("WakuHeight3"))
                            Case "WakuHeight4"
                                DataStr.WakuHeight4 = CDbl(reader("WakuHeight4"))
                            Case "Item1OnOff1"
                                DataStr.Item1OnOff1 = CInt(reader("Item1OnOff1"))
                            Case "Item1OnOff2"
                                DataStr.Item1OnOff2 = CInt(reader("Item1OnOff2"))
                            Case "Item1OnOff3"
                                DataStr.Item1OnOff3 = CInt(reader("Item1OnOff3"))
                            Case "Item1OnOff4"
                                DataStr.Item1OnOff4 = CInt(reader("Item1OnOff4"))
                            Case "Item1OnOff5"
                                DataStr.Item1OnOff5 = CInt(reader("Item1OnOff5"))
                            Case "Item1OnOff6"
                                DataStr.Item1OnOff6 = CInt(reader("Item1OnOff6"))
                            Case "Item1OnOff7"
                                DataStr.Item1OnOff7 = CInt(reader("Item1OnOff7"))
                            Case "Item1OnOff8"
                                DataStr.Item1OnOff8 = CInt(reader("Item1OnOff8"))
                            Case "Item1OnOff9"
                                DataStr.Item1OnOff9 = CInt(reader("Item1OnOff9"))
                            Case "Item1OnOff10"
                                DataStr.Item1OnOff10 = CInt(reader("Item1OnOff10"))
                            Case "Item1Order1"
                                DataStr.Item1Order1 = CInt(reader("Item1Order1"))
                            Case "Item1Order2"
                                DataStr.Item1Order2 = CInt(reader("Item1Order2"))
                            Case "Item1Order3"
                                DataStr.Item1Order3 = CInt(reader("Item1Order3"))
                            Case "Item1Order4"
                                DataStr.Item1Order4 = CInt(reader("Item1Order4"))
                            Case "Item1Order5"
                                DataStr.Item1Order5 = CInt(reader("Item1Order5"))
                            Case "Item1Order6"
                                DataStr.Item1Order6 = CInt(reader("Item1Order6"))
                            Case "Item1Order7"
                                DataStr.Item1Order7 = CInt(reader("Item1Order7"))
                            Case "Item1Order8"
                                DataStr.Item1Order8 = CInt(reader("Item1Order8"))
                            Case "Item1Order9"
                                DataStr.Item1Order9 = CInt(reader("Item1Order9"))
                            Case "Item1Order10"
                                DataStr.Item1Order10 = CInt(reader("Item1Order10"))
                            Case "ItemText1"
                                DataStr.ItemText1 = CStr(reader("ItemText1"))
                            Case "ItemText2"
                                DataStr.ItemText2 = CStr(reader("ItemText2"))
                            Case "ItemText3"
                                DataStr.ItemText3 = CStr(reader("ItemText3"))
                            Case "ItemText4"
                                DataStr.ItemText4 = CStr(reader("ItemText4"))
                            Case "ItemText5"
                                DataStr.ItemText5 = CStr(reader("ItemText5"))
                            Case "ItemText6"
                                DataStr.ItemText6 = CStr(reader("ItemText6"))
                            Case "ItemText7"
                                DataStr.ItemText7 = CStr(reader("ItemText7"))
                            Case "ItemText8"
                                DataStr.ItemText8 = CStr(reader("ItemText8"))
                            Case "ItemText9"
                                DataStr.ItemText9 = CStr(reader("ItemText9"))
                            Case "ItemText10"
                                DataStr.ItemText10 = CStr(reader("ItemText10"))
                            Case "ItemText11"
                                DataStr.ItemText11 = CStr(reader("ItemText11"))
                            Case "ItemText12"
                                DataStr.ItemText12 = CStr(reader("ItemText12"))
                            Case "ItemText13"
                                DataStr.ItemText13 = CStr(reader("ItemText13"))
                            Case "ItemText14"
                                DataStr.ItemText14 = CStr(reader("ItemText14"))
                            Case "ItemText15"
                                DataStr.ItemText15 = CStr(reader("ItemText15"))
                            Case "ItemText16"
                                DataStr.ItemText16 = CStr(reader("ItemText16"))
                            Case "ItemText17"
                                DataStr.ItemText17 = CStr(reader("ItemText17"))
                            Case "ItemText18"
                                DataStr.ItemText18 = CStr(reader("ItemText18"))
                            Case "ItemText19"
                                DataStr.ItemText19 = CStr(reader("ItemText19"))
                            Case "DanMsize"
                                DataStr.DanMsize = CDbl(reader("DanMsize"))
                            Case "AutoCalcSize"
                                ' The last mapped column. A new field added to the table and
                                ' structure needs its own Case here, or it is silently left at its
                                ' default.
                                DataStr.AutoCalcSize = CInt(reader("AutoCalcSize"))
                        End Select
                    End If
                Next
                ' Set only after every column of the row has been handled, so reaching this line
                ' means the row was found.
                bRet = True
            End If
            ' The reader is closed here on the normal path; the Finally block also closes it so
            ' the exception paths release it too.
            reader.Close()
            ' 10000 is the code for "no row with this TblID".
            If bRet = False Then ret = 10000
        Catch ex As SQLiteException
            ' SQLite failures return the library's error code, and _lastErrorMessage is not
            ' updated on this path.
            ret = ex.ErrorCode
        Catch ex As Exception
            ' Any other exception, such as a conversion failure, records its message and returns
            ' 10000, the same code as a missing row. Callers can only tell the two apart through
            ' _lastErrorMessage.
            _lastErrorMessage = ex.Message
            ret = 10000
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try

        ' 0 means DataStr holds the row's non-null values; any other value means DataStr should be
        ' treated as defaults or partial.
        Return ret

    End Function

#End Region

End Class
End Namespace
