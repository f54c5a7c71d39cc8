' Loads every ZumenFuseJiku row for one database ID into a 1-based array of sheet structures, then
' fills in each sheet's drawing data. A count query sizes the array first. A SELECT then copies
' each non-null column into the field of the same name. The ZumenNo column goes into a parallel
' array that keys the later ReadFuseJikuZumenDrawData calls. Open and Close are called only when
' AutoAccess is set, and a nonzero result also sets _succeeded to False. Option Strict Off lets
' the reader's Object values be assigned to the typed fields by implicit conversion.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "DB basic function"
    ''' <summary>
    ''' Returns 0 on success, an SQLite error code, 10000 for other exceptions, or the first failing
    ''' drawing-data result. The ZumenFuseJikuxx array is replaced, and its slot 0 is never filled.
    ''' </summary>
    Private Function LoadZumenFuseJiku(ByVal DBfilename As Integer, ByRef ZumenFuseJikuxx() As FileFormat.LayoutFuseJikuxStructure.ZumenFuseJikuxStructure) As Integer
        Dim sSQL As String
        Dim SQL_Reader As SQLiteDataReader = Nothing
        Dim ErrorCode As Integer
        ' This runs parallel to ZumenFuseJikuxx by index. Slot i holds the ZumenNo of the row
        ' loaded into ZumenFuseJikuxx(i), because the structure has no field for it.
        Dim ZumenNoArry() As Integer

        ErrorCode = 0
        ' Callers get a one-element array even when the load returns early or fails before the
        ' array is resized.
        ReDim ZumenFuseJikuxx(0)

        If AutoAccess Then
            Open()
        End If

        Dim nzumen As Integer
        ' The row count must be known before reading, because both arrays are sized from it. For
        ' example, a count of 3 gives indices 0 to 3, with rows going into slots 1 to 3.
        nzumen = GetRecordNumber("ZumenFuseJiku", " WHERE ID=" & DBfilename)
        ' No matching rows is not an error here: the array stays at one empty slot and the
        ' function returns 0.
        If nzumen <= 0 Then
            ReDim ZumenFuseJikuxx(0)
            LoadZumenFuseJiku = 0
            Exit Function
        Else
            ReDim ZumenFuseJikuxx(nzumen)
            ReDim ZumenNoArry(nzumen)
        End If
        Dim i As Integer
        ' Every used slot gets a fresh instance, so columns skipped below as null keep that
        ' instance's default values.
        For i = 1 To nzumen
            ZumenFuseJikuxx(i) = New FileFormat.LayoutFuseJikuxStructure.ZumenFuseJikuxStructure
        Next i

        sSQL = "Select * FROM ZumenFuseJiku WHERE ID=" & DBfilename

        Try
            _command.CommandText = sSQL
            SQL_Reader = _command.ExecuteReader

            ' This is reused as the write index, starting at slot 1. After the loop it equals rows
            ' read plus one, so 3 rows leave it at 4.
            nzumen = 1
            Do
                SQL_Reader.Read()
                ' Reading ends when the reader reports no rows, not by testing the result of Read.
                If SQL_Reader.HasRows = False Then Exit Do

                With ZumenFuseJikuxx(nzumen)
                    Dim columnnum As Integer
                    For columnnum = 0 To SQL_Reader.FieldCount - 1
                        ' A null column is skipped, so the matching field keeps its default
                        ' instead of receiving DBNull. Column names with no Case branch are
                        ' ignored.
                        If SQL_Reader.IsDBNull(columnnum) = False Then
                            Dim columnname As String = SQL_Reader.GetName(columnnum)

                            Select Case columnname
                                Case "ZumenNo"
                                    ' ZumenNo is kept outside the structure and is used only as
                                    ' the key for the drawing-data read.
                                    ZumenNoArry(nzumen) = SQL_Reader("ZumenNo")
                                Case "ZumenKind" : .ZumenKind = SQL_Reader("ZumenKind")
                                Case "Ztitle" : .Ztitle = SQL_Reader("Ztitle")
                                Case "Zxo" : .Zxo = SQL_Reader("Zxo")
                                Case "Zyo" : .Zyo = SQL_Reader("Zyo")
                                Case "ZWidth" : .ZWidth = SQL_Reader("ZWidth")
                                Case "ZHeight" : .ZHeight = SQL_Reader("ZHeight")
                                Case "KijyunPos" : .KijyunPos = SQL_Reader("KijyunPos")
                                Case "Pos1x" : .Pos1x = SQL_Reader("Pos1x")
                                Case "Pos1y" : .Pos1y = SQL_Reader("Pos1y")
                                Case "Pos2x" : .Pos2x = SQL_Reader("Pos2x")
                                Case "Pos2y" : .Pos2y = SQL_Reader("Pos2y")
                                Case "Rot" : .Rot = SQL_Reader("Rot")
                                Case "Ipos" : .Ipos = SQL_Reader("Ipos")
                                Case "TitleHeight" : .TitleHeight = SQL_Reader("TitleHeight")
                                Case "FrameXYZ" : .FrameXYZ = SQL_Reader("FrameXYZ")
                                Case "Xs" : .Xs = SQL_Reader("Xs")
                                Case "Xe" : .Xe = SQL_Reader("Xe")
                                Case "Ys" : .Ys = SQL_Reader("Ys")
                                Case "Ye" : .Ye = SQL_Reader("Ye")
                                Case "Zs" : .Zs = SQL_Reader("Zs")
                                Case "Ze" : .Ze = SQL_Reader("Ze")
                                Case "FrameNo" : .FrameNo = SQL_Reader("FrameNo")
                                Case "ViewRCZ" : .ViewRCZ = SQL_Reader("ViewRCZ")
                                Case "ViewSZ" : .ViewSZ = SQL_Reader("ViewSZ")
                                Case "Idst" : .Idst = SQL_Reader("Idst")
                                Case "Ikyori" : .Ikyori = SQL_Reader("Ikyori")
                                Case "Scale1" : .Scale1 = SQL_Reader("Scale1")
                                Case "Scale2" : .Scale2 = SQL_Reader("Scale2")
                                Case "AutoCalcAki" : .AutoCalcAki = SQL_Reader("AutoCalcAki")
                                Case "AkiL" : .AkiL = SQL_Reader("AkiL")
                                Case "AkiD" : .AkiD = SQL_Reader("AkiD")
                                Case "AkiR" : .AkiR = SQL_Reader("AkiR")
                                Case "AkiU" : .AkiU = SQL_Reader("AkiU")

                                Case "SpaceOnOffL" : .SpaceOnOffL = SQL_Reader("SpaceOnOffL")
                                Case "TnameAreaL" : .TnameAreaL = SQL_Reader("TnameAreaL")
                                Case "SunpoAreaL" : .SunpoAreaL = SQL_Reader("SunpoAreaL")
                                Case "SpaceOnOffD" : .SpaceOnOffD = SQL_Reader("SpaceOnOffD")
                                Case "TnameAreaD" : .TnameAreaD = SQL_Reader("TnameAreaD")
                                Case "SunpoAreaD" : .SunpoAreaD = SQL_Reader("SunpoAreaD")
                                Case "SpaceOnOffR" : .SpaceOnOffR = SQL_Reader("SpaceOnOffR")
                                Case "TnameAreaR" : .TnameAreaR = SQL_Reader("TnameAreaR")
                                Case "SunpoAreaR" : .SunpoAreaR = SQL_Reader("SunpoAreaR")
                                Case "SpaceOnOffU" : .SpaceOnOffU = SQL_Reader("SpaceOnOffU")
                                Case "TnameAreaU" : .TnameAreaU = SQL_Reader("TnameAreaU")
                                Case "SunpoAreaU" : .SunpoAreaU = SQL_Reader("SunpoAreaU")

                                Case "LevelOnOffFGG" : .LevelOnOffFGG = SQL_Reader("LevelOnOffFGG")
                                Case "LevelOnOffFBB" : .LevelOnOffFBB = SQL_Reader("LevelOnOffFBB")
                                Case "LevelOnOffGGG" : .LevelOnOffGGG = SQL_Reader("LevelOnOffGGG")
                                Case "LevelOnOffBBB" : .LevelOnOffBBB = SQL_Reader("LevelOnOffBBB")
                                Case "LevelOnOffFSS" : .LevelOnOffFSS = SQL_Reader("LevelOnOffFSS")
                                Case "LevelOnOffSSS" : .LevelOnOffSSS = SQL_Reader("LevelOnOffSSS")
                                Case "LevelFGG" : .LevelFGG = SQL_Reader("LevelFGG")
                                Case "LevelFBB" : .LevelFBB = SQL_Reader("LevelFBB")
                                Case "LevelGGG" : .LevelGGG = SQL_Reader("LevelGGG")
                                Case "LevelBBB" : .LevelBBB = SQL_Reader("LevelBBB")
                                Case "LevelFSS" : .LevelFSS = SQL_Reader("LevelFSS")
                                Case "LevelSSS" : .LevelSSS = SQL_Reader("LevelSSS")
                                Case "BoxROnOff" : .BoxROnOff = SQL_Reader("BoxROnOff")
                                Case "OrgTreeNo" : .OrgTreeNo = SQL_Reader("OrgTreeNo")
                                Case "TableVersion" : .TableVersion = SQL_Reader("TableVersion")

                                Case "OrgAkiL" : .OrgAkiL = SQL_Reader("OrgAkiL")
                                Case "OrgAkiD" : .OrgAkiD = SQL_Reader("OrgAkiD")
                                Case "OrgAkiR" : .OrgAkiR = SQL_Reader("OrgAkiR")
                                Case "OrgAkiU" : .OrgAkiU = SQL_Reader("OrgAkiU")
                            End Select
                        End If
                    Next columnnum
                End With

                ' The slot advances once per row, so the rows fill consecutive slots in the order
                ' the query returns them.
                nzumen += 1
            Loop

            ' A value below 2 means the loop stored no row.
            If nzumen < 2 Then
                ErrorCode = 10000
            End If
            ' The reader is closed before the per-sheet drawing-data reads start, so those reads
            ' run with no open reader from this query.
            SQL_Reader.Close()

            ' This sets ErrorCode back to 0 before the per-sheet loop, so the result depends on
            ' the drawing-data reads.
            If nzumen > 0 Then
                ErrorCode = 0
                Dim i1 As Integer
                ' Drawing data is read for slots 1 to nzumen - 1. Reading stops at the first
                ' sheet that fails, and that sheet's result is returned.
                For i1 = 1 To nzumen - 1
                    ErrorCode = ReadFuseJikuZumenDrawData(DBfilename, ZumenNoArry(i1), ZumenFuseJikuxx(i1).DrawData)
                    If ErrorCode <> 0 Then Exit For
                Next i1
            End If

        Catch ex As SQLiteException
            ' The SQLite error code is passed straight back to the caller as the return value.
            ErrorCode = ex.ErrorCode

        Catch ex As Exception
            ' The message is kept in _lastErrorMessage so the caller can fetch details, while the
            ' return value is the fixed code 10000.
            _lastErrorMessage = ex.Message
            ErrorCode = 10000

        Finally
            ' This covers exceptions thrown while the reader is still open. On the normal path the
            ' reader was already closed, so this does nothing.
            If SQL_Reader IsNot Nothing AndAlso Not SQL_Reader.IsClosed Then
                SQL_Reader.Close()
            End If

        End Try

        ' _succeeded is only cleared here, never set, so one failure stays recorded across later
        ' calls.
        If ErrorCode <> 0 Then
            _succeeded = False
        End If

        ' This call pairs with the Open at the start of the method. It runs on both the success
        ' and the exception paths, but not on the early return for an empty result.
        If AutoAccess Then
            Close()
        End If
        LoadZumenFuseJiku = ErrorCode
        Exit Function
    End Function
#End Region

End Class
End Namespace
