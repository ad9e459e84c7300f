Imports Xunit
Imports Rhino.Geometry
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel
Imports LegacyScriptComponents.LegacySweepComponents

Public Class SweepComponentTests
  ''' <summary>
  ''' Builds a polyline from a flat list of x, y, z triples, so (2, 0, 0, 10, 0, 0) gives two
  ''' points. A length that is not a multiple of three overruns the array and throws.
  ''' </summary>
  Private Shared Function Polyline(ParamArray coordinates As Double()) As Curve
    Dim points As New List(Of Point3d)
    For i = 0 To coordinates.Length - 1 Step 3
      points.Add(New Point3d(coordinates(i), coordinates(i + 1), coordinates(i + 2)))
    Next
    Return New PolylineCurve(points)
  End Function

  ''' <summary>
  ''' Fails unless output 0 holds exactly one item. That item must be a Brep, and its faces are read
  ''' through the OnBrep conversion.
  ''' </summary>
  Private Shared Function Faces(comp As GH_Component) As List(Of OnBrepFace)
    Dim brep = DirectCast(Assert.Single(Output(comp, 0)), Brep)
    Return Rhino.Runtime.Interop.ToOnBrep(brep).Faces
  End Function

  ''' <summary>
  ''' The curve must be an OnArcCurve, or the cast throws. The centre must lie on the x axis at x,
  ''' and the values are compared exactly, with no tolerance.
  ''' </summary>
  Private Shared Sub AssertCircle(curve As IOnCurve, x As Double, radius As Double)
    Dim circle = DirectCast(curve, OnArcCurve).Circle
    Assert.Equal({x, 0.0, 0.0, radius}, {circle.plane.origin.x, circle.plane.origin.y, circle.plane.origin.z, circle.radius})
  End Sub

  <Fact>
  Public Sub PipeSweepsACircleOfTheRadiusFromTheRailStart()
    Dim pipe As New Component_PipeSurface_OBSOLETE()
    ' The rail starts at x = 2, so the swept circle is expected to be centred there rather than at
    ' the origin.
    SetInput(pipe, 0, Polyline(2, 0, 0, 10, 0, 0))
    SetInput(pipe, 1, 1.5)
    pipe.ComputeData()
    Dim face = Assert.Single(Faces(pipe))
    Assert.Equal("sweep1", face.Kind)
    AssertCircle(face.Curves(1), 2, 1.5)

    ' A zero radius leaves output 0 empty and raises exactly one error message.
    SetInput(pipe, 1, 0.0)
    pipe.ComputeData()
    Assert.Empty(Output(pipe, 0))
    Assert.Equal({"Invalid radius value"}, Messages(pipe, GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub PipeWithCapsJoinsTheCapsItIsAskedFor()
    Dim pipe As New Component_PipeSurface_OBSOLETEASWELL()
    SetInput(pipe, 0, Polyline(0, 0, 0, 10, 0, 0))
    SetInput(pipe, 1, 2.0)
    ' Input 2 is not set yet, so only the swept face comes back and no cap faces.
    pipe.ComputeData()
    Assert.Equal({"sweep1"}, Faces(pipe).Select(Function(f) f.Kind))

    ' Cap type 1 adds two planar faces, bounded by circles of the pipe radius at the rail ends x =
    ' 0 and x = 10.
    SetInput(pipe, 2, 1.0)
    pipe.ComputeData()
    Dim flat = Faces(pipe)
    Assert.Equal({"sweep1", "planar", "planar"}, flat.Select(Function(f) f.Kind))
    AssertCircle(flat(1).Curves(0), 0, 2)
    AssertCircle(flat(2).Curves(0), 10, 2)

    ' With cap type 2 the caps are revolved. Their first curves start one radius, 2, from each
    ' rail end, checked to nine decimals.
    SetInput(pipe, 2, 2.0)
    pipe.ComputeData()
    Dim round = Faces(pipe)
    Assert.Equal({"sweep1", "revolve", "revolve"}, round.Select(Function(f) f.Kind))
    Assert.Equal(0.0, round(1).Curves(0).PointAtStart().DistanceTo(New On3dPoint(0, 0, 0)) - 2, 9)
    Assert.Equal(0.0, round(2).Curves(0).PointAtStart().DistanceTo(New On3dPoint(10, 0, 0)) - 2, 9)

    ' An unknown cap type still gives the sweep, but no caps, plus one error.
    SetInput(pipe, 2, 3.0)
    pipe.ComputeData()
    Assert.Equal({"sweep1"}, Faces(pipe).Select(Function(f) f.Kind))
    Assert.Equal({"Invalid cap type. Only 0, 1 and 2 are allowed"}, Messages(pipe, GH_RuntimeMessageLevel.Error))

    ' This rail returns to its start point, so it is closed and gets no caps even with cap type 1.
    SetInput(pipe, 0, Polyline(0, 0, 0, 10, 0, 0, 10, 10, 0, 0, 0, 0))
    SetInput(pipe, 2, 1.0)
    pipe.ComputeData()
    Assert.Equal({"sweep1"}, Faces(pipe).Select(Function(f) f.Kind))
  End Sub

  <Fact>
  Public Sub Sweep1TakesEachSectionsRailParameter()
    Dim sweep As New Component_Sweep1Surface_OBSOLETE()
    SetInput(sweep, 0, Polyline(0, 0, 0, 10, 0, 0))
    ' The sections cross the rail, which runs from x = 0 to x = 10 with parameters 0 to 1, at x =
    ' 3 and x = 7. That gives parameters 0.3 and 0.7.
    SetInput(sweep, 1, Polyline(3, -1, 0, 3, 1, 0), Polyline(7, 1, 1, 7, 1, -1))
    sweep.ComputeData()
    Dim face = Assert.Single(Faces(sweep))
    Assert.Equal({0.3, 0.7}, face.Parameters.Select(Function(t) Math.Round(t, 9)))
    Assert.Equal(3, face.Curves.Count)

    ' With no section curves the output is empty and no message of any level is raised.
    SetInput(sweep, 1)
    sweep.ComputeData()
    Assert.Empty(Output(sweep, 0))
    Assert.Empty(sweep.RuntimeMessages)

    ' A single null section raises a warning rather than an error.
    SetInput(sweep, 1, New Object() {Nothing})
    sweep.ComputeData()
    Assert.Equal({"Insufficient section curves could be constructed"}, Messages(sweep, GH_RuntimeMessageLevel.Warning))
  End Sub

  <Fact>
  Public Sub Sweep2TakesBothRailParametersAndChecksItsRails()
    Dim sweep As New Component_Sweep2Surface_OBSOLETE()
    SetInput(sweep, 0, Polyline(0, 0, 0, 10, 0, 0))
    ' The second rail rises along z at y = 5. The section runs from (4, 0, 0) to (0, 5, 4), so it
    ' meets the first rail at x = 4 and the second at z = 4, which gives 0.4 on each.
    SetInput(sweep, 1, Polyline(0, 5, 0, 0, 5, 10))
    SetInput(sweep, 2, Polyline(4, 0, 0, 0, 5, 4))
    SetInput(sweep, 3, True)
    sweep.ComputeData()
    Dim face = Assert.Single(Faces(sweep))
    Assert.Equal("sweep2 same height", face.Kind)
    Assert.Equal({0.4, 0.4}, face.Parameters.Select(Function(t) Math.Round(t, 9)))

    ' This second rail is closed while the first is open, which triggers the mismatch warning.
    SetInput(sweep, 1, Polyline(0, 5, 0, 10, 5, 0, 10, 9, 0, 0, 5, 0))
    sweep.ComputeData()
    Assert.Equal({"Rail curves must either both be open or closed"}, Messages(sweep, GH_RuntimeMessageLevel.Warning))

    SetInput(sweep, 2, New Object() {Nothing})
    SetInput(sweep, 1, Polyline(0, 5, 0, 10, 5, 0))
    sweep.ComputeData()
    Assert.Equal({"Insufficient section curves could be constructed"}, Messages(sweep, GH_RuntimeMessageLevel.Warning))

    ' With no sections at all the message is an error, not the warning given for null sections.
    SetInput(sweep, 2)
    sweep.ComputeData()
    Assert.Equal({"Insufficient sweep sections defined"}, Messages(sweep, GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub CurveCPCPFindsTheClosestParameters()
    Dim rail As New OnPolylineCurve({New On3dPoint(0, 0, 0), New On3dPoint(10, 0, 0)})
    ' This segment runs from y = 3 to y = -1 and crosses the rail at 3/4 of its length, at x =
    ' 4.5. That gives ta = 0.75, tb = 0.45 and distance 0.
    Dim open As New OnPolylineCurve({New On3dPoint(6, 3, 0), New On3dPoint(4, -1, 0)})
    Dim ta, tb, distance As Double
    Dim pings As Integer
    Assert.True(Component_Sweep1Surface_OBSOLETE.CurveCPCP_Simple(open, rail, ta, tb, distance, pings))
    Assert.Equal(0.75, ta, 6)
    Assert.Equal(0.45, tb, 6)
    Assert.Equal(0.0, distance, 6)

    ' A unit circle centred at (5, 0, 3) in a plane normal to x. Its lowest point, (5, 0, 2), is 2
    ' from the rail at rail parameter 0.5, and the test expects it at circle parameter 1.5π.
    Dim closed As New OnArcCurve(New OnCircle(New OnPlane(New On3dPoint(5, 0, 3), New On3dVector(1, 0, 0)), 1))
    Assert.True(Component_Sweep1Surface_OBSOLETE.CurveCPCP_Simple(closed, rail, ta, tb, distance, pings))
    Assert.Equal(1.5 * Math.PI, ta, 6)
    Assert.Equal(0.5, tb, 6)
    Assert.Equal(2.0, distance, 6)

    ' A default MRhinoPolyEdge as the second curve makes the search return False.
    Dim invalid As New MRhinoPolyEdge()
    Assert.False(Component_Sweep1Surface_OBSOLETE.CurveCPCP_Simple(open, invalid, ta, tb, distance, pings))
  End Sub
End Class
