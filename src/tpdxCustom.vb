' Supplies helpers for editing properties in a property grid. EmptyEditor declares that there is
' no edit UI. Each GridComboBox subclass builds a fixed list of localized strings from the
' project's resource manager. RetrieveDataList fills the list and assigns it to DataList, and
' GetDataObjectSelected returns the list box's selected item as the chosen value. SizedCombo and
' PanelTrackingValueCombo change their lists according to LaunchClient. ListAttribute is an
' abstract attribute base limited to properties and fields.
Imports System.Resources
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Runtime.InteropServices

''' <summary>
''' Returning None tells the property grid to show no dropdown or ellipsis button for properties
''' bound to this editor.
''' </summary>
<ComVisible(False)> _
Public Class EmptyEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.None
    End Function

End Class
''' <summary>
''' Combo whose entries depend on which client launched the application.
''' </summary>
<ComVisible(False)> _
Public Class SizedCombo
    Inherits GridComboBox

    ''' <summary>
    ''' Captured once in the constructor. GetString returns Nothing for a key the resources do not
    ''' contain.
    ''' </summary>
    Private rm As ResourceManager
    
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub

    ''' <summary>
    ''' Returns the selected item itself, so the chosen value is the localized text and not an
    ''' index.
    ''' </summary>
    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)

        ' Systems and NPOStudio get both entries, UKBRStudio gets only the sized entry, and any
        ' other client value leaves the list empty.
        Select Case LaunchClient
            Case LaunchClientType.Systems, LaunchClientType.NPOStudio
                tmpList.Add(rm.GetString("LBL_Sized"))
                tmpList.Add(rm.GetString("LBL_Value"))
            Case LaunchClientType.UKBRStudio
                tmpList.Add(rm.GetString("LBL_Sized"))
        End Select

        Me.DataList = tmpList

    End Sub
End Class

''' <summary>
''' Offers two size types, minimum fresh air and delta T, in that order.
''' </summary>
<ComVisible(False)> _
Public Class TerminalFanSizeTypeCombo
    Inherits GridComboBox

    Private rm As ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub

    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)
        tmpList.Add(rm.GetString("LBL_MinimumFreshAir"))
        tmpList.Add(rm.GetString("LBL_DeltaT"))
        Me.DataList = tmpList
    End Sub
End Class

''' <summary>
''' Lists the ground water temperature option followed by an explicit value.
''' </summary>
<ComVisible(False)> _
Public Class OutdoorAirtempCombo
    Inherits GridComboBox

    Private rm As ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub

    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)
        tmpList.Add(rm.GetString("LBL_AsGroundWaterTemperature"))
        tmpList.Add(rm.GetString("LBL_Value"))
        Me.DataList = tmpList
    End Sub
End Class

''' <summary>
''' Offers three flow methods in a fixed order.
''' </summary>
<ComVisible(False)> _
Public Class CoolingTowerFlowMethodCombo
    Inherits GridComboBox

    Private rm As ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub


    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)
        tmpList.Add(rm.GetString("LBL_DesignFlowRate"))
        tmpList.Add(rm.GetString("LBL_AllLoadAllAttached"))
        tmpList.Add(rm.GetString("LBL_AllLoadLocal"))
        Me.DataList = tmpList
    End Sub
End Class

''' <summary>
''' Offers bypass or on for the off flow method.
''' </summary>
<ComVisible(False)> _
Public Class CoolingTowerOffFlowMethodCombo
    Inherits GridComboBox

    Private rm As ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub


    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)
        tmpList.Add(rm.GetString("LBL_Bypass"))
        tmpList.Add(rm.GetString("LBL_On"))
        Me.DataList = tmpList
    End Sub
End Class

''' <summary>
''' Offers three wet bulb options, the last being an explicit value.
''' </summary>
<ComVisible(False)> _
Public Class CoolingTowerExternalWetBulbCombo
    Inherits GridComboBox

    Private rm As ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub


    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)
        tmpList.Add(rm.GetString("LBL_PeakExternal"))
        tmpList.Add(rm.GetString("LBL_MaxOperating"))
        tmpList.Add(rm.GetString("LBL_Value"))
        Me.DataList = tmpList
    End Sub
