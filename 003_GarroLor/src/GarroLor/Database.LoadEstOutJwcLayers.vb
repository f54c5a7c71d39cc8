' Loads the JW-CAD output layer settings stored for one table ID from either TblEstOutJwcadLayer
' or EstOutJwcadLayer into a 1-based array. It then fills gaps from the default layer set returned
' by DefaultDataSet.SetDefaultEstOutjwc. First it reads every stored row and notes where certain
' stored item names sit. Then, for each default layer missing from the array, it appends a clone
' of the default. Where a related stored record exists, that clone takes the stored group, layer
' name, colour and line type.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCADALib

Namespace GarroLor
Partial Public Class Database
    ''' <summary>
    ''' Fills outjwclayer from index 1 upward and returns 0 on success or when no stored rows exist,
    ''' the SQLite error code on a database error, and 10000 on any other exception or when nothing
    ''' was loaded; element 0 is never filled.
    ''' </summary>
    Private Function LoadLayerRecords(ByVal tblid As Integer, ByRef outjwclayer() As FileFormat.EstOutJwcLayerxStructure, ByVal IsTblTable As Boolean) As Integer
        Dim retstatus As Integer
        Dim Str1, Str2 As String
        Dim sql As String
        Dim rd As SQLiteDataReader = Nothing
        Dim clayer As FileFormat.EstOutJwcLayerxStructure
        ' Default layer set; only element 1 and its OutputJwc.Layer entries from index 1 are used
        ' below.
        Dim LayerNameList() As FileFormat.EstOutJwcCtrlxStructure
        Dim j, k As Integer
        Dim cnt As Integer
        Dim col As Integer
        Dim indx As Integer
        Dim colName As String

        'Ver.1.2.2.0 Add     全ての図枠のレイヤーを削除した場合に、図枠のレイヤーが存在しないため、全てデフォルト値がセットされてしまう対策
        Dim ToriIndex As Integer = 0
        ' Each of these holds the 1-based position in outjwclayer of a stored record with a
        ' matching ItemName, and stays 0 when no such record was read.
        Dim LtStIndex As Integer = 0            '通り芯
        Dim LtGrIndex As Integer = 0            '通りグループ
        Dim LFDnIndex As Integer = 0            '基礎伏図-テキスト
        Dim LFTek1Index As Integer = 0          '基礎伏図-基礎断面リスト
        Dim LFTek2Index As Integer = 0          '基礎伏図-基礎断面リスト
        Dim LFTek3Index As Integer = 0          '基礎伏図-基礎断面リスト
        Dim LFPileIndex As Integer = 0          '基礎伏図-基礎断面リスト-杭形状
        Dim LFJikuIndex As Integer = 0          '基礎伏図-軸
        Dim LCDnIndex As Integer = 0            '基礎断面-テキスト
        Dim LCTkIndex As Integer = 0            '基礎断面-凡例
        Dim LCSkIndex As Integer = 0            '基礎断面-断面
        Dim LCTek1Index As Integer = 0          '基礎断面-断面
        Dim LCTek2Index As Integer = 0          '基礎断面-断面
        Dim LCTek3Index As Integer = 0          '基礎断面-断面
        Dim LCSDanIndex As Integer = 0          '基礎断面-スタブ断面
        Dim LCSBanIndex As Integer = 0          '基礎断面-スタブ配筋
        Dim LCBpIDIndex As Integer = 0          '基礎断面-ベースプレート
        Dim LCBpBtIndex As Integer = 0          '基礎断面-ベースプレートボルト
        Dim LCNemaIndex As Integer = 0          '基礎断面-根巻き配筋
        Dim LGDnIndex As Integer = 0            '基礎断面グリッド-テキスト
        Dim LGTkIndex As Integer = 0            '基礎断面グリッド-凡例
        Dim LGTek1Index As Integer = 0          '基礎断面グリッド-断面
        Dim LGTek2Index As Integer = 0          '基礎断面グリッド-断面
        Dim LGTek3Index As Integer = 0          '基礎断面グリッド-断面
        Dim LGTek4Index As Integer = 0          '基礎断面グリッド-断面
        Dim LGTek5Index As Integer = 0          '基礎断面グリッド-断面
        Dim LGSDanIndex As Integer = 0          '基礎断面グリッド-スタブ断面
        Dim LGSlabIndex As Integer = 0          '基礎断面グリッド-スラブ断面
        Dim LWDnIndex As Integer = 0            '壁伏図-テキスト
        Dim LWTyIndex As Integer = 0            '壁伏図-壁伏図断面ボックス（横）
        Dim LWTtIndex As Integer = 0            '壁伏図-壁伏図断面（横）の凡例
        Dim LPDnJKIndex As Integer = 0          '柱伏図-柱伏図断面-柱
        Dim LPDnBTIndex As Integer = 0          '柱伏図-柱伏図断面-梁
        Dim LPTkIndex As Integer = 0            '断面リスト-凡例
        Dim LPT1IDIndex As Integer = 0          '断面リスト-断面
        Dim LBDnIndex As Integer = 0            '梁伏図-テキスト
        Dim LCTDhIDIndex As Integer = 0         '柱・梁リスト-断面
        Dim TugitePlateIndex As Integer = 0
        Dim TugiteBoltIndex As Integer = 0
        Dim LGTDhIDIndex As Integer = 0         '柱リストグリッド-断面
        ' Set when a default layer's ItemName is already present in outjwclayer.
        Dim bFind As Boolean

        retstatus = 0
        ' Leaves the caller with a one-element array whose index 0 is unused, so the early return
        ' below still hands back a valid array.
        ReDim outjwclayer(0)

        ' IsTblTable picks which of the two tables is read; both are filtered by the same TblID.
        If IsTblTable Then
            Str1 = "TblEstOutJwcadLayer"
        Else
            Str1 = "EstOutJwcadLayer"
        End If
        Str2 = " WHERE TblID=" & tblid
        sql = "Select * FROM " & Str1 & Str2

        cnt = GetRecordNumber(Str1, Str2)
        ' With no stored rows the method returns 0 at once, so no defaults are appended and the
        ' array keeps only index 0.
        If cnt < 1 Then Return 0

        ' Sized cnt+1 so rows land at 1..cnt; the reader below writes by position, so it relies on
        ' returning the same number of rows as this count.
        ReDim outjwclayer(cnt)
        For j = 1 To cnt
            outjwclayer(j) = New FileFormat.EstOutJwcLayerxStructure
        Next j

        ' Fetched before the read so the default layer list is ready for the gap-filling pass
        ' after the reader closes.
        LayerNameList = DefaultDataSet.SetDefaultEstOutjwc()

        Try
            _command.CommandText = sql
            rd = _command.ExecuteReader
            cnt = 0
            Do
                If Not rd.Read() Then Exit Do

                ' cnt is reused as the write position and ends as the number of rows actually
                ' read.
                cnt = cnt + 1

                ' A fresh object per row means a NULL column keeps whatever the constructor sets
                ' rather than the previous row's value.
                clayer = New FileFormat.EstOutJwcLayerxStructure

                col = rd.FieldCount - 1
                For j = 0 To col
                    ' NULL columns are skipped, so CStr/CInt never see DBNull.
                    If rd.IsDBNull(j) = False Then
                        colName = rd.GetName(j)
                        ' Columns are matched by name, so column order does not matter and columns
                        ' other than these five are ignored.
                        Select Case colName
                            Case "ItemName" : clayer.ItemName = CStr(rd("ItemName"))
                            Case "GroupName" : clayer.GroupName = CStr(rd("GroupName"))
                            Case "LayerName" : clayer.LayerName = CStr(rd("LayerName"))
                            Case "ColorNo" : clayer.ColorNo = CInt(rd("ColorNo"))
                            Case "LineNo" : clayer.LineNo = CInt(rd("LineNo"))
                        End Select
                    End If
                Next j

                ' A new object is built from the five fields rather than storing clayer itself.
                outjwclayer(cnt) = New FileFormat.EstOutJwcLayerxStructure(clayer.ItemName, clayer.GroupName, clayer.LayerName, clayer.ColorNo, clayer.LineNo)
            Loop

            ' Closed before the gap-filling pass, which only works on the in-memory array.
            rd.Close()

            '図枠レイヤー取得コマンド追加
            '全ての図枠のレイヤーを削除した場合に、図枠のレイヤーが存在しないため、全てデフォルト値がセットされてしまう対策
            For j = 1 To cnt
                ' Records where each known stored item sits; if an ItemName occurs twice, the
                ' later position wins.
                Select Case outjwclayer(j).ItemName
                    ' KisoJiku feeds both the ToriLine default and LFJiku, but a ToriLine row read
                    ' later takes LFJikuIndex over.
                    Case "KisoJiku" : ToriIndex = j : LFJikuIndex = j
                    Case "Sute" : LtStIndex = j
                    Case "Guri" : LtGrIndex = j
                    Case "KisoLine" : LFDnIndex = j
                    Case "KisoRebarU" : LFTek1Index = j
                    Case "KisoRebarD" : LFTek2Index = j
                    Case "KisoTunagi" : LFTek3Index = j
                    Case "KuiLine" : LFPileIndex = j
                    Case "ToriLine" : LFJikuIndex = j
                    ' One stored record can serve two default layers; here HasiLineRC feeds both
                    ' LCDnID and LCTDhID.
                    Case "HasiLineRC" : LCDnIndex = j : LCTDhIDIndex = j
                    Case "HasiRebar" : LCTkIndex = j
                    Case "HasiAxial" : LCSkIndex = j
                    Case "HasiHoop" : LCTek1Index = j
                    Case "HasiSubHoop" : LCTek2Index = j
                    Case "HasiHaba" : LCTek3Index = j
                    Case "HasiLineS" : LCSDanIndex = j
                    Case "HasiBandS" : LCSBanIndex = j
                    Case "BasePlate" : LCBpIDIndex = j
                    Case "AnkerBolt" : LCBpBtIndex = j
                    Case "NemakiLine" : LCNemaIndex = j
                    Case "HariLineRC" : LGDnIndex = j : LGTDhIDIndex = j
                    Case "HariRebar" : LGTkIndex = j
                    Case "HariStirrup" : LGTek1Index = j
                    Case "HariSubStirrup" : LGTek2Index = j
                    Case "HariHara" : LGTek3Index = j
                    Case "HariNaka" : LGTek4Index = j
                    Case "HariHaba" : LGTek5Index = j
                    Case "HariLineS" : LGSDanIndex = j
                    Case "SlabLine" : LGSlabIndex = j
                    Case "WallLine" : LWDnIndex = j
                    Case "WallYoko" : LWTyIndex = j
                    Case "WallTate" : LWTtIndex = j
                    Case "KuiJK" : LPDnJKIndex = j
                    Case "KuiBT" : LPDnBTIndex = j
                    Case "KuiRebar" : LPTkIndex = j
                    Case "KuiHoop" : LPT1IDIndex = j
                    Case "BraceLine" : LBDnIndex = j
                    Case "TugitePlate" : TugitePlateIndex = j
                    Case "TugiteBolt" : TugiteBoltIndex = j
                End Select

            Next j

            '-----------------------------------------------------------------------------------------------------------------------
            '色データ関連テーブルにデータがない場合、デフォルト化する。
            '-----------------------------------------------------------------------------------------------------------------------
            For k = 1 To UBound(LayerNameList(1).OutputJwc.Layer, 1)
                ' With DrawLayerFuseJikuList off, every default named in this Select is skipped
                ' and never appended. Of the names mapped further down, only ToriLine can then
                ' reach the copy step; defaults outside both lists are still appended unchanged.
                If BasicTool.DevelopmentFlag.DrawLayerFuseJikuList = False Then
                    'VER.2016.02.18
                    Select Case LayerNameList(1).OutputJwc.Layer(k).ItemName
                        Case "LtStID" : Continue For
                        Case "LtGrID" : Continue For
                        Case "LFDnID" : Continue For
                        Case "LFTek1" : Continue For
                        Case "LFTek2" : Continue For
                        Case "LFTek3" : Continue For
                        Case "LFPile" : Continue For
                        Case "LFJiku" : Continue For
                        Case "LCDnID" : Continue For
                        Case "LCTkID" : Continue For
                        Case "LCSkID" : Continue For
                        Case "LCTek1" : Continue For
                        Case "LCTek2" : Continue For
                        Case "LCTek3" : Continue For
                        Case "LCSDan" : Continue For
                        Case "LCSBan" : Continue For
                        Case "LCBpID" : Continue For
                        Case "LCBpBt" : Continue For
                        Case "LCNema" : Continue For
                        Case "LGDnID" : Continue For
                        Case "LGTkID" : Continue For
                        Case "LGTek1" : Continue For
                        Case "LGTek2" : Continue For
                        Case "LGTek3" : Continue For
                        Case "LGTek4" : Continue For
                        Case "LGTek5" : Continue For
                        Case "LGSDan" : Continue For
                        Case "LGSlab" : Continue For
                        Case "LWDnID" : Continue For
                        Case "LWTyID" : Continue For
                        Case "LWTtID" : Continue For
                        Case "LWTlID" : Continue For
                        Case "LWTrID" : Continue For
                        Case "LPDnID" : Continue For
                        Case "LPDnJK" : Continue For
                        Case "LPDnBT" : Continue For
                        Case "LPTkID" : Continue For
                        Case "LPT1ID" : Continue For
                        Case "LBDnID" : Continue For
                        Case "LCTDnID" : Continue For
                        Case "LCTDhID" : Continue For
                        Case "LCTFaID" : Continue For
                        Case "LCTFbID" : Continue For
                        Case "LCTFcID" : Continue For
                        Case "LCTFdID" : Continue For
                        Case "LCTFeID" : Continue For
                        Case "LCTWaID" : Continue For
                        Case "LCTWbID" : Continue For
                        Case "LCTWcID" : Continue For
                        Case "LCTWdID" : Continue For
                        Case "LCTWeID" : Continue For
                        Case "LCTWfID" : Continue For
                        Case "LGTDnID" : Continue For
                        Case "LGTDhID" : Continue For
                        Case "LGTFaID" : Continue For
                        Case "LGTFbID" : Continue For
                        Case "LGTFcID" : Continue For
                        Case "LGTFdID" : Continue For
                        Case "LGTFeID" : Continue For
                        Case "LGTWaID" : Continue For
                        Case "LGTWbID" : Continue For
                        Case "LGTWcID" : Continue For
                        Case "LGTWdID" : Continue For
                        Case "LGTWeID" : Continue For
                        Case "LGTWfID" : Continue For
                    End Select
                End If
                'VER.2016.02.18
                bFind = False
                ' The search runs to the current cnt, which grows as defaults are appended, so a
                ' default ItemName listed twice is only added once.
                For col = 1 To cnt
                    If outjwclayer(col).ItemName = LayerNameList(1).OutputJwc.Layer(k).ItemName Then
                        bFind = True : Exit For
                    End If
                Next col

                ' Only defaults with no stored record of the same ItemName are added; stored rows
                ' are never overwritten.
                If bFind = False Then
                    ' indx 0 means no related stored record, so the default is appended unchanged.
                    indx = 0

                    ' Maps each default ItemName to the position of a related stored record;
                    ' several defaults can share one source.
                    Select Case LayerNameList(1).OutputJwc.Layer(k).ItemName
                        Case "ToriLine" : indx = ToriIndex
                        Case "LtStID" : indx = LtStIndex
                        Case "LtGrID" : indx = LtGrIndex
                        Case "LFDnID" : indx = LFDnIndex
                        Case "LFTek1" : indx = LFTek1Index
                        Case "LFTek2" : indx = LFTek2Index
                        Case "LFTek3" : indx = LFTek3Index
                        Case "LFPile" : indx = LFPileIndex
                        Case "LFJiku" : indx = LFJikuIndex
                        Case "LCDnID" : indx = LCDnIndex
                        Case "LCTkID" : indx = LCTkIndex
                        Case "LCSkID" : indx = LCSkIndex
                        Case "LCTek1" : indx = LCTek1Index
                        Case "LCTek2" : indx = LCTek2Index
                        Case "LCTek3" : indx = LCTek3Index
                        Case "LCSDan" : indx = LCSDanIndex
                        Case "LCSBan" : indx = LCSBanIndex
                        Case "LCBpID" : indx = LCBpIDIndex
                        Case "LCBpBt" : indx = LCBpBtIndex
                        Case "LCNema" : indx = LCNemaIndex
                        Case "LGDnID" : indx = LGDnIndex
                        Case "LGTkID" : indx = LGTkIndex
                        Case "LGTek1" : indx = LGTek1Index
                        Case "LGTek2" : indx = LGTek2Index
                        Case "LGTek3" : indx = LGTek3Index
                        Case "LGTek4" : indx = LGTek4Index
                        Case "LGTek5" : indx = LGTek5Index
                        Case "LGSDan" : indx = LGSDanIndex
                        Case "LGSlab" : indx = LGSlabIndex
                        Case "LWDnID" : indx = LWDnIndex
                        Case "LWTyID" : indx = LWTyIndex
                        Case "LWTtID" : indx = LWTtIndex
                        ' LWTlID and LWTrID both borrow from the WallTate record, as LWTtID does.
                        Case "LWTlID" : indx = LWTtIndex
                        Case "LWTrID" : indx = LWTtIndex
                        ' LPDnID takes its settings from the KuiLine record via LFPileIndex.
                        Case "LPDnID" : indx = LFPileIndex
                        Case "LPDnJK" : indx = LPDnJKIndex
                        Case "LPDnBT" : indx = LPDnBTIndex
                        Case "LPTkID" : indx = LPTkIndex
                        Case "LPT1ID" : indx = LPT1IDIndex
                        Case "LBDnID" : indx = LBDnIndex
                        ' LCTDnID reuses the HasiLineRC position, and LGTDnID further down reuses
                        ' HariLineRC.
                        Case "LCTDnID" : indx = LCDnIndex
                        Case "LCTDhID" : indx = LCTDhIDIndex
                        Case "LCTFaID" : indx = TugitePlateIndex
                        Case "LCTFbID" : indx = TugitePlateIndex
                        Case "LCTFcID" : indx = TugiteBoltIndex
                        Case "LCTFdID" : indx = TugiteBoltIndex
                        Case "LCTFeID" : indx = TugitePlateIndex
                        Case "LCTWaID" : indx = TugitePlateIndex
                        Case "LCTWbID" : indx = TugiteBoltIndex
                        Case "LCTWcID" : indx = TugiteBoltIndex
                        Case "LCTWdID" : indx = TugitePlateIndex
                        Case "LCTWeID" : indx = TugiteBoltIndex
                        Case "LCTWfID" : indx = TugiteBoltIndex
                        Case "LGTDnID" : indx = LGDnIndex
                        Case "LGTDhID" : indx = LGTDhIDIndex
                        Case "LGTFaID" : indx = TugitePlateIndex
                        Case "LGTFbID" : indx = TugitePlateIndex
                        Case "LGTFcID" : indx = TugiteBoltIndex
                        Case "LGTFdID" : indx = TugiteBoltIndex
                        Case "LGTFeID" : indx = TugitePlateIndex
                        Case "LGTWaID" : indx = TugitePlateIndex
                        Case "LGTWbID" : indx = TugiteBoltIndex
                        Case "LGTWcID" : indx = TugiteBoltIndex
                        Case "LGTWdID" : indx = TugitePlateIndex
                        Case "LGTWeID" : indx = TugiteBoltIndex
                        Case "LGTWfID" : indx = TugiteBoltIndex
                    End Select

                    clayer = New FileFormat.EstOutJwcLayerxStructure

                    ' The clone supplies ItemName and every field not overwritten below, so a
                    ' missing source record leaves the full default.
                    clayer = LayerNameList(1).OutputJwc.Layer(k).Clone()
                    If indx > 0 Then
                        ' ToriLine copies only colour and line type, so its group and layer names
                        ' stay the defaults rather than the KisoJiku ones.
                        If LayerNameList(1).OutputJwc.Layer(k).ItemName = "ToriLine" Then
                            clayer.ColorNo = outjwclayer(indx).ColorNo
                            clayer.LineNo = outjwclayer(indx).LineNo
                        Else
                            ' Other layers take group, layer name, colour and line type together
                            ' from the source record.
                            clayer.GroupName = outjwclayer(indx).GroupName
                            clayer.LayerName = outjwclayer(indx).LayerName
                            clayer.ColorNo = outjwclayer(indx).ColorNo
                            clayer.LineNo = outjwclayer(indx).LineNo
                        End If
                    End If

                    ' Appended after the stored rows; ReDim Preserve keeps earlier positions, so
                    ' the saved indexes stay valid.
                    cnt += 1
                    ReDim Preserve outjwclayer(cnt)
                    ' Stored as a new object built from the clone's five fields, matching how read
                    ' rows are stored.
                    outjwclayer(cnt) = New FileFormat.EstOutJwcLayerxStructure(clayer.ItemName, clayer.GroupName, clayer.LayerName, clayer.ColorNo, clayer.LineNo)
                End If
            Next k

            ' Reached only when the reader returned no rows and no default was appended;
            ' GetRecordNumber had counted at least one row.
            If cnt = 0 Then retstatus = 10000
        Catch ex As SQLiteException
            ' A database error returns the SQLite error code; outjwclayer may then hold partly
            ' filled entries.
            retstatus = ex.ErrorCode
        Catch ex As Exception
            ' Other failures, including a write past the array when more rows are read than
            ' counted, keep the message for callers and return 10000.
            _lastErrorMessage = ex.Message
            retstatus = 10000
        Finally
            ' Closes the reader only if an exception left it open; on success it was already
            ' closed after reading.
            If rd IsNot Nothing AndAlso Not rd.IsClosed Then rd.Close()
        End Try
        ' 0 means the array holds stored rows plus any appended defaults, or, for a table ID with
        ' no rows, only the unused index 0.
        Return retstatus
    End Function

End Class
End Namespace
