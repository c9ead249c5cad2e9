' Set-up shared by the page tests: a new project made from a copy of the sample results file, as the
' new-project page's import makes it, and the wizard showing.
Imports System.IO
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports TPDx
Imports EDSL.Controls.Tree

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

    Protected Sub PressNext()
        CType(wiz.Controls.Find("btnNext", True)(0), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Drops the payload the way a mouse does: the pointer moves down the tree (its own drag-over)
    ''' until it is inside the target's row, or stays over empty space when there is no target, and
    ''' the tree's own drop raises the page's DragDrop handler.
    ''' </summary>
    Protected Sub DropOn(ByVal tree As TreeViewAdv, ByVal payload As Object, ByVal target As TreeNodeAdv)
        Dim data As New DataObject(payload)
        Dim pt As Drawing.Point = tree.PointToScreen(New Drawing.Point(20, tree.ClientSize.Height - 3))
        If target IsNot Nothing Then
            Dim over As MethodInfo = GetType(TreeViewAdv).GetMethod("OnDragOver", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim found As Boolean = False
            For y As Integer = 0 To tree.ClientSize.Height
                pt = tree.PointToScreen(New Drawing.Point(20, y))
                over.Invoke(tree, {New DragEventArgs(data, 0, pt.X, pt.Y, DragDropEffects.All, DragDropEffects.Move)})
                If tree.DropPosition.Node Is target AndAlso tree.DropPosition.Position = NodePosition.Inside Then
                    found = True
                    Exit For
                End If
            Next
            Assert.That(found, [Is].True)
        End If
        Dim args As New DragEventArgs(data, 0, pt.X, pt.Y, DragDropEffects.All, DragDropEffects.Move)
        GetType(TreeViewAdv).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tree, {args})
        Application.DoEvents()
    End Sub

    Protected Function GridItems(ByVal pg As PropertyGrid) As List(Of GridItem)
        Dim root As GridItem = pg.SelectedGridItem
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        Dim all As New List(Of GridItem)
        Dim walk As Action(Of GridItem) = Sub(gi)
                                              For Each c As GridItem In gi.GridItems
                                                  all.Add(c)
                                                  walk(c)
                                              Next
                                          End Sub
        walk(root)
        Return all
    End Function

    ''' <summary>
    ''' Sets a property the way the property grid does: each name is a row under the one before, and
    ''' the last row's text goes through its converter.
    ''' </summary>
    Protected Sub GridSet(ByVal obj As Object, ByVal path As String, ByVal text As String)
        Dim names() As String = path.Split("."c)
        For i As Integer = 0 To names.Length - 2
            obj = TypeDescriptor.GetProperties(obj)(names(i)).GetValue(obj)
        Next
        Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(obj)(names.Last())
        pd.SetValue(obj, pd.Converter.ConvertFromString(text))
    End Sub

    Protected Function Label(ByVal key As String) As String
        Return TPDx.My.Resources.ResourceManager.GetString(key)
    End Function

    ''' <summary>
    ''' Runs act while a timer stands in for the person at the message boxes it shows: each one's
    ''' text is kept and it is closed. Returns the texts.
    ''' </summary>
    Protected Function MessagesWhile(ByVal act As Action) As List(Of String)
        Dim messages As New List(Of String)
        Dim closer As New Timer
        closer.Interval = 100
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                        If text Is Nothing OrElse Not f.Visible Then Continue For
                                        messages.Add(CStr(text.GetValue(f)))
                                        f.Close()
                                    Next
                                End Sub
        closer.Start()
        act()
        closer.Stop()
        closer.Dispose()
        Return messages
    End Function

    <TearDown()> _
    Public Sub CloseAll()
        host.Close()
        host.Dispose()
        tpdxGlobals.CloseProject()
        tpdxGlobals.TheProject = Nothing
        Directory.Delete(folder, True)
    End Sub
End Class
