''' <summary>
''' Mono entrega las continuaciones de Windows Forms al primer hilo que uso Windows Forms en el
''' proceso: las pruebas con controles corren todas en este mismo hilo.
''' </summary>
Friend Module HiloVentanas
    Private ReadOnly Trabajos As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly Hilo As Threading.Thread = Iniciar()

    Private Function Iniciar() As Threading.Thread
        Dim h As New Threading.Thread(Sub()
                                          For Each trabajo In Trabajos.GetConsumingEnumerable()
                                              trabajo()
                                          Next
                                      End Sub) With {.IsBackground = True}
        h.Start()
        Return h
    End Function

    Public Sub Ejecutar(accion As Action)
        Dim falla As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Using hecho As New Threading.ManualResetEventSlim
            Trabajos.Add(Sub()
                             Try
                                 accion()
                             Catch ex As Exception
                                 falla = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                             End Try
                             hecho.Set()
                         End Sub)
            hecho.Wait()
        End Using
        If falla IsNot Nothing Then falla.Throw()
    End Sub
End Module
