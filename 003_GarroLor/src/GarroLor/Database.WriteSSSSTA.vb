Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Builds the WWWSTA table if it is absent. When the create statement reports a negative count,
    ''' it also empties either the table or only the rows of one KIND. It returns True unless an
    ''' exception is raised; the exception itself is dropped and only False comes back. kind
    ''' defaults to an empty string, which selects the ClearTable branch below.
    ''' </summary>
    Private Function CreateWwwstaTable(Optional ByVal kind As String = "") As Boolean
        Dim strSQL As String

        ' The return value is set through the function name up front, so every path that does not
        ' reach the Catch keeps True.
        CreateWwwstaTable = True

        'WWWSTA
        strSQL = "CREATE TABLE  IF NOT EXISTS WWWSTA( "
        strSQL = strSQL & "ID INTEGER(4),"         '0001-9999
        strSQL = strSQL & "Fugo TEXT(32) ,"
        strSQL = strSQL & "KIND TEXT(3) ,"
        strSQL = strSQL & "OIB TEXT(1) ,"
        strSQL = strSQL & "ATU REAL ,"
        strSQL = strSQL & "JYU REAL ,"
        strSQL = strSQL & "HTyp TEXT(1) ,"        '断面形状、矩形:R、台形:T
        strSQL = strSQL & "TOTEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "TOTEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "TOTEK_PIT REAL ,"           '径間長、（進行方向と同じ場合に使用）
        strSQL = strSQL & "YOTEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と逆の場合に使用）
        strSQL = strSQL & "YOTEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "YOTEK_PIT REAL ,"           '径間長、（進行方向と逆の場合に使用）
        strSQL = strSQL & "TITEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "TITEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "TITEK_PIT REAL ,"           '径間長、（進行方向と同じ場合に使用）
        strSQL = strSQL & "YITEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と逆の場合に使用）
        strSQL = strSQL & "YITEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "YITEK_PIT REAL ,"           '径間長、（進行方向と逆の場合に使用）
        strSQL = strSQL & "OpenTTEK_NUM INTEGER(3) ,"       '未使用
        strSQL = strSQL & "OpenTTEK_KEI TEXT(3) ,"       '未使用
        strSQL = strSQL & "OpenYTEK_NUM INTEGER(3) ,"       '未使用
        strSQL = strSQL & "OpenYTEK_KEI TEXT(3) ,"       '未使用
        strSQL = strSQL & "OpenNTEK_NUM INTEGER(3) ,"       '未使用
        strSQL = strSQL & "OpenNTEK_KEI TEXT(3) ,"       '未使用
        strSQL = strSQL & "ActiveFlag INTEGER(1) ,"  '最新暫定フラグ　0:旧データ　1:最新データ
        strSQL = strSQL & "SYU TEXT(1) ,"        '種類 
        strSQL = strSQL & "T1OTEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T1OTEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T1OTEK_PIT REAL ,"           '径間長、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T2OTEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T2OTEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T2OTEK_PIT REAL ,"           '径間長、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T3OTEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T3OTEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T3OTEK_PIT REAL ,"           '径間長、（進行方向と同じ場合に使用）
        strSQL = strSQL & "Y1OTEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と逆の場合に使用）
        strSQL = strSQL & "Y1OTEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "Y1OTEK_PIT REAL ,"           '径間長、（進行方向と逆の場合に使用）
        strSQL = strSQL & "Y2OTEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と逆の場合に使用）
        strSQL = strSQL & "Y2OTEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "Y2OTEK_PIT REAL ,"           '径間長、（進行方向と逆の場合に使用）
        strSQL = strSQL & "Y3OTEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と逆の場合に使用）
        strSQL = strSQL & "Y3OTEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "Y3OTEK_PIT REAL ,"           '径間長、（進行方向と逆の場合に使用）
        strSQL = strSQL & "T1ITEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T1ITEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T1ITEK_PIT REAL ,"           '径間長、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T2ITEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T2ITEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T2ITEK_PIT REAL ,"           '径間長、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T3ITEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T3ITEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "T3ITEK_PIT REAL ,"           '径間長、（進行方向と同じ場合に使用）
        strSQL = strSQL & "Y1ITEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と逆の場合に使用）
        strSQL = strSQL & "Y1ITEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "Y1ITEK_PIT REAL ,"           '径間長、（進行方向と逆の場合に使用）
        strSQL = strSQL & "Y2ITEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と逆の場合に使用）
        strSQL = strSQL & "Y2ITEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "Y2ITEK_PIT REAL ,"           '径間長、（進行方向と逆の場合に使用）
        strSQL = strSQL & "Y3ITEK_KEI1 TEXT(3) ,"        '径間数、（進行方向と逆の場合に使用）
        strSQL = strSQL & "Y3ITEK_KEI2 TEXT(3) ,"        '径間数、（進行方向と同じ場合に使用）
        strSQL = strSQL & "Y3ITEK_PIT REAL ,"           '径間長、（進行方向と逆の場合に使用）
        ' ID alone need not be unique, because the composite key lets the same ID appear once per
        ' KIND. A second row with an equal (ID, KIND) pair is rejected by SQLite.
        strSQL = strSQL & "Primary Key(ID,KIND))"
        Try
            _command.CommandText = strSQL
            ' The clearing runs only when ExecuteNonQuery gives a value below zero. With zero or
            ' more, existing rows stay as they are.
            If _command.ExecuteNonQuery() < 0 Then
                If kind = "" Then
                    ClearTable("")
                Else
                    ' Single quotes in kind are doubled so the value stays one SQL string literal;
                    ' for example, kind A'B becomes KIND = 'A''B'. Only rows with exactly that
                    ' KIND are passed to DeleteRows.
                    Dim strWhere As String = " KIND = '" & kind.Replace("'", "''") & "'"
                    DeleteRows("", strWhere)
                End If
            End If
        Catch ex As Exception
            ' Any failure from the CREATE, ClearTable or DeleteRows ends here, and no error
            ' message is stored.
            CreateWwwstaTable = False
        End Try

    End Function
