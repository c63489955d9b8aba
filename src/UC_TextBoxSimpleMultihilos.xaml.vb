Imports System.Windows.Controls

''' <summary>
''' Text box with a clear button. Writes to the text go through the Dispatcher. Reads go straight to
''' the inner TextBox.
''' </summary>
Public Class Uc_TextBoxSimpleMultihilos

    Public Sub New()

        ' Llamada necesaria para inicializar los componentes de diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        '
    End Sub

    ''' <summary>
    ''' Raised on every change of the inner text box, after its tooltip is updated. The sender and
    ''' args are those of the inner TextBox.
    ''' </summary>
    Public Event ZTextChanged As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Se ha modificado el contenido del Textbox
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TextBoxContenido_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxContenido.TextChanged
        '
        Me.TextBoxContenido.ToolTip = Me.TextBoxContenido.Text
        '
        RaiseEvent ZTextChanged(sender, e)
        '
    End Sub

    ''' <summary>
    ''' Establecemos el valor de forma en que estamos seguros que no se producen error en la multitarea
    ''' </summary>
    ''' <param name="unTexto">Valor a establecer</param>
    ''' <remarks></remarks>
    Private Sub SetValor(ByVal unTexto As String)
        '
        'estamos seguro que se ejecutara a traves de la bomba de mensajes del Windows Runtime y aun que haya multitarea activada no tendremos problema
        Me.Dispatcher.Invoke(New Action(Sub() TextBoxContenido.Text = unTexto), Windows.Threading.DispatcherPriority.ApplicationIdle)
        '
    End Sub

    ''' <summary>
    ''' Obtenemos o establecemos el valor del contenido del TextBox
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ZText() As String
        '
        Get
            ' Read directly from the control, without going through the Dispatcher.
            Return Me.TextBoxContenido.Text
            '
        End Get
        '
        Set(ByVal value As String)
            '
            ' Off the dispatcher thread the text is not read; the new one is always dispatched.
            If Not Me.Dispatcher.CheckAccess() OrElse Me.TextBoxContenido.Text <> value Then
                '
                SetValor(value)
                '
            End If
            '
        End Set
        '
    End Property

    ''' <summary>
    ''' Interface publica para poder referenciar <see cref="ZText"></see>
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Text() As String
        '
        Get
            ' Shares its store with ZText. Assigning the value already shown does nothing and
            ' raises no ZTextChanged.
            Return ZText
            '
        End Get
        '
        Set(ByVal value As String)
            '
            ZText = value
            '
        End Set
        '
    End Property


    ''' <summary>
    ''' vacia el contenido del Textbos
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ZClear()
        '
        ZText = String.Empty
        '
    End Sub

    ''' <summary>
    ''' determina sie l TextBos esta vacio
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ZIsEmpty() As Boolean
        '
        Return String.IsNullOrWhiteSpace(ZText)
        '
    End Function

    ''' <summary>
    ''' Se pulsa en el boton de borrar el contenido
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonBorrarContenido_Click(sender As Object, e As Windows.RoutedEventArgs)
        '
        ZText = String.Empty
        '
    End Sub

    ''' <summary>
    ''' Only blocks typing. The clear button still empties the box, because it sets the text from
    ''' code.
    ''' </summary>
    Public Property ZIsReadOnly() As Boolean
        '
        Get
            Return Me.TextBoxContenido.IsReadOnly
            '
        End Get
        '
        Set(value As Boolean)
            '
            Me.TextBoxContenido.IsReadOnly = value
            '
        End Set
        '
    End Property

End Class
