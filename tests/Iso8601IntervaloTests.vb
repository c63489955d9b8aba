Imports System.Globalization
Imports WpfHash2012Gui.Util.Fechas

''' <summary>
''' The calculation time in the report of job 6.
''' </summary>
Public Class Iso8601IntervaloTests

    ''' <summary>
    ''' Fixed instant with Kind Utc, so the time-zone test can tell whether copying shifts it.
    ''' </summary>
    Private Shared ReadOnly Inicio As New DateTime(2024, 1, 1, 10, 0, 0, DateTimeKind.Utc)

    <Fact>
    Public Sub DuracionEsFinalMenosInicio()
        Dim intervalo As New Iso8601Intervalo()
        intervalo.FechaInicio = Inicio
        intervalo.FechaFinal = Inicio.AddMinutes(90)

        Assert.Equal(TimeSpan.FromMinutes(90), intervalo.Duracion)
    End Sub

    ''' <summary>
    ''' Days are shown as two digits with "dia" or "dias", padded to the same width, or as blanks
    ''' when there are none. Milliseconds follow a comma: for example, 1.02:03:04.005 gives "01 dia
    ''' 02:03:04,005 ".
    ''' </summary>
    <Theory>
    <InlineData("0.01:30:00.250", "        01:30:00,250 ")>
    <InlineData("1.02:03:04.005", "01 dia  02:03:04,005 ")>
    <InlineData("2.02:03:04.005", "02 dias 02:03:04,005 ")>
    Public Sub WriteDuracionProcesoToStringSegunLosDias(duracion As String, esperado As String)
        ' en-US uses a period as its decimal separator, so the expected comma shows the format
        ' does not take it from the current culture.
        CultureInfo.CurrentCulture = New CultureInfo("en-US")
        Dim intervalo As New Iso8601Intervalo(Inicio, TimeSpan.Parse(duracion, CultureInfo.InvariantCulture))

        Assert.Equal(esperado, intervalo.WriteDuracionProcesoToString())
    End Sub

    <Fact>
    Public Sub SoloLecturaRechazaUnSegundoInicio()
        ' True makes the interval read-only: the first assignment of the start is accepted, and a
        ' second one throws and keeps the first value.
        Dim intervalo As New Iso8601Intervalo(True)
        intervalo.FechaInicio = Inicio

        Assert.Throws(Of NotSupportedException)(Sub() intervalo.FechaInicio = Inicio.AddHours(1))
        Assert.Equal(Inicio, intervalo.FechaInicio)
    End Sub

    <Fact>
    Public Sub CopiarInicioYFinalFueraDeUtcNoDesplazaElMomento()
        Dim zonaOriginal = Environment.GetEnvironmentVariable("TZ")
        Try
            ' On Unix-like systems TZ sets the local zone; ClearCachedData makes TimeZoneInfo
            ' reread it. The Finally block restores both.
            Environment.SetEnvironmentVariable("TZ", "Asia/Tokyo")
            TimeZoneInfo.ClearCachedData()
            Dim origen As New Iso8601Intervalo(Inicio, Inicio.AddHours(2))

            ' A copy taken through the constructor must keep the same instants; a mistaken local
            ' conversion would move them by the zone's nine-hour offset.
            Dim copia As New Iso8601Intervalo(origen.FechaInicio, origen.FechaFinal)

            Assert.Equal(Inicio, copia.FechaInicio)
            Assert.Equal(Inicio.AddHours(2), copia.FechaFinal)
        Finally
            Environment.SetEnvironmentVariable("TZ", zonaOriginal)
            TimeZoneInfo.ClearCachedData()
        End Try
    End Sub

    <Fact>
    Public Sub InicioYFinalInvertidosSeIntercambian()
        ' Passing the end before the start swaps them, so FechaInicio is always the earlier one.
        Dim intervalo As New Iso8601Intervalo(Inicio.AddHours(2), Inicio)

        Assert.Equal(Inicio, intervalo.FechaInicio)
        Assert.Equal(Inicio.AddHours(2), intervalo.FechaFinal)
    End Sub

End Class