#Region "SSSSTA作成"


    ''' <summary>
    ''' Saves one SSSSTA row per element of wdata from index 1 upward. It returns 0 on success,
    ''' &amp;H2710 (10000) when the final insert reports no row or a non-SQLite exception occurs, or
    ''' the SQLite error code. Only after a 0 status does it go on to UpdateJobInfo and WriteArrays.
    ''' </summary>
    Public Function WriteSSSSTA(ByVal wdata() As FileFormat.SSSSTAxStructure) As Integer
        Dim strSQL As String

        ' 0 is the result for the empty case below, where nothing is inserted.
        WriteSSSSTA = 0

        ' When AutoAccess is off, the connection and _command must already be ready before this
        ' call.
        If AutoAccess Then Open()

        ' EnsureTable is called before the empty check, so it runs even when wdata holds no rows.
        EnsureTable()               'ｲﾝｽﾄﾗｸｼｮﾝ作成

        ' wdata is read as 1-based, so an array holding only index 0 counts as empty. The method
        ' then returns 0 without calling UpdateJobInfo or WriteArrays.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            Exit Function
        End If

        'SQL文の作成
        strSQL = "INSERT INTO SSSSTA("
        ' Columns and VALUES placeholders are paired by position, 51 of each, and each placeholder
        ' is paired by name with a binding in the loop. A new column needs a change in all three
        ' places.
        strSQL = strSQL & "ID,"
        strSQL = strSQL & "Fugo,"
        strSQL = strSQL & "SYU,"
        strSQL = strSQL & "ATU,"
        strSQL = strSQL & "JYU,"
        strSQL = strSQL & "HTyp,"
        strSQL = strSQL & "HOKO,"
        strSQL = strSQL & "MEUTEK_KEI1,"
        strSQL = strSQL & "MEUTEK_KEI2,"
        strSQL = strSQL & "MEUTEK_PIT,"
        strSQL = strSQL & "MEDTEK_KEI1,"
        strSQL = strSQL & "MEDTEK_KEI2,"
        strSQL = strSQL & "MEDTEK_PIT,"
        strSQL = strSQL & "MCUTEK_KEI1,"
        strSQL = strSQL & "MCUTEK_KEI2,"
        strSQL = strSQL & "MCUTEK_PIT,"
        strSQL = strSQL & "MCDTEK_KEI1,"
        strSQL = strSQL & "MCDTEK_KEI2,"
        strSQL = strSQL & "MCDTEK_PIT,"
        strSQL = strSQL & "MAXUTEK_KEI1,"
        strSQL = strSQL & "MAXUTEK_KEI2,"
        strSQL = strSQL & "MAXUTEK_PIT,"
        strSQL = strSQL & "MAXDTEK_KEI1,"
        strSQL = strSQL & "MAXDTEK_KEI2,"
        strSQL = strSQL & "MAXDTEK_PIT,"
        strSQL = strSQL & "SEUTEK_KEI1,"
        strSQL = strSQL & "SEUTEK_KEI2,"
        strSQL = strSQL & "SEUTEK_PIT,"
        strSQL = strSQL & "SEDTEK_KEI1,"
        strSQL = strSQL & "SEDTEK_KEI2,"
        strSQL = strSQL & "SEDTEK_PIT,"
        strSQL = strSQL & "SCUTEK_KEI1,"
        strSQL = strSQL & "SCUTEK_KEI2,"
        strSQL = strSQL & "SCUTEK_PIT,"
        strSQL = strSQL & "SCDTEK_KEI1,"
        strSQL = strSQL & "SCDTEK_KEI2,"
        strSQL = strSQL & "SCDTEK_PIT,"
        strSQL = strSQL & "SAYUTEK_KEI1,"
        strSQL = strSQL & "SAYUTEK_KEI2,"
        strSQL = strSQL & "SAYUTEK_PIT,"
        strSQL = strSQL & "SAYDTEK_KEI1,"
        strSQL = strSQL & "SAYDTEK_KEI2,"
        strSQL = strSQL & "SAYDTEK_PIT,"
        strSQL = strSQL & "HN1ATU,"
        strSQL = strSQL & "HN1LNG,"
        strSQL = strSQL & "HN2ATU,"
        strSQL = strSQL & "HN2LNG,"
        strSQL = strSQL & "ActiveFlag,"
        strSQL = strSQL & "DeckDepth,"
        strSQL = strSQL & "DeckPit,"
        strSQL = strSQL & "DeckWay)"
        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@ID,"
        strSQL = strSQL & "@Fugo,"
        strSQL = strSQL & "@SYU,"
        strSQL = strSQL & "@ATU,"
        strSQL = strSQL & "@JYU,"
        strSQL = strSQL & "@HTyp,"
        strSQL = strSQL & "@HOKO,"
        strSQL = strSQL & "@MEUTEK_KEI1,"
        strSQL = strSQL & "@MEUTEK_KEI2,"
        strSQL = strSQL & "@MEUTEK_PIT,"
        strSQL = strSQL & "@MEDTEK_KEI1,"
        strSQL = strSQL & "@MEDTEK_KEI2,"
        strSQL = strSQL & "@MEDTEK_PIT,"
        strSQL = strSQL & "@MCUTEK_KEI1,"
        strSQL = strSQL & "@MCUTEK_KEI2,"
        strSQL = strSQL & "@MCUTEK_PIT,"
        strSQL = strSQL & "@MCDTEK_KEI1,"
        strSQL = strSQL & "@MCDTEK_KEI2,"
        strSQL = strSQL & "@MCDTEK_PIT,"
        strSQL = strSQL & "@MAXUTEK_KEI1,"
        strSQL = strSQL & "@MAXUTEK_KEI2,"
        strSQL = strSQL & "@MAXUTEK_PIT,"
        strSQL = strSQL & "@MAXDTEK_KEI1,"
        strSQL = strSQL & "@MAXDTEK_KEI2,"
        strSQL = strSQL & "@MAXDTEK_PIT,"
        strSQL = strSQL & "@SEUTEK_KEI1,"
        strSQL = strSQL & "@SEUTEK_KEI2,"
        strSQL = strSQL & "@SEUTEK_PIT,"
        strSQL = strSQL & "@SEDTEK_KEI1,"
        strSQL = strSQL & "@SEDTEK_KEI2,"
        strSQL = strSQL & "@SEDTEK_PIT,"
        strSQL = strSQL & "@SCUTEK_KEI1,"
        strSQL = strSQL & "@SCUTEK_KEI2,"
        strSQL = strSQL & "@SCUTEK_PIT,"
        strSQL = strSQL & "@SCDTEK_KEI1,"
        strSQL = strSQL & "@SCDTEK_KEI2,"
        strSQL = strSQL & "@SCDTEK_PIT,"
        strSQL = strSQL & "@SAYUTEK_KEI1,"
        strSQL = strSQL & "@SAYUTEK_KEI2,"
        strSQL = strSQL & "@SAYUTEK_PIT,"
        strSQL = strSQL & "@SAYDTEK_KEI1,"
        strSQL = strSQL & "@SAYDTEK_KEI2,"
        strSQL = strSQL & "@SAYDTEK_PIT,"
        strSQL = strSQL & "@HN1ATU,"
        strSQL = strSQL & "@HN1LNG,"
        strSQL = strSQL & "@HN2ATU,"
        strSQL = strSQL & "@HN2LNG,"
        strSQL = strSQL & "@ActiveFlag,"
        strSQL = strSQL & "@DeckDepth,"
        strSQL = strSQL & "@DeckPit,"
        strSQL = strSQL & "@DeckWay)"

        Try
            Dim i As Integer
            ' Index 0 is never written.
            For i = 1 To UBound(wdata)
                ' Every name is added again for each row, so clearing first keeps the previous
                ' row's parameters from staying on the shared _command.
                _command.Parameters.Clear()

                ' ID is the array position i, not a value from the element, so rows get IDs 1, 2,
                ' 3 in array order. It is bound as Int16.
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(i).Fugo
                ' Several property names differ from their columns: SteelKind goes to SYU,
                ' LowerLength to JYU and HeadType to HTyp. Only the parameter name decides the
                ' column.
                _command.Parameters.Add("@SYU", DbType.String).Value = wdata(i).SteelKind
                _command.Parameters.Add("@ATU", DbType.Double).Value = wdata(i).ATU
                _command.Parameters.Add("@JYU", DbType.Double).Value = wdata(i).LowerLength
                _command.Parameters.Add("@HTyp", DbType.String).Value = wdata(i).HeadType
                _command.Parameters.Add("@HOKO", DbType.String).Value = wdata(i).HOKO
                _command.Parameters.Add("@MEUTEK_KEI1", DbType.String).Value = wdata(i).MEUTEK.KEI1
                _command.Parameters.Add("@MEUTEK_KEI2", DbType.String).Value = wdata(i).MEUTEK.KEI2
                _command.Parameters.Add("@MEUTEK_PIT", DbType.Double).Value = wdata(i).MEUTEK.PIT
                _command.Parameters.Add("@MEDTEK_KEI1", DbType.String).Value = wdata(i).MEDTEK.KEI1
                _command.Parameters.Add("@MEDTEK_KEI2", DbType.String).Value = wdata(i).MEDTEK.KEI2
                _command.Parameters.Add("@MEDTEK_PIT", DbType.Double).Value = wdata(i).MEDTEK.PIT
                _command.Parameters.Add("@MCUTEK_KEI1", DbType.String).Value = wdata(i).MCUTEK.KEI1
                _command.Parameters.Add("@MCUTEK_KEI2", DbType.String).Value = wdata(i).MCUTEK.KEI2
                _command.Parameters.Add("@MCUTEK_PIT", DbType.Double).Value = wdata(i).MCUTEK.PIT
                ' The MCDTEK, MAXDTEK, SCDTEK and SAYDTEK columns are filled from
                ' CenterLowerPlate, MaxLowerPlate, SideCenterLowerPlate and SideAuxLowerPlate,
                ' while their upper counterparts use same-named properties.
                _command.Parameters.Add("@MCDTEK_KEI1", DbType.String).Value = wdata(i).CenterLowerPlate.KEI1
                _command.Parameters.Add("@MCDTEK_KEI2", DbType.String).Value = wdata(i).CenterLowerPlate.KEI2
                _command.Parameters.Add("@MCDTEK_PIT", DbType.Double).Value = wdata(i).CenterLowerPlate.PIT
                _command.Parameters.Add("@MAXUTEK_KEI1", DbType.String).Value = wdata(i).MAXUTEK.KEI1
                _command.Parameters.Add("@MAXUTEK_KEI2", DbType.String).Value = wdata(i).MAXUTEK.KEI2
                _command.Parameters.Add("@MAXUTEK_PIT", DbType.Double).Value = wdata(i).MAXUTEK.PIT
                _command.Parameters.Add("@MAXDTEK_KEI1", DbType.String).Value = wdata(i).MaxLowerPlate.KEI1
                _command.Parameters.Add("@MAXDTEK_KEI2", DbType.String).Value = wdata(i).MaxLowerPlate.KEI2
                _command.Parameters.Add("@MAXDTEK_PIT", DbType.Double).Value = wdata(i).MaxLowerPlate.PIT
                _command.Parameters.Add("@SEUTEK_KEI1", DbType.String).Value = wdata(i).SEUTEK.KEI1
                _command.Parameters.Add("@SEUTEK_KEI2", DbType.String).Value = wdata(i).SEUTEK.KEI2
                _command.Parameters.Add("@SEUTEK_PIT", DbType.Double).Value = wdata(i).SEUTEK.PIT
                _command.Parameters.Add("@SEDTEK_KEI1", DbType.String).Value = wdata(i).SEDTEK.KEI1
                _command.Parameters.Add("@SEDTEK_KEI2", DbType.String).Value = wdata(i).SEDTEK.KEI2
                _command.Parameters.Add("@SEDTEK_PIT", DbType.Double).Value = wdata(i).SEDTEK.PIT
                _command.Parameters.Add("@SCUTEK_KEI1", DbType.String).Value = wdata(i).SCUTEK.KEI1
                _command.Parameters.Add("@SCUTEK_KEI2", DbType.String).Value = wdata(i).SCUTEK.KEI2
                _command.Parameters.Add("@SCUTEK_PIT", DbType.Double).Value = wdata(i).SCUTEK.PIT
                _command.Parameters.Add("@SCDTEK_KEI1", DbType.String).Value = wdata(i).SideCenterLowerPlate.KEI1
                _command.Parameters.Add("@SCDTEK_KEI2", DbType.String).Value = wdata(i).SideCenterLowerPlate.KEI2
                _command.Parameters.Add("@SCDTEK_PIT", DbType.Double).Value = wdata(i).SideCenterLowerPlate.PIT
                _command.Parameters.Add("@SAYUTEK_KEI1", DbType.String).Value = wdata(i).SAYUTEK.KEI1
                _command.Parameters.Add("@SAYUTEK_KEI2", DbType.String).Value = wdata(i).SAYUTEK.KEI2
                _command.Parameters.Add("@SAYUTEK_PIT", DbType.Double).Value = wdata(i).SAYUTEK.PIT
                _command.Parameters.Add("@SAYDTEK_KEI1", DbType.String).Value = wdata(i).SideAuxLowerPlate.KEI1
                _command.Parameters.Add("@SAYDTEK_KEI2", DbType.String).Value = wdata(i).SideAuxLowerPlate.KEI2
                _command.Parameters.Add("@SAYDTEK_PIT", DbType.Double).Value = wdata(i).SideAuxLowerPlate.PIT
                _command.Parameters.Add("@HN1ATU", DbType.Double).Value = wdata(i).HN1ATU
                _command.Parameters.Add("@HN1LNG", DbType.Double).Value = wdata(i).HN1LNG
                ' HN2ATU takes Haunch2UpperLength, while the other haunch values come from
                ' same-named properties.
                _command.Parameters.Add("@HN2ATU", DbType.Double).Value = wdata(i).Haunch2UpperLength
                _command.Parameters.Add("@HN2LNG", DbType.Double).Value = wdata(i).HN2LNG
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(i).ActiveFlag
                _command.Parameters.Add("@DeckDepth", DbType.Double).Value = wdata(i).DeckDepth
                _command.Parameters.Add("@DeckPit", DbType.Double).Value = wdata(i).DeckPit
                _command.Parameters.Add("@DeckWay", DbType.Int16).Value = wdata(i).DeckWay

                ' The same SQL text is assigned for every row; only the parameter values change.
                _command.CommandText = strSQL
                ' The status is reassigned on each pass and no Exit For follows. The value after
                ' the loop is therefore the one from the last row inserted.
                WriteSSSSTA = _command.ExecuteNonQuery()
                ' A positive affected count becomes 0, exactly zero becomes &H2710 (10000), and a
                ' negative count is left as it is. For example, 1 gives 0, 0 gives 10000 and -1
                ' stays -1.
                If WriteSSSSTA > 0 Then
                    WriteSSSSTA = 0
                ElseIf WriteSSSSTA = 0 Then
                    WriteSSSSTA = &H2710
                End If
            Next

        Catch sq As SQLiteException
            ' An SQLiteException stops the loop and passes its error code to the caller. Rows
            ' inserted before it stay in the table, because nothing here removes them.
            WriteSSSSTA = sq.ErrorCode
        Catch ex As Exception
            ' Only non-SQLite exceptions keep their message in _lastErrorMessage.
            _lastErrorMessage = ex.Message
            WriteSSSSTA = &H2710
        End Try

        ' _succeeded is only cleared here, never set back to True.
        If WriteSSSSTA <> 0 Then
            _succeeded = False
        End If

        ' When AutoAccess is on, the connection is closed on failure as well as success, before
        ' the early exit below.
        If AutoAccess Then Close()

        ' A nonzero status returns at once, so UpdateJobInfo and WriteArrays run only when the
        ' final status is 0.
        If WriteSSSSTA <> 0 Then Exit Function

        ' With AutoAccess on, UpdateJobInfo and WriteArrays are reached after Close has already
        ' been called.
        UpdateJobInfo()

        ' The StaChangePolyCalc1 development flag picks the Boolean passed to WriteArrays: False
        ' when the flag is set, True otherwise.
        If BasicTool.DevelopmentFlag.StaChangePolyCalc1 Then
            WriteArrays(False)
        Else
            WriteArrays(True)

        End If

    End Function

#End Region

End Class
End Namespace
