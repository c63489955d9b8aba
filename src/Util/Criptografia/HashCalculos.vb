Imports System.IO
Imports System.ComponentModel
Imports System.Globalization
Imports System.Security.Cryptography

Namespace Util.Criptografia
''' <summary>
''' Clase con la cual vamos a calcualr diferentes algoritmos criptograficos a un fichero sin cifrar
''' </summary>
''' <remarks></remarks>
<Serializable()>  _
Friend Class HashCalculos : Implements IDisposable
        '
#Region "Declaraciones privadas del objeto"
    '
    <NonSerialized()>  _
    Private _fi As System.IO.FileInfo = Nothing
    ''' <summary>
    ''' This object owns the stream: Dispose closes it even when the caller passed it in. The field
    ''' is not serialized, so a deserialized copy has no stream and no file info.
    ''' </summary>
    <NonSerialized()>  _
    Private _fs As System.IO.FileStream = Nothing
    '
    Private _valorHashMetodoCalculo As HashMetodosE = HashMetodosE.None
    '
    Private _valorHash As String
    '
    Private _isDisposed As Boolean
    '
#End Region

#Region "Constructor del objeto"

    ''' <summary>
    ''' Constructor del objeto
    ''' </summary>
    ''' <param name="fs">Fichero con el que vamos a trabajar</param>
    ''' <param name="tipoValorHash">Tipo de hach a calcular</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal fs As System.IO.FileStream,
                   ByVal tipoValorHash As HashMetodosE)
        '
        MyBase.New()
        '
        ControlParametro(fs)
        '
        Me._fs = fs
        ' The method is not checked here. None or an undefined value is accepted and only fails
        ' when GetHash runs.
        Me._valorHashMetodoCalculo = tipoValorHash
        '
        Me._fi = New FileInfo(Me._fs.Name)
        '
    End Sub

    ''' <summary>
    ''' Constructor del objeto
    ''' </summary>
    ''' <param name="fi">Fichero con el que vamos a trabajar</param>
    ''' <param name="tipoValorHash">Tipo de hach a calcular</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal fi As System.IO.FileInfo,
                   ByVal tipoValorHash As HashMetodosE)
        '
        MyBase.New()
        '
        ControlParametro(fi)
        '
        Me._fi = fi
        '
        Dim laAuxiliar As New FileStream(fi.FullName, FileMode.Open, FileAccess.Read)
        '
        ControlParametro(laAuxiliar)
        '
        Me._fs = laAuxiliar
        ' The stream opened above is read-only with FileShare.Read, so other writers are blocked
        ' until Dispose. It is checked again because its length is read at open time.
        Me._valorHashMetodoCalculo = tipoValorHash
        '
    End Sub

#End Region

#Region "PARAMETROS DEL OBJETO"
    ''' <summary>
    ''' Obtener un <paramref name="fs">FileStream</paramref> al fichero original sobre el cual se a calcualdo el hash
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ToFileStream() As FileStream
        Get
            ' The stream this object owns. It is Nothing after Dispose.
            Return _fs
        End Get
    End Property

    ''' <summary>
    ''' Obtener un <paramref name="fi">FileInfio</paramref> al fichero original sobre el cual se a calcualdo el hash
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ToFileInfo() As FileInfo
        Get
            ' In the FileStream constructor this is built from the stream's Name. It is Nothing
            ' after Dispose.
            Return _fi
        End Get
    End Property

    ''' <summary>
    ''' Obtenemos el valor del 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ValorHashMetodoCalculo() As HashMetodosE
        Get
            ' Returns None after Dispose.
            Return _valorHashMetodoCalculo
        End Get
    End Property

    ''' <summary>
    ''' Obtener el hash calculado
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ValorHash() As String
        Get
            ' Nothing until CalculoSincrono finishes, and Nothing again after Dispose. Otherwise
            ' it holds two uppercase hex characters per hash byte.
            Return _valorHash
        End Get
    End Property
#End Region

#Region "PARAMETROS CONTROL"
    ''' <summary>
    ''' Controlamos el parametro FileInfo
    ''' </summary>
    ''' <param name="fi">parametro FileInfo</param>
    ''' <remarks></remarks>
    Private Shared Sub ControlParametro(ByVal fi As System.IO.FileInfo)
        '
        If fi Is Nothing Then
            ' The checks run in order: null, then existence, then zero length.
            Throw New ArgumentNullException("fi", "El objeto 'FileInfo' no puede tener un valor Nothing")
        End If
        '
        If fi.Exists = False Then
            Throw New FileNotFoundException("El objeto 'FileInfo' no existe fisicamente en el disco", fi.FullName)
        End If
        '
        If fi.Length = 0 Then
            ' Zero-byte files are rejected before any stream is opened, so no hash of an empty
            ' file is ever produced.
            Throw New ArgumentException("El objeto 'FileInfo' esta vacio. No se puede calcular el Hasch de un fichero vacio", "fi")
        End If
        '
    End Sub

    ''' <summary>
    ''' Controlamos el parametro FileStream
    ''' </summary>
    ''' <param name="fs">FileStream</param>
    ''' <remarks></remarks>
    Private Shared Sub ControlParametro(ByVal fs As System.IO.FileStream)
        '
        If fs Is Nothing Then
            Throw New ArgumentNullException("fs", "El objeto 'FileStream' no puede tener un valor Nothing")
        End If
        '
        If fs.Length = 0 Then
            ' This check runs at construction and again before each hash, so a file truncated to
            ' zero afterwards also fails.
            Throw New ArgumentException("El objeto 'FileStream' esta vacio. No se puede calcular el Hasch de un fichero vacio", "fs")
        End If
        '
    End Sub

