#Region "standard usings"
Imports System
Imports System.CodeDom.Compiler
Imports System.Collections.Generic
Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Script
Imports GH_IO.Serialization
#End Region

Namespace ScriptComponents

    ''' <summary>
    ''' Base for the script components. Subclasses supply the default code, the source generation
    ''' and the compiler call. This class caches the compiled type and its instance, and recompiles
    ''' only when m_assembly_expired is set.
    ''' </summary>
    Public MustInherit Class Component_LegacySDK_GenericScript
        Inherits Grasshopper.Kernel.GH_Component
        Implements Grasshopper.Kernel.IGH_VarParamComponent

        Protected m_script As Script_UserData 'persistent script to be run
        Protected m_script_instance As IGH_ScriptInstance = Nothing 'current instance
        Protected m_script_type As Type = Nothing 'compiled instance type
        ''' <summary>
        ''' Set whenever the source, the extra code or the references change, and after Read. While
        ''' it is False, CreateType keeps the cached type and instance.
        ''' </summary>
        Protected m_assembly_expired As Boolean = True

        Protected MustOverride ReadOnly Property DefaultCode() As String
        Protected MustOverride Function CompileSource(ByVal source As String) As CodeDom.Compiler.CompilerResults
        Protected MustOverride Function CreateSource(ByVal code As Script_UserData) As String

#Region "language specific"
        Protected MustOverride ReadOnly Property SourceCodeFileFilter() As String
        Protected MustOverride ReadOnly Property SourceCodeDialogTitle() As String
        Protected MustOverride ReadOnly Property SourceCodeProductName() As String
#End Region


        ''' <summary>
        ''' create a new generic, legacy script component
        ''' </summary>
        Protected Sub New(ByVal sName As String, _
                          ByVal sAbbreviation As String, _
                          ByVal sDescription As String)

            MyBase.New(sName, sAbbreviation, sDescription, "Maths", "Script")
            m_script = New Script_UserData
            m_script.m_source = DefaultCode
            m_script.m_extra = String.Empty
        End Sub

        Public Overrides Sub CreateAttributes()
            m_attributes = New DotNET_GenericScript_Component_Attributes(Me)
        End Sub

        ''' <summary>
        ''' By default, create two inputs with nickname "x" and "y"
        ''' </summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)
            Dim nparam = ConstructVariable(GH_VarParamSide.Input, "x")
            Dim nparam2 = ConstructVariable(GH_VarParamSide.Input, "y")
            pManager.AddParameter(nparam)
            pManager.AddParameter(nparam2)
        End Sub

        ''' <summary>
        ''' Register output parameters
        ''' </summary>
        Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
            pManager.AddTextParameter("Output", "out", "Print, Reflect and Error streams", GH_ParamAccess.item)

            Dim nparam = ConstructVariable(GH_VarParamSide.Output, "A")
            pManager.AddParameter(nparam)
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.hidden
            End Get
        End Property

        Public Overrides ReadOnly Property InstanceDescription() As String
            Get
                If m_script.m_source = DefaultCode OrElse String.IsNullOrEmpty(m_script.m_source) Then
                    Return "No script code. Double click the component to add script source."
                End If
                Return Nothing
            End Get
        End Property

        Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)

            ' Output 0 is filled by compile messages and the error handler rather than once per
            ' iteration, so gap logic is switched off for it.
            DA.DisableGapLogic(0)

            Const runtime_msg_level = GH_RuntimeMessageLevel.Warning

            ' Unchanged template code counts as no code. Nothing is compiled, and the assembly
            ' stays expired so the first real edit compiles.
            If m_script.m_source.Equals(DefaultCode) Then
                AddRuntimeMessage(runtime_msg_level, "No code supplied")
                m_assembly_expired = True
                Return
            End If

            If String.IsNullOrEmpty(m_script.m_source) Then
                AddRuntimeMessage(runtime_msg_level, "No code supplied")
                m_assembly_expired = True
                Return
            End If

            ' CreateType also returns True when it did not compile. Either the cached type was
            ' reused, or both source and extra are empty and m_script_type is Nothing. That is why
            ' the null check below is still needed.
            If Not CreateType(m_script) Then
                Return
            End If

            If m_script_type Is Nothing Then
                Return
            End If


            ' One instance is made per compiled type and reused across iterations and solutions.
            ' CreateType sets it to Nothing on every recompile. The type needs a public
            ' parameterless constructor and must implement IGH_ScriptInstance, or the DirectCast
            ' throws.
            If m_script_instance Is Nothing Then
                Dim script_object = Activator.CreateInstance(m_script_type)

                If script_object Is Nothing Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Script instance is a null reference")
                    Return
                Else
                    m_script_instance = DirectCast(script_object, IGH_ScriptInstance)
                End If
            End If

            'get variables: input vars first
            Dim args = New List(Of Object)(Params.Input.Count)
            ' One argument per input, in input order. A missing item gives Nothing, and list
            ' access gives a List(Of Object).
            For i = 0 To Params.Input.Count - 1
                If Params.Input(i).Access = GH_ParamAccess.list Then
                    'list access
                    Dim values As New List(Of IGH_Goo)
                    DA.GetDataList(Of IGH_Goo)(i, values)

                    If values Is Nothing Then
                        args.Add(Nothing)
                    Else
                        Dim list = New List(Of Object)
                        'cast list to proper type
                        Dim typehint = DirectCast(Params.Input(i), Param_ScriptVariable).TypeHint
                        ' Null items stay Nothing so the list keeps the length and positions of
                        ' the input data.
                        For Each item In values
                            If item Is Nothing Then
                                list.Add(Nothing)
                            Else
                                Dim val As Object = Nothing

                                If typehint Is Nothing Then
                                    val = item.ScriptVariable()
                                Else
                                    typehint.Cast(item.ScriptVariable(), val)
                                End If

                                list.Add(val)
                            End If
                        Next

                        args.Add(list)
                    End If
                Else
                    'item access
                    Dim data As IGH_Goo = Nothing
                    DA.GetData(Of IGH_Goo)(i, data)

                    If data Is Nothing Then
                        args.Add(Nothing)
                    Else
                        'cast to proper type
                        Dim val As Object = Nothing
                        ' Assumes every input is a Param_ScriptVariable. ConstructVariable and
                        ' Read only ever create that type for inputs.
                        Dim typehint = DirectCast(Params.Input(i), Param_ScriptVariable).TypeHint
                        If typehint IsNot Nothing Then
                            typehint.Cast(data.ScriptVariable(), val)
                        Else
                            val = data.ScriptVariable()
                        End If

                        args.Add(val)
                    End If
                End If
            Next

            'evaluate
            Try
                m_script_instance.InvokeRunScript(Me, Rhino.RhinoDoc.ActiveDoc, DA.Iteration, args, DA)
            Catch ex As Exception
                'assume error in user script...
                Dim trace = New Diagnostics.StackTrace(ex, True)
                ' Line numbers come from the debug information that CompilerParams asks for. They
                ' refer to the generated source, not to the editor's lines.
                If trace.FrameCount = 0 Then
                    DA.SetData(0, String.Format("error: {0} (no line number, sorry)", ex.Message))
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, ex.Message)
                Else
                    Dim frame = trace.GetFrame(0)
                    'provide feedback about line number
                    DA.SetData(0, String.Format("error: {0} (line: {1})", ex.Message, frame.GetFileLineNumber))
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("{0} (line: {1})", ex.Message, frame.GetFileLineNumber))
                End If
            End Try
        End Sub

