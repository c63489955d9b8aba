' Drives the main window of a file hash tool. It restores and saves window placement and the
' always-on-top option through My.Settings when the window is initialized and when it closes. It
' runs one hash calculation at a time on the chosen file. AccionButtonCalcularHash builds a
' HashCalculosAsincronos for the selected algorithm, starts it and polls it every 100 ms on the
' GUI thread, while Cancelar or Terminar may release the shared _objHash field between polls.
' After a run, _objHash and _objIntervalo stay alive, so Comprobar can compare the result with the
' user's text and the report can be built from them.
Imports System.Globalization
Imports WpfHash2012Gui.Util.Criptografia
Imports WpfHash2012Gui.Util.Lanzar
Imports WpfHash2012Gui.Util.Numeros.UnidadesCapacidadDiscos
Imports WpfHash2012Gui.Util.Fechas
Imports WpfHash2012Gui.Util.Ayuda.MenuAyudaWpf

''' <summary>
''' Proyeco GUI para la utilización de las clases de procesos Hash.
''' Se encarga de capturar eventos de la información y representarlos.
''' </summary>
''' <remarks></remarks>
Public Class MainWindow

    ''' <summary>
    ''' Donde almacenamos el últim proceso de calculo de Hash
    ''' </summary>
    ''' <remarks></remarks>
    Private _objHash As HashCalculosAsincronos = Nothing
    ''' <summary>
    ''' Holds the start and end timestamps of the latest run. Its Duracion feeds both the progress
    ''' text and the report. It is replaced only when a calculation actually starts.
    ''' </summary>
    Private _objIntervalo As Iso8601Intervalo

    ''' <summary>
    ''' Donde almacenamos el tamaño reducido del fichero
    ''' </summary>
    ''' <remarks></remarks>
    Private _tamañoReducidoFichero As String = String.Empty


    ''' <summary>
    ''' Settings are applied while the window is being initialized, before it is first shown.
    ''' </summary>
    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        CargaDatosDeSettings()
    End Sub

    ''' <summary>
    ''' Closing is raised both by the title bar close and by Terminar's Me.Close, so placement is
    ''' saved on both paths.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        GuardaDatosEnSettings()
    End Sub

    Private Sub CargaDatosDeSettings()
        Try
            ' A stored Left of 0 or less skips all four values, so a first run with default
            ' settings keeps the XAML placement. A window saved at Left 0 is likewise left at its
            ' default placement.
            If Convert.ToInt32(My.Settings.MainWindow_Left) > 0 Then
                Left = My.Settings.MainWindow_Left
                Top = My.Settings.MainWindow_Top
                Width = My.Settings.MainWindow_Width
                Height = My.Settings.MainWindow_Height
            End If

            'Alternos de forma
            Topmost = My.Settings.MainWindow_TopMost
            MenuVentanaSiempreVisible.IsChecked = My.Settings.MainWindow_TopMost

        Catch ex As System.Configuration.ConfigurationException
            ' Configuration errors are only logged, so a damaged settings file does not stop the
            ' window from opening. Any other exception is logged and rethrown.
            My.Log.WriteException(ex, TraceEventType.Warning, "Ocurrió durante el proceso de Lectura de datos de 'Settings'  " & Environment.NewLine & ex.Message)

        Catch ex As Exception
            My.Log.WriteException(ex, TraceEventType.Warning, "Ocurrió durante el proceso de Lectura de datos de 'Settings' " & Environment.NewLine & ex.Message)
            Throw
        End Try
    End Sub

    Private Sub GuardaDatosEnSettings()
        Try
            ' When the window is maximized or minimized, Left and Top come from RestoreBounds, the
            ' normal-state rectangle, so the next start does not reuse the maximized position.
            ' Width and Height keep whatever was saved before.
            If WindowState <> Windows.WindowState.Normal Then
                My.Settings.MainWindow_Left = RestoreBounds.Left
                My.Settings.MainWindow_Top = RestoreBounds.Top
            Else
                My.Settings.MainWindow_Left = Left
                My.Settings.MainWindow_Top = Top
                My.Settings.MainWindow_Width = Width
                My.Settings.MainWindow_Height = Height
            End If

            'Alternos de forma
            My.Settings.MainWindow_TopMost = Topmost

            'Guardamos los datos
            My.Settings.Save()

        Catch ex As System.Configuration.ConfigurationException
            My.Log.WriteException(ex, TraceEventType.Warning, "Ocurrió durante el proceso de guardado de datos en 'Settings' " & Environment.NewLine & ex.Message)

        Catch ex As Exception
            My.Log.WriteException(ex, TraceEventType.Warning, "Ocurrió durante el proceso de guardado de datos en 'Settings' " & Environment.NewLine & ex.Message)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' The menu route skips this reset, but AccionButtonCalcularHash clears the labels itself as
    ''' well.
    ''' </summary>
    Private Sub ButtonCalcularHash_Click(sender As Object, e As RoutedEventArgs)
        LabelMensajesReset()
        AccionButtonCalcularHash()
    End Sub

    Private Sub ButtonTerminar_Click(sender As Object, e As RoutedEventArgs)
        AccionButtonTerminar()
    End Sub

    Private Sub ButtonComprobar_Click(sender As Object, e As RoutedEventArgs)
        AccionButtonComprobar()
    End Sub

    Private Sub ButtonCancelar_Click(sender As Object, e As RoutedEventArgs)
        AccionButtonCancelar()
    End Sub

    ''' <summary>
    ''' Async Sub, so the polling loop can await without blocking the GUI thread. Exceptions inside
    ''' the Try are caught and shown in the result box instead of reaching the caller.
    ''' </summary>
    Private Async Sub AccionButtonCalcularHash()
        Dim hashMetodoCalculo As HashMetodosE = HashMetodosE.None
        Dim txtTamañoDelFichero As String = String.Empty

        'Deshabilitados los botones
        BotonesReset()

        'Limpiamos el mensaje
        LabelMensajesReset()

        'Limpiamos el mensaje de errores de Archivo
        Me.UC_NombreFichero1.ZSetErrorClear()

        'Deshabilitamos lo que no este en uso -> para el modo multihilo
        Me.MenuArchivoCalcularHash.IsEnabled = False
        ' BotonesReset first enables everything, then this block switches to the running state.
        ' Only Cancelar and the Terminar menu stay usable, and the algorithm choice is locked for
        ' the whole run.
        Me.MenuArchivoNuevo.IsEnabled = False
        Me.MenuArchivoVerInforme.IsEnabled = False
        Me.MenuArchivoTerminar.IsEnabled = True 'no se permite salirse sin cancelar

        Me.ButtonCancelar.IsEnabled = True
        Me.ButtonComprobar.IsEnabled = False
        Me.ButtonCalcularHash.IsEnabled = False
        Me.ButtonTerminar.IsEnabled = False

        Me.StackPanelTipoHash.IsEnabled = False

        Try
            ' An invalid file skips the run entirely and shows the error on the file box. The
            ' Finally block still stamps an end time and resets the buttons.
            If UC_NombreFichero1.ZIsValid Then
                'Leemos el radio buton que este pulsado en estos momentos
                hashMetodoCalculo = GetRadioButtonPulsado()

                'Obtenemos el tamaño del fichero 
                txtTamañoDelFichero = GetLengthSimplificado(Me.UC_NombreFichero1.ZToFileInfo.Length)

                'Creamos el objeto de calculo
                ' The previous one is released first; if the new one fails, the report shows "not calculated".
                If _objHash IsNot Nothing Then _objHash.Dispose()
                _objHash = Nothing
                ' The constructor takes the file and the algorithm. If it throws, _objHash stays
                ' Nothing and the message appears through the generic error branch.
                _objHash = New HashCalculosAsincronos(UC_NombreFichero1.ZToFileInfo, hashMetodoCalculo)

                'Creamos 
                _objIntervalo = New Iso8601Intervalo()

                'Capturamos la hora de salida
                _objIntervalo.SetFechaInicioUtcNow()

                'Iniciamos el calculo
                _objHash.CalculoAsincrono()

                'Vamos mostrando los datos configurados, para que el usuario sepa como vamos...
                Do
                    'Mostramos progreso desde el hilo de la GUI
                    Me.Uc_TextBoxValorHashCalculado.ZText = String.Format(CultureInfo.CurrentCulture, _
                                                                          "Tamaño del fichero [{0}]. Tiempo de cálculo trascurrido [{1:00}:{2:00}:{3:00},{4:0000}]", _
                                                                          txtTamañoDelFichero, _objIntervalo.Duracion.Hours, _objIntervalo.Duracion.Minutes, _objIntervalo.Duracion.Seconds, _objIntervalo.Duracion.Milliseconds)

                    ' The GUI thread is free while it waits; Cancelar and Terminar release _objHash then.
                    Await Task.Delay(100)
                    ' Cancelar and Terminar set _objHash to Nothing during the delay. Throwing
                    ' here turns that into the cancelled message instead of a
                    ' NullReferenceException on the loop test. The loop always runs at least once,
                    ' so even an instant result waits 100 ms. Each field of the progress text is
                    ' zero-padded: for example, 1 minute 5.25 seconds shows as [00:01:05,0250].
                    If _objHash Is Nothing Then Throw New OperationCanceledException()
                Loop While Not _objHash.CalculoAsincronoIsCompleted

                'Mostramos el dato final
                Me.Uc_TextBoxValorHashCalculado.ZText = _objHash.ValorHash
            Else
                Me.UC_NombreFichero1.ZSetError("Datos de entrada no son validos")
                Me.Uc_TextBoxValorHashCalculado.ZClear()
            End If

        Catch ex As OperationCanceledException
            ' The cancelled text and the error text both replace the hash and are not empty, so a
            ' later Comprobar shows the mismatch label rather than the not-calculated one.
            Me.Uc_TextBoxValorHashCalculado.ZText = "Cancelado por el usuario"

        Catch ex As Exception
            ' If the failure came after _objHash was created, the object is not released here, so
            ' Ver informe can still build a report from it.
            Me.Uc_TextBoxValorHashCalculado.ZText = "ERROR - " & ex.Message

        Finally
            ' The guard matters when the first run has an invalid file, because no interval exists
            ' yet. On later invalid runs, the previous interval receives a new end time.
            If _objIntervalo IsNot Nothing Then
                _objIntervalo.SetFechaFinalUtcNow()
            End If

            'Deshabilitados los botones
            BotonesReset()
        End Try
    End Sub

    ''' <summary>
    ''' Both objects are released before closing. If a pending polling loop resumes, it finds
    ''' _objHash Nothing and leaves through the cancelled branch. Me.Close then raises Closing,
    ''' which saves the settings.
    ''' </summary>
    Private Sub AccionButtonTerminar()
        'Liberamos
        If _objHash IsNot Nothing Then
            If Not _objHash.IsDisposed Then
                _objHash.Dispose()
            End If

            _objHash = Nothing
        End If

        If _objIntervalo IsNot Nothing Then
            If Not _objIntervalo.IsDisposed Then
                _objIntervalo.Dispose()
            End If

            _objIntervalo = Nothing
        End If

        _tamañoReducidoFichero = Nothing

        Me.Close()
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order, so an empty expected value takes precedence over a missing
    ''' hash. Only one label ends up visible, because LabelMensajesReset hid them all first.
    ''' </summary>
    Private Sub AccionButtonComprobar()
        'Reseteamos botones y mensajes
        BotonesReset()
        LabelMensajesReset()

        'Limpiamos el mensaje de errores de Archivo
        Me.UC_NombreFichero1.ZSetErrorClear()

        'Comprobamos si el campo de texto de valor de comprobacion eta vacio
        If Me.Uc_TextBoxComprobacionValores.ZIsEmpty Then
            Me.LabelCadenaNoValida.Visibility = Windows.Visibility.Visible
            Return
        End If

        If Me.Uc_TextBoxValorHashCalculado.ZIsEmpty Then
            Me.LabelHashNoCalculado.Visibility = Windows.Visibility.Visible
            Return
        End If

        ' Plain string equality between the two boxes, with no trimming done here. For example, a
        ' pasted value with a trailing space shows the error label.
        If Me.Uc_TextBoxValorHashCalculado.ZText = Me.Uc_TextBoxComprobacionValores.ZText Then
            Me.LabelHashCorrecto.Visibility = Windows.Visibility.Visible
        Else
            Me.LabelHashError.Visibility = Windows.Visibility.Visible
        End If

    End Sub

    ''' <summary>
    ''' CancelTask asks the running calculation to stop. Disposing and clearing the field right
    ''' after is what the polling loop in AccionButtonCalcularHash detects after its next 100 ms
    ''' delay, so the run ends with the cancelled message and a button reset. If no calculation was
    ''' ever started, this does nothing.
    ''' </summary>
    Private Sub AccionButtonCancelar()
        If _objHash IsNot Nothing Then
            'Intentamos cancelar
            _objHash.CancelTask()

            'Liberamos
            If _objHash IsNot Nothing Then
                If Not _objHash.IsDisposed Then
                    _objHash.Dispose()
                End If

                _objHash = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' La acción de mostar el informe
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AccionMostarInformeEnNotepad()
        ' A cleared _objHash blocks the report, because ToInforme reads it and _objIntervalo
        ' without checks. That covers never run, cancelled, or failed construction.
        If _objHash Is Nothing Then
            'Reiniciamos los botones
            LabelMensajesReset()
            Me.LabelHashNoCalculado.Visibility = Windows.Visibility.Visible
            Return
        End If

        WpfLanzarNotepad.MostarTextoToNotePad(ToInforme)
    End Sub

    ''' <summary>
    ''' Método auxiliar para calcular la opción seleccionada en el los RadioButton
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetRadioButtonPulsado() As HashMetodosE
        ' The radio buttons are tested in a fixed order, MD5 first. IsChecked is a nullable
        ' Boolean, so comparing it with True treats an indeterminate state as unchecked.
        Dim hashMetodoCalculo As HashMetodosE = HashMetodosE.None

        If RadioButtonMd5.IsChecked = True Then
            hashMetodoCalculo = HashMetodosE.Md5Hash

        ElseIf RadioButtonSha1.IsChecked = True Then
            hashMetodoCalculo = HashMetodosE.Sha1Hash

        ElseIf RadioButtonSha256.IsChecked = True Then
            hashMetodoCalculo = HashMetodosE.Sha256Hash

        ElseIf RadioButtonSha384.IsChecked = True Then
            hashMetodoCalculo = HashMetodosE.Sha384Hash

        ElseIf RadioButtonSha512.IsChecked = True Then
            hashMetodoCalculo = HashMetodosE.Sha512Hash

        End If

        ' With nothing selected, MD5 is both returned and checked in the UI, so the visible choice
        ' matches the algorithm actually used.
        If hashMetodoCalculo = HashMetodosE.None Then
            RadioButtonMd5.IsChecked = True
            hashMetodoCalculo = HashMetodosE.Md5Hash
        End If

        Return hashMetodoCalculo
    End Function

    ''' <summary>
    ''' Mostramos el informe
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ToInforme() As String
        ToInforme = String.Empty
        ' The text is written with the current culture. {0,-17} left-aligns each label in a
        ' 17-character column, so every value lines up in its brackets.
        Using sw As New IO.StringWriter(CultureInfo.CurrentCulture)
            sw.WriteLine(" ")
            sw.WriteLine("------------------------------------")
            ' The UTC date is padded to 20 characters before the literal Z is appended.
            sw.WriteLine("{0,-17} [{1,-20}Z]", "Fecha UTC ", DateTime.UtcNow)
            ' "F" is the current culture's full date and long time pattern.
            sw.WriteLine("{0,-17} [{1}]", "Fecha local ", DateTime.Now.ToString("F"))
            sw.WriteLine("{0,-17} [{1}]", "Ruta  Fichero ", _objHash.ToFileInfo.DirectoryName)
            sw.WriteLine(" ")
            sw.WriteLine("{0,-17} [{1}]", "Nombre Fichero ", _objHash.ToFileInfo.Name)
            sw.WriteLine("{0,-17} [{1}]", "Tamaño en bytes", _objHash.ToFileInfo.Length)
            ' The algorithm name fills the label column, so the hash line lines up with the
            ' others.
            sw.WriteLine("{0,-17} [{1}] ", _objHash.ValorHashMetodoCalculo, _objHash.ValorHash)
            sw.WriteLine(" ")
            ' _objIntervalo is read unchecked. Each run creates it right after _objHash, so a
            ' non-Nothing _objHash means it exists.
            sw.WriteLine("{0,-17} [{1}] ", "Tiempo de calculo", _objIntervalo.WriteDuracionProcesoToString)

            'Pie del informe
            sw.WriteLine(" ")
            sw.WriteLine("' / Eof informe ")
            sw.WriteLine(" ")

            'Lo anexamos
            sw.Flush()

            'Devolvemos con timestamp
            ToInforme = sw.ToString
        End Using
    End Function

    ''' <summary>
    ''' Idle state: every menu and button is enabled except Cancelar, which only a running
    ''' calculation turns on.
    ''' </summary>
    Private Sub BotonesReset()

        Me.MenuArchivoCalcularHash.IsEnabled = True
        Me.MenuArchivoNuevo.IsEnabled = True
        Me.MenuArchivoVerInforme.IsEnabled = True
        Me.MenuArchivoTerminar.IsEnabled = True

        Me.ButtonCancelar.IsEnabled = False
        Me.ButtonComprobar.IsEnabled = True
        Me.ButtonCalcularHash.IsEnabled = True
        Me.ButtonTerminar.IsEnabled = True

        Me.StackPanelTipoHash.IsEnabled = True
    End Sub

    Private Sub LabelMensajesReset()
        ' Hidden rather than Collapsed keeps each label's layout space, so the window does not
        ' shift when a label becomes visible.
        Me.LabelHashCorrecto.Visibility = Windows.Visibility.Hidden
        Me.LabelHashError.Visibility = Windows.Visibility.Hidden

        Me.LabelHashInicial.Visibility = Windows.Visibility.Hidden
        Me.LabelCadenaNoValida.Visibility = Windows.Visibility.Hidden
        Me.LabelHashNoCalculado.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Shows the neutral status after the expected value or the algorithm changes, replacing any
    ''' earlier correct or error verdict.
    ''' </summary>
    Private Sub AccionLabelHashInicialVisible()
        LabelMensajesReset()
        Me.LabelHashInicial.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub Uc_TextBoxComprobacionValores_ZTextChanged(sender As Object, e As System.EventArgs) Handles Uc_TextBoxComprobacionValores.ZTextChanged
        AccionLabelHashInicialVisible()
    End Sub

