' Stand-in for the maker's control library (EDSL.Controls): the wizard frame (WizardForm) with its pages (WizardPageBase, WizardWelcomePage).
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace EDSL.Controls.Wizard

    ''' <summary>
    ''' A wizard frame: a header with the current page's title and description, the page itself,
    ''' and a row of Back, Next, Finish and Cancel buttons. Next and Back raise their events first;
    ''' the frame then moves by the Step the handler leaves in the arguments.
    ''' </summary>
    Public Class WizardForm
        Inherits UserControl

        ''' <summary>
        ''' Which buttons are shown. The values are bit flags, so a caller may pass a number.
        ''' </summary>
        <Flags()> _
        Public Enum TWizardsButtons
            None = 0
            Back = 1
            [Next] = 2
            Finish = 4
            Cancel = 16
        End Enum

        ''' <summary>
        ''' Arguments of Next and Back: the page shown when the button was pressed and the number
        ''' of pages to move (1 by default, 0 stays on the page).
        ''' </summary>
        Public Class EventNextArgs
            Inherits EventArgs

            Private currentPageField As WizardPageBase
            Private stepField As Integer

            Public Sub New(ByVal page As WizardPageBase, ByVal stepCount As Integer)
                currentPageField = page
                stepField = stepCount
            End Sub

            Public ReadOnly Property CurrentPage() As WizardPageBase
                Get
                    Return currentPageField
                End Get
            End Property

            Public Property [Step]() As Integer
                Get
                    Return stepField
                End Get
                Set(ByVal value As Integer)
                    stepField = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' The pages in wizard order. Adding a page puts it into the frame, hidden until shown.
        ''' </summary>
        Public Class WizardPagesCollection
            Inherits Collection(Of WizardPageBase)

            Private ownerField As WizardForm

            Friend Sub New(ByVal owner As WizardForm)
                ownerField = owner
            End Sub

            Public Sub AddRange(ByVal pages() As WizardPageBase)
                For Each page As WizardPageBase In pages
                    Add(page)
                Next
            End Sub

            Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As WizardPageBase)
                MyBase.InsertItem(index, item)
                ownerField.PageAdded(item)
            End Sub

            Protected Overrides Sub RemoveItem(ByVal index As Integer)
                Dim page As WizardPageBase = Me(index)
                MyBase.RemoveItem(index)
                ownerField.PageRemoved(page)
            End Sub
        End Class

        Public Event [Next] As EventHandler(Of EventNextArgs)
        Public Event Back As EventHandler(Of EventNextArgs)

        Private WithEvents btnBack As Button
        Private WithEvents btnNext As Button
        Private WithEvents btnFinish As Button
        Private WithEvents btnCancel As Button
        Private pnlButtons As Panel
        Private pnlHeader As Panel
        Private lblTitle As Label
        Private lblDescription As Label
        Private pnlBody As Panel

        Private pagesField As WizardPagesCollection
        Private pageIndexField As Integer = -1
        Private buttonsField As TWizardsButtons = TWizardsButtons.Back Or TWizardsButtons.Next Or TWizardsButtons.Cancel
        Private lockedField As Boolean

        Public Sub New()
            pagesField = New WizardPagesCollection(Me)

            pnlBody = New Panel
            pnlBody.Dock = DockStyle.Fill
            pnlBody.Padding = New Padding(8, 0, 8, 0)

            pnlHeader = New Panel
            pnlHeader.Dock = DockStyle.Top
            pnlHeader.Height = 64
            pnlHeader.BackColor = Color.White
            lblTitle = New Label
            lblTitle.Font = New Font(Me.Font, FontStyle.Bold)
            lblTitle.Location = New Point(16, 10)
            lblTitle.AutoSize = True
            lblDescription = New Label
            lblDescription.Location = New Point(32, 30)
            lblDescription.Size = New Size(600, 30)
            pnlHeader.Controls.Add(lblTitle)
            pnlHeader.Controls.Add(lblDescription)
            AddHandler pnlHeader.Paint, AddressOf Header_Paint
            AddHandler pnlHeader.Resize, AddressOf Header_Resize

            pnlButtons = New Panel
            pnlButtons.Dock = DockStyle.Bottom
            pnlButtons.Height = 47
            AddHandler pnlButtons.Paint, AddressOf Buttons_Paint
            btnBack = MakeButton("btnBack", "< &Back")
            btnNext = MakeButton("btnNext", "&Next >")
            btnFinish = MakeButton("btnFinish", "&Finish")
            btnCancel = MakeButton("btnCancel", "Cancel")

            Controls.Add(pnlBody)
            Controls.Add(pnlHeader)
            Controls.Add(pnlButtons)
            LayoutButtons()
        End Sub

        Private Function MakeButton(ByVal name As String, ByVal text As String) As Button
            Dim b As New Button
            b.Name = name
            b.Text = text
            b.Size = New Size(75, 23)
            b.Anchor = AnchorStyles.Right Or AnchorStyles.Bottom
            pnlButtons.Controls.Add(b)
            Return b
        End Function

        ''' <summary>
        ''' The pages, in order. Page i is shown when PageIndex is i.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Pages() As WizardPagesCollection
            Get
                Return pagesField
            End Get
        End Property

        ''' <summary>
        ''' The index of the page shown. Setting an index outside the pages is ignored.
        ''' </summary>
        Public Property PageIndex() As Integer
            Get
                Return pageIndexField
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value >= pagesField.Count Then Return
                ShowPage(value)
            End Set
        End Property

        Public Property WizardButtons() As TWizardsButtons
            Get
                Return buttonsField
            End Get
            Set(ByVal value As TWizardsButtons)
                buttonsField = value
                LayoutButtons()
            End Set
        End Property

        ''' <summary>
        ''' Disables the navigation buttons until UnlockControls, e.g. while a background job runs.
        ''' </summary>
        Public Sub LockControls()
            lockedField = True
            LayoutButtons()
        End Sub

        Public Sub UnlockControls()
            lockedField = False
            LayoutButtons()
        End Sub

        Private Function CurrentPage() As WizardPageBase
            If pageIndexField < 0 OrElse pageIndexField >= pagesField.Count Then Return Nothing
            Return pagesField(pageIndexField)
        End Function

        Friend Sub PageAdded(ByVal page As WizardPageBase)
            page.Visible = False
            If TypeOf page Is WizardWelcomePage Then
                page.Dock = DockStyle.Fill
                Controls.Add(page)
                page.BringToFront()
            Else
                pnlBody.Controls.Add(page)
            End If
            If pageIndexField < 0 OrElse pageIndexField >= pagesField.Count Then
                ShowPage(pagesField.IndexOf(page))
            ElseIf pagesField.IndexOf(page) <= pageIndexField Then
                ' A page inserted before the shown one shifts it along.
                pageIndexField = pagesField.IndexOf(CurrentPageControl)
                LayoutButtons()
            End If
        End Sub

        Friend Sub PageRemoved(ByVal page As WizardPageBase)
            If page.Parent Is pnlBody OrElse page.Parent Is Me Then page.Parent.Controls.Remove(page)
            If page Is CurrentPageControl Then
                CurrentPageControl = Nothing
                pageIndexField = -1
                If pagesField.Count > 0 Then ShowPage(0)
            ElseIf CurrentPageControl IsNot Nothing Then
                pageIndexField = pagesField.IndexOf(CurrentPageControl)
            End If
            LayoutButtons()
        End Sub

        Private CurrentPageControl As WizardPageBase

        Private Sub ShowPage(ByVal index As Integer)
            Dim page As WizardPageBase = pagesField(index)
            If CurrentPageControl IsNot Nothing AndAlso CurrentPageControl IsNot page Then
                CurrentPageControl.Visible = False
            End If
            pageIndexField = index
            CurrentPageControl = page
            Dim welcome As Boolean = TypeOf page Is WizardWelcomePage
            pnlHeader.Visible = Not welcome
            pnlBody.Visible = Not welcome
            page.Visible = True
            RefreshHeader()
            LayoutButtons()
        End Sub

        ''' <summary>
        ''' Called by a page when its title or description changes.
        ''' </summary>
        Friend Sub RefreshHeader()
            Dim page As WizardPageBase = CurrentPage()
            If page Is Nothing Then Return
            lblTitle.Text = page.Title
            lblDescription.Text = page.Description
            page.Invalidate()
        End Sub

        Private Sub LayoutButtons()
            If btnCancel Is Nothing Then Return
            Dim count As Integer = pagesField.Count
            btnBack.Visible = (buttonsField And TWizardsButtons.Back) <> 0
            btnNext.Visible = (buttonsField And TWizardsButtons.Next) <> 0
            btnFinish.Visible = (buttonsField And TWizardsButtons.Finish) <> 0
            btnCancel.Visible = (buttonsField And TWizardsButtons.Cancel) <> 0
            btnBack.Enabled = Not lockedField AndAlso pageIndexField > 0
            btnNext.Enabled = Not lockedField AndAlso pageIndexField >= 0 AndAlso pageIndexField < count - 1
            btnFinish.Enabled = Not lockedField
            btnCancel.Enabled = Not lockedField
            ' Right to left: Cancel, Finish, Next, Back; hidden buttons leave no gap.
            Dim x As Integer = pnlButtons.ClientSize.Width - 10
            Dim y As Integer = (pnlButtons.ClientSize.Height - 23) \ 2 + 1
            For Each b As Button In New Button() {btnCancel, btnFinish, btnNext, btnBack}
                If b.Visible Then
                    x -= b.Width
                    b.Location = New Point(x, y)
                    x -= If(b Is btnNext, 0, 8)
                End If
            Next
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            LayoutButtons()
        End Sub

        Private Sub Header_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, pnlHeader.Height - 1, pnlHeader.Width, pnlHeader.Height - 1)
        End Sub

        Private Sub Header_Resize(ByVal sender As Object, ByVal e As EventArgs)
            lblDescription.Size = New Size(Math.Max(0, pnlHeader.Width - lblDescription.Left - 16), Math.Max(0, pnlHeader.Height - lblDescription.Top - 2))
        End Sub

        Private Sub Buttons_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, 0, pnlButtons.Width, 0)
            e.Graphics.DrawLine(SystemPens.ControlLightLight, 0, 1, pnlButtons.Width, 1)
        End Sub

        Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
            Dim args As New EventNextArgs(CurrentPage(), 1)
            RaiseEvent [Next](Me, args)
            MoveBy(args.Step)
        End Sub

        Private Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.Click
            Dim args As New EventNextArgs(CurrentPage(), 1)
            RaiseEvent Back(Me, args)
            MoveBy(-args.Step)
        End Sub

        Private Sub MoveBy(ByVal count As Integer)
            ' The handler may have closed the form and its controls.
            If IsDisposed OrElse count = 0 Then Return
            PageIndex = pageIndexField + count
        End Sub

        Private Sub btnFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFinish.Click
            CloseForm(DialogResult.OK)
        End Sub

        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
            CloseForm(DialogResult.Cancel)
        End Sub

        Private Sub CloseForm(ByVal result As DialogResult)
            Dim form As Form = FindForm()
            If form IsNot Nothing Then
                ' A modal form closes on its result, and sees it while it closes.
                form.DialogResult = result
                If Not form.Modal Then form.Close()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' One wizard page: a panel holding the page's controls, with the title and description the
    ''' frame shows above it.
    ''' </summary>
    Public Class WizardPageBase
        Inherits Panel

        Private titleField As String = ""
        Private descriptionField As String = ""
        Private indexField As Integer
        Private parentField As WizardForm

        Public Property Title() As String
            Get
                Return titleField
            End Get
            Set(ByVal value As String)
                titleField = value
                Changed()
            End Set
        End Property

        Public Property Description() As String
            Get
                Return descriptionField
            End Get
            Set(ByVal value As String)
                descriptionField = value
                Changed()
            End Set
        End Property

        Public Property Index() As Integer
            Get
                Return indexField
            End Get
            Set(ByVal value As Integer)
                indexField = value
            End Set
        End Property

        Public Property WizardPageParent() As WizardForm
            Get
                Return parentField
            End Get
            Set(ByVal value As WizardForm)
                parentField = value
            End Set
        End Property

        Protected Sub Changed()
            If parentField IsNot Nothing Then parentField.RefreshHeader()
            Invalidate()
        End Sub
    End Class

    ''' <summary>
    ''' The first page: the header image on the left and the title, description and second
    ''' description on the right, over the whole frame above the buttons.
    ''' </summary>
    Public Class WizardWelcomePage
        Inherits WizardPageBase

        Private description2Field As String = ""
        Private headerImageField As Image

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        End Sub

        Public Property Description2() As String
            Get
                Return description2Field
            End Get
            Set(ByVal value As String)
                description2Field = value
                Changed()
            End Set
        End Property

        Public Property HeaderImage() As Image
            Get
                Return headerImageField
            End Get
            Set(ByVal value As Image)
                headerImageField = value
                Changed()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            Dim textLeft As Integer = 164
            If headerImageField IsNot Nothing Then
                g.DrawImage(headerImageField, New Rectangle(0, 0, headerImageField.Width, Math.Min(headerImageField.Height, Height)))
                textLeft = Math.Max(textLeft, headerImageField.Width)
            End If
            textLeft += 16
            Dim textWidth As Integer = Math.Max(10, Width - textLeft - 16)
            Dim y As Integer = 16
            Using titleFont As New Font(Font.FontFamily, 14, FontStyle.Bold)
                Dim size As SizeF = g.MeasureString(Title, titleFont, textWidth)
                g.DrawString(Title, titleFont, Brushes.Black, New RectangleF(textLeft, y, textWidth, size.Height))
                y += CInt(size.Height) + 20
            End Using
            For Each text As String In New String() {Description, description2Field}
                If String.IsNullOrEmpty(text) Then Continue For
                Dim size As SizeF = g.MeasureString(text, Font, textWidth)
                g.DrawString(text, Font, Brushes.Black, New RectangleF(textLeft, y, textWidth, size.Height + 2))
                y += CInt(size.Height) + 12
            Next
        End Sub
    End Class

End Namespace
