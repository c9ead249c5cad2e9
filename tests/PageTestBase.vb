' Set-up shared by the page tests: a new project made from a copy of the sample results file, as the
' new-project page's import makes it, and the wizard showing.
Imports System.IO
Imports System.ComponentModel
Imports TPDx

Public MustInherit Class PageTestBase

    Protected folder As String
    Protected file As String
    Protected host As frmHost
    Protected wiz As EDSL.Controls.Wizard.WizardForm

    <SetUp()> _
    Public Sub MakeProject()
        folder = Path.Combine(Path.GetTempPath(), "tpdx-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim sample As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", "..", "example", "sample")
        For Each f As String In Directory.GetFiles(sample)
            IO.File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
        Next
        file = Path.Combine(folder, "office.tpdx")
        tpdxGlobals.SetLaunchClient(tpdxEnums.LaunchClientType.Systems)
        tpdxGlobals.NewProject(file)
        Dim tsd As New TSD.TSDDocument
        tsd.openReadOnly(Path.Combine(folder, "office.tsd"))
        Dim worker As New BackgroundWorker
        worker.WorkerReportsProgress = True
        Assert.That(tpdxGlobals.ImportTSD(tsd, worker), [Is].True)
        Prepare()

        host = New frmHost
        host.Show()
        wiz = CType(host.Controls(0), EDSL.Controls.Wizard.WizardForm)
    End Sub

    ''' <summary>
    ''' What a fixture adds to the project before the wizard shows.
    ''' </summary>
    Protected Overridable Sub Prepare()
    End Sub

    <TearDown()> _
    Public Sub CloseAll()
        host.Close()
        host.Dispose()
        tpdxGlobals.CloseProject()
        tpdxGlobals.TheProject = Nothing
        Directory.Delete(folder, True)
    End Sub
End Class
