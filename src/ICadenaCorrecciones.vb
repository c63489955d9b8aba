''' <summary>
''' Corrige el formato de una cadena con un nombre de fichero
''' </summary>
Friend Interface ICadenaCorrecciones

    Function CorregirFormato(ByVal nombreCompletoFichero As String) As String

End Interface
