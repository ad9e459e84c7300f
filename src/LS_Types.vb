' Type hints that turn values arriving from Grasshopper into the older RMA.OpenNURBS geometry
' types, for scripts written against them. Each class pairs a display name and a constant Guid
' with a Cast method. Cast first normalises the input through GH_Convert into the matching
' Rhino.Geometry type. It then rebuilds the OpenNURBS object from coordinates, axes or parameters,
' or, for curves, surfaces, breps and meshes, hands it to Rhino.Runtime.Interop. The transform
' hint is the exception: it accepts only OnXform or Transform objects directly. Every Cast reports
' success through its return value, assigns target only on success, and the classes share no
' state.
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.GUI
Imports Grasshopper
Imports Rhino.Geometry
Imports RMA.OpenNURBS

Public Class LS_OnXFormHint : Implements IGH_TypeHint
  Public ReadOnly Property TypeName As String Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.TypeName
    Get
      ' The name under which this hint is offered; in each class it matches the OpenNURBS type
      ' that Cast produces.
      Return "OnXform"
    End Get
  End Property

  Public ReadOnly Property HintID As System.Guid Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.HintID
    Get
      ' Each of the twelve hint classes returns its own constant Guid, distinct from the others in
      ' this file; a new Guid object is built on every read, but always with the same value.
      Return New Guid("{DF2390F2-9B16-4ae2-8B7E-16D38EEC3716}")
    End Get
  End Property

  Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.Cast
    If (data Is Nothing) Then Return False

    ' An existing OnXform is not assigned directly; the target is a new OnXform constructed from
    ' it.
    If (TypeOf data Is OnXform) Then
      target = New OnXform(CType(data, OnXform))
      Return True

    Else If (TypeOf data Is Transform) Then
      Dim ghxf As Transform = DirectCast(data, Transform)
      Dim xf As New OnXform()

      ' The matrix is transferred entry by entry, with xf(row, column) taking Mrc. For example, a
      ' move by (5,0,0) has M03 = 5, which lands at xf(0,3) in the translation column.
      xf(0, 0) = ghxf.M00
      xf(0, 1) = ghxf.M01
      xf(0, 2) = ghxf.M02
      xf(0, 3) = ghxf.M03

      xf(1, 0) = ghxf.M10
      xf(1, 1) = ghxf.M11
      xf(1, 2) = ghxf.M12
      xf(1, 3) = ghxf.M13

      xf(2, 0) = ghxf.M20
      xf(2, 1) = ghxf.M21
      xf(2, 2) = ghxf.M22
      xf(2, 3) = ghxf.M23

      xf(3, 0) = ghxf.M30
      xf(3, 1) = ghxf.M31
      xf(3, 2) = ghxf.M32
      xf(3, 3) = ghxf.M33

      target = xf

      Return True
    End If

    ' Any other type, Grasshopper goo wrappers included, is not converted by this hint and ends
    ' here with False.
    Return False
  End Function
End Class

Public Class LS_On3dPointHint : Implements IGH_TypeHint
  Public ReadOnly Property TypeName As String Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.TypeName
    Get
      Return "On3dPoint"
    End Get
  End Property

  Public ReadOnly Property HintID As System.Guid Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.HintID
    Get
      Return New Guid("{39471161-4C52-4971-B4C2-01722A57FF52}")
    End Get
  End Property

  Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.Cast
    Dim gh_pt As New Point3d

    ' GH_Conversion.Both lets GH_Convert try its primary and secondary conversions, so inputs
    ' other than a bare Point3d may also succeed; only X, Y and Z of the result are carried over.
    If (GH_Convert.ToPoint3d(data, gh_pt, GH_Conversion.Both)) Then
      target = New On3dPoint(gh_pt.X, gh_pt.Y, gh_pt.Z)
      Return True
    End If

    Return False
  End Function
  ''' <summary>
  ''' Flattens the caller's OnLine in place by building a projection onto the world XY plane and
  ''' applying it. For example, (1,2,5)-(3,4,-2) becomes (1,2,0)-(3,4,0). Nothing new is returned.
  ''' </summary>
  Public Sub FlattenLine(line As OnLine)
    Dim xf As New OnXform()

    xf.PlanarProjection(OnPlane.World_xy)

    line.Transform(xf)


  End Sub

End Class
Public Class LS_On3dVectorHint : Implements IGH_TypeHint
  Public ReadOnly Property TypeName As String Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.TypeName
    Get
      Return "On3dVector"
    End Get
  End Property

  Public ReadOnly Property HintID As System.Guid Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.HintID
    Get
      Return New Guid("{98AFCB7B-4CE7-4a96-82BA-BB48F607D09C}")
    End Get
  End Property

  Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.Cast
    Dim gh_vec As New Vector3d

    ' The same route as the point hint: the converted Vector3d's three components are copied into
    ' a new On3dVector.
    If (GH_Convert.ToVector3d(data, gh_vec, GH_Conversion.Both)) Then
      target = New On3dVector(gh_vec.X, gh_vec.Y, gh_vec.Z)
      Return True
    End If

    Return False
  End Function
