'''<summary>
'''Uc_TextBoxSimpleMultihilos
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
 Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class Uc_TextBoxSimpleMultihilos
    Inherits Global.System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''TextBoxContenido
    '''</summary>
    Friend WithEvents TextBoxContenido As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''ButtonBorrarContenido
    '''</summary>
    Friend WithEvents ButtonBorrarContenido As Global.System.Windows.Controls.Button
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/WpfHash2012Gui;component/10_presentacion/uc_textboxsimplemultihilos/uc_textboxsimplemultihilos.xaml", Global.System.UriKind.Relative)
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.TextBoxContenido = CType(target,Global.System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 2) Then
            Me.ButtonBorrarContenido = CType(target,Global.System.Windows.Controls.Button)
            AddHandler Me.ButtonBorrarContenido.Click, New Global.System.Windows.RoutedEventHandler(AddressOf Me.ButtonBorrarContenido_Click)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
