' Edits a set of chiller profiles that share one parent: each profile's name, fuel source,
' capacity share and part-load efficiency curve. The constructor fills the chiller tree from the
' caller's collection. Every edit, whether made in a tree node or by a button, writes straight to
' the profiles and then calls InitCombination, which simulates load steps of 1 to 100 percent
' under the parent's control strategy and feeds the combined efficiency and normalised carbon
' curves to two reports. SelectChiller tracks the chosen profile and rebuilds its point tree and
' graph, and closing the form validates the profiles, offers to rescale capacities to total 100
' and pads each curve out to 0 and 100 percent part load.
Imports EDSL.Controls.Tree

Public Class frmChillerProfileEditor

    Dim rm As Resources.ResourceManager = My.Resources.ResourceManager
    ''' <summary>
    ''' Parent of the edited profiles, taken from the first profile passed in; its Sequence picks
    ''' the control strategy used by InitCombination.
    ''' </summary>
    Dim ParentField As compChiller
    ''' <summary>
    ''' The caller's own collection, not a copy, so adding, removing and reordering here changes the
    ''' caller's list, and its order is the running order in the serial strategies.
    ''' </summary>
    Dim ChillersField As Collections.ObjectModel.Collection(Of compChillerProfile)
    ''' <summary>
    ''' Model behind tvwBoilers, rebuilt from ChillersField by InitTree with one ChillerNode per
    ''' profile.
    ''' </summary>
    Dim ModelField As New TreeModel
    ''' <summary>
    ''' True while the constructor sets the strategy radio buttons, so their CheckedChanged handler
    ''' does not write back to the parent or redraw the graphs.
    ''' </summary>
    Dim isInit As Boolean
    ''' <summary>
    ''' Model behind tvwEff, holding one ChlrEfficiencyNode per point of the selected chiller's
    ''' curve.
    ''' </summary>
    Dim EffModel As New TreeModel
    ''' <summary>
    ''' Profile shown in the selected-chiller group; the ChillerNode and ChlrEfficiencyNode setters
    ''' pass it back to SelectChiller to refresh the view.
    ''' </summary>
    Dim SelectedChiller As compChillerProfile

