Imports System.ComponentModel
Imports System.Windows.Forms
Imports TasConv
Imports MP.Karvonite
Imports System.Collections.ObjectModel
<System.Runtime.InteropServices.ComVisible(False)> _
Module tpdxGlobals

#Region "Variables"
    Public Const c_Months As Integer = 12
    Private activeGridField As PropertyGrid
    Public activeDoc As TPD.TPDDoc
    Public activePath As String
    Private tpdxProject As Model
    Private Const modelName As String = "TPDx4.kvtmodel"
    Private Const assemblyName As String = "TPDx"
    Private os As ObjectSpace
    Private tpdxFilePath As String
    Private LaunchClientField As tpdxEnums.LaunchClientType
    Private ConverterObj As TasConv.TasConverter
    Private LangString As String
    Public ExistingFile As Boolean = False
    Public ExistingPlantroom As TPD.PlantRoom = Nothing

    Public Property Converter As TasConv.TasConverter
        Get
            ' The converter is created on first use and reused afterwards. Setting the property
            ' replaces the cached instance.
            If ConverterObj Is Nothing Then
                ConverterObj = New TasConv.TasConverterClass
            End If
            Return ConverterObj
        End Get
        Set(ByVal value As TasConv.TasConverter)
            ConverterObj = value
        End Set
    End Property

    Private customFuelSourcesField As New Collection(Of TPD.FuelSource)
    Public ReadOnly Property CustomFuelSources As Collection(Of TPD.FuelSource)
        Get
            Return customFuelSourcesField
        End Get
    End Property

    Private customPopulatedField As Boolean = False

    Public Property CustomPopulated As Boolean
        Get
            Return customPopulatedField
        End Get
        Set(ByVal value As Boolean)
            customPopulatedField = value
        End Set
    End Property

    Private doGarbageCollectField As Boolean = True
    Private fanWarningShownField As Boolean = False

    ''' <summary>
    ''' Reading this property has a side effect. The first read sets the flag and returns False, and
    ''' every later read returns True, so only the first caller is told to show the warning.
    ''' </summary>
    Public ReadOnly Property FanWarningShown As Boolean
        Get
            If fanWarningShownField = True Then Return True
            fanWarningShownField = True
            Return False
        End Get
    End Property

    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

#End Region

#Region "Properties"

    Public Property TheProject() As Model
        Get
            Return tpdxProject
        End Get
        Set(ByVal value As Model)
            tpdxProject = value
        End Set
    End Property

    Public ReadOnly Property TheProjectPath() As String
        Get
            ' Before any project is opened or created this returns Nothing, not the empty string.
            Dim result As String = ""
            Try
                result = tpdxFilePath
            Catch ex As Exception
            End Try
            Return result
        End Get
    End Property

    Public ReadOnly Property LaunchClient As tpdxEnums.LaunchClientType
        Get
            Return LaunchClientField
        End Get
    End Property

    Public Sub SetLaunchClient(type As tpdxEnums.LaunchClientType)
        LaunchClientField = type
    End Sub

#End Region

