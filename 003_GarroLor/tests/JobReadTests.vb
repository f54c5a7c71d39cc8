Imports GarroLor
Imports GarroLor.FileFormat

Public Class JobReadTests
    ' SmallJob with concrete strengths stored per floor (MATEZS, floors 0 and 1, all 20 grades) and
    ' no base set: ReadAllJobData takes each floor's strengths as stored.
    <Fact>
    Public Sub PerFloorConcreteWithoutBaseSet()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "SmallJobMatezs.sirDB")
        SmallJob.Write(path)
        Dim floors() As MATESTDxStructure = {New MATESTDxStructure, New MATESTDxStructure}
        floors(0).Grade01.Fc = 30
        floors(1).Grade01.Fc = 36
        Assert.Equal(0, New Database(path, "").WriteMATEZS(floors))
        Assert.True(JobData.ReadAllJobData(path, "", 0, -1))
        Assert.Equal({30.0, 36.0}, JobData.MateFcZs.Select(Function(f) f.Grade01.Fc))
    End Sub

    ' Rows are written in member order: 基礎 (comment 基礎), then 基礎柱 with a NULL comment, which
    ' reads back empty, not as the row before's comment.
    <Fact>
    Public Sub DefKeyRowWithNullComment()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "SmallJobDefKey.sirDB")
        SmallJob.Write(path)
        Dim keys As New DEFKEYxStructure
        keys.FoundationColumn.Comment = Nothing
        Assert.Equal(0, New Database(path, "").WriteDEFKEY(keys))
        Assert.True(JobData.ReadAllJobData(path, "", 0, -1))
        Assert.Equal("", JobData.DefKeyFugo.FoundationColumn.Comment)
    End Sub

    ' Reference view 1 is saved with no frame refs and no layers (no child rows), view 2 with one
    ' of each: both views of each kind read back with their lists.
    <Fact>
    Public Sub RefViewsWithEmptyLists()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "SmallJobRefViews.sirDB")
        SmallJob.Write(path)
        Dim views() As REFVIEWxStructure = {Nothing, New REFVIEWxStructure,
            New REFVIEWxStructure With {.ViewRefID = {0, 7}, .ViewLayer = {"", "L1"}}}
        Assert.Equal(0, New Database(path, "").WriteRefViewJikuEdit(views))
        Assert.Equal(0, New Database(path, "").WriteRefViewArrange(views))
        Assert.True(JobData.ReadAllJobData(path, "", 0, -1))
        For Each read In {JobData.RefViewJikuEdit, JobData.RefViewArrange}
            Assert.Equal({0, 7}, read(2).ViewRefID)
            Assert.Equal({"L1"}, read(2).ViewLayer.Skip(1))
        Next
    End Sub

    ' ReadAllJobData stores the default wall rebar tables (RolL) in a job that has none; writing
    ' them again replaces them.
    <Fact>
    Public Sub RolLTablesRewritten()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "SmallJobRolL.sirDB")
        SmallJob.Write(path)
        Assert.True(JobData.ReadAllJobData(path, "", 0, -1))
        Assert.Equal(0, New Database(path, "").WriteRolLCtrl(DefaultDataSet.SetDefaultRolL(), False))
    End Sub

    ' The column list, the SRC section list and the drawing settings are each saved twice: the
    ' second save replaces the first. SRC (SBB) and RC (SCB) sections share one table, so saving
    ' one kind again keeps the other's rows.
    <Fact>
    Public Sub TablesSavedAgainReplaceTheirRows()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "SmallJobSaveAgain.sirDB")
        SmallJob.Write(path)
        Dim columns() As CCCSTAxStructure = {Nothing, New CCCSTAxStructure With {.Fugo = "C1"}}
        Dim settings() As ScadSakuzuCtrlxStructure = {Nothing, New ScadSakuzuCtrlxStructure With {.St3Title = "S1"}}
        Dim sections() As SBBSGSTAxStructure = {Nothing,
            New SBBSGSTAxStructure With {.Fugo = "B1", .KIND = "SBB", .Shape = New SBBSGSTAxStructure.SBBSGSTAxSHAPE},
            New SBBSGSTAxStructure With {.Fugo = "B2", .KIND = "SCB", .Shape = New SBBSGSTAxStructure.SBBSGSTAxSHAPE}}
        For pass As Integer = 1 To 2
            Assert.Equal(0, New Database(path, "").WriteCCCSTA(columns))
            Assert.Equal(0, New Database(path, "").WriteScadSakuzuCtrl(settings))
            Assert.Equal(0, New Database(path, "").WriteSBBSGSTA(pass, sections))
        Next
        sections(1).Fugo = "B3"
        Assert.Equal(0, New Database(path, "").WriteSBBSGSTA(1, sections))
        Dim read() As SBBSGSTAxStructure = Nothing
        Assert.Equal(0, New Database(path, "").ReadSBBSGSTA(0, read))
        Assert.Equal({"B2", "B3"}, read.Skip(1).Select(Function(r) r.Fugo).OrderBy(Function(f) f))
    End Sub

    ' A job saved before the joint symbols, the slab's cantilever edge numbers and the 3D rebar
    ' view lacks those columns. Saving it twice adds them, and each table holds only the second
    ' save (one slab with its two corner points).
    <Fact>
    Public Sub OldTablesGainTheirNewColumns()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "SmallJobOldTables.sirDB")
        SmallJob.Write(path)
        Dim db As New Database(path, "")
        db.WriteCJJPLAN(Nothing) : db.WriteGJJPLAN(Nothing) : db.WriteSLBTHAI(Nothing) : db.WriteEDIT3D(Nothing)
        db.Open()
        For Each drop In {"CJJPLAN DROP ActiveFlag", "CJJPLAN DROP JCFugo", "GJJPLAN DROP JGFugo",
                          "SLBTHAI DROP CantiEdgeNo_Base1", "EDIT3D DROP RebarFlag"}
            GetType(Database).GetMethod("ExecuteCommand", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(db, {"ALTER TABLE " & drop})
        Next
        db.Close()
        Dim slab As New SLBTHAIxStructure(2) With {.GID = 1}
        slab.CantiEdgeNo.Base1 = 2
        For pass As Integer = 1 To 2
            Assert.Equal(0, db.WriteCJJPLAN({Nothing, New CJJPLANxStructure With {.ActiveFlag = 1, .JCFugo = "J1"}}))
            Assert.Equal(0, db.WriteGJJPLAN({Nothing, New GJJPLANxStructure With {.MemberName = "G1"}}))
            Assert.Equal(0, db.WriteSLBTHAI({Nothing, slab}))
            Assert.Equal(0, db.WriteEDIT3D(New EDIT3DxStructure With {.RebarFlag = 1}))
        Next
        Dim joints() As CJJPLANxStructure = Nothing, girderJoints() As GJJPLANxStructure = Nothing
        Dim slabs() As SLBTHAIxStructure = Nothing, view As EDIT3DxStructure = Nothing
        Assert.Equal(0, db.ReadCJJPLAN(joints))
        Assert.Equal(0, db.ReadGJJPLAN(girderJoints))
        Assert.Equal(0, db.ReadSLBTHAI(slabs))
        Assert.Equal(0, db.ReadEDIT3D(view))
        Assert.Equal({"1 J1"}, joints.Skip(1).Select(Function(j) j.ActiveFlag & " " & j.JCFugo))
        Assert.Equal({"G1"}, girderJoints.Skip(1).Select(Function(j) j.MemberName))
        Assert.Equal({"2 2"}, slabs.Skip(1).Select(Function(s) s.CantiEdgeNo.Base1 & " " & UBound(s.Point)))
        Assert.Equal(1, view.RebarFlag)
    End Sub

    ' Rebar table 1 lists D10 twice, so its second row breaks the table's key, and table 2 saves
    ' after it: the save, to the job or to the system tables, still reports table 1's failure.
    <Fact>
    Public Sub RebarTableFailureKept()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "SmallJobMateTk.sirDB")
        SmallJob.Write(path)
        Dim tables() As MateTkCtrlxStructure = {Nothing,
            New MateTkCtrlxStructure With {.MateTKStd = {Nothing, New MATETKSTDxStructure, New MATETKSTDxStructure}},
            New MateTkCtrlxStructure With {.MateTKStd = {Nothing, New MATETKSTDxStructure}}}
        Assert.Equal(19, New Database(path, "").WriteMateTkAll(tables))
        Dim system As String = IO.Path.Combine(IO.Path.GetTempPath(), "MateTk.sirSys")
        If IO.File.Exists(system) Then IO.File.Delete(system)
        Assert.Equal(19, New Database(system, "").WriteTblMateTkAll(tables))
    End Sub

    ' A job with no foundation tag tables reads the default set, where each member's tag holds
    ' its own settings (kind, T1, tag style).
    <Fact>
    Public Sub DefaultFoundationTags()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "SmallJobTags.sirDB")
        SmallJob.Write(path)
        Dim tags() As EstSekoTagCtrlxStructure = Nothing
        Call New Database(path, "").ReadEstSekoTagAll(tags)
        Assert.Equal({"1 5 1", "4 5 1", "6 13 0"}, {tags(1).TagKiso, tags(1).TagSlab, tags(1).TagKaiko}.Select(Function(t) t.Kind & " " & t.T1 & " " & t.TagStyle))
    End Sub
End Class
