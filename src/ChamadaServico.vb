Friend Module ChamadaServico
    ''' <summary>
    ''' Under Mono a synchronous service call made while a window's SynchronizationContext is current
    ''' waits for work posted back to the very thread it blocks, until the call times out; the call
    ''' runs without it.
    ''' </summary>
    Function SemContexto(Of T)(chamada As Func(Of T)) As T
        Dim contexto = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Try
            Return chamada()
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(contexto)
        End Try
    End Function
End Module
