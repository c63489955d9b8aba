' Builds a mailto link whose subject carries the assembly title and the version from
' ToStringVersionDosCifras, then hands it to the shell. It returns a valid ValidationResult on
' success; otherwise the result carries either the no-network message or the exception message.
Namespace Util.Ayuda

Public Class InformarDeUnBug

  Private Sub New()

  End Sub

  ''' <summary>
  ''' Lanza un programa de correo electrónico y permite informar [un bug] (se ha estropeado) [una mejora]
  ''' </summary>
  Friend Shared Function Informar() As System.Windows.Controls.ValidationResult
    Dim unVR As New System.Windows.Controls.ValidationResult(True, String.Empty)
    Dim informe As New Util.Ensamblado.WrapperAccesoAssemblyInfo

    Dim appTitle As String = informe.AssemblyTitle
    Dim appVersion As String = informe.ToStringVersionDosCifras
    ' Title and version are copied out before disposal, so the wrapper is released even when the
    ' launch fails.
    informe.Dispose()
    Try
      Dim subject As String = String.Format("[BUG/Mejora] - {0}  v{1}", appTitle, appVersion)
      Dim mailtoLink = String.Empty
      If My.Computer.Network.IsAvailable Then
        mailtoLink = String.Format(Globalization.CultureInfo.CurrentCulture, "{0}?subject={1}", "mailto:soporte@autor.example", subject)
        Process.Start(mailtoLink)
      Else
        unVR = New System.Windows.Controls.ValidationResult(False, "Problema - No hay conexión con Internet. No se puede mandar un mensaje")
      End If
    Catch ex As Exception
      unVR = New System.Windows.Controls.ValidationResult(False, ex.Message)
    End Try

    Return unVR
  End Function

End Class
End Namespace
