Imports System.Xml.Serialization

''' <summary>
''' Ejecuciones de un proceso especificado en una Frecuencia dada
''' </summary>
''' <remarks></remarks>
Public Class Execution
    ''' <summary>
    ''' Run state for one frequency. lastExecution is seconds since midnight and only means
    ''' something together with lastExecutionDate.
    ''' </summary>
    Private _frequence As Frequence
    Private _proceso As String
    ''' <summary>
    ''' Última Ejecución expresada en segundos desde las 00:00:00
    ''' </summary>
    ''' <remarks></remarks>
    Private _lastExecution As Integer
    ''' <summary>
    ''' Fecha en la que se realizó la última ejecución
    ''' </summary>
    ''' <remarks></remarks>
    Private _lastExecutionDate As DateTime
    Public Property frequence() As Frequence
        Get
            Return _frequence
        End Get
        Set(ByVal value As Frequence)
            _frequence = value
        End Set
    End Property

    Public Property Proceso() As String
        Get
            Return _proceso
        End Get
        Set(ByVal value As String)
            _proceso = value
        End Set
    End Property

    Public Property lastExecution() As Integer
        Get
            Return _lastExecution
        End Get
        Set(ByVal value As Integer)
            _lastExecution = value
        End Set
    End Property

    Public Property lastExecutionDate() As DateTime
        Get
            Return _lastExecutionDate
        End Get
        Set(ByVal value As DateTime)
            _lastExecutionDate = value
        End Set
    End Property

    ''' <summary>
    ''' Proceso is left as Nothing. IndexOf(Frequence) compares it with the frequency's Proceso, and
    ''' VB string comparison treats Nothing and "" as equal.
    ''' </summary>
    Public Sub New(ByVal frecuencia As Frequence, _
                    ByVal últimaEjecución As Integer)
       Me.frequence=frecuencia
        Me.lastExecution = últimaEjecución
    End Sub

End Class

