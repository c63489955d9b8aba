Imports WpfHash2012Gui.Util.Criptografia
Public Class WindowPruebas


    ''' <summary>
    ''' Converts Sha256Hash to text and back with an extra "q" appended. Stop breaks into the
    ''' debugger so the results can be inspected.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Button1.Click
        Dim test = HashMetodosE.Sha256Hash
        Dim resultado1Combertido = New HashMetodosEToStringConverter()
        Dim resultado = resultado1Combertido.Convert(test)
        test = CType(resultado1Combertido.ConvertBack(resultado + "q"), HashMetodosE)
        Stop
    End Sub
End Class
