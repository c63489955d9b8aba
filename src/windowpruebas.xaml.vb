' Clicking the button passes a hash method value through a converter and back, then stops in the
' debugger.
Imports WpfHash2012Gui.Util.Criptografia
Public Class WindowPruebas


    Private Sub Button1_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button1.Click
        Dim test = HashMetodosE.Sha256Hash
        Dim convertidor = New HashMetodosEToStringConverter()
        Dim resultado = convertidor.Convert(test)
        ' The added "q" gives ConvertBack a value that Convert did not produce.
        test = convertidor.ConvertBack(resultado + "q")
        Stop
    End Sub
End Class
