' Loads every row of the CJJSTA table from the SQLite database into a caller-supplied array of
' FileFormat.CJJSTAxStructure records. It first asks GetRecordNumber how many rows there are and
' sizes the array from that count. It then runs SELECT * through the shared _command and copies
' each non-null column into the matching record field by column name. When AutoAccess is set, the
' method opens and closes the connection itself; otherwise the caller must have opened it.
' Failures are reported through the return code, _succeeded and, for non-SQLite exceptions,
' _lastErrorMessage.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    '''　工事情報（CJJSTA）読み込み
    ''' </summary>
    ''' <param name="CJJSTAdata"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadCJJSTA(ByRef CJJSTAdata() As FileFormat.CJJSTAxStructure) As Integer

        ' Result code: 0 means success or an empty table, a SQLite error code means the provider
        ' threw, and 10000 means any other exception or that no row was read.
        Dim intRet As Integer = 0

        ' Because the parameter is ByRef, the caller's array is replaced at once. An empty table
        ' therefore comes back as a one-element array (index 0 only) with a return of 0, so
        ' callers tell "no data" apart by UBound = 0, not by the return value.
        ReDim CJJSTAdata(0)

        ' With AutoAccess on, each call is self-contained: it opens the connection here and closes
        ' it on both exit paths below. With it off, the caller owns the connection's lifetime.
        If AutoAccess Then
            Me.Open()
        End If

        ' レコード数
        Dim iRecNum As Integer = Me.GetRecordNumber("CJJSTA", "")
        ' A count of zero (or a negative value) ends the read early without running the SELECT.
        ' _succeeded is left untouched on this path.
        If iRecNum < 1 Then
            If AutoAccess Then
                Me.Close()
            End If
            ' The connection is closed before this early return, so the AutoAccess open/close
            ' pairing holds on this path as well.
            Return 0
        End If

        ' データセットに格納
        ReDim CJJSTAdata(iRecNum)
        ' ReDim uses an upper bound, so a count of 3 gives indices 0..3. Records are 1-based in
        ' slots 1..3, and slot 0 is not filled by this loop. Each used slot gets a fresh instance,
        ' so any column that is NULL or absent keeps that instance's default value.
        For i As Integer = 1 To iRecNum
            CJJSTAdata(i) = New FileFormat.CJJSTAxStructure
        Next

        ' All columns are fetched, and the loop below picks them out by name. Column order in the
        ' table therefore does not matter, and extra columns are simply skipped.
        Dim sqlstr As String = "SELECT * FROM CJJSTA"
        ' Declared outside the Try so the Finally block can still see and close the reader when an
        ' exception is thrown part-way through.
        Dim r As SQLiteDataReader = Nothing
        Try

            ' Reuses the class-level command object, which must already be bound to the open
            ' connection (by Open when AutoAccess is set).
            _command.CommandText = sqlstr
            r = _command.ExecuteReader()

            ' iRecNum is reused as a 1-based write cursor into the array. The array was sized from
            ' the earlier count, so the SELECT must not yield more rows than GetRecordNumber
            ' reported. A row past that bound raises an index exception, which the general Catch
            ' turns into code 10000.
            iRecNum = 1
            Do
                ' The Boolean returned by Read is not kept. The only explicit exit test in this
                ' loop is the HasRows check that follows.
                r.Read()
                If Not r.HasRows Then Exit Do
                ' Columns are visited by position, but each value is fetched again by name through
                ' r.Item. The Select Case only decides which record field receives it.
                For i As Integer = 0 To r.FieldCount - 1
                    ' NULL columns are skipped rather than assigned, so the record keeps the
                    ' default set when it was created.
                    If Not r.IsDBNull(i) Then
                        ' There is no Case Else, so a column whose name matches none of the cases
                        ' is ignored silently. A new table column needs a new Case here to be
                        ' loaded.
                        Select Case r.GetName(i)
                            Case "Fugo"
                                ' r.Item returns Object, and the assignment relies on implicit
                                ' conversion to the field's type. A value that cannot convert
                                ' throws, which is caught below as a general exception with code
                                ' 10000.
                                CJJSTAdata(iRecNum).Fugo = r.Item("Fugo")
                            Case "PAT"
                                CJJSTAdata(iRecNum).PAT = r.Item("PAT")

                            ' Column names follow a prefix_field pattern. The part before the
                            ' underscore picks the nested member and the rest picks its field. For
                            ' example, "Xshape_KEI" goes to XShape.KEI; note the lowercase "shape"
                            ' in the column name against the member name XShape.
                            Case "Xshape_KEI"
                                CJJSTAdata(iRecNum).XShape.KEI = r.Item("Xshape_KEI")
                            Case "Xshape_HH"
                                CJJSTAdata(iRecNum).XShape.HH = r.Item("Xshape_HH")
                            Case "Xshape_BB"
                                CJJSTAdata(iRecNum).XShape.BB = r.Item("Xshape_BB")
                            Case "Xshape_TW"
                                CJJSTAdata(iRecNum).XShape.TW = r.Item("Xshape_TW")
                            Case "Xshape_TF"
                                CJJSTAdata(iRecNum).XShape.TF = r.Item("Xshape_TF")
                            Case "Xshape_RR"
                                CJJSTAdata(iRecNum).XShape.RR = r.Item("Xshape_RR")
                            Case "Xshape_MM"
                                CJJSTAdata(iRecNum).XShape.MM = r.Item("Xshape_MM")

                            ' Same field set as the Xshape block, written into YShape instead. The
                            ' two blocks must be kept in step when a field is added.
                            Case "Yshape_KEI"
                                CJJSTAdata(iRecNum).YShape.KEI = r.Item("Yshape_KEI")
                            Case "Yshape_HH"
                                CJJSTAdata(iRecNum).YShape.HH = r.Item("Yshape_HH")
                            Case "Yshape_BB"
                                CJJSTAdata(iRecNum).YShape.BB = r.Item("Yshape_BB")
                            Case "Yshape_TW"
                                CJJSTAdata(iRecNum).YShape.TW = r.Item("Yshape_TW")
                            Case "Yshape_TF"
                                CJJSTAdata(iRecNum).YShape.TF = r.Item("Yshape_TF")
                            Case "Yshape_RR"
                                CJJSTAdata(iRecNum).YShape.RR = r.Item("Yshape_RR")
                            Case "Yshape_MM"
                                CJJSTAdata(iRecNum).YShape.MM = r.Item("Yshape_MM")

                            ' The XJOIN block maps every XJOIN_ column onto the XJOIN member's
                            ' field of the same suffix, e.g. "XJOIN_W1BKei" to XJOIN.W1BKei.
                            ' Suffix spelling and case must match the member names exactly.
                            Case "XJOIN_FNN"
                                CJJSTAdata(iRecNum).XJOIN.FNN = r.Item("XJOIN_FNN")
                            Case "XJOIN_FBN"
                                CJJSTAdata(iRecNum).XJOIN.FBN = r.Item("XJOIN_FBN")
                            Case "XJOIN_FBKEI"
                                CJJSTAdata(iRecNum).XJOIN.FBKEI = r.Item("XJOIN_FBKEI")
                            Case "XJOIN_FT1"
                                CJJSTAdata(iRecNum).XJOIN.FT1 = r.Item("XJOIN_FT1")
                            Case "XJOIN_FT2"
                                CJJSTAdata(iRecNum).XJOIN.FT2 = r.Item("XJOIN_FT2")
                            Case "XJOIN_FlaPN"
                                CJJSTAdata(iRecNum).XJOIN.FlaPN = r.Item("XJOIN_FlaPN")
                            Case "XJOIN_FlaPP"
                                CJJSTAdata(iRecNum).XJOIN.FlaPP = r.Item("XJOIN_FlaPP")
                            Case "XJOIN_FlaPE"
                                CJJSTAdata(iRecNum).XJOIN.FlaPE = r.Item("XJOIN_FlaPE")
                            Case "XJOIN_FlaPES"
                                CJJSTAdata(iRecNum).XJOIN.FlaPES = r.Item("XJOIN_FlaPES")
                            Case "XJOIN_FlaGN"
                                CJJSTAdata(iRecNum).XJOIN.FlaGN = r.Item("XJOIN_FlaGN")
                            Case "XJOIN_FlaGP"
                                CJJSTAdata(iRecNum).XJOIN.FlaGP = r.Item("XJOIN_FlaGP")
                            Case "XJOIN_FlaGE"
                                CJJSTAdata(iRecNum).XJOIN.FlaGE = r.Item("XJOIN_FlaGE")
                            Case "XJOIN_FlaGES"
                                CJJSTAdata(iRecNum).XJOIN.FlaGES = r.Item("XJOIN_FlaGES")
                            Case "XJOIN_FlaBH"
                                CJJSTAdata(iRecNum).XJOIN.FlaBH = r.Item("XJOIN_FlaBH")
                            Case "XJOIN_W1N"
                                CJJSTAdata(iRecNum).XJOIN.W1N = r.Item("XJOIN_W1N")
                            Case "XJOIN_W1H3"
                                CJJSTAdata(iRecNum).XJOIN.W1H3 = r.Item("XJOIN_W1H3")
                            Case "XJOIN_W1BN"
                                CJJSTAdata(iRecNum).XJOIN.W1BN = r.Item("XJOIN_W1BN")
                            Case "XJOIN_W1BKei"
                                CJJSTAdata(iRecNum).XJOIN.W1BKei = r.Item("XJOIN_W1BKei")
                            Case "XJOIN_W1P3"
                                CJJSTAdata(iRecNum).XJOIN.W1P3 = r.Item("XJOIN_W1P3")
                            Case "XJOIN_W1T3"
                                CJJSTAdata(iRecNum).XJOIN.W1T3 = r.Item("XJOIN_W1T3")
                            Case "XJOIN_Web1PN"
                                CJJSTAdata(iRecNum).XJOIN.Web1PN = r.Item("XJOIN_Web1PN")
                            Case "XJOIN_Web1PP"
                                CJJSTAdata(iRecNum).XJOIN.Web1PP = r.Item("XJOIN_Web1PP")
                            Case "XJOIN_Web1PE"
                                CJJSTAdata(iRecNum).XJOIN.Web1PE = r.Item("XJOIN_Web1PE")
                            Case "XJOIN_Web1PES"
                                CJJSTAdata(iRecNum).XJOIN.Web1PES = r.Item("XJOIN_Web1PES")
                            Case "XJOIN_Web1GN"
                                CJJSTAdata(iRecNum).XJOIN.Web1GN = r.Item("XJOIN_Web1GN")
                            Case "XJOIN_Web1GP"
                                CJJSTAdata(iRecNum).XJOIN.Web1GP = r.Item("XJOIN_Web1GP")
                            Case "XJOIN_Web1GE"
                                CJJSTAdata(iRecNum).XJOIN.Web1GE = r.Item("XJOIN_Web1GE")
                            Case "XJOIN_Web1GES"
                                CJJSTAdata(iRecNum).XJOIN.Web1GES = r.Item("XJOIN_Web1GES")
                            Case "XJOIN_Web1BH"
                                CJJSTAdata(iRecNum).XJOIN.Web1BH = r.Item("XJOIN_Web1BH")
                            Case "XJOIN_W2N"
                                CJJSTAdata(iRecNum).XJOIN.W2N = r.Item("XJOIN_W2N")
                            Case "XJOIN_W2H4"
                                CJJSTAdata(iRecNum).XJOIN.W2H4 = r.Item("XJOIN_W2H4")
                            Case "XJOIN_W2BN"
                                CJJSTAdata(iRecNum).XJOIN.W2BN = r.Item("XJOIN_W2BN")
                            Case "XJOIN_W2BKei"
                                CJJSTAdata(iRecNum).XJOIN.W2BKei = r.Item("XJOIN_W2BKei")
                            Case "XJOIN_W2P4"
                                CJJSTAdata(iRecNum).XJOIN.W2P4 = r.Item("XJOIN_W2P4")
                            Case "XJOIN_W2T4"
                                CJJSTAdata(iRecNum).XJOIN.W2T4 = r.Item("XJOIN_W2T4")
                            Case "XJOIN_W2T5"
                                CJJSTAdata(iRecNum).XJOIN.W2T5 = r.Item("XJOIN_W2T5")
                            Case "XJOIN_Web2PN"
                                CJJSTAdata(iRecNum).XJOIN.Web2PN = r.Item("XJOIN_Web2PN")
                            Case "XJOIN_Web2PP"
                                CJJSTAdata(iRecNum).XJOIN.Web2PP = r.Item("XJOIN_Web2PP")
                            Case "XJOIN_Web2PE"
                                CJJSTAdata(iRecNum).XJOIN.Web2PE = r.Item("XJOIN_Web2PE")
                            Case "XJOIN_Web2PES"
                                CJJSTAdata(iRecNum).XJOIN.Web2PES = r.Item("XJOIN_Web2PES")
                            Case "XJOIN_Web2GN"
                                CJJSTAdata(iRecNum).XJOIN.Web2GN = r.Item("XJOIN_Web2GN")
                            Case "XJOIN_Web2GP"
                                CJJSTAdata(iRecNum).XJOIN.Web2GP = r.Item("XJOIN_Web2GP")
                            Case "XJOIN_Web2GE"
                                CJJSTAdata(iRecNum).XJOIN.Web2GE = r.Item("XJOIN_Web2GE")
                            Case "XJOIN_Web2GES"
                                CJJSTAdata(iRecNum).XJOIN.Web2GES = r.Item("XJOIN_Web2GES")
                            Case "XJOIN_Web2BH"
                                CJJSTAdata(iRecNum).XJOIN.Web2BH = r.Item("XJOIN_Web2BH")

                            ' The YJOIN cases mirror the XJOIN block one-for-one with the YJOIN_
                            ' prefix. A field added to one join block needs the matching case in
                            ' the other.
                            Case "YJOIN_FNN"
                                CJJSTAdata(iRecNum).YJOIN.FNN = r.Item("YJOIN_FNN")
                            Case "YJOIN_FBN"
                                CJJSTAdata(iRecNum).YJOIN.FBN = r.Item("YJOIN_FBN")
                            Case "YJOIN_FBKEI"
                                CJJSTAdata(iRecNum).YJOIN.FBKEI = r.Item("YJOIN_FBKEI")
                            Case "YJOIN_FT1"
                                CJJSTAdata(iRecNum).YJOIN.FT1 = r.Item("YJOIN_FT1")
                            Case "YJOIN_FT2"
                                CJJSTAdata(iRecNum).YJOIN.FT2 = r.Item("YJOIN_FT2")
                            Case "YJOIN_FlaPN"
                                CJJSTAdata(iRecNum).YJOIN.FlaPN = r.Item("YJOIN_FlaPN")
                            Case "YJOIN_FlaPP"
                                CJJSTAdata(iRecNum).YJOIN.FlaPP = r.Item("YJOIN_FlaPP")
                            Case "YJOIN_FlaPE"
                                CJJSTAdata(iRecNum).YJOIN.FlaPE = r.Item("YJOIN_FlaPE")
                            Case "YJOIN_FlaPES"
                                CJJSTAdata(iRecNum).YJOIN.FlaPES = r.Item("YJOIN_FlaPES")
                            Case "YJOIN_FlaGN"
                                CJJSTAdata(iRecNum).YJOIN.FlaGN = r.Item("YJOIN_FlaGN")
                            Case "YJOIN_FlaGP"
                                CJJSTAdata(iRecNum).YJOIN.FlaGP = r.Item("YJOIN_FlaGP")
                            Case "YJOIN_FlaGE"
                                CJJSTAdata(iRecNum).YJOIN.FlaGE = r.Item("YJOIN_FlaGE")
                            Case "YJOIN_FlaGES"
                                CJJSTAdata(iRecNum).YJOIN.FlaGES = r.Item("YJOIN_FlaGES")
                            Case "YJOIN_FlaBH"
                                CJJSTAdata(iRecNum).YJOIN.FlaBH = r.Item("YJOIN_FlaBH")
                            Case "YJOIN_W1N"
                                CJJSTAdata(iRecNum).YJOIN.W1N = r.Item("YJOIN_W1N")
                            Case "YJOIN_W1H3"
                                CJJSTAdata(iRecNum).YJOIN.W1H3 = r.Item("YJOIN_W1H3")
                            Case "YJOIN_W1BN"
                                CJJSTAdata(iRecNum).YJOIN.W1BN = r.Item("YJOIN_W1BN")
                            Case "YJOIN_W1BKei"
                                CJJSTAdata(iRecNum).YJOIN.W1BKei = r.Item("YJOIN_W1BKei")
                            Case "YJOIN_W1P3"
                                CJJSTAdata(iRecNum).YJOIN.W1P3 = r.Item("YJOIN_W1P3")
                            Case "YJOIN_W1T3"
                                CJJSTAdata(iRecNum).YJOIN.W1T3 = r.Item("YJOIN_W1T3")
                            Case "YJOIN_Web1PN"
                                CJJSTAdata(iRecNum).YJOIN.Web1PN = r.Item("YJOIN_Web1PN")
                            Case "YJOIN_Web1PP"
                                CJJSTAdata(iRecNum).YJOIN.Web1PP = r.Item("YJOIN_Web1PP")
                            Case "YJOIN_Web1PE"
                                CJJSTAdata(iRecNum).YJOIN.Web1PE = r.Item("YJOIN_Web1PE")
                            Case "YJOIN_Web1PES"
                                CJJSTAdata(iRecNum).YJOIN.Web1PES = r.Item("YJOIN_Web1PES")
                            Case "YJOIN_Web1GN"
                                CJJSTAdata(iRecNum).YJOIN.Web1GN = r.Item("YJOIN_Web1GN")
                            Case "YJOIN_Web1GP"
                                CJJSTAdata(iRecNum).YJOIN.Web1GP = r.Item("YJOIN_Web1GP")
                            Case "YJOIN_Web1GE"
                                CJJSTAdata(iRecNum).YJOIN.Web1GE = r.Item("YJOIN_Web1GE")
                            Case "YJOIN_Web1GES"
                                CJJSTAdata(iRecNum).YJOIN.Web1GES = r.Item("YJOIN_Web1GES")
                            Case "YJOIN_Web1BH"
                                CJJSTAdata(iRecNum).YJOIN.Web1BH = r.Item("YJOIN_Web1BH")
                            Case "YJOIN_W2N"
                                CJJSTAdata(iRecNum).YJOIN.W2N = r.Item("YJOIN_W2N")
                            Case "YJOIN_W2H4"
                                CJJSTAdata(iRecNum).YJOIN.W2H4 = r.Item("YJOIN_W2H4")
                            Case "YJOIN_W2BN"
                                CJJSTAdata(iRecNum).YJOIN.W2BN = r.Item("YJOIN_W2BN")
                            Case "YJOIN_W2BKei"
                                CJJSTAdata(iRecNum).YJOIN.W2BKei = r.Item("YJOIN_W2BKei")
                            Case "YJOIN_W2P4"
                                CJJSTAdata(iRecNum).YJOIN.W2P4 = r.Item("YJOIN_W2P4")
                            Case "YJOIN_W2T4"
                                CJJSTAdata(iRecNum).YJOIN.W2T4 = r.Item("YJOIN_W2T4")
                            Case "YJOIN_W2T5"
                                CJJSTAdata(iRecNum).YJOIN.W2T5 = r.Item("YJOIN_W2T5")
                            Case "YJOIN_Web2PN"
                                CJJSTAdata(iRecNum).YJOIN.Web2PN = r.Item("YJOIN_Web2PN")
                            Case "YJOIN_Web2PP"
                                CJJSTAdata(iRecNum).YJOIN.Web2PP = r.Item("YJOIN_Web2PP")
                            Case "YJOIN_Web2PE"
                                CJJSTAdata(iRecNum).YJOIN.Web2PE = r.Item("YJOIN_Web2PE")
                            Case "YJOIN_Web2PES"
                                CJJSTAdata(iRecNum).YJOIN.Web2PES = r.Item("YJOIN_Web2PES")
                            Case "YJOIN_Web2GN"
                                CJJSTAdata(iRecNum).YJOIN.Web2GN = r.Item("YJOIN_Web2GN")
                            Case "YJOIN_Web2GP"
                                CJJSTAdata(iRecNum).YJOIN.Web2GP = r.Item("YJOIN_Web2GP")
                            Case "YJOIN_Web2GE"
                                CJJSTAdata(iRecNum).YJOIN.Web2GE = r.Item("YJOIN_Web2GE")
                            Case "YJOIN_Web2GES"
                                CJJSTAdata(iRecNum).YJOIN.Web2GES = r.Item("YJOIN_Web2GES")
                            Case "YJOIN_Web2BH"
                                CJJSTAdata(iRecNum).YJOIN.Web2BH = r.Item("YJOIN_Web2BH")

                            ' ActiveFlag is the only top-level field besides Fugo and PAT. It is
                            ' loaded the same way, so a NULL leaves the default from the new
                            ' instance.
                            Case "ActiveFlag"
                                CJJSTAdata(iRecNum).ActiveFlag = r.Item("ActiveFlag")

                        End Select
                    End If
                Next
                ' The cursor advances once per row, so after n rows iRecNum equals n + 1. For
                ' example, two rows read leave it at 3.
                iRecNum += 1
            Loop

            ' A value below 2 means the loop stored no row even though the count was at least 1.
            ' That case is reported as 10000, the same code used for general exceptions.
            If iRecNum < 2 Then
                intRet = 10000
            End If

            ' The reader is closed on the normal path before leaving the Try. On an exception, the
            ' Finally block below performs the close instead.
            r.Close()

        Catch ex1 As System.Data.SQLite.SQLiteException
            ' SQLite failures return the provider's error code as the method result.
            ' _lastErrorMessage is not updated on this path, unlike the general Catch.
            intRet = ex1.ErrorCode
        Catch ex2 As System.Exception
            ' Any other failure, such as a cast or index exception while filling records, keeps
            ' its message for the caller and maps to the fixed code 10000. Rows already copied
            ' stay in the array.
            _lastErrorMessage = ex2.Message
            intRet = 10000
        Finally
            ' Guarded so a reader already closed above is not closed twice, and a reader never
            ' created (ExecuteReader threw) is skipped.
            If r IsNot Nothing AndAlso Not r.IsClosed Then r.Close()
        End Try

        ' _succeeded is only ever set to False here, never back to True. It therefore acts as a
        ' sticky failure flag across calls until something outside this method resets it.
        If intRet <> 0 Then
            _succeeded = False
        End If

        ' 開いたDB接続を閉じる
        If AutoAccess Then
            ' This close runs whatever the outcome inside the Try, keeping the open from the start
            ' of the method balanced when AutoAccess is on.
            Me.Close()
        End If

        ' The array passed by reference holds the data. The return value only reports status, so 0
        ' with UBound = 0 means an empty table.
        Return intRet
    End Function

End Class
End Namespace
