''' <summary>The colours stored for a terminal and form; with none, the designed ones and four fixed zoom shades.</summary>
Public Class Colorear

    ''' <summary>
    ''' DBNull means "not stored". It stays when no row matches or a column is null, and
    ''' ColorearFormulario then leaves that kind of control as designed.
    ''' </summary>
    Private fondo As Object = DBNull.Value
    Private boton As Object = DBNull.Value
    Private letra As Object = DBNull.Value
    ''' <summary>
    ''' These are the default zoom shades. Each zoom column that is not null replaces only its own
    ''' slot.
    ''' </summary>
    Private zoom() As Color = {Color.SteelBlue, Color.SeaGreen, Color.DarkOrange, Color.IndianRed}

    Public Sub New(ByVal con As OleDbConnection, ByVal disco As String, ByVal procesador As String, ByVal formulario As String)
        ' The query matches terminal and form together, and only the first matching row is read.
        Dim rs As OleDbDataReader = New ConexionBD(con).ConsultaBD("select * from colores where disco = ? and procesador = ? and formulario = ?", disco, procesador, formulario)
        If rs.Read() Then
            fondo = rs.Item("fondo")
            boton = rs.Item("boton")
            letra = rs.Item("letra")
            For i As Integer = 0 To 3
                ' Columns zoom1 to zoom4 fill indexes 0 to 3.
                If Not IsDBNull(rs.Item("zoom" & (i + 1))) Then zoom(i) = Opaco(rs.Item("zoom" & (i + 1)))
            Next
        End If
    End Sub

    Public Sub ColorearFormulario(ByVal formulario As Control)
        For Each c As Control In formulario.Controls
            ' The three checks are independent and the walk recurses into every child, so nested
            ' panels, buttons and labels are coloured as well.
            If TypeOf c Is Panel AndAlso Not IsDBNull(fondo) Then c.BackColor = Opaco(fondo)
            If TypeOf c Is Button AndAlso Not IsDBNull(boton) Then c.BackColor = Opaco(boton)
            If TypeOf c Is Label AndAlso Not IsDBNull(letra) Then c.ForeColor = Opaco(letra)
            ColorearFormulario(c)
        Next
    End Sub

    ''' <summary>A stored colour, as the form shows it: opaque.</summary>
    Private Shared Function Opaco(ByVal valor As Object) As Color
        ' Alpha is forced to 255, so a stored ARGB integer with an alpha byte of 0 still paints
        ' solid.
        Return Color.FromArgb(255, Color.FromArgb(valor))
    End Function

    Public Function ObtenercolorZoom1() As Color
        Return zoom(0)
    End Function

    Public Function ObtenercolorZoom2() As Color
        Return zoom(1)
    End Function

    Public Function ObtenercolorZoom3() As Color
        Return zoom(2)
    End Function

    Public Function ObtenercolorZoom4() As Color
        Return zoom(3)
    End Function

End Class
