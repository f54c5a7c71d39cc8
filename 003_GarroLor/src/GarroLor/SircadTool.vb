' Unpacks an ST3 file into a work folder and reads the layer conversion tables into typed rows.
' ExtractSircadST3 strips a fixed Shift_JIS title/comment header, writes the remaining bytes as a
' CAB and extracts it. ReadLayerInd lists the enabled Layer{n}.tbl files named in LAYER.IND and
' picks the base table. ReadLayerTbl parses one such table into OutputLayerCAD rows. MakeLayerList
' then splits those rows into per-group lists. No state is shared; results come back through ByRef
' parameters.
Imports System.IO
Imports System.Text
Imports System.Data.SQLite

Imports SCLib4

Namespace GarroLor
Partial Public Class SircadTool
    '----------------------------------------------------------------------
    '   SIREBANO 用共通関数
    '
    '----------------------------------------------------------------------
#Region "Public Const"
    '----------------------------------------------------------------------
    '   CAB Head Size
    '----------------------------------------------------------------------
    Private Const TitleLength As Integer = 64
    ''' <summary>
    ''' Together with TitleLength, this sets the fixed 192-byte header at the front of an ST3 file;
    ''' everything after it is CAB data.
    ''' </summary>
    Private Const CommentLength As Integer = 128

    '----------------------------------------------------------------------
    '   Layer table codes (LAYER.IND, Layer{n}.tbl)
    '----------------------------------------------------------------------
    ' Attribute column: the member code of the row, as PredicateCache reads it too.
    Friend Const gc_sCOMMON As String = "COMMON"
    Friend Const gc_sFFF As String = "FFF"
    Friend Const gc_sFCC As String = "FCC"
    Friend Const gc_sNEMAKI As String = "NEMAKI"
    Friend Const gc_sCOLBASE As String = "COLBASE"
    ' DataKind column.
    Friend Const gc_DK_gridCommon As String = "GridCommon"
    Friend Const gc_DK_gridLevel As String = "GridLevel"
    Friend Const gc_DK_gridWork As String = "GridWork"
    Friend Const gc_DK_FCC As String = "FCC"
    Friend Const gc_DK_Beam As String = "Beam"
    Friend Const gc_DK_Bead As String = "Bead"
    Friend Const gc_DK_Token As String = "Token"
    Friend Const gc_DK_Jiban As String = "Jiban"
    ' DataType column.
    Friend Const gc_DTP As String = "P"
    Friend Const gc_DTC As String = "C"
    Friend Const gc_DTB As String = "B"
    ''' <summary>
    ''' PRE and RC pair with the FCC, NEMAKI and COLBASE rows, while P, C and B pair with the grid
    ''' rows of COMMON.
    ''' </summary>
    Friend Const gc_PRE As String = "PRE"
    Friend Const gc_RC As String = "RC"
    ' LAYER.IND: the flag of a table in use, and the file name of the table read first.
    Friend Const gc_i1 As String = "1"
    Friend Const gc_BaseTableNAME As String = "標準テーブル"

    '===========================================================================
    '   外部公開プロシージャ
    '
    '===========================================================================
#End Region

