Imports System.Resources
Imports System.Collections.ObjectModel

Public Class hdcircBoiler1TankSHW
    Inherits BaseCircuit

#Region "Circuit Class - Fields"

    ' Heating side circuit
    Private hcircField As hcircBoilerPort = Nothing

    ' DHW side circuit
    Private dcircField As dcircTank = Nothing

    ' Solar Hot Water side
    Private shwCircField As shwcircPort = Nothing

#End Region

#Region "Shared Variables:"

    ' Resource Manager (handles all strings)
    Dim rm As ResourceManager = My.Resources.ResourceManager

#End Region

#Region "Circuit Class - Constructors"

    Public Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Constructor..
    ''' </summary>
    ''' <param name="heatgrp"></param>
    ''' <param name="dhwgrp"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal heatgrp As HeatGroup, ByVal dhwgrp As DHWGroup, _
                   ByVal shwpnl As SHWPanel)
        Init()

        ' Links run both ways: each group and panel points to its sub-circuit, and each
        ' sub-circuit points back.
        heatgrp.Circuit = Me.HeatingCircuit
        dhwgrp.Circuit = Me.DHWCircuit
        shwpnl.Circuit = Me.SHWCircuit

        Me.HeatingCircuit.HeatGroup = heatgrp
        Me.DHWCircuit.DHWGroup = dhwgrp
        Me.SHWCircuit.SHWPanel = shwpnl

        ' Contains guards against adding a group or panel that the plant room already lists.
        If Not tpdxGlobals.TheProject.Plantroom.HeatGroups.Contains(heatgrp) Then
            tpdxGlobals.TheProject.Plantroom.HeatGroups.Add(heatgrp)
        End If
        If Not tpdxGlobals.TheProject.Plantroom.DHWGroups.Contains(dhwgrp) Then
            tpdxGlobals.TheProject.Plantroom.DHWGroups.Add(dhwgrp)
        End If
        If Not tpdxGlobals.TheProject.Plantroom.Renewables.Contains(shwpnl) Then
            tpdxGlobals.TheProject.Plantroom.Renewables.Add(shwpnl)
        End If

    End Sub

    ''' <summary>
    ''' Inits the circuit class..
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Init()

        ' give a default name
        Name = rm.GetString("LBL_NewHeatingAndDHWCircuit")

        ' initialise the circuit...
        dcircField = New dcircTank
        hcircField = New hcircBoilerPort
        shwCircField = New shwcircPort

        ' set parents
        dcircField.Parent = Me
        hcircField.Parent = Me
        shwCircField.Parent = Me

        ' ports are initially directly connected
        hcircField.Port = dcircField.Tank.TopPort
        ' The heating side feeds from the tank's top port, numbered 3, and the SHW side from the
        ' bottom port, numbered 2.
        hcircField.Port.PortNumber = 3

        ' tie the bottom tank port to the SHW circuit
        shwCircField.Port = dcircField.Tank.BottomPort
        shwCircField.Port.PortNumber = 2

        ' set a default min. temp
        hcircField.Boiler.MinTemp = 60.0

        ' set a default setpoint to the tank...
        hcircField.Boiler.Setpoint = 71.0

        ' in UKBR Studio pump needs default capacity for user to enter delta T in dialog
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            ' Gives the SHW pump a flow rate so the dialog has a capacity to work from when the
            ' user enters a delta T.
            shwCircField.Pump.DesignFlowRate = 1.0
        End If

        ' setup the various components...
        hcircField.Pump.Name = rm.GetString("LBL_HeatSidePump")
        dcircField.Pump.Name = rm.GetString("LBL_DHWSidePump")
        shwCircField.Pump.Name = rm.GetString("LBL_SHWPump")

        ' boilers are out of zone by default in this circuit, so start with no group types
        dcircField.Pump.GroupType = 0
        hcircField.Boiler.GroupType = 0
        hcircField.Pump.GroupType = 0

        ' Add Hot Water to the grouptypes for these components (out of control zone but in DHWGroup)
        dcircField.Pump.GroupType += tpdxEnums.GroupType.Hot_Water
        hcircField.Boiler.GroupType += tpdxEnums.GroupType.Heating
        hcircField.Boiler.GroupType += tpdxEnums.GroupType.Hot_Water
        hcircField.Pump.GroupType += tpdxEnums.GroupType.Heating

        ' collect them into a single list of components for the circuit
        InitComponents()

    End Sub

    Public Overrides Sub InitComponents()

        ' Cleared first so repeated calls, as from Clone, do not duplicate entries.
        Components.Clear()
        Components.Add(hcircField.Boiler)
        Components.Add(hcircField.Pump)
        Components.Add(dcircField.Pump)
        Components.Add(shwCircField.Pump)
        Components.Add(dcircField.Tank)

        ' reconnect items which do not persist through serialisation...?
        If Not (hcircField.HeatGroup Is Nothing) AndAlso Not (hcircField.HeatGroup Is Nothing) Then
            hcircField.HeatGroup.Circuit = hcircField
        End If

        If Not (dcircField.DHWGroup Is Nothing) AndAlso Not (dcircField.DHWGroup Is Nothing) Then
            dcircField.DHWGroup.Circuit = dcircField
        End If

    End Sub

#End Region

    Public Overrides ReadOnly Property Type() As tpdxEnums.CircuitType
        Get
            Return tpdxEnums.CircuitType.HD_BoilerTankSHW
        End Get
    End Property

    Public Overrides Sub Clear()

        ' Unlinks each group and the panel and takes them out of the plant room lists. A Nothing
        ' group or panel is skipped, and the field is cleared either way.
        If Not dcircField.DHWGroup Is Nothing Then
            dcircField.DHWGroup.Circuit = Nothing
            If tpdxGlobals.TheProject.Plantroom.DHWGroups.Contains(dcircField.DHWGroup) Then
                tpdxGlobals.TheProject.Plantroom.DHWGroups.Remove(dcircField.DHWGroup)
            End If
        End If
        dcircField.DHWGroup = Nothing

        If Not hcircField.HeatGroup Is Nothing Then
            hcircField.HeatGroup.Circuit = Nothing
            If tpdxGlobals.TheProject.Plantroom.HeatGroups.Contains(hcircField.HeatGroup) Then
                tpdxGlobals.TheProject.Plantroom.HeatGroups.Remove(hcircField.HeatGroup)

            End If
        End If
        hcircField.HeatGroup = Nothing

        If Not shwCircField.SHWPanel Is Nothing Then
            shwCircField.SHWPanel.Circuit = Nothing
            If tpdxGlobals.TheProject.Plantroom.Renewables.Contains(shwCircField.SHWPanel) Then
                tpdxGlobals.TheProject.Plantroom.Renewables.Remove(shwCircField.SHWPanel)
            End If
        End If
        shwCircField.SHWPanel = Nothing

    End Sub

    ''' <summary>
    ''' This circuit always reports both the Heating and the Hot_Water group types.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property GroupTypes() As Integer
        Get
            Dim gt As Integer = 0
            gt += tpdxEnums.GroupType.Hot_Water
            gt += tpdxEnums.GroupType.Heating
            Return gt
        End Get
    End Property

#Region "Circuit Class - Properties"

    ''' <summary>
    '''  Keep a reference to the top-level groups
    '''  Property set will update corresponding components/TPD Objects.
    ''' </summary>
    Public Property HeatingCircuit() As hcircBoilerPort
        Get
            Return hcircField
        End Get
        Set(ByVal value As hcircBoilerPort)
            hcircField = value
        End Set
    End Property

    Public Property DHWCircuit() As dcircTank
        Get
            Return dcircField
        End Get
        Set(ByVal value As dcircTank)
            dcircField = value
        End Set
    End Property

    Public Property SHWCircuit() As shwcircPort
        Get
            Return shwCircField
        End Get
        Set(ByVal value As shwcircPort)
            shwCircField = value
        End Set
    End Property

#End Region

#Region "Circuit Class - Methods - Export"

    ''' <summary>
    ''' Export..
    ''' </summary>
    ''' <param name="plnt"></param>
    ''' <param name="offset"></param>
    ''' <remarks></remarks>
    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As Point)

        ' these component names are used in asset creation - recompose them here in case they have been modified in TPDx
        Me.HeatingCircuit.Boiler.Name = String.Format(rm.GetString("FMT_NameHeatingCircuitBoiler"), Name)
        Me.HeatingCircuit.Pump.Name = String.Format(rm.GetString("FMT_NameHeatingCircuitPump"), Name)
        Me.HeatingCircuit.HeatGroup.Name = String.Format(rm.GetString("FMT_NameHeatingCollection"), Name)
        Me.SHWCircuit.Pump.Name = String.Format(rm.GetString("FMT_NameSHWPump"), Name)
        Me.SHWCircuit.SHWPanel.Name = String.Format(rm.GetString("FMT_NameSHWPanel"), Name)
        Me.DHWCircuit.Tank.Name = String.Format(rm.GetString("FMT_NameDHWTank"), Name)
        Me.DHWCircuit.Pump.Name = String.Format(rm.GetString("FMT_NameDHWPump"), Name)
        Me.DHWCircuit.DHWGroup.Name = String.Format(rm.GetString("FMT_NameDHWCollection"), Name)


        ' ensure sub circuits export their values first, so that getTPDObject will work
        Me.DHWCircuit.Export(plnt, New Point(offset.X - 30, offset.Y + 160))
        Me.HeatingCircuit.Export(plnt, offset)
        Me.SHWCircuit.Export(plnt, offset)

        ' position...
        Me.HeatingCircuit.Boiler.TPDObject.SetPosition(offset.X + 0, offset.Y + 20)
        Me.HeatingCircuit.Pump.TPDObject.SetPosition(offset.X + 90, offset.Y + 10)
        Me.HeatingCircuit.HeatGroup.TPDObject.SetPosition(offset.X + 170, offset.Y + 0)
        Me.SHWCircuit.Pump.TPDObject.SetPosition(offset.X + 50, offset.Y + 220)
        Me.SHWCircuit.SHWPanel.TPDObject.SetPosition(offset.X + 50, offset.Y + 280)
        Me.DHWCircuit.Tank.TPDObject.SetPosition(offset.X + 170, offset.Y + 160)
        Me.DHWCircuit.Pump.TPDObject.SetPosition(offset.X + 270, offset.Y + 130)
        Me.DHWCircuit.DHWGroup.TPDObject.SetPosition(offset.X + 390, offset.Y + 120)

        Me.HeatingCircuit.Boiler.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        Me.HeatingCircuit.Pump.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        Me.HeatingCircuit.HeatGroup.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        Me.SHWCircuit.Pump.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        Me.SHWCircuit.SHWPanel.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionUp)
        Me.DHWCircuit.Tank.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        Me.DHWCircuit.Pump.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)
        Me.DHWCircuit.DHWGroup.TPDObject.SetDirection(TPD.tpdDirection.tpdDirectionRight)

        ' Some things we'll need...
        Dim DHWPump As TPD.Pump = Me.DHWCircuit.Pump.TPDObject
        Dim DHWGroup As TPD.DHWGroup = Me.DHWCircuit.DHWGroup.TPDObject
        Dim HPump As TPD.Pump = Me.HeatingCircuit.Pump.TPDObject
        Dim HHeatGroup As TPD.HeatingGroup = Me.HeatingCircuit.HeatGroup.TPDObject
        Dim SHWPump As TPD.Pump = Me.SHWCircuit.Pump.TPDObject
        Dim TankBottom As TPD.Tank = Me.DHWCircuit.Tank.TPDObject

        ' Controls and Arcs
        Dim PrimaryController As TPD.PlantController
        Dim BoilerController As TPD.PlantController
        Dim DHWController As TPD.PlantController
        Dim TankHeatController As TPD.PlantController
        Dim PumpController As TPD.PlantController
        Dim SHWTempController As TPD.PlantController
        Dim SHWOverrideController As TPD.PlantController

        Dim HPumpCtlArc As TPD.PlantControlArc
        Dim TankDHWChainArc As TPD.PlantControlArc
        Dim TWChainArc As TPD.PlantControlArc
        Dim BoilerChainArc As TPD.PlantControlArc
        Dim PumpCtlArc As TPD.PlantControlArc
        Dim DHWChainArc As TPD.PlantControlArc

        Dim TankHeatArc As TPD.PlantSensorArc
        Dim DHWTankArc As TPD.PlantSensorArc
        Dim SHWArc As TPD.PlantSensorArc
        Dim DHWTempArc As TPD.PlantSensorArc
        Dim SHWSensorArc As TPD.PlantSensorArc

        Dim DayType As TPD.PlantDayType
        Dim SHWPumpCtlArc As TPD.PlantControlArc

        ' User override control for SHW pump
        Dim SHWChainArc As TPD.PlantControlArc
        Dim TWDHWArc As TPD.PlantControlArc

        With plnt
            PrimaryController = .AddController
            BoilerController = .AddController
            DHWController = .AddController
            TankHeatController = .AddController
            PumpController = .AddController
            SHWTempController = .AddController
            ' Stays Nothing unless the UK BR Studio branch below creates it.
            SHWOverrideController = Nothing

            HPumpCtlArc = PrimaryController.AddControlArc(HPump)
            TankDHWChainArc = TankHeatController.AddChainArc(DHWController)
            TWChainArc = PrimaryController.AddChainArc(DHWController)
            BoilerChainArc = PrimaryController.AddChainArc(BoilerController)
            PumpCtlArc = TankHeatController.AddControlArc(DHWPump)
            DHWChainArc = TankHeatController.AddChainArc(PumpController)

            SHWPumpCtlArc = Nothing

            ' In UK BR Studio a user override controller drives the SHW pump
            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then

                ' override controller for the SHW pump
                SHWOverrideController = .AddController
                SHWChainArc = SHWOverrideController.AddChainArc(SHWTempController)
                SHWPumpCtlArc = SHWOverrideController.AddControlArc(SHWPump)
                TWDHWArc = SHWOverrideController.AddChainArc(DHWController)
                SHWOverrideController.SetPosition(offset.X + 180, offset.Y + 300)
                SHWOverrideController.ControlType = TPD.tpdControlType.tpdControlOnOff

            Else
                ' SHW temperature controller drives the SHW pump directly
                SHWPumpCtlArc = SHWTempController.AddControlArc(SHWPump)

            End If

            DHWTankArc = DHWController.AddSensorArcToComponent(DHWGroup, 1)
            TankHeatArc = BoilerController.AddSensorArcToComponent(HHeatGroup, 1)

            ' SHW pump outlet and bottom of tank
            SHWSensorArc = SHWTempController.AddSensorArc(SHWPump.GetOutputPipe(1, 1))
            SHWArc = SHWTempController.AddSensorArc(TankBottom.GetOutputPipe(1, 1))

            ' DHW temp
            DHWTempArc = PumpController.AddSensorArc(DHWGroup.GetOutputPipe(1, 1))

            ' set the positions...?
            PrimaryController.SetPosition(offset.X + 120, offset.Y + 70)
            DHWController.SetPosition(offset.X + 340, offset.Y + 260)
            BoilerController.SetPosition(offset.X + 140, offset.Y + 120)
            TankHeatController.SetPosition(offset.X + 310, offset.Y + 180)
            PumpController.SetPosition(offset.X + 340, offset.Y + 200)
            SHWTempController.SetPosition(offset.X + 210, offset.Y + 330)

            ' controller badge for PrimaryCtrlr
            PrimaryController.ControlType = TPD.tpdControlType.tpdControlSubRoutine

            ' TankFullCtrlr
            TankHeatController.ControlType = TPD.tpdControlType.tpdControlOnOff

            ' TankFullCtrlr
            DHWController.Band = 0.1
            ' Proportional output limited to the range 0 to 1.
            DHWController.ControlType = TPD.tpdControlType.tpdControlProportional
            DHWController.Gradient = 1
            DHWController.Max = 1
            DHWController.Min = 0
            DHWController.SensorArc1 = DHWTankArc
            DHWController.SensorType = TPD.tpdSensorType.tpdSensorTempDrop
            DHWController.Setpoint = 0.2

            ' heating group controller
            BoilerController.Band = 0.1
            BoilerController.ControlType = TPD.tpdControlType.tpdControlProportional
            BoilerController.Gradient = 1
            BoilerController.Max = 1
            BoilerController.Min = 0
            BoilerController.SensorArc1 = TankHeatArc
            BoilerController.SensorType = TPD.tpdSensorType.tpdSensorTempDrop
            BoilerController.Setpoint = 0.2

            ' SHWTempController
            SHWTempController.ControlType = TPD.tpdControlType.tpdControlOr
            SHWTempController.SensorArc1 = SHWSensorArc
            SHWTempController.SensorArc2 = SHWArc
            ' Or combines the two sensor arcs, the pump outlet and the tank bottom pipe, into one
            ' on/off decision for the SHW pump.
            SHWTempController.SensorType = TPD.tpdSensorType.tpdSensorTempGreaterThan
            SHWTempController.Setpoint = 1.0
            SHWTempController.Band = 1.0
            SHWTempController.Gradient = 1.0
            SHWTempController.Max = 1.0
            SHWTempController.Min = 0.0

            ' TWCtrlr
            PumpController.Band = 0
            PumpController.ControlType = TPD.tpdControlType.tpdControlProportional
            PumpController.Gradient = 1
            PumpController.Max = 1
            PumpController.Min = 0
            PumpController.SensorArc1 = DHWTempArc
            PumpController.SensorType = TPD.tpdSensorType.tpdSensorTempGreaterThan
            PumpController.Setpoint = 10

            ' Day types are 1-based. Every controller gets every calendar day type; with no day
            ' types the loop does not run.
            For i = 1 To .GetEnergyCentre.GetCalendar.GetDayTypeCount
                DayType = .GetEnergyCentre.GetCalendar.GetDayType(i)
                PrimaryController.AddDayType(DayType)
                BoilerController.AddDayType(DayType)
                DHWController.AddDayType(DayType)
                TankHeatController.AddDayType(DayType)
                PumpController.AddDayType(DayType)
                SHWTempController.AddDayType(DayType)

                ' Same condition as the one that created the override controller, so it is only
                ' used when it exists.
                If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                    SHWOverrideController.AddDayType(DayType)
                End If
            Next i

        End With

    End Sub

#End Region

#Region "Circuit Class - Methods - Clone"

    ''' <summary>
    ''' Clones the circuit and its sub circuits
    ''' </summary>
    ''' <param name="srcs">The list of fuel sources copied from the old assets to the new.</param>
    ''' <param name="renews">The list of renewables copied from the old assets to the new.</param>
    ''' <param name="grps">The list of groups copied from the old to the new.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone(ByVal srcs As Dictionary(Of FuelSource, FuelSource), _
                                    ByVal renews As Dictionary(Of Renewable, Renewable), _
                                    ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit

        ' create the new circuit
        Dim bc As New hdcircBoiler1TankSHW

        ' assign pipework properties and then clone
        bc.Name = Me.Name
        bc.BRUKL_HVACMonitoring = Me.BRUKL_HVACMonitoring
        bc.HeatingCircuit = Me.HeatingCircuit.Clone(srcs, renews, grps)
        bc.DHWCircuit = Me.DHWCircuit.Clone(srcs, renews, grps)
        bc.SHWCircuit = Me.SHWCircuit.Clone(srcs, renews, grps)

        ' Parents must point at the new circuit rather than at this one.
        bc.HeatingCircuit.Parent = bc
        bc.DHWCircuit.Parent = bc
        bc.SHWCircuit.Parent = bc

        ' re-cue the component list
        bc.InitComponents()

        ' now assign specific circuit properties
        bc.CircuitLength = Me.CircuitLength

        ' Ties both ports to the cloned circuit's own tank.
        bc.HeatingCircuit.Port.Parent = bc.DHWCircuit.Tank

        ' use this port too
        bc.SHWCircuit.Port.Parent = bc.DHWCircuit.Tank

        Return bc

    End Function

#End Region

#Region "Circuit Class - Methods - Calculate"

    Public Overrides Function RetrieveResults(ByVal doc As TPD.TPDDoc) As Collection(Of ResultContainer)

        ' get the energy centre (one giant one by default)
        Dim ec As TPD.PlantRoom = doc.EnergyCentre.GetPlantRoom(1)

        ' loop through all the components in the energy centre and assign objects
        For ic = 1 To ec.GetComponentCount
            Dim comp As TPD.PlantComponent = ec.GetComponent(ic)
            Dim guid As String = GetComponentGUID(comp)
            If guid = Me.hcircField.Boiler.GUID Then
                Me.hcircField.Boiler.TPDObject = comp
            End If
            If guid = Me.hcircField.Pump.GUID Then
                Me.hcircField.Pump.TPDObject = comp
            End If
            If guid = Me.dcircField.Pump.GUID Then
                Me.dcircField.Pump.TPDObject = comp
            End If
            If guid = Me.shwCircField.Pump.GUID Then
                Me.shwCircField.Pump.TPDObject = comp
            End If
            If guid = Me.hcircField.HeatGroup.GUID Then
                Me.hcircField.HeatGroup.TPDObject = comp
            End If
            If guid = Me.dcircField.DHWGroup.GUID Then
                Me.dcircField.DHWGroup.TPDObject = comp
            End If
            If guid = Me.dcircField.Tank.GUID Then
                Me.dcircField.Tank.TPDObject = comp
            End If
        Next

        ' get the results from the heating group and the boiler demand
        Dim HeatResults As ResultContainer = Me.hcircField.HeatGroup.GetResults
        Dim Demand As Collection(Of ResultContainer) = Me.HeatingCircuit.Boiler.GetDemand

        ' distribution efficiencies
        Dim HeatDistributionEff As Single = Me.HeatingCircuit.HeatGroup.DistributionEfficiency / 100.0

        Dim DHWDistributionEff As Single = Me.DHWCircuit.DHWGroup.DistributionEfficiency / 100.0

        ' hourly fractions of the boiler demand for DHW and heating
        Dim dhwSplit(8759) As Single
        Dim heatingSplit(8759) As Single

        ' hourly heating group demand and total boiler demand
        Dim G_Tot As Single = 0
        Dim H_Tot As Double = 0

        Dim H_adj As Single = 0
        Dim Total_adj As Single = 0

        ' 8760 hourly steps cover one non-leap year. HeatResults and every demand container must
        ' hold at least that many values.
        For i As Integer = 0 To 8759

            G_Tot = HeatResults.Values(i)

            H_Tot = 0
            ' Sums the demand of every boiler profile into one hourly total.
            For Each c As ResultContainer In Demand
                ' break down per boiler?
                H_Tot += c.Values(i)
            Next

            Total_adj = H_Tot
            ' An hour with no boiler demand gets zero for both splits, which avoids a division by
            ' zero.
            If Total_adj = 0.0 Then
                dhwSplit(i) = 0.0
                heatingSplit(i) = 0.0
            Else
                ' Start with heating group demand - adjust for distribution efficiency and store
                ' as the heating share of the total boiler demand (never more than the total),
                ' the remainder is the DHW share

                H_adj = G_Tot / HeatDistributionEff / Total_adj
                ' Capping at 1 keeps the heating share within the total, so the DHW share below
                ' never goes negative.
                If H_adj > 1.0 Then H_adj = 1.0
                heatingSplit(i) = H_adj
                dhwSplit(i) = 1.0 - heatingSplit(i)


            End If

        Next

        ' get the results from the boiler(s)
        Dim boilers As New Collection(Of ResultContainer)
        Dim hboilers As Collection(Of ResultContainer)
        hboilers = Me.hcircField.Boiler.GetResults
        For Each boiler As ResultContainer In hboilers

            ' initialise data magnitude - for split data
            Dim dhot(8759) As Single
            Dim heating(8759) As Single
            ' Each split container gets its own copy of the boiler values. CopyTo throws if Values
            ' holds more than 8760 entries.
            boiler.Values.CopyTo(dhot, 0)
            boiler.Values.CopyTo(heating, 0)

            ' split the boiler consumption into DHW and heating datasets
            Dim boilerDHW As New ResultContainer(boiler.Obj, ResultCategoryType.BoilerDHWConsumption, _
                                                  boiler.FuelSource, dhot, dhwSplit)
            Dim boilerHeating As New ResultContainer(boiler.Obj, ResultCategoryType.BoilerHeatingConsumption, _
                                                      boiler.FuelSource, heating, heatingSplit)

            boilers.Add(boilerDHW)
            boilers.Add(boilerHeating)
        Next

        ' Create the heating demand results only (on the boiler)
        ' Back calculate to obtain the hourly results according to the heating split
        ' also calculate the total heating annual energy to renormalise the boiler capacities
        Dim annualheating As Double = 0

        ' use a dictionary to store annual values for each boiler profile. Can't add anything to profile datasets.
        Dim boilerannualheatingallocation As New Dictionary(Of compBoilerProfile, Double)
        For Each demandin As ResultContainer In Demand
            annualheating += demandin.GetAnnualValue

            ' add the annual value for each boiler to the dictionary
            boilerannualheatingallocation.Add(demandin.Obj, demandin.GetAnnualValue)

            ' redistribute the profile for heating
            Dim hd(8759) As Single
            ' Same 8760-entry limit as the boiler copies above.
            demandin.Values.CopyTo(hd, 0)
            Dim hdemand As New ResultContainer(demandin.Obj, ResultCategoryType.HeatingDemand, _
                                                  Nothing, hd, heatingSplit)
            boilers.Add(hdemand)
        Next

        ' Renormalise boiler capacities when boiler profiles specified
        ' in TPDx but disabled in BRUKL...
        ' -------------------------------
        ' replace the boiler capacities accounting for smaller heat demand (can not be larger)
        Me.HeatingCircuit.Boiler.CustomBoilerProfiles.Clear()
        For Each heatingprofile As compBoilerProfile In Me.HeatingCircuit.Boiler.BoilerProfiles

            ' renormalise the boiler capacity by the total annual heating demand (disabled DHW)
            Dim hcap As Double = 0.0
            If Not annualheating = 0.0 Then
                ' Each profile's capacity becomes its percentage of the annual heating demand. For
                ' example, a profile with 30,000 of a 120,000 total gets 25. When there is no
                ' annual heating, every profile keeps 0.
                hcap = boilerannualheatingallocation.Item(heatingprofile) / annualheating * 100.0
            End If
            Dim fs As tpdxEnums.FuelType = heatingprofile.FuelSource.Type
            Dim heatingprofilecopy As compBoilerProfile = heatingprofile.Copy
            heatingprofilecopy.Capacity = hcap
            Me.HeatingCircuit.Boiler.CustomBoilerProfiles.Add(heatingprofilecopy)
        Next

        '  pump results..?
        boilers.Add(Me.hcircField.Pump.GetResults)
        boilers.Add(Me.dcircField.Pump.GetResults)
        boilers.Add(Me.shwCircField.Pump.GetResults)

        ' get the group results too...
        boilers.Add(Me.hcircField.HeatGroup.GetResults)
        boilers.Add(Me.dcircField.DHWGroup.GetResults)

        Return boilers

    End Function

#End Region

#Region "Circuit Class - Methods - Content"

    ' size of the circuit diagram
    Public Overrides ReadOnly Property Size() As Point
        Get
            ' Sized to enclose the export positions, which reach x = 390 and y = 330 from the
            ' offset.
            Size = New Point(470, 370)
        End Get
    End Property

#End Region

#Region "Circuit Class - Methods - Serialisation"

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)

        MyBase.Serialise(node)

        ' These element names form the stored layout; renaming them changes what gets written.
        node.Serialise("hcirc", hcircField)
        node.Serialise("dcirc", dcircField)
        node.Serialise("shwCirc", shwCircField)

    End Sub

#End Region

End Class  ' Circuit
