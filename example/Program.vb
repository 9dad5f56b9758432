Imports DevExpress.XtraReports.UI
Imports Fennoren.PO.Transaction
Imports Fennoren.Shopaid.Interfaces

''' <summary>
''' The host's part: prints one purchase order and exports the report as text.
''' Arguments: store code, series, number, date (yyyy-MM-dd), type, pending (true/false), output file.
''' </summary>
Module Program
    Function Main(ByVal Args() As String) As Integer
        Try
            Dim Print As IPOPrint = New ZenroVik
            Print.StoreCode = Args(0)
            Print.TransactionSeries = Args(1)
            Print.TransactionNumber = Args(2)
            Print.TransactionDate = Date.Parse(Args(3))
            Print.Type = Args(4)
            Print.IsPending = Boolean.Parse(Args(5))
            Print.FilePath = Args(6)
            CType(Print.CreatePrint, XtraReport).ExportToText(Print.FilePath)
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function
End Module
