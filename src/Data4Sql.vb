Imports System.Data.Common

Namespace Global.Fennoren.Shopaid.Data4Sql
    ''' <summary>
    ''' One record of a table, picked by a where clause. When no record fits, Row stays Nothing.
    ''' </summary>
    Public MustInherit Class Record
        ''' <summary>
        ''' Holds the first record the query returned, or Nothing when it returned none; subclasses
        ''' must check it before reading a column, as Precision does.
        ''' </summary>
        Protected Row As DataRow

        ''' <summary>
        ''' Puts the table name and the where clause text into the query exactly as given and loads
        ''' every matching record into a DataTable. The connection has to be open already, because
        ''' the command runs straight on it.
        ''' </summary>
        Protected Sub New(ByVal Table As String, ByVal Where As String, ByVal Con As DbConnection)
            Dim Cmd As DbCommand = Con.CreateCommand
            Cmd.CommandText = "SELECT * FROM " & Table & " WHERE " & Where
            Dim Dt As New DataTable
            Dt.Load(Cmd.ExecuteReader)
            ' If more than one record matches, only the first is kept and the rest are dropped
            ' without notice.
            If Dt.Rows.Count > 0 Then Row = Dt.Rows(0)
        End Sub
    End Class

    Public Class Setup
        Inherits Record

        Public Sub New(ByVal Where As String, ByVal Con As DbConnection)
            MyBase.New("Setup", Where, Con)
        End Sub

        ''' <summary>
        ''' Reads ClientName from the Setup row with the lowest SetupID, without a where clause;
        ''' ExecuteScalar yields Nothing when Setup has no rows.
        ''' </summary>
        Public Shared Function GetClientName(ByVal Con As DbConnection) As String
            Dim Cmd As DbCommand = Con.CreateCommand
            Cmd.CommandText = "SELECT ClientName FROM Setup ORDER BY SetupID LIMIT 1"
            Return Cmd.ExecuteScalar
        End Function
    End Class

    Public Class Store
        Inherits Record

        Public Sub New(ByVal Where As String, ByVal Con As DbConnection)
            MyBase.New("Store", Where, Con)
        End Sub

        ''' <summary>The store's number of decimals, 0 for an unknown store.</summary>
        Public ReadOnly Property Precision() As Integer
            Get
                ' An unknown store gives 0, which Helper.GetPrecision4FormatFnc turns into the
                ' format "0", meaning no decimals.
                Return If(Row Is Nothing, 0, Row("Precision"))
            End Get
        End Property
    End Class

    Public Class Supplier
        Inherits Record

        Public Sub New(ByVal Where As String, ByVal Con As DbConnection)
            MyBase.New("Supplier", Where, Con)
        End Sub
    End Class
End Namespace
