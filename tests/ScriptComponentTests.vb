Imports System.Text.RegularExpressions
Imports Xunit
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports LegacyScriptComponents
Imports LegacyScriptComponents.ScriptComponents

Public Class ScriptComponentTests
  <Theory>
  <InlineData(GetType(Component_LegacyCS_Script), "    Print(""x={0} y={1}"", x, y);" & vbLf & "    A = (double)x * (double)y + (app.ActiveDoc() == doc ? 0 : 1);")>
  <InlineData(GetType(Component_LegacyVB_Script), "    Print(""x={0} y={1}"", x, y)" & vbLf & "    A = x * y + If(app.ActiveDoc() Is doc, 0, 1)")>
  Public Sub ScriptRunsOnItsInputs(kind As Type, source As String)
    ' The C# and VB rows run the same script: it prints x and y and sets A to x*y, plus 1 if
    ' app.ActiveDoc() is not doc. The expected products therefore require app and doc to refer to
    ' the same document.
    Dim comp = Reopen(kind, source)
    ' x has two items and y has one. The solver pairs each x with the single y, giving 2*3=6 and
    ' 4*3=12, with one printed line per run.
    SetInput(comp, 0, 2.0, 4.0)
    SetInput(comp, 1, 3.0)
    comp.ComputeData()
    Assert.Equal(New Object() {6.0, 12.0}, Output(comp, 1))
    Assert.Equal(New Object() {"x=2 y=3", "x=4 y=3"}, Output(comp, 0))
  End Sub

  <Fact>
  Public Sub DefaultOrEmptyCodeWarnsNoCodeSupplied()
    ' Both a new component's default code and an empty script give this single warning and leave
    ' output 0 empty.
    Dim fresh As New Component_LegacyVB_Script()
    fresh.ComputeData()
    Assert.Equal({"No code supplied"}, Messages(fresh, GH_RuntimeMessageLevel.Warning))
    Dim empty = Reopen(Of Component_LegacyCS_Script)("")
    empty.ComputeData()
    Assert.Equal({"No code supplied"}, Messages(empty, GH_RuntimeMessageLevel.Warning))
    Assert.Empty(Output(empty, 0))
  End Sub

  ''' <summary>
  ''' Takes N from "(line N)" or "(line: N)". A text without it makes CInt throw on the empty group.
  ''' </summary>
  Private Shared Function ErrorLine(text As String) As Integer
    Return CInt(Regex.Match(text, "\(line:? (\d+)\)").Groups(1).Value)
  End Function

  <Theory>
  <InlineData(GetType(Component_LegacyCS_Script), "    // one", "    A = undefinedName;", "    throw new InvalidOperationException(""boom"");")>
  <InlineData(GetType(Component_LegacyVB_Script), "    '' one", "    A = undefinedName", "    Throw New InvalidOperationException(""boom"")")>
  Public Sub CompileErrorsAndExceptionsCarryTheirLine(kind As Type, filler As String, bad As String, throws As String)
    Dim lines As New List(Of Integer)
    ' The bad line is compiled alone and then after two filler lines. Its reported line must rise
    ' by exactly 2, so the numbers track the user's text.
    For Each source In {bad, filler & vbLf & filler & vbLf & bad}
      Dim compile = Reopen(kind, source)
      compile.ComputeData()
      Dim errors = Messages(compile, GH_RuntimeMessageLevel.Error)
      ' Exactly one error mentions undefinedName. It must start with "Error: " and also appear on
      ' output 0.
      Dim message = Assert.Single(errors, Function(m) m.Contains("undefinedName"))
      Assert.StartsWith("Error: ", message)
      Assert.Contains(message, Output(compile, 0))
      lines.Add(ErrorLine(message))
    Next
    Assert.Equal(lines(0) + 2, lines(1))

    ' A runtime exception on the first script line must report the same line as the compile error
    ' on the first line. This holds in the output text, prefixed "error: ", and in the error
    ' message.
    Dim run = Reopen(kind, throws)
    run.ComputeData()
    Dim out = CStr(Assert.Single(Output(run, 0)))
    Assert.StartsWith("error: boom (line: ", out)
    Assert.Equal(lines(0), ErrorLine(out))
    Assert.Contains("boom (line: " & lines(0) & ")", Messages(run, GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub TypeHintsAndListAccessGiveTheScriptItsTypes()
    ' With the OnXform hint, x arrives as an OnXform. With the int hint and list access, y arrives
    ' as a List of int, so 4.0 and 5.0 become 4 and 5, with count 2 and sum 9.
    Dim comp = Reopen(Of Component_LegacyCS_Script)("    A = x.GetType().Name + "" "" + y.GetType().Name + "" "" + y.Count + "" "" + (y[0] + y[1]);")
    Dim x = DirectCast(comp.Params.Input(0), Param_ScriptVariable)
    Dim y = DirectCast(comp.Params.Input(1), Param_ScriptVariable)
    x.TypeHint = x.Hints.OfType(Of LS_OnXFormHint)().Single()
    y.TypeHint = y.Hints.Single(Function(h) h.TypeName = "int")
    y.Access = GH_ParamAccess.list
    SetInput(comp, 0, New Rhino.Geometry.Transform())
    SetInput(comp, 1, 4.0, 5.0)
    comp.ComputeData()
    Assert.Empty(comp.RuntimeMessages)
    Assert.Equal({"OnXform List`1 2 9"}, Output(comp, 1))
  End Sub
End Class
