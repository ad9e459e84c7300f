' Stand-in for the CAD host's current geometry SDK (namespace Rhino): the value types and the
' geometry classes the plug-in reads and builds, each curve, surface, brep and mesh holding its
' legacy counterpart. It is not the SDK; see the README.
Imports RMA.OpenNURBS

Namespace Rhino
  Public NotInheritable Class RhinoApp
    ''' <summary>
    ''' Writes to the console rather than to the host's command-line window.
    ''' </summary>
    Public Shared Sub WriteLine(text As String)
      Console.WriteLine(text)
    End Sub
    ''' <summary>
    ''' Does nothing here; in RhinoCommon it lets the application process pending window messages
    ''' before returning.
    ''' </summary>
    Public Shared Sub Wait()
    End Sub
  End Class

  Public Class RhinoDoc
    ''' <summary>
    ''' One memberless RhinoDoc, made on first use and never Nothing. In RhinoCommon the active
    ''' document can be null and changes as documents open and close.
    ''' </summary>
    Public Shared ReadOnly Property ActiveDoc As New RhinoDoc
  End Class
End Namespace

Namespace Rhino.Runtime
  ''' <summary>Later loads of a registered assembly, by name, resolve to its file.</summary>
  Public NotInheritable Class AssemblyResolver
    Private Shared ReadOnly m_files As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private Shared m_hooked As Boolean

    Public Shared Sub AddSearchFile(path As String)
      If Not IO.File.Exists(path) Then Return
      m_files(IO.Path.GetFileNameWithoutExtension(path)) = IO.Path.GetFullPath(path)
      If m_hooked Then Return
      m_hooked = True
      AddHandler AppDomain.CurrentDomain.AssemblyResolve,
        Function(sender, args)
          Dim file As String = Nothing
          If m_files.TryGetValue(New Reflection.AssemblyName(args.Name).Name, file) Then Return Reflection.Assembly.LoadFrom(file)
          Return Nothing
        End Function
    End Sub
  End Class

  Public NotInheritable Class Interop
    Public Shared Function ToOnCurve(curve As Geometry.Curve) As OnCurve
      Return curve?.Legacy
    End Function
    Public Shared Function ToOnSurface(surface As Geometry.Surface) As OnSurface
      Return surface?.Legacy
    End Function
    Public Shared Function ToOnBrep(brep As Geometry.Brep) As OnBrep
      Return brep?.Legacy
    End Function
    Public Shared Function ToOnMesh(mesh As Geometry.Mesh) As OnMesh
      Return mesh?.Legacy
    End Function
    Public Shared Function FromOnCurve(curve As IOnCurve) As Geometry.Curve
      Return If(curve Is Nothing, Nothing, New Geometry.Curve(DirectCast(curve, OnCurve)))
    End Function
    Public Shared Function FromOnSurface(surface As IOnSurface) As Geometry.Surface
      Return If(surface Is Nothing, Nothing, New Geometry.Surface(DirectCast(surface, OnSurface)))
    End Function
    Public Shared Function FromOnBrep(brep As IOnBrep) As Geometry.Brep
      Return If(brep Is Nothing, Nothing, New Geometry.Brep(DirectCast(brep, OnBrep)))
    End Function
    Public Shared Function FromOnMesh(mesh As IOnMesh) As Geometry.Mesh
      Return If(mesh Is Nothing, Nothing, New Geometry.Mesh(DirectCast(mesh, OnMesh)))
    End Function
  End Class
End Namespace

Namespace Rhino.Collections
  Public Class Point3dList
    Inherits List(Of Geometry.Point3d)
  End Class
End Namespace

