' Builds a printable purchase order as an RPOElteroWatch report for the IPOPrint interface.
' Callers set the transaction properties (store, date, number, series, type, pending flag) and
' then call CreatePrint, which reads them. CreatePrint gets header and detail XML through
' POPrintHelper, and store and supplier XML through stored procedures, all over one connection
' kept in a field. The header row fills the title and summary labels, the detail rows become a
' Products table bound to the line cells, and the store and supplier XML fill the address blocks.
' Each call overwrites the connection and the Errorcheck stage text held by the instance.
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.Web.Help
Imports Fennoren.Shopaid.Data4Sql
Imports Fennoren.Web.Util4POPrint
Imports System.IO
Imports System.Text
Imports System.Xml
Public Class ZenroVik
    Implements IPOPrint
    'Property Bag
    Private Print_StoreCode As Integer
    Private Print_TerminalNumber As Integer
    Private Print_TransactionDate As DateTime
    Private Print_TransactionNumber As Integer
    Private Print_TransactionSeries As String
    Private Print_Type As String
    Private Print_FilePath As String
    Private Print_Mode As String
    ''' <summary>
    ''' CreatePrint sets this stage label before each step, and the catch adds it to the rethrown
    ''' message. It starts empty and keeps the last label reached after a call ends.
    ''' </summary>
    Private Errorcheck As String = ""
    Private Print_ImagePath As String
    Private Print_IsPending As Boolean

    'ADO.NET Variables
    Private Con As System.Data.Common.DbConnection
    Private Cmd As System.Data.Common.DbCommand
    Private ParentFolderName As String
    Private ParamTable As Hashtable
    Private Adp As System.Data.Common.DbDataAdapter

    'Other Variables
    Public Shared Precision As String
    Private PrecisionValue As String
    Private PrecisionText As String
    Private PrecisionDataBind As String
    Private PrecisionXtraReports As String

    ''' <summary>
    ''' Returns a filled RPOElteroWatch report. Every failure is rethrown as an
    ''' ApplicationException that names the last step reached.
    ''' </summary>
    Public Function CreatePrint() As Object Implements IPOPrint.CreatePrint

        Dim DateFormatted As String = ""
        Dim ClientName As String = ""
        ' Starts at zero on each call and collects the MRP value of every detail row.
        Dim TotalMRP As Decimal

        Try
            Errorcheck = "Connection"
            Con = Helper.GetConnection
            ' The connection is opened only if it is not already open, so a connection that comes
            ' back open is used as it is.
            If Con.State <> ConnectionState.Open Then
                Con.Open()
            End If

            Errorcheck = "ElteroWatch Precision Values"
            Dim MWPO As New RPOElteroWatch
            Dim Dt As String
            Dim ParamTable As Hashtable
            Dim PrecisionCost As String
            Dim PrecisionMRP As String

            Errorcheck = "ElteroWatch ParamTable"
            ParamTable = New Hashtable
            ' Gives a two-digit day, a two-digit month and a four-digit year, separated by
            ' slashes. The unformatted date is still what goes into the query parameters.
            Dt = Format(Print_TransactionDate, "dd/MM/yyyy")

            ParamTable.Add("PODate", Print_TransactionDate)
            ParamTable.Add("PONumber", Print_TransactionNumber)
            ParamTable.Add("SCode", Print_StoreCode)
            ' The query parameter named Status carries the IsPending property.
            ParamTable.Add("Status", IsPending)
            ParamTable.Add("POSeries", Print_TransactionSeries)

            Dim SetupHdr As New Setup("SetupID=1", Con)
            ' This label stays in place through the Store load, both precision lookups and both
            ' POPrintHelper fetches. A failure anywhere in that stretch reports this text.
            Errorcheck = "ElteroWatch Getting HeaderInfo From POPrintHelper"

            Dim StoreHead As New Store("StoreCode=" & ParamTable("SCode"), Con)
            ' The cost precision comes from the store's Precision4Cost option and the MRP
            ' precision from the store record. Each is turned into a Format pattern; cost goes to
            ' the helpers, and MRP is used only for the total MRP label.
            PrecisionCost = Helper.GetPrecision4FormatFnc(CInt(Helper.GetOptionValue4ParamKey("Precision4Cost", Print_StoreCode, Con, Nothing)))
            PrecisionMRP = Helper.GetPrecision4FormatFnc(StoreHead.Precision)

            ' The helper returns XML text, which is later read into ds1. Its first table's first
            ' row is the only header row used, so an empty result fails at the first Rows(0)
            ' access.
            Dim HeaderDS As Object = POPrintHelper.GetPOCopyHeader4Print(Con, ParamTable, PrecisionCost)

            Errorcheck = "ElteroWatch Getting HeaderInfo From POPrintHelper"

            Dim DetailDS As Object = POPrintHelper.GetPOCopyDetail4Print(Con, ParamTable, PrecisionCost)

            Errorcheck = "ElteroWatch HeaderDS"

            Dim rd1 As New StringReader(HeaderDS)
            Dim ds1 As New DataSet
            ds1.ReadXml(rd1)

            'read xml of detail
            Errorcheck = "ElteroWatch DeatailDS"
            Dim rd As New StringReader(DetailDS)
            Dim ds As New DataSet
            ds.ReadXml(rd)
            ' The rename is needed because DataMember and every binding path below name
            ' "Products".
            ds.Tables(0).TableName = "Products"

            Dim StoreAddress As New StringBuilder

            ClientName = Setup.GetClientName(Con)
            StoreAddress.Append(ClientName & vbCrLf)

            Errorcheck = "ElteroWatch StoreNode"

            ' The procedure returns either XML holding a StoreDetails element or other text. That
            ' other text becomes the exception message, and the catch then wraps it with the
            ' StoreNode label.
            Dim xResult4Store As String = Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", Print_StoreCode)
            Dim XDocStore As New XmlDocument
            Dim XNodeStore As XmlNode

            If xResult4Store.Contains("<StoreDetails>") Then
                XDocStore.LoadXml(xResult4Store)
            Else
                Throw New ApplicationException(xResult4Store & "-ssp_GetStoreDetails4PrintOut")
            End If

            XNodeStore = XDocStore.SelectSingleNode("//StoreDetails/Store")
            Dim Supp As New Supplier("SupplierCode='" & ds1.Tables(0).Rows(0).Item("SupplierCode") & "'", Con)
            MWPO.lblStoreBrandName.Text = XNodeStore.Attributes("StoreBrandName").Value
            Dim Str As New StringBuilder()

            ' Each non-empty address part is followed by a comma. For example, with only Address1
            ' "A1", CityName "C" and Pincode "P" filled, the text so far is "A1,C - P,".
            If XNodeStore.Attributes("Address1").Value <> "" Then Str.Append(XNodeStore.Attributes("Address1").Value & ",")
            If XNodeStore.Attributes("Address2").Value <> "" Then Str.Append(XNodeStore.Attributes("Address2").Value & ",")
            If XNodeStore.Attributes("Address3").Value <> "" Then Str.Append(XNodeStore.Attributes("Address3").Value & ",")

            ' The pincode is printed only when both city and pincode are non-empty. Otherwise the
            ' city alone is written, followed by a comma, even when it is empty.
            If XNodeStore.Attributes("CityName").Value <> "" And XNodeStore.Attributes("Pincode").Value <> "" Then
                Str.Append(XNodeStore.Attributes("CityName").Value & " - " & XNodeStore.Attributes("Pincode").Value & ",")
            Else
                Str.Append(XNodeStore.Attributes("CityName").Value & ",")
            End If

            If XNodeStore.Attributes("LandLine").Value <> "" Then Str.Append("Tel-" & XNodeStore.Attributes("LandLine").Value & "." & vbCrLf)
            If XNodeStore.Attributes("TINNumber").Value <> "" Then Str.Append("TIN : " & XNodeStore.Attributes("TINNumber").Value)
            MWPO.lblStoreDetails.Text = Str.ToString

            Errorcheck = "ElteroWatch SupplierNode"

            Dim xResult4Supplier As String = Helper.GetResult4StoredProcedure("ssp_GetSupplierDetails4PrintOut", ds1.Tables(0).Rows(0).Item("SupplierCode"))

            Dim XDocSupp As New XmlDocument
            Dim XNodeSupp As XmlNode

            If xResult4Supplier.Contains("<SupplierDetails>") Then
                XDocSupp.LoadXml(xResult4Supplier)
            Else
                Throw New ApplicationException(xResult4Supplier & "-ssp_GetSupplierDetails4PrintOut")
            End If

            XNodeSupp = XDocSupp.SelectSingleNode("//SupplierDetails/Supplier")
            Str = New StringBuilder()
            ' An empty supplier name leaves the label with whatever text the report already had.
            If XNodeSupp.Attributes("SupplierName").Value <> "" Then MWPO.lblSupplierName.Text = XNodeSupp.Attributes("SupplierName").Value
            If XNodeSupp.Attributes("SPAddress1").Value <> "" Then Str.Append(XNodeSupp.Attributes("SPAddress1").Value & ",")
            ' Only the second supplier address line ends with a line break, so the address wraps
            ' after it.
            If XNodeSupp.Attributes("SPAddress2").Value <> "" Then Str.Append(XNodeSupp.Attributes("SPAddress2").Value & "," & vbCrLf)
            If XNodeSupp.Attributes("SPAddress3").Value <> "" Then Str.Append(XNodeSupp.Attributes("SPAddress3").Value & ",")

            If XNodeSupp.Attributes("SPCityName").Value <> "" And XNodeSupp.Attributes("SPPinCode").Value <> "" Then
                Str.Append(XNodeSupp.Attributes("SPCityName").Value & " - " & XNodeSupp.Attributes("SPPinCode").Value & "." & vbCrLf)
            Else
                Str.Append(XNodeSupp.Attributes("SPCityName").Value & "." & vbCrLf)
            End If

            If XNodeSupp.Attributes("TDTINNumber").Value <> "" Then Str.Append("TIN :" & XNodeSupp.Attributes("TDTINNumber").Value & ".")

            MWPO.lblSupAddress.Text = Str.ToString

            Errorcheck = "PrintHeader"

            ' A TransactionValidity of 1 marks the order as cancelled, whatever the Type.
            ' Otherwise Type "POCopy" gives the copy title, and any other value gives the plain
            ' title.
            If ds1.Tables(0).Rows(0).Item("TransactionValidity") = 1 Then
                MWPO.lblTitle1.Text = "Purchase Order Cancelled"
            Else
                If Print_Type = "POCopy" Then
                    MWPO.lblTitle1.Text = "Purchase Order Copy"
                Else
                    MWPO.lblTitle1.Text = "Purchase Order"
                End If
            End If

            Errorcheck = "ElteroWatch Summary Values"
            MWPO.lblPoDate.Text = Dt
            ' For example, FYear "F", series "S" and number 17 print as "F/S 17".
            MWPO.lblPONo.Text = ds1.Tables(0).Rows(0).Item("FYear") & "/" & Print_TransactionSeries & " " & Print_TransactionNumber
            MWPO.CellRemarks.Text = ds1.Tables(0).Rows(0).Item("Remarks")
            MWPO.CellTotalQuantity.Text = ds1.Tables(0).Rows(0).Item("TotalQty")
            MWPO.lblTotalAmt.Text = ds1.Tables(0).Rows(0).Item("TotalAmount")
            MWPO.lblTotalVAT.Text = ds1.Tables(0).Rows(0).Item("TotalVat")
            MWPO.lblNetAmt.Text = ds1.Tables(0).Rows(0).Item("SubTotal")
            MWPO.lblStoreBrandNameFooter.Text = "For " & XNodeStore.Attributes("StoreBrandName").Value
            ' Adds each row's MRP as stored, without multiplying by quantity. Two rows with MRP
            ' 100 and 250 give 350, which is then formatted with the MRP pattern.
            For Each Row As Object In ds.Tables(0).Rows
                TotalMRP += Row("MRP")
            Next

            MWPO.lblTotMRP.Text = Format(TotalMRP, PrecisionMRP)

            Errorcheck = "ElteroWatch Databinding"

            ' The report is bound to the DataSet as a whole. Each cell names its column through
            ' the "Products." path, so the table rename above must happen first.
            MWPO.DataSource = ds
            MWPO.DataMember = "Products"
            MWPO.cellSNo.DataBindings.Add("Text", ds, "Products.SNo")
            MWPO.cellCompanyName.DataBindings.Add("Text", ds, "Products.ProductName")
            MWPO.lblMRP.DataBindings.Add("Text", ds, "Products.MRP")
            MWPO.cellQty.DataBindings.Add("Text", ds, "Products.StockOrdered")
            MWPO.cellRate.DataBindings.Add("Text", ds, "Products.PurchasePrice")
            MWPO.cellAmount.DataBindings.Add("Text", ds, "Products.Amount")

            Return MWPO
        Catch ex As Exception
            ' The Errorcheck text added to the message names the stage that was running, for
            ' example "ElteroWatch SupplierNode".
            Throw New ApplicationException(ex.Message & " Errorcheck - " & Errorcheck)
        Finally
            ' This runs on both success and failure. The returned report holds only the DataSet
            ' read from XML, so it does not need the connection afterwards. When getting the
            ' connection failed there is none to close.
            If Con IsNot Nothing AndAlso Con.State <> ConnectionState.Closed Then
                Con.Close()
            End If
        End Try
    End Function

