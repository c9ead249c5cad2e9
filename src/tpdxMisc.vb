''' <summary>
''' Psychrometric helpers and Fahrenheit or imperial-to-SI conversions: HumratFromDewpoint takes the
''' saturation pressure at the dewpoint from SaturatedVapourPressure and compares it with the shared
''' PATMOS, which any caller can reassign.
''' </summary>
Module tpdxMisc
    ''' <summary>
    ''' Atmospheric pressure in kPa, the same unit SaturatedVapourPressure returns.
    ''' </summary>
    Public PATMOS As Double = 101.325

    Function HumratFromDewpoint(ByVal dewpoint As Double) As Double
        'humratFromDewpoint : humidity ratio from dewpoint temp
        Dim Pw As Double = SaturatedVapourPressure(dewpoint)
        Dim denominator As Double = PATMOS - Pw

        ' Keeps the ratio finite and positive when Pw nears or exceeds PATMOS, near 100C at this
        ' pressure.
        If denominator < 0.01 Then denominator = 0.01
        Return 0.62197 * Pw / denominator
    End Function
    Function SaturatedVapourPressure(ByVal temp As Double) As Double
        'saturatePressureFromTempC : saturate vapor pressure from dry bulb temp
        'valid for 0C < t < 100C
        'returns kPa
        Dim A As Double = -5800.2206
        Dim B As Double = 1.3914993
        Dim C As Double = -4.8640239 / 100.0
        Dim D As Double = 4.1764678 / 100000.0
        Dim E As Double = -1.4452093 / 100000000.0
        Dim F As Double = 6.5459673

        ' The fit works in kelvin; its exponential gives Pa, which the 0.001 factor turns into
        ' kPa.
        Dim t As Double = temp + 273.15
        Dim lnPWs As Double = A / t + B + t * (C + t * (D + E * t)) + F * Math.Log(t)
        Return 0.001 * Math.Exp(lnPWs)
    End Function
    Function Temperature_CfromF(ByVal FTemp As Double) As Double
        'DegC = (DegF -32)/1.8
        Return (FTemp - 32) * (1 / 1.8)
    End Function
    Function DeltaT_CfromF(ByVal FDT As Double) As Double
        'DeltaT_C = DeltaT_F/1.8
        Return FDT * (1 / 1.8)
    End Function
    Function FlowPerArea_LSM2fromCFMft(ByVal cfmft As Double) As Double
        ' 1 cfm is 0.4719 L/s and 1 ft² is 0.0929 m², so 0.4719 / 0.0929 gives about 5.08.
        return cfmft * 5.08
    End Function
End Module
