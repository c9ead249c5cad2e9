''' <summary>
''' Defines two packaged VAV baseline systems and the per-zone member class used by the reheat
''' system. Each system constructor scans the project's existing systems for a heat pump circuit and
''' heating plant it can reuse. Only when none is found does it create new ones and register them in
''' the plantroom; it then points its cooling, heating and pre-heat coils at them. Adding a zone or
''' replacing the zone collection runs SetupMember on the affected members, which applies fixed
''' sizing fractions, temperature differences and exchanger settings. ClearSystem removes shared
''' plant only when no other system still relies on it, and Clone and Serialise carry the circuit
''' references across through a group map or plantroom indices.
''' </summary>
Public Class npoPackVAVPFP
    Inherits sysPFPVAV
#Region "Basic Fields"
    ''' <summary>
    ''' Heat pump circuit shared by every npoPackVAVPFP system in the project; its refrigerant group
    ''' feeds the cooling coil.
    ''' </summary>
    Private coolCircField As hcHeatPump = Nothing
    ''' <summary>
    ''' Electric group shared with any other sysBaseline6, sysBaseline8 or sysBaseline10 system, and
    ''' used by the heating coil, the pre-heat coil and each member's radiator.
    ''' </summary>
    Private heatCircField As ElecGroup = Nothing
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager
#End Region

#Region "Basic Methods"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal proj As Model)
        Dim bNew As Boolean = True
        Dim coolGrp As RefGroup = Nothing, heatGrp As ElecGroup = Nothing
        For Each sys As HVACSystem In proj.Systems
            ' Matches on the exact runtime class through GetType, so a derived class does not
            ' match. The first other match supplies both the circuit and its refrigerant group.
            If sys IsNot Me And sys.GetType Is GetType(npoPackVAVPFP) Then
                bNew = False
                Dim pSys As npoPackVAVPFP = sys
                coolCircField = pSys.CoolingCircuit
                coolGrp = coolCircField.RefrigerantGroup
                Exit For
            End If
        Next
        If bNew Then
            coolGrp = New RefGroup
            coolCircField = New hcHeatPump(coolGrp)
            ' A newly created circuit is locked, added to the plantroom and given sizing fractions
            ' of 1.15 for cooling and 1.25 for heating. A reused circuit keeps whatever fractions
            ' it already has.
            coolCircField.Locked = True
            proj.Plantroom.Circuits.Add(coolCircField)
            coolCircField.HeatPump.CoolingSizeFraction = 1.15
            coolCircField.HeatPump.HeatingSizeFraction = 1.25
        End If
        bNew = True
        For Each sys As HVACSystem In proj.Systems
            ' Any other sysBaseline6, 8 or 10 system can supply the electric group. Each branch
            ' casts to the class that exposes it: npoPackVAVPFP.HeatingCircuit,
            ' npoVAVPFP.HeatingCircuit or npoHeatingVentilation.HeatElec.
            If sys IsNot Me And (sys.Type = tpdxEnums.SystemType.sysBaseline6 Or sys.Type = tpdxEnums.SystemType.sysBaseline8 Or sys.Type = tpdxEnums.SystemType.sysBaseline10) Then
                bNew = False
                If sys.Type = tpdxEnums.SystemType.sysBaseline6 Then
                    Dim pSys As npoPackVAVPFP = sys
                    heatCircField = pSys.HeatingCircuit
                    heatGrp = heatCircField
                    Exit For
                ElseIf sys.Type = tpdxEnums.SystemType.sysBaseline8 Then
                    Dim pSys As npoVAVPFP = sys
                    heatCircField = pSys.HeatingCircuit
                    heatGrp = heatCircField
                    Exit For
                ElseIf sys.Type = tpdxEnums.SystemType.sysBaseline10 Then
                    Dim pSys As npoHeatingVentilation = sys
                    heatCircField = pSys.HeatElec
                    heatGrp = heatCircField
                    Exit For
                End If
            End If
        Next
        ' With no donor found, a named ElecGroup is created and registered. Here heatGrp and
        ' heatCircField are the same object.
        If bNew Then
            heatGrp = New ElecGroup
            heatGrp.Name = rm.GetString("LBL_ElectricalGroupDirectElectric")
            heatCircField = heatGrp
            proj.Plantroom.ElectricGroups.Add(heatGrp)
        End If
        ' CoolingOnly is set on every construction, including when the refrigerant group was
        ' reused from another system.
        coolGrp.CoolingOnly = True
        Me.CoolingCoil.RefrigerantGroup = coolGrp
        Me.HeatingCoil.ElecGroup = heatGrp
        Me.PreHeatCoil.ElecGroup = heatGrp
    End Sub
