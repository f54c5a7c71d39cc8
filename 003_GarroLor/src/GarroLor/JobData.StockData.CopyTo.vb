Option Strict Off
Option Explicit On
Imports SCLib
Imports GarroLor.FileFormat

Namespace GarroLor
Partial Public Class JobData
    Partial Public Class StockData


        ''' <summary>
        ''' Copies every member of this snapshot into the shared JobData members, cloning each
        ''' record so that later edits on either side do not reach the other. If a Clone call throws
        ''' partway through, the blocks already run stay applied and the later ones do not. JobData
        ''' is then left holding a mix of restored and earlier working data.
        ''' </summary>
        Public Sub CopyToJobData()
            '押さえデータ
            JobData.GIDMAX = GIDMAX
            ' The grid counts and base values are plain assignments. When the snapshot holds no
            ' value for them, nothing here checks for it.
            JobData.Nspx = Nspx
            ' Nspy and Nspz are copied the same way as Nspx. None of the three is read back in
            ' this method, so the order of these assignments does not change the result.
            JobData.Nspy = Nspy
            JobData.Nspz = Nspz
            ' SpanTX, SpanTY and SpanTZ have no Nothing check, so they must be set before this
            ' runs, because UBound raises on an unset array. Their elements are assigned directly
            ' rather than cloned.
            ReDim JobData.SpanTX(UBound(SpanTX))
            ' ReDim keeps the snapshot's upper bound. For example, UBound 4 gives five slots, 0 to
            ' 4, and the loop fills all of them.
            For i As Integer = 0 To UBound(SpanTX)
                ' Index i runs from 0 to the snapshot's upper bound, which is the same bound just
                ' passed to ReDim. Every write therefore lands inside the new working array, and
                ' no slot is left unwritten.
                JobData.SpanTX(i) = SpanTX(i)
            Next
            ' SpanTY is sized from its own UBound, not from SpanTX's, so the three span arrays can
            ' end up with different lengths. For example, SpanTX with UBound 3 and SpanTY with
            ' UBound 1 give four and two working slots.
            ReDim JobData.SpanTY(UBound(SpanTY))
            For i As Integer = 0 To UBound(SpanTY)
                JobData.SpanTY(i) = SpanTY(i)
            Next
            ' SpanTZ follows the same steps. If SpanTX or SpanTY raised on an unset array, this
            ' line is never reached, and JobData.SpanTZ keeps its earlier contents.
            ReDim JobData.SpanTZ(UBound(SpanTZ))
            For i As Integer = 0 To UBound(SpanTZ)
                JobData.SpanTZ(i) = SpanTZ(i)
            Next
            ' KijyunKAI, KijyunGL and NearDist are written only after all three span arrays are
            ' rebuilt. An exception in the span blocks therefore leaves these base values at their
            ' earlier working values.
            JobData.KijyunKAI = KijyunKAI
            JobData.KijyunGL = KijyunGL
            ' NearDist ends the unguarded part. From the next block to the end of the method,
            ' every member is checked for Nothing before it is read.
            JobData.NearDist = NearDist

            'ジョブINFODATA
            If JobInfo IsNot Nothing Then
                ' A single record is replaced by its clone. When the snapshot member is Nothing,
                ' the working value is kept as it was rather than cleared, so data from before the
                ' restore survives.
                JobData.JobInfo = JobInfo.Clone
            End If
            ' The three MenuOnOff arrays are guarded one by one. A snapshot that holds only
            ' MenuOnOffDraw rebuilds that array and leaves the Input and Estm working arrays
            ' untouched.
            If MenuOnOffInput IsNot Nothing Then
                ' ReDim without Preserve drops the previous working array. Snapshot slots that are
                ' Nothing stay Nothing in the new array, so indexes line up one to one with the
                ' snapshot. An empty snapshot array (UBound -1) gives an empty working array, and
                ' the loop does not run.
                ReDim JobData.MenuOnOffInput(UBound(MenuOnOffInput))
                ' The loop starts at 0 because a Visual Basic ReDim always gives a lower bound of
                ' 0. The upper bound is the same value that sized the array.
                For i As Integer = 0 To UBound(MenuOnOffInput)
                    If MenuOnOffInput(i) IsNot Nothing Then
                        If MenuOnOffInput(i) IsNot Nothing Then
                            ' With Option Strict Off, the value returned by Clone is converted to
                            ' the target element type at run time. A type mismatch shows up as an
                            ' InvalidCastException here rather than at compile time.
                            JobData.MenuOnOffInput(i) = MenuOnOffInput(i).Clone
                        End If
                    End If
                Next
            End If
            ' Traced example: a snapshot with UBound 2 whose slot 1 is Nothing gives a working
            ' array of three slots. Slots 0 and 2 hold clones and slot 1 holds Nothing.
            If MenuOnOffDraw IsNot Nothing Then
                ReDim JobData.MenuOnOffDraw(UBound(MenuOnOffDraw))
                For i As Integer = 0 To UBound(MenuOnOffDraw)
                    If MenuOnOffDraw(i) IsNot Nothing Then
                        JobData.MenuOnOffDraw(i) = MenuOnOffDraw(i).Clone
                    End If
                Next
            End If
            ' MenuOnOffEstm is rebuilt after MenuOnOffDraw. If a Clone in the Draw loop throws,
            ' this working array is not touched at all.
            If MenuOnOffEstm IsNot Nothing Then
                ReDim JobData.MenuOnOffEstm(UBound(MenuOnOffEstm))
                For i As Integer = 0 To UBound(MenuOnOffEstm)
                    If MenuOnOffEstm(i) IsNot Nothing Then
                        JobData.MenuOnOffEstm(i) = MenuOnOffEstm(i).Clone
                    End If
                Next
            End If

            '入力系
            If KEI001 IsNot Nothing Then
                ' The snapshot and JobData names differ for these records (KEI001 to
                ' KeiRecord001Value, KEI401 to KeiRecords401). A new field has to be wired to the
                ' right target by hand.
                JobData.KeiRecord001Value = KEI001.Clone
            End If
            ' KEI002 is a single record written to KeiRecord002Value. Like KEI001, it leaves the
            ' working value in place when the snapshot holds Nothing.
            If KEI002 IsNot Nothing Then
                JobData.KeiRecord002Value = KEI002.Clone
            End If
            ' The target is sized from KEI401, so the working array always takes the snapshot's
            ' length, whether larger or smaller than before. A working array with UBound 9,
            ' restored from a snapshot with UBound 4, ends with five slots.
            If KEI401 IsNot Nothing Then
                ReDim JobData.KeiRecords401(UBound(KEI401))
                For i As Integer = 0 To UBound(KEI401)
                    If KEI401(i) IsNot Nothing Then
                        JobData.KeiRecords401(i) = KEI401(i).Clone
                    End If
                Next
            End If
            ' KEI402 goes to KeiRecords402 by the same steps, independently of KEI401. The two
            ' working arrays can end with different lengths.
            If KEI402 IsNot Nothing Then
                ReDim JobData.KeiRecords402(UBound(KEI402))
                For i As Integer = 0 To UBound(KEI402)
                    If KEI402(i) IsNot Nothing Then
                        JobData.KeiRecords402(i) = KEI402(i).Clone
                    End If
                Next
            End If
            ' JikuName is handled by a single Clone call on the whole member instead of a per-slot
            ' loop. How deep the copy goes is therefore decided by that member's own Clone.
            If JikuName IsNot Nothing Then
                JobData.JikuName = JikuName.Clone
            End If
            ' JikuHide is guarded separately from JikuName. One of them can be restored while the
            ' other keeps its earlier working value.
            If JikuHide IsNot Nothing Then
                JobData.JikuHide = JikuHide.Clone
            End If
            ' After this ReDim, JobData no longer refers to the previous DummyFloor array. This
            ' holds even when every snapshot slot is Nothing, in which case the new array holds
            ' only Nothing.
            If DummyFloor IsNot Nothing Then
                ReDim JobData.DummyFloor(UBound(DummyFloor))
                For i As Integer = 0 To UBound(DummyFloor)
                    If DummyFloor(i) IsNot Nothing Then
                        JobData.DummyFloor(i) = DummyFloor(i).Clone
                    End If
                Next
            End If

            '計算用系
            If KeiTori IsNot Nothing Then
                ' The ReDim runs before any slot is cloned, so JobData.KeiTori is swapped for a
                ' fresh array of the snapshot's length at once. Until the loop finishes, slots it
                ' has not yet reached are Nothing.
                ReDim JobData.KeiTori(UBound(KeiTori))
                For i As Integer = 0 To UBound(KeiTori)
                    If KeiTori(i) IsNot Nothing Then
                        JobData.KeiTori(i) = KeiTori(i).Clone
                    End If
                Next
            End If
            If KeiNode IsNot Nothing Then
                ReDim JobData.KeiNode(UBound(KeiNode))
                ' Traced failure: if KeiNode(3).Clone throws, JobData.KeiNode already holds the
                ' new array with slots 0 to 2 filled and slots 3 onward Nothing. KeiTori above has
                ' already been fully restored.
                For i As Integer = 0 To UBound(KeiNode)
                    If KeiNode(i) IsNot Nothing Then
                        JobData.KeiNode(i) = KeiNode(i).Clone
                    End If
                Next
            End If

            ' VerticalPlane is sized from its own snapshot bound, and HorizontalPlane below from
            ' its own. Nothing here keeps the two lengths in step.
            If VerticalPlane IsNot Nothing Then
                ReDim JobData.VerticalPlane(UBound(VerticalPlane))
                For i As Integer = 0 To UBound(VerticalPlane)
                    If VerticalPlane(i) IsNot Nothing Then
                        JobData.VerticalPlane(i) = VerticalPlane(i).Clone
                    End If
                Next
            End If
            ' HorizontalPlane is restored after VerticalPlane. A Nothing snapshot member for
            ' either one leaves only that working array as it was.
            If HorizontalPlane IsNot Nothing Then
                ReDim JobData.HorizontalPlane(UBound(HorizontalPlane))
                For i As Integer = 0 To UBound(HorizontalPlane)
                    If HorizontalPlane(i) IsNot Nothing Then
                        JobData.HorizontalPlane(i) = HorizontalPlane(i).Clone
                    End If
                Next
            End If

            ' Slot positions stay as they are in the snapshot, and Nothing slots are not packed
            ' out. Code that finds a record by index gets the same index it had when the snapshot
            ' was taken.
            If KeiToolLine IsNot Nothing Then
                ReDim JobData.KeiToolLine(UBound(KeiToolLine))
                For i As Integer = 0 To UBound(KeiToolLine)
                    If KeiToolLine(i) IsNot Nothing Then
                        JobData.KeiToolLine(i) = KeiToolLine(i).Clone
                    End If
                Next
            End If

            ' KeiEnko closes the calculation group. By the time it runs, each calculation array
            ' that is non-Nothing in the snapshot has replaced its working array.
            If KeiEnko IsNot Nothing Then
                ReDim JobData.KeiEnko(UBound(KeiEnko))
                For i As Integer = 0 To UBound(KeiEnko)
                    If KeiEnko(i) IsNot Nothing Then
                        JobData.KeiEnko(i) = KeiEnko(i).Clone
                    End If
                Next
            End If

            '処理中間ファイル系
            If BLDSTD IsNot Nothing Then
                ' BLDSTD and MateFcStd are single records, so they get one Clone each and no
                ' ReDim.
                JobData.BuildSettings = BLDSTD.Clone
            End If
            ' MateFcStd uses the same name on both sides, unlike BLDSTD, which is written to
            ' BuildSettings.
            If MateFcStd IsNot Nothing Then
                JobData.MateFcStd = MateFcStd.Clone
            End If

            If MateFcZs IsNot Nothing Then
                ' MateFcZs is cloned slot by slot, while MateFcZsBase below is a single record
                ' cloned once. The two are restored independently, and either one can stay
                ' unchanged if its snapshot member is Nothing.
                ReDim JobData.MateFcZs(UBound(MateFcZs))
                For i As Integer = 0 To UBound(MateFcZs)
                    If MateFcZs(i) IsNot Nothing Then
                        JobData.MateFcZs(i) = MateFcZs(i).Clone
                    End If
                Next
            End If
            If MateFcZsBase IsNot Nothing Then
                JobData.MateFcZsBase = MateFcZsBase.Clone
            End If

            ' MateRebarStd is an array rebuilt slot by slot, while MateFcStd above is a single
            ' record cloned once. The two standard members are therefore restored by different
            ' steps.
            If MateRebarStd IsNot Nothing Then
                ReDim JobData.MateRebarStd(UBound(MateRebarStd))
                For i As Integer = 0 To UBound(MateRebarStd)
                    If MateRebarStd(i) IsNot Nothing Then
                        JobData.MateRebarStd(i) = MateRebarStd(i).Clone
                    End If
                Next
            End If
            If MateRebarZs IsNot Nothing Then
                ' Both dimensions keep the snapshot's bounds. For example, UBound 2 by UBound 9
                ' gives a 3 by 10 array, and all 30 cells are visited. A Nothing cell stays
                ' Nothing.
                ReDim JobData.MateRebarZs(UBound(MateRebarZs, 1), UBound(MateRebarZs, 2))
                ' Rows come from dimension 1 and columns from dimension 2. The inner loop finishes
                ' a whole row before i moves on, so cells are cloned in the order (0,0), (0,1) and
                ' so on, one row at a time.
                For i As Integer = 0 To UBound(MateRebarZs, 1)
                    ' Both loop bounds are read from the snapshot array, and they are the same
                    ' bounds used by the two-dimensional ReDim. Every (i, ii) pair is therefore
                    ' inside the working array.
                    For ii As Integer = 0 To UBound(MateRebarZs, 2)
                        If MateRebarZs(i, ii) IsNot Nothing Then
                            JobData.MateRebarZs(i, ii) = MateRebarZs(i, ii).Clone
                        End If
                    Next
                Next
            End If
            ' MateFcZsBase is a single record, but MateRebarZsBase is an array, so it gets its own
            ' ReDim and per-slot loop.
            If MateRebarZsBase IsNot Nothing Then
                ReDim JobData.MateRebarZsBase(UBound(MateRebarZsBase))
                For i As Integer = 0 To UBound(MateRebarZsBase)
                    If MateRebarZsBase(i) IsNot Nothing Then
                        JobData.MateRebarZsBase(i) = MateRebarZsBase(i).Clone
                    End If
                Next
            End If

            ' HighBar, BarJoint and GBtmAnc each follow the one-array pattern in this order. A
            ' throw in the HighBar loop ends the method before BarJoint and GBtmAnc are touched.
            If HighBar IsNot Nothing Then
                ReDim JobData.HighBar(UBound(HighBar))
                For i As Integer = 0 To UBound(HighBar)
                    If HighBar(i) IsNot Nothing Then
                        JobData.HighBar(i) = HighBar(i).Clone
                    End If
                Next
            End If
            If BarJoint IsNot Nothing Then
                ReDim JobData.BarJoint(UBound(BarJoint))
                For i As Integer = 0 To UBound(BarJoint)
                    If BarJoint(i) IsNot Nothing Then
                        JobData.BarJoint(i) = BarJoint(i).Clone
                    End If
                Next
            End If
            ' An empty GBtmAnc snapshot (UBound -1) still replaces the working array with an empty
            ' one. A Nothing snapshot member, by contrast, leaves the working array in place.
            If GBtmAnc IsNot Nothing Then
                ReDim JobData.GBtmAnc(UBound(GBtmAnc))
                For i As Integer = 0 To UBound(GBtmAnc)
                    If GBtmAnc(i) IsNot Nothing Then
                        JobData.GBtmAnc(i) = GBtmAnc(i).Clone
                    End If
                Next
            End If

            ' Kozai is sized only from its own snapshot bound. Its length is not checked against
            ' any other array restored here.
            If Kozai IsNot Nothing Then
                ReDim JobData.Kozai(UBound(Kozai))
                For i As Integer = 0 To UBound(Kozai)
                    If Kozai(i) IsNot Nothing Then
                        JobData.Kozai(i) = Kozai(i).Clone
                    End If
                Next
            End If

            ' DefKeyFugo is cloned whole with one call and has no ReDim. Its shape after the
            ' restore is whatever its Clone returns.
            If DefKeyFugo IsNot Nothing Then
                JobData.DefKeyFugo = DefKeyFugo.Clone
            End If

            '伏図
            If FFFSTA IsNot Nothing Then
                ' The member start arrays below follow the same rule: one clone per non-Nothing
                ' slot, and the target keeps its old array when the snapshot member is Nothing.
                ReDim JobData.FFFSTA(UBound(FFFSTA))
                For i As Integer = 0 To UBound(FFFSTA)
                    If FFFSTA(i) IsNot Nothing Then
                        JobData.FFFSTA(i) = FFFSTA(i).Clone
                    End If
                Next
            End If
            ' From here down to BSIGSTA, each array is independent of its neighbours. A Nothing
            ' member in the snapshot skips only that one array.
            If KUISTA IsNot Nothing Then
                ReDim JobData.KUISTA(UBound(KUISTA))
                For i As Integer = 0 To UBound(KUISTA)
                    If KUISTA(i) IsNot Nothing Then
                        JobData.KUISTA(i) = KUISTA(i).Clone
                    End If
                Next
            End If
            If FCCSTA IsNot Nothing Then
                ReDim JobData.FCCSTA(UBound(FCCSTA))
                For i As Integer = 0 To UBound(FCCSTA)
                    If FCCSTA(i) IsNot Nothing Then
                        JobData.FCCSTA(i) = FCCSTA(i).Clone
                    End If
                Next
            End If
            ' Traced example: CCCSTA with UBound 0 gives a working array of a single slot. That
            ' slot holds either a clone of CCCSTA(0) or Nothing.
            If CCCSTA IsNot Nothing Then
                ReDim JobData.CCCSTA(UBound(CCCSTA))
                For i As Integer = 0 To UBound(CCCSTA)
                    If CCCSTA(i) IsNot Nothing Then
                        JobData.CCCSTA(i) = CCCSTA(i).Clone
                    End If
                Next
            End If
            If PPPSTA IsNot Nothing Then
                ReDim JobData.PPPSTA(UBound(PPPSTA))
                For i As Integer = 0 To UBound(PPPSTA)
                    If PPPSTA(i) IsNot Nothing Then
                        JobData.PPPSTA(i) = PPPSTA(i).Clone
                    End If
                Next
            End If
            If NNNSTA IsNot Nothing Then
                ReDim JobData.NNNSTA(UBound(NNNSTA))
                For i As Integer = 0 To UBound(NNNSTA)
                    If NNNSTA(i) IsNot Nothing Then
                        JobData.NNNSTA(i) = NNNSTA(i).Clone
                    End If
                Next
            End If
            If BPLSTA IsNot Nothing Then
                ReDim JobData.BPLSTA(UBound(BPLSTA))
                For i As Integer = 0 To UBound(BPLSTA)
                    If BPLSTA(i) IsNot Nothing Then
                        JobData.BPLSTA(i) = BPLSTA(i).Clone
                    End If
                Next
            End If
            If CBPSTA IsNot Nothing Then
                ReDim JobData.CBPSTA(UBound(CBPSTA))
                For i As Integer = 0 To UBound(CBPSTA)
                    If CBPSTA(i) IsNot Nothing Then
                        JobData.CBPSTA(i) = CBPSTA(i).Clone
                    End If
                Next
            End If

            ' GGGSTA, CGGSTA, FGGSTA and CFGSTA are restored in that order. A throw partway
            ' through leaves the later ones of the four holding their earlier working arrays.
            If GGGSTA IsNot Nothing Then
                ReDim JobData.GGGSTA(UBound(GGGSTA))
                For i As Integer = 0 To UBound(GGGSTA)
                    If GGGSTA(i) IsNot Nothing Then
                        JobData.GGGSTA(i) = GGGSTA(i).Clone
                    End If
                Next
            End If
            If CGGSTA IsNot Nothing Then
                ReDim JobData.CGGSTA(UBound(CGGSTA))
                For i As Integer = 0 To UBound(CGGSTA)
                    If CGGSTA(i) IsNot Nothing Then
                        JobData.CGGSTA(i) = CGGSTA(i).Clone
                    End If
                Next
            End If
            If FGGSTA IsNot Nothing Then
                ReDim JobData.FGGSTA(UBound(FGGSTA))
                For i As Integer = 0 To UBound(FGGSTA)
                    If FGGSTA(i) IsNot Nothing Then
                        JobData.FGGSTA(i) = FGGSTA(i).Clone
                    End If
                Next
            End If
            If CFGSTA IsNot Nothing Then
                ReDim JobData.CFGSTA(UBound(CFGSTA))
                For i As Integer = 0 To UBound(CFGSTA)
                    If CFGSTA(i) IsNot Nothing Then
                        JobData.CFGSTA(i) = CFGSTA(i).Clone
                    End If
                Next
            End If

            ' BBBSTA and the three arrays after it repeat the same steps. Their lengths come from
            ' their own snapshot bounds, not from the G arrays above.
            If BBBSTA IsNot Nothing Then
                ReDim JobData.BBBSTA(UBound(BBBSTA))
                For i As Integer = 0 To UBound(BBBSTA)
                    If BBBSTA(i) IsNot Nothing Then
                        JobData.BBBSTA(i) = BBBSTA(i).Clone
                    End If
                Next
            End If
            If CBBSTA IsNot Nothing Then
                ReDim JobData.CBBSTA(UBound(CBBSTA))
                For i As Integer = 0 To UBound(CBBSTA)
                    If CBBSTA(i) IsNot Nothing Then
                        JobData.CBBSTA(i) = CBBSTA(i).Clone
                    End If
                Next
            End If
            If FBBSTA IsNot Nothing Then
                ReDim JobData.FBBSTA(UBound(FBBSTA))
                For i As Integer = 0 To UBound(FBBSTA)
                    If FBBSTA(i) IsNot Nothing Then
                        JobData.FBBSTA(i) = FBBSTA(i).Clone
                    End If
                Next
            End If
            If CFBSTA IsNot Nothing Then
                ReDim JobData.CFBSTA(UBound(CFBSTA))
                For i As Integer = 0 To UBound(CFBSTA)
                    If CFBSTA(i) IsNot Nothing Then
                        JobData.CFBSTA(i) = CFBSTA(i).Clone
                    End If
                Next
            End If

            ' SBBSGSTA and SCBSGSTA are sized separately. Each keeps its snapshot's slot order,
            ' including Nothing slots.
            If SBBSGSTA IsNot Nothing Then
                ReDim JobData.SBBSGSTA(UBound(SBBSGSTA))
                For i As Integer = 0 To UBound(SBBSGSTA)
                    If SBBSGSTA(i) IsNot Nothing Then
                        JobData.SBBSGSTA(i) = SBBSGSTA(i).Clone
                    End If
                Next
            End If
            If SCBSGSTA IsNot Nothing Then
                ReDim JobData.SCBSGSTA(UBound(SCBSGSTA))
                For i As Integer = 0 To UBound(SCBSGSTA)
                    If SCBSGSTA(i) IsNot Nothing Then
                        JobData.SCBSGSTA(i) = SCBSGSTA(i).Clone
                    End If
                Next
            End If
            If BRACSTA IsNot Nothing Then
                ReDim JobData.BRACSTA(UBound(BRACSTA))
                For i As Integer = 0 To UBound(BRACSTA)
                    If BRACSTA(i) IsNot Nothing Then
                        JobData.BRACSTA(i) = BRACSTA(i).Clone
                    End If
                Next
            End If
            If WWWSTA IsNot Nothing Then
                ReDim JobData.WWWSTA(UBound(WWWSTA))
                For i As Integer = 0 To UBound(WWWSTA)
                    If WWWSTA(i) IsNot Nothing Then
                        JobData.WWWSTA(i) = WWWSTA(i).Clone
                    End If
                Next
            End If
            If OWWSTA IsNot Nothing Then
                ReDim JobData.OWWSTA(UBound(OWWSTA))
                For i As Integer = 0 To UBound(OWWSTA)
                    If OWWSTA(i) IsNot Nothing Then
                        JobData.OWWSTA(i) = OWWSTA(i).Clone
                    End If
                Next
            End If
            If SSSSTA IsNot Nothing Then
                ReDim JobData.SSSSTA(UBound(SSSSTA))
                For i As Integer = 0 To UBound(SSSSTA)
                    If SSSSTA(i) IsNot Nothing Then
                        JobData.SSSSTA(i) = SSSSTA(i).Clone
                    End If
                Next
            End If
            ' VOIDSTA is replaced only when its snapshot member is set. An earlier working VOIDSTA
            ' array survives a snapshot that holds Nothing for it.
            If VOIDSTA IsNot Nothing Then
                ReDim JobData.VOIDSTA(UBound(VOIDSTA))
                For i As Integer = 0 To UBound(VOIDSTA)
                    If VOIDSTA(i) IsNot Nothing Then
                        JobData.VOIDSTA(i) = VOIDSTA(i).Clone
                    End If
                Next
            End If
            If CJTSTA IsNot Nothing Then
                ReDim JobData.CJTSTA(UBound(CJTSTA))
                For i As Integer = 0 To UBound(CJTSTA)
                    If CJTSTA(i) IsNot Nothing Then
                        JobData.CJTSTA(i) = CJTSTA(i).Clone
                    End If
                Next
            End If
            If GJTSTA IsNot Nothing Then
                ReDim JobData.GJTSTA(UBound(GJTSTA))
                For i As Integer = 0 To UBound(GJTSTA)
                    If GJTSTA(i) IsNot Nothing Then
                        JobData.GJTSTA(i) = GJTSTA(i).Clone
                    End If
                Next
            End If
            ' BSIGSTA ends this group and is restored last. Any throw in the arrays above it
            ' leaves BSIGSTA unchanged.
            If BSIGSTA IsNot Nothing Then
                ReDim JobData.BSIGSTA(UBound(BSIGSTA))
                For i As Integer = 0 To UBound(BSIGSTA)
                    If BSIGSTA(i) IsNot Nothing Then
                        JobData.BSIGSTA(i) = BSIGSTA(i).Clone
                    End If
                Next
            End If

            '＊配筋概要
            If FFhai IsNot Nothing Then
                ' The hai arrays that follow are each rebuilt at their snapshot's length. FFhai
                ' with UBound 2 gives three working slots, whatever length it had before.
                ReDim JobData.FFhai(UBound(FFhai))
                For i As Integer = 0 To UBound(FFhai)
                    If FFhai(i) IsNot Nothing Then
                        JobData.FFhai(i) = FFhai(i).Clone
                    End If
                Next
            End If
            If NNhai IsNot Nothing Then
                ReDim JobData.NNhai(UBound(NNhai))
                For i As Integer = 0 To UBound(NNhai)
                    If NNhai(i) IsNot Nothing Then
                        JobData.NNhai(i) = NNhai(i).Clone
                    End If
                Next
            End If
            If FChai IsNot Nothing Then
                ReDim JobData.FChai(UBound(FChai))
                For i As Integer = 0 To UBound(FChai)
                    If FChai(i) IsNot Nothing Then
                        JobData.FChai(i) = FChai(i).Clone
                    End If
                Next
            End If
            If CChai IsNot Nothing Then
                ReDim JobData.CChai(UBound(CChai))
                For i As Integer = 0 To UBound(CChai)
                    If CChai(i) IsNot Nothing Then
                        JobData.CChai(i) = CChai(i).Clone
                    End If
                Next
            End If
            ' PPhai is restored independently of FFhai, NNhai, FChai and CChai above. Nothing here
            ' ties its length to theirs.
            If PPhai IsNot Nothing Then
                ReDim JobData.PPhai(UBound(PPhai))
                For i As Integer = 0 To UBound(PPhai)
                    If PPhai(i) IsNot Nothing Then
                        JobData.PPhai(i) = PPhai(i).Clone
                    End If
                Next
            End If
            If GGhai IsNot Nothing Then
                ReDim JobData.GGhai(UBound(GGhai))
                For i As Integer = 0 To UBound(GGhai)
                    If GGhai(i) IsNot Nothing Then
                        JobData.GGhai(i) = GGhai(i).Clone
                    End If
                Next
            End If
            If WWhai IsNot Nothing Then
                ReDim JobData.WWhai(UBound(WWhai))
                For i As Integer = 0 To UBound(WWhai)
                    If WWhai(i) IsNot Nothing Then
                        JobData.WWhai(i) = WWhai(i).Clone
                    End If
                Next
            End If
            ' XWhai and BRAThai use the same guard, ReDim and per-slot Clone steps as WWhai.
            If XWhai IsNot Nothing Then
                ReDim JobData.XWhai(UBound(XWhai))
                For i As Integer = 0 To UBound(XWhai)
                    If XWhai(i) IsNot Nothing Then
                        JobData.XWhai(i) = XWhai(i).Clone
                    End If
                Next
            End If
            If BRAThai IsNot Nothing Then
                ReDim JobData.BRAThai(UBound(BRAThai))
                For i As Integer = 0 To UBound(BRAThai)
                    If BRAThai(i) IsNot Nothing Then
                        JobData.BRAThai(i) = BRAThai(i).Clone
                    End If
                Next
            End If

            ' KOBAhai stands apart from the other hai arrays only by its position. Its steps are
            ' identical.
            If KOBAhai IsNot Nothing Then
                ReDim JobData.KOBAhai(UBound(KOBAhai))
                For i As Integer = 0 To UBound(KOBAhai)
                    If KOBAhai(i) IsNot Nothing Then
                        JobData.KOBAhai(i) = KOBAhai(i).Clone
                    End If
                Next
            End If

            ' SLABhai, SUNhai and SPThai are restored in that order. A Nothing member among them
            ' skips only that array.
            If SLABhai IsNot Nothing Then
                ReDim JobData.SLABhai(UBound(SLABhai))
                For i As Integer = 0 To UBound(SLABhai)
                    If SLABhai(i) IsNot Nothing Then
                        JobData.SLABhai(i) = SLABhai(i).Clone
                    End If
                Next
            End If
            If SUNhai IsNot Nothing Then
                ReDim JobData.SUNhai(UBound(SUNhai))
                For i As Integer = 0 To UBound(SUNhai)
                    If SUNhai(i) IsNot Nothing Then
                        JobData.SUNhai(i) = SUNhai(i).Clone
                    End If
                Next
            End If
            If SPThai IsNot Nothing Then
                ReDim JobData.SPThai(UBound(SPThai))
                For i As Integer = 0 To UBound(SPThai)
                    If SPThai(i) IsNot Nothing Then
                        JobData.SPThai(i) = SPThai(i).Clone
                    End If
                Next
            End If

            ' SCSIGP and SCSIGD are sized separately, each from its own snapshot bound.
            If SCSIGP IsNot Nothing Then
                ReDim JobData.SCSIGP(UBound(SCSIGP))
                For i As Integer = 0 To UBound(SCSIGP)
                    If SCSIGP(i) IsNot Nothing Then
                        JobData.SCSIGP(i) = SCSIGP(i).Clone
                    End If
                Next
            End If

            If SCSIGD IsNot Nothing Then
                ReDim JobData.SCSIGD(UBound(SCSIGD))
                For i As Integer = 0 To UBound(SCSIGD)
                    If SCSIGD(i) IsNot Nothing Then
                        JobData.SCSIGD(i) = SCSIGD(i).Clone
                    End If
                Next
            End If

            ' CCCHP is the last array before the bolt sets. After it, every array in this group
            ' that the snapshot holds has replaced its working array.
            If CCCHP IsNot Nothing Then
                ReDim JobData.CCCHP(UBound(CCCHP))
                For i As Integer = 0 To UBound(CCCHP)
                    If CCCHP(i) IsNot Nothing Then
                        JobData.CCCHP(i) = CCCHP(i).Clone
                    End If
                Next
            End If

            'ボルトセット
            If JTBoltSC IsNot Nothing Then
                ' Each bolt set is one record cloned whole. JTBoltVBRA is written to
                ' JointBoltVbra.
                JobData.JTBoltSC = JTBoltSC.Clone
            End If
            ' JTBoltSG keeps its name on both sides and is replaced only when the snapshot holds
            ' it.
            If JTBoltSG IsNot Nothing Then
                JobData.JTBoltSG = JTBoltSG.Clone
            End If
            ' The source is JTBoltVBRA and the target is JointBoltVbra. Renaming either member
            ' means changing this pair by hand.
            If JTBoltVBRA IsNot Nothing Then
                JobData.JointBoltVbra = JTBoltVBRA.Clone
            End If

            '部材配置
            If CJJPlan IsNot Nothing Then
                ' Each plan array and its standard array are restored separately: CJJPlan with CJJSTA,
                ' and GJJPlan with GJJSTA. If only one of a pair is set
                ' in the snapshot, the other keeps its earlier working contents.
                ReDim JobData.CJJPlan(UBound(CJJPlan))
                ' CJJPlan slot i is cloned into the same index, so any index that links a plan
                ' slot to another array still points to the same position after the restore.
                For i As Integer = 0 To UBound(CJJPlan)
                    If CJJPlan(i) IsNot Nothing Then
                        JobData.CJJPlan(i) = CJJPlan(i).Clone
                    End If
                Next
            End If
            ' CJJSTA is sized from its own bound, not from CJJPlan's. The two can differ in length
            ' after the restore.
            If CJJSTA IsNot Nothing Then
                ReDim JobData.CJJSTA(UBound(CJJSTA))
                For i As Integer = 0 To UBound(CJJSTA)
                    If CJJSTA(i) IsNot Nothing Then
                        JobData.CJJSTA(i) = CJJSTA(i).Clone
                    End If
                Next
            End If


            ' GJJPlan is restored without regard to CJJPlan or CJJSTA. Each of the four arrays
            ' depends only on its own snapshot member.
            If GJJPlan IsNot Nothing Then
                ReDim JobData.GJJPlan(UBound(GJJPlan))
                For i As Integer = 0 To UBound(GJJPlan)
                    If GJJPlan(i) IsNot Nothing Then
                        JobData.GJJPlan(i) = GJJPlan(i).Clone
                    End If
                Next
            End If
            If GJJSTA IsNot Nothing Then
                ReDim JobData.GJJSTA(UBound(GJJSTA))
                For i As Integer = 0 To UBound(GJJSTA)
                    If GJJSTA(i) IsNot Nothing Then
                        JobData.GJJSTA(i) = GJJSTA(i).Clone
                    End If
                Next
            End If

            ' KoBolt is restored after the joint plans. A throw in any of those loops leaves
            ' KoBolt unchanged.
            If KoBolt IsNot Nothing Then
                ReDim JobData.KoBolt(UBound(KoBolt))
                For i As Integer = 0 To UBound(KoBolt)
                    If KoBolt(i) IsNot Nothing Then
                        JobData.KoBolt(i) = KoBolt(i).Clone
                    End If
                Next
            End If

            '3Dポリゴン表示
            If PolygonArray IsNot Nothing Then
                ' The 3D polygon and detail arrays are cloned per element. The view and edit
                ' settings are single records.
                ReDim JobData.PolygonArray(UBound(PolygonArray))
                ' Traced example: PolygonArray with UBound 99 in the snapshot gives a working
                ' array with 100 slots, and a clone is made for each slot that is not Nothing.
                For i As Integer = 0 To UBound(PolygonArray)
                    If PolygonArray(i) IsNot Nothing Then
                        JobData.PolygonArray(i) = PolygonArray(i).Clone
                    End If
                Next
            End If
            ' DetailArray is sized separately from PolygonArray, so the two lengths are taken as
            ' they come from the snapshot.
            If DetailArray IsNot Nothing Then
                ReDim JobData.DetailArray(UBound(DetailArray))
                For i As Integer = 0 To UBound(DetailArray)
                    If DetailArray(i) IsNot Nothing Then
                        JobData.DetailArray(i) = DetailArray(i).Clone
                    End If
                Next
            End If
            ' View3DSetting and Edit3DSetting are each replaced by a single Clone and guarded
            ' separately.
            If View3DSetting IsNot Nothing Then
                JobData.View3DSetting = View3DSetting.Clone
            End If
            ' If only View3DSetting is present in the snapshot, Edit3DSetting keeps its earlier
            ' working value.
            If Edit3DSetting IsNot Nothing Then
                JobData.Edit3DSetting = Edit3DSetting.Clone
            End If

            '参照図面
            If RefZumen IsNot Nothing Then
                ' Reference drawings and their per-view arrays are restored independently, so
                ' their lengths follow the snapshot and are not matched against each other.
                ReDim JobData.RefZumen(UBound(RefZumen))
                For i As Integer = 0 To UBound(RefZumen)
                    If RefZumen(i) IsNot Nothing Then
                        JobData.RefZumen(i) = RefZumen(i).Clone
                    End If
                Next
            End If
            ' RefViewJikuEdit keeps the snapshot's slot order, so slot i still lines up by index
            ' with whatever slot i meant when the snapshot was taken.
            If RefViewJikuEdit IsNot Nothing Then
                ReDim JobData.RefViewJikuEdit(UBound(RefViewJikuEdit))
                For i As Integer = 0 To UBound(RefViewJikuEdit)
                    If RefViewJikuEdit(i) IsNot Nothing Then
                        JobData.RefViewJikuEdit(i) = RefViewJikuEdit(i).Clone
                    End If
                Next
            End If
            ' RefViewArrange is the last reference-drawing array. Its length is taken from its own
            ' snapshot bound.
            If RefViewArrange IsNot Nothing Then
                ReDim JobData.RefViewArrange(UBound(RefViewArrange))
                For i As Integer = 0 To UBound(RefViewArrange)
                    If RefViewArrange(i) IsNot Nothing Then
                        JobData.RefViewArrange(i) = RefViewArrange(i).Clone
                    End If
                Next
            End If
            '積載荷重
            If LiveLoadSTA IsNot Nothing Then
                ' LiveLoadSTA and LiveLoadHai are restored one after the other, each only when its
                ' own snapshot member is set.
                ReDim JobData.LiveLoadSTA(UBound(LiveLoadSTA))
                For i As Integer = 0 To UBound(LiveLoadSTA)
                    If LiveLoadSTA(i) IsNot Nothing Then
                        JobData.LiveLoadSTA(i) = LiveLoadSTA(i).Clone
                    End If
                Next
            End If
            ' A throw while cloning LiveLoadSTA ends the method before LiveLoadHai and HistoryInfo
            ' are touched.
            If LiveLoadHai IsNot Nothing Then
                ReDim JobData.LiveLoadHai(UBound(LiveLoadHai))
                For i As Integer = 0 To UBound(LiveLoadHai)
                    If LiveLoadHai(i) IsNot Nothing Then
                        JobData.LiveLoadHai(i) = LiveLoadHai(i).Clone
                    End If
                Next
            End If
            '履歴
            If HistoryInfo IsNot Nothing Then
                ' History is restored in the same way as the other arrays. If the snapshot has
                ' none, the current working history remains.
                ReDim JobData.HistoryInfo(UBound(HistoryInfo))
                ' HistoryInfo is restored last. It changes only after every block above has
                ' finished without an exception.
                For i As Integer = 0 To UBound(HistoryInfo)
                    If HistoryInfo(i) IsNot Nothing Then
                        JobData.HistoryInfo(i) = HistoryInfo(i).Clone
                    End If
                Next
            End If
        End Sub

    End Class

End Class
End Namespace
