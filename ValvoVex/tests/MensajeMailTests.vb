Imports Xunit
Imports ValvoVex.Mails

Public Class MensajeMailTests
    ''' <summary>
    ''' Las banderas siguen al tipo de cada linea, y el texto se filtra por nivel en los dos
    ''' convertidores.
    ''' </summary>
    <Fact>
    Public Sub ComponeYFiltraPorNivel()
        Dim m As New MensajeMail
        m.AgregarContenido("inicio")
        ' A line added without a type sets neither flag.
        Assert.False(m.ConError Or m.ConWarning)
        m.AgregarContenido("disco lleno", TraceEventType.Warning).AgregarContenido("fallo", TraceEventType.Error)
        ' A fixed timestamp lets the timed output below be matched exactly.
        m.AgregarContenido("grave", New Date(2026, 3, 4, 5, 6, 7), TraceEventType.Critical)
        Assert.True(m.ConError)
        Assert.True(m.ConWarning)

        ' The level filter keeps lines whose TraceEventType value is at or below the level:
        ' Critical 1, Error 2 and Warning 4 pass at Warning 4, while Information 8 ("inicio") is
        ' dropped.
        Dim texto = m.ContenidoToString(TraceEventType.Warning, False)
        Assert.DoesNotContain("inicio", texto)
        Assert.Contains("ADVERTENCIA - disco lleno", texto)
        Assert.Contains("ERROR - fallo", texto)
        ' Checks for a 40-character separator line of "=".
        Assert.Contains(New String("="c, 40), texto)
        Assert.Contains("grave", m.ContenidoToString(TraceEventType.Critical, False))
        Assert.DoesNotContain("fallo", m.ContenidoToString(TraceEventType.Critical, False))
        ' With True, each line is prefixed with a dd/MM/yyyy HH:mm:ss.fff stamp and " - ".
        Assert.Contains("04/03/2026 05:06:07.000 - grave", m.ContenidoToString(TraceEventType.Critical, True))

        ' The HTML converter wraps the text in <BODY>, ends each line with <BR> and puts <B> plus
        ' a newline before error lines.
        Dim html = m.ContenidoToString(TraceEventType.Information, False, New ConvertirMensajeMailToHtmlString)
        Assert.StartsWith("<BODY>", html)
        Assert.Contains("inicio<BR>", html)
        Assert.Contains("<B>" & Environment.NewLine & "ERROR - fallo<BR>", html)
        Assert.Contains("ADVERTENCIA - disco lleno<BR>", html)
    End Sub
End Class
