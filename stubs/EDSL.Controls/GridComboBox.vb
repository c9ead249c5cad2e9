' Stand-in for the maker's control library (EDSL.Controls): GridComboBox, the base of the property grid's drop-down list editors.
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Namespace EDSL.Controls.PropertyGridEx.Design

    ''' <summary>
    ''' A drop-down editor for the property grid. On edit it asks the subclass for its list
    ''' (RetrieveDataList fills DataList), shows the list under the grid cell and, when a row is
    ''' chosen, gives back what GetDataObjectSelected returns. Closing the list without choosing
    ''' keeps the old value.
    ''' </summary>
    Public MustInherit Class GridComboBox
        Inherits UITypeEditor

        Private WithEvents listBoxField As New System.Windows.Forms.ListBox
        Private dataListField As IList
        Private serviceField As IWindowsFormsEditorService
        Private chosenField As Boolean

        Public Sub New()
            listBoxField.BorderStyle = BorderStyle.None
            listBoxField.IntegralHeight = True
        End Sub

        ''' <summary>
        ''' The rows to offer, set by RetrieveDataList. Each row shows its ToString.
        ''' </summary>
        Protected Property DataList() As IList
            Get
                Return dataListField
            End Get
            Set(ByVal value As IList)
                dataListField = value
            End Set
        End Property

        ''' <summary>
        ''' The list shown under the cell; its SelectedItem is the row chosen.
        ''' </summary>
        Protected ReadOnly Property ListBox() As System.Windows.Forms.ListBox
            Get
                Return listBoxField
            End Get
        End Property

        Protected MustOverride Sub RetrieveDataList(ByVal context As ITypeDescriptorContext)

        Protected MustOverride Function GetDataObjectSelected(ByVal context As ITypeDescriptorContext) As Object

        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.DropDown
        End Function

        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
            If provider Is Nothing Then Return value
            serviceField = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
            If serviceField Is Nothing Then Return value

            ' The grid's own context may not hand out the editor service (Mono's does not); the
            ' subclasses ask it for the service, so they get one that does.
            If context IsNot Nothing Then context = New EditorContext(context, provider)

            dataListField = Nothing
            RetrieveDataList(context)

            listBoxField.BeginUpdate()
            listBoxField.Items.Clear()
            If dataListField IsNot Nothing Then
                For Each item As Object In dataListField
                    listBoxField.Items.Add(If(item, ""))
                Next
            End If
            listBoxField.SelectedIndex = IndexOfValue(value)
            listBoxField.EndUpdate()
            Dim rows As Integer = Math.Max(1, Math.Min(listBoxField.Items.Count, 12))
            listBoxField.Height = rows * listBoxField.ItemHeight + 2

            chosenField = False
            serviceField.DropDownControl(listBoxField)
            serviceField = Nothing

            If chosenField AndAlso listBoxField.SelectedIndex >= 0 Then
                Return GetDataObjectSelected(context)
            End If
            Return value
        End Function

        ''' <summary>
        ''' The row that stands for the current value: the same object, an equal one, or one with
        ''' the same text.
        ''' </summary>
        Private Function IndexOfValue(ByVal value As Object) As Integer
            If value Is Nothing Then Return -1
            For i As Integer = 0 To listBoxField.Items.Count - 1
                If Object.Equals(listBoxField.Items(i), value) Then Return i
            Next
            Dim text As String = value.ToString()
            For i As Integer = 0 To listBoxField.Items.Count - 1
                If listBoxField.Items(i).ToString() = text Then Return i
            Next
            Return -1
        End Function

        Private Sub Choose()
            If listBoxField.SelectedIndex < 0 Then Return
            chosenField = True
            If serviceField IsNot Nothing Then serviceField.CloseDropDown()
        End Sub

        Private Sub listBoxField_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles listBoxField.MouseClick
            If listBoxField.IndexFromPoint(e.Location) >= 0 Then Choose()
        End Sub

        Private Sub listBoxField_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles listBoxField.KeyDown
            If e.KeyCode = Keys.Enter Then
                Choose()
            ElseIf e.KeyCode = Keys.Escape AndAlso serviceField IsNot Nothing Then
                serviceField.CloseDropDown()
            End If
        End Sub

        ''' <summary>
        ''' The grid's context, with the editor service of the provider passed to EditValue.
        ''' </summary>
        Private Class EditorContext
            Implements ITypeDescriptorContext

            Private inner As ITypeDescriptorContext
            Private provider As IServiceProvider

            Public Sub New(ByVal inner As ITypeDescriptorContext, ByVal provider As IServiceProvider)
                Me.inner = inner
                Me.provider = provider
            End Sub

            Public ReadOnly Property Container() As IContainer Implements ITypeDescriptorContext.Container
                Get
                    Return inner.Container
                End Get
            End Property

            Public ReadOnly Property Instance() As Object Implements ITypeDescriptorContext.Instance
                Get
                    Return inner.Instance
                End Get
            End Property

            Public ReadOnly Property PropertyDescriptor() As PropertyDescriptor Implements ITypeDescriptorContext.PropertyDescriptor
                Get
                    Return inner.PropertyDescriptor
                End Get
            End Property

            Public Sub OnComponentChanged() Implements ITypeDescriptorContext.OnComponentChanged
                inner.OnComponentChanged()
            End Sub

            Public Function OnComponentChanging() As Boolean Implements ITypeDescriptorContext.OnComponentChanging
                Return inner.OnComponentChanging()
            End Function

            Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
                Dim service As Object = inner.GetService(serviceType)
                If service Is Nothing Then
                    service = provider.GetService(serviceType)
                    If service IsNot Nothing AndAlso serviceType Is GetType(IWindowsFormsEditorService) Then
                        service = New GridEditorService(CType(service, IWindowsFormsEditorService))
                    End If
                End If
                Return service
            End Function
        End Class

        ' The editor service as a grid's own: its Parent is the PropertyGrid being edited (the
        ' subclasses find the grid through a "Parent" property of the service).
        Private Class GridEditorService
            Implements IWindowsFormsEditorService

            Private inner As IWindowsFormsEditorService

            Friend Sub New(ByVal inner As IWindowsFormsEditorService)
                Me.inner = inner
            End Sub

            Public ReadOnly Property Parent() As Control
                Get
                    Dim c As Control = TryCast(inner, Control)
                    While c IsNot Nothing AndAlso Not TypeOf c Is PropertyGrid
                        c = c.Parent
                    End While
                    Return c
                End Get
            End Property

            Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
                inner.CloseDropDown()
            End Sub

            Public Sub DropDownControl(ByVal control As Control) Implements IWindowsFormsEditorService.DropDownControl
                inner.DropDownControl(control)
            End Sub

            Public Function ShowDialog(ByVal dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
                Return inner.ShowDialog(dialog)
            End Function
        End Class

    End Class

End Namespace
