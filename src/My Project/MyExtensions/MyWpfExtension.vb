Namespace My

    ''' <summary>
    ''' Extensión de My para aplicaciones WPF: My.Log
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension

        Private ReadOnly s_Log As New Global.Microsoft.VisualBasic.Logging.Log

        ''' <summary>
        ''' Registro de la aplicación
        ''' </summary>
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log
            End Get
        End Property

    End Module

End Namespace
