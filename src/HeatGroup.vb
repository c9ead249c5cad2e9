' Defines the heating group. It creates a heating regulations object, copies itself with fresh
' heating type and heat source objects, adds itself to a TPD plant room and reads back hourly
' demand. Export stores the TPD object that GetResults later casts, so GetResults must follow
' Export. Export is skipped when the linked circuit reports it has already been exported.
Imports tas.TPD
Imports TasConv
Imports TasShared
Imports System.Resources

Public Class HeatGroup
    Inherits BaseGroup
    Private rm As ResourceManager = My.Resources.ResourceManager

    Public Sub New()
        MyBase.New()
        Name = rm.GetString("LBL_NewHeatingGroup")
        TypeField = 1
        RegsObject = New BRUKL_HeatCirc
    End Sub

    Public Sub New(ByVal circ As BaseCircuit)
        MyBase.New(circ)
        Name = rm.GetString("LBL_NewHeatingGroup")
        TypeField = 1
        ' Clone depends on this BRUKL_HeatCirc being present to cast RegsObject.
        RegsObject = New BRUKL_HeatCirc
    End Sub

    Public Overrides Function Clone() As BaseGroup
        Dim d As New HeatGroup
        BaseClone(d)
        Dim the_original = CType(Me.RegsObject, BRUKL_HeatCirc)
        Dim the_new = CType(d.RegsObject, BRUKL_HeatCirc)
        ' The heating type and heat source are each rebuilt from their Type, so the clone owns
        ' separate objects.
        the_new.HeatingType = New BRUKLHeatingType(the_original.HeatingType.Type)
        the_new.HeatSource = New BRUKLHeatSource(the_original.HeatSource.Type)
        Return d
    End Function

    Public Overrides Function Export(ByVal plnt As TPD.PlantRoom) As Object
        ' When the circuit was exported earlier, the TPD object stored then is returned and no
        ' duplicate group is added.
        If Circuit IsNot Nothing AndAlso Circuit.AlreadyExported Then
            Return TPDObject
        End If
        Dim h As TPD.HeatingGroup = CType(plnt, TPD.IPlantRoom).AddHeatingGroup
        With h
            .Capacity = Capacity
            .DesignDeltaT = DesignDeltaT
            .DesignPressureDrop = DesignPressureDrop
            .DistributionEfficiency.Value = DistributionEfficiency
            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                ' This fixed return temperature is set only when the launch client is UKBRStudio;
                ' for any other client the TPD default is left unchanged.
                CType(h, TPD.IHeatingGroup).MinimumReturnTemp = -2795
            End If
            .Name = Name
            GUID = .GUID
        End With
        TPDObject = h
        Return h
    End Function
    Public Overrides Function GetResults() As Object
        Dim hg As TPD.HeatingGroup = CType(TPDObject, TPD.HeatingGroup)
        Dim rslt As Array
        rslt = hg.GetResultsData(TPD.tpdResultsPeriod.resultsPeriod_Hourly, TPD.tpdCombinerType.combiner_SumTotalAllSources, 4, 1, 8760)
        ' No fuel source is attached to heating demand results, so Nothing is passed.
        Return New ResultContainer(Me, ResultCategoryType.HeatGroupDemand, Nothing, rslt)
    End Function
End Class
