' Loads the estimate settings record from an SQLite table into a nested EstmSetxStructure,
' choosing a system table or a project table by a flag. ReadEstmSet opens the connection when
' AutoAccess is set and counts the rows through GetRecordNumber. It then reads every column of the
' result and copies each non-null value into the structure member that matches the column's name,
' and closes the connection again. The Integer result is 0 on success, an SQLite error code, or
' 10000. On any nonzero result the caller gets an empty structure instead of a partly filled one.
Imports GarroLor

Namespace GarroLor
    Partial Public Class Database

    #Region "Variants"
        '============================================================
        '   Variants
        '============================================================
    #End Region

    #Region "Read EstmSet"
        '============================================================
        '   Read EstmSet
        '============================================================
        Public Function ReadEstmSet(ByRef rdata As FileFormat.EstmSetxStructure, Optional SystemFlag As Boolean = False) As Integer
            ' Fills rdata from the chosen table and returns 0, an SQLite error code, or 10000.
            ' When SystemFlag is True, the table is TblEstmSet in the system table file; otherwise
            ' it is EstmSet in the current database. rdata is ByRef and always replaced, so the
            ' caller's previous contents never survive the call.
            Dim RecordNum As Integer
            Dim SQL As String
            Dim SqlResult As Integer = 0
            Dim Reader As SQLite.SQLiteDataReader = Nothing
            Dim MaxLoop As Integer
            Dim FldIndex As Integer
            Dim FldName As String
            ' Kept untouched as a blank structure, so it can be handed back through rdata when the
            ' read fails.
            Dim setdata As New FileFormat.EstmSetxStructure
            Dim TableName As String

            ' The two table names hold the same column layout, because one Select Case below reads
            ' both.
            If SystemFlag = True Then
                TableName = "TblEstmSet"
            Else
                TableName = "EstmSet"
            End If

            ' For a system read, DBname is redirected to BasicTool.TableFile unless it is already
            ' a name containing ".sirSys". The change stays on the instance, so later calls use
            ' the new DBname too. It must happen before Open so that the right file is opened.
            If (SystemFlag = True) AndAlso ((DBname = "") Or (Not DBname.Contains(".sirSys"))) Then DBname = BasicTool.TableFile


            ' With AutoAccess the method opens and closes its own connection. Without it, the
            ' caller must have opened one, because _command is used directly.
            If AutoAccess Then
                Open()
            End If

            ' Reset before any early return, so an empty table still gives the caller a fresh
            ' default structure.
            rdata = New FileFormat.EstmSetxStructure

            'レコード数検索
            RecordNum = GetRecordNumber(TableName, "")
            ' An empty or missing-count table is treated as success with all defaults (return 0),
            ' not as an error. The connection is closed first to keep the Open/Close pairing.
            If RecordNum < 1 Then
                If AutoAccess Then Close()
                Return 0
            End If

            'データ検索
            SQL = "Select * FROM " & TableName

            ' Both exception paths below leave SqlResult nonzero, which later discards whatever
            ' was already copied into rdata.
            Try
                ' The SQL is built only from one of the two fixed table names above, with no
                ' outside text.
                Me._command.CommandText = SQL
                Reader = Me._command.ExecuteReader


                ' RecordNum is reused here to count rows actually read, not the earlier count from
                ' GetRecordNumber.
                RecordNum = 0
                Do

                    ' The return value of Read is not tested; HasRows on the next line decides
                    ' whether the loop exits.
                    Reader.Read()
                    If Reader.HasRows = False Then Exit Do

                    ' Columns are walked by position and matched by name. Column order in the
                    ' table does not matter, and columns with no matching Case are ignored.
                    MaxLoop = Reader.FieldCount - 1
                    For FldIndex = 0 To MaxLoop

                        ' A NULL column is skipped, so the matching member keeps its default from
                        ' the structure created above.
                        If Reader.IsDBNull(FldIndex) = False Then
                            FldName = Reader.GetName(FldIndex)
                            ' If the table holds several rows, each later row overwrites the
                            ' members set by earlier ones, so the last row's non-null values win.
                            Select Case FldName

                                ' Flag columns are converted to Integer and area or volume columns
                                ' to Double. A stored value that cannot be converted throws, and
                                ' the general Catch then turns the whole read into 10000.
                                Case "Conc_Hasi_HariDuplicateFlag" : rdata.Conc.Hasi.HariDuplicateFlag = CType(Reader.Item("Conc_Hasi_HariDuplicateFlag"), Integer)
                                Case "Conc_Hasi_HariDuplicateArea" : rdata.Conc.Hasi.HariDuplicateArea = CType(Reader.Item("Conc_Hasi_HariDuplicateArea"), Double)
                                Case "Conc_Hasi_KabeDuplicateFlag" : rdata.Conc.Hasi.KabeDuplicateFlag = CType(Reader.Item("Conc_Hasi_KabeDuplicateFlag"), Integer)
                                Case "Conc_Hasi_KabeDuplicateArea" : rdata.Conc.Hasi.KabeDuplicateArea = CType(Reader.Item("Conc_Hasi_KabeDuplicateArea"), Double)

                                Case "Conc_Hari_KabeDuplicateFlag" : rdata.Conc.Hari.KabeDuplicateFlag = CType(Reader.Item("Conc_Hari_KabeDuplicateFlag"), Integer)
                                Case "Conc_Hari_KabeDuplicateArea" : rdata.Conc.Hari.KabeDuplicateArea = CType(Reader.Item("Conc_Hari_KabeDuplicateArea"), Double)
                                Case "Conc_Hari_SlabDuplicateFlag" : rdata.Conc.Hari.SlabDuplicateFlag = CType(Reader.Item("Conc_Hari_SlabDuplicateFlag"), Integer)
                                Case "Conc_Hari_SlabDuplicateArea" : rdata.Conc.Hari.SlabDuplicateArea = CType(Reader.Item("Conc_Hari_SlabDuplicateArea"), Double)

                                Case "Conc_KabeFormwork_OpenFlag" : rdata.Conc.KabeFormwork.OpenFlag = CType(Reader.Item("Conc_KabeFormwork_OpenFlag"), Integer)
                                Case "Conc_KabeFormwork_OpenArea" : rdata.Conc.KabeFormwork.OpenArea = CType(Reader.Item("Conc_KabeFormwork_OpenArea"), Double)

                                Case "Conc_KabeVolume_OpenFlag" : rdata.Conc.KabeVolume.OpenFlag = CType(Reader.Item("Conc_KabeVolume_OpenFlag"), Integer)
                                Case "Conc_KabeVolume_OpenVolume" : rdata.Conc.KabeVolume.OpenVolume = CType(Reader.Item("Conc_KabeVolume_OpenVolume"), Double)

                                '#1857 2022/01/22 BEGIN
                                Case "Rebar_Teishaku_KEI" : rdata.Rebar.Teishaku.KEI = CType(Reader.Item("Rebar_Teishaku_KEI"), String)
                                ' The Rebar fields follow the same pattern. KEI values are read as
                                ' String, while lengths and counts are all read as Double,
                                ' including the Num fields.
                                Case "Rebar_Teishaku_Length1" : rdata.Rebar.Teishaku.Length1 = CType(Reader.Item("Rebar_Teishaku_Length1"), Double)
                                Case "Rebar_Teishaku_Length2" : rdata.Rebar.Teishaku.Length2 = CType(Reader.Item("Rebar_Teishaku_Length2"), Double)
                                Case "Rebar_HoopStpType" : rdata.Rebar.HoopStpType = CType(Reader.Item("Rebar_HoopStpType"), Integer)
                                ' Default_, GGG and FGG each carry the same eight members. BBB and
                                ' FBB below have only the five Futo and Hoso members, so columns
                                ' named for the others would fall through unmatched.
                                Case "Rebar_Tugite_Default_OneNum" : rdata.Rebar.Tugite.Default_.OneNum = CType(Reader.Item("Rebar_Tugite_Default_OneNum"), Double)
                                Case "Rebar_Tugite_Default_LengLength" : rdata.Rebar.Tugite.Default_.LengLength = CType(Reader.Item("Rebar_Tugite_Default_LengLength"), Double)
                                Case "Rebar_Tugite_Default_LengNum" : rdata.Rebar.Tugite.Default_.LengNum = CType(Reader.Item("Rebar_Tugite_Default_LengNum"), Double)
                                Case "Rebar_Tugite_Default_FutoKEI" : rdata.Rebar.Tugite.Default_.FutoKEI = CType(Reader.Item("Rebar_Tugite_Default_FutoKEI"), String)
                                Case "Rebar_Tugite_Default_FutoLength" : rdata.Rebar.Tugite.Default_.FutoLength = CType(Reader.Item("Rebar_Tugite_Default_FutoLength"), Double)
                                Case "Rebar_Tugite_Default_FutoNum" : rdata.Rebar.Tugite.Default_.FutoNum = CType(Reader.Item("Rebar_Tugite_Default_FutoNum"), Double)
                                Case "Rebar_Tugite_Default_HosoLength" : rdata.Rebar.Tugite.Default_.HosoLength = CType(Reader.Item("Rebar_Tugite_Default_HosoLength"), Double)
                                Case "Rebar_Tugite_Default_HosoNum" : rdata.Rebar.Tugite.Default_.HosoNum = CType(Reader.Item("Rebar_Tugite_Default_HosoNum"), Double)

                                Case "Rebar_Tugite_GGG_OneNum" : rdata.Rebar.Tugite.GGG.OneNum = CType(Reader.Item("Rebar_Tugite_GGG_OneNum"), Double)
                                Case "Rebar_Tugite_GGG_LengLength" : rdata.Rebar.Tugite.GGG.LengLength = CType(Reader.Item("Rebar_Tugite_GGG_LengLength"), Double)
                                Case "Rebar_Tugite_GGG_LengNum" : rdata.Rebar.Tugite.GGG.LengNum = CType(Reader.Item("Rebar_Tugite_GGG_LengNum"), Double)
                                Case "Rebar_Tugite_GGG_FutoKEI" : rdata.Rebar.Tugite.GGG.FutoKEI = CType(Reader.Item("Rebar_Tugite_GGG_FutoKEI"), String)
                                Case "Rebar_Tugite_GGG_FutoLength" : rdata.Rebar.Tugite.GGG.FutoLength = CType(Reader.Item("Rebar_Tugite_GGG_FutoLength"), Double)
                                Case "Rebar_Tugite_GGG_FutoNum" : rdata.Rebar.Tugite.GGG.FutoNum = CType(Reader.Item("Rebar_Tugite_GGG_FutoNum"), Double)
                                Case "Rebar_Tugite_GGG_HosoLength" : rdata.Rebar.Tugite.GGG.HosoLength = CType(Reader.Item("Rebar_Tugite_GGG_HosoLength"), Double)
                                Case "Rebar_Tugite_GGG_HosoNum" : rdata.Rebar.Tugite.GGG.HosoNum = CType(Reader.Item("Rebar_Tugite_GGG_HosoNum"), Double)

                                Case "Rebar_Tugite_FGG_OneNum" : rdata.Rebar.Tugite.FGG.OneNum = CType(Reader.Item("Rebar_Tugite_FGG_OneNum"), Double)
                                Case "Rebar_Tugite_FGG_LengLength" : rdata.Rebar.Tugite.FGG.LengLength = CType(Reader.Item("Rebar_Tugite_FGG_LengLength"), Double)
                                Case "Rebar_Tugite_FGG_LengNum" : rdata.Rebar.Tugite.FGG.LengNum = CType(Reader.Item("Rebar_Tugite_FGG_LengNum"), Double)
                                Case "Rebar_Tugite_FGG_FutoKEI" : rdata.Rebar.Tugite.FGG.FutoKEI = CType(Reader.Item("Rebar_Tugite_FGG_FutoKEI"), String)
                                Case "Rebar_Tugite_FGG_FutoLength" : rdata.Rebar.Tugite.FGG.FutoLength = CType(Reader.Item("Rebar_Tugite_FGG_FutoLength"), Double)
                                Case "Rebar_Tugite_FGG_FutoNum" : rdata.Rebar.Tugite.FGG.FutoNum = CType(Reader.Item("Rebar_Tugite_FGG_FutoNum"), Double)
                                Case "Rebar_Tugite_FGG_HosoLength" : rdata.Rebar.Tugite.FGG.HosoLength = CType(Reader.Item("Rebar_Tugite_FGG_HosoLength"), Double)
                                Case "Rebar_Tugite_FGG_HosoNum" : rdata.Rebar.Tugite.FGG.HosoNum = CType(Reader.Item("Rebar_Tugite_FGG_HosoNum"), Double)

                                Case "Rebar_Tugite_BBB_FutoKEI" : rdata.Rebar.Tugite.BBB.FutoKEI = CType(Reader.Item("Rebar_Tugite_BBB_FutoKEI"), String)
                                Case "Rebar_Tugite_BBB_FutoLength" : rdata.Rebar.Tugite.BBB.FutoLength = CType(Reader.Item("Rebar_Tugite_BBB_FutoLength"), Double)
                                Case "Rebar_Tugite_BBB_FutoNum" : rdata.Rebar.Tugite.BBB.FutoNum = CType(Reader.Item("Rebar_Tugite_BBB_FutoNum"), Double)
                                Case "Rebar_Tugite_BBB_HosoLength" : rdata.Rebar.Tugite.BBB.HosoLength = CType(Reader.Item("Rebar_Tugite_BBB_HosoLength"), Double)
                                Case "Rebar_Tugite_BBB_HosoNum" : rdata.Rebar.Tugite.BBB.HosoNum = CType(Reader.Item("Rebar_Tugite_BBB_HosoNum"), Double)

                                Case "Rebar_Tugite_FBB_FutoKEI" : rdata.Rebar.Tugite.FBB.FutoKEI = CType(Reader.Item("Rebar_Tugite_FBB_FutoKEI"), String)
                                Case "Rebar_Tugite_FBB_FutoLength" : rdata.Rebar.Tugite.FBB.FutoLength = CType(Reader.Item("Rebar_Tugite_FBB_FutoLength"), Double)
                                Case "Rebar_Tugite_FBB_FutoNum" : rdata.Rebar.Tugite.FBB.FutoNum = CType(Reader.Item("Rebar_Tugite_FBB_FutoNum"), Double)
                                Case "Rebar_Tugite_FBB_HosoLength" : rdata.Rebar.Tugite.FBB.HosoLength = CType(Reader.Item("Rebar_Tugite_FBB_HosoLength"), Double)
                                Case "Rebar_Tugite_FBB_HosoNum" : rdata.Rebar.Tugite.FBB.HosoNum = CType(Reader.Item("Rebar_Tugite_FBB_HosoNum"), Double)
                                '#1857 2022/01/22 END

                                Case "Steel_HariOsae" : rdata.Steel.HariOsae = CType(Reader.Item("Steel_HariOsae"), Integer)
                                ' Both Steel settings are stored as Integer values.
                                Case "Steel_KobariOsae" : rdata.Steel.KobariOsae = CType(Reader.Item("Steel_KobariOsae"), Integer)

                                ' Same mapping as the one-line cases, written in block form.
                                Case "Rebar_CapUseType"
                                    rdata.Rebar.CapUseType = CType(Reader.Item("Rebar_CapUseType"), Integer)

                            End Select
                        End If

                    Next

                    ' Counts only rows that reached the column loop, which the zero-row check
                    ' below relies on.
                    RecordNum += 1
                Loop

                ' The table had rows by count, but none came back from the query, so the read is
                ' reported as a failure with code 10000.
                If RecordNum < 1 Then
                    SqlResult = 10000
                End If
                ' Closed here on the normal path. The Finally block covers the paths where an
                ' exception skipped this line.
                Reader.Close()

            Catch ex As SQLite.SQLiteException
                ' SQLite errors return the provider's error code and leave _lastErrorMessage
                ' unchanged.
                SqlResult = ex.ErrorCode
                _succeeded = False
            Catch ex As Exception
                ' Any other failure, such as a bad conversion, keeps its message for the caller
                ' and uses the generic code 10000.
                _lastErrorMessage = ex.Message
                SqlResult = 10000
                _succeeded = False
            Finally
                ' The IsClosed check avoids closing a reader a second time after the normal path
                ' already closed it.
                If Reader IsNot Nothing AndAlso Not Reader.IsClosed Then Reader.Close()
            End Try


            ' Runs on every path after the query, including failures, so the connection opened
            ' above is always released.
            If AutoAccess Then Close()


            ' On failure, the partly filled rdata is replaced with the untouched blank structure,
            ' so callers never see a mix of table values and defaults.
            If SqlResult <> 0 Then rdata = setdata

            ' Zero means rdata holds the table values, or all defaults if the table was empty.
            Return SqlResult

        End Function

    #End Region

    End Class
End Namespace
