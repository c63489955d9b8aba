Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Security.Cryptography

Namespace Util.Criptografia
''' <summary>
''' clase que añade la funcionalidad de heredar las propiedades para el calculo asincrono
''' </summary>
''' <remarks></remarks>
<Serializable()>  _
Friend Class HashCalculosAsincronos : Inherits HashCalculos
    '
#Region "Declaraciones privadas del objeto"
    '
    <NonSerialized()>  _
    Private _agenda As TaskScheduler
    '
    <NonSerialized()>  _
    Private _tokenCancelacionSource As CancellationTokenSource
    '
    <NonSerialized()>  _
    Private _factoriaTareas As TaskFactory = Nothing
    '
    <NonSerialized()>  _
    Private _tareaLocal As Task = Nothing
    '
    Private _isDisposed As Boolean
    '
#End Region

#Region "Constructor del objeto"

    ''' <summary>
    ''' Constructor del objeto
    ''' </summary>
    ''' <param name="fs">Fichero con el que vamos a trabajar</param>
    ''' <param name="tipoValorHash">Tipo de hach a calcular</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal fs As System.IO.FileStream,
                   ByVal tipoValorHash As HashMetodosE)
        '
        MyBase.New(fs, tipoValorHash)
        '
    End Sub

    ''' <summary>
    ''' Constructor del objeto
    ''' </summary>
    ''' <param name="fi">Fichero con el que vamos a trabajar</param>
    ''' <param name="tipoValorHash">Tipo de hach a calcular</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal fi As System.IO.FileInfo,
                   ByVal tipoValorHash As HashMetodosE)
        '
        MyBase.New(fi, tipoValorHash)
        '
    End Sub

#End Region

#Region "FUNCIONES PRIVADAS DEL OBJETO"
    '
    ''' <summary>
    ''' Iniciamos el calculo asincrono
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CalculoAsincrono()
        '
        Me._agenda = TaskScheduler.Current
        '
        'iniciamos el objeto para cancelar el proceso
        CreateCancellation()
        '
        Me._factoriaTareas = New TaskFactory(Me._tokenCancelacionSource.Token, TaskCreationOptions.None, TaskContinuationOptions.None, Me._agenda)
        ' Runs CalculoSincrono as a task on the scheduler that is current at call time. Outside a
        ' task, that is the default thread-pool scheduler. If the token is cancelled before the
        ' task starts, it ends Canceled without hashing. Once hashing has started it runs to the
        ' end.
        Me._tareaLocal = Me._factoriaTareas.StartNew(accionDelegado(), Me._tokenCancelacionSource.Token, TaskCreationOptions.LongRunning, Me._agenda)
        '
    End Sub

    ''' <summary>
    ''' The delegate is bound to this instance, so a running task keeps the object alive until it
    ''' ends.
    ''' </summary>
    Private Function accionDelegado() As Action
        '
        Return New Action(AddressOf CalculoSincrono)
        '
    End Function

    '
    Public Sub WaitTask()
        '
        If Me._tareaLocal IsNot Nothing AndAlso Not Me._tareaLocal.IsCompleted Then
            Try
                ' Failures from the hash, and cancellation, arrive wrapped in an
                ' AggregateException.
                Task.WaitAll(Me._tareaLocal)
            Catch ex As Exception
                Throw
            End Try
        End If
        '
    End Sub

    ''' <summary>
    ''' Returns True when no task was ever started. Faulted and cancelled tasks also count as
    ''' completed.
    ''' </summary>
    Public Function CalculoAsincronoIsCompleted() As Boolean
        '
        Dim devolverValor As Boolean = True
        '
        'si hay una tarea activa
        If Me._tareaLocal IsNot Nothing Then
            '
            devolverValor = Me._tareaLocal.IsCompleted
            '
        End If
        '
        Return devolverValor
        '
    End Function

    Public ReadOnly Property IsCancelled() As Boolean
        Get
            ' Returns False before CalculoAsincrono is called. After that it reports whether
            ' cancellation was requested, not whether the task actually ended Canceled.
            If Me._tareaLocal Is Nothing Then
                Return False
            Else
                Return Me._tokenCancelacionSource.IsCancellationRequested
            End If
        End Get
    End Property

    ''' <summary>
    ''' iniciamos las funciones de cancelacion
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateCancellation()
        Me._tokenCancelacionSource = New CancellationTokenSource()
        ' True makes the callback run through the SynchronizationContext captured here, e.g. the
        ' WPF dispatcher when this is called from the UI thread.
        Me._tokenCancelacionSource.Token.Register(New Action(AddressOf ejecutarAlCancelarElProcesoDelegado), True)
    End Sub

    ''' <summary>
    ''' accion al iniciar la cancelacion de la tarea
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ejecutarAlCancelarElProcesoDelegado()
        '
        Trace.WriteLine("TaskCancelled")
        '
    End Sub

    ''' <summary>
    ''' vamos a Cancelar la tarea actual
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CancelTask()
        '
        If Me._tareaLocal IsNot Nothing Then
            '
            ' Request cancellation of a task and its children
            Me._tokenCancelacionSource.Cancel()
            '
        End If
        '
    End Sub

