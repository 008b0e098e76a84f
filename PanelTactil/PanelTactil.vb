''' <summary>Shows ObjetoPanel tiles a page at a time in a grid of rows by columns, with arrows to turn the pages.</summary>
Public Class PanelTactil
    Inherits UserControl

    ''' <summary>
    ''' Rows times columns is the number of tiles per page. Mostrar and Paginas read both on every
    ''' call, so a change shows at the next redraw. With the defaults of 1 and 1, each page holds
    ''' one tile.
    ''' </summary>
    Public Property NumFilasPanelInterno As Integer = 1
    Public Property NumColumnasPanelInterno As Integer = 1
    ''' <summary>
    ''' This gates Pasar only: when it is false the arrows do nothing, but MostrarLista still shows
    ''' the first page.
    ''' </summary>
    Public Property MovimientoActivado As Boolean = True
    Public Property ColorVisible As Boolean = True
    Public Property ColorActivado As Boolean = True

    Private tabla As New TableLayoutPanel With {.Dock = DockStyle.Fill}
    Private flechaIzq As New Button With {.Dock = DockStyle.Left, .Width = 50, .Text = "<"}
    Private flechaDer As New Button With {.Dock = DockStyle.Right, .Width = 50, .Text = ">"}
    Private lblMovimiento As New Label With {.Dock = DockStyle.Bottom, .TextAlign = ContentAlignment.MiddleCenter}
    ''' <summary>
    ''' MostrarLista takes the caller's list itself, not a copy. Every item must be an ObjetoPanel,
    ''' because MostrarLista, Mostrar and Marcar each cast it to one.
    ''' </summary>
    Private lista As New List(Of Object)
    Private pagina As Integer

    Public Sub New()
        Controls.Add(tabla)
        Controls.AddRange({flechaIzq, flechaDer, lblMovimiento})
        AddHandler flechaIzq.Click, Sub() Pasar(-1)
        AddHandler flechaDer.Click, Sub() Pasar(1)
    End Sub

    Public Property FlechaIzqVisible As Boolean
        Get
            Return flechaIzq.Visible
        End Get
        Set(ByVal value As Boolean)
            flechaIzq.Visible = value
        End Set
    End Property

    Public Property FlechaDerVisible As Boolean
        Get
            Return flechaDer.Visible
        End Get
        Set(ByVal value As Boolean)
            flechaDer.Visible = value
        End Set
    End Property

    Public Property MovimientoVisible As Boolean
        Get
            Return lblMovimiento.Visible
        End Get
        Set(ByVal value As Boolean)
            lblMovimiento.Visible = value
        End Set
    End Property

    ''' <summary>Replaces the tiles shown with these, from the first page.</summary>
    Public Sub MostrarLista(ByVal lista As List(Of Object))
        Me.lista = lista
        pagina = 0
        For Each objeto As ObjetoPanel In lista
            ' A tile passed in again gets a second handler, so Marcar runs twice for it with the
            ' same result.
            AddHandler objeto.ClickBoton, AddressOf Marcar
        Next
        Mostrar()
    End Sub

    Private Function Paginas() As Integer
        ' Pages are rounded up. For example, 5 tiles on a 2x2 grid gives 5/4 = 1.25, so 2 pages.
        ' An empty list gives 0, raised to 1 so the label reads 1/1.
        Return Math.Max(1, Math.Ceiling(lista.Count / (NumFilasPanelInterno * NumColumnasPanelInterno)))
    End Function

    Private Sub Pasar(ByVal paso As Integer)
        ' Both bounds are checked against the target page, so the arrows stop at the first and
        ' last page and never wrap. From page 0, a step of -1 is ignored.
        If MovimientoActivado AndAlso pagina + paso >= 0 AndAlso pagina + paso < Paginas() Then
            pagina += paso
            Mostrar()
        End If
    End Sub

    Private Sub Mostrar()
        Dim porPagina As Integer = NumFilasPanelInterno * NumColumnasPanelInterno
        tabla.SuspendLayout()
        ' Clearing takes the tiles out of the table without disposing them, so the same tile
        ' objects are added back when their page returns.
        tabla.Controls.Clear()
        tabla.RowStyles.Clear()
        tabla.ColumnStyles.Clear()
        tabla.RowCount = NumFilasPanelInterno
        tabla.ColumnCount = NumColumnasPanelInterno
        For i As Integer = 1 To NumFilasPanelInterno
            tabla.RowStyles.Add(New RowStyle(SizeType.Percent, 100 / NumFilasPanelInterno))
        Next
        For i As Integer = 1 To NumColumnasPanelInterno
            tabla.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100 / NumColumnasPanelInterno))
        Next
        ' For page 1 of a 2x2 grid with 5 tiles, i runs from 4 to Min(5, 8) - 1 = 4, so only the
        ' fifth tile is shown.
        For i As Integer = pagina * porPagina To Math.Min(lista.Count, (pagina + 1) * porPagina) - 1
            Dim objeto As ObjetoPanel = lista(i)
            ' Only the button is repainted here; ColorBoton keeps the tile's own colour, so
            ' turning ColorVisible back on and redrawing brings it back.
            objeto.boton.BackColor = If(ColorVisible, objeto.ColorBoton, SystemColors.Control)
            tabla.Controls.Add(objeto)
        Next
        tabla.ResumeLayout()
        ' The label shows the page one-based over the page count, for example "2/2".
        lblMovimiento.Text = (pagina + 1) & "/" & Paginas()
    End Sub

    ''' <summary>With ColorActivado, the tile last pressed is marked.</summary>
    Private Sub Marcar(ByVal sender As Object, ByVal pulsado As ObjetoPanel)
        If Not ColorActivado Then Exit Sub
        For Each objeto As ObjetoPanel In lista
            ' This colours the tile control behind its button and label. The pressed tile gets
            ' Highlight and every other tile gets Color.Empty, so one tile stays marked, and tiles
            ' on other pages are reset too.
            objeto.BackColor = If(objeto Is pulsado, SystemColors.Highlight, Color.Empty)
        Next
    End Sub

End Class
