''' <summary>Sizes a form for its terminal and rescales its controls when that size changes.</summary>
Public Class Redimensionar

    Private bd As ConexionBD
    Private disco, procesador As String

    Public Sub New(ByVal con As OleDbConnection, ByVal disco As String, ByVal procesador As String)
        bd = New ConexionBD(con)
        Me.disco = disco
        Me.procesador = procesador
    End Sub

    ''' <summary>The size stored for this terminal, or the primary screen's working area.</summary>
    Public Sub ObtenerDimensiones(ByRef ancho As Double, ByRef alto As Double)
        Dim rs As OleDbDataReader = bd.ConsultaBD("select ancho, alto from dimensiones where disco = ? and procesador = ?", disco, procesador)
        If rs.Read() Then
            ancho = rs.Item("ancho")
            alto = rs.Item("alto")
        Else
            ancho = Screen.PrimaryScreen.WorkingArea.Width
            alto = Screen.PrimaryScreen.WorkingArea.Height
        End If
    End Sub

    ''' <summary>Sets the form to the new size and scales every control in it by new over old.</summary>
    Public Sub CambiarTamaño(ByVal formulario As Form, ByVal anchoAnterior As Double, ByVal altoAnterior As Double, ByVal anchoNuevo As Double, ByVal altoNuevo As Double, ByVal fuentes As Boolean)
        formulario.Width = anchoNuevo
        formulario.Height = altoNuevo
        Escalar(formulario.Controls, anchoNuevo / anchoAnterior, altoNuevo / altoAnterior, fuentes)
    End Sub

    Private Sub Escalar(ByVal controles As Control.ControlCollection, ByVal fx As Double, ByVal fy As Double, ByVal fuentes As Boolean)
        For Each c As Control In controles
            ' Children first: their fonts are set from the inherited one before the parent's changes.
            Escalar(c.Controls, fx, fy, fuentes)
            c.SetBounds(c.Left * fx, c.Top * fy, c.Width * fx, c.Height * fy)
            If fuentes Then c.Font = New Font(c.Font.FontFamily, CSng(c.Font.Size * Math.Min(fx, fy)), c.Font.Style)
        Next
    End Sub

End Class