#Region "variable parameters"

        Protected Overridable ReadOnly Property AvailableTypeHints() As List(Of IGH_TypeHint)
            Get
                Return New List(Of IGH_TypeHint)
            End Get
        End Property

        Public ReadOnly Property IsInputVariable() As Boolean Implements Grasshopper.Kernel.IGH_VarParamComponent.IsInputVariable
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property IsOutputVariable() As Boolean Implements Grasshopper.Kernel.IGH_VarParamComponent.IsOutputVariable
            Get
                Return True
            End Get
        End Property

        Public Function IsVariableParam(ByVal e As GH_VarParamEventArgs) As Boolean Implements Grasshopper.Kernel.IGH_VarParamComponent.IsVariableParam
            ' Output 0 carries compiler and runtime messages. The variable parameter manager must
            ' not remove, insert before or rename it.
            If e.Side = GH_VarParamSide.Output AndAlso e.Index = 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Inputs are optional so an unconnected variable passes Nothing to the script instead of
        ''' stopping the solution. The name always mirrors the nickname.
        ''' </summary>
        Private Sub FixInputParameter(ByVal nparam As Param_ScriptVariable)
            nparam.Name = nparam.NickName
            nparam.Description = String.Format("Script Variable {0}", nparam.NickName)
            nparam.Optional = True
            nparam.ShowHints = True
            nparam.Hints = AvailableTypeHints
        End Sub
        Private Sub FixOutputParameter(ByVal nparam As IGH_Param)
            nparam.Name = nparam.NickName
            nparam.Description = String.Format("Output parameter {0}", nparam.NickName)
        End Sub

        ''' <summary>
        ''' Returns Nothing for any side other than input or output.
        ''' </summary>
        Public Function ConstructVariable(ByVal e As GH_VarParamEventArgs) As IGH_Param Implements Grasshopper.Kernel.IGH_VarParamComponent.ConstructVariable
            If e.Side = GH_VarParamSide.Input Then
                Dim nparam As New Param_ScriptVariable
                FixInputParameter(nparam)
                Return nparam
            ElseIf e.Side = GH_VarParamSide.Output Then
                Dim nparam As New Param_GenericObject
                FixOutputParameter(nparam)
                Return nparam
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Used for the default parameters and for rebuilding parameters from a file in Read.
        ''' </summary>
        Public Function ConstructVariable(ByVal side As GH_VarParamSide, ByVal param_nickname As String) As IGH_Param
            If side = GH_VarParamSide.Input Then
                Dim nparam As New Param_ScriptVariable
                nparam.NickName = param_nickname
                FixInputParameter(nparam)
                Return nparam
            ElseIf side = GH_VarParamSide.Output Then
                Dim nparam As New Param_GenericObject
                nparam.NickName = param_nickname
                FixOutputParameter(nparam)
                Return nparam
            Else
                Return Nothing
            End If
        End Function

        Public Sub ManagerConstructed(ByVal side As Grasshopper.Kernel.GH_VarParamSide, ByVal manager As Grasshopper.GUI.GH_VariableParameterManager) Implements Grasshopper.Kernel.IGH_VarParamComponent.ManagerConstructed
            Select Case side
                Case GH_VarParamSide.Input
                    Dim namer As New GH_StringPattern
                    ' New parameters added in the UI take nicknames from these characters: x to w
                    ' for inputs, A to F for outputs.
                    namer.StackDepth = 4
                    namer.SetCharPool("xyzuvw")
                    manager.NameConstructor = namer
                Case GH_VarParamSide.Output
                    Dim namer As New GH_StringPattern
                    namer.StackDepth = 4
                    namer.SetCharPool("ABCDEF")
                    manager.NameConstructor = namer
            End Select
        End Sub

        Public Sub ParametersModified(ByVal side As Grasshopper.Kernel.GH_VarParamSide) Implements Grasshopper.Kernel.IGH_VarParamComponent.ParametersModified

            Select Case side
                Case GH_VarParamSide.Input
                    ' The typed loop variable casts every input, so any input that is not a
                    ' Param_ScriptVariable throws here.
                    For Each prm As Param_ScriptVariable In Me.Params.Input
                        FixInputParameter(prm)
                    Next

                Case GH_VarParamSide.Output
                    'do not allow first item to be modified
                    For i = 1 To Params.Output.Count - 1
                        FixOutputParameter(Params.Output(i))
                    Next
            End Select
        End Sub