#Region "Import"

    Public Function ImportTSD(tsdDoc As TSD.TSDDocument, _thread As BackgroundWorker) As Boolean

        'get the tbd file referenced by the tsd file
        Dim tbdFullPath As String = tsdDoc.SimulationData.buildingPath

        'check to make sure that the file exists at this path
        If System.IO.File.Exists(tbdFullPath) = False Then
            MessageBox.Show(rm.GetString("STR_BuildingFileCannotBeFound") + vbNewLine + tbdFullPath + vbNewLine + vbNewLine + rm.GetString("STR_CannotContinueImport"))
            Return False
        End If

        'add the tbd file path to the model if it isn't already there
        Dim addToggle As Boolean = True
        ' The building path is compared without regard to case, so the same file in different
        ' letter case is stored only once. The path is recorded even if opening it fails below.
        For Each filepath As String In TheProject.TBDFilePaths
            If filepath.ToLower = tbdFullPath.ToLower Then
                addToggle = False
                Exit For
            End If
        Next
        If addToggle Then
            TheProject.TBDFilePaths.Add(tbdFullPath)
        End If

        'now read the tbd file so we can import all of the other info: zones, ics, surfaces
        Dim tbdDoc As TBD.TBDDocument = New TBD.TBDDocumentClass
        ' If the file cannot be opened read-only, the import stops here without a message.
        If EDSL.Controls.FileAccess.TryOpenFileReadOnly(tbdFullPath) = False Then
            Return False
        End If
        tbdDoc.openReadOnly(tbdFullPath)

        'now look at the zones in the .tsd file
        _thread.ReportProgress(3, rm.GetString("LBL_ImportingZones"))
        ' Zones must be imported before surfaces, because new surfaces look up their zone with
        ' ZoneByGUID. That lookup only finds zones that ImportZones has added to the project.
        If ImportZones(tsdDoc, tbdDoc) = False Then
            EDSL.Controls.FileAccess.ClearCOMObject(tbdDoc)
            EDSL.Controls.FileAccess.ClearCOMObject(tsdDoc)
            Return False
        End If

        'now deal with surfaces
        _thread.ReportProgress(4, rm.GetString("LBL_ImportingSurfaces"))
        If ImportSurfaces(tsdDoc, tbdDoc) = False Then
            EDSL.Controls.FileAccess.ClearCOMObject(tbdDoc)
            EDSL.Controls.FileAccess.ClearCOMObject(tsdDoc)
            Return False
        End If

        'create design days for each of the files in the tbd file
        _thread.ReportProgress(5, rm.GetString("LBL_ImportingDesignDays"))
        If ImportDesignDays(tbdDoc) = False Then
            EDSL.Controls.FileAccess.ClearCOMObject(tbdDoc)
            EDSL.Controls.FileAccess.ClearCOMObject(tsdDoc)
            Return False
        End If

        'now finalize
        EDSL.Controls.FileAccess.ClearCOMObject(tbdDoc)
        EDSL.Controls.FileAccess.ClearCOMObject(tsdDoc)

        _thread.ReportProgress(6, rm.GetString("LBL_SavingDotDotDot"))
        ' The project is saved only when all three import steps return True. Changes made before
        ' an early return stay in memory but are not saved here.
        SaveProject()

        Return True
    End Function

    Private Function ImportZones(tsdDoc As TSD.TSDDocument, tbdDoc As TBD.TBDDocument) As Boolean
        ' This throws if two project zones share a GUID. Likewise, the Add below throws if two
        ' building zones share one.
        Dim existingTPDxZoneDictionary = TheProject.Zones.ToDictionary(Of String)(Function(x) x.GUID)
        Dim tbdDictionary As Dictionary(Of String, TBD.zone) = New Dictionary(Of String, TBD.zone)

        'build a dictionary of all the existing zones in the building database
        'so we can look up by guid
        Dim bldgzoneindex As Integer = 0
        ' Building zones are indexed from zero, and the scan stops at the first index that returns
        ' Nothing.
        While tbdDoc.Building.GetZone(bldgzoneindex) IsNot Nothing
            Dim z As TBD.zone = tbdDoc.Building.GetZone(bldgzoneindex)
            tbdDictionary.Add(z.GUID, z)
            bldgzoneindex += 1
        End While

        Dim zdataindex As Integer = 1   'these guys start with index 1, not zero
        Dim simdata As TSD.BuildingData = tsdDoc.SimulationData.GetBuildingData
        While simdata.GetZoneData(zdataindex) IsNot Nothing
            'does this zone exist?
            Dim zd As TSD.ZoneData = simdata.GetZoneData(zdataindex)
            If tbdDictionary.ContainsKey(zd.zoneGUID) = False Then
                MessageBox.Show(rm.GetString("STR_ZoneInResultsFileNotFoundInBuildingFile") + vbNewLine + zd.name + vbNewLine + vbNewLine + rm.GetString("STR_CannotProceedWithImport"))
                ' One unmatched zone aborts the whole import. Zones and groups handled before it
                ' stay changed in the project.
                Return False
            End If
            Dim bz As TBD.zone = tbdDictionary.Item(zd.zoneGUID)
            Dim existingZone As Zone = Nothing

            'does this zone exist in the current project?
            If existingTPDxZoneDictionary.ContainsKey(bz.GUID) Then
                Dim foundZone As Zone = existingTPDxZoneDictionary(bz.GUID)
                existingZone = foundZone
            Else
                'create the zone if it doesn't exist and add it to the collection
                existingZone = New Zone(bz.name, bz.volume, bz.floorArea)
                existingZone.GUID = bz.GUID
                TheProject.Zones.Add(existingZone)
            End If

            'now set the properties on the zone
            existingZone.SetName(bz.name)
            existingZone.SetVolume(CStr(bz.volume))
            existingZone.SetArea(CStr(bz.floorArea))

            ' A zone with no entry at index 0 of GetIC gets the fixed limits 150 and -50 instead
            ' of values from the building.
            If bz.GetIC(0) IsNot Nothing Then
                existingZone.UpperLimit = bz.GetUpperLimitForDeltaT
                existingZone.LowerLimit = bz.GetLowerLimitForDeltaT
            Else
                existingZone.UpperLimit = 150
                existingZone.LowerLimit = -50
            End If

            'now deal with zone groups
            Dim zoneGroupIndex As Integer = 0
            ' Zone-group links are rebuilt from the building each time. Groups are found by name
            ' and created if missing, and a group is never removed from the project here.
            existingZone.ZoneGroups.Clear()     'remove all. we'll add back in the ones from the building
            Dim bzg As TBD.ZoneGroup = bz.GetZoneGroup(zoneGroupIndex)
            ' The loop is bounded by the group count, so a Nothing entry inside that range is
            ' skipped rather than ending the loop.
            While zoneGroupIndex < bz.GetZoneGroupCount
                If bzg IsNot Nothing Then
                    'get this zone group
                    Dim existingZoneGroup As ZoneGroup = TheProject.ZoneGroupByName(bzg.name)
                    If existingZoneGroup Is Nothing Then
                        existingZoneGroup = New ZoneGroup
                        existingZoneGroup.Name = bzg.name
                        TheProject.ZoneGroups.Add(existingZoneGroup)
                    End If
                    'now reimport this zone group for the zone
                    If existingZone.ZoneGroups.Contains(existingZoneGroup) = False Then
                        existingZone.ZoneGroups.Add(existingZoneGroup)
                    End If
                End If
                zoneGroupIndex += 1
                bzg = bz.GetZoneGroup(zoneGroupIndex)
            End While
            zdataindex += 1
        End While

        Return True

    End Function

    Private Function ImportSurfaces(tsdDoc As TSD.TSDDocument, tbdDoc As TBD.TBDDocument) As Boolean
        'first, get a list of the zones outputted to the tsdDoc
        Dim zoneGUIDList As List(Of String) = New List(Of String)
        Dim zdataindex = 1
        While tsdDoc.SimulationData().GetBuildingData.GetZoneData(zdataindex) IsNot Nothing
            zoneGUIDList.Add(tsdDoc.SimulationData.GetBuildingData.GetZoneData(zdataindex).zoneGUID)
            zdataindex += 1
        End While

        'to deal with surfaces, we take the combined lists of existing
        'surface options in both documents and ensure that each surface
        'exists in both programs
        Dim specindex As Integer = 0
        Dim spec As TBD.SurfaceOutputSpec = tbdDoc.Building.GetSurfaceOutputSpec(specindex)
        Dim si As Integer = 0
        While spec IsNot Nothing

            'For speed, we only need to deal with the two ifs in the property list.
            'Therefore only deal with the iterations we choose if we are looking
            'for a surface containing both and ifs
            Dim pvEligible As Boolean = False
            Dim solarEligible As Boolean = False
            Dim displacementEligible As Boolean = False


            ' Both the PV and the solar flags are taken from solarGain.
            If spec.solarGain = -1 Then
                pvEligible = True
            End If
            If spec.solarGain = -1 Then
                solarEligible = True
            End If
            If spec.dryBulbTemp = -1 Then
                displacementEligible = True
            End If

            'loop through the surfaces
            si = 0
            Dim tbdSurface As TBD.zoneSurface = spec.GetSurface(si)
            While tbdSurface IsNot Nothing

                'First we exclude any surface whose zone do not have output
                'and any surface whose zone is not listed in the tsd file
                Dim z As TBD.zone = tbdSurface.zone
                ' Surfaces are skipped when their zone has output turned off or is absent from the
                ' results file.
                If Not z.output Or Not zoneGUIDList.Contains(z.GUID) Then
                    si += 1
                    tbdSurface = spec.GetSurface(si)
                    Continue While
                End If
                Dim surfaceAlreadyDefined As Boolean = False

                ' A project surface is matched by zone GUID together with surface number. With n
                ' project surfaces and m building surfaces this is n times m comparisons.
                For Each tpdxSurface As Surface In TheProject.Surfaces
                    If tpdxSurface.Zone.GUID = tbdSurface.zone.GUID AndAlso _
                    tpdxSurface.Number = tbdSurface.number Then
                        ' bRemove is cleared on every surface seen in this import. Project
                        ' surfaces not seen keep whatever value they already had.
                        tpdxSurface.bRemove = False
                        tpdxSurface.Area = tbdSurface.area
                        tpdxSurface.DisplacementEligible = displacementEligible
                        tpdxSurface.SolarEligible = solarEligible
                        tpdxSurface.PVEligible = pvEligible
                        ' When the building surface has no element, the stored BEName is left as
                        ' it was.
                        If tbdSurface.buildingElement IsNot Nothing Then
                            tpdxSurface.BEName = tbdSurface.buildingElement.name
                        End If
                        surfaceAlreadyDefined = True
                        Exit For
                    End If
                Next

                If surfaceAlreadyDefined = False Then
                    Dim newSurface As Surface = New Surface(TheProject.ZoneByGUID(tbdSurface.zone.GUID), pvEligible, solarEligible, displacementEligible, tbdSurface.number, tbdSurface.area)
                    If tbdSurface.buildingElement IsNot Nothing Then
                        newSurface.BEName = tbdSurface.buildingElement.name
                    End If
                    newSurface.bRemove = False
                    TheProject.Surfaces.Add(newSurface)
                End If

                si += 1
                tbdSurface = spec.GetSurface(si)
            End While

            specindex += 1
            spec = tbdDoc.Building.GetSurfaceOutputSpec(specindex)
        End While

        Return True
    End Function

    Private Function ImportDesignDays(tbdDoc As TBD.TBDDocument) As Boolean
        Dim dayIndex As Integer = 0
        Dim tbdHDD As TBD.HeatingDesignDay = tbdDoc.Building.GetHeatingDesignDay(dayIndex)
        While tbdHDD IsNot Nothing
            Dim hdd As DesignCondition = New DesignCondition(tpdxEnums.DesignConditionType.HeatingDay, tbdHDD.name, 1, 24)
            'check whether there's an existing one
            Dim redefineExisting As Boolean = False
            ' Design conditions are matched by name only, across both heating and cooling. A
            ' matching condition is left unchanged, and the new one is discarded.
            For Each existingDC As DesignCondition In TheProject.Plantroom.DesignConditions
                If existingDC.Name = hdd.Name Then
                    redefineExisting = True
                    Exit For
                End If
            Next
            'if the day didn't exist, then add it
            If redefineExisting = False Then
                TheProject.Plantroom.DesignConditions.Add(hdd)
            End If

            dayIndex += 1
            tbdHDD = tbdDoc.Building.GetHeatingDesignDay(dayIndex)
        End While

        'cooling days
        dayIndex = 0
        Dim tbdCDD As TBD.CoolingDesignDay = tbdDoc.Building.GetCoolingDesignDay(dayIndex)
        While tbdCDD IsNot Nothing
            Dim cdd As DesignCondition = New DesignCondition(tpdxEnums.DesignConditionType.CoolingDay, tbdCDD.name, 1, 24)
            'check whether there's an existing one
            Dim redefineExisting As Boolean = False
            ' A cooling day with the same name as an existing heating day is not added.
            For Each existingDC As DesignCondition In TheProject.Plantroom.DesignConditions
                If existingDC.Name = cdd.Name Then
                    redefineExisting = True
                    Exit For
                End If
            Next
            'if the day didn't exist, then add it
            If redefineExisting = False Then
                TheProject.Plantroom.DesignConditions.Add(cdd)
            End If

            dayIndex += 1
            tbdCDD = tbdDoc.Building.GetCoolingDesignDay(dayIndex)
        End While

        Return True
    End Function