''' <summary>
''' Colección generica de ejecuciones de procesos
''' </summary>
''' <remarks></remarks>
Public Class ExecutionCollection
    Implements IList(Of Execution)
    ''' <summary>
    ''' Plain wrapper over a List. Order is insertion order and duplicates are allowed.
    ''' </summary>
    Private _list As New List(Of Execution)

    Sub Add( ByVal item As Execution) _
        Implements ICollection(Of Execution).Add
        _list.Add(item)
    End Sub

    Sub Clear() Implements ICollection(Of Execution).Clear
        _list.Clear()
    End Sub

    Function Contains(ByVal item As Execution) As Boolean Implements ICollection(Of Execution).Contains
        Return _list.Contains(item)
    End Function

    Sub CopyTo(ByVal array() As Execution, ByVal arrayIndex As Integer) Implements ICollection(Of Execution).CopyTo
        _list.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count() As Integer Implements ICollection(Of Execution).Count
        Get
            Return _list.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of Execution).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Function Remove(ByVal item As Execution) As Boolean Implements ICollection(Of Execution).Remove
        Return _list.Remove(item)
    End Function

    Public Overloads Function GetEnumerator() As IEnumerator(Of Execution) Implements IEnumerable(Of Execution).GetEnumerator
        Return _list.GetEnumerator
    End Function

    Overloads Function IndexOf(ByVal item As Execution) As Integer Implements IList(Of Execution).IndexOf
        Return _list.IndexOf(item)
    End Function

    ''' <summary>
    ''' Determina el indice de una Execution con base en un objeto Frequence
    ''' </summary>
    ''' <param name="item">Objeto Frequence a comparar con la colección de Executions</param>
    ''' <returns>Indice de la colección en la que se encuentra la Execution, -1 si no existe</returns>
    ''' <remarks></remarks>
    Public Overloads Function IndexOf(ByVal item As Frequence) As Integer
        ' Matches by value, not by reference, because ShouldExecute builds new Frequence objects
        ' on every call. Weekday flags are not compared, so frequencies that differ only in days
        ' share one Execution.
        For Each ejecucion In Me
            If ejecucion.frequence.timeFrom = item.timeFrom _
                And ejecucion.frequence.timeTo = item.timeTo _
                And ejecucion.frequence.frequence = item.frequence _
                And ejecucion.Proceso = item.Proceso Then
                ' The first matching entry wins.
                Return Me._list.IndexOf(ejecucion)
            End If
        Next
        ' ShouldExecute relies on the indexer throwing for -1.
        Return -1
    End Function

    Sub Insert(ByVal index As Integer, ByVal item As Execution) Implements IList(Of Execution).Insert
        _list.Insert(index, item)
    End Sub

    Default Property Item(ByVal index As Integer) As Execution Implements IList(Of Execution).Item
        Get
            Return _list.Item(index)
        End Get
        Set(ByVal value As Execution)
            _list.Item(index) = value
        End Set
    End Property

    Sub RemoveAt(ByVal index As Integer) Implements IList(Of Execution).RemoveAt
        _list.RemoveAt(index)
    End Sub
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _list.GetEnumerator
    End Function
End Class

''' <summary>
''' Define la frecuencia de ejecución de un proceso
''' </summary>
''' <remarks></remarks>
Public Class Frequence

    ''' <summary>
    ''' frequence is the repeat interval in minutes, since ShouldExecute multiplies it by 60.
    ''' timeFrom and timeTo are seconds since midnight, and both bounds are inclusive.
    ''' </summary>
    Private _frequence As Integer
    Private _proceso As String
    Private _timeFrom As Integer
    Private _timeTo As Integer
    Private _lunes As Boolean
    Private _martes As Boolean
    Private _miercoles As Boolean
    Private _jueves As Boolean
    Private _viernes As Boolean
    Private _sabado As Boolean
    Private _domingo As Boolean

    ''' <summary>
    ''' Frecuencia de ejecución
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property frequence() As Integer
        Get
            Return _frequence
        End Get
        Set(ByVal value As Integer)
            _frequence = value
        End Set
    End Property

    ''' <summary>
    ''' Proceso a Ejecutar
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Proceso() As String
        Get
            Return _proceso
        End Get
        Set(ByVal value As String)
            _proceso = value
        End Set
    End Property

    ''' <summary>
    ''' Hora desde la cual se ejecuta la frecuencia
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property timeFrom() As Integer
        Get
            Return _timeFrom
        End Get
        Set(ByVal value As Integer)
            _timeFrom = value
        End Set
    End Property

    ''' <summary>
    ''' Hora hasta la cual se ejecuta la frecuencia
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property timeTo() As Integer
        Get
            Return _timeTo
        End Get
        Set(ByVal value As Integer)
            _timeTo = value
        End Set
    End Property

    ''' <summary>
    ''' Se ejecuta los lunes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Lunes() As Boolean
        Get
            Return _lunes
        End Get
        Set(ByVal value As Boolean)
            _lunes = value
        End Set
    End Property

    ''' <summary>
    ''' Se ejecuta los Martes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Martes() As Boolean
        Get
            Return _martes
        End Get
        Set(ByVal value As Boolean)
            _martes = value
        End Set
    End Property

    ''' <summary>
    ''' Se ejecuta los Miercoles
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Miercoles() As Boolean
        Get
            Return _miercoles
        End Get
        Set(ByVal value As Boolean)
            _miercoles = value
        End Set
    End Property

    ''' <summary>
    ''' Se ejecuta los Jueves
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Jueves() As Boolean
        Get
            Return _jueves
        End Get
        Set(ByVal value As Boolean)
            _jueves = value
        End Set
    End Property

    ''' <summary>
    ''' Se ejecuta los Viernes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Viernes() As Boolean
        Get
            Return _viernes
        End Get
        Set(ByVal value As Boolean)
            _viernes = value
        End Set
    End Property

    ''' <summary>
    ''' Se ejecuta los Sabado
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Sabado() As Boolean
        Get
            Return _sabado
        End Get
        Set(ByVal value As Boolean)
            _sabado = value
        End Set
    End Property

    ''' <summary>
    ''' Se ejecuta los Domingo
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Domingo() As Boolean
        Get
            Return _domingo
        End Get
        Set(ByVal value As Boolean)
            _domingo = value
        End Set
    End Property

    ''' <summary>
    ''' Hora desde la cual se ejecuta la frecuencia
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property strTimeFrom() As String
        Get
            ' For example, 30600 gives "08:30:00".
            Return TimeSpan.FromSeconds(_timeFrom).ToString
        End Get
        Set(ByVal value As String)
            ' Parsed as a TimeSpan, so "08:30" gives 30600 seconds. A badly formatted string
            ' throws FormatException.
            _timeFrom = Convert.ToInt32((TimeSpan.Parse(value)).TotalSeconds)
        End Set
    End Property

    ''' <summary>
    ''' Hora hasta la cual se ejecuta la frecuencia
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property strTimeTo() As String
        Get
            Return TimeSpan.FromSeconds(_timeTo).ToString
        End Get
        Set(ByVal value As String)
            _timeTo = Convert.ToInt32(TimeSpan.Parse(value).TotalSeconds)
        End Set
    End Property

    ''' <summary>
    ''' 86399 is 23:59:59, the last second of a day. InactivateThread uses it as its upper bound.
    ''' </summary>
    Public Shared ReadOnly Property maxTime() As Integer
        Get
            Return 86399
        End Get
    End Property

    Public Sub New(ByVal frequence As Integer, _
                    ByVal timeFrom As Integer, _
                    ByVal timeTo As Integer, _
                    ByVal lunes As Boolean, _
                    ByVal martes As Boolean, _
                    ByVal miercoles As Boolean, _
                    ByVal jueves As Boolean, _
                    ByVal viernes As Boolean, _
                    ByVal sabado As Boolean, _
                    ByVal domingo As Boolean)
        Me._frequence = frequence
        Me._timeFrom = timeFrom
        Me._timeTo = timeTo
        Me._lunes = lunes
        Me._martes = martes
        Me._miercoles = miercoles
        Me._jueves = jueves
        Me._viernes = viernes
        Me._sabado = sabado
        Me._domingo = domingo
    End Sub
