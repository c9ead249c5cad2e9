' Models a heating circuit in which a multi-boiler and a CHP unit share a heat exchanger. The CHP
' flow also passes through two ports on other components, which extends the single-port circuit
' with Port2. Priority is re-exposed as a trigeneration ordering that decides the order in which
' CHP water visits the heating, cooling and DHW loads on export. The circuit length setter fixes
' the component drops and derives both pump peak pressures, so every component, Port2 included,
' must be assigned first. Clone copies the components and ports and gives the heat group new
' regulation data.
Imports System.ComponentModel
Imports TPDx.tpdxEnums
Imports EDSL.Controls

Public Class hcircBoilerCHP2Port
    Inherits hcircBoilerCHPPort

    ''' <summary>
    ''' Second connection point for the CHP loop. It is Nothing until assigned, and CircuitLength,
    ''' Export and Clone all use it.
    ''' </summary>
    Private Port2Field As compPort = Nothing

    <OurCategoryAttribute("LBL_Components")> _
    <OurDisplayNameAttribute("LBL_Port2")> _
    Public Property Port2() As compPort
        Get
            Return Port2Field
        End Get
        Set(ByVal value As compPort)
            Port2Field = value
        End Set
    End Property

    <OurCategoryAttribute("LBL_Circuit")> _
    <OurDisplayNameAttribute("LBL_Priority")> _
    Public Shadows Property Priority() As TrigenPriorityType
        Get
            ' The base stores this as a PriorityType. The value passes through by its underlying
            ' number in both directions, so the two enums' numbering must line up.
            Return CType(MyBase.Priority, TrigenPriorityType)
        End Get
        Set(ByVal value As TrigenPriorityType)
            MyBase.Priority = CType(value, PriorityType)
        End Set
    End Property

    Overrides ReadOnly Property Type() As CircuitType
        Get
            Type = CircuitType.H_BoilerCHP2Port
        End Get
    End Property

    <Browsable(False)> _
    Overrides Property CircuitLength() As Double
        Get
            CircuitLength = MyBase.CircuitLength
        End Get
        Set(ByVal value As Double)
            MyBase.CircuitLength = value
            ' For a length of 100 the heat group drop is 17 + 25 = 42, and the boiler pump peak is
            ' (25 + 25 + 42) / 0.712, about 129.2.
            HeatGroup.DesignPressureDrop = 17 + CircuitLength / 4
            Boiler.DesignPressureDrop = 25 'this should be used by the user
            HeatExchanger.LeftPort.PressureDrop = 25
            BoilerPump.PeakPressure = (Boiler.DesignPressureDrop + HeatExchanger.LeftPort.PressureDrop + HeatGroup.DesignPressureDrop) / 0.712

            CHP.DesignPressureDrop = 25 'this should be used by the user
            HeatExchanger.RightPort.PressureDrop = 25
            Port.PressureDrop = 25
            Port2.PressureDrop = 25
            ' With the fixed drops this always gives (25 + 25 + 25 + 25) / 0.712, about 140.4, whatever
            ' the length.
            CHPPump.PeakPressure = (CHP.DesignPressureDrop + HeatExchanger.RightPort.PressureDrop + Port.PressureDrop + Port2.PressureDrop) / 0.712
        End Set
    End Property
    <OurCategoryAttribute("LBL_Circuit")> _
    <OurDisplayNameAttribute("LBL_BoilerCircuitLength")> _
    Public Property CircuitLengthConv() As String
        Get
            Dim str As String = ""
            str = Converter.GetStringByValue(CircuitLength, TasConv.UnitTypes.l, 0)
            Return str
        End Get
        Set(ByVal value As String)
            Dim Val As Double = Converter.GetValueByString(value, TasConv.UnitTypes.l)
            CircuitLength = Val
        End Set
    End Property

    <OurCategoryAttribute("LBL_Components")> _
    Overrides Property CHP() As compCHP
        Get
            ' Each read forces the CHP's group type to PowerHeaterCooler1, overriding any value
            ' that was set or loaded.
            If MyBase.CHP.GroupType <> GroupType.PowerHeaterCooler1 Then MyBase.CHP.GroupType = GroupType.PowerHeaterCooler1
            Return MyBase.CHP
        End Get
        Set(ByVal value As compCHP)
            MyBase.CHP = value
        End Set
    End Property
    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As System.Drawing.Point)
        ' The heat group and the parent components of both ports are not exported here, so their
        ' TPDObject values must already exist.
        Dim hg As TPD.HeatingGroup = CType(HeatGroup.TPDObject, TPD.HeatingGroup)
        Dim sp As TPD.Pump = CType(BoilerPump.Export(plnt, True), TPD.Pump)
        Dim mb As TPD.MultiBoiler = CType(Boiler.Export(plnt, True), TPD.MultiBoiler)
        CType(CType(mb, TPD.IMultiBoiler).Duty, TPD.ISizedVariable).Method = TPD.tpdSizeMethod.tpdSM_Flow
        Dim hx As TPD.HeatExchanger = CType(HeatExchanger.Export(plnt, True), TPD.HeatExchanger)
        Dim cp As TPD.Pump = CType(CHPPump.Export(plnt, True), TPD.Pump)
        Dim mc As TPD.CHP = CType(CHP.Export(plnt, True), TPD.CHP)
        Dim tcon As TPD.PlantComponent = CType(Port.Parent.TPDObject, TPD.PlantComponent)
        Dim tcon2 As TPD.PlantComponent = CType(Port2.Parent.TPDObject, TPD.PlantComponent)
        hg.SetPosition(offset.X + 130, offset.Y)
        sp.SetPosition(offset.X + 90, offset.Y + 70)
        mb.SetPosition(offset.X, offset.Y + 80)
        hx.SetPosition(offset.X + 130, offset.Y + 160)
        cp.SetPosition(offset.X + 90, offset.Y + 220)
        mc.SetPosition(offset.X, offset.Y + 230)
        hg.SetDirection(TPD.tpdDirection.tpdDirDown)
        hx.SetDirection(TPD.tpdDirection.tpdDirUp)
        ' Boiler side loop: heat group, heat exchanger port 1, boiler, boiler pump, and back to
        ' the group.
        plnt.AddPipe(hg, 1, hx, 1)
        plnt.AddPipe(hx, 1, mb, 1)
        plnt.AddPipe(mb, 1, sp, 1)
        plnt.AddPipe(sp, 1, hg, 1)
        plnt.AddPipe(mc, 1, cp, 1)
        ' The CHP loop runs from the CHP pump back to the CHP. Each case visits the three loads in
        ' the order of its name: cooling is Port2's component on port 1, heating is heat exchanger
        ' port 2, and DHW is Port's component on Port.PortNumber. For example, HeatingDHWCooling
        ' runs pump, exchanger, Port, Port2, CHP. Any other value leaves only the CHP-to-pump
        ' pipe.
        Select Case Priority
            Case TrigenPriorityType.CoolingHeatingDHW
                plnt.AddPipe(cp, 1, tcon2, 1)
                plnt.AddPipe(tcon2, 1, hx, 2)
                plnt.AddPipe(hx, 2, tcon, Port.PortNumber)
                plnt.AddPipe(tcon, Port.PortNumber, mc, 1)
            Case TrigenPriorityType.CoolingDHWHeating
                plnt.AddPipe(cp, 1, tcon2, 1)
                plnt.AddPipe(tcon2, 1, tcon, Port.PortNumber)
                plnt.AddPipe(tcon, Port.PortNumber, hx, 2)
                plnt.AddPipe(hx, 2, mc, 1)
            Case TrigenPriorityType.HeatingCoolingDHW
                plnt.AddPipe(cp, 1, hx, 2)
                plnt.AddPipe(hx, 2, tcon2, 1)
                plnt.AddPipe(tcon2, 1, tcon, Port.PortNumber)
                plnt.AddPipe(tcon, Port.PortNumber, mc, 1)
            Case TrigenPriorityType.HeatingDHWCooling
                plnt.AddPipe(cp, 1, hx, 2)
                plnt.AddPipe(hx, 2, tcon, Port.PortNumber)
                plnt.AddPipe(tcon, Port.PortNumber, tcon2, 1)
                plnt.AddPipe(tcon2, 1, mc, 1)
            Case TrigenPriorityType.DHWCoolingHeating
                plnt.AddPipe(cp, 1, tcon, Port.PortNumber)
                plnt.AddPipe(tcon, Port.PortNumber, tcon2, 1)
                plnt.AddPipe(tcon2, 1, hx, 2)
                plnt.AddPipe(hx, 2, mc, 1)
            Case TrigenPriorityType.DHWHeatingCooling
                plnt.AddPipe(cp, 1, tcon, Port.PortNumber)
                plnt.AddPipe(tcon, Port.PortNumber, hx, 2)
                plnt.AddPipe(hx, 2, tcon2, 1)
                plnt.AddPipe(tcon2, 1, mc, 1)
        End Select
    End Sub

    Public Overrides Function Clone(ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal renews As Dictionary(Of Renewable, Renewable), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        Dim retval As New hcircBoilerCHP2Port
        retval.BRUKL_HVACMonitoring = BRUKL_HVACMonitoring
        retval.Name = Name
        retval.Priority = Priority
        retval.HeatGroup = CType(grps.Item(HeatGroup), HeatGroup)
        retval.Boiler = Boiler.Clone(Nothing, srcs, Nothing, Nothing)
        retval.BoilerPump = BoilerPump.Clone(Nothing, srcs, Nothing, Nothing)
        retval.HeatExchanger = HeatExchanger.Clone(Nothing, srcs, Nothing, Nothing)
        retval.CHPPump = CHPPump.Clone(Nothing, srcs, Nothing, Nothing)
        retval.CHP = CHP.Clone(Nothing, srcs, Nothing, Nothing)
        ' Ports use their own Clone and do not take the fuel source map.
        retval.Port = Port.Clone
        retval.Port2 = Port2.Clone
        ' This is set last because the setter writes drops into the heat group, boiler, exchanger,
        ' CHP, both pumps and both ports.
        retval.CircuitLength = CircuitLength
        ' The new BRUKL_HeatCirc copies only the heat source and heating type, so the copy shares
        ' no regulation object with the original.
        Dim hc As BRUKL_HeatCirc = CType(HeatGroup.RegsObject, BRUKL_HeatCirc)
        Dim newhc As New BRUKL_HeatCirc
        newhc.HeatSource = New BRUKLHeatSource(hc.HeatSource.Type)
        newhc.HeatingType = New BRUKLHeatingType(hc.HeatingType.Type)
        retval.HeatGroup.RegsObject = newhc
        Return retval
    End Function
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' The base handles all the shared fields, and only Port2 is added after them.
        MyBase.Serialise(node)
        node.Serialise("Port2", Port2Field)
    End Sub
End Class