Namespace Rhino.Geometry
  Public Structure Point3d
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double
    Public Sub New(x As Double, y As Double, z As Double)
      Me.X = x
      Me.Y = y
      Me.Z = z
    End Sub
    Public Overrides Function ToString() As String
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1},{2}", X, Y, Z)
    End Function
  End Structure

  Public Structure Vector3d
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double
    Public Sub New(x As Double, y As Double, z As Double)
      Me.X = x
      Me.Y = y
      Me.Z = z
    End Sub
    Public Overrides Function ToString() As String
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1},{2}", X, Y, Z)
    End Function
  End Structure

  Public Structure Plane
    Public Property Origin As Point3d
    Public Property XAxis As Vector3d
    Public Property YAxis As Vector3d
    Public Property ZAxis As Vector3d
    ''' <summary>
    ''' The axes are stored as given, and ZAxis is their raw cross product, not unitized.
    ''' RhinoCommon's constructor unitizes the X direction and makes Y perpendicular to it, so
    ''' skewed or unscaled input gives a different plane here.
    ''' </summary>
    Public Sub New(origin As Point3d, xAxis As Vector3d, yAxis As Vector3d)
      Me.Origin = origin
      Me.XAxis = xAxis
      Me.YAxis = yAxis
      ZAxis = New Vector3d(xAxis.Y * yAxis.Z - xAxis.Z * yAxis.Y, xAxis.Z * yAxis.X - xAxis.X * yAxis.Z, xAxis.X * yAxis.Y - xAxis.Y * yAxis.X)
    End Sub
  End Structure

  Public Structure Interval
    Public Property T0 As Double
    Public Property T1 As Double
    Public Sub New(t0 As Double, t1 As Double)
      Me.T0 = t0
      Me.T1 = t1
    End Sub
  End Structure

  Public Structure Line
    Public Property From As Point3d
    Public Property [To] As Point3d
    Public Sub New(from As Point3d, [to] As Point3d)
      Me.From = from
      Me.To = [to]
    End Sub
    Public ReadOnly Property FromX As Double
      Get
        Return From.X
      End Get
    End Property
    Public ReadOnly Property FromY As Double
      Get
        Return From.Y
      End Get
    End Property
    Public ReadOnly Property FromZ As Double
      Get
        Return From.Z
      End Get
    End Property
    Public ReadOnly Property ToX As Double
      Get
        Return [To].X
      End Get
    End Property
    Public ReadOnly Property ToY As Double
      Get
        Return [To].Y
      End Get
    End Property
    Public ReadOnly Property ToZ As Double
      Get
        Return [To].Z
      End Get
    End Property
  End Structure

  Public Structure Circle
    Public Property Plane As Plane
    Public Property Radius As Double
    Public Sub New(plane As Plane, radius As Double)
      Me.Plane = plane
      Me.Radius = radius
    End Sub
    Public ReadOnly Property Center As Point3d
      Get
        Return Plane.Origin
      End Get
    End Property
  End Structure

  Public Structure Arc
    Public Property Plane As Plane
    Public Property Radius As Double
    Public Property AngleDomain As Interval
    Public Sub New(circle As Circle, angleIntervalRadians As Interval)
      Plane = circle.Plane
      Radius = circle.Radius
      AngleDomain = angleIntervalRadians
    End Sub
    Public ReadOnly Property Center As Point3d
      Get
        Return Plane.Origin
      End Get
    End Property
    Public ReadOnly Property Angle As Double
      Get
        Return AngleDomain.T1 - AngleDomain.T0
      End Get
    End Property
  End Structure

  Public Structure Transform
    Public M00, M01, M02, M03, M10, M11, M12, M13, M20, M21, M22, M23, M30, M31, M32, M33 As Double
  End Structure

  Public Structure BoundingBox
    Public Property Min As Point3d
    Public Property Max As Point3d
    Public Sub New(min As Point3d, max As Point3d)
      Me.Min = min
      Me.Max = max
    End Sub
  End Structure

  Public Structure Box
    Public Property Plane As Plane
    Public Property X As Interval
    Public Property Y As Interval
    Public Property Z As Interval
    Public Sub New(plane As Plane, x As Interval, y As Interval, z As Interval)
      Me.Plane = plane
      Me.X = x
      Me.Y = y
      Me.Z = z
    End Sub
  End Structure

  Public Structure Ellipse
    Public Property Plane As Plane
    Public Property Radius1 As Double
    Public Property Radius2 As Double
    Public Sub New(plane As Plane, radius1 As Double, radius2 As Double)
      Me.Plane = plane
      Me.Radius1 = radius1
      Me.Radius2 = radius2
    End Sub
  End Structure

  Public Class Polyline
    Inherits List(Of Point3d)
    Public Overloads Sub Add(x As Double, y As Double, z As Double)
      Add(New Point3d(x, y, z))
    End Sub
  End Class

  Public Structure Cone
    Public Property Plane As Plane
    Public Property Height As Double
    Public Property Radius As Double
    Public Sub New(plane As Plane, height As Double, radius As Double)
      Me.Plane = plane
      Me.Height = height
      Me.Radius = radius
    End Sub
  End Structure

  Public Structure Cylinder
    Public Property BaseCircle As Circle
    Public Property Height1 As Double
    Public Property Height2 As Double
    Public Sub New(baseCircle As Circle, height As Double)
      Me.BaseCircle = baseCircle
      Height2 = height
    End Sub
  End Structure

  Public Structure Sphere
    Public Property EquitorialPlane As Plane
    Public Property Radius As Double
  End Structure

  Public Structure Torus
    Public Property Plane As Plane
    Public Property MajorRadius As Double
    Public Property MinorRadius As Double
    Public Sub New(plane As Plane, majorRadius As Double, minorRadius As Double)
      Me.Plane = plane
      Me.MajorRadius = majorRadius
      Me.MinorRadius = minorRadius
    End Sub
  End Structure

  Public Class Point
    Public Property Location As Point3d
    Public Sub New(location As Point3d)
      Me.Location = location
    End Sub
  End Class

  Public Class Curve
    Friend ReadOnly Legacy As OnCurve
    Public Sub New(legacy As OnCurve)
      Me.Legacy = legacy
    End Sub
    Public ReadOnly Property IsValid As Boolean
      Get
        Return Legacy IsNot Nothing AndAlso Legacy.IsValid()
      End Get
    End Property
    Public Overrides Function ToString() As String
      Return Legacy.ToString()
    End Function
  End Class

  ''' <summary>A curve through points: the host's and the tests' way to make curve input.</summary>
  Public Class PolylineCurve
    Inherits Curve
    Public Sub New(points As IEnumerable(Of Point3d))
      MyBase.New(New OnPolylineCurve(points.Select(Function(p) New On3dPoint(p.X, p.Y, p.Z))))
    End Sub
  End Class

  Public Class Surface
    Friend ReadOnly Legacy As OnSurface
    Public Sub New(legacy As OnSurface)
      Me.Legacy = legacy
    End Sub
  End Class

  Public Class Brep
    Friend ReadOnly Legacy As OnBrep
    Public ReadOnly Property Faces As New BrepFaceList
    Public Sub New(legacy As OnBrep)
      Me.Legacy = legacy
    End Sub
    Public Overrides Function ToString() As String
      Return Legacy.ToString()
    End Function
  End Class

  Public Class BrepFaceList
    ''' <summary>
    ''' Does nothing and always returns True; RhinoCommon splits the brep's faces at kinks in their
    ''' surfaces.
    ''' </summary>
    Public Function SplitKinkyFaces() As Boolean
      Return True
    End Function
  End Class

  Public Class Mesh
    Friend ReadOnly Legacy As OnMesh
    Public Sub New(legacy As OnMesh)
      Me.Legacy = legacy
    End Sub
  End Class
End Namespace
