''' <summary>
''' Models a VRF system in which each zone gets its own sysVRFMember carrying a fan, heating and
''' cooling coils and two flow rates. The Zones setter and AddZone keep Members in step with Zones,
''' one member per zone, and AddZone copies the first member's settings into a new one. Export picks
''' a layout by launch client: for UKBRStudio each member becomes its own TPD system with ducts,
''' fans and two controllers; otherwise one TPD system holds a component group of fan coil units
''' whose multiplicity is the member count. Clone remaps zones, design conditions and groups through
''' dictionaries, and the property transfer store is read from the first member and applied to all.
''' </summary>
Public Class sysVRF
    Inherits HVACSystem
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    <OurCategory("LBL_System")> _
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysVRF
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            Return rm.GetString("LBL_VRFWithNaturalVentilation")
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    <OurCategory("LBL_System")> _
    Public Overrides Property Zones() As System.Collections.ObjectModel.Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Zone))
            ' The base setter stores the collection; members whose zone is no longer present are
            ' dropped, then each zone is pointed at this system and gets a member if none refers
            ' to it. Example: members for A and B, new Zones B and C, gives A's member removed,
            ' B's kept and C's added.
            MyBase.Zones = value
            Dim mVRFMemberI As sysVRFMember
            ' Iterating backwards keeps removals from shifting members that have not been checked
            ' yet.
            For i As Integer = Members.Count - 1 To 0 Step -1
                mVRFMemberI = Members(i)
                If Not Zones.Contains(mVRFMemberI.Zone) Then Members.Remove(mVRFMemberI)
            Next
            Dim iseen As Boolean
            ' Zones are walked from last to first, so new members are appended in reverse zone
            ' order; for Zones A, B with no members the list becomes B then A, which affects
            ' Members(0) and IndexOf below.
            For iZone As Integer = Zones.Count - 1 To 0 Step -1
                Dim iZoneI As Zone = Zones(iZone)
                iZoneI.System = Me
                iseen = False
                Dim iMem As Integer = 0

                For iMem = 0 To Members.Count - 1
                    If Members(iMem).Zone Is iZoneI Then
                        iseen = True
                        Exit For
                    End If
                Next
                If Not iseen Then
                    Dim mNewMember As New sysVRFMember(Me, False)
                    mNewMember.Zone = iZoneI
                    Members.Add(mNewMember) 'Doing add 
                End If
            Next
        End Set
    End Property

    Public Overrides Sub AddZone(ByVal _zone As Zone)
        ' A zone already in the system is ignored, so repeated calls add no duplicate member.
        If Zones.Contains(_zone) Then Return
        Zones.Add(_zone)
        _zone.System = Me

        Dim mVRFMember As sysVRFMember
        Dim iSeen As Boolean = False
        For iMem As Integer = 0 To Members.Count - 1
            If Members(iMem).Zone Is _zone Then
                iSeen = True
                Exit For
            End If
        Next
        If Not iSeen Then
            mVRFMember = New sysVRFMember(Me, False)
            mVRFMember.Zone = _zone
            ' A new member copies the first member's settings; coils and fan are cloned so they
            ' are not shared, and with no existing member the new one keeps its defaults.
            If Members.Count > 0 Then
                Dim mExisting As sysVRFMember = Members.First

                mVRFMember.Description = mExisting.Description

                mVRFMember.HeatingCoil = mExisting.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing)
                mVRFMember.CoolingCoil = mExisting.CoolingCoil.Clone(Me, Nothing, Nothing, Nothing)
                mVRFMember.FreshAirFlowRate = mExisting.FreshAirFlowRate
                mVRFMember.TerminalFlowRate = mExisting.TerminalFlowRate
                mVRFMember.Fan = mExisting.Fan.Clone(Me, Nothing, Nothing, Nothing)

                ' Clone is given Nothing for the group map, so the existing heating, cooling and
                ' electrical groups are reassigned by reference here.
                If mExisting.HeatingCoil.HeatingGroup IsNot Nothing Then
                    mVRFMember.HeatingCoil.HeatingGroup = mExisting.HeatingCoil.HeatingGroup
                End If

                If mExisting.CoolingCoil.CoolGroup IsNot Nothing Then
                    mVRFMember.CoolingCoil.CoolGroup = mExisting.CoolingCoil.CoolGroup
                End If

                If mExisting.Fan.ElecGroup IsNot Nothing Then
                    mVRFMember.Fan.ElecGroup = mExisting.Fan.ElecGroup
                End If

                ' The component list is rebuilt after the coils and fan were replaced, then the
                ' coils are pointed back at this system.
                mVRFMember.InitComponents()
                mVRFMember.HeatingCoil.ParentObject = Me
                mVRFMember.CoolingCoil.ParentObject = Me
                mVRFMember.Zone.System = Me
            End If


            Members.Add(mVRFMember) 'Doing add 
        End If
    End Sub

    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            ExportUKBR(doc, plant)
        Else
            ExportOther(doc, plant)
        End If
    End Sub

    Public Sub ExportUKBR(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        Dim mTPDSystem As TPD.System = Nothing
        Dim mX As Integer
        Dim mY As Integer = 50
        mX = 0
        ' Called with any other client, one TPD system holds every member; under UKBRStudio each
        ' member gets its own system inside the loop.
        If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
            mTPDSystem = plant.AddSystem
            Me.GUID = mTPDSystem.GUID
            mTPDSystem.Multiplicity = Me.Multiplicity
            mTPDSystem.Name = Me.TypeStr & " - " & Me.Name
        End If

        For Each mVRFMember As sysVRFMember In Members

            If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                ' The TPD system's GUID is stored on the member and the name uses the zone's name;
                ' the layout origin resets to x 0, y 70 for each new system.
                mTPDSystem = plant.AddSystem
                mVRFMember.GUID = mTPDSystem.GUID
                mTPDSystem.Multiplicity = mVRFMember.Multiplicity
                mTPDSystem.Name = Me.TypeStr & " - " & mVRFMember.Zone.Name

                mY = 70
                mX = 0

            End If


            Dim mInputJn As TPD.Junction = Nothing
            Dim mSplitterJn As TPD.Junction = Nothing
            Dim mMixerJn As TPD.Junction = Nothing
            Dim mOutputJn As TPD.Junction = Nothing

            Dim mHeatingCoil As TPD.HeatingCoil = Nothing
            Dim mCoolingCoil As TPD.CoolingCoil = Nothing
            Dim mSupplyFan As TPD.Fan = Nothing
            Dim mExtractFan As TPD.Fan = Nothing
            Dim mZoneLastComponent As TPD.SystemZone = Nothing
            Dim mHeatingController As TPD.Controller = Nothing
            Dim mCoolingController As TPD.Controller = Nothing

            mZoneLastComponent = mVRFMember.Zone.Export(mTPDSystem, True)
            mZoneLastComponent.Flags = mZoneLastComponent.Flags And (Not 4) 'Unmark the zones supply duct to prevent sizing

            ' The components are created here and then positioned on a grid built from multiples
            ' of 40 and 10.
            mInputJn = mTPDSystem.AddJunction
            mSplitterJn = mTPDSystem.AddJunction
            mSupplyFan = mTPDSystem.AddFan
            mMixerJn = mTPDSystem.AddJunction
            mOutputJn = mTPDSystem.AddJunction

            mHeatingCoil = mVRFMember.HeatingCoil.Export(mTPDSystem, True)
            mCoolingCoil = mVRFMember.CoolingCoil.Export(mTPDSystem, True)

            mExtractFan = mTPDSystem.AddFan
            mHeatingController = mTPDSystem.AddController
            mCoolingController = mTPDSystem.AddController

            mHeatingCoil.SetPosition(40 * 12, 50 + 40)
            mCoolingCoil.SetPosition(40 * 11, 50 + 40)
            mExtractFan.SetPosition(40 * 13, 50 + 40)

            mHeatingController.SetPosition(40 * 13 + 70, 1 * 10 + 120)
            mCoolingController.SetPosition(40 * 13 + 90, 3 * 10 + 120)


            mMixerJn.SetPosition(36 * 10, 10 * 10)
            mOutputJn.SetPosition(36 * 10, 20 * 10)

            mInputJn.SetPosition(10 * 10, 11 * 10)
            mSplitterJn.SetPosition(10 * 10, 20 * 10)

            mSupplyFan.SetPosition(24 * 10, 10 * 10)

            mSplitterJn.SetDirection(TPD.tpdDirection.tpdDirDownLeft)
            mOutputJn.SetDirection(TPD.tpdDirection.tpdDirDownLeft)


            ' The ducts run input, supply fan, mixer, cooling coil, heating coil, extract fan,
            ' zone, output junction; the output junction feeds back to the mixer and on to the
            ' splitter.
            mTPDSystem.AddDuct(mInputJn, 1, mSupplyFan, 1)
            mTPDSystem.AddDuct(mSupplyFan, 1, mMixerJn, 1)
            mTPDSystem.AddDuct(mMixerJn, 1, mCoolingCoil, 1)
            mTPDSystem.AddDuct(mCoolingCoil, 1, mHeatingCoil, 1)
            mTPDSystem.AddDuct(mHeatingCoil, 1, mExtractFan, 1)

            mTPDSystem.AddDuct(mExtractFan, 1, mZoneLastComponent, 1)

            Dim mFanDuct As TPD.Duct = mTPDSystem.AddDuct(mZoneLastComponent, 1, mOutputJn, 1)
            mTPDSystem.AddDuct(mOutputJn, 1, mMixerJn, 1)
            mTPDSystem.AddDuct(mOutputJn, 1, mSplitterJn, 1)

            ' The extract fan is sized from TerminalFlowRate with 1000 pressure, no heat gain and
            ' an efficiency of 1.
            mExtractFan.Pressure = 1.0# * 1000
            mExtractFan.DesignFlowRate.Value = mVRFMember.TerminalFlowRate
            mExtractFan.HeatGainFactor = 0
            mExtractFan.OverallEfficiency.Value = 1.0#
            Dim mHeatingControlArc As TPD.ControlArc = mHeatingController.AddControlArc(mHeatingCoil)
            Dim mCoolingControlArc As TPD.ControlArc = mCoolingController.AddControlArc(mCoolingCoil)
            Dim mCoolingZoneSensorArc As TPD.SensorArc = mHeatingController.AddSensorArcToComponent(mZoneLastComponent, 1)
            Dim mHeatingZoneSensorArc As TPD.SensorArc = mCoolingController.AddSensorArcToComponent(mZoneLastComponent, 1)

            mHeatingControlArc.AddNode(40 * 12 + 10, 1 * 10 + 120 + 10)
            mCoolingControlArc.AddNode(40 * 11 + 10, 3 * 10 + 120 + 10)

            mHeatingZoneSensorArc.AddNode(40 * 16 + 5, 1 * 10 + 120 + 30)
            mCoolingZoneSensorArc.AddNode(40 * 16 + 5, 1 * 10 + 120 + 10)

            ' Both controllers use band throttling with output limited to 0..1; cooling has
            ' gradient +1 and heating gradient -1, so the heating output rises as the sensed value
            ' falls, each with its own zone preset.
            mCoolingController.Band = 1.0#
            mCoolingController.ControlType = TPD.tpdControlType.tpdCtrlBandThrottlingExt
            mCoolingController.Gradient = 1.0#
            mCoolingController.Max = 1.0#
            mCoolingController.Min = 0.0#
            mCoolingController.SensorArc1 = mHeatingZoneSensorArc
            mCoolingController.SensorType = TPD.tpdSensorType.tpdSensorCool
            mCoolingController.SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetCoolZone


            mHeatingController.Band = 1.0#
            mHeatingController.ControlType = TPD.tpdControlType.tpdCtrlBandThrottlingExt
            mHeatingController.Gradient = -1.0#
            mHeatingController.Max = 1.0#
            mHeatingController.Min = 0.0#
            mHeatingController.SensorArc1 = mCoolingZoneSensorArc
            mHeatingController.SensorType = TPD.tpdSensorType.tpdSensorCool
            mHeatingController.SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetHeatZone

            Dim mDayType As TPD.PlantDayType
            ' Day types are indexed from 1, and both controllers are attached to every day type in
            ' the calendar.
            For i1 As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
                mDayType = doc.EnergyCentre.GetCalendar.GetDayType(i1)
                mCoolingController.AddDayType(mDayType)
                mHeatingController.AddDayType(mDayType)
            Next

            mFanDuct.AddNode(72 * 10 + 10, 10 * 10)
            mFanDuct.AddNode(72 * 10 + 10, 21 * 10)
            ' The supply fan is handed to the member as its fresh air fan and sized from
            ' FreshAirFlowRate.
            mVRFMember.SetFAFanObject(mSupplyFan)
            mSupplyFan.Pressure = 1000
            mSupplyFan.DesignFlowRate.Value = mVRFMember.FreshAirFlowRate
            mSupplyFan.HeatGainFactor = 0
            mSupplyFan.OverallEfficiency.Value = 1.0#
            ' Each zone moves down 100; starting at 50, after 24 zones y reaches 2450, which
            ' exceeds 2400 and wraps to a new column at x + 150. Under UKBRStudio y resets per
            ' member, so every zone sits at 70.
            mZoneLastComponent.SetPosition(mX + 40 * 16 - 10, mY)
            mY += 100
            If mY > 40 * 60 Then
                mY = 50
                mX += 150
            End If
        Next
    End Sub

    Public Sub ExportOther(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        'TPD add System
        Dim mTPDSystem As TPD.System = Nothing
        Dim mX As Integer
        Dim mY As Integer = 50
        mX = 0
        mTPDSystem = plant.AddSystem
        Me.GUID = mTPDSystem.GUID
        mTPDSystem.Multiplicity = Me.Multiplicity
        mTPDSystem.Name = Me.TypeStr & " - " & Me.Name


        'This System is simple and only has a group of FCUs.

        Dim mSystemZone As TPD.SystemZone = mTPDSystem.AddSystemZone
        mSystemZone.SetPosition(40 * 16 - 10, 50)
        ' A one-element array (upper bound 0) holding the single system zone that the group
        ' replicates.
        Dim mComponents(0) As TPD.SystemComponent
        mComponents(0) = mSystemZone

        Dim mComponentGroup As TPD.ComponentGroup = mTPDSystem.AddGroup(mComponents, Nothing)
        ' The group repeats its one zone once per member, and the loop exports each member into
        ' component IndexOf + 1 (1-based); for example the third member goes to component 3.
        mComponentGroup.SetMultiplicity(Members.Count)
        For Each mMember As sysVRFMember In Members
            Dim mZone As TPD.SystemZone = mMember.Zone.Export(mComponentGroup.GetComponent(Members.IndexOf(mMember) * 1 + 1), False)
            ' Each member's fan and coils are combined into a fan coil unit at the terminal
            ' position and exported into that zone.
            Dim mVRFFCU As New compFanCoilUnit(mMember, mMember.Fan, mMember.HeatingCoil, mMember.CoolingCoil, tpdxEnums.ZoneCompPositionType.Terminal, True)
            Dim vRFFCU As TPD.DXCoilUnit = mVRFFCU.Export(mZone, True)
            mZone.Flags = mZone.Flags And (Not 4) 'Unmark the zones supply duct to prevent sizing
            'Problems with "The Fan's flow rate exceeds the flow rate defined in the conditioned or unconditioned zone" So small fan sizes
            If mMember.Fan.FanType = tpdxEnums.FanType.Sized Then
                If mMember.HeatingCoil.DesignCondition IsNot Nothing Then vRFFCU.DesignFlowRate.AddDesignCondition(mMember.HeatingCoil.DesignCondition.TPDObject)
                If mMember.CoolingCoil.DesignCondition IsNot Nothing Then vRFFCU.DesignFlowRate.AddDesignCondition(mMember.CoolingCoil.DesignCondition.TPDObject)
                mZone.FlowRate.SizeValue1 = mMember.Fan.SizingDeltaT
                mZone.FlowRate.SizeValue2 = mMember.Fan.SizingDeltaT
            End If

            vRFFCU.ZonePosition = TPD.tpdZoneComponentPosition.tpdPosZone
        Next

    End Sub


    ''' <summary>
    ''' Assigning Zones on the new system makes its setter create fresh members, which are then
    ''' filled from this system's matching members; the zones lookup throws if a zone's GUID is
    ''' missing from the dictionary.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim mSystem As New sysVRF
        mSystem.Description = Me.Description
        mSystem.Multiplicity = Me.Multiplicity
        mSystem.Name = Me.Name
        ' The GUID is copied, so the clone carries the same identifier as the source.
        mSystem.GUID = Me.GUID
        mSystem.ExcludeFromExport = Me.ExcludeFromExport

        Dim mZones As New ObjectModel.Collection(Of Zone)
        For Each mZone As Zone In Me.Zones
            mZones.Add(zones(mZone.GUID))
        Next
        mSystem.Zones = mZones

        'Need to replace the components of the HVACSystemMember
        'objects and assign appropriately
        Dim mMember As sysVRFMember
        Dim mCloneMember As sysVRFMember
        For Each mMember In mSystem.Members
            mCloneMember = FindMemberByGUID(mMember.Zone.GUID) 'Cloning from
            mMember.Description = mCloneMember.Description
            ' The dcs and grps maps are passed so the cloned coils and fan refer to the cloned
            ' design conditions and groups.
            mMember.HeatingCoil = mCloneMember.HeatingCoil.Clone(mSystem, Nothing, dcs, grps)
            mMember.CoolingCoil = mCloneMember.CoolingCoil.Clone(mSystem, Nothing, dcs, grps)
            mMember.FreshAirFlowRate = mCloneMember.FreshAirFlowRate
            mMember.TerminalFlowRate = mCloneMember.TerminalFlowRate
            mMember.Fan = mCloneMember.Fan.Clone(mSystem, Nothing, dcs, grps)

            'Reassign parents
            mMember.InitComponents()
            mMember.HeatingCoil.ParentObject = mSystem
            mMember.CoolingCoil.ParentObject = mSystem
            mMember.Fan.ParentObject = mSystem
            mMember.Zone.System = mSystem
        Next

        If RegsObject IsNot Nothing Then mSystem.RegsObject = RegsObject.Clone

        Return mSystem

    End Function

    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            ' Every member is assumed to match the first; with no members Members(0) throws and
            ' the catch falls back to the base behaviour.
            Dim mMember As sysVRFMember = Members(0) 'Assume all members the same for a VRF
            PropertyTransferStore.TerminalFanSet = True
            ' Only one flow field is stored, chosen by fan type; a sized fan stores none.
            If mMember.Fan.FanType = tpdxEnums.FanType.AirChangesPerHour Then
                PropertyTransferStore.TerminalFanFlowRateACH = mMember.Fan.FlowRateACH
            ElseIf mMember.Fan.FanType = tpdxEnums.FanType.LitrePerSecPerMetreSq Then
                PropertyTransferStore.TerminalFanFlowPerArea = mMember.Fan.FlowRatePerMetreSq
            ElseIf mMember.Fan.FanType <> tpdxEnums.FanType.Sized Then
                PropertyTransferStore.TerminalFanFlowRate = mMember.Fan.FlowRate
            End If
            PropertyTransferStore.TerminalFanSFP = mMember.Fan.SFP
            PropertyTransferStore.TerminalFanHeatGain = mMember.Fan.HeatGainFactor
            PropertyTransferStore.TerminalFanFlowSizeType = mMember.Fan.FanType

            If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                PropertyTransferStore.AmendForUKBR()
            End If

        Catch
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub

    Public Overrides Sub ApplyPropertyTransferStore()
        Try
            Dim mStore As PropertyTransferStore = PropertyTransferStore
            ' Zero flow values leave the member's existing value unchanged, and the fan type is
            ' set last, after the flow values.
            If mStore.TerminalFanSet Then
                For Each mMember As sysVRFMember In Members
                    mMember.Fan.SFP = mStore.TerminalFanSFP

                    If mStore.TerminalFanFlowRateACH <> 0 Then
                        mMember.Fan.FlowRateACH = mStore.TerminalFanFlowRateACH
                    End If

                    If mStore.TerminalFanFlowRate <> 0 Then
                        mMember.Fan.FlowRate = mStore.TerminalFanFlowRate
                    End If

                    If mStore.TerminalFanFlowPerArea <> 0 Then
                        mMember.Fan.FlowRatePerMetreSq = mStore.TerminalFanFlowPerArea
                    End If

                    mMember.Fan.HeatGainFactor = mStore.TerminalFanHeatGain
                    mMember.Fan.FanType = mStore.TerminalFanFlowSizeType
                Next
            End If

        Catch ex As Exception
            MyBase.ApplyPropertyTransferStore()
        End Try
    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        ' After a read, components are rebuilt so they refer to the newly loaded objects.
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub

End Class
