' Stand-in for the host program's results-file library (TSD): reads and saves a results file in the plain text format described in README.md.
Imports System.IO
Imports TextFormat.TextLines

Namespace TSD

    ''' <summary>
    ''' A results file. open or openReadOnly reads it; save writes the building path back into the
    ''' file and leaves every other line as it was.
    ''' </summary>
    Public Class TSDDocument
        Private PathField As String
        Private LinesField As List(Of String)
        Private BuildingLineField As Integer
        Private ReadOnlyField As Boolean
        Private SimulationDataField As SimulationData

        Public Function open(ByVal path As String) As Boolean
            Return Read(path, False)
        End Function

        Public Function openReadOnly(ByVal path As String) As Boolean
            Return Read(path, True)
        End Function

        Public ReadOnly Property SimulationData As SimulationData
            Get
                Return SimulationDataField
            End Get
        End Property

        ''' <summary>
        ''' Writes the building line back when the building path was changed. A building path inside
        ''' the results file's folder or below it is written relative to that folder.
        ''' </summary>
        Public Sub save()
            If PathField Is Nothing Then Throw New InvalidOperationException("No results file is open.")
            If ReadOnlyField Then Throw New InvalidOperationException("The results file " & PathField & " was opened read-only.")
            If Not SimulationDataField.Changed Then Return
            Dim line As String = "building " & SimulationDataField.RelativeBuildingPath()
            If BuildingLineField < 0 Then
                LinesField.Insert(0, line)
                BuildingLineField = 0
            Else
                LinesField(BuildingLineField) = line
            End If
            File.WriteAllLines(PathField, LinesField.ToArray())
            SimulationDataField.Saved()
        End Sub

        Public Sub close()
            PathField = Nothing
            LinesField = Nothing
            SimulationDataField = Nothing
        End Sub

        ''' <summary>
        ''' Returns False when the file cannot be read; a line that does not follow the format
        ''' throws an InvalidDataException naming the file and the line.
        ''' </summary>
        Private Function Read(ByVal path As String, ByVal asReadOnly As Boolean) As Boolean
            Dim lines() As String = ReadLines(path)
            If lines Is Nothing Then Return False
            Dim folder As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(path))
            Dim data As New BuildingData
            Dim buildingText As String = Nothing
            Dim buildingLine As Integer = -1
            Dim ids As New HashSet(Of String)
            ForEachLine(lines, path, _
                Sub(n, keyword, rest)
                    Select Case keyword.ToLowerInvariant()
                        Case "building"
                            If buildingLine >= 0 Then Throw New FormatException("the building file is named twice")
                            If rest = "" Then Throw New FormatException("the building line names no file")
                            buildingText = rest
                            buildingLine = n
                        Case "zonedata"
                            Dim f() As String = Fields(rest)
                            Need(f, 2, 2)
                            CheckZoneId(f(0), ids.Contains(f(0)))
                            ids.Add(f(0))
                            data.Add(New ZoneData(f(0), f(1)))
                        Case Else
                            Throw New FormatException("unknown keyword '" & keyword & "'")
                    End Select
                End Sub)
            If buildingText Is Nothing Then Throw New InvalidDataException(path & ": no building line names the building file")
            PathField = path
            LinesField = New List(Of String)(lines)
            BuildingLineField = buildingLine
            ReadOnlyField = asReadOnly
            SimulationDataField = New SimulationData(folder, buildingText, data)
            Return True
        End Function
    End Class

    Public Class SimulationData
        Private FolderField As String
        Private BuildingPathField As String
        Private WrittenPathField As String
        Private BuildingDataField As BuildingData

        Friend Sub New(ByVal folder As String, ByVal buildingText As String, ByVal data As BuildingData)
            FolderField = folder
            BuildingPathField = Path.GetFullPath(Path.Combine(folder, buildingText))
            WrittenPathField = BuildingPathField
            BuildingDataField = data
        End Sub

        ''' <summary>
        ''' The building file's full path; a relative path in the file is taken from the results
        ''' file's folder.
        ''' </summary>
        Public Property buildingPath As String
            Get
                Return BuildingPathField
            End Get
            Set(ByVal value As String)
                BuildingPathField = Path.GetFullPath(Path.Combine(FolderField, value))
            End Set
        End Property

        Public Function GetBuildingData() As BuildingData
            Return BuildingDataField
        End Function

        Friend ReadOnly Property Changed As Boolean
            Get
                Return BuildingPathField <> WrittenPathField
            End Get
        End Property

        Friend Sub Saved()
            WrittenPathField = BuildingPathField
        End Sub

        Friend Function RelativeBuildingPath() As String
            Dim prefix As String = FolderField.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            If BuildingPathField.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
                Return BuildingPathField.Substring(prefix.Length)
            End If
            Return BuildingPathField
        End Function
    End Class

    Public Class BuildingData
        Private ZonesField As New List(Of ZoneData)

        ''' <summary>The zones in the results, from index 1; Nothing for 0 and past the last.</summary>
        Public Function GetZoneData(ByVal index As Integer) As ZoneData
            If index < 1 OrElse index > ZonesField.Count Then Return Nothing
            Return ZonesField(index - 1)
        End Function

        Friend Sub Add(ByVal z As ZoneData)
            ZonesField.Add(z)
        End Sub
    End Class

    Public Class ZoneData
        Private GUIDField As String
        Private NameField As String

        Friend Sub New(ByVal id As String, ByVal zoneName As String)
            GUIDField = id
            NameField = zoneName
        End Sub

        ''' <summary>The id of the zone in the building file.</summary>
        Public ReadOnly Property zoneGUID As String
            Get
                Return GUIDField
            End Get
        End Property

        Public ReadOnly Property name As String
            Get
                Return NameField
            End Get
        End Property
    End Class

End Namespace
