Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class JobData

    Partial Public Class StockData

        '===============================================
        '   JobData クラスに格納されているデータを
        '   このクラスへコピーする
        '===============================================
        Public Sub CopyFromJobData()

            ' Reads the live job through the JobData type name and writes only this snapshot's own
            ' fields. No block below reads a field that another block writes, so the order of the
            ' blocks does not matter. A job field with no block here is simply left out of the
            ' snapshot. Nothing is rolled back: if a Clone throws partway, the fields copied
            ' before it already hold new values and the later ones keep their old values.
            GIDMAX = JobData.GIDMAX
            ' Nspx, Nspy and Nspz are plain assignments, like GIDMAX. Under Option Strict Off, a
            ' snapshot field declared narrower than its source is converted at run time. A value
            ' that does not fit then raises an overflow error at that line, after GIDMAX has
            ' already been written.
            Nspx = JobData.Nspx
            Nspy = JobData.Nspy
            Nspz = JobData.Nspz

            ' SpanTX, SpanTY and SpanTZ have no Nothing check, unlike every array after them, so
            ' JobData must have all three allocated before this runs, because UBound raises on
            ' Nothing. ReDim builds a fresh array with the source's upper bound, so resizing the
            ' job's array later does not resize this one.
            ReDim SpanTX(UBound(JobData.SpanTX))
            ' VB evaluates the For bounds once, before the first pass. Here they match the array
            ' just built, so each index from 0 to the source's upper bound is written exactly
            ' once. A source with UBound 2 copies three elements, at 0, 1 and 2.
            For Ii As Integer = 0 To UBound(JobData.SpanTX)
                ' Span elements are assigned directly rather than cloned. For a value type that is
                ' a copy; for a reference type both arrays would point at the same object.
                SpanTX(Ii) = JobData.SpanTX(Ii)
            Next Ii
            ' SpanTY is sized from its own source, not from SpanTX or Nspy. The three span arrays
            ' can therefore end up with different lengths, each matching its JobData counterpart
            ' at the moment of the call.
            ReDim SpanTY(UBound(JobData.SpanTY))
            For Ii As Integer = 0 To UBound(JobData.SpanTY)
                ' Unlike the cloned arrays further down, this loop has no per-element test. It
                ' carries each slot's value over exactly as the job holds it.
                SpanTY(Ii) = JobData.SpanTY(Ii)
            Next Ii
            ' The three span blocks run in order. If JobData.SpanTY were Nothing, UBound would
            ' raise with SpanTX already rebuilt, while SpanTZ and every field after it keep what
            ' they held before.
            ReDim SpanTZ(UBound(JobData.SpanTZ))
            For Ii As Integer = 0 To UBound(JobData.SpanTZ)
                ' Once these three loops finish, each span array is the same length as its source.
                SpanTZ(Ii) = JobData.SpanTZ(Ii)
            Next Ii

            ' Plain assignments with no null check, as with the values at the top.
            KijyunKAI = JobData.KijyunKAI
            ' KijyunGL and NearDist equal the job's values at the moment of the call. If either is
            ' a reference type, the job and the snapshot share one object, unlike the cloned
            ' records that follow.
            KijyunGL = JobData.KijyunGL
            ' NearDist is the last plain assignment. Every later field goes through Clone or
            ' through a rebuilt array.
            NearDist = JobData.NearDist

            ' Clone gives the snapshot its own record object, so replacing the record in JobData
            ' leaves this one alone. How far the copy reaches inside the record depends on that
            ' type's Clone. When the source is Nothing the assignment is skipped and the field
            ' keeps whatever it already held, so a snapshot that is filled twice can carry a value
            ' from the earlier fill.
            If JobData.JobInfo IsNot Nothing Then JobInfo = JobData.JobInfo.Clone()

            ' Every array block below follows this pattern. A source that is Nothing leaves the
            ' existing snapshot array in place. Otherwise ReDim makes a new array with the same
            ' upper bound and each non-Nothing element is cloned into the same index. For example,
            ' a source with UBound 4 whose slot 2 is Nothing gives five slots here, slot 2 Nothing
            ' and the other four clones. An empty source (UBound -1) gives an empty array, and the
            ' loop does not run.
            If JobData.MenuOnOffInput IsNot Nothing Then
                ' ReDim points the field at a brand-new array. Code that already held a reference
                ' to the previous MenuOnOffInput array keeps that old array with its old contents.
                ' Only readers that go back through the field see the new one.
                ReDim MenuOnOffInput(UBound(JobData.MenuOnOffInput))
                ' Each clone lands at the same index it came from, so positions line up one to one
                ' with the job's array. An index valid in one is valid in the other right after
                ' the fill.
                For Ii As Integer = 0 To UBound(JobData.MenuOnOffInput)
                    ' ReDim without Preserve starts every slot at Nothing, so skipping a Nothing
                    ' source element leaves the matching slot empty, never holding an entry from
                    ' an earlier fill.
                    If JobData.MenuOnOffInput(Ii) IsNot Nothing Then MenuOnOffInput(Ii) = JobData.MenuOnOffInput(Ii).Clone()
                Next Ii
            End If
            ' MenuOnOffDraw is handled apart from MenuOnOffInput. If the job's Input array is
            ' Nothing but Draw is set, Draw is rebuilt while the snapshot keeps its old Input
            ' array, so the two can come from different fills.
            If JobData.MenuOnOffDraw IsNot Nothing Then
                ReDim MenuOnOffDraw(UBound(JobData.MenuOnOffDraw))
                For Ii As Integer = 0 To UBound(JobData.MenuOnOffDraw)
                    If JobData.MenuOnOffDraw(Ii) IsNot Nothing Then MenuOnOffDraw(Ii) = JobData.MenuOnOffDraw(Ii).Clone()
                Next Ii
            End If
            ' No menu array is sized from another. A job with UBound 5 here and UBound 2 in
            ' MenuOnOffDraw gives six and three slots.
            If JobData.MenuOnOffEstm IsNot Nothing Then
                ReDim MenuOnOffEstm(UBound(JobData.MenuOnOffEstm))
                For Ii As Integer = 0 To UBound(JobData.MenuOnOffEstm)
                    If JobData.MenuOnOffEstm(Ii) IsNot Nothing Then MenuOnOffEstm(Ii) = JobData.MenuOnOffEstm(Ii).Clone()
                Next Ii
            End If
            ' From here on, several snapshot fields are named differently from their JobData
            ' source, for example KeiRecord001Value into KEI001 and KeiRecords401 into KEI401.
            ' Code that maps fields between the two by name must follow these pairs and must not
            ' assume matching names.
            If JobData.KeiRecord001Value IsNot Nothing Then KEI001 = JobData.KeiRecord001Value.Clone()
            ' KEI002 is refreshed separately from KEI001. A Nothing KeiRecord002Value leaves the
            ' earlier KEI002 in place even when KEI001 has just been cloned anew.
            If JobData.KeiRecord002Value IsNot Nothing Then KEI002 = JobData.KeiRecord002Value.Clone()
            ' KeiRecords401 and KeiRecords402 each keep their own length. A job with UBound 3 in
            ' one and UBound 0 in the other gives a four-slot KEI401 and a one-slot KEI402.
            If JobData.KeiRecords401 IsNot Nothing Then
                ReDim KEI401(UBound(JobData.KeiRecords401))
                For Ii As Integer = 0 To UBound(JobData.KeiRecords401)
                    If JobData.KeiRecords401(Ii) IsNot Nothing Then KEI401(Ii) = JobData.KeiRecords401(Ii).Clone()
                Next Ii
            End If
            ' If the job's KeiRecords402 is Nothing, KEI402 stays whatever array it was, including
            ' Nothing on a first fill.
            If JobData.KeiRecords402 IsNot Nothing Then
                ReDim KEI402(UBound(JobData.KeiRecords402))
                For Ii As Integer = 0 To UBound(JobData.KeiRecords402)
                    If JobData.KeiRecords402(Ii) IsNot Nothing Then KEI402(Ii) = JobData.KeiRecords402(Ii).Clone()
                Next Ii
            End If
            ' JikuName and JikuHide are cloned whole with one call, not element by element, so the
            ' depth of the copy is whatever that type's Clone provides.
            If JobData.JikuName IsNot Nothing Then JikuName = JobData.JikuName.Clone()
            ' If JikuName or JikuHide is an array, this is the array's own Clone. That call
            ' returns Object and copies only the element references. Option Strict Off lets that
            ' Object be cast to the field's type at run time, and a mismatched type raises
            ' InvalidCastException there.
            If JobData.JikuHide IsNot Nothing Then JikuHide = JobData.JikuHide.Clone()

            ' Clones are built one slot at a time after ReDim has already emptied the array. If
            ' the Clone for slot 3 throws, slots 0 to 2 hold fresh clones and slot 3 onward are
            ' Nothing, not values from an earlier fill.
            If JobData.DummyFloor IsNot Nothing Then
                ReDim DummyFloor(UBound(JobData.DummyFloor))
                For Ii As Integer = 0 To UBound(JobData.DummyFloor)
                    If JobData.DummyFloor(Ii) IsNot Nothing Then DummyFloor(Ii) = JobData.DummyFloor(Ii).Clone()
                Next Ii
            End If

            ' KeiTori and KeiNode are rebuilt as two unrelated arrays. If entries in one hold
            ' indexes into another array, those indexes still point at the same positions, because
            ' every clone keeps its source index. That holds only when both arrays were refreshed
            ' in this call.
            If JobData.KeiTori IsNot Nothing Then
                ReDim KeiTori(UBound(JobData.KeiTori))
                For Ii As Integer = 0 To UBound(JobData.KeiTori)
                    If JobData.KeiTori(Ii) IsNot Nothing Then KeiTori(Ii) = JobData.KeiTori(Ii).Clone()
                Next Ii
            End If
            ' A Nothing KeiNode source leaves the snapshot's old KeiNode next to a freshly rebuilt
            ' KeiTori.
            If JobData.KeiNode IsNot Nothing Then
                ReDim KeiNode(UBound(JobData.KeiNode))
                For Ii As Integer = 0 To UBound(JobData.KeiNode)
                    If JobData.KeiNode(Ii) IsNot Nothing Then KeiNode(Ii) = JobData.KeiNode(Ii).Clone()
                Next Ii
            End If
            ' A Nothing element in the job's VerticalPlane gives a Nothing slot here. Code that
            ' reads the snapshot must test each element just as it would the job's own array.
            If JobData.VerticalPlane IsNot Nothing Then
                ReDim VerticalPlane(UBound(JobData.VerticalPlane))
                For Ii As Integer = 0 To UBound(JobData.VerticalPlane)
                    If JobData.VerticalPlane(Ii) IsNot Nothing Then VerticalPlane(Ii) = JobData.VerticalPlane(Ii).Clone()
                Next Ii
            End If
            ' HorizontalPlane is sized on its own. Its length after the fill need not match
            ' VerticalPlane's.
            If JobData.HorizontalPlane IsNot Nothing Then
                ReDim HorizontalPlane(UBound(JobData.HorizontalPlane))
                For Ii As Integer = 0 To UBound(JobData.HorizontalPlane)
                    If JobData.HorizontalPlane(Ii) IsNot Nothing Then HorizontalPlane(Ii) = JobData.HorizontalPlane(Ii).Clone()
                Next Ii
            End If
            ' KeiToolLine follows the same per-slot rule. An empty source array yields an empty
            ' snapshot array, not Nothing.
            If JobData.KeiToolLine IsNot Nothing Then
                ReDim KeiToolLine(UBound(JobData.KeiToolLine))
                For Ii As Integer = 0 To UBound(JobData.KeiToolLine)
                    If JobData.KeiToolLine(Ii) IsNot Nothing Then KeiToolLine(Ii) = JobData.KeiToolLine(Ii).Clone()
                Next Ii
            End If

            ' KeiEnko is the last array in this group before the build and material settings.
            If JobData.KeiEnko IsNot Nothing Then
                ReDim KeiEnko(UBound(JobData.KeiEnko))
                For Ii As Integer = 0 To UBound(JobData.KeiEnko)
                    If JobData.KeiEnko(Ii) IsNot Nothing Then KeiEnko(Ii) = JobData.KeiEnko(Ii).Clone()
                Next Ii
            End If
            ' BuildSettings and MateFcStd are single records. A Nothing source leaves BLDSTD or
            ' MateFcStd holding its earlier clone, which is still an object apart from anything in
            ' the job.
            If JobData.BuildSettings IsNot Nothing Then BLDSTD = JobData.BuildSettings.Clone()
            If JobData.MateFcStd IsNot Nothing Then MateFcStd = JobData.MateFcStd.Clone()
            ' MateFcZs is cloned element by element, but MateFcZsBase right after it is one Clone
            ' call. If MateFcZsBase is an array, its elements are not cloned individually.
            If JobData.MateFcZs IsNot Nothing Then
                ReDim MateFcZs(UBound(JobData.MateFcZs))
                For Ii As Integer = 0 To UBound(JobData.MateFcZs)
                    If JobData.MateFcZs(Ii) IsNot Nothing Then MateFcZs(Ii) = JobData.MateFcZs(Ii).Clone()
                Next Ii
            End If
            If JobData.MateFcZsBase IsNot Nothing Then MateFcZsBase = JobData.MateFcZsBase.Clone()

            ' MateRebarStd is one-dimensional and rebuilt per slot. Its length is independent of
            ' MateFcZs and of MateRebarZs below.
            If JobData.MateRebarStd IsNot Nothing Then
                ReDim MateRebarStd(UBound(JobData.MateRebarStd))
                For Ii As Integer = 0 To UBound(JobData.MateRebarStd)
                    If JobData.MateRebarStd(Ii) IsNot Nothing Then MateRebarStd(Ii) = JobData.MateRebarStd(Ii).Clone()
                Next Ii
            End If
            If JobData.MateRebarZs IsNot Nothing Then
                ' Both bounds come from the source, and each (Ii, Jj) cell is cloned on its own. A
                ' source with UBound 2 and 4 gives a 3 x 5 snapshot, and cells that are Nothing
                ' stay Nothing.
                ReDim MateRebarZs(UBound(JobData.MateRebarZs, 1), UBound(JobData.MateRebarZs, 2))
                ' The outer bound is evaluated once. The inner bound is evaluated each time the
                ' inner For starts. A source with UBound 2 in dimension 1 and -1 in dimension 2
                ' gives a 3 x 0 array: the outer loop runs three times and the inner loop never
                ' runs.
                For Ii As Integer = 0 To UBound(JobData.MateRebarZs, 1)
                    For Jj As Integer = 0 To UBound(JobData.MateRebarZs, 2)
                        ' Cells are visited row by row, with the first index outermost. If a Clone
                        ' throws at (1, 3), every later cell in that order is Nothing and the
                        ' earlier cells already hold clones.
                        If JobData.MateRebarZs(Ii, Jj) IsNot Nothing Then MateRebarZs(Ii, Jj) = JobData.MateRebarZs(Ii, Jj).Clone()
                    Next Jj
                Next Ii
            End If
            ' MateRebarZsBase is one-dimensional here, unlike MateRebarZs. It is also cloned
            ' element by element, unlike MateFcZsBase, which gets a single Clone call.
            If JobData.MateRebarZsBase IsNot Nothing Then
                ReDim MateRebarZsBase(UBound(JobData.MateRebarZsBase))
                For Ii As Integer = 0 To UBound(JobData.MateRebarZsBase)
                    If JobData.MateRebarZsBase(Ii) IsNot Nothing Then MateRebarZsBase(Ii) = JobData.MateRebarZsBase(Ii).Clone()
                Next Ii
            End If

            ' HighBar, BarJoint, GBtmAnc and Kozai are four separate arrays. Each is refreshed
            ' only when its own source is not Nothing.
            If JobData.HighBar IsNot Nothing Then
                ReDim HighBar(UBound(JobData.HighBar))
                For Ii As Integer = 0 To UBound(JobData.HighBar)
                    If JobData.HighBar(Ii) IsNot Nothing Then HighBar(Ii) = JobData.HighBar(Ii).Clone()
                Next Ii
            End If
            If JobData.BarJoint IsNot Nothing Then
                ReDim BarJoint(UBound(JobData.BarJoint))
                For Ii As Integer = 0 To UBound(JobData.BarJoint)
                    If JobData.BarJoint(Ii) IsNot Nothing Then BarJoint(Ii) = JobData.BarJoint(Ii).Clone()
                Next Ii
            End If
            ' A GBtmAnc source with UBound 0 gives a one-slot array. That slot holds a clone, or
            ' Nothing if the job's slot was empty.
            If JobData.GBtmAnc IsNot Nothing Then
                ReDim GBtmAnc(UBound(JobData.GBtmAnc))
                For Ii As Integer = 0 To UBound(JobData.GBtmAnc)
                    If JobData.GBtmAnc(Ii) IsNot Nothing Then GBtmAnc(Ii) = JobData.GBtmAnc(Ii).Clone()
                Next Ii
            End If
            ' Kozai ends this group. After it come the whole-object clone of DefKeyFugo and the
            ' long run of STA arrays.
            If JobData.Kozai IsNot Nothing Then
                ReDim Kozai(UBound(JobData.Kozai))
                For Ii As Integer = 0 To UBound(JobData.Kozai)
                    If JobData.Kozai(Ii) IsNot Nothing Then Kozai(Ii) = JobData.Kozai(Ii).Clone()
                Next Ii
            End If

            ' Cloned whole with a single call, like JikuName.
            If JobData.DefKeyFugo IsNot Nothing Then DefKeyFugo = JobData.DefKeyFugo.Clone()

            ' Each STA array from FFFSTA onward is rebuilt on its own, in the order written. An
            ' exception in one leaves every earlier array refreshed and every later field as it
            ' was.
            If JobData.FFFSTA IsNot Nothing Then
                ReDim FFFSTA(UBound(JobData.FFFSTA))
                For Ii As Integer = 0 To UBound(JobData.FFFSTA)
                    If JobData.FFFSTA(Ii) IsNot Nothing Then FFFSTA(Ii) = JobData.FFFSTA(Ii).Clone()
                Next Ii
            End If
            ' KUISTA keeps its own length, so FFFSTA and KUISTA can differ in size.
            If JobData.KUISTA IsNot Nothing Then
                ReDim KUISTA(UBound(JobData.KUISTA))
                For Ii As Integer = 0 To UBound(JobData.KUISTA)
                    If JobData.KUISTA(Ii) IsNot Nothing Then KUISTA(Ii) = JobData.KUISTA(Ii).Clone()
                Next Ii
            End If

            ' FCCSTA, CCCSTA, PPPSTA, NNNSTA, BPLSTA and CBPSTA each keep their own length.
            ' Nothing here sizes one of them from another or from the Nsp values copied at the
            ' top.
            If JobData.FCCSTA IsNot Nothing Then
                ReDim FCCSTA(UBound(JobData.FCCSTA))
                For Ii As Integer = 0 To UBound(JobData.FCCSTA)
                    If JobData.FCCSTA(Ii) IsNot Nothing Then FCCSTA(Ii) = JobData.FCCSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.CCCSTA IsNot Nothing Then
                ReDim CCCSTA(UBound(JobData.CCCSTA))
                For Ii As Integer = 0 To UBound(JobData.CCCSTA)
                    If JobData.CCCSTA(Ii) IsNot Nothing Then CCCSTA(Ii) = JobData.CCCSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.PPPSTA IsNot Nothing Then
                ReDim PPPSTA(UBound(JobData.PPPSTA))
                For Ii As Integer = 0 To UBound(JobData.PPPSTA)
                    If JobData.PPPSTA(Ii) IsNot Nothing Then PPPSTA(Ii) = JobData.PPPSTA(Ii).Clone()
                Next Ii
            End If
            ' An empty NNNSTA in the job (UBound -1) replaces whatever NNNSTA the snapshot held
            ' with an empty array.
            If JobData.NNNSTA IsNot Nothing Then
                ReDim NNNSTA(UBound(JobData.NNNSTA))
                For Ii As Integer = 0 To UBound(JobData.NNNSTA)
                    If JobData.NNNSTA(Ii) IsNot Nothing Then NNNSTA(Ii) = JobData.NNNSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.BPLSTA IsNot Nothing Then
                ReDim BPLSTA(UBound(JobData.BPLSTA))
                For Ii As Integer = 0 To UBound(JobData.BPLSTA)
                    If JobData.BPLSTA(Ii) IsNot Nothing Then BPLSTA(Ii) = JobData.BPLSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.CBPSTA IsNot Nothing Then
                ReDim CBPSTA(UBound(JobData.CBPSTA))
                For Ii As Integer = 0 To UBound(JobData.CBPSTA)
                    If JobData.CBPSTA(Ii) IsNot Nothing Then CBPSTA(Ii) = JobData.CBPSTA(Ii).Clone()
                Next Ii
            End If

            ' GGGSTA, CGGSTA, FGGSTA and CFGSTA form one run, and BBBSTA through CFBSTA form the
            ' next. Every one of them follows the same per-slot clone rule.
            If JobData.GGGSTA IsNot Nothing Then
                ReDim GGGSTA(UBound(JobData.GGGSTA))
                For Ii As Integer = 0 To UBound(JobData.GGGSTA)
                    If JobData.GGGSTA(Ii) IsNot Nothing Then GGGSTA(Ii) = JobData.GGGSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.CGGSTA IsNot Nothing Then
                ReDim CGGSTA(UBound(JobData.CGGSTA))
                For Ii As Integer = 0 To UBound(JobData.CGGSTA)
                    If JobData.CGGSTA(Ii) IsNot Nothing Then CGGSTA(Ii) = JobData.CGGSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.FGGSTA IsNot Nothing Then
                ReDim FGGSTA(UBound(JobData.FGGSTA))
                For Ii As Integer = 0 To UBound(JobData.FGGSTA)
                    If JobData.FGGSTA(Ii) IsNot Nothing Then FGGSTA(Ii) = JobData.FGGSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.CFGSTA IsNot Nothing Then
                ReDim CFGSTA(UBound(JobData.CFGSTA))
                For Ii As Integer = 0 To UBound(JobData.CFGSTA)
                    If JobData.CFGSTA(Ii) IsNot Nothing Then CFGSTA(Ii) = JobData.CFGSTA(Ii).Clone()
                Next Ii
            End If
            ' A BBBSTA source with UBound 4 and Nothing at slot 0 gives five slots: slot 0 stays
            ' Nothing and slots 1 to 4 hold clones.
            If JobData.BBBSTA IsNot Nothing Then
                ReDim BBBSTA(UBound(JobData.BBBSTA))
                For Ii As Integer = 0 To UBound(JobData.BBBSTA)
                    If JobData.BBBSTA(Ii) IsNot Nothing Then BBBSTA(Ii) = JobData.BBBSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.CBBSTA IsNot Nothing Then
                ReDim CBBSTA(UBound(JobData.CBBSTA))
                For Ii As Integer = 0 To UBound(JobData.CBBSTA)
                    If JobData.CBBSTA(Ii) IsNot Nothing Then CBBSTA(Ii) = JobData.CBBSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.FBBSTA IsNot Nothing Then
                ReDim FBBSTA(UBound(JobData.FBBSTA))
                For Ii As Integer = 0 To UBound(JobData.FBBSTA)
                    If JobData.FBBSTA(Ii) IsNot Nothing Then FBBSTA(Ii) = JobData.FBBSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.CFBSTA IsNot Nothing Then
                ReDim CFBSTA(UBound(JobData.CFBSTA))
                For Ii As Integer = 0 To UBound(JobData.CFBSTA)
                    If JobData.CFBSTA(Ii) IsNot Nothing Then CFBSTA(Ii) = JobData.CFBSTA(Ii).Clone()
                Next Ii
            End If

            ' SBBSGSTA and SCBSGSTA are cloned separately. After the fill, the same index in each
            ' refers to its own independent clone.
            If JobData.SBBSGSTA IsNot Nothing Then
                ReDim SBBSGSTA(UBound(JobData.SBBSGSTA))
                For Ii As Integer = 0 To UBound(JobData.SBBSGSTA)
                    If JobData.SBBSGSTA(Ii) IsNot Nothing Then SBBSGSTA(Ii) = JobData.SBBSGSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.SCBSGSTA IsNot Nothing Then
                ReDim SCBSGSTA(UBound(JobData.SCBSGSTA))
                For Ii As Integer = 0 To UBound(JobData.SCBSGSTA)
                    If JobData.SCBSGSTA(Ii) IsNot Nothing Then SCBSGSTA(Ii) = JobData.SCBSGSTA(Ii).Clone()
                Next Ii
            End If
            ' BRACSTA, WWWSTA, OWWSTA, SSSSTA and VOIDSTA complete the STA arrays refreshed in
            ' this stretch.
            If JobData.BRACSTA IsNot Nothing Then
                ReDim BRACSTA(UBound(JobData.BRACSTA))
                For Ii As Integer = 0 To UBound(JobData.BRACSTA)
                    If JobData.BRACSTA(Ii) IsNot Nothing Then BRACSTA(Ii) = JobData.BRACSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.WWWSTA IsNot Nothing Then
                ReDim WWWSTA(UBound(JobData.WWWSTA))
                For Ii As Integer = 0 To UBound(JobData.WWWSTA)
                    If JobData.WWWSTA(Ii) IsNot Nothing Then WWWSTA(Ii) = JobData.WWWSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.OWWSTA IsNot Nothing Then
                ReDim OWWSTA(UBound(JobData.OWWSTA))
                For Ii As Integer = 0 To UBound(JobData.OWWSTA)
                    If JobData.OWWSTA(Ii) IsNot Nothing Then OWWSTA(Ii) = JobData.OWWSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.SSSSTA IsNot Nothing Then
                ReDim SSSSTA(UBound(JobData.SSSSTA))
                For Ii As Integer = 0 To UBound(JobData.SSSSTA)
                    If JobData.SSSSTA(Ii) IsNot Nothing Then SSSSTA(Ii) = JobData.SSSSTA(Ii).Clone()
                Next Ii
            End If
            ' A Nothing VOIDSTA in the job leaves the snapshot's previous VOIDSTA array and its
            ' clones as they were.
            If JobData.VOIDSTA IsNot Nothing Then
                ReDim VOIDSTA(UBound(JobData.VOIDSTA))
                For Ii As Integer = 0 To UBound(JobData.VOIDSTA)
                    If JobData.VOIDSTA(Ii) IsNot Nothing Then VOIDSTA(Ii) = JobData.VOIDSTA(Ii).Clone()
                Next Ii
            End If

            ' CJTSTA, GJTSTA and BSIGSTA are separate arrays, each copied at its own length.
            If JobData.CJTSTA IsNot Nothing Then
                ReDim CJTSTA(UBound(JobData.CJTSTA))
                For Ii As Integer = 0 To UBound(JobData.CJTSTA)
                    If JobData.CJTSTA(Ii) IsNot Nothing Then CJTSTA(Ii) = JobData.CJTSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.GJTSTA IsNot Nothing Then
                ReDim GJTSTA(UBound(JobData.GJTSTA))
                For Ii As Integer = 0 To UBound(JobData.GJTSTA)
                    If JobData.GJTSTA(Ii) IsNot Nothing Then GJTSTA(Ii) = JobData.GJTSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.BSIGSTA IsNot Nothing Then
                ReDim BSIGSTA(UBound(JobData.BSIGSTA))
                For Ii As Integer = 0 To UBound(JobData.BSIGSTA)
                    If JobData.BSIGSTA(Ii) IsNot Nothing Then BSIGSTA(Ii) = JobData.BSIGSTA(Ii).Clone()
                Next Ii
            End If

            ' The hai arrays from FFhai to SPThai are separate from the STA arrays above. FFhai
            ' and FFFSTA, for example, can differ in size after the fill.
            If JobData.FFhai IsNot Nothing Then
                ReDim FFhai(UBound(JobData.FFhai))
                For Ii As Integer = 0 To UBound(JobData.FFhai)
                    If JobData.FFhai(Ii) IsNot Nothing Then FFhai(Ii) = JobData.FFhai(Ii).Clone()
                Next Ii
            End If
            If JobData.NNhai IsNot Nothing Then
                ReDim NNhai(UBound(JobData.NNhai))
                For Ii As Integer = 0 To UBound(JobData.NNhai)
                    If JobData.NNhai(Ii) IsNot Nothing Then NNhai(Ii) = JobData.NNhai(Ii).Clone()
                Next Ii
            End If
            ' A FChai element that is Nothing in the job stays Nothing here, so positions of empty
            ' slots match the source exactly.
            If JobData.FChai IsNot Nothing Then
                ReDim FChai(UBound(JobData.FChai))
                For Ii As Integer = 0 To UBound(JobData.FChai)
                    If JobData.FChai(Ii) IsNot Nothing Then FChai(Ii) = JobData.FChai(Ii).Clone()
                Next Ii
            End If
            If JobData.CChai IsNot Nothing Then
                ReDim CChai(UBound(JobData.CChai))
                For Ii As Integer = 0 To UBound(JobData.CChai)
                    If JobData.CChai(Ii) IsNot Nothing Then CChai(Ii) = JobData.CChai(Ii).Clone()
                Next Ii
            End If
            If JobData.PPhai IsNot Nothing Then
                ReDim PPhai(UBound(JobData.PPhai))
                For Ii As Integer = 0 To UBound(JobData.PPhai)
                    If JobData.PPhai(Ii) IsNot Nothing Then PPhai(Ii) = JobData.PPhai(Ii).Clone()
                Next Ii
            End If
            If JobData.GGhai IsNot Nothing Then
                ReDim GGhai(UBound(JobData.GGhai))
                For Ii As Integer = 0 To UBound(JobData.GGhai)
                    If JobData.GGhai(Ii) IsNot Nothing Then GGhai(Ii) = JobData.GGhai(Ii).Clone()
                Next Ii
            End If
            ' WWhai and XWhai are independent. A Nothing XWhai source keeps the earlier XWhai even
            ' though WWhai was just rebuilt.
            If JobData.WWhai IsNot Nothing Then
                ReDim WWhai(UBound(JobData.WWhai))
                For Ii As Integer = 0 To UBound(JobData.WWhai)
                    If JobData.WWhai(Ii) IsNot Nothing Then WWhai(Ii) = JobData.WWhai(Ii).Clone()
                Next Ii
            End If
            If JobData.XWhai IsNot Nothing Then
                ReDim XWhai(UBound(JobData.XWhai))
                For Ii As Integer = 0 To UBound(JobData.XWhai)
                    If JobData.XWhai(Ii) IsNot Nothing Then XWhai(Ii) = JobData.XWhai(Ii).Clone()
                Next Ii
            End If
            If JobData.BRAThai IsNot Nothing Then
                ReDim BRAThai(UBound(JobData.BRAThai))
                For Ii As Integer = 0 To UBound(JobData.BRAThai)
                    If JobData.BRAThai(Ii) IsNot Nothing Then BRAThai(Ii) = JobData.BRAThai(Ii).Clone()
                Next Ii
            End If
            If JobData.KOBAhai IsNot Nothing Then
                ReDim KOBAhai(UBound(JobData.KOBAhai))
                For Ii As Integer = 0 To UBound(JobData.KOBAhai)
                    If JobData.KOBAhai(Ii) IsNot Nothing Then KOBAhai(Ii) = JobData.KOBAhai(Ii).Clone()
                Next Ii
            End If
            If JobData.SLABhai IsNot Nothing Then
                ReDim SLABhai(UBound(JobData.SLABhai))
                For Ii As Integer = 0 To UBound(JobData.SLABhai)
                    If JobData.SLABhai(Ii) IsNot Nothing Then SLABhai(Ii) = JobData.SLABhai(Ii).Clone()
                Next Ii
            End If
            ' SUNhai and SPThai close the hai group. Every hai array is rebuilt only when its own
            ' source is present.
            If JobData.SUNhai IsNot Nothing Then
                ReDim SUNhai(UBound(JobData.SUNhai))
                For Ii As Integer = 0 To UBound(JobData.SUNhai)
                    If JobData.SUNhai(Ii) IsNot Nothing Then SUNhai(Ii) = JobData.SUNhai(Ii).Clone()
                Next Ii
            End If
            If JobData.SPThai IsNot Nothing Then
                ReDim SPThai(UBound(JobData.SPThai))
                For Ii As Integer = 0 To UBound(JobData.SPThai)
                    If JobData.SPThai(Ii) IsNot Nothing Then SPThai(Ii) = JobData.SPThai(Ii).Clone()
                Next Ii
            End If

            ' SCSIGP and SCSIGD are rebuilt as two separate arrays with their own lengths.
            If JobData.SCSIGP IsNot Nothing Then
                ReDim SCSIGP(UBound(JobData.SCSIGP))
                For Ii As Integer = 0 To UBound(JobData.SCSIGP)
                    If JobData.SCSIGP(Ii) IsNot Nothing Then SCSIGP(Ii) = JobData.SCSIGP(Ii).Clone()
                Next Ii
            End If
            If JobData.SCSIGD IsNot Nothing Then
                ReDim SCSIGD(UBound(JobData.SCSIGD))
                For Ii As Integer = 0 To UBound(JobData.SCSIGD)
                    If JobData.SCSIGD(Ii) IsNot Nothing Then SCSIGD(Ii) = JobData.SCSIGD(Ii).Clone()
                Next Ii
            End If

            ' CCCHP is an array rebuilt per slot. The three bolt records after it are single
            ' whole-object clones.
            If JobData.CCCHP IsNot Nothing Then
                ReDim CCCHP(UBound(JobData.CCCHP))
                For Ii As Integer = 0 To UBound(JobData.CCCHP)
                    If JobData.CCCHP(Ii) IsNot Nothing Then CCCHP(Ii) = JobData.CCCHP(Ii).Clone()
                Next Ii
            End If

            ' Three single records cloned whole. JointBoltVbra fills JTBoltVBRA, where only the
            ' casing and spelling differ from the source.
            If JobData.JTBoltSC IsNot Nothing Then JTBoltSC = JobData.JTBoltSC.Clone()
            If JobData.JTBoltSG IsNot Nothing Then JTBoltSG = JobData.JTBoltSG.Clone()
            If JobData.JointBoltVbra IsNot Nothing Then JTBoltVBRA = JobData.JointBoltVbra.Clone()

            ' CJJPlan and CJJSTA are cloned as two separate arrays, each with its own length. A
            ' plan array and its STA array line up in the snapshot only as far as they lined up in
            ' the job.
            If JobData.CJJPlan IsNot Nothing Then
                ReDim CJJPlan(UBound(JobData.CJJPlan))
                For Ii As Integer = 0 To UBound(JobData.CJJPlan)
                    If JobData.CJJPlan(Ii) IsNot Nothing Then CJJPlan(Ii) = JobData.CJJPlan(Ii).Clone()
                Next Ii
            End If
            If JobData.CJJSTA IsNot Nothing Then
                ReDim CJJSTA(UBound(JobData.CJJSTA))
                For Ii As Integer = 0 To UBound(JobData.CJJSTA)
                    If JobData.CJJSTA(Ii) IsNot Nothing Then CJJSTA(Ii) = JobData.CJJSTA(Ii).Clone()
                Next Ii
            End If

            ' GJJPlan and GJJSTA follow the same pairing as CJJPlan and CJJSTA, with the same
            ' independence of length and of the Nothing skip.
            If JobData.GJJPlan IsNot Nothing Then
                ReDim GJJPlan(UBound(JobData.GJJPlan))
                For Ii As Integer = 0 To UBound(JobData.GJJPlan)
                    If JobData.GJJPlan(Ii) IsNot Nothing Then GJJPlan(Ii) = JobData.GJJPlan(Ii).Clone()
                Next Ii
            End If
            If JobData.GJJSTA IsNot Nothing Then
                ReDim GJJSTA(UBound(JobData.GJJSTA))
                For Ii As Integer = 0 To UBound(JobData.GJJSTA)
                    If JobData.GJJSTA(Ii) IsNot Nothing Then GJJSTA(Ii) = JobData.GJJSTA(Ii).Clone()
                Next Ii
            End If

            ' KoBolt is rebuilt per slot, apart from the three single bolt records cloned above.
            If JobData.KoBolt IsNot Nothing Then
                ReDim KoBolt(UBound(JobData.KoBolt))
                For Ii As Integer = 0 To UBound(JobData.KoBolt)
                    If JobData.KoBolt(Ii) IsNot Nothing Then KoBolt(Ii) = JobData.KoBolt(Ii).Clone()
                Next Ii
            End If

            ' PolygonArray and DetailArray are each sized from their own source. A polygon array
            ' with UBound 7 gives eight slots whatever DetailArray's length.
            If JobData.PolygonArray IsNot Nothing Then
                ReDim PolygonArray(UBound(JobData.PolygonArray))
                For Ii As Integer = 0 To UBound(JobData.PolygonArray)
                    If JobData.PolygonArray(Ii) IsNot Nothing Then PolygonArray(Ii) = JobData.PolygonArray(Ii).Clone()
                Next Ii
            End If
            If JobData.DetailArray IsNot Nothing Then
                ReDim DetailArray(UBound(JobData.DetailArray))
                For Ii As Integer = 0 To UBound(JobData.DetailArray)
                    If JobData.DetailArray(Ii) IsNot Nothing Then DetailArray(Ii) = JobData.DetailArray(Ii).Clone()
                Next Ii
            End If
            ' The 3D view and edit settings are single records, cloned whole; a Nothing source
            ' keeps the snapshot's earlier setting.
            If JobData.View3DSetting IsNot Nothing Then View3DSetting = JobData.View3DSetting.Clone()
            If JobData.Edit3DSetting IsNot Nothing Then Edit3DSetting = JobData.Edit3DSetting.Clone()

            ' RefZumen, RefViewJikuEdit and RefViewArrange are three independent arrays. A Nothing
            ' source in any one of them keeps that array from the earlier fill while the others
            ' are rebuilt.
            If JobData.RefZumen IsNot Nothing Then
                ReDim RefZumen(UBound(JobData.RefZumen))
                For Ii As Integer = 0 To UBound(JobData.RefZumen)
                    If JobData.RefZumen(Ii) IsNot Nothing Then RefZumen(Ii) = JobData.RefZumen(Ii).Clone()
                Next Ii
            End If
            If JobData.RefViewJikuEdit IsNot Nothing Then
                ReDim RefViewJikuEdit(UBound(JobData.RefViewJikuEdit))
                For Ii As Integer = 0 To UBound(JobData.RefViewJikuEdit)
                    If JobData.RefViewJikuEdit(Ii) IsNot Nothing Then RefViewJikuEdit(Ii) = JobData.RefViewJikuEdit(Ii).Clone()
                Next Ii
            End If
            If JobData.RefViewArrange IsNot Nothing Then
                ReDim RefViewArrange(UBound(JobData.RefViewArrange))
                For Ii As Integer = 0 To UBound(JobData.RefViewArrange)
                    If JobData.RefViewArrange(Ii) IsNot Nothing Then RefViewArrange(Ii) = JobData.RefViewArrange(Ii).Clone()
                Next Ii
            End If

            ' LiveLoadSTA and LiveLoadHai are cloned separately. Their lengths after the fill
            ' match their own sources, not each other.
            If JobData.LiveLoadSTA IsNot Nothing Then
                ReDim LiveLoadSTA(UBound(JobData.LiveLoadSTA))
                For Ii As Integer = 0 To UBound(JobData.LiveLoadSTA)
                    If JobData.LiveLoadSTA(Ii) IsNot Nothing Then LiveLoadSTA(Ii) = JobData.LiveLoadSTA(Ii).Clone()
                Next Ii
            End If
            If JobData.LiveLoadHai IsNot Nothing Then
                ReDim LiveLoadHai(UBound(JobData.LiveLoadHai))
                For Ii As Integer = 0 To UBound(JobData.LiveLoadHai)
                    If JobData.LiveLoadHai(Ii) IsNot Nothing Then LiveLoadHai(Ii) = JobData.LiveLoadHai(Ii).Clone()
                Next Ii
            End If

            ' History entries are cloned like every other array, so later history added to the job
            ' does not appear in this snapshot.
            If JobData.HistoryInfo IsNot Nothing Then
                ' A history with UBound 9 gives ten cloned entries. If the job's HistoryInfo later
                ' becomes Nothing, a new fill leaves this array as it was, so entries from the
                ' earlier fill remain.
                ReDim HistoryInfo(UBound(JobData.HistoryInfo))
                For Ii As Integer = 0 To UBound(JobData.HistoryInfo)
                    ' Each history entry is cloned at its own index, so the order of entries in
                    ' the snapshot matches the job's order at the moment of the call.
                    If JobData.HistoryInfo(Ii) IsNot Nothing Then HistoryInfo(Ii) = JobData.HistoryInfo(Ii).Clone()
                Next Ii
            End If

        End Sub
    End Class

End Class
End Namespace
