/*
 * Projects model members, each a list of 3D points, onto a PictureBox through an orthographic
 * camera set by rotation and elevation angles, and handles picking, wheel zoom, middle-button pan,
 * Ctrl+left rotation and two tree views. Each paint runs RenderViewCore: ComputeViewMatrices aims
 * the camera at the centre of the selected members, FitBoundsToView refits the picture only while
 * ViewState.NeedsRedraw is set, and then the axis glyph, label and members are drawn. Mouse
 * handlers edit ViewState, ViewBounds and DragState and clear NeedsRedraw before invalidating, so
 * the next paint keeps their bounds. Tree handlers set ViewAxis, SelectedName and
 * Element.IsChecked, which drawing and hit testing read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DiffCommon;
using BeamExport;

namespace DiffReport
{
    /// <summary>
    /// Every member is static. Per-picture state lives in the nested ViewState, ViewBounds and
    /// DragState objects that the event handlers receive as arguments.
    /// </summary>
    internal class ModelViewer
    {
        /// <summary>
        /// Selects what a view shows. 全体 shows every member; X and Y show members whose FramesX or
        /// FramesY list contains ViewState.SelectedName; Z shows members whose FloorName equals it.
        /// GetViewAngle and GetViewTilt also map each value to a preset camera.
        /// </summary>
        internal enum DrawEnum
        {
            全体 = -1,
            X = 1,
            Y = 2,
            Z = 3
        }
        /// <summary>
        /// Camera and filter state for one picture box. It is read by RenderViewCore and written by
        /// the mouse and tree handlers.
        /// </summary>
        internal class ViewState
        {
            /// <summary>
            /// Together with SelectedName, this is passed to MatchesViewFilter and IsVisibleInView
            /// to choose the members that are centred, drawn and hit-tested.
            /// </summary>
            internal ModelViewer.DrawEnum ViewAxis;
            internal string SelectedName;
            /// <summary>
            /// When true, the next RenderViewCore call refits ViewBounds to the model. Pan, zoom
            /// and rotate handlers set it to false so their changes survive the repaint. Resize and
            /// reset set it to true.
            /// </summary>
            internal bool NeedsRedraw;
            /// <summary>
            /// OnMouseMovePan keeps this within 0 to 360 degrees. ElevationDegrees is an int kept
            /// within -360 to 360, and ComputeViewMatrices folds it further.
            /// </summary>
            internal double RotationDegrees;
            internal int ElevationDegrees;
            /// <summary>
            /// Snapshots taken at mouse-down and after each applied rotate step. A drag repaints
            /// only once the angles have moved at least 1 degree from these.
            /// </summary>
            internal double LastRotation;
            internal int LastElevation;
            /// <summary>
            /// RenderView stores the paint Graphics here so that RenderViewCore can draw on it when
            /// it is given no explicit Graphics.
            /// </summary>
            internal Graphics Canvas;
            /// <summary>
            /// The view matrix of the most recent render. Click hit testing reuses it so that a
            /// click is tested against exactly what was drawn.
            /// </summary>
            internal double[,] ViewMatrix;
            /// <summary>
            /// Model-space width and height covered by the picture, equal to Scale times the client
            /// size in pixels.
            /// </summary>
            internal double ViewWidth;
            internal double ViewHeight;
            /// <summary>
            /// Resize and reset set these to half the client size in pixels. FitBoundsToView, pan
            /// and wheel zoom set them to the view-space midpoint of the bounds.
            /// </summary>
            internal double CenterX;
            internal double CenterY;

            /// <summary>
            /// Defaults to the whole-model view with no selected name. NeedsRedraw starts true so
            /// that the first paint fits the model to the picture.
            /// </summary>
            internal ViewState()
            {
                this.ViewAxis = ModelViewer.DrawEnum.全体;
                this.SelectedName = "";
                this.NeedsRedraw = true;
            }
        }

        /// <summary>
        /// The visible rectangle in view space plus Scale in model units per pixel. A pixel x is (X
        /// - MinX) / Scale and a pixel y is (MaxY - Y) / Scale, so only MinX, MaxY and Scale affect
        /// projection. While Scale is still 0 those divisions give infinities or NaN.
        /// </summary>
        internal class ViewBounds
        {
            internal double MinX;

            internal double MaxX;

            internal double MinY;

            internal double MaxY;

            internal double Scale;

            /// <summary>
            /// All zero until FitBoundsToView runs with NeedsRedraw set.
            /// </summary>
            internal ViewBounds()
            {
                this.MinX = 0.0;
                this.MaxX = 0.0;
                this.MinY = 0.0;
                this.MaxY = 0.0;
                this.Scale = 0.0;
            }
        }

        /// <summary>
        /// Mouse positions in pixels. DragStartX and DragStartY are reset after each applied pan or
        /// rotate step, so every step uses only the movement since the previous one.
        /// </summary>
        internal class DragState
        {
            internal double DragStartX;
            internal double DragStartY;
            /// <summary>
            /// Latest cursor position, recorded on every mouse move. OnMouseWheelZoom uses it to
            /// shift the view toward the cursor.
            /// </summary>
            internal double CursorX;
            internal double CursorY;
        }



        /// <summary>
        /// Groups the three state objects for one picture.
        /// </summary>
        internal class WorkspaceState
        {
            internal ModelViewer.ViewBounds Bounds;

            internal ModelViewer.ViewState View;

            internal ModelViewer.DragState Drag;

            internal WorkspaceState()
            {
                this.View = new ModelViewer.ViewState();
                this.Drag = new ModelViewer.DragState();
                this.View.NeedsRedraw = true;
                this.Bounds = new ModelViewer.ViewBounds
                {
                    Scale = 0.0,
                    MaxX = 0.0,
                    MinX = 0.0,
                    MaxY = 0.0,
                    MinY = 0.0
                };
            }
        }

        /// <summary>
        /// One drawable member. Its Type decides the shape: only the first point is drawn for a 基礎
        /// point, the first two points for a line type, and all points as a closed polygon for a
        /// surface type.
        /// </summary>
        internal class Element
        {
            /// <summary>
            /// Model-space coordinates, transformed on every paint and hit test. They are never
            /// modified here.
            /// </summary>
            internal List<Vector3> Points;

            /// <summary>
            /// Compared for exact equality with SelectedName in Z views, with the floor tree's
            /// names, and with BuzaiRecord.TypePrefix when a click jumps to a summary row.
            /// </summary>
            internal string FloorName;

            /// <summary>
            /// Names of the X frames this member lies on. In an X view the member is shown when the
            /// list contains SelectedName; FramesY works the same way for Y views.
            /// </summary>
            internal List<string> FramesX;

            internal List<string> FramesY;

            /// <summary>
            /// Drives the colour, the draw shape (IsTen, IsSen, IsMen) and the type text matched by
            /// CheckFilter.
            /// </summary>
            internal EnumBuzaiType Type;

            internal Color Color;

            internal bool IsHighlighted;

            /// <summary>
            /// Unchecked members are skipped by drawing and hit testing through IsVisibleInView.
            /// They still count in ComputeBounds and GetCenterOfElements.
            /// </summary>
            internal bool IsChecked;

            internal string ReferenceId;

            /// <summary>
            /// Matched against BuzaiRecord.TypeSuffix when a click selects the summary row.
            /// </summary>
            internal string ReferenceCode;

            /// <summary>
            /// Any value other than EnumState.no widens the member's line by 1 px in
            /// DrawLineMember.
            /// </summary>
            internal EnumState ConnectionState;

            /// <summary>
            /// Null frame lists are replaced with empty ones so that the Contains checks in the
            /// view filters never see null. New members start checked, unhighlighted and in state
            /// no, with a colour derived from the type.
            /// </summary>
            internal Element(List<Vector3> points, EnumBuzaiType type, string referenceId, string referenceCode, string floorName = "", List<string> framesX = null, List<string> framesY = null)
            {
                this.Points = points;
                this.FloorName = floorName;
                this.FramesX = ((framesX == null) ? new List<string>() : framesX);
                this.FramesY = ((framesY == null) ? new List<string>() : framesY);
                this.Type = type;
                this.UpdateColor();
                this.IsHighlighted = false;
                this.IsChecked = true;
                this.ReferenceId = referenceId;
                this.ReferenceCode = referenceCode;
                this.ConnectionState = EnumState.no;
            }

            /// <summary>
            /// Maps each point to pixels through the view matrix and then the bounds, dropping
            /// depth (Z is set to 0). The result has the same count and order as Points, which lets
            /// the drawing and hit-test code index it as [0] and [1].
            /// </summary>
            internal List<Vector3> GetScreenPoints(double[,] matrix, ModelViewer.ViewBounds bounds)
            {
                ElementTransform transform = new ElementTransform();
                transform.Qmat = matrix;
                transform.selectBas = bounds;
                return (from p in this.Points
                        select transform.ToViewPoint(p)).ToList<Vector3>();
            }

            /// <summary>
            /// Two members match only when they have the same number of points and each pair at the
            /// same index lies closer than 0.1 model units. The same line stored in reverse order
            /// does not match, and two empty point lists do match.
            /// </summary>
            internal bool IsSameGeometry(Element other)
            {
                checked
                {
                    bool result;
                    if (this.Points.Count != other.Points.Count)
                    {
                        result = false;
                    }
                    else
                    {
                        int lastIndex = this.Points.Count - 1;
                        int index = 0;
                        for (; ; )
                        {
                            if (index > lastIndex)
                            {
                                break;
                            }
                            // The limit is exclusive: points exactly 0.1 apart already count as
                            // different.
                            if (this.Points[index].DistanceTo(other.Points[index]) >= 0.1)
                            {
                                return false;
                            }
                            index++;
                        }
                        result = true;
                    }
                    return result;
                }
            }

            internal void UpdateColor()
            {
                // 壁 gets RGB (0,128,0), スラブ gets (255,128,0) and every other type gets black. This
                // runs in the constructor and in RefreshElementColors, so after changing Type it
                // must be called again.
                this.Color = ((this.Type == EnumBuzaiType.壁) ? Color.FromArgb(0, 128, 0) : ((this.Type == EnumBuzaiType.スラブ) ? Color.FromArgb(255, 128, 0) : Color.Black));
            }

            /// <summary>
            /// 基礎 members are drawn as dots at their first point and are hit-tested first.
            /// </summary>
            internal bool IsTen
            {
                get
                {
                    return this.Type == EnumBuzaiType.基礎;
                }
            }

            /// <summary>
            /// These four types are drawn and hit-tested as a single segment between Points[0] and
            /// Points[1].
            /// </summary>
            internal bool IsSen
            {
                get
                {
                    return this.Type == EnumBuzaiType.柱 || this.Type == EnumBuzaiType.梁 || this.Type == EnumBuzaiType.小梁 || this.Type == EnumBuzaiType.ブレース;
                }
            }

            /// <summary>
            /// These two types are filled and outlined as polygons. A type in none of the three
            /// sets is neither drawn nor hit-tested.
            /// </summary>
            internal bool IsMen
            {
                get
                {
                    return this.Type == EnumBuzaiType.壁 || this.Type == EnumBuzaiType.スラブ;
                }
            }

            /// <summary>
            /// Holds the matrix and bounds for the projection used inside GetScreenPoints' query.
            /// </summary>
            internal sealed class ElementTransform
            {
                public double[,] Qmat;

                public ModelViewer.ViewBounds selectBas;

                internal Vector3 ToViewPoint(Vector3 c)
                {
                    return ModelViewer.TransformToScreen(c, this.Qmat, this.selectBas);
                }
            }
        }

        /// <summary>
        /// Static UI resources shared by every view. The brush, pen and font objects are created
        /// once and reused across paints.
        /// </summary>
        internal static string WindowTitle = StringTable.Fragment319();
        internal static Icon AppIcon = AppConfig.AppIcon;
        internal static readonly Color CornflowerColor = Color.CornflowerBlue;
        internal static readonly Color MediumGrayColor = Color.FromArgb(128, 128, 128);
        internal static readonly Color AlertRed = Color.Red;
        internal static readonly Color OutlineColor = Color.Black;
        internal static readonly Color CustomTintColor = ColorTranslator.FromWin32(3123935);
        internal static readonly Color GrayColor = Color.Gray;
        internal static readonly Color MarkerRed = Color.Red;
        internal static readonly Color WoodColor = Color.BurlyWood;
        internal static readonly Color BackgroundColor = Color.White;
        internal static readonly Color TextColor = Color.Black;
        /// <summary>
        /// Sized in pixel units, matching the GraphicsUnit.Pixel that RenderView sets on the paint
        /// surface.
        /// </summary>
        internal static readonly Font LabelFont = new Font(StringTable.Fragment247(), 12f, GraphicsUnit.Pixel);
        internal static readonly SolidBrush LabelBrush = new SolidBrush(Color.Black);
        internal static readonly Pen FramePen = new Pen(Color.Black);
        internal const string DashLabelSpaced = "- - - - - ";
        internal const string DashLabelTrailing = " - - - - -";
        internal const string XFrameLabel = "Xフレーム";
        internal const string YFrameLabel = "Yフレーム";
        internal const string LayerLabel = "層";
        internal const string WholeModelLabel = "モデル全体";
        internal const int SpacingA = 2;
        internal const int SpacingB = 2;
        internal static readonly Color GreenColor = Color.Green;
        internal static readonly Color YellowColor = Color.Yellow;
        internal static readonly Color BrownColor = Color.Brown;
        /// <summary>
        /// Static copies of the two member lists and the tree name lists. RefreshElementColors and
        /// ClearHighlights use Members and SecondaryMembers, so both must be assigned before either
        /// is called.
        /// </summary>
        internal static ModelViewer.WorkspaceState Workspace;
        internal static System.Collections.Generic.List<Element> Members;
        internal static System.Collections.Generic.List<Element> SecondaryMembers;
        internal static System.Collections.Generic.List<string> FrameXNames;
        internal static System.Collections.Generic.List<string> FrameYNames;
        internal static System.Collections.Generic.List<string> SourceNames;
        /// <summary>
        /// Hit radii in pixels. A click selects a dot within 3 px of its centre, or a line within 8
        /// px of the segment.
        /// </summary>
        internal const double PointHitRadius = 3.0;
        internal const double SegmentHitRadius = 8.0;

        /// <summary>
        /// Moves the point (x, y) by distance along the unit direction from (fromX, fromY) to (toX, toY).
        /// Axis-aligned cases avoid the square root; if both deltas are zero the direction becomes
        /// (0, -1).
        /// </summary>
        internal static void OffsetPointAlongSegment(double x, double y, double fromX, double fromY, double toX, double toY, double distance, ref double resultX, ref double resultY)
        {
            double dx = toX - fromX;
            double dy = toY - fromY;
            double length;
            double unitY;
            double unitX;
            // The zero tests are exact. A tiny non-zero delta takes the general branch below
            // instead.
            if (dx == 0.0)
            {
                if (dy > 0.0)
                {
                    unitX = 0.0;
                    unitY = 1.0;
                }
                else
                {
                    unitX = 0.0;
                    unitY = -1.0;
                }
            }
            else if (dy == 0.0)
            {
                if (dx > 0.0)
                {
                    unitX = 1.0;
                    unitY = 0.0;
                }
                else
                {
                    unitX = -1.0;
                    unitY = 0.0;
                }
            }
            else
            {
                // For example, a delta of (3, 4) gives a length of 5 and a unit vector of (0.6,
                // 0.8). A distance of 10 then moves the point by (6, 8).
                length = Math.Sqrt(dx * dx + dy * dy);

                unitX = dx / length;
                unitY = dy / length;
            }
            resultX = x + distance * unitX;
            resultY = y + distance * unitY;
        }
        /// <summary>
        /// Inverts a rigid transform by transposing its 3x3 rotation and mapping the translation t
        /// to -Rᵀt. This is valid only because BuildViewMatrix makes the rows orthonormal. The
        /// result turns view coordinates back into model coordinates, so the view origin maps back
        /// to the centre point.
        /// </summary>
        internal static double[,] InvertTransform(double[,] matrix)
        {
            double[,] inverse = new double[5, 5];
            // The rotation block is transposed: inverse[i, j] takes matrix[j, i].
            inverse[1, 1] = matrix[1, 1];
            inverse[1, 2] = matrix[2, 1];
            inverse[1, 3] = matrix[3, 1];
            inverse[2, 1] = matrix[1, 2];
            inverse[2, 2] = matrix[2, 2];
            inverse[2, 3] = matrix[3, 2];
            inverse[3, 1] = matrix[1, 3];
            inverse[3, 2] = matrix[2, 3];
            inverse[3, 3] = matrix[3, 3];
            // The new translation is minus the old translation multiplied by the transposed
            // rotation.
            inverse[1, 4] = -(matrix[1, 4] * inverse[1, 1] + matrix[2, 4] * inverse[1, 2] + matrix[3, 4] * inverse[1, 3]);
            inverse[2, 4] = -(matrix[1, 4] * inverse[2, 1] + matrix[2, 4] * inverse[2, 2] + matrix[3, 4] * inverse[2, 3]);
            inverse[3, 4] = -(matrix[1, 4] * inverse[3, 1] + matrix[2, 4] * inverse[3, 2] + matrix[3, 4] * inverse[3, 3]);
            return inverse;
        }
        /// <summary>
        /// Builds a 1-based 4x4 rigid view transform (index 0 unused). Row 3 is the axis vector
        /// crossed with the up vector, row 2 is row 3 crossed with the axis, and row 1 is row 2
        /// crossed with row 3. Each row is then normalised, so it fails with NaN if the inputs are
        /// parallel or zero. The translation sends the centre point to the origin.
        /// </summary>
        internal static double[,] BuildViewMatrix(double axisX, double axisY, double axisZ, double upX, double upY, double upZ, double centerX, double centerY, double centerZ)
        {
            double[,] matrix = new double[5, 5];
            // In ComputeViewMatrices the axis is the screen X axis and the up vector is at right
            // angles to the eye direction. Row 3 is then parallel to the eye direction, so it
            // gives depth, with positive values toward the viewer.
            matrix[3, 1] = axisY * upZ - axisZ * upY;
            matrix[3, 2] = axisZ * upX - axisX * upZ;
            matrix[3, 3] = axisX * upY - axisY * upX;
            // Row 2 works out parallel to the up vector, so it is the screen Y axis.
            matrix[2, 1] = matrix[3, 2] * axisZ - matrix[3, 3] * axisY;
            matrix[2, 2] = matrix[3, 3] * axisX - matrix[3, 1] * axisZ;
            matrix[2, 3] = matrix[3, 1] * axisY - matrix[3, 2] * axisX;
            // Row 1 works out parallel to the axis argument, so it is the screen X axis,
            // completing a right-handed frame.
            matrix[1, 1] = matrix[2, 2] * matrix[3, 3] - matrix[2, 3] * matrix[3, 2];
            matrix[1, 2] = matrix[2, 3] * matrix[3, 1] - matrix[2, 1] * matrix[3, 3];
            matrix[1, 3] = matrix[2, 1] * matrix[3, 2] - matrix[2, 2] * matrix[3, 1];
            for (int row = 1; row <= 3; row++)
            {
                double length = Math.Sqrt(matrix[row, 1] * matrix[row, 1] + matrix[row, 2] * matrix[row, 2] + matrix[row, 3] * matrix[row, 3]);
                matrix[row, 1] /= length;
                matrix[row, 2] /= length;
                matrix[row, 3] /= length;
            }
            // Because of this translation, TransformPoint maps the centre point to (0, 0, 0).
            matrix[1, 4] = -(centerX * matrix[1, 1] + centerY * matrix[1, 2] + centerZ * matrix[1, 3]);
            matrix[2, 4] = -(centerX * matrix[2, 1] + centerY * matrix[2, 2] + centerZ * matrix[2, 3]);
            matrix[3, 4] = -(centerX * matrix[3, 1] + centerY * matrix[3, 2] + centerZ * matrix[3, 3]);
            return matrix;
        }
        /// <summary>
        /// Applies the 1-based affine matrix: rows 1 to 3 give the rotated coordinates and column 4
        /// adds the translation. There is no perspective divide, so the projection is orthographic.
        /// </summary>
        internal static Vector3 TransformPoint(Vector3 point, double[,] matrix)
        {
            return new Vector3(point.X * matrix[1, 1] + point.Y * matrix[1, 2] + point.Z * matrix[1, 3] + matrix[1, 4], point.X * matrix[2, 1] + point.Y * matrix[2, 2] + point.Z * matrix[2, 3] + matrix[2, 4], point.X * matrix[3, 1] + point.Y * matrix[3, 2] + point.Z * matrix[3, 3] + matrix[3, 4]);
        }
        /// <summary>
        /// Model space goes to view space and then to pixels. The view Z is discarded, so no depth
        /// sorting takes place and members simply overdraw in call order.
        /// </summary>
        internal static Vector3 TransformToScreen(Vector3 point, double[,] matrix, ModelViewer.ViewBounds bounds)
        {
            Vector3 viewPoint = ModelViewer.TransformPoint(point, matrix);
            return new Vector3(ModelViewer.ToScreenX(viewPoint.X, bounds), ModelViewer.ToScreenY(viewPoint.Y, bounds), 0.0);
        }
        /// <summary>
        /// For example, with MinX = -1000 and Scale = 10, a view X of 500 lands at pixel 150.
        /// </summary>
        internal static double ToScreenX(double value, ModelViewer.ViewBounds bounds)
        {
            return (value - bounds.MinX) / bounds.Scale;
        }
        /// <summary>
        /// The Y axis is flipped because view Y grows upward and pixel y grows downward. With MaxY
        /// = 2000 and Scale = 10, a view Y of 1500 lands at pixel 50.
        /// </summary>
        internal static double ToScreenY(double value, ModelViewer.ViewBounds bounds)
        {
            return (bounds.MaxY - value) / bounds.Scale;
        }
        internal static Vector3 ToScreenPoint(Vector3 point, ModelViewer.ViewBounds bounds)
        {
            return new Vector3(ModelViewer.ToScreenX(point.X, bounds), ModelViewer.ToScreenY(point.Y, bounds), 0.0);
        }
        /// <summary>
        /// The inverse of ToScreenX: pixel 150 with MinX = -1000 and Scale = 10 gives a view X of
        /// 500.
        /// </summary>
        internal static double ToWorldX(double value, ModelViewer.ViewBounds bounds)
        {
            return bounds.MinX + value * bounds.Scale;
        }
        internal static double ToWorldY(double value, ModelViewer.ViewBounds bounds)
        {
            return bounds.MaxY - value * bounds.Scale;
        }
        /// <summary>
        /// For each edge, takes the cross product of the edge with the vector from the edge's end
        /// to the point and adds its sign. A point inside a convex polygon of either winding gives
        /// the same sign for every edge. A point on an edge's line contributes 0, so it counts as
        /// outside. An empty array gives 0 == 0 and returns true.
        /// </summary>
        internal static bool IsPointInPolygon(Vector3[] polygon, double x, double y)
        {
            bool result = false;
            int signSum = 0;
            int count = polygon.Length;
            Vector3 point = new Vector3(x, y, 0.0);
            int lastIndex = count - 1;
            for (int i = 0; i <= lastIndex; i++)
            {
                Vector3 edge = new Vector3(0.0, 0.0, 0.0);
                Vector3 toPoint = new Vector3(0.0, 0.0, 0.0);
                // The last edge closes the polygon back to vertex 0.
                if (i == count - 1)
                {
                    edge = polygon[0] - polygon[i];
                    toPoint = point - polygon[0];
                }
                else
                {
                    edge = polygon[i + 1] - polygon[i];
                    toPoint = point - polygon[i + 1];
                }
                double cross = edge.X * toPoint.Y - edge.Y * toPoint.X;
                int sign;
                if (cross == 0.0)
                {
                    sign = 0;
                }
                else
                {
                    sign = ((Math.Sign(cross) > 0) ? 1 : -1);
                }
                signSum += sign;
            }
            // A point counts as inside only when all edge signs agree; for example, a square gives
            // ±4.
            if (count == Math.Abs(signSum))
            {
                result = true;
            }
            return result;
        }
        /// <summary>
        /// Returns the midpoint of the axis-aligned model-space box around the members that pass
        /// the view filter. IsChecked is ignored here. For example, a box from (0,0,0) to
        /// (6000,4000,3000) gives (3000,2000,1500). If no member passes the filter, Max throws
        /// InvalidOperationException, which RenderView catches.
        /// </summary>
        internal static Vector3 GetCenterOfElements(System.Collections.Generic.List<ModelViewer.Element> members, ModelViewer.DrawEnum viewAxis, string selectedName)
        {
            ModelViewer.ElementFilter filter = new ModelViewer.ElementFilter();
            filter.SelFrmXYZ = viewAxis;
            filter.SelectedName = selectedName;
            List<ModelViewer.Element> shown = (from v in members
                                              where filter.MatchesFilter(v)
                                              select v).ToList<ModelViewer.Element>();
            double maxX = shown.Max((ModelViewer.Element v) => Accessors.Instance.GetMaxXOfElement(v));

            double maxY = shown.Max((ModelViewer.Element v) => Accessors.Instance.GetMaxYOfElement(v));

            double maxZ = shown.Max((ModelViewer.Element v) => Accessors.Instance.GetMaxZOfElement(v));

            Vector3 maxCorner = new Vector3(maxX, maxY, maxZ);
            double minX = shown.Min((ModelViewer.Element v) => Accessors.Instance.GetMinXOfElement(v));

            double minY = shown.Min((ModelViewer.Element v) => Accessors.Instance.GetMinYOfElement(v));

            double minZ = shown.Min((ModelViewer.Element v) => Accessors.Instance.GetMinZOfElement(v));

            Vector3 minCorner = new Vector3(minX, minY, minZ);
            return (maxCorner + minCorner) / 2.0;
        }
        /// <summary>
        /// Applies the same test as IsVisibleInView, but without the IsChecked condition. An
        /// unlisted axis value matches everything.
        /// </summary>
        internal static bool MatchesViewFilter(ModelViewer.Element element, ModelViewer.DrawEnum axis, string name)
        {
            switch (axis)
            {
                case ModelViewer.DrawEnum.全体:
                    return true;
                case ModelViewer.DrawEnum.Z:
                    return element.FloorName == name;
                case ModelViewer.DrawEnum.X:
                    return element.FramesX.Contains(name);
                case ModelViewer.DrawEnum.Y:
                    return element.FramesY.Contains(name);
                default:
                    return true;
            }
        }


        /// <summary>
        /// The outputs minCorner and maxCorner are the corners of the view-space XY box over every member,
        /// checked or not, padded by 5000 model units each side. Z is padded too but plays no part
        /// afterwards.
        /// </summary>
        internal static void ComputeBounds(System.Collections.Generic.List<ModelViewer.Element> members, out Vector3 minCorner, out Vector3 maxCorner, double[,] matrix)
        {
            ModelViewer.PointTransform transform = new ModelViewer.PointTransform();
            transform.Qmat = matrix;
            List<Vector3> viewPoints = new List<Vector3>();
            foreach (ModelViewer.Element element in members)
            {
                // The combined list is rebuilt for each member. All members are included, whatever
                // the current filter.
                viewPoints = viewPoints.Concat((from k in element.Points
                                    select transform.TransformPoint(k)).ToList<Vector3>()).ToList<Vector3>();
            }

            // The box is taken in view coordinates, after rotation. Because every member is used,
            // the fit frames the whole model even when a frame or floor is selected.
            double maxX = viewPoints.Max((Vector3 k) => Accessors.Instance.GetX(k));
            double maxY = viewPoints.Max((Vector3 k) => Accessors.Instance.GetY(k));
            maxCorner = new Vector3(maxX, maxY, 0.0);
            double minX = viewPoints.Min((Vector3 k) => Accessors.Instance.GetX(k));
            double minY = viewPoints.Min((Vector3 k) => Accessors.Instance.GetY(k));
            minCorner = new Vector3(minX, minY, 0.0);
            maxCorner += new Vector3(5000.0, 5000.0, 5000.0);
            minCorner -= new Vector3(5000.0, 5000.0, 5000.0);
        }
        internal static void ComputeViewMatrices(double rotationDegrees, int elevationDegrees, out double[,] viewMatrix, out double[,] inverseMatrix, System.Collections.Generic.List<ModelViewer.Element> members, ModelViewer.DrawEnum viewAxis, string selectedName)
        {
            // The filtered centre becomes the view origin through BuildViewMatrix's translation.
            // Eye is a direction vector; only its direction matters, since BuildViewMatrix
            // normalises.
            Vector3 center = ModelViewer.GetCenterOfElements(members, viewAxis, selectedName);
            Vector3 eye = new Vector3(0.0, 0.0, 0.0);
            // Atan(1) is pi/4, so Atan(1)/45*rotationDegrees converts degrees to radians. The branch compares
            // |tan(rotationDegrees)| with pi/4 (about 0.785), not with 1, so the switch between the two
            // parametrisations happens near 38 degrees rather than 45; both branches still give a
            // direction in the same line as the requested angle.
            if (Math.Abs(Math.Tan(Math.Atan(1.0) / 45.0 * rotationDegrees)) <= Math.Atan(1.0))
            {
                // The horizontal eye direction is built with a fixed X of 100 and Y = 100*tan(rotationDegrees);
                // e.g. rotationDegrees = 30 gives (100, 57.7, 0).
                double eyeY = 100.0 * Math.Tan(rotationDegrees * Math.Atan(1.0) / 45.0);
                eye = new Vector3(100.0, eyeY, 0.0);
                // Tan repeats every 180 degrees, so for angles between 90 and 270 the vector is
                // negated. For example, 150 gives (100, -57.7, 0), which is flipped to (-100,
                // 57.7, 0) and points at 150 degrees.
                if (90.0 < rotationDegrees % 360.0 & rotationDegrees % 360.0 < 270.0)
                {
                    eye = -eye;
                }
            }
            else
            {
                // Near 90 and 270 degrees tan grows without bound, so this branch fixes Y at 100
                // and divides by tan instead; e.g. rotationDegrees = 90 gives X about 0 and Y = 100.
                eye = new Vector3(100.0 / Math.Tan(rotationDegrees * Math.Atan(1.0) / 45.0), 100.0, 0.0);
                // For example, 240 gives (57.7, 100, 0), and since 240 > 180 it is flipped to
                // (-57.7, -100, 0), which points at 240 degrees.
                if (180.0 < rotationDegrees % 360.0)
                {
                    eye = -eye;
                }
            }
            // Elevations beyond ±90 are mirrored once about ±90. For example, 120 becomes 60 and
            // -120 becomes -60, and the branch below that handles beyond-90 values moves the eye
            // over to the far side.
            int elevation = elevationDegrees;
            if (elevation < -90)
            {
                elevation = -(90 + (elevation + 90));
            }
            if (elevation > 90)
            {
                elevation = 90 - (elevation - 90);
            }
            Vector3 up = new Vector3(0.0, 0.0, 0.0);
            // The branches test the unfolded elevationDegrees, while the tilt itself uses the folded elevation.
            if (Math.Abs(elevationDegrees) <= 45)
            {
                eye.Z = Math.Sqrt(eye.X * eye.X + eye.Y * eye.Y) * Math.Tan(elevation * Math.Atan(1.0) / 45.0);
                up = new Vector3(0.0, 0.0, 1000.0);
            }
            else if (Math.Abs(elevationDegrees) > 45 & Math.Abs(elevationDegrees) <= 90)
            {
                if (elevation > 0)
                {
                    eye.Z = 100.0;
                    up = new Vector3(-eye.X, -eye.Y, 0.0);
                }
                else
                {
                    eye.Z = -100.0;
                    up = new Vector3(eye.X, eye.Y, 0.0);
                }
                // The horizontal length shrinks toward 0 as the tilt nears 90. For example, 60
                // degrees gives 100 × tan(30°) = 57.7, and 90 degrees gives 0, which is a
                // straight-down plan view.
                double horizontalLength = eye.Z * Math.Tan((90.0 - Math.Abs((double)elevation)) * Math.Atan(1.0) / 45.0);
                double eyeX = 0.0;
                double eyeY = 0.0;
                // Moves from the origin along the up direction by minus that length. For positive
                // tilt, up points away from the eye, so the eye lands back on its original side;
                // for negative tilt both signs flip, with the same result.
                ModelViewer.OffsetPointAlongSegment(0.0, 0.0, 0.0, 0.0, up.X, up.Y, -horizontalLength, ref eyeX, ref eyeY);
                eye = new Vector3(eyeX, eyeY, eye.Z);
            }
            else if (Math.Abs(elevationDegrees) > 90)
            {
                if (elevation > 0)
                {
                    eye.Z = 100.0;
                    up = new Vector3(-eye.X, -eye.Y, 0.0);
                }
                else
                {
                    eye.Z = -100.0;
                    up = new Vector3(eye.X, eye.Y, 0.0);
                }
                // Here the folded elevation gives the length, but it is added along up instead of
                // subtracted, so the eye sits on the side opposite its original direction, as if
                // the camera had tipped over the top.
                double horizontalLength = eye.Z * Math.Tan((90.0 - Math.Abs((double)elevation)) * Math.Atan(1.0) / 45.0);
                double eyeX = 0.0;
                double eyeY = 0.0;
                ModelViewer.OffsetPointAlongSegment(0.0, 0.0, 0.0, 0.0, up.X, up.Y, horizontalLength, ref eyeX, ref eyeY);
                eye = new Vector3(eyeX, eyeY, eye.Z);
            }
            // The two cross products re-orthogonalise: xAxis is the screen X axis, and up becomes
            // a true up vector at right angles to the eye direction.
            Vector3 xAxis = up.Cross(eye);
            up = eye.Cross(xAxis);
            // For the Z preset (270, 90) this yields screen X along world +X and screen Y along
            // world +Y, a plan view. The X preset (0, 0) puts world +Y across the screen and Z up;
            // the Y preset (90, 0) puts world -X across.
            viewMatrix = ModelViewer.BuildViewMatrix(xAxis.X, xAxis.Y, xAxis.Z, up.X, up.Y, up.Z, center.X, center.Y, center.Z);
            // The inverse maps view coordinates back to the model. DrawOrientationAxes uses it to
            // place the glyph's anchor.
            inverseMatrix = ModelViewer.InvertTransform(viewMatrix);
        }
        /// <summary>
        /// Fits the model box into the picture box when fit is set. Scale is model units per pixel,
        /// taken from the tighter axis with 20% margin and then 10% more. Example: a span of 10000
        /// x 5000 over 1000 x 500 px gives max(12, 12) = 12, then 13.2 units per pixel.
        /// </summary>
        internal static void FitBoundsToView(Vector3 max, Vector3 min, ref double centerX, ref double centerY, ref double viewWidth, ref double viewHeight, int width, int height, bool fit, ref ModelViewer.ViewBounds bounds)
        {
            // Without fit, the bounds, centre and extents are left exactly as pan, zoom or a
            // previous fit set them.
            if (!fit)
            {
                return;
            }
            // The centre is the midpoint of the padded view-space box.
            centerX = (min.X + max.X) / 2.0;
            centerY = (min.Y + max.Y) / 2.0;

            double spanX = max.X - min.X;
            double spanY = max.Y - min.Y;
            spanX *= 1.2;
            spanY *= 1.2;
            // A degenerate box is given an area: if both spans are zero it becomes 100 × 100, and
            // if one is zero it copies the other.
            if (spanX == 0.0 & spanY == 0.0)
            {
                spanX = 100.0;
                spanY = 100.0;
            }
            else if (spanX == 0.0)
            {
                spanX = spanY;
            }
            else if (spanY == 0.0)
            {
                spanY = spanX;
            }
            viewWidth = spanX / width;
            viewHeight = spanY / height;
            // The larger units-per-pixel ratio wins, so the tighter axis fits; the other axis gets
            // spare room.
            bounds.Scale = Math.Max(viewWidth, viewHeight);
            bounds.Scale += bounds.Scale / 10.0;
            // The extents are recomputed from the final scale, so the bounds always have the
            // picture's aspect ratio.
            viewWidth = bounds.Scale * width;
            viewHeight = bounds.Scale * height;
            bounds.MinX = centerX - viewWidth / 2.0;
            bounds.MaxX = centerX + viewWidth / 2.0;
            bounds.MinY = centerY - viewHeight / 2.0;
            bounds.MaxY = centerY + viewHeight / 2.0;
        }
        /// <summary>
        /// Draws polygons first, then lines, then points, so that dots and lines stay visible over
        /// the translucent fills. Each draw method applies its own visibility filter.
        /// </summary>
        internal static void DrawElements(Graphics graphics, ModelViewer.ViewState view, double[,] matrix, ModelViewer.ViewBounds bounds, System.Collections.Generic.List<ModelViewer.Element> members)
        {
            foreach (ModelViewer.Element plane in from v in members
                                                 where ModelViewer.Accessors.Instance.IsPlaneElement(v)
                                                 select v)
            {
                ModelViewer.DrawPolygonElement(plane, graphics, bounds, view.ViewAxis, view.SelectedName, matrix);
            }

            foreach (ModelViewer.Element line in from v in members
                                                  where ModelViewer.Accessors.Instance.IsLineElement(v)
                                                  select v)
            {
                ModelViewer.DrawLineMember(line, graphics, bounds, view.ViewAxis, view.SelectedName, matrix);
            }
            foreach (ModelViewer.Element point in from v in members
                                                  where ModelViewer.Accessors.Instance.IsPointElement(v)
                                                  select v)
            {
                ModelViewer.DrawPointElement(point, graphics, bounds, view.ViewAxis, view.SelectedName, matrix);
            }
        }
        /// <summary>
        /// Draws the segment from the first to the second screen point. A member with fewer than
        /// two points throws ArgumentOutOfRangeException when ends is indexed.
        /// </summary>
        internal static void DrawLineMember(ModelViewer.Element element, Graphics graphics, ModelViewer.ViewBounds bounds, ModelViewer.DrawEnum axis, string name, double[,] matrix)
        {
            if (!ModelViewer.IsVisibleInView(element, axis, name))
            {
                return;
            }
            // The initializer's Width = 1 replaces the 2 passed to the constructor. The line then
            // grows by 1 px for a non-no ConnectionState and by 2 px when highlighted, up to 4 px.
            Pen pen = new Pen(element.IsHighlighted ? Color.Red : element.Color, 2f)
            {
                DashStyle = DashStyle.Solid,
                Width = 1f
            };
            if (element.ConnectionState != EnumState.no)
            {
                pen.Width += 1f;
            }
            if (element.IsHighlighted)
            {
                pen.Width += 2f;
            }
            System.Collections.Generic.List<PointF> ends = (from p in element.GetScreenPoints(matrix, bounds)
                                                            select ModelViewer.Accessors.Instance.ToPointF(p)).ToList<PointF>();
            checked
            {
                graphics.DrawLine(pen, ends[0], ends[1]);
            }
        }
        internal static void DrawPolygonElement(ModelViewer.Element element, Graphics graphics, ModelViewer.ViewBounds bounds, ModelViewer.DrawEnum axis, string name, double[,] matrix)
        {
            if (!ModelViewer.IsVisibleInView(element, axis, name))
            {
                return;
            }
            // The fill uses alpha 51 out of 255, about 20 percent opacity, over the member's
            // colour.
            SolidBrush solidBrush = new SolidBrush(Color.FromArgb(51, element.Color));
            PointF[] corners = (from v in element.GetScreenPoints(matrix, bounds)
                              select ModelViewer.Accessors.Instance.ToPointF(v)).ToArray<PointF>();
            graphics.FillPolygon(solidBrush, corners, FillMode.Alternate);
            double shade = 0.75;
            // The outline darkens each channel of the fill to 75 percent and keeps alpha 51. For
            // example, (255,128,0) becomes (191,96,0).
            Color color = Color.FromArgb(solidBrush.Color.A, (int)(solidBrush.Color.R * shade), (int)(solidBrush.Color.G * shade), (int)(solidBrush.Color.B * shade));
            // A highlighted polygon gets a solid red 10 px outline instead.
            Pen pen = element.IsHighlighted ? new Pen(Color.Red, 10f) : new Pen(color, 1f);
            int lastIndex = corners.Count<PointF>() - 1;
            for (int i = 0; i <= lastIndex; i++)
            {
                PointF p = corners[i];
                PointF p2;
                // The last corner connects back to the first, closing the outline.
                if (i < corners.Count<PointF>() - 1)
                {
                    p2 = corners[i + 1];
                }
                else
                {
                    p2 = corners[0];
                }
                graphics.DrawLine(pen, p, p2);
            }
        }
        /// <summary>
        /// Fills a circle at the member's first screen point, 8 px wide, or 16 px when highlighted.
        /// </summary>
        internal static void DrawPointElement(ModelViewer.Element element, Graphics graphics, ModelViewer.ViewBounds bounds, ModelViewer.DrawEnum axis, string name, double[,] matrix)
        {
            if (!ModelViewer.IsVisibleInView(element, axis, name))
            {
                return;
            }
            SolidBrush solidBrush = new SolidBrush(element.IsHighlighted ? Color.Red : element.Color);
            PointF p = (from v in element.GetScreenPoints(matrix, bounds)
                        select ModelViewer.Accessors.Instance.ToPointF(v)).First<PointF>();
            int size = element.IsHighlighted ? 16 : 8;
            // size / 2 is integer division (4 or 8), which centres the circle on the point before
            // truncating to whole pixels.
            graphics.FillEllipse(solidBrush, (int)(p.X - size / 2), (int)(p.Y - size / 2), size, size);
        }

        /// <summary>
        /// Priority order is points, then lines, then polygons. Within points and within lines the
        /// nearest candidate wins, while for polygons the first one containing the click in list
        /// order wins. Only members visible under the current filter and check state are
        /// considered, and the projection must match the one used to draw.
        /// </summary>
        internal static bool HitTestElement(Vector3 clickPoint, System.Collections.Generic.List<ModelViewer.Element> members, out ModelViewer.Element hit, ModelViewer.DrawEnum axis, string name, double[,] matrix, ModelViewer.ViewBounds bounds)
        {
            ModelViewer.SelectionFilters filters = new ModelViewer.SelectionFilters();
            filters.SelFrmXYZ = axis;
            filters.SelectedName = name;
            hit = null;
            List<ModelViewer.Element> points = (from v in members
                                              where filters.IsPointInSelection(v)
                                              select v).ToList<ModelViewer.Element>();
            // Starting at MaxValue means that any hit within range replaces it.
            double nearest = double.MaxValue;
            foreach (ModelViewer.Element element in points)
            {
                double distance;
                // Only the first point matters for a dot, as in DrawPointElement.
                if (ModelViewer.IsNearPoint(element.GetScreenPoints(matrix, bounds)[0], clickPoint, out distance) && distance < nearest)
                {
                    nearest = distance;
                    hit = element;
                }
            }
            bool result;
            // If any dot was hit, lines and polygons are not tested at all.
            if (hit != null)
            {
                result = true;
            }
            else
            {
                List<ModelViewer.Element> lines = (from v in members
                                                   where filters.IsLineInSelection(v)
                                                   select v).ToList<ModelViewer.Element>();
                // The nearest distance is reset so that the line search is independent of the
                // point search.
                nearest = double.MaxValue;
                foreach (ModelViewer.Element line in lines)
                {
                    List<Vector3> ends = line.GetScreenPoints(matrix, bounds);
                    double distance;
                    if (ModelViewer.IsNearSegment(ends[0], ends[1], clickPoint, out distance) && distance < nearest)
                    {
                        nearest = distance;
                        hit = line;
                    }
                }
                if (hit != null)
                {
                    result = true;
                }
                else
                {
                    foreach (ModelViewer.Element plane in (from v in members
                                                           where filters.IsPlaneInSelection(v)
                                                           select v).ToList<ModelViewer.Element>())
                    {
                        // The polygon test is purely 2D on screen, so a polygon seen edge-on can
                        // never be hit.
                        if (ModelViewer.IsInsidePolygon(plane.GetScreenPoints(matrix, bounds).ToArray(), clickPoint))
                        {
                            hit = plane;
                            return true;
                        }
                    }
                    result = false;
                }
            }
            return result;
        }
        private static bool IsNearPoint(Vector3 point, Vector3 clickPoint, out double distance)
        {
            // The distance is in pixels on screen. The comparison is strict, so exactly 3 px
            // misses.
            distance = (point - clickPoint).Length();
            return distance < ModelViewer.PointHitRadius;
        }
        private static bool IsNearSegment(Vector3 start, Vector3 end, Vector3 clickPoint, out double distance)
        {
            Vector3 projection;
            double mu;
            // The trailing false is passed through to TryProjectOnLine. The hit also requires the
            // projection distance to be under 8 px.
            return Vector3.TryProjectOnLine(clickPoint, start, end, out distance, out projection, out mu, false) && distance < ModelViewer.SegmentHitRadius;
        }
        private static bool IsInsidePolygon(Vector3[] polygon, Vector3 clickPoint)
        {
            return ModelViewer.IsPointInPolygon(polygon, clickPoint.X, clickPoint.Y);
        }
        /// <summary>
        /// Draws the orientation glyph near the lower-left of the view: a grey square on the XY
        /// plane and three labelled arrows. Sizes scale with picture width (square = width/60 px,
        /// arrows = width/30 px, arrowheads = width/200 px). The anchor point is 40 px in from MinX and
        /// MinY, pulled back into model space with the inverse matrix.
        /// </summary>
        internal static void DrawOrientationAxes(Graphics graphics, ModelViewer.ViewBounds bounds, double[,] matrix, double[,] inverse, int width)
        {
            double corner3X = 0.0;
            double corner3Y = 0.0;
            double corner3Z = 0.0;
            Color black = Color.Black;
            Color lightSlateGray = Color.LightSlateGray;
            Pen pen = new Pen(black, 1f);
            Font font = new Font(StringTable.Fragment247(), 10f, GraphicsUnit.Pixel);
            SolidBrush solidBrush = new SolidBrush(black);
            int size = width / 60;
            int headSize = width / 200;
            // The anchor is 40 px right of the left edge and 40 px above the bottom edge, since
            // MinY maps to the bottom. Its view Z is 0, and the inverse matrix turns it into the
            // model point that projects there.
            Vector3 anchor = ModelViewer.TransformPoint(new Vector3(bounds.MinX + 40.0 * bounds.Scale, bounds.MinY + 40.0 * bounds.Scale, 0.0), inverse);
            double anchorX = anchor.X;
            double anchorY = anchor.Y;
            double anchorZ = anchor.Z;
            // The square is built on the model XY plane, so its projected shape shows how the
            // floor plane is tilted in the current view.
            Point[] square = new Point[4];
            Vector3 modelPoint = anchor;
            // An offset of Scale × size model units appears as size pixels when that direction
            // faces the screen. For example, a width of 600 gives size 10.
            Vector3 modelPoint2 = modelPoint + bounds.Scale * size * new Vector3(1.0, 0.0, 0.0);
            Vector3 viewCorner0 = ModelViewer.TransformPoint(modelPoint, matrix);
            double screen0X = ModelViewer.ToScreenX(viewCorner0.X, bounds);
            double screen0Y = ModelViewer.ToScreenY(viewCorner0.Y, bounds);
            Vector3 viewCorner1 = ModelViewer.TransformPoint(modelPoint2, matrix);
            double screen1X = ModelViewer.ToScreenX(viewCorner1.X, bounds);
            double screen1Y = ModelViewer.ToScreenY(viewCorner1.Y, bounds);
            square[0].X = (int)screen0X;
            square[0].Y = (int)screen0Y;
            square[1].X = (int)screen1X;
            square[1].Y = (int)screen1Y;
            double corner2X = anchorX + bounds.Scale * size;
            double corner2Y = anchorY + bounds.Scale * size;
            double corner2Z = anchorZ;
            corner3X = anchorX;
            corner3Y = anchorY + bounds.Scale * size;
            corner3Z = anchorZ;
            Vector3 viewCorner2 = ModelViewer.TransformPoint(new Vector3(corner2X, corner2Y, corner2Z), matrix);
            double screen2X = ModelViewer.ToScreenX(viewCorner2.X, bounds);
            double screen2Y = ModelViewer.ToScreenY(viewCorner2.Y, bounds);
            Vector3 viewCorner3 = ModelViewer.TransformPoint(new Vector3(corner3X, corner3Y, corner3Z), matrix);
            double screen3X = ModelViewer.ToScreenX(viewCorner3.X, bounds);
            double screen3Y = ModelViewer.ToScreenY(viewCorner3.Y, bounds);
            square[2].X = (int)screen2X;
            square[2].Y = (int)screen2Y;
            square[3].X = (int)screen3X;
            square[3].Y = (int)screen3Y;
            SolidBrush brush = new SolidBrush(lightSlateGray);
            graphics.FillPolygon(brush, square, FillMode.Alternate);
            // The arrows are twice as long as the square edges: a width of 600 gives 20 px.
            size = width / 30;
            modelPoint = new Vector3(anchorX + bounds.Scale * size, anchorY, anchorZ);
            modelPoint2 = new Vector3(anchorX, anchorY, anchorZ);
            Vector3 screenPoint = ModelViewer.TransformToScreen(modelPoint, matrix, bounds);
            Vector3 screenPoint2 = ModelViewer.TransformToScreen(modelPoint2, matrix, bounds);
            Vector3 headPoint;
            // An axis that projects to almost nothing is skipped, for example the Z arrow in the
            // plan view, where it points straight at the viewer.
            if ((screenPoint2 - screenPoint).Length() > 0.01)
            {
                graphics.DrawLine(pen, screenPoint.ToPointF(), screenPoint2.ToPointF());
                graphics.DrawString(StringTable.Ш(), font, solidBrush, screenPoint.ToPointF());
                // The arrowhead strokes run from the tip back to points headSize pixels behind it
                // and to either side, within the XY plane.
                headPoint = ModelViewer.TransformToScreen(modelPoint + new Vector3(-bounds.Scale * headSize, -bounds.Scale * headSize, 0.0), matrix, bounds);
                graphics.DrawLine(pen, screenPoint.ToPointF(), headPoint.ToPointF());
                headPoint = ModelViewer.TransformToScreen(modelPoint + new Vector3(-bounds.Scale * headSize, bounds.Scale * headSize, 0.0), matrix, bounds);
                graphics.DrawLine(pen, screenPoint.ToPointF(), headPoint.ToPointF());
            }
            modelPoint = new Vector3(anchorX, anchorY + bounds.Scale * size, anchorZ);
            modelPoint2 = new Vector3(anchorX, anchorY, anchorZ);
            screenPoint = ModelViewer.TransformToScreen(modelPoint, matrix, bounds);
            screenPoint2 = ModelViewer.TransformToScreen(modelPoint2, matrix, bounds);
            if ((screenPoint2 - screenPoint).Length() > 0.01)
            {
                graphics.DrawLine(pen, screenPoint.ToPointF(), screenPoint2.ToPointF());
                graphics.DrawString(StringTable.Ч(), font, solidBrush, screenPoint.ToPointF());
                headPoint = ModelViewer.TransformToScreen(modelPoint + new Vector3(-bounds.Scale * headSize, -bounds.Scale * headSize, 0.0), matrix, bounds);
                graphics.DrawLine(pen, screenPoint.ToPointF(), headPoint.ToPointF());
                headPoint = ModelViewer.TransformToScreen(modelPoint + new Vector3(bounds.Scale * headSize, -bounds.Scale * headSize, 0.0), matrix, bounds);
                graphics.DrawLine(pen, screenPoint.ToPointF(), headPoint.ToPointF());
            }
            modelPoint2 = new Vector3(anchorX, anchorY, anchorZ);
            modelPoint = modelPoint2 + new Vector3(0.0, 0.0, bounds.Scale * size);
            screenPoint = ModelViewer.TransformToScreen(modelPoint, matrix, bounds);
            screenPoint2 = ModelViewer.TransformToScreen(modelPoint2, matrix, bounds);
            if ((screenPoint2 - screenPoint).Length() > 0.01)
            {
                graphics.DrawLine(pen, screenPoint.ToPointF(), screenPoint2.ToPointF());
                graphics.DrawString(StringTable.Fragment330(), font, solidBrush, screenPoint.ToPointF());
                // The Z head strokes lie in the XZ plane, back from the tip along -Z.
                headPoint = ModelViewer.TransformToScreen(modelPoint + new Vector3(-bounds.Scale * headSize, 0.0, -bounds.Scale * headSize), matrix, bounds);
                graphics.DrawLine(pen, screenPoint.ToPointF(), headPoint.ToPointF());
                headPoint = ModelViewer.TransformToScreen(modelPoint + new Vector3(bounds.Scale * headSize, 0.0, -bounds.Scale * headSize), matrix, bounds);
                graphics.DrawLine(pen, screenPoint.ToPointF(), headPoint.ToPointF());
            }
        }
        /// <summary>
        /// Builds the caption from the axis, the selected name and the draw type, and draws it at
        /// pixel (30, 20). X and Y views share the same fragments, so their captions differ only by
        /// name. An unlisted axis value gets just the separator and type text.
        /// </summary>
        internal static void DrawViewLabel(Graphics graphics, ModelViewer.DrawEnum axis, string name, EnumDrawType drawType)
        {
            string label = "";
            switch (axis)
            {
                case ModelViewer.DrawEnum.全体:
                    label = StringTable.Fragment324();
                    break;
                case ModelViewer.DrawEnum.X:
                    label = StringTable.Fragment325() + name + StringTable.Fragment326();
                    break;
                case ModelViewer.DrawEnum.Y:
                    label = StringTable.Fragment325() + name + StringTable.Fragment326();
                    break;
                case ModelViewer.DrawEnum.Z:
                    label = StringTable.Fragment327() + name + StringTable.Fragment328();
                    break;
            }
            label += StringTable.Fragment329();
            label += ExtEnumText.ToText(drawType);
            graphics.DrawString(label, ModelViewer.LabelFont, ModelViewer.LabelBrush, new PointF(30f, 20f));
        }

        /// <summary>
        /// Stores the new picture centre in pixels and sets NeedsRedraw, so that the invalidated
        /// paint refits the model to the new size.
        /// </summary>
        internal static void OnPictureResize(object sender, EventArgs e, PictureBox picture, ModelViewer.ViewState view)
        {
            view.CenterX = picture.ClientSize.Width / 2;
            view.CenterY = picture.ClientSize.Height / 2;
            view.NeedsRedraw = true;
            picture.Invalidate();
        }


        /// <summary>
        /// First resets the preset angles, with NeedsRedraw true, and repaints synchronously, which
        /// refits the bounds. It then raises Scale by 1 percent, so each pixel covers 1 percent
        /// more model units (10 becomes 10.1). MinX and MaxY stay put, so the image is scaled about
        /// the top-left corner. The second Refresh runs with NeedsRedraw false, keeping that scale.
        /// </summary>
        internal static void OnZoomIn(object sender, EventArgs e, PictureBox picture, ModelViewer.ViewState view, ref ModelViewer.ViewBounds bounds)
        {
            ModelViewer.ResetViewAngles(view.ViewAxis, ref view.RotationDegrees, out view.ElevationDegrees, out view.NeedsRedraw, out view.CenterX, out view.CenterY, picture);
            picture.Refresh();
            bounds.Scale += bounds.Scale / 100.0;
            view.NeedsRedraw = false;
            picture.Refresh();
        }

        /// <summary>
        /// A left click without Ctrl selects a member (Ctrl with the left button is rotation).
        /// clickedSirbim chooses between sirbimMembers and acMembers. The member index is found by geometry, so the first
        /// geometrically equal member is used. sectionViewSelected decides whether to jump to the summary row,
        /// matched by code and floor, or to the detail change row, which must be visible.
        /// </summary>
        internal static void OnMouseClickSelect(object sender, MouseEventArgs e, PictureBox sirbimPicture, PictureBox acPicture, ModelViewer.ViewState view, ModelViewer.ViewBounds bounds, System.Collections.Generic.List<ModelViewer.Element> sirbimMembers, System.Collections.Generic.List<ModelViewer.Element> acMembers, bool clickedSirbim, bool sectionViewSelected, FrmDiffConfirm form)
        {
            ModelViewer.ClickContext context = new ModelViewer.ClickContext();
            context.clickSirFlg = clickedSirbim;
            // Ctrl with the left button belongs to rotation, and every other button is ignored.
            if (e.Button != MouseButtons.Left || Control.ModifierKeys == Keys.Control)
            {
                return;
            }
            Vector3 clickPoint = new Vector3(e.X, e.Y, 0.0);
            System.Collections.Generic.List<ModelViewer.Element> clickedMembers = context.clickSirFlg ? sirbimMembers : acMembers;
            // The test uses the picture's last rendered ViewMatrix together with the bounds passed
            // in, so the caller must pass the bounds of the clicked picture.
            if (ModelViewer.HitTestElement(clickPoint, clickedMembers, out context.ClickedElement, view.ViewAxis, view.SelectedName, view.ViewMatrix, bounds))
            {
                // The index is found by geometry, so when several members share geometry the first
                // one's index is used. MatchesIndex receives this index and the list flag.
                context.ClickPtIndex = clickedMembers.FindIndex(context.MatchesClickedElement);
                if (sectionViewSelected)
                {
                    // The record index is used directly as the sheet row, so the records and the
                    // sheet rows must stay in the same order.
                    int sectionRow = DiffRecords.BuzaiRecords.FindIndex(context.MatchesSelectedPoint);
                    if (sectionRow != -1)
                    {
                        SpreadHelpers.ShowSectionDetail(sectionRow, form.summarySheet, form.headerSheet);
                        form.headerSpread.ActiveSheet.SetActiveCell(sectionRow, 0);
                    }
                }
                else
                {
                    // Hidden detail rows are not activated, even when a matching change exists.
                    int changeRow = DiffRecords.ChangeRecords.FindIndex(context.MatchesSelectedRow);
                    if (changeRow > -1 && form.detailSheet.Rows[changeRow].Visible)
                    {
                        SpreadHelpers.ShowChangeDetail(changeRow, form.summarySheet, form.detailSheet);
                        form.detailSheet.SetActiveCell(changeRow, 0);
                    }
                }
                // Both pictures repaint so that any highlight set by the spread helpers shows on
                // each.
                sirbimPicture.Refresh();
                acPicture.Refresh();
            }
        }
        internal static void OnMouseWheelZoom(object sender, MouseEventArgs e, ModelViewer.ViewState view, ModelViewer.DragState drag, PictureBox picture, ref ModelViewer.ViewBounds bounds)
        {
            // The old scale is kept because the cursor shift below is measured with it.
            double oldScale = bounds.Scale;
            // centerPixelX and centerPixelY are the pixel position of CenterX/CenterY, which holds the model-space
            // centre after a previous zoom or pan.
            double centerPixelX = (view.CenterX - bounds.MinX) / bounds.Scale;
            double centerPixelY = -(view.CenterY - bounds.MaxY) / bounds.Scale;
            // The cursor's offset in pixels from the centre pixel.
            double cursorOffsetX = drag.CursorX - centerPixelX;
            double cursorOffsetY = drag.CursorY - centerPixelY;

            // Scrolling down increases Scale by 10 percent, showing more model. Scrolling up, or a
            // zero delta, decreases it by 10 percent. For example, 10 becomes 11 or 9.
            if (e.Delta < 0)
            {
                bounds.Scale += bounds.Scale / 10.0;
            }
            else if (e.Delta >= 0)
            {
                bounds.Scale -= bounds.Scale / 10.0;
            }
            // The bounds are rebuilt around the old midpoint at the new scale, keeping the
            // picture's aspect ratio.
            view.ViewWidth = bounds.Scale * picture.ClientSize.Width;
            view.ViewHeight = bounds.Scale * picture.ClientSize.Height;
            double midX = (bounds.MinX + bounds.MaxX) / 2.0;
            double midY = (bounds.MinY + bounds.MaxY) / 2.0;
            bounds.MinX = midX - view.ViewWidth / 2.0;
            bounds.MaxX = midX + view.ViewWidth / 2.0;
            bounds.MinY = midY - view.ViewHeight / 2.0;
            bounds.MaxY = midY + view.ViewHeight / 2.0;
            // The view then slides by a tenth of the cursor's offset at the old scale: toward the
            // cursor when zooming in and away from it when zooming out. For example, a cursor 100
            // px right of centre with an old scale of 10 shifts the view by 100 model units.
            if (e.Delta >= 0)
            {
                bounds.MinX += cursorOffsetX * oldScale / 10.0;
                bounds.MinY -= cursorOffsetY * oldScale / 10.0;
                bounds.MaxX += cursorOffsetX * oldScale / 10.0;
                bounds.MaxY -= cursorOffsetY * oldScale / 10.0;
            }
            else if (e.Delta < 0)
            {
                bounds.MinX -= cursorOffsetX * oldScale / 10.0;
                bounds.MinY += cursorOffsetY * oldScale / 10.0;
                bounds.MaxX -= cursorOffsetX * oldScale / 10.0;
                bounds.MaxY += cursorOffsetY * oldScale / 10.0;
            }
            // The centre is stored in view-space units here, unlike the pixel values written on
            // resize.
            view.CenterX = (bounds.MinX + bounds.MaxX) / 2.0;
            view.CenterY = (bounds.MinY + bounds.MaxY) / 2.0;
            // With NeedsRedraw false, the paint uses these bounds instead of refitting.
            view.NeedsRedraw = false;
            picture.Invalidate();
        }
        /// <summary>
        /// Middle button starts a pan. Right button, or Ctrl with the left button, records the
        /// start point and snapshots the current angles as the rotate baseline.
        /// </summary>
        internal static void OnMouseDownStart(object sender, MouseEventArgs e, ModelViewer.ViewState view, ModelViewer.DragState drag, PictureBox picture)
        {
            if (e.Button == MouseButtons.Middle)
            {
                drag.DragStartX = e.X;
                drag.DragStartY = e.Y;
            }
            else if (e.Button == MouseButtons.Right || (e.Button == MouseButtons.Left && Control.ModifierKeys == Keys.Control))
            {
                drag.DragStartX = e.X;
                drag.DragStartY = e.Y;
                view.LastRotation = view.RotationDegrees;
                view.LastElevation = view.ElevationDegrees;
            }
            // The repaint keeps the current bounds.
            view.NeedsRedraw = false;
            picture.Invalidate();
        }
        internal static void OnMouseMovePan(object sender, MouseEventArgs e, ModelViewer.ViewState view, ModelViewer.DragState drag, PictureBox picture, ref ModelViewer.ViewBounds bounds)
        {
            // Recorded on every move, with or without a button held, for use by wheel zoom.
            drag.CursorX = e.X;
            drag.CursorY = e.Y;
            if (e.Button == MouseButtons.Middle)
            {
                // Mouse positions are whole pixels, so any movement of at least 1 px passes this
                // test.
                if (Math.Abs(drag.DragStartX - e.X) >= 0.003937007874015748 || Math.Abs(drag.DragStartY - e.Y) >= 0.003937007874015748)
                {
                    // X is negated so that dragging right lowers MinX and the model follows the
                    // cursor. Y is not negated because pixel y grows downward while view Y grows
                    // upward. For example, a 10 px right drag at Scale 10 shifts the bounds by
                    // -100 in X.
                    double deltaX = -(e.X - drag.DragStartX);
                    double deltaY = e.Y - drag.DragStartY;
                    double shiftX = deltaX * bounds.Scale;
                    double shiftY = deltaY * bounds.Scale;
                    bounds.MinX += shiftX;
                    bounds.MinY += shiftY;
                    bounds.MaxX += shiftX;
                    bounds.MaxY += shiftY;
                    view.CenterX = (bounds.MinX + bounds.MaxX) / 2.0;
                    view.CenterY = (bounds.MinY + bounds.MaxY) / 2.0;
                    view.NeedsRedraw = false;
                    picture.Invalidate();
                    // The start resets to the current position, so the next move pans only by its
                    // own movement.
                    drag.DragStartX = e.X;
                    drag.DragStartY = e.Y;
                }
            }

            else
            {
                if (e.Button == MouseButtons.Left && Control.ModifierKeys == Keys.Control)
                {
                    // One degree per pixel: dragging 30 px right lowers the rotation by 30, and
                    // dragging down raises the elevation.
                    view.RotationDegrees -= e.X - (int)drag.DragStartX;
                    view.ElevationDegrees += e.Y - (int)drag.DragStartY;
                    // Rotation wraps into 0 to 360 and elevation into -360 to 360.
                    // ComputeViewMatrices handles the rest of the folding.
                    while (view.RotationDegrees < 0.0)
                    {
                        view.RotationDegrees += 360.0;
                    }
                    while (view.RotationDegrees > 360.0)
                    {
                        view.RotationDegrees -= 360.0;
                    }
                    while (view.ElevationDegrees < -360)
                    {
                        view.ElevationDegrees += 360;
                    }
                    while (view.ElevationDegrees > 360)
                    {
                        view.ElevationDegrees -= 360;
                    }
                    // A repaint happens only once either angle differs by at least 1 degree from
                    // the last applied value. Only then are the baseline and start point reset.
                    if (Math.Abs(view.LastRotation - view.RotationDegrees) >= 1.0 | Math.Abs((double)view.LastElevation - view.ElevationDegrees) >= 1.0)
                    {
                        view.NeedsRedraw = false;
                        picture.Invalidate();
                        view.LastRotation = view.RotationDegrees;
                        view.LastElevation = view.ElevationDegrees;
                        drag.DragStartX = e.X;
                        drag.DragStartY = e.Y;
                    }
                }
            }

        }

        /// <summary>
        /// Sets pixel units on the paint surface and stores it in Canvas for RenderViewCore. Any
        /// exception during rendering is caught and dropped, for example the
        /// InvalidOperationException that Max throws when no member passes the view filter, so that
        /// paint leaves whatever was drawn so far.
        /// </summary>
        internal static void RenderView(Graphics graphics, ModelViewer.ViewState view, System.Collections.Generic.List<ModelViewer.Element> members, PictureBox picture, ref ModelViewer.ViewBounds bounds, EnumDrawType drawType)
        {
            graphics.PageUnit = GraphicsUnit.Pixel;
            view.Canvas = graphics;
            try
            {
                ModelViewer.RenderViewCore(picture, view, members, ref bounds, drawType, null, 0, 0);
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// With a null Graphics it draws on view.Canvas at the picture's client size. A caller can
        /// instead pass another surface and explicit dimensions, where 0 means use the picture's
        /// size.
        /// </summary>
        internal static void RenderViewCore(PictureBox picture, ModelViewer.ViewState view, System.Collections.Generic.List<ModelViewer.Element> members, ref ModelViewer.ViewBounds bounds, EnumDrawType drawType, Graphics graphics = null, int width = 0, int height = 0)
        {
            bool useCanvas = graphics == null;
            if (width == 0)
            {
                width = picture.ClientSize.Width;
            }
            if (height == 0)
            {
                height = picture.ClientSize.Height;
            }
            if (useCanvas)
            {
                graphics = view.Canvas;
            }
            double[,] viewMatrix;
            double[,] axisMatrix;
            // The camera is rebuilt on every paint from the current angles and filter, so changing
            // ViewState and invalidating is enough to update the view.
            ModelViewer.ComputeViewMatrices(view.RotationDegrees, view.ElevationDegrees, out viewMatrix, out axisMatrix, members, view.ViewAxis, view.SelectedName);
            // Stored for OnMouseClickSelect, so that hit testing uses the same projection as this
            // paint.
            view.ViewMatrix = viewMatrix;
            Vector3 minPoint;
            Vector3 maxPoint;
            ModelViewer.ComputeBounds(members, out minPoint, out maxPoint, viewMatrix);
            // Bounds are refitted only while NeedsRedraw is true. Otherwise the bounds from pan or
            // zoom are kept.
            ModelViewer.FitBoundsToView(maxPoint, minPoint, ref view.CenterX, ref view.CenterY, ref view.ViewWidth, ref view.ViewHeight, width, height, view.NeedsRedraw, ref bounds);
            // The axis glyph is drawn before the members, so members paint over it.
            ModelViewer.DrawOrientationAxes(graphics, bounds, viewMatrix, axisMatrix, width);
            ModelViewer.DrawViewLabel(graphics, view.ViewAxis, view.SelectedName, drawType);
            ModelViewer.DrawElements(graphics, view, viewMatrix, bounds, members);
            // A 1 px frame, inset by one so that its right and bottom edges land inside the
            // surface.
            graphics.DrawRectangle(ModelViewer.FramePen, new Rectangle(0, 0, width - 1, height - 1));
            if (useCanvas)
            {
                view.Canvas = graphics;
            }
        }
        /// <summary>
        /// A member is drawn and hit-testable only when it is checked and passes the same axis and
        /// name test as MatchesViewFilter.
        /// </summary>
        internal static bool IsVisibleInView(ModelViewer.Element element, ModelViewer.DrawEnum axis, string name)
        {
            if (!element.IsChecked)
            {
                return false;
            }
            switch (axis)
            {
                case ModelViewer.DrawEnum.全体:
                    return true;
                case ModelViewer.DrawEnum.Z:
                    return element.FloorName == name;
                case ModelViewer.DrawEnum.X:
                    return element.FramesX.Contains(name);
                case ModelViewer.DrawEnum.Y:
                    return element.FramesY.Contains(name);
                default:
                    return true;
            }
        }

        /// <summary>
        /// Restores the preset angles for the axis and sets needsRedraw, so the next paint refits.
        /// The centre is computed by integer division, so a width of 801 gives 400.
        /// </summary>
        internal static void ResetViewAngles(ModelViewer.DrawEnum axis, ref double rotation, out int elevation, out bool needsRedraw, out double centerX, out double centerY, PictureBox picture)
        {
            rotation = ModelViewer.GetViewAngle(axis);
            elevation = ModelViewer.GetViewTilt(axis);
            centerX = picture.ClientSize.Width / 2;
            centerY = picture.ClientSize.Height / 2;
            needsRedraw = true;
        }
        /// <summary>
        /// Preset rotations in degrees: 全体 gets an oblique 240, X looks along world X (0), Y along
        /// world Y (90), and Z uses 270, which together with the 90 tilt from GetViewTilt gives a
        /// plan view with X to the right.
        /// </summary>
        internal static double GetViewAngle(ModelViewer.DrawEnum axis)
        {
            switch (axis)
            {
                case ModelViewer.DrawEnum.全体:
                    return 240.0;
                case ModelViewer.DrawEnum.X:
                    return 0.0;
                case ModelViewer.DrawEnum.Y:
                    return 90.0;
                case ModelViewer.DrawEnum.Z:
                    return 270.0;
                default:
                    return 240.0;
            }
        }
        internal static int GetViewTilt(ModelViewer.DrawEnum axis)
        {
            switch (axis)
            {
                case ModelViewer.DrawEnum.全体:
                    return 30;
                case ModelViewer.DrawEnum.X:
                case ModelViewer.DrawEnum.Y:
                    return 0;
                case ModelViewer.DrawEnum.Z:
                    return 90;
                default:
                    return 30;
            }
        }

        /// <summary>
        /// Refresh paints synchronously with NeedsRedraw set, so the picture is refitted before
        /// this returns.
        /// </summary>
        internal static void ResetView(PictureBox picture, ModelViewer.ViewState view)
        {
            ModelViewer.ResetViewAngles(view.ViewAxis, ref view.RotationDegrees, out view.ElevationDegrees, out view.NeedsRedraw, out view.CenterX, out view.CenterY, picture);
            picture.Refresh();
        }
        /// <summary>
        /// Rebuilds the view tree from scratch as four top-level nodes: a bold root for the whole
        /// model, then the source names, X frames and Y frames, each under its own header in list
        /// order. The root starts selected and everything expanded.
        /// </summary>
        internal static void BuildFrameTree(TreeView tree, System.Collections.Generic.List<string> frameXNames, System.Collections.Generic.List<string> frameYNames, System.Collections.Generic.List<string> sourceNames)
        {
            ModelViewer.NodeBuilder builder = new ModelViewer.NodeBuilder();

            tree.Nodes.Clear();

            TreeNode rootNode = new TreeNode(StringTable.Fragment196());

            tree.Nodes.Add(rootNode);

            ModelViewer.BoldNode(tree, rootNode);

            // The builder's parent nodes must be set before each ForEach, since its Add methods
            // append to them.
            builder.nodeSou = new TreeNode(StringTable.Fragment199());
            sourceNames.ForEach(new Action<string>(builder.AddSourceNode));

            tree.Nodes.Add(builder.nodeSou);

            builder.nodeFrameX = new TreeNode(StringTable.Fragment322());

            frameXNames.ForEach(new Action<string>(builder.AddFrameXNode));
            tree.Nodes.Add(builder.nodeFrameX);

            builder.nodeFrameY = new TreeNode(StringTable.Fragment323());
            frameYNames.ForEach(new Action<string>(builder.AddFrameYNode));

            tree.Nodes.Add(builder.nodeFrameY);

            tree.SelectedNode = tree.Nodes[0];
            tree.ExpandAll();

            tree.Nodes[0].EnsureVisible();
        }
        internal static void BoldNode(TreeView tree, TreeNode node)
        {
            node.NodeFont = new Font(tree.Font, FontStyle.Bold);

            node.Text = node.Text;
        }

        /// <summary>
        /// Maps a clicked tree node to a view filter: the root selects 全体, and a child selects Z, X
        /// or Y according to its header, with the node text as SelectedName. Both pictures are then
        /// reset to that axis's preset camera and refitted.
        /// </summary>
        internal static void OnTreeNodeClick(TreeNodeMouseClickEventArgs e, ref ModelViewer.ViewState view, TreeView tree, PictureBox sirbimPicture, PictureBox acPicture)
        {
            if (e.Node.Text == null)
            {
                return;
            }
            // Clicks on the three group headers change nothing.
            if (e.Node.Text == StringTable.Fragment199() || e.Node.Text == StringTable.Fragment322() || e.Node.Text == StringTable.Fragment323())
            {
                return;
            }

            // Resets fonts to regular down to four levels deep before bolding only the clicked
            // node.
            foreach (TreeNode treeNode in tree.Nodes)
            {
                treeNode.NodeFont = new Font(tree.Font, FontStyle.Regular);
                foreach (TreeNode treeNode2 in treeNode.Nodes)
                {
                    treeNode2.NodeFont = new Font(tree.Font, FontStyle.Regular);
                    foreach (TreeNode treeNode3 in treeNode2.Nodes)
                    {
                        treeNode3.NodeFont = new Font(tree.Font, FontStyle.Regular);
                        foreach (object obj in treeNode3.Nodes)
                        {
                            TreeNode treeNode4 = (TreeNode)obj;
                            treeNode4.NodeFont = new Font(tree.Font, FontStyle.Regular);
                        }
                    }
                }
            }
            ModelViewer.BoldNode(tree, e.Node);
            // Selecting the root leaves SelectedName unchanged, which the 全体 filter ignores.
            if (e.Node.Text == StringTable.Fragment196())
            {
                view.ViewAxis = ModelViewer.DrawEnum.全体;
            }
            else
            {
                // Only the root and the headers are top-level, and both are handled above, so
                // every node reaching here has a parent. A parent matching no header keeps the old
                // axis but still updates the name.
                string parentText = e.Node.Parent.Text;
                if (parentText == StringTable.Fragment199())
                {
                    view.ViewAxis = ModelViewer.DrawEnum.Z;
                }
                else if (parentText == StringTable.Fragment322())
                {
                    view.ViewAxis = ModelViewer.DrawEnum.X;
                }
                else if (parentText == StringTable.Fragment323())
                {
                    view.ViewAxis = ModelViewer.DrawEnum.Y;
                }
                view.SelectedName = e.Node.Text;
            }
            ModelViewer.ResetView(sirbimPicture, view);
            ModelViewer.ResetView(acPicture, view);
        }
        /// <summary>
        /// Rebuilds the check tree: a root node whose type children cover members on any floor,
        /// then one node per floor labelled with a prefix and suffix around the floor name. Every
        /// node starts checked, and a type node appears only if some member of that type exists on
        /// that floor.
        /// </summary>
        internal static void BuildElementTree(TreeView tree, System.Collections.Generic.List<ModelViewer.Element> members, System.Collections.Generic.List<string> floorNames)
        {
            tree.Nodes.Clear();
            TreeNode rootNode = new TreeNode(StringTable.Fragment206())
            {
                Checked = true
            };
            // An empty floor name makes FloorFilter match every floor.
            ModelViewer.AddBuzaiTypeNodes(rootNode, members, "");
            tree.Nodes.Add(rootNode);
            foreach (string floorName in floorNames)
            {
                TreeNode floorNode = new TreeNode(StringTable.Fragment320() + floorName + StringTable.Fragment321())
                {
                    Checked = true
                };
                ModelViewer.AddBuzaiTypeNodes(floorNode, members, floorName);
                tree.Nodes.Add(floorNode);
            }
            tree.SelectedNode = tree.Nodes[0];
            tree.ExpandAll();
            tree.Nodes[0].EnsureVisible();
        }
        /// <summary>
        /// Adds one checked child per type present, in a fixed order. Node text comes from
        /// ExtEnumText.ToText, the same text CheckFilter compares, so the two must stay in step.
        /// </summary>
        private static void AddBuzaiTypeNodes(TreeNode parent, System.Collections.Generic.List<ModelViewer.Element> members, string floorName = "")
        {
            ModelViewer.FloorFilter filter = new ModelViewer.FloorFilter();

            filter.floor_name = floorName;

            if (members.Any(filter.IsColumnOnFloor))
            {
                TreeNode treeNode = new TreeNode(ExtEnumText.ToText(EnumBuzaiType.柱))
                {
                    Checked = true
                };
                parent.Nodes.Add(treeNode);
            }

            if (members.Any(filter.IsBeamOnFloor))
            {
                TreeNode treeNode = new TreeNode(ExtEnumText.ToText(EnumBuzaiType.梁))
                {
                    Checked = true
                };
                parent.Nodes.Add(treeNode);
            }
            if (members.Any(filter.IsSubBeamOnFloor))
            {
                TreeNode treeNode2 = new TreeNode(ExtEnumText.ToText(EnumBuzaiType.小梁))
                {
                    Checked = true
                };
                parent.Nodes.Add(treeNode2);
            }
            if (members.Any(filter.IsBraceOnFloor))
            {
                TreeNode treeNode3 = new TreeNode(ExtEnumText.ToText(EnumBuzaiType.ブレース))
                {
                    Checked = true
                };
                parent.Nodes.Add(treeNode3);
            }
            if (members.Any(filter.IsWallOnFloor))
            {
                TreeNode treeNode4 = new TreeNode(ExtEnumText.ToText(EnumBuzaiType.壁))
                {
                    Checked = true
                };
                parent.Nodes.Add(treeNode4);
            }
            if (members.Any(filter.IsSlabOnFloor))
            {
                TreeNode treeNode5 = new TreeNode(ExtEnumText.ToText(EnumBuzaiType.スラブ))
                {
                    Checked = true
                };
                parent.Nodes.Add(treeNode5);
            }

            if (members.Any(filter.IsFoundationOnFloor))
            {
                TreeNode treeNode6 = new TreeNode(ExtEnumText.ToText(EnumBuzaiType.基礎))
                {
                    Checked = true
                };
                parent.Nodes.Add(treeNode6);
            }
        }
        internal static void SyncCheckedMembers(bool isChecked, System.Collections.Generic.List<ModelViewer.Element> sirbimMembers, System.Collections.Generic.List<ModelViewer.Element> acMembers)
        {
        }
        /// <summary>
        /// Sets IsChecked on every member in both lists whose type text equals buzaiName and whose
        /// FloorName equals floorName exactly, so the two pictures stay in step. Nothing is
        /// repainted here.
        /// </summary>
        internal static void ApplyElementCheck(string floorName, string buzaiName, bool isChecked, System.Collections.Generic.List<ModelViewer.Element> sirbimMembers, System.Collections.Generic.List<ModelViewer.Element> acMembers)
        {
            ModelViewer.CheckFilter filter = new ModelViewer.CheckFilter();
            filter.buzai = buzaiName;
            filter.FloorName = floorName;
            filter.CheckFlg = isChecked;
            // The matches are copied into a list first and then updated.
            sirbimMembers.Where(new Func<ModelViewer.Element, bool>(filter.MatchesTypeAndFloor)).ToList<ModelViewer.Element>().ForEach(new Action<ModelViewer.Element>(filter.ApplyCheck));
            acMembers.Where(new Func<ModelViewer.Element, bool>(filter.MatchesTypeAndFloor)).ToList<ModelViewer.Element>().ForEach(new Action<ModelViewer.Element>(filter.ApplyCheck));
        }
        /// <summary>
        /// Floor node labels wrap the floor name in a prefix and suffix; these are stripped so the
        /// name matches FloorName. Text without both is passed through unchanged, which means a
        /// root label matches no floor.
        /// </summary>
        internal static void ApplyCheckForNodeText(string floorText, string buzaiName, bool isChecked, System.Collections.Generic.List<ModelViewer.Element> sirbimMembers, System.Collections.Generic.List<ModelViewer.Element> acMembers)
        {
            if (floorText.StartsWith(StringTable.Fragment320()) && floorText.EndsWith(StringTable.Fragment321()))
            {
                floorText = floorText.Remove(0, StringTable.Fragment320().Length);
                // The prefix is removed first, then the suffix from the end of the shortened
                // string.
                floorText = floorText.Remove(floorText.Length - StringTable.Fragment321().Length);
            }
            ModelViewer.ApplyElementCheck(floorText, buzaiName, isChecked, sirbimMembers, acMembers);
        }
        /// <summary>
        /// Copies this node's Checked state to every descendant, depth first. Each assignment can
        /// raise the TreeView's check events, so handlers of those events run once per descendant.
        /// </summary>
        internal static void SetChildrenChecked(TreeNode node)
        {
            if (node.Nodes == null || node.Nodes.Count == 0)
            {
                return;
            }
            checked
            {
                int lastIndex = node.Nodes.Count - 1;

                int index = 0;

                while (true)
                {
                    if (index > lastIndex)
                    {
                        break;
                    }
                    node.Nodes[index].Checked = node.Checked;
                    ModelViewer.SetChildrenChecked(node.Nodes[index]);
                    index++;
                }
            }
        }
        /// <summary>
        /// Walks from the node's parent up to the root and recomputes each parent's check from its
        /// direct children: no child checked unchecks it, all checked checks it, and some checked
        /// checks it and tints it with PartialCheckColor. For example, 2 of 3 children checked
        /// gives a checked, light-gray parent.
        /// </summary>
        internal static void UpdateParentCheck(TreeNode node)
        {
            if (node.Parent != null)
            {
                // The tint is cleared first, so only a partial state leaves it set.
                node.Parent.BackColor = Color.White;
                int checkedCount = ModelViewer.CountCheckedChildren(node.Parent);
                if (checkedCount == 0)
                {
                    node.Parent.Checked = false;
                }
                else if (checkedCount == node.Parent.Nodes.Count)
                {
                    node.Parent.Checked = true;
                }
                else
                {
                    node.Parent.Checked = true;
                    node.Parent.BackColor = ModelViewer.PartialCheckColor;
                }
                ModelViewer.UpdateParentCheck(node.Parent);
            }
        }
        /// <summary>
        /// Counts direct children only, not deeper descendants.
        /// </summary>
        internal static int CountCheckedChildren(TreeNode node)
        {
            int count = 0;
            int lastIndex = node.Nodes.Count - 1;
            checked
            {
                for (int i = 0; i <= lastIndex; i++)
                {
                    if (node.Nodes[i].Checked)
                    {
                        count++;
                    }
                }
                return count;
            }
        }
        /// <summary>
        /// Follows Parent links to the top-level node and returns its text. For a type node under a
        /// floor, this is the floor label.
        /// </summary>
        internal static string GetRootNodeText(TreeNode node)
        {
            if (node.Parent != null)
            {
                return ModelViewer.GetRootNodeText(node.Parent);
            }
            return node.Text;
        }
        private static System.Drawing.Color PartialCheckColor = System.Drawing.Color.LightGray;
        /// <summary>
        /// Recomputes each member's colour from its Type in both lists. Highlight state is left
        /// unchanged.
        /// </summary>
        internal static void RefreshElementColors()
        {
            Members.ForEach(new System.Action<ModelViewer.Element>(ModelViewer.Accessors.Instance.UpdateColorOf));

            SecondaryMembers.ForEach(new System.Action<ModelViewer.Element>(ModelViewer.Accessors.Instance.UpdateColorOf));
        }


        /// <summary>
        /// Clears IsHighlighted on every member of both lists. Callers repaint afterwards if
        /// needed.
        /// </summary>
        internal static void ClearHighlights()
        {
            Members.ForEach(new System.Action<ModelViewer.Element>(ModelViewer.Accessors.Instance.ClearHighlight));


            SecondaryMembers.ForEach(new System.Action<ModelViewer.Element>(ModelViewer.Accessors.Instance.ClearHighlight));


        }
        /// <summary>
        /// Carries the axis and name into GetCenterOfElements' query.
        /// </summary>
        private sealed class ElementFilter
        {
            public ModelViewer.DrawEnum SelFrmXYZ;

            public string SelectedName;

            internal bool MatchesFilter(ModelViewer.Element c)
            {
                return ModelViewer.MatchesViewFilter(c, this.SelFrmXYZ, this.SelectedName);
            }
        }
        /// <summary>
        /// Stateless helpers used as LINQ selectors and ForEach actions through the single shared
        /// instance.
        /// </summary>
        private sealed class Accessors
        {
            public static readonly ModelViewer.Accessors Instance = new ModelViewer.Accessors();


            /// <summary>
            /// Min and Max here throw InvalidOperationException for a member with no points.
            /// </summary>
            internal double GetMaxXOfElement(ModelViewer.Element e)
            {
                return e.Points.Max((Vector3 p) => Instance.GetX(p));
            }

            internal double GetX(Vector3 e)
            {
                return e.X;
            }

            internal double GetMaxYOfElement(ModelViewer.Element e)
            {
                return e.Points.Max((Vector3 p) => Instance.GetY(p));
            }

            internal double GetY(Vector3 e)
            {
                return e.Y;
            }

            internal double GetMaxZOfElement(ModelViewer.Element e)
            {
                return e.Points.Max((Vector3 p) => Instance.GetZ(p));
            }

            internal double GetZ(Vector3 e)
            {
                return e.Z;
            }

            internal double GetMinXOfElement(ModelViewer.Element e)
            {
                return e.Points.Min((Vector3 p) => Instance.GetX(p));
            }

            internal double GetMinYOfElement(ModelViewer.Element e)
            {
                return e.Points.Min((Vector3 p) => Instance.GetY(p));
            }

            internal double GetMinZOfElement(ModelViewer.Element e)
            {
                return e.Points.Min((Vector3 p) => Instance.GetZ(p));
            }

            internal bool IsPlaneElement(ModelViewer.Element e)
            {
                return e.IsMen;
            }

            internal bool IsLineElement(ModelViewer.Element e)
            {
                return e.IsSen;
            }

            internal bool IsPointElement(ModelViewer.Element e)
            {
                return e.IsTen;
            }

            internal PointF ToPointF(Vector3 e)
            {
                return e.ToPointF();
            }

            internal void UpdateColorOf(ModelViewer.Element e)
            {
                e.UpdateColor();
            }

            internal void ClearHighlight(ModelViewer.Element e)
            {
                e.IsHighlighted = false;
            }
        }

        private sealed class PointTransform
        {
            public double[,] Qmat;

            internal Vector3 TransformPoint(Vector3 c)
            {
                return ModelViewer.TransformPoint(c, this.Qmat);
            }
        }

        /// <summary>
        /// Hit-test predicates, one per shape kind, each also requiring IsVisibleInView.
        /// </summary>
        private sealed class SelectionFilters
        {

            public ModelViewer.DrawEnum SelFrmXYZ;


            public string SelectedName;


            internal bool IsPointInSelection(ModelViewer.Element c)
            {
                return c.IsTen && ModelViewer.IsVisibleInView(c, this.SelFrmXYZ, this.SelectedName);
            }


            internal bool IsLineInSelection(ModelViewer.Element c)
            {
                return c.IsSen && ModelViewer.IsVisibleInView(c, this.SelFrmXYZ, this.SelectedName);
            }


            internal bool IsPlaneInSelection(ModelViewer.Element c)
            {
                return c.IsMen && ModelViewer.IsVisibleInView(c, this.SelFrmXYZ, this.SelectedName);
            }
        }
        /// <summary>
        /// Shared state for the click predicates. HitTestElement fills ClickedElement through its
        /// out parameter, and ClickPtIndex must be set before MatchesSelectedRow runs.
        /// </summary>
        private sealed class ClickContext
        {

            public ModelViewer.Element ClickedElement;


            public int ClickPtIndex;


            public bool clickSirFlg;


            internal bool MatchesClickedElement(ModelViewer.Element c)
            {
                return c.IsSameGeometry(this.ClickedElement);
            }


            /// <summary>
            /// A summary record matches when its suffix equals the member's ReferenceCode and its
            /// prefix equals the member's FloorName.
            /// </summary>
            internal bool MatchesSelectedPoint(DiffRecords.BuzaiRecord c)
            {
                return c.TypeSuffix == this.ClickedElement.ReferenceCode && c.TypePrefix == this.ClickedElement.FloorName;
            }


            /// <summary>
            /// The index is meaningful only together with clickSirFlg, which says which member list
            /// it came from.
            /// </summary>
            internal bool MatchesSelectedRow(DiffRecords.BuzaiChange c)
            {
                return c.MatchesIndex(this.ClickPtIndex, this.clickSirFlg);
            }
        }
        /// <summary>
        /// Holds the three parent nodes for the ForEach callbacks in BuildFrameTree.
        /// </summary>
        private sealed class NodeBuilder
        {

            public TreeNode nodeSou;


            public TreeNode nodeFrameX;


            public TreeNode nodeFrameY;


            internal void AddSourceNode(string c)
            {
                this.nodeSou.Nodes.Add(c);
            }


            internal void AddFrameXNode(string c)
            {
                this.nodeFrameX.Nodes.Add(c);
            }


            internal void AddFrameYNode(string c)
            {
                this.nodeFrameY.Nodes.Add(c);
            }
        }
        private sealed class FloorFilter
        {

            public string floor_name;


            /// <summary>
            /// An empty floor_name matches any floor, which is how the root node of the check tree
            /// collects every type.
            /// </summary>
            internal bool MatchesFloor(string f)
            {
                return this.floor_name == "" || this.floor_name == f;
            }


            internal bool IsColumnOnFloor(ModelViewer.Element f)
            {
                return f.Type == EnumBuzaiType.柱 && this.MatchesFloor(f.FloorName);
            }


            internal bool IsBeamOnFloor(ModelViewer.Element f)
            {
                return f.Type == EnumBuzaiType.梁 && this.MatchesFloor(f.FloorName);
            }


            internal bool IsSubBeamOnFloor(ModelViewer.Element f)
            {
                return f.Type == EnumBuzaiType.小梁 && this.MatchesFloor(f.FloorName);
            }


            internal bool IsBraceOnFloor(ModelViewer.Element f)
            {
                return f.Type == EnumBuzaiType.ブレース && this.MatchesFloor(f.FloorName);
            }


            internal bool IsWallOnFloor(ModelViewer.Element f)
            {
                return f.Type == EnumBuzaiType.壁 && this.MatchesFloor(f.FloorName);
            }


            internal bool IsSlabOnFloor(ModelViewer.Element f)
            {
                return f.Type == EnumBuzaiType.スラブ && this.MatchesFloor(f.FloorName);
            }


            internal bool IsFoundationOnFloor(ModelViewer.Element f)
            {
                return f.Type == EnumBuzaiType.基礎 && this.MatchesFloor(f.FloorName);
            }
        }
        /// <summary>
        /// Unlike FloorFilter, an empty FloorName here matches only members whose FloorName is also
        /// empty.
        /// </summary>
        private sealed class CheckFilter
        {

            public string buzai;


            public string FloorName;


            public bool CheckFlg;


            /// <summary>
            /// The type is compared through its display text, so buzai must be exactly the text
            /// shown on the tree node.
            /// </summary>
            internal bool MatchesTypeAndFloor(ModelViewer.Element c)
            {
                return this.buzai == ExtEnumText.ToText(c.Type) && c.FloorName == this.FloorName;
            }


            internal void ApplyCheck(ModelViewer.Element c)
            {
                c.IsChecked = this.CheckFlg;
            }
        }
    }
}
