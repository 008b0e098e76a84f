Public Class ConexionBD

    Private con As OleDbConnection

    Public Sub New(ByVal conexion As OleDbConnection)
        con = conexion
    End Sub

    ''' <summary>Runs the query on the connection; the values fill its "?" marks in order.</summary>
    Public Function ConsultaBD(ByVal sql As String, ByVal ParamArray valores() As Object) As OleDbDataReader
        Dim cmd As New OleDbCommand(sql, con)
        For Each valor As Object In valores
            cmd.Parameters.AddWithValue("?", valor)
        Next
        Return cmd.ExecuteReader()
    End Function

End Class