#End Region

#Region "Project Tree"
    Public ReadOnly Property CoolingCircuit() As BaseCircuit
        Get
            Return coolCircField
        End Get
    End Property
    Public ReadOnly Property HeatingCircuit() As ElecGroup
        Get
            Return heatCircField
        End Get
    End Property
    Public Overrides ReadOnly Property IsAshrae() As Boolean
        Get
            Return True
        End Get
    End Property
    <OurCategory("LBL_System")> _
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            ' Other constructors and ClearSystem identify this class by the sysBaseline6 value,
            ' both for sharing and for deciding when plant can be removed.
            Return tpdxEnums.SystemType.sysBaseline6
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_ASHRAESys6FullName")
        End Get
    End Property
    ''' <summary>
    ''' Only a member whose zone GUID equals the added zone's GUID is configured. If the base call
    ''' produced no such member, SetupMember is skipped.
    ''' </summary>
    Public Overrides Sub AddZone(ByVal _zone As Zone)
        MyBase.AddZone(_zone)
        Dim member As sysPFPVAVMember = Nothing
        For Each sysMem As sysPFPVAVMember In Members
            If sysMem.Zone.GUID = _zone.GUID Then ' Should just be a new one
                member = sysMem
                Exit For
            End If
        Next
        If member IsNot Nothing Then
            Me.SetupMember(member)
        End If
    End Sub
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return MyBase.Zones
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            ' Replacing the collection re-runs SetupMember on every member, existing ones
            ' included, so edits to those settings on a member are overwritten here.
            MyBase.Zones = value
            Dim sysMem As sysPFPVAVMember
            For Each sysMem In Members
                SetupMember(sysMem)
            Next
        End Set
    End Property
    ''' <summary>
    ''' Uses heatCircField, so the electric group must already be set before zones are added. The
    ''' radiator and heating coil get a 1.25 sizing fraction and the cooling coil gets 1.15.
    ''' </summary>
    Private Sub SetupMember(ByVal _mem As sysPFPVAVMember)
        _mem.Radiator.ElecGroup = heatCircField
        _mem.CoolingCoil.SizeFraction = 1.15
        _mem.HeatingCoil.SizeFraction = 1.25
        _mem.Radiator.SizeFraction = 1.25
        ' The coil differences go through DeltaT_CfromF and the high limit below through
        ' Temperature_CfromF, keeping difference and absolute conversions apart.
        _mem.HeatingCoil.DeltaT = DeltaT_CfromF(20)
        _mem.CoolingCoil.DeltaT = DeltaT_CfromF(20)
        _mem.TerminalFan.SFP = 0.741608
        _mem.Exchanger.SensibleEfficiency = 0.5
        _mem.Exchanger.LatentEfficiency = 0.5
        _mem.Exchanger.EnthLatentExchange = True
        _mem.Optimiser.HighLimitShutoff = Temperature_CfromF(70)
    End Sub
    Public Overrides Sub ClearSystem(ByVal newType As TPDx.tpdxEnums.SystemType)
        Dim bResult As Boolean = True
        bResult = True
        ' Switching this system to sysBaseline8 or sysBaseline10 keeps the electric group whatever
        ' else exists. Otherwise the group goes only if no other sysBaseline6, 8 or 10 system
        ' remains. Example: with one other sysBaseline10 system in the project, the loop sets
        ' bResult False and the group stays.
        If newType = tpdxEnums.SystemType.sysBaseline8 Or newType = tpdxEnums.SystemType.sysBaseline10 Then
            bResult = False
        Else
            For Each tsys As HVACSystem In tpdxGlobals.TheProject.Systems
                If tsys IsNot Me And (tsys.Type = tpdxEnums.SystemType.sysBaseline6 Or tsys.Type = tpdxEnums.SystemType.sysBaseline8 Or tsys.Type = tpdxEnums.SystemType.sysBaseline10) Then
                    bResult = False
                    Exit For
                End If
            Next
        End If
        If bResult Then
            tpdxGlobals.TheProject.Plantroom.ElectricGroups.Remove(Me.heatCircField)
        End If
        ' The heat pump circuit and its refrigerant group are removed only when no other
        ' sysBaseline6 system is left, whatever newType is.
        bResult = True
        For Each tsys As HVACSystem In tpdxGlobals.TheProject.Systems
            If tsys IsNot Me And tsys.Type = tpdxEnums.SystemType.sysBaseline6 Then
                bResult = False
                Exit For
            End If
        Next
        If bResult Then
            tpdxGlobals.TheProject.Plantroom.RefrigerantGroups.Remove(Me.coolCircField.RefrigerantGroup)
            tpdxGlobals.TheProject.Plantroom.Circuits.Remove(Me.coolCircField)
        End If
    End Sub
    ''' <summary>
    ''' Replaces the store with an empty one, so no properties are carried over to a replacing
    ''' system, and the apply step just discards it.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        PropertyTransferStore = New PropertyTransferStore
    End Sub
    Public Overrides Sub ApplyPropertyTransferStore()
        PropertyTransferStore = Nothing
    End Sub
#End Region

    ''' <summary>
    ''' grps maps each original group to its copy, and both keys must be present or the Dictionary
    ''' indexer throws. The cool circuit is reached through the copied refrigerant group's Circuit,
    ''' while the ElecGroup is itself a group and maps directly. CloneInto then copies the rest into
    ''' sys.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As Dictionary(Of String, Zone), ByVal grps As Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim sys As New npoPackVAVPFP
        sys.SetCoolCirc(CType(grps(coolCircField.RefrigerantGroup).Circuit, hcHeatPump))
        sys.SetHeatCirc(CType(grps(heatCircField), ElecGroup))
        Return CloneInto(sys, zones, grps, dcs)
    End Function

