Imports SCLib4

Namespace GarroLor

Partial Public Class JobData

    '---------------------------------------------------------------------------
    Public Shared Function SystemTable2JobData(Optional ByVal IOjob As String = "") As Boolean
        '---------------------------------------------------------------------------
        '機能：システムテーブルファイルから ジョブファイルへ転記する
        '引数：IOjob  動作ジョブファイル 
        '戻値：正常終了=True
        '---------------------------------------------------------------------------
        Dim strMes As String
        ' Title text handed to every error dialog in this method, so all failures from the copy
        ' appear under the same heading.
        Dim FncName As String
        ' Destination side of the copy: every Write* call in this method goes to the job file
        ' through this object.
        Dim DbJobAs As Database
        ' Source side of the copy: every Read* call in this method comes from the system table
        ' file through this object, which is opened only for reading here.
        Dim DbTblAs As Database
        ' Single status value that gates the whole chain: each section after the access copy runs
        ' only while this still equals C_ERR_NO_ERROR, so the first failing read or write stops
        ' all later sections.
        Dim ErrCode As Integer
        ' Result flag that starts as False and is set to True only inside the frame-setting block
        ' near the end; if an earlier section fails, that block is skipped and the function
        ' returns False.
        Dim bRet As Boolean
        ' Path of the job file to write into; either the caller's argument or the application's
        ' current job file.
        Dim JobFileName As String
        ' Path of the system table file, always taken from BasicTool and never from an argument.
        Dim TableFileName As String

        ' Paper output settings are a single record rather than an array, so this one is created
        ' with New instead of ReDim.
        Dim PaperTbl As FileFormat.EstPaperxStructure
        ' This array and the five declared after it are at method scope, not inside their own
        ' blocks, because the drawing-table step near the end changes their UseFlag values and
        ' writes them to the job a second time.
        Dim OutDxfTbl() As FileFormat.EstOutDxfCtrlxStructure       '4)出力設定(DXF)ファイル
        ' Kept after its first copy so the drawing-table step can mark one row as in use and
        ' rewrite it.
        Dim OutDraTbl() As FileFormat.EstOutDraCtrlxStructure       '5)出力設定(DRA)ファイル
        ' Kept after its first copy so the drawing-table step can mark one row as in use and
        ' rewrite it.
        Dim OutJwcadTbl() As FileFormat.EstOutJwcCtrlxStructure       '6)出力設定(JWC)ファイル
        ' Kept after its first copy so the drawing-table step can mark one row as in use and
        ' rewrite it.
        Dim DrawBaseKozoTbl() As FileFormat.EstDrawBaseKozoCtrlxStructure       '7)図面下地（構造図）テーブル
        ' Kept after its first copy so the drawing-table step can mark one row as in use and
        ' rewrite it.
        Dim DrawBaseSekoTbl() As FileFormat.EstDrawBaseSekoCtrlxStructure       '8)図面下地（施工図）テーブル
        ' Kept after its first copy so the drawing-table step can mark one row as in use and
        ' rewrite it.
        Dim SekoTagTbl() As FileFormat.EstSekoTagCtrlxStructure       '9)施工画面タグ出力記号設定(STG)
        ' 1)横断面、縦断面、平面(TateHeimen.Yhm)a* Tbl保存ファイル ⇒ 非対応
        ' 2)マークの保存
        ' 3)図面枠設定

        SystemTable2JobData = False

        'ジョブファイル名 取得
        JobFileName = IOjob
        ' An omitted or empty IOjob falls back to the current job file, so a plain call
        ' SystemTable2JobData() refreshes the open job. Any non-empty argument is used as a path
        ' exactly as given.
        If JobFileName = "" Then
            JobFileName = BasicTool.JobFile
        End If

        'テーブルファイル名 取得
        TableFileName = BasicTool.TableFile


        ' オブジェクトの生成 
        DbJobAs = New Database(JobFileName, "")
        ' Two independent Database objects are built over the two files. Nothing is read or
        ' written until both have been opened below.
        DbTblAs = New Database(TableFileName, "")

        ' Initial value only; the access section below overwrites it from its own read before any
        ' check is made.
        ErrCode = BasicTool.C_ERR_NO_ERROR
        ' Fixed caption for the dialogs; it does not change between sections.
        FncName = "SIRBIM 連携 for Archicad 26"
        ' strMes is never reassigned after this, so every dialog is built from the same prefix
        ' plus the error text of the failing database.
        strMes = ""

        'ジョブファイル オープン
        DbJobAs.AutoAccess = False
        ' AutoAccess is turned off before Open and only turned back on after Close at the end, so
        ' every read and write in this method runs between this explicit Open and the Close calls.
        DbJobAs.Open()

        'システムファイル オープン
        DbTblAs.AutoAccess = False
        ' The table file is opened the same way as the job file, and both stay open until the very
        ' end of the method.
        DbTblAs.Open()

        '------------------------------------------------------------------------------------
        ' 3.1　アクセスのコピー 
        '------------------------------------------------------------------------------------
        Dim tbl As FileFormat.TblAccessxStructure
        ' The job's own ACCESS record, which is loaded first and then only partly overwritten.
        Dim jobTbl As FileFormat.ACCESSxStructure
        ' Receives the table file's access header: version, title, comment and last update
        ' details.
        tbl = New FileFormat.TblAccessxStructure
        ' This section runs unconditionally and is the first to set ErrCode, so a failure here
        ' skips every later section.
        ErrCode = DbTblAs.ReadTblAccess(tbl)
        ' A failed table read shows the table database's error text and leaves the job's access
        ' record untouched.
        If ErrCode <> C_ERR_NO_ERROR Then
            ' The message is the fixed prefix, a full-width colon and the source database's
            ' description of ErrCode.
            BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
        Else
            ' Fresh record for the job side; ReadJobInfo fills it before any field is changed.
            jobTbl = New FileFormat.ACCESSxStructure
            ' The existing job record is read first so that every field other than the six Table*
            ' fields below is written back unchanged. The result of this call is not stored, so
            ' ErrCode still holds the result of the table read.
            DbJobAs.ReadJobInfo(jobTbl)
            ' Each Table* field of the job record receives the matching field of the table header,
            ' which records in the job which table data it was copied from.
            jobTbl.TableAppVersion = tbl.AppVersion
            jobTbl.TableUpdateDateTime = tbl.UpdateDateTime
            jobTbl.TableUpDateUserName = tbl.UpDateUserName
            jobTbl.TableVersion = tbl.TableVersion
            ' The table's Title is stored in the job's TableTitle field, not in the job's own
            ' title.
            jobTbl.TableTitle = tbl.Title
            jobTbl.TableComment = tbl.Comment
            ' Writes the merged record back; this result becomes the gate for all later sections.
            ErrCode = DbJobAs.WriteJobInfo(jobTbl)
            ' The empty Then branch means success needs no action; only a failure takes the Else
            ' branch.
            If ErrCode = C_ERR_NO_ERROR Then
            Else
                ' Write failures use DbJobAs.GetErrorMsg, because the error code came from the job
                ' database.
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
            End If
        End If

        '------------------------------------------------------------------------------------
        ' 3.0　ビューの設定のコピー
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            '　(1.1)建物モデル全体斜めビュー
            Dim ViewSetBuilding(0) As FileFormat.ViewSetxStructure
            ' The first argument selects the view slot: 0 for the whole-building oblique view, 1
            ' for the lower-floor view and 2 for the upper-floor view. Each slot is read into its
            ' own one-element array.
            ErrCode = DbTblAs.ReadViewSetTable(0, ViewSetBuilding)

            '　(1.2)建物モデル下層ビュー
            Dim ViewSetDownBuilding(0) As FileFormat.ViewSetxStructure
            ' ErrCode is assigned again, so the check below sees the result of the last read in
            ' this group.
            ErrCode = DbTblAs.ReadViewSetTable(1, ViewSetDownBuilding)

            '　(1.3)建物モデル上層ビュー
            Dim ViewSetUpBuilding(0) As FileFormat.ViewSetxStructure
            ' Slot 2 is the upper-floor view; the same slot number is used when writing it to the
            ' job.
            ErrCode = DbTblAs.ReadViewSetTable(2, ViewSetUpBuilding)

            ' The writes start only when ErrCode shows success at this point.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' Each view is written to the same slot index it was read from, so the three views
                ' keep their positions in the job file.
                ErrCode = DbJobAs.WriteViewSet(0, ViewSetBuilding)
                ErrCode = DbJobAs.WriteViewSet(1, ViewSetDownBuilding)
                ErrCode = DbJobAs.WriteViewSet(2, ViewSetUpBuilding)
                ' As with the reads, only the result of the final write (slot 2) reaches this
                ' check.
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        '2020/02/04 ADD START
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<

        '------------------------------------------------------------------------------------
        ' 3.1　3Dビューの設定
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' One-record 3D view settings; this block runs only if the access and view copies
            ' succeeded.
            Dim tbl0 As FileFormat.VIEW3DxStructure
            tbl0 = New FileFormat.VIEW3DxStructure
            ' The record is read whole from the table and written whole to the job, with no fields
            ' changed in between.
            ErrCode = DbTblAs.ReadTblView3D(tbl0)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' A write failure here leaves ErrCode non-zero, which skips every section from the
                ' data-check copy onward.
                ErrCode = DbJobAs.WriteVIEW3D(tbl0)
                If ErrCode = C_ERR_NO_ERROR Then
                Else
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        '2020/02/04 ADD END
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<

        '------------------------------------------------------------------------------------
        ' 3.2　データチェックの設定のコピー  2018.01.15
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' One-record data-check settings, copied as a whole with the same read-then-write
            ' pattern.
            Dim tbl1 As FileFormat.DataCheckxStructure
            tbl1 = New FileFormat.DataCheckxStructure
            ' A table read failure is reported with the table database's message and leaves the
            ' job's data-check record as it was.
            ErrCode = DbTblAs.ReadTblDataCheck(tbl1)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job record is replaced by the table record; nothing in the job's current
                ' data-check settings is kept.
                ErrCode = DbJobAs.WriteDataCheck(tbl1)
                If ErrCode = C_ERR_NO_ERROR Then
                Else
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        ' 3.3　建物データの設定のコピー 2018.01.15 
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' One-record building standard settings, copied whole from the table to the job.
            Dim tbl2 As FileFormat.BLDSTDxStructure

            tbl2 = New FileFormat.BLDSTDxStructure
            ' The record is created just before this call so the read fills a fresh instance.
            ErrCode = DbTblAs.ReadTblBldStd(tbl2)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else

                ' Success takes the empty Then branch; only failure shows a dialog and stops the
                ' chain.
                ErrCode = DbJobAs.WriteBLDSTD(tbl2)
                If ErrCode = C_ERR_NO_ERROR Then
                Else
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        ' 3.4　重量表設定のコピー 2018.01.15
        '------------------------------------------------------------------------------------
        '   (1.2)重量表の設定
        If ErrCode = C_ERR_NO_ERROR Then
            ' Array tables are declared with upper bound 0 and passed to the Read call, which is
            ' expected to fill them. Later loops over such tables start at index 1, so row 0 does
            ' not hold data.
            Dim tbl3(0) As FileFormat.HIGHBARxStructure

            ' Weight-table rows are read as a whole table and written as a whole table, with no
            ' filtering in between.
            ErrCode = DbTblAs.ReadTblHighBar(tbl3)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's weight table receives exactly the rows returned by the table read.
                ErrCode = DbJobAs.WriteHIGHBAR(tbl3)
                If ErrCode = C_ERR_NO_ERROR Then
                Else
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        ' 3.5　拘束材設定のコピー
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' Restraint-material table, copied in the same whole-array manner as the weight table.
            Dim tbl4(0) As FileFormat.KOZAIxStructure

            ' A read failure skips the write, so the job keeps its previous restraint-material
            ' rows.
            ErrCode = DbTblAs.ReadTblKozai(tbl4)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's restraint-material table receives exactly the rows returned by the
                ' table read.
                ErrCode = DbJobAs.WriteKOZAI(tbl4)
                If ErrCode = C_ERR_NO_ERROR Then
                Else
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        ' 3.4　デフォルトキー設定のコピー 2018.01.15
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' Default-key settings are a single record, created with New rather than as an array.
            Dim DefkeyTbl As FileFormat.DEFKEYxStructure

            DefkeyTbl = New FileFormat.DEFKEYxStructure
            ' Read from the table file first; the write below runs only if this succeeds.
            ErrCode = DbTblAs.ReadTblDefKey(DefkeyTbl)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else

                ' The job's default-key record is replaced by the table's record.
                ErrCode = DbJobAs.WriteDEFKEY(DefkeyTbl)

                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        '2018.10.04 変更に対応（COMMON\CONSTANT.VB 内の FileFormat　内を拡張）
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<

        '------------------------------------------------------------------------------------
        ' 3.6　所属コード表テーブルのコピー
        '------------------------------------------------------------------------------------

        '　(1.1)柱主筋表
        If ErrCode = C_ERR_NO_ERROR Then
            ' Column main-bar table; the Read*All and Write*All pair moves the whole table in one
            ' call each.
            Dim RolHCtrlTbl(0) As FileFormat.RolHCtrlxStructure
            ' A failure here shows the table database's error and stops every later section,
            ' including the beam main-bar table.
            ErrCode = DbTblAs.ReadTblRolHAll(RolHCtrlTbl)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's column main-bar table receives exactly the rows returned by the table
                ' read.
                ErrCode = DbJobAs.WriteRolHAll(RolHCtrlTbl)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '　(1.2)梁主筋表
        If ErrCode = C_ERR_NO_ERROR Then
            ' Beam main-bar table, copied the same way as the column main-bar table above.
            Dim BldHCtrlTbl(0) As FileFormat.BldHCtrlxStructure
            ErrCode = DbTblAs.ReadTblBldHAll(BldHCtrlTbl)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's beam main-bar table receives exactly the rows returned by the table
                ' read.
                ErrCode = DbJobAs.WriteBldHAll(BldHCtrlTbl)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '　(1.3)柱脚鉄筋コード表
        If ErrCode = C_ERR_NO_ERROR Then
            ' Column-base rebar code table. Unlike the blocks above, its read and write calls take
            ' a Boolean flag.
            Dim RolCCtrlTbl(0) As FileFormat.RolCCtrlxStructure
            '2020/06/25 変更 collectXMLフラグを入れるように修正
            ErrCode = DbTblAs.ReadRolCCtrl(RolCCtrlTbl, True)
            ' The read asks for True and the write below passes False; the wall-bar block uses the
            ' same pair.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' Written with the flag set to False, the opposite of the read above.
                ErrCode = DbJobAs.WriteRolCCtrl(RolCCtrlTbl, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If
        '　(1.3)壁筋鉄筋コード表
        If ErrCode = C_ERR_NO_ERROR Then
            ' Wall-bar rebar code table, handled with the same True-read and False-write flag pair
            ' as the column-base table.
            Dim RolLCtrlTbl(0) As FileFormat.RolLCtrlxStructure
            '2020/06/25 変更 collectXMLフラグを入れるように修正
            ErrCode = DbTblAs.ReadRolLCtrl(RolLCtrlTbl, True)
            ' A failed read skips the write and all sections after it.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' Written with the flag set to False, the opposite of the read above.
                ErrCode = DbJobAs.WriteRolLCtrl(RolLCtrlTbl, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If
        '――――――――――――――――――――――――――――――――――――
        '　(1.4)材料情報テーブル　'2019/12/10  追加
        If ErrCode = C_ERR_NO_ERROR Then
            ' Material table, moved from table file to job as a whole array.
            Dim MateFcCtrlTbl(0) As FileFormat.MateFcCtrlxStructure

            ' A failure here shows the table database's error and skips the write and all later
            ' sections.
            ErrCode = DbTblAs.ReadTblMateFcAll(MateFcCtrlTbl)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's material table receives exactly the rows returned by the table read.
                ErrCode = DbJobAs.WriteMateFcAll(MateFcCtrlTbl)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If
        '　(1.5)管理情報テーブル　'2019/12/10  追加
        If ErrCode = C_ERR_NO_ERROR Then
            ' Management table, copied with the same whole-array pattern as the material table.
            Dim MateTkCtrlTbl(0) As FileFormat.MateTkCtrlxStructure

            ' Read from the table file first; the write below runs only if this succeeds.
            ErrCode = DbTblAs.ReadTblMateTkAll(MateTkCtrlTbl)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's management table receives exactly the rows returned by the table read.
                ErrCode = DbJobAs.WriteMateTkAll(MateTkCtrlTbl)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If
        '　(1.6)梁主筋 L1,L2　'2019/11/19 追加
        If ErrCode = C_ERR_NO_ERROR Then
            ' Beam main-bar L1/L2 table, copied whole.
            Dim RebarL1L2CtrlTbl(0) As FileFormat.RebarL1L2CtrlxStructure

            ' A failed read skips the write and all sections after it.
            ErrCode = DbTblAs.ReadTblRebarL1L2All(RebarL1L2CtrlTbl)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's L1/L2 table receives exactly the rows returned by the table read.
                ErrCode = DbJobAs.WriteRebarL1L2All(RebarL1L2CtrlTbl)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If
        '　(1.7)鉄板コード　'2019/11/12追加
        If ErrCode = C_ERR_NO_ERROR Then
            ' Steel-plate code table, copied whole.
            Dim tkPlateCtrlTbl(0) As FileFormat.TkPlateCtrlxStructure

            ' Read from the table file first; the write below runs only if this succeeds.
            ErrCode = DbTblAs.ReadTblTkPlateAll(tkPlateCtrlTbl)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's steel-plate code table receives exactly the rows returned by the table
                ' read.
                ErrCode = DbJobAs.WriteTkPlateAll(tkPlateCtrlTbl)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If
        '　(1.8)繋ぎボルト情報　'2019/12/25追加
        If ErrCode = C_ERR_NO_ERROR Then
            ' Joint-bolt table; its read and write both take a second string argument, given the
            ' same value on both sides.
            Dim JtBoltTbl(0) As FileFormat.JTBOLTxStructure

            ' A failure here shows the table database's error and skips the write and all later
            ' sections.
            ErrCode = DbTblAs.ReadTblJtBolt(JtBoltTbl, "")
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's joint-bolt table receives exactly the rows returned by the table read.
                ErrCode = DbJobAs.WriteJTBOLT(JtBoltTbl, "")
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '　(1.4)C400コード表
        If ErrCode = C_ERR_NO_ERROR Then

            ' Table400C is not a local variable: the read fills it, and the write below takes it
            ' from there, so its contents outlive this call. The table name on the read side
            ' carries a "Tbl" prefix, while the job side below uses the bare code name.
            ErrCode = DbTblAs.ReadTblCG400490520(Table400C, "TblC400")
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job-side name is the source name without its "Tbl" prefix; the C490, C520,
                ' G400, G490 and G520 blocks below follow the same naming.
                ErrCode = DbJobAs.WriteCG400490520(Table400C, "C400")
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If
        '　(1.5)C490コード表
        If ErrCode = C_ERR_NO_ERROR Then

            ' Same shared reader as C400, with its own non-local buffer and source table name.
            ErrCode = DbTblAs.ReadTblCG400490520(Table490C, "TblC490")
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' Written to the job under the bare code name.
                ErrCode = DbJobAs.WriteCG400490520(Table490C, "C490")
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If
        '　(1.5)C520コード表
        If ErrCode = C_ERR_NO_ERROR Then

            ' Same shared reader, for the C520 table.
            ErrCode = DbTblAs.ReadTblCG400490520(Table520C, "TblC520")
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' Written to the job under the bare code name.
                ErrCode = DbJobAs.WriteCG400490520(Table520C, "C520")
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '　(1.8)G400コード表
        If ErrCode = C_ERR_NO_ERROR Then

            ' G400 uses the same reader and writer as the C tables; only the buffer and the names
            ' differ.
            ErrCode = DbTblAs.ReadTblCG400490520(Table400G, "TblG400")
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' Written to the job under the bare code name.
                ErrCode = DbJobAs.WriteCG400490520(Table400G, "G400")
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '　(1.9)G490コード表
        If ErrCode = C_ERR_NO_ERROR Then

            ' Same pattern for G490.
            ErrCode = DbTblAs.ReadTblCG400490520(Table490G, "TblG490")
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' Written to the job under the bare code name.
                ErrCode = DbJobAs.WriteCG400490520(Table490G, "G490")
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '　(1.9)G520コード表
        If ErrCode = C_ERR_NO_ERROR Then

            ' Last of the six code tables; a failure here still stops every section after it.
            ErrCode = DbTblAs.ReadTblCG400490520(Table520G, "TblG520")
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' Written to the job under the bare code name.
                ErrCode = DbJobAs.WriteCG400490520(Table520G, "G520")
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        ' 3.7 鳶ボルトマスタの設定のコピー
        '------------------------------------------------------------------------------------

        '　(1.1)拘束材設定基礎用
        If ErrCode = C_ERR_NO_ERROR Then
            ' Restraint-material bolt table for foundations, copied whole.
            Dim KoBoltSTTbl(0) As FileFormat.KOBOLTSTxStructure
            ' A failed read skips the write and all sections after it.
            ErrCode = DbTblAs.ReadTblKoBoltST(KoBoltSTTbl)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's foundation bolt table receives exactly the rows returned by the table
                ' read.
                ErrCode = DbJobAs.WriteKOBOLTST(KoBoltSTTbl)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        ' 3.8  SCCSIGP
        '------------------------------------------------------------------------------------

        If ErrCode = C_ERR_NO_ERROR Then
            ' SCCSIGP table, copied whole.
            Dim SccSiGpTbl(0) As FileFormat.SCCSIGPxStructure

            ' Read from the table file first; the write below runs only if this succeeds.
            ErrCode = DbTblAs.ReadTblSccSigP(SccSiGpTbl)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's SCCSIGP table receives exactly the rows returned by the table read.
                ErrCode = DbJobAs.WriteSCCSIGP(SccSiGpTbl)
                If ErrCode = C_ERR_NO_ERROR Then
                Else
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If

            End If
        End If
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
        '2018.10.04 変更に対応（COMMON\CONSTANT.VB 内の FileFormat　内を拡張）
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<

        '------------------------------------------------------------------------------------
        '　(1.6)外部鋼材テーブルのコピー（計測マクロ用）  2021/01/12
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' External steel table used by the measurement macros, copied whole.
            Dim tbl5(0) As FileFormat.BarLAxStructure

            ' A failure here shows the table database's error and skips the write and all later
            ' sections.
            ErrCode = DbTblAs.ReadTblBarLa(tbl5)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's external steel table receives exactly the rows returned by the table
                ' read.
                ErrCode = DbJobAs.WriteBarLa(tbl5)
                If ErrCode = C_ERR_NO_ERROR Then
                Else
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If


            End If
        End If

        '------------------------------------------------------------------------------------
        '　(1.8)H鋼データ用 DBテーブルのコピー（計測マクロ用）  2021/01/12
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' H-steel table used by the measurement macros, copied whole.
            Dim HYsteelTbl(0) As FileFormat.HYsteelxStructure

            ' Read from the table file first; the write below runs only if this succeeds.
            ErrCode = DbTblAs.ReadTblHYsteel(HYsteelTbl)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's H-steel table receives exactly the rows returned by the table read.
                ErrCode = DbJobAs.WriteHYsteel(HYsteelTbl)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        '! (1.9)SSC鋼データ用 DBテーブルのコピー（計測マクロ用）　2021/01/12
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' SSC steel table used by the measurement macros, copied whole.
            Dim SHsteelTbl(0) As FileFormat.SHsteelxStructure
            ' A failed read skips the write and all sections after it.
            ErrCode = DbTblAs.ReadTblSHsteel(SHsteelTbl)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's SSC steel table receives exactly the rows returned by the table read.
                ErrCode = DbJobAs.WriteSHsteel(SHsteelTbl)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        '(2.0) 独自の柱データ  2021/02/01
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' Both column-data blocks use the same structure type; the integer argument picks
            ' which set is read and written.
            Dim ColumnBaseTbl(0) As FileFormat.ColumnBasexStructure
            ' Kind 1 is read here and written with the same kind below, so the two sets stay
            ' apart.
            ErrCode = DbTblAs.ReadTblColumnBase(ColumnBaseTbl, 1)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' Must pass the same kind number as the read; a different number would store the
                ' rows under the other column set.
                ErrCode = DbJobAs.WriteColumnBase(ColumnBaseTbl, 1)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If
        '------------------------------------------------------------------------------------
        '(2.1) 低炭素の柱データ  2021/02/01
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' A second local with the same name is allowed because each lives inside its own If
            ' block.
            Dim ColumnBaseTbl(0) As FileFormat.ColumnBasexStructure
            ' Kind 2 selects the other column set, which is written back as kind 2 below.
            ErrCode = DbTblAs.ReadTblColumnBase(ColumnBaseTbl, 2)
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' Written with the same kind number as the read, so the two column sets stay apart
                ' in the job.
                ErrCode = DbJobAs.WriteColumnBase(ColumnBaseTbl, 2)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If


        '<<<2021/09/13 スキマ桟敷図
        '------------------------------------------------------------------------------------
        '((1.O)  1)マスタ画面情報　文字(EstMoji)　【文字】 V2.07.11  2021/09/13
        '------------------------------------------------------------------------------------

        Dim MojiTblMem() As FileFormat.EstMojiCtrlxStructure      'Mem切換え '2015/06/30 
        ' MojiTblMem is declared outside this If so that the drawing-table step can still reach
        ' it. If this block is skipped, the array is never sized, and that step is skipped too,
        ' because it sits behind the same error chain.
        If ErrCode = C_ERR_NO_ERROR Then
            ' Starts with a single element; the read is expected to resize it and place the
            ' records from index 1, which is where the later UseFlag loop begins.
            ReDim MojiTblMem(0)               'Mem切換え 2015/09/29

            '--------------------------------------------------------------
            '1) フラグ排他処理(false)で  Read
            ErrCode = DbTblAs.ReadEstMojiAll(MojiTblMem, True)

            ' A failure here also stops the frame-setting block, so bRet stays False.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The first write copies the rows as read; the drawing-table step may write the
                ' same array again after changing UseFlag.
                ErrCode = DbJobAs.WriteEstMojiAll(MojiTblMem, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If


        '------------------------------------------------------------------------------------
        '((1.P)  2) マスタ画面情報  マーク記号　(EstTmark)　【文字】 2015/09/14
        '------------------------------------------------------------------------------------
        Dim TmarkTblMem() As FileFormat.EstTmarkCtrlxStructure      'Mem切換え '2015/06/30 
        ' Mark-symbol rows are kept at method scope for the same reason as the text rows.
        If ErrCode = C_ERR_NO_ERROR Then
            ' Resized before the read so an earlier call's contents cannot carry over.
            ReDim TmarkTblMem(0)               'Mem切換え 2015/09/29

            '--------------------------------------------------------------
            '1) フラグ排他処理(false)で  Read
            ErrCode = DbTblAs.ReadEstTmarkAll(TmarkTblMem, True)

            ' A failed read skips the write and all sections after it.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' First write of the mark rows, copied unchanged.
                ErrCode = DbJobAs.WriteEstTmarkAll(TmarkTblMem, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        '((1.Q)  3) マスタ画面情報　図面情報(EstZumen)　【文字】 2015/09/28
        '------------------------------------------------------------------------------------
        Dim ZumenTblMem() As FileFormat.EstZumenCtrlxStructure      'Mem切換え '2015/06/30 
        ' Drawing-information rows, kept for the later UseFlag update.
        If ErrCode = C_ERR_NO_ERROR Then
            ' Resized before the read so the buffer starts with a single element.
            ReDim ZumenTblMem(0)               'Mem切換え 2015/09/29

            '--------------------------------------------------------------
            '1) フラグ排他処理(false)で  Read
            ErrCode = DbTblAs.ReadEstZumenAll(ZumenTblMem, True)

            ' A failure here shows the table database's error and skips the write and all later
            ' sections.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' First write of the drawing rows, copied unchanged.
                ErrCode = DbJobAs.WriteEstZumenAll(ZumenTblMem, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If


        '------------------------------------------------------------------------------------
        '((1.R)  4) マスタ画面情報　文字リスト(EstMojiList)　【文字】 2015/09/28
        '------------------------------------------------------------------------------------
        Dim MojilistTblMem() As FileFormat.EstMojiListCtrlxStructure     'Mem切換え '2015/06/30 
        ' Text-list rows, kept for the later UseFlag update.
        If ErrCode = C_ERR_NO_ERROR Then
            ' Resized before the read so the buffer starts with a single element.
            ReDim MojilistTblMem(0)               'Mem切換え 2015/09/29

            '--------------------------------------------------------------
            '1) フラグ排他処理(false)で  Read
            ErrCode = DbTblAs.ReadEstMojiListAll(MojilistTblMem, True)

            ' A failed read skips the write and all sections after it.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' First write of the text-list rows, copied unchanged.
                ErrCode = DbJobAs.WriteEstMojiListAll(MojilistTblMem, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        '((1.S)  5) マスタ画面情報　出力設定情報(EstPaper, EstOut***)　【文字】 2015/12/04
        '------------------------------------------------------------------------------------
        ' 4)出力設定(用紙) file 
        If ErrCode = C_ERR_NO_ERROR Then
            ' Paper settings form one record, so there is no UseFlag pass for them later.
            PaperTbl = New FileFormat.EstPaperxStructure
            '--------------------------------------------------------------
            '(1) フラグ排他処理(false)で  Read
            ErrCode = DbTblAs.ReadEstPaper(PaperTbl, True)

            ' A failure here shows the table database's error and skips the write and all later
            ' sections.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' The job's paper record is replaced by the table's record, using the same
                ' True-read and False-write pair as the other master-screen blocks.
                ErrCode = DbJobAs.WriteEstPaper(PaperTbl, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        ' 5)出力設定(DXF) file 
        If ErrCode = C_ERR_NO_ERROR Then
            ' DXF output rows, filled here and possibly rewritten by the drawing-table step.
            ReDim OutDxfTbl(0)                  ' 2015/12/04
            '--------------------------------------------------------------
            '1) フラグ排他処理(false)で  Read
            ErrCode = DbTblAs.ReadEstOutDxfAll(OutDxfTbl, True)

            ' A failed read skips the write and all sections after it.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' First write of the DXF rows, copied unchanged.
                ErrCode = DbJobAs.WriteEstOutDxfAll(OutDxfTbl, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        ' 6)出力設定(DRA/DRACAD) file 
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' DRA output rows, handled the same way as the DXF rows.
            ReDim OutDraTbl(0)                  ' 2015/12/04
            '--------------------------------------------------------------
            '1) フラグ排他処理(false)で  Read
            ErrCode = DbTblAs.ReadEstOutDraAll(OutDraTbl, True)

            ' A failure here shows the table database's error and skips the write and all later
            ' sections.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' First write of the DRA rows, copied unchanged.
                ErrCode = DbJobAs.WriteEstOutDraAll(OutDraTbl, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If

        End If

        '------------------------------------------------------------------------------------
        ' 7)出力設定(JWC/JWCAD) file 
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' JWC output rows, handled the same way as the DXF rows.
            ReDim OutJwcadTbl(0)                  ' 2015/12/04
            '--------------------------------------------------------------
            '1) フラグ排他処理(false)で  Read
            ErrCode = DbTblAs.ReadEstOutJwcAll(OutJwcadTbl, True)

            ' A failed read skips the write and all sections after it.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' First write of the JWC rows, copied unchanged.
                ErrCode = DbJobAs.WriteEstOutJwcAll(OutJwcadTbl, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If

        End If

        '------------------------------------------------------------------------------------
        ' 8)図面下地（構造図) file (EstDrawBaseKozo)a*25.08.08
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' Structural drawing-base rows; they are matched against the drawing-table entry's
            ' UseNameEstKozo later.
            ReDim DrawBaseKozoTbl(0)
            '--------------------------------------------------------------
            '1) フラグ排他処理(false)で  Read
            ErrCode = DbTblAs.ReadEstDrawBaseKozoAll(DrawBaseKozoTbl, True)

            ' A failure here shows the table database's error and skips the write and all later
            ' sections.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' First write of the structural drawing-base rows, copied unchanged.
                ErrCode = DbJobAs.WriteEstDrawBaseKozoAll(DrawBaseKozoTbl, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        ' 9)図面下地（施工図) file (EstDrawBaseSeko)a*25.08.08
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' Construction drawing-base rows; they are matched against UseNameEstSeko later.
            ReDim DrawBaseSekoTbl(0)                  ' 2015/12/04
            '--------------------------------------------------------------
            '1) フラグ排他処理(false)で  Read
            ErrCode = DbTblAs.ReadEstDrawBaseSekoAll(DrawBaseSekoTbl, True)

            ' A failed read skips the write and all sections after it.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' First write of the construction drawing-base rows, copied unchanged.
                ErrCode = DbJobAs.WriteEstDrawBaseSekoAll(DrawBaseSekoTbl, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '------------------------------------------------------------------------------------
        ' 10)施工画面タグ出力記号設定(EstSeko) file 
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' Construction-screen tag rows; they are matched against UseNameEstSekoTag later.
            ReDim SekoTagTbl(0)                  ' 2015/12/04
            '--------------------------------------------------------------
            '1) フラグ排他処理(false)で  Read
            ErrCode = DbTblAs.ReadEstSekoTagAll(SekoTagTbl, True)

            ' A failure here shows the table database's error and skips the frame-setting block,
            ' so the function returns False.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else
                ' First write of the tag rows, copied unchanged.
                ErrCode = DbJobAs.WriteEstSekoTagAll(SekoTagTbl, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If
        End If

        '2015/11/11
        '------------------------------------------------------------------------------------
        '((1.U.1)  6) マスタ画面情報　図面枠 V1.0.0 (EstmSet)　【文字】 2015/11/11
        '------------------------------------------------------------------------------------
        If ErrCode = C_ERR_NO_ERROR Then
            ' The frame-setting record is the last data copied. Entering this block means every
            ' earlier section succeeded, and that is the only path that can set bRet to True.
            Dim EstmSet As FileFormat.EstmSetxStructure
            EstmSet = New FileFormat.EstmSetxStructure
            '--------------------------------------------------------------
            '1) フラグ排他処理(false)で  Read
            ErrCode = DbTblAs.ReadEstmSet(EstmSet, True)

            ' A failure here still lets the code below run; only the drawing-table step checks
            ' ErrCode again.
            If ErrCode <> C_ERR_NO_ERROR Then
                BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbTblAs.GetErrorMsg(ErrCode)}))
            Else

                ' The job's frame-setting record is replaced by the table's record.
                ErrCode = DbJobAs.WriteEstmSet(EstmSet, False)
                If ErrCode <> C_ERR_NO_ERROR Then
                    BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                End If
            End If

            ' The drawing-table step runs only when this development flag is set; otherwise bRet
            ' becomes True right away, whatever the frame-setting copy returned.
            If BasicTool.DevelopmentFlag.SakuzuTableManager Then
                '------------------------------------------------------------------------------------
                ' 11) 作図テーブル管理
                '------------------------------------------------------------------------------------
                If ErrCode = C_ERR_NO_ERROR Then
                    ' Drawing-table management rows; like the other tables, the loop below reads
                    ' them from index 1.
                    Dim SakuzuTbl(0) As FileFormat.SakuzuTableMgrxStructure
                    ' Read from the table file only. This step writes nothing back for these rows;
                    ' it uses them only to choose which row of each master table is in use.
                    ErrCode = DbTblAs.ReadSakuzuTableMgr(SakuzuTbl, True)

                    ' On a read error a dialog is shown, but the loop below still runs over
                    ' whatever the array holds; with upper bound 0 it does nothing.
                    If ErrCode <> C_ERR_NO_ERROR Then
                        BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                    End If
                    ' Searches for the one management row whose MgrTableName equals the new-job
                    ' name stored in row 1. The final Exit For stops after the first match, so
                    ' only that row drives the updates.
                    For li_F As Integer = 1 To UBound(SakuzuTbl)
                        ' Row 1 serves as the header holding NewJobSakuzuTableName; for example,
                        ' if row 1 names "X" and row 3 has MgrTableName "X", the steps below run
                        ' once using row 3's UseName* values.
                        If SakuzuTbl(li_F).MgrTableName = SakuzuTbl(1).NewJobSakuzuTableName Then
                            ' 1)文字
                            '１ジョブに１件のみ作図されている
                            For li_J As Integer = 1 To UBound(MojiTblMem)
                                ' Each of the ten steps below follows one pattern: find the first
                                ' master row whose TableName equals the selected name, clear
                                ' UseFlag on every row, set it to "1" on the match, and rewrite
                                ' the whole table to the job. If no row matches, that table keeps
                                ' the UseFlag values from its first write.
                                If SakuzuTbl(li_F).UseNameEstMoji = MojiTblMem(li_J).TableName Then
                                    ' Every row is cleared before one is marked, so at most one
                                    ' row carries "1". For example, if rows 1 to 3 are named A, B
                                    ' and C and the selection is B, the flags become "", "1" and
                                    ' "".
                                    For li_I As Integer = 1 To UBound(MojiTblMem)
                                        MojiTblMem(li_I).UseFlag = ""
                                    Next
                                    ' li_J is the index of the matched row, from the enclosing
                                    ' search loop.
                                    MojiTblMem(li_J).UseFlag = "1"
                                    ' The whole text table is written again, replacing the copy
                                    ' written earlier, so the only change from that copy is the
                                    ' UseFlag column.
                                    ErrCode = DbJobAs.WriteEstMojiAll(MojiTblMem, False)
                                    If ErrCode <> C_ERR_NO_ERROR Then
                                        BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                                    End If
                                    ' Leaves the search once the matched row has been written, so
                                    ' a duplicate TableName further down is never marked.
                                    Exit For
                                End If
                            Next
                            ' 2)マーク
                            '１ジョブに１件のみ作図されている
                            For li_J As Integer = 1 To UBound(TmarkTblMem)
                                ' Mark table: the selected name comes from UseNameEstMoji's
                                ' sibling field UseNameEstTmark.
                                If SakuzuTbl(li_F).UseNameEstTmark = TmarkTblMem(li_J).TableName Then
                                    ' Clears every mark row first so that only the match ends up
                                    ' flagged.
                                    For li_I As Integer = 1 To UBound(TmarkTblMem)
                                        TmarkTblMem(li_I).UseFlag = ""
                                    Next
                                    ' Only the matched mark row gets "1".
                                    TmarkTblMem(li_J).UseFlag = "1"
                                    ' Rewrites the full mark table over the copy written earlier.
                                    ErrCode = DbJobAs.WriteEstTmarkAll(TmarkTblMem, False)
                                    If ErrCode <> C_ERR_NO_ERROR Then
                                        BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                                    End If
                                    ' Stops at the first matching mark row.
                                    Exit For
                                End If

                            Next
                            ' 3)図面
                            '１ジョブに１件のみ作図されている
                            For li_J As Integer = 1 To UBound(ZumenTblMem)
                                ' The drawing table is matched on the UseNameEstDanList field.
                                If SakuzuTbl(li_F).UseNameEstDanList = ZumenTblMem(li_J).TableName Then
                                    ' Clears every drawing row first so that only the match ends
                                    ' up flagged.
                                    For li_I As Integer = 1 To UBound(ZumenTblMem)
                                        ZumenTblMem(li_I).UseFlag = ""
                                    Next
                                    ' Only the matched drawing row gets "1".
                                    ZumenTblMem(li_J).UseFlag = "1"
                                    ' Rewrites the full drawing table over the copy written
                                    ' earlier.
                                    ErrCode = DbJobAs.WriteEstZumenAll(ZumenTblMem, False)
                                    If ErrCode <> C_ERR_NO_ERROR Then
                                        BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                                    End If
                                    ' Stops at the first matching drawing row.
                                    Exit For
                                End If

                            Next
                            '  4)文字リスト
                            '１ジョブに１件のみ作図されている
                            For li_J As Integer = 1 To UBound(MojilistTblMem)
                                ' The text-list table is matched on UseNameEstMojiList.
                                If SakuzuTbl(li_F).UseNameEstMojiList = MojilistTblMem(li_J).TableName Then
                                    ' Clears every text-list row first so that only the match ends
                                    ' up flagged.
                                    For li_I As Integer = 1 To UBound(MojilistTblMem)
                                        MojilistTblMem(li_I).UseFlag = ""
                                    Next
                                    ' Only the matched text-list row gets "1".
                                    MojilistTblMem(li_J).UseFlag = "1"
                                    ' Rewrites the full text-list table over the copy written
                                    ' earlier.
                                    ErrCode = DbJobAs.WriteEstMojiListAll(MojilistTblMem, False)
                                    If ErrCode <> C_ERR_NO_ERROR Then
                                        BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                                    End If
                                    ' Stops at the first matching text-list row.
                                    Exit For
                                End If

                            Next

                            ' 5)図面下地（構造図) file (EstDrawBaseKozo)a*25.08.08
                            '１ジョブに１件のみ作図されている
                            For li_J As Integer = 1 To UBound(DrawBaseKozoTbl)
                                ' Structural drawing-base rows are matched on UseNameEstKozo.
                                If SakuzuTbl(li_F).UseNameEstKozo = DrawBaseKozoTbl(li_J).TableName Then
                                    ' Clears every structural drawing-base row first so that only
                                    ' the match ends up flagged.
                                    For li_I As Integer = 1 To UBound(DrawBaseKozoTbl)
                                        DrawBaseKozoTbl(li_I).UseFlag = ""
                                    Next
                                    ' Only the matched structural drawing-base row gets "1".
                                    DrawBaseKozoTbl(li_J).UseFlag = "1"
                                    ' Rewrites the full structural drawing-base table over the
                                    ' copy written earlier.
                                    ErrCode = DbJobAs.WriteEstDrawBaseKozoAll(DrawBaseKozoTbl, False)
                                    If ErrCode <> C_ERR_NO_ERROR Then
                                        BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                                    End If
                                    ' Stops at the first matching structural drawing-base row.
                                    Exit For
                                End If

                            Next

                            ' 6)図面下地（施工図) file (EstDrawBaseSeko)a*25.08.08
                            '１ジョブに１件のみ作図されている
                            For li_J As Integer = 1 To UBound(DrawBaseSekoTbl)
                                ' Construction drawing-base rows are matched on UseNameEstSeko.
                                If SakuzuTbl(li_F).UseNameEstSeko = DrawBaseSekoTbl(li_J).TableName Then
                                    ' Clears every construction drawing-base row first so that
                                    ' only the match ends up flagged.
                                    For li_I As Integer = 1 To UBound(DrawBaseSekoTbl)
                                        DrawBaseSekoTbl(li_I).UseFlag = ""
                                    Next
                                    ' Only the matched construction drawing-base row gets "1".
                                    DrawBaseSekoTbl(li_J).UseFlag = "1"
                                    ' Rewrites the full construction drawing-base table over the
                                    ' copy written earlier.
                                    ErrCode = DbJobAs.WriteEstDrawBaseSekoAll(DrawBaseSekoTbl, False)
                                    If ErrCode <> C_ERR_NO_ERROR Then
                                        BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                                    End If
                                    ' Stops at the first matching construction drawing-base row.
                                    Exit For
                                End If

                            Next

                            ' 7)施工画面タグ出力記号設定(EstSeko) file 
                            '１ジョブに１件のみ作図されている
                            For li_J As Integer = 1 To UBound(SekoTagTbl)
                                ' Tag-setting rows are matched on UseNameEstSekoTag.
                                If SakuzuTbl(li_F).UseNameEstSekoTag = SekoTagTbl(li_J).TableName Then
                                    ' Clears every tag row first so that only the match ends up
                                    ' flagged.
                                    For li_I As Integer = 1 To UBound(SekoTagTbl)
                                        SekoTagTbl(li_I).UseFlag = ""
                                    Next
                                    ' Only the matched tag row gets "1".
                                    SekoTagTbl(li_J).UseFlag = "1"
                                    ' Rewrites the full tag table over the copy written earlier.
                                    ErrCode = DbJobAs.WriteEstSekoTagAll(SekoTagTbl, False)
                                    If ErrCode <> C_ERR_NO_ERROR Then
                                        BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                                    End If
                                    ' Stops at the first matching tag row.
                                    Exit For
                                End If

                            Next
                            ' 8)出力設定(DXF) file  
                            '１ジョブに１件のみ出力されている
                            For li_J As Integer = 1 To UBound(OutDxfTbl)
                                ' DXF output rows are matched on UseNameEstOutDxf.
                                If SakuzuTbl(li_F).UseNameEstOutDxf = OutDxfTbl(li_J).TableName Then
                                    ' Clears every DXF row first so that only the match ends up
                                    ' flagged.
                                    For li_I As Integer = 1 To UBound(OutDxfTbl)
                                        OutDxfTbl(li_I).UseFlag = ""
                                    Next
                                    ' Only the matched DXF row gets "1".
                                    OutDxfTbl(li_J).UseFlag = "1"
                                    ' Rewrites the full DXF table over the copy written earlier.
                                    ErrCode = DbJobAs.WriteEstOutDxfAll(OutDxfTbl, False)
                                    If ErrCode <> C_ERR_NO_ERROR Then
                                        BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                                    End If
                                    ' Stops at the first matching DXF row.
                                    Exit For
                                End If

                            Next

                            ' 9)出力設定(DRA/DRACAD) file
                            '１ジョブに１件のみ出力されている
                            For li_J As Integer = 1 To UBound(OutDraTbl)
                                ' DRA output rows are matched on UseNameEstOutDracad.
                                If SakuzuTbl(li_F).UseNameEstOutDracad = OutDraTbl(li_J).TableName Then
                                    ' Clears every DRA row first so that only the match ends up
                                    ' flagged.
                                    For li_I As Integer = 1 To UBound(OutDraTbl)
                                        OutDraTbl(li_I).UseFlag = ""
                                    Next
                                    ' Only the matched DRA row gets "1".
                                    OutDraTbl(li_J).UseFlag = "1"
                                    ' Rewrites the full DRA table over the copy written earlier.
                                    ErrCode = DbJobAs.WriteEstOutDraAll(OutDraTbl, False)
                                    If ErrCode <> C_ERR_NO_ERROR Then
                                        BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                                    End If
                                    ' Stops at the first matching DRA row.
                                    Exit For
                                End If

                            Next

                            ' 10)出力設定(JWC/JWCAD) file 
                            '１ジョブに１件のみ出力されている
                            For li_J As Integer = 1 To UBound(OutJwcadTbl)
                                ' JWC output rows are matched on UseNameEstOutJwcad.
                                If SakuzuTbl(li_F).UseNameEstOutJwcad = OutJwcadTbl(li_J).TableName Then
                                    ' Clears every JWC row first so that only the match ends up
                                    ' flagged.
                                    For li_I As Integer = 1 To UBound(OutJwcadTbl)
                                        OutJwcadTbl(li_I).UseFlag = ""
                                    Next
                                    ' Only the matched JWC row gets "1".
                                    OutJwcadTbl(li_J).UseFlag = "1"
                                    ' Rewrites the full JWC table over the copy written earlier.
                                    ErrCode = DbJobAs.WriteEstOutJwcAll(OutJwcadTbl, False)
                                    If ErrCode <> C_ERR_NO_ERROR Then
                                        BasicTool.DbErrorMessageShowDialog(FncName, New List(Of String)(New String() {strMes & "：" & DbJobAs.GetErrorMsg(ErrCode)}))
                                    End If
                                    ' Stops at the first matching JWC row.
                                    Exit For
                                End If

                            Next


                            '  未対応　　i)出力設定(配置)設定ファイル
                            Exit For
                        End If
                    Next

                    ' Reached whenever the drawing-table block was entered with no error; errors
                    ' raised by the UseFlag rewrites above are shown in dialogs but do not change
                    ' this result.
                    bRet = True
                End If
            Else
                ' With the development flag off, the result becomes True as soon as the
                ' frame-setting block is entered, whatever the frame-setting copy returned.
                bRet = True
            End If
        End If

        '----------------------------------
        'ジョブファイルCLOSE
        DbJobAs.Close()

        'システムファイルCLOSE
        DbTblAs.Close()

        '----------------------------------
        'ジョブファイルアクセス処理 設定OFF    'True設定では不良発生
        DbJobAs.AutoAccess = True

        ' オブジェクトの破壊
        DbJobAs = Nothing

        'システムファイルアクセス処理 設定OFF  'True設定では不良発生
        DbTblAs.AutoAccess = True

        ' オブジェクトの破壊
        DbTblAs = Nothing

        ' Both files are already closed and released at this point; only this flag tells the
        ' caller whether the copy reached its final step.
        SystemTable2JobData = bRet


    End Function


End Class
End Namespace