#Region "ST3ファイルから CABファイル情報の抽出"
    '----------------------------------------------------------------------
    ' 機能      : ST3ファイルから CABファイル情報の抽出
    '
    ' 返り値    : True---正常終了  False---異常終了
    ' 機能説明  : 
    ' 備考      : 
    '----------------------------------------------------------------------
    Public Shared Function ExtractSircadST3(ByVal ST3 As String,
                                            ByRef St3CabFile As String,
                                            ByRef St3ExtractPath As String,
                                            ByRef St3Title As String,
                                            ByRef St3Comment As String,
                                            Optional ByVal MessageTitle As String = "SIRBIM 連携 for Archicad 26") As Boolean
        Dim ret As Boolean = False
        Dim edMsg As String = ""
        ' Paths are built by plain concatenation, so the work path must already end with a
        ' separator.
        Dim wkpath As String = BasicTool.MyWork
        Dim wkCabFile As String = wkpath & Path.GetFileNameWithoutExtension(ST3) & ".cab"
        Dim wkExt As String = wkpath & "CAB"
        Try
            ' Leftovers from an earlier run are removed first so a stale CAB or extracted file
            ' cannot be mistaken for this one.
            If File.Exists(wkCabFile) Then File.Delete(wkCabFile)
            If Directory.Exists(wkExt) Then Directory.Delete(wkExt, True)

            Dim StTit(TitleLength - 1) As Byte              '--- 文書先頭部分の作成  128 + 64 = 192
            Dim StCom(CommentLength - 1) As Byte
            ' The body size is the file length minus the header, so a 1,000-byte file gives an
            ' upper bound of 1000-64-128-1 = 807, which is 808 bytes. A file shorter than 192
            ' bytes cannot form this array and drops into the Catch.
            Dim st3Bin(CInt(New System.IO.FileInfo(ST3).Length) - TitleLength - CommentLength - 1) As Byte

            Dim fs As New FileStream(ST3, FileMode.Open, FileAccess.Read)
            fs.Read(StTit, 0, StTit.Length)
            fs.Read(StCom, 0, StCom.Length)
            fs.Read(st3Bin, 0, st3Bin.Length)
            fs.Close()

            ' Only the bytes after the header are written, so the .cab file starts exactly where
            ' the embedded cabinet starts.
            Dim fw As New FileStream(wkCabFile, FileMode.Create, FileAccess.Write)
            fw.Write(st3Bin, 0, st3Bin.Length)
            fw.Close()
            fw.Dispose()

            If File.Exists(wkCabFile) Then

                Directory.CreateDirectory(wkExt)

                '--- CAB解凍
                If BasicTool.ExtractCAB(wkCabFile, wkExt) Then
                    ' Outputs are set only after extraction succeeds; the extract path gains a
                    ' trailing backslash so callers can append file names directly.
                    St3CabFile = wkCabFile
                    St3ExtractPath = wkExt & "\"
                    ' The header fields are fixed-width and padded with null characters, so the
                    ' nulls are removed after Shift_JIS decoding.
                    St3Title = System.Text.Encoding.GetEncoding("Shift_JIS").GetString(StTit).Replace(vbNullChar, "")
                    St3Comment = System.Text.Encoding.GetEncoding("Shift_JIS").GetString(StCom).Replace(vbNullChar, "")
                    ret = True
                End If

            End If
        Catch ex As Exception
            ' edMsg is filled only by an exception. When the file is written but ExtractCAB
            ' returns False, the warning carries only the generic text.
            edMsg = ex.Message & vbCrLf & vbCrLf
            ret = False
        End Try

        ' On any failure the ByRef outputs are blanked and the partial CAB and folder are deleted,
        ' so callers never see half-filled results.
        If ret = False Then
            St3CabFile = ""
            St3ExtractPath = ""
            St3Title = ""
            St3Comment = ""
            If File.Exists(wkCabFile) Then File.Delete(wkCabFile)
            If Directory.Exists(wkExt) Then Directory.Delete(wkExt, True)
            BasicTool.WarningMessage(MessageTitle, edMsg & "ST3ファイルの読み込みに失敗しました！！" & vbCrLf & vbCrLf & ST3)
        End If

        Return ret
    End Function
#End Region