End Class

''' <summary>
''' Define la colección generica de Frequence
''' </summary>
''' <remarks></remarks>
Public Class FrequenceCollection
    Implements IList(Of Frequence)
    ''' <summary>
    ''' The shown constructor always fills this with exactly one Frequence built from the
    ''' configuration.
    ''' </summary>
    Private _list As New List(Of Frequence)

    ''' <summary>
    ''' HoraDesde and HoraHasta are "H" or "H:mm". For example, "8:30" gives 8*3600 + 30*60 = 30600.
    ''' Any seconds part is ignored, and non-numeric parts make Integer.Parse throw.
    ''' </summary>
    Public Sub New(ByVal sc As Configuration.ConfigSchedule)
        Dim partesHora() = sc.HoraDesde.Split(":"c)
        Dim desdeint = Integer.Parse(partesHora(0)) * 3600 +
                       If(partesHora.Length > 1, Integer.Parse(partesHora(1)) * 60, 0)

        partesHora = sc.HoraHasta.Split(":"c)
        Dim hastaint = Integer.Parse(partesHora(0)) * 3600 +
                       If(partesHora.Length > 1, Integer.Parse(partesHora(1)) * 60, 0)

        Me._list.Add(New Frequence(Convert.ToInt32(sc.Frecuencia),
                                   desdeint,
                                   hastaint,
                                   sc.EjecutaLunes,
                                   sc.EjecutaMartes,
                                   sc.EjecutaMiercoles,
                                   sc.EjecutaJueves,
                                   sc.EjecutaViernes,
                                   sc.EjecutaSabado,
                                   sc.EjecutaDomingo))
    End Sub

    Sub Read()
        Me.Clear()

    End Sub

    Sub Add(ByVal item As Frequence) Implements ICollection(Of Frequence).Add
        _list.Add(item)
    End Sub

    Sub Clear() Implements ICollection(Of Frequence).Clear
        _list.Clear()
    End Sub

    Function Contains(ByVal item As Frequence) As Boolean Implements ICollection(Of Frequence).Contains
        Return _list.Contains(item)
    End Function

    Sub CopyTo(ByVal array() As Frequence, ByVal arrayIndex As Integer) Implements ICollection(Of Frequence).CopyTo
        _list.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count() As Integer Implements ICollection(Of Frequence).Count
        Get
            Return _list.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of Frequence).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Function Remove(ByVal item As Frequence) As Boolean Implements ICollection(Of Frequence).Remove
        Return _list.Remove(item)
    End Function

    Public Overloads Function GetEnumerator() As IEnumerator(Of Frequence) Implements IEnumerable(Of Frequence).GetEnumerator
        Return _list.GetEnumerator
    End Function

    Function IndexOf(ByVal item As Frequence) As Integer Implements IList(Of Frequence).IndexOf
        Return _list.IndexOf(item)
    End Function

    Sub Insert(ByVal index As Integer, ByVal item As Frequence) Implements IList(Of Frequence).Insert
        _list.Insert(index, item)
    End Sub

    Default Property Item(ByVal index As Integer) As Frequence Implements IList(Of Frequence).Item
        Get
            Return _list.Item(index)
        End Get
        Set(ByVal value As Frequence)
            _list.Item(index) = value
        End Set
    End Property

    Sub RemoveAt(ByVal index As Integer) Implements IList(Of Frequence).RemoveAt
        _list.RemoveAt(index)
    End Sub
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _list.GetEnumerator
    End Function
