' The studio clients: does an NPOStudio or UKBRStudio host's part and no more. It hands in its model
' (read from a .tpdx2013, or a new one), shows the plug-in's stage pages in its own wizard and, on
' Finish, writes the plant document and the project through the plug-in's public calls.
Imports System.IO
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports TPDx
Imports EDSL.Controls.Wizard

Namespace Example
    Public Module Studio
        Private Delegate Function WindowProc(ByVal hw As Integer, ByVal uMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal proc As WindowProc) As Integer

        Private form As Form
        Private creator As TPDCreationObject
        Private done As Boolean
        ' Held here so the delegate lives while the native side calls it.
        Private hook As WindowProc = AddressOf Progress

        ''' <summary>
        ''' args(0) is the client name, args(1) an optional .tpdx2013 or .tpdx. The document and the
        ''' project are written beside it as .tpd, .tpdx and .tpdx2013 (Untitled.* in the temp folder
        ''' for a new model).
        ''' </summary>
        Public Sub Run(ByVal args() As String)
            Dim client As LaunchClientType = CType([Enum].Parse(GetType(LaunchClientType), args(0)), LaunchClientType)
            Dim host As New frmHost
            Dim model As New Model
            ' The client is set before reading, so the objects read are made for it.
            model.ForceModel(client)
            Dim name As String = Path.Combine(Path.GetTempPath(), "Untitled")
            If args.Length > 1 Then
                Dim file As String = Path.GetFullPath(args(1))
                name = Path.ChangeExtension(file, Nothing)
                Try
                    ' A project of the Systems wizard: the host's Export call writes its .tpdx2013.
                    If Path.GetExtension(file).ToLower() = ".tpdx" Then
                        host.Export(file)
                        file &= "2013"
                    End If
                    Dim xml As New Xml.XmlDocument
                    Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(file), entry As New MemoryStream
                        zip("database").Extract(entry)
                        entry.Position = 0
                        xml.Load(entry)
                    End Using
                    Dim reader As New XmlWrapperReader(xml, xml.SelectSingleNode("/TPDx/Project"), New List(Of XmlWrapperDelayLoadBase))
                    model.Serialise(reader)
                    reader.Finalise()
                Catch ex As Exception
                    Console.Error.WriteLine("Cannot open " & Path.GetFullPath(args(1)))
                    Environment.Exit(1)
                End Try
            End If

            host.InitModel(model)
            AddFuelLibrary(host)

            ' The stage pages only; the Systems host's own pages and its export page stay behind.
            form = New Form With {.Text = client.ToString(), .ClientSize = New Drawing.Size(1000, 700)}
            Dim wizard As New WizardForm With {.Dock = DockStyle.Fill}
            wizard.WizardButtons = WizardForm.TWizardsButtons.Back Or WizardForm.TWizardsButtons.Next Or WizardForm.TWizardsButtons.Finish Or WizardForm.TWizardsButtons.Cancel
            For Each page As WizardPageBase In host.GetWizardPages(client).ToList()
                If page.Controls.Count > 0 AndAlso TypeOf page.Controls(0) Is pnlBase AndAlso Not TypeOf page.Controls(0) Is pnlStageExport Then wizard.Pages.Add(page)
            Next
            form.Controls.Add(wizard)
            Stage(wizard.Pages(0)).Initialise()
            AddHandler wizard.Next, Sub(sender As Object, e As WizardForm.EventNextArgs)
                                        If Not Stage(e.CurrentPage).ValidatePage() Then
                                            e.Step = 0
                                        Else
                                            Stage(wizard.Pages(wizard.PageIndex + 1)).Initialise()
                                        End If
                                    End Sub
            AddHandler wizard.Back, Sub(sender As Object, e As WizardForm.EventNextArgs) Stage(wizard.Pages(wizard.PageIndex - 1)).Initialise()
            AddHandler form.FormClosing, Sub(sender As Object, e As FormClosingEventArgs) e.Cancel = form.DialogResult = DialogResult.OK AndAlso Not Stage(wizard.Pages(wizard.PageIndex)).ValidatePage()
            If form.ShowDialog() <> DialogResult.OK Then Return

            ' The document: the creation object makes its own under a studio client and reports
            ' through posted messages; each imported results file starts the next step.
            model.TPDFilePath = name & ".tpd"
            Dim hwnd As Integer = form.Handle.ToInt32()
            SetWindowLong(hwnd, -4, hook)
            creator = model.GetCreationObject(hwnd)
            creator.PerformTask()
            Do Until done
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            Console.WriteLine("Wrote " & host.GetTPDPath())

            ' The project: the .tpdx, then the zipped .tpdx2013 a studio reads back.
            model.ExportTPDxModel(name & ".tpdx", model)
            host.SetLastPage()
            host.Export(name & ".tpdx")
            Console.WriteLine("Wrote " & name & ".tpdx and " & name & ".tpdx2013")
        End Sub

        Private Function Stage(ByVal page As WizardPageBase) As pnlBase
            Return CType(page.Controls(0), pnlBase)
        End Function

        Private Function Progress(ByVal hw As Integer, ByVal uMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
            ' A message posted from a worker thread is handled on the form's thread, as a window's is.
            If form.InvokeRequired Then form.BeginInvoke(hook, hw, uMsg, wParam, lParam) : Return 0
            If uMsg = 1126 AndAlso wParam = 7 Then creator.TSDImport()
            If uMsg = 1337 AndAlso wParam = TPDCreationObject.MSG_COMPLETE Then done = True
            Return 0
        End Function
    End Module
End Namespace
