' Counts and builds joint geometry for the top or bottom column connection chosen by SetCJJpos.
' AccumulateOffsets walks a fixed sequence of joint entries for the current pattern code. It reads
' each entry through SetDataClass.SetJointData and adds per-entry amounts into the two running
' totals the caller passes in. CollectSegments uses the pattern code, face number and sign marks
' to choose which pair of faces meet and how their corners are numbered, then hands each pair to
' AddSegmentPoints. AddSegmentPoints fills the SX/SY/SZ, SegType, SegCode and SegSide arrays that
' CollectSegments allocates, counting from SegCnt. Both entry methods read pattern and shape codes
' from ColumnCoreSettings with spaces removed.
Namespace App.Geometry
Partial Friend Class PolygonBuilder2

    ''' <summary>
    ''' 接合データ表を追加する（在梁)
    ''' </summary>
    ''' <param name="JOGT">接合データ数</param>
    ''' <param name="JNT">表の行数</param>
    ''' <remarks></remarks>
    Private Shared Sub AccumulateOffsets(ByRef JOGT As Integer, ByRef JNT As Integer)

        ' Only jjp and jz are read after each SetJointData call; the other outputs only fill its
        ' parameter list. These variables are declared once, so a value left by one iteration
        ' stays until the next call overwrites it.
        Dim jp As Integer, jjp As Integer
        Dim ja As Double, jx As Double, jy As Double, jz As Double
        Dim jhp As Integer
        Dim jxe As Double, jye As Double, jze As Double
        Dim jcp As Integer
        Dim jcx As Double, jcy As Double, jcz As Double
        Dim jadd As Integer

        'パラメータの取得
        Dim JPAT As String = ""
        Dim JXS As String = ""
        Dim JYS As String = ""
        Dim JSHRID As String = ""

        ' SCpos 0 selects the top (T) fields and any other value the bottom (B) fields. The same
        ' value goes to every SetJointData call, so the entries read match the shapes chosen here.
        Dim SCpos As Integer = GarroLor.SetDataClass.SetCJJpos()

        ' H, Bタイプの接合符号が入った場所の判別
        Select Case SCpos
            Case 0
                JPAT = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TPat)
                JXS = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TXShape.KEI)
                JYS = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TYShape.KEI)
            Case Else
                JPAT = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BPat)
                JXS = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BXShape.KEI)
                JYS = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BYShape.KEI)
        End Select

        ' Each pattern walks its own sequence of joint entries. For each entry, jadd is added to
        ' JOGT and jjp (possibly doubled or zeroed) is added to JNT, but only when that entry's jz
        ' is positive. P and any unlisted pattern leave both totals unchanged.
        Select Case JPAT
            Case "H"
                'H型鋼
                If JXS = "H" OrElse JXS = "BH" OrElse JXS = "HY" OrElse JXS = "SH" Then
                    ' The X test runs first and the Y test second, so when both shapes are
                    ' H-family the Y direction wins; when neither is, JSHRID stays empty.
                    JSHRID = "X"
                End If
                If JYS = "H" OrElse JYS = "BH" OrElse JYS = "HY" OrElse JYS = "SH" Then
                    JSHRID = "Y"
                End If

                For i As Integer = 0 To 2
                    Call GarroLor.SetDataClass.SetJointData(SCpos, JSHRID, i,
                                                            jp, jjp, ja, jx, jy, jz,
                                                            jhp, jxe, jye, jze,
                                                            jcp, jcx, jcy, jcz)
                    ' Index 0 doubles its row count, index 1 contributes no rows, and index 2 adds
                    ' jjp as returned. Example: if the three calls give jjp 3, 5 and 1 and every
                    ' jz is positive, JOGT grows by 2+4+2 = 8 and JNT by 6+0+1 = 7.
                    Select Case i
                        Case 0
                            jadd = 2
                            jjp = jjp * 2
                        Case 1
                            jadd = 4
                            jjp = 0
                        Case 2
                            jadd = 2
                    End Select
                    If jz > 0 Then
                        JOGT = JOGT + jadd
                        JNT = JNT + jjp
                    End If
                Next

            Case "B"
                'ボックス 中空
                If JXS = "B" Then
                    JSHRID = "X"
                Else
                    JSHRID = "Y"
                End If

                ' Steps 3 and 4 both read entry index 2. That entry is fetched twice and, when its
                ' jz is positive, counted twice, adding 2 to JOGT and its jjp to JNT each time.
                For i As Integer = 1 To 4
                    Dim jidx As Integer = 0
                    Select Case i
                        Case 1
                            jidx = 0
                        Case 2
                            jidx = 1
                        Case 3
                            jidx = 2
                        Case 4
                            jidx = 2
                    End Select
                    Call GarroLor.SetDataClass.SetJointData(SCpos, JSHRID, jidx,
                                                            jp, jjp, ja, jx, jy, jz,
                                                            jhp, jxe, jye, jze,
                                                            jcp, jcx, jcy, jcz)
                    Select Case i
                        Case 1
                            jadd = 2
                            jjp = jjp * jadd
                        Case 2
                            jadd = 4
                            jjp = 0
                        Case 3
                            jadd = 2
                        Case 4
                            jadd = 2
                    End Select
                    If jz > 0 Then
                        JOGT = JOGT + jadd
                        JNT = JNT + jjp
                    End If
                Next

            Case "C"
                ' JSHR1 is set only for an H-family X shape and JSHR2 only for an H-family Y
                ' shape. Either may stay empty and is still passed on as the direction code.
                Dim JSHR1 As String = ""
                Dim JSHR2 As String = ""
                If JXS = "H" OrElse JXS = "BH" OrElse JXS = "HY" OrElse JXS = "SH" Then
                    JSHR1 = "X"
                End If
                If JYS = "H" OrElse JYS = "BH" OrElse JYS = "HY" OrElse JYS = "SH" Then
                    JSHR2 = "Y"
                End If

                ' Steps 1 to 3 read entries 0 to 2 in the first direction and steps 4 to 6 the
                ' same entries in the second. JSHRID is set only at steps 1 and 4 and carries over
                ' to the steps after them.
                For i As Integer = 1 To 6
                    Dim jidx As Integer = 0
                    Select Case i
                        Case 1
                            JSHRID = JSHR1
                            jidx = 0
                        Case 2
                            jidx = 1
                        Case 3
                            jidx = 2
                        Case 4
                            JSHRID = JSHR2
                            jidx = 0
                        Case 5
                            jidx = 1
                        Case 6
                            jidx = 2
                    End Select
                    Call GarroLor.SetDataClass.SetJointData(SCpos, JSHRID, jidx,
                                                            jp, jjp, ja, jx, jy, jz,
                                                            jhp, jxe, jye, jze,
                                                            jcp, jcx, jcy, jcz)
                    ' Both groups follow the same rule: the first entry doubles its rows and adds
                    ' 2, the second adds 4 with no rows, and the third adds 4 with its rows
                    ' unchanged. With every jz positive, JOGT gains 2+4+4 twice, that is 20.
                    Select Case i
                        Case 1
                            jadd = 2
                            jjp = jjp * jadd
                        Case 2
                            jadd = 4
                            jjp = 0
                        Case 3
                            jadd = 4
                        Case 4
                            jadd = 2
                            jjp = jjp * jadd
                        Case 5
                            jadd = 4
                            jjp = 0
                        Case 6
                            jadd = 4
                    End Select
                    If jz > 0 Then
                        JOGT = JOGT + jadd
                        JNT = JNT + jjp
                    End If
                Next

            ' The P pattern adds nothing to either total.
            Case "P"

            Case "T"
                ' Both directions come from one test here. An H-family X shape gives X then Y, and
                ' an H-family Y shape gives Y then X. The Y test runs last, so it wins when both
                ' match; if neither matches, both stay empty.
                Dim JSHR1 As String = ""
                Dim JSHR2 As String = ""
                If JXS = "H" OrElse JXS = "BH" OrElse JXS = "HY" OrElse JXS = "SH" Then
                    JSHR1 = "X"
                    JSHR2 = "Y"
                End If
                If JYS = "H" OrElse JYS = "BH" OrElse JYS = "HY" OrElse JYS = "SH" Then
                    JSHR1 = "Y"
                    JSHR2 = "X"
                End If

                ' The first direction reads four entries (0 to 3) and the second only three (0 to
                ' 2), giving seven steps.
                For i As Integer = 1 To 7
                    Dim jidx As Integer = 0
                    Select Case i
                        Case 1
                            JSHRID = JSHR1
                            jidx = 0
                        Case 2
                            jidx = 1
                        Case 3
                            jidx = 2
                        Case 4
                            jidx = 3
                        Case 5
                            JSHRID = JSHR2
                            jidx = 0
                        Case 6
                            jidx = 1
                        Case 7
                            jidx = 2
                    End Select
                    Call GarroLor.SetDataClass.SetJointData(SCpos, JSHRID, jidx,
                                                            jp, jjp, ja, jx, jy, jz,
                                                            jhp, jxe, jye, jze,
                                                            jcp, jcx, jcy, jcz)
                    ' Only step 1 is doubled. Steps 2 and 6 add no rows, while steps 3, 4, 5 and 7
                    ' add jjp as returned. With every jz positive, JOGT gains 2+4+1+2+1+2+2 = 14.
                    Select Case i
                        Case 1
                            jadd = 2
                            jjp = jjp * jadd
                        Case 2
                            jadd = 4
                            jjp = 0
                        Case 3
                            jadd = 1
                        Case 4
                            jadd = 2
                        Case 5
                            jadd = 1
                        Case 6
                            jadd = 2
                            jjp = 0
                        Case 7
                            jadd = 2
                    End Select
                    If jz > 0 Then
                        JOGT = JOGT + jadd
                        JNT = JNT + jjp
                    End If
                Next

            Case "L"
                ' Direction selection works as for T, but each direction reads only three entries.
                Dim JSHR1 As String = ""
                Dim JSHR2 As String = ""
                If JXS = "H" OrElse JXS = "BH" OrElse JXS = "HY" OrElse JXS = "SH" Then
                    JSHR1 = "X"
                    JSHR2 = "Y"
                End If
                If JYS = "H" OrElse JYS = "BH" OrElse JYS = "HY" OrElse JYS = "SH" Then
                    JSHR1 = "Y"
                    JSHR2 = "X"
                End If

                For i As Integer = 1 To 6
                    Dim jidx As Integer = 0
                    Select Case i
                        Case 1
                            JSHRID = JSHR1
                            jidx = 0
                        Case 2
                            jidx = 1
                        Case 3
                            jidx = 2
                        Case 4
                            JSHRID = JSHR2
                            jidx = 0
                        Case 5
                            jidx = 1
                        Case 6
                            jidx = 2
                    End Select
                    Call GarroLor.SetDataClass.SetJointData(SCpos, JSHRID, jidx,
                                                            jp, jjp, ja, jx, jy, jz,
                                                            jhp, jxe, jye, jze,
                                                            jcp, jcx, jcy, jcz)
                    ' Only step 1 doubles its rows, and steps 2 and 5 add none. Step 4 adds 1 to
                    ' JOGT where step 1 adds 2, so with every jz positive JOGT gains 2+4+2+1+2+2 =
                    ' 13.
                    Select Case i
                        Case 1
                            jadd = 2
                            jjp = jjp * jadd
                        Case 2
                            jadd = 4
                            jjp = 0
                        Case 3
                            jadd = 2
                        Case 4
                            jadd = 1
                        Case 5
                            jadd = 2
                            jjp = 0
                        Case 6
                            jadd = 2
                    End Select
                    If jz > 0 Then
                        JOGT = JOGT + jadd
                        JNT = JNT + jjp
                    End If
                Next

            Case "LX", "LY"
                Dim JSHR1 As String = ""
                Dim JSHR2 As String = ""
                ' For LX and LY the directions come from CT or BT section codes rather than the H
                ' family. JSHR1 and JSHR2 are set independently and may both be empty.
                If JXS = "CT" Or JXS = "BT" Then
                    JSHR1 = "X"
                End If
                If JYS = "CT" Or JYS = "BT" Then
                    JSHR2 = "Y"
                End If

                For i As Integer = 1 To 6
                    Dim jidx As Integer = 0
                    Select Case i
                        Case 1
                            JSHRID = JSHR1
                            jidx = 0
                        Case 2
                            jidx = 1
                        Case 3
                            jidx = 2
                        Case 4
                            JSHRID = JSHR2
                            jidx = 0
                        Case 5
                            jidx = 1
                        Case 6
                            jidx = 2
                    End Select
                    Call GarroLor.SetDataClass.SetJointData(SCpos, JSHRID, jidx,
                                                            jp, jjp, ja, jx, jy, jz,
                                                            jhp, jxe, jye, jze,
                                                            jcp, jcx, jcy, jcz)
                    ' No entry is doubled here. Steps 1, 3, 4 and 6 add jjp as returned, and steps
                    ' 2 and 5 add none. The third entry of the X group adds 3 under LX, and the
                    ' third entry of the Y group adds 3 under LY; otherwise it adds 2. Either way,
                    ' with every jz positive JOGT gains 11.
                    Select Case i
                        Case 1
                            jadd = 1
                        Case 2
                            jadd = 2
                            jjp = 0
                        Case 3
                            If JPAT = "LX" Then
                                jadd = 3
                            Else
                                jadd = 2
                            End If
                        Case 4
                            jadd = 1
                        Case 5
                            jadd = 2
                            jjp = 0
                        Case 6
                            If JPAT = "LY" Then
                                jadd = 3
                            Else
                                jadd = 2
                            End If
                    End Select
                    If jz > 0 Then
                        JOGT = JOGT + jadd
                        JNT = JNT + jjp
                    End If
                Next

        End Select

    End Sub

    ''' <summary>
    ''' 接合部の面データを作成する
    ''' </summary>
    ''' <param name="SCpos">接合符号の位置</param>
    ''' <param name="FaceNo">面番号</param>
    ''' <param name="PX">x座標</param>
    ''' <param name="PY">y座標</param>
    ''' <param name="PZ">z座標</param>
    ''' <param name="SegCnt">作成した面の数</param>
    ''' <param name="SX"></param>
    ''' <param name="SY"></param>
    ''' <param name="SZ"></param>
    ''' <param name="SegType"></param>
    ''' <param name="SegCode"></param>
    ''' <param name="SegSide"></param>
    ''' <remarks></remarks>
    Private Shared Sub CollectSegments(ByVal SCpos As Integer, ByVal FaceNo As Integer, ByVal PX As Double(,), ByVal PY As Double(,), ByVal PZ As Double(,),
                                       ByRef SegCnt As Integer, ByRef SX As Double(,), ByRef SY As Double(,), ByRef SZ As Double(,),
                                       ByRef SegType As Integer(), ByRef SegCode As Integer(), ByRef SegSide As Integer())

        Dim SgV1 As Double, SgV2 As Double, SgV3 As Double, SgV4 As Double

        'パラメータの取得
        Dim JPAT As String = ""
        Dim JTOSI As String = ""
        Dim JXS As String = ""
        Dim JYS As String = ""

        ' Only 0 selects the top fields, as in AccumulateOffsets. JTOSI is read as stored, without
        ' space removal, and is compared with X and Y in the C branch.
        If SCpos = 0 Then
            JPAT = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TPat)
            JXS = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TXShape.KEI)
            JYS = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TYShape.KEI)
        Else
            JPAT = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BPat)
            JXS = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BXShape.KEI)
            JYS = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BYShape.KEI)
        End If
        JTOSI = GarroLor.FileFormat.ColumnCoreSettings.TOSI

        ' Every call replaces the outputs: SegCnt restarts at 0 and each array is newly allocated
        ' with slots 0 to 4, dropping any earlier segments. Segment slots 1 to 4 are used. In SX,
        ' column 0 is a validity marker and columns 1 to 8 hold corner points.
        SegCnt = 0
        SX = New Double(4, 8) {}
        SY = New Double(4, 8) {}
        SZ = New Double(4, 8) {}
        SegType = New Integer(4) {}
        SegCode = New Integer(4) {}
        SegSide = New Integer(4) {}

        Dim Face2 As Integer, Pa2 As Integer, Pb2 As Integer, Pc2 As Integer, Pd2 As Integer
        Dim Pc1 As Integer, Pd1 As Integer, Pa1 As Integer, Pb1 As Integer, JCode As Integer

        ' Both marks start as C before GetSignMarks. The T, LX and LY branches compare the marks
        ' as they stand after that call, and the C branch does not use them.
        Dim SgM1 As String = "C"
        Dim SgM2 As String = "C"
        Call GetSignMarks(SCpos, SgV1, SgM1, SgV2, SgV3, SgM2, SgV4)

        ' Only T, LX, LY and C produce segments, each only for one face number. H, B, P, L and any
        ' other code return with SegCnt 0.
        Select Case JPAT
            Case "H"

            Case "B"

            Case "P"

            Case "T"
                ' Face 3 is joined to face 5. A minus in either mark picks joint code 4 with
                ' corners 1, 4, 2, 3 as a, b, c, d on face 3; otherwise code 2 is used with
                ' corners 3, 2, 4, 1. Face 5 always uses corners 1, 2, 4, 3.
                If FaceNo = 3 Then
                    Face2 = 5
                    Pc2 = 4
                    Pd2 = 3
                    Pa2 = 1
                    Pb2 = 2
                    If SgM2 = "-" Or SgM1 = "-" Then
                        JCode = 4
                        Pa1 = 1
                        Pb1 = 4
                        Pc1 = 2
                        Pd1 = 3
                    Else
                        JCode = 2
                        Pa1 = 3
                        Pb1 = 2
                        Pc1 = 4
                        Pd1 = 1
                    End If
                    Call AddSegmentPoints(JCode, FaceNo, Face2, PX, PY, PZ, Pa1, Pb1, Pc1, Pd1, Pa2, Pb2, Pc2, Pd2, SegCnt, SX, SY, SZ, SegType, SegCode, SegSide)
                End If

            Case "L"

            Case "LX"
                ' Face 2 is joined to face 4. Equal marks give code 4 and differing marks give
                ' code 2, with the same two corner orders as in the T case.
                If FaceNo = 2 Then
                    Face2 = 4
                    Pc2 = 4
                    Pd2 = 3
                    Pa2 = 1
                    Pb2 = 2
                    If SgM1 = SgM2 Then
                        JCode = 4
                        Pa1 = 1
                        Pb1 = 4
                        Pc1 = 2
                        Pd1 = 3
                    Else
                        JCode = 2
                        Pa1 = 3
                        Pb1 = 2
                        Pc1 = 4
                        Pd1 = 1
                    End If
                    Call AddSegmentPoints(JCode, FaceNo, Face2, PX, PY, PZ, Pa1, Pb1, Pc1, Pd1, Pa2, Pb2, Pc2, Pd2, SegCnt, SX, SY, SZ, SegType, SegCode, SegSide)
                End If

            Case "LY"
                ' Face 4 is joined to face 2, with the mark test reversed from LX: equal marks
                ' give code 2 and differing marks code 4.
                If FaceNo = 4 Then
                    Face2 = 2
                    Pc2 = 4
                    Pd2 = 3
                    Pa2 = 1
                    Pb2 = 2
                    If SgM1 = SgM2 Then
                        JCode = 2
                        Pa1 = 3
                        Pb1 = 2
                        Pc1 = 4
                        Pd1 = 1
                    Else
                        JCode = 4
                        Pa1 = 1
                        Pb1 = 4
                        Pc1 = 2
                        Pd1 = 3
                    End If
                    Call AddSegmentPoints(JCode, FaceNo, Face2, PX, PY, PZ, Pa1, Pb1, Pc1, Pd1, Pa2, Pb2, Pc2, Pd2, SegCnt, SX, SY, SZ, SegType, SegCode, SegSide)
                End If

            Case "C"
                ' Only here does one face meet two others: face 3 meets faces 6 and 7 when JTOSI
                ' is X, and face 6 meets faces 3 and 7 when it is Y. The two calls share SegCnt,
                ' so together they can fill all four slots. Any other face or JTOSI value adds
                ' nothing.
                If FaceNo = 3 And JTOSI = "X" Then
                    Face2 = 6
                    JCode = 4
                    Pc2 = 2
                    Pd2 = 1
                    Pa2 = 3
                    Pb2 = 4
                    Pa1 = 1
                    Pb1 = 4
                    Pc1 = 2
                    Pd1 = 3
                    Call AddSegmentPoints(JCode, FaceNo, Face2, PX, PY, PZ, Pa1, Pb1, Pc1, Pd1, Pa2, Pb2, Pc2, Pd2, SegCnt, SX, SY, SZ, SegType, SegCode, SegSide)
                    ' The second call switches both the joint code and the corner order, so the
                    ' pair joined to face 7 gets the opposite code from the first pair.
                    Face2 = 7
                    JCode = 2
                    Pc2 = 4
                    Pd2 = 3
                    Pa2 = 1
                    Pb2 = 2
                    Pa1 = 3
                    Pb1 = 2
                    Pc1 = 4
                    Pd1 = 1
                    Call AddSegmentPoints(JCode, FaceNo, Face2, PX, PY, PZ, Pa1, Pb1, Pc1, Pd1, Pa2, Pb2, Pc2, Pd2, SegCnt, SX, SY, SZ, SegType, SegCode, SegSide)
                ElseIf FaceNo = 6 And JTOSI = "Y" Then
                    Face2 = 3
                    JCode = 2
                    Pc2 = 2
                    Pd2 = 1
                    Pa2 = 3
                    Pb2 = 4
                    Pa1 = 3
                    Pb1 = 2
                    Pc1 = 4
                    Pd1 = 1
                    Call AddSegmentPoints(JCode, FaceNo, Face2, PX, PY, PZ, Pa1, Pb1, Pc1, Pd1, Pa2, Pb2, Pc2, Pd2, SegCnt, SX, SY, SZ, SegType, SegCode, SegSide)
                    Face2 = 7
                    JCode = 4
                    Pc2 = 4
                    Pd2 = 3
                    Pa2 = 1
                    Pb2 = 2
                    Pa1 = 1
                    Pb1 = 4
                    Pc1 = 2
                    Pd1 = 3
                    Call AddSegmentPoints(JCode, FaceNo, Face2, PX, PY, PZ, Pa1, Pb1, Pc1, Pd1, Pa2, Pb2, Pc2, Pd2, SegCnt, SX, SY, SZ, SegType, SegCode, SegSide)
                End If

        End Select

    End Sub

    ''' <summary>
    ''' 面の座標データを追加する
    ''' </summary>
    ''' <param name="JCode">接合符号</param>
    ''' <param name="F1">面番号</param>
    ''' <param name="F2">隣の面番号</param>
    ''' <param name="SegCnt">作成した面の数</param>
    ''' <remarks></remarks>
    Private Shared Sub AddSegmentPoints(ByVal JCode As Integer, ByVal F1 As Integer, ByVal F2 As Integer, ByVal PX As Double(,), ByVal PY As Double(,), ByVal PZ As Double(,),
                                        ByVal Pa1 As Integer, ByVal Pb1 As Integer, ByVal Pc1 As Integer, ByVal Pd1 As Integer,
                                        ByVal Pa2 As Integer, ByVal Pb2 As Integer, ByVal Pc2 As Integer, ByVal Pd2 As Integer,
                                        ByRef SegCnt As Integer, ByRef SX As Double(,), ByRef SY As Double(,), ByRef SZ As Double(,),
                                        ByRef SegType As Integer(), ByRef SegCode As Integer(), ByRef SegSide As Integer())

        ' L1 is the gap between corner c of face F1 and corner a of face F2, and L2 the gap
        ' between corner d of F1 and corner b of F2. A zero gap means those corners coincide, and
        ' no segment is made on that side.
        Dim L1 As Double = 0.0 'ベクトルの長さ
        Dim L2 As Double = 0.0
        L1 = Math.Sqrt((PX(F1, Pc1) - PX(F2, Pa2)) ^ 2 + (PY(F1, Pc1) - PY(F2, Pa2)) ^ 2 + (PZ(F1, Pc1) - PZ(F2, Pa2)) ^ 2)
        L2 = Math.Sqrt((PX(F1, Pd1) - PX(F2, Pb2)) ^ 2 + (PY(F1, Pd1) - PY(F2, Pb2)) ^ 2 + (PZ(F1, Pd1) - PZ(F2, Pb2)) ^ 2)

        ' SegType is written ahead for the slots the segments below will take, and the gaps are
        ' compared exactly, with no tolerance. If one gap is zero, only the next slot is typed,
        ' matching the single segment the other side makes. If both are zero, that slot is typed
        ' but SegCnt does not move. Otherwise the shorter gap's segment gets type 3 and the other
        ' type 2: with L1 = 5 and L2 = 2, the L1 segment gets 2 and the L2 segment 3.
        If L1 = 0 Or L2 = 0 Then
            SegType(SegCnt + 1) = 2
        ElseIf L1 = L2 Then
            SegType(SegCnt + 1) = 2
            SegType(SegCnt + 2) = 2
        ElseIf L1 > L2 Then
            SegType(SegCnt + 1) = 2
            SegType(SegCnt + 2) = 3
        Else
            SegType(SegCnt + 1) = 3
            SegType(SegCnt + 2) = 2
        End If

        Dim NA As Double, NB As Double, NC As Double, ND As Double
        ' The plane of face F1 is computed from its corners a and b and from point b+4, which is
        ' b's counterpart in the second group of four points. The coefficients NA to ND feed both
        ' line-plane intersections below.
        Call GarroLor.CoordTool.CalcMartinNewell(PX(F1, Pa1), PY(F1, Pa1), PZ(F1, Pa1),
                                                PX(F1, Pb1), PY(F1, Pb1), PZ(F1, Pb1),
                                                PX(F1, Pb1 + 4), PY(F1, Pb1 + 4), PZ(F1, Pb1 + 4),
                                                NA, NB, NC, ND)

        Dim CPx As Double, CPy As Double, CPz As Double

        ' The side-0 segment, built per layer, keeps F1's corners c and a and places F2's corner a
        ' in slot d. Slot b gets the point where F2's edge from a to c meets F1's plane.
        If L1 > 0 Then
            SegCnt = SegCnt + 1
            SX(SegCnt, 0) = 8
            SegCode(SegCnt) = JCode
            SegSide(SegCnt) = 0
            ' ofs 0 handles points 1 to 4 and ofs 4 handles points 5 to 8. Corner numbers must
            ' therefore be 1 to 4, and each point array needs columns up to 8.
            For n1 As Integer = 0 To 1
                Dim ofs As Integer = 4 * n1
                SX(SegCnt, Pc1 + ofs) = PX(F1, Pc1 + ofs)
                SY(SegCnt, Pc1 + ofs) = PY(F1, Pc1 + ofs)
                SZ(SegCnt, Pc1 + ofs) = PZ(F1, Pc1 + ofs)
                SX(SegCnt, Pd1 + ofs) = PX(F2, Pa2 + ofs)
                SY(SegCnt, Pd1 + ofs) = PY(F2, Pa2 + ofs)
                SZ(SegCnt, Pd1 + ofs) = PZ(F2, Pa2 + ofs)
                SX(SegCnt, Pa1 + ofs) = PX(F1, Pa1 + ofs)
                SY(SegCnt, Pa1 + ofs) = PY(F1, Pa1 + ofs)
                SZ(SegCnt, Pa1 + ofs) = PZ(F1, Pa1 + ofs)
                If GarroLor.CoordTool.CalcCrossLinePlane(PX(F2, Pa2 + ofs), PY(F2, Pa2 + ofs), PZ(F2, Pa2 + ofs),
                                                        PX(F2, Pc2 + ofs), PY(F2, Pc2 + ofs), PZ(F2, Pc2 + ofs),
                                                        NA, NB, NC, ND, CPx, CPy, CPz) <> -1 Then
                    SX(SegCnt, Pb1 + ofs) = CPx
                    SY(SegCnt, Pb1 + ofs) = CPy
                    SZ(SegCnt, Pb1 + ofs) = CPz
                Else
                    ' A failed intersection (-1) changes the column-0 marker from 8 to 0 and gives
                    ' slot b no value for that layer. The loop still runs the other layer, and a
                    ' later success does not restore the marker.
                    SX(SegCnt, 0) = 0
                End If
            Next
        End If

        ' The side-1 segment mirrors the first. F2's corner b goes into slot c, F1's corner d is
        ' kept, slot a gets the point where F2's edge from b to d meets F1's plane, and F1's
        ' corner b is kept. When L1 is zero, this segment takes the slot that L1's segment would
        ' have used.
        If L2 > 0 Then
            SegCnt = SegCnt + 1
            SX(SegCnt, 0) = 8
            SegCode(SegCnt) = JCode
            SegSide(SegCnt) = 1
            For n2 As Integer = 0 To 1
                Dim ofs As Integer = 4 * n2
                SX(SegCnt, Pc1 + ofs) = PX(F2, Pb2 + ofs)
                SY(SegCnt, Pc1 + ofs) = PY(F2, Pb2 + ofs)
                SZ(SegCnt, Pc1 + ofs) = PZ(F2, Pb2 + ofs)
                SX(SegCnt, Pd1 + ofs) = PX(F1, Pd1 + ofs)
                SY(SegCnt, Pd1 + ofs) = PY(F1, Pd1 + ofs)
                SZ(SegCnt, Pd1 + ofs) = PZ(F1, Pd1 + ofs)
                If GarroLor.CoordTool.CalcCrossLinePlane(PX(F2, Pb2 + ofs), PY(F2, Pb2 + ofs), PZ(F2, Pb2 + ofs),
                                                        PX(F2, Pd2 + ofs), PY(F2, Pd2 + ofs), PZ(F2, Pd2 + ofs),
                                                        NA, NB, NC, ND, CPx, CPy, CPz) <> -1 Then
                    SX(SegCnt, Pa1 + ofs) = CPx
                    SY(SegCnt, Pa1 + ofs) = CPy
                    SZ(SegCnt, Pa1 + ofs) = CPz
                Else
                    SX(SegCnt, 0) = 0
                End If
                SX(SegCnt, Pb1 + ofs) = PX(F1, Pb1 + ofs)
                SY(SegCnt, Pb1 + ofs) = PY(F1, Pb1 + ofs)
                SZ(SegCnt, Pb1 + ofs) = PZ(F1, Pb1 + ofs)
            Next
        End If

    End Sub

End Class
End Namespace
