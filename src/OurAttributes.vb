' Supplies property-grid attributes whose display name, description and category are looked up in
' the application's resource table rather than shown literally. Each constructor passes a resource
' key to the standard base attribute. The overridden member then resolves that key through
' My.Resources.ResourceManager on every read, so the shown text follows the current UI culture.
Imports System.Resources

<AttributeUsage(AttributeTargets.All)> _
Public Class OurDisplayNameAttribute
    Inherits System.ComponentModel.DisplayNameAttribute

    Public Sub New(ByVal str As String)
        MyBase.New(str)
    End Sub

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim rm As ResourceManager
            rm = My.Resources.ResourceManager
            ' DisplayNameValue holds the key given to the constructor; if the key is absent,
            ' GetString returns Nothing and the grid gets no name.
            Return rm.GetString(Me.DisplayNameValue)
        End Get
    End Property

End Class

<AttributeUsage(AttributeTargets.All)> _
Public Class OptimiserDescriptionAttribute
    Inherits System.ComponentModel.DescriptionAttribute

    Public Sub New(ByVal str As String)
        MyBase.New(str)
    End Sub

    Public Overrides ReadOnly Property Description() As String
        Get
            Dim rm As ResourceManager
            rm = My.Resources.ResourceManager
            ' The constructor argument is ignored here: the text is always three fixed resource
            ' strings joined by line breaks, with a blank line after the first.
            Return rm.GetString("STR_DefinesHowTheMixingBoxWillOperate") + vbCrLf + vbCrLf + _
            rm.GetString("STR_FreshAirOnlyTheFreshAirRateEtc") + vbCrLf + _
            rm.GetString("STR_OptimiserFreshAirAndRecirculatedEtc")
        End Get
    End Property

End Class


<AttributeUsage(AttributeTargets.All)> _
Public Class OurDescriptionAttribute
    Inherits System.ComponentModel.DescriptionAttribute

    Public Sub New(ByVal str As String)
        MyBase.New(str)
    End Sub

    Public Overrides ReadOnly Property Description() As String
        Get
            Dim rm As ResourceManager
            rm = My.Resources.ResourceManager
            Return rm.GetString(Me.DescriptionValue)
        End Get
    End Property

End Class

<AttributeUsage(AttributeTargets.All)> _
Public Class OurCategoryAttribute
    Inherits System.ComponentModel.CategoryAttribute

    Public Sub New(ByVal str As String)
        MyBase.New(str)
    End Sub

    Protected Overrides Function GetLocalizedString(ByVal value As String) As String
        Dim rm As ResourceManager
        rm = My.Resources.ResourceManager
        Return rm.GetString(value)
    End Function

End Class
