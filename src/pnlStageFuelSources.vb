' Lets the user assign plantroom equipment (electric groups, fuel groups, PV panels and turbines,
' CHP units, boiler and chiller profiles, heat pumps, dry coolers, cooling towers, water-source
' chillers and pumps) to fuel sources, using two trees: unassigned components and fuel sources
' with their assigned components beneath them. InitTrees rebuilds both tree models from the
' project's plantroom each time it runs. Drag-drop, menu and button handlers write FuelSource or
' ElecSource straight onto the model objects and then rebuild, so the trees are always a view of
' the project rather than separate state. Under the UKBRStudio launch client, missing default
' sources are created and assigned automatically during the rebuild. ValidatePage reruns
' Initialise and then enforces the assignment, chiller, naming, type and library rules before the
' page can be left.
Imports System.Collections.ObjectModel
Imports EDSL.Controls.Tree
Imports TPDx.tpdxEnums

Partial Public Class pnlStageFuelSources
    Inherits pnlBase

    ''' <summary>
    ''' Model behind the unassigned-components tree. InitTrees clears and refills it on every
    ''' rebuild, and ValidatePage treats any node left in it as an unassigned component.
    ''' </summary>
    Dim componentModelField As New TreeModel
    ''' <summary>
    ''' Model behind the fuel-source tree. Its top-level nodes are fuel-source FuelNodes built with
    ''' IsCircuit True, and the components assigned to each source hang beneath them as non-circuit
    ''' FuelNodes.
    ''' </summary>
    Dim circuitModelField As New TreeModel
    ''' <summary>
    ''' Records which tree a drag started from. The ItemDrag handlers set it, tvwSystems_DragDrop
    ''' uses it to choose how to gather the dragged nodes, and tvwZones_DragEnter accepts a drop
    ''' only when it is tvwCircuits.
    ''' </summary>
    Dim dragSource As TreeViewAdv
    ''' <summary>
    ''' Holds the fuel source that owns the current selection in the fuel-source tree. It is written
    ''' only through SelectSource.
    ''' </summary>
    Dim selectedSource As FuelSource
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager()

    Public Sub New()
        ' The UI culture is set first because ResourceManager.GetString without a culture argument
        ' resolves against CurrentUICulture, so every rm.GetString call below and elsewhere on
        ' this thread returns text in the project's chosen language.
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.GetCultureInfo(tpdxGlobals.OurLanguage())
        InitializeComponent()

        ' The designer captions are overwritten with localised strings. The same key can serve
        ' several controls, for example LBL_Expand is used for both the components button text and
        ' the fuel-source tooltip.
        grpComponents.Text = rm.GetString("LBL_UnassignedComponents")
        tvwComponents.Text = rm.GetString("LBL_UnassignedComponents")
        tcComps.Header = rm.GetString("LBL_Components")
        btnExpandComps.Text = rm.GetString("LBL_Expand")
        btnCollapseComps.Text = rm.GetString("LBL_Collapse")
        btnRefreshComps.Text = rm.GetString("LBL_Refresh")
        grpCircuits.Text = rm.GetString("LBL_FuelSources")
        btnNewCirc.ToolTipText = rm.GetString("LBL_AddAFuelSource")
        btnRemCirc.ToolTipText = rm.GetString("LBL_RemoveFuelSource")
        btnCircExpand.ToolTipText = rm.GetString("LBL_Expand")
        btnCircCollapse.ToolTipText = rm.GetString("LBL_Collapse")
        btnCircRefresh.ToolTipText = rm.GetString("LBL_Refresh")
        tvwCircuits.Text = rm.GetString("LBL_Systems")
        tcCircName.Header = rm.GetString("LBL_SourceName")
        tcCircType.Header = rm.GetString("LBL_Type")
        tcCO2.Header = rm.GetString("LBL_CO2FactorKGKWH")
        BiomassToolStripMenuItem.Text = rm.GetString("LBL_Biomass")
        BiogasToolStripMenuItem.Text = rm.GetString("LBL_Biogas")
        WasteHeatToolStripMenuItem.Text = rm.GetString("LBL_WasteHeat")
        NaturalGasToolStripMenuItem.Text = rm.GetString("LBL_NaturalGas")
        DualFuelAppliancesMineralWoodToolStripMenuItem.Text = rm.GetString("LBL_DualFuelAppliancesMineralAndWood")
        LPGToolStripMenuItem.Text = rm.GetString("LBL_LPG")
        FuelOilToolStripMenuItem.Text = rm.GetString("LBL_FuelOil")
        AnthraciteToolStripMenuItem.Text = rm.GetString("LBL_Anthracite")
        ManufacturedSmokelessFuelincCokeToolStripMenuItem.Text = rm.GetString("LBL_ManufacturedSmokelessFuelIncCoke")
        CoalToolStripMenuItem.Text = rm.GetString("LBL_Coal")
        GridSuppliedElectricityToolStripMenuItem.Text = rm.GetString("LBL_GridSuppliedElectricity")
        GridDisplacedElectricityToolStripMenuItem.Text = rm.GetString("LBL_GridDisplacedElectricity")
        DistrictHeatingToolStripMenuItem.Text = rm.GetString("LBL_DistrictHeating")
        CustomToolStripMenuItem.Text = rm.GetString("LBL_Custom")
        UnassignToolStripMenuItem.Text = rm.GetString("LBL_Unassign")
        btnRemoveSystem.Text = rm.GetString("LBL_Remove")
        RemoveToolStripMenuItem.Text = rm.GetString("LBL_Remove")
    End Sub

    ''' <summary>
    ''' Prepares the page each time it is shown and also from ValidatePage. It picks the context
    ''' menu for the launch client, builds the custom-source menu once, enables the Custom type only
    ''' outside UKBRStudio, rebuilds both trees and then selects the first fuel source if nothing is
    ''' selected. It always returns True.
    ''' </summary>
    Public Overrides Function Initialise() As Boolean
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.Systems Then
            ' For the Systems client, the fuel-source tree uses mnuCustom, which carries one entry
            ' for each custom library source in addition to its fixed items.
            tvwCircuits.ContextMenuStrip = mnuCustom

            'build custom list
            If tpdxGlobals.CustomPopulated Then
                'do nothing
            Else
                'clear custom bits
                For i = mnuCustom.Items.Count - 1 To 0 Step -1
                    ' Entries with a Tag are custom sources added by an earlier pass, while the
                    ' untagged entries are the fixed designer items and are kept. The loop runs
                    ' backwards so that each RemoveAt shifts only items that have already been
                    ' visited.
                    If mnuCustom.Items.Item(i).Tag Is Nothing Then
                        'do nothing
                    Else
                        mnuCustom.Items.RemoveAt(i)
                    End If
                Next
                ' Each custom library source becomes a menu entry that keeps the source in Tag for
                ' CustomContextMenu_Click. Inserting at the separator's current index keeps the
                ' list in order. For example, with the separator at index 3 the first source goes
                ' to 3 and pushes the separator to 4, and the second source then goes to 4.
                For Each source As TPD.FuelSource In tpdxGlobals.CustomFuelSources
                    'add in new button
                    Dim btn As New ToolStripMenuItem
                    btn.Name = source.Name
                    btn.Text = source.Name
                    btn.Tag = source
                    AddHandler btn.Click, AddressOf CustomContextMenu_Click
                    mnuCustom.Items.Insert(mnuCustom.Items.IndexOf(ToolStripSeparator2), btn)
                Next
                ' Once this global flag is set, later Initialise calls, including the one made by
                ' every ValidatePage, skip the rebuild and leave the existing custom entries in
                ' place.
                tpdxGlobals.CustomPopulated = True
            End If

        Else
            tvwCircuits.ContextMenuStrip = mnuCircuits
        End If

        ' ok is True only under UKBRStudio, so the Custom fuel type menu item is disabled there
        ' and enabled for every other client.
        Dim ok As Boolean = False
        If tpdxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
            ok = True
        End If
        CustomToolStripMenuItem.Enabled = Not ok

        ' Clears the remembered source before the trees are rebuilt, because the nodes it came
        ' from are about to be discarded.
        SelectSource(Nothing)

        InitTrees()


        'should add / select Source1 circuit (if exists)
        Try
            ' Children(0) throws when the plantroom has no fuel sources, and the Catch below turns
            ' that into a no-op, so an empty project simply starts with no selection.
            If tvwCircuits.SelectedNode Is Nothing Then
                tvwCircuits.SelectedNode = tvwCircuits.Root.Children(0)

            Else
                'already something selected, so leave it alone
            End If

        Catch ex As Exception
            'Source1 doens't exist, do nothing

        End Try


        Return True

    End Function
    ''' <summary>
    ''' Rebuilds both trees from the plantroom. Fuel sources are added first so that dict holds a
    ''' node for every source before any group, renewable or component looks up its source. Under
    ''' UKBRStudio this pass also creates default sources and writes default assignments back into
    ''' the project, so running it changes the model and does not only display it.
    ''' </summary>
    Private Sub InitTrees()
        componentModelField.Nodes.Clear()
        circuitModelField.Nodes.Clear()

        ' Maps each FuelSource to its node in the fuel-source tree. dict(x) raises
        ' KeyNotFoundException when a component points at a source that is not in the plantroom
        ' list, and ArgumentNullException when x is Nothing. The component loops rely on these
        ' exceptions to push such components to the unassigned tree.
        Dim dict As New Dictionary(Of FuelSource, FuelNode)

        'so circuits treeview are
        '-Fuel sources
        '--Boilers
        '--Pumps
        '--electric groups

        'add fuel sources
        For Each fuelsrc As FuelSource In tpdxGlobals.TheProject.Plantroom.FuelSources
            ' True marks this as a source row. SetCircuitType then replaces both the node text and
            ' the source's own Name with the localised label for its type unless the type is
            ' Imported, so a NaturalGas source named "Main gas" is renamed to the LBL_NaturalGas
            ' text on every rebuild.
            Dim fn As New FuelNode(True, fuelsrc.Name, imgs.Images.Item("fuelsrc"), fuelsrc)
            fn.SetCircuitType(fuelsrc.Type, fuelsrc.CO2Factor)

            circuitModelField.Nodes.Add(fn)
            dict.Add(fuelsrc, fn)
        Next

        'add lose exec groups to unassigned add to source
        For Each elgrp As ElecGroup In tpdxGlobals.TheProject.Plantroom.ElectricGroups
            ' Groups flagged AlreadyExported are skipped completely and appear in neither tree, so
            ' they cannot be moved from this page.
            If elgrp.AlreadyExported Then
                'nothing
            Else
                Dim fn As New FuelNode(False, elgrp.Name, imgs.Images.Item("elec"), elgrp)
                ' An electric group with no source goes to the unassigned tree, except under
                ' UKBRStudio, where it is attached to a Grid Supplied Electricity source that is
                ' found or created here.
                If elgrp.FuelSource Is Nothing Then
                    If tpdxGlobals.LaunchClient = LaunchClientType.UKBRStudio Then
                        Dim src As FuelSource = Nothing
                        ' There is no Exit For, so when several grid-supplied sources exist the
                        ' last one in the plantroom list is used.
                        For Each nsrc As FuelSource In tpdxGlobals.TheProject.Plantroom.FuelSources
                            If nsrc.Type = FuelType.GridSuppliedElectricity Then
                                src = nsrc
                            End If
                        Next
                        ' A newly created default source is added to the plantroom, the tree and
                        ' dict together, so the lookup on the following lines succeeds and later
                        ' groups find it in the plantroom scan instead of creating another one.
                        If src Is Nothing Then
                            src = New FuelSource
                            src.Name = rm.GetString("LBL_GridSuppliedElectricity")
                            src.Type = FuelType.GridSuppliedElectricity
                            tpdxGlobals.TheProject.Plantroom.FuelSources.Add(src)

                            'add to active circuits
                            Dim nfn As New FuelNode(True, src.Name, imgs.Images.Item("fuelsrc"), src)
                            nfn.SetCircuitType(src.Type, src.CO2Factor)
                            circuitModelField.Nodes.Add(nfn)
                            dict.Add(src, nfn)
                        End If
                        elgrp.FuelSource = src
                        dict(elgrp.FuelSource).Nodes.Add(fn)
                    Else
                        componentModelField.Nodes.Add(fn)
                    End If
                Else
                    dict(elgrp.FuelSource).Nodes.Add(fn)
                End If
            End If
        Next

        'and fuel group under boilers group
        For Each fulgrp As FuelGroup In tpdxGlobals.TheProject.Plantroom.FuelGroups
            If fulgrp.AlreadyExported Then
                'nothing
            Else
                Dim fn As New FuelNode(False, fulgrp.Name, imgs.Images.Item("blr"), fulgrp)
                If fulgrp.FuelSource Is Nothing Then
                    If tpdxGlobals.LaunchClient = LaunchClientType.UKBRStudio Then
                        Dim src As FuelSource = Nothing
                        ' There is no Exit For, so if there are several natural gas sources the
                        ' last one in the list wins. Natural Gas is created only when the
                        ' plantroom has no natural gas source.
                        For Each nsrc As FuelSource In tpdxGlobals.TheProject.Plantroom.FuelSources
                            If nsrc.Type = FuelType.NaturalGas Then
                                src = nsrc
                            End If
                        Next
                        If src Is Nothing Then
                            src = New FuelSource
                            src.Name = rm.GetString("LBL_NaturalGas")
                            src.Type = FuelType.NaturalGas
                            tpdxGlobals.TheProject.Plantroom.FuelSources.Add(src)

                            'add to active circuits
                            Dim nfn As New FuelNode(True, src.Name, imgs.Images.Item("fuelsrc"), src)
                            nfn.SetCircuitType(src.Type, src.CO2Factor)
                            circuitModelField.Nodes.Add(nfn)
                            dict.Add(src, nfn)
                        End If
                        fulgrp.FuelSource = src
                        dict(fulgrp.FuelSource).Nodes.Add(fn)
                    Else
                        componentModelField.Nodes.Add(fn)
                    End If

                Else
                    dict(fulgrp.FuelSource).Nodes.Add(fn)
                End If
            End If
        Next

        'add renewable sources
        For Each r As Renewable In tpdxGlobals.TheProject.Plantroom.Renewables
            ' Only PV panels and turbines get a node, and their names come from format strings
            ' with r.Name filled in. SHW renewables leave fn as Nothing and are skipped by the
            ' check below, so they appear in neither tree.
            Dim fn As FuelNode = Nothing
            Dim pvsrc As FuelSource = Nothing
            Select Case r.Type
                Case RenewableType.PV
                    Dim pv As PVPanel = r
                    pvsrc = pv.FuelSource
                    fn = New FuelNode(False, String.Format(rm.GetString("FMT_PVPanelName"), r.Name), imgs.Images.Item("elec"), r)
                Case RenewableType.SHW
                Case RenewableType.Turbine
                    Dim turb As Turbine = r
                    pvsrc = turb.FuelSource
                    fn = New FuelNode(False, String.Format(rm.GetString("FMT_TurbineName"), r.Name), imgs.Images.Item("elec"), r)
            End Select
            If Not fn Is Nothing Then
                If pvsrc Is Nothing Then
                    ' Under UKBRStudio an unassigned PV panel or turbine is given the last Grid
                    ' Displaced Electricity source in the list, and one is created if none exists.
                    If tpdxGlobals.LaunchClient = LaunchClientType.UKBRStudio Then
                        'grid displaced electricity
                        For Each newsrc As FuelSource In tpdxGlobals.TheProject.Plantroom.FuelSources
                            If newsrc.Type = FuelType.GridDisplacedElectricity Then
                                pvsrc = newsrc
                            End If
                        Next
                        If pvsrc Is Nothing Then
                            pvsrc = New FuelSource
                            pvsrc.Name = rm.GetString("LBL_GridDisplacedElectricity")
                            pvsrc.Type = FuelType.GridDisplacedElectricity
                            tpdxGlobals.TheProject.Plantroom.FuelSources.Add(pvsrc)

                            'add to active circuits
                            Dim nfn As New FuelNode(True, pvsrc.Name, imgs.Images.Item("fuelsrc"), pvsrc)
                            nfn.SetCircuitType(pvsrc.Type, pvsrc.CO2Factor)
                            circuitModelField.Nodes.Add(nfn)
                            dict.Add(pvsrc, nfn)
                        End If
                        ' Tag is typed Object, so this is a late-bound write of the FuelSource
                        ' property on the PVPanel or Turbine.
                        fn.Tag.FuelSource = pvsrc
                        dict(pvsrc).Nodes.Add(fn)
                    Else
                        ' Other clients look for an existing source whose name contains the
                        ' localised "Displaced" label. Both sides are lowercased, so the match
                        ' ignores case, and the first match wins.
                        For Each newsrc As FuelSource In tpdxGlobals.TheProject.Plantroom.FuelSources
                            If newsrc.Name.ToLower.Contains(LCase(rm.GetString("LBL_Displaced"))) Then
                                pvsrc = newsrc
                                Exit For
                            End If
                        Next
                        If pvsrc Is Nothing Then
                            'try the custom fuel sources as default is that instead
                            For Each newsrc As TPD.FuelSource In tpdxGlobals.CustomFuelSources
                                If newsrc.Name.ToLower.Contains(LCase(rm.GetString("LBL_Displaced"))) Then
                                    'only want to add if found
                                    pvsrc = New CustomFuelSource(newsrc)
                                    tpdxGlobals.TheProject.Plantroom.FuelSources.Add(pvsrc)
                                    Exit For
                                End If
                            Next
                        End If

                        'pvsrc should now be set to the one needed or still nothing
                        If Not pvsrc Is Nothing Then

                            ' A plantroom match already has a node from the first loop, but a
                            ' library copy never does, so a node is created for it here.
                            If dict.ContainsKey(pvsrc) Then
                                'don't need to add it
                            Else
                                Dim nfn As New FuelNode(True, pvsrc.Name, imgs.Images.Item("fuelsrc"), pvsrc)
                                nfn.SetCircuitType(pvsrc.Type, pvsrc.CO2Factor)
                                circuitModelField.Nodes.Add(nfn)
                                dict.Add(pvsrc, nfn)
                            End If

                            ' The found or copied source is stored on the renewable itself, so the
                            ' assignment persists into the next rebuild without searching again.
                            fn.Tag.FuelSource = pvsrc
                            dict.Item(pvsrc).Nodes.Add(fn)
                        Else
                            'nothing found so add to components tab
                            componentModelField.Nodes.Add(fn)
                        End If
                    End If
                Else
                    ' A renewable that already has a source is attached directly to that source's
                    ' node.
                    dict.Item(pvsrc).Nodes.Add(fn)
                End If
            End If

        Next

        ' Walks every component of every circuit. Node text is "circuit name - component name", or
        ' for boiler and chiller profiles "circuit - unit: profile", which tells apart components
        ' that share a name across circuits.
        For Each circ As BaseCircuit In tpdxGlobals.TheProject.Plantroom.Circuits
            For Each comp As compBase In circ.Components
                Select Case comp.ComponentType
                    Case ComponentType.CHP
                        Dim chp As compCHP = comp
                        Dim fn As New FuelNode(False, circ.Name & " - " & chp.Name, imgs.Images.Item("blr"), chp)
                        'fuel node
                        If chp.FuelSource Is Nothing Then
                            componentModelField.Nodes.Add(fn)
                        Else
                            ' A source reference that is no longer in the plantroom makes the dict
                            ' lookup throw. The Catch then clears the reference and lists the CHP
                            ' as unassigned, so each rebuild repairs dangling assignments. The
                            ' other component types below use the same pattern.
                            Try
                                dict.Item(chp.FuelSource).Nodes.Add(fn)
                            Catch ex As Exception
                                chp.FuelSource = Nothing
                                componentModelField.Nodes.Add(fn)
                            End Try
                        End If

                        'elec out fuel node
                        Dim fne As New FuelNode(False, circ.Name & " - " & chp.Name, imgs.Images.Item("elec"), chp)
                        fne.CHPElec = True
                        If chp.ElecSource Is Nothing Then
                            ' Under UKBRStudio a CHP with no electricity source is given the last
                            ' Grid Displaced Electricity source, and one is created if none
                            ' exists.
                            If tpdxGlobals.LaunchClient = LaunchClientType.UKBRStudio Then
                                For Each newsrc As FuelSource In tpdxGlobals.TheProject.Plantroom.FuelSources
                                    If newsrc.Type = FuelType.GridDisplacedElectricity Then
                                        chp.ElecSource = newsrc
                                    End If
                                Next
                                If chp.ElecSource Is Nothing Then
                                    Dim src As New FuelSource
                                    src.Name = rm.GetString("LBL_GridDisplacedElectricity")
                                    src.Type = FuelType.GridDisplacedElectricity
                                    tpdxGlobals.TheProject.Plantroom.FuelSources.Add(src)

                                    'add to active circuits
                                    Dim nfn As New FuelNode(True, src.Name, imgs.Images.Item("fuelsrc"), src)
                                    nfn.SetCircuitType(src.Type, src.CO2Factor)
                                    chp.ElecSource = src
                                    circuitModelField.Nodes.Add(nfn)
                                    dict.Add(chp.ElecSource, nfn)
                                End If
                            Else
                                componentModelField.Nodes.Add(fne)
                            End If
                        Else
                            dict.Item(chp.ElecSource).Nodes.Add(fne)
                        End If
                    Case ComponentType.Boiler
                        'add in extra bits
                        Dim blr As compBoiler = comp

                        ' Fuel sources are assigned per boiler profile, so each profile gets its
                        ' own node and the boiler itself has none.
                        For Each bl As compBoilerProfile In blr.BoilerProfiles

                            Dim isc As Boolean = False
                            Dim fn As New FuelNode(isc, circ.Name & " - " & blr.Name & ": " & bl.Name, imgs.Images.Item("blr"), bl)
                            If bl.FuelSource Is Nothing Then
                                componentModelField.Nodes.Add(fn)
                            Else
                                Try
                                    dict.Item(bl.FuelSource).Nodes.Add(fn)
                                Catch ex As Exception
                                    bl.FuelSource = Nothing
                                    componentModelField.Nodes.Add(fn)
                                End Try
                            End If
                        Next
                        'not source for boiler itself so do nothing
                    Case ComponentType.ASHP
                        ' Air-source heat pumps, water-source heat pumps, dry coolers, cooling
                        ' towers and water-source chillers all follow the single-node pattern used
                        ' for the CHP fuel node, differing only in image and cast type.
                        Dim ashp As compAirSourceHeatPump = comp
                        Dim fn As New FuelNode(False, circ.Name & " - " & ashp.Name, imgs.Images.Item("ashp"), ashp)
                        'add fuel source tyoe to circuit
                        If ashp.FuelSource Is Nothing Then
                            componentModelField.Nodes.Add(fn)
                        Else
                            Try
                                dict.Item(ashp.FuelSource).Nodes.Add(fn)
                            Catch ex As Exception
                                ashp.FuelSource = Nothing
                                componentModelField.Nodes.Add(fn)
                            End Try
                        End If
                    Case ComponentType.WSHP
                        Dim wshp As compWaterSourceHeatPump = comp
                        Dim fn As New FuelNode(False, circ.Name & " - " & wshp.Name, imgs.Images.Item("wshp"), wshp)
                        'add fuel source tyoe to circuit
                        If wshp.FuelSource Is Nothing Then
                            componentModelField.Nodes.Add(fn)
                        Else
                            Try
                                dict.Item(wshp.FuelSource).Nodes.Add(fn)
                            Catch ex As Exception
                                wshp.FuelSource = Nothing
                                componentModelField.Nodes.Add(fn)
                            End Try
                        End If
                    Case ComponentType.DryCooler
                        Dim dc As compDryCooler = comp
                        Dim fn As New FuelNode(False, circ.Name & " - " & dc.Name, imgs.Images.Item("dc"), dc)
                        'add fuel source tyoe to circuit
                        If dc.FuelSource Is Nothing Then
                            componentModelField.Nodes.Add(fn)
                        Else
                            Try
                                dict.Item(dc.FuelSource).Nodes.Add(fn)
                            Catch ex As Exception
                                dc.FuelSource = Nothing
                                componentModelField.Nodes.Add(fn)
                            End Try
                        End If
                    Case ComponentType.CoolingTower
                        Dim ct As compCoolingTower = comp
                        Dim fn As New FuelNode(False, circ.Name & " - " & ct.Name, imgs.Images.Item("ct"), ct)
                        'add fuel source tyoe to circuit
                        If ct.FuelSource Is Nothing Then
                            componentModelField.Nodes.Add(fn)
                        Else
                            Try
                                dict.Item(ct.FuelSource).Nodes.Add(fn)
                            Catch ex As Exception
                                ct.FuelSource = Nothing
                                componentModelField.Nodes.Add(fn)
                            End Try
                        End If
                    Case ComponentType.Chiller
                        'add in extra bits
                        Dim chil As compChiller = comp
                        ' Like boilers, chillers are assigned per profile. ValidatePage later
                        ' restricts the fuel types these profile nodes may carry.
                        For Each chlr As compChillerProfile In chil.ChillerProfiles
                            Dim isc As Boolean = False
                            Dim fn As New FuelNode(isc, circ.Name & " - " & chil.Name & ": " & chlr.Name, imgs.Images.Item("chlr"), chlr)
                            If chlr.FuelSource Is Nothing Then
                                componentModelField.Nodes.Add(fn)
                            Else
                                Try
                                    dict.Item(chlr.FuelSource).Nodes.Add(fn)
                                Catch ex As Exception
                                    chlr.FuelSource = Nothing
                                    componentModelField.Nodes.Add(fn)
                                End Try
                            End If
                        Next
                        'don't add chiller
                    Case ComponentType.WSChiller
                        Dim wc As compWSChiller = comp
                        Dim fn As New FuelNode(False, circ.Name & " - " & wc.Name, imgs.Images.Item("chlr"), wc)
                        'add fuel source tyoe to circuit
                        If wc.FuelSource Is Nothing Then
                            componentModelField.Nodes.Add(fn)
                        Else
                            Try
                                dict.Item(wc.FuelSource).Nodes.Add(fn)
                            Catch ex As Exception
                                wc.FuelSource = Nothing
                                componentModelField.Nodes.Add(fn)
                            End Try
                        End If
                    Case ComponentType.Pump
                        Dim p As compPump = comp
                        Dim fn As New FuelNode(False, circ.Name & " - " & p.Name, imgs.Images.Item("pump"), p)
                        'add fuel source tyoe to circuit
                        If p.FuelSource Is Nothing And tpdxGlobals.LaunchClient = LaunchClientType.UKBRStudio Then
                            'add GSE
                            Dim src As FuelSource = Nothing
                            For Each nsrc As FuelSource In tpdxGlobals.TheProject.Plantroom.FuelSources
                                If nsrc.Type = FuelType.GridSuppliedElectricity Then
                                    src = nsrc
                                End If
                            Next
                            If src Is Nothing Then
                                src = New FuelSource
                                src.Name = rm.GetString("LBL_GridSuppliedElectricity")
                                src.Type = FuelType.GridSuppliedElectricity
                                tpdxGlobals.TheProject.Plantroom.FuelSources.Add(src)

                                'add to active circuits
                                Dim nfn As New FuelNode(True, src.Name, imgs.Images.Item("fuelsrc"), src)
                                nfn.SetCircuitType(src.Type, src.CO2Factor)
                                circuitModelField.Nodes.Add(nfn)
                                dict.Add(src, nfn)
                            End If
                            p.FuelSource = src
                        End If
                        Try
                            dict.Item(p.FuelSource).Nodes.Add(fn)
                        Catch ex As Exception
                            p.FuelSource = Nothing
                            componentModelField.Nodes.Add(fn)
                        End Try

                End Select
            Next

        Next

        'remove displaced elec from active circuits
        For i = circuitModelField.Nodes.Count - 1 To 0 Step -1
            ' The walk runs backwards because nodes are removed as it goes. Every Grid Displaced
            ' Electricity source node is taken off the fuel-source tree together with the
            ' renewables and CHP outputs under it, while the sources and the assignments stay in
            ' the plantroom.
            Dim fn As FuelNode = circuitModelField.Nodes.Item(i)
            ' The cast holds because the only nodes ever added at the top level of this model are
            ' source nodes whose Tag is a FuelSource.
            Dim src As FuelSource = fn.Tag
            If src.Type = FuelType.GridDisplacedElectricity Then
                circuitModelField.Nodes.Remove(fn)
            End If
        Next

        ' The models are attached and expanded only after they are fully built, so the views show
        ' the finished trees.
        tvwComponents.Model = componentModelField
        tvwCircuits.Model = circuitModelField
        tvwComponents.ExpandAll()
        tvwCircuits.ExpandAll()

    End Sub

    ''' <summary>
    ''' Converts each selected, non-exported source row into a copy of the custom library source
    ''' held in the clicked item's Tag. The old source is removed and the copy appended, which moves
    ''' it to the end of the plantroom list. Every child's FuelSource, or ElecSource for CHP
    ''' outputs, is repointed at the copy so no component is left referring to the removed object.
    ''' </summary>
    Private Sub CustomContextMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'add custom components based on the selected one
        If tvwCircuits.SelectedNodes.Count > 0 Then
            Dim fn As FuelNode
            For Each tn As TreeNodeAdv In tvwCircuits.SelectedNodes
                fn = tn.Tag
                If fn.IsCircuit Then
                    Dim sname As FuelSource = fn.Tag
                    If sname.AlreadyExported Then
                        Continue For
                    End If

                    tpdxGlobals.TheProject.Plantroom.FuelSources.Remove(fn.Tag)
                    'add it back as it is a custom one
                    Dim src As New CustomFuelSource(sender.Tag)
                    tpdxGlobals.TheProject.Plantroom.FuelSources.Add(src)
                    For Each nde As FuelNode In fn.Nodes
                        If nde.CHPElec Then
                            nde.Tag.ElecSource = src
                        Else
                            nde.Tag.FuelSource = src
                        End If
                    Next

                    fn.Tag = src
                    ' Imported is used so that SetCircuitType keeps the library name as the node
                    ' text instead of a type label. The CO2 factor shown is the copy's own.
                    fn.SetCircuitType(FuelType.Imported, fn.Tag.CO2Factor)

                    'show it has custom
                Else
                    'do nothing
                End If
            Next
        End If
        tvwCircuits.Refresh()

    End Sub
    ''' <summary>
    ''' Only changes how the components tree is displayed. The project is untouched.
    ''' </summary>
    Private Sub btnExpandZones_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnExpandComps.Click
        tvwComponents.ExpandAll()

    End Sub

    Private Sub btnCollapseZones_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnCollapseComps.Click
        tvwComponents.CollapseAll()
    End Sub
    ''' <summary>
    ''' Rebuilds from the project. No edits are lost because every handler writes directly to the
    ''' model objects.
    ''' </summary>
    Private Sub btnRefreshZones_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnRefreshComps.Click
        InitTrees()
    End Sub

    ''' <summary>
    ''' Adds an empty source of type Unassigned. SetCircuitType immediately renames it to the
    ''' Unassigned label, so the LBL_NewFuelSource name does not survive. ValidatePage rejects the
    ''' page until a type is chosen.
    ''' </summary>
    Private Sub btnNewSys_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnNewCirc.Click
        Dim src As New FuelSource
        src.Name = rm.GetString("LBL_NewFuelSource")
        src.Type = FuelType.Unassigned
        tpdxGlobals.TheProject.Plantroom.FuelSources.Add(src)

        'add to active circuits
        Dim nfn As New FuelNode(True, src.Name, imgs.Images.Item("fuelsrc"), src)
        nfn.SetCircuitType(src.Type, src.CO2Factor)
        circuitModelField.Nodes.Add(nfn)

        tvwCircuits.Refresh()

    End Sub
    Private Sub btnRemSys_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnRemCirc.Click
        RemoveSystems()
    End Sub
    Private Sub btnSysExpand_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnCircExpand.Click
        tvwCircuits.ExpandAll()
    End Sub
    Private Sub btnSysCollapse_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnCircCollapse.Click
        tvwCircuits.CollapseAll()

    End Sub
    Private Sub btnSysRefresh_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnCircRefresh.Click
        InitTrees()
    End Sub

    ''' <summary>
    ''' The selected-node collection is the drag payload, and the DragEnter handlers check for its
    ''' ReadOnlyCollection type.
    ''' </summary>
    Private Sub tvwZones_ItemDrag(ByVal sender As System.Object, ByVal e As ItemDragEventArgs) Handles tvwComponents.ItemDrag
        dragSource = tvwComponents
        tvwComponents.DoDragDrop(tvwComponents.SelectedNodes, DragDropEffects.All)

    End Sub

    ''' <summary>
    ''' Drops from either tree are accepted. A drop within the fuel-source tree moves items between
    ''' sources.
    ''' </summary>
    Private Sub tvwSystems_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles tvwCircuits.DragEnter
        If e.Data.GetDataPresent(GetType(System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))) Then
            'if coming from unassigned tree or the same one then move
            e.Effect = DragDropEffects.Move

        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    ''' <summary>
    ''' Assigns every dragged component to the source under the drop point, then rebuilds the trees.
    ''' </summary>
    Private Sub tvwSystems_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwCircuits.DragDrop
        'get selected ones first
        Dim Items As System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv) = CType(e.Data.GetData(GetType(System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))), System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))

        'get fuel source for target
        Dim fsrc As FuelSource = Nothing
        Try
            ' Dropping where there is no node makes dp.Node Nothing and the Tag access throw,
            ' which leaves fsrc Nothing. For example, releasing a pump over empty space creates a
            ' new Unassigned source below and assigns the pump to it.
            Dim dp As DropPosition = tvwCircuits.DropPosition
            Dim fn As FuelNode = dp.Node.Tag
            ' Climbs from the drop node to the source row that owns it, so dropping onto a
            ' component counts as dropping onto its source.
            While Not fn.IsCircuit
                fn = fn.Parent

            End While
            fsrc = fn.Tag
        Catch ex As Exception
            'fsrc will be nothing
        End Try

        'add in sys1 (or what ever the only selected one is - if it doesn't exists add a new one
        If fsrc Is Nothing Then
            fsrc = New FuelSource
            fsrc.Name = rm.GetString("LBL_NewFuelSource")
            fsrc.Type = FuelType.Unassigned
            tpdxGlobals.TheProject.Plantroom.FuelSources.Add(fsrc)

        End If

        'determine what type we have - zone or source
        'if zone then add its children
        'if source then add it
        Dim nodes As New System.Collections.ObjectModel.Collection(Of Node)
        ' From the fuel-source tree, a selected source row contributes all of its components and a
        ' component row contributes itself. Source rows are never reassigned.
        If dragSource Is tvwCircuits Then
            For Each tn As TreeNodeAdv In Items
                Dim nde As FuelNode = tn.Tag
                For Each subnde As FuelNode In nde.Nodes
                    If subnde.IsCircuit Then
                        'do nothing - not needed
                    Else
                        nodes.Add(subnde)
                    End If
                Next
                If nde.IsCircuit Then
                    'do nothing - not needed
                Else
                    nodes.Add(nde)
                End If
            Next
        Else
            ' The components tree is flat as built by InitTrees, but up to three levels are
            ' scanned and nodes whose Tag is Nothing are skipped, so only nodes backed by a model
            ' object are collected.
            For Each tn As TreeNodeAdv In Items
                Dim nde As Node = tn.Tag
                For Each subnde As Node In nde.Nodes
                    For Each sssnde As Node In subnde.Nodes
                        If sssnde.Tag Is Nothing Then
                            'skip
                        Else
                            nodes.Add(sssnde)
                        End If
                    Next
                    If subnde.Tag Is Nothing Then
                        'skip
                    Else
                        nodes.Add(subnde)
                    End If
                Next
                If nde.Tag Is Nothing Then
                    'skip
                Else
                    nodes.Add(nde)
                End If
            Next
        End If

        ' If a component and its parent source are both selected, a node can appear twice, and the
        ' repeated assignment has no further effect. The write is late bound through Tag.
        For Each fn As FuelNode In nodes
            If fn.CHPElec Then
                fn.Tag.ElecSource = fsrc
            Else
                fn.Tag.FuelSource = fsrc
            End If
        Next

        InitTrees()

    End Sub

    Private Sub tvwSystems_ItemDrag(ByVal sender As System.Object, ByVal e As ItemDragEventArgs) Handles tvwCircuits.ItemDrag
        dragSource = tvwCircuits
        tvwCircuits.DoDragDrop(tvwCircuits.SelectedNodes, DragDropEffects.All)
    End Sub

    ''' <summary>
    ''' The unassigned tree accepts only drags that started in the fuel-source tree.
    ''' </summary>
    Private Sub tvwZones_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwComponents.DragEnter
        If e.Data.GetDataPresent(GetType(System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))) And dragSource Is tvwCircuits Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Clears the assignment of every dragged component, or of every component under a dragged
    ''' source row, while the source itself stays in the plantroom. Under UKBRStudio the rebuild
    ''' reassigns electric groups, fuel groups, renewables, CHP outputs and pumps to their defaults
    ''' at once.
    ''' </summary>
    Private Sub tvwZones_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvwComponents.DragDrop
        'get selected ones first
        Dim Items As System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv) = CType(e.Data.GetData(GetType(System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))), System.Collections.ObjectModel.ReadOnlyCollection(Of TreeNodeAdv))

        'look for children
        Dim nodes As New System.Collections.ObjectModel.Collection(Of FuelNode)
        For Each tn As TreeNodeAdv In Items
            Dim nde As FuelNode = tn.Tag
            For Each subnde As FuelNode In nde.Nodes
                If subnde.IsCircuit Then
                    'do nothing - not needed
                Else
                    nodes.Add(subnde)
                End If
            Next
            If nde.IsCircuit Then
                'do nothing - not needed
            Else
                nodes.Add(nde)
            End If

        Next


        For Each nde As FuelNode In nodes
            If nde.CHPElec Then
                nde.Tag.ElecSource = Nothing
            Else
                nde.Tag.FuelSource = Nothing
            End If
        Next
        InitTrees()

    End Sub

    ''' <summary>
    ''' Initialise runs first so that the trees reflect the current project, including any
    ''' UKBRStudio defaults it applies, before the checks read them. The first failing check shows a
    ''' message and returns False.
    ''' </summary>
    Public Overrides Function ValidatePage() As Boolean
        Dim ok As Boolean = True

        Initialise()

        If tpdxGlobals.LaunchClient = LaunchClientType.UKBRStudio Then
            ' Under UKBRStudio any node in the unassigned tree blocks the page.
            If componentModelField.Nodes.Count > 0 Then
                MsgBox(rm.GetString("STR_NotAllComponentsAppliedToAFuelSource"))
                Return False
            End If
            'make sure chiller only has nat gas or LPG or GSE assigned
            For Each circ As BaseCircuit In tpdxGlobals.TheProject.Plantroom.Circuits
                For Each comp As compBase In circ.Components
                    Select Case comp.ComponentType
                        Case ComponentType.Chiller

                            Dim chil As compChiller = comp
                            For Each chlr As compChillerProfile In chil.ChillerProfiles
                                ' The empty Case branches accept Natural Gas, LPG, Biogas, Grid
                                ' Supplied Electricity and Fuel Oil, and any other type fails. The
                                ' message lists those five labels, using LBL_Oil for Fuel Oil.
                                Select Case chlr.FuelSource.Type
                                    Case FuelType.NaturalGas
                                    Case FuelType.LPG
                                    Case FuelType.Biogas
                                    Case FuelType.GridSuppliedElectricity
                                    Case FuelType.FuelOil
                                    Case Else
                                        MsgBox(rm.GetString("STR_ChillersMayOnlyBeAppliedTo") & vbCrLf & rm.GetString("LBL_Biogas") & vbCrLf & rm.GetString("LBL_GridSuppliedElectricity") & vbCrLf & rm.GetString("LBL_LPG") & vbCrLf & rm.GetString("LBL_NaturalGas") & vbCrLf & rm.GetString("LBL_Oil"))
                                        Return False
                                End Select
                            Next
                    End Select
                Next
            Next
        End If

        'then prevent duplicate source names - no reason to do so to prevent confusion in the job file
        Dim sources As New List(Of String)
        ' Sources are checked one at a time in plantroom order. The duplicate test uses
        ' List.Contains on strings, which is an ordinal, case-sensitive comparison, so "Gas" and
        ' "gas" both pass.
        For Each source As FuelSource In tpdxGlobals.TheProject.Plantroom.FuelSources
            If sources.Contains(source.Name) Then
                MsgBox(String.Format(rm.GetString("FMT_DuplicatedFuelSource"), source.Name))
                Return False
            End If
            sources.Add(source.Name)
            'then forbid unassigned
            If source.Type = FuelType.Unassigned Then
                MsgBox(rm.GetString("STR_FuelSourceDoesNotHaveATypeApplied"))
                Return False
            End If

            'then catch any custom sources that don't have their equivillent
            If source.Type = FuelType.Imported Then
                ' An Imported source must still have its library object in TPDObject, and one
                ' without it blocks the page.
                If source.TPDObject Is Nothing Then
                    MsgBox(rm.GetString("STR_FuelSourceNotFoundInLibraryCannotProceed"))
                    Return False
                End If
            End If

        Next

        ' ok is never changed, so reaching this line means every check passed.
        Return ok

    End Function

    Private Sub btnRemoveSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveSystem.Click
        RemoveSystems()

    End Sub

    Private Sub tvwCircuits_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeAdvMouseEventArgs) Handles tvwCircuits.NodeMouseClick
        ' Only a right-click with a selected row proceeds, and the menu is shown at the cursor
        ' only when that row is a source. Any exception inside the Try is swallowed.
        If e.Button <> Windows.Forms.MouseButtons.Right Then Return

        If tvwCircuits.SelectedNode Is Nothing Then Return

        Try
            Dim cn As CircuitNode = tvwCircuits.SelectedNode.Tag
            If Not cn.IsCircuit Then Return
            mnuCircuits.Show(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub tvwCircuits_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvwCircuits.SelectionChanged

        Try
            ' With an empty selection SelectedNodes(0) throws, and the Catch then clears the
            ' remembered source. A component row is first mapped to its parent source.
            Dim sn As CircuitNode = tvwCircuits.SelectedNodes(0).Tag
            If Not sn.IsCircuit Then
                sn = sn.Parent
            End If
            Dim src As FuelSource = sn.Tag
            SelectSource(src)

        Catch ex As Exception
            SelectSource(Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the given source, or Nothing when none is given.
    ''' </summary>
    Private Sub SelectSource(ByVal source As FuelSource)
        selectedSource = Nothing
        If source Is Nothing Then
        Else
            selectedSource = source
        End If

    End Sub

    ''' <summary>
    ''' Removes every source that owns a selected row. Components under each one are unassigned
    ''' first, then the source is removed from the plantroom unless it is AlreadyExported, in which
    ''' case it stays with no components. Under UKBRStudio the rebuild may recreate default sources.
    ''' </summary>
    Private Sub RemoveSystems()

        Dim selnodes As ReadOnlyCollection(Of TreeNodeAdv) = tvwCircuits.SelectedNodes
        Dim srclist As New Collection(Of FuelNode)
        Dim n As FuelNode
        For Each tn As TreeNodeAdv In selnodes
            n = tn.Tag
            If Not n.IsCircuit Then
                n = n.Parent
            End If
            ' Selecting a source and one of its components maps both to the same source node, and
            ' this check processes that source only once.
            If Not srclist.Contains(n) Then srclist.Add(n)
        Next

        For Each fn As FuelNode In srclist

            Dim src As FuelSource = fn.Tag
            For Each nde As FuelNode In fn.Nodes
                If nde.CHPElec Then
                    nde.Tag.ElecSource = Nothing
                Else
                    nde.Tag.FuelSource = Nothing
                End If
            Next
            If src.AlreadyExported Then
            Else
                tpdxGlobals.TheProject.Plantroom.FuelSources.Remove(src)
            End If
        Next

        InitTrees()
    End Sub

    ''' <summary>
    ''' One handler serves every fixed fuel-type menu item. It maps the clicked item to a FuelType,
    ''' and anything unmatched falls to Unassigned. Only selected source rows are changed.
    ''' </summary>
    Private Sub BiomassToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BiomassToolStripMenuItem.Click, BiogasToolStripMenuItem.Click, WasteHeatToolStripMenuItem.Click, NaturalGasToolStripMenuItem.Click, DualFuelAppliancesMineralWoodToolStripMenuItem.Click, LPGToolStripMenuItem.Click, GridSuppliedElectricityToolStripMenuItem.Click, GridDisplacedElectricityToolStripMenuItem.Click, FuelOilToolStripMenuItem.Click, CustomToolStripMenuItem.Click, CoalToolStripMenuItem.Click, AnthraciteToolStripMenuItem.Click, ManufacturedSmokelessFuelincCokeToolStripMenuItem.Click, DistrictHeatingToolStripMenuItem.Click, UnassignToolStripMenuItem.Click

        Dim newfuel As FuelType = tpdxEnums.FuelType.Unassigned

        Select Case True
            Case sender Is WasteHeatToolStripMenuItem
                newfuel = FuelType.WasteHeat
            Case sender Is UnassignToolStripMenuItem
                newfuel = FuelType.Unassigned
            Case sender Is NaturalGasToolStripMenuItem
                newfuel = FuelType.NaturalGas
            Case sender Is ManufacturedSmokelessFuelincCokeToolStripMenuItem
                newfuel = FuelType.ManufacturedSmokelessFuel
            Case sender Is LPGToolStripMenuItem
                newfuel = FuelType.LPG
            Case sender Is GridSuppliedElectricityToolStripMenuItem
                newfuel = FuelType.GridSuppliedElectricity
            Case sender Is GridDisplacedElectricityToolStripMenuItem
                newfuel = FuelType.GridDisplacedElectricity
            Case sender Is FuelOilToolStripMenuItem
                newfuel = FuelType.FuelOil
            Case sender Is DualFuelAppliancesMineralWoodToolStripMenuItem
                newfuel = FuelType.MineralWood
            Case sender Is CustomToolStripMenuItem
                newfuel = FuelType.Custom
            Case sender Is CoalToolStripMenuItem
                newfuel = FuelType.Coal
            Case sender Is BiomassToolStripMenuItem
                newfuel = FuelType.Biomass
            Case sender Is BiogasToolStripMenuItem
                newfuel = FuelType.Biogas
            Case sender Is AnthraciteToolStripMenuItem
                newfuel = FuelType.Anthracite
            Case sender Is DistrictHeatingToolStripMenuItem
                newfuel = FuelType.DistrictHeating
            Case Else
                newfuel = FuelType.Unassigned
        End Select

        If tvwCircuits.SelectedNodes.Count > 0 Then
            For Each tn As TreeNodeAdv In tvwCircuits.SelectedNodes
                Dim fn As FuelNode = tn.Tag
                If fn.IsCircuit Then
                    ' The type is written to the FuelSource through late binding, and
                    ' SetCircuitType then renames both the node and the source to the new type's
                    ' label while keeping its current CO2 factor.
                    fn.Tag.Type = newfuel

                    'then change name etc.
                    fn.SetCircuitType(newfuel, fn.Tag.CO2Factor)

                End If

            Next
        End If
        tvwCircuits.Refresh()

    End Sub

    ''' <summary>
    ''' Delete removes the selected sources, like the remove button and menu item.
    ''' </summary>
    Private Sub tvwCircuits_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwCircuits.KeyDown
        If e.KeyCode = Keys.Delete Then
            RemoveSystems()
        End If
    End Sub

    Private Sub RemoveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveToolStripMenuItem.Click
        RemoveSystems()
    End Sub

    ''' <summary>
    ''' Tree node used for both source rows and component rows. Tag holds the model object, which is
    ''' a FuelSource for source rows and the group, renewable, component or profile for component
    ''' rows. IsCircuit and CHPElec tell the handlers which property of Tag to write.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Class FuelNode
        Inherits Node
        Public Sub New()
        End Sub
        Public Sub New(ByVal iscirc As Boolean)
            isCircuitField = iscirc
        End Sub
        Public Sub New(ByVal iscirc As Boolean, ByVal name As String, ByVal img As Image, ByVal obj As Object)
            isCircuitField = iscirc
            Me.Text = name
            Me.Image = img
            Me.Tag = obj
        End Sub

        ''' <summary>
        ''' Fixed at construction, so a node's role as source or component never changes.
        ''' </summary>
        Private isCircuitField As Boolean
        ''' <summary>
        ''' The fuel type last given through SetCircuitType. It drives the Type label and decides
        ''' whether CO2Factor can be edited.
        ''' </summary>
        Private typeField As tpdxEnums.FuelType
        Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager()

        ''' <summary>
        ''' Copied from the source by SetCircuitType and shown only on source rows.
        ''' </summary>
        Private CO2FactorField As Double

        Dim CHPElecField As Boolean
        ''' <summary>
        ''' True only for the second node built for a CHP, which stands for its electricity output.
        ''' </summary>
        Property CHPElec() As Boolean
            Get
                Return CHPElecField
            End Get
            Set(ByVal value As Boolean)
                CHPElecField = value
            End Set
        End Property
        ''' <summary>
        ''' Aliases the node text, which SetCircuitType keeps equal to the type label or, for
        ''' Imported sources, to the source's name.
        ''' </summary>
        Property Name() As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property
        ''' <summary>
        ''' Reads as text, and as "" on component rows. A write is accepted only when the type is
        ''' DistrictHeating or Custom and the text parses under the current culture. For example,
        ''' "0.25" sets both this node and the source to 0.25, while "abc" or a write on a
        ''' NaturalGas source is ignored.
        ''' </summary>
        Property CO2Factor() As String
            Get
                If IsCircuit Then
                    Return CO2FactorField.ToString
                Else
                    Return ""
                End If
            End Get
            Set(ByVal value As String)
                Select Case typeField
                    Case FuelType.DistrictHeating, FuelType.Custom
                        Dim newval As Double = 0.0
                        If Double.TryParse(value, newval) Then
                            CO2FactorField = newval
                            Dim src As FuelSource = Tag
                            src.CO2Factor = newval
                        End If
                    Case Else

                End Select

            End Set
        End Property

        ''' <summary>
        ''' Returns the localised label for typeField on source rows and "" on component rows.
        ''' SetCircuitType uses it as the source's name.
        ''' </summary>
        ReadOnly Property Type() As String
            Get
                Dim result As String = ""
                If IsCircuit Then
                    Select Case typeField
                        Case FuelType.Anthracite
                            result = rm.GetString("LBL_Anthracite")
                        Case FuelType.Biogas
                            result = rm.GetString("LBL_Biogas")
                        Case FuelType.Biomass
                            result = rm.GetString("LBL_Biomass")
                        Case FuelType.Coal
                            result = rm.GetString("LBL_Coal")
                        Case FuelType.FuelOil
                            result = rm.GetString("LBL_FuelOil")
                        Case FuelType.GridDisplacedElectricity
                            result = rm.GetString("LBL_GridDisplacedElectricity")
                        Case FuelType.GridSuppliedElectricity
                            result = rm.GetString("LBL_GridSuppliedElectricity")
                        Case FuelType.LPG
                            result = rm.GetString("LBL_LPG")
                        Case FuelType.ManufacturedSmokelessFuel
                            result = rm.GetString("LBL_ManufacturedSmokelessFuelIncCoke")
                        Case FuelType.MineralWood
                            result = rm.GetString("LBL_DualFuelAppliancesMineralAndWood")
                        Case FuelType.NaturalGas
                            result = rm.GetString("LBL_NaturalGas")
                        Case FuelType.WasteHeat
                            result = rm.GetString("LBL_WasteHeat")
                        Case FuelType.DistrictHeating
                            result = rm.GetString("LBL_DistrictHeating")
                        Case FuelType.Unassigned
                            result = rm.GetString("LBL_Unassigned")
                        Case FuelType.Custom
                            result = rm.GetString("LBL_Custom")
                        Case FuelType.Imported
                            result = rm.GetString("LBL_Imported")
                    End Select


                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Stores the type and factor. For any type other than Imported, both the node text and
        ''' Tag.Name become the type label, and for Imported the node text is taken from Tag.Name
        ''' instead. For example, after a custom copy named "Site CHP gas" the node reads "Site CHP
        ''' gas", while after choosing LPG it reads the LPG label. Errors from the late-bound Tag
        ''' access are swallowed.
        ''' </summary>
        Public Sub SetCircuitType(ByVal ftype As FuelType, ByVal factor As Double)
            Me.typeField = ftype
            CO2FactorField = factor

            If ftype = FuelType.Imported Then

            Else
                Try
                    Me.Text = Type
                    Me.Tag.Name = Type
                Catch ex As Exception

                End Try
            End If
            If ftype = FuelType.Imported Then
                Try
                    Me.Text = Me.Tag.Name

                Catch ex As Exception

                End Try
            End If
        End Sub

        ''' <summary>
        ''' Set only by the constructors, and the default constructor leaves it False.
        ''' </summary>
        Public ReadOnly Property IsCircuit() As Boolean
            Get
                Return isCircuitField
            End Get
        End Property



    End Class


End Class
