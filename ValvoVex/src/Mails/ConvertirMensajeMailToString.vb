' Renders a mail message as plain text with one line per entry, keeping only entries whose
' TraceEventType value is not greater than the given level. Lower values are more severe, so they
' pass.
Imports ValvoVex.Mails
Imports ValvoVex.Configuration
Imports System.Text

Namespace Mails
    Public Class ConvertirMensajeMailToString
        Implements IConvertirMensajeMailToString

        ''' <summary>
        ''' Devuelve el Texto del Mensaje para enviarlo por correo.
        ''' </summary>
        ''' <param name="conTimeStamp">Si es True, se agrega el TimeStamp al mensaje al convertir el mensaje a String</param>
        Friend Function ToString(ByVal mm As IMensajeMail, ByVal nivel As System.Diagnostics.TraceEventType, ByVal conTimeStamp As Boolean) As String Implements IConvertirMensajeMailToString.ToString
            Dim sb As New StringBuilder
            Dim fmt As String

            fmt = "{0}"

            If conTimeStamp Then
                fmt = "{1:dd/MM/yyyy HH:mm:ss.fff} - {0}"
            End If

            For Each cmm As ContenidoMensajeMail In mm.Contenido
                If cmm.Tipo <= nivel Then
                    ' Errors are framed by 40 equals signs and warnings by 40 hyphens, each with a
                    ' prefix. Other kinds that pass the filter, such as Critical or Information,
                    ' get neither.
                    If cmm.Tipo = TraceEventType.Error Then
                        sb.AppendLine(New String("="c, 40))
                        sb.Append("ERROR - ")
                    ElseIf (cmm.Tipo = TraceEventType.Warning) Then
                        sb.AppendLine(New String("-"c, 40))
                        sb.Append("ADVERTENCIA - ")
                    End If

                    ' AppendFormat ignores the unused timestamp argument when the format has no
                    ' {1}, so one call serves both formats.
                    sb.AppendFormat(fmt, cmm.Mensaje, cmm.TimeStamp).AppendLine()

                    If cmm.Tipo = TraceEventType.Error Then
                        sb.AppendLine(New String("="c, 40))
                    ElseIf (cmm.Tipo = TraceEventType.Warning) Then
                        sb.AppendLine(New String("-"c, 40))
                    End If

                End If
            Next

            Return sb.ToString
        End Function

    End Class
End Namespace
