Imports DevExpress.XtraReports.UI

''' <summary>
''' The purchase order report: the labels and cells that ZenroVik fills, the bound ones last.
''' </summary>
Public Class RPOElteroWatch
    Inherits XtraReport

    ''' <summary>
    ''' The fields are public so that the code filling the report, and the tests, can set and read
    ''' each control's Text and DataBindings directly.
    ''' </summary>
    Public lblTitle1 As New XRLabel, lblStoreBrandName As New XRLabel, lblStoreDetails As New XRLabel,
        lblSupplierName As New XRLabel, lblSupAddress As New XRLabel, lblPoDate As New XRLabel, lblPONo As New XRLabel,
        lblTotalAmt As New XRLabel, lblTotalVAT As New XRLabel, lblNetAmt As New XRLabel, lblTotMRP As New XRLabel,
        lblStoreBrandNameFooter As New XRLabel, lblMRP As New XRLabel
    Public CellRemarks As New XRTableCell, CellTotalQuantity As New XRTableCell, cellSNo As New XRTableCell,
        cellCompanyName As New XRTableCell, cellQty As New XRTableCell, cellRate As New XRTableCell, cellAmount As New XRTableCell

    Public Sub New()
        ' The order of this list is the order of the export. ExportToText writes the unbound
        ' controls' text lines in this sequence and joins the bound controls' values for each row
        ' in the same sequence, so moving a control here changes the exported file.
        Controls.AddRange(New XRControl() {lblTitle1, lblStoreBrandName, lblStoreDetails, lblSupplierName, lblSupAddress,
            lblPoDate, lblPONo, CellRemarks, CellTotalQuantity, lblTotalAmt, lblTotalVAT, lblNetAmt, lblTotMRP,
            lblStoreBrandNameFooter, cellSNo, cellCompanyName, lblMRP, cellQty, cellRate, cellAmount})
    End Sub
End Class