#End Region

        Protected Function CreateType(ByVal s_code As Script_UserData) As Boolean

            ' Not expired: the current type and instance are reused as they are. Otherwise output
            ' 0 is cleared so it shows only this compile's messages.
            If Not m_assembly_expired Then Return True

            'clear current output data and instance
            Params.Output(0).ClearData()


            m_script_type = Nothing
            m_script_instance = Nothing

            ' Cleared before compiling, so a failing compile is not retried on every solution.
            ' Only an edit, a reference change or Read sets it again.
            m_assembly_expired = False

            'prevent compilation when no code is available
            If String.IsNullOrEmpty(s_code.m_source) AndAlso String.IsNullOrEmpty(s_code.m_extra) Then
                ' Returns True with m_script_type Nothing, so SolveInstance stops at its null
                ' check without a message.
                Return True
            End If

#Region "resolve references"
            ' Each user reference path is registered with the Rhino assembly resolver so the
            ' compiled script can load it at run time.
            If m_script.m_ref_assemblies IsNot Nothing Then
                For Each assembly_path In m_script.m_ref_assemblies
                    Rhino.Runtime.AssemblyResolver.AddSearchFile(assembly_path)
                Next
            End If
#End Region


            'create the source code
            Dim new_code = CreateSource(s_code)

            ' These markers are the same six that DisplaySourceEditor uses to split the editor
            ' zones. They are stripped here so they never reach the compiler, so the two lists
            ' must be kept in step.
            new_code = RemoveTemplateTags(new_code)

            Dim compiler_results = CompileSource(new_code)

            ' Errors holds warnings as well as errors. Both are reported here, but only real
            ' errors (HasErrors below) stop the type from being loaded.
            If compiler_results.Errors.Count > 0 Then
                'if there are compiler errors, display them...

                Dim num = -1
                For Each err As CompilerError In compiler_results.Errors
                    ' Notes about assumed assembly references are not passed on to the user.
                    If err.ErrorText.StartsWith("Assuming assembly reference", StringComparison.OrdinalIgnoreCase) Then
                        Continue For
                    End If

                    Dim lines = GH_CodeBlocks.StringSplit(vbCrLf, err.ErrorText)
                    Dim level = GH_RuntimeMessageLevel.Error
                    Dim fmt = "Error: {0}"
                    If err.IsWarning Then
                        level = GH_RuntimeMessageLevel.Warning
                        fmt = "Warning: {0}"
                    End If
                    fmt = fmt & String.Format(" (line {0})", err.Line)

                    For Each line In lines
                        AddRuntimeMessage(level, String.Format(fmt, line))
                        num = num + 1
                        Params.Output(0).AddVolatileData(New Grasshopper.Kernel.Data.GH_Path(0), num, String.Format(fmt, line))
                    Next
                Next
            End If

            If compiler_results.Errors.HasErrors Then
                m_script_type = Nothing
                m_script_instance = Nothing
                Return False
            End If

            Dim compiled_assembly = compiler_results.CompiledAssembly
            If compiled_assembly Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Assembly could not be compiled")
                m_script_type = Nothing
                m_script_instance = Nothing
                Return False
            End If

            ' The name has no namespace, so the generated source must declare Script_Instance at
            ' the top level.
            m_script_type = compiled_assembly.GetType("Script_Instance")

            If m_script_type Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Custom type could not be found in assembly")
                m_script_type = Nothing
                m_script_instance = Nothing
                Return False
            End If

            Return True
        End Function


        ''' <summary>
        ''' Returns compiler parameters instance
        ''' </summary>
        Protected Function CompilerParams() As CompilerParameters

            Dim res = New CompilerParameters()
            ' A new file name per compile, so a fresh assembly never collides with one already
            ' loaded. Writing to disk rather than memory keeps the debug information used for line
            ' numbers.
            res.OutputAssembly = String.Concat(System.IO.Path.GetTempPath(), Guid.NewGuid.ToString, ".dll")
            res.GenerateExecutable = False
            res.GenerateInMemory = False
            res.IncludeDebugInformation = True
            res.TreatWarningsAsErrors = False
            res.WarningLevel = 4


            'create minimum references
            res.ReferencedAssemblies.Add(GetType(Grasshopper.Instances).Assembly.Location)
            res.ReferencedAssemblies.Add(GetType(GH_IO.GH_ISerializable).Assembly.Location)
            res.ReferencedAssemblies.Add(GetType(RMA.OpenNURBS.IOn).Assembly.Location)

            'also add Rhino common
            res.ReferencedAssemblies.Add(GetType(Rhino.RhinoApp).Assembly.Location)

            'add basic dot net references which will be used 99% of the time
            res.ReferencedAssemblies.Add(GetType(Uri).Assembly.Location)
            res.ReferencedAssemblies.Add(GetType(Activator).Assembly.Location)
            res.ReferencedAssemblies.Add(GetType(System.Xml.Formatting).Assembly.Location)
            res.ReferencedAssemblies.Add(GetType(System.Drawing.Color).Assembly.Location)
            res.ReferencedAssemblies.Add(GetType(System.Data.ConflictOption).Assembly.Location)
            res.ReferencedAssemblies.Add(GetType(System.Windows.Forms.Appearance).Assembly.Location)
            res.ReferencedAssemblies.Add(GetType(Microsoft.VisualBasic.AppWinStyle).Assembly.Location)


            'additional references specified by the user
            If m_script.m_ref_assemblies IsNot Nothing Then
                For Each assembly_path In m_script.m_ref_assemblies
                    ' Missing files are skipped silently. A file that cannot be loaded as an
                    ' assembly is traced and left out, and the compile goes on without it.
                    If Not IO.File.Exists(assembly_path) Then
                        Continue For
                    End If
                    Try
                        Dim ass = Reflection.Assembly.LoadFile(assembly_path)
                        res.ReferencedAssemblies.Add(assembly_path)
                    Catch ex As Exception
                        Dim id = New Guid("{2076F3D4-5316-4c1f-8546-4667B9B1F916}")
                        Tracing.Assert(id, "Referenced Assembly failed to load: " & assembly_path)
                    End Try
                Next
            End If

            Return res
        End Function

        ''' <summary>
        ''' Subclasses that add markers must also handle them in DisplaySourceEditor.
        ''' </summary>
        Protected Overridable Function RemoveTemplateTags(ByVal source As String) As String
            source = source.Replace("{5A4F9E75-052F}", String.Empty)
            source = source.Replace("{A212044D-CBBF}", String.Empty)
            source = source.Replace("{9B9317FF-34AE}", String.Empty)
            source = source.Replace("{D62AA8D4-DA59}", String.Empty)
            source = source.Replace("{AC616A7F-4164}", String.Empty)
            source = source.Replace("{5A6A1B50-F4A1}", String.Empty)
            Return source
        End Function


