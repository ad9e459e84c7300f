Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LegacyScriptComponents.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to //This is a C# code template for defining a script input parameter at index $index
        '''
        '''//$prefix means that it has to be replaced with the name (not nickname) of the script component
        '''[DocumentationAttribute(&quot;Define a new $name&quot;)]
        '''$prefixInParam$name: $datatype $access;
        '''
        '''//Replace as indicated below
        '''//$name = a name given to the parameter. User (CamelCase), code (camelCase)
        '''//$datatype = CSharp datatype
        '''//$access =&gt; Item/List/Collection.
        '''//$prefix =&gt; &quot;var &quot; if $datatype wasn&apos;t specified, NULL if it was
        '''</summary>
        Friend ReadOnly Property CS_InputParam_Template() As String
            Get
                Return ResourceManager.GetString("CS_InputParam_Template", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to //This is a C# code template for defining a [CODE] script input parameter list at index $index
        '''
        '''//$prefix means that it has to be replaced with the name (not nickname) of the script component
        '''[DocumentationAttribute(&quot;Define a new $name&quot;)]
        '''$prefixInParam$name: $datatype [$length];
        '''
        '''//Replace as indicated below
        '''//$name = a name given to the parameter. User (CamelCase), code (camelCase)
        '''//$datatype = CSharp datatype
        '''//$length = the length of the list
        '''//$prefix =&gt; &quot;Grasshopper.Utility.Vector array for the list &quot; + $name; if it&apos;s a vector type, ([object] + $name; if it&apos;r an object type, NULL &lt;default behavior&gt; otherwise 
        '''</summary>
        Friend ReadOnly Property CS_InputParamList_Template() As String
            Get
                Return ResourceManager.GetString("CS_InputParamList_Template", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to //This is a C# code template for defining a script output parameter at index $index
        '''
        '''//$prefix means that it has to be replaced with the name (not nickname) of the script component
        '''[DocumentationAttribute(&quot;Define a new $name&quot;)]
        '''$prefixOutParam$name: $datatype;
        '''
        '''//Replace as indicated below
        '''//$name = a name given to the parameter. User (CamelCase), code (camelCase)
        '''//$datatype = CSharp datatype or &quot;var&quot; if it&apos;s a geometry one.
        '''//$prefix =&gt; &quot; = new &quot; if $datatype wasn&apos;t specified, NULL if it was
        '''</summary>
        Friend ReadOnly Property CS_OutputParam_Template() As String
            Get
                Return ResourceManager.GetString("CS_OutputParam_Template", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to //Default instantiation template for all script component, but Module
        '''
        '''//$name = the name of the script component, with no whitespace.
        '''//$prefix means that it has to be replaced with the name (not nickname) of the script component
        '''//$debug = a comma separated list of input parameters
        '''$prefix$name{
        '''    $debug
        '''}
        '''</summary>
        Friend ReadOnly Property CS_Script_Template() As String
            Get
                Return ResourceManager.GetString("CS_Script_Template", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LegacyCSComponent() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LegacyCSComponent", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LegacyVBComponent() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LegacyVBComponent", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LibraryIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LibraryIcon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &apos;This is a VB code template for defining a script input parameter at index $index
        '''
        '''&apos;$prefix means that it has to be replaced with the name (not nickname) of the script component
        '''&lt;DocumentationAttribute(&quot;Define a new $name&quot;)&gt; _
        '''$prefixInParam $name as $datatype $access
        '''
        '''&apos;Replace as indicated below
        '''&apos;$name = a name given to the parameter. User (CamelCase), code (camelCase)
        '''&apos;$datatype = VB.net datatype
        '''&apos;$access =&gt; Item/List/Collection.
        '''&apos;$prefix =&gt; &quot;Dim &quot; if $datatype wasn&apos;t specified, NULL if it was
        '''</summary>
        Friend ReadOnly Property VB_InputParam_Template() As String
            Get
                Return ResourceManager.GetString("VB_InputParam_Template", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &apos;This is a VB code template for defining a [CODE] script input parameter list at index $index
        '''
        '''&apos;$prefix means that it has to be replaced with the name (not nickname) of the script component
        '''&lt;DocumentationAttribute(&quot;Define a new $name&quot;)&gt; _
        '''$prefixInParam $name as $datatype($length)
        '''
        '''&apos;Replace as indicated below
        '''&apos;$name = a name given to the parameter. User (CamelCase), code (camelCase)
        '''&apos;$datatype = VB.net datatype
        '''&apos;$length = the length of the list
        '''&apos;$prefix =&gt; &quot;Dim &quot; + &quot;Grasshopper.Utility.Vector array for the list &quot; + $name; if it&apos;s a vector type, Dim  + [object] + $name; if it&apos;r an object type, &quot;dim&quot; &lt;default behavior&gt; otherwise 
        '''</summary>
        Friend ReadOnly Property VB_InputParamList_Template() As String
            Get
                Return ResourceManager.GetString("VB_InputParamList_Template", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &apos;This is a VB code template for defining a script output parameter at index $index
        '''
        '''&apos;$prefix means that it has to be replaced with the name (not nickname) of the script component
        '''&lt;DocumentationAttribute(&quot;Define a new $name&quot;)&gt; _
        '''$prefixOutParam $name as $datatype
        '''
        '''&apos;Replace as indicated below
        '''&apos;$name = a name given to the parameter. User (CamelCase), code (camelCase)
        '''&apos;$datatype = VB.net datatype or &quot;var&quot; if it&apos;s a geometry one.
        '''&apos;$prefix =&gt; &quot; = new &quot; if $datatype wasn&apos;t specified, NULL if it was
        '''</summary>
        Friend ReadOnly Property VB_OutputParam_Template() As String
            Get
                Return ResourceManager.GetString("VB_OutputParam_Template", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &apos;Default instantiation template for all script component, but Module
        '''
        '''&apos;$name = the name of the script component, with no whitespace.
        '''&apos;$prefix means that it has to be replaced with the name (not nickname) of the script component
        '''&apos;$debug = a comma separated list of input parameters
        '''Public Class $name
        '''Inherits $prefix
        '''
        '''#Region $name
        '''
        '''    $debug
        '''
        '''#End Region
        '''
        '''End Class
        '''</summary>
        Friend ReadOnly Property VB_Script_Template() As String
            Get
                Return ResourceManager.GetString("VB_Script_Template", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
