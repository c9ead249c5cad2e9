' Stand-in for the Karvonite object database (MP.Karvonite): an ObjectSpace keeping the objects added to it, with all they reach, in one library file.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Namespace MP.Karvonite

    Public Enum ExistingFileAction
        Overwrite
    End Enum

    ''' <summary>
    ''' The objects added are the roots; Save writes them and every object they reach (fields,
    ''' collections, shared references and cycles) to the library file, Open reads them back.
    ''' </summary>
    Public Class ObjectSpace
        Private ReadOnly modelNameField As String
        Private ReadOnly assemblyNameField As String
        Private fileNameField As String
        Private rootsField As New List(Of Object)

        Public Sub New(ByVal modelName As String, ByVal assemblyName As String)
            modelNameField = modelName
            assemblyNameField = assemblyName
        End Sub

        ''' <summary>
        ''' Writes an empty library, replacing any file at that path.
        ''' </summary>
        Public Sub CreateObjectLibrary(ByVal fileName As String, ByVal action As ExistingFileAction)
            WriteLibrary(fileName, New Object() {})
        End Sub

        ''' <summary>
        ''' Reads the library's objects; the file must exist and be a library.
        ''' </summary>
        Public Sub Open(ByVal fileName As String)
            Dim roots As Object()
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                roots = TryCast(NewFormatter().Deserialize(stream), Object())
            End Using
            If roots Is Nothing Then
                Throw New InvalidDataException(String.Format("{0} is not an object library.", fileName))
            End If
            rootsField = New List(Of Object)(roots)
            fileNameField = fileName
        End Sub

        Public Sub Add(ByVal obj As Object)
            If fileNameField Is Nothing Then Throw New InvalidOperationException("The object space is not open.")
            If Not rootsField.Any(Function(o) o Is obj) Then rootsField.Add(obj)
        End Sub

        Public Function OfType(Of T)() As IEnumerable(Of T)
            Return rootsField.OfType(Of T)().ToList()
        End Function

        ''' <summary>
        ''' Writes the present state of the roots' graph; the file is only replaced once the whole
        ''' graph has been written. Saves from two threads (the wizard's and a background import's)
        ''' take turns.
        ''' </summary>
        Public Sub Save()
            If fileNameField Is Nothing Then Throw New InvalidOperationException("The object space is not open.")
            SyncLock rootsField
                WriteLibrary(fileNameField, rootsField.ToArray())
            End SyncLock
        End Sub

        ''' <summary>
        ''' Lets go of the file and the objects; what was not saved is not written.
        ''' </summary>
        Public Sub Close()
            rootsField = New List(Of Object)
            fileNameField = Nothing
        End Sub

        Private Shared Sub WriteLibrary(ByVal fileName As String, ByVal roots As Object())
            Using buffer As New MemoryStream
                NewFormatter().Serialize(buffer, roots)
                File.WriteAllBytes(fileName, buffer.ToArray())
            End Using
        End Sub

        Private Shared Function NewFormatter() As BinaryFormatter
            Dim formatter As New BinaryFormatter
            formatter.SurrogateSelector = New ModelSurrogateSelector
            formatter.Binder = New LoadedAssemblyBinder
            formatter.Context = New StreamingContext(StreamingContextStates.File)
            Return formatter
        End Function

    End Class

End Namespace