#End Region

#Region "File Methods"

    Public Sub CloseProject()

        ' Nothing is done when no object space is open. The model reference is cleared together
        ' with the space.
        If os Is Nothing = False Then
            os.Close()
            os = Nothing
            TheProject = Nothing
        End If

    End Sub

    Public Sub OpenProject(strFileName As String)
        Try

            ' A blank model is assigned before opening. If the open fails, TheProject stays blank
            ' while the path already points at the new file.
            TheProject = New Model
            tpdxFilePath = strFileName
            os = New ObjectSpace(modelName, assemblyName)
            os.Open(tpdxFilePath)
            ' First throws when the file holds no Model. That error is caught below and shown to
            ' the user.
            TheProject = os.OfType(Of Model)().First()
            ' ProjectDirectory is shared, so opening a project changes it for all models.
            Model.ProjectDirectory = System.IO.Path.GetDirectoryName(tpdxFilePath)

        Catch ex As Exception
            MsgBox(String.Format(rm.GetString("FMT_ErrorOpeningMessage"), ex.Message))
        End Try
    End Sub

    Public Sub NewProject(strFileName As String)
        Try

            tpdxFilePath = strFileName
            os = New ObjectSpace(modelName, assemblyName)
            ' Any existing file at this path is overwritten without prompting.
            os.CreateObjectLibrary(strFileName, ExistingFileAction.Overwrite)
            os.Open(strFileName)
            TheProject = New Model
            os.Add(TheProject)
            SaveProject()

        Catch ex As Exception
            MsgBox(String.Format(rm.GetString("FMT_ErrorNewingMessage"), ex.Message))
        End Try
    End Sub

    Public Sub CopyProjectFromStudio(strFileName As String, tpdxModel As Model)
        Try

            tpdxFilePath = strFileName
            os = New ObjectSpace(modelName, assemblyName)
            os.CreateObjectLibrary(strFileName, ExistingFileAction.Overwrite)
            os.Open(strFileName)
            ' Only a clone of the given model is stored. TheProject keeps its previous value, and
            ' errors here are shown in a message.
            os.Add(tpdxModel.Clone)
            SaveProject()

        Catch ex As Exception
            MsgBox(String.Format(rm.GetString("FMT_ErrorNewingMessage"), ex.Message))
        End Try
    End Sub

    Public Sub SaveProject()
        ' Saving is a no-op until a project has been opened or created.
        If os Is Nothing Then Return
        os.Save()
    End Sub

    Public Function FileNameFromPath(strPath As String) As String
        Dim s As String
        Dim strParts() As String
        Dim strFileName As String

        s = strPath
        ' Both "/" and "\" separate parts. For example, "a/b/c.tpdx" gives "c.tpdx", and so
        ' does "a\b\c.tpdx".
        strParts = s.Split("/"c, "\"c)
        strFileName = strParts(strParts.Length - 1)

        Return strFileName
    End Function

#End Region

#Region "Property Grid"

    Public Property ActiveGrid() As PropertyGrid
        Get
            Return activeGridField
        End Get

        Set(ByVal value As PropertyGrid)
            activeGridField = value
        End Set
    End Property

#End Region

#Region "Language Handling"

    '	Product Language Standards
    '	Chinese (PRC) zh-CHS
    '	Chinese (Taiwan)	zh-CHT
    '	English (UK)	en-GB
    '	English (US)	en-US
    '	French (France)	fr-FR
    '	German (Germany)	de-DE
    '	Italian (Italy)	it-IT
    '	Japanese (Japan)	jp-JP
    '	Korean (Korea)	ko-KR
    '	Portuguese (Brazil)	pt-BR
    '	Portuguese (Portugal)	pt-PT
    '	Russian (Russia)	ru-RU
    '	Spanish (Spain) 	es-ES

    Public Function OurLanguage() As String

        '	Read the language from the registry.  User may have been brought in through ChooseLanguage.
        '	HKEY_CURRENT_USER\Software\CYDAFEN\TasManager\Language - Language (DWORD)
        '	0x009	English (UK)
        '	0x019	Russian (Russia)
        '	0x004	Chinese (PRC)
        '	0x007	German (Germany)
        '	0x010	Italian (Italy)


        If String.IsNullOrEmpty(LangString) = True Then
            Dim regkey As Microsoft.Win32.RegistryKey
            Dim langInt As Integer = 0

            ' CreateSubKey creates the key if it is absent, so a first run gets a key with no
            ' value and falls back to 0.
            regkey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\CYDAFEN\TasManager\Language")
            If regkey IsNot Nothing Then
                langInt = CInt(regkey.GetValue("Language", 0))
            End If

            ' Only the low byte is used. For example, 0x0419 masks to 0x19 and gives "ru-RU",
            ' while 0 or any unlisted value gives "en-GB".
            Select Case langInt And &HFF
                Case &H4 : LangString = "zh-CHS"
                Case &H9 : LangString = "en-GB"
                Case &H7 : LangString = "de-DE"
                Case &H19 : LangString = "ru-RU"
                Case &H10 : LangString = "it-IT"
                Case Else : LangString = "en-GB"
            End Select
        End If

        ' The result is cached for the life of the process, so a later registry change is not
        ' picked up.
        Return LangString
    End Function

#End Region

#Region "Temp"

    Public Sub TasAssert(t As Boolean)

    End Sub

#End Region

End Module
