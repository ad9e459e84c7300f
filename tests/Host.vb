Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data

''' <summary>The host's part for the tests: reopen a component with a script, feed it, solve it.</summary>
Friend Module Host
  Friend Function Reopen(Of T As {GH_Component, New})(source As String, Optional extra As String = Nothing) As T
    Return DirectCast(Reopen(GetType(T), source, extra), T)
  End Function

  ''' <summary>
  ''' Creates the component with its parameterless constructor and gives its Read a fresh chunk that
  ''' holds the script under "ScriptSource", and under "AdditionalSource" only when extra is given.
  ''' The script therefore arrives the same way as from a saved file.
  ''' </summary>
  Friend Function Reopen(kind As Type, source As String, Optional extra As String = Nothing) As GH_Component
    Dim comp = DirectCast(Activator.CreateInstance(kind), GH_Component)
    Dim chunk As New GH_IO.Serialization.GH_Chunk()
    chunk.SetString("ScriptSource", source)
    If extra IsNot Nothing Then chunk.SetString("AdditionalSource", extra)
    comp.Read(chunk)
    Return comp
  End Function

  ''' <summary>
  ''' Clears the input and puts the values at path {0}, one item per value and in order. With no
  ''' values, the input is left empty.
  ''' </summary>
  Friend Sub SetInput(comp As GH_Component, index As Integer, ParamArray values As Object())
    Dim p = comp.Params.Input(index)
    p.ClearData()
    For i = 0 To values.Length - 1
      p.AddVolatileData(New GH_Path(0), i, values(i))
    Next
  End Sub

  ''' <summary>
  ''' Each output item is unwrapped to the value a script would see. A null item stays null through
  ''' the ?. operator.
  ''' </summary>
  Friend Function Output(comp As GH_Component, index As Integer) As List(Of Object)
    Return comp.Params.Output(index).VolatileData.Select(Function(g) g?.ScriptVariable()).ToList()
  End Function

  ''' <summary>
  ''' RuntimeMessages pairs each level with its text. Only the texts of the asked level are kept, in
  ''' their order.
  ''' </summary>
  Friend Function Messages(comp As GH_Component, level As GH_RuntimeMessageLevel) As List(Of String)
    Return comp.RuntimeMessages.Where(Function(m) m.Key = level).Select(Function(m) m.Value).ToList()
  End Function
End Module
