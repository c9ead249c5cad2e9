' A form for editing a list of boiler profiles that share one parent. The user can add, remove,
' copy, reorder and resize the profiles, set each one's fuel source and heat-pump flag, and edit
' the selected profile's part-load efficiency points. Every edit goes through the tree node
' classes, which write straight into the profile objects and then call SelectBoiler and
' InitCombination, so the selected-profile chart and the combined efficiency and carbon charts are
' rebuilt. InitCombination steps demand from 1 to 100 percent under the parent's control strategy
' and feeds the results to two local reports. Closing the form validates capacities and points,
' offers to normalise capacities to 100, and pads each profile with end points at part loads 0 and
' 100.
Imports System.Resources
Public Class frmBoilerEditor

    ''' <summary>
    ''' Source of every localised caption, message and fuel label on the form.
    ''' </summary>
    Private rm As ResourceManager = My.Resources.ResourceManager

#Region "Properties"

    ''' <summary>
    ''' Parent taken from the first profile. Its ControlStrategy selects the calculation in
    ''' InitCombination, and each new profile is created against it.
    ''' </summary>
    Private ParentField As compBoiler
    ''' <summary>
    ''' The caller's collection itself, kept by reference, so every add, remove, reorder and
    ''' capacity change made here acts on the caller's list.
    ''' </summary>
    Private BoilersField As Collections.ObjectModel.Collection(Of compBoilerProfile)
    ''' <summary>
    ''' Tree model for the boiler list. btnEqualCap, btnNormaliseCap and FormClosing walk these
    ''' nodes instead of Boilers, so InitTree must rebuild it after every change to the list to keep
    ''' the two in step.
    ''' </summary>
    Private ModelField As New EDSL.Controls.Tree.TreeModel
    ''' <summary>
    ''' True only while the constructor ticks the strategy radio button, so radSerial_CheckedChanged
    ''' returns early instead of rewriting the strategy and recomputing before the tree is built.
    ''' </summary>
    Private isInit As Boolean
    ''' <summary>
    ''' Pairs display text with an object for the fuel dropdown. ToString supplies the shown text,
    ''' and the FuelSource setter reads the object back from tag.
    ''' </summary>
    Private Class ListItem
        Public txt As String
        Public tag As Object
        Public Sub New(ByVal _txt As String, ByVal _tag As Object)
            txt = _txt : tag = _tag
        End Sub
        Public Overrides Function ToString() As String
            Return txt
        End Function
    End Class

    ''' <summary>
    ''' Working values for one boiler at one demand step: eff as a fraction (0.9, not 90), cap as
    ''' the boiler's share of output, and co2 as its fuel's factor (0 when it has no fuel).
    ''' </summary>
    Private Class BlrTemp
        Public eff As Double
        Public cap As Double
        Public co2 As Double
    End Class

