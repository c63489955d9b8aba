' Holds a start and an end moment as UTC offsets, with flags that record whether each end has
' actually been set, and derives a duration and several text renderings from them. Every write
' goes through the FechaInicio and FechaFinal setters, which convert to UTC and then call
' SetInicio or SetFinalizacion; those update the field, set the flag and raise the change event
' only when the value differs. The read-only flag lets each end be set once, while its flag is
' still False, and rejects later writes. Duracion reads the stored fields and the end flag, and
' the Write methods format the UTC getters or Duracion using the current culture. Dispose, the
' copy constructor and Clone all work on the same private fields.
Imports System.Globalization
Imports System.IO

Imports System.Globalization.DateTimeFormatInfo


Namespace Util.Fechas
''' <summary>
''' Clase: Define una marca de tiempo del sistema.
''' Fecha &amp; Hora en formatos flexibles.
''' Se puede fijar como solo lectura y desde ese momento se torna 'inmutable'.
''' Determina un momento unico si su Inicio = Su Final	.
''' Es inmutable si: <c>IsReadOnly</c> = <c>True</c>  
''' 
''' </summary>
<Serializable>
Public Class Iso8601Intervalo
    Implements IDisposable
    Implements ICloneable

#Region "Campos de Seguimiento"
#End Region
    ''' <summary>
    ''' Raised from SetInicio only when the stored start actually changes, so assigning the same
    ''' moment twice notifies once.
    ''' </summary>
    Public Event InicioChanged As EventHandler(Of EventArgs)
    Public Event FinalizacionChanged As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Starts at the construction time only as a placeholder; _hasInicio, not this value, says
    ''' whether a start was really given.
    ''' </summary>
    Private _fechaStartProceso As DateTimeOffset = DateTimeOffset.UtcNow
    Private _hasInicio As Boolean = False
    Private _fechaStopProceso As DateTimeOffset = DateTimeOffset.UtcNow
    Private _hasFinalizacion As Boolean = False
    Private _readOnly As Boolean = False


#Region "Tipos de construcción"
    ''' <summary>
    ''' Puts the instance back to its fresh state and also clears the read-only flag, so a locked
    ''' interval becomes writable again; no change event is raised here.
    ''' </summary>
    Public Sub Reset()
        Me._fechaStartProceso = DateTimeOffset.UtcNow
        Me._hasInicio = False
        Me._fechaStopProceso = DateTimeOffset.UtcNow
        Me._hasFinalizacion = False
        Me._readOnly = False
    End Sub

    Public Sub New()
        MyBase.New()
        Me._fechaStartProceso = DateTime.UtcNow
        Me._fechaStopProceso = DateTime.UtcNow
        Me._hasInicio = False
        Me._hasFinalizacion = False
        Me._readOnly = False
    End Sub

    ''' <summary>
    ''' The read-only flag is applied after the parameterless constructor, so the fresh instance
    ''' starts with both ends unset and each can still be assigned once.
    ''' </summary>
    Public Sub New(isReadOnly As Boolean)
        Me.New()
        Me._readOnly = isReadOnly
    End Sub

    ''' <summary>
    ''' Intervalo a partir de dos momentos
    ''' </summary>
    Public Sub New(inicio As DateTime, final As DateTime, isReadOnly As Boolean)
        ' Orders the two moments so the start never comes after the end; passing them in reverse
        ' gives the same interval.
        If inicio <= final Then
            ' Both ends are assigned before _readOnly is set, so the setters run in writable mode
            ' and a read-only instance can still be built with both values.
            Me.FechaInicio = inicio
            Me.FechaFinal = final
        Else
            Me.FechaInicio = final
            Me.FechaFinal = inicio
        End If
        Me._readOnly = isReadOnly
    End Sub

    Public Sub New(inicio As DateTime, final As DateTime)
        Me.New(inicio, final, False)
    End Sub

    Public Sub New(inicio As DateTime, duracion As TimeSpan, isReadOnly As Boolean)
        ' Check arguments.
        If duracion < TimeSpan.Zero Then
            ' A negative span is rejected so the end can never fall before the start.
            Throw New ArgumentOutOfRangeException("duration")
        End If

        ' Set properties.
        Me.FechaInicio = inicio
        ' The end is the start plus the span, for example a start plus 90 minutes gives an end 90
        ' minutes later and Duracion returns 01:30:00.
        Me.FechaFinal = inicio.Add(duracion)
        Me._readOnly = isReadOnly
    End Sub

    Public Sub New(inicio As DateTime, duracion As TimeSpan)
        Me.New(inicio, duracion, False)
    End Sub


    Public Sub New(duracion As TimeSpan, final As DateTime, isReadOnly As Boolean)
        ' Check arguments.
        If duracion < TimeSpan.Zero Then
            Throw New ArgumentOutOfRangeException("duration")
        End If

        ' Set properties.
        Me.FechaFinal = final
        ' Computes the start backwards from the end; the end is assigned first, but since
        ' _readOnly is set afterwards the order does not affect locking.
        Me.FechaInicio = final.Subtract(duracion)
        Me._readOnly = isReadOnly
    End Sub

    Public Sub New(duracion As TimeSpan, final As DateTime)
        Me.New(duracion, final, False)
    End Sub

    ''' <summary>
    ''' Constructor copia
    ''' </summary>
    ''' <param name="objCopy"></param>
    ''' <remarks>El Null causado por la serializacion condiciona el acceso a las variables privadas</remarks>
    Public Sub New(objCopy As Iso8601Intervalo)

        If objCopy Is Nothing Then
            Throw New ArgumentNullException("objCopy", "El objeto recibido en el constructor copia tiene un valor Nothing")
        End If
        ' Copies the disposed flag as well, so a copy of a disposed instance also reports
        ' IsDisposed; Clone clears it afterwards.
        Me._disposedValue = objCopy._disposedValue
        Me._fechaStopProceso = objCopy._fechaStopProceso
        Me._hasFinalizacion = objCopy._hasFinalizacion
        Me._fechaStartProceso = objCopy._fechaStartProceso
        Me._hasInicio = objCopy._hasInicio
        ' Only these fields are copied; handlers attached to the events of the source are not
        ' carried over to the new instance.
        Me._readOnly = objCopy._readOnly

    End Sub

