' Stand-in for the host program's plant-document library (TPD): profile data with their modifier tables and curves, and the sized variables built on them.
Namespace TPD

    Public Interface IProfileData
        Property Value() As Double
        Sub ClearModifiers()
        Function AddModifierTable() As ProfileDataModifierTable
        Function AddModifierCurve() As ProfileDataModifierCurve
    End Interface

    ''' <summary>
    ''' A value with the modifiers (tables and curves) that vary it.
    ''' </summary>
    <Serializable()> _
    Public Class ProfileData
        Implements IProfileData

        Private modifiers As New List(Of Object)

        Public Property Value() As Double Implements IProfileData.Value

        Public Sub ClearModifiers() Implements IProfileData.ClearModifiers
            modifiers.Clear()
        End Sub

        Public Function AddModifierTable() As ProfileDataModifierTable Implements IProfileData.AddModifierTable
            Dim table As New ProfileDataModifierTable()
            modifiers.Add(table)
            Return table
        End Function

        Public Function AddModifierCurve() As ProfileDataModifierCurve Implements IProfileData.AddModifierCurve
            Dim curve As New ProfileDataModifierCurve()
            modifiers.Add(curve)
            Return curve
        End Function

        ''' <summary>
        ''' A copy with copies of the modifiers.
        ''' </summary>
        Friend Overridable Function Copy() As ProfileData
            Dim c As ProfileData = CType(MemberwiseClone(), ProfileData)
            c.modifiers = New List(Of Object)
            For Each modifier As Object In modifiers
                Dim table As ProfileDataModifierTable = TryCast(modifier, ProfileDataModifierTable)
                If table IsNot Nothing Then
                    c.modifiers.Add(table.Copy())
                Else
                    c.modifiers.Add(CType(modifier, ProfileDataModifierCurve).Copy())
                End If
            Next
            Return c
        End Function
    End Class

    Public Interface IProfileDataModifierTable
        Property Name() As String
        Property Multiplier() As tpdProfileDataModifierMultiplier
        Sub SetVariable(ByVal index As Integer, ByVal variable As tpdProfileDataVariableType)
        Sub Clear()
        Sub AddPoint(ByVal x As Double, ByVal y As Double)
    End Interface

    ''' <summary>
    ''' A modifier given as points (x, y) over its variables.
    ''' </summary>
    <Serializable()> _
    Public Class ProfileDataModifierTable
        Implements IProfileDataModifierTable

        Private variables As New Dictionary(Of Integer, tpdProfileDataVariableType)
        Private points As New List(Of Double())

        Public Property Name() As String = "" Implements IProfileDataModifierTable.Name
        Public Property Multiplier() As tpdProfileDataModifierMultiplier Implements IProfileDataModifierTable.Multiplier

        Public Sub SetVariable(ByVal index As Integer, ByVal variable As tpdProfileDataVariableType) Implements IProfileDataModifierTable.SetVariable
            variables(index) = variable
        End Sub

        ''' <summary>
        ''' Removes all points.
        ''' </summary>
        Public Sub Clear() Implements IProfileDataModifierTable.Clear
            points.Clear()
        End Sub

        Public Sub AddPoint(ByVal x As Double, ByVal y As Double) Implements IProfileDataModifierTable.AddPoint
            points.Add(New Double() {x, y})
        End Sub

        Friend Function Copy() As ProfileDataModifierTable
            Dim c As ProfileDataModifierTable = CType(MemberwiseClone(), ProfileDataModifierTable)
            c.variables = New Dictionary(Of Integer, tpdProfileDataVariableType)(variables)
            c.points = points.Select(Function(p) CType(p.Clone(), Double())).ToList()
            Return c
        End Function
    End Class

    ''' <summary>
    ''' A modifier given as a curve of its parameters over its variables.
    ''' </summary>
    <Serializable()> _
    Public Class ProfileDataModifierCurve
        Private variables As New Dictionary(Of Integer, tpdProfileDataVariableType)
        Private parameters As New Dictionary(Of Integer, Double)

        Public Property CurveType() As tpdProfileDataCurveType
        Public Property Multiplier() As tpdProfileDataModifierMultiplier

        Public Sub SetVariable(ByVal index As Integer, ByVal variable As tpdProfileDataVariableType)
            variables(index) = variable
        End Sub

        Public Sub SetParameter(ByVal index As Integer, ByVal parameterValue As Double)
            parameters(index) = parameterValue
        End Sub

        Friend Function Copy() As ProfileDataModifierCurve
            Dim c As ProfileDataModifierCurve = CType(MemberwiseClone(), ProfileDataModifierCurve)
            c.variables = New Dictionary(Of Integer, tpdProfileDataVariableType)(variables)
            c.parameters = New Dictionary(Of Integer, Double)(parameters)
            Return c
        End Function
    End Class

    Public Interface ISizedVariable
        Inherits IProfileData
        Property [Type]() As tpdSizedVariable
        Property Method() As tpdSizeMethod
        Property SizeFraction() As Double
        Sub AddDesignCondition(ByVal condition As DesignConditionLoad)
    End Interface

    ''' <summary>
    ''' A value that is either given or sized from the design conditions added to it.
    ''' </summary>
    <Serializable()> _
    Public Class SizedVariable
        Inherits ProfileData
        Implements ISizedVariable

        Private designConditions As New List(Of DesignConditionLoad)

        Public Property [Type]() As tpdSizedVariable Implements ISizedVariable.Type
        Public Property Method() As tpdSizeMethod Implements ISizedVariable.Method
        Public Property SizeFraction() As Double = 1 Implements ISizedVariable.SizeFraction

        Public Sub AddDesignCondition(ByVal condition As DesignConditionLoad) Implements ISizedVariable.AddDesignCondition
            designConditions.Add(condition)
        End Sub

        Public Sub RemoveDesignCondition(ByVal condition As DesignConditionLoad)
            designConditions.Remove(condition)
        End Sub

        Public Function GetDesignConditionCount() As Integer
            Return designConditions.Count
        End Function

        Public Function GetDesignCondition(ByVal index As Integer) As DesignConditionLoad
            Return ItemAt(designConditions, index)
        End Function

        Friend Overrides Function Copy() As ProfileData
            Dim c As SizedVariable = CType(MyBase.Copy(), SizedVariable)
            c.designConditions = New List(Of DesignConditionLoad)(designConditions)
            Return c
        End Function
    End Class

    Public Interface ISizedFlowVariable
        Inherits IProfileData
        Property [Type]() As tpdSizedVariable
        Property Method() As tpdSizeFlowMethod
        Property SizeFraction() As Double
        Property SizeValue1() As Double
        Property SizeValue2() As Double
        Sub AddDesignCondition(ByVal condition As DesignConditionLoad)
    End Interface

    ''' <summary>
    ''' A flow rate that is either given or sized by its method from the design conditions added
    ''' to it and its two sizing values.
    ''' </summary>
    <Serializable()> _
    Public Class SizedFlowVariable
        Inherits ProfileData
        Implements ISizedFlowVariable

        Private designConditions As New List(Of DesignConditionLoad)

        Public Property [Type]() As tpdSizedVariable Implements ISizedFlowVariable.Type
        Public Property Method() As tpdSizeFlowMethod Implements ISizedFlowVariable.Method
        Public Property SizeFraction() As Double = 1 Implements ISizedFlowVariable.SizeFraction
        Public Property SizeValue1() As Double Implements ISizedFlowVariable.SizeValue1
        Public Property SizeValue2() As Double Implements ISizedFlowVariable.SizeValue2

        ''' <summary>
        ''' Nothing is kept too: it stands before the energy centre's own conditions.
        ''' </summary>
        Public Sub AddDesignCondition(ByVal condition As DesignConditionLoad) Implements ISizedFlowVariable.AddDesignCondition
            designConditions.Add(condition)
        End Sub

        Friend Overrides Function Copy() As ProfileData
            Dim c As SizedFlowVariable = CType(MyBase.Copy(), SizedFlowVariable)
            c.designConditions = New List(Of DesignConditionLoad)(designConditions)
            Return c
        End Function
    End Class

End Namespace
