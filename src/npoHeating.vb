' Extends the one-boiler heating circuit with a SystemType code. Export uses that code to adjust
' the boiler, heating group and pump before wiring them into a TPD plant room as one loop with a
' single pump controller. Clone and Serialise defer to the base class and add SystemType on top.
Imports TPD
Imports TBD
Imports TasConv
Imports System.Resources

Public Class npoHeating
    Inherits hcircOneBoiler

    ''' <summary>
    ''' The default of -1 matches no case in Export, so the exported defaults stay.
    ''' </summary>
    Private SystemTypeField As Integer = -1
    Private rm As ResourceManager = My.Resources.ResourceManager

    Sub New()
        MyBase.New()
    End Sub

    Sub New(ByVal heatgrp As HeatGroup, ByVal type As Integer)
        ' The base constructor receives the heating group.
        MyBase.New(heatgrp)
        SystemTypeField = type
    End Sub

    Public Property SystemType() As Integer
        Get
            Return SystemTypeField
        End Get
        Set(ByVal value As Integer)
            SystemTypeField = value
        End Set
    End Property

    Public Overrides Sub Export(ByVal plnt As TPD.PlantRoom, ByVal offset As Point)
        HeatGroup.Name = String.Format(rm.GetString("FMT_NameHeatingCollection"), Me.Name)
        Pump.Name = String.Format(rm.GetString("FMT_NamePump"), Me.Name)
        Boiler.Name = String.Format(rm.GetString("FMT_NameBoiler"), Me.Name)

        ' Only the pump and boiler are exported here; the group's existing TPDObject must already
        ' be a TPD.HeatingGroup.
        Dim grp1 As TPD.HeatingGroup = CType(HeatGroup.TPDObject, TPD.HeatingGroup)
        Dim hpump1 As TPD.Pump = CType(Pump.Export(plnt, True), TPD.Pump)
        Dim hblr1 As TPD.MultiBoiler = CType(Boiler.Export(plnt, True), TPD.MultiBoiler)

        ' Only codes 1, 5 and 7 change settings; 2, 3, 4, 8 and unmatched values keep the
        ' defaults.
        Select Case SystemType
            Case 1, 5, 7 'from M6.66, seemed like major differences between 1,2,3,4, nov2011
                'setpoint varying, larger deltaT
                CType(hblr1.Setpoint, TPD.IProfileData).Value = Temperature_CfromF(180.0)
                hblr1.DesignDeltaT = DeltaT_CfromF(50.0)
                CType(hblr1.Duty, TPD.ISizedVariable).SizeFraction = 1.25
                'VAV mods
                Dim varSP As TPD.ProfileDataModifierTable = CType(hblr1.Setpoint, TPD.IProfileData).AddModifierTable() 'add setpoint varying modifier
                varSP.Multiplier = TPD.tpdProfileDataModifierMultiplier.PDMMUL_BY_ARRAY_VALUE
                varSP.Clear()
                varSP.SetVariable(1, TPD.tpdProfileDataVariableType.PDVAR_AMBIENT_DRY_BULB)
                varSP.AddPoint(Temperature_CfromF(20.0), Temperature_CfromF(180.0))
                varSP.AddPoint(Temperature_CfromF(50.0), Temperature_CfromF(150.0))
                grp1.DesignDeltaT = DeltaT_CfromF(50.0)
                grp1.MinimumReturnTemp = 0.0
                hblr1.DesignPressureDrop = 100.0
                grp1.DesignPressureDrop = 201.1
                hpump1.Pressure = 500.0
            Case 2, 3
                'component and system design not needed  
            Case 4, 8
                'missing condensing boiler - 104
                '0 to 10 MBH
                '10 to 300 MBH
                '300 to 2500 MBH - 80
        End Select

        ' Lays the components in a row: boiler at the offset, pump +100, group +200, with the
        ' controller at +180, +110.
        hblr1.SetPosition(offset.X, offset.Y)
        hpump1.SetPosition(offset.X + 100, offset.Y)
        grp1.SetPosition(offset.X + 200, offset.Y)

        ' Forms one loop through port 1: boiler to pump to group and back to the boiler.
        plnt.AddPipe(CType(hblr1, TPD.PlantComponent), 1, CType(hpump1, TPD.PlantComponent), 1)
        plnt.AddPipe(CType(hpump1, TPD.PlantComponent), 1, CType(grp1, TPD.PlantComponent), 1)
        plnt.AddPipe(CType(grp1, TPD.PlantComponent), 1, CType(hblr1, TPD.PlantComponent), 1)

        ' The controller drives the pump from a sensor on group port 1, with the same band, range
        ' and setpoint as the cooling circuit's controller.
        Dim hctrl As TPD.PlantController = plnt.AddController()
        Dim hc1_1 As TPD.PlantControlArc = hctrl.AddControlArc(CType(hpump1, TPD.PlantComponent))
        Dim hsns1 As TPD.PlantSensorArc = hctrl.AddSensorArcToComponent(CType(grp1, TPD.PlantComponent), 1)
        hctrl.SetPosition(offset.X + 180, offset.Y + 110)
        hctrl.Band = 0.1
        hctrl.ControlType = TPD.tpdControlType.CTYPE_STATIC
        hctrl.Gradient = 1.0#
        hctrl.Max = 1.0#
        hctrl.Min = 0.0#
        hctrl.SensorArc1 = hsns1
        hctrl.SensorType = TPD.tpdSensorType.SENSOR_CONTROL
        hctrl.Setpoint = 0.2
        For i As Integer = 1 To plnt.GetEnergyCentre().GetCalendar().GetDayTypeCount()
            Dim dt As TPD.PlantDayType = plnt.GetEnergyCentre().GetCalendar().GetDayType(i)
            hctrl.AddDayType(dt)
        Next
        Return
    End Sub

    Public Overrides Function Clone(ByVal srcs As Dictionary(Of FuelSource, FuelSource), ByVal renews As Dictionary(Of Renewable, Renewable), ByVal grps As Dictionary(Of BaseGroup, BaseGroup)) As BaseCircuit
        ' The CType requires the base Clone to return an npoHeating; only SystemType is copied on
        ' top.
        Dim tmp As npoHeating = CType(MyBase.Clone(srcs, renews, grps), npoHeating)
        tmp.SystemType = SystemType
        Return tmp
    End Function

    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        MyBase.Serialise(node)
        ' SystemType is handled after the base fields, in both reading and writing.
        node.Serialise("SystemType", SystemTypeField)
        Return
    End Sub

End Class
