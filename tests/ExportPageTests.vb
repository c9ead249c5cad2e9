' Issue 11: the export page (pnlStageExport) run through its own Generate inside frmHost, its progress messages coming from the export's worker threads.
Imports System.IO
Imports System.ComponentModel
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports TPDx

<TestFixture(), Apartment(ApartmentState.STA), Timeout(60000)> _
Public Class ExportPageTests

    Private folder As String
    Private host As frmHost
    Private proc As pnlStageExport.WindowProcDelegate

    <SetUp()> _
    Public Sub MakeFolder()
        folder = Path.Combine(Path.GetTempPath(), "tpdx-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim sample As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", "..", "example", "sample")
        For Each f As String In Directory.GetFiles(sample)
            File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
        Next
    End Sub

    <TearDown()> _
    Public Sub CloseAll()
        If Not host Is Nothing AndAlso Not host.IsDisposed Then host.Close()
        tpdxGlobals.CloseProject()
        tpdxGlobals.TheProject = Nothing
        tpdxGlobals.activeDoc = Nothing
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Generate on a new project made from the sample results file: the page ticks each stage on
    ''' its own thread (the stand-in delivers a posted message on the posting worker thread), the
    ''' last tick closes the wizard, and that tick is reported only once the document is saved, as
    ''' a host may go on (or end) as soon as the wizard closes.
    ''' </summary>
    <Test()> _
    Public Sub GenerateTicksOnThePageThreadAndEndsOnceTheDocumentIsSaved()
        tpdxGlobals.SetLaunchClient(tpdxEnums.LaunchClientType.Systems)
        tpdxGlobals.ExistingFile = False
        tpdxGlobals.ExistingPlantroom = Nothing
        tpdxGlobals.NewProject(Path.Combine(folder, "office.tpdx"))
        Dim tsd As New TSD.TSDDocument
        tsd.openReadOnly(Path.Combine(folder, "office.tsd"))
        Assert.That(tpdxGlobals.ImportTSD(tsd, New BackgroundWorker With {.WorkerReportsProgress = True}), [Is].True)
        tpdxGlobals.TheProject.TSDs.Add(Path.Combine(folder, "office.tsd"))
        tpdxGlobals.TheProject.Plantroom.Circuits.Add(New hcircOneBoiler(New HeatGroup))
        Dim active As New TPD.TPDDoc
        active.Create(Path.Combine(folder, "Untitled.tpd"))
        tpdxGlobals.activeDoc = active

        host = New frmHost
        host.Show()
        Dim wiz As EDSL.Controls.Wizard.WizardForm = CType(host.Controls(0), EDSL.Controls.Wizard.WizardForm)
        Dim page As pnlStageExport = Nothing
        For i As Integer = 0 To wiz.Pages.Count - 1
            If wiz.Pages(i).Controls.Count > 0 AndAlso TypeOf wiz.Pages(i).Controls(0) Is pnlStageExport Then
                wiz.PageIndex = i
                page = CType(wiz.Pages(i).Controls(0), pnlStageExport)
            End If
        Next
        page.Initialise()
        Application.DoEvents()

        Dim pageThread As Thread = Thread.CurrentThread
        Dim otherThreads As Integer = 0
        AddHandler page.tvwSystems.Invalidated, Sub() If Thread.CurrentThread IsNot pageThread Then Interlocked.Increment(otherThreads)

        page.btnGenerate.PerformClick()
        ' In front of the page's procedure on its hidden window: the document on disk when the
        ' Save Project stage (whose tick ends the wizard) is reported.
        Dim hwnd As Integer = CInt(GetType(pnlStageExport).GetField("gHW", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(page))
        Dim pageProc As Integer
        Dim savedWhenReported As TPD.TPDDoc = Nothing
        proc = Function(hw As Integer, msg As Integer, wp As Integer, lp As Integer) As Integer
                   If msg = 1337 AndAlso wp = TPDCreationObject.MSG_SAVING Then
                       savedWhenReported = New TPD.TPDDoc
                       If Not savedWhenReported.Open(Path.Combine(folder, "office.tpd")) Then savedWhenReported = Nothing
                   End If
                   Return pnlStageExport.CallWindowProc(pageProc, hw, msg, wp, lp)
               End Function
        pageProc = pnlStageExport.SetWindowLong(hwnd, -4, proc)
        Dim until As DateTime = DateTime.Now.AddSeconds(30)
        While Not host.IsDisposed AndAlso host.Visible AndAlso DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While

        Assert.That(host.Visible AndAlso Not host.IsDisposed, [Is].False, "the wizard did not close")
        Assert.That(otherThreads, [Is].EqualTo(0), "the progress list was redrawn from a worker thread")
        Assert.That(savedWhenReported, [Is].Not.Null, "no document when saving was reported")
        Assert.That(savedWhenReported.EnergyCentre.GetTSDDataCount(), [Is].EqualTo(1))
        Assert.That(savedWhenReported.EnergyCentre.GetPlantRoomCount(), [Is].EqualTo(1))
        Assert.That(savedWhenReported.EnergyCentre.GetPlantRoom(1).GetHeatingGroupCount(), [Is].EqualTo(1))
    End Sub
End Class
