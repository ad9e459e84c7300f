' Stand-in for the CAD host's legacy application SDK (namespace RMA.Rhino): the poly-edge curve, the
' sweep arguments, and plain geometry calls whose breps record the curves they were made from. It
' is not the SDK; see the README.
Imports RMA.OpenNURBS

Namespace RMA.Rhino
  ''' <summary>A curve made of the curves appended to it, one after another.</summary>
  Public Class MRhinoPolyEdge
    Inherits OnCurve
    Private ReadOnly m_segments As New List(Of OnCurve)

    Public Function Append(curve As OnCurve) As Boolean
      If curve Is Nothing Then Return False
      m_segments.Add(curve)
      Return True
    End Function

    Public Overrides Function Domain() As OnInterval
      If m_segments.Count = 0 Then Return New OnInterval(0, 0)
      Dim start = m_segments(0).Domain().m_t(0)
      Return New OnInterval(start, start + m_segments.Sum(Function(s) s.Domain().Length()))
    End Function
    Public Overrides Function IsValid() As Boolean
      Return m_segments.Count > 0 AndAlso m_segments.All(Function(s) s.IsValid())
    End Function

    ''' <summary>The segment that holds t, and t on that segment.</summary>
    Private Function Locate(t As Double, ByRef local As Double) As OnCurve
      Dim offset = Domain().m_t(0)
      For i = 0 To m_segments.Count - 1
        Dim d = m_segments(i).Domain()
        If t <= offset + d.Length() OrElse i = m_segments.Count - 1 Then
          local = d.m_t(0) + (t - offset)
          Return m_segments(i)
        End If
        offset += d.Length()
      Next
      Return Nothing
    End Function
    Public Overrides Function PointAt(t As Double) As On3dPoint
      Dim local As Double
      Return Locate(t, local).PointAt(local)
    End Function
    Public Overrides Function TangentAt(t As Double) As On3dVector
      Dim local As Double
      Return Locate(t, local).TangentAt(local)
    End Function
    Public Overrides Function GetClosestPoint(p As IOn3dPoint, ByRef t As Double) As Boolean
      If Not IsValid() Then Return False
      Dim best = Double.MaxValue
      Dim offset = Domain().m_t(0)
      For Each s In m_segments
        Dim local As Double
        If s.GetClosestPoint(p, local) AndAlso p.DistanceTo(s.PointAt(local)) < best Then
          best = p.DistanceTo(s.PointAt(local))
          t = offset + local - s.Domain().m_t(0)
        End If
        offset += s.Domain().Length()
      Next
      Return best < Double.MaxValue
    End Function
    Public Overrides Function ToString() As String
      Return String.Join(" + ", m_segments)
    End Function
  End Class

  Public Class MArgsRhinoSweep1
    Public m_rail_curve As IOnCurve
    Public m_bClosed As Boolean
    Public m_rail_params As New ArrayDouble
    Public m_shape_curves As OnCurve()
    Public m_pivot_point As IOn3dPoint
    Public m_angle_tolerance As Double
    Public m_miter_attempts As Integer
    Public m_miter_count As Integer
    Public m_bUsePivotPoint As Boolean
    Public m_bUsePoints As Integer() = New Integer(1) {}
    Public m_miter_type As Integer
    Public m_simplify As Integer
    Public m_style As Integer
  End Class

  Public Class MArgsRhinoSweep2
    Public m_rail_curves As MRhinoPolyEdge() = New MRhinoPolyEdge(1) {}
    Public m_bClosed As Boolean
    Public m_rail_params As ArrayDouble() = {New ArrayDouble, New ArrayDouble}
    Public m_shape_curves As OnCurve()
    Public m_angle_tolerance As Double
    Public m_simplify As Integer
    Public m_bSimpleSweep As Boolean
    Public m_bSameHeight As Boolean
  End Class

  Public Class MRhinoDoc
    ''' <summary>
    ''' Fixed at one degree; the SDK returns the active document's angle tolerance.
    ''' </summary>
    Public Function AngleToleranceRadians() As Double
      Return Math.PI / 180.0
    End Function
  End Class

  Public Class MRhinoApp
    Private ReadOnly m_doc As New MRhinoDoc
    Public Function ActiveDoc() As MRhinoDoc
      Return m_doc
    End Function
  End Class

  ''' <summary>
  ''' Plain geometry calls: the surfaces themselves are not computed; each brep face records the
  ''' operation and the curves and parameters it was given.
  ''' </summary>
  Public NotInheritable Class RhUtil
    Private Shared ReadOnly m_app As New MRhinoApp

    Public Shared Function RhinoApp() As MRhinoApp
      Return m_app
    End Function

    Public Shared Function RhinoSweep1(args As MArgsRhinoSweep1, ByRef breps As OnBrep()) As Boolean
      If args.m_rail_curve Is Nothing OrElse args.m_shape_curves Is Nothing OrElse args.m_shape_curves.Length = 0 Then Return False
      If args.m_rail_params.Count <> args.m_shape_curves.Length Then Return False
      Dim curves As New List(Of IOnCurve) From {args.m_rail_curve}
      curves.AddRange(args.m_shape_curves)
      breps = {New OnBrep(New OnBrepFace("sweep1", curves, args.m_rail_params))}
      Return True
    End Function

    Public Shared Function RhinoSweep2(args As MArgsRhinoSweep2, ByRef breps As OnBrep()) As Boolean
      If args.m_rail_curves.Any(Function(r) r Is Nothing) OrElse args.m_shape_curves Is Nothing OrElse args.m_shape_curves.Length = 0 Then Return False
      Dim curves As New List(Of IOnCurve)(args.m_rail_curves)
      curves.AddRange(args.m_shape_curves)
      breps = {New OnBrep(New OnBrepFace(If(args.m_bSameHeight, "sweep2 same height", "sweep2"), curves, args.m_rail_params(0).Concat(args.m_rail_params(1))))}
      Return True
    End Function

    ''' <summary>
    ''' Each closed curve becomes one face, planar or not, and nested curves make no holes; the SDK
    ''' takes only closed planar curves and makes inner ones holes.
    ''' </summary>
    Public Shared Function RhinoMakePlanarBreps(curves As IOnCurve(), ByRef breps As OnBrep()) As Boolean
      breps = curves.Where(Function(c) c IsNot Nothing AndAlso c.IsClosed()).Select(Function(c) New OnBrep(New OnBrepFace("planar", {c}, {}))).ToArray()
      Return breps.Length > 0
    End Function

    ''' <summary>
    ''' The axis is only checked for Nothing and is not recorded; the SDK revolves the curve about
    ''' it.
    ''' </summary>
    Public Shared Function RhinoRevolve(curve As IOnCurve, axis As OnLine, angles As OnInterval) As OnSurface
      If curve Is Nothing OrElse axis Is Nothing Then Return Nothing
      Return New OnSurface(New OnBrepFace("revolve", {curve}, {angles.m_t(0), angles.m_t(1)}))
    End Function

    ''' <summary>
    ''' Tolerance is ignored, and all faces are gathered into one brep whether or not they touch;
    ''' the SDK joins only along edges that meet within the tolerance.
    ''' </summary>
    Public Shared Function RhinoJoinBreps(breps As OnBrep(), tolerance As Double) As OnBrep
      If breps Is Nothing OrElse breps.Length = 0 Then Return Nothing
      Return New OnBrep(breps.SelectMany(Function(b) b.Faces).ToArray())
    End Function
  End Class
End Namespace
