Imports Xunit
Imports ValvoVex.Configuration

Public Class ScheduleTests
    Private Shared Function Config(desde As String, hasta As String, frecuencia As Decimal, hoy As Boolean) As ConfigSchedule
        Dim sc As New ConfigSchedule With {.HoraDesde = desde, .HoraHasta = hasta, .Frecuencia = frecuencia}
        Dim dias = {"Domingo", "Lunes", "Martes", "Miercoles", "Jueves", "Viernes", "Sabado"}
        For i = 0 To 6
            ' Solo el dia de hoy toma el valor recibido; los demas quedan al reves.
            Dim valor = If(i = Today.DayOfWeek, hoy, Not hoy)
            GetType(ConfigSchedule).GetProperty("Ejecuta" & dias(i)).SetValue(sc, valor)
        Next
        Return sc
    End Function

    ''' <summary>
    ''' Dentro de la ventana y en un dia marcado corre la primera vez, y no otra vez antes de
    ''' cumplirse la frecuencia.
    ''' </summary>
    <Fact>
    Public Sub EjecutaUnaVezPorFrecuencia()
        Dim s As New Schedule(Config("0", "24", 60, True))
        Assert.True(s.ShouldExecute())
        Assert.False(s.ShouldExecute())
        ' Con frecuencia 0 vuelve a correr en cuanto pasa un segundo.
        Dim cero As New Schedule(Config("0", "24", 0, True))
        Assert.True(cero.ShouldExecute())
    End Sub

    ''' <summary>
    ''' El dia sin marcar o la hora fuera de la ventana no ejecutan.
    ''' </summary>
    <Fact>
    Public Sub NoEjecutaFueraDeDiaOVentana()
        Assert.False(New Schedule(Config("0", "24", 60, False)).ShouldExecute())
        Dim ahora = Now.Hour
        Dim fuera = If(ahora < 12, Config("23", "24", 60, True), Config("0", "1", 60, True))
        Assert.False(New Schedule(fuera).ShouldExecute())
        ' Desde mayor que hasta nunca coincide.
        Assert.False(New Schedule(Config("24", "0", 60, True)).ShouldExecute())
    End Sub

    ''' <summary>
    ''' El hilo puede inactivarse si ninguna ventana esta abierta ni empieza en la proxima
    ''' media hora.
    ''' </summary>
    <Fact>
    Public Sub InactivaSinVentanaProxima()
        Dim ahora = Now.TimeOfDay
        If ahora.TotalSeconds + 1800 > Frequence.maxTime - 60 Then Return
        Dim pronto = ahora.Add(TimeSpan.FromMinutes(10))
        Dim desde = String.Format("{0}:{1:00}", pronto.Hours, pronto.Minutes)
        Assert.False(New Schedule(Config(desde, "24", 60, True)).InactivateThread())
        Assert.False(New Schedule(Config("0", "24", 60, True)).InactivateThread())
        Assert.True(New Schedule(Config("0", "0", 60, True)).InactivateThread())
        Assert.True(New Schedule(Config("23:59", "24", 60, True)).InactivateThread())
    End Sub
End Class
