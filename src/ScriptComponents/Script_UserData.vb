Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Text
Imports System.CodeDom.Compiler
Imports Grasshopper.Kernel.Parameters.Hints
Imports Grasshopper.GUI.HTML
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Script
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Expressions
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.Geometry


Namespace ScriptComponents

    ''' <summary>
    ''' Holds the script's main source, extra source and referenced assembly paths, and persists
    ''' them through GH_IO. The constructor creates m_ref_assemblies and Read only clears it, so the
    ''' list is never Nothing after construction.
    ''' </summary>
    Public Class Script_UserData
        Implements GH_IO.GH_ISerializable

        Public m_source As String
        Public m_extra As String
        Public m_ref_assemblies As List(Of String)

        Public Sub New()
            m_ref_assemblies = New List(Of String)
        End Sub

        ''' <summary>
        ''' An empty or Nothing source is not written at all, and Read maps its absence back to an
        ''' empty string. References are stored as a count followed by indexed "Reference" items.
        ''' </summary>
        Public Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean Implements GH_IO.GH_ISerializable.Write
            If Not String.IsNullOrEmpty(m_source) Then
                writer.SetString("ScriptSource", m_source)
            End If

            If Not String.IsNullOrEmpty(m_extra) Then
                writer.SetString("AdditionalSource", m_extra)
            End If

            writer.SetInt32("ReferenceCount", m_ref_assemblies.Count)
            For i As Integer = 0 To m_ref_assemblies.Count - 1
                Dim assembly_name As String = m_ref_assemblies(i)
                writer.SetString("Reference", i, assembly_name)
            Next

            Return True
        End Function

        Public Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean Implements GH_IO.GH_ISerializable.Read
            If (reader.ItemExists("ScriptSource")) Then
                m_source = reader.GetString("ScriptSource")
            ElseIf (reader.ChunkExists("UserCode")) Then
                m_source = reader.FindChunk("UserCode").GetString("Source")
            Else
                m_source = String.Empty
            End If
            If reader.ItemExists("AdditionalSource") Then
                m_extra = reader.GetString("AdditionalSource")
            Else
                m_extra = String.Empty
            End If

            ' Clearing first stops Read from appending to references from earlier state. If no
            ' count is stored, the list stays empty.
            m_ref_assemblies.Clear()
            If reader.ItemExists("ReferenceCount") Then
                Dim ac As Integer = reader.GetInt32("ReferenceCount")
                For i As Integer = 0 To ac - 1
                    m_ref_assemblies.Add(reader.GetString("Reference", i))
                Next
            End If

            Return True
        End Function

    End Class

    ''' <summary>
    ''' Canvas attributes for a generic script component. A double-click opens the owner's source
    ''' editor and reports the event as handled. The Owner must be a
    ''' Component_LegacySDK_GenericScript, or the cast fails.
    ''' </summary>
    Public Class DotNET_GenericScript_Component_Attributes
        Inherits Grasshopper.Kernel.Attributes.GH_ComponentAttributes

        Public Sub New(comp As Component_LegacySDK_GenericScript)
            MyBase.New(comp)
        End Sub

        Public Overrides Function RespondToMouseDoubleClick(ByVal sender As Grasshopper.GUI.Canvas.GH_Canvas, ByVal e As Grasshopper.GUI.GH_CanvasMouseEvent) As Grasshopper.GUI.Canvas.GH_ObjectResponse
            Dim component As Component_LegacySDK_GenericScript = CType(Owner, Component_LegacySDK_GenericScript)
            component.DisplaySourceEditor()

            Return Grasshopper.GUI.Canvas.GH_ObjectResponse.Handled
        End Function
    End Class

End Namespace
