' Preheat coil: a heating coil that starts with a target temperature of 5 and an enable flag the
' UKBRStudio client always sees as off. Clone maps design conditions and groups onto the copied
' system's objects through the supplied dictionaries. Export writes the coil either as a TPD
' heating coil or as a DX coil with only a heating side. Both exports set the duty as sized when
' Duty shows the localised Sized label, and as a fixed value otherwise.
Imports TPDx.tpdxGlobals
Imports TPDx.tpdxEnums
Imports System.Resources

Public Class compPreHeat
    Inherits compHeatCoil
    Dim rm As ResourceManager = My.Resources.ResourceManager
#Region "Members "

    ' Inputs
    Private EnabledField As Boolean = False
#End Region

#Region "Properties"
    Public Sub New()
        MyBase.New()
        Me.Name = rm.GetString("LBL_PreHeatCoil")
        ' This is set after the base constructor so it replaces the duty the base class would
        ' otherwise have set.
        DutyField = -1
        Me.TargetTemp = 5
    End Sub

    ''' <summary>
    ''' Gets or sets whether this object's target temperature is defined.
    ''' </summary>
    Public Overrides Property HasTargetTemp() As Boolean
        Get
            ' The target temperature is always defined; assignments are ignored, so Clone's copy
            ' of this value has no effect.
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the component is enabled.
    ''' </summary>
    <OurDisplayName("LBL_Enabled")> _
    Public Property Enabled() As Boolean
        Get
            ' Under the UKBRStudio launch client the coil reports disabled whatever is stored; the
            ' stored flag is kept and serialised.
            If tpdxGlobals.LaunchClient = LaunchClientType.UKBRStudio Then
                Return False
            Else
                Return EnabledField
            End If
        End Get
        Set(ByVal value As Boolean)
            ' The grid is refreshed only on a real change, so setting the same value again does
            ' not trigger a redraw.
            If EnabledField <> value Then
                EnabledField = value

                If Not ActiveGrid Is Nothing Then
                    ActiveGrid.Refresh()
                End If
            End If
        End Set
    End Property

#End Region

