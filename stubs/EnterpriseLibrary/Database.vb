' Stand-in for Microsoft.Practices.EnterpriseLibrary.Data (not served): Database and GenericDatabase
' with GetSqlStringCommand, AddInParameter and ExecuteDataSet.
' cylanix hands in the factory of "System.Data.SqlClient" for the SAP replica, a SQL Server that
' can't be had here, and Mono answers that name with its own SqlClient whatever the config says.
' So when the appSetting "proveedorReplica" names a provider (e.g. "Npgsql", registered under
' system.data/DbProviderFactories), that provider is used instead of the one handed in.

Namespace Microsoft.Practices.EnterpriseLibrary.Data

    Public MustInherit Class Database
        Private ReadOnly cadena As String
        Private ReadOnly fabrica As DbProviderFactory

        Protected Sub New(connectionString As String, dbProviderFactory As DbProviderFactory)
            Dim proveedor As String = ConfigurationManager.AppSettings("proveedorReplica")
            cadena = connectionString
            fabrica = If(String.IsNullOrEmpty(proveedor), dbProviderFactory, DbProviderFactories.GetFactory(proveedor))
        End Sub

        Public Function GetSqlStringCommand(query As String) As DbCommand
            Dim cmd As DbCommand = fabrica.CreateCommand()
            cmd.CommandText = query
            Return cmd
        End Function

        Public Sub AddInParameter(command As DbCommand, name As String, dbType As DbType, value As Object)
            Dim p As DbParameter = command.CreateParameter()
            p.ParameterName = name
            p.DbType = dbType
            p.Value = If(value, DBNull.Value)
            command.Parameters.Add(p)
        End Sub

        Public Function ExecuteDataSet(command As DbCommand) As DataSet
            Dim ds As New DataSet()
            Using con As DbConnection = fabrica.CreateConnection()
                con.ConnectionString = cadena
                command.Connection = con
                Dim da As DbDataAdapter = fabrica.CreateDataAdapter()
                da.SelectCommand = command
                da.Fill(ds)
            End Using
            Return ds
        End Function
    End Class

    Public Class GenericDatabase
        Inherits Database

        Public Sub New(connectionString As String, dbProviderFactory As DbProviderFactory)
            MyBase.New(connectionString, dbProviderFactory)
        End Sub
    End Class

End Namespace
