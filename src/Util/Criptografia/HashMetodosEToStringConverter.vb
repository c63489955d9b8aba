Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Util.Criptografia

''' <summary>
''' Modela la convesión del <see cref="HashMetodosE"/> a un valor equivalente en cadena para legibilidad en los datos en la interface.
''' Y viceversa, de valores de cadena a <see cref="HashMetodosE"/> para guardar en el modelo de la Vm de datos
''' <remarks> 
''' <example>
''' <code>
'''  Dim c = New TextBox() With { .CharacterCasing = CharacterCasing.Upper }
'''  Dim cvt As ValueConverter(Of HashMetodosE, String) = Function(d) d.toString() 
'''  Dim b As New Binding()
'''  b.Converter = cvt
'''  Dim valorStr As String = c.Text
'''  Dim valorHm = CType(b.Converter.Convert(valorStr, Nothing, Nothing, Nothing), HashMetodosE)
'''  
'''  Dim cvtback As ValueConverter(Of String, HashMetodosE) = Function(d) ParseReturn(
'''                                         d, StringComparison.OrdinalIgnoreCase, HashMetodosE.None, "Ninguna")
'''  Dim b2 As New Binding()
'''  b2.Converter = cvtback
'''  Dim valorHm = HashMetodosE.Md5Hash
'''  Dim valorStr = DirectCast(b2.Converter.ConvertBack(valorHm, Nothing, Nothing, Nothing), String) 
''' </code>
''' </example>
''' </remarks>
''' </summary>
<System.Windows.Data.ValueConversion(GetType(HashMetodosE), GetType(String))>
Friend Class HashMetodosEToStringConverter
    Implements IValueConverter
    
#Region "Conversion of HashMetodosE to String"
    ''' <summary>
    ''' Typed entry for code outside bindings: an unmapped enum value becomes an ArgumentException
    ''' instead of UnsetValue.
    ''' </summary>
    Public Function Convert(value As HashMetodosE) As String
        Dim strType As Type = GetType(String)
        Dim result = Convert(value, strType, Nothing, CultureInfo.CurrentCulture)
        If result Is DependencyProperty.UnsetValue Then
            Throw New ArgumentException("Ha habido un problema en la conversion del tipo [MetodosHashE] al tipo [System.String] " _
                                        )

        End If

        Return System.Convert.ToString(result, CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Typed entry for code outside bindings: unknown text raises ArgumentException, and null text
    ''' raises ArgumentNullException from the inner overload.
    ''' </summary>
    Public Function ConvertBack(value As String) As HashMetodosE
        Dim hmType As Type = GetType(HashMetodosE)
        Dim result = ConvertBack(value, hmType, Nothing, CultureInfo.CurrentCulture)
        If result Is DependencyProperty.UnsetValue Then
            Throw New ArgumentException("Ha habido un problema en la conversion del tipo [System.String] al tipo [MetodosHashE]  " _
                                        )

        End If

        Return CType(result, HashMetodosE)
    End Function
#End Region


    ''' <summary>
    ''' Convierte el valor a objecter target <typeparamref name="TTarget"/> del tipo [System.String] (System.Convert.ToString)
    ''' </summary>
    ''' <param name="value">Valor a transformar</param>
    ''' <param name="targetType">Tipo destino en la conversión</param>
    ''' <param name="parameter">Parametro NO usado</param>
    ''' <param name="culture">Informacion de la cultura actual</param>
    ''' <returns><typeparamref name="TTarget"/>Objeto de salida en el formato del destino</returns>
    ''' <exception cref="ArgumentNullException">value</exception>
    ''' <exception cref="ArgumentException">targetType</exception>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Throw New ArgumentNullException("value", "El valor de entrada no debe de ser nulo")
        End If

        ' The target type must be exactly String, so a binding that asks for Object as target type
        ' fails here.
        If targetType IsNot GetType(String) Then
            Throw New ArgumentException("El tipo convertido tiene que ser exactamente [System.String] ", "targetType")
        End If

        If culture Is Nothing Then
            Throw New ArgumentNullException("culture", "Necesito el valor de la cultura")
        End If

        Dim sOfResult As String
        Dim modelo As Criptografia.HashMetodosE = HashMetodosE.None
        sOfResult = String.Empty

        modelo = CType(value, HashMetodosE)

        ' These labels are the exact texts ConvertBack parses, so a label changed here must be
        ' changed in the same way there, or values stop round-tripping.
        Select Case modelo
            Case HashMetodosE.None
                sOfResult = "Ninguna"
            Case HashMetodosE.Md5Hash
                sOfResult = "Md5 Hash"
            Case HashMetodosE.Sha1Hash
                sOfResult = "Sha1 Hash"
            Case HashMetodosE.Sha256Hash
                sOfResult = "Sha256 Hash"
            Case HashMetodosE.Sha384Hash
                sOfResult = "Sha384 Hash"
            Case HashMetodosE.Sha512Hash
                sOfResult = "Sha512 Hash"
            ' Enum values outside the six listed members produce DependencyProperty.UnsetValue,
            ' which a WPF binding treats as "no value" instead of an exception.
            Case Else
                Return DependencyProperty.UnsetValue
        End Select

        Return sOfResult
    End Function

    ''' <summary>
    ''' Convierte de vuelta de <typeparamref name="TTarget"/> a <typeparamref name="TSource"/>
    ''' </summary>
    ''' <param name="value">Valor en <typeparamref name="TSource"/></param>
    ''' <param name="targetType">Tipo destino en la conversión</param>
    ''' <param name="parameter">Parametro NO usado</param>
    ''' <param name="culture">Cultura del sistema</param>
    ''' <returns><typeparamref name="TSource"/></returns>
    ''' <exception cref="ArgumentNullException">value</exception>
    ''' <exception cref="ArgumentException">targetType</exception>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        If value Is Nothing Then
            Throw New ArgumentNullException("value", "El valor de entrada no debe de ser nulo")
        End If

        ' Only HashMetodosE itself is accepted as target; a nullable or Object target type throws.
        If targetType IsNot GetType(HashMetodosE) Then
            Throw New ArgumentException("El tipo convertido tiene que ser exactamente [MetodosHashE] ", "targetType")
        End If

        If culture Is Nothing Then
            Throw New ArgumentNullException("culture", "Necesito el valor de la cultura para formatear la salida")
        End If


        Dim modelo As Criptografia.HashMetodosE
        Dim sOfOutput As String
        sOfOutput = String.Empty
        modelo = HashMetodosE.None

        sOfOutput = CType(value, String)
        ' Both the input and every label are upper-cased with the same culture, so matching
        ' ignores case even under cultures with special casing rules. Trim drops outer whitespace,
        ' so " md5 hash " becomes "MD5 HASH" and maps to Md5Hash. Inner spacing must still match
        ' the single space exactly.
        sOfOutput = sOfOutput.ToUpper(culture).Trim()

        Select Case sOfOutput
            Case "Ninguna".ToUpper(culture)
                modelo = HashMetodosE.None
            Case "Md5 Hash".ToUpper(culture)
                modelo = HashMetodosE.Md5Hash
            Case "Sha1 Hash".ToUpper(culture)
                modelo = HashMetodosE.Sha1Hash
            Case "Sha256 Hash".ToUpper(culture)
                modelo = HashMetodosE.Sha256Hash
            Case "Sha384 Hash".ToUpper(culture)
                modelo = HashMetodosE.Sha384Hash
            Case "Sha512 Hash".ToUpper(culture)
                modelo = HashMetodosE.Sha512Hash
            ' Any unrecognised text returns UnsetValue, so the binding gets no value and the model
            ' keeps its previous one.
            Case Else
                Return DependencyProperty.UnsetValue
        End Select

        Return modelo
    End Function

End Class
End Namespace
