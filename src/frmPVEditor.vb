''' <summary>
''' A dialog for editing, in place, the caller's list of PV points, where X is irradiance and Y is
''' efficiency. Every change goes through the shared ParentField list and then calls InitTree.
''' Changes come from adding, deleting or clearing points, or from typing into a row through the
''' PVNode property setters. InitTree re-sorts the list by irradiance, rebuilds the tree rows with
''' irradiance converted to display units, and then calls InitGraph to redraw the report chart.
''' Closing the form validates the list and cancels the close while any rule fails.
''' </summary>
Public Class frmPVEditor

    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager
    Public Sub New(ByVal col As List(Of PVPoint))

        ' The UI culture is set before InitializeComponent so that designer resources and the
        ' parameterless rm.GetString lookups resolve in the chosen language.
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.GetCultureInfo(tpdxGlobals.OurLanguage)
        'Very important!
        InitializeComponent()
        tcIrradiance.Header = rm.GetString("LBL_IrradianceWm2")
        tcEfficiency.Header = rm.GetString("LBL_EfficiencyPC")
        btnOK.Text = rm.GetString("LBL_OK")
        Me.Text = rm.GetString("LBL_PVPanelEfficiencyEditor")

        ' The list is held by reference, so every add, edit or removal here changes the caller's
        ' list directly.
        ParentField = col

        Call InitTree()

    End Sub

    ''' <summary>
    ''' One tree row: it caches display-unit irradiance and efficiency, and it keeps the underlying
    ''' PVPoint in Tag so the delete handler can find it.
    ''' </summary>
    Private Class PVNode
        Inherits EDSL.Controls.Tree.Node
        Dim irrField As Double
        Dim effField As Double
        Dim PVPointField As PVPoint
        Dim FormField As frmPVEditor

        Public Sub New(ByVal irrVal As Double, ByVal effVal As Double, ByVal pnt As PVPoint, ByVal frm As frmPVEditor)

            FormField = frm
            irrField = irrVal
            effField = effVal
            PVPointField = pnt
            Me.Tag = pnt

        End Sub

        Public Property Irradiance() As String
            Get
                Return Math.Round(irrField, 6).ToString
            End Get
            Set(ByVal value As String)

                Dim dblTemp As Double

                If Double.TryParse(value, dblTemp) Then

                    ' The typed value is in display units, so it is converted back with the last
                    ' two arguments swapped relative to the conversion in InitTree.
                    PVPointField.X = Converter.GetValueByValue(dblTemp, cEnUnits.UN_IRRADIANCE, -1, 0)
                    irrField = dblTemp
                    ' Rebuilds every row and re-sorts the list, so this node is discarded and the
                    ' edited point may move to a new position.
                    FormField.InitTree()
                Else
                    ' Text that does not parse leaves the point and the row unchanged.
                    Exit Property
                End If

            End Set
        End Property

        Public Property Efficiency() As String
            Get
                Return effField.ToString
            End Get
            Set(ByVal value As String)

                Dim dblTemp As Double

                If Double.TryParse(value, dblTemp) Then

                    ' Efficiency has no unit conversion and is stored exactly as typed.
                    PVPointField.Y = dblTemp
                    effField = dblTemp
                    FormField.InitTree()
                Else
                    Exit Property
                End If

            End Set
        End Property

    End Class

    ''' <summary>
    ''' Orders points by ascending irradiance; points with equal X compare as 0, so their relative
    ''' order after Sort is not fixed.
    ''' </summary>
    Private Class PVComparer
        Inherits Comparer(Of PVPoint)
        Public Overrides Function Compare(ByVal x As PVPoint, ByVal y As PVPoint) As Integer

            Dim returnValue As Integer = 0
            If x.X > y.X Then
                returnValue = 1
            End If

            If x.X < y.X Then
                returnValue = -1
            End If


            Return returnValue
        End Function
    End Class

    Private ParentField As Generic.List(Of PVPoint)

    Private Sub InitTree()

        Dim tmpNode As PVNode
        Dim pnt As PVPoint
        ' Cleared first because every row is rebuilt from ParentField on each call.
        ModelField.Nodes.Clear()
        Call SortPoints()

        tvwEfficiency.Columns.Item(0).Header = _
            String.Format(rm.GetString("FMT_IrradianceUnit"), Converter.GetUnitString(Converter.GetUnitMeasure(cEnUnits.UN_IRRADIANCE, -1)))

        For Each pnt In ParentField
            ' Passing Me lets the node's setters trigger this same rebuild after an edit.
            tmpNode = New PVNode(Converter.GetValueByValue(pnt.X, cEnUnits.UN_IRRADIANCE, 0, -1), pnt.Y, pnt, Me)
            ModelField.Nodes.Add(tmpNode)
        Next

        tvwEfficiency.Model = ModelField
        tvwEfficiency.Refresh()
        Call InitGraph()
    End Sub
    Private Sub SortPoints()
        Dim Comparer As New PVComparer
        ParentField.Sort(Comparer)
    End Sub
    Dim ModelField As New EDSL.Controls.Tree.TreeModel
    Public Sub InitGraph()

        rptGraph.LocalReport.DataSources.Clear()
        Dim ds As New Microsoft.Reporting.WinForms.ReportDataSource("ProfilePoint")
        Dim mybeanlist As New Collection

        ' Adds an extra point at irradiance 0 carrying the first point's efficiency, so the curve
        ' starts at zero; an empty list yields an empty data source.
        If ParentField.Count > 0 Then
            mybeanlist.Add(New ProfilePoint(Converter.GetValueByValue(0, cEnUnits.UN_IRRADIANCE, 0, -1), ParentField(0).Y))
        End If

        ' A single point becomes a flat line from 0 to 1000 in stored units, both ends at that
        ' point's efficiency; two or more points are plotted as they are.
        If ParentField.Count = 1 Then
            mybeanlist.Add(New ProfilePoint(Converter.GetValueByValue(1000, cEnUnits.UN_IRRADIANCE, 0, -1), ParentField(0).Y))
        Else
            For Each pnt As PVPoint In ParentField
                mybeanlist.Add(New ProfilePoint(Converter.GetValueByValue(pnt.X, cEnUnits.UN_IRRADIANCE, 0, -1), pnt.Y))
            Next
        End If

        ds.Value = mybeanlist
        rptGraph.LocalReport.DataSources.Add(ds)

        Dim myParam As New Microsoft.Reporting.WinForms.ReportParameter("IrradianceUnits", Converter.GetUnitString(Converter.GetUnitMeasure(cEnUnits.UN_IRRADIANCE, -1)))

        Dim parameters As New List(Of Microsoft.Reporting.WinForms.ReportParameter)
        parameters.Add(myParam)
        rptGraph.LocalReport.SetParameters(parameters)


        rptGraph.RefreshReport()

    End Sub
    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' A new point at (0, 0) will fail the close check, which requires efficiency above 0,
        ' until its efficiency is edited.
        ParentField.Add(New PVPoint(0, 0))
        Call InitTree()
    End Sub

    Private Sub BtnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim Node As EDSL.Controls.Tree.TreeNodeAdv
        Dim PVPVar As PVPoint

        For Each Node In tvwEfficiency.SelectedNodes
            ' The row's Tag leads to the PVNode, whose own Tag is the PVPoint removed from the
            ' list.
            PVPVar = Node.Tag.Tag
            ParentField.Remove(PVPVar)
        Next
        Call InitTree()

    End Sub

    Private Sub BtnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ParentField.Clear()
        Call InitTree()
    End Sub

    Private Sub Button5_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.MouseHover, btnAdd.MouseHover, btnRemove.MouseHover
        Dim s As String = ""
        Select Case True
            Case sender Is btnAdd
                s = rm.GetString("LBL_AddAProfilePoint")
            Case sender Is btnClear
                s = rm.GetString("LBL_ClearProfilePoints")
            Case sender Is btnRemove
                s = rm.GetString("LBL_RemoveProfilePoint")
        End Select
        ' Shows help text matching whichever of the three buttons the pointer is over; any other
        ' sender gets an empty string.
        ttPV.Show(s, sender)
    End Sub

    Private Sub frmPVEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim pnt As PVPoint
        Dim PrevIrr As Double
        If ParentField.Count = 0 Then
            MsgBox(rm.GetString("STR_NoPointsOnEfficiencyProfile"))
            ' Assigning 1 converts to True and keeps the form open.
            e.Cancel = 1
        Else
            For Each pnt In ParentField
                If pnt.Y <= 0 Then
                    MsgBox(rm.GetString("LBL_EfficiencyMustBeGreaterThan0PC"))
                    e.Cancel = 1
                    Exit Sub
                ElseIf pnt.Y > 100 Then
                    MsgBox(rm.GetString("LBL_EfficiencyMustBeNoGreaterThan100PC"))
                    e.Cancel = 1
                    Exit Sub
                ElseIf pnt.X < 0 Then
                    MsgBox(rm.GetString("LBL_IrradianceMustBeNoLessThan0"))
                    e.Cancel = 1
                    Exit Sub
                End If
            Next

            ' The duplicate check compares only neighbouring points, which works because InitTree
            ' keeps the list sorted. Starting at -1 cannot match, since negative irradiance was
            ' already rejected; for X values 0, 200, 200 the third point matches.
            PrevIrr = -1
            For Each pnt In ParentField
                If pnt.X = PrevIrr Then
                    MsgBox(rm.GetString("LBL_CannotHaveTwoPointsAtTheSameIrradiance"))
                    e.Cancel = 1
                    Exit Sub
                Else
                    PrevIrr = pnt.X
                End If

            Next

        End If
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Close raises FormClosing, so invalid data keeps the dialog open.
        Me.Close()
    End Sub
End Class
