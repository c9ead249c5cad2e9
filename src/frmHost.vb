' Runs a wizard that builds or opens a systems project, then builds its HVAC model from simulation
' result files, from a saved project file, or from the plant already in the active TPD document.
' WizardForm1_Next and WizardForm1_Back pick how many pages to move. They then prepare the target
' page: they fill the plantroom list, open a file dialog at once, or call Initialise on the page's
' panel. TSD files are imported on a BackgroundWorker, and its results come back to the UI thread
' through ProgressChanged. DoTPDImport turns the active document's zones, systems, circuits,
' design conditions and fuel sources into a new Model. The shared globals TheProject, activeDoc
' and activePath connect these steps, and most page moves end with SaveProject.
Imports System.ComponentModel
Imports System.IO
Imports EDSL.Controls
Imports System.Threading
Imports System.Globalization
Imports System.Collections.ObjectModel
Imports Ionic.Zip

''' <summary>
''' The ComClass attribute exposes this form to COM under the three identifiers below, so existing
''' COM clients depend on them staying unchanged.
''' </summary>
<ComClass(frmHost.ClassId, frmHost.InterfaceId, frmHost.EventsId)> _
Public Class frmHost
    Public Const ClassId As String = "9c6807c1-c39f-4b31-a2ba-a43a54c4b51a"
    Public Const InterfaceId As String = "da206367-44fe-41a5-916b-15a566827ae5"
    Public Const EventsId As String = "adbebd7c-3888-40fc-9e0e-82218f177223"

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below attach to each new BackgroundWorker
    ''' assigned here by btnAddTSD_Click.
    ''' </summary>
    Private WithEvents tsdImportThread As BackgroundWorker

    ''' <summary>
    ''' Every user-facing string and file filter is looked up here, using the current thread's UI
    ''' culture at the time of the lookup.
    ''' </summary>
    Dim rm As Resources.ResourceManager = My.Resources.ResourceManager


    ''' <summary>
    ''' Sets e.Step, the number of pages to move forward, from the current page and its inputs, then
    ''' prepares the page that will be shown. Step 0 keeps the wizard on the current page. An
    ''' export-stage page defaults to 0 and every other page defaults to 1.
    ''' </summary>
    Private Sub WizardForm1_Next(ByVal sender As Object, ByVal e As EDSL.Controls.Wizard.WizardForm.EventNextArgs) Handles WizardForm1.Next

        Dim page As EDSL.Controls.Wizard.WizardPageBase = e.CurrentPage
        Dim pnl As pnlBase
        If page.GetType() Is GetType(pnlStageExport) Then
            e.Step = 0
        Else
            e.Step = 1
        End If

        ' First decide the step from the current page. Pages 0 and 13 keep the default and skip
        ' validation.
        Select Case WizardForm1.PageIndex
            Case 0, 13
            Case 1
                Select Case True
                    ' From the project-type page, "new" goes to page 2 (add TSDs) and "old" goes
                    ' to page 3 (import a tpdx). "Current" jumps straight to page 4 after
                    ' DoTPDImport has built the model. If no option is checked, the default step
                    ' of 1 applies.
                    Case radNew.Checked
                        ExistingFile = False
                        e.Step = 1
                    Case radOld.Checked
                        ExistingFile = False
                        e.Step = 2
                    ' DoTPDImport must finish before page 4's panel is initialised below, because
                    ' that panel reads the TheProject it creates.
                    Case radCurrent.Checked
                        e.Step = 3
                        ExistingFile = True
                        DoTPDImport()
                End Select

            ' At least one imported TSD is needed. Page 3 is only for the tpdx path, so a
            ' successful TSD list skips it by moving two pages, from 2 to 4.
            Case 2
                If lvwTSD.Items.Count = 0 Then
                    e.Step = 0
                Else
                    e.Step = 2
                End If
            ' txtImport is filled as soon as a tpdx is chosen in btnImport_Click, so any non-empty
            ' text allows moving on to page 4.
            Case 3
                If Me.txtImport.Text = "" Then
                    e.Step = 0
                Else
                    e.Step = 1
                End If
            ' If no system has left the unassigned type after zone assignment, page 5 is skipped.
            ' For example, from page 4 with every system unassigned, the target is 4 + 2 = 6.
            ' WizardForm1_Back mirrors this from page 6.
            Case 4 'exists selected
                pnl = page.Controls.Item(0)
                If Not pnl.ValidatePage() Then
                    e.Step = 0
                    Exit Sub
                End If
                Dim empty As Boolean = True
                For Each sys As HVACSystem In TheProject.Systems
                    If Not sys.Type = tpdxEnums.SystemType.sysUnassigned Then
                        empty = False
                        Exit For
                    End If
                Next
                ' Failed validation leaves by Exit Sub above, so neither the target-page
                ' preparation nor SaveProject runs in that case.
                If empty Then
                    e.Step = 2
                Else
                    e.Step = 1
                End If
            Case Else
                pnl = page.Controls.Item(0)
                If Not pnl.ValidatePage() Then
                    e.Step = 0
                    Exit Sub
                End If
        End Select

        ' Then prepare the target page, which is the current index plus the step just chosen. With
        ' a step of 0 this re-prepares the current page.
        Select Case (WizardForm1.PageIndex + e.Step)
            Case Is = 0, 13
            Case 1
                Me.cmbPlantroom.Items.Clear()
                ' The first entry carries no plantroom object. Selecting it leaves
                ' ExistingPlantroom as Nothing in DoTPDImport.
                cmbPlantroom.Items.Add(New PlantComboItem("<Create New Plantroom>", Nothing))
                For i = 1 To activeDoc.EnergyCentre.GetPlantRoomCount()
                    Dim tpdPlantroom As TPD.PlantRoom = activeDoc.EnergyCentre.GetPlantRoom(i)
                    Me.cmbPlantroom.Items.Add(New PlantComboItem(tpdPlantroom.Name, tpdPlantroom))
                Next
                Me.cmbPlantroom.SelectedIndex = 0
                ' Modifying the existing project only makes sense when the active document already
                ' holds TSD data, which DoTPDImport reads zones from.
                If activeDoc.EnergyCentre.GetTSDDataCount > 0 Then
                    Me.radCurrent.Enabled = True
                Else
                    Me.radCurrent.Enabled = False
                End If
            Case 2
                ' Arriving on the TSD page opens the add-TSD dialog straight away by calling the
                ' click handler with no sender.
                lblImport.Visible = False
                progImport.Visible = False
                btnAddTSD_Click(Nothing, Nothing)
            Case 3
                ' Arriving on the import page likewise opens the tpdx dialog at once. The success
                ' label stays hidden until btnImport_Click finishes every path check.
                If Me.txtImport.Text = "" Then
                    Me.lblImportDone.Visible = False
                End If
                btnImport_Click(Nothing, Nothing)
            Case Else
                ' Every other page holds a pnlBase as its first control, and that panel is rebuilt
                ' from the model each time the page is entered.
                Dim pg As EDSL.Controls.Wizard.WizardPageBase = WizardForm1.Pages(WizardForm1.PageIndex + e.Step)
                Dim p As pnlBase = pg.Controls.Item(0)
                p.Initialise()
        End Select

        ' Every accepted move saves the project, including moves with a step of 0 that stay on the
        ' same page.
        SaveProject()

    End Sub

    ''' <summary>
    ''' Resets shared state from any earlier run, localises all pages and dialogs, then shows the
    ''' wizard modally. The call returns only when the form closes.
    ''' </summary>
    Public Sub Launch()
        ' The culture is set first so that every rm.GetString call below resolves in the chosen
        ' language.
        Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfo(OurLanguage)

        ' Releases the COM object left from a previous run before the reference is dropped, and
        ' forgets the previous model and plantroom.
        EDSL.Controls.FileAccess.ClearCOMObject(Converter)
        Converter = Nothing
        TheProject = Nothing
        ExistingPlantroom = Nothing

        SetLaunchClient(tpdxEnums.LaunchClientType.Systems)
        dlgOpen.Filter = String.Format(rm.GetString("FMT_TasResultsFilter"), _
            "(*.tsd)|*.tsd")
        dlgOpen.Title = rm.GetString("LBL_AddTSD")

        WizardWelcomePage1.Description2 = rm.GetString("STR_ThisToolWillGuideYouThrough")
        WizardWelcomePage1.Title = rm.GetString("LBL_WelcomeTasSystemsProjectWizard")

        WizardPageBase11.Description = rm.GetString("STR_SelectNewOrExisting")
        WizardPageBase11.Title = rm.GetString("LBL_ProjectType")
        radNew.Text = rm.GetString("LBL_CreateANewProject")
        radOld.Text = rm.GetString("LBL_ImportAnExistingTPDXProject")
        lblPlantroom.Text = rm.GetString("LBL_Plantroom")
        radCurrent.Text = rm.GetString("STR_ModifyTheExistingSystemsProject")

        WizardPageBase10.Description = rm.GetString("STR_SelectWhichFilesWillBeUsed")
        WizardPageBase10.Title = rm.GetString("LBL_ProjectSetup")
        ColumnHeader1.Text = rm.GetString("LBL_ResultsFileTSD")
        ColumnHeader2.Text = rm.GetString("LBL_BuildingDesignerFileTBD")
        btnAddTSD.Text = rm.GetString("LBL_AddDotTSD")
        lblImport.Text = rm.GetString("LBL_ImportDetails")

        WizardPageBase12.Description = rm.GetString("STR_SelectTheExistingProjectToImport")
        WizardPageBase12.Title = rm.GetString("LBL_ProjectSetup")
        lblImportDone.Text = rm.GetString("LBL_ImportSuccessful")

        WizardPageBase1.Description = rm.GetString("STR_CreateSystemGroupsByDragging")
        WizardPageBase1.Title = rm.GetString("LBL_ZoneAssignment")
        WizardPageBase2.Description = rm.GetString("STR_SelectAndConfigureSystems")
        WizardPageBase2.Title = rm.GetString("LBL_AirSideConfiguration")
        WizardPageBase4.Description = rm.GetString("STR_CreateAndConfigureHeatingCircuits")
        WizardPageBase4.Title = rm.GetString("LBL_HeatingCircuitConfiguration")
        WizardPageBase5.Description = rm.GetString("STR_CreateAndConfigureCoolingCircuits")
        WizardPageBase5.Title = rm.GetString("LBL_CoolingCircuitConfiguration")
        WizardPageBase6.Description = rm.GetString("STR_CreateAndConfigureDHWCircuits")
        WizardPageBase6.Title = rm.GetString("LBL_DHWCircuitConfiguration")
        WizardPageBase8.Description = rm.GetString("STR_CreateAndConfigureRenewables")
        WizardPageBase8.Title = rm.GetString("LBL_RenewablesConfiguration")
        WizardPageBase7.Description = rm.GetString("STR_CreateAndConfigureFuelSources")
        WizardPageBase7.Title = rm.GetString("LBL_FuelSourceConfiguration")
        WizardPageBase9.Description = rm.GetString("STR_CreateAndConfigureDesignConditions")
        WizardPageBase9.Title = rm.GetString("LBL_DesignConditionConfiguration")
        WizardPageBase3.Description = rm.GetString("STR_SelectFilepathForTPDFile")
        WizardPageBase3.Title = rm.GetString("LBL_FileCreation")

        dlgTPDx.Filter = String.Format(rm.GetString("FMT_TPDXFilter"), _
            "(*.tpdx)|*.tpdx")
        dlgTplp.Filter = String.Format(rm.GetString("FMT_TPLPFilter"), _
            "(*.tplp)|*.tplp")
        Me.Text = rm.GetString("LBL_TasSystemsProjectWizard")

        ' Blocks until the wizard closes, either through SetLastPage or through the user closing
        ' the form. Both paths run CloseProject in frmHost_FormClosing.
        ShowDialog()

    End Sub

    ''' <summary>
    ''' Lets a caller supply a model without going through the wizard's own creation pages.
    ''' </summary>
    Public Sub InitModel(ByVal myModel As Model)
        TheProject = myModel
    End Sub

    ''' <summary>
    ''' Reads from TheProject, so a model must have been set through InitModel, an import or a new
    ''' project before this is called.
    ''' </summary>
    Public Function GetTPDPath() As String
        Return TheProject.TPDFilePath
    End Function

    ''' <summary>
    ''' Configures the pages for the given client type before returning them, so callers get the
    ''' page set that client would see.
    ''' </summary>
    Public Function GetWizardPages(ByVal type As tpdxEnums.LaunchClientType) As EDSL.Controls.Wizard.WizardForm.WizardPagesCollection
        SetLaunchClient(type)
        Return WizardForm1.Pages
    End Function

    ''' <summary>
    ''' Sets e.Step, the number of pages to move back, and re-initialises the target page's panel.
    ''' The button mask differs between the first page and all later pages.
    ''' </summary>
    Private Sub WizardForm1_Back(ByVal sender As Object, ByVal e As EDSL.Controls.Wizard.WizardForm.EventNextArgs) Handles WizardForm1.Back

        If WizardForm1.PageIndex = 0 Then
            WizardForm1.WizardButtons = CType(2, Wizard.WizardForm.TWizardsButtons)
        Else
            WizardForm1.WizardButtons = CType(51, Wizard.WizardForm.TWizardsButtons)
        End If

        ' Backing out of pages 2 and 3 always returns to the project-type page 1. For example,
        ' from page 3 the step of 2 lands on 1.
        Select Case WizardForm1.PageIndex
            Case 2
                e.Step = 1
            Case 3
                e.Step = 2
            ' Page 4 is the first page that works on a built model, so moving back from it is
            ' refused and the user is told why.
            Case 4
                e.Step = 0
                MsgBox(rm.GetString("STR_ModelAlreadyInitialised"))
            ' Mirrors the forward skip: if no system has been given a type, page 5 was never
            ' shown, so the wizard moves back two pages to 4.
            Case 6
                'check pg3 has been initialised
                Dim empty As Boolean = True
                For Each sys As HVACSystem In TheProject.Systems
                    If Not sys.Type = tpdxEnums.SystemType.sysUnassigned Then
                        empty = False
                        Exit For
                    End If
                Next
                If empty Then
                    e.Step = 2
                Else
                    e.Step = 1
                End If
        End Select
        ' Target pages 0 to 3 and 13 have no pnlBase to rebuild, so only the other targets call
        ' Initialise.
        Select Case (WizardForm1.PageIndex - (e.Step))
            Case Is = 0
            Case 1
            Case 2
            Case 3
            Case Is = 13
            Case Else
                Dim pg As EDSL.Controls.Wizard.WizardPageBase = WizardForm1.Pages(WizardForm1.PageIndex - (e.Step))
                Dim p As pnlBase = pg.Controls.Item(0)
                p.Initialise()
        End Select

    End Sub

    ''' <summary>
    ''' Ends the wizard: it releases the model's held objects, saves, closes the project, collects
    ''' garbage and closes the form. Closing the form runs frmHost_FormClosing, which calls
    ''' CloseProject a second time.
    ''' </summary>
    Public Sub SetLastPage()
        TheProject.ReleaseAll()
        SaveProject()
        CloseProject()
        GC.Collect()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Asks for a TSD file and creates the project on first use. It then starts the TSD import on a
    ''' background worker and locks the wizard until RunWorkerCompleted unlocks it.
    ''' </summary>
    Private Sub btnAddTSD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddTSD.Click

        If dlgOpen.ShowDialog() = DialogResult.OK Then

            Dim filepath As String = dlgOpen.FileName
            ' The project directory follows the folder of the most recently chosen TSD.
            Model.ProjectDirectory = Path.GetDirectoryName(filepath)

            If TheProject Is Nothing Then
                ' The first TSD names the new project file. ".tsd" is replaced case-insensitively
                ' with ".tpdx", and "(n)" is inserted until the name is free. For example,
                ' C:\a\run.tsd becomes run.tpdx, then run(1).tpdx, then run(2).tpdx.
                Dim tpdxFilePath As String
                Dim appendNumber As Integer = 0
                Dim extra As String = ""

                'ensure file name is not already in use
                Do While File.Exists(Strings.Replace(filepath, ".tsd", extra & ".tpdx", 1, -1, CompareMethod.Text))
                    appendNumber += 1
                    extra = "(" & appendNumber.ToString & ")"
                Loop
                tpdxFilePath = Strings.Replace(filepath, ".tsd", extra & ".tpdx", 1, -1, CompareMethod.Text)
                NewProject(tpdxFilePath)

            Else
                ' Matching is an exact string match against the paths already stored, so the same
                ' TSD cannot be imported twice under an identical path.
                If TheProject.TSDs.Contains(filepath) Then
                    MsgBox(rm.GetString("STR_ProjectAlreadyContainsThisFile"), , rm.GetString("LBL_Error"))
                    Exit Sub
                End If
            End If

            'Initialise import controls
            progImport.Maximum = 7
            ' The bar runs from 0 to 7. DoWork reports 1 and 2 itself, and the value -1 is
            ' reserved for completion, which ProgressChanged handles separately.
            progImport.Value = 0
            lblImport.Text = ""
            progImport.Visible = True
            lblImport.Visible = True

            'Initialise tsd import thread
            tsdImportThread = New BackgroundWorker
            tsdImportThread.WorkerReportsProgress = True
            WizardForm1.LockControls()
            btnAddTSD.Enabled = False
            tsdImportThread.RunWorkerAsync(filepath)

        End If

    End Sub

    ''' <summary>
    ''' Points tpdxGlobals.activeDoc to the given document and stores its path
    ''' </summary>
    ''' <param name="doc">The target tpd doc</param>
    Public Sub SetPointer(ByVal doc As TPD.TPDDoc, ByVal path As String)
        tpdxGlobals.activeDoc = Nothing
        tpdxGlobals.activeDoc = doc
        tpdxGlobals.activePath = path
    End Sub

    ''' <summary>
    ''' Builds a new Model from the active TPD document. Zones and surfaces come from its TSD data
    ''' and TBD files. Systems and zone groups come from the plantroom chosen in cmbPlantroom.
    ''' Heating, cooling, refrigerant, DHW and electrical groups, design conditions and fuel sources
    ''' are marked as already exported. The result replaces TheProject.
    ''' </summary>
    Private Sub DoTPDImport()

        ' The item's plantroom is Nothing for the "create new" entry, and every identity test
        ' against ExistingPlantroom below depends on this choice.
        Dim sel As PlantComboItem = Me.cmbPlantroom.SelectedItem
        ExistingPlantroom = sel.plantroom
        Dim SysCompSystems As New Dictionary(Of TPD.System, HVACSystem)

        Dim newModel As New Model
        Dim zdict As New Dictionary(Of String, Zone)

        'Loads all zones from TSDs
        For TSDN As Integer = 1 To activeDoc.EnergyCentre.GetTSDDataCount()
            Dim tsdData As TPD.TSDData = activeDoc.EnergyCentre.GetTSDData(TSDN)

            Dim tbdDoc As New TBD.TBDDocument
            tbdDoc.openReadOnly(tsdData.TBDPath)
            Dim zoneDict As New Dictionary(Of String, TBD.zone)

            Dim i As Integer = 0
            ' TBD zones are zero-based and have no count here, so the loop reads until GetZone
            ' returns Nothing.
            While (Not tbdDoc.Building.GetZone(i) Is Nothing)
                Dim tbdZone As TBD.zone = tbdDoc.Building.GetZone(i)
                zoneDict.Add(tbdZone.GUID, tbdZone)
                i += 1
            End While

            'Load zones
            For index As Integer = 1 To tsdData.GetZoneLoadCount
                Dim zload As TPD.ZoneLoad = tsdData.GetZoneLoad(index)
                ' A zone load whose GUID is not in its TBD file raises an exception here, and
                ' nothing in this method catches it.
                Dim tbdZone As TBD.zone = zoneDict(zload.GUID)
                Dim myZone As New Zone(zload.Name, zload.Volume, zload.FloorArea)
                myZone.GUID = zload.GUID
                'Check if interior copnditions exist
                If Not tbdZone.GetIC(0) Is Nothing Then
                    myZone.UpperLimit = tbdZone.GetUpperLimitForDeltaT
                    myZone.LowerLimit = tbdZone.GetLowerLimitForDeltaT
                Else
                    myZone.UpperLimit = 150
                    myZone.LowerLimit = -50
                End If

                newModel.Zones.Add(myZone)
                ' A zone present in several TSDs is added to the model each time, but only the
                ' first instance is kept in zdict. All later lookups by GUID therefore resolve to
                ' that first instance.
                If Not zdict.ContainsKey(myZone.GUID) Then
                    zdict.Add(myZone.GUID, myZone)
                End If

                'Assign zone groups
                myZone.ZoneGroups.Clear()
                ' Copies the TBD zone groups onto the zone. A group is reused by name, so zones
                ' sharing a group name share one ZoneGroup. Groups that come back as Nothing are
                ' skipped without ending the loop.
                Dim groupIndex = 0
                Dim group As TBD.ZoneGroup = tbdZone.GetZoneGroup(groupIndex)
                While (groupIndex < tbdZone.GetZoneGroupCount)
                    If Not group Is Nothing Then
                        Dim myGroup As ZoneGroup = newModel.ZoneGroupByName(group.name)
                        If myGroup Is Nothing Then
                            myGroup = New ZoneGroup
                            myGroup.Name = group.name
                            newModel.ZoneGroups.Add(myGroup)
                        End If
                        If Not myZone.ZoneGroups.Contains(myGroup) Then
                            myZone.ZoneGroups.Add(myGroup)
                        End If
                    End If
                    groupIndex += 1
                    group = tbdZone.GetZoneGroup(groupIndex)
                End While

                'Load external surfaces 
                For zi As Integer = 1 To zload.GetSurfaceCount
                    Dim sload As TPD.SurfaceLoad = zload.GetSurface(zi)
                    'Surfaces without output curves are disregarded
                    If (sload.OutputSpec And 1) = 1 And sload.Marked = 0 Then
                        Dim mysurface As New Surface(myZone, True, True, True, sload.SurfaceNumber, sload.Area)
                        mysurface.BEName = sload.BEName
                        newModel.Surfaces.Add(mysurface)
                    End If
                Next zi

            Next index

            ' The TBD document is released on each pass, so only one building file is held open at
            ' a time.
            EDSL.Controls.FileAccess.ClearCOMObject(tbdDoc)
            tbdDoc = Nothing
        Next TSDN

        'Assign Systems to Plantroom
        Dim systemsToAdd As New Collection(Of TPD.SystemZone)

        ' Walks every system component in every plantroom. Zones served by the chosen plantroom
        ' are queued, and zones served by any other plantroom are removed from the model. With
        ' "create new" selected, no plantroom matches, so every zone already on a system is
        ' removed.
        For PRN As Integer = 1 To activeDoc.EnergyCentre.GetPlantRoomCount()
            Dim tpdPlantroom As TPD.PlantRoom = activeDoc.EnergyCentre.GetPlantRoom(PRN)
            For SysN As Integer = 1 To tpdPlantroom.GetSystemCount
                Dim tpdSystem As TPD.System = tpdPlantroom.GetSystem(SysN)
                For CompN As Integer = 1 To tpdSystem.GetComponentCount
                    Dim component As TPD.SystemComponent = tpdSystem.GetComponent(CompN)
                    Try
                        ' The COM cast throws when the component is not a system zone, and the
                        ' empty Catch turns that into "not a zone".
                        Dim szone As TPD.SystemZone = component
                        If tpdPlantroom Is ExistingPlantroom Then
                            systemsToAdd.Add(szone)
                        Else
                            'remove zone
                            Dim zload As TPD.ZoneLoad = szone.GetZoneLoad(1)

                            ' This lookup is unguarded, so a zone already removed by an earlier
                            ' component throws and is skipped by the Catch. The guarded group
                            ' branch below handles the same case with ContainsKey.
                            Dim myZone As Zone = zdict(zload.GUID)
                            newModel.Zones.Remove(myZone)
                            zdict.Remove(zload.GUID)
                        End If
                    Catch ex As Exception
                    End Try

                    Try
                        'Get component group zones 
                        Dim cgroup As TPD.ComponentGroup = component
                        Dim sczList As Collection(Of TPD.SystemZone) = GetZoneComponents(cgroup)
                        While sczList.Count > 0
                            Dim szone As TPD.SystemZone = sczList.First
                            sczList.Remove(szone)
                            If tpdPlantroom Is ExistingPlantroom Then
                                systemsToAdd.Add(szone)
                            Else
                                Dim zload As TPD.ZoneLoad = szone.GetZoneLoad(1)
                                If zdict.ContainsKey(zload.GUID) Then
                                    Dim myZone As Zone = zdict(zload.GUID)
                                    newModel.Zones.Remove(myZone)
                                    zdict.Remove(zload.GUID)
                                End If
                            End If
                        End While

                    Catch ex As Exception
                    End Try
                Next CompN
            Next SysN
        Next PRN

        'Configure system Zone (IDispatch problem workaround)
        For Each sysZone As TPD.SystemZone In systemsToAdd
            ' Zones removed or never loaded are skipped. The done zones are bound to an HVACSystem
            ' named after their TPD system.
            Dim zload As TPD.ZoneLoad = sysZone.GetZoneLoad(1)
            If Not zdict.ContainsKey(zload.GUID) Then Continue For
            Dim myZone As Zone = zdict(zload.GUID)
            Dim tpdSys As TPD.System = sysZone.GetSystem
            'Remove unassigned zone group from zone
            myZone.ZoneGroups.Clear()

            ' Systems are matched by name. The first zone of a name creates the ZoneGroup and the
            ' HVACSystem and records the TPD system in SysCompSystems. Later zones with that name
            ' join the same system.
            Dim myGroup As ZoneGroup = newModel.ZoneGroupByName(tpdSys.Name)
            Dim mySystem As HVACSystem = Nothing
            If myGroup Is Nothing Then
                myGroup = New ZoneGroup(tpdSys.Name, True, tpdSys.GUID)
                newModel.ZoneGroups.Add(myGroup)

                mySystem = New HVACSystem
                mySystem.Name = tpdSys.Name

                myGroup.System = mySystem
                newModel.Systems.Add(mySystem)
                SysCompSystems.Add(tpdSys, mySystem)
            Else
                mySystem = myGroup.System
            End If

            myZone.System = mySystem
            mySystem.AddZone(myZone)
            myZone.ZoneGroups.Add(myGroup)
            myZone.TPDObject = sysZone
        Next

        ' Maps each TPD design condition to its model copy, so components can be linked to the
        ' same DesignCondition object.
        Dim existingDesignConds As New Dictionary(Of TPD.DesignConditionLoad, DesignCondition)
        Dim allDesignCondsUsed As DesignCondition = Nothing


        Dim requiresIgnore As Boolean = False


        ' With more than one design condition in the document, a multi-condition placeholder
        ' stands for any item tied to several of them. It is added to the model only if some item
        ' actually uses it.
        If activeDoc.EnergyCentre.GetDesignConditionCount > 1 Then
            allDesignCondsUsed = New DesignCondition(tpdxEnums.DesignConditionType.Imported, rm.GetString("LBL_ExistingItemsToBeIgnored"), -1, -1)
            allDesignCondsUsed.Description = rm.GetString("STR_ItemsAppliedToThisDesignConditionAfterExporting")
            allDesignCondsUsed.AlreadyExported = True
            allDesignCondsUsed.IsMulti = True
        End If
        For i = 1 To activeDoc.EnergyCentre.GetDesignConditionCount

            Dim tpdDsg As TPD.DesignConditionLoad = activeDoc.EnergyCentre.GetDesignCondition(i)
            Dim mydsg As New DesignCondition(tpdxEnums.DesignConditionType.Imported, tpdDsg.Name, tpdDsg.StartHour, tpdDsg.EndHour)
            mydsg.TPDObject = tpdDsg
            mydsg.AlreadyExported = True
            newModel.Plantroom.DesignConditions.Add(mydsg)
            existingDesignConds.Add(tpdDsg, mydsg)
        Next

        ' Used only as a marker inside usedDesignConds to record "no condition". It never reaches
        ' the model.
        Dim nullDesignCondUsed As New DesignCondition(tpdxEnums.DesignConditionType.Imported, rm.GetString("LBL_Null"), -1, -1)


        ' Circuits and groups are imported only from the chosen plantroom. With "create new"
        ' selected, only design conditions and fuel sources are carried over.
        If Not ExistingPlantroom Is Nothing Then

            'Assign Heating Groups
            For i = 1 To ExistingPlantroom.GetHeatingGroupCount
                Dim tpdHeatGroup As TPD.HeatingGroup = ExistingPlantroom.GetHeatingGroup(i)

                ' Each existing heating group becomes a named circuit plus a HeatGroup that keeps
                ' the TPD object, and both are flagged as already exported.
                Dim myCircuit As New BaseCircuit()
                myCircuit.Name = String.Format(rm.GetString("FMT_ExistingCircuit"), tpdHeatGroup.name)
                myCircuit.AlreadyExported = True
                Dim myGroup As New HeatGroup(myCircuit)
                myGroup.TPDObject = tpdHeatGroup
                newModel.Plantroom.Circuits.Add(myCircuit)
                newModel.Plantroom.HeatGroups.Add(myGroup)

                Dim usedDesignConds As New Collection(Of DesignCondition)

                For i2 As Integer = 1 To tpdHeatGroup.GetComponentCount()
                    Try
                        'Heat Coil
                        Dim tpdHeatCoil As TPD.HeatingCoil = tpdHeatGroup.GetComponent(i2)
                        Dim myHeatSys As HVACSystem = SysCompSystems(tpdHeatCoil.GetSystem)
                        Dim heatCoil As New compHeatCoil(myHeatSys)
                        heatCoil.TPDObject = tpdHeatCoil
                        heatCoil.Name = tpdHeatCoil.GetSystem.Name + ": " + tpdHeatCoil.Name
                        heatCoil.HeatingGroup = myGroup
                        ' A component with 0 conditions gets Nothing, one with 1 gets its mapped
                        ' copy, and one with more gets the multi placeholder, which also marks the
                        ' placeholder for inclusion. usedDesignConds collects the distinct
                        ' outcomes for the group.
                        Select Case tpdHeatCoil.GetDesignConditionCount
                            Case Is = 0
                                heatCoil.DesignCondition = Nothing

                                If Not usedDesignConds.Contains(nullDesignCondUsed) Then usedDesignConds.Add(nullDesignCondUsed)
                            Case Is = 1
                                heatCoil.DesignCondition = existingDesignConds(tpdHeatCoil.GetDesignCondition(1))
                                If Not usedDesignConds.Contains(existingDesignConds(tpdHeatCoil.GetDesignCondition(1))) Then usedDesignConds.Add(existingDesignConds(tpdHeatCoil.GetDesignCondition(1)))
                            Case Else
                                heatCoil.DesignCondition = allDesignCondsUsed
                                If Not usedDesignConds.Contains(allDesignCondsUsed) Then usedDesignConds.Add(allDesignCondsUsed)
                                requiresIgnore = True
                        End Select

                        myHeatSys.Components.Add(heatCoil)
                    Catch ex As Exception
                    End Try

                    'Zone Heating
                    Try
                        ' Radiators follow the same design-condition rules as coils and link back
                        ' through Group rather than HeatingGroup.
                        Dim tpdZoneHeating As TPD.Radiator = tpdHeatGroup.GetComponent(i2)
                        Dim myHeatSys As HVACSystem = SysCompSystems(tpdZoneHeating.GetSystem)
                        Dim zoneHeating As New compZoneHeating(myHeatSys)
                        zoneHeating.Type = rm.GetString("LBL_Radiator")
                        zoneHeating.TPDObject = tpdZoneHeating
                        zoneHeating.Name = tpdZoneHeating.GetSystem.Name + ": " + tpdZoneHeating.Name
                        zoneHeating.Group = myGroup

                        Select Case tpdZoneHeating.GetDesignConditionCount
                            Case Is = 0
                                zoneHeating.DesignCondition = Nothing
                                If Not usedDesignConds.Contains(nullDesignCondUsed) Then usedDesignConds.Add(nullDesignCondUsed)
                            Case Is = 1
                                zoneHeating.DesignCondition = existingDesignConds(tpdZoneHeating.GetDesignCondition(1))
                                If Not usedDesignConds.Contains(existingDesignConds(tpdZoneHeating.GetDesignCondition(1))) Then usedDesignConds.Add(existingDesignConds(tpdZoneHeating.GetDesignCondition(1)))
                            Case Else
                                zoneHeating.DesignCondition = allDesignCondsUsed
                                If Not usedDesignConds.Contains(allDesignCondsUsed) Then usedDesignConds.Add(allDesignCondsUsed)
                                requiresIgnore = True
                        End Select

                        myHeatSys.Components.Add(zoneHeating)
                    Catch ex As Exception
                    End Try

                Next i2

                ' The group takes a single condition only when all its components agree. For
                ' example, coils with {A}, {A} and {none} give usedDesignConds = {A, null marker},
                ' a count of 2, so the group gets the multi placeholder. Coils with only {A} give
                ' A, and an empty group gets Nothing.
                Select Case True
                    Case usedDesignConds.Count > 1
                        myGroup.DesignCondition = allDesignCondsUsed
                    Case usedDesignConds.Contains(allDesignCondsUsed)
                        myGroup.DesignCondition = allDesignCondsUsed
                    Case usedDesignConds.Count = 1
                        If usedDesignConds.Contains(nullDesignCondUsed) Then
                            myGroup.DesignCondition = Nothing
                        Else
                            myGroup.DesignCondition = usedDesignConds.First
                        End If
                    Case usedDesignConds.Count = 0
                        myGroup.DesignCondition = Nothing
                End Select

            Next i
            'Assign Cooling Groups
            For i = 1 To ExistingPlantroom.GetCoolingGroupCount
                Dim tpdCoolGroup As TPD.CoolingGroup = ExistingPlantroom.GetCoolingGroup(i)

                Dim myCircuit As New BaseCircuit()
                myCircuit.Name = String.Format(rm.GetString("FMT_ExistingCircuit"), tpdCoolGroup.name)
                myCircuit.AlreadyExported = True
                Dim myGroup As New CoolGroup(myCircuit)
                myGroup.TPDObject = tpdCoolGroup
                newModel.Plantroom.Circuits.Add(myCircuit)
                newModel.Plantroom.CoolGroups.Add(myGroup)

                Dim usedDesignConds As New Collection(Of DesignCondition)

                ' Cooling groups use the same rules as heating but import cooling coils only.
                For i2 As Integer = 1 To tpdCoolGroup.GetComponentCount
                    Try
                        'Cool Coil
                        Dim tpdCoolCoil As TPD.CoolingCoil = tpdCoolGroup.GetComponent(i2)
                        Dim myCoolSys As HVACSystem = SysCompSystems(tpdCoolCoil.GetSystem)
                        Dim coolCoil As New compCoolCoil(myCoolSys)
                        coolCoil.TPDObject = tpdCoolCoil
                        coolCoil.Name = tpdCoolCoil.GetSystem.Name + ": " + tpdCoolCoil.Name
                        coolCoil.CoolGroup = myGroup
                        Select Case tpdCoolCoil.GetDesignConditionCount
                            Case Is = 0
                                coolCoil.DesignCondition = Nothing
                                If Not usedDesignConds.Contains(nullDesignCondUsed) Then usedDesignConds.Add(nullDesignCondUsed)
                            Case Is = 1
                                coolCoil.DesignCondition = existingDesignConds(tpdCoolCoil.GetDesignCondition(1))
                                If Not usedDesignConds.Contains(existingDesignConds(tpdCoolCoil.GetDesignCondition(1))) Then usedDesignConds.Add(existingDesignConds(tpdCoolCoil.GetDesignCondition(1)))
                            Case Else
                                coolCoil.DesignCondition = allDesignCondsUsed
                                If Not usedDesignConds.Contains(allDesignCondsUsed) Then usedDesignConds.Add(allDesignCondsUsed)
                                requiresIgnore = True
                        End Select

                        myCoolSys.Components.Add(coolCoil)
                    Catch ex As Exception
                    End Try
                Next i2

                Select Case True
                    Case usedDesignConds.Count > 1
                        myGroup.DesignCondition = allDesignCondsUsed
                    Case usedDesignConds.Contains(allDesignCondsUsed)
                        myGroup.DesignCondition = allDesignCondsUsed

                    Case usedDesignConds.Count = 1
                        If usedDesignConds.Contains(nullDesignCondUsed) Then
                            myGroup.DesignCondition = Nothing
                        Else
                            myGroup.DesignCondition = usedDesignConds.First
                        End If
                    Case usedDesignConds.Count = 0
                        myGroup.DesignCondition = Nothing
                End Select
            Next i

            'Assign Refrigerant Groups
            For i = 1 To ExistingPlantroom.GetRefrigerantGroupCount
                ' Refrigerant groups are imported as circuits only, with no components and no
                ' design condition.
                Dim tpdRefGroup As TPD.RefrigerantGroup = ExistingPlantroom.GetRefrigerantGroup(i)

                Dim myCircuit As New BaseCircuit()
                myCircuit.Name = String.Format(rm.GetString("FMT_ExistingCircuit"), tpdRefGroup.name)
                myCircuit.AlreadyExported = True
                Dim myGroup As New RefGroup(myCircuit)
                myGroup.TPDObject = tpdRefGroup
                newModel.Plantroom.Circuits.Add(myCircuit)
                newModel.Plantroom.RefrigerantGroups.Add(myGroup)
                myGroup.DesignCondition = Nothing
            Next i

            'Assign DHW Groups
            For i = 1 To ExistingPlantroom.GetDHWGroupCount
                Dim tpdDHWGroup As TPD.DHWGroup = ExistingPlantroom.GetDHWGroup(i)

                Dim myCircuit As New BaseCircuit()
                myCircuit.Name = String.Format(rm.GetString("FMT_ExistingCircuit"), tpdDHWGroup.name)
                myCircuit.AlreadyExported = True
                Dim myGroup As New DHWGroup(myCircuit)
                myGroup.TPDObject = tpdDHWGroup
                newModel.Plantroom.Circuits.Add(myCircuit)
                newModel.Plantroom.DHWGroups.Add(myGroup)

                For i2 As Integer = 1 To tpdDHWGroup.GetComponentCount
                    Try
                        ' DHW components that are system zones link the matching model zone to
                        ' this group. This replaces the zone's TPDObject with the DHW-side system
                        ' zone.
                        Dim tpdDHWZone As TPD.SystemZone = tpdDHWGroup.GetComponent(i2)
                        ' Zones no longer in zdict throw here and are skipped, so the DHW links
                        ' cover only zones kept in the model.
                        Dim myZone As Zone = zdict.Item(tpdDHWZone.GetZoneLoad(1).GUID)
                        myZone.TPDObject = tpdDHWZone
                        myZone.DHWGroup = myGroup
                    Catch ex As Exception
                    End Try
                Next

            Next i

            'Assign electrical Groups
            For i = 1 To ExistingPlantroom.GetElectricalGroupCount
                Dim tpdElecGroup As TPD.ElectricalGroup = ExistingPlantroom.GetElectricalGroup(i)

                ' Electrical groups keep their name and TPD object but get no circuit.
                Dim myGroup As New ElecGroup
                myGroup.Name = tpdElecGroup.Name
                myGroup.TPDObject = tpdElecGroup
                myGroup.AlreadyExported = True
                newModel.Plantroom.ElectricGroups.Add(myGroup)
            Next i
        End If

        ' Added after all groups so that the placeholder is only listed when at least one item
        ' used it.
        If requiresIgnore Then newModel.Plantroom.DesignConditions.Add(allDesignCondsUsed)

        ' Fuel sources are taken from the whole energy centre, not only from the chosen plantroom.
        For i = 1 To activeDoc.EnergyCentre.GetFuelSourceCount
            Dim tpdSource As TPD.FuelSource = activeDoc.EnergyCentre.GetFuelSource(i)
            Dim mySource As New CustomFuelSource(tpdSource)
            mySource.AlreadyExported = True
            newModel.Plantroom.FuelSources.Add(mySource)
        Next

        ' The freshly built model replaces the project only once all the loading above has
        ' finished.
        TheProject = newModel

        ' Drops the combo's references to the TPD plantroom objects. The list is refilled when the
        ' wizard next enters page 1.
        For Each itm As PlantComboItem In Me.cmbPlantroom.Items
            itm.plantroom = Nothing
        Next
        Me.cmbPlantroom.Items.Clear()

    End Sub

    ''' <summary>
    ''' Returns the system zones under a component group in depth-first order, recursing into nested
    ''' groups. For example, a group holding Z1 and a subgroup with Z2 and Z3 yields Z1, Z2, Z3.
    ''' Components that are neither zones nor groups are skipped.
    ''' </summary>
    Private Function GetZoneComponents(ByVal group As TPD.ComponentGroup) As Collection(Of TPD.SystemZone)
        Dim systemZoneList As New Collection(Of TPD.SystemZone)

        'Assign zones
        For i = 1 To group.GetComponentCount
            Dim comp As TPD.SystemComponent = group.GetComponent(i)
            Try
                ' A failed COM cast throws, and the empty Catch treats that as "not this kind".
                Dim zcomp As TPD.SystemZone = comp
                systemZoneList.Add(zcomp)
            Catch ex As Exception
            End Try
            Try
                Dim grp As TPD.ComponentGroup = comp
                Dim subList As Collection(Of TPD.SystemZone) = GetZoneComponents(grp)
                While subList.Count > 0
                    Dim sZone As TPD.SystemZone = subList.First
                    subList.Remove(sZone)
                    systemZoneList.Add(sZone)
                End While
            Catch ex As Exception
            End Try
        Next i
        Return systemZoneList
    End Function

    ''' <summary>
    ''' Opens an existing tpdx project and then asks the user to relocate each TPD, TSD or TBD file
    ''' that cannot be opened. Cancelling any prompt exits the routine at once, leaving the success
    ''' label hidden.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click

        If dlgTPDx.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtImport.Text = dlgTPDx.FileName
            ' txtImport is filled before any path checks, so a later cancel still leaves text that
            ' WizardForm1_Next accepts.
            OpenProject(dlgTPDx.FileName)

            'Locate project files that cannot be accessed
            Dim TSDOpenDialog As New OpenFileDialog
            ' Relocation dialogs start in the folder of the opened project file.
            TSDOpenDialog.InitialDirectory = TheProjectPath.Substring(0, TheProjectPath.LastIndexOf(Path.DirectorySeparatorChar))
            TSDOpenDialog.CheckFileExists = True
            TSDOpenDialog.Multiselect = False
            ' The TPD is checked only when it is not the document already active, because the
            ' active document is open and needs no relocation.
            If Not activePath = TheProject.TPDFilePath Then
                If Not EDSL.Controls.FileAccess.TryOpenFile(TheProject.TPDFilePath) Then
                    If MsgBox(String.Format(rm.GetString("FMT_TPDFilePathCannotBeAccessedLocateFile"), ControlChars.NewLine, TheProject.TPDFilePath), _
                     MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                        TSDOpenDialog.Filter = String.Format(rm.GetString("FMT_TPDFilesFilterShort"), _
                            "|*.tpd")
                        ' Suggests the old file name inside the project folder. For example,
                        ' D:\old\plant.tpd becomes the project folder plus \plant.tpd.
                        TSDOpenDialog.FileName = TSDOpenDialog.InitialDirectory & TheProject.TPDFilePath.Substring(TheProject.TPDFilePath.LastIndexOf(Path.DirectorySeparatorChar))
                        Do
                            If TSDOpenDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                                ' Only a file with the same name, compared case-insensitively, is
                                ' accepted. Otherwise the dialog reopens until a match is chosen
                                ' or the user cancels.
                                If TheProject.TPDFilePath.Substring(TheProject.TPDFilePath.LastIndexOf(Path.DirectorySeparatorChar) + 1).ToLower = _
                                 TSDOpenDialog.FileName.Substring(TSDOpenDialog.FileName.LastIndexOf(Path.DirectorySeparatorChar) + 1).ToLower Then
                                    TheProject.TPDFilePath = TSDOpenDialog.FileName
                                    SaveProject()
                                    Exit Do
                                Else
                                    MsgBox(rm.GetString("LBL_FileNameDoesNotMatchPreviousFile"))
                                End If
                            Else
                                Exit Sub
                            End If
                        Loop
                    Else
                        Exit Sub
                    End If
                End If
            End If

            ' Each stored TSD is tested by opening it read-only, and a missing one is relocated
            ' through the same name-matching loop.
            For i = 0 To TheProject.TSDs.Count - 1
                Dim tsdPath As String = TheProject.TSDs.Item(i)
                If Not EDSL.Controls.FileAccess.TryOpenFileReadOnly(tsdPath) Then

                    If MsgBox(String.Format(rm.GetString("FMT_TSDFilePathCannotBeAccessedLocateFile"), ControlChars.NewLine, tsdPath), _
                     MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                        TSDOpenDialog.Filter = String.Format(rm.GetString("FMT_TSDFilesFilterShort"), _
                            "|*.tsd")
                        TSDOpenDialog.FileName = TSDOpenDialog.InitialDirectory & tsdPath.Substring(tsdPath.LastIndexOf(Path.DirectorySeparatorChar))
                        Do
                            If TSDOpenDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                                If tsdPath.Substring(tsdPath.LastIndexOf(Path.DirectorySeparatorChar) + 1).ToLower = _
                                 TSDOpenDialog.FileName.Substring(TSDOpenDialog.FileName.LastIndexOf(Path.DirectorySeparatorChar) + 1).ToLower Then
                                    TheProject.TSDs.Item(i) = TSDOpenDialog.FileName

                                    ' When the project's TPD is the active document, its in-memory
                                    ' TSD data is updated and the spare instance is released.
                                    ' Otherwise the TPD is opened, changed, saved and closed here.
                                    Dim doc As New TPD.TPDDoc
                                    'Use active project to update paths
                                    If activePath = TheProject.TPDFilePath Then
                                        EDSL.Controls.FileAccess.ClearCOMObject(doc)
                                        doc = activeDoc
                                    Else
                                        'Open project at previous tpd path and change tsd path
                                        If Not doc.Open(TheProject.TPDFilePath) Then
                                            MsgBox(rm.GetString("STR_TPDFileCouldNotBeOpenedTSD"), MsgBoxStyle.Critical)
                                            EDSL.Controls.FileAccess.ClearCOMObject(doc)
                                            Exit Sub
                                        End If
                                    End If
                                    ' Rewrites each TSD entry in the TPD that still points at the
                                    ' old path, so the TPD stays in step with the project.
                                    For j As Integer = 1 To doc.EnergyCentre.GetTSDDataCount
                                        Dim tsdData As TPD.TSDData = doc.EnergyCentre.GetTSDData(j)
                                        If tsdData.TSDPath = tsdPath Then
                                            tsdData.TSDPath = TSDOpenDialog.FileName
                                        End If
                                    Next
                                    ' The active document is neither saved nor closed here, only
                                    ' the one this routine opened.
                                    If Not activePath = TheProject.TPDFilePath Then
                                        doc.Save()
                                        doc.Close()
                                        EDSL.Controls.FileAccess.ClearCOMObject(doc)
                                    End If
                                    SaveProject()
                                    Exit Do
                                Else
                                    MsgBox(rm.GetString("LBL_FileNameDoesNotMatchPreviousFile"))
                                End If
                            Else
                                Exit Sub
                            End If
                        Loop
                    Else
                        Exit Sub
                    End If
                End If
            Next


            ' Each TBD found missing is relocated, and then every reference to its old path is
            ' rewritten, first inside each project TSD and then in the TPD's TSD data.
            For i = 0 To TheProject.TBDFilePaths.Count - 1
                Dim tbdPath As String = TheProject.TBDFilePaths.Item(i)
                If Not EDSL.Controls.FileAccess.TryOpenFile(tbdPath) Then
                    If MsgBox(String.Format(rm.GetString("FMT_TBDFilePathCannotBeAccessedLocateFile"), ControlChars.NewLine, tbdPath), _
                        MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                        TSDOpenDialog.Filter = String.Format(rm.GetString("FMT_TBDFileFilterShort"), _
                            "|*.tbd")
                        TSDOpenDialog.FileName = TSDOpenDialog.InitialDirectory & tbdPath.Substring(tbdPath.LastIndexOf(Path.DirectorySeparatorChar))
                        Do
                            If TSDOpenDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                                If tbdPath.Substring(tbdPath.LastIndexOf(Path.DirectorySeparatorChar) + 1).ToLower = _
                                 TSDOpenDialog.FileName.Substring(TSDOpenDialog.FileName.LastIndexOf(Path.DirectorySeparatorChar) + 1).ToLower Then
                                    TheProject.TBDFilePaths.Item(i) = TSDOpenDialog.FileName

                                    ' A TSD that cannot be opened is reported and skipped, and the
                                    ' loop continues with the rest.
                                    For Each tsppath In TheProject.TSDs

                                        Dim tsdDoc As New TSD.TSDDocument
                                        If tsdDoc.open(tsppath) Then
                                            If tsdDoc.SimulationData.buildingPath = tbdPath Then
                                                tsdDoc.SimulationData.buildingPath = TSDOpenDialog.FileName
                                                tsdDoc.save()
                                            End If
                                            tsdDoc.close()
                                        Else
                                            MsgBox(rm.GetString("STR_TSDFileCouldNotBeOpenedTBD"), MsgBoxStyle.Critical)
                                        End If
                                        EDSL.Controls.FileAccess.ClearCOMObject(tsdDoc)
                                    Next

                                    'use project document if active
                                    Dim prjdoc As New TPD.TPDDoc
                                    ' The TPD is handled as in the TSD loop: the active document
                                    ' is changed in memory, and any other TPD is opened, changed
                                    ' and saved.
                                    If activePath = TheProject.TPDFilePath Then
                                        EDSL.Controls.FileAccess.ClearCOMObject(prjdoc)
                                        prjdoc = activeDoc
                                    Else
                                        If Not prjdoc.Open(TheProject.TPDFilePath) Then
                                            MsgBox(rm.GetString("STR_TPDFileCouldNotBeOpenedTBD"), MsgBoxStyle.Critical)
                                            EDSL.Controls.FileAccess.ClearCOMObject(prjdoc)
                                            Exit Sub
                                        End If
                                    End If
                                    For j = 1 To prjdoc.EnergyCentre.GetTSDDataCount
                                        Dim tsdData As TPD.TSDData = prjdoc.EnergyCentre.GetTSDData(j)
                                        If tsdData.TBDPath = tbdPath Then
                                            tsdData.TBDPath = TSDOpenDialog.FileName
                                        End If
                                    Next
                                    If Not activePath = TheProject.TPDFilePath Then
                                        prjdoc.Save()
                                        prjdoc.Close()
                                        EDSL.Controls.FileAccess.ClearCOMObject(prjdoc)
                                    End If
                                    SaveProject()
                                    Exit Do
                                Else
                                    MsgBox(rm.GetString("LBL_FileNameDoesNotMatchPreviousFile"))
                                End If
                            Else
                                Exit Sub
                            End If
                        Loop
                    Else
                        Exit Sub
                    End If
                End If
            Next

            ' Shown only once every path check has passed without a cancel.
            lblImportDone.Visible = True

        End If

    End Sub

    ''' <summary>
    ''' Emptying the shared custom source list also clears CustomPopulated, so the list counts as
    ''' unfilled.
    ''' </summary>
    Public Sub ClearCustomSources()
        CustomFuelSources.Clear()
        CustomPopulated = False
    End Sub

    Public Sub AddCustomSource(ByVal src As TPD.FuelSource)
        CustomFuelSources.Add(src)
    End Sub


    ''' <summary>
    ''' Runs on every close, whether from SetLastPage or from the user closing the window.
    ''' </summary>
    Private Sub frmHost_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        CloseProject()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It opens the TSD read-only, reads its building path, and passes
    ''' the document and the worker to ImportTSD. The boolean outcome becomes e.Result.
    ''' </summary>
    Private Sub tsdImportThread_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles tsdImportThread.DoWork
        ' The worker thread needs its own UI culture so that the progress messages below are
        ' localised like the UI.
        Thread.CurrentThread.CurrentUICulture = CultureInfo.GetCultureInfo(OurLanguage)

        Dim filepath As String = CType(e.Argument, String)
        tsdImportThread.ReportProgress(1, String.Format(rm.GetString("FMT_TBDOpeningPathDotDotDot"), filepath))

        Dim tbdPath As String
        Dim tsdDoc As New TSD.TSDDocument

        ' The building path is read before the import, so it can be reported with the TSD on
        ' success.
        tsdDoc.openReadOnly(filepath)
        tbdPath = tsdDoc.SimulationData.buildingPath
        tsdImportThread.ReportProgress(2, rm.GetString("LBL_StartingImport"))

        If ImportTSD(tsdDoc, tsdImportThread) Then
            Dim cc As New Collection(Of String)
            cc.Add(filepath)
            cc.Add(tbdPath)
            ' Progress -1 carries the TSD and TBD paths to ProgressChanged. ProgressChanged runs
            ' on the UI thread, so the project and the list view are updated there rather than
            ' from this thread.
            tsdImportThread.ReportProgress(-1, cc)
            e.Result = True
        Else
            e.Result = False
        End If

    End Sub

    ''' <summary>
    ''' Handles both normal progress values and the -1 completion signal sent by DoWork.
    ''' </summary>
    Private Sub tsdImportThread_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles tsdImportThread.ProgressChanged
        If e.ProgressPercentage = -1 Then
            'Import Complete
            Dim cc As Collection(Of String) = e.UserState
            TheProject.TSDs.Add(cc(0))
            ' Splits on both separator kinds to show bare file names. For example, C:\x\run.tsd
            ' becomes run.tsd.
            Dim tsdFileName As String = cc(0).Split("/").Last.Split("\").Last
            Dim tbdFileName As String = cc(1).Split("/").Last.Split("\").Last
            Dim listItem As New ListViewItem(tsdFileName)
            listItem.SubItems.Add(tbdFileName)
            lvwTSD.Items.Add(listItem)
        Else
            progImport.Value = e.ProgressPercentage
            lblImport.Text = CType(e.UserState, String)
        End If
    End Sub

    ''' <summary>
    ''' Always unlocks the wizard. The progress controls are hidden only on success, so they stay
    ''' visible after a failure.
    ''' </summary>
    Private Sub tsdImportThread_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles tsdImportThread.RunWorkerCompleted
        WizardForm1.UnlockControls()
        btnAddTSD.Enabled = True
        ' The error is checked first because reading e.Result on a worker that threw raises an
        ' exception. AndAlso skips that read in the error case.
        If e.Error Is Nothing AndAlso CType(e.Result, Boolean) Then
            progImport.Visible = False
            lblImport.Visible = False
        Else
            MsgBox(rm.GetString("STR_ImportFailed") + ControlChars.NewLine + rm.GetString("STR_FixIssuesTSDAndRestart"))
        End If

    End Sub

    ''' <summary>
    ''' The plantroom choice is only read by DoTPDImport, which runs only for this option.
    ''' </summary>
    Private Sub radCurrent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radCurrent.CheckedChanged
        'Enable plantroom combo if using the active project
        If radCurrent.Checked Then
            Me.lblPlantroom.Enabled = True
            Me.cmbPlantroom.Enabled = True
        Else
            Me.lblPlantroom.Enabled = False
            Me.cmbPlantroom.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Pairs a display name with a TPD plantroom. The plantroom is Nothing for the "create new"
    ''' entry.
    ''' </summary>
    Private Class PlantComboItem
        Public text As String
        Public plantroom As TPD.PlantRoom
        Public Sub New(ByVal _text As String, ByVal _plantroom As TPD.PlantRoom)
            Me.text = _text
            Me.plantroom = _plantroom
        End Sub
        ''' <summary>
        ''' The combo box shows items through ToString, so this is the text the user sees.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return text
        End Function
    End Class

    ''' <summary>
    ''' Writes the project as a zipped XML file. The source file is copied first by adding "2013" to
    ''' its path, for example proj.tpdx becomes proj.tpdx2013. The copy is then opened and rewritten
    ''' in place, so the original file is left unchanged.
    ''' </summary>
    Public Sub Export(ByVal filepath As String)
        Dim newFilepath As String = filepath + "2013"
        System.IO.File.Copy(filepath, newFilepath, True)

        OpenProject(newFilepath)
        Try
            'Save xml document
            Dim doc As New Xml.XmlDocument
            ' The document root is TPDx with a Version of 1 and a Project element.
            ' TheProject.Serialise fills that element through XmlWrapperWriter.
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "UTF-8", ""))
            Dim tpdxnode As Xml.XmlElement = doc.CreateElement("TPDx")
            Dim versionNode As Xml.XmlElement = doc.CreateElement("Version")
            versionNode.AppendChild(doc.CreateTextNode(CStr(1)))
            tpdxnode.AppendChild(versionNode)
            doc.AppendChild(tpdxnode)
            Dim xmlWrapper As New XmlWrapperWriter(doc, doc.CreateElement("Project"))
            tpdxnode.AppendChild(xmlWrapper._node)
            TheProject.Serialise(xmlWrapper)
            CloseProject()

            ' The XML is saved to memory and stored as the single zip entry "database". Saving the
            ' zip overwrites the copied file.
            Using zip1 As ZipFile = New ZipFile()
                Using zipStream As MemoryStream = New MemoryStream()
                    doc.Save(zipStream)
                    ' The stream is rewound after saving so that the zip entry reads the XML from
                    ' its start.
                    zipStream.Seek(0, SeekOrigin.Begin)
                    zip1.AddEntry("database", zipStream)
                    zip1.Save(newFilepath)
                End Using
            End Using
        Catch ex As Exception
            ' Any failure in serialising or zipping is reported to the user instead of being
            ' passed on to the caller.
            MsgBox(String.Format("Error saving file: {0}", ex.Message))
        End Try
    End Sub

End Class
