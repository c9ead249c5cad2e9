''' <summary>
''' Combines a boiler heating circuit and a tank-based hot water circuit into one circuit, in which
''' the boiler's port is the tank's top port, so one boiler serves both sides. Init builds both
''' subcircuits, links them to this circuit, and sets pump names, group-type flags and boiler
''' temperatures before InitComponents fills Components. Export names the items, writes both
''' subcircuits into a TPD plant room, lays them out from an offset, and adds five chained
''' controllers with sensors and day types. RetrieveResults rebinds the built components by GUID and
''' splits boiler consumption each hour between heating and hot water. Clone and Serialise both
''' point the heating port back at the tank's top port, so that shared link holds after copying or
''' writing.
''' </summary>
Public Class hdcircBoilerTank
    Inherits BaseCircuit

    Private hcircField As hcircBoilerPort = Nothing
    Private dcircField As dcircTank = Nothing
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Init runs first so that both subcircuits exist before the groups are attached. Each group is
    ''' linked to its subcircuit in both directions. A group is added to the plant room list only
    ''' when it is not already there, so passing a listed group does not duplicate it. A Nothing
    ''' group throws when its Circuit is set.
    ''' </summary>
    Public Sub New(ByVal heatgrp As HeatGroup, ByVal dhwgrp As DHWGroup)
        Init()

        With HeatingCircuit
            .HeatGroup = heatgrp
        End With

        With DHWCircuit
            .DHWGroup = dhwgrp
        End With

        heatgrp.Circuit = HeatingCircuit
        dhwgrp.Circuit = DHWCircuit

        If Not TheProject.Plantroom.HeatGroups.Contains(heatgrp) Then
            TheProject.Plantroom.HeatGroups.Add(heatgrp)
        End If

        If Not TheProject.Plantroom.DHWGroups.Contains(dhwgrp) Then
            TheProject.Plantroom.DHWGroups.Add(dhwgrp)
        End If
    End Sub

    Private Sub Init()
        Name = rm.GetString("LBL_NewHeatingAndDHWCircuit")

        dcircField = New dcircTank
        hcircField = New hcircBoilerPort

        dcircField.Parent = Me
        hcircField.Parent = Me

        ' The boiler port is the tank's top port, which is how the heating side feeds the tank.
        hcircField.Port = dcircField.Tank.TopPort
        hcircField.Port.PortNumber = 3

        hcircField.Pump.Name = rm.GetString("LBL_HeatSidePump")
        dcircField.Pump.Name = rm.GetString("LBL_DHWSidePump")

        ' Flags are reset to None before they are added with +=. The sum then gives Pipe for the
        ' DHW pump, Electricity plus Pipe for the boiler, and Electricity for the heating pump.
        dcircField.Pump.GroupType = tpdxEnums.GroupType.None
        hcircField.Boiler.GroupType = tpdxEnums.GroupType.None
        hcircField.Pump.GroupType = tpdxEnums.GroupType.None

        hcircField.Boiler.MinTemp = 60
        hcircField.Boiler.Setpoint = 71

        dcircField.Pump.GroupType += tpdxEnums.GroupType.Pipe
        hcircField.Boiler.GroupType += tpdxEnums.GroupType.Electricity
        hcircField.Boiler.GroupType += tpdxEnums.GroupType.Pipe
        hcircField.Pump.GroupType += tpdxEnums.GroupType.Electricity

        ' Must come last, because InitComponents reads the subcircuit parts created above.
        InitComponents()
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch, so calling it again does not duplicate entries. The groups
    ''' are not added as components. Each attached group instead has its Circuit pointed back at its
    ''' own subcircuit.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Components.Clear()
        Components.Add(hcircField.Boiler)
        Components.Add(hcircField.Pump)
        Components.Add(dcircField.Pump)
        Components.Add(dcircField.Tank)

        If hcircField.HeatGroup IsNot Nothing Then
            If hcircField.HeatGroup IsNot Nothing Then
                hcircField.HeatGroup.Circuit = hcircField
            End If
        End If

        If dcircField.DHWGroup IsNot Nothing Then
            If dcircField.DHWGroup IsNot Nothing Then
                dcircField.DHWGroup.Circuit = dcircField
            End If
        End If
    End Sub

    Public Overrides ReadOnly Property Type() As tpdxEnums.CircuitType
        Get
            Return tpdxEnums.CircuitType.HD_BoilerTank
        End Get
    End Property

    ''' <summary>
    ''' Detaches both groups from their subcircuits and from the project's plant room lists. Each
    ''' group reference is then cleared, even when it was already Nothing.
    ''' </summary>
    Public Overrides Sub Clear()
        If Not dcircField.DHWGroup Is Nothing Then
            dcircField.DHWGroup.Circuit = Nothing

            If TheProject.Plantroom.DHWGroups.Contains(dcircField.DHWGroup) Then
                TheProject.Plantroom.DHWGroups.Remove(dcircField.DHWGroup)
            End If
        End If

        dcircField.DHWGroup = Nothing

        If Not hcircField.HeatGroup Is Nothing Then
            hcircField.HeatGroup.Circuit = Nothing

            If TheProject.Plantroom.HeatGroups.Contains(hcircField.HeatGroup) Then
                TheProject.Plantroom.HeatGroups.Remove(hcircField.HeatGroup)
            End If
        End If

        hcircField.HeatGroup = Nothing
    End Sub

    ''' <summary>
    ''' Pipe and Electricity summed into one integer of flags.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Overrides ReadOnly Property GroupTypes() As Integer
        Get
            Dim typs As Integer = 0
            typs += tpdxEnums.GroupType.Pipe
            typs += tpdxEnums.GroupType.Electricity
            Return typs
        End Get
    End Property

    ''' <summary>
    ''' The setter only swaps the reference. Parent, the port link and Components are not updated;
    ''' Clone sets those afterwards.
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

    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As System.Drawing.Point)
        ' Every exported item is renamed from a format string that includes the circuit Name. Both
        ' groups must be set, or these lines throw.
        HeatingCircuit.Boiler.Name = String.Format(rm.GetString("FMT_NameHeatingBoiler"), Name)
        HeatingCircuit.Pump.Name = String.Format(rm.GetString("FMT_NameHeatingPump"), Name)
        HeatingCircuit.HeatGroup.Name = String.Format(rm.GetString("FMT_NameHeatingCollection"), Name)

        DHWCircuit.Tank.Name = String.Format(rm.GetString("FMT_NameDHWTank"), Name)
        DHWCircuit.Pump.Name = String.Format(rm.GetString("FMT_NameDHWPump"), Name)
        DHWCircuit.DHWGroup.Name = String.Format(rm.GetString("FMT_NameDHWCollection"), Name)

        ' The DHW side is exported first, with its own shifted offset. Both sides' positions are
        ' then overwritten below.
        DHWCircuit.Export(plnt, New System.Drawing.Point(offset.X + 50, offset.Y + 130))
        HeatingCircuit.Export(plnt, offset)

        ' Positions are relative to offset. For example, with offset (100, 200) the tank lands at
        ' (350, 330).
        HeatingCircuit.Boiler.TPDObject.SetPosition(offset.X + 0, offset.Y + 100)
        HeatingCircuit.Pump.TPDObject.SetPosition(offset.X + 60, offset.Y + 10)
        HeatingCircuit.HeatGroup.TPDObject.SetPosition(offset.X + 250, offset.Y + 0)

        DHWCircuit.Tank.TPDObject.SetPosition(offset.X + 250, offset.Y + 130)
        DHWCircuit.Pump.TPDObject.SetPosition(offset.X + 350, offset.Y + 100)
        DHWCircuit.DHWGroup.TPDObject.SetPosition(offset.X + 450, offset.Y + 130)

        HeatingCircuit.Boiler.TPDObject.SetDirection(TPD.tpdDirection.tpdDirNone)
        HeatingCircuit.Pump.TPDObject.SetDirection(TPD.tpdDirection.tpdDirNone)
        HeatingCircuit.HeatGroup.TPDObject.SetDirection(TPD.tpdDirection.tpdDirNone)

        DHWCircuit.Tank.TPDObject.SetDirection(TPD.tpdDirection.tpdDirNone)
        DHWCircuit.Pump.TPDObject.SetDirection(TPD.tpdDirection.tpdDirNone)
        DHWCircuit.DHWGroup.TPDObject.SetDirection(TPD.tpdDirection.tpdDirNone)

        Dim dhwpipe As TPD.Pipe
        Dim dhwpump As TPD.Pump
        Dim heatingpump As TPD.Pump
        Dim ectrlr, sctrlr, plntctrl, pplntctrl, splntctrl As TPD.PlantController

        Dim dgrp As TPD.DHWGroup
        Dim hgrp As TPD.HeatingGroup

        dhwpump = CType(DHWCircuit.Pump.TPDObject, TPD.Pump)
        dgrp = CType(DHWCircuit.DHWGroup.TPDObject, TPD.DHWGroup)

        heatingpump = CType(HeatingCircuit.Pump.TPDObject, TPD.Pump)
        hgrp = CType(HeatingCircuit.HeatGroup.TPDObject, TPD.HeatingGroup)

        ' The DHW group's output pipe is the one that splntctrl senses further down.
        dhwpipe = dgrp.GetOutputPipe(1, 1)

        ' Wiring: plntctrl drives the heating pump and chains to sctrlr and pplntctrl. ectrlr
        ' drives the DHW pump and chains to sctrlr and splntctrl.
        plntctrl = plnt.AddController
        sctrlr = plnt.AddController
        pplntctrl = plnt.AddController
        ectrlr = plnt.AddController()
        splntctrl = plnt.AddController

        'heat source ctrl and heat group ctrl and dhw control tank temps

        ' Add control
        Dim heatpumparc As TPD.PlantControlArc
        heatpumparc = plntctrl.AddControlArc(heatingpump)

        Dim echainarc As TPD.PlantControlArc
        echainarc = ectrlr.AddChainArc(sctrlr)

        Dim pchainarc As TPD.PlantControlArc
        pchainarc = plntctrl.AddChainArc(sctrlr)

        Dim interlockarc As TPD.PlantControlArc
        interlockarc = plntctrl.AddChainArc(pplntctrl)

        'Add control
        Dim dhwpumparc As TPD.PlantControlArc
        dhwpumparc = ectrlr.AddControlArc(dhwpump)

        'Add control
        Dim schainarc As TPD.PlantControlArc
        schainarc = ectrlr.AddChainArc(splntctrl)

        ' sctrlr senses the DHW group, pplntctrl the heating group and splntctrl the DHW output
        ' pipe.
        Dim dgrpsensor As TPD.PlantSensorArc
        dgrpsensor = sctrlr.AddSensorArcToComponent(dgrp, 1)

        Dim pipesensor As TPD.PlantSensorArc
        pipesensor = splntctrl.AddSensorArc(dhwpipe)

        Dim hgrpsensor As TPD.PlantSensorArc
        hgrpsensor = pplntctrl.AddSensorArcToComponent(hgrp, 1)

        plntctrl.SetPosition(offset.X + 110, offset.Y + 70)
        sctrlr.SetPosition(offset.X + 400, offset.Y + 260)
        pplntctrl.SetPosition(offset.X + 220, offset.Y + 110)
        ectrlr.SetPosition(offset.X + 380, offset.Y + 160)
        splntctrl.SetPosition(offset.X + 400, offset.Y + 230)

        ' sctrlr and pplntctrl share one setup: a temperature-difference sensor, setpoint 0.2,
        ' band 0.1, output 0 to 1. splntctrl uses a plain temperature sensor with setpoint 10 and
        ' band 0.
        plntctrl.ControlType = TPD.tpdControlType.tpdTypeUnument
        ectrlr.ControlType = TPD.tpdControlType.tpdTypeTime
        sctrlr.Band = 0.1
        sctrlr.ControlType = TPD.tpdControlType.tpdTypeTem
        sctrlr.Gradient = 1
        sctrlr.Max = 1
        sctrlr.Min = 0
        sctrlr.SensorArc1 = dgrpsensor
        sctrlr.SensorType = TPD.tpdSensorType.tpdSensorTypeTempDif
        sctrlr.Setpoint = 0.2
        pplntctrl.Band = 0.1
        pplntctrl.ControlType = TPD.tpdControlType.tpdTypeTem
        pplntctrl.Gradient = 1
        pplntctrl.Max = 1
        pplntctrl.Min = 0
        pplntctrl.SensorArc1 = hgrpsensor
        pplntctrl.SensorType = TPD.tpdSensorType.tpdSensorTypeTempDif
        pplntctrl.Setpoint = 0.2
        splntctrl.Band = 0
        splntctrl.ControlType = TPD.tpdControlType.tpdTypeTem
        splntctrl.Gradient = 1
        splntctrl.Max = 1
        splntctrl.Min = 0
        splntctrl.SensorArc1 = pipesensor
        splntctrl.SensorType = TPD.tpdSensorType.tpdSensorTypeTem
        splntctrl.Setpoint = 10

        ' Loop for multiple day types if needed.
        Dim daytype As TPD.PlantDayType
        ' Day types are indexed from 1. Every controller receives every calendar day type; when
        ' the count is zero, the loop adds none.
        For dtindex As Integer = 1 To plnt.GetEnergyCentre().GetCalendar().GetDayTypeCount()
            ' Add day type
            daytype = plnt.GetEnergyCentre().GetCalendar().GetDayType(dtindex)
            plntctrl.AddDayType(daytype)
            sctrlr.AddDayType(daytype)
            pplntctrl.AddDayType(daytype)
            ectrlr.AddDayType(daytype)
            splntctrl.AddDayType(daytype)
        Next
    End Sub

    ''' <summary>
    ''' The parameterless constructor builds default subcircuits, which are then replaced by clones
    ''' of this circuit's. The three dictionaries are passed down to both subcircuit clones.
    ''' </summary>
    Public Overrides Function Clone(ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal renews As System.Collections.Generic.Dictionary(Of Renewable, Renewable), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        Dim bc As New hdcircBoilerTank

        bc.BRUKL_HVACMonitoring = BRUKL_HVACMonitoring
        bc.Name = Name

        bc.HeatingCircuit = CType(HeatingCircuit.Clone(srcs, renews, grps), hcircBoilerPort)
        bc.DHWCircuit = CType(DHWCircuit.Clone(srcs, renews, grps), dcircTank)
        ' Parents are re-pointed so that the cloned parts belong to bc and not to this circuit.
        bc.HeatingCircuit.Port.Parent = bc.DHWCircuit.Tank

        bc.HeatingCircuit.Parent = bc
        bc.DHWCircuit.Parent = bc

        bc.InitComponents()
        bc.CircuitLength = CircuitLength
        ' Runs after InitComponents, so the cloned boiler's port is the cloned tank's own top
        ' port.
        bc.hcircField.Port = bc.dcircField.Tank.TopPort
        Return bc
    End Function

    Public Overrides Function RetrieveResults(ByVal doc As TPD.TPDDoc) As System.Collections.ObjectModel.Collection(Of ResultContainer)
        Dim builtplantRoom As TPD.PlantRoom

        ' Only the first plant room of the built document is read.
        builtplantRoom = doc.EnergyCentre.GetPlantRoom(1)

        Dim cmpt As TPD.PlantComponent
        Dim cguid As String

        ' Components are matched by GUID so that later GetResults calls read the built objects.
        ' Components with no matching GUID are ignored.
        For lcv As Integer = 1 To builtplantRoom.GetComponentCount
            cmpt = builtplantRoom.GetComponent(lcv)
            cguid = GetComponentGUID(cmpt)

            If cguid = hcircField.Boiler.GUID Then
                hcircField.Boiler.TPDObject = cmpt
            End If

            If cguid = hcircField.Pump.GUID Then
                hcircField.Pump.TPDObject = cmpt
            End If

            If cguid = dcircField.Pump.GUID Then
                dcircField.Pump.TPDObject = cmpt
            End If

            If cguid = hcircField.HeatGroup.GUID Then
                hcircField.HeatGroup.TPDObject = cmpt
            End If

            If cguid = dcircField.DHWGroup.GUID Then
                dcircField.DHWGroup.TPDObject = cmpt
            End If

            If cguid = dcircField.Tank.GUID Then
                dcircField.Tank.TPDObject = cmpt
            End If
        Next

        ' Both groups must be set here, or these lines throw.
        Dim rc As ResultContainer = hcircField.HeatGroup.GetResults
        Dim rz As ResultContainer = dcircField.DHWGroup.GetResults
        Dim heatingdemand As Collections.ObjectModel.Collection(Of ResultContainer) = HeatingCircuit.Boiler.GetDemand
        ' The percentage is turned into a fraction, for example 80 becomes 0.8.
        Dim heatdistributioneff As Single = HeatingCircuit.HeatGroup.DistributionEfficiency / 100
        ' Indices 0 to 8759 give 8760 hourly values.
        Dim dhwvals(8759) As Single
        Dim hvals(8759) As Single
        Dim hdemand As Single
        Dim ddemand As Double
        Dim ldemand As Single

        ' For each hour, the heating share is heat group demand divided by efficiency and by total
        ' boiler demand, capped at 1, and the DHW share is the rest. Example: demand 8, efficiency
        ' 0.8, boiler total 20 gives 10/20, so 0.5 for each. Demand 20 gives 25/20, capped to 1
        ' heating and 0 DHW. A zero total gives 0 for both.
        For lcv As Integer = 0 To 8759
            hdemand = rc.Values(lcv)

            ddemand = 0.0

            'Sum the heating demands - for each boiler profile
            For Each bp As ResultContainer In heatingdemand
                ddemand += bp.Values(lcv)
            Next

            ldemand = CType(ddemand, Single)

            'No demands, so boiler doesnt fire
            If ldemand = 0 Then
                dhwvals(lcv) = 0
                hvals(lcv) = 0
            Else
                Dim tmp As Single = (hdemand / heatdistributioneff / ldemand)

                If tmp > 1.0 Then tmp = 1.0
                hvals(lcv) = tmp
                dhwvals(lcv) = 1 - hvals(lcv)
            End If
        Next

        Dim svals As New Collections.ObjectModel.Collection(Of ResultContainer)
        Dim bres As Collections.ObjectModel.Collection(Of ResultContainer) = HeatingCircuit.Boiler.GetResults

        ' Each boiler result yields a DHW and a heating container. Each one gets its own copy of
        ' the values, paired with dhwvals or hvals.
        For Each bp As ResultContainer In bres
            Dim tmp1(8759) As Single
            Dim tmp2(8759) As Single

            bp.Values.CopyTo(tmp1, 0)
            bp.Values.CopyTo(tmp2, 0)
            Dim dhwcons As New ResultContainer(bp.Obj, ResultCategoryType.BoilerDHWConsumption, bp.FuelSource, tmp1, dhwvals)
            Dim heatingcons As New ResultContainer(bp.Obj, ResultCategoryType.BoilerHeatingConsumption, bp.FuelSource, tmp2, hvals)
            svals.Add(dhwcons)
            svals.Add(heatingcons)
        Next

        Dim totDem As Double = 0.0
        Dim calcval As Double

        ' Keyed on each demand's Obj; a duplicate Obj makes Add throw.
        Dim dict As New Dictionary(Of compBoilerProfile, Double)

        For Each dem As ResultContainer In heatingdemand
            totDem += dem.GetAnnualValue
            dict.Add(dem.Obj, dem.GetAnnualValue)
            Dim vals(8759) As Single
            dem.Values.CopyTo(vals, 0)
            Dim res2 As New ResultContainer(dem.Obj, ResultCategoryType.HeatingDemand, Nothing, vals, hvals)
            svals.Add(res2)
        Next

        ' The custom profiles are rebuilt on every call from copies of BoilerProfiles.
        HeatingCircuit.Boiler.CustomBoilerProfiles.Clear()

        Dim fsrc As tpdxEnums.FuelType
        Dim cbp As compBoilerProfile

        ' Capacity becomes each profile's percentage of total annual demand. For example, annual
        ' demands of 300 and 100 give 75 and 25. A zero total leaves all of them at 0. A profile
        ' with no demand entry makes the lookup throw.
        For Each bp As compBoilerProfile In HeatingCircuit.Boiler.BoilerProfiles
            calcval = 0.0
            If totDem <> 0.0 Then calcval = dict(bp) / totDem * 100

            fsrc = bp.FuelSource.Type
            cbp = bp.Copy
            cbp.Capacity = calcval

            HeatingCircuit.Boiler.CustomBoilerProfiles.Add(cbp)
        Next

        ' Pump and group results are appended last, after the split boiler and demand containers.
        svals.Add(HeatingCircuit.Pump.GetResults)
        svals.Add(DHWCircuit.Pump.GetResults)

        svals.Add(rc) 'HGroup
        svals.Add(rz) 'DHWGroup
        Return svals
    End Function

    ''' <summary>
    ''' Covers the Export layout, whose items reach x 450 and whose controllers reach y 260 from the
    ''' offset.
    ''' </summary>
    Public Overrides ReadOnly Property Size() As Point
        Get
            Return New Point(530, 300)
        End Get
    End Property

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' On write, the port is re-pointed to the tank's current top port before saving, so the
        ' stored link matches the tank.
        If node.Type = XmlWrapper.WRType.Write Then
            hcircField.Port = dcircField.Tank.TopPort
        End If
        MyBase.Serialise(node)
        node.Serialise(Of hcircBoilerPort)("hcirc", hcircField)
        node.Serialise(Of dcircTank)("dcirc", dcircField)
    End Sub
End Class