End Class
Public Class LS_OnPlaneHint : Implements IGH_TypeHint
  Public ReadOnly Property TypeName As String Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.TypeName
    Get
      Return "OnPlane"
    End Get
  End Property

  Public ReadOnly Property HintID As System.Guid Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.HintID
    Get
      Return New Guid("{271B12AD-E843-4248-8C41-4AD688B07FF3}")
    End Get
  End Property

  Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.Cast
    Dim gh_plane As New Plane

    If (GH_Convert.ToPlane(data, gh_plane, GH_Conversion.Both)) Then
      ' OnPlane is rebuilt from origin, X axis and Y axis only. The RhinoCommon normal is not
      ' passed, so the OpenNURBS plane derives its own normal from the two axes.
      target = New OnPlane(New On3dPoint(gh_plane.Origin.X, gh_plane.Origin.Y, gh_plane.Origin.Z),
                           New On3dVector(gh_plane.XAxis.X, gh_plane.XAxis.Y, gh_plane.XAxis.Z),
                           New On3dVector(gh_plane.YAxis.X, gh_plane.YAxis.Y, gh_plane.YAxis.Z))
      Return True
    End If

    Return False
  End Function
End Class

Public Class LS_OnIntervalHint : Implements IGH_TypeHint
  Public ReadOnly Property TypeName As String Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.TypeName
    Get
      Return "OnInterval"
    End Get
  End Property

  Public ReadOnly Property HintID As System.Guid Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.HintID
    Get
      Return New Guid("{D651598D-BB74-4f1f-A748-4C23E5AF0641}")
    End Get
  End Property

  Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.Cast
    Dim gh_interval As New Interval

    If (GH_Convert.ToInterval(data, gh_interval, GH_Conversion.Both)) Then
      ' T0 and T1 are copied in order with no sorting, so a decreasing interval such as 5 to 2
      ' stays decreasing.
      target = New OnInterval(gh_interval.T0, gh_interval.T1)
      Return True
    End If

    Return False
  End Function
End Class
Public Class LS_OnLineHint : Implements IGH_TypeHint
  Public ReadOnly Property TypeName As String Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.TypeName
    Get
      Return "OnLine"
    End Get
  End Property

  Public ReadOnly Property HintID As System.Guid Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.HintID
    Get
      Return New Guid("{E6BFD14E-2096-43a2-BD40-78C493394544}")
    End Get
  End Property

  Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.Cast
    Dim gh_line As New Line()

    If (GH_Convert.ToLine(data, gh_line, GH_Conversion.Both)) Then
      ' Only the two end points cross over; the line is rebuilt from their six coordinates.
      target = New OnLine(New On3dPoint(gh_line.FromX, gh_line.FromY, gh_line.FromZ),
                          New On3dPoint(gh_line.ToX, gh_line.ToY, gh_line.ToZ))
      Return True
    End If

    Return False
  End Function
End Class

Public Class LS_OnCircleHint : Implements IGH_TypeHint
  Public ReadOnly Property TypeName As String Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.TypeName
    Get
      Return "OnCircle"
    End Get
  End Property

  Public ReadOnly Property HintID As System.Guid Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.HintID
    Get
      Return New Guid("{7E623E5C-E348-4105-974F-F094E915F31B}")
    End Get
  End Property

  Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.Cast
    Dim gh_circ As New Circle()

    If (GH_Convert.ToCircle(data, gh_circ, GH_Conversion.Both)) Then
      ' The circle keeps its orientation: the OnPlane is rebuilt from the centre and the X and Y
      ' axes of Circle.Plane, and the radius is passed alongside.
      Dim center As New On3dPoint(gh_circ.Center.X, gh_circ.Center.Y, gh_circ.Center.Z)
      target = New OnCircle(New OnPlane(center,
                                        New On3dVector(gh_circ.Plane.XAxis.X, gh_circ.Plane.XAxis.Y, gh_circ.Plane.XAxis.Z),
                                        New On3dVector(gh_circ.Plane.YAxis.X, gh_circ.Plane.YAxis.Y, gh_circ.Plane.YAxis.Z)),
                            gh_circ.Radius)
      Return True
    End If

    Return False
  End Function
End Class

