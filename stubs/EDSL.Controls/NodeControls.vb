' Stand-in for the maker's control library (EDSL.Controls): the node controls that show and edit a node's bound property in a TreeViewAdv column.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms

Namespace EDSL.Controls.Tree.NodeControls

    ''' <summary>
    ''' A part of a row: drawn in its ParentColumn, after the parts before it in that column.
    ''' </summary>
    Public MustInherit Class NodeControl
        Inherits Component

        Private parentColumnField As TreeColumn
        Private leftMarginField As Integer
        Friend Owner As TreeViewAdv

        Public Property ParentColumn() As TreeColumn
            Get
                Return parentColumnField
            End Get
            Set(ByVal value As TreeColumn)
                parentColumnField = value
                If Owner IsNot Nothing Then Owner.Invalidate()
            End Set
        End Property

        Public Property LeftMargin() As Integer
            Get
                Return leftMarginField
            End Get
            Set(ByVal value As Integer)
                leftMarginField = value
                If Owner IsNot Nothing Then Owner.Invalidate()
            End Set
        End Property

        Friend MustOverride Function MeasureWidth(ByVal node As TreeNodeAdv, ByVal context As DrawContext) As Integer

        Friend MustOverride Sub Draw(ByVal node As TreeNodeAdv, ByVal context As DrawContext)
    End Class

    ''' <summary>
    ''' A node control whose value is the property named DataPropertyName on the row's Node,
    ''' read and written through reflection.
    ''' </summary>
    Public MustInherit Class BindableControl
        Inherits NodeControl

        Private dataPropertyNameField As String = ""

        Public Property DataPropertyName() As String
            Get
                Return dataPropertyNameField
            End Get
            Set(ByVal value As String)
                dataPropertyNameField = value
                If Owner IsNot Nothing Then Owner.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The most derived public property of that name, so a Shadows property wins.
        ''' </summary>
        Private Function FindProperty(ByVal obj As Object) As PropertyInfo
            If obj Is Nothing OrElse String.IsNullOrEmpty(dataPropertyNameField) Then Return Nothing
            Dim t As Type = obj.GetType()
            While t IsNot Nothing
                Dim pi As PropertyInfo = t.GetProperty(dataPropertyNameField, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                If pi IsNot Nothing AndAlso pi.GetIndexParameters().Length = 0 Then Return pi
                t = t.BaseType
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' The bound value, or Nothing when the node has no such property or its getter fails.
        ''' </summary>
        Friend Function GetValue(ByVal node As TreeNodeAdv) As Object
            Dim pi As PropertyInfo = FindProperty(node.Tag)
            If pi Is Nothing OrElse Not pi.CanRead Then Return Nothing
            Try
                Return pi.GetValue(node.Tag, Nothing)
            Catch ex As TargetInvocationException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Writes the value through the bound property, converted to the property's type. A value
        ''' that does not convert, or a setter that fails, raises ArgumentException with the reason.
        ''' </summary>
        Friend Sub SetValue(ByVal node As TreeNodeAdv, ByVal value As Object)
            Dim pi As PropertyInfo = FindProperty(node.Tag)
            If pi Is Nothing OrElse Not pi.CanWrite Then Return
            Dim target As Type = pi.PropertyType
            If value IsNot Nothing AndAlso Not target.IsInstanceOfType(value) Then
                Try
                    Dim conv As TypeConverter = TypeDescriptor.GetConverter(target)
                    If conv IsNot Nothing AndAlso conv.CanConvertFrom(value.GetType()) Then
                        value = conv.ConvertFrom(value)
                    Else
                        value = Convert.ChangeType(value, target)
                    End If
                Catch ex As Exception
                    Throw New ArgumentException(ex.Message, ex)
                End Try
            End If
            Try
                pi.SetValue(node.Tag, value, Nothing)
            Catch ex As TargetInvocationException
                Dim inner As Exception = If(ex.InnerException, ex)
                Throw New ArgumentException(inner.Message, inner)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' A bound control that can be edited in place. With EditOnClick a click on the cell starts
    ''' the edit; otherwise a click on the already selected node, or F2, does.
    ''' </summary>
    Public MustInherit Class EditableControl
        Inherits BindableControl

        Private editEnabledField As Boolean = True
        Private editOnClickField As Boolean

        Public Property EditEnabled() As Boolean
            Get
                Return editEnabledField
            End Get
            Set(ByVal value As Boolean)
                editEnabledField = value
            End Set
        End Property

        Public Property EditOnClick() As Boolean
            Get
                Return editOnClickField
            End Get
            Set(ByVal value As Boolean)
                editOnClickField = value
            End Set
        End Property

        Friend MustOverride Function CreateEditor(ByVal node As TreeNodeAdv) As Control

        Friend MustOverride Function EditorValue(ByVal editor As Control) As Object
    End Class

    ''' <summary>
    ''' Shows the bound value as text.
    ''' </summary>
    Public MustInherit Class BaseTextControl
        Inherits EditableControl

        Private incrementalSearchField As Boolean
        Private trimmingField As StringTrimming = StringTrimming.None

        ''' <summary>
        ''' When set, typing in the tree selects the next row whose text here starts with what was
        ''' typed.
        ''' </summary>
        Public Property IncrementalSearchEnabled() As Boolean
            Get
                Return incrementalSearchField
            End Get
            Set(ByVal value As Boolean)
                incrementalSearchField = value
            End Set
        End Property

        Public Property Trimming() As StringTrimming
            Get
                Return trimmingField
            End Get
            Set(ByVal value As StringTrimming)
                trimmingField = value
                If Owner IsNot Nothing Then Owner.Invalidate()
            End Set
        End Property

        Friend Function GetText(ByVal node As TreeNodeAdv) As String
            Dim value As Object = GetValue(node)
            If value Is Nothing Then Return ""
            Return value.ToString()
        End Function

        Friend Overrides Function MeasureWidth(ByVal node As TreeNodeAdv, ByVal context As DrawContext) As Integer
            Return CInt(Math.Ceiling(context.Graphics.MeasureString(GetText(node), context.Font).Width)) + 4
        End Function

        Friend Overrides Sub Draw(ByVal node As TreeNodeAdv, ByVal context As DrawContext)
            Using sf As New StringFormat(StringFormatFlags.NoWrap)
                sf.Trimming = trimmingField
                sf.LineAlignment = StringAlignment.Center
                Using b As New SolidBrush(context.TextColor)
                    context.Graphics.DrawString(GetText(node), context.Font, b, RectangleF.op_Implicit(context.Bounds), sf)
                End Using
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' Text cell, edited in a TextBox; the text typed is written back.
    ''' </summary>
    Public Class NodeTextBox
        Inherits BaseTextControl

        Friend Overrides Function CreateEditor(ByVal node As TreeNodeAdv) As Control
            Dim tb As New TextBox
            tb.Text = GetText(node)
            tb.SelectAll()
            Return tb
        End Function

        Friend Overrides Function EditorValue(ByVal editor As Control) As Object
            Return editor.Text
        End Function
    End Class

    ''' <summary>
    ''' Text cell, edited in a drop-down list of DropDownItems; the item chosen is written back.
    ''' </summary>
    Public Class NodeComboBox
        Inherits BaseTextControl

        Private itemsField As New List(Of Object)

        Public ReadOnly Property DropDownItems() As List(Of Object)
            Get
                Return itemsField
            End Get
        End Property

        Friend Overrides Function CreateEditor(ByVal node As TreeNodeAdv) As Control
            Dim cb As New ComboBox
            cb.DropDownStyle = ComboBoxStyle.DropDownList
            For Each item As Object In itemsField
                cb.Items.Add(item)
            Next
            Dim value As Object = GetValue(node)
            If value IsNot Nothing Then
                For i As Integer = 0 To cb.Items.Count - 1
                    If Object.Equals(cb.Items(i), value) OrElse cb.Items(i).ToString() = value.ToString() Then
                        cb.SelectedIndex = i
                        Exit For
                    End If
                Next
            End If
            Return cb
        End Function

        Friend Overrides Function EditorValue(ByVal editor As Control) As Object
            Dim cb As ComboBox = CType(editor, ComboBox)
            If cb.SelectedItem IsNot Nothing Then Return cb.SelectedItem
            Return cb.Text
        End Function
    End Class

    ''' <summary>
    ''' Shows the bound Image in a 16 by 16 box.
    ''' </summary>
    Public Class NodeIcon
        Inherits BindableControl

        Friend Overrides Function MeasureWidth(ByVal node As TreeNodeAdv, ByVal context As DrawContext) As Integer
            Return 16
        End Function

        Friend Overrides Sub Draw(ByVal node As TreeNodeAdv, ByVal context As DrawContext)
            Dim img As Image = TryCast(GetValue(node), Image)
            If img Is Nothing Then Return
            Dim r As Rectangle = context.Bounds
            Dim w As Integer = Math.Min(16, img.Width)
            Dim h As Integer = Math.Min(16, img.Height)
            context.Graphics.DrawImage(img, New Rectangle(r.X, r.Y + (r.Height - h) \ 2, w, h))
        End Sub
    End Class

    ''' <summary>
    ''' A check box for a Boolean (or CheckState) property; a click on it toggles the value.
    ''' </summary>
    Public Class NodeCheckBox
        Inherits BindableControl

        Friend Overrides Function MeasureWidth(ByVal node As TreeNodeAdv, ByVal context As DrawContext) As Integer
            Return 14
        End Function

        Friend Function IsChecked(ByVal node As TreeNodeAdv) As Boolean
            Dim value As Object = GetValue(node)
            If TypeOf value Is Boolean Then Return CBool(value)
            If TypeOf value Is CheckState Then Return CType(value, CheckState) <> CheckState.Unchecked
            Return False
        End Function

        Friend Sub Toggle(ByVal node As TreeNodeAdv)
            If TypeOf GetValue(node) Is CheckState Then
                SetValue(node, If(IsChecked(node), CheckState.Unchecked, CheckState.Checked))
            Else
                SetValue(node, Not IsChecked(node))
            End If
        End Sub

        Friend Overrides Sub Draw(ByVal node As TreeNodeAdv, ByVal context As DrawContext)
            Dim r As Rectangle = context.Bounds
            Dim box As New Rectangle(r.X, r.Y + (r.Height - 13) \ 2, 13, 13)
            ControlPaint.DrawCheckBox(context.Graphics, box, If(IsChecked(node), ButtonState.Checked Or ButtonState.Flat, ButtonState.Normal Or ButtonState.Flat))
        End Sub
    End Class

End Namespace
