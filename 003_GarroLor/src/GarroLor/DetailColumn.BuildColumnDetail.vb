' Turns one column polygon entry into a detail record with hoop records, in a fixed order: load
' section and placement data into the shared FileFormat settings, default absent bar sizes and
' hoop counts, build a local frame, write station text, cut back both core ends by inspecting
' connected members, then walk the entry's solids. The frame obs and its inverse carry points
' between world coordinates and the local section coordinates handed to AppendHoopPoints and
' BuildSubHoopShapes. The end checks record which ends were cut in hoopFlag, which both helpers
' receive. _cornerPlate is filled while loading and read later for margins and clearances, so
' loading must come first.
Namespace GarroLor

    Partial Public Class DetailColumn

        ''' <summary>
        ''' Builds _detailResult for one 2102 or 2302 polygon entry. It derives local axes from the
        ''' placement angle, trims the clear core ends against adjoining members, writes station
        ''' text summarising the bars, and adds one hoop record per eligible solid. column is ByRef and
        ''' receives the next Det3DRec when a record is built. The method also writes shared state:
        ''' FileFormat settings, _cornerPlate, _clearance and _offsetY.
        ''' </summary>
        Private Shared Function BuildColumnDetail(ByRef column As FileFormat.Polygon3DArrayxStructure) As Boolean

            ' The function value is reset here but set to True on the last line on every path that
            ' reaches it, so it does not tell a built record from a skipped one; a skipped entry
            ' instead leaves _detailResult as Nothing.
            BuildColumnDetail = False
            ' haisuu starts at 0 and is not changed in this method itself; it is handed to
            ' AppendHoopPoints and BuildSubHoopShapes for each solid whose hoop shape is built.
            Dim haisuu As Integer = 0
            Dim hookKind As Integer = 0
            ' Both hook settings read the same CTopHook value. The top-end cut below consults
            ' hookColumn for 2102 and hookBeam for 2302, and the two map the value 2 differently.
            Dim hookBeam As Integer = JobData.BuildSettings.Rebar.CTopHook
            Dim hookColumn As Integer = JobData.BuildSettings.Rebar.CTopHook
            ' Cleared first so that any entry rejected below (unhandled line ID, failed node
            ' lookup, no bars, or a resumed run at another position) leaves _detailResult as
            ' Nothing.
            _detailResult = Nothing

            '   データの取り出し
            Dim lineID As Integer = column.LineID                         '   線分ロ－カル変数
            Dim solidNum As Integer = column.SolidNum                     '   立体数
            Dim sakuzuflag As Integer = column.SakuzuFlag                 '   作図済フラグ
            Dim haifile As String = column.HaiFile                        '   配置ファイル
            Dim haiRec As Integer = column.HaiRec                         '   配置レコード
            Dim det3drec As Integer = column.Det3DRec                     '   3D部材レコード
            Dim stafile As String = column.StaFile                        '   断面形状ファイル
            Dim staRec As Integer = column.StaRec                         '   断面形状レコード
            Dim buzai1 As Double = column.Buzai1                          '   部材１
            Dim fgoID As Integer = column.JointId
            Dim fgoname As String = column.FgoName
            Dim buzai2 As Double = column.Buzai2                          '   部材２
            ' sinsx to sinez are the real-valued core line taken from column. They drive the local
            ' axes, the end cuts and hoop placement, while the integer node coordinates below give
            ' levels and the record's StartX to EndZ fields.
            Dim sinsx As Double = column.SinSx                            '   芯始点Ｘ
            Dim sinsy As Double = column.SinSy                            '   芯始点Ｙ
            Dim sinsz As Double = column.SinSz                            '   芯始点Ｚ
            Dim sinex As Double = column.SinEx                            '   芯終点Ｘ
            Dim siney As Double = column.SinEy                            '   芯終点Ｙ
            Dim sinez As Double = column.SinEz                            '   芯終点Ｚ

            Dim flg As Boolean

            ' Filled by GetNodeCoordinates. For 2302 the lower node ends up in the st values and
            ' the upper in the en values; for 2102 there is one node and the end is derived from
            ' it.
            Dim stx As Integer, sty As Integer, stz As Integer                                  '   線分始点
            Dim enx As Integer, eny As Integer, enz As Integer                                  '   線分終点
            ' Integer levels compared with JobData.Nspz and Detail3D.ProgressCountC: for 2102 the
            ' node level and one above it, for 2302 the two node levels.
            Dim topz As Integer, btmz As Integer                                                '   天端レベル、下端レベル
            ' headnum stays 0 for 2102. For 2302 it is 3 in a normal run, 2 when resuming at the
            ' bottom level and 1 when resuming at the top; only 1 and 2 later shift hoop start or
            ' end points by half the core length.
            Dim headnum As Integer

            Dim stnomic As Integer
            Dim stnokei As Integer
            Dim stnogai As Integer
            ' hoopFlag collects end-cut bits: 2 when the top end was cut back because nothing
            ' covers it, 1 when the bottom end was; the combined value goes to both hoop helpers.
            Dim hoopFlag As Integer

            Dim mk As String
            Dim store As String

            ' dx, dy, dz is the reference direction from the placement angle. It is crossed with
            ' the core direction to get the local Y axis, both for this core and for the 3002
            ' polygon inside the solid loop.
            Dim dx As Double, dy As Double, dz As Double
            Dim RM As Double, RR As Double
            Dim xx As Double, yy As Double, zz As Double
            Dim ptSx As Double, ptSy As Double, ptSz As Double
            Dim ptEx As Double, ptEy As Double, ptEz As Double
            Dim mvX As Double, mvY As Double, mvZ As Double
            Dim k1 As Integer, k2 As Integer, k3 As Integer, k4 As Integer
            ' signX and signY give the local quadrant of each hoop corner for 8-point solids:
            ' quadrant 0 is (-,-), 1 is (+,-), 2 is (+,+), 3 is (-,+), so the corners run round
            ' the section in turn.
            Dim signX As Double, signY As Double
            Dim PM As Double, QM As Double
            Dim vD As Double, vTen As Double
            Dim o0x, o0y, o0z, o1x, o1y, o1z, o3x, o3y, o3z As Double
            Dim o4x, o4y, o4z, o5x, o5y, o5z, o7x, o7y, o7z As Double

            ' Only line IDs 2102 and 2302 can set flg True, and each case fills the shared
            ' FileFormat section and placement data that all later steps read.
            Select Case lineID
                Case 2102
                    ' For 2102 the section comes from FCCSTA and the placement from the foundation
                    ' hatch data, whose Angle later orients the axes; 2302 uses CCCSTA and
                    ' ColumnCoreHatch with AngleRC instead.
                    FileFormat.ColumnCoreSettings = SetDataClass.SetFCCsta(JobData.FCCSTA(staRec))      '       柱形状データをセット（断面形状レコードの番号）
                    FileFormat.FoundationCoreHatch = SetDataClass.SearchJobDataFCChai(haiRec)            '       柱配置データをセット
                    ' The five Kbr values go to the shared _cornerPlate: U, D, L and R become the
                    ' record margins, M the clearance for PointNum -1 solids, and
                    ' SetBoundaryByQuadrant works from the plate for 8-point solids.
                    _cornerPlate.D = FileFormat.FoundationCoreHatch.Kbr.D
                    _cornerPlate.U = FileFormat.FoundationCoreHatch.Kbr.U
                    _cornerPlate.L = FileFormat.FoundationCoreHatch.Kbr.L
                    _cornerPlate.R = FileFormat.FoundationCoreHatch.Kbr.R
                    _cornerPlate.M = FileFormat.FoundationCoreHatch.Kbr.M
                    Dim KNIN As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.FoundationCoreHatch.NodeID)
                    ' A failed node lookup rejects the entry before any bar counts are checked.
                    If CalcSub.GetNodeCoordinates(KNIN, stx, sty, stz, "", "", "") = True Then

                        ' A 2102 entry has a single node, so it is treated as one level high: topz
                        ' is stz + 1 and the end repeats the node's X and Y one level up.
                        topz = stz + 1
                        btmz = stz

                        ' Called only for 2102, with the end Z passed first; every later read of
                        ' sinez and sinsz comes after this call.
                        GetZRange(column, sinez, sinsz)

                        enx = stx
                        eny = sty
                        enz = stz + 1

                        flg = True

                        ' stnomic counts every bar in the section. When KEIJYO is "0" only the
                        ' x-direction fields of TKIN, BKIN, TSIN and BSIN count; otherwise the y
                        ' fields are added too. For example TKIN.x1futo 4 and BKIN.x1futo 4 with
                        ' KEIJYO "0" give 8.
                        If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                            stnomic = 0
                            stnomic += FileFormat.ColumnCoreSettings.TKIN.x1futo + FileFormat.ColumnCoreSettings.TKIN.x1hoso + FileFormat.ColumnCoreSettings.TKIN.x2futo + FileFormat.ColumnCoreSettings.TKIN.x2hoso
                            stnomic += FileFormat.ColumnCoreSettings.BKIN.x1futo + FileFormat.ColumnCoreSettings.BKIN.x1hoso + FileFormat.ColumnCoreSettings.BKIN.x2futo + FileFormat.ColumnCoreSettings.BKIN.x2hoso
                            stnomic += FileFormat.ColumnCoreSettings.TSIN.xfuto + FileFormat.ColumnCoreSettings.TSIN.xhoso
                            stnomic += FileFormat.ColumnCoreSettings.BSIN.xfuto + FileFormat.ColumnCoreSettings.BSIN.xhoso
                        Else
                            stnomic = 0
                            stnomic += FileFormat.ColumnCoreSettings.TKIN.x1futo + FileFormat.ColumnCoreSettings.TKIN.x1hoso + FileFormat.ColumnCoreSettings.TKIN.x2futo + FileFormat.ColumnCoreSettings.TKIN.x2hoso
                            stnomic += FileFormat.ColumnCoreSettings.TKIN.y1futo + FileFormat.ColumnCoreSettings.TKIN.y1hoso + FileFormat.ColumnCoreSettings.TKIN.y2futo + FileFormat.ColumnCoreSettings.TKIN.y2hoso
                            stnomic += FileFormat.ColumnCoreSettings.BKIN.x1futo + FileFormat.ColumnCoreSettings.BKIN.x1hoso + FileFormat.ColumnCoreSettings.BKIN.x2futo + FileFormat.ColumnCoreSettings.BKIN.x2hoso
                            stnomic += FileFormat.ColumnCoreSettings.BKIN.y1futo + FileFormat.ColumnCoreSettings.BKIN.y1hoso + FileFormat.ColumnCoreSettings.BKIN.y2futo + FileFormat.ColumnCoreSettings.BKIN.y2hoso
                            stnomic += FileFormat.ColumnCoreSettings.TSIN.xfuto + FileFormat.ColumnCoreSettings.TSIN.xhoso + FileFormat.ColumnCoreSettings.TSIN.yfuto + FileFormat.ColumnCoreSettings.TSIN.yhoso
                            stnomic += FileFormat.ColumnCoreSettings.BSIN.xfuto + FileFormat.ColumnCoreSettings.BSIN.xhoso + FileFormat.ColumnCoreSettings.BSIN.yfuto + FileFormat.ColumnCoreSettings.BSIN.yhoso
                        End If

                        ' A section with no bars at all yields no record.
                        If stnomic = 0 Then
                            flg = False
                        Else
                            flg = True
                        End If

                    Else
                        flg = False
                    End If

                ' 2302 entries have separate bottom and top nodes, and the section and placement
                ' come from the column tables.
                Case 2302
                    FileFormat.ColumnCoreSettings = SetDataClass.SetCCCsta(JobData.CCCSTA(staRec))      '   柱形状データをセット（断面形状レコードの番号）
                    FileFormat.ColumnCoreHatch = SetDataClass.SearchJobDataCChai(haiRec)             '   柱配置データをセット
                    _cornerPlate.D = FileFormat.ColumnCoreHatch.Kbr.D
                    _cornerPlate.U = FileFormat.ColumnCoreHatch.Kbr.U
                    _cornerPlate.L = FileFormat.ColumnCoreHatch.Kbr.L
                    _cornerPlate.R = FileFormat.ColumnCoreHatch.Kbr.R
                    _cornerPlate.M = FileFormat.ColumnCoreHatch.Kbr.M

                    ' BNodeID supplies the st values and TNodeID the en values; both lookups must
                    ' succeed, or Exit Select leaves flg False.
                    Dim vKNIN As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)
                    Dim vKNIN2 As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)
                    flg = True
                    If CalcSub.GetNodeCoordinates(vKNIN, stx, sty, stz, "", "", "") = False Then
                        flg = False
                    End If
                    If CalcSub.GetNodeCoordinates(vKNIN2, enx, eny, enz, "", "", "") = False Then
                        flg = False
                    End If
                    If flg = False Then
                        Exit Select
                    End If
                    ' The nodes are ordered so the start is the lower one: a bottom node at level
                    ' 5 and a top node at level 3 are swapped, leaving stz 3 and enz 5.
                    If stz > enz Then
                        CoordTool.SwapValue(stx, enx)
                        CoordTool.SwapValue(sty, eny)
                        CoordTool.SwapValue(stz, enz)
                    End If
                    topz = enz
                    ' An end level of 0 is read as unset, and the top then becomes one above the
                    ' start.
                    If topz = 0 Then topz = stz + 1
                    btmz = stz
                    If btmz = 0 Then btmz = stz

                    ' And binds tighter than Or, so this reads (aborted and this entry's X, Y and
                    ' bottom or top level match the progress counters) or not aborted. A normal
                    ' run accepts every 2302 entry; a resumed run accepts only the entry at the
                    ' stored position.
                    If Detail3D.IsAborted And Detail3D.ProgressCountA = stx And Detail3D.ProgressCountB = sty And (Detail3D.ProgressCountC = btmz Or Detail3D.ProgressCountC = topz) Or Not Detail3D.IsAborted Then

                        ' When resuming, the bottom-level match is tested first, so an entry whose
                        ' btmz and topz are equal gets headnum 2.
                        If Not Detail3D.IsAborted Then
                            headnum = 3
                        ElseIf Detail3D.ProgressCountC = btmz Then
                            headnum = 2
                        ElseIf Detail3D.ProgressCountC = topz Then
                            headnum = 1
                        End If

                        If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                            stnomic = 0
                            stnomic += FileFormat.ColumnCoreSettings.TKIN.x1futo + FileFormat.ColumnCoreSettings.TKIN.x1hoso + FileFormat.ColumnCoreSettings.TKIN.x2futo + FileFormat.ColumnCoreSettings.TKIN.x2hoso
                            stnomic += FileFormat.ColumnCoreSettings.BKIN.x1futo + FileFormat.ColumnCoreSettings.BKIN.x1hoso + FileFormat.ColumnCoreSettings.BKIN.x2futo + FileFormat.ColumnCoreSettings.BKIN.x2hoso
                            stnomic += FileFormat.ColumnCoreSettings.TSIN.xfuto + FileFormat.ColumnCoreSettings.TSIN.xhoso
                            stnomic += FileFormat.ColumnCoreSettings.BSIN.xfuto + FileFormat.ColumnCoreSettings.BSIN.xhoso
                        Else
                            stnomic = 0
                            stnomic += FileFormat.ColumnCoreSettings.TKIN.x1futo + FileFormat.ColumnCoreSettings.TKIN.x1hoso + FileFormat.ColumnCoreSettings.TKIN.x2futo + FileFormat.ColumnCoreSettings.TKIN.x2hoso
                            stnomic += FileFormat.ColumnCoreSettings.TKIN.y1futo + FileFormat.ColumnCoreSettings.TKIN.y1hoso + FileFormat.ColumnCoreSettings.TKIN.y2futo + FileFormat.ColumnCoreSettings.TKIN.y2hoso
                            stnomic += FileFormat.ColumnCoreSettings.BKIN.x1futo + FileFormat.ColumnCoreSettings.BKIN.x1hoso + FileFormat.ColumnCoreSettings.BKIN.x2futo + FileFormat.ColumnCoreSettings.BKIN.x2hoso
                            stnomic += FileFormat.ColumnCoreSettings.BKIN.y1futo + FileFormat.ColumnCoreSettings.BKIN.y1hoso + FileFormat.ColumnCoreSettings.BKIN.y2futo + FileFormat.ColumnCoreSettings.BKIN.y2hoso
                            stnomic += FileFormat.ColumnCoreSettings.TSIN.xfuto + FileFormat.ColumnCoreSettings.TSIN.xhoso + FileFormat.ColumnCoreSettings.TSIN.yfuto + FileFormat.ColumnCoreSettings.TSIN.yhoso
                            stnomic += FileFormat.ColumnCoreSettings.BSIN.xfuto + FileFormat.ColumnCoreSettings.BSIN.xhoso + FileFormat.ColumnCoreSettings.BSIN.yfuto + FileFormat.ColumnCoreSettings.BSIN.yhoso
                        End If

                        If stnomic = 0 Then
                            flg = False
                        Else
                            flg = True
                        End If

                    Else
                        flg = False
                    End If

                ' Any other line ID is skipped without touching the shared settings.
                Case Else
                    flg = False
            End Select


            ' Everything from here to the end of this block runs only for accepted entries and
            ' ends by advancing column.Det3DRec.
            If flg = True Then

                hoopFlag = 0
                stnomic = 0
                ' Bar sizes are text like "D25": Mid from the second character then Val gives 25.
                ' When TKIN has bars but its size yields 0 (for example "" or "D"), the size
                ' becomes "D13"; HKEI gets the same rule below, while BKIN sizes get no default.
                stnomic = stnomic + FileFormat.ColumnCoreSettings.TKIN.x1futo + FileFormat.ColumnCoreSettings.TKIN.x2futo + FileFormat.ColumnCoreSettings.TKIN.y1futo + FileFormat.ColumnCoreSettings.TKIN.y2futo

                If stnomic > 0 And Val(Mid(FileFormat.ColumnCoreSettings.TKIN.FKEI, 2)) = 0 Then
                    FileFormat.ColumnCoreSettings.TKIN.FKEI = "D13"
                End If

                ' Unlike TKIN, a TSIN size that yields 0 gets no default; its bars are just left
                ' out of the count.
                stnokei = 0
                stnokei = stnokei + FileFormat.ColumnCoreSettings.TSIN.xfuto + FileFormat.ColumnCoreSettings.TSIN.yfuto

                If stnokei > 0 And Val(Mid(FileFormat.ColumnCoreSettings.TSIN.FKEI, 2)) = 0 Then
                    stnokei = 0
                End If

                ' stnogai ends as the TSIN main plus secondary count, each part kept only when its
                ' size has a diameter. Example: xfuto 2 and yfuto 2 with "D22" and no secondary
                ' bars give 4. A positive value later skips the 3002 lookup and routes hoops to
                ' BuildSubHoopShapes.
                stnogai = stnokei

                stnomic = 0
                stnomic = stnomic + FileFormat.ColumnCoreSettings.TKIN.x1hoso + FileFormat.ColumnCoreSettings.TKIN.x2hoso + FileFormat.ColumnCoreSettings.TKIN.y1hoso + FileFormat.ColumnCoreSettings.TKIN.y2hoso

                If stnomic > 0 And Val(Mid(FileFormat.ColumnCoreSettings.TKIN.HKEI, 2)) = 0 Then
                    FileFormat.ColumnCoreSettings.TKIN.HKEI = "D13"
                End If

                stnokei = 0
                stnokei = stnokei + FileFormat.ColumnCoreSettings.TSIN.xhoso + FileFormat.ColumnCoreSettings.TSIN.yhoso

                If stnokei > 0 And Val(Mid(FileFormat.ColumnCoreSettings.TSIN.HKEI, 2)) = 0 Then
                    stnokei = 0
                End If

                stnogai += stnokei

                ' Hoop defaults apply only when a pitch is set: a size without digits becomes
                ' "D13", and a zero count along X or Y becomes 2. SplitNumericSuffix returns the
                ' letter part and puts the digits into store.
                If FileFormat.ColumnCoreSettings.THOOP.PIT > 0 Then
                    store = ""
                    mk = Detail3D.SplitNumericSuffix(FileFormat.ColumnCoreSettings.THOOP.KEI, store)
                    If Val(store) = 0# Then
                        FileFormat.ColumnCoreSettings.THOOP.KEI = "D13"
                    End If
                    If FileFormat.ColumnCoreSettings.THOOP.XNUM = 0 Then
                        FileFormat.ColumnCoreSettings.THOOP.XNUM = 2
                    End If
                    If FileFormat.ColumnCoreSettings.THOOP.YNUM = 0 Then
                        FileFormat.ColumnCoreSettings.THOOP.YNUM = 2
                    End If
                End If

                ' The same defaults for BHOOP, the hoop set used for every hoop record this method
                ' creates.
                If FileFormat.ColumnCoreSettings.BHOOP.PIT > 0 Then
                    store = ""
                    mk = Detail3D.SplitNumericSuffix(FileFormat.ColumnCoreSettings.BHOOP.KEI, store)
                    If Val(store) = 0# Then
                        FileFormat.ColumnCoreSettings.BHOOP.KEI = "D13"
                    End If
                    If FileFormat.ColumnCoreSettings.BHOOP.XNUM = 0 Then
                        FileFormat.ColumnCoreSettings.BHOOP.XNUM = 2
                    End If
                    If FileFormat.ColumnCoreSettings.BHOOP.YNUM = 0 Then
                        FileFormat.ColumnCoreSettings.BHOOP.YNUM = 2
                    End If
                End If

                ' Turns the entry's placement angle into the reference vector dx, dy, dz, which
                ' fixes which way local X and Y face around the core.
                If lineID = 2302 Then
                    CoordTool.AxisRotate(1000, 0, 0, 0, 0, 0, 0, 0, 1000, FileFormat.ColumnCoreHatch.AngleRC, dx, dy, dz)
                Else
                    CoordTool.AxisRotate(1000, 0, 0, 0, 0, 0, 0, 0, 1000, FileFormat.FoundationCoreHatch.Angle, dx, dy, dz)
                End If

                ' obs is a 4x4 world-to-local transform with index 0 unused. Rows 1 to 3 are the
                ' unit local X, Y and Z axes, and column 4 holds -(axis · core start), so the core
                ' start maps to the local origin. invObs below is its inverse and maps local points
                ' back to world.
                Dim obs(4, 4) As Double

                ' Row 3 starts as the raw core direction, end minus start, and is normalised with
                ' the other rows below.
                obs(3, 1) = sinex - sinsx
                obs(3, 2) = siney - sinsy
                obs(3, 3) = sinez - sinsz

                ' (va, vb, vc) is the reference vector crossed with the core direction,
                ' perpendicular to both, and becomes local Y. For a vertical core of length L and
                ' reference (1000, 0, 0) it is (0, -1000L, 0), flipped below to (0, 1000L, 0), so
                ' local Y is world +Y.
                Dim va As Double = dy * obs(3, 3) - dz * obs(3, 2)
                Dim vb As Double = dz * obs(3, 1) - dx * obs(3, 3)
                Dim vc As Double = dx * obs(3, 2) - dy * obs(3, 1)

                ' Flipping on a negative world Y component fixes the axis sign whichever way the
                ' core runs; when vb is exactly 0 nothing is flipped.
                If vb < 0 Then
                    va = -va
                    vb = -vb
                    vc = -vc
                End If

                ' (vp, vq, vr) is local Y crossed with the core direction, giving local X; in the
                ' vertical example it is (1000L², 0, 0), so local X is world +X.
                Dim vp As Double = vb * obs(3, 3) - vc * obs(3, 2)
                Dim vq As Double = vc * obs(3, 1) - va * obs(3, 3)
                Dim vr As Double = va * obs(3, 2) - vb * obs(3, 1)

                ' The same sign rule for X, keyed on its world X component.
                If vp < 0 Then
                    vp = -vp
                    vq = -vq
                    vr = -vr
                End If

                obs(1, 1) = vp : obs(1, 2) = vq : obs(1, 3) = vr
                obs(2, 1) = va : obs(2, 2) = vb : obs(2, 3) = vc

                ' Each row is divided by its length. A zero-length core, or one parallel to the
                ' reference vector, makes that length 0, and Double division then gives NaN or
                ' infinity rather than an exception.
                For axisNo As Integer = 1 To 3
                    RM = Math.Sqrt(obs(axisNo, 1) * obs(axisNo, 1) + obs(axisNo, 2) * obs(axisNo, 2) + obs(axisNo, 3) * obs(axisNo, 3))
                    obs(axisNo, 1) = obs(axisNo, 1) / RM
                    obs(axisNo, 2) = obs(axisNo, 2) / RM
                    obs(axisNo, 3) = obs(axisNo, 3) / RM
                Next

                obs(1, 4) = -(sinsx * obs(1, 1) + sinsy * obs(1, 2) + sinsz * obs(1, 3))
                obs(2, 4) = -(sinsx * obs(2, 1) + sinsy * obs(2, 2) + sinsz * obs(2, 3))
                obs(3, 4) = -(sinsx * obs(3, 1) + sinsy * obs(3, 2) + sinsz * obs(3, 3))

                Dim invObs(4, 4) As Double
                ' invObs is computed once and used for every local-to-world conversion in the
                ' solid loop.
                CoordTool.InverseMatrix(obs, invObs)

                Dim sttop As String
                Dim stbtm As String

                ' Each string is the two hoop counts as two digits each, followed by TYPS with
                ' spaces removed: XNUM 2, YNUM 3 and TYPS "S" give "0203S". stbtm, from THOOP,
                ' goes into StationName1, and sttop, from BHOOP, into StationName2.
                sttop = Format(FileFormat.ColumnCoreSettings.BHOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BHOOP.YNUM, "00") & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.TYPS)
                stbtm = Format(FileFormat.ColumnCoreSettings.THOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.THOOP.YNUM, "00") & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.TYPS)

                ' For TypeRC "A" the second intermediate bar set is overwritten by the first, so
                ' StationName2 and every later step see BSIN equal to TSIN.
                If FileFormat.ColumnCoreSettings.TypeRC = "A" Then
                    FileFormat.ColumnCoreSettings.BSIN.FKEI = FileFormat.ColumnCoreSettings.TSIN.FKEI
                    FileFormat.ColumnCoreSettings.BSIN.HKEI = FileFormat.ColumnCoreSettings.TSIN.HKEI
                    FileFormat.ColumnCoreSettings.BSIN.xfuto = FileFormat.ColumnCoreSettings.TSIN.xfuto
                    FileFormat.ColumnCoreSettings.BSIN.xhoso = FileFormat.ColumnCoreSettings.TSIN.xhoso
                    FileFormat.ColumnCoreSettings.BSIN.yfuto = FileFormat.ColumnCoreSettings.TSIN.yfuto
                    FileFormat.ColumnCoreSettings.BSIN.yhoso = FileFormat.ColumnCoreSettings.TSIN.yhoso
                    FileFormat.ColumnCoreSettings.BSIN.Dsx = FileFormat.ColumnCoreSettings.TSIN.Dsx
                    FileFormat.ColumnCoreSettings.BSIN.Dsy = FileFormat.ColumnCoreSettings.TSIN.Dsy
                End If

                ' A fresh record per accepted entry; fields not set here keep their defaults until
                ' the solid loop adds hoop records.
                _detailResult = New FileFormat.Detail3DArrayxStructure
                _detailResult.BzType = 1

                _detailResult.Fugo = fgoname

                _detailResult.HaiRec = haiRec
                ' The integer node coordinates become the record's start and end.
                _detailResult.StartX = stx
                _detailResult.StartY = sty
                _detailResult.STZ = stz
                _detailResult.EndX = enx
                _detailResult.EndY = eny
                _detailResult.EndZ = enz

                ' Provisional core ends, replaced further down by the level-cut ends.
                _detailResult.StPos.X = sinsx
                _detailResult.StPos.Y = sinsy
                _detailResult.StPos.Z = sinsz
                _detailResult.EdPos.X = sinex
                _detailResult.EdPos.Y = siney
                _detailResult.EdPos.Z = sinez

                ' Only the unit X and Y axes are stored; the core direction follows from the start
                ' and end positions.
                _detailResult.XVec.X = obs(1, 1)
                _detailResult.XVec.Y = obs(1, 2)
                _detailResult.XVec.Z = obs(1, 3)
                _detailResult.YVec.X = obs(2, 1)
                _detailResult.YVec.Y = obs(2, 2)
                _detailResult.YVec.Z = obs(2, 3)

                _detailResult.StationName1 = ""
                ' StationName1 holds 23 comma-separated fields: Fugo, KEIJYO, DX, DY, the two TKIN
                ' sizes and eight counts, the THOOP size, stbtm and pitch, then the two TSIN sizes
                ' and four counts. Format with an empty pattern writes the plain number.
                _detailResult.StationName1 = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.Fugo) & "," & FileFormat.ColumnCoreSettings.KEIJYO & "," & Format(FileFormat.ColumnCoreSettings.DX, "") & "," & Format(FileFormat.ColumnCoreSettings.DY, "")
                _detailResult.StationName1 += "," & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) & "," & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
                _detailResult.StationName1 += "," & Format(FileFormat.ColumnCoreSettings.TKIN.x1futo, "") & "," & Format(FileFormat.ColumnCoreSettings.TKIN.x1hoso, "")
                _detailResult.StationName1 += "," & Format(FileFormat.ColumnCoreSettings.TKIN.x2futo, "") & "," & Format(FileFormat.ColumnCoreSettings.TKIN.x2hoso, "")
                _detailResult.StationName1 += "," & Format(FileFormat.ColumnCoreSettings.TKIN.y1futo, "") & "," & Format(FileFormat.ColumnCoreSettings.TKIN.y1hoso, "")
                _detailResult.StationName1 += "," & Format(FileFormat.ColumnCoreSettings.TKIN.y2futo, "") & "," & Format(FileFormat.ColumnCoreSettings.TKIN.y2hoso, "")
                _detailResult.StationName1 += "," & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI) & "," & SCLib4.RemoveSpaces(stbtm) & "," & Format(FileFormat.ColumnCoreSettings.THOOP.PIT, "")
                _detailResult.StationName1 += "," & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TSIN.FKEI) & "," & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TSIN.HKEI)
                _detailResult.StationName1 += "," & Format(FileFormat.ColumnCoreSettings.TSIN.xfuto, "") & "," & Format(FileFormat.ColumnCoreSettings.TSIN.xhoso, "")
                _detailResult.StationName1 += "," & Format(FileFormat.ColumnCoreSettings.TSIN.yfuto, "") & "," & Format(FileFormat.ColumnCoreSettings.TSIN.yhoso, "")

                _detailResult.StationName2 = ""
                ' StationName2 has the same 23-field layout, built from BKIN, BHOOP with sttop,
                ' and BSIN.
                _detailResult.StationName2 = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.Fugo) & "," & FileFormat.ColumnCoreSettings.KEIJYO & "," & Format(FileFormat.ColumnCoreSettings.DX, "") & "," & Format(FileFormat.ColumnCoreSettings.DY, "")
                _detailResult.StationName2 += "," & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) & "," & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
                _detailResult.StationName2 += "," & Format(FileFormat.ColumnCoreSettings.BKIN.x1futo, "") & "," & Format(FileFormat.ColumnCoreSettings.BKIN.x1hoso, "")
                _detailResult.StationName2 += "," & Format(FileFormat.ColumnCoreSettings.BKIN.x2futo, "") & "," & Format(FileFormat.ColumnCoreSettings.BKIN.x2hoso, "")
                _detailResult.StationName2 += "," & Format(FileFormat.ColumnCoreSettings.BKIN.y1futo, "") & "," & Format(FileFormat.ColumnCoreSettings.BKIN.y1hoso, "")
                _detailResult.StationName2 += "," & Format(FileFormat.ColumnCoreSettings.BKIN.y2futo, "") & "," & Format(FileFormat.ColumnCoreSettings.BKIN.y2hoso, "")
                _detailResult.StationName2 += "," & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI) & "," & SCLib4.RemoveSpaces(sttop) & "," & Format(FileFormat.ColumnCoreSettings.BHOOP.PIT, "")
                _detailResult.StationName2 += "," & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BSIN.FKEI) & "," & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BSIN.HKEI)
                _detailResult.StationName2 += "," & Format(FileFormat.ColumnCoreSettings.BSIN.xfuto, "") & "," & Format(FileFormat.ColumnCoreSettings.BSIN.xhoso, "")
                _detailResult.StationName2 += "," & Format(FileFormat.ColumnCoreSettings.BSIN.yfuto, "") & "," & Format(FileFormat.ColumnCoreSettings.BSIN.yhoso, "")

                ' StationName3 summarises eight bar groups, BKIN x1, x2, y1, y2 then TKIN x1, x2,
                ' y1, y2, one comma-separated entry per group.
                _detailResult.StationName3 = ""

                ' A group's count is read only when its size text is not blank. Both counts
                ' nonzero give "count-FKEI/count-HKEI", otherwise the positive one alone: x1futo 4
                ' with "D25" and x1hoso 2 with "D13" give "4-D25/2-D13", and with x1hoso 0 just
                ' "4-D25".
                Dim futoCount As Integer = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) <> "" Then
                    futoCount = FileFormat.ColumnCoreSettings.BKIN.x1futo
                End If
                Dim hosoCount As Integer = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI) <> "" Then
                    hosoCount = FileFormat.ColumnCoreSettings.BKIN.x1hoso
                End If
                ' The separator is added whenever earlier text exists, before knowing whether this
                ' group writes anything, so a bar-less group after a written one leaves two commas
                ' in a row or a trailing comma.
                If _detailResult.StationName3 <> "" Then
                    _detailResult.StationName3 += ","
                End If
                If futoCount <> 0 And hosoCount <> 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) & "/" & Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
                ElseIf futoCount > 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI)
                ElseIf hosoCount > 0 Then
                    _detailResult.StationName3 += Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
                End If

                futoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) <> "" Then
                    futoCount = FileFormat.ColumnCoreSettings.BKIN.x2futo
                End If
                hosoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI) <> "" Then
                    hosoCount = FileFormat.ColumnCoreSettings.BKIN.x2hoso
                End If
                If _detailResult.StationName3 <> "" Then
                    _detailResult.StationName3 += ","
                End If
                If futoCount <> 0 And hosoCount <> 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) & "/" & Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
                ElseIf futoCount > 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI)
                ElseIf hosoCount > 0 Then
                    _detailResult.StationName3 += Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
                End If

                futoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) <> "" Then
                    futoCount = FileFormat.ColumnCoreSettings.BKIN.y1futo
                End If
                hosoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI) <> "" Then
                    hosoCount = FileFormat.ColumnCoreSettings.BKIN.y1hoso
                End If
                If _detailResult.StationName3 <> "" Then
                    _detailResult.StationName3 += ","
                End If
                If futoCount <> 0 And hosoCount <> 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) & "/" & Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
                ElseIf futoCount > 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI)
                ElseIf hosoCount > 0 Then
                    _detailResult.StationName3 += Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
                End If

                futoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) <> "" Then
                    futoCount = FileFormat.ColumnCoreSettings.BKIN.y2futo
                End If
                hosoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI) <> "" Then
                    hosoCount = FileFormat.ColumnCoreSettings.BKIN.y2hoso
                End If
                If _detailResult.StationName3 <> "" Then
                    _detailResult.StationName3 += ","
                End If
                If futoCount <> 0 And hosoCount <> 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI) & "/" & Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
                ElseIf futoCount > 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI)
                ElseIf hosoCount > 0 Then
                    _detailResult.StationName3 += Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI)
                End If

                ' The four TKIN groups follow the same pattern; TKIN.FKEI and HKEI may already
                ' carry the "D13" default set earlier.
                futoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) <> "" Then
                    futoCount = FileFormat.ColumnCoreSettings.TKIN.x1futo
                End If
                hosoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI) <> "" Then
                    hosoCount = FileFormat.ColumnCoreSettings.TKIN.x1hoso
                End If
                If _detailResult.StationName3 <> "" Then
                    _detailResult.StationName3 += ","
                End If
                If futoCount <> 0 And hosoCount <> 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) & "/" & Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
                ElseIf futoCount > 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI)
                ElseIf hosoCount > 0 Then
                    _detailResult.StationName3 += Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
                End If

                futoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) <> "" Then
                    futoCount = FileFormat.ColumnCoreSettings.TKIN.x2futo
                End If
                hosoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI) <> "" Then
                    hosoCount = FileFormat.ColumnCoreSettings.TKIN.x2hoso
                End If
                If _detailResult.StationName3 <> "" Then
                    _detailResult.StationName3 += ","
                End If
                If futoCount <> 0 And hosoCount <> 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) & "/" & Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
                ElseIf futoCount > 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI)
                ElseIf hosoCount > 0 Then
                    _detailResult.StationName3 += Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
                End If

                futoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) <> "" Then
                    futoCount = FileFormat.ColumnCoreSettings.TKIN.y1futo
                End If
                hosoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI) <> "" Then
                    hosoCount = FileFormat.ColumnCoreSettings.TKIN.y1hoso
                End If
                If _detailResult.StationName3 <> "" Then
                    _detailResult.StationName3 += ","
                End If
                If futoCount <> 0 And hosoCount <> 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) & "/" & Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
                ElseIf futoCount > 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI)
                ElseIf hosoCount > 0 Then
                    _detailResult.StationName3 += Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
                End If

                futoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) <> "" Then
                    futoCount = FileFormat.ColumnCoreSettings.TKIN.y2futo
                End If
                hosoCount = 0
                If SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI) <> "" Then
                    hosoCount = FileFormat.ColumnCoreSettings.TKIN.y2hoso
                End If
                If _detailResult.StationName3 <> "" Then
                    _detailResult.StationName3 += ","
                End If
                If futoCount <> 0 And hosoCount <> 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI) & "/" & Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
                ElseIf futoCount > 0 Then
                    _detailResult.StationName3 += Format(futoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI)
                ElseIf hosoCount > 0 Then
                    _detailResult.StationName3 += Format(hosoCount, "") & "-" & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI)
                End If

                ' SectionShape is 1 when KEIJYO is "0" and 0 for any other value.
                _detailResult.SectionShape = 0
                If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                    _detailResult.SectionShape = 1
                End If

                ' Danm has slots 0 to 3; slot 0 is left Nothing and slots 1 to 3 all receive the
                ' same DX by DY section.
                _detailResult.Danm = New FileFormat.Detail3DArrayxStructure.Detail3DArrayxDanm(3) {}
                _detailResult.Danm(1) = New FileFormat.Detail3DArrayxStructure.Detail3DArrayxDanm
                _detailResult.Danm(1).Width = FileFormat.ColumnCoreSettings.DX
                _detailResult.Danm(1).Depth = FileFormat.ColumnCoreSettings.DY
                _detailResult.Danm(2) = New FileFormat.Detail3DArrayxStructure.Detail3DArrayxDanm
                _detailResult.Danm(2).Width = FileFormat.ColumnCoreSettings.DX
                _detailResult.Danm(2).Depth = FileFormat.ColumnCoreSettings.DY
                _detailResult.Danm(3) = New FileFormat.Detail3DArrayxStructure.Detail3DArrayxDanm
                _detailResult.Danm(3).Width = FileFormat.ColumnCoreSettings.DX
                _detailResult.Danm(3).Depth = FileFormat.ColumnCoreSettings.DY

                ' CInt rounds halves to even, so a plate value of 12.5 becomes 12 and 13.5 becomes
                ' 14.
                _detailResult.Margin.Top = CInt(_cornerPlate.U)
                _detailResult.Margin.Btm = CInt(_cornerPlate.D)
                _detailResult.Margin.Lft = CInt(_cornerPlate.L)
                _detailResult.Margin.Rgt = CInt(_cornerPlate.R)

                ' Four points at the core start: half the width (buzai1) along plus and minus
                ' local X and half the depth (buzai2) along plus and minus local Y, the midpoints
                ' of the section's sides.
                Dim aPoint As Detail3D.Polygon3DStructure_Dbl()
                ReDim aPoint(3)
                CoordTool.CalcMove3D(sinsx, sinsy, sinsz, 0, 0, 0, obs(1, 1), obs(1, 2), obs(1, 3), buzai1 / 2, aPoint(0).X, aPoint(0).Y, aPoint(0).Z)
                CoordTool.CalcMove3D(sinsx, sinsy, sinsz, 0, 0, 0, obs(1, 1), obs(1, 2), obs(1, 3), -buzai1 / 2, aPoint(1).X, aPoint(1).Y, aPoint(1).Z)
                CoordTool.CalcMove3D(sinsx, sinsy, sinsz, 0, 0, 0, obs(2, 1), obs(2, 2), obs(2, 3), buzai2 / 2, aPoint(2).X, aPoint(2).Y, aPoint(2).Z)
                CoordTool.CalcMove3D(sinsx, sinsy, sinsz, 0, 0, 0, obs(2, 1), obs(2, 2), obs(2, 3), -buzai2 / 2, aPoint(3).X, aPoint(3).Y, aPoint(3).Z)

                ' maxlen is scratch space reused all through the method: the best distance for the
                ' start cut, then for the end cut, then face projections and half the core length.
                Dim maxlen As Double = Double.MinValue

                Dim ipn As Integer

                ' RR is the constant of the plane through the core start perpendicular to the
                ' core; the distances below are measured from it.
                RR = -(obs(3, 1) * sinsx + obs(3, 2) * sinsy + obs(3, 3) * sinsz)

                For ipn = 0 To 3
                    ' Each side point's line parallel to the core meets the level z = sinsz; the
                    ' plane through that hit perpendicular to the core then cuts the core line,
                    ' giving the core point level with that side of the section. For a vertical
                    ' core every hit is the core start itself, so the start stays put.
                    CoordTool.CalcCrossLinePlane(aPoint(ipn).X, aPoint(ipn).Y, aPoint(ipn).Z, aPoint(ipn).X + obs(3, 1), aPoint(ipn).Y + obs(3, 2), aPoint(ipn).Z + obs(3, 3), 0, 0, 1, -sinsz, xx, yy, zz)

                    RM = -(obs(3, 1) * xx + obs(3, 2) * yy + obs(3, 3) * zz)
                    CoordTool.CalcCrossLinePlane(sinsx, sinsy, sinsz, sinex, siney, sinez, obs(3, 1), obs(3, 2), obs(3, 3), RM, xx, yy, zz)

                    RM = CoordTool.PlanePointDist(obs(3, 1), obs(3, 2), obs(3, 3), RR, xx, yy, zz)

                    ' The core point with the largest distance from the start plane becomes ptS; a
                    ' tie keeps the earlier side point.
                    If maxlen < RM Then
                        maxlen = RM
                        ptSx = xx
                        ptSy = yy
                        ptSz = zz
                    End If
                Next

                ' The same construction at the core end, using the level z = sinez and the plane
                ' through the end.
                Dim iPoint As Detail3D.Polygon3DStructure_Dbl()
                ReDim iPoint(3)
                CoordTool.CalcMove3D(sinex, siney, sinez, 0, 0, 0, obs(1, 1), obs(1, 2), obs(1, 3), buzai1 / 2, iPoint(0).X, iPoint(0).Y, iPoint(0).Z)
                CoordTool.CalcMove3D(sinex, siney, sinez, 0, 0, 0, obs(1, 1), obs(1, 2), obs(1, 3), -buzai1 / 2, iPoint(1).X, iPoint(1).Y, iPoint(1).Z)
                CoordTool.CalcMove3D(sinex, siney, sinez, 0, 0, 0, obs(2, 1), obs(2, 2), obs(2, 3), buzai2 / 2, iPoint(2).X, iPoint(2).Y, iPoint(2).Z)
                CoordTool.CalcMove3D(sinex, siney, sinez, 0, 0, 0, obs(2, 1), obs(2, 2), obs(2, 3), -buzai2 / 2, iPoint(3).X, iPoint(3).Y, iPoint(3).Z)

                ' At the end the smallest distance wins, so ptE is the level cut nearest the end
                ' plane.
                maxlen = Double.MaxValue

                RR = -(obs(3, 1) * sinex + obs(3, 2) * siney + obs(3, 3) * sinez)

                For ipn = 0 To 3
                    CoordTool.CalcCrossLinePlane(iPoint(ipn).X, iPoint(ipn).Y, iPoint(ipn).Z, iPoint(ipn).X + obs(3, 1), iPoint(ipn).Y + obs(3, 2), iPoint(ipn).Z + obs(3, 3), 0, 0, 1, -sinez, xx, yy, zz)

                    RM = -(obs(3, 1) * xx + obs(3, 2) * yy + obs(3, 3) * zz)
                    CoordTool.CalcCrossLinePlane(sinsx, sinsy, sinsz, sinex, siney, sinez, obs(3, 1), obs(3, 2), obs(3, 3), RM, xx, yy, zz)
                    RM = CoordTool.PlanePointDist(obs(3, 1), obs(3, 2), obs(3, 3), RR, xx, yy, zz)

                    If maxlen > RM Then
                        maxlen = RM
                        ptEx = xx
                        ptEy = yy
                        ptEz = zz
                    End If
                Next

                ' The record's core ends now hold the level-cut points; the joint checks below
                ' move ptS and ptE further, but those moves only feed hoop points, not these
                ' fields.
                _detailResult.StPos.X = ptSx
                _detailResult.StPos.Y = ptSy
                _detailResult.StPos.Z = ptSz

                _detailResult.EdPos.X = ptEx
                _detailResult.EdPos.Y = ptEy
                _detailResult.EdPos.Z = ptEz

                ' BKKYOU is set when a connected member covers the end under test, so that end is
                ' not cut back. The top end (connections with BUI 1, moving ptE) is handled first,
                ' then the bottom (BUI 2, moving ptS).
                Dim BKKYOU As Boolean

                Dim connFugo As String
                Dim connStaRec As Integer
                Dim kk As Integer
                Dim vLn As Integer
                Dim vStno As Integer
                Dim vHaino As Integer

                BKKYOU = False

                ' When the bottom level equals JobData.Nspz, or the top equals Nspz + 1, the
                ' search for a column above is skipped and the top goes straight to the beam check
                ' and possible cut.
                If btmz = JobData.Nspz Then
                    GoTo Jump1
                End If

                If topz = JobData.Nspz + 1 Then
                    GoTo Jump1
                End If

                ' For 2302 the first BUI 1 connection that is itself a 2302 column is taken, and
                ' the loop stops there even if its section record proves out of range. 2102
                ' entries never look, so their top end is cut on every pass.
                connFugo = ""
                connStaRec = 0

                If lineID = 2302 Then
                    For ipn = 1 To UBound(column.Connect)
                        If column.Connect(ipn).BUI = 1 Then
                            kk = column.Connect(ipn).ConnectHaiRec

                            vLn = JobData.PolygonArray(kk).LineID
                            Select Case vLn
                                Case 2302
                                    connStaRec = JobData.PolygonArray(kk).StaRec
                                    vHaino = JobData.PolygonArray(kk).HaiRec
                                    connFugo = JobData.PolygonArray(kk).FgoName

                                    Exit For

                            End Select
                        End If
                    Next
                Else
                    connFugo = ""
                End If

                ' A blank symbol or "-" means no column above.
                If connFugo = "" Or connFugo = "-" Then GoTo Jump1

                ' The column above covers the top only when its section record lies inside CCCSTA.
                If 0 < connStaRec And connStaRec <= UBound(JobData.CCCSTA) Then
                    BKKYOU = True
                End If

' Reached with BKKYOU False when no column covers the top; a connected beam can still cover it,
' and failing that the top is cut back.
Jump1:
                If Not BKKYOU Then

                    BKKYOU = False
                    If lineID = 2102 Then

                    Else
                        vStno = 0
                        ' For 2302 each BUI 1 connection that is a 2402 member is checked. It
                        ' covers the top only when its section record exists in the table named by
                        ' StaFile and carries the member's FgoName as Fugo; the first match ends
                        ' the search.
                        For ipn = 1 To UBound(column.Connect)
                            If column.Connect(ipn).BUI = 1 Then
                                kk = column.Connect(ipn).ConnectHaiRec

                                vLn = JobData.PolygonArray(kk).LineID

                                Select Case vLn
                                    Case 2402

                                        vStno = JobData.PolygonArray(kk).StaRec

                                        ' Only these four table names are recognised; a 2402
                                        ' member with any other StaFile never covers the end.
                                        Select Case JobData.PolygonArray(kk).StaFile
                                            Case "FGGSTA"
                                                If 0 < vStno And vStno <= UBound(JobData.FGGSTA) Then
                                                    If JobData.FGGSTA(vStno).Fugo = JobData.PolygonArray(kk).FgoName Then
                                                        BKKYOU = True
                                                        Exit For
                                                    End If
                                                End If

                                            Case "CFGSTA"
                                                If 0 < vStno And vStno <= UBound(JobData.CFGSTA) Then
                                                    If JobData.CFGSTA(vStno).Fugo = JobData.PolygonArray(kk).FgoName Then
                                                        BKKYOU = True
                                                        Exit For
                                                    End If
                                                End If

                                            Case "GGGSTA"
                                                If 0 < vStno And vStno <= UBound(JobData.GGGSTA) Then
                                                    If JobData.GGGSTA(vStno).Fugo = JobData.PolygonArray(kk).FgoName Then
                                                        BKKYOU = True
                                                        Exit For
                                                    End If
                                                End If

                                            Case "CGGSTA"
                                                If 0 < vStno And vStno <= UBound(JobData.CGGSTA) Then
                                                    If JobData.CGGSTA(vStno).Fugo = JobData.PolygonArray(kk).FgoName Then
                                                        BKKYOU = True
                                                        Exit For
                                                    End If
                                                End If
                                        End Select
                                End Select
                            End If
                        Next
                    End If

                    ' Uncovered top: ptE moves toward ptS by 30 plus _baseOffset, plus a bar
                    ' allowance when hooks apply.
                    If Not BKKYOU Then

                        If lineID = 2102 Then
                            ' CTopHook 0 gives no hook allowance for either type and 1 gives one
                            ' for both; 2 gives one only for 2102, and any other value leaves
                            ' hookKind 0.
                            Select Case hookColumn
                                Case 0 : hookKind = 0
                                Case 1, 2 : hookKind = 1
                            End Select
                        Else
                            Select Case hookBeam
                                Case 0 : hookKind = 0
                                Case 1 : hookKind = 1
                            End Select
                        End If

                        RM = 0.0#
                        If hookKind = 1 Then
                            vD = 0.0
                            ' The diameter comes from TKIN.FKEI; HKEI is used only when reading
                            ' FKEI raises an error. Val returns 0 for text without digits without
                            ' raising, so a digitless FKEI yields 0 rather than falling back to
                            ' HKEI.
                            Err.Clear()
                            On Error Resume Next
                            vD = Val(Mid(FileFormat.ColumnCoreSettings.TKIN.FKEI, 2))
                            If Err.Number <> 0 Then
                                vD = Val(Mid(FileFormat.ColumnCoreSettings.TKIN.HKEI, 2))
                            End If
                            Err.Clear()
                            On Error GoTo 0

                            ' vTen is the factor plus one, times the diameter, halved: if
                            ' GetBarSpacingFactor(25, 2) returned 4, vTen = 5 × 25 / 2 = 62.5, and
                            ' with _baseOffset 0 the cut is 92.5.
                            vTen = (Detail3D.GetBarSpacingFactor(vD, 2) + 1) * vD / 2

                            RM = 30.0 + vTen + _baseOffset
                        Else
                            RM = 30.0 + _baseOffset
                        End If

                        ' CalcMove3D moves its first point by RM along the direction from its
                        ' second point to its third; here ptE moves toward ptS. A vertical core
                        ' from 0 to 3000 cut by 30 ends at 2970.
                        CoordTool.CalcMove3D(ptEx, ptEy, ptEz, ptEx, ptEy, ptEz, ptSx, ptSy, ptSz, RM, mvX, mvY, mvZ)

                        ptEx = mvX : ptEy = mvY : ptEz = mvZ

                        ' If the cut drops the end below the start, the start is placed the core's
                        ' vertical span below the new end, along the core. A vertical core from 0
                        ' to 50 cut by 80 gives ptEz -30 and ptSz -80. Later hoop code tests ptEz
                        ' < sinsz to use these points without further shifting.
                        If ptEz < ptSz Then
                            CoordTool.CalcMove3D(ptEx, ptEy, ptEz, sinex, siney, sinez, sinsx, sinsy, sinsz, sinez - sinsz, mvX, mvY, mvZ)
                            ptSx = mvX : ptSy = mvY : ptSz = mvZ
                        End If

                        ' Bit 2 marks the top as cut back.
                        hoopFlag = hoopFlag Or 2

                    End If
                End If

                ' The bottom-end check starts again with BKKYOU cleared.
                BKKYOU = False

                ' 2102 entries skip the column-below and beam checks and go straight to the 2002
                ' check.
                If lineID = 2102 Then
                    GoTo Jump2
                End If

                connFugo = ""
                connStaRec = 0

                If lineID = 2302 Then
                    ' As for the top, the first BUI 2 connection that is a 2302 column is taken.
                    For ipn = 1 To UBound(column.Connect)
                        If column.Connect(ipn).BUI = 2 Then
                            kk = column.Connect(ipn).ConnectHaiRec

                            vLn = JobData.PolygonArray(kk).LineID
                            Select Case vLn
                                Case 2302
                                    connStaRec = JobData.PolygonArray(kk).StaRec
                                    vHaino = JobData.PolygonArray(kk).HaiRec
                                    connFugo = JobData.PolygonArray(kk).FgoName

                                    Exit For

                            End Select
                        End If
                    Next
                End If

                ' A column below covers the bottom only with a real symbol and a section record
                ' inside CCCSTA; otherwise the beam and 2002 checks follow.
                If connFugo = "" Or connFugo = "-" Then GoTo Jump2
                If 0 < connStaRec And connStaRec <= UBound(JobData.CCCSTA) Then
                Else
                    GoTo Jump2
                End If

                BKKYOU = True

Jump2:
                ' Reached with BKKYOU False when no column covers the bottom.
                If Not BKKYOU Then

                    BKKYOU = False
                    If lineID = 2102 Then

                    Else
                        vStno = 0
                        For ipn = 1 To UBound(column.Connect)
                            If column.Connect(ipn).BUI = 2 Then
                                kk = column.Connect(ipn).ConnectHaiRec
                                vLn = JobData.PolygonArray(kk).LineID

                                Select Case vLn
                                    Case 2402

                                        vStno = JobData.PolygonArray(kk).StaRec
                                        Select Case JobData.PolygonArray(kk).StaFile
                                            Case "FGGSTA"
                                                If 0 < vStno And vStno <= UBound(JobData.FGGSTA) Then
                                                    If JobData.FGGSTA(vStno).Fugo = JobData.PolygonArray(kk).FgoName Then
                                                        BKKYOU = True
                                                        Exit For
                                                    End If
                                                End If

                                            Case "CFGSTA"
                                                If 0 < vStno And vStno <= UBound(JobData.CFGSTA) Then
                                                    If JobData.CFGSTA(vStno).Fugo = JobData.PolygonArray(kk).FgoName Then
                                                        BKKYOU = True
                                                        Exit For
                                                    End If
                                                End If

                                            Case "GGGSTA"
                                                If 0 < vStno And vStno <= UBound(JobData.GGGSTA) Then
                                                    If JobData.GGGSTA(vStno).Fugo = JobData.PolygonArray(kk).FgoName Then
                                                        BKKYOU = True
                                                        Exit For
                                                    End If
                                                End If

                                            Case "CGGSTA"
                                                If 0 < vStno And vStno <= UBound(JobData.CGGSTA) Then
                                                    If JobData.CGGSTA(vStno).Fugo = JobData.PolygonArray(kk).FgoName Then
                                                        BKKYOU = True
                                                        Exit For
                                                    End If
                                                End If
                                        End Select
                                End Select
                            End If
                        Next
                    End If

                    ' When neither a column nor a beam covers the bottom, a connected 2002 member
                    ' still covers it when its top reaches the start level.
                    If Not BKKYOU Then
                        BKKYOU = False
                        ' This search runs for 2102 as well, so column.Connect must be allocated for
                        ' both line IDs.
                        For ipn = 1 To UBound(column.Connect)
                            If column.Connect(ipn).BUI = 2 Then
                                kk = column.Connect(ipn).ConnectHaiRec

                                vLn = JobData.PolygonArray(kk).LineID
                                Select Case vLn
                                    Case 2002

                                        vStno = JobData.PolygonArray(kk).StaRec
                                        ' vStno only gates the search; the match itself scans all
                                        ' FFFSTA records for the member's FgoName, and the first
                                        ' match settles the outcome through Jump3 whether or not
                                        ' it covers.
                                        If 0 < vStno And vStno <= UBound(JobData.FFFSTA) Then
                                            For ipn1 As Integer = 1 To UBound(JobData.FFFSTA)
                                                If JobData.FFFSTA(ipn1).Fugo = JobData.PolygonArray(kk).FgoName Then

                                                    ' polyTopZ is the highest z among the 2002 polygon's
                                                    ' solids, using Points(2).z for PointNum -1 solids
                                                    ' and all points otherwise. With no solids it stays
                                                    ' Double.MinValue, and the start is not covered.
                                                    Dim polyTopZ As Double
                                                    polyTopZ = Double.MinValue
                                                    For kk2 As Integer = 1 To JobData.PolygonArray(kk).SolidNum
                                                        If JobData.PolygonArray(kk).Solids(kk2).PointNum = -1 Then
                                                            If polyTopZ < JobData.PolygonArray(kk).Solids(kk2).Points(2).z Then
                                                                polyTopZ = JobData.PolygonArray(kk).Solids(kk2).Points(2).z
                                                            End If
                                                        Else
                                                            For kk3 As Integer = 1 To JobData.PolygonArray(kk).Solids(kk2).PointNum
                                                                If polyTopZ < JobData.PolygonArray(kk).Solids(kk2).Points(kk3).z Then
                                                                    polyTopZ = JobData.PolygonArray(kk).Solids(kk2).Points(kk3).z
                                                                End If
                                                            Next
                                                        End If
                                                    Next

                                                    ' StartZ is the integer node level stz, compared
                                                    ' directly with the solid coordinate polyTopZ.
                                                    If _detailResult.STZ <= polyTopZ Then
                                                        BKKYOU = True
                                                    End If
                                                    ' Leaves both loops, so no further BUI 2 connections
                                                    ' are examined once a 2002 symbol has matched.
                                                    GoTo Jump3

                                                End If
                                            Next
                                        End If
                                End Select
                            End If
                        Next
Jump3:
                        If Not BKKYOU Then

                            ' Uncovered bottom: ptS moves 30 toward ptE, with no _baseOffset or
                            ' hook allowance, and bit 1 is set.
                            CoordTool.CalcMove3D(ptSx, ptSy, ptSz, ptSx, ptSy, ptSz, ptEx, ptEy, ptEz, 30, mvX, mvY, mvZ)

                            ptSx = mvX
                            ptSy = mvY
                            ptSz = mvZ

                            hoopFlag = hoopFlag Or 1
                        End If

                    End If

                End If

                ' tx holds hoop corners or summary points in world or local coordinates, and is
                ' re-dimensioned for each use below.
                Dim tx() As Detail3D.Polygon3DStructure_Dbl
                Dim tx2() As Detail3D.Polygon3DStructure_Dbl

                '   部材数分ループ
                For vSn As Integer = 1 To solidNum

                    ' pstonaigai passes the 3002 polygon's geometry to the hoop helpers: 0 its
                    ' core start, 1 and 2 its unit Y and X axes, 3 and 4 the face corners at least
                    ' and greatest local Y, 5 and 6 those at least and greatest local X.
                    ' Double.MinValue in X marks a corner not found.
                    Dim pstonaigai(6) As Detail3D.Polygon3DStructure_Dbl
                    pstonaigai(3).X = Double.MinValue
                    pstonaigai(4).X = Double.MinValue
                    pstonaigai(5).X = Double.MinValue
                    pstonaigai(6).X = Double.MinValue

                    Dim vInd As Integer
                    vInd = 0

                    ' Only 2302 entries look for a 3002 polygon sharing this placement record;
                    ' 2102 entries and sections with intermediate bars (stnogai > 0) never use
                    ' one.
                    If lineID = 2102 Then
                        vInd = 0
                    Else
                        vInd = FindPolygonIndex(3002, haiRec)
                    End If

                    If stnogai > 0 Then
                        vInd = 0
                    End If

                    ' The 3002 polygon's core line and its width and depth are read for the face
                    ' search.
                    If vInd > 0 Then

                        Dim jcl As Integer
                        jcl = JobData.PolygonArray(vInd).LineID
                        Dim kSolNum As Integer
                        kSolNum = JobData.PolygonArray(vInd).SolidNum
                        Dim ksakuzuflag As Integer
                        ksakuzuflag = JobData.PolygonArray(vInd).SakuzuFlag
                        Dim khaifile As String
                        khaifile = JobData.PolygonArray(vInd).HaiFile

                        Dim khaino As Integer
                        khaino = JobData.PolygonArray(vInd).HaiRec

                        Dim kdet3drec As Integer
                        kdet3drec = JobData.PolygonArray(vInd).Det3DRec
                        Dim kstafile As String
                        kstafile = JobData.PolygonArray(vInd).StaFile
                        Dim kstano As Integer
                        kstano = JobData.PolygonArray(vInd).StaRec
                        Dim kbuzai1 As Double
                        kbuzai1 = JobData.PolygonArray(vInd).Buzai1
                        Dim kfgoID As Integer
                        kfgoID = JobData.PolygonArray(vInd).JointId
                        Dim kfgoname As String
                        kfgoname = JobData.PolygonArray(vInd).FgoName
                        Dim kbuzai2 As Double
                        kbuzai2 = JobData.PolygonArray(vInd).Buzai2
                        Dim ksinsx As Double
                        ksinsx = JobData.PolygonArray(vInd).SinSx
                        Dim ksinsy As Double
                        ksinsy = JobData.PolygonArray(vInd).SinSy
                        Dim ksinsz As Double
                        ksinsz = JobData.PolygonArray(vInd).SinSz
                        Dim ksinex As Double
                        ksinex = JobData.PolygonArray(vInd).SinEx
                        Dim ksiney As Double
                        ksiney = JobData.PolygonArray(vInd).SinEy
                        Dim ksinez As Double
                        ksinez = JobData.PolygonArray(vInd).SinEz


                        Dim kFGCSTA As FileFormat.CCCSTAxStructure

                        ' The 3002 polygon's section comes from CCCSTA at its own section record.
                        kFGCSTA = SetDataClass.SetCCCsta(JobData.CCCSTA(kstano))

                        SCLib4.RemoveSpaces(kFGCSTA.TPat)

                        Dim BBBK As String
                        BBBK = SCLib4.RemoveSpaces(kFGCSTA.BPat)

                        ' A bottom pattern of "B" or "P" skips the face search, leaving slots 0 to
                        ' 2 at zero and slots 3 to 6 marked not found.
                        If BBBK = "B" Or BBBK = "P" Then GoTo Jump5

                        ' hh is built exactly like obs, but from the 3002 core line with the same
                        ' reference direction; va to vr now hold its unnormalised axes, which the
                        ' face tests below use.
                        Dim hh(4, 4) As Double

                        hh(3, 1) = ksinex - ksinsx
                        hh(3, 2) = ksiney - ksinsy
                        hh(3, 3) = ksinez - ksinsz

                        va = dy * hh(3, 3) - dz * hh(3, 2)
                        vb = dz * hh(3, 1) - dx * hh(3, 3)
                        vc = dx * hh(3, 2) - dy * hh(3, 1)

                        If vb < 0 Then
                            va = -va
                            vb = -vb
                            vc = -vc
                        End If

                        vp = vb * hh(3, 3) - vc * hh(3, 2)
                        vq = vc * hh(3, 1) - va * hh(3, 3)
                        vr = va * hh(3, 2) - vb * hh(3, 1)

                        If vp < 0 Then
                            vp = -vp
                            vq = -vq
                            vr = -vr
                        End If

                        hh(1, 1) = vp : hh(1, 2) = vq : hh(1, 3) = vr
                        hh(2, 1) = va : hh(2, 2) = vb : hh(2, 3) = vc


                        For axisNo As Integer = 1 To 3
                            RM = Math.Sqrt(hh(axisNo, 1) * hh(axisNo, 1) + hh(axisNo, 2) * hh(axisNo, 2) + hh(axisNo, 3) * hh(axisNo, 3))
                            hh(axisNo, 1) = hh(axisNo, 1) / RM
                            hh(axisNo, 2) = hh(axisNo, 2) / RM
                            hh(axisNo, 3) = hh(axisNo, 3) / RM
                        Next

                        hh(1, 4) = -(ksinsx * hh(1, 1) + ksinsy * hh(1, 2) + ksinsz * hh(1, 3))
                        hh(2, 4) = -(ksinsx * hh(2, 1) + ksinsy * hh(2, 2) + ksinsz * hh(2, 3))
                        hh(3, 4) = -(ksinsx * hh(3, 1) + ksinsy * hh(3, 2) + ksinsz * hh(3, 3))

                        ' Slot 1 receives the Y axis and slot 2 the X axis, the reverse of the row
                        ' order in hh.
                        pstonaigai(0).X = ksinsx
                        pstonaigai(0).Y = ksinsy
                        pstonaigai(0).Z = ksinsz
                        pstonaigai(1).X = hh(2, 1)
                        pstonaigai(1).Y = hh(2, 2)
                        pstonaigai(1).Z = hh(2, 3)
                        pstonaigai(2).X = hh(1, 1)
                        pstonaigai(2).Y = hh(1, 2)
                        pstonaigai(2).Z = hh(1, 3)

                        ' zmin and zmax track local Y of corners on X-side faces, lmin and lmax
                        ' local X of corners on Y-side faces; all four restart for each solid of
                        ' the column.
                        Dim zmin As Double = Double.MaxValue
                        Dim zmax As Double = Double.MinValue
                        Dim lmin As Double = Double.MaxValue
                        Dim lmax As Double = Double.MinValue

                        For Solnum1 As Integer = 1 To kSolNum                                 '立体ループ１

                            Dim knumber As Integer
                            knumber = JobData.PolygonArray(vInd).Solids(Solnum1).PointNum

                            ' PointNum -1 solids of the 3002 polygon contribute no faces.
                            If knumber = -1 Then
                            Else

                                ' Each row names the four corners of one face of an 8-point box:
                                ' rows 0 and 5 are the quads 1 to 4 and 5 to 8, and the others
                                ' join matching corners of those two. The first three corners
                                ' define the face plane.
                                For loop1 As Integer = 0 To 5

                                    Select Case loop1
                                        Case 0
                                            k1 = 1 : k2 = 2 : k3 = 4 : k4 = 3
                                        Case 1
                                            k1 = 1 : k2 = 5 : k3 = 2 : k4 = 6
                                        Case 2
                                            k1 = 2 : k2 = 6 : k3 = 3 : k4 = 7
                                        Case 3
                                            k1 = 3 : k2 = 7 : k3 = 4 : k4 = 8
                                        Case 4
                                            k1 = 4 : k2 = 8 : k3 = 1 : k4 = 5
                                        Case 5
                                            k1 = 5 : k2 = 8 : k3 = 6 : k4 = 7
                                    End Select

                                    Dim JA As Double
                                    Dim JB As Double
                                    Dim JC As Double
                                    Dim JD As Double
                                    Dim JE As Double
                                    Dim JF As Double
                                    Dim JG As Double
                                    Dim JH As Double
                                    Dim JI As Double
                                    Dim JJ As Double

                                    ' (JG, JH, JI) is the face normal, the cross product of edges
                                    ' k1 to k2 and k1 to k3, and JJ the plane constant through k1.
                                    JA = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).x - JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).x
                                    JB = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).y - JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).y
                                    JC = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).z - JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).z
                                    JD = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).x - JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).x
                                    JE = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).y - JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).y
                                    JF = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).z - JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).z
                                    JG = JB * JF - JC * JE
                                    JH = JC * JD - JA * JF
                                    JI = JA * JE - JB * JD
                                    JJ = -(JG * JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).x + JH * JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).y + JI * JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).z)


                                    ' Neither the normal nor the axis vectors are normalised, so
                                    ' the 0.00001 bounds apply to products that grow with face
                                    ' size and core length, and faces must align almost exactly.
                                    ' This first test keeps faces running along the core.
                                    If Math.Abs(JG * (ksinex - ksinsx) + JH * (ksiney - ksinsy) + JI * (ksinez - ksinsz)) < (0.00001) Then
                                        ' A face along the core whose normal is also perpendicular
                                        ' to local Y faces along X.
                                        If Math.Abs(JG * va + JH * vb + JI * vc) < (0.00001) Then

                                            ' It counts only when it lies half the 3002 width
                                            ' (kbuzai1) from the core start, that is, as an outer
                                            ' X side.
                                            If Math.Abs(Math.Abs(CoordTool.PlanePointDist(JG, JH, JI, JJ, ksinsx, ksinsy, ksinsz)) - kbuzai1 / 2) < (0.00001) Then

                                                ' Each of the face's four corners is projected on
                                                ' the 3002 local Y axis, row 2 plus its offset; the
                                                ' lowest and highest fill slots 3 and 4.
                                                maxlen = (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).x * hh(2, 1)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).y * hh(2, 2)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).z * hh(2, 3)) + hh(2, 4)

                                                If zmin > maxlen Then
                                                    zmin = maxlen
                                                    pstonaigai(3).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).x
                                                    pstonaigai(3).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).y
                                                    pstonaigai(3).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).z
                                                End If

                                                If zmax < maxlen Then
                                                    zmax = maxlen
                                                    pstonaigai(4).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).x
                                                    pstonaigai(4).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).y
                                                    pstonaigai(4).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).z
                                                End If

                                                maxlen = (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).x * hh(2, 1)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).y * hh(2, 2)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).z * hh(2, 3)) + hh(2, 4)

                                                If zmin > maxlen Then
                                                    zmin = maxlen
                                                    pstonaigai(3).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).x
                                                    pstonaigai(3).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).y
                                                    pstonaigai(3).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).z
                                                End If

                                                If zmax < maxlen Then
                                                    zmax = maxlen
                                                    pstonaigai(4).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).x
                                                    pstonaigai(4).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).y
                                                    pstonaigai(4).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).z
                                                End If

                                                maxlen = (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).x * hh(2, 1)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).y * hh(2, 2)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).z * hh(2, 3)) + hh(2, 4)

                                                If zmin > maxlen Then
                                                    zmin = maxlen
                                                    pstonaigai(3).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).x
                                                    pstonaigai(3).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).y
                                                    pstonaigai(3).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).z
                                                End If

                                                If zmax < maxlen Then
                                                    zmax = maxlen
                                                    pstonaigai(4).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).x
                                                    pstonaigai(4).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).y
                                                    pstonaigai(4).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).z
                                                End If

                                                maxlen = (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).x * hh(2, 1)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).y * hh(2, 2)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).z * hh(2, 3)) + hh(2, 4)

                                                If zmin > maxlen Then
                                                    zmin = maxlen
                                                    pstonaigai(3).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).x
                                                    pstonaigai(3).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).y
                                                    pstonaigai(3).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).z
                                                End If

                                                If zmax < maxlen Then
                                                    zmax = maxlen
                                                    pstonaigai(4).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).x
                                                    pstonaigai(4).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).y
                                                    pstonaigai(4).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).z
                                                End If

                                            End If
                                        Else
                                            ' Otherwise a face perpendicular to local X lying half
                                            ' the depth (kbuzai2) from the core is an outer Y
                                            ' side, and its corners are projected on local X for
                                            ' slots 5 and 6.
                                            If Math.Abs(JG * vp + JH * vq + JI * vr) < (0.00001) Then
                                                If Math.Abs(Math.Abs(CoordTool.PlanePointDist(JG, JH, JI, JJ, ksinsx, ksinsy, ksinsz)) - kbuzai2 / 2) < (0.00001) Then

                                                    maxlen = (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).x * hh(1, 1)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).y * hh(1, 2)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).z * hh(1, 3)) + hh(1, 4)

                                                    If lmin > maxlen Then
                                                        lmin = maxlen
                                                        pstonaigai(5).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).x
                                                        pstonaigai(5).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).y
                                                        pstonaigai(5).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).z
                                                    End If

                                                    If lmax < maxlen Then
                                                        lmax = maxlen
                                                        pstonaigai(6).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).x
                                                        pstonaigai(6).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).y
                                                        pstonaigai(6).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k1).z
                                                    End If

                                                    maxlen = (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).x * hh(1, 1)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).y * hh(1, 2)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).z * hh(1, 3)) + hh(1, 4)

                                                    If lmin > maxlen Then
                                                        lmin = maxlen
                                                        pstonaigai(5).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).x
                                                        pstonaigai(5).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).y
                                                        pstonaigai(5).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).z
                                                    End If

                                                    If lmax < maxlen Then
                                                        lmax = maxlen
                                                        pstonaigai(6).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).x
                                                        pstonaigai(6).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).y
                                                        pstonaigai(6).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k2).z
                                                    End If

                                                    maxlen = (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).x * hh(1, 1)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).y * hh(1, 2)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).z * hh(1, 3)) + hh(1, 4)

                                                    If lmin > maxlen Then
                                                        lmin = maxlen
                                                        pstonaigai(5).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).x
                                                        pstonaigai(5).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).y
                                                        pstonaigai(5).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).z
                                                    End If

                                                    If lmax < maxlen Then
                                                        lmax = maxlen
                                                        pstonaigai(6).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).x
                                                        pstonaigai(6).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).y
                                                        pstonaigai(6).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k3).z
                                                    End If

                                                    maxlen = (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).x * hh(1, 1)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).y * hh(1, 2)) + (JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).z * hh(1, 3)) + hh(1, 4)

                                                    If lmin > maxlen Then
                                                        lmin = maxlen
                                                        pstonaigai(5).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).x
                                                        pstonaigai(5).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).y
                                                        pstonaigai(5).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).z
                                                    End If

                                                    If lmax < maxlen Then
                                                        lmax = maxlen
                                                        pstonaigai(6).X = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).x
                                                        pstonaigai(6).Y = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).y
                                                        pstonaigai(6).Z = JobData.PolygonArray(vInd).Solids(Solnum1).Points(k4).z
                                                    End If

                                                End If
                                            End If
                                        End If
                                    End If
                                Next

                            End If
                        Next

                    End If

Jump5:

                    ' PointNum -1 solids add a hoop record sized from PointFlag, 8-point solids
                    ' one from their corners, and any other count adds nothing.
                    Select Case column.Solids(vSn).PointNum
                        Case -1

                            ' These solids use the plate's M value for both clearances.
                            _clearance = _cornerPlate.M
                            _offsetY = _cornerPlate.M

                            ' Solids with a negative PointFlag, or marked PointNot, are skipped.
                            If column.Solids(vSn).PointFlag >= 0 And column.Solids(vSn).PointNot = False Then
                                ' HaiRec is made negative here and positive for 8-point solids, so
                                ' its sign reflects the last solid that produced a hoop.
                                _detailResult.HaiRec = -Math.Abs(_detailResult.HaiRec)

                                store = ""
                                mk = Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI), store)

                                ' HoopStps is re-dimensioned to 0..HoopStpN with its contents
                                ' kept, so records sit at 1..HoopStpN and index 0 is not filled
                                ' here.
                                _detailResult.HoopStpN += 1
                                kk = _detailResult.HoopStpN
                                ReDim Preserve _detailResult.HoopStps(kk)
                                _detailResult.HoopStps(kk) = New FileFormat.Detail3DHoopStpxStructure
                                _detailResult.HoopStps(kk).BzType = 1

                                _detailResult.HoopStps(kk).HoopStpKind = 0
                                _detailResult.HoopStps(kk).TekMark = mk
                                _detailResult.HoopStps(kk).Kei = store
                                ' Type packs the two counts as "XXYY": XNUM 2 and YNUM 3 give
                                ' "0203", and so 203.
                                _detailResult.HoopStps(kk).Type = CInt(Format(FileFormat.ColumnCoreSettings.BHOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BHOOP.YNUM, "00"))
                                ' TYPS is compared without removing spaces, so only exactly "S"
                                ' sets SpFlag 1.
                                _detailResult.HoopStps(kk).SpFlag = CInt(IIf(FileFormat.ColumnCoreSettings.BHOOP.TYPS = "S", 1, 0))
                                _detailResult.HoopStps(kk).Pitch = CInt(FileFormat.ColumnCoreSettings.BHOOP.PIT)


                                ' The level handed to GetMateRebar, with btmz, is 5 for 2302 and 4
                                ' for 2102.
                                Dim wMateLevel As Integer = 5
                                If lineID = 2102 Then
                                    wMateLevel = 4
                                End If

                                ' For mark "D" the material comes from GetMateRebar with the full
                                ' size text such as "D13"; any other mark goes to FindMate with
                                ' the mark and its digits.
                                If mk = "D" Then
                                    _detailResult.HoopStps(kk).Mate = JobData.GetMateRebar(btmz, wMateLevel, 1, 0, mk & store.ToString)
                                Else
                                    _detailResult.HoopStps(kk).Mate = FindMate(mk, store)
                                End If

                                ' Half the core length before any cut, the shift used when only
                                ' one half of the core is detailed.
                                maxlen = Math.Sqrt((sinex - sinsx) ^ 2 + (siney - sinsy) ^ 2 + (sinez - sinsz) ^ 2) / 2


                                ' For cores longer than DefaultColumnHeight both hoop ends are
                                ' shifted by _originOffset unless headnum asks for the half shift;
                                ' shorter cores use the cut points directly when the top cut
                                ' passed below the start.
                                If Math.Sqrt((sinex - sinsx) ^ 2 + (siney - sinsy) ^ 2 + (sinez - sinsz) ^ 2) > DefaultColumnHeight Then

                                    ' headnum 1, resuming at the top level, moves the start to the
                                    ' core midpoint: for a 3000 core, 1500 along the core from
                                    ' ptS.
                                    If headnum = 1 Then
                                        CoordTool.CalcMove3D(ptSx, ptSy, ptSz, sinsx, sinsy, sinsz, sinex, siney, sinez, maxlen, xx, yy, zz)

                                        _detailResult.HoopStps(kk).Points(1).x = xx
                                        _detailResult.HoopStps(kk).Points(1).y = yy
                                        _detailResult.HoopStps(kk).Points(1).z = zz

                                    Else
                                        ' Otherwise the first point is ptS moved _originOffset
                                        ' along the core toward the end.
                                        CoordTool.CalcMove3D(ptSx, ptSy, ptSz, sinsx, sinsy, sinsz, sinex, siney, sinez, _originOffset, _detailResult.HoopStps(kk).Points(1).x, _detailResult.HoopStps(kk).Points(1).y, _detailResult.HoopStps(kk).Points(1).z)
                                    End If
                                    ' The hoop extent is PointFlag less the plate's M; PointFlag
                                    ' 100 with M 40 gives 60.
                                    _detailResult.HoopStps(kk).Points(2).x = column.Solids(vSn).PointFlag - _cornerPlate.M

                                    ' headnum 2, resuming at the bottom level, pulls the end back
                                    ' by half the core length toward the start.
                                    If headnum = 2 Then
                                        CoordTool.CalcMove3D(ptEx, ptEy, ptEz, sinex, siney, sinez, sinsx, sinsy, sinsz, maxlen, xx, yy, zz)
                                        _detailResult.HoopStps(kk).Points(3).x = xx
                                        _detailResult.HoopStps(kk).Points(3).y = yy
                                        _detailResult.HoopStps(kk).Points(3).z = zz
                                    Else
                                        CoordTool.CalcMove3D(ptEx, ptEy, ptEz, sinex, siney, sinez, sinsx, sinsy, sinsz, _originOffset, _detailResult.HoopStps(kk).Points(3).x, _detailResult.HoopStps(kk).Points(3).y, _detailResult.HoopStps(kk).Points(3).z)
                                    End If
                                    _detailResult.HoopStps(kk).Points(4).x = column.Solids(vSn).PointFlag - _cornerPlate.M
                                Else

                                    If headnum = 1 Then
                                        CoordTool.CalcMove3D(ptSx, ptSy, ptSz, sinsx, sinsy, sinsz, sinex, siney, sinez, maxlen, xx, yy, zz)
                                        _detailResult.HoopStps(kk).Points(1).x = xx
                                        _detailResult.HoopStps(kk).Points(1).y = yy
                                        _detailResult.HoopStps(kk).Points(1).z = zz
                                    Else
                                        ' ptEz < sinsz holds only after the top cut passed below
                                        ' the start; then ptS and ptE are used without the
                                        ' _originOffset shift.
                                        If ptEz < sinsz Then
                                            _detailResult.HoopStps(kk).Points(1).x = ptSx      '   この部分の座標数値の順序に注意すること
                                            _detailResult.HoopStps(kk).Points(1).y = ptSy
                                            _detailResult.HoopStps(kk).Points(1).z = ptSz
                                        Else
                                            CoordTool.CalcMove3D(ptSx, ptSy, ptSz, sinsx, sinsy, sinsz, sinex, siney, sinez, _originOffset, _detailResult.HoopStps(kk).Points(1).x, _detailResult.HoopStps(kk).Points(1).y, _detailResult.HoopStps(kk).Points(1).z)
                                        End If
                                    End If
                                    _detailResult.HoopStps(kk).Points(2).x = column.Solids(vSn).PointFlag - _cornerPlate.M

                                    If headnum = 2 Then
                                        CoordTool.CalcMove3D(ptEx, ptEy, ptEz, sinex, siney, sinez, sinsx, sinsy, sinsz, maxlen, xx, yy, zz)
                                        _detailResult.HoopStps(kk).Points(3).x = xx
                                        _detailResult.HoopStps(kk).Points(3).y = yy
                                        _detailResult.HoopStps(kk).Points(3).z = zz
                                    Else
                                        If ptEz < sinsz Then
                                            _detailResult.HoopStps(kk).Points(3).x = ptEx      '   この部分の座標数値の順序に注意すること
                                            _detailResult.HoopStps(kk).Points(3).y = ptEy
                                            _detailResult.HoopStps(kk).Points(3).z = ptEz
                                        Else
                                            CoordTool.CalcMove3D(ptEx, ptEy, ptEz, sinex, siney, sinez, sinsx, sinsy, sinsz, _originOffset, _detailResult.HoopStps(kk).Points(3).x, _detailResult.HoopStps(kk).Points(3).y, _detailResult.HoopStps(kk).Points(3).z)
                                        End If
                                    End If

                                    _detailResult.HoopStps(kk).Points(4).x = column.Solids(vSn).PointFlag - _cornerPlate.M

                                End If

                                ' Sections without intermediate bars go to AppendHoopPoints, the
                                ' others to BuildSubHoopShapes.
                                If stnogai = 0 Then

                                    ReDim tx(3)

                                    ' tx(0) and tx(2) are the cut ends in local coordinates, where
                                    ' Z runs along the core from its start; tx(1).X and tx(3).X
                                    ' carry the hoop extent.
                                    CoordTool.Observation(ptSx, ptSy, ptSz, obs, tx(0).X, tx(0).Y, tx(0).Z)
                                    tx(1).X = column.Solids(vSn).PointFlag - _cornerPlate.M
                                    CoordTool.Observation(ptEx, ptEy, ptEz, obs, tx(2).X, tx(2).Y, tx(2).Z)
                                    tx(3).X = column.Solids(vSn).PointFlag - _cornerPlate.M

                                    ' For AppendHoopPoints the Z slots carry the core end and
                                    ' start Z before any cut.
                                    tx(1).Z = sinez
                                    tx(3).Z = sinsz

                                    ' The second argument is 0 for PointNum -1 solids, while
                                    ' 8-point solids pass the placement angle.
                                    AppendHoopPoints(1, 0.0#, obs, invObs, hoopFlag, tx, pstonaigai, _detailResult, haisuu, headnum)

                                Else

                                    ReDim tx(3)

                                    CoordTool.Observation(ptSx, ptSy, ptSz, obs, tx(0).X, tx(0).Y, tx(0).Z)
                                    tx(1).X = column.Solids(vSn).PointFlag - _cornerPlate.M
                                    CoordTool.Observation(ptEx, ptEy, ptEz, obs, tx(2).X, tx(2).Y, tx(2).Z)
                                    tx(3).X = column.Solids(vSn).PointFlag - _cornerPlate.M

                                    ' For BuildSubHoopShapes tx(1).Z is the cut length instead:
                                    ' ends at Z 30 and 2950 on a vertical core give 2920.
                                    tx(1).Z = Math.Sqrt((ptEx - ptSx) * (ptEx - ptSx) + (ptEy - ptSy) * (ptEy - ptSy) + (ptEz - ptSz) * (ptEz - ptSz))
                                    tx(3).Z = sinsz

                                    BuildSubHoopShapes(1, 0.0#, obs, invObs, hoopFlag, tx, pstonaigai, _detailResult, haisuu, headnum)

                                End If

                            End If

                        ' 8-point solids build their hoop from eight corners inset from the
                        ' section by per-quadrant clearances.
                        Case 8

                            If column.Solids(vSn).PointNot = False Then

                                ' A positive HaiRec marks the record as last set by an 8-point
                                ' solid.
                                _detailResult.HaiRec = Math.Abs(_detailResult.HaiRec)

                                store = ""
                                mk = Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI), store)

                                ' Unlike PointNum -1 solids, a hoop size without digits adds no
                                ' record here, though the hoop shape further down is still built.
                                If Val(store) > 0 Then

                                    _detailResult.HoopStpN += 1
                                    Dim ipn3 As Integer = _detailResult.HoopStpN
                                    ReDim Preserve _detailResult.HoopStps(ipn3)
                                    _detailResult.HoopStps(ipn3) = New FileFormat.Detail3DHoopStpxStructure
                                    _detailResult.HoopStps(ipn3).BzType = 1

                                    _detailResult.HoopStps(ipn3).HoopStpKind = 0
                                    _detailResult.HoopStps(ipn3).TekMark = mk
                                    _detailResult.HoopStps(ipn3).Kei = store
                                    _detailResult.HoopStps(ipn3).Type = CInt(Format(FileFormat.ColumnCoreSettings.BHOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BHOOP.YNUM, "00"))
                                    _detailResult.HoopStps(ipn3).SpFlag = CInt(IIf(FileFormat.ColumnCoreSettings.BHOOP.TYPS = "S", 1, 0))
                                    _detailResult.HoopStps(ipn3).Pitch = CInt(FileFormat.ColumnCoreSettings.BHOOP.PIT)
                                    Dim wMateLevel As Integer = 5
                                    If lineID = 2102 Then
                                        wMateLevel = 4
                                    End If
                                    If mk = "D" Then
                                        _detailResult.HoopStps(ipn3).Mate = JobData.GetMateRebar(btmz, wMateLevel, 1, 0, mk & store.ToString)
                                    Else
                                        _detailResult.HoopStps(ipn3).Mate = FindMate(mk, store)
                                    End If

                                    ' Long cores place the eight corners from the cut ends inset
                                    ' from the section faces; short cores cut the solid's own
                                    ' edges.
                                    If Math.Sqrt((sinex - sinsx) ^ 2 + (siney - sinsy) ^ 2 + (sinez - sinsz) ^ 2) > DefaultColumnHeight Then

                                        CoordTool.CalcMove3D(ptSx, ptSy, ptSz, sinsx, sinsy, sinsz, sinex, siney, sinez, _originOffset, xx, yy, zz)
                                        Dim sxx As Double = xx
                                        Dim sxy As Double = yy
                                        Dim sxz As Double = zz

                                        CoordTool.CalcMove3D(ptEx, ptEy, ptEz, sinex, siney, sinez, sinsx, sinsy, sinsz, _originOffset, xx, yy, zz)
                                        Dim exx As Double = xx
                                        Dim exy As Double = yy
                                        Dim exz As Double = zz

                                        Dim barHalf As Double = Detail3D.ToLargerBarSize(Val(store)) / 2

                                        RM = -(obs(3, 1) * sxx + obs(3, 2) * sxy + obs(3, 3) * sxz) '   芯軸座標と始点を含む平面
                                        RR = -(obs(3, 1) * exx + obs(3, 2) * exy + obs(3, 3) * exz) '   芯軸座標と終点を含む平面

                                        ReDim tx(7)
                                        ReDim tx2(7)

                                        ' From here sxx to exz hold ptS and ptE in local
                                        ' coordinates, and the corners below are built from them.
                                        CoordTool.Observation(ptSx, ptSy, ptSz, obs, sxx, sxy, sxz)
                                        CoordTool.Observation(ptEx, ptEy, ptEz, obs, exx, exy, exz)


                                        For iix As Integer = 0 To 3

                                            ' Refreshes _clearance and _offsetY for quadrant iix
                                            ' from _cornerPlate before this corner reads them.
                                            SetBoundaryByQuadrant(iix, _cornerPlate, _clearance, _offsetY)

                                            ' Corners 0 to 3 sit at the start and 4 to 7 at the
                                            ' end, in the same quadrant order.
                                            Select Case iix
                                                Case 0
                                                    signX = -1 : signY = -1
                                                Case 1
                                                    signX = 1 : signY = -1
                                                Case 2
                                                    signX = 1 : signY = 1
                                                Case 3
                                                    signX = -1 : signY = 1
                                            End Select

                                            ' The corner sits inside the section face by the
                                            ' clearance plus half a bar. With buzai1 600,
                                            ' _clearance 40 and barHalf 7, it is 300 - 47 = 253
                                            ' from the core on local X. invObs turns the local point
                                            ' back into world coordinates.
                                            CoordTool.Observation(sxx + (buzai1 / 2 - (_clearance + barHalf)) * signX, sxy + (buzai2 / 2 - (_offsetY + barHalf)) * signY, sxz, invObs, xx, yy, zz)
                                            tx(iix).X = xx
                                            tx(iix).Y = yy
                                            tx(iix).Z = zz

                                            CoordTool.Observation(exx + (buzai1 / 2 - (_clearance + barHalf)) * signX, exy + (buzai2 / 2 - (_offsetY + barHalf)) * signY, exz, invObs, xx, yy, zz)
                                            tx(iix + 4).X = xx
                                            tx(iix + 4).Y = yy
                                            tx(iix + 4).Z = zz
                                        Next


                                        maxlen = Math.Sqrt((sinex - sinsx) ^ 2 + (siney - sinsy) ^ 2 + (sinez - sinsz) ^ 2) / 2

                                        ' The same half-core shift as for PointNum -1 solids,
                                        ' applied to all four start corners (headnum 1) or all
                                        ' four end corners (headnum 2).
                                        If headnum = 1 Then
                                            For i1 As Integer = 1 To 4
                                                CoordTool.CalcMove3D(tx(i1 - 1).X, tx(i1 - 1).Y, tx(i1 - 1).Z, sinsx, sinsy, sinsz, sinex, siney, sinez, maxlen, xx, yy, zz)
                                                tx(i1 - 1).X = xx
                                                tx(i1 - 1).Y = yy
                                                tx(i1 - 1).Z = zz
                                            Next
                                        ElseIf headnum = 2 Then
                                            For i3 As Integer = 5 To 8
                                                CoordTool.CalcMove3D(tx(i3 - 1).X, tx(i3 - 1).Y, tx(i3 - 1).Z, sinex, siney, sinez, sinsx, sinsy, sinsz, maxlen, xx, yy, zz)
                                                tx(i3 - 1).X = xx
                                                tx(i3 - 1).Y = yy
                                                tx(i3 - 1).Z = zz
                                            Next
                                        End If

                                        ' Record points 1 to 8 receive tx(0) to tx(7) in world
                                        ' coordinates.
                                        For i6 As Integer = 1 To 8
                                            _detailResult.HoopStps(ipn3).Points(i6).x = tx(i6 - 1).X
                                            _detailResult.HoopStps(ipn3).Points(i6).y = tx(i6 - 1).Y
                                            _detailResult.HoopStps(ipn3).Points(i6).z = tx(i6 - 1).Z
                                        Next

                                    Else

                                        Dim sxx As Double
                                        Dim sxy As Double
                                        Dim sxz As Double

                                        Dim exx As Double
                                        Dim exy As Double
                                        Dim exz As Double

                                        ' After a top cut below the start, the cut ends are used
                                        ' as they are; otherwise both are shifted _originOffset
                                        ' inward along the core.
                                        If ptEz < sinsz Then
                                            sxx = ptSx      '   この部分の座標数値の順序に注意すること
                                            sxy = ptSy
                                            sxz = ptSz

                                            exx = ptEx      '   この部分の座標数値の順序に注意すること
                                            exy = ptEy
                                            exz = ptEz

                                        Else

                                            CoordTool.CalcMove3D(ptSx, ptSy, ptSz, sinsx, sinsy, sinsz, sinex, siney, sinez, _originOffset, xx, yy, zz)
                                            sxx = xx     '   この部分の座標数値の順序に注意すること
                                            sxy = yy
                                            sxz = zz

                                            CoordTool.CalcMove3D(ptEx, ptEy, ptEz, sinex, siney, sinez, sinsx, sinsy, sinsz, _originOffset, xx, yy, zz)
                                            exx = xx      '   この部分の座標数値の順序に注意すること
                                            exy = yy
                                            exz = zz
                                        End If


                                        ' Planes perpendicular to the core through the chosen
                                        ' start and end points.
                                        RM = -(obs(3, 1) * sxx + obs(3, 2) * sxy + obs(3, 3) * sxz) '   芯軸座標と始点を含む平面
                                        RR = -(obs(3, 1) * exx + obs(3, 2) * exy + obs(3, 3) * exz) '   芯軸座標と終点を含む平面

                                        ReDim tx(7)
                                        ReDim tx2(7)

                                        For i4 As Integer = 0 To 3

                                            ' The line through solid points 1+i4 and 5+i4 is cut
                                            ' by the start plane and, below, by the end plane, so
                                            ' tx(0..3) and tx(4..7) are the solid's cross-section
                                            ' corners at the two ends.
                                            CoordTool.CalcCrossLinePlane(column.Solids(vSn).Points(1 + i4).x, column.Solids(vSn).Points(1 + i4).y, column.Solids(vSn).Points(1 + i4).z, column.Solids(vSn).Points(5 + i4).x, column.Solids(vSn).Points(5 + i4).y, column.Solids(vSn).Points(5 + i4).z, obs(3, 1), obs(3, 2), obs(3, 3), RM, xx, yy, zz)

                                            PM = -Math.Sign(xx * obs(1, 1) + yy * obs(1, 2) + zz * obs(1, 3) + obs(1, 4))
                                            QM = -Math.Sign(xx * obs(2, 1) + yy * obs(2, 2) + zz * obs(2, 3) + obs(2, 4))

                                            ' Both moves use distance 0, so tx(i4) is the cut
                                            ' point itself; no clearance inset applies in this
                                            ' branch.
                                            CoordTool.CalcMove3D(xx, yy, zz, 0, 0, 0, obs(1, 1), obs(1, 2), obs(1, 3), 0, exx, exy, exz)
                                            CoordTool.CalcMove3D(exx, exy, exz, 0, 0, 0, obs(2, 1), obs(2, 2), obs(2, 3), 0, tx(i4).X, tx(i4).Y, tx(i4).Z)

                                            CoordTool.CalcCrossLinePlane(column.Solids(vSn).Points(1 + i4).x, column.Solids(vSn).Points(1 + i4).y, column.Solids(vSn).Points(1 + i4).z, column.Solids(vSn).Points(5 + i4).x, column.Solids(vSn).Points(5 + i4).y, column.Solids(vSn).Points(5 + i4).z, obs(3, 1), obs(3, 2), obs(3, 3), RR, xx, yy, zz)

                                            PM = -Math.Sign(xx * obs(1, 1) + yy * obs(1, 2) + zz * obs(1, 3) + obs(1, 4))
                                            QM = -Math.Sign(xx * obs(2, 1) + yy * obs(2, 2) + zz * obs(2, 3) + obs(2, 4))

                                            CoordTool.CalcMove3D(xx, yy, zz, 0, 0, 0, obs(1, 1), obs(1, 2), obs(1, 3), 0, exx, exy, exz)
                                            CoordTool.CalcMove3D(exx, exy, exz, 0, 0, 0, obs(2, 1), obs(2, 2), obs(2, 3), 0, tx(i4 + 4).X, tx(i4 + 4).Y, tx(i4 + 4).Z)
                                        Next

                                        maxlen = Math.Sqrt((sinex - sinsx) ^ 2 + (siney - sinsy) ^ 2 + (sinez - sinsz) ^ 2) / 2

                                        If headnum = 1 Then
                                            For i1 As Integer = 1 To 4
                                                CoordTool.CalcMove3D(tx(i1 - 1).X, tx(i1 - 1).Y, tx(i1 - 1).Z, sinsx, sinsy, sinsz, sinex, siney, sinez, maxlen, xx, yy, zz)
                                                tx(i1 - 1).X = xx
                                                tx(i1 - 1).Y = yy
                                                tx(i1 - 1).Z = zz

                                            Next
                                        ElseIf headnum = 2 Then
                                            For i3 As Integer = 5 To 8
                                                CoordTool.CalcMove3D(tx(i3 - 1).X, tx(i3 - 1).Y, tx(i3 - 1).Z, sinex, siney, sinez, sinsx, sinsy, sinsz, maxlen, xx, yy, zz)
                                                tx(i3 - 1).X = xx
                                                tx(i3 - 1).Y = yy
                                                tx(i3 - 1).Z = zz

                                            Next
                                        End If


                                        For i6 As Integer = 1 To 8
                                            _detailResult.HoopStps(ipn3).Points(i6).x = tx(i6 - 1).X
                                            _detailResult.HoopStps(ipn3).Points(i6).y = tx(i6 - 1).Y
                                            _detailResult.HoopStps(ipn3).Points(i6).z = tx(i6 - 1).Z
                                        Next

                                    End If
                                End If

                                ' Runs for every 8-point solid not marked PointNot, even when no
                                ' record was added above; the planes pass through the cut ends ptS
                                ' and ptE.
                                RM = -(obs(3, 1) * ptSx + obs(3, 2) * ptSy + obs(3, 3) * ptSz) '   芯軸座標と始点を含む平面
                                RR = -(obs(3, 1) * ptEx + obs(3, 2) * ptEy + obs(3, 3) * ptEz) '   芯軸座標と終点を含む平面

                                ReDim tx(7)

                                For i5 As Integer = 0 To 3

                                    SetBoundaryByQuadrant(i5, _cornerPlate, _clearance, _offsetY)

                                    ' The solid edge is cut at the start plane here, and at the
                                    ' end plane into slots 4 to 7 below.
                                    CoordTool.CalcCrossLinePlane(column.Solids(vSn).Points(1 + i5).x, column.Solids(vSn).Points(1 + i5).y, column.Solids(vSn).Points(1 + i5).z, column.Solids(vSn).Points(5 + i5).x, column.Solids(vSn).Points(5 + i5).y, column.Solids(vSn).Points(5 + i5).z, obs(3, 1), obs(3, 2), obs(3, 3), RM, xx, yy, zz)

                                    ' PM and QM are minus the sign of the cut point's local X and
                                    ' Y, so the moves below go toward the core axis; a point
                                    ' exactly on an axis gets sign 0 and is not moved across it.
                                    PM = -Math.Sign(xx * obs(1, 1) + yy * obs(1, 2) + zz * obs(1, 3) + obs(1, 4))
                                    QM = -Math.Sign(xx * obs(2, 1) + yy * obs(2, 2) + zz * obs(2, 3) + obs(2, 4))

                                    ' Inset example: a cut at local (300, -250) with _clearance 40
                                    ' and _offsetY 35 gives PM -1 and QM +1 and ends at (260,
                                    ' -215).
                                    CoordTool.CalcMove3D(xx, yy, zz, 0, 0, 0, obs(1, 1), obs(1, 2), obs(1, 3), _clearance * PM, mvX, mvY, mvZ)
                                    CoordTool.CalcMove3D(mvX, mvY, mvZ, 0, 0, 0, obs(2, 1), obs(2, 2), obs(2, 3), _offsetY * QM, tx(i5).X, tx(i5).Y, tx(i5).Z)

                                    CoordTool.CalcCrossLinePlane(column.Solids(vSn).Points(1 + i5).x, column.Solids(vSn).Points(1 + i5).y, column.Solids(vSn).Points(1 + i5).z, column.Solids(vSn).Points(5 + i5).x, column.Solids(vSn).Points(5 + i5).y, column.Solids(vSn).Points(5 + i5).z, obs(3, 1), obs(3, 2), obs(3, 3), RR, xx, yy, zz)

                                    PM = -Math.Sign(xx * obs(1, 1) + yy * obs(1, 2) + zz * obs(1, 3) + obs(1, 4))
                                    QM = -Math.Sign(xx * obs(2, 1) + yy * obs(2, 2) + zz * obs(2, 3) + obs(2, 4))

                                    CoordTool.CalcMove3D(xx, yy, zz, 0, 0, 0, obs(1, 1), obs(1, 2), obs(1, 3), _clearance * PM, mvX, mvY, mvZ)
                                    CoordTool.CalcMove3D(mvX, mvY, mvZ, 0, 0, 0, obs(2, 1), obs(2, 2), obs(2, 3), _offsetY * QM, tx(i5 + 4).X, tx(i5 + 4).Y, tx(i5 + 4).Z)
                                Next

                                ReDim tx2(7)

                                For i9 As Integer = 0 To 7
                                    tx2(i9) = New Detail3D.Polygon3DStructure_Dbl
                                    tx2(i9).X = tx(i9).X
                                    tx2(i9).Y = tx(i9).Y
                                    tx2(i9).Z = tx(i9).Z
                                Next

                                ' Without intermediate bars the corners are reduced to local end
                                ' points plus two widths for AppendHoopPoints.
                                If stnogai = 0 Then

                                    CoordTool.Observation(tx(0).X, tx(0).Y, tx(0).Z, obs, o0x, o0y, o0z)
                                    CoordTool.Observation(tx(1).X, tx(1).Y, tx(1).Z, obs, o1x, o1y, o1z)
                                    CoordTool.Observation(tx(3).X, tx(3).Y, tx(3).Z, obs, o3x, o3y, o3z)
                                    CoordTool.Observation(tx(4).X, tx(4).Y, tx(4).Z, obs, o4x, o4y, o4z)
                                    CoordTool.Observation(tx(5).X, tx(5).Y, tx(5).Z, obs, o5x, o5y, o5z)
                                    CoordTool.Observation(tx(7).X, tx(7).Y, tx(7).Z, obs, o7x, o7y, o7z)

                                    ReDim tx(3)

                                    CoordTool.Observation(ptSx, ptSy, ptSz, obs, tx(0).X, tx(0).Y, tx(0).Z)
                                    ' Widths are flat distances in the local XY plane: corner 0 to
                                    ' 1 and 0 to 3 at the start, 4 to 5 and 4 to 7 at the end.
                                    ' Corners at (-260, -215), (260, -215) and (-260, 215) give
                                    ' 520 and 430.
                                    tx(1).X = CoordTool.PointPointDist(o0x, o0y, o1x, o1y)
                                    tx(1).Y = CoordTool.PointPointDist(o0x, o0y, o3x, o3y)

                                    CoordTool.Observation(ptEx, ptEy, ptEz, obs, tx(2).X, tx(2).Y, tx(2).Z)
                                    tx(3).X = CoordTool.PointPointDist(o4x, o4y, o5x, o5y)
                                    tx(3).Y = CoordTool.PointPointDist(o4x, o4y, o7x, o7y)

                                    ' The Z slots match PointNum -1 solids: core end and start Z
                                    ' here, the cut length in the other branch.
                                    tx(1).Z = sinez
                                    tx(3).Z = sinsz

                                    ' The placement angle of the entry's type is passed as the
                                    ' second argument.
                                    Dim xCenter As Double
                                    If lineID = 2302 Then
                                        xCenter = FileFormat.ColumnCoreHatch.AngleRC
                                    Else
                                        xCenter = FileFormat.FoundationCoreHatch.Angle
                                    End If
                                    AppendHoopPoints(1, xCenter, obs, invObs, hoopFlag, tx, pstonaigai, _detailResult, haisuu, headnum)

                                Else

                                    CoordTool.Observation(tx(0).X, tx(0).Y, tx(0).Z, obs, o0x, o0y, o0z)
                                    CoordTool.Observation(tx(1).X, tx(1).Y, tx(1).Z, obs, o1x, o1y, o1z)
                                    CoordTool.Observation(tx(3).X, tx(3).Y, tx(3).Z, obs, o3x, o3y, o3z)
                                    CoordTool.Observation(tx(4).X, tx(4).Y, tx(4).Z, obs, o4x, o4y, o4z)
                                    CoordTool.Observation(tx(5).X, tx(5).Y, tx(5).Z, obs, o5x, o5y, o5z)
                                    CoordTool.Observation(tx(7).X, tx(7).Y, tx(7).Z, obs, o7x, o7y, o7z)

                                    ReDim tx(3)

                                    CoordTool.Observation(ptSx, ptSy, ptSz, obs, tx(0).X, tx(0).Y, tx(0).Z)
                                    tx(1).X = CoordTool.PointPointDist(o0x, o0y, o1x, o1y)
                                    tx(1).Y = CoordTool.PointPointDist(o0x, o0y, o3x, o3y)

                                    CoordTool.Observation(ptEx, ptEy, ptEz, obs, tx(2).X, tx(2).Y, tx(2).Z)
                                    tx(3).X = CoordTool.PointPointDist(o4x, o4y, o5x, o5y)
                                    tx(3).Y = CoordTool.PointPointDist(o4x, o4y, o7x, o7y)

                                    ' The cut length between ptS and ptE, as for PointNum -1
                                    ' solids.
                                    tx(1).Z = Math.Sqrt((ptEx - ptSx) * (ptEx - ptSx) + (ptEy - ptSy) * (ptEy - ptSy) + (ptEz - ptSz) * (ptEz - ptSz))
                                    tx(3).Z = sinsz
                                    Dim CenterX As Double
                                    If lineID = 2302 Then
                                        CenterX = FileFormat.ColumnCoreHatch.AngleRC
                                    Else
                                        CenterX = FileFormat.FoundationCoreHatch.Angle
                                    End If

                                    ' The same local summary points, handed to BuildSubHoopShapes.
                                    BuildSubHoopShapes(1, CenterX, obs, invObs, hoopFlag, tx, pstonaigai, _detailResult, haisuu, headnum)

                                End If
                            End If

                    End Select

                Next

                '   次回の範囲をセット
                column.Det3DRec = Detail3D.DetailCount + 1

            End If

            ' Reached on every path; only accepted entries moved column.Det3DRec to one past
            ' Detail3D.DetailCount.
            BuildColumnDetail = True

        End Function

    End Class

End Namespace
