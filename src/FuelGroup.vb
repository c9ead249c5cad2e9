' Defines the fuel group, which works the same way as the electrical group but adds a TPD
' FuelGroup and reports FuelGroupDemand. It holds an optional fuel source, and its own
' AlreadyExported flag decides whether Export adds a new TPD object or returns the stored one.
' GetResults casts the object that Export stored, so it must follow Export.
Imports tas.TPD
Imports TasConv
Imports TasShared
Imports System.Resources

Public Class FuelGroup
    Inherits BaseGroup
    Private rm As ResourceManager = My.Resources.ResourceManager
    Public Sub New()
        MyBase.New()
        Name = rm.GetString("LBL_NewFuelGroup")
        TypeField = 8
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
        Dim d As New FuelGroup
        ' Only the identity fields and the name are copied; the fuel source starts as Nothing in
        ' the copy.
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
        Dim ff As TPD.FuelGroup = CType(plnt, TPD.IPlantRoom).AddFuelGroup
        With ff
            .Name = Name
            ' The fuel source is attached in slot 1 only when both it and its TPD object are
            ' present, so an unexported source is silently left off.
            If FuelSource IsNot Nothing AndAlso FuelSource.TPDObject IsNot Nothing Then
                .SetFuelSource(1, FuelSource.TPDObject)
            End If
            GUID = .GUID
        End With
        TPDObject = ff
        Return ff
    End Function

    Public Overrides Function GetResults() As Object
        Dim fg As TPD.FuelGroup = CType(TPDObject, TPD.FuelGroup)
        Dim rslt As Array
        rslt = fg.GetResultsData(TPD.tpdResultsPeriod.resultsPeriod_Hourly, TPD.tpdCombinerType.combiner_SumTotalAllSources, 4, 1, 8760)
        ' The fuel source goes into the result container with the hourly series.
        Return New ResultContainer(Me, ResultCategoryType.FuelGroupDemand, FuelSource, rslt)
    End Function

    Public Sub SetFuelSource(ByVal y As FuelSource)
        FuelSourceField = y
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        ' Both the fuel source index and the export flag are saved after the base fields.
        node.SerialiseIndex("FuelSource", tpdxGlobals.TheProject.Plantroom.FuelSources, FuelSourceField, AddressOf SetFuelSource)
        node.Serialise("AlreadyExported", AlreadyExported)
    End Sub
End Class
