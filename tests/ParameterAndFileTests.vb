Imports Xunit
Imports Grasshopper.GUI
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports GH_IO.Serialization
Imports LegacyScriptComponents.ScriptComponents

Public Class ParameterAndFileTests
  <Fact>
  Public Sub VariableParametersFollowTheManager()
    ' The component starts with inputs x and y and outputs out and A. The script reads a third
    ' input z and writes a second output B.
    Dim comp = Reopen(Of Component_LegacyCS_Script)("    A = x; B = (double)z * 2;")
    ' Each manager reports itself to the component on construction. The component's own rules then
    ' decide what may be added, removed or renamed.
    Dim inputs As New GH_VariableParameterManager(comp, GH_VarParamSide.Input)
    Dim outputs As New GH_VariableParameterManager(comp, GH_VarParamSide.Output)
    ' Adding at index 2 appends after x and y. The new input must be named z, be optional and
    ' offer type hints.
    Dim z = DirectCast(inputs.AddParameter(2), Param_ScriptVariable)
    Assert.Equal({"z", "z"}, {z.NickName, z.Name})
    Assert.True(z.Optional)
    Assert.NotEmpty(z.Hints)
    Assert.Equal("B", outputs.AddParameter(2).NickName)
    ' Index 0 is the fixed out parameter: adding before it gives Nothing, and removing or renaming
    ' it gives False.
    Assert.Null(outputs.AddParameter(0))
    Assert.False(outputs.RemoveParameter(0))
    Assert.False(outputs.RenameParameter(0, "log"))
    ' Renaming sets the nickname, and the test expects the name to follow it.
    Assert.True(inputs.RenameParameter(1, "v"))
    Assert.Equal("v", comp.Params.Input(1).Name)
    Assert.Equal({"out", "A", "B"}, comp.Params.Output.Select(Function(p) p.NickName))

    SetInput(comp, 0, "x value")
    SetInput(comp, 2, 21.0)
    comp.ComputeData()
    Assert.Empty(comp.RuntimeMessages)
    Assert.Equal(New Object() {"x value"}, Output(comp, 1))
    ' A passes x through unchanged, and B doubles z = 21.0 to 42.0.
    Assert.Equal(New Object() {42.0}, Output(comp, 2))

    ' Removing v at index 1 leaves x and z.
    Assert.True(inputs.RemoveParameter(1))
    Assert.Equal({"x", "z"}, comp.Params.Input.Select(Function(p) p.NickName))
  End Sub

  <Fact>
  Public Sub WriteThenReadKeepsTheScript()
    ' A saved file built by hand: a script, extra code that defines Twice, and one reference given
    ' by an existing assembly path.
    Dim chunk As New GH_Chunk()
    chunk.SetString("ScriptSource", "    A = Twice(x)")
    chunk.SetString("AdditionalSource", "  Function Twice(v As Double) As Double" & vbLf & "    Return 2 * v" & vbLf & "  End Function")
    Dim reference = GetType(Xunit.Assert).Assembly.Location
    chunk.SetInt32("ReferenceCount", 1)
    chunk.SetString("Reference", 0, reference)
    Dim saved As New Component_LegacyVB_Script()
    saved.Read(chunk)
    Dim file As New GH_Chunk()
    ' Write must store the script and the reference path under the same keys that Read takes.
    Assert.True(saved.Write(file))
    Assert.Equal("    A = Twice(x)", file.GetString("ScriptSource"))
    Assert.Equal(reference, file.GetString("Reference", 0))

    Dim reopened As New Component_LegacyVB_Script()
    reopened.Read(file)
    SetInput(reopened, 0, 4.0)
    reopened.ComputeData()
    Assert.Empty(reopened.RuntimeMessages)
    ' After the round trip, Twice doubles 4.0 to 8.0 with no runtime messages.
    Assert.Equal(New Object() {8.0}, Output(reopened, 1))

    Dim changed As New GH_Chunk()
    changed.SetString("ScriptSource", "    A = x + 1")
    ' Only ScriptSource is given. x is still 4.0 from before, so the new script gives 5.0, which
    ' shows that Read replaced the script while keeping the input data.
    reopened.Read(changed)
    reopened.ComputeData()
    Assert.Equal(New Object() {5.0}, Output(reopened, 1))
  End Sub

  <Fact>
  Public Sub OlderFilesAreReadBack()
    Dim file As New GH_Chunk()
    ' Older layout: the script under UserCode/Source, and parameter nicknames in the InputCache
    ' and OutputCache lists, each with a Count.
    file.CreateChunk("UserCode").SetString("Source", "    R = string.Concat(a, b, c);")
    Dim inputs = file.CreateChunk("InputCache")
    inputs.SetInt32("Count", 3)
    For i = 0 To 2
      ' "abc"(i) is the i-th character, so the inputs are named a, b and c.
      inputs.SetString("Param", i, "abc"(i))
    Next
    Dim outputs = file.CreateChunk("OutputCache")
    outputs.SetInt32("Count", 1)
    outputs.SetString("Param", 0, "R")
    Dim comp As New Component_LegacyCS_Script()
    Dim out0 = comp.Params.Output(0)
    comp.Read(file)
    Assert.Equal({"a", "b", "c"}, comp.Params.Input.Select(Function(p) p.NickName))
    ' Reading keeps the existing out parameter object at index 0 and adds R after it.
    Assert.Same(out0, comp.Params.Output(0))
    Assert.Equal({"out", "R"}, comp.Params.Output.Select(Function(p) p.NickName))
    SetInput(comp, 0, "1")
    SetInput(comp, 1, "2")
    SetInput(comp, 2, "3")
    comp.ComputeData()
    ' string.Concat of "1", "2" and "3" gives "123".
    Assert.Equal(New Object() {"123"}, Output(comp, 1))

    Dim empty As New Component_LegacyCS_Script()
    ' An empty chunk leaves no script, so solving warns "No code supplied".
    empty.Read(New GH_Chunk())
    empty.ComputeData()
    Assert.Equal({"No code supplied"}, Messages(empty, GH_RuntimeMessageLevel.Warning))
  End Sub
End Class
