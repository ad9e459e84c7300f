' Three hidden Grasshopper components build sweeps with the RMA OpenNURBS/Rhino SDK and hand back
' RhinoCommon Breps. Each SolveInstance reads its inputs and wraps the rail in an MRhinoPolyEdge.
' It then fills an MArgsRhinoSweep1, calls RhUtil.RhinoSweep1 and converts the resulting OnBreps
' through Interop. The two pipe components sweep one circle placed at the rail start, and the
' second can also cap open ends with flat discs or domes joined to the pipe. The Sweep1 component
' finds each section's rail parameter with an alternating closest-point search before sweeping. No
' state is shared between calls: every solve builds its own argument object.
Imports System
Imports System.Collections.Generic
Imports Rhino.Geometry
Imports Rhino.Runtime
Imports RMA.OpenNURBS
Imports RMA.Rhino
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Parameters

Namespace LegacySweepComponents

  ''' <summary>
  ''' Pipe component without caps: one rail curve and a radius (default 1) in, a list of swept breps
  ''' out.
  ''' </summary>
  Public Class Component_PipeSurface_OBSOLETE
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Pipe", "Pipe", _
                 "Create a pipe surface around a rail curve.", _
                 "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddCurveParameter("Curve", "C", "Base curve", GH_ParamAccess.item)
      pManager.AddNumberParameter("Radius", "R", "Pipe radius", GH_ParamAccess.item, 1.0R)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddBrepParameter("Brep", "S", "Resulting Brep", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim rc As GH_Curve = Nothing
      Dim rr As GH_Number = Nothing
      ' A missing or unconvertible input ends the solve with no output and no message.
      If (Not DA.GetData(0, rc)) Then Return
      If (Not DA.GetData(1, rr)) Then Return

      If (Not rc.IsValid) Then Return
      If (Not rr.IsValid) Then Return

      ' A zero or negative radius would give a degenerate profile circle, so it is reported as an
      ' error before any geometry is built.
      If (rr.Value <= 0.0R) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Invalid radius value")
        Return
      End If

      '// swt needed args
      Dim args As MArgsRhinoSweep1 = New MArgsRhinoSweep1()
      ' The rail is wrapped in a poly edge so it can be handed to the sweep as m_rail_curve; its
      ' domain supplies the start parameter used below.
      Dim spline As MRhinoPolyEdge = New MRhinoPolyEdge()
      spline.Append(Interop.ToOnCurve(rc.Value))
      Dim t As OnInterval = spline.Domain()
      args.m_rail_curve = spline
      args.m_bClosed = spline.IsClosed()

      Dim oc(0) As OnCurve
      ' The profile is a circle centred on the rail start in the plane whose normal is the start
      ' tangent, so it is perpendicular to the rail; with R = 2 it is a circle of radius 2 around
      ' the first rail point.
      oc(0) = New OnArcCurve(New OnCircle(New OnPlane(spline.PointAtStart(), spline.TangentAt(t.Min())), rr.Value))
      ' One rail parameter is appended for the one shape curve; the two sets are paired by count
      ' and order.
      args.m_rail_params.Append(t.Min())
      args.m_shape_curves = oc
      args.m_pivot_point = spline.PointAtStart()
      args.m_angle_tolerance = DocumentAngleTolerance()
      args.m_miter_attempts = 0
      args.m_miter_count = 0

      args.m_bUsePivotPoint = False
      args.m_bUsePoints(0) = 0
      args.m_bUsePoints(1) = 0

      args.m_pivot_point = spline.PointAtStart()
      args.m_miter_type = 1
      args.m_simplify = 0
      args.m_style = 0
      Dim sweptBreps As OnBrep() = Nothing
      ' On success every returned brep is converted and output; on failure only a warning is
      ' raised and the output stays empty.
      If (RhUtil.RhinoSweep1(args, sweptBreps)) Then
        Dim outBreps As New List(Of Brep)()
        For Each c In sweptBreps
          outBreps.Add(Interop.FromOnBrep(c))
        Next
        DA.SetDataList(0, outBreps)
      Else
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Pipe operation failed")
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        ' Hidden exposure keeps the component off the toolbar panels; the fixed GUID below
        ' identifies it when documents are read.
        Return GH_Exposure.hidden
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{427019ba-933e-40fe-b78a-2212714767a5}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return Nothing
      End Get
    End Property
  End Class

  Public Class Component_PipeSurface_OBSOLETEASWELL
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Pipe", "Pipe", _
                 "Create a pipe surface around a rail curve.", _
                 "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddCurveParameter("Curve", "C", "Base curve", GH_ParamAccess.item)
      pManager.AddNumberParameter("Radius", "R", "Pipe radius", GH_ParamAccess.item, 1.0R)
      ' Cap type defaults to 0; the named values added below let users choose None, Flat or Round
      ' by name.
      pManager.AddIntegerParameter("Caps", "E", "Specifies the type of caps (0 = none, 1 = flat, 2 = round)", GH_ParamAccess.item, 0)

      ' Index 2 is the caps parameter registered just above; TryCast leaves the names off if it is
      ' not a Param_Integer.
      Dim p2 As Param_Integer = TryCast(pManager.Param(2), Param_Integer)
      If (p2 IsNot Nothing) Then
        p2.AddNamedValue("None", 0)
        p2.AddNamedValue("Flat", 1)
        p2.AddNamedValue("Round", 2)
      End If
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddBrepParameter("Brep", "S", "Resulting Brep", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim rc As GH_Curve = Nothing
      Dim rr As GH_Number = Nothing
      Dim rt As GH_Integer = Nothing
      If (Not DA.GetData(0, rc)) Then Return
      If (Not DA.GetData(1, rr)) Then Return
      If (Not DA.GetData(2, rt)) Then Return

      If (Not rc.IsValid) Then Return
      If (Not rr.IsValid) Then Return
      ' An out-of-range cap type is reported but the solve continues with 0 (no caps), unlike a
      ' bad radius, which stops the solve.
      If (rt.Value < 0 OrElse rt.Value > 2) Then
        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Invalid cap type. Only 0, 1 and 2 are allowed")
        rt = New GH_Integer(0)
      End If

      If (rr.Value <= 0.0R) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Invalid radius value")
        Return
      End If

      '// swt needed args
      Dim args As MArgsRhinoSweep1 = New MArgsRhinoSweep1()
      Dim spline As MRhinoPolyEdge = New MRhinoPolyEdge()
      spline.Append(Interop.ToOnCurve(rc.Value))
      Dim t As OnInterval = spline.Domain()
      args.m_rail_curve = spline
      args.m_bClosed = spline.IsClosed()

      Dim oc(0) As OnCurve
      oc(0) = New OnArcCurve(New OnCircle(New OnPlane(spline.PointAtStart(), spline.TangentAt(t.Min())), rr.Value))
      args.m_rail_params.Append(t.Min())
      args.m_shape_curves = oc
      args.m_pivot_point = spline.PointAtStart()
      args.m_angle_tolerance = DocumentAngleTolerance()
      args.m_miter_attempts = 0
      args.m_miter_count = 0

      args.m_bUsePivotPoint = False
      args.m_bUsePoints(0) = 0
      args.m_bUsePoints(1) = 0

      args.m_pivot_point = spline.PointAtStart()
      args.m_miter_type = 1
      args.m_simplify = 0
      args.m_style = 0

      'Sweep the pipe
      Dim sweptPipes As OnBrep() = Nothing
      If (RhUtil.RhinoSweep1(args, sweptPipes)) Then

        'Cap the pipe
        If (sweptPipes IsNot Nothing AndAlso sweptPipes.Length = 1) Then
          Dim cap0 As OnBrep = Nothing
          Dim cap1 As OnBrep = Nothing

          ' Case 0 leaves both caps Nothing, so JoinBreps below returns the pipe unchanged.
          Select Case rt.Value
            Case 0 ' None
            Case 1 ' Flat
              ' The cap builders leave the caps Nothing for a closed rail or a near-zero radius;
              ' their Boolean result is not checked here.
              Me.CreateFlatCaps(spline, rr.Value, cap0, cap1)
            Case 2 ' Round
              Me.CreateRoundCaps(spline, rr.Value, cap0, cap1)
          End Select

          ' If joining returns Nothing, the uncapped pipe stays in the array.
          Dim joined As OnBrep = Me.JoinBreps(sweptPipes(0), cap0, cap1)
          If (joined IsNot Nothing) Then
            sweptPipes(0) = joined
          End If
        End If

        Dim outPipes As New List(Of Brep)()
        For Each c As OnBrep In sweptPipes
          Dim br As Brep = Interop.FromOnBrep(c)
          ' Breps that fail conversion are dropped instead of output as nulls.
          If (br Is Nothing) Then Continue For

          outPipes.Add(br)
        Next
        DA.SetDataList(0, outPipes)
      Else
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Pipe operation failed")
      End If
    End Sub

    ''' <summary>
    ''' Builds planar discs of the pipe radius in the planes normal to the rail tangent at each end.
    ''' Returns False without touching the caps for a radius at or below sqrt(Double.Epsilon) or for
    ''' a closed rail, which has no free ends.
    ''' </summary>
    Private Function CreateFlatCaps(spline As MRhinoPolyEdge, radius As Double, ByRef cap0 As OnBrep, ByRef cap1 As OnBrep) As Boolean
      If (radius <= Math.Sqrt(Double.Epsilon)) Then Return False
      If (spline.IsClosed) Then Return False

      'Make start cap
      Dim c0 As New OnCircle(New OnPlane(spline.PointAtStart(), spline.TangentAt(spline.Domain.Min)), radius)
      cap0 = Me.PlanarFace(New RMA.OpenNURBS.OnArcCurve(c0))

      'Make end cap
      Dim c1 As New OnCircle(New OnPlane(spline.PointAtEnd(), spline.TangentAt(spline.Domain.Max)), radius)
      cap1 = Me.PlanarFace(New RMA.OpenNURBS.OnArcCurve(c1))

      Return True
    End Function

    ''' <summary>
    ''' Makes a planar brep bounded by one closed curve and returns the first result, or Nothing
    ''' when none is produced.
    ''' </summary>
    Private Function PlanarFace(crv As IOnCurve) As OnBrep
      Dim breps() As OnBrep = Nothing
      Dim curves() As IOnCurve = New IOnCurve() {crv}
      RhUtil.RhinoMakePlanarBreps(curves, breps)
      If (breps Is Nothing) Then Return Nothing
      If (breps.Length = 0) Then Return Nothing
      Return breps(0)
    End Function

    ''' <summary>
    ''' Same guards as CreateFlatCaps. The end tangent is negated so that at both ends the plane
    ''' normal handed to RoundFace points from the end back along the rail.
    ''' </summary>
    Private Function CreateRoundCaps(spline As MRhinoPolyEdge, radius As Double, ByRef cap0 As OnBrep, ByRef cap1 As OnBrep) As Boolean
      If (radius <= Math.Sqrt(Double.Epsilon)) Then Return False
      If (spline.IsClosed) Then Return False

      'Make start cap
      cap0 = Me.RoundFace(spline.PointAtStart(), spline.TangentAt(spline.Domain.Min), radius)

      'Make end cap
      cap1 = Me.RoundFace(spline.PointAtEnd(), -(spline.TangentAt(spline.Domain.Max)), radius)

      Return True
    End Function

    ''' <summary>
    ''' Draws a half circle of radius r in the plane through c normal to t, then revolves it by pi
    ''' about its own chord (the diameter). The result is a hemisphere whose rim is the full circle
    ''' of radius r in that plane, the same circle a flat cap would use.
    ''' </summary>
    Private Function RoundFace(c As On3dPoint, t As On3dVector, r As Double) As OnBrep
      Dim plane As New OnPlane(c, t)
      Dim arc As New OnArc(plane, r, Math.PI)
      Dim arcCrv As New RMA.OpenNURBS.OnArcCurve(arc)
      Dim sweepLine As New RMA.OpenNURBS.OnLine(arcCrv.PointAtStart(), arcCrv.PointAtEnd())
      'The chord between the ends of the half circle is the axis that we revolve about
      Dim rev As OnSurface = RhUtil.RhinoRevolve(arcCrv, sweepLine, New OnInterval(0, Math.PI))
      Return rev.BrepForm()
    End Function

    ''' <summary>
    ''' Collects the non-null breps. None gives Nothing, a single brep is returned as is without
    ''' joining, and two or three are joined at the document tolerance.
    ''' </summary>
    Private Function JoinBreps(A As OnBrep, B As OnBrep, C As OnBrep) As OnBrep
      Dim breps As New List(Of OnBrep)(3)
      If (A IsNot Nothing) Then breps.Add(A)
      If (B IsNot Nothing) Then breps.Add(B)
      If (C IsNot Nothing) Then breps.Add(C)

      If (breps.Count = 0) Then
        Return Nothing
      ElseIf (breps.Count = 1) Then
        Return breps(0)
      End If

      'Join the breps
      Return RhUtil.RhinoJoinBreps(breps.ToArray(), DocumentTolerance())
    End Function

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{E58817D1-11F9-44e5-B204-322CF3CBC118}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return Nothing
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Sweep component with one rail, a list of sections and a trim flag (default True).
  ''' </summary>
  Public Class Component_Sweep1Surface_OBSOLETE
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Sweep1", "Swp1", _
                  "Create a sweep surface with one rail curve.", _
                  "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddCurveParameter("Rail", "R", "Rail curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Sections", "S", "Section curves", GH_ParamAccess.list)
      pManager.AddBooleanParameter("Trim", "T", "Trim at kinks", GH_ParamAccess.item, True)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddBrepParameter("Brep", "S", "Resulting Brep", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim rc As GH_Curve = Nothing
      Dim ic As New List(Of GH_Curve)()
      Dim bt As GH_Boolean = Nothing

      ' With no section data at all the solve exits before reading any input.
      If (Params.Input(1).VolatileDataCount = 0) Then Return
      If (Not DA.GetData(0, rc)) Then Return
      If (Not DA.GetData(2, bt)) Then Return
      If (Not DA.GetDataList(1, ic)) Then Return

      If (Not rc.IsValid) Then Return
      If (Not bt.IsValid) Then Return
      If (ic.Count = 0) Then Return

      '// swt needed args
      Dim args As MArgsRhinoSweep1 = New MArgsRhinoSweep1()
      Dim spline As MRhinoPolyEdge = New MRhinoPolyEdge()
      spline.Append(Interop.ToOnCurve(rc.Value))

      ' The wrapped rail is checked before use because the sweep and the closest-point search
      ' below both run on it.
      If (Not spline.IsValid) Then
        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "MRhinoPolyEdge rail curve is not valid...")
        Return
      End If

      args.m_rail_curve = spline
      args.m_bClosed = spline.IsClosed()

      Dim oc As New List(Of OnCurve)()
      For Each c As GH_Curve In ic
        ' Null sections are skipped silently and invalid ones with a warning; neither gets a rail
        ' parameter, so the shape and parameter lists stay the same length.
        If (c Is Nothing) Then Continue For
        If (Not c.IsValid) Then
          Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Section curve geometry failed to load or is invalid")
          Continue For
        End If

        Dim nc As OnCurve = Interop.ToOnCurve(c.Value)
        oc.Add(nc)

        Dim pings As Integer
        Dim d As Double
        Dim rParam As Double
        Dim cParam As Double
        ' The section is curve A and the rail is curve B, so cParam is the rail parameter of the
        ' closest pair. A failure on any section aborts the whole solve.
        If (Not Component_Sweep1Surface_OBSOLETE.CurveCPCP_Simple(nc, spline, rParam, cParam, d, pings)) Then
          Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "The section/rail cp param could not be found")
          Return
        End If
        ' The search is capped at 100 iterations; more than 20 usually means the curves approach
        ' each other slowly, so it is flagged.
        If (pings > 20) Then
          Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, pings & " iterations were required to find the section/rail cp param")
        End If
        ' Rail parameters are appended in the same order as the kept sections, one each, keeping
        ' the sweep's pairing intact.
        args.m_rail_params.Append(cParam)
      Next
      If (oc.Count = 0) Then
        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Insufficient section curves could be constructed")
        Return
      End If

      args.m_shape_curves = oc.ToArray()
      ' The angle tolerance is read from the active document directly, unlike the pipe components,
      ' which use DocumentAngleTolerance.
      args.m_angle_tolerance = RhUtil.RhinoApp().ActiveDoc().AngleToleranceRadians()
      args.m_miter_attempts = 0
      args.m_miter_count = 0

      args.m_bUsePivotPoint = False
      args.m_bUsePoints(0) = 0
      args.m_bUsePoints(1) = 0
      args.m_pivot_point = spline.PointAtStart()
      ' Trim at kinks maps to miter type 1 and no trim to miter type 2.
      If (bt.Value) Then
        args.m_miter_type = 1
      Else
        args.m_miter_type = 2
      End If
      args.m_simplify = 0
      args.m_style = 0
      Dim sweptBreps As OnBrep() = Nothing

      If (RhUtil.RhinoSweep1(args, sweptBreps)) Then
        ' A successful call that still returns no array is treated as a failure.
        If (sweptBreps Is Nothing) Then
          Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Sweep1 operation failed")
          Return
        End If

        Dim outBreps As New List(Of Brep)()
        For Each c In sweptBreps
          Dim br As Brep = Interop.FromOnBrep(c)
          If (br Is Nothing) Then Continue For
          outBreps.Add(br)
        Next

        ' Do another trim pass to clean things up
        For Each b As Brep In outBreps
          ' Each output brep has its faces split at kinks; the returned flag is discarded with
          ' Call.
          Call b.Faces.SplitKinkyFaces()
        Next

        DA.SetDataList(0, outBreps)
      Else
        Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Sweep1 operation failed")
      End If

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{CF2799CC-C200-4424-AA53-EDD97A551470}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return Nothing
      End Get
    End Property

#Region "CurveCPCP"
    ''' <summary>
    ''' Finds a near-closest pair of points between A and B by alternating projections. The start
    ''' comes from A's start point if A is closed, otherwise from whichever end of A lies nearer to
    ''' B (ends at distances 3 and 5 pick the start). Odd iterations project B(tB) onto A to update
    ''' tA, and even ones project A(tA) onto B to update tB. Pings counts iterations.
    ''' </summary>
    Public Shared Function CurveCPCP_Simple(ByVal A As IOnCurve, ByVal B As IOnCurve, ByRef tA As Double, ByRef tB As Double, ByRef distance As Double, ByRef pings As Integer) As Boolean
      pings = 0
      Dim current As Double

      Dim dist As Double
      Dim sa As Double
      Dim sb As Double
      Dim se As Double

      If (A.IsClosed) Then
        'Set up first iteration
        dist = ProjectParam(A.PointAtStart, B, sb)
        If Double.IsNaN(dist) Then Return False

        current = dist
        tA = A.Domain().Min()
        tB = sb

      Else
        'Setup first pass
        Dim ds As Double = ProjectParam(A.PointAtStart, B, sb)
        Dim de As Double = ProjectParam(A.PointAtEnd, B, se)
        If Double.IsNaN(ds) Or Double.IsNaN(de) Then Return False

        If (ds < de) Then
          current = ds
          tA = A.Domain().Min()
          tB = sb
        Else
          current = de
          tA = A.Domain().Max()
          tB = se
        End If

      End If

      Dim iter As Integer = 1
      Do
        ' Curves that already touch, closer than 1e-7, stop before any iteration is counted.
        If (Math.Abs(current) < 0.0000001) Then Exit Do
        pings += 1

        If ((iter Mod 2) = 0) Then
          dist = ProjectParam(A.PointAt(tA), B, sa)
          If Double.IsNaN(dist) Then Exit Do

          ' A step is accepted only if it shortens the distance by more than 1e-7, so current
          ' never grows and the loop ends when progress stalls.
          If (dist >= current - 0.0000001) Then
            Exit Do
          Else
            current = dist
            tB = sa
          End If

        Else
          dist = ProjectParam(B.PointAt(tB), A, sa)
          If Double.IsNaN(dist) Then Exit Do

          If (dist >= current - 0.0000001) Then
            Exit Do
          Else
            current = dist
            tA = sa
          End If
        End If

        iter += 1
      Loop While (iter <= 100)

      'Return the results
      distance = current
      ' Returns True whenever the starting projections succeeded, even if the loop stopped at the
      ' 100-iteration limit or on a failed projection.
      Return True
    End Function

    ''' <summary>
    ''' Writes the parameter of p's closest point on c into t and returns the distance to it. NaN
    ''' marks a failed search, which callers test with Double.IsNaN.
    ''' </summary>
    Protected Shared Function ProjectParam(ByVal p As IOn3dPoint, ByVal c As IOnCurve, ByRef t As Double) As Double
      If (c.GetClosestPoint(p, t)) Then
        Return p.DistanceTo(c.PointAt(t))
      Else
        Return Double.NaN
      End If
    End Function
#End Region

  End Class

End Namespace
