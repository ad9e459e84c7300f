Imports Xunit
Imports Rhino.Geometry
Imports RMA.OpenNURBS
Imports Grasshopper.Kernel.Parameters
Imports LegacyScriptComponents

''' <summary>
''' Checks that each LS_ type hint turns a current geometry value into its legacy counterpart, and
''' that Promote turns legacy values back into current ones.
''' </summary>
Public Class LegacyTypeTests
  ''' <summary>
  ''' World XY built by hand: origin at zero, X axis (1,0,0) and Y axis (0,1,0). The arc test uses
  ''' it as the plane of its circle.
  ''' </summary>
  Private Shared ReadOnly WorldXY As New Plane(New Point3d(0, 0, 0), New Vector3d(1, 0, 0), New Vector3d(0, 1, 0))

  ''' <summary>
  ''' Fails the test, labelled with the hint's TypeName, when Cast returns False. The converted
  ''' value comes back through the ByRef target.
  ''' </summary>
  Private Shared Function CastTo(hint As IGH_TypeHint, data As Object) As Object
    Dim target As Object = Nothing
    Assert.True(hint.Cast(data, target), hint.TypeName)
    Return target
  End Function

  <Fact>
  Public Sub HintsCastTheirLegacyTypes()
    Dim pt = DirectCast(CastTo(New LS_On3dPointHint, New Point3d(1, 2, 3)), On3dPoint)
    Assert.Equal({1.0, 2.0, 3.0}, {pt.x, pt.y, pt.z})
    Dim vec = DirectCast(CastTo(New LS_On3dVectorHint, New Vector3d(0, 0, 4)), On3dVector)
    Assert.Equal(4.0, vec.z)
    ' Origin (5,0,0), X axis (0,1,0), Y axis (0,0,1). Checking origin.x=5, xaxis.y=1 and yaxis.z=1
    ' catches swapped or reordered axes.
    Dim plane = DirectCast(CastTo(New LS_OnPlaneHint, New Plane(New Point3d(5, 0, 0), New Vector3d(0, 1, 0), New Vector3d(0, 0, 1))), OnPlane)
    Assert.Equal({5.0, 1.0, 1.0}, {plane.origin.x, plane.xaxis.y, plane.yaxis.z})
    ' Interval(5, 2) runs downwards, and m_t must stay {5, 2}, so the hint may not sort the ends.
    Dim interval = DirectCast(CastTo(New LS_OnIntervalHint, New Interval(5, 2)), OnInterval)
    Assert.Equal({5.0, 2.0}, interval.m_t)
    Dim line = DirectCast(CastTo(New LS_OnLineHint, New Line(New Point3d(1, 2, 3), New Point3d(4, 5, 6))), OnLine)
    Assert.Equal({1.0, 6.0}, {line.from.x, line.to.z})
    Dim circle = DirectCast(CastTo(New LS_OnCircleHint, New Circle(New Plane(New Point3d(0, 0, 7), New Vector3d(1, 0, 0), New Vector3d(0, 1, 0)), 2.5)), OnCircle)
    Assert.Equal({7.0, 2.5}, {circle.plane.origin.z, circle.radius})
    Dim curve As Curve = New PolylineCurve({New Point3d(0, 0, 0), New Point3d(1, 0, 0)})
    ' Curve, brep, surface and mesh are not converted piece by piece. The hint must return the
    ' very object that the interop call gives for that geometry, hence Assert.Same.
    Assert.Same(Rhino.Runtime.Interop.ToOnCurve(curve), CastTo(New LS_OnCurveHint, curve))
    Dim brep = New Brep(New OnBrep())
    Assert.Same(Rhino.Runtime.Interop.ToOnBrep(brep), CastTo(New LS_OnBrepHint, brep))
    Dim surface = New Surface(New OnSurface(Nothing))
    Assert.Same(Rhino.Runtime.Interop.ToOnSurface(surface), CastTo(New LS_OnSurfaceHint, surface))
    Dim mesh = New Mesh(New OnMesh())
    Assert.Same(Rhino.Runtime.Interop.ToOnMesh(mesh), CastTo(New LS_OnMeshHint, mesh))

    ' All twelve hints must refuse both Nothing and a string by returning False.
    Dim hints As IGH_TypeHint() = {New LS_On3dPointHint, New LS_On3dVectorHint, New LS_OnPlaneHint, New LS_OnIntervalHint, New LS_OnXFormHint,
                                   New LS_OnLineHint, New LS_OnCircleHint, New LS_OnArcHint, New LS_OnCurveHint, New LS_OnSurfaceHint, New LS_OnBrepHint, New LS_OnMeshHint}
    For Each hint In hints
      Dim target As Object = Nothing
      Assert.False(hint.Cast(Nothing, target), hint.TypeName)
      Assert.False(hint.Cast("text", target), hint.TypeName)
    Next
  End Sub

  <Fact>
  Public Sub XFormHintKeepsRowAndColumn()
    ' Identity plus 5 in M03 and 7 in M12. Asserting (0,3)=5 with (3,0)=0, and (1,2)=7 with
    ' (2,1)=0, makes a transposed result fail.
    Dim xf As New Transform With {.M00 = 1, .M11 = 1, .M22 = 1, .M33 = 1, .M03 = 5, .M12 = 7}
    Dim target = DirectCast(CastTo(New LS_OnXFormHint, xf), OnXform)
    Assert.Equal({5.0, 0.0, 7.0, 0.0}, {target(0, 3), target(3, 0), target(1, 2), target(2, 1)})
    ' Casting an OnXform again must give a new object with the same entries, not the same
    ' instance.
    Dim copy = CastTo(New LS_OnXFormHint, target)
    Assert.NotSame(target, copy)
    Assert.Equal(5.0, DirectCast(copy, OnXform)(0, 3))
  End Sub

  <Fact>
  Public Sub ArcHintKeepsItsStartAngle()
    ' A radius-2 arc on world XY from π/2 to π. The legacy arc must report that domain, not one
    ' shifted to start at zero.
    Dim arc As New Arc(New Circle(WorldXY, 2), New Interval(Math.PI / 2, Math.PI))
    Dim target = DirectCast(CastTo(New LS_OnArcHint, arc), OnArc)
    Assert.Equal({Math.PI / 2, Math.PI}, target.DomainRadians().m_t)
    Assert.Equal(2.0, target.radius)
  End Sub

  <Fact>
  Public Sub FlattenLinePutsTheLineOnWorldXY()
    Dim line As New OnLine(New On3dPoint(1, 2, 3), New On3dPoint(4, 5, 6))
    ' FlattenLine changes the line in place: both z values become zero and x and y stay, so
    ' (1,2,3)-(4,5,6) becomes (1,2,0)-(4,5,0).
    Call New LS_On3dPointHint().FlattenLine(line)
    Assert.Equal({1.0, 2.0, 0.0, 4.0, 5.0, 0.0}, {line.from.x, line.from.y, line.from.z, line.to.x, line.to.y, line.to.z})
  End Sub

  ''' <summary>
  ''' Two points where item i is (i,i,i). It implements both legacy array interfaces so that each
  ''' ToPoint3dList overload can be fed the same object.
  ''' </summary>
  Private Class PointArray
    Implements IArrayOn3dPoint, IOn3dPointArray
    Public ReadOnly Property Count As Integer = 2 Implements IArrayOn3dPoint.Count, IOn3dPointArray.Count
    Public Function Item(i As Integer) As IOn3dPoint Implements IArrayOn3dPoint.Item, IOn3dPointArray.Item
      Return New On3dPoint(i, i, i)
    End Function
  End Class

  <Fact>
  Public Sub PromoteGivesTheCurrentTypes()
    ' Generic gives Nothing both for Nothing and for a type it does not handle, such as a string.
    Assert.Null(Promote.Generic(Nothing))
    Assert.Null(Promote.Generic("unknown"))
    Assert.Equal(New Point3d(1, 2, 3), Promote.Generic(New On3dPoint(1, 2, 3)))
    Assert.Equal(New Vector3d(1, 2, 3), Promote.Generic(New On3dVector(1, 2, 3)))
    Assert.Equal(New Interval(5, 2), Promote.Generic(New OnInterval(5, 2)))
    Dim line = DirectCast(Promote.Generic(New OnLine(New On3dPoint(1, 0, 0), New On3dPoint(0, 1, 0))), Line)
    Assert.Equal(New Point3d(0, 1, 0), line.To)
    ' X axis (0,1,0) crossed with Y axis (-1,0,0) is (0,0,1), which the promoted plane must report
    ' as its Z axis.
    Dim plane = DirectCast(Promote.Generic(New OnPlane(New On3dPoint(0, 0, 1), New On3dVector(0, 1, 0), New On3dVector(-1, 0, 0))), Plane)
    Assert.Equal(New Vector3d(0, 0, 1), plane.ZAxis)
    Dim circle = DirectCast(Promote.Generic(New OnCircle(OnPlane.World_xy, 3)), Circle)
    Assert.Equal(3.0, circle.Radius)
    Dim arc = DirectCast(Promote.Generic(New OnArc(OnPlane.World_xy, 3, Math.PI)), Arc)
    Assert.Equal(New Interval(0, Math.PI), arc.AngleDomain)
    Dim legacy As New OnPolylineCurve({New On3dPoint(0, 0, 0), New On3dPoint(1, 0, 0)})
    ' The promoted curve wraps the legacy one: turning it back through interop yields the same
    ' legacy object.
    Assert.Same(legacy, Rhino.Runtime.Interop.ToOnCurve(DirectCast(Promote.Generic(legacy), Curve)))
    Assert.IsType(Of Brep)(Promote.Generic(New OnBrep()))
    Assert.IsType(Of Mesh)(Promote.Generic(New OnMesh()))
    Dim points As New PointArray()
    Assert.Equal({New Point3d(0, 0, 0), New Point3d(1, 1, 1)}, Promote.ToPoint3dList(CType(points, IArrayOn3dPoint)))
    Assert.Equal({New Point3d(0, 0, 0), New Point3d(1, 1, 1)}, Promote.ToPoint3dList(CType(points, IOn3dPointArray)))
  End Sub
End Class
