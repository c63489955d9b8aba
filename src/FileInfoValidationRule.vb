Imports System
Imports System.Globalization
Imports System.Windows.Controls
Imports System.IO


''' <summary>
''' Clase que valida el formato de un objeto TIPO 'FI'
''' (Objeto System.IO.FileInfo)
''' </summary>
Friend NotInheritable Class FileInfoValidationRule
    Inherits ValidationRule
    Implements IValidationRule


    ''' <summary>
    ''' Metodo que VALIDA en parámetro de tipo FileInfo.
    ''' Es Sobre escritura del método original <see cref="ValidationRule"/> 
    ''' </summary>
    ''' <param name="value">
    ''' Objeto del método - TIPO 'FileInfo' que se quiere validar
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
        ' Nothing is rejected before the cast.
        If (value Is Nothing) Then
            Return New ValidationResult(False, "Problema - Parametro 'Value' con valor Nothing")
        End If

        Dim fichero As FileInfo = Nothing

        Try

            ' CType throws InvalidCastException for anything that is not a FileInfo, including a
            ' path String. The Catch turns this into a failed result.
            fichero = CType(value, FileInfo)

            ' Exists and Length use the state cached when the FileInfo was first queried. A
            ' FileInfo read earlier may report stale values.
            If (fichero.Exists = False) Then
                Using swMsg As New IO.StringWriter(cultureInfo)
                    swMsg.WriteLine("El fichero NO existe en el disco")
                    swMsg.WriteLine("Nombre completo del fichero:")
                    swMsg.WriteLine(" [{0}] ", fichero.FullName)
                    swMsg.Flush()

                    Return New ValidationResult(False, swMsg.ToString)
                End Using
            End If

            ' Length is checked only after Exists, because Length throws FileNotFoundException for
            ' a missing file.
            If (fichero.Length = 0) Then
                Using swMsg As New IO.StringWriter(cultureInfo)
                    swMsg.WriteLine("El fichero SI existe en el disco pero esta vacio")
                    swMsg.WriteLine("Nombre completo del fichero:")
                    swMsg.WriteLine(" [{0}] ", fichero.FullName)
                    swMsg.Flush()

                    Return New ValidationResult(False, swMsg.ToString)
                End Using
            End If

        Catch ex As Exception
            Using swMsg As New IO.StringWriter(cultureInfo)
                swMsg.WriteLine("El Objeto [FileInfo] no tiene un formato correcto")
                swMsg.WriteLine(ex.Message)
                swMsg.Flush()

                Return New ValidationResult(False, swMsg.ToString)
            End Using
        End Try

        ' The value is valid only when the file exists and holds at least one byte.
        Return New ValidationResult(True, Nothing)
    End Function

End Class
