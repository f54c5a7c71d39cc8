' Stores one row of list-sheet settings in an SQLite table through the class's shared command
' object. The settings are 37 sheet on/off flags plus FirstFlag and ZeroViewFlag. When AutoAccess
' is set, the method opens the connection itself and closes it before returning; otherwise it
' works on whatever connection state the caller has set up. The table-creation call runs before
' anything is inserted, and a Nothing argument stops right after it. Failures come back as a
' numeric code and clear _succeeded, and UpdateJobInfo is called only after a write that
' succeeded.
Option Explicit On

Imports System.Data.SQLite
Imports SCraftLib4


Namespace GarroLor
    Partial Public Class Database

        '------------------------------------------------------------------------------------------------
        '　機能：　構造諸元集計表設定の書き込み
        '　引数：　KonkyoListSet　： 構造諸元集計表設定
        '　戻値：　エラー番号（0：正常）
        '------------------------------------------------------------------------------------------------
        Public Function WriteKonkyoListSet(KonkyoListSet As FileFormat.KonkyoListSetxStructure) As Integer

            ' Starting at 0 means the Nothing path further down reports success, even though it
            ' writes no row and skips UpdateJobInfo.
            Dim ern As Integer = 0
            Dim sql As String

            Dim TblName As String

            TblName = "KonkyoListSet"

            ' Open and the matching Close below depend on the same AutoAccess flag, so every
            ' return path must repeat the Close check to keep them paired.
            If AutoAccess = True Then
                Open()
            End If

            ' CreateKonkyoListSetTable is called before the Nothing check, so it runs even on
            ' calls that end up inserting nothing.
            CreateKonkyoListSetTable()

            ' With no settings object there is nothing to bind, so the method closes what it
            ' opened and returns 0 without touching _succeeded.
            If KonkyoListSet Is Nothing = True Then

                If AutoAccess = True Then
                    Close()
                End If

                Return ern
            End If

            ' データベースに設定データを書き込む
            sql = "INSERT INTO " + TblName + "("

            ' The column list and the VALUES list must name the same 39 fields in the same
            ' positions. SQLite pairs each column with a placeholder by position, while the
            ' parameters are bound to placeholders by name.
            sql = sql + "FirstFlag,"
            sql += "SheetOnOffConc4,"
            sql += "SheetOnOffConc5,"
            sql += "SheetOnOffConc6,"
            sql += "SheetOnOffConc7,"
            sql += "SheetOnOffConc8,"
            sql += "SheetOnOffConc9,"
            sql += "SheetOnOffConc10,"
            sql += "SheetOnOffConc11,"
            sql += "SheetOnOffConc12,"
            sql += "SheetOnOffConc13,"
            sql += "SheetOnOffConc14,"
            sql += "SheetOnOffConc15,"
            sql += "SheetOnOffRebar4,"
            sql += "SheetOnOffRebar5,"
            sql += "SheetOnOffRebar6,"
            sql += "SheetOnOffRebar7,"
            sql += "SheetOnOffRebar8,"
            sql += "SheetOnOffRebar9,"
            sql += "SheetOnOffRebar10,"
            sql += "SheetOnOffRebar11,"
            sql += "SheetOnOffRebar12,"
            sql += "SheetOnOffRebar13,"
            sql += "SheetOnOffRebar14,"
            sql += "SheetOnOffRebar15,"
            sql += "SheetOnOffRebar16,"
            sql += "SheetOnOffRebar17,"
            sql += "SheetOnOffRebar18,"
            sql += "SheetOnOffRebar19,"
            sql += "SheetOnOffRebar20,"
            sql += "SheetOnOffSteel10,"
            sql += "SheetOnOffSteel11,"
            sql += "SheetOnOffSteel12,"
            sql += "SheetOnOffSteel13,"
            sql += "SheetOnOffSteel14,"
            sql += "SheetOnOffSteel15,"
            sql += "SheetOnOffSteel16,"
            sql += "ZeroViewFlag,"
            ' SheetOnOffRebar21 sits after ZeroViewFlag in both lists rather than next to the
            ' other rebar flags. A new column must take the same slot in both lists, or the values
            ' land in the wrong columns.
            sql += "SheetOnOffRebar21)"

            ' The values are named placeholders filled from bound parameters, so no setting value
            ' is ever concatenated into the SQL text.
            sql += " VALUES (  "
            sql = sql + "@FirstFlag,"
            sql += "@SheetOnOffConc4,"
            sql += "@SheetOnOffConc5,"
            sql += "@SheetOnOffConc6,"
            sql += "@SheetOnOffConc7,"
            sql += "@SheetOnOffConc8,"
            sql += "@SheetOnOffConc9,"
            sql += "@SheetOnOffConc10,"
            sql += "@SheetOnOffConc11,"
            sql += "@SheetOnOffConc12,"
            sql += "@SheetOnOffConc13,"
            sql += "@SheetOnOffConc14,"
            sql += "@SheetOnOffConc15,"
            sql += "@SheetOnOffRebar4,"
            sql += "@SheetOnOffRebar5,"
            sql += "@SheetOnOffRebar6,"
            sql += "@SheetOnOffRebar7,"
            sql += "@SheetOnOffRebar8,"
            sql += "@SheetOnOffRebar9,"
            sql += "@SheetOnOffRebar10,"
            sql += "@SheetOnOffRebar11,"
            sql += "@SheetOnOffRebar12,"
            sql += "@SheetOnOffRebar13,"
            sql += "@SheetOnOffRebar14,"
            sql += "@SheetOnOffRebar15,"
            sql += "@SheetOnOffRebar16,"
            sql += "@SheetOnOffRebar17,"
            sql += "@SheetOnOffRebar18,"
            sql += "@SheetOnOffRebar19,"
            sql += "@SheetOnOffRebar20,"
            sql += "@SheetOnOffSteel10,"
            sql += "@SheetOnOffSteel11,"
            sql += "@SheetOnOffSteel12,"
            sql += "@SheetOnOffSteel13,"
            sql += "@SheetOnOffSteel14,"
            sql += "@SheetOnOffSteel15,"
            sql += "@SheetOnOffSteel16,"
            sql += "@ZeroViewFlag,"
            sql += "@SheetOnOffRebar21)"


            Try

                ' _command is shared by the class, so parameters left over from an earlier
                ' statement must be removed. Without this, the new Add calls would sit next to
                ' stale ones with the same names.
                _command.Parameters.Clear()
                ' Every flag is bound as DbType.Int16, so each property value must fit that range.
                ' A value outside it makes the conversion or execution throw, and the catch blocks
                ' below turn that into an error code.
                _command.Parameters.Add("@FirstFlag", System.Data.DbType.Int16).Value = KonkyoListSet.FirstFlag
                _command.Parameters.Add("@SheetOnOffConc4", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffConc4
                _command.Parameters.Add("@SheetOnOffConc5", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffConc5
                _command.Parameters.Add("@SheetOnOffConc6", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffConc6
                _command.Parameters.Add("@SheetOnOffConc7", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffConc7
                _command.Parameters.Add("@SheetOnOffConc8", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffConc8
                _command.Parameters.Add("@SheetOnOffConc9", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffConc9
                _command.Parameters.Add("@SheetOnOffConc10", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffConc10
                _command.Parameters.Add("@SheetOnOffConc11", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffConc11
                _command.Parameters.Add("@SheetOnOffConc12", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffConc12
                _command.Parameters.Add("@SheetOnOffConc13", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffConc13
                _command.Parameters.Add("@SheetOnOffConc14", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffConc14
                _command.Parameters.Add("@SheetOnOffConc15", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffConc15
                _command.Parameters.Add("@SheetOnOffRebar4", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar4
                _command.Parameters.Add("@SheetOnOffRebar5", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar5
                _command.Parameters.Add("@SheetOnOffRebar6", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar6
                _command.Parameters.Add("@SheetOnOffRebar7", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar7
                _command.Parameters.Add("@SheetOnOffRebar8", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar8
                _command.Parameters.Add("@SheetOnOffRebar9", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar9
                _command.Parameters.Add("@SheetOnOffRebar10", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar10
                _command.Parameters.Add("@SheetOnOffRebar11", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar11
                _command.Parameters.Add("@SheetOnOffRebar12", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar12
                _command.Parameters.Add("@SheetOnOffRebar13", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar13
                _command.Parameters.Add("@SheetOnOffRebar14", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar14
                _command.Parameters.Add("@SheetOnOffRebar15", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar15
                _command.Parameters.Add("@SheetOnOffRebar16", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar16
                _command.Parameters.Add("@SheetOnOffRebar17", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar17
                _command.Parameters.Add("@SheetOnOffRebar18", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar18
                _command.Parameters.Add("@SheetOnOffRebar19", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar19
                _command.Parameters.Add("@SheetOnOffRebar20", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar20
                _command.Parameters.Add("@SheetOnOffSteel10", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffSteel10
                _command.Parameters.Add("@SheetOnOffSteel11", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffSteel11
                _command.Parameters.Add("@SheetOnOffSteel12", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffSteel12
                _command.Parameters.Add("@SheetOnOffSteel13", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffSteel13
                _command.Parameters.Add("@SheetOnOffSteel14", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffSteel14
                _command.Parameters.Add("@SheetOnOffSteel15", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffSteel15
                _command.Parameters.Add("@SheetOnOffSteel16", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffSteel16
                _command.Parameters.Add("@ZeroViewFlag", System.Data.DbType.Int16).Value = KonkyoListSet.ZeroViewFlag
                _command.Parameters.Add("@SheetOnOffRebar21", System.Data.DbType.Int16).Value = KonkyoListSet.SheetOnOffRebar21

                ' The command text is assigned only after all parameters are bound, and
                ' ExecuteNonQuery then runs both together.
                _command.CommandText = sql
                ' ExecuteNonQuery returns the number of rows affected, so a normal single-row
                ' insert gives 1, which is then mapped to 0.
                ern = _command.ExecuteNonQuery()

                ' Any positive row count counts as success. A count of 0 or less means the insert
                ' changed nothing, so the method reports the generic code 10000.
                If ern > 0 Then
                    ern = 0
                Else
                    _succeeded = False
                    ern = 10000
                End If

            Catch ex As System.Data.SQLite.SQLiteException
                ' For SQLite failures the driver's own error code becomes the return value
                ' unchanged, and no message is saved into _lastErrorMessage here.
                ern = ex.ErrorCode
                _succeeded = False
            Catch ex As Exception
                ' Any other exception keeps its message for later inspection and is reported with
                ' the same generic code 10000 used for an insert that affected no rows.
                _lastErrorMessage = ex.Message
                ern = 10000
                _succeeded = False
            End Try

            ' This Close runs after both the normal path and either catch, so a connection the
            ' method opened itself is closed again even when the insert failed.
            If AutoAccess = True Then
                Close()
            End If

            ' Job information is updated only when the final code is 0. The call comes after the
            ' connection has already been closed when AutoAccess is set.
            If ern = 0 Then
                Call UpdateJobInfo()
            End If

            ' The caller receives 0 on success, the SQLite error code for driver errors, or 10000
            ' for other failures and inserts that affected no rows.
            Return ern

        End Function


    End Class
End Namespace