#Region "Serialisation"
    Public Sub SetCoolCirc(ByVal y As hcHeatPump)
        coolCircField = y
    End Sub
    Public Sub SetHeatCirc(ByVal y As ElecGroup)
        heatCircField = y
    End Sub
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        ' The circuit is stored as an index into plantroom Circuits and the group as an index into
        ' ElectricGroups. On read, they resolve against the project's current lists through
        ' SetCoolCirc and SetHeatCirc.
        node.SerialiseIndex("coolCirc", tpdxGlobals.TheProject.Plantroom.Circuits, coolCircField, AddressOf SetCoolCirc)
        node.SerialiseIndex("heatCirc", tpdxGlobals.TheProject.Plantroom.ElectricGroups, heatCircField, AddressOf SetHeatCirc)
        ' After a read, the component list is rebuilt from the fields just restored.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub
#End Region

End Class
''' <summary>
''' Packaged reheat system reporting sysBaseline5. Its heating and pre-heat coils and each member's
''' radiator draw on one heat group, and its cooling coil draws on a refrigerant group. Both
''' circuits are shared by every npoPackVAVReheat in the project.
''' </summary>
Public Class npoPackVAVReheat
    Inherits sysVAV
#Region "Basic Fields"
    Private coolCircField As hcHeatPump = Nothing
    ''' <summary>
    ''' Heating circuit whose HeatGroup feeds the coils and radiators. Unlike the PFP system, it is
    ''' registered in plantroom Circuits rather than ElectricGroups.
    ''' </summary>
    Private heatCircField As npoHeating = Nothing
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager
#End Region

#Region "Basic Methods"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal proj As Model)
        Dim bNew As Boolean = True
        Dim coolGrp As RefGroup = Nothing, heatGrp As HeatGroup = Nothing
        For Each sys As HVACSystem In proj.Systems
            ' Both circuits and their groups come from the first other system of exactly this
            ' class. Unlike the PFP system, no other system type is searched.
            If sys IsNot Me And sys.GetType Is GetType(npoPackVAVReheat) Then
                bNew = False
                Dim pSys As npoPackVAVReheat = sys
                coolCircField = pSys.CoolingCircuit
                heatCircField = pSys.HeatingCircuit
                coolGrp = coolCircField.RefrigerantGroup
                heatGrp = heatCircField.HeatGroup
                Exit For
            End If
        Next
        If bNew Then
            coolGrp = New RefGroup
            heatGrp = New HeatGroup
            coolCircField = New hcHeatPump(coolGrp)
            ' Both new circuits are locked and added to plantroom Circuits, but only the heat pump
            ' is given sizing fractions.
            heatCircField = New npoHeating(heatGrp, 5)
            coolCircField.Locked = True
            heatCircField.Locked = True
            proj.Plantroom.Circuits.Add(coolCircField)
            proj.Plantroom.Circuits.Add(heatCircField)
            coolCircField.HeatPump.CoolingSizeFraction = 1.15
            coolCircField.HeatPump.HeatingSizeFraction = 1.25
        End If
        coolGrp.CoolingOnly = True
        Me.CoolingCoil.RefrigerantGroup = coolGrp
        Me.HeatingCoil.HeatingGroup = heatGrp
        Me.PreHeatCoil.HeatingGroup = heatGrp
    End Sub
#End Region

#Region "Project Tree"
    Public ReadOnly Property CoolingCircuit() As BaseCircuit
        Get
            Return coolCircField
        End Get
    End Property
    Public ReadOnly Property HeatingCircuit() As BaseCircuit
        Get
            Return heatCircField
        End Get
    End Property
    Public Overrides ReadOnly Property IsAshrae() As Boolean
        Get
            Return True
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    <OurCategory("LBL_System")> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysBaseline5
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_ASHRAESys5FullName")
        End Get
    End Property
    Public Overrides Sub AddZone(ByVal _zone As Zone)
        MyBase.AddZone(_zone) ' Not exactly, not thread safe!
        Dim member As npoPackVAVReheatMember = Nothing
        ' Each entry in Members is converted to npoPackVAVReheatMember by the loop, so every
        ' member must be of that type.
        For Each sysMem As npoPackVAVReheatMember In Members
            If sysMem.Zone.GUID = _zone.GUID Then ' Should just be a new one
                member = sysMem
                Exit For
            End If
        Next
        If member IsNot Nothing Then
            Me.SetupMember(member)
        End If
    End Sub
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return MyBase.Zones
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            MyBase.Zones = value
            Dim sysMem As npoPackVAVReheatMember
            For Each sysMem In Members
                SetupMember(sysMem)
            Next
        End Set
    End Property
    ''' <summary>
    ''' Reading Radiator here may turn a legacy RadiatorField into a compZoneHeating before its
    ''' group is set. Unlike the PFP setup, no terminal fan SFP is applied.
    ''' </summary>
    Private Sub SetupMember(ByVal _mem As npoPackVAVReheatMember)
        _mem.Radiator.Group = heatCircField.HeatGroup
        _mem.CoolingCoil.SizeFraction = 1.15
        _mem.HeatingCoil.SizeFraction = 1.25
        _mem.Radiator.SizeFraction = 1.25
        _mem.HeatingCoil.DeltaT = DeltaT_CfromF(20)
        _mem.CoolingCoil.DeltaT = DeltaT_CfromF(20)
        _mem.Exchanger.SensibleEfficiency = 0.5
        _mem.Exchanger.LatentEfficiency = 0.5
        _mem.Exchanger.EnthLatentExchange = True
        _mem.Optimiser.HighLimitShutoff = Temperature_CfromF(70)
    End Sub
    ''' <summary>
    ''' newType is ignored. The two groups and both circuits are removed only when no other
    ''' sysBaseline5 system remains, and the groups are removed before the circuits.
    ''' </summary>
    Public Overrides Sub ClearSystem(ByVal newType As TPDx.tpdxEnums.SystemType)
        Dim bResult As Boolean = True
        For Each tsys As HVACSystem In tpdxGlobals.TheProject.Systems
            If tsys IsNot Me And tsys.Type = tpdxEnums.SystemType.sysBaseline5 Then
                bResult = False
                Exit For
            End If
        Next
        If bResult Then
            tpdxGlobals.TheProject.Plantroom.HeatGroups.Remove(Me.heatCircField.HeatGroup)
            tpdxGlobals.TheProject.Plantroom.RefrigerantGroups.Remove(Me.coolCircField.RefrigerantGroup)
            tpdxGlobals.TheProject.Plantroom.Circuits.Remove(Me.heatCircField)
            tpdxGlobals.TheProject.Plantroom.Circuits.Remove(Me.coolCircField)
        End If
    End Sub
    Public Overrides Sub UpdatePropertyTransferStore()
        PropertyTransferStore = New PropertyTransferStore
    End Sub
    Public Overrides Sub ApplyPropertyTransferStore()
        PropertyTransferStore = Nothing
    End Sub
#End Region

    ''' <summary>
    ''' Both circuits are found as the Circuit of their mapped group, so grps must contain the
    ''' refrigerant group and the heat group.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As Dictionary(Of String, Zone), ByVal grps As Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim sys As New npoPackVAVReheat
        sys.SetCoolCirc(CType(grps(coolCircField.RefrigerantGroup).Circuit, hcHeatPump))
        sys.SetHeatCirc(CType(grps(heatCircField.HeatGroup).Circuit, npoHeating))
        Return CloneInto(sys, zones, grps, dcs)
    End Function

