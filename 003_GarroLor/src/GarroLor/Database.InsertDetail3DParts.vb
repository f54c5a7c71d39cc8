Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database



    ''' <summary>
    ''' Makes sure Detail3DKisoKuiBlock exists before InsertKisoKuiBlocks writes to it, and may
    ''' clear old rows for the given bzType. It returns True whenever no exception occurs, including
    ''' when the table already existed, and returns False only from the Catch. The table has the
    ''' same 18 columns that InsertKisoKuiBlocks inserts, one for one.
    ''' </summary>
    Private Function CreateKisoKuiBlockTable(ByVal bzType As Integer) As Boolean

        Dim sql As String
        Dim result As Boolean

        ' Only the Catch changes result. Call discards any value that ClearTable or DeleteRows
        ' returns, so only an exception turns the result to False.
        result = True

        ' The statement is built by appending pieces that each end in a comma, and the closing
        ' parenthesis arrives with the key clause. A new column goes before that clause and also
        ' needs a matching column, placeholder and parameter in InsertKisoKuiBlocks. SQL keywords
        ' are case-insensitive, so the mixed-case "If Not EXISTS" is accepted.
        sql = "CREATE TABLE  If Not EXISTS Detail3DKisoKuiBlock( "
        sql += "RecID Integer(8) ,"
        sql += "TekID Integer(4) ,"
        sql += "BlockID Integer(4) ,"
        sql += "BzType Integer(2) ,"
        sql += "Bui Integer(1) ,"
        sql += "Ltype Integer(1) ,"
        sql += "PointNum Integer(4) ,"
        ' Three coordinate triples follow, then R and Deg, all REAL. InsertKisoKuiBlocks binds
        ' each of them as a Double from the block field of the same name.
        sql += "X1 REAL ,"
        sql += "Y1 REAL ,"
        sql += "Z1 REAL ,"
        sql += "X2 REAL ,"
        sql += "Y2 REAL ,"
        sql += "Z2 REAL ,"
        sql += "X3 REAL ,"
        sql += "Y3 REAL ,"
        sql += "Z3 REAL ,"
        sql += "R REAL ,"
        sql += "Deg REAL,"
        ' Row identity is (RecID, TekID, BlockID), so inserting the same block again without
        ' clearing fails with a constraint error. SQLite ignores the size in type names such as
        ' Integer(8), so these columns get integer affinity with no length limit.
        sql += "Primary Key(RecID,TekID,BlockID))"

        Try

            _command.CommandText = sql


            ' Old rows are cleared only when ExecuteNonQuery returns less than zero. Any other
            ' return leaves existing rows untouched.
            If _command.ExecuteNonQuery() < 0 Then

                ' BzType 0 empties the whole table. Any other value deletes only rows of that
                ' BzType and keeps other types' data. bzType is an Integer, so 5 gives the
                ' condition " BzType = 5" with no quoting needed.
                If bzType = 0 Then
                    '基本モードの場合

                    Call ClearTable("Detail3DKisoKuiBlock")

                Else
                    '差し込みの場合

                    Dim condition As String '条件式
                    condition = " BzType = " & bzType
                    Call DeleteRows("Detail3DKisoKuiBlock", condition)

                End If


            End If



        Catch ex As Exception
            ' Failures return False without recording anything in _lastErrorMessage.
            result = False

        End Try

        Return result

    End Function


    ''' <summary>
    ''' Makes sure Detail3DSolid exists for InsertSolids and may clear old rows of the given bzType,
    ''' using the same steps and return rule as CreateKisoKuiBlockTable. Its eight columns are
    ''' exactly the eight that InsertSolids lists.
    ''' </summary>
    Private Function CreateSolidTable(ByVal bzType As Integer) As Boolean

        Dim sql As String
        Dim result As Boolean

        result = True

        '3DSolid（建方用鉄骨の３Dソリッドデータテーブル）
        sql = "CREATE TABLE  If Not EXISTS Detail3DSolid( "
        sql += "RecID Integer(8) ,"
        sql += "TekID Integer(2) ,"
        ' SQLite does not enforce the 24 in TEXT(24), so longer parent names are stored whole.
        sql += "ParentName TEXT(24) ,"
        sql += "SolID Integer(8) ,"
        sql += "BzType Integer(2) ,"
        sql += "PointNum Integer(4) ,"
        ' PointFlag is REAL and receives a Double. The type name Boolean has no special meaning in
        ' SQLite and gives the column numeric affinity. InsertSolids binds PointNot with
        ' DbType.Boolean.
        sql += "PointFlag REAL ,"
        sql += "PointNot Boolean ,"
        ' ParentName is part of the key, so the same RecID, TekID and SolID may appear once per
        ' parent name, for example under both "TeiSolid1" and "TeiSolid2".
        sql += "Primary Key(RecID,TekID,ParentName,SolID))"

        Try

            _command.CommandText = sql

            ' Same clearing rule as the pile block table: a whole clear for BzType 0, otherwise
            ' only rows of the given BzType.
            If _command.ExecuteNonQuery() < 0 Then

                If bzType = 0 Then
                    '基本モードの場合

                    Call ClearTable("Detail3DSolid")

                Else
                    '差し込みの場合
                    Dim condition As String '条件式
                    condition = " BzType = " & bzType
                    Call DeleteRows("Detail3DSolid", condition)

                End If


            End If



        Catch ex As Exception
            ' As in the other create methods, the exception is dropped and only False is returned.
            result = False

        End Try

        Return result


    End Function


    ''' <summary>
    ''' Makes sure Detail3DPlate exists and may clear rows of the given bzType, using the same steps
    ''' and return rule as the other create methods. Its key has the same four parts as
    ''' Detail3DSolid, so plate rows are numbered by SolID within one RecID, TekID and parent name.
    ''' </summary>
    Private Function CreatePlateTable(ByVal bzType As Integer) As Boolean

        Dim sql As String
        Dim result As Boolean

        result = True


        sql = "CREATE TABLE  If Not EXISTS Detail3DPlate( "
        sql += "RecID Integer(8) ,"
        sql += "TekID Integer(2) ,"
        sql += "ParentName TEXT(24) ,"
        sql += "SolID Integer(8) ,"
        sql += "BzType Integer(2) ,"
        sql += "PosFlag Integer(4) ,"
        ' SQLite does not enforce the lengths on Kei and PlateSize, so strings of any length are
        ' kept.
        sql += "Kei TEXT(3) ,"
        sql += "PlateSize TEXT(48) ,"
        sql += "PlateType Integer(2) ,"
        sql += "PointNum Integer(4) ,"
        sql += "Primary Key(RecID,TekID,ParentName,SolID))"

        Try

            _command.CommandText = sql

            'Plateテーブル（建方用 鉄骨プレートデータテーブル）
            If _command.ExecuteNonQuery() < 0 Then

                If bzType = 0 Then
                    '基本モードの場合

                    Call ClearTable("Detail3DPlate")

                Else
                    '差し込みの場合
                    Dim condition As String '条件式
                    condition = " BzType = " & bzType
                    Call DeleteRows("Detail3DPlate", condition)

                End If


            End If

        Catch ex As Exception
            ' False is returned with no message, as in the other create methods.
            result = False

        End Try

        Return result


    End Function
    ''' <summary>
    ''' Makes sure Detail3DPoint exists and may clear rows of the given bzType, using the same steps
    ''' and return rule as the other create methods. Each row is one vertex with X, Y and Z. The key
    ''' adds PointID to the four owner parts that the solid and plate tables use.
    ''' </summary>
    Private Function CreatePointTable(ByVal bzType As Integer) As Boolean

        Dim sql As String
        Dim result As Boolean

        result = True


        '3DPoint（建方用ソリッド、プレートの頂点データテーブル）
        sql = "CREATE TABLE  If Not EXISTS Detail3DPoint( "
        sql += "RecID Integer(8),"
        sql += "TekID Integer(2),"
        sql += "ParentName TEXT(24),"
        sql += "SolID Integer(8),"
        sql += "PointID Integer(4),"
        sql += "X REAL ,"
        sql += "Y REAL ,"
        sql += "Z REAL ,"
        ' BzType sits outside the key, so two rows that differ only in BzType cannot both be
        ' stored.
        sql += "BzType Integer(2) ,"
        ' A vertex is unique per owner (RecID, TekID, ParentName, SolID) and PointID.
        sql += "Primary Key(RecID,TekID,ParentName,SolID,PointID))"

        Try

            _command.CommandText = sql


            If _command.ExecuteNonQuery() < 0 Then

                If bzType = 0 Then
                    '基本モードの場合

                    Call ClearTable("Detail3DPoint")

                Else
                    '差し込みの場合
                    Dim condition As String '条件式
                    condition = " BzType = " & bzType
                    Call DeleteRows("Detail3DPoint", condition)

                End If


            End If

        Catch ex As Exception
            result = False

        End Try

        Return result


    End Function

    ''' <summary>
    ''' Saves each hoop or stirrup record as one Detail3DHoopStp row, then the solids that record
    ''' holds. recId and bzType go on every row. parentName is not written to this table. It is only
    ''' passed to InsertSolids together with the record's index as TekID, so all solids from one
    ''' call share that parent name. Returns 0 on success, otherwise the code of the first failure.
    ''' </summary>
    Private Function InsertHoopStps(ByVal bzType As Integer, ByVal recId As Integer, ByVal parentName As String, ByVal hoopStps As FileFormat.Detail3DHoopStpxStructure()) As Integer
        Dim sql As String
        Dim result As Integer = 0


        ' The column list and the VALUES list must keep the same count and order, or SQLite
        ' rejects the statement. Each placeholder also needs a parameter of the same name, added
        ' in the loop below.
        sql = "INSERT INTO Detail3DHoopStp("
        sql += "RecID,"
        sql += "HoopStpID,"
        sql += "HoopStpKind,"
        sql += "X1,"
        sql += "Y1,"
        sql += "Z1,"
        sql += "X2,"
        sql += "Y2,"
        sql += "Z2,"
        sql += "X3,"
        sql += "Y3,"
        sql += "Z3,"
        sql += "X4,"
        sql += "Y4,"
        sql += "Z4,"
        sql += "X5,"
        sql += "Y5,"
        sql += "Z5,"
        sql += "X6,"
        sql += "Y6,"
        sql += "Z6,"
        sql += "X7,"
        sql += "Y7,"
        sql += "Z7,"
        sql += "X8,"
        sql += "Y8,"
        sql += "Z8,"
        sql += "TekMark,"
        sql += "Kei,"
        sql += "Mate,"
        sql += "SpFlag,"
        sql += "Typ,"
        ' PIT and Typ are column names. They receive the record's Pitch and Type fields further
        ' down.
        sql += "PIT,"
        sql += "Num,"
        sql += "BzType)"

        sql += " VALUES (  "
        sql += "@RecID,"
        sql += "@HoopStpID,"
        sql += "@HoopStpKind,"
        sql += "@X1,"
        sql += "@Y1,"
        sql += "@Z1,"
        sql += "@X2,"
        sql += "@Y2,"
        sql += "@Z2,"
        sql += "@X3,"
        sql += "@Y3,"
        sql += "@Z3,"
        sql += "@X4,"
        sql += "@Y4,"
        sql += "@Z4,"
        sql += "@X5,"
        sql += "@Y5,"
        sql += "@Z5,"
        sql += "@X6,"
        sql += "@Y6,"
        sql += "@Z6,"
        sql += "@X7,"
        sql += "@Y7,"
        sql += "@Z7,"
        sql += "@X8,"
        sql += "@Y8,"
        sql += "@Z8,"
        sql += "@TekMark,"
        sql += "@Kei,"
        sql += "@Mate,"
        sql += "@SpFlag,"
        sql += "@Typ,"
        sql += "@PIT,"
        sql += "@Num,"
        sql += "@BzType)"


        Try

            Dim i As Integer
            ' Arrays are treated as 1-based: element 0 is never saved, and i becomes HoopStpID, so
            ' array order fixes the stored IDs. An array whose upper bound is 0 saves nothing. A
            ' Nothing array makes UBound throw, which returns 10000.
            For i = 1 To UBound(hoopStps)
                ' Clearing first drops the previous row's values and any parameters that nested
                ' saves left on the shared command, so only this row's values are bound.
                _command.Parameters.Clear()
                _command.Parameters.Add("@RecID", DbType.Int32).Value = recId
                ' HoopStpID is the array position, not a value carried by the record.
                _command.Parameters.Add("@HoopStpID", DbType.Int16).Value = i
                _command.Parameters.Add("@HoopStpKind", DbType.Int16).Value = hoopStps(i).HoopStpKind
                ' Points must hold indexes 1 to 8. A shorter or missing Points array throws and
                ' returns 10000. This method opens no transaction, so rows written before the
                ' failure stay unless a caller rolls back.
                _command.Parameters.Add("@X1", DbType.Double).Value = hoopStps(i).Points(1).x
                _command.Parameters.Add("@Y1", DbType.Double).Value = hoopStps(i).Points(1).y
                _command.Parameters.Add("@Z1", DbType.Double).Value = hoopStps(i).Points(1).z
                _command.Parameters.Add("@X2", DbType.Double).Value = hoopStps(i).Points(2).x
                _command.Parameters.Add("@Y2", DbType.Double).Value = hoopStps(i).Points(2).y
                _command.Parameters.Add("@Z2", DbType.Double).Value = hoopStps(i).Points(2).z
                _command.Parameters.Add("@X3", DbType.Double).Value = hoopStps(i).Points(3).x
                _command.Parameters.Add("@Y3", DbType.Double).Value = hoopStps(i).Points(3).y
                _command.Parameters.Add("@Z3", DbType.Double).Value = hoopStps(i).Points(3).z
                _command.Parameters.Add("@X4", DbType.Double).Value = hoopStps(i).Points(4).x
                _command.Parameters.Add("@Y4", DbType.Double).Value = hoopStps(i).Points(4).y
                _command.Parameters.Add("@Z4", DbType.Double).Value = hoopStps(i).Points(4).z
                _command.Parameters.Add("@X5", DbType.Double).Value = hoopStps(i).Points(5).x
                _command.Parameters.Add("@Y5", DbType.Double).Value = hoopStps(i).Points(5).y
                _command.Parameters.Add("@Z5", DbType.Double).Value = hoopStps(i).Points(5).z
                _command.Parameters.Add("@X6", DbType.Double).Value = hoopStps(i).Points(6).x
                _command.Parameters.Add("@Y6", DbType.Double).Value = hoopStps(i).Points(6).y
                _command.Parameters.Add("@Z6", DbType.Double).Value = hoopStps(i).Points(6).z
                _command.Parameters.Add("@X7", DbType.Double).Value = hoopStps(i).Points(7).x
                _command.Parameters.Add("@Y7", DbType.Double).Value = hoopStps(i).Points(7).y
                _command.Parameters.Add("@Z7", DbType.Double).Value = hoopStps(i).Points(7).z
                _command.Parameters.Add("@X8", DbType.Double).Value = hoopStps(i).Points(8).x
                _command.Parameters.Add("@Y8", DbType.Double).Value = hoopStps(i).Points(8).y
                _command.Parameters.Add("@Z8", DbType.Double).Value = hoopStps(i).Points(8).z
                _command.Parameters.Add("@TekMark", DbType.String).Value = hoopStps(i).TekMark
                _command.Parameters.Add("@Kei", DbType.String).Value = hoopStps(i).Kei
                _command.Parameters.Add("@Mate", DbType.String).Value = hoopStps(i).Mate
                _command.Parameters.Add("@SpFlag", DbType.Int16).Value = hoopStps(i).SpFlag
                ' Field and column names differ here: the record's Type fills Typ and its Pitch
                ' fills PIT.
                _command.Parameters.Add("@Typ", DbType.Int16).Value = hoopStps(i).Type
                _command.Parameters.Add("@PIT", DbType.Int16).Value = hoopStps(i).Pitch
                _command.Parameters.Add("@Num", DbType.Int16).Value = hoopStps(i).Num
                ' bzType is bound as Int32 here, while the pile tables bind their BzType as Int16.
                ' SQLite stores both as integers.
                _command.Parameters.Add("@BzType", DbType.Int32).Value = bzType

                ' Child calls below reuse _command and replace its text and parameters, so the
                ' insert text has to be set again on every pass before executing.
                _command.CommandText = sql


                ' If the insert throws, for example when a row is rejected, control jumps to the
                ' Catch blocks and the remaining records are not written.
                result = _command.ExecuteNonQuery()

                ' ExecuteNonQuery returns the rows inserted, normally 1. Any positive count is
                ' folded to 0, so 0 means success to callers.
                If 0 < result Then
                    result = 0
                End If

                ' Nested saves run after this row's insert and before the next row is built. They
                ' catch their own errors, and a failing child ends this loop with its return
                ' code kept in result.
                If hoopStps(i).Solids IsNot Nothing Then
                    ' result now holds the child's code. When InsertSolids returns 0 the loop goes
                    ' on, and the next record's insert overwrites result.
                    result = InsertSolids(bzType, parentName, recId, i, hoopStps(i).Solids)
                    If result <> 0 Then Exit For
                End If


            Next

        Catch ex As SQLiteException
            ' A SQLite failure returns its error code without touching _lastErrorMessage, so that
            ' field may still hold an earlier message.
            result = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' Any other exception, such as an index outside an array, stores its message before
            ' 10000 is returned.
            result = 10000

        End Try

        ' Returns 0 on success, a SQLite error code, or 10000 for any other exception.
        Return result
    End Function

    ''' <summary>
    ''' Saves each main bar record as a Detail3DShukin row, with its array position as ShukinID. It
    ''' then saves up to five child sets in a fixed order: main points, TeiSolid1, TeiSolid2, Plate1
    ''' and Plate2, skipping any set that is Nothing. The first child that returns non-zero stops
    ''' the loop, and rows already written are not removed here.
    ''' </summary>
    Private Function InsertShukins(ByVal bzType As Integer, ByVal recId As Integer, ByVal shukins As FileFormat.Detail3DShukinxStructure()) As Integer
        Dim sql As String
        Dim result As Integer = 0


        sql = "INSERT INTO Detail3DShukin("
        sql += "RecID,"
        sql += "ShukinID,"
        sql += "TekMark,"
        sql += "Kei,"
        sql += "Mate,"
        sql += "MainPointNum,"
        sql += "MainPointFlag,"
        sql += "MainPointNot,"
        sql += "MainVecX,"
        sql += "MainVecY,"
        sql += "MainVecZ,"
        sql += "MainOrgDataBui,"
        sql += "MainOrgDataRot,"
        sql += "TeiIndex,"
        sql += "TeiDanmenFlag,"
        sql += "TeiBlock1N,"
        sql += "TeiBlock2N,"
        sql += "PlateFlg1,"
        sql += "PlateFlg2,"
        sql += "BzType)"

        sql += " VALUES (  "
        sql += "@RecID,"
        sql += "@ShukinID,"
        sql += "@TekMark,"
        sql += "@Kei,"
        sql += "@Mate,"
        sql += "@MainPointNum,"
        sql += "@MainPointFlag,"
        sql += "@MainPointNot,"
        sql += "@MainVecX,"
        sql += "@MainVecY,"
        sql += "@MainVecZ,"
        sql += "@MainOrgDataBui,"
        sql += "@MainOrgDataRot,"
        sql += "@TeiIndex,"
        sql += "@TeiDanmenFlag,"
        sql += "@TeiBlock1N,"
        sql += "@TeiBlock2N,"
        sql += "@PlateFlg1,"
        sql += "@PlateFlg2,"
        sql += "@BzType)"

        Try

            Dim i As Integer


            ' This is the same 1-based loop as in InsertHoopStps. An array with upper bound 0
            ' writes nothing and returns 0.
            For i = 1 To UBound(shukins)

                _command.Parameters.Clear()
                _command.Parameters.Add("@RecID", DbType.Int32).Value = recId
                _command.Parameters.Add("@ShukinID", DbType.Int16).Value = i
                _command.Parameters.Add("@TekMark", DbType.String).Value = shukins(i).TekMark
                _command.Parameters.Add("@Kei", DbType.String).Value = shukins(i).Kei
                _command.Parameters.Add("@Mate", DbType.String).Value = shukins(i).Mate
                ' MainPointNum, MainPointNot and the other flag fields are bound as Int16, while
                ' MainPointFlag and MainOrgDataRot go in as Double. MainPointNot is an Int16 here,
                ' whereas InsertSolids binds its PointNot as Boolean.
                _command.Parameters.Add("@MainPointNum", DbType.Int16).Value = shukins(i).MainPointNum
                _command.Parameters.Add("@MainPointFlag", DbType.Double).Value = shukins(i).MainPointFlag
                _command.Parameters.Add("@MainPointNot", DbType.Int16).Value = shukins(i).MainPointNot
                _command.Parameters.Add("@MainVecX", DbType.Double).Value = shukins(i).MainVecX
                _command.Parameters.Add("@MainVecY", DbType.Double).Value = shukins(i).MainVecY
                _command.Parameters.Add("@MainVecZ", DbType.Double).Value = shukins(i).MainVecZ
                _command.Parameters.Add("@MainOrgDataBui", DbType.Int16).Value = shukins(i).MainOrgDataBui
                _command.Parameters.Add("@MainOrgDataRot", DbType.Double).Value = shukins(i).MainOrgDataRot
                ' TeiIndex and TeiDanmenFlag are the only Int32 fields of this record. The block
                ' counts and plate flags are Int16.
                _command.Parameters.Add("@TeiIndex", DbType.Int32).Value = shukins(i).TeiIndex
                _command.Parameters.Add("@TeiDanmenFlag", DbType.Int32).Value = shukins(i).TeiDanmenFlag
                _command.Parameters.Add("@TeiBlock1N", DbType.Int16).Value = shukins(i).TeiBlock1N
                _command.Parameters.Add("@TeiBlock2N", DbType.Int16).Value = shukins(i).TeiBlock2N
                _command.Parameters.Add("@PlateFlg1", DbType.Int16).Value = shukins(i).PlateFlg1
                _command.Parameters.Add("@PlateFlg2", DbType.Int16).Value = shukins(i).PlateFlg2
                _command.Parameters.Add("@BzType", DbType.Int32).Value = bzType

                _command.CommandText = sql

                ' A positive row count is folded to 0 below, so a main bar with no child sets
                ' leaves result at 0.
                result = _command.ExecuteNonQuery()

                If 0 < result Then
                    result = 0
                End If

                If shukins(i).MainPoints IsNot Nothing Then
                    ' Main bar points are passed with the table name as owner and 1 as the last
                    ' index.
                    result = SavePoints(bzType, "Detail3DShukin", recId, i, 1, shukins(i).MainPoints)
                    If result <> 0 Then Exit For
                End If


                ' The two solid sets and two plate sets of one main bar share RecID and ShukinID.
                ' Their distinct parent names keep the SolID sequences, each starting at 1, from
                ' colliding on the key.
                If shukins(i).TeiSolid1 IsNot Nothing Then
                    result = InsertSolids(bzType, "TeiSolid1", recId, i, shukins(i).TeiSolid1)
                    If result <> 0 Then Exit For
                End If
                If shukins(i).TeiSolid2 IsNot Nothing Then
                    result = InsertSolids(bzType, "TeiSolid2", recId, i, shukins(i).TeiSolid2)
                    If result <> 0 Then Exit For
                End If
                ' Plate sets go to SavePlates with the same argument order as InsertSolids:
                ' bzType, parent name, recId, the bar index and the array.
                If shukins(i).Plate1 IsNot Nothing Then
                    result = SavePlates(bzType, "Plate1", recId, i, shukins(i).Plate1)
                    If result <> 0 Then Exit For
                End If

                If shukins(i).Plate2 IsNot Nothing Then
                    result = SavePlates(bzType, "Plate2", recId, i, shukins(i).Plate2)
                    If result <> 0 Then Exit For
                End If
            Next

        Catch ex As SQLiteException
            ' As in InsertHoopStps, this branch returns only the code and records no message.
            result = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Saves each sub hoop record as a Detail3DSubHoopStp row, with FukuID set to its array
    ''' position. It then saves up to six point lists under fixed names, in this order: ST_XYZ1,
    ''' ED_XYZ1, Info_XYZ1, ST_XYZ2, ED_XYZ2 and Info_XYZ2. The first non-zero result stops the
    ''' loop. This level has no solids or plates.
    ''' </summary>
    Private Function InsertSubHoopStps(ByVal bzType As Integer, ByVal recId As Integer, ByVal subHoopStps As FileFormat.Detail3DSubHoopStpxStructure()) As Integer
        Dim sql As String
        Dim result As Integer = 0


        sql = "INSERT INTO Detail3DSubHoopStp("
        sql += "RecID,"
        sql += "FukuID,"
        sql += "Num1,"
        sql += "Mate,"
        sql += "Num2,"
        sql += "BzType)"

        sql += " VALUES (  "
        sql += "@RecID,"
        sql += "@FukuID,"
        sql += "@Num1,"
        sql += "@Mate,"
        sql += "@Num2,"
        sql += "@BzType)"

        Try

            Dim i As Integer


            For i = 1 To UBound(subHoopStps)

                _command.Parameters.Clear()
                _command.Parameters.Add("@RecID", DbType.Int32).Value = recId
                ' Like the other IDs in this file, FukuID is the loop index and not a field of the
                ' record.
                _command.Parameters.Add("@FukuID", DbType.Int16).Value = i
                _command.Parameters.Add("@Num1", DbType.Int16).Value = subHoopStps(i).Num1
                _command.Parameters.Add("@Mate", DbType.String).Value = subHoopStps(i).Mate
                _command.Parameters.Add("@Num2", DbType.Int16).Value = subHoopStps(i).Num2
                _command.Parameters.Add("@BzType", DbType.Int32).Value = bzType

                _command.CommandText = sql

                result = _command.ExecuteNonQuery()

                If 0 < result Then
                    result = 0
                End If

                ' Each of the six point lists is passed under its own name with the same recId,
                ' sub hoop index and 1, so only the name separates them.
                If subHoopStps(i).StartPoints1 IsNot Nothing Then
                    result = SavePoints(bzType, "ST_XYZ1", recId, i, 1, subHoopStps(i).StartPoints1)
                    If result <> 0 Then Exit For
                End If


                If subHoopStps(i).EndPoints1 IsNot Nothing Then
                    result = SavePoints(bzType, "ED_XYZ1", recId, i, 1, subHoopStps(i).EndPoints1)
                    If result <> 0 Then Exit For
                End If

                ' The Info lists are passed under names equal to their field names, while the
                ' start and end lists use the short ST_ and ED_ names. Only these string literals
                ' reach SavePoints, so renaming a field leaves the names passed to SavePoints
                ' unchanged.
                If subHoopStps(i).Info_XYZ1 IsNot Nothing Then
                    result = SavePoints(bzType, "Info_XYZ1", recId, i, 1, subHoopStps(i).Info_XYZ1)
                    If result <> 0 Then Exit For
                End If


                If subHoopStps(i).StartPoints2 IsNot Nothing Then
                    result = SavePoints(bzType, "ST_XYZ2", recId, i, 1, subHoopStps(i).StartPoints2)
                    If result <> 0 Then Exit For
                End If


                If subHoopStps(i).EndPoints2 IsNot Nothing Then
                    result = SavePoints(bzType, "ED_XYZ2", recId, i, 1, subHoopStps(i).EndPoints2)
                    If result <> 0 Then Exit For
                End If

                If subHoopStps(i).Info_XYZ2 IsNot Nothing Then
                    result = SavePoints(bzType, "Info_XYZ2", recId, i, 1, subHoopStps(i).Info_XYZ2)
                    If result <> 0 Then Exit For
                End If
            Next

        Catch ex As SQLiteException
            result = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' The message is kept only for non-SQLite exceptions, matching the other insert
            ' methods.
            result = 10000

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Saves each pile sub record as a Detail3DKisoKuiSub row, then its blocks. No bzType is passed
    ''' in, so the type comes from each record. Example: recId 7 with two subs holding three and two
    ''' blocks gives sub rows with TekID 1 and 2. The block keys are (7,1,1), (7,1,2), (7,1,3),
    ''' (7,2,1) and (7,2,2).
    ''' </summary>
    Private Function InsertKisoKuiSubs(ByVal recId As Integer, ByVal subs As FileFormat.Detail3DKisoKuiSubxStructure()) As Integer
        Dim sql As String
        Dim result As Integer = 0


        sql = "INSERT INTO Detail3DKisoKuiSub("
        sql += "RecID,"
        sql += "TekID,"
        sql += "BzType,"
        sql += "ID,"
        sql += "Kei,"
        sql += "BlockN)"

        sql += " VALUES (  "
        sql += "@RecID,"
        sql += "@TekID,"
        sql += "@BzType,"
        sql += "@ID,"
        sql += "@Kei,"
        sql += "@BlockN)"

        Try

            Dim i As Integer


            For i = 1 To UBound(subs)

                _command.Parameters.Clear()
                _command.Parameters.Add("@RecID", DbType.Int32).Value = recId
                _command.Parameters.Add("@TekID", DbType.Int16).Value = i
                ' BzType comes from each record, not from a caller argument, so subs and their
                ' blocks can carry different types in one save. Clearing by BzType then removes
                ' only blocks whose own BzType matches.
                _command.Parameters.Add("@BzType", DbType.Int16).Value = subs(i).BzType
                ' ID and BlockN are written as the record holds them. BlockN is stored separately
                ' from the length of the Blocks array handed on below.
                _command.Parameters.Add("@ID", DbType.Int16).Value = subs(i).ID
                _command.Parameters.Add("@Kei", DbType.String).Value = subs(i).Kei
                _command.Parameters.Add("@BlockN", DbType.Int16).Value = subs(i).BlockN


                _command.CommandText = sql

                result = _command.ExecuteNonQuery()

                If 0 < result Then
                    result = 0
                End If

                If subs(i).Blocks IsNot Nothing Then
                    ' The sub's position i becomes the TekID of its blocks, so reordering subs
                    ' changes the keys of their blocks.
                    result = InsertKisoKuiBlocks(recId, i, subs(i).Blocks)
                    If result <> 0 Then Exit For
                End If

            Next

        Catch ex As SQLiteException
            ' A SQLite error in this method or in a block insert that it catches itself ends up as
            ' the returned code.
            result = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Saves the blocks of one pile sub into Detail3DKisoKuiBlock, the table that
    ''' CreateKisoKuiBlockTable prepares, filling all 18 of its columns. tekId is the sub's index
    ''' from InsertKisoKuiSubs and stays the same for the whole call, while i gives BlockID. Each
    ''' block's vertex list goes to SavePoints right after that block's row.
    ''' </summary>
    Private Function InsertKisoKuiBlocks(ByVal recId As Integer, ByVal tekId As Integer, ByVal blocks As FileFormat.Detail3DKisoKuiSubxStructure.Detail3DKisoKuiSubxBlock()) As Integer
        Dim sql As String
        Dim result As Integer = 0


        sql = "INSERT INTO Detail3DKisoKuiBlock("
        sql += "RecID,"
        sql += "TekID,"
        sql += "BlockID,"
        sql += "BzType,"
        sql += "Bui,"
        sql += "Ltype,"
        sql += "PointNum,"
        sql += "X1,"
        sql += "Y1,"
        sql += "Z1,"
        sql += "X2,"
        sql += "Y2,"
        sql += "Z2,"
        sql += "X3,"
        sql += "Y3,"
        sql += "Z3,"
        sql += "R,"
        sql += "Deg)"

        sql += " VALUES (  "
        sql += "@RecID,"
        sql += "@TekID,"
        sql += "@BlockID,"
        sql += "@BzType,"
        sql += "@Bui,"
        sql += "@Ltype,"
        sql += "@PointNum,"
        sql += "@X1,"
        sql += "@Y1,"
        sql += "@Z1,"
        sql += "@X2,"
        sql += "@Y2,"
        sql += "@Z2,"
        sql += "@X3,"
        sql += "@Y3,"
        sql += "@Z3,"
        sql += "@R,"
        sql += "@Deg)"

        Try

            Dim i As Integer


            ' This is the same 1-based loop as the other insert methods. A block array with upper
            ' bound 0 adds nothing and returns 0.
            For i = 1 To UBound(blocks)

                _command.Parameters.Clear()
                _command.Parameters.Add("@RecID", DbType.Int32).Value = recId
                _command.Parameters.Add("@TekID", DbType.Int16).Value = tekId
                ' BlockID restarts at 1 for each sub, which is unique only together with RecID and
                ' TekID.
                _command.Parameters.Add("@BlockID", DbType.Int16).Value = i
                _command.Parameters.Add("@BzType", DbType.Int16).Value = blocks(i).BzType
                _command.Parameters.Add("@Bui", DbType.Int16).Value = blocks(i).Bui
                _command.Parameters.Add("@Ltype", DbType.Int16).Value = blocks(i).Ltype
                _command.Parameters.Add("@PointNum", DbType.Int16).Value = blocks(i).PointNum
                ' The block holds its three points as flat fields, unlike the hoop records, which
                ' keep eight points in a Points array. These map directly to X1 through Z3 of the
                ' table.
                _command.Parameters.Add("@X1", DbType.Double).Value = blocks(i).X1
                _command.Parameters.Add("@Y1", DbType.Double).Value = blocks(i).Y1
                _command.Parameters.Add("@Z1", DbType.Double).Value = blocks(i).Z1
                _command.Parameters.Add("@X2", DbType.Double).Value = blocks(i).X2
                _command.Parameters.Add("@Y2", DbType.Double).Value = blocks(i).Y2
                _command.Parameters.Add("@Z2", DbType.Double).Value = blocks(i).Z2
                _command.Parameters.Add("@X3", DbType.Double).Value = blocks(i).X3
                _command.Parameters.Add("@Y3", DbType.Double).Value = blocks(i).Y3
                _command.Parameters.Add("@Z3", DbType.Double).Value = blocks(i).Z3
                _command.Parameters.Add("@R", DbType.Double).Value = blocks(i).R
                _command.Parameters.Add("@Deg", DbType.Double).Value = blocks(i).Deg


                _command.CommandText = sql

                result = _command.ExecuteNonQuery()

                If 0 < result Then
                    result = 0
                End If

                If blocks(i).Points IsNot Nothing Then
                    ' The block's own BzType is passed on with its points, together with the sub
                    ' index and the block index.
                    result = SavePoints(blocks(i).BzType, "Detail3DKisoKuiBlock", recId, tekId, i, blocks(i).Points)
                    If result <> 0 Then Exit For
                End If

            Next

        Catch ex As SQLiteException
            ' Because of Exit For, only the first failing block's code is returned.
            result = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Saves one set of solids into Detail3DSolid, filling all eight columns, then the points of
    ''' each solid. InsertHoopStps calls it with its caller's parent name and the hoop index as
    ''' tekId. InsertShukins calls it with "TeiSolid1" or "TeiSolid2" and the bar index. Example:
    ''' recId 3, bar 2 and two TeiSolid1 solids give keys (3, 2, "TeiSolid1", 1) and (3, 2,
    ''' "TeiSolid1", 2).
    ''' </summary>
    Private Function InsertSolids(ByVal bzType As Integer, ByVal parentName As String, ByVal recId As Integer, ByVal tekId As Integer, ByVal solids As FileFormat.Detail3DSolidxStructure()) As Integer
        Dim sql As String
        Dim result As Integer = 0


        sql = "INSERT INTO Detail3DSolid("
        sql += "RecID,"
        sql += "TekID,"
        sql += "ParentName,"
        sql += "SolID,"
        sql += "BzType,"
        sql += "PointNum,"
        sql += "PointFlag,"
        sql += "PointNot)"

        sql += " VALUES (  "
        sql += "@RecID,"
        sql += "@TekID,"
        sql += "@ParentName,"
        sql += "@SolID,"
        sql += "@BzType,"
        sql += "@PointNum,"
        sql += "@PointFlag,"
        sql += "@PointNot)"

        Try

            Dim i As Integer
            For i = 1 To UBound(solids)
                _command.Parameters.Clear()
                _command.Parameters.Add("@RecID", DbType.Int32).Value = recId
                _command.Parameters.Add("@TekID", DbType.Int16).Value = tekId
                _command.Parameters.Add("@ParentName", DbType.String).Value = parentName
                ' SolID restarts at 1 for each call, so uniqueness relies on RecID, TekID and
                ' ParentName differing between calls.
                _command.Parameters.Add("@SolID", DbType.Int32).Value = i
                ' Every solid in the call gets the caller's bzType, whereas pile blocks use their
                ' own BzType field.
                _command.Parameters.Add("@BzType", DbType.Int16).Value = bzType
                _command.Parameters.Add("@PointNum", DbType.Int16).Value = solids(i).PointNum
                _command.Parameters.Add("@PointFlag", DbType.Double).Value = solids(i).PointFlag
                ' PointNot is bound as Boolean, and the column declared as Boolean stores it as a
                ' number.
                _command.Parameters.Add("@PointNot", DbType.Boolean).Value = solids(i).PointNot

                _command.CommandText = sql

                result = _command.ExecuteNonQuery()

                If 0 < result Then
                    result = 0
                End If

                If solids(i).Points IsNot Nothing Then
                    ' The owner name passed for points joins the parent name and the table name,
                    ' for example "TeiSolid1" gives "TeiSolid1Detail3DSolid".
                    result = SavePoints(bzType, parentName & "Detail3DSolid", recId, tekId, i, solids(i).Points)
                    If result <> 0 Then Exit For
                End If

            Next

        Catch ex As SQLiteException
            ' A duplicate key, for example the same parent name saved twice for one RecID and
            ' TekID, is returned as a SQLite error code.
            result = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000

        End Try

        ' 0 is returned both for an array with nothing past index 0 and when every solid and its
        ' points are saved.
        Return result
    End Function


End Class

End Namespace
