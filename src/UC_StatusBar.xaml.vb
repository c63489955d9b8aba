Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Windows.Controls

Public Class UC_StatusBar
    Private Const AÑO_CREACION As Integer = 2012
    '
    Public Sub New()

        ' Llamada necesaria para inicializar los componentes de diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        '
    End Sub

    ''' <summary>
    ''' Fills the label as soon as the XAML is loaded, so the bar is never blank at start-up.
    ''' </summary>
    Private Sub UC_StatusBar_Initialized(sender As Object, e As System.EventArgs) Handles Me.Initialized
        '
        StatusBarNombreQuadedex.Content = Me.GetText
        '
    End Sub

    Public Sub Reset()
        '
        StatusBarNombreQuadedex.Content = Me.GetText
        '
    End Sub

    ''' <summary>
    ''' Obtiene o establece el contenido de la barra de estado
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Content() As String
        '
        Get
            '
            Return System.Convert.ToString(StatusBarNombreQuadedex.Content)
            '
        End Get
        '
        Set(value As String)
            '
            StatusBarNombreQuadedex.Content = Value
            '
        End Set
        '
    End Property


    Public ReadOnly Property GetText() As String
        '
        Get
            Return ResetTextoBarra()
            '
        End Get
        '
    End Property

    Public Function ResetTextoBarra() As String
        '
        Dim laCadena As String = String.Empty
        '
        Try
            '
            Using textoSalida = New StringWriter(CultureInfo.CurrentCulture)
                '
                textoSalida.Write(" © Autor 'autor01' Ejemplo")
                textoSalida.Write(String.Format(CultureInfo.CurrentCulture, ", {0}", {AÑO_CREACION.ToString(CultureInfo.CurrentCulture)}))
                ' For a later year Y the line ends ", 2012-Y ". In 2012 it ends ", 2012" with no
                ' range and no trailing space.
                If DateTime.Now.Year > AÑO_CREACION Then
                    textoSalida.Write(String.Format(CultureInfo.CurrentCulture, "-{0} ", {DateTime.Now.Year.ToString(CultureInfo.CurrentCulture)}))
                End If
                '
                'recogemos el texto del buffer y perdemos la referencia al StringWriter
                textoSalida.Flush()
                '
                laCadena = textoSalida.ToString
                '
            End Using
            '
        Catch ex As Exception
            '
            laCadena = " © Autor 'autor01' Ejemplo"
            '
            'hacemos caso omiso del codigo fuente, no realizamos ninguna accion
        End Try
        '
        Return laCadena
        '
    End Function

End Class
