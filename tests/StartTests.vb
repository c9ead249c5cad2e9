' The start: frmHost launched on the host's document, its Next from the welcome page to the project type, a new project made from a results file through Add .tsd, and an existing project opened.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports TPDx

''' <summary>
''' The 60-second timeout ends any test whose modal dialog is never answered. The STA apartment
''' matches the single-thread rule that the assembly attribute sets for Mono's WinForms.
''' </summary>
<TestFixture(), Apartment(Threading.ApartmentState.STA), Timeout(60000)> _
Public Class StartTests

    ''' <summary>
    ''' A fresh temporary folder for each test holds the inputs, the host document and the project
    ''' written beside them; teardown deletes all of it.
    ''' </summary>
    Private folder As String
    Private host As frmHost
    ''' <summary>
    ''' The wizard is the host's first child control. The page indices asserted below are positions
    ''' in its Pages: 1 is the project type, 2 the results files, 3 the import and 4 the zones.
    ''' </summary>
    Private wiz As EDSL.Controls.Wizard.WizardForm
    ''' <summary>
    ''' Texts of the message boxes that closer_Tick dismissed, compared against resource strings.
    ''' </summary>
    Private messages As List(Of String)
    ''' <summary>
    ''' The timer runs only around a press that may open a modal dialog, because that press blocks
    ''' until the dialog closes.
    ''' </summary>
    Private WithEvents closer As Timer
    ''' <summary>
    ''' Kept so teardown can put back the context that was current before this host's
    ''' HostThreadContext replaced it.
    ''' </summary>
    Private previousContext As Threading.SynchronizationContext
    ''' <summary>
    ''' Reads the application's own resources, so the expected titles and messages follow whatever
    ''' the resource file holds.
    ''' </summary>
    Private ReadOnly rm As New Resources.ResourceManager("TPDx.Resources", GetType(frmHost).Assembly)

    <SetUp()> _
    Public Sub MakeFolder()
        folder = Path.Combine(Path.GetTempPath(), "tpdx-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' tpdxGlobals is shared by every fixture, so a project left by an earlier test is cleared
        ' first.
        tpdxGlobals.TheProject = Nothing
        messages = New List(Of String)
        closer = New Timer
        closer.Interval = 100
        host = New frmHost
        wiz = CType(host.Controls(0), EDSL.Controls.Wizard.WizardForm)
        previousContext = Threading.SynchronizationContext.Current
        ' From here on, anything the import's worker posts is queued to the host's thread rather
        ' than to whichever thread Mono picked first.
        Threading.SynchronizationContext.SetSynchronizationContext(New HostThreadContext(host))
    End Sub

    <TearDown()> _
    Public Sub RemoveFolder()
        ' The timer is disposed first so that no tick scans forms while the host is being closed.
        closer.Dispose()
        ' The context is restored before the host goes, so later posts do not target a disposed
        ' form.
        Threading.SynchronizationContext.SetSynchronizationContext(previousContext)
        host.Close()
        host.dlgOpen.Dispose()
        host.Dispose()
        tpdxGlobals.CloseProject()
        ' Nulled after closing so the next test starts with no project.
        tpdxGlobals.TheProject = Nothing
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Writes a building file and a results file by hand: two zones (one with an internal
    ''' condition), one zone group holding both, one surface under a solar-gain output, and a
    ''' heating and a cooling design day. Returns the results file's path.
    ''' </summary>
    Private Function WriteInputs() As String
        ' Each line is a record with fields split by " | ". The zone fields land in order as
        ' volume and area, for example Z1 with 300 and 100.
        File.WriteAllLines(Path.Combine(folder, "site.tbd"), {
            "zone Z1 | Office | 300 | 100",
            "zone Z2 | Meeting room | 60 | 20",
            "ic Z1 | Office hours | 24 | 20",
            "zonegroup Ground floor | Z1 | Z2",
            "outputspec Roof | yes | no",
            "surface Z1 | 1 | 100 | Flat roof",
            "heatingdesignday Winter day",
            "coolingdesignday July day"})
        Dim tsd As String = Path.Combine(folder, "site.tsd")
        File.WriteAllLines(tsd, {"building site.tbd", "zonedata Z1 | Office", "zonedata Z2 | Meeting room"})
        Return tsd
    End Function

    ''' <summary>
    ''' The host's part: a new document, handed to the wizard.
    ''' </summary>
    Private Function NewDocument() As TPD.TPDDoc
        Dim file As String = Path.Combine(folder, "host.tpd")
        Dim doc As New TPD.TPDDoc
        doc.Create(file)
        ' The wizard takes the document and its path before it is shown or launched.
        host.SetPointer(doc, file)
        Return doc
    End Function

    Private Sub PressNext()
        ' The search is recursive, and indexing (0) throws if the button is missing. DoEvents lets
        ' the page-change handlers finish before the caller reads PageIndex.
        CType(wiz.Controls.Find("btnNext", True)(0), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The host UI thread's context: what the import's thread posts (its progress and its end)
    ''' runs on the wizard's thread. Mono's own WinForms context posts to the first thread that made
    ''' one, which in a test run may be another fixture's.
    ''' </summary>
    Private Class HostThreadContext
        Inherits Threading.SynchronizationContext
        Private ReadOnly form As Form
        Public Sub New(ByVal form As Form)
            Me.form = form
        End Sub
        Public Overrides Sub Post(ByVal d As Threading.SendOrPostCallback, ByVal state As Object)
            ' BeginInvoke only queues the callback, so it runs when the host's thread pumps
            ' messages, as AddTsd's loop does. Send is not overridden and keeps the base
            ' behaviour.
            form.BeginInvoke(d, state)
        End Sub
    End Class

    ''' <summary>
    ''' Stands in for the person at the modal dialogs: a file dialog is answered with Open on the
    ''' name already set in it; a message box has its text kept and is closed.
    ''' </summary>
    Private Sub closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles closer.Tick
        ' The list is copied first because closing a form changes OpenForms during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f Is host OrElse Not f.Visible Then Continue For
            ' A visible form counts as a message box only if it has this private field. Every
            ' other visible form is treated as a file dialog.
            Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            If text IsNot Nothing Then
                messages.Add(CStr(text.GetValue(f)))
                f.Close()
            Else
                ' The ?. leaves a form without an Open button untouched, so the next tick tries
                ' again.
                FindButton(f, "Open")?.PerformClick()
            End If
        Next
    End Sub

    Private Function FindButton(ByVal parent As Control, ByVal caption As String) As Button
        For Each c As Control In parent.Controls
            ' The & mnemonic markers are stripped, so "&Open" matches "Open".
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = caption Then Return CType(c, Button)
            ' Depth-first search: buttons inside panels are found too.
            Dim inner As Button = FindButton(c, caption)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Chooses the results file in Add .tsd's dialog (opened by pressing the given button) and
    ''' waits for the background import to finish.
    ''' </summary>
    Private Sub AddTsd(ByVal tsd As String, ByVal press As Action)
        host.dlgOpen.InitialDirectory = folder
        ' The dialog opens with this name already filled in, so clicking Open picks the file.
        host.dlgOpen.FileName = tsd
        ' The timer starts before press() because that call blocks while the dialog is modal.
        closer.Start()
        press()
        Dim until As DateTime = DateTime.Now.AddSeconds(20)
        ' The Add .tsd button is disabled while the import runs and enabled again at its end.
        ' After 20 s the loop gives up, so the assertions fail instead of hanging.
        Do Until host.btnAddTSD.Enabled OrElse DateTime.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        ' One more pump runs any callback queued just as the button came back.
        Application.DoEvents()
        closer.Stop()
    End Sub

    <Test()> _
    Public Sub LaunchOpensOnTheWelcomePageAndNextShowsTheDocumentsPlantrooms()
        Dim tsd As String = WriteInputs()
        Dim doc As TPD.TPDDoc = NewDocument()
        ' A plantroom and a results file on the document give the host something to list and
        ' enable the modify option.
        doc.EnergyCentre.AddPlantRoom().Name = "Roof plant"
        doc.EnergyCentre.AddTSDData(tsd, 0)

        Dim welcome As String = Nothing
        Dim page As Integer = -1
        Dim plantrooms As List(Of String) = Nothing
        Dim modify As Boolean = False
        ' Launch returns only once the host closes. All the observing therefore happens in this
        ' tick inside its loop, and the Finally closes the host even if a step throws.
        Dim launched As New Timer
        launched.Interval = 100
        AddHandler launched.Tick, Sub()
                                      ' Stopped first so the tick runs once, even though PressNext
                                      ' pumps messages.
                                      launched.Stop()
                                      Try
                                          welcome = wiz.Pages(wiz.PageIndex).Title
                                          PressNext()
                                          page = wiz.PageIndex
                                          plantrooms = host.cmbPlantroom.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToList()
                                          modify = host.radCurrent.Enabled
                                      Finally
                                          host.Close()
                                      End Try
                                  End Sub
        launched.Start()
        host.Launch()
        launched.Dispose()

        ' Not.Empty stops a missing resource from passing, where both sides would be absent.
        Assert.That(welcome, [Is].EqualTo(rm.GetString("LBL_WelcomeTasSystemsProjectWizard")).And.Not.Empty)
        Assert.That(page, [Is].EqualTo(1))
        ' A create-new entry comes before the document's own plantrooms.
        Assert.That(plantrooms, [Is].EqualTo({"<Create New Plantroom>", "Roof plant"}))
        Assert.That(modify, [Is].True)
    End Sub

    <Test()> _
    Public Sub AddTsdMakesTheProjectBesideItWithExactlyTheZonesGroupSurfaceAndDesignDays()
        Dim tsd As String = WriteInputs()
        NewDocument()
        host.Show()
        PressNext()
        ' A new document has nothing to modify, so that option is disabled.
        Assert.That(host.radCurrent.Enabled, [Is].False)
        ' On the project type page, Next itself opens the Add .tsd dialog.
        AddTsd(tsd, AddressOf PressNext)

        Assert.That(wiz.PageIndex, [Is].EqualTo(2))
        Assert.That(host.progImport.Value, [Is].EqualTo(6))
        Assert.That(host.lvwTSD.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & " " & i.SubItems(1).Text), [Is].EqualTo({"site.tsd site.tbd"}))
        ' The project takes the results file's base name with .tpdx and sits in the same folder.
        Assert.That(tpdxGlobals.TheProjectPath, [Is].EqualTo(Path.Combine(folder, "site.tpdx")))
        Assert.That(File.Exists(tpdxGlobals.TheProjectPath), [Is].True)

        Dim p As Model = tpdxGlobals.TheProject
        Assert.That(p.TSDs, [Is].EqualTo({tsd}))
        Assert.That(p.TBDFilePaths, [Is].EqualTo({Path.Combine(folder, "site.tbd")}))
        ' Worked case: Z1's internal condition gives limits 24 and 20. Z2 has none and shows 150
        ' and -50.
        Assert.That(p.Zones.Select(Function(z) String.Join(" ", z.GUID, z.Name, z.Volume, z.Area, z.UpperLimit, z.LowerLimit)), _
            [Is].EqualTo({"Z1 Office 300 100 24 20", "Z2 Meeting room 60 20 150 -50"}))
        Dim grp As ZoneGroup = p.ZoneGroups.Single()
        Assert.That(grp.Name, [Is].EqualTo("Ground floor"))
        Assert.That(p.Zones.All(Function(z) z.ZoneGroups.Single() Is grp), [Is].True)
        Dim s As Surface = p.Surfaces.Single()
        Assert.That({s.Zone.GUID, s.Number, s.Area, s.BEName, s.PVEligible, s.SolarEligible, s.DisplacementEligible}, _
            [Is].EqualTo({"Z1", 1, 100, "Flat roof", True, True, False}))
        Assert.That(p.Plantroom.DesignConditions.Select(Function(d) d.Name & " " & d.TypeEnum.ToString()), _
            [Is].EqualTo({"Winter day HeatingDay", "July day CoolingDay"}))
    End Sub

    <Test()> _
    Public Sub TheSameResultsFileAddedAgainIsRefusedWithItsMessage()
        Dim tsd As String = WriteInputs()
        NewDocument()
        host.Show()
        PressNext()
        AddTsd(tsd, AddressOf PressNext)
        ' The wizard is already on the results page, so the second add goes through the Add .tsd
        ' button.
        AddTsd(tsd, AddressOf host.btnAddTSD.PerformClick)

        ' Exactly one message, the refusal, and the project keeps one file, one row and two zones.
        Assert.That(messages, [Is].EqualTo({rm.GetString("STR_ProjectAlreadyContainsThisFile")}))
        Assert.That(tpdxGlobals.TheProject.TSDs, [Is].EqualTo({tsd}))
        Assert.That(host.lvwTSD.Items.Count, [Is].EqualTo(1))
        Assert.That(tpdxGlobals.TheProject.Zones.Count, [Is].EqualTo(2))
    End Sub

    <Test()> _
    Public Sub AnUpperCaseResultsFileMakesItsProjectAndOneThatFailsToImportIsReported()
        Dim tsd As String = Path.Combine(folder, "SITE.TSD")
        ' Worked case: SITE.TSD yields SITE.tpdx, so the base name keeps its case while the
        ' extension is replaced.
        File.Move(WriteInputs(), tsd)
        Dim bad As String = Path.Combine(folder, "annex.tsd")
        ' Z3 appears nowhere in the building file, and this import is expected to fail.
        File.WriteAllLines(bad, {"building site.tbd", "zonedata Z3"})
        NewDocument()
        host.Show()
        PressNext()
        AddTsd(tsd, AddressOf PressNext)
        AddTsd(bad, AddressOf host.btnAddTSD.PerformClick)

        Assert.That(tpdxGlobals.TheProjectPath, [Is].EqualTo(Path.Combine(folder, "SITE.tpdx")))
        ' The failure text is two resource strings joined by a newline.
        Assert.That(messages, [Is].EqualTo({rm.GetString("STR_ImportFailed") & ControlChars.NewLine & rm.GetString("STR_FixIssuesTSDAndRestart")}))
        Assert.That(tpdxGlobals.TheProject.TSDs, [Is].EqualTo({tsd}))
    End Sub

    <Test()> _
    Public Sub AnExistingProjectChosenOnTheProjectTypePageOpensWithItsZonesAndSystems()
        ' A project made earlier beside its results file, its zones on one system group and its
        ' document the host's.
        Dim tsd As String = WriteInputs()
        Dim project As String = Path.Combine(folder, "site.tpdx")
        ' Builds, saves and closes a project directly through tpdxGlobals, so the wizard must open
        ' it from disk.
        tpdxGlobals.NewProject(project)
        Dim tsdDoc As New TSD.TSDDocument
        tsdDoc.openReadOnly(tsd)
        ' BackgroundWorker.ReportProgress throws when WorkerReportsProgress is False.
        Assert.That(tpdxGlobals.ImportTSD(tsdDoc, New System.ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True}), [Is].True)
        tpdxGlobals.TheProject.TSDs.Add(tsd)
        Dim sys As New sysOccupiedUnheated With {.Name = "AHU 1"}
        tpdxGlobals.TheProject.Systems.Add(sys)
        For Each z As Zone In tpdxGlobals.TheProject.Zones
            sys.AddZone(z)
        Next
        ' The same path NewDocument hands the host.
        tpdxGlobals.TheProject.TPDFilePath = Path.Combine(folder, "host.tpd")
        tpdxGlobals.SaveProject()
        tpdxGlobals.CloseProject()

        NewDocument()
        host.Show()
        PressNext()
        ' The existing-project option makes Next open dlgTPDx, which closer_Tick answers with
        ' Open.
        host.radOld.Checked = True
        host.dlgTPDx.InitialDirectory = folder
        host.dlgTPDx.FileName = project
        closer.Start()
        PressNext()
        closer.Stop()
        ' No message box means the project opened without complaint.
        Assert.That(messages, [Is].Empty)
        Assert.That(wiz.PageIndex, [Is].EqualTo(3))
        Assert.That(host.txtImport.Text, [Is].EqualTo(project))

        PressNext()
        Assert.That(wiz.PageIndex, [Is].EqualTo(4))
        ' The zone page is the first control on wizard page 4.
        Dim zones As pnlStageZones = CType(wiz.Pages(4).Controls(0), pnlStageZones)
        Dim row As EDSL.Controls.Tree.TreeNodeAdv = zones.tvwSystems.Root.Children.Single()
        Assert.That(CType(row.Tag, EDSL.Controls.Tree.Node).Tag.Name, [Is].EqualTo("AHU 1"))
        ' Member rows follow the order in which the zones were added to the system.
        Assert.That(row.Children.Select(Function(r) CType(CType(r.Tag, EDSL.Controls.Tree.Node).Tag, Zone).Name), [Is].EqualTo({"Office", "Meeting room"}))
    End Sub

End Class
