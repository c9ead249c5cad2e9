' Defines the electrical group, which can point to a fuel source. It adds itself to a TPD plant
' room, reads back hourly demand, and saves its fuel source and export flag to XML. Export is
' skipped through this class's own AlreadyExported flag, not through a circuit. Export stores the
' TPD object that GetResults later casts, so Export must come first.
Imports tas.TPD
Imports TasConv
Imports TasShared
Imports System.Resources

Public Class ElecGroup
    Inherits BaseGroup
    Private rm As ResourceManager = My.Resources.ResourceManager
    Public Sub New()
        MyBase.New()
        Name = rm.GetString("LBL_NewElectricalGroup")
        TypeField = 64
    End Sub

    Private FuelSourceField As FuelSource = Nothing
    Public Property FuelSource() As FuelSource
        Get
            Return FuelSourceField
        End Get
        Set(ByVal Value As FuelSource)
            FuelSourceField = Value
        End Set
    End Property
    Public Overrides Function Clone() As BaseGroup
        Dim d As New ElecGroup
        ' The copy takes only GUID, Name and TPDxID, so its fuel source and AlreadyExported keep
        ' their defaults.
        d.GUID = GUID
        d.Name = Name
        d.TPDxID = TPDxID
        Return d
    End Function
    Public AlreadyExported As Boolean = False
    Public Overrides Function Export(ByVal plnt As TPD.PlantRoom) As Object
        If AlreadyExported Then
            Return TPDObject
        End If
        Dim e As TPD.ElectricalGroup = CType(plnt, TPD.IPlantRoom).AddElectricalGroup
        With e
            .Name = Name
            ' The link is made only when the fuel source exists and already has a TPD object, so
            ' that source must be exported before this group. Only slot 1 is set.
            If FuelSource IsNot Nothing AndAlso FuelSource.TPDObject IsNot Nothing Then
                .SetFuelSource(1, FuelSource.TPDObject)
            End If
            ' GUID comes from the newly added TPD group.
            GUID = .GUID
        End With
        TPDObject = e
        Return e
    End Function
    Public Overrides Function GetResults() As Object
        Dim eg As TPD.ElectricalGroup = CType(TPDObject, TPD.ElectricalGroup)
        Dim rslt As Array
        rslt = eg.GetResultsData(TPD.tpdResultsPeriod.resultsPeriod_Hourly, TPD.tpdCombinerType.combiner_SumTotalAllSources, 4, 1, 8760)
        Return New ResultContainer(Me, ResultCategoryType.ElecGroupDemand, FuelSource, rslt)
    End Function

    Public Sub SetFuelSource(ByVal y As FuelSource)
        FuelSourceField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        ' The fuel source is written as an index into the plant room's FuelSources list, and
        ' SetFuelSource is handed over so the wrapper can assign the field.
        node.SerialiseIndex("FuelSource", tpdxGlobals.TheProject.Plantroom.FuelSources, FuelSourceField, AddressOf SetFuelSource)
        node.Serialise("AlreadyExported", AlreadyExported)
    End Sub
End Class
