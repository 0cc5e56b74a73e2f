' Stand-in for the web application's library Fennoren.Web.Help, working against PostgreSQL in place of
' the shop's SQL Server database.
Imports System.Configuration
Imports System.Data.Common
Imports System.IO
Imports Npgsql

Namespace Fennoren.Web.Help
    Public Class Helper
        ''' <summary>Name of the folder above the running application; works outside a web request.</summary>
        Public Shared Function GetParentFolderName() As String
            Return Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)).Name
        End Function

        ''' <summary>A new, unopened connection from the connection string "Shop" of web.config or App.config.</summary>
        Public Shared Function GetConnection() As DbConnection
            Return New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Shop").ConnectionString)
        End Function

        ''' <summary>Calls the database function with one value on a connection of its own and returns its
        ''' text; a database error comes back as its message.</summary>
        Public Shared Function GetResult4StoredProcedure(procedureName As String, value As Object) As String
            Try
                Using con As DbConnection = GetConnection()
                    con.Open()
                    Dim cmd As DbCommand = con.CreateCommand()
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandText = procedureName
                    AddParameter(cmd, "", value)
                    Return Convert.ToString(cmd.ExecuteScalar())
                End Using
            Catch ex As DbException
                Return ex.Message
            End Try
        End Function

        ''' <summary>The store's stored value of the option as text, "" where it has none.</summary>
        Public Shared Function GetOptionValue(moduleId As Integer, optionId As Integer, storeCode As Integer, con As DbConnection, transaction As DbTransaction) As String
            Dim cmd As DbCommand = con.CreateCommand()
            cmd.Transaction = transaction
            cmd.CommandText = "SELECT option_value FROM store_options WHERE store_code = @store AND module_id = @module AND option_id = @option"
            AddParameter(cmd, "store", storeCode)
            AddParameter(cmd, "module", moduleId)
            AddParameter(cmd, "option", optionId)
            Return Convert.ToString(cmd.ExecuteScalar())
        End Function

        ''' <summary>"yyyy-MM-dd" to "dd/MM/yyyy".</summary>
        Public Shared Function DateFormatYMD2DMY(ymd As String) As String
            Dim parts As String() = ymd.Split("-"c)
            Return parts(2) & "/" & parts(1) & "/" & parts(0)
        End Function

        Friend Shared Sub AddParameter(cmd As DbCommand, name As String, value As Object)
            Dim param As DbParameter = cmd.CreateParameter()
            param.ParameterName = name
            param.Value = value
            cmd.Parameters.Add(param)
        End Sub
    End Class
End Namespace