End Class

''' <summary>
''' Decides from ConfigSchedule whether the process runs now. Run state lives in _executions between
''' calls.
''' </summary>
Public Class Schedule
    Private _executions As ExecutionCollection
    Private _rutaSchedule As String
    Private _nomProceso As String
    Private _sc As Configuration.ConfigSchedule

    ''' <summary>
    ''' Indica si debe o no ejecutarse el proceso
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ShouldExecute() As Boolean
        ' Read once, so every comparison in this call uses the same instant.
        Dim _actualTime = [actualTime]()
        My.Application.Log.WriteEntry("actualTime = " + _actualTime.ToString, TraceEventType.Verbose)

        ' Rebuilt from _sc on every call, so configuration changes apply at once. Only _executions
        ' carries state across calls.
        Dim nuevaColl As New FrequenceCollection(Me._sc)

        For Each freq In nuevaColl
            ' DayOfWeek.ToString gives the English enum name regardless of culture, e.g. "MONDAY"
            ' after ToUpper.
            If ValidaDia(DateTime.Now.DayOfWeek.ToString.ToUpper, freq) Then
                ' Both ends are inclusive. A window with timeFrom greater than timeTo never
                ' matches.
                If freq.timeFrom <= _actualTime And freq.timeTo >= _actualTime Then
                    Dim tarea As Execution = Nothing
                    ' With no stored state, IndexOf returns -1. The indexer then throws, and the
                    ' catch turns that into Nothing.
                    Try
                        tarea = _executions(_executions.IndexOf(freq))
                    Catch ex As Exception
                        tarea = Nothing
                    End Try
                    If tarea Is Nothing Then
                        ' Seeded one second past the interval so the first check fires at once.
                        ' Example: now 36000, interval 15 gives 36000 - 900 - 1 = 35099, and 36000
                        ' > 35099 + 900 = 35999.
                        tarea = New Execution(freq, _actualTime - (freq.frequence * 60) - 1)
                        tarea.lastExecutionDate = Date.MinValue
                        _executions.Add(tarea)
                    End If
                    'Garantiza el valor de la última ejecución en función de la última ejecución y la frecuencia
                    If tarea.lastExecutionDate < Today Then
                        ' On the first match of a new day, yesterday's seconds are meaningless. It
                        ' is reseeded the same way, allowing an immediate run.
                        tarea.lastExecution = _actualTime - (freq.frequence * 60) - 1
                    End If
                    ' The comparison is strict. With interval 15 and last run 36000, the next True
                    ' comes at 36901, not 36900.
                    If _actualTime > tarea.lastExecution + (freq.frequence * 60) Then
                        tarea.lastExecution = _actualTime
                        tarea.lastExecutionDate = Date.Today
                        ' Returns at the first frequency that fires. Others wait for a later call.
                        Return True
                    End If
                End If
            End If
        Next

        Return False
    End Function
    
    ''' <summary>
    ''' True when no window is open now or starts within the next 1800 seconds, so the caller may
    ''' idle. From 84600 on, 84600 + 1800 = 86400 exceeds maxTime, so it always returns False.
    ''' </summary>
    Public Function InactivateThread() As Boolean
        Dim _actualTime = [actualTime]()
        Dim toEvaluate As Integer = _actualTime + Me.inactiveTimeToCheck
        If toEvaluate > Frequence.maxTime Then
            Return False
        End If
        Dim _freq = New FrequenceCollection(Me._sc)
        For Each freq In _freq
            ' A start strictly ahead and within reach (e.g. now 30000, start 30600), or a window
            ' open now, keeps the thread active. Weekday flags are ignored.
            If toEvaluate > freq.timeFrom And (_actualTime < freq.timeFrom Or _actualTime <= freq.timeTo) Then
                Return False
            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' Segundos contabilizados desde las 00:00:00 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function actualTime() As Integer
        ' Local time in the range 0 to 86399. For example, 08:30:15 gives 30615. Now is read once,
        ' so the three parts come from the same instant.
        Dim ahora = Now
        Return Convert.ToInt32(New TimeSpan(ahora.Hour, ahora.Minute, ahora.Second).TotalSeconds)
    End Function

    ''' <summary>
    ''' Retorna el proximo tiempo a evaluar en un ciclo desde el hilo Principal
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks> se devuelve el tiempo de media hora</remarks>
    Private Function inactiveTimeToCheck() As Integer
        Return 1800
    End Function

    Private Function GetRutaSchedule() As String
        Return Me._rutaSchedule
    End Function

    ''' <summary>
    ''' Inicializa el objeto Schedule con la configuración recibida
    ''' </summary>
    ''' <param name="sc"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal sc As Configuration.ConfigSchedule)
        Me._sc = sc
        Me._executions = New ExecutionCollection
    End Sub
    ''' <summary>
    ''' Accepts upper-case English or unaccented Spanish day names. Any other string yields False.
    ''' </summary>
    Private Function ValidaDia(_diaActual As String, _freq As Frequence) As Boolean

        Dim salida As Boolean = False

        Select Case _diaActual
            Case "MONDAY", "LUNES"
                If _freq.Lunes Then
                    salida = True
                End If
            Case "TUESDAY", "MARTES"
                If _freq.Martes Then
                    salida = True
                End If
            Case "WEDNESDAY", "MIERCOLES"
                If _freq.Miercoles Then
                    salida = True
                End If
            Case "THURSDAY", "JUEVES"
                If _freq.Jueves Then
                    salida = True
                End If
            Case "FRIDAY", "VIERNES"
                If _freq.Viernes Then
                    salida = True
                End If
            Case "SATURDAY", "SABADO"
                If _freq.Sabado Then
                    salida = True
                End If
            Case "SUNDAY", "DOMINGO"
                If _freq.Domingo Then
                    salida = True
                End If
        End Select
        Return salida
    End Function

End Class