#End Region

#Region "Accessors"
    Public ReadOnly Property HasFechaInicio As Boolean
        Get
            Return Me._hasInicio
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored UTC clock time with Kind Utc, so assigning it to another interval keeps
    ''' the same moment.
    ''' </summary>
    Public Property FechaInicio As DateTime
        Get
            Return Me._fechaStartProceso.UtcDateTime
        End Get

        Set(value As DateTime)
            ' In read-only mode the start can be written only while no start has been recorded;
            ' once _hasInicio is True any further write throws.
            If (Me.IsReadOnly = True) Then

                If Not Me._hasInicio Then
                    ' ToUniversalTime treats a Local or Unspecified value as local time and leaves
                    ' a Utc value unchanged, so the stored field is always UTC.
                    Me.SetInicio(value.ToUniversalTime())
                Else
                    Throw New NotSupportedException("PeriodoTiempo is read-only. Los valores no se pueden modificar una vez establecidos")
                End If
            Else
                Me.SetInicio(value.ToUniversalTime())
            End If
        End Set

    End Property

    Public Sub SetFechaInicioUtcNow()
        ' Starts a running interval: the end is first set to the same current time and then its
        ' flag is cleared, so the end counts as unset and Duracion measures up to the current
        ' time.
        FechaInicio = DateTime.UtcNow
        SetFechaFinalUtcNow()         'Al fijar el momento de inicio del proceso linkamos tambien la FechaFinal hasta que no sea fijada esta no esta establecida!
        _hasFinalizacion = False
    End Sub

    Private Sub SetInicio(value As DateTime)

        ' The comparison converts the DateTime to a DateTimeOffset; an equal value leaves both the
        ' flag and the event untouched.
        If Me._fechaStartProceso <> value Then
            Me._fechaStartProceso = value
            Me._hasInicio = True

            RaiseEvent InicioChanged(Me, New EventArgs())
        End If
    End Sub

    Public ReadOnly Property HasFechaFinalizacion As Boolean
        Get
            Return Me._hasFinalizacion
        End Get
    End Property

    Public Property FechaFinal As DateTime
        Get
            Return Me._fechaStopProceso.UtcDateTime
        End Get

        Set(value As DateTime)
            ' Same set-once rule as the start: a read-only interval accepts the end only while
            ' _hasFinalizacion is False.
            If (Me.IsReadOnly = True) Then
                If (Not Me._hasFinalizacion) Then
                    Me.SetFinalizacion(value.ToUniversalTime())
                Else
                    Throw New NotSupportedException("PeriodoTiempo is read-only. Los valores no se pueden modificar una vez establecidos")

                End If
            Else
                Me.SetFinalizacion(value.ToUniversalTime())
            End If

        End Set
    End Property

    Public Sub SetFechaFinalUtcNow()
        FechaFinal = DateTime.UtcNow
    End Sub

    Private Sub SetFinalizacion(value As DateTime)
        ' The end flag and FinalizacionChanged only change when the stored end differs from the
        ' new value.
        If Me._fechaStopProceso <> value Then
            Me._fechaStopProceso = value
            Me._hasFinalizacion = True
            RaiseEvent FinalizacionChanged(Me, New EventArgs())
        End If
    End Sub


    ''' <summary>
    ''' Returns the elapsed time: with no recorded end it measures from the start to the current
    ''' moment, so the value grows on each read; with an end it is end minus start, for example
    ''' 10:00 to 10:30 gives 00:30:00.
    ''' </summary>
    Public ReadOnly Property Duracion As TimeSpan
        Get
            If (Me._fechaStartProceso = Nothing) Then
                Return TimeSpan.Zero
            Else

                If (Me._fechaStopProceso = Nothing OrElse Not Me._hasFinalizacion) Then
                    If (DateTime.UtcNow < Me._fechaStartProceso) Then
                        Return DateTime.Now - Me._fechaStartProceso
                    Else
                        Return DateTime.UtcNow - Me._fechaStartProceso ' Es el candidato en desarrollo
                    End If
                Else
                    Return Me._fechaStopProceso - Me._fechaStartProceso
                End If

            End If

        End Get
    End Property

    ''' <summary>
    ''' Compares the two UTC getters, so an interval whose start and end are the same moment counts
    ''' as a single instant.
    ''' </summary>
    Public ReadOnly Property IsMomento As Boolean
        Get
            Return Me.FechaInicio = Me.FechaFinal
        End Get
    End Property

    ''' <summary>
    ''' True only while neither end has been recorded, regardless of the placeholder times held in
    ''' the fields.
    ''' </summary>
    Public ReadOnly Property IsCualquierMomento As Boolean
        Get
            Return (Not Me.HasFechaInicio AndAlso Not Me.HasFechaFinalizacion)
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            Return Me._readOnly
        End Get
    End Property

#End Region

    ''' <summary>Duración en cadenas de texto legible en ingles, estándard interno</summary>
    Public Function WriteDuracion() As String
        ' Uses the current Duracion, so for an interval without an end the text depends on when it
        ' is called.
        Return WriteDuracion(Duracion, True)
    End Function

    ''' <summary>Duración en formato Iso8601 con segundos</summary>
    Public Function WriteDuracionIso8601() As String
        Return WriteDuracionIso8601(Duracion, True)
    End Function

#Region "Escritura de identificadores temporales Actual Culture"

    Public Shared Function WriteDuracion(Duracion As TimeSpan, incluirLosSegundos As Boolean) As String

        If incluirLosSegundos Then
            ' Days, then two-digit hours, minutes and seconds; a span of 1 day, 2 h, 3 min, 4 s
            ' gives 1.02:03:04.
            Return String.Format(CultureInfo.CurrentCulture, "{0}.{1:00}:{2:00}:{3:00}", Duracion.Days, Duracion.Hours, Duracion.Minutes, Duracion.Seconds)
        Else
            Return String.Format(CultureInfo.CurrentCulture, "{0}.{1:00}:{2:00}", Duracion.Days, Duracion.Hours, Duracion.Minutes)
        End If
    End Function

    Public Shared Function WriteDuracionIso8601(Duracion As TimeSpan, incluirLosSegundos As Boolean) As String

        If incluirLosSegundos Then
            ' ISO 8601 duration with the day count and zero-padded time parts; the same 1 day, 2
            ' h, 3 min, 4 s span gives P1DT02H03M04S.
            Return String.Format(CultureInfo.CurrentCulture, "P{0}DT{1:00}H{2:00}M{3:00}S", Duracion.Days, Duracion.Hours, Duracion.Minutes, Duracion.Seconds)
        Else
            Return String.Format(CultureInfo.CurrentCulture, "P{0}DT{1:00}H{2:00}M", Duracion.Days, Duracion.Hours, Duracion.Minutes)
        End If
    End Function


    ''' <summary> 
    ''' Escribe una duración de tiempo en formato corto, usando el Hora más corta posible
    ''' por ejemplo: 0 dias 14:22:16
    '''              2 dias 8:15:22
    ''' Los milisegundos se almacenan si los hay.
    ''' </summary>
    Public Function WriteDuracionProcesoToString() As String

        Dim ts As TimeSpan = Duracion
        Dim sOf As String = String.Empty
        ' The day count picks the layout: under one day the day column is padded with spaces so
        ' lines align in the report, exactly one day uses the singular word and more days the
        ' plural.
        Select Case ts.Days

            Case Is < 1
                sOf = String.Format(CultureInfo.CurrentCulture, "        {0,2:00}:{1,2:00}:{2,2:00},{3,3:000} ", ts.Hours, ts.Minutes, ts.Seconds, ts.Milliseconds)
            Case 1
                sOf = String.Format(CultureInfo.CurrentCulture, "{0,2:00} dia  {1,2:00}:{2,2:00}:{3,2:00},{4,3:000} ", ts.Days, ts.Hours, ts.Minutes, ts.Seconds, ts.Milliseconds)
            Case Is > 1
                ' Milliseconds follow a literal comma, not the culture separator; 2 days 8 h 15
                ' min 22.5 s gives 02 dias 08:15:22,500 with a trailing space.
                sOf = String.Format(CultureInfo.CurrentCulture, "{0,2:00} dias {1,2:00}:{2,2:00}:{3,2:00},{4,3:000} ", ts.Days, ts.Hours, ts.Minutes, ts.Seconds, ts.Milliseconds)

        End Select

        Return sOf


    End Function

    ''' <summary>
    ''' Genera un informe genérico de duración de procesos en texto plano en función de los momentos establecidos.
    ''' </summary>
    ''' <returns>String con la salida del informe</returns>
    Public Function WriteInformeDuracionProceso() As String
        Dim sOutput As String
        ' Builds a fixed block with start, end and duration, each right-aligned in a 26-character
        ' field, framed by dashed lines.
        Using wB1 As New StringWriter(CultureInfo.CurrentCulture)
            wB1.WriteLine("-------------------------------")
            wB1.WriteLine("Tiempos del proceso (Utc):")
            wB1.WriteLine("Inicio    [{0,26}] ", WriteFechaInicioIso8601())
            wB1.WriteLine("Final     [{0,26}] ", WriteFechaFinalIso8601())
            wB1.WriteLine("Duración  [{0,26}] ", WriteDuracionProcesoToString())
            wB1.WriteLine("-------------------------------")
            wB1.Flush()
            sOutput = wB1.ToString()
        End Using

        Return sOutput
    End Function

    Public Shared Function WriteInformeDuracionDetallado(Duracion As TimeSpan, incluirLosSegundos As Boolean) As String

        Dim di = Duracion.Days
        Dim ho = Duracion.Hours
        Dim mi = Duracion.Minutes
        Dim se = Duracion.Seconds
        Dim msg As String
        Dim fp As IFormatProvider = CultureInfo.CurrentCulture
        Using sw = New StringWriter(fp)
            ' Days appear only when there is at least one, and a count of exactly one uses the
            ' singular.
            If (di > 0) Then
                If (di = 1) Then
                    sw.Write(String.Format(fp, "{0} dia ", di))
                Else
                    sw.Write(String.Format(fp, "{0} dias ", di))
                End If
            End If

            ' Hours are written whenever there are days, even when zero, so the sequence stays
            ' continuous; a count below two, including zero, uses the singular word.
            If (ho > 0 Or di > 0) Then
                If (ho < 2) Then
                    sw.Write(String.Format(fp, "{0} hora ", ho))
                Else
                    sw.Write(String.Format(fp, "{0} horas ", ho))
                End If
            End If

            ' Minutes are always written, so a span under a minute still reads 0 minuto; with
            ' seconds, 1 day 0 h 5 min 1 s gives 1 dia 0 hora 5 minutos 1 segundo plus a trailing
            ' space.
            If (mi < 2) Then
                sw.Write(String.Format(fp, "{0} minuto ", mi))
            Else
                sw.Write(String.Format(fp, "{0} minutos ", mi))
            End If

            If incluirLosSegundos Then
                If (se < 2) Then
                    sw.Write(String.Format(fp, "{0} segundo ", se))
                Else
                    sw.Write(String.Format(fp, "{0} segundos ", se))
                End If
            End If


            sw.Flush()
            msg = sw.ToString()
        End Using
        Return msg
    End Function
#End Region

#Region "Formatos de Texto para Iso8601"
    ''' <summary> Salida Iso 8601 de intervalo temporal basico</summary>
    Public Function WriteIntervaloInicioFinBasica() As String
        ' Basic layout without separators: four-digit year, two-digit month, day, hour, minute and
        ' second, a comma and three-digit milliseconds.
        Dim cadenaFormato As String = "{0:0000}{1:00}{2:00}T{3:00}{4:00}{5:00},{6:000}"
        Return WriteIntervaloInicioFin(cadenaFormato)
    End Function


    ''' <summary> Salida Iso 8601 de intervalo temporal extendida</summary>
    Public Function WriteIntervaloInicioFinExtendida() As String
        Dim cadenaFormato As String = "{0:0000}-{1:00}-{2:00}T{3:00}:{4:00}:{5:00},{6:000}"
        Return WriteIntervaloInicioFin(cadenaFormato)
    End Function

    ''' <summary>
    ''' Shared by the basic and extended forms: the caller supplies the pattern and this method
    ''' marks each end with Z and joins start and end with a slash, as ISO 8601 writes a start/end
    ''' interval.
    ''' </summary>
    Private Function WriteIntervaloInicioFin(cadenaFormato As String) As String
        Dim iPrp As IFormatProvider = CultureInfo.CurrentCulture

        Dim inicioTemporal, finTemporal As String
        inicioTemporal = cadenaFormato
        finTemporal = cadenaFormato
        inicioTemporal += "Z"
        finTemporal += "Z"

        'el intervalo de tiempo es una marca relativa al origen de los tiempos asi que la compararé con una de referencia
        Dim nInicioTemporal As String

        ' Reads the UTC getter, so the Z suffix matches the values written.
        nInicioTemporal = String.Format(iPrp, inicioTemporal, Me.FechaInicio.Year, Me.FechaInicio.Month, Me.FechaInicio.Day,
                                         Me.FechaInicio.Hour, Me.FechaInicio.Minute, Me.FechaInicio.Second, Me.FechaInicio.Millisecond)
        Dim nFinTemporal As String
        nFinTemporal = String.Format(iPrp, finTemporal, Me.FechaFinal.Year, Me.FechaFinal.Month, Me.FechaFinal.Day,
                                     Me.FechaFinal.Hour, Me.FechaFinal.Minute, Me.FechaFinal.Second, Me.FechaFinal.Millisecond)
        Return nInicioTemporal + "/" + nFinTemporal

    End Function

    ''' <summary>
    ''' Devuelve un string con el formato iso8601 de la fecha de inicio
    ''' </summary>
    Public Function WriteFechaInicioIso8601() As String
        Dim iPrp As IFormatProvider = CultureInfo.CurrentCulture
        Dim cadenaFormato As String

        ' Extended ISO layout with dashes and colons; the report method uses this text for the
        ' start line.
        cadenaFormato = "{0:0000}-{1:00}-{2:00}T{3:00}:{4:00}:{5:00},{6:000}"
        cadenaFormato += "Z"

        Dim nInicioTemporal As String

        nInicioTemporal = String.Format(iPrp, cadenaFormato, Me.FechaInicio.Year, Me.FechaInicio.Month, Me.FechaInicio.Day,
                                         Me.FechaInicio.Hour, Me.FechaInicio.Minute, Me.FechaInicio.Second, Me.FechaInicio.Millisecond)
        Return nInicioTemporal

    End Function

    ''' <summary>
    ''' Devuelve un string con el formato todo iso8601 de la fecha de finalización 
    ''' </summary>
    Public Function WriteFechaFinalIso8601() As String
        Dim iPrp As IFormatProvider = CultureInfo.CurrentCulture

        Dim cadenaFormato As String
        cadenaFormato = "{0:0000}-{1:00}-{2:00}T{3:00}:{4:00}:{5:00},{6:000}"
        cadenaFormato += "Z"


        Dim nFinTemporal As String
        ' Same extended layout for the end, read from the UTC getter, so it carries the
        ' placeholder time when no end was recorded.
        nFinTemporal = String.Format(iPrp, cadenaFormato, Me.FechaFinal.Year, Me.FechaFinal.Month, Me.FechaFinal.Day,
                                     Me.FechaFinal.Hour, Me.FechaFinal.Minute, Me.FechaFinal.Second, Me.FechaFinal.Millisecond)
        Return nFinTemporal

    End Function

