' Same pattern as the iSeries class, but over ODBC: each call builds a fresh OdbcConnection from
' the constructor's string, opens it, runs one command and closes it in Finally. The shared
' connection field must be set before inicializarCommand runs, because that method attaches the
' command to the field's current value.
Imports System.Data
Imports System.Data.Odbc

Public Class ODBCConexion

    Private conString As String = Nothing

    Private connection As OdbcConnection

    Public Sub New(ByVal pCon As String)
        conString = pCon
    End Sub

    Public Function f_int_executeNonQuery(ByVal p_str_comando As String) As Integer
        Dim retorno As Integer = -1
        Try
            connection = New OdbcConnection
            connection.ConnectionString = conString
            connection.Open()
            Dim command As OdbcCommand = inicializarCommand(p_str_comando)

            ' The result is the driver's affected-row count; a failure leaves through the rethrow
            ' below, so -1 is never returned for an error.
            retorno = command.ExecuteNonQuery()
        Catch ex As Exception
            Throw New Exception(Me.GetType().ToString() & " " & ex.TargetSite.Name & " " & ex.Message)
        Finally
            If connection IsNot Nothing Then
                connection.Close()
            End If
        End Try
        Return retorno
    End Function

    Private Function inicializarCommand(ByVal pCadena As String) As OdbcCommand
        Dim com As OdbcCommand = Nothing
        com = New OdbcCommand(pCadena)
        com.Connection = connection
        Return com
    End Function

    Public Function f_dtt_select(ByVal Pselect As String) As DataTable
        Dim dta As DataTable = New DataTable
        Try
            connection = New OdbcConnection
            connection.ConnectionString = conString
            connection.Open()
            Dim command As OdbcCommand = inicializarCommand(Pselect)

            ' All rows are copied into the DataTable before the connection is closed.
            dta.Load(command.ExecuteReader)


        Catch ex As Exception
            Throw New Exception(Me.GetType().ToString() & " " & ex.TargetSite.Name & " " & ex.Message)
        Finally
            If connection IsNot Nothing Then
                connection.Close()
            End If
        End Try
        Return dta

    End Function
End Class
