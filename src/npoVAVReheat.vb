''' <summary>
''' ASHRAE baseline system 7. It uses a shared cooling circuit and a hot-water heating circuit. The
''' project constructor reuses the cooling circuit of any existing system 7 or 8 and the heating
''' circuit of any existing system 7. It creates and registers a locked circuit only when no partner
''' exists. SetupMember gives every zone member fixed sizing and efficiency settings on AddZone or
''' when Zones is replaced. ClearSystem drops each circuit and its group only when no other system
''' still depends on it. Clone maps circuits through the group dictionary, and Serialise stores both
''' as indexes into the plantroom's circuit list.
''' </summary>
Public Class npoVAVReheat
    Inherits sysVAV

    ''' <summary>
    ''' Shared with any other system 7 or 8 in the project.
    ''' </summary>
    Private coolCircField As npoCooling = Nothing
    ''' <summary>
    ''' Shared only with other systems of type 7.
    ''' </summary>
    Private heatCircField As npoHeating = Nothing

    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Both scans skip Me, so the system never picks itself as its own partner.
    ''' </summary>
    Public Sub New(proj As Model)

        ' Do we already have a cooling circuit or heating group?
        Dim bNeedsCoolCirc As Boolean = True
        Dim bNeedsHeatGroup As Boolean = True

        Dim cg As CoolGroup = Nothing
        Dim hg As HeatGroup = Nothing

        For Each s As HVACSystem In proj.Systems
            If s Is Me Then Continue For

            ' Check for a cooling circuit.
            If bNeedsCoolCirc AndAlso (s.Type = tpdxEnums.SystemType.sysBaseline7 OrElse s.Type = tpdxEnums.SystemType.sysBaseline8) Then
                bNeedsCoolCirc = False
                ' A system 7 partner is cast as npoVAVReheat and a system 8 partner as npoVAVPFP,
                ' since each exposes its own CoolingCircuit.
                If s.Type = tpdxEnums.SystemType.sysBaseline7 Then
                    Dim sys As npoVAVReheat = s
                    coolCircField = sys.CoolingCircuit
                Else
                    Dim sys As npoVAVPFP = s
                    coolCircField = sys.CoolingCircuit
                End If
                ' The coil's cool group is taken from the shared circuit.
                cg = coolCircField.CoolGroup
                Exit For
            End If
        Next

        ' With no partner, a new group and a locked circuit are created and added to Circuits so
        ' that later systems can find them.
        If bNeedsCoolCirc Then
            cg = New CoolGroup
            coolCircField = New npoCooling(cg, 7)
            coolCircField.Locked = True
            proj.Plantroom.Circuits.Add(coolCircField)
        End If

        ' Only another system 7 supplies the heating circuit. System 8 uses an electric group
        ' instead.
        For Each s As HVACSystem In proj.Systems
            If s Is Me Then Continue For

            ' Check for a heating group.
            If bNeedsHeatGroup AndAlso s.Type = tpdxEnums.SystemType.sysBaseline7 Then
                bNeedsHeatGroup = False
                Dim sys As npoVAVReheat = s
                heatCircField = sys.HeatingCircuit
                hg = heatCircField.HeatGroup
                Exit For
            End If
        Next

        ' Like the cooling case, the heating circuit is locked and added to the same Circuits
        ' list.
        If bNeedsHeatGroup Then
            hg = New HeatGroup
            heatCircField = New npoHeating(hg, 7)
            heatCircField.Locked = True
            proj.Plantroom.Circuits.Add(heatCircField)
        End If

        ' The heating and pre-heat coils share one heat group.
        CoolingCoil.CoolGroup = cg
        HeatingCoil.HeatingGroup = hg
        PreHeatCoil.HeatingGroup = hg
    End Sub

    Public ReadOnly Property CoolingCircuit As BaseCircuit
        Get
            Return coolCircField
        End Get
    End Property
    ''' <summary>
    ''' Typed as BaseCircuit even though the field is always an npoHeating.
    ''' </summary>
    Public ReadOnly Property HeatingCircuit As BaseCircuit
        Get
            Return heatCircField
        End Get
    End Property

    Public Overrides ReadOnly Property IsAshrae As Boolean
        Get
            Return True
        End Get
    End Property
    <ComponentModel.Browsable(False)>
    <OurCategory("LBL_System")>
    Public Overrides ReadOnly Property Type As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysBaseline7
        End Get
    End Property
    <ComponentModel.Browsable(False)>
    Public Overrides ReadOnly Property TypeStr As String
        Get
            Return rm.GetString("LBL_ASHRAESys7FullName")
        End Get
    End Property

    ''' <summary>
    ''' The member added for this zone is located by GUID and set up. If no member matches, nothing
    ''' more happens.
    ''' </summary>
    Public Overrides Sub AddZone(_zone As Zone)
        MyBase.AddZone(_zone)

        Dim found As sysVAVMember = Nothing
        For Each mem As sysVAVMember In Me.Members
            If mem.Zone.GUID = _zone.GUID Then found = mem : Exit For
        Next

        If found IsNot Nothing Then
            SetupMember(found)
        End If
    End Sub

    ''' <summary>
    ''' Reassigning Zones reapplies SetupMember to every member, overwriting per-member values.
    ''' </summary>
    Public Overrides Property Zones As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return MyBase.Zones
        End Get
        Set(value As System.Collections.ObjectModel.Collection(Of Zone))
            Dim z As sysVAVMember
            MyBase.Zones = value
            For Each z In Members
                SetupMember(z)
            Next
        End Set

    End Property
    ''' <summary>
    ''' Radiators are tied to the heat group, not the circuit. The sizing factors, the 20 °F
    ''' temperature difference and the 70 °F high limit match system 8, but no terminal fan is set
    ''' here.
    ''' </summary>
    Private Sub SetupMember(_mem As sysVAVMember)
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
    ''' Decides which shared plant can be dropped when this system changes to newType.
    ''' </summary>
    Public Overrides Sub ClearSystem(ByVal newType As tpdxEnums.SystemType)
        Dim bRemoveTheGroup As Boolean = True

        ' A new type 8 keeps the cooling circuit. Otherwise any other system of type 7 or 8 keeps
        ' it alive.
        If newType = tpdxEnums.SystemType.sysBaseline8 Then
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

        If bRemoveTheGroup Then
            tpdxGlobals.TheProject.Plantroom.CoolGroups.Remove(coolCircField.CoolGroup)
            tpdxGlobals.TheProject.Plantroom.Circuits.Remove(coolCircField)
        End If

        ' The heating circuit has no exemption for newType. Only another system of type 7 keeps
        ' it.
        bRemoveTheGroup = True

        For Each s As HVACSystem In tpdxGlobals.TheProject.Systems
            If s Is Me Then Continue For

            If bRemoveTheGroup AndAlso s.Type = tpdxEnums.SystemType.sysBaseline7 Then
                bRemoveTheGroup = False
                Exit For
            End If
        Next

        ' Example: the last system 7 turning into system 8 keeps the cooling circuit but removes
        ' the heat group and heating circuit.
        If bRemoveTheGroup Then
            tpdxGlobals.TheProject.Plantroom.HeatGroups.Remove(heatCircField.HeatGroup)
            tpdxGlobals.TheProject.Plantroom.Circuits.Remove(heatCircField)
        End If

    End Sub

    ''' <summary>
    ''' Update installs a new empty store and Apply discards it.
    ''' </summary>
    Public Overrides Sub UpdatePropertyTransferStore()
        MyBase.PropertyTransferStore = New PropertyTransferStore
    End Sub
    Public Overrides Sub ApplyPropertyTransferStore()
        MyBase.PropertyTransferStore = Nothing
    End Sub

    ''' <summary>
    ''' The copy uses the parameterless constructor, so no new plant is made. Both circuits are
    ''' found through the copies of their groups in grps, and each original group must be a key
    ''' there.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As Dictionary(Of String, Zone), ByVal grps As Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim sys As New npoVAVReheat
        sys.SetCoolCirc(CType(grps(coolCircField.CoolGroup).Circuit, npoCooling))
        sys.SetHeatCirc(CType(grps(heatCircField.HeatGroup).Circuit, npoHeating))
        Return CloneInto(sys, zones, grps, dcs)
    End Function

    Public Sub SetCoolCirc(y As npoCooling)
        coolCircField = y
    End Sub
    Public Sub SetHeatCirc(y As npoHeating)
        heatCircField = y
    End Sub

    ''' <summary>
    ''' The base data goes first. Both circuits are then stored as indexes into the plantroom
    ''' Circuits list.
    ''' </summary>
    Public Overrides Sub Serialise(node As XmlWrapper)

        MyBase.Serialise(node)

        node.SerialiseIndex(Of BaseCircuit)("coolCirc", tpdxGlobals.TheProject.Plantroom.Circuits, coolCircField, AddressOf Me.SetCoolCirc)
        node.SerialiseIndex(Of BaseCircuit)("heatCirc", tpdxGlobals.TheProject.Plantroom.Circuits, heatCircField, AddressOf Me.SetHeatCirc)

        ' The component list is rebuilt from the loaded members.
        If node.Type = XmlWrapper.WRType.Read Then
            ' special components multiple instances just references
            Me.InitComponents()
        End If

    End Sub

End Class
