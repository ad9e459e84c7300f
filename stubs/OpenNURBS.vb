' Stand-in for the CAD host's legacy geometry SDK (namespaces RMA.OpenNURBS and RMA.Rhino): the
' interfaces the plug-in tests for, the value classes it builds, curves that do real work (a
' polyline, an arc or circle, a poly-edge), and plain sweep, planar, revolve and join calls whose
' breps record the curves they were made from. It is not the SDK; see the README.
Imports System.Globalization

Namespace RMA.OpenNURBS
  Public Interface IOn
  End Interface
  Public Interface IOnInterval : Inherits IOn
    ReadOnly Property m_t As Double()
  End Interface
  Public Interface IOnColor : Inherits IOn
    ReadOnly Property Alpha As Integer
    ReadOnly Property Red As Integer
    ReadOnly Property Green As Integer
    ReadOnly Property Blue As Integer
  End Interface
  Public Interface IOn3dPoint : Inherits IOn
    ReadOnly Property x As Double
    ReadOnly Property y As Double
    ReadOnly Property z As Double
    Function DistanceTo(p As IOn3dPoint) As Double
  End Interface
  Public Interface IOn3fPoint : Inherits IOn
    ReadOnly Property x As Single
    ReadOnly Property y As Single
    ReadOnly Property z As Single
  End Interface
  Public Interface IOn3dVector : Inherits IOn
    ReadOnly Property x As Double
    ReadOnly Property y As Double
    ReadOnly Property z As Double
  End Interface
  Public Interface IOn3fVector : Inherits IOn
    ReadOnly Property x As Single
    ReadOnly Property y As Single
    ReadOnly Property z As Single
  End Interface
  Public Interface IOnPlane : Inherits IOn
    ReadOnly Property origin As IOn3dPoint
    ReadOnly Property xaxis As IOn3dVector
    ReadOnly Property yaxis As IOn3dVector
    ReadOnly Property zaxis As IOn3dVector
  End Interface
  Public Interface IOnBoundingBox : Inherits IOn
    ReadOnly Property m_min As IOn3dPoint
    ReadOnly Property m_max As IOn3dPoint
  End Interface
  Public Interface IOnBox : Inherits IOn
    ReadOnly Property plane As IOnPlane
    ReadOnly Property dx As IOnInterval
    ReadOnly Property dy As IOnInterval
    ReadOnly Property dz As IOnInterval
  End Interface
  Public Interface IOnLine : Inherits IOn
    ReadOnly Property from As IOn3dPoint
    ReadOnly Property [to] As IOn3dPoint
  End Interface
  Public Interface IOnCircle : Inherits IOn
    ReadOnly Property plane As IOnPlane
    ReadOnly Property radius As Double
  End Interface
  Public Interface IOnArc : Inherits IOnCircle
    Function DomainRadians() As IOnInterval
  End Interface
  Public Interface IOnEllipse : Inherits IOn
    ReadOnly Property plane As IOnPlane
    ReadOnly Property radius As Double()
  End Interface
  Public Interface IOnPolyline : Inherits IOn
    ReadOnly Property Count As Integer
    Function X(i As Integer) As Double
    Function Y(i As Integer) As Double
    Function Z(i As Integer) As Double
  End Interface
  Public Interface IOnCone : Inherits IOn
    ReadOnly Property plane As IOnPlane
    ReadOnly Property height As Double
    ReadOnly Property radius As Double
  End Interface
  Public Interface IOnCylinder : Inherits IOn
    ReadOnly Property circle As IOnCircle
    ReadOnly Property height As Double()
  End Interface
  Public Interface IOnSphere : Inherits IOn
    ReadOnly Property plane As IOnPlane
    ReadOnly Property radius As Double
  End Interface
  Public Interface IOnTorus : Inherits IOn
    ReadOnly Property plane As IOnPlane
    ReadOnly Property major_radius As Double
    ReadOnly Property minor_radius As Double
  End Interface
  Public Interface IOnPoint : Inherits IOn
    ReadOnly Property point As IOn3dPoint
  End Interface
  Public Interface IOnCurve : Inherits IOn
    Function Domain() As OnInterval
    Function IsClosed() As Boolean
    Function IsValid() As Boolean
    Function PointAt(t As Double) As On3dPoint
    Function PointAtStart() As On3dPoint
    Function PointAtEnd() As On3dPoint
    Function TangentAt(t As Double) As On3dVector
    Function GetClosestPoint(p As IOn3dPoint, ByRef t As Double) As Boolean
  End Interface
  Public Interface IOnSurface : Inherits IOn
    Function BrepForm() As OnBrep
  End Interface
  Public Interface IOnBrep : Inherits IOn
  End Interface
  Public Interface IOnMesh : Inherits IOn
  End Interface
  Public Interface IArrayOn3dPoint : Inherits IOn
    ReadOnly Property Count As Integer
    Function Item(i As Integer) As IOn3dPoint
  End Interface
  Public Interface IOn3dPointArray : Inherits IOn
    ReadOnly Property Count As Integer
    Function Item(i As Integer) As IOn3dPoint
  End Interface

  Public Class On3dPoint
    Implements IOn3dPoint
    Public Property x As Double Implements IOn3dPoint.x
    Public Property y As Double Implements IOn3dPoint.y
    Public Property z As Double Implements IOn3dPoint.z
    Public Sub New(x As Double, y As Double, z As Double)
      Me.x = x
      Me.y = y
      Me.z = z
    End Sub
    Friend Shared Function From(p As IOn3dPoint) As On3dPoint
      Return New On3dPoint(p.x, p.y, p.z)
    End Function
    Public Function DistanceTo(p As IOn3dPoint) As Double Implements IOn3dPoint.DistanceTo
      Return (Me - From(p)).Length()
    End Function
    Public Shared Operator -(a As On3dPoint, b As On3dPoint) As On3dVector
      Return New On3dVector(a.x - b.x, a.y - b.y, a.z - b.z)
    End Operator
    Public Shared Operator +(a As On3dPoint, v As On3dVector) As On3dPoint
      Return New On3dPoint(a.x + v.x, a.y + v.y, a.z + v.z)
    End Operator
    Public Overrides Function ToString() As String
      Return String.Format(CultureInfo.InvariantCulture, "({0:0.####},{1:0.####},{2:0.####})", x, y, z)
    End Function
  End Class

  Public Class On3dVector
    Implements IOn3dVector
    Public Property x As Double Implements IOn3dVector.x
    Public Property y As Double Implements IOn3dVector.y
    Public Property z As Double Implements IOn3dVector.z
    Public Sub New(x As Double, y As Double, z As Double)
      Me.x = x
      Me.y = y
      Me.z = z
    End Sub
    Friend Shared Function From(v As IOn3dVector) As On3dVector
      Return New On3dVector(v.x, v.y, v.z)
    End Function
    Public Function Length() As Double
      Return Math.Sqrt(x * x + y * y + z * z)
    End Function
    Friend Function Unit() As On3dVector
      Dim l = Length()
      Return If(l > 0, Me * (1 / l), Me)
    End Function
    Friend Shared Function Dot(a As On3dVector, b As On3dVector) As Double
      Return a.x * b.x + a.y * b.y + a.z * b.z
    End Function
    Friend Shared Function Cross(a As On3dVector, b As On3dVector) As On3dVector
      Return New On3dVector(a.y * b.z - a.z * b.y, a.z * b.x - a.x * b.z, a.x * b.y - a.y * b.x)
    End Function
    Public Shared Operator -(v As On3dVector) As On3dVector
      Return New On3dVector(-v.x, -v.y, -v.z)
    End Operator
    Public Shared Operator +(a As On3dVector, b As On3dVector) As On3dVector
      Return New On3dVector(a.x + b.x, a.y + b.y, a.z + b.z)
    End Operator
    Public Shared Operator *(v As On3dVector, s As Double) As On3dVector
      Return New On3dVector(v.x * s, v.y * s, v.z * s)
    End Operator
    Public Overrides Function ToString() As String
      Return String.Format(CultureInfo.InvariantCulture, "<{0:0.####},{1:0.####},{2:0.####}>", x, y, z)
    End Function
  End Class

  Public Class OnPlane
    Implements IOnPlane
    Public ReadOnly Property origin As IOn3dPoint Implements IOnPlane.origin
    Public ReadOnly Property xaxis As IOn3dVector Implements IOnPlane.xaxis
    Public ReadOnly Property yaxis As IOn3dVector Implements IOnPlane.yaxis
    Public ReadOnly Property zaxis As IOn3dVector Implements IOnPlane.zaxis

    ''' <summary>The plane through origin whose X axis is xaxis and whose Y axis lies towards yaxis.</summary>
    Public Sub New(origin As IOn3dPoint, xaxis As IOn3dVector, yaxis As IOn3dVector)
      Dim x = On3dVector.From(xaxis).Unit()
      Dim z = On3dVector.Cross(x, On3dVector.From(yaxis)).Unit()
      Me.origin = On3dPoint.From(origin)
      Me.xaxis = x
      Me.yaxis = On3dVector.Cross(z, x)
      zaxis = z
    End Sub
    ''' <summary>The plane through origin normal to normal.</summary>
    Public Sub New(origin As IOn3dPoint, normal As IOn3dVector)
      Me.New(origin, Perpendicular(On3dVector.From(normal)), On3dVector.Cross(On3dVector.From(normal).Unit(), Perpendicular(On3dVector.From(normal))))
    End Sub
    Private Shared Function Perpendicular(n As On3dVector) As On3dVector
      Dim seed = If(Math.Abs(n.Unit().z) < 0.9, New On3dVector(0, 0, 1), New On3dVector(1, 0, 0))
      Return On3dVector.Cross(seed, n).Unit()
    End Function
    Public Shared ReadOnly Property World_xy As OnPlane
      Get
        Return New OnPlane(New On3dPoint(0, 0, 0), New On3dVector(1, 0, 0), New On3dVector(0, 1, 0))
      End Get
    End Property
  End Class

  Public Class OnInterval
    Implements IOnInterval
    Public ReadOnly Property m_t As Double() = New Double(1) {} Implements IOnInterval.m_t
    Public Sub New()
    End Sub
    Public Sub New(t0 As Double, t1 As Double)
      m_t(0) = t0
      m_t(1) = t1
    End Sub
    Public Function Min() As Double
      Return Math.Min(m_t(0), m_t(1))
    End Function
    Public Function Max() As Double
      Return Math.Max(m_t(0), m_t(1))
    End Function
    Public Function Length() As Double
      Return m_t(1) - m_t(0)
    End Function
  End Class

  Public Class OnXform
    Private ReadOnly m As Double(,) = New Double(3, 3) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}}
    Public Sub New()
    End Sub
    Public Sub New(other As OnXform)
      Array.Copy(other.m, m, 16)
    End Sub
    Default Public Property Item(row As Integer, col As Integer) As Double
      Get
        Return m(row, col)
      End Get
      Set(value As Double)
        m(row, col) = value
      End Set
    End Property
    ''' <summary>Becomes the projection onto the plane along its normal.</summary>
    Public Sub PlanarProjection(plane As IOnPlane)
      Dim n = On3dVector.From(plane.zaxis).Unit()
      Dim nv = {n.x, n.y, n.z}
      Dim d = On3dVector.Dot(New On3dVector(plane.origin.x, plane.origin.y, plane.origin.z), n)
      For r = 0 To 2
        For c = 0 To 2
          m(r, c) = If(r = c, 1, 0) - nv(r) * nv(c)
        Next
        m(r, 3) = d * nv(r)
        m(3, r) = 0
      Next
      m(3, 3) = 1
    End Sub
    Friend Function Apply(p As IOn3dPoint) As On3dPoint
      Dim v = {p.x, p.y, p.z, 1.0}
      Dim o(3) As Double
      For r = 0 To 3
        o(r) = m(r, 0) * v(0) + m(r, 1) * v(1) + m(r, 2) * v(2) + m(r, 3) * v(3)
      Next
      Return New On3dPoint(o(0) / o(3), o(1) / o(3), o(2) / o(3))
    End Function
  End Class

  Public Class OnLine
    Implements IOnLine
    Public Property from As IOn3dPoint Implements IOnLine.from
    Public Property [to] As IOn3dPoint Implements IOnLine.to
    Public Sub New(from As IOn3dPoint, [to] As IOn3dPoint)
      Me.from = from
      Me.to = [to]
    End Sub
    Public Function Transform(xform As OnXform) As Boolean
      from = xform.Apply(from)
      [to] = xform.Apply([to])
      Return True
    End Function
  End Class

  Public Class OnCircle
    Implements IOnCircle
    Public ReadOnly Property plane As IOnPlane Implements IOnCircle.plane
    Public ReadOnly Property radius As Double Implements IOnCircle.radius
    Public Sub New(plane As IOnPlane, radius As Double)
      Me.plane = plane
      Me.radius = radius
    End Sub
    Friend Function PointAt(angle As Double) As On3dPoint
      Return On3dPoint.From(plane.origin) + (On3dVector.From(plane.xaxis) * (radius * Math.Cos(angle)) + On3dVector.From(plane.yaxis) * (radius * Math.Sin(angle)))
    End Function
  End Class

  Public Class OnArc
    Inherits OnCircle
    Implements IOnArc
    Private m_angles As OnInterval
    Public Sub New(plane As IOnPlane, radius As Double, angleRadians As Double)
      MyBase.New(plane, radius)
      m_angles = New OnInterval(0, angleRadians)
    End Sub
    ''' <summary>
    ''' Any interval is stored and True is always returned. openNURBS checks that the interval is
    ''' increasing and no longer than two pi, and returns false otherwise, so a reversed or
    ''' over-long angle range passes here but fails in the library.
    ''' </summary>
    Public Function SetAngleIntervalRadians(angles As OnInterval) As Boolean
      m_angles = New OnInterval(angles.m_t(0), angles.m_t(1))
      Return True
    End Function
    Public Function DomainRadians() As IOnInterval Implements IOnArc.DomainRadians
      Return m_angles
    End Function
  End Class

  Public MustInherit Class OnCurve
    Implements IOnCurve
    Public MustOverride Function Domain() As OnInterval Implements IOnCurve.Domain
    Public MustOverride Function IsValid() As Boolean Implements IOnCurve.IsValid
    Public MustOverride Function PointAt(t As Double) As On3dPoint Implements IOnCurve.PointAt
    Public MustOverride Function TangentAt(t As Double) As On3dVector Implements IOnCurve.TangentAt
    Public MustOverride Function GetClosestPoint(p As IOn3dPoint, ByRef t As Double) As Boolean Implements IOnCurve.GetClosestPoint
    Public Overridable Function IsClosed() As Boolean Implements IOnCurve.IsClosed
      Return IsValid() AndAlso PointAtStart().DistanceTo(PointAtEnd()) < 0.000000001
    End Function
    Public Function PointAtStart() As On3dPoint Implements IOnCurve.PointAtStart
      Return PointAt(Domain().m_t(0))
    End Function
    Public Function PointAtEnd() As On3dPoint Implements IOnCurve.PointAtEnd
      Return PointAt(Domain().m_t(1))
    End Function
  End Class

  Public Class OnPolylineCurve
    Inherits OnCurve
    Public ReadOnly Property Points As List(Of On3dPoint)
    Public Sub New(points As IEnumerable(Of On3dPoint))
      Me.Points = points.ToList()
    End Sub
    Public Overrides Function Domain() As OnInterval
      Return New OnInterval(0, Points.Count - 1)
    End Function
    Public Overrides Function IsValid() As Boolean
      Return Points.Count >= 2
    End Function
    Public Overrides Function IsClosed() As Boolean
      Return Points.Count >= 4 AndAlso MyBase.IsClosed()
    End Function
    Private Function Segment(t As Double) As Integer
      Return Math.Max(0, Math.Min(Points.Count - 2, CInt(Math.Floor(t))))
    End Function
    Public Overrides Function PointAt(t As Double) As On3dPoint
      Dim i = Segment(t)
      Return Points(i) + (Points(i + 1) - Points(i)) * (t - i)
    End Function
    Public Overrides Function TangentAt(t As Double) As On3dVector
      Dim i = Segment(t)
      Return (Points(i + 1) - Points(i)).Unit()
    End Function
    Public Overrides Function GetClosestPoint(p As IOn3dPoint, ByRef t As Double) As Boolean
      If Not IsValid() Then Return False
      Dim q = On3dPoint.From(p)
      Dim best = Double.MaxValue
      For i = 0 To Points.Count - 2
        Dim d = Points(i + 1) - Points(i)
        Dim l2 = On3dVector.Dot(d, d)
        Dim s = If(l2 > 0, Math.Max(0, Math.Min(1, On3dVector.Dot(q - Points(i), d) / l2)), 0)
        Dim dist = q.DistanceTo(Points(i) + d * s)
        If dist < best Then
          best = dist
          t = i + s
        End If
      Next
      Return True
    End Function
    Public Overrides Function ToString() As String
      Return "polyline " & String.Join(" ", Points)
    End Function
  End Class

  ''' <summary>A circle, or the arc of an OnArc; its parameter is the angle in radians.</summary>
  Public Class OnArcCurve
    Inherits OnCurve
    Public ReadOnly Property Circle As OnCircle
    Public Sub New(circle As OnCircle)
      Me.Circle = circle
    End Sub
    Public Overrides Function Domain() As OnInterval
      Dim arc = TryCast(Circle, OnArc)
      If arc Is Nothing Then Return New OnInterval(0, 2 * Math.PI)
      Return New OnInterval(arc.DomainRadians().m_t(0), arc.DomainRadians().m_t(1))
    End Function
    Public Overrides Function IsValid() As Boolean
      Return Circle.radius > 0 AndAlso Domain().Length() > 0
    End Function
    Public Overrides Function IsClosed() As Boolean
      Return Domain().Length() >= 2 * Math.PI - 0.000000001
    End Function
    Public Overrides Function PointAt(t As Double) As On3dPoint
      Return Circle.PointAt(t)
    End Function
    Public Overrides Function TangentAt(t As Double) As On3dVector
      Return On3dVector.From(Circle.plane.xaxis) * -Math.Sin(t) + On3dVector.From(Circle.plane.yaxis) * Math.Cos(t)
    End Function
    Public Overrides Function GetClosestPoint(p As IOn3dPoint, ByRef t As Double) As Boolean
      If Not IsValid() Then Return False
      Dim v = On3dPoint.From(p) - On3dPoint.From(Circle.plane.origin)
      Dim a = Math.Atan2(On3dVector.Dot(v, On3dVector.From(Circle.plane.yaxis)), On3dVector.Dot(v, On3dVector.From(Circle.plane.xaxis)))
      Dim d = Domain()
      While a < d.m_t(0)
        a += 2 * Math.PI
      End While
      While a >= d.m_t(0) + 2 * Math.PI
        a -= 2 * Math.PI
      End While
      If a > d.m_t(1) Then a = If(p.DistanceTo(PointAt(d.m_t(0))) < p.DistanceTo(PointAt(d.m_t(1))), d.m_t(0), d.m_t(1))
      t = a
      Return True
    End Function
    Public Overrides Function ToString() As String
      Return String.Format(CultureInfo.InvariantCulture, "{0} centre {1} radius {2:0.####}", If(IsClosed(), "circle", "arc"), Circle.plane.origin, Circle.radius)
    End Function
  End Class

  ''' <summary>One face of a brep: what it was made by, from which curves, with which parameters.</summary>
  Public Class OnBrepFace
    Public ReadOnly Property Kind As String
    Public ReadOnly Property Curves As List(Of IOnCurve)
    Public ReadOnly Property Parameters As List(Of Double)
    Public Sub New(kind As String, curves As IEnumerable(Of IOnCurve), parameters As IEnumerable(Of Double))
      Me.Kind = kind
      Me.Curves = curves.ToList()
      Me.Parameters = parameters.ToList()
    End Sub
    Public Overrides Function ToString() As String
      Return String.Format(CultureInfo.InvariantCulture, "{0} [{1}] params [{2}]", Kind, String.Join("; ", Curves), String.Join(" ", Parameters.Select(Function(p) p.ToString("0.####", CultureInfo.InvariantCulture))))
    End Function
  End Class

  ''' <summary>
  ''' A brep here is only its list of face records, with no surfaces, edges, trims or loops, unlike
  ''' an openNURBS brep, so only its faces and ToString can be inspected.
  ''' </summary>
  Public Class OnBrep
    Implements IOnBrep
    Public ReadOnly Property Faces As New List(Of OnBrepFace)
    Public Sub New(ParamArray faces As OnBrepFace())
      Me.Faces.AddRange(faces)
    End Sub
    Public Overrides Function ToString() As String
      Return "brep: " & String.Join(" | ", Faces)
    End Function
  End Class

  Public Class OnSurface
    Implements IOnSurface
    Public ReadOnly Property Face As OnBrepFace
    Public Sub New(face As OnBrepFace)
      Me.Face = face
    End Sub
    Public Function BrepForm() As OnBrep Implements IOnSurface.BrepForm
      Return New OnBrep(Face)
    End Function
  End Class

  ''' <summary>
  ''' Empty in this stub: no vertices, faces or normals, unlike the openNURBS mesh.
  ''' </summary>
  Public Class OnMesh
    Implements IOnMesh
  End Class

  Public Class ArrayDouble
    Inherits List(Of Double)
    Public Sub Append(value As Double)
      Add(value)
    End Sub
  End Class
End Namespace

