' Stand-in for the CAD host's user interface (namespace Grasshopper.GUI): plain Windows Forms that
' do what the plug-in asks of them. It is not the host; see the README.
Imports Grasshopper.Kernel

Namespace Grasshopper.GUI
  ''' <summary>
  ''' Empty in this stub, unlike the host's canvas mouse event, which carries the pressed button and
  ''' the click location.
  ''' </summary>
  Public Class GH_CanvasMouseEvent
  End Class

  ''' <summary>
  ''' Both methods here have empty bodies, so this stub never attaches or resets a cursor on a
  ''' canvas, unlike the host, which changes the canvas cursor by name.
  ''' </summary>
  Public Class GH_CursorServer
    Public Sub AttachCursor(canvas As Canvas.GH_Canvas, name As String)
    End Sub
    Public Sub ResetCursor(canvas As Canvas.GH_Canvas)
    End Sub
  End Class

  Public NotInheritable Class GH_FontServer
    Public Shared Function NewFont(font As Font, style As FontStyle) As Font
      Return New Font(font, style)
    End Function
  End Class

  Public NotInheritable Class GH_WindowsFormUtil
    Public Shared Sub CenterFormOnCursor(form As Form, limitToScreen As Boolean)
      form.StartPosition = FormStartPosition.Manual
      form.Location = New Point(Math.Max(0, Cursor.Position.X - form.Width \ 2), Math.Max(0, Cursor.Position.Y - form.Height \ 2))
    End Sub
  End Class

  ''' <summary>Adds, removes and renames the variable parameters of one side of a component.</summary>
  Public Class GH_VariableParameterManager
    Private ReadOnly m_owner As GH_Component
    Private ReadOnly m_side As GH_VarParamSide
    Public Property NameConstructor As GH_StringPattern

    Public Sub New(owner As GH_Component, side As GH_VarParamSide)
      m_owner = owner
      m_side = side
      Component.ManagerConstructed(side, Me)
    End Sub

    Private ReadOnly Property Component As IGH_VarParamComponent
      Get
        Return DirectCast(m_owner, IGH_VarParamComponent)
      End Get
    End Property
    Private ReadOnly Property List As List(Of IGH_Param)
      Get
        Return If(m_side = GH_VarParamSide.Input, m_owner.Params.Input, m_owner.Params.Output)
      End Get
    End Property

    Private Function Modified() As Boolean
      Component.ParametersModified(m_side)
      m_owner.Params.OnParametersChanged()
      Return True
    End Function

    Public Function AddParameter(index As Integer) As IGH_Param
      Dim e As New GH_VarParamEventArgs(m_side, index)
      If Not Component.IsVariableParam(e) Then Return Nothing
      Dim param = Component.ConstructVariable(e)
      If param Is Nothing Then Return Nothing
      If NameConstructor IsNot Nothing Then param.NickName = NameConstructor.FirstUnused(List.Select(Function(p) p.NickName).ToList())
      List.Insert(index, param)
      Modified()
      Return param
    End Function

    Public Function RemoveParameter(index As Integer) As Boolean
      If Not Component.IsVariableParam(New GH_VarParamEventArgs(m_side, index)) Then Return False
      List.RemoveAt(index)
      Return Modified()
    End Function

    Public Function RenameParameter(index As Integer, nickname As String) As Boolean
      If Not Component.IsVariableParam(New GH_VarParamEventArgs(m_side, index)) Then Return False
      List(index).NickName = nickname
      Return Modified()
    End Function
  End Class
End Namespace

Namespace Grasshopper.GUI.Canvas
  ''' <summary>
  ''' The host's enum also has Capture and Release members, which this stub leaves out.
  ''' </summary>
  Public Enum GH_ObjectResponse
    Ignore
    Handled
  End Enum
  ''' <summary>
  ''' An empty class in this stub, whereas the host's canvas is a Windows Forms control that draws
  ''' the document.
  ''' </summary>
  Public Class GH_Canvas
  End Class
End Namespace

Namespace Grasshopper.GUI.HTML
  Public Class GH_HtmlFormatter
    Public Property Title As String
    Public Property Description As String
    Public Property ContactURI As String
    Private ReadOnly m_remarks As New List(Of String)
    Public Sub AddRemark(text As String)
      m_remarks.Add(text)
    End Sub
    Public Function HtmlFormat() As String
      Dim sb As New Text.StringBuilder
      sb.AppendFormat("<html><head><title>{0}</title></head><body><h1>{0}</h1><p>{1}</p>", Title, Description)
      For Each remark In m_remarks
        sb.AppendFormat("<p>{0}</p>", remark)
      Next
      sb.AppendFormat("<p><a href=""mailto:{0}"">{0}</a></p></body></html>", ContactURI)
      Return sb.ToString()
    End Function
  End Class
End Namespace

