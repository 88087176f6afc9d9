' Renders a mail message as a minimal HTML body with one line per entry, keeping only entries at
' least as severe as the given level.
Imports ValvoVex.Mails
Imports ValvoVex.Configuration
Imports System.Text

Namespace Mails
    Public Class ConvertirMensajeMailToHtmlString
        Implements IConvertirMensajeMailToString

        ''' <summary>
        ''' Devuelve el Texto del Mensaje para enviarlo por correo.
        ''' </summary>
        ''' <param name="conTimeStamp">Si es True, se agrega el TimeStamp al mensaje al convertir el mensaje a String</param>
        Friend Function ToString(ByVal mm As IMensajeMail, ByVal nivel As System.Diagnostics.TraceEventType, ByVal conTimeStamp As Boolean) As String Implements IConvertirMensajeMailToString.ToString
            Dim sb As New StringBuilder
            Dim fmt As String

            fmt = "{0}<BR>"

            If conTimeStamp Then
                fmt = "{1:dd/MM/yyyy HH:mm:ss.fff} - {0}<BR>"
            End If

            sb.AppendLine("<BODY>")

            For Each cmm As ContenidoMensajeMail In mm.Contenido
                ' TraceEventType values grow as severity drops (Critical 1, Error 2, Warning 4,
                ' Information 8, Verbose 16). With nivel set to Warning, an Information entry (8 >
                ' 4) is skipped while an Error entry (2) is kept.
                If cmm.Tipo <= nivel Then

                    ' Only Error and Warning get a prefix and bold or italic tags; Critical
                    ' entries pass the filter but print plain.
                    If cmm.Tipo = TraceEventType.Error Then
                        sb.AppendLine("<B>")
                        sb.Append("ERROR - ")
                    ElseIf (cmm.Tipo = TraceEventType.Warning) Then
                        sb.AppendLine("<I>")
                        sb.Append("ADVERTENCIA - ")
                    End If

                    ' Placeholder {1} is the timestamp, and only the format chosen when
                    ' conTimeStamp is True uses it.
                    sb.AppendFormat(fmt, cmm.Mensaje, cmm.TimeStamp)

                    If cmm.Tipo = TraceEventType.Error Then
                        sb.AppendLine("</B>")
                    ElseIf (cmm.Tipo = TraceEventType.Warning) Then
                        sb.AppendLine("</I>")
                    End If

                End If
            Next

            sb.AppendLine("</BODY>")
            Return sb.ToString
        End Function

    End Class
End Namespace
