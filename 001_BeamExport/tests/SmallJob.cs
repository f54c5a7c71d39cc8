using System.IO;
using GarroLor;
using static GarroLor.FileFormat;

namespace BeamExport.Tests {
    /// <summary>
    /// A small job written through GarroLor's Database code: one bay, axes X1/X2 at 0 and 6000,
    /// Y1/Y2 at 0 and 5000, floors 1FL/2FL at 0 and 3500; the sections a new job gets
    /// (DefaultDataSet.SetNewJobDefaultSTA); four columns C0 from 1FL to 2FL and four girders
    /// FG0 round 1FL, each with its own GUID.
    /// </summary>
    static class SmallJob {
        internal static void Write(string path) {
            if (File.Exists(path)) File.Delete(path);
            BasicTool.JobFile = path;
            var db = new Database(path, "");
            db.WriteKEI001(new KEI001xStructure { Title = "SmallJob", Xspan = 1, Yspan = 1, Zkai2 = 1 });
            var spans = new KEI002xStructure(1, 1, 1);
            spans.Xspan[1] = 6000; spans.Yspan[1] = 5000; spans.Zspan[1] = 3500;
            db.WriteKEI002(spans);
            db.WriteDWTNAME(new DWTNAMExStructure(2, 2, 2) {
                Xname = new[] { "", "X1", "X2" }, Yname = new[] { "", "Y1", "Y2" }, Zname = new[] { "", "1FL", "2FL" } });
            // Planes: VID 1/2 = X1/X2, VID 3/4 = Y1/Y2, HID 1/2 = 1FL/2FL.
            db.WriteVerticalPlane(new[] { null,
                new VerticalPlanexStructure { VID = 1, Syu = 1, Tno = 1, Tname = "X1" },
                new VerticalPlanexStructure { VID = 2, Syu = 1, Tno = 2, Tname = "X2" },
                new VerticalPlanexStructure { VID = 3, Syu = 2, Tno = 1, Tname = "Y1" },
                new VerticalPlanexStructure { VID = 4, Syu = 2, Tno = 2, Tname = "Y2" } });
            db.WriteHorizontalPlane(new[] { null,
                new HorizontalPlanexStructure { HID = 1, Zno = 1, Zname = "1FL" },
                new HorizontalPlanexStructure { HID = 2, Zno = 2, Zname = "2FL" } });
            int[,] corner = { { 1, 3 }, { 2, 3 }, { 2, 4 }, { 1, 4 } };
            var nodes = new KEINODExStructure[9];
            for (int n = 1; n <= 8; n++) {
                int c = (n - 1) % 4, lv = (n - 1) / 4 + 1;
                nodes[n] = new KEINODExStructure { ID = n, VerticalLinkId1 = corner[c, 0], VerticalLinkId2 = corner[c, 1], HorizontalLinkId = lv,
                    PosiX = 6000 * (corner[c, 0] - 1), PosiY = 5000 * (corner[c, 1] - 3), PosiZ = 3500 * (lv - 1) };
            }
            db.WriteKEINODE(nodes);
            DefaultDataSet.SetNewJobDefaultSTA(1);
            var cols = new CCCHAIxStructure[5];
            var girders = new GGGHAIxStructure[5];
            for (int n = 1; n <= 4; n++) {
                cols[n] = new CCCHAIxStructure { GroupId = n, BNodeID = n, TNodeID = n + 4, Fugo = "C0", GUID = "C" + n };
                girders[n] = new GGGHAIxStructure { GroupId = n + 4, SNodeID = n, ENodeID = n % 4 + 1, Fugo = "FG0", GUID = "G" + n };
            }
            db.WriteCCCHAI(cols);
            db.WriteGGGHAI(girders);
        }
    }
}