#Region "IPOPrint Members"


    Public Property FilePath() As String Implements IPOPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal Value As String)
            Print_FilePath = Value
        End Set
    End Property

    Public Property Mode() As String Implements IPOPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal Value As String)
            Print_Mode = Value
        End Set
    End Property

    ''' <summary>
    ''' The store code selects the store record, the Precision4Cost option, the store stored
    ''' procedure and the SCode parameter.
    ''' </summary>
    Public Property StoreCode() As Integer Implements IPOPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal Value As Integer)
            Print_StoreCode = Value
        End Set
    End Property

    Public Property TerminalNumber() As Integer Implements IPOPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TerminalNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' The date is used both as the PODate parameter and as the printed date.
    ''' </summary>
    Public Property TransactionDate() As Date Implements IPOPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal Value As Date)
            Print_TransactionDate = Value
        End Set
    End Property

    Public Property TransactionNumber() As Integer Implements IPOPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TransactionNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' The series is used both as the POSeries parameter and inside the printed PO number.
    ''' </summary>
    Public Property TransactionSeries() As String Implements IPOPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal Value As String)
            Print_TransactionSeries = Value
        End Set
    End Property

    ''' <summary>
    ''' CreatePrint compares the type only with "POCopy", when it picks the title.
    ''' </summary>
    Public Property Type() As String Implements IPOPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal Value As String)
            Print_Type = Value
        End Set
    End Property

    ''' <summary>
    ''' CreatePrint sends this flag as the Status query parameter.
    ''' </summary>
    Public Property IsPending() As Boolean Implements IPOPrint.IsPending
        Get
            Return Print_IsPending
        End Get
        Set(ByVal Value As Boolean)
            Print_IsPending = Value
        End Set
    End Property

    Public Property ImagePath() As String Implements IPOPrint.ImagePath
        Get
            Return Print_ImagePath
        End Get
        Set(ByVal value As String)
            Print_ImagePath = value
        End Set
    End Property

#End Region
End Class