#End Region

    ''' <summary>
    ''' blrs must hold at least one profile, because the parent is read from blrs(0).
    ''' </summary>
    Public Sub New(ByVal blrs As Collections.ObjectModel.Collection(Of compBoilerProfile))

        ' The UI culture is set before InitializeComponent so that every resource lookup below
        ' returns strings in the project's language.
        System.Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.GetCultureInfo(tpdxGlobals.OurLanguage)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        grpIndividual.Text = rm.GetString("LBL_BoilerSetup")
        tcName.Header = rm.GetString("LBL_BoilerName")
        tcHeatPump.Header = rm.GetString("LBL_HeatPump")
        tcFuel.Header = rm.GetString("LBL_FuelSource")
        tcCap.Header = rm.GetString("LBL_PCOfTotalCap")
        ' 
        nodFuel.DropDownItems.Clear()
        ' Built-in fuel names. For clients other than UKBR the list is replaced further down. The
        ' FuelSource setter of BoilerNode matches typed text against these same resource labels.
        nodFuel.DropDownItems.Add(rm.GetString("LBL_Unassigned"))
        nodFuel.DropDownItems.Add(rm.GetString("LBL_Biomass"))
        nodFuel.DropDownItems.Add(rm.GetString("LBL_Biogas"))
        nodFuel.DropDownItems.Add(rm.GetString("LBL_WasteHeat"))
        nodFuel.DropDownItems.Add(rm.GetString("LBL_NaturalGas"))
        nodFuel.DropDownItems.Add(rm.GetString("LBL_LPG"))
        nodFuel.DropDownItems.Add(rm.GetString("LBL_FuelOil"))
        nodFuel.DropDownItems.Add(rm.GetString("LBL_Anthracite"))
        nodFuel.DropDownItems.Add(rm.GetString("LBL_DualFuelAppliancesMineralAndWood")) ' 9
        nodFuel.DropDownItems.Add(rm.GetString("LBL_ManufacturedSmokelessFuelIncCoke")) ' 10
        nodFuel.DropDownItems.Add(rm.GetString("LBL_Coal")) ' 11
        nodFuel.DropDownItems.Add(rm.GetString("LBL_GridSuppliedElectricity")) ' 12
        nodFuel.DropDownItems.Add(rm.GetString("LBL_DistrictHeating")) ' 13
        '
        lblStrategy.Text = rm.GetString("LBL_ControlStrategy")
        radSerial.Text = rm.GetString("LBL_SerialStandard")
        radParrallel.Text = rm.GetString("LBL_ParallelStandard")
        radSerialPlus.Text = rm.GetString("LBL_StagedOnlyFirstUnitRunsAtPartLoad")
        '
        tpEff.Text = rm.GetString("LBL_Efficiency")
        lblInfo.Text = rm.GetString("STR_TheAboveGraphShowsTheCombinedEfficiencyBoilers")
        '
        tpCO2.Text = rm.GetString("LBL_Carbon")
        lblCarbon.Text = rm.GetString("STR_TheAboveGraphShowsTheCombinedCarbonEmissionsBoilers")
        grpSelected.Text = rm.GetString("LBL_SelectedBoilerNone")
        '
        tcPL.Header = rm.GetString("LBL_PartLoadPC")
        tcEff.Header = rm.GetString("LBL_EfficiencyPC")
        '
        btnOK.Text = rm.GetString("LBL_OK")
        Me.Text = rm.GetString("LBL_BoilerEditor")
        Me.Refresh()

        '----------------------------------------

        isInit = True

        ' An empty collection fails here, since the first element is read directly.
        ParentField = blrs(0).Parent
        BoilersField = blrs

        ' Only the three known strategies tick a button. Any other value leaves all three
        ' unchecked.
        Select Case ParentField.ControlStrategy
            Case tpdxEnums.BoilerControlStrategy.Serial : radSerial.Checked = True
            Case tpdxEnums.BoilerControlStrategy.Parallel : radParrallel.Checked = True
            Case tpdxEnums.BoilerControlStrategy.SerialPlus : radSerialPlus.Checked = True
        End Select

        ' InitTree ends by calling InitCombination, so both combined charts are drawn once during
        ' construction.
        InitTree()

        ' For other clients the dropdown holds one unassigned text entry followed by the global
        ' custom fuel sources wrapped in ListItem. The FuelSource setter therefore receives either
        ' a String or a ListItem.
        If tpdxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
            nodFuel.DropDownItems.Clear()
            nodFuel.DropDownItems.Add(rm.GetString("LBL_UnassignedNoGaps"))
            For Each fs As TPD.FuelSource In tpdxGlobals.CustomFuelSources
                nodFuel.DropDownItems.Add(New ListItem(fs.Name, fs))
            Next
        End If

        isInit = False

    End Sub

#Region "Init UI"

    Private ReadOnly Property Boilers() As Collections.ObjectModel.Collection(Of compBoilerProfile)
        Get
            Return BoilersField
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds one BoilerNode per profile in list order, so the tree order is the staging order
    ''' used by the serial strategies, and then recomputes the combined charts.
    ''' </summary>
    Private Sub InitTree()
        ModelField.Nodes.Clear()
        For Each blr As compBoilerProfile In Boilers
            Dim nod As New BoilerNode(blr, imgs.Images("blr"), Me)
            ModelField.Nodes.Add(nod)
        Next
        tvwBoilers.Model = ModelField
        tvwBoilers.Refresh()

        InitCombination()

    End Sub

    ''' <summary>
    ''' Computes, for demand 1 to 100 percent of total capacity, the combined efficiency and the
    ''' carbon emission of all boilers under the parent's control strategy. Capacities are treated
    ''' as percentages of the total. The carbon series is scaled so that its peak is 1. Both series
    ''' go to the two reports.
    ''' </summary>
    Private Sub InitCombination()
        ' make sure the profiles are sorted ----------------
        Dim hasFuel As Boolean = True
        For Each blr As compBoilerProfile In Boilers
            blr.SortProfile()
            If blr.FuelSource Is Nothing Then hasFuel = False
        Next
        ' If any boiler has no fuel, the carbon chart is hidden and an explanation is shown, but
        ' the carbon series is still computed with a factor of 0 for that boiler.
        If hasFuel = False Then
            rptCO2.Visible = False
            lblCarbon.Text = rm.GetString("STR_CarbonEmissionsCannotBeCalculatedBoilersNoFuelSource")
        Else
            rptCO2.Visible = True
            lblCarbon.Text = rm.GetString("STR_TheAboveGraphShowsTheCombinedCarbonEmissionsBoilers")
        End If

        ' clear up existing datset -------------
        rptGraph.LocalReport.DataSources.Clear()
        ' Both data sources use the dataset name ProfilePoint, which the reports bind to.
        Dim eff_source As New Microsoft.Reporting.WinForms.ReportDataSource("ProfilePoint")
        Dim eff_points As New Collection
        '
        Dim co2_source As New Microsoft.Reporting.WinForms.ReportDataSource("ProfilePoint")
        Dim co2_points As New Collection
        ' The old data sources are removed so that only the sources added at the end of this
        ' method remain bound.
        rptGraph.LocalReport.DataSources.Clear()
        rptCO2.LocalReport.DataSources.Clear()

        ' recalc combination eff curve -------
        Select Case ParentField.ControlStrategy
            ' Serial: boilers fire in list order. Each runs flat out until the cumulative capacity
            ' covers the demand, and the last boiler needed runs at part load. Example with
            ' capacities 60 and 40 at demand 80: the first boiler is full (60 of output); the
            ' second has part = (80-60)/(100-60)*100 = 50; accum_in = 0.6/eff1 + 0.2/eff2. With
            ' both efficiencies at 0.9, norm = 80/0.8889 = 90 percent.
            Case tpdxEnums.BoilerControlStrategy.Serial

                Dim demand As Double = 1
                Dim accum_part, accum_in, ccombined, eff, cloadlast, cload, part As Double
                Dim blrs As Collections.ObjectModel.Collection(Of BlrTemp)
                Dim temp As BlrTemp
                Dim lopoint, hipoint As EfficiencyPoint
                Do
                    accum_in = 0 : accum_part = 0
                    blrs = New Collections.ObjectModel.Collection(Of BlrTemp)
                    For Each blr As compBoilerProfile In BoilersField
                        ' get eff for part load
                        temp = New BlrTemp
                        temp.co2 = 0
                        cloadlast = accum_part
                        cload = accum_part + blr.Capacity
                        ' part is the percentage of this boiler's own capacity needed to meet the
                        ' rest of the demand. Above 100, the boiler runs flat out.
                        part = (demand - cloadlast) / (cload - cloadlast) * 100
                        ' lopoint ends as the highest profile point at or below part, and hipoint
                        ' as the lowest at or above it. Both start from synthetic ends at 0 and
                        ' 100 that carry the first and last efficiencies.
                        lopoint = New EfficiencyPoint(0, blr.EfficiencyProfile.First.Y)
                        hipoint = New EfficiencyPoint(100, blr.EfficiencyProfile.Last.Y)
                        For Each pt As EfficiencyPoint In blr.EfficiencyProfile
                            If pt.X <= part AndAlso pt.X >= lopoint.X Then lopoint = pt
                            If pt.X >= part AndAlso pt.X <= hipoint.X Then hipoint = pt
                        Next
                        ' The clamp comes after bracketing, so a boiler that is run flat out reads
                        ' its efficiency at 100.
                        If part > 100 Then part = 100
                        eff = LinearInterpolation(lopoint.X, hipoint.X, lopoint.Y, hipoint.Y, part) / 100
                        ccombined = cload
                        If ccombined > demand Then ccombined = demand
                        ' Fuel input is summed as the output share delivered divided by
                        ' efficiency. Only the slice above the previous cumulative capacity
                        ' counts, capped at the demand.
                        accum_in += (ccombined - accum_part) / 100 / eff
                        temp.eff = eff
                        If blr.FuelSource IsNot Nothing Then temp.co2 = blr.FuelSource.CO2Factor
                        ' cap is this boiler's share of the current demand: 60/80 = 0.75 for the
                        ' full boiler in the example, and 50/100*40/80 = 0.25 for the part-loaded
                        ' one.
                        If demand > cload Then
                            temp.cap = blr.Capacity / demand
                        Else
                            temp.cap = part / 100 * blr.Capacity / demand
                        End If
                        blrs.Add(temp)
                        '
                        accum_part = cload
                        ' Once cumulative capacity covers the demand, the remaining boilers stay
                        ' off for this step.
                        If demand < accum_part Then Exit For
                    Next
                    Dim norm As Double = demand / accum_in

                    ' The first step also adds a point at demand 0 with the same efficiency and
                    ' zero carbon, so both curves start at the left edge.
                    If demand = 1 Then
                        eff_points.Add(New ProfilePoint(0, norm))
                        co2_points.Add(New ProfilePoint(0, 0))
                    End If
                    eff_points.Add(New ProfilePoint(demand, norm))
                    Dim co2total As Double = 0
                    For Each blr As BlrTemp In blrs
                        ' co2total is the output-weighted emission per unit of demand. Multiplying
                        ' by demand gives the emission at that step.
                        co2total += (blr.cap * blr.co2) / blr.eff
                    Next
                    co2_points.Add(New ProfilePoint(demand, demand * co2total))
                    '
                    demand += 1
                Loop Until demand > 100

            ' Parallel: every boiler runs at a part load equal to the demand percentage. The
            ' combined efficiency is the capacity-weighted harmonic mean, 100 / sum(cap/100/eff).
            ' Example: two boilers at 50 each with efficiencies 0.8 and 1.0 give 0.625 + 0.5 =
            ' 1.125, so 88.9 percent.
            Case tpdxEnums.BoilerControlStrategy.Parallel

                Dim demand As Double = 1
                Dim accum_eff, accum_co2 As Double
                Do
                    Dim blrs As New Collections.ObjectModel.Collection(Of BlrTemp)
                    accum_eff = 0 : accum_co2 = 0
                    For Each blr As compBoilerProfile In BoilersField
                        Dim temp As New BlrTemp
                        temp.co2 = 0
                        temp.cap = blr.Capacity
                        If blr.FuelSource IsNot Nothing Then temp.co2 = blr.FuelSource.CO2Factor
                        'get eff for part load
                        Dim lopoint, hipoint As EfficiencyPoint
                        lopoint = New EfficiencyPoint(0, blr.EfficiencyProfile.First.Y)
                        hipoint = New EfficiencyPoint(100, blr.EfficiencyProfile.Last.Y)
                        For Each pt As EfficiencyPoint In blr.EfficiencyProfile
                            If pt.X <= demand AndAlso pt.X >= lopoint.X Then lopoint = pt
                            If pt.X >= demand AndAlso pt.X <= hipoint.X Then hipoint = pt
                        Next

                        ' Demand never exceeds 100 here, so no clamp is needed before
                        ' interpolating.
                        temp.eff = LinearInterpolation(lopoint.X, hipoint.X, lopoint.Y, hipoint.Y, demand) / 100
                        blrs.Add(temp)
                    Next
                    For Each blr As BlrTemp In blrs
                        accum_eff += ((blr.cap / 100) / blr.eff)
                        accum_co2 += blr.cap / 100 * blr.co2 / blr.eff
                    Next
                    accum_eff = (1 / accum_eff) * 100
                    '
                    If demand = 1 Then
                        eff_points.Add(New ProfilePoint(0, accum_eff))
                        co2_points.Add(New ProfilePoint(0, 0))
                    End If
                    eff_points.Add(New ProfilePoint(demand, accum_eff))
                    co2_points.Add(New ProfilePoint(demand, demand * accum_co2))
                    '
                    demand += 1
                Loop Until demand > 100

            ' SerialPlus: the first boiler in the list modulates. The others are staged on at full
            ' load in list order, each only while the remaining demand is at least its capacity,
            ' and the first boiler covers what is left at part load.
            Case tpdxEnums.BoilerControlStrategy.SerialPlus

                ' Any later boiler larger than the first has its stored Capacity lowered to the
                ' first one's capacity. This changes the profile objects themselves, not a local
                ' copy.
                Dim maxsize As Double = 0
                For Each blr As compBoilerProfile In BoilersField
                    If blr Is BoilersField.First Then
                        maxsize = blr.Capacity
                    ElseIf blr.Capacity > maxsize Then
                        blr.Capacity = maxsize
                    End If
                Next

                Dim demand As Double = 1

                Do
                    Dim combeff As Double = 0, combco2 As Double = 0
                    Dim blrs As New Collections.ObjectModel.Collection(Of BlrTemp)
                    Dim remainingdemand As Double
                    remainingdemand = demand
                    For Each blr As compBoilerProfile In BoilersField
                        ' The modulating boiler is skipped while staging.
                        If blr Is BoilersField.First Then Continue For
                        ' Staging stops at the first boiler that does not fit, even if a smaller
                        ' boiler later in the list would.
                        If remainingdemand >= blr.Capacity Then
                            Dim temp As New BlrTemp
                            temp.cap = blr.Capacity
                            ' A staged boiler runs at full load, so it uses the efficiency of its
                            ' last (highest part-load) point.
                            temp.eff = blr.EfficiencyProfile.Last.Y / 100
                            If blr.FuelSource IsNot Nothing Then temp.co2 = blr.FuelSource.CO2Factor
                            remainingdemand -= blr.Capacity
                            combeff += (blr.Capacity / 100) / (blr.EfficiencyProfile.Last.Y / 100)
                            blrs.Add(temp)
                        Else
                            Exit For
                        End If
                    Next
                    Dim firstblr As compBoilerProfile = BoilersField.First
                    Dim temp0 As New BlrTemp
                    temp0.cap = remainingdemand
                    If firstblr.FuelSource IsNot Nothing Then temp0.co2 = firstblr.FuelSource.CO2Factor
                    ' Example with capacities 40, 30 and 30 at demand 75: the second boiler fits
                    ' (75 left, then 45), the third fits (then 15), and the first runs at
                    ' 15/40*100 = 37.5 percent. combeff = 0.3/e2 + 0.3/e3 + 0.15/e1, and norm =
                    ' 75/combeff.
                    Dim partload As Double = (remainingdemand / firstblr.Capacity) * 100
                    Dim hipoint, lopoint As EfficiencyPoint
                    lopoint = New EfficiencyPoint(0, firstblr.EfficiencyProfile.First.Y)
                    hipoint = New EfficiencyPoint(100, firstblr.EfficiencyProfile.Last.Y)
                    For Each pt As EfficiencyPoint In firstblr.EfficiencyProfile
                        If pt.X <= partload AndAlso pt.X >= lopoint.X Then lopoint = pt
                        If pt.X >= partload AndAlso pt.X <= hipoint.X Then hipoint = pt
                    Next
                    ' The clamp comes after bracketing, as in the serial case.
                    If partload > 100 Then partload = 100
                    Dim firsteff As Double = LinearInterpolation(lopoint.X, hipoint.X, lopoint.Y, hipoint.Y, partload) / 100
                    temp0.eff = firsteff
                    blrs.Add(temp0)
                    combeff += (remainingdemand / 100) / firsteff
                    '
                    Dim norm As Double = demand / combeff
                    If demand = 1 Then ' get the 0 start point
                        eff_points.Add(New ProfilePoint(0, norm))
                        co2_points.Add(New ProfilePoint(0, 0))
                    End If
                    eff_points.Add(New ProfilePoint(demand, norm))
                    '
                    Dim co2total As Double = 0
                    For Each blr As BlrTemp In blrs
                        co2total += (blr.cap * blr.co2) / blr.eff
                    Next
                    ' Here cap holds absolute capacity percentages, whose sum is the demand, so
                    ' co2total is already the emission at this demand and is not multiplied by
                    ' demand again.
                    co2_points.Add(New ProfilePoint(demand, co2total))

                    demand += 1
                Loop Until demand > 100
        End Select
        ' The carbon values are divided by their maximum, so the chart shows relative emissions
        ' with a peak of 1.
        Dim maxco2 As Double = 0

        For Each pt As ProfilePoint In co2_points
            If pt.Y > maxco2 Then maxco2 = pt.Y
        Next
        For Each pt As ProfilePoint In co2_points
            pt.Y /= maxco2
        Next
        '
        eff_source.Value = eff_points
        co2_source.Value = co2_points
        '
        Dim trueParam As Microsoft.Reporting.WinForms.ReportParameter = New Microsoft.Reporting.WinForms.ReportParameter("isEfficiency", CStr(True))
        Dim falseParam As Microsoft.Reporting.WinForms.ReportParameter = New Microsoft.Reporting.WinForms.ReportParameter("isEfficiency", CStr(False))
        '
        Dim oListTrue As New List(Of Microsoft.Reporting.WinForms.ReportParameter)
        Dim oListFalse As New List(Of Microsoft.Reporting.WinForms.ReportParameter)
        oListTrue.Add(trueParam)
        oListFalse.Add(falseParam)
        '
        rptGraph.LocalReport.SetParameters(oListTrue)
        rptCO2.LocalReport.SetParameters(oListFalse)

        '
        rptGraph.LocalReport.DataSources.Add(eff_source)
        rptGraph.RefreshReport()
        '
        rptCO2.LocalReport.DataSources.Add(co2_source)
        rptCO2.RefreshReport()

    End Sub

    ''' <summary>
    ''' Straight-line interpolation between (x0,y0) and (x1,y1). The two end checks return without
    ''' dividing, which also covers x0 = x1 when x sits on that point. Example: (25,80) to (50,90)
    ''' at x=40 gives (15*90 + 10*80)/25 = 86.
    ''' </summary>
    Public Function LinearInterpolation(ByVal x0 As Double, ByVal x1 As Double, ByVal y0 As Double, ByVal y1 As Double, ByVal x As Double) As Double
        Dim y As Double = 0
        If x = x0 Then Return y0
        If x = x1 Then Return y1
        y = ((x - x0) * y1 + (x1 - x) * y0) / (x1 - x0)
        Return y
    End Function