#End Region

#Region "LIVERACION DE RECURSOS"
    ''' <summary>
    ''' Waits for the task to reach a final state before letting go of it, at most ten one-second
    ''' waits (about 10 s). Example: a task still running after every check raises the counter to 11
    ''' and the loop exits.
    ''' </summary>
    Private Sub DisposeObjetosAdministrados()
        '
        If Me._tareaLocal IsNot Nothing Then
            '
            Dim laTareaEstaLiberada As Boolean = False
            Dim contadorVueltas As Int32 = 0
            Dim finProceso As DateTime = Date.Now
            '
            Do While Not laTareaEstaLiberada
                '
                If Me._tareaLocal.Status = TaskStatus.RanToCompletion OrElse
                   Me._tareaLocal.Status = TaskStatus.Faulted OrElse
                   Me._tareaLocal.Status = TaskStatus.Canceled Then
                    '
                    laTareaEstaLiberada = True
                    '
                Else
                    '
                    contadorVueltas += 1
                    '
                    If contadorVueltas > 10 Then
                        ' After ten waits it gives up. The task is then dropped without being
                        ' disposed.
                        Exit Do
                    End If
                    '
                    finProceso = Date.Now.AddSeconds(1)
                    ' Busy-wait: the calling thread spins for the whole second instead of
                    ' sleeping.
                    Do
                        'sin instrucciones
                    Loop While finProceso > Date.Now

                    '
                End If
                '
            Loop
            '
            'solamente si la tarea se ha liberado la eliminamos
            If contadorVueltas < 10 Then
                '
                Me._tareaLocal.Dispose()
                '
            End If
            '
            'ponemos la tarea a nada
            Me._tareaLocal = Nothing
            '
        End If
        '
        If Me._agenda IsNot Nothing Then
            Me._agenda = Nothing
        End If
        '
        If Me._tokenCancelacionSource IsNot Nothing Then
            ' After this, _tareaLocal is also Nothing, so IsCancelled returns False and CancelTask
            ' does nothing.
            Me._tokenCancelacionSource.Dispose()
            Me._tokenCancelacionSource = Nothing
        End If
        '
        If Me._factoriaTareas IsNot Nothing Then
            Me._factoriaTareas = Nothing
        End If
        '
    End Sub

    ''' <summary>
    '''Determinamos si los recursos han sido liverados
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Property IsDisposed() As Boolean
        Get
            ' This flag is separate from the base class's IsDisposed. The two are set
            ' independently.
            Return _isDisposed
        End Get
        Private Set(ByVal value As Boolean)
            _isDisposed = value
        End Set
    End Property
    '
    ''' <summary>
    ''' Liverar los recursos
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal quienLLama As Boolean)
        '
        If Not Me.IsDisposed Then
            '
            Try
                '

                If quienLLama Then
                    '
                    DisposeObjetosAdministrados()
                    '
                End If
                ' Runs after the task wait above, so the task gets its chance to stop before the
                ' base class closes the stream it reads.
                MyBase.Dispose(quienLLama)
            Finally
                '
                Me.IsDisposed = True
                GC.SuppressFinalize(Me)
                '
            End Try
        End If

    End Sub


#End Region

End Class
End Namespace