#Region "append menu items"

        Protected Overrides Sub AppendAdditionalComponentMenuItems(ByVal menu As System.Windows.Forms.ToolStripDropDown)
            Dim item = GH_DocumentObject.Menu_AppendItem(menu, "Edit Source…", AddressOf Menu_EditClicked)
            item.Font = GH_FontServer.NewFont(item.Font, FontStyle.Bold)

            ' The last argument disables Export Source when the source is empty or still the
            ' default code.
            GH_DocumentObject.Menu_AppendItem(menu, "Export Source…", AddressOf Menu_SourceCodeClicked, Not (String.IsNullOrEmpty(m_script.m_source) OrElse m_script.m_source = DefaultCode))

            GH_DocumentObject.Menu_AppendSeparator(menu)
            GH_DocumentObject.Menu_AppendItem(menu, "Referenced Assemblies…", AddressOf Menu_RefAssembliesClicked)
            GH_DocumentObject.Menu_AppendSeparator(menu)
            AddHandler menu.Closed, AddressOf MenuClosed
        End Sub
        Private Sub MenuClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs)

            'If the component needs to expire, expire it now
            If m_assembly_expired Then
                ' Expiry waits until the menu has closed, so the recompile does not run while the
                ' menu is open.
                TriggerAutoSave()
                ExpireSolution(True)
            End If
        End Sub


