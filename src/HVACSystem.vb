' HVACSystem holds a system's name, description, multiplicity, regulation object, zones and
' members, and during export copies the group and design-condition links of its components and
' zones onto their TPD objects. HVACSystemMember is a child that stores no name, description or
' multiplicity of its own: it reads and writes them through its Parent system. In the UKBRStudio
' client it also shows the parent's BRUKL_System fields as property-grid entries. Parent links are
' set by InitComponents, and zone back-links by the Zones setter and AddZone, so members must be
' in Members before InitComponents runs. Otherwise Parent stays Nothing and the shadowed
' properties fail.
Partial Public Class HVACSystem
    Inherits HVACBase

#Region "Variables & Constructors"

    Sub New()
        ' Only the UKBRStudio client gets a BRUKL_System; in any other client RegsObject starts as
        ' Nothing, and the member's BRUKL getters check the same client before casting it.
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then RegulationObjectField = New BRUKL_System()
        ' A new store is created on every construction, including each instance built by Clone.
        PropertyTransferStore = New PropertyTransferStore()
    End Sub

#End Region
#Region "Properties"
    Private NameField As String = ""
    <OurDisplayName("LBL_Name"), _
    OurCategory("LBL_System")> _
    Public Overrides Property Name() As String
        Get
            Return NameField
        End Get
        Set(ByVal Value As String)
            NameField = Value
        End Set
    End Property

    Private DescriptionField As String = ""
    <OurCategory("LBL_System"), _
    OurDisplayName("LBL_Description")> _
    Public Property Description() As String
        Get
            Return DescriptionField
        End Get
        Set(ByVal Value As String)
            DescriptionField = Value
        End Set
    End Property

    ''' <summary>
    ''' The base system reports sysUnassigned; derived system classes may override this to return
    ''' their own kind.
    ''' </summary>
    <OurCategory("LBL_System"), System.ComponentModel.Browsable(False)> Public Overridable ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysUnassigned
        End Get
    End Property

    ''' <summary>
    ''' Starts at 0. It is hidden in this class's grid but editable through
    ''' HVACSystemMember.Multiplicity, which is Browsable(True) and writes back to this field.
    ''' </summary>
    Private MultiplicityField As Integer = 0
    <System.ComponentModel.Browsable(False), OurDisplayName("LBL_Multiplicity"), _
    OurCategory("LBL_System")> _
    Public Property Multiplicity() As Integer
        Get
            Return MultiplicityField
        End Get
        Set(ByVal Value As Integer)
            MultiplicityField = Value
        End Set
    End Property

    Private RegulationObjectField As RegulationObject = Nothing
    Public Overrides Property RegsObject() As RegulationObject
        Get
            Return RegulationObjectField
        End Get
        Set(ByVal value As RegulationObject)
            RegulationObjectField = value
        End Set
    End Property
    ''' <summary>
    ''' Serialise writes this collection as indices into the project's zone list, not as copies of
    ''' the zones.
    ''' </summary>
    Protected ZonesField As Collection(Of Zone) = New Collection(Of Zone)
    <System.ComponentModel.Browsable(False), OurCategory("LBL_System")> _
    Public Overridable Property Zones() As Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As Collection(Of Zone))
            ' Replacing the collection points every zone in it back at this system, which is how
            ' Clone's new collection is adopted by the cloned system. Zones that were in the old
            ' collection but not the new one keep their old System reference.
            ZonesField = value
            Dim zone_entry As Zone
            For Each zone_entry In ZonesField
                zone_entry.System = Me
            Next zone_entry
        End Set
    End Property
    ''' <summary>
    ''' Restores back-references: each component's ParentObject becomes this system. Each member
    ''' gets Parent set before its own InitComponents runs, because a member's shadowed properties
    ''' read through Parent.
    ''' </summary>
    Public Overrides Sub InitComponents()
        Dim Item As compBase
        For Each Item In Components
            Item.ParentObject = Me
        Next
        Dim ItemMember As HVACSystemMember
        For Each ItemMember In Me.Members
            ItemMember.Parent = Me
            ItemMember.InitComponents()
        Next
    End Sub
    ''' <summary>
    ''' Forwards only to the members; the system's own components are not passed the init type here.
    ''' </summary>
    Public Overrides Sub InitSpecial(ByVal initType As tpdxEnums.InitType)

        Dim Sys As HVACSystemMember
        For Each Sys In Members
            Sys.InitSpecial(initType)
        Next

    End Sub

    ''' <summary>
    ''' Set by the constructor and UpdatePropertyTransferStore, and cleared by
    ''' ApplyPropertyTransferStore and at the start of Serialise, so any pending store is dropped
    ''' when the system is saved.
    ''' </summary>
    Private PropertyTransferStoreField As PropertyTransferStore = Nothing
    <System.ComponentModel.Browsable(False)> Public Overridable Property PropertyTransferStore() As PropertyTransferStore
        Get
            Return PropertyTransferStoreField
        End Get
        Set(ByVal value As PropertyTransferStore)
            PropertyTransferStoreField = value
        End Set
    End Property

#End Region
#Region "Members"
    ''' <summary>
    ''' Read-only, so callers can add or remove members but cannot replace the collection itself.
    ''' </summary>
    Public ReadOnly Property Members() As Collection(Of HVACSystemMember)
        Get
            Return MembersField
        End Get
    End Property
    Private MembersField As Collection(Of HVACSystemMember) = New Collection(Of HVACSystemMember)
    ''' <summary>
    ''' Compares the argument with each member's Zone.GUID and returns the first match, or Nothing
    ''' when none matches or Members is empty. Every member must have a Zone set, since the
    ''' comparison dereferences it.
    ''' </summary>
    Public Function FindMemberByGUID(ByVal zoneGuid As String) As HVACSystemMember
        Dim result As HVACSystemMember = Nothing
        Dim itm As HVACSystemMember
        For Each itm In Members
            If itm.Zone.GUID = zoneGuid Then
                result = itm
                Exit For
            End If
        Next
        Return result
    End Function
#End Region
#Region "Treeview"

    ''' <summary>
    ''' The back-reference is set before the zone is added. There is no duplicate check, so adding
    ''' the same zone twice lists it twice.
    ''' </summary>
    Public Overridable Sub AddZone(ByVal _zone As Zone)
        _zone.System = Me
        Zones.Add(_zone)
    End Sub
    ''' <summary>
    ''' Also drops the member tied to the zone, matched through its zone GUID. The zone's System is
    ''' cleared even when the zone was not in Zones.
    ''' </summary>
    Public Overridable Sub RemoveZone(ByVal _zone As Zone)
        Dim _member As HVACSystemMember = FindMemberByGUID(_zone.GUID)
        If (_member Is Nothing) = False Then Members.Remove(_member)
        If Zones.Contains(_zone) Then Zones.Remove(_zone)
        _zone.System = Nothing
    End Sub
#End Region

#Region "Exporting"
    ''' <summary>
    ''' Does nothing unless the client is Systems and the system has at least one zone. It first
    ''' syncs each cooling coil, heating coil and radiator with its TPD object, then syncs each
    ''' zone's DHW group.
    ''' </summary>
    Public Overridable Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        If LaunchClient <> tpdxEnums.LaunchClientType.Systems Then Return
        If Zones.Count = 0 Then Return

        ' Component types other than the three handled below pass through the Select Case
        ' unchanged.
        For Each comp_entry As compBase In Me.Components
            Select Case comp_entry.ComponentType
                Case tpdxEnums.ComponentType.CoolCoil
                    Dim coolc As compCoolCoil = comp_entry
                    Dim coolc_tpd As TPD.CoolingCoil = coolc.TPDObject
                    ' A set CoolGroup is linked and Nothing removes any existing link, so the TPD
                    ' coil's group always follows the model after export.
                    If (coolc.CoolGroup Is Nothing) = False Then
                        Dim coolgrp As CoolGroup = coolc.CoolGroup
                        coolc_tpd.SetCoolingGroup(coolgrp.TPDObject)
                    Else
                        coolc_tpd.RemoveCoolingGroup()
                    End If
                    ' The first true case wins. With no design condition, all conditions on the
                    ' TPD duty are cleared; a multi condition leaves the duty's list as it is; a
                    ' single condition replaces the list with just that one. The Nothing test must
                    ' come first, or IsMulti would be read on Nothing.
                    Select Case True
                        Case coolc.DesignCondition Is Nothing
                            ' Repeatedly removes the entry fetched at index 1 until the count is
                            ' 0. For example, three conditions take three passes.
                            Do While coolc_tpd.Duty.GetDesignConditionCount > 0
                                coolc_tpd.Duty.RemoveDesignCondition(coolc_tpd.Duty.GetDesignCondition(1))
                            Loop
                        Case coolc.DesignCondition.IsMulti
                        Case Else
                            Do While coolc_tpd.Duty.GetDesignConditionCount > 0

                                coolc_tpd.Duty.RemoveDesignCondition(coolc_tpd.GetDesignCondition(1))

                            Loop
                            ' Added only after clearing, so the duty ends with exactly one
                            ' condition.
                            coolc_tpd.Duty.AddDesignCondition(coolc.DesignCondition.TPDObject)
                    End Select
                ' Heating coils follow the same group and three-way design-condition rule, using
                ' HeatingGroup.
                Case tpdxEnums.ComponentType.HeatCoil
                    Dim heatc As compHeatCoil = comp_entry
                    Dim heatc_tpd As TPD.HeatingCoil = heatc.TPDObject
                    If (heatc.HeatingGroup Is Nothing) = False Then
                        Dim heatgrp As HeatGroup = heatc.HeatingGroup
                        heatc_tpd.SetHeatingGroup(heatgrp.TPDObject)
                    Else
                        heatc_tpd.RemoveHeatingGroup()
                    End If
                    Select Case True
                        Case heatc.DesignCondition Is Nothing
                            Do While heatc_tpd.Duty.GetDesignConditionCount > 0
                                heatc_tpd.Duty.RemoveDesignCondition(heatc_tpd.Duty.GetDesignCondition(1))
                            Loop
                        Case heatc.DesignCondition.IsMulti
                        Case Else
                            Do While heatc_tpd.Duty.GetDesignConditionCount > 0

                                heatc_tpd.Duty.RemoveDesignCondition(heatc_tpd.Duty.GetDesignCondition(1))

                            Loop
                            heatc_tpd.Duty.AddDesignCondition(heatc.DesignCondition.TPDObject)
                    End Select
                ' The radiator's Group is a BaseGroup, but it is still linked through
                ' SetHeatingGroup and removed through RemoveHeatingGroup.
                Case tpdxEnums.ComponentType.Radiator
                    Dim heatc As compZoneHeating = comp_entry
                    Dim heatc_tpd As TPD.Radiator = heatc.TPDObject
                    If (heatc.Group Is Nothing) = False Then
                        Dim heatgrp As BaseGroup = heatc.Group
                        heatc_tpd.SetHeatingGroup(heatgrp.TPDObject)
                    Else
                        heatc_tpd.RemoveHeatingGroup()
                    End If
                    Select Case True
                        Case heatc.DesignCondition Is Nothing
                            Do While heatc_tpd.Duty.GetDesignConditionCount > 0
                                heatc_tpd.Duty.RemoveDesignCondition(heatc_tpd.Duty.GetDesignCondition(1))
                            Loop
                        Case heatc.DesignCondition.IsMulti
                        Case Else
                            Do While heatc_tpd.Duty.GetDesignConditionCount > 0

                                heatc_tpd.Duty.RemoveDesignCondition(heatc_tpd.Duty.GetDesignCondition(1))

                            Loop
                            heatc_tpd.Duty.AddDesignCondition(heatc.DesignCondition.TPDObject)
                    End Select
            End Select
        Next
        ' After the components, each zone's SystemZone gets its DHW group set, or removed when the
        ' zone has none.
        Dim _zone As Zone
        For Each _zone In Me.Zones
            Dim zonez As TPD.SystemZone = _zone.TPDObject

            If (_zone.DHWGroup Is Nothing) = False Then
                Dim dhwz As DHWGroup = _zone.DHWGroup
                zonez.SetDHWGroup(dhwz.TPDObject)
            Else
                zonez.RemoveDHWGroup()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies only Name, Description, Multiplicity, GUID and the zones. The clone's RegsObject and
    ''' PropertyTransferStore come from its own constructor, and its Members and components start
    ''' empty. Every zone GUID must be a key in zoneLookup, or Dictionary.Item throws
    ''' KeyNotFoundException.
    ''' </summary>
    Public Overridable Function Clone(ByVal zoneLookup As Dictionary(Of String, Zone), ByVal grps As Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim result As HVACSystem = New HVACSystem()
        result.Description = Me.Description
        result.Multiplicity = Me.Multiplicity
        result.Name = Me.Name
        result.GUID = Me.GUID
        Dim _zones As Collection(Of Zone) = New Collection(Of Zone)
        For Each zone_e As Zone In Me.Zones
            _zones.Add(zoneLookup.Item(zone_e.GUID))
        Next
        ' Going through the Zones setter points each looked-up zone's System at the clone rather
        ' than at this system.
        result.Zones = _zones
        Return result
    End Function

#End Region
    ''' <summary>
    ''' Replaces any existing store with an empty one.
    ''' </summary>
    Public Overridable Sub UpdatePropertyTransferStore()
        PropertyTransferStore = New PropertyTransferStore
    End Sub
    ''' <summary>
    ''' Discards the store; later reads of PropertyTransferStore return Nothing until it is
    ''' recreated.
    ''' </summary>
    Public Overridable Sub ApplyPropertyTransferStore()
        PropertyTransferStore = Nothing
    End Sub
#Region "Serialisation"
    ''' <summary>
    ''' The store is cleared first, then the base data is written, then these fields in a fixed
    ''' order. Zones are stored as indices into tpdxGlobals.TheProject.Zones, so every zone here
    ''' must be in that list.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        PropertyTransferStoreField = Nothing
        MyBase.Serialise(node)
        node.Serialise("Name", NameField)
        node.Serialise("Description", DescriptionField)
        node.Serialise("Multiplicity", MultiplicityField)
        node.SerialiseGeneric("RegulationObject", RegulationObjectField)
        node.SerialiseGeneric("Member", MembersField)
        node.SerialiseIndex("Zone", tpdxGlobals.TheProject.Zones, ZonesField)
    End Sub
#End Region
End Class

Partial Public Class HVACSystemMember
    Inherits HVACBase

    ''' <summary>
    ''' Set by HVACSystem.InitComponents. All shadowed properties below read through it and fail
    ''' while it is Nothing.
    ''' </summary>
    Protected ParentField As HVACSystem = Nothing
    <System.ComponentModel.Browsable(False)> Public Property Parent() As HVACSystem
        Get
            Return ParentField
        End Get
        Set(ByVal value As HVACSystem)
            ParentField = value
        End Set
    End Property

    'Shadowing these property is not strictly necessaryas they are currently set so that the child system member does not
    'need to know about them but it is good to have the option
#Region "System Proerties Shadow"
    ''' <summary>
    ''' Reads and writes the parent's name, so every member of one system shows and edits the same
    ''' value.
    ''' </summary>
    <OurCategory("LBL_System"), OurDisplayName("LBL_Name")> Public Overrides Property Name() As String
        Get
            Return ParentField.Name
        End Get
        Set(ByVal value As String)
            ParentField.Name = value
        End Set
    End Property
    <OurDisplayName("LBL_Description"), OurCategory("LBL_System")> Public Property Description() As String
        Get
            Return ParentField.Description
        End Get
        Set(ByVal value As String)
            ParentField.Description = value
        End Set
    End Property
    ''' <summary>
    ''' Browsable here although hidden on HVACSystem, so multiplicity is edited through the member's
    ''' grid.
    ''' </summary>
    <OurDisplayName("LBL_Multiplicity"), System.ComponentModel.Browsable(True), OurCategory("LBL_System")> Public Property Multiplicity() As Integer
        Get
            Return ParentField.Multiplicity
        End Get
        Set(ByVal value As Integer)
            ParentField.Multiplicity = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Both this and TypeStr are answered by the parent system.
    ''' </summary>
    Public Overrides ReadOnly Property IsAshrae() As Boolean
        Get
            Return Parent.IsAshrae
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return Parent.TypeStr
        End Get
    End Property

    ''' <summary>
    ''' When writing, each component's ParentObject is reset to this member before the base writes
    ''' it. When reading, nothing is done beforehand.
    ''' </summary>
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        If node.Type = XmlWrapper.WRType.Write Then
            Dim comp_entry As compBase
            For Each comp_entry In Me.Components
                comp_entry.ParentObject = Me
            Next
        End If
        MyBase.Serialise(node)
    End Sub

    ''' <summary>
    ''' Empty Overridable hook; the base member does no BRUKL setup.
    ''' </summary>
    Public Overridable Sub InitBRUKL()

    End Sub

#Region "BRUKL"

    <System.ComponentModel.Editor(GetType(BRUKLHVACTypeCombo), GetType(System.Drawing.Design.UITypeEditor)), _
    System.ComponentModel.DisplayName("HVAC Type"), System.ComponentModel.Category("BRUKL Details")> _
    Public Property HVACType() As BRUKLHVACType
        Get
            ' Outside UKBRStudio the getter returns Nothing without touching RegsObject. Every
            ' setter in this region has no such check and assumes RegsObject is a BRUKL_System.
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Return Nothing
            ' RegsObject is this class's override, which returns the parent's object; assigning it
            ' to BRUKL_System is a runtime cast.
            Dim _sys As BRUKL_System = RegsObject
            Return _sys.HVACType
        End Get
        Set(ByVal value As BRUKLHVACType)
            Dim _sys As BRUKL_System = RegsObject
            _sys.HVACType = value
        End Set
    End Property

    <System.ComponentModel.Editor(GetType(BRUKLPumpConfigCombo), GetType(System.Drawing.Design.UITypeEditor)), _
            System.ComponentModel.DisplayName("Pump Config"), System.ComponentModel.Category("BRUKL Details")> _
    Public Property PumpConfigType() As BRUKLPumpConfigType
        Get
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Return Nothing
            Dim _sys As BRUKL_System = RegsObject
            Return _sys.PumpConfigType
        End Get
        Set(ByVal value As BRUKLPumpConfigType)
            Dim _sys As BRUKL_System = RegsObject
            _sys.PumpConfigType = value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Demand Control"), System.ComponentModel.Category("BRUKL Details"), _
    System.ComponentModel.Editor(GetType(BRUKLDemandControlTypeCombo), GetType(System.Drawing.Design.UITypeEditor))> _
     Public Property DemandControlType() As BRUKLDemandControlType
        Get
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Return Nothing
            Dim _sys As BRUKL_System = RegsObject
            Return _sys.DemandControlType
        End Get
        Set(ByVal value As BRUKLDemandControlType)
            Dim _sys As BRUKL_System = RegsObject
            _sys.DemandControlType = value
            ' After the value changes, the active grid is refreshed when one exists, so the other
            ' rows redraw.
            If ActiveGrid Is Nothing = False Then ActiveGrid.Refresh()
        End Set
    End Property

    <System.ComponentModel.DisplayName("Air Flow Regulation"), System.ComponentModel.Category("BRUKL Details"), _
    System.ComponentModel.Editor(GetType(BRUKLAirFlowRegulationTypeCombo), GetType(System.Drawing.Design.UITypeEditor))> _
     Public Property AirFlowRegulationType() As BRUKLAirFlowRegulationType
        Get
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Return Nothing
            Dim _sys As BRUKL_System = RegsObject
            Return _sys.AirFlowRegulationType
        End Get
        Set(ByVal value As BRUKLAirFlowRegulationType)
            Dim _sys As BRUKL_System = RegsObject
            _sys.AirFlowRegulationType = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the grid; the value sits on the nested BRUKL_CoolCirc of the parent's regulation
    ''' object.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property CoolingConfigType() As BRUKLCoolingType
        Get
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Return Nothing
            Dim _sys As BRUKL_System = RegsObject
            Return _sys.BRUKL_CoolCirc.CoolingType
        End Get
        Set(ByVal value As BRUKLCoolingType)
            Dim _sys As BRUKL_System = RegsObject
            _sys.BRUKL_CoolCirc.CoolingType = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden; the value sits on BRUKL_DHWCirc rather than on the system object itself.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property DHWConfigType() As BRUKLDHWType
        Get
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Return Nothing
            Dim _sys As BRUKL_System = RegsObject
            Return _sys.BRUKL_DHWCirc.DHWType
        End Get
        Set(ByVal value As BRUKLDHWType)
            Dim _sys As BRUKL_System = RegsObject
            _sys.BRUKL_DHWCirc.DHWType = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden; HeatSourceConfigType below reads the same BRUKL_HeatCirc object.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property HeatingConfigType() As BRUKLHeatingType
        Get
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Return Nothing
            Dim _sys As BRUKL_System = RegsObject
            Return _sys.BRUKL_HeatCirc.HeatingType
        End Get
        Set(ByVal value As BRUKLHeatingType)
            Dim _sys As BRUKL_System = RegsObject
            _sys.BRUKL_HeatCirc.HeatingType = value
        End Set
    End Property

    <System.ComponentModel.Editor(GetType(BRUKLHeatSourceCombo), GetType(System.Drawing.Design.UITypeEditor)), _
    System.ComponentModel.Category("BRUKL Details"), System.ComponentModel.DisplayName("Heat Source Type")> _
    Public Property HeatSourceConfigType() As BRUKLHeatSource
        Get
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Return Nothing
            Dim _sys As BRUKL_System = RegsObject
            Return _sys.BRUKL_HeatCirc.HeatSource
        End Get
        Set(ByVal value As BRUKLHeatSource)
            Dim _sys As BRUKL_System = RegsObject
            _sys.BRUKL_HeatCirc.HeatSource = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the grid but readable and settable in code through the same RegsObject cast.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property FanType() As BRUKLFanType
        Get
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Return Nothing
            Dim _sys As BRUKL_System = RegsObject
            Return _sys.FanType
        End Get
        Set(ByVal value As BRUKLFanType)
            Dim _sys As BRUKL_System = RegsObject
            _sys.FanType = value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Shell or core?"), System.ComponentModel.Category("BRUKL Details"), _
    System.ComponentModel.Editor(GetType(BRUKLShellAssumedTypeCombo), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property ShellAssumedType() As BRUKLShellAssumedType
        Get
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Return Nothing
            Dim _sys As BRUKL_System = RegsObject
            Return _sys.ShellAssumed
        End Get
        Set(ByVal value As BRUKLShellAssumedType)
            Dim _sys As BRUKL_System = RegsObject
            _sys.ShellAssumed = value
        End Set
    End Property

    ''' <summary>
    ''' Outside UKBRStudio the getter returns False, because a Boolean has no Nothing to return.
    ''' </summary>
    <System.ComponentModel.Category("BRUKL Details"), System.ComponentModel.DisplayName("Monitoring for out-of-range values")> Public Property HVACMonitoring() As Boolean
        Get
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Return False
            Dim _sys As BRUKL_System = RegsObject
            Return _sys.HVACMonitoring
        End Get
        Set(ByVal value As Boolean)
            Dim _sys As BRUKL_System = RegsObject
            _sys.HVACMonitoring = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns the parent's regulation object only in UKBRStudio, and Nothing otherwise.
    ''' Assignments are ignored, so a member never holds a regulation object of its own.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Overrides Property RegsObject() As RegulationObject
        Get
            If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Return Nothing
            Return Parent.RegsObject
        End Get
        Set(ByVal value As RegulationObject)

        End Set
    End Property


End Class
