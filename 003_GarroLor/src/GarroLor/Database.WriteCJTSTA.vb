Imports SCLib4
Imports SCLib4.BasicTool
Imports SCLib4.CoordTrans
Imports SCLib4.Calc2
Imports SCLib4.XMLtool

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Builds and runs the CREATE TABLE statement for CJJSTA and returns True unless an exception
    ''' is thrown. The statement is assembled piece by piece, and each piece ends with a comma
    ''' except the last, which closes the column list.
    ''' </summary>
    Private Function CreateCjjstaTable() As Boolean
        Dim ret As Boolean = True

        ' IF NOT EXISTS leaves any existing CJJSTA table untouched. A column added to this
        ' statement therefore reaches only newly created tables, never one already stored in a
        ' database file.
        Dim sql As String = "CREATE TABLE  IF NOT EXISTS CJJSTA( "
        ' SQLite does not enforce the sizes in parentheses, such as INTEGER(4) or TEXT(32). They
        ' only set the column's type affinity, so a Fugo longer than 32 characters is still
        ' stored.
        sql &= "ID INTEGER(4) Primary Key,"
        sql &= "Fugo TEXT(32) ,"
        sql &= "PAT TEXT(2) ,"
        ' The Xshape and Yshape groups use the same suffixes and the same types in the same order,
        ' KEI through MM. A column added to one group usually has a twin in the other.
        sql &= "Xshape_KEI TEXT(2) ,"
        sql &= "Xshape_HH REAL ,"
        sql &= "Xshape_BB REAL ,"
        sql &= "Xshape_TW  REAL ,"
        sql &= "Xshape_TF REAL ,"
        sql &= "Xshape_RR REAL ,"
        sql &= "Xshape_MM INTEGER(3) ,"
        sql &= "Yshape_KEI TEXT(2) ,"
        sql &= "Yshape_HH REAL ,"
        sql &= "Yshape_BB REAL ,"
        sql &= "Yshape_TW  REAL ,"
        sql &= "Yshape_TF REAL ,"
        sql &= "Yshape_RR REAL ,"
        sql &= "Yshape_MM INTEGER(3) ,"
        ' The XJOIN block and the YJOIN block starting further down repeat the same suffixes in
        ' the same order. The flange, web 1 and web 2 sub-groups each pair a count column,
        ' declared INTEGER(2), with several REAL values.
        sql &= "XJOIN_FNN INTEGER(2) ,"
        sql &= "XJOIN_FBN INTEGER(2) ,"
        sql &= "XJOIN_FBKEI TEXT(3) ,"
        sql &= "XJOIN_FT1 REAL ,"
        sql &= "XJOIN_FT2 REAL ,"
        sql &= "XJOIN_FlaPN INTEGER(2) ,"
        sql &= "XJOIN_FlaPP REAL ,"
        sql &= "XJOIN_FlaPE REAL ,"
        sql &= "XJOIN_FlaPES REAL ,"
        sql &= "XJOIN_FlaGN INTEGER(2) ,"
        sql &= "XJOIN_FlaGP REAL ,"
        sql &= "XJOIN_FlaGE REAL ,"
        sql &= "XJOIN_FlaGES REAL ,"
        sql &= "XJOIN_FlaBH REAL ,"
        sql &= "XJOIN_W1N INTEGER(2) ,"
        sql &= "XJOIN_W1H3 REAL ,"
        sql &= "XJOIN_W1BN INTEGER(2) ,"
        sql &= "XJOIN_W1BKei TEXT(3) ,"
        sql &= "XJOIN_W1P3 REAL ,"
        sql &= "XJOIN_W1T3 REAL ,"
        sql &= "XJOIN_Web1PN INTEGER(2) ,"
        sql &= "XJOIN_Web1PP REAL ,"
        sql &= "XJOIN_Web1PE REAL ,"
        sql &= "XJOIN_Web1PES REAL ,"
        sql &= "XJOIN_Web1GN INTEGER(2) ,"
        sql &= "XJOIN_Web1GP REAL(4) ,"
        sql &= "XJOIN_Web1GE REAL(4) ,"
        sql &= "XJOIN_Web1GES REAL ,"
        sql &= "XJOIN_Web1BH REAL ,"
        sql &= "XJOIN_W2N INTEGER(2) ,"
        sql &= "XJOIN_W2H4 REAL ,"
        sql &= "XJOIN_W2BN INTEGER(2) ,"
        sql &= "XJOIN_W2BKei TEXT(3) ,"
        sql &= "XJOIN_W2P4 REAL ,"
        sql &= "XJOIN_W2T4 REAL ,"
        sql &= "XJOIN_W2T5 REAL ,"
        sql &= "XJOIN_Web2PN INTEGER(2) ,"
        sql &= "XJOIN_Web2PP REAL ,"
        sql &= "XJOIN_Web2PE REAL ,"
        sql &= "XJOIN_Web2PES REAL ,"
        sql &= "XJOIN_Web2GN INTEGER(2) ,"
        sql &= "XJOIN_Web2GP REAL ,"
        sql &= "XJOIN_Web2GE REAL ,"
        sql &= "XJOIN_Web2GES REAL ,"
        sql &= "XJOIN_Web2BH REAL ,"
        sql &= "YJOIN_FNN INTEGER(2) ,"
        sql &= "YJOIN_FBN INTEGER(2) ,"
        sql &= "YJOIN_FBKEI TEXT(3) ,"
        sql &= "YJOIN_FT1 REAL ,"
        sql &= "YJOIN_FT2 REAL ,"
        sql &= "YJOIN_FlaPN INTEGER(2) ,"
        sql &= "YJOIN_FlaPP REAL ,"
        sql &= "YJOIN_FlaPE REAL ,"
        sql &= "YJOIN_FlaPES REAL ,"
        sql &= "YJOIN_FlaGN INTEGER(2) ,"
        sql &= "YJOIN_FlaGP REAL ,"
        sql &= "YJOIN_FlaGE REAL ,"
        sql &= "YJOIN_FlaGES REAL ,"
        sql &= "YJOIN_FlaBH REAL ,"
        sql &= "YJOIN_W1N INTEGER(2) ,"
        sql &= "YJOIN_W1H3 REAL ,"
        sql &= "YJOIN_W1BN INTEGER(2) ,"
        sql &= "YJOIN_W1BKei TEXT(3) ,"
        sql &= "YJOIN_W1P3 REAL ,"
        sql &= "YJOIN_W1T3 REAL ,"
        sql &= "YJOIN_Web1PN INTEGER(2) ,"
        sql &= "YJOIN_Web1PP REAL ,"
        sql &= "YJOIN_Web1PE REAL ,"
        sql &= "YJOIN_Web1PES REAL ,"
        sql &= "YJOIN_Web1GN INTEGER(2) ,"
        sql &= "YJOIN_Web1GP REAL ,"
        sql &= "YJOIN_Web1GE REAL ,"
        sql &= "YJOIN_Web1GES REAL ,"
        sql &= "YJOIN_Web1BH REAL ,"
        sql &= "YJOIN_W2N INTEGER(2) ,"
        sql &= "YJOIN_W2H4 REAL ,"
        sql &= "YJOIN_W2BN INTEGER(2) ,"
        sql &= "YJOIN_W2BKei TEXT(3) ,"
        sql &= "YJOIN_W2P4 REAL ,"
        sql &= "YJOIN_W2T4 REAL ,"
        sql &= "YJOIN_W2T5 REAL ,"
        sql &= "YJOIN_Web2PN INTEGER(2) ,"
        sql &= "YJOIN_Web2PP REAL ,"
        sql &= "YJOIN_Web2PE REAL ,"
        sql &= "YJOIN_Web2PES REAL ,"
        sql &= "YJOIN_Web2GN INTEGER(2) ,"
        sql &= "YJOIN_Web2GP REAL ,"
        sql &= "YJOIN_Web2GE REAL ,"
        sql &= "YJOIN_Web2GES REAL ,"
        sql &= "YJOIN_Web2BH REAL ,"
        ' ActiveFlag carries the closing parenthesis of the column list. New columns must
        ' therefore go before this line, each ending with a comma.
        sql &= "ActiveFlag INTEGER(1) )"
        Try
            '柱－梁接合部データテーブル
            _command.CommandText = sql
            ' Only a negative result from ExecuteNonQuery triggers ClearTable. Whatever ClearTable
            ' does, ret stays True on this path, so the caller sees success.
            If _command.ExecuteNonQuery < 0 Then
                Call ClearTable("")
            End If
        Catch ex As Exception
            ' An exception from the command or from ClearTable is swallowed and turned into False.
            ' Nothing is written to _lastErrorMessage, unlike the insert paths in this class.
            ret = False
        End Try
        Return ret

    End Function

    ''' <summary>
    ''' Creates the CJTSTA table that WriteCJTSTA fills. Each column named here must also appear,
    ''' spelled the same way, in that method's INSERT column list and in its parameter names;
    ''' otherwise the insert fails with a SQLite error.
    ''' </summary>
    Private Function CreateCjtstaTable() As Boolean
        Dim ret As Boolean = True

        ' As with CJJSTA, an existing table is kept with its stored columns and rows. A schema
        ' change here does not upgrade tables that already exist.
        Dim sql As String = "CREATE TABLE  IF NOT EXISTS CJTSTA( "
        sql &= "ID INTEGER(4) Primary Key,"
        sql &= "Fugo TEXT(32) ,"
        sql &= "Type TEXT(1) ,"
        sql &= "BoltKEI TEXT(3) ,"
        sql &= "BoltMate TEXT(5) ,"
        sql &= "PlateMM INTEGER(3) ,"
        sql &= "ShapeHX REAL ,"
        sql &= "ShapeHY REAL ,"
        sql &= "ShapeClearance REAL ,"
        ' The X side is laid out as a flange group followed by two web groups, H3 and H4. The Y
        ' side below repeats the same three groups with identical suffixes.
        sql &= "XFlange_isZigzag INTEGER(1) ,"
        sql &= "XFlange_nf INTEGER(2) ,"
        sql &= "XFlange_mf INTEGER(2) ,"
        sql &= "XFlange_KubiL REAL ,"
        sql &= "XFlange_g1 REAL ,"
        sql &= "XFlange_g2 REAL ,"
        sql &= "XFlange_pitch REAL ,"
        sql &= "XFlange_e1 REAL ,"
        sql &= "XFlange_OutsideThickness REAL ,"
        sql &= "XFlange_OutsideWidth REAL ,"
        sql &= "XFlange_OutsideLength REAL ,"
        sql &= "XFlange_InsideThickness REAL ,"
        sql &= "XFlange_InsideWidth REAL ,"
        sql &= "XFlange_InsideLength REAL ,"
        ' The H3 and H4 web groups share one set of nine suffixes. WriteCJTSTA fills both from
        ' structures with the same members, so a change to one group normally needs the same
        ' change in the other.
        sql &= "XWebH3_mw INTEGER(2) ,"
        sql &= "XWebH3_nw INTEGER(2) ,"
        sql &= "XWebH3_KubiL REAL ,"
        sql &= "XWebH3_pC REAL ,"
        sql &= "XWebH3_pL REAL ,"
        sql &= "XWebH3_e1 REAL ,"
        sql &= "XWebH3_PlateThickness REAL ,"
        sql &= "XWebH3_PlateWidth REAL ,"
        sql &= "XWebH3_PlateLength REAL ,"
        sql &= "XWebH4_mw INTEGER(2) ,"
        sql &= "XWebH4_nw INTEGER(2) ,"
        sql &= "XWebH4_KubiL REAL ,"
        sql &= "XWebH4_pC REAL ,"
        sql &= "XWebH4_pL REAL ,"
        sql &= "XWebH4_e1 REAL ,"
        sql &= "XWebH4_PlateThickness REAL ,"
        sql &= "XWebH4_PlateWidth REAL ,"
        sql &= "XWebH4_PlateLength REAL ,"
        sql &= "YFlange_isZigzag INTEGER(1) ,"
        sql &= "YFlange_nf INTEGER(2) ,"
        sql &= "YFlange_mf INTEGER(2) ,"
        sql &= "YFlange_KubiL REAL ,"
        sql &= "YFlange_g1 REAL ,"
        sql &= "YFlange_g2 REAL ,"
        sql &= "YFlange_pitch REAL ,"
        sql &= "YFlange_e1 REAL ,"
        sql &= "YFlange_OutsideThickness REAL ,"
        sql &= "YFlange_OutsideWidth REAL ,"
        sql &= "YFlange_OutsideLength REAL ,"
        sql &= "YFlange_InsideThickness REAL ,"
        sql &= "YFlange_InsideWidth REAL ,"
        sql &= "YFlange_InsideLength REAL ,"
        sql &= "YWebH3_mw INTEGER(2) ,"
        sql &= "YWebH3_nw INTEGER(2) ,"
        sql &= "YWebH3_KubiL REAL ,"
        sql &= "YWebH3_pC REAL ,"
        sql &= "YWebH3_pL REAL ,"
        sql &= "YWebH3_e1 REAL ,"
        sql &= "YWebH3_PlateThickness REAL ,"
        sql &= "YWebH3_PlateWidth REAL ,"
        sql &= "YWebH3_PlateLength REAL ,"
        sql &= "YWebH4_mw INTEGER(2) ,"
        sql &= "YWebH4_nw INTEGER(2) ,"
        sql &= "YWebH4_KubiL REAL ,"
        sql &= "YWebH4_pC REAL ,"
        sql &= "YWebH4_pL REAL ,"
        sql &= "YWebH4_e1 REAL ,"
        sql &= "YWebH4_PlateThickness REAL ,"
        sql &= "YWebH4_PlateWidth REAL ,"
        sql &= "YWebH4_PlateLength REAL ,"
        ' As in CJJSTA, ActiveFlag ends the statement with the closing parenthesis, so any new
        ' column goes above it.
        sql &= "ActiveFlag INTEGER(1) )"
        Try
            ' _command is the class-wide command object, so its CommandText is replaced here. The
            ' parameters left over from an earlier insert stay attached but are not referenced by
            ' this statement.
            _command.CommandText = sql
            If _command.ExecuteNonQuery < 0 Then
                Call ClearTable("")
            End If
        Catch ex As Exception
            ' Failure is reported only through the Boolean; the exception is discarded.
            ret = False
        End Try
        Return ret

    End Function

    ''' <summary>
    ''' Writes each element of CJTSTAdata from index 1 upward as one CJTSTA row whose ID is that
    ''' index. Returns 0 on success, a SQLite error code, or 10000 for any other exception. Only on
    ''' success does it refresh job info and rewrite the derived arrays through WriteArrays.
    ''' </summary>
    Public Function WriteCJTSTA(CJTSTAdata() As FileFormat.CJTSTAxStructure) As Integer

        Dim errcode As Integer = 0
        Dim sql As String

        ' With AutoAccess set, the method opens the connection here and closes it before returning
        ' on every path. Without it, the method neither opens nor closes, so the caller controls
        ' the connection.
        If AutoAccess = True Then
            Call Open()
        End If
        ' Table creation runs before the empty check, so CJTSTA exists even when no row is
        ' written. The Boolean it returns is not examined.
        Call CreateCjtstaTable()

        ' Nothing, or an array holding only slot 0 (UBound 0), counts as empty. In that case the
        ' method returns 0 without inserting rows and skips UpdateJobInfo and WriteArrays.
        If CJTSTAdata Is Nothing = True OrElse UBound(CJTSTAdata) < 1 Then
            If AutoAccess = True Then
                Call Close()
            End If
            Return errcode
        End If
        ' The column list and the VALUES placeholders below must stay in the same order and
        ' number. Each placeholder must also match a name added to Parameters in the loop, since
        ' SQLite binds them by name.
        sql = "INSERT INTO CJTSTA("
        sql &= "ID,"
        sql &= "Fugo,"
        sql &= "Type,"
        sql &= "BoltKEI,"
        sql &= "BoltMate,"
        sql &= "PlateMM,"
        sql &= "ShapeHX,"
        sql &= "ShapeHY,"
        sql &= "ShapeClearance,"
        sql &= "XFlange_isZigzag,"
        sql &= "XFlange_nf,"
        sql &= "XFlange_mf,"
        sql &= "XFlange_KubiL,"
        sql &= "XFlange_g1,"
        sql &= "XFlange_g2,"
        sql &= "XFlange_pitch,"
        sql &= "XFlange_e1,"
        sql &= "XFlange_OutsideThickness,"
        sql &= "XFlange_OutsideWidth,"
        sql &= "XFlange_OutsideLength,"
        sql &= "XFlange_InsideThickness,"
        sql &= "XFlange_InsideWidth,"
        sql &= "XFlange_InsideLength,"
        sql &= "XWebH3_mw,"
        sql &= "XWebH3_nw,"
        sql &= "XWebH3_KubiL,"
        sql &= "XWebH3_pC,"
        sql &= "XWebH3_pL,"
        sql &= "XWebH3_e1,"
        sql &= "XWebH3_PlateThickness,"
        sql &= "XWebH3_PlateWidth,"
        sql &= "XWebH3_PlateLength,"
        sql &= "XWebH4_mw,"
        sql &= "XWebH4_nw,"
        sql &= "XWebH4_KubiL,"
        sql &= "XWebH4_pC,"
        sql &= "XWebH4_pL,"
        sql &= "XWebH4_e1,"
        sql &= "XWebH4_PlateThickness,"
        sql &= "XWebH4_PlateWidth,"
        sql &= "XWebH4_PlateLength,"
        sql &= "YFlange_isZigzag,"
        sql &= "YFlange_nf,"
        sql &= "YFlange_mf,"
        sql &= "YFlange_KubiL,"
        sql &= "YFlange_g1,"
        sql &= "YFlange_g2,"
        sql &= "YFlange_pitch,"
        sql &= "YFlange_e1,"
        sql &= "YFlange_OutsideThickness,"
        sql &= "YFlange_OutsideWidth,"
        sql &= "YFlange_OutsideLength,"
        sql &= "YFlange_InsideThickness,"
        sql &= "YFlange_InsideWidth,"
        sql &= "YFlange_InsideLength,"
        sql &= "YWebH3_mw,"
        sql &= "YWebH3_nw,"
        sql &= "YWebH3_KubiL,"
        sql &= "YWebH3_pC,"
        sql &= "YWebH3_pL,"
        sql &= "YWebH3_e1,"
        sql &= "YWebH3_PlateThickness,"
        sql &= "YWebH3_PlateWidth,"
        sql &= "YWebH3_PlateLength,"
        sql &= "YWebH4_mw,"
        sql &= "YWebH4_nw,"
        sql &= "YWebH4_KubiL,"
        sql &= "YWebH4_pC,"
        sql &= "YWebH4_pL,"
        sql &= "YWebH4_e1,"
        sql &= "YWebH4_PlateThickness,"
        sql &= "YWebH4_PlateWidth,"
        sql &= "YWebH4_PlateLength,"
        sql &= "ActiveFlag)"
        sql &= " VALUES (  "
        sql &= "@ID,"
        sql &= "@Fugo,"
        sql &= "@Type,"
        sql &= "@BoltKEI,"
        sql &= "@BoltMate,"
        sql &= "@PlateMM,"
        sql &= "@ShapeHX,"
        sql &= "@ShapeHY,"
        sql &= "@ShapeClearance,"
        sql &= "@XFlange_isZigzag,"
        sql &= "@XFlange_nf,"
        sql &= "@XFlange_mf,"
        sql &= "@XFlange_KubiL,"
        sql &= "@XFlange_g1,"
        sql &= "@XFlange_g2,"
        sql &= "@XFlange_pitch,"
        sql &= "@XFlange_e1,"
        sql &= "@XFlange_OutsideThickness,"
        sql &= "@XFlange_OutsideWidth,"
        sql &= "@XFlange_OutsideLength,"
        sql &= "@XFlange_InsideThickness,"
        sql &= "@XFlange_InsideWidth,"
        sql &= "@XFlange_InsideLength,"
        sql &= "@XWebH3_mw,"
        sql &= "@XWebH3_nw,"
        sql &= "@XWebH3_KubiL,"
        sql &= "@XWebH3_pC,"
        sql &= "@XWebH3_pL,"
        sql &= "@XWebH3_e1,"
        sql &= "@XWebH3_PlateThickness,"
        sql &= "@XWebH3_PlateWidth,"
        sql &= "@XWebH3_PlateLength,"
        sql &= "@XWebH4_mw,"
        sql &= "@XWebH4_nw,"
        sql &= "@XWebH4_KubiL,"
        sql &= "@XWebH4_pC,"
        sql &= "@XWebH4_pL,"
        sql &= "@XWebH4_e1,"
        sql &= "@XWebH4_PlateThickness,"
        sql &= "@XWebH4_PlateWidth,"
        sql &= "@XWebH4_PlateLength,"
        sql &= "@YFlange_isZigzag,"
        sql &= "@YFlange_nf,"
        sql &= "@YFlange_mf,"
        sql &= "@YFlange_KubiL,"
        sql &= "@YFlange_g1,"
        sql &= "@YFlange_g2,"
        sql &= "@YFlange_pitch,"
        sql &= "@YFlange_e1,"
        sql &= "@YFlange_OutsideThickness,"
        sql &= "@YFlange_OutsideWidth,"
        sql &= "@YFlange_OutsideLength,"
        sql &= "@YFlange_InsideThickness,"
        sql &= "@YFlange_InsideWidth,"
        sql &= "@YFlange_InsideLength,"
        sql &= "@YWebH3_mw,"
        sql &= "@YWebH3_nw,"
        sql &= "@YWebH3_KubiL,"
        sql &= "@YWebH3_pC,"
        sql &= "@YWebH3_pL,"
        sql &= "@YWebH3_e1,"
        sql &= "@YWebH3_PlateThickness,"
        sql &= "@YWebH3_PlateWidth,"
        sql &= "@YWebH3_PlateLength,"
        sql &= "@YWebH4_mw,"
        sql &= "@YWebH4_nw,"
        sql &= "@YWebH4_KubiL,"
        sql &= "@YWebH4_pC,"
        sql &= "@YWebH4_pL,"
        sql &= "@YWebH4_e1,"
        sql &= "@YWebH4_PlateThickness,"
        sql &= "@YWebH4_PlateWidth,"
        sql &= "@YWebH4_PlateLength,"
        sql &= "@ActiveFlag)"
        Try

            ' Slot 0 is skipped, so an array sized (0..3) produces rows with ID 1, 2 and 3. IDs
            ' follow array positions rather than any count of rows already in the table.
            For i As Integer = 1 To UBound(CJTSTAdata)
                ' Parameters are added by name on every pass. Clearing first stops the previous
                ' element's set from being duplicated alongside the new one.
                _command.Parameters.Clear()
                ' ID is bound as DbType.Int16, while the column is declared INTEGER(4).
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@Fugo", DbType.String).Value = CJTSTAdata(i).Fugo
                _command.Parameters.Add("@Type", DbType.String).Value = CJTSTAdata(i).Type
                _command.Parameters.Add("@BoltKEI", DbType.String).Value = CJTSTAdata(i).BoltKEI
                _command.Parameters.Add("@BoltMate", DbType.String).Value = CJTSTAdata(i).BoltMate
                _command.Parameters.Add("@PlateMM", DbType.Int32).Value = CJTSTAdata(i).PlateMM
                _command.Parameters.Add("@ShapeHX", DbType.Double).Value = CJTSTAdata(i).ShapeHX
                _command.Parameters.Add("@ShapeHY", DbType.Double).Value = CJTSTAdata(i).ShapeHY
                _command.Parameters.Add("@ShapeClearance", DbType.Double).Value = CJTSTAdata(i).ShapeClearance
                ' Flags and counts in the flange and web groups are bound as Int16. Thicknesses,
                ' widths, lengths, gauges and pitches are bound as Double, matching the INTEGER
                ' and REAL columns created above.
                _command.Parameters.Add("@XFlange_isZigzag", DbType.Int16).Value = CJTSTAdata(i).XFlange.isZigzag
                _command.Parameters.Add("@XFlange_nf", DbType.Int16).Value = CJTSTAdata(i).XFlange.nf
                _command.Parameters.Add("@XFlange_mf", DbType.Int16).Value = CJTSTAdata(i).XFlange.mf
                _command.Parameters.Add("@XFlange_KubiL", DbType.Double).Value = CJTSTAdata(i).XFlange.KubiL
                _command.Parameters.Add("@XFlange_g1", DbType.Double).Value = CJTSTAdata(i).XFlange.g1
                _command.Parameters.Add("@XFlange_g2", DbType.Double).Value = CJTSTAdata(i).XFlange.g2
                _command.Parameters.Add("@XFlange_pitch", DbType.Double).Value = CJTSTAdata(i).XFlange.pitch
                _command.Parameters.Add("@XFlange_e1", DbType.Double).Value = CJTSTAdata(i).XFlange.e1
                _command.Parameters.Add("@XFlange_OutsideThickness", DbType.Double).Value = CJTSTAdata(i).XFlange.OutsideThickness
                _command.Parameters.Add("@XFlange_OutsideWidth", DbType.Double).Value = CJTSTAdata(i).XFlange.OutsideWidth
                _command.Parameters.Add("@XFlange_OutsideLength", DbType.Double).Value = CJTSTAdata(i).XFlange.OutsideLength
                _command.Parameters.Add("@XFlange_InsideThickness", DbType.Double).Value = CJTSTAdata(i).XFlange.InsideThickness
                _command.Parameters.Add("@XFlange_InsideWidth", DbType.Double).Value = CJTSTAdata(i).XFlange.InsideWidth
                _command.Parameters.Add("@XFlange_InsideLength", DbType.Double).Value = CJTSTAdata(i).XFlange.InsideLength
                _command.Parameters.Add("@XWebH3_mw", DbType.Int16).Value = CJTSTAdata(i).XWebH3.mw
                ' The nw column is filled from BoltColumnCount, and the e1 column below from
                ' EdgeDistance. For the web groups, column names and structure member names
                ' differ, and this mapping is the only link between them.
                _command.Parameters.Add("@XWebH3_nw", DbType.Int16).Value = CJTSTAdata(i).XWebH3.BoltColumnCount
                _command.Parameters.Add("@XWebH3_KubiL", DbType.Double).Value = CJTSTAdata(i).XWebH3.KubiL
                _command.Parameters.Add("@XWebH3_pC", DbType.Double).Value = CJTSTAdata(i).XWebH3.pC
                _command.Parameters.Add("@XWebH3_pL", DbType.Double).Value = CJTSTAdata(i).XWebH3.pL
                _command.Parameters.Add("@XWebH3_e1", DbType.Double).Value = CJTSTAdata(i).XWebH3.EdgeDistance
                _command.Parameters.Add("@XWebH3_PlateThickness", DbType.Double).Value = CJTSTAdata(i).XWebH3.PlateThickness
                _command.Parameters.Add("@XWebH3_PlateWidth", DbType.Double).Value = CJTSTAdata(i).XWebH3.PlateWidth
                _command.Parameters.Add("@XWebH3_PlateLength", DbType.Double).Value = CJTSTAdata(i).XWebH3.PlateLength
                _command.Parameters.Add("@XWebH4_mw", DbType.Int16).Value = CJTSTAdata(i).XWebH4.mw
                _command.Parameters.Add("@XWebH4_nw", DbType.Int16).Value = CJTSTAdata(i).XWebH4.BoltColumnCount
                _command.Parameters.Add("@XWebH4_KubiL", DbType.Double).Value = CJTSTAdata(i).XWebH4.KubiL
                _command.Parameters.Add("@XWebH4_pC", DbType.Double).Value = CJTSTAdata(i).XWebH4.pC
                _command.Parameters.Add("@XWebH4_pL", DbType.Double).Value = CJTSTAdata(i).XWebH4.pL
                _command.Parameters.Add("@XWebH4_e1", DbType.Double).Value = CJTSTAdata(i).XWebH4.EdgeDistance
                _command.Parameters.Add("@XWebH4_PlateThickness", DbType.Double).Value = CJTSTAdata(i).XWebH4.PlateThickness
                _command.Parameters.Add("@XWebH4_PlateWidth", DbType.Double).Value = CJTSTAdata(i).XWebH4.PlateWidth
                _command.Parameters.Add("@XWebH4_PlateLength", DbType.Double).Value = CJTSTAdata(i).XWebH4.PlateLength
                ' The Y side repeats the X mapping exactly, from YFlange through YWebH4, including
                ' the BoltColumnCount and EdgeDistance substitutions.
                _command.Parameters.Add("@YFlange_isZigzag", DbType.Int16).Value = CJTSTAdata(i).YFlange.isZigzag
                _command.Parameters.Add("@YFlange_nf", DbType.Int16).Value = CJTSTAdata(i).YFlange.nf
                _command.Parameters.Add("@YFlange_mf", DbType.Int16).Value = CJTSTAdata(i).YFlange.mf
                _command.Parameters.Add("@YFlange_KubiL", DbType.Double).Value = CJTSTAdata(i).YFlange.KubiL
                _command.Parameters.Add("@YFlange_g1", DbType.Double).Value = CJTSTAdata(i).YFlange.g1
                _command.Parameters.Add("@YFlange_g2", DbType.Double).Value = CJTSTAdata(i).YFlange.g2
                _command.Parameters.Add("@YFlange_pitch", DbType.Double).Value = CJTSTAdata(i).YFlange.pitch
                _command.Parameters.Add("@YFlange_e1", DbType.Double).Value = CJTSTAdata(i).YFlange.e1
                _command.Parameters.Add("@YFlange_OutsideThickness", DbType.Double).Value = CJTSTAdata(i).YFlange.OutsideThickness
                _command.Parameters.Add("@YFlange_OutsideWidth", DbType.Double).Value = CJTSTAdata(i).YFlange.OutsideWidth
                _command.Parameters.Add("@YFlange_OutsideLength", DbType.Double).Value = CJTSTAdata(i).YFlange.OutsideLength
                _command.Parameters.Add("@YFlange_InsideThickness", DbType.Double).Value = CJTSTAdata(i).YFlange.InsideThickness
                _command.Parameters.Add("@YFlange_InsideWidth", DbType.Double).Value = CJTSTAdata(i).YFlange.InsideWidth
                _command.Parameters.Add("@YFlange_InsideLength", DbType.Double).Value = CJTSTAdata(i).YFlange.InsideLength
                _command.Parameters.Add("@YWebH3_mw", DbType.Int16).Value = CJTSTAdata(i).YWebH3.mw
                _command.Parameters.Add("@YWebH3_nw", DbType.Int16).Value = CJTSTAdata(i).YWebH3.BoltColumnCount
                _command.Parameters.Add("@YWebH3_KubiL", DbType.Double).Value = CJTSTAdata(i).YWebH3.KubiL
                _command.Parameters.Add("@YWebH3_pC", DbType.Double).Value = CJTSTAdata(i).YWebH3.pC
                _command.Parameters.Add("@YWebH3_pL", DbType.Double).Value = CJTSTAdata(i).YWebH3.pL
                _command.Parameters.Add("@YWebH3_e1", DbType.Double).Value = CJTSTAdata(i).YWebH3.EdgeDistance
                _command.Parameters.Add("@YWebH3_PlateThickness", DbType.Double).Value = CJTSTAdata(i).YWebH3.PlateThickness
                _command.Parameters.Add("@YWebH3_PlateWidth", DbType.Double).Value = CJTSTAdata(i).YWebH3.PlateWidth
                _command.Parameters.Add("@YWebH3_PlateLength", DbType.Double).Value = CJTSTAdata(i).YWebH3.PlateLength
                _command.Parameters.Add("@YWebH4_mw", DbType.Int16).Value = CJTSTAdata(i).YWebH4.mw
                _command.Parameters.Add("@YWebH4_nw", DbType.Int16).Value = CJTSTAdata(i).YWebH4.BoltColumnCount
                _command.Parameters.Add("@YWebH4_KubiL", DbType.Double).Value = CJTSTAdata(i).YWebH4.KubiL
                _command.Parameters.Add("@YWebH4_pC", DbType.Double).Value = CJTSTAdata(i).YWebH4.pC
                _command.Parameters.Add("@YWebH4_pL", DbType.Double).Value = CJTSTAdata(i).YWebH4.pL
                _command.Parameters.Add("@YWebH4_e1", DbType.Double).Value = CJTSTAdata(i).YWebH4.EdgeDistance
                _command.Parameters.Add("@YWebH4_PlateThickness", DbType.Double).Value = CJTSTAdata(i).YWebH4.PlateThickness
                _command.Parameters.Add("@YWebH4_PlateWidth", DbType.Double).Value = CJTSTAdata(i).YWebH4.PlateWidth
                _command.Parameters.Add("@YWebH4_PlateLength", DbType.Double).Value = CJTSTAdata(i).YWebH4.PlateLength
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = CJTSTAdata(i).ActiveFlag

                ' The same statement text is assigned on every pass. Only the freshly added
                ' parameter values change from one element to the next.
                _command.CommandText = sql
                ' ExecuteNonQuery returns the number of rows affected, and any positive count is
                ' folded to 0. Because errcode is overwritten on each pass, after the loop it
                ' reflects only the last insert unless an exception ended the loop early.
                errcode = _command.ExecuteNonQuery
                If errcode > 0 Then
                    errcode = 0
                End If
            Next i

        Catch ex As SQLite.SQLiteException
            ' A SQLite failure ends the loop at the failing element. No transaction is begun here,
            ' so rows inserted for earlier elements remain. The SQLite code is returned as is, and
            ' no message is saved.
            errcode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' Any other exception is reported as 10000, with its text kept in _lastErrorMessage
            ' for the caller.
            errcode = 10000
        End Try

        ' _succeeded is only ever cleared in this method, never set back to True.
        If errcode <> 0 Then _succeeded = False

        ' The connection is closed before UpdateJobInfo and WriteArrays run. WriteDetail3DArray,
        ' reached through WriteArrays, opens and closes the connection again on its own when
        ' AutoAccess is set.
        If AutoAccess = True Then
            Call Close()
        End If

        ' The follow-up steps run only when every insert finished with errcode 0. Their results do
        ' not change the value returned.
        If errcode = 0 Then
            Call Me.UpdateJobInfo()
            ' When StaChangePolyCalc1 is True, WriteArrays(False) leaves JobData.PolygonArray
            ' alone and resets only DetailArray to a single empty slot. Otherwise both arrays are
            ' reset and written with no rows, which leaves their tables present but adds nothing
            ' to them.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 = True Then
                Call WriteArrays(False)
            Else
                Call WriteArrays(True)
            End If
        End If
        Return errcode

    End Function

End Class
End Namespace
