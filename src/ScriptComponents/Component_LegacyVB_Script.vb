Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Reflection
Imports System.Text
Imports System.CodeDom.Compiler
Imports Grasshopper.Kernel.Parameters.Hints
Imports Grasshopper.GUI.HTML
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Script
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.Geometry


Namespace ScriptComponents
    ''' <summary>
    ''' VB.NET flavour of the legacy script component. It supplies VB-specific pieces to
    ''' Component_LegacySDK_GenericScript: the type hints, the source template filling, the
    ''' compiler, the help text and the export strings.
    ''' </summary>
    Public Class Component_LegacyVB_Script
        Inherits Component_LegacySDK_GenericScript

        Public Sub New()
            ' Display name, nickname and description handed to the base component.
            MyBase.New("DotNET VB Script (LEGACY)", "VB", "A VB.NET scriptable component")
        End Sub

        ''' <summary>
        ''' Hints offered for script input parameters, grouped by separators into simple values,
        ''' basic geometric value types, and curve/surface/mesh-like geometry. A new list with new
        ''' hint instances is built on every Get.
        ''' </summary>
        Protected Overrides ReadOnly Property AvailableTypeHints() As List(Of Grasshopper.Kernel.Parameters.IGH_TypeHint)
            Get
                Dim list As New List(Of Grasshopper.Kernel.Parameters.IGH_TypeHint)
                list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_HintSeparator())
                list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_BooleanHint_VB())
                list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_IntegerHint_VB())
                list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_DoubleHint_VB())
                list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_StringHint_VB())
                list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_DateTimeHint())
                list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_ColorHint())
                list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_HintSeparator())
                list.Add(New LS_On3dPointHint())
                list.Add(New LS_On3dVectorHint())
                list.Add(New LS_OnPlaneHint())
                list.Add(New LS_OnIntervalHint())
                list.Add(New LS_OnXFormHint())
                list.Add(New Grasshopper.Kernel.Parameters.Hints.GH_HintSeparator())
                list.Add(New LS_OnLineHint())
                list.Add(New LS_OnCircleHint())
                list.Add(New LS_OnArcHint())
                list.Add(New LS_OnCurveHint())
                list.Add(New LS_OnSurfaceHint())
                list.Add(New LS_OnBrepHint())
                list.Add(New LS_OnMeshHint())
                Return list
            End Get
        End Property

        ''' <summary>
        ''' Each call creates a new VBCodeProvider and compiles the single generated source string,
        ''' using the options returned by CompilerParams. The returned CompilerResults carry both
        ''' the compile errors and the in-memory assembly.
        ''' </summary>
        Protected Overrides Function CompileSource(source As String) As CompilerResults
            Return (New VBCodeProvider).CompileAssemblyFromSource(CompilerParams(), New String() {source})
        End Function

        ''' <summary>
        ''' Starts from the VB template resource and replaces each marker string with one generated
        ''' block. The blocks are the imports, the current year, the parameter list, the user
        ''' source, the extra source, the input assignments, the output declarations, the argument
        ''' list and the output assignments. String.Replace substitutes every occurrence, so the
        ''' template may use a block more than once. If m_source or m_extra is Nothing, its marker
        ''' is simply removed.
        ''' </summary>
        Protected Overrides Function CreateSource(script As Script_UserData) As String
            If script Is Nothing Then Throw New ArgumentNullException("script")

            Dim rc As String
            rc = My.Resources.VB_Script_Template
            rc = rc.Replace("{F1E9C364-7C5C}", CodeBlock_Imports(script))
            rc = rc.Replace("{D02A6304-4F0B}", System.DateTime.Now.Year.ToString())
            rc = rc.Replace("{C5D44693-359B}", CodeBlock_Parameters())
            rc = rc.Replace("{661C96CD-DE31}", script.m_source)
            rc = rc.Replace("{5EFBB44A-673A}", script.m_extra)
            rc = rc.Replace("{9DA6A9FD-EDED}", CodeBlock_InputParameterAssignment())
            rc = rc.Replace("{64702E61-FE2B}", CodeBlock_OutputParameterDeclarations())
            rc = rc.Replace("{1A0040B5-9A3F}", CodeBlock_ParameterSignature())
            rc = rc.Replace("{04BE4B3A-3ED4}", CodeBlock_ParameterAssignment())
            Return rc
        End Function

        ''' <summary>
        ''' Emits one Imports line for each namespace found in each referenced assembly file. A
        ''' Nothing or empty reference list yields an empty block. A missing file, an assembly with
        ''' no namespaces, or an exception while loading each produce a VB comment line instead. The
        ''' problem then shows up in the generated source rather than aborting generation.
        ''' </summary>
        Private Function CodeBlock_Imports(ByVal script As Script_UserData) As String
            If script Is Nothing Then Throw New ArgumentNullException("script")
            If script.m_ref_assemblies Is Nothing Then Return String.Empty
            If script.m_ref_assemblies.Count = 0 Then Return String.Empty

            Dim sb As New System.Text.StringBuilder
            For Each assembly_name As String In script.m_ref_assemblies
                If System.IO.File.Exists(assembly_name) Then
                    Try
                        ' LoadFrom loads the file into the running process so that its namespaces
                        ' can be enumerated.
                        Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assembly_name)
                        Dim name_spaces As List(Of String) = Grasshopper.Kernel.GH_ScriptComponentUtilities.FindAllNameSpaces(ass)
                        If name_spaces Is Nothing OrElse name_spaces.Count = 0 Then
                            sb.AppendLine(String.Format("'No namespaces could be found for '{0}'", assembly_name))
                        Else
                            For Each name_space As String In name_spaces
                                sb.AppendLine(String.Format("Imports {0}", name_space))
                            Next
                        End If
                    Catch ex As Exception
                        sb.AppendLine(String.Format("'Import failed for '{0}': {1}", assembly_name, ex.Message))
                    End Try
                Else
                    sb.AppendLine(String.Format("'Import failed for '{0}'. File not found.", assembly_name))
                End If
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Merges the input and output declarations into one method parameter list, adding the
        ''' separating comma only when both parts are non-empty. Example: inputs x (item, no hint)
        ''' and y (list, hint TypeName "Double") with outputs [out, A] give "ByVal x As Object,
        ''' ByVal y As List(Of Double), ByRef A As Object".
        ''' </summary>
        Private Function CodeBlock_Parameters() As String
            Dim str_in As String = CodeBlock_InputParameters()
            Dim str_out As String = CodeBlock_OutputParameters()

            If String.IsNullOrEmpty(str_in) AndAlso String.IsNullOrEmpty(str_out) Then Return String.Empty
            If String.IsNullOrEmpty(str_in) Then Return str_out
            If String.IsNullOrEmpty(str_out) Then Return str_in
            Return str_in & ", " & str_out
        End Function

        ''' <summary>
        ''' Builds one ByVal declaration per input, named by its nickname. The type is the hint's
        ''' TypeName, falling back to Object when there is no hint or the name is empty. List-access
        ''' inputs are wrapped in List(Of …).
        ''' </summary>
        Private Function CodeBlock_InputParameters() As String
            Dim li As New List(Of String)
            Dim rc As String = String.Empty

            ' With no inputs, the empty string tells CodeBlock_Parameters there is nothing to
            ' join.
            If Params.Input.Count = 0 Then Return rc

            For i As Integer = 0 To Params.Input.Count - 1
                ' Every input is cast to Param_ScriptVariable, so any other parameter type raises
                ' InvalidCastException here.
                Dim sv As Grasshopper.Kernel.Parameters.Param_ScriptVariable = CType(Params.Input(i), Grasshopper.Kernel.Parameters.Param_ScriptVariable)
                Dim default_type As String = "Object"
                If sv.TypeHint IsNot Nothing Then default_type = sv.TypeHint.TypeName

                If String.IsNullOrEmpty(default_type) Then default_type = "Object"

                Dim si As String
                If (sv.Access = GH_ParamAccess.list) Then
                    si = String.Format("ByVal {0} As List(Of {1})", sv.NickName, default_type)
                Else
                    si = String.Format("ByVal {0} As {1}", sv.NickName, default_type)
                End If
                li.Add(si)
            Next
            If li.Count = 0 Then
                rc = li.Item(0)
            Else
                rc = String.Join(", ", li.ToArray())
            End If
            Return rc
        End Function

        ''' <summary>
        ''' The output at index 0 is never declared. Each later output becomes a ByRef Object
        ''' parameter, so a value assigned by user code reaches the caller. Example: outputs [out,
        ''' A, B] give "ByRef A As Object, ByRef B As Object".
        ''' </summary>
        Private Function CodeBlock_OutputParameters() As String
            Dim li As New List(Of String)
            Dim rc As String = String.Empty

            ' With exactly one output there are no user outputs, so the block is empty.
            If Params.Output.Count = 1 Then Return rc

            For i As Integer = 1 To Params.Output.Count - 1
                Dim par As IGH_Param = Params.Output(i)
                Dim si As String = String.Format("ByRef {0} As Object", par.NickName)
                li.Add(si)
            Next
            If li.Count = 0 Then
                rc = li.Item(0)
            Else
                rc = String.Join(", ", li.ToArray())
            End If
            Return rc
        End Function

        ''' <summary>
        ''' For each input, fills the list or item template with the nickname, the hint type and the
        ''' input's position. Here the fallback type is the fully qualified System.Object.
        ''' </summary>
        Private Function CodeBlock_InputParameterAssignment() As String
            Dim result As New System.Text.StringBuilder
            For i As Integer = 0 To Params.Input.Count - 1
                Dim var_name As String = Params.Input(i).NickName
                Dim hint As Grasshopper.Kernel.Parameters.IGH_TypeHint
                hint = CType(Params.Input(i), Grasshopper.Kernel.Parameters.Param_ScriptVariable).TypeHint
                Dim var_type As String = "System.Object"
                If hint IsNot Nothing Then var_type = hint.TypeName

                Dim var_def As String = String.Empty
                If Params.Input(i).Access = GH_ParamAccess.list Then
                    var_def = My.Resources.VB_InputParamList_Template
                ElseIf Params.Input(i).Access = GH_ParamAccess.item Then
                    var_def = My.Resources.VB_InputParam_Template
                Else
                    ' Any access mode other than list or item trips a trace assertion. It also
                    ' abandons the whole block, returning an empty string rather than a partial
                    ' one.
                    Grasshopper.Tracing.Assert(New Guid("{59BDA08B-E7BD-42e5-B72F-4740E62311B6}"), "Invalid Parameter Access flag. Source code generation failed.")
                    Return String.Empty
                End If

                var_def = var_def.Replace("{7F0A2DDA-D43D}", var_name)
                var_def = var_def.Replace("{C62D29C7-F213}", var_type)
                ' The input's position replaces its marker, so the template code can address that
                ' input by index.
                var_def = var_def.Replace("{C9474A41-931A}", i.ToString())
                result.Append(var_def & System.Environment.NewLine)
            Next
            Return result.ToString()
        End Function

        ''' <summary>
        ''' Declares a local Object variable, initialised to Nothing, for each output from index 1.
        ''' These locals carry the same nicknames that CodeBlock_ParameterSignature lists, so they
        ''' can be passed as the ByRef arguments.
        ''' </summary>
        Private Function CodeBlock_OutputParameterDeclarations() As String
            Dim result As New System.Text.StringBuilder
            For i As Integer = 1 To Params.Output.Count - 1
                result.AppendLine(String.Format("  Dim {0} As System.Object = Nothing", Params.Output(i).NickName))
            Next
            Return result.ToString()
        End Function

        ''' <summary>
        ''' Names every input, then every output from index 1, in the same order as
        ''' CodeBlock_InputParameters and CodeBlock_OutputParameters declare them, so positional
        ''' arguments line up with parameters. Example: inputs x, y and outputs out, A give "x, y,
        ''' A".
        ''' </summary>
        Private Function CodeBlock_ParameterSignature() As String
            Dim list As New List(Of String)()
            For i As Integer = 0 To Params.Input.Count - 1
                list.Add(Params.Input(i).NickName)
            Next
            For i As Integer = 1 To Params.Output.Count - 1
                list.Add(Params.Output(i).NickName)
            Next
            Return String.Join(", ", list.ToArray())
        End Function

        ''' <summary>
        ''' For each output from index 1, fills the output template with the nickname and the
        ''' output's index. Unlike the input block, no newline is added between entries.
        ''' </summary>
        Private Function CodeBlock_ParameterAssignment() As String
            Dim result As New System.Text.StringBuilder
            For i As Integer = 1 To Params.Output.Count - 1
                Dim var_name As String = Params.Output(i).NickName
                Dim format As String = My.Resources.VB_OutputParam_Template
                format = format.Replace("{7F0A2DDA-D43D}", var_name)
                format = format.Replace("{C9474A41-931A}", i.ToString())
                result.Append(format)
            Next
            Return result.ToString()
        End Function

        ''' <summary>
        ''' Placeholder user code shown in a new component.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultCode() As String
            Get
                Return "    'your code goes here…"
            End Get
        End Property
        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.LegacyVBComponent
            End Get
        End Property
        ''' <summary>
        ''' Fixed identity of this component type. Saved documents match their instances to the
        ''' class through this value, so changing it would orphan existing instances.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{FB6ABA99-FEAD-4e42-B5D8-C6DE5FF90EA6}")
            End Get
        End Property

        ''' <summary>
        ''' Builds the component's help page with GH_HtmlFormatter. The description and remarks are
        ''' HTML fragments, which is why they contain &lt;BR&gt; tags and doubled quotes inside
        ''' anchor attributes.
        ''' </summary>
        Protected Overrides Function HtmlHelp_Source() As String
            Dim html As New GH_HtmlFormatter()
            html.Title = "VB.NET Scripting"
            html.Description = "This component attempts to compile and run user specified VB.NET code. " & _
              "By default, the component contains no code. You can supply code by double-clicking the " & _
              "component or by picking the ""Edit…"" menu item. " & _
              "<BR><BR>" & _
              "Any errors that occur during compilation are sent to the 'out' output parameter and " & _
              "the component menu. " & _
              "<BR><BR>" & _
              " By default, there are two input parameters {x,y} and one output parameter {A}, all of " & _
              "which are of type <a href=""http://msdn.microsoft.com/en-us/library/system.object.aspx"" target=""_blank"">System.Object</a>. " & _
              "Input and output parameters can be added, deleted and renamed through the component menu."
            html.ContactURI = "support@scripting.example"

            html.AddRemark("If you are certain that a specific input parameter always provides data of the same type (say, " & _
                            "Integer or OnCircle), then you can specify a type-hint for that parameter. Type-hints improve " & _
                            "type-fidelity and runtime performance by removing some late-binding issues. " & _
                            "<BR> " & _
                            "Output parameters do not support type-hints at this point in spacetime.")
            html.AddRemark("You can use the Print() functions to echo strings to the 'out' parameter. Print works " & _
                            "similar to <a href=""http://msdn.microsoft.com/en-us/library/system.string.format.aspx"" target=""_blank"">" & _
                            "System.String.Format()</a>.")
            html.AddRemark("You can use the Reflect() functions to gain information regarding classes and methods. For " & _
                            "example, if you wish to get more information about the data that is available through the input " & _
                            "parameter 'x', write: <BR> Reflect(x) <BR><BR> A string with type method information will be " & _
                            "written to the 'out' parameter. Overloaded methods will appear only once in this list. <BR><BR> " & _
                            "If you want additional information about a specific method, then use: <BR> Reflect(x, ""MethodName"") " & _
                            "<BR><BR> Which does provide information for all overloads.")
            html.AddRemark("Inside your code you can use the 'app' field which references the currently active MRhinoApp instance.")
            html.AddRemark("Inside your code you can use the 'doc' field which references the currently active MRhinoDoc instance.")
            html.AddRemark("Since your custom code ends up inside a method of a class definition, you cannot " & _
                            "define additional custom classes or methods. If you want more information about how " & _
                            "the compiled source code looks, you can export the code via the component menu.")
            html.AddRemark("All VB.NET user code is placed inside a dynamically generated class template which is then " & _
                            "compiled into an assembly using the <a href=""http://en.wikipedia.org/wiki/Common_Language_Runtime"" target=""_blank"">" & _
                            "CLR</a> compiler that ships with the DotNET framework. This assembly exists " & _
                            "purely in the memory of the computer and will not be unloaded until Rhino exits.")

            Return html.HtmlFormat()
        End Function

        ''' <summary>
        ''' Strings used when exporting the generated source: the dialog title, a save filter in the
        ''' "description|pattern" form, and the product name.
        ''' </summary>
        Protected Overrides ReadOnly Property SourceCodeDialogTitle() As String
            Get
                Return "VB Source code output"
            End Get
        End Property
        Protected Overrides ReadOnly Property SourceCodeFileFilter() As String
            Get
                Return "Visual Basic code (*.vb)|*.vb"
            End Get
        End Property
        Protected Overrides ReadOnly Property SourceCodeProductName() As String
            Get
                Return "Visual Basic"
            End Get
        End Property
        ''' <summary>
        ''' Identifies this component's script language to the base class.
        ''' </summary>
        Protected Overrides ReadOnly Property Language() As GH_ScriptLanguage
            Get
                Return GH_ScriptLanguage.VB
            End Get
        End Property

    End Class
End Namespace
