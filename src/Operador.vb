''' <summary>
''' Module-level fields holding the current user's code and a Boolean flag, visible throughout the
''' program.
''' </summary>
Module Operador
    Public CodigoUsuario As Integer
    Public UsuarioQuavetixApp As Boolean
End Module
