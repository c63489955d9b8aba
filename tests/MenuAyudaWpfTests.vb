Imports WpfHash2012Gui.Util.Ayuda

''' <summary>
''' Job 14: the text of the About window.
''' </summary>
Public Class MenuAyudaWpfTests

    <Fact>
    Public Sub ToInformeAcercaDeTieneTituloYVersion()
        Dim informe = MenuAyudaWpf.ToInformeAcercaDe()

        Assert.Contains("Title.......:  [WpfHash2012Gui]", informe)
        Assert.Matches("Version\.+: +\[V\.: \d+\.\d+\.\d+\.\d+\]", informe)
    End Sub

End Class