#Region "referenced assemblies"
        Private Sub Menu_RefAssembliesClicked(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim assemblyBrowser = New GH_AssemblyBrowser
            assemblyBrowser.AddAssemblies(m_script.m_ref_assemblies)
            Dim r = assemblyBrowser.ShowDialog(Instances.DocumentEditor)

            If r = System.Windows.Forms.DialogResult.OK AndAlso assemblyBrowser.AssembliesChanged() Then
                ' Keeps a copy of the browser's list and expires the assembly, so the new
                ' references are registered and compiled on the next solution.
                m_script.m_ref_assemblies = New List(Of String)(assemblyBrowser.Assemblies)
                m_assembly_expired = True
                ExpireSolution(True)
            End If
        End Sub
#End Region

#Region "source export"
        Private Sub Menu_SourceCodeClicked(ByVal sender As Object, ByVal e As System.EventArgs)

            If String.IsNullOrEmpty(m_script.m_source) Then
                MsgBox("no code available", MsgBoxStyle.Information, "Source code error")
                Exit Sub
            End If

            Dim Code = CreateSource(m_script)

            Code = RemoveTemplateTags(Code)


            Dim saveform As New System.Windows.Forms.SaveFileDialog
            saveform.Title = SourceCodeDialogTitle
            saveform.Filter = SourceCodeFileFilter

            Dim r = saveform.ShowDialog(Instances.DocumentEditor)
            If r = System.Windows.Forms.DialogResult.OK Then
                Try
                    Using sw As New IO.StreamWriter(saveform.FileName)
                        sw.Write(Code)
                    End Using
                    Rhino.RhinoApp.WriteLine(SourceCodeProductName & " code written to: " & saveform.FileName)
                Catch ex As Exception
                    Rhino.RhinoApp.WriteLine(SourceCodeProductName & " code could not be written...")
                End Try
            End If
        End Sub
#End Region

        Private Sub Menu_EditClicked(ByVal sender As Object, ByVal e As System.EventArgs)
            DisplaySourceEditor()
        End Sub

#End Region


        Protected Overridable ReadOnly Property Language() As GH_ScriptLanguage
            Get
                Return GH_ScriptLanguage.NONE
            End Get
        End Property

        Protected Sub SetCursor(ByVal activate As Boolean)
            If Instances.ActiveCanvas Is Nothing Then
                Return
            End If

            Static cursor_set As Boolean = True
            If activate = False Then
                Instances.CursorServer.ResetCursor(Instances.ActiveCanvas)
                cursor_set = True
            Else
                If cursor_set Then
                    If Language = GH_ScriptLanguage.VB Then
                        Instances.CursorServer.AttachCursor(Instances.ActiveCanvas, "GH_VB")
                    ElseIf Language = GH_ScriptLanguage.CSharp Then
                        Instances.CursorServer.AttachCursor(Instances.ActiveCanvas, "GH_CS")
                    End If
                    cursor_set = False
                    Rhino.RhinoApp.Wait()
                End If
            End If
        End Sub

        Public Sub DisplaySourceEditor()
            SetCursor(True)

            'update reflected assemblies list
            Dim reflected_assemblies As List(Of GH_CustomReference) = Nothing
            ' References that are empty, missing or fail to load are skipped without a message, so
            ' the editor always opens. The OpenNURBS assembly is always registered as well.
            If m_script.m_ref_assemblies IsNot Nothing Then
                reflected_assemblies = New List(Of GH_CustomReference)
                For Each ref As String In m_script.m_ref_assemblies
                    Try
                        If String.IsNullOrEmpty(ref) Then
                            'fail silently
                            Continue For
                        End If
                        If Not IO.File.Exists(ref) Then
                            'fail silently
                            Continue For
                        End If

                        Dim custom_reference As New GH_CustomReference
                        custom_reference.Assembly = Reflection.Assembly.LoadFrom(ref)
                        If custom_reference.Assembly Is Nothing Then
                            'fail silently
                            Continue For
                        End If
                        reflected_assemblies.Add(custom_reference)
                    Catch ex As Exception
                        'fail silently
                    End Try
                Next
            End If

            Dim editor As New GH_ScriptEditor(Language)
            Dim full_reference_list As New List(Of GH_CustomReference)
            If reflected_assemblies IsNot Nothing Then
                full_reference_list.AddRange(reflected_assemblies)
            End If
            Dim ra As Reflection.Assembly = GetType(RMA.OpenNURBS.IOn).Assembly
            full_reference_list.Add(New GH_CustomReference(ra.Location, ra))
            editor.RegisterAssemblies(full_reference_list)


            Dim codeblocks = New GH_CodeBlocks()


            Dim Code = CreateSource(m_script)
            'strip out the parts which were never editable anyway...
            Dim lines = Code.Split(New String() {Environment.NewLine}, StringSplitOptions.None)

            Dim in_editable_zone = False
            Dim in_read_only_zone = False
            ' A line whose trimmed end is one of the six markers is a zone boundary. The first
            ' four open and close the two editable zones, and the marker line itself is shown
            ' read-only. Lines between the fifth and sixth markers are left out of the editor,
            ' along with those marker lines. A marker anywhere but the end of a line is not
            ' detected.
            For i = 0 To lines.Length - 1
                Dim line = lines(i).TrimEnd()
                If line.EndsWith("{5A4F9E75-052F}", StringComparison.OrdinalIgnoreCase) Then
                    line = line.Replace("{5A4F9E75-052F}", String.Empty)
                    in_editable_zone = True
                    codeblocks.Add(line, True)
                    Continue For
                End If
                If line.EndsWith("{A212044D-CBBF}", StringComparison.OrdinalIgnoreCase) Then
                    line = line.Replace("{A212044D-CBBF}", String.Empty)
                    in_editable_zone = False
                    codeblocks.Add(line, True)
                    Continue For
                End If
                If line.EndsWith("{9B9317FF-34AE}", StringComparison.OrdinalIgnoreCase) Then
                    line = line.Replace("{9B9317FF-34AE}", String.Empty)
                    in_editable_zone = True
                    codeblocks.Add(line, True)
                    Continue For
                End If
                If line.EndsWith("{D62AA8D4-DA59}", StringComparison.OrdinalIgnoreCase) Then
                    line = line.Replace("{D62AA8D4-DA59}", String.Empty)
                    in_editable_zone = False
                    codeblocks.Add(line, True)
                    Continue For
                End If

                If line.EndsWith("{AC616A7F-4164}", StringComparison.OrdinalIgnoreCase) Then
                    line = line.Replace("{AC616A7F-4164}", String.Empty)
                    in_read_only_zone = True
                    Continue For
                End If
                If line.EndsWith("{5A6A1B50-F4A1}", StringComparison.OrdinalIgnoreCase) Then
                    line = line.Replace("{5A6A1B50-F4A1}", String.Empty)
                    in_read_only_zone = False
                    Continue For
                End If
                If in_read_only_zone Then
                    Continue For
                End If

                ' The second argument marks the line read-only, so only lines inside an editable
                ' zone can be edited.
                codeblocks.Add(line, Not in_editable_zone)
            Next

            editor.SetSourceCode(codeblocks)

            editor.FocusOnSource()

            GH_WindowsFormUtil.CenterFormOnCursor(editor, True)
            SetCursor(False)

            AddHandler editor.SourceCodeChanged, AddressOf SourceCodeChanged
            editor.Show(Instances.DocumentEditor)
        End Sub
        Private Sub SourceCodeChanged(ByVal sender As GH_ScriptEditor)
            ' The handler fires once. Each later edit goes through a new editor from
            ' DisplaySourceEditor.
            RemoveHandler sender.SourceCodeChanged, AddressOf SourceCodeChanged

            Me.TriggerAutoSave(GH_AutoSaveTrigger.unknown)

            'update script
            Dim codeblocks = sender.GetSourceCode()
            ' Block 0 becomes m_source and block 1 becomes m_extra. This depends on CreateSource
            ' emitting the source zone before the extra zone.
            Dim codeblock_source = codeblocks.GetMutableCodeBlock(0)
            Dim codeblock_extra = codeblocks.GetMutableCodeBlock(1)

            Dim source = String.Empty
            If codeblock_source IsNot Nothing Then
                source = String.Join(Environment.NewLine, codeblock_source)
            End If

            Dim extra = String.Empty
            If codeblock_extra IsNot Nothing Then
                extra = String.Join(Environment.NewLine, codeblock_extra)
            End If

            'hide the code editor
            sender.Hide()
            sender.Close()
            ' Lets the closed editor disappear before the recompile starts.
            System.Windows.Forms.Application.DoEvents()


            ' Identical text, compared ordinally, leaves the assembly as it is and skips the
            ' recompile.
            If Me.m_script.m_source.Equals(source, StringComparison.Ordinal) AndAlso Me.m_script.m_extra.Equals(extra, StringComparison.Ordinal) Then
                Exit Sub
            End If

            Me.m_script.m_source = source
            Me.m_script.m_extra = extra
            Me.m_assembly_expired = True

            ExpireSolution(True)
        End Sub

        Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
            m_script.Write(writer)
            Return MyBase.Write(writer)
        End Function

        Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
            'read script
            m_script.Read(reader)

            'update the component - even empty script has standard code in it
            If String.IsNullOrEmpty(m_script.m_source) Then
                ' An empty stored script is replaced by DefaultCode, so it is treated the same way
                ' as a new component.
                m_script.m_source = DefaultCode
            End If

            'Parameter definitions... ==================================================================
            'Clear the parameters, then add them again in the stored order.
            If reader.ChunkExists("InputCache") Then
                'Define parameters for this component and set it's input information
                Dim SaveOutput As New List(Of Kernel.IGH_Param)
                ' The message output is kept as the same object. All variable inputs and outputs
                ' are then rebuilt from their stored nicknames, in stored order, before
                ' MyBase.Read runs.
                SaveOutput.Add(Params.Output(0))
                Params.Output.Clear()
                Params.Output.AddRange(SaveOutput)

                Params.Input.Clear()

                'Load Input Params ====================================================================
                Dim c0 As GH_IO.Serialization.GH_IReader = reader.FindChunk("InputCache")
                If c0 IsNot Nothing Then
                    ' A Count of 0 leaves the component with no inputs.
                    Dim cnt As Integer = c0.GetInt32("Count")
                    For i As Integer = 0 To cnt - 1
                        Dim Param As String = c0.GetString("Param", i)
                        Dim var_param As IGH_Param = ConstructVariable(GH_VarParamSide.Input, Param)
                        Params.RegisterInputParam(var_param)
                    Next
                End If

                'Load Output Params ===================================================================
                Dim c1 As GH_IO.Serialization.GH_IReader = reader.FindChunk("OutputCache")
                If c1 IsNot Nothing Then
                    Dim cnt As Integer = c1.GetInt32("Count")
                    For i As Integer = 0 To cnt - 1
                        Dim Param As String = c1.GetString("Param", i)
                        Dim var_param = ConstructVariable(GH_VarParamSide.Output, Param)
                        Params.RegisterOutputParam(var_param)
                    Next
                End If

                'Update parameters ====================================================================
                Params.OnParametersChanged()
            End If

            'Set Expired
            m_assembly_expired = True
            Return MyBase.Read(reader)
        End Function

    End Class

End Namespace
