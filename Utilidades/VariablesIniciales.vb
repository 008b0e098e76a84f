''' <summary>
''' Declares no members, so it carries no state and no behaviour of its own.
''' </summary>
Public Class VariablesIniciales
End Class
