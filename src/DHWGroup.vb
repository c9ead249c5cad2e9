' Defines the domestic hot water group. It holds the design values for a hot water circuit, copies
' itself along with its own regulations object, adds itself to a TPD plant room and reads back its
' hourly demand. Export must run before GetResults, because GetResults casts the TPDObject that
' Export stores. When the linked circuit is already exported, Export returns that stored object
' rather than adding a second group.
Imports tas.TPD
Imports TasConv
Imports TasShared
Imports System.Resources
Public Class DHWGroup
    Inherits BaseGroup
    Private rm As ResourceManager = My.Resources.ResourceManager
    Public Sub New()
        MyBase.New()
        Name = rm.GetString("LBL_NewDHWGroup")
        TypeField = 4
        ' Clone casts RegsObject to BRUKL_DHWCirc, which works because both constructors assign
        ' one here.
        RegsObject = New BRUKL_DHWCirc
        ' Only the parameterless constructor sets DesignDeltaT, so a group built from a circuit
        ' keeps whatever MyBase.New(circ) left.
        DesignDeltaT = 50
    End Sub
    Public Sub New(ByVal circ As BaseCircuit)
        MyBase.New(circ)
        Name = rm.GetString("LBL_NewDHWGroup")
        TypeField = 4
        RegsObject = New BRUKL_DHWCirc
    End Sub

    Public Overrides Function Clone() As BaseGroup
        Dim d As New DHWGroup
        BaseClone(d)
        Dim the_original = CType(Me.RegsObject, BRUKL_DHWCirc)
        Dim the_new = CType(d.RegsObject, BRUKL_DHWCirc)
        ' The clone gets a new BRUKLDHWType built from the original's Type, so the two groups do
        ' not share one type object.
        the_new.DHWType = New BRUKLDHWType(the_original.DHWType.Type)
        Return d
    End Function

    Public Overrides Function Export(ByVal plnt As TPD.PlantRoom) As Object
        If Circuit IsNot Nothing AndAlso Circuit.AlreadyExported Then
            Return TPDObject
        End If
        Dim dhw As TPD.DHWGroup = CType(plnt, TPD.IPlantRoom).AddDHWGroup
        With dhw
            .Capacity = Capacity
            .DesignDeltaT = DesignDeltaT
            .DesignPressureDrop = DesignPressureDrop
            .DistributionEfficiency.Value = DistributionEfficiency
            CType(dhw, TPD.IDHWGroup).LoadDistribution = TPD.tpdLoadDistribution.loadDistrib_ConstantFlowProportional
            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                CType(dhw, TPD.IDHWGroup).MinimumReturnTemp = -2795
            End If
            .Name = Name
            ' GUID is read back from the new TPD group, which links this object to the exported
            ' one.
            GUID = .GUID
        End With
        TPDObject = dhw
        Return dhw
    End Function
    Public Overrides Function GetResults() As Object
        Dim dhwg As TPD.DHWGroup = CType(TPDObject, TPD.DHWGroup)
        Dim rslt As Array
        rslt = dhwg.GetResultsData(TPD.tpdResultsPeriod.resultsPeriod_Hourly, TPD.tpdCombinerType.combiner_SumTotalAllSources, 4, 1, 8760)
        Return New ResultContainer(Me, ResultCategoryType.DHWGroupDemand, Nothing, rslt)
    End Function
End Class
