''' <summary>
''' Wraps a fixed series of 8760 Single values together with the object, result category and fuel
''' source they belong to, plus a monitoring flag that callers such as Plantroom.RetrieveResults set
''' after construction. The three constructors accept a one-based Array, a ready Single array, or a
''' Single array to be scaled by a matching proportion array. GetAnnualValue sums all 8760 entries.
''' </summary>
Public Class ResultContainer
    Public Sub New(obj As Object, type As ResultCategoryType, src As FuelSource, vals As Array)
        objField = obj
        fuelSourceField = src
        resultTypeField = type

        Dim results(0 To 8759) As Single
        Dim temp As Single, Index As Integer = 1

        ' Copies a one-based source (indexes 1 to 8760) into a new zero-based array and turns NaN
        ' into 0. So vals(1) lands in results(0), and a NaN at vals(5) becomes 0 at results(4).
        Do
            temp = vals(Index)
            If Single.IsNaN(temp) Then temp = 0
            results(Index - 1) = temp
            Index = Index + 1
        Loop Until Index = 8760 + 1

        Me.valuesField = results
    End Sub

    Public Sub New(obj As Object, type As ResultCategoryType, src As FuelSource, vals As Single())
        objField = obj
        fuelSourceField = src
        resultTypeField = type
        ' The array is stored as given, with no copy, no NaN clean-up and no length check.
        valuesField = vals
    End Sub

    Public Sub New(obj As Object, type As ResultCategoryType, src As FuelSource, vals As Single(), prop As Single())
        objField = obj
        fuelSourceField = src
        resultTypeField = type

        For Index As Integer = 0 To 8759
            ' Scales the caller's array in place and then keeps that same array, so the caller
            ' sees the scaled values: 10 with a proportion of 0.25 becomes 2.5. Both arrays need
            ' at least 8760 entries.
            vals(Index) = vals(Index) * prop(Index)
        Next

        valuesField = vals
    End Sub

    Private bruklHVACMonitoringField As Boolean
    Public Property BRUKL_HVACMonitoring As Boolean
        Get
            Return Me.bruklHVACMonitoringField
        End Get
        Set(value As Boolean)
            Me.bruklHVACMonitoringField = value
        End Set
    End Property

    Private objField As Object
    Public Property Obj As Object
        Get
            Return objField
        End Get
        Set(value As Object)
            objField = value
        End Set
    End Property

    Private resultTypeField As ResultCategoryType
    Public Property Type As ResultCategoryType
        Get
            Return resultTypeField
        End Get
        Set(value As ResultCategoryType)
            resultTypeField = value
        End Set
    End Property

    Private fuelSourceField As FuelSource
    Public Property FuelSource As FuelSource
        Get
            Return fuelSourceField
        End Get
        Set(value As FuelSource)
            fuelSourceField = value
        End Set
    End Property

    Private valuesField() As Single
    Public Property Values As Single()
        Get
            Return Me.valuesField
        End Get
        Set(value As Single())
            Me.valuesField = value
        End Set
    End Property

    Public Function GetAnnualValue() As Single
        Dim tempVal As Single = 0.0!

        For Index As Integer = 0 To 8759
            ' Reads exactly 8760 entries, so a shorter Values array throws and anything past index
            ' 8759 is ignored.
            tempVal += valuesField(Index)
        Next

        GetAnnualValue = tempVal
    End Function

End Class
