Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core

    ' The queries of the BLL classes; values go in as @p0, @p1, ... in the order given.
    Friend Module DataAccess

        ''' <summary>
        ''' Each call opens a new connection from the CAS connection string; the caller owns it and
        ''' must dispose it, as GetTable, GetValue and InvestigationPackageBLL.Save do with Using.
        ''' </summary>
        Function Connect() As NpgsqlConnection
            Dim cn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            cn.Open()
            Return cn
        End Function

        Function Command(ByVal cn As NpgsqlConnection, ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Function GetTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using cn As NpgsqlConnection = Connect(), adapter As New NpgsqlDataAdapter(Command(cn, sql, values))
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        Function GetValue(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Using cn As NpgsqlConnection = Connect()
                Dim value As Object = Command(cn, sql, values).ExecuteScalar()
                ' No row and a NULL column both come back as Nothing, so callers need to test only
                ' for Nothing.
                Return If(IsDBNull(value), Nothing, value)
            End Using
        End Function

    End Module

End Namespace
