Imports Google.Apis.Drive.v3.Data
Imports Google.Apis.Drive.v3
Imports System
Imports System.Collections.Generic
Imports System.Linq

Imports System.Web

Partial Friend Class ListaDirectorios
    ''' <summary>
    '''     Llama al servicio que trae los archivos o directorios que cumplen el filtro
    ''' </summary>
    ''' <returns></returns>    
    Public Async Function Listar(ByVal q As String) As Task(Of List(Of File))
        Return Await ListarDirectoriosAsync(q)
    End Function
End Class
