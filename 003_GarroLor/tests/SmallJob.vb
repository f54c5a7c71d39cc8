Imports GarroLor
Imports GarroLor.FileFormat

''' <summary>
''' A small job database written through GarroLor's own Database code: one bay, X axes X1/X2 at
''' 0 and 6000, Y axes Y1/Y2 at 0 and 5000, levels 1FL/2FL at 0 and 3500 (nodes 1–4 on 1FL, 5–8
''' on 2FL, in the order (X1,Y1) (X2,Y1) (X2,Y2) (X1,Y2)). The sections are those the program
''' writes for a new job (DefaultDataSet.SetNewJobDefaultSTA: column C0 1000 x 1000, girder FG0
''' 350 wide, 700 deep). Four columns C0 (GID 1–4) stand from 1FL to 2FL on each node, four
''' girders FG0 (GID 5–8) run round 2FL: 5–6, 6–7, 7–8, 8–5; girderFugo gives them another section
''' (whose definition the caller writes). BasicTool.JobFile is left naming the file,
''' as the new-job defaults and MakePolygon write to it.
''' </summary>
Public Module SmallJob
    Public Sub Write(path As String, Optional girderFugo As String = "FG0")
        If IO.File.Exists(path) Then IO.File.Delete(path)
        BasicTool.JobFile = path
        Dim db As New Database(path, "")

        db.WriteKEI001(New KEI001xStructure With {.Title = "SmallJob", .Xspan = 1, .Yspan = 1, .Zkai2 = 1})
        Dim spans As New KEI002xStructure(1, 1, 1)
        spans.Xspan(1) = 6000 : spans.Yspan(1) = 5000 : spans.Zspan(1) = 3500
        db.WriteKEI002(spans)
        Dim names As New DWTNAMExStructure(2, 2, 2)
        names.Xname = {"", "X1", "X2"} : names.Yname = {"", "Y1", "Y2"} : names.Zname = {"", "1FL", "2FL"}
        db.WriteDWTNAME(names)

        ' Planes: VID 1/2 = X1/X2, VID 3/4 = Y1/Y2, HID 1/2 = 1FL/2FL.
        db.WriteVerticalPlane({Nothing,
            New VerticalPlanexStructure With {.VID = 1, .Syu = 1, .Tno = 1, .Tname = "X1"},
            New VerticalPlanexStructure With {.VID = 2, .Syu = 1, .Tno = 2, .Tname = "X2"},
            New VerticalPlanexStructure With {.VID = 3, .Syu = 2, .Tno = 1, .Tname = "Y1"},
            New VerticalPlanexStructure With {.VID = 4, .Syu = 2, .Tno = 2, .Tname = "Y2"}})
        db.WriteHorizontalPlane({Nothing,
            New HorizontalPlanexStructure With {.HID = 1, .Zno = 1, .Zname = "1FL"},
            New HorizontalPlanexStructure With {.HID = 2, .Zno = 2, .Zname = "2FL"}})
        Dim corner(,) As Integer = {{1, 3}, {2, 3}, {2, 4}, {1, 4}}
        Dim nodes(8) As KEINODExStructure
        For n As Integer = 1 To 8
            Dim c As Integer = (n - 1) Mod 4, lv As Integer = (n - 1) \ 4 + 1
            nodes(n) = New KEINODExStructure With {.ID = n,
                .VerticalLinkId1 = corner(c, 0), .VerticalLinkId2 = corner(c, 1), .HorizontalLinkId = lv,
                .PosiX = 6000 * (corner(c, 0) - 1), .PosiY = 5000 * (corner(c, 1) - 3), .PosiZ = 3500 * (lv - 1)}
        Next
        db.WriteKEINODE(nodes)

        DefaultDataSet.SetNewJobDefaultSTA(1)

        Dim cols(4) As CCCHAIxStructure
        Dim girders(4) As GGGHAIxStructure
        For n As Integer = 1 To 4
            cols(n) = New CCCHAIxStructure With {.GroupId = n, .BNodeID = n, .TNodeID = n + 4, .Fugo = "C0"}
            girders(n) = New GGGHAIxStructure With {.GroupId = n + 4, .SNodeID = n + 4, .ENodeID = n Mod 4 + 5, .Fugo = girderFugo}
        Next
        db.WriteCCCHAI(cols)
        db.WriteGGGHAI(girders)
    End Sub
End Module
