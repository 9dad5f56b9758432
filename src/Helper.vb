Imports System.Data.Common
Imports Npgsql

Namespace Global.Fennoren.Web.Help
    Public Class Helper
        ''' <summary>
        ''' A new, closed connection to the database that the environment variable FENNOREN_DB names
        ''' as a connection string.
        ''' </summary>
        Public Shared Function GetConnection() As DbConnection
            Return New NpgsqlConnection(Environment.GetEnvironmentVariable("FENNOREN_DB"))
        End Function

        ''' <summary>
        ''' The store's value for an option key, or Nothing when the store has none.
        ''' </summary>
        Public Shared Function GetOptionValue4ParamKey(ByVal ParamKey As String, ByVal StoreCode As Integer, ByVal Con As DbConnection, ByVal Trans As DbTransaction) As Object
            Dim Cmd As New NpgsqlCommand("SELECT ParamValue FROM StoreOption WHERE StoreCode = @StoreCode AND ParamKey = @ParamKey", Con, Trans)
            Cmd.Parameters.AddWithValue("StoreCode", StoreCode)
            Cmd.Parameters.AddWithValue("ParamKey", ParamKey)
            Return Cmd.ExecuteScalar
        End Function

        ''' <summary>
        ''' The Format string for a number of decimals: 2 gives "0.00", 0 gives "0".
        ''' </summary>
        Public Shared Function GetPrecision4FormatFnc(ByVal Precision As Integer) As String
            Return If(Precision > 0, "0." & New String("0"c, Precision), "0")
        End Function

        ''' <summary>
        ''' Calls a stored procedure on a connection of its own with the values as its arguments
        ''' and returns the text it gives.
        ''' </summary>
        Public Shared Function GetResult4StoredProcedure(ByVal ProcedureName As String, ByVal ParamArray Values() As Object) As String
            Using Con As NpgsqlConnection = GetConnection()
                Con.Open()
                Dim Cmd As New NpgsqlCommand("", Con)
                For Each Value As Object In Values
                    Cmd.Parameters.AddWithValue(Value)
                Next
                Cmd.CommandText = "SELECT " & ProcedureName & "(" & String.Join(",", Cmd.Parameters.Select(Function(P, i) "$" & (i + 1))) & ")"
                Return Cmd.ExecuteScalar
            End Using
        End Function
    End Class
End Namespace
