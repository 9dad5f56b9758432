Imports System.Data.Common
Imports System.IO
Imports Npgsql

Namespace Global.Fennoren.Web.Util4POPrint
    Public Class POPrintHelper
        ' The order that the param table names; Status picks a pending or a confirmed order.
        Private Const OrderKeys As String = " WHERE h.StoreCode = @SCode AND h.POSeries = @POSeries AND h.PONumber = @PONumber" &
            " AND h.PODate = CAST(@PODate AS date) AND h.IsPending = @Status"

        ''' <summary>The order's header row as DataSet XML with its schema inline.</summary>
        Public Shared Function GetPOCopyHeader4Print(ByVal Con As DbConnection, ByVal ParamTable As Hashtable, ByVal PrecisionCost As String) As String
            Return GetXml(Con, "SELECT h.SupplierCode, h.FYear, h.TransactionValidity, h.Remarks, h.TotalQty, h.TotalAmount, h.TotalVat, h.SubTotal" &
                " FROM POHeader h" & OrderKeys, ParamTable, PrecisionCost, "TotalAmount", "TotalVat", "SubTotal")
        End Function

        ''' <summary>The order's detail rows, by serial number, as DataSet XML with its schema inline.</summary>
        Public Shared Function GetPOCopyDetail4Print(ByVal Con As DbConnection, ByVal ParamTable As Hashtable, ByVal PrecisionCost As String) As String
            Return GetXml(Con, "SELECT d.SNo, d.ProductName, d.MRP, d.StockOrdered, d.PurchasePrice, d.Amount" &
                " FROM POHeader h JOIN PODetail d USING (StoreCode, POSeries, PONumber, IsPending)" & OrderKeys & " ORDER BY d.SNo",
                ParamTable, PrecisionCost, "PurchasePrice", "Amount")
        End Function

        ' Runs the query for the order and writes its rows, the cost columns formatted with the
        ' cost precision, so that even an empty table reads back as a table.
        Private Shared Function GetXml(ByVal Con As DbConnection, ByVal Sql As String, ByVal ParamTable As Hashtable, ByVal PrecisionCost As String, ByVal ParamArray CostColumns() As String) As String
            Dim Cmd As New NpgsqlCommand(Sql, Con)
            For Each Key As String In New String() {"SCode", "POSeries", "PONumber", "PODate", "Status"}
                Cmd.Parameters.AddWithValue(Key, ParamTable(Key))
            Next
            Dim Dt As New DataTable("PO")
            Using Reader As DbDataReader = Cmd.ExecuteReader
                Dt.Load(Reader)
            End Using
            For Each Name As String In CostColumns
                Dim Cost As DataColumn = Dt.Columns(Name)
                Dim Text As DataColumn = Dt.Columns.Add(Name & "Text", GetType(String))
                For Each Row As DataRow In Dt.Rows
                    Row(Text) = Format(Row(Cost), PrecisionCost)
                Next
                Dt.Columns.Remove(Cost)
                Text.ColumnName = Name
            Next
            Dim Ds As New DataSet
            Ds.Tables.Add(Dt)
            Dim Writer As New StringWriter
            Ds.WriteXml(Writer, XmlWriteMode.WriteSchema)
            Return Writer.ToString
        End Function
    End Class
End Namespace
