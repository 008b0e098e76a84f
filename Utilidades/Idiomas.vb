''' <summary>Translates a form's texts into the language chosen in opciones.</summary>
Public Class Idiomas

    Private bd As ConexionBD
    Private idioma As Object

    Public Sub TraducirFormulario(ByVal con As OleDbConnection, ByVal formulario As Form)
        bd = New ConexionBD(con)
        Dim rs As OleDbDataReader = bd.ConsultaBD("select idioma from opciones")
        If rs.Read() Then idioma = rs.Item("idioma")
        Traducir(formulario)
    End Sub

    ''' <summary>The control and all below it take the stored translation of their text; a text without one stays.</summary>
    Private Sub Traducir(ByVal c As Control)
        Dim rs As OleDbDataReader = bd.ConsultaBD("select traduccion from traducciones where idioma = ? and texto = ?", idioma, c.Text)
        If rs.Read() Then c.Text = rs.Item("traduccion").ToString()
        For Each hijo As Control In c.Controls
            Traducir(hijo)
        Next
    End Sub

End Class