#Region " Methods "

    Public Overrides Function Clone(ByVal sys As HVACBase, ByVal srcs As System.Collections.Generic.Dictionary(Of FuelSource, FuelSource), ByVal dcs As System.Collections.Generic.Dictionary(Of DesignCondition, DesignCondition), ByVal circs As System.Collections.Generic.Dictionary(Of BaseGroup, BaseGroup)) As compBase
        Dim comp As New compPreHeat
        ' This goes through the masked getter, so a clone made under UKBRStudio stores False.
        comp.Enabled = Me.Enabled
        comp.GroupType = Me.GroupType
        comp.DutyField = DutyField
        comp.GUID = Me.GUID
        comp.Name = Name
        comp.HasSetpoint = Me.HasSetpoint
        comp.HasTargetTemp = Me.HasTargetTemp
        comp.DeltaT = Me.DeltaT
        comp.SizeFraction = Me.SizeFraction
        comp.ParentObject = sys
        comp.TargetTemp = Me.TargetTemp
        ' Each linked object is swapped for its counterpart in the new system; a link missing from
        ' its dictionary makes the indexer throw KeyNotFoundException.
        If Not Me.DesignCondition Is Nothing And Not dcs Is Nothing Then
            comp.DesignCondition = dcs(Me.DesignCondition)
        End If
        If Not Me.HeatingGroup Is Nothing And Not circs Is Nothing Then
            comp.HeatingGroup = circs(Me.HeatingGroup)
        End If
        If Not RefrigerantGroup Is Nothing And Not circs Is Nothing Then comp.RefrigerantGroup = CType(circs(RefrigerantGroup), RefGroup)
        If Not FuelGroup Is Nothing And Not circs Is Nothing Then comp.FuelGroup = CType(circs(FuelGroup), FuelGroup)
        If Not ElecGroup Is Nothing And Not circs Is Nothing Then comp.ElecGroup = CType(circs(ElecGroup), ElecGroup)
        ' Return the clone
        Return comp
    End Function

    Public Overrides Function Export(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim idf As TPD.HeatingCoil

        ' If bAdd is True, obj must be a TPD System and a new heating coil is added to it;
        ' otherwise obj must be an existing heating coil.
        If bAdd = True Then
            Dim sys As TPD.System = obj
            idf = sys.AddHeatingCoil()
        Else
            idf = obj
        End If
        idf.Setpoint.Value = Me.TargetTemp
        ' Links use each group's TPDObject, which components here set during their own Export.
        If ((Not Me.ElecGroup Is Nothing)) Then
            idf.SetElectricalGroup1(Me.ElecGroup.TPDObject)
        End If
        If ((Not Me.FuelGroup Is Nothing)) Then
            idf.SetFuelGroup(Me.FuelGroup.TPDObject)
        End If
        If Not Me.HeatingGroup Is Nothing Then
            idf.SetHeatingGroup(Me.HeatingGroup.TPDObject)
        End If
        ' Duty is compared as display text, so the sized path is taken only when it equals the
        ' localised Sized label exactly.
        If Me.Duty = rm.GetString("LBL_Sized") Then
            idf.Duty.Type = TPD.tpdSizedVariable.tpdvSized
            ' Only ASHRAE projects get a size fraction of 1.25; for others it is left as the
            ' exported object has it.
            If ParentObject.IsAshrae Then
                idf.Duty.SizeFraction = 1.25
            End If
            If Not Me.DesignCondition Is Nothing Then
                idf.Duty.AddDesignCondition(Me.DesignCondition.TPDObject)
            End If
        Else

            ' Any other duty is exported as a fixed value taken straight from DutyField.
            idf.Duty.Type = TPD.tpdSizedVariable.tpdvValue
            idf.Duty.Value = DutyField
        End If
        Me.GUID = idf.GUID
        Me.TPDObject = idf
        Return idf

    End Function

    ''' <summary>
    ''' Exports the coil onto a DX coil, with the same sized or fixed duty rules applied to the
    ''' heating side only.
    ''' </summary>
    Public Overrides Function ExportDXHeatingCoil(ByVal obj As Object, ByVal bAdd As Boolean) As Object
        Dim idf As TPD.DXCoil
        If bAdd = True Then
            Dim sys As TPD.System = obj
            idf = sys.AddDXCoil
        Else
            idf = obj
        End If
        idf.HeatingSetpoint.Value = Me.TargetTemp
        If Not Me.RefrigerantGroup Is Nothing Then
            idf.SetRefrigerantGroup(Me.RefrigerantGroup.TPDObject)
        End If
        If Me.Duty = rm.GetString("LBL_Sized") Then
            idf.HeatingDuty.Type = TPD.tpdSizedVariable.tpdvSized
            If ParentObject.IsAshrae Then
                idf.HeatingDuty.SizeFraction = 1.25
            End If
            If Not Me.DesignCondition Is Nothing Then
                idf.HeatingDuty.AddDesignCondition(Me.DesignCondition.TPDObject)
            End If

        Else
            idf.HeatingDuty.Type = TPD.tpdSizedVariable.tpdvValue
            idf.HeatingDuty.Value = DutyField
        End If
        ' The cooling side is fixed to zero duty and a set setpoint, so the DX coil only heats.
        idf.CoolingDuty.Type = TPD.tpdSizedVariable.tpdvValue
        idf.CoolingDuty.Value = 0
        idf.CoolingSetpoint.Value = 150

        Me.GUID = idf.GUID
        Me.TPDObject = idf
        Return idf
    End Function

#End Region
    Public Overrides Sub Serialise(ByVal node As XmlWrapper)
        ' Only the stored Enabled flag is added to the base data, not the client-masked value.
        MyBase.Serialise(node)
        node.Serialise("Enabled", Me.EnabledField)
    End Sub

End Class
