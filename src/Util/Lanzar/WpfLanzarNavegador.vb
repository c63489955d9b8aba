Imports System.Globalization
Imports System.IO

Namespace Util.Lanzar

''' <summary>
''' Clase que se utiliza para lanzar una decena de aplicaciones del sistema (calculadora, el bloc de notas, el Wordpad y algunas mas).
''' Tambien se puede utilizar para lanzar una aplicación que tengamos en el path.
''' </summary>
''' <remarks>
''' Hay que tener la seguridad de que el path de las aplicaciones que lanzamos existe.
''' </remarks>
Friend NotInheritable Class WpfLanzarNavegador

  Private Sub New()
  End Sub

  ''' <summary>
  ''' Any failure to start the default browser is rethrown as InvalidOperationException. Its message
  ''' is a formatted report, and the original exception is kept as the inner one.
  ''' </summary>
  Friend Shared Sub TryLanzarNavegadorPorDefecto()
    Try
      'Lanzamos al browser por defecto la dirección especificada
      System.Diagnostics.Process.Start("http://www.about.blank")
    Catch ex As Exception
      Using sw As New System.IO.StringWriter(CultureInfo.CurrentCulture)
        sw.WriteLine("ERROR EN: >{0}>{1}>{2}", _
                     Reflection.MethodInfo.GetCurrentMethod().Module.Name,
                     Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name,
                     Reflection.MethodInfo.GetCurrentMethod().Name)
        sw.WriteLine("FECHA (UTC)  : " & Date.Now.ToUniversalTime.ToString(CultureInfo.CurrentCulture))
        sw.WriteLine("DESCRIPCION  : ")
        sw.WriteLine("Problemas al cargar la página http://www.about.blank")
        sw.WriteLine("MENSAJE DEL SISTEMA : ")
        sw.WriteLine(ex.Message)
        sw.Flush()

        Throw New InvalidOperationException(sw.ToString, ex)
      End Using
    End Try

  End Sub

  ''' <summary>
  ''' Writes the text inside a pre block into a temporary .html file and opens it with the program
  ''' associated with .html.
  ''' </summary>
  Friend Shared Function MostarTextoToNavegador(unTexto As String) As System.Windows.Controls.ValidationResult
    Dim unTempFileName As String
    ' GetTempFileName creates a zero-byte file; only its directory and base name are reused for
    ' the .html path, and it is deleted with the page.
    unTempFileName = System.IO.Path.GetTempFileName

    Dim unDirectorioDelTempFileName As String = IO.Path.GetDirectoryName(unTempFileName)
    Dim unNombreFichero As String = IO.Path.GetFileNameWithoutExtension(unTempFileName)

    Dim unFicheroTemporal As FileInfo = Nothing
    unFicheroTemporal = New FileInfo(IO.Path.Combine(unDirectorioDelTempFileName, unNombreFichero & ".html"))

    Dim borrarDirectorio As Boolean = False
    Dim unDirectorioTemporal As DirectoryInfo = unFicheroTemporal.Directory
    If unDirectorioTemporal.Exists = False Then
      unDirectorioTemporal.Create()
      borrarDirectorio = True
    End If

    Using unSw As New StreamWriter(unFicheroTemporal.FullName, False)
      unSw.WriteLine("<html>")
      unSw.WriteLine("<head>")
      unSw.WriteLine("<title> Sin titulo (conocido) </title> ")
      unSw.WriteLine("</head>")
      unSw.WriteLine("<body>")
      unSw.WriteLine("<pre>")
      If unTexto Is Nothing Then
        unSw.WriteLine("Texto con valor Nothing")
      Else
        unSw.WriteLine(unTexto)
      End If
      unSw.WriteLine("</pre>")
      unSw.WriteLine("</body>")
      unSw.WriteLine("</html>")
      unSw.Flush()
    End Using

    Process.Start(unFicheroTemporal.FullName)

    ' Busy-waits two seconds so the opened program can read the file before it is deleted. This
    ' blocks the calling thread for that time.
    Dim fin = DateTime.Now.AddSeconds(2)
    Do While DateTime.Now < fin
      'No pasa nada
    Loop

    unFicheroTemporal.Delete()
    IO.File.Delete(unTempFileName)
    If borrarDirectorio Then
      ' Delete(False) throws if the directory is not empty.
      unFicheroTemporal.Directory.Delete(False)
    End If

    Return New System.Windows.Controls.ValidationResult(True, String.Empty)
  End Function

End Class
End Namespace
