' Loads rows of the EstmSteel table from SQLite into a 1-based array of EstmSteelxStructure
' records. The function sizes the array from the table's row count via GetRecordNumber. It then
' runs a query on the shared _command, which is the whole table by default or a caller-supplied
' SELECT, and copies each non-null column by name into the matching field or nested member. When
' AutoAccess is set, the connection is opened before reading and closed on each exit path. The
' result is 0 on success or an error code, and on failure _succeeded is cleared.
Imports System.Data.SQLite
Imports SCLib4

Namespace GarroLor
Partial Public Class Database

    '=========================================================================================
    '   Database
    Function ReadEstmSteel(ByRef rdatas() As FileFormat.EstmSteelxStructure, Optional ByVal whereinfo As String = "SELECT * FROM EstmSteel") As Integer
        Dim i, cnt As Integer
        Dim ferr As Integer = 0
        Dim dr As SQLiteDataReader = Nothing
        Dim tablename As String = "EstmSteel"

        ' Any array the caller passed in is discarded, so on the empty-table return the caller
        ' gets a one-element array.
        ReDim rdatas(0)

        ' With AutoAccess off, the caller must already have opened the connection that _command
        ' uses.
        If AutoAccess Then Open()

        ' The count uses the whole table with an empty condition, independent of whereinfo, so the
        ' array is sized for every row even when the query filters.
        cnt = GetRecordNumber(tablename, "")

        ' An empty table is not an error: it returns 0 without running the query and without
        ' touching _succeeded.
        If cnt < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If

        ' ReDim with cnt gives indexes 0 to cnt, and records occupy 1 to cnt while slot 0 stays
        ' unfilled; for example, 5 rows gives 6 elements with 1 to 5 allocated.
        ReDim rdatas(cnt)
        For i = 1 To cnt
            rdatas(i) = New FileFormat.EstmSteelxStructure
        Next


        Try
            _command.CommandText = whereinfo
            dr = _command.ExecuteReader()

            ' cnt is reused here as the 1-based write index into rdatas.
            cnt = 1
            While True
                dr.Read()
                If Not dr.HasRows Then Exit While

                With rdatas(cnt)
                    For i = 0 To dr.FieldCount - 1
                        ' NULL columns are skipped, so those members keep whatever the New
                        ' instance initialised them to.
                        If dr.IsDBNull(i) = False Then
                            Dim k As String = dr.GetName(i)
                            ' Matching is by column name, so column order in the query does not
                            ' matter, unlisted column names are ignored, and a query selecting
                            ' only some columns fills only those members.
                            Select Case k
                                Case "ID" : .ID = CInt(dr("ID"))
                                Case "BuzaiType" : .BuzaiType = CInt(dr("BuzaiType"))
                                Case "Fugo" : .Fugo = CStr(dr("Fugo"))
                                Case "Kai" : .Kai = CInt(dr("Kai"))
                                Case "X1" : .X1 = CInt(dr("X1"))
                                Case "Y1" : .Y1 = CInt(dr("Y1"))
                                Case "X2" : .X2 = CInt(dr("X2"))
                                Case "Y2" : .Y2 = CInt(dr("Y2"))
                                ' Flattened column names map to nested members by splitting on the
                                ' underscore, so Offset_X1 goes to .Offset.X1. The Sigu,
                                ' TugiteBozai, TugitePlate and TugiteBolt columns below follow the
                                ' same pattern.
                                Case "Offset_X1" : .Offset.X1 = CDbl(dr("Offset_X1"))
                                Case "Offset_Y1" : .Offset.Y1 = CDbl(dr("Offset_Y1"))
                                Case "Offset_X2" : .Offset.X2 = CDbl(dr("Offset_X2"))
                                Case "Offset_Y2" : .Offset.Y2 = CDbl(dr("Offset_Y2"))
                                Case "Danmen_Keijyo" : .Danmen_Keijyo = CStr(dr("Danmen_Keijyo"))
                                Case "Danmen_Sunpo" : .Danmen_Sunpo = CStr(dr("Danmen_Sunpo"))
                                Case "Danmen_Area" : .Danmen_Area = CDbl(dr("Danmen_Area"))
                                Case "Mate" : .Mate = CStr(dr("Mate"))
                                Case "Leng" : .Leng = CDbl(dr("Leng"))
                                Case "LLFlag" : .LLFlag = CInt(dr("LLFlag"))
                                Case "NN" : .NN = CInt(dr("NN"))
                                Case "WeightUnit" : .WeightUnit = CDbl(dr("WeightUnit"))
                                Case "WeightHon" : .WeightHon = CDbl(dr("WeightHon"))
                                Case "Weight" : .Weight = CDbl(dr("Weight"))
                                Case "Sigu_S" : .Sigu.S = CInt(dr("Sigu_S"))
                                Case "Sigu_E" : .Sigu.E = CInt(dr("Sigu_E"))
                                Case "TugiteBozai_Hoko" : .TugiteBozai.Hoko = CInt(dr("TugiteBozai_Hoko"))
                                Case "TugiteBozai_Sunpo" : .TugiteBozai.Sunpo = CStr(dr("TugiteBozai_Sunpo"))
                                Case "TugiteBozai_h3" : .TugiteBozai.h3 = CDbl(dr("TugiteBozai_h3"))
                                Case "TugiteBozai_h4" : .TugiteBozai.h4 = CDbl(dr("TugiteBozai_h4"))
                                Case "TugiteBozai_Mate" : .TugiteBozai.Mate = CStr(dr("TugiteBozai_Mate"))
                                ' Three-part names map two levels deep, so
                                ' TugitePlate_FlanOut_Sunpo goes to .TugitePlate.FlanOut.Sunpo.
                                ' Columns spelled Web are stored in the lowercase web and webH4
                                ' members.
                                Case "TugitePlate_FlanOut_Sunpo" : .TugitePlate.FlanOut.Sunpo = CStr(dr("TugitePlate_FlanOut_Sunpo"))
                                Case "TugitePlate_FlanOut_t" : .TugitePlate.FlanOut.t = CDbl(dr("TugitePlate_FlanOut_t"))
                                Case "TugitePlate_FlanOut_Mate" : .TugitePlate.FlanOut.Mate = CStr(dr("TugitePlate_FlanOut_Mate"))
                                Case "TugitePlate_FlanOut_WeiPlate" : .TugitePlate.FlanOut.WeiPlate = CDbl(dr("TugitePlate_FlanOut_WeiPlate"))
                                Case "TugitePlate_FlanOut_NN" : .TugitePlate.FlanOut.NN = CInt(dr("TugitePlate_FlanOut_NN"))
                                Case "TugitePlate_FlanOut_Weight" : .TugitePlate.FlanOut.Weight = CDbl(dr("TugitePlate_FlanOut_Weight"))
                                Case "TugitePlate_FlanIn_Sunpo" : .TugitePlate.FlanIn.Sunpo = CStr(dr("TugitePlate_FlanIn_Sunpo"))
                                Case "TugitePlate_FlanIn_t" : .TugitePlate.FlanIn.t = CDbl(dr("TugitePlate_FlanIn_t"))
                                Case "TugitePlate_FlanIn_Mate" : .TugitePlate.FlanIn.Mate = CStr(dr("TugitePlate_FlanIn_Mate"))
                                Case "TugitePlate_FlanIn_WeiPlate" : .TugitePlate.FlanIn.WeiPlate = CDbl(dr("TugitePlate_FlanIn_WeiPlate"))
                                Case "TugitePlate_FlanIn_NN" : .TugitePlate.FlanIn.NN = CInt(dr("TugitePlate_FlanIn_NN"))
                                Case "TugitePlate_FlanIn_Weight" : .TugitePlate.FlanIn.Weight = CDbl(dr("TugitePlate_FlanIn_Weight"))
                                Case "TugitePlate_Web_Sunpo" : .TugitePlate.web.Sunpo = CStr(dr("TugitePlate_Web_Sunpo"))
                                Case "TugitePlate_Web_t" : .TugitePlate.web.t = CDbl(dr("TugitePlate_Web_t"))
                                Case "TugitePlate_Web_Mate" : .TugitePlate.web.Mate = CStr(dr("TugitePlate_Web_Mate"))
                                Case "TugitePlate_Web_WeiPlate" : .TugitePlate.web.WeiPlate = CDbl(dr("TugitePlate_Web_WeiPlate"))
                                Case "TugitePlate_Web_NN" : .TugitePlate.web.NN = CInt(dr("TugitePlate_Web_NN"))
                                Case "TugitePlate_Web_Weight" : .TugitePlate.web.Weight = CDbl(dr("TugitePlate_Web_Weight"))
                                Case "TugitePlate_WebH4_Sunpo" : .TugitePlate.webH4.Sunpo = CStr(dr("TugitePlate_WebH4_Sunpo"))
                                Case "TugitePlate_WebH4_t" : .TugitePlate.webH4.t = CDbl(dr("TugitePlate_WebH4_t"))
                                Case "TugitePlate_WebH4_Mate" : .TugitePlate.webH4.Mate = CStr(dr("TugitePlate_WebH4_Mate"))
                                Case "TugitePlate_WebH4_WeiPlate" : .TugitePlate.webH4.WeiPlate = CDbl(dr("TugitePlate_WebH4_WeiPlate"))
                                Case "TugitePlate_WebH4_NN" : .TugitePlate.webH4.NN = CInt(dr("TugitePlate_WebH4_NN"))
                                Case "TugitePlate_WebH4_Weight" : .TugitePlate.webH4.Weight = CDbl(dr("TugitePlate_WebH4_Weight"))
                                Case "TugitePlate_OneSetWeight" : .TugitePlate.OneSetWeight = CDbl(dr("TugitePlate_OneSetWeight"))
                                ' A value that CInt, CDbl or CStr cannot convert throws and ends
                                ' the whole read through the general Exception handler with code
                                ' 10000.
                                Case "TugiteBolt_Flan_Kei" : .TugiteBolt.Flan.Kei = CStr(dr("TugiteBolt_Flan_Kei"))
                                Case "TugiteBolt_Flan_KubiLen" : .TugiteBolt.Flan.KubiLen = CDbl(dr("TugiteBolt_Flan_KubiLen"))
                                Case "TugiteBolt_Flan_Mate" : .TugiteBolt.Flan.Mate = CStr(dr("TugiteBolt_Flan_Mate"))
                                Case "TugiteBolt_Flan_Matrix" : .TugiteBolt.Flan.Matrix = CStr(dr("TugiteBolt_Flan_Matrix"))
                                Case "TugiteBolt_Flan_MatrixFlag" : .TugiteBolt.Flan.MatrixFlag = CInt(dr("TugiteBolt_Flan_MatrixFlag"))
                                Case "TugiteBolt_Flan_NN" : .TugiteBolt.Flan.NN = CInt(dr("TugiteBolt_Flan_NN"))
                                Case "TugiteBolt_Web_Kei" : .TugiteBolt.web.Kei = CStr(dr("TugiteBolt_Web_Kei"))
                                Case "TugiteBolt_Web_KubiLen" : .TugiteBolt.web.KubiLen = CDbl(dr("TugiteBolt_Web_KubiLen"))
                                Case "TugiteBolt_Web_Mate" : .TugiteBolt.web.Mate = CStr(dr("TugiteBolt_Web_Mate"))
                                Case "TugiteBolt_Web_Matrix" : .TugiteBolt.web.Matrix = CStr(dr("TugiteBolt_Web_Matrix"))
                                Case "TugiteBolt_Web_MatrixFlag" : .TugiteBolt.web.MatrixFlag = CInt(dr("TugiteBolt_Web_MatrixFlag"))
                                Case "TugiteBolt_Web_NN" : .TugiteBolt.web.NN = CInt(dr("TugiteBolt_Web_NN"))
                                Case "TugiteBolt_WebH4_Kei" : .TugiteBolt.webH4.Kei = CStr(dr("TugiteBolt_WebH4_Kei"))
                                Case "TugiteBolt_WebH4_KubiLen" : .TugiteBolt.webH4.KubiLen = CDbl(dr("TugiteBolt_WebH4_KubiLen"))
                                Case "TugiteBolt_WebH4_Mate" : .TugiteBolt.webH4.Mate = CStr(dr("TugiteBolt_WebH4_Mate"))
                                Case "TugiteBolt_WebH4_Matrix" : .TugiteBolt.webH4.Matrix = CStr(dr("TugiteBolt_WebH4_Matrix"))
                                Case "TugiteBolt_WebH4_MatrixFlag" : .TugiteBolt.webH4.MatrixFlag = CInt(dr("TugiteBolt_WebH4_MatrixFlag"))
                                Case "TugiteBolt_WebH4_NN" : .TugiteBolt.webH4.NN = CInt(dr("TugiteBolt_WebH4_NN"))
                            End Select
                        End If
                    Next
                End With

                ' After n rows have been copied, cnt equals n + 1; for example, 3 rows leave cnt
                ' at 4.
                cnt += 1
            End While
            dr.Close()

            ' cnt still at 1 means no row was copied, for example when whereinfo matched nothing
            ' in a non-empty table, and that is reported as 10000.
            If cnt < 2 Then
                ferr = 10000
            End If

        Catch ex As SQLiteException
            ' SQLite failures return the library's own error code, and _lastErrorMessage is not
            ' updated on this path.
            ferr = ex.ErrorCode
        Catch ex As Exception
            ' Any other failure, including the conversion errors above, keeps its message and
            ' returns the fixed code 10000.
            _lastErrorMessage = ex.Message
            ferr = 10000
        Finally
            ' Closes the reader when an exception skipped the normal dr.Close above, so the
            ' command is not left with an open reader.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
        ' _succeeded is only ever cleared here and never set back to True, so a failure flag from
        ' an earlier call persists through a later success.
        If ferr <> 0 Then _succeeded = False

        ' Both the handled exception paths and the success path reach this point, so an
        ' automatically opened connection is closed in either case.
        If AutoAccess Then Close()

        ' Returns 0 when every row was read, otherwise the SQLite error code or 10000.
        Return ferr
    End Function

End Class
End Namespace
