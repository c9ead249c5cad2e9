''' <summary>
''' Tree row for one point of an efficiency profile, edited in place in the profile editors' point
''' tables (columns X and Y). The row keeps the point in Tag as well, and editors read the row back
''' from the selected tree node's Tag.
''' </summary>
Public Class EfficiencyNode
    Inherits EDSL.Controls.Tree.Node

    Protected effPointField As ProfilePoint
    Protected xField As Double
    Protected yField As Double

    Public Sub New(ByVal pt As ProfilePoint)
        effPointField = pt
        xField = pt.X
        yField = pt.Y
        Me.Tag = pt
    End Sub

    ''' <summary>
    ''' The profile point this row shows.
    ''' </summary>
    Public ReadOnly Property ThePoint() As ProfilePoint
        Get
            Return effPointField
        End Get
    End Property

    ''' <summary>
    ''' Text that does not parse as a number leaves the point unchanged.
    ''' </summary>
    Public Overridable Property X() As String
        Get
            Return xField.ToString
        End Get
        Set(ByVal value As String)
            Dim d As Double
            If Double.TryParse(value, d) Then
                effPointField.X = d
                xField = effPointField.X
            End If
        End Set
    End Property

    Public Overridable Property Y() As String
        Get
            Return yField.ToString
        End Get
        Set(ByVal value As String)
            Dim d As Double
            If Double.TryParse(value, d) Then
                effPointField.Y = d
                yField = effPointField.Y
            End If
        End Set
    End Property

End Class
