''' <summary>A tile: a button with a picture on it and a label under it, holding any object in Valor.</summary>
Public Class ObjetoPanel
    Inherits UserControl

    ''' <summary>
    ''' Pulsar raises this with the tile itself as both arguments, so a handler gets the tile
    ''' whichever inner control was clicked.
    ''' </summary>
    Public Event ClickBoton(ByVal sender As Object, ByVal contenedor As ObjetoPanel)

    Public Property Valor As Object
    ''' <summary>
    ''' boton is Friend so that PanelTactil.Mostrar can paint its BackColor directly without
    ''' changing ColorBoton. The picture fills it, and the label docks below it.
    ''' </summary>
    Friend boton As New Button With {.Dock = DockStyle.Fill, .FlatStyle = FlatStyle.Flat}
    Private imagen As New PictureBox With {.Dock = DockStyle.Fill}
    Private etiqueta As New Label With {.Dock = DockStyle.Bottom, .Height = 24}
    ''' <summary>
    ''' Keeps the tile's chosen colour apart from boton.BackColor. Mostrar may paint the button
    ''' SystemColors.Control while ColorVisible is off, and ColorBoton still returns the chosen
    ''' colour.
    ''' </summary>
    Private _colorBoton As Color

    Public Sub New()
        boton.Controls.Add(imagen)
        Controls.Add(boton)
        Controls.Add(etiqueta)
        AddHandler boton.Click, AddressOf Pulsar
        ' The picture covers the whole button and takes its clicks, so it is routed to Pulsar too.
        ' Without this, a click on the image would raise nothing.
        AddHandler imagen.Click, AddressOf Pulsar
    End Sub

    Private Sub Pulsar(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ClickBoton(Me, Me)
    End Sub

    Public Property ColorBoton As Color
        Get
            Return _colorBoton
        End Get
        Set(ByVal value As Color)
            _colorBoton = value
            boton.BackColor = value
        End Set
    End Property

    Public Property FuenteTextoBoton As Font
        Get
            Return boton.Font
        End Get
        Set(ByVal value As Font)
            boton.Font = value
        End Set
    End Property

    Public Property ImagenPictureBox As Image
        Get
            Return imagen.Image
        End Get
        Set(ByVal value As Image)
            imagen.Image = value
        End Set
    End Property

    Public Property ModoTamañoImagenPictureBox As PictureBoxSizeMode
        Get
            Return imagen.SizeMode
        End Get
        Set(ByVal value As PictureBoxSizeMode)
            imagen.SizeMode = value
        End Set
    End Property

    Public Property TextoLabel As String
        Get
            Return etiqueta.Text
        End Get
        Set(ByVal value As String)
            etiqueta.Text = value
        End Set
    End Property

    Public Property ColorLetraLabel As Color
        Get
            Return etiqueta.ForeColor
        End Get
        Set(ByVal value As Color)
            etiqueta.ForeColor = value
        End Set
    End Property

    Public Property AlineacionTextoLabel As ContentAlignment
        Get
            Return etiqueta.TextAlign
        End Get
        Set(ByVal value As ContentAlignment)
            etiqueta.TextAlign = value
        End Set
    End Property

End Class
