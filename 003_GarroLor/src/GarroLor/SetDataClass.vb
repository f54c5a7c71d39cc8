Namespace GarroLor
''' <summary>
''' Looks up records in the shared job model held in JobData, copies them, and resolves references
''' between them. Node helpers turn a node ID into grid numbers through KeiNode, VerticalPlane and
''' HorizontalPlane. Placement helpers find records by GID, GroupId or GUID and clone or convert
''' them. Section helpers match a Fugo among records with ActiveFlag 0 and store a copy in a shared
''' FileFormat field such as ColumnCoreSettings or GirderGroupSettings. The joint searches and
''' SetJointData read those shared fields, so a section lookup must run first. Index searches scan
''' from 1 and return 0 when nothing matches.
''' </summary>
Public Class SetDataClass

    ''' <summary>
    ''' 配置情報（梁）
    ''' </summary>
    Public Const HaiFileFFF As String = "FFFHAI"

    ''' <summary>
    ''' 配置情報（柱）
    ''' </summary>
    Public Const HaiFileNNN As String = "NNNHAI"

    ''' <summary>
    ''' 配置情報（ブレース）
    ''' </summary>
    Public Const HaiFileBPL As String = "BPLHAI"

    ''' <summary>
    ''' 配置情報（免震装置設置梁）
    ''' </summary>
    Public Const HaiFileFCC As String = "FCCHAI"

    ''' <summary>
    ''' 配置情報（免震装置設置柱）
    ''' </summary>
    Public Const HaiFileCCC As String = "CCCHAI"

    ''' <summary>
    ''' 配置情報（間柱）
    ''' </summary>
    Public Const HaiFilePPP As String = "PPPHAI"

    ''' <summary>
    ''' 配置情報（小梁）
    ''' </summary>
    Public Const HaiFileGGG As String = "GGGHAI"

    ''' <summary>
    ''' 配置情報（壁）
    ''' </summary>
    Public Const HaiFileWWW As String = "WWWHAI"

    ''' <summary>
    ''' 配置情報（WWW外周）
    ''' </summary>
    Public Const HaiFileWWK As String = "WWKHAI"

    ''' <summary>
    ''' 配置情報（XWW)
    ''' </summary>
    Public Const HaiFileXWW As String = "XWWHAI"

    ''' <summary>
    ''' 配置情報（XWW外周）
    ''' </summary>
    Public Const HaiFileXWK As String = "XWKHAI"

    ''' <summary>
    ''' 配置情報（火打梁）
    ''' </summary>
    Public Const HaiFileBRAC As String = "BRACHAI"

    ''' <summary>
    ''' 配置情報（小口）
    ''' </summary>
    Public Const HaiFileKOBA As String = "KOBAHAI"

    ''' <summary>
    ''' 配置情報（スラブ）
    ''' </summary>
    Public Const HaiFileSLAB As String = "SLABHAI"

    ''' <summary>
    ''' 配置情報（積載荷重）
    ''' </summary>
    Public Const HaiFileLLD As String = "LIVELOADHAI"

    ''' <summary>
    ''' 断面情報（梁）
    ''' </summary>
    Public Const StaFileFFF As String = "FFFSTA"

    ''' <summary>
    ''' 断面情報（柱）
    ''' </summary>
    Public Const StaFileNNN As String = "NNNSTA"

    ''' <summary>
    ''' 断面情報（ブレース）
    ''' </summary>
    Public Const StaFileBPL As String = "BPLSTA"

    ''' <summary>
    ''' 断面情報（軸組柱ブレース）
    ''' </summary>
    Public Const StaFileCBP As String = "CBPSTA"

    ''' <summary>
    ''' 断面情報（免震梁）
    ''' </summary>
    Public Const StaFileFCC As String = "FCCSTA"

    ''' <summary>
    ''' 断面情報（免震柱）
    ''' </summary>
    Public Const StaFileCCC As String = "CCCSTA"

    ''' <summary>
    ''' 断面情報（間柱）
    ''' </summary>
    Public Const StaFilePPP As String = "PPPSTA"

    ''' <summary>
    ''' 断面情報（鋼小梁）
    ''' </summary>
    Public Const StaFileFGG As String = "FGGSTA"

    ''' <summary>
    ''' 断面情報（軸組鋼小梁）
    ''' </summary>
    Public Const StaFileCFG As String = "CFGSTA"

    ''' <summary>
    ''' 断面情報（ＲＣ小梁）
    ''' </summary>
    Public Const StaFileGGG As String = "GGGSTA"

    ''' <summary>
    ''' 断面情報（軸組ＲＣ小梁）
    ''' </summary>
    Public Const StaFileCGG As String = "CGGSTA"

    ''' <summary>
    ''' 断面情報（間壁）
    ''' </summary>
    Public Const StaFileWWW As String = "WWWSTA"

    ''' <summary>
    ''' 断面情報（RC間壁）
    ''' </summary>
    Public Const StaFileKKK As String = "KKKSTA"

    ''' <summary>
    ''' 断面情報（間壁外周）
    ''' </summary>
    Public Const StaFileOWW As String = "OWWSTA"

    ''' <summary>
    ''' 断面情報（火打梁）
    ''' </summary>
    Public Const StaFileBRAC As String = "BRACSTA"

    ''' <summary>
    ''' 断面情報（梁大梁）
    ''' </summary>
    Public Const StaFileFBB As String = "FBBSTA"

    ''' <summary>
    ''' 断面情報（軸組梁大梁）
    ''' </summary>
    Public Const StaFileCFB As String = "CFBSTA"

    ''' <summary>
    ''' 断面情報（大梁）
    ''' </summary>
    Public Const StaFileBBB As String = "BBBSTA"

    ''' <summary>
    ''' 断面情報（軸組大梁）
    ''' </summary>
    Public Const StaFileCBB As String = "CBBSTA"

    ''' <summary>
    ''' 断面情報（スラブ）
    ''' </summary>
    Public Const StaFileSSS As String = "SSSSTA"

    ''' <summary>
    ''' 断面情報（空隙）
    ''' </summary>
    Public Const StaFileVOID As String = "VOIDSTA"

    ''' <summary>
    ''' 断面情報（継手）
    ''' </summary>
    Public Const StaFileCJJ As String = "CJJSTA"

    ''' <summary>
    ''' 断面情報（接合部）
    ''' </summary>
    Public Const StaFileGJJ As String = "GJJSTA"

    ''' <summary>
    ''' 断面情報（鋼梁継手）
    ''' </summary>
    Public Const StaFileSBBSG As String = "SBBSGSTA"

    ''' <summary>
    ''' 断面情報（軸組鋼梁継手）
    ''' </summary>
    Public Const StaFileSCBSG As String = "SCBSGSTA"

#Region "ノードデータの設定"
    ''' <summary>
    ''' Scans JobData.KeiNode from index 1 for the first record whose ID equals NodeID and returns a
    ''' new structure built from the chosen record's fields. When nothing matches, the structure
    ''' created on the next line comes back unfilled. GetNodeXYZ and GetFCCLevel treat an ID of 0
    ''' (or not above 0) as that not-found case. Each call is a full linear scan, so a caller
    ''' resolving many nodes pays for the whole array every time.
    ''' </summary>
    Public Shared Function GetNode(NodeID As Integer) As FileFormat.KEINODExStructure
        Dim RetNode As New FileFormat.KEINODExStructure

        ' Element 0 of KeiNode is never examined; the node arrays here are used 1-based, as are
        ' the other JobData arrays in this class.
        For i As Integer = 1 To UBound(JobData.KeiNode)
            If JobData.KeiNode(i).ID = NodeID Then
                Dim NodeIndex As Integer = i
                ' A GroupID strictly between 0 and UBound(KeiNode) is used as an array index, and
                ' the returned fields come from KeiNode(GroupID) rather than from the record that
                ' matched. Example: with UBound 50, a match at index 7 whose GroupID is 3 returns
                ' node 3's ID, links and position. A GroupID of 0 or less, or of 50 or more, keeps
                ' record 7.
                If 0 < JobData.KeiNode(i).GroupID And JobData.KeiNode(i).GroupID < UBound(JobData.KeiNode) Then
                    NodeIndex = JobData.KeiNode(i).GroupID
                End If

                ' Builds a new structure rather than returning the stored element. GroupID is
                ' copied from the chosen record as well, so a redirected result reports the
                ' representative node's own GroupID and links, which can differ from the ones the
                ' caller searched for.
                RetNode = New FileFormat.KEINODExStructure With {.ID = JobData.KeiNode(NodeIndex).ID,
                                                                 .VerticalLinkId1 = JobData.KeiNode(NodeIndex).VerticalLinkId1,
                                                                 .VerticalLinkId2 = JobData.KeiNode(NodeIndex).VerticalLinkId2,
                                                                 .HorizontalLinkId = JobData.KeiNode(NodeIndex).HorizontalLinkId,
                                                                 .PosiX = JobData.KeiNode(NodeIndex).PosiX,
                                                                 .PosiY = JobData.KeiNode(NodeIndex).PosiY,
                                                                 .PosiZ = JobData.KeiNode(NodeIndex).PosiZ,
                                                                 .GroupID = JobData.KeiNode(NodeIndex).GroupID}
                Exit For
            End If

        Next i

        Return RetNode

    End Function

    ''' <summary>
    ''' Finds the node where two vertical link IDs cross a horizontal link ID. The pair must match
    ''' in stored order: a node saved with VerticalLinkId1 = VID2 and VerticalLinkId2 = VID1 is not
    ''' found. Like the ID overload, it follows GroupID to a representative record and returns an
    ''' unfilled new structure on a miss. GetFCCLevel uses this overload to find the node on the
    ''' same vertical lines at another level.
    ''' </summary>
    Public Shared Function GetNode(VID1 As Integer, VID2 As Integer, HID As Integer) As FileFormat.KEINODExStructure
        Dim RetNode As New FileFormat.KEINODExStructure

        ' The first record satisfying all three link tests wins. If several nodes share the same
        ' links, later ones are never returned.
        For i As Integer = 1 To UBound(JobData.KeiNode)
            If (JobData.KeiNode(i).VerticalLinkId1 = VID1 AndAlso JobData.KeiNode(i).VerticalLinkId2 = VID2) And JobData.KeiNode(i).HorizontalLinkId = HID Then
                Dim NodeIndex As Integer = i
                ' Same GroupID redirection and the same exclusive bounds as the ID overload. The
                ' node returned may therefore carry link IDs that differ from VID1, VID2 and HID.
                If 0 < JobData.KeiNode(i).GroupID And JobData.KeiNode(i).GroupID < UBound(JobData.KeiNode) Then
                    NodeIndex = JobData.KeiNode(i).GroupID
                End If

                RetNode = New FileFormat.KEINODExStructure With {.ID = JobData.KeiNode(NodeIndex).ID,
                                                                 .VerticalLinkId1 = JobData.KeiNode(NodeIndex).VerticalLinkId1,
                                                                 .VerticalLinkId2 = JobData.KeiNode(NodeIndex).VerticalLinkId2,
                                                                 .HorizontalLinkId = JobData.KeiNode(NodeIndex).HorizontalLinkId,
                                                                 .PosiX = JobData.KeiNode(NodeIndex).PosiX,
                                                                 .PosiY = JobData.KeiNode(NodeIndex).PosiY,
                                                                 .PosiZ = JobData.KeiNode(NodeIndex).PosiZ,
                                                                 .GroupID = JobData.KeiNode(NodeIndex).GroupID}
                Exit For
            End If
        Next i

        Return RetNode
    End Function

    ''' <summary>
    ''' Turns a node's link IDs into grid numbers and names. X and Y come from the vertical planes
    ''' the node lies on, and Z from its horizontal plane. The outputs are ByRef and are written
    ''' only in the branch that finds them, so the caller's earlier values survive a partial miss.
    ''' The method returns True only when X, Y and Z were all assigned. The optional name arguments
    ''' receive the Tname or Zname of the same planes.
    ''' </summary>
    Public Shared Function GetNodeXYZ(Node As FileFormat.KEINODExStructure,
                                      ByRef X As Integer, ByRef Y As Integer, ByRef Z As Integer,
                                      Optional ByRef Xname As String = "",
                                      Optional ByRef Yname As String = "",
                                      Optional ByRef Zname As String = "") As Boolean
        ' RetXKeep, RetYKeep and RetZKeep record which outputs were assigned, and the return value
        ' is their conjunction. When a caller omits the Optional ByRef name arguments, VB passes
        ' temporaries holding "", so the names are still computed but then discarded.
        Dim RetXKeep As Boolean = False
        Dim RetYKeep As Boolean = False
        Dim RetZKeep As Boolean = False

        ' Six slots, each a found flag, a Tno and a Tname, hold the first two matching planes
        ' sorted by Syu. PlaneX and PYX take Syu 1, PlaneY and PZY take Syu 2, and PXY and PYZ
        ' take any other Syu.
        Dim PlaneX As Boolean = False
        Dim PXno As Integer = 0
        Dim PXname As String = ""

        Dim PXYKeep As Boolean = False
        Dim PXYno As Integer = 0
        Dim PXYname As String = ""

        Dim PYXKeep As Boolean = False
        Dim PYXno As Integer = 0
        Dim PYXname As String = ""

        Dim PlaneY As Boolean = False
        Dim PYno As Integer = 0
        Dim PYname As String = ""

        Dim PYZKeep As Boolean = False
        Dim PYZno As Integer = 0
        Dim PYZname As String = ""

        Dim PZYKeep As Boolean = False
        Dim PZYno As Integer = 0
        Dim PZYname As String = ""

        ' Ccnt counts matching vertical planes. The loop ends at the second match, so planes later
        ' in the array with the same VID are never seen, and array order decides which plane fills
        ' the primary slot of its kind.
        Dim Ccnt As Integer = 0
        For i As Integer = 1 To UBound(JobData.VerticalPlane)
            ' A plane matches when its VID equals either of the node's two vertical links. A node
            ' whose two links are equal still needs two array entries to reach the count of two.
            If JobData.VerticalPlane(i).VID = Node.VerticalLinkId1 Or JobData.VerticalPlane(i).VID = Node.VerticalLinkId2 Then
                ' Syu chooses the slot. The first Syu 1 plane fills PlaneX and a second fills PYX.
                ' The first Syu 2 plane fills PlaneY and a second fills PZY. The first plane of
                ' any other Syu fills PXY and a second fills PYZ. Each slot keeps only its first
                ' value.
                Select Case JobData.VerticalPlane(i).Syu
                    Case 1
                        If PlaneX = False Then
                            PXno = JobData.VerticalPlane(i).Tno
                            PXname = JobData.VerticalPlane(i).Tname
                            PlaneX = True
                        Else
                            If PYXKeep = False Then
                                PYXno = JobData.VerticalPlane(i).Tno
                                PYXname = JobData.VerticalPlane(i).Tname
                                PYXKeep = True
                            End If
                        End If
                    Case 2
                        If PlaneY = False Then
                            PYno = JobData.VerticalPlane(i).Tno
                            PYname = JobData.VerticalPlane(i).Tname
                            PlaneY = True
                        Else
                            If PZYKeep = False Then
                                PZYno = JobData.VerticalPlane(i).Tno
                                PZYname = JobData.VerticalPlane(i).Tname
                                PZYKeep = True
                            End If
                        End If
                    Case Else
                        If PXYKeep = False Then
                            PXYno = JobData.VerticalPlane(i).Tno
                            PXYname = JobData.VerticalPlane(i).Tname
                            PXYKeep = True
                        Else
                            If PYZKeep = False Then
                                PYZno = JobData.VerticalPlane(i).Tno
                                PYZname = JobData.VerticalPlane(i).Tname
                                PYZKeep = True
                            End If
                        End If

                End Select

                Ccnt = Ccnt + 1
                If Ccnt >= 2 Then
                    Exit For
                End If
            End If
        Next i
        ' Chooses the X/Y pair by priority. Syu 1 (Tno 2) with Syu 2 (Tno 5) gives X 2, Y 5. Two
        ' Syu 1 planes with Tno 1 then 4 give X 1, Y 4 through PYX. Two Syu 2 planes put the
        ' second plane's Tno in X. A Syu 1 plane with another kind puts that other plane's Tno in
        ' Y, and a Syu 2 plane with one puts it in X. Two planes of other kinds give X from the
        ' first and Y from the second. With a single matching plane no branch fires, and X and Y
        ' stay untouched.
        If PlaneX = True And PlaneY = True Then
            X = PXno
            Xname = PXname
            RetXKeep = True

            Y = PYno
            Yname = PYname
            RetYKeep = True
        ElseIf PlaneX = True And PYXKeep = True Then
            X = PXno
            Xname = PXname
            RetXKeep = True

            Y = PYXno
            Yname = PYXname
            RetYKeep = True
        ElseIf PlaneX = True And PXYKeep = True Then
            X = PXno
            Xname = PXname
            RetXKeep = True

            Y = PXYno
            Yname = PXYname
            RetYKeep = True
        ElseIf PlaneY = True And PZYKeep = True Then
            X = PZYno
            Xname = PZYname
            RetXKeep = True

            Y = PYno
            Yname = PYname
            RetYKeep = True
        ElseIf PlaneY = True And PXYKeep = True Then
            X = PXYno
            Xname = PXYname
            RetXKeep = True

            Y = PYno
            Yname = PYname
            RetYKeep = True
        ElseIf PXYKeep = True And PYZKeep = True Then
            X = PXYno
            Xname = PXYname
            RetXKeep = True

            Y = PYZno
            Yname = PYZname
            RetYKeep = True
        End If


        ' Z comes from the first horizontal plane whose HID equals the node's HorizontalLinkId. If
        ' none matches, Z and Zname keep the caller's values, and the False return reports the
        ' miss.
        For i As Integer = 1 To UBound(JobData.HorizontalPlane)
            If JobData.HorizontalPlane(i).HID = Node.HorizontalLinkId Then
                Z = JobData.HorizontalPlane(i).Zno
                Zname = JobData.HorizontalPlane(i).Zname
                RetZKeep = True
                Exit For
            End If
        Next i

        Return RetXKeep And RetYKeep And RetZKeep
    End Function

    ''' <summary>
    ''' Same plane classification and pair priority as the overload taking a node structure. This
    ''' overload first resolves the node through GetNode, so the GroupID redirection applies and the
    ''' coordinates are those of the representative node, not necessarily of NodeID itself.
    ''' </summary>
    Public Shared Function GetNodeXYZ(NodeID As Integer,
                                      ByRef X As Integer, ByRef Y As Integer, ByRef Z As Integer,
                                      Optional ByRef Xname As String = "",
                                      Optional ByRef Yname As String = "",
                                      Optional ByRef Zname As String = "") As Boolean

        Dim RetXKeep As Boolean = False
        Dim RetYKeep As Boolean = False
        Dim RetZKeep As Boolean = False

        Dim Node As FileFormat.KEINODExStructure = GetNode(NodeID)
        ' GetNode returns an unfilled structure when NodeID is not in KeiNode, and an ID of 0 is
        ' taken as that case. The method then returns at once with every ByRef output untouched,
        ' including the names.
        If Node.ID = 0 Then
            Return False
        End If

        Dim PlaneX As Boolean = False
        Dim PXno As Integer = 0
        Dim PXname As String = ""


        Dim PXYKeep As Boolean = False
        Dim PXYno As Integer = 0
        Dim PXYname As String = ""

        Dim PYXKeep As Boolean = False
        Dim PYXno As Integer = 0
        Dim PYXname As String = ""

        Dim PlaneY As Boolean = False
        Dim PYno As Integer = 0
        Dim PYname As String = ""

        Dim PYZKeep As Boolean = False
        Dim PYZno As Integer = 0
        Dim PYZname As String = ""

        Dim PZYKeep As Boolean = False
        Dim PZYno As Integer = 0
        Dim PZYname As String = ""

        ' The loop and slot rules below are the same as in the structure overload: at most two
        ' matching vertical planes are read, and the first of each Syu kind takes the primary
        ' slot.
        Dim Ccnt As Integer = 0
        For i As Integer = 1 To UBound(JobData.VerticalPlane)
            If JobData.VerticalPlane(i).VID = Node.VerticalLinkId1 Or JobData.VerticalPlane(i).VID = Node.VerticalLinkId2 Then
                Select Case JobData.VerticalPlane(i).Syu
                    Case 1
                        If PlaneX = False Then
                            PXno = JobData.VerticalPlane(i).Tno
                            PXname = JobData.VerticalPlane(i).Tname
                            PlaneX = True
                        Else
                            If PYXKeep = False Then
                                PYXno = JobData.VerticalPlane(i).Tno
                                PYXname = JobData.VerticalPlane(i).Tname
                                PYXKeep = True
                            End If
                        End If
                    Case 2
                        If PlaneY = False Then
                            PYno = JobData.VerticalPlane(i).Tno
                            PYname = JobData.VerticalPlane(i).Tname
                            PlaneY = True
                        Else
                            If PZYKeep = False Then
                                PZYno = JobData.VerticalPlane(i).Tno
                                PZYname = JobData.VerticalPlane(i).Tname
                                PZYKeep = True
                            End If
                        End If
                    Case Else
                        If PXYKeep = False Then
                            PXYno = JobData.VerticalPlane(i).Tno
                            PXYname = JobData.VerticalPlane(i).Tname
                            PXYKeep = True
                        Else
                            If PYZKeep = False Then
                                PYZno = JobData.VerticalPlane(i).Tno
                                PYZname = JobData.VerticalPlane(i).Tname
                                PYZKeep = True
                            End If
                        End If

                End Select

                Ccnt = Ccnt + 1
                If Ccnt >= 2 Then
                    Exit For
                End If
            End If
        Next i
        ' Same X/Y priority as the structure overload. Example: one Syu 2 plane Tno 3 plus a Syu 0
        ' plane Tno 7 gives X 7 and Y 3.
        If PlaneX = True And PlaneY = True Then
            X = PXno
            Xname = PXname
            RetXKeep = True

            Y = PYno
            Yname = PYname
            RetYKeep = True
        ElseIf PlaneX = True And PYXKeep = True Then
            X = PXno
            Xname = PXname
            RetXKeep = True

            Y = PYXno
            Yname = PYXname
            RetYKeep = True
        ElseIf PlaneX = True And PXYKeep = True Then
            X = PXno
            Xname = PXname
            RetXKeep = True

            Y = PXYno
            Yname = PXYname
            RetYKeep = True
        ElseIf PlaneY = True And PZYKeep = True Then
            X = PZYno
            Xname = PZYname
            RetXKeep = True

            Y = PYno
            Yname = PYname
            RetYKeep = True
        ElseIf PlaneY = True And PXYKeep = True Then
            X = PXYno
            Xname = PXYname
            RetXKeep = True

            Y = PYno
            Yname = PYname
            RetYKeep = True
        ElseIf PXYKeep = True And PYZKeep = True Then
            X = PXYno
            Xname = PXYname
            RetXKeep = True

            Y = PYZno
            Yname = PYZname
            RetYKeep = True
        End If


        ' Z lookup by the resolved node's HorizontalLinkId. A node whose horizontal link has no
        ' plane returns False even when X and Y were set.
        For i As Integer = 1 To UBound(JobData.HorizontalPlane)
            If JobData.HorizontalPlane(i).HID = Node.HorizontalLinkId Then
                Z = JobData.HorizontalPlane(i).Zno
                Zname = JobData.HorizontalPlane(i).Zname
                RetZKeep = True
                Exit For
            End If
        Next i

        Return RetXKeep And RetYKeep And RetZKeep
    End Function

    ''' <summary>
    ''' Looks a horizontal plane up by its level number Zno and returns a new structure holding HID,
    ''' Syu, Zno, Zname and ConnectHID copied from the first match. With no match, the freshly
    ''' constructed structure is returned. GetFCCLevel passes that structure's HID on to GetNode,
    ''' which then finds a node only if one has that horizontal link.
    ''' </summary>
    Public Shared Function GetHorizontalPlane(Z As Integer) As FileFormat.HorizontalPlanexStructure
        Dim RetHorizontal As New FileFormat.HorizontalPlanexStructure

        ' The search keys on Zno, the level number, not on HID. GetHorizontalPlaneZ and
        ' GetHorizontalPlaneZname go the other way, from HID to level.
        For i As Integer = 1 To UBound(JobData.HorizontalPlane)
            If JobData.HorizontalPlane(i).Zno = Z Then
                RetHorizontal = New FileFormat.HorizontalPlanexStructure With {.HID = JobData.HorizontalPlane(i).HID,
                                                                               .Syu = JobData.HorizontalPlane(i).Syu,
                                                                               .Zno = JobData.HorizontalPlane(i).Zno,
                                                                               .Zname = JobData.HorizontalPlane(i).Zname,
                                                                               .ConnectHID = JobData.HorizontalPlane(i).ConnectHID}
                Exit For
            End If
        Next i

        Return RetHorizontal
    End Function

    ''' <summary>
    ''' Returns the Zno of the first plane with the given HID, or 0 when none matches. A caller
    ''' cannot tell an unknown HID from a plane whose Zno is 0.
    ''' </summary>
    Public Shared Function GetHorizontalPlaneZ(HID As Integer) As Integer
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.HorizontalPlane)
            If JobData.HorizontalPlane(i).HID = HID Then
                RetVal = JobData.HorizontalPlane(i).Zno
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the Zname of the first horizontal plane with the given HID, or "" when none matches.
    ''' It is the name counterpart of GetHorizontalPlaneZ.
    ''' </summary>
    Public Shared Function GetHorizontalPlaneZname(HID As Integer) As String
        Dim RetVal As String = ""

        For i As Integer = 1 To UBound(JobData.HorizontalPlane)
            If JobData.HorizontalPlane(i).HID = HID Then
                RetVal = JobData.HorizontalPlane(i).Zname
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the Tno of the first vertical plane with the given VID and reports its direction in
    ''' xy: "X" for Syu 1, "Y" for Syu 2, "N" for any other Syu. When no plane matches, the result
    ''' is 0 and xy keeps whatever the caller passed, so callers need to initialise xy before the
    ''' call.
    ''' </summary>
    Public Shared Function GetVerticalPlaneXY(VID As Integer, ByRef xy As String) As Integer
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.VerticalPlane)
            If JobData.VerticalPlane(i).VID = VID Then
                ' Every Syu branch returns the same Tno field; only the letter written to xy
                ' differs. Syu 0, 3 or any other value all report "N".
                Select Case JobData.VerticalPlane(i).Syu
                    Case 1
                        xy = "X"
                        RetVal = JobData.VerticalPlane(i).Tno
                    Case 2
                        xy = "Y"
                        RetVal = JobData.VerticalPlane(i).Tno
                    Case Else
                        xy = "N"
                        RetVal = JobData.VerticalPlane(i).Tno
                End Select
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the Tname of the first vertical plane with the given VID, or "" when none matches.
    ''' It pairs with GetVerticalPlaneXY, which returns the number for the same plane.
    ''' </summary>
    Public Shared Function GetVerticalPlaneXYname(VID As Integer) As String
        Dim RetVal As String = ""

        For i As Integer = 1 To UBound(JobData.VerticalPlane)
            If JobData.VerticalPlane(i).VID = VID Then
                RetVal = JobData.VerticalPlane(i).Tname
                Exit For
            End If
        Next i

        Return RetVal
    End Function

#End Region

#Region "配置データの設定"
    ''' <summary>
    ''' Returns FFhai.Clone(). SearchJobDataFFhai stores this result in FileFormat.FrameFormHatch
    ''' rather than the JobData element.
    ''' </summary>
    Public Shared Function SetFFFhai(FFhai As FileFormat.FFFHAIxStructure) As FileFormat.FFFHAIxStructure

        Return FFhai.Clone
    End Function

    ''' <summary>
    ''' GUIDをキーとして、JobData.FFhaiのインデックスを求める
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <returns></returns>
    Public Shared Function SearchFFFhaiIndex(GUID As String) As Integer
        ' Returns the 1-based position in JobData.FFhai of the first record with an equal GUID, or
        ' 0. The loop stops at the first hit, so a duplicated GUID always resolves to its earliest
        ' record.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.FFhai)
            If JobData.FFhai(i).GUID = GUID Then
                RetVal = i
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' GUIDをキーとして、JobData.FFhaiのレコード番号を求める
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <returns></returns>
    Public Shared Function SearchFFFhairec(GUID As String) As Integer
        ' Unlike SearchFFFhaiIndex, this returns the matched record's GID, the value
        ' SearchJobDataFFhai takes as HaiRec, and not its array position. 0 is returned on a miss,
        ' so a record whose GID is 0 cannot be told apart from no match.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.FFhai)
            If JobData.FFhai(i).GUID = GUID Then
                RetVal = JobData.FFhai(i).GID
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' JobData.FFhaiを検索し、該当するデータが見つかった場合、
    ''' そのデータを返す
    ''' </summary>
    ''' <param name="HaiRec"></param>
    ''' <returns></returns>
    Public Shared Function SearchJobDataFFhai(HaiRec As Integer) As FileFormat.FFFHAIxStructure
        ' FrameFormHatch is a shared field that is reset on every call. A miss therefore leaves an
        ' empty record there, and any earlier result is replaced. The method returns what it has
        ' just stored, so callers may read either the return value or the field.
        FileFormat.FrameFormHatch = New FileFormat.FFFHAIxStructure

        ' Matching is on GID, the placement record number, and stops at the first equal record.
        For i As Integer = 1 To UBound(JobData.FFhai)
            If JobData.FFhai(i).GID = HaiRec Then
                FileFormat.FrameFormHatch = SetFFFhai(JobData.FFhai(i))
                Exit For
            End If
        Next i

        Return FileFormat.FrameFormHatch

    End Function

    ''' <summary>
    ''' Returns NNhai.Clone() for SearchJobDataNNhai to store in the shared NodeNameHatch.
    ''' </summary>
    Public Shared Function SetNNNhai(NNhai As FileFormat.NNNHAIxStructure) As FileFormat.NNNHAIxStructure
        Return NNhai.Clone
    End Function

    ''' <summary>
    ''' JobData.NNhaiを検索し、該当するデータが見つかった場合、
    ''' そのデータを返す
    ''' </summary>
    ''' <param name="HaiRec"></param>
    ''' <returns></returns>
    Public Shared Function SearchJobDataNNhai(HaiRec As Integer) As FileFormat.NNNHAIxStructure
        ' Same reset-then-fill pattern as SearchJobDataFFhai, applied to column placements.
        ' NodeNameHatch is cleared first, then replaced by the clone of the first NNhai record
        ' whose GID equals HaiRec.
        FileFormat.NodeNameHatch = New FileFormat.NNNHAIxStructure

        For i As Integer = 1 To UBound(JobData.NNhai)
            If JobData.NNhai(i).GID = HaiRec Then
                FileFormat.NodeNameHatch = SetNNNhai(JobData.NNhai(i))
                Exit For
            End If
        Next i

        Return FileFormat.NodeNameHatch


    End Function

    ''' <summary>
    ''' GUIDをキーとして、JobData.NNhaiのインデックスを求める
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <returns></returns>
    Public Shared Function SearchNNNhaiIndex(GUID As String) As Integer
        ' Position in JobData.NNhai of the first record whose GUID equals the argument, or 0 when
        ' there is none.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.NNhai)
            If JobData.NNhai(i).GUID = GUID Then
                RetVal = i
                Exit For
            End If
        Next i

        Return RetVal
    End Function


    ''' <summary>
    ''' Returns FChai.Clone(). SearchJobDataFCChai stores this result in FoundationCoreHatch rather
    ''' than the JobData element itself.
    ''' </summary>
    Public Shared Function SetFCChai(FChai As FileFormat.FCCHAIxStructure) As FileFormat.FCCHAIxStructure
        Return FChai.Clone
    End Function

    ''' <summary>
    ''' 免震装置のレベルを求める
    ''' </summary>
    ''' <param name="HaiNode">HaiNode:配置節点</param>
    ''' <param name="HaiZ">HaiZ:配置節点の階</param>
    ''' <param name="KKAI">KKAI:基準階</param>
    ''' <param name="KLVL">KLVL:基準階からのレベル</param>
    ''' <param name="ZeroOffset">ZeroOffset:レベルが0の場合の値</param>
    ''' <returns></returns>
    Public Shared Function GetFCCLevel(HaiNode As FileFormat.KEINODExStructure, HaiZ As Integer, KKAI As Integer, KLVL As Double, Optional ZeroOffset As Double = 0) As Double
        ' Returns a height measured from HaiNode. When the placement level HaiZ is the base level
        ' KKAI, KLVL is returned as it stands. Otherwise the method finds the node on the same
        ' vertical lines at level KKAI and returns that node's PosiZ + KLVL - HaiNode.PosiZ.
        ' Example: base node PosiZ 3000, KLVL 500 and placement node PosiZ 0 give 3500. A result
        ' of exactly 0, including every not-found case, becomes ZeroOffset.
        Dim RetVal As Double = 0

        If HaiZ = KKAI Then
            RetVal = KLVL
        Else
            ' KKAI 0 means no base level was given. In that case the job-wide KKAI from
            ' JobData.KeiRecord001Value is used and GL is added to KLVL. Both parameters are
            ' ByVal, so the caller's variables do not change. Example: KLVL 200 with GL 100 makes
            ' KLVL 300 before the node lookup.
            If KKAI = 0 Then
                KKAI = JobData.KeiRecord001Value.KKAI
                KLVL = KLVL + JobData.KeiRecord001Value.GL
            End If

            ' If no level has Zno = KKAI, GetHorizontalPlane returns an empty plane and GetNode
            ' returns an unfilled node. The ID > 0 test then keeps RetVal at 0, which the
            ' ZeroOffset step replaces.
            Dim Horizontal As FileFormat.HorizontalPlanexStructure = GetHorizontalPlane(KKAI)
            Dim LevelNode As FileFormat.KEINODExStructure = GetNode(HaiNode.VerticalLinkId1, HaiNode.VerticalLinkId2, Horizontal.HID)
            If LevelNode.ID > 0 Then
                RetVal = LevelNode.PosiZ + KLVL - HaiNode.PosiZ
            End If
        End If

        ' A computed level of exactly 0 cannot be told apart from the not-found case, so both take
        ' ZeroOffset. SetCCChai passes -1000 here for KLVL2 and relies on the default 0 for KLVL.
        If RetVal = 0 Then
            RetVal = ZeroOffset
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Resets FileFormat.FoundationCoreHatch, then fills it with the clone of the first
    ''' JobData.FChai record whose GID equals HaiRec. On a miss, the reset record is what comes
    ''' back.
    ''' </summary>
    Public Shared Function SearchJobDataFCChai(HaiRec As Integer) As FileFormat.FCCHAIxStructure
        FileFormat.FoundationCoreHatch = New FileFormat.FCCHAIxStructure

        For j As Integer = 1 To UBound(JobData.FChai)
            If JobData.FChai(j).GID = HaiRec Then
                FileFormat.FoundationCoreHatch = SetFCChai(JobData.FChai(j))
                Exit For
            End If
        Next j

        Return FileFormat.FoundationCoreHatch

    End Function

    ''' <summary>
    ''' GUIDをキーとして、JobData.FChaiのインデックスを求める
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <returns></returns>
    Public Shared Function SearchFCChaiIndex(GUID As String) As Integer
        ' Position in JobData.FChai of the first record with that GUID, or 0.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.FChai)
            If JobData.FChai(i).GUID = GUID Then
                RetVal = i
                Exit For
            End If
        Next i

        Return RetVal
    End Function
    ''' <summary>
    ''' CCCHAIxStructureを設定する
    ''' </summary>
    ''' <param name="CChai">CChai:CCCHAIxStructure</param>
    ''' <returns></returns>
    Public Shared Function SetCCChai(CChai As FileFormat.CCCHAIxStructure) As FileFormat.CCCHAIxStructure
        ' This overload only returns the record's Clone. The other SetCCChai overloads build a
        ' CCCHAIxStructure field by field from FCC, PPT and NNN placement records.
        Return CChai.Clone
    End Function

    ''' <summary>
    ''' 配置RECの免震装置梁データをCCCHAIxStructureで返す
    ''' </summary>
    ''' <param name="FChai">FChai:FCCHAIxStructure</param>
    ''' <returns></returns>
    Public Shared Function SetCCChai(FChai As FileFormat.FCCHAIxStructure) As FileFormat.CCCHAIxStructure
        ' Starts as an empty CCCHAIxStructure. It is returned unchanged when GetNodeXYZ cannot
        ' resolve the placement node to X, Y and Z.
        Dim CChai As FileFormat.CCCHAIxStructure = New FileFormat.CCCHAIxStructure()

        ' FChai.NodeID goes through GetNode, so GroupID redirection applies, and the resolved node
        ' supplies both the grid level and the PosiZ used by GetFCCLevel.
        Dim Node As FileFormat.KEINODExStructure = GetNode(FChai.NodeID)
        Dim NodeX As Integer = 0
        Dim NodeY As Integer = 0
        Dim NodeZ As Integer = 0
        Dim NodeXname As String = ""
        Dim NodeYname As String = ""
        Dim NodeZname As String = ""
        ' The grid lookup gates the whole conversion. NodeZ becomes the placement level passed to
        ' GetFCCLevel and both stages, and a False result skips everything below.
        If GetNodeXYZ(Node, NodeX, NodeY, NodeZ, NodeXname, NodeYname, NodeZname) = True Then

            ' Bkai comes from KLVL with ZeroOffset 0, and Tkai from KLVL2 with ZeroOffset -1000.
            ' Example: both levels given as 0 on the base level produce Bkai 0 and Tkai -1000. No
            ' exchange follows, so BZ becomes Offset.Z - 1000 and TZ becomes Offset.Z.
            Dim Bkai As Double = GetFCCLevel(Node, NodeZ, FChai.Level.KKAI, FChai.Level.KLVL)
            Dim Tkai As Double = GetFCCLevel(Node, NodeZ, FChai.Level.KKAI, FChai.Level.KLVL2, -1000)
            ' When Bkai is below Tkai, both are passed ByRef to CoordTool.SwapValue before use.
            ' The offsets below build BZ from Tkai and TZ from Bkai.
            If Bkai < Tkai Then
                Call CoordTool.SwapValue(Bkai, Tkai)
            End If
            ' Levels equal within 0.000001 would give no vertical span, so Tkai is placed 1000
            ' below Bkai. Example: Bkai and Tkai both 500 become Bkai 500 and Tkai -500, so BZ =
            ' Offset.Z - 500 and TZ = Offset.Z + 500.
            If Math.Abs(Bkai - Tkai) <= 0.000001 Then
                Tkai = Bkai - 1000
            End If

            ' One placement node serves as both bottom and top. BNodeID and TNodeID are the same
            ' node, BottomStage and TopStage are both NodeZ, and the vertical extent comes only
            ' from the BZ and TZ offsets. Yori gets direction "C" on both axes with the same X and
            ' Y for top and bottom. Teichaku fields KEI, EN, U1, U2 and the rest map to Kind,
            ' Number, UpFirst, UpSecond and so on. AutoFlagT is not set.
            CChai = New FileFormat.CCCHAIxStructure() With {
                    .BNodeID = FChai.NodeID,
                    .TNodeID = FChai.NodeID,
                    .X = FChai.X,
                    .Y = FChai.Y,
                    .BottomStage = NodeZ,
                    .TopStage = NodeZ,
                    .Fugo = FChai.Fugo,
                    .GroupId = FChai.GID,
                    .GUID = FChai.GUID,
                    .AutoFlagB = FChai.AutoFlagB,
                    .YoriRC = New FileFormat.CCCHAIxStructure.YoriRCxStructure With {
                        .XDirection = "C",
                        .YDirection = "C",
                        .TopX = FChai.Yori.X,
                        .TopY = FChai.Yori.Y,
                        .BottomX = FChai.Yori.X,
                        .BottomY = FChai.Yori.Y},
                    .AngleRC = FChai.Angle,
                    .OffsetRC = New FileFormat.CCCHAIxStructure.OFFSETxStructure With {
                         .BX = FChai.Offset.X,
                         .BY = FChai.Offset.Y,
                         .BZ = FChai.Offset.Z + Tkai,
                         .TX = FChai.Offset.X,
                         .TY = FChai.Offset.Y,
                         .TZ = FChai.Offset.Z + Bkai},
                    .Thickness = New FileFormat.CCCHAIxStructure.FUKASIxStructure With {
                        .LW = FChai.Thickness.LW,
                        .RW = FChai.Thickness.RW,
                        .UW = FChai.Thickness.UW,
                        .DW = FChai.Thickness.DW,
                        .MW = FChai.Thickness.MW},
                    .Kbr = New FileFormat.CCCHAIxStructure.KABURIxStructure With {
                        .L = FChai.Kbr.L,
                        .D = FChai.Kbr.D,
                        .R = FChai.Kbr.R,
                        .U = FChai.Kbr.U,
                        .M = FChai.Kbr.M},
                    .Teichaku = New FileFormat.CCCHAIxStructure.TEKTEICHAKUxStructure With {
                        .Bottom = New FileFormat.CCCHAIxStructure.TEKTEICHAKUxStructure.TEKTEICHAKUxStructureTB With {
                            .Kind = FChai.Teichaku.Btm.KEI,
                            .Number = FChai.Teichaku.Btm.EN,
                            .UpFirst = FChai.Teichaku.Btm.U1,
                            .UpSecond = FChai.Teichaku.Btm.U2,
                            .DownFirst = FChai.Teichaku.Btm.D1,
                            .DownSecond = FChai.Teichaku.Btm.D2,
                            .LeftFirst = FChai.Teichaku.Btm.L1,
                            .LeftSecond = FChai.Teichaku.Btm.L2,
                            .RightFirst = FChai.Teichaku.Btm.R1,
                            .RightSecond = FChai.Teichaku.Btm.R2},
                        .Top = New FileFormat.CCCHAIxStructure.TEKTEICHAKUxStructure.TEKTEICHAKUxStructureTB With {
                            .Kind = FChai.Teichaku.Top.KEI,
                            .Number = FChai.Teichaku.Top.EN,
                            .UpFirst = FChai.Teichaku.Top.U1,
                            .UpSecond = FChai.Teichaku.Top.U2,
                            .DownFirst = FChai.Teichaku.Top.D1,
                            .DownSecond = FChai.Teichaku.Top.D2,
                            .LeftFirst = FChai.Teichaku.Top.L1,
                            .LeftSecond = FChai.Teichaku.Top.L2,
                            .RightFirst = FChai.Teichaku.Top.R1,
                            .RightSecond = FChai.Teichaku.Top.R2}},
                    .FugoPos = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure With {
                        .FuseU = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                            .Flag = FChai.FugoPos.FuseU.Flag,
                            .Xpos = FChai.FugoPos.FuseU.Xpos,
                            .Ypos = FChai.FugoPos.FuseU.Ypos},
                        .FuseD = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                            .Flag = FChai.FugoPos.FuseD.Flag,
                            .Xpos = FChai.FugoPos.FuseD.Xpos,
                            .Ypos = FChai.FugoPos.FuseD.Ypos},
                        .JikuX = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                            .Flag = FChai.FugoPos.JikuX.Flag,
                            .Xpos = FChai.FugoPos.JikuX.Xpos,
                            .Ypos = FChai.FugoPos.JikuX.Ypos},
                        .JikuY = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                            .Flag = FChai.FugoPos.JikuY.Flag,
                            .Xpos = FChai.FugoPos.JikuY.Xpos,
                            .Ypos = FChai.FugoPos.JikuY.Ypos}}}
        End If

        Return CChai

    End Function

    ''' <summary>
    ''' 配置RECの柱データをCCCHAIxStructureで返す
    ''' </summary>
    ''' <param name="PPhai">PPhai:PPTHAIxStructure</param>
    ''' <returns></returns>
    Public Shared Function SetCCChai(PPhai As FileFormat.PPTHAIxStructure) As FileFormat.CCCHAIxStructure
        ' Builds a CCCHAIxStructure from a PPT placement. Nodes, stages, offsets, AngleS and Sigu
        ' keep their separate bottom and top values. YoriRC uses direction "C" on both axes with
        ' one X/Y pair for top and bottom. Thickness, Kbr and Teichaku are not assigned here, so
        ' they keep whatever a new CCCHAIxStructure holds.
        Dim CChai As FileFormat.CCCHAIxStructure = New FileFormat.CCCHAIxStructure() With {
                    .BNodeID = PPhai.BNodeID,
                    .TNodeID = PPhai.TNodeID,
                    .X = PPhai.X,
                    .Y = PPhai.Y,
                    .BottomStage = PPhai.BottomStage,
                    .TopStage = PPhai.TopStage,
                    .Fugo = PPhai.Fugo,
                    .GroupId = PPhai.GID,
                    .GUID = PPhai.GUID,
                    .AutoFlagB = PPhai.AutoFlagB,
                    .AutoFlagT = PPhai.AutoFlagT,
                    .YoriRC = New FileFormat.CCCHAIxStructure.YoriRCxStructure With {
                        .XDirection = "C",
                        .YDirection = "C",
                        .TopX = PPhai.YoriRC.X,
                        .TopY = PPhai.YoriRC.Y,
                        .BottomX = PPhai.YoriRC.X,
                        .BottomY = PPhai.YoriRC.Y},
                    .AngleRC = PPhai.AngleRC,
                    .OffsetRC = New FileFormat.CCCHAIxStructure.OFFSETxStructure With {
                         .BX = PPhai.OffsetRC.BX,
                         .BY = PPhai.OffsetRC.BY,
                         .BZ = PPhai.OffsetRC.BZ,
                         .TX = PPhai.OffsetRC.TX,
                         .TY = PPhai.OffsetRC.TY,
                         .TZ = PPhai.OffsetRC.TZ},
                    .AngleS = New FileFormat.CCCHAIxStructure.AnglexStructure With {
                        .X = PPhai.AngleS.X,
                        .Y = PPhai.AngleS.Y},
                    .Sigu = New FileFormat.CCCHAIxStructure.SiguxStructure With {
                        .B = PPhai.Sigu.B,
                        .T = PPhai.Sigu.T},
                    .FugoPos = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure With {
                        .FuseU = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                            .Flag = PPhai.FugoPos.FuseU.Flag,
                            .Xpos = PPhai.FugoPos.FuseU.Xpos,
                            .Ypos = PPhai.FugoPos.FuseU.Ypos},
                        .FuseD = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                            .Flag = PPhai.FugoPos.FuseD.Flag,
                            .Xpos = PPhai.FugoPos.FuseD.Xpos,
                            .Ypos = PPhai.FugoPos.FuseD.Ypos},
                        .JikuX = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                            .Flag = PPhai.FugoPos.JikuX.Flag,
                            .Xpos = PPhai.FugoPos.JikuX.Xpos,
                            .Ypos = PPhai.FugoPos.JikuX.Ypos},
                        .JikuY = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                            .Flag = PPhai.FugoPos.JikuY.Flag,
                            .Xpos = PPhai.FugoPos.JikuY.Xpos,
                            .Ypos = PPhai.FugoPos.JikuY.Ypos}}}

        Return CChai
    End Function

    ''' <summary>
    ''' 配置RECの壁データをCCCHAIxStructureで返す
    ''' </summary>
    ''' <param name="NNhai">NNhai:NNNHAIxStructure</param>
    ''' <returns></returns>
    Public Shared Function SetCCChai(NNhai As FileFormat.NNNHAIxStructure) As FileFormat.CCCHAIxStructure
        ' Builds a CCCHAIxStructure from an NNN placement, which has one node and one level.
        ' NodeID fills both BNodeID and TNodeID, Z fills both stages, and AutoFlagB fills both
        ' auto flags. The single Offset serves bottom and top, and the one Cover.Com value fills
        ' all five Kbr sides L, D, R, U and M. Teichaku keeps its default.
        Dim CChai As FileFormat.CCCHAIxStructure = New FileFormat.CCCHAIxStructure() With {
                   .BNodeID = NNhai.NodeID,
                   .TNodeID = NNhai.NodeID,
                   .X = NNhai.X,
                   .Y = NNhai.Y,
                   .BottomStage = NNhai.Z,
                   .TopStage = NNhai.Z,
                   .Fugo = NNhai.Fugo,
                   .GroupId = NNhai.GID,
                   .GUID = NNhai.GUID,
                   .AutoFlagB = NNhai.AutoFlagB,
                   .AutoFlagT = NNhai.AutoFlagB,
                   .YoriRC = New FileFormat.CCCHAIxStructure.YoriRCxStructure With {
                        .XDirection = "C",
                        .YDirection = "C",
                        .TopX = NNhai.Yori.X,
                        .TopY = NNhai.Yori.Y,
                        .BottomX = NNhai.Yori.X,
                        .BottomY = NNhai.Yori.Y},
                    .AngleRC = NNhai.Angle,
                    .OffsetRC = New FileFormat.CCCHAIxStructure.OFFSETxStructure With {
                         .BX = NNhai.Offset.X,
                         .BY = NNhai.Offset.Y,
                         .BZ = NNhai.Offset.Z,
                         .TX = NNhai.Offset.X,
                         .TY = NNhai.Offset.Y,
                         .TZ = NNhai.Offset.Z},
                    .Thickness = New FileFormat.CCCHAIxStructure.FUKASIxStructure With {
                        .LW = NNhai.Fks.LW,
                        .DW = NNhai.Fks.DW,
                        .RW = NNhai.Fks.RW,
                        .UW = NNhai.Fks.UW,
                        .MW = NNhai.Fks.MW},
                    .Kbr = New FileFormat.CCCHAIxStructure.KABURIxStructure With {
                        .L = NNhai.Cover.Com,
                        .D = NNhai.Cover.Com,
                        .R = NNhai.Cover.Com,
                        .U = NNhai.Cover.Com,
                        .M = NNhai.Cover.Com},
                    .FugoPos = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure With {
                        .FuseU = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                            .Flag = NNhai.FugoPos.FuseU.Flag,
                            .Xpos = NNhai.FugoPos.FuseU.Xpos,
                            .Ypos = NNhai.FugoPos.FuseU.Ypos},
                        .FuseD = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                            .Flag = NNhai.FugoPos.FuseD.Flag,
                            .Xpos = NNhai.FugoPos.FuseD.Xpos,
                            .Ypos = NNhai.FugoPos.FuseD.Ypos},
                        .JikuX = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                            .Flag = NNhai.FugoPos.JikuX.Flag,
                            .Xpos = NNhai.FugoPos.JikuX.Xpos,
                            .Ypos = NNhai.FugoPos.JikuX.Ypos},
                        .JikuY = New FileFormat.CCCHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                            .Flag = NNhai.FugoPos.JikuY.Flag,
                            .Xpos = NNhai.FugoPos.JikuY.Xpos,
                            .Ypos = NNhai.FugoPos.JikuY.Ypos}}}

        Return CChai
    End Function

    ''' <summary>
    ''' JobData.CChaiを検索し、該当するデータが見つかった場合、
    ''' そのデータを返す
    ''' </summary>
    ''' <param name="HaiRec"></param>
    ''' <returns></returns>
    Public Shared Function SearchJobDataCChai(HaiRec As Integer) As FileFormat.CCCHAIxStructure
        ' Matches on GroupId rather than GID, unlike the FFF and FCC searches. The clone goes to
        ' the shared ColumnCoreHatch, which is reset first, so a miss leaves an empty record.
        FileFormat.ColumnCoreHatch = New FileFormat.CCCHAIxStructure

        For i As Integer = 1 To UBound(JobData.CChai)
            If JobData.CChai(i).GroupId = HaiRec Then
                FileFormat.ColumnCoreHatch = SetCCChai(JobData.CChai(i))
                Exit For
            End If
        Next i

        Return FileFormat.ColumnCoreHatch
    End Function

    ''' <summary>
    ''' GUIDをキーとして、JobData.CChaiのインデックスを求める
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <returns></returns>
    Public Shared Function SearchCCChaiIndex(GUID As String) As Integer
        ' Position in JobData.CChai of the first record whose GUID equals the argument, or 0.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.CChai)
            If JobData.CChai(i).GUID = GUID Then
                RetVal = i
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns PPhai.Clone(), which SearchJobDataPPhai stores in FileFormat.PilePlanHatch.
    ''' </summary>
    Public Shared Function SetPPPhai(PPhai As FileFormat.PPTHAIxStructure) As FileFormat.PPTHAIxStructure
        Return PPhai.Clone()
    End Function

    ''' <summary>
    ''' JobData.PPhaiを検索し、該当するデータが見つかった場合、
    ''' そのデータを返す
    ''' </summary>
    ''' <param name="HaiRec"></param>
    ''' <returns></returns>
    Public Shared Function SearchJobDataPPhai(HaiRec As Integer) As FileFormat.PPTHAIxStructure
        ' Same reset-then-fill pattern on the shared PilePlanHatch, keyed by GID. The clone comes
        ' from SetPPPhai.
        FileFormat.PilePlanHatch = New FileFormat.PPTHAIxStructure

        For i As Integer = 1 To UBound(JobData.PPhai)
            If JobData.PPhai(i).GID = HaiRec Then
                FileFormat.PilePlanHatch = SetPPPhai(JobData.PPhai(i))
                Exit For
            End If
        Next i

        Return FileFormat.PilePlanHatch

    End Function

    ''' <summary>
    ''' GUIDをキーとして、JobData.PPhaiのインデックスを求める
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <returns></returns>
    Public Shared Function SearchPPPhaiIndex(GUID As String) As Integer
        ' Position in JobData.PPhai of the first record with an equal GUID, or 0.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.PPhai)
            If JobData.PPhai(i).GUID = GUID Then
                RetVal = i
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' Unlike the other Set…hai clone helpers, this one accepts Nothing and returns Nothing, so a
    ''' caller holding Nothing gets Nothing back instead of an exception from Clone.
    ''' </summary>
    Public Shared Function SetGGGhai(GGhai As FileFormat.GGGHAIxStructure) As FileFormat.GGGHAIxStructure
        If GGhai Is Nothing Then

            Return Nothing
        Else

            Return GGhai.Clone
        End If
    End Function

    ''' <summary>
    ''' KOBTHAIxStructureをGGGHAIxStructureに変換する
    ''' </summary>
    ''' <param name="KOBAhai">KOBAhai:KOBTHAIxStructure</param>
    ''' <returns></returns>
    Public Shared Function SetGGGhai(KOBAhai As FileFormat.KOBTHAIxStructure) As FileFormat.GGGHAIxStructure
        ' Converts a KOBT placement into a GGG placement. STX, STY, ENX and ENY become StartX,
        ' StartY, EndX and EndY. Each plan offset is the stored offset plus the matching STXP,
        ' STYP, ENXP or ENYP; for example, OffsetRC.SX 50 with STXP 20 gives SX 70. Correction is
        ' forced to 0, Thickness has no MW, FugoPos carries only FuseU and FuseD, and OsaeS
        ' becomes SideHold.
        Dim GGhai As FileFormat.GGGHAIxStructure = New FileFormat.GGGHAIxStructure() With {
                                .GroupId = KOBAhai.GID,
                                .SNodeID = KOBAhai.SNodeID,
                                .ENodeID = KOBAhai.ENodeID,
                                .StartX = KOBAhai.STX,
                                .StartY = KOBAhai.STY,
                                .EndX = KOBAhai.ENX,
                                .EndY = KOBAhai.ENY,
                                .Z = KOBAhai.Z,
                                .Correction = 0,
                                .Fugo = KOBAhai.Fugo,
                                .Level = KOBAhai.Level,
                                .AutoFlagS = KOBAhai.AutoFlagS,
                                .AutoFlagE = KOBAhai.AutoFlagE,
                                .YoriRC = New FileFormat.GGGHAIxStructure.YORIxStructure With {
                                    .T = KOBAhai.YoriRC.T,
                                    .S = KOBAhai.YoriRC.S},
                                .OffsetRC = New FileFormat.GGGHAIxStructure.OFFSETxStructure With {
                                    .SX = KOBAhai.OffsetRC.SX + KOBAhai.STXP,
                                    .SY = KOBAhai.OffsetRC.SY + KOBAhai.STYP,
                                    .SZ = KOBAhai.OffsetRC.SZ,
                                    .EX = KOBAhai.OffsetRC.EX + KOBAhai.ENXP,
                                    .EY = KOBAhai.OffsetRC.EY + KOBAhai.ENYP,
                                    .EZ = KOBAhai.OffsetRC.EZ},
                                .Thickness = New FileFormat.GGGHAIxStructure.FUKASIxStructure With {
                                    .LW = KOBAhai.Fks.LW,
                                    .DW = KOBAhai.Fks.DW,
                                    .RW = KOBAhai.Fks.RW,
                                    .UW = KOBAhai.Fks.UW},
                                .Sigu = New FileFormat.GGGHAIxStructure.SiguxStructure With {
                                    .S = KOBAhai.Sigu.S,
                                    .[E] = KOBAhai.Sigu.E},
                                .SideHold = KOBAhai.OsaeS,
                                .FugoPos = New FileFormat.GGGHAIxStructure.FUGOPOSxStructure With {
                                        .FuseU = New FileFormat.GGGHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                                            .Flag = KOBAhai.FugoPos.FuseU.Flag,
                                            .Xpos = KOBAhai.FugoPos.FuseU.Xpos,
                                            .Ypos = KOBAhai.FugoPos.FuseU.Ypos},
                                        .FuseD = New FileFormat.GGGHAIxStructure.FUGOPOSxStructure.FUGOPOSxSUB With {
                                            .Flag = KOBAhai.FugoPos.FuseD.Flag,
                                            .Xpos = KOBAhai.FugoPos.FuseD.Xpos,
                                            .Ypos = KOBAhai.FugoPos.FuseD.Ypos}},
                                .GUID = KOBAhai.GUID,
                                .Rebar = New FileFormat.GGGHAIxStructure.RebarxStructure With {
                                   .NigeS = New FileFormat.GGGHAIxStructure.RebarxStructure.RebarxNigexStructure With {
                                        .U1 = KOBAhai.Rebar.NigeS.U1,
                                        .U2 = KOBAhai.Rebar.NigeS.U2,
                                        .U3 = KOBAhai.Rebar.NigeS.U3,
                                        .D1 = KOBAhai.Rebar.NigeS.D1,
                                        .D2 = KOBAhai.Rebar.NigeS.D2,
                                        .D3 = KOBAhai.Rebar.NigeS.D3},
                                    .NigeE = New FileFormat.GGGHAIxStructure.RebarxStructure.RebarxNigexStructure With {
                                        .U1 = KOBAhai.Rebar.NigeE.U1,
                                        .U2 = KOBAhai.Rebar.NigeE.U2,
                                        .U3 = KOBAhai.Rebar.NigeE.U3,
                                        .D1 = KOBAhai.Rebar.NigeE.D1,
                                        .D2 = KOBAhai.Rebar.NigeE.D2,
                                        .D3 = KOBAhai.Rebar.NigeE.D3},
                                    .TopYocho = New FileFormat.GGGHAIxStructure.RebarxStructure.RebarxTopYochoxStructure With {
                                        .Tanbu = KOBAhai.Rebar.TopYocho.Tanbu,
                                        .Chuou = KOBAhai.Rebar.TopYocho.Chuou},
                                    .AnchorMinLength = KOBAhai.Rebar.AnchorMinLength,
                                    .Hara = New FileFormat.GGGHAIxStructure.RebarxStructure.RebarxHaraxStructure With {
                                        .Yocho = KOBAhai.Rebar.Hara.Yocho,
                                        .MinKEI = KOBAhai.Rebar.Hara.MinKEI,
                                        .Teichaku = KOBAhai.Rebar.Hara.Teichaku}}}

        Return GGhai
    End Function

    ''' <summary>
    ''' JobData.GGhaiを検索し、該当するデータが見つかった場合、
    ''' そのデータを返す
    ''' </summary>
    ''' <param name="HaiRec"></param>
    ''' <returns></returns>
    Public Shared Function SearchJobDataGGhai(HaiRec As Integer) As FileFormat.GGGHAIxStructure
        ' Keyed by GroupId. The shared GirderGroupHatch is reset first and is what a miss returns.
        FileFormat.GirderGroupHatch = New FileFormat.GGGHAIxStructure

        ' Element 0 of JobData.GGhai is skipped, as in every other placement search here.
        For i As Integer = 1 To UBound(JobData.GGhai)
            If JobData.GGhai(i).GroupId = HaiRec Then
                FileFormat.GirderGroupHatch = SetGGGhai(JobData.GGhai(i))
                Exit For
            End If
        Next i

        Return FileFormat.GirderGroupHatch
    End Function


    ''' <summary>
    ''' GUIDをキーとして、JobData.GGhaiのインデックスを求める
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <returns></returns>
    Public Shared Function SearchGGGhaiIndex(GUID As String) As Integer
        ' Position in JobData.GGhai of the first record with an equal GUID, or 0.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.GGhai)
            If JobData.GGhai(i).GUID = GUID Then
                RetVal = i
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' KOBTHAIxStructureをクローニングする
    ''' </summary>
    ''' <param name="KOBAhai">KOBAhai:KOBTHAIxStructure</param>
    ''' <returns></returns>
    Public Shared Function SetKOBAhai(KOBAhai As FileFormat.KOBTHAIxStructure) As FileFormat.KOBTHAIxStructure

        ' Returns KOBAhai.Clone(); SearchJobDataKOBAhai stores it in FileFormat.KobanHatch.
        Return KOBAhai.Clone

    End Function

    ''' <summary>
    ''' JobData.KOBAhaiを検索し、該当するデータが見つかった場合、
    ''' そのデータを返す
    ''' </summary>
    ''' <param name="HaiRec"></param>
    ''' <returns></returns>
    Public Shared Function SearchJobDataKOBAhai(HaiRec As Integer) As FileFormat.KOBTHAIxStructure
        ' Resets the shared KobanHatch, then fills it with the clone of the first KOBAhai record
        ' whose GID equals HaiRec.
        FileFormat.KobanHatch = New FileFormat.KOBTHAIxStructure

        For i As Integer = 1 To UBound(JobData.KOBAhai)
            If JobData.KOBAhai(i).GID = HaiRec Then
                FileFormat.KobanHatch = SetKOBAhai(JobData.KOBAhai(i))
                Exit For
            End If
        Next i

        Return FileFormat.KobanHatch
    End Function


    ''' <summary>
    ''' GUIDをキーとして、JobData.KOBAhaiのインデックスを求める
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <returns></returns>
    Public Shared Function SearchKOBAhaiIndex(GUID As String) As Integer
        ' Position in JobData.KOBAhai of the first record with an equal GUID, or 0.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.KOBAhai)
            If JobData.KOBAhai(i).GUID = GUID Then
                RetVal = i
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns BRAThai.Clone() for SearchJobDataBRAThai.
    ''' </summary>
    Public Shared Function SetBRAThai(BRAThai As FileFormat.BRATHAIxStructure) As FileFormat.BRATHAIxStructure
        Return BRAThai.Clone
    End Function

    ''' <summary>
    ''' JobData.BRAThaiを検索し、該当するデータが見つかった場合、
    ''' そのデータを返す
    ''' </summary>
    ''' <param name="HaiRec"></param>
    ''' <returns></returns>
    Public Shared Function SearchJobDataBRAThai(HaiRec As Integer) As FileFormat.BRATHAIxStructure
        ' The shared FileFormat.BRATH is reset, then replaced by the clone of the first BRAThai
        ' record with GID equal to HaiRec. After a miss it stays the reset record.
        FileFormat.BRATH = New FileFormat.BRATHAIxStructure

        For i As Integer = 1 To UBound(JobData.BRAThai)
            If JobData.BRAThai(i).GID = HaiRec Then
                FileFormat.BRATH = SetBRAThai(JobData.BRAThai(i))
                Exit For
            End If
        Next i

        Return FileFormat.BRATH
    End Function


    ''' <summary>
    ''' GUIDをキーとして、JobData.BRAThaiのインデックスを求める
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <returns></returns>
    Public Shared Function SearchBRAThaiIndex(GUID As String) As Integer
        ' Position in JobData.BRAThai of the first record whose GUID equals the argument, or 0.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.BRAThai)
            If JobData.BRAThai(i).GUID = GUID Then
                RetVal = i
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns SLABhai.Clone() for SearchJobDataSLABhai.
    ''' </summary>
    Public Shared Function SetSLABhai(SLABhai As FileFormat.SLBTHAIxStructure) As FileFormat.SLBTHAIxStructure
        Return SLABhai.Clone
    End Function

    ''' <summary>
    ''' JobData.SLABhaiを検索し、該当するデータが見つかった場合、
    ''' そのデータを返す
    ''' </summary>
    ''' <param name="HaiRec"></param>
    ''' <returns></returns>
    Public Shared Function SearchJobDataSLABhai(HaiRec As Integer) As FileFormat.SLBTHAIxStructure
        ' Same reset-then-fill pattern on the shared FileFormat.SLABH, keyed by GID.
        FileFormat.SLABH = New FileFormat.SLBTHAIxStructure

        For i As Integer = 1 To UBound(JobData.SLABhai)
            If JobData.SLABhai(i).GID = HaiRec Then
                FileFormat.SLABH = SetSLABhai(JobData.SLABhai(i))
                Exit For
            End If
        Next i

        Return FileFormat.SLABH
    End Function


    ''' <summary>
    ''' GUIDをキーとして、JobData.SLABhaiのインデックスを求める
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <returns></returns>
    Public Shared Function SearchSLABhaiIndex(GUID As String) As Integer
        ' GUID overload: position in JobData.SLABhai of the first record whose GUID equals the
        ' argument, or 0.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.SLABhai)
            If JobData.SLABhai(i).GUID = GUID Then
                RetVal = i
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' GIDをキーとして、JobData.SLABhaiのインデックスを求める
    ''' </summary>
    ''' <param name="GID"></param>
    ''' <returns></returns>
    Public Shared Function SearchSLABhaiIndex(GID As Integer) As Integer
        ' GID overload of SearchSLABhaiIndex: position of the first record whose GID equals the
        ' argument, or 0. The two overloads differ only in parameter type, so a String argument
        ' selects the GUID search and an Integer selects this one.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.SLABhai)
            If JobData.SLABhai(i).GID = GID Then
                RetVal = i
                Exit For
            End If
        Next i

        Return RetVal
    End Function


    ''' <summary>
    ''' Returns WWWhai.Clone() for SearchJobDataWWhai.
    ''' </summary>
    Public Shared Function SetWWWhai(WWWhai As FileFormat.WWWHAIxStructure) As FileFormat.WWWHAIxStructure
        Return WWWhai.Clone
    End Function

    ''' <summary>
    ''' JobData.WWhaiを検索し、該当するデータが見つかった場合、
    ''' そのデータを返す
    ''' </summary>
    ''' <param name="HaiRec"></param>
    ''' <returns></returns>
    Public Shared Function SearchJobDataWWhai(HaiRec As Integer) As FileFormat.WWWHAIxStructure
        ' WebWallHatch follows the same reset-then-fill pattern but matches WWhai records on
        ' GroupId.
        FileFormat.WebWallHatch = New FileFormat.WWWHAIxStructure

        For i As Integer = 1 To UBound(JobData.WWhai)
            If JobData.WWhai(i).GroupId = HaiRec Then
                FileFormat.WebWallHatch = SetWWWhai(JobData.WWhai(i))
                Exit For
            End If
        Next i

        Return FileFormat.WebWallHatch
    End Function

    ''' <summary>
    ''' GUIDをキーとして、JobData.WWhaiのインデックスを求める
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <returns></returns>
    Public Shared Function SearchWWWhaiIndex(GUID As String) As Integer
        ' Position in JobData.WWhai of the first record whose GUID equals the argument, or 0.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.WWhai)
            If JobData.WWhai(i).GUID = GUID Then
                RetVal = i
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns WWKhai.Clone().
    ''' </summary>
    Public Shared Function SetWWKhai(WWKhai As FileFormat.WWKHAIxStructure) As FileFormat.WWKHAIxStructure

        Return WWKhai.Clone
    End Function

    ''' <summary>
    ''' 開口のGUIDに該当するJobData.WWhaiの開口RECのレコード番号を設定する
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <param name="OpenIndex"></param>
    ''' <returns></returns>
    Public Shared Function SearchWWWhaiOpenIndex(GUID As String, ByRef OpenIndex As Integer) As Integer
        ' Searches every wall's Open list for an opening with the given GUID. On a hit it returns
        ' the wall's position in JobData.WWhai and writes the opening's position into OpenIndex.
        ' On a miss it returns 0, and OpenIndex keeps the caller's value.
        Dim WallIndex As Integer = 0
        For i As Integer = 1 To UBound(JobData.WWhai)
            ' Both loops start at 1, so element 0 of JobData.WWhai and of each Open array is never
            ' examined.
            For j As Integer = 1 To UBound(JobData.WWhai(i).Open)
                If JobData.WWhai(i).Open(j).GUID = GUID Then
                    WallIndex = i
                    OpenIndex = j
                    Return WallIndex
                End If
            Next j
        Next i

        Return WallIndex
    End Function

    ''' <summary>
    ''' Returns XWWhai.Clone() for SearchJobDataXWhai.
    ''' </summary>
    Public Shared Function SetXWWhai(XWWhai As FileFormat.XWTHAIxStructure) As FileFormat.XWTHAIxStructure
        Return XWWhai.Clone
    End Function

    ''' <summary>
    ''' Resets FileFormat.CrossWallHatch, then fills it with the clone of the first JobData.XWhai
    ''' record whose GroupId equals HaiRec.
    ''' </summary>
    Public Shared Function SearchJobDataXWhai(HaiRec As Integer) As FileFormat.XWTHAIxStructure
        FileFormat.CrossWallHatch = New FileFormat.XWTHAIxStructure

        For i As Integer = 1 To UBound(JobData.XWhai)
            If JobData.XWhai(i).GroupId = HaiRec Then
                FileFormat.CrossWallHatch = SetXWWhai(JobData.XWhai(i))
                Exit For
            End If
        Next i

        Return FileFormat.CrossWallHatch
    End Function

    ''' <summary>
    ''' GUIDをキーとして、JobData.XWhaiのインデックスを求める
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <returns></returns>
    Public Shared Function SearchXWWhaiIndex(GUID As String) As Integer
        ' Position in JobData.XWhai of the first record whose GUID equals the argument, or 0.
        Dim RetVal As Integer = 0

        For i As Integer = 1 To UBound(JobData.XWhai)
            If JobData.XWhai(i).GUID = GUID Then
                RetVal = i
                Exit For
            End If
        Next i

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns XWKhai.Clone().
    ''' </summary>
    Public Shared Function SetXWKhai(XWKhai As FileFormat.XWKHAIxStructure) As FileFormat.XWKHAIxStructure
        Return XWKhai.Clone
    End Function

    ''' <summary>
    ''' Converts an XWK opening record into the WWK form. It copies identity, position, size and the
    ''' three opening bar groups OpenTTEK, OpenYTEK and OpenNTEK. Members of WWKHAIxStructure not
    ''' named here keep their defaults.
    ''' </summary>
    Public Shared Function SetXWKhai2WWKhai(XWKhai As FileFormat.XWKHAIxStructure) As FileFormat.WWKHAIxStructure
        Dim WWKhai As FileFormat.WWKHAIxStructure = New FileFormat.WWKHAIxStructure() With {
                    .GroupId = XWKhai.GroupId,
                    .WallID = XWKhai.WallID,
                    .Fugo = XWKhai.Fugo,
                    .Type = XWKhai.Type,
                    .Category = XWKhai.Category,
                    .StartX = XWKhai.StartX,
                    .StartY = XWKhai.StartY,
                    .StartXMode = XWKhai.StartXMode,
                    .StartYMode = XWKhai.StartYMode,
                    .Width = XWKhai.Width,
                    .Height = XWKhai.Height,
                    .GUID = XWKhai.GUID,
                    .OpenTTEK = New FileFormat.WWKHAIxStructure.WWWHAIxOPENTEK With {
                         .NUM = XWKhai.OpenTTEK.NUM,
                         .KEI = XWKhai.OpenTTEK.KEI,
                         .Length = XWKhai.OpenTTEK.Length},
                    .OpenYTEK = New FileFormat.WWKHAIxStructure.WWWHAIxOPENTEK With {
                         .NUM = XWKhai.OpenYTEK.NUM,
                         .KEI = XWKhai.OpenYTEK.KEI,
                         .Length = XWKhai.OpenYTEK.Length},
                    .OpenNTEK = New FileFormat.WWKHAIxStructure.WWWHAIxOPENTEK With {
                         .NUM = XWKhai.OpenNTEK.NUM,
                         .KEI = XWKhai.OpenNTEK.KEI,
                         .Length = XWKhai.OpenNTEK.Length}}

        Return WWKhai
    End Function


    ''' <summary>
    ''' 開口のGUIDに該当するJobData.XWhaiの開口RECのレコード番号を設定する
    ''' </summary>
    ''' <param name="GUID"></param>
    ''' <param name="OpenIndex"></param>
    ''' <returns></returns>
    Public Shared Function SearchXWWhaiOpenIndex(GUID As String, ByRef OpenIndex As Integer) As Integer
        ' Same two-level search as SearchWWWhaiOpenIndex, run over JobData.XWhai. The return value
        ' is the XWhai position and OpenIndex the opening position; on a miss the result is 0 and
        ' OpenIndex is untouched.
        Dim WallIndex As Integer = 0
        For i As Integer = 1 To UBound(JobData.XWhai)
            For j As Integer = 1 To UBound(JobData.XWhai(i).Open)
                If JobData.XWhai(i).Open(j).GUID = GUID Then
                    WallIndex = i
                    OpenIndex = j
                    Return WallIndex
                End If
            Next j
        Next i

        Return WallIndex
    End Function

    ''' <summary>
    ''' Returns SPThai.Clone().
    ''' </summary>
    Public Shared Function SetSPThai(SPThai As FileFormat.SPTHAIxStructure) As FileFormat.SPTHAIxStructure
        Return SPThai.Clone
    End Function

    ''' <summary>
    ''' Returns LiveLoadHai.Clone().
    ''' </summary>
    Public Shared Function SetLiveLoadHai(LiveLoadHai As FileFormat.LiveLoadHAIxStructure) As FileFormat.LiveLoadHAIxStructure
        Return LiveLoadHai.Clone

    End Function

