' Models a heating-only fancoil system that keeps one member per zone, each member holding its own
' fresh-air, extract and terminal fans, heating coil, heat exchanger and preheat coil. The Zones
' setter and AddZone keep Members in step with Zones, and Clone rebuilds its copy through the
' Zones setter before copying each member's components across. Export picks a layout by launch
' client: ExportUKBR writes a separate TPD system per member, while ExportOther builds one
' template system and wraps it in a group repeated once per member. Property transfer reads fan
' and exchanger settings from the first member and writes them back onto every member.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Public Class sysFancoilHeatingOnly
    Inherits HVACSystem
    ''' <summary>
    ''' Backing field for ECVAV; when true, both export paths add a third controller that modulates
    ''' the terminal fan from the zone's dry-bulb temperature.
    ''' </summary>
    Dim ECVAVField As Boolean = False
    ''' <summary>
    ''' Used only to look up the localised label returned by TypeStr.
    ''' </summary>
    Dim rm As Resources.ResourceManager = My.Resources.Resources.ResourceManager

    <OurCategory("LBL_System"), Browsable(False)> _
    Public Overrides ReadOnly Property Type() As tpdxEnums.SystemType
        Get
            Return tpdxEnums.SystemType.sysFancoilHeatingOnly
        End Get

    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property TypeStr() As String
        Get
            ' TypeStr also prefixes every exported TPD system name, so changing the resource
            ' string renames exported systems.
            Return rm.GetString("LBL_FancoilHeatingOnly")
        End Get
    End Property
    <OurCategory("LBL_System")> _
    Public Property ECVAV() As Boolean
        Get
            Return ECVAVField
        End Get
        Set(ByVal value As Boolean)
            ECVAVField = value
        End Set
    End Property

    <Browsable(False), OurCategory("LBL_System")> _
    Public Overrides Property Zones() As Collections.ObjectModel.Collection(Of Zone)
        Get
            ' The getter reads the base field directly, while the setter goes through the base
            ' property so base-class handling still runs.
            Return MyBase.ZonesField
        End Get
        Set(ByVal value As Collections.ObjectModel.Collection(Of Zone))
            ' The base collection is replaced first so that both loops below test against the new
            ' zone list rather than the old one.
            MyBase.Zones = value
            Dim varMem As sysFancoilHeatingOnlyMember
            'remove any members whoses zones have been removed
            For i As Integer = Members.Count - 1 To 0 Step -1
                varMem = Members(i)
                If Not (Zones.Contains(varMem.Zone)) Then
                    Members.Remove(varMem)
                End If
            Next
            Dim bolFound As Boolean
            Dim varZone As Zone
            ' Each zone is pointed back at this system; a zone with no member gets a new one with
            ' default components, unlike AddZone, which copies components from an existing member.
            For i As Integer = Zones.Count - 1 To 0 Step -1
                varZone = Zones(i)
                varZone.System = Me
                bolFound = False
                ' Matches by reference, so a different Zone object with the same GUID counts as a
                ' new zone.
                For a As Integer = 0 To Members.Count - 1
                    If Members(a).Zone Is varZone Then
                        bolFound = True
                        Exit For
                    End If
                Next
                If Not bolFound Then
                    Dim varMember As New sysFancoilHeatingOnlyMember(Me, False)
                    varMember.Zone = varZone

                    Members.Add(varMember)
                End If
            Next
        End Set
    End Property

    Public Overrides Sub AddZone(ByVal _zone As Zone)
        ' Adding a zone that is already present does nothing, so repeated calls are harmless.
        If Zones.Contains(_zone) Then
            Exit Sub
        End If
        Zones.Add(_zone)
        _zone.System = Me
        Dim bFound As Boolean = False
        For i As Integer = 0 To Members.Count - 1
            If Members(i).Zone Is _zone Then
                bFound = True
                Exit For
            End If
        Next
        If bFound = False Then
            ' When other members exist, the new member copies its components from the first member
            ' so a newly added zone matches the settings already chosen for the system.
            Dim newMem As New sysFancoilHeatingOnlyMember(Me, False)
            newMem.Zone = _zone
            If Members.Count > 0 Then
                Dim refMem As sysFancoilHeatingOnlyMember
                refMem = Members.First
                newMem.Description = newMem.Description
                ' Clone gets Nothing for design conditions and groups here, so the electrical and
                ' heating group links are restored below from the reference member, only where it
                ' has one.
                newMem.ExtractFan = refMem.ExtractFan.Clone(Me, Nothing, Nothing, Nothing)
                newMem.FreshAirFan = refMem.FreshAirFan.Clone(Me, Nothing, Nothing, Nothing)
                newMem.TerminalFan = refMem.TerminalFan.Clone(Me, Nothing, Nothing, Nothing)
                newMem.HeatingCoil = refMem.HeatingCoil.Clone(Me, Nothing, Nothing, Nothing)
                newMem.Exchanger = refMem.Exchanger.Clone(Me, Nothing, Nothing, Nothing)
                newMem.PreHeatCoil = refMem.PreHeatCoil.Clone(Me, Nothing, Nothing, Nothing)

                If refMem.ExtractFan.ElecGroup IsNot Nothing Then
                    ' The group object itself is shared with the reference member, not copied.
                    newMem.ExtractFan.ElecGroup = refMem.ExtractFan.ElecGroup
                End If
                If refMem.FreshAirFan.ElecGroup IsNot Nothing Then
                    newMem.FreshAirFan.ElecGroup = refMem.FreshAirFan.ElecGroup
                End If
                If refMem.TerminalFan.ElecGroup IsNot Nothing Then
                    newMem.TerminalFan.ElecGroup = refMem.TerminalFan.ElecGroup
                End If
                If refMem.HeatingCoil.HeatingGroup IsNot Nothing Then
                    newMem.HeatingCoil.HeatingGroup = refMem.HeatingCoil.HeatingGroup
                End If
                If refMem.PreHeatCoil.HeatingGroup IsNot Nothing Then
                    newMem.PreHeatCoil.HeatingGroup = refMem.PreHeatCoil.HeatingGroup
                End If
                ' InitComponents runs only after every component has been replaced, and the coil's
                ' parent and the zone's system are set afterwards.
                newMem.InitComponents()
                newMem.HeatingCoil.ParentObject = Me
                newMem.Zone.System = Me
            End If
            ' With no existing members, the new member is added with its default components.
            Members.Add(newMem)
        End If
    End Sub

    Public Overrides Sub Export(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            ExportUKBR(doc, plant)
        Else
            ExportOther(doc, plant)
        End If

    End Sub

    ''' <summary>
    ''' Writes one TPD system per member, named from TypeStr and the zone name, with the member's
    ''' multiplicity, and stores the new system's GUID on the member.
    ''' </summary>
    Public Sub ExportUKBR(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        Dim varCA As TPD.ControlArc
        Dim varCT, varCT2 As TPD.Controller

        Dim varDU As TPD.Duct
        Dim varDU_extra As TPD.Duct
        Dim varZoneDuct As TPD.Duct

        Dim varEX As TPD.Exchanger
        Dim varEN As TPD.Fan
        Dim varEN2 As TPD.Fan
        Dim varEN3 As TPD.Fan
        Dim varHC As TPD.HeatingCoil
        Dim varJN1 As TPD.Junction
        Dim varJN2 As TPD.Junction
        Dim varJN3 As TPD.Junction
        Dim varJN4 As TPD.Junction
        Dim varPH As TPD.HeatingCoil
        Dim varSA As TPD.SensorArc
        Dim varSA2 As TPD.SensorArc

        Dim objDT As TPD.PlantDayType
        Dim objSy As TPD.System
        Dim varSZ As TPD.SystemZone
        For Each varMem As sysFancoilHeatingOnlyMember In Members
            ' Extract flow is forced equal to fresh-air flow before export, so both fans are
            ' written with the same flow.
            varMem.ExtractFan.FlowRate = varMem.FreshAirFan.FlowRate
            objSy = CType(plant, TPD.IPlantRoom).AddSystem
            varMem.GUID = objSy.GUID
            objSy.Multiplicity = varMem.Multiplicity
            objSy.Name = TypeStr & " - " & varMem.Zone.Name

            ' Junction roles follow from the ducts below: JN1 is the fresh-air inlet, JN2 the
            ' exhaust outlet, JN3 where recirculated air joins the supply, and JN4 where the zone
            ' return splits.
            varJN1 = objSy.AddJunction
            varJN2 = objSy.AddJunction
            varJN3 = objSy.AddJunction
            varJN4 = objSy.AddJunction

            ' Passing True makes each component create itself inside objSy; the returned TPD
            ' objects are needed to wire ducts and controllers.
            varHC = varMem.HeatingCoil.Export(objSy, True)
            varEX = varMem.Exchanger.Export(objSy, True)
            varEN = varMem.FreshAirFan.Export(objSy, True)
            varEN2 = varMem.ExtractFan.Export(objSy, True)
            varEN3 = varMem.TerminalFan.Export(objSy, True)

            varSZ = varMem.Zone.Export(objSy, True)


            varCT = objSy.AddController
            varCT2 = objSy.AddController

            ' Fixed layout coordinates; the optional preheat coil at x=130 sits between JN1 at
            ' x=100 and the exchanger at x=160.
            varJN1.SetPosition(100, 110)
            varJN2.SetPosition(100, 190)
            varJN3.SetPosition(360, 100)
            varJN4.SetPosition(360, 200)
            varHC.SetPosition(480, 90)
            varEX.SetPosition(160, 100)
            varEN.SetPosition(240, 100)
            varEN2.SetPosition(240, 190)
            varEN3.SetPosition(520, 90)
            varSZ.SetPosition(630, 70)

            varCT.SetPosition(590, 130)
            varCT2.SetPosition(280, 60)

            'Set junction directions
            varEN2.SetDirection(TPD.tpdDirection.tpdDirectionCCW)
            ' JN2 and JN4 are on the return path, which runs right to left, so their direction is
            ' reversed to match the extract fan.
            varJN2.SetDirection(TPD.tpdDirection.tpdDirectionCCW)
            varJN4.SetDirection(TPD.tpdDirection.tpdDirectionCCW)


            ' When enabled, the preheat coil is inserted between the inlet and the exchanger;
            ' otherwise the inlet feeds the exchanger directly.
            If varMem.PreHeatCoil.Enabled Then
                'create a preheat coil
                varPH = varMem.PreHeatCoil.Export(objSy, True)
                varPH.SetPosition(130, 100)

                objSy.AddDuct(varJN1, 1, varPH, 1)
                objSy.AddDuct(varPH, 1, varEX, 1)
            Else
                objSy.AddDuct(varJN1, 1, varEX, 1)
            End If
            ' Supply path: exchanger port 1, fresh-air fan, mixing junction, heating coil,
            ' terminal fan, then the zone.
            objSy.AddDuct(varEX, 1, varEN, 1)
            objSy.AddDuct(varEN, 1, varJN3, 1)
            objSy.AddDuct(varJN3, 1, varHC, 1)

            ' Kept because the second controller senses the air leaving the heating coil in this
            ' duct.
            varDU = objSy.AddDuct(varHC, 1, varEN3, 1)

            varZoneDuct = objSy.AddDuct(varEN3, 1, varSZ, 1)

            ' Kept so two bend nodes can be added to route the return duct around the zone.
            varDU_extra = objSy.AddDuct(varSZ, 1, varJN4, 1)

            ' JN4 to JN3 is the recirculation branch; the rest of the return air goes through the
            ' extract fan to exchanger port 2 and out at JN2.
            objSy.AddDuct(varJN4, 1, varJN3, 1)
            objSy.AddDuct(varJN4, 1, varEN2, 1)
            objSy.AddDuct(varEN2, 1, varEX, 2)
            objSy.AddDuct(varEX, 2, varJN2, 1)


            varDU_extra.AddNode(730, 100)
            varDU_extra.AddNode(730, 210)

            ' The first controller drives the heating coil from zone dry-bulb temperature; linear
            ' with gradient -1, band 1 and output 0 to 1, so coil output falls as the zone warms.
            varCA = varCT.AddControlArc(varHC)
            Dim varCA2 As TPD.ControlArc = varCT2.AddControlArc(varEX)


            varSA = varCT.AddSensorArcToComponent(varSZ, 1)
            ' The second controller drives the exchanger as a dependent controller with setpoint
            ' 0, sensing the duct after the heating coil.
            varSA2 = varCT2.AddSensorArc(varDU)

            varCA.AddNode(490, 140)
            varCA2.AddNode(180, 70)
            varSA.AddNode(645, 140)
            varSA2.AddNode(510, 70)

            varCT.Band = 1
            varCT.ControlType = TPD.tpdControlType.tpdControlTypeLinear
            varCT.Gradient = -1
            varCT.Max = 1
            varCT.Min = 0
            varCT.SensorArc1 = varSA
            varCT.SensorType = TPD.tpdSensorType.tpdSensorTypeDbTemp
            varCT.SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetDBTemp

            varCT2.ControlType = TPD.tpdControlType.tpdControlTypeDependent
            varCT2.Setpoint = 0
            varCT2.SensorArc1 = varSA2


            ' Day types are fetched by index from 1 to the count; each controller is registered
            ' for every calendar day type, and an empty calendar leaves them with none.
            For i As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
                objDT = doc.EnergyCentre.GetCalendar.GetDayType(i)
                varCT.AddDayType(objDT)
                varCT2.AddDayType(objDT)
            Next

            ' The extra controller shares the zone sensor but keeps the terminal fan output
            ' between 0.6 and 1, so the fan flow is never turned down below that floor.
            If ECVAV Then
                Dim varCT3 As TPD.Controller
                varCT3 = objSy.AddController
                Dim varCA3 As TPD.ControlArc = varCT3.AddControlArc(varEN3)
                Dim varSA3 As TPD.SensorArc = varCT3.AddSensorArcToComponent(varSZ, 1)

                varCT3.Band = 1
                varCT3.ControlType = TPD.tpdControlType.tpdControlTypeLinear
                varCT3.Gradient = -1
                varCT3.Max = 1
                varCT3.Min = 0.6
                varCT3.SensorArc1 = varSA3
                varCT3.SensorType = TPD.tpdSensorType.tpdSensorTypeDbTemp
                varCT3.SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetFlowRate

                For i As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
                    objDT = doc.EnergyCentre.GetCalendar.GetDayType(i)
                    varCT3.AddDayType(objDT)
                Next
                varCT3.SetPosition(620, 150)
            End If


            ' Sizing flags are written only for clients other than UKBR Studio.
            If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                If varMem.TerminalFan.FanType = tpdxEnums.FanType.Sized Then
                    ' A sized terminal fan is sized at the knee of the curve, and the zone flow
                    ' sizing uses the fan's SizingDeltaT for both size values.
                    varEN3.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateTypeAtKneeOfCurve
                    varSZ.FlowRate.SizeValue1 = varMem.TerminalFan.SizingDeltaT
                    varSZ.FlowRate.SizeValue2 = varMem.TerminalFan.SizingDeltaT
                End If
                If varMem.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                    varEN.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateTypeFixedBHP
                    varEN2.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateTypeFixedBHP
                End If
            End If

        Next



    End Sub

    ''' <summary>
    ''' Builds a single TPD system for the whole object, using the first member as the template, and
    ''' names it from the system name; an empty Members collection makes the Members(0) read fail.
    ''' </summary>
    Public Sub ExportOther(ByVal doc As TPD.TPDDoc, ByVal plant As TPD.PlantRoom)
        Dim varCA As TPD.ControlArc
        Dim varCT, varCT2, varCT3 As TPD.Controller
        Dim varDU, varDU2, varDU3 As TPD.Duct
        Dim varEX As TPD.Exchanger
        Dim varEN, varEN2, varEN3 As TPD.Fan
        Dim varHC As TPD.HeatingCoil
        Dim varJN1, varJN2, varJN3, varJN4 As TPD.Junction
        Dim objSyMem As sysFancoilHeatingOnlyMember
        Dim aryComps() As TPD.SystemComponent
        Dim aryControllers() As TPD.Controller
        Dim lngComps As Short
        Dim varPH As TPD.HeatingCoil
        Dim varSA, varSA2 As TPD.SensorArc
        'first create a system
        Dim objSy As TPD.System = CType(plant, TPD.IPlantRoom).AddSystem
        Me.GUID = objSy.GUID

        objSy.Name = TypeStr & " - " & Me.Name

        varJN1 = objSy.AddJunction
        varJN2 = objSy.AddJunction
        varJN3 = objSy.AddJunction
        varJN4 = objSy.AddJunction

        objSyMem = Members(0)
        ' The heating coil and fans are added blank here; each member's settings are written later
        ' into its own copy inside the component group.
        varHC = objSy.AddHeatingCoil
        varEX = objSyMem.Exchanger.Export(objSy, True)
        varEN = objSy.AddFan
        varEN2 = objSy.AddFan
        varEN3 = objSy.AddFan
        Dim varSZ As TPD.SystemZone = objSy.AddSystemZone

        varCT = objSy.AddController
        varCT2 = objSy.AddController

        varJN1.SetPosition(100, 110)
        varJN2.SetPosition(100, 190)
        varJN3.SetPosition(360, 100)
        varJN4.SetPosition(360, 200)
        varHC.SetPosition(480, 90)
        varEX.SetPosition(160, 100)
        varEN.SetPosition(240, 100)
        varEN2.SetPosition(240, 190)
        varEN3.SetPosition(520, 90)
        varSZ.SetPosition(630, 70)

        varCT.SetPosition(590, 130)
        varCT2.SetPosition(280, 60)

        varEN2.SetDirection(TPD.tpdDirection.tpdDirectionCCW)
        varJN2.SetDirection(TPD.tpdDirection.tpdDirectionCCW)
        varJN4.SetDirection(TPD.tpdDirection.tpdDirectionCCW)


        'export preheat coil
        If objSyMem.PreHeatCoil.Enabled Then
            'create a preheat coil
            varPH = objSyMem.PreHeatCoil.Export(objSy, True)
            varPH.SetPosition(130, 100)

            objSy.AddDuct(varJN1, 1, varPH, 1)
            objSy.AddDuct(varPH, 1, varEX, 1)
        Else
            objSy.AddDuct(varJN1, 1, varEX, 1)
        End If

        objSy.AddDuct(varEX, 1, varEN, 1)
        objSy.AddDuct(varEN, 1, varJN3, 1)
        objSy.AddDuct(varJN3, 1, varHC, 1)

        varDU = objSy.AddDuct(varHC, 1, varEN3, 1)
        varDU2 = objSy.AddDuct(varEN3, 1, varSZ, 1)
        varDU3 = objSy.AddDuct(varSZ, 1, varJN4, 1)
        objSy.AddDuct(varJN4, 1, varJN3, 1)
        objSy.AddDuct(varJN4, 1, varEN2, 1)
        objSy.AddDuct(varEN2, 1, varEX, 2)
        objSy.AddDuct(varEX, 2, varJN2, 1)


        varDU3.AddNode(730, 100)
        varDU3.AddNode(730, 210)

        varCA = varCT.AddControlArc(varHC)
        Dim varCA2 As TPD.ControlArc = varCT2.AddControlArc(varEX)


        varSA = varCT.AddSensorArcToComponent(varSZ, 1)
        varSA2 = varCT2.AddSensorArc(varDU)

        varCA.AddNode(490, 140)
        varCA2.AddNode(180, 70)
        varSA.AddNode(645, 140)
        varSA2.AddNode(510, 70)

        varCT.Band = 1
        varCT.ControlType = TPD.tpdControlType.tpdControlTypeLinear
        varCT.Gradient = -1
        varCT.Max = 1
        varCT.Min = 0
        varCT.SensorArc1 = varSA
        varCT.SensorType = TPD.tpdSensorType.tpdSensorTypeDbTemp
        varCT.SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetDBTemp

        varCT2.ControlType = TPD.tpdControlType.tpdControlTypeDependent
        varCT2.Setpoint = 0
        varCT2.SensorArc1 = varSA2


        Dim objDT As TPD.PlantDayType

        For i As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
            objDT = doc.EnergyCentre.GetCalendar.GetDayType(i)
            varCT.AddDayType(objDT)
            varCT2.AddDayType(objDT)
        Next

        If ECVAV Then
            varCT3 = objSy.AddController
            Dim varCA3 As TPD.ControlArc = varCT3.AddControlArc(varEN3)
            Dim varSA3 As TPD.SensorArc = varCT3.AddSensorArcToComponent(varSZ, 1)

            varCT3.Band = 1
            varCT3.ControlType = TPD.tpdControlType.tpdControlTypeLinear
            varCT3.Gradient = -1
            varCT3.Max = 1
            varCT3.Min = 0.6
            varCT3.SensorArc1 = varSA3
            varCT3.SensorType = TPD.tpdSensorType.tpdSensorTypeDbTemp
            varCT3.SensorPresetType = TPD.tpdSensorPresetType.tpdSensorPresetFlowRate

            For i As Integer = 1 To doc.EnergyCentre.GetCalendar.GetDayTypeCount
                objDT = doc.EnergyCentre.GetCalendar.GetDayType(i)
                varCT3.AddDayType(objDT)
            Next
            varCT3.SetPosition(620, 150)
        Else
            varCT3 = Nothing
        End If


        ' Order matters: the export loop finds each member's components by offset into this array,
        ' so reordering entries breaks the GetComponent offsets below.
        ReDim aryComps(9)

        aryComps(0) = varJN1
        aryComps(1) = varJN2
        aryComps(2) = varJN3
        aryComps(3) = varJN4
        aryComps(4) = varHC
        aryComps(5) = varEX
        aryComps(6) = varEN
        aryComps(7) = varEN2
        aryComps(8) = varEN3
        aryComps(9) = varSZ

        ' lngComps is the number of components per group copy and is used as the stride between
        ' members.
        lngComps = 10
        If objSyMem.PreHeatCoil.Enabled = True Then
            ' Raises the upper bound from 9 to 10, making room for the preheat coil at index 10.
            ReDim Preserve aryComps(aryComps.Length)


            aryComps(10) = varPH
            lngComps = 11
        End If
        ' The controller array grows to three entries only when the ECVAV controller exists.
        ReDim aryControllers(1)

        aryControllers(0) = varCT
        aryControllers(1) = varCT2
        If ECVAV Then
            ReDim Preserve aryControllers(2)
            aryControllers(2) = varCT3
        End If


        Dim varGroup As TPD.ComponentGroup
        ' The group repeats the template once per member, so group copy k holds member k's
        ' components.
        varGroup = objSy.AddGroup(aryComps, aryControllers)
        varGroup.SetMultiplicity(Members.Count)

        For Each varMem As sysFancoilHeatingOnlyMember In Members
            'Export any components in group
            varMem.ExtractFan.FlowRate = varMem.FreshAirFan.FlowRate
            ' Offset 5 matches aryComps(4), the heating coil, so offsets run one past the array
            ' positions: 7 and 8 are the two fans, 9 the terminal fan and 10 the zone. With
            ' preheat on, lngComps is 11, so the second member's terminal fan is at 1*11+9 = 20.
            varMem.HeatingCoil.Export(varGroup.GetComponent(Members.IndexOf(varMem) * lngComps + 5), False)
            varEN2 = varMem.FreshAirFan.Export(varGroup.GetComponent(Members.IndexOf(varMem) * lngComps + 7), False)
            varEN = varMem.ExtractFan.Export(varGroup.GetComponent(Members.IndexOf(varMem) * lngComps + 8), False)
            varEN3 = varMem.TerminalFan.Export(varGroup.GetComponent(Members.IndexOf(varMem) * lngComps + 9), False)
            ' The returned zone is kept so its flow sizing values can be set when the terminal fan
            ' is sized.
            Dim varMemSZ As TPD.SystemZone = varMem.Zone.Export(varGroup.GetComponent(Members.IndexOf(varMem) * lngComps + 10), False)


            If varMem.TerminalFan.FanType = tpdxEnums.FanType.Sized Then
                varEN3.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateTypeAtKneeOfCurve
                varMemSZ.FlowRate.SizeValue1 = varMem.TerminalFan.SizingDeltaT
                varMemSZ.FlowRate.SizeValue2 = varMem.TerminalFan.SizingDeltaT
            End If
            If varMem.FreshAirFan.FanType = tpdxEnums.FanType.Sized Then
                varEN2.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateTypeFixedBHP
                varEN.DesignFlowType = TPD.tpdFlowRateType.tpdFlowRateTypeFixedBHP
            End If

            ' Set on every pass, so the system ends with the last member's multiplicity.
            objSy.Multiplicity = varMem.Multiplicity

        Next


    End Sub

    ''' <summary>
    ''' Builds a copy that maps zones by GUID through the zones dictionary, which raises an error if
    ''' a zone's GUID is missing from it.
    ''' </summary>
    Public Overrides Function Clone(ByVal zones As System.Collections.Generic.Dictionary(Of String, Zone), ByVal grps As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition)) As HVACSystem
        Dim varSystem As New sysFancoilHeatingOnly
        varSystem.Description = Me.Description
        varSystem.Multiplicity = Me.Multiplicity
        varSystem.Name = Me.Name
        varSystem.GUID = Me.GUID
        varSystem.ExcludeFromExport = Me.ExcludeFromExport
        varSystem.ECVAV = Me.ECVAV

        Dim newList As New Collections.ObjectModel.Collection(Of Zone)
        For Each varZone As Zone In Me.Zones
            newList.Add(zones(varZone.GUID))
        Next
        ' Assigning through the property runs the Zones setter, which creates one default member
        ' per zone; those defaults are then overwritten below.
        varSystem.Zones = newList
        'go through old components, and create them if necessary
        For Each varMem As sysFancoilHeatingOnlyMember In varSystem.Members
            ' The original member is looked up by the zone's GUID, relying on the cloned zone
            ' keeping the original's GUID.
            Dim oldMem As sysFancoilHeatingOnlyMember = CType(FindMemberByGUID(varMem.Zone.GUID), sysFancoilHeatingOnlyMember)
            varMem.Description = oldMem.Description
            ' Unlike AddZone, dcs and grps are passed so design conditions and groups are mapped
            ' onto their copies.
            varMem.ExtractFan = oldMem.ExtractFan.Clone(varSystem, Nothing, dcs, grps)
            varMem.FreshAirFan = oldMem.FreshAirFan.Clone(varSystem, Nothing, dcs, grps)
            varMem.TerminalFan = oldMem.TerminalFan.Clone(varSystem, Nothing, dcs, grps)
            varMem.HeatingCoil = oldMem.HeatingCoil.Clone(varSystem, Nothing, dcs, grps)
            varMem.Exchanger = oldMem.Exchanger.Clone(varSystem, Nothing, dcs, grps)
            varMem.PreHeatCoil = oldMem.PreHeatCoil.Clone(varSystem, Nothing, dcs, grps)

            varMem.InitComponents()
            varMem.HeatingCoil.ParentObject = varSystem
            varMem.Zone.System = varSystem
        Next
        If Me.RegsObject IsNot Nothing Then
            ' The regulations object is cloned only when one exists; otherwise the copy keeps its
            ' default.
            varSystem.RegsObject = Me.RegsObject.Clone
        End If
        Return varSystem
    End Function

    Public Overrides Sub UpdatePropertyTransferStore()
        Try
            ' Reads from the first member only; any exception, including an empty member list,
            ' falls back to the base behaviour.
            Dim varMem As sysFancoilHeatingOnlyMember = Members(0)
            PropertyTransferStore.SupplyFanSet = True
            PropertyTransferStore.SupplyFanSFP = varMem.FreshAirFan.SFP
            PropertyTransferStore.SupplyFanHeatGain = varMem.FreshAirFan.HeatGainFactor
            PropertyTransferStore.ExtractFanSet = True
            PropertyTransferStore.ExtractFanSFP = varMem.ExtractFan.SFP
            PropertyTransferStore.ExtractFanHeatGain = varMem.ExtractFan.HeatGainFactor
            PropertyTransferStore.ExchangerSet = True
            PropertyTransferStore.ExchangerSensEff = varMem.Exchanger.SensibleEfficiency
            PropertyTransferStore.ExchangerLateEff = varMem.Exchanger.LatentEfficiency
            PropertyTransferStore.TerminalFanSet = True
            ' Only the flow field that matches the terminal fan's flow type is stored; a sized fan
            ' stores none, and the type itself is recorded below.
            If varMem.TerminalFan.FanType = tpdxEnums.FanType.AirChangesPerHour Then
                PropertyTransferStore.TerminalFanFlowRateACH = varMem.TerminalFan.FlowRateACH
            ElseIf varMem.TerminalFan.FanType = tpdxEnums.FanType.LitrePerSecPerMetreSq Then
                PropertyTransferStore.TerminalFanFlowPerArea = varMem.TerminalFan.FlowRatePerMetreSq
            ElseIf varMem.TerminalFan.FanType <> tpdxEnums.FanType.Sized Then
                PropertyTransferStore.TerminalFanFlowRate = varMem.TerminalFan.FlowRate
            End If
            PropertyTransferStore.TerminalFanSFP = varMem.TerminalFan.SFP
            PropertyTransferStore.TerminalFanHeatGain = varMem.TerminalFan.HeatGainFactor
            PropertyTransferStore.TerminalFanFlowSizeType = varMem.TerminalFan.FanType
            ' The UKBR adjustment runs last, after every field has been filled.
            If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then PropertyTransferStore.AmendForUKBR()
        Catch
            MyBase.UpdatePropertyTransferStore()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the stored values onto every member; each component group is written only if its Set
    ''' flag is on.
    ''' </summary>
    Public Overrides Sub ApplyPropertyTransferStore()
        ' Loop through members and copy each across
        Dim varTS As PropertyTransferStore
        Dim varMem As sysFancoilHeatingOnlyMember
        Try
            varTS = PropertyTransferStore
            If varTS.SupplyFanSet Then
                For Each varMem In Members
                    varMem.FreshAirFan.SFP = varTS.SupplyFanSFP
                    varMem.FreshAirFan.HeatGainFactor = varTS.SupplyFanHeatGain
                Next
            End If
            If varTS.ExtractFanSet Then
                For Each varMem In Members
                    varMem.ExtractFan.SFP = varTS.ExtractFanSFP
                    varMem.ExtractFan.HeatGainFactor = varTS.ExtractFanHeatGain
                Next
            End If
            If varTS.ExchangerSet Then
                For Each varMem In Members
                    varMem.Exchanger.SensibleEfficiency = varTS.ExchangerSensEff
                    varMem.Exchanger.LatentEfficiency = varTS.ExchangerLateEff
                Next
            End If
            If varTS.TerminalFanSet Then
                For Each varMem In Members
                    varMem.TerminalFan.SFP = varTS.TerminalFanSFP
                    ' A zero flow value is treated as not set and skipped, so it never overwrites
                    ' an existing flow, while FanType is always replaced.
                    If varTS.TerminalFanFlowRateACH <> 0 Then
                        varMem.TerminalFan.FlowRateACH = varTS.TerminalFanFlowRateACH
                    End If
                    If varTS.TerminalFanFlowRate <> 0 Then
                        varMem.TerminalFan.FlowRate = varTS.TerminalFanFlowRate
                    End If
                    If varTS.TerminalFanFlowPerArea <> 0 Then
                        varMem.TerminalFan.FlowRatePerMetreSq = varTS.TerminalFanFlowPerArea
                    End If
                    varMem.TerminalFan.HeatGainFactor = varTS.TerminalFanHeatGain
                    varMem.TerminalFan.FanType = varTS.TerminalFanFlowSizeType
                Next
            End If


        Catch ex As Exception
            ' On failure the base method runs, but members already updated before the exception
            ' keep their new values.
            MyBase.ApplyPropertyTransferStore()
        End Try

    End Sub

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        ' Only ECVAV is stored here; on read, InitComponents is called after the base data has
        ' loaded.
        node.Serialise("ECVAV", ECVAVField)
        If node.Type = XmlWrapper.WRType.Read Then
            InitComponents()
        End If
    End Sub
End Class
