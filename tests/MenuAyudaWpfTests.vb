Imports WpfHash2012Gui.Util.Ayuda
Imports WpfHash2012Gui.Util.Ensamblado

''' <summary>
''' Jobs 13 and 14: the program's title and version in the bug report and the About window.
''' </summary>
Public Class MenuAyudaWpfTests

    <Fact>
    Public Sub ToInformeAcercaDeTieneTituloYVersion()
        Dim informe = MenuAyudaWpf.ToInformeAcercaDe()

        ' The title line has fixed dot padding and a bracketed value; the version has four numeric
        ' parts after "V.: ".
        Assert.Contains("Title.......:  [WpfHash2012Gui]", informe)
        Assert.Matches("Version\.+: +\[V\.: \d+\.\d+\.\d+\.\d+\]", informe)
    End Sub

    <Fact>
    Public Sub InformarDeUnBugLlevaLaVersionDeDosCifras()
        Using informe As New WrapperAccesoAssemblyInfo
            ' The bug report uses only major and minor.
            Assert.Matches("^V\.: \d+\.\d+$", informe.ToStringVersionDosCifras)
        End Using
    End Sub

    <Fact>
    Public Sub WrapperVersionInfoLlevaLasPartesNegativasACero()
        Using version As New WrapperVersionInfo(2, -1, 3, -4)
            Assert.Equal("V.: 2.0.3.0", version.ToStringVersionCuatroCifras)
            Assert.Equal("V.: 2.0", version.ToStringVersionDosCifras)
        End Using
    End Sub

End Class
