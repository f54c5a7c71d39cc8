' Writes the child records of an axis property (text items, dimension items, construction tag
' blocks and the tag items of each block) into SQLite tables, and reads the drawing-table manager
' rows. Each write method builds one parameterized INSERT and then, for every row, clears and
' refills the shared _command parameters, so all methods depend on _command being connected before
' they are called. Rows are numbered 1..n as ID under the caller's PropID.
' WriteFuseJikuPropSekoTag calls WriteFuseJikuPropSekoTagItem once per block, passing the block's
' sequence number as TagID. Every method returns 0 on success, a SQLite error code, or 10000 for
' any other exception, which also stores its message in _lastErrorMessage.
Option Strict Off
Option Explicit On
Imports SCLib4
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

#Region "クラス変数"

#End Region

#Region "伏図軸プロパティ書込み"
    ''' <summary>
    ''' Inserts one FuseJikuPropText row per list element, in list order. It neither opens nor
    ''' closes the connection and starts no transaction, so rows inserted before a failure stay as
    ''' they are and the loop stops at the first exception.
    ''' </summary>
    Public Function WriteFuseJikuPropText(ByVal PropID As Integer, ByVal TextItems As List(Of FileFormat.FuseJikuPropTextxStructure)) As Integer
        Dim errValue As Integer
        Dim KeyValue As Integer

        errValue = 0
        ' A Nothing list and an empty list are both treated as success (0) and touch no table.
        If TextItems Is Nothing Then
            WriteFuseJikuPropText = 0
            Exit Function
        End If
        If TextItems.Count < 1 Then
            WriteFuseJikuPropText = 0
            Exit Function
        End If

        Dim SQLstr As String

        SQLstr = "INSERT INTO FuseJikuPropText("
        SQLstr = SQLstr & "PropID,"
        SQLstr = SQLstr & "ID,"
        SQLstr = SQLstr & "LayerID,"
        SQLstr = SQLstr & "Pos,"
        SQLstr = SQLstr & "Px,"
        SQLstr = SQLstr & "Py,"
        SQLstr = SQLstr & "Deg,"
        SQLstr = SQLstr & "MojiHeight,"
        SQLstr = SQLstr & "Txt,"
        SQLstr = SQLstr & "Scale,"
        SQLstr = SQLstr & "TagID)"
        SQLstr = SQLstr & " VALUES (  "
        SQLstr = SQLstr & "@PropID,"
        SQLstr = SQLstr & "@ID,"
        SQLstr = SQLstr & "@LayerID,"
        SQLstr = SQLstr & "@Pos,"
        SQLstr = SQLstr & "@Px,"
        SQLstr = SQLstr & "@Py,"
        SQLstr = SQLstr & "@Deg,"
        SQLstr = SQLstr & "@MojiHeight,"
        SQLstr = SQLstr & "@Txt,"
        SQLstr = SQLstr & "@Scale,"
        SQLstr = SQLstr & "@TagID)"

        Try
            KeyValue = 0
            For Each stData As FileFormat.FuseJikuPropTextxStructure In TextItems
                ' ID is the element's 1-based position in the list and restarts at 1 on every
                ' call, e.g. three items are written with IDs 1, 2 and 3 under the same PropID.
                KeyValue += 1

                ' _command is shared by every method in the class, so the previous statement's
                ' parameters must be removed before this row's are added.
                Me._command.Parameters.Clear()
                Me._command.Parameters.Add("@PropID", DbType.Int32).Value = PropID
                Me._command.Parameters.Add("@ID", DbType.Int32).Value = KeyValue
                Me._command.Parameters.Add("@LayerID", DbType.Int32).Value = stData.LayerID
                Me._command.Parameters.Add("@Pos", DbType.Int32).Value = stData.Pos
                Me._command.Parameters.Add("@Px", DbType.Double).Value = stData.Px
                Me._command.Parameters.Add("@Py", DbType.Double).Value = stData.Py
                Me._command.Parameters.Add("@Deg", DbType.Double).Value = stData.Deg
                Me._command.Parameters.Add("@MojiHeight", DbType.Double).Value = stData.MojiHeight
                Me._command.Parameters.Add("@Txt", DbType.String).Value = stData.Txt
                Me._command.Parameters.Add("@Scale", DbType.Double).Value = stData.Scale
                Me._command.Parameters.Add("@TagID", DbType.Int32).Value = stData.TagID
                Me._command.CommandText = SQLstr
                ' ExecuteNonQuery returns the number of rows affected, here normally 1.
                errValue = Me._command.ExecuteNonQuery()
                ' A positive row count is folded into 0 so that only failures produce a nonzero
                ' result.
                If errValue > 0 Then errValue = 0
            Next stData
        Catch ex As SQLiteException
            ' A SQLite failure returns the provider's error code, and _lastErrorMessage is left
            ' unchanged on this path.
            errValue = ex.ErrorCode
        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            ' 10000 is the code for any non-SQLite exception; the reason can only be read from
            ' _lastErrorMessage.
            errValue = 10000
        End Try
        WriteFuseJikuPropText = errValue

    End Function

    ''' <summary>
    ''' Inserts one FuseJikuPropSunpo row per element, with the same empty-input, numbering and
    ''' error rules as WriteFuseJikuPropText. Each row stores the line endpoints (X1,Y1)-(X2,Y2),
    ''' start and end assist flags and points, and the label's text settings.
    ''' </summary>
    Public Function WriteFuseJikuPropSunpo(ByVal PropID As Integer, ByVal SunpoItems As List(Of FileFormat.FuseJikuPropSunpoxStructure)) As Integer
        Dim errValue As Integer
        Dim KeyValue As Integer

        errValue = 0
        If SunpoItems Is Nothing Then
            WriteFuseJikuPropSunpo = 0
            Exit Function
        End If
        If SunpoItems.Count < 1 Then
            WriteFuseJikuPropSunpo = 0
            Exit Function
        End If

        Dim SQLstr As String

        SQLstr = "INSERT INTO FuseJikuPropSunpo("
        SQLstr = SQLstr & "PropID,"
        SQLstr = SQLstr & "ID,"
        SQLstr = SQLstr & "LineLayerID,"
        SQLstr = SQLstr & "MojiLayerID,"
        SQLstr = SQLstr & "LineNo,"
        SQLstr = SQLstr & "LineWidth,"
        SQLstr = SQLstr & "X1,"
        SQLstr = SQLstr & "Y1,"
        SQLstr = SQLstr & "X2,"
        SQLstr = SQLstr & "Y2,"
        SQLstr = SQLstr & "AssistSflag,"
        SQLstr = SQLstr & "AssistSx,"
        SQLstr = SQLstr & "AssistSy,"
        SQLstr = SQLstr & "AssistEflag,"
        SQLstr = SQLstr & "AssistEx,"
        SQLstr = SQLstr & "AssistEy,"
        SQLstr = SQLstr & "Pos,"
        SQLstr = SQLstr & "Offset,"
        SQLstr = SQLstr & "MojiHeight,"
        SQLstr = SQLstr & "Txt,"
        SQLstr = SQLstr & "Scale)"
        SQLstr = SQLstr & " VALUES (  "
        SQLstr = SQLstr & "@PropID,"
        SQLstr = SQLstr & "@ID,"
        SQLstr = SQLstr & "@LineLayerID,"
        SQLstr = SQLstr & "@MojiLayerID,"
        SQLstr = SQLstr & "@LineNo,"
        SQLstr = SQLstr & "@LineWidth,"
        SQLstr = SQLstr & "@X1,"
        SQLstr = SQLstr & "@Y1,"
        SQLstr = SQLstr & "@X2,"
        SQLstr = SQLstr & "@Y2,"
        SQLstr = SQLstr & "@AssistSflag,"
        SQLstr = SQLstr & "@AssistSx,"
        SQLstr = SQLstr & "@AssistSy,"
        SQLstr = SQLstr & "@AssistEflag,"
        SQLstr = SQLstr & "@AssistEx,"
        SQLstr = SQLstr & "@AssistEy,"
        SQLstr = SQLstr & "@Pos,"
        SQLstr = SQLstr & "@Offset,"
        SQLstr = SQLstr & "@MojiHeight,"
        SQLstr = SQLstr & "@Txt,"
        SQLstr = SQLstr & "@Scale)"

        Try
            KeyValue = 0
            For Each stData As FileFormat.FuseJikuPropSunpoxStructure In SunpoItems

                ' IDs restart at 1 on each call, e.g. the second element of SunpoItems is written
                ' with ID 2.
                KeyValue += 1

                ' The parameters are rebuilt for each element, so the order of the Add calls need
                ' not match the column order in SQLstr; only the names must match.
                Me._command.Parameters.Clear()
                Me._command.Parameters.Add("@PropID", DbType.Int32).Value = PropID
                Me._command.Parameters.Add("@ID", DbType.Int32).Value = KeyValue
                Me._command.Parameters.Add("@LineLayerID", DbType.Int32).Value = stData.LineLayerID
                Me._command.Parameters.Add("@MojiLayerID", DbType.Int32).Value = stData.MojiLayerID
                Me._command.Parameters.Add("@LineNo", DbType.Int32).Value = stData.LineNo
                Me._command.Parameters.Add("@LineWidth", DbType.Int32).Value = stData.LineWidth
                Me._command.Parameters.Add("@X1", DbType.Double).Value = stData.X1
                Me._command.Parameters.Add("@Y1", DbType.Double).Value = stData.Y1
                Me._command.Parameters.Add("@X2", DbType.Double).Value = stData.X2
                Me._command.Parameters.Add("@Y2", DbType.Double).Value = stData.Y2
                Me._command.Parameters.Add("@AssistSflag", DbType.Int32).Value = stData.AssistSflag
                Me._command.Parameters.Add("@AssistSx", DbType.Double).Value = stData.AssistSx
                Me._command.Parameters.Add("@AssistSy", DbType.Double).Value = stData.AssistSy
                Me._command.Parameters.Add("@AssistEflag", DbType.Int32).Value = stData.AssistEflag
                Me._command.Parameters.Add("@AssistEx", DbType.Double).Value = stData.AssistEx
                Me._command.Parameters.Add("@AssistEy", DbType.Double).Value = stData.AssistEy
                Me._command.Parameters.Add("@Pos", DbType.Int32).Value = stData.Pos
                Me._command.Parameters.Add("@Offset", DbType.Double).Value = stData.Offset
                Me._command.Parameters.Add("@MojiHeight", DbType.Double).Value = stData.MojiHeight
                Me._command.Parameters.Add("@Txt", DbType.String).Value = stData.Txt
                Me._command.Parameters.Add("@Scale", DbType.Int32).Value = stData.Scale
                Me._command.CommandText = SQLstr
                errValue = Me._command.ExecuteNonQuery()
                ' A successful insert leaves 0 here, and a later element can still raise an
                ' exception that replaces this result.
                If errValue > 0 Then errValue = 0
            Next stData
        Catch ex As SQLiteException
            errValue = ex.ErrorCode
        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            errValue = 10000
        End Try
        WriteFuseJikuPropSunpo = errValue

    End Function

    ''' <summary>
    ''' Inserts each tag block row and then its item rows. itemErrValue remembers the first nonzero
    ''' result from an item write so that a later successful item write cannot hide it.
    ''' </summary>
    Public Function WriteFuseJikuPropSekoTag(ByVal PropID As Integer, ByVal SekoTagBlocks As List(Of FileFormat.FuseJikuPropSekoTagxStructure)) As Integer
        Dim errValue As Integer
        Dim KeyValue As Integer
        Dim itemErrValue As Integer = 0

        errValue = 0
        If SekoTagBlocks Is Nothing Then
            WriteFuseJikuPropSekoTag = 0
            Exit Function
        End If
        ' An empty block list returns 0 before any block or item is written.
        If SekoTagBlocks.Count < 1 Then
            WriteFuseJikuPropSekoTag = 0
            Exit Function
        End If

        Dim SQLstr As String

        SQLstr = "INSERT INTO FuseJikuPropSekoTag("
        SQLstr = SQLstr & "PropID,"
        SQLstr = SQLstr & "ID,"
        SQLstr = SQLstr & "LayerID,"
        SQLstr = SQLstr & "Pos,"
        SQLstr = SQLstr & "X,"
        SQLstr = SQLstr & "Y,"
        SQLstr = SQLstr & "VecX,"
        SQLstr = SQLstr & "VecY,"
        SQLstr = SQLstr & "ItemNum,"
        SQLstr = SQLstr & "RecLineS,"
        SQLstr = SQLstr & "RecLineE,"
        SQLstr = SQLstr & "RecCircleS,"
        SQLstr = SQLstr & "RecCircleE,"
        SQLstr = SQLstr & "RecTextS,"
        SQLstr = SQLstr & "RecTextE,"
        SQLstr = SQLstr & "Scale)"
        SQLstr = SQLstr & " VALUES (  "
        SQLstr = SQLstr & "@PropID,"
        SQLstr = SQLstr & "@ID,"
        SQLstr = SQLstr & "@LayerID,"
        SQLstr = SQLstr & "@Pos,"
        SQLstr = SQLstr & "@X,"
        SQLstr = SQLstr & "@Y,"
        SQLstr = SQLstr & "@VecX,"
        SQLstr = SQLstr & "@VecY,"
        SQLstr = SQLstr & "@ItemNum,"
        SQLstr = SQLstr & "@RecLineS,"
        SQLstr = SQLstr & "@RecLineE,"
        SQLstr = SQLstr & "@RecCircleS,"
        SQLstr = SQLstr & "@RecCircleE,"
        SQLstr = SQLstr & "@RecTextS,"
        SQLstr = SQLstr & "@RecTextE,"
        SQLstr = SQLstr & "@Scale)"

        Try
            KeyValue = 0
            For Each stData As FileFormat.FuseJikuPropSekoTagxStructure In SekoTagBlocks
                ' KeyValue serves as both this block's ID and, below, the TagID of its items, so
                ' both writes must use the same counter value.
                KeyValue += 1

                ' Clearing is required again here because the item write of the previous block
                ' left its own five parameters on the shared _command.
                Me._command.Parameters.Clear()
                Me._command.Parameters.Add("@PropID", DbType.Int32).Value = PropID
                Me._command.Parameters.Add("@ID", DbType.Int32).Value = KeyValue
                Me._command.Parameters.Add("@LayerID", DbType.Int32).Value = stData.LayerID
                Me._command.Parameters.Add("@Pos", DbType.Int32).Value = stData.Pos
                Me._command.Parameters.Add("@X", DbType.Double).Value = stData.X
                Me._command.Parameters.Add("@Y", DbType.Double).Value = stData.Y
                Me._command.Parameters.Add("@VecX", DbType.Double).Value = stData.VecX
                Me._command.Parameters.Add("@VecY", DbType.Double).Value = stData.VecY
                Me._command.Parameters.Add("@ItemNum", DbType.Int32).Value = stData.ItemNum
                Me._command.Parameters.Add("@RecLineS", DbType.Int32).Value = stData.RecLineS
                Me._command.Parameters.Add("@RecLineE", DbType.Int32).Value = stData.RecLineE
                Me._command.Parameters.Add("@RecCircleS", DbType.Int32).Value = stData.RecCircleS
                Me._command.Parameters.Add("@RecCircleE", DbType.Int32).Value = stData.RecCircleE
                Me._command.Parameters.Add("@RecTextS", DbType.Int32).Value = stData.RecTextS
                Me._command.Parameters.Add("@RecTextE", DbType.Int32).Value = stData.RecTextE
                Me._command.Parameters.Add("@Scale", DbType.Int32).Value = stData.Scale
                Me._command.CommandText = SQLstr
                errValue = Me._command.ExecuteNonQuery()
                ' The block insert's result is overwritten by the item write that follows, so a
                ' block insert that returns without throwing never reaches the return value on its
                ' own.
                If errValue > 0 Then errValue = 0
                ' The tag's own ID (KeyValue) becomes the TagID of its items, so items link to the
                ' tag row by PropID and this sequence number. The first nonzero code from an item
                ' write is kept as the result, and it does not stop the loop.
                errValue = WriteFuseJikuPropSekoTagItem(PropID, KeyValue, stData.Item)
                ' The first failing block is recorded once; later item failures do not overwrite
                ' itemErrValue.
                If errValue <> 0 AndAlso itemErrValue = 0 Then itemErrValue = errValue
            Next stData
        Catch ex As SQLiteException
            ' An exception from either the block insert or its item writes is not caught here when
            ' it is handled inside the item method; only exceptions raised in this loop itself end
            ' it with this code.
            errValue = ex.ErrorCode
        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            errValue = 10000
        End Try
        ' When the loop ends with 0 (the last item write succeeded), an earlier item failure is
        ' returned instead; e.g. blocks 1 to 3 whose item writes return 0, 5 and 0 leave errValue
        ' 0 after the loop, and this line makes the result 5.
        If errValue = 0 Then errValue = itemErrValue
        WriteFuseJikuPropSekoTag = errValue

    End Function

    ''' <summary>
    ''' Writes the tag/value pairs of one tag block. The array is read as 1-based: element 0 is
    ''' never written, and row IDs equal the array index.
    ''' </summary>
    Public Function WriteFuseJikuPropSekoTagItem(ByVal PropID As Integer, ByVal TagID As Integer, ByVal TagItems() As FileFormat.FuseJikuPropTagItemxStructure) As Integer
        Dim errValue As Integer
        Dim KeyValue As Integer

        errValue = 0
        If TagItems Is Nothing Then
            WriteFuseJikuPropSekoTagItem = 0
            Exit Function
        End If
        ' UBound below 1 means the array holds at most element 0 (or is empty with UBound -1), so
        ' there is nothing to write and 0 is returned.
        If UBound(TagItems) < 1 Then
            WriteFuseJikuPropSekoTagItem = 0
            Exit Function
        End If

        Dim SQLstr As String

        SQLstr = "INSERT INTO FuseJikuPropTagItem("
        SQLstr = SQLstr & "PropID,"
        SQLstr = SQLstr & "TagID,"
        SQLstr = SQLstr & "ID,"
        SQLstr = SQLstr & "Tag,"
        SQLstr = SQLstr & "Value)"
        SQLstr = SQLstr & " VALUES (  "
        SQLstr = SQLstr & "@PropID,"
        SQLstr = SQLstr & "@TagID,"
        SQLstr = SQLstr & "@ID,"
        SQLstr = SQLstr & "@Tag,"
        SQLstr = SQLstr & "@Value)"

        Try
            KeyValue = 0
            ' For an array with UBound 3, elements 1, 2 and 3 are written with IDs 1, 2 and 3
            ' under the given PropID and TagID.
            For j As Integer = 1 To UBound(TagItems)
                KeyValue += 1
                Me._command.Parameters.Clear()
                Me._command.Parameters.Add("@PropID", DbType.Int32).Value = PropID
                Me._command.Parameters.Add("@TagID", DbType.Int32).Value = TagID
                Me._command.Parameters.Add("@ID", DbType.Int32).Value = KeyValue
                Me._command.Parameters.Add("@Tag", DbType.String).Value = TagItems(j).Tag
                Me._command.Parameters.Add("@Value", DbType.String).Value = TagItems(j).Value
                Me._command.CommandText = SQLstr
                errValue = Me._command.ExecuteNonQuery()
                If errValue > 0 Then errValue = 0
            Next j
        Catch ex As SQLiteException
            ' A failure here ends the loop, so the remaining pairs of this block are not written;
            ' the caller then moves on to the next block.
            errValue = ex.ErrorCode
        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            errValue = 10000
        End Try
        WriteFuseJikuPropSekoTagItem = errValue

    End Function

