' Stand-in for the Access database engine (System.Data.OleDb with the ACE OLEDB provider), which
' Mono does not have: the members the project calls, doing the work on SQLite files.
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend Conexion As SqliteConnection
        Private _ruta As String

        ''' <summary>Takes the file from Data Source, reading Windows "\" as this platform's separator.</summary>
        Public Sub New(ByVal cadenaConexion As String)
            For Each parte As String In cadenaConexion.Split(";"c)
                If parte.Trim().StartsWith("Data Source=", StringComparison.OrdinalIgnoreCase) Then
                    _ruta = parte.Substring(parte.IndexOf("="c) + 1).Trim().Replace("\"c, IO.Path.DirectorySeparatorChar)
                End If
            Next
        End Sub

        Public ReadOnly Property DataSource() As String
            Get
                Return _ruta
            End Get
        End Property

        ''' <summary>A missing file is created from the schema shipped beside it (its name with .sql).</summary>
        Public Sub Open()
            Dim esquema As String = IO.Path.ChangeExtension(_ruta, ".sql")
            Dim nueva As Boolean = Not IO.File.Exists(_ruta) AndAlso IO.File.Exists(esquema)
            Conexion = New SqliteConnection("Data Source=" + _ruta)
            Conexion.Open()
            If nueva Then
                Using cmd As New SqliteCommand(IO.File.ReadAllText(esquema), Conexion)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End Sub

        Public Sub Close()
            If Conexion IsNot Nothing Then Conexion.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Private _cmd As SqliteCommand

        Public Sub New(ByVal sql As String, ByVal conexion As OleDbConnection)
            _cmd = New SqliteCommand(sql, conexion.Conexion)
        End Sub

        Public ReadOnly Property Parameters() As OleDbParameterCollection
            Get
                Return New OleDbParameterCollection(_cmd)
            End Get
        End Property

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(_cmd.ExecuteReader())
        End Function
    End Class

    Public Class OleDbParameterCollection
        Private _cmd As SqliteCommand

        Friend Sub New(ByVal cmd As SqliteCommand)
            _cmd = cmd
        End Sub

        ''' <summary>OLE DB parameters are positional "?" marks, as SQLite's are.</summary>
        Public Sub AddWithValue(ByVal nombre As String, ByVal valor As Object)
            _cmd.Parameters.Add(New SqliteParameter With {.Value = valor})
        End Sub
    End Class

    Public Class OleDbDataReader
        Private _rs As SqliteDataReader

        Friend Sub New(ByVal rs As SqliteDataReader)
            _rs = rs
        End Sub

        Public Function Read() As Boolean
            Return _rs.Read()
        End Function

        Public Sub Close()
            _rs.Close()
        End Sub

        ''' <summary>The column is found whatever its case; a null comes back as DBNull.</summary>
        Default Public ReadOnly Property Item(ByVal nombre As String) As Object
            Get
                For i As Integer = 0 To _rs.FieldCount - 1
                    If String.Compare(_rs.GetName(i), nombre, True) = 0 Then Return _rs.GetValue(i)
                Next
                Throw New IndexOutOfRangeException(nombre)
            End Get
        End Property
    End Class

End Namespace