#End Region


#Region "Serialización"

#End Region

#Region "Interface Implement IDisposable"
    Public Event Disposed As EventHandler(Of EventArgs)
    Protected Sub OnDisposed()
        RaiseEvent Disposed(Me, New EventArgs())
    End Sub

    ' Summary:
    '     Obtiene un valor que indica si el objeto se ha eliminado.
    '
    ' Devuelve:
    '     true para indicar que el objeto se ha eliminado; en caso contrario, false.
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me._disposedValue
        End Get
    End Property


    ''' <summary>
    ''' Not serialized, so a deserialized instance starts with the flag False and reports not
    ''' disposed.
    ''' </summary>
    <NonSerialized>
    Private _disposedValue As Boolean
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Resets every field to its default and raises Disposed only on the first call; later
        ' calls just keep the flag True.
        If (Not Me._disposedValue) Then
            Me._fechaStartProceso = Nothing
            Me._hasInicio = Nothing
            Me._fechaStopProceso = Nothing
            Me._hasFinalizacion = Nothing
            Me._readOnly = Nothing

            OnDisposed()

        End If
        Me._disposedValue = True
    End Sub

#End Region
    ''' <summary>
    ''' Elimina todos los recursos utilizados por el objeto actual.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        ' Completes the dispose pattern by telling the runtime no finalization is needed for this
        ' object.
        GC.SuppressFinalize(Me)
    End Sub

