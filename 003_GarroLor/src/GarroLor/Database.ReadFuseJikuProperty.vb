' Loads every row of the FuseJikuProperty table into the caller's array of
' FileFormat.FuseJikuPropertyxStructure, one element per row starting at index 1, then fills each
' element's DrawData through ReadFuseJikuPropDrawData. The connection is opened and closed around
' the work only when AutoAccess is True; otherwise the caller must already have it open. The row
' count from GetRecordNumber sizes the array first, and the rows are then read through the shared
' _command. The method returns 0 on success or for an empty table. On failure it returns a nonzero
' code and cuts the array back to a single unused element.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' このプロジェクからレコードを取得する
    ''' </summary>
    Public Function ReadFuseJikuProperty(ByRef ZumenProp() As FileFormat.FuseJikuPropertyxStructure) As Integer
        ' Stays 0 unless the read, the DrawData loading or an exception sets it; it is both the
        ' return value and the trigger for the cleanup at the end.
        Dim errcode As Integer = 0
        Dim sql As String
        Dim rc As SQLiteDataReader

        Dim tableName As String = "FuseJikuProperty"
        ' Resets the output at once so the caller never sees old data; index 0 is never filled, so
        ' an array holding only this element means no records.
        ReDim ZumenProp(0)

        If AutoAccess = True Then Open()

        ' The count is taken before the query so that the array can be sized in advance.
        Dim rCount As Integer = GetRecordNumber(tableName, "")
        ' An empty table is not an error: the method returns 0 with only the unused index 0 in the
        ' array, and it first closes the connection if it opened it.
        If rCount < 1 Then
            If AutoAccess = True Then Close()
            Return 0 'レコードなし
        Else
            ' Elements run from 1 to rCount, so with 3 rows the array holds indices 0 through 3,
            ' and only 1, 2 and 3 get new structures.
            ReDim ZumenProp(rCount)
            For i As Integer = 1 To rCount
                ZumenProp(i) = New FileFormat.FuseJikuPropertyxStructure
            Next
        End If

        sql = "Select * FROM " & tableName
        Try
            _command.CommandText = sql
            rc = _command.ExecuteReader()
            ' rCount is reused as the 1-based index of the row being filled, so it ends holding
            ' the number of rows actually read.
            rCount = 0
            ' The loop ends only through the HasRows check after each Read.
            Do While True
                rc.Read()
                If rc.HasRows = False Then
                    Exit Do
                End If
                rCount = rCount + 1
                ' ID is the row's position in the result, not a value stored in the table; the
                ' first row read gets ID 1.
                ZumenProp(rCount).ID = rCount
                ' Columns are matched by name, so their order in the table does not matter.
                ' Columns not listed below are ignored. NULL columns are skipped, so the field
                ' keeps the value the new structure gave it.
                For j As Integer = 0 To rc.FieldCount - 1
                    If rc.IsDBNull(j) = False Then
                        Dim colName As String
                        colName = rc.GetName(j)
                        Select Case colName
                            Case "ZumenKind"
                                ' Each value comes back as Object and is converted implicitly to
                                ' the field's type on assignment; a value that cannot be converted
                                ' throws and lands in the general Exception handler.
                                ZumenProp(rCount).ZumenKind = rc.Item("ZumenKind")
                            Case "AutoPosition"
                                ZumenProp(rCount).AutoPosition = rc.Item("AutoPosition")
                            Case "Zxo"
                                ZumenProp(rCount).Zxo = rc.Item("Zxo")
                            Case "Zyo"
                                ZumenProp(rCount).Zyo = rc.Item("Zyo")
                            Case "Rot"
                                ZumenProp(rCount).Rot = rc.Item("Rot")
                            Case "Ipos"
                                ZumenProp(rCount).Ipos = rc.Item("Ipos")
                            Case "Ztitle"
                                ZumenProp(rCount).Ztitle = rc.Item("Ztitle")
                            Case "TitleHeight"
                                ZumenProp(rCount).TitleHeight = rc.Item("TitleHeight")
                            Case "FrameXYZ"
                                ZumenProp(rCount).FrameXYZ = rc.Item("FrameXYZ")
                            Case "FrameNo"
                                ZumenProp(rCount).FrameNo = rc.Item("FrameNo")
                            Case "Xs"
                                ZumenProp(rCount).Xs = rc.Item("Xs")
                            Case "Xe"
                                ZumenProp(rCount).Xe = rc.Item("Xe")
                            Case "Ys"
                                ZumenProp(rCount).Ys = rc.Item("Ys")
                            Case "Ye"
                                ZumenProp(rCount).Ye = rc.Item("Ye")
                            Case "Zs"
                                ZumenProp(rCount).Zs = rc.Item("Zs")
                            Case "Ze"
                                ZumenProp(rCount).Ze = rc.Item("Ze")
                            Case "ViewRCZ"
                                ZumenProp(rCount).ViewRCZ = rc.Item("ViewRCZ")
                            Case "ViewSZ"
                                ZumenProp(rCount).ViewSZ = rc.Item("ViewSZ")
                            Case "Idst"
                                ZumenProp(rCount).Idst = rc.Item("Idst")
                            Case "Ikyori"
                                ZumenProp(rCount).Ikyori = rc.Item("Ikyori")
                            Case "Scale1"
                                ZumenProp(rCount).Scale1 = rc.Item("Scale1")
                            Case "Scale2"
                                ZumenProp(rCount).Scale2 = rc.Item("Scale2")
                            Case "AutoCalcAki"
                                ZumenProp(rCount).AutoCalcAki = rc.Item("AutoCalcAki")
                            Case "AkiL"
                                ZumenProp(rCount).AkiL = rc.Item("AkiL")
                            Case "AkiD"
                                ZumenProp(rCount).AkiD = rc.Item("AkiD")
                            Case "AkiR"
                                ZumenProp(rCount).AkiR = rc.Item("AkiR")
                            Case "AkiU"
                                ZumenProp(rCount).AkiU = rc.Item("AkiU")
                            Case "SpaceOnOffL"
                                ZumenProp(rCount).SpaceOnOffL = rc.Item("SpaceOnOffL")
                            Case "TnameAreaL"
                                ZumenProp(rCount).TnameAreaL = rc.Item("TnameAreaL")
                            Case "SunpoAreaL"
                                ZumenProp(rCount).SunpoAreaL = rc.Item("SunpoAreaL")

                            Case "SpaceOnOffD"
                                ZumenProp(rCount).SpaceOnOffD = rc.Item("SpaceOnOffD")
                            Case "TnameAreaD"
                                ZumenProp(rCount).TnameAreaD = rc.Item("TnameAreaD")
                            Case "SunpoAreaD"
                                ZumenProp(rCount).SunpoAreaD = rc.Item("SunpoAreaD")

                            Case "SpaceOnOffR"
                                ZumenProp(rCount).SpaceOnOffR = rc.Item("SpaceOnOffR")
                            Case "TnameAreaR"
                                ZumenProp(rCount).TnameAreaR = rc.Item("TnameAreaR")
                            Case "SunpoAreaR"
                                ZumenProp(rCount).SunpoAreaR = rc.Item("SunpoAreaR")

                            Case "SpaceOnOffU"
                                ZumenProp(rCount).SpaceOnOffU = rc.Item("SpaceOnOffU")
                            Case "TnameAreaU"
                                ZumenProp(rCount).TnameAreaU = rc.Item("TnameAreaU")
                            Case "SunpoAreaU"
                                ZumenProp(rCount).SunpoAreaU = rc.Item("SunpoAreaU")

                            Case "LevelOnOffFGG"
                                ZumenProp(rCount).LevelOnOffFGG = rc.Item("LevelOnOffFGG")
                            Case "LevelOnOffFBB"
                                ZumenProp(rCount).LevelOnOffFBB = rc.Item("LevelOnOffFBB")
                            Case "LevelOnOffGGG"
                                ZumenProp(rCount).LevelOnOffGGG = rc.Item("LevelOnOffGGG")
                            Case "LevelOnOffBBB"
                                ZumenProp(rCount).LevelOnOffBBB = rc.Item("LevelOnOffBBB")
                            Case "LevelOnOffFSS"
                                ZumenProp(rCount).LevelOnOffFSS = rc.Item("LevelOnOffFSS")
                            Case "LevelOnOffSSS"
                                ZumenProp(rCount).LevelOnOffSSS = rc.Item("LevelOnOffSSS")

                            Case "LevelFGG"
                                ZumenProp(rCount).LevelFGG = rc.Item("LevelFGG")
                            Case "LevelFBB"
                                ZumenProp(rCount).LevelFBB = rc.Item("LevelFBB")
                            Case "LevelGGG"
                                ZumenProp(rCount).LevelGGG = rc.Item("LevelGGG")
                            Case "LevelBBB"
                                ZumenProp(rCount).LevelBBB = rc.Item("LevelBBB")
                            Case "LevelFSS"
                                ZumenProp(rCount).LevelFSS = rc.Item("LevelFSS")
                            Case "LevelSSS"
                                ZumenProp(rCount).LevelSSS = rc.Item("LevelSSS")

                            Case "BoxROnOff"
                                ZumenProp(rCount).BoxROnOff = rc.Item("BoxROnOff")

                            Case "MinAkiL"
                                ZumenProp(rCount).MinAkiL = rc.Item("MinAkiL")
                            Case "MinAkiD"
                                ZumenProp(rCount).MinAkiD = rc.Item("MinAkiD")
                            Case "MinAkiR"
                                ZumenProp(rCount).MinAkiR = rc.Item("MinAkiR")
                            Case "MinAkiU"
                                ZumenProp(rCount).MinAkiU = rc.Item("MinAkiU")

                            Case "TableVersion"
                                ZumenProp(rCount).TableVersion = rc.Item("TableVersion")

                        End Select
                    End If
                Next
            Loop

            ' Closing happens before the per-row DrawData loading; if anything earlier in the Try
            ' throws, this line is skipped.
            rc.Close()

            ' Rows were counted earlier but none were read, so this case is treated as a failure
            ' with code 10000 rather than as the empty-table success above.
            If rCount = 0 Then
                errcode = 10000
            Else
                errcode = 0
                ' Loads DrawData for each row in index order and stops at the first nonzero code.
                ' That code becomes the method's result, and the cleanup below then discards every
                ' row already read.
                For i As Integer = 1 To rCount
                    errcode = ReadFuseJikuPropDrawData(i, ZumenProp(i).DrawData)
                    If errcode <> 0 Then Exit For
                Next
            End If

        Catch ex As SQLiteException
            ' SQLite errors return the library's error code; any other exception keeps its message
            ' in _lastErrorMessage and returns 10000.
            errcode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errcode = 10000
        End Try

        ' Any failure, whether from the read, the DrawData loading or an exception, leaves the
        ' caller with a single unused element and clears _succeeded; success does not set
        ' _succeeded here.
        If errcode <> 0 Then
            ReDim ZumenProp(0)
            _succeeded = False
        End If

        ' Reached on every path past the empty-table return, including after caught exceptions, so
        ' a connection opened at the start is always closed.
        If AutoAccess = True Then Close()

        Return errcode
    End Function

End Class
End Namespace