#End Region

#Region "PARAMETROS FUNCIONALES"
    ''' <summary>
    ''' Obtener informacion del estado interno del Objeto
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        ' The method name is padded to 16 columns. Example: "Sha256Hash" (10 characters) gets 6
        ' spaces, then the hash, then a trailing space.
        Return String.Format(CultureInfo.CurrentCulture, "{0,-16} {1} ", Me._valorHashMetodoCalculo.ToString, Me._valorHash)
    End Function

    ''' <summary>
    ''' Devuelve un informe de control
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToInforme() As String
        ' Path and length come from the open stream, so this method fails once Dispose has set it
        ' to Nothing.
        Using textoSalida As New StringWriter(CultureInfo.CurrentCulture)
            '
            Dim laAuxiliar As New System.IO.FileInfo(Me._fs.Name)
            '
            textoSalida.WriteLine(" ")
            ' "F" is the full date/time pattern of the current culture, so the layout varies by
            ' locale. Labels are padded to 16 columns.
            textoSalida.WriteLine("{0,-16} [{1}]", "Fecha UTC ", DateTime.UtcNow.ToString("F"))
            textoSalida.WriteLine("{0,-16} [{1}]", "Ruta   Fichero ", laAuxiliar.DirectoryName)
            textoSalida.WriteLine(" ")
            textoSalida.WriteLine("{0,-16} [{1}]", "Nombre Fichero ", laAuxiliar.Name)
            ' This is the stream's length now, which can differ from the length checked at
            ' construction.
            textoSalida.WriteLine("{0,-16} [{1}]", "Tamaño en bytes", Me._fs.Length)
            textoSalida.WriteLine("{0,-16} [{1}] ", Me._valorHashMetodoCalculo.ToString, Me._valorHash)
            textoSalida.WriteLine("' / Eof informe ")
            '
            textoSalida.Flush()
            '
            Return textoSalida.ToString()
            '
        End Using
    End Function

    ''' <summary>
    ''' Vamos a calcular síncronamente el valor Hash del fichero
    ''' </summary>
    ''' <remarks></remarks>
    Sub CalculoSincrono()
        '
        Try
            '
            Me._valorHash = GetHash(Me._fs, Me._valorHashMetodoCalculo)
            '
        Catch ex As Exception
            '
            Throw
            '
        End Try
        '
    End Sub
#End Region

