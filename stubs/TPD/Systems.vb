' Stand-in for the host program's plant-document library (TPD): air systems, their components, ducts, component groups, system zones and zone components.
Imports System.Reflection

Namespace TPD

    ''' <summary>
    ''' The plant groups a component is attached to, one per slot (heating, cooling, DHW,
    ''' refrigerant, fuel, electrical 1 and 2). Attaching puts the component in the group's list,
    ''' where the group's GetComponent finds it again.
    ''' </summary>
    <Serializable()> _
    Friend Class GroupLinks
        Private ReadOnly slots As New Dictionary(Of String, PlantComponent)

        Friend Sub SetGroup(ByVal slot As String, ByVal group As PlantComponent, ByVal member As Object)
            Dim old As PlantComponent = Nothing
            If slots.TryGetValue(slot, old) Then
                old.attached.Remove(member)
                slots.Remove(slot)
            End If
            If group IsNot Nothing Then
                slots(slot) = group
                If Not group.attached.Contains(member) Then group.attached.Add(member)
            End If
        End Sub

        ''' <summary>
        ''' The same groups for a copied component, which joins each of them.
        ''' </summary>
        Friend Function CopyFor(ByVal member As Object) As GroupLinks
            Dim copy As New GroupLinks()
            For Each pair As KeyValuePair(Of String, PlantComponent) In slots
                copy.SetGroup(pair.Key, pair.Value, member)
            Next
            Return copy
        End Function
    End Class

    Friend Module Copies
        ''' <summary>
        ''' Gives a memberwise copy its own sized variables and profile data.
        ''' </summary>
        Friend Sub CopyOwnedData(ByVal copy As Object)
            Dim t As Type = copy.GetType()
            While t IsNot Nothing
                For Each field As FieldInfo In t.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                    Dim data As ProfileData = TryCast(field.GetValue(copy), ProfileData)
                    If data IsNot Nothing Then field.SetValue(copy, data.Copy())
                Next
                t = t.BaseType
            End While
        End Sub
    End Module

    Public Interface ISystem
        Property Name() As String
        ReadOnly Property GUID() As String
        Property Multiplicity() As Integer
        Function AddFan() As Fan
        Function AddHeatingCoil() As HeatingCoil
        Function AddCoolingCoil() As CoolingCoil
        Function AddDamper() As Damper
        Function AddJunction() As Junction
        Function AddSystemZone() As SystemZone
        Function AddController() As Controller
        Function AddDuct(ByVal fromComponent As SystemComponent, ByVal fromPort As Integer, ByVal toComponent As SystemComponent, ByVal toPort As Integer) As Duct
        Function AddGroup(ByVal components() As SystemComponent, Optional ByVal controllers() As Controller = Nothing) As ComponentGroup
    End Interface

    ''' <summary>
    ''' An air system: its components in the order added (groups included), ducts and controllers.
    ''' </summary>
    <Serializable()> _
    Public Class System
        Implements ISystem

        Private ReadOnly room As PlantRoom
        Private ReadOnly guidField As String = NewGuid()
        Private ReadOnly components As New List(Of SystemComponent)
        Private ReadOnly ducts As New List(Of Duct)
        Private ReadOnly controllers As New List(Of Controller)
        Private systemSchedule As PlantSchedule

        Friend Sub New(ByVal owner As PlantRoom)
            room = owner
        End Sub

        Public Property Name() As String Implements ISystem.Name
        Public Property Multiplicity() As Integer = 1 Implements ISystem.Multiplicity

        Public ReadOnly Property GUID() As String Implements ISystem.GUID
            Get
                Return guidField
            End Get
        End Property

        Public Function GetPlantRoom() As PlantRoom
            Return room
        End Function

        Public Function GetComponentCount() As Integer
            Return components.Count
        End Function

        Public Function GetComponent(ByVal index As Integer) As SystemComponent
            Return ItemAt(components, index)
        End Function

        Private Function Attach(Of T As SystemComponent)(ByVal component As T) As T
            component.sys = Me
            component.Name = component.GetType().Name & " " & (components.Count + 1).ToString()
            components.Add(component)
            Return component
        End Function

        Public Function AddFan() As Fan Implements ISystem.AddFan
            Return Attach(New Fan())
        End Function

        Public Function AddHeatingCoil() As HeatingCoil Implements ISystem.AddHeatingCoil
            Return Attach(New HeatingCoil())
        End Function

        Public Function AddCoolingCoil() As CoolingCoil Implements ISystem.AddCoolingCoil
            Return Attach(New CoolingCoil())
        End Function

        Public Function AddDXCoil() As DXCoil
            Return Attach(New DXCoil())
        End Function

        Public Function AddDamper() As Damper Implements ISystem.AddDamper
            Return Attach(New Damper())
        End Function

        Public Function AddExchanger() As Exchanger
            Return Attach(New Exchanger())
        End Function

        Public Function AddOptimiser() As Optimiser
            Return Attach(New Optimiser())
        End Function

        Public Function AddJunction() As Junction Implements ISystem.AddJunction
            Return Attach(New Junction())
        End Function

        Public Function AddSystemZone() As SystemZone Implements ISystem.AddSystemZone
            Return Attach(New SystemZone())
        End Function

        Public Function AddController() As Controller Implements ISystem.AddController
            Return AddTo(controllers, New Controller())
        End Function

        ''' <summary>
        ''' Connects port fromPort of one component to port toPort of another.
        ''' </summary>
        Public Function AddDuct(ByVal fromComponent As SystemComponent, ByVal fromPort As Integer, ByVal toComponent As SystemComponent, ByVal toPort As Integer) As Duct Implements ISystem.AddDuct
            Return AddTo(ducts, New Duct(fromComponent, fromPort, toComponent, toPort))
        End Function

        ''' <summary>
        ''' Moves the components (and controllers) into a new group, which takes their place in
        ''' the system. Each duct between a grouped and an ungrouped component becomes a junction
        ''' at the group's edge; these come first in the group's components.
        ''' </summary>
        Public Function AddGroup(ByVal components() As SystemComponent, Optional ByVal controllers() As Controller = Nothing) As ComponentGroup Implements ISystem.AddGroup
            Dim members As New List(Of SystemComponent)(components)
            Dim edges As Integer = 0
            For Each d As Duct In ducts
                If members.Contains(d.FromComponent) Xor members.Contains(d.ToComponent) Then edges += 1
            Next
            For Each member As SystemComponent In members
                Me.components.Remove(member)
            Next
            If controllers IsNot Nothing Then
                For Each controller As Controller In controllers
                    Me.controllers.Remove(controller)
                Next
            End If
            Dim group As ComponentGroup = Attach(New ComponentGroup(members, controllers, edges))
            Return group
        End Function

        Public Sub SetSystemSchedule(ByVal schedule As PlantSchedule)
            systemSchedule = schedule
        End Sub

        ''' <summary>
        ''' Adds to the energy centre a schedule for this system, named "&lt;system name&gt; -
        ''' Schedule", for the given loads.
        ''' </summary>
        Public Function GenerateSchedule(ByVal loads As tpdScheduleLoads) As PlantSchedule
            Dim schedule As PlantSchedule = room.GetEnergyCentre().AddSchedule(tpdScheduleType.tpdScheduleType_DAILY_WEEKLY)
            schedule.Name = Name & " - Schedule"
            schedule.FunctionType = tpdScheduleFunctionType.tpdScheduleFunctionType_VALUE
            schedule.FunctionLoads = loads
            Return schedule
        End Function
    End Class

    ''' <summary>
    ''' A connection between two ports, with the bends added to it.
    ''' </summary>
    <Serializable()> _
    Public Class Duct
        Private ReadOnly nodes As New List(Of Global.System.Drawing.Point)
        Friend ReadOnly FromComponent As SystemComponent
        Friend ReadOnly FromPort As Integer
        Friend ReadOnly ToComponent As SystemComponent
        Friend ReadOnly ToPort As Integer

        Friend Sub New(ByVal fromC As SystemComponent, ByVal fromP As Integer, ByVal toC As SystemComponent, ByVal toP As Integer)
            FromComponent = fromC
            FromPort = fromP
            ToComponent = toC
            ToPort = toP
        End Sub

        Public Sub AddNode(ByVal x As Integer, ByVal y As Integer)
            nodes.Add(New Global.System.Drawing.Point(x, y))
        End Sub
    End Class

    ''' <summary>
    ''' What every component of an air system or of its zones has: name, GUID, schedule and the
    ''' plant groups it is attached to.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class AirSideComponent
        Private guidField As String = NewGuid()
        Protected schedule As PlantSchedule
        Friend links As New GroupLinks()

        Public Property Name() As String = ""

        Public ReadOnly Property GUID() As String
            Get
                Return guidField
            End Get
        End Property

        Public Sub RemoveSchedule()
            schedule = Nothing
        End Sub

        ''' <summary>
        ''' A copy with its own GUID and data, in the same groups.
        ''' </summary>
        Protected Function CopyWithNewGuid() As AirSideComponent
            Dim c As AirSideComponent = CType(MemberwiseClone(), AirSideComponent)
            c.guidField = NewGuid()
            CopyOwnedData(c)
            c.links = links.CopyFor(c)
            Return c
        End Function
    End Class

    ''' <summary>
    ''' A component of an air system: its system, place on the diagram and schedule.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class SystemComponent
        Inherits AirSideComponent

        Private position As Global.System.Drawing.Point
        Private direction As tpdDirection
        Friend sys As System

        Public Function GetSystem() As System
            Return sys
        End Function

        Public Sub SetPosition(ByVal x As Integer, ByVal y As Integer)
            position = New Global.System.Drawing.Point(x, y)
        End Sub

        Public Sub SetDirection(ByVal dir As tpdDirection)
            direction = dir
        End Sub

        Public Sub SetSchedule(ByVal sched As PlantSchedule)
            schedule = sched
        End Sub

        ''' <summary>
        ''' A copy for a group's multiplicity.
        ''' </summary>
        Friend Overridable Function Copy() As SystemComponent
            Return CType(CopyWithNewGuid(), SystemComponent)
        End Function
    End Class

    <Serializable()> _
    Public Class Junction
        Inherits SystemComponent
    End Class

    Public Interface IFan
        ReadOnly Property DesignFlowRate() As SizedFlowVariable
        Property DesignFlowType() As tpdFlowRateType
        ReadOnly Property MinimumFlowRate() As SizedFlowVariable
        Property MinimumFlowType() As tpdFlowRateType
        ReadOnly Property OverallEfficiency() As ProfileData
        Property Pressure() As Double
        Property HeatGainFactor() As Double
    End Interface

    <Serializable()> _
    Public Class Fan
        Inherits SystemComponent
        Implements IFan

        Public ReadOnly Property DesignFlowRate() As New SizedFlowVariable() Implements IFan.DesignFlowRate
        Public Property DesignFlowType() As tpdFlowRateType Implements IFan.DesignFlowType
        Public ReadOnly Property MinimumFlowRate() As New SizedFlowVariable() Implements IFan.MinimumFlowRate
        Public Property MinimumFlowType() As tpdFlowRateType Implements IFan.MinimumFlowType
        Public ReadOnly Property OverallEfficiency() As New ProfileData() Implements IFan.OverallEfficiency
        Public ReadOnly Property PartLoad() As New ProfileData()
        Public Property Pressure() As Double Implements IFan.Pressure
        Public Property HeatGainFactor() As Double Implements IFan.HeatGainFactor

        Public Sub SetElectricalGroup1(ByVal group As ElectricalGroup)
            links.SetGroup("Electrical1", group, Me)
        End Sub
    End Class

    ''' <summary>
    ''' A coil with a duty, and the design conditions the duty is sized for.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class SizedCoil
        Inherits SystemComponent

        Public ReadOnly Property Duty() As New SizedVariable()

        Public Function GetDesignConditionCount() As Integer
            Return Duty.GetDesignConditionCount()
        End Function

        Public Function GetDesignCondition(ByVal index As Integer) As DesignConditionLoad
            Return Duty.GetDesignCondition(index)
        End Function
    End Class

    <Serializable()> _
    Public Class HeatingCoil
        Inherits SizedCoil

        Public ReadOnly Property MaximumOffcoil() As New ProfileData()
        Public ReadOnly Property Setpoint() As New ProfileData()

        Public Sub SetHeatingGroup(ByVal group As HeatingGroup)
            links.SetGroup("Heating", group, Me)
        End Sub

        Public Sub RemoveHeatingGroup()
            links.SetGroup("Heating", Nothing, Me)
        End Sub

        Public Sub SetFuelGroup(ByVal group As FuelGroup)
            links.SetGroup("Fuel", group, Me)
        End Sub

        Public Sub SetElectricalGroup1(ByVal group As ElectricalGroup)
            links.SetGroup("Electrical1", group, Me)
        End Sub
    End Class

    <Serializable()> _
    Public Class CoolingCoil
        Inherits SizedCoil

        Public ReadOnly Property MinimumOffcoil() As New ProfileData()
        Public ReadOnly Property BypassFactor() As New ProfileData()

        Public Sub SetCoolingGroup(ByVal group As CoolingGroup)
            links.SetGroup("Cooling", group, Me)
        End Sub

        Public Sub RemoveCoolingGroup()
            links.SetGroup("Cooling", Nothing, Me)
        End Sub
    End Class

    <Serializable()> _
    Public Class DXCoil
        Inherits SystemComponent

        Public ReadOnly Property CoolingDuty() As New SizedVariable()
        Public ReadOnly Property HeatingDuty() As New SizedVariable()
        Public ReadOnly Property BypassFactor() As New ProfileData()
        Public ReadOnly Property CoolingSetpoint() As New ProfileData()
        Public ReadOnly Property HeatingSetpoint() As New ProfileData()
        Public ReadOnly Property MaximumOffcoil() As New ProfileData()
        Public ReadOnly Property MinimumOffcoil() As New ProfileData()

        Public Sub SetRefrigerantGroup(ByVal group As RefrigerantGroup)
            links.SetGroup("Refrigerant", group, Me)
        End Sub
    End Class

    Public Interface IDamper
        Property Capacity() As Double
        Property DesignFlowType() As tpdFlowRateType
        Property DesignPressureDrop() As Double
        Property MinimumFlowType() As tpdFlowRateType
    End Interface

    <Serializable()> _
    Public Class Damper
        Inherits SystemComponent
        Implements IDamper

        Public Property Capacity() As Double Implements IDamper.Capacity
        Public Property DesignFlowType() As tpdFlowRateType Implements IDamper.DesignFlowType
        Public Property DesignPressureDrop() As Double Implements IDamper.DesignPressureDrop
        Public Property MinimumFlowType() As tpdFlowRateType Implements IDamper.MinimumFlowType
    End Class

    Public Interface IExchanger
        ReadOnly Property SensibleEfficiency() As ProfileData
        ReadOnly Property LatentEfficiency() As ProfileData
        ReadOnly Property Setpoint() As ProfileData
    End Interface

    <Serializable()> _
    Public Class Exchanger
        Inherits SystemComponent
        Implements IExchanger

        Public ReadOnly Property SensibleEfficiency() As New ProfileData() Implements IExchanger.SensibleEfficiency
        Public ReadOnly Property LatentEfficiency() As New ProfileData() Implements IExchanger.LatentEfficiency
        Public ReadOnly Property Setpoint() As New ProfileData() Implements IExchanger.Setpoint
        Public Property ExchLatType() As tpdExchangerLatentType
        Public Property SetpointMethod() As tpdSetpointMethod
    End Class

    Public Interface IOptimiser
        Property DesignFlowType() As tpdFlowRateType
        Property DesignPressureDrop() As Double
        ReadOnly Property MinFreshAirRate() As SizedFlowVariable
        Property MinFreshAirType() As tpdFlowRateType
    End Interface

    <Serializable()> _
    Public Class Optimiser
        Inherits SystemComponent
        Implements IOptimiser

        Public Property Capacity() As Double
        Public ReadOnly Property DesignFlowRate() As New SizedFlowVariable()
        Public Property DesignFlowType() As tpdFlowRateType Implements IOptimiser.DesignFlowType
        Public Property DesignPressureDrop() As Double Implements IOptimiser.DesignPressureDrop
        Public ReadOnly Property MinFreshAirRate() As New SizedFlowVariable() Implements IOptimiser.MinFreshAirRate
        Public Property MinFreshAirType() As tpdFlowRateType Implements IOptimiser.MinFreshAirType
        Public ReadOnly Property Setpoint() As New ProfileData()
        Public Property ScheduleMode() As tpdOptimiserScheduleMode
    End Class

    Public Interface ISystemZone
        ReadOnly Property FlowRate() As SizedFlowVariable
    End Interface

    ''' <summary>
    ''' A zone on an air system: the zone loads it serves and the zone components in it.
    ''' </summary>
    <Serializable()> _
    Public Class SystemZone
        Inherits SystemComponent
        Implements ISystemZone

        Private zoneLoads As New List(Of ZoneLoad)
        Private zoneComponents As New List(Of ZoneComponent)

        Public ReadOnly Property FlowRate() As New SizedFlowVariable() Implements ISystemZone.FlowRate
        Public ReadOnly Property FreshAir() As New SizedFlowVariable()
        Public Property Flags() As Integer
        ''' <summary>
        ''' A COM boolean: -1 for a displacement ventilated zone.
        ''' </summary>
        Public Property DisplacementVent() As Integer

        Public Sub AddZoneLoad(ByVal load As ZoneLoad)
            zoneLoads.Add(load)
        End Sub

        Public Function GetZoneLoad(ByVal index As Integer) As ZoneLoad
            Return ItemAt(zoneLoads, index)
        End Function

        Private Function Attach(Of T As ZoneComponent)(ByVal component As T) As T
            component.zone = Me
            component.Name = component.GetType().Name & " " & (zoneComponents.Count + 1).ToString()
            zoneComponents.Add(component)
            Return component
        End Function

        Public Function AddRadiator() As Radiator
            Return Attach(New Radiator())
        End Function

        Public Function AddFanCoilUnit() As FanCoilUnit
            Return Attach(New FanCoilUnit())
        End Function

        Public Function AddDXCoilUnit() As DXCoilUnit
            Return Attach(New DXCoilUnit())
        End Function

        Public Function AddChilledBeam() As ChilledBeam
            Return Attach(New ChilledBeam())
        End Function

        Public Sub SetDHWGroup(ByVal group As DHWGroup)
            links.SetGroup("DHW", group, Me)
        End Sub

        Public Sub RemoveDHWGroup()
            links.SetGroup("DHW", Nothing, Me)
        End Sub

        Public Sub SetElectricalGroup1(ByVal group As ElectricalGroup)
            links.SetGroup("Electrical1", group, Me)
        End Sub

        Public Sub SetElectricalGroup2(ByVal group As ElectricalGroup)
            links.SetGroup("Electrical2", group, Me)
        End Sub

        Friend Overrides Function Copy() As SystemComponent
            Dim c As SystemZone = CType(MyBase.Copy(), SystemZone)
            c.zoneLoads = New List(Of ZoneLoad)(zoneLoads)
            c.zoneComponents = New List(Of ZoneComponent)
            For Each component As ZoneComponent In zoneComponents
                c.zoneComponents.Add(component.CopyInto(c))
            Next
            Return c
        End Function
    End Class

    Public Interface IComponentGroup
        Function GetComponent(ByVal index As Integer) As SystemComponent
        Sub SetMultiplicity(ByVal count As Integer)
    End Interface

    ''' <summary>
    ''' Grouped components repeated Multiplicity times. Its components are first the junctions at
    ''' its edge, then each copy's components in the order they were grouped.
    ''' </summary>
    <Serializable()> _
    Public Class ComponentGroup
        Inherits SystemComponent
        Implements IComponentGroup

        Private ReadOnly edgeJunctions As New List(Of SystemComponent)
        Private ReadOnly copies As New List(Of List(Of SystemComponent))
        Private ReadOnly controllers As New List(Of Controller)

        Friend Sub New(ByVal members As List(Of SystemComponent), ByVal groupControllers() As Controller, ByVal edges As Integer)
            For i As Integer = 1 To edges
                edgeJunctions.Add(New Junction())
            Next
            copies.Add(members)
            If groupControllers IsNot Nothing Then controllers.AddRange(groupControllers)
        End Sub

        Public Function GetComponentCount() As Integer
            Return edgeJunctions.Count + copies.Count * copies(0).Count
        End Function

        Public Function GetComponent(ByVal index As Integer) As SystemComponent Implements IComponentGroup.GetComponent
            If index < 1 OrElse index > GetComponentCount() Then Return Nothing
            If index <= edgeJunctions.Count Then Return edgeJunctions(index - 1)
            Dim i As Integer = index - edgeJunctions.Count - 1
            Dim setSize As Integer = copies(0).Count
            Return copies(i \ setSize)(i Mod setSize)
        End Function

        ''' <summary>
        ''' Makes count copies of the grouped components, the first being the originals.
        ''' </summary>
        Public Sub SetMultiplicity(ByVal count As Integer) Implements IComponentGroup.SetMultiplicity
            While copies.Count < count
                Dim copy As New List(Of SystemComponent)
                For Each component As SystemComponent In copies(0)
                    copy.Add(component.Copy())
                Next
                copies.Add(copy)
            End While
            While copies.Count > Math.Max(count, 1)
                copies.RemoveAt(copies.Count - 1)
            End While
        End Sub
    End Class

    ''' <summary>
    ''' A component in a system zone.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class ZoneComponent
        Inherits AirSideComponent

        Friend zone As SystemZone

        ''' <summary>
        ''' The system of the zone this component is in.
        ''' </summary>
        Public Function GetSystem() As System
            Return zone.GetSystem()
        End Function

        Friend Function CopyInto(ByVal newZone As SystemZone) As ZoneComponent
            Dim c As ZoneComponent = CType(CopyWithNewGuid(), ZoneComponent)
            c.zone = newZone
            Return c
        End Function
    End Class

    <Serializable()> _
    Public Class Radiator
        Inherits ZoneComponent

        Public ReadOnly Property Duty() As New SizedVariable()

        Public Function GetDesignConditionCount() As Integer
            Return Duty.GetDesignConditionCount()
        End Function

        Public Function GetDesignCondition(ByVal index As Integer) As DesignConditionLoad
            Return Duty.GetDesignCondition(index)
        End Function

        Public Sub SetHeatingGroup(ByVal group As HeatingGroup)
            links.SetGroup("Heating", group, Me)
        End Sub

        Public Sub RemoveHeatingGroup()
            links.SetGroup("Heating", Nothing, Me)
        End Sub

        Public Sub SetFuelGroup(ByVal group As FuelGroup)
            links.SetGroup("Fuel", group, Me)
        End Sub

        Public Sub SetElectricalGroup1(ByVal group As ElectricalGroup)
            links.SetGroup("Electrical1", group, Me)
        End Sub
    End Class

    ''' <summary>
    ''' What fan coil and DX coil units have: duties, flow rate, efficiencies and control.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class ZoneCoilUnit
        Inherits ZoneComponent

        Public ReadOnly Property CoolingDuty() As New SizedVariable()
        Public ReadOnly Property HeatingDuty() As New SizedVariable()
        Public ReadOnly Property DesignFlowRate() As New SizedFlowVariable()
        Public Property DesignFlowType() As tpdFlowRateType
        Public Property MinimumFlowType() As tpdFlowRateType
        Public ReadOnly Property BypassFactor() As New ProfileData()
        Public ReadOnly Property OverallEfficiency() As New ProfileData()
        Public ReadOnly Property PartLoad() As New ProfileData()
        Public Property ControlMethod() As tpdFancoilControlMethod

        Public Sub SetElectricalGroup1(ByVal group As ElectricalGroup)
            links.SetGroup("Electrical1", group, Me)
        End Sub
    End Class

    Public Interface IFanCoilUnit
        Property Pressure() As Double
        Property HeatGainFactor() As Double
        Property ZonePosition() As tpdZoneComponentPosition
    End Interface

    <Serializable()> _
    Public Class FanCoilUnit
        Inherits ZoneCoilUnit
        Implements IFanCoilUnit

        Public ReadOnly Property MinimumFlowRate() As New SizedFlowVariable()
        Public Property Pressure() As Double Implements IFanCoilUnit.Pressure
        Public Property HeatGainFactor() As Double Implements IFanCoilUnit.HeatGainFactor
        Public Property ZonePosition() As tpdZoneComponentPosition Implements IFanCoilUnit.ZonePosition

        Public Sub SetHeatingGroup(ByVal group As HeatingGroup)
            links.SetGroup("Heating", group, Me)
        End Sub

        Public Sub SetCoolingGroup(ByVal group As CoolingGroup)
            links.SetGroup("Cooling", group, Me)
        End Sub

        Public Sub SetElectricalGroup2(ByVal group As ElectricalGroup)
            links.SetGroup("Electrical2", group, Me)
        End Sub
    End Class

    Public Interface IDXCoilUnit
        Property Pressure() As Double
        Property HeatGainFactor() As Double
        Property ZonePosition() As tpdZoneComponentPosition
    End Interface

    <Serializable()> _
    Public Class DXCoilUnit
        Inherits ZoneCoilUnit
        Implements IDXCoilUnit

        Public Property Pressure() As Double Implements IDXCoilUnit.Pressure
        Public Property HeatGainFactor() As Double Implements IDXCoilUnit.HeatGainFactor
        Public Property ZonePosition() As tpdZoneComponentPosition Implements IDXCoilUnit.ZonePosition

        Public Sub SetRefrigerantGroup(ByVal group As RefrigerantGroup)
            links.SetGroup("Refrigerant", group, Me)
        End Sub
    End Class

    <Serializable()> _
    Public Class ChilledBeam
        Inherits ZoneComponent

        Public ReadOnly Property CoolingDuty() As New SizedVariable()
        Public ReadOnly Property HeatingDuty() As New SizedVariable()
        Public ReadOnly Property BypassFactor() As New ProfileData()
        Public Property DesignFlowType() As tpdFlowRateType
        Public Property ZonePosition() As tpdZoneComponentPosition
        Public Property Flags() As Integer

        Public Sub SetHeatingGroup(ByVal group As HeatingGroup)
            links.SetGroup("Heating", group, Me)
        End Sub

        Public Sub SetCoolingGroup(ByVal group As CoolingGroup)
            links.SetGroup("Cooling", group, Me)
        End Sub
    End Class

End Namespace
