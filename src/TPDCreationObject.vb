' Creates or reuses a TPD document from the in-memory Model and fills it with plant, systems,
' schedules and surfaces. The work runs on three BackgroundWorkers in a fixed order: PerformTask
' starts the file-creation worker, its completion handler calls TSDImport, and TSDImport starts
' one TSD import worker per call until the index passes the list, after which it starts the
' generation worker. All three workers share the tpdDoc field, so the creation step must finish
' before any import or generation touches the document. Cancellation is checked through both each
' worker's CancellationPending and the shared isCancelled flag. Progress goes to a host window as
' posted Windows messages.
Imports System.ComponentModel
Imports EDSL.Controls
Imports System.Runtime.InteropServices

''' <summary>
''' Once isCancelled is set it is never cleared, so after an abort or a failed creation this
''' instance cannot run again and a new one is needed.
''' </summary>
<ComVisible(False)> Public Class TPDCreationObject
    Private msgCtrl As Form
    ''' <summary>
    ''' Window handle that receives progress messages; it stays 0 with the single-argument
    ''' constructor, and ReportProgress then posts nothing.
    ''' </summary>
    Private _messageTarget As Integer
    ''' <summary>
    ''' These codes are sent as the message's wParam; lParam is 0 for a normal step, -1 when
    ''' MSG_COMPLETE reports a cancel or failure, or the system index for MSG_SETUPSYSTEM.
    ''' </summary>
    Public Const MSG_STARTING As Integer = 1000
    Public Const MSG_FILECREATED As Integer = 1001
    Public Const MSG_IMPORTINGTSD As Integer = 1002
    Public Const MSG_SCHEDULING As Integer = 1003
    Public Const MSG_SETUPSYSTEM As Integer = 1004
    Public Const MSG_SAVING As Integer = 1005
    Public Const MSG_COMPLETE As Integer = 1006
    Public Const MSG_DC As Integer = 1007
    Public Const MSG_FUEL As Integer = 1008
    Public Const MSG_ELEC As Integer = 1009
    Public Const MSG_RENEW As Integer = 1010
    Public Const MSG_HEAT As Integer = 1011
    Public Const MSG_DHW As Integer = 1012
    Public Const MSG_COOL As Integer = 1013
    Public Const MSG_AIR As Integer = 1014
    Public Const MSG_WATER As Integer = 1015
    Public Const MSG_FUELGRP As Integer = 1016

    ''' <summary>
    ''' Each worker field is replaced with a new instance when its stage starts, so AbortTask
    ''' cancels only the most recently started worker of each kind.
    ''' </summary>
    Private WithEvents _createThread As BackgroundWorker 'background thread to create a new Tpd file
    Private WithEvents _tsdThread As BackgroundWorker    'background thread to import TSD data
    Private WithEvents _genThread As BackgroundWorker    'background thread to generate the plant items
    Private modelfield As Model
    ''' <summary>
    ''' Position in modelfield.TSDs of the next TSD to import; CreateTaskComplete resets it to 0 and
    ''' each TSDImport call that starts a worker advances it by one.
    ''' </summary>
    Private tsdImportIndex As Integer  'index of TSD being imported

    ''' <summary>
    ''' Shared abort flag checked alongside CancellationPending, because a worker created after
    ''' AbortTask ran starts with no pending cancellation of its own.
    ''' </summary>
    Private isCancelled As Boolean = False
    Public ReadOnly Property TheModel() As Model
        Get
            Return modelfield
        End Get
    End Property

    'Constructor for when not using a progress dialog
    Public Sub New(ByVal _model As Model)
        ' With no target handle, the tasks still run but ReportProgress posts nothing.
        modelfield = _model
    End Sub

    'Constructor for when using a progress dialog and callback
    Public Sub New(ByVal _target As Integer, ByVal _model As Model)
        ' _target is the handle of the window that will receive the progress messages described
        ' above ReportProgress.
        _messageTarget = _target
        modelfield = _model
    End Sub

    ''' <summary>
    ''' Entry point for the whole chain; only the creation worker is started here, and the later
    ''' stages follow from its RunWorkerCompleted handler.
    ''' </summary>
    Public Sub PerformTask()
        _createThread = New BackgroundWorker
        _createThread.WorkerReportsProgress = True
        _createThread.WorkerSupportsCancellation = True
        _createThread.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Sets the flag first so any stage that starts later also sees the abort, then asks each
    ''' worker that exists to cancel; the workers stop only at their next explicit check.
    ''' </summary>
    Public Sub AbortTask()
        isCancelled = True
        If Not _createThread Is Nothing Then
            _createThread.CancelAsync()
        End If

        If Not _tsdThread Is Nothing Then
            _tsdThread.CancelAsync()
        End If

        If Not _genThread Is Nothing Then
            _genThread.CancelAsync()
        End If

    End Sub

    ''' <summary>
    ''' Document shared by all three workers: created or taken from the host in PerformCreateTask,
    ''' filled by the import and generation workers, and set to Nothing when generation ends or is
    ''' cancelled.
    ''' </summary>
    Private tpdDoc As TPD.TPDDoc
    ''' <summary>
    ''' Used for localized user messages, step names and the names of the schedules and electrical
    ''' groups that the generation step creates or searches for.
    ''' </summary>
    Dim rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' Runs on a worker thread; the UI culture is set first so every rm.GetString call on this
    ''' thread returns text in TPDxGlobals.OurLanguage.
    ''' </summary>
    Private Sub PerformCreateTask(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _createThread.DoWork

        'set thread culture to main thread for localising strings
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.GetCultureInfo(TPDxGlobals.OurLanguage)

        Try

            ' A cancel before anything is done skips MSG_STARTING as well.
            If _createThread.CancellationPending Then Exit Sub
            ReportProgress(MSG_STARTING, 0)

            ' For the Systems launch client the host's already-open document is reused; every
            ' other client gets a fresh TPDDoc that this class later releases.
            If TPDxGlobals.LaunchClient = tpdxEnums.LaunchClientType.Systems Then
                tpdDoc = TPDxGlobals.activeDoc
            Else
                tpdDoc = New TPD.TPDDoc
            End If

            If _createThread.CancellationPending Or isCancelled Then Exit Sub

            ' When working on an existing file the document is used as it is, and no file is
            ' created at modelfield.TPDFilePath.
            If Not TPDxGlobals.ExistingFile Then
                tpdDoc.Create(modelfield.TPDFilePath)
            End If


            If _createThread.CancellationPending Or isCancelled Then Exit Sub


        Catch ex As Exception

            ' Setting isCancelled makes CreateTaskComplete post MSG_COMPLETE with -1 instead of
            ' moving on to the TSD import.
            MsgBox(rm.GetString("LBL_FailedCreatingTPDFile"))
            isCancelled = True
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' A cancelled or failed creation ends the run here with MSG_COMPLETE and -1; otherwise it
    ''' reports the file as created and starts the TSD stage from the first entry.
    ''' </summary>
    Private Sub CreateTaskComplete(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _createThread.RunWorkerCompleted
        If e.Cancelled Or isCancelled Then
            ReportProgress(MSG_COMPLETE, -1)
            Exit Sub
        End If
        ReportProgress(MSG_FILECREATED, 0)

        tsdImportIndex = 0
        TSDImport()
    End Sub

    ''' <summary>
    ''' Each call starts at most one import worker, for the TSD at tsdImportIndex, and advances the
    ''' index; a call made once the index equals the count starts the generation worker instead, so
    ''' an empty TSD list goes straight to generation.
    ''' </summary>
    Public Sub TSDImport()
        'go through the TSD list and kick off a TSD import thread for each TSD
        If tsdImportIndex < modelfield.TSDs.Count Then

            ' A pending cancel on the previous import worker, or an abort, ends the chain with
            ' MSG_COMPLETE and -1 before another TSD is started.
            If (Not _tsdThread Is Nothing AndAlso _tsdThread.CancellationPending) Or isCancelled Then
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If

            _tsdThread = New BackgroundWorker
            _tsdThread.WorkerReportsProgress = True
            _tsdThread.WorkerSupportsCancellation = True
            ' The TSD path is passed as the worker argument and read back from e.Argument in
            ' PerformTSDImportTask.
            _tsdThread.RunWorkerAsync(modelfield.TSDs(tsdImportIndex))
            tsdImportIndex += 1

        Else
            'once they've all been done then we can start generating the plant
            _genThread = New BackgroundWorker
            _genThread.WorkerReportsProgress = True
            _genThread.WorkerSupportsCancellation = True
            _genThread.RunWorkerAsync()
        End If

    End Sub

    ''' <summary>
    ''' Imports the TSD whose path arrives in e.Argument into tpdDoc's energy centre; any failure,
    ''' including the user giving up while waiting, is reported and ends with MSG_COMPLETE and -1.
    ''' </summary>
    Private Sub PerformTSDImportTask(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _tsdThread.DoWork
        'set thread culture to main thread for localising strings
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.GetCultureInfo(TPDxGlobals.OurLanguage)

        Try

            'import the latest TSD data into the current model

            Dim timeoutCtr As Integer = 0

            'wait til the TSD is no longer in use by TPS if it is being used
            While EDSL.Controls.FileAccess.IsFileOpen(CStr(e.Argument))

                ' The file is polled once a second; after 10 polls, about ten seconds, the user is
                ' asked whether to keep waiting.
                System.Threading.Thread.Sleep(1000)
                timeoutCtr += 1

                ' Answering Yes resets the counter, so another ten seconds pass before the next
                ' prompt.
                If timeoutCtr = 10 Then
                    If MsgBox(rm.GetString("STR_UnableToOpenTSDKeepWaiting"), vbYesNo) = MsgBoxResult.Yes Then
                        timeoutCtr = 0
                    Else
                        ' Answering No throws, and the Catch below turns that into a failure
                        ' message and MSG_COMPLETE with -1.
                        Throw New System.Exception(rm.GetString("LBL_TSDInUseUserCancelledImport"))
                    End If
                End If
            End While

            ReportProgress(MSG_IMPORTINGTSD, 0)
            ' _messageTarget is passed on so the import can report its own progress to the same
            ' window.
            tpdDoc.EnergyCentre.AddTSDData(CType(e.Argument, String), _messageTarget)

        Catch ex As Exception
            ' The exception text is placed in the localized format string so the user sees why the
            ' import failed.
            MsgBox(String.Format(rm.GetString("FMT_FailedImportingTSDMessage"), ex.Message))
            ReportProgress(MSG_COMPLETE, -1)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Fills tpdDoc in a fixed order: design conditions, fuel sources, electrical groups, fuel
    ''' groups, renewables, heating, refrigerant, DHW and cooling groups, air-side systems,
    ''' electrical meters, schedules, waterside circuits, then surfaces, and finally saves. Fuel
    ''' sources must exist before the meter step looks for one, and systems must be exported before
    ''' schedules are attached to them.
    ''' </summary>
    Private Sub PerformGenTask(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _genThread.DoWork
        'set thread culture to main thread for localising strings
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.GetCultureInfo(TPDxGlobals.OurLanguage)

        ' Updated to a localized step name before each stage, so the Catch can tell the user which
        ' stage threw.
        Dim stepFailedAt As String = ""
        Try
            stepFailedAt = rm.GetString("LBL_PreparingObjects")

            'the point in the window where we are drawing the next plant element
            Dim drawingPoint As Point = New Point(100, 100)

            'we need to keep a track of how far down the drawing point has been so when it moves to a 
            'new row we know from what point. The value is used when dealing with Electrical Groups etc
            Dim maxDrawingPoint_Y As Integer = 100

            'we also need to keep track of the next point on the y axiz because circuits change in depth
            Dim nextYDrawPoint As Integer = 270 'the value will increment by the size of the largest circuit in the circuits for loop

            Dim tpdPlantRoom As TPD.PlantRoom

            ReportProgress(MSG_DC, 0)
            'design condition
            If _genThread.CancellationPending Or isCancelled Then
                ' Every cancel check uses the same cleanup: the COM document is released only when
                ' this class created it, because for the Systems client it belongs to the host,
                ' and then MSG_COMPLETE is posted with -1.
                If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
                tpdDoc = Nothing
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If

            stepFailedAt = rm.GetString("LBL_SettingUpDesignConditions")
            ' Design conditions and fuel sources are exported to the energy centre itself, not to
            ' a plant room.
            For Each dc As DesignCondition In modelfield.Plantroom.DesignConditions
                dc.Export(tpdDoc.EnergyCentre)
            Next

            'there is no point in doing a project note unless two plantrooms are enabled  and there is an existing TPD that needs to be added to.
            If Not TPDxGlobals.ExistingPlantroom Is Nothing Then
                'we have already created a project note when we read in the existing TPD prior to running the TDL.
                'In that TDL projects note we have already put in the project note. Therefore here we are actually
                'dealing with the new TPD file which is the current docment. No project note needed.
                'Instead we just need to set the plantroom to be the new plantroom
                tpdPlantRoom = TPDxGlobals.ExistingPlantroom
            Else
                ' A new plant room is added only when TPDxGlobals.ExistingPlantroom is not set;
                ' otherwise all later exports go into that existing plant room.
                tpdPlantRoom = tpdDoc.EnergyCentre.AddPlantRoom
            End If

            ReportProgress(MSG_FUEL, 0)
            'fuel sources
            If _genThread.CancellationPending Or isCancelled Then
                If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
                tpdDoc = Nothing
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If

            stepFailedAt = rm.GetString("LBL_SettingUpFuelSources")
            For Each fs As FuelSource In modelfield.Plantroom.FuelSources
                fs.Export(tpdDoc.EnergyCentre)
            Next

            ReportProgress(MSG_ELEC, 0)
            'electrical circuits
            stepFailedAt = rm.GetString("LBL_SettingUpElectricalCircuits")
            For Each ec As ElecGroup In modelfield.Plantroom.ElectricGroups

                ' Items are laid out left to right 100 apart from X=100; once X passes 1900 the
                ' next row starts at X=100, 170 lower, so a row holds 19 items, at X=100 through
                ' 1900.
                ec.Export(tpdPlantRoom).SetPosition(drawingPoint.X, drawingPoint.Y)
                'move the drawing point along and check to see if needs to be moved down to the next line
                drawingPoint.X += 100
                If drawingPoint.X > 1900 Then
                    drawingPoint.X = 100
                    drawingPoint.Y += 170
                    maxDrawingPoint_Y = drawingPoint.Y
                End If

            Next

            If _genThread.CancellationPending Or isCancelled Then
                If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
                tpdDoc = Nothing
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If
            ReportProgress(MSG_FUELGRP, 0)
            stepFailedAt = rm.GetString("LBL_SettingUpFuelGroups")
            For Each fg As FuelGroup In modelfield.Plantroom.FuelGroups

                ' Fuel groups carry on from wherever the electrical groups left the drawing point
                ' instead of starting a new row.
                fg.Export(tpdPlantRoom).SetPosition(drawingPoint.X, drawingPoint.Y)
                'move the drawing point along and check to see if needs to be moved down to the next line
                drawingPoint.X += 100
                If drawingPoint.X > 1900 Then
                    drawingPoint.X = 100
                    drawingPoint.Y += 170
                    maxDrawingPoint_Y = drawingPoint.Y
                End If

            Next

            If _genThread.CancellationPending Or isCancelled Then
                If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
                tpdDoc = Nothing
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If

            ReportProgress(MSG_RENEW, 0)
            'renewables
            stepFailedAt = rm.GetString("LBL_SettingUpRenewables")
            For Each r As Renewable In modelfield.Plantroom.Renewables
                ' Export places the renewable itself at drawingPoint, and the point moves on only
                ' when an object was actually created, so skipped renewables leave no gap.
                If Not r.Export(tpdPlantRoom, drawingPoint) Is Nothing Then
                    drawingPoint.X += 100
                    If drawingPoint.X > 1900 Then
                        drawingPoint.X = 100
                        drawingPoint.Y += 170
                        maxDrawingPoint_Y = drawingPoint.Y
                    End If
                End If

            Next

            If _genThread.CancellationPending Or isCancelled Then
                If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
                tpdDoc = Nothing
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If

            'export Heating Circuits

            ReportProgress(MSG_HEAT, 0)
            stepFailedAt = rm.GetString("LBL_SettingUpHeatingCircuits")
            For Each hc As HeatGroup In modelfield.Plantroom.HeatGroups
                ' Heating, refrigerant, DHW and cooling groups are exported without positions, so
                ' they do not move the drawing point.
                hc.Export(tpdPlantRoom)
            Next

            If _genThread.CancellationPending Or isCancelled Then
                If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
                tpdDoc = Nothing
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If

            stepFailedAt = rm.GetString("LBL_SettingUpRefrigerantCircuits")
            For Each rc As RefGroup In modelfield.Plantroom.RefrigerantGroups
                rc.Export(tpdPlantRoom)
            Next

            If _genThread.CancellationPending Or isCancelled Then
                If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
                tpdDoc = Nothing
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If

            ReportProgress(MSG_DHW, 0)
            stepFailedAt = rm.GetString("LBL_SettingUpDHWCircuits")
            For Each dhw As DHWGroup In modelfield.Plantroom.DHWGroups
                dhw.Export(tpdPlantRoom)
            Next

            If _genThread.CancellationPending Or isCancelled Then
                If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
                tpdDoc = Nothing
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If

            ReportProgress(MSG_COOL, 0)
            stepFailedAt = rm.GetString("LBL_SettingUpCoolingCircuits")
            For Each cc As CoolGroup In modelfield.Plantroom.CoolGroups
                cc.Export(tpdPlantRoom)
            Next

            If _genThread.CancellationPending Or isCancelled Then
                If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
                tpdDoc = Nothing
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If

            ReportProgress(MSG_AIR, 0)
            stepFailedAt = rm.GetString("LBL_SettingUpAirsideSystems")
            'setup the air side systems
            'each zone will have to be dealt with manually in phase 2
            Dim TPDexistingSystems As New System.Collections.ObjectModel.Collection(Of String)
            Dim tpdSystem As TPD.System
            ' Finds plant room systems whose GUID matches the single system zone group of a zone
            ' that has an assigned system, so they can be removed and exported again from the
            ' model.
            For Each z As Zone In modelfield.Zones
                'An existing system exists if the zonegroup is one big zone group and it has a system
                If z.ZoneGroups.Count = 1 AndAlso z.ZoneGroups.First.IsSystem AndAlso Not z.System Is Nothing AndAlso z.System.Type <> tpdxEnums.SystemType.sysUnassigned Then
                    ' The plant room's systems are indexed from 1; the search stops at the first
                    ' GUID match, and a GUID already recorded is not added twice.
                    For i As Integer = 1 To tpdPlantRoom.GetSystemCount
                        tpdSystem = tpdPlantRoom.GetSystem(i)

                        If tpdSystem.GUID = z.ZoneGroups.First.GUID Then
                            If TPDexistingSystems.Contains(tpdSystem.GUID) Then
                                'this system has already been added
                                Exit For
                            Else
                                TPDexistingSystems.Add(tpdSystem.GUID)
                                Exit For
                            End If

                        End If
                    Next
                End If
            Next
            ' Removal is done after the search so that the 1-based indexes used above are not
            ' shifted while they are still being read.
            For Each s As String In TPDexistingSystems
                tpdPlantRoom.RemoveSystem(s)
            Next
            For i As Integer = 0 To modelfield.Systems.Count - 1
                ' lParam here is the 0-based system index, so the host can show how far through
                ' modelfield.Systems the export is; Nothing entries and excluded systems are
                ' counted but not exported.
                ReportProgress(MSG_SETUPSYSTEM, i)
                If modelfield.Systems(i) Is Nothing Then Continue For
                If Not modelfield.Systems(i).ExcludeFromExport Then
                    modelfield.Systems(i).Export(tpdDoc, tpdPlantRoom)
                End If
            Next

            If _genThread.CancellationPending Or isCancelled Then
                If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
                tpdDoc = Nothing
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If
            'setup the electrical meters for zone lighting and systems fans and equipment
            'this only works really well for zone lighting

            If TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.UKBRStudio Then
                ' Lighting and equipment meter groups are found by their localized names in the
                ' plant room, or created, then linked to every zone and to an electrical fuel
                ' source.
                Dim zoneElecLighting As TPD.ElectricalGroup = Nothing
                Dim zoneElecEquip As TPD.ElectricalGroup = Nothing
                For elecGroupIndex As Integer = 1 To tpdPlantRoom.GetComponentCount
                    Dim tpdComp As TPD.ElectricalGroup = Nothing
                    Try
                        ' Components that are not electrical groups fail the cast and are skipped.
                        tpdComp = CType(tpdPlantRoom.GetComponent(elecGroupIndex), TPD.ElectricalGroup)
                    Catch ex As Exception
                        Continue For
                    End Try

                    ' Only the first group with each name is kept, so a duplicate name later in
                    ' the list is ignored.
                    If tpdComp.Name = rm.GetString("LBL_ElectricalGroupLighting") Then
                        If zoneElecLighting Is Nothing Then
                            zoneElecLighting = tpdComp
                        End If
                    End If

                    If tpdComp.Name = rm.GetString("LBL_ElectricalGroupEquipment") Then
                        If zoneElecEquip Is Nothing Then
                            zoneElecEquip = tpdComp
                        End If
                    End If

                Next

                ' A missing group is created at the current drawing point, and the point moves on
                ' 100 so the equipment group does not sit on top of it.
                If zoneElecLighting Is Nothing Then
                    zoneElecLighting = tpdPlantRoom.AddElectricalGroup

                    zoneElecLighting.Name = rm.GetString("LBL_ElectricalGroupLighting")
                    zoneElecLighting.SetPosition(drawingPoint.X, drawingPoint.Y)
                    drawingPoint.X += 100
                End If

                If zoneElecEquip Is Nothing Then
                    zoneElecEquip = tpdPlantRoom.AddElectricalGroup
                    zoneElecEquip.Name = rm.GetString("LBL_ElectricalGroupEquipment")
                    zoneElecEquip.SetPosition(drawingPoint.X, drawingPoint.Y)
                    drawingPoint.X += 100
                End If

                Dim electricalMeterFuelSource As TPD.FuelSource = Nothing

                ' Picks the first electrical fuel source whose highest cost is above zero; the
                ' variable is cleared at the end of every pass that does not exit, so after the
                ' loop it holds either that source or Nothing.
                For fsCurIdx As Integer = 1 To tpdDoc.EnergyCentre.GetFuelSourceCount
                    electricalMeterFuelSource = tpdDoc.EnergyCentre.GetFuelSource(fsCurIdx)

                    ' The COM Boolean is compared with -1, the value that means true there.
                    If electricalMeterFuelSource.Electrical = -1 Then
                        'electrical meter we need to determine the most expensive cost to report
                        Dim maxCost As Single = 0
                        ' The highest rate is taken from the peak cost, from the 24 hourly values,
                        ' or from the 8760 hourly values of a year, depending on the time-of-use
                        ' type; other types only use the off-peak cost below.
                        Select Case electricalMeterFuelSource.TimeOfUseType
                            Case TPD.tpdTimeOfUseType.tpdTimeOfUseType_OFF_PEAK_PEAK
                                maxCost = Math.Max(maxCost, electricalMeterFuelSource.PeakCost)

                            Case TPD.tpdTimeOfUseType.tpdTimeOfUseType_HOURLY
                                For valueCurIdx As Integer = 1 To 24
                                    maxCost = Math.Max(maxCost, electricalMeterFuelSource.GetHourlyValue(valueCurIdx))
                                Next

                            Case TPD.tpdTimeOfUseType.tpdTimeOfUseType_YEARLY
                                For valueCurIdx As Integer = 1 To 8760
                                    maxCost = Math.Max(maxCost, electricalMeterFuelSource.GetYearlyValue(valueCurIdx))
                                Next

                        End Select

                        ' The off-peak cost is always included, so a source with off-peak 0.05 and
                        ' peak 0.12 gives maxCost 0.12, while one with every cost 0 is passed
                        ' over.
                        maxCost = Math.Max(maxCost, electricalMeterFuelSource.OffPeakCost)

                        ' Leaving the loop here keeps electricalMeterFuelSource set to this
                        ' source, because the clearing line below is skipped.
                        If maxCost > 0 Then
                            Exit For
                        End If
                    End If

                    electricalMeterFuelSource = Nothing
                Next

                If Not electricalMeterFuelSource Is Nothing Then
                    ' The fuel source goes only into an empty first slot, so a group that already
                    ' had one keeps it.
                    If zoneElecLighting.GetFuelSource(1) Is Nothing Then
                        zoneElecLighting.SetFuelSource(1, electricalMeterFuelSource)
                    End If

                    If zoneElecEquip.GetFuelSource(1) Is Nothing Then
                        zoneElecEquip.SetFuelSource(1, electricalMeterFuelSource)
                    End If

                    electricalMeterFuelSource = Nothing
                End If

                ' Slot 1 of each zone gets the equipment group and slot 2 the lighting group;
                ' zones without a TPD object are skipped.
                For Each zone As Zone In modelfield.Zones
                    If Not zone.TPDObject Is Nothing Then
                        zone.TPDObject.SetElectricalGroup1(zoneElecEquip)
                        zone.TPDObject.SetElectricalGroup2(zoneElecLighting)
                    End If
                Next
                zoneElecLighting = Nothing
                zoneElecEquip = Nothing
            End If
            Dim occSched As TPD.PlantSchedule = Nothing
            Dim SysDVFanSched As TPD.PlantSchedule = Nothing
            Dim systemSched As TPD.PlantSchedule = Nothing
            Dim ZDVCoolSched As TPD.PlantSchedule = Nothing
            Dim ZDVHeatSched As TPD.PlantSchedule = Nothing

            ''''''''''''''''''''''''''''''''''''''''''
            ''
            ''    Schedule Definition and System attachment
            ''
            ''''''''''''''''''''''''''''''''''''''''''''
            If TPDxGlobals.LaunchClient = tpdxEnums.LaunchClientType.UKBRStudio Then
                ' For UKBRStudio the plant room makes its own schedules, which are then found by
                ' name: the type string, then the zone or system name, then "Occupancy Schedule"
                ' or "System Schedule", joined with " - ".
                tpdPlantRoom.GenerateSystemSchedules()
                'if the system created Ideal Loads systems for NV or DOAS systems to audit, we need to add schedules to them too
                For Each sys As HVACSystem In modelfield.Systems
                    If sys.ExcludeFromExport Then Continue For

                    Select Case sys.Type
                        ' For these types the schedules are looked up and applied per member using
                        ' the member's zone name; TasAssert checks that each lookup found a
                        ' schedule.
                        Case tpdxEnums.SystemType.sysCAVRooftop, tpdxEnums.SystemType.sysChilledCeilingChilledBeam, tpdxEnums.SystemType.sysDisplacementVent,
                            tpdxEnums.SystemType.sysFancoil, tpdxEnums.SystemType.sysMechVent, tpdxEnums.SystemType.sysMixedMode,
                            tpdxEnums.SystemType.sysVRF, tpdxEnums.SystemType.sysVRFMechVent, tpdxEnums.SystemType.sysFancoilHeatingOnly
                            For Each mem As HVACSystemMember In sys.Members
                                occSched = tpdDoc.EnergyCentre.GetSchedule(mem.TypeStr & " - " & mem.Zone.Name & " - Occupancy Schedule")
                                TPDxGlobals.TasAssert(Not occSched Is Nothing)
                                mem.ApplyOccupancySchedule(occSched)

                                'and the HVAC schedule
                                systemSched = tpdDoc.EnergyCentre.GetSchedule(mem.TypeStr & " - " & mem.Zone.Name & " - System Schedule")
                                TPDxGlobals.TasAssert(Not systemSched Is Nothing)
                                mem.SetOperableHours(systemSched)
                            Next

                            If sys.Type = tpdxEnums.SystemType.sysDisplacementVent Then
                                ' The displacement-vent heating and cooling schedules are created
                                ' on the first such system and reused, so every displacement-vent
                                ' system shares the same two.
                                If ZDVHeatSched Is Nothing And ZDVCoolSched Is Nothing Then
                                    ZDVHeatSched = tpdPlantRoom.GetEnergyCentre.AddSchedule(TPD.tpdScheduleType.tpdScheduleType_DAILY_WEEKLY)
                                    ZDVCoolSched = tpdPlantRoom.GetEnergyCentre.AddSchedule(TPD.tpdScheduleType.tpdScheduleType_DAILY_WEEKLY)
                                    ZDVHeatSched.Name = rm.GetString("LBL_DisplacementVentHeatingSchedule")
                                    ZDVCoolSched.Name = rm.GetString("LBL_DisplacementVentCoolingSchedule")

                                    ZDVHeatSched.FunctionType = TPD.tpdScheduleFunctionType.tpdScheduleFunctionType_VALUE
                                    ZDVCoolSched.FunctionType = TPD.tpdScheduleFunctionType.tpdScheduleFunctionType_VALUE

                                    ZDVHeatSched.FunctionLoads = TPD.tpdScheduleLoads.tpdScheduleLoads_HEATING
                                    ZDVCoolSched.FunctionLoads = TPD.tpdScheduleLoads.tpdScheduleLoads_COOLING
                                End If
                                For Each mem As sysDisplacementVentMember In sys.Members
                                    mem.HeatingCoil.TPDObject.SetSchedule(ZDVHeatSched)
                                    mem.CoolingCoil.TPDObject.SetSchedule(ZDVCoolSched)
                                Next

                            End If
                        ' For these types one pair of schedules is looked up by system name and
                        ' applied to the whole system rather than to each member.
                        Case tpdxEnums.SystemType.sysCAVTerminal, tpdxEnums.SystemType.sysCAVReheat, tpdxEnums.SystemType.sysFATVAV _
                            , tpdxEnums.SystemType.sysExtractOnly, tpdxEnums.SystemType.sysMechVentRecirc, tpdxEnums.SystemType.sysNatVent _
                            , tpdxEnums.SystemType.sysVAV, tpdxEnums.SystemType.sysVRFGrpMechVent

                            'the occupancy schedule
                            occSched = tpdDoc.EnergyCentre.GetSchedule(sys.TypeStr & " - " & sys.Name & " - Occupancy Schedule")

                            TPDxGlobals.TasAssert(Not occSched Is Nothing)
                            sys.ApplyOccupancySchedule(occSched)

                            systemSched = tpdDoc.EnergyCentre.GetSchedule(sys.TypeStr & " - " & sys.Name & " - System Schedule")
                            TPDxGlobals.TasAssert(Not systemSched Is Nothing)
                            sys.SetOperableHours(systemSched)


                    End Select
                Next
                ' Skips the generic schedule block below, which would otherwise add a second set
                ' of schedules.
                GoTo HVACContinues
            End If


            ' Other clients get three new shared schedules: occupancy, system on/off, and a zone
            ' multiplier schedule that is held in ZDVCoolSched but named as the zone schedule.
            occSched = tpdPlantRoom.GetEnergyCentre.AddSchedule(TPD.tpdScheduleType.tpdScheduleType_DAILY_WEEKLY)
            systemSched = tpdPlantRoom.GetEnergyCentre.AddSchedule(TPD.tpdScheduleType.tpdScheduleType_DAILY_WEEKLY)
            ZDVCoolSched = tpdPlantRoom.GetEnergyCentre.AddSchedule(TPD.tpdScheduleType.tpdScheduleType_DAILY_WEEKLY)
            occSched.Name = rm.GetString("LBL_OccupancySchedule")
            systemSched.Name = rm.GetString("LBL_SystemSchedule")
            ZDVCoolSched.Name = rm.GetString("LBL_ZoneSchedule")
            occSched.FunctionType = TPD.tpdScheduleFunctionType.tpdScheduleFunctionType_VALUE
            systemSched.FunctionType = TPD.tpdScheduleFunctionType.tpdScheduleFunctionType_VALUE
            ' The zone schedule is the only multiplier; the other two supply values.
            ZDVCoolSched.FunctionType = TPD.tpdScheduleFunctionType.tpdScheduleFunctionType_MULTIPLIER
            occSched.FunctionLoads = TPD.tpdScheduleLoads.tpdScheduleLoads_INTERNAL_GAIN
            systemSched.FunctionLoads = TPD.tpdScheduleLoads.tpdScheduleLoads_INTERNAL_GAIN Or TPD.tpdScheduleLoads.tpdScheduleLoads_HEATING Or TPD.tpdScheduleLoads.tpdScheduleLoads_COOLING
            ZDVCoolSched.FunctionLoads = TPD.tpdScheduleLoads.tpdScheduleLoads_INTERNAL_GAIN Or TPD.tpdScheduleLoads.tpdScheduleLoads_HEATING Or TPD.tpdScheduleLoads.tpdScheduleLoads_COOLING
            'System Schedule 
            'which is the on / off part of the system when it operates

            'attach the system schedule to all the systems
            For i As Integer = 1 To tpdPlantRoom.GetSystemCount
                ' Every system in the plant room gets the same on/off schedule, including systems
                ' that already existed there.
                tpdPlantRoom.GetSystem(i).SetSystemSchedule(systemSched)
            Next

            For Each sys As HVACSystem In modelfield.Systems
                Select Case sys.Type
                    Case tpdxEnums.SystemType.sysCAVRooftop, tpdxEnums.SystemType.sysChilledCeilingChilledBeam,
                         tpdxEnums.SystemType.sysFancoil, tpdxEnums.SystemType.sysMechVent, tpdxEnums.SystemType.sysMixedMode,
                         tpdxEnums.SystemType.sysVRF, tpdxEnums.SystemType.sysVRFMechVent, tpdxEnums.SystemType.sysFancoilHeatingOnly,
                         tpdxEnums.SystemType.sysChilledBeamGrp, tpdxEnums.SystemType.sysBaseline1, tpdxEnums.SystemType.sysBaseline2,
                         tpdxEnums.SystemType.sysBaseline3, tpdxEnums.SystemType.sysBaseline4
                        'these use the default occupancy schedule definition if there is one
                        For Each mem As HVACSystemMember In sys.Members
                            mem.ApplyOccupancySchedule(occSched)
                        Next
                    Case tpdxEnums.SystemType.sysDisplacementVent
                        ' One displacement-vent fan schedule is made on the first such system and
                        ' shared by all the others.
                        If SysDVFanSched Is Nothing Then
                            SysDVFanSched = tpdPlantRoom.GetEnergyCentre.AddSchedule(TPD.tpdScheduleType.tpdScheduleType_DAILY_WEEKLY)
                            SysDVFanSched.Name = rm.GetString("LBL_DisplacementVentFanSchedule")

                            SysDVFanSched.FunctionType = TPD.tpdScheduleFunctionType.tpdScheduleFunctionType_VALUE

                            SysDVFanSched.FunctionLoads = TPD.tpdScheduleLoads.tpdScheduleLoads_INTERNAL_GAIN Or TPD.tpdScheduleLoads.tpdScheduleLoads_COOLING
                        End If
                        For Each mem As sysDisplacementVentMember In sys.Members
                            mem.ApplyOccupancySchedule(SysDVFanSched)
                        Next
                    Case tpdxEnums.SystemType.sysCAVTerminal, tpdxEnums.SystemType.sysFATVAV, tpdxEnums.SystemType.sysExtractOnly _
                        , tpdxEnums.SystemType.sysNatVent, tpdxEnums.SystemType.sysPFPVAV, tpdxEnums.SystemType.sysVRFGrpMechVent, tpdxEnums.SystemType.sysBaseline6, tpdxEnums.SystemType.sysBaseline8
                        sys.ApplyOccupancySchedule(occSched)

                    Case tpdxEnums.SystemType.sysCAVReheat, tpdxEnums.SystemType.sysMechVentRecirc, tpdxEnums.SystemType.sysVAV _
                            , tpdxEnums.SystemType.sysBaseline5, tpdxEnums.SystemType.sysBaseline7, tpdxEnums.SystemType.sysBaseline9, tpdxEnums.SystemType.sysBaseline10

                        sys.ApplyOccupancySchedule(occSched)
                        For Each mem As HVACSystemMember In sys.Members
                            mem.ApplyOccupancySchedule(occSched)
                        Next
                    Case tpdxEnums.SystemType.sysFancoilGrp
                        ' For fan coil groups the system takes the occupancy schedule while each
                        ' member takes the zone multiplier schedule.
                        sys.ApplyOccupancySchedule(occSched)
                        For Each mem As HVACSystemMember In sys.Members
                            mem.ApplyOccupancySchedule(ZDVCoolSched)
                        Next
                End Select

            Next

' Both schedule branches meet here before the waterside circuits are exported.
HVACContinues:

            ReportProgress(MSG_WATER, 0)
            stepFailedAt = rm.GetString("LBL_SettingUpWatersideCircuits")
            'export Water circuits
            For Each wc As BaseCircuit In modelfield.Plantroom.Circuits
                ' Each circuit is placed at drawingPoint; nextYDrawPoint keeps the lowest bottom
                ' edge seen, so circuits of different heights do not overlap when the next row
                ' starts.
                wc.Export(tpdPlantRoom, drawingPoint)
                ' For example a circuit placed at Y=100 with Size.Y=200 raises nextYDrawPoint from
                ' 270 to 300.
                If drawingPoint.Y + wc.Size.Y > nextYDrawPoint Then
                    nextYDrawPoint = drawingPoint.Y + wc.Size.Y
                End If

                ' Circuits move along by their own width rather than the fixed 100, and a new row
                ' starts at nextYDrawPoint instead of 170 lower.
                drawingPoint.X += wc.Size.X
                If drawingPoint.X > 1900 Then
                    drawingPoint.X = 100
                    drawingPoint.Y = nextYDrawPoint
                End If

            Next

            If _genThread.CancellationPending Or isCancelled Then
                If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
                tpdDoc = Nothing
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If

            stepFailedAt = rm.GetString("LBL_SettingUpSurfaces")
            'export surfaces
            For Each s As Surface In modelfield.Surfaces
                ' Surfaces are exported to the document rather than to the plant room.
                s.Export(tpdDoc)
            Next

            If _genThread.CancellationPending Or isCancelled Then
                If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
                tpdDoc = Nothing
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If

            stepFailedAt = rm.GetString("LBL_Saving")
            'save
            ' A document opened from an existing file is not saved here.
            If Not TPDxGlobals.ExistingFile Then
                tpdDoc.Save()
            End If
            ' Reported once saved, as its tick ends the wizard and hands the document back.
            ReportProgress(MSG_SAVING, 0)

            ' The document reference is released whether or not it was saved, so nothing after
            ' this point may use tpdDoc.
            If (TPDxGlobals.LaunchClient <> tpdxEnums.LaunchClientType.Systems) Then FileAccess.ClearCOMObject(tpdDoc)
            tpdDoc = Nothing

            If _genThread.CancellationPending Or isCancelled Then
                ReportProgress(MSG_COMPLETE, -1)
                Exit Sub
            End If
            ' lParam 0 with MSG_COMPLETE signals a successful run.
            ReportProgress(MSG_COMPLETE, 0)
        Catch ex As Exception

            ' The message names the step held in stepFailedAt together with the exception text.
            MsgBox(String.Format(rm.GetString("FMT_FailedAtStepMsgErrorMsg"), stepFailedAt, ex.Message))
            ReportProgress(MSG_COMPLETE, -1)
            Exit Sub
        End Try

        ' Reached after a successful Try, so a cancel that arrives after MSG_COMPLETE was posted
        ' with 0 posts MSG_COMPLETE again, this time with -1.
        If _genThread.CancellationPending Or isCancelled Then
            ReportProgress(MSG_COMPLETE, -1)
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Posts message 1337 to the target window with the step code as wParam and the detail value as
    ''' lParam, and also writes the step code to the console; nothing is sent when there is no
    ''' target handle.
    ''' </summary>
    Private Sub ReportProgress(ByVal wparam As Integer, ByVal lparam As Integer)
        If _messageTarget <> 0 Then
            Console.WriteLine("Performing taskid: " & wparam.ToString)
            ' PostMessage queues the message and returns at once, so the worker does not wait for
            ' the window to handle it.
            PostMessage(_messageTarget, 1337, wparam, lparam)
        End If
    End Sub

    ''' <summary>
    ''' Binds to the ANSI PostMessageA in user32, with the window handle passed as a 32-bit Integer.
    ''' </summary>
    <DllImport("user32", EntryPoint:="PostMessageA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function PostMessage(ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    End Function
End Class