#Region "FUNCIONES PRIVADAS DEL OBJETO"

    ''' <summary>
    ''' Calclcular síncronamente el valor Hash del fichero
    ''' </summary>
    ''' <param name="fs">Contenido del archivo</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetHash(ByVal fs As FileStream,
                                    ByVal metodoHash As HashMetodosE) As String
        '
        Dim laCadena As String = String.Empty
        '
        Select Case metodoHash
            '
            Case HashMetodosE.None
                '
                Throw New ArgumentException("PROBLEMA" & Environment.NewLine &
                                            "No se ha elegido ningun metodo para el calculo del valor Hash" & Environment.NewLine &
                                            "No se realiza ningun calculo" & Environment.NewLine, "metodoHash")
            ' Each new member of HashMetodosE needs a case here. Otherwise Case Else throws
            ' InvalidEnumArgumentException.
            Case HashMetodosE.Md5Hash
                '
                laCadena = LocalCalcularHash(fs, New MD5CryptoServiceProvider())
                '
            Case HashMetodosE.Sha1Hash
                '
                laCadena = LocalCalcularHash(fs, New SHA1Managed())
                '
            Case HashMetodosE.Sha256Hash
                '
                laCadena = LocalCalcularHash(fs, New SHA256Managed())
                '
            Case HashMetodosE.Sha384Hash
                '
                laCadena = LocalCalcularHash(fs, New SHA384Managed())
                '
            Case HashMetodosE.Sha512Hash
                '
                laCadena = LocalCalcularHash(fs, New SHA512Managed())
                '
            Case Else
                '
                Using textoSalida = New StringWriter(CultureInfo.CurrentCulture)
                    '
                    textoSalida.WriteLine(" ### ERROR ### ")
                    textoSalida.WriteLine("Hora (UTC) = " & DateTime.UtcNow.ToString("u", CultureInfo.CurrentCulture))
                    textoSalida.WriteLine("Nombre de la clase    = " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name)
                    textoSalida.WriteLine("Nombre de la funcion  = " & Reflection.MethodBase.GetCurrentMethod().Name)
                    textoSalida.WriteLine("Enumeracion = " & GetType(HashMetodosE).ToString)
                    ' Written as a number because an undefined enum value has no name.
                    textoSalida.WriteLine("Valor de la enumeracion = " & CInt(metodoHash))
                    textoSalida.WriteLine("Mensaje de error: ")
                    textoSalida.WriteLine("  ¡¡¡ OJITO !!!Este error (normalmente) se produce  ")
                    textoSalida.WriteLine("  porque se a modificado la enumeración y no se ha   ")
                    textoSalida.WriteLine("  modificado los valores en la función que la utiliza ")
                    '
                    textoSalida.Flush()
                    '
                    Throw New InvalidEnumArgumentException(textoSalida.ToString())
                    '
                End Using
                '
        End Select
        '
        Return laCadena
    End Function

    ''' <summary>
    ''' Calclcular síncronamente el valor Hash del fichero
    ''' </summary>
    ''' <param name="fs">Contenido del archivo</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function LocalCalcularHash(ByVal fs As FileStream,
                           ByVal algoritmoCriptografico As HashAlgorithm) As String
        '
        ControlParametro(fs)
        '
        If algoritmoCriptografico Is Nothing Then
            ' GetHash always passes a new instance. This check covers any other caller.
            Throw New ArgumentNullException("algoritmoCriptografico", "El objeto 'HashAlgorithm' no puede tener un valor Nothing")
        End If
        '
        Dim posicionTrabajo As Int64 = fs.Position
        '
        Try
            '
            'nos situamos al inicio del Stream
            fs.Seek(0, SeekOrigin.Begin)
            '
            Dim cadenaHash As New System.Text.StringBuilder()
            ' ComputeHash reads from the current position to the end. The Seek to 0 above makes it
            ' cover the whole file, wherever the caller left the stream.
            Dim hash() As Byte = algoritmoCriptografico.ComputeHash(fs)
            '
            'append each byte of the hash to the StringBuilder
            For Each b As Byte In hash
                ' "X2" gives two uppercase hex digits per byte, e.g. 10 -> "0A". Result lengths:
                ' MD5 32, SHA-1 40, SHA-256 64, SHA-384 96, SHA-512 128 characters.
                cadenaHash.Append(b.ToString("X2", CultureInfo.CurrentCulture))
            Next

            ' The Finally block still runs after this Return and restores the caller's stream
            ' position.
            Return cadenaHash.ToString
            '
        Catch ex As Exception
            '
            Throw
            '
        Finally
            '
            ' GetHash hands in a new instance on each call, so it is released here.
            algoritmoCriptografico.Dispose()
            'dejamos la posicion del fichero como se ha recibido
            fs.Seek(posicionTrabajo, SeekOrigin.Begin)
            '
        End Try
        '
    End Function


#End Region

#Region "LIVERACION DE RECURSOS"

    ''' <summary>
    ''' Runs only from Dispose(True). A finalizer run skips it, so the stream is not closed by this
    ''' class in that case.
    ''' </summary>
    Private Sub DisposeObjetosAdministrados()
        'objetos adminstrados (que implementan la interface IDispose)
        If Me._fi IsNot Nothing Then
            Me._fi = Nothing
        End If
        If Me._fs IsNot Nothing Then
            Me._fs.Close()
            Me._fs.Dispose()
            Me._fs = Nothing
        End If
        '
        'objetos no adminstrados (que no usa la interface IDispose)
        Me._valorHashMetodoCalculo = HashMetodosE.None
        ' After this, ValorHash is Nothing and ToString shows "None" with no hash.
        Me._valorHash = Nothing
        '
    End Sub
    '
    ''' <summary>
    '''Determinamos si los recursos han sido liverados
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsDisposed() As Boolean
        Get
            ' Set once in the Finally of Dispose and never cleared.
            Return _isDisposed
        End Get
        Private Set(ByVal value As Boolean)
            _isDisposed = value
        End Set
    End Property
    '
    ''' <summary>
    ''' Destruccion del objeto
    ''' por decoracion del sistema
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Finalize()
        ' Passes False so the stream and other managed objects are not touched from the finalizer
        ' thread.
        Dispose(False)
    End Sub

    ''' <summary>
    ''' Liverar los recursos
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' A second call does nothing because of the IsDisposed guard.
        Dispose(True)
        '
    End Sub
    '
    ''' <summary>
    ''' Liverar los recursos
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal quienLLama As Boolean)
        '
        If Not Me.IsDisposed Then
            '
            Try
                '

                If quienLLama Then
                    '
                    DisposeObjetosAdministrados()
                    '
                End If
            Finally
                '
                Me.IsDisposed = True
                ' Inside Finally, so finalization is suppressed even if releasing the stream
                ' throws.
                GC.SuppressFinalize(Me)
                '
            End Try
        End If

    End Sub


#End Region

End Class
End Namespace
