' Stand-in for the CAD host's kernel (namespace Grasshopper.Kernel and friends): the plain part of
' the host that builds, feeds and solves a component. It is not the host; see the README.
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Namespace Grasshopper
  ''' <summary>
  ''' Provides a minimal kernel in which a component registers its parameters from its base
  ''' constructor and keeps its data as goo in flat lists on path {0}. ComputeData solves the
  ''' component: inputs are read through GH_DataAccess, and outputs are appended through SetData.
  ''' Conversions succeed only on an exact type match or on the value that a goo wraps. Type hints
  ''' convert plain values with Convert under the invariant culture. No data trees, document or
  ''' canvas stand behind this code.
  ''' </summary>
  Public NotInheritable Class Instances
    Public Shared Property DocumentEditor As Form
    Public Shared Property ActiveCanvas As GUI.Canvas.GH_Canvas
    Public Shared Property CursorServer As New GUI.GH_CursorServer
  End Class

  Public NotInheritable Class Tracing
    Public Shared Sub Assert(id As Guid, message As String)
      Console.Error.WriteLine("assert {0}: {1}", id, message)
    End Sub
  End Class
End Namespace

Namespace Grasshopper.Kernel
  Public Enum GH_LibraryLicense
    unset = 0
    free = 1
    opensource = 2
    commercial = 3
  End Enum
  Public Enum GH_Exposure
    primary
    secondary
    hidden
  End Enum
  Public Enum GH_RuntimeMessageLevel
    Remark
    Warning
    [Error]
  End Enum
  Public Enum GH_ParamAccess
    item
    list
    tree
  End Enum
  Public Enum GH_AutoSaveTrigger
    unknown
  End Enum
  Public Enum GH_Conversion
    Primary
    Secondary
    Both
  End Enum
  Public Enum GH_VarParamSide
    Input
    Output
  End Enum

  Public MustInherit Class GH_AssemblyInfo
    Public Overridable ReadOnly Property Name As String
    Public Overridable ReadOnly Property Icon As Bitmap
    Public Overridable ReadOnly Property Description As String
    Public Overridable ReadOnly Property License As GH_LibraryLicense
    Public Overridable ReadOnly Property Version As String
    Public Overridable ReadOnly Property Id As Guid
    Public Overridable ReadOnly Property AuthorName As String
    Public Overridable ReadOnly Property AuthorContact As String
  End Class

  Public Class GH_DocumentObject
    Public Shared Function Menu_AppendItem(menu As ToolStripDropDown, text As String, click As EventHandler, Optional enabled As Boolean = True) As ToolStripMenuItem
      Dim item As New ToolStripMenuItem(text, Nothing, click) With {.Enabled = enabled}
      menu.Items.Add(item)
      Return item
    End Function
    Public Shared Sub Menu_AppendSeparator(menu As ToolStripDropDown)
      menu.Items.Add(New ToolStripSeparator())
    End Sub
  End Class

  Public MustInherit Class GH_Component
    Inherits GH_DocumentObject

    Public Property Name As String
    Public Property NickName As String
    Public Property Description As String
    Public ReadOnly Property Params As New GH_ComponentParamServer
    ''' <summary>Every runtime message of the last solution, in order.</summary>
    Public ReadOnly Property RuntimeMessages As New List(Of KeyValuePair(Of GH_RuntimeMessageLevel, String))
    Protected m_attributes As Attributes.GH_ComponentAttributes

    Protected Sub New(name As String, nickname As String, description As String, category As String, subcategory As String)
      Me.Name = name
      Me.NickName = nickname
      Me.Description = description
      RegisterInputParams(New GH_InputParamManager(Me))
      RegisterOutputParams(New GH_OutputParamManager(Me))
      CreateAttributes()
    End Sub

    Protected MustOverride Sub RegisterInputParams(pManager As GH_InputParamManager)
    Protected MustOverride Sub RegisterOutputParams(pManager As GH_OutputParamManager)
    Protected MustOverride Sub SolveInstance(DA As IGH_DataAccess)
    Public MustOverride ReadOnly Property ComponentGuid As Guid

    Public Overridable ReadOnly Property Exposure As GH_Exposure
    Protected Overridable ReadOnly Property Icon As Bitmap
    Public Overridable ReadOnly Property InstanceDescription As String
    Protected Overridable Function HtmlHelp_Source() As String
      Return Nothing
    End Function
    Protected Overridable Sub AppendAdditionalComponentMenuItems(menu As ToolStripDropDown)
    End Sub
    Public Overridable Sub CreateAttributes()
      m_attributes = New Attributes.GH_ComponentAttributes(Me)
    End Sub
    Public ReadOnly Property Attributes As Attributes.GH_ComponentAttributes
      Get
        Return m_attributes
      End Get
    End Property

    ''' <summary>The host's entry that fills the component's context menu.</summary>
    Public Function AppendMenuItems(menu As ToolStripDropDown) As Boolean
      ' Only the component's own extra items are added here, whereas Grasshopper's GH_Component
      ' also adds its standard menu entries.
      AppendAdditionalComponentMenuItems(menu)
      Return True
    End Function

    ''' <summary>
    ''' In this stub the base Write and Read store and restore nothing, unlike Grasshopper, whose
    ''' base also saves the component's names and parameters; only the items an override handles
    ''' itself survive a round trip.
    ''' </summary>
    Public Overridable Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
      Return True
    End Function
    Public Overridable Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
      Return True
    End Function

    Public Sub AddRuntimeMessage(level As GH_RuntimeMessageLevel, text As String)
      RuntimeMessages.Add(New KeyValuePair(Of GH_RuntimeMessageLevel, String)(level, text))
    End Sub
    ''' <summary>
    ''' Both tolerances are fixed values in this stub, whereas Grasshopper takes them from the
    ''' active Rhino document.
    ''' </summary>
    Public Function DocumentTolerance() As Double
      Return 0.01
    End Function
    Public Function DocumentAngleTolerance() As Double
      Return Math.PI / 180.0
    End Function
    ''' <summary>
    ''' Empty body: no autosave happens here.
    ''' </summary>
    Public Sub TriggerAutoSave(Optional trigger As GH_AutoSaveTrigger = GH_AutoSaveTrigger.unknown)
    End Sub

    Public Sub ExpireSolution(recompute As Boolean)
      ' With recompute set to True, this stub solves at once, whereas Grasshopper schedules a new
      ' solution of the document.
      If recompute Then
        ComputeData()
        Return
      End If
      For Each p In Params.Output
        p.ClearData()
      Next
      RuntimeMessages.Clear()
    End Sub

    ''' <summary>
    ''' The solution: item inputs are matched by longest list (the last item repeats), list inputs
    ''' are handed on whole, and SolveInstance runs once per iteration.
    ''' </summary>
    Public Sub ComputeData()
      ' Unlike Grasshopper, which skips the solve and warns when a required input collects no
      ' data, the count here starts at one, so SolveInstance runs once even when every input is
      ' empty. Optional is not consulted, and tree access is handled like list access.
      ExpireSolution(False)
      Dim count = 1
      For Each p In Params.Input
        If p.VolatileDataCount = 0 Then p.CollectDefaults()
        If p.Access = GH_ParamAccess.item Then count = Math.Max(count, p.VolatileDataCount)
      Next
      For i = 0 To count - 1
        SolveInstance(New GH_DataAccess(Me, i))
      Next
    End Sub

    Public Class GH_InputParamManager
      Protected ReadOnly m_owner As GH_Component
      Friend Sub New(owner As GH_Component)
        m_owner = owner
      End Sub
      Protected Overridable ReadOnly Property List As List(Of IGH_Param)
        Get
          Return m_owner.Params.Input
        End Get
      End Property
      Public Function Param(index As Integer) As IGH_Param
        Return List(index)
      End Function
      Public Function AddParameter(p As IGH_Param) As Integer
        List.Add(p)
        Return List.Count - 1
      End Function
      Private Function Add(p As GH_Param, name As String, nick As String, desc As String, access As GH_ParamAccess, defaults As Object()) As Integer
        p.Name = name
        p.NickName = nick
        p.Description = desc
        p.Access = access
        p.Defaults.AddRange(defaults)
        Return AddParameter(p)
      End Function
      ''' <summary>
      ''' Every input added here except integers becomes a Param_GenericObject, so nothing is cast
      ''' to curve, brep, text, number or boolean, unlike the typed parameters Grasshopper creates.
      ''' </summary>
      Public Function AddCurveParameter(name As String, nick As String, desc As String, access As GH_ParamAccess) As Integer
        Return Add(New Param_GenericObject, name, nick, desc, access, {})
      End Function
      Public Function AddBrepParameter(name As String, nick As String, desc As String, access As GH_ParamAccess) As Integer
        Return Add(New Param_GenericObject, name, nick, desc, access, {})
      End Function
      Public Function AddTextParameter(name As String, nick As String, desc As String, access As GH_ParamAccess) As Integer
        Return Add(New Param_GenericObject, name, nick, desc, access, {})
      End Function
      Public Function AddNumberParameter(name As String, nick As String, desc As String, access As GH_ParamAccess, value As Double) As Integer
        Return Add(New Param_GenericObject, name, nick, desc, access, {value})
      End Function
      Public Function AddIntegerParameter(name As String, nick As String, desc As String, access As GH_ParamAccess, value As Integer) As Integer
        Return Add(New Param_Integer, name, nick, desc, access, {value})
      End Function
      Public Function AddBooleanParameter(name As String, nick As String, desc As String, access As GH_ParamAccess, value As Boolean) As Integer
        Return Add(New Param_GenericObject, name, nick, desc, access, {value})
      End Function
    End Class

    Public Class GH_OutputParamManager
      Inherits GH_InputParamManager
      Friend Sub New(owner As GH_Component)
        MyBase.New(owner)
      End Sub
      Protected Overrides ReadOnly Property List As List(Of IGH_Param)
        Get
          Return m_owner.Params.Output
        End Get
      End Property
    End Class
  End Class

  Public Class GH_ComponentParamServer
    Public ReadOnly Property Input As New List(Of IGH_Param)
    Public ReadOnly Property Output As New List(Of IGH_Param)
    Public Function RegisterInputParam(p As IGH_Param) As Boolean
      Input.Add(p)
      Return True
    End Function
    Public Function RegisterOutputParam(p As IGH_Param) As Boolean
      Output.Add(p)
      Return True
    End Function
    Public Sub OnParametersChanged()
    End Sub
  End Class

  Public Interface IGH_DataAccess
    ReadOnly Property Iteration As Integer
    Function GetData(Of T)(index As Integer, ByRef destination As T) As Boolean
    Function GetDataList(Of T)(index As Integer, list As List(Of T)) As Boolean
    Function SetData(index As Integer, data As Object) As Boolean
    Function SetDataList(index As Integer, data As IEnumerable) As Boolean
    Sub DisableGapLogic(index As Integer)
  End Interface

  Friend Class GH_DataAccess
    Implements IGH_DataAccess
    Private ReadOnly m_owner As GH_Component
    Public ReadOnly Property Iteration As Integer Implements IGH_DataAccess.Iteration

    Public Sub New(owner As GH_Component, iteration As Integer)
      m_owner = owner
      Me.Iteration = iteration
    End Sub

    Private Shared Function Extract(Of T)(goo As IGH_Goo, ByRef destination As T) As Boolean
      If TypeOf goo Is T Then
        destination = CType(CObj(goo), T)
        Return True
      End If
      Dim value = goo.ScriptVariable()
      If TypeOf value Is T Then
        destination = CType(value, T)
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' Only an exact type or the value a goo wraps can match. Grasshopper would also convert, for
    ''' example turning an integer item into a Double, but here that call returns False.
    ''' </summary>
    Public Function GetData(Of T)(index As Integer, ByRef destination As T) As Boolean Implements IGH_DataAccess.GetData
      Dim data = m_owner.Params.Input(index).VolatileData
      If data.Count = 0 Then Return False
      Dim goo = data(Math.Min(Iteration, data.Count - 1))
      Return goo IsNot Nothing AndAlso Extract(goo, destination)
    End Function

    Public Function GetDataList(Of T)(index As Integer, list As List(Of T)) As Boolean Implements IGH_DataAccess.GetDataList
      Dim data = m_owner.Params.Input(index).VolatileData
      For Each goo In data
        Dim item As T = Nothing
        If goo IsNot Nothing Then Extract(goo, item)
        list.Add(item)
      Next
      Return data.Count > 0
    End Function

    Public Function SetData(index As Integer, data As Object) As Boolean Implements IGH_DataAccess.SetData
      Dim p = m_owner.Params.Output(index)
      p.AddVolatileData(New GH_Path(0), p.VolatileDataCount, data)
      Return True
    End Function

    Public Function SetDataList(index As Integer, data As IEnumerable) As Boolean Implements IGH_DataAccess.SetDataList
      For Each item In data
        SetData(index, item)
      Next
      Return True
    End Function

    Public Sub DisableGapLogic(index As Integer) Implements IGH_DataAccess.DisableGapLogic
    End Sub
  End Class

  Public Interface IGH_Param
    Property Name As String
    Property NickName As String
    Property Description As String
    Property Access As GH_ParamAccess
    Property [Optional] As Boolean
    ReadOnly Property VolatileData As List(Of IGH_Goo)
    ReadOnly Property VolatileDataCount As Integer
    Sub ClearData()
    Sub AddVolatileData(path As GH_Path, index As Integer, data As Object)
    Sub CollectDefaults()
  End Interface

  Public Interface IGH_ScriptInstance
    Sub InvokeRunScript(owner As GH_Component, rhinoDocument As Object, iteration As Integer, inputs As List(Of Object), DA As IGH_DataAccess)
  End Interface

  Public Interface IGH_VarParamComponent
    ReadOnly Property IsInputVariable As Boolean
    ReadOnly Property IsOutputVariable As Boolean
    Function IsVariableParam(e As GH_VarParamEventArgs) As Boolean
    Function ConstructVariable(e As GH_VarParamEventArgs) As IGH_Param
    Sub ManagerConstructed(side As GH_VarParamSide, manager As GUI.GH_VariableParameterManager)
    Sub ParametersModified(side As GH_VarParamSide)
  End Interface

  Public Class GH_VarParamEventArgs
    Inherits EventArgs
    Public ReadOnly Property Side As GH_VarParamSide
    Public ReadOnly Property Index As Integer
    Public Sub New(side As GH_VarParamSide, index As Integer)
      Me.Side = side
      Me.Index = index
    End Sub
  End Class

  ''' <summary>Makes names from a pool of characters: x, y, ..., then xx, xy, ... up to StackDepth characters.</summary>
  Public Class GH_StringPattern
    Private m_pool As String = "abcdefghijklmnopqrstuvwxyz"
    Public Property StackDepth As Integer = 1
    Public Sub SetCharPool(pool As String)
      m_pool = pool
    End Sub
    Public Function FirstUnused(taken As ICollection(Of String)) As String
      Dim i = 0
      Do
        Dim name = String.Empty
        Dim k = i
        Do
          name = m_pool(k Mod m_pool.Length) & name
          k = k \ m_pool.Length - 1
        Loop While k >= 0
        If name.Length > StackDepth Then Return Nothing
        If Not taken.Contains(name) Then Return name
        i += 1
      Loop
    End Function
  End Class

  Public NotInheritable Class GH_ScriptComponentUtilities
    Public Shared Function FindAllNameSpaces(assembly As Reflection.Assembly) As List(Of String)
      Return assembly.GetExportedTypes().Select(Function(t) t.Namespace).Where(Function(n) Not String.IsNullOrEmpty(n)).Distinct().OrderBy(Function(n) n).ToList()
    End Function
  End Class

  Public NotInheritable Class GH_Convert
    ''' <summary>
    ''' The conversion argument is ignored and nothing is converted: only a value of type T, bare or
    ''' inside goo, succeeds, unlike Grasshopper's GH_Convert, which also casts related types.
    ''' </summary>
    Private Shared Function Convert(Of T)(data As Object, ByRef target As T) As Boolean
      If TypeOf data Is IGH_Goo Then data = DirectCast(data, IGH_Goo).ScriptVariable()
      If TypeOf data Is T Then
        target = CType(data, T)
        Return True
      End If
      Return False
    End Function
    Public Shared Function ToPoint3d(data As Object, ByRef target As Rhino.Geometry.Point3d, conversion As GH_Conversion) As Boolean
      Return Convert(data, target)
    End Function
    Public Shared Function ToVector3d(data As Object, ByRef target As Rhino.Geometry.Vector3d, conversion As GH_Conversion) As Boolean
      Return Convert(data, target)
    End Function
    Public Shared Function ToPlane(data As Object, ByRef target As Rhino.Geometry.Plane, conversion As GH_Conversion) As Boolean
      Return Convert(data, target)
    End Function
    Public Shared Function ToInterval(data As Object, ByRef target As Rhino.Geometry.Interval, conversion As GH_Conversion) As Boolean
      Return Convert(data, target)
    End Function
    Public Shared Function ToLine(data As Object, ByRef target As Rhino.Geometry.Line, conversion As GH_Conversion) As Boolean
      Return Convert(data, target)
    End Function
    Public Shared Function ToCircle(data As Object, ByRef target As Rhino.Geometry.Circle, conversion As GH_Conversion) As Boolean
      Return Convert(data, target)
    End Function
    Public Shared Function ToArc(data As Object, ByRef target As Rhino.Geometry.Arc, conversion As GH_Conversion) As Boolean
      Return Convert(data, target)
    End Function
    Public Shared Function ToCurve(data As Object, ByRef target As Rhino.Geometry.Curve, conversion As GH_Conversion) As Boolean
      Return Convert(data, target)
    End Function
    Public Shared Function ToSurface(data As Object, ByRef target As Rhino.Geometry.Surface, conversion As GH_Conversion) As Boolean
      Return Convert(data, target)
    End Function
    Public Shared Function ToBrep(data As Object, ByRef target As Rhino.Geometry.Brep, conversion As GH_Conversion) As Boolean
      Return Convert(data, target)
    End Function
    Public Shared Function ToMesh(data As Object, ByRef target As Rhino.Geometry.Mesh, conversion As GH_Conversion) As Boolean
      Return Convert(data, target)
    End Function
  End Class
End Namespace

Namespace Grasshopper.Kernel.Data
  Public Class GH_Path
    Public ReadOnly Property Indices As Integer()
    Public Sub New(ParamArray indices As Integer())
      Me.Indices = indices
    End Sub
  End Class
End Namespace

Namespace Grasshopper.Kernel.Attributes
  Public Class GH_ComponentAttributes
    Public ReadOnly Property Owner As GH_Component
    Public Sub New(owner As GH_Component)
      Me.Owner = owner
    End Sub
    Public Overridable Function RespondToMouseDoubleClick(sender As GUI.Canvas.GH_Canvas, e As GUI.GH_CanvasMouseEvent) As GUI.Canvas.GH_ObjectResponse
      Return GUI.Canvas.GH_ObjectResponse.Ignore
    End Function
  End Class
End Namespace

Namespace Grasshopper.Kernel.Types
  Public Interface IGH_Goo
    ReadOnly Property IsValid As Boolean
    Function ScriptVariable() As Object
  End Interface

  Public Class GH_Goo(Of T)
    Implements IGH_Goo
    Public Property Value As T
    Public Sub New(value As T)
      Me.Value = value
    End Sub
    Public Overridable ReadOnly Property IsValid As Boolean Implements IGH_Goo.IsValid
      Get
        Return Value IsNot Nothing
      End Get
    End Property
    Public Function ScriptVariable() As Object Implements IGH_Goo.ScriptVariable
      Return Value
    End Function
    Public Overrides Function ToString() As String
      Return If(Value Is Nothing, "<null>", String.Format(Globalization.CultureInfo.InvariantCulture, "{0}", Value))
    End Function
  End Class

  Public Class GH_Curve
    Inherits GH_Goo(Of Rhino.Geometry.Curve)
    Public Sub New(value As Rhino.Geometry.Curve)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return Value IsNot Nothing AndAlso Value.IsValid
      End Get
    End Property
  End Class
  Public Class GH_Number
    Inherits GH_Goo(Of Double)
    Public Sub New(value As Double)
      MyBase.New(value)
    End Sub
  End Class
  Public Class GH_Integer
    Inherits GH_Goo(Of Integer)
    Public Sub New(value As Integer)
      MyBase.New(value)
    End Sub
  End Class
  Public Class GH_Boolean
    Inherits GH_Goo(Of Boolean)
    Public Sub New(value As Boolean)
      MyBase.New(value)
    End Sub
  End Class
  Public Class GH_ObjectWrapper
    Inherits GH_Goo(Of Object)
    Public Sub New(value As Object)
      MyBase.New(value)
    End Sub
  End Class
End Namespace

Namespace Grasshopper.Kernel.Parameters
  Public Interface IGH_TypeHint
    ReadOnly Property TypeName As String
    ReadOnly Property HintID As Guid
    Function Cast(data As Object, ByRef target As Object) As Boolean
  End Interface

  Public MustInherit Class GH_Param
    Implements IGH_Param
    Public Property Name As String Implements IGH_Param.Name
    Public Property NickName As String Implements IGH_Param.NickName
    Public Property Description As String Implements IGH_Param.Description
    Public Property Access As GH_ParamAccess Implements IGH_Param.Access
    Public Property [Optional] As Boolean Implements IGH_Param.Optional
    Public ReadOnly Property VolatileData As New List(Of IGH_Goo) Implements IGH_Param.VolatileData
    ''' <summary>The values used when the input gets no data.</summary>
    Public ReadOnly Property Defaults As New List(Of Object)

    Public ReadOnly Property VolatileDataCount As Integer Implements IGH_Param.VolatileDataCount
      Get
        Return VolatileData.Count
      End Get
    End Property
    Public Sub ClearData() Implements IGH_Param.ClearData
      VolatileData.Clear()
    End Sub
    Public Sub CollectDefaults() Implements IGH_Param.CollectDefaults
      For Each value In Defaults
        AddVolatileData(New GH_Path(0), VolatileDataCount, value)
      Next
    End Sub
    Public Sub AddVolatileData(path As GH_Path, index As Integer, data As Object) Implements IGH_Param.AddVolatileData
      While VolatileData.Count <= index
        VolatileData.Add(Nothing)
      End While
      VolatileData(index) = ToGoo(data)
    End Sub
    Protected Overridable Function ToGoo(data As Object) As IGH_Goo
      If data Is Nothing OrElse TypeOf data Is IGH_Goo Then Return DirectCast(data, IGH_Goo)
      If TypeOf data Is Rhino.Geometry.Curve Then Return New GH_Curve(DirectCast(data, Rhino.Geometry.Curve))
      If TypeOf data Is Double Then Return New GH_Number(CDbl(data))
      If TypeOf data Is Integer Then Return New GH_Integer(CInt(data))
      If TypeOf data Is Boolean Then Return New GH_Boolean(CBool(data))
      Return New GH_ObjectWrapper(data)
    End Function
  End Class

  Public Class Param_GenericObject
    Inherits GH_Param
  End Class

  Public Class Param_Integer
    Inherits GH_Param
    Public ReadOnly Property NamedValues As New Dictionary(Of String, Integer)
    Public Sub AddNamedValue(name As String, value As Integer)
      NamedValues(name) = value
    End Sub
    Protected Overrides Function ToGoo(data As Object) As IGH_Goo
      If TypeOf data Is Double OrElse TypeOf data Is Integer Then Return New GH_Integer(CInt(data))
      Return MyBase.ToGoo(data)
    End Function
  End Class

  Public Class Param_ScriptVariable
    Inherits GH_Param
    Public Property TypeHint As IGH_TypeHint
    Public Property Hints As List(Of IGH_TypeHint)
    Public Property ShowHints As Boolean
  End Class
