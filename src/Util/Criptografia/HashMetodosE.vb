Namespace Util.Criptografia

''' <summary>
''' Métodos de cálculo del valor Hash de un fichero
''' </summary>
''' <remarks>None es el valor por defecto: no se ha elegido ningún método</remarks>
Friend Enum HashMetodosE
    None
    Md5Hash
    Sha1Hash
    Sha256Hash
    Sha384Hash
    Sha512Hash
End Enum

End Namespace
