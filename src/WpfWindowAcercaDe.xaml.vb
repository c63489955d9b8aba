Imports WpfHash2012Gui.Util.Ayuda

''' <summary>
''' Lógica de interacción para WpfWindowAcercaDe.xaml
''' </summary>
Partial Public Class WpfWindowAcercaDe

  Private Sub ok_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    Me.Close()
  End Sub

  Private Sub WpfWindowAcercaDe_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    ' The report is rebuilt from the assembly attributes each time the window loads.
    Me.TextBoxInformacion.Text = MenuAyudaWpf.ToInformeAcercaDe
  End Sub

  Private Sub Button1_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button1.Click
    ' Same action as the help menu, which shows the reason when the report cannot be sent.
    MenuAyudaWpf.AccionDeMenuAyudaInformarDeUnBUGoMejora()
  End Sub

End Class
