'''<summary>
'''UC_StatusBar
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
 Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class UC_StatusBar
    Inherits Global.System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''DockPanelStatusBar
    '''</summary>
    Friend WithEvents DockPanelStatusBar As Global.System.Windows.Controls.DockPanel
    
    '''<summary>
    '''StatusBarQuadedex
    '''</summary>
    Friend WithEvents StatusBarQuadedex As Global.System.Windows.Controls.Primitives.StatusBar
    
    '''<summary>
    '''StatusBarImagen
    '''</summary>
    Friend WithEvents StatusBarImagen As Global.System.Windows.Controls.Primitives.StatusBarItem
    
    '''<summary>
    '''GridBanderaEspaña
    '''</summary>
    Friend WithEvents GridBanderaEspaña As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''RectangleSuperiorRojo
    '''</summary>
    Friend WithEvents RectangleSuperiorRojo As Global.System.Windows.Shapes.Rectangle
    
    '''<summary>
    '''RectangleCentroAmaraillo
    '''</summary>
    Friend WithEvents RectangleCentroAmaraillo As Global.System.Windows.Shapes.Rectangle
    
    '''<summary>
    '''RectangleInferiorRojo
    '''</summary>
    Friend WithEvents RectangleInferiorRojo As Global.System.Windows.Shapes.Rectangle
    
    '''<summary>
    '''StatusBarNombreQuadedex
    '''</summary>
    Friend WithEvents StatusBarNombreQuadedex As Global.System.Windows.Controls.Primitives.StatusBarItem
    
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
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/WpfHash2012Gui;component/10_presentacion/uc_statusbar/uc_statusbar.xaml", Global.System.UriKind.Relative)
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.DockPanelStatusBar = CType(target,Global.System.Windows.Controls.DockPanel)
            Return
        End If
        If (connectionId = 2) Then
            Me.StatusBarQuadedex = CType(target,Global.System.Windows.Controls.Primitives.StatusBar)
            Return
        End If
        If (connectionId = 3) Then
            Me.StatusBarImagen = CType(target,Global.System.Windows.Controls.Primitives.StatusBarItem)
            Return
        End If
        If (connectionId = 4) Then
            Me.GridBanderaEspaña = CType(target,Global.System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 5) Then
            Me.RectangleSuperiorRojo = CType(target,Global.System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 6) Then
            Me.RectangleCentroAmaraillo = CType(target,Global.System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 7) Then
            Me.RectangleInferiorRojo = CType(target,Global.System.Windows.Shapes.Rectangle)
            Return
        End If
        If (connectionId = 8) Then
            Me.StatusBarNombreQuadedex = CType(target,Global.System.Windows.Controls.Primitives.StatusBarItem)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
