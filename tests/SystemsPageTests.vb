' The zone assignment page (pnlStageZones) and the air-side systems page (pnlStageSystems) driven through their own handlers inside frmHost's wizard.
Imports System.IO
Imports System.ComponentModel
Imports System.Reflection
Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports TPDx
Imports EDSL.Controls.Tree

<TestFixture(), Apartment(Threading.ApartmentState.STA), Timeout(60000)> _
Public Class SystemsPageTests
    Inherits PageTestBase

    Private Function ZonesPage() As pnlStageZones
        Return CType(wiz.Pages(4).Controls(0), pnlStageZones)
    End Function

    Private Function SystemsPage() As pnlStageSystems
        Return CType(wiz.Pages(5).Controls(0), pnlStageSystems)
    End Function

    ''' <summary>
    ''' The zone page as the wizard shows it after the results files: on page 4, initialised.
    ''' </summary>
    Private Function OpenZonesPage() As pnlStageZones
        wiz.PageIndex = 4
        Dim page As pnlStageZones = ZonesPage()
        page.Initialise()
        Application.DoEvents()
        Return page
    End Function

    ''' <summary>
    ''' Drags the rows selected in the zone tree onto empty space of the systems tree: the payload
    ''' tvwZones_ItemDrag hands to DoDragDrop (the rows' model nodes), dropped through the tree's own
    ''' drop, which raises the page's tvwSystems_DragDrop.
    ''' </summary>
    Private Sub DragZonesToSystems(ByVal page As pnlStageZones)
        Dim nodeType As Type = GetType(pnlStageZones).GetNestedType("ZoneNode", BindingFlags.NonPublic)
        Dim payload As Object = Activator.CreateInstance(GetType(Collection(Of )).MakeGenericType(nodeType))
        For Each row As TreeNodeAdv In page.tvwZones.SelectedNodes
            payload.Add(row.Tag)
        Next
        Dim target As TreeViewAdv = page.tvwSystems
        Dim pt As Drawing.Point = target.PointToScreen(New Drawing.Point(20, target.ClientSize.Height - 3))
        Dim args As New DragEventArgs(New DataObject(payload), 0, pt.X, pt.Y, DragDropEffects.All, DragDropEffects.Copy)
        GetType(TreeViewAdv).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {args})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The sample's zone group dragged whole onto the systems tree, then Next to the systems page.
    ''' </summary>
    Private Function GroupOnOneSystem() As pnlStageSystems
        Dim page As pnlStageZones = OpenZonesPage()
        page.tvwZones.SelectedNode = page.tvwZones.Root.Children(0)
        DragZonesToSystems(page)
        PressNext()
        Assert.That(wiz.PageIndex, [Is].EqualTo(5))
        Return SystemsPage()
    End Function

    <Test()> _
    Public Sub ZoneGroupDraggedToTheSystemsTreeBecomesOneSystemGroupThatNextSaves()
        Dim page As pnlStageZones = OpenZonesPage()
        Dim group As ZoneGroup = tpdxGlobals.TheProject.ZoneGroups.Single()
        Dim zones As List(Of Zone) = tpdxGlobals.TheProject.Zones.ToList()
        Assert.That(zones.Count, [Is].GreaterThan(1))

        page.tvwZones.SelectedNode = page.tvwZones.Root.Children(0)
        DragZonesToSystems(page)

        Dim sys As HVACSystem = tpdxGlobals.TheProject.Systems.Single()
        Assert.That(sys.Name, [Is].EqualTo(group.Name))
        Assert.That(sys.Zones, [Is].EquivalentTo(zones))
        Assert.That(zones.Select(Function(z) z.System), Has.All.SameAs(sys))
        Dim row As TreeNodeAdv = page.tvwSystems.Root.Children.Single()
        Assert.That(row.Children.Select(Function(r) CType(r.Tag, Node).Tag), [Is].EquivalentTo(zones))
        Assert.That(page.tvwZones.Root.Children, [Is].Empty)

        PressNext()
        Assert.That(wiz.PageIndex, [Is].EqualTo(5))
        tpdxGlobals.CloseProject()
        tpdxGlobals.OpenProject(file)
        Dim saved As HVACSystem = tpdxGlobals.TheProject.Systems.Single()
        Assert.That(saved.Name, [Is].EqualTo(group.Name))
        Assert.That(saved.Zones.Select(Function(z) z.GUID), [Is].EquivalentTo(zones.Select(Function(z) z.GUID)))
    End Sub

    ''' <summary>
    ''' frmHost's Next from the zone page ran no check: an empty system group went on to the next
    ''' pages. The page's ValidatePage now holds it.
    ''' </summary>
    <Test()> _
    Public Sub NextIsHeldOnTheZonePageWhileASystemGroupHasNoZones()
        Dim page As pnlStageZones = OpenZonesPage()
        page.btnNewSys.PerformClick()
        Dim messages As List(Of String) = MessagesWhile(AddressOf PressNext)

        Assert.That(wiz.PageIndex, [Is].EqualTo(4))
        Assert.That(messages.Count, [Is].EqualTo(1))
    End Sub

    <Test()> _
    Public Sub SystemTypeGivesOneMemberPerZoneWhoseValuesSurviveSaveAndReopen()
        Dim page As pnlStageSystems = GroupOnOneSystem()
        Dim zones As List(Of Zone) = tpdxGlobals.TheProject.Zones.ToList()
        page.tvwSystems.SelectedNode = page.tvwSystems.Root.Children(0)
        page.ToolStripMenuItem12.PerformClick() ' VAV

        Dim sys As sysVAV = CType(tpdxGlobals.TheProject.Systems.Single(), sysVAV)
        Assert.That(sys.Members.Select(Function(m) m.Zone), [Is].EquivalentTo(zones))
        Assert.That(page.pgComponents.SelectedObjects, [Is].EquivalentTo(sys.Members))
        Assert.That(page.imgSystem.Image, [Is].Not.Null)

        Dim first As HVACSystemMember = sys.Members(0)
        GridSet(first, "Description", "Ground floor AHU")
        GridSet(first, "Multiplicity", "3")
        GridSet(first, "ExtractFan.SFPConv", "1.5")
        GridSet(first, "FreshAirFan.FlowRateConv", Label("LBL_Value"))
        GridSet(first, "FreshAirFan.FlowRateConv", "250")
        GridSet(first, "Exchanger.SensibleEfficiencyConv", "60")
        tpdxGlobals.SaveProject()
        tpdxGlobals.CloseProject()
        tpdxGlobals.OpenProject(file)

        Dim saved As sysVAV = CType(tpdxGlobals.TheProject.Systems.Single(), sysVAV)
        Assert.That(saved.Description, [Is].EqualTo("Ground floor AHU"))
        Assert.That(saved.Multiplicity, [Is].EqualTo(3))
        Assert.That(saved.Members.Select(Function(m) m.Zone.GUID), [Is].EquivalentTo(zones.Select(Function(z) z.GUID)))
        Dim member As sysVAVMember = CType(saved.FindMemberByGUID(first.Zone.GUID), sysVAVMember)
        Assert.That(member.ExtractFan.SFP, [Is].EqualTo(1.5))
        Assert.That(member.FreshAirFan.FanType, [Is].EqualTo(tpdxEnums.FanType.LitrePerSec))
        Assert.That(member.FreshAirFan.FlowRate, [Is].EqualTo(250))
        Assert.That(member.Exchanger.SensibleEfficiency, [Is].EqualTo(0.6).Within(0.0000001))
    End Sub

    ''' <summary>
    ''' The grid's lists hand back their labels ("Sized", "Value", "Not used"), which the setters
    ''' parse as numbers before testing for the label; a label read as a bad number refused the
    ''' choice, so a fan given a flow could never be sized again.
    ''' </summary>
    <Test()> _
    Public Sub ListLabelsChosenInTheGridAreTakenBySetters()
        Dim page As pnlStageSystems = GroupOnOneSystem()
        page.tvwSystems.SelectedNode = page.tvwSystems.Root.Children(0)
        page.ToolStripMenuItem12.PerformClick() ' VAV
        Dim member As sysVAVMember = CType(tpdxGlobals.TheProject.Systems.Single().Members(0), sysVAVMember)

        GridSet(member, "FreshAirFan.FlowRateConv", Label("LBL_Value"))
        GridSet(member, "FreshAirFan.FlowRateConv", "250")
        GridSet(member, "FreshAirFan.FlowRateConv", Label("LBL_Sized"))
        Assert.That(member.FreshAirFan.FanType, [Is].EqualTo(tpdxEnums.FanType.Sized))

        GridSet(member, "Optimiser.HighLimitShutoffConv", Label("LBL_NotUsed"))
        GridSet(member, "Optimiser.HighLimitShutoffConv", Label("LBL_Value"))
        Assert.That(member.Optimiser.HighLimitShutoffConv, [Is].Not.EqualTo(Label("LBL_NotUsed")))
    End Sub
End Class