#Region "レイヤー変換ファイルの読込"
    '----------------------------------------------------------------------
    ' 機能      : レイヤー変換テーブルの読込
    '
    ' 返り値    : True---情報あり  False---情報なし
    ' 機能説明  : 
    ' 備考      : 
    '----------------------------------------------------------------------
    Public Shared Function ReadLayerInd(ByVal Fpath As String, ByRef File As List(Of ReadLayerTable), ByRef SelectFileName As String) As Boolean
        Dim ret As Boolean
        Dim SaveListTemp As New List(Of IndicatorRecord)
        ' Fpath is joined without a separator, so it must end with one, as the extract path from
        ' ExtractSircadST3 does.
        Dim FilePath As String = Fpath & "LAYER.IND"
        If System.IO.File.Exists(FilePath) Then
            Dim inp As New System.IO.FileStream(path:=FilePath, mode:=System.IO.FileMode.Open, access:=System.IO.FileAccess.Read)
            Dim bi As New System.IO.BinaryReader(inp)
            bi.BaseStream.Position = 0

            Dim IntList As New List(Of IndicatorRecord)
            Dim Inds As New IndicatorRecord
            ' LAYER.IND holds exactly nine fixed records, read in sequence from the start of the
            ' file.
            For i As Integer = 1 To 9
                ' Each record is read as three fields with widths 1, 1 and 34. Order keeps the
                ' record's position, 1 to 9, which names its Layer{n}.tbl file.
                Dim ss As New IndicatorRecord With {.Enabled = ReadTrimmedString(1, bi), .Title = ReadTrimmedString(1, bi), .Note = ReadTrimmedString(34, bi), .Order = i}
                Inds = ss
                IntList.Add(Inds)
            Next

            bi.Close()
            bi.Dispose()
            inp.Close()
            inp.Dispose()

            '変換データのみ抽出
            SaveListTemp = IntList.FindAll(Function(n) n.Title = gc_i1)

            '出力リストの初期化
            Dim ReadTbl As New ReadLayerTable
            ' The caller's list is cleared and refilled in place, so it must already exist.
            File.Clear()
            For Each item As IndicatorRecord In SaveListTemp
                Dim tmp As New ReadLayerTable
                ' After the filter above this is always True.
                tmp.UseFlag = If(item.Title = "1", True, False)
                tmp.FileName = item.Note
                ' For example, the third record with Title "1" and Fpath "C:\w\" gives
                ' "C:\w\Layer3.tbl".
                tmp.FilePath = Fpath & "Layer" & item.Order & ".tbl"
                ReadTbl = tmp
                File.Add(ReadTbl)
            Next

            ' Precondition: one of the enabled records must carry the base table name. Find
            ' returns Nothing otherwise, and reading FilePath then raises an exception to the
            ' caller.
            SelectFileName = File.Find(Function(n) n.FileName = gc_BaseTableNAME).FilePath

            ret = True
        Else
            ' False only means LAYER.IND is absent; File and SelectFileName are left as the caller
            ' passed them.
            ret = False
        End If

        Return ret
    End Function
#End Region

#Region "TBLファイル内容読込"
    '----------------------------------------------------------------------
    ' 機能      : レイヤー変換情報テーブルの作成
    '
    ' 返り値    : 
    ' 機能説明  : 
    ' 備考      : 
    '----------------------------------------------------------------------
    Public Shared Function ReadLayerTbl(ByVal Filepath As String, ByRef LayerList As List(Of OutputLayerCAD)) As String
        ' The table is read as text in the system default encoding.
        Dim sr As New StreamReader(Filepath, System.Text.Encoding.Default)
        Dim cDEFA As New List(Of String)
        Dim DmakeString As String
        Dim na(), nb() As String
        Dim ex As Integer
        Dim ExTypeName As String = ""
        Try
            Do While sr.Peek() >= 0
                DmakeString = sr.ReadLine
                na = DmakeString.Split(","c)
                If ex > 0 Then
                    ' Columns are ID, DataType, DataKind, Attribute, layer spec, LineNo and
                    ' ColorNo. A short or non-numeric row throws out of the method after Finally
                    ' closes the reader.
                    Dim tmp As New OutputLayerCAD With {.ID = Integer.Parse(na(0)),
                                                    .DataType = Trim(na(1)),
                                                    .DataKind = Trim(na(2)),
                                                    .Attribute = Trim(na(3))}
                    'CADのグループ情報を含む[GroupNo.][:][LayerName]のテキストを処理する
                    If na(4).Contains(":") Then
                        ' A spec such as "3:通り芯" gives GroupName "3" and LayerName "通り芯"; text
                        ' after a second colon is dropped.
                        nb = na(4).Split(":"c)
                        tmp.GroupName = Trim(nb(0))
                        tmp.LayerName = Trim(nb(1))
                        ' One grouped spec anywhere in the file is enough to mark the whole table
                        ' as jw_cad.
                        If ExTypeName = "" Then
                            ExTypeName = "jw_cad"
                        End If
                    Else
                        tmp.LayerName = Trim(na(4))
                    End If
                    tmp.LineNo = Integer.Parse(na(5))
                    tmp.ColorNo = Integer.Parse(na(6))

                    ' Rows are appended without clearing LayerList, so reading several tables into
                    ' one list accumulates them.
                    LayerList.Add(tmp)
                End If
                ex += 1
            Loop
        Finally
            sr.Close()
            sr.Dispose()
        End Try

        ' An empty string means no row used the group:layer form.
        Return ExTypeName
    End Function
