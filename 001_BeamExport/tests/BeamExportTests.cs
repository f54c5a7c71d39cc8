using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DiffCommon;
using DiffReport;
using DiffTool;
using GarroLor;
using Xunit;

namespace BeamExport.Tests {
    /// <summary>
    /// BeamExport's jobs as Main joins them. Choosing the job file stops at hidden texts (the file
    /// dialog's filter, the name of the job's copy in TempPath), so the dialog and comparison tests
    /// read the small job with GarroLor's JobData.ReadAllJobData, as the import does after its
    /// copy, and go on from there through the program's own steps.
    /// </summary>
    public class BeamExportTests {
        static string NewFolder() {
            var dir = Path.Combine(Path.GetTempPath(), "be" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        /// <summary>Starts this assembly as BeamExport.exe is started (see Child) and returns what it prints.</summary>
        static string RunChild(string argument) {
            var dir = NewFolder();
            Directory.CreateDirectory(Path.Combine(dir, "tmp"));
            var info = new ProcessStartInfo("mono", "\"" + Assembly.GetExecutingAssembly().Location + "\" '" + argument + "'") {
                UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, WorkingDirectory = dir };
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var p = Process.Start(info)) {
                var errors = p.StandardError.ReadToEndAsync();
                // Mono's WinForms may warn on stderr that X took no locale modifiers; that is no output of the program.
                var output = p.StandardOutput.ReadToEnd() + errors.Result.Replace("Could not set X locale modifiers\n", "");
                if (!p.WaitForExit(60000)) p.Kill();
                Assert.Equal(0, p.ExitCode);
                return output;
            }
        }

        [Fact]
        public void WrongArgument_EndsWithoutWindow() {
            Assert.Equal("", RunChild("a/50"));
            Assert.Equal("", RunChild("a/x/tmp\\"));
        }

        [Fact]
        public void GoodArgument_OpensFrmConfInitial() {
            Assert.Equal("FrmConfInitial", RunChild("a/50/tmp\\").Trim());
        }

        /// <summary>
        /// FrmConfInitial opened on TempPath (its load reads the CAD-side export there), then the
        /// small job read and the dialog filled from it as SaveAndValidate does.
        /// </summary>
        static FrmConfInitial OpenDialogOnSmallJob(out string job) {
            var dir = NewFolder();
            job = Path.Combine(dir, "job.sirDB");
            SmallJob.Write(job);
            TempFolder.TempPath = dir + Path.DirectorySeparatorChar;
            var f = new FrmConfInitial();
            f.Show();
            f.PathTextBox.Text = job;
            BasicTool.JobFile = job;
            Assert.True(JobData.ReadAllJobData(job, "", 0, -1));
            typeof(ConfigDialogHelper).GetMethod("PopulateControls", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { f });
            return f;
        }

        [Fact]
        public void SelectAllAndNone_TickOnlyTheMemberTypesTheJobHas() {
            var f = OpenDialogOnSmallJob(out _);
            var boxes = new[] { f.OptionTopLeftCheck, f.OptionTopCenterCheck, f.OptionCenterLeftCheck, f.OptionMiddleLeftCheck,
                f.OptionMiddleCenterCheck, f.OptionBottomLeftCheck, f.OptionMiddleRightCheck, f.OptionBottomRightCheck };
            // The job has columns and girders; it has no studs or braces.
            Assert.True(f.OptionTopLeftCheck.Enabled && f.OptionCenterLeftCheck.Enabled);
            Assert.False(f.OptionTopCenterCheck.Enabled || f.OptionBottomLeftCheck.Enabled);
            Assert.Equal(2, f.LeftComboTop.Items.Count);
            f.DisableButton.PerformClick();
            Assert.DoesNotContain(boxes, b => b.Checked);
            f.EnableButton.PerformClick();
            Assert.Equal(boxes.Select(b => b.Enabled), boxes.Select(b => b.Checked));
            f.Close();
        }

        [Fact]
        public void Comparison_ShowsTheJobsMembersAsAddedInFrmDiffConfirm() {
            var f = OpenDialogOnSmallJob(out var job);
            ConfigDialogHelper.ReadDialogSettings(f);
            // The job's polygons through GarroLor, as ImportJobWithDefaults makes them after its copy.
            Poly3D.PolyNodeClass[] nodes = null;
            Poly3D.MakePolygon(null, job, true, null, ref nodes);
            // The CAD-side export holds no storeys here: its file names are hidden, so nothing was read.
            DataRegistry.levelAttributes = new Dictionary<int, DiffTool.Data.AttributeStruct>();
            Assert.True(ConfigDialogHelper.SyncAttributeLists(f));
            Assert.Equal(new List<(string, double)> { ("X1", 0), ("X2", 6000) }, DiffBuilder.CurrentGrid.XGrids);
            Assert.Equal(new List<(string, double)> { ("1FL", 0), ("2FL", 3500) }, DiffBuilder.CurrentGrid.Floors);
            Assert.True(BeamParamBuilder.RunExport());
            using (var frm = new FrmDiffConfirm()) {
                frm.Show();
                var sheet = frm.detailSheet;
                var rows = Enumerable.Range(0, sheet.RowCount).Select(r => sheet.Cells[r, 1].Text + " " + sheet.Cells[r, 3].Text + " " + sheet.Rows[r].Visible);
                // The girders are RC beams, which keep no parameters, so their rows are hidden.
                Assert.Equal(Enumerable.Repeat("1FLC0 追加 True", 4).Concat(Enumerable.Repeat("1FLFG0 追加 False", 4)), rows);
                Assert.NotEmpty(frm.checkTree.Nodes);
                Assert.NotEmpty(frm.categoryTree.Nodes);
                ((Button)frm.Controls.Find("採用", true)[0]).PerformClick();
                Assert.Equal(DialogResult.OK, frm.DialogResult);
            }
            f.Close();
        }

        [Fact]
        public void Range_ColumnByItsFloor_GirderByTheFloorBelowUnlessSameLevel() {
            DiffContext.CurrentParams = new DiffContext.DiffParameters { XRange = (1, 2), YRange = (1, 2), ZRange = (1, 1) };
            List<DiffBuilder.MemberEnd> Ends(int floor) => new List<DiffBuilder.MemberEnd> {
                new DiffBuilder.MemberEnd { AxisIndices = (1, 1, floor) }, new DiffBuilder.MemberEnd { AxisIndices = (2, 1, floor) } };
            Assert.True(BeamParamBuilder.IsWithinMember(EnumBuzaiType.柱, Ends(1)));
            Assert.False(BeamParamBuilder.IsWithinMember(EnumBuzaiType.柱, Ends(2)));
            Assert.True(BeamParamBuilder.IsWithinMember(EnumBuzaiType.梁, Ends(2)));
            Assert.False(BeamParamBuilder.IsWithinMember(EnumBuzaiType.梁, Ends(1)));
            DiffContext.CurrentParams.IncludeSameLevel = true;
            Assert.True(BeamParamBuilder.IsWithinMember(EnumBuzaiType.梁, Ends(1)));
            DiffContext.CurrentParams.XRange = (2, 2);
            Assert.False(BeamParamBuilder.IsWithinMember(EnumBuzaiType.柱, Ends(1)));
            DiffContext.CurrentParams.IsAllRange = true;
            Assert.True(BeamParamBuilder.IsWithinMember(EnumBuzaiType.柱, Ends(5)));
        }

        [Fact]
        public void CadMemberLeftOver_CountsInsideTheRangeBoxWithin100() {
            DiffBuilder.CurrentGrid = new DiffBuilder.GridSet {
                XGrids = { ("X1", 0), ("X2", 6000) }, YGrids = { ("Y1", 0), ("Y2", 5000) }, Floors = { ("1FL", 0), ("2FL", 3500) } };
            DiffContext.CurrentParams = new DiffContext.DiffParameters { XRange = (1, 2), YRange = (1, 2), ZRange = (1, 2) };
            Assert.True(BeamParamBuilder.AllPointsInBounds(new List<Vector3> { new Vector3(-99.9, 0, 0), new Vector3(6099.9, 5000, 3500) }));
            Assert.False(BeamParamBuilder.AllPointsInBounds(new List<Vector3> { new Vector3(0, 0, 0), new Vector3(6100, 0, 0) }));
            DiffContext.CurrentParams.XRange = (1, 1);
            Assert.False(BeamParamBuilder.AllPointsInBounds(new List<Vector3> { new Vector3(3000, 0, 0) }));
        }
        [Fact]
        public void CadExportProfileRows_CountPointsAndHaunchCopiesKeepTheSourceName() {
            DataRegistry.wallAttributes = new Dictionary<int, Data.AttributeStruct>();
            DataRegistry.profileInfos = new Dictionary<int, ProfileInfo>();
            // A row of five fields has no coordinate count and is passed over.
            ProfileLoader.ParseAttributeLine("8,R2,0,0,0", default(Data.AttributeStruct));
            // The count is of points: two points, then the four core and four non-core values.
            ProfileLoader.ParseAttributeLine("7,R1,0,0,0,2,1,2,3,4,10,20,30,40,50,60,70,80", default(Data.AttributeStruct));
            var row = DataRegistry.wallAttributes.Single();
            Assert.Equal(7, row.Key);
            Assert.Equal(new[] { 1000.0, 3000.0 }, row.Value.coordsX);
            Assert.Equal(new[] { 2000.0, 4000.0 }, row.Value.coordsY);
            Assert.Equal((10.0, 40.0), (row.Value.coordsIsCore.maxX, row.Value.coordsIsCore.minY));
            Assert.Equal((50.0, 80.0), (row.Value.coordsIsNotCore.maxX, row.Value.coordsIsNotCore.minY));
            // A haunched beam's middle and end profiles are resized copies of the registered one.
            var start = new ProfileInfo("H1");
            start.Duplicate(100, 200);
            start.Duplicate(150, 300);
            Assert.Equal("H1", start.Name);
        }
    }

    static class Child {
        /// <summary>
        /// Started by the tests as "BeamExport.Tests.exe &lt;BeamExport's argument&gt;": runs BeamExport.exe's
        /// Main under that command line, prints the type of each window it opens and closes it.
        /// </summary>
        [STAThread]
        static void Main() {
            var seen = new List<Form>();
            Application.Idle += (s, e) => {
                foreach (Form f in Application.OpenForms) {
                    if (f.Visible && !seen.Contains(f)) {
                        seen.Add(f);
                        Console.WriteLine(f.GetType().Name);
                        f.BeginInvoke(new MethodInvoker(f.Close));
                        break;
                    }
                }
            };
            typeof(TempFolder).Assembly.EntryPoint.Invoke(null, null);
        }
    }
}
