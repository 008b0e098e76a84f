Imports Mono.Data.Sqlite
Imports BaseRestaurarCopiaSeguridad

''' <summary>Writes the databases beside the program (the runner's folder) and opens frm_Principal on them.</summary>
Module Base

    ''' <summary>
    ''' Insertar also finds this database's schema by swapping its extension for .sql.
    ''' </summary>
    Public Const Principal As String = "BaseRestaurarCopiaSeguridad.accdb"

    Public Function Ruta(ByVal nombre As String) As String
        Return Path.Combine(Application.StartupPath, nombre)
    End Function

    ''' <summary>Fresh databases from the schema, the terminal DISCO/CPU, and these rows: table name then values.</summary>
    Public Sub Preparar(ByVal ParamArray filas()() As Object)
        ' Deleting first makes Insertar build fresh files from the schema. The previous-copy file
        ' is removed too, so tests can check whether a restore created it.
        For Each archivo In {"Informes.accdb", Principal, "BaseRestaurarCopiaSeguridad_anterior.accdb"}
            File.Delete(Ruta(archivo))
        Next
        ' The Informes database gets one row with the CPU and DISCO terminal ids, the same ids the
        ' tests' dimensiones and colores rows use.
        Insertar("Informes.accdb", {"listadostemporal", "CPU", "DISCO"})
        Insertar(Principal, filas)
    End Sub

    Private Sub Insertar(ByVal archivo As String, ByVal ParamArray filas()() As Object)
        Using c As New SqliteConnection("Data Source=" & Ruta(archivo))
            c.Open()
            Call New SqliteCommand(File.ReadAllText(Ruta(Path.ChangeExtension(archivo, ".sql"))), c).ExecuteNonQuery()
            For Each fila In filas
                ' The first item is the table name, pasted into the SQL; the rest are bound as
                ' parameters. For example, {"dimensiones","DISCO","CPU",1600,1200} gives "insert
                ' into dimensiones values (?,?,?,?)".
                Dim cmd As New SqliteCommand("insert into " & fila(0) & " values (" & String.Join(",", Enumerable.Repeat("?", fila.Length - 1)) & ")", c)
                For Each valor In fila.Skip(1)
                    cmd.Parameters.Add(New SqliteParameter With {.Value = valor})
                Next
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub

    Public Function Abrir() As frm_Principal
        Dim f As New frm_Principal()
        f.Show()
        ' This lets the shown form handle its pending messages, such as Load, before the test
        ' reads its controls.
        Application.DoEvents()
        Return f
    End Function

    Public Function Buscar(Of T As Control)(ByVal padre As Control, ByVal nombre As String) As T
        ' The search covers all descendants and returns the first match. A name that is not found
        ' throws at index 0.
        Return padre.Controls.Find(nombre, True)(0)
    End Function

    Public Function Todos(Of T As Control)(ByVal padre As Control) As List(Of T)
        Dim lista As New List(Of T)
        For Each c As Control In padre.Controls
            ' The walk is depth-first with each parent before its children, so the list follows
            ' the order of the Controls collections.
            If TypeOf c Is T Then lista.Add(c)
            lista.AddRange(Todos(Of T)(c))
        Next
        Return lista
    End Function

    ''' <summary>Answers the next dialog that opens over the form, as a user would; the timer stays enabled until one opens.</summary>
    Public Function Responder(ByVal accion As Action(Of Form)) As Timer
        ' The timer ticks on the UI thread, so it fires only while messages are pumped, for
        ' example inside a modal dialog's loop.
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   ' Any visible form other than frm_Principal is taken as the
                                   ' dialog.
                                   If f.Visible AndAlso Not TypeOf f Is frm_Principal Then
                                       t.Stop()
                                       accion(f)
                                       Exit Sub
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    Public Sub Pulsar(ByVal dialogo As Form, ByVal texto As String)
        ' Ampersands are dropped so that "&Open" matches "Open". If no button has that text, First
        ' throws.
        Todos(Of Button)(dialogo).First(Function(b) b.Text.Replace("&", "") = texto).PerformClick()
    End Sub

End Module
