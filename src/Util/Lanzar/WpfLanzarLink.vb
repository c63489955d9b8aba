' Hands a path, link or mailto string to the shell after two checks, in order: Nothing or empty,
' then network availability. The network check applies to every resource, local files included.
Namespace Util.Lanzar
''' <summary>
''' Para lanzar Html, links de correo electrónico o ficheros en cualquier formato
''' </summary>
Friend NotInheritable Class WpfLanzarLink

  Private Sub New()
  End Sub

  Friend Shared Function TryDobleClick(RecursoALanzar As String) As System.Windows.Controls.ValidationResult
    Dim unValidationResult As System.Windows.Controls.ValidationResult


    If String.IsNullOrEmpty(RecursoALanzar) Then
      unValidationResult = New System.Windows.Controls.ValidationResult(False, "Problema - Parametro 'RecursoALanzar' con valor Nothing o Empty")
    ElseIf My.Computer.Network.IsAvailable = False Then
      unValidationResult = New System.Windows.Controls.ValidationResult(False, "Problema - No hay conexión con Internet. No se puede cargar el recurso")
    Else
      ' Exceptions from Process.Start are not caught here and reach the caller.
      Process.Start(RecursoALanzar)
      unValidationResult = New System.Windows.Controls.ValidationResult(True, String.Empty)
    End If

    Return unValidationResult
  End Function

End Class
End Namespace
