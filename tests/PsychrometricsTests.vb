' Rules the sizing rests on: psychrometrics and unit conversions in tpdxMisc.
<TestFixture()> _
Public Class PsychrometricsTests

    <Test()> _
    Public Sub SaturatedVapourPressureIsInKilopascals()
        ' Water boils at 100C under one standard atmosphere; at 20C the pressure is about 2.339 kPa.
        Assert.That(TPDx.tpdxMisc.SaturatedVapourPressure(100), [Is].EqualTo(101.42).Within(0.1))
        Assert.That(TPDx.tpdxMisc.SaturatedVapourPressure(20), [Is].EqualTo(2.339).Within(0.002))
    End Sub

    <Test()> _
    Public Sub HumidityRatioFromDewpoint()
        Assert.That(TPDx.tpdxMisc.HumratFromDewpoint(10), [Is].EqualTo(0.00763).Within(0.00002))
    End Sub

    <Test()> _
    Public Sub HumidityRatioStaysFiniteNearBoiling()
        Dim w As Double = TPDx.tpdxMisc.HumratFromDewpoint(100)
        Assert.That(Double.IsInfinity(w) OrElse Double.IsNaN(w), [Is].False)
        Assert.That(w, [Is].GreaterThan(0))
    End Sub

    <Test()> _
    Public Sub FahrenheitConversions()
        Assert.That(TPDx.tpdxMisc.Temperature_CfromF(212), [Is].EqualTo(100).Within(0.000001))
        Assert.That(TPDx.tpdxMisc.DeltaT_CfromF(18), [Is].EqualTo(10).Within(0.000001))
        Assert.That(TPDx.tpdxMisc.FlowPerArea_LSM2fromCFMft(1), [Is].EqualTo(5.08).Within(0.01))
    End Sub
End Class