Namespace Grasshopper.GUI.Script
  Public Enum GH_ScriptLanguage
    NONE
    VB
    CSharp
  End Enum

  Public Class GH_CustomReference
    Public Property Location As String
    Public Property Assembly As Reflection.Assembly
    Public Sub New()
    End Sub
    Public Sub New(location As String, assembly As Reflection.Assembly)
      Me.Location = location
      Me.Assembly = assembly
    End Sub
  End Class

  ''' <summary>Source code as blocks of lines; a run of lines with the same read-only flag is one block.</summary>
  Public Class GH_CodeBlocks
    Public ReadOnly Property Blocks As New List(Of KeyValuePair(Of Boolean, List(Of String)))

    Public Sub Add(line As String, [readOnly] As Boolean)
      If Blocks.Count = 0 OrElse Blocks(Blocks.Count - 1).Key <> [readOnly] Then
        Blocks.Add(New KeyValuePair(Of Boolean, List(Of String))([readOnly], New List(Of String)))
      End If
      Blocks(Blocks.Count - 1).Value.Add(line)
    End Sub

    ''' <summary>The lines of the index-th editable block, or Nothing.</summary>
    Public Function GetMutableCodeBlock(index As Integer) As List(Of String)
      Dim mutable = Blocks.Where(Function(b) Not b.Key).ToList()
      If index < 0 OrElse index >= mutable.Count Then Return Nothing
      Return mutable(index).Value
    End Function

    Public Shared Function StringSplit(separator As String, text As String) As String()
      Return text.Split(New String() {separator}, StringSplitOptions.None)
    End Function
  End Class

  ''' <summary>The code editor: read-only blocks as context, editable blocks in text boxes.</summary>
  Public Class GH_ScriptEditor
    Inherits Form
    Public Event SourceCodeChanged(sender As GH_ScriptEditor)
    Private m_blocks As GH_CodeBlocks
    Private ReadOnly m_panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .AutoScroll = True, .WrapContents = False}
    Public ReadOnly Property EditBoxes As New List(Of TextBox)
    Public ReadOnly Property References As New List(Of GH_CustomReference)
    Public ReadOnly Property OkButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}

    Public Sub New(language As GH_ScriptLanguage)
      Text = language.ToString() & " script editor"
      Size = New Size(720, 560)
      Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
      Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
      AddHandler cancel.Click, Sub() Close()
      AddHandler OkButton.Click, Sub() Accept()
      buttons.Controls.Add(cancel)
      buttons.Controls.Add(OkButton)
      Controls.Add(m_panel)
      Controls.Add(buttons)
    End Sub

    Public Sub RegisterAssemblies(references As List(Of GH_CustomReference))
      Me.References.AddRange(references)
    End Sub

    Public Sub SetSourceCode(blocks As GH_CodeBlocks)
      m_blocks = blocks
      m_panel.Controls.Clear()
      EditBoxes.Clear()
      Dim mono As New Font(FontFamily.GenericMonospace, 9.0F)
      For Each block In blocks.Blocks
        Dim box As New TextBox With {.Multiline = True, .ReadOnly = block.Key, .Font = mono, .Width = 680, .WordWrap = False,
                                     .Text = String.Join(Environment.NewLine, block.Value),
                                     .Height = Math.Max(1, block.Value.Count) * mono.Height + 8}
        If block.Key Then
          box.BackColor = SystemColors.Control
        Else
          box.Height += 3 * mono.Height
          EditBoxes.Add(box)
        End If
        m_panel.Controls.Add(box)
      Next
    End Sub

    Public Sub FocusOnSource()
      If EditBoxes.Count > 0 Then EditBoxes(0).Select()
    End Sub

    Public Function GetSourceCode() As GH_CodeBlocks
      Return m_blocks
    End Function

    Private Sub Accept()
      For i = 0 To EditBoxes.Count - 1
        Dim lines = m_blocks.GetMutableCodeBlock(i)
        lines.Clear()
        lines.AddRange(GH_CodeBlocks.StringSplit(Environment.NewLine, EditBoxes(i).Text.Replace(vbCrLf, vbLf).Replace(vbLf, Environment.NewLine)))
      Next
      RaiseEvent SourceCodeChanged(Me)
    End Sub
  End Class

  ''' <summary>A dialog that lists assembly paths; the user adds and removes them.</summary>
  Public Class GH_AssemblyBrowser
    Inherits Form
    Private ReadOnly m_original As New List(Of String)
    Public ReadOnly Property PathList As New ListBox With {.Dock = DockStyle.Fill, .SelectionMode = SelectionMode.MultiExtended}

    Public Sub New()
      Text = "Referenced Assemblies"
      Size = New Size(520, 320)
      Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
      Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
      Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
      Dim add As New Button With {.Text = "Add…"}
      Dim remove As New Button With {.Text = "Remove"}
      AddHandler add.Click, AddressOf AddClicked
      AddHandler remove.Click, Sub()
                                 For Each item In PathList.SelectedItems.Cast(Of Object)().ToList()
                                   PathList.Items.Remove(item)
                                 Next
                               End Sub
      buttons.Controls.AddRange(New Control() {cancel, ok, remove, add})
      AcceptButton = ok
      CancelButton = cancel
      Controls.Add(PathList)
      Controls.Add(buttons)
    End Sub

    Private Sub AddClicked(sender As Object, e As EventArgs)
      Using dialog As New OpenFileDialog With {.Filter = "Assemblies (*.dll)|*.dll|All files (*.*)|*.*", .Multiselect = True}
        If dialog.ShowDialog(Me) = DialogResult.OK Then AddAssemblies(dialog.FileNames)
      End Using
    End Sub

    Public Sub AddAssemblies(paths As IEnumerable(Of String))
      If paths Is Nothing Then Return
      For Each path In paths
        If Not PathList.Items.Contains(path) Then PathList.Items.Add(path)
        If Not Visible Then m_original.Add(path)
      Next
    End Sub

    Public ReadOnly Property Assemblies As List(Of String)
      Get
        Return PathList.Items.Cast(Of String)().ToList()
      End Get
    End Property

    Public Function AssembliesChanged() As Boolean
      Return Not Assemblies.SequenceEqual(m_original)
    End Function
  End Class
End Namespace
