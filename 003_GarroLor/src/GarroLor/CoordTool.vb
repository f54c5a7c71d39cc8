' Supplies shared 2D and 3D geometry routines: small coordinate classes for points, vectors,
' segments, arcs, planes and boxes, plus Shared functions for distances, angles, intersections,
' rotations, clipping, polygon tests and areas, and a few rounding, string and swap helpers.
' Nearly every routine has a core form that takes raw Double coordinates with ByRef outputs, and
' thin overloads that unpack the classes, allocate the result and delegate to it. No state is
' shared beyond the tolerance constants EPS and Zgosa. Most array routines read from index 1 and
' ignore index 0. CalcUVNMatrix must build the matrix that Observation and InverseMatrix read.
Namespace GarroLor
Public Class CoordTool
    ''' <summary>
    ''' Absolute tolerance used by CalcPointIntoRegion, both to decide whether the ring is already
    ''' closed and to detect a point lying on an edge.
    ''' </summary>
    Public Const EPS As Double = 0.00001
    ''' <summary>
    ''' General small tolerance: it is added to caller tolerances in the 3D tests, serves as the
    ''' parallel cut-off in CalcCross and as the on-segment and on-plane limit in several checks,
    ''' and Line3D's slope tests widen their degree limits by it.
    ''' </summary>
    Public Const Zgosa As Double = 0.000001
    Public Const dZgosa As Double = 0.00001

    '-----------------------------------------------------------------------------
    '   平面座標系のデータ用構造
    '-----------------------------------------------------------------------------
    Public Class Point2D
        Public x As Double ' X座標
        Public y As Double ' Y座標

        Public Sub New()
            x = 0
            y = 0
        End Sub
        Public Sub New(ByVal px As Double, ByVal py As Double)
            x = px
            y = py
        End Sub
        ''' <summary>
        ''' Copies the coordinates, so later changes to p do not reach the new point.
        ''' </summary>
        Public Sub New(ByVal p As Point2D)
            x = p.x
            y = p.y
        End Sub
    End Class
    ''' <summary>
    ''' Direction holder used by the vector overload of CalcMove, which treats (x, y) as a direction
    ''' starting at the origin.
    ''' </summary>
    Public Class Vector2D
        Public x As Double ' X座標
        Public y As Double ' Y座標

        Public Sub New()
            x = 0
            y = 0
        End Sub
        Public Sub New(ByVal vx As Double, ByVal vy As Double)
            x = vx
            y = vy
        End Sub
    End Class
    Public Class Line2D
        ''' <summary>
        ''' Segment stored as a start (sx, sy) and an end (ex, ey); the 2D routines read these four
        ''' fields directly, and for LinePointDist the start-to-end direction decides the sign of
        ''' the distance.
        ''' </summary>
        Public sx As Double '開始座標 X
        Public sy As Double '開始座標 Y
        Public ex As Double '終了座標 X
        Public ey As Double '終了座標 Y

        Public Sub New()
            sx = 0
            sy = 0
            ex = 0
            ey = 0
        End Sub
        Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
            sx = x1
            sy = y1
            ex = x2
            ey = y2
        End Sub
        ''' <summary>
        ''' Copies the coordinates of both points, so the line does not follow later changes to
        ''' them.
        ''' </summary>
        Public Sub New(ByVal p1 As Point2D, ByVal p2 As Point2D)
            sx = p1.x
            sy = p1.y
            ex = p2.x
            ey = p2.y
        End Sub
    End Class
    Public Class Circle2D
        ''' <summary>
        ''' Circle or arc. When StartAngle and EndAngle are both zero, CircleAreaBox and
        ''' CalcCircleCircleCrossPoint treat it as a full circle. Otherwise the arc runs
        ''' counterclockwise from StartAngle to EndAngle in degrees, and it wraps past 0 when
        ''' StartAngle is the larger.
        ''' </summary>
        Public cx As Double '中心座標 X
        Public cy As Double '中心座標 Y
        Public r As Double '半径
        Public StartAngle As Double '開始角度
        Public EndAngle As Double '終了角度

        Public Sub New()
            cx = 0
            cy = 0
            r = 0
            StartAngle = 0
            EndAngle = 0
        End Sub
        ''' <summary>
        ''' Takes the centre, radius and start and end angles in degrees as given; nothing is
        ''' normalised into 0 to 360 here, and CircleAreaBox does that itself when it computes a
        ''' box.
        ''' </summary>
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal rr As Double, ByVal sr As Double, ByVal er As Double)
            cx = x
            cy = y
            r = rr
            StartAngle = sr
            EndAngle = er
        End Sub
        ''' <summary>
        ''' Builds the circle through a start, an end and a middle point. The centre and radius come
        ''' from CalcThreePointToCenterPoint, which works on coordinates rounded to one decimal.
        ''' Both angles are the 0 to 360 degree directions from the centre to the start and end
        ''' points. When the rounded points are collinear the helper returns False, and every field
        ''' keeps the zero set here, which other routines read as a full circle of radius zero.
        ''' </summary>
        Public Sub New(ByVal sx As Double, ByVal sy As Double, ByVal ex As Double, ByVal ey As Double, ByVal mx As Double, ByVal my As Double)
            cx = 0
            cy = 0
            r = 0
            StartAngle = 0
            EndAngle = 0

            Dim cx2, cy2, rr2 As Double
            If CalcThreePointToCenterPoint(sx, sy, ex, ey, mx, my, cx2, cy2, rr2) = True Then '3点から中心座標を求める
                cx = cx2
                cy = cy2
                r = rr2
                StartAngle = PointPointDegree360(cx2, cy2, sx, sy)
                EndAngle = PointPointDegree360(cx2, cy2, ex, ey)
            End If
        End Sub
        ''' <summary>
        ''' Same construction from Point2D arguments; midp is passed as the third point, so the
        ''' middle point only fixes which circle is used and plays no part in choosing the angles.
        ''' </summary>
        Public Sub New(ByVal sp As CoordTool.Point2D, ByVal ep As CoordTool.Point2D, midp As CoordTool.Point2D)
            cx = 0
            cy = 0
            r = 0
            StartAngle = 0
            EndAngle = 0

            Dim cx2, cy2, rr2 As Double
            If CalcThreePointToCenterPoint(sp.x, sp.y, ep.x, ep.y, midp.x, midp.y, cx2, cy2, rr2) = True Then '3点から中心座標を求める
                cx = cx2
                cy = cy2
                r = rr2
                StartAngle = PointPointDegree360(cx2, cy2, sp.x, sp.y)
                EndAngle = PointPointDegree360(cx2, cy2, ep.x, ep.y)
            End If

        End Sub
    End Class
    Public Class BoundingBox2D
        Public Xmin As Double '範囲座標 X 最小
        Public Ymin As Double '範囲座標 Y 最小
        Public Xmax As Double '範囲座標 X 最大
        Public Ymax As Double '範囲座標 Y 最大

        ''' <summary>
        ''' Starts with inverted limits, with each minimum at Double.MaxValue and each maximum at
        ''' Double.MinValue, so the first coordinate a caller compares in replaces both bounds of
        ''' its axis.
        ''' </summary>
        Public Sub New()
            Xmin = Double.MaxValue
            Xmax = Double.MinValue
            Ymin = Double.MaxValue
            Ymax = Double.MinValue
        End Sub
    End Class

    '-----------------------------------------------------------------------------
    '   空間座標系のデータ用構造
    '-----------------------------------------------------------------------------
    <Serializable()> _
    Public Class Point3D
        Public x As Double ' X座標
        Public y As Double ' Y座標
        Public z As Double ' Z座標

        '演算子
        Public Shared Operator *(ByVal a As CoordTool.Point3D, ByVal b As Double) As CoordTool.Point3D 'ベクトルに実数を乗算

            ' Scales every component and returns a new point; the overload below lets the scalar
            ' stand on either side of the operator.
            Return New CoordTool.Point3D(a.x * b, a.y * b, a.z * b)
        End Operator
        Public Shared Operator *(ByVal b As Double, ByVal a As CoordTool.Point3D) As CoordTool.Point3D 'ベクトルに実数を乗算

            Return a * b
        End Operator

        ''' <summary>
        ''' Division by exactly zero yields a new origin point instead of infinite or NaN
        ''' components; any non-zero divisor, however small, divides normally.
        ''' </summary>
        Public Shared Operator /(ByVal a As CoordTool.Point3D, ByVal b As Double) As CoordTool.Point3D 'ベクトルを実数で除算
            Dim r As CoordTool.Point3D
            If b = 0 Then
                r = New CoordTool.Point3D
            Else
                r = New CoordTool.Point3D(a.x / b, a.y / b, a.z / b)
            End If
            Return r
        End Operator

        Public Shared Operator +(ByVal a As CoordTool.Point3D, ByVal b As CoordTool.Point3D) As CoordTool.Point3D 'ベクトルの加算
            Return New CoordTool.Point3D(a.x + b.x, a.y + b.y, a.z + b.z)
        End Operator
        Public Shared Operator -(ByVal a As CoordTool.Point3D, ByVal b As CoordTool.Point3D) As CoordTool.Point3D   'ベクトルの減算
            Return New CoordTool.Point3D(a.x - b.x, a.y - b.y, a.z - b.z)
        End Operator
        Public Shared Operator -(ByVal a As CoordTool.Point3D) As CoordTool.Point3D 'ベクトルの符号反転

            Return New CoordTool.Point3D(-a.x, -a.y, -a.z)
        End Operator

        'メソッド
        Public Function GetLength() As Double 'ベクトルの長さを計算

            ' Euclidean length of the point taken as a vector from the origin; for (3, 4, 12) it
            ' is 13.
            Return Math.Sqrt(x * x + y * y + z * z)
        End Function
        '戻り値： ベクトルを正規化した結果(Point3D)
        Public Function Normalize() As CoordTool.Point3D 'ベクトルを正規化する

            ' Returns a new unit-length point and leaves this one unchanged; a zero-length point
            ' yields the origin, so a zero input gives a zero result rather than an error.
            Dim p As CoordTool.Point3D
            Dim len As Double

            len = GetLength()
            If len = 0 Then
                p = New CoordTool.Point3D
            Else
                p = Me / len
            End If

            Return p
        End Function

        Public Sub New()
            x = 0
            y = 0
            z = 0
        End Sub
        Public Sub New(ByVal px As Double, ByVal py As Double, ByVal pz As Double)
            x = px
            y = py
            z = pz
        End Sub
        'Point3Dをコピーしてインスタンスを生成する。
        Public Sub New(ByVal p As Point3D)
            x = p.x
            y = p.y
            z = p.z
        End Sub
    End Class

    '３次元ベクトル構造
    Public Class Vector3D
        ''' <summary>
        ''' Plain component holder with no operators; KeiGaiseki, DotProduct and the Plane3D normal
        ''' constructor take it, while KeiVec returns its vector as a Point3D instead.
        ''' </summary>
        Public x As Double ' X座標
        Public y As Double ' Y座標
        Public z As Double ' Z座標
        Public Sub New()
            x = 0
            y = 0
            z = 0
        End Sub
        Public Sub New(ByVal vx As Double, ByVal vy As Double, ByVal vz As Double)
            x = vx
            y = vy
            z = vz
        End Sub
        Public Sub New(ByVal v As CoordTool.Vector3D)
            x = v.x
            y = v.y
            z = v.z
        End Sub
    End Class
    Public Class Line3D
        Public sx As Double '開始座標 X
        Public sy As Double '開始座標 Y
        Public sz As Double '開始座標 Z
        Public ex As Double '終了座標 X
        Public ey As Double '終了座標 Y
        Public ez As Double '終了座標 Z

        Public Sub New()
            sx = 0
            sy = 0
            sz = 0
            ex = 0
            ey = 0
            ez = 0
        End Sub
        Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double)
            sx = x1
            sy = y1
            sz = z1
            ex = x2
            ey = y2
            ez = z2
        End Sub
        Public Sub New(ByVal p1 As CoordTool.Point3D, ByVal p2 As CoordTool.Point3D)
            sx = p1.x
            sy = p1.y
            sz = p1.z
            ex = p2.x
            ey = p2.y
            ez = p2.z
        End Sub
        ''' <summary>
        ''' Copies all six coordinates of another segment into an independent instance.
        ''' </summary>
        Public Sub New(ByVal L As CoordTool.Line3D)
            sx = L.sx
            sy = L.sy
            sz = L.sz
            ex = L.ex
            ey = L.ey
            ez = L.ez
        End Sub

        '始点と終点の距離を求める
        Public ReadOnly Property Length As Double
            Get
                ' Computed on each read from the current endpoints, so it follows any later edits
                ' to the six fields.
                Return CoordTool.PointPointDist3D(sx, sy, sz, ex, ey, ez) ' 指定された２点の距離を求める
            End Get
        End Property

        '始点、終点を入替える
        Public Overloads Sub SwapPoint()
            ' Exchanges start and end coordinate by coordinate, which reverses the direction
            ' without changing the segment.
            CoordTool.SwapValue(sx, ex) '数値を入替える
            CoordTool.SwapValue(sy, ey) '数値を入替える
            CoordTool.SwapValue(sz, ez) '数値を入替える
        End Sub
        '引数で指定された点が始点側になるように、始点と終点を入れ替える
        Public Overloads Sub SwapPoint(ByVal Ox As Double, ByVal Oy As Double, ByVal Oz As Double)
            ' Orders the segment so that its start is the endpoint nearer the given point, and
            ' equal distances cause no swap. Example: origin (0,0,0), start (10,0,0) and end
            ' (2,0,0) give Ds 10 and De 2, so the ends are swapped.
            Dim Ds As Double
            Dim De As Double

            '指定点からの距離を求める

            Ds = PointPointDist3D(Ox, Oy, Oz, sx, sy, sz)
            De = PointPointDist3D(Ox, Oy, Oz, ex, ey, ez)

            If Ds > De Then
                Call SwapPoint()
            End If
        End Sub
        ''' <summary>
        ''' Point form of the same ordering.
        ''' </summary>
        Public Overloads Sub SwapPoint(ByVal Origin As Point3D)
            Call SwapPoint(Origin.x, Origin.y, Origin.z)
        End Sub
        '水平判定
        Public Function Horizontal(Optional AllowDegree As Double = 0) As Boolean    'データが水平判定
            ' Compares the absolute elevation angle from SlopeAngle, which lies between -90 and 90
            ' degrees, with AllowDegree plus Zgosa. With the default of 0, only segments whose
            ' ends have practically the same height pass. For example, a rise of 1 over 1000
            ' horizontally gives about 0.057 degrees and fails.
            Dim Ret As Boolean
            Ret = False
            If Math.Abs(SlopeAngle(sx, sy, sz, ex, ey, ez)) <= AllowDegree + Zgosa Then Ret = True
            Return Ret
        End Function
        '垂直判定
        Public Function Vertical(Optional AllowDegree As Double = 90) As Boolean 'データが垂直判定
            ' Passes when the absolute elevation angle reaches AllowDegree minus Zgosa. The
            ' default of 90 accepts only segments whose horizontal extent is negligible next to
            ' their rise, since SlopeAngle reaches 90 in size only then. A smaller AllowDegree
            ' such as 85 admits steep segments too.
            Dim Ret As Boolean
            Ret = False
            If Math.Abs(SlopeAngle(sx, sy, sz, ex, ey, ez)) >= AllowDegree - Zgosa Then Ret = True
            Return Ret
        End Function

    End Class

    '平面データ構造
    Public Class Plane3D

        '標準の式（ Ax + By + Cz + D = 0 ）


        Public NormalX As Double
        ''' <summary>
        ''' NormalX, NormalY and NormalZ hold A, B and C of the form above, and Offset holds D. The
        ''' normal is not normalised; PlanePointDist divides by its length, so distances still come
        ''' out in coordinate units.
        ''' </summary>
        Public NormalY As Double
        Public NormalZ As Double
        Public Offset As Double

        Public Sub New()
            NormalX = 0
            NormalY = 0
            NormalZ = 0
            Offset = 0
        End Sub

        Public Sub New(ByVal pa As Double, ByVal pb As Double, ByVal pc As Double, ByVal pd As Double)

            NormalX = pa
            NormalY = pb
            NormalZ = pc
            Offset = pd
        End Sub

        ''' <summary>
        ''' The three-point form takes its coefficients from CalcMartinNewell, so the normal follows
        ''' the point order by the right-hand rule and its length is twice the triangle's area.
        ''' </summary>
        Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, _
              ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, _
              ByVal x3 As Double, ByVal y3 As Double, ByVal z3 As Double)

            '3点から平面の式を求める

            CoordTool.CalcMartinNewell(x1, y1, z1, x2, y2, z2, x3, y3, z3, NormalX, NormalY, NormalZ, Offset)
        End Sub
        Public Sub New(ByVal p1 As CoordTool.Point3D, ByVal p2 As CoordTool.Point3D, ByVal p3 As CoordTool.Point3D)

            '3点から平面の式を求める

            CoordTool.CalcMartinNewell(p1.x, p1.y, p1.z, p2.x, p2.y, p2.z, p3.x, p3.y, p3.z, NormalX, NormalY, NormalZ, Offset)
        End Sub

        ''' <summary>
        ''' The four-point form uses CalcMartinNewell4, whose normal sums over the quadrilateral's
        ''' four edges, and Offset is fixed by the first point.
        ''' </summary>
        Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, _
              ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, _
              ByVal x3 As Double, ByVal y3 As Double, ByVal z3 As Double, _
              ByVal x4 As Double, ByVal y4 As Double, ByVal z4 As Double)

            '4点から平面の式を求める

            CoordTool.CalcMartinNewell4(x1, y1, z1, x2, y2, z2, x3, y3, z3, x4, y4, z4, NormalX, NormalY, NormalZ, Offset)
        End Sub

        Public Sub New(ByVal p1 As CoordTool.Point3D, ByVal p2 As CoordTool.Point3D, ByVal p3 As CoordTool.Point3D, ByVal p4 As CoordTool.Point3D)

            '4点から平面の式を求める

            CoordTool.CalcMartinNewell4(p1.x, p1.y, p1.z, p2.x, p2.y, p2.z, p3.x, p3.y, p3.z, p4.x, p4.y, p4.z, NormalX, NormalY, NormalZ, Offset)
        End Sub

        ''' <summary>
        ''' Point-and-normal form: Offset is minus the dot product of the point and the normal, so
        ''' the given point satisfies the equation. Example: point (0, 0, 5) with normal (0, 0, 1)
        ''' gives Offset -5, which is the plane z = 5.
        ''' </summary>
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal Nx As Double, ByVal Ny As Double, ByVal Nz As Double)

            '法線ベクトルから式を求める
            NormalX = Nx
            NormalY = Ny
            NormalZ = Nz
            Offset = -(x * Nx + y * Ny + z * Nz)


        End Sub

        ''' <summary>
        ''' Same point-and-normal construction with the normal taken from a Vector3D.
        ''' </summary>
        Public Sub New(ByVal p As CoordTool.Point3D, ByVal Nv As CoordTool.Vector3D)

            '法線ベクトルから式を求める
            NormalX = Nv.x
            NormalY = Nv.y
            NormalZ = Nv.z
            Offset = -(p.x * Nv.x + p.y * Nv.y + p.z * Nv.z)
        End Sub
        ''' <summary>
        ''' Shallow copy via MemberwiseClone; since every field is a Double, the copy is fully
        ''' independent.
        ''' </summary>
        Public Function Clone() As CoordTool.Plane3D
            Return DirectCast(MemberwiseClone(), Plane3D)
        End Function

    End Class


    Public Class BoundingBox3D

        Public Xmin As Double  '範囲座標 X 最小
        Public Ymin As Double  '範囲座標 Y 最小
        Public Zmin As Double  '範囲座標 Z 最小
        Public Xmax As Double  '範囲座標 X 最大
        Public Ymax As Double  '範囲座標 Y 最大
        Public Zmax As Double  '範囲座標 Z 最大


        ''' <summary>
        ''' Starts empty with inverted limits, so the first MinMax3D call replaces all six bounds.
        ''' </summary>
        Public Sub New()
            Xmin = Double.MaxValue
            Xmax = Double.MinValue
            Ymin = Double.MaxValue
            Ymax = Double.MinValue
            Zmin = Double.MaxValue
            Zmax = Double.MinValue
        End Sub
        ''' <summary>
        ''' Copies another box's current bounds, including the inverted limits of an empty box.
        ''' </summary>
        Public Sub New(ByVal Box As CoordTool.BoundingBox3D)
            Xmin = Box.Xmin
            Xmax = Box.Xmax
            Ymin = Box.Ymin
            Ymax = Box.Ymax
            Zmin = Box.Zmin
            Zmax = Box.Zmax
        End Sub

    End Class

    ''' <summary>
    ''' Rotates point P by Deg degrees about the infinite axis through L1 toward L2. It applies the
    ''' Rodrigues rotation to P's offset from L1 and then shifts back. Positive angles turn
    ''' counterclockwise when viewed from L2 looking back toward L1. Example: P (1,0,0) about
    ''' (0,0,0)-(0,0,1) by 90 gives (0,1,0). With Deg 180 the result is P mirrored through the axis,
    ''' which the 3D distance and on-line tests rely on.
    ''' </summary>
    Public Shared Sub AxisRotate(ByVal Px As Double, ByVal Py As Double, ByVal Pz As Double, _
                                 ByVal Lx1 As Double, ByVal Ly1 As Double, ByVal Lz1 As Double, _
                                 ByVal Lx2 As Double, ByVal Ly2 As Double, ByVal Lz2 As Double, _
                                 ByVal Deg As Double, _
                                 ByRef Xx As Double, ByRef Yy As Double, ByRef Zz As Double)
        '軸廻転（直線に対して、回転）
        Dim Rx, Ry, Rz As Double
        Dim Vx, Vy, Vz As Double
        Dim Vxn, Vyn, Vzn As Double
        Dim Rad As Double
        Dim Cos, Sin As Double
        Dim Lenv As Double

        Rx = Px
        Ry = Py
        Rz = Pz

        Rad = Math.PI / 180
        Sin = Math.Sin(Deg * Rad)
        Cos = Math.Cos(Deg * Rad)

        Vxn = Px - Lx1
        Vyn = Py - Ly1
        Vzn = Pz - Lz1
        Vx = Lx2 - Lx1
        Vy = Ly2 - Ly1
        Vz = Lz2 - Lz1

        ' L1 and L2 must differ, because equal points give a zero length and the divisions below
        ' then produce non-numeric results.
        Lenv = Math.Sqrt(Vx * Vx + Vy * Vy + Vz * Vz)
        Vx = Vx / Lenv
        Vy = Vy / Lenv
        Vz = Vz / Lenv

        ' Each expression is one row of the rotation matrix applied to (Vxn, Vyn, Vzn), the point
        ' relative to L1; the (1 - Cos) terms form the axis-projection part and the Sin terms the
        ' cross-product part.
        Rx = Vxn * (Vx * Vx * (1 - Cos) + Cos) _
                 + Vyn * (Vy * Vx * (1 - Cos) - Vz * Sin) _
                 + Vzn * (Vz * Vx * (1 - Cos) + Vy * Sin)

        Ry = Vxn * (Vx * Vy * (1 - Cos) + Vz * Sin) _
             + Vyn * (Vy * Vy * (1 - Cos) + Cos) _
             + Vzn * (Vz * Vy * (1 - Cos) - Vx * Sin)

        Rz = Vxn * (Vx * Vz * (1 - Cos) - Vy * Sin) _
             + Vyn * (Vy * Vz * (1 - Cos) + Vx * Sin) _
             + Vzn * (Vz * Vz * (1 - Cos) + Cos)

        ' Adds L1 back so the turn is about the axis line, not about the origin.
        Rx = Rx + Lx1
        Ry = Ry + Ly1
        Rz = Rz + Lz1

        Xx = Rx
        Yy = Ry
        Zz = Rz
    End Sub

    ''' <summary>
    ''' Allocates a fresh Pnew and lets the core routine write straight into its fields.
    ''' </summary>
    Public Shared Sub AxisRotate(ByVal P As CoordTool.Point3D, ByVal L1 As CoordTool.Point3D, ByVal L2 As CoordTool.Point3D, _
                           ByVal Deg As Double, _
                           ByRef Pnew As CoordTool.Point3D)
        '軸廻転（直線に対して、回転）  
        Pnew = New CoordTool.Point3D
        Call AxisRotate(P.x, P.y, P.z, L1.x, L1.y, L1.z, L2.x, L2.y, L2.z, Deg, Pnew.x, Pnew.y, Pnew.z)
    End Sub

    ''' <summary>
    ''' Same rotation with the axis taken from a Line3D's start and end.
    ''' </summary>
    Public Shared Sub AxisRotate(ByVal P As CoordTool.Point3D, ByVal LineJ As CoordTool.Line3D, _
                                           ByVal Deg As Double, _
                                           ByRef PNew As CoordTool.Point3D)
        '軸廻転（直線に対して、回転）  

        PNew = New CoordTool.Point3D
        Call AxisRotate(P.x, P.y, P.z, LineJ.sx, LineJ.sy, LineJ.sz, LineJ.ex, LineJ.ey, LineJ.ez, Deg, PNew.x, PNew.y, PNew.z)
    End Sub
    Public Shared Function CalcCrossLinePlane(ByVal Lx1 As Double, ByVal Ly1 As Double, ByVal Lz1 As Double, _
                                              ByVal Lx2 As Double, ByVal Ly2 As Double, ByVal Lz2 As Double, _
                                              ByVal Ka As Double, ByVal Kb As Double, ByVal Kc As Double, ByVal Kd As Double, _
                                              ByRef Xx As Double, ByRef Yy As Double, ByRef Zz As Double) As Short


        '平面と直線の交点座標
        '戻り値
        ' 0 : 線分の範囲内で交差している
        ' 1 : 線分の延長上で交差している
        '-1 : 平面と直線が平行である
        Dim Ret As Short  '戻り値
        Dim Vx, Vy, Vz As Double
        Dim T, T1, T2 As Double
        Dim Qx, Qy, Qz As Double

        ' Output defaults to the first line point, so a parallel plane, a zero-length line or an
        ' all-zero normal returns -1 with Xx, Yy and Zz equal to L1.
        Ret = -1

        'ベクトル
        Qx = 0
        Qy = 0
        Qz = 0
        Qx = Lx1
        Qy = Ly1
        Qz = Lz1
        ' The line is parametrised as L1 + T*(L2 - L1), so T from 0 to 1 covers the segment; this
        ' is how the return code tells 0 from 1.
        Vx = Lx2 - Lx1
        Vy = Ly2 - Ly1
        Vz = Lz2 - Lz1

        If Not (Vx = 0 And Vy = 0 And Vz = 0) AndAlso Not (Ka = 0 And Kb = 0 And Kc = 0) Then

            ' T1 is the dot product of the normal with the direction. Zero means the line runs
            ' parallel to the plane, whether or not it lies in it, and both cases keep -1.
            T1 = Ka * Vx + Kb * Vy + Kc * Vz

            If T1 <> 0 Then
                '平行でない

                T2 = Ka * Lx1 + Kb * Ly1 + Kc * Lz1 + Kd
                ' Solving Ka*(Lx1 + T*Vx) + Kb*(Ly1 + T*Vy) + Kc*(Lz1 + T*Vz) + Kd = 0 gives T =
                ' -T2 / T1. Example: the line (0,0,-1) to (0,0,1) and the plane z = 0 give T1 = 2,
                ' T2 = -1 and T = 0.5, so the result is 0 at (0,0,0).
                T = -T2 / T1
                If 0 <= T And T <= 1 Then
                    Ret = 0
                Else
                    Ret = 1
                End If

                Qx = Lx1 + Vx * T
                Qy = Ly1 + Vy * T
                Qz = Lz1 + Vz * T


            End If
        End If

        Xx = Qx
        Yy = Qy
        Zz = Qz

        Return Ret
    End Function

    ''' <summary>
    ''' Plane3D supplies A to D through NormalX to Offset. The new Pnew is written even when the
    ''' result is -1, and it then holds the first line point.
    ''' </summary>
    Public Shared Function CalcCrossLinePlane(ByVal L1 As Point3D, ByVal L2 As Point3D, ByVal Plane As Plane3D, _
                                                        ByRef Pnew As Point3D) As Short
        Pnew = New CoordTool.Point3D
        Return CalcCrossLinePlane(L1.x, L1.y, L1.z, L2.x, L2.y, L2.z, Plane.NormalX, Plane.NormalY, Plane.NormalZ, Plane.Offset, Pnew.x, Pnew.y, Pnew.z)
    End Function

    Public Shared Function CalcCrossLinePlane(ByVal Lin As CoordTool.Line3D, ByVal Plane As CoordTool.Plane3D, _
                                                        ByRef PNew As CoordTool.Point3D) As Short
        '平面と直線の交点座標
        PNew = New CoordTool.Point3D
        ' Same as above with the line taken from a Line3D.
        Return CalcCrossLinePlane(Lin.sx, Lin.sy, Lin.sz, Lin.ex, Lin.ey, Lin.ez, Plane.NormalX, Plane.NormalY, Plane.NormalZ, Plane.Offset, PNew.x, PNew.y, PNew.z)
    End Function

    Public Shared Sub CalcMove3D(ByVal Px As Double, ByVal Py As Double, ByVal Pz As Double, _
                                ByVal Vx1 As Double, ByVal Vy1 As Double, ByVal Vz1 As Double, _
                                ByVal Vx2 As Double, ByVal Vy2 As Double, ByVal Vz2 As Double, _
                                ByVal Dist As Double, _
                                ByRef Xx As Double, ByRef Yy As Double, ByRef Zz As Double)
        '距離指定移動

        Dim Vx, Vy, Vz, T As Double
        Dim Xxn, Yyn, Zzn As Double

        ' Starts from P, so a zero distance or a zero-length direction returns P unchanged.
        Xxn = Px
        Yyn = Py
        Zzn = Pz

        If Dist = 0 Then
        Else
            Vx = Vx2 - Vx1
            Vy = Vy2 - Vy1
            Vz = Vz2 - Vz1

            T = Math.Sqrt(Vx * Vx + Vy * Vy + Vz * Vz)

            If T = 0 Then
            Else
                ' T becomes Dist divided by the direction length, which scales the raw direction
                ' to exactly Dist; a negative Dist moves backwards. Example: P (1,1,1), direction
                ' (0,3,4) and Dist 10 give length 5, T 2 and the result (1,7,9).
                T = Dist / T
                Xxn = Px + Vx * T
                Yyn = Py + Vy * T
                Zzn = Pz + Vz * T
            End If


        End If

        Xx = Xxn
        Yy = Yyn
        Zz = Zzn
    End Sub

    ''' <summary>
    ''' Point form: the direction runs from V1 to V2, not from P.
    ''' </summary>
    Public Shared Sub CalcMove3D(ByVal P As CoordTool.Point3D, ByVal V1 As CoordTool.Point3D, ByVal V2 As CoordTool.Point3D, _
                               ByVal Dist As Double, _
                               ByRef Pnew As CoordTool.Point3D)
        '距離指定移動
        Pnew = New CoordTool.Point3D
        Call CalcMove3D(P.x, P.y, P.z, V1.x, V1.y, V1.z, V2.x, V2.y, V2.z, Dist, Pnew.x, Pnew.y, Pnew.z)

    End Sub
    ''' <summary>
    ''' Vector form: treats Vect as the end of a direction that starts at the origin.
    ''' </summary>
    Public Shared Sub CalcMove3D(ByVal P As CoordTool.Point3D, ByVal Vect As CoordTool.Vector3D, _
                                           ByVal Dist As Double, _
                                           ByRef Pnew As CoordTool.Point3D)
        '距離指定移動
        Pnew = New CoordTool.Point3D
        Call CalcMove3D(P.x, P.y, P.z, 0, 0, 0, Vect.x, Vect.y, Vect.z, Dist, Pnew.x, Pnew.y, Pnew.z)
    End Sub

    Public Shared Function PlanePointDist(ByRef Ka As Double, ByRef Kb As Double, ByRef Kc As Double, ByRef Kd As Double, ByRef Px As Double, ByRef Py As Double, ByRef Pz As Double) As Double
        '平面と点の距離
        '処理概要       : 平面と点の距離
        '
        '[引　数]	Px,Py,Pz（I)	：対象の点
        '	Ka,Kb,Kc,Kd（I)	：平面の式
        '
        '[戻り値]	Double  ：距離

        Dim Dist As Double        'RTN
        Dim t As Double

        ' Signed distance: positive on the side the normal points to and negative on the other.
        ' The normal's length is divided out, so the coefficients need not be normalised. Example:
        ' the plane z = 5 as (0,0,1,-5) and the point (0,0,8) give 3. An all-zero normal returns
        ' 0, the same value as for a point on the plane.
        t = Math.Sqrt(Ka * Ka + Kb * Kb + Kc * Kc)
        If t <> 0 Then
            Dist = (Ka * Px + Kb * Py + Kc * Pz + Kd) / t
        Else
            '=異常終了=
            Dist = 0
        End If

        Return Dist   'RTN
    End Function

    ''' <summary>
    ''' The arguments are ByRef but only read, so the plane and the point are left unchanged.
    ''' </summary>
    Public Shared Function PlanePointDist(ByRef plane As CoordTool.Plane3D, ByRef P As CoordTool.Point3D) As Double

        Return PlanePointDist(plane.NormalX, plane.NormalY, plane.NormalZ, plane.Offset, P.x, P.y, P.z)
    End Function

    Public Shared Function PointPointDist3D(ByVal Ox As Double, ByVal Oy As Double, ByVal Oz As Double, _
                                            ByVal Px As Double, ByVal Py As Double, ByVal Pz As Double) As Double
        Dim dist As Double
        '指定された２点の距離を求める（３次元座標）
        '  Ox,Oy,Oz(I):   始点座標
        '  Px,Py,Pz(I)  : 終点座標
        dist = Math.Sqrt((Px - Ox) * (Px - Ox) + (Py - Oy) * (Py - Oy) + (Pz - Oz) * (Pz - Oz))
        Return dist
    End Function

    Public Shared Function PointPointDist3D(ByVal O As CoordTool.Point3D, ByVal P As CoordTool.Point3D) As Double
        Dim dist As Double
        '指定された２点の距離を求める（３次元座標）
        '  O(I):   始点座標
        '  P(I)  : 終点座標
        dist = Math.Sqrt((P.x - O.x) * (P.x - O.x) + (P.y - O.y) * (P.y - O.y) + (P.z - O.z) * (P.z - O.z))
        Return dist
    End Function

    Public Shared Sub CalcUVNMatrix(ByVal Ux As Double, ByVal Uy As Double, ByVal Uz As Double, _
                                    ByVal Vx As Double, ByVal Vy As Double, ByVal Vz As Double, _
                                    ByVal Ox As Double, ByVal Oy As Double, ByVal Oz As Double, _
                                    ByRef Qmat As Double(,))
        ' UVN変換マトリックス生成

        '[説明]	・新座標系をU,V,Nベクトルと原点で規定する。
        '	Ｕベクトルを基本ベクトルとする。
        '	ＮベクトルとＵベクトル軸廻転して、Ｖベクトルと一致させる。
        '		→新座標系の基本ベクトルを定義する。
        '	原点を、旧座標系からみて、並行移動させる
        '		→新座標系のポジションを定義する。

        Dim Ux1, Uy1, Uz1, Vx1, Vy1, Vz1 As Double
        Dim r As Double
        Dim i As Integer
        Ux1 = Ux
        Uy1 = Uy
        Uz1 = Uz
        Vx1 = Vx
        Vy1 = Vy
        Vz1 = Vz

        '３ｘ３行列設定
        Qmat(3, 1) = Uy1 * Vz1 - Uz1 * Vy1
        Qmat(3, 2) = Uz1 * Vx1 - Ux1 * Vz1
        Qmat(3, 3) = Ux1 * Vy1 - Uy1 * Vx1

        Qmat(2, 1) = Qmat(3, 2) * Uz1 - Qmat(3, 3) * Uy1
        Qmat(2, 2) = Qmat(3, 3) * Ux1 - Qmat(3, 1) * Uz1
        Qmat(2, 3) = Qmat(3, 1) * Uy1 - Qmat(3, 2) * Ux1

        Qmat(1, 1) = Qmat(2, 2) * Qmat(3, 3) - Qmat(2, 3) * Qmat(3, 2)
        Qmat(1, 2) = Qmat(2, 3) * Qmat(3, 1) - Qmat(2, 1) * Qmat(3, 3)
        Qmat(1, 3) = Qmat(2, 1) * Qmat(3, 2) - Qmat(2, 2) * Qmat(3, 1)

        '座標系の方向ベクトルを単位化

        For i = 1 To 3
            ' Normalises each row. If U and V are parallel, the cross products are all zero, r is
            ' 0 and the rows stay zero, which leaves a matrix that maps every point to the origin.
            r = Math.Sqrt(Qmat(i, 1) * Qmat(i, 1) + Qmat(i, 2) * Qmat(i, 2) + Qmat(i, 3) * Qmat(i, 3))
            If r <> 0 Then
                Qmat(i, 1) = Qmat(i, 1) / r
                Qmat(i, 2) = Qmat(i, 2) / r
                Qmat(i, 3) = Qmat(i, 3) / r
            End If
        Next i

        ' 移動量
        Qmat(1, 4) = -(Ox * Qmat(1, 1) + Oy * Qmat(1, 2) + Oz * Qmat(1, 3))
        Qmat(2, 4) = -(Ox * Qmat(2, 1) + Oy * Qmat(2, 2) + Oz * Qmat(2, 3))
        Qmat(3, 4) = -(Ox * Qmat(3, 1) + Oy * Qmat(3, 2) + Oz * Qmat(3, 3))
    End Sub
    ''' <summary>
    ''' Unpacks the vectors and origin and fills the caller's Qmat through the coordinate form.
    ''' </summary>
    Public Shared Sub CalcUVNMatrix(ByVal U As CoordTool.Vector3D, ByVal V As CoordTool.Vector3D, ByVal O As CoordTool.Point3D, _
                                              ByRef Qmat As Double(,))
        ' UVN変換マトリックス生成

        '[説明]	・新座標系をU,V,Nベクトルと原点で規定する。
        '	Ｕベクトルを基本ベクトルとする。
        '	ＮベクトルとＵベクトル軸廻転して、Ｖベクトルと一致させる。
        '		→新座標系の基本ベクトルを定義する。
        '	原点を、旧座標系からみて、並行移動させる
        '		→新座標系のポジションを定義する。

        Call CalcUVNMatrix(U.x, U.y, U.z, V.x, V.y, V.z, O.x, O.y, O.z, Qmat)

    End Sub
    Public Shared Sub Observation(ByVal x As Double, ByVal y As Double, ByVal z As Double, _
                                  ByVal MAT As Double(,), _
                                  ByRef Tx As Double, ByRef Ty As Double, ByRef Tz As Double)
        'ローカル座標から見た座標値を求める(座標変換)
        'この関数を実行するときには、CalcUvnMatrix関数で変換マトリックスを
        '生成しておく必要がある。

        Tx = x * MAT(1, 1) + y * MAT(1, 2) + z * MAT(1, 3) + MAT(1, 4)
        Ty = x * MAT(2, 1) + y * MAT(2, 2) + z * MAT(2, 3) + MAT(2, 4)
        Tz = x * MAT(3, 1) + y * MAT(3, 2) + z * MAT(3, 3) + MAT(3, 4)
    End Sub
    ''' <summary>
    ''' Returns a new point rather than changing P.
    ''' </summary>
    Public Shared Sub Observation(ByVal P As CoordTool.Point3D, _
                                            ByVal MAT As Double(,), _
                                            ByRef T As CoordTool.Point3D)
        'ローカル座標から見た座標値を求める(座標変換)
        'この関数を実行するときには、CalcUvnMatrix関数で変換マトリックスを
        '生成しておく必要がある。
        T = New CoordTool.Point3D
        Call Observation(P.x, P.y, P.z, MAT, T.x, T.y, T.z)
    End Sub
    Public Shared Sub InverseMatrix(ByVal MAT As Double(,), ByRef Inv As Double(,))
        'MATを逆行列にしてInvに返す
        '逆行列を生成する(移動行列部分を除き転置)
        ReDim Inv(4, 4)
        ' Transposing the 3x3 part gives its inverse when its rows are orthonormal, as
        ' CalcUVNMatrix produces them.
        Inv(1, 1) = MAT(1, 1)
        Inv(1, 2) = MAT(2, 1)
        Inv(1, 3) = MAT(3, 1)

        Inv(2, 1) = MAT(1, 2)
        Inv(2, 2) = MAT(2, 2)
        Inv(2, 3) = MAT(3, 2)

        Inv(3, 1) = MAT(1, 3)
        Inv(3, 2) = MAT(2, 3)
        Inv(3, 3) = MAT(3, 3)

        ' The new translation is minus the transposed rotation applied to the old one. Continuing
        ' the CalcUVNMatrix example, -10 becomes 10, so (2, 3, 0) maps back to (12, 3, 0).
        Inv(1, 4) = -(MAT(1, 4) * Inv(1, 1) + MAT(2, 4) * Inv(1, 2) + MAT(3, 4) * Inv(1, 3))
        Inv(2, 4) = -(MAT(1, 4) * Inv(2, 1) + MAT(2, 4) * Inv(2, 2) + MAT(3, 4) * Inv(2, 3))
        Inv(3, 4) = -(MAT(1, 4) * Inv(3, 1) + MAT(2, 4) * Inv(3, 2) + MAT(3, 4) * Inv(3, 3))
    End Sub
    Public Shared Sub KeiGaiseki(ByVal Va1 As Double, ByVal Va2 As Double, ByVal Va3 As Double, _
                                 ByVal Vb1 As Double, ByVal Vb2 As Double, ByVal Vb3 As Double, _
                                 ByRef Vn1 As Double, ByRef Vn2 As Double, ByRef Vn3 As Double)
        ' ベクトルの外積
        Vn1 = Va2 * Vb3 - Va3 * Vb2
        Vn2 = Va3 * Vb1 - Va1 * Vb3
        Vn3 = Va1 * Vb2 - Va2 * Vb1
    End Sub
    ''' <summary>
    ''' Allocates a new Vn and lets the core routine fill its fields.
    ''' </summary>
    Public Shared Sub KeiGaiseki(ByVal Va As CoordTool.Vector3D, ByVal Vb As CoordTool.Vector3D, ByRef Vn As CoordTool.Vector3D)
        ' ベクトルの外積
        Vn = New CoordTool.Vector3D
        Call KeiGaiseki(Va.x, Va.y, Va.z, Vb.x, Vb.y, Vb.z, Vn.x, Vn.y, Vn.z)
    End Sub
    Public Shared Sub KeiVec(ByVal x0 As Double, ByVal y0 As Double, ByVal z0 As Double, _
                             ByVal X1 As Double, ByVal Y1 As Double, ByVal z1 As Double, _
                             ByRef Vx As Double, ByRef Vy As Double, ByRef Vz As Double)
        'ベクトルの計算と単位化

        Dim d As Double

        ' Unit vector from point 0 toward point 1. The two points must differ, because otherwise d
        ' is zero and the divisions give non-numeric components.
        Vx = X1 - x0
        Vy = Y1 - y0
        Vz = z1 - z0
        d = Math.Sqrt(Vx * Vx + Vy * Vy + Vz * Vz)
        Vx = Vx / d
        Vy = Vy / d
        Vz = Vz / d
    End Sub
    ''' <summary>
    ''' Returns the vector as a Point3D, the type that the Point3D operators and Normalize work on.
    ''' </summary>
    Public Shared Sub KeiVec(ByVal P0 As CoordTool.Point3D, ByVal P1 As CoordTool.Point3D, ByRef V As CoordTool.Point3D)
        'ベクトルの計算と単位化
        V = New CoordTool.Point3D
        Call KeiVec(P0.x, P0.y, P0.z, P1.x, P1.y, P1.z, V.x, V.y, V.z)
    End Sub
    Public Shared Sub CalcMartinNewell(ByVal X1 As Double, ByVal Y1 As Double, ByVal z1 As Double, _
                                       ByVal X2 As Double, ByVal Y2 As Double, ByVal z2 As Double, _
                                       ByVal X3 As Double, ByVal Y3 As Double, ByVal z3 As Double, _
                                       ByRef Ka As Double, ByRef Kb As Double, ByRef Kc As Double, ByRef Kd As Double)
        ' 3点で定まる平面の式を求める（法線ベクトル方式）
        '[説明]	[Ka * x + Kb * y + Kc * z + Kd = 0] の式を求める
        Ka = (Y1 - Y2) * (z1 + z2) + (Y2 - Y3) * (z2 + z3) + (Y3 - Y1) * (z3 + z1)
        Kb = (z1 - z2) * (X1 + X2) + (z2 - z3) * (X2 + X3) + (z3 - z1) * (X3 + X1)
        Kc = (X1 - X2) * (Y1 + Y2) + (X2 - X3) * (Y2 + Y3) + (X3 - X1) * (Y3 + Y1)
        ' Kd is chosen so the first point lies exactly on the plane; the others lie on it too
        ' whenever the three define one.
        Kd = -(Ka * X1 + Kb * Y1 + Kc * z1)
    End Sub
    ''' <summary>
    ''' Allocates a new Plane3D and writes the coefficients into its four fields.
    ''' </summary>
    Public Shared Sub CalcMartinNewell(ByVal P1 As CoordTool.Point3D, ByVal P2 As CoordTool.Point3D, ByVal P3 As CoordTool.Point3D, _
                                                 ByRef K As CoordTool.Plane3D)
        ' 3点で定まる平面の式を求める（法線ベクトル方式）
        '[説明]	[Ka * x + Kb * y + Kc * z + Kd = 0] の式を求める
        K = New CoordTool.Plane3D
        Call CalcMartinNewell(P1.x, P1.y, P1.z, P2.x, P2.y, P2.z, P3.x, P3.y, P3.z, K.NormalX, K.NormalY, K.NormalZ, K.Offset)
    End Sub
    Public Shared Sub CalcMartinNewell4(ByVal X1 As Double, ByVal Y1 As Double, ByVal z1 As Double, _
                                        ByVal X2 As Double, ByVal Y2 As Double, ByVal z2 As Double, _
                                        ByVal X3 As Double, ByVal Y3 As Double, ByVal z3 As Double, _
                                        ByVal X4 As Double, ByVal Y4 As Double, ByVal z4 As Double, _
                                        ByRef Ka As Double, ByRef Kb As Double, ByRef Kc As Double, ByRef Kd As Double)
        ' 4点で定まる平面の式を求める（法線ベクトル方式）
        '[説明]	[Ka * x + Kb * y + Kc * z + Kd = 0] の式を求める
        Ka = (Y1 - Y2) * (z1 + z2) + (Y2 - Y3) * (z2 + z3) + (Y3 - Y4) * (z3 + z4) + (Y4 - Y1) * (z4 + z1)
        Kb = (z1 - z2) * (X1 + X2) + (z2 - z3) * (X2 + X3) + (z3 - z4) * (X3 + X4) + (z4 - z1) * (X4 + X1)
        Kc = (X1 - X2) * (Y1 + Y2) + (X2 - X3) * (Y2 + Y3) + (X3 - X4) * (Y3 + Y4) + (X4 - X1) * (Y4 + Y1)
        ' Kd passes through point 1 only, so for a warped quadrilateral points 2 to 4 may sit
        ' slightly off the plane.
        Kd = -(Ka * X1 + Kb * Y1 + Kc * z1)
    End Sub
    ''' <summary>
    ''' Allocates a new Plane3D and fills it from the four-point sums.
    ''' </summary>
    Public Shared Sub CalcMartinNewell4(ByVal P1 As CoordTool.Point3D, ByVal P2 As CoordTool.Point3D, ByVal P3 As CoordTool.Point3D, ByVal P4 As CoordTool.Point3D, _
                                                  ByRef K As CoordTool.Plane3D)
        ' 4点で定まる平面の式を求める（法線ベクトル方式）
        '[説明]	[Ka * x + Kb * y + Kc * z + Kd = 0] の式を求める
        K = New CoordTool.Plane3D
        Call CalcMartinNewell4(P1.x, P1.y, P1.z, P2.x, P2.y, P2.z, P3.x, P3.y, P3.z, P4.x, P4.y, P4.z, K.NormalX, K.NormalY, K.NormalZ, K.Offset)
    End Sub
    Public Shared Sub CalcPlaneSiki(ByVal q1 As CoordTool.Point3D, ByVal q2 As CoordTool.Point3D, _
                                    ByVal q3 As CoordTool.Point3D, ByVal q4 As CoordTool.Point3D, _
                                    ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double)
        Dim i, j, k, n As Integer
        Dim Qp(3) As CoordTool.Point3D
        Dim p1, p2, p3 As CoordTool.Point3D

        '****************************************************
        'STEP 1: 有効な３点を取出す
        '****************************************************
        '点の格納
        n = 0
        For i = 1 To 4
            Dim p As New CoordTool.Point3D
            Select Case i
                Case 1
                    p = New CoordTool.Point3D(q1)
                Case 2
                    p = New CoordTool.Point3D(q2)
                Case 3
                    p = New CoordTool.Point3D(q3)
                Case 4
                    p = New CoordTool.Point3D(q4)
            End Select

            '重複点チェック
            k = 0
            For j = 1 To n
                If Qp(j).x = p.x And Qp(j).y = p.y And Qp(j).z = p.z Then
                    k = j
                    Exit For
                End If
            Next j

            If k = 0 Then
                n = n + 1
                Qp(n) = p
                If n >= 3 Then
                    Exit For
                End If
            End If
        Next i

        'チェックとコピー
        Select Case n
            ' With fewer than three distinct points, the missing slots copy point 1. All three
            ' then share every coordinate, so the x test below yields the plane x = p1.x.
            Case 1
                Qp(2) = Qp(1)
                Qp(3) = Qp(1)
            Case 2
                Qp(3) = Qp(1)
            Case 3
        End Select

        p1 = Qp(1)
        p2 = Qp(2)
        p3 = Qp(3)

        '****************************************************
        'STEP 2: 式定義
        '****************************************************
        If p1.x = p2.x And p2.x = p3.x Then
            a = 1
            b = 0
            c = 0
            d = -p1.x
            Exit Sub
        End If

        If p1.y = p2.y And p2.y = p3.y Then
            a = 0
            b = 1
            c = 0
            d = -p1.y
            Exit Sub
        End If

        If p1.z = p2.z And p2.z = p3.z Then
            a = 0
            b = 0
            c = 1
            d = -p1.z
            Exit Sub
        End If

        ' Otherwise the coefficients are (p2 - p1) × (p3 - p1), and d makes p1 satisfy the
        ' equation. Three collinear points that differ in every coordinate give a, b and c all
        ' zero.
        a = (p2.y - p1.y) * (p3.z - p1.z) - (p2.z - p1.z) * (p3.y - p1.y)
        b = (p2.z - p1.z) * (p3.x - p1.x) - (p2.x - p1.x) * (p3.z - p1.z)
        c = (p2.x - p1.x) * (p3.y - p1.y) - (p2.y - p1.y) * (p3.x - p1.x)
        d = -(p1.x * a + p1.y * b + p1.z * c)

    End Sub
    Public Shared Function CalcCross3D(ByVal L1x1 As Double, ByVal L1y1 As Double, ByVal L1z1 As Double, _
                                       ByVal L1x2 As Double, ByVal L1y2 As Double, ByVal L1z2 As Double, _
                                       ByVal L2x1 As Double, ByVal L2y1 As Double, ByVal L2z1 As Double, _
                                       ByVal L2x2 As Double, ByVal L2y2 As Double, ByVal L2z2 As Double, _
                                       ByRef Qx1 As Double, ByRef Qy1 As Double, ByRef Qz1 As Double, _
                                       ByRef Qx2 As Double, ByRef Qy2 As Double, ByRef Qz2 As Double, _
                                       Optional Gosa As Double = 0.01) As Integer
        Dim K0 As Double
        Dim KR As Integer
        Dim KFlag As Boolean

        Dim t, s As Double

        Dim TT As Double
        Dim CP As Double

        ' Return codes as built below: 0 means no result. 1 means the segments meet at a point,
        ' either a shared endpoint within Gosa or an intersection inside both segments. 2 means
        ' the infinite lines intersect outside at least one segment. 3 means the two points from
        ' the iterative step lie within Gosa plus Zgosa of each other. Q1 and Q2 hold the points
        ' found, and they are equal when the points coincide.
        KR = 0
        KFlag = False


        ' Endpoint coincidences are checked first, in the order start-start, start-end, end-start,
        ' end-end. The first match returns 1 with the shared Line1 endpoint; Gosa is the caller's
        ' tolerance, 0.01 by default.
        If CoordTool.PointPointDist3D(L1x1, L1y1, L1z1, L2x1, L2y1, L2z1) < Gosa Then  
            '（２つの点が重なっている）（１点で交わっている）
            KR = 1
            Qx1 = L1x1
            Qy1 = L1y1
            Qz1 = L1z1
            Qx2 = Qx1
            Qy2 = Qy1
            Qz2 = Qz1
        ElseIf CoordTool.PointPointDist3D(L1x1, L1y1, L1z1, L2x2, L2y2, L2z2) < Gosa Then  
            '（２つの点が重なっている）（１点で交わっている）
            KR = 1
            Qx1 = L1x1
            Qy1 = L1y1
            Qz1 = L1z1
            Qx2 = Qx1
            Qy2 = Qy1
            Qz2 = Qz1
        ElseIf CoordTool.PointPointDist3D(L1x2, L1y2, L1z2, L2x1, L2y1, L2z1) < Gosa Then  
            '（２つの点が重なっている）（１点で交わっている）
            KR = 1
            Qx1 = L1x2
            Qy1 = L1y2
            Qz1 = L1z2
            Qx2 = Qx1
            Qy2 = Qy1
            Qz2 = Qz1
        ElseIf CoordTool.PointPointDist3D(L1x2, L1y2, L1z2, L2x2, L2y2, L2z2) < Gosa Then  
            '（２つの点が重なっている）（１点で交わっている）
            KR = 1
            Qx1 = L1x2
            Qy1 = L1y2
            Qz1 = L1z2
            Qx2 = Qx1
            Qy2 = Qy1
            Qz2 = Qz1
        ElseIf CoordTool.PointPointDist3D(L1x1, L1y1, L1z1, L1x2, L1y2, L1z2) < Zgosa Then 
            '（Line1が点だった）
        ElseIf CoordTool.PointPointDist3D(L2x1, L2y1, L2z1, L2x2, L2y2, L2z2) < Zgosa Then 
            '（Line2が点だった）
        Else


            '----------------------------  
            Dim kk1, kk2, kk3, kk4 As Double
            Dim index As Double

            ' 4点が同一平面上にあるか判定する
            Call CalcMartinNewell(L1x2, L1y2, L1z2, _
                                  L2x1, L2y1, L2z1, _
                                  L2x2, L2y2, L2z2, _
                                  kk1, kk2, kk3, kk4)
            ' Coplanarity test: four planes, each through three of the endpoints, measure the
            ' distance of the fourth endpoint. Any distance above Gosa plus Zgosa sets KFlag,
            ' meaning the lines are skew. When the three chosen points are collinear, the plane
            ' normal is zero, PlanePointDist returns 0 and that test passes.
            index = CoordTool.PlanePointDist(kk1, kk2, kk3, kk4, L1x1, L1y1, L1z1)

            If Math.Abs(index) > Gosa + Zgosa Then
                KFlag = True
            Else

                Call CalcMartinNewell(L1x1, L1y1, L1z1, _
                                  L2x1, L2y1, L2z1, _
                                  L2x2, L2y2, L2z2, _
                                  kk1, kk2, kk3, kk4)
                index = CoordTool.PlanePointDist(kk1, kk2, kk3, kk4, L1x2, L1y2, L1z2)

                If Math.Abs(index) > Gosa + Zgosa Then
                    KFlag = True
                Else

                    Call CalcMartinNewell(L1x1, L1y1, L1z1, _
                                   L1x2, L1y2, L1z2, _
                                   L2x2, L2y2, L2z2, _
                                   kk1, kk2, kk3, kk4)

                    index = CoordTool.PlanePointDist(kk1, kk2, kk3, kk4, L2x1, L2y1, L2z1)

                    If Math.Abs(index) > Gosa + Zgosa Then
                        KFlag = True
                    Else

                        Call CalcMartinNewell(L1x1, L1y1, L1z1, _
                                        L1x2, L1y2, L1z2, _
                                        L2x1, L2y1, L2z1, _
                                        kk1, kk2, kk3, kk4)

                        index = CoordTool.PlanePointDist(kk1, kk2, kk3, kk4, L2x2, L2y2, L2z2)

                        If Math.Abs(index) > Gosa + Zgosa Then
                            KFlag = True
                        End If

                    End If
                End If
            End If


            '----------------------------  

            Dim x1s As Double
            Dim y1s As Double
            Dim z1s As Double
            Dim x2s As Double
            Dim y2s As Double
            Dim z2s As Double

            ' Only coplanar lines try this shortcut. Line2's start is mirrored across Line1 by a
            ' 180 degree turn. Moving from that start toward its mirror by Line2's length lands on
            ' Line2's end only when Line2 meets Line1 at a right angle, pointing from its start
            ' toward Line1. The midpoint of the start and its mirror is then the foot on Line1 and
            ' the intersection.
            If KFlag = False Then
                Call CoordTool.AxisRotate(L2x1, L2y1, L2z1, _
                                   L1x1, L1y1, L1z1, _
                                   L1x2, L1y2, L1z2, _
                                  180, x1s, y1s, z1s) 'Line1で折り返した点

                TT = CoordTool.PointPointDist3D(L2x1, L2y1, L2z1, L2x2, L2y2, L2z2) 'Line2の距離
                Call CoordTool.CalcMove3D(L2x1, L2y1, L2z1, L2x1, L2y1, L2z1, x1s, y1s, z1s, TT, x2s, y2s, z2s) '移動

                If CoordTool.PointPointDist3D(L2x2, L2y2, L2z2, x2s, y2s, z2s) < Zgosa Then


                    Qx1 = (L2x1 + x1s) / 2
                    Qx2 = Qx1
                    Qy1 = (L2y1 + y1s) / 2
                    Qy2 = Qy1
                    Qz1 = (L2z1 + z1s) / 2
                    Qz2 = Qz1
                    KR = 2

                    Dim Flag1, Flag2 As Boolean
                    Flag1 = False
                    Flag2 = False


                    'Line1

                    TT = CoordTool.PointPointDist3D(L1x1, L1y1, L1z1, L1x2, L1y2, L1z2) 'Line1の距離

                    CP = CoordTool.PointPointDist3D(L1x1, L1y1, L1z1, Qx1, Qy1, Qz1) 'Point1とQの距離
                    K0 = CoordTool.PointPointDist3D(L1x2, L1y2, L1z2, Qx1, Qy1, Qz1) 'Point2とQの距離

                    ' The intersection lies on a segment when its distances to the segment's two
                    ' ends add up to its length within Zgosa. Example: a length of 10 with
                    ' distances 4 and 6 passes, while 12 and 2 sum to 14 and fail.
                    If Math.Abs(TT - (CP + K0)) < Zgosa Then Flag1 = True

                    'Line2

                    TT = CoordTool.PointPointDist3D(L2x1, L2y1, L2z1, L2x2, L2y2, L2z2) 'Line2の距離

                    CP = CoordTool.PointPointDist3D(L2x1, L2y1, L2z1, Qx1, Qy1, Qz1) 'Point1とQの距離
                    K0 = CoordTool.PointPointDist3D(L2x2, L2y2, L2z2, Qx1, Qy1, Qz1) 'Point2とQの距離

                    If Math.Abs(TT - (CP + K0)) < Zgosa Then Flag2 = True

                    ' If the intersection is inside both segments, the function returns 1 at once.
                    ' Otherwise KR stays 2, both outputs hold the intersection, and the code
                    ' continues into the steps below.
                    If Flag1 = True And Flag2 = True Then        '直線が交差
                        KR = 1
                        Return KR
                    End If

                End If
            End If

            '-----------------------------------
            Dim t0, s0 As Double
            t0 = 0.1 '開始値 t = 0.1, s = 0.1
            s0 = 0.1
            For i As Integer = 1 To 100
                t = ((L2x1 + s0 * L2x2) * L1x2 + (L2y1 + s0 * L2y2) * L1y2 + (L2z1 + s0 * L2z2) * L1z2 - L1x1 * L1x2 - L1y1 * L1y2 - L1z1 * L1z2) _
                  / (L1x2 ^ 2 + L1y2 ^ 2 + L1z2 ^ 2)

                s = ((L1x1 + t * L1x2) * L2x2 + (L1y1 + t * L1y2) * L2y2 + (L1z1 + t * L1z2) * L2z2 - L2x1 * L2x2 - L2y1 * L2y2 - L2z1 * L2z2) _
                  / (L2x2 ^ 2 + L2y2 ^ 2 + L2z2 ^ 2)

                If Math.Abs(t0 - t) <= Zgosa And Math.Abs(s0 - s) <= Zgosa Then
                    Exit For
                End If
                t0 = t
                s0 = s
            Next i

            x1s = L1x1 + t * L1x2
            y1s = L1y1 + t * L1y2
            z1s = L1z1 + t * L1z2
            x2s = L2x1 + s * L2x2
            y2s = L2y1 + s * L2y2
            z2s = L2z1 + s * L2z2

            ' If the two points from the iteration lie within Gosa plus Zgosa of each other, both
            ' are returned with code 3, which replaces any earlier code 2.
            If CoordTool.PointPointDist3D(x1s, y1s, z1s, x2s, y2s, z2s) < Gosa + Zgosa Then
                'Line1の点とLine2の点の距離

                KR = 3
                Qx1 = x1s
                Qy1 = y1s
                Qz1 = z1s
                Qx2 = x2s
                Qy2 = y2s
                Qz2 = z2s

            End If

            '-----------------------------------
            If KR = 0 Then

                ' Closed-form fallback when nothing has been found yet. Bx and By are the
                ' distances along the unit directions V and W from each line's start to the
                ' mutually closest points. They come from solving (Q1 - Q2)·V = 0 and (Q1 - Q2)·W
                ' = 0, with Cs the cosine between the lines. Parallel lines make Kd zero and are
                ' skipped, and any exception leaves the code at 0.
                Try
                    Dim H As New CoordTool.Vector3D
                    Dim K As New CoordTool.Vector3D
                    Dim A As New CoordTool.Vector3D
                    Dim V As New CoordTool.Vector3D
                    Dim W As New CoordTool.Vector3D
                    Dim D As Double
                    Dim Cs, Kd, Bx, By As Double

                    H.x = L1x2 - L1x1
                    H.y = L1y2 - L1y1
                    H.z = L1z2 - L1z1
                    K.x = L2x2 - L2x1
                    K.y = L2y2 - L2y1
                    K.z = L2z2 - L2z1
                    A.x = L2x1 - L1x1
                    A.y = L2y1 - L1y1
                    A.z = L2z1 - L1z1

                    D = (H.x * H.x + H.y * H.y + H.z * H.z) ^ 0.5 '大きさに変換する
                    V.x = H.x / D
                    V.y = H.y / D
                    V.z = H.z / D
                    D = (K.x * K.x + K.y * K.y + K.z * K.z) ^ 0.5
                    W.x = K.x / D
                    W.y = K.y / D
                    W.z = K.z / D
                    Cs = DotProduct(V, W)
                    Kd = 1 - Cs * Cs

                    If Kd <> 0 Then

                        Bx = (DotProduct(A, V) - Cs * DotProduct(A, W)) / Kd
                        By = (Cs * DotProduct(A, V) - DotProduct(A, W)) / Kd

                        ' Q1 and Q2 are written here even when the code finally stays 0, so their
                        ' values only carry meaning together with the return code.
                        Qx1 = L1x1 + Bx * V.x
                        Qy1 = L1y1 + Bx * V.y
                        Qz1 = L1z1 + Bx * V.z
                        Qx2 = L2x1 + By * W.x
                        Qy2 = L2y1 + By * W.y
                        Qz2 = L2z1 + By * W.z

                        ' Closest points nearer than Zgosa mean the lines meet. The same mirror
                        ' test as above then chooses between 1 and 2, and when that test fails,
                        ' the code stays 0.
                        If CoordTool.PointPointDist3D(Qx1, Qy1, Qz1, Qx2, Qy2, Qz2) < Zgosa Then

                            '直線が交差
                            Call CoordTool.AxisRotate(L2x1, L2y1, L2z1, _
                                                  L1x1, L1y1, L1z1, _
                                                  L1x2, L1y2, L1z2, _
                                                  180, x1s, y1s, z1s) 'Line1で折り返した点

                            TT = CoordTool.PointPointDist3D(L2x1, L2y1, L2z1, L2x2, L2y2, L2z2) 'Line2の距離
                            Call CoordTool.CalcMove3D(L2x1, L2y1, L2z1, L2x1, L2y1, L2z1, x1s, y1s, z1s, TT, x2s, y2s, z2s) '移動

                            If CoordTool.PointPointDist3D(L2x2, L2y2, L2z2, x2s, y2s, z2s) < Zgosa Then


                                Qx1 = (L2x1 + x1s) / 2
                                Qx2 = Qx1
                                Qy1 = (L2y1 + y1s) / 2
                                Qy2 = Qy1
                                Qz1 = (L2z1 + z1s) / 2
                                Qz2 = Qz1
                                KR = 2

                                Dim Flag1, Flag2 As Boolean
                                Flag1 = False
                                Flag2 = False


                                'Line1

                                TT = CoordTool.PointPointDist3D(L1x1, L1y1, L1z1, L1x2, L1y2, L1z2) 'Line1の距離

                                CP = CoordTool.PointPointDist3D(L1x1, L1y1, L1z1, Qx1, Qy1, Qz1) 'Point1とQの距離
                                K0 = CoordTool.PointPointDist3D(L1x2, L1y2, L1z2, Qx1, Qy1, Qz1) 'Point2とQの距離

                                If Math.Abs(TT - (CP + K0)) < Zgosa Then Flag1 = True

                                'Line2

                                TT = CoordTool.PointPointDist3D(L2x1, L2y1, L2z1, L2x2, L2y2, L2z2) 'Line2の距離

                                CP = CoordTool.PointPointDist3D(L2x1, L2y1, L2z1, Qx1, Qy1, Qz1) 'Point1とQの距離
                                K0 = CoordTool.PointPointDist3D(L2x2, L2y2, L2z2, Qx1, Qy1, Qz1) 'Point2とQの距離

                                If Math.Abs(TT - (CP + K0)) < Zgosa Then Flag2 = True

                                If Flag1 = True And Flag2 = True Then        '直線が交差
                                    KR = 1
                                Else
                                    KR = 2
                                End If

                            End If

                        End If


                    End If

                Catch ex As Exception

                End Try
            End If
        End If

        Return KR
    End Function

    ''' <summary>
    ''' Allocates new Q1 and Q2 before delegating, so any objects the caller passed in are replaced
    ''' rather than changed.
    ''' </summary>
    Public Shared Function CalcCross3D(ByVal L11 As Point3D, ByVal L12 As Point3D, ByVal L21 As Point3D, ByVal L22 As Point3D, _
                                                 ByRef Q1 As Point3D, ByRef Q2 As Point3D, _
                                                 Optional Gosa As Double = 0.01) As Integer
        Q1 = New CoordTool.Point3D
        Q2 = New CoordTool.Point3D
        Return CalcCross3D(L11.x, L11.y, L11.z, L12.x, L12.y, L12.z, L21.x, L21.y, L21.z, L22.x, L22.y, L22.z, Q1.x, Q1.y, Q1.z, Q2.x, Q2.y, Q2.z, Gosa)
    End Function

    ''' <summary>
    ''' Same as above with both segments taken from Line3D objects.
    ''' </summary>
    Public Shared Function CalcCross3D(ByVal Lin1 As Line3D, ByVal Lin2 As Line3D, _
                                                 ByRef Q1 As Point3D, ByRef Q2 As Point3D, _
                                                Optional Gosa As Double = 0.01) As Integer
        Q1 = New CoordTool.Point3D
        Q2 = New CoordTool.Point3D
        Return CalcCross3D(Lin1.sx, Lin1.sy, Lin1.sz, Lin1.ex, Lin1.ey, Lin1.ez, Lin2.sx, Lin2.sy, Lin2.sz, Lin2.ex, Lin2.ey, Lin2.ez, Q1.x, Q1.y, Q1.z, Q2.x, Q2.y, Q2.z, Gosa)
    End Function


    ''' <summary>
    ''' Dot product used by CalcCross3D and CalcPointTurnDirection3D.
    ''' </summary>
    Private Shared Function DotProduct(ByVal a As CoordTool.Vector3D, ByVal b As CoordTool.Vector3D) As Double
        'ベクトルの内積
        Return a.x * b.x + a.y * b.y + a.z * b.z
    End Function

    Public Shared Function SlopeAngle(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double, _
                                      ByVal Ex As Double, ByVal Ey As Double, ByVal Ez As Double) As Double
        '直線の傾斜角度を求める

        Dim PI As Double
        Dim A As Double
        Dim R, Z As Double
        SlopeAngle = Nothing
        PI = System.Math.Atan(1) * 4
        ' Elevation of the segment above the horizontal plane in degrees, from -90 to 90: the
        ' arctangent of the height change over the horizontal distance in x and y. Example:
        ' (0,0,0) to (3,4,5) has a horizontal distance of 5 and a rise of 5, so 45. A vertical
        ' segment gives 90 upward or -90 downward, and coincident points also give -90.
        R = PointPointDist(Ex, Ey, Sx, Sy)
        Z = Ez - Sz
        If R = 0 Then
            If Sz < Ez Then
                A = 90
            Else
                A = -90
            End If
        Else
            A = (Math.Atan(Z / R) * 180) / PI
        End If
        SlopeAngle = A
    End Function

    ''' <summary>
    ''' Point3D form of the same elevation angle.
    ''' </summary>
    Public Shared Function SlopeAngle(ByVal Sp As CoordTool.Point3D, ByVal Ep As CoordTool.Point3D) As Double
        '直線の傾斜角度を求める
        Return SlopeAngle(Sp.x, Sp.y, Sp.z, Ep.x, Ep.y, Ep.z)
    End Function
    Public Shared Sub LineConnect3D(ByRef Tx As Double(), ByRef Ty As Double(), ByRef Tz As Double())

        Dim tmp_tx(), tmp_ty(), tmp_tz() As Double
        Dim i, j, so, ko As Integer
        Dim uv As Integer

        ' Removes interior points that lie within 0.0001 of the line through their two original
        ' neighbours, and always keeps the first and last point. Arrays with fewer than three
        ' points after index 0 are left untouched. Example: (0,0,0), (1,0,0), (2,0,0), (2,1,0)
        ' loses only the second point.
        uv = UBound(Tx)

        If uv < 3 Then Exit Sub

        j = 1
        ReDim tmp_tx(j), tmp_ty(j), tmp_tz(j)
        tmp_tx(j) = Tx(j)
        tmp_ty(j) = Ty(j)
        tmp_tz(j) = Tz(j)

        For i = 2 To uv - 1
            so = i - 1
            ko = i + 1
            ' The test uses the neighbours from the original list, not the last kept point, and
            ' checks the infinite line through them, so a point that doubles back along that line
            ' is removed too.
            If CheckPointInLine3D(Tx(so), Ty(so), Tz(so), Tx(ko), Ty(ko), Tz(ko), Tx(i), Ty(i), Tz(i), 0.0001) = True Then
            Else
                j = j + 1
                ReDim Preserve tmp_tx(j), tmp_ty(j), tmp_tz(j)
                tmp_tx(j) = Tx(i)
                tmp_ty(j) = Ty(i)
                tmp_tz(j) = Tz(i)
            End If

        Next

        j = j + 1
        ReDim Preserve tmp_tx(j), tmp_ty(j), tmp_tz(j)
        tmp_tx(j) = Tx(uv)
        tmp_ty(j) = Ty(uv)
        tmp_tz(j) = Tz(uv)

        uv = j
        ' ReDim on the ByRef arrays hands the caller new arrays of the reduced size; index 0 is
        ' reset to 0 and the kept points are copied from index 1 on.
        ReDim Tx(uv), Ty(uv), Tz(uv)

        For i = 1 To j
            Tx(i) = tmp_tx(i)
            Ty(i) = tmp_ty(i)
            Tz(i) = tmp_tz(i)
        Next


    End Sub
    Public Shared Sub LineConnect3D(ByRef Tp As CoordTool.Point3D())

        Dim tmp_tx(), tmp_ty(), tmp_tz() As Double
        Dim i, j, so, ko As Integer
        Dim uv As Integer

        uv = UBound(Tp)

        If uv < 3 Then Exit Sub

        j = 1
        ReDim tmp_tx(j), tmp_ty(j), tmp_tz(j)
        tmp_tx(j) = Tp(j).x
        tmp_ty(j) = Tp(j).y
        tmp_tz(j) = Tp(j).z

        For i = 2 To uv - 1
            so = i - 1
            ko = i + 1
            If CheckPointInLine3D(Tp(so).x, Tp(so).y, Tp(so).z, Tp(ko).x, Tp(ko).y, Tp(ko).z, Tp(i).x, Tp(i).y, Tp(i).z, 0.0001) = True Then
            Else
                j = j + 1
                ReDim Preserve tmp_tx(j), tmp_ty(j), tmp_tz(j)
                tmp_tx(j) = Tp(i).x
                tmp_ty(j) = Tp(i).y
                tmp_tz(j) = Tp(i).z
            End If

        Next

        j = j + 1
        ReDim Preserve tmp_tx(j), tmp_ty(j), tmp_tz(j)
        tmp_tx(j) = Tp(uv).x
        tmp_ty(j) = Tp(uv).y
        tmp_tz(j) = Tp(uv).z

        uv = j
        ' The Point3D version rebuilds the array with new Point3D objects from index 1, so Tp(0)
        ' becomes Nothing, and the caller's old point objects are no longer referenced by it.
        ReDim Tp(uv)

        For i = 1 To j
            Tp(i) = New CoordTool.Point3D
            Tp(i).x = tmp_tx(i)
            Tp(i).y = tmp_ty(i)
            Tp(i).z = tmp_tz(i)
        Next


    End Sub
    Public Shared Function CheckPointInLine3D(ByVal Lx1 As Double, ByVal Ly1 As Double, ByVal Lz1 As Double, _
                                              ByVal Lx2 As Double, ByVal Ly2 As Double, ByVal Lz2 As Double, _
                                              ByVal Px As Double, ByVal Py As Double, ByVal Pz As Double, _
                                              ByVal Gosa As Double) As Boolean
        Dim Dist1, Dist2 As Double
        Dim Lx, Ly, Lz As Double
        Dim TF As Boolean

        ' True when the point lies within Gosa plus Zgosa of the infinite line through the two
        ' points. For a line shorter than Zgosa, it checks closeness to either endpoint instead.
        TF = False

        '距離を求める

        If CoordTool.PointPointDist3D(Lx1, Ly1, Lz1, Lx2, Ly2, Lz2) < Zgosa Then
            '長さがほとんど０

            Dist1 = CoordTool.PointPointDist3D(Px, Py, Pz, Lx1, Ly1, Lz1) ' (始点と検査対象点までの距離)
            Dist2 = CoordTool.PointPointDist3D(Px, Py, Pz, Lx2, Ly2, Lz2) ' (終点と検査対象点までの距離)

            If Dist1 <= Gosa + Zgosa Then
                TF = True
            End If
            If Dist2 <= Gosa + Zgosa Then
                TF = True
            End If
        Else
            ' Mirroring the point across the line with a 180 degree AxisRotate puts the mirror at
            ' twice the point's distance from the line, so half the separation is that distance.
            ' Example: (0,3,0) against the x axis mirrors to (0,-3,0), a separation of 6, so the
            ' distance is 3.
            CoordTool.AxisRotate(Px, Py, Pz, Lx1, Ly1, Lz1, Lx2, Ly2, Lz2, 180, Lx, Ly, Lz)
            '（ラインを軸にして検査対象点を折り返し、検査対象点との距離を求める）
            If (CoordTool.PointPointDist3D(Px, Py, Pz, Lx, Ly, Lz) / 2) <= Gosa + Zgosa Then
                '(検査対象点とラインとの距離が許容範囲以下）
                TF = True  '（許容範囲内にある）
            End If

        End If

        Return TF

    End Function


    Public Shared Function LinePointDist3D(ByVal Lx1 As Double, ByVal Ly1 As Double, ByVal Lz1 As Double, _
                                           ByVal Lx2 As Double, ByVal Ly2 As Double, ByVal Lz2 As Double, _
                                           ByVal Px As Double, ByVal Py As Double, ByVal Pz As Double) As Double

        '********************************************************************
        'データ読込関数	： LinePointDist3D
        '作成日		： 2005.11.22
        '処理概要	： 直線と点の距離(3D)
        '********************************************************************

        '[引　数]	Lx1,Ly1,Lz1（I)	：直線始点座標
        '	Lx2,Ly2,Lz2（I)	：直線終点座標
        '	Px,Py,Pz（I)	：対象の点
        '
        '[戻り値]	Double		：距離

        Dim Lx, Ly, Lz As Double

        ' Unsigned distance to the infinite line by the same mirror-and-halve method; the
        ' endpoints must differ, since AxisRotate divides by their distance.
        Call AxisRotate(Px, Py, Pz, Lx1, Ly1, Lz1, Lx2, Ly2, Lz2, 180, Lx, Ly, Lz)
        '（ラインを軸にして検査対象点を折り返し、検査対象点との距離を求める）
        '********************************************
        Return CoordTool.PointPointDist3D(Px, Py, Pz, Lx, Ly, Lz) / 2		'RTN
    End Function

    Public Shared Function LinePointDist3D(ByVal L As Line3D, ByVal P As Point3D) As Double
        Dim Lx, Ly, Lz As Double

        ' Same mirror method with the line taken from a Line3D.
        Call AxisRotate(P.x, P.y, P.z, L.sx, L.sy, L.sz, L.ex, L.ey, L.ez, 180, Lx, Ly, Lz)
        '（ラインを軸にして検査対象点を折り返し、検査対象点との距離を求める）
        '********************************************
        Return CoordTool.PointPointDist3D(P.x, P.y, P.z, Lx, Ly, Lz) / 2
    End Function

    Public Shared Function LinePointDist3D(ByVal LS As Point3D, ByVal LE As Point3D, ByVal P As Point3D) As Double
        Dim Lx, Ly, Lz As Double

        Call AxisRotate(P.x, P.y, P.z, LS.x, LS.y, LS.z, LE.x, LE.y, LE.z, 180, Lx, Ly, Lz)
        '（ラインを軸にして検査対象点を折り返し、検査対象点との距離を求める）
        '********************************************
        Return CoordTool.PointPointDist3D(P.x, P.y, P.z, Lx, Ly, Lz) / 2
    End Function


    Public Shared Sub MinMax3D(ByVal p As CoordTool.Point3D, ByVal Dist As Double, ByRef Box As CoordTool.BoundingBox3D)
        '********************************************
        ' 点と距離から座標のMin Max を求める
        ' 入力  : p の点に対して、Dist の範囲で点を矩形にする
        ' Box : 既に入っている値と比較して座標選出する
        '********************************************
        If Box.Xmin > p.x - Dist Then Box.Xmin = p.x - Dist
        If Box.Ymin > p.y - Dist Then Box.Ymin = p.y - Dist
        If Box.Zmin > p.z - Dist Then Box.Zmin = p.z - Dist
        If Box.Xmax < p.x + Dist Then Box.Xmax = p.x + Dist
        If Box.Ymax < p.y + Dist Then Box.Ymax = p.y + Dist
        If Box.Zmax < p.z + Dist Then Box.Zmax = p.z + Dist

    End Sub
    ''' <summary>
    ''' Offsets the plane of three points by Dist along its normal (P2 - P1) × (P3 - P1). Each point
    ''' is moved perpendicular to the plane, and CalcMartinNewell fits the new plane through the
    ''' moved points in the original order. The second and third calls list the neighbours in
    ''' swapped order, which reverses their cross product, so -Dist moves those points the same way
    ''' as the first. Example: (0,0,0), (1,0,0), (0,1,0) with Dist 2 give the plane z = 2.
    ''' </summary>
    Public Shared Sub CalcPlaneTranslation(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, _
                                           ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, _
                                           ByVal x3 As Double, ByVal y3 As Double, ByVal z3 As Double, _
                                           ByVal Dist As Double, _
                                           ByRef Ka As Double, ByRef Kb As Double, ByRef Kc As Double, ByRef Kd As Double)
        '戻り値：なし
        ' 3点の平面を認識し、指定された寸法垂直移動した平面を求める
        '

        Dim xx1, yy1, zz1, xx2, yy2, zz2, xx3, yy3, zz3 As Double

        'p1を平面と垂直移動した座標を求める
        Call CoordTool.CalcPlaneVerticalPoint(x1, y1, z1, x2, y2, z2, x3, y3, z3, Dist, xx1, yy1, zz1)

        'p2を平面と垂直移動した座標を求める
        Call CoordTool.CalcPlaneVerticalPoint(x2, y2, z2, x1, y1, z1, x3, y3, z3, -Dist, xx2, yy2, zz2)

        'p3を平面と垂直移動した座標を求める
        Call CoordTool.CalcPlaneVerticalPoint(x3, y3, z3, x2, y2, z2, x1, y1, z1, -Dist, xx3, yy3, zz3)
        'xx1,yy1,zz1,xx2,yy2,zz2,xx3,yy3,zz3から平面の式を求める
        Call CoordTool.CalcMartinNewell(xx1, yy1, zz1, xx2, yy2, zz2, xx3, yy3, zz3, Ka, Kb, Kc, Kd)
    End Sub
    ''' <summary>
    ''' Point3D form of the same three moves and fit, returning a new Plane3D.
    ''' </summary>
    Public Shared Sub CalcPlaneTranslation(ByVal p1 As CoordTool.Point3D, ByVal p2 As CoordTool.Point3D, ByVal p3 As CoordTool.Point3D, _
                                               ByVal Dist As Double, _
                                               ByRef p As CoordTool.Plane3D)
        '戻り値：なし
        ' 3点の平面を認識し、指定された寸法垂直移動した平面を求める
        '
        p = New CoordTool.Plane3D
        Dim xyz1, xyz2, xyz3 As New CoordTool.Point3D

        'p1を平面と垂直移動した座標を求める
        Call CoordTool.CalcPlaneVerticalPoint(p1, p2, p3, Dist, xyz1)
        'p2を平面と垂直移動した座標を求める
        Call CoordTool.CalcPlaneVerticalPoint(p2, p1, p3, -Dist, xyz2)
        'p3を平面と垂直移動した座標を求める
        Call CoordTool.CalcPlaneVerticalPoint(p3, p2, p1, -Dist, xyz3)
        'xyz1,xyz2,xyz3から平面の式を求める
        Call CoordTool.CalcMartinNewell(xyz1, xyz2, xyz3, p)

    End Sub

    Public Shared Sub CalcPlaneVerticalPoint(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, _
                                              ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, _
                                              ByVal x3 As Double, ByVal y3 As Double, ByVal z3 As Double, _
                                              ByVal Dist As Double, _
                                              ByRef xx As Double, ByRef yy As Double, ByRef zz As Double)

        '戻り値：なし
        '平面を認識しその平面に対して垂直な点の座標を求める
        '1点から他のふたつの座標の平面を認識し、その平面に対して垂直な点の座標を求める
        Dim Vx1, Vy1, Vz1, Vx2, Vy2, Vz2, Vx, Vy, Vz As Double		' ベクトル
        Dim Xx1, Yy1, Zz1 As Double                         ' 法線ベクトルの移動
        '点１から点２へのベクトル
        Vx1 = x2 - x1
        Vy1 = y2 - y1
        Vz1 = z2 - z1

        '点１から点３へのベクトル
        Vx2 = x3 - x1
        Vy2 = y3 - y1
        Vz2 = z3 - z1

        '法線ベクトル(V1,V2)
        Vx = Vy1 * Vz2 - Vz1 * Vy2
        Vy = Vz1 * Vx2 - Vx1 * Vz2
        Vz = Vx1 * Vy2 - Vy1 * Vx2
        ' Moves the first point by Dist along the normal V1 × V2. CalcMove3D normalises that
        ' vector, so only its direction counts. Collinear or repeated points give a zero normal,
        ' and the point comes back unchanged. Example: (0,0,0) with (1,0,0) and (0,1,0) and Dist 3
        ' gives (0,0,3).
        CoordTool.CalcMove3D(x1, y1, z1, 0, 0, 0, Vx, Vy, Vz, Dist, Xx1, Yy1, Zz1)
        xx = Xx1
        yy = Yy1
        zz = Zz1

    End Sub

    '引数　p1   : 平面の定義点1
    ' p2   : 平面の定義点2
    ' p3   : 平面の定義点3
    ' Dist : 設定寸法(Dist > 0 の時、p1 を基準にしてp2,p3が左まわり）
    '戻り値　xyz    : 平面の定義点と垂直な点
    Public Shared Sub CalcPlaneVerticalPoint(ByVal p1 As CoordTool.Point3D, ByVal p2 As CoordTool.Point3D, ByVal p3 As CoordTool.Point3D, _
                                                ByVal Dist As Double, _
                                                  ByRef xyz As CoordTool.Point3D)
        '戻り値：なし
        '平面を認識しその平面に対して垂直な点の座標を求める
        '1点から他のふたつの座標の平面を認識し、その平面に対して垂直な点の座標を求める
        Dim Vx1, Vy1, Vz1, Vx2, Vy2, Vz2, Vx, Vy, Vz As Double		' ベクトル
        Dim Xx1, Yy1, Zz1 As Double     ' 法線ベクトルの移動
        '点１から点２へのベクトル
        Vx1 = p2.x - p1.x
        Vy1 = p2.y - p1.y
        Vz1 = p2.z - p1.z

        '点１から点３へのベクトル
        Vx2 = p3.x - p1.x
        Vy2 = p3.y - p1.y
        Vz2 = p3.z - p1.z

        '法線ベクトル(V1,V2)
        Vx = Vy1 * Vz2 - Vz1 * Vy2
        Vy = Vz1 * Vx2 - Vx1 * Vz2
        Vz = Vx1 * Vy2 - Vy1 * Vx2
        ' Same computation as the coordinate version, returning a new point.
        CoordTool.CalcMove3D(p1.x, p1.y, p1.z, 0, 0, 0, Vx, Vy, Vz, Dist, Xx1, Yy1, Zz1)
        xyz = New CoordTool.Point3D(Xx1, Yy1, Zz1)

    End Sub

    Public Shared Function VectorVectorDegree3D(ByVal Vx1 As Double, ByVal Vy1 As Double, ByVal Vz1 As Double _
                                                , ByVal Vx2 As Double, ByVal Vy2 As Double, ByVal Vz2 As Double, _
                                                Optional Gosa As Double = 0.0001) As Double
        '２つのベクトルのなす角度を求める
        Dim VectVectDeg3D As Double '結果を返すための変数
        Dim K1 As Double
        Dim Vx1n, Vy1n, Vz1n, Vx2n, Vy2n, Vz2n As Double           ' ベクトルの単位ベクトル
        Dim res, resv As Double
        Dim PI As Double

        '角度の求め方
        'cosθ
        PI = Math.PI
        VectVectDeg3D = 0
        'ベクトルの単位化


        K1 = System.Math.Sqrt(System.Math.Pow(Vx1, 2) + System.Math.Pow(Vy1, 2) + System.Math.Pow(Vz1, 2))
        ' A zero-length vector is left as it is, so its dot product is 0 and the result is 90.
        If K1 > 0 Then
            Vx1n = Vx1 / K1
            Vy1n = Vy1 / K1
            Vz1n = Vz1 / K1
        Else
            Vx1n = Vx1
            Vy1n = Vy1
            Vz1n = Vz1
        End If

        K1 = System.Math.Sqrt(System.Math.Pow(Vx2, 2) + System.Math.Pow(Vy2, 2) + System.Math.Pow(Vz2, 2))
        If K1 > 0 Then
            Vx2n = Vx2 / K1
            Vy2n = Vy2 / K1
            Vz2n = Vz2 / K1
        Else
            Vx2n = Vx2
            Vy2n = Vy2
            Vz2n = Vz2
        End If

        ' cos(θ)を求める
        res = Vx1n * Vx2n + Vy1n * Vy2n + Vz1n * Vz2n

        ' Returns the angle between the two directions taken as lines, from 0 to 90 degrees. A
        ' cosine within Gosa of 0 gives 90, and one within Gosa of ±1 gives 0; otherwise the
        ' result is the arctangent of |tan θ| derived from the cosine. Opposite directions
        ' therefore give 0, and (1,0,0) with (-1,1,0) gives 45 rather than 135.
        If Math.Abs(res) <= Gosa Then
            VectVectDeg3D = 90      'ベクトルが直交している
        Else
            If Math.Abs(res) >= 1 - Gosa Then
                resv = 0
            Else
                ' TANθを求める
                resv = System.Math.Sqrt((1 / (res * res)) - 1)
            End If
            VectVectDeg3D = (Math.Atan(resv)) * 180 / PI
        End If

        VectorVectorDegree3D = VectVectDeg3D

    End Function
    Public Shared Function VectorVectorDegree3D(ByVal V1 As CoordTool.Vector3D, ByVal V2 As CoordTool.Vector3D, _
                                            Optional Gosa As Double = 0.0001) As Double
        '２つのベクトルのなす角度を求める
        Return VectorVectorDegree3D(V1.x, V1.y, V1.z, V2.x, V2.y, V2.z, Gosa)
    End Function
    Public Shared Function CalcPointTurnDirection3D(ByVal Px() As Double, ByVal Py() As Double, ByVal Pz() As Double, ByVal vx As Double, ByVal vy As Double, ByVal vz As Double) As Integer
        '座標列の廻転方向を求める（１点めから３点目までを認識）
        '[説明]	座標列の廻転方向を求める。
        '	結果 : -1 時計まわり
        '	       0 直線
        '	       1 ：反時計まわり
        Dim Ret As Integer  '戻り値

        Dim p1, p2, p3 As CoordTool.Vector3D
        Dim v1, v2, v3 As CoordTool.Vector3D
        Dim Dot As Double

        ' Uses only points 1 to 3. The normal (p2 - p1) × (p3 - p1) is dotted with the viewing
        ' vector: a positive product returns -1, a negative one returns 1, and zero, from
        ' collinear points or a perpendicular view, returns 0. Fewer than three points also return
        ' 0.
        Ret = 0
        If UBound(Px) < 3 Then
            Return Ret
        End If

        p1 = New CoordTool.Vector3D(Px(1), Py(1), Pz(1))
        p2 = New CoordTool.Vector3D(Px(2), Py(2), Pz(2))
        p3 = New CoordTool.Vector3D(Px(3), Py(3), Pz(3))


        v1 = New CoordTool.Vector3D(p2.x - p1.x, p2.y - p1.y, p2.z - p1.z)
        v2 = New CoordTool.Vector3D(p3.x - p1.x, p3.y - p1.y, p3.z - p1.z)

        v3 = New CoordTool.Vector3D
        Call KeiGaiseki(v1, v2, v3)

        Dot = DotProduct(New CoordTool.Vector3D(vx, vy, vz), v3)

        If Dot > 0 Then
            Ret = -1
        ElseIf Dot < 0 Then
            Ret = 1
        End If

        Return Ret
    End Function
    Public Shared Function CalcPointTurnDirection3D(ByVal P() As CoordTool.Point3D, ByVal V As CoordTool.Point3D) As Integer
        '座標列の廻転方向を求める（１点めから３点目までを認識）
        '[説明]	座標列の廻転方向を求める。
        '	結果 : -1 時計まわり
        '	       0 直線
        '	       1 ：反時計まわり
        Dim Px(UBound(P)) As Double
        Dim Py(UBound(P)) As Double
        Dim Pz(UBound(P)) As Double
        For i As Integer = 1 To UBound(P)
            Px(i) = P(i).x
            Py(i) = P(i).y
            Pz(i) = P(i).z
        Next
        Return CalcPointTurnDirection3D(Px, Py, Pz, V.x, V.y, V.z)
    End Function
    Public Shared Function VectorParallelCheck(ByVal St1x As Double, ByVal St1y As Double, ByVal St1z As Double, _
                                               ByVal En1x As Double, ByVal En1y As Double, ByVal En1z As Double, _
                                               ByVal St2x As Double, ByVal St2y As Double, ByVal St2z As Double, _
                                               ByVal En2x As Double, ByVal En2y As Double, ByVal En2z As Double,
                                               Optional Gosa As Double = 10) As Boolean
        '2つのベクトル(3D)が平行かチェックする
        '　結果　True  : 平行
        '　　　　False : 平行ではない
        Dim Ret As Boolean
        Dim V1x, V1y, V1z As Double
        Dim V2x, V2y, V2z As Double
        Dim Vx, Vy, Vz As Double

        Ret = False

        V1x = En1x - St1x
        V1y = En1y - St1y
        V1z = En1z - St1z
        V2x = En2x - St2x
        V2y = En2y - St2y
        V2z = En2z - St2z

        '外積
        Vx = V1y * V2z - V1z * V2y
        Vy = V1z * V2x - V1x * V2z
        Vz = V1x * V2y - V1y * V2x


        ' Compares the length of V1 × V2 with Gosa. That length is |V1|·|V2|·sin θ, so the cut-off
        ' depends on both segment lengths as well as on the angle. Example: (10,0,0) against
        ' (0,1,0) gives exactly 10, which is not below the default 10, so the result is False.
        If Math.Sqrt(Math.Abs(Math.Pow(Vx, 2) + Math.Pow(Vy, 2) + Math.Pow(Vz, 2))) < Gosa Then  
            Ret = True
        End If

        Return Ret

    End Function
    ''' <summary>
    ''' Point3D form of the same cross-product comparison.
    ''' </summary>
    Public Shared Function VectorParallelCheck(ByVal St1 As CoordTool.Point3D, ByVal En1 As CoordTool.Point3D _
                                                , ByVal St2 As CoordTool.Point3D, ByVal En2 As CoordTool.Point3D, _
                                                Optional Gosa As Double = 10) As Boolean
        '2つのベクトル(3D)が平行かチェックする
        '　結果　True  : 平行
        '　　　　False : 平行ではない

        Return VectorParallelCheck(St1.x, St1.y, St1.z, En1.x, En1.y, En1.z, St2.x, St2.y, St2.z, En2.x, En2.y, En2.z, Gosa)

    End Function
    Public Shared Function PolygonWarpCheck3D(ByVal P() As CoordTool.Point3D) As Integer
        Dim Ret As Integer
        Dim Ax, Ay, Az, Bx, By, Bz As Double
        Dim RangeUV As Integer
        Dim Am As Double

        ' Return codes: 2 when some vertex lies more than Zgosa off the polygon's plane, 1 when
        ' two edges cross at a point more than 1 unit from all four of their ends, otherwise 0.
        ' The polygon is read from index 1 and closed from the last point back to the first.
        Ret = 0
        RangeUV = UBound(P)

        Dim Plane As CoordTool.Plane3D

        ' 面を得る
        Plane = New Plane3D(P(1).x, P(1).y, P(1).z, P(2).x, P(2).y, P(2).z, P(3).x, P(3).y, P(3).z)
        For i As Integer = 3 To RangeUV
            If CoordTool.CheckPointInLine3D(P(1).x, P(1).y, P(1).z, P(2).x, P(2).y, P(2).z, P(i).x, P(i).y, P(i).z, 0.001) = False Then
                Plane = New Plane3D(P(1), P(2), P(i - 1), P(i))
                Exit For
            End If
        Next


        ' 同一面チェック
        For i As Integer = 1 To RangeUV
            ' PlanePointDist divides out the normal length, so Zgosa acts as an absolute distance
            ' here.
            If Math.Abs(CoordTool.PlanePointDist(Plane.NormalX, Plane.NormalY, Plane.NormalZ, Plane.Offset, _
                                            P(i).x, P(i).y, P(i).z)) > _
                                            CoordTool.Zgosa Then
                Ret = 2             ' 同一面でない
                Return Ret
            End If
        Next

        Am = 1
        ' 交差チェック
        For I As Integer = 1 To RangeUV

            Dim ix1, iy1, iz1, ix2, iy2, iz2 As Double
            ix1 = P(I).x
            iy1 = P(I).y
            iz1 = P(I).z
            If I < RangeUV Then
                ix2 = P(I + 1).x
                iy2 = P(I + 1).y
                iz2 = P(I + 1).z
            Else
                ix2 = P(1).x
                iy2 = P(1).y
                iz2 = P(1).z
            End If

            For j As Integer = I + 1 To RangeUV

                Dim jx1, jy1, jz1, jx2, jy2, jz2 As Double
                jx1 = P(j).x
                jy1 = P(j).y
                jz1 = P(j).z

                If j < RangeUV Then
                    jx2 = P(j + 1).x
                    jy2 = P(j + 1).y
                    jz2 = P(j + 1).z
                Else
                    jx2 = P(1).x
                    jy2 = P(1).y
                    jz2 = P(1).z
                End If
                ' CalcCross3D also returns 1 at shared vertices, so adjacent edges always meet
                ' there; the distance test with Am = 1 ignores any meeting within 1 unit of the
                ' four ends. CalcCross3D runs with its default tolerance of 0.01.
                If CoordTool.CalcCross3D(ix1, iy1, iz1, ix2, iy2, iz2, jx1, jy1, jz1, jx2, jy2, jz2, Ax, Ay, Az, Bx, By, Bz) = 1 Then '1点で交わっている
                    If CoordTool.PointPointDist3D(Ax, Ay, Az, ix1, iy1, iz1) > Am And _
                        CoordTool.PointPointDist3D(Ax, Ay, Az, ix2, iy2, iz2) > Am And _
                        CoordTool.PointPointDist3D(Ax, Ay, Az, jx1, jy1, jz1) > Am And _
                        CoordTool.PointPointDist3D(Ax, Ay, Az, jx2, jy2, jz2) > Am Then             ' 交点から４点は距離がある
                        Ret = 1             '交差している
                        Return Ret
                    End If
                End If
            Next
        Next
        Ret = 0
        Return Ret

    End Function

    Public Shared Function CalcCross(ByVal Lx11 As Double, ByVal Ly11 As Double, ByVal Lx12 As Double, ByVal Ly12 As Double, ByVal Lx21 As Double, ByVal Ly21 As Double, ByVal Lx22 As Double, ByVal Ly22 As Double, ByRef Xx As Double, ByRef Yy As Double) As Short
        '２つの線分の交点座標を求める
        '戻り値
        ' 0 : 線分の範囲内で交差している
        ' 1 : 線分の延長上で交差している
        '-1 : 平行である

        Dim Ret As Short  '戻り値
        Dim Lx1, Ly1, Lx2, Ly2, Lx3, Ly3, Lx4, Ly4 As Double
        Dim A, B, C, D, E, F, G, H, I As Double
        Dim H1, H2 As Short

        Ret = 0
        Lx1 = Lx11
        Ly1 = Ly11
        Lx2 = Lx12
        Ly2 = Ly12
        Lx3 = Lx21
        Ly3 = Ly21
        Lx4 = Lx22
        Ly4 = Ly22

        ' Each segment is reordered so its left end comes first. This changes only which endpoint
        ' is first, so the intersection is unaffected, but the parallel case reports the left end
        ' of the first segment.
        If Lx1 > Lx2 Then
            H = Lx1
            Lx1 = Lx2
            Lx2 = H
            I = Ly1
            Ly1 = Ly2
            Ly2 = I
        End If
        If Lx3 > Lx4 Then
            H = Lx3
            Lx3 = Lx4
            Lx4 = H
            I = Ly3
            Ly3 = Ly4
            Ly4 = I
        End If

        '計算
        A = Ly2 - Ly1
        ' A, B, C and D, E, F are the implicit equations A*x + B*y + C = 0 of the lines through
        ' each segment; G is the determinant of the two normals, and the intersection follows by
        ' Cramer's rule.
        B = -(Lx2 - Lx1)
        C = Ly1 * (Lx2 - Lx1) - Lx1 * (Ly2 - Ly1)
        D = Ly4 - Ly3
        E = -(Lx4 - Lx3)
        F = Ly3 * (Lx4 - Lx3) - Lx3 * (Ly4 - Ly3)
        G = A * E - D * B

        ' G equals the product of both segment lengths and the sine of the angle between them, so
        ' this cut-off depends on length as well as angle.
        If Math.Abs(G) <= Zgosa Then
            Ret = -1
            '平行
            H = Lx1
            I = Ly1
            GoTo 190
        End If

        H = (B * F - E * C) / G
        I = (D * C - A * F) / G

        H1 = 0
        H2 = 0

        ' A point is inside a segment when its distances to both ends add up to the segment's
        ' length within Zgosa. Example: (0,0)-(2,2) and (0,2)-(2,0) meet at (1,1), 1.414 from each
        ' end of both, so 0 is returned.
        A = Math.Sqrt((Lx1 - H) * (Lx1 - H) + (Ly1 - I) * (Ly1 - I))
        B = Math.Sqrt((Lx2 - H) * (Lx2 - H) + (Ly2 - I) * (Ly2 - I))
        C = Math.Sqrt((Lx2 - Lx1) * (Lx2 - Lx1) + (Ly2 - Ly1) * (Ly2 - Ly1))
        If Math.Abs(C - (A + B)) <= Zgosa Then
            H1 = 1

        End If

        D = Math.Sqrt((Lx3 - H) * (Lx3 - H) + (Ly3 - I) * (Ly3 - I))
        E = Math.Sqrt((Lx4 - H) * (Lx4 - H) + (Ly4 - I) * (Ly4 - I))
        F = Math.Sqrt((Lx4 - Lx3) * (Lx4 - Lx3) + (Ly4 - Ly3) * (Ly4 - Ly3))
        If Math.Abs(F - (D + E)) <= Zgosa Then
            H2 = 1
        End If

        If (H1 = 1 And H2 = 1) Then
            Ret = 0
        Else
            Ret = 1
        End If

190:

        ' Both the parallel jump and the normal path end here, so Xx and Yy are always written.
        Xx = H
        Yy = I

        Return Ret

    End Function

    ''' <summary>
    ''' Allocates a new Pc and passes its fields for the core routine to fill.
    ''' </summary>
    Public Shared Function CalcCross(ByVal L11 As Point2D, ByVal L12 As Point2D, ByVal L21 As Point2D, ByVal L22 As Point2D, ByRef Pc As Point2D) As Short
        '２つの線分の交点座標を求める
        Pc = New CoordTool.Point2D
        Return CalcCross(L11.x, L11.y, L12.x, L12.y, L21.x, L21.y, L22.x, L22.y, Pc.x, Pc.y)
    End Function

    Public Shared Function CalcCross(ByVal L1 As Line2D, ByVal L2 As Line2D, ByRef Pc As Point2D) As Short
        '２つの線分の交点座標を求める
        Pc = New CoordTool.Point2D
        Return CalcCross(L1.sx, L1.sy, L1.ex, L1.ey, L2.sx, L2.sy, L2.ex, L2.ey, Pc.x, Pc.y)
    End Function

    Public Shared Sub CalcMove(ByVal Px As Double, ByVal Py As Double, ByVal Vx1 As Double, ByVal Vy1 As Double, ByVal Vx2 As Double, ByVal Vy2 As Double, ByVal Dist As Double, ByRef Xx As Double, ByRef Yy As Double)
        '距離指定移動

        Dim Nx, Ny, Ll, Vx, Vy As Double

        '方向ベクトルを求める
        Nx = Vx2 - Vx1
        Ny = Vy2 - Vy1
        '方向ベクトルを単位化
        If Nx = 0 Then
            If Ny > 0 Then
                Vx = 0
                Vy = 1
            Else
                Vx = 0
                Vy = -1
            End If
        ElseIf Ny = 0 Then
            If Nx > 0 Then
                Vx = 1
                Vy = 0
            Else
                Vx = -1
                Vy = 0
            End If
        Else
            Ll = Math.Sqrt(Nx * Nx + Ny * Ny)
            Vx = Nx / Ll
            Vy = Ny / Ll
        End If


        '座標を移動する
        Xx = Px + Dist * Vx   'X座標
        Yy = Py + Dist * Vy   'Y座標
    End Sub

    Public Shared Sub CalcMove(ByVal P As CoordTool.Point2D, ByVal V1 As CoordTool.Point2D, ByVal V2 As CoordTool.Point2D, ByVal Dist As Double, ByRef Pnew As CoordTool.Point2D)
        '距離指定移動
        Pnew = New CoordTool.Point2D
        Call CalcMove(P.x, P.y, V1.x, V1.y, V2.x, V2.y, Dist, Pnew.x, Pnew.y)
    End Sub
    Public Shared Sub CalcMove(ByVal P As CoordTool.Point2D, ByVal Vect As CoordTool.Vector2D, ByVal Dist As Double, ByRef Pnew As CoordTool.Point2D)
        '距離指定移動
        Pnew = New CoordTool.Point2D
        ' Vector form: the direction runs from the origin to (Vect.x, Vect.y).
        Call CalcMove(P.x, P.y, 0, 0, Vect.x, Vect.y, Dist, Pnew.x, Pnew.y)
    End Sub

    Public Shared Function CalcPointIntoRegion(ByVal Px#(), ByVal Py#(), ByVal CX#, ByVal CY#, Optional ByVal OnLineFlag As Boolean = True) As Boolean
        '指定座標が指定されたポリゴン上かを判定
        '戻り値
        'True  : 点が領域上にある
        'False : 点が領域の外にある
        Dim Cp As PointF     '領域の起点となる参照座標　Cp（添字1）；
        ' 次に参照する座標　Ck（添字i）
        Dim Flg As Integer   '領域の境をまたぐたびに交点数を加算する　
        Dim Flg1 As Boolean   'CX がどの象限にあるか判定
        Dim Flg2 As Boolean   'CY がどの象限にあるか判定
        Dim RET As Boolean    '戻り値

        RET = False  '初期値False

        ' The arrays are read from index 1; a missing array, or one holding only index 0, returns
        ' False.
        If Px Is Nothing OrElse UBound(Px) = 0 Then
            Return RET
        End If

        '最終値が先頭値を継いでいない場合は継ぐ
        '（座標は　先頭の座標と最終座標が同じであること）
        If Math.Abs(Px(Px.Length - 1) - Px(1)) > EPS OrElse _
           Math.Abs(Py(Py.Length - 1) - Py(1)) > EPS Then

            ' An open ring is closed by appending a copy of point 1. The arrays are ByVal, so
            ' ReDim Preserve builds local copies and the caller's arrays keep their length.
            ReDim Preserve Px(Px.Length - 1 + 1), Py(Py.Length - 1 + 1)
            Px(Px.Length - 1) = Px(1)
            Py(Py.Length - 1) = Py(1)
        End If

        ' With OnLineFlag set, a point within EPS of any edge counts as inside before any
        ' crossings are counted. The distance is measured only where the point projects inside
        ' that edge.
        If OnLineFlag = True Then

            '線上にあるか判定
            Dim lineFlag As Boolean
            For i As Integer = 1 To Px.Length - 1 - 1
                If Math.Abs(CoordTool.LinePointDistArea(Px(i), Py(i), Px(i + 1), Py(i + 1), CX, CY)) <= EPS Then
                    lineFlag = True
                    RET = lineFlag
                    Return RET
                End If
            Next
        End If

        ' Crossing count: Flg1 and Flg2 record whether the test point is left of or below the
        ' current vertex. When an edge passes from one side of the horizontal line through CY to
        ' the other, and crosses it at or to the right of CX, Flg changes by one: down for a
        ' downward edge, up for an upward one. A non-zero total, the winding number, means inside
        ' for either ring orientation.
        Cp.X = CSng(Px(1))
        Cp.Y = CSng(Py(1))

        Flg1 = CX <= Px(1)
        Flg2 = CY <= Py(1)
        Flg = 0
        '点がポリゴンに内に含まれているかチェック

        For i As Integer = 2 To Px.Length - 1
            Dim Ck As PointF
            ' The vertices pass through single-precision PointF values, so the crossing x compared
            ' with CX is computed at single precision.
            Ck.X = CSng(Px(i))
            Ck.Y = CSng(Py(i))

            If Flg2 <> (CY <= Py(i)) Then       '象限が変化していたならば
                If Flg1 = (CX <= Px(i)) Then
                    If Flg1 = True Then
                        If Flg2 = True Then
                            Flg = Flg - 1       '1 → 4 象限へ
                        Else
                            Flg = Flg + 1       '4 → 1 象限へ
                        End If
                    End If
                ElseIf CX <= (Cp.X + _
                                            ((Ck.X - Cp.X) * _
                                            (CY - Cp.Y) / (Ck.Y - Cp.Y))) Then
                    If Flg2 = True Then
                        Flg = Flg - 1           '1 → 4 象限へ
                    Else
                        Flg = Flg + 1           '4 → 1 象限へ
                    End If

                End If
            End If

            Cp.X = Ck.X                         '参照座標更新
            Cp.Y = Ck.Y
            Flg1 = CX <= Px(i)
            Flg2 = CY <= Py(i)
        Next i

        If Flg <> 0 Then                        '通過回数が０ならばポリゴンの外部
            RET = True
        Else
            RET = False
        End If
        Return RET
    End Function

    ''' <summary>
    ''' Copies the Point2D array into coordinate arrays from index 1 and runs the same test.
    ''' </summary>
    Public Shared Function CalcPointIntoRegion(ByVal P() As CoordTool.Point2D, ByVal Ck As CoordTool.Point2D, Optional ByVal OnLineFlag As Boolean = True) As Boolean
        '指定座標が指定されたポリゴン上かを判定
        Dim l As Integer = UBound(P)
        Dim x(l) As Double
        Dim y(l) As Double
        For i As Integer = 1 To l
            x(i) = P(i).x
            y(i) = P(i).y
        Next
        Return CalcPointIntoRegion(x, y, Ck.x, Ck.y, OnLineFlag)
    End Function

    Public Shared Function CalcAreaInside(ByVal Px#(), ByVal Py#(), ByVal CX#, ByVal CY#) As Integer
        '指定座標が指定されたポリゴン上かを判定
        '戻り値
        ' 1 : 交点数が奇数(内側)
        '-1 : 交点数が偶数(外側)
        ' 0 : 頂点上または辺上
        Const INF = 3.4028234663852886E+38
        Dim CX1, CY1, CX2, CY2 As Double        '象限判定に用いる半直線の座標
        Dim Cross As Integer             '交点数カウント
        Dim kx, ky As Double       ' CalcCrossパラメータ(交点座標)
        Dim Flg As Integer               ' CalcCrossパラメータ(フラグ)
        Dim Qcnt(4) As Integer           ' 象限交差カウント数格納
        Dim l As Double
        Dim i, j As Integer

        ' Four rays leave the point, going left, right, up and down, each as a segment from the
        ' point to INF. For each ray, every edge of the ring, closed from the last vertex back to
        ' the first, is tested with CalcCross.
        For i = 1 To 4
            '象限判定
            Select Case i
                Case 1
                    CX1 = -INF
                    CY1 = CY
                    CX2 = CX
                    CY2 = CY
                Case 2
                    CX1 = CX
                    CY1 = CY
                    CX2 = INF
                    CY2 = CY
                Case 3
                    CX1 = CX
                    CY1 = INF
                    CX2 = CX
                    CY2 = CY
                Case 4
                    CX1 = CX
                    CY1 = CY
                    CX2 = CX
                    CY2 = -INF
            End Select
            '本座標と他のすべての辺の判定
            For j = 1 To Px.Length - 1
                '頂点と重なった場合の処理
                '頂点Ｊ、Ｊ＋１
                Dim l0, l1 As Integer
                l0 = j
                l1 = j + 1
                If j = Px.Length - 1 Then
                    l1 = 1
                End If

                '１－指定座標とＪが同じか
                l = CoordTool.PointPointDist(Px(l0), Py(l0), CX, CY)
                ' A point within 0.0001 of a vertex or an edge returns 0 immediately, before any
                ' counting.
                If Math.Abs(l) <= 0.0001 Then
                    CalcAreaInside = 0
                    Exit Function
                End If

                '２－指定座標とＪ＋１が同じか
                l = CoordTool.PointPointDist(Px(l1), Py(l1), CX, CY)
                If Math.Abs(l) <= 0.0001 Then
                    CalcAreaInside = 0
                    Exit Function
                End If

                '３－線上に指定座標があるか
                l = CoordTool.LinePointDistArea(Px(l0), Py(l0), Px(l1), Py(l1), CX, CY)
                ' LinePointDistArea returns Double.MaxValue when the point projects outside the
                ' edge, so only distances within the edge's span count.
                If l <> Double.MaxValue And Math.Abs(l) <= 0.0001 Then
                    CalcAreaInside = 0
                    Exit Function
                End If

                '頂点が重ならない場合
                Flg = CalcCross(CX1, CY1, CX2, CY2, Px(l0), Py(l0), Px(l1), Py(l1), kx, ky)
                ' Only code 0 is counted, meaning an intersection inside both the ray and the
                ' edge.
                If Flg = 0 Then
                    '半直線と線分が交わる場合に
                    Select Case i
                        Case 1
                            If kx <= CX2 Then Qcnt(i) = Qcnt(i) + 1  '左側ならば
                        Case 2
                            If kx >= CX1 Then Qcnt(i) = Qcnt(i) + 1  '右側ならば
                        Case 3
                            If ky >= CY2 Then Qcnt(i) = Qcnt(i) + 1  '上側ならば
                        Case 4
                            If ky <= CY1 Then Qcnt(i) = Qcnt(i) + 1  '下側ならば
                    End Select
                End If
            Next
        Next
        '判定
        '外側の判定のために
        '一番交点が少ない方向で交点数を決定する
        If Qcnt(1) <= Qcnt(2) And Qcnt(1) <= Qcnt(3) And Qcnt(1) <= Qcnt(4) Then
            Cross = Qcnt(1)
        ElseIf Qcnt(2) <= Qcnt(1) And Qcnt(2) <= Qcnt(3) And Qcnt(2) <= Qcnt(4) Then
            Cross = Qcnt(2)
        ElseIf Qcnt(3) <= Qcnt(1) And Qcnt(3) <= Qcnt(2) And Qcnt(3) <= Qcnt(4) Then
            Cross = Qcnt(3)
        Else
            Cross = Qcnt(4)
        End If

        '交点が奇数なら内側なので　1
        '交点が偶数なら外側なので　-1
        If Cross Mod 2 = 0 Then
            Return -1
        End If

        Return 1

    End Function

    Public Shared Sub CalcVertical(ByVal Px As Double, ByVal Py As Double, ByVal Lx1 As Double, ByVal Ly1 As Double, ByVal Lx2 As Double, ByVal Ly2 As Double, ByRef Xx As Double, ByRef Yy As Double)
        '戻り値：なし
        'Parameter  Px : 点の座標
        ' Py
        ' Lx1 : 線の座標
        ' Ly1
        ' Lx2
        ' Ly2
        'Comment : 線に対して垂直な点の座標
        Dim A, B, C, D, E, F, G As Double

        ' Foot of the perpendicular from P to the line: A, B, C describe the line, D, E, F the
        ' perpendicular through P, and Cramer's rule solves the pair with G = A² + B². The line's
        ' ends must differ. Example: P (3,4) and the line (0,0)-(10,0) give (3,0).
        A = Ly2 - Ly1
        B = -(Lx2 - Lx1)                'A,Bは線の傾き
        C = Ly1 * (Lx2 - Lx1) - Lx1 * (Ly2 - Ly1)       'Cは線の切片
        D = -B                      'D,Eは線の垂直線
        E = A
        F = Px * B - Py * A               'Fは点の座標を垂直線に代入した値

        G = A * E - D * B

        Xx = (B * F - E * C) / G      'X座標
        Yy = (D * C - A * F) / G      'Y座標

    End Sub

    Public Shared Sub CalcVertical(ByVal P As CoordTool.Point2D, ByVal Line As CoordTool.Line2D, ByVal PVc As CoordTool.Point2D)
        If PVc Is Nothing Then PVc = New CoordTool.Point2D
        Call CalcVertical(P.x, P.y, Line.sx, Line.sy, Line.ex, Line.ey, PVc.x, PVc.y)
    End Sub

    ''' <summary>
    ''' Same result as CircleAreaBox under another name.
    ''' </summary>
    Public Shared Sub CircleMinMax(ByVal CX As Double, ByVal CY As Double, ByVal Rr As Double, ByVal R1 As Double, ByVal R2 As Double, _
                                    ByRef MinX As Double, ByRef MinY As Double, ByRef MaxX As Double, ByRef MaxY As Double)
        CircleAreaBox(CX, CY, Rr, R1, R2, MinX, MinY, MaxX, MaxY)
    End Sub

    Public Shared Sub CircleAreaBox(ByVal CX As Double, ByVal CY As Double, ByVal Rr As Double, ByVal R1 As Double, ByVal R2 As Double, ByRef MinX As Double, ByRef MinY As Double, ByRef MaxX As Double, ByRef MaxY As Double)
        '戻り値：なし
        'Parameter  Rr : 円の半径
        ' R1 : 開始角度
        ' R2 : 終了角度
        ' CX : 中心点座標(X)
        ' CY : 中心点座標(Y)
        'Comment : 円弧の範囲座標を求める

        Dim rs, re As Double		'角度修正用

        MinX = Double.MaxValue
        MaxX = Double.MinValue
        MinY = Double.MaxValue
        MaxY = Double.MinValue

        '注意　Clockwiseは逆(反時計)
        If R1 = 0 And R2 = 0 Then
            MinX = CX - Rr
            MinY = CY - Rr
            MaxX = CX + Rr
            MaxY = CY + Rr

            Exit Sub

        End If

        Dim LineX, LineY As Double
        ' Brings the angles into the range from 0 up to but not including 360 degrees; 360 becomes
        ' 0 and -90 becomes 270.
        rs = R1
        Do While rs > 0
            rs = rs - 360
        Loop
        Do While rs < 0
            rs = rs + 360
        Loop

        ' Each arc end is the angle-0 point (CX + Rr, CY) rotated counterclockwise about the
        ' centre, and the box starts from the two ends.
        LineX = CX + Rr
        LineY = CY
        Call CoordTool.Rotate(CX, CY, rs, LineX, LineY)
        If MinX > LineX Then MinX = LineX
        If MinY > LineY Then MinY = LineY
        If MaxX < LineX Then MaxX = LineX
        If MaxY < LineY Then MaxY = LineY


        re = R2
        Do While re > 0
            re = re - 360
        Loop
        Do While re < 0
            re = re + 360
        Loop

        LineX = CX + Rr
        LineY = CY
        Call CoordTool.Rotate(CX, CY, re, LineX, LineY)
        If MinX > LineX Then MinX = LineX
        If MinY > LineY Then MinY = LineY
        If MaxX < LineX Then MaxX = LineX
        If MaxY < LineY Then MaxY = LineY


        ' Any axis direction that the counterclockwise arc passes then widens the box to the full
        ' radius. When the start exceeds the end, the arc wraps through 0 degrees, so MaxX becomes
        ' CX + Rr, and the 90, 180 and 270 points count if they lie after the start or before the
        ' end. Example: 45 to 135 adds only the 90 point, giving y from CY + 0.707Rr to CY + Rr.
        If rs > re Then
            '回転の方向を考慮し、各軸上に円弧の点があるかチェック
            'Ｘ軸上
            MaxX = CX + Rr
            If rs < 90 Then MaxY = CY + Rr
            If rs < 180 Then MinX = CX - Rr
            If rs < 270 Then MinY = CY - Rr

            If re > 90 Then MaxY = CY + Rr
            If re > 180 Then MinX = CX - Rr
            If re > 270 Then MinY = CY - Rr
        Else
            If rs < 90 And re > 90 Then MaxY = CY + Rr
            If rs < 180 And re > 180 Then MinX = CX - Rr
            If rs < 270 And re > 270 Then MinY = CY - Rr

        End If

    End Sub
    Public Shared Function CalcCircleCircleCrossPoint(ByVal Cx1 As Double, ByVal Cy1 As Double, ByVal Cr1 As Double, ByVal Rs1 As Double, ByVal Re1 As Double, ByVal Cx2 As Double, ByVal Cy2 As Double, ByVal Cr2 As Double, ByVal Rs2 As Double, ByVal Re2 As Double, ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double) As Integer
        '２円の交点座標を求める
        '[戻り値]
        'Integer     :  2:  2つの交点を得ている
        '                     1: 1つの交点を得ている
        '                     0: 交点は無い
        'X1, Y1 ,  X2 , Y2 : 交点座標
        Dim R As Integer
        Dim d, x, y, theta0, theta1, thetapai, Kosa  As Double

        ' Kosa is the tolerance for coincident centres, for tangency and for coincident results.
        Kosa = 0.0001       '交差誤差

        thetapai = 0
        If thetapai = 0 Then
            thetapai = System.Math.Atan(1) * 4
        End If

        R = 0
        '中心間距離
        d = System.Math.Sqrt(System.Math.Pow((Cx1 - Cx2), 2) + System.Math.Pow((Cy1 - Cy2), 2))

        '------------------------------
        If Math.Abs(Cx1 - Cx2) < Kosa And Math.Abs(Cy1 - Cy2) < Kosa Then
        Else

            '２つの中心座標が異なるが計算誤差の結果一致と判断されると、
            '２円が点対称の位置にある場合に交点を求めてしまう問題がある。
            'Kosaの距離は誤差となるように数値の訂正。
            '------------------------------

            '２円の関係によって交点を求める
            If (d > (Cr1 + Cr2) Or d < Math.Abs(Cr1 - Cr2)) Or (Cr1 * Cr2 = 0) Then
            Else
                ' Centres within Kosa, circles too far apart, one circle inside the other, or a
                ' zero radius all give 0. External tangency within Kosa returns 1 at once, at the
                ' point Cr1 from centre 1 toward centre 2, without any arc check.
                If Math.Abs(d - (Cr1 + Cr2)) <= Kosa Then
                    Call CoordTool.CalcMove(Cx1, Cy1, Cx1, Cy1, Cx2, Cy2, Cr1, X1, Y1)
                    Return 1
                Else

                    ' Law of cosines: x is the cosine of the angle at centre 1 between the centre
                    ' line and each intersection, and theta1 is that angle in 0 to π. Example:
                    ' centres (0,0) and (8,0), both with radius 5, give x 0.8 and theta1 about
                    ' 36.87 degrees, so the points are (4,3) and (4,-3).
                    x = (Math.Pow(Cr1, 2) + Math.Pow(d, 2) - Math.Pow(Cr2, 2)) / (2 * Cr1 * d)

                    If x = 0 Then
                        theta1 = thetapai / 2
                    Else
                        theta1 = System.Math.Atan(Math.Sqrt(1 - Math.Pow(x, 2)) / x)
                        If theta1 < 0 Then theta1 = theta1 + thetapai
                    End If
                    x = Cx2 - Cx1
                    y = Cy2 - Cy1

                    ' theta0 is the direction from centre 1 to centre 2, taken as straight up or
                    ' straight down when the x difference is within Kosa.
                    If Math.Abs(x) > Kosa Then
                        theta0 = Math.Atan(y / x)
                        If x < 0 Then theta0 = theta0 + thetapai
                    Else
                        If y > 0 Then
                            theta0 = thetapai / 2
                        Else
                            theta0 = thetapai * 3 / 2
                        End If

                    End If

                    X1 = Cx1 + Cr1 * Math.Cos(theta0 + theta1)
                    Y1 = Cy1 + Cr1 * Math.Sin(theta0 + theta1)

                    X2 = Cx1 + Cr1 * Math.Cos(theta0 - theta1)
                    Y2 = Cy1 + Cr1 * Math.Sin(theta0 - theta1)

                    Dim flg1, flg2 As Boolean
                    ' Points closer than Kosa are treated as one point, as in internal tangency,
                    ' where theta1 is 0.
                    If Math.Abs(X1 - X2) < Kosa And Math.Abs(Y1 - Y2) < Kosa Then
                        flg1 = True
                        flg2 = False
                    Else
                        flg1 = True
                        flg2 = True
                    End If
                    '交点が円１の円弧上に存在しているかのチェック　
                    If flg1 = True Then
                        If (Rs1 = 0 And Re1 = 0) Then
                        Else

                            d = CoordTool.PointPointDegree360(Cx1, Cy1, X1, Y1)
                            If Rs1 > Re1 Then
                                If ((Rs1 <= d) And (d <= 360)) Or ((0 <= d) And (d <= Re1)) Then

                                Else
                                    flg1 = False
                                End If

                            Else
                                If Rs1 <= d And d <= Re1 Then

                                Else
                                    flg1 = False
                                End If
                            End If
                        End If
                    End If

                    '交点が円２の円弧上に存在しているかのチェック　
                    If flg1 = True Then
                        If (Rs2 = 0 And Re2 = 0) Then
                        Else
                            d = CoordTool.PointPointDegree360(Cx2, Cy2, X1, Y1)
                            If Rs2 > Re2 Then
                                If ((Rs2 <= d) And (d <= 360)) Or ((0 <= d) And (d <= Re2)) Then
                                Else
                                    flg1 = False
                                End If
                            Else
                                If Rs2 <= d And d <= Re2 Then
                                Else
                                    flg1 = False
                                End If
                            End If
                        End If
                    End If

                    '交点が円１の円弧上に存在しているかのチェック　
                    If flg2 = True Then
                        If (Rs1 = 0 And Re1 = 0) Then
                        Else
                            d = CoordTool.PointPointDegree360(Cx1, Cy1, X2, Y2)
                            If Rs1 > Re1 Then
                                If ((Rs1 <= d) And (d <= 360)) Or ((0 <= d) And (d <= Re1)) Then
                                Else
                                    flg2 = False
                                End If

                            Else
                                If Rs1 <= d And d <= Re1 Then
                                Else
                                    flg2 = False
                                End If
                            End If
                        End If
                    End If

                    '交点が円２の円弧上に存在しているかのチェック　
                    If flg2 = True Then
                        If (Rs2 = 0 And Re2 = 0) Then
                        Else
                            d = CoordTool.PointPointDegree360(Cx2, Cy2, X2, Y2)
                            If Rs2 > Re2 Then
                                If ((Rs2 <= d) And (d <= 360)) Or ((0 <= d) And (d <= Re2)) Then
                                Else
                                    flg2 = False
                                End If

                            Else
                                If Rs2 <= d And d <= Re2 Then
                                Else
                                    flg2 = False
                                End If
                            End If
                        End If
                    End If

                    ' When only the second point is valid, it is copied into X1, Y1, so a result
                    ' of 1 always sits in the first pair.
                    If flg1 = True And flg2 = True Then
                        R = 2
                    ElseIf flg1 = True Then
                        R = 1
                    ElseIf flg2 = True Then
                        R = 1
                        X1 = X2
                        Y1 = Y2
                    Else
                        R = 0
                    End If

                End If
            End If
        End If

        Return R

    End Function

    Public Shared Function CalcCircleCircleCrossPoint(ByVal Cir1 As Circle2D, ByVal Cir2 As Circle2D, _
                                                                ByRef P1 As Point2D, ByRef P2 As Point2D) As Integer
        ' P1 and P2 must already exist. Their fields are written only for the results found, so
        ' the others keep their earlier values.
        Return CalcCircleCircleCrossPoint(Cir1.cx, Cir1.cy, Cir1.r, Cir1.StartAngle, Cir1.EndAngle, _
                                          Cir2.cx, Cir2.cy, Cir2.r, Cir2.StartAngle, Cir2.EndAngle, _
                                          P1.x, P1.y, P2.x, P2.y)
    End Function


    Public Shared Function CalcThreePointToCenterPoint(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double, ByRef Ox As Double, ByRef Oy As Double, ByRef RR As Double) As Boolean
        '戻り値：True :３点が直線上にない
        ' False:３点が直線上にある
        '3点を通る円の中心を求める
        Dim A, B, C, D, G As Double
        Dim Px1, Py1, Px2, Py2, Px3, Py3 As Double

        ' Inputs are rounded to one decimal through Format and Val before any work, so the centre
        ' and radius belong to the rounded points.
        Px1 = Val(Format(X1, "0.0"))
        Py1 = Val(Format(Y1, "0.0"))
        Px2 = Val(Format(X2, "0.0"))
        Py2 = Val(Format(Y2, "0.0"))
        Px3 = Val(Format(X3, "0.0"))
        Py3 = Val(Format(Y3, "0.0"))

        CalcThreePointToCenterPoint = True


        '直線上にあるか判定
        If Math.Abs(LinePointDist(Px1, Py1, Px2, Py2, Px3, Py3)) <= 0.0001 Then
            CalcThreePointToCenterPoint = False
            Exit Function
        End If

        ' If the third point lies half a chord length from the midpoint of the first two, those
        ' two form a diameter and the midpoint is the centre. Example: (0,0), (2,0), (1,1) give
        ' centre (1,0) and radius 1.
        A = CoordTool.PointPointDist((Px1 + Px2) / 2, (Py1 + Py2) / 2, Px3, Py3) '２点の中点と３点目との距離
        If A <> Double.MaxValue AndAlso Math.Abs(A - CoordTool.PointPointDist(Px1, Py1, Px2, Py2) / 2) <= 0.0001 Then
            '２点の中点が中心となる場合の半径
            RR = A
            Ox = (Px1 + Px2) / 2
            Oy = (Py1 + Py2) / 2

            Return True
        End If

        ' General case: solves x² + y² + D*x + B*y + G = 0 through all three points by eliminating
        ' one unknown at a time, and picks the elimination that avoids dividing by a near-zero y
        ' difference. The centre and radius then follow from completing the square. Example:
        ' (0,0), (4,0), (0,2) give D -4, B -2 and G 0, so the centre is (2,1) and the radius √5.
        If Math.Abs(Py2 - Py3) < 0.0001 Then
            A = Px2 - Px3
        ElseIf (Px2 - Px3) * (Py1 - Py3) = 0 Then
            A = Px1 - Px3
        Else
            A = Px1 - Px3 - (((Px2 - Px3) * (Py1 - Py3)) / (Py2 - Py3))
        End If


        B = Math.Pow(Px3, 2) - Math.Pow(Px1, 2) + Math.Pow(Py3, 2) - Math.Pow(Py1, 2)


        If Math.Abs(Py2 - Py3) < 0.0001 Then
            C = B - (Math.Pow(Px3, 2) - Math.Pow(Px2, 2) + Math.Pow(Py3, 2) - Math.Pow(Py2, 2))
        Else
            C = ((Math.Pow(Px3, 2) - Math.Pow(Px2, 2) + _
                Math.Pow(Py3, 2) - Math.Pow(Py2, 2)) * (Py1 - Py3)) / _
                (Py2 - Py3)
        End If

        D = (B - C) / A
        A = Math.Pow(Px3, 2) - Math.Pow(Px2, 2) + Math.Pow(Py3, 2) - Math.Pow(Py2, 2)
        If Math.Abs(Py2 - Py3) < 0.0001 Then
            B = (Math.Pow(Px3, 2) - Math.Pow(Px1, 2) + Math.Pow(Py3, 2) - Math.Pow(Py1, 2) - (D * (Px1 - Px3))) / (Py1 - Py3)
        Else
            B = (A - (D * (Px2 - Px3))) / (Py2 - Py3)
        End If

        G = -((Math.Pow(Px1, 2) + Math.Pow(Py1, 2) + (D * Px1) + (B * Py1)))
        Ox = -(D / 2)
        Oy = -(B / 2)
        RR = Math.Sqrt(Math.Pow(D, 2) / 4 + Math.Pow(B, 2) / 4 - G)

    End Function

    Public Shared Function CalcThreePointToCenterPoint(ByVal P1 As Point2D, ByVal P2 As Point2D, ByVal P3 As Point2D, ByRef cir As CoordTool.Circle2D) As Boolean
        '3点を通る円の中心を求める
        Return CalcThreePointToCenterPoint(P1.x, P1.y, P2.x, P2.y, P3.x, P3.y, cir.cx, cir.cy, cir.r)
    End Function


    Public Shared Sub Clipping(ByRef Lx1 As Double, ByRef Ly1 As Double, ByRef Lx2 As Double, ByRef Ly2 As Double, ByVal Cx1 As Double, ByVal Cy1 As Double, ByVal Cx2 As Double, ByVal Cy2 As Double, ByRef Iret As Short)
        '戻り値：なし
        'Parameter：Lx1 : 直線端点１の座標 (edit)
        ' :Ly1 :
        ' :Lx2 : 直線端点２の座標 (edit)
        ' :Ly2 :
        ' :Cx1 : クリップ領域左上頂点の座標
        ' :Cy1 :
        ' :Cx2 : クリップ領域右下頂点の座標
        ' :Cy2 :
        ' :Iret : 入力 0以外の時、端点座標を更新する
        '         出力 直線とクリップ領域の位置 (0:領域内,1:クリップした,-1:領域外)
        Dim Lx1_2, Ly1_2, Lx2_2, Ly2_2, cx1_2, cy1_2, cx2_2, cy2_2 As Double
        Dim flag As Short

        Dim d1 As Short
        Dim d2 As Short
        Dim d3 As Short
        Dim dOut As Short
        Dim dx As Double
        Dim dy As Double
        Dim fp2 As Double
        Dim fp3 As Double

        ' Iret is read here as the write-back switch, then reused below for the result.
        flag = Iret

        Lx1_2 = Lx1
        Ly1_2 = Ly1
        Lx2_2 = Lx2
        Ly2_2 = Ly2
        cx1_2 = Cx1
        cy1_2 = Cy1
        cx2_2 = Cx2
        cy2_2 = Cy2

        ' The region corners may come in any order; they are sorted so that cx1_2 and cy1_2 hold
        ' the minimums.
        If cx1_2 > cx2_2 Then
            Dim Swap As Double
            Swap = cx1_2
            cx1_2 = cx2_2
            cx2_2 = Swap
        End If
        If cy1_2 > cy2_2 Then
            Dim Swap As Double
            Swap = cy1_2
            cy1_2 = cy2_2
            cy2_2 = Swap
        End If

        '端点座標のフラグ処理
        ' 0 ---> クリップ領域内部に存在するとき
        ' 0以外 ---> クリップ領域外部に存在するとき
        d1 = 0
        '  始点座標(xy)について設定( bit0    ：  x < cx1)
        '                          ( bit1    ：  x > cx2)
        '                          ( bit2    ：  y < cy1)
        '                          ( bit3    ：  y > cy2)
        '  終点座標(xy)について同様に設定

        If Lx1_2 < cx1_2 Then d1 = d1 + 1
        If Lx1_2 > cx2_2 Then d1 = d1 + 2
        If Ly1_2 < cy1_2 Then d1 = d1 + 4
        If Ly1_2 > cy2_2 Then d1 = d1 + 8

        d2 = 0
        If Lx2_2 < cx1_2 Then d2 = d2 + 1
        If Lx2_2 > cx2_2 Then d2 = d2 + 2
        If Ly2_2 < cy1_2 Then d2 = d2 + 4
        If Ly2_2 > cy2_2 Then d2 = d2 + 8
        '

        Iret = 0
        ' Cohen-Sutherland loop. While an end is outside, a shared outcode bit means both ends lie
        ' beyond the same edge, and the line is rejected with -1. Otherwise one outside end moves
        ' to its crossing with a violated edge and its code is recomputed, until both codes are 0.
        ' Example: (-5,5)-(5,5) in (0,0)-(10,10) moves the start to (0,5) and returns 1.
        If d1 = 0 And d2 = 0 Then
            '両方の端点が内部（境界線上を含む）に存在するとき
        Else              'それ以外のとき

            dx = Lx2_2 - Lx1_2
            dy = Ly2_2 - Ly1_2

            Iret = 1
            While Not (d1 = 0 And d2 = 0)
                If (d1 And d2) <> 0 Then
                    Iret = -1
                    Exit While
                End If

                '内部に含まれない側の端点の設定
                If d1 <> 0 Then
                    dOut = d1
                Else
                    dOut = d2
                End If

                '交点座標の計算( bit0    ：  x = cx1)
                '             ( bit1    ：  x = cx2)
                '             ( bit2    ：  y = cy1)
                '             ( bit3    ：  y = cy2)
                If (dOut And 1) <> 0 Then         'Ｘ座標の辺と交差
                    ' The divisor here is never zero. A vertical line with an end left or right of
                    ' the region has both ends on that side, and the shared-bit test has already
                    ' ended the loop; the same holds for horizontal lines and dy.
                    fp2 = cx1_2
                    fp3 = Ly1_2 + dy * (fp2 - Lx1_2) / dx

                ElseIf (dOut And 2) <> 0 Then    'Ｘ座標の辺と交差
                    fp2 = cx2_2
                    fp3 = Ly1_2 + dy * (fp2 - Lx1_2) / dx

                ElseIf (dOut And 4) <> 0 Then    'Ｙ座標の辺と交差
                    fp3 = cy1_2
                    fp2 = Lx1_2 + dx * (fp3 - Ly1_2) / dy

                ElseIf (dOut And 8) <> 0 Then     'Ｙ座標の辺と交差
                    fp3 = cy2_2
                    fp2 = Lx1_2 + dx * (fp3 - Ly1_2) / dy

                End If

                'フラグ処理(新しく求めた交点が内部に存在するかの設定)
                d3 = 0

                If fp2 < cx1_2 Then d3 = d3 + 1
                If fp2 > cx2_2 Then d3 = d3 + 2
                If fp3 < cy1_2 Then d3 = d3 + 4
                If fp3 > cy2_2 Then d3 = d3 + 8

                If dOut = d1 Then
                    '始点座標が外部に存在する場合、始点座標を交点座標と置き換え
                    Lx1_2 = fp2
                    Ly1_2 = fp3
                    d1 = d3         ' 新しく求めた交点のフラグ
                Else
                    '終点座標と置き換え
                    Lx2_2 = fp2
                    Ly2_2 = fp3
                    d2 = d3
                End If
            End While
        End If

        ' Only a non-zero Iret on input writes the clipped ends back; with zero, the call just
        ' classifies the line.
        If flag <> 0 Then
            Lx1 = Lx1_2
            Ly1 = Ly1_2
            Lx2 = Lx2_2
            Ly2 = Ly2_2
        End If

    End Sub

    Public Shared Sub Clipping(ByRef L1 As CoordTool.Point2D, ByRef L2 As CoordTool.Point2D, ByVal C1 As CoordTool.Point2D, ByVal C2 As CoordTool.Point2D, ByRef Iret As Short)
        ' Passes the points' fields ByRef, so with a non-zero Iret the caller's points are clipped
        ' in place.
        Call Clipping(L1.x, L1.y, L2.x, L2.y, C1.x, C1.y, C2.x, C2.y, Iret)
    End Sub

    Public Shared Sub Clipping(ByRef Line As CoordTool.Line2D, ByVal C1 As CoordTool.Point2D, ByVal C2 As CoordTool.Point2D, ByRef Iret As Short)
        Call Clipping(Line.sx, Line.sy, Line.ex, Line.ey, C1.x, C1.y, C2.x, C2.y, Iret)
    End Sub

    Public Shared Sub LineCircleCrossPoint(ByVal Lx1 As Double, ByVal Ly1 As Double, ByVal Lx2 As Double, ByVal Ly2 As Double, ByVal CX As Double, ByVal CY As Double, ByVal Rr As Double, ByVal R1 As Double, ByVal R2 As Double, ByRef Cx1 As Double, ByRef Cy1 As Double, ByRef Cx2 As Double, ByRef Cy2 As Double, ByRef Iret As Short)
        'Parameter  : Iret : 結果フラグ
        '              1 : 交点１あり  2 : 交点１が線分内  4 : 交点１が円弧内
        '             16 : 交点２あり 32 : 交点２が線分内 64 : 交点２が円弧内
        ' :Cx1 : 線と円の交点座標１
        ' :Cy1 :
        ' :Cx2 : 線と円の交点座標２
        ' :Cy2 :
        '戻り値：なし
        '[説明]	１.線と円との交点の座標を求める
        '	２.円弧の角度範囲内であるか比較する
        '	　　その結果の組み合わせを返す
        'Comment : 直線と円の交点座標を求める

        '[内容]	
        '	①平面上にある直線と円の方程式を求める
        '	②①を連立方程式として１変数関数に書き換える
        '	③②を２次方程式と解釈し、xまたはyについて解く
        '	④解の公式を代入してもとに戻す

        Dim A, B, C, D, E, F, G As Double
        Dim Kp, Kq, K As Double
        Dim Lx1_2, Ly1_2, Lx2_2, Ly2_2 As Double
        Dim Ox_2, Oy_2, Rr_2, R1_2, R2_2 As Double
        Dim X1, Y1, X2, Y2 As Double

        Lx1_2 = Lx1
        Ly1_2 = Ly1
        Lx2_2 = Lx2
        Ly2_2 = Ly2
        Ox_2 = CX
        Oy_2 = CY
        Rr_2 = Rr
        R1_2 = R1
        R2_2 = R2

        Iret = 0

        X1 = 0
        Y1 = 0
        X2 = 0
        Y2 = 0

        '直線の式 A*x + B*y + C = 0
        A = Ly1_2 - Ly2_2
        B = Lx2_2 - Lx1_2
        C = Lx1_2 * Ly2_2 - Lx2_2 * Ly1_2

        '円の式 x^2 + y^2 + D*x + E*y + F = 0
        D = -2 * Ox_2
        E = -2 * Oy_2
        F = Ox_2 * Ox_2 + Oy_2 * Oy_2 - Rr_2 * Rr_2

        ' Solves for y when |A| ≥ |B| and for x otherwise, so the back-substitution divides by the
        ' larger of A and B; the line's ends must differ, since both would otherwise be zero.
        If Math.Abs(A) >= Math.Abs(B) Then
            'yについて解く
            G = A * A + B * B
            Kp = 2 * B * C + A * A * E - A * B * D
            Kq = C * C - A * C * D + A * A * F
            K = Kp * Kp - 4 * G * Kq
            If K >= 0 Then
                ' A zero discriminant gives one tangent point with only bit 1 set; otherwise both
                ' roots set bits 1 and 16.
                If K = 0 Then
                    Iret = Iret Or 1
                    Y1 = -Kp / (2 * G)
                    X1 = -(B * Y1 + C) / A

                Else
                    ' Example: the line (-10,0)-(10,0) and a circle of radius 5 at the origin give
                    ' K = 16,000,000 and roots x = ±5 at y = 0.
                    K = Math.Sqrt(K)
                    Iret = Iret Or 1
                    Y1 = (-Kp + K) / (2 * G)
                    X1 = -(B * Y1 + C) / A
                    Iret = Iret Or 16
                    Y2 = (-Kp - K) / (2 * G)
                    X2 = -(B * Y2 + C) / A
                End If
            End If
        Else
            'xについて解く
            G = A * A + B * B
            Kp = 2 * A * C + B * B * D - A * B * E
            Kq = C * C - B * C * E + B * B * F
            K = Kp * Kp - 4 * G * Kq
            If K >= 0 Then
                If K = 0 Then
                    Iret = Iret Or 1
                    X1 = -Kp / (2 * G)
                    Y1 = -(A * X1 + C) / B
                Else
                    K = Math.Sqrt(K)
                    Iret = Iret Or 1
                    X1 = (-Kp + K) / (2 * G)
                    Y1 = -(A * X1 + C) / B

                    Iret = Iret Or 16
                    X2 = (-Kp - K) / (2 * G)
                    Y2 = -(A * X2 + C) / B
                End If
            End If
        End If

        ' Sorting the ends gives the segment's bounding box; since the points found are on the
        ' line, being inside that box means being on the segment.
        A = Lx1_2
        B = Ly1_2
        C = Lx2_2
        D = Ly2_2

        If A > C Then         '並び替え
            E = A
            A = C
            C = E
        End If

        If B > D Then         '並び替え
            E = B
            B = D
            D = E
        End If

        '許容判定
        If (Iret And 1) <> 0 Then
            If (A <= X1 And X1 <= C) And (B <= Y1 And Y1 <= D) Then Iret = Iret Or 2

            ' Equal arc limits mean a full circle. Otherwise AngleInArc decides, and it measures
            ' in radians, so R1 and R2 reach it unconverted and are compared as radians.
            If R1_2 = R2_2 Then
                Iret = Iret Or 4
            ElseIf AngleInArc(X1, Y1, Ox_2, Oy_2, R1_2, R2_2) <> 0 Then
                Iret = Iret Or 4
            End If
        End If

        If (Iret And 16) <> 0 Then
            If (A <= X2 And X2 <= C) And (B <= Y2 And Y2 <= D) Then Iret = Iret Or 32
            If R1_2 = R2_2 Then
                Iret = Iret Or 64
            ElseIf AngleInArc(X2, Y2, Ox_2, Oy_2, R1_2, R2_2) <> 0 Then
                Iret = Iret Or 64
            End If
        End If

        '開始点に近い順番で交点が並ぶ様に入れ替え
        If (Iret And 17) = 17 Then
            ' When both points exist and the second is nearer the line start, the points and the
            ' flag nibbles are swapped. The low nibble only holds bits 1, 2 and 4, so Iret / 16
            ' has a fraction of at most 7/16; CLng rounds that down, leaving the old high nibble.
            ' Iret * 16 masked with 240 moves the low nibble up. Example: 1+4+16+32 = 53 becomes
            ' 1+2+16+64 = 83.
            If (X1 - Lx1_2) * (X1 - Lx1_2) + (Y1 - Ly1_2) * (Y1 - Ly1_2) > (X2 - Lx1_2) * (X2 - Lx1_2) + (Y2 - Ly1_2) * (Y2 - Ly1_2) Then

                Dim SW1 As Double
                Dim SW2 As Double
                Dim SW5 As Double
                Dim SW6 As Double
                SW5 = Iret / 16
                SW6 = Iret * 16
                Iret = CShort((CLng(SW5) And 15) Or (CLng(SW6) And 240))
                SW1 = X1
                SW2 = Y1
                X1 = X2
                Y1 = Y2
                X2 = SW1
                Y2 = SW2
            End If
        End If

        Cx1 = X1
        Cy1 = Y1
        Cx2 = X2
        Cy2 = Y2

    End Sub

    Public Shared Sub LineCircleCrossPoint(ByVal L1 As Point2D, ByVal L2 As Point2D, ByVal CX As Double, ByVal CY As Double, ByVal Rr As Double, ByVal R1 As Double, ByVal R2 As Double, ByRef C1 As Point2D, ByRef C2 As Point2D, ByRef Iret As Short)
        ' Allocates new C1 and C2 and lets the core routine fill them.
        C1 = New CoordTool.Point2D
        C2 = New CoordTool.Point2D
        Call LineCircleCrossPoint(L1.x, L1.y, L2.x, L2.y, CX, CY, Rr, R1, R2, _
                                  C1.x, C1.y, C2.x, C2.y, Iret)
    End Sub

    Public Shared Sub LineCircleCrossPoint(ByVal Line As Line2D, ByVal CX As Double, ByVal CY As Double, ByVal Rr As Double, ByVal R1 As Double, ByVal R2 As Double, ByRef C1 As Point2D, ByRef C2 As Point2D, ByRef Iret As Short)
        C1 = New CoordTool.Point2D
        C2 = New CoordTool.Point2D
        Call LineCircleCrossPoint(Line.sx, Line.sy, Line.ex, Line.ey, CX, CY, Rr, R1, R2, _
                                  C1.x, C1.y, C2.x, C2.y, Iret)
    End Sub

    Private Shared Function AngleInArc(ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal d As Double, ByVal e As Double, ByVal f As Double) As Short
        '点(a,b)の中心(c,d)からの角度が円弧の範囲(e～f)内か判定する

        Dim Ag As Double		        '角度
        Dim PI As Double		    '円周率
        Dim X, Y As Double
        '円周率を求める

        If PI = 0 Then
            PI = Math.Atan(1) * 4
        End If

        ' Returns -1 when the direction from (c, d) to (a, b) lies on the arc from e
        ' counterclockwise to f, else 0, with all angles in radians. The direction is an
        ' arctangent of the smaller difference over the larger, adjusted by π for the half-plane.
        X = a - c
        Y = b - d
        If Math.Abs(X) > Math.Abs(Y) Then
            Ag = Math.Atan(Y / X)
            If X < 0 Then
                Ag = Ag + PI
            End If

        Else
            Ag = PI / 2 - Math.Atan(X / Y)
            If Y < 0 Then
                Ag = Ag + PI
            End If
        End If

        ' Ag is shifted by whole turns into [e, e + 2π) and f into (e, e + 2π], so a single
        ' comparison works even when the arc crosses 0. Example: e 5.5, f 0.5 and a direction of
        ' 0.2 move f to about 6.78 and Ag to about 6.48, so the point is on the arc.
        Do While Ag >= e
            Ag = Ag - PI * 2
        Loop
        Ag = Ag + PI * 2

        Do While f > e
            f = f - PI * 2
        Loop
        f = f + PI * 2

        If e <= Ag And Ag <= f Then
            AngleInArc = -1
        Else
            AngleInArc = 0
        End If

    End Function

    Public Shared Function LinePointDist(ByVal Lx1 As Double, ByVal Ly1 As Double, ByVal Lx2 As Double, ByVal Ly2 As Double, ByVal Px As Double, ByVal Py As Double) As Double

        '********************************************************************

        '戻り値：LinePointDist : 距離(始点と終点が同一であった場合は点と点の距離）
        '処理概要	： 点と直線の距離
        '********************************************************************

        'Parameter　：Lx1    : 直線始点座標
        ' ：Ly1
        ' ：Lx2    : 直線終点座標
        ' ：Ly2
        ' ：Px        : 対象の点
        ' ：Py

        Dim A, B, C As Double

        '直線の起点と終点が同じか、

        A = -(Ly2 - Ly1)
        B = Lx2 - Lx1

        ' Signed distance: positive when the point lies left of the direction from the first end
        ' to the second. Example: the line (0,0)-(10,0) gives 3 for the point (0,3) and -3 for
        ' (0,-3). Ends closer than 0.00001 in both x and y fall back to the unsigned distance from
        ' the first end.
        If Math.Abs(A) <= 0.00001 And Math.Abs(B) <= 0.00001 Then   'Ａ,Ｂが点１点の場合
            LinePointDist = Math.Sqrt((Px - Lx1) * (Px - Lx1) + (Py - Ly1) * (Py - Ly1))
        Else
            C = Lx1 * (Ly2 - Ly1) - Ly1 * (Lx2 - Lx1)
            LinePointDist = (A * Px + B * Py + C) / Math.Sqrt(A * A + B * B)

        End If

    End Function

    ''' <summary>
    ''' Point2D form of the same signed distance.
    ''' </summary>
    Public Shared Function LinePointDist(ByVal L1 As Point2D, ByVal L2 As Point2D, ByVal P As Point2D) As Double
        Return LinePointDist(L1.x, L1.y, L2.x, L2.y, P.x, P.y)
    End Function
    Public Shared Function LinePointDist(ByVal Line As Line2D, ByVal P As Point2D) As Double
        Return LinePointDist(Line.sx, Line.sy, Line.ex, Line.ey, P.x, P.y)
    End Function

    Public Shared Function LinePointDistArea(ByVal Lx1 As Double, ByVal Ly1 As Double, ByVal Lx2 As Double, ByVal Ly2 As Double, ByVal Px As Double, ByVal Py As Double) As Double
        ' 領域内の線分と点との距離を求める

        '戻り値：Double : 領域内の直線と、点との距離
        '						   (内側、外側判定をする）
        '処理概要	： 点と直線の距離で範囲内に基いて計算
        '				点が線分の外部の場合 ： Double.MaxValue
        '				点が線分の内部の場合 ： 距離を求める
        '********************************************************************

        '[引　数]	Lx1,Ly1（I)	：直線始点座標
        '	Lx2,Ly2（I)	：直線終点座標
        '	Px,Py（I)	：対象の点

        Dim Lx1_2, Ly1_2, Lx2_2, Ly2_2, Px_2, Py_2 As Double ' 領域判定
        Dim R_LinePointDist As Double
        Dim D1 As Double
        Dim D2 As Double

        Lx1_2 = Lx1
        Ly1_2 = Ly1
        Lx2_2 = Lx2
        Ly2_2 = Ly2
        Px_2 = Px
        Py_2 = Py


        R_LinePointDist = Double.MaxValue     '線分の範囲外
        D1 = 0
        D2 = 0
        ' D1 and D2 are dot products showing whether the point projects past either end. Both must
        ' be at least -1e-5, a tolerance on products rather than distances, so its reach in length
        ' shrinks as segments grow. Outside that span the result is Double.MaxValue. Example:
        ' (0,0)-(10,0) and the point (12,1) give D1 120 and D2 -20, hence MaxValue.
        D1 = (Px_2 - Lx1_2) * (Lx2_2 - Lx1_2) + (Py_2 - Ly1_2) * (Ly2_2 - Ly1_2)
        D2 = (Px_2 - Lx2_2) * (Lx1_2 - Lx2_2) + (Py_2 - Ly2_2) * (Ly1_2 - Ly2_2)

        If (-1.0E-05 <= D1 And -1.0E-05 <= D2) Then     '影響空間内

            '線分と点の距離
            R_LinePointDist = LinePointDist(Lx1_2, Ly1_2, Lx2_2, Ly2_2, Px_2, Py_2)

        End If
        Return R_LinePointDist
    End Function

    ''' <summary>
    ''' Point2D form; callers take Math.Abs of the result, and MaxValue then fails any small limit.
    ''' </summary>
    Public Shared Function LinePointDistArea(ByVal L1 As Point2D, ByVal L2 As Point2D, ByVal P As Point2D) As Double
        Return LinePointDistArea(L1.x, L1.y, L2.x, L2.y, P.x, P.y)
    End Function
    Public Shared Function LinePointDistArea(ByVal Line As Line2D, ByVal P As Point2D) As Double
        Return LinePointDistArea(Line.sx, Line.sy, Line.ex, Line.ey, P.x, P.y)
    End Function

    Public Shared Sub MinMax2d(ByVal p1#(), ByVal p2#(), ByRef Min1 As Double, ByRef Max1 As Double, ByRef Min2 As Double, ByRef Max2 As Double)
        '範囲(四角)座標の設定（指定されている座標を含む矩形）
        '戻り値
        'Min1 : 最小座標(1軸目)
        'Max1 : 最大座標(1軸目)
        'Min2 : 最小座標(2軸目)
        'Max2 : 最大座標(2軸目)

        Dim I As Integer

        ' Scans from index 1 to the upper bound of p1 and reads p2 with the same indices, so p2
        ' must be at least as long. With no points, the sentinels stay and the minimum ends up
        ' above the maximum.
        Min1 = Double.MaxValue
        Max1 = Double.MinValue
        Min2 = Double.MaxValue
        Max2 = Double.MinValue

        For I = 1 To UBound(p1)
            If Min1 > p1(I) Then Min1 = p1(I)
            If Max1 < p1(I) Then Max1 = p1(I)
            If Min2 > p2(I) Then Min2 = p2(I)
            If Max2 < p2(I) Then Max2 = p2(I)
        Next I
    End Sub

    Public Shared Sub MinMax2d(ByVal p() As CoordTool.Point2D, ByRef Min1 As Double, ByRef Max1 As Double, ByRef Min2 As Double, ByRef Max2 As Double)
        '範囲(四角)座標の設定（指定されている座標を含む矩形）
        '戻り値
        'Min1 : 最小座標(1軸目)
        'Max1 : 最大座標(1軸目)
        'Min2 : 最小座標(2軸目)
        'Max2 : 最大座標(2軸目)

        Dim I As Integer

        ' Same scan over a Point2D array, with x as the first axis and y as the second.
        Min1 = Double.MaxValue
        Max1 = Double.MinValue
        Min2 = Double.MaxValue
        Max2 = Double.MinValue

        For I = 1 To UBound(p)
            If Min1 > p(I).x Then Min1 = p(I).x
            If Max1 < p(I).x Then Max1 = p(I).x
            If Min2 > p(I).y Then Min2 = p(I).y
            If Max2 < p(I).y Then Max2 = p(I).y
        Next I
    End Sub

    Public Shared Sub MinMax2s(ByVal p1!(), ByVal p2!(), ByRef Min1 As Single, ByRef Max1 As Single, ByRef Min2 As Single, ByRef Max2 As Single)
        '範囲(四角)座標の設定（指定されている座標を含む矩形）
        '戻り値
        'Min1 : 最小座標(1軸目)
        'Max1 : 最大座標(1軸目)
        'Min2 : 最小座標(2軸目)
        'Max2 : 最大座標(2軸目)

        Dim I As Integer

        ' Single-precision copy of MinMax2d; Single.MinValue is the most negative Single, so the
        ' first point replaces it.
        Min1 = Single.MaxValue
        Max1 = Single.MinValue
        Min2 = Single.MaxValue
        Max2 = Single.MinValue

        For I = 1 To UBound(p1)
            If Min1 > p1(I) Then Min1 = p1(I)
            If Max1 < p1(I) Then Max1 = p1(I)
            If Min2 > p2(I) Then Min2 = p2(I)
            If Max2 < p2(I) Then Max2 = p2(I)
        Next I
    End Sub
    Public Shared Sub MinMax2s(ByVal p() As CoordTool.Point2D, ByRef Min1 As Single, ByRef Max1 As Single, ByRef Min2 As Single, ByRef Max2 As Single)
        '範囲(四角)座標の設定（指定されている座標を含む矩形）
        '戻り値
        'Min1 : 最小座標(1軸目)
        'Max1 : 最大座標(1軸目)
        'Min2 : 最小座標(2軸目)
        'Max2 : 最大座標(2軸目)

        Dim I As Integer

        Min1 = Single.MaxValue
        Max1 = Single.MinValue
        Min2 = Single.MaxValue
        Max2 = Single.MinValue

        For I = 1 To UBound(p)
            ' Each Double is narrowed with CSng when stored, so the bounds can differ slightly
            ' from the inputs.
            If Min1 > p(I).x Then Min1 = CSng(p(I).x)
            If Max1 < p(I).x Then Max1 = CSng(p(I).x)
            If Min2 > p(I).y Then Min2 = CSng(p(I).y)
            If Max2 < p(I).y Then Max2 = CSng(p(I).y)
        Next I
    End Sub
    Public Shared Function PointPointDegree(ByVal Ox As Double, ByVal Oy As Double, ByVal Px As Double, ByVal Py As Double) As Double
        '[説明]	指定された２点間の角度を求めます（単位:Degree）[-90 -- 90]
        '[内容]
        ' 戻り値　PointPointDegree
        ' 2点の角度　
        'パラメータ
        'Ox : 始点座標
        'Oy
        'Px : 終点座標
        'Py

        Dim I As Double     'X座標の差
        Dim J As Double     'Y座標の差
        Dim Deg As Double      'RTN
        Dim sus As Double
        Dim s2su As Double
        Dim pai As Double

        pai = Math.PI '円周率
        ' Gives the line's angle with the x axis folded into -90 to 90, so opposite directions
        ' give the same value. Equal y returns 0, and equal x returns 90. The arctangent takes the
        ' smaller difference over the larger. Example: (0,0) to (-1,1) gives -45, and (0,0) to
        ' (1,2) gives 90 - 26.57 = 63.43.
        I = Px - Ox
        J = Py - Oy
        '=データ処理部=
        If J = 0 Then       'Ｙ座標の差が０ならば
            Deg = 0
            GoTo Mainexit
        Else
            If I = 0 Then   'Ｘ座標の差が０ならば
                Deg = 90
                GoTo Mainexit
            Else
                If (Math.Abs(I) >= Math.Abs(J)) Then    'Ｘ座標の差がＹ座標の差より大きい、または
                    'それに等しければ
                    '傾きからarctanを求める
                    sus = Math.Atan(J / I)
                    s2su = sus * 180 / pai
                    Deg = s2su      'rad - > degに変換
                    GoTo Mainexit
                Else
                    sus = Math.Atan(I / J)
                    s2su = 90 - (sus * 180 / pai)
                    Deg = s2su
                    GoTo Mainexit
                End If
            End If
        End If

    Mainexit:
        ' The steep branch produces 45 to 135, so values above 90 are folded by 180. Example:
        ' (0,0) to (-1,2) gives 116.57, returned as -63.43.
        Do While Deg < -90
            Deg = Deg + 180
        Loop

        Do While Deg > 90
            Deg = Deg - 180
        Loop
        Return Deg
    End Function

    Public Shared Function PointPointDegree(ByVal O As CoordTool.Point2D, ByVal P As CoordTool.Point2D) As Double
        Return PointPointDegree(O.x, O.y, P.x, P.y)
    End Function

    Public Shared Function PointPointDegree360(ByVal Ox As Double, ByVal Oy As Double, ByVal Px As Double, ByVal Py As Double) As Double
        '2点の座標(X,Y)間の角度を求める
        '　PointPointDegreeをコールしている
        '　角度を0～360度で求めるように計算式を組み込んでいる。
        '戻り値
        'PointPointDegree360 : 2点の角度

        Const PPD360_EPS = 0.0001   '誤差

        Dim rRet As Double
        ' Points within 0.0001 in x count as vertical and within 0.0001 in y as horizontal, so
        ' coincident points return 270.
        If Math.Abs(Ox - Px) < PPD360_EPS Then
            '終点が始点と同一垂直線上
            If Oy < Py Then
                rRet = 90
            Else
                rRet = 270
            End If
        ElseIf Math.Abs(Oy - Py) < PPD360_EPS Then
            '終点が始点と同一水平線上
            If Ox < Px Then
                rRet = 0
            Else
                rRet = 180
            End If
        Else
            rRet = PointPointDegree(Ox, Oy, Px, Py)
            ' PointPointDegree folds into -90 to 90, so a target to the left adds 180, and a
            ' negative fourth-quadrant result adds 360. Example: (0,0) to (-1,1) gives -45 + 180 =
            ' 135, and (0,0) to (1,-1) gives -45 + 360 = 315.
            If Px < Ox Then
                rRet = rRet + 180     '2,3象限の時
            End If
            If rRet > 360 Then        '360度を超えた値ならば
                rRet = rRet - 360
            End If
            If rRet < 0 Then           '第4象限で0度より小さい値ならば
                rRet = rRet + 360
            End If
        End If
        Return rRet

    End Function

    Public Shared Function PointPointDegree360(ByVal O As CoordTool.Point2D, ByVal P As CoordTool.Point2D) As Double
        Return PointPointDegree360(O.x, O.y, P.x, P.y)
    End Function

    Public Shared Function LineLineDegree(ByVal xi As Double, ByVal yi As Double, ByVal xj As Double, ByVal yj As Double, ByVal ai As Double, ByVal bi As Double, ByVal aj As Double, ByVal bj As Double) As Double
        '2つのラインのなす角度を求める
        Dim Yuukyu As Double    '点と点の距離
        Dim Yuukyu2 As Double   '点と点の距離

        Dim Vx As Double        '単位ベクトルのXY方向成分
        Dim Vy As Double        '単位ベクトルのXY方向成分
        Dim Wx As Double        '単位ベクトルのXY方向成分
        Dim Wy As Double        '単位ベクトルのXY方向成分

        Dim cos As Double      'cosθ
        Dim kakou As Double    '外積

        '2直線間の角度

        'ベクトルの大きさ
        Yuukyu = Math.Sqrt((xj - xi) ^ 2 + (yj - yi) ^ 2)
        Yuukyu2 = Math.Sqrt((aj - ai) ^ 2 + (bj - bi) ^ 2)

        'ベクトルの単位化
        Vx = (xj - xi) / Yuukyu
        Vy = (yj - yi) / Yuukyu

        Wx = (aj - ai) / Yuukyu2
        Wy = (bj - bi) / Yuukyu2


        'cosθ（単位ベクトルの内積）
        cos = Vx * Wx + Vy * Wy

        '外積
        kakou = Vx * Wy - Vy * Wx

        'arctan（ Degree ）
        Return System.Math.Atan2(kakou, cos) * 180 / 3.141592653589793

    End Function
    ''' <summary>
    ''' Point2D form of the same signed angle.
    ''' </summary>
    Public Shared Function LineLineDegree(ByVal L1s As CoordTool.Point2D, ByVal L1e As CoordTool.Point2D, ByVal L2s As CoordTool.Point2D, ByVal L2e As CoordTool.Point2D) As Double
        Return LineLineDegree(L1s.x, L1s.y, L1e.x, L1e.y, L2s.x, L2s.y, L2e.x, L2e.y)
    End Function
    Public Shared Function LineLineDegree(ByVal Line1 As CoordTool.Line2D, ByVal Line2 As CoordTool.Line2D) As Double
        Return LineLineDegree(Line1.sx, Line1.sy, Line1.ex, Line1.ey, Line2.sx, Line2.sy, Line2.ex, Line2.ey)
    End Function


    Public Shared Function PointPointDist(ByVal Ox As Double, ByVal Oy As Double, ByVal Px As Double, ByVal Py As Double) As Double
        '指定された２点の距離を求める
        '  Ox,Oy(I):   始点座標
        '  Px,Py(I)  : 終点座標
        Dim Dist As Double
        Dist = Math.Sqrt((Px - Ox) * (Px - Ox) + (Py - Oy) * (Py - Oy))
        Return Dist
    End Function

    Public Shared Function PointPointDist(ByVal O As CoordTool.Point2D, ByVal P As CoordTool.Point2D) As Double
        '指定された２点の距離を求める
        Return Math.Sqrt((P.x - O.x) * (P.x - O.x) + (P.y - O.y) * (P.y - O.y))
    End Function
    Public Shared Sub Rotate(ByVal CX As Double, ByVal CY As Double, ByVal Deg As Double, ByRef Rx As Double, ByRef Ry As Double)
        '戻り値：なし
        'Parameter  CX : 中心座標
        'CY :
        'Deg : 回転角度
        'Rx : 座標値
        'Ry : 座標値
        'Comment : 平面上の座標を回転する

        Dim Cx_2 As Double		  '回転中心座標X
        Dim Cy_2 As Double		  '回転中心座標Y
        Dim Rx_2 As Double		  '回転対象座標X
        Dim Ry_2 As Double		  '回転対象座標Y
        Dim Rad, Sin, Cos As Double		  '角度ラジアン、SIN、COS
        Dim Nx, Ny As Double       '回転データ
        ' 変数に格納
        Cx_2 = CX
        Cy_2 = CY
        ' Rotates (Rx, Ry) counterclockwise about (CX, CY) by Deg degrees and writes the result
        ' back into Rx and Ry. Example: (2,0) about (1,0) by 90 gives (1,1).
        Rx_2 = Rx
        Ry_2 = Ry
        ' 度をラジアンに変換
        Rad = Math.PI / 180

        'Sin, Cosを求める
        Sin = Math.Sin(Deg * Rad)
        Cos = Math.Cos(Deg * Rad)

        'X,Y座標を回転する
        'X
        Nx = Cx_2 + (Rx_2 - Cx_2) * Cos - (Ry_2 - Cy_2) * Sin
        'Y
        Ny = Cy_2 + (Rx_2 - Cx_2) * Sin + (Ry_2 - Cy_2) * Cos
        ' データをコピー

        Rx = Nx
        Ry = Ny
    End Sub
    Public Shared Sub Rotate(ByVal Cp As CoordTool.Point2D, ByVal Deg As Double, ByRef Rp As CoordTool.Point2D)
        ' Rp must exist; its fields are rotated in place.
        Call Rotate(Cp.x, Cp.y, Deg, Rp.x, Rp.y)
    End Sub


    Public Shared Function CalcPointTurnDirection(ByVal Px() As Double, ByVal Py() As Double) As Integer
        '座標列の廻転方向を求める
        '[説明]	座標列の廻転方向を求める。
        '	結果 : -1 時計まわり
        '	       0 直線
        '	       1 ：反時計まわり
        Dim RC As Integer
        Dim prd As Double

        RC = 0
        prd = 0

        ' Needs at least three points from index 1. For each vertex and the two that follow it,
        ' wrapping past the last back to 1, it adds the cross product of the two edge vectors from
        ' that vertex. A positive total returns -1, a negative one returns 1, and zero returns 0.
        If UBound(Px) >= 3 Then
            Dim ck1, ck2, ck3 As Integer
            Dim px1, py1, px2, py2 As Double
            For ck1 = 1 To UBound(Px)
                ck2 = ck1 + 1
                If ck2 > UBound(Px) Then ck2 = ck2 - UBound(Px)
                ck3 = ck2 + 1
                If ck3 > UBound(Px) Then ck3 = ck3 - UBound(Px)

                px1 = Px(ck2) - Px(ck1)
                py1 = Py(ck2) - Py(ck1)
                px2 = Px(ck3) - Px(ck1)
                py2 = Py(ck3) - Py(ck1)

                px1 = px1 / (System.Math.Sqrt(px1 * px1 + py1 * py1))
                py1 = py1 / (System.Math.Sqrt(px1 * px1 + py1 * py1))

                px2 = px2 / (System.Math.Sqrt(px2 * px2 + py2 * py2))
                py2 = py2 / (System.Math.Sqrt(px2 * px2 + py2 * py2))

                prd = prd + (px1 * py2 - px2 * py1)
            Next

            Select Case prd
                Case Is > 0
                    RC = -1
                Case Is < 0
                    RC = 1
            End Select
        End If

        Return RC       '戻り値がそのまま回転方向
    End Function

    Public Shared Function CalcPointTurnDirection(ByVal P() As CoordTool.Point2D) As Integer
        '座標列の廻転方向を求める
        Dim RC As Integer
        Dim prd As Double

        RC = 0
        prd = 0

        ' Same accumulation over a Point2D array.
        If UBound(P) >= 3 Then
            Dim ck1, ck2, ck3 As Integer
            Dim px1, py1, px2, py2 As Double
            For ck1 = 1 To UBound(P)
                ck2 = ck1 + 1
                If ck2 > UBound(P) Then ck2 = ck2 - UBound(P)
                ck3 = ck2 + 1
                If ck3 > UBound(P) Then ck3 = ck3 - UBound(P)

                px1 = P(ck2).x - P(ck1).x
                py1 = P(ck2).y - P(ck1).y
                px2 = P(ck3).x - P(ck1).x
                py2 = P(ck3).y - P(ck1).y

                px1 = px1 / (System.Math.Sqrt(px1 * px1 + py1 * py1))
                py1 = py1 / (System.Math.Sqrt(px1 * px1 + py1 * py1))

                px2 = px2 / (System.Math.Sqrt(px2 * px2 + py2 * py2))
                py2 = py2 / (System.Math.Sqrt(px2 * px2 + py2 * py2))

                prd = prd + (px1 * py2 - px2 * py1)
            Next

            Select Case prd
                Case Is > 0
                    RC = -1
                Case Is < 0
                    RC = 1
            End Select
        End If

        Return RC       '戻り値がそのまま回転方向
    End Function

    Public Shared Function PolygonLineCrossCheck(ByVal P() As CoordTool.Point2D) As Integer
        Dim x1, y1, x2, y2, xx1, yy1, xx2, yy2, Kx, Ky As Double
        Dim KUV As Integer
        Dim r As Short
        Dim I, J As Integer

        ' Tests every pair of edges of the ring, closed from the last point to point 1, with
        ' CalcCross. A crossing inside both edges and more than 1e-5 from all four ends returns 1,
        ' so edges meeting at a shared vertex never count. Parallel edges get -1 from CalcCross
        ' and are not treated as crossing.
        KUV = UBound(P)

        '交差チェック

        For I = 1 To KUV
            x1 = P(I).x
            y1 = P(I).y
            If I < KUV Then
                x2 = P(I + 1).x
                y2 = P(I + 1).y
            Else
                x2 = P(1).x
                y2 = P(1).y
            End If

            For J = I + 1 To KUV
                xx1 = P(J).x
                yy1 = P(J).y
                If J < KUV Then
                    xx2 = P(J + 1).x
                    yy2 = P(J + 1).y
                Else
                    xx2 = P(1).x
                    yy2 = P(1).y
                End If
                r = CoordTool.CalcCross(x1, y1, x2, y2, xx1, yy1, xx2, yy2, Kx, Ky)

                If r = 0 Then
                    If CoordTool.PointPointDist(Kx, Ky, x1, y1) > 1.0E-05 And _
                        CoordTool.PointPointDist(Kx, Ky, x2, y2) > 1.0E-05 And _
                        CoordTool.PointPointDist(Kx, Ky, xx1, yy1) > 1.0E-05 And _
                        CoordTool.PointPointDist(Kx, Ky, xx2, yy2) > 1.0E-05 Then
                        '交差している

                        Return 1
                    End If
                End If
            Next
        Next
        Return 0


    End Function

    Public Shared Function CalcPolygonArea(ByVal s As Integer, ByVal Px() As Double, ByVal Py() As Double) As Double
        '図形の面積を求める
        '[説明]	図形が以下の図の様に外形データを持つ場合を前提に、
        '	その図形の面積を求める。（反時計回りの外形）

        '	(Ｘ３,Ｙ３)
        '		　┌――┐ (Ｘ２,Ｙ３)
        '(Ｘ４Ｙ２)　｜　　　　｜
        '	┌――┘　　　　｜(Ｘ１,Ｙ２)
        '	｜　　　　　　　　｜
        '	└――――――┘
        '	(Ｘ４,Ｙ１)　　　(Ｘ１,Ｙ１)	

        '戻り値：CalcPolygonArea : 図形の面積
        '			ただし、時計まわりの軌道の場合は負の符号が付く
        '処理概要	：開始座標を原点として座標の差分を求める。


        'Parameter	：s	：開始する添字
        ':Px, Py	： Ｘ座標、Ｙ座標

        Dim Vx() As Double		'開始点からの座標
        Dim Vy() As Double		'開始点からの座標
        Dim Cnt As Integer		'座標数
        Dim Gyo As Integer		'行
        Dim i As Integer		'カウンタ
        Dim Area As Double

        ' Translates the points so the first one from index s becomes the origin, skips any point
        ' exactly equal to the previous kept one, and then drops a final point equal to the first.
        ' Vx(0), Vy(0) hold the start, and Vx(1), Vy(1) are always 0.
        Cnt = 0
        ReDim Vx(0), Vy(0)

        For i = s To UBound(Px)
            If Cnt = 0 Then
                Vx(0) = Px(i)
                Vy(0) = Py(i)
                Cnt = 1
                ReDim Preserve Vx(Cnt), Vy(Cnt)
                Vx(Cnt) = 0
                Vy(Cnt) = 0
            ElseIf Vx(0) + Vx(Cnt) <> Px(i) Or Vy(0) + Vy(Cnt) <> Py(i) Then
                Cnt = Cnt + 1
                ReDim Preserve Vx(Cnt), Vy(Cnt)
                Vx(Cnt) = Px(i) - Vx(0)
                Vy(Cnt) = Py(i) - Vy(0)
            End If
        Next i

        '以下 No.2(同じ座標の処理)

        '行の終わりが始点を示す場合、ひとつとばす
        If Vx(Cnt) = 0 And Vy(Cnt) = 0 Then
            Cnt = Cnt - 1
            ReDim Preserve Vx(Cnt), Vy(Cnt)
        End If

        Area = 0

        ' Shoelace formula over the fan from the start: each term is half the cross product of
        ' consecutive offsets, and terms touching the start vanish because its offset is zero.
        ' Counterclockwise rings come out positive. Example: (0,0), (2,0), (2,2), (0,2) give 2 + 2
        ' = 4.
        For Gyo = 2 To Cnt - 1
            Area = Area + (Vx(Gyo) * Vy(Gyo + 1) - Vy(Gyo) * Vx(Gyo + 1)) / 2
        Next Gyo
        Vx = Nothing
        Vy = Nothing
        CalcPolygonArea = Area


    End Function

    ''' <summary>
    ''' Same computation for a Point2D array starting at index s.
    ''' </summary>
    Public Shared Function CalcPolygonArea(ByVal s As Integer, ByVal P() As CoordTool.Point2D) As Double
        Dim Vx() As Double		'開始点からの座標
        Dim Vy() As Double		'開始点からの座標
        Dim Cnt As Integer		'座標数
        Dim Gyo As Integer		'行
        Dim i As Integer		'カウンタ
        Dim Area As Double

        Cnt = 0
        ReDim Vx(0), Vy(0)

        For i = s To UBound(P)
            If Cnt = 0 Then
                Vx(0) = P(i).x
                Vy(0) = P(i).y
                Cnt = 1
                ReDim Preserve Vx(Cnt), Vy(Cnt)
                Vx(Cnt) = 0
                Vy(Cnt) = 0
            ElseIf Vx(0) + Vx(Cnt) <> P(i).x Or Vy(0) + Vy(Cnt) <> P(i).y Then
                Cnt = Cnt + 1
                ReDim Preserve Vx(Cnt), Vy(Cnt)
                Vx(Cnt) = P(i).x - Vx(0)
                Vy(Cnt) = P(i).y - Vy(0)
            End If
        Next i

        '以下 No.2(同じ座標の処理)

        '行の終わりが始点を示す場合、ひとつとばす
        If Vx(Cnt) = 0 And Vy(Cnt) = 0 Then
            Cnt = Cnt - 1
            ReDim Preserve Vx(Cnt), Vy(Cnt)
        End If

        Area = 0

        For Gyo = 2 To Cnt - 1
            Area = Area + (Vx(Gyo) * Vy(Gyo + 1) - Vy(Gyo) * Vx(Gyo + 1)) / 2
        Next Gyo
        Vx = Nothing
        Vy = Nothing
        CalcPolygonArea = Area
    End Function
    Public Shared Function CalcTriangleArea(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal x3 As Double, ByVal y3 As Double) As Double

        '************************************************************
        '概要： ３点で定義される三角形の面積を計算する
        '************************************************************
        Dim len As Double
        Dim s As Integer
        Dim CK As Double
        Dim Kyori As Double

        ' Computes half base times height. The base is the edge from point 1 to 2; if those
        ' coincide within Zgosa it is 1 to 3, and if that is also degenerate it is 2 to 3. The
        ' height is the remaining point's distance from that edge's line. Example: (0,0), (4,0),
        ' (0,3) give 4 × 3 / 2 = 6. When all points coincide, the height is 0 and so is the area.
        CK = Zgosa

        '2点が重なっているのを判定する
        len = System.Math.Abs(PointPointDist(x1, y1, x2, y2))
        s = 3

        If System.Math.Abs(len) <= CK Then

            '2点が重なっている １と３を調べる
            len = System.Math.Abs(PointPointDist(x1, y1, x3, y3))
            s = 2
        End If

        If System.Math.Abs(len) <= CK Then

            '2点が重なっている 	２と３を調べる
            len = System.Math.Abs(PointPointDist(x2, y2, x3, y3))
            s = 1
        End If

        Select Case s

            Case 1
                Kyori = System.Math.Abs(LinePointDist(x2, y2, x3, y3, x1, y1))
            Case 2
                Kyori = System.Math.Abs(LinePointDist(x1, y1, x3, y3, x2, y2))
            Case 3
                Kyori = System.Math.Abs(LinePointDist(x1, y1, x2, y2, x3, y3))
        End Select

        CalcTriangleArea = len * Kyori / 2
    End Function

    ''' <summary>
    ''' Point2D form with the same base selection.
    ''' </summary>
    Public Shared Function CalcTriangleArea(ByVal xy1 As CoordTool.Point2D, ByVal xy2 As CoordTool.Point2D, ByVal xy3 As CoordTool.Point2D) As Double
        '３点で定義される三角形の面積を計算する

        Dim len As Double
        Dim s As Integer
        Dim CK As Double
        Dim Kyori As Double

        CK = Zgosa
        len = System.Math.Abs(PointPointDist(xy1.x, xy1.y, xy2.x, xy2.y))
        s = 3

        If System.Math.Abs(len) <= CK Then	'2点が重なっているのを判定する
            '2点が重なっている
            '１と３を調べる
            len = System.Math.Abs(PointPointDist(xy1.x, xy1.y, xy3.x, xy3.y))
            s = 2
        End If

        If System.Math.Abs(len) <= CK Then
            '２と３を調べる

            len = System.Math.Abs(PointPointDist(xy2.x, xy2.y, xy3.x, xy3.y))
            s = 1
        End If

        Select Case s

            Case 1
                Kyori = System.Math.Abs(LinePointDist(xy2.x, xy2.y, xy3.x, xy3.y, xy1.x, xy1.y))
            Case 2
                Kyori = System.Math.Abs(LinePointDist(xy1.x, xy1.y, xy3.x, xy3.y, xy2.x, xy2.y))
            Case 3
                Kyori = System.Math.Abs(LinePointDist(xy1.x, xy1.y, xy2.x, xy2.y, xy3.x, xy3.y))
        End Select

        CalcTriangleArea = len * Kyori / 2
    End Function

    Public Shared Function LineKasanari(ByVal Lx11 As Double, ByVal Ly11 As Double, ByVal Lx12 As Double, ByVal Ly12 As Double, ByVal Lx21 As Double, ByVal Ly21 As Double, ByVal Lx22 As Double, ByVal Ly22 As Double) As Boolean
        '******************************************************************
        '概要： 二つの線分が重なっているか判定する
        '******************************************************************

        '戻り値：LineKasanari ： True  ：二つの線分が重なっている
        '					　False ：二つの線分が重なっていない
        '	（すぐそばにあるというのは誤差に入れる）

        Dim Lx11_2 As Double
        Dim Ly11_2 As Double
        Dim Lx12_2 As Double
        Dim Ly12_2 As Double

        Dim Lx21_2 As Double
        Dim Ly21_2 As Double
        Dim Lx22_2 As Double
        Dim Ly22_2 As Double


        Dim Ret As Boolean		' 戻り値
        Dim Xx_2 As Double		' 交点座標
        Dim Yy_2 As Double


        Lx11_2 = Lx11
        Ly11_2 = Ly11
        Lx12_2 = Lx12
        Ly12_2 = Ly12

        Lx21_2 = Lx21
        Ly21_2 = Ly21
        Lx22_2 = Lx22
        Ly22_2 = Ly22


        '線分の交点を求める
        Ret = False

        ' Only segments that CalcCross calls parallel can overlap; any other pair returns False.
        ' Two segments overlap when the midpoint of either lies on the other, or when any endpoint
        ' lies on the other's span without coinciding with one of its ends. Example: (0,0)-(10,0)
        ' and (5,0)-(15,0) overlap through the second midpoint (10,0), while (0,0)-(10,0) and
        ' (10,0)-(20,0), which only touch, return False.
        If CalcCross(Lx11_2, Ly11_2, Lx12_2, Ly12_2, Lx21_2, Ly21_2, Lx22_2, Ly22_2, Xx_2, Yy_2) < 0 Then
            '平行である
            'ライン２の中間地点距離
            If Math.Abs(LinePointDistArea(Lx11_2, Ly11_2, Lx12_2, Ly12_2, _
                                             ((Lx21_2 + Lx22_2) / 2), ((Ly21_2 + Ly22_2) / 2))) < 0.00001 Then
                Return True
            ElseIf Math.Abs(LinePointDistArea(Lx21_2, Ly21_2, Lx22_2, Ly22_2, _
                                                   ((Lx11_2 + Lx12_2) / 2), ((Ly11_2 + Ly12_2) / 2))) < 0.00001 Then
                'ライン１の中間地点距離

                Return True

            ElseIf Math.Abs(LinePointDistArea(Lx21_2, Ly21_2, Lx22_2, Ly22_2, Lx11_2, Ly11_2)) < 0.00001 AndAlso _
                   Not PointPointDist(Lx21_2, Ly21_2, Lx11_2, Ly11_2) < 0.00001 AndAlso Not PointPointDist(Lx22_2, Ly22_2, Lx11_2, Ly11_2) < 0.00001 Then           'Ｘ１，Ｙ１の距離（同一線上）
                Return True
            ElseIf Math.Abs(LinePointDistArea(Lx21_2, Ly21_2, Lx22_2, Ly22_2, Lx12_2, Ly12_2)) < 0.00001 AndAlso _
                   Not PointPointDist(Lx21_2, Ly21_2, Lx12_2, Ly12_2) < 0.00001 AndAlso Not PointPointDist(Lx22_2, Ly22_2, Lx12_2, Ly12_2) < 0.00001 Then     'Ｘ２，Ｙ２の距離（同一線上）
                Return True
            ElseIf Math.Abs(LinePointDistArea(Lx11_2, Ly11_2, Lx12_2, Ly12_2, Lx21_2, Ly21_2)) < 0.00001 AndAlso _
                   Not PointPointDist(Lx11_2, Ly11_2, Lx21_2, Ly21_2) < 0.00001 AndAlso Not PointPointDist(Lx12_2, Ly12_2, Lx21_2, Ly21_2) < 0.00001 Then     'Ｘ３，Ｙ３の距離（同一線上）
                Return True
            ElseIf Math.Abs(LinePointDistArea(Lx11_2, Ly11_2, Lx12_2, Ly12_2, Lx22_2, Ly22_2)) < 0.00001 AndAlso _
                   Not PointPointDist(Lx11_2, Ly11_2, Lx22_2, Ly22_2) < 0.00001 AndAlso Not PointPointDist(Lx12_2, Ly12_2, Lx22_2, Ly22_2) < 0.00001 Then        'Ｘ４，Ｙ４の距離（同一線上）
                Return True
            End If
        End If

        Return Ret
    End Function

    ''' <summary>
    ''' Point2D form of the same overlap test.
    ''' </summary>
    Public Shared Function LineKasanari(ByVal L11 As CoordTool.Point2D, ByVal L12 As CoordTool.Point2D, ByVal L21 As CoordTool.Point2D, ByVal L22 As CoordTool.Point2D) As Boolean
        Return LineKasanari(L11.x, L11.y, L12.x, L12.y, L21.x, L21.y, L22.x, L22.y)
    End Function

    Public Shared Function LineKasanari(ByVal Line1 As CoordTool.Line2D, ByVal Line2 As CoordTool.Line2D) As Boolean
        Return LineKasanari(Line1.sx, Line1.sy, Line1.ex, Line1.ey, Line2.sx, Line2.sy, Line2.ex, Line2.ey)
    End Function
    Public Shared Function LineKasanari_Width(ByVal Lx11 As Double, ByVal Ly11 As Double, ByVal Lx12 As Double, ByVal Ly12 As Double, ByVal Lx21 As Double, ByVal Ly21 As Double, ByVal Lx22 As Double, ByVal Ly22 As Double, Optional ByVal OKWid As Double = 10) As Boolean
        '******************************************************************
        '概要： 二つの線分が指定幅内で重なっているか判定する
        '******************************************************************

        'Comment create 2005.06.15

        '戻り値：True : 線分が重なっている
        ' False: 線分が重なっていない

        Const MaxTry = 10	' 着目点分割数

        '****************************************************
        'STEP 0: 変数定義
        '****************************************************
        Dim Ret As Boolean		' 戻り値

        Dim Dist As Double
        Dim Px, Py As Double
        Dim I As Integer					' カウンタ
        Dim Kasanari As Long

        '****************************************************
        'STEP 1: 線分が重なっているか判定する
        '****************************************************
        Ret = False

        ' An exact overlap from LineKasanari returns True before any sampling.
        If LineKasanari(Lx11, Ly11, Lx12, Ly12, Lx21, Ly21, Lx22, Ly22) = True Then
            Return True			'完全に重なっている

        End If

        Ret = False

        '****************************************************
        'STEP 2: 線分1を分割しているポイントの座標とライン２への距離を求める
        '****************************************************
        Kasanari = 0
        For I = 1 To MaxTry
            '移動量
            Dist = CoordTool.PointPointDist(Lx11, Ly11, Lx12, Ly12) * ((I - 1) / MaxTry)
            '注目ポイントの座標
            Call CoordTool.CalcMove(Lx11, Ly11, Lx11, Ly11, Lx12, Ly12, Dist, Px, Py)

            '注目点とライン２の距離
            If Math.Abs(CoordTool.LinePointDistArea(Lx21, Ly21, Lx22, Ly22, Px, Py)) < OKWid Then
                Kasanari = Kasanari + 1
                If Kasanari > 3 Then
                    Ret = True
                    GoTo Mainexit
                End If

            End If
        Next I


        '****************************************************
        'STEP 3: 線分2を分割しているポイントの座標とライン１への距離を求める
        '****************************************************
        Kasanari = 0
        For I = 1 To MaxTry
            '移動量
            Dist = CoordTool.PointPointDist(Lx21, Ly21, Lx22, Ly22) * ((I - 1) / MaxTry)
            '注目ポイントの座標
            Call CoordTool.CalcMove(Lx21, Ly21, Lx21, Ly21, Lx22, Ly22, Dist, Px, Py)

            '注目点とライン１の距離
            If Math.Abs(CoordTool.LinePointDistArea(Lx11, Ly11, Lx12, Ly12, Px, Py)) < OKWid Then
                Kasanari = Kasanari + 1
                If Kasanari > 3 Then
                    Ret = True
                    Exit For
                End If
            End If
        Next I

        '****************************************************
        'STEP 4: (重なりの判定）
        '****************************************************
Mainexit:
        Return Ret

    End Function

    ''' <summary>
    ''' Point2D form with the same default width.
    ''' </summary>
    Public Shared Function LineKasanari_Width(ByVal L11 As CoordTool.Point2D, ByVal L12 As CoordTool.Point2D, ByVal L21 As CoordTool.Point2D, ByVal L22 As CoordTool.Point2D, Optional ByVal OKWid As Double = 10) As Boolean
        Return LineKasanari_Width(L11.x, L11.y, L12.x, L12.y, L21.x, L21.y, L22.x, L22.y, OKWid)
    End Function

    Public Shared Function LineKasanari_Width(ByVal Line1 As CoordTool.Line2D, ByVal Line2 As CoordTool.Line2D, Optional ByVal OKWid As Double = 10) As Boolean
        Return LineKasanari_Width(Line1.sx, Line1.sy, Line1.ex, Line1.ey, Line2.sx, Line2.sy, Line2.ex, Line2.ey, OKWid)
    End Function

    Public Shared Sub CalcParallelLine(ByVal Vx1 As Double, ByVal Vy1 As Double, ByVal Vx2 As Double, ByVal Vy2 As Double, ByVal Dist As Double, ByRef Lx1 As Double, ByRef Ly1 As Double, ByRef Lx2 As Double, ByRef Ly2 As Double)
        '平行線の計算
        '[説明]	ベクトル（Vx1,Vy1）-> (Vx2,Vy2)と平行な距離(Dist)の２座標を求める。

        Dim Vx, Vy, Rx, Ry As Double
        Dim Ts1 As String
        ' 垂直ベクトルを求める

        Vx = Vx2
        Vy = Vy2


        ' Rotating the end by -90 degrees about the start gives a direction perpendicular to the
        ' segment, on its right. Both ends move Dist along it, and the results are rounded to
        ' three decimals through Format and Val. Example: (0,0)-(10,0) with Dist 2 gives
        ' (0,-2)-(10,-2).
        Call Rotate(Vx1, Vy1, -90, Vx, Vy)

        '位置変更

        Call CalcMove(Vx1, Vy1, Vx1, Vy1, Vx, Vy, Dist, Rx, Ry)
        Lx1 = Rx
        Ly1 = Ry

        Call CalcMove(Vx2, Vy2, Vx1, Vy1, Vx, Vy, Dist, Rx, Ry)
        Lx2 = Rx
        Ly2 = Ry

        Ts1 = "0.000"

        Lx1 = Val(Format(Lx1, Ts1))
        Ly1 = Val(Format(Ly1, Ts1))

        Lx2 = Val(Format(Lx2, Ts1))
        Ly2 = Val(Format(Ly2, Ts1))
    End Sub

    ''' <summary>
    ''' Allocates new result points and lets the coordinate version fill them.
    ''' </summary>
    Public Shared Sub CalcParallelLine(ByVal V1 As CoordTool.Point2D, ByVal V2 As CoordTool.Point2D, ByVal Dist As Double, ByRef Lp1 As CoordTool.Point2D, ByRef Lp2 As CoordTool.Point2D)
        '平行線の計算
        Lp1 = New CoordTool.Point2D
        Lp2 = New CoordTool.Point2D
        CalcParallelLine(V1.x, V1.y, V2.x, V2.y, Dist, Lp1.x, Lp1.y, Lp2.x, Lp2.y)
    End Sub

    Public Shared Sub CalcParallelLine(ByVal Vect As CoordTool.Line2D, ByVal Dist As Double, ByRef PLine As CoordTool.Line2D)
        '平行線の計算
        PLine = New CoordTool.Line2D
        CalcParallelLine(Vect.sx, Vect.sy, Vect.ex, Vect.ey, Dist, PLine.sx, PLine.sy, PLine.ex, PLine.ey)
    End Sub

    Public Shared Sub LinePointVerticalMove(ByVal Lx1 As Double, ByVal Ly1 As Double, ByVal Lx2 As Double, ByVal Ly2 As Double, ByVal x0 As Double, ByVal y0 As Double, ByVal Dist As Double, ByRef Vx As Double, ByRef Vy As Double)
        '戻り値：なし
        'Parameter  Lx1, Ly1 : 基準となる線
        ' Lx2, Ly2 ：
        ' X0, Y0   : 点の座標
        ' Dist     : 移動距離(-の時は逆に移動)
        ' Vx, Vy   : 移動した座標
        '[内容]	基準となる線に対して垂直に移動した座標を返す

        Dim rate, r As Double
        Dim ynan, xnan As Double

        xnan = Lx2 - Lx1    'x
        ynan = -(Ly2 - Ly1)

        ' Near-horizontal lines, whose y change is under 1e-5, move the point straight by Dist in
        ' y.
        If Math.Abs(ynan) < 1.0E-05 Then      '基準となる線がX軸と平行の時
            Vx = x0
            Vy = y0 + Dist
            Exit Sub
        End If


        ' rate makes (-1, -rate) perpendicular to the line, and r is the x step that gives that
        ' vector a length of |Dist|. For a non-horizontal line a positive Dist always moves toward
        ' smaller x, so whether that is left of the line's direction depends on whether the line
        ' runs up or down. Example: the line (0,0)-(0,10) and the point (5,5) with Dist 3 give
        ' (2,5).
        rate = xnan / ynan

        r = Math.Abs(Dist) / Math.Sqrt((rate * rate) + 1)
        If Dist > 0 Then
            '左の場合
            Vx = x0 - r
            Vy = y0 - (rate * r)
        Else
            '右の場合
            Vx = x0 + r
            Vy = y0 + (rate * r)
        End If
    End Sub

    'P1, P2 : 基準となる線
    ' P0     : 点の座標
    ' Dist     : 移動距離(-の時は逆に移動)
    ' pv   : 移動した座標
    '[内容]	基準となる線に対して垂直に移動した座標を返す
    Public Shared Sub LinePointVerticalMove(ByVal p1 As Point2D, ByVal p2 As Point2D, ByVal p0 As Point2D, _
Dist As Double, ByRef pv As Point2D)

        Dim x, y As Double
        ' Returns a new Point2D built from the computed coordinates.
        LinePointVerticalMove(p1.x, p1.y, p2.x, p2.y, p0.x, p0.y, Dist, x, y)
        pv = New CoordTool.Point2D(x, y)

    End Sub
    Public Shared Function CalcRaiseDecimales(ByVal Number As Single) As Single
        '小数点以下の繰り上げ

        Dim Ri As Single
        Dim decNum As Single

        Ri = 0
        decNum = Number
        ' Truncates toward zero with Fix and adds 1 only when the dropped fraction exceeds about
        ' 0.1, so 2.05 gives 2 and 2.15 gives 3. A negative value never goes up, since its
        ' fraction is negative: -2.5 gives -2.
        Ri = Fix(decNum)

        CalcRaiseDecimales = Ri

        If decNum - Ri > 0.09999999999999999 Then
            Ri = Ri + 1
        End If

        CalcRaiseDecimales = Ri

    End Function

    Public Shared Function GetOneData(ByRef Data As String, Optional ByVal CutString As String = ",", Optional ByVal ACTFlag As Boolean = False, Optional ByVal TrimFlag As Boolean = True, Optional ByVal FirstTrimFlag As Boolean = True) As String

        '-----------------------------------------------------------------------------
        '機能      指定された文字型データを指定された区切り文字で分割し、
        '          先頭の文字列を取り出す（残りはDataに返す）
        '
        '機能説明　区切り文字の先頭位置を検索し、それより前の文字列を取り出す。
        '
        '引数      Data       : 分割する元の文字型データ
        '          CutString  : 区切り文字(省略可能　デフォルト=",")
        '                       いずれか１文字に一致した位置で分割する
        '          ACTFlag    : 取り出した文字列の削除フラグ(省略可能)
        '                         false ; 取り出した文字列をDataから削除(default)
        '                       　true  ; Dataを変更しない
        '          TrimFlag   ; Trimフラグ(省略可能)
        '                       　true  ; 結果と残りの文字列にTrimを行う(default)
        '                        false ; Trimを行わない
        '          FirstTrimFlag   : 事前Trimフラグ(省略可能)
        '                       　true  ; 処理前にDataのTrimを行う(default)
        '                        false ; 処理前のTrimを行わない
        '戻り値    先頭の文字列
        '-----------------------------------------------------------------------------

        '取り出し文字列
        Dim Value As String
        '戻り値
        Dim Ret As String
        Value = ""

        If FirstTrimFlag = True Then
            Data = Trim(Data)
        End If

        '区切り文字が見つからない場合、すべてを返す
        Dim ky As Integer
        ky = 0
        ' CutString is a set of single characters, and any of them ends the field; the first match
        ' position ky splits Data. Example: ' a, b ,c' trims to 'a, b ,c', returns 'a' and leaves
        ' 'b ,c' in Data.
        For i As Integer = 1 To Len(Data)
            If InStr(CutString, Mid(Data, i, 1)) > 0 Then           'Instr(区切り文字列,検索対象文字)
                ky = i
                Exit For
            End If
        Next i

        ' Without a separator, the whole text is returned, and Data becomes empty unless ACTFlag
        ' is True.
        If ky = 0 Then
            Value = Data
            If ACTFlag = False Then
                Data = ""
            End If

        Else
            Value = Left(Data, ky - 1)
            If ACTFlag = False Then
                Data = Mid(Data, ky + 1)
            End If
        End If

        ' With TrimFlag set, Data is trimmed even when ACTFlag is True, so the caller's string can
        ' still change through the trims.
        If TrimFlag = True Then
            Data = Trim(Data)
            Ret = Trim(Value)
        Else
            Ret = Value
        End If

        Return Ret

    End Function

    Public Shared Function SunpoKiriAge(ByVal Kirisun As Single, ByVal Unit As Single) As Single
        '切り上げ
        Dim Dummy As Single
        Dim AnsKiri As Single
        Dummy = Kirisun
        AnsKiri = 0
        ' Rounds up to a multiple of Unit by repeated subtraction and ignores a remainder of 0.01
        ' or less; Unit must be positive for the loop to end.
        While Dummy >= Unit
            AnsKiri = AnsKiri + Unit
            Dummy = Dummy - Unit
        End While

        If Dummy > 1.0E-02 Then
            AnsKiri = AnsKiri + Unit
        End If
        SunpoKiriAge = AnsKiri

    End Function

    Public Shared Function Kiriage(ByVal Value As Double, ByVal Unit As Double) As Double
        '切り上げ
        Dim Dummy As Double
        Dim AnsKiri As Double
        Dummy = Value
        AnsKiri = 0
        ' Same rounding in Double. Example: 25 with Unit 10 gives 30, and 20.005 gives 20. A value
        ' below Unit gives Unit when it exceeds 0.01, and 0 otherwise, so negative values give 0.
        While Dummy >= Unit
            AnsKiri = AnsKiri + Unit
            Dummy = Dummy - Unit
        End While

        If Dummy > 1.0E-02 Then
            AnsKiri = AnsKiri + Unit
        End If
        Kiriage = AnsKiri

    End Function


    ''' <summary>
    ''' Arc cosine in radians by the identity arccos x = atan(-x / √(1 - x²)) + π/2, with 2*Atan(1)
    ''' as π/2. Example: 0 gives π/2. At x = 1 the division yields negative infinity, Atan returns
    ''' -π/2 and the result is 0; x = -1 gives π. Inputs outside -1 to 1 give NaN from the square
    ''' root.
    ''' </summary>
    Public Shared Function Arccos(ByVal x As Double) As Double
        'Arccos
        Arccos = Math.Atan(-x / Math.Sqrt(-x * x + 1)) + 2 * Math.Atan(1)
    End Function

    ''' <summary>
    ''' Each SwapValue overload exchanges two ByRef values of one type through a temporary;
    ''' Line3D.SwapPoint uses the Double form.
    ''' </summary>
    Public Shared Sub SwapValue(ByRef Data1 As String, ByRef Data2 As String)
        Dim Tmp As String   '値の入れ替えの為の変数
        Tmp = Data1
        Data1 = Data2
        Data2 = Tmp
    End Sub

    Public Shared Sub SwapValue(ByRef Data1 As Short, ByRef Data2 As Short)
        Dim Tmp As Short   '数値の入れ替えの為の変数
        Tmp = Data1
        Data1 = Data2
        Data2 = Tmp
    End Sub

    Public Shared Sub SwapValue(ByRef Data1 As Integer, ByRef Data2 As Integer)
        Dim Tmp As Integer   '数値の入れ替えの為の変数
        Tmp = Data1
        Data1 = Data2
        Data2 = Tmp
    End Sub

    Public Shared Sub SwapValue(ByRef Data1 As Long, ByRef Data2 As Long)
        Dim Tmp As Long   '数値の入れ替えの為の変数
        Tmp = Data1
        Data1 = Data2
        Data2 = Tmp
    End Sub

    Public Shared Sub SwapValue(ByRef Data1 As Single, ByRef Data2 As Single)
        Dim Tmp As Single   '数値の入れ替えの為の変数
        Tmp = Data1
        Data1 = Data2
        Data2 = Tmp
    End Sub

    Public Shared Sub SwapValue(ByRef Data1 As Double, ByRef Data2 As Double)
        Dim Tmp As Double   '数値の入れ替えの為の変数
        Tmp = Data1
        Data1 = Data2
        Data2 = Tmp
    End Sub


    Public Shared Sub SwapValue(ByRef Data1 As Boolean, ByRef Data2 As Boolean)
        Dim Tmp As Boolean   '値の入れ替えの為の変数
        Tmp = Data1
        Data1 = Data2
        Data2 = Tmp
    End Sub

End Class
End Namespace
