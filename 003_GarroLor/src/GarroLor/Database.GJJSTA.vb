' Stores and reloads GJJSTA table rows through the class's shared SQLite command, one row per
' element of a 1-based array of FileFormat.GJJSTAxStructure. WriteGJJSTA flattens each element's
' Shape and JOIN members into one parameterized INSERT per row, numbering the rows by array index.
' On success it then calls UpdateJobInfo and WriteArrays. ReadGJJSTA sizes the array from
' GetRecordNumber, then maps each selected column back onto its member by column name. Both
' methods open and close the connection themselves only when AutoAccess is set, return 0 for
' success and an SQLite error code or 10000 otherwise, and clear _succeeded on failure.
Option Strict Off
Option Explicit On

Imports SCLib4
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database


#Region "GJJSTA structure ReadWrite"

    ''' <summary>
    ''' Inserts elements 1 through UBound of GJJSTAdata, and slot 0 is never written. An array from
    ''' ReDim x(3) therefore yields three rows with IDs 1, 2 and 3.
    ''' </summary>
    Public Function WriteGJJSTA(ByVal GJJSTAdata() As FileFormat.GJJSTAxStructure) As Integer
        Dim sqlstr As String
        Dim ix As Integer
        Dim result As Integer = 0

        If AutoAccess Then Open()
        ' The table is ensured even when there is nothing to insert, because the empty-input check
        ' comes after this call.
        CreateGjjstaTable()

        ' Nothing, or an array whose upper bound is 0 (only the unused slot), counts as success
        ' with nothing written. UpdateJobInfo and WriteArrays are not called on this path.
        If IsNothing(GJJSTAdata) OrElse (1 > UBound(GJJSTAdata)) Then
            If AutoAccess Then Close()
            Return result
        End If

        ' The column list and the @ placeholders must match in count and order, and each
        ' placeholder is bound by name in the loop. A new field needs an entry here, one in
        ' VALUES, an Add in the loop and a Case in ReadGJJSTA.
        sqlstr = "INSERT INTO GJJSTA("
        sqlstr = sqlstr & "ID,"
        sqlstr = sqlstr & "Fugo,"
        sqlstr = sqlstr & "Shape_KEI,"
        sqlstr = sqlstr & "Shape_HH,"
        sqlstr = sqlstr & "Shape_BB,"
        sqlstr = sqlstr & "Shape_TW,"
        sqlstr = sqlstr & "Shape_TF,"
        sqlstr = sqlstr & "Shape_RR,"
        sqlstr = sqlstr & "Shape_MM,"
        sqlstr = sqlstr & "JOIN_FNN,"
        sqlstr = sqlstr & "JOIN_FBN,"
        sqlstr = sqlstr & "JOIN_FBKEI,"
        sqlstr = sqlstr & "JOIN_FT1,"
        sqlstr = sqlstr & "JOIN_FT2,"
        sqlstr = sqlstr & "JOIN_FlaPN,"
        sqlstr = sqlstr & "JOIN_FlaPP,"
        sqlstr = sqlstr & "JOIN_FlaPE,"
        sqlstr = sqlstr & "JOIN_FlaPES,"
        sqlstr = sqlstr & "JOIN_FlaGN,"
        sqlstr = sqlstr & "JOIN_FlaGP,"
        sqlstr = sqlstr & "JOIN_FlaGE,"
        sqlstr = sqlstr & "JOIN_FlaGES,"
        sqlstr = sqlstr & "JOIN_FlaBH,"
        sqlstr = sqlstr & "JOIN_WNN,"
        sqlstr = sqlstr & "JOIN_WBN,"
        sqlstr = sqlstr & "JOIN_WBKei,"
        sqlstr = sqlstr & "JOIN_WP3,"
        sqlstr = sqlstr & "JOIN_WT3,"
        sqlstr = sqlstr & "JOIN_WebPN,"
        sqlstr = sqlstr & "JOIN_WebPP,"
        sqlstr = sqlstr & "JOIN_WebPE,"
        sqlstr = sqlstr & "JOIN_WebPES,"
        sqlstr = sqlstr & "JOIN_WebGN,"
        sqlstr = sqlstr & "JOIN_WebGP,"
        sqlstr = sqlstr & "JOIN_WebGE,"
        sqlstr = sqlstr & "JOIN_WebGES,"
        sqlstr = sqlstr & "JOIN_WebBH,"
        sqlstr = sqlstr & "ActiveFlag)"
        sqlstr = sqlstr & " VALUES (  "
        sqlstr = sqlstr & "@ID,"
        sqlstr = sqlstr & "@Fugo,"
        sqlstr = sqlstr & "@Shape_KEI,"
        sqlstr = sqlstr & "@Shape_HH,"
        sqlstr = sqlstr & "@Shape_BB,"
        sqlstr = sqlstr & "@Shape_TW,"
        sqlstr = sqlstr & "@Shape_TF,"
        sqlstr = sqlstr & "@Shape_RR,"
        sqlstr = sqlstr & "@Shape_MM,"
        sqlstr = sqlstr & "@JOIN_FNN,"
        sqlstr = sqlstr & "@JOIN_FBN,"
        sqlstr = sqlstr & "@JOIN_FBKEI,"
        sqlstr = sqlstr & "@JOIN_FT1,"
        sqlstr = sqlstr & "@JOIN_FT2,"
        sqlstr = sqlstr & "@JOIN_FlaPN,"
        sqlstr = sqlstr & "@JOIN_FlaPP,"
        sqlstr = sqlstr & "@JOIN_FlaPE,"
        sqlstr = sqlstr & "@JOIN_FlaPES,"
        sqlstr = sqlstr & "@JOIN_FlaGN,"
        sqlstr = sqlstr & "@JOIN_FlaGP,"
        sqlstr = sqlstr & "@JOIN_FlaGE,"
        sqlstr = sqlstr & "@JOIN_FlaGES,"
        sqlstr = sqlstr & "@JOIN_FlaBH,"
        sqlstr = sqlstr & "@JOIN_WNN,"
        sqlstr = sqlstr & "@JOIN_WBN,"
        sqlstr = sqlstr & "@JOIN_WBKei,"
        sqlstr = sqlstr & "@JOIN_WP3,"
        sqlstr = sqlstr & "@JOIN_WT3,"
        sqlstr = sqlstr & "@JOIN_WebPN,"
        sqlstr = sqlstr & "@JOIN_WebPP,"
        sqlstr = sqlstr & "@JOIN_WebPE,"
        sqlstr = sqlstr & "@JOIN_WebPES,"
        sqlstr = sqlstr & "@JOIN_WebGN,"
        sqlstr = sqlstr & "@JOIN_WebGP,"
        sqlstr = sqlstr & "@JOIN_WebGE,"
        sqlstr = sqlstr & "@JOIN_WebGES,"
        sqlstr = sqlstr & "@JOIN_WebBH,"
        sqlstr = sqlstr & "@ActiveFlag)"
        Try
            For ix = 1 To UBound(GJJSTAdata)
                ' The same shared _command is reused for every row. Without clearing, the second
                ' row's Add calls would append duplicates of every parameter name.
                _command.Parameters.Clear()

                ' The ID is the element's array index rather than a value carried in the
                ' structure. ReadGJJSTA ignores this column and places rows by read order instead.
                _command.Parameters.Add("@ID", DbType.Int16).Value = ix
                _command.Parameters.Add("@Fugo", DbType.String).Value = GJJSTAdata(ix).Fugo
                _command.Parameters.Add("@Shape_KEI", DbType.String).Value = GJJSTAdata(ix).Shape.SectionName
                _command.Parameters.Add("@Shape_HH", DbType.Double).Value = GJJSTAdata(ix).Shape.Height
                _command.Parameters.Add("@Shape_BB", DbType.Double).Value = GJJSTAdata(ix).Shape.Width
                _command.Parameters.Add("@Shape_TW", DbType.Double).Value = GJJSTAdata(ix).Shape.WebThickness
                _command.Parameters.Add("@Shape_TF", DbType.Double).Value = GJJSTAdata(ix).Shape.FlangeThickness
                _command.Parameters.Add("@Shape_RR", DbType.Double).Value = GJJSTAdata(ix).Shape.RR
                _command.Parameters.Add("@Shape_MM", DbType.Int16).Value = GJJSTAdata(ix).Shape.Count
                _command.Parameters.Add("@JOIN_FNN", DbType.Int16).Value = GJJSTAdata(ix).JOIN.FlangeBoltRows
                _command.Parameters.Add("@JOIN_FBN", DbType.Int16).Value = GJJSTAdata(ix).JOIN.FlangeBoltCount
                _command.Parameters.Add("@JOIN_FBKEI", DbType.String).Value = GJJSTAdata(ix).JOIN.FlangeBoltSection
                _command.Parameters.Add("@JOIN_FT1", DbType.Double).Value = GJJSTAdata(ix).JOIN.FlangeThickness1
                _command.Parameters.Add("@JOIN_FT2", DbType.Double).Value = GJJSTAdata(ix).JOIN.FlangeThickness2
                _command.Parameters.Add("@JOIN_FlaPN", DbType.Int16).Value = GJJSTAdata(ix).JOIN.FlangePlateCount
                _command.Parameters.Add("@JOIN_FlaPP", DbType.Double).Value = GJJSTAdata(ix).JOIN.FlangePlatePitch
                _command.Parameters.Add("@JOIN_FlaPE", DbType.Double).Value = GJJSTAdata(ix).JOIN.FlangePlateEdge
                _command.Parameters.Add("@JOIN_FlaPES", DbType.Double).Value = GJJSTAdata(ix).JOIN.FlangePlateEdgeSpacing
                _command.Parameters.Add("@JOIN_FlaGN", DbType.Int16).Value = GJJSTAdata(ix).JOIN.FlangeGussetCount
                _command.Parameters.Add("@JOIN_FlaGP", DbType.Double).Value = GJJSTAdata(ix).JOIN.FlangeGussetPitch
                _command.Parameters.Add("@JOIN_FlaGE", DbType.Double).Value = GJJSTAdata(ix).JOIN.FlangeGussetEdge
                _command.Parameters.Add("@JOIN_FlaGES", DbType.Double).Value = GJJSTAdata(ix).JOIN.FlangeGussetEdgeSpacing
                _command.Parameters.Add("@JOIN_FlaBH", DbType.Double).Value = GJJSTAdata(ix).JOIN.FlangeBoltHeight
                _command.Parameters.Add("@JOIN_WNN", DbType.Int16).Value = GJJSTAdata(ix).JOIN.WebBoltRows
                _command.Parameters.Add("@JOIN_WBN", DbType.Int16).Value = GJJSTAdata(ix).JOIN.WebBoltCount
                _command.Parameters.Add("@JOIN_WBKei", DbType.String).Value = GJJSTAdata(ix).JOIN.WebBoltSection
                _command.Parameters.Add("@JOIN_WP3", DbType.Double).Value = GJJSTAdata(ix).JOIN.WebPitch
                _command.Parameters.Add("@JOIN_WT3", DbType.Double).Value = GJJSTAdata(ix).JOIN.WebThickness
                _command.Parameters.Add("@JOIN_WebPN", DbType.Int16).Value = GJJSTAdata(ix).JOIN.WebPN
                _command.Parameters.Add("@JOIN_WebPP", DbType.Double).Value = GJJSTAdata(ix).JOIN.WebPP
                _command.Parameters.Add("@JOIN_WebPE", DbType.Double).Value = GJJSTAdata(ix).JOIN.WebPE
                _command.Parameters.Add("@JOIN_WebPES", DbType.Double).Value = GJJSTAdata(ix).JOIN.WebPES
                _command.Parameters.Add("@JOIN_WebGN", DbType.Int16).Value = GJJSTAdata(ix).JOIN.WebGN
                _command.Parameters.Add("@JOIN_WebGP", DbType.Double).Value = GJJSTAdata(ix).JOIN.WebGP
                _command.Parameters.Add("@JOIN_WebGE", DbType.Double).Value = GJJSTAdata(ix).JOIN.WebGE
                _command.Parameters.Add("@JOIN_WebGES", DbType.Double).Value = GJJSTAdata(ix).JOIN.WebGES
                _command.Parameters.Add("@JOIN_WebBH", DbType.Double).Value = GJJSTAdata(ix).JOIN.WebBH     'V26 WEB320
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = GJJSTAdata(ix).ActiveFlag

                ' The text is constant but is assigned before each execute, because _command is a
                ' shared field that the read method also reprograms.
                _command.CommandText = sqlstr
                ' ExecuteNonQuery returns the affected row count, which is 1 for a plain INSERT.
                ' That count is folded to 0 so that result means success rather than a row count.
                result = _command.ExecuteNonQuery
                If result > 0 Then
                    result = 0
                End If
            Next
        Catch ex As SQLiteException
            ' An exception leaves the loop, so elements after the failing one are not inserted.
            ' The SQLite error code becomes the return value.
            result = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' 10000 marks a failure that is not an SQLiteException, and the message is kept in
            ' _lastErrorMessage for the caller.
            result = 10000
        End Try

        If Not result = 0 Then
            ' This method only ever clears _succeeded and never sets it back to True.
            _succeeded = False
        End If

        ' The connection is released before the follow-up calls, so UpdateJobInfo and WriteArrays
        ' run after AutoAccess has closed it.
        If AutoAccess Then Close()

        ' The follow-up calls run only when every row was inserted without error.
        If result = 0 Then
            UpdateJobInfo()

            ' WriteArrays receives the inverse of the StaChangePolyCalc1 development flag: False
            ' when the flag is set, True otherwise.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 Then
                WriteArrays(False)
            Else
                WriteArrays(True)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Fills GJJSTAdata as a 1-based array with one element per GJJSTA row, in the order the SELECT
    ''' returns them. The parameter is ByRef because ReDim replaces the caller's array.
    ''' </summary>
    Public Function ReadGJJSTA(ByRef GJJSTAdata() As FileFormat.GJJSTAxStructure) As Integer
        Dim dbr As SQLiteDataReader = Nothing
        Dim sqlcmd As String
        Dim ix As Integer
        Dim rno As Integer
        Dim fno As Integer
        Dim fnm As String
        Dim result As Integer = 0

        ' Resetting to a single unused slot first means the caller gets an array with UBound 0
        ' even when the table is empty or reading stops early.
        ReDim GJJSTAdata(0)
        If AutoAccess Then Open()

        ' The row count sizes the array before any reading. An empty table returns 0, which is
        ' success rather than an error.
        rno = GetRecordNumber("GJJSTA", "")
        If rno < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If

        ReDim GJJSTAdata(rno)
        ' Each element is created up front so the Select Case can assign into its Shape and JOIN
        ' members. Any column that is NULL or absent leaves that member at the value New gave it.
        For ix = 1 To rno
            GJJSTAdata(ix) = New FileFormat.GJJSTAxStructure
        Next ix

        sqlcmd = "SELECT * FROM GJJSTA"
        Try
            _command.CommandText = sqlcmd
            dbr = _command.ExecuteReader()

            ' rno is reused here as the write index and starts at 1 to match the unused slot 0.
            rno = 1
            Do
                dbr.Read()
                If Not dbr.HasRows Then
                    Exit Do
                End If
                ' Fields are matched by column name rather than position, so the table's column
                ' order does not matter. Columns with no Case, such as ID, are ignored.
                For fno = 0 To dbr.FieldCount - 1
                    ' NULL columns are skipped instead of converted, since CStr, CDbl and CInt
                    ' cannot take a DBNull value.
                    If dbr.IsDBNull(fno) Then
                        'no action
                    Else
                        fnm = dbr.GetName(fno)
                        Select Case fnm
                            Case "Fugo"
                                GJJSTAdata(rno).Fugo = CStr(dbr.Item("Fugo"))
                            Case "Shape_KEI"
                                GJJSTAdata(rno).Shape.SectionName = CStr(dbr.Item("Shape_KEI"))
                            Case "Shape_HH"
                                GJJSTAdata(rno).Shape.Height = CDbl(dbr.Item("Shape_HH"))
                            Case "Shape_BB"
                                GJJSTAdata(rno).Shape.Width = CDbl(dbr.Item("Shape_BB"))
                            Case "Shape_TW"
                                GJJSTAdata(rno).Shape.WebThickness = CDbl(dbr.Item("Shape_TW"))
                            Case "Shape_TF"
                                GJJSTAdata(rno).Shape.FlangeThickness = CDbl(dbr.Item("Shape_TF"))
                            Case "Shape_RR"
                                GJJSTAdata(rno).Shape.RR = CDbl(dbr.Item("Shape_RR"))
                            Case "Shape_MM"
                                GJJSTAdata(rno).Shape.Count = CInt(dbr.Item("Shape_MM"))
                            Case "JOIN_FNN"
                                GJJSTAdata(rno).JOIN.FlangeBoltRows = CInt(dbr.Item("JOIN_FNN"))
                            Case "JOIN_FBN"
                                GJJSTAdata(rno).JOIN.FlangeBoltCount = CInt(dbr.Item("JOIN_FBN"))
                            Case "JOIN_FBKEI"
                                GJJSTAdata(rno).JOIN.FlangeBoltSection = CStr(dbr.Item("JOIN_FBKEI"))
                            Case "JOIN_FT1"
                                GJJSTAdata(rno).JOIN.FlangeThickness1 = CDbl(dbr.Item("JOIN_FT1"))
                            Case "JOIN_FT2"
                                GJJSTAdata(rno).JOIN.FlangeThickness2 = CDbl(dbr.Item("JOIN_FT2"))
                            Case "JOIN_FlaPN"
                                GJJSTAdata(rno).JOIN.FlangePlateCount = CInt(dbr.Item("JOIN_FlaPN"))
                            Case "JOIN_FlaPP"
                                GJJSTAdata(rno).JOIN.FlangePlatePitch = CDbl(dbr.Item("JOIN_FlaPP"))
                            Case "JOIN_FlaPE"
                                GJJSTAdata(rno).JOIN.FlangePlateEdge = CDbl(dbr.Item("JOIN_FlaPE"))
                            Case "JOIN_FlaPES"
                                GJJSTAdata(rno).JOIN.FlangePlateEdgeSpacing = CDbl(dbr.Item("JOIN_FlaPES"))
                            Case "JOIN_FlaGN"
                                GJJSTAdata(rno).JOIN.FlangeGussetCount = CInt(dbr.Item("JOIN_FlaGN"))
                            Case "JOIN_FlaGP"
                                GJJSTAdata(rno).JOIN.FlangeGussetPitch = CDbl(dbr.Item("JOIN_FlaGP"))
                            Case "JOIN_FlaGE"
                                GJJSTAdata(rno).JOIN.FlangeGussetEdge = CDbl(dbr.Item("JOIN_FlaGE"))
                            Case "JOIN_FlaGES"
                                GJJSTAdata(rno).JOIN.FlangeGussetEdgeSpacing = CDbl(dbr.Item("JOIN_FlaGES"))
                            Case "JOIN_FlaBH"
                                GJJSTAdata(rno).JOIN.FlangeBoltHeight = CDbl(dbr.Item("JOIN_FlaBH"))
                            Case "JOIN_WNN"
                                GJJSTAdata(rno).JOIN.WebBoltRows = CInt(dbr.Item("JOIN_WNN"))
                            Case "JOIN_WBN"
                                GJJSTAdata(rno).JOIN.WebBoltCount = CInt(dbr.Item("JOIN_WBN"))
                            Case "JOIN_WBKei"
                                GJJSTAdata(rno).JOIN.WebBoltSection = CStr(dbr.Item("JOIN_WBKei"))
                            Case "JOIN_WP3"
                                GJJSTAdata(rno).JOIN.WebPitch = CDbl(dbr.Item("JOIN_WP3"))
                            Case "JOIN_WT3"
                                GJJSTAdata(rno).JOIN.WebThickness = CDbl(dbr.Item("JOIN_WT3"))
                            Case "JOIN_WebPN"
                                GJJSTAdata(rno).JOIN.WebPN = CInt(dbr.Item("JOIN_WebPN"))
                            Case "JOIN_WebPP"
                                GJJSTAdata(rno).JOIN.WebPP = CDbl(dbr.Item("JOIN_WebPP"))
                            Case "JOIN_WebPE"
                                GJJSTAdata(rno).JOIN.WebPE = CDbl(dbr.Item("JOIN_WebPE"))
                            Case "JOIN_WebPES"
                                GJJSTAdata(rno).JOIN.WebPES = CDbl(dbr.Item("JOIN_WebPES"))
                            Case "JOIN_WebGN"
                                GJJSTAdata(rno).JOIN.WebGN = CInt(dbr.Item("JOIN_WebGN"))
                            Case "JOIN_WebGP"
                                GJJSTAdata(rno).JOIN.WebGP = CDbl(dbr.Item("JOIN_WebGP"))
                            Case "JOIN_WebGE"
                                GJJSTAdata(rno).JOIN.WebGE = CDbl(dbr.Item("JOIN_WebGE"))
                            Case "JOIN_WebGES"
                                GJJSTAdata(rno).JOIN.WebGES = CDbl(dbr.Item("JOIN_WebGES"))
                            Case "JOIN_WebBH"                                                                           'V26 WEB320
                                GJJSTAdata(rno).JOIN.WebBH = CDbl(dbr.Item("JOIN_WebBH"))
                            Case "ActiveFlag"
                                GJJSTAdata(rno).ActiveFlag = CInt(dbr.Item("ActiveFlag"))
                            Case Else
                                'no action
                        End Select
                    End If
                Next fno
                ' After the loop rno is one past the last filled element; for three rows it ends
                ' at 4.
                rno = rno + 1
            Loop

            ' rno below 2 means no row was filled, even though GetRecordNumber counted at least
            ' one. This is reported as failure 10000.
            If rno < 2 Then
                result = 10000
            End If

            dbr.Close()
        Catch ex As SQLiteException
            ' An SQLite failure partway through leaves the elements filled so far in place and
            ' returns the SQLite error code.
            result = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        Finally
            ' Closes the reader when an exception skipped the Close above. The IsClosed check
            ' avoids closing it a second time on the normal path.
            If dbr IsNot Nothing AndAlso Not dbr.IsClosed Then dbr.Close()
        End Try

        ' As in WriteGJJSTA, a nonzero result clears _succeeded and nothing here sets it back.
        If Not result = 0 Then
            _succeeded = False
        End If

        ' The reader is already closed by this point, so closing the connection cannot cut off an
        ' open reader.
        If AutoAccess Then Close()

        Return result
    End Function

#End Region

End Class
End Namespace
