' Builds and compiles a legacy C# script component. The user's code and the component's current
' input and output parameters are spliced into a C# template resource, which is then compiled in
' memory with the CodeDom C# provider. CreateSource calls a set of CodeBlock_ helpers; each reads
' Me.Params and returns one text fragment that replaces a marker token in the template. Inputs map
' by index to typed arguments, while outputs from index 1 onward become ref object arguments and
' locals, so output 0 never appears in the generated code. The remaining members supply the base
' class with type hints, the help page, the icon, the component identity and the export dialog
' strings.
Option Explicit On
Option Strict On

Imports System.Text

Imports GHA = Grasshopper.GUI.Script
Imports GOO = Grasshopper.Kernel.Types
Imports GH_HTML = Grasshopper.GUI.HTML

Namespace ScriptComponents

  ''' <summary>
  ''' Represents a look-alike of the C# scriptable method that existed in the Rhino 5 WIP
  ''' </summary>
  Partial Public Class Component_LegacyCS_Script
    Inherits Component_LegacySDK_GenericScript

    ''' <summary>
    ''' Passes the display name, nickname and description to the generic script base.
    ''' </summary>
    Public Sub New()
      MyBase.New("DotNET C# Script (LEGACY)", "C#", "A C#.NET scriptable component")
    End Sub

    ''' <summary>
    ''' Type hints offered for input parameters, grouped by separators: C# primitive and system
    ''' types first, then value-like geometry types, then line, circle, arc, curve, surface, brep
    ''' and mesh types. A new list is built on each read, so changes a caller makes to it are not
    ''' seen by later reads.
    ''' </summary>
    Protected Overrides ReadOnly Property AvailableTypeHints() As System.Collections.Generic.List(Of Grasshopper.Kernel.Parameters.IGH_TypeHint)
      Get
        Dim list As New List(Of Grasshopper.Kernel.Parameters.IGH_TypeHint)
        list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_HintSeparator)
        list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_BooleanHint_CS)
        list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_IntegerHint_CS)
        list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_DoubleHint_CS)
        list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_StringHint_CS)
        list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_DateTimeHint)
        list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_ColorHint)

        list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_HintSeparator)
        list.Add(New LS_On3dPointHint)
        list.Add(New LS_On3dVectorHint)
        list.Add(New LS_OnPlaneHint)
        list.Add(New LS_OnIntervalHint)
        list.Add(New LS_OnXFormHint)

        list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_HintSeparator)
        list.Add(New LS_OnLineHint)
        list.Add(New LS_OnCircleHint)
        list.Add(New LS_OnArcHint)
        list.Add(New LS_OnCurveHint)
        list.Add(New LS_OnSurfaceHint)
        list.Add(New LS_OnBrepHint)
        list.Add(New LS_OnMeshHint)
        Return list
      End Get
    End Property

    ''' <summary>
    ''' Compiles the full generated source as one compilation unit with the settings from
    ''' CompilerParams. Compile errors come back in the returned CompilerResults rather than as
    ''' exceptions.
    ''' </summary>
    Protected Overrides Function CompileSource(ByVal source As String) As System.CodeDom.Compiler.CompilerResults
      Dim cs = New Microsoft.CSharp.CSharpCodeProvider()
      Return cs.CompileAssemblyFromSource(CompilerParams(), New String() {source})
    End Function

    ''' <summary>
    ''' Produces the complete C# text by replacing each marker token in the template resource with a
    ''' generated block. Replace substitutes every occurrence, so a marker used several times in the
    ''' template receives the same block each time. The user's m_source and m_extra are inserted
    ''' verbatim, without escaping.
    ''' </summary>
    Protected Overrides Function CreateSource(ByVal script As Script_UserData) As String

      If script Is Nothing Then
        Throw New ArgumentNullException("script")
      End If

      Dim source = My.Resources.CS_Script_Template
      source = source.Replace("{F1E9C364-7C5C}", CodeBlock_Imports(script))
      ' The current year is inserted as plain text, so the generated source changes from one year
      ' to the next.
      source = source.Replace("{D02A6304-4F0B}", System.DateTime.Now.Year.ToString)
      source = source.Replace("{C5D44693-359B}", CodeBlock_Parameters())
      ' Order matters: user text is inserted before the later parameter markers are replaced, so
      ' any of those marker tokens appearing inside user code is substituted as well.
      source = source.Replace("{661C96CD-DE31}", script.m_source)
      source = source.Replace("{5EFBB44A-673A}", script.m_extra)
      source = source.Replace("{9DA6A9FD-EDED}", CodeBlock_InputParameterAssignment())
      source = source.Replace("{64702E61-FE2B}", CodeBlock_OutputParameterDeclarations())
      source = source.Replace("{1A0040B5-9A3F}", CodeBlock_ParameterSignature())
      source = source.Replace("{04BE4B3A-3ED4}", CodeBlock_ParameterAssignment())

      Return source
    End Function


    ''' <summary>
    ''' Turns each referenced assembly path into C# using directives, one per namespace found by
    ''' loading the assembly. Failures never stop the loop. A missing file, an assembly with no
    ''' namespaces, or any exception while loading each produces a // comment line instead, so the
    ''' compiler still receives valid text.
    ''' </summary>
    Private Function CodeBlock_Imports(ByVal script As Script_UserData) As String

      If script Is Nothing Then
        Throw New ArgumentNullException("script")
      End If

      ' A null reference list and an empty reference list both yield an empty block.
      If script.m_ref_assemblies Is Nothing Then
        Return String.Empty
      End If

      If script.m_ref_assemblies.Count = 0 Then
        Return String.Empty
      End If

      Dim rc = New StringBuilder
      For Each assm In script.m_ref_assemblies

        If IO.File.Exists(assm) = False Then
          rc.AppendLine(String.Format("//Import failed for '{0}'. File not found.", assm))
          Continue For
        End If

        Try
          ' Loads the assembly into the running process so that its namespaces can be enumerated.
          Dim r = System.Reflection.Assembly.LoadFrom(assm)
          Dim namespaces = Grasshopper.Kernel.GH_ScriptComponentUtilities.FindAllNameSpaces(r)
          If namespaces Is Nothing OrElse namespaces.Count = 0 Then
            rc.AppendLine(String.Format("//No namespaces could be found for '{0}'", assm))
            Continue For
          End If

          For Each space In namespaces
            rc.AppendLine(String.Format("using {0};", space))
          Next

        Catch ex As Exception
          ' The exception message is kept in the generated comment, so the reason for the failure
          ' is visible in exported source.
          rc.AppendLine(String.Format("//Import failed for '{0}': {1}", assm, ex.Message))
          Continue For
        End Try

      Next
      Return rc.ToString()
    End Function

    ''' <summary>
    ''' Joins the input and output argument text into one comma-separated list, adding the comma
    ''' only when both sides are non-empty. For example, 'double x' and 'ref object A' give 'double
    ''' x, ref object A', while an empty input side returns just 'ref object A'.
    ''' </summary>
    Private Function CodeBlock_Parameters() As String

      Dim ins = CodeBlock_InputParameters()
      Dim outs = CodeBlock_OutputParameters()

      If String.IsNullOrEmpty(ins) AndAlso String.IsNullOrEmpty(outs) Then
        Return String.Empty
      End If

      If String.IsNullOrEmpty(ins) Then
        Return outs
      End If

      If String.IsNullOrEmpty(outs) Then
        Return ins
      End If
      Return ins & ", " & outs

    End Function
    ''' <summary>
    ''' Builds the typed argument list for the inputs. Every input must be a Param_ScriptVariable,
    ''' because DirectCast throws otherwise.
    ''' </summary>
    Private Function CodeBlock_InputParameters() As String

      Dim list = New List(Of String)
      Dim rc = String.Empty

      If Me.Params.Input.Count = 0 Then
        Return rc
      End If

      For ii = 0 To Me.Params.Input.Count - 1
        Dim v = DirectCast(Me.Params.Input(ii), Grasshopper.Kernel.Parameters.Param_ScriptVariable)

        ' Falls back to object when there is no hint, or when the hint reports a null or empty
        ' type name.
        Dim typeName = "object"
        If v.TypeHint IsNot Nothing Then
          typeName = v.TypeHint.TypeName
        End If
        If String.IsNullOrEmpty(typeName) Then
          typeName = "object"
        End If

        Dim segment As String
        ' With nickname x and type name T, list access yields 'List<T> x'. Any other access, tree
        ' access included, yields 'T x'.
        If v.Access = Grasshopper.Kernel.GH_ParamAccess.list Then
          segment = String.Format("List<{1}> {0}", v.NickName, typeName)
        Else
          segment = String.Format("{1} {0}", v.NickName, typeName)
        End If
        list.Add(segment)
      Next

      If list.Count = 0 Then
        rc = list.Item(0)
      Else
        rc = String.Join(", ", list.ToArray)
      End If
      Return rc
    End Function
    ''' <summary>
    ''' Builds one 'ref object name' argument per output from index 1 onward. With exactly one
    ''' output, it returns an empty string.
    ''' </summary>
    Private Function CodeBlock_OutputParameters() As String

      Dim list As New List(Of String)
      Dim rc = String.Empty

      If Me.Params.Output.Count = 1 Then
        Return rc
      End If

      For ii = 1 To Me.Params.Output.Count - 1
        Dim p = Me.Params.Output(ii)
        list.Add(String.Format("ref object {0}", p.NickName))
      Next

      If list.Count = 0 Then
        rc = list.Item(0)
      Else
        rc = String.Join(", ", list.ToArray)
      End If

      Return rc
    End Function

    ''' <summary>
    ''' Emits one block per input from the list or item template resource, substituting the
    ''' nickname, the type name and the input index. Unlike the argument list, an empty type name is
    ''' not replaced by object here. Any access other than list or item raises a trace assertion and
    ''' discards the whole result, returning an empty string even if earlier inputs succeeded.
    ''' </summary>
    Private Function CodeBlock_InputParameterAssignment() As String
      Dim rc = New StringBuilder
      For ii = 0 To Me.Params.Input.Count - 1
        Dim name = Me.Params.Input(ii).NickName
        Dim typeHint = DirectCast(Me.Params.Input(ii), Grasshopper.Kernel.Parameters.Param_ScriptVariable).TypeHint

        Dim typeName = "object"
        If typeHint IsNot Nothing Then
          typeName = typeHint.TypeName
        End If

        Dim t = String.Empty
        If Me.Params.Input(ii).Access = Grasshopper.Kernel.GH_ParamAccess.list Then
          t = My.Resources.CS_InputParamList_Template
        ElseIf Me.Params.Input(ii).Access = Grasshopper.Kernel.GH_ParamAccess.item Then
          t = My.Resources.CS_InputParam_Template
        Else
          Grasshopper.Tracing.Assert(New Guid("{A19D1222-F009-46c6-8DB4-70390DF4D1C4}"), "Invalid Parameter Access flag. Source code generation failed.")
          Return String.Empty
        End If

        t = t.Replace("{7F0A2DDA-D43D}", name)
        t = t.Replace("{C62D29C7-F213}", typeName)
        ' The input's zero-based position is substituted as text; for example, the third input
        ' gets 2.
        t = t.Replace("{C9474A41-931A}", ii.ToString)
        rc.Append(t & System.Environment.NewLine)
      Next
      Return rc.ToString()
    End Function
    ''' <summary>
    ''' Declares a null-initialised object local for each output from index 1 onward, with the same
    ''' names used by the ref arguments.
    ''' </summary>
    Private Function CodeBlock_OutputParameterDeclarations() As String
      Dim rc = New StringBuilder
      For ii = 1 To Me.Params.Output.Count - 1
        rc.AppendLine(String.Format("  object {0} = null;", Me.Params.Output(ii).NickName))
      Next
      Return rc.ToString()
    End Function
    ''' <summary>
    ''' Builds the call-site argument list: input nicknames in order, then 'ref' plus each output
    ''' nickname from index 1. For example, inputs x and y with outputs o and A give 'x, y, ref A'.
    ''' </summary>
    Private Function CodeBlock_ParameterSignature() As String
      Dim list As New List(Of String)
      For ii = 0 To Me.Params.Input.Count - 1
        list.Add(Me.Params.Input(ii).NickName)
      Next
      For ii = 1 To Me.Params.Output.Count - 1
        list.Add("ref " & Me.Params.Output(ii).NickName)
      Next
      Return String.Join(", ", list.ToArray)
    End Function
    ''' <summary>
    ''' Fills the output template once per output from index 1, substituting the nickname and the
    ''' true output index, so the second output gets 1. Blocks are appended back to back with no
    ''' separator, so any line break has to come from the template itself.
    ''' </summary>
    Private Function CodeBlock_ParameterAssignment() As String

      Dim rc As New StringBuilder
      For ii = 1 To Me.Params.Output.Count - 1
        Dim name = Me.Params.Output(ii).NickName

        Dim t = My.Resources.CS_OutputParam_Template
        t = t.Replace("{7F0A2DDA-D43D}", name)
        t = t.Replace("{C9474A41-931A}", ii.ToString)

        rc.Append(t)
      Next
      Return rc.ToString()
    End Function

    ''' <summary>
    ''' Initial body text for a new component; its leading spaces indent it within the generated
    ''' code.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultCode As String
      Get
        Return "    //your code here…"
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.LegacyCSComponent
      End Get
    End Property

    ''' <summary>
    ''' Fixed identity of this component type; changing it would stop saved files from matching this
    ''' component.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As System.Guid
      Get
        Return New System.Guid("{88C3F2B5-27F7-48a2-9528-1397FAD62B93}")
      End Get
    End Property


    ''' <summary>
    ''' Assembles the help page from a description and a set of remarks, added in the order listed
    ''' below.
    ''' </summary>
    Protected Overrides Function HtmlHelp_Source() As String

      Dim C_DESCRIPTION = "This component attempts to compile and run user specified C# code. " &
                          "By default, the component contains no code. You can supply code " &
                          "by double-clicking the component or by picking the ""Edit…"" menu item. <BR><BR>" &
                          "Any errors that occur during compilation are sent to the 'out' output parameter and " &
                          "the component menu. <BR><BR>" &
                          " By default, there are two input parameters {x,y} and one output parameter {A}, " &
                          "all of which are of type <a href=""http://msdn.microsoft.com/en-us/library/system.object.aspx"" target=""_blank"">System.Object</a>. " &
                          "Input and output parameters can be added, deleted and renamed through the component menu."


      Dim C_REMARK_TYPEHINT = "If you are certain that a specific input parameter always provides data of the same type (say, int or OnCircle), then you can " &
                              "specify a type-hint for that parameter. Type-hints improve type-fidelity and runtime performance by removing some late-binding issues. " &
                              "C# is fairly picky about type safety, so chances are you'll have to supply type-hints in order for your script to compile. " &
                              "<BR> Output parameters do not support type-hints at this point in spacetime."

      Dim C_REMARK_PRINT = "You can use the Print() functions to echo strings to the 'out' parameter. Print works similar to " &
                           "<a href=""http://msdn.microsoft.com/en-us/library/system.string.format.aspx"" target=""_blank"">System.String.Format()</a>."

      Dim C_REMARK_REFLECT = "You can use the Reflect() functions to gain information regarding classes and methods. " &
                             "For example, if you wish to get more information about the data that is available through the input parameter 'x', write: " &
                             "<BR><BR> Reflect(x); <BR><BR> " &
                             "A string with type method information will be written to the 'out' parameter. Overloaded methods will appear only once in this list. " &
                             "<BR><BR> If you want additional information about a specific method, then use: <BR><BR> " &
                             "Reflect(x, ""MethodName""); <BR><BR> Which does provide information for all overloads."

      Dim C_REMARK_APP = "Inside your code you can use the 'app' field which references the currently active " &
                         "MRhinoApp instance."

      Dim C_REMARK_DOC = "Inside your code you can use the 'doc' field which references the currently active " &
                         "MRhinoDoc instance."

      Dim C_REMARK_EXPORT = "Since your custom code ends up inside a method of a class definition, you cannot define additional custom classes or methods. " &
                            "If you want more information about how the compiled source code looks, you can export the code via the component menu."

      Dim C_REMARK_CLR = "All C# user code is placed inside a dynamically generated class template which is then compiled into an assembly using the " &
                         "<a href=""http://en.wikipedia.org/wiki/Common_Language_Runtime"" target=""_blank"">CLR</a> compiler that ships with the DotNET framework. " &
                         "This assembly exists purely in the memory of the computer and will not be unloaded until Rhino exits."

      Dim doc = New GH_HTML.GH_HtmlFormatter() With {.Title = "C# Scripting",
                                                   .Description = C_DESCRIPTION,
                                                   .ContactURI = "contact@plugin-support.example"}
      doc.AddRemark(C_REMARK_TYPEHINT)
      doc.AddRemark(C_REMARK_PRINT)
      doc.AddRemark(C_REMARK_REFLECT)
      doc.AddRemark(C_REMARK_APP)
      doc.AddRemark(C_REMARK_DOC)
      doc.AddRemark(C_REMARK_EXPORT)
      doc.AddRemark(C_REMARK_CLR)
      Return doc.HtmlFormat()

    End Function
    ''' <summary>
    ''' Identifies the script language as C# to the base class.
    ''' </summary>
    Protected Overrides ReadOnly Property Language() As GHA.GH_ScriptLanguage
      Get
        Return GHA.GH_ScriptLanguage.CSharp
      End Get
    End Property

    Protected Overrides ReadOnly Property SourceCodeDialogTitle As String
      Get
        Return "C# Source code output"
      End Get
    End Property
    ''' <summary>
    ''' Filter string in the description|pattern form used by file dialogs, which limits export to
    ''' .cs files.
    ''' </summary>
    Protected Overrides ReadOnly Property SourceCodeFileFilter As String
      Get
        Return "C# code (*.cs)|*.cs"
      End Get
    End Property
    Protected Overrides ReadOnly Property SourceCodeProductName As String
      Get
        Return "C#"
      End Get
    End Property

  End Class

End Namespace
