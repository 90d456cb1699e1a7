' Stand-in for the maker's own SQL helper library RG.Functions, which no registry serves.
' Only what Tools.vb calls: clsSQL.TipoDato and AgregarParametro, which adds a typed
' SqlParameter to the SqlCommand that the class holds.
Imports System.Data
Imports System.Data.SqlClient

Namespace RG.Functions
    Public Class clsSQL
        Public Enum TipoDato
            Dec
            Str
            Fecha
            Int
            [Boolean]
            Binary
        End Enum

        Public Comando As New SqlCommand

        Public Sub AgregarParametro(ByVal nombre As String, ByVal tipo As TipoDato, ByVal valor As Object)
            Dim tipos() As SqlDbType = {SqlDbType.Decimal, SqlDbType.NVarChar, SqlDbType.DateTime, SqlDbType.Int, SqlDbType.Bit, SqlDbType.VarBinary}
            Dim parametro As New SqlParameter("@" & nombre, tipos(tipo))
            parametro.Value = If(valor, DBNull.Value)
            Comando.Parameters.Add(parametro)
        End Sub
    End Class
End Namespace
