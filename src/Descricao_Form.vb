''' <summary>
''' Empty form class that has no members or behaviour of its own.
''' </summary>
Public Class Descricao_Form

End Class
