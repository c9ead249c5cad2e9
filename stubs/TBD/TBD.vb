' Stand-in for the host program's building-file library (TBD): reads a building file in the plain text format described in README.md.
Imports System.Globalization
Imports TextFormat.TextLines

Namespace TBD

    ''' <summary>
    ''' A building file. openReadOnly reads the file; the building, its zones, surfaces and design
    ''' days are then reached through Building.
    ''' </summary>
    Public Class TBDDocument
        Private BuildingField As Building

        Public ReadOnly Property Building As Building
            Get
                Return BuildingField
            End Get
        End Property

        ''' <summary>
        ''' Reads the file. Returns False when the file cannot be read; a line that does not follow
        ''' the format throws an InvalidDataException naming the file and the line.
        ''' </summary>
        Public Function openReadOnly(ByVal path As String) As Boolean
            Dim lines() As String = ReadLines(path)
            If lines Is Nothing Then Return False
            BuildingField = Building.Parse(lines, path)
            Return True
        End Function
    End Class

    Public Class TBDDocumentClass
        Inherits TBDDocument
    End Class

    Public Class Building
        Private ZonesField As New List(Of zone)
        Private SpecsField As New List(Of SurfaceOutputSpec)
        Private HeatingDaysField As New List(Of HeatingDesignDay)
        Private CoolingDaysField As New List(Of CoolingDesignDay)

        ''' <summary>Zones from index 0; Nothing past the last.</summary>
        Public Function GetZone(ByVal index As Integer) As zone
            Return ItemAt(ZonesField, index)
        End Function

        ''' <summary>Surface output specifications from index 0; Nothing past the last.</summary>
        Public Function GetSurfaceOutputSpec(ByVal index As Integer) As SurfaceOutputSpec
            Return ItemAt(SpecsField, index)
        End Function

        ''' <summary>Heating design days from index 0; Nothing past the last.</summary>
        Public Function GetHeatingDesignDay(ByVal index As Integer) As HeatingDesignDay
            Return ItemAt(HeatingDaysField, index)
        End Function

        ''' <summary>Cooling design days from index 0; Nothing past the last.</summary>
        Public Function GetCoolingDesignDay(ByVal index As Integer) As CoolingDesignDay
            Return ItemAt(CoolingDaysField, index)
        End Function

        Friend Shared Function ItemAt(Of T As Class)(ByVal list As List(Of T), ByVal index As Integer) As T
            If index < 0 OrElse index >= list.Count Then Return Nothing
            Return list(index)
        End Function

        ''' <summary>
        ''' Builds the building from the lines of a building file. Zones must be defined above the
        ''' lines that name them, and surface lines belong to the outputspec line above them.
        ''' </summary>
        Friend Shared Function Parse(ByVal lines() As String, ByVal path As String) As Building
            Dim b As New Building
            Dim byId As New Dictionary(Of String, zone)
            Dim spec As SurfaceOutputSpec = Nothing
            ForEachLine(lines, path, _
                Sub(n, keyword, rest)
                    Dim f() As String = Fields(rest)
                    Select Case keyword.ToLowerInvariant()
                        Case "zone"
                            Need(f, 4, 5)
                            CheckZoneId(f(0), byId.ContainsKey(f(0)))
                            Dim z As New zone(f(0), f(1), Num(f(2)), Num(f(3)), If(f.Length > 4, YesNo(f(4)), True))
                            byId.Add(z.GUID, z)
                            b.ZonesField.Add(z)
                        Case "ic"
                            Need(f, 4, 4)
                            ZoneOf(byId, f(0)).AddIC(New InternalCondition(f(1), Num(f(2)), Num(f(3))))
                        Case "zonegroup"
                            If f.Length < 2 Then Throw New FormatException("a zone group needs a name and at least one zone id")
                            Dim g As New ZoneGroup(f(0))
                            For i As Integer = 1 To f.Length - 1
                                ZoneOf(byId, f(i)).AddZoneGroup(g)
                            Next
                        Case "outputspec"
                            Need(f, 3, 3)
                            spec = New SurfaceOutputSpec(f(0), If(YesNo(f(1)), -1, 0), If(YesNo(f(2)), -1, 0))
                            b.SpecsField.Add(spec)
                        Case "surface"
                            Need(f, 3, 4)
                            If spec Is Nothing Then Throw New FormatException("a surface line must follow an outputspec line")
                            Dim element As buildingElement = Nothing
                            If f.Length > 3 AndAlso f(3) <> "" Then element = New buildingElement(f(3))
                            spec.AddSurface(New zoneSurface(ZoneOf(byId, f(0)), Integer.Parse(f(1), NumberStyles.Integer, CultureInfo.InvariantCulture), Num(f(2)), element))
                        Case "heatingdesignday"
                            Need(f, 1, 1)
                            b.HeatingDaysField.Add(New HeatingDesignDay(f(0)))
                        Case "coolingdesignday"
                            Need(f, 1, 1)
                            b.CoolingDaysField.Add(New CoolingDesignDay(f(0)))
                        Case Else
                            Throw New FormatException("unknown keyword '" & keyword & "'")
                    End Select
                End Sub)
            Return b
        End Function

        Private Shared Function Num(ByVal s As String) As Double
            Dim d As Double
            If Not Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Throw New FormatException("'" & s & "' is not a number")
            Return d
        End Function

        Private Shared Function YesNo(ByVal s As String) As Boolean
            Select Case s.ToLowerInvariant()
                Case "yes", "1" : Return True
                Case "no", "0" : Return False
            End Select
            Throw New FormatException("'" & s & "' is not yes or no")
        End Function

        Private Shared Function ZoneOf(ByVal byId As Dictionary(Of String, zone), ByVal id As String) As zone
            If Not byId.ContainsKey(id) Then Throw New FormatException("no zone with id " & id & " is defined above this line")
            Return byId(id)
        End Function
    End Class

    Public Class zone
        Inherits NamedItem

        Private GUIDField As String
        Private VolumeField As Double
        Private FloorAreaField As Double
        Private OutputField As Integer
        Private ICsField As New List(Of InternalCondition)
        Private GroupsField As New List(Of ZoneGroup)

        Friend Sub New(ByVal id As String, ByVal zoneName As String, ByVal zoneVolume As Double, ByVal zoneFloorArea As Double, ByVal isOutput As Boolean)
            MyBase.New(zoneName)
            GUIDField = id
            VolumeField = zoneVolume
            FloorAreaField = zoneFloorArea
            OutputField = If(isOutput, -1, 0)
        End Sub

        Public ReadOnly Property GUID As String
            Get
                Return GUIDField
            End Get
        End Property

        ''' <summary>Volume in m³.</summary>
        Public ReadOnly Property volume As Double
            Get
                Return VolumeField
            End Get
        End Property

        ''' <summary>Floor area in m².</summary>
        Public ReadOnly Property floorArea As Double
            Get
                Return FloorAreaField
            End Get
        End Property

        ''' <summary>-1 when the zone is written to the results, 0 when not.</summary>
        Public ReadOnly Property output As Integer
            Get
                Return OutputField
            End Get
        End Property

        ''' <summary>Internal conditions from index 0; Nothing past the last.</summary>
        Public Function GetIC(ByVal index As Integer) As InternalCondition
            Return Building.ItemAt(ICsField, index)
        End Function

        ''' <summary>Upper temperature limit (°C) of the zone's first internal condition.</summary>
        Public Function GetUpperLimitForDeltaT() As Double
            Return ICsField(0).upperLimit
        End Function

        ''' <summary>Lower temperature limit (°C) of the zone's first internal condition.</summary>
        Public Function GetLowerLimitForDeltaT() As Double
            Return ICsField(0).lowerLimit
        End Function

        ''' <summary>The zone groups this zone belongs to, from index 0; Nothing past the last.</summary>
        Public Function GetZoneGroup(ByVal index As Integer) As ZoneGroup
            Return Building.ItemAt(GroupsField, index)
        End Function

        Public Function GetZoneGroupCount() As Integer
            Return GroupsField.Count
        End Function

        Friend Sub AddIC(ByVal ic As InternalCondition)
            ICsField.Add(ic)
        End Sub

        Friend Sub AddZoneGroup(ByVal g As ZoneGroup)
            If Not GroupsField.Contains(g) Then GroupsField.Add(g)
        End Sub
    End Class

    Public Class InternalCondition
        Inherits NamedItem

        Private UpperField As Double
        Private LowerField As Double

        Friend Sub New(ByVal icName As String, ByVal upper As Double, ByVal lower As Double)
            MyBase.New(icName)
            UpperField = upper
            LowerField = lower
        End Sub

        Public ReadOnly Property upperLimit As Double
            Get
                Return UpperField
            End Get
        End Property

        Public ReadOnly Property lowerLimit As Double
            Get
                Return LowerField
            End Get
        End Property
    End Class

    ''' <summary>
    ''' What the named parts of a building have: the name read from the file.
    ''' </summary>
    Public MustInherit Class NamedItem
        Private NameField As String

        Friend Sub New(ByVal itemName As String)
            NameField = itemName
        End Sub

        Public ReadOnly Property name As String
            Get
                Return NameField
            End Get
        End Property
    End Class

    Public Class ZoneGroup
        Inherits NamedItem

        Friend Sub New(ByVal groupName As String)
            MyBase.New(groupName)
        End Sub
    End Class

    ''' <summary>
    ''' A set of surfaces with the results asked for them: solarGain and dryBulbTemp are -1 when
    ''' asked for and 0 when not.
    ''' </summary>
    Public Class SurfaceOutputSpec
        Inherits NamedItem

        Private SolarGainField As Integer
        Private DryBulbTempField As Integer
        Private SurfacesField As New List(Of zoneSurface)

        Friend Sub New(ByVal specName As String, ByVal solar As Integer, ByVal dryBulb As Integer)
            MyBase.New(specName)
            SolarGainField = solar
            DryBulbTempField = dryBulb
        End Sub

        Public ReadOnly Property solarGain As Integer
            Get
                Return SolarGainField
            End Get
        End Property

        Public ReadOnly Property dryBulbTemp As Integer
            Get
                Return DryBulbTempField
            End Get
        End Property

        ''' <summary>Surfaces from index 0; Nothing past the last.</summary>
        Public Function GetSurface(ByVal index As Integer) As zoneSurface
            Return Building.ItemAt(SurfacesField, index)
        End Function

        Friend Sub AddSurface(ByVal s As zoneSurface)
            SurfacesField.Add(s)
        End Sub
    End Class

    Public Class zoneSurface
        Private ZoneField As zone
        Private NumberField As Integer
        Private AreaField As Double
        Private ElementField As buildingElement

        Friend Sub New(ByVal owner As zone, ByVal surfaceNumber As Integer, ByVal surfaceArea As Double, ByVal element As buildingElement)
            ZoneField = owner
            NumberField = surfaceNumber
            AreaField = surfaceArea
            ElementField = element
        End Sub

        Public ReadOnly Property zone As zone
            Get
                Return ZoneField
            End Get
        End Property

        Public ReadOnly Property number As Integer
            Get
                Return NumberField
            End Get
        End Property

        ''' <summary>Area in m².</summary>
        Public ReadOnly Property area As Double
            Get
                Return AreaField
            End Get
        End Property

        ''' <summary>The surface's building element, or Nothing when the file names none.</summary>
        Public ReadOnly Property buildingElement As buildingElement
            Get
                Return ElementField
            End Get
        End Property
    End Class

    Public Class buildingElement
        Inherits NamedItem

        Friend Sub New(ByVal elementName As String)
            MyBase.New(elementName)
        End Sub
    End Class

    Public Class HeatingDesignDay
        Inherits NamedItem

        Friend Sub New(ByVal dayName As String)
            MyBase.New(dayName)
        End Sub
    End Class

    Public Class CoolingDesignDay
        Inherits NamedItem

        Friend Sub New(ByVal dayName As String)
            MyBase.New(dayName)
        End Sub
    End Class

End Namespace
