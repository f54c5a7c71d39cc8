' Exports the in-memory job model held in GarroLor.JobData into one folder as fixed-named files: a
' few plain text files describing the grid, and many binary files of fixed-layout records. Every
' public writer takes the same four arguments: a folder prefix, an index into the captions and
' percents arrays, and the two arrays themselves. Each writer reports 0, intermediate and 100
' percent for its own slot through GaugeProgress. WriteNodeFile fills the module-level nodeRecords
' table, keyed by node ID, and every *Hai writer later reads it for grid indices and levels, so
' WriteNodeFile has to run before any of them. Binary fields go through PutValue, PutInt32 and
' PutString, which write at a shared byte position and advance it by a fixed width. The node
' matching also calls GetHorizontalId and GetVerticalId, which can advance the MaxHID and MaxVID
' counters held in KeiRecord001Value.
Namespace App.Geometry
Module JobFileWriter
    ''' <summary>
    ''' Table of NodeRecord entries indexed directly by KeiNode ID rather than by position in the
    ''' KeiNode array. Slot 0, and any ID never matched to a grid point, stays Nothing.
    ''' WriteNodeFile rebuilds the table on each call and the *Hai writers only read it. Indexing an
    ''' ID beyond its upper bound, or an ID whose slot is still Nothing, throws, so every node ID a
    ''' placement record names must have been matched during WriteNodeFile.
    ''' </summary>
    Private nodeRecords() As NodeRecord

    ''' <summary>
    ''' Records where a KeiNode entry sits in the extended grid. X, Y and Z hold the grid indices
    ''' from 0 to Nsp + 2 on each axis, not coordinates. The three name fields hold the labels
    ''' chosen for those indices, and Node holds the matched KeiNode entry itself.
    ''' </summary>
    Public Class NodeRecord
        Public X As Integer = 0
        Public Y As Integer = 0
        Public Z As Integer = 0
        Public Xname As String = ""
        Public Yname As String = ""
        Public Zname As String = ""
        Public Node As GarroLor.FileFormat.KEINODExStructure = New GarroLor.FileFormat.KEINODExStructure
        ''' <summary>
        ''' MemberwiseClone makes a shallow copy, so the clone starts with the same field values as
        ''' this record, including the same Node value.
        ''' </summary>
        Function Clone() As NodeRecord
            Return DirectCast(Me.MemberwiseClone, NodeRecord)
        End Function
    End Class

    ''' <summary>
    ''' Writes the eleven KeiRecord001Value fields to KEI001 as text, one value per line, in the
    ''' fixed order that follows. The file name is appended directly to folder, so folder has to end
    ''' with a path separator already. OpenMode.Output replaces any existing file of that name.
    ''' Nothing marks the fields, so the line order is the whole format.
    ''' </summary>
    Friend Sub WriteKei001File(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "KEI001"
        Dim fileNo As Integer = 0

        ' percents and captions are shared with the caller and hold one slot per export step. This
        ' writer touches only slot index: it sets 0 before opening the file and 100 after closing
        ' it.
        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        ' FreeFile returns a file number not currently in use. It is taken right before FileOpen
        ' so that no other open can claim the same number in between.
        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Output)

        ' Only Title is trimmed of leading and trailing spaces. Every other field is written as it
        ' stands.
        PrintLine(fileNo, GarroLor.JobData.KeiRecord001Value.Title.Trim)
        PrintLine(fileNo, GarroLor.JobData.KeiRecord001Value.Type)
        PrintLine(fileNo, GarroLor.JobData.KeiRecord001Value.Xspan)
        PrintLine(fileNo, GarroLor.JobData.KeiRecord001Value.Yspan)
        PrintLine(fileNo, GarroLor.JobData.KeiRecord001Value.Zkai1)
        PrintLine(fileNo, GarroLor.JobData.KeiRecord001Value.Zkai2)
        PrintLine(fileNo, GarroLor.JobData.KeiRecord001Value.Zkai3)
        PrintLine(fileNo, GarroLor.JobData.KeiRecord001Value.KKAI)
        PrintLine(fileNo, GarroLor.JobData.KeiRecord001Value.GL)
        PrintLine(fileNo, GarroLor.JobData.KeiRecord001Value.NearL)
        PrintLine(fileNo, GarroLor.JobData.KeiRecord001Value.Z0level)

        ' Closing flushes the text to disk. The 100 percent update runs only after a successful
        ' close.
        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes the span lengths to KEI002 as text: X spans 1 to Nspx, then Y spans 1 to Nspy, then Z
    ''' spans 1 to Nspz, one per line. The file holds no counts and no separators between the three
    ''' axes, so the three counts are needed to split it again. Element 0 of each span array is not
    ''' written. With Nspx = 2, Nspy = 1 and Nspz = 3 the file has 6 lines: two X spans, one Y span
    ''' and three Z spans.
    ''' </summary>
    Friend Sub WriteKei002Spans(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "KEI002"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Output)

        ' A count of 0 skips the axis entirely, because a For loop from 1 to 0 does not run.
        For i As Integer = 1 To GarroLor.JobData.Nspx
            PrintLine(fileNo, GarroLor.JobData.KeiRecord002Value.Xspan(i).ToString)
        Next
        ' Y spans follow the X spans directly, with no marker between them.
        For i As Integer = 1 To GarroLor.JobData.Nspy
            PrintLine(fileNo, GarroLor.JobData.KeiRecord002Value.Yspan(i).ToString)
        Next
        For i As Integer = 1 To GarroLor.JobData.Nspz
            PrintLine(fileNo, GarroLor.JobData.KeiRecord002Value.Zspan(i).ToString)
        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes one label per axis line to KEINAME: Nspx + 1 X labels, then Nspy + 1 Y labels, then
    ''' Nspz + 1 Z labels, one per text line. Each axis has one more line than it has spans, because
    ''' the spans lie between the lines. Default labels are built first, then replaced wholesale
    ''' from JobData.JikuName when it exists.
    ''' </summary>
    Friend Sub WriteAxisNamesFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "KEINAME"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        ' Each upper bound is Nsp + 1, so indices 1 to Nsp + 1 are usable. Element 0 stays Nothing
        ' and is never written.
        Dim xNames(GarroLor.JobData.Nspx + 1) As String
        Dim yNames(GarroLor.JobData.Nspy + 1) As String
        Dim zNames(GarroLor.JobData.Nspz + 1) As String

        ' Each default label is the axis letter followed by the 1-based line index, so Nspx = 2
        ' gives X1, X2 and X3.
        For i As Integer = 1 To GarroLor.JobData.Nspx + 1
            xNames(i) = "X" & i.ToString
        Next
        For i As Integer = 1 To GarroLor.JobData.Nspy + 1
            yNames(i) = "Y" & i.ToString
        Next
        For i As Integer = 1 To GarroLor.JobData.Nspz + 1
            zNames(i) = "Z" & i.ToString
        Next

        ' When JikuName exists, every label is taken from it index for index, with no per-entry
        ' fallback to the default. Its Xname, Yname and Zname arrays therefore need at least Nsp +
        ' 1 as their upper bounds.
        If GarroLor.JobData.JikuName IsNot Nothing Then
            For i As Integer = 1 To GarroLor.JobData.Nspx + 1
                xNames(i) = GarroLor.JobData.JikuName.Xname(i)
            Next
            For i As Integer = 1 To GarroLor.JobData.Nspy + 1
                yNames(i) = GarroLor.JobData.JikuName.Yname(i)
            Next
            For i As Integer = 1 To GarroLor.JobData.Nspz + 1
                zNames(i) = GarroLor.JobData.JikuName.Zname(i)
            Next
        End If

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Output)

        ' Output order is all X labels, then all Y labels, then all Z labels, matching the order
        ' of the span file.
        For i As Integer = 1 To GarroLor.JobData.Nspx + 1
            PrintLine(fileNo, xNames(i))
        Next
        For i As Integer = 1 To GarroLor.JobData.Nspy + 1
            PrintLine(fileNo, yNames(i))
        Next
        For i As Integer = 1 To GarroLor.JobData.Nspz + 1
            PrintLine(fileNo, zNames(i))
        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    Friend Sub WriteNodeFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileNo As Integer = 0
        Dim fileName As String = folder & "KEINODE"

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        ' The three arrays share the index space (xi, yi, zi), with upper bound Nsp + 2 on each
        ' axis. Nspx = Nspy = Nspz = 2 therefore gives 5 x 5 x 5 = 125 grid points. nodeIds stays
        ' 0 wherever no KeiNode entry matches.
        Dim gridPoints(GarroLor.JobData.Nspx + 2, GarroLor.JobData.Nspy + 2, GarroLor.JobData.Nspz + 2) As GarroLor.CoordTool.Point3D
        Dim nodePoints(GarroLor.JobData.Nspx + 2, GarroLor.JobData.Nspy + 2, GarroLor.JobData.Nspz + 2) As GarroLor.CoordTool.Point3D
        Dim nodeIds(GarroLor.JobData.Nspx + 2, GarroLor.JobData.Nspy + 2, GarroLor.JobData.Nspz + 2) As Integer

        ' nodeRecords is sized first to the highest KeiNode array index and discards any earlier
        ' contents. It grows later if a node ID exceeds that bound, because IDs and array
        ' positions need not agree.
        ReDim nodeRecords(UBound(GarroLor.JobData.KeiNode))

        ' Each array holds the coordinate of every grid line along one axis, from index 0 to Nsp +
        ' 2.
        Dim xs(GarroLor.JobData.Nspx + 2) As Double
        Dim ys(GarroLor.JobData.Nspy + 2) As Double
        Dim zs(GarroLor.JobData.Nspz + 2) As Double

        xs(1) = 0
        ys(0) = 0
        zs(0) = 0

        ' Each real line is the previous line plus the span between them; span i lies between
        ' lines i and i + 1. With Nspx = 2 and X spans 6000 and 7000, this gives xs(1) = 0, xs(2)
        ' = 6000 and xs(3) = 13000.
        For i As Integer = 2 To GarroLor.JobData.Nspx + 1
            xs(i) = xs(i - 1) + GarroLor.JobData.KeiRecord002Value.Xspan(i - 1)
        Next
        For i As Integer = 2 To GarroLor.JobData.Nspy + 1
            ys(i) = ys(i - 1) + GarroLor.JobData.KeiRecord002Value.Yspan(i - 1)
        Next
        For i As Integer = 2 To GarroLor.JobData.Nspz + 1
            zs(i) = zs(i - 1) + GarroLor.JobData.KeiRecord002Value.Zspan(i - 1)
        Next


        ' The outer lines sit 2000 outside the first and last real lines of each axis. In the
        ' example, xs(0) = -2000 and xs(4) = 15000. These assignments have to follow the
        ' accumulation, because they read xs(Nsp + 1) as the last real line.
        xs(0) = -2000
        xs(GarroLor.JobData.Nspx + 2) = xs(GarroLor.JobData.Nspx + 1) + 2000

        ys(0) = -2000
        ys(GarroLor.JobData.Nspy + 2) = ys(GarroLor.JobData.Nspy + 1) + 2000

        zs(0) = -2000
        zs(GarroLor.JobData.Nspz + 2) = zs(GarroLor.JobData.Nspz + 1) + 2000

        ' Loop order is z outer, y middle, x inner, the same order the writing pass uses, so the
        ' KEINODE lines vary fastest in x.
        For zi As Integer = 0 To GarroLor.JobData.Nspz + 2
            ' First-half progress is zi / ((Nspz + 3) * 2) * 100. With Nspz = 2 there are 5 planes
            ' and the divisor is 10, so the gauge shows 0, 10, 20, 30 and 40 here.
            percents(index) = CInt(zi / ((GarroLor.JobData.Nspz + 3) * 2) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            For yi As Integer = 0 To GarroLor.JobData.Nspy + 2
                For xi As Integer = 0 To GarroLor.JobData.Nspx + 2

                    ' Every grid point gets its coordinate from the line arrays, whether or not a
                    ' node matches it.
                    gridPoints(xi, yi, zi) = New GarroLor.CoordTool.Point3D(xs(xi), ys(yi), zs(zi))

                    ' The horizontal plane id comes from the z index with kind 1. The two vertical
                    ' plane ids come from the x index with kind 1 and the y index with kind 2.
                    ' These calls run for every grid point, including points that match no node,
                    ' and each call that finds no plane advances MaxHID or MaxVID.
                    Dim hid As Integer = GetHorizontalId(zi, 1)
                    Dim vid1 As Integer = GetVerticalId(xi, 1)
                    Dim vid2 As Integer = GetVerticalId(yi, 2)

                    ' Linear search of KeiNode from index 1. The first entry whose three link ids
                    ' equal this point's plane ids wins, and the Exit For stops the search, so
                    ' later entries with the same ids are never recorded. The work grows as the
                    ' number of grid points times the number of nodes.
                    For nodeIndex As Integer = 1 To UBound(GarroLor.JobData.KeiNode)
                        If GarroLor.JobData.KeiNode(nodeIndex).HorizontalLinkId = hid And GarroLor.JobData.KeiNode(nodeIndex).VerticalLinkId1 = vid1 And GarroLor.JobData.KeiNode(nodeIndex).VerticalLinkId2 = vid2 Then
                            ' The node position stored here comes from the KeiNode entry, not from
                            ' the grid, so it can differ from gridPoints at the same index.
                            ' KEINODE writes both.
                            nodePoints(xi, yi, zi) = New GarroLor.CoordTool.Point3D With {.x = GarroLor.JobData.KeiNode(nodeIndex).PosiX, .y = GarroLor.JobData.KeiNode(nodeIndex).PosiY, .z = GarroLor.JobData.KeiNode(nodeIndex).PosiZ}
                            nodeIds(xi, yi, zi) = GarroLor.JobData.KeiNode(nodeIndex).ID

                            Dim xName As String
                            Dim yName As String
                            Dim zName As String
                            ' Labels for the outer lines are fixed. Index 0 gives "(X0)", and the
                            ' far outer index gives its own number in brackets with no letter, so
                            ' Nspx = 2 and xi = 4 give "(4)".
                            If xi = 0 Then
                                xName = "(X0)"
                            ElseIf xi = GarroLor.JobData.Nspx + 2 Then
                                xName = "(" & (GarroLor.JobData.Nspx + 2).ToString & ")"
                            Else
                                ' Interior names are read from JikuName, or default to "X" and the
                                ' index when JikuName is Nothing, as in the axis-name writer.
                                xName = If(GarroLor.JobData.JikuName Is Nothing, "X" & xi.ToString, GarroLor.JobData.JikuName.Xname(xi))
                            End If

                            ' Y labels follow the X rule: "(Y0)" at index 0, the bracketed number
                            ' at Nspy + 2, and otherwise the JikuName entry or the default.
                            If yi = 0 Then
                                yName = "(Y0)"
                            ElseIf yi = GarroLor.JobData.Nspy + 2 Then
                                yName = "(" & (GarroLor.JobData.Nspy + 2).ToString & ")"
                            Else
                                yName = If(GarroLor.JobData.JikuName Is Nothing, "Y" & yi.ToString, GarroLor.JobData.JikuName.Yname(yi))
                            End If

                            ' Z uses the lower-case label "(z0)" at index 0, and labels are stored
                            ' exactly as built, so any comparison against them has to match that
                            ' case.
                            If zi = 0 Then
                                zName = "(z0)"
                            ElseIf zi = GarroLor.JobData.Nspz + 2 Then
                                zName = "(" & (GarroLor.JobData.Nspz + 2).ToString & ")"
                            Else
                                zName = If(GarroLor.JobData.JikuName Is Nothing, "Z" & zi.ToString, GarroLor.JobData.JikuName.Zname(zi))
                            End If

                            ' The node ID, not the KeiNode position, is the key into nodeRecords.
                            Dim nodeId As Integer = GarroLor.JobData.KeiNode(nodeIndex).ID

                            ' An ID above the current upper bound grows the array to exactly that
                            ' ID. ReDim Preserve keeps the existing entries. The new slots in
                            ' between stay Nothing until some node fills them.
                            If nodeId > UBound(nodeRecords) Then
                                ReDim Preserve nodeRecords(nodeId)
                            End If
                            ' The record stores grid indices, not coordinates. A later match for
                            ' the same ID replaces the earlier record. The *Hai writers write X, Y
                            ' and Z from here, and their material lookups use Z, some with one
                            ' subtracted and some without.
                            nodeRecords(nodeId) = New NodeRecord With {.X = xi, .Y = yi, .Z = zi, .Xname = xName, .Yname = yName, .Zname = zName, .Node = GarroLor.JobData.KeiNode(nodeIndex)}

                            Exit For

                        End If
                    Next

                Next
            Next
        Next

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Output)

        ' Second-half progress is (Nspz + 3 + zi) / ((Nspz + 3) * 2) * 100, continuing from the
        ' first pass. With Nspz = 2 it shows 50, 60, 70, 80 and 90 before the final 100.
        For zi As Integer = 0 To GarroLor.JobData.Nspz + 2
            percents(index) = CInt((GarroLor.JobData.Nspz + 3 + zi) / ((GarroLor.JobData.Nspz + 3) * 2) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            For yi As Integer = 0 To GarroLor.JobData.Nspy + 2
                For xi As Integer = 0 To GarroLor.JobData.Nspx + 2
                    ' Each line holds the grid x, y and z, then the node x, y and z, then the node
                    ' ID, joined by commas. A grid point with no matched node writes 0 as its ID.
                    PrintLine(fileNo, gridPoints(xi, yi, zi).x.ToString & "," &
                                 gridPoints(xi, yi, zi).y.ToString & "," &
                                 gridPoints(xi, yi, zi).z.ToString & "," &
                                 nodePoints(xi, yi, zi).x.ToString & "," &
                                 nodePoints(xi, yi, zi).y.ToString & "," &
                                 nodePoints(xi, yi, zi).z.ToString & "," &
                                 nodeIds(xi, yi, zi).ToString
                                 )
                Next
            Next
        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes FFFSTA in binary: an Int32 record count, then for each element from 1 to Length - 1 a
    ''' fixed sequence of fields. Strings are cut or padded to the widths given, and numbers are
    ''' written by the PutValue overload matching each field's declared type. Element 0 is never
    ''' written and is not counted, so an array of length 1 gives a count of 0 and no records.
    ''' </summary>
    Friend Sub WriteFffStaFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "FFFSTA"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        ' In Binary mode FilePut takes a byte position counted from 1. position starts at 1 and
        ' each helper adds the width it writes, so the fields lie back to back with no gaps.
        FileOpen(fileNo, fileName, OpenMode.Binary)

        ' position is passed ByRef to every helper, so the running offset is carried from field to
        ' field and from record to record.
        Dim position As Long = 1
        ' The count is Length - 1 because slot 0 of each JobData record array is not written.
        PutInt32(fileNo, GarroLor.JobData.FFFSTA.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.FFFSTA.Length - 1

            ' Progress is i divided by the record count. Eight records show 12, 25, 38, 50, 62,
            ' 75, 88 and 100, because CInt rounds halves to the even neighbour, so 12.5 gives 12
            ' and 62.5 gives 62. An empty array skips the loop, so the division never runs with a
            ' zero divisor.
            percents(index) = CInt((i / (GarroLor.JobData.FFFSTA.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' Fugo takes 32 bytes here and in every writer in this module, whatever the length of
            ' its text.
            PutString(fileNo, 32, GarroLor.JobData.FFFSTA(i).Fugo, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).Type, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).KUIT, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).KEI, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).KEI2, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).KEI3, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).PIT, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).Aki, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).KUIL, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).KUIDep, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).KUIM, position)
            ' Width 1 keeps only the first byte of DXY, so a longer value is cut to one character.
            PutString(fileNo, 1, GarroLor.JobData.FFFSTA(i).DXY, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).BB1, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).BB2, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).FH1, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).FH2, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).STE, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).GRI, position)
            ' DKIN and UKIN each write three pairs: a count through PutValue followed by a 3-byte
            ' size string.
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).DKIN.YNUM, position)
            PutString(fileNo, 3, GarroLor.JobData.FFFSTA(i).DKIN.YKEI, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).DKIN.TNUM, position)
            PutString(fileNo, 3, GarroLor.JobData.FFFSTA(i).DKIN.TKEI, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).DKIN.NNUM, position)
            PutString(fileNo, 3, GarroLor.JobData.FFFSTA(i).DKIN.NKEI, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).UKIN.YNUM, position)
            PutString(fileNo, 3, GarroLor.JobData.FFFSTA(i).UKIN.YKEI, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).UKIN.TNUM, position)
            PutString(fileNo, 3, GarroLor.JobData.FFFSTA(i).UKIN.TKEI, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).UKIN.NNUM, position)
            PutString(fileNo, 3, GarroLor.JobData.FFFSTA(i).UKIN.NKEI, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).CX, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).CY, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).ex, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).ey, position)
            ' Typ and KSOU are 1 and 2 bytes wide. KLVL and ActiveFlag close every FFFSTA record.
            PutString(fileNo, 1, GarroLor.JobData.FFFSTA(i).Typ, position)
            PutString(fileNo, 2, GarroLor.JobData.FFFSTA(i).KSOU, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).KLVL, position)
            PutValue(fileNo, GarroLor.JobData.FFFSTA(i).ActiveFlag, position)

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes KUISTA with the same layout rules as FFFSTA: an Int32 count, then per record a
    ''' 32-byte Fugo followed by the fields in the fixed order below, ending with ActiveFlag.
    ''' </summary>
    Friend Sub WriteKuiStaFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "KUISTA"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.KUISTA.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.KUISTA.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.KUISTA.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' Each record is the same size whatever its text values, because all the string widths
            ' are fixed.
            PutString(fileNo, 32, GarroLor.JobData.KUISTA(i).Fugo, position)
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).KEI1, position)
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).KEI1b, position)
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).KEI2, position)
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).KEI2b, position)
            ' TKIN and BKIN each write two count-and-size pairs, the count before its 3-byte size.
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).TKIN.NUM1, position)
            PutString(fileNo, 3, GarroLor.JobData.KUISTA(i).TKIN.KEI1, position)
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).TKIN.NUM2, position)
            PutString(fileNo, 3, GarroLor.JobData.KUISTA(i).TKIN.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).BKIN.NUM1, position)
            PutString(fileNo, 3, GarroLor.JobData.KUISTA(i).BKIN.KEI1, position)
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).BKIN.NUM2, position)
            PutString(fileNo, 3, GarroLor.JobData.KUISTA(i).BKIN.KEI2, position)
            ' THOOP and BHOOP put the 3-byte size before its pitch, the reverse of the
            ' count-and-size order just above.
            PutString(fileNo, 3, GarroLor.JobData.KUISTA(i).THOOP.KEI, position)
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).THOOP.PIT, position)
            PutString(fileNo, 3, GarroLor.JobData.KUISTA(i).BHOOP.KEI, position)
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).BHOOP.PIT, position)
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).TKINSTD.NUM, position)
            PutString(fileNo, 3, GarroLor.JobData.KUISTA(i).TKINSTD.KEI, position)
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).BKINSTD.NUM, position)
            PutString(fileNo, 3, GarroLor.JobData.KUISTA(i).BKINSTD.KEI, position)
            PutValue(fileNo, GarroLor.JobData.KUISTA(i).ActiveFlag, position)

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes NNNSTA with the shared count-then-records layout. In these records Kai comes before
    ''' Fugo, unlike the other STA writers, where Fugo leads.
    ''' </summary>
    Friend Sub WriteNnnStaFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "NNNSTA"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.NNNSTA.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.NNNSTA.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.NNNSTA.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' Kai is written first, so Fugo starts two or more bytes into each record, depending
            ' on the overload that Kai's type selects.
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).Kai, position)
            PutString(fileNo, 32, GarroLor.JobData.NNNSTA(i).Fugo, position)
            PutString(fileNo, 2, GarroLor.JobData.NNNSTA(i).Pat, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).DX, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).DY, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).HH, position)
            PutString(fileNo, 3, GarroLor.JobData.NNNSTA(i).SYUKEI, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).SYUXNUM, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).SYUYNUM, position)
            PutString(fileNo, 3, GarroLor.JobData.NNNSTA(i).HOOPKEI, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).HOOPPIT, position)
            ' XBOLT and YBOLT each write the same seven values in the same order: KEI, H, N, E, M,
            ' Level, PIT.
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).XBOLT.KEI, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).XBOLT.H, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).XBOLT.N, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).XBOLT.E, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).XBOLT.M, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).XBOLT.Level, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).XBOLT.PIT, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).YBOLT.KEI, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).YBOLT.H, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).YBOLT.N, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).YBOLT.E, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).YBOLT.M, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).YBOLT.Level, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).YBOLT.PIT, position)
            PutValue(fileNo, GarroLor.JobData.NNNSTA(i).ActiveFlag, position)

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes FCCSTA with the shared count-then-records layout. Each record goes to whichever
    ''' record-writing PutValue overload matches the type returned by Clone, so the field layout is
    ''' defined by that overload, not here.
    ''' </summary>
    Friend Sub WriteFccStaFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "FCCSTA"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        ' The count header uses the same Length - 1 rule as the other STA files.
        PutInt32(fileNo, GarroLor.JobData.FCCSTA.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.FCCSTA.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.FCCSTA.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' Overload resolution on the static type of Clone chooses the record writer. Changing
            ' that return type can silently switch the layout written.
            PutValue(fileNo, GarroLor.JobData.FCCSTA(i).Clone, position)

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes CCCSTA with the same count-then-records layout and the same per-record delegation
    ''' through Clone as FCCSTA.
    ''' </summary>
    Friend Sub WriteCccStaFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "CCCSTA"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.CCCSTA.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.CCCSTA.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.CCCSTA.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            PutValue(fileNo, GarroLor.JobData.CCCSTA(i).Clone, position)

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes PPPSTA with the same count-then-records layout and the same per-record delegation
    ''' through Clone as FCCSTA.
    ''' </summary>
    Friend Sub WritePppStaFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "PPPSTA"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.PPPSTA.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.PPPSTA.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.PPPSTA.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            PutValue(fileNo, GarroLor.JobData.PPPSTA(i).Clone, position)

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes one column-type record field by field. The order and every width here make up the
    ''' file format, so adding, removing or reordering a line shifts every byte after it. Each top
    ''' group (T prefix) is written before its bottom counterpart (B prefix). Steel materials are
    ''' written as the 20-byte text returned by GetMateSteel, not as the stored MM value.
    ''' </summary>
    Private Sub PutValue(ByVal fileNo As Integer, ByVal record As GarroLor.FileFormat.CCCSTAxStructure, ByRef position As Long)

        ' Bkai comes before Tkai, the reverse of the top-first order that the groups after it use.
        PutValue(fileNo, record.Bkai, position)
        PutValue(fileNo, record.Tkai, position)
        PutString(fileNo, 32, record.Fugo, position)
        PutValue(fileNo, record.ST, position)
        PutString(fileNo, 1, record.KEIJYO, position)
        PutValue(fileNo, record.DX, position)
        PutValue(fileNo, record.DY, position)
        PutString(fileNo, 1, record.TypeRC, position)
        ' Each TKIN and BKIN group writes two 3-byte sizes, then four pairs of futo and hoso
        ' values for x1, x2, y1 and y2.
        PutString(fileNo, 3, record.TKIN.FKEI, position)
        PutString(fileNo, 3, record.TKIN.HKEI, position)
        PutValue(fileNo, record.TKIN.x1futo, position)
        PutValue(fileNo, record.TKIN.x1hoso, position)
        PutValue(fileNo, record.TKIN.x2futo, position)
        PutValue(fileNo, record.TKIN.x2hoso, position)
        PutValue(fileNo, record.TKIN.y1futo, position)
        PutValue(fileNo, record.TKIN.y1hoso, position)
        PutValue(fileNo, record.TKIN.y2futo, position)
        PutValue(fileNo, record.TKIN.y2hoso, position)
        PutString(fileNo, 3, record.BKIN.FKEI, position)
        PutString(fileNo, 3, record.BKIN.HKEI, position)
        PutValue(fileNo, record.BKIN.x1futo, position)
        PutValue(fileNo, record.BKIN.x1hoso, position)
        PutValue(fileNo, record.BKIN.x2futo, position)
        PutValue(fileNo, record.BKIN.x2hoso, position)
        PutValue(fileNo, record.BKIN.y1futo, position)
        PutValue(fileNo, record.BKIN.y1hoso, position)
        PutValue(fileNo, record.BKIN.y2futo, position)
        PutValue(fileNo, record.BKIN.y2hoso, position)
        ' Hoop size strings take 10 bytes, wider than the 3-byte bar sizes around them.
        PutString(fileNo, 10, record.THOOP.KEI, position)
        PutValue(fileNo, record.THOOP.XNUM, position)
        PutValue(fileNo, record.THOOP.YNUM, position)
        PutString(fileNo, 1, record.THOOP.TYPS, position)
        PutValue(fileNo, record.THOOP.PIT, position)
        PutString(fileNo, 10, record.BHOOP.KEI, position)
        PutValue(fileNo, record.BHOOP.XNUM, position)
        PutValue(fileNo, record.BHOOP.YNUM, position)
        PutString(fileNo, 1, record.BHOOP.TYPS, position)
        PutValue(fileNo, record.BHOOP.PIT, position)
        PutString(fileNo, 3, record.TSIN.FKEI, position)
        PutString(fileNo, 3, record.TSIN.HKEI, position)
        PutValue(fileNo, record.TSIN.xfuto, position)
        PutValue(fileNo, record.TSIN.xhoso, position)
        PutValue(fileNo, record.TSIN.yfuto, position)
        PutValue(fileNo, record.TSIN.yhoso, position)
        PutValue(fileNo, record.TSIN.Dsx, position)
        PutValue(fileNo, record.TSIN.Dsy, position)
        PutString(fileNo, 3, record.BSIN.FKEI, position)
        PutString(fileNo, 3, record.BSIN.HKEI, position)
        PutValue(fileNo, record.BSIN.xfuto, position)
        PutValue(fileNo, record.BSIN.xhoso, position)
        PutValue(fileNo, record.BSIN.yfuto, position)
        PutValue(fileNo, record.BSIN.yhoso, position)
        PutValue(fileNo, record.BSIN.Dsx, position)
        PutValue(fileNo, record.BSIN.Dsy, position)
        PutString(fileNo, 3, record.THABA.KEI, position)
        PutValue(fileNo, record.THABA.PIT, position)
        PutString(fileNo, 3, record.BHABA.KEI, position)
        PutValue(fileNo, record.BHABA.PIT, position)
        ' TypeS, TPat and TCFT come before the top shapes. The bottom shapes are preceded by their
        ' own BPat and BCFT, but TypeS appears only once.
        PutString(fileNo, 1, record.TypeS, position)
        PutString(fileNo, 2, record.TPat, position)
        PutString(fileNo, 1, record.TCFT, position)
        PutString(fileNo, 2, record.TXShape.KEI, position)
        PutValue(fileNo, record.TXShape.HH, position)
        PutValue(fileNo, record.TXShape.BB, position)
        PutValue(fileNo, record.TXShape.TW, position)
        PutValue(fileNo, record.TXShape.TF, position)
        PutValue(fileNo, record.TXShape.RR, position)
        ' GetMateSteel turns the MM value into text, which is then cut or padded to 20 bytes. The
        ' MM value itself is not written.
        PutString(fileNo, 20, GarroLor.JobData.GetMateSteel(record.TXShape.MM), position)
        PutString(fileNo, 2, record.TYShape.KEI, position)
        PutValue(fileNo, record.TYShape.HH, position)
        PutValue(fileNo, record.TYShape.BB, position)
        PutValue(fileNo, record.TYShape.TW, position)
        PutValue(fileNo, record.TYShape.TF, position)
        PutValue(fileNo, record.TYShape.RR, position)
        PutString(fileNo, 20, GarroLor.JobData.GetMateSteel(record.TYShape.MM), position)
        PutString(fileNo, 2, record.BPat, position)
        PutString(fileNo, 1, record.BCFT, position)
        PutString(fileNo, 2, record.BXShape.KEI, position)
        PutValue(fileNo, record.BXShape.HH, position)
        PutValue(fileNo, record.BXShape.BB, position)
        PutValue(fileNo, record.BXShape.TW, position)
        PutValue(fileNo, record.BXShape.TF, position)
        PutValue(fileNo, record.BXShape.RR, position)
        PutString(fileNo, 20, GarroLor.JobData.GetMateSteel(record.BXShape.MM), position)
        PutString(fileNo, 2, record.BYShape.KEI, position)
        PutValue(fileNo, record.BYShape.HH, position)
        PutValue(fileNo, record.BYShape.BB, position)
        PutValue(fileNo, record.BYShape.TW, position)
        PutValue(fileNo, record.BYShape.TF, position)
        PutValue(fileNo, record.BYShape.RR, position)
        PutString(fileNo, 20, GarroLor.JobData.GetMateSteel(record.BYShape.MM), position)
        ' TOSI comes before the TKbr and BKbr groups, which hold four values each: WX, FX, WY, FY.
        PutString(fileNo, 1, record.TOSI, position)
        PutValue(fileNo, record.TKbr.WX, position)
        PutValue(fileNo, record.TKbr.FX, position)
        PutValue(fileNo, record.TKbr.WY, position)
        PutValue(fileNo, record.TKbr.FY, position)
        PutValue(fileNo, record.BKbr.WX, position)
        PutValue(fileNo, record.BKbr.FX, position)
        PutValue(fileNo, record.BKbr.WY, position)
        PutValue(fileNo, record.BKbr.FY, position)
        ' ActiveFlag is the last field of every column-type record.
        PutValue(fileNo, record.ActiveFlag, position)

    End Sub

    ''' <summary>
    ''' Writes four binary files in the fixed order GGGSTA, CGGSTA, FGGSTA, CFGSTA. Each file has
    ''' its own Int32 count and its records, each record passed through Clone to the matching
    ''' record-writing overload. One gauge slot covers all four files: a cumulative per-record
    ''' percent, plus a fixed step after each file.
    ''' </summary>
    Friend Sub WriteGirderStaFiles(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder
        Dim fileNo As Integer = 0
        Dim done As Integer = 0

        ' total counts the records across all four arrays. UBound equals Length - 1 for these
        ' arrays, which matches the loop bounds below. When all four arrays are empty total is 0,
        ' but then no loop body runs, so the division never happens.
        Dim total As Integer = UBound(GarroLor.JobData.GGGSTA) + UBound(GarroLor.JobData.CGGSTA) + UBound(GarroLor.JobData.FGGSTA) + UBound(GarroLor.JobData.CFGSTA)

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        ' kind picks the file name in the first Select and the source array in the second. The two
        ' Select blocks have to stay in the same order, or one array's records would be written
        ' under another file's name.
        For kind As Integer = 1 To 4

            Select Case kind
                Case 1
                    fileName = folder & "GGGSTA"
                Case 2
                    fileName = folder & "CGGSTA"
                Case 3
                    fileName = folder & "FGGSTA"
                Case 4
                    fileName = folder & "CFGSTA"
            End Select

            fileNo = FreeFile()

            FileOpen(fileNo, fileName, OpenMode.Binary)

            ' position restarts at 1 for each file, because each file is written from its first
            ' byte.
            Dim position As Long = 1

            Select Case kind
                Case 1
                    PutInt32(fileNo, GarroLor.JobData.GGGSTA.Length - 1, position)

                    For i As Integer = 1 To GarroLor.JobData.GGGSTA.Length - 1

                        ' done is not reset between files, so the percent keeps rising across all
                        ' four.
                        done += 1
                        ' Progress is cumulative over the four arrays. With 10 GGGSTA and 30
                        ' CGGSTA records, the last GGGSTA record shows 25 and the last CGGSTA
                        ' record shows 100.
                        percents(index) = CInt((done / total) * 100)
                        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

                        PutValue(fileNo, GarroLor.JobData.GGGSTA(i).Clone, position)

                    Next

                Case 2
                    PutInt32(fileNo, GarroLor.JobData.CGGSTA.Length - 1, position)

                    For i As Integer = 1 To GarroLor.JobData.CGGSTA.Length - 1

                        done += 1
                        percents(index) = CInt((done / total) * 100)
                        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

                        PutValue(fileNo, GarroLor.JobData.CGGSTA(i).Clone, position)

                    Next

                Case 3
                    PutInt32(fileNo, GarroLor.JobData.FGGSTA.Length - 1, position)

                    For i As Integer = 1 To GarroLor.JobData.FGGSTA.Length - 1

                        done += 1
                        percents(index) = CInt((done / total) * 100)
                        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

                        PutValue(fileNo, GarroLor.JobData.FGGSTA(i).Clone, position)

                    Next

                Case 4
                    PutInt32(fileNo, GarroLor.JobData.CFGSTA.Length - 1, position)

                    For i As Integer = 1 To GarroLor.JobData.CFGSTA.Length - 1

                        done += 1
                        percents(index) = CInt((done / total) * 100)
                        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

                        PutValue(fileNo, GarroLor.JobData.CFGSTA(i).Clone, position)

                    Next

            End Select

            FileClose(fileNo)

            ' After each file the gauge is set to 25 times the file number, whatever the record
            ' counts. In the example above it shows 25 after the first file, and after reaching
            ' 100 inside the second file it shows 50, then 75 and 100 for the two empty files.
            percents(index) = 25 * kind
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        Next

        ' The final 100 repeats the value set after the fourth file, so the slot ends at 100 in
        ' every case.
        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes BBBSTA, CBBSTA, FBBSTA and CFBSTA in that order, with the same structure, gauge
    ''' behaviour and per-record delegation through Clone as WriteGirderStaFiles.
    ''' </summary>
    Friend Sub WriteBeamStaFiles(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder
        Dim fileNo As Integer = 0
        Dim done As Integer = 0

        ' total sums the four UBound values, so progress is cumulative across the four beam files,
        ' just as for the girder files.
        Dim total As Integer = UBound(GarroLor.JobData.BBBSTA) + UBound(GarroLor.JobData.CBBSTA) + UBound(GarroLor.JobData.FBBSTA) + UBound(GarroLor.JobData.CFBSTA)

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        ' The file-name Select and the array Select below have to stay paired by kind.
        For kind As Integer = 1 To 4

            Select Case kind
                Case 1
                    fileName = folder & "BBBSTA"
                Case 2
                    fileName = folder & "CBBSTA"
                Case 3
                    fileName = folder & "FBBSTA"
                Case 4
                    fileName = folder & "CFBSTA"
            End Select

            fileNo = FreeFile()

            FileOpen(fileNo, fileName, OpenMode.Binary)

            Dim position As Long = 1

            Select Case kind
                Case 1
                    PutInt32(fileNo, GarroLor.JobData.BBBSTA.Length - 1, position)

                    For i As Integer = 1 To GarroLor.JobData.BBBSTA.Length - 1

                        done += 1
                        percents(index) = CInt((done / total) * 100)
                        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

                        PutValue(fileNo, GarroLor.JobData.BBBSTA(i).Clone, position)

                    Next

                Case 2
                    PutInt32(fileNo, GarroLor.JobData.CBBSTA.Length - 1, position)

                    For i As Integer = 1 To GarroLor.JobData.CBBSTA.Length - 1

                        done += 1
                        percents(index) = CInt((done / total) * 100)
                        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

                        PutValue(fileNo, GarroLor.JobData.CBBSTA(i).Clone, position)

                    Next

                Case 3
                    PutInt32(fileNo, GarroLor.JobData.FBBSTA.Length - 1, position)

                    For i As Integer = 1 To GarroLor.JobData.FBBSTA.Length - 1

                        done += 1
                        percents(index) = CInt((done / total) * 100)
                        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

                        PutValue(fileNo, GarroLor.JobData.FBBSTA(i).Clone, position)

                    Next

                Case 4
                    PutInt32(fileNo, GarroLor.JobData.CFBSTA.Length - 1, position)

                    For i As Integer = 1 To GarroLor.JobData.CFBSTA.Length - 1

                        done += 1
                        percents(index) = CInt((done / total) * 100)
                        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

                        PutValue(fileNo, GarroLor.JobData.CFBSTA(i).Clone, position)

                    Next

            End Select

            FileClose(fileNo)

            percents(index) = 25 * kind
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        Next

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes one girder-type record: identifiers, then left, center and right sections, kept in
    ''' that order in every group, for widths, depths, bar groups, stiffeners, shapes, lengths and
    ''' bracing. It ends with ActiveFlag. Changing any width or line order shifts every later byte
    ''' of the record.
    ''' </summary>
    Private Sub PutValue(ByVal fileNo As Integer, ByVal record As GarroLor.FileFormat.GGGSTAxStructure, ByRef position As Long)

        ' BlockNumber and SegmentNumber come before Fugo, so the 32-byte name does not start the
        ' record.
        PutValue(fileNo, record.BlockNumber, position)
        PutValue(fileNo, record.SegmentNumber, position)
        PutString(fileNo, 32, record.Fugo, position)
        ' KIND is 3 bytes and TypeRC 1 byte. StageNumber sits between them.
        PutString(fileNo, 3, record.KIND, position)
        PutValue(fileNo, record.StageNumber, position)
        PutString(fileNo, 1, record.TypeRC, position)
        PutValue(fileNo, record.LeftBottomWidth, position)
        PutValue(fileNo, record.LeftDeckDepth, position)
        PutValue(fileNo, record.CenterBottomWidth, position)
        PutValue(fileNo, record.CenterDeckDepth, position)
        PutValue(fileNo, record.RightBottomWidth, position)
        PutValue(fileNo, record.RightDeckDepth, position)
        PutValue(fileNo, record.LeftLengthRc, position)
        PutValue(fileNo, record.RightLengthRc, position)
        ' Each bar group writes a 3-byte FKEI and HKEI, then the u1 to u3 pairs and the d1 to d3
        ' pairs, futo before hoso in each pair.
        PutString(fileNo, 3, record.LTEK.FKEI, position)
        PutString(fileNo, 3, record.LTEK.HKEI, position)
        PutValue(fileNo, record.LTEK.u1futo, position)
        PutValue(fileNo, record.LTEK.u1hoso, position)
        PutValue(fileNo, record.LTEK.u2futo, position)
        PutValue(fileNo, record.LTEK.u2hoso, position)
        PutValue(fileNo, record.LTEK.u3futo, position)
        PutValue(fileNo, record.LTEK.u3hoso, position)
        PutValue(fileNo, record.LTEK.d1futo, position)
        PutValue(fileNo, record.LTEK.d1hoso, position)
        PutValue(fileNo, record.LTEK.d2futo, position)
        PutValue(fileNo, record.LTEK.d2hoso, position)
        PutValue(fileNo, record.LTEK.d3futo, position)
        PutValue(fileNo, record.LTEK.d3hoso, position)
        PutString(fileNo, 3, record.CTEK.FKEI, position)
        PutString(fileNo, 3, record.CTEK.HKEI, position)
        PutValue(fileNo, record.CTEK.u1futo, position)
        PutValue(fileNo, record.CTEK.u1hoso, position)
        PutValue(fileNo, record.CTEK.u2futo, position)
        PutValue(fileNo, record.CTEK.u2hoso, position)
        PutValue(fileNo, record.CTEK.u3futo, position)
        PutValue(fileNo, record.CTEK.u3hoso, position)
        PutValue(fileNo, record.CTEK.d1futo, position)
        PutValue(fileNo, record.CTEK.d1hoso, position)
        PutValue(fileNo, record.CTEK.d2futo, position)
        PutValue(fileNo, record.CTEK.d2hoso, position)
        PutValue(fileNo, record.CTEK.d3futo, position)
        PutValue(fileNo, record.CTEK.d3hoso, position)
        PutString(fileNo, 3, record.RTEK.FKEI, position)
        PutString(fileNo, 3, record.RTEK.HKEI, position)
        PutValue(fileNo, record.RTEK.u1futo, position)
        PutValue(fileNo, record.RTEK.u1hoso, position)
        PutValue(fileNo, record.RTEK.u2futo, position)
        PutValue(fileNo, record.RTEK.u2hoso, position)
        PutValue(fileNo, record.RTEK.u3futo, position)
        PutValue(fileNo, record.RTEK.u3hoso, position)
        PutValue(fileNo, record.RTEK.d1futo, position)
        PutValue(fileNo, record.RTEK.d1hoso, position)
        PutValue(fileNo, record.RTEK.d2futo, position)
        PutValue(fileNo, record.RTEK.d2hoso, position)
        PutValue(fileNo, record.RTEK.d3futo, position)
        PutValue(fileNo, record.RTEK.d3hoso, position)
        ' Stiffener size strings take 10 bytes, like the hoop sizes in the column record, followed
        ' by NUM, a 1-byte TYPS and PIT.
        PutString(fileNo, 10, record.LeftStiffener.KEI, position)
        PutValue(fileNo, record.LeftStiffener.NUM, position)
        PutString(fileNo, 1, record.LeftStiffener.TYPS, position)
        PutValue(fileNo, record.LeftStiffener.PIT, position)
        PutString(fileNo, 10, record.CSTP.KEI, position)
        PutValue(fileNo, record.CSTP.NUM, position)
        PutString(fileNo, 1, record.CSTP.TYPS, position)
        PutValue(fileNo, record.CSTP.PIT, position)
        PutString(fileNo, 10, record.RightStiffener.KEI, position)
        PutValue(fileNo, record.RightStiffener.NUM, position)
        PutString(fileNo, 1, record.RightStiffener.TYPS, position)
        PutValue(fileNo, record.RightStiffener.PIT, position)
        ' HARD and its 3-byte HARK, then the two cutoff values, come before TypeS and the three
        ' shapes.
        PutValue(fileNo, record.HARD, position)
        PutString(fileNo, 3, record.HARK, position)
        PutValue(fileNo, record.SCUTOFF, position)
        PutValue(fileNo, record.ECUTOFF, position)
        PutString(fileNo, 1, record.TypeS, position)
        ' Each shape writes a 2-byte KEI, five dimensions and the 20-byte steel name that
        ' GetMateSteel returns for its MM value.
        PutString(fileNo, 2, record.LShape.KEI, position)
        PutValue(fileNo, record.LShape.HH, position)
        PutValue(fileNo, record.LShape.BB, position)
        PutValue(fileNo, record.LShape.TW, position)
        PutValue(fileNo, record.LShape.TF, position)
        PutValue(fileNo, record.LShape.RR, position)
        PutString(fileNo, 20, GarroLor.JobData.GetMateSteel(record.LShape.MM), position)
        PutString(fileNo, 2, record.CShape.KEI, position)
        PutValue(fileNo, record.CShape.HH, position)
        PutValue(fileNo, record.CShape.BB, position)
        PutValue(fileNo, record.CShape.TW, position)
        PutValue(fileNo, record.CShape.TF, position)
        PutValue(fileNo, record.CShape.RR, position)
        PutString(fileNo, 20, GarroLor.JobData.GetMateSteel(record.CShape.MM), position)
        PutString(fileNo, 2, record.RShape.KEI, position)
        PutValue(fileNo, record.RShape.HH, position)
        PutValue(fileNo, record.RShape.BB, position)
        PutValue(fileNo, record.RShape.TW, position)
        PutValue(fileNo, record.RShape.TF, position)
        PutValue(fileNo, record.RShape.RR, position)
        PutString(fileNo, 20, GarroLor.JobData.GetMateSteel(record.RShape.MM), position)
        ' The steel lengths and the three bracing pairs come after the shapes, in left, center,
        ' right order.
        PutValue(fileNo, record.LeftLengthS, position)
        PutValue(fileNo, record.RightLengthS, position)
        PutValue(fileNo, record.LeftBracing.e1, position)
        PutValue(fileNo, record.LeftBracing.e2, position)
        PutValue(fileNo, record.CenterBracing.e1, position)
        PutValue(fileNo, record.CenterBracing.e2, position)
        PutValue(fileNo, record.RightBracing.e1, position)
        PutValue(fileNo, record.RightBracing.e2, position)
        PutValue(fileNo, record.ActiveFlag, position)

    End Sub

    ''' <summary>
    ''' Writes WWWSTA and then OWWSTA. The gauge jumps to 50 after the first
    ''' file.
    ''' </summary>
    Friend Sub WriteWwwStaFiles(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        ' fileName starts as the bare folder prefix and is replaced in each pass of the loop
        ' before it is used.
        Dim fileName As String = folder
        Dim fileNo As Integer = 0
        Dim done As Integer = 0

        ' total covers both arrays, so the per-record percent runs to 100 across the pair of
        ' files.
        Dim total As Integer = UBound(GarroLor.JobData.WWWSTA) + UBound(GarroLor.JobData.OWWSTA)

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        ' The two Select blocks pair kind 1 with WWWSTA and kind 2 with OWWSTA, and have to stay
        ' aligned.
        For kind As Integer = 1 To 2

            Select Case kind
                Case 1
                    fileName = folder & "WWWSTA"
                Case 2
                    fileName = folder & "OWWSTA"
            End Select

            fileNo = FreeFile()

            FileOpen(fileNo, fileName, OpenMode.Binary)

            Dim position As Long = 1

            Select Case kind
                Case 1
                    PutInt32(fileNo, GarroLor.JobData.WWWSTA.Length - 1, position)

                    For i As Integer = 1 To GarroLor.JobData.WWWSTA.Length - 1

                        done += 1
                        percents(index) = CInt((done / total) * 100)
                        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

                        PutValue(fileNo, GarroLor.JobData.WWWSTA(i).Clone, position)

                    Next

                Case 2
                    PutInt32(fileNo, GarroLor.JobData.OWWSTA.Length - 1, position)

                    For i As Integer = 1 To GarroLor.JobData.OWWSTA.Length - 1

                        done += 1
                        percents(index) = CInt((done / total) * 100)
                        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

                        PutValue(fileNo, GarroLor.JobData.OWWSTA(i).Clone, position)

                    Next

            End Select

            FileClose(fileNo)

            ' This fixed step can differ from the per-record value just posted. With 2 WWWSTA and
            ' 6 OWWSTA records, the first file ends at 25 per record and then shows 50.
            percents(index) = 50 * kind
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        Next

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes one wall-type record. ActiveFlag sits in the middle, after the OpenNTEK pair and
    ''' before SteelKind and the twelve T and Y groups, so it is not the last field as it is in the
    ''' other record writers. Each of those twelve groups is two 3-byte sizes and a pitch.
    ''' </summary>
    Private Sub PutValue(ByVal fileNo As Integer, ByVal record As GarroLor.FileFormat.WWWSTAxStructure, ByRef position As Long)

        ' Fugo, the 3-byte KIND and the 1-byte Position open the record; the two lengths and a
        ' 1-byte HeadType follow.
        PutString(fileNo, 32, record.Fugo, position)
        PutString(fileNo, 3, record.KIND, position)
        PutString(fileNo, 1, record.Position, position)
        PutValue(fileNo, record.UpperLength, position)
        PutValue(fileNo, record.LowerLength, position)
        PutString(fileNo, 1, record.HeadType, position)
        PutString(fileNo, 3, record.TOTEK.KEI1, position)
        PutString(fileNo, 3, record.TOTEK.KEI2, position)
        PutValue(fileNo, record.TOTEK.PIT, position)
        PutString(fileNo, 3, record.BottomOuterPlate.KEI1, position)
        PutString(fileNo, 3, record.BottomOuterPlate.KEI2, position)
        PutValue(fileNo, record.BottomOuterPlate.PIT, position)
        PutString(fileNo, 3, record.TITEK.KEI1, position)
        PutString(fileNo, 3, record.TITEK.KEI2, position)
        PutValue(fileNo, record.TITEK.PIT, position)
        PutString(fileNo, 3, record.BottomInnerPlate.KEI1, position)
        PutString(fileNo, 3, record.BottomInnerPlate.KEI2, position)
        PutValue(fileNo, record.BottomInnerPlate.PIT, position)
        ' The opening groups write the count before the 3-byte size, the reverse of the KEI1,
        ' KEI2, PIT groups before them.
        PutValue(fileNo, record.OpenTTEK.NUM, position)
        PutString(fileNo, 3, record.OpenTTEK.KEI, position)
        PutValue(fileNo, record.OpenYTEK.NUM, position)
        PutString(fileNo, 3, record.OpenYTEK.KEI, position)
        PutValue(fileNo, record.OpenNTEK.NUM, position)
        PutString(fileNo, 3, record.OpenNTEK.KEI, position)
        ' ActiveFlag is written here, in mid-record, so the fields after it keep fixed offsets
        ' from this point.
        PutValue(fileNo, record.ActiveFlag, position)
        ' SteelKind is a single byte. After it come six outer groups (T1 to T3, then Y1 to Y3) and
        ' six inner groups in the same order.
        PutString(fileNo, 1, record.SteelKind, position)
        PutString(fileNo, 3, record.T1OTEK.KEI1, position)
        PutString(fileNo, 3, record.T1OTEK.KEI2, position)
        PutValue(fileNo, record.T1OTEK.PIT, position)
        PutString(fileNo, 3, record.T2OTEK.KEI1, position)
        PutString(fileNo, 3, record.T2OTEK.KEI2, position)
        PutValue(fileNo, record.T2OTEK.PIT, position)
        PutString(fileNo, 3, record.T3OTEK.KEI1, position)
        PutString(fileNo, 3, record.T3OTEK.KEI2, position)
        PutValue(fileNo, record.T3OTEK.PIT, position)
        PutString(fileNo, 3, record.Y1OTEK.KEI1, position)
        PutString(fileNo, 3, record.Y1OTEK.KEI2, position)
        PutValue(fileNo, record.Y1OTEK.PIT, position)
        PutString(fileNo, 3, record.Y2OTEK.KEI1, position)
        PutString(fileNo, 3, record.Y2OTEK.KEI2, position)
        PutValue(fileNo, record.Y2OTEK.PIT, position)
        PutString(fileNo, 3, record.Y3OTEK.KEI1, position)
        PutString(fileNo, 3, record.Y3OTEK.KEI2, position)
        PutValue(fileNo, record.Y3OTEK.PIT, position)
        PutString(fileNo, 3, record.T1ITEK.KEI1, position)
        PutString(fileNo, 3, record.T1ITEK.KEI2, position)
        PutValue(fileNo, record.T1ITEK.PIT, position)
        PutString(fileNo, 3, record.T2ITEK.KEI1, position)
        PutString(fileNo, 3, record.T2ITEK.KEI2, position)
        PutValue(fileNo, record.T2ITEK.PIT, position)
        PutString(fileNo, 3, record.T3ITEK.KEI1, position)
        PutString(fileNo, 3, record.T3ITEK.KEI2, position)
        PutValue(fileNo, record.T3ITEK.PIT, position)
        PutString(fileNo, 3, record.Y1ITEK.KEI1, position)
        PutString(fileNo, 3, record.Y1ITEK.KEI2, position)
        PutValue(fileNo, record.Y1ITEK.PIT, position)
        PutString(fileNo, 3, record.Y2ITEK.KEI1, position)
        PutString(fileNo, 3, record.Y2ITEK.KEI2, position)
        PutValue(fileNo, record.Y2ITEK.PIT, position)
        PutString(fileNo, 3, record.Y3ITEK.KEI1, position)
        PutString(fileNo, 3, record.Y3ITEK.KEI2, position)
        PutValue(fileNo, record.Y3ITEK.PIT, position)

    End Sub

    ''' <summary>
    ''' Writes BRASTA from the BRACSTA array. Each record is a 32-byte Fugo, a 2-byte shape code,
    ''' five shape values, the 20-byte steel name and ActiveFlag.
    ''' </summary>
    Friend Sub WriteBraStaFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "BRASTA"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        ' The count uses BRACSTA's length, although the file is named BRASTA.
        PutInt32(fileNo, GarroLor.JobData.BRACSTA.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.BRACSTA.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.BRACSTA.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            PutString(fileNo, 32, GarroLor.JobData.BRACSTA(i).Fugo, position)
            PutString(fileNo, 2, GarroLor.JobData.BRACSTA(i).Shape.KEI, position)
            PutValue(fileNo, GarroLor.JobData.BRACSTA(i).Shape.P1, position)
            PutValue(fileNo, GarroLor.JobData.BRACSTA(i).Shape.P2, position)
            PutValue(fileNo, GarroLor.JobData.BRACSTA(i).Shape.P3, position)
            PutValue(fileNo, GarroLor.JobData.BRACSTA(i).Shape.P4, position)
            PutValue(fileNo, GarroLor.JobData.BRACSTA(i).Shape.P5, position)
            ' The steel name comes from GetMateSteel for the shape's MM value and is cut or padded
            ' to 20 bytes.
            PutString(fileNo, 20, GarroLor.JobData.GetMateSteel(GarroLor.JobData.BRACSTA(i).Shape.MM), position)
            PutValue(fileNo, GarroLor.JobData.BRACSTA(i).ActiveFlag, position)

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes SSSSTA with the shared count-then-records layout. Each record has a 32-byte Fugo and
    ''' single-byte codes, then twelve groups of two 3-byte sizes and a pitch, then four numeric
    ''' values and ActiveFlag.
    ''' </summary>
    Friend Sub WriteSssStaFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "SSSSTA"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.SSSSTA.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.SSSSTA.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.SSSSTA.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' SteelKind, HeadType and HOKO are 1-byte fields. ATU and LowerLength sit between
            ' them.
            PutString(fileNo, 32, GarroLor.JobData.SSSSTA(i).Fugo, position)
            PutString(fileNo, 1, GarroLor.JobData.SSSSTA(i).SteelKind, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).ATU, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).LowerLength, position)
            PutString(fileNo, 1, GarroLor.JobData.SSSSTA(i).HeadType, position)
            PutString(fileNo, 1, GarroLor.JobData.SSSSTA(i).HOKO, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).MEUTEK.KEI1, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).MEUTEK.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).MEUTEK.PIT, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).MEDTEK.KEI1, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).MEDTEK.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).MEDTEK.PIT, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).MCUTEK.KEI1, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).MCUTEK.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).MCUTEK.PIT, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).CenterLowerPlate.KEI1, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).CenterLowerPlate.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).CenterLowerPlate.PIT, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).MAXUTEK.KEI1, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).MAXUTEK.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).MAXUTEK.PIT, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).MaxLowerPlate.KEI1, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).MaxLowerPlate.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).MaxLowerPlate.PIT, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).SEUTEK.KEI1, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).SEUTEK.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).SEUTEK.PIT, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).SEDTEK.KEI1, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).SEDTEK.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).SEDTEK.PIT, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).SCUTEK.KEI1, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).SCUTEK.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).SCUTEK.PIT, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).SideCenterLowerPlate.KEI1, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).SideCenterLowerPlate.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).SideCenterLowerPlate.PIT, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).SAYUTEK.KEI1, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).SAYUTEK.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).SAYUTEK.PIT, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).SideAuxLowerPlate.KEI1, position)
            PutString(fileNo, 3, GarroLor.JobData.SSSSTA(i).SideAuxLowerPlate.KEI2, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).SideAuxLowerPlate.PIT, position)
            ' The four values before ActiveFlag close every SSSSTA record.
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).HN1ATU, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).HN1LNG, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).Haunch2UpperLength, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).HN2LNG, position)
            PutValue(fileNo, GarroLor.JobData.SSSSTA(i).ActiveFlag, position)

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes FFFHAI: an Int32 count, then one record for each FFhai entry whose Fugo SetFFFstaData
    ''' accepts. A record holds ids, grid indices from nodeRecords, placement values, a 15-byte
    ''' concrete name and a deduplicated list of bar keys with their materials. Rejected entries
    ''' write nothing, while the count still covers every element. The Finally block closes the file
    ''' even when a lookup or a nodeRecords access throws.
    ''' </summary>
    Friend Sub WriteFffHaiFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "FFFHAI"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)
        ' The Try starts after FileOpen, so the Finally never tries to close a file that failed to
        ' open.
        Try

        Dim position As Long = 1
        ' The header holds Length - 1 whether or not each entry passes the lookup below.
        PutInt32(fileNo, GarroLor.JobData.FFhai.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.FFhai.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.FFhai.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' A nonzero result admits the entry. The bar keys below are read from
            ' FrameFormSettings only after this call.
            Dim result As Integer = GarroLor.SetDataClass.SetFFFstaData(GarroLor.JobData.FFhai(i).Fugo)
            If result <> 0 Then

                ' The level passed to GetMateFC and GetMateRebar is the node's grid Z minus one,
                ' so the first real line, Z = 1, gives level 0. The constant 1 is the kind
                ' argument this writer passes; the other writers pass other constants.
                Dim concrete As String = GarroLor.JobData.GetMateFC(nodeRecords(GarroLor.JobData.FFhai(i).NodeID).Z - 1, 1)

                ' keys and materials are parallel lists with an unused slot 0. Each new key grows
                ' both by one, so keys.Length - 1 is the number of distinct keys.
                Dim keys(0) As String
                Dim materials(0) As String
                For item As Integer = 1 To 6
                    Dim key As String = ""
                    Dim material As String = ""
                    Select Case item
                        Case 1
                            key = GarroLor.FileFormat.FrameFormSettings.DKIN.YKEI
                        Case 2
                            key = GarroLor.FileFormat.FrameFormSettings.DKIN.TKEI
                        Case 3
                            key = GarroLor.FileFormat.FrameFormSettings.DKIN.NKEI
                        Case 4
                            key = GarroLor.FileFormat.FrameFormSettings.UKIN.YKEI
                        Case 5
                            key = GarroLor.FileFormat.FrameFormSettings.UKIN.TKEI
                        Case 6
                            key = GarroLor.FileFormat.FrameFormSettings.UKIN.NKEI
                    End Select
                    ' Empty keys are skipped, and a key already listed is not looked up again. If
                    ' "D13" is used by two of the six items, it is listed once, with the material
                    ' from its first occurrence. Matching is exact and case-sensitive.
                    If key <> "" Then
                        If keys.Contains(key) = False Then
                            material = GarroLor.JobData.GetMateRebar(nodeRecords(GarroLor.JobData.FFhai(i).NodeID).Z - 1, 1, 0, 0, key)
                            ReDim Preserve keys(keys.Length)
                            keys(keys.Length - 1) = key
                            ReDim Preserve materials(materials.Length)
                            materials(materials.Length - 1) = material
                        End If
                    End If
                Next

                ' Ids go out as 4-byte Int32 through PutInt32. The grid indices and most other
                ' Integer values go through PutValue, which narrows an Integer to a 2-byte Short.
                PutInt32(fileNo, GarroLor.JobData.FFhai(i).GID, position)
                PutInt32(fileNo, GarroLor.JobData.FFhai(i).NodeID, position)

                ' The grid indices come from nodeRecords, so NodeID has to name a node matched by
                ' WriteNodeFile.
                PutValue(fileNo, nodeRecords(GarroLor.JobData.FFhai(i).NodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.FFhai(i).NodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.FFhai(i).NodeID).Z, position)

                PutString(fileNo, 32, GarroLor.JobData.FFhai(i).Fugo, position)
                PutString(fileNo, 32, GarroLor.JobData.FFhai(i).GUID, position)
                PutValue(fileNo, GarroLor.JobData.FFhai(i).Angle, position)
                PutValue(fileNo, GarroLor.JobData.FFhai(i).Offset.X, position)
                PutValue(fileNo, GarroLor.JobData.FFhai(i).Offset.Y, position)
                PutValue(fileNo, GarroLor.JobData.FFhai(i).Offset.Z, position)

                PutValue(fileNo, GarroLor.JobData.FFhai(i).Fks.LW, position)
                PutValue(fileNo, GarroLor.JobData.FFhai(i).Fks.DW, position)
                PutValue(fileNo, GarroLor.JobData.FFhai(i).Fks.RW, position)
                PutValue(fileNo, GarroLor.JobData.FFhai(i).Fks.UW, position)

                PutValue(fileNo, GarroLor.JobData.FFhai(i).Cover.Com, position)
                PutValue(fileNo, GarroLor.JobData.FFhai(i).Cover.Top, position)
                PutValue(fileNo, GarroLor.JobData.FFhai(i).Cover.Btm, position)

                ' The materials block is a 15-byte concrete name, a key count, then a 10-byte key
                ' and a 15-byte material for each key. It has no kind values, unlike the column,
                ' girder, beam and wall files.
                PutString(fileNo, 15, concrete, position)
                PutValue(fileNo, keys.Length - 1, position)
                For n As Integer = 1 To keys.Length - 1
                    PutString(fileNo, 10, keys(n), position)
                    PutString(fileNo, 15, materials(n), position)
                Next

            End If

        Next

        Finally
            ' Runs on both normal exit and exception. If an exception escapes, the final gauge
            ' update after the block is skipped.
            FileClose(fileNo)
        End Try

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes NNNHAI from NNhai in the same way as FFFHAI, with three differences: the lookup also
    ''' receives the node's grid Z, the material kind constant is 3, and only two keys are
    ''' considered.
    ''' </summary>
    Friend Sub WriteNnnHaiFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "NNNHAI"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        ' The count header covers all NNhai elements from 1 onward, including entries the lookup
        ' later skips.
        PutInt32(fileNo, GarroLor.JobData.NNhai.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.NNhai.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.NNhai.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' The lookup gets Z as it stands, while the material lookups below use Z - 1.
            Dim result As Integer = GarroLor.SetDataClass.SetNNNstaData(nodeRecords(GarroLor.JobData.NNhai(i).NodeID).Z, GarroLor.JobData.NNhai(i).Fugo)
            If result <> 0 Then

                ' Level Z - 1 with kind 3 selects the concrete name written in this record.
                Dim concrete As String = GarroLor.JobData.GetMateFC(nodeRecords(GarroLor.JobData.NNhai(i).NodeID).Z - 1, 3)

                Dim keys(0) As String
                Dim materials(0) As String
                ' item - 1 goes to GetMateRebar as its third argument, 0 for SYUKEI and 1 for
                ' HOOPKEI. If the two keys are equal, only the first lookup runs, with 0.
                For item As Integer = 1 To 2
                    Dim key As String = ""
                    Dim material As String = ""
                    Select Case item
                        Case 1
                            key = GarroLor.FileFormat.NodeNameSettings.SYUKEI
                        Case 2
                            key = GarroLor.FileFormat.NodeNameSettings.HOOPKEI
                    End Select
                    If key <> "" Then
                        If keys.Contains(key) = False Then
                            ' The material is stored alongside its key, so the list written later
                            ' pairs them in the same order.
                            material = GarroLor.JobData.GetMateRebar(nodeRecords(GarroLor.JobData.NNhai(i).NodeID).Z - 1, 3, item - 1, 0, key)
                            ReDim Preserve keys(keys.Length)
                            keys(keys.Length - 1) = key
                            ReDim Preserve materials(materials.Length)
                            materials(materials.Length - 1) = material
                        End If
                    End If
                Next

                PutInt32(fileNo, GarroLor.JobData.NNhai(i).GID, position)
                PutInt32(fileNo, GarroLor.JobData.NNhai(i).NodeID, position)

                PutValue(fileNo, nodeRecords(GarroLor.JobData.NNhai(i).NodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.NNhai(i).NodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.NNhai(i).NodeID).Z, position)

                PutString(fileNo, 32, GarroLor.JobData.NNhai(i).Fugo, position)
                PutString(fileNo, 32, GarroLor.JobData.NNhai(i).GUID, position)
                ' AutoFlagB comes right after the names here; FFFHAI has no such field.
                PutValue(fileNo, GarroLor.JobData.NNhai(i).AutoFlagB, position)
                PutValue(fileNo, GarroLor.JobData.NNhai(i).Angle, position)
                PutValue(fileNo, GarroLor.JobData.NNhai(i).Offset.X, position)
                PutValue(fileNo, GarroLor.JobData.NNhai(i).Offset.Y, position)
                PutValue(fileNo, GarroLor.JobData.NNhai(i).Offset.Z, position)

                PutValue(fileNo, GarroLor.JobData.NNhai(i).Fks.LW, position)
                PutValue(fileNo, GarroLor.JobData.NNhai(i).Fks.DW, position)
                PutValue(fileNo, GarroLor.JobData.NNhai(i).Fks.RW, position)
                PutValue(fileNo, GarroLor.JobData.NNhai(i).Fks.UW, position)
                PutValue(fileNo, GarroLor.JobData.NNhai(i).Fks.MW, position)

                PutString(fileNo, 15, concrete, position)
                PutValue(fileNo, keys.Length - 1, position)
                For n As Integer = 1 To keys.Length - 1
                    PutString(fileNo, 10, keys(n), position)
                    PutString(fileNo, 15, materials(n), position)
                Next

            End If

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes FCCHAI from FChai. The material kind constant is 4 and the level is Z - 1. Twelve
    ''' keys from ColumnCoreSettings are considered, bottom groups first, then top. Each key carries
    ''' a kind of 0, 1 or 2, which is passed to GetMateRebar and written after its material.
    ''' </summary>
    Friend Sub WriteFccHaiFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "FCCHAI"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.FChai.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.FChai.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.FChai.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' Only Fugo goes to the lookup here, unlike the column writers that also pass a level.
            Dim result As Integer = GarroLor.SetDataClass.SetFCCstaData(GarroLor.JobData.FChai(i).Fugo)
            If result <> 0 Then

                ' The concrete uses the node's grid Z minus one, like FFFHAI and NNNHAI.
                Dim concrete As String = GarroLor.JobData.GetMateFC(nodeRecords(GarroLor.JobData.FChai(i).NodeID).Z - 1, 4)

                Dim keys(0) As String
                Dim materials(0) As String
                ' kinds runs parallel to keys and materials, with the same unused slot 0.
                Dim kinds(0) As Integer
                ' kind is 1 for the hoop keys, 2 for BHABA and THABA, and 0 for the bar keys. A
                ' duplicate key keeps the kind of its first occurrence.
                For item As Integer = 1 To 12
                    Dim kind As Integer = 0
                    Dim key As String = ""
                    Dim material As String = ""
                    Select Case item
                        Case 1
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.BKIN.FKEI
                        Case 2
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.BKIN.HKEI
                        Case 3
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.BSIN.FKEI
                        Case 4
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.BSIN.HKEI
                        Case 5
                            kind = 1
                            key = GarroLor.FileFormat.ColumnCoreSettings.BHOOP.KEI
                        Case 6
                            kind = 2
                            key = GarroLor.FileFormat.ColumnCoreSettings.BHABA.KEI
                        Case 7
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.TKIN.FKEI
                        Case 8
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.TKIN.HKEI
                        Case 9
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.TSIN.FKEI
                        Case 10
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.TSIN.HKEI
                        Case 11
                            kind = 1
                            key = GarroLor.FileFormat.ColumnCoreSettings.THOOP.KEI
                        Case 12
                            kind = 2
                            key = GarroLor.FileFormat.ColumnCoreSettings.THABA.KEI
                    End Select
                    If key <> "" Then
                        If keys.Contains(key) = False Then
                            material = GarroLor.JobData.GetMateRebar(nodeRecords(GarroLor.JobData.FChai(i).NodeID).Z - 1, 4, kind, 0, key)
                            ReDim Preserve keys(keys.Length)
                            keys(keys.Length - 1) = key
                            ReDim Preserve materials(materials.Length)
                            materials(materials.Length - 1) = material
                            ReDim Preserve kinds(kinds.Length)
                            kinds(kinds.Length - 1) = kind
                        End If
                    End If
                Next

                ' GID and NodeID are Int32, followed by the node's three grid indices.
                PutInt32(fileNo, GarroLor.JobData.FChai(i).GID, position)
                PutInt32(fileNo, GarroLor.JobData.FChai(i).NodeID, position)

                PutValue(fileNo, nodeRecords(GarroLor.JobData.FChai(i).NodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.FChai(i).NodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.FChai(i).NodeID).Z, position)

                PutString(fileNo, 32, GarroLor.JobData.FChai(i).Fugo, position)
                PutString(fileNo, 32, GarroLor.JobData.FChai(i).GUID, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).AutoFlagB, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Angle, position)

                ' The Level group, then two offsets, then five thickness values come before the
                ' Tek groups.
                PutValue(fileNo, GarroLor.JobData.FChai(i).Level.KKAI, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Level.KLVL, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Level.KLVL2, position)

                PutValue(fileNo, GarroLor.JobData.FChai(i).Offset.X, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Offset.Y, position)

                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.LW, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.DW, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.RW, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.UW, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.MW, position)

                ' Each Tek group writes a 10-byte size, then NUM and LENG through the overloads
                ' their types select.
                PutString(fileNo, 10, GarroLor.JobData.FChai(i).Thickness.TekM1.KEI, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.TekM1.NUM, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.TekM1.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.FChai(i).Thickness.TekM2.KEI, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.TekM2.NUM, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.TekM2.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.FChai(i).Thickness.TekM3.KEI, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.TekM3.NUM, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.TekM3.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.FChai(i).Thickness.TekS1.KEI, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.TekS1.NUM, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.TekS1.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.FChai(i).Thickness.TekS2.KEI, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.TekS2.NUM, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Thickness.TekS2.LENG, position)

                PutValue(fileNo, GarroLor.JobData.FChai(i).Kbr.L, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Kbr.D, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Kbr.R, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Kbr.U, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Kbr.M, position)

                ' Teichaku writes Top, then Btm, ten values each, starting with KEI. The widths
                ' depend on the declared types of these fields.
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Top.KEI, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Top.EN, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Top.U1, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Top.U2, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Top.D1, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Top.D2, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Top.L1, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Top.L2, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Top.R1, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Top.R2, position)

                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Btm.KEI, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Btm.EN, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Btm.U1, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Btm.U2, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Btm.D1, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Btm.D2, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Btm.L1, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Btm.L2, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Btm.R1, position)
                PutValue(fileNo, GarroLor.JobData.FChai(i).Teichaku.Btm.R2, position)

                ' Unlike FFFHAI, each key here is followed by its material and then its kind.
                PutString(fileNo, 15, concrete, position)
                PutValue(fileNo, keys.Length - 1, position)
                For n As Integer = 1 To keys.Length - 1
                    PutString(fileNo, 10, keys(n), position)
                    PutString(fileNo, 15, materials(n), position)
                    PutValue(fileNo, kinds(n), position)
                Next

            End If

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes CCCHAI from CChai. Every lookup uses the bottom node's grid Z without subtracting
    ''' one. The material kind is 5, or 6 when ColumnCoreSettings.TCFT is "1". Keys are the twelve
    ''' from ColumnCoreSettings plus the five Tek sizes of the entry itself.
    ''' </summary>
    Friend Sub WriteCccHaiFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "CCCHAI"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.CChai.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.CChai.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.CChai.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' BNodeID's grid Z goes to the lookup, so the bottom node has to have been matched by
            ' WriteNodeFile.
            Dim result As Integer = GarroLor.SetDataClass.SetCCCstaData(nodeRecords(GarroLor.JobData.CChai(i).BNodeID).Z, GarroLor.JobData.CChai(i).Fugo)
            If result <> 0 Then

                ' TCFT is read after SetCCCstaData, so the choice reflects the settings as they
                ' stand after that call.
                Dim fcKind As Integer = 5
                If GarroLor.FileFormat.ColumnCoreSettings.TCFT = "1" Then
                    fcKind = 6
                End If

                ' The same fcKind is used for the concrete and for every rebar lookup in this
                ' record.
                Dim concrete As String = GarroLor.JobData.GetMateFC(nodeRecords(GarroLor.JobData.CChai(i).BNodeID).Z, fcKind)

                Dim keys(0) As String
                Dim materials(0) As String
                Dim kinds(0) As Integer
                ' Items 1 to 12 mirror FCCHAI. Items 13 to 17 add the entry's own Tek sizes, all
                ' with kind 2.
                For item As Integer = 1 To 17
                    Dim kind As Integer = 0
                    Dim key As String = ""
                    Dim material As String = ""
                    Select Case item
                        Case 1
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.BKIN.FKEI
                        Case 2
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.BKIN.HKEI
                        Case 3
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.BSIN.FKEI
                        Case 4
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.BSIN.HKEI
                        Case 5
                            kind = 1
                            key = GarroLor.FileFormat.ColumnCoreSettings.BHOOP.KEI
                        Case 6
                            kind = 2
                            key = GarroLor.FileFormat.ColumnCoreSettings.BHABA.KEI
                        Case 7
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.TKIN.FKEI
                        Case 8
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.TKIN.HKEI
                        Case 9
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.TSIN.FKEI
                        Case 10
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.TSIN.HKEI
                        Case 11
                            kind = 1
                            key = GarroLor.FileFormat.ColumnCoreSettings.THOOP.KEI
                        Case 12
                            kind = 2
                            key = GarroLor.FileFormat.ColumnCoreSettings.THABA.KEI
                        ' The Tek keys come from the CChai entry, so two entries with different
                        ' Tek sizes can list different keys.
                        Case 13
                            kind = 2
                            key = GarroLor.JobData.CChai(i).Thickness.TekM1.KEI
                        Case 14
                            kind = 2
                            key = GarroLor.JobData.CChai(i).Thickness.TekM2.KEI
                        Case 15
                            kind = 2
                            key = GarroLor.JobData.CChai(i).Thickness.TekM3.KEI
                        Case 16
                            kind = 2
                            key = GarroLor.JobData.CChai(i).Thickness.TekS1.KEI
                        Case 17
                            kind = 2
                            key = GarroLor.JobData.CChai(i).Thickness.TekS2.KEI
                    End Select
                    If key <> "" Then
                        If keys.Contains(key) = False Then
                            material = GarroLor.JobData.GetMateRebar(nodeRecords(GarroLor.JobData.CChai(i).BNodeID).Z, fcKind, kind, 0, key)
                            ReDim Preserve keys(keys.Length)
                            keys(keys.Length - 1) = key
                            ReDim Preserve materials(materials.Length)
                            materials(materials.Length - 1) = material
                            ReDim Preserve kinds(kinds.Length)
                            kinds(kinds.Length - 1) = kind
                        End If
                    End If
                Next

                ' GroupId comes first, then the top and bottom node IDs as Int32. The grid indices
                ' follow in the same top-then-bottom order.
                PutInt32(fileNo, GarroLor.JobData.CChai(i).GroupId, position)
                PutInt32(fileNo, GarroLor.JobData.CChai(i).TNodeID, position)
                PutInt32(fileNo, GarroLor.JobData.CChai(i).BNodeID, position)

                PutValue(fileNo, nodeRecords(GarroLor.JobData.CChai(i).TNodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.CChai(i).TNodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.CChai(i).TNodeID).Z, position)

                PutValue(fileNo, nodeRecords(GarroLor.JobData.CChai(i).BNodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.CChai(i).BNodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.CChai(i).BNodeID).Z, position)

                PutString(fileNo, 32, GarroLor.JobData.CChai(i).Fugo, position)
                PutString(fileNo, 32, GarroLor.JobData.CChai(i).GUID, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).AutoFlagT, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).AutoFlagB, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).AngleRC, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).OffsetRC.TX, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).OffsetRC.TY, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).OffsetRC.TZ, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).OffsetRC.BX, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).OffsetRC.BY, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).OffsetRC.BZ, position)

                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.LW, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.DW, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.RW, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.UW, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.MW, position)

                PutString(fileNo, 10, GarroLor.JobData.CChai(i).Thickness.TekM1.KEI, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.TekM1.NUM, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.TekM1.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.CChai(i).Thickness.TekM2.KEI, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.TekM2.NUM, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.TekM2.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.CChai(i).Thickness.TekM3.KEI, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.TekM3.NUM, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.TekM3.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.CChai(i).Thickness.TekS1.KEI, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.TekS1.NUM, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.TekS1.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.CChai(i).Thickness.TekS2.KEI, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.TekS2.NUM, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Thickness.TekS2.LENG, position)

                PutValue(fileNo, GarroLor.JobData.CChai(i).Kbr.L, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Kbr.D, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Kbr.R, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Kbr.U, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Kbr.M, position)

                ' Teichaku Top and Bottom each write ten values: Kind and Number, then the first
                ' and second values for up, down, left and right.
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Top.Kind, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Top.Number, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Top.UpFirst, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Top.UpSecond, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Top.DownFirst, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Top.DownSecond, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Top.LeftFirst, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Top.LeftSecond, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Top.RightFirst, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Top.RightSecond, position)

                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Bottom.Kind, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Bottom.Number, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Bottom.UpFirst, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Bottom.UpSecond, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Bottom.DownFirst, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Bottom.DownSecond, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Bottom.LeftFirst, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Bottom.LeftSecond, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Bottom.RightFirst, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Teichaku.Bottom.RightSecond, position)

                ' The materials block sits between the anchoring data and AngleS, with its key
                ' count written first.
                PutString(fileNo, 15, concrete, position)
                PutValue(fileNo, keys.Length - 1, position)
                For n As Integer = 1 To keys.Length - 1
                    PutString(fileNo, 10, keys(n), position)
                    PutString(fileNo, 15, materials(n), position)
                    PutValue(fileNo, kinds(n), position)
                Next

                ' AngleS, Joint and Sigu follow the materials block, so their offsets depend on
                ' how many keys were listed.
                PutValue(fileNo, GarroLor.JobData.CChai(i).AngleS.X, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).AngleS.Y, position)

                PutValue(fileNo, GarroLor.JobData.CChai(i).Joint.Flag, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Joint.Pos, position)

                PutValue(fileNo, GarroLor.JobData.CChai(i).Sigu.T, position)
                PutValue(fileNo, GarroLor.JobData.CChai(i).Sigu.B, position)


            End If

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes PPPHAI from PPhai with the CCCHAI lookup pattern. The material kind is fixed at 7,
    ''' and only the twelve ColumnCoreSettings keys are considered. After the materials block come
    ''' AngleS and Sigu, with no Joint.
    ''' </summary>
    Friend Sub WritePppHaiFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "PPPHAI"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.PPhai.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.PPhai.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.PPhai.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' The bottom node's grid Z goes to the lookup without subtracting one.
            Dim result As Integer = GarroLor.SetDataClass.SetPPPstaData(nodeRecords(GarroLor.JobData.PPhai(i).BNodeID).Z, GarroLor.JobData.PPhai(i).Fugo)
            If result <> 0 Then

                ' The fixed kind 7 is used for both the concrete and the rebar lookups.
                Dim concrete As String = GarroLor.JobData.GetMateFC(nodeRecords(GarroLor.JobData.PPhai(i).BNodeID).Z, 7)

                Dim keys(0) As String
                Dim materials(0) As String
                Dim kinds(0) As Integer
                For item As Integer = 1 To 12
                    Dim kind As Integer = 0
                    Dim key As String = ""
                    Dim material As String = ""
                    Select Case item
                        Case 1
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.BKIN.FKEI
                        Case 2
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.BKIN.HKEI
                        Case 3
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.BSIN.FKEI
                        Case 4
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.BSIN.HKEI
                        Case 5
                            kind = 1
                            key = GarroLor.FileFormat.ColumnCoreSettings.BHOOP.KEI
                        Case 6
                            kind = 2
                            key = GarroLor.FileFormat.ColumnCoreSettings.BHABA.KEI
                        Case 7
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.TKIN.FKEI
                        Case 8
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.TKIN.HKEI
                        Case 9
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.TSIN.FKEI
                        Case 10
                            kind = 0
                            key = GarroLor.FileFormat.ColumnCoreSettings.TSIN.HKEI
                        Case 11
                            kind = 1
                            key = GarroLor.FileFormat.ColumnCoreSettings.THOOP.KEI
                        Case 12
                            kind = 2
                            key = GarroLor.FileFormat.ColumnCoreSettings.THABA.KEI
                    End Select
                    If key <> "" Then
                        If keys.Contains(key) = False Then
                            ' kind and the bottom-node Z are passed through, and the direction
                            ' argument is fixed at 0.
                            material = GarroLor.JobData.GetMateRebar(nodeRecords(GarroLor.JobData.PPhai(i).BNodeID).Z, 7, kind, 0, key)
                            ReDim Preserve keys(keys.Length)
                            keys(keys.Length - 1) = key
                            ReDim Preserve materials(materials.Length)
                            materials(materials.Length - 1) = material
                            ReDim Preserve kinds(kinds.Length)
                            kinds(kinds.Length - 1) = kind
                        End If
                    End If
                Next

                ' The id and index layout matches CCCHAI: GID, top node, bottom node, then two
                ' sets of grid indices.
                PutInt32(fileNo, GarroLor.JobData.PPhai(i).GID, position)
                PutInt32(fileNo, GarroLor.JobData.PPhai(i).TNodeID, position)
                PutInt32(fileNo, GarroLor.JobData.PPhai(i).BNodeID, position)

                PutValue(fileNo, nodeRecords(GarroLor.JobData.PPhai(i).TNodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.PPhai(i).TNodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.PPhai(i).TNodeID).Z, position)

                PutValue(fileNo, nodeRecords(GarroLor.JobData.PPhai(i).BNodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.PPhai(i).BNodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.PPhai(i).BNodeID).Z, position)

                PutString(fileNo, 32, GarroLor.JobData.PPhai(i).Fugo, position)
                PutString(fileNo, 32, GarroLor.JobData.PPhai(i).GUID, position)
                PutValue(fileNo, GarroLor.JobData.PPhai(i).AutoFlagT, position)
                PutValue(fileNo, GarroLor.JobData.PPhai(i).AutoFlagB, position)
                PutValue(fileNo, GarroLor.JobData.PPhai(i).AngleRC, position)
                PutValue(fileNo, GarroLor.JobData.PPhai(i).OffsetRC.TX, position)
                PutValue(fileNo, GarroLor.JobData.PPhai(i).OffsetRC.TY, position)
                PutValue(fileNo, GarroLor.JobData.PPhai(i).OffsetRC.TZ, position)
                PutValue(fileNo, GarroLor.JobData.PPhai(i).OffsetRC.BX, position)
                PutValue(fileNo, GarroLor.JobData.PPhai(i).OffsetRC.BY, position)
                PutValue(fileNo, GarroLor.JobData.PPhai(i).OffsetRC.BZ, position)

                PutString(fileNo, 15, concrete, position)
                PutValue(fileNo, keys.Length - 1, position)
                For n As Integer = 1 To keys.Length - 1
                    PutString(fileNo, 10, keys(n), position)
                    PutString(fileNo, 15, materials(n), position)
                    PutValue(fileNo, kinds(n), position)
                Next

                ' AngleS and Sigu close the record. There are no Joint values, unlike CCCHAI.
                PutValue(fileNo, GarroLor.JobData.PPhai(i).AngleS.X, position)
                PutValue(fileNo, GarroLor.JobData.PPhai(i).AngleS.Y, position)

                PutValue(fileNo, GarroLor.JobData.PPhai(i).Sigu.T, position)
                PutValue(fileNo, GarroLor.JobData.PPhai(i).Sigu.B, position)

            End If

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes GGGHAI from GGhai. SetGGGstaData receives the whole entry, the start node's grid Z,
    ''' Fugo and staName. After the call, staName selects the material kind. Keys come from
    ''' GirderGroupSettings and from the entry's six Tek sizes, and GetMateRebar also receives the
    ''' entry's Correction value.
    ''' </summary>
    Friend Sub WriteGggHaiFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "GGGHAI"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.GGhai.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.GGhai.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.GGhai.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            Dim staName As String = ""
            ' staName is passed in empty and read right after the call.
            Dim result As Integer = GarroLor.SetDataClass.SetGGGstaData(GarroLor.JobData.GGhai(i), nodeRecords(GarroLor.JobData.GGhai(i).SNodeID).Z, GarroLor.JobData.GGhai(i).Fugo, staName)
            If result <> 0 Then

                Dim fcKind As Integer = 0
                ' FGGSTA gives 8, CFGSTA 9, GGGSTA 10 and CGGSTA 11. Any other value leaves the
                ' kind at 0.
                Select Case staName
                    Case "FGGSTA"
                        fcKind = 8
                    Case "CFGSTA"
                        fcKind = 9
                    Case "GGGSTA"
                        fcKind = 10
                    Case "CGGSTA"
                        fcKind = 11
                End Select

                ' The concrete uses the start node's grid Z with no subtraction.
                Dim concrete As String = GarroLor.JobData.GetMateFC(nodeRecords(GarroLor.JobData.GGhai(i).SNodeID).Z, fcKind)

                Dim keys(0) As String
                Dim materials(0) As String
                Dim kinds(0) As Integer
                ' Items 1 to 6 are the left, center and right bar groups (kind 0), 7 to 9 the
                ' stiffeners (kind 1), and 10 HARK and 11 to 16 the entry's Tek sizes (kind 2).
                For item As Integer = 1 To 16
                    Dim kind As Integer = 0
                    Dim key As String = ""
                    Dim material As String = ""
                    Select Case item
                        Case 1
                            kind = 0
                            key = GarroLor.FileFormat.GirderGroupSettings.LTEK.FKEI
                        Case 2
                            kind = 0
                            key = GarroLor.FileFormat.GirderGroupSettings.LTEK.HKEI
                        Case 3
                            kind = 0
                            key = GarroLor.FileFormat.GirderGroupSettings.CTEK.FKEI
                        Case 4
                            kind = 0
                            key = GarroLor.FileFormat.GirderGroupSettings.CTEK.HKEI
                        Case 5
                            kind = 0
                            key = GarroLor.FileFormat.GirderGroupSettings.RTEK.FKEI
                        Case 6
                            kind = 0
                            key = GarroLor.FileFormat.GirderGroupSettings.RTEK.HKEI
                        Case 7
                            kind = 1
                            key = GarroLor.FileFormat.GirderGroupSettings.LeftStiffener.KEI
                        Case 8
                            kind = 1
                            key = GarroLor.FileFormat.GirderGroupSettings.CSTP.KEI
                        Case 9
                            kind = 1
                            key = GarroLor.FileFormat.GirderGroupSettings.RightStiffener.KEI
                        Case 10
                            kind = 2
                            key = GarroLor.FileFormat.GirderGroupSettings.HARK
                        Case 11
                            kind = 2
                            key = GarroLor.JobData.GGhai(i).Thickness.TekM1.KEI
                        Case 12
                            kind = 2
                            key = GarroLor.JobData.GGhai(i).Thickness.TekM2.KEI
                        Case 13
                            kind = 2
                            key = GarroLor.JobData.GGhai(i).Thickness.TekM3.KEI
                        Case 14
                            kind = 2
                            key = GarroLor.JobData.GGhai(i).Thickness.TekS1.KEI
                        Case 15
                            kind = 2
                            key = GarroLor.JobData.GGhai(i).Thickness.TekS2.KEI
                        Case 16
                            kind = 2
                            key = GarroLor.JobData.GGhai(i).Thickness.TekH.KEI
                    End Select
                    If key <> "" Then
                        If keys.Contains(key) = False Then
                            ' Correction is passed as the fourth argument here. The beam writer
                            ' passes its direction in that place, and the other writers pass 0.
                            material = GarroLor.JobData.GetMateRebar(nodeRecords(GarroLor.JobData.GGhai(i).SNodeID).Z, fcKind, kind, GarroLor.JobData.GGhai(i).Correction, key)
                            ReDim Preserve keys(keys.Length)
                            keys(keys.Length - 1) = key
                            ReDim Preserve materials(materials.Length)
                            materials(materials.Length - 1) = material
                            ReDim Preserve kinds(kinds.Length)
                            kinds(kinds.Length - 1) = kind
                        End If
                    End If
                Next

                Dim attachName As String = ""
                ' ATT.Flag 1 names a vertical plane and 2 a horizontal plane through HVID. Any
                ' other flag leaves the attach name blank, and 32 spaces are written in its place.
                If GarroLor.JobData.GGhai(i).ATT.Flag = 1 Then
                    attachName = GarroLor.SetDataClass.GetVerticalPlaneXYname(GarroLor.JobData.GGhai(i).ATT.HVID)
                End If
                If GarroLor.JobData.GGhai(i).ATT.Flag = 2 Then
                    attachName = GarroLor.SetDataClass.GetHorizontalPlaneZname(GarroLor.JobData.GGhai(i).ATT.HVID)
                End If

                ' GroupId, start node and end node are written as Int32, followed by the two sets
                ' of grid indices.
                PutInt32(fileNo, GarroLor.JobData.GGhai(i).GroupId, position)
                PutInt32(fileNo, GarroLor.JobData.GGhai(i).SNodeID, position)
                PutInt32(fileNo, GarroLor.JobData.GGhai(i).ENodeID, position)

                PutValue(fileNo, nodeRecords(GarroLor.JobData.GGhai(i).SNodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.GGhai(i).SNodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.GGhai(i).SNodeID).Z, position)

                PutValue(fileNo, nodeRecords(GarroLor.JobData.GGhai(i).ENodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.GGhai(i).ENodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.GGhai(i).ENodeID).Z, position)

                ' Correction is written right after the end node's indices and before the three
                ' 32-byte strings.
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Correction, position)

                PutString(fileNo, 32, GarroLor.JobData.GGhai(i).Fugo, position)
                PutString(fileNo, 32, GarroLor.JobData.GGhai(i).GUID, position)
                ' The attach name takes the third 32-byte field, after Fugo and GUID.
                PutString(fileNo, 32, attachName, position)

                PutValue(fileNo, GarroLor.JobData.GGhai(i).AutoFlagS, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).AutoFlagE, position)
                ' OutIn.S and OutIn.E are 1-byte fields that follow the two AutoFlag values.
                PutString(fileNo, 1, GarroLor.JobData.GGhai(i).OutIn.S, position)
                PutString(fileNo, 1, GarroLor.JobData.GGhai(i).OutIn.E, position)

                PutValue(fileNo, GarroLor.JobData.GGhai(i).RcSlope.S, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).RcSlope.E, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).DeLengRC, position)

                PutValue(fileNo, GarroLor.JobData.GGhai(i).OffsetRC.SX, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).OffsetRC.SY, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).OffsetRC.SZ, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).OffsetRC.EX, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).OffsetRC.EY, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).OffsetRC.EZ, position)

                PutValue(fileNo, GarroLor.JobData.GGhai(i).Cutoff.S, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Cutoff.E, position)

                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.LW, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.DW, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.RW, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.UW, position)

                ' The girder record has six Tek groups, one more (TekH) than the column records.
                ' Each is a 10-byte size, NUM and LENG.
                PutString(fileNo, 10, GarroLor.JobData.GGhai(i).Thickness.TekM1.KEI, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.TekM1.NUM, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.TekM1.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.GGhai(i).Thickness.TekM2.KEI, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.TekM2.NUM, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.TekM2.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.GGhai(i).Thickness.TekM3.KEI, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.TekM3.NUM, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.TekM3.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.GGhai(i).Thickness.TekS1.KEI, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.TekS1.NUM, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.TekS1.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.GGhai(i).Thickness.TekS2.KEI, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.TekS2.NUM, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.TekS2.LENG, position)

                PutString(fileNo, 10, GarroLor.JobData.GGhai(i).Thickness.TekH.KEI, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.TekH.NUM, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Thickness.TekH.LENG, position)

                PutValue(fileNo, GarroLor.JobData.GGhai(i).Kbr.L, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Kbr.D, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Kbr.R, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Kbr.U, position)

                ' Teichaku St and En each write eight values: Flag, KEI, then U1 to U3 and D1 to
                ' D3.
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.St.Flag, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.St.KEI, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.St.U1, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.St.U2, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.St.U3, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.St.D1, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.St.D2, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.St.D3, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.En.Flag, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.En.KEI, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.En.U1, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.En.U2, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.En.U3, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.En.D1, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.En.D2, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Teichaku.En.D3, position)

                ' Each key is followed by its material and its kind, as in the column files.
                PutString(fileNo, 15, concrete, position)
                PutValue(fileNo, keys.Length - 1, position)
                For n As Integer = 1 To keys.Length - 1
                    PutString(fileNo, 10, keys(n), position)
                    PutString(fileNo, 15, materials(n), position)
                    PutValue(fileNo, kinds(n), position)
                Next

                ' SideHold, SUIHEIS, DeLengS, Joint and Sigu follow the materials block, so their
                ' offsets depend on the key count.
                PutString(fileNo, 1, GarroLor.JobData.GGhai(i).SideHold, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).SUIHEIS.S, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).SUIHEIS.E, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).DeLengS, position)

                PutValue(fileNo, GarroLor.JobData.GGhai(i).Joint.SF, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Joint.SL, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Joint.EF, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Joint.EL, position)

                PutValue(fileNo, GarroLor.JobData.GGhai(i).Sigu.S, position)
                PutValue(fileNo, GarroLor.JobData.GGhai(i).Sigu.E, position)

            End If

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes BBBHAI from KOBAhai. staName picks a kind from 12 to 15. A direction flag is derived
    ''' from the member's plan extent, passed to GetMateRebar as its fourth argument and also
    ''' written as a field. Keys are the ten GirderGroupSettings items, without per-entry Tek sizes.
    ''' </summary>
    Friend Sub WriteBbbHaiFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "BBBHAI"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.KOBAhai.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.KOBAhai.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.KOBAhai.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            Dim staName As String = ""
            ' Only Fugo and staName go to the lookup; no level is passed here.
            Dim result As Integer = GarroLor.SetDataClass.SetBBBstaData(GarroLor.JobData.KOBAhai(i).Fugo, staName)
            If result <> 0 Then

                ' FBBSTA gives 12, CFBSTA 13, BBBSTA 14 and CBBSTA 15. Any other value leaves the
                ' kind at 0.
                Dim fcKind As Integer = 0
                Select Case staName
                    Case "FBBSTA"
                        fcKind = 12
                    Case "CFBSTA"
                        fcKind = 13
                    Case "BBBSTA"
                        fcKind = 14
                    Case "CBBSTA"
                        fcKind = 15
                End Select

                Dim direction As Integer = 0
                ' Positions come from GetNode rather than nodeRecords, with the RC start and end
                ' offsets added.
                Dim startNode As GarroLor.FileFormat.KEINODExStructure = GarroLor.SetDataClass.GetNode(GarroLor.JobData.KOBAhai(i).SNodeID)
                Dim endNode As GarroLor.FileFormat.KEINODExStructure = GarroLor.SetDataClass.GetNode(GarroLor.JobData.KOBAhai(i).ENodeID)
                Dim startX As Double = startNode.PosiX + GarroLor.JobData.KOBAhai(i).OffsetRC.SX
                Dim startY As Double = startNode.PosiY + GarroLor.JobData.KOBAhai(i).OffsetRC.SY
                Dim endX As Double = endNode.PosiX + GarroLor.JobData.KOBAhai(i).OffsetRC.EX
                Dim endY As Double = endNode.PosiY + GarroLor.JobData.KOBAhai(i).OffsetRC.EY
                ' direction is 0 when the X extent is at least the Y extent, and 1 otherwise.
                ' Start (0, 0) and end (6000, 500) give 0; end (300, 4000) gives 1; equal extents
                ' give 0.
                If Math.Abs(endX - startX) >= Math.Abs(endY - startY) Then
                    direction = 0
                Else
                    direction = 1
                End If

                ' The concrete uses the start node's grid Z, from nodeRecords rather than GetNode.
                Dim concrete As String = GarroLor.JobData.GetMateFC(nodeRecords(GarroLor.JobData.KOBAhai(i).SNodeID).Z, fcKind)

                Dim keys(0) As String
                Dim materials(0) As String
                Dim kinds(0) As Integer
                For item As Integer = 1 To 10
                    Dim kind As Integer = 0
                    Dim key As String = ""
                    Dim material As String = ""
                    Select Case item
                        Case 1
                            kind = 0
                            key = GarroLor.FileFormat.GirderGroupSettings.LTEK.FKEI
                        Case 2
                            kind = 0
                            key = GarroLor.FileFormat.GirderGroupSettings.LTEK.HKEI
                        Case 3
                            kind = 0
                            key = GarroLor.FileFormat.GirderGroupSettings.CTEK.FKEI
                        Case 4
                            kind = 0
                            key = GarroLor.FileFormat.GirderGroupSettings.CTEK.HKEI
                        Case 5
                            kind = 0
                            key = GarroLor.FileFormat.GirderGroupSettings.RTEK.FKEI
                        Case 6
                            kind = 0
                            key = GarroLor.FileFormat.GirderGroupSettings.RTEK.HKEI
                        Case 7
                            kind = 1
                            key = GarroLor.FileFormat.GirderGroupSettings.LeftStiffener.KEI
                        Case 8
                            kind = 1
                            key = GarroLor.FileFormat.GirderGroupSettings.CSTP.KEI
                        Case 9
                            kind = 1
                            key = GarroLor.FileFormat.GirderGroupSettings.RightStiffener.KEI
                        Case 10
                            kind = 2
                            key = GarroLor.FileFormat.GirderGroupSettings.HARK
                    End Select
                    If key <> "" Then
                        If keys.Contains(key) = False Then
                            ' The same direction is used for every key of this member.
                            material = GarroLor.JobData.GetMateRebar(nodeRecords(GarroLor.JobData.KOBAhai(i).SNodeID).Z, fcKind, kind, direction, key)
                            ReDim Preserve keys(keys.Length)
                            keys(keys.Length - 1) = key
                            ReDim Preserve materials(materials.Length)
                            materials(materials.Length - 1) = material
                            ReDim Preserve kinds(kinds.Length)
                            kinds(kinds.Length - 1) = kind
                        End If
                    End If
                Next

                PutInt32(fileNo, GarroLor.JobData.KOBAhai(i).GID, position)
                PutInt32(fileNo, GarroLor.JobData.KOBAhai(i).SNodeID, position)
                PutInt32(fileNo, GarroLor.JobData.KOBAhai(i).ENodeID, position)

                PutValue(fileNo, nodeRecords(GarroLor.JobData.KOBAhai(i).SNodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.KOBAhai(i).SNodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.KOBAhai(i).SNodeID).Z, position)

                PutValue(fileNo, nodeRecords(GarroLor.JobData.KOBAhai(i).ENodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.KOBAhai(i).ENodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.KOBAhai(i).ENodeID).Z, position)

                ' direction is written after both sets of grid indices and before Fugo.
                PutValue(fileNo, direction, position)

                PutString(fileNo, 32, GarroLor.JobData.KOBAhai(i).Fugo, position)
                PutString(fileNo, 32, GarroLor.JobData.KOBAhai(i).GUID, position)

                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).AutoFlagS, position)
                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).AutoFlagE, position)

                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).OffsetRC.SX, position)
                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).OffsetRC.SY, position)
                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).OffsetRC.SZ, position)
                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).OffsetRC.EX, position)
                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).OffsetRC.EY, position)
                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).OffsetRC.EZ, position)

                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).Angle, position)

                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).Fks.LW, position)
                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).Fks.DW, position)
                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).Fks.RW, position)
                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).Fks.UW, position)

                PutString(fileNo, 15, concrete, position)
                PutValue(fileNo, keys.Length - 1, position)
                For n As Integer = 1 To keys.Length - 1
                    PutString(fileNo, 10, keys(n), position)
                    PutString(fileNo, 15, materials(n), position)
                    PutValue(fileNo, kinds(n), position)
                Next

                ' OsaeS is a 1-byte field. The two Sigu values end the record.
                PutString(fileNo, 1, GarroLor.JobData.KOBAhai(i).OsaeS, position)
                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).Sigu.S, position)
                PutValue(fileNo, GarroLor.JobData.KOBAhai(i).Sigu.E, position)

            End If

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes WWWHAI from WWhai. Lookups use the grid level of the bottom horizontal plane BHID
    ''' through GetZIndex. Keys come from the eleven WebWallSettings items, then from the three
    ''' opening keys of every opening, all in one deduplicated list. The record holds both plane ids
    ''' with their Z indices, a corner list, slit flags, materials and an opening list.
    ''' </summary>
    Friend Sub WriteWwwHaiFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "WWWHAI"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.WWhai.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.WWhai.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.WWhai.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            Dim staName As String = ""
            ' The lookup takes WFugo, not a Fugo field. WWWSTA gives kind 16 and OWWSTA 17, and
            ' any other value leaves 0.
            Dim result As Integer = GarroLor.SetDataClass.SetWWWstaData(GarroLor.JobData.WWhai(i).WFugo, staName)
            If result <> 0 Then

                Dim fcKind As Integer = 0
                Select Case staName
                    Case "WWWSTA"
                        fcKind = 16
                    Case "OWWSTA"
                        fcKind = 17
                End Select

                ' GetZIndex maps the plane's stored Z number to a grid index. No one is subtracted
                ' here.
                Dim concrete As String = GarroLor.JobData.GetMateFC(GetZIndex(GarroLor.JobData.WWhai(i).BHID), fcKind)

                Dim keys(0) As String
                Dim materials(0) As String
                Dim kinds(0) As Integer
                For item As Integer = 1 To 11
                    Dim kind As Integer = 0
                    Dim key As String = ""
                    Dim material As String = ""
                    Select Case item
                        Case 1
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.TOTEK.KEI1
                        Case 2
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.TOTEK.KEI2
                        Case 3
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.BottomOuterPlate.KEI1
                        Case 4
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.BottomOuterPlate.KEI2
                        Case 5
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.TITEK.KEI1
                        Case 6
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.TITEK.KEI2
                        Case 7
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.BottomInnerPlate.KEI1
                        Case 8
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.BottomInnerPlate.KEI2
                        Case 9
                            kind = 1
                            key = GarroLor.FileFormat.WebWallSettings.OpenTTEK.KEI
                        Case 10
                            kind = 1
                            key = GarroLor.FileFormat.WebWallSettings.OpenYTEK.KEI
                        Case 11
                            kind = 1
                            key = GarroLor.FileFormat.WebWallSettings.OpenNTEK.KEI
                    End Select
                    If key <> "" Then
                        If keys.Contains(key) = False Then
                            material = GarroLor.JobData.GetMateRebar(GetZIndex(GarroLor.JobData.WWhai(i).BHID), fcKind, kind, 0, key)
                            ReDim Preserve keys(keys.Length)
                            keys(keys.Length - 1) = key
                            ReDim Preserve materials(materials.Length)
                            materials(materials.Length - 1) = material
                            ReDim Preserve kinds(kinds.Length)
                            kinds(kinds.Length - 1) = kind
                        End If
                    End If
                Next

                ' Opening keys join the same list, so a size already listed by the wall settings
                ' is not listed again. Openings run from index 1 to Open.Length - 1.
                For openNo As Integer = 1 To GarroLor.JobData.WWhai(i).Open.Length - 1
                    For item As Integer = 1 To 3
                        Dim kind As Integer = 0
                        Dim key As String = ""
                        Dim material As String = ""
                        Select Case item
                            Case 1
                                kind = 1
                                key = GarroLor.JobData.WWhai(i).Open(openNo).OpenTTEK.KEI
                            Case 2
                                kind = 1
                                key = GarroLor.JobData.WWhai(i).Open(openNo).OpenYTEK.KEI
                            Case 3
                                kind = 1
                                key = GarroLor.JobData.WWhai(i).Open(openNo).OpenNTEK.KEI
                        End Select
                        If key <> "" Then
                            If keys.Contains(key) = False Then
                                material = GarroLor.JobData.GetMateRebar(GetZIndex(GarroLor.JobData.WWhai(i).BHID), fcKind, kind, 0, key)
                                ReDim Preserve keys(keys.Length)
                                keys(keys.Length - 1) = key
                                ReDim Preserve materials(materials.Length)
                                materials(materials.Length - 1) = material
                                ReDim Preserve kinds(kinds.Length)
                                kinds(kinds.Length - 1) = kind
                            End If
                        End If
                    Next
                Next

                ' The attach name follows the same Flag 1 and Flag 2 rule as the girder file,
                ' reading Attribute instead of ATT.
                Dim attachName As String = ""
                If GarroLor.JobData.WWhai(i).Attribute.Flag = 1 Then
                    attachName = GarroLor.SetDataClass.GetVerticalPlaneXYname(GarroLor.JobData.WWhai(i).Attribute.HVID)
                End If
                If GarroLor.JobData.WWhai(i).Attribute.Flag = 2 Then
                    attachName = GarroLor.SetDataClass.GetHorizontalPlaneZname(GarroLor.JobData.WWhai(i).Attribute.HVID)
                End If

                ' The wall is identified by GroupId and its two planes rather than by node IDs.
                PutInt32(fileNo, GarroLor.JobData.WWhai(i).GroupId, position)

                ' Each plane id is written as Int32 and followed by its grid Z index as a 2-byte
                ' value.
                PutInt32(fileNo, GarroLor.JobData.WWhai(i).BHID, position)

                PutValue(fileNo, GetZIndex(GarroLor.JobData.WWhai(i).BHID), position)

                PutInt32(fileNo, GarroLor.JobData.WWhai(i).THID, position)

                PutValue(fileNo, GetZIndex(GarroLor.JobData.WWhai(i).THID), position)

                PutString(fileNo, 32, GarroLor.JobData.WWhai(i).WFugo, position)
                PutString(fileNo, 32, GarroLor.JobData.WWhai(i).GUID, position)

                ' Corner is written as a 2-byte count, and the loop writes exactly that many
                ' points starting from Point(1), so Point needs at least Corner entries.
                PutValue(fileNo, GarroLor.JobData.WWhai(i).Corner, position)
                For corner As Integer = 1 To GarroLor.JobData.WWhai(i).Corner
                    PutInt32(fileNo, GarroLor.JobData.WWhai(i).Point(corner).NodeID, position)

                    PutValue(fileNo, nodeRecords(GarroLor.JobData.WWhai(i).Point(corner).NodeID).X, position)
                    PutValue(fileNo, nodeRecords(GarroLor.JobData.WWhai(i).Point(corner).NodeID).Y, position)
                    PutValue(fileNo, nodeRecords(GarroLor.JobData.WWhai(i).Point(corner).NodeID).Z, position)

                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Point(corner).Offset.X, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Point(corner).Offset.Y, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Point(corner).Offset.Z, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Point(corner).AutoFlag, position)
                Next

                ' The attach name comes after the corner list here, not right after the names as
                ' in the girder file.
                PutString(fileNo, 32, attachName, position)

                ' Seven slit flags come before the two thickness values.
                PutValue(fileNo, GarroLor.JobData.WWhai(i).Slit.Sflag, position)
                PutValue(fileNo, GarroLor.JobData.WWhai(i).Slit.Eflag, position)
                PutValue(fileNo, GarroLor.JobData.WWhai(i).Slit.Bflag, position)
                PutValue(fileNo, GarroLor.JobData.WWhai(i).Slit.SodeSflag, position)
                PutValue(fileNo, GarroLor.JobData.WWhai(i).Slit.SodeEflag, position)
                PutValue(fileNo, GarroLor.JobData.WWhai(i).Slit.OpenSflag, position)
                PutValue(fileNo, GarroLor.JobData.WWhai(i).Slit.OpenEflag, position)

                PutValue(fileNo, GarroLor.JobData.WWhai(i).Thickness.LW, position)
                PutValue(fileNo, GarroLor.JobData.WWhai(i).Thickness.RW, position)

                PutString(fileNo, 15, concrete, position)
                PutValue(fileNo, keys.Length - 1, position)
                For n As Integer = 1 To keys.Length - 1
                    PutString(fileNo, 10, keys(n), position)
                    PutString(fileNo, 15, materials(n), position)
                    PutValue(fileNo, kinds(n), position)
                Next

                ' The opening count is written as Int32, unlike the 2-byte corner count.
                PutInt32(fileNo, GarroLor.JobData.WWhai(i).Open.Length - 1, position)

                ' Each opening writes its ids, names, type and placement, then three groups of
                ' NUM, a 3-byte KEI and Length.
                For openNo As Integer = 1 To GarroLor.JobData.WWhai(i).Open.Length - 1
                    PutInt32(fileNo, GarroLor.JobData.WWhai(i).Open(openNo).GroupId, position)
                    PutString(fileNo, 32, GarroLor.JobData.WWhai(i).Open(openNo).Fugo, position)
                    PutString(fileNo, 32, GarroLor.JobData.WWhai(i).Open(openNo).GUID, position)
                    PutString(fileNo, 1, GarroLor.JobData.WWhai(i).Open(openNo).Type, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Open(openNo).Category, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Open(openNo).StartX, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Open(openNo).StartY, position)
                    PutString(fileNo, 1, GarroLor.JobData.WWhai(i).Open(openNo).StartXMode, position)
                    PutString(fileNo, 1, GarroLor.JobData.WWhai(i).Open(openNo).StartYMode, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Open(openNo).Width, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Open(openNo).Height, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Open(openNo).OpenTTEK.NUM, position)
                    PutString(fileNo, 3, GarroLor.JobData.WWhai(i).Open(openNo).OpenTTEK.KEI, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Open(openNo).OpenTTEK.Length, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Open(openNo).OpenYTEK.NUM, position)
                    PutString(fileNo, 3, GarroLor.JobData.WWhai(i).Open(openNo).OpenYTEK.KEI, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Open(openNo).OpenYTEK.Length, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Open(openNo).OpenNTEK.NUM, position)
                    PutString(fileNo, 3, GarroLor.JobData.WWhai(i).Open(openNo).OpenNTEK.KEI, position)
                    PutValue(fileNo, GarroLor.JobData.WWhai(i).Open(openNo).OpenNTEK.Length, position)
                Next

            End If

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes XWWHAI from XWhai with the same lookup and key logic as WWWHAI, including
    ''' SetWWWstaData and kinds 16 and 17. The record has no attach name and no slit flags, so after
    ''' the corners it goes straight to the two thickness values.
    ''' </summary>
    Friend Sub WriteXwwHaiFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "XWWHAI"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.XWhai.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.XWhai.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.XWhai.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            Dim staName As String = ""
            ' The XWhai entries are checked through SetWWWstaData, the same table lookup that
            ' WWWHAI uses.
            Dim result As Integer = GarroLor.SetDataClass.SetWWWstaData(GarroLor.JobData.XWhai(i).WFugo, staName)
            If result <> 0 Then

                Dim fcKind As Integer = 0
                Select Case staName
                    Case "WWWSTA"
                        fcKind = 16
                    Case "OWWSTA"
                        fcKind = 17
                End Select

                ' As in WWWHAI, the bottom plane's grid Z selects the concrete and the rebar
                ' materials.
                Dim concrete As String = GarroLor.JobData.GetMateFC(GetZIndex(GarroLor.JobData.XWhai(i).BHID), fcKind)

                Dim keys(0) As String
                Dim materials(0) As String
                Dim kinds(0) As Integer
                For item As Integer = 1 To 11
                    Dim kind As Integer = 0
                    Dim key As String = ""
                    Dim material As String = ""
                    Select Case item
                        Case 1
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.TOTEK.KEI1
                        Case 2
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.TOTEK.KEI2
                        Case 3
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.BottomOuterPlate.KEI1
                        Case 4
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.BottomOuterPlate.KEI2
                        Case 5
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.TITEK.KEI1
                        Case 6
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.TITEK.KEI2
                        Case 7
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.BottomInnerPlate.KEI1
                        Case 8
                            kind = 0
                            key = GarroLor.FileFormat.WebWallSettings.BottomInnerPlate.KEI2
                        Case 9
                            kind = 1
                            key = GarroLor.FileFormat.WebWallSettings.OpenTTEK.KEI
                        Case 10
                            kind = 1
                            key = GarroLor.FileFormat.WebWallSettings.OpenYTEK.KEI
                        Case 11
                            kind = 1
                            key = GarroLor.FileFormat.WebWallSettings.OpenNTEK.KEI
                    End Select
                    If key <> "" Then
                        If keys.Contains(key) = False Then
                            material = GarroLor.JobData.GetMateRebar(GetZIndex(GarroLor.JobData.XWhai(i).BHID), fcKind, kind, 0, key)
                            ReDim Preserve keys(keys.Length)
                            keys(keys.Length - 1) = key
                            ReDim Preserve materials(materials.Length)
                            materials(materials.Length - 1) = material
                            ReDim Preserve kinds(kinds.Length)
                            kinds(kinds.Length - 1) = kind
                        End If
                    End If
                Next

                ' Opening keys are merged into the wall's key list exactly as in WWWHAI.
                For openNo As Integer = 1 To GarroLor.JobData.XWhai(i).Open.Length - 1
                    For item As Integer = 1 To 3
                        Dim kind As Integer = 0
                        Dim key As String = ""
                        Dim material As String = ""
                        Select Case item
                            Case 1
                                kind = 1
                                key = GarroLor.JobData.XWhai(i).Open(openNo).OpenTTEK.KEI
                            Case 2
                                kind = 1
                                key = GarroLor.JobData.XWhai(i).Open(openNo).OpenYTEK.KEI
                            Case 3
                                kind = 1
                                key = GarroLor.JobData.XWhai(i).Open(openNo).OpenNTEK.KEI
                        End Select
                        If key <> "" Then
                            If keys.Contains(key) = False Then
                                material = GarroLor.JobData.GetMateRebar(GetZIndex(GarroLor.JobData.XWhai(i).BHID), fcKind, kind, 0, key)
                                ReDim Preserve keys(keys.Length)
                                keys(keys.Length - 1) = key
                                ReDim Preserve materials(materials.Length)
                                materials(materials.Length - 1) = material
                                ReDim Preserve kinds(kinds.Length)
                                kinds(kinds.Length - 1) = kind
                            End If
                        End If
                    Next
                Next

                ' The id layout matches WWWHAI: GroupId, then BHID and its Z index, then THID and
                ' its Z index.
                PutInt32(fileNo, GarroLor.JobData.XWhai(i).GroupId, position)

                PutInt32(fileNo, GarroLor.JobData.XWhai(i).BHID, position)

                PutValue(fileNo, GetZIndex(GarroLor.JobData.XWhai(i).BHID), position)

                PutInt32(fileNo, GarroLor.JobData.XWhai(i).THID, position)

                PutValue(fileNo, GetZIndex(GarroLor.JobData.XWhai(i).THID), position)

                PutString(fileNo, 32, GarroLor.JobData.XWhai(i).WFugo, position)
                PutString(fileNo, 32, GarroLor.JobData.XWhai(i).GUID, position)

                ' The corner list uses a 2-byte count followed by that many points.
                PutValue(fileNo, GarroLor.JobData.XWhai(i).Corner, position)
                For corner As Integer = 1 To GarroLor.JobData.XWhai(i).Corner
                    PutInt32(fileNo, GarroLor.JobData.XWhai(i).Point(corner).NodeID, position)

                    PutValue(fileNo, nodeRecords(GarroLor.JobData.XWhai(i).Point(corner).NodeID).X, position)
                    PutValue(fileNo, nodeRecords(GarroLor.JobData.XWhai(i).Point(corner).NodeID).Y, position)
                    PutValue(fileNo, nodeRecords(GarroLor.JobData.XWhai(i).Point(corner).NodeID).Z, position)

                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Point(corner).Offset.X, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Point(corner).Offset.Y, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Point(corner).Offset.Z, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Point(corner).AutoFlag, position)
                Next

                ' The thicknesses follow the corners directly, where WWWHAI has the attach name
                ' and slit flags.
                PutValue(fileNo, GarroLor.JobData.XWhai(i).Thickness.LW, position)
                PutValue(fileNo, GarroLor.JobData.XWhai(i).Thickness.RW, position)

                PutString(fileNo, 15, concrete, position)
                PutValue(fileNo, keys.Length - 1, position)
                For n As Integer = 1 To keys.Length - 1
                    PutString(fileNo, 10, keys(n), position)
                    PutString(fileNo, 15, materials(n), position)
                    PutValue(fileNo, kinds(n), position)
                Next

                ' The openings block is identical to the one in WWWHAI.
                PutInt32(fileNo, GarroLor.JobData.XWhai(i).Open.Length - 1, position)

                For openNo As Integer = 1 To GarroLor.JobData.XWhai(i).Open.Length - 1
                    PutInt32(fileNo, GarroLor.JobData.XWhai(i).Open(openNo).GroupId, position)
                    PutString(fileNo, 32, GarroLor.JobData.XWhai(i).Open(openNo).Fugo, position)
                    PutString(fileNo, 32, GarroLor.JobData.XWhai(i).Open(openNo).GUID, position)
                    PutString(fileNo, 1, GarroLor.JobData.XWhai(i).Open(openNo).Type, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Open(openNo).Category, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Open(openNo).StartX, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Open(openNo).StartY, position)
                    PutString(fileNo, 1, GarroLor.JobData.XWhai(i).Open(openNo).StartXMode, position)
                    PutString(fileNo, 1, GarroLor.JobData.XWhai(i).Open(openNo).StartYMode, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Open(openNo).Width, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Open(openNo).Height, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Open(openNo).OpenTTEK.NUM, position)
                    PutString(fileNo, 3, GarroLor.JobData.XWhai(i).Open(openNo).OpenTTEK.KEI, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Open(openNo).OpenTTEK.Length, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Open(openNo).OpenYTEK.NUM, position)
                    PutString(fileNo, 3, GarroLor.JobData.XWhai(i).Open(openNo).OpenYTEK.KEI, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Open(openNo).OpenYTEK.Length, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Open(openNo).OpenNTEK.NUM, position)
                    PutString(fileNo, 3, GarroLor.JobData.XWhai(i).Open(openNo).OpenNTEK.KEI, position)
                    PutValue(fileNo, GarroLor.JobData.XWhai(i).Open(openNo).OpenNTEK.Length, position)
                Next

            End If

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes BRAHAI from BRAThai. There is no concrete or bar material data, only ids, start and
    ''' end grid indices, names, the attach name, offsets and end values. The attach name uses the
    ''' same Flag 1 and Flag 2 rule as the girder file.
    ''' </summary>
    Friend Sub WriteBraHaiFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "BRAHAI"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        ' The header counts every BRAThai element from 1 onward, including entries the lookup
        ' skips.
        PutInt32(fileNo, GarroLor.JobData.BRAThai.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.BRAThai.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.BRAThai.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' A nonzero result from SetBRACstaData admits the entry; there is no level or kind
            ' selection here.
            Dim result As Integer = GarroLor.SetDataClass.SetBRACstaData(GarroLor.JobData.BRAThai(i).Fugo)
            If result <> 0 Then

                ' Attribute.Flag 1 reads a vertical plane name and 2 a horizontal plane name.
                ' Other flags write 32 spaces.
                Dim attachName As String = ""
                If GarroLor.JobData.BRAThai(i).Attribute.Flag = 1 Then
                    attachName = GarroLor.SetDataClass.GetVerticalPlaneXYname(GarroLor.JobData.BRAThai(i).Attribute.HVID)
                End If
                If GarroLor.JobData.BRAThai(i).Attribute.Flag = 2 Then
                    attachName = GarroLor.SetDataClass.GetHorizontalPlaneZname(GarroLor.JobData.BRAThai(i).Attribute.HVID)
                End If

                PutInt32(fileNo, GarroLor.JobData.BRAThai(i).GID, position)
                PutInt32(fileNo, GarroLor.JobData.BRAThai(i).SNodeID, position)
                PutInt32(fileNo, GarroLor.JobData.BRAThai(i).ENodeID, position)

                PutValue(fileNo, nodeRecords(GarroLor.JobData.BRAThai(i).SNodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.BRAThai(i).SNodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.BRAThai(i).SNodeID).Z, position)

                PutValue(fileNo, nodeRecords(GarroLor.JobData.BRAThai(i).ENodeID).X, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.BRAThai(i).ENodeID).Y, position)
                PutValue(fileNo, nodeRecords(GarroLor.JobData.BRAThai(i).ENodeID).Z, position)

                PutString(fileNo, 32, GarroLor.JobData.BRAThai(i).Fugo, position)
                PutString(fileNo, 32, GarroLor.JobData.BRAThai(i).GUID, position)

                ' The attach name sits between GUID and the AutoFlag values.
                PutString(fileNo, 32, attachName, position)

                PutValue(fileNo, GarroLor.JobData.BRAThai(i).AutoFlagS, position)
                PutValue(fileNo, GarroLor.JobData.BRAThai(i).AutoFlagE, position)
                PutValue(fileNo, GarroLor.JobData.BRAThai(i).Offset.SX, position)
                PutValue(fileNo, GarroLor.JobData.BRAThai(i).Offset.SY, position)
                PutValue(fileNo, GarroLor.JobData.BRAThai(i).Offset.SZ, position)
                PutValue(fileNo, GarroLor.JobData.BRAThai(i).Offset.EX, position)
                PutValue(fileNo, GarroLor.JobData.BRAThai(i).Offset.EY, position)
                PutValue(fileNo, GarroLor.JobData.BRAThai(i).Offset.EZ, position)

                PutValue(fileNo, GarroLor.JobData.BRAThai(i).Sigu.S, position)
                PutValue(fileNo, GarroLor.JobData.BRAThai(i).Sigu.E, position)
                PutValue(fileNo, GarroLor.JobData.BRAThai(i).Angle, position)

                ' The two Stretch values close each brace record.
                PutValue(fileNo, GarroLor.JobData.BRAThai(i).Stretch.S, position)
                PutValue(fileNo, GarroLor.JobData.BRAThai(i).Stretch.E, position)

            End If
        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes SSSHAI from SLABhai. Three concrete names are looked up with kinds 18, 19 and 20 at
    ''' the plane's grid Z minus one. The twenty-four key items use kind 18, and no per-key kind is
    ''' written. The record lists corners as the wall files do, then two thicknesses, then the three
    ''' concrete names before the key list.
    ''' </summary>
    Friend Sub WriteSssHaiFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "SSSHAI"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        PutInt32(fileNo, GarroLor.JobData.SLABhai.Length - 1, position)
        For i As Integer = 1 To GarroLor.JobData.SLABhai.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.SLABhai.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' Only Fugo goes to the lookup, and a nonzero result admits the entry.
            Dim result As Integer = GarroLor.SetDataClass.SetSLABstaData(GarroLor.JobData.SLABhai(i).Fugo)
            If result <> 0 Then

                ' All three concrete lookups use the same level, GetZIndex(HID) - 1, and differ
                ' only in kind.
                Dim concrete1 As String = GarroLor.JobData.GetMateFC(GetZIndex(GarroLor.JobData.SLABhai(i).HID) - 1, 18)
                Dim concrete2 As String = GarroLor.JobData.GetMateFC(GetZIndex(GarroLor.JobData.SLABhai(i).HID) - 1, 19)
                Dim concrete3 As String = GarroLor.JobData.GetMateFC(GetZIndex(GarroLor.JobData.SLABhai(i).HID) - 1, 20)

                Dim keys(0) As String
                Dim materials(0) As String
                ' The twenty-four items are twelve groups with two keys each, read from
                ' SlabLayoutSettings after the lookup.
                For item As Integer = 1 To 24
                    Dim key As String = ""
                    Dim material As String = ""
                    Select Case item
                        Case 1
                            key = GarroLor.FileFormat.SlabLayoutSettings.MEUTEK.KEI1
                        Case 2
                            key = GarroLor.FileFormat.SlabLayoutSettings.MEUTEK.KEI2
                        Case 3
                            key = GarroLor.FileFormat.SlabLayoutSettings.MEDTEK.KEI1
                        Case 4
                            key = GarroLor.FileFormat.SlabLayoutSettings.MEDTEK.KEI2
                        Case 5
                            key = GarroLor.FileFormat.SlabLayoutSettings.MCUTEK.KEI1
                        Case 6
                            key = GarroLor.FileFormat.SlabLayoutSettings.MCUTEK.KEI2
                        Case 7
                            key = GarroLor.FileFormat.SlabLayoutSettings.CenterLowerPlate.KEI1
                        Case 8
                            key = GarroLor.FileFormat.SlabLayoutSettings.CenterLowerPlate.KEI2
                        Case 9
                            key = GarroLor.FileFormat.SlabLayoutSettings.MAXUTEK.KEI1
                        Case 10
                            key = GarroLor.FileFormat.SlabLayoutSettings.MAXUTEK.KEI2
                        Case 11
                            key = GarroLor.FileFormat.SlabLayoutSettings.MaxLowerPlate.KEI1
                        Case 12
                            key = GarroLor.FileFormat.SlabLayoutSettings.MaxLowerPlate.KEI2
                        Case 13
                            key = GarroLor.FileFormat.SlabLayoutSettings.SEUTEK.KEI1
                        Case 14
                            key = GarroLor.FileFormat.SlabLayoutSettings.SEUTEK.KEI2
                        Case 15
                            key = GarroLor.FileFormat.SlabLayoutSettings.SEDTEK.KEI1
                        Case 16
                            key = GarroLor.FileFormat.SlabLayoutSettings.SEDTEK.KEI2
                        Case 17
                            key = GarroLor.FileFormat.SlabLayoutSettings.SCUTEK.KEI1
                        Case 18
                            key = GarroLor.FileFormat.SlabLayoutSettings.SCUTEK.KEI2
                        Case 19
                            key = GarroLor.FileFormat.SlabLayoutSettings.SideCenterLowerPlate.KEI1
                        Case 20
                            key = GarroLor.FileFormat.SlabLayoutSettings.SideCenterLowerPlate.KEI2
                        Case 21
                            key = GarroLor.FileFormat.SlabLayoutSettings.SAYUTEK.KEI1
                        Case 22
                            key = GarroLor.FileFormat.SlabLayoutSettings.SAYUTEK.KEI2
                        Case 23
                            key = GarroLor.FileFormat.SlabLayoutSettings.SideAuxLowerPlate.KEI1
                        Case 24
                            key = GarroLor.FileFormat.SlabLayoutSettings.SideAuxLowerPlate.KEI2
                    End Select
                    If key <> "" Then
                        If keys.Contains(key) = False Then
                            ' Every slab key is looked up with kind 18 and 0 for the next two
                            ' arguments, whatever group it comes from.
                            material = GarroLor.JobData.GetMateRebar(GetZIndex(GarroLor.JobData.SLABhai(i).HID) - 1, 18, 0, 0, key)
                            ReDim Preserve keys(keys.Length)
                            keys(keys.Length - 1) = key
                            ReDim Preserve materials(materials.Length)
                            materials(materials.Length - 1) = material
                        End If
                    End If
                Next

                PutInt32(fileNo, GarroLor.JobData.SLABhai(i).GID, position)
                PutInt32(fileNo, GarroLor.JobData.SLABhai(i).HID, position)
                ' This is the Z index of the plane itself, without the one subtracted for the
                ' lookups.
                PutValue(fileNo, GetZIndex(GarroLor.JobData.SLABhai(i).HID), position)

                PutString(fileNo, 32, GarroLor.JobData.SLABhai(i).Fugo, position)
                PutString(fileNo, 32, GarroLor.JobData.SLABhai(i).GUID, position)

                ' ShuFlag comes before the corner count.
                PutValue(fileNo, GarroLor.JobData.SLABhai(i).ShuFlag, position)

                ' Corner is written as a 2-byte count and controls how many points follow.
                PutValue(fileNo, GarroLor.JobData.SLABhai(i).Corner, position)
                For corner As Integer = 1 To GarroLor.JobData.SLABhai(i).Corner

                    PutInt32(fileNo, GarroLor.JobData.SLABhai(i).Point(corner).NodeID, position)

                    PutValue(fileNo, nodeRecords(GarroLor.JobData.SLABhai(i).Point(corner).NodeID).X, position)
                    PutValue(fileNo, nodeRecords(GarroLor.JobData.SLABhai(i).Point(corner).NodeID).Y, position)
                    PutValue(fileNo, nodeRecords(GarroLor.JobData.SLABhai(i).Point(corner).NodeID).Z, position)

                    PutValue(fileNo, GarroLor.JobData.SLABhai(i).Point(corner).Offset.X, position)
                    PutValue(fileNo, GarroLor.JobData.SLABhai(i).Point(corner).Offset.Y, position)
                    PutValue(fileNo, GarroLor.JobData.SLABhai(i).Point(corner).Offset.Z, position)
                    PutValue(fileNo, GarroLor.JobData.SLABhai(i).Point(corner).AutoFlag, position)

                Next

                ' The two thickness values come before the three concrete names.
                PutValue(fileNo, GarroLor.JobData.SLABhai(i).Fks.UW, position)
                PutValue(fileNo, GarroLor.JobData.SLABhai(i).Fks.DW, position)

                ' The three 15-byte concrete names appear in kind order 18, 19, 20.
                PutString(fileNo, 15, concrete1, position)
                PutString(fileNo, 15, concrete2, position)
                PutString(fileNo, 15, concrete3, position)

                ' Each key is followed only by its material, with no kind, as in FFFHAI and
                ' NNNHAI.
                PutValue(fileNo, keys.Length - 1, position)
                For n As Integer = 1 To keys.Length - 1
                    PutString(fileNo, 10, keys(n), position)
                    PutString(fileNo, 15, materials(n), position)
                Next

            End If

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Writes PolyData from PolygonArray. For each polygon it writes header fields, SolidNum solids
    ''' with their points and flags, and a connection list. Unlike the *Hai writers, every element
    ''' is written; no lookup filters them.
    ''' </summary>
    Friend Sub WritePolyDataFile(ByVal folder As String, ByVal index As Integer, ByVal captions() As String, ByVal percents() As Integer)

        Dim fileName As String = folder & "PolyData"
        Dim fileNo As Integer = 0

        percents(index) = 0
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

        fileNo = FreeFile()

        FileOpen(fileNo, fileName, OpenMode.Binary)

        Dim position As Long = 1
        ' The count is Int32, like the other binary headers.
        PutInt32(fileNo, GarroLor.JobData.PolygonArray.Length - 1, position)
        ' Every element from 1 onward is written, so the count and the number of records always
        ' agree here.
        For i As Integer = 1 To GarroLor.JobData.PolygonArray.Length - 1

            percents(index) = CInt((i / (GarroLor.JobData.PolygonArray.Length - 1)) * 100)
            GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

            ' The three values before HaiFile go out through the overloads their types select.
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).LineID, position)
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).SolidNum, position)
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).SakuzuFlag, position)
            ' HaiFile and StaFile are 10-byte names, and HaiRec, Det3DRec and StaRec are Int32.
            PutString(fileNo, 10, GarroLor.JobData.PolygonArray(i).HaiFile, position)
            PutInt32(fileNo, GarroLor.JobData.PolygonArray(i).HaiRec, position)
            PutInt32(fileNo, GarroLor.JobData.PolygonArray(i).Det3DRec, position)
            PutString(fileNo, 10, GarroLor.JobData.PolygonArray(i).StaFile, position)
            PutInt32(fileNo, GarroLor.JobData.PolygonArray(i).StaRec, position)
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).Buzai1, position)
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).Buzai2, position)
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).JointId, position)
            PutString(fileNo, 32, GarroLor.JobData.PolygonArray(i).FgoName, position)
            PutString(fileNo, 32, GarroLor.JobData.PolygonArray(i).GUID, position)

            ' Six start and end coordinates come before ShapeType.
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).SinSx, position)
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).SinSy, position)
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).SinSz, position)
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).SinEx, position)
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).SinEy, position)
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).SinEz, position)

            ' ShapeType is the last header field before the solids.
            PutValue(fileNo, GarroLor.JobData.PolygonArray(i).ShapeType, position)

            ' SolidNum drives the loop, so it cannot exceed the upper bound of Solids.
            For solid As Integer = 1 To GarroLor.JobData.PolygonArray(i).SolidNum

                Dim pointCount As Integer = GarroLor.JobData.PolygonArray(i).Solids(solid).PointNum
                ' A PointNum of -1 stands for four points. Any other value gives that many points,
                ' and 0 gives none.
                If pointCount = -1 Then
                    pointCount = 4
                End If

                ' PointNum is written as stored, so -1 appears in the file while four x, y, z
                ' triples follow it.
                PutValue(fileNo, GarroLor.JobData.PolygonArray(i).Solids(solid).PointNum, position)

                For pt As Integer = 1 To pointCount
                    PutValue(fileNo, GarroLor.JobData.PolygonArray(i).Solids(solid).Points(pt).x, position)
                    PutValue(fileNo, GarroLor.JobData.PolygonArray(i).Solids(solid).Points(pt).y, position)
                    PutValue(fileNo, GarroLor.JobData.PolygonArray(i).Solids(solid).Points(pt).z, position)
                Next

                ' PointFlag and the PointNot flag close each solid.
                PutValue(fileNo, GarroLor.JobData.PolygonArray(i).Solids(solid).PointFlag, position)

                ' PointNot is written as 1 or 0 through the Integer overload, so it takes two
                ' bytes.
                Dim notFlag As Integer = 0
                If GarroLor.JobData.PolygonArray(i).Solids(solid).PointNot = True Then
                    notFlag = 1
                End If
                PutValue(fileNo, notFlag, position)

            Next

            ' UBound returns an Integer, so the connection count goes out as a 2-byte Short. Slot
            ' 0 of Connect is not written.
            PutValue(fileNo, UBound(GarroLor.JobData.PolygonArray(i).Connect), position)
            For connection As Integer = 1 To UBound(GarroLor.JobData.PolygonArray(i).Connect)
                PutValue(fileNo, GarroLor.JobData.PolygonArray(i).Connect(connection).BUI, position)
                PutInt32(fileNo, GarroLor.JobData.PolygonArray(i).Connect(connection).ConnectHaiRec, position)
            Next

        Next

        FileClose(fileNo)

        percents(index) = 100
        GarroLor.BasicTool.GaugeProgress.GaugePercent(percents(index), captions(index))

    End Sub

    ''' <summary>
    ''' Returns the HID of the horizontal plane whose Zno and Syu match a grid z index and kind.
    ''' Index 0 is looked up as Zno -1, and index Nspz + 2 with kind 1 as Zno -2, the same encoding
    ''' that GetZIndex reverses. When no plane matches, MaxHID is incremented and the new value
    ''' returned, so each unmatched call hands out a fresh id. For example, MaxHID 12 with no match
    ''' returns 13 and leaves MaxHID at 13.
    ''' </summary>
    Private Function GetHorizontalId(ByVal index As Integer, ByVal kind As Integer) As Integer

        GetHorizontalId = 0
        ' newId is computed before the search, so it equals the value MaxHID reaches after the
        ' increment at the end.
        Dim newId As Integer = GarroLor.JobData.KeiRecord001Value.MaxHID + 1
        Dim planeNo As Integer = index
        ' Only the two outer indices are remapped. Every other index is matched against Zno as it
        ' stands.
        If planeNo = 0 Then
            planeNo = -1
        ElseIf index = GarroLor.JobData.Nspz + 2 And kind = 1 Then
            planeNo = -2
        End If
        ' Linear search from index 1; the first matching plane wins.
        For n As Integer = 1 To UBound(GarroLor.JobData.HorizontalPlane)
            If GarroLor.JobData.HorizontalPlane(n).Zno = planeNo And GarroLor.JobData.HorizontalPlane(n).Syu = kind Then
                GetHorizontalId = GarroLor.JobData.HorizontalPlane(n).HID
                Exit Function
            End If
        Next
        ' The shared counter changes only on this path, where no plane matched.
        GarroLor.JobData.KeiRecord001Value.MaxHID += 1
        Return newId

    End Function

    ''' <summary>
    ''' Returns the VID of the vertical plane whose Tno and Syu match a grid index and kind, with
    ''' kind 1 for X lines and kind 2 for Y lines. Index 0 maps to -1. The far outer index maps to
    ''' -2 only when it equals Nspx + 2 for kind 1 or Nspy + 2 for kind 2. An unmatched call
    ''' advances MaxVID and returns the new value, just as GetHorizontalId does with MaxHID.
    ''' </summary>
    Private Function GetVerticalId(ByVal index As Integer, ByVal kind As Integer) As Integer

        GetVerticalId = 0
        Dim newId As Integer = GarroLor.JobData.KeiRecord001Value.MaxVID + 1
        Dim planeNo As Integer = index
        ' The kind test in each ElseIf keeps X's outer index from being applied to Y lines and Y's
        ' outer index from being applied to X lines.
        If index = 0 Then
            planeNo = -1
        ElseIf index = GarroLor.JobData.Nspx + 2 And kind = 1 Then
            planeNo = -2
        ElseIf index = GarroLor.JobData.Nspy + 2 And kind = 2 Then
            planeNo = -2
        End If
        For n As Integer = 1 To UBound(GarroLor.JobData.VerticalPlane)
            If GarroLor.JobData.VerticalPlane(n).Tno = planeNo And GarroLor.JobData.VerticalPlane(n).Syu = kind Then
                GetVerticalId = GarroLor.JobData.VerticalPlane(n).VID
                Exit Function
            End If
        Next
        ' As with MaxHID, repeated misses each return a new, higher id.
        GarroLor.JobData.KeiRecord001Value.MaxVID += 1
        Return newId

    End Function

    ''' <summary>
    ''' Each of these overloads writes at position and then advances it by the width in its body.
    ''' The record layouts above depend on those widths staying as they are.
    ''' </summary>
    Private Sub PutValue(ByVal fileNo As Integer, ByVal value As Boolean, ByRef position As Long)

        FilePut(fileNo, value, position)
        position += 2

    End Sub

    Private Sub PutValue(ByVal fileNo As Integer, ByVal value As Short, ByRef position As Long)

        FilePut(fileNo, value, position)
        position += 2

    End Sub

    ''' <summary>
    ''' An Integer is stored as a 2-byte Short. CShort raises an OverflowException outside -32768 to
    ''' 32767, so grid indices, counts and flags passed here have to fit that range. Values that
    ''' need four bytes go through PutInt32 instead.
    ''' </summary>
    Private Sub PutValue(ByVal fileNo As Integer, ByVal value As Integer, ByRef position As Long)

        Dim shortValue As Short = CShort(value)

        FilePut(fileNo, shortValue, position)
        position += 2

    End Sub

    ''' <summary>
    ''' The 4-byte form for ids and record counts. Callers choose it by name because PutValue on an
    ''' Integer would narrow the value to two bytes.
    ''' </summary>
    Private Sub PutInt32(ByVal fileNo As Integer, ByVal value As Integer, ByRef position As Long)

        FilePut(fileNo, value, position)
        position += 4

    End Sub

    Private Sub PutValue(ByVal fileNo As Integer, ByVal value As Long, ByRef position As Long)

        FilePut(fileNo, value, position)
        position += 4

    End Sub

    Private Sub PutValue(ByVal fileNo As Integer, ByVal value As Single, ByRef position As Long)

        FilePut(fileNo, value, position)
        position += 4

    End Sub

    Private Sub PutValue(ByVal fileNo As Integer, ByVal value As Double, ByRef position As Long)

        FilePut(fileNo, value, position)
        position += 8

    End Sub

    ''' <summary>
    ''' PutString uses this overload to write Nothing as single characters, advancing one byte
    ''' position per character.
    ''' </summary>
    Private Sub PutValue(ByVal fileNo As Integer, ByVal value As Char, ByRef position As Long)

        FilePut(fileNo, value, position)
        position += 1

    End Sub

    ''' <summary>
    ''' Writes exactly length bytes so every record keeps its fixed layout. Longer text is cut,
    ''' shorter text is padded with spaces, and Nothing becomes all spaces.
    ''' </summary>
    Private Sub PutString(ByVal fileNo As Integer, ByVal length As Integer, ByVal text As String, ByRef position As Long)

        ' The fixed-length flag True makes FilePut write the characters without the length prefix
        ' a variable-length string gets, which keeps each field at its exact width.
        If text IsNot Nothing Then
            ' Text at least as long as the field is cut. "D13A" in a 3-character field becomes
            ' "D13". Widths are counted in bytes of the system code page, where a double-byte
            ' character takes two.
            If length <= System.Text.Encoding.Default.GetByteCount(text) Then
                ' The cut first takes at most length characters, then drops one character at a
                ' time until the byte count fits. A double-byte character that would cross the
                ' boundary is dropped whole, so a 3-byte field given two double-byte characters
                ' keeps one of them.
                Dim fixedText As String = text.Substring(0, Math.Min(length, text.Length))
                Do While System.Text.Encoding.Default.GetByteCount(fixedText) > length
                    fixedText = fixedText.Substring(0, fixedText.Length - 1)
                Loop
                ' After trimming, the byte count can fall one short of length when a double-byte
                ' character was dropped, and StrDup fills the gap with spaces. Text that already
                ' fits exactly gets no padding.
                fixedText &= StrDup(length - System.Text.Encoding.Default.GetByteCount(fixedText), " ")
                FilePut(fileNo, fixedText, position, True)
            Else
                ' Shorter text gets one space per missing byte, so "D1" in a 3-byte field becomes
                ' "D1" followed by one space.
                Dim fixedText As String = text & StrDup(length - System.Text.Encoding.Default.GetByteCount(text), " ")
                FilePut(fileNo, fixedText, position, True)
            End If
            ' Both branches advance by exactly length, matching the bytes just written.
            position += length
        Else
            ' Nothing becomes length single spaces written one character at a time, and the
            ' position still advances by exactly length.
            Dim blank As String = StrDup(length, " ")
            For n As Integer = 1 To length
                Dim ch As Char = CChar(blank.Substring(n - 1, 1))
                FilePut(fileNo, ch, position)
                position += 1
            Next
        End If

    End Sub

    ''' <summary>
    ''' Converts a horizontal plane's stored Z number to a grid z index. -1 becomes 0 and -2 becomes
    ''' Nspz + 2, the two outer lines, and any other value is returned unchanged. It reverses the
    ''' mapping used in GetHorizontalId.
    ''' </summary>
    Private Function GetZIndex(ByVal hid As Integer) As Integer

        ' The lookup result is trusted as is; only the two outer codes are translated.
        Dim zIndex As Integer = GarroLor.SetDataClass.GetHorizontalPlaneZ(hid)
        If zIndex = -1 Then
            zIndex = 0
        End If
        If zIndex = -2 Then
            zIndex = GarroLor.JobData.Nspz + 2
        End If
        Return zIndex

    End Function

End Module
End Namespace
