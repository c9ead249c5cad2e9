' Decides which child properties a property grid shows for an expanded HVAC system object.
' GetProperties first sets one visibility flag per fixed display name. It fills them in only when
' the launch client is UKBRStudio, using the object's exact runtime type, its zone heating type
' and its regulations demand-control type. It then walks the descriptors the base converter
' returns and keeps a descriptor only if a flag, a resource-label list or the common identity
' labels allow its display name. Any descriptor not named by these checks is dropped from the
' result.
Imports System.ComponentModel


''' <summary>
''' Filters child properties by type on top of the standard expandable converter; labels are read
''' from resources on each call, so they follow the current UI culture.
''' </summary>
Public Class SystemConverter
    Inherits ExpandableObjectConverter

    ''' <summary>
    ''' Resource manager used to look up the localized labels that display names and zone heating
    ''' types are compared with.
    ''' </summary>
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' value must not be Nothing, since its type is read at once. Under UKBRStudio it must also be
    ''' an HVACBase whose RegsObject is a BRUKL_System, or a DirectCast throws InvalidCastException.
    ''' Kept descriptors stay in the base order.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As System.Attribute) As PropertyDescriptorCollection

        Dim t As Type
        t = value.GetType

        ' Each flag gates one fixed English display name in the first filter block. They all start
        ' False, so for any other launch client none of those eleven properties is shown.
        Dim hvacType As Boolean = False
        Dim pumpConfig As Boolean = False
        Dim demandControl As Boolean = False
        Dim airFlowReg As Boolean = False
        Dim coolingType As Boolean = False
        Dim dhwType As Boolean = False
        Dim heatingType As Boolean = False
        Dim heatSourceType As Boolean = False
        Dim fanType As Boolean = False
        Dim shellCore As Boolean = False
        Dim regsOKRange As Boolean = False

        ' Only this client gets per-type visibility; for any other client every flag stays False.
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then

            'We always show the out-of-range flag now - the default value is set automatically by Xpert depending on the Systen type
            regsOKRange = True

            ' Select Case True runs the first Case whose test holds. The tests use Is on GetType,
            ' so only an exact type matches. A derived or unlisted type runs no Case and leaves
            ' every flag but regsOKRange False.
            Select Case True
                ' Among the type-driven flags, only HVAC Type and Shell or core? stay visible
                ' here.
                Case t Is GetType(sysOccupiedUnheatedMember)
                    'Pump Config does not apply to RIE systems. Treat the same as NVENT but without the heating stuff ...
                    'Pump Config (pumping options) now apply to System level, but not ventilation (only cooling)
                    'Removed Pump Config
                    hvacType = True
                    pumpConfig = False
                    demandControl = False
                    airFlowReg = False
                    coolingType = False
                    dhwType = False
                    heatingType = False
                    heatSourceType = False
                    fanType = False
                    shellCore = True
                ' Natural ventilation shows Demand Control and Air Flow Regulation but hides
                ' Cooling Type and Fan Type.
                Case t Is GetType(sysNatVentMember)
                    Dim nvm As sysNatVentMember = DirectCast(value, sysNatVentMember)
                    ' Radiator shows both heating flags, Direct Electric hides both, and any other
                    ' value leaves them at their False default. Only a string equal to the
                    ' localized label text matches.
                    Select Case nvm.ZoneHeating.Type
                        Case rm.GetString("LBL_Radiator")
                            heatingType = True      'Pump config is greyed out but displayed for Radiator...
                            heatSourceType = True   'Pump config is greyed out but displayed for Radiator...
                        Case rm.GetString("LBL_DirectElectric")
                            heatingType = False
                            heatSourceType = False
                    End Select
                    hvacType = True
                    pumpConfig = True
                    demandControl = True
                    airFlowReg = True
                    coolingType = False
                    dhwType = True
                    fanType = False
                    shellCore = True
                ' Differs from natural ventilation only in hiding Demand Control and Air Flow
                ' Regulation and showing Fan Type. The demand-control step below can still turn
                ' Air Flow Regulation back on.
                Case t Is GetType(sysExtractOnlyMember) 'Extract fan
                    Dim eom As sysExtractOnlyMember = DirectCast(value, sysExtractOnlyMember)
                    Select Case eom.ZoneHeating.Type
                        Case rm.GetString("LBL_Radiator")
                            heatingType = True      'Pump config is greyed out but displayed for Radiator...
                            heatSourceType = True   'Pump config is greyed out but displayed for Radiator...
                        Case rm.GetString("LBL_DirectElectric")
                            heatingType = False
                            heatSourceType = False
                    End Select
                    hvacType = True
                    pumpConfig = True
                    demandControl = False
                    airFlowReg = False
                    coolingType = False
                    dhwType = True
                    fanType = True
                    shellCore = True
                ' These three types show every type-driven property except Cooling Type.
                Case t Is GetType(sysMechVentMember), t Is GetType(sysMechVentRecircMember), t Is GetType(sysFancoilHeatingOnlyMember)
                    hvacType = True
                    pumpConfig = True
                    demandControl = True
                    airFlowReg = True
                    coolingType = False
                    dhwType = True
                    heatingType = True
                    heatSourceType = True
                    fanType = True
                    shellCore = True
                ' These types show all ten type-driven properties.
                Case t Is GetType(sysFancoilMember), t Is GetType(sysCAVReheatMember), t Is GetType(sysCAVRooftopMember), t Is GetType(sysCAVTerminalMember), t Is GetType(sysVAVMember), t Is GetType(sysFATVAVMember), _
                    t Is GetType(sysMixedModeMember), t Is GetType(sysChilledCeilingChilledBeamMember), t Is GetType(sysDisplacementVentMember)
                    hvacType = True
                    pumpConfig = True
                    'Show Automatically set after selecting a Zone Type
                    demandControl = True
                    airFlowReg = True
                    coolingType = True
                    dhwType = True
                    heatingType = True
                    heatSourceType = True
                    fanType = True
                    shellCore = True
                ' VRF types match the full set above except that Pump Config is hidden.
                Case t Is GetType(sysVRFMember), t Is GetType(sysVRFMechVentMember)
                    hvacType = True
                    pumpConfig = False
                    demandControl = True
                    airFlowReg = True
                    coolingType = True
                    dhwType = True
                    heatingType = True
                    heatSourceType = True
                    fanType = True
                    shellCore = True
            End Select

            ' Runs after the type switch whether or not a Case matched, so value must be an
            ' HVACBase here.
            Dim hv As HVACBase = DirectCast(value, HVACBase)
            Dim regsSystem As BRUKL_System = DirectCast(hv.RegsObject, BRUKL_System)

            ' Overrides the airFlowReg value chosen per type. Example: a sysExtractOnlyMember sets
            ' it False, but a ControlOccupancySensor demand type turns it True, while a
            ' sysNatVentMember with None turns it False. Any other demand type keeps the per-type
            ' value.
            Select Case regsSystem.DemandControlType.Type
                Case DemandControlType.EnhancedNaturalVentilation, DemandControlType.None
                    airFlowReg = False
                Case DemandControlType.ControlGasSensor, DemandControlType.ControlOccupancySensor
                    'If DCV is ticked and DVC type is GO or OC, you need Air Flow Regulation -  woohooo :)
                    airFlowReg = True
            End Select

        End If

        'Use this object to filter out unwanted ones !
        Dim col As PropertyDescriptorCollection = MyBase.GetProperties(context, value, attributes)
        ' Capacity is the base count, the most that can be kept.
        Dim newCol As New List(Of PropertyDescriptor)(col.Count)

        ' Each descriptor is tested against three separate Select blocks in turn. Each block whose
        ' names it matches adds it, and a descriptor matching none is dropped.
        For Each pd As PropertyDescriptor In col

            ' Fixed English names gated by the flags. Example: under UKBRStudio, a
            ' sysExtractOnlyMember with Radiator zone heating and demand type None keeps HVAC
            ' Type, Pump Config, DHW Type, Heating Type, Heat Source Type, Fan Type, Shell or
            ' core? and Monitoring. It drops Demand Control, Air Flow Regulation and Cooling Type.
            Select Case pd.DisplayName

                Case "HVAC Type"
                    If hvacType = True Then
                        newCol.Add(pd)
                    End If

                Case "Pump Config"
                    If pumpConfig = True Then
                        newCol.Add(pd)
                    End If

                Case "Demand Control"
                    If demandControl = True Then
                        newCol.Add(pd)
                    End If

                Case "Air Flow Regulation"
                    If airFlowReg = True Then
                        newCol.Add(pd)
                    End If

                Case "Cooling Type"
                    If coolingType = True Then
                        newCol.Add(pd)
                    End If

                Case "DHW Type"
                    If dhwType = True Then
                        newCol.Add(pd)
                    End If

                Case "Heating Type"
                    If heatingType = True Then
                        newCol.Add(pd)
                    End If

                Case "Heat Source Type"
                    If heatSourceType = True Then
                        newCol.Add(pd)
                    End If

                Case "Fan Type"
                    If fanType = True Then
                        newCol.Add(pd)
                    End If

                Case "Shell or core?"
                    If shellCore = True Then
                        newCol.Add(pd)
                    End If

                Case "Monitoring for out-of-range values"
                    If regsOKRange = True Then
                        newCol.Add(pd)
                    End If

            End Select

            ' Component and sub-object entries, matched against localized labels; most are kept
            ' for every type and client.
            Select Case pd.DisplayName
                Case rm.GetString("LBL_CoolingCoil")
                    newCol.Add(pd)
                Case rm.GetString("LBL_Exchanger")
                    newCol.Add(pd)
                Case rm.GetString("LBL_ExtractFan")
                    newCol.Add(pd)
                Case rm.GetString("LBL_FreshAirFan")
                    newCol.Add(pd)
                Case rm.GetString("LBL_HeatingCoil")
                    newCol.Add(pd)
                Case rm.GetString("LBL_MixingBox")
                    newCol.Add(pd)
                Case rm.GetString("LBL_TerminalCoolingCoil")
                    newCol.Add(pd)
                Case rm.GetString("LBL_TerminalHeatingCoil")
                    newCol.Add(pd)
                Case rm.GetString("LBL_TerminalFan")
                    newCol.Add(pd)
                Case rm.GetString("LBL_Zone")
                    newCol.Add(pd)
                ' Continue For also skips the third block for this descriptor, so the pre-heat
                ' coil never appears under UKBRStudio.
                Case rm.GetString("LBL_PreHeatCoil")
                    If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                        Continue For
                    Else
                        newCol.Add(pd)
                    End If
                Case rm.GetString("LBL_HeatRecovery")
                    newCol.Add(pd)
                Case rm.GetString("LBL_Cooling")
                    newCol.Add(pd)
                Case rm.GetString("LBL_Heating")
                    newCol.Add(pd)
                Case rm.GetString("LBL_DXCooling")
                    newCol.Add(pd)
                Case rm.GetString("LBL_DXHeating")
                    newCol.Add(pd)
                Case rm.GetString("LBL_DXTerminalFan")
                    ' Same rule as the pre-heat coil: hidden under UKBRStudio, shown for other
                    ' clients.
                    If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                        Continue For
                    Else
                        newCol.Add(pd)
                    End If
                Case rm.GetString("LBL_FreshAir")
                    newCol.Add(pd)
                Case rm.GetString("LBL_Extract")
                    newCol.Add(pd)
                Case rm.GetString("LBL_ZoneHeating")
                    newCol.Add(pd)
                Case rm.GetString("LBL_ChilledBeam")
                    newCol.Add(pd)
                Case rm.GetString("LBL_DXCoolingCoil")
                    newCol.Add(pd)
                Case rm.GetString("LBL_DXHeatingCoil")
                    newCol.Add(pd)
                Case rm.GetString("LBL_Furnace")
                    newCol.Add(pd)
                Case rm.GetString("LBL_SupplyFan")
                    newCol.Add(pd)
                ' Matching here adds nothing, so these three are hidden unless the third block
                ' names them.
                Case rm.GetString("LBL_Damper"), rm.GetString("LBL_TerminalFlowRate"), rm.GetString("LBL_FreshAirFlowRate")
                    'Do nothing...
                Case "Part L: Extract Fan Type"
                    ' The Part L entries work the other way round from the pre-heat case: they are
                    ' shown only under UKBRStudio and skipped for other clients.
                    If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                        Continue For
                    Else
                        newCol.Add(pd)
                    End If
                Case "Part L: Fresh Air is Heated"
                    If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                        Continue For
                    Else
                        newCol.Add(pd)
                    End If
                Case "Part L: Extract Fan is Remote"
                    If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                        Continue For
                    Else
                        newCol.Add(pd)
                    End If

            End Select

            ' Identity labels kept for every type and client.
            Select Case pd.DisplayName
                Case rm.GetString("LBL_Description")
                    newCol.Add(pd)
                Case rm.GetString("LBL_Multiplicity")
                    newCol.Add(pd)
                Case rm.GetString("LBL_Name")
                    newCol.Add(pd)
                Case rm.GetString("LBL_ECVAV")
                    newCol.Add(pd)
            End Select
        Next

        ' The True argument makes the returned collection read-only, so callers cannot add or
        ' remove descriptors from it.
        Dim pdc As PropertyDescriptorCollection = New PropertyDescriptorCollection(newCol.ToArray(), True)
        Return pdc
    End Function
End Class