#End Region

#Region "断面データの設定"
    ''' <summary>
    ''' Finds the FFF section for Fugo and stores a copy in the shared FileFormat.FrameFormSettings,
    ''' returning its position in JobData.FFFSTA or 0. The shared field is reset first, so after a
    ''' miss it holds an empty record rather than the previous section.
    ''' </summary>
    Public Shared Function SetFFFstaData(Fugo As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.FrameFormSettings = New FileFormat.FFFSTAxStructure

        If JobData.FFFSTA Is Nothing = False Then

            For i As Integer = 1 To UBound(JobData.FFFSTA)
                ' Only records with ActiveFlag 0 take part; any other flag value removes a record
                ' from every section search in this class except SetVOIDstaData's sibling checks
                ' and the noted exceptions.
                If JobData.FFFSTA(i).ActiveFlag = 0 Then
                    ' Both the stored and the requested Fugo pass through SCLib4.RemoveSpaces
                    ' before comparison, and the first equal record wins.
                    If SCLib4.RemoveSpaces(JobData.FFFSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then

                        RetIdx = i
                        FileFormat.FrameFormSettings = SetFFFsta(JobData.FFFSTA(i))

                        Exit For
                    End If
                End If
            Next i

        End If

        Return RetIdx

    End Function

    ''' <summary>
    ''' Same search over a caller-supplied array instead of JobData.FFFSTA. A Nothing array gives 0,
    ''' and the index returned refers to StaData, not to JobData.
    ''' </summary>
    Public Shared Function SetFFFstaData(Fugo As String, StaData() As FileFormat.FFFSTAxStructure) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.FrameFormSettings = New FileFormat.FFFSTAxStructure

        If StaData Is Nothing = False Then

            For i As Integer = 1 To UBound(StaData)
                If StaData(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(StaData(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then

                        RetIdx = i
                        FileFormat.FrameFormSettings = SetFFFsta(StaData(i))

                        Exit For
                    End If
                End If
            Next i

        End If

        Return RetIdx

    End Function
    ''' <summary>
    ''' FFFSTAxStructureをクローニングする
    ''' </summary>
    ''' <param name="FFsta">FFsta:FFFSTAxStructure</param>
    ''' <returns></returns>
    Public Shared Function SetFFFsta(FFsta As FileFormat.FFFSTAxStructure) As FileFormat.FFFSTAxStructure
        ' Builds a new FFFSTAxStructure field by field, with new DKIN and UKIN sub-records. A
        ' member added to FFFSTAxStructure is not carried over unless it is also added to this
        ' list.
        Dim RetSta As FileFormat.FFFSTAxStructure =
                            New FileFormat.FFFSTAxStructure With {
                                    .Fugo = FFsta.Fugo,
                                    .Type = FFsta.Type,
                                    .KUIT = FFsta.KUIT,
                                    .KEI = FFsta.KEI,
                                    .KEI2 = FFsta.KEI2,
                                    .KEI3 = FFsta.KEI3,
                                    .PIT = FFsta.PIT,
                                    .Aki = FFsta.Aki,
                                    .KUIL = FFsta.KUIL,
                                    .KUIDep = FFsta.KUIDep,
                                    .KUIM = FFsta.KUIM,
                                    .DXY = FFsta.DXY,
                                    .BB1 = FFsta.BB1,
                                    .BB2 = FFsta.BB2,
                                    .FH1 = FFsta.FH1,
                                    .FH2 = FFsta.FH2,
                                    .STE = FFsta.STE,
                                    .GRI = FFsta.GRI,
                                    .DKIN = New FileFormat.FFFSTAxStructure.FFFSTAxTEKKIN With {
                                        .YNUM = FFsta.DKIN.YNUM,
                                        .YKEI = FFsta.DKIN.YKEI,
                                        .TNUM = FFsta.DKIN.TNUM,
                                        .TKEI = FFsta.DKIN.TKEI,
                                        .NNUM = FFsta.DKIN.NNUM,
                                        .NKEI = FFsta.DKIN.NKEI},
                                    .UKIN = New FileFormat.FFFSTAxStructure.FFFSTAxTEKKIN With {
                                        .YNUM = FFsta.UKIN.YNUM,
                                        .YKEI = FFsta.UKIN.YKEI,
                                        .TNUM = FFsta.UKIN.TNUM,
                                        .TKEI = FFsta.UKIN.TKEI,
                                        .NNUM = FFsta.UKIN.NNUM,
                                        .NKEI = FFsta.UKIN.NKEI},
                                    .CX = FFsta.CX,
                                    .CY = FFsta.CY,
                                    .ex = FFsta.ex,
                                    .ey = FFsta.ey,
                                    .Typ = FFsta.Typ,
                                    .KSOU = FFsta.KSOU,
                                    .KLVL = FFsta.KLVL,
                                    .ActiveFlag = FFsta.ActiveFlag}



        Return RetSta
    End Function

    ''' <summary>
    ''' Finds the first active KUI section whose Fugo matches after space removal, stores a copy in
    ''' FileFormat.KUIS, and returns its position in JobData.KUISTA or 0.
    ''' </summary>
    Public Shared Function SetKUIstaData(Fugo As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.KUIS = New FileFormat.KUISTAxStructure

        If JobData.KUISTA Is Nothing = False Then

            For i As Integer = 1 To UBound(JobData.KUISTA)
                If JobData.KUISTA(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(JobData.KUISTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then

                        RetIdx = i
                        FileFormat.KUIS = SetKUIsta(JobData.KUISTA(i))

                        Exit For
                    End If
                End If
            Next i

        End If

        Return RetIdx

    End Function

    ''' <summary>
    ''' Array overload of the KUI search. Positions refer to StaData, and a Nothing array gives 0.
    ''' </summary>
    Public Shared Function SetKUIstaData(Fugo As String, StaData() As FileFormat.KUISTAxStructure) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.KUIS = New FileFormat.KUISTAxStructure

        If StaData Is Nothing = False Then

            For i As Integer = 1 To UBound(StaData)
                If StaData(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(StaData(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then

                        RetIdx = i
                        FileFormat.KUIS = SetKUIsta(StaData(i))

                        Exit For
                    End If
                End If
            Next i

        End If

        Return RetIdx

    End Function

    ''' <summary>
    ''' Field-by-field copy with new TKIN, BKIN, THOOP, BHOOP, TKINSTD and BKINSTD sub-records. A
    ''' new member of KUISTAxStructure must be added here to survive the copy.
    ''' </summary>
    Public Shared Function SetKUIsta(KIsta As FileFormat.KUISTAxStructure) As FileFormat.KUISTAxStructure
        Dim RetSta As FileFormat.KUISTAxStructure = New FileFormat.KUISTAxStructure With {
                        .Fugo = KIsta.Fugo,
                        .KEI1 = KIsta.KEI1,
                        .KEI1b = KIsta.KEI1b,
                        .KEI2 = KIsta.KEI2,
                        .KEI2b = KIsta.KEI2b,
                        .TKIN = New FileFormat.KUISTAxStructure.KUISTAxMAINTEK With {
                            .NUM1 = KIsta.TKIN.NUM1,
                            .KEI1 = KIsta.TKIN.KEI1,
                            .NUM2 = KIsta.TKIN.NUM2,
                            .KEI2 = KIsta.TKIN.KEI2},
                        .BKIN = New FileFormat.KUISTAxStructure.KUISTAxMAINTEK With {
                            .NUM1 = KIsta.BKIN.NUM1,
                            .KEI1 = KIsta.BKIN.KEI1,
                            .NUM2 = KIsta.BKIN.NUM2,
                            .KEI2 = KIsta.BKIN.KEI2},
                        .THOOP = New FileFormat.KUISTAxStructure.KUISTAxHOOP With {
                            .KEI = KIsta.THOOP.KEI,
                            .PIT = KIsta.THOOP.PIT},
                        .BHOOP = New FileFormat.KUISTAxStructure.KUISTAxHOOP With {
                            .KEI = KIsta.BHOOP.KEI,
                            .PIT = KIsta.BHOOP.PIT},
                        .TKINSTD = New FileFormat.KUISTAxStructure.PileStdBarSet With {
                            .NUM = KIsta.TKINSTD.NUM,
                            .KEI = KIsta.TKINSTD.KEI},
                        .BKINSTD = New FileFormat.KUISTAxStructure.PileStdBarSet With {
                            .NUM = KIsta.BKINSTD.NUM,
                            .KEI = KIsta.BKINSTD.KEI},
                        .ActiveFlag = KIsta.ActiveFlag}

        Return RetSta
    End Function

    ''' <summary>
    ''' Finds the active NNN section whose Fugo and Kai both match. Kai must lie from 1 to
    ''' JobData.Nspz + 1, one level more than the CCC and PPP searches allow. Outside that range the
    ''' search is skipped, 0 is returned, and NodeNameSettings stays the empty record set on the
    ''' next line.
    ''' </summary>
    Public Shared Function SetNNNstaData(Kai As Integer, Fugo As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.NodeNameSettings = New FileFormat.NNNSTAxStructure

        If 0 < Kai And Kai <= (JobData.Nspz + 1) Then

            If JobData.NNNSTA Is Nothing = False Then

                For i As Integer = 1 To UBound(JobData.NNNSTA)
                    If JobData.NNNSTA(i).ActiveFlag = 0 Then
                        If SCLib4.RemoveSpaces(JobData.NNNSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                            ' Kai must equal the record's Kai exactly, because NNN records carry a
                            ' single level rather than a range.
                            If JobData.NNNSTA(i).Kai = Kai Then
                                RetIdx = i
                                FileFormat.NodeNameSettings = SetNNNsta(JobData.NNNSTA(i))
                                Exit For

                            End If
                        End If
                    End If
                Next i

            End If
        End If

        Return RetIdx
    End Function

    ''' <summary>
    ''' Copies every listed NNN field and builds new XBOLT and YBOLT records. Members missing from
    ''' this list are not carried into the result.
    ''' </summary>
    Public Shared Function SetNNNsta(NNsta As FileFormat.NNNSTAxStructure) As FileFormat.NNNSTAxStructure
        Dim RetSta As FileFormat.NNNSTAxStructure =
                                New FileFormat.NNNSTAxStructure With {
                                        .Kai = NNsta.Kai,
                                        .Fugo = NNsta.Fugo,
                                        .Pat = NNsta.Pat,
                                        .DX = NNsta.DX,
                                        .DY = NNsta.DY,
                                        .HH = NNsta.HH,
                                        .SYUKEI = NNsta.SYUKEI,
                                        .SYUXNUM = NNsta.SYUXNUM,
                                        .SYUYNUM = NNsta.SYUYNUM,
                                        .HOOPKEI = NNsta.HOOPKEI,
                                        .HOOPPIT = NNsta.HOOPPIT,
                                         .XBOLT = New FileFormat.NNNSTAxStructure.NNNSTAxSTDBOLT() With {
                                            .KEI = NNsta.XBOLT.KEI,
                                            .H = NNsta.XBOLT.H,
                                            .N = NNsta.XBOLT.N,
                                            .E = NNsta.XBOLT.E,
                                            .M = NNsta.XBOLT.M,
                                            .Level = NNsta.XBOLT.Level,
                                            .PIT = NNsta.XBOLT.PIT},
                                        .YBOLT = New FileFormat.NNNSTAxStructure.NNNSTAxSTDBOLT() With {
                                            .KEI = NNsta.YBOLT.KEI,
                                            .H = NNsta.YBOLT.H,
                                            .N = NNsta.YBOLT.N,
                                            .E = NNsta.YBOLT.E,
                                            .M = NNsta.YBOLT.M,
                                            .Level = NNsta.YBOLT.Level,
                                            .PIT = NNsta.YBOLT.PIT},
                                        .ActiveFlag = NNsta.ActiveFlag}

        Return RetSta
    End Function

    ''' <summary>
    ''' FCC sections are stored as CCCSTAxStructure and share FileFormat.ColumnCoreSettings with the
    ''' CCC and PPP searches, so each of these calls replaces what the others stored. No Kai filter
    ''' applies here.
    ''' </summary>
    Public Shared Function SetFCCstaData(Fugo As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.ColumnCoreSettings = New FileFormat.CCCSTAxStructure

        If JobData.FCCSTA Is Nothing = False Then

            For i As Integer = 1 To UBound(JobData.FCCSTA)
                If JobData.FCCSTA(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(JobData.FCCSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then

                        RetIdx = i
                        FileFormat.ColumnCoreSettings = SetFCCsta(JobData.FCCSTA(i))

                        Exit For
                    End If
                End If
            Next i

        End If

        Return RetIdx

    End Function

    ''' <summary>
    ''' Array overload of the FCC search. Positions refer to StaData, and a Nothing array gives 0.
    ''' </summary>
    Public Shared Function SetFCCstaData(Fugo As String, StaData() As FileFormat.CCCSTAxStructure) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.ColumnCoreSettings = New FileFormat.CCCSTAxStructure

        If StaData Is Nothing = False Then

            For i As Integer = 1 To UBound(StaData)
                If StaData(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(StaData(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then

                        RetIdx = i
                        FileFormat.ColumnCoreSettings = SetFCCsta(StaData(i))

                        Exit For
                    End If
                End If
            Next i

        End If

        Return RetIdx

    End Function


    ''' <summary>
    ''' 免震梁データ生成
    ''' </summary>
    ''' <param name="FCsta">FCsta:免震梁断面データ</param>
    ''' <returns></returns>
    Public Shared Function SetFCCsta(FCsta As FileFormat.CCCSTAxStructure) As FileFormat.CCCSTAxStructure

        ' Delegates to SetCCCsta, so FCC sections get the same copy, including the Nothing
        ' pass-through and the SiguHoop fallbacks.
        Return SetCCCsta(FCsta)

    End Function

    ''' <summary>
    ''' Finds the active CCC section whose Fugo matches and whose Bkai..Tkai range contains Kai,
    ''' inclusive at both ends. Example: a record with Bkai 2 and Tkai 5 serves Kai 2 through 5. A
    ''' Kai outside 1..JobData.Nspz skips the search and leaves the reset ColumnCoreSettings.
    ''' </summary>
    Public Shared Function SetCCCstaData(Kai As Integer, Fugo As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.ColumnCoreSettings = New FileFormat.CCCSTAxStructure

        If 0 < Kai And Kai <= JobData.Nspz Then

            If JobData.CCCSTA Is Nothing = False Then

                For i As Integer = 1 To UBound(JobData.CCCSTA)
                    If JobData.CCCSTA(i).ActiveFlag = 0 Then
                        If SCLib4.RemoveSpaces(JobData.CCCSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                            ' Records with overlapping ranges for the same Fugo resolve to the
                            ' earliest in the array, since the loop exits at the first hit.
                            If JobData.CCCSTA(i).Bkai <= Kai And Kai <= JobData.CCCSTA(i).Tkai Then
                                RetIdx = i
                                FileFormat.ColumnCoreSettings = SetCCCsta(JobData.CCCSTA(i))
                                Exit For

                            End If
                        End If
                    End If
                Next i

            End If
        End If

        Return RetIdx
    End Function

    ''' <summary>
    ''' Array overload: the same Fugo and Bkai..Tkai test, but with no check of Kai against
    ''' JobData.Nspz.
    ''' </summary>
    Public Shared Function SetCCCstaData(Kai As Integer, Fugo As String, StaData() As FileFormat.CCCSTAxStructure) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.ColumnCoreSettings = New FileFormat.CCCSTAxStructure

        If StaData Is Nothing = False Then

            For i As Integer = 1 To UBound(StaData)
                If StaData(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(StaData(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        If StaData(i).Bkai <= Kai And Kai <= StaData(i).Tkai Then
                            RetIdx = i
                            FileFormat.ColumnCoreSettings = SetCCCsta(StaData(i))
                            Exit For

                        End If
                    End If
                End If
            Next i

        End If

        Return RetIdx
    End Function

    ''' <summary>
    ''' CCCSTAxStructureクローニング
    ''' </summary>
    ''' <param name="CCsta">CCsta:断面データ</param>
    ''' <returns></returns>
    Public Shared Function SetCCCsta(CCsta As FileFormat.CCCSTAxStructure) As FileFormat.CCCSTAxStructure

        ' Nothing in gives Nothing out. Every other input is copied into a new CCCSTAxStructure
        ' with new bar, hoop, shape and cover sub-records.
        If CCsta Is Nothing = True Then
            Return CCsta
        End If

        ' Field list for the copy. Members of CCCSTAxStructure not named here, apart from the
        ' SiguHoop pair set below, are not carried into the result.
        Dim RetSta As FileFormat.CCCSTAxStructure =
                                       New FileFormat.CCCSTAxStructure With {
                                            .Bkai = CCsta.Bkai,
                                            .Tkai = CCsta.Tkai,
                                            .Fugo = CCsta.Fugo,
                                            .ST = CCsta.ST,
                                            .KEIJYO = CCsta.KEIJYO,
                                            .DX = CCsta.DX,
                                            .DY = CCsta.DY,
                                            .TypeRC = CCsta.TypeRC,
                                            .TKIN = New FileFormat.CCCSTAxStructure.RCCSTAxMAINTEK With {
                                                .FKEI = CCsta.TKIN.FKEI,
                                                .HKEI = CCsta.TKIN.HKEI,
                                                .x1futo = CCsta.TKIN.x1futo,
                                                .x1hoso = CCsta.TKIN.x1hoso,
                                                .x2futo = CCsta.TKIN.x2futo,
                                                .x2hoso = CCsta.TKIN.x2hoso,
                                                .y1futo = CCsta.TKIN.y1futo,
                                                .y1hoso = CCsta.TKIN.y1hoso,
                                                .y2futo = CCsta.TKIN.y2futo,
                                                .y2hoso = CCsta.TKIN.y2hoso},
                                            .BKIN = New FileFormat.CCCSTAxStructure.RCCSTAxMAINTEK With {
                                                 .FKEI = CCsta.BKIN.FKEI,
                                                .HKEI = CCsta.BKIN.HKEI,
                                                .x1futo = CCsta.BKIN.x1futo,
                                                .x1hoso = CCsta.BKIN.x1hoso,
                                                .x2futo = CCsta.BKIN.x2futo,
                                                .x2hoso = CCsta.BKIN.x2hoso,
                                                .y1futo = CCsta.BKIN.y1futo,
                                                .y1hoso = CCsta.BKIN.y1hoso,
                                                .y2futo = CCsta.BKIN.y2futo,
                                                .y2hoso = CCsta.BKIN.y2hoso},
                                            .THOOP = New FileFormat.CCCSTAxStructure.RCCSTAxHOOP With {
                                               .KEI = CCsta.THOOP.KEI,
                                               .XNUM = CCsta.THOOP.XNUM,
                                               .YNUM = CCsta.THOOP.YNUM,
                                               .TYPS = CCsta.THOOP.TYPS,
                                               .PIT = CCsta.THOOP.PIT},
                                            .BHOOP = New FileFormat.CCCSTAxStructure.RCCSTAxHOOP With {
                                               .KEI = CCsta.BHOOP.KEI,
                                               .XNUM = CCsta.BHOOP.XNUM,
                                               .YNUM = CCsta.BHOOP.YNUM,
                                               .TYPS = CCsta.BHOOP.TYPS,
                                               .PIT = CCsta.BHOOP.PIT},
                                            .TSIN = New FileFormat.CCCSTAxStructure.RCCSTAxSINTEK With {
                                              .FKEI = CCsta.TSIN.FKEI,
                                              .HKEI = CCsta.TSIN.HKEI,
                                              .xfuto = CCsta.TSIN.xfuto,
                                              .xhoso = CCsta.TSIN.xhoso,
                                              .yfuto = CCsta.TSIN.yfuto,
                                              .yhoso = CCsta.TSIN.yhoso,
                                              .Dsx = CCsta.TSIN.Dsx,
                                              .Dsy = CCsta.TSIN.Dsy},
                                            .BSIN = New FileFormat.CCCSTAxStructure.RCCSTAxSINTEK With {
                                              .FKEI = CCsta.BSIN.FKEI,
                                              .HKEI = CCsta.BSIN.HKEI,
                                              .xfuto = CCsta.BSIN.xfuto,
                                              .xhoso = CCsta.BSIN.xhoso,
                                              .yfuto = CCsta.BSIN.yfuto,
                                              .yhoso = CCsta.BSIN.yhoso,
                                              .Dsx = CCsta.BSIN.Dsx,
                                              .Dsy = CCsta.BSIN.Dsy},
                                            .THABA = New FileFormat.CCCSTAxStructure.RCCSTAxHABATEK With {
                                                .KEI = CCsta.THABA.KEI,
                                                .PIT = CCsta.THABA.PIT},
                                            .BHABA = New FileFormat.CCCSTAxStructure.RCCSTAxHABATEK With {
                                                .KEI = CCsta.BHABA.KEI,
                                                .PIT = CCsta.BHABA.PIT},
                                            .TypeS = CCsta.TypeS,
                                            .TPat = CCsta.TPat,
                                            .TCFT = CCsta.TCFT,
                                            .TXShape = New FileFormat.CCCSTAxStructure.SCCSTAxSHAPE With {
                                                .KEI = CCsta.TXShape.KEI,
                                                .HH = CCsta.TXShape.HH,
                                                .BB = CCsta.TXShape.BB,
                                                .TW = CCsta.TXShape.TW,
                                                .TF = CCsta.TXShape.TF,
                                                .RR = CCsta.TXShape.RR,
                                                .MM = CCsta.TXShape.MM},
                                            .TYShape = New FileFormat.CCCSTAxStructure.SCCSTAxSHAPE With {
                                                .KEI = CCsta.TYShape.KEI,
                                                .HH = CCsta.TYShape.HH,
                                                .BB = CCsta.TYShape.BB,
                                                .TW = CCsta.TYShape.TW,
                                                .TF = CCsta.TYShape.TF,
                                                .RR = CCsta.TYShape.RR,
                                                .MM = CCsta.TYShape.MM},
                                             .BPat = CCsta.BPat,
                                            .BCFT = CCsta.BCFT,
                                            .BXShape = New FileFormat.CCCSTAxStructure.SCCSTAxSHAPE With {
                                                .KEI = CCsta.BXShape.KEI,
                                                .HH = CCsta.BXShape.HH,
                                                .BB = CCsta.BXShape.BB,
                                                .TW = CCsta.BXShape.TW,
                                                .TF = CCsta.BXShape.TF,
                                                .RR = CCsta.BXShape.RR,
                                                .MM = CCsta.BXShape.MM},
                                            .BYShape = New FileFormat.CCCSTAxStructure.SCCSTAxSHAPE With {
                                                .KEI = CCsta.BYShape.KEI,
                                                .HH = CCsta.BYShape.HH,
                                                .BB = CCsta.BYShape.BB,
                                                .TW = CCsta.BYShape.TW,
                                                .TF = CCsta.BYShape.TF,
                                                .RR = CCsta.BYShape.RR,
                                                .MM = CCsta.BYShape.MM},
                                            .TOSI = CCsta.TOSI,
                                             .TKbr = New FileFormat.CCCSTAxStructure.SCCSTAxKABURI With {
                                                .WX = CCsta.TKbr.WX,
                                                .FX = CCsta.TKbr.FX,
                                                .WY = CCsta.TKbr.WY,
                                                .FY = CCsta.TKbr.FY},
                                            .BKbr = New FileFormat.CCCSTAxStructure.SCCSTAxKABURI With {
                                                .WX = CCsta.BKbr.WX,
                                                .FX = CCsta.BKbr.FX,
                                                .WY = CCsta.BKbr.WY,
                                                .FY = CCsta.BKbr.FY},
                                            .ActiveFlag = CCsta.ActiveFlag,
                                            .JCFugo = CCsta.JCFugo}

        'RCCSTAxStructureのTSiguHoop構造体設定
        Try
            ' Reading CCsta.TSiguHoop sits inside Try, so any exception, for example from a
            ' Nothing TSiguHoop in the source, is replaced by a fresh default record. The result
            ' therefore always holds a TSiguHoop object, and GetSiguHoopInfo reads its KEI without
            ' a Nothing check.
            RetSta.TSiguHoop = New FileFormat.CCCSTAxStructure.RCCSTAxSiguHoop With {
                                                .KEI = CCsta.TSiguHoop.KEI,
                                                .XNUM = CCsta.TSiguHoop.XNUM,
                                                .YNUM = CCsta.TSiguHoop.YNUM,
                                                .PIT = CCsta.TSiguHoop.PIT,
                                                 .Mate = CCsta.TSiguHoop.Mate
                                            }
        Catch ex As Exception
            'TSiguHoopは代入できないので新しくインスタンス生成
            RetSta.TSiguHoop = New FileFormat.CCCSTAxStructure.RCCSTAxSiguHoop
        End Try
        'RCCSTAxStructureのBSiguHoop構造体設定
        Try
            ' Same fallback for the bottom BSiguHoop, which GetSiguHoopInfo reads when Iti is not
            ' 0.
            RetSta.BSiguHoop = New FileFormat.CCCSTAxStructure.RCCSTAxSiguHoop With {
                                                .KEI = CCsta.BSiguHoop.KEI,
                                                .XNUM = CCsta.BSiguHoop.XNUM,
                                                .YNUM = CCsta.BSiguHoop.YNUM,
                                                .PIT = CCsta.BSiguHoop.PIT,
                                                  .Mate = CCsta.BSiguHoop.Mate
                                            }
        Catch ex As Exception
            'RCCSTAxStructureのBSiguHoopは代入できないので新しくインスタンス生成
            RetSta.BSiguHoop = New FileFormat.CCCSTAxStructure.RCCSTAxSiguHoop
        End Try

        Return RetSta
    End Function

    ''' <summary>
    ''' Searches JobData.PPPSTA with the same Fugo and Bkai..Tkai rule as SetCCCstaData and writes
    ''' into the same shared ColumnCoreSettings. A PPP lookup therefore replaces any CCC or FCC
    ''' section stored there.
    ''' </summary>
    Public Shared Function SetPPPstaData(Kai As Integer, Fugo As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.ColumnCoreSettings = New FileFormat.CCCSTAxStructure

        ' Kai must lie in 1..JobData.Nspz, as for CCC sections; the NNN and GGG searches allow one
        ' more level.
        If 0 < Kai And Kai <= JobData.Nspz Then

            If JobData.PPPSTA Is Nothing = False Then

                For i As Integer = 1 To UBound(JobData.PPPSTA)
                    If JobData.PPPSTA(i).ActiveFlag = 0 Then
                        If SCLib4.RemoveSpaces(JobData.PPPSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                            If JobData.PPPSTA(i).Bkai <= Kai And Kai <= JobData.PPPSTA(i).Tkai Then
                                RetIdx = i
                                FileFormat.ColumnCoreSettings = SetPPPsta(JobData.PPPSTA(i))
                                Exit For

                            End If
                        End If
                    End If
                Next i

            End If
        End If

        Return RetIdx
    End Function
    ''' <summary>
    ''' Array overload of the PPP search, with the same Bkai..Tkai rule but without the Nspz check.
    ''' </summary>
    Public Shared Function SetPPPstaData(Kai As Integer, Fugo As String, StaData() As FileFormat.CCCSTAxStructure) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.ColumnCoreSettings = New FileFormat.CCCSTAxStructure

        If StaData Is Nothing = False Then

            For i As Integer = 1 To UBound(StaData)
                If StaData(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(StaData(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        If StaData(i).Bkai <= Kai And Kai <= StaData(i).Tkai Then
                            RetIdx = i
                            FileFormat.ColumnCoreSettings = SetPPPsta(StaData(i))
                            Exit For

                        End If
                    End If
                End If
            Next i

        End If

        Return RetIdx
    End Function


    ''' <summary>
    ''' Delegates to SetCCCsta, so PPP sections receive the same field copy and SiguHoop fallbacks
    ''' as CCC sections.
    ''' </summary>
    Public Shared Function SetPPPsta(PPsta As FileFormat.CCCSTAxStructure) As FileFormat.CCCSTAxStructure

        Return SetCCCsta(PPsta)

    End Function

    ''' <summary>
    ''' 継手位置を求める
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function SetCJJpos() As Integer
        ' Returns JobData.JTBoltSC.Dtype, or 0 when JTBoltSC is Nothing. SetGJJpos falls back to 1
        ' instead.
        Dim Rval As Integer = 0
        If JobData.JTBoltSC Is Nothing = False Then
            Rval = JobData.JTBoltSC.Dtype
        End If
        Return Rval
    End Function
    Public Shared Function SetCJJstaData(Pos As Integer) As Integer
        'CJJSTAxStructure Class
        Dim RetIdx As Integer = 0
        ' Finds the first active CJJ joint whose PAT and X/Y shapes equal the column section
        ' already stored in ColumnCoreSettings, so SetCCCstaData, SetPPPstaData or SetFCCstaData
        ' must run first. Pos 0 compares the top set TPat, TXShape and TYShape; any other Pos
        ' compares the bottom set. The copy goes to FileFormat.ColumnJointJ, which SetJointData
        ' reads. On a miss it stays the empty record and 0 is returned.
        FileFormat.ColumnJointJ = New FileFormat.CJJSTAxStructure

        If JobData.CJJSTA Is Nothing = False Then
            For i As Integer = 1 To UBound(JobData.CJJSTA)
                If JobData.CJJSTA(i).ActiveFlag = 0 Then

                    If Pos = 0 Then

                        ' String fields are compared after space removal, and HH, BB, TW, TF and
                        ' MM by exact equality, so sizes stored with different rounding do not
                        ' match. RR is not compared.
                        If SCLib4.RemoveSpaces(JobData.CJJSTA(i).PAT) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TPat) OrElse
                               SCLib4.RemoveSpaces(JobData.CJJSTA(i).XShape.KEI) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TXShape.KEI) OrElse
                               JobData.CJJSTA(i).XShape.HH <> FileFormat.ColumnCoreSettings.TXShape.HH OrElse
                                JobData.CJJSTA(i).XShape.BB <> FileFormat.ColumnCoreSettings.TXShape.BB OrElse
                                JobData.CJJSTA(i).XShape.TW <> FileFormat.ColumnCoreSettings.TXShape.TW OrElse
                                JobData.CJJSTA(i).XShape.TF <> FileFormat.ColumnCoreSettings.TXShape.TF OrElse
                                JobData.CJJSTA(i).XShape.MM <> FileFormat.ColumnCoreSettings.TXShape.MM OrElse
                           SCLib4.RemoveSpaces(JobData.CJJSTA(i).YShape.KEI) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TYShape.KEI) OrElse
                               JobData.CJJSTA(i).YShape.HH <> FileFormat.ColumnCoreSettings.TYShape.HH OrElse
                                JobData.CJJSTA(i).YShape.BB <> FileFormat.ColumnCoreSettings.TYShape.BB OrElse
                                JobData.CJJSTA(i).YShape.TW <> FileFormat.ColumnCoreSettings.TYShape.TW OrElse
                                JobData.CJJSTA(i).YShape.TF <> FileFormat.ColumnCoreSettings.TYShape.TF Then
                            Continue For
                        End If

                        ' The top branch tests YShape.MM separately, while the bottom branch folds
                        ' it into one condition; both reject the record on any difference.
                        If JobData.CJJSTA(i).YShape.MM <> FileFormat.ColumnCoreSettings.TYShape.MM Then
                            Continue For
                        End If

                    Else
                        If SCLib4.RemoveSpaces(JobData.CJJSTA(i).PAT) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BPat) OrElse
                               SCLib4.RemoveSpaces(JobData.CJJSTA(i).XShape.KEI) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BXShape.KEI) OrElse
                               JobData.CJJSTA(i).XShape.HH <> FileFormat.ColumnCoreSettings.BXShape.HH OrElse
                               JobData.CJJSTA(i).XShape.BB <> FileFormat.ColumnCoreSettings.BXShape.BB OrElse
                               JobData.CJJSTA(i).XShape.TW <> FileFormat.ColumnCoreSettings.BXShape.TW OrElse
                               JobData.CJJSTA(i).XShape.TF <> FileFormat.ColumnCoreSettings.BXShape.TF OrElse
                               JobData.CJJSTA(i).XShape.MM <> FileFormat.ColumnCoreSettings.BXShape.MM OrElse
                               SCLib4.RemoveSpaces(JobData.CJJSTA(i).YShape.KEI) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BYShape.KEI) OrElse
                               JobData.CJJSTA(i).YShape.HH <> FileFormat.ColumnCoreSettings.BYShape.HH OrElse
                               JobData.CJJSTA(i).YShape.BB <> FileFormat.ColumnCoreSettings.BYShape.BB OrElse
                               JobData.CJJSTA(i).YShape.TW <> FileFormat.ColumnCoreSettings.BYShape.TW OrElse
                               JobData.CJJSTA(i).YShape.TF <> FileFormat.ColumnCoreSettings.BYShape.TF OrElse
                               JobData.CJJSTA(i).YShape.MM <> FileFormat.ColumnCoreSettings.BYShape.MM Then
                            Continue For
                        End If

                    End If

                    RetIdx = i
                    FileFormat.ColumnJointJ = SetCJJsta(JobData.CJJSTA(RetIdx))

                    Exit For
                End If
            Next i

        End If

        Return RetIdx

    End Function
    ''' <summary>
    ''' 複数の継手から該当する接合部を検索し、そのインデックスを返す
    ''' </summary>
    ''' <param name="JointDanmen">JointDanmen:0(柱上部)/1(柱下部)</param>
    ''' <param name="XH3">XH3:長辺梁繰出鋼材の寸法高さ(モデリングパラメータW1H3)</param>
    ''' <param name="XH4">XH4:長辺梁繰出鋼材の寸法高さ(モデリングパラメータW2H4)</param>
    ''' <param name="YH3">YH3:短辺梁繰出鋼材の寸法高さ(モデリングパラメータW1H3)</param>
    ''' <param name="YH4">YH4:短辺梁繰出鋼材の寸法高さ(モデリングパラメータW2H4)</param>
    ''' <returns></returns>
    Public Shared Function SetCJJstaData(JointDanmen As Integer, XH3 As Double, XH4 As Double,
                                         YH3 As Double, YH4 As Double) As Integer
        'CJJSTAxStructure Class
        Dim RetIdx As Integer = 0
        ' Overload that also matches the joint's extension heights. For each CJJ record it tries
        ' up to four ways: shapes as stored with heights as given; the same with H3 and H4
        ' exchanged; then the column's X and Y shapes exchanged, with and without the H3/H4
        ' exchange. The first record passing any attempt is copied into ColumnJointJ. This
        ' overload tests records of every ActiveFlag.
        FileFormat.ColumnJointJ = New FileFormat.CJJSTAxStructure

        If JobData.CJJSTA Is Nothing = False Then
            For i As Integer = 1 To UBound(JobData.CJJSTA)

                ' Per-record flags. ShapeFlag starts True and any shape difference clears it;
                ' CHKFlag becomes True only when XFlag and YFlag both hold.
                Dim CHKFlag As Boolean = False
                Dim ShapeFlag As Boolean = True
                Dim XFlag As Boolean = False
                Dim YFlag As Boolean = False

                ' JointDanmen 0 compares the column's top shapes and any other value its bottom
                ' shapes, as Pos does in the other overload.
                If JointDanmen = 0 Then
                    If SCLib4.RemoveSpaces(JobData.CJJSTA(i).PAT) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TPat) OrElse
                       SCLib4.RemoveSpaces(JobData.CJJSTA(i).XShape.KEI) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TXShape.KEI) OrElse
                       JobData.CJJSTA(i).XShape.HH <> FileFormat.ColumnCoreSettings.TXShape.HH OrElse
                        JobData.CJJSTA(i).XShape.BB <> FileFormat.ColumnCoreSettings.TXShape.BB OrElse
                        JobData.CJJSTA(i).XShape.TW <> FileFormat.ColumnCoreSettings.TXShape.TW OrElse
                        JobData.CJJSTA(i).XShape.TF <> FileFormat.ColumnCoreSettings.TXShape.TF OrElse
                        JobData.CJJSTA(i).XShape.MM <> FileFormat.ColumnCoreSettings.TXShape.MM OrElse
                   SCLib4.RemoveSpaces(JobData.CJJSTA(i).YShape.KEI) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TYShape.KEI) OrElse
                        JobData.CJJSTA(i).YShape.HH <> FileFormat.ColumnCoreSettings.TYShape.HH OrElse
                        JobData.CJJSTA(i).YShape.BB <> FileFormat.ColumnCoreSettings.TYShape.BB OrElse
                        JobData.CJJSTA(i).YShape.TW <> FileFormat.ColumnCoreSettings.TYShape.TW OrElse
                        JobData.CJJSTA(i).YShape.TF <> FileFormat.ColumnCoreSettings.TYShape.TF Then
                        ShapeFlag = False
                    ElseIf JobData.CJJSTA(i).YShape.MM <> FileFormat.ColumnCoreSettings.TYShape.MM Then
                        ShapeFlag = False
                    End If
                Else
                    If SCLib4.RemoveSpaces(JobData.CJJSTA(i).PAT) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BPat) OrElse
                       SCLib4.RemoveSpaces(JobData.CJJSTA(i).XShape.KEI) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BXShape.KEI) OrElse
                       JobData.CJJSTA(i).XShape.HH <> FileFormat.ColumnCoreSettings.BXShape.HH OrElse
                       JobData.CJJSTA(i).XShape.BB <> FileFormat.ColumnCoreSettings.BXShape.BB OrElse
                       JobData.CJJSTA(i).XShape.TW <> FileFormat.ColumnCoreSettings.BXShape.TW OrElse
                       JobData.CJJSTA(i).XShape.TF <> FileFormat.ColumnCoreSettings.BXShape.TF OrElse
                       JobData.CJJSTA(i).XShape.MM <> FileFormat.ColumnCoreSettings.BXShape.MM OrElse
                       SCLib4.RemoveSpaces(JobData.CJJSTA(i).YShape.KEI) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BYShape.KEI) OrElse
                       JobData.CJJSTA(i).YShape.HH <> FileFormat.ColumnCoreSettings.BYShape.HH OrElse
                       JobData.CJJSTA(i).YShape.BB <> FileFormat.ColumnCoreSettings.BYShape.BB OrElse
                       JobData.CJJSTA(i).YShape.TW <> FileFormat.ColumnCoreSettings.BYShape.TW OrElse
                       JobData.CJJSTA(i).YShape.TF <> FileFormat.ColumnCoreSettings.BYShape.TF OrElse
                       JobData.CJJSTA(i).YShape.MM <> FileFormat.ColumnCoreSettings.BYShape.MM Then
                        ShapeFlag = False
                    End If

                End If

                If ShapeFlag = True Then
                    ' An H4 of 0 means only W1H3 is compared. Example: XH3 300 with XH4 0 matches
                    ' any record whose XJOIN.W1H3 is 300, whatever its W2H4. With XH4 200 the
                    ' record needs W1H3 300 and W2H4 200.
                    If XH4 <> 0 Then
                        XFlag = (JobData.CJJSTA(i).XJOIN.W1H3 = XH3 AndAlso JobData.CJJSTA(i).XJOIN.W2H4 = XH4)
                    Else
                        XFlag = (JobData.CJJSTA(i).XJOIN.W1H3 = XH3)
                    End If
                    If YH4 <> 0 Then
                        YFlag = (JobData.CJJSTA(i).YJOIN.W1H3 = YH3 AndAlso JobData.CJJSTA(i).YJOIN.W2H4 = YH4)
                    Else
                        YFlag = (JobData.CJJSTA(i).YJOIN.W1H3 = YH3)
                    End If
                    CHKFlag = XFlag And YFlag

                    ' The second attempt exchanges the heights, so a record with W1H3 200 and W2H4
                    ' 300 matches XH3 300 and XH4 200. When an H4 is 0 there is nothing to
                    ' exchange, and the same W1H3 test simply repeats.
                    If CHKFlag = False Then
                        '上下の繰出高さを入れ替えてチェック
                        If XH4 <> 0 Then
                            XFlag = (JobData.CJJSTA(i).XJOIN.W1H3 = XH4 AndAlso JobData.CJJSTA(i).XJOIN.W2H4 = XH3)
                        Else
                            XFlag = (JobData.CJJSTA(i).XJOIN.W1H3 = XH3)
                        End If
                        If YH4 <> 0 Then
                            YFlag = (JobData.CJJSTA(i).YJOIN.W1H3 = YH4 AndAlso JobData.CJJSTA(i).YJOIN.W2H4 = YH3)
                        Else
                            YFlag = (JobData.CJJSTA(i).YJOIN.W1H3 = YH3)
                        End If
                        CHKFlag = XFlag And YFlag
                    End If
                End If


                ' The third and fourth attempts exchange the column's sides. The record's XShape
                ' is compared with the column's Y shape and its YShape with the X shape. ShapeFlag
                ' is reset to True first, so a failed shape test earlier does not block this pass.
                If CHKFlag = False Then
                    '長辺・短辺の入れ替えを再度チェック
                    ShapeFlag = True
                    If JointDanmen = 0 Then
                        If SCLib4.RemoveSpaces(JobData.CJJSTA(i).PAT) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TPat) OrElse
                           SCLib4.RemoveSpaces(JobData.CJJSTA(i).XShape.KEI) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TYShape.KEI) OrElse
                           JobData.CJJSTA(i).XShape.HH <> FileFormat.ColumnCoreSettings.TYShape.HH OrElse
                            JobData.CJJSTA(i).XShape.BB <> FileFormat.ColumnCoreSettings.TYShape.BB OrElse
                            JobData.CJJSTA(i).XShape.TW <> FileFormat.ColumnCoreSettings.TYShape.TW OrElse
                            JobData.CJJSTA(i).XShape.TF <> FileFormat.ColumnCoreSettings.TYShape.TF OrElse
                            JobData.CJJSTA(i).XShape.MM <> FileFormat.ColumnCoreSettings.TYShape.MM OrElse
                       SCLib4.RemoveSpaces(JobData.CJJSTA(i).YShape.KEI) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TXShape.KEI) OrElse
                            JobData.CJJSTA(i).YShape.HH <> FileFormat.ColumnCoreSettings.TXShape.HH OrElse
                            JobData.CJJSTA(i).YShape.BB <> FileFormat.ColumnCoreSettings.TXShape.BB OrElse
                            JobData.CJJSTA(i).YShape.TW <> FileFormat.ColumnCoreSettings.TXShape.TW OrElse
                            JobData.CJJSTA(i).YShape.TF <> FileFormat.ColumnCoreSettings.TXShape.TF Then
                            ShapeFlag = False
                        ElseIf JobData.CJJSTA(i).YShape.MM <> FileFormat.ColumnCoreSettings.TXShape.MM Then
                            ShapeFlag = False
                        End If
                    Else
                        If SCLib4.RemoveSpaces(JobData.CJJSTA(i).PAT) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BPat) OrElse
                           SCLib4.RemoveSpaces(JobData.CJJSTA(i).XShape.KEI) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BYShape.KEI) OrElse
                           JobData.CJJSTA(i).XShape.HH <> FileFormat.ColumnCoreSettings.BYShape.HH OrElse
                           JobData.CJJSTA(i).XShape.BB <> FileFormat.ColumnCoreSettings.BYShape.BB OrElse
                           JobData.CJJSTA(i).XShape.TW <> FileFormat.ColumnCoreSettings.BYShape.TW OrElse
                           JobData.CJJSTA(i).XShape.TF <> FileFormat.ColumnCoreSettings.BYShape.TF OrElse
                           JobData.CJJSTA(i).XShape.MM <> FileFormat.ColumnCoreSettings.BYShape.MM OrElse
                           SCLib4.RemoveSpaces(JobData.CJJSTA(i).YShape.KEI) <> SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BXShape.KEI) OrElse
                           JobData.CJJSTA(i).YShape.HH <> FileFormat.ColumnCoreSettings.BXShape.HH OrElse
                           JobData.CJJSTA(i).YShape.BB <> FileFormat.ColumnCoreSettings.BXShape.BB OrElse
                           JobData.CJJSTA(i).YShape.TW <> FileFormat.ColumnCoreSettings.BXShape.TW OrElse
                           JobData.CJJSTA(i).YShape.TF <> FileFormat.ColumnCoreSettings.BXShape.TF OrElse
                           JobData.CJJSTA(i).YShape.MM <> FileFormat.ColumnCoreSettings.BXShape.MM Then
                            ShapeFlag = False
                        End If
                    End If

                    ' With the sides exchanged, YH3/YH4 are tested against XJOIN and XH3/XH4
                    ' against YJOIN, first directly and then with H3 and H4 exchanged, under the
                    ' same H4 = 0 rule.
                    If ShapeFlag = True Then
                        If YH4 <> 0 Then
                            XFlag = (JobData.CJJSTA(i).XJOIN.W1H3 = YH3 AndAlso JobData.CJJSTA(i).XJOIN.W2H4 = YH4)
                        Else
                            XFlag = (JobData.CJJSTA(i).XJOIN.W1H3 = YH3)
                        End If
                        If XH4 <> 0 Then
                            YFlag = (JobData.CJJSTA(i).YJOIN.W1H3 = XH3 AndAlso JobData.CJJSTA(i).YJOIN.W2H4 = XH4)
                        Else
                            YFlag = (JobData.CJJSTA(i).YJOIN.W1H3 = XH3)
                        End If
                        CHKFlag = XFlag And YFlag

                        If CHKFlag = False Then
                            If YH4 <> 0 Then
                                XFlag = (JobData.CJJSTA(i).XJOIN.W1H3 = YH4 AndAlso JobData.CJJSTA(i).XJOIN.W2H4 = YH3)
                            Else
                                XFlag = (JobData.CJJSTA(i).XJOIN.W1H3 = YH3)
                            End If
                            If XH4 <> 0 Then
                                YFlag = (JobData.CJJSTA(i).YJOIN.W1H3 = XH4 AndAlso JobData.CJJSTA(i).YJOIN.W2H4 = XH3)
                            Else
                                YFlag = (JobData.CJJSTA(i).YJOIN.W1H3 = XH3)
                            End If
                            CHKFlag = XFlag And YFlag
                        End If
                    End If

                End If

                ' The first record that passes any of the four attempts is taken. Example: a
                ' column whose X and Y sizes are stored the other way round in the joint table
                ' still resolves on the third attempt.
                If CHKFlag = True Then
                    RetIdx = i
                    FileFormat.ColumnJointJ = SetCJJsta(JobData.CJJSTA(RetIdx))

                    Exit For
                End If
            Next i

        End If

        Return RetIdx

    End Function
    ''' <summary>
    ''' A Nothing input gives an empty CJJSTAxStructure rather than Nothing. Otherwise Fugo, PAT,
    ''' both shapes and both JOIN records are copied field by field.
    ''' </summary>
    Public Shared Function SetCJJsta(CJsta As FileFormat.CJJSTAxStructure) As FileFormat.CJJSTAxStructure
        Dim RetSta As FileFormat.CJJSTAxStructure = New FileFormat.CJJSTAxStructure
        If CJsta Is Nothing = True Then
            Return RetSta
        End If

        ' Field list of the copy. XJOIN and YJOIN are rebuilt as new JOINxStructure objects, and
        ' any member not listed is lost.
        RetSta = New FileFormat.CJJSTAxStructure With {
                            .Fugo = CJsta.Fugo,
                            .PAT = CJsta.PAT,
                            .XShape = New FileFormat.CJJSTAxStructure.ShapexStructure With {
                                .KEI = CJsta.XShape.KEI,
                                .HH = CJsta.XShape.HH,
                                .BB = CJsta.XShape.BB,
                                .TW = CJsta.XShape.TW,
                                .TF = CJsta.XShape.TF,
                                .MM = CJsta.XShape.MM},
                            .YShape = New FileFormat.CJJSTAxStructure.ShapexStructure With {
                                .KEI = CJsta.YShape.KEI,
                                .HH = CJsta.YShape.HH,
                                .BB = CJsta.YShape.BB,
                                .TW = CJsta.YShape.TW,
                                .TF = CJsta.YShape.TF,
                                .MM = CJsta.YShape.MM},
                            .XJOIN = New FileFormat.CJJSTAxStructure.JOINxStructure With {
                                    .FNN = CJsta.XJOIN.FNN,
                                    .FBN = CJsta.XJOIN.FBN,
                                    .FBKEI = CJsta.XJOIN.FBKEI,
                                    .FT1 = CJsta.XJOIN.FT1,
                                    .FT2 = CJsta.XJOIN.FT2,
                                    .FlaPN = CJsta.XJOIN.FlaPN,
                                    .FlaPP = CJsta.XJOIN.FlaPP,
                                    .FlaPE = CJsta.XJOIN.FlaPE,
                                    .FlaPES = CJsta.XJOIN.FlaPES,
                                    .FlaGN = CJsta.XJOIN.FlaGN,
                                    .FlaGP = CJsta.XJOIN.FlaGP,
                                    .FlaGE = CJsta.XJOIN.FlaGE,
                                    .FlaGES = CJsta.XJOIN.FlaGES,
                                    .FlaBH = CJsta.XJOIN.FlaBH,
                                    .W1N = CJsta.XJOIN.W1N,
                                    .W1H3 = CJsta.XJOIN.W1H3,
                                    .W1BN = CJsta.XJOIN.W1BN,
                                    .W1BKei = CJsta.XJOIN.W1BKei,
                                    .W1P3 = CJsta.XJOIN.W1P3,
                                    .W1T3 = CJsta.XJOIN.W1T3,
                                    .Web1PN = CJsta.XJOIN.Web1PN,
                                    .Web1PP = CJsta.XJOIN.Web1PP,
                                    .Web1PE = CJsta.XJOIN.Web1PE,
                                    .Web1PES = CJsta.XJOIN.Web1PES,
                                    .Web1GN = CJsta.XJOIN.Web1GN,
                                    .Web1GP = CJsta.XJOIN.Web1GP,
                                    .Web1GE = CJsta.XJOIN.Web1GE,
                                    .Web1GES = CJsta.XJOIN.Web1GES,
                                    .Web1BH = CJsta.XJOIN.Web1BH,
                                    .W2N = CJsta.XJOIN.W2N,
                                    .W2H4 = CJsta.XJOIN.W2H4,
                                    .W2BN = CJsta.XJOIN.W2BN,
                                    .W2BKei = CJsta.XJOIN.W2BKei,
                                    .W2P4 = CJsta.XJOIN.W2P4,
                                    .W2T4 = CJsta.XJOIN.W2T4,
                                    .W2T5 = CJsta.XJOIN.W2T5,
                                    .Web2PN = CJsta.XJOIN.Web2PN,
                                    .Web2PP = CJsta.XJOIN.Web2PP,
                                    .Web2PE = CJsta.XJOIN.Web2PE,
                                    .Web2PES = CJsta.XJOIN.Web2PES,
                                    .Web2GN = CJsta.XJOIN.Web2GN,
                                    .Web2GP = CJsta.XJOIN.Web2GP,
                                    .Web2GE = CJsta.XJOIN.Web2GE,
                                    .Web2GES = CJsta.XJOIN.Web2GES,
                                    .Web2BH = CJsta.XJOIN.Web2BH},
                            .YJOIN = New FileFormat.CJJSTAxStructure.JOINxStructure With {
                                .FNN = CJsta.YJOIN.FNN,
                                .FBN = CJsta.YJOIN.FBN,
                                .FBKEI = CJsta.YJOIN.FBKEI,
                                .FT1 = CJsta.YJOIN.FT1,
                                .FT2 = CJsta.YJOIN.FT2,
                                .FlaPN = CJsta.YJOIN.FlaPN,
                                .FlaPP = CJsta.YJOIN.FlaPP,
                                .FlaPE = CJsta.YJOIN.FlaPE,
                                .FlaPES = CJsta.YJOIN.FlaPES,
                                .FlaGN = CJsta.YJOIN.FlaGN,
                                .FlaGP = CJsta.YJOIN.FlaGP,
                                .FlaGE = CJsta.YJOIN.FlaGE,
                                .FlaGES = CJsta.YJOIN.FlaGES,
                                .FlaBH = CJsta.YJOIN.FlaBH,
                                .W1N = CJsta.YJOIN.W1N,
                                .W1H3 = CJsta.YJOIN.W1H3,
                                .W1BN = CJsta.YJOIN.W1BN,
                                .W1BKei = CJsta.YJOIN.W1BKei,
                                .W1P3 = CJsta.YJOIN.W1P3,
                                .W1T3 = CJsta.YJOIN.W1T3,
                                .Web1PN = CJsta.YJOIN.Web1PN,
                                .Web1PP = CJsta.YJOIN.Web1PP,
                                .Web1PE = CJsta.YJOIN.Web1PE,
                                .Web1PES = CJsta.YJOIN.Web1PES,
                                .Web1GN = CJsta.YJOIN.Web1GN,
                                .Web1GP = CJsta.YJOIN.Web1GP,
                                .Web1GE = CJsta.YJOIN.Web1GE,
                                .Web1GES = CJsta.YJOIN.Web1GES,
                                .Web1BH = CJsta.YJOIN.Web1BH,
                                .W2N = CJsta.YJOIN.W2N,
                                .W2H4 = CJsta.YJOIN.W2H4,
                                .W2BN = CJsta.YJOIN.W2BN,
                                .W2BKei = CJsta.YJOIN.W2BKei,
                                .W2P4 = CJsta.YJOIN.W2P4,
                                .W2T4 = CJsta.YJOIN.W2T4,
                                .W2T5 = CJsta.YJOIN.W2T5,
                                .Web2PN = CJsta.YJOIN.Web2PN,
                                .Web2PP = CJsta.YJOIN.Web2PP,
                                .Web2PE = CJsta.YJOIN.Web2PE,
                                .Web2PES = CJsta.YJOIN.Web2PES,
                                .Web2GN = CJsta.YJOIN.Web2GN,
                                .Web2GP = CJsta.YJOIN.Web2GP,
                                .Web2GE = CJsta.YJOIN.Web2GE,
                                .Web2GES = CJsta.YJOIN.Web2GES,
                                .Web2BH = CJsta.YJOIN.Web2BH},
                            .ActiveFlag = CJsta.ActiveFlag}

        Return RetSta
    End Function

    ''' <summary>
    ''' 継手データを設定する
    ''' </summary>
    ''' <param name="JointDanmen">JointDanmen:0(柱上部)/1(柱下部)</param>
    ''' <param name="xy">xy:長辺/短辺位置(X/Y)</param>
    ''' <param name="TP">TP:梁位置(0=上端 1=下端 2=ウェブ上面 3=ウェブ下面)</param>
    ''' <param name="NN">NN:梁ボルト発生数(繰り出し分)</param>
    ''' <param name="BN">BN:梁ボルト発生数</param>
    ''' <param name="BKEI">BKEI:梁ボルト直径</param>
    ''' <param name="BH">BH:梁ボルトハバB(セットボルト出力時の隣りの材とのクリアランス)</param>
    ''' <param name="BL">BL:ボルト挿入ロスL(デフォルトは、梁幅＋繰り出し長)</param>
    ''' <param name="TT">TT:梁繰り出し長</param>
    ''' <param name="Pn">Pn:プレート枚数</param>
    ''' <param name="Pp">Pp:プレートピッチP</param>
    ''' <param name="Pe">Pe:プレート端距離e</param>
    ''' <param name="Pes">Pes:プレート端距離e*</param>
    ''' <param name="Gn">Gn:ゲージ列数</param>
    ''' <param name="Gp">Gp:ゲージピッチg</param>
    ''' <param name="Ge">Ge:ゲージ端距離ey</param>
    ''' <param name="Ges">Ges:ゲージ端距離ey*</param>
    ''' <remarks>引数をByRef属性にする方法で、結果を返す</remarks>
    Public Shared Sub SetJointData(JointDanmen As Integer, xy As String, TP As Integer, ByRef NN As Integer,
                     ByRef BN As Integer, ByRef BKEI As Double, ByRef BH As Double, ByRef BL As Double,
                     ByRef TT As Double, ByRef Pn As Integer, ByRef Pp As Double, ByRef Pe As Double,
                     ByRef Pes As Double, ByRef Gn As Integer, ByRef Gp As Double, ByRef Ge As Double,
                     ByRef Ges As Double)

        ' Reads joint values for one beam position from FileFormat.ColumnJointJ and sizes from
        ' ColumnCoreSettings, so a column section lookup and SetCJJstaData must have run. TT is
        ' cleared first, so a TP not handled below returns TT 0. For such a TP nothing else is
        ' assigned, and BN is recomputed at the end from the caller's Pn and Gn. Any xy other than
        ' "X" selects the Y side.
        TT = 0
        If xy = "X" Then
            Select Case TP
                Case 0, 1
                    NN = FileFormat.ColumnJointJ.XJOIN.FNN
                    BN = FileFormat.ColumnJointJ.XJOIN.FBN
                    ' Bolt diameter: spaces are removed, Mid(..., 2) drops the first character,
                    ' and Val reads the leading number of the rest. Example: "A22" gives 22, and a
                    ' string with no digits after its first character gives 0.
                    BKEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnJointJ.XJOIN.FBKEI), 2))
                    If TP = 0 Then
                        TT = FileFormat.ColumnJointJ.XJOIN.FT1
                    End If
                    If TP = 1 Then
                        TT = FileFormat.ColumnJointJ.XJOIN.FT2
                    End If
                    Pn = FileFormat.ColumnJointJ.XJOIN.FlaPN
                    Pp = FileFormat.ColumnJointJ.XJOIN.FlaPP
                    Pe = FileFormat.ColumnJointJ.XJOIN.FlaPE
                    Pes = FileFormat.ColumnJointJ.XJOIN.FlaPES
                    Gn = FileFormat.ColumnJointJ.XJOIN.FlaGN
                    Gp = FileFormat.ColumnJointJ.XJOIN.FlaGP
                    Ge = FileFormat.ColumnJointJ.XJOIN.FlaGE
                    Ges = FileFormat.ColumnJointJ.XJOIN.FlaGES
                    BH = FileFormat.ColumnJointJ.XJOIN.FlaBH
                    ' For a flange joint the bolt length spans both plates and the column flange:
                    ' FT1 + TF + FT2. TF comes from the top X shape for JointDanmen 0 and from the
                    ' bottom X shape otherwise. Example: FT1 9, TF 16 and FT2 12 give BL 37.
                    If JointDanmen = 0 Then
                        BL = FileFormat.ColumnJointJ.XJOIN.FT1 + FileFormat.ColumnCoreSettings.TXShape.TF + FileFormat.ColumnJointJ.XJOIN.FT2
                    Else
                        BL = FileFormat.ColumnJointJ.XJOIN.FT1 + FileFormat.ColumnCoreSettings.BXShape.TF + FileFormat.ColumnJointJ.XJOIN.FT2
                    End If
                ' TP 2 and 4 share the first web set W1/Web1, and TP 3 uses the second set
                ' W2/Web2. Ges is the stored gauge edge minus the column flange thickness TF, and
                ' BL is twice the extension TT plus the web thickness TW. Example: W1T3 9 and TW
                ' 12 give BL 30.
                Case 2, 4
                    NN = FileFormat.ColumnJointJ.XJOIN.W1N
                    BN = FileFormat.ColumnJointJ.XJOIN.W1BN
                    BKEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnJointJ.XJOIN.W1BKei), 2))
                    TT = FileFormat.ColumnJointJ.XJOIN.W1T3
                    Pn = FileFormat.ColumnJointJ.XJOIN.Web1PN
                    Pp = FileFormat.ColumnJointJ.XJOIN.Web1PP
                    Pe = FileFormat.ColumnJointJ.XJOIN.Web1PE
                    Pes = FileFormat.ColumnJointJ.XJOIN.Web1PES
                    Gn = FileFormat.ColumnJointJ.XJOIN.Web1GN
                    Gp = FileFormat.ColumnJointJ.XJOIN.Web1GP
                    Ge = FileFormat.ColumnJointJ.XJOIN.Web1GE
                    If JointDanmen = 0 Then
                        Ges = FileFormat.ColumnJointJ.XJOIN.Web1GES - FileFormat.ColumnCoreSettings.TXShape.TF
                    Else
                        Ges = FileFormat.ColumnJointJ.XJOIN.Web1GES - FileFormat.ColumnCoreSettings.BXShape.TF
                    End If
                    BH = FileFormat.ColumnJointJ.XJOIN.Web1BH
                    If JointDanmen = 0 Then
                        BL = TT + FileFormat.ColumnCoreSettings.TXShape.TW + TT
                    Else
                        BL = TT + FileFormat.ColumnCoreSettings.BXShape.TW + TT
                    End If
                ' Second web set. Same arithmetic as TP 2 and 4, but with W2T4 as TT and the Web2
                ' plate and gauge values.
                Case 3
                    NN = FileFormat.ColumnJointJ.XJOIN.W2N
                    BN = FileFormat.ColumnJointJ.XJOIN.W2BN
                    BKEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnJointJ.XJOIN.W2BKei), 2))
                    TT = FileFormat.ColumnJointJ.XJOIN.W2T4
                    Pn = FileFormat.ColumnJointJ.XJOIN.Web2PN
                    Pp = FileFormat.ColumnJointJ.XJOIN.Web2PP
                    Pe = FileFormat.ColumnJointJ.XJOIN.Web2PE
                    Pes = FileFormat.ColumnJointJ.XJOIN.Web2PES
                    Gn = FileFormat.ColumnJointJ.XJOIN.Web2GN
                    Gp = FileFormat.ColumnJointJ.XJOIN.Web2GP
                    Ge = FileFormat.ColumnJointJ.XJOIN.Web2GE
                    If JointDanmen = 0 Then
                        Ges = FileFormat.ColumnJointJ.XJOIN.Web2GES - FileFormat.ColumnCoreSettings.TXShape.TF
                    Else
                        Ges = FileFormat.ColumnJointJ.XJOIN.Web2GES - FileFormat.ColumnCoreSettings.BXShape.TF
                    End If
                    BH = FileFormat.ColumnJointJ.XJOIN.Web2BH
                    If JointDanmen = 0 Then
                        BL = TT + FileFormat.ColumnCoreSettings.TXShape.TW + TT
                    Else
                        BL = TT + FileFormat.ColumnCoreSettings.BXShape.TW + TT
                    End If
            End Select

        Else
            ' The Y side repeats the X logic using YJOIN and the TYShape or BYShape sizes.
            Select Case TP
                Case 0, 1
                    NN = FileFormat.ColumnJointJ.YJOIN.FNN
                    BN = FileFormat.ColumnJointJ.YJOIN.FBN
                    BKEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnJointJ.YJOIN.FBKEI), 2))
                    If TP = 0 Then
                        TT = FileFormat.ColumnJointJ.YJOIN.FT1
                    End If
                    If TP = 1 Then
                        TT = FileFormat.ColumnJointJ.YJOIN.FT2
                    End If
                    Pn = FileFormat.ColumnJointJ.YJOIN.FlaPN
                    Pp = FileFormat.ColumnJointJ.YJOIN.FlaPP
                    Pe = FileFormat.ColumnJointJ.YJOIN.FlaPE
                    Pes = FileFormat.ColumnJointJ.YJOIN.FlaPES
                    Gn = FileFormat.ColumnJointJ.YJOIN.FlaGN
                    Gp = FileFormat.ColumnJointJ.YJOIN.FlaGP
                    Ge = FileFormat.ColumnJointJ.YJOIN.FlaGE
                    Ges = FileFormat.ColumnJointJ.YJOIN.FlaGES
                    BH = FileFormat.ColumnJointJ.YJOIN.FlaBH
                    If JointDanmen = 0 Then
                        BL = FileFormat.ColumnJointJ.YJOIN.FT1 + FileFormat.ColumnCoreSettings.TYShape.TF + FileFormat.ColumnJointJ.YJOIN.FT2
                    Else
                        BL = FileFormat.ColumnJointJ.YJOIN.FT1 + FileFormat.ColumnCoreSettings.BYShape.TF + FileFormat.ColumnJointJ.YJOIN.FT2
                    End If
                Case 2, 4
                    NN = FileFormat.ColumnJointJ.YJOIN.W1N
                    BN = FileFormat.ColumnJointJ.YJOIN.W1BN
                    BKEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnJointJ.YJOIN.W1BKei), 2))
                    TT = FileFormat.ColumnJointJ.YJOIN.W1T3
                    Pn = FileFormat.ColumnJointJ.YJOIN.Web1PN
                    Pp = FileFormat.ColumnJointJ.YJOIN.Web1PP
                    Pe = FileFormat.ColumnJointJ.YJOIN.Web1PE
                    Pes = FileFormat.ColumnJointJ.YJOIN.Web1PES
                    Gn = FileFormat.ColumnJointJ.YJOIN.Web1GN
                    Gp = FileFormat.ColumnJointJ.YJOIN.Web1GP
                    Ge = FileFormat.ColumnJointJ.YJOIN.Web1GE
                    If JointDanmen = 0 Then
                        Ges = FileFormat.ColumnJointJ.YJOIN.Web1GES - FileFormat.ColumnCoreSettings.TYShape.TF
                    Else
                        Ges = FileFormat.ColumnJointJ.YJOIN.Web1GES - FileFormat.ColumnCoreSettings.BYShape.TF
                    End If

                    BH = FileFormat.ColumnJointJ.YJOIN.Web1BH
                    If JointDanmen = 0 Then
                        BL = TT + FileFormat.ColumnCoreSettings.TYShape.TW + TT
                    Else
                        BL = TT + FileFormat.ColumnCoreSettings.BYShape.TW + TT
                    End If
                Case 3
                    NN = FileFormat.ColumnJointJ.YJOIN.W2N
                    BN = FileFormat.ColumnJointJ.YJOIN.W2BN
                    BKEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnJointJ.YJOIN.W2BKei), 2))
                    TT = FileFormat.ColumnJointJ.YJOIN.W2T4
                    Pn = FileFormat.ColumnJointJ.YJOIN.Web2PN
                    Pp = FileFormat.ColumnJointJ.YJOIN.Web2PP
                    Pe = FileFormat.ColumnJointJ.YJOIN.Web2PE
                    Pes = FileFormat.ColumnJointJ.YJOIN.Web2PES
                    Gn = FileFormat.ColumnJointJ.YJOIN.Web2GN
                    Gp = FileFormat.ColumnJointJ.YJOIN.Web2GP
                    Ge = FileFormat.ColumnJointJ.YJOIN.Web2GE
                    If JointDanmen = 0 Then
                        Ges = FileFormat.ColumnJointJ.YJOIN.Web2GES - FileFormat.ColumnCoreSettings.TYShape.TF
                    Else
                        Ges = FileFormat.ColumnJointJ.YJOIN.Web2GES - FileFormat.ColumnCoreSettings.BYShape.TF
                    End If
                    BH = FileFormat.ColumnJointJ.YJOIN.Web2BH
                    If JointDanmen = 0 Then
                        BL = TT + FileFormat.ColumnCoreSettings.TYShape.TW + TT
                    Else
                        BL = TT + FileFormat.ColumnCoreSettings.BYShape.TW + TT
                    End If
            End Select
        End If

        ' The BN read from the joint record is replaced by a count built from plate and gauge
        ' numbers. a = (Pn + 1) * 2, halved first for a flange joint when NN is 9; b = Gn + 1,
        ' doubled for TP 0. Example: Pn 3, Gn 1, TP 0 and NN 2 give a 8, b 4, BN 32. With NN 9, a
        ' goes 4, then 2, then 4, so BN is 16.
        Dim a, b As Integer
        a = Pn + 1
        If (TP = 0 Or TP = 1) And NN = 9 Then
            ' a is Integer, so a / 2 produces a Double that VB converts back by rounding halves to
            ' the even neighbour. Pn 2 gives a 3, and 1.5 becomes 2; Pn 4 gives a 5, and 2.5 also
            ' becomes 2.
            a = a / 2
        End If
        a = a * 2

        b = Gn + 1
        If TP = 0 Then
            b = b * 2
        End If

        BN = a * b

    End Sub

    ''' <summary>
    ''' Fills BtH, NtH and HabaB for a bolt diameter Kei. Diameters 16, 20, 22 and 24 get fixed
    ''' values, and any other diameter uses a formula. NtH equals Kei in every case.
    ''' </summary>
    Public Shared Sub SetBoltNutItem(Kei As Integer, ByRef BtH As Double, ByRef NtH As Double, ByRef HabaB As Double)
        Select Case Kei
            Case 16
                BtH = 10
                NtH = 16
                HabaB = 27
            Case 20
                BtH = 13
                NtH = 20
                HabaB = 32
            Case 22
                BtH = 14
                NtH = 22
                HabaB = 36
            Case 24
                BtH = 15
                NtH = 24
                HabaB = 41
            Case Else
                ' Int(x + 0.5) rounds halves up for positive sizes. Example: Kei 12 gives BtH
                ' Int(7.7) = 7, NtH 12 and HabaB Int(19.7) = 19. A Kei of 0 gives all three 0.
                BtH = Int((Kei * 0.6) + 0.5)
                NtH = Kei
                HabaB = Int((Kei * 1.6) + 0.5)
        End Select
    End Sub

    ''' <summary>
    ''' Finds a base-plate section for Fugo at level Kai, preferring the CBP list over BPL. Both
    ''' shared settings are reset first, so only the one that matched holds data. StaFile names the
    ''' list the returned index belongs to, StaFileCBP or StaFileBPL. A Kai outside 1..JobData.Nspz,
    ''' or no match, returns 0 and leaves StaFile as passed in.
    ''' </summary>
    Public Shared Function SetBPLstaData(Kai As Integer, Fugo As String, ByRef StaFile As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.BasePlateSettings = New FileFormat.BPLSTAxStructure
        FileFormat.ColumnBasePlateSettings = New FileFormat.CBPSTAxStructure

        If 0 < Kai And Kai <= JobData.Nspz Then

            If JobData.CBPSTA Is Nothing = False Then

                For i As Integer = 1 To UBound(JobData.CBPSTA)
                    If JobData.CBPSTA(i).ActiveFlag = 0 Then
                        ' Base-plate records carry one level, so Kai must equal the record's Kai
                        ' exactly; the level test comes before the Fugo comparison.
                        If JobData.CBPSTA(i).Kai = Kai Then
                            If SCLib4.RemoveSpaces(JobData.CBPSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                                RetIdx = i
                                StaFile = StaFileCBP
                                FileFormat.ColumnBasePlateSettings = SetCBPsta(JobData.CBPSTA(i))

                                ' A CBP hit jumps past the BPL search, so a BPL record with the
                                ' same Fugo and Kai cannot override it.
                                GoTo ExitLine

                            End If
                        End If
                    End If
                Next i
            End If

            ' The BPL list is searched only when the CBP list held no match or was Nothing.
            If JobData.BPLSTA Is Nothing = False Then

                For i As Integer = 1 To UBound(JobData.BPLSTA)
                    If JobData.BPLSTA(i).ActiveFlag = 0 Then
                        If JobData.BPLSTA(i).Kai = Kai Then
                            If SCLib4.RemoveSpaces(JobData.BPLSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                                RetIdx = i
                                StaFile = StaFileBPL
                                FileFormat.BasePlateSettings = SetBPLsta(JobData.BPLSTA(i))
                                Exit For

                            End If
                        End If
                    End If
                Next i

            End If

        End If

ExitLine:
        Return RetIdx
    End Function

    ''' <summary>
    ''' A Nothing input gives an empty BPLSTAxStructure. Otherwise the listed plate and anchor
    ''' fields are copied into a new record.
    ''' </summary>
    Public Shared Function SetBPLsta(BPL As FileFormat.BPLSTAxStructure) As FileFormat.BPLSTAxStructure
        Dim RetSta As FileFormat.BPLSTAxStructure = New FileFormat.BPLSTAxStructure
        If BPL Is Nothing = True Then
            Return RetSta
        End If

        RetSta = New FileFormat.BPLSTAxStructure With {
                            .Kai = BPL.Kai,
                            .Fugo = BPL.Fugo,
                            .Pat = BPL.Pat,
                            .Type = BPL.Type,
                            .TT = BPL.TT,
                            .MM = BPL.MM,
                            .LV = BPL.LV,
                            .ANKDD = BPL.ANKDD,
                            .ANKMM = BPL.ANKMM,
                            .ANKLL = BPL.ANKLL,
                            .ANKE1 = BPL.ANKE1,
                            .ANKE2 = BPL.ANKE2,
                            .ANKN1 = BPL.ANKN1,
                            .ANKN2 = BPL.ANKN2,
                            .ANKL1 = BPL.ANKL1,
                            .ANKL2 = BPL.ANKL2,
                            .ANKSB = BPL.ANKSB,
                            .ActiveFlag = BPL.ActiveFlag}

        Return RetSta

    End Function

    ''' <summary>
    ''' A Nothing input gives an empty CBPSTAxStructure. Otherwise the scalar fields plus new Plate
    ''' and Bolt records are copied field by field.
    ''' </summary>
    Public Shared Function SetCBPsta(CBP As FileFormat.CBPSTAxStructure) As FileFormat.CBPSTAxStructure
        Dim RetSta As FileFormat.CBPSTAxStructure = New FileFormat.CBPSTAxStructure
        If CBP Is Nothing = True Then
            Return RetSta
        End If

        RetSta = New FileFormat.CBPSTAxStructure With {
                                .Kai = CBP.Kai,
                                .Fugo = CBP.Fugo,
                                .ProductName = CBP.ProductName,
                                .ModelName = CBP.ModelName,
                                .LV = CBP.LV,
                                .Plate = New FileFormat.CBPSTAxStructure.CBPSTAxPLATE With {
                                    .Type = CBP.Plate.Type,
                                    .Bx = CBP.Plate.Bx,
                                    .By = CBP.Plate.By,
                                    .TT = CBP.Plate.TT,
                                    .dx = CBP.Plate.dx,
                                    .dy = CBP.Plate.dy,
                                    .ex = CBP.Plate.ex,
                                    .ey = CBP.Plate.ey,
                                    .MM = CBP.Plate.MM},
                                .Bolt = New FileFormat.CBPSTAxStructure.CBPSTAxBOLT With {
                                    .ex1 = CBP.Bolt.ex1,
                                    .ex2 = CBP.Bolt.ex2,
                                    .ex3 = CBP.Bolt.ex3,
                                    .ey1 = CBP.Bolt.ey1,
                                    .ey2 = CBP.Bolt.ey2,
                                    .ey3 = CBP.Bolt.ey3,
                                    .AB = CBP.Bolt.AB,
                                    .LL = CBP.Bolt.LL,
                                    .LT = CBP.Bolt.LT,
                                    .MM = CBP.Bolt.MM},
                                .ActiveFlag = CBP.ActiveFlag}

        Return RetSta
    End Function

    ''' <summary>
    ''' Chooses the section lists from the placement. When DeLengRC and DeLengS are both 0 it
    ''' searches FGG and then GGG; otherwise CFG and then CGG. The second list is tried only when
    ''' the first found nothing. STA names the list the returned index belongs to, and the copy goes
    ''' to FileFormat.GirderGroupSettings. Kai must lie from 1 to JobData.Nspz + 1.
    ''' </summary>
    Public Shared Function SetGGGstaData(GGH As FileFormat.GGGHAIxStructure, Kai As Integer, Fugo As String, ByRef STA As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.GirderGroupSettings = New FileFormat.GGGSTAxStructure

        If 0 < Kai And Kai <= (JobData.Nspz + 1) Then

            ' A non-zero DeLengRC or DeLengS sends the lookup to the CFG and CGG lists instead.
            ' Only GGH's two fields decide the choice; Fugo is not consulted for it.
            If GGH.DeLengRC = 0 And GGH.DeLengS = 0 Then

                '鋼小梁
                If JobData.FGGSTA Is Nothing = False Then
                    For i As Integer = 1 To UBound(JobData.FGGSTA)
                        If JobData.FGGSTA(i).ActiveFlag = 0 Then
                            If SCLib4.RemoveSpaces(JobData.FGGSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                                STA = StaFileFGG

                                RetIdx = i
                                FileFormat.GirderGroupSettings = SetGGGsta(JobData.FGGSTA(i))

                                Exit For
                            End If
                        End If
                    Next i
                End If

                'ＲＣ小梁
                If RetIdx = 0 AndAlso JobData.GGGSTA Is Nothing = False Then
                    For i As Integer = 1 To UBound(JobData.GGGSTA)
                        If JobData.GGGSTA(i).ActiveFlag = 0 Then
                            If SCLib4.RemoveSpaces(JobData.GGGSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                                ' Only the RC lists carry a level range,
                                ' BlockNumber..SegmentNumber inclusive. Example: a GGG record with
                                ' BlockNumber 2 and SegmentNumber 4 serves Kai 2, 3 and 4. The
                                ' steel lists FGG and CFG ignore Kai.
                                If JobData.GGGSTA(i).BlockNumber <= Kai And Kai <= JobData.GGGSTA(i).SegmentNumber Then
                                    STA = StaFileGGG

                                    RetIdx = i
                                    FileFormat.GirderGroupSettings = SetGGGsta(JobData.GGGSTA(i))

                                    Exit For
                                End If
                            End If
                        End If
                    Next i
                End If

            Else

                '軸組鋼小梁
                If JobData.CFGSTA Is Nothing = False Then
                    For i As Integer = 1 To UBound(JobData.CFGSTA)
                        If JobData.CFGSTA(i).ActiveFlag = 0 Then
                            If SCLib4.RemoveSpaces(JobData.CFGSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                                STA = StaFileCFG

                                RetIdx = i
                                FileFormat.GirderGroupSettings = SetGGGsta(JobData.CFGSTA(i))

                                Exit For
                            End If
                        End If
                    Next i
                End If

                '軸組ＲＣ小梁
                If RetIdx = 0 AndAlso JobData.CGGSTA Is Nothing = False Then
                    For i As Integer = 1 To UBound(JobData.CGGSTA)
                        If JobData.CGGSTA(i).ActiveFlag = 0 Then
                            If SCLib4.RemoveSpaces(JobData.CGGSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                                If JobData.CGGSTA(i).BlockNumber <= Kai And Kai <= JobData.CGGSTA(i).SegmentNumber Then
                                    STA = StaFileCGG

                                    RetIdx = i
                                    FileFormat.GirderGroupSettings = SetGGGsta(JobData.CGGSTA(i))

                                    Exit For
                                End If
                            End If
                        End If
                    Next i
                End If

            End If

        End If

        Return RetIdx
    End Function

    ''' <summary>
    ''' Array overload with the same list choice and order. It takes the four lists as arguments and
    ''' skips the Kai check against JobData.Nspz.
    ''' </summary>
    Public Shared Function SetGGGstaData(GGHOne As FileFormat.GGGHAIxStructure, Kai As Integer, Fugo As String, ByRef STA As String,
                                         StaFGG() As FileFormat.GGGSTAxStructure, StaCFG() As FileFormat.GGGSTAxStructure,
                                         StaGGG() As FileFormat.GGGSTAxStructure, StaCGG() As FileFormat.GGGSTAxStructure) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.GirderGroupSettings = New FileFormat.GGGSTAxStructure

        If GGHOne.DeLengRC = 0 And GGHOne.DeLengS = 0 Then

            '鋼小梁
            If StaFGG Is Nothing = False Then

                For i As Integer = 1 To UBound(StaFGG)
                    If StaFGG(i).ActiveFlag = 0 Then
                        If SCLib4.RemoveSpaces(StaFGG(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                            STA = StaFileFGG

                            RetIdx = i
                            FileFormat.GirderGroupSettings = SetGGGsta(StaFGG(i))

                            Exit For
                        End If
                    End If
                Next i
            End If

            'ＲＣ小梁
            If RetIdx = 0 AndAlso StaGGG Is Nothing = False Then

                For i As Integer = 1 To UBound(StaGGG)
                    If StaGGG(i).ActiveFlag = 0 Then
                        If SCLib4.RemoveSpaces(StaGGG(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                            If StaGGG(i).BlockNumber <= Kai And Kai <= StaGGG(i).SegmentNumber Then
                                STA = StaFileGGG

                                RetIdx = i
                                FileFormat.GirderGroupSettings = SetGGGsta(StaGGG(i))

                                Exit For
                            End If
                        End If
                    End If
                Next i


            End If

        Else

            '軸組鋼小梁
            If StaCFG Is Nothing = False Then

                For i As Integer = 1 To UBound(StaCFG)
                    If StaCFG(i).ActiveFlag = 0 Then
                        If SCLib4.RemoveSpaces(StaCFG(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                            STA = StaFileCFG

                            RetIdx = i
                            FileFormat.GirderGroupSettings = SetGGGsta(StaCFG(i))

                            Exit For
                        End If
                    End If
                Next i
            End If

            '軸組ＲＣ小梁
            If RetIdx = 0 AndAlso StaCGG Is Nothing = False Then
                For i As Integer = 1 To UBound(StaCGG)
                    If StaCGG(i).ActiveFlag = 0 Then
                        If SCLib4.RemoveSpaces(StaCGG(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                            If StaCGG(i).BlockNumber <= Kai And Kai <= StaCGG(i).SegmentNumber Then
                                STA = StaFileCGG

                                RetIdx = i
                                FileFormat.GirderGroupSettings = SetGGGsta(StaCGG(i))

                                Exit For
                            End If
                        End If
                    End If
                Next i
            End If

        End If

        Return RetIdx
    End Function

    ''' <summary>
    ''' Nothing gives Nothing. Otherwise a new GGGSTAxStructure is filled field by field with new
    ''' bar, stirrup, shape and bracing records. It copies JointGroupMark and JointBoltMark but not
    ''' SRot; SetBBBsta does the reverse, so the same record copied by the two methods differs in
    ''' those fields.
    ''' </summary>
    Public Shared Function SetGGGsta(GGsta As FileFormat.GGGSTAxStructure) As FileFormat.GGGSTAxStructure
        Dim RetSta As FileFormat.GGGSTAxStructure

        If GGsta Is Nothing = True Then
            Return GGsta
        End If

        RetSta = New FileFormat.GGGSTAxStructure With {
            .BlockNumber = GGsta.BlockNumber,
            .SegmentNumber = GGsta.SegmentNumber,
            .Fugo = GGsta.Fugo,
            .KIND = GGsta.KIND,
            .StageNumber = GGsta.StageNumber,
            .TypeRC = GGsta.TypeRC,
            .LeftBottomWidth = GGsta.LeftBottomWidth,
            .LeftDeckDepth = GGsta.LeftDeckDepth,
            .CenterBottomWidth = GGsta.CenterBottomWidth,
            .CenterDeckDepth = GGsta.CenterDeckDepth,
            .RightBottomWidth = GGsta.RightBottomWidth,
            .RightDeckDepth = GGsta.RightDeckDepth,
            .LeftLengthRc = GGsta.LeftLengthRc,
            .RightLengthRc = GGsta.RightLengthRc,
            .LTEK = New FileFormat.GGGSTAxStructure.RGGSTAxMAINTEK With {
                .FKEI = GGsta.LTEK.FKEI,
                .HKEI = GGsta.LTEK.HKEI,
                .u1futo = GGsta.LTEK.u1futo,
                .u1hoso = GGsta.LTEK.u1hoso,
                .u2futo = GGsta.LTEK.u2futo,
                .u2hoso = GGsta.LTEK.u2hoso,
                .u3futo = GGsta.LTEK.u3futo,
                .u3hoso = GGsta.LTEK.u3hoso,
                .d1futo = GGsta.LTEK.d1futo,
                .d1hoso = GGsta.LTEK.d1hoso,
                .d2futo = GGsta.LTEK.d2futo,
                .d2hoso = GGsta.LTEK.d2hoso,
                .d3futo = GGsta.LTEK.d3futo,
                .d3hoso = GGsta.LTEK.d3hoso},
            .CTEK = New FileFormat.GGGSTAxStructure.RGGSTAxMAINTEK With {
                .FKEI = GGsta.CTEK.FKEI,
                .HKEI = GGsta.CTEK.HKEI,
                .u1futo = GGsta.CTEK.u1futo,
                .u1hoso = GGsta.CTEK.u1hoso,
                .u2futo = GGsta.CTEK.u2futo,
                .u2hoso = GGsta.CTEK.u2hoso,
                .u3futo = GGsta.CTEK.u3futo,
                .u3hoso = GGsta.CTEK.u3hoso,
                .d1futo = GGsta.CTEK.d1futo,
                .d1hoso = GGsta.CTEK.d1hoso,
                .d2futo = GGsta.CTEK.d2futo,
                .d2hoso = GGsta.CTEK.d2hoso,
                .d3futo = GGsta.CTEK.d3futo,
                .d3hoso = GGsta.CTEK.d3hoso},
            .RTEK = New FileFormat.GGGSTAxStructure.RGGSTAxMAINTEK With {
                .FKEI = GGsta.RTEK.FKEI,
                .HKEI = GGsta.RTEK.HKEI,
                .u1futo = GGsta.RTEK.u1futo,
                .u1hoso = GGsta.RTEK.u1hoso,
                .u2futo = GGsta.RTEK.u2futo,
                .u2hoso = GGsta.RTEK.u2hoso,
                .u3futo = GGsta.RTEK.u3futo,
                .u3hoso = GGsta.RTEK.u3hoso,
                .d1futo = GGsta.RTEK.d1futo,
                .d1hoso = GGsta.RTEK.d1hoso,
                .d2futo = GGsta.RTEK.d2futo,
                .d2hoso = GGsta.RTEK.d2hoso,
                .d3futo = GGsta.RTEK.d3futo,
                .d3hoso = GGsta.RTEK.d3hoso},
            .LeftStiffener = New FileFormat.GGGSTAxStructure.GirderStirrupSet With {
                .KEI = GGsta.LeftStiffener.KEI,
                .NUM = GGsta.LeftStiffener.NUM,
                .TYPS = GGsta.LeftStiffener.TYPS,
                .PIT = GGsta.LeftStiffener.PIT},
            .CSTP = New FileFormat.GGGSTAxStructure.GirderStirrupSet With {
                .KEI = GGsta.CSTP.KEI,
                .NUM = GGsta.CSTP.NUM,
                .TYPS = GGsta.CSTP.TYPS,
                .PIT = GGsta.CSTP.PIT},
            .RightStiffener = New FileFormat.GGGSTAxStructure.GirderStirrupSet With {
                .KEI = GGsta.RightStiffener.KEI,
                .NUM = GGsta.RightStiffener.NUM,
                .TYPS = GGsta.RightStiffener.TYPS,
                .PIT = GGsta.RightStiffener.PIT},
            .StiffenerCount = GGsta.StiffenerCount,
            .HARD = GGsta.HARD,
            .HARK = GGsta.HARK,
            .SCUTOFF = GGsta.SCUTOFF,
            .ECUTOFF = GGsta.ECUTOFF,
            .TypeS = GGsta.TypeS,
            .LShape = New FileFormat.GGGSTAxStructure.SGGSTAxSHAPE With {
                .KEI = GGsta.LShape.KEI,
                .HH = GGsta.LShape.HH,
                .BB = GGsta.LShape.BB,
                .TW = GGsta.LShape.TW,
                .TF = GGsta.LShape.TF,
                .RR = GGsta.LShape.RR,
                .MM = GGsta.LShape.MM},
            .CShape = New FileFormat.GGGSTAxStructure.SGGSTAxSHAPE With {
                .KEI = GGsta.CShape.KEI,
                .HH = GGsta.CShape.HH,
                .BB = GGsta.CShape.BB,
                .TW = GGsta.CShape.TW,
                .TF = GGsta.CShape.TF,
                .RR = GGsta.CShape.RR,
                .MM = GGsta.CShape.MM},
            .RShape = New FileFormat.GGGSTAxStructure.SGGSTAxSHAPE With {
                .KEI = GGsta.RShape.KEI,
                .HH = GGsta.RShape.HH,
                .BB = GGsta.RShape.BB,
                .TW = GGsta.RShape.TW,
                .TF = GGsta.RShape.TF,
                .RR = GGsta.RShape.RR,
                .MM = GGsta.RShape.MM},
            .LeftLengthS = GGsta.LeftLengthS,
            .RightLengthS = GGsta.RightLengthS,
            .LeftBracing = New FileFormat.GGGSTAxStructure.SGGSTAxKABURI With {
                .e1 = GGsta.LeftBracing.e1,
                .[e2] = GGsta.LeftBracing.[e2]},
            .CenterBracing = New FileFormat.GGGSTAxStructure.SGGSTAxKABURI With {
                .e1 = GGsta.CenterBracing.e1,
                .[e2] = GGsta.CenterBracing.[e2]},
            .RightBracing = New FileFormat.GGGSTAxStructure.SGGSTAxKABURI With {
                .e1 = GGsta.RightBracing.e1,
                .[e2] = GGsta.RightBracing.[e2]},
            .ActiveFlag = GGsta.ActiveFlag,
            .JointGroupMark = GGsta.JointGroupMark,
            .JointBoltMark = GGsta.JointBoltMark
        }

        Return RetSta
    End Function

    ''' <summary>
    ''' 継手位置を求める
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function SetGJJpos() As Integer
        '接合部_データ	不明な場合は、デフォルトとして	1(大梁幅に対する最大ボルト本数)とする。
        Dim Rval As Integer = 1
        ' JTBoltSG.Dtype is used when JTBoltSG exists; otherwise the default of 1 stands, whereas
        ' SetCJJpos falls back to 0 for columns.
        If JobData.JTBoltSG Is Nothing = False Then
            Rval = JobData.JTBoltSG.Dtype
        End If
        Return Rval
    End Function

    ''' <summary>
    ''' Finds the first active GJJ joint whose shape matches a part of the girder section already in
    ''' GirderGroupSettings, so SetGGGstaData or SetBBBstaData must run first. Pos 1 compares
    ''' CShape; otherwise LR 1 compares LShape and any other LR compares RShape. Names are compared
    ''' after space removal, and sizes and Count against MM by exact equality. The copy goes to
    ''' FileFormat.GirderJointJ.
    ''' </summary>
    Public Shared Function SetGJJstaData(Pos As Integer, LR As Integer) As Integer
        'GJJSTAxStructure Class
        Dim RetIdx As Integer = 0
        FileFormat.GirderJointJ = New FileFormat.GJJSTAxStructure

        If JobData.GJJSTA Is Nothing = False Then
            For i As Integer = 1 To UBound(JobData.GJJSTA)
                If JobData.GJJSTA(i).ActiveFlag = 0 Then

                    ' Only the centre shape is used for Pos 1; LR has no effect in that case.
                    If Pos = 1 Then
                        If SCLib4.RemoveSpaces(JobData.GJJSTA(i).Shape.SectionName) <> SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CShape.KEI) OrElse
                               JobData.GJJSTA(i).Shape.Height <> FileFormat.GirderGroupSettings.CShape.HH OrElse
                               JobData.GJJSTA(i).Shape.Width <> FileFormat.GirderGroupSettings.CShape.BB OrElse
                               JobData.GJJSTA(i).Shape.WebThickness <> FileFormat.GirderGroupSettings.CShape.TW OrElse
                               JobData.GJJSTA(i).Shape.FlangeThickness <> FileFormat.GirderGroupSettings.CShape.TF Then
                            Continue For
                        End If

                        If JobData.GJJSTA(i).Shape.Count <> FileFormat.GirderGroupSettings.CShape.MM Then
                            Continue For
                        End If

                    Else
                        If LR = 1 Then
                            If SCLib4.RemoveSpaces(JobData.GJJSTA(i).Shape.SectionName) <> SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.LShape.KEI) OrElse
                               JobData.GJJSTA(i).Shape.Height <> FileFormat.GirderGroupSettings.LShape.HH OrElse
                               JobData.GJJSTA(i).Shape.Width <> FileFormat.GirderGroupSettings.LShape.BB OrElse
                               JobData.GJJSTA(i).Shape.WebThickness <> FileFormat.GirderGroupSettings.LShape.TW OrElse
                               JobData.GJJSTA(i).Shape.FlangeThickness <> FileFormat.GirderGroupSettings.LShape.TF Then
                                Continue For
                            End If
                            If JobData.GJJSTA(i).Shape.Count <> FileFormat.GirderGroupSettings.LShape.MM Then
                                Continue For
                            End If


                        Else
                            ' The right-end test folds Count into a single condition, while the
                            ' other two branches test it separately; the outcome is the same.
                            If SCLib4.RemoveSpaces(JobData.GJJSTA(i).Shape.SectionName) <> SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.RShape.KEI) OrElse
                           JobData.GJJSTA(i).Shape.Height <> FileFormat.GirderGroupSettings.RShape.HH OrElse
                           JobData.GJJSTA(i).Shape.Width <> FileFormat.GirderGroupSettings.RShape.BB OrElse
                           JobData.GJJSTA(i).Shape.WebThickness <> FileFormat.GirderGroupSettings.RShape.TW OrElse
                           JobData.GJJSTA(i).Shape.FlangeThickness <> FileFormat.GirderGroupSettings.RShape.TF OrElse
                               JobData.GJJSTA(i).Shape.Count <> FileFormat.GirderGroupSettings.RShape.MM Then
                                Continue For
                            End If

                        End If

                    End If

                    RetIdx = i
                    FileFormat.GirderJointJ = SetGJJsta(JobData.GJJSTA(RetIdx))

                    Exit For
                End If
            Next i

        End If

        Return RetIdx

    End Function

    ''' <summary>
    ''' Field-by-field copy into new Shape and JOIN records. There is no Nothing check, so GJsta
    ''' must not be Nothing.
    ''' </summary>
    Public Shared Function SetGJJsta(GJsta As FileFormat.GJJSTAxStructure) As FileFormat.GJJSTAxStructure
        Dim RetSta As FileFormat.GJJSTAxStructure = New FileFormat.GJJSTAxStructure With {
                                .Fugo = GJsta.Fugo,
                                .Shape = New FileFormat.GJJSTAxStructure.ShapexStructure With {
                                    .SectionName = GJsta.Shape.SectionName,
                                    .Height = GJsta.Shape.Height,
                                    .Width = GJsta.Shape.Width,
                                    .WebThickness = GJsta.Shape.WebThickness,
                                    .FlangeThickness = GJsta.Shape.FlangeThickness,
                                    .Count = GJsta.Shape.Count},
                                .JOIN = New FileFormat.GJJSTAxStructure.JOINxStructure With {
                                    .FlangeBoltRows = GJsta.JOIN.FlangeBoltRows,
                                    .FlangeBoltCount = GJsta.JOIN.FlangeBoltCount,
                                    .FlangeBoltSection = GJsta.JOIN.FlangeBoltSection,
                                    .FlangeThickness1 = GJsta.JOIN.FlangeThickness1,
                                    .FlangeThickness2 = GJsta.JOIN.FlangeThickness2,
                                    .FlangePlateCount = GJsta.JOIN.FlangePlateCount,
                                    .FlangePlatePitch = GJsta.JOIN.FlangePlatePitch,
                                    .FlangePlateEdge = GJsta.JOIN.FlangePlateEdge,
                                    .FlangePlateEdgeSpacing = GJsta.JOIN.FlangePlateEdgeSpacing,
                                    .FlangeGussetCount = GJsta.JOIN.FlangeGussetCount,
                                    .FlangeGussetPitch = GJsta.JOIN.FlangeGussetPitch,
                                    .FlangeGussetEdge = GJsta.JOIN.FlangeGussetEdge,
                                    .FlangeGussetEdgeSpacing = GJsta.JOIN.FlangeGussetEdgeSpacing,
                                    .FlangeBoltHeight = GJsta.JOIN.FlangeBoltHeight,
                                    .WebBoltRows = GJsta.JOIN.WebBoltRows,
                                    .WebBoltCount = GJsta.JOIN.WebBoltCount,
                                    .WebBoltSection = GJsta.JOIN.WebBoltSection,
                                    .WebPitch = GJsta.JOIN.WebPitch,
                                    .WebThickness = GJsta.JOIN.WebThickness,
                                    .WebPN = GJsta.JOIN.WebPN,
                                    .WebPP = GJsta.JOIN.WebPP,
                                    .WebPE = GJsta.JOIN.WebPE,
                                    .WebPES = GJsta.JOIN.WebPES,
                                    .WebGN = GJsta.JOIN.WebGN,
                                    .WebGP = GJsta.JOIN.WebGP,
                                    .WebGE = GJsta.JOIN.WebGE,
                                    .WebGES = GJsta.JOIN.WebGES,
                                    .WebBH = GJsta.JOIN.WebBH},
                                .ActiveFlag = GJsta.ActiveFlag}

        Return RetSta
    End Function

    ''' <summary>
    ''' 継手データを設定する
    ''' </summary>
    ''' <param name="GGS">GGS:小梁断面データ</param>
    ''' <param name="GJJ">GJJ:小梁継手データ</param>
    ''' <param name="TP">TP:梁位置(0=上端 1=下端 2=ウェブ)</param>
    ''' <param name="NN">NN:梁ボルト発生数(繰り出し分)</param>
    ''' <param name="BN">BN:梁ボルト発生数</param>
    ''' <param name="BKEI">BKEI:梁ボルト直径</param>
    ''' <param name="BH">BH:梁ボルトハバB(セットボルト出力時の隣りの材とのクリアランス)</param>
    ''' <param name="BL">BL:ボルト挿入ロスL(デフォルトは、梁幅＋繰り出し長)</param>
    ''' <param name="TT">TT:梁繰り出し長</param>
    ''' <param name="Pn">Pn:プレート枚数</param>
    ''' <param name="Pp">Pp:プレートピッチP</param>
    ''' <param name="Pe">Pe:プレート端距離e</param>
    ''' <param name="Pes">Pes:プレート端距離e*</param>
    ''' <param name="Gn">Gn:ゲージ列数</param>
    ''' <param name="Gp">Gp:ゲージピッチg</param>
    ''' <param name="Ge">Ge:ゲージ端距離ey</param>
    ''' <param name="Ges">Ges:ゲージ端距離ey*</param>
    ''' <remarks>引数をByRef属性にする方法で、結果を返す</remarks>
    Public Shared Sub SetJointData(GGS As FileFormat.GGGSTAxStructure, GJJ As FileFormat.GJJSTAxStructure, TP As Integer, ByRef NN As Integer,
                     ByRef BN As Integer, ByRef BKEI As Double, ByRef BH As Double, ByRef BL As Double,
                     ByRef TT As Double, ByRef Pn As Integer, ByRef Pp As Double, ByRef Pe As Double,
                     ByRef Pes As Double, ByRef Gn As Integer, ByRef Gp As Double, ByRef Ge As Double,
                     ByRef Ges As Double)

        ' Girder counterpart of the column SetJointData. Values come from the GJJ joint and the
        ' centre shape GGS.CShape passed in, not from the shared FileFormat fields. TP 0 and 1 are
        ' flange joints and TP 2 is the web; any other TP leaves every output except TT and BN
        ' unchanged.
        TT = 0
        Select Case TP
            Case 0, 1
                NN = GJJ.JOIN.FlangeBoltRows
                BN = GJJ.JOIN.FlangeBoltCount
                ' Same diameter parsing as the column version, Val of the text after the first
                ' character, but without removing spaces first.
                BKEI = Val(Mid(GJJ.JOIN.FlangeBoltSection, 2))
                If TP = 0 Then
                    TT = GJJ.JOIN.FlangeThickness1
                End If
                If TP = 1 Then
                    TT = GJJ.JOIN.FlangeThickness2
                End If
                Pn = GJJ.JOIN.FlangePlateCount
                Pp = GJJ.JOIN.FlangePlatePitch
                Pe = GJJ.JOIN.FlangePlateEdge
                Pes = GJJ.JOIN.FlangePlateEdgeSpacing
                Gn = GJJ.JOIN.FlangeGussetCount
                Gp = GJJ.JOIN.FlangeGussetPitch
                Ge = GJJ.JOIN.FlangeGussetEdge
                Ges = GJJ.JOIN.FlangeGussetEdgeSpacing
                BH = GJJ.JOIN.FlangeBoltHeight
                ' Flange bolt length is FlangeThickness1 + CShape.TF + FlangeThickness2. Example:
                ' 9 + 16 + 9 gives 34.
                BL = GJJ.JOIN.FlangeThickness1 + GGS.CShape.TF + GJJ.JOIN.FlangeThickness2
            Case 2
                NN = GJJ.JOIN.WebBoltRows
                BN = GJJ.JOIN.WebBoltCount
                BKEI = Val(Mid(GJJ.JOIN.WebBoltSection, 2))
                TT = GJJ.JOIN.WebThickness
                Pn = GJJ.JOIN.WebPN
                Pp = GJJ.JOIN.WebPP
                Pe = GJJ.JOIN.WebPE
                ' For the web, the centre flange thickness is subtracted from WebPES into Pes,
                ' while Ges is taken as stored. BL is TT + TW + TT. Example: WebPES 60 with TF 16
                ' gives Pes 44.
                Pes = GJJ.JOIN.WebPES - GGS.CShape.TF
                Gn = GJJ.JOIN.WebGN
                Gp = GJJ.JOIN.WebGP
                Ge = GJJ.JOIN.WebGE
                Ges = GJJ.JOIN.WebGES
                BH = GJJ.JOIN.WebBH
                BL = TT + GGS.CShape.TW + TT
        End Select

        ' The count rule here differs from the column version: a = Pn + 1 is doubled only when NN
        ' is not 9, for every TP, and b = Gn + 1 doubles for TP 0. Example: Pn 2, Gn 2, TP 0 and
        ' NN 2 give a 6, b 6, BN 36. With NN 9, a stays 3 and BN is 18.
        Dim a, b As Integer
        a = Pn + 1
        If NN <> 9 Then
            a = a * 2
        End If

        b = Gn + 1
        If TP = 0 Then
            b = b * 2
        End If

        BN = a * b

    End Sub

    ''' <summary>
    ''' Searches the four girder lists in the order FBB, BBB, CFB, CBB and stops at the first hit.
    ''' STA names the list, and the copy goes to FileFormat.GirderGroupSettings. The BBB list is
    ''' matched on Fugo alone, without the ActiveFlag test the other three apply, and no list
    ''' filters on level.
    ''' </summary>
    Public Shared Function SetBBBstaData(Fugo As String, ByRef STA As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.GirderGroupSettings = New FileFormat.GGGSTAxStructure

        '鋼大梁
        If JobData.FBBSTA Is Nothing = False Then
            For i As Integer = 1 To UBound(JobData.FBBSTA)
                If JobData.FBBSTA(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(JobData.FBBSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        STA = StaFileFBB

                        RetIdx = i
                        FileFormat.GirderGroupSettings = SetBBBsta(JobData.FBBSTA(i))

                        Exit For
                    End If
                End If
            Next i
        End If

        'ＲＣ大梁
        If RetIdx = 0 AndAlso JobData.BBBSTA Is Nothing = False Then
            ' BBB records are accepted whatever their ActiveFlag; only the space-stripped Fugo
            ' decides.
            For i As Integer = 1 To UBound(JobData.BBBSTA)
                If SCLib4.RemoveSpaces(JobData.BBBSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                    STA = StaFileBBB

                    RetIdx = i
                    FileFormat.GirderGroupSettings = SetBBBsta(JobData.BBBSTA(i))

                    Exit For
                End If
            Next i
        End If

        '軸組鋼大梁
        If RetIdx = 0 AndAlso JobData.CFBSTA Is Nothing = False Then
            For i As Integer = 1 To UBound(JobData.CFBSTA)
                If JobData.CFBSTA(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(JobData.CFBSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        STA = StaFileCFB

                        RetIdx = i
                        FileFormat.GirderGroupSettings = SetBBBsta(JobData.CFBSTA(i))

                        Exit For
                    End If
                End If
            Next i
        End If

        '軸組ＲＣ大梁
        If RetIdx = 0 AndAlso JobData.CBBSTA Is Nothing = False Then
            For i As Integer = 1 To UBound(JobData.CBBSTA)
                If JobData.CBBSTA(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(JobData.CBBSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        STA = StaFileCBB

                        RetIdx = i
                        FileFormat.GirderGroupSettings = SetBBBsta(JobData.CBBSTA(i))

                        Exit For
                    End If
                End If
            Next i
        End If


        Return RetIdx
    End Function

    ''' <summary>
    ''' Same order and rules as the JobData overload, applied to caller-supplied lists. The returned
    ''' index refers to whichever argument STA names.
    ''' </summary>
    Public Shared Function SetBBBstaData(Fugo As String, ByRef STA As String,
                                         StaFBB() As FileFormat.GGGSTAxStructure, StaCFB() As FileFormat.GGGSTAxStructure,
                                         StaBBB() As FileFormat.GGGSTAxStructure, StaCBB() As FileFormat.GGGSTAxStructure) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.GirderGroupSettings = New FileFormat.GGGSTAxStructure

        '鋼大梁
        If StaFBB Is Nothing = False Then
            For i As Integer = 1 To UBound(StaFBB)
                If StaFBB(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(StaFBB(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        STA = StaFileFBB

                        RetIdx = i
                        FileFormat.GirderGroupSettings = SetBBBsta(StaFBB(i))

                        Exit For
                    End If
                End If
            Next i
        End If

        'ＲＣ大梁
        If RetIdx = 0 AndAlso StaBBB Is Nothing = False Then
            For i As Integer = 1 To UBound(StaBBB)
                If SCLib4.RemoveSpaces(StaBBB(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                    STA = StaFileBBB

                    RetIdx = i
                    FileFormat.GirderGroupSettings = SetBBBsta(StaBBB(i))

                    Exit For
                End If
            Next i
        End If

        '軸組鋼大梁
        If RetIdx = 0 AndAlso StaCFB Is Nothing = False Then
            For i As Integer = 1 To UBound(StaCFB)
                If StaCFB(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(StaCFB(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        STA = StaFileCFB

                        RetIdx = i
                        FileFormat.GirderGroupSettings = SetBBBsta(StaCFB(i))

                        Exit For
                    End If
                End If
            Next i
        End If

        '軸組ＲＣ大梁
        If RetIdx = 0 AndAlso StaCBB Is Nothing = False Then
            For i As Integer = 1 To UBound(StaCBB)
                If StaCBB(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(StaCBB(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        STA = StaFileCBB

                        RetIdx = i
                        FileFormat.GirderGroupSettings = SetBBBsta(StaCBB(i))

                        Exit For
                    End If
                End If
            Next i
        End If


        Return RetIdx
    End Function

    ''' <summary>
    ''' Copy for girder sections, with the same field list as SetGGGsta except that SRot is copied
    ''' and JointGroupMark and JointBoltMark are not. There is no Nothing check.
    ''' </summary>
    Public Shared Function SetBBBsta(BBsta As FileFormat.GGGSTAxStructure) As FileFormat.GGGSTAxStructure
        Dim RetSta As FileFormat.GGGSTAxStructure = New FileFormat.GGGSTAxStructure With {
            .BlockNumber = BBsta.BlockNumber,
            .SegmentNumber = BBsta.SegmentNumber,
            .Fugo = BBsta.Fugo,
            .KIND = BBsta.KIND,
            .StageNumber = BBsta.StageNumber,
            .TypeRC = BBsta.TypeRC,
            .LeftBottomWidth = BBsta.LeftBottomWidth,
            .LeftDeckDepth = BBsta.LeftDeckDepth,
            .CenterBottomWidth = BBsta.CenterBottomWidth,
            .CenterDeckDepth = BBsta.CenterDeckDepth,
            .RightBottomWidth = BBsta.RightBottomWidth,
            .RightDeckDepth = BBsta.RightDeckDepth,
            .LeftLengthRc = BBsta.LeftLengthRc,
            .RightLengthRc = BBsta.RightLengthRc,
            .LTEK = New FileFormat.GGGSTAxStructure.RGGSTAxMAINTEK With {
                .FKEI = BBsta.LTEK.FKEI,
                .HKEI = BBsta.LTEK.HKEI,
                .u1futo = BBsta.LTEK.u1futo,
                .u1hoso = BBsta.LTEK.u1hoso,
                .u2futo = BBsta.LTEK.u2futo,
                .u2hoso = BBsta.LTEK.u2hoso,
                .u3futo = BBsta.LTEK.u3futo,
                .u3hoso = BBsta.LTEK.u3hoso,
                .d1futo = BBsta.LTEK.d1futo,
                .d1hoso = BBsta.LTEK.d1hoso,
                .d2futo = BBsta.LTEK.d2futo,
                .d2hoso = BBsta.LTEK.d2hoso,
                .d3futo = BBsta.LTEK.d3futo,
                .d3hoso = BBsta.LTEK.d3hoso},
            .CTEK = New FileFormat.GGGSTAxStructure.RGGSTAxMAINTEK With {
                .FKEI = BBsta.CTEK.FKEI,
                .HKEI = BBsta.CTEK.HKEI,
                .u1futo = BBsta.CTEK.u1futo,
                .u1hoso = BBsta.CTEK.u1hoso,
                .u2futo = BBsta.CTEK.u2futo,
                .u2hoso = BBsta.CTEK.u2hoso,
                .u3futo = BBsta.CTEK.u3futo,
                .u3hoso = BBsta.CTEK.u3hoso,
                .d1futo = BBsta.CTEK.d1futo,
                .d1hoso = BBsta.CTEK.d1hoso,
                .d2futo = BBsta.CTEK.d2futo,
                .d2hoso = BBsta.CTEK.d2hoso,
                .d3futo = BBsta.CTEK.d3futo,
                .d3hoso = BBsta.CTEK.d3hoso},
            .RTEK = New FileFormat.GGGSTAxStructure.RGGSTAxMAINTEK With {
                .FKEI = BBsta.RTEK.FKEI,
                .HKEI = BBsta.RTEK.HKEI,
                .u1futo = BBsta.RTEK.u1futo,
                .u1hoso = BBsta.RTEK.u1hoso,
                .u2futo = BBsta.RTEK.u2futo,
                .u2hoso = BBsta.RTEK.u2hoso,
                .u3futo = BBsta.RTEK.u3futo,
                .u3hoso = BBsta.RTEK.u3hoso,
                .d1futo = BBsta.RTEK.d1futo,
                .d1hoso = BBsta.RTEK.d1hoso,
                .d2futo = BBsta.RTEK.d2futo,
                .d2hoso = BBsta.RTEK.d2hoso,
                .d3futo = BBsta.RTEK.d3futo,
                .d3hoso = BBsta.RTEK.d3hoso},
            .LeftStiffener = New FileFormat.GGGSTAxStructure.GirderStirrupSet With {
                .KEI = BBsta.LeftStiffener.KEI,
                .NUM = BBsta.LeftStiffener.NUM,
                .TYPS = BBsta.LeftStiffener.TYPS,
                .PIT = BBsta.LeftStiffener.PIT},
            .CSTP = New FileFormat.GGGSTAxStructure.GirderStirrupSet With {
                .KEI = BBsta.CSTP.KEI,
                .NUM = BBsta.CSTP.NUM,
                .TYPS = BBsta.CSTP.TYPS,
                .PIT = BBsta.CSTP.PIT},
            .RightStiffener = New FileFormat.GGGSTAxStructure.GirderStirrupSet With {
                .KEI = BBsta.RightStiffener.KEI,
                .NUM = BBsta.RightStiffener.NUM,
                .TYPS = BBsta.RightStiffener.TYPS,
                .PIT = BBsta.RightStiffener.PIT},
            .StiffenerCount = BBsta.StiffenerCount,
            .HARD = BBsta.HARD,
            .HARK = BBsta.HARK,
            .SCUTOFF = BBsta.SCUTOFF,
            .ECUTOFF = BBsta.ECUTOFF,
            .TypeS = BBsta.TypeS,
            .LShape = New FileFormat.GGGSTAxStructure.SGGSTAxSHAPE With {
                .KEI = BBsta.LShape.KEI,
                .HH = BBsta.LShape.HH,
                .BB = BBsta.LShape.BB,
                .TW = BBsta.LShape.TW,
                .TF = BBsta.LShape.TF,
                .RR = BBsta.LShape.RR,
                .MM = BBsta.LShape.MM},
            .CShape = New FileFormat.GGGSTAxStructure.SGGSTAxSHAPE With {
                .KEI = BBsta.CShape.KEI,
                .HH = BBsta.CShape.HH,
                .BB = BBsta.CShape.BB,
                .TW = BBsta.CShape.TW,
                .TF = BBsta.CShape.TF,
                .RR = BBsta.CShape.RR,
                .MM = BBsta.CShape.MM},
            .RShape = New FileFormat.GGGSTAxStructure.SGGSTAxSHAPE With {
                .KEI = BBsta.RShape.KEI,
                .HH = BBsta.RShape.HH,
                .BB = BBsta.RShape.BB,
                .TW = BBsta.RShape.TW,
                .TF = BBsta.RShape.TF,
                .RR = BBsta.RShape.RR,
                .MM = BBsta.RShape.MM},
            .LeftLengthS = BBsta.LeftLengthS,
            .RightLengthS = BBsta.RightLengthS,
            .LeftBracing = New FileFormat.GGGSTAxStructure.SGGSTAxKABURI With {
                .e1 = BBsta.LeftBracing.e1,
                .[e2] = BBsta.LeftBracing.[e2]},
            .CenterBracing = New FileFormat.GGGSTAxStructure.SGGSTAxKABURI With {
                .e1 = BBsta.CenterBracing.e1,
                .[e2] = BBsta.CenterBracing.[e2]},
            .RightBracing = New FileFormat.GGGSTAxStructure.SGGSTAxKABURI With {
                .e1 = BBsta.RightBracing.e1,
                .[e2] = BBsta.RightBracing.[e2]},
            .ActiveFlag = BBsta.ActiveFlag,
            .SRot = BBsta.SRot
        }

        Return RetSta
    End Function

    ''' <summary>
    ''' Tries the SBBSG list and, only when it found nothing, the SCBSG list. STA tells which list
    ''' matched, and the copy goes to FileFormat.SteelBoxBeamSettings, which is reset first.
    ''' </summary>
    Public Shared Function SetSBBSGstaData(Fugo As String, ByRef STA As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.SteelBoxBeamSettings = New FileFormat.SBBSGSTAxStructure

        '鋼梁継手
        If JobData.SBBSGSTA Is Nothing = False Then
            For i As Integer = 1 To UBound(JobData.SBBSGSTA)
                If JobData.SBBSGSTA(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(JobData.SBBSGSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        STA = StaFileSBBSG

                        RetIdx = i
                        FileFormat.SteelBoxBeamSettings = SetSBBSGsta(JobData.SBBSGSTA(i))

                        Exit For
                    End If
                End If
            Next i
        End If
        '軸組鋼梁継手
        If RetIdx = 0 AndAlso JobData.SCBSGSTA Is Nothing = False Then
            For i As Integer = 1 To UBound(JobData.SCBSGSTA)
                If JobData.SCBSGSTA(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(JobData.SCBSGSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        STA = StaFileSCBSG

                        RetIdx = i
                        FileFormat.SteelBoxBeamSettings = SetSBBSGsta(JobData.SCBSGSTA(i))

                        Exit For
                    End If
                End If
            Next i
        End If

        Return RetIdx
    End Function

    ''' <summary>
    ''' Field-by-field copy with a new Shape record. Members of SBBSGSTAxStructure not listed here
    ''' are not carried over.
    ''' </summary>
    Public Shared Function SetSBBSGsta(SBSGsta As FileFormat.SBBSGSTAxStructure) As FileFormat.SBBSGSTAxStructure
        Dim RetSta As FileFormat.SBBSGSTAxStructure
        RetSta = New FileFormat.SBBSGSTAxStructure With {
                    .Fugo = SBSGsta.Fugo,
                    .KIND = SBSGsta.KIND,
                    .StageNumber = SBSGsta.StageNumber,
                    .Shape = New FileFormat.SBBSGSTAxStructure.SBBSGSTAxSHAPE With {
                        .Label = SBSGsta.Shape.Label,
                        .Height = SBSGsta.Shape.Height,
                        .Width = SBSGsta.Shape.Width,
                        .WebThickness = SBSGsta.Shape.WebThickness,
                        .FlangeThickness = SBSGsta.Shape.FlangeThickness,
                        .Radius = SBSGsta.Shape.Radius,
                        .Multiplier = SBSGsta.Shape.Multiplier},
                    .TypeName = SBSGsta.TypeName,
                    .BlockNumber = SBSGsta.BlockNumber,
                    .BlockLabel = SBSGsta.BlockLabel,
                    .BlockDistance = SBSGsta.BlockDistance,
                    .Thickness1 = SBSGsta.Thickness1,
                    .Thickness2 = SBSGsta.Thickness2,
                    .Pitch = SBSGsta.Pitch,
                    .ActiveFlag = SBSGsta.ActiveFlag}

        Return RetSta
    End Function

    ''' <summary>
    ''' Finds the first active BRAC section whose Fugo matches after space removal and stores its
    ''' copy in the shared FileFormat.BRACS, returning its position or 0.
    ''' </summary>
    Public Shared Function SetBRACstaData(Fugo As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.BRACS = New FileFormat.BRACSTAxStructure

        If JobData.BRACSTA Is Nothing = False Then

            For i As Integer = 1 To UBound(JobData.BRACSTA)
                If JobData.BRACSTA(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(JobData.BRACSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then

                        RetIdx = i
                        FileFormat.BRACS = SetBRACsta(JobData.BRACSTA(i))

                        Exit For
                    End If
                End If
            Next i

        End If

        Return RetIdx

    End Function

    ''' <summary>
    ''' Array overload of the BRAC search; the position refers to StaBRAC.
    ''' </summary>
    Public Shared Function SetBRACstaData(Fugo As String, StaBRAC() As FileFormat.BRACSTAxStructure) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.BRACS = New FileFormat.BRACSTAxStructure

        If StaBRAC Is Nothing = False Then

            For i As Integer = 1 To UBound(StaBRAC)
                If StaBRAC(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(StaBRAC(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then

                        RetIdx = i
                        FileFormat.BRACS = SetBRACsta(StaBRAC(i))

                        Exit For
                    End If
                End If
            Next i

        End If

        Return RetIdx

    End Function

    ''' <summary>
    ''' Copies Fugo, ActiveFlag and a new Shape record holding KEI, P1 to P5 and MM.
    ''' </summary>
    Public Shared Function SetBRACsta(BRACsta As FileFormat.BRACSTAxStructure) As FileFormat.BRACSTAxStructure
        Dim RetSta As FileFormat.BRACSTAxStructure = New FileFormat.BRACSTAxStructure With {
                                .Fugo = BRACsta.Fugo,
                                .Shape = New FileFormat.BRACSTAxStructure.BRACSTAxSHAPE With {
                                    .KEI = BRACsta.Shape.KEI,
                                    .P1 = BRACsta.Shape.P1,
                                    .P2 = BRACsta.Shape.P2,
                                    .P3 = BRACsta.Shape.P3,
                                    .P4 = BRACsta.Shape.P4,
                                    .P5 = BRACsta.Shape.P5,
                                    .MM = BRACsta.Shape.MM},
                                .ActiveFlag = BRACsta.ActiveFlag}


        Return RetSta
    End Function


    ''' <summary>
    ''' First active SSS section whose Fugo matches after space removal; the copy goes to the shared
    ''' SlabLayoutSettings, which is reset first.
    ''' </summary>
    Public Shared Function SetSLABstaData(Fugo As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.SlabLayoutSettings = New FileFormat.SSSSTAxStructure

        If JobData.SSSSTA Is Nothing = False Then

            For i As Integer = 1 To UBound(JobData.SSSSTA)
                If JobData.SSSSTA(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(JobData.SSSSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then

                        RetIdx = i
                        FileFormat.SlabLayoutSettings = SetSLABsta(JobData.SSSSTA(i))

                        Exit For
                    End If
                End If
            Next i

        End If

        Return RetIdx

    End Function

    ''' <summary>
    ''' Field-by-field copy of a slab section, building twelve new bar and plate records plus the
    ''' haunch and deck values. Members not listed here are not carried over.
    ''' </summary>
    Public Shared Function SetSLABsta(SLABsta As FileFormat.SSSSTAxStructure) As FileFormat.SSSSTAxStructure

        Dim RetSta As FileFormat.SSSSTAxStructure =
                            New FileFormat.SSSSTAxStructure With {
                                .Fugo = SLABsta.Fugo,
                                .SteelKind = SLABsta.SteelKind,
                                .ATU = SLABsta.ATU,
                                .LowerLength = SLABsta.LowerLength,
                                .HeadType = SLABsta.HeadType,
                                .HOKO = SLABsta.HOKO,
                                .MEUTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {
                                    .KEI1 = SLABsta.MEUTEK.KEI1,
                                    .KEI2 = SLABsta.MEUTEK.KEI2,
                                    .PIT = SLABsta.MEUTEK.PIT},
                                .MEDTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {
                                    .KEI1 = SLABsta.MEDTEK.KEI1,
                                    .KEI2 = SLABsta.MEDTEK.KEI2,
                                    .PIT = SLABsta.MEDTEK.PIT},
                                .MCUTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {
                                    .KEI1 = SLABsta.MCUTEK.KEI1,
                                    .KEI2 = SLABsta.MCUTEK.KEI2,
                                    .PIT = SLABsta.MCUTEK.PIT},
                                .CenterLowerPlate = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {
                                    .KEI1 = SLABsta.CenterLowerPlate.KEI1,
                                    .KEI2 = SLABsta.CenterLowerPlate.KEI2,
                                    .PIT = SLABsta.CenterLowerPlate.PIT},
                                .MAXUTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {
                                    .KEI1 = SLABsta.MAXUTEK.KEI1,
                                    .KEI2 = SLABsta.MAXUTEK.KEI2,
                                    .PIT = SLABsta.MAXUTEK.PIT},
                                .MaxLowerPlate = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {
                                    .KEI1 = SLABsta.MaxLowerPlate.KEI1,
                                    .KEI2 = SLABsta.MaxLowerPlate.KEI2,
                                    .PIT = SLABsta.MaxLowerPlate.PIT},
                                .SEUTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {
                                    .KEI1 = SLABsta.SEUTEK.KEI1,
                                    .KEI2 = SLABsta.SEUTEK.KEI2,
                                    .PIT = SLABsta.SEUTEK.PIT},
                                .SEDTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {
                                    .KEI1 = SLABsta.SEDTEK.KEI1,
                                    .KEI2 = SLABsta.SEDTEK.KEI2,
                                    .PIT = SLABsta.SEDTEK.PIT},
                                .SCUTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {
                                    .KEI1 = SLABsta.SCUTEK.KEI1,
                                    .KEI2 = SLABsta.SCUTEK.KEI2,
                                    .PIT = SLABsta.SCUTEK.PIT},
                                .SideCenterLowerPlate = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {
                                    .KEI1 = SLABsta.SideCenterLowerPlate.KEI1,
                                    .KEI2 = SLABsta.SideCenterLowerPlate.KEI2,
                                    .PIT = SLABsta.SideCenterLowerPlate.PIT},
                                .SAYUTEK = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {
                                     .KEI1 = SLABsta.SAYUTEK.KEI1,
                                    .KEI2 = SLABsta.SAYUTEK.KEI2,
                                    .PIT = SLABsta.SAYUTEK.PIT},
                                .SideAuxLowerPlate = New FileFormat.SSSSTAxStructure.SSSSTAxTEKIN With {
                                    .KEI1 = SLABsta.SideAuxLowerPlate.KEI1,
                                    .KEI2 = SLABsta.SideAuxLowerPlate.KEI2,
                                    .PIT = SLABsta.SideAuxLowerPlate.PIT},
                                .HN1ATU = SLABsta.HN1ATU,
                                .HN1LNG = SLABsta.HN1LNG,
                                .Haunch2UpperLength = SLABsta.Haunch2UpperLength,
                                .HN2LNG = SLABsta.HN2LNG,
                                .ActiveFlag = SLABsta.ActiveFlag,
                                .DeckDepth = SLABsta.DeckDepth,
                                .DeckPit = SLABsta.DeckPit,
                                .DeckWay = SLABsta.DeckWay}


        Return RetSta
    End Function

    ''' <summary>
    ''' Unlike the other section searches, this one stores JobData.VOIDSTA(i).Clone directly in
    ''' FileFormat.VOIDS instead of going through a field-copy helper.
    ''' </summary>
    Public Shared Function SetVOIDstaData(Fugo As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.VOIDS = New FileFormat.VOIDSTAxStructure

        If JobData.VOIDSTA Is Nothing = False Then

            For i As Integer = 1 To UBound(JobData.VOIDSTA)
                If JobData.VOIDSTA(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(JobData.VOIDSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        RetIdx = i
                        FileFormat.VOIDS = JobData.VOIDSTA(i).Clone
                        Exit For
                    End If
                End If
            Next i

        End If

        Return RetIdx

    End Function

    ''' <summary>
    ''' Searches the WWW list and then, only on a miss, the OWW list. STA names the list the
    ''' returned index belongs to, and the copy goes to the shared WebWallSettings.
    ''' </summary>
    Public Shared Function SetWWWstaData(Fugo As String, ByRef STA As String) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.WebWallSettings = New FileFormat.WWWSTAxStructure

        '間壁
        If JobData.WWWSTA Is Nothing = False Then
            For i As Integer = 1 To UBound(JobData.WWWSTA)
                If JobData.WWWSTA(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(JobData.WWWSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        STA = StaFileWWW

                        RetIdx = i
                        FileFormat.WebWallSettings = SetWWWsta(JobData.WWWSTA(i))

                        Exit For
                    End If
                End If
            Next i
        End If

        '間壁外周
        If RetIdx = 0 AndAlso JobData.OWWSTA Is Nothing = False Then
            For i As Integer = 1 To UBound(JobData.OWWSTA)
                If JobData.OWWSTA(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(JobData.OWWSTA(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        STA = StaFileOWW

                        RetIdx = i
                        FileFormat.WebWallSettings = SetWWWsta(JobData.OWWSTA(i))

                        Exit For
                    End If
                End If
            Next i
        End If

        Return RetIdx
    End Function

    ''' <summary>
    ''' Array overload of the wall search with the same two-list order; the index refers to StaWWW
    ''' or StaOWW as STA reports.
    ''' </summary>
    Public Shared Function SetWWWstaData(Fugo As String, ByRef STA As String, StaWWW() As FileFormat.WWWSTAxStructure, StaOWW() As FileFormat.WWWSTAxStructure) As Integer
        Dim RetIdx As Integer = 0
        FileFormat.WebWallSettings = New FileFormat.WWWSTAxStructure

        '間壁
        If StaWWW Is Nothing = False Then
            For i As Integer = 1 To UBound(StaWWW)
                If StaWWW(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(StaWWW(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        STA = StaFileWWW

                        RetIdx = i
                        FileFormat.WebWallSettings = SetWWWsta(StaWWW(i))

                        Exit For
                    End If
                End If
            Next i
        End If

        '間壁外周
        If RetIdx = 0 AndAlso StaOWW Is Nothing = False Then
            For i As Integer = 1 To UBound(StaOWW)
                If StaOWW(i).ActiveFlag = 0 Then
                    If SCLib4.RemoveSpaces(StaOWW(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        STA = StaFileOWW

                        RetIdx = i
                        FileFormat.WebWallSettings = SetWWWsta(StaOWW(i))

                        Exit For
                    End If
                End If
            Next i
        End If

        Return RetIdx
    End Function

    ''' <summary>
    ''' Field-by-field copy of a wall section. Each bar and opening record is rebuilt as a new
    ''' object, and members not listed here are lost.
    ''' </summary>
    Public Shared Function SetWWWsta(WWWsta As FileFormat.WWWSTAxStructure) As FileFormat.WWWSTAxStructure
        Dim RetSta As FileFormat.WWWSTAxStructure = New FileFormat.WWWSTAxStructure With {
            .Fugo = WWWsta.Fugo,
            .KIND = WWWsta.KIND,
            .Position = WWWsta.Position,
            .UpperLength = WWWsta.UpperLength,
            .LowerLength = WWWsta.LowerLength,
            .HeadType = WWWsta.HeadType,
            .TOTEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.TOTEK.KEI1,
                .KEI2 = WWWsta.TOTEK.KEI2,
                .PIT = WWWsta.TOTEK.PIT},
            .BottomOuterPlate = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.BottomOuterPlate.KEI1,
                .KEI2 = WWWsta.BottomOuterPlate.KEI2,
                .PIT = WWWsta.BottomOuterPlate.PIT},
            .TITEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.TITEK.KEI1,
                .KEI2 = WWWsta.TITEK.KEI2,
                .PIT = WWWsta.TITEK.PIT},
            .BottomInnerPlate = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.BottomInnerPlate.KEI1,
                .KEI2 = WWWsta.BottomInnerPlate.KEI2,
                .PIT = WWWsta.BottomInnerPlate.PIT},
            .OpenTTEK = New FileFormat.WWWSTAxStructure.WWWSTAxOPENTEK With {
                .NUM = WWWsta.OpenTTEK.NUM,
                .KEI = WWWsta.OpenTTEK.KEI},
            .OpenYTEK = New FileFormat.WWWSTAxStructure.WWWSTAxOPENTEK With {
                .NUM = WWWsta.OpenYTEK.NUM,
                .KEI = WWWsta.OpenYTEK.KEI},
            .OpenNTEK = New FileFormat.WWWSTAxStructure.WWWSTAxOPENTEK With {
                .NUM = WWWsta.OpenNTEK.NUM,
                .KEI = WWWsta.OpenNTEK.KEI},
            .T1OTEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.T1OTEK.KEI1,
                .KEI2 = WWWsta.T1OTEK.KEI2,
                .PIT = WWWsta.T1OTEK.PIT},
            .T2OTEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.T2OTEK.KEI1,
                .KEI2 = WWWsta.T2OTEK.KEI2,
                .PIT = WWWsta.T2OTEK.PIT},
            .T3OTEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.T3OTEK.KEI1,
                .KEI2 = WWWsta.T3OTEK.KEI2,
                .PIT = WWWsta.T3OTEK.PIT},
            .Y1OTEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.Y1OTEK.KEI1,
                .KEI2 = WWWsta.Y1OTEK.KEI2,
                .PIT = WWWsta.Y1OTEK.PIT},
            .Y2OTEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.Y2OTEK.KEI1,
                .KEI2 = WWWsta.Y2OTEK.KEI2,
                .PIT = WWWsta.Y2OTEK.PIT},
            .Y3OTEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.Y3OTEK.KEI1,
                .KEI2 = WWWsta.Y3OTEK.KEI2,
                .PIT = WWWsta.Y3OTEK.PIT},
            .T1ITEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.T1ITEK.KEI1,
                .KEI2 = WWWsta.T1ITEK.KEI2,
                .PIT = WWWsta.T1ITEK.PIT},
            .T2ITEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.T2ITEK.KEI1,
                .KEI2 = WWWsta.T2ITEK.KEI2,
                .PIT = WWWsta.T2ITEK.PIT},
            .T3ITEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.T3ITEK.KEI1,
                .KEI2 = WWWsta.T3ITEK.KEI2,
                .PIT = WWWsta.T3ITEK.PIT},
            .Y1ITEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.Y1ITEK.KEI1,
                .KEI2 = WWWsta.Y1ITEK.KEI2,
                .PIT = WWWsta.Y1ITEK.PIT},
            .Y2ITEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.Y2ITEK.KEI1,
                .KEI2 = WWWsta.Y2ITEK.KEI2,
                .PIT = WWWsta.Y2ITEK.PIT},
            .Y3ITEK = New FileFormat.WWWSTAxStructure.WWWSTAxTEKIN With {
                .KEI1 = WWWsta.Y3ITEK.KEI1,
                .KEI2 = WWWsta.Y3ITEK.KEI2,
                .PIT = WWWsta.Y3ITEK.PIT},
            .ActiveFlag = WWWsta.ActiveFlag}


        Return RetSta
    End Function

    ''' <summary>
    ''' PolygonArrayの検索
    ''' </summary>
    ''' <param name="LineID">検索したい行番号</param>
    ''' <param name="HaiRec">検索したい配置RECの番号</param>
    ''' <returns></returns>
    Public Shared Function SearchPolyData(LineID() As Integer, HaiRec As Integer) As Integer
        ' Returns the position in JobData.PolygonArray of the first polygon whose LineID is one of
        ' LineID(1) onward and whose HaiRec equals HaiRec, or 0. LineID(0) is never compared.
        ' Example: LineID holding 0, 5 and 7 accepts polygons with LineID 5 or 7.
        Dim RetIdx As Integer = 0

        For i As Integer = 1 To UBound(JobData.PolygonArray)
            Dim bekey As Boolean = False
            For j As Integer = 1 To UBound(LineID)
                If JobData.PolygonArray(i).LineID = LineID(j) Then
                    bekey = True

                    Exit For
                End If
            Next j

            ' The HaiRec test runs only after the line test passes; a polygon with the right
            ' HaiRec but another LineID is skipped.
            If bekey = True Then
                If JobData.PolygonArray(i).HaiRec = HaiRec Then
                    RetIdx = i
                    Exit For
                End If
            End If
        Next i
        Return RetIdx

    End Function

    ''' <summary>
    ''' PolygonArrayの検索
    ''' </summary>
    ''' <param name="LineID">検索したい行番号</param>
    ''' <param name="HaiRec">検索したい配置RECの番号</param>
    ''' <param name="PolyData">検索したい PolygonArrayDataのデータ配列</param>
    ''' <returns></returns>
    Public Shared Function SearchPolyData(LineID() As Integer, HaiRec As Integer, PolyData() As FileFormat.Polygon3DArrayxStructure) As Integer
        ' Same two-condition search over a caller-supplied polygon array; the position refers to
        ' PolyData.
        Dim RetIdx As Integer = 0

        For i As Integer = 1 To UBound(PolyData)
            Dim bekey As Boolean = False
            For j As Integer = 1 To UBound(LineID)
                If PolyData(i).LineID = LineID(j) Then
                    bekey = True

                    Exit For
                End If
            Next j

            If bekey = True Then
                If PolyData(i).HaiRec = HaiRec Then
                    RetIdx = i
                    Exit For
                End If
            End If
        Next i
        Return RetIdx
    End Function

    ''' <summary>
    ''' PolygonArrayの検索
    ''' </summary>
    ''' <param name="HaiRec">検索したい配置RECの番号</param>
    ''' <returns></returns>
    Public Shared Function SearchPolyData(HaiRec As Integer) As Integer
        ' HaiRec-only search: returns the first polygon of that placement record, whatever its
        ' LineID.
        Dim RetIdx As Integer = 0
        For i As Integer = 1 To UBound(JobData.PolygonArray)
            If JobData.PolygonArray(i).HaiRec = HaiRec Then
                RetIdx = i
                Exit For
            End If
        Next i

        Return RetIdx
    End Function

    ''' <summary>
    ''' PolygonArrayの検索
    ''' </summary>
    ''' <param name="HaiRec">検索したい配置RECの番号</param>
    ''' <param name="PolyData">検索したい PolygonArrayDataのデータ配列</param>
    ''' <returns></returns>
    Public Shared Function SearchPolyData(HaiRec As Integer, PolyData() As FileFormat.Polygon3DArrayxStructure) As Integer
        ' HaiRec-only search over a caller-supplied polygon array.
        Dim RetIdx As Integer = 0
        For i As Integer = 1 To UBound(PolyData)
            If PolyData(i).HaiRec = HaiRec Then
                RetIdx = i
                Exit For
            End If
        Next i

        Return RetIdx
    End Function

    ''' <summary>
    ''' Copies a polygon record. Scalar fields go into a new structure, and Solids and Connect are
    ''' rebuilt with the same bounds, each element a new object. A Nothing element in the source
    ''' becomes a default object in the copy, and a Nothing array stays as the new structure left
    ''' it.
    ''' </summary>
    Public Shared Function SetPolygonData(PolyData As FileFormat.Polygon3DArrayxStructure) As FileFormat.Polygon3DArrayxStructure
        Dim RetSta As FileFormat.Polygon3DArrayxStructure = New FileFormat.Polygon3DArrayxStructure With {
            .LineID = PolyData.LineID,
            .SakuzuFlag = PolyData.SakuzuFlag,
            .HaiFile = PolyData.HaiFile,
            .HaiRec = PolyData.HaiRec,
            .Det3DRec = PolyData.Det3DRec,
            .StaFile = PolyData.StaFile,
            .StaRec = PolyData.StaRec,
            .Buzai1 = PolyData.Buzai1,
            .JointId = PolyData.JointId,
            .FgoName = PolyData.FgoName,
            .Buzai2 = PolyData.Buzai2,
            .FloorFrom = PolyData.FloorFrom,
            .FloorTo = PolyData.FloorTo,
            .SinSx = PolyData.SinSx,
            .SinSy = PolyData.SinSy,
            .SinSz = PolyData.SinSz,
            .SinEx = PolyData.SinEx,
            .SinEy = PolyData.SinEy,
            .SinEz = PolyData.SinEz,
            .GUID = PolyData.GUID,
            .ShapeType = PolyData.ShapeType,
            .SolidNum = PolyData.SolidNum
            }

        If PolyData.Solids Is Nothing = False Then
            ReDim RetSta.Solids(UBound(PolyData.Solids))

            ' The loop starts at 0, so every element is copied, including index 0, which
            ' SetPolygonPoint does not read.
            For i As Integer = 0 To UBound(PolyData.Solids)
                RetSta.Solids(i) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
                If PolyData.Solids(i) Is Nothing = False Then
                    RetSta.Solids(i).PointNum = PolyData.Solids(i).PointNum
                    RetSta.Solids(i).PointFlag = PolyData.Solids(i).PointFlag
                    RetSta.Solids(i).PointNot = PolyData.Solids(i).PointNot
                    If PolyData.Solids(i).Points Is Nothing = False Then
                        ReDim RetSta.Solids(i).Points(UBound(PolyData.Solids(i).Points))
                        For j As Integer = 0 To UBound(PolyData.Solids(i).Points)
                            RetSta.Solids(i).Points(j) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint
                            If PolyData.Solids(i).Points(j) Is Nothing = False Then
                                RetSta.Solids(i).Points(j).x = PolyData.Solids(i).Points(j).x
                                RetSta.Solids(i).Points(j).y = PolyData.Solids(i).Points(j).y
                                RetSta.Solids(i).Points(j).z = PolyData.Solids(i).Points(j).z
                            End If
                        Next j
                    End If
                End If

            Next i
        End If

        ' Connect entries get the same treatment: a new object per slot, filled with BUI and
        ' ConnectHaiRec when the source slot exists.
        If PolyData.Connect Is Nothing = False Then
            ReDim RetSta.Connect(UBound(PolyData.Connect))
            For i As Integer = 0 To UBound(PolyData.Connect)
                RetSta.Connect(i) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
                If PolyData.Connect(i) Is Nothing = False Then
                    RetSta.Connect(i).BUI = PolyData.Connect(i).BUI
                    RetSta.Connect(i).ConnectHaiRec = PolyData.Connect(i).ConnectHaiRec
                End If
            Next i
        End If

        Return RetSta
    End Function

    ''' <summary>
    ''' Unpacks the solids into three 2-D arrays indexed (solid, column). Rows run from 1 to
    ''' SolidNum. Column 0 holds PointNum, PointFlag and -CInt(PointNot), and columns 1 onward hold
    ''' the points' x, y and z. Row 0 stays zero. Solids(1..SolidNum) and each solid's Points(1..n)
    ''' must exist.
    ''' </summary>
    Public Shared Sub SetPolygonPoint(PolyData As FileFormat.Polygon3DArrayxStructure, ByRef Px As Double(,), ByRef Py As Double(,), ByRef Pz As Double(,))
        ReDim Px(0, 0)
        ReDim Py(0, 0)
        ReDim Pz(0, 0)

        Dim SolidNum As Integer = PolyData.SolidNum
        Dim msp As Integer = 0

        For i As Integer = 1 To SolidNum
            Dim ps As Integer = PolyData.Solids(i).PointNum
            ' A PointNum of -1 is read as four points. Example: SolidNum 2 with PointNum 3 and -1
            ' gives arrays sized (2, 4). Row 1 fills columns 1 to 3 and leaves column 4 at 0; row
            ' 2 fills columns 1 to 4.
            If ps = -1 Then
                ps = 4
            End If
            If msp < ps Then
                msp = ps
            End If
        Next i
        ' The ReDim discards the (0, 0) arrays made above. With SolidNum 0 the arrays stay (0, 0)
        ' in size and the fill loop does not run.
        ReDim Px(SolidNum, msp)
        ReDim Py(SolidNum, msp)
        ReDim Pz(SolidNum, msp)

        For i As Integer = 1 To SolidNum
            Px(i, 0) = PolyData.Solids(i).PointNum
            Py(i, 0) = PolyData.Solids(i).PointFlag
            ' Px column 0 keeps the raw PointNum, so a reader sees -1 there for a four-point
            ' solid, not 4.
            Pz(i, 0) = -CInt(PolyData.Solids(i).PointNot)

            msp = PolyData.Solids(i).PointNum
            If msp = -1 Then
                msp = 4
            End If
            For j As Integer = 1 To msp
                Px(i, j) = PolyData.Solids(i).Points(j).x
                Py(i, j) = PolyData.Solids(i).Points(j).y
                Pz(i, j) = PolyData.Solids(i).Points(j).z
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' DetCCCHPテーブルから柱のシグマフープ情報を取得
    ''' </summary>
    ''' <param name="Zs">Zs:柱の上階数値(複数個所に配置されている場合の高い階)</param>
    ''' <param name="Fugo">Fugo:柱の符号</param>
    ''' <param name="KEI">KEI:シグマフープの鉄筋径モデリングパラメータ(CWkwidth)</param>
    ''' <param name="Typ">Typ:シグマフープのタイプモデリングパラメータ(CwkTyp)</param>
    ''' <param name="PIT">PIT:シグマフープの配筋ピッチモデリングパラメータ(PitchLen)</param>
    ''' <param name="Iti">Iti:0(柱上部)/1(柱下部)</param>
    ''' <returns>True=シグマフープ情報あり/False=なし</returns>
    ''' <remarks></remarks>
    Public Shared Function GetSiguHoopInfo(Zs As Integer, Fugo As String, ByRef KEI As String, ByRef Typ As String, ByRef PIT As Double, Optional Iti As Integer = 0) As Boolean
        ' Fills KEI, Typ and PIT for a column end in three layers, each overriding the last: the
        ' ordinary hoop of ColumnCoreSettings; its SiguHoop when that KEI is not blank; then a
        ' JobData.CCCHP row with ZKAI = Zs and a matching Fugo. The result is True only when a
        ' CCCHP row was found, but the outputs are assigned either way. Iti 0 uses the top records
        ' and any other value the bottom ones.
        Dim Exist As Boolean = False

        If Iti = 0 Then
            KEI = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
            ' Typ joins XNUM and YNUM as two-digit numbers, followed by TYPS. Example: XNUM 2,
            ' YNUM 3 and TYPS "A" give "0203A". The SiguHoop override below leaves out the TYPS
            ' part.
            Typ = Format(FileFormat.ColumnCoreSettings.THOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.THOOP.YNUM, "00") & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.TYPS)
            PIT = FileFormat.ColumnCoreSettings.THOOP.PIT
            If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TSiguHoop.KEI) <> "" Then
                KEI = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TSiguHoop.KEI)
                Typ = Format(FileFormat.ColumnCoreSettings.TSiguHoop.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.TSiguHoop.YNUM, "00")
                PIT = FileFormat.ColumnCoreSettings.TSiguHoop.PIT
            End If
        Else
            KEI = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI)
            Typ = Format(FileFormat.ColumnCoreSettings.BHOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BHOOP.YNUM, "00") & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.TYPS)
            PIT = FileFormat.ColumnCoreSettings.BHOOP.PIT
            If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BSiguHoop.KEI) <> "" Then
                KEI = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BSiguHoop.KEI)
                Typ = Format(FileFormat.ColumnCoreSettings.BSiguHoop.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BSiguHoop.YNUM, "00")
                PIT = FileFormat.ColumnCoreSettings.BSiguHoop.PIT
            End If

        End If


        If JobData.CCCHP Is Nothing = False Then

            For i As Integer = 1 To UBound(JobData.CCCHP)
                If JobData.CCCHP(i).ZKAI = Zs Then
                    If SCLib4.RemoveSpaces(JobData.CCCHP(i).Fugo) = SCLib4.RemoveSpaces(Fugo) Then
                        ' For the bottom end (Iti 1), a row with JType "T" supplies its BJ values.
                        ' Every other case, including all top-end calls, takes TJ.
                        If Iti = 1 AndAlso JobData.CCCHP(i).JType = "T" Then
                            KEI = SCLib4.RemoveSpaces(JobData.CCCHP(i).BJ.Kei)
                            Typ = Format(JobData.CCCHP(i).BJ.TypX, "00") & Format(JobData.CCCHP(i).BJ.TypY, "00") & SCLib4.RemoveSpaces(JobData.CCCHP(i).BJ.TypS)
                            PIT = JobData.CCCHP(i).BJ.PIT
                        Else
                            KEI = SCLib4.RemoveSpaces(JobData.CCCHP(i).TJ.Kei)
                            Typ = Format(JobData.CCCHP(i).TJ.TypX, "00") & Format(JobData.CCCHP(i).TJ.TypY, "00") & SCLib4.RemoveSpaces(JobData.CCCHP(i).TJ.TypS)
                            PIT = JobData.CCCHP(i).TJ.PIT

                        End If
                        Exist = True

                        Exit For
                    End If
                End If
            Next i
        End If

        Return Exist
    End Function

    ''' <summary>
    ''' 角形鋼管のロールＣ断面データサーチ処理
    ''' </summary>
    ''' <param name="AA"></param>
    ''' <param name="BB"></param>
    ''' <param name="T1"></param>
    ''' <param name="T2"></param>
    ''' <param name="R1"></param>
    ''' <param name="R2"></param>
    ''' <param name="ResetFlag">初回はFalseで登録し、二度目以降はTrueで登録する（無い場合は次回登録）</param>
    ''' <returns></returns>
    Public Shared Function SearchSteelTableRolC(AA As Double, BB As Double, T1 As Double, T2 As Double, ByRef R1 As Double, ByRef R2 As Double, Optional ResetFlag As Boolean = False) As Boolean
        ' Finds R1 and R2 for the RolC row with exactly equal AA, BB, T1 and T2. The table is read
        ' from the job database once and kept in the Static RolCx list across calls, and ResetFlag
        ' True forces a reread. R1 and R2 are zeroed first, so a miss or a read failure returns
        ' False with both at 0.
        Dim Exist As Boolean = False
        Static RolCx As List(Of FileFormat.RolCxStructure)
        Dim RolCxList As New List(Of FileFormat.RolCxStructure)
        '--------------------------------------------------------------------------------------------------------------------
        '全ての入力データをクリア
        R1 = 0
        R2 = 0
        '--------------------------------------------------------------------------------------------------------------------

        If ResetFlag = True Or RolCx Is Nothing Then
            ' BasicTool.JobFile selects the database. A nonzero return from ReadTblRolC shows a
            ' dialog with the DB.GetErrorMsg text and returns False. If that happens on the first
            ' call, RolCx stays Nothing, so the next call tries the read again.
            Dim DB As New Database(BasicTool.JobFile, "")

            Dim retInt As Integer
            Dim RolCxArrayList() As FileFormat.RolCxStructure = Nothing
            retInt = DB.ReadTblRolC(RolCxArrayList, False)
            If retInt <> 0 Then
                BasicTool.DbErrorMessageShowDialog("SIRBIM 連携 for Archicad 26", New List(Of String)(New String() {"：" & DB.GetErrorMsg(retInt)}))
                Return False
            End If

            '配列をコレクションに変換
            RolCx = RolCxArrayList.ToList()
            ' Element 0 of the array read is removed, so the list holds only entries 1 onward, in
            ' line with the 1-based arrays used elsewhere.
            RolCx.RemoveAt(0)
        End If

        ' Values are compared as Doubles with =, so 3.2 and 3.2000001 differ. When several rows
        ' are equal, only the first is used.
        RolCxList = RolCx.FindAll(Function(m) m.AA = AA And m.BB = BB And m.T1 = T1 And m.T2 = T2).ToList()
        If RolCxList.Count > 0 Then
            Exist = True
            R1 = RolCxList(0).R1
            R2 = RolCxList(0).R2
        End If

        Return Exist
    End Function

    ''' <summary>
    ''' 角形鋼管のリストＬ断面データサーチ処理
    ''' </summary>
    ''' <param name="AA">AA:外径XL</param>
    ''' <param name="BB">BB:外径YL</param>
    ''' <param name="TT">TT:鋼材厚さt</param>
    ''' <param name="R1">R1:</param>
    ''' <param name="R2">R2:</param>
    ''' <param name="ResetFlag">初回はFalseで登録し、二度目以降はTrueで登録する（無い場合は次回登録）</param>
    ''' <returns></returns>
    Public Shared Function SearchSteelTableRolL(AA As Double, BB As Double, TT As Double, ByRef R1 As Double, ByRef R2 As Double, Optional ResetFlag As Boolean = False) As Boolean
        ' Same cached lookup for the RolL table, held in its own Static list and matched on AA, BB
        ' and Thickness = TT.
        Dim Exist As Boolean = False
        Static RolLx As List(Of FileFormat.RolLxStructure)
        Dim RolLxList As New List(Of FileFormat.RolLxStructure)
        '--------------------------------------------------------------------------------------------------------------------
        '全ての入力データをクリア
        R1 = 0
        R2 = 0
        '--------------------------------------------------------------------------------------------------------------------

        If ResetFlag = True Or RolLx Is Nothing Then
            ' Read failure handling matches the RolC lookup: a dialog, a False return, and a retry
            ' on the next call while RolLx is still Nothing.
            Dim DB As New Database(BasicTool.JobFile, "")

            Dim retInt As Integer
            Dim RolLxArrayList() As FileFormat.RolLxStructure = Nothing
            retInt = DB.ReadTblRolL(RolLxArrayList, False)
            If retInt <> 0 Then
                BasicTool.DbErrorMessageShowDialog("SIRBIM 連携 for Archicad 26", New List(Of String)(New String() {"：" & DB.GetErrorMsg(retInt)}))
                Return False
            End If

            '配列をコレクションに変換
            RolLx = RolLxArrayList.ToList()
            ' Drops element 0 so the cached list starts at the first real entry.
            RolLx.RemoveAt(0)
        End If

        ' Exact Double equality on all three keys; only the first equal row supplies R1 and R2.
        RolLxList = RolLx.FindAll(Function(m) m.AA = AA And m.BB = BB And m.Thickness = TT).ToList()
        If RolLxList.Count > 0 Then
            Exist = True
            R1 = RolLxList(0).R1
            R2 = RolLxList(0).R2
        End If

        Return Exist
    End Function

#End Region
End Class
End Namespace
