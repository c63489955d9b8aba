Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32

Partial Public Class UC_NombreFichero

    ''' <summary>
    ''' Forwards the inner TextBox's TextChanged, with the TextBox as sender and the original
    ''' arguments.
    ''' </summary>
    Public Event ZTextChanged As EventHandler(Of EventArgs)


    Private Sub TextBoxNombreCompletoFichero_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles TextBoxNombreCompletoFichero.TextChanged
        ' The tooltip mirrors the full path, so a long path that is cut off in the box can still
        ' be read.
        TextBoxNombreCompletoFichero.ToolTip = TextBoxNombreCompletoFichero.Text

        RaiseEvent ZTextChanged(sender, e)
    End Sub

    '------------------------------------------------------------------
    ' PROPIEDADES
    '------------------------------------------------------------------
    Public Property Text As String
        Get
            ' Text and ZText both read and write the inner TextBox.
            Return ZText
        End Get
        Set(ByVal value As String)
            ZText = value
        End Set
    End Property

    Public Property ZText As String
        Get
            Return TextBoxNombreCompletoFichero.Text
        End Get
        Set(ByVal value As String)
            TextBoxNombreCompletoFichero.Text = value
        End Set
    End Property

    '------------------------------------------------------------------
    ' METODOS GENERALES
    '------------------------------------------------------------------
    Public Sub AccionBotonExaminar()
        ' The old error is cleared even when the dialog is then cancelled. A cancelled dialog
        ' leaves the text as it was.
        ZSetErrorClear()

        Dim dialogoSeleccionFichero As New Microsoft.Win32.OpenFileDialog

        If (dialogoSeleccionFichero.ShowDialog() = True) Then
            TextBoxNombreCompletoFichero.Text = dialogoSeleccionFichero.FileName
            TextBoxNombreCompletoFichero.ToolTip = TextBoxNombreCompletoFichero.Text
        End If

        dialogoSeleccionFichero = Nothing
    End Sub

    Public Function ZToFileInfo() As FileInfo
        ' The path is not validated here. The FileInfo constructor throws for an empty or
        ' malformed path, so call ZValidate first.
        Dim resultado As New FileInfo(TextBoxNombreCompletoFichero.Text)

        Return resultado
    End Function

    Public Function ZTamañoFicheroEnBytes() As Long
        Dim uc_nombreFichero_ As FileInfo = Me.ZToFileInfo

        ' Length throws FileNotFoundException when the file does not exist.
        Return uc_nombreFichero_.Length
    End Function

    Public Function ZIsEmpty() As Boolean
        Dim resultado As Boolean = False

        ' This is a side effect: whitespace-only text is cleared in the box, which raises
        ' ZTextChanged.
        If (String.IsNullOrWhiteSpace(Text)) Then
            Text = String.Empty
            resultado = True
        End If

        If (Text.Length = 0) Then
            resultado = True
        End If

        Return resultado
    End Function

    Public Sub ZClear()
        ' This clears the error icon as well, unlike the Borrar menu entry.
        TextBoxNombreCompletoFichero.Clear()
        ZSetErrorClear()
    End Sub

    Public Function ZValidate() As ValidationResult
        ZSetErrorClear()

        ' -----------------------------------------------
        ' Corrige alguna posible entrada que sea aceptable
        ' -----------------------------------------------
        Dim correcionNombreFichero_ As ICadenaCorrecciones = New CadenaNombreFicheroCorrecciones
        ' The correction is written back into the box, so the user sees the corrected path before
        ' it is validated.
        TextBoxNombreCompletoFichero.Text = correcionNombreFichero_.CorregirFormato(TextBoxNombreCompletoFichero.Text)
        correcionNombreFichero_ = Nothing

        ' ----------------------------------------------
        ' Valida el formato del Texto
        ' ----------------------------------------------
        Dim rule_nombreFichero As IValidationRule = Nothing
        Dim resultadoVal As ValidationResult = Nothing

        rule_nombreFichero = New cadenaNombreFicheroValidationRule
        ' This checks only the format, not whether the file exists. It does not show the icon;
        ' pass the result to ZSetError for that.
        resultadoVal = rule_nombreFichero.Validate(TextBoxNombreCompletoFichero.Text, System.Globalization.CultureInfo.CurrentCulture)
        rule_nombreFichero = Nothing

        Return resultadoVal
    End Function

    ''' <summary>
    ''' Like ZValidate, this rewrites separators in the box and clears the error icon.
    ''' </summary>
    Public Function ZIsValid() As Boolean
        Dim resultado_ = ZValidate()

        Return resultado_.IsValid
    End Function

    ''' <summary>
    ''' Muestra un error en el Control.
    ''' </summary>
    ''' <remarks>
    ''' Si el argumento ES un error el texto se muestra
    ''' en la propiedad [ToolTip] del icono de error
    ''' 
    ''' Si el argumento NO es un error se oculta el icono
    ''' de error y se borra su propiedad [ToolTip]
    ''' </remarks>
    ''' <param name="resultadoValidacion">
    ''' Un objeto de tipo [ValidationResult]
    ''' </param>
    Public Sub ZSetError(ByVal resultadoValidacion As ValidationResult)
        Dim textoError_ As String = String.Empty

        ' A valid result leaves the text empty, which hides the icon.
        If (resultadoValidacion.IsValid = False) Then
            If (resultadoValidacion.ErrorContent Is Nothing) Then
                textoError_ = String.Empty
            Else
                textoError_ = Convert.ToString(resultadoValidacion.ErrorContent)
            End If
        End If

        Me.ZSetError(textoError_)
    End Sub

    ''' <summary>
    ''' Muestra un error en el Control.
    ''' </summary>
    ''' <remarks>
    ''' Si el argumento existe se muestra
    ''' en la propiedad [ToolTip] del icono de error
    ''' 
    ''' Si el argumento NO existe se oculta el icono
    ''' de error y se borra su propiedad [ToolTip]
    ''' </remarks>
    ''' <param name="texto">Cadena de texto que se visualiza con el icono de error</param>
    Public Sub ZSetError(ByVal texto As String)
        ' Whitespace-only error text counts as no error.
        If (String.IsNullOrWhiteSpace(texto)) Then
            Me.ZSetErrorClear()
        Else
            AuxMuestraError(texto)
        End If
    End Sub

    Private Sub AuxMuestraError(ByVal texto As String)
        Me.LabelImageHighPriority.Visibility = Windows.Visibility.Visible
        Me.LabelImageHighPriority.ToolTip = texto
    End Sub

    Public Sub ZSetErrorClear()
        ' Hidden, not Collapsed, keeps the Auto column's width, so the box does not move when the
        ' icon appears.
        Me.LabelImageHighPriority.Visibility = Windows.Visibility.Hidden
        Me.LabelImageHighPriority.ToolTip = String.Empty
    End Sub

    '------------------------------------------------------------------
    ' EVENTOS
    '------------------------------------------------------------------
    ''' <summary>
    ''' Allow Drop of Left Click. 
    ''' Prevents Default (Copy File)
    ''' </summary>
    Private Sub ehDragOver(ByVal sender As Object, ByVal args As System.Windows.DragEventArgs)
        ' Only allow a single file to be dropped, not directories or multiple files
        If (Not IsSingleFile(args) Is Nothing) Then
            ' Copy only sets the cursor feedback. The drop handler reads the path and copies no
            ' file.
            args.Effects = DragDropEffects.Copy
        Else
            args.Effects = DragDropEffects.None
        End If
        ' The TextBox handles drag and drop itself. These Preview handlers must mark the event
        ' Handled, or file drops are refused.
        args.Handled = True
    End Sub

    Private Sub ehDrop(ByVal sender As Object, ByVal args As System.Windows.DragEventArgs)
        ' The drop is marked Handled even when it is rejected, so the TextBox never inserts the
        ' dropped data itself.
        args.Handled = True

        Dim fileDrop As String = IsSingleFile(args)
        If (fileDrop Is Nothing) Then
            Return
        End If

        '' Do what you feel is best with single dropped file
        ZText = fileDrop
    End Sub

    Private Function IsSingleFile(ByVal args As System.Windows.DragEventArgs) As String
        ' This returns Nothing for several items, for a missing path, and for a directory, since
        ' File.Exists is False for directories.
        If (args.Data.GetDataPresent(DataFormats.FileDrop, True)) Then
            Dim fileNames As String() = TryCast(args.Data.GetData(DataFormats.FileDrop, True), String())
            If (fileNames.Length = 1) Then
                ' At this point we know there is only one file, Does it exist?
                If (IO.File.Exists(fileNames(0))) Then
                    ' At this point we know it was likely dragged from Explorer
                    Return fileNames(0)
                End If
            End If
        End If

        Return Nothing
    End Function


    Private Sub MenuContextualEditarCopiarTodo_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' SelectAll replaces the user's selection, so it is saved here and restored after the
        ' copy.
        Dim indexOriginal_ As Integer = TextBoxNombreCompletoFichero.SelectionStart
        Dim lengthOriginal_ As Integer = TextBoxNombreCompletoFichero.SelectionLength
        Dim caretIndexOriginal_ As Integer = TextBoxNombreCompletoFichero.CaretIndex

        TextBoxNombreCompletoFichero.SelectAll()
        TextBoxNombreCompletoFichero.Copy()

        ' The caret goes first: setting it afterwards would collapse the restored selection.
        TextBoxNombreCompletoFichero.CaretIndex = caretIndexOriginal_
        TextBoxNombreCompletoFichero.SelectionStart = indexOriginal_
        TextBoxNombreCompletoFichero.SelectionLength = lengthOriginal_
    End Sub

    Private Sub MenuContextualBorrar_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Unlike ZClear, this leaves the error icon as it is.
        TextBoxNombreCompletoFichero.Clear()
    End Sub


End Class