#End Region

#Region "作図テーブル"

    'select function--------------------------------------------------
    Public Function ReadSakuzuTableMgr(ByRef SakuzuTableMgr() As FileFormat.SakuzuTableMgrxStructure, Optional ByVal SystemFlag As Boolean = False) As Integer
        ' Fills SakuzuTableMgr as a 1-based array from the manager table and returns 0 or an error
        ' code. When the table is empty the caller gets the default set from DefaultDataSet with
        ' result 0; on a read failure it gets the same default set with a nonzero result.
        Dim errValue As Integer
        Dim c As Integer
        Dim SQLstr As String
        Dim rd As SQLite.SQLiteDataReader = Nothing
        Dim TName As String

        ' The default set is built before any database access so that every early or failing exit
        ' has something to hand back.
        Dim InitData() As FileFormat.SakuzuTableMgrxStructure = DefaultDataSet.CreateDefaultSakuzuTableMgr()
        ReDim SakuzuTableMgr(0)
        errValue = 0

        ' SystemFlag selects the system table name TblSakuzuTableMgr instead of SakuzuTableMgr.
        If SystemFlag Then
            TName = "TblSakuzuTableMgr"
        Else
            TName = "SakuzuTableMgr"
        End If

        ' With SystemFlag set, DBname is switched to BasicTool.TableFile when it is empty or does
        ' not contain ".sirSys". The switch happens before Open and is not undone afterwards.
        If SystemFlag AndAlso (DBname = "" Or Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If
        If AutoAccess Then Me.Open()

        ' The row count is taken first so the array can be sized once; a count below 1 returns the
        ' defaults without running the SELECT.
        c = GetRecordNumber(TName, "")

        If c < 1 Then
            ' The connection is closed on this early exit only if this method opened it under
            ' AutoAccess.
            If AutoAccess Then Me.Close()
            SakuzuTableMgr = InitData
            ReadSakuzuTableMgr = 0
            Exit Function
        End If
        ' Index 0 is left unused; rows go to indexes 1..c, e.g. a count of 4 gives an upper bound
        ' of 4 and rows at 1 to 4.
        ReDim SakuzuTableMgr(c)
        For i As Integer = 1 To c
            SakuzuTableMgr(i) = New FileFormat.SakuzuTableMgrxStructure
        Next i
        SQLstr = "Select * FROM " & TName
        Try
            Me._command.CommandText = SQLstr
            rd = Me._command.ExecuteReader()
            c = 0
            Do
                ' c is reused as the running row index, so the nth row read goes into element n.
                If rd.Read() = False Then Exit Do
                c += 1
                ' Columns are matched by name, so the column order does not matter, columns not
                ' listed below are ignored, and a NULL field keeps the value the fresh element
                ' already had.
                For fLp As Integer = 0 To rd.FieldCount - 1
                    If rd.IsDBNull(fLp) = False Then
                        Select Case rd.GetName(fLp)
                            Case "ID"
                                SakuzuTableMgr(c).ID = CInt(rd("ID"))
                            Case "TableVersion"
                                SakuzuTableMgr(c).TableVersion = CInt(rd("TableVersion"))
                            Case "MgrTableName"
                                SakuzuTableMgr(c).MgrTableName = CStr(rd("MgrTableName"))
                            Case "Comment"
                                SakuzuTableMgr(c).Comment = CStr(rd("Comment"))
                            Case "UseFlag"
                                SakuzuTableMgr(c).UseFlag = CStr(rd("UseFlag"))
                            Case "UseNameEstMoji"
                                SakuzuTableMgr(c).UseNameEstMoji = CStr(rd("UseNameEstMoji"))
                            Case "UseNameEstTmark"
                                SakuzuTableMgr(c).UseNameEstTmark = CStr(rd("UseNameEstTmark"))
                            Case "UseNameEstDanList"
                                SakuzuTableMgr(c).UseNameEstDanList = CStr(rd("UseNameEstDanList"))
                            Case "UseNameEstMojiList"
                                SakuzuTableMgr(c).UseNameEstMojiList = CStr(rd("UseNameEstMojiList"))
                            Case "UseNameEstKozo"
                                SakuzuTableMgr(c).UseNameEstKozo = CStr(rd("UseNameEstKozo"))
                            Case "UseNameEstSeko"
                                SakuzuTableMgr(c).UseNameEstSeko = CStr(rd("UseNameEstSeko"))
                            Case "UseNameEstSekoTag"
                                SakuzuTableMgr(c).UseNameEstSekoTag = CStr(rd("UseNameEstSekoTag"))
                            Case "UseNameEstOutDxf"
                                SakuzuTableMgr(c).UseNameEstOutDxf = CStr(rd("UseNameEstOutDxf"))
                            Case "UseNameEstOutDracad"
                                SakuzuTableMgr(c).UseNameEstOutDracad = CStr(rd("UseNameEstOutDracad"))
                            Case "UseNameEstOutJwcad"
                                SakuzuTableMgr(c).UseNameEstOutJwcad = CStr(rd("UseNameEstOutJwcad"))
                            Case "UseNameScadSakuzuTable"
                                SakuzuTableMgr(c).UseNameScadSakuzuTable = CStr(rd("UseNameScadSakuzuTable"))
                            Case "NewJobSakuzuTableName"
                                SakuzuTableMgr(c).NewJobSakuzuTableName = CStr(rd("NewJobSakuzuTableName"))
                        End Select
                    End If
                Next fLp
            Loop
            rd.Close()
            ' Reading no rows although the count was positive is reported as 10000.
            If c = 0 Then
                errValue = 10000
            Else
                errValue = 0
            End If
        Catch ex As SQLiteException
            errValue = ex.ErrorCode
        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            errValue = 10000
        Finally
            ' Closes the reader when an exception skipped the Close call in the Try block; on the
            ' normal path it is already closed and this does nothing.
            If rd IsNot Nothing AndAlso Not rd.IsClosed Then rd.Close()
        End Try
        ' On any error the partly filled array is dropped in favor of the defaults, and _succeeded
        ' is cleared; nothing here sets it back to True on success.
        If errValue <> 0 Then
            SakuzuTableMgr = InitData
            _succeeded = False
        End If
        ' The close comes after the reader is finished, so the connection is never closed while a
        ' reader is still open on it.
        If AutoAccess Then Me.Close()
        ReadSakuzuTableMgr = errValue

    End Function

#End Region

End Class
End Namespace
