' Stand-in for the host program's unit converter (TasConv): turns stored SI values into metric display text and parses it back, for every quantity the plug-in passes.
Imports System.Globalization

Namespace TasConv

    ''' <summary>
    ''' Every method takes a quantity code (a number, or a member of one of the enums below, which
    ''' all share the same codes). The two trailing arguments are a rounding and a target unit:
    ''' rounding -1 keeps every digit, 0 rounds to the quantity's own number of decimals and a
    ''' positive number rounds to that many decimals; unit -1 gives the result in the display unit
    ''' (the input being in the stored unit), unit 0 gives it in the stored unit (the input being in
    ''' the display unit).
    ''' </summary>
    Public Interface ITasConverter
        Function GetStringByValue(ByVal value As Double, ByVal quantity As Integer, Optional ByVal rounding As Integer = 0, Optional ByVal unit As Integer = -1) As String
        Function GetValueByString(ByVal text As String, ByVal quantity As Integer, Optional ByVal rounding As Integer = -1, Optional ByVal unit As Integer = 0) As Double
        Function GetValueByValue(ByVal value As Double, ByVal quantity As Integer, Optional ByVal rounding As Integer = 0, Optional ByVal unit As Integer = -1) As Double
        Function GetUnitMeasure(ByVal quantity As Integer, Optional ByVal unit As Integer = -1) As Integer
        Function GetUnitString(ByVal measure As Integer) As String
    End Interface

    Public Interface TasConverter
        Inherits ITasConverter
    End Interface

    Public Class TasConverterClass
        Implements TasConverter

        ''' <summary>Formats a value, e.g. 5000 W of quantity 51 as "5.00" (kW).</summary>
        Public Function GetStringByValue(ByVal value As Double, ByVal quantity As Integer, Optional ByVal rounding As Integer = 0, Optional ByVal unit As Integer = -1) As String Implements ITasConverter.GetStringByValue
            Dim q As QuantityInfo = QuantityInfo.Find(quantity)
            If Not Exact(value) Then
                ' Infinite, not-a-number or beyond Decimal's range (a flow per area of no area, say).
                Return q.Convert(value, unit).ToString(If(rounding < 0, "R", "F" & Places(q, rounding).ToString), CultureInfo.CurrentCulture)
            End If
            Dim d As Decimal = Round(q.Convert(CDec(value), unit), q, rounding)
            If rounding < 0 Then Return d.ToString("0.############################", CultureInfo.CurrentCulture)
            Return d.ToString("F" & Places(q, rounding).ToString, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>
        ''' Parses a number written in the current culture, optionally followed by the unit it is
        ''' written in, e.g. "5.00" or "5.00 kW" of quantity 51 gives 5000 (W). Text that is not a
        ''' number (a grid list's "Sized" or "Value", which setters parse before testing) reads as 0.
        ''' </summary>
        Public Function GetValueByString(ByVal text As String, ByVal quantity As Integer, Optional ByVal rounding As Integer = -1, Optional ByVal unit As Integer = 0) As Double Implements ITasConverter.GetValueByString
            Dim q As QuantityInfo = QuantityInfo.Find(quantity)
            Dim s As String = If(text, "").Trim()
            Dim written As String = Units(q.UnitIn(Source(unit))).Text
            If written <> "" AndAlso s.EndsWith(written, StringComparison.OrdinalIgnoreCase) Then
                s = s.Substring(0, s.Length - written.Length).TrimEnd()
            End If
            Dim d As Decimal
            If Not Decimal.TryParse(s, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, d) Then d = 0
            Return CDbl(Round(q.Convert(d, unit), q, rounding))
        End Function

        ''' <summary>Converts a number between the stored and the display unit.</summary>
        Public Function GetValueByValue(ByVal value As Double, ByVal quantity As Integer, Optional ByVal rounding As Integer = 0, Optional ByVal unit As Integer = -1) As Double Implements ITasConverter.GetValueByValue
            Dim q As QuantityInfo = QuantityInfo.Find(quantity)
            If Not Exact(value) Then Return q.Convert(value, unit)
            Return CDbl(Round(q.Convert(CDec(value), unit), q, rounding))
        End Function

        ''' <summary>The unit a quantity is shown in (unit -1) or stored in (unit 0).</summary>
        Public Function GetUnitMeasure(ByVal quantity As Integer, Optional ByVal unit As Integer = -1) As Integer Implements ITasConverter.GetUnitMeasure
            Return QuantityInfo.Find(quantity).UnitIn(unit)
        End Function

        ''' <summary>The text of a unit from GetUnitMeasure, e.g. "kW".</summary>
        Public Function GetUnitString(ByVal measure As Integer) As String Implements ITasConverter.GetUnitString
            Return Units(measure).Text
        End Function

        ''' <summary>True when the value converts to Decimal, which keeps decimal digits exact.</summary>
        Private Shared Function Exact(ByVal value As Double) As Boolean
            Return Not Double.IsNaN(value) AndAlso Math.Abs(value) < 1.0E+25
        End Function

        Private Shared Function Places(ByVal q As QuantityInfo, ByVal rounding As Integer) As Integer
            If rounding = 0 Then Return q.Decimals
            Return rounding
        End Function

        Private Shared Function Round(ByVal d As Decimal, ByVal q As QuantityInfo, ByVal rounding As Integer) As Decimal
            If rounding < 0 Then Return d
            Return Math.Round(d, Places(q, rounding), MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>The unit the input of a conversion is in: the other one of the target.</summary>
        Private Shared Function Source(ByVal unit As Integer) As Integer
            Return If(QuantityInfo.Target(unit) = -1, 0, -1)
        End Function

        Private Shared Function Units(ByVal measure As Integer) As UnitInfo
            If Not UnitInfo.All.ContainsKey(measure) Then Throw New ArgumentOutOfRangeException("measure", measure, "Unknown unit measure.")
            Return UnitInfo.All(measure)
        End Function
    End Class

    ''' <summary>A unit a value can be stored or shown in.</summary>
    Friend Class UnitInfo
        Friend ReadOnly Text As String

        Private Sub New(ByVal unitText As String)
            Text = unitText
        End Sub

        Friend Const None As Integer = 1
        Friend Const Metre As Integer = 2
        Friend Const Millimetre As Integer = 3
        Friend Const Celsius As Integer = 4
        Friend Const Kelvin As Integer = 5
        Friend Const MetrePerSecond As Integer = 6
        Friend Const Watt As Integer = 7
        Friend Const Kilowatt As Integer = 8
        Friend Const WattPerSquareMetre As Integer = 9
        Friend Const SquareMetre As Integer = 10
        Friend Const CubicMetre As Integer = 11
        Friend Const Litre As Integer = 12
        Friend Const LitrePerSecond As Integer = 13
        Friend Const LitrePerSecondSquareMetre As Integer = 14
        Friend Const WattPerSquareMetreKelvin As Integer = 15
        Friend Const WattPerSquareMetreKelvin2 As Integer = 16
        Friend Const WattPerLitrePerSecond As Integer = 17
        Friend Const WattPerMetreKelvin As Integer = 18
        Friend Const KilogramPerCubicMetre As Integer = 19
        Friend Const JoulePerKilogramKelvin As Integer = 20
        Friend Const KilojoulePerKilogramKelvin As Integer = 21
        Friend Const Percent As Integer = 22
        Friend Const AirChangesPerHour As Integer = 23
        Friend Const Degree As Integer = 24

        Friend Shared ReadOnly All As New Dictionary(Of Integer, UnitInfo) From {
            {None, New UnitInfo("")},
            {Metre, New UnitInfo("m")},
            {Millimetre, New UnitInfo("mm")},
            {Celsius, New UnitInfo("°C")},
            {Kelvin, New UnitInfo("K")},
            {MetrePerSecond, New UnitInfo("m/s")},
            {Watt, New UnitInfo("W")},
            {Kilowatt, New UnitInfo("kW")},
            {WattPerSquareMetre, New UnitInfo("W/m²")},
            {SquareMetre, New UnitInfo("m²")},
            {CubicMetre, New UnitInfo("m³")},
            {Litre, New UnitInfo("l")},
            {LitrePerSecond, New UnitInfo("l/s")},
            {LitrePerSecondSquareMetre, New UnitInfo("l/s·m²")},
            {WattPerSquareMetreKelvin, New UnitInfo("W/m²K")},
            {WattPerSquareMetreKelvin2, New UnitInfo("W/m²K²")},
            {WattPerLitrePerSecond, New UnitInfo("W/(l/s)")},
            {WattPerMetreKelvin, New UnitInfo("W/mK")},
            {KilogramPerCubicMetre, New UnitInfo("kg/m³")},
            {JoulePerKilogramKelvin, New UnitInfo("J/kgK")},
            {KilojoulePerKilogramKelvin, New UnitInfo("kJ/kgK")},
            {Percent, New UnitInfo("%")},
            {AirChangesPerHour, New UnitInfo("ach")},
            {Degree, New UnitInfo("°")}}
    End Class

    ''' <summary>
    ''' A quantity: the unit its value is stored in, the unit it is shown in, how many display units
    ''' make one stored unit, and how many decimals it is shown with.
    ''' </summary>
    Friend Class QuantityInfo
        Friend ReadOnly Stored As Integer
        Friend ReadOnly Shown As Integer
        Friend ReadOnly Factor As Decimal
        Friend ReadOnly Decimals As Integer

        Private Sub New(ByVal storedUnit As Integer, ByVal shownUnit As Integer, ByVal shownPerStored As Decimal, ByVal places As Integer)
            Stored = storedUnit
            Shown = shownUnit
            Factor = shownPerStored
            Decimals = places
        End Sub

        ''' <summary>-1 for the display unit, 0 for the stored unit.</summary>
        Friend Shared Function Target(ByVal unit As Integer) As Integer
            If unit <> -1 AndAlso unit <> 0 Then Throw New ArgumentOutOfRangeException("unit", unit, "Use -1 for the display unit or 0 for the stored unit.")
            Return unit
        End Function

        Friend Function UnitIn(ByVal unit As Integer) As Integer
            Return If(Target(unit) = -1, Shown, Stored)
        End Function

        ''' <summary>Converts into the target unit from the other one.</summary>
        Friend Function Convert(ByVal d As Decimal, ByVal unit As Integer) As Decimal
            If Target(unit) = -1 Then Return d * Factor
            Return d / Factor
        End Function

        Friend Function Convert(ByVal d As Double, ByVal unit As Integer) As Double
            If Target(unit) = -1 Then Return d * CDbl(Factor)
            Return d / CDbl(Factor)
        End Function

        Friend Shared Function Find(ByVal code As Integer) As QuantityInfo
            If Not All.ContainsKey(code) Then Throw New ArgumentOutOfRangeException("quantity", code, "Unknown quantity.")
            Return All(code)
        End Function

        Private Shared ReadOnly All As New Dictionary(Of Integer, QuantityInfo) From {
            {0, New QuantityInfo(UnitInfo.None, UnitInfo.None, 1D, 2)},
            {11, New QuantityInfo(UnitInfo.Metre, UnitInfo.Metre, 1D, 3)},
            {12, New QuantityInfo(UnitInfo.Metre, UnitInfo.Metre, 1D, 2)},
            {13, New QuantityInfo(UnitInfo.Millimetre, UnitInfo.Millimetre, 1D, 1)},
            {21, New QuantityInfo(UnitInfo.Celsius, UnitInfo.Celsius, 1D, 1)},
            {22, New QuantityInfo(UnitInfo.Kelvin, UnitInfo.Kelvin, 1D, 1)},
            {32, New QuantityInfo(UnitInfo.MetrePerSecond, UnitInfo.MetrePerSecond, 1D, 1)},
            {51, New QuantityInfo(UnitInfo.Watt, UnitInfo.Kilowatt, 0.001D, 2)},
            {71, New QuantityInfo(UnitInfo.WattPerSquareMetre, UnitInfo.WattPerSquareMetre, 1D, 0)},
            {81, New QuantityInfo(UnitInfo.SquareMetre, UnitInfo.SquareMetre, 1D, 2)},
            {91, New QuantityInfo(UnitInfo.CubicMetre, UnitInfo.CubicMetre, 1D, 2)},
            {92, New QuantityInfo(UnitInfo.Litre, UnitInfo.Litre, 1D, 1)},
            {104, New QuantityInfo(UnitInfo.LitrePerSecondSquareMetre, UnitInfo.LitrePerSecondSquareMetre, 1D, 2)},
            {131, New QuantityInfo(UnitInfo.WattPerSquareMetreKelvin, UnitInfo.WattPerSquareMetreKelvin, 1D, 2)},
            {132, New QuantityInfo(UnitInfo.WattPerMetreKelvin, UnitInfo.WattPerMetreKelvin, 1D, 3)},
            {133, New QuantityInfo(UnitInfo.JoulePerKilogramKelvin, UnitInfo.KilojoulePerKilogramKelvin, 0.001D, 3)},
            {135, New QuantityInfo(UnitInfo.WattPerSquareMetreKelvin2, UnitInfo.WattPerSquareMetreKelvin2, 1D, 4)},
            {151, New QuantityInfo(UnitInfo.WattPerLitrePerSecond, UnitInfo.WattPerLitrePerSecond, 1D, 2)},
            {153, New QuantityInfo(UnitInfo.LitrePerSecond, UnitInfo.LitrePerSecond, 1D, 1)},
            {161, New QuantityInfo(UnitInfo.WattPerMetreKelvin, UnitInfo.WattPerMetreKelvin, 1D, 3)},
            {171, New QuantityInfo(UnitInfo.KilogramPerCubicMetre, UnitInfo.KilogramPerCubicMetre, 1D, 0)},
            {181, New QuantityInfo(UnitInfo.JoulePerKilogramKelvin, UnitInfo.KilojoulePerKilogramKelvin, 0.001D, 3)},
            {201, New QuantityInfo(UnitInfo.None, UnitInfo.None, 1D, 2)},
            {202, New QuantityInfo(UnitInfo.Percent, UnitInfo.Percent, 1D, 0)},
            {212, New QuantityInfo(UnitInfo.AirChangesPerHour, UnitInfo.AirChangesPerHour, 1D, 2)},
            {213, New QuantityInfo(UnitInfo.None, UnitInfo.Percent, 100D, 1)},
            {221, New QuantityInfo(UnitInfo.Degree, UnitInfo.Degree, 1D, 1)}}
    End Class

    ' The quantity codes under the names the plug-in's files use for them.

    Public Enum TasQuantity
        ePipeLength = 12
        ePercent = 202
    End Enum

    Public Enum Quantities
        length = 11
        length_small = 13
        vol = 92
        thermal_conductivity = 161
        density = 171
        specific_energy_K = 181
    End Enum

    Public Enum UnitTypes
        l = 12
    End Enum

    Public Enum tpdUnits
        tpdM2 = 81
        tpdM3 = 91
    End Enum

    Public Enum Conv
        Empty = 0
        DeltaTemperature = 21
        DeltaTemperatureInt = 22
        FlowPerArea = 104
        Flow = 153
        Percent = 213
    End Enum

    Public Enum cEnUnits
        UN_IRRADIANCE = 71
    End Enum

    Public Enum Prop
        HCIR_Length = 12
    End Enum

    ''' <summary>The rounding argument: Default rounds to the quantity's decimals, None keeps every digit.</summary>
    Public Enum RoundTo
        None = -1
        [Default] = 0
    End Enum

End Namespace
