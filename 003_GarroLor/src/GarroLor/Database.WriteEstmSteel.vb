Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database


    ' 鉄骨公開建材データ(EstmSteel)
    Public Function WriteEstmSteel(ByVal wdata() As FileFormat.EstmSteelxStructure) As Integer
        ' Status code handed back to the caller. It is 0 for success, 10000 for a general failure,
        ' or the error code from a caught SQLiteException. It is reassigned on every row, so after
        ' the loop it holds the outcome of the last row executed, or of the exception that ended
        ' the loop.
        Dim nRet As Integer = 0
        ' Only this constant table name is concatenated into the SQL text; every row value goes
        ' through a parameter.
        Dim strDatabasename As String = "EstmSteel"
        ' Loop index for the insert loop below. It runs from 1 up to UBound(wdata).
        Dim i As Integer

        ' With AutoAccess off, the caller must already have opened the connection that _command
        ' uses.
        If AutoAccess Then Call Open()
        ' Runs on every call, after the optional Open and before the empty-data check, so every
        ' INSERT below follows it. It sits outside the Try, so any exception it raises reaches the
        ' caller directly instead of becoming a return code.
        Call CreateEstmSteelTable()

        ' Nothing is tested first because UBound on Nothing throws, and OrElse skips UBound in
        ' that case. An array holding only element 0 counts as empty here. It returns 0 without
        ' calling UpdateJobInfo, but the table creation above has already run.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            ' Close is tied to AutoAccess, so the method closes only a connection it opened itself
            ' above. With AutoAccess off, the caller's connection stays open.
            If AutoAccess Then
                Call Close()
            End If
            ' nRet is still 0 here, so a missing array or one with UBound 0 reports success with
            ' nothing inserted. _succeeded is left untouched on this path.
            Return nRet
        End If

        'SQLコマンドを作成
        Dim insertCMD As String = "INSERT INTO " & strDatabasename & "("
        insertCMD &= "ID,"
        insertCMD &= "BuzaiType,"
        insertCMD &= "Fugo,"
        insertCMD &= "Kai,"
        insertCMD &= "X1,"
        insertCMD &= "Y1,"
        insertCMD &= "X2,"
        insertCMD &= "Y2,"
        insertCMD &= "Offset_X1,"
        insertCMD &= "Offset_Y1,"
        insertCMD &= "Offset_X2,"
        insertCMD &= "Offset_Y2,"
        insertCMD &= "Danmen_Keijyo,"
        insertCMD &= "Danmen_Sunpo,"              ' 断面寸法
        insertCMD &= "Danmen_Area,"
        insertCMD &= "Mate,"
        insertCMD &= "Leng,"
        insertCMD &= "LLFlag,"
        insertCMD &= "NN,"
        insertCMD &= "WeightUnit,"
        insertCMD &= "WeightHon,"
        insertCMD &= "Weight,"
        insertCMD &= "Sigu_S,"
        insertCMD &= "Sigu_E,"
        insertCMD &= "TugiteBozai_Hoko,"
        insertCMD &= "TugiteBozai_Sunpo,"
        insertCMD &= "TugiteBozai_h3,"
        insertCMD &= "TugiteBozai_h4,"
        insertCMD &= "TugiteBozai_Mate,"
        insertCMD &= "TugitePlate_FlanOut_Sunpo,"
        insertCMD &= "TugitePlate_FlanOut_t,"
        insertCMD &= "TugitePlate_FlanOut_Mate,"
        insertCMD &= "TugitePlate_FlanOut_WeiPlate,"
        insertCMD &= "TugitePlate_FlanOut_NN,"
        insertCMD &= "TugitePlate_FlanOut_Weight,"
        insertCMD &= "TugitePlate_FlanIn_Sunpo,"
        insertCMD &= "TugitePlate_FlanIn_t,"
        insertCMD &= "TugitePlate_FlanIn_Mate,"
        insertCMD &= "TugitePlate_FlanIn_WeiPlate,"
        insertCMD &= "TugitePlate_FlanIn_NN,"
        insertCMD &= "TugitePlate_FlanIn_Weight,"
        insertCMD &= "TugitePlate_Web_Sunpo,"
        insertCMD &= "TugitePlate_Web_t,"
        insertCMD &= "TugitePlate_Web_Mate,"
        insertCMD &= "TugitePlate_Web_WeiPlate,"
        insertCMD &= "TugitePlate_Web_NN,"
        insertCMD &= "TugitePlate_Web_Weight,"
        insertCMD &= "TugitePlate_WebH4_Sunpo,"
        insertCMD &= "TugitePlate_WebH4_t,"
        insertCMD &= "TugitePlate_WebH4_Mate,"
        insertCMD &= "TugitePlate_WebH4_WeiPlate,"
        insertCMD &= "TugitePlate_WebH4_NN,"
        insertCMD &= "TugitePlate_WebH4_Weight,"
        insertCMD &= "TugitePlate_OneSetWeight,"
        insertCMD &= "TugiteBolt_Flan_Kei,"
        insertCMD &= "TugiteBolt_Flan_KubiLen,"
        insertCMD &= "TugiteBolt_Flan_Mate,"
        insertCMD &= "TugiteBolt_Flan_Matrix,"
        insertCMD &= "TugiteBolt_Flan_MatrixFlag,"
        insertCMD &= "TugiteBolt_Flan_NN,"
        insertCMD &= "TugiteBolt_Web_Kei,"
        insertCMD &= "TugiteBolt_Web_KubiLen,"
        insertCMD &= "TugiteBolt_Web_Mate,"
        insertCMD &= "TugiteBolt_Web_Matrix,"
        insertCMD &= "TugiteBolt_Web_MatrixFlag,"
        insertCMD &= "TugiteBolt_Web_NN,"
        insertCMD &= "TugiteBolt_WebH4_Kei,"
        insertCMD &= "TugiteBolt_WebH4_KubiLen,"
        insertCMD &= "TugiteBolt_WebH4_Mate,"
        insertCMD &= "TugiteBolt_WebH4_Matrix,"
        insertCMD &= "TugiteBolt_WebH4_MatrixFlag,"
        insertCMD &= "TugiteBolt_WebH4_NN)"
        ' Each placeholder carries the same name as its column, one per column, in the same order
        ' as the column list above.
        insertCMD &= " VALUES (  "
        insertCMD &= "@ID,"
        insertCMD &= "@BuzaiType,"
        insertCMD &= "@Fugo,"
        insertCMD &= "@Kai,"
        insertCMD &= "@X1,"
        insertCMD &= "@Y1,"
        insertCMD &= "@X2,"
        insertCMD &= "@Y2,"
        insertCMD &= "@Offset_X1,"
        insertCMD &= "@Offset_Y1,"
        insertCMD &= "@Offset_X2,"
        insertCMD &= "@Offset_Y2,"
        insertCMD &= "@Danmen_Keijyo,"
        insertCMD &= "@Danmen_Sunpo,"
        insertCMD &= "@Danmen_Area,"
        insertCMD &= "@Mate,"
        insertCMD &= "@Leng,"
        insertCMD &= "@LLFlag,"
        insertCMD &= "@NN,"
        insertCMD &= "@WeightUnit,"
        insertCMD &= "@WeightHon,"
        insertCMD &= "@Weight,"
        insertCMD &= "@Sigu_S,"
        insertCMD &= "@Sigu_E,"
        insertCMD &= "@TugiteBozai_Hoko,"
        insertCMD &= "@TugiteBozai_Sunpo,"
        insertCMD &= "@TugiteBozai_h3,"
        insertCMD &= "@TugiteBozai_h4,"
        insertCMD &= "@TugiteBozai_Mate,"
        insertCMD &= "@TugitePlate_FlanOut_Sunpo,"
        insertCMD &= "@TugitePlate_FlanOut_t,"
        insertCMD &= "@TugitePlate_FlanOut_Mate,"
        insertCMD &= "@TugitePlate_FlanOut_WeiPlate,"
        insertCMD &= "@TugitePlate_FlanOut_NN,"
        insertCMD &= "@TugitePlate_FlanOut_Weight,"
        insertCMD &= "@TugitePlate_FlanIn_Sunpo,"
        insertCMD &= "@TugitePlate_FlanIn_t,"
        insertCMD &= "@TugitePlate_FlanIn_Mate,"
        insertCMD &= "@TugitePlate_FlanIn_WeiPlate,"
        insertCMD &= "@TugitePlate_FlanIn_NN,"
        insertCMD &= "@TugitePlate_FlanIn_Weight,"
        insertCMD &= "@TugitePlate_Web_Sunpo,"
        insertCMD &= "@TugitePlate_Web_t,"
        insertCMD &= "@TugitePlate_Web_Mate,"
        insertCMD &= "@TugitePlate_Web_WeiPlate,"
        insertCMD &= "@TugitePlate_Web_NN,"
        insertCMD &= "@TugitePlate_Web_Weight,"
        insertCMD &= "@TugitePlate_WebH4_Sunpo,"
        insertCMD &= "@TugitePlate_WebH4_t,"
        insertCMD &= "@TugitePlate_WebH4_Mate,"
        insertCMD &= "@TugitePlate_WebH4_WeiPlate,"
        insertCMD &= "@TugitePlate_WebH4_NN,"
        insertCMD &= "@TugitePlate_WebH4_Weight,"
        insertCMD &= "@TugitePlate_OneSetWeight,"
        insertCMD &= "@TugiteBolt_Flan_Kei,"
        insertCMD &= "@TugiteBolt_Flan_KubiLen,"
        insertCMD &= "@TugiteBolt_Flan_Mate,"
        insertCMD &= "@TugiteBolt_Flan_Matrix,"
        insertCMD &= "@TugiteBolt_Flan_MatrixFlag,"
        insertCMD &= "@TugiteBolt_Flan_NN,"
        insertCMD &= "@TugiteBolt_Web_Kei,"
        insertCMD &= "@TugiteBolt_Web_KubiLen,"
        insertCMD &= "@TugiteBolt_Web_Mate,"
        insertCMD &= "@TugiteBolt_Web_Matrix,"
        insertCMD &= "@TugiteBolt_Web_MatrixFlag,"
        insertCMD &= "@TugiteBolt_Web_NN,"
        insertCMD &= "@TugiteBolt_WebH4_Kei,"
        insertCMD &= "@TugiteBolt_WebH4_KubiLen,"
        insertCMD &= "@TugiteBolt_WebH4_Mate,"
        insertCMD &= "@TugiteBolt_WebH4_Matrix,"
        insertCMD &= "@TugiteBolt_WebH4_MatrixFlag,"
        insertCMD &= "@TugiteBolt_WebH4_NN)"

        ' An exception on any row ends the loop at once. Rows already executed before it are not
        ' undone here, since this method begins no transaction of its own.
        Try
            ' Index 0 is never written; rows come from elements 1 through UBound, so the array is
            ' treated as 1-based.
            For i = 1 To UBound(wdata)
                ' _command is a class-level field, not created in this method. Its parameters and
                ' text are replaced on every row, so after return it still carries the last row's
                ' parameter values and this INSERT text.
                With _command
                    ' _command is reused for every row, so the previous row's parameters must be
                    ' cleared first. Without this, each row would add a second set of the same 72
                    ' names.
                    .Parameters.Clear()
                    ' Each Add pairs a parameter name with a DbType and assigns the element's
                    ' value. The 72 Add calls match the 72 columns one to one, and the DbType
                    ' given for each field decides whether its value is passed as Int16, Int32,
                    ' Double or String.
                    .Parameters.Add("@ID", DbType.Int32).Value = wdata(i).ID
                    .Parameters.Add("@BuzaiType", DbType.Int16).Value = wdata(i).BuzaiType
                    .Parameters.Add("@Fugo", DbType.String).Value = wdata(i).Fugo
                    .Parameters.Add("@Kai", DbType.Int16).Value = wdata(i).Kai
                    .Parameters.Add("@X1", DbType.Int16).Value = wdata(i).X1
                    .Parameters.Add("@Y1", DbType.Int16).Value = wdata(i).Y1
                    .Parameters.Add("@X2", DbType.Int16).Value = wdata(i).X2
                    .Parameters.Add("@Y2", DbType.Int16).Value = wdata(i).Y2
                    ' The four offsets come from the nested Offset member and are stored as
                    ' separate Offset_X1 to Offset_Y2 columns.
                    .Parameters.Add("@Offset_X1", DbType.Double).Value = wdata(i).Offset.X1
                    .Parameters.Add("@Offset_Y1", DbType.Double).Value = wdata(i).Offset.Y1
                    .Parameters.Add("@Offset_X2", DbType.Double).Value = wdata(i).Offset.X2
                    .Parameters.Add("@Offset_Y2", DbType.Double).Value = wdata(i).Offset.Y2
                    ' Danmen_Keijyo through Weight are read directly from the element rather than
                    ' from a nested group. Each of these fields maps to exactly one column with
                    ' the same name.
                    .Parameters.Add("Danmen_Keijyo", DbType.String).Value = wdata(i).Danmen_Keijyo
                    .Parameters.Add("Danmen_Sunpo", DbType.String).Value = wdata(i).Danmen_Sunpo
                    .Parameters.Add("Danmen_Area", DbType.Double).Value = wdata(i).Danmen_Area
                    .Parameters.Add("Mate", DbType.String).Value = wdata(i).Mate
                    .Parameters.Add("Leng", DbType.Double).Value = wdata(i).Leng
                    .Parameters.Add("LLFlag", DbType.Int16).Value = wdata(i).LLFlag
                    .Parameters.Add("NN", DbType.Int32).Value = wdata(i).NN
                    .Parameters.Add("WeightUnit", DbType.Double).Value = wdata(i).WeightUnit
                    .Parameters.Add("WeightHon", DbType.Double).Value = wdata(i).WeightHon
                    .Parameters.Add("Weight", DbType.Double).Value = wdata(i).Weight
                    ' Nested members are flattened into columns named Parent_Child, for example
                    ' Sigu.S into Sigu_S.
                    .Parameters.Add("Sigu_S", DbType.Int16).Value = wdata(i).Sigu.S
                    .Parameters.Add("Sigu_E", DbType.Int16).Value = wdata(i).Sigu.E
                    ' TugiteBozai supplies five values for the five TugiteBozai_ columns. Hoko is
                    ' Int16, Sunpo and Mate are strings, and h3 and h4 are Double.
                    .Parameters.Add("TugiteBozai_Hoko", DbType.Int16).Value = wdata(i).TugiteBozai.Hoko
                    .Parameters.Add("TugiteBozai_Sunpo", DbType.String).Value = wdata(i).TugiteBozai.Sunpo
                    .Parameters.Add("TugiteBozai_h3", DbType.Double).Value = wdata(i).TugiteBozai.h3
                    .Parameters.Add("TugiteBozai_h4", DbType.Double).Value = wdata(i).TugiteBozai.h4
                    .Parameters.Add("TugiteBozai_Mate", DbType.String).Value = wdata(i).TugiteBozai.Mate
                    ' TugitePlate holds four sub-groups: FlanOut, FlanIn, web and webH4. Each has
                    ' the same six fields (Sunpo, t, Mate, WeiPlate, NN and Weight), so these 24
                    ' columns follow one repeated pattern. The member names web and webH4 feed the
                    ' Web and WebH4 columns.
                    .Parameters.Add("TugitePlate_FlanOut_Sunpo", DbType.String).Value = wdata(i).TugitePlate.FlanOut.Sunpo
                    .Parameters.Add("TugitePlate_FlanOut_t", DbType.Double).Value = wdata(i).TugitePlate.FlanOut.t
                    .Parameters.Add("TugitePlate_FlanOut_Mate", DbType.String).Value = wdata(i).TugitePlate.FlanOut.Mate
                    .Parameters.Add("TugitePlate_FlanOut_WeiPlate", DbType.Double).Value = wdata(i).TugitePlate.FlanOut.WeiPlate
                    .Parameters.Add("TugitePlate_FlanOut_NN", DbType.Int32).Value = wdata(i).TugitePlate.FlanOut.NN
                    .Parameters.Add("TugitePlate_FlanOut_Weight", DbType.Double).Value = wdata(i).TugitePlate.FlanOut.Weight
                    .Parameters.Add("TugitePlate_FlanIn_Sunpo", DbType.String).Value = wdata(i).TugitePlate.FlanIn.Sunpo
                    .Parameters.Add("TugitePlate_FlanIn_t", DbType.Double).Value = wdata(i).TugitePlate.FlanIn.t
                    .Parameters.Add("TugitePlate_FlanIn_Mate", DbType.String).Value = wdata(i).TugitePlate.FlanIn.Mate
                    .Parameters.Add("TugitePlate_FlanIn_WeiPlate", DbType.Double).Value = wdata(i).TugitePlate.FlanIn.WeiPlate
                    .Parameters.Add("TugitePlate_FlanIn_NN", DbType.Int32).Value = wdata(i).TugitePlate.FlanIn.NN
                    .Parameters.Add("TugitePlate_FlanIn_Weight", DbType.Double).Value = wdata(i).TugitePlate.FlanIn.Weight
                    .Parameters.Add("TugitePlate_Web_Sunpo", DbType.String).Value = wdata(i).TugitePlate.web.Sunpo
                    .Parameters.Add("TugitePlate_Web_t", DbType.Double).Value = wdata(i).TugitePlate.web.t
                    .Parameters.Add("TugitePlate_Web_Mate", DbType.String).Value = wdata(i).TugitePlate.web.Mate
                    .Parameters.Add("TugitePlate_Web_WeiPlate", DbType.Double).Value = wdata(i).TugitePlate.web.WeiPlate
                    .Parameters.Add("TugitePlate_Web_NN", DbType.Int32).Value = wdata(i).TugitePlate.web.NN
                    .Parameters.Add("TugitePlate_Web_Weight", DbType.Double).Value = wdata(i).TugitePlate.web.Weight
                    .Parameters.Add("TugitePlate_WebH4_Sunpo", DbType.String).Value = wdata(i).TugitePlate.webH4.Sunpo
                    .Parameters.Add("TugitePlate_WebH4_t", DbType.Double).Value = wdata(i).TugitePlate.webH4.t
                    .Parameters.Add("TugitePlate_WebH4_Mate", DbType.String).Value = wdata(i).TugitePlate.webH4.Mate
                    .Parameters.Add("TugitePlate_WebH4_WeiPlate", DbType.Double).Value = wdata(i).TugitePlate.webH4.WeiPlate
                    .Parameters.Add("TugitePlate_WebH4_NN", DbType.Int32).Value = wdata(i).TugitePlate.webH4.NN
                    .Parameters.Add("TugitePlate_WebH4_Weight", DbType.Double).Value = wdata(i).TugitePlate.webH4.Weight
                    ' OneSetWeight belongs to TugitePlate itself rather than to one of its four
                    ' sub-groups. It therefore produces a single column whose name has no third
                    ' part.
                    .Parameters.Add("TugitePlate_OneSetWeight", DbType.Double).Value = wdata(i).TugitePlate.OneSetWeight
                    ' TugiteBolt repeats the grouped pattern with three sub-groups: Flan, web and
                    ' webH4. Each gives Kei, KubiLen, Mate, Matrix, MatrixFlag and NN, for 18
                    ' columns. Matrix is passed as a String while MatrixFlag is Int16.
                    .Parameters.Add("TugiteBolt_Flan_Kei", DbType.String).Value = wdata(i).TugiteBolt.Flan.Kei
                    .Parameters.Add("TugiteBolt_Flan_KubiLen", DbType.Double).Value = wdata(i).TugiteBolt.Flan.KubiLen
                    .Parameters.Add("TugiteBolt_Flan_Mate", DbType.String).Value = wdata(i).TugiteBolt.Flan.Mate
                    .Parameters.Add("TugiteBolt_Flan_Matrix", DbType.String).Value = wdata(i).TugiteBolt.Flan.Matrix
                    .Parameters.Add("TugiteBolt_Flan_MatrixFlag", DbType.Int16).Value = wdata(i).TugiteBolt.Flan.MatrixFlag
                    .Parameters.Add("TugiteBolt_Flan_NN", DbType.Int32).Value = wdata(i).TugiteBolt.Flan.NN
                    .Parameters.Add("TugiteBolt_Web_Kei", DbType.String).Value = wdata(i).TugiteBolt.web.Kei
                    .Parameters.Add("TugiteBolt_Web_KubiLen", DbType.Double).Value = wdata(i).TugiteBolt.web.KubiLen
                    .Parameters.Add("TugiteBolt_Web_Mate", DbType.String).Value = wdata(i).TugiteBolt.web.Mate
                    .Parameters.Add("TugiteBolt_Web_Matrix", DbType.String).Value = wdata(i).TugiteBolt.web.Matrix
                    .Parameters.Add("TugiteBolt_Web_MatrixFlag", DbType.Int16).Value = wdata(i).TugiteBolt.web.MatrixFlag
                    .Parameters.Add("TugiteBolt_Web_NN", DbType.Int32).Value = wdata(i).TugiteBolt.web.NN
                    .Parameters.Add("TugiteBolt_WebH4_Kei", DbType.String).Value = wdata(i).TugiteBolt.webH4.Kei
                    .Parameters.Add("TugiteBolt_WebH4_KubiLen", DbType.Double).Value = wdata(i).TugiteBolt.webH4.KubiLen
                    .Parameters.Add("TugiteBolt_WebH4_Mate", DbType.String).Value = wdata(i).TugiteBolt.webH4.Mate
                    .Parameters.Add("TugiteBolt_WebH4_Matrix", DbType.String).Value = wdata(i).TugiteBolt.webH4.Matrix
                    .Parameters.Add("TugiteBolt_WebH4_MatrixFlag", DbType.Int16).Value = wdata(i).TugiteBolt.webH4.MatrixFlag
                    .Parameters.Add("TugiteBolt_WebH4_NN", DbType.Int32).Value = wdata(i).TugiteBolt.webH4.NN

                    ' The same SQL text is assigned on every pass; only the parameter values
                    ' change from row to row.
                    .CommandText = insertCMD
                    ' Worked example: with UBound(wdata) = 3, this runs three times, for elements
                    ' 1, 2 and 3. If each call inserts one row, nRet becomes 1 and is then mapped
                    ' back to 0 after every call, so the method ends with 0.
                    nRet = .ExecuteNonQuery()

                    ' ExecuteNonQuery returns the number of rows changed. One inserted row maps to
                    ' 0, and zero rows maps to the general code 10000.
                    If nRet > 0 Then
                        nRet = 0
                    Else
                        nRet = 10000
                    End If
                End With
            Next
        Catch ex As SQLiteException
            ' The SQLite error code itself becomes the return value, so callers may see codes
            ' other than 0 and 10000.
            nRet = ex.ErrorCode
        Catch ex As Exception
            ' Only this branch records a message. The SQLiteException branch above leaves
            ' _lastErrorMessage as it was, so when the return value is an SQLite code, the stored
            ' message is whatever was last written there.
            _lastErrorMessage = ex.Message
            ' Any exception that is not an SQLiteException collapses to the same 10000 used for an
            ' insert that changed zero rows. The caller cannot tell these two cases apart from the
            ' return value alone.
            nRet = 10000
        End Try

        ' _succeeded is only ever cleared in this method, never set to True, so a failure stays
        ' recorded until other code resets it.
        If nRet <> 0 Then
            ' Any nonzero result clears the flag, whether it is 10000 or an SQLite error code. A
            ' result of 0 leaves the flag as it was.
            _succeeded = False
        End If

        ' With AutoAccess on, the connection is closed on both return paths, after success and
        ' after a caught exception. Exceptions from Open or CreateEstmSteelTable happen outside
        ' the Try and skip this Close.
        If AutoAccess Then Call Close()

        ' UpdateJobInfo runs only when every step above ended with nRet at 0. It is called after
        ' Close, so with AutoAccess on it no longer has this method's connection.
        If nRet = 0 Then
            ' This is not reached on the early return for empty data. UpdateJobInfo therefore runs
            ' only after at least one row was executed and the final nRet is 0.
            Call UpdateJobInfo()
        End If

        ' The value is 0, 10000, or the ErrorCode of a caught SQLiteException. A 0 can also mean
        ' that nothing was written, through the empty-data return above, or that a row which
        ' changed zero rows was followed by a successful one.
        Return nRet
    End Function

End Class
End Namespace