#Region "Serialisation"
    Public Sub SetCoolCirc(ByVal y As hcHeatPump)
        coolCircField = y
    End Sub
    Public Sub SetHeatCirc(ByVal y As npoHeating)
        heatCircField = y
    End Sub
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        node.SerialiseIndex("coolCirc", tpdxGlobals.TheProject.Plantroom.Circuits, coolCircField, AddressOf SetCoolCirc)
        ' Both indices point into plantroom Circuits; the PFP system stores its heating reference
        ' in ElectricGroups instead.
        node.SerialiseIndex("heatCirc", tpdxGlobals.TheProject.Plantroom.Circuits, heatCircField, AddressOf SetHeatCirc)
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub
#End Region

End Class
''' <summary>
''' Per-zone member of a sysVAV parent. It owns a zone heater and a damper, and passes the pre-heat,
''' heating and cooling coils, fans, exchanger and optimiser through to the parent, so those are
''' shared by every member.
''' </summary>
Public Class npoPackVAVReheatMember
    Inherits HVACSystemMember
#Region "Basic Fields"
    ''' <summary>
    ''' Older form of the zone heater. The Radiator getter converts it into ZoneHeatingField and
    ''' then sets it to Nothing.
    ''' </summary>
    Private RadiatorField As compHeatCoil = Nothing
    Private ZoneHeatingField As compZoneHeating = Nothing
    Private DamperField As compDamper = Nothing
    Private ZoneField As Zone = Nothing
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager
#End Region

#Region "Basic Methods"
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' ParentField is set before Init because Init reads Parent.Zones.
    ''' </summary>
    Public Sub New(ByVal parent As sysVAV)
        ParentField = parent
        Init()
    End Sub
    Private ReadOnly Property MySystem() As sysVAV
        Get
            Return CType(ParentField, sysVAV)
        End Get
    End Property
    Private Sub Init()
        RadiatorField = New compHeatCoil(Me)
        DamperField = New compDamper()
        ' Calling the Radiator getter here converts the compHeatCoil made just above, so after
        ' Init RadiatorField is Nothing and ZoneHeatingField holds the heater.
        Radiator.Name = rm.GetString("LBL_ZoneHeating")
        DamperField.Name = rm.GetString("LBL_Damper")
        InitComponents()
        ' The defaults are applied only under UKBRStudio and only when the parent's zone
        ' collection holds exactly one zone at this point.
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            If Parent.Zones.Count = 1 Then
                InitBRUKL()
            End If
        End If
    End Sub
    Public Overrides Sub InitBRUKL()
        HVACType.Type = TPDx.hvacType.SdVAV
        PumpConfigType.Type = enumPumpConfig.VSPMultipleSensorsInSystem
        Me.DemandControlType.Type = TPDx.DemandControlType.None
        CoolingConfigType.Type = hvacTypeCooling.VCccac
        DHWConfigType.Type = hvacTypeDHW.DFng
        HeatingConfigType.Type = hvacTypeHeating.BNBNG
        HeatSourceConfigType.Type = hvacHeatSource.LTHWb
        FanType.Type = hvacTypeFan.NBcmvihchr
    End Sub
    ''' <summary>
    ''' Reads Radiator, so any pending RadiatorField conversion also happens here, before the damper
    ''' is added.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        Components.Add(Radiator)
        Components.Add(DamperField)
        MyBase.InitComponents()
    End Sub
    Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
        ' Forwards the init type to both owned components. The member itself does nothing extra
        ' for inHTG or inWAT.
        Radiator.InitSpecial(type)
        Damper.InitSpecial(type)
        Select Case type
            Case tpdxEnums.InitType.inHTG
            Case tpdxEnums.InitType.inWAT
        End Select
    End Sub
#End Region

#Region "Project Tree"
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Zone")> _
    Public Overrides Property Zone() As Zone
        Get
            Return ZoneField
        End Get
        Set(ByVal value As Zone)
            ZoneField = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_PreHeatCoil")> _
    Public Property PreHeatCoil() As compPreHeat
        Get
            Return MySystem.PreHeatCoil
        End Get
        Set(ByVal value As compPreHeat)
            MySystem.PreHeatCoil = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Damper")> _
    Public Property Damper() As compDamper
        Get
            Return DamperField
        End Get
        Set(ByVal value As compDamper)
            DamperField = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_ZoneHeating")> _
    Public Property Radiator() As compZoneHeating
        Get
            ' Example: after a read that filled only RadiatorField, the first call wraps it in a
            ' new compZoneHeating and clears it, and later calls return that same object. With
            ' both fields Nothing, a new heater is built from Me.
            If ZoneHeatingField Is Nothing Then
                If RadiatorField IsNot Nothing Then
                    ZoneHeatingField = New compZoneHeating(RadiatorField)
                    RadiatorField = Nothing
                Else
                    ZoneHeatingField = New compZoneHeating(Me)
                End If
            End If
            Return ZoneHeatingField
        End Get
        Set(ByVal value As compZoneHeating)
            ZoneHeatingField = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_ExtractFan")> _
    Public Property ExtractFan() As compFan
        Get
            Return MySystem.ExtractFan
        End Get
        Set(ByVal value As compFan)
            MySystem.ExtractFan = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_FreshAirFan")> _
    Public Property FreshAirFan() As compFan
        Get
            Return MySystem.FreshAirFan
        End Get
        Set(ByVal value As compFan)
            MySystem.FreshAirFan = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_Exchanger")> _
    Public Property Exchanger() As compExchanger
        Get
            Return MySystem.Exchanger
        End Get
        Set(ByVal value As compExchanger)
            MySystem.Exchanger = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_MixingBox")> _
    Public Property Optimiser() As compOptimiser
        Get
            Return MySystem.Optimiser
        End Get
        Set(ByVal value As compOptimiser)
            MySystem.Optimiser = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_HeatingCoil")> _
    Public Property HeatingCoil() As compHeatCoil
        Get
            Return MySystem.HeatingCoil
        End Get
        Set(ByVal value As compHeatCoil)
            MySystem.HeatingCoil = value
        End Set
    End Property
    <OurCategory("LBL_Components")> _
    <OurDisplayName("LBL_DXCoolingCoil")> _
    Public Overridable Property CoolingCoil() As compCoolCoil
        Get
            Return MySystem.CoolingCoil
        End Get
        Set(ByVal value As compCoolCoil)
            MySystem.CoolingCoil = value
        End Set
    End Property
#End Region

#Region "TPD Stuff"
    Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
        ' As with the other zone members, the schedule is ignored; the heater's plant object loses
        ' its schedule everywhere except under UKBRStudio.
        If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
            Radiator.TPDObject.RemoveSchedule()
        End If
    End Sub
#End Region

#Region "Serialisation"
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        ' Both heater fields are written, so a file holding either the older Radiator entry or the
        ' ZoneHeating entry ends up with a compZoneHeating once Radiator is read.
        node.Serialise("Radiator", RadiatorField)
        node.Serialise("ZoneHeating", ZoneHeatingField)
        node.Serialise("Damper", DamperField)
        node.SerialiseIndex("Zone", tpdxGlobals.TheProject.Zones, ZoneField, AddressOf SetZone)
        ' Unlike the heating-ventilation member, this member rebuilds its own component list after
        ' a read.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub
#End Region
End Class