#Region "Barra de menu"

    'Menu archivo
    Private Sub MenuArchivoNuevo_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        AccionMenuArchivoNuevo()
    End Sub

    Private Sub MenuArchivoTerminar_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        AccionButtonTerminar()
    End Sub


    Private Sub MenuArchivoCalcularHash_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        AccionButtonCalcularHash()
    End Sub

    Private Sub MenuArchivoVerInforme_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        AccionMostarInformeEnNotepad()
    End Sub

    ''' <summary>
    ''' Clears the inputs and results but keeps _objHash, so Ver informe still reports the last run
    ''' after Nuevo.
    ''' </summary>
    Private Sub AccionMenuArchivoNuevo()
        'Reseteamos las cajas de texto
        Me.UC_NombreFichero1.ZClear()
        Me.Uc_TextBoxComprobacionValores.ZClear()
        Me.Uc_TextBoxValorHashCalculado.ZClear()

        'Reiniciamos los botones
        BotonesReset()
        LabelMensajesReset()
    End Sub

    'Menu ventana
    Private Sub MenuVentanaSiempreVisible_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The check mark is flipped here and Topmost follows it. The value is written to settings
        ' only when the window closes.
        MenuVentanaSiempreVisible.IsChecked = Not MenuVentanaSiempreVisible.IsChecked
        Topmost = MenuVentanaSiempreVisible.IsChecked
    End Sub

    'Menu herramientas
    Private Sub MenuHerramientasCalculadora_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        WpfLanzarCalculadora.TryLanzarCalculadora()
    End Sub

    Private Sub MenuHerramientasBlokDeNotas_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        WpfLanzarNotepad.TryLanzarNotepad()
    End Sub


    Private Sub MenuHerramientasNavegador_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        WpfLanzarNavegador.TryLanzarNavegadorPorDefecto()
    End Sub

    'Menu Música
    Private Sub MenuMusicaCaravanseray_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        WpfLanzarLink.TryDobleClick("http://www.youtube.com/watch?v=h15G9OdV-ZU")
    End Sub

    'Menu ayuda
    Private Sub MenuAyudaContenidos_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        AccionDeMenuAyudaContenidos()
    End Sub

    Private Sub MenuAyudaSoporteTecnico_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        AccionDeMenuAyudaSoporteTecnico()
    End Sub

    Private Sub MenuAyudaInforarError_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        AccionDeMenuAyudaInformarDeUnBUGoMejora()
    End Sub

    Private Sub MenuAyudaBuscarActualizaciones_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        WpfLanzarLink.TryDobleClick("http://updates.example/web2008/documentos/informatica/herramientas/Md5/Md5.html")
    End Sub

    'Menu wikipeida

    Private Sub MenuAyudaAcercaDe_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The about box is modal, so the main window is blocked until it closes.
        Dim objVentana As New WpfWindowAcercaDe
        objVentana.ShowDialog()
    End Sub

    Private Sub MenuAyudaWikipediaFuncionHash_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        WpfLanzarLink.TryDobleClick("http://es.wikipedia.org/wiki/Hash")
    End Sub
    Private Sub MenuAyudaWikipediaFuncionMd5_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        WpfLanzarLink.TryDobleClick("http://es.wikipedia.org/wiki/MD5")
    End Sub

    Private Sub MenuAyudaWikipediaHashAlgorithm_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        WpfLanzarLink.TryDobleClick("http://es.wikipedia.org/wiki/Secure_Hash_Algorithm")
    End Sub
#End Region

    ''' <summary>
    ''' Clearing the calculated value on an algorithm change stops Comprobar from matching a hash
    ''' made with the previously selected method.
    ''' </summary>
    Private Sub AccionRadioButtonPulsado()

        'Status
        AccionLabelHashInicialVisible()

        'Reseteo caja nombre resultado
        Uc_TextBoxValorHashCalculado.ZClear()
    End Sub

End Class
