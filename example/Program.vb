' The example: the host's part for one component, no more. It creates the component named by the
' first argument, reopens source=FILE through the component's own Read, puts NICK=VALUE on the
' inputs, solves once and prints every output's data and every runtime message.
Imports System.Globalization
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Parameters
Imports Rhino.Geometry

''' <summary>
''' Runs one component of the assembly without the host. It finds the type by its simple name,
''' applies the remaining arguments left to right, solves once through ComputeData, then prints each
''' output item and each runtime message. A source= argument hands the file text to the component's
''' own Read override. Each NICK=VALUE argument refills one input with the |-separated items of
''' VALUE, which Parse turns into typed values.
''' </summary>
Module Program
  Function Main(args As String()) As Integer
    If args.Length = 0 Then
      Dim info As New LegacyScriptComponents.ScriptLegacyComponentsInfo()
      Console.WriteLine("{0} {1} ({2}, {3}): {4}", info.Name, info.Version, info.AuthorName, info.AuthorContact, info.Description)
      Console.WriteLine("usage: Example COMPONENT [source=FILE] [NICK[:HINT][[]]=VALUE ...]")
      Return 0
    End If
    Dim type = GetType(LegacyScriptComponents.ScriptLegacyComponentsInfo).Assembly.GetTypes().FirstOrDefault(Function(t) t.Name = args(0))
    If type Is Nothing Then
      Console.Error.WriteLine("no component named " & args(0))
      Return 2
    End If
    Dim comp = DirectCast(Activator.CreateInstance(type), GH_Component)

    For Each arg In args.Skip(1)
      ' An argument without = gets an empty key through Math.Max, and the next line then takes all
      ' text after its first character as the value; "a=1" gives key "a" and value "1".
      Dim key = arg.Substring(0, Math.Max(0, arg.IndexOf("="c)))
      Dim value = arg.Substring(key.Length + 1)
      If key = "source" Then
        Dim chunk As New GH_IO.Serialization.GH_Chunk()
        chunk.SetString("ScriptSource", IO.File.ReadAllText(value))
        comp.Read(chunk)
        Continue For
      End If
      ' The suffixes come off in this order, so the hint goes before the brackets: "x:int[]=1|2"
      ' gives key x, hint int and list access.
      Dim list = key.EndsWith("[]")
      If list Then key = key.Substring(0, key.Length - 2)
      Dim hint = If(key.Contains(":"), key.Substring(key.IndexOf(":"c) + 1), Nothing)
      If hint IsNot Nothing Then key = key.Substring(0, key.IndexOf(":"c))
      Dim param = comp.Params.Input.FirstOrDefault(Function(p) p.NickName = key)
      If param Is Nothing Then
        Console.Error.WriteLine("no input named " & key)
        Return 2
      End If
      If list Then param.Access = GH_ParamAccess.list
      If hint IsNot Nothing Then
        ' A hint needs the input to be a Param_ScriptVariable, and First throws when no hint in
        ' its list has that TypeName.
        Dim variable = DirectCast(param, Param_ScriptVariable)
        variable.TypeHint = variable.Hints.First(Function(h) h.TypeName = hint)
      End If
      ' AddVolatileData writes at index VolatileDataCount, so clearing first puts each item at its
      ' position in VALUE, all on path {0}.
      param.ClearData()
      For Each item In value.Split("|"c)
        param.AddVolatileData(New GH_Path(0), param.VolatileDataCount, Parse(item))
      Next
    Next

    comp.ComputeData()
    For Each p In comp.Params.Output
      For i = 0 To p.VolatileDataCount - 1
        Console.WriteLine("{0}[{1}]: {2}", p.NickName, i, p.VolatileData(i))
      Next
    Next
    For Each m In comp.RuntimeMessages
      Console.WriteLine("{0}: {1}", m.Key, m.Value)
    Next
    Return 0
  End Function

  ''' <summary>A number, true/false, a point x,y,z, a polyline curve of points separated by spaces, or text.</summary>
  Private Function Parse(text As String) As Object
    Dim number As Double
    ' Kinds are tried in this order: "1" becomes a Double, not a point; "true" becomes a Boolean;
    ' "0,0,0 1,0,0" becomes a two-point PolylineCurve; "1,2" stays text.
    If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number
    Dim flag As Boolean
    If Boolean.TryParse(text, flag) Then Return flag
    Dim parts = text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
    ' Every space-separated part must have exactly three comma-separated fields, or the whole text
    ' is returned unchanged.
    If parts.Length = 0 OrElse parts.Any(Function(p) p.Split(","c).Length <> 3) Then Return text
    Dim points = parts.Select(AddressOf ParsePoint).ToList()
    Return If(points.Count = 1, CObj(points(0)), New PolylineCurve(points))
  End Function

  Private Function ParsePoint(text As String) As Point3d
    ' A part such as "a,b,c" passes the field count in Parse, but Double.Parse throws on it here.
    Dim c = text.Split(","c).Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray()
    Return New Point3d(c(0), c(1), c(2))
  End Function
End Module
