' Shows the steps of building a TPD file from the project as a tree and ticks them off as the
' generator reports progress. Initialise fills in the target path and builds rows: one for
' creating the file, one per TSD import, nine system sections and a final save. Generate creates a
' hidden form, replaces its window procedure with WindowProc, and gives that window's handle to
' TPDCreationObject, whose messages drive ItemDone. ItemDone moves one shared index through the
' rows in order, so ticking messages must arrive in the order the rows were added. Running past
' the last row sends the host form to its last page.
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports EDSL.Controls.Tree
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Text
Imports System.Resources
Imports System.Globalization
Imports System.Threading

<ComVisibleAttribute(False)>
Public Class pnlStageExport
    Inherits pnlBase

    ''' <summary>
    ''' Tree row for one step; CurrentAction holds the status text beside the step name, switched
    ''' from idle to in progress to completed.
    ''' </summary>
    <ComVisibleAttribute(False)>
    Private Class SystemNode
        Inherits Node

        Public Property CurrentAction() As String
        Public Property StateImage() As Image

    End Class

    ''' <summary>
    ''' Rebuilt on every PopulateTree, so calling Initialise again discards any progress shown.
    ''' </summary>
    Private systemModel As TreeModel
    ''' <summary>
    ''' Position among the root's children of the row currently in progress; reset by Generate and
    ''' advanced only by ItemDone.
    ''' </summary>
    Private nodeIndex As Integer ' 0 based.
    ''' <summary>
    ''' Created anew on each Generate click; WindowProc calls back into it to continue TSD imports.
    ''' </summary>
    Private tpdxGenObject As TPDCreationObject
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    Public Sub New()

        ' Set before InitializeComponent so the designer's resources and the rm lookups below
        ' resolve in the project's language.
        Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.GetCultureInfo(OurLanguage)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

        colSystem.Header = rm.GetString("LBL_System")
        colAction.Header = rm.GetString("LBL_CurrentStatus")
        btnGenerate.Text = rm.GetString("LBL_Generate")
        lblFile.Text = rm.GetString("LBL_SystemsFileToBeCreatedOverwritten")

        ' The format resource receives the pattern "(*.tpd)|*.tpd" as its argument, so both
        ' dialogs offer only .tpd files.
        dlgOpen.Filter = System.String.Format(rm.GetString("FMT_TPDFilesFilter"), "(*.tpd)|*.tpd")
        dlgSave.Filter = System.String.Format(rm.GetString("FMT_TPDFilesFilter"), "(*.tpd)|*.tpd")

    End Sub

    Public Overloads Overrides Function Initialise() As Boolean
        ' Without a parent the page is left untouched, but it still reports success.
        If Not Parent Is Nothing Then
            Dim tpdfile As String = TheProject.TPDFilePath

            ' With no stored TPD path, the project path minus its final character is used and
            ' saved back; for example "Proj1\" becomes "Proj1".
            If tpdfile = "" AndAlso TheProjectPath <> "" Then
                tpdfile = TheProjectPath.Remove(TheProjectPath.Length - 1, 1)
                TheProject.TPDFilePath = tpdfile
            End If

            ' The file group is hidden when no path can be derived at all.
            If tpdfile = "" Then
                grpFile.Visible = False
            Else
                grpFile.Visible = True
                txtFile.Text = tpdfile
            End If

            PopulateTree()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Nothing on this page blocks navigation.
    ''' </summary>
    Public Overloads Overrides Function ValidatePage() As Boolean

        Return True

    End Function

    Private Sub PopulateTree()
        Dim node As SystemNode

        ' New model.
        systemModel = New TreeModel

        ' Create the tree items.
        node = New SystemNode

        ' Create TPD from project
        node.Text = rm.GetString("LBL_CreateTPDFile")
        node.Image = imgsIcons.Images.Item("line")
        node.CurrentAction = rm.GetString("LBL_Idle")
        systemModel.Nodes.Add(node)

        ' TSD rows take indices 1 to N right after the create row. With 2 TSDs there are 13 rows,
        ' indices 0 to 12, and Save Project sits at 12.
        For i As Integer = 0 To TheProject.TSDs.Count - 1

            Dim tsdName As String
            tsdName = TheProject.TSDs(i)

            node = New SystemNode

            'Import existing TSD
            If Not System.IO.File.Exists(tsdName) Then
                ' Reached only when the stored path is missing. The name is retried in the project
                ' directory and, if found there, written back into the project's TSD list so later
                ' steps use it. Otherwise the row keeps the original name.
                Dim shortName As String = System.IO.Path.GetFileName(tsdName)
                Dim TestName As String = Model.ProjectDirectory & "\" & shortName
                If System.IO.File.Exists(TestName) Then
                    tsdName = TestName
                    TheProject.TSDs(i) = tsdName
                End If
            End If
            ' Only the file name is shown, not the full path.
            node.Text = String.Format(rm.GetString("FMT_ImportFilepath"), FileNameFromPath(tsdName))
            node.Image = imgsIcons.Images.Item("line")
            node.CurrentAction = rm.GetString("LBL_Idle")
            systemModel.Nodes.Add(node)
        Next


        ' Design Conditions
        node = New SystemNode
        node.Text = rm.GetString("LBL_DesignConditions")
        node.Image = imgsIcons.Images.Item("line")
        node.CurrentAction = rm.GetString("LBL_Idle")
        systemModel.Nodes.Add(node)

        ' Fuel Sources
        node = New SystemNode
        node.Text = rm.GetString("LBL_FuelSources")
        node.Image = imgsIcons.Images.Item("line")
        node.CurrentAction = rm.GetString("LBL_Idle")
        systemModel.Nodes.Add(node)

        ' Electrical Groups
        node = New SystemNode
        node.Text = rm.GetString("LBL_ElectricalGroups")
        node.Image = imgsIcons.Images.Item("line")
        node.CurrentAction = rm.GetString("LBL_Idle")
        systemModel.Nodes.Add(node)

        ' Renewables
        node = New SystemNode
        node.Text = rm.GetString("LBL_Renewables")
        node.Image = imgsIcons.Images.Item("line")
        node.CurrentAction = rm.GetString("LBL_Idle")
        systemModel.Nodes.Add(node)

        ' Heating Groups
        node = New SystemNode
        node.Text = rm.GetString("LBL_HeatingGroups")
        node.Image = imgsIcons.Images.Item("line")
        node.CurrentAction = rm.GetString("LBL_Idle")
        systemModel.Nodes.Add(node)

        ' DHW Groups
        node = New SystemNode
        node.Text = rm.GetString("LBL_DHWGroups")
        node.Image = imgsIcons.Images.Item("line")
        node.CurrentAction = rm.GetString("LBL_Idle")
        systemModel.Nodes.Add(node)

        ' Cooling Groups
        node = New SystemNode
        node.Text = rm.GetString("LBL_CoolingGroups")
        node.Image = imgsIcons.Images.Item("line")
        node.CurrentAction = rm.GetString("LBL_Idle")
        systemModel.Nodes.Add(node)

        ' Air Handling
        node = New SystemNode
        node.Text = rm.GetString("LBL_AirHandling")
        node.Image = imgsIcons.Images.Item("line")
        node.CurrentAction = rm.GetString("LBL_Idle")
        systemModel.Nodes.Add(node)

        ' Water Handling
        node = New SystemNode
        node.Text = rm.GetString("LBL_WaterHandling")
        node.Image = imgsIcons.Images.Item("line")
        node.CurrentAction = rm.GetString("LBL_Idle")
        systemModel.Nodes.Add(node)

        ' Save Project
        node = New SystemNode
        node.Text = rm.GetString("LBL_SaveProject")
        node.Image = imgsIcons.Images.Item("line")
        node.CurrentAction = rm.GetString("LBL_Idle")
        systemModel.Nodes.Add(node)

        ' Fill the tree with items
        tvwSystems.Model = systemModel

    End Sub

    Private Sub btnFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFile.Click
        ' The chosen path goes to both the text box and the project, so it is the one generation
        ' uses.
        If dlgSave.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtFile.Text = dlgSave.FileName
            TheProject.TPDFilePath = dlgSave.FileName
        End If
    End Sub

    Private Sub btnGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerate.Click

        ' Row 0, the file creation step, is the first in progress.
        nodeIndex = 0
        Dim node As SystemNode = tvwSystems.Root.Children(nodeIndex).Tag
        node.CurrentAction = rm.GetString("LBL_InProgress")

        'Pass a form to the object TPDHandler for a window to hook into.
        _control = New Form
        ' Reading Handle forces the hidden form's window to be created. The window exists only to
        ' receive the generator's messages.
        gHW = _control.Handle

        ' Hooking must happen before the generator is given the handle, or its early messages
        ' would bypass WindowProc.
        Hook()

        tpdxGenObject = New TPDCreationObject(gHW, TheProject)

        tpdxGenObject.PerformTask()
        btnGenerate.Text = rm.GetString("LBL_Generating")
        ' Disabling the button prevents a second run, which would create another form and meet the
        ' already-hooked check.
        btnGenerate.Enabled = False


    End Sub

    Public Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal lpPrevWndFunc As Integer, ByVal hwnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, _
                                                                                 ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' The delegate is marshalled to a native function pointer that the window calls for each
    ''' message.
    ''' </summary>
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As WindowProcDelegate) As Integer

    Public Delegate Function WindowProcDelegate(ByVal hw As Integer, _
       ByVal uMsg As Integer, ByVal wParam As Integer, _
       ByVal lParam As Integer) As Integer

    Public Function WindowProc(ByVal hw As Integer, ByVal uMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        ' A message posted from a worker thread is handled later on the page's own thread.
        If InvokeRequired Then BeginInvoke(myDelegate, hw, uMsg, wParam, lParam) : Return 0
        ' wParam identifies the progress event; only the cases that call ItemDone change the tree.
        Select Case uMsg

            ' Of this message's codes only 7 acts: it ticks the current row, then calls TSDImport
            ' so the next import starts after the row has advanced.
            Case 1126
                Select Case wParam
                    Case 0
                    Case 1
                    Case 2
                    Case 3
                    Case 4
                    Case 5
                    Case 6
                    Case 7
                        ItemDone()
                        tpdxGenObject.TSDImport()
                    Case 8
                    Case 9
                    Case 10
                    Case 11
                    Case 12
                End Select

            ' Eleven codes here tick a row: file created, the nine system sections and saving.
            ' Together with one code 7 per TSD, that gives N + 11 ticks, matching the N + 11 rows.
            Case 1337
                Select Case wParam
                    Case TPDCreationObject.MSG_STARTING

                    Case TPDCreationObject.MSG_FILECREATED
                        ItemDone()

                    Case TPDCreationObject.MSG_IMPORTINGTSD

                    Case TPDCreationObject.MSG_SCHEDULING

                    Case TPDCreationObject.MSG_SETUPSYSTEM

                    Case TPDCreationObject.MSG_SAVING
                        ItemDone()

                    Case TPDCreationObject.MSG_COMPLETE

                    Case TPDCreationObject.MSG_DC
                        ItemDone()

                    Case TPDCreationObject.MSG_FUEL
                        ItemDone()

                    Case TPDCreationObject.MSG_ELEC
                        ItemDone()

                    Case TPDCreationObject.MSG_RENEW
                        ItemDone()

                    Case TPDCreationObject.MSG_HEAT
                        ItemDone()

                    Case TPDCreationObject.MSG_DHW
                        ItemDone()

                    Case TPDCreationObject.MSG_COOL
                        ItemDone()

                    Case TPDCreationObject.MSG_AIR
                        ItemDone()

                    Case TPDCreationObject.MSG_WATER
                        ItemDone()

                End Select

        End Select

        ' Redraws so changed icons and status text appear straight away.
        tvwSystems.Refresh()

        ' Every message, handled or not, is forwarded to the saved original procedure so the
        ' window keeps its normal behaviour.
        WindowProc = CallWindowProc(Me.lpPrevWndProc, hw, uMsg, wParam, lParam)
    End Function

    Private Const GWL_WNDPROC As Integer = -4

    Dim IsHooked As Boolean
    Dim lpPrevWndProc As Integer
    Dim gHW As Integer
    ''' <summary>
    ''' Kept in a field so the delegate stays reachable for the garbage collector while the native
    ''' window still calls it.
    ''' </summary>
    Dim myDelegate As WindowProcDelegate = AddressOf WindowProc
    Dim _control As Form

    Public Sub Hook()
        If IsHooked Then
            MessageBox.Show(rm.GetString("STR_AlreadyHooked"))
        Else
            ' SetWindowLong returns the previous procedure, which is kept for forwarding and for
            ' restoring on dispose.
            lpPrevWndProc = SetWindowLong(Me.gHW, GWL_WNDPROC, myDelegate)
            IsHooked = True
        End If
    End Sub

    ''' <summary>
    ''' Same native call with a plain integer, used to put back the saved procedure.
    ''' </summary>
    Private Declare Function RestoreWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    Private Sub pnlStageExport_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If IsHooked Then
            ' The original procedure is restored before the form is disposed, so the window no
            ' longer calls into this page.
            RestoreWindowLong(gHW, GWL_WNDPROC, lpPrevWndProc)
            IsHooked = False
        End If
        If _control IsNot Nothing Then
            _control.Dispose()
            _control = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Ticks the row at nodeIndex, advances the index and marks the next row in progress. With 13
    ''' rows, ticking row 12 moves the index to 13.
    ''' </summary>
    Private Sub ItemDone()
        Dim node As SystemNode = tvwSystems.Root.Children(nodeIndex).Tag
        node.Image = imgsIcons.Images.Item("tick")
        node.CurrentAction = rm.GetString("LBL_Completed")
        nodeIndex = nodeIndex + 1
        ' Children(13) then does not exist, and the resulting exception is the signal that all
        ' steps are done, so the host form moves to its last page.
        Try
            node = tvwSystems.Root.Children(nodeIndex).Tag
            node.CurrentAction = rm.GetString("LBL_InProgress")
        Catch ex As Exception
            Dim form As frmHost = Me.ParentForm
            form.SetLastPage()
        End Try

    End Sub
End Class
