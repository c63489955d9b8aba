''' <summary>
''' A ProgressBar whose Value, Minimum and Maximum setters run through the control's Dispatcher.
''' </summary>
Public Class ProgresBarMultihilos
    Inherits System.Windows.Controls.ProgressBar


    ''' <summary>
    ''' The value is clamped to the current range. With Minimum 0 and Maximum 100, 150 becomes 100
    ''' and -5 becomes 0.
    ''' </summary>
    Private Sub SetValor(ByVal posicionIntervalo As Double)
        Dim posicionIntervaloAjustada As Double = posicionIntervalo

        If (posicionIntervaloAjustada < Me.Minimum) Then
            posicionIntervaloAjustada = Me.Minimum
        End If

        If (posicionIntervaloAjustada > Me.Maximum) Then
            posicionIntervaloAjustada = Me.Maximum
        End If

        Dim accion_ As New Action(Sub() MyBase.Value = posicionIntervaloAjustada)
        ' Invoke blocks the caller until the dispatcher applies the value at ApplicationIdle
        ' priority.
        Me.Dispatcher.Invoke(accion_, System.Windows.Threading.DispatcherPriority.ApplicationIdle)
    End Sub


    ''' <summary>
    ''' Overloads hides the base property. A ProgressBar reference or a binding sets the base Value
    ''' directly, without clamping or dispatch.
    ''' </summary>
    Public Overloads Property Value As Double
        Get
            Return MyBase.Value
        End Get
        Set(ByVal ptr_value As Double)
            ' Off the dispatcher thread the whole setter, comparison and clamp included, runs
            ' through the Dispatcher. The comparison uses the unclamped value, so an equal value
            ' skips the dispatch.
            If Not Me.Dispatcher.CheckAccess() Then
                Me.Dispatcher.Invoke(New Action(Sub() Me.Value = ptr_value))
            ElseIf (MyBase.Value <> ptr_value) Then
                Me.SetValor(ptr_value)
            End If
        End Set
    End Property

    Public Sub Clear()
        ' A Minimum above 0 makes this clamp to Minimum.
        Me.Value = 0
    End Sub

    Private Sub SetMaximum(ByVal valor As Double)
        Dim accion_ As New Action(Sub() MyBase.Maximum = valor)
        Me.Dispatcher.Invoke(accion_, System.Windows.Threading.DispatcherPriority.ApplicationIdle)
    End Sub

    Public Overloads Property Maximum As Double
        Get
            Return MyBase.Maximum
        End Get
        Set(ByVal ptr_valor As Double)
            ' Off the dispatcher thread the base value is not read; the new one is always dispatched.
            If Not Me.Dispatcher.CheckAccess() OrElse (MyBase.Maximum <> ptr_valor) Then
                Me.SetMaximum(ptr_valor)
            End If
        End Set
    End Property


    Private Sub SetMinimum(ByVal valor As Double)
        Dim accion_ As New Action(Sub() MyBase.Minimum = valor)
        Me.Dispatcher.Invoke(accion_, System.Windows.Threading.DispatcherPriority.ApplicationIdle)
    End Sub

    Public Overloads Property Minimum As Double
        Get
            Return MyBase.Minimum
        End Get
        Set(ByVal ptr_valor As Double)
            ' Off the dispatcher thread the base value is not read; the new one is always dispatched.
            If Not Me.Dispatcher.CheckAccess() OrElse (MyBase.Minimum <> ptr_valor) Then
                Me.SetMinimum(ptr_valor)
            End If
        End Set
    End Property

End Class
