' Stand-in for the web application's library Fennoren.Shopaid.Data4Sql.
Imports System.Data.Common

Namespace Fennoren.Shopaid.Data4Sql
    Public Class Setup
        ''' <summary>The client's name from the database.</summary>
        Public Shared Function GetClientName(con As DbConnection) As String
            Dim cmd As DbCommand = con.CreateCommand()
            cmd.CommandText = "SELECT client_name FROM client"
            Return Convert.ToString(cmd.ExecuteScalar())
        End Function
    End Class
End Namespace
