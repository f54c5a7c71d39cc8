' Filters node-based elements against the current arrangement selection (ArrangeFlag,
' ArrangeFrame, ArrangeFrameNo, ArrangeLook), and converts between node IDs and the line numbers
' and names of the planes a node sits on. Each lookup follows a node record to its two vertical
' link IDs and one horizontal link ID. It then reads VerticalPlane rows, where Syu 1 marks an X
' line, 2 a Y line and Tno is the line number, and HorizontalPlane rows, where Zno is the level.
' Most lookups query the database through the Read helpers with WHERE clauses built from integers
' and take the first record at index 1; GetXYZByNode scans the in-memory JobData arrays instead.
' WriteSystemInfo refreshes the version, time and user stamps of a header record, and WriteJobInfo
' inserts an ACCESS row through the shared command, opening and closing the connection itself only
' when AutoAccess is set.
Option Strict Off
Option Explicit On

Imports SCLib4.SCUtil
Imports SCLib4.SCWinUtil
Imports System.Data.SQLite
Imports SCLib4.SCSQLiteHelper


Namespace GarroLor
Partial Public Class Database


    ''' <summary>
    '''  配置検索条件によるノード間要素の有効判定
    ''' </summary>
    ''' <param name="SNodeID">ノードID</param>
    ''' <param name="ENodeID">ノードID</param>
    ''' <param name="OSX">オフセット量</param>
    ''' <param name="OSY">オフセット量</param>
    ''' <param name="OSZ">オフセット量</param>
    ''' <param name="OEX">オフセット量</param>
    ''' <param name="OEY">オフセット量</param>
    ''' <param name="OEZ">オフセット量</param>
    ''' <returns>True:有効, False:無効</returns>
    ''' <remarks></remarks>
    Public Function IsActiveRecord2N(ByVal SNodeID As Integer _
                                     , ByVal ENodeID As Integer _
                                     , ByVal OSX As Double _
                                     , ByVal OSY As Double _
                                     , ByVal OSZ As Double _
                                     , ByVal OEX As Double _
                                     , ByVal OEY As Double _
                                     , ByVal OEZ As Double _
                                     ) As Boolean

        ' Starts False, so every path that reaches ReadSkip while a filter is active reports the
        ' element as inactive; only the no-filter branch sets it True.
        Dim isActive As Boolean = False


        If Me.ArrangeFlag = True Then

            ' After each read the code takes the first result from element 1, even for arrays
            ' declared here with only element 0.
            Dim DNODE() As FileFormat.KEINODExStructure
            ReDim DNODE(1)

            Dim KS() As FileFormat.VerticalPlanexStructure
            ReDim KS(0)

            Dim DS() As FileFormat.HorizontalPlanexStructure
            ReDim DS(0)

            Dim KSS() As FileFormat.KEINODExStructure
            ReDim KSS(1)

            Dim KSS2() As FileFormat.VerticalPlanexStructure


            ReDim KSS2(0)

            Dim strTable = "KEINODE"

            Dim SW As Integer
            Dim HID As Integer
            Dim SSJ As Double
            Dim SST As Double

            Dim SYX As Double
            Dim SYY As Double
            Dim SYZ As Double

            Dim D1 As Double

            Dim SToriNo As Integer
            Dim SToriSyu As Integer
            Dim EToriNo As Integer
            Dim EToriSyu As Integer
            Dim DToriNo As Integer

            Dim SQL As String

            Dim Ret As Integer

            '=== 20060808 OFFSET 対応 ===

            If SNodeID = ENodeID Then
                '==== 共通処理 =================================
                SQL = " WHERE" _
                  & " ID=" & SNodeID
                ' With equal IDs the element sits at a single node, so its extent comes only from
                ' the start and end offsets added to that node's position. Any nonzero status from
                ' the read ends the check with False.
                Ret = ReadNodeRecords(strTable, KSS, SQL)

                '//レコードあり（集計対象）
                If (Ret <> 0) Then
                    Return False
                End If


                HID = KSS(1).HorizontalLinkId
                ' SSJ/SST is the offset start point and SYX/SYY the offset end point in plan; both
                ' take the node's own height.
                SSJ = KSS(1).PosiX + OSX
                SST = KSS(1).PosiY + OSY
                SYZ = KSS(1).PosiZ

                SYX = KSS(1).PosiX + OEX
                SYY = KSS(1).PosiY + OEY
                SYZ = KSS(1).PosiZ

                ' D1 reduces to |OEX - OSX| because both points share the node's X. SW becomes 1
                ' when the element runs mainly along Y: offsets (0,0) to (0,500) give D1 = 0 <
                ' 500, so SW = 1. A tie or a mainly-X span gives 0.
                D1 = Math.Abs((SYX - SSJ))

                '//仕上１端部設定（X通:1、Y通:0)
                '//縦枠水平
                If D1 < Math.Abs(SYY - SST) Then
                    SW = 1
                Else
                    SW = 0
                End If

                ' Reads the line number and kind of the node's first vertical plane, then of its
                ' second. KSS2 is reused, so the start values must be copied out before the second
                ' read.
                SQL = " WHERE" _
                  & " VID=" & KSS(1).VerticalLinkId1
                Ret = ReadVerticalPlane(KSS2, SQL)
                If Ret <> 0 Then
                    Return False
                End If
                SToriNo = KSS2(1).Tno
                SToriSyu = KSS2(1).Syu   '縦枠種別

                SQL = " WHERE" _
                  & " VID=" & KSS(1).VerticalLinkId2
                Ret = ReadVerticalPlane(KSS2, SQL)
                If Ret <> 0 Then
                    Return False
                End If
                EToriNo = KSS2(1).Tno
                EToriSyu = KSS2(1).Syu   '縦枠種別

                ' An ArrangeFrame other than X, Y or Z matches no case and falls to ReadSkip,
                ' giving False.
                Select Case Me.ArrangeFrame
                    Case "X"
                        ' For the X frame, an element running mainly along Y only needs either of
                        ' the node's planes to be X line ArrangeFrameNo.
                        If SW = 1 Then
                            If ((SToriNo = Me.ArrangeFrameNo And SToriSyu = 1) _
                                      Or (EToriNo = Me.ArrangeFrameNo And EToriSyu = 1)) Then
                                Return True
                            Else
                                GoTo ReadSkip
                            End If
                        Else
                            '//右から左
                            If Me.ArrangeLook = 0 Then
                                ' An element running mainly along X must also point the way
                                ' ArrangeLook asks. Look 0 needs the end at larger X than the
                                ' start (SYX > SSJ); any other look needs smaller X.
                                If ((SToriNo = Me.ArrangeFrameNo And SToriSyu = 1 And (SYX > SSJ)) Or
                                (EToriNo = Me.ArrangeFrameNo And EToriSyu = 1 And (SYX > SSJ))) Then
                                    Return True
                                Else
                                    GoTo ReadSkip
                                End If
                            Else
                                If ((SToriNo = Me.ArrangeFrameNo And SToriSyu = 1 And (SYX < SSJ)) Or
                                (EToriNo = Me.ArrangeFrameNo And EToriSyu = 1 And (SYX < SSJ))) Then
                                    Return True
                                Else
                                    GoTo ReadSkip
                                End If

                            End If
                        End If
                    Case "Y"
                        ' Mirrors the X case with Syu 2. An X-running element (SW 0) only needs a
                        ' matching Y line. A Y-running one must also point toward smaller Y for
                        ' look 0, or toward larger Y otherwise.
                        If SW = 0 Then
                            If ((SToriNo = Me.ArrangeFrameNo And SToriSyu = 2) _
                             Or (EToriNo = Me.ArrangeFrameNo And EToriSyu = 2)) Then
                                Return True
                            Else
                                GoTo ReadSkip
                            End If
                        Else
                            '//右から左
                            If Me.ArrangeLook = 0 Then
                                If ((SToriNo = Me.ArrangeFrameNo And SToriSyu = 2 And SYY < SST) Or
                                (EToriNo = Me.ArrangeFrameNo And EToriSyu = 2 And SYY < SST)) Then
                                    Return True
                                Else
                                    GoTo ReadSkip
                                End If
                            Else
                                If ((SToriNo = Me.ArrangeFrameNo And SToriSyu = 2 And SYY > SST) Or
                                (EToriNo = Me.ArrangeFrameNo And EToriSyu = 2 And SYY > SST)) Then
                                    Return True
                                Else
                                    GoTo ReadSkip
                                End If
                            End If
                        End If

                    ' For the Z frame only the level of the node's horizontal plane matters;
                    ' ArrangeLook is not used here.
                    Case "Z"
                        SQL = " WHERE" _
                      & " HID=" & HID
                        Ret = ReadHorizontalPlane(DS, SQL)
                        If Ret <> 0 Then
                            Return False
                        End If

                        ' The first horizontal plane read decides; a different level goes to
                        ' ReadSkip and gives False.
                        If DS(1).Zno <> Me.ArrangeFrameNo Then
                            GoTo ReadSkip
                        End If

                        Return True
                End Select

            Else
                ' Different nodes: both node records are read so that the vertical plane they
                ' share can be found.
                SQL = " WHERE" _
                  & " ID=" & SNodeID

                Ret = ReadNodeRecords(strTable, KSS, SQL)
                '//レコードあり（集計対象）
                If (Ret <> 0) Then
                    Return False
                End If

                SQL = " WHERE" _
                  & " ID=" & ENodeID
                ' The end node goes into DNODE and stays apart from the start node in KSS.
                Ret = ReadNodeRecords(strTable, DNODE, SQL)
                '//レコードあり（集計対象）
                If (Ret <> 0) Then
                    Return False
                End If

                ' The level test below uses the start node's HID only.
                HID = KSS(1).HorizontalLinkId
                ' Each of the four branches handles one way the two nodes can share a vertical
                ' plane. The shared plane gives SToriNo and SW (1 when it is an X line), the start
                ' node's other plane gives EToriNo, and the end node's other plane is read into
                ' KS. If no plane is shared, SW and all three line numbers keep their initial 0.
                If (KSS(1).VerticalLinkId1 = DNODE(1).VerticalLinkId1) Then
                    SQL = " WHERE" _
                      & " VID=" & KSS(1).VerticalLinkId1
                    Ret = ReadVerticalPlane(KSS2, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    SToriNo = KSS2(1).Tno
                    If KSS2(1).Syu = 1 Then         'X通り
                        SW = 1
                    Else
                        SW = 0
                    End If

                    SQL = " WHERE" _
                      & " VID=" & KSS(1).VerticalLinkId2
                    Ret = ReadVerticalPlane(KSS2, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    EToriNo = KSS2(1).Tno

                    SQL = " WHERE" _
                      & " VID=" & DNODE(1).VerticalLinkId2
                    Ret = ReadVerticalPlane(KS, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    ' Orders the two non-shared line numbers so that EToriNo holds the smaller and
                    ' DToriNo the larger. For example, a start line of 5 and an end line of 3 give
                    ' EToriNo = 3 and DToriNo = 5.
                    If (KS(1).Tno < EToriNo) Then
                        DToriNo = EToriNo
                        EToriNo = KS(1).Tno
                    Else
                        DToriNo = KS(1).Tno
                    End If


                ElseIf (KSS(1).VerticalLinkId1 = DNODE(1).VerticalLinkId2) Then
                    SQL = " WHERE" _
                      & " VID=" & KSS(1).VerticalLinkId1
                    Ret = ReadVerticalPlane(KSS2, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    SToriNo = KSS2(1).Tno
                    If KSS2(1).Syu = 1 Then         'X通り
                        SW = 1
                    Else
                        SW = 0
                    End If

                    SQL = " WHERE" _
                      & " VID=" & KSS(1).VerticalLinkId2
                    Ret = ReadVerticalPlane(KSS2, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    EToriNo = KSS2(1).Tno

                    SQL = " WHERE" _
                      & " VID=" & DNODE(1).VerticalLinkId1
                    Ret = ReadVerticalPlane(KS, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    If (KS(1).Tno < EToriNo) Then
                        DToriNo = EToriNo
                        EToriNo = KS(1).Tno
                    Else
                        DToriNo = KS(1).Tno
                    End If


                ElseIf (KSS(1).VerticalLinkId2 = DNODE(1).VerticalLinkId1) Then
                    SQL = " WHERE" _
                      & " VID=" & KSS(1).VerticalLinkId2
                    Ret = ReadVerticalPlane(KSS2, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    SToriNo = KSS2(1).Tno
                    If KSS2(1).Syu = 1 Then         'X通り
                        SW = 1
                    Else
                        SW = 0
                    End If

                    SQL = " WHERE" _
                      & " VID=" & KSS(1).VerticalLinkId1
                    Ret = ReadVerticalPlane(KSS2, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    EToriNo = KSS2(1).Tno

                    SQL = " WHERE" _
                      & " VID=" & DNODE(1).VerticalLinkId2
                    Ret = ReadVerticalPlane(KS, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    If (KS(1).Tno < EToriNo) Then
                        DToriNo = EToriNo
                        EToriNo = KS(1).Tno
                    Else
                        DToriNo = KS(1).Tno
                    End If


                ElseIf (KSS(1).VerticalLinkId2 = DNODE(1).VerticalLinkId2) Then
                    SQL = " WHERE" _
                      & " VID=" & KSS(1).VerticalLinkId2
                    Ret = ReadVerticalPlane(KSS2, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    SToriNo = KSS2(1).Tno
                    If KSS2(1).Syu = 1 Then         'X通り
                        SW = 1
                    Else
                        SW = 0
                    End If

                    SQL = " WHERE" _
                      & " VID=" & KSS(1).VerticalLinkId1
                    Ret = ReadVerticalPlane(KSS2, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    EToriNo = KSS2(1).Tno

                    SQL = " WHERE" _
                      & " VID=" & DNODE(1).VerticalLinkId1
                    Ret = ReadVerticalPlane(KS, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    If (KS(1).Tno < EToriNo) Then
                        DToriNo = EToriNo
                        EToriNo = KS(1).Tno
                    Else
                        DToriNo = KS(1).Tno
                    End If


                End If

                ' The tests below use only the values set above; offsets count only in the tests
                ' that read OSX, OEX, OSY or OEY.
                Select Case Me.ArrangeFrame
                    Case "X"
                        ' SW 1 means the shared plane is an X line, so the element lies along it
                        ' and matches when that line is ArrangeFrameNo.
                        If SW = 1 Then
                            '//左から右
                            If SToriNo = Me.ArrangeFrameNo Then
                                Return True
                            Else
                                '//ミラー有り、AMBエラー
                                If Me.ArrangeLook = 0 Then
                                    If (SToriNo = Me.ArrangeFrameNo And (OSX >= 0 Or OEX >= 0)) Then
                                        Return True
                                    Else
                                        GoTo ReadSkip
                                    End If
                                Else
                                    If (SToriNo = Me.ArrangeFrameNo And (OSX <= 0 Or OEX <= 0)) Then
                                        Return True
                                    Else
                                        GoTo ReadSkip
                                    End If
                                End If
                            End If
                        Else
                            '//右から左
                            If Me.ArrangeLook = 0 Then                              '//反転なし
                                ' The shared plane is a Y line, so the element spans X lines from
                                ' EToriNo to DToriNo. Look 0 uses E <= No < D and any other look
                                ' uses E < No <= D. With E = 3 and D = 5, frame 3 matches only for
                                ' look 0 and frame 5 only for the other look. Equal E and D never
                                ' match.
                                If EToriNo <= Me.ArrangeFrameNo And DToriNo > Me.ArrangeFrameNo Then

                                    Return True

                                Else
                                    GoTo ReadSkip
                                End If
                            Else
                                If EToriNo < Me.ArrangeFrameNo And DToriNo >= Me.ArrangeFrameNo Then

                                    Return True
                                Else
                                    GoTo ReadSkip

                                End If
                            End If

                        End If
                    Case "Y"
                        ' Along a Y line, the element must lie on line ArrangeFrameNo and have at
                        ' least one offset whose Y sign suits the look: <= 0 for look 0, >= 0
                        ' otherwise. A zero offset satisfies both.
                        If SW = 0 Then
                            '//ミラー有り、AMBエラー
                            If Me.ArrangeLook = 0 Then
                                If (SToriNo = Me.ArrangeFrameNo And (OSY <= 0 Or OEY <= 0)) Then
                                    Return True
                                Else
                                    GoTo ReadSkip
                                End If
                            Else
                                If (SToriNo = Me.ArrangeFrameNo And (OSY >= 0 Or OEY >= 0)) Then
                                    Return True
                                Else
                                    GoTo ReadSkip
                                End If
                            End If
                        Else
                            '//右から左
                            If Me.ArrangeLook = 0 Then
                                ' Across Y lines the range test uses the opposite inclusivity to
                                ' the X frame: look 0 takes E < No <= D and any other look takes E
                                ' <= No < D.
                                If EToriNo < Me.ArrangeFrameNo And DToriNo >= Me.ArrangeFrameNo Then

                                    Return True
                                Else
                                    GoTo ReadSkip

                                End If
                            Else
                                If EToriNo <= Me.ArrangeFrameNo And DToriNo > Me.ArrangeFrameNo Then

                                    Return True
                                Else
                                    GoTo ReadSkip

                                End If
                            End If
                        End If

                    ' The level check uses the start node's horizontal plane only.
                    Case "Z"

                        SQL = " WHERE" _
                      & " HID=" & HID
                        Ret = ReadHorizontalPlane(DS, SQL)
                        If Ret <> 0 Then
                            Return False
                        End If

                        If DS(1).Zno <> Me.ArrangeFrameNo Then
                            GoTo ReadSkip
                        End If

                        Return True
                End Select

            End If
        Else
            ' With no filter active, the element is always reported as active.
            isActive = True

        End If
' Target of every GoTo and of a Select that finds no match; the result is whatever isActive holds
' at this point.
ReadSkip:
        IsActiveRecord2N = isActive

    End Function

    ''' <summary>
    ''' Finds a node's X, Y and Z line numbers from the in-memory JobData arrays rather than the
    ''' database. The return counts missing planes as a negative number: it starts at -3 and rises
    ''' by one per plane found, so 0 means both vertical planes and the level were found, and -1
    ''' means one is missing. Outputs for planes that are not found keep the caller's values. NodeID
    ''' is used directly as an index into JobData.KeiNode.
    ''' </summary>
    Public Function GetXYZByNode(NodeID As Integer, ByRef xn As Integer, ByRef yn As Integer, ByRef zn As Integer) As Integer

        Dim cnt As Integer = -3
        Dim VID1 As Integer
        Dim VID2 As Integer
        Dim HID As Integer

        VID1 = JobData.KeiNode(NodeID).VerticalLinkId1
        VID2 = JobData.KeiNode(NodeID).VerticalLinkId2
        HID = JobData.KeiNode(NodeID).HorizontalLinkId

        '縦方向
        For i As Integer = 1 To UBound(JobData.VerticalPlane)
            ' A matching vertical plane fills xn when it is an X line (Syu 1) and yn otherwise,
            ' whichever of the node's two links it matches.
            If JobData.VerticalPlane(i).VID = VID1 Then
                If JobData.VerticalPlane(i).Syu = 1 Then
                    xn = JobData.VerticalPlane(i).Tno
                Else
                    yn = JobData.VerticalPlane(i).Tno
                End If
                cnt += 1
            ElseIf JobData.VerticalPlane(i).VID = VID2 Then
                If JobData.VerticalPlane(i).Syu = 1 Then
                    xn = JobData.VerticalPlane(i).Tno
                Else
                    yn = JobData.VerticalPlane(i).Tno
                End If
                cnt += 1
            End If
            ' cnt reaches -1 after two matches, so the scan stops once both vertical planes are
            ' found; the height loop adds the last one.
            If cnt = -1 Then
                Exit For
            End If
        Next i

        '高さ
        For i As Integer = 1 To UBound(JobData.HorizontalPlane)
            ' Only the first horizontal plane with the node's HID is taken.
            If JobData.HorizontalPlane(i).HID = HID Then
                zn = JobData.HorizontalPlane(i).Zno
                cnt += 1
                Exit For
            End If
        Next i
        Return cnt
    End Function


    ''' <summary>
    ''' 要素データ(レスポンスファイル)の有効判定処理
    ''' </summary>
    ''' <param name="NodeID">ノードID</param>
    ''' <returns>True:有効, False:無効</returns>
    ''' <remarks></remarks>
    Public Function IsActiveRecordN(ByVal NodeID As Integer) As Boolean



        ' Starts False so a failed filter ends as inactive; only the no-filter branch sets it
        ' True.
        Dim isActive As Boolean = False



        If Me.ArrangeFlag = True Then

            Dim DNODE() As FileFormat.KEINODExStructure
            ReDim DNODE(1)

            Dim KS() As FileFormat.VerticalPlanexStructure
            ReDim KS(0)

            Dim DS() As FileFormat.HorizontalPlanexStructure
            ReDim DS(0)

            Dim strTable = "KEINODE"

            Dim SQL As String

            Dim Ret As Integer

            '=== 20060808 OFFSET 対応 ===

            SQL = " WHERE" _
       & " ID=" & NodeID

            ' Reads the single node; any nonzero status makes it inactive.
            Ret = ReadNodeRecords(strTable, DNODE, SQL)

            '//レコードあり（集計対象）
            If (Ret <> 0) Then
                Return False
            End If

            Select Case Me.ArrangeFrame
                Case "X"
                    ' Both vertical planes of the node come back from one query as KS(1) and
                    ' KS(2). The node matches when either is an X line numbered ArrangeFrameNo.
                    SQL = " WHERE" _
                  & " VID=" & DNODE(1).VerticalLinkId1 _
                  & " OR VID=" & DNODE(1).VerticalLinkId2
                    Ret = ReadVerticalPlane(KS, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If

                    If (KS(1).Syu = 1 And KS(1).Tno = Me.ArrangeFrameNo) _
                    Or (KS(2).Syu = 1 And KS(2).Tno = Me.ArrangeFrameNo) Then
                        Return True
                    Else
                        GoTo ReadSkip
                    End If
                Case "Y"
                    SQL = " WHERE" _
                  & " VID=" & DNODE(1).VerticalLinkId1 _
                  & " OR VID=" & DNODE(1).VerticalLinkId2
                    Ret = ReadVerticalPlane(KS, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If

                    ' Same test for Y lines, with Syu 2.
                    If (KS(1).Syu = 2 And KS(1).Tno = Me.ArrangeFrameNo) _
                    Or (KS(2).Syu = 2 And KS(2).Tno = Me.ArrangeFrameNo) Then
                        Return True
                    Else
                        GoTo ReadSkip
                    End If

                Case "Z"
                    SQL = " WHERE" _
                   & " HID=" & DNODE(1).HorizontalLinkId
                    Ret = ReadHorizontalPlane(DS, SQL)
                    If Ret <> 0 Then
                        Return False
                    End If
                    ' Look 0 keeps nodes on level ArrangeFrameNo; any other look keeps nodes one
                    ' level below, so frame 4 selects Zno 3.
                    If Me.ArrangeLook = 0 Then
                        If (DS(1).Zno <> Me.ArrangeFrameNo) Then
                            GoTo ReadSkip
                        End If
                    Else
                        If (DS(1).Zno <> (Me.ArrangeFrameNo - 1)) Then
                            GoTo ReadSkip
                        End If

                    End If

                    Return True

            End Select
        Else
            isActive = True

        End If
ReadSkip:
        IsActiveRecordN = isActive

    End Function

    ''' <summary>
    ''' ノードIDから通り番号を求める
    ''' </summary>
    ''' <returns>0:正常, その他:エラー</returns>
    ''' <remarks></remarks>
    Public Function GetToriNoFromNodeID(ByVal NodeId As Integer, ByRef xj As Integer, ByRef yj As Integer, ByRef zj As Integer) As Integer

        ' Starts at -1, but the node read overwrites it. The value returned is the status of the
        ' last read performed: the horizontal read when the node is found, otherwise the node
        ' read.
        Dim result As Integer = -1

        Dim DNODE(1) As FileFormat.KEINODExStructure

        Dim DBK1(1) As FileFormat.VerticalPlanexStructure
        Dim DBD(1) As FileFormat.HorizontalPlanexStructure

        ' AutoAccess is switched off for the lookups and restored before returning, so the
        ' caller's setting is unchanged. WriteJobInfo shows this is the flag that makes a method
        ' open and close the connection on its own.
        Dim savedAutoAccess As Boolean
        savedAutoAccess = Me.AutoAccess
        Me.AutoAccess = False


        '縦枠１が見つかったら縦枠２検索
        result = Me.ReadKEINODE(DNODE, " WHERE ID=" & NodeId)
        ' The node must be read and present before any plane is looked up.
        If (result = 0 And UBound(DNODE) > 0) Then
            ' Each plane query also filters on Syu, so xj is set only when the first link is an X
            ' line and yj only when the second is a Y line. An output whose row is missing keeps
            ' the caller's value.
            result = Me.ReadVerticalPlane(DBK1, " WHERE VID=" & DNODE(1).VerticalLinkId1 & " AND Syu=1")
            If (result = 0 And UBound(DBK1) > 0) Then
                xj = DBK1(1).Tno
            End If

            result = Me.ReadVerticalPlane(DBK1, " WHERE VID=" & DNODE(1).VerticalLinkId2 & " AND Syu=2")
            If (result = 0 And UBound(DBK1) > 0) Then
                yj = DBK1(1).Tno
            End If

            result = Me.ReadHorizontalPlane(DBD, " WHERE HID=" & DNODE(1).HorizontalLinkId)
            If (result = 0 And UBound(DBD) > 0) Then
                zj = DBD(1).Zno
            End If

        End If
        Me.AutoAccess = savedAutoAccess
        GetToriNoFromNodeID = result

    End Function

    ''' <summary>
    ''' Fills the X, Y and level names of a node's planes. Each vertical plane's name goes to
    ''' xToriName when it is an X line (Syu 1) and to yToriName otherwise. The first failing read
    ''' returns False and leaves any names already set in place; True means all four reads
    ''' succeeded.
    ''' </summary>
    Public Function GetToriNameFromNodeID(ByVal NodeID As Integer, ByRef xToriName As String, ByRef yToriName As String, ByRef zToriName As String) As Boolean



        Dim DNODE(1) As FileFormat.KEINODExStructure


        Dim DBK(0) As FileFormat.VerticalPlanexStructure
        Dim DBD(0) As FileFormat.HorizontalPlanexStructure
        Dim Ret As Integer

        GetToriNameFromNodeID = False

        'ノードID
        Dim SQL As String = " WHERE" _
            & " ID=" & NodeID
        Ret = ReadNodeRecords("KEINODE", DNODE, SQL)
        If (Ret <> 0) Then
            GetToriNameFromNodeID = False
            Exit Function
        End If

        '縦1
        SQL = " WHERE" _
                         & " VID=" & DNODE(1).VerticalLinkId1
        Ret = ReadVerticalPlane(DBK, SQL)
        If (Ret <> 0) Then
            GetToriNameFromNodeID = False
            Exit Function
        End If
        If DBK(1).Syu = 1 Then
            xToriName = DBK(1).Tname
        Else
            yToriName = DBK(1).Tname

        End If

        '縦2
        SQL = " WHERE" _
                         & " VID=" & DNODE(1).VerticalLinkId2
        Ret = ReadVerticalPlane(DBK, SQL)
        If (Ret <> 0) Then
            GetToriNameFromNodeID = False
            Exit Function
        End If
        If DBK(1).Syu = 1 Then
            xToriName = DBK(1).Tname
        Else
            yToriName = DBK(1).Tname

        End If


        '(２）高さ(KHorizontalPlane）
        '仕上の高さの取得
        SQL = " WHERE" _
                     & " HID=" & DNODE(1).HorizontalLinkId
        Ret = ReadHorizontalPlane(DBD, SQL)
        If (Ret <> 0) Then
            GetToriNameFromNodeID = False
            Exit Function
        End If
        ' The level name comes from the first horizontal plane with the node's HID.
        zToriName = DBD(1).Zname

        Return True
    End Function

    ''' <summary>
    ''' Finds a plane ID from its kind and number. Flag 1 gives the VID of X line No, 2 the VID of Y
    ''' line No, and 3 the HID of level No among horizontal planes with Syu 1. Without a match it
    ''' returns the read status instead: -1 for any other Flag, or 0 when a query succeeds with no
    ''' row. A status therefore looks the same as an ID of equal value.
    ''' </summary>
    Public Function GetHVID(ByVal Flag As Integer _
                            , No As Integer) As Integer


        Dim KS1(0) As FileFormat.VerticalPlanexStructure
        Dim Ret As Integer = -1
        Dim DS(0) As FileFormat.HorizontalPlanexStructure

        If Flag = 1 Then 'X通り
            Ret = ReadVerticalPlane(KS1, " WHERE Syu=1 AND Tno=" & No) '//X通り
            If Ret = 0 And UBound(KS1) > 0 Then
                Return KS1(1).VID
            End If

        ElseIf Flag = 2 Then 'Y通り
            Ret = ReadVerticalPlane(KS1, " WHERE Syu=2 AND Tno=" & No) '//Y通り
            If Ret = 0 And UBound(KS1) > 0 Then
                Return KS1(1).VID
            End If

        ElseIf Flag = 3 Then  '高さ
            Ret = ReadHorizontalPlane(DS, " WHERE Syu=1 AND Zno=" & No)

            If Ret = 0 And UBound(DS) > 0 Then
                Return DS(1).HID
            End If

        End If

        '//該当データなし
        Return Ret

    End Function

    ''' <summary>
    ''' Reverses the node lookup. The three line numbers become plane IDs through GetHVID, then the
    ''' node linked to all three is read. VID1 is matched to the X line and VID2 to the Y line, so a
    ''' node stored with its links the other way round is not found. A failed lookup passes its
    ''' status into the query as an ID.
    ''' </summary>
    Public Function GetNodeIDFromXYZ(ByVal X As Integer, ByVal Y As Integer, ByVal Z As Integer) As Integer

        Dim Ret As Integer = 0
        Dim DSS As Integer
        Dim YSS As Integer
        Dim XSS As Integer


        '縦枠の取得
        DSS = GetHVID(3, Z)
        XSS = GetHVID(1, X)
        YSS = GetHVID(2, Y)
        Dim D(0) As FileFormat.KEINODExStructure
        Ret = ReadKEINODE(D, " WHERE VID1=" & XSS & " AND VID2=" & YSS & " And HID=" & DSS)
        ' Returns the node ID, or the read status when no node matches.
        If (Ret = 0 And UBound(D) > 0) Then
            GetNodeIDFromXYZ = D(1).ID
        Else
            GetNodeIDFromXYZ = Ret
        End If


    End Function

    ''' <summary>
    ''' Stamps the application version, current time and user on a header record and writes it back:
    ''' the system table record when blSystem is True, the ACCESS job record otherwise. An existing
    ''' record keeps its other fields, such as title and comment. When the read fails, a fresh
    ''' record gets a fixed title and an empty comment. Timestamps use yyyy-MM-dd HH:mm:ss, which
    ''' sorts in time order as text.
    ''' </summary>
    Private Sub WriteSystemInfo(ByVal blSystem As Boolean)


        If (blSystem = True) Then                                              'システムテーブル
            Dim typTblAccess As FileFormat.TblAccessxStructure
            typTblAccess = New FileFormat.TblAccessxStructure
            Dim Ret As Integer
            Ret = ReadTblAccess(typTblAccess)

            If Ret = 0 Then
                typTblAccess.AppName = "SSCSIRBIMv1"
                typTblAccess.AppVersion = BasicTool.SystemVersion
                typTblAccess.UpdateDateTime = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
                typTblAccess.UpDateUserName = BasicTool.ScnpHaspUserName
                typTblAccess.TableVersion = 1
            Else
                typTblAccess = New FileFormat.TblAccessxStructure With {
                    .AppName = "SSCSIRBIMv1",
                    .AppVersion = BasicTool.SystemVersion,
                    .UpdateDateTime = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"),
                    .UpDateUserName = BasicTool.ScnpHaspUserName,
                    .TableVersion = 1,
                    .Title = "システムテーブル",
                    .Comment = ""
                }
            End If

            ' The write status is not checked.
            WriteTblAccess(typTblAccess)

        Else                                                                      'システムテーブル
            Dim typACCESS As FileFormat.ACCESSxStructure
            typACCESS = New FileFormat.ACCESSxStructure
            Dim Ret As Integer
            Ret = ReadJobInfo(typACCESS)

            ' Only the Table stamps change here; the record's App fields stay as read.
            If Ret = 0 Then
                typACCESS.TableAppVersion = BasicTool.SystemVersion
                typACCESS.TableUpdateDateTime = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
                typACCESS.TableUpDateUserName = BasicTool.ScnpHaspUserName
                typACCESS.TableVersion = 1
            Else
                typACCESS = New FileFormat.ACCESSxStructure With {
                    .TableAppVersion = BasicTool.SystemVersion,
                    .TableUpdateDateTime = System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"),
                    .TableUpDateUserName = BasicTool.ScnpHaspUserName,
                    .TableVersion = 1,
                    .TableTitle = "システムテーブル",
                    .TableComment = ""
                }
            End If

            WriteJobInfo(typACCESS)
        End If

    End Sub

    ''' <summary>
    ''' ACCESSデータを書き込む
    ''' </summary>
    ''' <param name="record">更新レコード</param>
    ''' <returns></returns>
    Public Function WriteJobInfo(ByVal [record] As FileFormat.ACCESSxStructure) As Integer

        ' Inserts one row into the ACCESS table from record. Returns 0 on success, the SQLite
        ' error code on an SQLite failure, or 10000 otherwise. With AutoAccess set, it opens the
        ' connection first and closes it on every exit, including the early exit for Nothing.
        Dim ret As Integer = 0
        If AutoAccess Then Open()
        ' CreateAccessTable runs before the Nothing check, so it is called even when nothing is
        ' inserted.
        CreateAccessTable()

        If [record] Is Nothing Then
            If AutoAccess Then Close()

            Return ret
        End If

        'データベースの挿入
        Dim SQL As String
        ' The column list and the placeholder list must match in order and count, 13 each. A new
        ' column needs a name here, a placeholder below and a parameter in the Try block.
        SQL = "INSERT INTO ACCESS( "

        SQL += "AppName,"
        SQL += "AppVersion,"
        SQL += "UpdateDateTime,"
        SQL += "UpDateUserName,"

        SQL += "DataVersion,"

        SQL += "TableAppVersion,"
        SQL += "TableUpdateDateTime,"
        SQL += "TableUpDateUserName,"
        SQL += "TableVersion,"
        SQL += "TableTitle,"
        SQL += "TableComment,"
        SQL += "PolyMakeVersion,"
        SQL += "DetailMakeVersion)"


        SQL += " VALUES ( "

        SQL += "@AppName,"
        SQL += "@AppVersion,"
        SQL += "@UpdateDateTime,"
        SQL += "@UpDateUserName,"

        SQL += "@DataVersion,"

        SQL += "@TableAppVersion,"
        SQL += "@TableUpdateDateTime,"
        SQL += "@TableUpDateUserName,"
        SQL += "@TableVersion,"
        SQL += "@TableTitle,"
        SQL += "@TableComment,"
        SQL += "@PolyMakeVersion,"
        SQL += "@DetailMakeVersion)"

        Try
            ' Parameters go onto the shared _command and bind by name to the placeholders above.
            _command.Parameters.Add("@AppName", DbType.String).Value = [record].AppName
            _command.Parameters.Add("@AppVersion", DbType.String).Value = [record].AppVersion
            _command.Parameters.Add("@UpdateDateTime", DbType.String).Value = [record].UpdateDateTime.ToString
            _command.Parameters.Add("@UpDateUserName", DbType.String).Value = [record].UpDateUserName

            _command.Parameters.Add("@DataVersion", DbType.Int16).Value = [record].DataVersion


            _command.Parameters.Add("@TableAppVersion", DbType.String).Value = [record].TableAppVersion
            _command.Parameters.Add("@TableUpdateDateTime", DbType.String).Value = [record].TableUpdateDateTime.ToString
            _command.Parameters.Add("@TableUpDateUserName", DbType.String).Value = [record].TableUpDateUserName
            _command.Parameters.Add("@TableVersion", DbType.Int16).Value = [record].TableVersion
            _command.Parameters.Add("@TableTitle", DbType.String).Value = [record].TableTitle.ToString
            _command.Parameters.Add("@TableComment", DbType.String).Value = [record].TableComment
            _command.Parameters.Add("@PolyMakeVersion", DbType.Int32).Value = [record].PolyMakeVersion
            _command.Parameters.Add("@DetailMakeVersion", DbType.Int32).Value = [record].DetailMakeVersion
            _command.CommandText = SQL

            ' ExecuteNonQuery returns the number of affected rows, so any positive count maps to 0
            ' and zero rows counts as a failure with 10000.
            ret = _command.ExecuteNonQuery()
            If ret > 0 Then
                ret = 0
            Else
                _succeeded = False
                ret = 10000
            End If

        Catch expSqlite3 As SQLiteException       'エラー表示
            ' SQLite failures return the library's error code and clear _succeeded; other
            ' exceptions keep their message in _lastErrorMessage.
            ret = expSqlite3.ErrorCode
            _succeeded = False
        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            ret = 10000
            _succeeded = False
        End Try

        ' Runs after both the success path and the catch blocks, so the connection is closed even
        ' when the insert fails.
        If AutoAccess Then Close()

        Return ret

    End Function


End Class
End Namespace
