''' <summary>
''' ASHRAE baseline system 8. It wires its coils to plant shared with other baseline systems. The
''' project constructor reuses the cooling circuit of any existing system 7 or 8 and the electric
''' group of any existing system 6, 8 or 10. It creates and registers new plant only when no such
''' system exists. SetupMember applies fixed sizing and efficiency settings to every zone member,
''' whether it is added through AddZone or the Zones setter. ClearSystem removes the shared plant
''' only when neither the new type nor another remaining system still uses it. Clone and Serialise
''' carry the two plant references across by lookup or index, not by copying them.
''' </summary>
Public Class npoVAVPFP
    Inherits sysPFPVAV

    ''' <summary>
    ''' Both references may point at plant shared with other systems, so this class must not assume
    ''' it owns them.
    ''' </summary>
    Private coolCircField As npoCooling = Nothing
    Private heatCircField As ElecGroup = Nothing

    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Scans the project for a partner system. Me is skipped in case it is already listed.
    ''' </summary>
    Public Sub New(proj As Model)
        ' Do we already have a cooling circuit or heating group?
        Dim bNeedsCoolCirc As Boolean = True
        Dim bNeedsHeatGroup As Boolean = True

        Dim cg As CoolGroup = Nothing
        Dim eg As ElecGroup = Nothing

        ' The first system of type 7 or 8 supplies the circuit. The cast picks that system's
        ' class, since each declares its own CoolingCircuit.
        For Each s As HVACSystem In proj.Systems
            If s Is Me Then Continue For

            ' Check for a cooling circuit.
            If bNeedsCoolCirc AndAlso (s.Type = tpdxEnums.SystemType.sysBaseline7 OrElse s.Type = tpdxEnums.SystemType.sysBaseline8) Then
                bNeedsCoolCirc = False
                If s.Type = tpdxEnums.SystemType.sysBaseline8 Then
                    Dim sys As npoVAVPFP = s
                    coolCircField = sys.CoolingCircuit
                Else
                    Dim sys As npoVAVReheat = s
                    coolCircField = sys.CoolingCircuit
                End If
                ' The cool group is read from the shared circuit, so this system's coil joins the
                ' same group as its partner.
                cg = coolCircField.CoolGroup
                Exit For
            End If
        Next

        ' No partner exists, so a new group and a locked circuit are created. They are registered
        ' in the plantroom so that later system 7 or 8 constructors find them.
        If bNeedsCoolCirc Then
            cg = New CoolGroup
            coolCircField = New npoCooling(cg, 8)
            coolCircField.Locked = True
            proj.Plantroom.Circuits.Add(coolCircField)
        End If

        ' Systems 6, 8 and 10 each expose an electric group. The first one found is reused.
        For Each s As HVACSystem In proj.Systems
            If s Is Me Then Continue For

            ' Check for a heating group.
            If bNeedsHeatGroup AndAlso (s.Type = tpdxEnums.SystemType.sysBaseline6 OrElse s.Type = tpdxEnums.SystemType.sysBaseline8 OrElse s.Type = tpdxEnums.SystemType.sysBaseline10) Then
                bNeedsHeatGroup = False

                If s.Type = tpdxEnums.SystemType.sysBaseline6 Then
                    Dim sys As npoPackVAVPFP = s
                    heatCircField = sys.HeatingCircuit
                    eg = heatCircField
                ElseIf s.Type = tpdxEnums.SystemType.sysBaseline8 Then
                    Dim sys As npoVAVPFP = s
                    heatCircField = sys.HeatingCircuit
                    eg = heatCircField
                ElseIf s.Type = tpdxEnums.SystemType.sysBaseline10 Then
                    Dim sys As npoHeatingVentilation = s
                    heatCircField = sys.HeatElec
                    eg = heatCircField
                End If
                Exit For
            End If
        Next

        ' Example: in a project whose only other system is type 7, the cooling circuit is shared
        ' but a new direct-electric group is created here.
        If bNeedsHeatGroup Then
            eg = New ElecGroup
            eg.Name = rm.GetString("LBL_ElectricalGroupDirectElectric")
            heatCircField = eg
            proj.Plantroom.ElectricGroups.Add(heatCircField)
        End If

        ' The pre-heat coil draws from the same electric group as the heating coil.
        CoolingCoil.CoolGroup = cg
        HeatingCoil.ElecGroup = eg
        PreHeatCoil.ElecGroup = eg
    End Sub

    Public ReadOnly Property CoolingCircuit As BaseCircuit
        Get
            Return coolCircField
        End Get
    End Property
    Public ReadOnly Property HeatingCircuit As ElecGroup
        Get
            Return heatCircField
        End Get
    End Property


    Public Overrides ReadOnly Property IsAshrae As Boolean
        Get
            Return True
        End Get
    End Property
    <OurCategory("LBL_System")>
    <ComponentModel.Browsable(False)>
    Public Overrides ReadOnly Property Type As tpdxEnums.SystemType
        Get
            ' Other baseline constructors and ClearSystem compare against this value to find
            ' sharing partners.
            Return tpdxEnums.SystemType.sysBaseline8
        End Get
    End Property
    <ComponentModel.Browsable(False)>
    Public Overrides ReadOnly Property TypeStr As String
        Get
            Return rm.GetString("LBL_ASHRAESys8FullName")
        End Get
    End Property


    ''' <summary>
    ''' After the base adds the zone, its member is found by GUID and given the fixed settings. If
    ''' no member matches, nothing more happens.
    ''' </summary>
    Public Overrides Sub AddZone(_zone As Zone)
        MyBase.AddZone(_zone)

        Dim found As sysPFPVAVMember = Nothing
        For Each mem As sysPFPVAVMember In Me.Members
            If mem.Zone.GUID = _zone.GUID Then found = mem : Exit For
        Next

        If found IsNot Nothing Then
            SetupMember(found)
        End If
    End Sub

    ''' <summary>
    ''' Once the base setter has run, every member in Members gets the fixed settings again,
    ''' overwriting earlier per-member values.
    ''' </summary>
    Public Overrides Property Zones As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return MyBase.Zones
        End Get
        Set(value As System.Collections.ObjectModel.Collection(Of Zone))
            Dim z As sysPFPVAVMember
            MyBase.Zones = value
            For Each z In Members
                SetupMember(z)
            Next
        End Set

    End Property
    ''' <summary>
    ''' Applies the fixed settings: cooling sized at 115% and heating and radiator at 125%. It also
    ''' sets a 20 °F coil temperature difference and a 70 °F optimiser high limit, both converted to
    ''' Celsius. The radiator is tied to this system's electric group.
    ''' </summary>
    Private Sub SetupMember(_mem As sysPFPVAVMember)
        _mem.Radiator.ElecGroup = heatCircField
        _mem.CoolingCoil.SizeFraction = 1.15
        _mem.HeatingCoil.SizeFraction = 1.25
        _mem.Radiator.SizeFraction = 1.25
        _mem.HeatingCoil.DeltaT = DeltaT_CfromF(20)
        _mem.CoolingCoil.DeltaT = DeltaT_CfromF(20)
        _mem.TerminalFan.SFP = 0.741608
        _mem.Exchanger.SensibleEfficiency = 0.5
        _mem.Exchanger.LatentEfficiency = 0.5
        _mem.Exchanger.EnthLatentExchange = True
        _mem.Optimiser.HighLimitShutoff = Temperature_CfromF(70)
    End Sub


    ''' <summary>
    ''' Runs when this system changes to newType and decides whether its shared plant can be
    ''' dropped.
    ''' </summary>
    Public Overrides Sub ClearSystem(newType As tpdxEnums.SystemType)
        Dim bRemoveTheGroup As Boolean = True

        ' A new type 7 keeps using the cooling circuit. Otherwise any other remaining system of
        ' type 7 or 8 keeps it alive.
        If newType = tpdxEnums.SystemType.sysBaseline7 Then
            bRemoveTheGroup = False
        Else
            For Each s As HVACSystem In tpdxGlobals.TheProject.Systems
                If s Is Me Then Continue For

                If bRemoveTheGroup AndAlso (s.Type = tpdxEnums.SystemType.sysBaseline7 OrElse s.Type = tpdxEnums.SystemType.sysBaseline8) Then
                    bRemoveTheGroup = False
                    Exit For
                End If
            Next
        End If

        ' The group and its circuit are removed together so the plantroom never holds one without
        ' the other.
        If bRemoveTheGroup Then
            tpdxGlobals.TheProject.Plantroom.CoolGroups.Remove(coolCircField.CoolGroup)
            tpdxGlobals.TheProject.Plantroom.Circuits.Remove(coolCircField)
        End If

        bRemoveTheGroup = True

        ' Example: switching to type 6 keeps the electric group, and if no other type 7 or 8
        ' system remains, the cooling circuit is removed.
        If newType = tpdxEnums.SystemType.sysBaseline6 OrElse newType = tpdxEnums.SystemType.sysBaseline10 Then
            bRemoveTheGroup = False
        Else
            For Each s As HVACSystem In tpdxGlobals.TheProject.Systems
                If s Is Me Then Continue For

                If bRemoveTheGroup AndAlso (s.Type = tpdxEnums.SystemType.sysBaseline6 OrElse s.Type = tpdxEnums.SystemType.sysBaseline8 OrElse s.Type = tpdxEnums.SystemType.sysBaseline10) Then
                    bRemoveTheGroup = False
                    Exit For
                End If
            Next
        End If

        If bRemoveTheGroup Then
            tpdxGlobals.TheProject.Plantroom.ElectricGroups.Remove(heatCircField)
        End If

    End Sub
    ''' <summary>
    ''' Update installs a new empty store and Apply discards it. Neither copies any of this system's
    ''' values.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        MyBase.PropertyTransferStore = New PropertyTransferStore
    End Sub
    Public Overrides Sub ApplyPropertyTransferStore()
        MyBase.PropertyTransferStore = Nothing
    End Sub

    ''' <summary>
    ''' The copy is built with the parameterless constructor, so no plant is created. Its circuits
    ''' are looked up in grps instead: the cooling circuit through the mapped cool group's Circuit,
    ''' the electric group mapped directly. Each original must be a key in grps, or the dictionary
    ''' lookup throws.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As Dictionary(Of String, Zone), ByVal grps As Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim sys As New npoVAVPFP
        sys.SetCoolCirc(CType(grps(coolCircField.CoolGroup).Circuit, npoCooling))
        sys.SetHeatCirc(CType(grps(heatCircField), ElecGroup))
        Return CloneInto(sys, zones, grps, dcs)
    End Function

    Public Sub SetCoolCirc(y As npoCooling)
        coolCircField = y
    End Sub
    Public Sub SetHeatCirc(y As ElecGroup)
        heatCircField = y
    End Sub

    ''' <summary>
    ''' The base data is handled first. The cooling circuit is stored as an index into the plantroom
    ''' Circuits list and the electric group as an index into ElectricGroups.
    ''' </summary>
    Public Overrides Sub Serialise(node As XmlWrapper)

        MyBase.Serialise(node)

        node.SerialiseIndex(Of BaseCircuit)("coolCirc", tpdxGlobals.TheProject.Plantroom.Circuits, coolCircField, AddressOf Me.SetCoolCirc)
        node.SerialiseIndex(Of ElecGroup)("heatCirc", tpdxGlobals.TheProject.Plantroom.ElectricGroups, heatCircField, AddressOf Me.SetHeatCirc)

        ' The component list is rebuilt from the loaded members after reading.
        If node.Type = XmlWrapper.WRType.Read Then
            ' special components multiple instances just references
            Me.InitComponents()
        End If

    End Sub

End Class
