' Reads one stored record from the SQLite connection behind the shared _command object and copies
' its columns into a FileFormat.EstZumenListBWWxStructure. A flag picks which of two tables to
' read. Non-null columns are matched by name, and the result is passed back through a ByRef
' argument. The integer return is 0 on success, 10000 when no row matches or a non-SQLite error
' occurs, and the SQLite error code otherwise.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
    Partial Public Class Database

        ''' <summary>
        ''' Returns 0 when a row was found and copied. _command must already be bound to an open
        ''' connection before this is called, because the method only sets its CommandText.
        ''' </summary>
        Private Function LoadZumenList(tableId As Integer, ByRef zumenList As FileFormat.EstZumenListBWWxStructure, ByVal useTblTable As Boolean) As Integer
            Dim result As Integer = 0
            Dim sql As String
            Dim whereClause As String
            Dim reader As SQLite.SQLiteDataReader = Nothing
            Dim tableName As String
            Dim found As Boolean = False

            ' The caller's structure is always replaced first. On a missing row the caller gets a
            ' fresh default structure, and on a mid-loop failure it gets one that is only partly
            ' filled.
            zumenList = New FileFormat.EstZumenListBWWxStructure()

            ' Both tables are queried with the same TblID filter and read by the same column
            ' switch, so they are expected to share column names.
            If useTblTable Then
                tableName = "TblEstZumenListBWW"
            Else
                tableName = "EstZumenListBWW"
            End If

            ' For example, tableId = 5 and useTblTable = True build "Select * FROM
            ' TblEstZumenListBWW WHERE TblID=5".
            whereClause = " WHERE TblID=" & tableId
            sql = "Select * FROM " & tableName & whereClause

            Try
                _command.CommandText = sql

                reader = _command.ExecuteReader()
                ' The Boolean from Read is not checked. Only the first matching row is ever
                ' copied, and any further rows with the same TblID are ignored.
                reader.Read()


                ' HasRows is what separates the found and not-found cases. It stays False when the
                ' WHERE clause matches nothing.
                If reader.HasRows Then

                    ' Columns are walked by position but read back by name. Column order in the
                    ' table does not matter.
                    For i As Integer = 0 To reader.FieldCount - 1
                        ' Null columns are skipped, so their fields keep the values of the newly
                        ' created structure.
                        If reader.IsDBNull(i) = False Then
                            Dim columnName As String = reader.GetName(i)

                            ' NOTE: IDは除く
                            Select Case columnName
                                ' Only the names listed here are copied, and the match is
                                ' case-sensitive. Any other column, including ID and TblID, falls
                                ' through the Select without effect.
                                Case "Title"
                                    zumenList.Title = CStr(reader.Item("Title"))
                                Case "Scale"
                                    ' A stored value that cannot convert to Double raises an
                                    ' exception. That exception lands in the general handler, so
                                    ' the call returns 10000 and the error message is kept.
                                    zumenList.Scale = CDbl(reader.Item("Scale"))
                                Case "DrawHeight"
                                    zumenList.DrawHeight = CDbl(reader.Item("DrawHeight"))
                                Case "WakuWidth1"
                                    zumenList.WakuWidth1 = CDbl(reader.Item("WakuWidth1"))
                                Case "WakuWidth2"
                                    zumenList.WakuWidth2 = CDbl(reader.Item("WakuWidth2"))
                                Case "WakuHeight1"
                                    zumenList.WakuHeight1 = CDbl(reader.Item("WakuHeight1"))
                                Case "WakuHeight2"
                                    zumenList.WakuHeight2 = CDbl(reader.Item("WakuHeight2"))
                                Case "WakuHeight3"
                                    zumenList.WakuHeight3 = CDbl(reader.Item("WakuHeight3"))
                                Case "WakuHeight4"
                                    zumenList.WakuHeight4 = CDbl(reader.Item("WakuHeight4"))
                                Case "MojiOnOff2"
                                    ' CInt rounds non-integral values to the nearest even number
                                    ' at .5. For example, a stored 2.5 becomes 2 and 3.5 becomes
                                    ' 4.
                                    zumenList.MojiOnOff2 = CInt(reader.Item("MojiOnOff2"))
                                Case "Item1OnOff1"
                                    zumenList.Item1OnOff1 = CInt(reader.Item("Item1OnOff1"))
                                Case "Item1OnOff2"
                                    zumenList.Item1OnOff2 = CInt(reader.Item("Item1OnOff2"))
                                Case "Item1OnOff3"
                                    zumenList.Item1OnOff3 = CInt(reader.Item("Item1OnOff3"))
                                Case "Item1OnOff4"
                                    zumenList.Item1OnOff4 = CInt(reader.Item("Item1OnOff4"))
                                Case "Item1OnOff5"
                                    zumenList.Item1OnOff5 = CInt(reader.Item("Item1OnOff5"))
                                Case "Item1OnOff6"
                                    zumenList.Item1OnOff6 = CInt(reader.Item("Item1OnOff6"))
                                Case "Item1OnOff7"
                                    zumenList.Item1OnOff7 = CInt(reader.Item("Item1OnOff7"))
                                Case "Item1OnOff8"
                                    zumenList.Item1OnOff8 = CInt(reader.Item("Item1OnOff8"))
                                Case "Item1OnOff9"
                                    zumenList.Item1OnOff9 = CInt(reader.Item("Item1OnOff9"))
                                Case "Item1OnOff10"
                                    zumenList.Item1OnOff10 = CInt(reader.Item("Item1OnOff10"))
                                Case "Item1Order1"
                                    zumenList.Item1Order1 = CInt(reader.Item("Item1Order1"))
                                Case "Item1Order2"
                                    zumenList.Item1Order2 = CInt(reader.Item("Item1Order2"))
                                Case "Item1Order3"
                                    zumenList.Item1Order3 = CInt(reader.Item("Item1Order3"))
                                Case "Item1Order4"
                                    zumenList.Item1Order4 = CInt(reader.Item("Item1Order4"))
                                Case "Item1Order5"
                                    zumenList.Item1Order5 = CInt(reader.Item("Item1Order5"))
                                Case "Item1Order6"
                                    zumenList.Item1Order6 = CInt(reader.Item("Item1Order6"))
                                Case "Item1Order7"
                                    zumenList.Item1Order7 = CInt(reader.Item("Item1Order7"))
                                Case "Item1Order8"
                                    zumenList.Item1Order8 = CInt(reader.Item("Item1Order8"))
                                Case "Item1Order9"
                                    zumenList.Item1Order9 = CInt(reader.Item("Item1Order9"))
                                Case "Item1Order10"
                                    zumenList.Item1Order10 = CInt(reader.Item("Item1Order10"))
                                Case "ItemText1"
                                    zumenList.ItemText1 = CStr(reader.Item("ItemText1"))
                                Case "ItemText2"
                                    zumenList.ItemText2 = CStr(reader.Item("ItemText2"))
                                Case "ItemText3"
                                    zumenList.ItemText3 = CStr(reader.Item("ItemText3"))
                                Case "ItemText4"
                                    zumenList.ItemText4 = CStr(reader.Item("ItemText4"))
                                Case "ItemText5"
                                    zumenList.ItemText5 = CStr(reader.Item("ItemText5"))
                                Case "ItemText6"
                                    zumenList.ItemText6 = CStr(reader.Item("ItemText6"))
                                Case "ItemText7"
                                    zumenList.ItemText7 = CStr(reader.Item("ItemText7"))
                                Case "ItemText8"
                                    zumenList.ItemText8 = CStr(reader.Item("ItemText8"))
                                Case "ItemText9"
                                    zumenList.ItemText9 = CStr(reader.Item("ItemText9"))
                                Case "ItemText10"
                                    zumenList.ItemText10 = CStr(reader.Item("ItemText10"))
                                Case "ItemText11"
                                    zumenList.ItemText11 = CStr(reader.Item("ItemText11"))
                                Case "ItemText12"
                                    zumenList.ItemText12 = CStr(reader.Item("ItemText12"))
                                Case "ItemText13"
                                    zumenList.ItemText13 = CStr(reader.Item("ItemText13"))
                                Case "ItemText14"
                                    zumenList.ItemText14 = CStr(reader.Item("ItemText14"))
                                Case "ItemText15"
                                    zumenList.ItemText15 = CStr(reader.Item("ItemText15"))
                                Case "ItemText16"
                                    zumenList.ItemText16 = CStr(reader.Item("ItemText16"))
                                Case "ItemText17"
                                    zumenList.ItemText17 = CStr(reader.Item("ItemText17"))
                                Case "ItemText18"
                                    zumenList.ItemText18 = CStr(reader.Item("ItemText18"))
                                Case "ItemText19"
                                    zumenList.ItemText19 = CStr(reader.Item("ItemText19"))
                                Case "AutoCalcSize"
                                    ' A field added to the structure needs both a matching column
                                    ' and a Case here. Otherwise it is never loaded.
                                    zumenList.AutoCalcSize = CInt(reader.Item("AutoCalcSize"))
                            End Select
                        End If

                    Next

                    ' This is set only after every column has been processed. It marks success
                    ' even when all columns were null.
                    found = True

                End If
                ' The reader is closed before result is decided, so _command can be reused by the
                ' next query. The Finally block only covers paths where an exception skipped this
                ' line.
                reader.Close()
                If found = False Then
                    ' A missing row reports 10000 but leaves _lastErrorMessage untouched. Callers
                    ' cannot tell it apart from a general failure by the code alone.
                    result = 10000
                End If

            Catch ex As SQLite.SQLiteException
                ' SQLite errors return the library's error code instead of 10000, and they do not
                ' update _lastErrorMessage.
                result = ex.ErrorCode

            Catch ex As Exception
                ' The message is stored in shared class state, so it reflects only the most recent
                ' general failure.
                _lastErrorMessage = ex.Message
                result = 10000
            Finally
                ' This closes a reader left open when an exception was thrown between
                ' ExecuteReader and the normal Close. The null check covers a failure before the
                ' reader was created.
                If reader IsNot Nothing AndAlso Not reader.IsClosed Then
                    reader.Close()
                End If
            End Try
            ' 0 means the structure holds the row. Any non-zero value means it may be default or
            ' partly filled.
            Return result
        End Function


    End Class
End Namespace
