' Stand-in for the maker's control library (EDSL.Controls): the tree model (TreeModel, Node) that a TreeViewAdv shows.
Imports System.Collections.ObjectModel
Imports System.Drawing

Namespace EDSL.Controls.Tree

    ''' <summary>
    ''' One item of a TreeModel. Subclasses add the properties that node controls show through
    ''' their DataPropertyName.
    ''' </summary>
    Public Class Node

        Private textField As String
        Private tagField As Object
        Private imageField As Image
        Private parentField As Node
        Private nodesField As NodeCollection
        Friend ownerModel As TreeModel

        Public Sub New()
            nodesField = New NodeCollection(Me)
        End Sub

        Public Sub New(ByVal text As String)
            Me.New()
            textField = text
        End Sub

        Public Overridable Property Text() As String
            Get
                Return textField
            End Get
            Set(ByVal value As String)
                textField = value
                NotifyModel()
            End Set
        End Property

        Public Property Tag() As Object
            Get
                Return tagField
            End Get
            Set(ByVal value As Object)
                tagField = value
            End Set
        End Property

        Public Property Image() As Image
            Get
                Return imageField
            End Get
            Set(ByVal value As Image)
                imageField = value
                NotifyModel()
            End Set
        End Property

        ''' <summary>
        ''' The node this one is in; for a top-level node, the model's Root.
        ''' </summary>
        Public ReadOnly Property Parent() As Node
            Get
                Return parentField
            End Get
        End Property

        ''' <summary>
        ''' The child nodes. Adding a node that sits under another parent moves it here.
        ''' </summary>
        Public ReadOnly Property Nodes() As Collection(Of Node)
            Get
                Return nodesField
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Text
        End Function

        Friend Function FindModel() As TreeModel
            Dim n As Node = Me
            While n.parentField IsNot Nothing
                n = n.parentField
            End While
            Return n.ownerModel
        End Function

        ''' <summary>
        ''' Tells the views showing this node to draw it again.
        ''' </summary>
        Protected Sub NotifyModel()
            Dim model As TreeModel = FindModel()
            If model IsNot Nothing Then model.OnNodeChanged(Me)
        End Sub

        Private Class NodeCollection
            Inherits Collection(Of Node)

            Private ownerField As Node

            Public Sub New(ByVal owner As Node)
                ownerField = owner
            End Sub

            Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Node)
                If item Is Nothing Then Throw New ArgumentNullException("item")
                ' A node already here stays where it is.
                If item.parentField Is ownerField Then Return
                If item.parentField IsNot Nothing Then
                    item.parentField.nodesField.Remove(item)
                End If
                item.parentField = ownerField
                MyBase.InsertItem(index, item)
                Changed()
            End Sub

            Protected Overrides Sub RemoveItem(ByVal index As Integer)
                Me(index).parentField = Nothing
                MyBase.RemoveItem(index)
                Changed()
            End Sub

            Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As Node)
                If item Is Nothing Then Throw New ArgumentNullException("item")
                If item.parentField IsNot Nothing AndAlso item.parentField IsNot ownerField Then item.parentField.nodesField.Remove(item)
                Me(index).parentField = Nothing
                item.parentField = ownerField
                MyBase.SetItem(index, item)
                Changed()
            End Sub

            Protected Overrides Sub ClearItems()
                For Each n As Node In Me
                    n.parentField = Nothing
                Next
                MyBase.ClearItems()
                Changed()
            End Sub

            Private Sub Changed()
                Dim model As TreeModel = ownerField.FindModel()
                If model IsNot Nothing Then model.OnNodesChanged(ownerField)
            End Sub
        End Class

    End Class

    ''' <summary>
    ''' A tree of Nodes under an invisible Root. Changes to any node's Nodes reach the views
    ''' that show the model.
    ''' </summary>
    Public Class TreeModel

        Private rootField As Node

        Friend Event NodesChanged(ByVal parent As Node)
        Friend Event NodeChanged(ByVal node As Node)

        Public Sub New()
            rootField = New Node
            rootField.ownerModel = Me
        End Sub

        Public ReadOnly Property Root() As Node
            Get
                Return rootField
            End Get
        End Property

        ''' <summary>
        ''' The top-level nodes (Root's children).
        ''' </summary>
        Public ReadOnly Property Nodes() As Collection(Of Node)
            Get
                Return rootField.Nodes
            End Get
        End Property

        Friend Sub OnNodesChanged(ByVal parent As Node)
            RaiseEvent NodesChanged(parent)
        End Sub

        Friend Sub OnNodeChanged(ByVal node As Node)
            RaiseEvent NodeChanged(node)
        End Sub

    End Class

End Namespace
