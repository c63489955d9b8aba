' Holds a non-negative byte count and turns it into a short readable size by dividing repeatedly
' by 1024; it also turns a quantity of a capacity unit back into bytes. Formatting goes from
' GetLengthSimplificado through HacerCalculosInternos, which yields a unit value and a scaled
' number, to GetUnidadCapacidad, which names the EUnidadesCapacidad member. The reverse path maps
' a unit to a power of two and multiplies. The shared methods need no instance; an instance only
' stores a count, which Dispose resets to zero.
Imports System.Runtime.InteropServices

Namespace Util.Numeros

<Serializable()>
Public NotInheritable Class UnidadesCapacidadDiscos
  Implements IDisposable

  Private _numBytesTotales As Long = 0
  Private _isDisposed As Boolean

  Public ReadOnly Property Length As Long
    Get
      Return _numBytesTotales
    End Get
  End Property

  Public Sub New(numBytes As Long)
    If numBytes < 0 Then
      Throw New ArgumentOutOfRangeException("numBytes", "El numero de bites de un fichero no puede ser un valor negativo")
    End If
    _numBytesTotales = numBytes
  End Sub

  ''' <summary>
  ''' Length is read once here, so later changes to the file do not show up in this instance.
  ''' </summary>
  Public Sub New(nombreFichero As IO.FileInfo)
    If nombreFichero Is Nothing Then
      Throw New ArgumentNullException("nombreFichero", "El objeto FileInfo que contiene el nombre del fichero no puede tener un valor Nothing")
    End If
    If Not nombreFichero.Exists Then
      Throw New ArgumentException("El fichero debe tener una existenca fisica en el disco para poder calcular el numero de bytes que tiene", "nombreFichero")
    End If
    _numBytesTotales = nombreFichero.Length
  End Sub

  Public Function GetLengthSimplificado() As String
    Return GetLengthSimplificado(_numBytesTotales)
  End Function

  ''' <summary>
  ''' Divides by 1024 while the running value is at least 1024, counting the divisions in exponente,
  ''' then rounds to two decimals. The unit value returned is exponente + 2, so the division count
  ''' is offset by two before GetUnidadCapacidad looks it up. Example: 1536 gives one division, 1.5
  ''' and unit value 3; 500 gives 500 and 2; 0 skips the loop and gives 0 and 2.
  ''' </summary>
  Private Shared Sub HacerCalculosInternos(numBites As Long, <Out()> ByRef outValorNumericoConstanteEnumerada As Integer, <Out()> ByRef outputValorImpresion As Double)
    Dim exponente As Integer = 0
    Dim valor As Double = 0
    If numBites > 0 Then
      Dim acumulado As Double = 0
      acumulado = numBites
      valor = numBites
      Do While acumulado >= 1024
        exponente += 1
        valor = acumulado / 1024
        acumulado = valor
      Loop
      valor = Math.Round(valor, 2)
    End If
    outValorNumericoConstanteEnumerada = exponente + 2
    outputValorImpresion = valor
  End Sub

  Private Shared Function GetUnidadCapacidad(valorNumericoConstanteEnumerada As Integer) As String
    Return [Enum].GetName(GetType(EUnidadesCapacidad), valorNumericoConstanteEnumerada)
  End Function

  Public Shared Function GetLengthSimplificado(nombreFichero As IO.FileInfo) As String
    If nombreFichero Is Nothing Then
      Throw New ArgumentNullException("nombreFichero", "El objeto FileInfo que contiene el nombre del fichero no puede tener un valor Nothing")
    End If
    If Not nombreFichero.Exists Then
      Throw New ArgumentException("El fichero debe tener una existenca fisica en el disco para poder calcular el numero de bytes que tiene", "nombreFichero")
    End If
    Return GetLengthSimplificado(nombreFichero.Length)
  End Function

  Public Shared Function GetLengthSimplificado(numBytes As Long) As String
    If numBytes < 0 Then
      Throw New ArgumentOutOfRangeException("numBytes", "El numero de bites de un fichero no puede ser un valor negativo")
    End If
    ' Width 4 right-aligns the number, with two decimals and culture group separators, followed by
    ' the unit name right-aligned in 2 columns. For 1536 bytes under an English culture the number
    ' part is 1.50.
    Dim formato As String = "{0,4:N2} {1,2}"
    Dim valor As Double
    Dim exponente As Integer = 0
    valor = 0
    HacerCalculosInternos(numBytes, exponente, valor)
    Return String.Format(Globalization.CultureInfo.CurrentCulture, formato, valor, GetUnidadCapacidad(exponente))
  End Function

  Public Shared Function GetLengthSimplificadoMasBytes(numBytes As Long) As String
    If numBytes < 0 Then
      Throw New ArgumentOutOfRangeException("numBytes", "El numero de bites de un fichero no puede ser un valor negativo")
    End If
    ' Same scaled value and unit, followed by the raw count with group separators and no decimals,
    ' right-aligned in 15 columns.
    Dim formato As String = "{0,4:N2} {1,2} [{2,15:N0}] Bytes]"
    Dim valor As Double
    Dim exponente As Integer = 0
    valor = 0
    HacerCalculosInternos(numBytes, exponente, valor)
    Return String.Format(Globalization.CultureInfo.CurrentCulture, formato, valor, GetUnidadCapacidad(exponente), numBytes)
  End Function

  Private Shared Function CalculoExponentePorUnidadCapacidad(unidadCapacidad As EUnidadesCapacidad) As Integer
    Dim exponente As Integer = 0
    Select Case unidadCapacidad
      Case EUnidadesCapacidad.[Byte]
        exponente = 0
      Case EUnidadesCapacidad.Kb
        exponente = 10
      Case EUnidadesCapacidad.MB
        exponente = 20
      Case EUnidadesCapacidad.GB
        exponente = 30
      Case EUnidadesCapacidad.TB
        exponente = 40
      Case EUnidadesCapacidad.PB
        exponente = 50
      Case EUnidadesCapacidad.EB
        exponente = 60
      Case EUnidadesCapacidad.ZB
        exponente = 70
      Case EUnidadesCapacidad.YB
        exponente = 80
      Case EUnidadesCapacidad.None
        Throw New ArgumentOutOfRangeException("unidadCapacidad", "No se ha escogido ninguna unidad de capacidad")
      Case Else
        Throw New ComponentModel.InvalidEnumArgumentException(unidadCapacidad.ToString, CInt(unidadCapacidad), unidadCapacidad.GetType)
    End Select
    Return exponente
  End Function

  ''' <summary>
  ''' Math.Pow returns a Double. 2^60 still fits in a Long, but ZB (2^70) and YB (2^80) exceed
  ''' Long.MaxValue, so Convert.ToInt64 throws OverflowException; it is rethrown with an explanation
  ''' and the original as the inner exception. None and unknown values already fail in
  ''' CalculoExponentePorUnidadCapacidad.
  ''' </summary>
  Friend Shared Function CalculoBitesPorUnaUnidadDeCapacidad(unidadCapacidad As EUnidadesCapacidad) As Long
    Dim exponente As Integer
    Dim numBites As Long = 0
    exponente = CalculoExponentePorUnidadCapacidad(unidadCapacidad)
    Try
      numBites = Convert.ToInt64(Math.Pow(2, exponente))
    Catch ex As OverflowException
      Throw New OverflowException(ex.Message & Environment.NewLine &
                                  "El numero de bytes que contiene" & Environment.NewLine &
                                  "un Zettabytes  (ZB) [2^70 =     1 180 591 620 717 411 303 424 (bytes)]" & Environment.NewLine &
                                  "o un Yottabyte (YB) [2^80 = 1 208 925 819 614 629 174 706 176 (bytes)] " & Environment.NewLine &
                                  "es superior al valor maximo de un numero Long [9 223 372 036 854 775 807]", ex)
    Catch ex As Exception
      Throw
    End Try
    Return numBites
  End Function

  Public Shared Function CalcularBitesTotales(cantidad As Decimal, unidadCapacidad As EUnidadesCapacidad) As Long
    Dim bitesPorUnidad As Long = CalculoBitesPorUnaUnidadDeCapacidad(unidadCapacidad)
    ' The Decimal product is rounded up to whole bytes: 1.5 Kb gives 1536, and 0.001 Kb gives
    ' 1.024, rounded up to 2. A product above Long.MaxValue makes Convert.ToInt64 throw
    ' OverflowException.
    Dim bitesTotales As Long = Convert.ToInt64(Math.Ceiling(cantidad * bitesPorUnidad))
    Return bitesTotales
  End Function

  Private Sub DisposeObjetosAdministrados()
    _numBytesTotales = 0
  End Sub

  Public Property IsDisposed As Boolean
    Get
      Return _isDisposed
    End Get
    Private Set(value As Boolean)
      _isDisposed = value
    End Set
  End Property

  Protected Overrides Sub Finalize()
    Try
      Dispose(False)
    Finally
      MyBase.Finalize()
    End Try
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
  End Sub

  ''' <summary>
  ''' quienLLama is True from Dispose and False from the finalizer, which skips the managed reset.
  ''' IsDisposed is set in Finally, so a second call does nothing even if the reset throws.
  ''' SuppressFinalize keeps the finalizer from running after an explicit Dispose.
  ''' </summary>
  Protected Friend Sub Dispose(quienLLama As Boolean)
    If Not IsDisposed Then
      Try
        If quienLLama Then
          DisposeObjetosAdministrados()
        End If
      Finally
        IsDisposed = True
        GC.SuppressFinalize(Me)
      End Try
    End If
  End Sub

End Class
End Namespace
