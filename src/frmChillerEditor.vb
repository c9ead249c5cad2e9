' A dialog that edits, in place, a caller-supplied list of chiller efficiency points, each with a
' part load (X) and a COP (Y). It shows the points in a tree and plots them in a local report.
' Every change goes through InitTree, which sorts the list by part load, rebuilds one node per
' point and redraws the graph. Each node keeps its point and the form, so editing a cell writes
' straight to the point and triggers a rebuild. Closing checks the list and cancels the close
' while any point is invalid.
Imports Microsoft.Reporting.WinForms
Imports TSD.lpTypes

Public Class frmChillerEditor
    Private rm As Resources.ResourceManager = My.Resources.ResourceManager

    ''' <summary>
    ''' The list is stored by reference, not copied, so the caller sees every add, remove and edit
    ''' made here.
    ''' </summary>
    Public Sub New(ByVal col As List(Of COPPoint))

        ' This call is required by the Windows Form Designer.
        System.Threading.Thread.CurrentThread.CurrentUICulture = _
    System.Globalization.CultureInfo.GetCultureInfo(tpdxGlobals.OurLanguage)

        InitializeComponent()
        Me.tcPartLoad.Header = rm.GetString("LBL_PartLoad")
        Me.tcCOP.Header = rm.GetString("LBL_COP")
        Me.btnOK.Text = rm.GetString("LBL_OK")
        Me.Text = rm.GetString("LBL_ChillerEfficiencyEditor")


        ' Add any initialization after the InitializeComponent() call.
        ParentField = col
        InitTree()
    End Sub

    Private Sub InitTree()
        Dim nd As COPNode
        ModelField.Nodes.Clear()
        ' Sorting comes first so the tree and the graph follow part-load order, and so the
        ' duplicate check at close finds equal part loads next to each other.
        SortPoints()
        For Each cp As COPPoint In ParentField
            nd = New COPNode(cp.Y, cp.X, cp, Me)
            ModelField.Nodes.Add(nd)
        Next

        tvwEfficiency.Model = ModelField
        tvwEfficiency.Refresh()
        InitGraph()
    End Sub
    Private ParentField As List(Of COPPoint)
    Private ModelField As New EDSL.Controls.Tree.TreeModel
    Private Sub SortPoints()
        Dim cp As New COPComparer
        ParentField.Sort(cp)
    End Sub
    Public Sub InitGraph()
        ' Clearing first stops data sources from piling up across rebuilds; the name
        ' "ProfilePoint" must match the dataset the report binds to.
        rptGraph.LocalReport.DataSources.Clear()
        Dim ds As New ReportDataSource("ProfilePoint")
        Dim cln As New Collection
        ' The graph always starts at part load 0 with the first COP. For points (25,3) and (75,4)
        ' it plots (0,3), (25,3) and (75,4). A single point (50,3) becomes the flat line (0,3) to
        ' (100,3). An empty list plots nothing.
        If ParentField.Count > 0 Then
            cln.Add(New ProfilePoint(0, ParentField(0).Y))
        End If
        If ParentField.Count = 1 Then
            cln.Add(New ProfilePoint(100, ParentField(0).Y))
        Else
            For Each cp As COPPoint In ParentField
                cln.Add(New ProfilePoint(cp.X, cp.Y))
            Next
        End If
        ds.Value = cln
        rptGraph.LocalReport.DataSources.Add(ds)
        Me.rptGraph.RefreshReport()
    End Sub
    Private Class COPComparer
        Inherits Generic.Comparer(Of COPPoint)

        ''' <summary>
        ''' Only X is compared, so points with equal part load return 0 and their relative order
        ''' after Sort is not fixed.
        ''' </summary>
        Public Overloads Overrides Function Compare(ByVal x As COPPoint, ByVal y As COPPoint) As Integer
            Dim result As Integer = 0
            If x.X > y.X Then
                result = 1
            End If
            If x.X < y.X Then
                result = -1
            End If
            Return result
        End Function
    End Class
    Private Class COPNode
        Inherits EDSL.Controls.Tree.Node
        Public Sub New(ByVal copVal As Double, ByVal loadVal As Double, ByVal pnt As COPPoint, ByVal frm As frmChillerEditor)
            FormField = frm
            copField = copVal
            loadField = loadVal
            COPPointField = pnt
            Me.Tag = pnt
        End Sub
        Public Property COP() As String
            Get
                Return copField.ToString
            End Get
            Set(ByVal value As String)
                Dim dbl As Double
                ' Text that does not parse is ignored and the old value stays. A parsed value
                ' rebuilds the whole tree, so this node is replaced by a new one.
                If Double.TryParse(value, dbl) Then
                    Me.COPPointField.Y = dbl
                    copField = dbl
                    Me.FormField.InitTree()

                End If
            End Set
        End Property
        Private COPPointField As COPPoint
        Private copField As Double
        Public Property PartLoad() As String
            Get
                Return loadField.ToString
            End Get
            Set(ByVal value As String)
                Dim dbl As Double
                If Double.TryParse(value, dbl) Then
                    Me.COPPointField.X = dbl
                    loadField = dbl
                    Me.FormField.InitTree()

                End If
            End Set
        End Property
        Private loadField As Double
        Private FormField As frmChillerEditor
    End Class

    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' New points start at part load 100 with COP 4.5. If one already sits at 100, closing will
        ' report a duplicate until one of them is edited.
        ParentField.Add(New COPPoint(100, 4.5))
        InitTree()
    End Sub

    Private Sub BtnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim pnt As COPPoint
        Dim nde As EDSL.Controls.Tree.TreeNodeAdv
        For Each nde In tvwEfficiency.SelectedNodes
            ' The tree node's Tag is the COPNode, whose own Tag is the COPPoint set in its
            ' constructor.
            pnt = nde.Tag.Tag
            Me.ParentField.Remove(pnt)
        Next
        Me.InitTree()
    End Sub

    Private Sub BtnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ParentField.Clear()
        InitTree()
    End Sub

    ''' <summary>
    ''' The tooltip text is chosen by which button raised the event.
    ''' </summary>
    Private Sub Button5_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.MouseHover, btnAdd.MouseHover, btnRemove.MouseHover
        Dim ttMsg As String = ""
        Select Case True
            Case sender Is Me.btnAdd
                ttMsg = rm.GetString("LBL_AddAProfilePoint")
            Case sender Is Me.btnClear
                ttMsg = rm.GetString("LBL_ClearProfilePoints")
            Case sender Is Me.btnRemove
                ttMsg = rm.GetString("LBL_RemoveProfilePoint")
        End Select
        Me.ttChiller.Show(ttMsg, sender)
    End Sub

    Private Sub frmChillerEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Each failed check shows a message and sets e.Cancel, so the dialog stays open. Exit For
        ' leaves the range loop, but the duplicate check below still runs.
        If ParentField.Count = 0 Then
            MsgBox(rm.GetString("STR_NoPointsOnEfficiencyProfile"), , _
             rm.GetString("LBL_Error"))
            e.Cancel = True
            Return
        End If
        For Each pnt As COPPoint In ParentField
            If pnt.Y <= 0 Then
                MsgBox(rm.GetString("LBL_COPMustBeGreaterThan0"), , _
             rm.GetString("LBL_Error"))
                e.Cancel = True
                Exit For
            End If
            If pnt.X < 0 Then
                MsgBox(rm.GetString("LBL_PartLoadMustBeNoLessThan0"), , _
             rm.GetString("LBL_Error"))
                e.Cancel = True
                Exit For
            End If
            If pnt.X > 100 Then
                MsgBox(rm.GetString("LBL_PartLoadMustBeNoGreaterThan100"), , _
             rm.GetString("LBL_Error"))
                e.Cancel = True
                Exit For
            End If
        Next

        ' Because the list is sorted, equal part loads are adjacent. The start value -1 cannot
        ' match a point that passed the 0 to 100 range check.
        Dim x As Double = -1
        For Each pnt In Me.ParentField
            If pnt.X = x Then
                MsgBox(rm.GetString("LBL_CannotHaveTwoPointsAtTheSamePartLoad"), , _
             rm.GetString("LBL_Error"))
                e.Cancel = True
                Return
            End If
            x = pnt.X
        Next
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Closing raises FormClosing, so the dialog stays open if the points fail validation.
        Me.Close()
    End Sub
End Class
