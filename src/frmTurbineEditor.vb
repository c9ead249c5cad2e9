''' <summary>
''' Edits a caller-supplied list of turbine points (X is the wind speed, Y is the efficiency) in
''' place, showing them as editable tree rows and as a report chart. Every change goes straight into
''' the shared list and then calls InitTree. Editing a cell, adding, deleting or clearing all work
''' this way. InitTree re-sorts the list by X, rebuilds every row and redraws the chart through
''' InitGraph. Wind speed passes through Converter in one direction for display and in the other
''' when an edit is saved. Closing is refused until the list is non-empty, in range and free of
''' repeated speeds.
''' </summary>
Public Class frmTurbineEditor
    Private rm As System.Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' This is the caller's own list, held by reference, so every add, remove, edit and sort here
    ''' changes it directly.
    ''' </summary>
    Private ParentField As List(Of TurbinePoint)

    Private ModelField As New EDSL.Controls.Tree.TreeModel


    Private Class TurbineNode
        Inherits EDSL.Controls.Tree.Node
        ''' <summary>
        ''' Holds the speed as displayed, while TurbinePointField.X holds the value converted back
        ''' by the WindSpeed setter.
        ''' </summary>
        Private wsField As Double
        Private effField As Double
        Private TurbinePointField As TurbinePoint
        Private FormField As frmTurbineEditor

        Public Sub New(ByVal wsVal As Double, ByVal effVal As Double, ByVal pnt As TurbinePoint, ByVal frm As frmTurbineEditor)
            FormField = frm
            wsField = wsVal
            effField = effVal
            TurbinePointField = pnt
            ' Tag is set to the point so the delete handler can reach it through row.Tag.Tag.
            Me.Tag = pnt
        End Sub

        Public Property WindSpeed() As String
            Get
                ' Rounding to 6 decimals affects only the displayed text, not the stored value.
                Return Math.Round(wsField, 6).ToString
            End Get
            Set(ByVal value As String)
                Dim val As Double
                ' Text that does not parse is ignored, which leaves both the point and the cell
                ' unchanged.
                If Double.TryParse(value, val) Then
                    Me.TurbinePointField.X = Converter.GetValueByValue(val, 32, -1, 0)
                    wsField = val
                    ' InitTree discards and rebuilds all nodes, including this one, so the edited
                    ' row may move to its new sorted position.
                    FormField.InitTree()
                End If
            End Set
        End Property

        Public Property Efficiency() As String
            Get
                Return effField.ToString
            End Get
            Set(ByVal value As String)
                Dim val As Double
                If Double.TryParse(value, val) Then
                    Me.TurbinePointField.Y = val
                    effField = val
                    FormField.InitTree()
                End If
            End Set
        End Property

    End Class

    Private Class TurbineComparer
        Inherits Comparer(Of TurbinePoint)
        ''' <summary>
        ''' Points are compared by X alone, so two points with equal X give 0 and List.Sort may
        ''' leave them in either order.
        ''' </summary>
        Public Overrides Function Compare(ByVal x As TurbinePoint, ByVal y As TurbinePoint) As Integer
            Dim ret As Integer = 0

            If x.X > y.X Then ret = 1
            If x.X < y.X Then ret = -1

            Return ret

        End Function
    End Class
    Private Class PVComparer
        Inherits Comparer(Of PVPoint)
        Public Overrides Function Compare(ByVal x As PVPoint, ByVal y As PVPoint) As Integer
            Dim ret As Integer = 0

            If x.X > y.X Then ret = 1
            If x.X < y.X Then ret = -1

            Return ret

        End Function
    End Class


    Public Sub New(ByVal col As List(Of TurbinePoint))
        ' The culture is set before InitializeComponent so that the designer's resources load in
        ' the chosen language.
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.GetCultureInfo(OurLanguage)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.tcWindSpeed.Header = rm.GetString("LBL_WindSpeedMS")
        Me.tcEfficiency.Header = rm.GetString("LBL_EfficiencyPC")
        Me.btnOK.Text = rm.GetString("LBL_OK")
        Me.Text = rm.GetString("LBL_TurbineEfficiencyEditor")
        Me.ParentField = col
        InitTree()

    End Sub

    Private Sub InitTree()
        ' The rows are cleared before sorting so that they are re-added in ascending X order.
        Me.ModelField.Nodes.Clear()
        SortPoints()
        Me.tvwEfficiency.Columns(0).Header = String.Format(rm.GetString("FMT_WindSpeedUnit"), Converter.GetUnitString(Converter.GetUnitMeasure(32, -1)))
        For Each pnt As TurbinePoint In Me.ParentField

            Dim trb As New TurbineNode(Converter.GetValueByValue(pnt.X, 32, 0, -1), pnt.Y, pnt, Me)
            Me.ModelField.Nodes.Add(trb)
        Next
        Me.tvwEfficiency.Model = ModelField

        Me.tvwEfficiency.Refresh()
        InitGraph()
    End Sub
    Private Sub SortPoints()
        Dim comp As New TurbineComparer
        Me.ParentField.Sort(comp)
    End Sub
    Public Sub InitGraph()
        Me.rptGraph.LocalReport.DataSources.Clear()

        Dim source As New Microsoft.Reporting.WinForms.ReportDataSource("ProfilePoint")
        Dim list As New Collection
        ' The chart always begins with a point at speed 0 that takes the first point's efficiency.
        ' An empty list gives an empty chart.
        If Me.ParentField.Count > 0 Then
            list.Add(New ProfilePoint(Converter.GetValueByValue(0, 32, 0, -1), Me.ParentField(0).Y))
        End If

        ' A single point such as (7, 40) is drawn as a flat line from (0, 40) to (10, 40), with
        ' both speeds converted.
        If Me.ParentField.Count = 1 Then
            list.Add(New ProfilePoint(Converter.GetValueByValue(10, 32, 0, -1), Me.ParentField(0).Y))
        Else
            For Each pnt As TurbinePoint In Me.ParentField
                list.Add(New ProfilePoint(Converter.GetValueByValue(pnt.X, 32, 0, -1), pnt.Y))
            Next
        End If
        source.Value = list
        Me.rptGraph.LocalReport.DataSources.Add(source)
        Dim rp As New Microsoft.Reporting.WinForms.ReportParameter("WindSpeedUnits", Converter.GetUnitString(Converter.GetUnitMeasure(32, -1)))
        Dim params As New List(Of Microsoft.Reporting.WinForms.ReportParameter)
        params.Add(rp)
        Me.rptGraph.LocalReport.SetParameters(params)


        Me.rptGraph.RefreshReport()
    End Sub

    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click

        ' A new point starts at (0, 0). If another point already sits at X 0, closing is refused
        ' until one of them is changed.
        Me.ParentField.Add(New TurbinePoint(0, 0))
        InitTree()
    End Sub

    Private Sub BtnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        For Each row As EDSL.Controls.Tree.TreeNodeAdv In Me.tvwEfficiency.SelectedNodes
            ' row.Tag is the TurbineNode, and its Tag is the point. Remove finds that point by
            ' reference in the list.
            Dim pnt As TurbinePoint = row.Tag.Tag
            Me.ParentField.Remove(pnt)
        Next
        InitTree()


    End Sub

    Private Sub BtnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Me.ParentField.Clear()
        InitTree()
    End Sub
    Private Sub Button5_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.MouseHover, btnRemove.MouseHover, btnAdd.MouseHover
        Dim tstring As String = ""
        ' Select Case True runs the first branch whose test is true. A sender that matches none
        ' shows an empty tip.
        Select Case True
            Case sender Is Me.btnAdd
                tstring = rm.GetString("LBL_AddAProfilePoint")
            Case sender Is Me.btnClear
                tstring = rm.GetString("LBL_ClearProfilePoints")
            Case sender Is Me.btnRemove
                tstring = rm.GetString("LBL_RemoveProfilePoint")
        End Select
        Me.ttTurbine.Show(tstring, sender)
    End Sub

    Private Sub frmTurbineEditor_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.ParentField.Count = 0 Then
            MsgBox(rm.GetString("STR_NoPointsOnEfficiencyProfile"))
            ' Setting Cancel keeps the form open so the user can correct the list.
            e.Cancel = True
        Else
            For Each pnt As TurbinePoint In Me.ParentField
                ' Exit Sub stops at the first point that fails, so only one message is shown.
                If pnt.Y < 0 Then MsgBox(rm.GetString("LBL_EfficiencyMustBeNoLessThan0PC")) : e.Cancel = True : Exit Sub
                If pnt.Y > 100 Then MsgBox(rm.GetString("LBL_EfficiencyMustBeNoGreaterThan100PC")) : e.Cancel = True : Exit Sub
                If pnt.X < 0 Then MsgBox(rm.GetString("LBL_WindSpeedMustBeNoLessThan0")) : e.Cancel = True : Exit Sub
            Next
            ' The list is kept sorted by InitTree, so equal speeds sit next to each other. With X
            ' values 0, 5, 5, the third point matches ws. The start value of -1 never matches
            ' because negative speeds were rejected above.
            Dim ws As Double = -1
            For Each pnt As TurbinePoint In Me.ParentField
                If pnt.X = ws Then MsgBox(rm.GetString("LBL_CannotHaveTwoPointsAtTheSameWindSpeed")) : e.Cancel = True : Exit Sub
                ws = pnt.X
            Next
        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Close raises FormClosing, which may cancel the close.
        Me.Close()
    End Sub

End Class
