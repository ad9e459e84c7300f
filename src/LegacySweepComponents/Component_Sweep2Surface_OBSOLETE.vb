' A Grasshopper component that builds Breps by sweeping a list of section curves along two rail
' curves through the Rhino SDK's Sweep2 routine. SolveInstance reads the inputs, wraps each rail
' in an MRhinoPolyEdge, and rejects a pair in which only one rail is closed. Each section is then
' paired with one parameter on each rail, obtained from
' Component_Sweep1Surface_OBSOLETE.CurveCPCP_Simple, so the shape curves and both rail parameter
' arrays grow in step. The filled MArgsRhinoSweep2 goes to RhUtil.RhinoSweep2, and the resulting
' OnBreps are converted back to RhinoCommon Breps with kinked faces split before output.
Imports System.Collections.Generic
Imports System.Linq
Imports Grasshopper.Kernel
Imports RMA.Rhino
Imports RMA.OpenNURBS
Imports Rhino.Geometry
Imports Grasshopper.Kernel.Types
Imports System.Drawing

'obsoleted
Namespace LegacySweepComponents
  Public Class Component_Sweep2Surface_OBSOLETE : Inherits GH_Component

#Region "Methods"

    Public Sub New()
      MyBase.New("Sweep2", "Swp2", "Create a sweep surface with two rail curves.", "Surface", "Freeform")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
      pManager.AddCurveParameter("Rail 1", "R¹", "First rail curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Rail 2", "R²", "Second rail curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Sections", "S", "Section curves", GH_ParamAccess.list)
      pManager.AddBooleanParameter("Same Height", "H", "Create a sweep with same-height properties.", GH_ParamAccess.item, False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddBrepParameter("Brep", "S", "Resulting Brep", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
      Dim ghRail1 As GH_Curve = Nothing
      Dim ghRail2 As GH_Curve = Nothing
      Dim ghSections As New List(Of GH_Curve)
      Dim bSameHeight As Boolean = False

      ' This is checked before any input is read, so an empty Sections input reports an error
      ' instead of only ending the solve.
      If Params.Input(2).VolatileDataCount = 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Insufficient sweep sections defined")
        Exit Sub
      End If

      If Not DA.GetData(0, ghRail1) Then Exit Sub
      If Not DA.GetData(1, ghRail2) Then Exit Sub
      If Not DA.GetDataList(2, ghSections) Then Exit Sub
      ' The flag is optional; if it cannot be read, the sweep runs with the same-height setting
      ' off.
      If Not DA.GetData(3, bSameHeight) Then bSameHeight = False


      If (ghSections.Count = 0) Then Exit Sub

      Dim sweepArgs As New MArgsRhinoSweep2()

      Dim sweeprail1 As New MRhinoPolyEdge()
      Dim sweeprail2 As New MRhinoPolyEdge()

      sweeprail1.Append(Rhino.Runtime.Interop.ToOnCurve(ghRail1.Value))
      sweeprail2.Append(Rhino.Runtime.Interop.ToOnCurve(ghRail2.Value))

      ' An invalid rail only raises a warning here; the sections must still be placed on it below.
      If Not sweeprail1.IsValid Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "MRhinoPolyEdge1 is invalid")
      End If
      If Not sweeprail2.IsValid Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "MRhinoPolyEdge2 is invalid")
      End If

      ' Xor is True when exactly one rail is closed, for example a circle paired with an open arc;
      ' two open rails or two closed rails pass.
      If (sweeprail1.IsClosed() Xor sweeprail2.IsClosed()) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Rail curves must either both be open or closed")
        Exit Sub
      End If

      sweepArgs.m_rail_curves(0) = sweeprail1
      sweepArgs.m_rail_curves(1) = sweeprail2
      ' Both rails have the same closedness at this point, so the first rail's value stands for
      ' the pair.
      sweepArgs.m_bClosed = sweeprail1.IsClosed()

      Dim sectionCurves As New List(Of OnCurve)()
      For Each ghSection As GH_Curve In ghSections
        ' Null entries are skipped before anything is appended, so the shape-curve list and both
        ' rail parameter arrays stay the same length and in the same order.
        If ghSection Is Nothing Then
          Continue For
        End If
        Dim section As OnCurve = Rhino.Runtime.Interop.ToOnCurve(ghSection.Value)
        sectionCurves.Add(section)

        Dim t1 As Double
        Dim t2 As Double
        Dim maxdist As Double
        Dim maxits As Integer

        ' The helper takes the section and one rail and writes a rail parameter into t2 and an
        ' iteration count into maxits. A False result abandons the whole solve rather than
        ' skipping only this section.
        If Not Component_Sweep1Surface_OBSOLETE.CurveCPCP_Simple(section, sweeprail1, t1, t2, maxdist, maxits) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "The section/rail cp param could not be found")
          Exit Sub
        End If
        ' More than 20 iterations only raises a warning; the parameter is still used.
        If maxits > 20 Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, maxits & " iterations were required to find the section/rail cp param")
        End If
        sweepArgs.m_rail_params(0).Append(t2)

        If Not Component_Sweep1Surface_OBSOLETE.CurveCPCP_Simple(section, sweeprail2, t1, t2, maxdist, maxits) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "The section/rail cp param could not be found")
          Exit Sub
        End If
        If maxits > 20 Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, maxits & " iterations were required to find the section/rail cp param")
        End If
        sweepArgs.m_rail_params(1).Append(t2)

      Next


      If (sectionCurves.Count = 0) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Insufficient section curves could be constructed")
        Exit Sub
      End If

      sweepArgs.m_shape_curves = sectionCurves.ToArray()

      ' The angle tolerance comes from the active Rhino document, so the same inputs can sweep
      ' differently in documents with other settings.
      sweepArgs.m_angle_tolerance = RhUtil.RhinoApp().ActiveDoc().AngleToleranceRadians()

      sweepArgs.m_simplify = 0
      sweepArgs.m_bSimpleSweep = False
      sweepArgs.m_bSameHeight = bSameHeight

      Dim output_breps As OnBrep() = Nothing

      If RhUtil.RhinoSweep2(sweepArgs, output_breps) Then
        ' RhinoSweep2 can report success and still leave the array as Nothing; that case is
        ' reported as a failure too.
        If output_breps Is Nothing Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Sweep2 operation failed")
        Else
          Dim gh_breps As New List(Of Brep)()
          For Each brep As OnBrep In output_breps
            Dim gh_brep As Brep = Rhino.Runtime.Interop.FromOnBrep(brep)
            ' Breps that fail to convert back are dropped without a message, so the output may
            ' hold fewer items than output_breps.
            If gh_brep Is Nothing Then Continue For
            gh_breps.Add(gh_brep)
          Next
          For Each gh_brep As Brep In gh_breps
            ' Each Brep is modified in place before the list is output.
            gh_brep.Faces.SplitKinkyFaces()
          Next
          DA.SetDataList(0, gh_breps)
        End If
      Else
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Sweep2 operation failed")
      End If
    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        ' Hidden keeps the component off the toolbar, while definitions that already contain it
        ' still load.
        Return GH_Exposure.hidden
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New System.Guid("{F2935F94-8E47-45df-919B-797044C1BACD}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As Bitmap
      Get
        Return Nothing
      End Get
    End Property

#End Region

  End Class
End Namespace
