' Holds a plant room's electrical, heating, cooling, hot water, refrigerant and fuel groups, along
' with its fuel sources, circuits, design conditions and renewables. Each is a collection that
' callers fill in place through a read-only property. RetrieveResults links each electrical group
' to its TPD component by GUID within the first TPD plant room, then gathers result containers
' from the groups, the circuits and the renewables, in that order. GridSuppliedElectricitySource
' finds or creates the grid electricity fuel source. Serialise stores every collection, and
' Surface entries refer to the Renewables list by index.
Imports System.Collections.ObjectModel

Public Class Plantroom
    Implements IXmlSerialise

    Private ElecGroupsField As New Collection(Of ElecGroup)
    Public ReadOnly Property ElectricGroups As Collection(Of ElecGroup)
        Get
            Return ElecGroupsField
        End Get
    End Property

    Private HeatGroupsField As New Collection(Of HeatGroup)
    Public ReadOnly Property HeatGroups As Collection(Of HeatGroup)
        Get
            Return HeatGroupsField
        End Get
    End Property

    Private CoolGroupsField As New Collection(Of CoolGroup)
    Public ReadOnly Property CoolGroups As Collection(Of CoolGroup)
        Get
            Return CoolGroupsField
        End Get
    End Property

    Private DHWGroupsField As New Collection(Of DHWGroup)
    Public ReadOnly Property DHWGroups As Collection(Of DHWGroup)
        Get
            Return DHWGroupsField
        End Get
    End Property

    Private RefGroupsField As New Collection(Of RefGroup)
    Public ReadOnly Property RefrigerantGroups As Collection(Of RefGroup)
        Get
            Return RefGroupsField
        End Get
    End Property

    Private FuelGroupsField As New Collection(Of FuelGroup)
    Public ReadOnly Property FuelGroups As Collection(Of FuelGroup)
        Get
            Return FuelGroupsField
        End Get
    End Property

    ''' <summary>
    ''' FuelSource used as the reference for Grid Supplied Electricity 
    ''' </summary>
    ''' <remarks>
    ''' Ideally, this will either be the only one, or the one for which there are imported and exported renewables. But some import and renewables but no export may exist
    ''' </remarks>
    Public ReadOnly Property GridSuppliedElectricitySource As FuelSource
        Get
            ' If several grid-electricity sources exist, the first one wins. When there is none,
            ' one is created and added to FuelSources, so reading this property can change that
            ' collection, and later reads return the same object.
            Dim f As FuelSource = Nothing

            For Each src In FuelSources
                If src.Type = tpdxEnums.FuelType.GridSuppliedElectricity Then
                    f = src
                    Exit For
                End If
            Next

            If f Is Nothing Then
                f = New FuelSource(tpdxEnums.FuelType.GridSuppliedElectricity)
                FuelSources.Add(f)
            End If

            Return f
        End Get
    End Property

    Private FuelSourcesField As New Collection(Of FuelSource)
    Public ReadOnly Property FuelSources As Collection(Of FuelSource)
        Get
            Return FuelSourcesField
        End Get
    End Property

    Private CircuitsField As New Collection(Of BaseCircuit)
    Public ReadOnly Property Circuits As Collection(Of BaseCircuit)
        Get
            Return CircuitsField
        End Get
    End Property

    Private DesignConditionsField As New Collection(Of DesignCondition)
    Public ReadOnly Property DesignConditions As Collection(Of DesignCondition)
        Get
            Return DesignConditionsField
        End Get
    End Property

    Private RenewablesField As New Collection(Of Renewable)
    Public ReadOnly Property Renewables As Collection(Of Renewable)
        Get
            Return RenewablesField
        End Get
    End Property

    Public Function RetrieveResults(doc As TPD.TPDDoc) As Collection(Of ResultContainer)
        ' Only the first plant room is searched, since TPD counts from 1. A group whose component
        ' sits in another plant room gets no TPD object.
        Dim tpdPlantRoom As TPD.PlantRoom = doc.EnergyCentre.GetPlantRoom(1)
        Dim c As New Collection(Of ResultContainer)
        Dim tempElectricGroup As TPD.ElectricalGroup

        For Each elecGroupItem As ElecGroup In ElectricGroups
            ' TPDObject is reset on every call before the group's results are taken. A GUID with
            ' no match sets it to Nothing.
            elecGroupItem.TPDObject = GetElecGroupObject(tpdPlantRoom, elecGroupItem.GUID)
            tempElectricGroup = elecGroupItem.TPDObject

            c.Add(elecGroupItem.GetResults)
        Next

        For Each circElem As BaseCircuit In Circuits
            Dim tempContainers As Collection(Of ResultContainer)

            tempContainers = circElem.RetrieveResults(doc)
            For Each container As ResultContainer In tempContainers
                ' Each container a circuit produces takes that circuit's monitoring flag.
                container.BRUKL_HVACMonitoring = circElem.BRUKL_HVACMonitoring
            Next

            ' A circuit's containers are appended last-to-first, so a circuit returning A, B, C
            ' adds C, B, A after any earlier entries.
            For itemp = tempContainers.Count - 1 To 0 Step -1
                c.Add(tempContainers(itemp))
            Next
        Next

        For Each renewElem As Renewable In Renewables
            ' Each renewable adds exactly one container.
            c.Add(renewElem.RetrieveResults(doc))
        Next

        Return c
    End Function

    ''' <summary>
    ''' Walks the components from 1 to the count and returns the first whose electrical-group GUID
    ''' equals guid. If none matches, the result is never assigned and the function returns Nothing.
    ''' </summary>
    Private Function GetElecGroupObject(plant As TPD.PlantRoom, guid As String) As TPD.PlantComponent
        Dim plantComp As TPD.PlantComponent = Nothing
        Dim elecGroup As TPD.ElectricalGroup

        For ip = 1 To plant.GetComponentCount
            plantComp = plant.GetComponent(ip)

            Dim elecGuid As String = ""
            Try
                ' A component that is not an electrical group fails this conversion. The exception
                ' is swallowed and elecGuid keeps its initial value, so that component can only
                ' match a guid equal to it.
                elecGroup = plantComp
                elecGuid = elecGroup.GUID
            Catch ex As Exception
            End Try

            If elecGuid = guid Then
                GetElecGroupObject = plantComp
                Exit For
            End If
        Next
    End Function

    Public Sub Serialise(node As XmlWrapper) Implements IXmlSerialise.Serialise
        node.Serialise(Of FuelSource)("FuelSource", FuelSourcesField)
        node.Serialise(Of DesignCondition)("DesignCondition", DesignConditionsField)
        ' Surface.Serialise stores its renewable as a position in this same Renewables list, so
        ' this list's stored order is what those references resolve against.
        node.SerialiseGeneric(Of Renewable)("Renewable", RenewablesField)
        node.Serialise(Of ElecGroup)("ElecGroup", ElecGroupsField)
        node.Serialise(Of HeatGroup)("HeatGroup", HeatGroupsField)
        node.Serialise(Of CoolGroup)("CoolGroup", CoolGroupsField)
        node.Serialise(Of DHWGroup)("DHWGroup", DHWGroupsField)
        node.Serialise(Of RefGroup)("RefGroup", RefGroupsField)
        node.Serialise(Of FuelGroup)("FuelGroup", FuelGroupsField)
        node.SerialiseGeneric(Of BaseCircuit)("Circuit", CircuitsField)
    End Sub

End Class
