' Holds the schedule section of the service configuration: a from time and a to time kept as text,
' two decimal settings named Frecuencia and ThreadSleep, and one run flag per weekday from Sunday
' to Saturday. Values are only stored here. Nothing in this class parses the times or checks the
' numbers, so their format and units are whatever the readers of the section expect. It is
' serialized as the Schedule element of ServiceConfig.
Namespace Configuration
    ''' <summary>
    ''' XmlRoot only takes effect when a ConfigSchedule is serialized on its own, using the class
    ''' name as the root element. Inside ServiceConfig the element takes the property name Schedule.
    ''' </summary>
    <Serializable(), System.Xml.Serialization.XmlRoot()> _
    Public Class ConfigSchedule
        ''' <summary>
        ''' Both times start as empty strings, so a file without them yields empty text rather than
        ''' Nothing.
        ''' </summary>
        Private _HoraDesde As String = String.Empty
        Private _HoraHasta As String = String.Empty
        Private _Frecuencia As Decimal
        Private _ThreadSleep As Decimal
        ''' <summary>
        ''' Every day flag defaults to False, so a schedule absent from the file enables no day.
        ''' </summary>
        Private _EjecutaDomingo As Boolean
        Private _EjecutaLunes As Boolean
        Private _EjecutaMartes As Boolean
        Private _EjecutaMiercoles As Boolean
        Private _EjecutaJueves As Boolean
        Private _EjecutaViernes As Boolean
        Private _EjecutaSabado As Boolean

        Public Property HoraDesde() As String
            Get
                Return _HoraDesde
            End Get
            Set(ByVal value As String)
                _HoraDesde = value
            End Set
        End Property

        Public Property HoraHasta() As String
            Get
                Return _HoraHasta
            End Get
            Set(ByVal value As String)
                _HoraHasta = value
            End Set
        End Property

        Public Property Frecuencia() As Decimal
            Get
                Return _Frecuencia
            End Get
            Set(ByVal value As Decimal)
                _Frecuencia = value
            End Set
        End Property

        Public Property ThreadSleep() As Decimal
            Get
                Return _ThreadSleep
            End Get
            Set(ByVal value As Decimal)
                _ThreadSleep = value
            End Set
        End Property
        Public Property EjecutaDomingo() As Boolean
            Get
                Return _EjecutaDomingo
            End Get
            Set(ByVal value As Boolean)
                _EjecutaDomingo = value
            End Set
        End Property

        Public Property EjecutaLunes() As Boolean
            Get
                Return _EjecutaLunes
            End Get
            Set(ByVal value As Boolean)
                _EjecutaLunes = value
            End Set
        End Property

        Public Property EjecutaMartes() As Boolean
            Get
                Return _EjecutaMartes
            End Get
            Set(ByVal value As Boolean)
                _EjecutaMartes = value
            End Set
        End Property

        Public Property EjecutaMiercoles() As Boolean
            Get
                Return _EjecutaMiercoles
            End Get
            Set(ByVal value As Boolean)
                _EjecutaMiercoles = value
            End Set
        End Property

        Public Property EjecutaJueves() As Boolean
            Get
                Return _EjecutaJueves
            End Get
            Set(ByVal value As Boolean)
                _EjecutaJueves = value
            End Set
        End Property

        Public Property EjecutaViernes() As Boolean
            Get
                Return _EjecutaViernes
            End Get
            Set(ByVal value As Boolean)
                _EjecutaViernes = value
            End Set
        End Property
        Public Property EjecutaSabado() As Boolean
            Get
                Return _EjecutaSabado
            End Get
            Set(ByVal value As Boolean)
                _EjecutaSabado = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the live schedule held by the singleton, loading the default file on first use.
        ''' </summary>
        Public Shared Function GetInstancia() As ConfigSchedule
            Return ServiceConfig.GetInstancia().Schedule
        End Function
    End Class
End Namespace
