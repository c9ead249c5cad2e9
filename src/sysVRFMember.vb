Imports System.ComponentModel

Public Class sysVRFMember
  Inherits HVACSystemMember

  Private CoolingCoilField As compCoolCoil = Nothing
  Private HeatingCoilField As compHeatCoil = Nothing
  Private FanField As compFan = Nothing
  Private FreshAirFlowRateField As Double = 0
  Private TerminalFlowRateField As Double = 0 ' L/s, if UseGivenTerminalFlowRate = true
  ' Variables for model-writing purposes
  Private FAFanObject As TPD.Fan = Nothing ' We'll use these to set schedules on the terminal fan
  Private ZoneField As Zone = Nothing ' TPD write is complicated. Store this here.

  Private rm As Resources.ResourceManager = My.Resources.ResourceManager

  ''' <summary>
  ''' Blank constructor - required for deserialisation
  ''' </summary>
  Public Sub New()

  End Sub

  ''' <summary>
  ''' Shimmy constructor to allow creation of members not attached to systems
  ''' </summary>
  Public Sub New(ByVal bNotional As Boolean)
    Init(bNotional)
  End Sub

  ''' <summary>
  ''' Constructor specifying parent system
  ''' </summary>
  Public Sub New(ByVal parent As sysVRF, Optional ByVal bNotional As Boolean = False)
    ' Init also reads Parent.Zones.Count under the UKBRStudio client, so the parent has to be
    ' assigned before Init runs.
    ParentField = parent ' mut be done ahead of Init() call to avoid exceptions when creating new fan objects
    Init(bNotional)
  End Sub

  ''' <summary>
  ''' Common constructor function
  ''' </summary>
  Private Sub Init(ByVal bNotional As Boolean)
    ' First, set up the system components to default
    CoolingCoilField = New compCoolCoil(Me)
    HeatingCoilField = New compHeatCoil(Me)

    ' Under UKBRStudio no fan is created here, and InitComponents leaves the fan out for that
    ' client as well. FanField stays Nothing until the Fan property is read.
    If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
      CoolingCoilField.Name = rm.GetString("LBL_TerminalCoolingCoil")
      HeatingCoilField.Name = rm.GetString("LBL_TerminalHeatingCoil")
    Else
      CoolingCoilField.Name = rm.GetString("LBL_DXCoil")
      ' Outside UKBRStudio both coils get the same display label.
      HeatingCoilField.Name = rm.GetString("LBL_DXCoil")

      FanField = New compFan(Me, True, True, False)
      FanField.SFP = 0.6
      FanField.FanType = tpdxEnums.FanType.Sized ' Models are being written with blanks for fan assumptions.
    End If

    ' Next, ensure Components list is populated with the coils and fan
    InitComponents()

    ' We've just created a new system member on the zone page; for BRUKL model, initialise governing stats
    ' (ensure that we don't do this if the member is being deserialised)
    If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio AndAlso Parent.Zones.Count = 1 Then InitBRUKL()
  End Sub

  ''' <summary>
  ''' Method to setup BRUKL defaults for system
  ''' </summary>
  Public Overrides Sub InitBRUKL()
    ' These assignments overwrite any compliance settings the member already had.
    Me.HVACType.Type = Global.TPDx.hvacType.Smss ' Set type to SMSS to ensure that component SIs aren't forced to NULL values
    Me.PumpConfigType.Type = enumPumpConfig.CSP ' Pipework is shown on model for fan coils
    Me.DemandControlType.Type = Global.TPDx.DemandControlType.None
    Me.CoolingConfigType.Type = hvacTypeCooling.SmsaciVRF ' New DX option has been produced
    Me.DHWConfigType.Type = hvacTypeDHW.DFng
    Me.HeatingConfigType.Type = hvacTypeHeating.BNBNG
    Me.HeatSourceConfigType.Type = hvacHeatSource.LTHWb

    Me.FanType.Type = hvacTypeFan.NBolufcurwa
  End Sub

  ''' <summary>
  ''' Only the two coils are forwarded. The fan gets no special initialisation here.
  ''' </summary>
  Public Overrides Sub InitSpecial(type As tpdxEnums.InitType)
    Me.CoolingCoil.InitSpecial(type)
    Me.HeatingCoil.InitSpecial(type)
  End Sub

  ''' <summary>
  ''' Add defined components to members components list
  ''' </summary>
  Public Overrides Sub InitComponents()
    ' Clear the components list so we don't have repeat additions
    Components.Clear()

    ' Add in the coils
    Components.Add(CoolingCoilField)
    Components.Add(HeatingCoilField)
    ' This client test must match the one in Init, because under UKBRStudio FanField may still
    ' be Nothing at this point.
    If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then Components.Add(FanField)

    ' Call base method
    MyBase.InitComponents()
  End Sub

  ''' <summary>
  ''' When writing schedules, we'll call this routine to set the schedule for the terminal FA fan
  ''' </summary>
  Public Sub SetFAFanObject(ByVal fan As TPD.Fan)
    ' This reference is not saved to file. Until it is set, ApplyOccupancySchedule does nothing.
    FAFanObject = fan
  End Sub

  ''' <summary>
  ''' Fan component shortcut if we're dealing with a FC system
  ''' </summary>
  <OurCategory("LBL_Components")>
  <OurDisplayName("LBL_DXTerminalFan")>
  Public Property Fan As compFan
    Get
      ' The fan is created on first read, so this property never returns Nothing. FanField
      ' itself can still be Nothing when Serialise runs.
      If FanField Is Nothing Then FanField = New compFan(Me, True, True, False)

      Return FanField
    End Get
    Set(ByVal value As compFan)
      ' The components list keeps the old object after this. Call InitComponents after replacing
      ' the fan.
      FanField = value
    End Set
  End Property

  <OurCategory("LBL_Components")>
  <OurDisplayName("LBL_DXHeating")>
  Public Property HeatingCoil As compHeatCoil
    Get
      Return HeatingCoilField
    End Get
    Set(ByVal value As compHeatCoil)
      ' The components list keeps the old coil after this. Call InitComponents after replacing
      ' it.
      HeatingCoilField = value
    End Set
  End Property

  <OurCategory("LBL_Components")>
  <OurDisplayName("LBL_DXCooling")>
  Public Property CoolingCoil As compCoolCoil
    Get
      Return CoolingCoilField
    End Get
    Set(ByVal value As compCoolCoil)
      ' The components list keeps the old coil after this. Call InitComponents after replacing
      ' it.
      CoolingCoilField = value
    End Set
  End Property

  ''' <summary>
  ''' For VRF writing, reference the zone object here. This should be populated directly from terminal
  ''' selection comboboxes when creating a system.
  ''' </summary>
  <OurDisplayName("LBL_Zone")>
  <OurCategory("LBL_Components")>
  Public Overrides Property Zone As Zone
    Get
      Return ZoneField
    End Get
    Set(ByVal value As Zone)
      ZoneField = value
    End Set
  End Property

  <OurCategory("LBL_Components")>
  <System.ComponentModel.Browsable(True)>
  <OurDisplayName("LBL_FreshAirFlowRate")>
  Public Property FreshAirFlowRate As Double
    Get
      Return FreshAirFlowRateField
    End Get
    Set(ByVal value As Double)
      FreshAirFlowRateField = value
    End Set
  End Property

  ' Required for use in VRF terminal FA fan
  <Browsable(True)>
  <OurDisplayName("LBL_TerminalFlowRate")>
  <OurCategory("LBL_Components")>
  Public Property TerminalFlowRate As Double
    Get
      Return TerminalFlowRateField
    End Get
    Set(ByVal value As Double)
      TerminalFlowRateField = value
    End Set
  End Property

  ''' <summary>
  ''' Allow us to set all active components to a common schedule
  ''' </summary>
  Public Overrides Sub ApplyOccupancySchedule(ByVal sched As TPD.PlantSchedule)
    ' Set schedule on fan for possible FC systems
    If FAFanObject IsNot Nothing Then CObj(FAFanObject).SetSchedule(sched)
  End Sub

  ''' <summary>
  ''' Method to allow us to intialise ZoneField member
  ''' </summary>
  Public Sub SetZone(ByVal y As Zone)
    ' Serialise uses this as the callback when the zone is read back as an index into the
    ' project's zone list. That list must therefore already be loaded.
    ZoneField = y
  End Sub

  ''' <summary>
  ''' Method to write object to XML file
  ''' </summary>
  Public Overrides Sub Serialise(ByVal node As XmlWrapper)
    ' The same method handles both writing and reading, so the fields are handled in the same
    ' order in both directions.
    MyBase.Serialise(node)

    ' Serialise direct member objects
    node.Serialise(Of compCoolCoil)("CoolingCoil", CoolingCoilField)
    ' Components holds references to these fields, so after a read the list is rebuilt at the
    ' end of this method.
    node.Serialise(Of compHeatCoil)("HeatingCoil", HeatingCoilField)
    node.Serialise(Of compFan)("Fan", FanField)

    node.Serialise("FreshAirFlowRate", FreshAirFlowRateField)
    node.Serialise("TerminalFlowRate", TerminalFlowRateField)

    ' Serialise from index instead of by value
    node.SerialiseIndex(Of Zone)("Zone", tpdxGlobals.TheProject.Zones, ZoneField, AddressOf SetZone)

    ' Post serialisation - initialise components
    If node.Type = XmlWrapper.WRType.Read Then InitComponents()
  End Sub
End Class