End Class

''' <summary>
''' Lists four ratio options, the last being an explicit value.
''' </summary>
<ComVisible(False)> _
Public Class HeatPumpRatioCombo
    Inherits GridComboBox

    Private rm As ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub

    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)
        tmpList.Add(rm.GetString("LBL_CoolingOnly"))
        tmpList.Add(rm.GetString("LBL_HeatingOnly"))
        tmpList.Add(rm.GetString("LBL_NotUsed"))
        tmpList.Add(rm.GetString("LBL_Value"))
        Me.DataList = tmpList
    End Sub
End Class

''' <summary>
''' Offers radiator or direct electric heating.
''' </summary>
<ComVisible(False)> _
Public Class ZoneHeatingTypeCombo
    Inherits GridComboBox

    Private rm As ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub

    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)
        tmpList.Add(rm.GetString("LBL_Radiator"))
        tmpList.Add(rm.GetString("LBL_DirectElectric"))
        Me.DataList = tmpList
    End Sub
End Class

''' <summary>
''' Offers three beam types, from passive to active with heating.
''' </summary>
<ComVisible(False)> _
Public Class ChilledBeamTypeCombo
    Inherits GridComboBox

    Private rm As ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub

    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)
        tmpList.Add(rm.GetString("LBL_Passive"))
        tmpList.Add(rm.GetString("LBL_Active"))
        tmpList.Add(rm.GetString("LBL_ActiveWithHeating"))
        Me.DataList = tmpList
    End Sub
End Class

''' <summary>
''' Offers not used or an explicit value.
''' </summary>
<ComVisible(False)> _
Public Class ValueNotUsedCombo
    Inherits GridComboBox

    Private rm As ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub

    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)
        tmpList.Add(rm.GetString("LBL_NotUsed"))
        tmpList.Add(rm.GetString("LBL_Value"))
        Me.DataList = tmpList
    End Sub
End Class

''' <summary>
''' Lists the pump design flow option followed by an explicit value.
''' </summary>
<ComVisible(False)> _
Public Class ValuePumpDFRCombo
    Inherits GridComboBox

    Private rm As ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub
    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)
        tmpList.Add(rm.GetString("LBL_AsPumpDesignFlowRate"))
        tmpList.Add(rm.GetString("LBL_Value"))
        Me.DataList = tmpList
    End Sub

End Class

''' <summary>
''' Offers zone surface data or values entered by hand.
''' </summary>
<ComVisible(False)> _
Public Class PanelCalcTypeCombo
    Inherits GridComboBox

    Private rm As ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub

    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)
        tmpList.Add(rm.GetString("LBL_UseZoneSurface"))
        tmpList.Add(rm.GetString("LBL_SpecifyValues"))

        Me.DataList = tmpList
    End Sub
End Class

''' <summary>
''' Combo whose first entry depends on the launching client.
''' </summary>
<ComVisible(False)> _
Public Class PanelTrackingValueCombo
    Inherits GridComboBox

    Private rm As ResourceManager
    Public Sub New()
        rm = My.Resources.ResourceManager
    End Sub

    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)
        Dim tmpList As New Collections.Generic.List(Of String)
        ' Every client except UKBRStudio gets sun tracking first, and UKBRStudio gets only the
        ' value entry.
        If (LaunchClient <> LaunchClientType.UKBRStudio) Then
            tmpList.Add(rm.GetString("LBL_SunTracking"))
        End If

        tmpList.Add(rm.GetString("LBL_Value"))

        Me.DataList = tmpList
    End Sub
End Class

''' <summary>
''' Declared MustInherit, so only derived attributes can be applied. AttributeUsage limits them to
''' properties and fields, and the class declares no members.
''' </summary>
<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field), ComVisible(False)> _
Public MustInherit Class ListAttribute
    Inherits Attribute
End Class