#End Region

    '----------------------------------------------------------------------
    ' 機能      : レイヤー変換が必要かの結果集計
    '             グリッド/通り芯の線分変換追加対応
    '
    ' 返り値    : 
    ' 機能説明  : 
    ' 備考      : 
    '----------------------------------------------------------------------
    Public Shared Sub MakeLayerList(ByVal DXFList As List(Of OutputLayerCAD),
                                    ByRef LayerCommon As List(Of OutputLayerCAD),
                                    ByRef LayerFFF As List(Of OutputLayerCAD),
                                    ByRef LayerFCC As List(Of OutputLayerCAD),
                                    ByRef LayerNemaki As List(Of OutputLayerCAD),
                                    ByRef LayerColBase As List(Of OutputLayerCAD),
                                    ByRef LayerCCC As List(Of OutputLayerCAD),
                                    ByRef LayerGGG As List(Of OutputLayerCAD),
                                    ByRef LayerBBB As List(Of OutputLayerCAD),
                                    ByRef LayerWWW As List(Of OutputLayerCAD),
                                    ByRef LayerKUI As List(Of OutputLayerCAD),
                                    ByRef LayerBRA As List(Of OutputLayerCAD),
                                    ByRef LayerJoint As List(Of OutputLayerCAD),
                                    ByRef LayerSLB As List(Of OutputLayerCAD))
        ' Each helper assigns a new list to its ByRef argument rather than filling the one passed
        ' in.
        CollectCommonLayers(DXFList, LayerCommon)
        CollectFffLayers(DXFList, LayerFFF)
        CollectFccLayers(DXFList, LayerFCC)
        CollectNemakiLayers(DXFList, LayerNemaki)
        CollectColBaseLayers(DXFList, LayerColBase)
        GatherCccLayers(DXFList, LayerCCC)
        GatherGggLayers(DXFList, LayerGGG)
        GatherBbbLayers(DXFList, LayerBBB)
        GatherWwwLayers(DXFList, LayerWWW)
        GatherKuiLayers(DXFList, LayerKUI)
        GatherBraLayers(DXFList, LayerBRA)
        GatherJointLayers(DXFList, LayerJoint)
        GatherSlbLayers(DXFList, LayerSLB)
    End Sub

    Private Shared Sub CollectCommonLayers(ByVal DXFList As List(Of OutputLayerCAD),
                                    ByRef LayerCommon As List(Of OutputLayerCAD))
        ' Rows are first narrowed by Attribute. Each Find below then fills one fixed slot, so a
        ' slot's index identifies its DataKind and DataType pair.
        Dim SaveListTemp As List(Of OutputLayerCAD) = DXFList.FindAll(Function(n) n.Attribute = gc_sCOMMON)

        ' Index 0 is GridCommon/P, and index 4 is GridLevel/C. A slot with no matching row holds
        ' Nothing, and with duplicate rows the first in file order wins.
        LayerCommon = New List(Of OutputLayerCAD) From {
            SaveListTemp.Find(Function(n) n.Attribute = gc_sCOMMON AndAlso n.DataKind = gc_DK_gridCommon AndAlso n.DataType = gc_DTP),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sCOMMON AndAlso n.DataKind = gc_DK_gridCommon AndAlso n.DataType = gc_DTC),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sCOMMON AndAlso n.DataKind = gc_DK_gridCommon AndAlso n.DataType = gc_DTB),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sCOMMON AndAlso n.DataKind = gc_DK_gridLevel AndAlso n.DataType = gc_DTP),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sCOMMON AndAlso n.DataKind = gc_DK_gridLevel AndAlso n.DataType = gc_DTC),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sCOMMON AndAlso n.DataKind = gc_DK_gridLevel AndAlso n.DataType = gc_DTB),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sCOMMON AndAlso n.DataKind = gc_DK_gridWork AndAlso n.DataType = gc_DTP),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sCOMMON AndAlso n.DataKind = gc_DK_gridWork AndAlso n.DataType = gc_DTC),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sCOMMON AndAlso n.DataKind = gc_DK_gridWork AndAlso n.DataType = gc_DTB)
        }
    End Sub

    Private Shared Sub CollectFffLayers(ByVal DXFList As List(Of OutputLayerCAD),
                                     ByRef LayerFFF As List(Of OutputLayerCAD))
        Dim SaveListTemp As List(Of OutputLayerCAD) = DXFList.FindAll(Function(n) n.Attribute = gc_sFFF)

        ' Slot 0 is taken from all rows by ID 2001, whatever their Attribute. Slots 1 to 5 come
        ' from the FFF rows by ID, and 6205 is not among them.
        LayerFFF = New List(Of OutputLayerCAD) From {
            DXFList.Find(Function(n) n.ID = 2001),
            SaveListTemp.Find(Function(n) n.ID = 6201),
            SaveListTemp.Find(Function(n) n.ID = 6202),
            SaveListTemp.Find(Function(n) n.ID = 6203),
            SaveListTemp.Find(Function(n) n.ID = 6204),
            SaveListTemp.Find(Function(n) n.ID = 6206)
        }
    End Sub

    Private Shared Sub CollectFccLayers(ByVal DXFList As List(Of OutputLayerCAD),
                                     ByRef LayerFCC As List(Of OutputLayerCAD))
        Dim SaveListTemp As List(Of OutputLayerCAD) = DXFList.FindAll(Function(n) n.Attribute = gc_sFCC)

        ' Slot 0 searches the full list, but its Attribute test makes the result the same as
        ' searching the FCC rows. Slots run FCC, Beam and Bead, each as PRE then RC.
        LayerFCC = New List(Of OutputLayerCAD) From {
            DXFList.Find(Function(n) n.Attribute = gc_sFCC AndAlso n.DataKind = gc_DK_FCC AndAlso n.DataType = gc_PRE),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sFCC AndAlso n.DataKind = gc_DK_FCC AndAlso n.DataType = gc_RC),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sFCC AndAlso n.DataKind = gc_DK_Beam AndAlso n.DataType = gc_PRE),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sFCC AndAlso n.DataKind = gc_DK_Beam AndAlso n.DataType = gc_RC),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sFCC AndAlso n.DataKind = gc_DK_Bead AndAlso n.DataType = gc_PRE),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sFCC AndAlso n.DataKind = gc_DK_Bead AndAlso n.DataType = gc_RC)
        }
    End Sub

    Private Shared Sub CollectNemakiLayers(ByVal DXFList As List(Of OutputLayerCAD),
                                     ByRef LayerNemaki As List(Of OutputLayerCAD))
        Dim SaveListTemp As List(Of OutputLayerCAD) = DXFList.FindAll(Function(n) n.Attribute = gc_sNEMAKI)

        ' Two slots in fixed order, Token PRE then Token RC, each Nothing when no row matches.
        LayerNemaki = New List(Of OutputLayerCAD) From {
            DXFList.Find(Function(n) n.Attribute = gc_sNEMAKI AndAlso n.DataKind = gc_DK_Token AndAlso n.DataType = gc_PRE),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sNEMAKI AndAlso n.DataKind = gc_DK_Token AndAlso n.DataType = gc_RC)
        }
    End Sub

    Private Shared Sub CollectColBaseLayers(ByVal DXFList As List(Of OutputLayerCAD),
                                     ByRef LayerColBase As List(Of OutputLayerCAD))
        Dim SaveListTemp As List(Of OutputLayerCAD) = DXFList.FindAll(Function(n) n.Attribute = gc_sCOLBASE)

        ' Two slots, Jiban PRE then Jiban RC, following the same first-match, Nothing-if-absent
        ' rule as the other groups.
        LayerColBase = New List(Of OutputLayerCAD) From {
            SaveListTemp.Find(Function(n) n.Attribute = gc_sCOLBASE AndAlso n.DataKind = gc_DK_Jiban AndAlso n.DataType = gc_PRE),
            SaveListTemp.Find(Function(n) n.Attribute = gc_sCOLBASE AndAlso n.DataKind = gc_DK_Jiban AndAlso n.DataType = gc_RC)
        }
    End Sub

End Class
End Namespace
