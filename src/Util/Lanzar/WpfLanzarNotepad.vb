Imports System.IO
Imports System.Globalization
Imports System.Diagnostics

Namespace Util.Lanzar

''' <summary>
''' Clase que se utiliza para lanzar una decena de aplicaciones del sistema (calculadora, el bloc de notas, el Wordpad y algunas mas).
''' Tambien se puede utilizar para lanzar una aplicación que tengamos en el path.
''' </summary>
''' <remarks>
''' Hay que tener la seguridad de que el path de las aplicaciones que lanzamos existe.
''' </remarks>
Friend NotInheritable Class WpfLanzarNotepad

  Private Sub New()
  End Sub

  ''' <summary>
  ''' Lanza al proceso notepad.exe del sistema sin parametros 
  ''' </summary>
  Friend Shared Function TryLanzarNotepad() As System.Windows.Controls.ValidationResult
    'Lanzamos el Notepad sin fichero: un texto vacio daria un fichero vacio, que se rechaza
    Process.Start(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.System), "notepad.exe"))
    Return New System.Windows.Controls.ValidationResult(True, String.Empty)
  End Function


  ''' <summary>
  ''' Lanza al proceso notepad.exe y carga al mismo el nombre fichero completo que le pasamos 
  ''' </summary>
  ''' <remarks>
  ''' Hay que controlar el correcto funcionamiento del objeto FileInfo al transformarlo en un string
  ''' </remarks>
  Friend Shared Function TryLanzarNotepad(NombreFicheroCompleto As IO.FileInfo) As System.Windows.Controls.ValidationResult
    Const SI_EXISTE_EN_EL_DISCO As Boolean = True

    ' Notepad is looked for only in the system folder. If it is missing, an invalid result naming
    ' the searched path is returned and nothing is started.
    Dim unFileInfoWrapper As New IO.FileInfo(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.System), "notepad.exe"))
    If unFileInfoWrapper.Exists = False Then
      Using unSw As New StringWriter(CultureInfo.CurrentCulture)
        unSw.WriteLine("No encuentro El fichero [NotePad.exe]")
        unSw.WriteLine("La he buscado en el directorio del sistema ")
        unSw.WriteLine("Buscando el fichero [{0}]", unFileInfoWrapper.FullName)
        unSw.Flush()
        Return New System.Windows.Controls.ValidationResult(False, unSw.ToString)
      End Using
    End If

    ' The result is valid with a Nothing message until one of the checks below fails.
    Dim unVeredicto As New System.Windows.Controls.ValidationResult(True, Nothing)
    Dim siExisteEnElDisco As Boolean
    Try
      'Validaciones antes de la carga del Notepad
      If NombreFicheroCompleto Is Nothing Then
        'El objeto FileInfo es Nothing 
        unVeredicto = New System.Windows.Controls.ValidationResult(False, "Problema - Parametro 'NombreFicheroCompleto' con valor Nothing")
      Else
        ' A Nothing, missing or zero-length file leaves the verdict invalid. Notepad is then
        ' started with no file.
        siExisteEnElDisco = NombreFicheroCompleto.Exists
        If siExisteEnElDisco = False Then
          'No existe el fichero en el disco
          Using unSw As New StringWriter(CultureInfo.CurrentCulture)
            unSw.WriteLine("El fichero NO existe en el disco")
            unSw.WriteLine("Nombre completo del fichero:")
            unSw.WriteLine(" [{0}] ", NombreFicheroCompleto.FullName)
            unSw.Flush()
            unVeredicto = New System.Windows.Controls.ValidationResult(False, unSw.ToString)
          End Using
        ElseIf siExisteEnElDisco = SI_EXISTE_EN_EL_DISCO Then
          'Existe el fichero
          If NombreFicheroCompleto.Length = 0 Then
            'SI que existe pero está vació
            Using unSw As New StringWriter(CultureInfo.CurrentCulture)
              unSw.WriteLine("El fichero SI existe en el disco pero esta vacio")
              unSw.WriteLine("Nombre completo del fichero:")
              unSw.WriteLine(" [{0}] ", NombreFicheroCompleto.FullName)
              unSw.Flush()
              unVeredicto = New System.Windows.Controls.ValidationResult(False, unSw.ToString)
            End Using
          End If
        End If
      End If

      'Cargamos al Notepad con el fichero cargado pasado por parametros
      If unVeredicto.IsValid Then
        Process.Start(unFileInfoWrapper.FullName, NombreFicheroCompleto.FullName)
      Else
        ' Notepad still opens, empty, when validation failed; the returned result reports why.
        Process.Start(unFileInfoWrapper.FullName, String.Empty)
      End If

    Catch ex As Exception
      ' Any exception, including one from Process.Start, is rethrown as InvalidOperationException.
      ' The message names the module, type, method and UTC time, and the original is the inner
      ' exception.
      Using unSw As New StringWriter(CultureInfo.CurrentCulture)
        unSw.WriteLine("ERROR EN: >{0}>{1}>{2}", _
                    Reflection.MethodInfo.GetCurrentMethod().Module.Name,
                     Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name,
                     Reflection.MethodInfo.GetCurrentMethod().Name)
        unSw.WriteLine("FECHA (UTC)  : " & Date.Now.ToUniversalTime.ToString(CultureInfo.CurrentCulture))
        unSw.WriteLine("DESCRIPCION  : ")
        unSw.WriteLine("Ni idea ")
        unSw.WriteLine("MENSAJE DEL SISTEMA : ")
        unSw.WriteLine(ex.Message)
        unSw.Flush()

        Throw New InvalidOperationException(unSw.ToString, ex)
      End Using
    End Try

    Return unVeredicto
  End Function


  ''' <summary>
  ''' Writes the text to a temporary file, opens it in Notepad, waits two seconds, then deletes the
  ''' file. An empty string gives a zero-length file, which TryLanzarNotepad rejects, so Notepad
  ''' opens blank and the result is invalid.
  ''' </summary>
  Friend Shared Function MostarTextoToNotePad(unTexto As String) As System.Windows.Controls.ValidationResult
    Dim unVR As System.Windows.Controls.ValidationResult = Nothing

    Dim unFicheroTemporal As System.IO.FileInfo = Nothing
    unVR = New System.Windows.Controls.ValidationResult(True, Nothing)
    unFicheroTemporal = New IO.FileInfo(System.IO.Path.GetTempFileName)
    Dim borrarDirectorio As Boolean = False
    ' The temp directory is created only if it is missing. Afterwards it is removed only when this
    ' call created it.
    If unFicheroTemporal.Directory.Exists = False Then
      unFicheroTemporal.Directory.Create()
      borrarDirectorio = True
    End If

    Using unSw As New StreamWriter(unFicheroTemporal.FullName, False)
      ' Writing a Nothing text writes nothing, which leads to the same empty-file case.
      unSw.Write(unTexto)
      unSw.Flush()
    End Using

    unVR = TryLanzarNotepad(unFicheroTemporal)

    ' Busy-waits two seconds so Notepad can load the file before it is deleted. This blocks the
    ' calling thread.
    Dim fin = Date.Now.AddSeconds(2)
    Do While Date.Now < fin
      'No pasa nada
    Loop

    unFicheroTemporal.Delete()
    If borrarDirectorio Then
      unFicheroTemporal.Directory.Delete(False)
    End If

    Return unVR
  End Function

End Class
End Namespace
