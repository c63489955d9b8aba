Imports System
Imports System.Globalization
Imports System.Windows.Controls
Imports System.IO


''' <summary>
''' Clase que valida el formato de un objeto TIPO 'String'
''' que debe tener el formato de un nombre de fichero
''' </summary>
Friend NotInheritable Class cadenaNombreFicheroValidationRule
    Inherits ValidationRule
    Implements IValidationRule

    ''' <summary>
    ''' Metodo que VALIDA en parámetro de cadena String.
    ''' Es Sobre escritura del método original <see cref="ValidationRule"/> 
    ''' </summary>
    ''' <param name="value">
    ''' Cadena del método - TIPO 'String' que se quiere validar
    ''' </param>
    ''' <param name="cultureInfo">
    ''' Información de la cultura del Framework.
    ''' </param>   
    ''' <returns>
    ''' Instancia de la clase 'System.Windows.Controls.ValidationResult'
    ''' <see cref="ValidationResult"/>  
    ''' </returns>
    ''' <remarks>
    ''' El parámetro [cultureInfo] debe tener una instancia de objeto 
    ''' válida. Se usa la cultura actual del Framework
    ''' </remarks>   
    Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As System.Globalization.CultureInfo) As System.Windows.Controls.ValidationResult Implements IValidationRule.Validate
        ' Nothing is rejected before any type test, because value.GetType would throw on it.
        If (value Is Nothing) Then
            Return New ValidationResult(False, "Problema - Parametro 'Value' con valor Nothing")
        End If

        Dim value_ As String = String.Empty

        Try
            ' A FileInfo is checked through its FullName, which is the absolute path, and not
            ' through its ToString text.
            If (value.GetType Is GetType(System.IO.FileInfo)) Then
                value_ = CType(value, System.IO.FileInfo).FullName
            End If

            ' Any other value is converted to text. A FileInfo whose full name is blank also goes
            ' through ToString.
            If (String.IsNullOrWhiteSpace(value_)) Then
                value_ = Convert.ToString(value)
            End If

            ' This catches an object whose ToString returns Nothing.
            If (value_ Is Nothing) Then
                Return New ValidationResult(False, "El nombre de fichero no puede ser una cadena nula (Nothing)")
            End If

            If (value_.Length = 0) Then
                Return New ValidationResult(False, "El nombre de fichero no puede ser una cadena vacia (Empty)")
            End If

            ' Empty text and whitespace-only text are tested one after the other, so each gets its
            ' own message.
            If (value_.Trim.Length = 0) Then
                Return New ValidationResult(False, "El nombre de fichero no puede ser una cadena de espacios")
            End If

            ' On .NET Framework, GetFileName throws for invalid path characters. That input ends
            ' in the Catch below, not in the character checks.
            Dim nombreCorrectoFichero As String = Path.GetFileName(value_)

            ' A path ending in a separator has no file name to check.
            If (nombreCorrectoFichero.Length = 0) Then
                Return New ValidationResult(False, "El nombre de fichero no puede ser una cadena vacia (Empty)")
            End If

            ' -----------------------------------------------------
            ' Comprobacion de los caracteres permitidos en el 
            ' Nombre del Fichero
            ' -----------------------------------------------------
            For Each charValue_ As Char In nombreCorrectoFichero
                ' The name is checked against the file-name set, which also forbids separators and
                ' ':'. The first bad character returns the error.
                For Each invalidFileName_ As Char In Path.GetInvalidFileNameChars()
                    If charValue_ = invalidFileName_ Then
                        Using swMsg As New IO.StringWriter(cultureInfo)
                            swMsg.WriteLine("El nombre del fichero tiene carateres NO validos")
                            swMsg.WriteLine("Nombre del fichero:")
                            swMsg.WriteLine(" [{0}] ", nombreCorrectoFichero)
                            swMsg.Flush()

                            Return New ValidationResult(False, swMsg.ToString)
                        End Using
                    End If
                Next invalidFileName_
            Next charValue_

            ' -----------------------------------------------------
            ' Comprobacion de los caracteres permitidos en el 
            ' Nombre del Directorio
            ' -----------------------------------------------------
            Dim nombreCorrectoPath As String = Path.GetDirectoryName(value_)

            ' The directory part uses the narrower invalid-path set, because separators and ':'
            ' are legal there.
            For Each charValue_ As Char In nombreCorrectoPath
                For Each invalidPathName_ As Char In Path.GetInvalidPathChars()
                    If charValue_ = invalidPathName_ Then
                        Using swMsg As New IO.StringWriter(cultureInfo)
                            swMsg.WriteLine("El nombre del directorio tiene carateres NO validos")
                            swMsg.WriteLine("Nombre completo del directorio:")
                            swMsg.WriteLine(" [{0}] ", nombreCorrectoPath)
                            swMsg.WriteLine("Nombre completo del fichero:")
                            swMsg.WriteLine(" [{0}] ", value_)
                            swMsg.Flush()

                            Return New ValidationResult(False, swMsg.ToString)
                        End Using
                    End If
                Next invalidPathName_
            Next charValue_

        Catch ex As Exception
            ' Any exception from the Path methods becomes a failed result instead of reaching the
            ' binding or the caller.
            Using swMsg As New IO.StringWriter(cultureInfo)
                swMsg.WriteLine("El nombre de fichero no tiene un formato correcto")
                swMsg.WriteLine(ex.Message)
                swMsg.WriteLine("Nombre completo del fichero:")
                swMsg.WriteLine(" [{0}] ", value_)
                swMsg.Flush()

                Return New ValidationResult(False, swMsg.ToString)
            End Using
        End Try

        ' Only the characters are checked here. The file may still not exist.
        Return New ValidationResult(True, Nothing)
    End Function
End Class
