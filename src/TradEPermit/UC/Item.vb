Imports CalnoRix.Utilities

Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' One item of a declaration, stored in ttec_ted_item under the declaration's job number, CR
    ''' number and user ID. Its descriptions, CASC products, shipping marks and certificate are
    ''' stored in their own tables under the item's number, its place among the items from 1.
    ''' </summary>
    Public Class Item
        ''' <summary>The job number of the declaration.</summary>
        Public Property JobNumber As String = ""
        ''' <summary>The CR number of the declaration.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user ID of the declaration.</summary>
        Public Property UserID As String = ""
        ''' <summary>The item's sequence number.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The HS (commodity) code.</summary>
        Public Property HSCode As String = ""
        ''' <summary>The statistical quantity.</summary>
        Public Property ItemQuantity As Double
        ''' <summary>The unit of the statistical quantity.</summary>
        Public Property ItemUOM As String = ""
        ''' <summary>The total dutiable quantity.</summary>
        Public Property TotalDutiableQuantity As Double
        ''' <summary>The unit of the total dutiable quantity.</summary>
        Public Property TotalDutiableUOM As String = ""
        ''' <summary>The dutiable quantity.</summary>
        Public Property DutiableQuantity As Double
        ''' <summary>The unit of the dutiable quantity.</summary>
        Public Property DutiableUOM As String = ""
        ''' <summary>The alcohol percentage.</summary>
        Public Property AlcoholPercentQuantity As Double
        ''' <summary>The country of origin.</summary>
        Public Property CountryOrigin As String = ""
        ''' <summary>The CIF or FOB value.</summary>
        Public Property CIFFOBAmount As Double
        ''' <summary>The last selling price.</summary>
        Public Property LastSellingPriceAmount As Double
        ''' <summary>The unit price.</summary>
        Public Property UnitPriceAmount As Double
        ''' <summary>The currency of the unit price.</summary>
        Public Property UnitPriceCurrencyCode As String = ""
        ''' <summary>The exchange rate of the unit price.</summary>
        Public Property UnitPriceExchangeRate As Double
        ''' <summary>The optional charge (dumping duty per unit).</summary>
        Public Property OptionalItemChargeAmount As Double
        ''' <summary>The currency of the optional charge.</summary>
        Public Property OptionalItemChargeCurrencyCode As String = ""
        ''' <summary>The exchange rate of the optional charge.</summary>
        Public Property OptionalItemChargeExchangeRate As Double
        ''' <summary>The brand.</summary>
        Public Property BrandName As String = ""
        ''' <summary>The model or type.</summary>
        Public Property ModelDescription As String = ""
        ''' <summary>"Y" for dangerous goods.</summary>
        Public Property DangerousGoodsIndicator As String = ""
        ''' <summary>The outer pack quantity.</summary>
        Public Property OuterPackQuantity As Integer
        ''' <summary>The unit of the outer packs.</summary>
        Public Property OuterPackUOM As String = ""
        ''' <summary>The in pack quantity.</summary>
        Public Property InPackQuantity As Integer
        ''' <summary>The unit of the in packs.</summary>
        Public Property InPackUOM As String = ""
        ''' <summary>The inner pack quantity.</summary>
        Public Property InnerPackQuantity As Integer
        ''' <summary>The unit of the inner packs.</summary>
        Public Property InnerPackUOM As String = ""
        ''' <summary>The inmost pack quantity.</summary>
        Public Property InmostPackQuantity As Integer
        ''' <summary>The unit of the inmost packs.</summary>
        Public Property InmostPackUOM As String = ""
        ''' <summary>The current lot number.</summary>
        Public Property CurrentLotNumber As String = ""
        ''' <summary>The previous lot number.</summary>
        Public Property PreviousLotNumber As String = ""
        ''' <summary>The lot marking.</summary>
        Public Property Marking As String = ""
        ''' <summary>The inward MAWB, OUCR or OBL number.</summary>
        Public Property InMAWBOUCROBLNumber As String = ""
        ''' <summary>The outward MAWB, OUCR or OBL number.</summary>
        Public Property OutMAWBOUCROBLNumber As String = ""
        ''' <summary>The inward HAWB, HUCR or HBL number.</summary>
        Public Property InHAWBHUCRHBLNumber As String = ""
        ''' <summary>The outward HAWB, HUCR or HBL number.</summary>
        Public Property OutHAWBHUCRHBLNumber As String = ""
        ''' <summary>The invoice number of the item.</summary>
        Public Property ItemInvoiceNumber As String = ""
        ''' <summary>The engine capacity.</summary>
        Public Property EngineCapacityValue As Double
        ''' <summary>The unit of the engine capacity.</summary>
        Public Property EngineCapacityCode As String = ""
        ''' <summary>The original registration date of a vehicle.</summary>
        Public Property OriginalRegistrationDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The preferential code.</summary>
        Public Property PreferentialCode As String = ""
        ''' <summary>The GST rate.</summary>
        Public Property GoodsServicesTaxPercent As Integer
        ''' <summary>The GST amount.</summary>
        Public Property GoodsServicesTaxAmount As Double
        ''' <summary>The excise duty rate.</summary>
        Public Property ExciseDutyRateValue As Double
        ''' <summary>The unit of the excise duty rate.</summary>
        Public Property ExciseDutyRateUOM As String = ""
        ''' <summary>The excise duty amount.</summary>
        Public Property ExciseDutyRateAmount As Double
        ''' <summary>The customs duty rate.</summary>
        Public Property CustomsDutyRateValue As Double
        ''' <summary>The unit of the customs duty rate.</summary>
        Public Property CustomsDutyRateUOM As String = ""
        ''' <summary>The customs duty amount.</summary>
        Public Property CustomsDutyRateAmount As Double
        ''' <summary>The other tax rate.</summary>
        Public Property OtherTaxRateValue As Double
        ''' <summary>The unit of the other tax rate.</summary>
        Public Property OtherTaxRateUOM As String = ""
        ''' <summary>The other tax amount.</summary>
        Public Property OtherTaxAmount As Double
        ''' <summary>The GST refund.</summary>
        Public Property GoodsServicesTaxRefundAmount As Double
        ''' <summary>The excise duty refund.</summary>
        Public Property ExciseDutyRefundAmount As Double
        ''' <summary>The customs duty refund.</summary>
        Public Property CustomsDutyRefundAmount As Double
        ''' <summary>The other tax refund.</summary>
        Public Property OtherTaxRefundAmount As Double
        ''' <summary>The goods descriptions.</summary>
        Public Property ItemDescriptions As New ItemDescriptions
        ''' <summary>The controlled (CASC) products.</summary>
        Public Property ItemCASCProducts As New ItemCASCProducts
        ''' <summary>The shipping marks.</summary>
        Public Property ItemMarksAndNumbers As New ItemMarksAndNumbersS
        ''' <summary>The certificate details; every item carries one.</summary>
        Public Property ItemCertificate As New ItemCertificate
    End Class

    ''' <summary>
    ''' The items of a declaration, in sequence order. Loading and saving the list loads and saves
    ''' the items' descriptions, CASC products (with their additional identifications), shipping
    ''' marks and certificates (with their descriptions) too; the item at position i (from 0) owns
    ''' the parts whose ItemNumber is i + 1, as the response readers number them.
    ''' </summary>
    Public Class Items
        Inherits List(Of Item)

        Private Const strItemTable As String = "ttec_ted_item"
        Private Const strDescriptionTable As String = "ttec_ted_item_description"
        Private Const strProductTable As String = "ttec_ted_item_casc_product"
        Private Const strAdditionalTable As String = "ttec_ted_item_casc_product_additional"
        Private Const strMarksTable As String = "ttec_ted_item_marks_and_numbers"
        Private Const strCertificateTable As String = "ttec_ted_item_certificate"
        Private Const strCertificateDescriptionTable As String = "ttec_ted_item_certificate_description"

        ''' <summary>
        ''' Loads the items of a declaration with their parts, replacing the list's entries. Parts
        ''' whose item number has no item are left out.
        ''' </summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Dim objKeys() As Object = {"Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID}
            Clear()
            AddRange(DataAccess.LoadAll(Of Item)(strItemTable, "Sequence_Number", objKeys))
            For Each objDescription As ItemDescription In DataAccess.LoadAll(Of ItemDescription)(strDescriptionTable, "Item_Number, Sequence_Number", objKeys)
                If Not itemAt(objDescription.ItemNumber) Is Nothing Then itemAt(objDescription.ItemNumber).ItemDescriptions.Add(objDescription)
            Next
            For Each objProduct As ItemCASCProduct In DataAccess.LoadAll(Of ItemCASCProduct)(strProductTable, "Item_Number, Sequence_Number", objKeys)
                If Not itemAt(objProduct.ItemNumber) Is Nothing Then itemAt(objProduct.ItemNumber).ItemCASCProducts.Add(objProduct)
            Next
            For Each objAdditional As ItemCASCProductAdditional In DataAccess.LoadAll(Of ItemCASCProductAdditional)(strAdditionalTable, "Item_Number, Sequence_Number, Additional_Sequence_Number", objKeys)
                If Not itemAt(objAdditional.ItemNumber) Is Nothing Then
                    For Each objProduct As ItemCASCProduct In itemAt(objAdditional.ItemNumber).ItemCASCProducts
                        If objProduct.SequenceNumber = objAdditional.SequenceNumber Then objProduct.ItemCASCProductAdditionals.Add(objAdditional)
                    Next
                End If
            Next
            For Each objMarks As ItemMarksAndNumbers In DataAccess.LoadAll(Of ItemMarksAndNumbers)(strMarksTable, "Item_Number, Sequence_Number", objKeys)
                If Not itemAt(objMarks.ItemNumber) Is Nothing Then itemAt(objMarks.ItemNumber).ItemMarksAndNumbers.Add(objMarks)
            Next
            For Each objCertificate As ItemCertificate In DataAccess.LoadAll(Of ItemCertificate)(strCertificateTable, "Item_Number", objKeys)
                If Not itemAt(objCertificate.ItemNumber) Is Nothing Then itemAt(objCertificate.ItemNumber).ItemCertificate = objCertificate
            Next
            For Each objDescription As ItemCertificateDescription In DataAccess.LoadAll(Of ItemCertificateDescription)(strCertificateDescriptionTable, "Item_Number, Sequence_Number", objKeys)
                If Not itemAt(objDescription.ItemNumber) Is Nothing Then itemAt(objDescription.ItemNumber).ItemCertificate.ItemDescriptions.Add(objDescription)
            Next
        End Sub

        ''' <summary>
        ''' The item with the given item number (its position + 1), or Nothing.
        ''' </summary>
        Private Function itemAt(ByVal intItemNumber As Integer) As Item
            If intItemNumber < 1 Or intItemNumber > Count Then Return Nothing
            Return Item(intItemNumber - 1)
        End Function

        ''' <summary>
        ''' Replaces the declaration's stored items and parts by the list's entries, each keyed by
        ''' the declaration. Each part is stored under its item's position + 1, and each additional
        ''' identification under its product's sequence number.
        ''' </summary>
        Public Sub Save(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Dim strKeys() As String = {strJobNumber, strCRNumber, strUserID}
            For Each strTable As String In New String() {strItemTable, strDescriptionTable, strProductTable, strAdditionalTable, strMarksTable, strCertificateTable, strCertificateDescriptionTable}
                DataAccess.Delete(strTable, "Job_Number", strKeys(0), "CR_Number", strKeys(1), "User_ID", strKeys(2))
            Next
            For intIndex As Integer = 0 To Count - 1
                Dim objItem As Item = Item(intIndex)
                insertPart(objItem, strItemTable, 0, strKeys)
                For Each objDescription As ItemDescription In objItem.ItemDescriptions
                    insertPart(objDescription, strDescriptionTable, intIndex + 1, strKeys)
                Next
                For Each objProduct As ItemCASCProduct In objItem.ItemCASCProducts
                    insertPart(objProduct, strProductTable, intIndex + 1, strKeys)
                    For Each objAdditional As ItemCASCProductAdditional In objProduct.ItemCASCProductAdditionals
                        objAdditional.SequenceNumber = objProduct.SequenceNumber
                        insertPart(objAdditional, strAdditionalTable, intIndex + 1, strKeys)
                    Next
                Next
                For Each objMarks As ItemMarksAndNumbers In objItem.ItemMarksAndNumbers
                    insertPart(objMarks, strMarksTable, intIndex + 1, strKeys)
                Next
                insertPart(objItem.ItemCertificate, strCertificateTable, intIndex + 1, strKeys)
                For Each objDescription As ItemCertificateDescription In objItem.ItemCertificate.ItemDescriptions
                    insertPart(objDescription, strCertificateDescriptionTable, intIndex + 1, strKeys)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Inserts an item or a part under the declaration's keys and, for a part, the item number.
        ''' </summary>
        Private Sub insertPart(ByVal objPart As Object, ByVal strTable As String, ByVal intItemNumber As Integer, ByVal strKeys() As String)
            objPart.JobNumber = strKeys(0)
            objPart.CRNumber = strKeys(1)
            objPart.UserID = strKeys(2)
            If intItemNumber > 0 Then objPart.ItemNumber = intItemNumber
            DataAccess.Insert(objPart, strTable)
        End Sub
    End Class
End Namespace
