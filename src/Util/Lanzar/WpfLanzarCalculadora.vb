Imports System.Diagnostics
Imports System.IO
Imports System.Globalization

Namespace Util.Lanzar

''' <summary>
''' Clase que se utiliza para lanzar una decena de aplicaciones del sistema (calculadora, el bloc de notas, el Wordpad y algunas mas).
''' Tambien se puede utilizar para lanzar una aplicación que tengamos en el path.
''' </summary>
''' <remarks>
''' Hay que tener la seguridad de que el path de las aplicaciones que lanzamos existe.
''' </remarks>
Friend NotInheritable Class WpfLanzarCalculadora

  Private Sub New()
  End Sub

  ''' <summary>
  ''' Intenta lanzar el proceso de la calculadora del sistema
  ''' </summary>
  ''' <returns>
  ''' True--> Si lo ha conseguido
  ''' False--> No lo ha conseguido. Y da la tabarra
  ''' </returns>
  Friend Shared Function TryLanzarCalculadora() As System.Windows.Controls.ValidationResult
    ' Only calc.exe in the system folder is tried. If it is absent, an invalid result describing
    ' the searched path is returned without throwing.
    Dim unFileInfoWrapper As New IO.FileInfo(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.System), "calc.exe"))
    If unFileInfoWrapper.Exists = False Then
      Using unSw As New StringWriter(CultureInfo.CurrentCulture)
        unSw.WriteLine("No encuentro la calculadora del sistema")
        unSw.WriteLine("La he buscado en el directorio del sistema ")
        unSw.WriteLine("Buscando el fichero [{0}]", unFileInfoWrapper.FullName)
        unSw.Flush()
        Return New System.Windows.Controls.ValidationResult(False, unSw.ToString)
      End Using
    End If

    'Intento de cargar la calculadora
    Try
      ' A failure to start is rethrown as InvalidOperationException. The message names the module,
      ' type, method and UTC time, and the original is the inner exception.
      Process.Start(unFileInfoWrapper.FullName)
    Catch ex As Exception
      Using unSw As New StringWriter(CultureInfo.CurrentCulture)
        unSw.WriteLine("ERROR EN: >{0}>{1}>{2}", _
                    Reflection.MethodInfo.GetCurrentMethod().Module.Name,
                     Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name,
                     Reflection.MethodInfo.GetCurrentMethod().Name)
        unSw.WriteLine("FECHA (UTC)  : " & Date.Now.ToUniversalTime.ToString(CultureInfo.CurrentCulture))
        unSw.WriteLine("DESCRIPCION  : ")
        unSw.WriteLine("Problemas al cargar la calculadora del sistema ")
        unSw.WriteLine("MENSAJE DEL SISTEMA : ")
        unSw.WriteLine(ex.Message)
        unSw.Flush()

        Throw New InvalidOperationException(unSw.ToString, ex)
      End Using
    End Try

    Return New System.Windows.Controls.ValidationResult(True, String.Empty)
  End Function

End Class
End Namespace
