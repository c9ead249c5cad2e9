Imports TPD
Public Class CoolGroup
    Inherits BaseGroup

    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Every cooling group gets its own new regulations object here, which Clone relies on.
    ''' </summary>
    Public Sub New()
        Me.Name = rm.GetString("LBL_NewCoolingGroup")
        Me.TypeField = 2
        'All groups have a regs object.
        Me.RegsObject = New BRUKL_CoolCirc
    End Sub

    Public Sub New(ByVal circ As BaseCircuit)
        MyBase.New(circ)
        Me.Name = rm.GetString("LBL_NewCoolingGroup")
        Me.TypeField = 2
        'All groups have a regs object.
        Me.RegsObject = New BRUKL_CoolCirc
    End Sub

    'Clones this object.
    Public Overrides Function Clone() As BaseGroup
        ' BaseClone runs after the constructor, so the clone's default name is overwritten with
        ' the source's. The cooling type is rebuilt from its Type so the two groups don't share
        ' one instance.
        Dim g As New CoolGroup
        Dim SrcRegsObject As BRUKL_CoolCirc
        Dim NewRegsObject As BRUKL_CoolCirc

        MyBase.BaseClone(g)
        SrcRegsObject = Me.RegsObject
        NewRegsObject = g.RegsObject

        'Now set all properties on this object.
        NewRegsObject.CoolingType = New BRUKLCoolingType(SrcRegsObject.CoolingType.Type)

        Return g

    End Function

    Public Overrides Function Export(ByVal plnt As TPD.PlantRoom) As Object
        ' A circuit already marked exported returns the engine group from the earlier export
        ' instead of adding a second one. Otherwise the engine's GUID replaces GUID and the new
        ' group is kept in TPDObject.
        If Me.Circuit Is Nothing OrElse Me.Circuit.AlreadyExported = False Then
            Dim g As TPD.CoolingGroup
            g = plnt.AddCoolingGroup

            g.Capacity = Capacity
            g.DesignDeltaT = DesignDeltaT
            g.DesignPressureDrop = DesignPressureDrop
            g.DistributionEfficiency.Value = DistributionEfficiency  'Percent
            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                'BRUKL must not be able to change the relationship between max return temp and supply temp.
                g.MaximumReturnTemp = -2795
            End If
            g.Name = Name

            Me.GUID = g.GUID
            Me.TPDObject = g

            Return g
        Else
            Return Me.TPDObject
        End If
    End Function

    'Gets the results for this group (as an array of results).
    Public Overrides Function GetResults() As Object
        Dim o As Object
        Dim arr As Array
        Dim grp As TPD.CoolingGroup

        ' Reads TPDObject, so Export must have run first. Peak-day peak-hour demand is wrapped as
        ' cooling group demand.
        grp = Me.TPDObject

        o = grp.GetResultsData(tpdResultsPeriod.rpPeakdayPeakhour, tpdCombinerType.cmbDefault, 4, 1, 8760)
        arr = o
        Return New ResultContainer(Me, ResultCategoryType.CoolGroupDemand, Nothing, arr)

    End Function

End Class
