Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks
Imports WpfHash2012Gui.Util.Criptografia

''' <summary>
''' Jobs 3, 4 and 15: the calculation that MainWindow starts, cancels and releases.
''' </summary>
Public Class HashCalculosAsincronosTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own temporary file, which GetTempFileName creates empty; Dispose deletes
    ''' it after the test.
    ''' </summary>
    Private ReadOnly _fichero As New FileInfo(Path.GetTempFileName())

    Public Sub Dispose() Implements IDisposable.Dispose
        _fichero.Delete()
    End Sub

    ''' <summary>
    ''' Writes the three bytes "abc" before the calculation is built, because the constructor
    ''' rejects an empty file.
    ''' </summary>
    Private Function NuevoCalculo(metodo As HashMetodosE) As HashCalculosAsincronos
        File.WriteAllText(_fichero.FullName, "abc")
        ' Refresh makes the FileInfo report the new length of 3 bytes rather than a stale cached
        ' one.
        _fichero.Refresh()
        Return New HashCalculosAsincronos(_fichero, metodo)
    End Function

    ''' <summary>
    ''' Keeps the tasks queued to it until a wait runs them inline, so a test sees the task before it ends.
    ''' </summary>
    Private NotInheritable Class AgendaRetenida
        Inherits TaskScheduler

        ''' <summary>
        ''' Does nothing, so a queued task runs only when a wait inlines it on the waiting thread.
        ''' </summary>
        Protected Overrides Sub QueueTask(tarea As Task)
        End Sub

        Protected Overrides Function TryExecuteTaskInline(tarea As Task, encolada As Boolean) As Boolean
            Return TryExecuteTask(tarea)
        End Function

        ''' <summary>
        ''' Returns Nothing, so the scheduler lists no tasks.
        ''' </summary>
        Protected Overrides Function GetScheduledTasks() As IEnumerable(Of Task)
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Each row pairs a HashMetodosE member name with the uppercase hexadecimal digest expected for
    ''' the file's "abc" content.
    ''' </summary>
    <Theory>
    <InlineData("Md5Hash", "900150983CD24FB0D6963F7D28E17F72")>
    <InlineData("Sha1Hash", "A9993E364706816ABA3E25717850C26C9CD0D89D")>
    <InlineData("Sha256Hash", "BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD")>
    <InlineData("Sha384Hash", "CB00753F45A35E8BB5A03D699AC65007272C32AB0EDED1631A8B605A43FF5BED8086072BA1E7CC2358BAECA134C825A7")>
    <InlineData("Sha512Hash", "DDAF35A193617ABACC417349AE20413112E6FA4E89A97EA20A9EEEE64B55D39A2192992A274FC1A836BA3C23A3FEEBBD454D4423643CE80E2A9AC94FA54CA49F")>
    Public Sub CalculaElHashDelFichero(metodo As String, esperado As String)
        ' Enum.Parse turns the row's name into the HashMetodosE member.
        Using calculo = NuevoCalculo(CType([Enum].Parse(GetType(HashMetodosE), metodo), HashMetodosE))
            calculo.CalculoAsincrono()
            ' Polls every millisecond with no timeout, so a calculation that never completes hangs
            ' the test.
            Do While Not calculo.CalculoAsincronoIsCompleted
                Thread.Sleep(1)
            Loop

            Assert.Equal(esperado, calculo.ValorHash)
        End Using
    End Sub

    <Fact>
    Public Sub RechazaUnFicheroVacioOInexistente()
        ' The file is still empty here, which gives ArgumentException. Appending ".no" names a
        ' path that does not exist, which gives FileNotFoundException.
        Assert.Throws(Of ArgumentException)(Function() New HashCalculosAsincronos(_fichero, HashMetodosE.Md5Hash))
        Assert.Throws(Of FileNotFoundException)(Function() New HashCalculosAsincronos(New FileInfo(_fichero.FullName & ".no"), HashMetodosE.Md5Hash))
    End Sub

    <Fact>
    Public Sub SinMetodoLaTareaTerminaConError()
        Using calculo = NuevoCalculo(HashMetodosE.None)
            ' Running the start call inside a task on AgendaRetenida makes that scheduler current
            ' during the call, so a task started on the current scheduler is held instead of
            ' running at once.
            Dim arranque As New Task(AddressOf calculo.CalculoAsincrono)
            arranque.RunSynchronously(New AgendaRetenida())

            ' With method None, waiting surfaces the failure as an AggregateException whose inner
            ' exception is ArgumentException, and no hash is set.
            Dim ex = Assert.Throws(Of AggregateException)(Sub() calculo.WaitTask())
            Assert.IsType(Of ArgumentException)(ex.InnerException)
            Assert.Null(calculo.ValorHash)
        End Using
    End Sub

    <Fact>
    Public Sub CancelarPideLaCancelacionSinLanzar()
        Using calculo = NuevoCalculo(HashMetodosE.Sha512Hash)
            calculo.CalculoAsincrono()

            ' Cancels right after starting the longest hash; CancelTask must not throw, and
            ' IsCancelled must then be True.
            calculo.CancelTask()
            Assert.True(calculo.IsCancelled)
        End Using
    End Sub

    <Fact>
    Public Sub DisposeLiberaLaTareaYElFichero()
        ' No Using here, because the test disposes explicitly and then inspects the disposed
        ' object.
        Dim calculo = NuevoCalculo(HashMetodosE.Md5Hash)
        calculo.CalculoAsincrono()

        calculo.Dispose()

        Assert.True(calculo.IsDisposed)
        Assert.Null(calculo.ToFileStream)
        ' Disposing releases the stream but does not count as a cancellation.
        Assert.False(calculo.IsCancelled)
    End Sub

    <Fact>
    Public Sub ToInformeRecogeFicheroTamañoMetodoYHash()
        Using calculo = NuevoCalculo(HashMetodosE.Md5Hash)
            ' The synchronous path fills ValorHash before the report is built.
            calculo.CalculoSincrono()
            Dim informe = calculo.ToInforme()

            Assert.Contains(_fichero.Name, informe)
            ' The pattern expects a label, one or more padding spaces, then the bracketed value; 3
            ' is the byte count of "abc".
            Assert.Matches("Tamaño en bytes +\[3\]", informe)
            Assert.Matches("Md5Hash +\[900150983CD24FB0D6963F7D28E17F72\]", informe)
        End Using
    End Sub

End Class
