Imports PanelTactil

Public Class PruebasFormulario

    <Fact>
    Public Sub Arranca_con_el_tamaño_y_los_colores_del_terminal()
        ' The colores row holds terminal, form key, then the fondo, boton and letra colours, then
        ' four null zoom columns so the default shades stay.
        Preparar({"dimensiones", "DISCO", "CPU", 1600, 1200},
                 {"colores", "DISCO", "CPU", "BaseRestaurarCopiaSeguridad-frm_Principal", Color.Navy.ToArgb(), Color.Orange.ToArgb(), Color.Yellow.ToArgb(), Nothing, Nothing, Nothing, Nothing})
        Dim f = Abrir()
        Assert.Equal(New Size(1600, 1200), f.Size)
        ' This checks a range rather than an exact width, because scaling the designed width to
        ' the stored size rounds.
        Assert.InRange(Buscar(Of Button)(f, "cmdAceptar").Width, 230, 250)
        Assert.Equal("Restaurar Copia de Seguridad", Buscar(Of Label)(f, "lblTitulo").Text)
        ' Colours are compared as ARGB integers, because a Color rebuilt with FromArgb does not
        ' equal the named Color.Navy under Color's equality.
        Assert.Equal(Color.Navy.ToArgb(), Buscar(Of Panel)(f, "frInfo").BackColor.ToArgb())
        Assert.Equal(Color.Orange.ToArgb(), Buscar(Of Button)(f, "cmdAceptar").BackColor.ToArgb())
        Assert.Equal(Color.Yellow.ToArgb(), Buscar(Of Label)(f, "lblInfoTit").ForeColor.ToArgb())
        Assert.True(Buscar(Of Panel)(f, "frInfo").Visible)
        Assert.Equal("BASERESTAURARCOPIASEGURIDAD", f.obtenerNombreBD())
        f.Close()
    End Sub

    <Fact>
    Public Sub Sin_nada_guardado_crea_las_bases_y_toma_la_pantalla()
        ' With no files, Open builds the main database from its schema. With no dimensiones or
        ' colores rows, the form takes the screen's working area and its designed colours.
        File.Delete(Ruta("Informes.accdb"))
        File.Delete(Ruta(Principal))
        Dim f = Abrir()
        Assert.True(File.Exists(Ruta(Principal)))
        Assert.Equal(Screen.PrimaryScreen.WorkingArea.Width, f.Width)
        Assert.Equal(Color.FromArgb(255, 255, 128), Buscar(Of Button)(f, "cmdAceptar").BackColor)
        f.Close()
    End Sub

    <Fact>
    Public Sub Redimensionar_la_ventana_escala_los_controles()
        Preparar({"dimensiones", "DISCO", "CPU", 800, 600})
        Dim f = Abrir()
        Dim boton = Buscar(Of Button)(f, "cmdAceptar")
        ' Going from 800x600 to 1200x900 scales both ways by 1.5, so the button is expected at the
        ' old width times 1.5, give or take 2 for rounding.
        Dim ancho = boton.Width
        ' What Mono's X11 driver raises on a window manager's drag: ResizeBegin, the new size, ResizeEnd.
        Dim evento = Sub(nombre As String) GetType(Form).GetMethod(nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
        ' OnResizeBegin and OnResizeEnd are protected, so they are called through reflection, with
        ' the new size set between them.
        evento("OnResizeBegin")
        f.Size = New Size(1200, 900)
        evento("OnResizeEnd")
        Assert.Equal(New Size(1200, 900), f.Size)
        Assert.InRange(boton.Width, ancho * 1.5 - 2, ancho * 1.5 + 2)
        f.Close()
    End Sub

    <Fact>
    Public Sub Traduce_otro_idioma_y_deja_el_castellano()
        ' Both runs store the same translation row. With English, "Aceptar" becomes "Accept"; with
        ' Castellano the lookup finds no row for that language, so the text stays. "Cancelar" has
        ' no row in either run.
        For Each idioma In {"English", "Castellano"}
            Preparar({"opciones", idioma}, {"traducciones", idioma, "Aceptar", "Accept"})
            Dim f = Abrir()
            Assert.Equal(If(idioma = "English", "Accept", "Aceptar"), Buscar(Of Button)(f, "cmdAceptar").Text)
            Assert.Equal("Cancelar", Buscar(Of Button)(f, "cmdCancelar").Text)
            f.Close()
        Next
    End Sub

    <Fact>
    Public Sub Los_empleados_de_alta_salen_por_paginas_con_foto_y_color()
        Directory.CreateDirectory(Ruta("fotos"))
        Dim foto As New Bitmap(4, 4)
        foto.Save(Ruta("fotos/ana.png"))
        ' The fourth row has True in the last column and is the only one missing from the panel.
        ' The first row names a photo file written into fotos, and the second stores a colour.
        Preparar({"empleados", 1, "Ana", "Pérez", "ana.png", Nothing, "", "a", False},
                 {"empleados", 2, "Luis", "Gómez", Nothing, Color.Green.ToArgb(), "", "b", False},
                 {"empleados", 3, "Eva", "Ruiz", Nothing, Nothing, "", "c", False},
                 {"empleados", 4, "Juan", "Sanz", Nothing, Nothing, "", "d", True},
                 {"empleados", 5, "Marta", "Vila", Nothing, Nothing, "", "e", False},
                 {"empleados", 6, "Pedro", "Ortiz", Nothing, Nothing, "", "f", False})
        Dim f = Abrir()
        ' Pressing Aceptar before anyone is picked brings up the panel of employees.
        Buscar(Of Button)(f, "cmdAceptar").PerformClick()
        Dim panel = Buscar(Of PanelTactil.PanelTactil)(f, "panelEmpleados")
        Dim fichas = Todos(Of ObjetoPanel)(panel)
        ' The first page holds four tiles, and the fifth listed employee goes to the next page.
        Assert.Equal({"Ana Pérez", "Luis Gómez", "Eva Ruiz", "Marta Vila"}, fichas.Select(Function(o) o.TextoLabel))
        Assert.NotNull(fichas(0).ImagenPictureBox)
        Assert.Null(fichas(1).ImagenPictureBox)
        Assert.Equal(Color.Green.ToArgb(), fichas(1).ColorBoton.ToArgb())
        ' Tiles with no stored colour take one of the default zoom shades instead.
        Assert.Equal(Color.SeaGreen, fichas(2).ColorBoton)
        Assert.Equal(Color.SteelBlue, fichas(3).ColorBoton)
        Todos(Of Button)(panel).First(Function(b) b.Text = ">").PerformClick()
        fichas = Todos(Of ObjetoPanel)(panel)
        Assert.Equal("Pedro Ortiz", fichas.Single().TextoLabel)
        Assert.Equal(Color.IndianRed, fichas(0).ColorBoton)
        ' Pressing the tile's only button picks that employee, whose name then appears in
        ' lblNomUsuario.
        Todos(Of Button)(fichas(0)).Single().PerformClick()
        Assert.Equal("Pedro Ortiz", Buscar(Of Label)(f, "lblNomUsuario").Text)
        f.Close()
    End Sub

End Class
