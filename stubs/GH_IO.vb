' Stand-in for the CAD host's file layer (namespace GH_IO): one in-memory chunk of named items and
' child chunks. It is not the host's file format; see the README.
Namespace GH_IO
  ''' <summary>
  ''' Holds one in-memory tree of named values. Plain items sit in one dictionary, indexed strings
  ''' sit there under the combined key name(index), and child chunks sit in a second dictionary.
  ''' Writing a name again replaces the earlier item or chunk.
  ''' </summary>
  Public Interface GH_ISerializable
    Function Write(writer As Serialization.GH_IWriter) As Boolean
    Function Read(reader As Serialization.GH_IReader) As Boolean
  End Interface
End Namespace

Namespace GH_IO.Serialization
  Public Interface GH_IWriter
    Sub SetString(name As String, value As String)
    Sub SetString(name As String, index As Integer, value As String)
    Sub SetInt32(name As String, value As Integer)
    Function CreateChunk(name As String) As GH_IWriter
  End Interface

  Public Interface GH_IReader
    Function ItemExists(name As String) As Boolean
    Function GetString(name As String) As String
    Function GetString(name As String, index As Integer) As String
    Function GetInt32(name As String) As Integer
    Function ChunkExists(name As String) As Boolean
    Function FindChunk(name As String) As GH_IReader
  End Interface

  Public Class GH_Chunk
    Implements GH_IWriter, GH_IReader
    Private ReadOnly m_items As New Dictionary(Of String, Object)
    Private ReadOnly m_chunks As New Dictionary(Of String, GH_Chunk)

    Private Shared Function Key(name As String, index As Integer) As String
      Return name & "(" & index & ")"
    End Function

    Public Sub SetString(name As String, value As String) Implements GH_IWriter.SetString
      m_items(name) = value
    End Sub
    Public Sub SetString(name As String, index As Integer, value As String) Implements GH_IWriter.SetString
      m_items(Key(name, index)) = value
    End Sub
    Public Sub SetInt32(name As String, value As Integer) Implements GH_IWriter.SetInt32
      m_items(name) = value
    End Sub
    Public Function CreateChunk(name As String) As GH_IWriter Implements GH_IWriter.CreateChunk
      Dim chunk As New GH_Chunk
      m_chunks(name) = chunk
      Return chunk
    End Function

    Public Function ItemExists(name As String) As Boolean Implements GH_IReader.ItemExists
      Return m_items.ContainsKey(name)
    End Function
    Public Function GetString(name As String) As String Implements GH_IReader.GetString
      Return CStr(m_items(name))
    End Function
    Public Function GetString(name As String, index As Integer) As String Implements GH_IReader.GetString
      Return CStr(m_items(Key(name, index)))
    End Function
    Public Function GetInt32(name As String) As Integer Implements GH_IReader.GetInt32
      Return CInt(m_items(name))
    End Function
    Public Function ChunkExists(name As String) As Boolean Implements GH_IReader.ChunkExists
      Return m_chunks.ContainsKey(name)
    End Function
    Public Function FindChunk(name As String) As GH_IReader Implements GH_IReader.FindChunk
      Dim chunk As GH_Chunk = Nothing
      Return If(m_chunks.TryGetValue(name, chunk), chunk, Nothing)
    End Function
  End Class
End Namespace
