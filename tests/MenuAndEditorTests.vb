Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports Grasshopper.GUI.Script
Imports Grasshopper.Kernel
Imports LegacyScriptComponents.ScriptComponents

Public Class MenuAndEditorTests
  ''' <summary>
  ''' Builds a new strip on each call by letting the component append its items to it. Each lookup
  ''' therefore sees the current state, such as whether Export Source is enabled.
  ''' </summary>
  Private Shared Function Menu(comp As GH_Component) As ContextMenuStrip
    Dim strip As New ContextMenuStrip()
    comp.AppendMenuItems(strip)
    Return strip
  End Function

  ''' <summary>
  ''' Single throws unless exactly one item has this text, ellipsis character included.
  ''' </summary>
  Private Shared Function Item(strip As ContextMenuStrip, text As String) As ToolStripItem
    Return strip.Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text = text)
  End Function

  ''' <summary>
  ''' Editors are never held by reference. The tests rely on the editor that the previous action
  ''' opened being the last one in OpenForms.
  ''' </summary>
  Private Shared Function OpenEditor() As GH_ScriptEditor
    Return Application.OpenForms.OfType(Of GH_ScriptEditor)().Last()
  End Function

  ''' <summary>Runs answer on the dialog that click opens, once it is shown.</summary>
  Private Shared Sub WithDialog(click As Action, answer As Action(Of Form))
    ' click blocks inside ShowDialog until the dialog closes. The timer ticks on the UI thread
    ' within the dialog's message loop, so polling every 200 ms is how answer reaches the dialog
    ' while it is open.
    Dim timer As New Timer With {.Interval = 200}
    AddHandler timer.Tick, Sub()
                             Dim dialog = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal)
                             ' No modal form is open yet, so polling continues on the next tick.
                             If dialog Is Nothing Then Return
                             ' Stopped before answer runs, so answer is called for one dialog
                             ' only, even if it is slow.
                             timer.Stop()
                             answer(dialog)
                           End Sub
    timer.Start()
    click()
    ' Reached only after click has returned, that is, once any dialog it opened has closed.
    timer.Dispose()
  End Sub

  ''' <summary>
  ''' Depth first, each control before its children, so fields nested inside panels are found too.
  ''' </summary>
  Private Shared Function Controls(parent As Control) As IEnumerable(Of Control)
    Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controls(c)))
  End Function

  <Fact>
  Public Sub DoubleClickEditsTheSourceAndTheExtraCode()
    ' The script goes into the first editable block and the extra code into the second.
    Dim comp = Reopen(Of Component_LegacyCS_Script)("    A = 1;", "  // helpers")
    comp.ComputeData()
    ' The double-click must open the editor without blocking, since the test goes on while the
    ' editor is open.
    comp.Attributes.RespondToMouseDoubleClick(New Grasshopper.GUI.Canvas.GH_Canvas(), New Grasshopper.GUI.GH_CanvasMouseEvent())
    Dim editor = OpenEditor()
    Dim blocks = editor.GetSourceCode()
    Assert.Equal({"    A = 1;"}, blocks.GetMutableCodeBlock(0))
    Assert.Equal({"  // helpers"}, blocks.GetMutableCodeBlock(1))
    ' Only two editable blocks exist, so index 2 gives Nothing.
    Assert.Null(blocks.GetMutableCodeBlock(2))
    Dim shown = String.Join(vbLf, blocks.Blocks.SelectMany(Function(b) b.Value))
    ' The read-only blocks show the RunScript signature with inputs x and y and output A, but not
    ' the internal InvokeRunScript.
    Assert.Contains("private void RunScript(object x, object y, ref object A)", shown)
    Assert.DoesNotContain("InvokeRunScript", shown)

    editor.EditBoxes(0).Text = "    A = Twice(21);"
    editor.EditBoxes(1).Text = "  int Twice(int v) { return 2 * v; }"
    ' The extra code defines Twice, so after OK the script A = Twice(21) puts 42 on output 1 and
    ' the editor is hidden.
    editor.OkButton.PerformClick()
    Assert.False(editor.Visible)
    Assert.Equal(New Object() {42}, Output(comp, 1))
  End Sub

  <Fact>
  Public Sub EditSourceMenuRecompilesOnlyChangedText()
    Dim comp = Reopen(Of Component_LegacyVB_Script)("    A = x")
    SetInput(comp, 0, 1.0)
    Dim strip = Menu(comp)
    ' No ComputeData is called here. The test expects output 1 to hold x = 1.0 once the menu has
    ' been shown and closed.
    strip.Show(0, 0)
    strip.Close()
    Assert.Equal(New Object() {1.0}, Output(comp, 1))

    SetInput(comp, 0, 2.0)
    Item(Menu(comp), "Edit Source…").PerformClick()
    ' x is now 2.0, but the text is unchanged, so OK must leave output 1 at the old 1.0.
    OpenEditor().OkButton.PerformClick()
    Assert.Equal(New Object() {1.0}, Output(comp, 1))

    Item(Menu(comp), "Edit Source…").PerformClick()
    Dim editor = OpenEditor()
    ' Changed text is recompiled and solved with the current x of 2.0, giving 3.0.
    editor.EditBoxes(0).Text = "    A = x + 1"
    editor.OkButton.PerformClick()
    Assert.Equal(New Object() {3.0}, Output(comp, 1))
  End Sub

  <Fact>
  Public Sub ExportSourceWritesTheSourceWithoutMarkers()
    ' A new component without a script has Export Source disabled. It becomes enabled once a
    ' script has been read.
    Assert.False(Item(Menu(New Component_LegacyCS_Script()), "Export Source…").Enabled)
    Dim comp = Reopen(Of Component_LegacyCS_Script)("    A = 7;")
    Dim export = Item(Menu(comp), "Export Source…")
    Assert.True(export.Enabled)

    Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".cs")
    Dim console As New StringWriter()
    Dim previous = System.Console.Out
    ' The export reports the written path on the console. Finally restores the previous writer
    ' even if the dialog handling throws.
    System.Console.SetOut(console)
    Try
      WithDialog(AddressOf export.PerformClick,
                 Sub(dialog)
                   ' The test takes the editable drop-down combo box to be the file-name field. It
                   ' then clicks Save, ignoring any & mnemonic marker in the button text.
                   Controls(dialog).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                   Controls(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
                 End Sub)
    Finally
      System.Console.SetOut(previous)
    End Try
    Assert.Contains("C# code written to: " & path, console.ToString())
    Dim code = File.ReadAllText(path)
    Assert.Contains("    A = 7;", code)
    Assert.Contains("public class Script_Instance", code)
    ' Neither marker token may appear in the exported file.
    Assert.DoesNotContain("{5A4F9E75-052F}", code)
    Assert.DoesNotContain("{AC616A7F-4164}", code)
    File.Delete(path)
  End Sub

  <Fact>
  Public Sub ReferencedAssembliesAreImportedAndLoaded()
    ' A new temp folder gets a small library compiled on the spot, where Greetings.Greeter.Hello
    ' returns "hello". A second path in the folder names a file that is never created.
    Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
    Dim library = Path.Combine(folder, "GreetingLibrary.dll")
    Dim options As New CodeDom.Compiler.CompilerParameters() With {.OutputAssembly = library}
    Dim built = New Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(options, "namespace Greetings { public static class Greeter { public static string Hello() { return ""hello""; } } }")
    Assert.Empty(built.Errors)
    Dim missing = Path.Combine(folder, "missing.dll")

    Dim comp = Reopen(Of Component_LegacyCS_Script)("    A = Greeter.Hello();")
    WithDialog(AddressOf Item(Menu(comp), "Referenced Assemblies…").PerformClick,
               Sub(dialog)
                 ' Both paths are added while the browser is open, and then OK is set. The
                 ' existing library must import and load, while the missing one must not raise a
                 ' runtime message.
                 DirectCast(dialog, GH_AssemblyBrowser).AddAssemblies({library, missing})
                 dialog.DialogResult = DialogResult.OK
               End Sub)
    Assert.Empty(comp.RuntimeMessages)
    Assert.Equal(New Object() {"hello"}, Output(comp, 1))

    Item(Menu(comp), "Edit Source…").PerformClick()
    Dim shown = OpenEditor().GetSourceCode().Blocks.SelectMany(Function(b) b.Value).ToList()
    Assert.Contains("using Greetings;", shown)
    ' The missing file shows up only as a comment line in the generated source.
    Assert.Contains(String.Format("//Import failed for '{0}'. File not found.", missing), shown)
    OpenEditor().Close()
  End Sub
End Class
