Imports System.IO.Compression
Imports Mono.Data.Sqlite
Imports PanelTactil

Public Class PruebasRestaurar

    ''' <summary>Opens the form with one employee picked and its password typed, the password panel shown.</summary>
    Private Function Identificarse(ByVal clave As String) As Form
        ' Sets up a single employee, so the panel later holds exactly one tile.
        Preparar({"empleados", 1, "Ana", "Pérez", Nothing, Nothing, "", "secreta", False})
        Dim f = Abrir()
        Buscar(Of Button)(f, "cmdAceptar").PerformClick()
        Assert.False(Buscar(Of Panel)(f, "frInfo").Visible)
        Assert.True(Buscar(Of Panel)(f, "frPidePassword").Visible)
        ' The password panel takes the place of the info panel, at the same location.
        Assert.Equal(Buscar(Of Panel)(f, "frInfo").Location, Buscar(Of Panel)(f, "frPidePassword").Location)
        ' Aceptar with nobody picked and no password typed asks for no zip.
        Dim dialogo = Elegir(Nothing)
        Buscar(Of Button)(f, "cmdAceptar").PerformClick()
        Assert.True(dialogo.Enabled)
        ' The responder is stopped so it cannot answer a dialog from a later step.
        dialogo.Stop()
        ' Pressing the only tile's button picks the employee.
        Todos(Of Button)(Todos(Of ObjetoPanel)(f).Single()).Single().PerformClick()
        Assert.Equal("Ana Pérez", Buscar(Of Label)(f, "lblNomUsuario").Text)
        Buscar(Of TextBox)(f, "txtClave").Text = clave
        Return f
    End Function

    ''' <summary>
    ''' aviso is only set once Elegir's responder has met a dialog. Stopped or disabled, it shows
    ''' that a following message was answered.
    ''' </summary>
    Private aviso As Timer

    ''' <summary>Answers the file dialog with this zip, or cancels it for Nothing; aviso then answers the message after it.</summary>
    Private Function Elegir(ByVal zip As String) As Timer
        Return Responder(Sub(dialogo)
                             ' This responder is armed before the dialog is answered, so the
                             ' message shown afterwards gets OK. If no message appears, it stays
                             ' enabled.
                             aviso = Responder(Sub(mensaje) Pulsar(mensaje, "OK"))
                             If zip Is Nothing Then
                                 Pulsar(dialogo, "Cancel")
                             Else
                                 ' In the file dialog, the name box is the combo box in drop-down
                                 ' style.
                                 Todos(Of ComboBox)(dialogo).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = zip
                                 Pulsar(dialogo, "Open")
                             End If
                         End Sub)
    End Function

    Private Function Empleados() As String
        Using c As New SqliteConnection("Data Source=" & Ruta(Principal))
            c.Open()
            ' ExecuteScalar returns only the first row's first column, so this gives one name
            ' rather than a list.
            Return String.Join(",", New SqliteCommand("select nombre from empleados", c).ExecuteScalar())
        End Using
    End Function

    <Fact>
    Public Sub Restaura_la_copia_elegida_y_guarda_la_anterior()
        ' This database, holding one distinctive employee, is copied into the zip. Identificarse
        ' then writes the usual database over it, so a successful restore must bring this employee
        ' back.
        Preparar({"empleados", 9, "Restaurado", "", Nothing, Nothing, "", "", False})
        Dim zip = Ruta("copia.zip")
        File.Delete(zip)
        Using archivo As New ZipArchive(File.Create(zip), ZipArchiveMode.Create)
            ' The second entry's path climbs above the destination folder. The last assertion
            ' checks that nothing is written there.
            For Each entrada In {Principal, "../fuera.txt"}
                Dim datos = If(entrada = Principal, File.ReadAllBytes(Ruta(Principal)), {CByte(120)})
                Using w = archivo.CreateEntry(entrada).Open()
                    w.Write(datos, 0, datos.Length)
                End Using
            Next
        End Using
        Dim f = Identificarse("secreta")
        Elegir(zip)
        Buscar(Of Button)(f, "cmdAceptar").PerformClick()
        ' A disabled aviso means a message followed the dialog and was answered.
        Assert.False(aviso.Enabled)
        Assert.True(f.IsDisposed)
        Assert.Equal("Restaurado", Empleados())
        ' The replaced database is kept under the _anterior name.
        Assert.True(File.Exists(Ruta("BaseRestaurarCopiaSeguridad_anterior.accdb")))
        Assert.False(File.Exists(Path.Combine(Application.StartupPath, "..", "fuera.txt")))
    End Sub

    <Fact>
    Public Sub Una_clave_erronea_un_dialogo_cancelado_o_una_copia_sin_base_no_tocan_nada()
        Dim f = Identificarse("otra")
        Buscar(Of Button)(f, "cmdAceptar").PerformClick()
        ' After a wrong password, the password panel stays on screen.
        Assert.True(Buscar(Of Panel)(f, "frPidePassword").Visible)
        Buscar(Of TextBox)(f, "txtClave").Text = "secreta"
        Elegir(Nothing)
        Buscar(Of Button)(f, "cmdAceptar").PerformClick()
        ' Nothing was restored, so no success message came.
        Assert.True(aviso.Enabled)
        aviso.Stop()
        ' The database still holds the employee that Identificarse prepared.
        Assert.Equal("Ana", Empleados())
        Assert.False(File.Exists(Ruta("BaseRestaurarCopiaSeguridad_anterior.accdb")))
        ' A zip without the database, or a damaged one, puts the current database back.
        Using archivo As New ZipArchive(File.Create(Ruta("otro.zip")), ZipArchiveMode.Create)
            archivo.CreateEntry("otro.txt")
        End Using
        File.WriteAllText(Ruta("rota.zip"), "no es un zip")
        ' Each zip starts from a fresh setup, because Identificarse calls Preparar.
        For Each zip In {Ruta("otro.zip"), Ruta("rota.zip")}
            f = Identificarse("secreta")
            Elegir(zip)
            Buscar(Of Button)(f, "cmdAceptar").PerformClick()
            ' The timer is stopped whether or not a message came, so it cannot answer a later
            ' step.
            aviso.Stop()
            Assert.Equal("Ana", Empleados())
            Assert.False(File.Exists(Ruta("BaseRestaurarCopiaSeguridad_anterior.accdb")))
        Next
    End Sub

    <Fact>
    Public Sub Ayuda_abre_su_pagina_si_existe_y_Cancelar_cierra()
        ' The page opens through xdg-open, found on PATH: this one writes down what it was asked to open.
        Dim abierto = Ruta("abierto.txt")
        ' The script appends its first argument as one line to abierto.txt.
        File.WriteAllText(Ruta("xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> '" & abierto & "'" & vbLf)
        Process.Start("chmod", "+x " & Ruta("xdg-open")).WaitForExit()
        ' The program folder goes first on PATH, so this script is found before any other
        ' xdg-open.
        Environment.SetEnvironmentVariable("PATH", Application.StartupPath & ":" & Environment.GetEnvironmentVariable("PATH"))
        File.Delete(abierto)
        Preparar()
        Dim f = Abrir()
        Buscar(Of Button)(f, "cmd_Ayuda").PerformClick()
        ' The expected page name follows the title in lower case without spaces. With the title
        ' changed there is no such page, so this second press must add no line.
        Buscar(Of Label)(f, "lblTitulo").Text = "Sin Ayuda"
        Buscar(Of Button)(f, "cmd_Ayuda").PerformClick()
        ' This waits up to 5 seconds for the script's output. The extra 300 ms lets a second,
        ' unwanted line arrive before the check.
        For i = 1 To 50
            If File.Exists(abierto) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Threading.Thread.Sleep(300)
        ' Exactly one line is expected: the first press's page, under ayudas in the program
        ' folder.
        Assert.Equal({Ruta("ayudas/restaurarcopiadeseguridad.html")}, File.ReadAllLines(abierto))
        Buscar(Of Button)(f, "cmdCancelar").PerformClick()
        Assert.True(f.IsDisposed)
    End Sub

End Class
