' Stand-in for the host program's plant-document library (TPD): system and plant controllers with their control and sensor arcs, the calendar's day types and schedules.
Namespace TPD

    Public Interface IController
        Property Name() As String
        Property ControlType() As tpdControlType
        Property SensorType() As tpdSensorType
        Property SensorPresetType() As tpdSensorPresetType
        Property Band() As Double
        Property Gradient() As Double
        Property Max() As Double
        Property Min() As Double
        Property Setpoint() As Double
        Property SensorArc1() As SensorArc
        Property SensorArc2() As SensorArc
        Sub SetPosition(ByVal x As Integer, ByVal y As Integer)
        Function AddControlArc(ByVal component As Object) As ControlArc
        Function AddChainArc(ByVal controller As Controller) As ControlArc
        Function AddSensorArc(ByVal duct As Object) As SensorArc
        Function AddSensorArcToComponent(ByVal component As Object, ByVal port As Integer) As SensorArc
        Sub AddDayType(ByVal dayType As PlantDayType)
    End Interface

    ''' <summary>
    ''' An air-system controller: the arcs it drives and senses, its settings and day types.
    ''' </summary>
    <Serializable()> _
    Public Class Controller
        Implements IController

        Private position As Global.System.Drawing.Point
        Private ReadOnly controlArcs As New List(Of ControlArc)
        Private ReadOnly sensorArcs As New List(Of SensorArc)
        Private ReadOnly dayTypes As New List(Of PlantDayType)

        Public Property Name() As String = "" Implements IController.Name
        Public Property ControlType() As tpdControlType Implements IController.ControlType
        Public Property SensorType() As tpdSensorType Implements IController.SensorType
        Public Property SensorPresetType() As tpdSensorPresetType Implements IController.SensorPresetType
        Public Property Band() As Double Implements IController.Band
        Public Property Gradient() As Double Implements IController.Gradient
        Public Property Max() As Double Implements IController.Max
        Public Property Min() As Double Implements IController.Min
        Public Property Setpoint() As Double Implements IController.Setpoint
        Public Property SensorArc1() As SensorArc Implements IController.SensorArc1
        Public Property SensorArc2() As SensorArc Implements IController.SensorArc2

        Public Sub SetPosition(ByVal x As Integer, ByVal y As Integer) Implements IController.SetPosition
            ' The position is only stored, and nothing in this stub reads it back, whereas the
            ' real library uses it to place the controller on the plantroom schematic.
            position = New Global.System.Drawing.Point(x, y)
        End Sub

        ''' <summary>
        ''' An arc from this controller to the component it drives.
        ''' </summary>
        Public Function AddControlArc(ByVal component As Object) As ControlArc Implements IController.AddControlArc
            Return AddTo(controlArcs, New ControlArc(component))
        End Function

        ''' <summary>
        ''' An arc from this controller to a controller it feeds.
        ''' </summary>
        Public Function AddChainArc(ByVal controller As Controller) As ControlArc Implements IController.AddChainArc
            Return AddTo(controlArcs, New ControlArc(controller))
        End Function

        ''' <summary>
        ''' An arc sensing a duct.
        ''' </summary>
        Public Function AddSensorArc(ByVal duct As Object) As SensorArc Implements IController.AddSensorArc
            Return AddTo(sensorArcs, New SensorArc(duct, 0))
        End Function

        ''' <summary>
        ''' An arc sensing a port of a component.
        ''' </summary>
        Public Function AddSensorArcToComponent(ByVal component As Object, ByVal port As Integer) As SensorArc Implements IController.AddSensorArcToComponent
            Return AddTo(sensorArcs, New SensorArc(component, port))
        End Function

        Public Sub AddDayType(ByVal dayType As PlantDayType) Implements IController.AddDayType
            If Not dayTypes.Contains(dayType) Then dayTypes.Add(dayType)
        End Sub
    End Class

    Public Interface IControlArc
        Sub AddNode(ByVal x As Integer, ByVal y As Integer)
    End Interface

    <Serializable()> _
    Public Class ControlArc
        Implements IControlArc

        Private ReadOnly target As Object
        Private ReadOnly nodes As New List(Of Global.System.Drawing.Point)

        Friend Sub New(ByVal controlled As Object)
            target = controlled
        End Sub

        Public Property ControlPort() As Integer

        Public Sub AddNode(ByVal x As Integer, ByVal y As Integer) Implements IControlArc.AddNode
            nodes.Add(New Global.System.Drawing.Point(x, y))
        End Sub
    End Class

    Public Interface ISensorArc
        Sub AddNode(ByVal x As Integer, ByVal y As Integer)
    End Interface

    <Serializable()> _
    Public Class SensorArc
        Implements ISensorArc

        Private ReadOnly target As Object
        Private ReadOnly nodes As New List(Of Global.System.Drawing.Point)

        Friend Sub New(ByVal sensed As Object, ByVal port As Integer)
            target = sensed
            SensorPort = port
        End Sub

        Public Property SensorPort() As Integer

        Public Sub AddNode(ByVal x As Integer, ByVal y As Integer) Implements ISensorArc.AddNode
            nodes.Add(New Global.System.Drawing.Point(x, y))
        End Sub
    End Class

    ''' <summary>
    ''' A plantroom controller: the arcs it drives and senses, its settings and day types.
    ''' </summary>
    <Serializable()> _
    Public Class PlantController
        Private position As Global.System.Drawing.Point
        Private ReadOnly controlArcs As New List(Of PlantControlArc)
        Private ReadOnly sensorArcs As New List(Of PlantSensorArc)
        Private ReadOnly dayTypes As New List(Of PlantDayType)

        Public Property ControlType() As tpdControlType
        Public Property SensorType() As tpdSensorType
        Public Property Band() As Double
        Public Property Gradient() As Double
        Public Property Max() As Double
        Public Property Min() As Double
        Public Property Setpoint() As Double
        Public Property SensorArc1() As PlantSensorArc
        Public Property SensorArc2() As PlantSensorArc

        Public Sub SetPosition(ByVal x As Integer, ByVal y As Integer)
            position = New Global.System.Drawing.Point(x, y)
        End Sub

        Public Function AddControlArc(ByVal component As Object) As PlantControlArc
            Return AddTo(controlArcs, New PlantControlArc(component))
        End Function

        Public Function AddChainArc(ByVal controller As PlantController) As PlantControlArc
            Return AddTo(controlArcs, New PlantControlArc(controller))
        End Function

        ''' <summary>
        ''' An arc sensing a pipe.
        ''' </summary>
        Public Function AddSensorArc(ByVal pipe As Object) As PlantSensorArc
            Return AddTo(sensorArcs, New PlantSensorArc(pipe, 0))
        End Function

        Public Function AddSensorArcToComponent(ByVal component As Object, ByVal port As Integer) As PlantSensorArc
            Return AddTo(sensorArcs, New PlantSensorArc(component, port))
        End Function

        Public Sub AddDayType(ByVal dayType As PlantDayType)
            If Not dayTypes.Contains(dayType) Then dayTypes.Add(dayType)
        End Sub
    End Class

    <Serializable()> _
    Public Class PlantControlArc
        Private ReadOnly target As Object

        Friend Sub New(ByVal controlled As Object)
            target = controlled
        End Sub
    End Class

    <Serializable()> _
    Public Class PlantSensorArc
        Private ReadOnly target As Object
        Private ReadOnly port As Integer

        Friend Sub New(ByVal sensed As Object, ByVal sensedPort As Integer)
            target = sensed
            port = sensedPort
        End Sub
    End Class

    Public Interface IPlantCalendar
        Function GetDayTypeCount() As Integer
        Function GetDayType(ByVal index As Integer) As PlantDayType
    End Interface

    ''' <summary>
    ''' The energy centre's calendar and its day types.
    ''' </summary>
    <Serializable()> _
    Public Class PlantCalendar
        Implements IPlantCalendar

        Private ReadOnly dayTypes As New List(Of PlantDayType)

        Public Function GetDayTypeCount() As Integer Implements IPlantCalendar.GetDayTypeCount
            Return dayTypes.Count
        End Function

        Public Function GetDayType(ByVal index As Integer) As PlantDayType Implements IPlantCalendar.GetDayType
            Return ItemAt(dayTypes, index)
        End Function
    End Class

    <Serializable()> _
    Public Class PlantDayType
    End Class

    ''' <summary>
    ''' A schedule of the energy centre. Its hourly profile is on (1) for every hour of the day
    ''' until values are given.
    ''' </summary>
    <Serializable()> _
    Public Class PlantSchedule
        Private ReadOnly scheduleType As tpdScheduleType
        Private ReadOnly hourValues() As Double = Enumerable.Repeat(1.0, 24).ToArray()

        Friend Sub New(ByVal type As tpdScheduleType)
            scheduleType = type
        End Sub

        Public Property Name() As String = ""
        Public Property FunctionType() As tpdScheduleFunctionType
        Public Property FunctionLoads() As tpdScheduleLoads

        ''' <summary>
        ''' Hours the schedule is on in month 1 to 12 of a 365-day year.
        ''' </summary>
        Public Function GetNumMonthlyOperableHours(ByVal month As Integer) As Integer
            Dim hoursPerDay As Integer = hourValues.Count(Function(v) v > 0)
            Return DateTime.DaysInMonth(2001, month) * hoursPerDay
        End Function
    End Class

End Namespace