End Namespace

Namespace Grasshopper.Kernel.Parameters.Hints
  ''' <summary>A hint that converts plain values for one script language.</summary>
  Public MustInherit Class GH_ValueHint
    Implements IGH_TypeHint
    Protected Shared ReadOnly Invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    Private ReadOnly m_name As String
    Private ReadOnly m_id As Guid
    Private ReadOnly m_convert As Func(Of Object, Object)
    Protected Sub New(name As String, id As String, convert As Func(Of Object, Object))
      m_name = name
      m_id = New Guid(id)
      m_convert = convert
    End Sub
    Public ReadOnly Property TypeName As String Implements IGH_TypeHint.TypeName
      Get
        Return m_name
      End Get
    End Property
    Public ReadOnly Property HintID As Guid Implements IGH_TypeHint.HintID
      Get
        Return m_id
      End Get
    End Property
    Public Function Cast(data As Object, ByRef target As Object) As Boolean Implements IGH_TypeHint.Cast
      If data Is Nothing Then Return False
      Try
        target = m_convert(data)
        Return target IsNot Nothing
      Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
        Return False
      End Try
    End Function
  End Class
  Public Class GH_HintSeparator
    Inherits GH_ValueHint
    Public Sub New()
      MyBase.New(String.Empty, "{7a4c2d1e-0000-4b00-9000-000000000001}", Function(d) Nothing)
    End Sub
  End Class
  Public Class GH_BooleanHint_VB
    Inherits GH_ValueHint
    Public Sub New()
      MyBase.New("Boolean", "{7a4c2d1e-0000-4b00-9000-000000000002}", Function(d) Convert.ToBoolean(d, Invariant))
    End Sub
  End Class
  Public Class GH_BooleanHint_CS
    Inherits GH_ValueHint
    Public Sub New()
      MyBase.New("bool", "{7a4c2d1e-0000-4b00-9000-000000000003}", Function(d) Convert.ToBoolean(d, Invariant))
    End Sub
  End Class
  Public Class GH_IntegerHint_VB
    Inherits GH_ValueHint
    Public Sub New()
      MyBase.New("Integer", "{7a4c2d1e-0000-4b00-9000-000000000004}", Function(d) Convert.ToInt32(d, Invariant))
    End Sub
  End Class
  Public Class GH_IntegerHint_CS
    Inherits GH_ValueHint
    Public Sub New()
      MyBase.New("int", "{7a4c2d1e-0000-4b00-9000-000000000005}", Function(d) Convert.ToInt32(d, Invariant))
    End Sub
  End Class
  Public Class GH_DoubleHint_VB
    Inherits GH_ValueHint
    Public Sub New()
      MyBase.New("Double", "{7a4c2d1e-0000-4b00-9000-000000000006}", Function(d) Convert.ToDouble(d, Invariant))
    End Sub
  End Class
  Public Class GH_DoubleHint_CS
    Inherits GH_ValueHint
    Public Sub New()
      MyBase.New("double", "{7a4c2d1e-0000-4b00-9000-000000000007}", Function(d) Convert.ToDouble(d, Invariant))
    End Sub
  End Class
  Public Class GH_StringHint_VB
    Inherits GH_ValueHint
    Public Sub New()
      MyBase.New("String", "{7a4c2d1e-0000-4b00-9000-000000000008}", Function(d) Convert.ToString(d, Invariant))
    End Sub
  End Class
  Public Class GH_StringHint_CS
    Inherits GH_ValueHint
    Public Sub New()
      MyBase.New("string", "{7a4c2d1e-0000-4b00-9000-000000000009}", Function(d) Convert.ToString(d, Invariant))
    End Sub
  End Class
  Public Class GH_DateTimeHint
    Inherits GH_ValueHint
    Public Sub New()
      MyBase.New("DateTime", "{7a4c2d1e-0000-4b00-9000-00000000000a}", Function(d) Convert.ToDateTime(d, Invariant))
    End Sub
  End Class
  Public Class GH_ColorHint
    Inherits GH_ValueHint
    Public Sub New()
      MyBase.New("Color", "{7a4c2d1e-0000-4b00-9000-00000000000b}", Function(d) If(TypeOf d Is Color, d, Color.FromName(Convert.ToString(d, Invariant))))
    End Sub
  End Class
End Namespace
