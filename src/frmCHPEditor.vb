' Edits, in place, the caller's list of EfficiencyPoint values (X is part load, Y is efficiency),
' showing them as editable tree rows and as a report chart. Every change, whether a cell edit,
' Add, Remove or Clear, alters the list and then calls InitTree. InitTree re-sorts the list by X,
' rebuilds all rows and redraws the chart through InitGraph. On closing, the list is validated and
' the close is cancelled if a check fails. Otherwise points at 0 and 100 part load are added when
' missing.
Imports System.Threading
Imports System.Globalization
Imports EDSL.Controls.Tree
Public Class frmCHPEditor
    Private rm As Resources.ResourceManager = My.Resources.Resources.ResourceManager
    Public Sub New(ByVal col As List(Of EfficiencyPoint))
        ' ResourceManager.GetString reads CurrentUICulture, so setting it first makes the label
        ' lookups below return the chosen language.
        Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.GetCultureInfo(tpdxGlobals.OurLanguage())
        InitializeComponent()
        tcPartLoad.Header = rm.GetString("LBL_PartLoad")
        tcEfficiency.Header = rm.GetString("LBL_Efficiency")
        btnOK.Text = rm.GetString("LBL_OK")
        Me.Text = rm.GetString("LBL_CHPEfficiencyEditor")
        ' This is the caller's list itself, not a copy, so the caller sees every edit and the
        ' sorting.
        ParentField = col
        InitTree()
    End Sub

    ''' <summary>
    ''' One tree row per point. It caches the values for display and writes parsed edits back into
    ''' the point; Tag holds the point so removal can find it.
    ''' </summary>
    Private Class EfficiencyNode
        Inherits EDSL.Controls.Tree.Node
        Private effField As Double
        Private loadField As Double
        Private EfficiencyPointField As EfficiencyPoint
        Private FormField As frmCHPEditor
        Sub New(ByVal effVal As Double, ByVal loadVal As Double, ByVal pnt As EfficiencyPoint, ByVal frm As frmCHPEditor)
            FormField = frm
            effField = effVal
            loadField = loadVal
            EfficiencyPointField = pnt
            Me.Tag = pnt
        End Sub
        Public Property Efficiency() As String
            Get
                Return effField.ToString()
            End Get
            Set(ByVal value As String)
                Dim dp As Double
                ' Text that does not parse in the current culture is ignored, leaving both the
                ' point and the row unchanged.
                If Double.TryParse(value, dp) Then
                    EfficiencyPointField.Y = dp
                    effField = dp
                    ' X or Y may have changed, so the list is re-sorted, the rows are rebuilt and
                    ' the chart is redrawn; this node is discarded.
                    FormField.InitTree()
                End If
            End Set
        End Property
        Public Property PartLoad() As String
            Get
                Return loadField.ToString()
            End Get
            Set(ByVal value As String)
                Dim dp As Double
                If Double.TryParse(value, dp) Then
                    EfficiencyPointField.X = dp
                    loadField = dp
                    FormField.InitTree()
                End If
            End Set
        End Property
    End Class
    Private ModelField As New TreeModel

    Private ParentField As List(Of EfficiencyPoint)
    ''' <summary>
    ''' The first point's Y is also plotted at 0. For example, [(20,70),(100,90)] plots
    ''' (0,70),(20,70),(100,90). A single point (40,85) plots only (0,85),(100,85), a flat line. An
    ''' empty list plots nothing.
    ''' </summary>
    Public Sub InitGraph()
        'Clear any existing data points
        rptGraph.LocalReport.DataSources.Clear()

        Dim ProfilePointDataSet As New Microsoft.Reporting.WinForms.ReportDataSource("ProfilePoint")

        Dim Pnts As New Collection
        If ParentField.Count > 0 Then
            Pnts.Add(New ProfilePoint(0, ParentField.Item(0).Y))
        End If
        If ParentField.Count = 1 Then
            Pnts.Add(New ProfilePoint(100, ParentField.Item(0).Y))
        Else
            For Each pnt As EfficiencyPoint In ParentField
                Pnts.Add(New ProfilePoint(pnt.X, pnt.Y))
            Next
        End If

        ProfilePointDataSet.Value = Pnts
        Me.rptGraph.LocalReport.DataSources.Add(ProfilePointDataSet)

        'Redraw graph
        Me.rptGraph.RefreshReport()
    End Sub
    Private Sub SortPoints()
        Dim EffComp As New EfficiencyComparer()
        ParentField.Sort(EffComp)
    End Sub
    ''' <summary>
    ''' Orders by X ascending only. Equal X returns 0, and List.Sort is not stable, so duplicate
    ''' part loads end up adjacent in no fixed order.
    ''' </summary>
    Private Class EfficiencyComparer
        Inherits Comparer(Of EfficiencyPoint)
        Public Overrides Function Compare(ByVal x As EfficiencyPoint, ByVal y As EfficiencyPoint) As Integer
            Dim Result As Integer = 0
            If x.X > y.X Then
                Result = 1
            End If
            If x.X < y.X Then
                Result = -1
            End If
            Return Result
        End Function
    End Class
    ''' <summary>
    ''' The closing checks rely on this sort: duplicates must sit next to each other, and First and
    ''' Last must hold the lowest and highest part load.
    ''' </summary>
    Private Sub InitTree()
        ModelField.Nodes.Clear()
        Dim n As EfficiencyNode
        SortPoints()
        For Each ep As EfficiencyPoint In ParentField
            n = New EfficiencyNode(ep.Y, ep.X, ep, Me)
            ModelField.Nodes.Add(n)
        Next
        tvwEfficiency.Model = ModelField
        tvwEfficiency.Refresh()
        InitGraph()
    End Sub

    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' The constructor takes (X, Y), so this adds part load 0 at efficiency 100, which sorts to
        ' the front.
        ParentField.Add(New EfficiencyPoint(0, 100))
        InitTree()
    End Sub

    Private Sub BtnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        For Each tna As TreeNodeAdv In tvwEfficiency.SelectedNodes
            ' The row's Tag is the EfficiencyNode, whose own Tag is the point.
            Dim ep As EfficiencyPoint = tna.Tag.Tag
            ParentField.Remove(ep)
        Next
        InitTree()
    End Sub

    Private Sub BtnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ParentField.Clear()
        InitTree()
    End Sub

    ''' <summary>
    ''' One handler serves all three buttons and picks the tooltip text by the sender.
    ''' </summary>
    Private Sub Button5_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.MouseHover, btnClear.MouseHover, btnRemove.MouseHover
        Dim TheText As String = ""
        Select Case True
            Case sender Is btnAdd
                TheText = rm.GetString("LBL_AddAProfilePoint")
            Case sender Is btnClear
                TheText = rm.GetString("LBL_ClearProfilePoints")
            Case sender Is btnRemove
                TheText = rm.GetString("LBL_RemoveProfilePoint")
        End Select
        ttCHP.Show(TheText, sender)
    End Sub

    ''' <summary>
    ''' Setting e.Cancel keeps the form open. Efficiency must lie in (0,100] and part load in
    ''' [0,100]; only the first failing check's message is shown.
    ''' </summary>
    Private Sub frmCHPEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If ParentField.Count = 0 Then
            MsgBox(rm.GetString("STR_NoPointsOnEfficiencyProfile"))
            e.Cancel = True
        Else
            ' LOOP THE UP PERFORMING DATA VALIDATION
            For Each ep As EfficiencyPoint In ParentField
                If ep.Y <= 0 Then
                    MsgBox(rm.GetString("LBL_EfficiencyMustBeGreaterThan0"))
                    e.Cancel = True
                    Exit For
                End If
                If ep.Y > 100 Then
                    MsgBox(rm.GetString("LBL_EfficiencyMayBeNoGreaterThan100"))
                    e.Cancel = True
                    Exit For
                End If
                If ep.X < 0 Then
                    MsgBox(rm.GetString("LBL_PartLoadMustBeNoLessThan0"))
                    e.Cancel = True
                    Exit For
                End If
                If ep.X > 100 Then
                    MsgBox(rm.GetString("LBL_PartLoadMustBeNoGreaterThan100"))
                    e.Cancel = True
                    Exit For
                End If
            Next
            'NOW LOOP THROUGH AGAIN & MAKE SURE YOU DONT HAVE TWO POINTS AT THE SAME PART LOAD
            Dim PrevLoad As Double = -1
            ' Because the list is sorted, comparing each point with the previous one finds every
            ' duplicate. The start value of -1 never equals a part load that passed the range
            ' check.
            For Each ep As EfficiencyPoint In ParentField
                If ep.X = PrevLoad Then
                    MsgBox(rm.GetString("LBL_CannotHaveTwoPointsAtTheSamePartLoad"))
                    e.Cancel = True
                    Exit For
                Else
                    PrevLoad = ep.X
                End If
            Next
            'IF THERE IS NO POINT FOR 0% THEN ADD ONE
            If Not e.Cancel AndAlso ParentField.First.X > 0 Then
                Dim val As Double = ParentField.First.Y
                ParentField.Insert(0, New EfficiencyPoint(0, val))
            End If
            'IF THERE IS NO POINT FOR 100% THEN ADD ONE
            If Not e.Cancel AndAlso ParentField.Last.X < 100 Then
                Dim val As Double = ParentField.Last.Y
                ParentField.Add(New EfficiencyPoint(100, val))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Closing runs the FormClosing checks, so the form may stay open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
