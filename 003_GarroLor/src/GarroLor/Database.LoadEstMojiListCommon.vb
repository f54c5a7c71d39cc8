' Reads one row of settings from an SQLite table into a structure, with four functions that follow
' one pattern for four different tables. Each takes a table ID, an output structure passed by
' reference, and a flag that chooses between the "Tbl"-prefixed table and the unprefixed one. Each
' runs its query through the class's shared _command and copies only recognised, non-null columns
' of the first row into the structure. Each reports its status as an integer: 0 on success, 10000
' when no row matches or a general error occurs, and the exception's ErrorCode on an
' SQLiteException.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Callers must check the returned status, because data is replaced with a new structure before
    ''' the query runs. A failed load therefore returns default field values, or only the fields
    ''' copied before an exception, and not the caller's earlier contents.
    ''' </summary>
    Private Function LoadEstMojiListCommon(ByVal tableId As Integer, ByRef data As FileFormat.EstMojiListCommonxStructure, ByVal useTemplate As Boolean) As Integer
        LoadEstMojiListCommon = 0

        Dim reader As SQLiteDataReader = Nothing
        Dim sql As String, whereClause As String, tableName As String

        Dim found As Boolean = False

        ' Resetting here means any field whose column is missing, null or not named in the Select
        ' Case below keeps its default value.
        data = New FileFormat.EstMojiListCommonxStructure

        ' The two table names differ only by the "Tbl" prefix, so both tables are expected to
        ' share the column names matched below.
        If useTemplate = True Then
            tableName = "TblEstMojiListCommon"
        Else
            tableName = "EstMojiListCommon"
        End If

        ' The ID is appended as an integer. For tableId 5 and useTemplate True, the statement
        ' becomes "Select * FROM TblEstMojiListCommon WHERE TblID=5".
        whereClause = " WHERE TblID=" & tableId
        sql = "Select * FROM " & tableName & whereClause

        Try
            ' _command belongs to the class, and setting CommandText here replaces whatever text
            ' an earlier call left on it.
            _command.CommandText = sql
            reader = _command.ExecuteReader()
            ' Only the first row is consumed, so if several rows share a TblID the rest are
            ' ignored. The result of Read is not checked; HasRows below decides whether a row
            ' exists.
            reader.Read()

            If reader.HasRows Then
                ' Columns are walked by position and dispatched by name, so their order in the
                ' table does not matter. Extra columns fall through the Select Case untouched.
                For i As Integer = 0 To reader.FieldCount - 1
                    ' Null columns are skipped before conversion, because CInt, CDbl or CStr on
                    ' DBNull would throw and end the load in the general catch.
                    If reader.IsDBNull(i) = False Then
                        Select Case reader.GetName(i)
                            Case "TitleOnOff"
                                ' CInt rounds a stored real to the nearest integer with ties going
                                ' to even, so 2.5 becomes 2 and 3.5 becomes 4. A text value that
                                ' does not parse raises an exception, which is handled below.
                                data.TitleOnOff = CInt(reader.Item("TitleOnOff"))
                            Case "TitleHeight"
                                data.TitleHeight = CDbl(reader.Item("TitleHeight"))
                            Case "TitleAki"
                                data.TitleAki = CDbl(reader.Item("TitleAki"))
                            Case "KozaiMark1"
                                data.KozaiMark1 = CStr(reader.Item("KozaiMark1"))
                            Case "KozaiMark2"
                                data.KozaiMark2 = CStr(reader.Item("KozaiMark2"))
                            Case "KozaiMark3"
                                data.KozaiMark3 = CStr(reader.Item("KozaiMark3"))
                            Case "KozaiMark4"
                                data.KozaiMark4 = CStr(reader.Item("KozaiMark4"))
                            Case "KozaiMark5"
                                data.KozaiMark5 = CStr(reader.Item("KozaiMark5"))
                            Case "KozaiMark6"
                                data.KozaiMark6 = CStr(reader.Item("KozaiMark6"))
                        End Select
                    End If
                Next
                ' found is set even if every column was null or unmatched, so a row of nulls still
                ' counts as success and returns a default structure.
                found = True
            End If

            reader.Close()

            ' A missing row gets the same 10000 code as an unexpected exception, but
            ' _lastErrorMessage is not set, so the code alone does not tell the two cases apart.
            If found = False Then
                LoadEstMojiListCommon = 10000
            End If

        Catch ex As SQLiteException
            ' Database errors return the exception's ErrorCode directly and leave
            ' _lastErrorMessage unchanged.
            LoadEstMojiListCommon = ex.ErrorCode
        Catch ex As Exception
            ' Only this branch records a message, for example when converting a column value
            ' throws.
            _lastErrorMessage = ex.Message()
            LoadEstMojiListCommon = 10000
        Finally
            ' This runs on every exit path, so the reader is closed even when ExecuteReader
            ' succeeded and a later step threw.
            If reader IsNot Nothing Then reader.Close()
        End Try

    End Function

    ''' <summary>
    ''' Same flow as LoadEstMojiListCommon, but against the HariPosName tables. Here short column
    ''' codes are mapped onto fields with different names.
    ''' </summary>
    Private Function LoadEstMojiListHariPosName(ByVal tableId As Integer, ByRef data As FileFormat.EstMojiListHariPosNamexStructure, ByVal useTemplate As Boolean) As Integer
        LoadEstMojiListHariPosName = 0

        Dim reader As SQLiteDataReader = Nothing
        Dim sql As String, whereClause As String, tableName As String

        Dim found As Boolean = False

        data = New FileFormat.EstMojiListHariPosNamexStructure

        If useTemplate = True Then
            tableName = "TblEstMojiListHariPosName"
        Else
            tableName = "EstMojiListHariPosName"
        End If

        whereClause = " WHERE TblID=" & tableId
        sql = "Select * FROM " & tableName & whereClause

        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader()
            reader.Read()

            If reader.HasRows Then
                For i As Integer = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        ' The mapping is by column name: column "E2" fills EndPart and "LL" fills
                        ' LeftEnd. If a column is renamed in the table, its field silently keeps
                        ' the default.
                        Select Case reader.GetName(i)
                            Case "A"
                                data.WholeSection = CStr(reader.Item("A"))
                            Case "E2"
                                data.EndPart = CStr(reader.Item("E2"))
                            Case "C2"
                                data.CenterPart = CStr(reader.Item("C2"))
                            Case "LL"
                                data.LeftEnd = CStr(reader.Item("LL"))
                            Case "CR"
                                data.CenterRightPart = CStr(reader.Item("CR"))
                            Case "LC"
                                data.LeftCenterPart = CStr(reader.Item("LC"))
                            Case "RR"
                                data.RightEnd = CStr(reader.Item("RR"))
                            Case "CantiBase"
                                data.CantiBase = CStr(reader.Item("CantiBase"))
                            Case "CantiTip"
                                data.CantiTip = CStr(reader.Item("CantiTip"))
                            Case "L3"
                                data.LeftEndLabel = CStr(reader.Item("L3"))
                            Case "C3"
                                data.CenterLabel = CStr(reader.Item("C3"))
                            Case "R3"
                                data.RightEndLabel = CStr(reader.Item("R3"))
                            Case "OciO"
                                data.OuterEnd = CStr(reader.Item("OciO"))
                            Case "OciC"
                                data.OciCenter = CStr(reader.Item("OciC"))
                            Case "OciI"
                                data.InnerEnd = CStr(reader.Item("OciI"))
                            Case "Dan3TanbuType"
                                ' Dan3TanbuType is the only column in this loader read through
                                ' CInt; every other column is read as text through CStr.
                                data.Dan3TanbuType = CInt(reader.Item("Dan3TanbuType"))
                        End Select
                    End If
                Next
                found = True
            End If

            reader.Close()

            If found = False Then
                LoadEstMojiListHariPosName = 10000
            End If

        Catch ex As SQLiteException
            LoadEstMojiListHariPosName = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message()
            LoadEstMojiListHariPosName = 10000
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try

    End Function

    ''' <summary>
    ''' Loads the TekkinName row, whose twelve columns are all text, one name per suffix from D10 to
    ''' D51.
    ''' </summary>
    Private Function LoadEstMojiListTekkinName(ByVal tableId As Integer, ByRef data As FileFormat.EstMojiListTekkinNamexStructure, ByVal useTemplate As Boolean) As Integer
        LoadEstMojiListTekkinName = 0

        Dim reader As SQLiteDataReader = Nothing
        Dim sql As String, whereClause As String, tableName As String

        Dim found As Boolean = False

        data = New FileFormat.EstMojiListTekkinNamexStructure

        If useTemplate = True Then
            tableName = "TblEstMojiListTekkinName"
        Else
            tableName = "EstMojiListTekkinName"
        End If

        whereClause = " WHERE TblID=" & tableId
        sql = "Select * FROM " & tableName & whereClause

        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader()
            reader.Read()

            If reader.HasRows Then
                For i As Integer = 0 To reader.FieldCount - 1
                    ' A null column leaves its TekName field at the structure default, so a row
                    ' with only some names filled loads without error.
                    If reader.IsDBNull(i) = False Then
                        Select Case reader.GetName(i)
                            Case "TekNameD10"
                                data.TekNameD10 = CStr(reader.Item("TekNameD10"))
                            Case "TekNameD13"
                                data.TekNameD13 = CStr(reader.Item("TekNameD13"))
                            Case "TekNameD16"
                                data.TekNameD16 = CStr(reader.Item("TekNameD16"))
                            Case "TekNameD19"
                                data.TekNameD19 = CStr(reader.Item("TekNameD19"))
                            Case "TekNameD22"
                                data.TekNameD22 = CStr(reader.Item("TekNameD22"))
                            Case "TekNameD25"
                                data.TekNameD25 = CStr(reader.Item("TekNameD25"))
                            Case "TekNameD29"
                                data.TekNameD29 = CStr(reader.Item("TekNameD29"))
                            Case "TekNameD32"
                                data.TekNameD32 = CStr(reader.Item("TekNameD32"))
                            Case "TekNameD35"
                                data.TekNameD35 = CStr(reader.Item("TekNameD35"))
                            Case "TekNameD38"
                                data.TekNameD38 = CStr(reader.Item("TekNameD38"))
                            Case "TekNameD41"
                                data.TekNameD41 = CStr(reader.Item("TekNameD41"))
                            Case "TekNameD51"
                                data.TekNameD51 = CStr(reader.Item("TekNameD51"))
                        End Select
                    End If
                Next
                found = True
            End If

            reader.Close()

            If found = False Then
                LoadEstMojiListTekkinName = 10000
            End If

        Catch ex As SQLiteException
            LoadEstMojiListTekkinName = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message()
            LoadEstMojiListTekkinName = 10000
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try

    End Function

    ''' <summary>
    ''' Loads the CCC row, which mixes text titles, integer switches and real-valued widths and
    ''' heights.
    ''' </summary>
    Private Function LoadEstMojiListCCC(ByVal tableId As Integer, ByRef data As FileFormat.EstMojiListCCCxStructure, ByVal useTemplate As Boolean) As Integer
        LoadEstMojiListCCC = 0

        Dim reader As SQLiteDataReader = Nothing
        Dim sql As String, whereClause As String, tableName As String

        Dim found As Boolean = False

        data = New FileFormat.EstMojiListCCCxStructure

        If useTemplate = True Then
            tableName = "TblEstMojiListCCC"
        Else
            tableName = "EstMojiListCCC"
        End If

        whereClause = " WHERE TblID=" & tableId
        sql = "Select * FROM " & tableName & whereClause

        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader()
            reader.Read()

            If reader.HasRows Then
                For i As Integer = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        Select Case reader.GetName(i)
                            Case "TitleCCC"
                                data.TitleCCC = CStr(reader.Item("TitleCCC"))
                            Case "TitlePPP"
                                data.TitlePPP = CStr(reader.Item("TitlePPP"))
                            Case "DanOnOff1"
                                ' Each conversion follows the field's type. DanOnOff, MatomeXY and
                                ' ColBaseRows go through CInt, so a stored 1.5 becomes 2, while
                                ' the Waku sizes go through CDbl and keep fractions such as 12.5.
                                data.DanOnOff1 = CInt(reader.Item("DanOnOff1"))
                            Case "DanOnOff2"
                                data.DanOnOff2 = CInt(reader.Item("DanOnOff2"))
                            Case "MatomeXY"
                                data.MatomeXY = CInt(reader.Item("MatomeXY"))
                            Case "WakuWidth1"
                                data.WakuWidth1 = CDbl(reader.Item("WakuWidth1"))
                            Case "WakuWidth2"
                                data.WakuWidth2 = CDbl(reader.Item("WakuWidth2"))
                            Case "WakuWidth3"
                                data.WakuWidth3 = CDbl(reader.Item("WakuWidth3"))
                            Case "WakuHeight1"
                                data.WakuHeight1 = CDbl(reader.Item("WakuHeight1"))
                            Case "WakuHeight2"
                                data.WakuHeight2 = CDbl(reader.Item("WakuHeight2"))
                            Case "WakuHeight3"
                                data.WakuHeight3 = CDbl(reader.Item("WakuHeight3"))
                            Case "WakuHeight4"
                                data.WakuHeight4 = CDbl(reader.Item("WakuHeight4"))
                            Case "ColBaseRows"
                                data.ColBaseRows = CInt(reader.Item("ColBaseRows"))
                        End Select
                    End If
                Next
                ' As in the other loaders, having a row present is enough for success, even if no
                ' column matched.
                found = True
            End If

            reader.Close()

            If found = False Then
                LoadEstMojiListCCC = 10000
            End If

        Catch ex As SQLiteException
            ' The status here comes straight from SQLiteException.ErrorCode; the other exception
            ' types map to 10000 in the next branch.
            LoadEstMojiListCCC = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message()
            LoadEstMojiListCCC = 10000
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try

    End Function

End Class
End Namespace