#Region "Inner Classes"

    ''' <summary>
    ''' Dropdown entry pairing display text with a payload; ToString returns the text so the
    ''' dropdown shows it, while the FuelSource setter reads the tag's GUID.
    ''' </summary>
    Private Class ListItem
        Public txt As String
        Public tag As Object
        Sub New(ByVal _txt As String, ByVal _tag As Object)
            txt = _txt
            tag = _tag
        End Sub
        Public Overrides Function ToString() As String
            Return txt
        End Function
    End Class

    ''' <summary>
    ''' Per-chiller figures for one load step of InitCombination: eff is the interpolated COP
    ''' divided by 100, cap is the chiller's share of load and co2 its fuel source's factor, left at
    ''' 0 when it has none.
    ''' </summary>
    Private Class ChlrTemp
        Public eff As Double
        Public cap As Double
        Public co2 As Double
    End Class

    ''' <summary>
    ''' Tree row bound to one chiller profile held in Tag; its properties are the columns of
    ''' tvwBoilers, and its setters write to the profile and then ask the owning form to redraw.
    ''' </summary>
    Private Class ChillerNode
        Inherits Node

        Private frm As frmChillerProfileEditor

        Sub New(ByVal chlr As compChillerProfile, ByVal img As Image, ByVal par As frmChillerProfileEditor)
            Tag = chlr
            Text = chlr.Name
            Image = img
            frm = par
        End Sub

        Public ReadOnly Property Chiller() As compChillerProfile
            Get
                Return Tag
            End Get
        End Property

        Public Property Name() As String
            Get
                Dim Out As String = ""
                If Chiller IsNot Nothing Then Out = Chiller.Name
                Return Out
            End Get
            Set(ByVal value As String)
                If Chiller IsNot Nothing Then Chiller.Name = value
            End Set
        End Property

        ''' <summary>
        ''' Shows a fixed label per fuel type under the UKBRStudio client and the fuel source's own
        ''' name otherwise, or the unassigned label when the chiller has none; types without a case
        ''' show the custom label.
        ''' </summary>
        Public Property FuelSource() As Object
            Get
                Dim Out As String = ""
                Dim rm As Resources.ResourceManager = My.Resources.ResourceManager

                If Chiller.FuelSource Is Nothing Then
                    Out = rm.GetString("LBL_Unassigned")
                Else
                    If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                        Select Case Chiller.FuelSource.Type
                            Case tpdxEnums.FuelType.Biomass
                                Out = rm.GetString("LBL_Biomass")
                            Case tpdxEnums.FuelType.Biogas
                                Out = rm.GetString("LBL_Biogas")
                            Case tpdxEnums.FuelType.WasteHeat
                                Out = rm.GetString("LBL_WasteHeat")
                            Case tpdxEnums.FuelType.NaturalGas
                                Out = rm.GetString("LBL_NaturalGas")
                            Case tpdxEnums.FuelType.LPG
                                Out = rm.GetString("LBL_LPG")
                            Case tpdxEnums.FuelType.FuelOil
                                Out = rm.GetString("LBL_FuelOil")
                            Case tpdxEnums.FuelType.Anthracite
                                Out = rm.GetString("LBL_Anthracite")
                            Case tpdxEnums.FuelType.MineralWood
                                Out = rm.GetString("LBL_DualFuelAppliancesMineralAndWood")
                            Case tpdxEnums.FuelType.ManufacturedSmokelessFuel
                                Out = rm.GetString("LBL_ManufacturedSmokelessFuelIncCoke")
                            Case tpdxEnums.FuelType.Coal
                                Out = rm.GetString("LBL_Coal")
                            Case tpdxEnums.FuelType.GridSuppliedElectricity
                                Out = rm.GetString("LBL_GridSuppliedElectricity")
                            Case tpdxEnums.FuelType.GridDisplacedElectricity
                                Out = rm.GetString("LBL_GridDisplacedElectricity")
                            Case tpdxEnums.FuelType.DistrictHeating
                                Out = rm.GetString("LBL_DistrictHeating")
                            Case Else
                                Out = rm.GetString("LBL_Custom")
                        End Select
                    Else
                        Out = Chiller.FuelSource.Name
                    End If
                End If

                Return Out
            End Get
            Set(ByVal value As Object)
                ' Under UKBRStudio the text is lowercased and matched as a prefix of each
                ' lowercased label in the order below, so the first label that starts with it
                ' wins; text matching none leaves the type Unassigned, which SetFuelType turns
                ' into no fuel source.
                If LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                    value = value.ToLower
                    Dim ft As New tpdxEnums.FuelType
                    ft = tpdxEnums.FuelType.Unassigned
                    Dim rm As Resources.ResourceManager = My.Resources.ResourceManager

                    Select Case True
                        Case rm.GetString("LBL_Biomass").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.Biomass

                        Case rm.GetString("LBL_Biogas").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.Biogas

                        Case rm.GetString("LBL_WasteHeat").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.WasteHeat

                        Case rm.GetString("LBL_NaturalGas").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.NaturalGas

                        Case rm.GetString("LBL_LPG").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.LPG

                        Case rm.GetString("LBL_FuelOil").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.FuelOil

                        Case rm.GetString("LBL_Anthracite").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.Anthracite

                        Case rm.GetString("LBL_DualFuelAppliancesMineralAndWood").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.MineralWood

                        Case rm.GetString("LBL_ManufacturedSmokelessFuelIncCoke").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.ManufacturedSmokelessFuel

                        Case rm.GetString("LBL_Coal").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.Coal

                        Case rm.GetString("LBL_GridSuppliedElectricity").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.GridSuppliedElectricity

                        Case rm.GetString("LBL_GridDisplacedElectricity").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.GridDisplacedElectricity

                        Case rm.GetString("LBL_DistrictHeating").ToLower.StartsWith(value)
                            ft = tpdxEnums.FuelType.DistrictHeating

                    End Select

                    SetFuelType(ft)
                Else
                    ' For other clients a plain string, such as the unassigned entry, clears the
                    ' fuel source, while a ListItem is resolved against the project's fuel sources
                    ' by GUID.
                    If value Is Nothing Then Exit Property
                    If value.GetType Is GetType(String) Then
                        Chiller.FuelSource = Nothing
                    Else
                        Dim it As ListItem = CType(value, ListItem)
                        Dim src As FuelSource = Nothing
                        For Each s As FuelSource In TheProject.Plantroom.FuelSources
                            If s.GUID = it.tag.GUID Then
                                src = s
                                Exit For
                            End If
                        Next

                        ' The custom source is not yet in the project, so it is wrapped and
                        ' registered once; later picks of the same entry find it by GUID and share
                        ' it.
                        If src Is Nothing Then
                            src = New CustomFuelSource(it.tag)
                            TheProject.Plantroom.FuelSources.Add(src)
                        End If

                        Chiller.FuelSource = src
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shows the fuel source's CO2 factor in brackets, or a dash when no fuel source is set.
        ''' </summary>
        Public ReadOnly Property Carbon() As String
            Get
                If Chiller.FuelSource Is Nothing Then
                    Return "-"
                Else
                    Return "(" & Chiller.FuelSource.CO2Factor.ToString & ")"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Reuses the first project fuel source of the given type so chillers on the same fuel
        ''' share one object, creating and registering one only when none exists; Unassigned leaves
        ''' src Nothing and clears the chiller's fuel. Afterwards the selected chiller's view and
        ''' the combined curves are redrawn, since carbon depends on the fuel.
        ''' </summary>
        Private Sub SetFuelType(ByVal type As tpdxEnums.FuelType)
            Dim src As FuelSource = Nothing
            If type <> tpdxEnums.FuelType.Unassigned Then
                ' Search for an existing fuel source with matching type.
                For Each s As FuelSource In TheProject.Plantroom.FuelSources
                    If s.Type = type Then
                        src = s
                        Exit For
                    End If
                Next

                If src Is Nothing Then
                    ' Could not find a transcient fuel source.
                    src = New FuelSource(type)
                    TheProject.Plantroom.FuelSources.Add(src)
                End If
            End If

            Chiller.FuelSource = src
            frm.SelectChiller(frm.SelectedChiller)
            frm.InitCombination()
        End Sub

        ''' <summary>
        ''' Capacity is the chiller's share of total plant capacity in percent, as the column header
        ''' and the close check against 100 show.
        ''' </summary>
        Public Property Capacity() As String
            Get
                Dim out As Double = 0

                If Chiller IsNot Nothing Then
                    out = Chiller.Capacity
                End If

                Return out.ToString
            End Get
            Set(ByVal value As String)
                Dim newcap As Double = Chiller.Capacity
                ' Text that does not parse leaves the capacity unchanged; the combined curves are
                ' redrawn either way.
                If Double.TryParse(value, newcap) Then Chiller.Capacity = newcap

                frm.InitCombination()
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Row of the efficiency tree for one curve point; X is part load in percent and Y the COP.
    ''' </summary>
    Public Class ChlrEfficiencyNode
        Inherits EfficiencyNode

        Private frm As frmChillerProfileEditor

        Sub New(ByVal pt As ProfilePoint, ByVal par As frmChillerProfileEditor)
            MyBase.New(pt)
            frm = par
        End Sub

        Public Overrides Property X() As String
            Get
                Return xField.ToString
            End Get
            Set(ByVal value As String)
                Dim tmp As Double
                ' Only numeric text is stored, in both the point and the node's own copy; the
                ' refresh afterwards re-sorts the curve through SelectChiller and rebuilds the
                ' tree, so a point whose X changed moves to its sorted place.
                If Double.TryParse(value, tmp) Then
                    effPointField.X = value
                    xField = value
                End If
                frm.SelectChiller(frm.SelectedChiller)
                frm.InitCombination()
            End Set
        End Property

        Public Overrides Property Y() As String
            Get
                Return yField.ToString
            End Get
            Set(ByVal value As String)
                Dim tmp As Double
                ' Same rule as X: non-numeric text is ignored, but the views still refresh.
                If Double.TryParse(value, tmp) Then
                    effPointField.Y = value
                    yField = value
                End If
                frm.SelectChiller(frm.SelectedChiller)
                frm.InitCombination()
            End Set
        End Property

    End Class

