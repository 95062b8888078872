''' <summary>
''' A plain data holder whose members are all read-write auto-properties, so nothing here validates
''' or keeps values such as Evento and EventoDisplay in step.
''' </summary>
Public Class ItemGrid
    Public Property Codigo As Integer
    ''' <summary>
    ''' Declared as Short, so its value is limited to the range -32768 through 32767.
    ''' </summary>
    Public Property Evento As Short
    Public Property EventoDisplay As String
    Public Property Funcionario As String
    Public Property Status As String
    Public Property Observacao As String
    Public Property DataProcessamento As Date = Nothing
    Public Property CodigoPaciente As Integer
    ''' <summary>
    ''' New rows start selected; unset dates hold Date.MinValue.
    ''' </summary>
    Public Property Selecionado As Boolean = True
    Public Property DataEvento As DateTime = Nothing
End Class
