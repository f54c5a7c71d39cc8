' Reads one settings row for a given TblID from SQLite into a fixed structure, for two record
' kinds: a common set of drawing values and a set of position labels. Both functions share the
' class's _command object and follow the same path: pick the table by fSTD, query it, copy the
' non-null columns by name, then close the reader. Each reports through its Integer return: 0 when
' a row was found, 10000 when none was found or a non-SQLite error occurred, and the SQLite error
' code otherwise. Option Strict Off lets the Object values read from the reader be assigned to
' typed fields by implicit conversion.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    '共通 ---------------------

    '図面要素 -----------------
    Private Function LoadEstZumenCommon(ByVal TblID As Integer, ByRef common As FileFormat.EstZumenCommonxStructure, fSTD As Boolean) As Integer
        Dim buf As String, where As String
        Dim dr As SQLiteDataReader = Nothing
        Dim fn As String
        Dim fFind As Boolean = False

        LoadEstZumenCommon = 0
        ' common is reset first, so on any failure the caller gets default values, not data from an
        ' earlier call.
        common = New FileFormat.EstZumenCommonxStructure

        ' fSTD picks the table with the Tbl prefix; the same column names are then matched
        ' whichever table is read.
        If fSTD = True Then fn = "TblEstZumenCommon" Else fn = "EstZumenCommon"

        ' TblID is an Integer, so concatenating it yields only digits; e.g. TblID 7 gives "Select
        ' * FROM EstZumenCommon WHERE TblID=7".
        where = " WHERE TblID=" & TblID
        buf = "Select * FROM " & fn & where

        Try
            '実行
            _command.CommandText = buf
            dr = _command.ExecuteReader
            ' Only the first row is read, so further rows with the same TblID are ignored; HasRows
            ' guards the copy when the result is empty.
            dr.Read()
            If dr.HasRows = True Then
                Dim i As Integer
                For i = 0 To dr.FieldCount - 1
                    If dr.IsDBNull(i) = False Then
                        ' Columns are matched by name, so column order doesn't matter, unknown
                        ' columns are skipped, and missing or NULL columns keep the structure's
                        ' defaults. A value that can't convert to its field's type throws and ends
                        ' in the generic Catch.
                        Select Case dr.GetName(i)

                            Case "TitleOnOff" : common.TitleOnOff = dr("TitleOnOff")
                            Case "TitleHeight" : common.TitleHeight = dr("TitleHeight")
                            Case "TitleAki" : common.TitleAki = dr("TitleAki")
                            Case "TitleScaleAki" : common.TitleScaleAki = dr("TitleScaleAki")
                            Case "SunpoAki" : common.SunpoAki = dr("SunpoAki")
                            Case "SunpoLength" : common.SunpoLength = dr("SunpoLength")
                            Case "SunpoSpace" : common.SunpoSpace = dr("SunpoSpace")
                            Case "TumeOnOff" : common.TumeOnOff = dr("TumeOnOff")
                            Case "ListFormHOOP" : common.ListFormHOOP = dr("ListFormHOOP")
                            Case "ListFormSTP" : common.ListFormSTP = dr("ListFormSTP")
                            Case "BDsepOnOff" : common.BDsepOnOff = dr("BDsepOnOff")
                            Case "KozaiMark1" : common.KozaiMark1 = dr("KozaiMark1")
                            Case "KozaiMark2" : common.KozaiMark2 = dr("KozaiMark2")
                            Case "KozaiMark3" : common.KozaiMark3 = dr("KozaiMark3")
                            Case "KozaiMark4" : common.KozaiMark4 = dr("KozaiMark4")
                            Case "KozaiMark5" : common.KozaiMark5 = dr("KozaiMark5")
                            Case "KozaiMark6" : common.KozaiMark6 = dr("KozaiMark6")

                            End Select
                        End If
                Next i
                ' Set only after every column is copied, so a conversion error partway through
                ' returns 10000 with a partly filled structure.
                fFind = True
            End If

            dr.Close()
            If fFind = False Then
                ' 10000 means no row matched TblID; the generic Catch returns the same value, so
                ' callers can't tell the two cases apart by the code alone.
                LoadEstZumenCommon = 10000
            End If

        Catch ex As SQLiteException
            ' SQLite errors return the provider's ErrorCode and leave _lastErrorMessage unchanged.
            LoadEstZumenCommon = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            LoadEstZumenCommon = 10000
        Finally
            ' Closes the reader on the paths where an exception skipped the explicit Close, so
            ' _command is free for the next query.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try

    End Function

    ''' <summary>
    ''' Loads the position-label record with the same steps and the same return codes as
    ''' LoadEstZumenCommon, resetting hariPosName first.
    ''' </summary>
    Private Function LoadEstZumenHariPosName(ByVal TblID As Integer, ByRef hariPosName As FileFormat.EstZumenHariPosNamexStructure, fSTD As Boolean) As Integer
        Dim buf As String, where As String
        Dim dr As SQLiteDataReader = Nothing
        Dim fn As String
        Dim fFind As Boolean = False

        LoadEstZumenHariPosName = 0
        hariPosName = New FileFormat.EstZumenHariPosNamexStructure

        If fSTD = True Then fn = "TblEstZumenHariPosName" Else fn = "EstZumenHariPosName"

        Try

            where = " WHERE TblID=" & TblID
            buf = "Select * FROM " & fn & where

            '実行
            _command.CommandText = buf
            dr = _command.ExecuteReader
            dr.Read()
            If dr.HasRows = True Then
                Dim i As Integer
                For i = 0 To dr.FieldCount - 1
                    If dr.IsDBNull(i) = False Then
                        Select Case dr.GetName(i)
                            ' Short column names are copied into differently named fields here, so
                            ' renaming either side means changing only this mapping; CantiBase,
                            ' CantiTip and Dan3TanbuType keep their column names.
                            Case "A" : hariPosName.FullSectionLabel = dr("A")
                            Case "E2" : hariPosName.EndLabel = dr("E2")
                            Case "C2" : hariPosName.CenterLabel = dr("C2")
                            Case "LL" : hariPosName.LeftEndLabel = dr("LL")
                            Case "CR" : hariPosName.CenterRightLabel = dr("CR")
                            Case "LC" : hariPosName.LeftCenterLabel = dr("LC")
                            Case "RR" : hariPosName.RightEndLabel = dr("RR")
                            Case "CantiBase" : hariPosName.CantiBase = dr("CantiBase")
                            Case "CantiTip" : hariPosName.CantiTip = dr("CantiTip")

                            Case "L3" : hariPosName.Span3LeftLabel = dr("L3")
                            Case "C3" : hariPosName.Span3CenterLabel = dr("C3")
                            Case "R3" : hariPosName.Span3RightLabel = dr("R3")
                            Case "OciO" : hariPosName.OuterEndLabel = dr("OciO")
                            Case "OciC" : hariPosName.MiddleLabel = dr("OciC")
                            Case "OciI" : hariPosName.InnerEndLabel = dr("OciI")
                            Case "Dan3TanbuType" : hariPosName.Dan3TanbuType = dr("Dan3TanbuType")

                        End Select
                    End If
                Next i
                ' Reached only when a row exists and all its columns converted without error.
                fFind = True
            End If
            dr.Close()
            If fFind = False Then
                ' Same not-found code as the generic Catch below, matching LoadEstZumenCommon.
                LoadEstZumenHariPosName = 10000
            End If
        Catch ex As SQLiteException
            LoadEstZumenHariPosName = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            LoadEstZumenHariPosName = 10000
        Finally
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try

    End Function

End Class
End Namespace
