' Creates and fills SQLite tables for a partial Database class, with both methods sharing the
' class's _command object. CreateSigdTable builds a CREATE TABLE IF NOT EXISTS statement for
' SCCSIGD, keyed on X, Y and Z, and reports any exception as False. WriteCCCHP opens the
' connection when AutoAccess is set and calls CreateCCCHPTable. It then inserts array elements 1
' through the upper bound with one parameterized INSERT, refilling the parameters for each row,
' and closes again. Only a zero result leads on to UpdateJobInfo and WriteArrays. A nonzero result
' is also recorded by clearing _succeeded.
Option Explicit On            'ïœêîÇÃêÈåæÇã≠êßÇ∑ÇÈ
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    '''<summary>
    '''SCCSIGDÉeÅ[ÉuÉčÉčĆ[Éď쨴݁
    '''</summary>
    '''<returns>True:ê¨å˜, False:é∏îs</returns>
    Private Function CreateSigdTable() As Boolean
        'ëżŹıí l
        Dim result As Boolean = True
        ' The statement is built piece by piece into one string and only sent to the database
        ' inside the Try below.
        Dim longstr As String

        ' IF NOT EXISTS lets repeated calls leave an existing SCCSIGD table, and any rows in it,
        ' in place instead of raising an error.
        longstr = "CREATE TABLE  IF NOT EXISTS SCCSIGD( "
        ' SQLite ignores the sizes in parentheses and takes only the type name's affinity from
        ' them, so longer text or larger integers are still stored.
        longstr += "X INTEGER(3),"
        longstr += "Y INTEGER(3),"
        longstr += "Z INTEGER(3),"
        longstr += "Pat TEXT(2) ,"
        longstr += "TOSI INTEGER(1) ,"
        longstr += "Ghou INTEGER(1) ,"
        longstr += "SJIN INTEGER(1) ,"
        longstr += "TPTp INTEGER(1) ,"
        longstr += "TpTT REAL ,"
        longstr += "TPMM INTEGER(3) ,"
        longstr += "HU REAL ,"
        longstr += "HL REAL ,"
        longstr += "P1F TEXT(1) ,"
        longstr += "P1TT REAL ,"
        longstr += "P1MM INTEGER(3) ,"
        longstr += "P1PU REAL ,"
        longstr += "P1PL REAL ,"
        longstr += "P2XTT REAL ,"
        longstr += "P2XMM INTEGER(3) ,"
        longstr += "P2YTT REAL ,"
        longstr += "P2YMM INTEGER(3) ,"
        longstr += "SFTp INTEGER(1) ,"
        longstr += "SFMM INTEGER(3) ,"
        longstr += "SFXW REAL ,"
        longstr += "SFYW REAL ,"
        longstr += "SFR REAL ,"
        longstr += "SFE REAL ,"
        longstr += "SDa REAL ,"
        longstr += "SDb REAL ,"
        longstr += "SDc REAL ,"
        longstr += "SDd REAL ,"
        longstr += "SDe REAL ,"
        longstr += "SDf REAL ,"
        longstr += "SDg REAL ,"
        longstr += "SDh REAL ,"
        longstr += "SDMM INTEGER(3) ,"
        longstr += "SFXTT REAL ,"
        longstr += "SFXMM INTEGER(3) ,"
        longstr += "SFYTT REAL ,"
        longstr += "SFYMM INTEGER(3) ,"
        longstr += "GUID TEXT(32) ,"
        ' The composite key allows only one row per X, Y, Z triple; a second insert with the same
        ' three values fails with a constraint error.
        longstr += "Primary Key(X,Y,Z))"
        Try

            _command.CommandText = longstr

            ' ClearTable runs only when ExecuteNonQuery reports a negative count; zero or a
            ' positive count leaves any existing rows untouched.
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable("SCCSIGD")
            End If

        Catch ex As Exception
            ' Any exception, including one thrown by ClearTable, ends up here. Only False is
            ' returned; the message is not copied to _lastErrorMessage.
            result = False
        End Try
        ' True means the statement ran without throwing, not that a new table was created.
        Return result
    End Function


    '''<summary>
    '''CCCHPÉeÅ[ÉuÉčÉďÉfÅ[É^ÇìoŹL
    '''</summary>
    '''<param name="CCCHPdata">CCCHPÉfÅ[É^</param>
    '''<returns>0:ê¨å˜, 0à»äO:é∏îs</returns>
    Public Function WriteCCCHP(ByVal CCCHPdata() As FileFormat.CCCHPxStructure) As Integer '(I)CCCHPÅ\æcÉfÅ[É^

        ' Zero means success. Otherwise this holds the ExecuteNonQuery count for a single row, an
        ' SQLite error code or 10000.
        Dim result As Integer                          'ëżŹıí l
        ' Loop index starting at 1, so element 0 of the input array is never written.
        Dim i As Integer                          'INSERTĆÆëĶÇ¶ämîFóp
        Dim sql As String                           'insertóp

        result = 0

        ' Without AutoAccess the caller must open and close the connection itself. With it,
        ' everything up to the Close further down runs inside this one Open/Close pair.
        If AutoAccess = True Then
            Call Open()
        End If
        ' Runs before the empty-input check, so it runs even when no row is written. Its return
        ' value is not used.
        CreateCCCHPTable()

        'ÉfÅ[É^lÇÃćXêVÉNÉGÉäÇÃçžóp
        If (CCCHPdata Is Nothing) OrElse (UBound(CCCHPdata) < 1) Then

            ' ÉeÅ[ÉuÉčÉčĆ[Éď쨴˛

            If AutoAccess = True Then
                ' Reached when the array is Nothing or its upper bound is below 1. Because element
                ' 0 is skipped, a one-element array (UBound 0) counts as empty. Closing here keeps
                ' the Open above paired.
                Call Close()
            End If
            ' An empty call returns 0 and leaves _succeeded unchanged. It also skips UpdateJobInfo
            ' and WriteArrays.
            WriteCCCHP = result
            Exit Function
        End If

        ' The 85 column names here, the 85 placeholders after VALUES and the 85 Parameters.Add
        ' calls in the loop must stay in step. A column added here needs a matching @name below
        ' and a parameter in the loop.
        sql = "INSERT INTO CCCHP("
        sql += "ZKAI,"
        sql += "Fugo,"
        sql += "DX,"
        sql += "DY,"
        sql += "Htype,"
        sql += "TH_Kei,"
        sql += "TH_TypX,"
        sql += "TH_TypY,"
        sql += "TH_TypS,"
        sql += "TH_PIT,"
        sql += "BH_Kei,"
        sql += "BH_TypX,"
        sql += "BH_TypY,"
        sql += "BH_TypS,"
        sql += "BH_PIT,"
        sql += "JType,"
        sql += "TJ_Kei,"
        sql += "TJ_TypX,"
        sql += "TJ_TypY,"
        sql += "TJ_TypS,"
        sql += "TJ_PIT,"
        sql += "BJ_Kei,"
        sql += "BJ_TypX,"
        sql += "BJ_TypY,"
        sql += "BJ_TypS,"
        sql += "BJ_PIT,"
        sql += "Hflag,"
        sql += "Jflag,"
        sql += "AnsTHX_A,"
        sql += "AnsTHX_n,"
        sql += "AnsTHX_Aw,"
        sql += "AnsTHX_b,"
        sql += "AnsTHX_X,"
        sql += "AnsTHX_Pw,"
        sql += "AnsTHX_Judg,"
        sql += "AnsTHY_A,"
        sql += "AnsTHY_n,"
        sql += "AnsTHY_Aw,"
        sql += "AnsTHY_b,"
        sql += "AnsTHY_X,"
        sql += "AnsTHY_Pw,"
        sql += "AnsTHY_Judg,"
        sql += "AnsBHX_A,"
        sql += "AnsBHX_n,"
        sql += "AnsBHX_Aw,"
        sql += "AnsBHX_b,"
        sql += "AnsBHX_X,"
        sql += "AnsBHX_Pw,"
        sql += "AnsBHX_Judg,"
        sql += "AnsBHY_A,"
        sql += "AnsBHY_n,"
        sql += "AnsBHY_Aw,"
        sql += "AnsBHY_b,"
        sql += "AnsBHY_X,"
        sql += "AnsBHY_Pw,"
        sql += "AnsBHY_Judg,"
        sql += "AnsTJX_A,"
        sql += "AnsTJX_n,"
        sql += "AnsTJX_Aw,"
        sql += "AnsTJX_b,"
        sql += "AnsTJX_X,"
        sql += "AnsTJX_Pw,"
        sql += "AnsTJX_Judg,"
        sql += "AnsTJY_A,"
        sql += "AnsTJY_n,"
        sql += "AnsTJY_Aw,"
        sql += "AnsTJY_b,"
        sql += "AnsTJY_X,"
        sql += "AnsTJY_Pw,"
        sql += "AnsTJY_Judg,"
        sql += "AnsBJX_A,"
        sql += "AnsBJX_n,"
        sql += "AnsBJX_Aw,"
        sql += "AnsBJX_b,"
        sql += "AnsBJX_X,"
        sql += "AnsBJX_Pw,"
        sql += "AnsBJX_Judg,"
        sql += "AnsBJY_A,"
        sql += "AnsBJY_n,"
        sql += "AnsBJY_Aw,"
        sql += "AnsBJY_b,"
        sql += "AnsBJY_X,"
        sql += "AnsBJY_Pw,"
        sql += "AnsBJY_Judg,"
        sql += "ActiveFlag)"
        ' Each @name is matched by name to a parameter added in the loop, so a placeholder without
        ' a matching Add leaves that value unbound.
        sql += " VALUES (  "
        sql += "@ZKAI,"
        sql += "@Fugo,"
        sql += "@DX,"
        sql += "@DY,"
        sql += "@Htype,"
        sql += "@TH_Kei,"
        sql += "@TH_TypX,"
        sql += "@TH_TypY,"
        sql += "@TH_TypS,"
        sql += "@TH_PIT,"
        sql += "@BH_Kei,"
        sql += "@BH_TypX,"
        sql += "@BH_TypY,"
        sql += "@BH_TypS,"
        sql += "@BH_PIT,"
        sql += "@JType,"
        sql += "@TJ_Kei,"
        sql += "@TJ_TypX,"
        sql += "@TJ_TypY,"
        sql += "@TJ_TypS,"
        sql += "@TJ_PIT,"
        sql += "@BJ_Kei,"
        sql += "@BJ_TypX,"
        sql += "@BJ_TypY,"
        sql += "@BJ_TypS,"
        sql += "@BJ_PIT,"
        sql += "@Hflag,"
        sql += "@Jflag,"
        sql += "@AnsTHX_A,"
        sql += "@AnsTHX_n,"
        sql += "@AnsTHX_Aw,"
        sql += "@AnsTHX_b,"
        sql += "@AnsTHX_X,"
        sql += "@AnsTHX_Pw,"
        sql += "@AnsTHX_Judg,"
        sql += "@AnsTHY_A,"
        sql += "@AnsTHY_n,"
        sql += "@AnsTHY_Aw,"
        sql += "@AnsTHY_b,"
        sql += "@AnsTHY_X,"
        sql += "@AnsTHY_Pw,"
        sql += "@AnsTHY_Judg,"
        sql += "@AnsBHX_A,"
        sql += "@AnsBHX_n,"
        sql += "@AnsBHX_Aw,"
        sql += "@AnsBHX_b,"
        sql += "@AnsBHX_X,"
        sql += "@AnsBHX_Pw,"
        sql += "@AnsBHX_Judg,"
        sql += "@AnsBHY_A,"
        sql += "@AnsBHY_n,"
        sql += "@AnsBHY_Aw,"
        sql += "@AnsBHY_b,"
        sql += "@AnsBHY_X,"
        sql += "@AnsBHY_Pw,"
        sql += "@AnsBHY_Judg,"
        sql += "@AnsTJX_A,"
        sql += "@AnsTJX_n,"
        sql += "@AnsTJX_Aw,"
        sql += "@AnsTJX_b,"
        sql += "@AnsTJX_X,"
        sql += "@AnsTJX_Pw,"
        sql += "@AnsTJX_Judg,"
        sql += "@AnsTJY_A,"
        sql += "@AnsTJY_n,"
        sql += "@AnsTJY_Aw,"
        sql += "@AnsTJY_b,"
        sql += "@AnsTJY_X,"
        sql += "@AnsTJY_Pw,"
        sql += "@AnsTJY_Judg,"
        sql += "@AnsBJX_A,"
        sql += "@AnsBJX_n,"
        sql += "@AnsBJX_Aw,"
        sql += "@AnsBJX_b,"
        sql += "@AnsBJX_X,"
        sql += "@AnsBJX_Pw,"
        sql += "@AnsBJX_Judg,"
        sql += "@AnsBJY_A,"
        sql += "@AnsBJY_n,"
        sql += "@AnsBJY_Aw,"
        sql += "@AnsBJY_b,"
        sql += "@AnsBJY_X,"
        sql += "@AnsBJY_Pw,"
        sql += "@AnsBJY_Judg,"
        sql += "@ActiveFlag)"

        Try
            ' Example: an array declared with upper bound 3 inserts elements 1, 2 and 3, one
            ' ExecuteNonQuery per element.
            For i = 1 To UBound(CCCHPdata)
                ' The same _command is reused for every row and shared with other methods.
                ' Clearing here stops parameters from the previous row, or an earlier call, piling
                ' up under duplicate names.
                _command.Parameters.Clear()
                _command.Parameters.Add("@ZKAI", DbType.Int16).Value = CCCHPdata(i).ZKAI
                _command.Parameters.Add("@Fugo", DbType.String).Value = CCCHPdata(i).Fugo
                _command.Parameters.Add("@DX", DbType.Double).Value = CCCHPdata(i).DX
                _command.Parameters.Add("@DY", DbType.Double).Value = CCCHPdata(i).DY
                _command.Parameters.Add("@Htype", DbType.String).Value = CCCHPdata(i).Htype
                ' TH, BH, TJ and BJ each supply the same five fields (Kei, TypX, TypY, TypS, PIT)
                ' with the same DbTypes. A new field in that structure needs five more parameters
                ' and columns.
                _command.Parameters.Add("@TH_Kei", DbType.String).Value = CCCHPdata(i).TH.Kei
                _command.Parameters.Add("@TH_TypX", DbType.Int16).Value = CCCHPdata(i).TH.TypX
                _command.Parameters.Add("@TH_TypY", DbType.Int16).Value = CCCHPdata(i).TH.TypY
                _command.Parameters.Add("@TH_TypS", DbType.String).Value = CCCHPdata(i).TH.TypS
                _command.Parameters.Add("@TH_PIT", DbType.Double).Value = CCCHPdata(i).TH.PIT
                _command.Parameters.Add("@BH_Kei", DbType.String).Value = CCCHPdata(i).BH.Kei
                _command.Parameters.Add("@BH_TypX", DbType.Int16).Value = CCCHPdata(i).BH.TypX
                _command.Parameters.Add("@BH_TypY", DbType.Int16).Value = CCCHPdata(i).BH.TypY
                _command.Parameters.Add("@BH_TypS", DbType.String).Value = CCCHPdata(i).BH.TypS
                _command.Parameters.Add("@BH_PIT", DbType.Double).Value = CCCHPdata(i).BH.PIT
                _command.Parameters.Add("@JType", DbType.String).Value = CCCHPdata(i).JType
                _command.Parameters.Add("@TJ_Kei", DbType.String).Value = CCCHPdata(i).TJ.Kei
                _command.Parameters.Add("@TJ_TypX", DbType.Int16).Value = CCCHPdata(i).TJ.TypX
                _command.Parameters.Add("@TJ_TypY", DbType.Int16).Value = CCCHPdata(i).TJ.TypY
                _command.Parameters.Add("@TJ_TypS", DbType.String).Value = CCCHPdata(i).TJ.TypS
                _command.Parameters.Add("@TJ_PIT", DbType.Double).Value = CCCHPdata(i).TJ.PIT
                _command.Parameters.Add("@BJ_Kei", DbType.String).Value = CCCHPdata(i).BJ.Kei
                _command.Parameters.Add("@BJ_TypX", DbType.Int16).Value = CCCHPdata(i).BJ.TypX
                _command.Parameters.Add("@BJ_TypY", DbType.Int16).Value = CCCHPdata(i).BJ.TypY
                _command.Parameters.Add("@BJ_TypS", DbType.String).Value = CCCHPdata(i).BJ.TypS
                _command.Parameters.Add("@BJ_PIT", DbType.Double).Value = CCCHPdata(i).BJ.PIT
                _command.Parameters.Add("@Hflag", DbType.String).Value = CCCHPdata(i).Hflag
                _command.Parameters.Add("@Jflag", DbType.String).Value = CCCHPdata(i).Jflag
                ' Eight result groups, AnsTHX through AnsBJY, each bind A, n, Aw, b, X, Pw and
                ' Judg. That is 56 of the 85 parameters, with n bound as Int32 and Judg as a
                ' string.
                _command.Parameters.Add("@AnsTHX_A", DbType.Double).Value = CCCHPdata(i).AnsTHX.A
                _command.Parameters.Add("@AnsTHX_n", DbType.Int32).Value = CCCHPdata(i).AnsTHX.n
                _command.Parameters.Add("@AnsTHX_Aw", DbType.Double).Value = CCCHPdata(i).AnsTHX.Aw
                _command.Parameters.Add("@AnsTHX_b", DbType.Double).Value = CCCHPdata(i).AnsTHX.b
                _command.Parameters.Add("@AnsTHX_X", DbType.Double).Value = CCCHPdata(i).AnsTHX.X
                _command.Parameters.Add("@AnsTHX_Pw", DbType.Double).Value = CCCHPdata(i).AnsTHX.Pw
                _command.Parameters.Add("@AnsTHX_Judg", DbType.String).Value = CCCHPdata(i).AnsTHX.Judg
                _command.Parameters.Add("@AnsTHY_A", DbType.Double).Value = CCCHPdata(i).AnsTHY.A
                _command.Parameters.Add("@AnsTHY_n", DbType.Int32).Value = CCCHPdata(i).AnsTHY.n
                _command.Parameters.Add("@AnsTHY_Aw", DbType.Double).Value = CCCHPdata(i).AnsTHY.Aw
                _command.Parameters.Add("@AnsTHY_b", DbType.Double).Value = CCCHPdata(i).AnsTHY.b
                _command.Parameters.Add("@AnsTHY_X", DbType.Double).Value = CCCHPdata(i).AnsTHY.X
                _command.Parameters.Add("@AnsTHY_Pw", DbType.Double).Value = CCCHPdata(i).AnsTHY.Pw
                _command.Parameters.Add("@AnsTHY_Judg", DbType.String).Value = CCCHPdata(i).AnsTHY.Judg
                _command.Parameters.Add("@AnsBHX_A", DbType.Double).Value = CCCHPdata(i).AnsBHX.A
                _command.Parameters.Add("@AnsBHX_n", DbType.Int32).Value = CCCHPdata(i).AnsBHX.n
                _command.Parameters.Add("@AnsBHX_Aw", DbType.Double).Value = CCCHPdata(i).AnsBHX.Aw
                _command.Parameters.Add("@AnsBHX_b", DbType.Double).Value = CCCHPdata(i).AnsBHX.b
                _command.Parameters.Add("@AnsBHX_X", DbType.Double).Value = CCCHPdata(i).AnsBHX.X
                _command.Parameters.Add("@AnsBHX_Pw", DbType.Double).Value = CCCHPdata(i).AnsBHX.Pw
                _command.Parameters.Add("@AnsBHX_Judg", DbType.String).Value = CCCHPdata(i).AnsBHX.Judg
                _command.Parameters.Add("@AnsBHY_A", DbType.Double).Value = CCCHPdata(i).AnsBHY.A
                _command.Parameters.Add("@AnsBHY_n", DbType.Int32).Value = CCCHPdata(i).AnsBHY.n
                _command.Parameters.Add("@AnsBHY_Aw", DbType.Double).Value = CCCHPdata(i).AnsBHY.Aw
                _command.Parameters.Add("@AnsBHY_b", DbType.Double).Value = CCCHPdata(i).AnsBHY.b
                _command.Parameters.Add("@AnsBHY_X", DbType.Double).Value = CCCHPdata(i).AnsBHY.X
                _command.Parameters.Add("@AnsBHY_Pw", DbType.Double).Value = CCCHPdata(i).AnsBHY.Pw
                _command.Parameters.Add("@AnsBHY_Judg", DbType.String).Value = CCCHPdata(i).AnsBHY.Judg
                _command.Parameters.Add("@AnsTJX_A", DbType.Double).Value = CCCHPdata(i).AnsTJX.A
                _command.Parameters.Add("@AnsTJX_n", DbType.Int32).Value = CCCHPdata(i).AnsTJX.n
                _command.Parameters.Add("@AnsTJX_Aw", DbType.Double).Value = CCCHPdata(i).AnsTJX.Aw
                _command.Parameters.Add("@AnsTJX_b", DbType.Double).Value = CCCHPdata(i).AnsTJX.b
                _command.Parameters.Add("@AnsTJX_X", DbType.Double).Value = CCCHPdata(i).AnsTJX.X
                _command.Parameters.Add("@AnsTJX_Pw", DbType.Double).Value = CCCHPdata(i).AnsTJX.Pw
                _command.Parameters.Add("@AnsTJX_Judg", DbType.String).Value = CCCHPdata(i).AnsTJX.Judg
                _command.Parameters.Add("@AnsTJY_A", DbType.Double).Value = CCCHPdata(i).AnsTJY.A
                _command.Parameters.Add("@AnsTJY_n", DbType.Int32).Value = CCCHPdata(i).AnsTJY.n
                _command.Parameters.Add("@AnsTJY_Aw", DbType.Double).Value = CCCHPdata(i).AnsTJY.Aw
                _command.Parameters.Add("@AnsTJY_b", DbType.Double).Value = CCCHPdata(i).AnsTJY.b
                _command.Parameters.Add("@AnsTJY_X", DbType.Double).Value = CCCHPdata(i).AnsTJY.X
                _command.Parameters.Add("@AnsTJY_Pw", DbType.Double).Value = CCCHPdata(i).AnsTJY.Pw
                _command.Parameters.Add("@AnsTJY_Judg", DbType.String).Value = CCCHPdata(i).AnsTJY.Judg
                _command.Parameters.Add("@AnsBJX_A", DbType.Double).Value = CCCHPdata(i).AnsBJX.A
                _command.Parameters.Add("@AnsBJX_n", DbType.Int32).Value = CCCHPdata(i).AnsBJX.n
                _command.Parameters.Add("@AnsBJX_Aw", DbType.Double).Value = CCCHPdata(i).AnsBJX.Aw
                _command.Parameters.Add("@AnsBJX_b", DbType.Double).Value = CCCHPdata(i).AnsBJX.b
                _command.Parameters.Add("@AnsBJX_X", DbType.Double).Value = CCCHPdata(i).AnsBJX.X
                _command.Parameters.Add("@AnsBJX_Pw", DbType.Double).Value = CCCHPdata(i).AnsBJX.Pw
                _command.Parameters.Add("@AnsBJX_Judg", DbType.String).Value = CCCHPdata(i).AnsBJX.Judg
                _command.Parameters.Add("@AnsBJY_A", DbType.Double).Value = CCCHPdata(i).AnsBJY.A
                _command.Parameters.Add("@AnsBJY_n", DbType.Int32).Value = CCCHPdata(i).AnsBJY.n
                _command.Parameters.Add("@AnsBJY_Aw", DbType.Double).Value = CCCHPdata(i).AnsBJY.Aw
                _command.Parameters.Add("@AnsBJY_b", DbType.Double).Value = CCCHPdata(i).AnsBJY.b
                _command.Parameters.Add("@AnsBJY_X", DbType.Double).Value = CCCHPdata(i).AnsBJY.X
                _command.Parameters.Add("@AnsBJY_Pw", DbType.Double).Value = CCCHPdata(i).AnsBJY.Pw
                _command.Parameters.Add("@AnsBJY_Judg", DbType.String).Value = CCCHPdata(i).AnsBJY.Judg
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = CCCHPdata(i).ActiveFlag
                ' Because _command is shared (CreateSigdTable also replaces its text), the INSERT
                ' text is assigned here, right before each execution, rather than once before the
                ' loop.
                _command.CommandText = sql
                ' For a single-row INSERT this is normally 1. Each row overwrites the previous
                ' row's value, so after the loop only the last row's outcome remains, unless an
                ' exception ended the loop first.
                result = _command.ExecuteNonQuery()

                ' Maps any positive row count to 0 to match the 0-means-success contract. For
                ' example, 1 becomes 0, while a zero count is left as 0.
                If result > 0 Then
                    result = 0
                End If
            Next

        Catch ex As SQLiteException
            ' The first failing row leaves the loop, so later rows are not attempted. The SQLite
            ' error code becomes the return value, and the message is not stored.
            result = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' A fixed 10000 separates failures outside SQLite, such as a conversion error while
            ' binding a value, from SQLite error codes. The text is kept in _lastErrorMessage.
            result = 10000
        End Try

        If result <> 0 Then
            ' This method only ever clears _succeeded and never sets it back to True, so one
            ' failed write stays recorded across later successful calls.
            _succeeded = False
        End If

        ' Both Catch blocks take every exception, so this Close is reached on success and on
        ' failure alike, pairing the Open done at the start.
        If AutoAccess = True Then
            Call Close()
        End If

        If result = 0 Then
            ' Runs only after the connection opened above has been closed, and only when every row
            ' reported success.
            UpdateJobInfo()

            ' WriteArrays receives the opposite of this flag: True passes False and False passes
            ' True.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 Then
                WriteArrays(False)
            Else
                WriteArrays(True)
            End If
        End If

        ' Assigning to the function name sets the return value: 0, an SQLite error code, 10000 or
        ' a raw row count.
        WriteCCCHP = result
    End Function

End Class
End Namespace
