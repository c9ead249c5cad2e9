' Models one zone-level member of a chilled beam group. It owns its own damper, zone heating and
' chilled beam components and a zone reference. Its coil, fan and exchanger properties read and
' write straight through to the parent sysChilledBeamGrp, so every member of one group shares
' those objects. The parent-taking constructor stores the parent before Init builds the owned
' components. Serialise reads or writes the owned fields and, on read, rebuilds the Components
' list so it holds the loaded objects.
Imports System.ComponentModel


Public Class sysChilledBeamGrpMember
	Inherits HVACSystemMember


	Private DamperField As compDamper = Nothing
    Private ZoneField As Zone = Nothing
    Private ZoneHeatingField As compZoneHeating = Nothing
    Private ZoneChilledBeamField As compChilledBeam = Nothing
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager


    Public Sub New()
        MyBase.New()
    End Sub

	''' <summary>
	''' The parent is assigned before Init so MySystem can resolve; the parameterless constructor
	''' skips Init, so the three owned component fields stay Nothing until assigned or read by
	''' Serialise.
	''' </summary>
	Public Sub New(ByVal parent As sysChilledBeamGrp)
		MyBase.New()
		Me.ParentField = parent
		Init()
	End Sub


    ''' <summary>
    ''' DirectCast throws if the parent is another system type and returns Nothing when no parent
    ''' was set, in which case every pass-through property below throws on use.
    ''' </summary>
    Private ReadOnly Property MySystem() As sysChilledBeamGrp
        Get
            Return DirectCast(Me.ParentField, sysChilledBeamGrp)
        End Get
    End Property

	Private Sub Init()
        DamperField = New compDamper
        ZoneHeatingField = New compZoneHeating(Me)
		ZoneHeatingField.Name = rm.GetString("LBL_ZoneHeating")
        ZoneChilledBeamField = New compChilledBeam(Me)
		ZoneChilledBeamField.Name = rm.GetString("LBL_ChilledBeam")
		Me.InitComponents()
	End Sub


	Public Overrides Sub InitComponents()
		' Clearing first stops repeat calls, such as the one after deserialisation, from leaving
		' stale or duplicate entries before the base implementation runs.
		Me.Components.Clear()

		Me.Components.Add(DamperField)
        Me.Components.Add(ZoneHeatingField)
        Me.Components.Add(ZoneChilledBeamField)
		
		MyBase.InitComponents()
	End Sub

	Public Overrides Sub InitSpecial(ByVal type As tpdxEnums.InitType)
		Select Case type
			Case tpdxEnums.InitType.Project
				
			Case tpdxEnums.InitType.Template

			Case tpdxEnums.InitType.Import
				
		End Select
    End Sub

	<OurDisplayName("LBL_Zone"), OurCategory("LBL_Components")> Public Overrides Property [Zone]() As Zone
		Get
			Return ZoneField
		End Get
		Set(ByVal value As Zone)
			ZoneField = value
		End Set
	End Property

	''' <summary>
	''' Both accessors act on the parent group's coil, so setting it through one member changes it
	''' for every member of the same group.
	''' </summary>
	<OurCategory("LBL_Components"), OurDisplayName("LBL_HeatingCoil")> Public Property HeatingCoil() As compHeatCoil
		Get
			Return Me.MySystem.HeatingCoil
		End Get
		Set(ByVal value As compHeatCoil)
			Me.MySystem.HeatingCoil = value
		End Set
	End Property

	<OurCategory("LBL_Components"), OurDisplayName("LBL_CoolingCoil")> Public Property CoolingCoil() As compCoolCoil
		Get
			Return Me.MySystem.CoolingCoil
		End Get
		Set(ByVal value As compCoolCoil)
			Me.MySystem.CoolingCoil = value
		End Set
	End Property

	<OurCategory("LBL_Components"), OurDisplayName("LBL_PreHeatCoil")> Public Property PreHeatCoil() As compPreHeat
		Get
			Return Me.MySystem.PreHeatCoil
		End Get
		Set(ByVal value As compPreHeat)
			Me.MySystem.PreHeatCoil = value
		End Set
	End Property

	<OurCategory("LBL_Components"), OurDisplayName("LBL_Damper")> Public Property Damper() As compDamper
		Get
			Return DamperField
		End Get
		Set(ByVal value As compDamper)
			DamperField = value
		End Set
    End Property

	<OurDisplayName("LBL_ExtractFan"), OurCategory("LBL_Components")> Public Property ExtractFan() As compFan
		Get
			Return Me.MySystem.ExtractFan
		End Get
		Set(ByVal value As compFan)
			Me.MySystem.ExtractFan = value
		End Set
	End Property

	<OurCategory("LBL_Components"), OurDisplayName("LBL_FreshAirFan")> Public Property FreshAirFan() As compFan
		Get
			Return Me.MySystem.FreshAirFan
		End Get
		Set(ByVal value As compFan)
			Me.MySystem.FreshAirFan = value
		End Set
	End Property

	<OurCategory("LBL_Components"), OurDisplayName("LBL_Exchanger")> Public Property Exchanger() As compExchanger
		Get
			Return Me.MySystem.Exchanger
		End Get
		Set(ByVal value As compExchanger)
			Me.MySystem.Exchanger = value
		End Set
    End Property

    ''' <summary>
    ''' Reading this property can change the heating type. If the beam type equals the "active with
    ''' heating" resource text, the type becomes beam heating. Otherwise a type left at beam heating
    ''' reverts to radiator, so switching the beam away from active heating also resets the heating
    ''' on next read.
    ''' </summary>
    <OurCategory("LBL_Components"), OurDisplayName("LBL_ZoneHeating")> Public Property ZoneHeating() As compZoneHeating
        Get
            If ZoneChilledBeamField.Type = rm.GetString("LBL_ActiveWithHeating") Then
                ZoneHeatingField.Type = rm.GetString("LBL_BeamHeating")
            ElseIf ZoneHeatingField.Type = rm.GetString("LBL_BeamHeating") Then
                ZoneHeatingField.Type = rm.GetString("LBL_Radiator")
            End If

            Return ZoneHeatingField
        End Get
        Set(ByVal value As compZoneHeating)
            ZoneHeatingField = value
        End Set
    End Property

    <OurCategory("LBL_Components"), OurDisplayName("LBL_ChilledBeam")> Public Property ZoneChilledBeam() As compChilledBeam
        Get
            Return ZoneChilledBeamField
        End Get
        Set(ByVal value As compChilledBeam)
            ZoneChilledBeamField = value
        End Set
    End Property

    Public Overrides Sub ApplyOccupancySchedule(sched As TPD.PlantSchedule)
        ' The schedule is stripped unless the client is UKBRStudio or the beam heats. This goes
        ' through the ZoneHeating getter, which may first rewrite the heating type.
        If Not LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Not ZoneChilledBeam.Type = rm.GetString("LBL_ActiveWithHeating") Then
            ZoneHeating.TPDObject.RemoveSchedule()
        End If
    End Sub

#Region "Serialization"
    ''' <summary>
    ''' Passed to SerialiseIndex as the callback that assigns the zone it resolves from the
    ''' project's zone list on read.
    ''' </summary>
    Public Sub SetZone(ByVal y As Zone)
        ZoneField = y
    End Sub

    Public Overrides Sub Serialise(node As XmlWrapper)
        MyBase.Serialise(node)
        node.Serialise(Of compDamper)("Damper", DamperField)
        ' The zone is stored as its position in TheProject.Zones rather than as a nested object,
        ' so zones must be loaded before members.
        node.SerialiseIndex(Of Zone)("Zone", TheProject.Zones, ZoneField, AddressOf SetZone)
        node.Serialise(Of compZoneHeating)("ZoneHeating", ZoneHeatingField)
        node.Serialise(Of compChilledBeam)("ZoneChilledBeam", ZoneChilledBeamField)
        ' After reading, the Components list still points at the objects built by Init, so it is
        ' rebuilt from the loaded fields.
        If node.Type = XmlWrapper.WRType.Read Then
            Me.InitComponents()
        End If
    End Sub
#End Region
End Class
