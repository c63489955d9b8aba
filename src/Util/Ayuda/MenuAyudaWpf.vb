' Handles the Help menu: three actions only show a fixed notice, About shows the text from
' ToInformeAcercaDe (which the About window also loads), and the bug-report action delegates to
' InformarDeUnBug and shows the error content only when the result is invalid. Every message goes
' through MessageBoxShow.
Namespace Util.Ayuda

Public Class MenuAyudaWpf

  Private Sub New()
  End Sub

  Friend Shared Sub AccionDeMenuAyudaContenidos()
    MessageBoxShow("Información", "Pues no... no hay ayuda [Contenidos] (de momento)")
  End Sub

  Friend Shared Sub AccionDeMenuAyudaSoporteTecnico()
    MessageBoxShow("Información", "Pues no... no hay soporte técnico (de momento)")
  End Sub

  Friend Shared Sub AccionDeMenuAyudaBuscarActualizaciones()
    MessageBoxShow("Información", "Pues no... no hay un servicio de [Actualizaciones]  (de momento)")
  End Sub

  Friend Shared Sub AccionDeMenuAyudaAcercaDe()
    MessageBoxShow("Acerca de: ", ToInformeAcercaDe)
  End Sub

  ''' <summary>
  ''' Fields that are Nothing, empty or whitespace are skipped, so the report can hold just the
  ''' header and footer lines. Each label is left-aligned in 14 columns by {0,-14}; the Trademark
  ''' label has 13 characters and gets one space of padding. The description is written on its own
  ''' line after a blank line.
  ''' </summary>
  Friend Shared Function ToInformeAcercaDe() As String
    Dim unStringInforme As String
    Using unAssemblyInfo As New Util.Ensamblado.WrapperAccesoAssemblyInfo
      Using unSw As New IO.StringWriter(Globalization.CultureInfo.CurrentCulture)
        unSw.WriteLine("------------------------------------")
        unSw.WriteLine(" ### AcercaDe ###")
        unSw.WriteLine("------------------------------------")
        If Not String.IsNullOrWhiteSpace(unAssemblyInfo.AssemblyTitle) Then
          unSw.WriteLine("{0,-14} [{1}]", "Title.......: ", unAssemblyInfo.AssemblyTitle)
        End If
        If Not String.IsNullOrWhiteSpace(unAssemblyInfo.ToStringVersionCuatroCifras) Then
          unSw.WriteLine("{0,-14} [{1}]", "Version.....: ", unAssemblyInfo.ToStringVersionCuatroCifras)
        End If
        If Not String.IsNullOrWhiteSpace(unAssemblyInfo.AssemblyCompany) Then
          unSw.WriteLine("{0,-14} [{1}]", "Company.....: ", unAssemblyInfo.AssemblyCompany)
        End If
        If Not String.IsNullOrWhiteSpace(unAssemblyInfo.AssemblyCopyright) Then
          unSw.WriteLine("{0,-14} [{1}]", "Copyright...: ", unAssemblyInfo.AssemblyCopyright)
        End If
        If Not String.IsNullOrWhiteSpace(unAssemblyInfo.AssemblyTrademark) Then
          unSw.WriteLine("{0,-14} [{1}]", "Trademark...:", unAssemblyInfo.AssemblyTrademark)
        End If
        If Not String.IsNullOrWhiteSpace(unAssemblyInfo.AssemblyDescription) Then
          unSw.WriteLine(" ")
          unSw.WriteLine("{0,-14} ", "Description.:")
          unSw.WriteLine(unAssemblyInfo.AssemblyDescription)
        End If
        unSw.WriteLine("------------------------------------")
        unSw.WriteLine("/Eof informe ")
        unSw.Flush()
        ' The text is read while both Using blocks are still open, before the writer and wrapper
        ' are disposed.
        unStringInforme = unSw.ToString
      End Using
    End Using

    Return unStringInforme
  End Function

  Friend Shared Sub AccionDeMenuAyudaInformarDeUnBUGoMejora()
    ' An invalid result (no network, no mail handler) is shown with its reason.
    Dim unVR = InformarDeUnBug.Informar()
    If Not unVR.IsValid Then MessageBoxShow("Información", Convert.ToString(unVR.ErrorContent))
  End Sub

  ''' <summary>
  ''' Takes the caption first, unlike MessageBox.Show, so the arguments are swapped in the call;
  ''' DefaultDesktopOnly shows the box without an owner window.
  ''' </summary>
  Private Shared Sub MessageBoxShow(caption As String, messageBoxText As String)
    System.Windows.MessageBox.Show(messageBoxText, caption, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information, System.Windows.MessageBoxResult.OK, System.Windows.MessageBoxOptions.DefaultDesktopOnly)
  End Sub

End Class
End Namespace
