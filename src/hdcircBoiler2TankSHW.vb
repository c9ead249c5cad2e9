''' <summary>
''' Models a combined heating and hot-water plant: a boiler heating circuit feeding a primary tank,
''' a two-tank DHW circuit, and a solar hot water pump circuit feeding the secondary tank. Init
''' builds and cross-links the three sub-circuits, and InitComponents collects their parts into
''' Components. Export writes everything into a TPD plant room, lays it out relative to an offset,
''' and adds the controllers, sensors and day types. After simulation, RetrieveResults rebinds each
''' part to its simulated component by GUID, splits boiler consumption hour by hour into heating and
''' DHW shares, and rewrites the boiler's custom profile capacities as demand percentages.
''' </summary>
Public Class hdcircBoiler2TankSHW
    Inherits BaseCircuit
    ''' <summary>
    ''' Heating side; after Init its Port is the primary tank's top port, and Clone re-parents that
    ''' port onto the cloned tank.
    ''' </summary>
    Private hcircField As hcircBoilerPort = Nothing
    Private dcircField As dcirc2Tank = Nothing
    Private shwCircField As shwcircPort = Nothing


    ''' <summary>
    ''' Source of every display name and name format used below, so each key looked up must exist in
    ''' the resources.
    ''' </summary>
    Private rm As Resources.ResourceManager = My.Resources.Resources.ResourceManager


    ''' <summary>
    ''' Builds default sub-circuits only; HeatGroup, DHWGroup and SHWPanel stay unset, and Export
    ''' and RetrieveResults read them, so they must be assigned before either is called.
    ''' </summary>
    Public Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Init runs first because the properties used below return the fields it creates. Each group
    ''' or panel and its sub-circuit are then linked both ways and registered with the project's
    ''' plant room, with Contains checks so an already registered item is not added twice.
    ''' </summary>
    Public Sub New(ByVal heatgrp As HeatGroup, ByVal dhwgrp As DHWGroup, ByVal shwpnl As SHWPanel)
        Init()
        heatgrp.Circuit = HeatingCircuit
        dhwgrp.Circuit = DHWCircuit
        shwpnl.Circuit = SHWCircuit
        HeatingCircuit.HeatGroup = heatgrp
        DHWCircuit.DHWGroup = dhwgrp
        SHWCircuit.SHWPanel = shwpnl
        If Not tpdxGlobals.TheProject.Plantroom.HeatGroups.Contains(heatgrp) Then tpdxGlobals.TheProject.Plantroom.HeatGroups.Add(heatgrp)
        If Not tpdxGlobals.TheProject.Plantroom.DHWGroups.Contains(dhwgrp) Then tpdxGlobals.TheProject.Plantroom.DHWGroups.Add(dhwgrp)
        If Not tpdxGlobals.TheProject.Plantroom.Renewables.Contains(shwpnl) Then tpdxGlobals.TheProject.Plantroom.Renewables.Add(shwpnl)

    End Sub


    ''' <summary>
    ''' Creates the three sub-circuits, makes this circuit their parent, attaches the heating and
    ''' SHW sides to the tanks and sets default names and group flags.
    ''' </summary>
    Private Sub Init()
        Name = rm.GetString("LBL_NewHeatingAndDHWCircuit")


        dcircField = New dcirc2Tank
        hcircField = New hcircBoilerPort
        shwCircField = New shwcircPort

        dcircField.Parent = Me
        hcircField.Parent = Me
        shwCircField.Parent = Me

        ' The heating side attaches to the primary tank's top port and the SHW side to the
        ' secondary tank's, so both take their port from the DHW circuit's tanks.
        hcircField.Port = dcircField.PrimaryTank.TopPort
        hcircField.Port.PortNumber = 3
        shwCircField.Port = dcircField.SecondaryTank.TopPort
        shwCircField.Port.PortNumber = 3
        ' Default boiler temperatures: minimum 60 and setpoint 71.
        hcircField.Boiler.MinTemp = 60
        hcircField.Boiler.Setpoint = 71

        ' Only the UKBRStudio launch client gets an SHW pump design flow rate of 1; other clients
        ' keep the pump's own default.
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            shwCircField.Pump.DesignFlowRate = 1
        End If

        hcircField.Pump.Name = rm.GetString("LBL_HeatSidePump")
        dcircField.Pump.Name = rm.GetString("LBL_DHWSidePump")
        shwCircField.Pump.Name = rm.GetString("LBL_SHWPump")

        ' Reset to 0 so each GroupType ends up as exactly the flags added below, whatever the
        ' component started with.
        dcircField.Pump.GroupType = 0
        hcircField.Boiler.GroupType = 0
        hcircField.Pump.GroupType = 0

        dcircField.Pump.GroupType += tpdxEnums.GroupType.DHW
        hcircField.Boiler.GroupType += tpdxEnums.GroupType.Heating
        ' The boiler serves both sides, so it carries the Heating and DHW values added together,
        ' matching GroupTypes.
        hcircField.Boiler.GroupType += tpdxEnums.GroupType.DHW
        hcircField.Pump.GroupType += tpdxEnums.GroupType.Heating

        InitComponents()
    End Sub

    ''' <summary>
    ''' Clears first so repeat calls, such as the one in Clone, do not duplicate parts; the order is
    ''' boiler, heating pump, DHW pump, SHW pump, primary tank, secondary tank. Then each attached
    ''' group's Circuit is pointed back at its sub-circuit, restoring the two-way link after the
    ''' sub-circuits have been replaced.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        Components.Add(hcircField.Boiler)
        Components.Add(hcircField.Pump)
        Components.Add(dcircField.Pump)
        Components.Add(shwCircField.Pump)
        Components.Add(dcircField.PrimaryTank)
        Components.Add(dcircField.SecondaryTank)
        If hcircField.HeatGroup IsNot Nothing Then
            If hcircField.HeatGroup IsNot Nothing Then hcircField.HeatGroup.Circuit = hcircField
        End If

        If dcircField.DHWGroup IsNot Nothing Then
            If dcircField.DHWGroup IsNot Nothing Then dcircField.DHWGroup.Circuit = dcircField
        End If
    End Sub

    ''' <summary>
    ''' Identifies this layout as the boiler, two-tank and SHW circuit type.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As tpdxEnums.CircuitType
        Get
            Return tpdxEnums.CircuitType.HD_Boiler2TankSHW
        End Get
    End Property

    ''' <summary>
    ''' Undoes the constructor's registration: each attached group or panel is unlinked, removed
    ''' from its plant-room list if present, and its reference on the sub-circuit is set to Nothing.
    ''' With nothing attached, only the Nothing assignments run.
    ''' </summary>
    Public Overrides Sub Clear()

        If dcircField.DHWGroup IsNot Nothing Then
            dcircField.DHWGroup.Circuit = Nothing
            If tpdxGlobals.TheProject.Plantroom.DHWGroups.Contains(dcircField.DHWGroup) Then
                tpdxGlobals.TheProject.Plantroom.DHWGroups.Remove(dcircField.DHWGroup)
            End If
        End If
        dcircField.DHWGroup = Nothing

        If hcircField.HeatGroup IsNot Nothing Then
            hcircField.HeatGroup.Circuit = Nothing
            If tpdxGlobals.TheProject.Plantroom.HeatGroups.Contains(hcircField.HeatGroup) Then
                tpdxGlobals.TheProject.Plantroom.HeatGroups.Remove(hcircField.HeatGroup)
            End If
        End If
        hcircField.HeatGroup = Nothing

        If shwCircField.SHWPanel IsNot Nothing Then
            shwCircField.SHWPanel.Circuit = Nothing
            If tpdxGlobals.TheProject.Plantroom.Renewables.Contains(shwCircField.SHWPanel) Then
                tpdxGlobals.TheProject.Plantroom.Renewables.Remove(shwCircField.SHWPanel)
            End If
        End If
        shwCircField.SHWPanel = Nothing
    End Sub

    ''' <summary>
    ''' Reports both DHW and Heating as the sum of the two values, matching the boiler's flags;
    ''' hidden from the property grid.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property GroupTypes() As Integer
        Get
            Dim ans As Integer = 0
            ans += tpdxEnums.GroupType.DHW
            ans += tpdxEnums.GroupType.Heating
            Return ans

        End Get
    End Property

    ''' <summary>
    ''' The setter only stores the value; it sets no Parent and does not rebuild Components, so
    ''' callers such as Clone do both themselves.
    ''' </summary>
    Public Property HeatingCircuit() As hcircBoilerPort
        Get
            Return hcircField
        End Get
        Set(ByVal value As hcircBoilerPort)
            hcircField = value
        End Set
    End Property

    ''' <summary>
    ''' Same as HeatingCircuit: storing only, with no re-parenting or component rebuild.
    ''' </summary>
    Public Property DHWCircuit() As dcirc2Tank
        Get
            Return dcircField
        End Get
        Set(ByVal value As dcirc2Tank)
            dcircField = value
        End Set
    End Property

    ''' <summary>
    ''' Same as HeatingCircuit: storing only, with no re-parenting or component rebuild.
    ''' </summary>
    Public Property SHWCircuit() As shwcircPort
        Get
            Return shwCircField
        End Get
        Set(ByVal value As shwcircPort)
            shwCircField = value
        End Set
    End Property

    ''' <summary>
    ''' Names are set from the circuit name before any sub-circuit export runs. Positions and
    ''' directions come after the exports because they go through each part's TPDObject. The DHW
    ''' side is exported at the offset moved 10 left and 220 down, while the other two use the
    ''' offset unchanged.
    ''' </summary>
    Public Overrides Sub Export(plnt As TPD.PlantRoom, offset As System.Drawing.Point)

        HeatingCircuit.Boiler.Name = String.Format(rm.GetString("FMT_NameHeatingCircuitBoiler"), Name)
        HeatingCircuit.Pump.Name = String.Format(rm.GetString("FMT_NameHeatingCircuitPump"), Name)
        HeatingCircuit.HeatGroup.Name = String.Format(rm.GetString("FMT_NameHeatingCollection"), Name)

        SHWCircuit.Pump.Name = String.Format(rm.GetString("FMT_NameSHWPump"), Name)
        SHWCircuit.SHWPanel.Name = String.Format(rm.GetString("FMT_NameSHWPanel"), Name)

        DHWCircuit.PrimaryTank.Name = String.Format(rm.GetString("FMT_NameDHWPrimaryTank"), Name)
        DHWCircuit.SecondaryTank.Name = String.Format(rm.GetString("FMT_NameDHWSecondaryTank"), Name)
        DHWCircuit.Pump.Name = String.Format(rm.GetString("FMT_NameDHWPump"), Name)
        DHWCircuit.DHWGroup.Name = String.Format(rm.GetString("FMT_NameDHWCollection"), Name)

        DHWCircuit.Export(plnt, New Point(offset.X - 10, offset.Y + 220))
        HeatingCircuit.Export(plnt, offset)
        SHWCircuit.Export(plnt, offset)


        ' Positions are relative to offset; for offset (100, 50) the boiler goes to (100, 70), the
        ' heating pump to (190, 60) and the heating group to (290, 50).
        HeatingCircuit.Boiler.TPDObject.SetPosition(offset.X + 0, offset.Y + 20)
        HeatingCircuit.Pump.TPDObject.SetPosition(offset.X + 90, offset.Y + 10)
        HeatingCircuit.HeatGroup.TPDObject.SetPosition(offset.X + 190, offset.Y + 0)


        DHWCircuit.PrimaryTank.TPDObject.SetPosition(offset.X + 190, offset.Y + 180)
        DHWCircuit.Pump.TPDObject.SetPosition(offset.X + 260, offset.Y + 150)

        DHWCircuit.DHWGroup.TPDObject.SetPosition(offset.X + 370, offset.Y + 140)
        DHWCircuit.SecondaryTank.TPDObject.SetPosition(offset.X + 190, offset.Y + 300)

        SHWCircuit.Pump.TPDObject.SetPosition(offset.X + 60, offset.Y + 320)
        SHWCircuit.SHWPanel.TPDObject.SetPosition(offset.X + 60, offset.Y + 390)

        HeatingCircuit.Boiler.TPDObject.SetDirection(TPD.tpdDirection.tpdRight)
        HeatingCircuit.Pump.TPDObject.SetDirection(TPD.tpdDirection.tpdRight)
        HeatingCircuit.HeatGroup.TPDObject.SetDirection(TPD.tpdDirection.tpdRight)

        DHWCircuit.PrimaryTank.TPDObject.SetDirection(TPD.tpdDirection.tpdRight)
        DHWCircuit.Pump.TPDObject.SetDirection(TPD.tpdDirection.tpdRight)
        DHWCircuit.DHWGroup.TPDObject.SetDirection(TPD.tpdDirection.tpdRight)
        DHWCircuit.SecondaryTank.TPDObject.SetDirection(TPD.tpdDirection.tpdRight)

        SHWCircuit.Pump.TPDObject.SetDirection(TPD.tpdDirection.tpdRight)
        ' Every part faces right except the SHW panel, which faces up.
        SHWCircuit.SHWPanel.TPDObject.SetDirection(TPD.tpdDirection.tpdUp)

        ' DirectCast throws InvalidCastException if an exported object is not of the expected TPD
        ' type.
        Dim DHWPump As TPD.Pump = DirectCast(DHWCircuit.Pump.TPDObject, TPD.Pump)
        Dim DHWGroup As TPD.DHWGroup = DirectCast(DHWCircuit.DHWGroup.TPDObject, TPD.DHWGroup)

        Dim HeatingPump As TPD.Pump = DirectCast(HeatingCircuit.Pump.TPDObject, TPD.Pump)
        Dim HeatingGroup As TPD.HeatingGroup = DirectCast(HeatingCircuit.HeatGroup.TPDObject, TPD.HeatingGroup)

        Dim SHWPump As TPD.Pump = DirectCast(SHWCircuit.Pump.TPDObject, TPD.Pump)
        Dim SecondaryTank As TPD.Tank = DirectCast(DHWCircuit.SecondaryTank.TPDObject, TPD.Tank)


        ' Six controllers are always created; secdPumpContactor stays Nothing except under
        ' UKBRStudio.
        Dim topController As TPD.PlantController = plnt.AddController()
        Dim boilerController As TPD.PlantController = plnt.AddController() 'boiler controller
        Dim dhwController As TPD.PlantController = plnt.AddController()
        Dim heatController As TPD.PlantController = plnt.AddController()
        Dim DHWContactor As TPD.PlantController = plnt.AddController()
        Dim secdpumpcontrol As TPD.PlantController = plnt.AddController()
        Dim secdPumpContactor As TPD.PlantController = Nothing

        ' topController controls the heating pump and chains to dhwController and
        ' boilerController; heatController controls the DHW pump and chains to dhwController and
        ' DHWContactor.
        Dim DHWCntrlToPump As TPD.PlantControlArc = topController.AddControlArc(HeatingPump)
        Dim heatContactStat As TPD.PlantControlArc = heatController.AddChainArc(dhwController)
        Dim boilerDHWContactStat As TPD.PlantControlArc = topController.AddChainArc(dhwController)
        Dim boilerHeatCntrlStatic As TPD.PlantControlArc = topController.AddChainArc(boilerController)
        Dim boilerControlPump As TPD.PlantControlArc = heatController.AddControlArc(DHWPump)
        Dim boilerControlGroup As TPD.PlantControlArc = heatController.AddChainArc(DHWContactor)
        Dim DHWPumpCntrlToStat As TPD.PlantControlArc = Nothing

        ' Under UKBRStudio a time-type contactor, chained to secdpumpcontrol and dhwController,
        ' controls the SHW pump. Otherwise secdpumpcontrol controls the pump directly.
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            secdPumpContactor = plnt.AddController()
            Dim DHWDayTypeRef As TPD.PlantControlArc = secdPumpContactor.AddChainArc(secdpumpcontrol)
            DHWPumpCntrlToStat = secdPumpContactor.AddControlArc(SHWPump)
            Dim scndPumpHeatCntrlArc As TPD.PlantControlArc = secdPumpContactor.AddChainArc(dhwController)
            secdPumpContactor.SetPosition(offset.X + 110, offset.Y + 250)
            secdPumpContactor.ControlType = TPD.tpdControlType.tpdTime
        Else
            DHWPumpCntrlToStat = secdpumpcontrol.AddControlArc(SHWPump)
        End If

        ' dhwController senses the DHW group and boilerController the heating group.
        ' secdpumpcontrol senses the SHW pump outlet and the secondary tank outlet, and
        ' DHWContactor senses the DHW group outlet.
        Dim secondarySensor As TPD.PlantSensorArc = dhwController.AddSensorArcToComponent(DHWGroup, 1)
        Dim topSensor As TPD.PlantSensorArc = boilerController.AddSensorArcToComponent(HeatingGroup, 1)
        Dim AuxSnsr As TPD.PlantSensorArc = secdpumpcontrol.AddSensorArc(SHWPump.GetOutputPipe(1, 1))
        Dim AuxSnsr2 As TPD.PlantSensorArc = secdpumpcontrol.AddSensorArc(SecondaryTank.GetOutputPipe(1, 1))

        Dim maintopsensor As TPD.PlantSensorArc = DHWContactor.AddSensorArc(DHWGroup.GetOutputPipe(1, 1))

        topController.SetPosition(offset.X + 120, offset.Y + 60)
        dhwController.SetPosition(offset.X + 320, offset.Y + 230)
        boilerController.SetPosition(offset.X + 160, offset.Y + 120)
        heatController.SetPosition(offset.X + 290, offset.Y + 200)
        DHWContactor.SetPosition(offset.X + 320, offset.Y + 260)
        secdpumpcontrol.SetPosition(offset.X + 140, offset.Y + 280)

        topController.ControlType = TPD.tpdControlType.tpdStatic
        heatController.ControlType = TPD.tpdControlType.tpdTime
        ' dhwController and boilerController get identical two-port settings and differ only in
        ' their sensor arc.
        dhwController.Band = 0.1
        dhwController.ControlType = TPD.tpdControlType.tpdTwoPort
        dhwController.Gradient = 1
        dhwController.Max = 1
        dhwController.Min = 0
        dhwController.SensorArc1 = secondarySensor
        dhwController.SensorType = TPD.tpdSensorType.tpdFlowTemp
        dhwController.Setpoint = 0.2

        boilerController.Band = 0.1
        boilerController.ControlType = TPD.tpdControlType.tpdTwoPort
        boilerController.Gradient = 1
        boilerController.Max = 1
        boilerController.Min = 0
        boilerController.SensorArc1 = topSensor
        boilerController.SensorType = TPD.tpdSensorType.tpdFlowTemp
        boilerController.Setpoint = 0.2

        ' The two arcs give the temperature-difference reading that secdpumpcontrol compares with
        ' its setpoint of 1 and band of 1.
        secdpumpcontrol.ControlType = CType(1, TPD.tpdControlType)
        secdpumpcontrol.SensorArc1 = AuxSnsr
        secdpumpcontrol.SensorArc2 = AuxSnsr2
        secdpumpcontrol.SensorType = TPD.tpdSensorType.tpdTempDiff
        secdpumpcontrol.Setpoint = 1
        secdpumpcontrol.Band = 1
        secdpumpcontrol.Gradient = 1
        secdpumpcontrol.Max = 1
        secdpumpcontrol.Min = 0


        ' DHWContactor reads a temperature difference from its single sensor arc against a
        ' setpoint of 10, with a band of 0.
        DHWContactor.Band = 0
        DHWContactor.ControlType = TPD.tpdControlType.tpdTwoPort
        DHWContactor.Gradient = 1
        DHWContactor.Max = 1
        DHWContactor.Min = 0
        DHWContactor.SensorArc1 = maintopsensor
        DHWContactor.SensorType = TPD.tpdSensorType.tpdTempDiff
        DHWContactor.Setpoint = 10

        ' Day types are 1-based, and every controller gets every day type in the energy centre
        ' calendar; with a count of 0 the loop does not run. The contactor is guarded by the same
        ' launch-client check that created it, since it is Nothing otherwise.
        For i As Integer = 1 To plnt.GetEnergyCentre().GetCalendar().GetDayTypeCount()
            Dim daytype As TPD.PlantDayType = plnt.GetEnergyCentre().GetCalendar().GetDayType(i)
            topController.AddDayType(daytype)
            boilerController.AddDayType(daytype)
            dhwController.AddDayType(daytype)
            heatController.AddDayType(daytype)
            DHWContactor.AddDayType(daytype)
            secdpumpcontrol.AddDayType(daytype)
            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                secdPumpContactor.AddDayType(daytype)
            End If
        Next
    End Sub

#Region "Clone"
    ''' <summary>
    ''' The new instance's constructor builds default sub-circuits, which are then replaced by
    ''' clones produced with the source, renewable and group maps. Their parents are reset to the
    ''' clone and InitComponents rebuilds Components and the group back-links from the cloned parts.
    ''' Finally each cloned port is re-parented onto the clone's own tank.
    ''' </summary>
    Public Overrides Function Clone(ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal renews As System.Collections.Generic.Dictionary(Of Renewable, Renewable), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        Dim ans As New hdcircBoiler2TankSHW

        ans.BRUKL_HVACMonitoring = BRUKL_HVACMonitoring
        ans.Name = Name
        ans.HeatingCircuit = HeatingCircuit.Clone(srcs, renews, grps)
        ans.DHWCircuit = DHWCircuit.Clone(srcs, renews, grps)
        ans.SHWCircuit = SHWCircuit.Clone(srcs, renews, grps)
        ans.HeatingCircuit.Parent = ans
        ans.DHWCircuit.Parent = ans
        ans.SHWCircuit.Parent = ans


        ans.InitComponents()

        ans.CircuitLength = CircuitLength

        ans.HeatingCircuit.Port.Parent = ans.DHWCircuit.PrimaryTank
        ans.SHWCircuit.Port.Parent = ans.DHWCircuit.SecondaryTank

        Return ans
    End Function

#End Region

    ''' <summary>
    ''' The first loop looks through plant room 1 of the simulated document and rebinds each part's
    ''' TPDObject to the component whose GUID matches, before any results are read.
    ''' </summary>
    Public Overrides Function RetrieveResults(ByVal doc As TPD.TPDDoc) As System.Collections.ObjectModel.Collection(Of ResultContainer)
        Dim plt As TPD.PlantRoom = doc.EnergyCentre.GetPlantRoom(1)
        For i As Integer = 1 To plt.GetComponentCount()
            Dim cmp As TPD.PlantComponent = plt.GetComponent(i)
            Dim guid As String = GetComponentGUID(cmp)
            If guid = hcircField.Boiler.GUID Then hcircField.Boiler.TPDObject = cmp
            If guid = hcircField.Pump.GUID Then hcircField.Pump.TPDObject = cmp
            If guid = dcircField.Pump.GUID Then dcircField.Pump.TPDObject = cmp
            If guid = shwCircField.Pump.GUID Then shwCircField.Pump.TPDObject = cmp
            If guid = hcircField.HeatGroup.GUID Then hcircField.HeatGroup.TPDObject = cmp
            If guid = dcircField.DHWGroup.GUID Then dcircField.DHWGroup.TPDObject = cmp
            If guid = dcircField.PrimaryTank.GUID Then dcircField.PrimaryTank.TPDObject = cmp
            If guid = dcircField.SecondaryTank.GUID Then dcircField.SecondaryTank.TPDObject = cmp

        Next


        Dim Htg As ResultContainer = hcircField.HeatGroup.GetResults()
        ' One result per boiler profile; their hourly sum is the boiler demand that the heating
        ' share is measured against.
        Dim UnmetDHW As Collections.ObjectModel.Collection(Of ResultContainer) = HeatingCircuit.Boiler.GetDemand()

        ' Efficiencies are stored as percentages, so 80 becomes 0.8.
        Dim hgd As Single = HeatingCircuit.HeatGroup.DistributionEfficiency / 100 'heating group distribution efficiency
        Dim ddd As Single = DHWCircuit.DHWGroup.DistributionEfficiency / 100 'DHW group distribution efficiency

        ' Indices 0 to 8759 give 8760 slots, one per hour of a year.
        Dim DHWEff(8759) As Single 'array to hold DHW Water Heating Efficiency
        Dim HeatEff(8759) As Single 'array to hold Heating Water Heating Efficiency

        ' For each hour the heating share is the group's output grossed up by its efficiency,
        ' divided by the boiler demand, and capped at 1; DHW takes the rest. For example, output
        ' 8, efficiency 0.8 and demand 20 give 8 / 0.8 / 20 = 0.5 for each. Any hour with zero
        ' demand gets 0 for both, which also avoids dividing by zero.
        For i As Integer = 0 To 8759
            Dim val As Single = Htg.Values(i)
            Dim demtotal As Double = 0

            For Each item As ResultContainer In UnmetDHW
                demtotal += item.Values(i)
            Next
            ' The Double sum is narrowed to Single here.
            Dim dem As Single = demtotal

            If dem = 0 Then
                DHWEff(i) = 0
                HeatEff(i) = 0
            Else
                Dim heatf As Single = val / hgd / dem
                If heatf > 1.0F Then heatf = 1.0F
                HeatEff(i) = heatf
                DHWEff(i) = 1 - HeatEff(i)
            End If

        Next


        'return boiler and HW demands

        Dim ans As New Collections.ObjectModel.Collection(Of ResultContainer)

        ' Each boiler result is copied twice, into a DHW and a heating consumption container, each
        ' weighted by its own hourly share array. Separate value copies mean the two containers do
        ' not share one values array.
        Dim boil As Collections.ObjectModel.Collection(Of ResultContainer) = hcircField.Boiler.GetResults
        For Each b As ResultContainer In boil
            Dim vl() As Single = New Single(8759) {}
            Dim vl2() As Single = New Single(8759) {}
            b.Values.CopyTo(vl, 0)
            b.Values.CopyTo(vl2, 0)
            Dim newres As New ResultContainer(b.Obj, ResultCategoryType.BoilerDHWConsumption, b.FuelSource, vl, DHWEff)
            Dim newres2 As New ResultContainer(b.Obj, ResultCategoryType.BoilerHeatingConsumption, b.FuelSource, vl2, HeatEff)
            ans.Add(newres)
            ans.Add(newres2)
        Next

        ' demandDict.Add throws ArgumentException if two demand results share the same Obj.
        Dim totaldemand As Double = 0
        Dim demandDict As New Dictionary(Of compBoilerProfile, Double)

        For Each r As ResultContainer In UnmetDHW
            totaldemand += r.GetAnnualValue
            demandDict.Add(r.Obj, r.GetAnnualValue)

            Dim v3() As Single = New Single(8759) {}
            r.Values.CopyTo(v3, 0)
            Dim r3 As New ResultContainer(r.Obj, ResultCategoryType.HeatingDemand, Nothing, v3, HeatEff)
            ans.Add(r3)
        Next

        'reassign profile weightings so that DHW and Heating profile add up to 100
        HeatingCircuit.Boiler.CustomBoilerProfiles.Clear()
        ' Each profile's capacity becomes its share of the annual demand in percent. For example,
        ' annual demands of 300 and 100 give 75 and 25. A zero total gives 0 for all, and a
        ' profile with no demand result makes the dictionary lookup throw KeyNotFoundException.
        For Each bp As compBoilerProfile In HeatingCircuit.Boiler.BoilerProfiles
            Dim percent As Double = 0
            If totaldemand <> 0 Then percent = demandDict(bp) / totaldemand * 100
            Dim ft As tpdxEnums.FuelType = bp.FuelSource.Type
            Dim newBoilerProfile As compBoilerProfile = bp.Copy
            newBoilerProfile.Capacity = percent
            HeatingCircuit.Boiler.CustomBoilerProfiles.Add(newBoilerProfile)

        Next

        ' Pump and group results are appended after the consumption, demand and profile work, as
        ' single containers.
        ans.Add(hcircField.Pump.GetResults())
        ans.Add(dcircField.Pump.GetResults())
        ans.Add(shwCircField.Pump.GetResults())

        ans.Add(hcircField.HeatGroup.GetResults())
        ans.Add(dcircField.DHWGroup.GetResults())

        Return ans
    End Function

    ''' <summary>
    ''' 450 by 500 covers the Export layout, whose furthest positions are x + 370 and y + 390.
    ''' </summary>
    Public Overrides ReadOnly Property Size() As System.Drawing.Point
        Get
            Return New Point(450, 500)
        End Get
    End Property


    ''' <summary>
    ''' Base data is written first, then each sub-circuit under its own key; any reader must use the
    ''' same keys.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)

        node.Serialise("hcirc", hcircField)
        node.Serialise("dcirc", dcircField)
        node.Serialise("shwCirc", shwCircField)


    End Sub


End Class