Public Class LS_OnArcHint : Implements IGH_TypeHint
  Public ReadOnly Property TypeName As String Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.TypeName
    Get
      Return "OnArc"
    End Get
  End Property

  Public ReadOnly Property HintID As System.Guid Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.HintID
    Get
      Return New Guid("{170A1AF0-CE3D-4841-B539-3DA06712F64D}")
    End Get
  End Property

  Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.Cast
    Dim gh_arc As New Arc()

    If (GH_Convert.ToArc(data, gh_arc, GH_Conversion.Both)) Then
      Dim center As New On3dPoint(gh_arc.Center.X, gh_arc.Center.Y, gh_arc.Center.Z)
      ' The constructor receives only the sweep angle, so the arc it makes starts at angle zero on
      ' the plane's X axis; the next line corrects the start.
      target = New OnArc(New OnPlane(center,
                                        New On3dVector(gh_arc.Plane.XAxis.X, gh_arc.Plane.XAxis.Y, gh_arc.Plane.XAxis.Z),
                                        New On3dVector(gh_arc.Plane.YAxis.X, gh_arc.Plane.YAxis.Y, gh_arc.Plane.YAxis.Z)),
                            gh_arc.Radius, gh_arc.Angle)

      ' Overwrites the angle interval with AngleDomain, so an arc that does not start at zero
      ' keeps its position. For example, a domain of 0.5 to 2.0 has Angle 1.5, which the
      ' constructor treats as 0 to 1.5; this call restores 0.5 to 2.0.
      DirectCast(target, OnArc).SetAngleIntervalRadians(New OnInterval(gh_arc.AngleDomain.T0, gh_arc.AngleDomain.T1))

      Return True
    End If

    Return False
  End Function
End Class

Public Class LS_OnCurveHint : Implements IGH_TypeHint
  Public ReadOnly Property TypeName As String Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.TypeName
    Get
      Return "OnCurve"
    End Get
  End Property

  Public ReadOnly Property HintID As System.Guid Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.HintID
    Get
      Return New Guid("{143AE4CE-F8EC-4328-BC48-4C732D8EAC0D}")
    End Get
  End Property

  Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.Cast
    Dim gh_crv As Curve = Nothing

    If (GH_Convert.ToCurve(data, gh_crv, GH_Conversion.Both)) Then
      ' GH_Convert fills gh_crv, which starts as Nothing. The RhinoCommon curve is then passed to
      ' Rhino.Runtime.Interop for its OpenNURBS counterpart.
      target = Rhino.Runtime.Interop.ToOnCurve(gh_crv)
      Return True
    End If

    Return False
  End Function
End Class

Public Class LS_OnSurfaceHint : Implements IGH_TypeHint
  Public ReadOnly Property TypeName As String Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.TypeName
    Get
      Return "OnSurface"
    End Get
  End Property

  Public ReadOnly Property HintID As System.Guid Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.HintID
    Get
      Return New Guid("{75B5E5FF-C790-4836-950B-141AA1E4ED13}")
    End Get
  End Property

  Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.Cast
    Dim gh_geom As Surface = Nothing

    If (GH_Convert.ToSurface(data, gh_geom, GH_Conversion.Both)) Then
      ' Success depends only on the GH_Convert step; target receives whatever the interop call
      ' returns, and True is reported.
      target = Rhino.Runtime.Interop.ToOnSurface(gh_geom)
      Return True
    End If

    Return False
  End Function
End Class

Public Class LS_OnBrepHint : Implements IGH_TypeHint
  Public ReadOnly Property TypeName As String Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.TypeName
    Get
      Return "OnBrep"
    End Get
  End Property

  Public ReadOnly Property HintID As System.Guid Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.HintID
    Get
      Return New Guid("{25D42017-6531-48e3-B9DD-A469B7E2A0ED}")
    End Get
  End Property

  Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.Cast
    Dim gh_geom As Brep = Nothing

    If (GH_Convert.ToBrep(data, gh_geom, GH_Conversion.Both)) Then
      ' Same two-step route as the curve and surface hints: GH_Convert to a RhinoCommon Brep, then
      ' Interop to an OnBrep.
      target = Rhino.Runtime.Interop.ToOnBrep(gh_geom)
      Return True
    End If

    Return False
  End Function
End Class

Public Class LS_OnMeshHint : Implements IGH_TypeHint
  Public ReadOnly Property TypeName As String Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.TypeName
    Get
      Return "OnMesh"
    End Get
  End Property

  Public ReadOnly Property HintID As System.Guid Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.HintID
    Get
      Return New Guid("{A8D257BE-E688-44bb-A8E1-4567D845BFDA}")
    End Get
  End Property

  Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements Grasshopper.Kernel.Parameters.IGH_TypeHint.Cast
    Dim gh_mesh As Mesh = Nothing

    If (GH_Convert.ToMesh(data, gh_mesh, GH_Conversion.Both)) Then
      ' Same two-step route again, ending in an OnMesh; a failed GH_Convert leaves target
      ' unassigned and returns False.
      target = Rhino.Runtime.Interop.ToOnMesh(gh_mesh)
      Return True
    End If

    Return False
  End Function
End Class
