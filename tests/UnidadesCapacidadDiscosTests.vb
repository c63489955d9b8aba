Imports System.Globalization
Imports WpfHash2012Gui.Util.Numeros

''' <summary>
''' The file size in the progress line of job 3.
''' </summary>
Public Class UnidadesCapacidadDiscosTests

    <Fact>
    Public Sub GetLengthSimplificadoEligeLaUnidad()
        ' en-US fixes the comma as thousands separator and the period as decimal separator in the
        ' expected strings.
        CultureInfo.CurrentCulture = New CultureInfo("en-US")

        ' 1023 stays in bytes because it is below 1024; 1536 / 1024 gives 1.50 Kb; 3 × 1024² gives
        ' 3.00 MB; a negative size is rejected.
        Assert.Equal("1,023.00 Byte", UnidadesCapacidadDiscos.GetLengthSimplificado(1023))
        Assert.Equal("1.50 Kb", UnidadesCapacidadDiscos.GetLengthSimplificado(1536))
        Assert.Equal("3.00 MB", UnidadesCapacidadDiscos.GetLengthSimplificado(3L * 1024 * 1024))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() UnidadesCapacidadDiscos.GetLengthSimplificado(-1))
    End Sub

    <Fact>
    Public Sub CalcularBitesTotalesPorUnidad()
        ' 1.5 × 1024 = 1536. ZB is 1024^7 = 2^70, which exceeds Long's 2^63 − 1 and so overflows.
        Assert.Equal(1536L, UnidadesCapacidadDiscos.CalcularBitesTotales(1.5D, EUnidadesCapacidad.Kb))
        Assert.Throws(Of OverflowException)(Function() UnidadesCapacidadDiscos.CalcularBitesTotales(1D, EUnidadesCapacidad.ZB))
    End Sub

End Class
