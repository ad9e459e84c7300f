''' <summary>
''' Converts legacy RMA.OpenNURBS geometry interfaces into the matching RhinoCommon types, for
''' callers that either know the source type and call a typed To... method directly, or hold an
''' untyped object and pass it to Generic. Generic tests the object against each supported interface
''' in turn and hands it to the matching converter. The value-type converters build RhinoCommon
''' structures from fields, often reusing each other: ToPlane feeds boxes, circles, cones and tori,
''' and ToCircle feeds arcs and cylinders. Curves, surfaces, breps and meshes are passed to
''' Rhino.Runtime.Interop instead of being rebuilt field by field.
''' </summary>
Public Class Promote

    Public Shared Function Generic(obj As Object) As Object

        ' A null input returns Nothing, the same result as an unsupported type at the end, so a
        ' caller can't tell the two cases apart from the return value.
        If obj Is Nothing Then Return Nothing

        ' The first matching TypeOf test wins, so this order decides which converter handles an
        ' object that implements more than one of these interfaces. For example, ToArc passes an
        ' arc to ToCircle, so an arc can also satisfy the circle test, and keeping IOnArc above
        ' IOnCircle keeps its angle interval.
        If TypeOf obj Is RMA.OpenNURBS.IOnInterval Then Return ToInterval(CType(obj, RMA.OpenNURBS.IOnInterval))
        If TypeOf obj Is RMA.OpenNURBS.IOnColor Then Return ToColor(CType(obj, RMA.OpenNURBS.IOnColor))
        If TypeOf obj Is RMA.OpenNURBS.IOn3dPoint Then Return ToPoint3d(CType(obj, RMA.OpenNURBS.IOn3dPoint))
        If TypeOf obj Is RMA.OpenNURBS.IOn3fPoint Then Return ToPoint3d(CType(obj, RMA.OpenNURBS.IOn3fPoint))
        If TypeOf obj Is RMA.OpenNURBS.IOn3dVector Then Return ToVector3d(CType(obj, RMA.OpenNURBS.IOn3dVector))
        If TypeOf obj Is RMA.OpenNURBS.IOn3fVector Then Return ToVector3d(CType(obj, RMA.OpenNURBS.IOn3fVector))
        If TypeOf obj Is RMA.OpenNURBS.IOnPlane Then Return ToPlane(CType(obj, RMA.OpenNURBS.IOnPlane))
        If TypeOf obj Is RMA.OpenNURBS.IOnBoundingBox Then Return ToBoundingBox(CType(obj, RMA.OpenNURBS.IOnBoundingBox))
        If TypeOf obj Is RMA.OpenNURBS.IOnBox Then Return ToBox(CType(obj, RMA.OpenNURBS.IOnBox))
        If TypeOf obj Is RMA.OpenNURBS.IOnLine Then Return ToLine(CType(obj, RMA.OpenNURBS.IOnLine))
        If TypeOf obj Is RMA.OpenNURBS.IOnArc Then Return ToArc(CType(obj, RMA.OpenNURBS.IOnArc))
        If TypeOf obj Is RMA.OpenNURBS.IOnCircle Then Return ToCircle(CType(obj, RMA.OpenNURBS.IOnCircle))
        If TypeOf obj Is RMA.OpenNURBS.IOnEllipse Then Return ToEllipse(CType(obj, RMA.OpenNURBS.IOnEllipse))
        If TypeOf obj Is RMA.OpenNURBS.IOnPolyline Then Return ToPolyline(CType(obj, RMA.OpenNURBS.IOnPolyline))
        If TypeOf obj Is RMA.OpenNURBS.IOnCone Then Return ToCone(CType(obj, RMA.OpenNURBS.IOnCone))
        If TypeOf obj Is RMA.OpenNURBS.IOnCylinder Then Return ToCylinder(CType(obj, RMA.OpenNURBS.IOnCylinder))
        If TypeOf obj Is RMA.OpenNURBS.IOnSphere Then Return ToSphere(CType(obj, RMA.OpenNURBS.IOnSphere))
        If TypeOf obj Is RMA.OpenNURBS.IOnTorus Then Return ToTorus(CType(obj, RMA.OpenNURBS.IOnTorus))
        If TypeOf obj Is RMA.OpenNURBS.IOnPoint Then Return ToPoint(CType(obj, RMA.OpenNURBS.IOnPoint))
        If TypeOf obj Is RMA.OpenNURBS.IOnCurve Then Return ToCurve(CType(obj, RMA.OpenNURBS.IOnCurve))
        If TypeOf obj Is RMA.OpenNURBS.IOnSurface Then Return ToSurface(CType(obj, RMA.OpenNURBS.IOnSurface))
        If TypeOf obj Is RMA.OpenNURBS.IOnBrep Then Return ToBrep(CType(obj, RMA.OpenNURBS.IOnBrep))
        If TypeOf obj Is RMA.OpenNURBS.IOnMesh Then Return ToMesh(CType(obj, RMA.OpenNURBS.IOnMesh))

        ' Both point collection interfaces produce the same Point3dList, through separate
        ' overloads.
        If TypeOf obj Is RMA.OpenNURBS.IArrayOn3dPoint Then Return ToPoint3dList(CType(obj, RMA.OpenNURBS.IArrayOn3dPoint))
        If TypeOf obj Is RMA.OpenNURBS.IOn3dPointArray Then Return ToPoint3dList(CType(obj, RMA.OpenNURBS.IOn3dPointArray))

        Return Nothing
    End Function


#Region "Promote a RhinoCommonLikePrimitive to a RhinoCommon one."
    Public Shared Function ToInterval(int As RMA.OpenNURBS.IOnInterval) As Rhino.Geometry.Interval
        ' m_t(0) and m_t(1) become T0 and T1 in that order without sorting, so a decreasing
        ' interval stays decreasing.
        Return New Rhino.Geometry.Interval(int.m_t(0), int.m_t(1))
    End Function

    Public Shared Function ToColor(col As RMA.OpenNURBS.IOnColor) As Drawing.Color
        ' The alpha channel is passed first because FromArgb takes alpha, red, green, blue in that
        ' order.
        Return Drawing.Color.FromArgb(col.Alpha, col.Red, col.Green, col.Blue)
    End Function

    Public Shared Function ToPoint3d(pt As RMA.OpenNURBS.IOn3dPoint) As Rhino.Geometry.Point3d
        Return New Rhino.Geometry.Point3d(pt.x, pt.y, pt.z)
    End Function

    Public Shared Function ToPoint3d(pt As RMA.OpenNURBS.IOn3fPoint) As Rhino.Geometry.Point3d
        ' The single-precision components widen to Double without loss.
        Return New Rhino.Geometry.Point3d(pt.x, pt.y, pt.z)
    End Function

    Public Shared Function ToVector3d(vec As RMA.OpenNURBS.IOn3dVector) As Rhino.Geometry.Vector3d
        Return New Rhino.Geometry.Vector3d(vec.x, vec.y, vec.z)
    End Function

    Public Shared Function ToVector3d(vec As RMA.OpenNURBS.IOn3fVector) As Rhino.Geometry.Vector3d
        Return New Rhino.Geometry.Vector3d(vec.x, vec.y, vec.z)
    End Function

    Public Shared Function ToPlane(pl As RMA.OpenNURBS.IOnPlane) As Rhino.Geometry.Plane
        ' All four plane members are copied as given; the axes are not re-normalized or
        ' re-orthogonalized here.
        Dim plane As New Rhino.Geometry.Plane
        plane.Origin = ToPoint3d(pl.origin)
        plane.XAxis = ToVector3d(pl.xaxis)
        plane.YAxis = ToVector3d(pl.yaxis)
        plane.ZAxis = ToVector3d(pl.zaxis)
        Return plane
    End Function

    Public Shared Function ToBoundingBox(box As RMA.OpenNURBS.IOnBoundingBox) As Rhino.Geometry.BoundingBox
        ' The min and max corners are copied as they are, so an invalid source box stays invalid.
        Return New Rhino.Geometry.BoundingBox(ToPoint3d(box.m_min), ToPoint3d(box.m_max))
    End Function

    Public Shared Function ToBox(box As RMA.OpenNURBS.IOnBox) As Rhino.Geometry.Box
        Return New Rhino.Geometry.Box(ToPlane(box.plane), ToInterval(box.dx), ToInterval(box.dy), ToInterval(box.dz))
    End Function

    Public Shared Function ToLine(ln As RMA.OpenNURBS.IOnLine) As Rhino.Geometry.Line
        Return New Rhino.Geometry.Line(ToPoint3d(ln.from), ToPoint3d(ln.to))
    End Function

    Public Shared Function ToCircle(circle As RMA.OpenNURBS.IOnCircle) As Rhino.Geometry.Circle
        Return New Rhino.Geometry.Circle(ToPlane(circle.plane), circle.radius)
    End Function

    Public Shared Function ToArc(arc As RMA.OpenNURBS.IOnArc) As Rhino.Geometry.Arc
        ' The circle comes from the arc's own plane and radius, and DomainRadians supplies the
        ' swept angle interval in radians.
        Return New Rhino.Geometry.Arc(ToCircle(arc), ToInterval(arc.DomainRadians))
    End Function

    Public Shared Function ToEllipse(el As RMA.OpenNURBS.IOnEllipse) As Rhino.Geometry.Ellipse
        ' radius(0) and radius(1) are passed as the ellipse's first and second radii in that
        ' order.
        Return New Rhino.Geometry.Ellipse(ToPlane(el.plane), el.radius(0), el.radius(1))
    End Function

    Public Shared Function ToPolyline(pl As RMA.OpenNURBS.IOnPolyline) As Rhino.Geometry.Polyline
        Dim polyline As New Rhino.Geometry.Polyline
        ' Vertices are copied by index through their separate X, Y and Z accessors. A source with
        ' Count 0 gives an empty polyline.
        For i As Integer = 0 To pl.Count - 1
            polyline.Add(pl.X(i), pl.Y(i), pl.Z(i))
        Next
        Return polyline
    End Function

    Public Shared Function ToCone(cn As RMA.OpenNURBS.IOnCone) As Rhino.Geometry.Cone
        Return New Rhino.Geometry.Cone(ToPlane(cn.plane), cn.height, cn.radius)
    End Function

    Public Shared Function ToCylinder(cl As RMA.OpenNURBS.IOnCylinder) As Rhino.Geometry.Cylinder
        ' The source keeps two heights measured from the circle's plane, and this constructor
        ' takes only one. Height1 and Height2 are then set explicitly so that both ends carry
        ' over. For example, heights (-2, 5) give a cylinder running from 2 units below the
        ' circle's plane to 5 units above it.
        Dim cylinder As New Rhino.Geometry.Cylinder(ToCircle(cl.circle), cl.height(1))
        cylinder.Height1 = cl.height(0)
        cylinder.Height2 = cl.height(1)
        Return cylinder
    End Function

    Public Shared Function ToSphere(sp As RMA.OpenNURBS.IOnSphere) As Rhino.Geometry.Sphere
        Dim sphere As New Rhino.Geometry.Sphere
        ' The source plane becomes the sphere's equatorial plane, with its origin as the center.
        ' EquitorialPlane is spelled as the RhinoCommon property is.
        sphere.EquitorialPlane = ToPlane(sp.plane)
        sphere.Radius = sp.radius
        Return sphere
    End Function

    Public Shared Function ToTorus(tr As RMA.OpenNURBS.IOnTorus) As Rhino.Geometry.Torus
        Return New Rhino.Geometry.Torus(ToPlane(tr.plane), tr.major_radius, tr.minor_radius)
    End Function

    Public Shared Function ToPoint(pt As RMA.OpenNURBS.IOnPoint) As Rhino.Geometry.Point
        ' The bare coordinate is wrapped in a Point geometry object, which is a different type
        ' from a Point3d value.
        Return New Rhino.Geometry.Point(ToPoint3d(pt.point))
    End Function
#End Region

#Region "Promote a RhinoCommonLikeGeometry to a RhinoCommon one."
    Public Shared Function ToCurve(crv As RMA.OpenNURBS.IOnCurve) As Rhino.Geometry.Curve
        ' Conversion is handed to RhinoCommon's interop layer. The same pattern is used for
        ' surfaces, breps and meshes below.
        Return Rhino.Runtime.Interop.FromOnCurve(crv)
    End Function

    Public Shared Function ToSurface(srf As RMA.OpenNURBS.IOnSurface) As Rhino.Geometry.Surface
        Return Rhino.Runtime.Interop.FromOnSurface(srf)
    End Function

    Public Shared Function ToBrep(brp As RMA.OpenNURBS.IOnBrep) As Rhino.Geometry.Brep
        Return Rhino.Runtime.Interop.FromOnBrep(brp)
    End Function

    Public Shared Function ToMesh(msh As RMA.OpenNURBS.IOnMesh) As Rhino.Geometry.Mesh
        Return Rhino.Runtime.Interop.FromOnMesh(msh)
    End Function

    Public Shared Function ToPoint3dList(pts As RMA.OpenNURBS.IArrayOn3dPoint) As Rhino.Collections.Point3dList
        Dim point3dList As New Rhino.Collections.Point3dList
        ' Each element goes through ToPoint3d, so the list holds Point3d values in source order. A
        ' Count of 0 returns an empty list.
        For i As Integer = 0 To pts.Count - 1
            point3dList.Add(ToPoint3d(pts.Item(i)))
        Next
        Return point3dList
    End Function

    Public Shared Function ToPoint3dList(pts As RMA.OpenNURBS.IOn3dPointArray) As Rhino.Collections.Point3dList
        ' This overload uses the same loop as the one above, for the other point array interface.
        Dim point3dList As New Rhino.Collections.Point3dList
        For i As Integer = 0 To pts.Count - 1
            point3dList.Add(ToPoint3d(pts.Item(i)))
        Next
        Return point3dList
    End Function

#End Region

End Class