#Region "Clonación Interface ICloneable"
    ''' <summary>
    ''' Devuelve una copia profunda del intervalo actual.
    ''' </summary>
    Public Function Clone() As Iso8601Intervalo
        Dim copia As New Iso8601Intervalo(Me)
        ' Cleared because the copy constructor also copies the disposed flag; the clone always
        ' starts as not disposed.
        copia._disposedValue = False
        Return copia
    End Function

    ''' <summary>
    ''' Explicit ICloneable implementation that returns the typed Clone as Object.
    ''' </summary>
    Private Function ICloneableClone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function
#End Region

    Friend Function TestPrueba() As String

        Dim sOfOutput As String
        Using sw As New StringWriter(CultureInfo.CurrentCulture)

            ' Opens a running interval, then moves the start two minutes ahead using local time,
            ' which the setter converts to UTC.
            SetFechaInicioUtcNow()

            ' On a read-only instance this second write to the start throws NotSupportedException,
            ' since the start was already recorded.
            Me.FechaInicio = DateTime.Now.AddMinutes(2)
            sw.WriteLine(WriteInformeDuracionProceso())

            ' Each end assignment is followed by a report, so the output shows the same start with
            ' an end one day and then two days ahead.
            Me.FechaFinal = DateTime.Now.AddDays(1)
            sw.WriteLine(WriteInformeDuracionProceso())

            Me.FechaFinal = DateTime.Now.AddDays(2)
            sw.WriteLine(WriteInformeDuracionProceso())

            sw.Flush()
            sOfOutput = sw.ToString()
        End Using

        Return sOfOutput

    End Function
End Class


End Namespace
