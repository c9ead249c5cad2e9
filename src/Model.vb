' Holds one project's HVAC setup: zone groups, zones, surfaces, a plantroom, HVAC systems, and
' lists of TBD and TSD paths. It also acts as the entry point for working on that whole graph.
' Clone deep-copies it in dependency order, using dictionaries that map each original object to
' its copy so cross-references point into the new model. PurgeBadData drops plantroom circuits
' whose linked groups are missing, and ReleaseAll clears every TPDObject reference plus shared
' tpdxGlobals state. Serialise, ForceModel and CreateTPD all work through tpdxGlobals, so they
' read or change state shared beyond this instance.
Imports System.Collections.ObjectModel
Imports System.Resources

Public Class Model
    Implements IXmlSerialise
    ''' <summary>
    ''' Shared by every Model instance, and each Model writes it out in Serialise.
    ''' </summary>
    Public Shared ProjectDirectory As String = ""
    Private NameField As String
    Private DescriptionField As String
    Private SystemsField As Collection(Of HVACSystem)
    Private PlantroomField As Plantroom
    Private ZonesField As Collection(Of Zone)
    Private ZonegroupsField As Collection(Of ZoneGroup)
    Private SurfacesField As Collection(Of Surface)
    Private HasSimulatedField As Boolean
    ''' <summary>
    ''' Exposed through TPDFilePath and written by Serialise as "TPDPath".
    ''' </summary>
    Private TPDPathField As String
    ''' <summary>
    ''' Has no property in this class; it keeps the constructor's empty string unless set here, and
    ''' Serialise writes it as "TBD".
    ''' </summary>
    Private TBDField As String
    Private TBDsField As Collection(Of String)
    Private TSDsField As Collection(Of String)
    ''' <summary>
    ''' Holds the object from the latest GetCreationObject call, each call replacing the previous
    ''' one; CreateTPD does not set it.
    ''' </summary>
    Private CreationObjectField As TPDCreationObject
    ''' <summary>
    ''' Supplies the localised default labels that the Name and Description getters fall back to.
    ''' </summary>
    Private rm As ResourceManager

    ''' <summary>
    ''' Every collection and the plantroom start non-null, which Clone, PurgeBadData and ReleaseAll
    ''' rely on, since they iterate them without null checks.
    ''' </summary>
    Public Sub New()
        NameField = ""
        DescriptionField = ""
        SystemsField = New Collection(Of HVACSystem)
        PlantroomField = New Plantroom
        ZonesField = New Collection(Of Zone)
        ZonegroupsField = New Collection(Of ZoneGroup)
        SurfacesField = New Collection(Of Surface)
        HasSimulatedField = False
        TPDPathField = ""
        TBDField = ""
        TBDsField = New Collection(Of String)
        TSDsField = New Collection(Of String)
        CreationObjectField = Nothing
        rm = My.Resources.ResourceManager
    End Sub

    Public Property Name As String
        Get
            ' In VB, Nothing = "" is True, so both a null and an empty name get the default. The
            ' default is stored back into the field, so later reads and Serialise see it.
            If NameField = "" Then
                NameField = rm.GetString("LBL_MyHVACSetup")
            End If
            Return NameField
        End Get
        Set(ByVal value As String)
            NameField = value
        End Set
    End Property

    Public Property Description As String
        Get
            ' Same lazy default as Name: an empty or Nothing description is replaced by the
            ' resource label and kept.
            If DescriptionField = "" Then
                DescriptionField = rm.GetString("LBL_EnterADescriptionHere")
            End If
            Return DescriptionField
        End Get
        Set(ByVal value As String)
            DescriptionField = value
        End Set
    End Property

    Public Property TPDFilePath As String
        Get
            Return TPDPathField
        End Get
        Set(ByVal value As String)
            TPDPathField = value
        End Set
    End Property
    ''' <summary>
    ''' Getters in this class return the live collection, so adding to it changes the model.
    ''' Assigning Nothing through a setter makes Clone's For Each loops throw
    ''' NullReferenceException.
    ''' </summary>
    Public Property TBDFilePaths As Collection(Of String)
        Get
            Return TBDsField
        End Get
        Set(ByVal value As Collection(Of String))
            TBDsField = value
        End Set
    End Property

    Public Property HasSimulated() As Boolean
        Get
            Return Me.HasSimulatedField
        End Get
        Set(ByVal value As Boolean)
            Me.HasSimulatedField = value
        End Set
    End Property

    Public Property Zones() As Collection(Of Zone)
        Get
            Return ZonesField
        End Get
        Set(ByVal value As Collection(Of Zone))
            ZonesField = value
        End Set
    End Property

    Public Property Surfaces() As Collection(Of Surface)
        Get
            Return SurfacesField
        End Get
        Set(ByVal value As Collection(Of Surface))
            SurfacesField = value
        End Set
    End Property

    Public Property ZoneGroups() As Collection(Of ZoneGroup)
        Get
            Return ZonegroupsField
        End Get
        Set(ByVal value As Collection(Of ZoneGroup))
            ZonegroupsField = value
        End Set
    End Property

    Public Property Systems() As Collection(Of HVACSystem)
        Get
            Return SystemsField
        End Get
        Set(ByVal value As Collection(Of HVACSystem))
            SystemsField = value
        End Set
    End Property

    Public Property Plantroom() As Plantroom
        Get
            Return Me.PlantroomField
        End Get
        Set(ByVal value As Plantroom)
            Me.PlantroomField = value
        End Set
    End Property
    Public Property TSDs As Collection(Of String)
        Get
            Return TSDsField
        End Get
        Set(ByVal value As Collection(Of String))
            TSDsField = value
        End Set
    End Property

    ''' <summary>
    ''' Searches model-level zones first, then each system's zones, returning the first GUID match.
    ''' A GUID in both places resolves to the model-level zone, and no match gives Nothing.
    ''' </summary>
    Public Function ZoneByGUID(ByVal guid As String) As Zone
        For Each z As Zone In ZonesField
            If z.GUID = guid Then
                Return z
            End If
        Next
        For Each sys As HVACSystem In SystemsField
            For Each z As Zone In sys.Zones
                If z.GUID = guid Then
                    Return z
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first group whose name matches, so with duplicate names the earliest in the
    ''' collection wins; Nothing if none match.
    ''' </summary>
    Public Function ZoneGroupByName(ByVal name As String) As ZoneGroup
        Dim myGroup As ZoneGroup = Nothing
        For Each zg As ZoneGroup In ZonegroupsField
            If zg.Name = name Then
                myGroup = zg
                Exit For
            End If
        Next
        Return myGroup
    End Function

    ''' <summary>
    ''' Clears the shared ActiveGrid, then builds a creation object over this model and runs it at
    ''' once; the object is not kept in CreationObjectField.
    ''' </summary>
    Public Sub CreateTPD()
        tpdxGlobals.ActiveGrid = Nothing
        Dim crObj As New TPDCreationObject(Me)
        crObj.PerformTask()
    End Sub

    ''' <summary>
    ''' Builds the creation object with the given gHW value and keeps it in CreationObjectField,
    ''' leaving the caller to run it.
    ''' </summary>
    Public Function GetCreationObject(ByVal gHW As Integer) As TPDCreationObject
        CreationObjectField = New TPDCreationObject(gHW, Me)
        Return CreationObjectField
    End Function

    ''' <summary>
    ''' Copies are made in dependency order so each lookup finds its target already cloned: fuel
    ''' sources and design conditions first, then groups and renewables, then zones, circuits,
    ''' systems and surfaces. A reference to an object missing from this model's collections throws
    ''' KeyNotFoundException at the lookup. A duplicate original throws ArgumentException at
    ''' dictionary Add.
    ''' </summary>
    Public Function Clone() As Model
        tpdxGlobals.ActiveGrid = Nothing
        Dim newModel As New Model
        Dim fuelsourcedictionary As New Dictionary(Of FuelSource, FuelSource)
        ' A single map serves every group kind (electric, DHW, heat, cool, refrigerant, fuel),
        ' keyed by the original group.
        Dim groupdictionary As New Dictionary(Of BaseGroup, BaseGroup)
        ' Keyed by GUID string, not by Zone object, so two model-level zones sharing a GUID make
        ' Add throw.
        Dim zonedictionary As New Dictionary(Of String, Zone)
        Dim zonegroupdictionary As New Dictionary(Of ZoneGroup, ZoneGroup)
        Dim designconddictionary As New Dictionary(Of DesignCondition, DesignCondition)
        Dim renewdictionary As New Dictionary(Of Renewable, Renewable)
        newModel.HasSimulated = Me.HasSimulated
        ' Goes through the Name getter, so an empty name reaches the copy as the default label
        ' rather than as "".
        newModel.Name = Me.Name
        newModel.Description = Me.Description
        newModel.TPDFilePath = Me.TPDFilePath
        For Each tbd As String In Me.TBDFilePaths
            newModel.TBDFilePaths.Add(tbd)
        Next
        For Each tsd As String In Me.TSDs
            newModel.TSDs.Add(tsd)
        Next
        For Each zg As ZoneGroup In Me.ZoneGroups
            Dim newgrp As ZoneGroup = zg.Clone
            zonegroupdictionary.Add(zg, newgrp)
            newModel.ZoneGroups.Add(newgrp)
        Next

        For Each fs As FuelSource In Me.Plantroom.FuelSources
            Dim newFS As FuelSource = fs.Clone
            fuelsourcedictionary.Add(fs, newFS)
            newModel.Plantroom.FuelSources.Add(newFS)
        Next
        For Each dc As DesignCondition In Me.Plantroom.DesignConditions
            Dim newDC As DesignCondition = dc.Clone
            designconddictionary.Add(dc, newDC)
            newModel.Plantroom.DesignConditions.Add(newDC)
        Next
        For Each eg As ElecGroup In Me.Plantroom.ElectricGroups
            Dim newEG As ElecGroup = eg.Clone
            ' Relinks the copied group to the copied fuel source; without this it would still
            ' point at the original model's source.
            If eg.FuelSource IsNot Nothing Then
                newEG.FuelSource = fuelsourcedictionary(eg.FuelSource)
            End If
            groupdictionary.Add(eg, newEG)
            newModel.Plantroom.ElectricGroups.Add(newEG)
        Next
        For Each rn As Renewable In Me.Plantroom.Renewables
            ' The renewable gets the fuel-source map itself; a PV panel's design condition is
            ' remapped just below.
            Dim newrn As Renewable = rn.Clone(fuelsourcedictionary)
            If TypeOf rn Is PVPanel AndAlso CType(rn, PVPanel).DesignCondition IsNot Nothing Then
                CType(newrn, PVPanel).DesignCondition = designconddictionary(CType(rn, PVPanel).DesignCondition)
            End If
            renewdictionary.Add(rn, newrn)
            newModel.Plantroom.Renewables.Add(newrn)
        Next
        For Each dhwg As DHWGroup In Me.Plantroom.DHWGroups
            Dim newDHWG As DHWGroup = dhwg.Clone
            groupdictionary.Add(dhwg, newDHWG)
            newModel.Plantroom.DHWGroups.Add(newDHWG)
        Next
        For Each hg As HeatGroup In Me.Plantroom.HeatGroups
            Dim newHG As HeatGroup = hg.Clone
            groupdictionary.Add(hg, newHG)
            newModel.Plantroom.HeatGroups.Add(newHG)
        Next
        For Each cg As CoolGroup In Me.Plantroom.CoolGroups
            Dim newCG As CoolGroup = cg.Clone
            groupdictionary.Add(cg, newCG)
            newModel.Plantroom.CoolGroups.Add(newCG)
        Next
        For Each rg As RefGroup In Me.Plantroom.RefrigerantGroups
            Dim newRG As RefGroup = rg.Clone
            groupdictionary.Add(rg, newRG)
            newModel.Plantroom.RefrigerantGroups.Add(newRG)
        Next
        For Each fg As FuelGroup In Me.Plantroom.FuelGroups
            Dim newFG As FuelGroup = fg.Clone
            If fg.FuelSource IsNot Nothing Then newFG.FuelSource = fuelsourcedictionary(fg.FuelSource)
            groupdictionary.Add(fg, newFG)
            newModel.Plantroom.FuelGroups.Add(newFG)
        Next
        For Each z As Zone In Me.Zones
            ' Zones need the group and zone-group maps, so all groups must be cloned before this
            ' loop.
            Dim newZ As Zone = z.Clone(groupdictionary, zonegroupdictionary)
            zonedictionary.Add(z.GUID, newZ)
            newModel.Zones.Add(newZ)
        Next
        ' Circuits come after renewables and all groups because their clone looks up both maps.
        For Each c As BaseCircuit In Me.Plantroom.Circuits
            Dim newC As BaseCircuit = c.Clone(fuelsourcedictionary, renewdictionary, groupdictionary)
            newModel.Plantroom.Circuits.Add(newC)
        Next
        For Each sys As HVACSystem In Me.Systems
            ' Systems need the zone map, so every model-level zone must be cloned first.
            Dim newSys As HVACSystem = sys.Clone(zonedictionary, groupdictionary, designconddictionary)
            newModel.Systems.Add(newSys)
        Next
        For Each surf As Surface In Me.Surfaces
            ' Surfaces are cloned last because they look up both zones and renewables.
            Dim newSurf As Surface = surf.Clone(zonedictionary, renewdictionary)
            newModel.Surfaces.Add(newSurf)
        Next
        Return newModel
    End Function

    ''' <summary>
    ''' Walks backwards so that removing entry i never shifts an unvisited entry. For example, with
    ''' [A, B, C] and B broken: C is kept at i=2, B is removed at i=1, and A is still visited at
    ''' i=0. Only the five circuit types listed are checked, and all others are left alone.
    ''' </summary>
    Public Sub PurgeBadData()
        For i As Integer = Plantroom.Circuits.Count - 1 To 0 Step -1
            Dim c As BaseCircuit = Plantroom.Circuits(i)
            Select Case c.Type
                Case tpdxEnums.CircuitType.HD_Boiler2TankSHW
                    Dim hdc As hdcircBoiler2TankSHW = DirectCast(c, hdcircBoiler2TankSHW)
                    ' A circuit is dropped if any required sub-circuit is Nothing. Otherwise it is
                    ' dropped if a sub-circuit's group is not in the plantroom's matching group
                    ' list. The SHW sub-circuit is checked only for Nothing.
                    If hdc.DHWCircuit Is Nothing Or hdc.HeatingCircuit Is Nothing Or hdc.SHWCircuit Is Nothing Then
                        Plantroom.Circuits.Remove(c)
                    ElseIf Not Plantroom.DHWGroups.Contains(hdc.DHWCircuit.DHWGroup) Or Not Plantroom.HeatGroups.Contains(hdc.HeatingCircuit.HeatGroup) Then
                        Plantroom.Circuits.Remove(c)
                    End If
                Case tpdxEnums.CircuitType.HD_BoilerCHP
                    Dim hdc As hdcircBoilerCHP = DirectCast(c, hdcircBoilerCHP)
                    If hdc.DHWCircuit Is Nothing Or hdc.HeatingCircuit Is Nothing Then
                        Plantroom.Circuits.Remove(c)
                    ElseIf Not Plantroom.DHWGroups.Contains(hdc.DHWCircuit.DHWGroup) Or Not Plantroom.HeatGroups.Contains(hdc.HeatingCircuit.HeatGroup) Then
                        Plantroom.Circuits.Remove(c)
                    End If
                Case tpdxEnums.CircuitType.HD_BoilerTank
                    Dim hdc As hdcircBoilerTank = DirectCast(c, hdcircBoilerTank)
                    If hdc.DHWCircuit Is Nothing Or hdc.HeatingCircuit Is Nothing Then
                        Plantroom.Circuits.Remove(c)
                    ElseIf Not Plantroom.DHWGroups.Contains(hdc.DHWCircuit.DHWGroup) Or Not Plantroom.HeatGroups.Contains(hdc.HeatingCircuit.HeatGroup) Then
                        Plantroom.Circuits.Remove(c)
                    End If
                Case tpdxEnums.CircuitType.HD_BoilerTankSHW
                    Dim hdc As hdcircBoiler1TankSHW = DirectCast(c, hdcircBoiler1TankSHW)
                    If hdc.DHWCircuit Is Nothing Or hdc.HeatingCircuit Is Nothing Or hdc.SHWCircuit Is Nothing Then
                        Plantroom.Circuits.Remove(c)
                    ElseIf Not Plantroom.DHWGroups.Contains(hdc.DHWCircuit.DHWGroup) Or Not Plantroom.HeatGroups.Contains(hdc.HeatingCircuit.HeatGroup) Then
                        Plantroom.Circuits.Remove(c)
                    End If
                Case tpdxEnums.CircuitType.HDC_CHP
                    Dim tc As trigenCHPAbs = DirectCast(c, trigenCHPAbs)
                    ' The trigen CHP circuit also needs its cooling sub-circuit, whose cool group
                    ' must be in the plantroom's CoolGroups.
                    If tc.DHWCircuit Is Nothing Or tc.HeatingCircuit Is Nothing Or tc.CoolingCircuit Is Nothing Then
                        Plantroom.Circuits.Remove(c)
                    ElseIf Not Plantroom.DHWGroups.Contains(tc.DHWCircuit.DHWGroup) Or Not Plantroom.HeatGroups.Contains(tc.HeatingCircuit.HeatGroup) Or Not Plantroom.CoolGroups.Contains(tc.CoolingCircuit.CoolGroup) Then
                        Plantroom.Circuits.Remove(c)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Sets TPDObject to Nothing on system and circuit components, every plantroom group, fuel
    ''' sources, renewables, model-level zones and design conditions. It then resets the shared
    ''' globals and forces a collection so the dropped objects can be reclaimed.
    ''' </summary>
    Public Sub ReleaseAll()
        For Each sys As HVACSystem In Me.Systems
            For Each comp As compBase In sys.Components
                comp.TPDObject = Nothing
            Next
        Next
        For Each c As BaseCircuit In Me.Plantroom.Circuits
            For Each comp As compBase In c.Components
                comp.TPDObject = Nothing
            Next
        Next
        For Each cg As CoolGroup In Me.Plantroom.CoolGroups
            cg.TPDObject = Nothing
        Next
        For Each dhwg As DHWGroup In Me.Plantroom.DHWGroups
            dhwg.TPDObject = Nothing
        Next
        For Each elecg As ElecGroup In Me.Plantroom.ElectricGroups
            elecg.TPDObject = Nothing
        Next
        For Each hg As HeatGroup In Me.Plantroom.HeatGroups
            hg.TPDObject = Nothing
        Next
        For Each fs As FuelSource In Me.Plantroom.FuelSources
            fs.TPDObject = Nothing
        Next
        For Each rn As Renewable In Me.Plantroom.Renewables
            rn.TPDObject = Nothing
        Next
        For Each z As Zone In Me.Zones
            z.TPDObject = Nothing
        Next
        For Each dc As DesignCondition In Me.Plantroom.DesignConditions
            dc.TPDObject = Nothing
        Next
        For Each fst As TPD.FuelSource In tpdxGlobals.CustomFuelSources
            fst = Nothing
        Next
        ' Empties the shared custom fuel source list, which is what actually removes its entries.
        tpdxGlobals.CustomFuelSources.Clear()
        tpdxGlobals.activeDoc = Nothing
        tpdxGlobals.ExistingPlantroom = Nothing
        ' Runs a full garbage collection immediately, after every reference above has been
        ' dropped.
        System.GC.Collect()
    End Sub

    ''' <summary>
    ''' Makes this model the shared current project before setting the launch client; the shared
    ''' ForceClient sets only the client.
    ''' </summary>
    Public Overloads Sub ForceModel(ByVal type As tpdxEnums.LaunchClientType)
        tpdxGlobals.TheProject = Me
        tpdxGlobals.SetLaunchClient(type)
    End Sub

    ''' <summary>
    ''' Uses only its arguments, so the model copied is tpdxModel, which need not be this instance.
    ''' </summary>
    Public Overloads Sub ExportTPDxModel(ByVal strPath As String, ByVal tpdxModel As Model)
        tpdxGlobals.CopyProjectFromStudio(strPath, tpdxModel)
    End Sub

    Public Shared Overloads Sub ForceClient(ByVal type As tpdxEnums.LaunchClientType)
        tpdxGlobals.SetLaunchClient(type)
    End Sub

    ''' <summary>
    ''' Swaps this model into tpdxGlobals.TheProject for the duration of the writes and restores the
    ''' previous value afterwards. An exception from any write skips the restore, leaving this model
    ''' set.
    ''' </summary>
    Public Sub Serialise(ByVal node As XmlWrapper) Implements IXmlSerialise.Serialise
        Dim oldProject As Model = tpdxGlobals.TheProject

        tpdxGlobals.TheProject = Me

        ' Writes fields directly, not properties, so a Name or Description never read is written
        ' as "" rather than as the default label.
        node.Serialise("Name", NameField)
        node.Serialise("Description", DescriptionField)
        node.Serialise(Of ZoneGroup)("ZoneGroup", ZonegroupsField)
        node.Serialise(Of Zone)("Zone", ZonesField)
        node.Serialise(Of Surface)("Surface", SurfacesField)
        node.Serialise(Of Plantroom)("Plantroom", PlantroomField)
        node.SerialiseGeneric(Of HVACSystem)("System", SystemsField)
        node.Serialise("HasSimulated", HasSimulatedField)
        node.Serialise("TPDPath", TPDPathField)
        node.Serialise("TBD", TBDField)
        node.Serialise("TBDse", TBDsField)
        node.Serialise("TSDse", TSDsField)
        ' The shared directory is written with each model, so every serialised model carries the
        ' current value.
        node.Serialise("ProjectDirectory", ProjectDirectory)

        tpdxGlobals.TheProject = oldProject
    End Sub
End Class