#End Region

#Region "Properties"

    Private ReadOnly Property Chillers() As Collections.ObjectModel.Collection(Of compChillerProfile)
        Get
            Return ChillersField
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Takes the profiles to edit; the collection must hold at least one, because its first item
    ''' supplies the parent.
    ''' </summary>
    Public Sub New(ByVal chlrs As Collections.ObjectModel.Collection(Of compChillerProfile))

        ' Sets the UI culture before the controls are built so the rm.GetString lookups below
        ' resolve in the chosen language.
        Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.GetCultureInfo(OurLanguage)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' My Additions.
        grpIndividual.Text = rm.GetString("LBL_ChillerSetup")
        tcName.Header = rm.GetString("LBL_ChillerName")
        tcFuel.Header = rm.GetString("LBL_FuelSource")
        tcCap.Header = rm.GetString("LBL_PCOfTotalCap")

        ' Default fuel list for the UKBRStudio client; other clients replace it below.
        nodFuel.DropDownItems.Clear()
        nodFuel.DropDownItems.Add(rm.GetString("LBL_Unassigned"))
        nodFuel.DropDownItems.Add(rm.GetString("LBL_Biogas"))
        nodFuel.DropDownItems.Add(rm.GetString("LBL_NaturalGas"))
        nodFuel.DropDownItems.Add(rm.GetString("LBL_LPG"))
        nodFuel.DropDownItems.Add(rm.GetString("LBL_GridSuppliedElectricity"))
        lblStrategy.Text = rm.GetString("LBL_ControlStrategy")
        radSerial.Text = rm.GetString("LBL_SerialStandard")
        radParrallel.Text = rm.GetString("LBL_ParallelStandard")
        radSerialPlus.Text = rm.GetString("LBL_SerialFirstUnitOperatesAtPartLoadOtherUnitsAtFullLoadOnly")
        tpEff.Text = rm.GetString("LBL_Efficiency")
        lblInfo.Text = rm.GetString("STR_TheAboveGraphShowsTheCombinedEfficiencyChillers")
        tpCO2.Text = rm.GetString("LBL_Carbon")
        lblCarbon.Text = rm.GetString("STR_TheAboveGraphShowsTheCombinedCarbonEmissionsChillers")
        grpSelected.Text = rm.GetString("LBL_SelectedChillerNone")
        tcPL.Header = rm.GetString("LBL_PartLoadPC")
        tcEff.Header = rm.GetString("LBL_COP")
        btnOK.Text = rm.GetString("LBL_OK")
        Me.Text = rm.GetString("LBL_ChillerEditor")

        ' Guards the radio buttons set next so that checking them does not fire a recalculation.
        isInit = True

        ParentField = chlrs(0).Parent
        ChillersField = chlrs

        Select Case ParentField.Sequence
            Case tpdxEnums.BoilerControlStrategy.Serial
                radSerial.Checked = True
            Case tpdxEnums.BoilerControlStrategy.Parallel
                radParrallel.Checked = True
            Case tpdxEnums.BoilerControlStrategy.SerialPlus
                radSerialPlus.Checked = True
        End Select

        ' Outside UKBRStudio the dropdown offers the unassigned entry as a plain string followed
        ' by one ListItem per custom fuel source, which is the shape the ChillerNode FuelSource
        ' setter expects.
        If LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
            nodFuel.DropDownItems.Clear()
            nodFuel.DropDownItems.Add(rm.GetString("LBL_UnassignedNoGaps"))

            For Each f As TPD.FuelSource In CustomFuelSources
                nodFuel.DropDownItems.Add(New ListItem(f.Name, f))
            Next
        End If

        ' InitTree also runs InitCombination, so the graphs are drawn before the form shows.
        InitTree()
        isInit = False
    End Sub

    ''' <summary>
    ''' Rebuilds every tree row from the current collection order; called after any add, remove,
    ''' copy, reorder or capacity change so rows and profiles stay in step.
    ''' </summary>
    Private Sub InitTree()
        ModelField.Nodes.Clear()

        For Each chlr As compChillerProfile In Chillers
            Dim nod As New ChillerNode(chlr, imgs.Images("chlr"), Me)
            ModelField.Nodes.Add(nod)
        Next

        tvwBoilers.Model = ModelField
        tvwBoilers.Refresh()

        InitCombination()
    End Sub

    ''' <summary>
    ''' Simulates the plant at required loads of 1 to 100 percent of total capacity under the
    ''' parent's control strategy. Each step yields a combined COP point for rptGraph and a carbon
    ''' point for rptCO2, and the carbon curve is scaled afterwards so its highest point is 1.
    ''' </summary>
    Private Sub InitCombination()
        Dim IsOkay As Boolean = True

        ' Each curve is sorted by part load first because the bracketing loops below pick the last
        ' point at or below and the first point at or above the target by walking the points in
        ' order.
        For Each blr As compChillerProfile In Chillers
            blr.SortProfile()
            If blr.FuelSource Is Nothing Then IsOkay = False
        Next


        ' A single chiller without a fuel source hides the carbon chart and shows the reason
        ' instead; the curve is still computed, with a factor of 0 for that chiller.
        If Not IsOkay Then
            rptCO2.Visible = False
            lblCarbon.Text = rm.GetString("STR_CarbonEmissionsCannotBeCalculatedChillersNoFuelSource")
        Else
            rptCO2.Visible = True
            lblCarbon.Text = rm.GetString("STR_TheAboveGraphShowsTheCombinedCarbonEmissionsChillers")
        End If

        rptGraph.LocalReport.DataSources.Clear()

        ' Both reports bind the data set named ProfilePoint, so each data source carries that
        ' name.
        Dim ds1 As New Microsoft.Reporting.WinForms.ReportDataSource("ProfilePoint")
        Dim ds2 As New Microsoft.Reporting.WinForms.ReportDataSource("ProfilePoint")

        ' Plot the Combination Curve.
        Dim cmb As New Microsoft.VisualBasic.Collection
        Dim eff As New Microsoft.VisualBasic.Collection
        rptGraph.LocalReport.DataSources.Clear()
        rptCO2.LocalReport.DataSources.Clear()
        Select Case ParentField.Sequence
            ' Serial: chillers take the load in collection order, each filling its capacity before
            ' the next starts. For 60 and 40 at 80 percent, the first is asked for 133.3 percent
            ' of itself, clamped to 100, and carries 60 of the load; the second runs at (80 - 60)
            ' / 40 * 100 = 50 percent and carries 20.
            Case tpdxEnums.BoilerControlStrategy.Serial
                For requiredPL As Double = 1 To 100
                    Dim combustedFuel As Double = 0
                    Dim totalPL As Double = 0
                    Dim cbrs As New Collections.ObjectModel.Collection(Of ChlrTemp)
                    Dim ReqEff As Double

                    For Each chlr As compChillerProfile In ChillersField
                        Dim newChlr As New ChlrTemp
                        newChlr.co2 = 0

                        Dim plA As Double = totalPL
                        Dim plB As Double = totalPL + chlr.Capacity
                        ' Part load asked of this chiller, as percent of its own capacity: the
                        ' load left above what earlier chillers carry, over this chiller's slice
                        ' from plA to plB.
                        Dim plReq As Double = (requiredPL - plA) / (plB - plA) * 100
                        ' The bracket defaults to the curve's end values at 0 and 100; the loop
                        ' narrows it to the nearest points on each side of plReq, and an exact hit
                        ' gives the same point on both sides.
                        Dim pLow As New COPPoint(0, chlr.EfficiencyProfile.First.Y)
                        Dim pHigh As New COPPoint(100, chlr.EfficiencyProfile.Last.Y)

                        For Each pt As COPPoint In chlr.EfficiencyProfile
                            If pt.X <= plReq AndAlso pt.X >= pLow.X Then pLow = pt
                            If pt.X >= plReq AndAlso pt.X <= pHigh.X Then pHigh = pt
                        Next

                        ' Clamping comes after the bracket search, so above 100 percent the low
                        ' point is the last curve point and the value read is the one at 100.
                        If plReq > 100 Then plReq = 100

                        ' Dividing by 100 turns the COP into a per-percent factor; with a curve
                        ' from (0, 2) to (100, 4) and plReq 50 this gives 3 / 100 = 0.03.
                        ReqEff = (LinearInterpolation(pLow.X, pHigh.X, pLow.Y, pHigh.Y, plReq)) / 100

                        Dim actualPL As Double = plB
                        If actualPL > requiredPL Then actualPL = requiredPL

                        ' Input for this chiller's slice is its load in percent over 100, divided
                        ' by the factor: 30 percent of load at 0.03 adds 0.3 / 0.03 = 10.
                        combustedFuel += (actualPL - totalPL) / 100 / ReqEff

                        newChlr.eff = ReqEff
                        If chlr.FuelSource IsNot Nothing Then newChlr.co2 = chlr.FuelSource.CO2Factor
                        ' cap is this chiller's fraction of the required load: fully loaded it
                        ' carries Capacity / requiredPL, otherwise plReq percent of its capacity
                        ' over requiredPL, so the fractions of the running chillers sum to 1; in
                        ' the 60 and 40 example at 80 they are 0.75 and 0.25.
                        If requiredPL > plB Then
                            newChlr.cap = chlr.Capacity / requiredPL
                        Else
                            newChlr.cap = plReq / 100 * chlr.Capacity / requiredPL
                        End If

                        cbrs.Add(newChlr)

                        totalPL = plB
                        ' Once the required load falls inside this chiller's slice, the rest stay
                        ' off.
                        If requiredPL < totalPL Then Exit For
                    Next

                    ' Combined COP is load over input; for a first chiller of 60 with curve (0, 2)
                    ' to (100, 4) at 30 percent load, plReq is 50, the factor 0.03, input 10 and
                    ' the result 30 / 10 = 3.
                    Dim combinedEff As Double = requiredPL / combustedFuel

                    ' The first step also adds points at zero load so both curves start at the
                    ' left edge of the chart, repeating the 1 percent COP at 0.
                    If requiredPL = 1 Then
                        eff.Add(New ProfilePoint(0, combinedEff))
                        cmb.Add(New ProfilePoint(0, 0))
                    End If

                    eff.Add(New ProfilePoint(requiredPL, combinedEff))
                    Dim aveFactor As Double = 0
                    ' Carbon per unit of load is each chiller's load fraction times its CO2 factor
                    ' over its efficiency factor, summed; multiplying by requiredPL gives
                    ' emissions at that load before normalisation.
                    For Each b As ChlrTemp In cbrs
                        aveFactor += b.cap * b.co2 / b.eff
                    Next

                    cmb.Add(New ProfilePoint(requiredPL, requiredPL * aveFactor))
                Next

 
            ' Parallel: every chiller runs at the same part load as the plant, each weighted by
            ' its capacity share.
            Case tpdxEnums.BoilerControlStrategy.Parallel
                For requiredPL As Double = 1 To 100
                    Dim cbrs As New Collections.ObjectModel.Collection(Of ChlrTemp)
                    Dim totalPL As Double = 0

                    For Each chlr As compChillerProfile In ChillersField
                        Dim newChlr As New ChlrTemp
                        newChlr.co2 = 0
                        newChlr.cap = chlr.Capacity
                        If chlr.FuelSource IsNot Nothing Then newChlr.co2 = chlr.FuelSource.CO2Factor

                        Dim pLow As New COPPoint(0, chlr.EfficiencyProfile.First.Y)
                        Dim pHigh As New COPPoint(100, chlr.EfficiencyProfile.Last.Y)

                        For Each pt As COPPoint In chlr.EfficiencyProfile
                            If pt.X <= requiredPL AndAlso pt.X >= pLow.X Then pLow = pt
                            If pt.X >= requiredPL AndAlso pt.X <= pHigh.X Then pHigh = pt
                        Next

                        newChlr.eff = (LinearInterpolation(pLow.X, pHigh.X, pLow.Y, pHigh.Y, requiredPL)) / 100
                        cbrs.Add(newChlr)
                    Next

                    Dim combustedFuel As Double = 0
                    Dim co2 As Double = 0
                    For Each jim As ChlrTemp In cbrs
                        ' Input for each chiller is its capacity fraction over its factor; two
                        ' chillers of 50 with COP 4 give 0.5 / 0.04 twice, a total of 25, and 1 /
                        ' 25 * 100 turns that back into a combined COP of 4.
                        combustedFuel += jim.cap / 100 / jim.eff
                        co2 += (jim.cap / 100) * jim.co2 / jim.eff
                    Next

                    combustedFuel = 1 / combustedFuel * 100
                    If requiredPL = 1 Then
                        eff.Add(New ProfilePoint(0, combustedFuel))
                        cmb.Add(New ProfilePoint(0, 0))
                    End If

                    eff.Add(New ProfilePoint(requiredPL, combustedFuel))
                    cmb.Add(New ProfilePoint(requiredPL, requiredPL * co2))
                Next

            ' SerialPlus: the first chiller modulates, and every other one runs only at full load.
            Case tpdxEnums.BoilerControlStrategy.SerialPlus
                Dim FirstPL As Double = 0

                ' Caps every other chiller's capacity at the first chiller's and writes the lower
                ' value back to the profile, so this changes the edited data, not just the
                ' calculation.
                For Each chlr As compChillerProfile In ChillersField
                    If chlr Is ChillersField.First Then
                        FirstPL = chlr.Capacity
                    Else
                        If chlr.Capacity > FirstPL Then chlr.Capacity = FirstPL
                    End If
                Next

                For requiredPL As Double = 1 To 100
                    Dim combustedFuel As Double = 0
                    Dim cbrs As New Collections.ObjectModel.Collection(Of ChlrTemp)
                    Dim reqPartLoad As Double = requiredPL

                    ' Walks the full-load chillers in order, switching each on while the remaining
                    ' load is at least its capacity; the first that does not fit ends the walk,
                    ' even if a later, smaller one would fit. With 40, 30 and 30 at 70, both 30s
                    ' run and the first chiller takes the remaining 10, which is 25 percent of its
                    ' own capacity.
                    For Each chlr As compChillerProfile In ChillersField
                        If chlr Is ChillersField.First Then Continue For

                        If reqPartLoad < chlr.Capacity Then Exit For

                        Dim newChlr As New ChlrTemp
                        newChlr.cap = chlr.Capacity
                        ' Full-load chillers use the COP of their last curve point.
                        newChlr.eff = chlr.EfficiencyProfile.Last.Y / 100
                        If chlr.FuelSource IsNot Nothing Then newChlr.co2 = chlr.FuelSource.CO2Factor
                        reqPartLoad -= chlr.Capacity

                        combustedFuel += chlr.Capacity / 100 / (chlr.EfficiencyProfile.Last.Y / 100)
                        cbrs.Add(newChlr)
                    Next

                    Dim chlr1 As compChillerProfile = ChillersField.First

                    Dim n As New ChlrTemp
                    n.cap = reqPartLoad

                    If chlr1.FuelSource IsNot Nothing Then n.co2 = chlr1.FuelSource.CO2Factor
                    ' Remaining load as percent of the first chiller's capacity; above 100 it is
                    ' clamped after the bracket search for the efficiency lookup only, while n.cap
                    ' keeps the full remainder.
                    Dim ReqPartLoad1 As Double = reqPartLoad / chlr1.Capacity * 100

                    Dim pLow As New COPPoint(0, chlr1.EfficiencyProfile.First.Y)
                    Dim pHigh As New COPPoint(100, chlr1.EfficiencyProfile.Last.Y)

                    For Each pt As COPPoint In chlr1.EfficiencyProfile
                        If pt.X <= ReqPartLoad1 AndAlso pt.X >= pLow.X Then pLow = pt
                        If pt.X >= ReqPartLoad1 AndAlso pt.X <= pHigh.X Then pHigh = pt
                    Next

                    If ReqPartLoad1 > 100 Then ReqPartLoad1 = 100

                    Dim fpEff As Double = (LinearInterpolation(pLow.X, pHigh.X, pLow.Y, pHigh.Y, ReqPartLoad1)) / 100

                    n.eff = fpEff

                    cbrs.Add(n)
                    combustedFuel += reqPartLoad / 100 / fpEff

                    ' Combined COP as in the serial case: total load over total input.
                    Dim aveEff As Double = requiredPL / combustedFuel

                    If requiredPL = 1 Then
                        eff.Add(New ProfilePoint(0, aveEff))
                        cmb.Add(New ProfilePoint(0, 0))
                    End If

                    eff.Add(New ProfilePoint(requiredPL, aveEff))

                    ' Here cap already holds load in percent rather than a fraction, so the sum
                    ' needs no multiplication by requiredPL to match the scale of the other
                    ' strategies.
                    Dim aveFactor As Double = 0
                    For Each b As ChlrTemp In cbrs
                        aveFactor += b.cap * b.co2 / b.eff
                    Next

                    cmb.Add(New ProfilePoint(requiredPL, aveFactor))
                Next

        End Select

        ' Normalise the Combination.
        Dim normConstant As Double = 0
        ' Scales the carbon curve so its highest value becomes 1; the efficiency curve keeps its
        ' absolute COP values.
        For Each pt As ProfilePoint In cmb
            If pt.Y > normConstant Then normConstant = pt.Y
        Next

        For Each pt As ProfilePoint In cmb
            pt.Y /= normConstant
        Next

        ds1.Value = eff
        ds2.Value = cmb

        ' rptCO2 receives isEfficiency set to False, while rptGraph is given an empty parameter
        ' list.
        Dim rpp As New Microsoft.Reporting.WinForms.ReportParameter("isEfficiency", False)
        Dim rpl As New List(Of Microsoft.Reporting.WinForms.ReportParameter)
        Dim rpl1 As New List(Of Microsoft.Reporting.WinForms.ReportParameter)

        rpl1.Add(rpp)
        rptGraph.LocalReport.SetParameters(rpl)
        rptCO2.LocalReport.SetParameters(rpl1)

        rptGraph.LocalReport.DataSources.Add(ds1)
        rptGraph.RefreshReport()

        rptCO2.LocalReport.DataSources.Add(ds2)
        rptCO2.RefreshReport()
    End Sub

    ''' <summary>
    ''' Straight-line value at x between (x0, y0) and (x1, y1); the endpoint checks return early, so
    ''' a bracket whose two points coincide gives its Y without dividing by zero. For (0, 2) and
    ''' (100, 4) at 50: (50 * 4 + 50 * 2) / 100 = 3.
    ''' </summary>
    Public Function LinearInterpolation(ByVal x0 As Double, ByVal x1 As Double, ByVal y0 As Double, ByVal y1 As Double, ByVal x As Double) As Double
        Dim out As Double = 0

        If x = x0 Then
            Return y0
        End If

        If x = x1 Then
            Return y1
        End If

        out = ((x - x0) * y1 + (x1 - x) * y0) / (x1 - x0)
        Return out
    End Function

    ''' <summary>
    ''' New profiles go to the end of the list, so in the serial strategies they run last.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Chillers.Add(New compChillerProfile(ParentField, False))
        InitTree()
    End Sub

    ''' <summary>
    ''' Removing every profile leaves one new default profile, keeping the list non-empty for the
    ''' First lookups in InitCombination and the constructor's use of the first item.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        For Each tn As TreeNodeAdv In tvwBoilers.SelectedNodes
            ' Each tree node's Tag is the ChillerNode, whose own Tag is the profile.
            Dim blr As compChillerProfile = CType(tn.Tag.Tag, compChillerProfile)
            Chillers.Remove(blr)
        Next

        If Chillers.Count = 0 Then Chillers.Add(New compChillerProfile(ParentField, False))
        InitTree()
    End Sub

    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        For Each tn As TreeNodeAdv In tvwBoilers.SelectedNodes
            Dim blr As compChillerProfile = CType(tn.Tag.Tag, compChillerProfile)
            ' Copies are appended after all existing profiles.
            Chillers.Add(CType(blr.Clone(Nothing, Nothing, Nothing, Nothing), compChillerProfile))
        Next

        InitTree()
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Chillers.Clear()
        Chillers.Add(New compChillerProfile(ParentField, False))
        InitTree()
    End Sub

    Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        If Chillers.Count = 1 Then Exit Sub

        If tvwBoilers.SelectedNode Is Nothing Then Exit Sub
        Dim blr As compChillerProfile = CType(tvwBoilers.SelectedNode.Tag.Tag, compChillerProfile)
        Dim pos As Integer = Chillers.IndexOf(blr)

        ' The top profile stays put; otherwise it is taken out and reinserted one place earlier,
        ' then the tree is rebuilt and the profile reselected so the selection follows it.
        If pos - 1 < 0 Then Exit Sub
        Chillers.Remove(blr)
        Chillers.Insert(pos - 1, blr)

        InitTree()
        SelectChiller(blr)
    End Sub

    Private Sub btnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        If Chillers.Count = 1 Then Exit Sub

        If tvwBoilers.SelectedNode Is Nothing Then Exit Sub
        Dim blr As compChillerProfile = CType(tvwBoilers.SelectedNode.Tag.Tag, compChillerProfile)
        Dim pos As Integer = Chillers.IndexOf(blr)

        ' The bottom profile stays put; otherwise it moves one place later.
        If pos + 1 >= Chillers.Count Then Exit Sub
        Chillers.Remove(blr)
        Chillers.Insert(pos + 1, blr)

        InitTree()
        SelectChiller(blr)
    End Sub

    ''' <summary>
    ''' Makes chlr the selected profile, highlights its row, and rebuilds the point tree and the
    ''' single-chiller graph from its curve after sorting it, so edits made through
    ''' ChlrEfficiencyNode appear in part-load order.
    ''' </summary>
    Private Sub SelectChiller(ByVal chlr As compChillerProfile)
        SelectedChiller = chlr
        grpSelected.Text = String.Format(rm.GetString("FMT_SelectedChiller"), chlr.Name)

        ' Rows are matched by reference to the profile held in the node's Tag.
        For Each nod As TreeNodeAdv In tvwBoilers.Root.Children
            If nod.Tag.tag Is chlr Then
                tvwBoilers.SelectedNode = nod
                Exit For
            End If
        Next

        EffModel.Nodes.Clear()
        rptSelected.LocalReport.DataSources.Clear()
        Dim ds As New Microsoft.Reporting.WinForms.ReportDataSource("ProfilePoint")

        Dim eff As New Microsoft.VisualBasic.Collection

        If chlr IsNot Nothing Then
            chlr.SortProfile()
            For Each pt As COPPoint In chlr.EfficiencyProfile
                EffModel.Nodes.Add(New ChlrEfficiencyNode(pt, Me))
                eff.Add(pt)
            Next
        End If

        tvwEff.Model = EffModel

        ds.Value = eff

        rptSelected.LocalReport.DataSources.Add(ds)
        rptSelected.RefreshReport()
    End Sub

    ''' <summary>
    ''' Gives each profile the same share; three chillers get 100 / 3 = 33.33 percent each.
    ''' </summary>
    Private Sub btnEqualCap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEqualCap.Click
        For Each nod As ChillerNode In ModelField.Nodes
            Dim bp As compChillerProfile = CType(nod.Tag, compChillerProfile)
            bp.Capacity = 100 / ModelField.Nodes.Count
        Next

        InitTree()
    End Sub

    Private Sub radSerial_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radSerial.CheckedChanged, radParrallel.CheckedChanged, radSerialPlus.CheckedChanged
        If isInit Then Exit Sub

        Dim rad As RadioButton = CType(sender, RadioButton)
        If Not rad.Checked Then Exit Sub

        Select Case True
            Case radSerial.Checked
                ParentField.Sequence = tpdxEnums.BoilerControlStrategy.Serial
            Case radParrallel.Checked
                ParentField.Sequence = tpdxEnums.BoilerControlStrategy.Parallel
            Case radSerialPlus.Checked
                ParentField.Sequence = tpdxEnums.BoilerControlStrategy.SerialPlus
        End Select

        InitCombination()
    End Sub

    ''' <summary>
    ''' Rescales capacities to sum to 100 while keeping their ratios: 30, 30 and 60 sum to 120 and
    ''' become 25, 25 and 50. aveCap holds the sum, not an average.
    ''' </summary>
    Private Sub btnNormaliseCap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNormaliseCap.Click
        Dim aveCap As Double = 0
        For Each nod As ChillerNode In ModelField.Nodes
            Dim bp As compChillerProfile = CType(nod.Tag, compChillerProfile)
            aveCap += bp.Capacity
        Next

        For Each nod As ChillerNode In ModelField.Nodes
            Dim bp As compChillerProfile = CType(nod.Tag, compChillerProfile)
            bp.Capacity = bp.Capacity / aveCap * 100
        Next

        InitTree()
    End Sub

    ''' <summary>
    ''' Blocks closing until every profile has a positive capacity and a curve with positive COP,
    ''' part loads from 0 to 100 and no repeated part load; it then checks the capacity total and
    ''' pads each curve to span 0 to 100.
    ''' </summary>
    Private Sub frmBoilerEditor_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim realTotal As Decimal
        Dim idealTotal As Double = 0

        ' Scan for capacities which are equal to 0.
        For Each nod As ChillerNode In ModelField.Nodes
            Dim bp As compChillerProfile = CType(nod.Tag, compChillerProfile)
            If bp.Capacity <= 0 Then
                MsgBox(rm.GetString("LBL_ChillerCapacityMustBeGreaterThan0"), MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
                e.Cancel = True
                Exit Sub
            End If

            For Each pt As COPPoint In bp.EfficiencyProfile
                If pt.Y <= 0 Then
                    MsgBox(rm.GetString("LBL_COPMustBeGreaterThan0"), MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
                    e.Cancel = True
                    Exit Sub
                End If

                If pt.X < 0 Then
                    MsgBox(rm.GetString("LBL_PartLoadMustBeNoLessThan0"), MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
                    e.Cancel = True
                    Exit Sub
                End If

                If pt.X > 100 Then
                    MsgBox(rm.GetString("LBL_PartLoadMustBeNoGreaterThan100"), MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
                    e.Cancel = True
                    Exit Sub
                End If
            Next

            ' Duplicates are found by comparing each point with the one before it, which catches
            ' all repeats only while the curve is sorted, as SelectChiller and InitCombination
            ' leave it.
            Dim lastPartLoad As Double = -1
            For Each pt As COPPoint In bp.EfficiencyProfile
                If pt.X = lastPartLoad Then
                    MsgBox(rm.GetString("LBL_CannotHaveTwoPointsAtTheSamePartLoad"), MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
                    e.Cancel = True
                    Exit Sub
                End If
                lastPartLoad = pt.X
            Next
        Next

        For Each nod As ChillerNode In ModelField.Nodes
            Dim bp As compChillerProfile = CType(nod.Tag, compChillerProfile)
            idealTotal += bp.Capacity
        Next

        ' Rounding to three decimals lets equal shares pass: three of 33.3333 sum to 99.9999,
        ' which rounds to 100.000.
        realTotal = idealTotal
        realTotal = Decimal.Round(realTotal, 3)
        If CDbl(realTotal) <> 100 Then
            ' Yes rescales in the same way as btnNormaliseCap; No cancels the close so the user
            ' can adjust.
            If MsgBox(rm.GetString("STR_TotalCapacityIsNot100PCAutoNormaliseCapacities"), MsgBoxStyle.YesNo, rm.GetString("LBL_Error")) = MsgBoxResult.Yes Then
                For Each nod As ChillerNode In ModelField.Nodes
                    Dim bp As compChillerProfile = CType(nod.Tag, compChillerProfile)
                    bp.Capacity = bp.Capacity / idealTotal * 100
                Next

            Else
                e.Cancel = True
            End If
        End If

        ' Extends each curve flat to the ends: a curve starting at 20 percent gets (0, COP at 20)
        ' inserted before it, and one ending at 80 gets (100, COP at 80) appended. This runs
        ' whether or not the No answer above cancelled the close.
        For Each chlr As compChillerProfile In Chillers
            If chlr.EfficiencyProfile.First.X > 0 Then
                Dim theY As Double = chlr.EfficiencyProfile.First.Y
                chlr.EfficiencyProfile.Insert(0, New COPPoint(0, theY))
            End If

            If chlr.EfficiencyProfile.Last.X < 100 Then
                Dim theY As Double = chlr.EfficiencyProfile.Last.Y
                chlr.EfficiencyProfile.Add(New COPPoint(100, theY))
            End If

        Next
    End Sub

    ''' <summary>
    ''' One tooltip handler for all toolbar buttons, picking the text by which button raised the
    ''' hover.
    ''' </summary>
    Private Sub btnAdd_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNormaliseCap.MouseHover, btnEqualCap.MouseHover, btnMoveDown.MouseHover, btnMoveUp.MouseHover, btnClear.MouseHover, btnCopy.MouseHover, btnRemove.MouseHover, btnAdd.MouseHover, btnPtClear.MouseHover, btnPtDel.MouseHover, btnPtAdd.MouseHover
        Dim msg As String = ""

        Select Case True
            Case sender Is btnAdd
                msg = rm.GetString("LBL_AddAChillerProfile")

            Case sender Is btnClear
                msg = rm.GetString("LBL_ClearProfiles")

            Case sender Is btnCopy
                msg = rm.GetString("LBL_DuplicateProfile")

            Case sender Is btnEqualCap
                msg = rm.GetString("LBL_EqualiseCapacities")

            Case sender Is btnMoveDown
                msg = rm.GetString("LBL_MoveProfileDown")

            Case sender Is btnMoveUp
                msg = rm.GetString("LBL_MoveProfileUp")

            Case sender Is btnNormaliseCap
                msg = rm.GetString("LBL_NormaliseCapacities")

            Case sender Is btnRemove
                msg = rm.GetString("LBL_RemoveProfile")

            Case sender Is btnPtAdd
                msg = rm.GetString("LBL_AddEfficiencyPoint")

            Case sender Is btnPtDel
                msg = rm.GetString("LBL_DeleteEfficiencyPoint")

            Case sender Is btnPtClear
                msg = rm.GetString("LBL_ClearEfficiencyPoints")

        End Select

        ttBoilerEditor.Show(msg, sender)
    End Sub

    ''' <summary>
    ''' Only a non-empty selection changes SelectedChiller; clearing the selection keeps the
    ''' previous one, and the settings group is enabled whenever SelectedChiller is set.
    ''' </summary>
    Private Sub tvwBoilers_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwBoilers.SelectionChanged
        Dim chlr As compChillerProfile = Nothing

        If tvwBoilers.SelectedNode IsNot Nothing Then
            Dim cn As ChillerNode = CType(tvwBoilers.SelectedNode.Tag, ChillerNode)
            SelectChiller(cn.Chiller)
        End If

        If SelectedChiller Is Nothing Then
            grpSelected.Enabled = False
        Else
            grpSelected.Enabled = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' New points start at 100 percent part load with a COP of 2; sorting keeps the curve in order
    ''' for the bracketing searches.
    ''' </summary>
    Private Sub btnPtAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPtAdd.Click
        If SelectedChiller Is Nothing Then Exit Sub

        SelectedChiller.EfficiencyProfile.Add(New COPPoint(100, 2))
        SelectedChiller.SortProfile()
        SelectChiller(SelectedChiller)
        InitCombination()
    End Sub

    Private Sub btnPtDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPtDel.Click
        If SelectedChiller Is Nothing Then Exit Sub
        If tvwEff.SelectedNode Is Nothing Then Exit Sub

        ' A curve keeps at least one point, because InitCombination and the close check read its
        ' First and Last.
        If tvwEff.ItemCount = 1 Then
            MsgBox(rm.GetString("LBL_YouMayNotDeleteTheLastEfficiencyItem"), MsgBoxStyle.OkOnly, rm.GetString("LBL_Error"))
            InitCombination()
            Exit Sub
        End If

        ' The node's Tag holds the EfficiencyNode, whose ThePoint is removed from the selected
        ' chiller's curve before both views are redrawn.
        Dim nod As EfficiencyNode = CType(tvwEff.SelectedNode.Tag, EfficiencyNode)
        SelectedChiller.EfficiencyProfile.Remove(nod.ThePoint)
        SelectChiller(SelectedChiller)
        InitCombination()
    End Sub

    ''' <summary>
    ''' Resets the curve to a flat COP of 2 from 0 to 100 percent part load.
    ''' </summary>
    Private Sub btnPtClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPtClear.Click
        If SelectedChiller Is Nothing Then Exit Sub
        SelectedChiller.EfficiencyProfile.Clear()
        SelectedChiller.EfficiencyProfile.Add(New COPPoint(0, 2))
        SelectedChiller.EfficiencyProfile.Add(New COPPoint(100, 2))
        SelectedChiller.SortProfile()
        SelectChiller(SelectedChiller)
        InitCombination()
    End Sub

    ''' <summary>
    ''' Redraws the selected chiller's views and the combined curves without changing any data.
    ''' </summary>
    Private Sub btnChartRef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SelectChiller(SelectedChiller)
        InitCombination()
    End Sub

    ''' <summary>
    ''' Closing runs the FormClosing checks, which can cancel it.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