#End Region

#Region "Individual Boilers"

    ''' <summary>
    ''' The new profile is attached to the shared parent and appended. InitTree rebuilds the nodes
    ''' and the charts.
    ''' </summary>
    Private Sub btnAdd_Click _
        (ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnAdd.Click
        '
        Boilers.Add(New compBoilerProfile(ParentField))
        InitTree()
    End Sub

    ''' <summary>
    ''' Each selected node's Tag is its BoilerNode, and that node's Tag is the profile. At least one
    ''' profile is always kept, because the constructor and InitCombination read the first element.
    ''' </summary>
    Private Sub btnRemove_Click _
        (ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnRemove.Click
        '
        For Each nd As EDSL.Controls.Tree.TreeNodeAdv In tvwBoilers.SelectedNodes
            Dim blr As compBoilerProfile = nd.Tag.Tag
            Boilers.Remove(blr)
        Next
        If Boilers.Count = 0 Then Boilers.Add(New compBoilerProfile(ParentField))
        InitTree()
    End Sub

    ''' <summary>
    ''' Copies are appended at the end of the list, which makes them last in the serial staging
    ''' order.
    ''' </summary>
    Private Sub btnCopy_Click _
        (ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnCopy.Click
        '
        For Each nd As EDSL.Controls.Tree.TreeNodeAdv In tvwBoilers.SelectedNodes
            Dim blr As compBoilerProfile = nd.Tag.Tag
            Boilers.Add(blr.Copy)
        Next
        InitTree()
    End Sub

    ''' <summary>
    ''' Leaves exactly one new profile so that the list is never empty.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Boilers.Clear()
        Boilers.Add(New compBoilerProfile(ParentField))
        InitTree()
    End Sub

    ''' <summary>
    ''' Order matters for the Serial and SerialPlus calculations. The profile is removed and
    ''' reinserted one place earlier, the tree is rebuilt, and SelectBoiler selects it again in the
    ''' new tree.
    ''' </summary>
    Private Sub btnMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        If Boilers.Count = 1 Then Exit Sub
        If tvwBoilers.SelectedNode Is Nothing Then Exit Sub
        Dim blr As compBoilerProfile = tvwBoilers.SelectedNode.Tag.Tag
        Dim ind As Integer = Boilers.IndexOf(blr)
        If ind - 1 < 0 Then Exit Sub

        Boilers.Remove(blr)
        Boilers.Insert(ind - 1, blr)
        InitTree()
        SelectBoiler(blr)
    End Sub

    ''' <summary>
    ''' Mirror of btnMoveUp_Click: the profile is reinserted one place later, and nothing happens if
    ''' it is already last.
    ''' </summary>
    Private Sub btnMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        If Boilers.Count = 1 Then Exit Sub
        If tvwBoilers.SelectedNode Is Nothing Then Exit Sub
        Dim blr As compBoilerProfile = tvwBoilers.SelectedNode.Tag.Tag
        Dim ind As Integer = Boilers.IndexOf(blr)
        If ind + 1 >= Boilers.Count Then Exit Sub

        Boilers.Remove(blr)
        Boilers.Insert(ind + 1, blr)
        InitTree()
        SelectBoiler(blr)
    End Sub

    ''' <summary>
    ''' Records blr as SelectedBoiler, updates the group caption, selects the tree node whose
    ''' BoilerNode wraps blr, and rebuilds the point list and chart for blr. A Nothing argument
    ''' changes nothing, which covers node setters that run before any profile is selected.
    ''' </summary>
    Private Sub SelectBoiler(ByVal blr As compBoilerProfile)
        If blr Is Nothing Then Exit Sub
        SelectedBoiler = blr
        grpSelected.Text = String.Format(rm.GetString("FMT_SelectedBoilerName"), blr.Name)

        For Each nd As EDSL.Controls.Tree.TreeNodeAdv In tvwBoilers.Root.Children
            If nd.Tag.tag Is blr Then
                tvwBoilers.SelectedNode = nd
                Exit For
            End If
        Next

        '
        EffModel.Nodes.Clear()
        rptSelected.LocalReport.DataSources.Clear()
        Dim ps As New Microsoft.Reporting.WinForms.ReportDataSource("ProfilePoint")
        Dim dataPts As New Collection
        If blr IsNot Nothing Then
            ' The profile is sorted first so that the point list and the chart come out in
            ' part-load order.
            blr.SortProfile()
            For Each pt As EfficiencyPoint In blr.EfficiencyProfile
                EffModel.Nodes.Add(New BlrEfficiencyNode(pt, Me))
                dataPts.Add(pt)
            Next
        End If
        tvwEff.Model = EffModel
        '
        ps.Value = dataPts
        rptSelected.LocalReport.DataSources.Add(ps)
        rptSelected.RefreshReport()
    End Sub

    ''' <summary>
    ''' Sets every capacity to 100 divided by the node count. For example, 4 boilers get 25 each.
    ''' </summary>
    Private Sub btnEqualCap_Click _
        (ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnEqualCap.Click
        For Each nd As BoilerNode In ModelField.Nodes
            Dim blr As compBoilerProfile = nd.Tag
            blr.Capacity = 100 / ModelField.Nodes.Count
        Next
        InitTree()
    End Sub

    ''' <summary>
    ''' Handles all three strategy buttons. Unticking a button also raises CheckedChanged, and those
    ''' calls return early, so only the newly ticked button acts. Select Case True takes the first
    ''' ticked button.
    ''' </summary>
    Private Sub radSerial_CheckedChanged _
        (ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles radSerial.CheckedChanged, radParrallel.CheckedChanged, radSerialPlus.CheckedChanged
        '
        If isInit Then Exit Sub
        Dim rad As RadioButton = sender
        If rad.Checked = False Then Exit Sub
        Select Case True
            Case radSerial.Checked : ParentField.ControlStrategy = tpdxEnums.BoilerControlStrategy.Serial
            Case radParrallel.Checked : ParentField.ControlStrategy = tpdxEnums.BoilerControlStrategy.Parallel
            Case radSerialPlus.Checked : ParentField.ControlStrategy = tpdxEnums.BoilerControlStrategy.SerialPlus
        End Select
        SelectBoiler(SelectedBoiler)
        InitCombination()
    End Sub

    ''' <summary>
    ''' Scales each capacity to its percentage of the total. For example, 30, 30 and 60 (total 120)
    ''' become 25, 25 and 50.
    ''' </summary>
    Private Sub btnNormaliseCap_Click _
        (ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnNormaliseCap.Click
        '
        Dim totalcap As Double = 0
        For Each nd As BoilerNode In ModelField.Nodes
            Dim blr As compBoilerProfile = nd.Tag
            totalcap += blr.Capacity
        Next

        For Each nd As BoilerNode In ModelField.Nodes
            Dim blr As compBoilerProfile = nd.Tag
            blr.Capacity = blr.Capacity / totalcap * 100
        Next

        InitTree()
    End Sub

    ''' <summary>
    ''' Validation runs in order: capacity greater than 0, efficiencies greater than 0, part loads
    ''' within 0 to 100, and no duplicate part loads. The first failure shows a message, cancels the
    ''' close and stops. After that, a total capacity other than 100 prompts for normalising, and
    ''' refusing cancels the close.
    ''' </summary>
    Private Sub frmBoilerEditor_FormClosing _
        (ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
        Handles Me.FormClosing
        '
        For Each nd As BoilerNode In ModelField.Nodes
            Dim blr As compBoilerProfile = nd.Tag
            If blr.Capacity <= 0 Then
                MsgBox(rm.GetString("LBL_BoilerCapacityMustBeGreaterThan0"), MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
                e.Cancel = True
                Exit Sub
            End If
            For Each pt As EfficiencyPoint In blr.EfficiencyProfile
                If pt.Y <= 0 Then ' don't allow zero eff
                    MsgBox(rm.GetString("LBL_EfficiencyMustBeGreaterThan0"), MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
                    e.Cancel = True
                    Exit Sub
                End If

                If pt.X < 0 Then ' don't allow negative values for pl
                    MsgBox(rm.GetString("LBL_PartLoadMustBeNoLessThan0"), MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
                    e.Cancel = True
                    Exit Sub
                End If
                If pt.X > 100 Then ' don't allow > 100 values for pl
                    MsgBox(rm.GetString("LBL_PartLoadMustBeNoGreaterThan100"), MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
                    e.Cancel = True
                    Exit Sub
                End If
            Next

            ' make sure no two efficiency points have the same X value:

            Dim lastdupcheck As Double = -1
            ' The duplicate test compares neighbours only, so it depends on the profile being
            ' sorted by X, which SelectBoiler and InitCombination ensure. The -1 start cannot
            ' match, because negative part loads were already rejected above.
            For Each pt As EfficiencyPoint In blr.EfficiencyProfile ' points are sorted by X
                If pt.X = lastdupcheck Then ' flag for duplicate and abort closing
                    MsgBox(rm.GetString("LBL_CannotHaveTwoPointsAtTheSamePartLoad"), MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
                    e.Cancel = True
                    Exit Sub
                Else
                    lastdupcheck = pt.X
                End If
            Next

        Next
        Dim total As Double = 0
        For Each nd As BoilerNode In ModelField.Nodes
            Dim blr As compBoilerProfile = nd.Tag
            total += blr.Capacity
        Next

        ' The total is rounded to 3 decimals as a Decimal, so a floating-point sum such as 99.9999
        ' counts as 100.
        Dim dec As New Decimal(total) : dec = Decimal.Round(dec, 3)
        If dec <> 100 Then
            If MsgBox(rm.GetString("STR_TotalCapacityIsNot100PCAutoNormaliseCapacities"), MsgBoxStyle.YesNo, rm.GetString("STR_Normalise")) = MsgBoxResult.Yes Then
                For Each nd As BoilerNode In ModelField.Nodes
                    Dim blr As compBoilerProfile = nd.Tag
                    blr.Capacity = blr.Capacity / total * 100
                Next
            Else
                e.Cancel = True
            End If
        End If

        ' This padding runs whatever answer the user gave above. It extends each profile flat to
        ' part loads 0 and 100 by copying the first and last efficiencies.
        For Each b As compBoilerProfile In Boilers
            If b.EfficiencyProfile.First.X > 0 Then
                Dim y As Double = b.EfficiencyProfile.First.Y
                b.EfficiencyProfile.Insert(0, New EfficiencyPoint(0, y))
            End If
            If b.EfficiencyProfile.Last.X < 100 Then
                Dim y As Double = b.EfficiencyProfile.Last.Y
                b.EfficiencyProfile.Add(New EfficiencyPoint(100, y))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Wraps one profile for the boiler tree, with the profile held in Tag. Getters read the
    ''' profile and setters write it directly. The fuel and capacity setters then refresh the form's
    ''' charts through frm.
    ''' </summary>
    Private Class BoilerNode : Inherits EDSL.Controls.Tree.Node
        Private frm As frmBoilerEditor
        Public Sub New(ByVal blr As compBoilerProfile, ByVal img As Image, ByVal par As frmBoilerEditor)
            MyBase.New()
            Me.Tag = blr
            Me.Text = blr.Name
            Me.Image = img
            frm = par
        End Sub

        Public ReadOnly Property Boiler() As compBoilerProfile
            Get
                Return Me.Tag
            End Get
        End Property

        Public Property Name() As String
            Get
                Dim s As String = ""
                If Boiler IsNot Nothing Then s = Boiler.Name
                Return s
            End Get
            Set(ByVal value As String)
                If Boiler IsNot Nothing Then Boiler.Name = value
            End Set
        End Property

        ''' <summary>
        ''' Untyped because the value may be typed text, a dropdown String or a ListItem. The getter
        ''' returns a localised label for UKBR and the fuel's own name for other clients.
        ''' </summary>
        Public Property FuelSource()
            Get
                Dim s As String = ""
                Dim rm As ResourceManager = My.Resources.ResourceManager
                If Boiler.FuelSource Is Nothing Then
                    s = rm.GetString("LBL_Unassigned")
                Else
                    If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                        Select Case Boiler.FuelSource.Type
                            Case tpdxEnums.FuelType.Biomass : s = rm.GetString("LBL_Biomass")
                            Case tpdxEnums.FuelType.Biogas : s = rm.GetString("LBL_Biogas")
                            Case tpdxEnums.FuelType.WasteHeat : s = rm.GetString("LBL_WasteHeat")
                            Case tpdxEnums.FuelType.NaturalGas : s = rm.GetString("LBL_NaturalGas")
                            Case tpdxEnums.FuelType.LPG : s = rm.GetString("LBL_LPG")
                            Case tpdxEnums.FuelType.FuelOil : s = rm.GetString("LBL_FuelOil")
                            Case tpdxEnums.FuelType.Anthracite : s = rm.GetString("LBL_Anthracite")
                            Case tpdxEnums.FuelType.MineralWood : s = rm.GetString("LBL_DualFuelAppliancesMineralAndWood")
                            Case tpdxEnums.FuelType.ManufacturedSmokelessFuel : s = rm.GetString("LBL_ManufacturedSmokelessFuelIncCoke")
                            Case tpdxEnums.FuelType.Coal : s = rm.GetString("LBL_Coal")
                            Case tpdxEnums.FuelType.GridSuppliedElectricity : s = rm.GetString("LBL_GridSuppliedElectricity")
                            Case tpdxEnums.FuelType.GridDisplacedElectricity : s = rm.GetString("LBL_GridDisplacedElectricity")
                            Case tpdxEnums.FuelType.DistrictHeating : s = rm.GetString("LBL_DistrictHeating")
                            Case Else : s = rm.GetString("LBL_Custom")
                        End Select
                    Else
                        s = Boiler.FuelSource.Name
                    End If
                End If
                Return s
            End Get
            Set(ByVal value)
                ' UKBR: the lowercased text is matched as a prefix of each lowercased fuel label
                ' in this order, and the first match wins. Text matching no label falls through to
                ' Unassigned, which clears the fuel source.
                If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                    value = value.ToLower
                    Dim fut As tpdxEnums.FuelType = tpdxEnums.FuelType.Unassigned
                    Dim rm As ResourceManager = My.Resources.ResourceManager
                    Select Case True
                        Case rm.GetString("LBL_Biomass").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.Biomass
                        Case rm.GetString("LBL_Biogas").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.Biogas
                        Case rm.GetString("LBL_WasteHeat").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.WasteHeat
                        Case rm.GetString("LBL_NaturalGas").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.NaturalGas
                        Case rm.GetString("LBL_LPG").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.LPG
                        Case rm.GetString("LBL_FuelOil").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.FuelOil
                        Case rm.GetString("LBL_Anthracite").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.Anthracite
                        Case rm.GetString("LBL_DualFuelAppliancesMineralAndWood").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.MineralWood
                        Case rm.GetString("LBL_ManufacturedSmokelessFuelIncCoke").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.ManufacturedSmokelessFuel
                        Case rm.GetString("LBL_Coal").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.Coal
                        Case rm.GetString("LBL_GridSuppliedElectricity").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.GridSuppliedElectricity
                        Case rm.GetString("LBL_GridDisplacedElectricity").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.GridDisplacedElectricity
                        Case rm.GetString("LBL_DistrictHeating").ToLower.StartsWith(value) : fut = tpdxEnums.FuelType.DistrictHeating
                    End Select
                    SetFuelType(fut)
                Else
                    ' Other clients: a String (the unassigned entry) clears the fuel. A ListItem
                    ' is looked up in the project by GUID, and if it is not found, a
                    ' CustomFuelSource built from it is added to the project.
                    If value Is Nothing Then Exit Property
                    If value.GetType Is GetType(String) Then
                        'something went wrong. just set it to nothing
                        Boiler.FuelSource = Nothing
                    Else
                        Dim lst As ListItem = value
                        Dim fs As FuelSource = Nothing
                        For Each f As FuelSource In tpdxGlobals.TheProject.Plantroom.FuelSources
                            If f.GUID = lst.tag.GUID Then
                                fs = f : Exit For
                            End If
                        Next
                        If fs Is Nothing Then
                            fs = New CustomFuelSource(CType(lst.tag, TPD.FuelSource))
                            'make a new fs in the project
                            tpdxGlobals.TheProject.Plantroom.FuelSources.Add(fs)
                        End If
                        Boiler.FuelSource = fs
                    End If
                End If

            End Set
        End Property

        Public Property HeatPump() As Boolean
            Get
                Return Boiler.IsHeatPump
            End Get
            Set(ByVal v As Boolean)
                Boiler.IsHeatPump = v
            End Set
        End Property

        ''' <summary>
        ''' Shows "-" when there is no fuel, otherwise the fuel's CO2 factor in parentheses.
        ''' </summary>
        Public ReadOnly Property Carbon() As String
            Get
                If Boiler.FuelSource Is Nothing Then Return "-"
                Return "(" & Boiler.FuelSource.CO2Factor.ToString & ")"
            End Get
        End Property

        ''' <summary>
        ''' Reuses the first project fuel source of the given type or creates and registers one.
        ''' Unassigned stores Nothing. The charts are refreshed because carbon visibility and values
        ''' depend on every boiler's fuel.
        ''' </summary>
        Private Sub SetFuelType(ByVal type As tpdxEnums.FuelType)
            Dim fs As FuelSource = Nothing
            If type <> tpdxEnums.FuelType.Unassigned Then
                For Each f As FuelSource In tpdxGlobals.TheProject.Plantroom.FuelSources
                    If f.Type = type Then fs = f : Exit For
                Next
                If fs Is Nothing Then
                    'didn't find a matching fuel source so make one
                    fs = New FuelSource(type)
                    'add to the project
                    tpdxGlobals.TheProject.Plantroom.FuelSources.Add(fs)
                End If
            End If
            Boiler.FuelSource = fs
            frm.SelectBoiler(frm.SelectedBoiler)
            frm.InitCombination()
        End Sub

        ''' <summary>
        ''' Unparsable text leaves the capacity unchanged, but the charts are still refreshed. The
        ''' getter returns "0" when no profile is attached.
        ''' </summary>
        Public Property Capacity() As String
            Get
                Dim d As Double = 0
                If Boiler IsNot Nothing Then
                    d = Boiler.Capacity
                End If
                Return d.ToString
            End Get
            Set(ByVal val As String)
                Dim newcap As Double
                If Double.TryParse(val, newcap) Then Boiler.Capacity = newcap
                frm.SelectBoiler(frm.SelectedBoiler)
                frm.InitCombination()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The profile shown in the point editor. It stays Nothing until a boiler is first selected,
    ''' which the point buttons check.
    ''' </summary>
    Private SelectedBoiler As compBoilerProfile

#End Region

#Region "Individual Efficiencies"

    ''' <summary>
    ''' Tree model for the selected profile's points, rebuilt by SelectBoiler.
    ''' </summary>
    Private EffModel As New EDSL.Controls.Tree.TreeModel

    ''' <summary>
    ''' A point row whose edits write both the underlying point (effPointField) and the shown value,
    ''' only when the text parses as a number. Every edit then redraws the selected-profile and
    ''' combined charts.
    ''' </summary>
    Public Class BlrEfficiencyNode : Inherits EfficiencyNode
        Private frm As frmBoilerEditor
        Public Sub New(ByVal pt As ProfilePoint, ByVal par As frmBoilerEditor)
            MyBase.New(pt)
            frm = par
        End Sub

        Public Overrides Property X() As String
            Get
                Return Me.xField.ToString
            End Get
            Set(ByVal val As String)
                Dim d As Double
                If Double.TryParse(val, d) Then
                    effPointField.X = val
                    xField = val
                End If
                frm.SelectBoiler(frm.SelectedBoiler)
                frm.InitCombination()
            End Set
        End Property

        Public Overrides Property Y() As String
            Get
                Return Me.yField.ToString
            End Get
            Set(ByVal val As String)
                Dim d As Double
                If Double.TryParse(val, d) Then
                    effPointField.Y = val
                    yField = val
                End If
                frm.SelectBoiler(frm.SelectedBoiler)
                frm.InitCombination()
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One tooltip handler for all the list and point buttons, picking the text by sender.
    ''' </summary>
    Private Sub btnAdd_MouseHover _
     (ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles btnAdd.MouseHover, btnRemove.MouseHover, _
     btnCopy.MouseHover, btnClear.MouseHover, btnMoveDown.MouseHover, btnMoveUp.MouseHover, _
     btnPtAdd.MouseHover, btnPtDel.MouseHover, btnPtClear.MouseHover, btnEqualCap.MouseHover, _
         btnNormaliseCap.MouseHover
        Dim s As String = ""
        Select Case True
            Case sender Is btnAdd : s = rm.GetString("LBL_AddABoilerProfile")
            Case sender Is btnClear : s = rm.GetString("LBL_ClearProfiles")
            Case sender Is btnCopy : s = rm.GetString("LBL_DuplicateProfile")
            Case sender Is btnEqualCap : s = rm.GetString("LBL_EqualiseCapacities")
            Case sender Is btnMoveDown : s = rm.GetString("LBL_MoveProfileDown")
            Case sender Is btnMoveUp : s = rm.GetString("LBL_MoveProfileUp")
            Case sender Is btnNormaliseCap : s = rm.GetString("LBL_NormaliseCapacities")
            Case sender Is btnRemove : s = rm.GetString("LBL_RemoveProfile")
            Case sender Is btnPtAdd : s = rm.GetString("LBL_AddEfficiencyPoint")
            Case sender Is btnPtDel : s = rm.GetString("LBL_DeleteEfficiencyPoint")
            Case sender Is btnPtClear : s = rm.GetString("LBL_ClearEfficiencyPoints")
        End Select

        ttBoilerEditor.Show(s, sender)
    End Sub

    ''' <summary>
    ''' The selected tree node's Tag is its BoilerNode. The edit group stays enabled once any boiler
    ''' has been chosen, because SelectedBoiler is not cleared when the selection is.
    ''' </summary>
    Private Sub tvwBoilers_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwBoilers.SelectionChanged
        Dim b As compBoilerProfile = Nothing
        If tvwBoilers.SelectedNode IsNot Nothing Then
            Dim n As BoilerNode = tvwBoilers.SelectedNode.Tag
            SelectBoiler(n.Boiler)
        End If
        If SelectedBoiler Is Nothing Then
            grpSelected.Enabled = False
        Else
            grpSelected.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Adds a point at (100,100) for the user to edit, sorted into place, then redraws both charts.
    ''' </summary>
    Private Sub btnPtAdd_Click _
        (ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnPtAdd.Click
        '
        If SelectedBoiler Is Nothing Then Exit Sub
        SelectedBoiler.EfficiencyProfile.Add(New EfficiencyPoint(100, 100))
        SelectedBoiler.SortProfile()
        SelectBoiler(SelectedBoiler)
        InitCombination()
    End Sub

    ''' <summary>
    ''' The last remaining point cannot be deleted, which keeps EfficiencyProfile.First and Last
    ''' available to InitCombination.
    ''' </summary>
    Private Sub btnPtDel_Click _
        (ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnPtDel.Click
        '
        If SelectedBoiler Is Nothing Then Exit Sub
        If tvwEff.SelectedNode Is Nothing Then Exit Sub
        If tvwEff.ItemCount = 1 Then
            MsgBox(rm.GetString("LBL_YouMayNotDeleteTheLastEfficiencyItem"), MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
            InitCombination()
            Exit Sub
        End If
        Dim nod As EfficiencyNode = tvwEff.SelectedNode.Tag
        SelectedBoiler.EfficiencyProfile.Remove(nod.ThePoint)
        SelectBoiler(SelectedBoiler)
        InitCombination()
    End Sub

    ''' <summary>
    ''' Resets the profile to five points at part loads 0, 25, 50, 75 and 100, each at 100 percent
    ''' efficiency.
    ''' </summary>
    Private Sub btnPtClear_Click _
        (ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnPtClear.Click
        '
        If SelectedBoiler Is Nothing Then Exit Sub
        SelectedBoiler.EfficiencyProfile.Clear()
        SelectedBoiler.EfficiencyProfile.Add(New EfficiencyPoint(0, 100))
        SelectedBoiler.EfficiencyProfile.Add(New EfficiencyPoint(25, 100))
        SelectedBoiler.EfficiencyProfile.Add(New EfficiencyPoint(50, 100))
        SelectedBoiler.EfficiencyProfile.Add(New EfficiencyPoint(75, 100))
        SelectedBoiler.EfficiencyProfile.Add(New EfficiencyPoint(100, 100))
        SelectedBoiler.SortProfile()
        SelectBoiler(SelectedBoiler)
        InitCombination()
    End Sub

    Private Sub btnChartRef_Click _
        (ByVal sender As Object, ByVal e As System.EventArgs)
        SelectBoiler(SelectedBoiler)
        InitCombination()
    End Sub

#End Region

    ''' <summary>
    ''' Close raises FormClosing, whose validation can cancel it and keep the form open.
    ''' </summary>
    Private Sub btnOK_Click _
        (ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnOK.Click
        Me.Close()
    End Sub
End Class
