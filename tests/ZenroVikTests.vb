Imports System.Data
Imports Fennoren.PO.Transaction
Imports Fennoren.Shopaid.Interfaces
Imports Xunit

' Runs against the sample database that db/pg.sh starts and names in FENNOREN_DB.
Public Class ZenroVikTests
    ''' <summary>
    ''' Builds a ZenroVik through IPOPrint with series "A" fixed and returns the filled report
    ''' without exporting it, so FilePath stays unset. CreatePrint returns Object, so the Return
    ''' converts it to RPOElteroWatch.
    ''' </summary>
    Private Shared Function Print(ByVal StoreCode As Integer, ByVal Number As Integer, ByVal PODate As String, ByVal Type As String, ByVal IsPending As Boolean) As RPOElteroWatch
        Dim Plugin As IPOPrint = New ZenroVik With {.StoreCode = StoreCode, .TransactionSeries = "A", .TransactionNumber = Number,
            .TransactionDate = Date.Parse(PODate), .Type = Type, .IsPending = IsPending}
        Return Plugin.CreatePrint
    End Function

    ''' <summary>
    ''' The table that the report's DataSource and DataMember point at, which holds the product rows
    ''' that bound controls print one line each.
    ''' </summary>
    Private Shared Function Products(ByVal Report As RPOElteroWatch) As DataTable
        Return CType(Report.DataSource, DataSet).Tables(Report.DataMember)
    End Function

    <Fact>
    Public Sub PrintsTheConfirmedOrder()
        Dim Report As RPOElteroWatch = Print(1, 1, "2026-12-01", "PO", False)
        Assert.Equal("Purchase Order", Report.lblTitle1.Text)
        Assert.Equal("Eltero Mart", Report.lblStoreBrandName.Text)
        Assert.Equal("12 Market Road,Pune - 411001,Tel-020-5550100." & vbCrLf & "TIN : 27AB1234", Report.lblStoreDetails.Text)
        Assert.Equal("Kavi Traders", Report.lblSupplierName.Text)
        Assert.Equal("Plot 4,Ring Road," & vbCrLf & "Nashik - 422001." & vbCrLf & "TIN :27CD5678.", Report.lblSupAddress.Text)
        Assert.Equal("2026-27/A 1", Report.lblPONo.Text)
        Assert.Equal("Deliver by Friday", Report.CellRemarks.Text)
        ' The expected net is the amount plus VAT, 1205.00 + 60.25 = 1265.25, and each figure is
        ' written with two decimals.
        Assert.Equal({"15", "1205.00", "60.25", "1265.25"},
            {Report.CellTotalQuantity.Text, Report.lblTotalAmt.Text, Report.lblTotalVAT.Text, Report.lblNetAmt.Text})
        Assert.Equal("200.00", Report.lblTotMRP.Text)
        Assert.Equal("For Eltero Mart", Report.lblStoreBrandNameFooter.Text)
        Assert.Equal({"Rice 5kg", "Oil 1L"}, Products(Report).AsEnumerable.Select(Function(R) R("ProductName")))
        ' Compared as a string, so the test checks the formatted form with two decimals, not only
        ' the amount of the second product.
        Assert.Equal("41.00", CStr(Products(Report).Rows(1)("PurchasePrice")))
    End Sub

    <Fact>
    Public Sub CancelledComesBeforeCopy()
        ' The same order asked for with type POCopy differs only in its title.
        Assert.Equal("Purchase Order Copy", Print(1, 1, "2026-12-01", "POCopy", False).lblTitle1.Text)
        ' Order 3 is cancelled: asking for POCopy still yields the Cancelled title, no product
        ' rows, and an MRP total of zero that keeps its two decimals.
        Dim Cancelled As RPOElteroWatch = Print(1, 3, "2026-12-03", "POCopy", False)
        Assert.Equal("Purchase Order Cancelled", Cancelled.lblTitle1.Text)
        Assert.Equal(0, Products(Cancelled).Rows.Count)
        Assert.Equal("0.00", Cancelled.lblTotMRP.Text)
    End Sub

    <Fact>
    Public Sub PendingAndConfirmedOrdersAreLookedUpApart()
        ' With IsPending True the lookup searches pending orders only; this supplier's address has
        ' a single line, so the text ends in a bare line break.
        Dim Pending As RPOElteroWatch = Print(1, 2, "2026-12-02", "PO", True)
        Assert.Equal("2026-27/A 2", Pending.lblPONo.Text)
        Assert.Equal("Gate 2,Satara." & vbCrLf, Pending.lblSupAddress.Text)
        ' The same keys with IsPending False match no confirmed order, so CreatePrint fails
        ' instead of falling back to the pending one.
        Dim ex = Assert.Throws(Of ApplicationException)(Function() Print(1, 2, "2026-12-02", "PO", False))
        Assert.EndsWith(" Errorcheck - ElteroWatch StoreNode", ex.Message)
    End Sub

    <Fact>
    Public Sub UnknownStoreFailsWithTheProcedureText()
        ' Store 9 has no record; the message starts with the stored procedure's own text and name,
        ' followed by the StoreNode tag.
        Dim ex = Assert.Throws(Of ApplicationException)(Function() Print(9, 1, "2026-12-01", "PO", False))
        Assert.Equal("Store 9 not found-ssp_GetStoreDetails4PrintOut Errorcheck - ElteroWatch StoreNode", ex.Message)
        ' FENNOREN_DB is saved so the Finally can restore it; Helper.GetConnection reads the
        ' variable on every call, so an invalid value makes the connection step fail with the
        ' Connection tag.
        Dim Setting As String = Environment.GetEnvironmentVariable("FENNOREN_DB")
        Environment.SetEnvironmentVariable("FENNOREN_DB", "not a connection string")
        Try
            ex = Assert.Throws(Of ApplicationException)(Function() Print(1, 1, "2026-12-01", "PO", False))
            Assert.EndsWith(" Errorcheck - Connection", ex.Message)
        Finally
            ' Restored even when an assertion fails, so later tests in the same process get the
            ' real connection string back.
            Environment.SetEnvironmentVariable("FENNOREN_DB", Setting)
        End Try
    End Sub
End Class
