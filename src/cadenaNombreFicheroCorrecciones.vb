Imports System.IO

''' <summary>
''' Corrige un cadena con formato de Nombre de Ficheros
''' </summary>
Friend NotInheritable Class CadenaNombreFicheroCorrecciones
    Implements ICadenaCorrecciones


    Public Function CorregirFormato(ByVal nombreCompletoFichero As String) As String Implements ICadenaCorrecciones.CorregirFormato

        ' Only alternate separators are turned into the platform separator. Doubled separators and
        ' other text stay as they are. A Nothing argument throws.
        Dim resultado As String = nombreCompletoFichero.Replace(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar)

        Return resultado
    End Function
End Class
