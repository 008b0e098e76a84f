' Shows the active employees from the program's Access database as touch-panel buttons. Once a
' chosen employee confirms their password, it replaces that database with the one extracted from a
' zip backup the user selects. The constructor reads a disk and processor identity from
' Informes.accdb, opens the main connection, and builds, colours and sizes the form. It then
' translates the form when the stored language is not Castellano. Load fills the employee panel, a
' button click keeps the employee's password in txtClave.Tag, and cmdAceptar advances the accion
' state from showing the password frame to running the restore.
Imports System.Data.OleDb
Imports System.IO
Imports Utilidades
Imports PanelTactil


Public Class frm_Principal

    Dim con As OleDbConnection
    Dim conexionInformes As OleDbConnection
    Dim tam As Redimensionar
    Dim col As Colorear
    Dim var As New VariablesIniciales()
    ''' <summary>
    ''' Filled from the first row of listadostemporal by ObtenerDisco_Procesador, and passed to
    ''' Redimensionar and Colorear.
    ''' </summary>
    Dim disco_num, procesador As String
    ''' <summary>
    ''' Size the next rescale starts from; every resize path resets it to the form's real size after
    ''' calling CambiarTamaño.
    ''' </summary>
    Dim anchoOrigen, altoOrigen As Double
    Dim tipo_programa As String = Application.ProductName
    Dim idioma As String
    Dim traductor As Idiomas
    Dim Idterminal As String

    Sub New()
        Dim cadenaConexion As String
        ' Has to run before lanzarPrincipal, which hands disco_num and procesador to Redimensionar
        ' and Colorear.
        ObtenerDisco_Procesador(disco_num, procesador)
        Idterminal = disco_num + procesador
        ' The database file is named after the product, so a ProductName of ABC opens
        ' StartupPath\ABC.accdb.
        cadenaConexion = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + Application.StartupPath + "\" + tipo_programa + ".accdb;Jet OLEDB:Database Password=CONTRASEÑA_BD;"
        con = New OleDbConnection(cadenaConexion)
        ' An open failure is caught and ignored, so construction goes on with whatever state the
        ' connection was left in.
        Try
            con.Open()
        Catch ex As Exception

        End Try

        ' Controls must exist before CargarIdiomaSeleccionado can translate them.
        lanzarPrincipal()
        CargarIdiomaSeleccionado()
    End Sub

    Public Sub lanzarPrincipal()

        InitializeComponent()
        tam = New Redimensionar(con, disco_num, procesador)
        col = New Colorear(con, disco_num, procesador, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name + "-" + Me.Name)
        col.ColorearFormulario(Me)

        ' anchoOrigen and altoOrigen, as left after ObtenerDimensiones, are the reference size for
        ' the first CambiarTamaño call. They are then reset to the form's actual size for later
        ' resizes.
        tam.ObtenerDimensiones(anchoOrigen, altoOrigen)
        tam.CambiarTamaño(Me, Me.Width, Me.Height, anchoOrigen, altoOrigen, True)
        anchoOrigen = Me.Width
        altoOrigen = Me.Height

    End Sub


    ''' <summary>
    ''' Takes the file name of the connection's data source up to its first dot and upper-cases it,
    ''' so C:\app\Tienda.accdb gives TIENDA.
    ''' </summary>
    Public Function obtenerNombreBD() As String
        Dim txt() As String = Split(IO.Path.GetFileName(con.DataSource), ".")
        Return UCase(txt(0))
    End Function


    ''' <summary>
    ''' Records the size before a drag, so ResizeEnd can rescale from it.
    ''' </summary>
    Private Sub frm_Principal_ResizeBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeBegin
        anchoOrigen = Me.Width
        altoOrigen = Me.Height
    End Sub


    ''' <summary>
    ''' The form is put back to its pre-drag size, and CambiarTamaño gets both that size and the
    ''' dragged one. A drag from 800x600 to 1000x750 resets 800x600 and passes both pairs, and the
    ''' result becomes the new baseline.
    ''' </summary>
    Private Sub frm_Principal_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Dim anchoActual As Double = Me.Width
        Dim altoActual As Double = Me.Height

        Me.Width = anchoOrigen
        Me.Height = altoOrigen
        tam.CambiarTamaño(Me, anchoOrigen, altoOrigen, anchoActual, altoActual, True)
        anchoOrigen = Me.Width
        altoOrigen = Me.Height

    End Sub

    ''' <summary>
    ''' Maximizing does not go through ResizeBegin and ResizeEnd, so the same rescale steps are
    ''' repeated here for the maximized state only.
    ''' </summary>
    Private Sub frm_Principal_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = System.Windows.Forms.FormWindowState.Maximized Then
            Dim anchoActual As Double = Me.Width
            Dim altoActual As Double = Me.Height
            Me.Width = anchoOrigen
            Me.Height = altoOrigen
            tam.CambiarTamaño(Me, anchoOrigen, altoOrigen, anchoActual, altoActual, True)
            anchoOrigen = Me.Width
            altoOrigen = Me.Height

        End If
    End Sub


    ''' <summary>
    ''' The language comes from the first row of opciones. With no row or a null value it stays
    ''' Castellano, and only another value causes translation.
    ''' </summary>
    Private Sub CargarIdiomaSeleccionado()
        Dim _ConexionBD As New ConexionBD(con)
        Dim rs As OleDbDataReader
        idioma = "Castellano"
        rs = _ConexionBD.ConsultaBD("Select idioma from opciones")
        If rs.Read() Then
            idioma = IIf(IsDBNull(rs.Item("idioma")) = True, "Castellano", rs.Item("idioma"))
        End If
        rs.Close()
        If Not idioma = "Castellano" Then
            traductor = New Idiomas

            traductor.TraducirFormulario(con, Me)
        End If

    End Sub

    ''' <summary>
    ''' Immutable holder for one employee row, stored in each panel's Valor so the click handler can
    ''' get back the code, names and password.
    ''' </summary>
    Private Class Empleado

        Public Sub New(ByVal cod As String, ByVal nombre As String, ByVal apellidos As String, ByVal imagen As String, ByVal color As String, ByVal codCliente As String, ByVal contraseña As String)
            Me._codigo = cod
            Me._nombre = nombre
            Me._apellidos = apellidos
            Me._imagen = imagen
            Me._color = color
            Me._codigocliente = codCliente
            Me._contraseña = contraseña
        End Sub

        ReadOnly Property codigo() As String
            Get
                Return Me._codigo
            End Get
        End Property
        ReadOnly Property nombre() As String
            Get
                Return Me._nombre
            End Get
        End Property
        ReadOnly Property apellidos() As String
            Get
                Return Me._apellidos
            End Get
        End Property
        ReadOnly Property imagen() As String
            Get
                Return Me._imagen
            End Get
        End Property
        ReadOnly Property color() As String
            Get
                Return Me._color
            End Get
        End Property
        ReadOnly Property codigoCliente() As String
            Get
                Return Me._codigocliente
            End Get
        End Property
        ReadOnly Property contraseña() As String
            Get
                Return Me._contraseña
            End Get
        End Property
        Private _codigo As String
        Private _nombre As String
        Private _apellidos As String
        Private _imagen As String
        Private _color As String
        Private _codigocliente As String
        Private _contraseña As String

    End Class


    ''' <summary>
    ''' Uses its own connection to Informes.accdb, opened and closed here. Unlike the main
    ''' connection, an open failure here is not caught and reaches the constructor. Both outputs
    ''' stay empty when listadostemporal has no rows.
    ''' </summary>
    Public Sub ObtenerDisco_Procesador(ByRef disco As String, ByRef procesador As String)
        disco = ""
        procesador = ""

        Dim bd As ConexionBD
        Dim rs As OleDbDataReader
        Dim con2 As OleDbConnection

        Dim cadenaConexion = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + Application.StartupPath + "\Informes.accdb"
        con2 = New OleDbConnection(cadenaConexion)
        con2.Open()
        bd = New ConexionBD(con2)
        rs = bd.ConsultaBD("select * from listadostemporal")
        If rs.Read Then
            disco = rs.Item("list2").ToString()
            procesador = rs.Item("list1").ToString()
        End If
        con2.Close()

    End Sub

    Private bd As ConexionBD
    Private pathConexionBD As String
    ''' <summary>
    ''' Empty until the first Accept click, then CONFIRMAR_USUARIO; no other value is ever set.
    ''' </summary>
    Private accion As String = ""
    Private Sub cmd_Salir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The connection is wrapped before employees are queried. The file path is kept for
    ''' RestaurarCopiaSeguridad, which copies and deletes that file.
    ''' </summary>
    Private Sub frm_Principal_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        bd = New ConexionBD(con)
        CargarEmpleados()
        pathConexionBD = con.DataSource
    End Sub

    Private Sub cmd_Ayuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Ayuda.Click
        ' The help page name is the title text lower-cased with spaces removed, so a title of
        ' Restaurar Copia looks for ayudas\restaurarcopia.html. Nothing happens when the page is
        ' missing.
        Dim pagina As String = IO.Path.Combine(Application.StartupPath, "ayudas", LCase(Replace(Me.lblTitulo.Text, " ", "")) + ".html")
        If File.Exists(pagina) Then
            ' Mono's Process.Start opens no document on Linux, so there the page is handed to xdg-open.
            If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", """" + pagina + """") Else Process.Start(pagina)
        End If
    End Sub

    Friend WithEvents objPanel_Empleado As PanelTactil.ObjetoPanel
    ''' <summary>
    ''' The first click swaps the info frame for the password frame in the same place. Later clicks
    ''' compare the typed text with the password that the employee click stored.
    ''' </summary>
    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        If accion = "" Then
            Me.frPidePassword.Location = Me.frInfo.Location
            Me.frInfo.Visible = False
            Me.frPidePassword.Visible = True
            accion = "CONFIRMAR_USUARIO"
        ElseIf accion = "CONFIRMAR_USUARIO" Then
            ' Tag is Nothing until an employee button has been clicked, so Accept does nothing
            ' before a choice is made or when the password differs.
            If txtClave.Tag IsNot Nothing AndAlso txtClave.Tag = txtClave.Text Then
                ' The connection is closed first so the database file is released before the
                ' restore deletes it; the form closes after any attempt.
                con.Close()
                con.Dispose()
                If RestaurarCopiaSeguridad() Then MsgBox("La copia de seguridad ha sido restaurada con éxito. Necesita reiniciar el programa.", MsgBoxStyle.Information, "Restaurar copia de seguridad")
                Me.Close()
            End If

        End If
    End Sub

    ''' <summary>
    ''' True when a database came out of the zip; otherwise the current one is left or put back.
    ''' </summary>
    Private Function RestaurarCopiaSeguridad() As Boolean
        ' An empty name means the dialog was cancelled, and nothing on disk is touched.
        Dim archivoZip As String = obtenerZip()
        If archivoZip.Length = 0 Then
            Return False
        End If
        Dim path As String = Application.StartupPath
        Dim zip As Ionic.Zip.ZipFile
        Dim entrada As Ionic.Zip.ZipEntry
        Try
            ' A leftover aside copy from an earlier run is removed because File.Copy below does
            ' not overwrite an existing file.
            If File.Exists(path + "\" + tipo_programa + "_anterior.accdb") Then
                Kill(path + "\" + tipo_programa + "_anterior.accdb")
            End If
        Catch ex As Exception
            MsgBox("Error al eliminar el archivo anterior: " + ex.ToString())
        End Try

        Try
            File.Copy(pathConexionBD, path + "\" + tipo_programa + "_anterior.accdb")
        Catch ex As Exception
            MsgBox("Error al crear el archivo anterior: " + ex.ToString())
            ' Without the aside copy the current database is not deleted.
            Return False
        End Try

        con.Close()
        con.Dispose()

        Try
            ' A failed delete is only reported; extraction later overwrites the file silently
            ' anyway.
            File.Delete(pathConexionBD)
        Catch ex As Exception
            MsgBox("Error al eliminar la base de datos anterior: " + ex.ToString())
        End Try

        Try
            ' An unreadable zip is replaced by an empty one, so the loop extracts nothing and the
            ' fallback below puts the aside copy back.
            zip = Ionic.Zip.ZipFile.Read(archivoZip)
        Catch ex As Exception
            MsgBox("Error al restaurar copia: " + ex.ToString())
            zip = New Ionic.Zip.ZipFile()
        End Try
        For Each entrada In zip
            Try

                ' Entries whose resolved path would land outside the startup folder are skipped. A
                ' failing entry is reported, and the loop moves on to the next one.
                If EntradaDentroDeCarpeta(path, entrada.FileName) Then
                    entrada.Extract(path, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                End If
            Catch ex As Exception
                MsgBox("Error al restaurar copia: " + ex.ToString())
            End Try
        Next
        zip.Dispose()
        ' The aside copy is put back when no database came out of the zip.
        If Not File.Exists(path + "\" + tipo_programa + ".accdb") And File.Exists(path + "\" + tipo_programa + "_anterior.accdb") Then
            File.Copy(path + "\" + tipo_programa + "_anterior.accdb", pathConexionBD)
            File.Delete(path + "\" + tipo_programa + "_anterior.accdb")
            Return False
        End If
        ' True only means a file with the database name exists in the startup folder after
        ' extraction.
        Return True
    End Function

    ''' <summary>
    ''' The base gets exactly one trailing separator so that C:\App\ does not match C:\AppOld\x. An
    ''' entry such as ..\x resolves outside the folder and yields False. The comparison ignores
    ''' case.
    ''' </summary>
    Private Function EntradaDentroDeCarpeta(ByVal carpeta As String, ByVal nombreEntrada As String) As Boolean
        Dim baseCompleta As String = IO.Path.GetFullPath(carpeta).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) + IO.Path.DirectorySeparatorChar
        Dim destino As String = IO.Path.GetFullPath(IO.Path.Combine(carpeta, nombreEntrada))
        Return destino.StartsWith(baseCompleta, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Builds the path of an .mdb under solver\servidornet. SUPERMERCADO maps to the SuperMercado
    ''' folder, TALLACOLOR to TallaColoresNet, and any other product to its name plus Net.
    ''' </summary>
    Private Function ObtenerRutaBDAnterior() As String
        Dim rutaBD As String = ""
        Dim applicationName As String = Application.ProductName + "Net"

        Select Case Application.ProductName
            Case "SUPERMERCADO"
                applicationName = "SuperMercado"
            Case "TALLACOLOR"
                applicationName = "TallaColoresNet"
            Case Else
                applicationName = Application.ProductName + "Net"
        End Select
        rutaBD = Application.StartupPath + "\solver\servidornet\" + applicationName + "\" + Application.ProductName + ".mdb"
        Return rutaBD
    End Function

    ''' <summary>
    ''' Returns the chosen zip path, or an empty string when the dialog is not confirmed.
    ''' </summary>
    Public Function obtenerZip() As String
        Dim openFD As New OpenFileDialog
        openFD.Title = "Selecciona el archivo de restauracion"
        openFD.InitialDirectory = Application.StartupPath
        openFD.Filter = "Zip file (*.zip)|*.zip"
        openFD.FilterIndex = 2
        openFD.RestoreDirectory = True

        If (openFD.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            Try
                Dim fileName As String = openFD.FileName
                If fileName.Length > 0 Then
                    Return fileName
                End If
            Catch ex As Exception
                Windows.Forms.MessageBox.Show("No se ha podido establecer conexion. Original error: " & ex.Message)
            End Try
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Builds one ObjetoPanel per employee with baja false, in query order. All panels are handed
    ''' to panelEmpleados together after the reader is closed.
    ''' </summary>
    Private Sub CargarEmpleados()
        Dim rsEmpleados As OleDbDataReader
        Dim contador As Integer = 0
        Dim listaEmpleados As New List(Of Object)

        rsEmpleados = bd.ConsultaBD("Select codigo,nombre,apellidos,imagen,color,codigocliente,clave from empleados where baja = false")

        Do While rsEmpleados.Read
            Me.objPanel_Empleado = New ObjetoPanel()
            'asignar imagen
            If Not IsDBNull(rsEmpleados.Item("imagen")) Then
                If rsEmpleados.Item("imagen").ToString.Length > 0 Then
                    If File.Exists(Application.StartupPath + "\fotos\" & rsEmpleados.Item("imagen")) Then
                        objPanel_Empleado.ImagenPictureBox = Image.FromFile(IO.Path.Combine(Application.StartupPath, "fotos", rsEmpleados.Item("imagen")))
                    End If
                End If
            End If

            ' A stored colour is read as an integer ARGB value with alpha forced to 255. An empty
            ' one cycles through four default colours by row position, so row 5 gets index 1.
            If rsEmpleados.Item("Color").ToString.Length > 0 Then
                'asignar color
                objPanel_Empleado.ColorBoton = Color.FromArgb(255, Color.FromArgb(rsEmpleados.Item("Color")))
            Else
                Dim indice As Integer = contador Mod 4
                objPanel_Empleado.ColorBoton = cargarColorDefecto(indice)
            End If
            'asignar formato al label debajo de la imagen
            objPanel_Empleado.AlineacionTextoLabel = ContentAlignment.MiddleCenter
            objPanel_Empleado.ColorLetraLabel = Me.lblTitulo.ForeColor
            objPanel_Empleado.ModoTamañoImagenPictureBox = PictureBoxSizeMode.StretchImage
            objPanel_Empleado.FuenteTextoBoton = New Font("Verdana", 12, FontStyle.Bold)

            ' The label reads the first name, a space, and the surnames.
            objPanel_Empleado.TextoLabel = rsEmpleados.Item("nombre") & " " & rsEmpleados.Item("apellidos")
            objPanel_Empleado.Anchor = (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right) Or System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom

            'crear un objeto Empleado y agruparlo al objetopanel
            Dim nuevoEmpleado As New Empleado(rsEmpleados.Item("codigo").ToString(), rsEmpleados.Item("nombre").ToString(), rsEmpleados.Item("apellidos").ToString(), rsEmpleados.Item("imagen").ToString(), rsEmpleados.Item("color").ToString(), rsEmpleados.Item("codigocliente").ToString(), rsEmpleados.Item("clave").ToString())
            objPanel_Empleado.Valor = nuevoEmpleado
            AddHandler objPanel_Empleado.ClickBoton, AddressOf objPanel_Empleado_ClickBoton
            listaEmpleados.Add(objPanel_Empleado)


            contador += 1
        Loop
        rsEmpleados.Close()

        Me.panelEmpleados.MostrarLista(listaEmpleados)

    End Sub

    ''' <summary>
    ''' Shows the chosen employee's name and keeps their code in lblNomUsuario.Tag. Their password
    ''' goes into txtClave.Tag for cmdAceptar to compare.
    ''' </summary>
    Private Sub objPanel_Empleado_ClickBoton(ByVal sender As System.Object, ByVal contenedor As ObjetoPanel) Handles objPanel_Empleado.ClickBoton
        Dim empleadoSel As frm_Principal.Empleado = contenedor.Valor
        lblNomUsuario.Text = empleadoSel.nombre & " " & empleadoSel.apellidos
        lblNomUsuario.Tag = empleadoSel.codigo

        txtClave.Tag = IIf(IsDBNull(empleadoSel.contraseña), "", empleadoSel.contraseña)

    End Sub
    ''' <summary>
    ''' Indices 0 to 3 map to zoom colours 4 down to 1; the caller always passes a value from Mod 4
    ''' of a non-negative counter.
    ''' </summary>
    Private Function cargarColorDefecto(ByVal indice) As Color
        Select Case indice
            Case 0
                Return col.ObtenercolorZoom4
            Case 1
                Return col.ObtenercolorZoom3
            Case 2
                Return col.ObtenercolorZoom2
            Case 3
                Return col.ObtenercolorZoom1
        End Select
    End Function

    ''' <summary>
    ''' Closes the form without any restore.
    ''' </summary>
    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Me.Close()
    End Sub
End Class
