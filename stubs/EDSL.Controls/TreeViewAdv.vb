' Stand-in for the maker's control library (EDSL.Controls): TreeViewAdv, an owner-drawn tree with columns that shows a TreeModel, and its view nodes, columns and event types.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports EDSL.Controls.Tree.NodeControls

Namespace EDSL.Controls.Tree

    ''' <summary>
    ''' Mirrors a TreeModel as rows: each model Node gets a TreeNodeAdv, recorded in a map, and a
    ''' NodesChanged event rebuilds only that parent's child list, keeping the rows of nodes still
    ''' present along with their expansion and selection. RowsChanged and ColumnsChanged only set
    ''' dirty flags and invalidate. The visible row list is rebuilt on the next read of Rows, and
    ''' the scroll bars in EnsureLayout, which painting and several input handlers call. Painting,
    ''' hit testing and editing all lay out cells through LayoutRow. Mouse and key handlers keep the
    ''' selection, focus row and range anchor, start in-place editors, raise ItemDrag and track
    ''' DropPosition.
    ''' </summary>
    Public Enum TreeSelectionMode
        [Single]
        Multi
        MultiSameParent
    End Enum

    Public Enum NodePosition
        Inside
        Before
        After
    End Enum

    ''' <summary>
    ''' Where a drag is over: the row's node (Nothing over empty space) and whether the pointer is
    ''' on the row's upper quarter, middle or lower quarter.
    ''' </summary>
    Public Structure DropPosition
        Private nodeField As TreeNodeAdv
        Private positionField As NodePosition

        Public Property Node() As TreeNodeAdv
            Get
                Return nodeField
            End Get
            Set(ByVal value As TreeNodeAdv)
                nodeField = value
            End Set
        End Property

        Public Property Position() As NodePosition
            Get
                Return positionField
            End Get
            Set(ByVal value As NodePosition)
                positionField = value
            End Set
        End Property
    End Structure

    Public Class TreeNodeAdvMouseEventArgs
        Inherits MouseEventArgs

        Private nodeField As TreeNodeAdv

        Public Sub New(ByVal e As MouseEventArgs, ByVal node As TreeNodeAdv)
            MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
            nodeField = node
        End Sub

        Public ReadOnly Property Node() As TreeNodeAdv
            Get
                Return nodeField
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A row of a TreeViewAdv. Its Tag is the model's Node it shows.
    ''' </summary>
    Public Class TreeNodeAdv

        Private treeField As TreeViewAdv
        Private tagField As Object
        Private parentField As TreeNodeAdv
        Private expandedField As Boolean
        Private childList As New List(Of TreeNodeAdv)
        Private childView As ReadOnlyCollection(Of TreeNodeAdv)

        Friend Sub New(ByVal tree As TreeViewAdv, ByVal tag As Object, ByVal parent As TreeNodeAdv)
            treeField = tree
            tagField = tag
            parentField = parent
        End Sub

        Public ReadOnly Property Tag() As Object
            Get
                Return tagField
            End Get
        End Property

        Public ReadOnly Property Tree() As TreeViewAdv
            Get
                Return treeField
            End Get
        End Property

        ''' <summary>
        ''' The row above in the tree; for a top-level row, the tree's Root.
        ''' </summary>
        Public ReadOnly Property Parent() As TreeNodeAdv
            Get
                Return parentField
            End Get
        End Property

        Public ReadOnly Property Children() As ReadOnlyCollection(Of TreeNodeAdv)
            Get
                If childView Is Nothing Then childView = New ReadOnlyCollection(Of TreeNodeAdv)(childList)
                Return childView
            End Get
        End Property

        Public Property IsExpanded() As Boolean
            Get
                Return expandedField
            End Get
            Set(ByVal value As Boolean)
                If expandedField = value Then Return
                expandedField = value
                treeField.RowsChanged()
            End Set
        End Property

        Friend Sub SetExpandedState(ByVal value As Boolean)
            expandedField = value
        End Sub

        ''' <summary>
        ''' 0 for a top-level row.
        ''' </summary>
        Public ReadOnly Property Level() As Integer
            Get
                Dim n As Integer = -1
                Dim p As TreeNodeAdv = parentField
                While p IsNot Nothing
                    n += 1
                    p = p.parentField
                End While
                Return n
            End Get
        End Property

        ''' <summary>
        ''' Replaced, never changed in place, so a loop over Children is not upset by edits.
        ''' </summary>
        Friend Property ChildNodes() As List(Of TreeNodeAdv)
            Get
                Return childList
            End Get
            Set(ByVal value As List(Of TreeNodeAdv))
                childList = value
                childView = Nothing
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A column of a TreeViewAdv with UseColumns: its header and width. Node controls name their
    ''' column in ParentColumn.
    ''' </summary>
    Public Class TreeColumn
        Inherits Component

        Private headerField As String = ""
        Private widthField As Integer = 50
        Private minWidthField As Integer
        Private maxWidthField As Integer
        Private sortableField As Boolean
        Private sortOrderField As SortOrder = SortOrder.None
        Private tooltipField As String
        Friend Owner As TreeViewAdv

        Public Property Header() As String
            Get
                Return headerField
            End Get
            Set(ByVal value As String)
                headerField = value
                If Owner IsNot Nothing Then Owner.Invalidate()
            End Set
        End Property

        Public Property Width() As Integer
            Get
                Return widthField
            End Get
            Set(ByVal value As Integer)
                If value < minWidthField Then value = minWidthField
                If maxWidthField > 0 AndAlso value > maxWidthField Then value = maxWidthField
                widthField = value
                If Owner IsNot Nothing Then Owner.ColumnsChanged()
            End Set
        End Property

        Public Property MinColumnWidth() As Integer
            Get
                Return minWidthField
            End Get
            Set(ByVal value As Integer)
                minWidthField = value
                If widthField < value Then Width = value
            End Set
        End Property

        ''' <summary>
        ''' 0 for no limit.
        ''' </summary>
        Public Property MaxColumnWidth() As Integer
            Get
                Return maxWidthField
            End Get
            Set(ByVal value As Integer)
                maxWidthField = value
                If value > 0 AndAlso widthField > value Then Width = value
            End Set
        End Property

        Public Property Sortable() As Boolean
            Get
                Return sortableField
            End Get
            Set(ByVal value As Boolean)
                sortableField = value
            End Set
        End Property

        ''' <summary>
        ''' Shown as an arrow in the header; the rows keep the model's order.
        ''' </summary>
        Public Property SortOrder() As SortOrder
            Get
                Return sortOrderField
            End Get
            Set(ByVal value As SortOrder)
                sortOrderField = value
                If Owner IsNot Nothing Then Owner.Invalidate()
            End Set
        End Property

        Public Property TooltipText() As String
            Get
                Return tooltipField
            End Get
            Set(ByVal value As String)
                tooltipField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' What a node control needs to draw one cell.
    ''' </summary>
    Friend Class DrawContext
        Public Graphics As Graphics
        Public Bounds As Rectangle
        Public Font As Font
        Public TextColor As Color
    End Class

    ''' <summary>
    ''' An owner-drawn tree: one row per visible node of its Model, one column per TreeColumn
    ''' (with UseColumns), each NodeControl drawn in its ParentColumn. It selects one or many rows,
    ''' expands and collapses, edits text and list cells in place, toggles check boxes, and takes
    ''' part in drag and drop (ItemDrag to start, DropPosition while a drag is over it).
    ''' </summary>
    Public Class TreeViewAdv
        Inherits Control

        Private Const Indent As Integer = 19
        Private Const PlusMinusWidth As Integer = 16

        Public Event ItemDrag As ItemDragEventHandler
        Public Event SelectionChanged As EventHandler
        Public Event NodeMouseClick As EventHandler(Of TreeNodeAdvMouseEventArgs)

        Private WithEvents modelField As TreeModel
        Private rootField As TreeNodeAdv
        Private map As New Dictionary(Of Node, TreeNodeAdv)
        Private selection As New List(Of TreeNodeAdv)
        Private currentField As TreeNodeAdv
        Private anchorField As TreeNodeAdv
        Private rowList As New List(Of TreeNodeAdv)
        Private rowsDirty As Boolean = True
        Private scrollDirty As Boolean = True
        Private columnsField As TreeColumnCollection
        Private nodeControlsField As NodeControlCollection
        Private dropPositionField As DropPosition
        Private dragActive As Boolean

        Private useColumnsField As Boolean
        Private showLinesField As Boolean = True
        Private showPlusMinusField As Boolean = True
        Private fullRowSelectField As Boolean
        Private lineColorField As Color = SystemColors.ControlDark
        Private dragDropMarkColorField As Color = Color.Black
        Private selectionModeField As TreeSelectionMode = TreeSelectionMode.Single
        Private toolTipProviderField As Object
        Private asyncExpandingField As Boolean

        Private WithEvents vScroll As VScrollBar
        Private WithEvents hScroll As HScrollBar
        Private WithEvents editTimer As Timer
        Private measureBitmap As New Bitmap(1, 1)

        ' Mouse state between down, move and up.
        Private downNode As TreeNodeAdv
        Private downPoint As Point
        Private dragPending As Boolean
        Private deferredSelect As Boolean
        Private editCandidate As EditableControl
        Private editCandidateNode As TreeNodeAdv
        Private resizeColumn As TreeColumn
        Private resizeStartX As Integer
        Private resizeStartWidth As Integer

        ' In-place edit.
        Private editorField As Control
        Private editControl As EditableControl
        Private editNode As TreeNodeAdv
        Private endingEdit As Boolean

        ' Incremental search.
        Private searchText As String = ""
        Private searchTime As DateTime

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or _
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = SystemColors.Window
            rootField = New TreeNodeAdv(Me, Nothing, Nothing)
            rootField.IsExpanded = True
            columnsField = New TreeColumnCollection(Me)
            nodeControlsField = New NodeControlCollection(Me)
            vScroll = New VScrollBar
            vScroll.Visible = False
            hScroll = New HScrollBar
            hScroll.Visible = False
            Controls.Add(vScroll)
            Controls.Add(hScroll)
            editTimer = New Timer
            editTimer.Interval = SystemInformation.DoubleClickTime + 50
        End Sub

#Region "Collections"

        Public Class TreeColumnCollection
            Inherits Collection(Of TreeColumn)

            Private ownerField As TreeViewAdv

            Friend Sub New(ByVal owner As TreeViewAdv)
                ownerField = owner
            End Sub

            Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As TreeColumn)
                item.Owner = ownerField
                MyBase.InsertItem(index, item)
                ownerField.ColumnsChanged()
            End Sub

            Protected Overrides Sub RemoveItem(ByVal index As Integer)
                Me(index).Owner = Nothing
                MyBase.RemoveItem(index)
                ownerField.ColumnsChanged()
            End Sub

            Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As TreeColumn)
                Me(index).Owner = Nothing
                item.Owner = ownerField
                MyBase.SetItem(index, item)
                ownerField.ColumnsChanged()
            End Sub

            Protected Overrides Sub ClearItems()
                For Each c As TreeColumn In Me
                    c.Owner = Nothing
                Next
                MyBase.ClearItems()
                ownerField.ColumnsChanged()
            End Sub
        End Class

        Public Class NodeControlCollection
            Inherits Collection(Of NodeControl)

            Private ownerField As TreeViewAdv

            Friend Sub New(ByVal owner As TreeViewAdv)
                ownerField = owner
            End Sub

            Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As NodeControl)
                item.Owner = ownerField
                MyBase.InsertItem(index, item)
                ownerField.Invalidate()
            End Sub

            Protected Overrides Sub RemoveItem(ByVal index As Integer)
                Me(index).Owner = Nothing
                MyBase.RemoveItem(index)
                ownerField.Invalidate()
            End Sub
        End Class

#End Region

#Region "Properties"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Columns() As TreeColumnCollection
            Get
                Return columnsField
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property NodeControls() As NodeControlCollection
            Get
                Return nodeControlsField
            End Get
        End Property

        ''' <summary>
        ''' The model shown. Setting another model shows its nodes collapsed and clears the
        ''' selection; setting the same model again changes nothing.
        ''' </summary>
        Public Property Model() As TreeModel
            Get
                Return modelField
            End Get
            Set(ByVal value As TreeModel)
                If value Is modelField Then Return
                CancelEdit()
                modelField = value
                map.Clear()
                Dim hadSelection As Boolean = selection.Count > 0
                selection.Clear()
                currentField = Nothing
                anchorField = Nothing
                rootField = New TreeNodeAdv(Me, If(value Is Nothing, Nothing, value.Root), Nothing)
                rootField.IsExpanded = True
                If value IsNot Nothing Then
                    Dim list As New List(Of TreeNodeAdv)
                    For Each n As Node In value.Root.Nodes
                        list.Add(CreateViewNode(n, rootField))
                    Next
                    rootField.ChildNodes = list
                End If
                If vScroll IsNot Nothing Then vScroll.Value = 0
                RowsChanged()
                If hadSelection Then OnSelectionChanged()
            End Set
        End Property

        ''' <summary>
        ''' The hidden row above the top-level rows.
        ''' </summary>
        Public ReadOnly Property Root() As TreeNodeAdv
            Get
                Return rootField
            End Get
        End Property

        ''' <summary>
        ''' The rows selected, in the order they were selected.
        ''' </summary>
        Public ReadOnly Property SelectedNodes() As ReadOnlyCollection(Of TreeNodeAdv)
            Get
                Return New ReadOnlyCollection(Of TreeNodeAdv)(New List(Of TreeNodeAdv)(selection))
            End Get
        End Property

        ''' <summary>
        ''' The row with the focus when it is selected, else the first selected row, else Nothing.
        ''' Setting it selects that row alone (Nothing clears the selection).
        ''' </summary>
        Public Property SelectedNode() As TreeNodeAdv
            Get
                If selection.Count = 0 Then Return Nothing
                If currentField IsNot Nothing AndAlso selection.Contains(currentField) Then Return currentField
                Return selection(0)
            End Get
            Set(ByVal value As TreeNodeAdv)
                If value IsNot Nothing AndAlso value.Tree IsNot Me Then Throw New ArgumentException("The node is not in this tree.")
                If value Is Nothing Then
                    If selection.Count = 0 Then Return
                    selection.Clear()
                Else
                    If selection.Count = 1 AndAlso selection(0) Is value Then Return
                    selection.Clear()
                    selection.Add(value)
                    currentField = value
                    anchorField = value
                    EnsureVisible(value)
                End If
                Invalidate()
                OnSelectionChanged()
            End Set
        End Property

        Public Property SelectionMode() As TreeSelectionMode
            Get
                Return selectionModeField
            End Get
            Set(ByVal value As TreeSelectionMode)
                selectionModeField = value
            End Set
        End Property

        ''' <summary>
        ''' Where the drag now over the tree would drop.
        ''' </summary>
        Public ReadOnly Property DropPosition() As DropPosition
            Get
                Return dropPositionField
            End Get
        End Property

        ''' <summary>
        ''' The number of rows shown (expanded rows' children included).
        ''' </summary>
        Public ReadOnly Property ItemCount() As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Public Property UseColumns() As Boolean
            Get
                Return useColumnsField
            End Get
            Set(ByVal value As Boolean)
                useColumnsField = value
                ColumnsChanged()
            End Set
        End Property

        Public Property ShowLines() As Boolean
            Get
                Return showLinesField
            End Get
            Set(ByVal value As Boolean)
                showLinesField = value
                Invalidate()
            End Set
        End Property

        Public Property ShowPlusMinus() As Boolean
            Get
                Return showPlusMinusField
            End Get
            Set(ByVal value As Boolean)
                showPlusMinusField = value
                Invalidate()
            End Set
        End Property

        Public Property FullRowSelect() As Boolean
            Get
                Return fullRowSelectField
            End Get
            Set(ByVal value As Boolean)
                fullRowSelectField = value
                Invalidate()
            End Set
        End Property

        Public Property LineColor() As Color
            Get
                Return lineColorField
            End Get
            Set(ByVal value As Color)
                lineColorField = value
                Invalidate()
            End Set
        End Property

        Public Property DragDropMarkColor() As Color
            Get
                Return dragDropMarkColorField
            End Get
            Set(ByVal value As Color)
                dragDropMarkColorField = value
            End Set
        End Property

        ''' <summary>
        ''' Kept for the designer; rows show no tool tips.
        ''' </summary>
        Public Property DefaultToolTipProvider() As Object
            Get
                Return toolTipProviderField
            End Get
            Set(ByVal value As Object)
                toolTipProviderField = value
            End Set
        End Property

        ''' <summary>
        ''' Kept for the designer; children are always there at once.
        ''' </summary>
        Public Property AsyncExpanding() As Boolean
            Get
                Return asyncExpandingField
            End Get
            Set(ByVal value As Boolean)
                asyncExpandingField = value
            End Set
        End Property

#End Region

#Region "Model to rows"

        Private Function CreateViewNode(ByVal n As Node, ByVal parent As TreeNodeAdv) As TreeNodeAdv
            Dim adv As New TreeNodeAdv(Me, n, parent)
            map(n) = adv
            Dim list As New List(Of TreeNodeAdv)
            For Each child As Node In n.Nodes
                list.Add(CreateViewNode(child, adv))
            Next
            adv.ChildNodes = list
            Return adv
        End Function

        ''' <summary>
        ''' Forgets a row and the rows under it; True when any of them was selected.
        ''' </summary>
        Private Function DropViewNode(ByVal adv As TreeNodeAdv) As Boolean
            Dim wasSelected As Boolean = selection.Remove(adv)
            If adv Is currentField Then currentField = Nothing
            If adv Is anchorField Then anchorField = Nothing
            If adv Is editNode Then CancelEdit()
            If adv Is downNode Then downNode = Nothing
            map.Remove(CType(adv.Tag, Node))
            For Each child As TreeNodeAdv In adv.ChildNodes
                If DropViewNode(child) Then wasSelected = True
            Next
            Return wasSelected
        End Function

        ''' <summary>
        ''' A node's children changed in the model: rows of nodes still there are kept (with their
        ''' expansion and selection), new nodes get rows, rows of removed nodes go.
        ''' </summary>
        Private Sub modelField_NodesChanged(ByVal parent As Node) Handles modelField.NodesChanged
            Dim parentAdv As TreeNodeAdv = Nothing
            If parent Is modelField.Root Then
                parentAdv = rootField
            ElseIf Not map.TryGetValue(parent, parentAdv) Then
                Return
            End If
            Dim old As New Dictionary(Of Node, TreeNodeAdv)
            For Each adv As TreeNodeAdv In parentAdv.ChildNodes
                old(CType(adv.Tag, Node)) = adv
            Next
            Dim list As New List(Of TreeNodeAdv)
            For Each n As Node In parent.Nodes
                Dim adv As TreeNodeAdv = Nothing
                If old.TryGetValue(n, adv) Then
                    old.Remove(n)
                    list.Add(adv)
                Else
                    list.Add(CreateViewNode(n, parentAdv))
                End If
            Next
            Dim selectionLost As Boolean = False
            For Each adv As TreeNodeAdv In old.Values
                If DropViewNode(adv) Then selectionLost = True
            Next
            parentAdv.ChildNodes = list
            RowsChanged()
            If selectionLost Then OnSelectionChanged()
        End Sub

        Private Sub modelField_NodeChanged(ByVal node As Node) Handles modelField.NodeChanged
            Invalidate()
        End Sub

        Friend Sub RowsChanged()
            rowsDirty = True
            scrollDirty = True
            Invalidate()
        End Sub

        Friend Sub ColumnsChanged()
            scrollDirty = True
            Invalidate()
        End Sub

        ''' <summary>
        ''' Brings the scroll bars up to date with the rows and columns before they are used.
        ''' </summary>
        Private Sub EnsureLayout()
            If scrollDirty AndAlso IsHandleCreated Then
                scrollDirty = False
                UpdateScrollBars()
            End If
        End Sub

        ''' <summary>
        ''' The visible rows in display order.
        ''' </summary>
        Private ReadOnly Property Rows() As List(Of TreeNodeAdv)
            Get
                If rowsDirty Then
                    rowList = New List(Of TreeNodeAdv)
                    AddRows(rootField)
                    rowsDirty = False
                End If
                Return rowList
            End Get
        End Property

        Private Sub AddRows(ByVal parent As TreeNodeAdv)
            For Each child As TreeNodeAdv In parent.ChildNodes
                rowList.Add(child)
                If child.IsExpanded Then AddRows(child)
            Next
        End Sub

        Public Sub ExpandAll()
            SetExpanded(rootField, True)
            RowsChanged()
        End Sub

        Public Sub CollapseAll()
            SetExpanded(rootField, False)
            RowsChanged()
        End Sub

        Private Sub SetExpanded(ByVal node As TreeNodeAdv, ByVal value As Boolean)
            For Each child As TreeNodeAdv In node.ChildNodes
                child.SetExpandedState(value)
                SetExpanded(child, value)
            Next
        End Sub

        Protected Overridable Sub OnSelectionChanged()
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

#End Region

#Region "Geometry"

        Private ReadOnly Property HeaderHeight() As Integer
            Get
                Return If(useColumnsField, Math.Max(20, Font.Height + 6), 0)
            End Get
        End Property

        Private ReadOnly Property RowHeight() As Integer
            Get
                Return Math.Max(18, Font.Height + 4)
            End Get
        End Property

        ''' <summary>
        ''' The area rows are drawn in: inside the border, under the header, beside the scroll bars.
        ''' </summary>
        Private ReadOnly Property RowArea() As Rectangle
            Get
                Dim w As Integer = ClientSize.Width - 2 - If(vScroll.Visible, vScroll.Width, 0)
                Dim h As Integer = ClientSize.Height - 2 - HeaderHeight - If(hScroll.Visible, hScroll.Height, 0)
                Return New Rectangle(1, 1 + HeaderHeight, Math.Max(0, w), Math.Max(0, h))
            End Get
        End Property

        Private ReadOnly Property FirstRow() As Integer
            Get
                Return If(vScroll.Visible, vScroll.Value, 0)
            End Get
        End Property

        Private ReadOnly Property ScrollX() As Integer
            Get
                Return If(hScroll.Visible, hScroll.Value, 0)
            End Get
        End Property

        Private Function ColumnsWidth() As Integer
            Dim w As Integer = 0
            For Each c As TreeColumn In columnsField
                w += c.Width
            Next
            Return w
        End Function

        Private Sub UpdateScrollBars()
            Dim rowCount As Integer = Rows.Count
            Dim sb As Integer = SystemInformation.VerticalScrollBarWidth
            Dim sbh As Integer = SystemInformation.HorizontalScrollBarHeight
            Dim availH As Integer = ClientSize.Height - 2 - HeaderHeight
            Dim availW As Integer = ClientSize.Width - 2
            Dim contentW As Integer = If(useColumnsField, ColumnsWidth(), 0)
            Dim needV As Boolean = rowCount * RowHeight > availH
            Dim needH As Boolean = contentW > availW - If(needV, sb, 0)
            If needH AndAlso Not needV Then needV = rowCount * RowHeight > availH - sbh
            Dim viewH As Integer = availH - If(needH, sbh, 0)
            Dim viewW As Integer = availW - If(needV, sb, 0)

            If needV Then
                Dim visibleRows As Integer = Math.Max(1, viewH \ RowHeight)
                vScroll.Bounds = New Rectangle(ClientSize.Width - 1 - sb, 1, sb, Math.Max(0, ClientSize.Height - 2 - If(needH, sbh, 0)))
                vScroll.Minimum = 0
                vScroll.Maximum = rowCount - 1
                vScroll.LargeChange = visibleRows
                vScroll.SmallChange = 1
                If vScroll.Value > Math.Max(0, rowCount - visibleRows) Then vScroll.Value = Math.Max(0, rowCount - visibleRows)
            Else
                vScroll.Value = 0
            End If
            vScroll.Visible = needV

            If needH Then
                hScroll.Bounds = New Rectangle(1, ClientSize.Height - 1 - sbh, Math.Max(0, ClientSize.Width - 2 - If(needV, sb, 0)), sbh)
                hScroll.Minimum = 0
                hScroll.Maximum = contentW - 1
                hScroll.LargeChange = Math.Max(1, viewW)
                hScroll.SmallChange = 20
                If hScroll.Value > Math.Max(0, contentW - viewW) Then hScroll.Value = Math.Max(0, contentW - viewW)
            Else
                hScroll.Value = 0
            End If
            hScroll.Visible = needH
        End Sub

        ''' <summary>
        ''' The column spans left to right, in client coordinates: with UseColumns one per column,
        ''' otherwise one over the whole width holding every node control.
        ''' </summary>
        Private Function Spans() As List(Of KeyValuePair(Of TreeColumn, Rectangle))
            Dim list As New List(Of KeyValuePair(Of TreeColumn, Rectangle))
            Dim area As Rectangle = RowArea
            If useColumnsField Then
                Dim x As Integer = area.X - ScrollX
                For Each c As TreeColumn In columnsField
                    list.Add(New KeyValuePair(Of TreeColumn, Rectangle)(c, New Rectangle(x, 0, c.Width, 0)))
                    x += c.Width
                Next
            Else
                list.Add(New KeyValuePair(Of TreeColumn, Rectangle)(Nothing, New Rectangle(area.X, 0, area.Width, 0)))
            End If
            Return list
        End Function

        Private Class Cell
            Public Control As NodeControl
            Public Bounds As Rectangle
        End Class

        Private Function NewContext(ByVal g As Graphics) As DrawContext
            Dim c As New DrawContext
            c.Graphics = g
            c.Font = Font
            c.TextColor = ForeColor
            Return c
        End Function

        ''' <summary>
        ''' Lays out one row at the given top: each node control's cell, and the plus/minus box.
        ''' </summary>
        Private Function LayoutRow(ByVal node As TreeNodeAdv, ByVal top As Integer, ByVal context As DrawContext, ByRef plusMinus As Rectangle) As List(Of Cell)
            Dim cells As New List(Of Cell)
            Dim h As Integer = RowHeight
            plusMinus = Rectangle.Empty
            Dim first As Boolean = True
            For Each span As KeyValuePair(Of TreeColumn, Rectangle) In Spans()
                Dim x As Integer = span.Value.X
                Dim right As Integer = span.Value.Right
                If first Then
                    x += node.Level * Indent
                    If showPlusMinusField Then
                        plusMinus = New Rectangle(x, top, PlusMinusWidth, h)
                        x += PlusMinusWidth
                    End If
                    x += 2
                    first = False
                End If
                Dim controls As New List(Of NodeControl)
                For Each nc As NodeControl In nodeControlsField
                    If Not useColumnsField OrElse nc.ParentColumn Is span.Key Then controls.Add(nc)
                Next
                For i As Integer = 0 To controls.Count - 1
                    Dim nc As NodeControl = controls(i)
                    x += nc.LeftMargin
                    Dim w As Integer
                    If i = controls.Count - 1 AndAlso TypeOf nc Is BaseTextControl Then
                        w = Math.Max(0, right - x)
                    Else
                        w = nc.MeasureWidth(node, context)
                    End If
                    Dim cell As New Cell
                    cell.Control = nc
                    cell.Bounds = New Rectangle(x, top, w, h)
                    cells.Add(cell)
                    x += w
                Next
            Next
            Return cells
        End Function

        Private Function RowTop(ByVal index As Integer) As Integer
            Return RowArea.Y + (index - FirstRow) * RowHeight
        End Function

        Private Function RowAt(ByVal y As Integer) As Integer
            Dim area As Rectangle = RowArea
            If y < area.Y OrElse y >= area.Bottom Then Return -1
            Dim index As Integer = FirstRow + (y - area.Y) \ RowHeight
            If index >= Rows.Count Then Return -1
            Return index
        End Function

        Private Sub EnsureVisible(ByVal node As TreeNodeAdv)
            Dim p As TreeNodeAdv = node.Parent
            While p IsNot Nothing AndAlso p IsNot rootField
                If Not p.IsExpanded Then p.IsExpanded = True
                p = p.Parent
            End While
            If Not IsHandleCreated Then Return
            EnsureLayout()
            If Not vScroll.Visible Then Return
            Dim index As Integer = Rows.IndexOf(node)
            If index < 0 Then Return
            Dim visibleRows As Integer = Math.Max(1, RowArea.Height \ RowHeight)
            If index < vScroll.Value Then
                vScroll.Value = index
            ElseIf index >= vScroll.Value + visibleRows Then
                vScroll.Value = Math.Min(vScroll.Maximum, index - visibleRows + 1)
            End If
        End Sub

#End Region

#Region "Painting"

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            scrollDirty = True
            Invalidate()
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            RowsChanged()
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            Invalidate()
        End Sub

        Private Sub vScroll_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles vScroll.ValueChanged
            Invalidate()
        End Sub

        Private Sub hScroll_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles hScroll.ValueChanged
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            EnsureLayout()
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            Dim area As Rectangle = RowArea
            Dim context As DrawContext = NewContext(g)
            Dim focusedTree As Boolean = ContainsFocus

            If useColumnsField Then DrawHeader(g)

            g.SetClip(area)
            Dim rows As List(Of TreeNodeAdv) = Me.Rows
            Dim last As Integer = Math.Min(rows.Count - 1, FirstRow + area.Height \ RowHeight + 1)
            Dim spanRight As Integer = area.Right
            If useColumnsField Then spanRight = area.X - ScrollX + ColumnsWidth()
            For i As Integer = FirstRow To last
                Dim node As TreeNodeAdv = rows(i)
                Dim top As Integer = RowTop(i)
                Dim plusMinus As Rectangle
                Dim cells As List(Of Cell) = LayoutRow(node, top, context, plusMinus)
                Dim selected As Boolean = selection.Contains(node)
                If selected Then
                    Dim left As Integer = area.X - ScrollX
                    If Not fullRowSelectField AndAlso cells.Count > 0 Then left = cells(0).Bounds.X
                    Dim right As Integer = If(fullRowSelectField, Math.Max(spanRight, area.Right), spanRight)
                    If Not useColumnsField AndAlso Not fullRowSelectField AndAlso cells.Count > 0 Then
                        right = cells(cells.Count - 1).Bounds.X + cells(cells.Count - 1).Control.MeasureWidth(node, context)
                    End If
                    Dim back As Color = If(focusedTree, SystemColors.Highlight, SystemColors.Control)
                    Using b As New SolidBrush(back)
                        g.FillRectangle(b, Rectangle.FromLTRB(left, top, right, top + RowHeight))
                    End Using
                End If
                If showLinesField Then DrawLines(g, node, top)
                If showPlusMinusField AndAlso node.ChildNodes.Count > 0 Then DrawPlusMinus(g, plusMinus, node.IsExpanded)
                context.TextColor = If(selected AndAlso focusedTree, SystemColors.HighlightText, ForeColor)
                For Each cell As Cell In cells
                    If cell.Bounds.Width <= 0 Then Continue For
                    Dim clip As Rectangle = Rectangle.Intersect(cell.Bounds, area)
                    If useColumnsField Then clip = Rectangle.Intersect(clip, ColumnBounds(cell.Control.ParentColumn, top))
                    If clip.Width <= 0 Then Continue For
                    g.SetClip(clip)
                    context.Bounds = cell.Bounds
                    cell.Control.Draw(node, context)
                    g.SetClip(area)
                Next
                If node Is currentField AndAlso focusedTree AndAlso selectionModeField <> TreeSelectionMode.Single Then
                    ControlPaint.DrawFocusRectangle(g, Rectangle.FromLTRB(area.X, top, Math.Max(spanRight, area.X + 1), top + RowHeight))
                End If
            Next

            If dragActive Then DrawDropMark(g)
            g.ResetClip()
            ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End Sub

        Private Function ColumnBounds(ByVal column As TreeColumn, ByVal top As Integer) As Rectangle
            For Each span As KeyValuePair(Of TreeColumn, Rectangle) In Spans()
                If span.Key Is column Then Return New Rectangle(span.Value.X, top, span.Value.Width, RowHeight)
            Next
            Return Rectangle.Empty
        End Function

        Private Sub DrawHeader(ByVal g As Graphics)
            Dim h As Integer = HeaderHeight
            Dim headerArea As New Rectangle(1, 1, ClientSize.Width - 2, h)
            g.FillRectangle(SystemBrushes.Control, headerArea)
            g.SetClip(headerArea)
            Using sf As New StringFormat(StringFormatFlags.NoWrap)
                sf.Trimming = StringTrimming.EllipsisCharacter
                sf.LineAlignment = StringAlignment.Center
                For Each span As KeyValuePair(Of TreeColumn, Rectangle) In Spans()
                    Dim r As New Rectangle(span.Value.X, 1, span.Value.Width, h)
                    g.DrawLine(SystemPens.ControlDark, r.Right - 1, r.Top + 2, r.Right - 1, r.Bottom - 3)
                    Dim textRect As New RectangleF(r.X + 4, r.Y, Math.Max(0, r.Width - 8), r.Height)
                    If span.Key.SortOrder <> SortOrder.None Then
                        textRect.Width = Math.Max(0, textRect.Width - 10)
                        Dim ax As Integer = r.Right - 12
                        Dim ay As Integer = r.Y + h \ 2
                        Dim pts() As Point
                        If span.Key.SortOrder = SortOrder.Ascending Then
                            pts = New Point() {New Point(ax, ay + 2), New Point(ax + 7, ay + 2), New Point(ax + 3, ay - 2)}
                        Else
                            pts = New Point() {New Point(ax, ay - 2), New Point(ax + 7, ay - 2), New Point(ax + 3, ay + 2)}
                        End If
                        g.FillPolygon(SystemBrushes.ControlDark, pts)
                    End If
                    g.DrawString(span.Key.Header, Font, SystemBrushes.ControlText, textRect, sf)
                Next
            End Using
            g.DrawLine(SystemPens.ControlDark, 1, h, ClientSize.Width - 2, h)
            g.ResetClip()
        End Sub

        Private Sub DrawPlusMinus(ByVal g As Graphics, ByVal r As Rectangle, ByVal expanded As Boolean)
            Dim box As New Rectangle(r.X + (r.Width - 9) \ 2, r.Y + (r.Height - 9) \ 2, 8, 8)
            g.FillRectangle(SystemBrushes.Window, box)
            Using p As New Pen(lineColorField)
                g.DrawRectangle(p, box)
            End Using
            Dim cy As Integer = box.Y + 4
            Dim cx As Integer = box.X + 4
            g.DrawLine(SystemPens.ControlText, box.X + 2, cy, box.Right - 2, cy)
            If Not expanded Then g.DrawLine(SystemPens.ControlText, cx, box.Y + 2, cx, box.Bottom - 2)
        End Sub

        ''' <summary>
        ''' Dotted lines from each row to its parent's line and down to the next sibling.
        ''' </summary>
        Private Sub DrawLines(ByVal g As Graphics, ByVal node As TreeNodeAdv, ByVal top As Integer)
            If Not showPlusMinusField Then Return
            Dim spans As List(Of KeyValuePair(Of TreeColumn, Rectangle)) = Me.Spans()
            If spans.Count = 0 Then Return
            Dim x0 As Integer = spans(0).Value.X
            Dim h As Integer = RowHeight
            Dim mid As Integer = top + h \ 2
            Using p As New Pen(lineColorField)
                p.DashStyle = Drawing2D.DashStyle.Dot
                Dim level As Integer = node.Level
                Dim cx As Integer = x0 + level * Indent + PlusMinusWidth \ 2
                Dim siblings As ReadOnlyCollection(Of TreeNodeAdv) = node.Parent.Children
                Dim isLast As Boolean = siblings(siblings.Count - 1) Is node
                Dim isFirstTop As Boolean = level = 0 AndAlso siblings(0) Is node
                g.DrawLine(p, cx, If(isFirstTop, mid, top), cx, If(isLast, mid, top + h))
                g.DrawLine(p, cx, mid, cx + PlusMinusWidth \ 2 + 2, mid)
                ' Continuing lines of the ancestors that have siblings below.
                Dim a As TreeNodeAdv = node.Parent
                Dim l As Integer = level - 1
                While a IsNot Nothing AndAlso a IsNot rootField
                    Dim sibs As ReadOnlyCollection(Of TreeNodeAdv) = a.Parent.Children
                    If sibs(sibs.Count - 1) IsNot a Then
                        Dim ax As Integer = x0 + l * Indent + PlusMinusWidth \ 2
                        g.DrawLine(p, ax, top, ax, top + h)
                    End If
                    a = a.Parent
                    l -= 1
                End While
            End Using
        End Sub

        Private Sub DrawDropMark(ByVal g As Graphics)
            Dim node As TreeNodeAdv = dropPositionField.Node
            If node Is Nothing Then Return
            Dim index As Integer = Rows.IndexOf(node)
            If index < 0 Then Return
            Dim top As Integer = RowTop(index)
            Dim area As Rectangle = RowArea
            Using p As New Pen(dragDropMarkColorField, 2)
                Select Case dropPositionField.Position
                    Case NodePosition.Inside
                        g.DrawRectangle(p, New Rectangle(area.X + 1, top + 1, area.Width - 3, RowHeight - 2))
                    Case NodePosition.Before
                        g.DrawLine(p, area.X, top, area.Right, top)
                    Case NodePosition.After
                        g.DrawLine(p, area.X, top + RowHeight - 1, area.Right, top + RowHeight - 1)
                End Select
            End Using
        End Sub

#End Region

#Region "Selection"

        ''' <summary>
        ''' Selects on a click: alone, or with Ctrl toggled into the selection, or with Shift the
        ''' rows from the anchor (multi-select modes; MultiSameParent keeps to the anchor's parent).
        ''' </summary>
        Private Sub ClickSelect(ByVal node As TreeNodeAdv, ByVal modifiers As Keys)
            Dim multi As Boolean = selectionModeField <> TreeSelectionMode.Single
            If multi AndAlso (modifiers And Keys.Control) = Keys.Control Then
                If selection.Contains(node) Then
                    selection.Remove(node)
                Else
                    If selectionModeField = TreeSelectionMode.MultiSameParent AndAlso selection.Count > 0 AndAlso selection(0).Parent IsNot node.Parent Then
                        selection.Clear()
                    End If
                    selection.Add(node)
                End If
                currentField = node
                anchorField = node
            ElseIf multi AndAlso (modifiers And Keys.Shift) = Keys.Shift AndAlso anchorField IsNot Nothing Then
                SelectRange(anchorField, node)
                currentField = node
            Else
                selection.Clear()
                selection.Add(node)
                currentField = node
                anchorField = node
            End If
            Invalidate()
            OnSelectionChanged()
        End Sub

        Private Sub SelectRange(ByVal fromNode As TreeNodeAdv, ByVal toNode As TreeNodeAdv)
            Dim rows As List(Of TreeNodeAdv) = Me.Rows
            Dim a As Integer = rows.IndexOf(fromNode)
            Dim b As Integer = rows.IndexOf(toNode)
            selection.Clear()
            If a < 0 OrElse b < 0 Then
                selection.Add(toNode)
                Return
            End If
            Dim stepBy As Integer = If(b >= a, 1, -1)
            Dim i As Integer = a
            Do
                Dim n As TreeNodeAdv = rows(i)
                If selectionModeField <> TreeSelectionMode.MultiSameParent OrElse n.Parent Is fromNode.Parent Then selection.Add(n)
                If i = b Then Exit Do
                i += stepBy
            Loop
        End Sub

        Private Sub MoveCurrent(ByVal node As TreeNodeAdv, ByVal extend As Boolean)
            If node Is Nothing Then Return
            If extend AndAlso selectionModeField <> TreeSelectionMode.Single AndAlso anchorField IsNot Nothing Then
                SelectRange(anchorField, node)
                currentField = node
                Invalidate()
                OnSelectionChanged()
            Else
                ClickSelect(node, Keys.None)
            End If
            EnsureVisible(node)
        End Sub

#End Region

#Region "Mouse and keys"

        Private Function HitCell(ByVal node As TreeNodeAdv, ByVal index As Integer, ByVal pt As Point, ByRef onPlusMinus As Boolean) As Cell
            Using g As Graphics = Graphics.FromImage(measureBitmap)
                Dim plusMinus As Rectangle
                Dim cells As List(Of Cell) = LayoutRow(node, RowTop(index), NewContext(g), plusMinus)
                onPlusMinus = showPlusMinusField AndAlso node.ChildNodes.Count > 0 AndAlso plusMinus.Contains(pt)
                For Each c As Cell In cells
                    If c.Bounds.Contains(pt) Then Return c
                Next
            End Using
            Return Nothing
        End Function

        Private Function HeaderEdgeAt(ByVal pt As Point) As TreeColumn
            If Not useColumnsField OrElse pt.Y < 1 OrElse pt.Y > HeaderHeight Then Return Nothing
            For Each span As KeyValuePair(Of TreeColumn, Rectangle) In Spans()
                If Math.Abs(pt.X - span.Value.Right) <= 3 Then Return span.Key
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            editTimer.Stop()
            If editorField IsNot Nothing Then EndEdit(True)
            If Not Focused Then Focus()
            EnsureLayout()
            MyBase.OnMouseDown(e)
            downNode = Nothing
            dragPending = False
            deferredSelect = False
            editCandidate = Nothing

            Dim edge As TreeColumn = HeaderEdgeAt(e.Location)
            If edge IsNot Nothing AndAlso e.Button = MouseButtons.Left Then
                resizeColumn = edge
                resizeStartX = e.X
                resizeStartWidth = edge.Width
                Return
            End If

            Dim index As Integer = RowAt(e.Y)
            If index < 0 Then Return
            Dim node As TreeNodeAdv = Rows(index)
            Dim onPlusMinus As Boolean
            Dim cell As Cell = HitCell(node, index, e.Location, onPlusMinus)
            If onPlusMinus AndAlso e.Button = MouseButtons.Left Then
                node.IsExpanded = Not node.IsExpanded
                Return
            End If
            downNode = node
            downPoint = e.Location
            Dim wasOnlySelected As Boolean = selection.Count = 1 AndAlso selection(0) Is node

            If e.Button = MouseButtons.Left Then
                If cell IsNot Nothing AndAlso TypeOf cell.Control Is NodeCheckBox Then
                    If Not selection.Contains(node) Then ClickSelect(node, ModifierKeys)
                    ApplyValue(DirectCast(cell.Control, NodeCheckBox), node, Nothing, True)
                    Return
                End If
                If selection.Contains(node) AndAlso ModifierKeys = Keys.None Then
                    ' Kept until mouse up, so a drag can take the whole selection.
                    deferredSelect = True
                Else
                    ClickSelect(node, ModifierKeys)
                End If
                dragPending = True
                If cell IsNot Nothing AndAlso TypeOf cell.Control Is EditableControl AndAlso ModifierKeys = Keys.None Then
                    Dim ec As EditableControl = DirectCast(cell.Control, EditableControl)
                    If ec.EditEnabled AndAlso (ec.EditOnClick OrElse wasOnlySelected) Then
                        editCandidate = ec
                        editCandidateNode = node
                    End If
                End If
            ElseIf e.Button = MouseButtons.Right Then
                If Not selection.Contains(node) Then ClickSelect(node, Keys.None)
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If resizeColumn IsNot Nothing Then
                resizeColumn.Width = Math.Max(0, resizeStartWidth + e.X - resizeStartX)
                Return
            End If
            Cursor = If(HeaderEdgeAt(e.Location) IsNot Nothing, Cursors.VSplit, Cursors.Default)
            If dragPending AndAlso (e.Button And MouseButtons.Left) = MouseButtons.Left Then
                Dim ds As Size = SystemInformation.DragSize
                If Math.Abs(e.X - downPoint.X) > ds.Width \ 2 OrElse Math.Abs(e.Y - downPoint.Y) > ds.Height \ 2 Then
                    dragPending = False
                    deferredSelect = False
                    editCandidate = Nothing
                    If selection.Count > 0 Then RaiseEvent ItemDrag(Me, New ItemDragEventArgs(MouseButtons.Left, SelectedNodes))
                End If
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If resizeColumn IsNot Nothing Then
                resizeColumn = Nothing
                Return
            End If
            dragPending = False
            Dim node As TreeNodeAdv = downNode
            If node Is Nothing Then Return
            Dim index As Integer = RowAt(e.Y)
            If index < 0 OrElse Rows(index) IsNot node Then
                downNode = Nothing
                Return
            End If
            If deferredSelect Then
                deferredSelect = False
                If selection.Count <> 1 Then ClickSelect(node, Keys.None)
                currentField = node
            End If
            If editCandidate IsNot Nothing AndAlso editCandidateNode Is node Then
                If editCandidate.EditOnClick Then
                    BeginEdit(node, editCandidate)
                    editCandidate = Nothing
                Else
                    ' Waits out a double click before editing.
                    editTimer.Start()
                End If
            End If
            RaiseEvent NodeMouseClick(Me, New TreeNodeAdvMouseEventArgs(e, node))
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
            editTimer.Stop()
            editCandidate = Nothing
            MyBase.OnMouseDoubleClick(e)
            Dim index As Integer = RowAt(e.Y)
            If index < 0 OrElse e.Button <> MouseButtons.Left Then Return
            Dim node As TreeNodeAdv = Rows(index)
            Dim onPlusMinus As Boolean
            HitCell(node, index, e.Location, onPlusMinus)
            If Not onPlusMinus AndAlso node.ChildNodes.Count > 0 Then node.IsExpanded = Not node.IsExpanded
        End Sub

        Private Sub editTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles editTimer.Tick
            editTimer.Stop()
            If editCandidate IsNot Nothing AndAlso editCandidate.EditEnabled AndAlso editCandidateNode IsNot Nothing AndAlso selection.Contains(editCandidateNode) Then
                BeginEdit(editCandidateNode, editCandidate)
            End If
            editCandidate = Nothing
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            EnsureLayout()
            If Not vScroll.Visible Then Return
            Dim v As Integer = vScroll.Value - Math.Sign(e.Delta) * 3
            v = Math.Max(0, Math.Min(v, vScroll.Maximum - vScroll.LargeChange + 1))
            vScroll.Value = v
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Home, Keys.End, Keys.PageUp, Keys.PageDown
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>
        ''' Typed letters go to the incremental search, not to the buttons' mnemonics.
        ''' </summary>
        Protected Overrides Function IsInputChar(ByVal charCode As Char) As Boolean
            If Not Char.IsControl(charCode) Then Return True
            Return MyBase.IsInputChar(charCode)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            EnsureLayout()
            Dim rows As List(Of TreeNodeAdv) = Me.Rows
            If rows.Count = 0 Then Return
            Dim cur As TreeNodeAdv = If(currentField, SelectedNode)
            Dim index As Integer = If(cur Is Nothing, -1, rows.IndexOf(cur))
            Dim page As Integer = Math.Max(1, RowArea.Height \ RowHeight - 1)
            Select Case e.KeyCode
                Case Keys.Down
                    MoveCurrent(rows(Math.Min(rows.Count - 1, index + 1)), e.Shift)
                Case Keys.Up
                    MoveCurrent(rows(Math.Max(0, index - 1)), e.Shift)
                Case Keys.PageDown
                    MoveCurrent(rows(Math.Min(rows.Count - 1, index + page)), e.Shift)
                Case Keys.PageUp
                    MoveCurrent(rows(Math.Max(0, index - page)), e.Shift)
                Case Keys.Home
                    MoveCurrent(rows(0), e.Shift)
                Case Keys.End
                    MoveCurrent(rows(rows.Count - 1), e.Shift)
                Case Keys.Right
                    If cur Is Nothing Then Return
                    If cur.ChildNodes.Count > 0 Then
                        If Not cur.IsExpanded Then cur.IsExpanded = True Else MoveCurrent(cur.ChildNodes(0), False)
                    End If
                Case Keys.Left
                    If cur Is Nothing Then Return
                    If cur.IsExpanded AndAlso cur.ChildNodes.Count > 0 Then
                        cur.IsExpanded = False
                    ElseIf cur.Parent IsNot rootField Then
                        MoveCurrent(cur.Parent, False)
                    End If
                Case Keys.F2
                    If cur Is Nothing Then Return
                    For Each nc As NodeControl In nodeControlsField
                        Dim ec As EditableControl = TryCast(nc, EditableControl)
                        If ec IsNot Nothing AndAlso ec.EditEnabled AndAlso (Not useColumnsField OrElse ec.ParentColumn IsNot Nothing) Then
                            BeginEdit(cur, ec)
                            Exit For
                        End If
                    Next
                Case Else
                    Return
            End Select
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Incremental search: the typed letters (within a second of each other) select the next
        ''' row whose searchable text starts with them.
        ''' </summary>
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse Char.IsControl(e.KeyChar) Then Return
            If (DateTime.Now - searchTime).TotalSeconds > 1 Then searchText = ""
            searchTime = DateTime.Now
            searchText &= e.KeyChar
            Dim rows As List(Of TreeNodeAdv) = Me.Rows
            If rows.Count = 0 Then Return
            Dim start As Integer = If(currentField Is Nothing, 0, Math.Max(0, rows.IndexOf(currentField)))
            If searchText.Length = 1 Then start += 1
            For k As Integer = 0 To rows.Count - 1
                Dim n As TreeNodeAdv = rows((start + k) Mod rows.Count)
                For Each nc As NodeControl In nodeControlsField
                    Dim tc As BaseTextControl = TryCast(nc, BaseTextControl)
                    If tc IsNot Nothing AndAlso tc.IncrementalSearchEnabled AndAlso tc.GetText(n).StartsWith(searchText, StringComparison.CurrentCultureIgnoreCase) Then
                        MoveCurrent(n, False)
                        e.Handled = True
                        Return
                    End If
                Next
            Next
        End Sub

#End Region

#Region "Editing"

        ''' <summary>
        ''' Puts the control's editor over its cell; Enter or leaving the editor writes the value
        ''' back through the bound property, Escape drops it.
        ''' </summary>
        Private Sub BeginEdit(ByVal node As TreeNodeAdv, ByVal control As EditableControl)
            If editorField IsNot Nothing Then EndEdit(True)
            Dim index As Integer = Rows.IndexOf(node)
            If index < 0 Then Return
            EnsureVisible(node)
            index = Rows.IndexOf(node)
            Dim bounds As Rectangle = Rectangle.Empty
            Using g As Graphics = Graphics.FromImage(measureBitmap)
                Dim plusMinus As Rectangle
                For Each c As Cell In LayoutRow(node, RowTop(index), NewContext(g), plusMinus)
                    If c.Control Is control Then bounds = c.Bounds
                Next
            End Using
            If bounds.IsEmpty Then Return
            If useColumnsField Then
                Dim col As Rectangle = ColumnBounds(control.ParentColumn, bounds.Y)
                bounds.Width = Math.Max(40, col.Right - bounds.X)
            End If
            Dim editor As Control = control.CreateEditor(node)
            editor.Font = Font
            editor.Bounds = bounds
            editorField = editor
            editControl = control
            editNode = node
            AddHandler editor.KeyDown, AddressOf Editor_KeyDown
            AddHandler editor.Leave, AddressOf Editor_Leave
            Dim cb As ComboBox = TryCast(editor, ComboBox)
            If cb IsNot Nothing Then AddHandler cb.SelectionChangeCommitted, AddressOf Editor_Committed
            Controls.Add(editor)
            editor.BringToFront()
            editor.Focus()
            If cb IsNot Nothing Then cb.DroppedDown = True
        End Sub

        Private Sub Editor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                e.Handled = True
                e.SuppressKeyPress = True
                EndEdit(True)
                Focus()
            ElseIf e.KeyCode = Keys.Escape Then
                e.Handled = True
                e.SuppressKeyPress = True
                EndEdit(False)
                Focus()
            End If
        End Sub

        Private Sub Editor_Leave(ByVal sender As Object, ByVal e As EventArgs)
            EndEdit(True)
        End Sub

        Private Sub Editor_Committed(ByVal sender As Object, ByVal e As EventArgs)
            BeginInvoke(New MethodInvoker(AddressOf CommitAndFocus))
        End Sub

        Private Sub CommitAndFocus()
            If editorField Is Nothing Then Return
            EndEdit(True)
            Focus()
        End Sub

        Private Sub CancelEdit()
            If editorField IsNot Nothing Then EndEdit(False)
        End Sub

        Private Sub EndEdit(ByVal apply As Boolean)
            If endingEdit OrElse editorField Is Nothing Then Return
            endingEdit = True
            Try
                Dim editor As Control = editorField
                Dim control As EditableControl = editControl
                Dim node As TreeNodeAdv = editNode
                Dim value As Object = control.EditorValue(editor)
                editorField = Nothing
                editControl = Nothing
                editNode = Nothing
                RemoveHandler editor.Leave, AddressOf Editor_Leave
                Controls.Remove(editor)
                editor.Dispose()
                If apply Then ApplyValue(control, node, value, False)
            Finally
                endingEdit = False
            End Try
            Invalidate()
        End Sub

        ''' <summary>
        ''' Writes a value (or toggles a check box) through the bound property; a value the
        ''' property refuses is reported and the old one kept.
        ''' </summary>
        Private Sub ApplyValue(ByVal control As BindableControl, ByVal node As TreeNodeAdv, ByVal value As Object, ByVal toggle As Boolean)
            Try
                If toggle Then
                    DirectCast(control, NodeCheckBox).Toggle(node)
                Else
                    control.SetValue(node, value)
                End If
            Catch ex As ArgumentException
                MessageBox.Show(ex.Message, "Value is not valid", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
            Invalidate()
        End Sub

#End Region

#Region "Drag and drop"

        Private Sub SetDropPosition(ByVal screenX As Integer, ByVal screenY As Integer)
            EnsureLayout()
            Dim pt As Point = PointToClient(New Point(screenX, screenY))
            Dim dp As New DropPosition
            Dim index As Integer = RowAt(pt.Y)
            If index >= 0 Then
                dp.Node = Rows(index)
                Dim offset As Integer = pt.Y - RowTop(index)
                If offset < RowHeight \ 4 Then
                    dp.Position = NodePosition.Before
                ElseIf offset >= RowHeight - RowHeight \ 4 Then
                    dp.Position = NodePosition.After
                Else
                    dp.Position = NodePosition.Inside
                End If
            End If
            If Not Object.Equals(dp.Node, dropPositionField.Node) OrElse dp.Position <> dropPositionField.Position Then
                dropPositionField = dp
                Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnDragEnter(ByVal drgevent As DragEventArgs)
            dragActive = True
            SetDropPosition(drgevent.X, drgevent.Y)
            MyBase.OnDragEnter(drgevent)
        End Sub

        Protected Overrides Sub OnDragOver(ByVal drgevent As DragEventArgs)
            dragActive = True
            SetDropPosition(drgevent.X, drgevent.Y)
            MyBase.OnDragOver(drgevent)
        End Sub

        Protected Overrides Sub OnDragLeave(ByVal e As EventArgs)
            dragActive = False
            dropPositionField = New DropPosition
            Invalidate()
            MyBase.OnDragLeave(e)
        End Sub

        ''' <summary>
        ''' Raises DragDrop with DropPosition set. As with a Windows drop, an exception thrown by a
        ''' DragDrop handler ends the drop quietly instead of reaching the message loop.
        ''' </summary>
        Protected Overrides Sub OnDragDrop(ByVal drgevent As DragEventArgs)
            SetDropPosition(drgevent.X, drgevent.Y)
            Try
                MyBase.OnDragDrop(drgevent)
            Catch ex As Exception
                System.Diagnostics.Trace.WriteLine("TreeViewAdv drop: " & ex.Message)
            Finally
                dragActive = False
                dropPositionField = New DropPosition
                Invalidate()
            End Try
        End Sub

#End Region

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                modelField = Nothing
                editTimer.Dispose()
                measureBitmap.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
