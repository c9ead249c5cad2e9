''' <summary>
''' Narrows the properties that a property grid shows for a circuit to a fixed whitelist, matched by
''' localized display name. It takes the descriptors from the base expandable converter and keeps,
''' in their original order, only those whose display name equals one of the listed resource
''' strings. The three pump labels are kept only when the launch client is not UKBRStudio. The
''' result is a new read-only descriptor collection.
''' </summary>
Public Class CircuitConverter
    Inherits System.ComponentModel.ExpandableObjectConverter

    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection
        Dim l As List(Of System.ComponentModel.PropertyDescriptor)

        ' Starts from the properties the expandable converter would show, filtered by the
        ' attributes the grid passes in.
        Dim c As System.ComponentModel.PropertyDescriptorCollection = MyBase.GetProperties(context, value, attributes)

        l = New List(Of System.ComponentModel.PropertyDescriptor)(c.Count)

        For Each prp As System.ComponentModel.PropertyDescriptor In c
            ' Matching is on the translated DisplayName, so each entry depends on a property's
            ' display name key and its resource text agreeing; any property whose label is not
            ' listed is dropped.
            Select Case prp.DisplayName
                Case rm.GetString("LBL_Name")
                    l.Add(prp)
                Case rm.GetString("LBL_Description")
                    l.Add(prp)
                Case rm.GetString("LBL_Type")
                    l.Add(prp)
                Case rm.GetString("LBL_AbsorptionChiller")
                    l.Add(prp)
                Case rm.GetString("LBL_BackupChiller")
                    l.Add(prp)
                Case rm.GetString("LBL_Boiler")
                    l.Add(prp)
                Case rm.GetString("LBL_AirSourceHeatPumpNoDash")
                    l.Add(prp)
                Case rm.GetString("LBL_WaterSourceHeatPumpNoDash")
                    l.Add(prp)
                Case rm.GetString("LBL_VerticalBorehole")
                    l.Add(prp)
                Case rm.GetString("LBL_CoolingTower")
                    l.Add(prp)
                Case rm.GetString("LBL_SlinkyCoil")
                    l.Add(prp)
                Case rm.GetString("LBL_DryCooler")
                    l.Add(prp)
                Case rm.GetString("LBL_Chiller")
                    l.Add(prp)
                Case rm.GetString("LBL_CHP")
                    l.Add(prp)
                Case rm.GetString("LBL_CoolingGroup")
                    l.Add(prp)
                Case rm.GetString("LBL_DHWGroup")
                    l.Add(prp)
                Case rm.GetString("LBL_HeatingGroup")
                    l.Add(prp)
                Case rm.GetString("LBL_RefrigerantGroup")
                    l.Add(prp)
                Case rm.GetString("LBL_Priority")
                    l.Add(prp)
                Case rm.GetString("LBL_Pump")
                    ' The three pump labels are hidden under UKBRStudio; every other listed label
                    ' is always kept.
                    If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                        l.Add(prp)
                    End If
                Case rm.GetString("LBL_BoilerPump")
                    If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                        l.Add(prp)
                    End If
                Case rm.GetString("LBL_CHPPump")
                    If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                        l.Add(prp)
                    End If
                Case rm.GetString("LBL_Tank")
                    l.Add(prp)
                Case rm.GetString("LBL_PrimaryTank")
                    l.Add(prp)
                Case rm.GetString("LBL_SecondaryTank")
                    l.Add(prp)
                Case rm.GetString("LBL_SHWPanel")
                    l.Add(prp)
            End Select
        Next

        ' True marks the collection read-only, so the grid cannot add or remove descriptors.
        Return New System.ComponentModel.PropertyDescriptorCollection(l.ToArray, True)

    End Function
End Class
