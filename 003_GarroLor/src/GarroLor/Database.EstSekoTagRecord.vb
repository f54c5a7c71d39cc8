' Reads and writes one row of tag settings for a given TblID in one of six SQLite tables. The
' table is picked from the tag kind and from whether the temporary set is wanted. Both functions
' build the table name the same way and run their SQL through the shared _command object. They
' report 0 on success, the SQLite error code on an SQLiteException, or 10000 on any other
' exception, in which case _lastErrorMessage is set. LoadRecord also reports 10000 when no row
' matches. InsertRecord clears and refills the command's parameters, while LoadRecord only
' replaces its text.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite


Imports SCLib4

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Fills dat from the row whose TblID equals tblId. dat is replaced with a fresh structure
    ''' before anything else runs, so on a missing row or an error the caller gets that structure's
    ''' defaults, not its previous contents.
    ''' </summary>
    Private Function LoadRecord(tblId As Integer, ByRef dat As FileFormat.EstSekoTagxStructure,
                        ByVal tagKind As Integer, isTemporary As Boolean) As Integer

        LoadRecord = 0
        Dim SQL As String
        Dim WhereStr As String
        Dim sqR As SQLiteDataReader

        Dim TableName2 As String
        Dim bl As Boolean = False
        Dim s1 As String = ""
        dat = New FileFormat.EstSekoTagxStructure(1)

        ' tagKind 1 to 6 picks the table suffix; any other value leaves s1 empty, and the name is
        ' just the prefix. For example, tagKind 4 with isTemporary True gives "TblEstSekoTagSlab",
        ' and with False gives "EstSekoTagSlab".
        Select Case tagKind
            Case 1
                s1 = "Kiso"
            Case 2
                s1 = "RCHari"
            Case 3
                s1 = "SHari"
            Case 4
                s1 = "Slab"
            Case 5
                s1 = "Teiban"
            Case 6
                s1 = "Kaiko"
        End Select

        '区分（仮伏図対応）
        If isTemporary Then
            TableName2 = "TblEstSekoTag" & s1
        Else
            TableName2 = "EstSekoTag" & s1
        End If

        ' tblId is an Integer, so the filter is a plain number; tblId 7 gives " WHERE TblID=7".
        WhereStr = " WHERE " & "TblID=" & tblId
        SQL = "Select * FROM " & TableName2 & WhereStr
        Try
            _command.CommandText = SQL
            sqR = _command.ExecuteReader()
            ' The result of Read is not checked; HasRows decides below. Only the first returned
            ' row is used, even if several share the TblID.
            sqR.Read()

            If sqR.HasRows = True Then
                Dim iMax As Integer = sqR.FieldCount - 1
                ' Columns are matched by name, so their order in the table does not matter. A NULL
                ' column, or one not listed here, leaves the field at the default set when dat was
                ' created.
                For i As Integer = 0 To iMax
                    If Not sqR.IsDBNull(i) Then
                        Dim fieldName As String = sqR.GetName(i)
                        Select Case fieldName
                            Case "Kind" : dat.Kind = CInt(sqR.Item("Kind"))
                            Case "MojiSizeB" : dat.MojiSizeB = CDbl(sqR.Item("MojiSizeB"))
                            Case "MojiSizeS" : dat.MojiSizeS = CDbl(sqR.Item("MojiSizeS"))
                            Case "MojiSizeN" : dat.MojiSizeN = CDbl(sqR.Item("MojiSizeN"))
                            Case "TagStyle" : dat.TagStyle = CInt(sqR.Item("TagStyle"))
                            Case "TagStyleSunpo" : dat.TagStyleSunpo = CDbl(sqR.Item("TagStyleSunpo"))
                            Case "ItemType" : dat.ItemType = CInt(sqR.Item("ItemType"))
                            Case "ItemOnOff1" : dat.ItemOnOff1 = CInt(sqR.Item("ItemOnOff1"))
                            Case "T1" : dat.T1 = CInt(sqR.Item("T1"))
                            Case "T2" : dat.T2 = CInt(sqR.Item("T2"))
                            Case "H1" : dat.H1 = CDbl(sqR.Item("H1"))
                            Case "H2" : dat.H2 = CDbl(sqR.Item("H2"))
                            Case "H3" : dat.H3 = CDbl(sqR.Item("H3"))
                            Case "H4" : dat.H4 = CDbl(sqR.Item("H4"))
                            Case "I1" : dat.I1 = CDbl(sqR.Item("I1"))
                            Case "I2" : dat.I2 = CDbl(sqR.Item("I2"))
                        End Select
                    End If
                Next

                bl = True
            End If

            sqR.Close()

            ' A missing row returns 10000, the same code as an unexpected exception, but leaves
            ' _lastErrorMessage unchanged.
            If bl = False Then
                LoadRecord = 10000
            End If
        Catch ex As SQLiteException
            LoadRecord = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            LoadRecord = 10000
        End Try
    End Function

    ''' <summary>
    ''' Writes dat as a new row keyed by tblId into the table chosen with the same tagKind and
    ''' isTemporary rules as LoadRecord.
    ''' </summary>
    Private Function InsertRecord(tblId As Integer, dat As FileFormat.EstSekoTagxStructure,
                    ByVal tagKind As Integer, isTemporary As Boolean) As Integer
        InsertRecord = 0

        Dim SQL As String
        Dim TableName2 As String
        Dim s1 As String = ""

        Select Case tagKind
            Case 1
                s1 = "Kiso"
            Case 2
                s1 = "RCHari"
            Case 3
                s1 = "SHari"
            Case 4
                s1 = "Slab"
            Case 5
                s1 = "Teiban"
            Case 6
                s1 = "Kaiko"
        End Select

        '区分（仮伏図対応）
        If isTemporary Then
            TableName2 = "TblEstSekoTag" & s1
        Else
            TableName2 = "EstSekoTag" & s1
        End If

        ' A Nothing dat returns 0 without writing anything, which the caller cannot tell apart
        ' from a successful insert.
        If dat Is Nothing Then Return InsertRecord

        ' The column list, the parameter list and the Parameters.Add calls must match in count and
        ' order. A new field must be added in all three places and as a new Case in LoadRecord.
        SQL = "INSERT INTO " & TableName2 & "("
        SQL = SQL & "TblID,"
        SQL = SQL & "Kind,"
        SQL = SQL & "MojiSizeB,"
        SQL = SQL & "MojiSizeS,"
        SQL = SQL & "MojiSizeN,"
        SQL = SQL & "TagStyle,"
        SQL = SQL & "TagStyleSunpo,"
        SQL = SQL & "ItemType,"
        SQL = SQL & "ItemOnOff1,"
        SQL = SQL & "T1,"
        SQL = SQL & "T2,"
        SQL = SQL & "H1,"
        SQL = SQL & "H2,"
        SQL = SQL & "H3,"
        SQL = SQL & "H4,"
        SQL = SQL & "I1,"
        SQL = SQL & "I2)"
        SQL = SQL & " VALUES (  "
        SQL = SQL & "@TblID,"
        SQL = SQL & "@Kind,"
        SQL = SQL & "@MojiSizeB,"
        SQL = SQL & "@MojiSizeS,"
        SQL = SQL & "@MojiSizeN,"
        SQL = SQL & "@TagStyle,"
        SQL = SQL & "@TagStyleSunpo,"
        SQL = SQL & "@ItemType,"
        SQL = SQL & "@ItemOnOff1,"
        SQL = SQL & "@T1,"
        SQL = SQL & "@T2,"
        SQL = SQL & "@H1,"
        SQL = SQL & "@H2,"
        SQL = SQL & "@H3,"
        SQL = SQL & "@H4,"
        SQL = SQL & "@I1,"
        SQL = SQL & "@I2)"

        Try
            ' _command is shared, so parameters left from an earlier call are removed before this
            ' statement's own are added.
            _command.Parameters.Clear()

            _command.Parameters.Add("@TblID", Data.DbType.Int16).Value = tblId
            _command.Parameters.Add("@Kind", Data.DbType.Int16).Value = dat.Kind
            _command.Parameters.Add("@MojiSizeB", Data.DbType.Double).Value = dat.MojiSizeB
            _command.Parameters.Add("@MojiSizeS", Data.DbType.Double).Value = dat.MojiSizeS
            _command.Parameters.Add("@MojiSizeN", Data.DbType.Double).Value = dat.MojiSizeN
            _command.Parameters.Add("@TagStyle", Data.DbType.Int16).Value = dat.TagStyle
            _command.Parameters.Add("@TagStyleSunpo", Data.DbType.Double).Value = dat.TagStyleSunpo
            _command.Parameters.Add("@ItemType", Data.DbType.Int16).Value = dat.ItemType
            _command.Parameters.Add("@ItemOnOff1", Data.DbType.Int16).Value = dat.ItemOnOff1
            _command.Parameters.Add("@T1", Data.DbType.String).Value = dat.T1
            _command.Parameters.Add("@T2", Data.DbType.String).Value = dat.T2
            _command.Parameters.Add("@H1", Data.DbType.Double).Value = dat.H1
            _command.Parameters.Add("@H2", Data.DbType.Double).Value = dat.H2
            _command.Parameters.Add("@H3", Data.DbType.Double).Value = dat.H3
            _command.Parameters.Add("@H4", Data.DbType.Double).Value = dat.H4
            _command.Parameters.Add("@I1", Data.DbType.Double).Value = dat.I1
            _command.Parameters.Add("@I2", Data.DbType.Double).Value = dat.I2

            _command.CommandText = SQL

            ' ExecuteNonQuery returns the number of rows affected. A positive count becomes 0 so
            ' success matches LoadRecord's convention, and a count of 0 is already 0.
            InsertRecord = _command.ExecuteNonQuery()

            If InsertRecord > 0 Then
                InsertRecord = 0
            End If
        Catch ex As SQLiteException
            InsertRecord = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            InsertRecord = 10000
        End Try
    End Function

End Class
End Namespace
