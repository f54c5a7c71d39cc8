' Reads rows of the FCCSTA table from the SQLite database into a 1-based array of CCCSTAxStructure
' records. Each non-null column is copied by name into the matching field or nested group field.
' When AutoAccess is True the method opens the connection itself and closes it on every exit after
' that open, so callers in that mode need not manage it. For the default query, the count from
' GetRecordNumber sets the array size; any other query gets room for one record. The result is an
' integer code, and a failure also clears _succeeded.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database
    '自動アクセス用

    'フィールド情報の取得
    Public Function ReadFCCSTA(ByRef rdata() As FileFormat.CCCSTAxStructure, Optional ByVal whereinfo As String = "SELECT * FROM FCCSTA") As Integer
        Dim ra As Integer = 0           '応答情報
        Dim fugomax As Integer         '符号数
        ' The array is reset first so the caller always receives a non-Nothing array, even on the
        ' early return with no table rows; index 0 is never filled by this method.
        ReDim rdata(0)

        '自動アクセス時のデータベースオープン
        If AutoAccess = True Then
            Me.Open()
        End If

        ' Only the exact default text takes the counted path. Any other whereinfo, even one
        ' differing only in spacing, falls to Case Else and gets a single record slot.
        Select Case whereinfo
            Case "SELECT * FROM FCCSTA"
                ' GetRecordNumber is given the table name and an empty condition, and its result
                ' sets the upper bound: for example 5 counted rows gives ReDim rdata(5), with
                ' elements 1 to 5 created and element 0 left empty.
                fugomax = GetRecordNumber("FCCSTA", "")     '符号数の取得
                ' With no rows counted, the method returns 0 (success) without running the query,
                ' closing the connection first if it opened it; _succeeded is left untouched.
                If fugomax < 1 Then
                    '自動アクセス時のデータベースクローズ
                    If AutoAccess = True Then
                        Me.Close()
                    End If
                    Return 0
                End If
                ReDim rdata(fugomax)
                For i As Integer = 1 To fugomax
                    rdata(i) = New FileFormat.CCCSTAxStructure
                Next
            Case Else
                ' A custom query is given room for one record, at index 1, matching the 1-based
                ' layout of the default path.
                ReDim rdata(1)
                rdata(1) = New FileFormat.CCCSTAxStructure
        End Select

        Try
            ' da is the next array index to fill and also counts rows; it starts at 1 because
            ' index 0 is left unused.
            Dim da As Integer = 1       '連番
            Dim i As Integer            '列数
            ' whereinfo is run as the whole SQL text through _command, not as a condition appended
            ' to a fixed query, so it must be a complete statement on an open connection.
            _command.CommandText = whereinfo
            Using dtrd As SQLiteDataReader = _command.ExecuteReader
            While True
                dtrd.Read()
                ' HasRows is False only when the result set is empty; in that case the loop ends
                ' before any field is copied and da stays 1.
                If dtrd.HasRows = False Then
                    Exit While
                End If
                ' Columns are matched by the name the reader reports, so their order in the query
                ' does not matter. Columns with no matching Case are ignored, and a NULL column
                ' leaves the field as the newly created record had it.
                For i = 0 To dtrd.FieldCount - 1
                    If dtrd.IsDBNull(i) = False Then
                        Select Case dtrd.GetName(i)
                            Case "Fugo"
                                rdata(da).Fugo = dtrd("Fugo")
                            Case "KEIJYO"
                                rdata(da).KEIJYO = dtrd("KEIJYO")
                            Case "DX"
                                rdata(da).DX = dtrd("DX")
                            Case "DY"
                                rdata(da).DY = dtrd("DY")
                            Case "Type"
                                ' The database column Type is stored in TypeRC rather than in a
                                ' field of the same name.
                                rdata(da).TypeRC = dtrd("Type")
                            Case "TKIN_FKEI"
                                ' Each column prefix (TKIN, BKIN, THOOP, BHOOP, TSIN, BSIN, THABA,
                                ' BHABA) names a nested group of the record, and the suffix names
                                ' the member set inside it.
                                rdata(da).TKIN.FKEI = dtrd("TKIN_FKEI")
                            Case "TKIN_HKEI"
                                rdata(da).TKIN.HKEI = dtrd("TKIN_HKEI")
                            Case "TKIN_x1futo"
                                rdata(da).TKIN.x1futo = dtrd("TKIN_x1futo")
                            Case "TKIN_x1hoso"
                                rdata(da).TKIN.x1hoso = dtrd("TKIN_x1hoso")
                            Case "TKIN_x2futo"
                                rdata(da).TKIN.x2futo = dtrd("TKIN_x2futo")
                            Case "TKIN_x2hoso"
                                rdata(da).TKIN.x2hoso = dtrd("TKIN_x2hoso")
                            Case "TKIN_y1futo"
                                rdata(da).TKIN.y1futo = dtrd("TKIN_y1futo")
                            Case "TKIN_y1hoso"
                                rdata(da).TKIN.y1hoso = dtrd("TKIN_y1hoso")
                            Case "TKIN_y2futo"
                                rdata(da).TKIN.y2futo = dtrd("TKIN_y2futo")
                            Case "TKIN_y2hoso"
                                rdata(da).TKIN.y2hoso = dtrd("TKIN_y2hoso")
                            Case "BKIN_FKEI"
                                rdata(da).BKIN.FKEI = dtrd("BKIN_FKEI")
                            Case "BKIN_HKEI"
                                rdata(da).BKIN.HKEI = dtrd("BKIN_HKEI")
                            Case "BKIN_x1futo"
                                rdata(da).BKIN.x1futo = dtrd("BKIN_x1futo")
                            Case "BKIN_x1hoso"
                                rdata(da).BKIN.x1hoso = dtrd("BKIN_x1hoso")
                            Case "BKIN_x2futo"
                                rdata(da).BKIN.x2futo = dtrd("BKIN_x2futo")
                            Case "BKIN_x2hoso"
                                rdata(da).BKIN.x2hoso = dtrd("BKIN_x2hoso")
                            Case "BKIN_y1futo"
                                rdata(da).BKIN.y1futo = dtrd("BKIN_y1futo")
                            Case "BKIN_y1hoso"
                                rdata(da).BKIN.y1hoso = dtrd("BKIN_y1hoso")
                            Case "BKIN_y2futo"
                                rdata(da).BKIN.y2futo = dtrd("BKIN_y2futo")
                            Case "BKIN_y2hoso"
                                rdata(da).BKIN.y2hoso = dtrd("BKIN_y2hoso")
                                '梁accdb 20190813 =============================================
                            Case "THOOP_KEI"
                                rdata(da).THOOP.KEI = dtrd("THOOP_KEI")
                            Case "THOOP_XNUM"
                                rdata(da).THOOP.XNUM = dtrd("THOOP_XNUM")
                            Case "THOOP_YNUM"
                                rdata(da).THOOP.YNUM = dtrd("THOOP_YNUM")
                            Case "THOOP_TYPS"
                                rdata(da).THOOP.TYPS = dtrd("THOOP_TYPS")
                            Case "THOOP_PIT"
                                rdata(da).THOOP.PIT = dtrd("THOOP_PIT")

                            Case "BHOOP_KEI"
                                rdata(da).BHOOP.KEI = dtrd("BHOOP_KEI")
                            Case "BHOOP_XNUM"
                                rdata(da).BHOOP.XNUM = dtrd("BHOOP_XNUM")
                            Case "BHOOP_YNUM"
                                rdata(da).BHOOP.YNUM = dtrd("BHOOP_YNUM")
                            Case "BHOOP_TYPS"
                                rdata(da).BHOOP.TYPS = dtrd("BHOOP_TYPS")
                            Case "BHOOP_PIT"
                                rdata(da).BHOOP.PIT = dtrd("BHOOP_PIT")

                            Case "TSIN_FKEI"
                                rdata(da).TSIN.FKEI = dtrd("TSIN_FKEI")
                            Case "TSIN_HKEI"
                                rdata(da).TSIN.HKEI = dtrd("TSIN_HKEI")
                            Case "TSIN_xfuto"
                                rdata(da).TSIN.xfuto = dtrd("TSIN_xfuto")
                            Case "TSIN_xhoso"
                                rdata(da).TSIN.xhoso = dtrd("TSIN_xhoso")
                            Case "TSIN_yfuto"
                                rdata(da).TSIN.yfuto = dtrd("TSIN_yfuto")
                            Case "TSIN_yhoso"
                                rdata(da).TSIN.yhoso = dtrd("TSIN_yhoso")
                            Case "TSIN_Dsx"
                                rdata(da).TSIN.Dsx = dtrd("TSIN_Dsx")
                            Case "TSIN_Dsy"
                                rdata(da).TSIN.Dsy = dtrd("TSIN_Dsy")
                            Case "BSIN_FKEI"
                                rdata(da).BSIN.FKEI = dtrd("BSIN_FKEI")
                            Case "BSIN_HKEI"
                                rdata(da).BSIN.HKEI = dtrd("BSIN_HKEI")
                            Case "BSIN_xfuto"
                                rdata(da).BSIN.xfuto = dtrd("BSIN_xfuto")
                            Case "BSIN_xhoso"
                                rdata(da).BSIN.xhoso = dtrd("BSIN_xhoso")
                            Case "BSIN_yfuto"
                                rdata(da).BSIN.yfuto = dtrd("BSIN_yfuto")
                            Case "BSIN_yhoso"
                                rdata(da).BSIN.yhoso = dtrd("BSIN_yhoso")
                            Case "BSIN_Dsx"
                                rdata(da).BSIN.Dsx = dtrd("BSIN_Dsx")
                            Case "BSIN_Dsy"
                                rdata(da).BSIN.Dsy = dtrd("BSIN_Dsy")

                            Case "THABA_KEI"
                                rdata(da).THABA.KEI = dtrd("THABA_KEI")
                            Case "THABA_PIT"
                                rdata(da).THABA.PIT = dtrd("THABA_PIT")

                            Case "BHABA_KEI"
                                rdata(da).BHABA.KEI = dtrd("BHABA_KEI")
                            Case "BHABA_PIT"
                                rdata(da).BHABA.PIT = dtrd("BHABA_PIT")
                                '================================================================
                            Case "ActiveFlag"
                                rdata(da).ActiveFlag = dtrd("ActiveFlag")
                        End Select
                    End If
                Next

                ' Advance after every row, so after n rows da equals n + 1.
                da = da + 1
            End While
            ' A da below 2 means no row was copied. This is reported as 10000, the same code used
            ' for unexpected exceptions.
            If da < 2 Then
                ra = 10000
            End If
            dtrd.Close()
            End Using
        Catch se As SQLiteException
            ' SQLite failures return the provider's error code and, unlike the general handler
            ' below, do not update _lastErrorMessage.
            ra = se.ErrorCode
        Catch ex As System.Exception
            _lastErrorMessage = ex.Message
            ra = 10000
        End Try
        ' Any nonzero result clears _succeeded; a zero result leaves it as it was rather than
        ' setting it True.
        If ra <> 0 Then
            _succeeded = False
        End If

        '自動アクセス時のデータベースクローズ
        If AutoAccess = True Then
            ' This close pairs with the open at the start and also runs after a caught exception,
            ' since both handlers fall through to here.
            Me.Close()
        End If

        ' 0 means success, including an empty table on the default path; 10000 or an SQLite error
        ' code means failure.
        Return ra
    End Function


End Class
End Namespace
