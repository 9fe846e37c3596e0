Imports System.Xml
Imports TradEPermit.UC
Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Fills objInPaymentPermit from the ipt:Declaration and cac:Permit nodes of an inward payment
    ''' permit response, saves it, marks the stored IPTPMT message received ("R"), writes an audit
    ''' entry and the permit status, and returns the reloaded message.
    ''' </summary>
    Private Shared Function saveInPaymentPermit(ByRef objInPaymentPermit As TradEPermit.UC.InPaymentPermit, ByVal strUserID As String _
                                               , ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strRecipientID As String _
                                               , ByVal xmlBase2 As System.Xml.XmlNodeList) As TradEPermit.UC.TradeNetMessage

        ' Index of the item being filled and the count of items kept so far. Each accepted
        ' ipt:Item node adds one Item and uses this value as its list index, then the value goes
        ' up by one. At 50 the remaining ipt:Item nodes are skipped. The value is set back to 0
        ' after the whole ipt:Declaration has been read.
        Dim intPermitItem As Int32 = 0
        ' Running sequence counter shared by two kinds of entry: header remarks inside one
        ' cac:Remarks node, and processing codes inside one customs procedure code block. It goes
        ' back to 0 after each of those blocks and again after the header, so each block numbers
        ' its entries from 1.
        Dim intOpt As Int32 = 0
        ' Index and count of shipping-mark entries for the current item. A new
        ' cac:ShippingMarksInformation node is read only while this is below 31. It goes back to 0
        ' after each ipt:Item, so every item numbers its marks from 1.
        Dim intSOC As Int32 = 0
        ' Index of the next ItemDescription in the current item. Each cbc:GoodsDescription adds
        ' one entry at this index and then moves the value on by one. It goes back to 0 after each
        ' ipt:Item.
        Dim intDoc As Int32 = 0
        ' Compared against 20 before a cac:Invoice is read. It is set back to 0 after the
        ' declaration.
        Dim intInvoice As Int32 = 0
        ' Count and sequence source for supporting document references. Entries are numbered from
        ' 1, and at most 10 are kept for one run of the method.
        Dim intSupportingDoc As Int32 = 0
        ' Index and count for SC approval conditions under cac:Permit, with a limit of 20. It goes
        ' back to 0 after each top-level node.
        Dim intPermitCondition As Int32 = 0

        ' Index reused for four different lists, each filled in turn: header customs procedure
        ' codes, cargo transport equipment, the CASC products of the current item, and CA approval
        ' conditions. Each section sets it back to 0 when it ends. Every list that is indexed with
        ' it must therefore be empty when its section starts, so that the counter matches the
        ' position of the entry just added.
        Dim intHCPC As Int32 = 0
        ' Index of the next additional CASC identification inside the CASC product being built. It
        ' goes back to 0 after each product, and at most 50 additional entries are kept per
        ' product.
        Dim intHPCPC As Int32 = 0
        ' Starts at 1, not 0. Because of that, the "< 5" check on cac:Licence admits only the
        ' first four licence nodes.
        Dim intLicence As Int32 = 1

        Dim objHdrRemarks As HeaderRemarks
        Dim objInvoice As Invoice

        Dim objItemCASCProduct As ItemCASCProduct
        Dim objParty As Party
        Dim objSupportingDocRef As SupportingDocRef

        Dim objTradeNetMessage As TradeNetMessage
        Dim objTransport As Transport

        ' Holds the name of whichever node is being matched at any depth, so each nested loop
        ' overwrites it. A value read after an inner loop finishes belongs to the last child
        ' visited, not to the enclosing node.
        Dim xmlBaseTag As String
        ' Children of the current top-level node. It is walked by both the ipt:Declaration branch
        ' and the cac:Permit branch.
        Dim xmlBaseList As XmlNodeList
        ' Children of the current second-level node, such as a section of the declaration or a
        ' child of the permit. The section handlers and the permit handlers iterate this list.
        Dim xmlBaseChild As XmlNodeList
        ' The node lists declared here are scratch variables. Each one is reassigned on every pass
        ' of its loop, so it only holds meaningful data inside the loop that set it.
        Dim xmlBaseChildDetail As XmlNodeList
        Dim xmlBaseChildMeasurement As XmlNodeList
        Dim xmlBaseChildIdentifier As XmlNodeList
        Dim xmlBaseChildIdentifier2 As XmlNodeList

        'Declaration Info
        For Each xmlB As XmlNode In xmlBase2

            ' Taken before the name check, so a node that goes on to match no case still has its
            ' children read but not used.
            xmlBaseList = xmlB.ChildNodes
            ' Only nodes with a non-empty name reach the dispatch below. Only ipt:Declaration and
            ' cac:Permit are handled, and any other top-level name is passed over.
            If xmlB.Name.Length > 0 Then
                xmlBaseTag = xmlB.Name
                ' At the top level there are two branches. The declaration branch fills
                ' objInPaymentPermit.InPayment, and the permit branch fills
                ' objInPaymentPermit.Permit. Both can occur in one list, and either order works,
                ' because they write to separate parts of the object.
                Select Case xmlBaseTag
                    'Declaration
                    Case "ipt:Declaration"
                        ' Each child of ipt:Declaration is one section: header, cargo, transport,
                        ' party, licence, supporting document, invoice, item or summary.
                        ' Whitespace text nodes between the elements carry the name "#text" and
                        ' are skipped before the section dispatch.
                        For Each xmlB1 As XmlNode In xmlBaseList
                            xmlBaseChild = xmlB1.ChildNodes
                            xmlBaseTag = xmlB1.Name
                            ' The "#text" filter is applied at most levels of this method. At the
                            ' few levels where it is missing, text nodes still fall through,
                            ' because no Case label matches "#text".
                            If Not xmlBaseTag = "#text" Then
                                Select Case xmlBaseTag
                                    'Section Header
                                    Case "ipt:Header"
                                        ' Every child of ipt:Header is matched on its qualified
                                        ' name. A tag that appears more than once overwrites the
                                        ' earlier value, except for the remarks, recipients and
                                        ' procedure codes, which append.
                                        For Each xmlB2 As XmlNode In xmlBaseChild
                                            xmlBaseChildIdentifier = xmlB2.ChildNodes
                                            xmlBaseTag = xmlB2.Name

                                            ' Assigned on every child of the header before that
                                            ' child's tag is examined. A header with at least one
                                            ' child therefore always ends up with DeclarantID
                                            ' equal to strRecipientID, whatever the XML says.
                                            objInPaymentPermit.InPayment.Header.DeclarantID() = strRecipientID

                                            Select Case xmlBaseTag
                                                '22.Customs Reference Number
                                                Case "cbc:MessageReference"
                                                    ' InnerText gathers all descendant text of the node,
                                                    ' and Trim removes surrounding whitespace before the
                                                    ' value is stored.
                                                    objInPaymentPermit.InPayment.Header.MessageReference() = xmlB2.InnerText.Trim
                                                Case "cac:UniqueReferenceNumber"
                                                    ' The unique reference is split into three header
                                                    ' fields: ID, date and sequence. All three are
                                                    ' stored as trimmed strings, without parsing.
                                                    For Each xmlHeader As XmlNode In xmlBaseChildIdentifier
                                                        xmlBaseTag = xmlHeader.Name
                                                        Select Case xmlBaseTag
                                                            Case "cbc:ID"
                                                                objInPaymentPermit.InPayment.Header.UCRID() = xmlHeader.InnerText.Trim
                                                            Case "cbc:Date"
                                                                objInPaymentPermit.InPayment.Header.UCRDate() = xmlHeader.InnerText.Trim
                                                            Case "cbc:SequenceNumeric"
                                                                objInPaymentPermit.InPayment.Header.UCRSequence() = xmlHeader.InnerText.Trim
                                                        End Select
                                                    Next
                                                    '1.Declarant Type
                                                Case "cbc:IssuingAuthorityID"
                                                    ' DeclarantID has already been set from
                                                    ' strRecipientID on this same pass. So
                                                    ' IssuingAuthorityID is stored only when
                                                    ' strRecipientID is empty; Len returns 0 for both
                                                    ' Nothing and "".
                                                    If Len(objInPaymentPermit.InPayment.Header.DeclarantID) <= 0 Then
                                                        objInPaymentPermit.InPayment.Header.IssuingAuthorityID() = xmlB2.InnerText.Trim
                                                    End If
                                                    '2.Message Type
                                                Case "cbc:CommonAccessReference"
                                                    ' The same value goes both to the header and to the
                                                    ' TradeNetMessage carried by the InPayment, so the
                                                    ' two stay in step when the permit is saved later.
                                                    objInPaymentPermit.InPayment.TradeNetMessage.MessageType = xmlB2.InnerText.Trim
                                                    objInPaymentPermit.InPayment.Header.MessageType() = xmlB2.InnerText.Trim

                                                    '27.Declaration Type (Permit Type)
                                                Case "cbc:DeclarationType"
                                                    objInPaymentPermit.InPayment.Header.DeclarationType() = xmlB2.InnerText.Trim

                                                    '60.Permit Type
                                                Case "cbc:ApplicationType"
                                                    ' The result depends on element order. If
                                                    ' cbc:DeclarationType has already filled
                                                    ' DeclarationType, the application type is ignored.
                                                    ' If cbc:ApplicationType comes first, both fields
                                                    ' are kept.
                                                    If Len(objInPaymentPermit.InPayment.Header.DeclarationType) <= 0 Then
                                                        objInPaymentPermit.InPayment.Header.ApplicationType() = xmlB2.InnerText.Trim
                                                    End If

                                                    '224.Declaration Indicator
                                                Case "cbc:DeclarationIndicator"
                                                    ' Convert.ToBoolean on a string accepts only "True"
                                                    ' or "False", ignoring case and surrounding spaces.
                                                    ' Values such as "1", "Y" or an empty string raise a
                                                    ' FormatException, which ends the whole parse.
                                                    objInPaymentPermit.InPayment.Header.DeclarationIndicator() = Convert.ToBoolean(xmlB2.InnerText.Trim)

                                                    '238.Previous Permit Number
                                                Case "cbc:PreviousPermitNumber"
                                                    objInPaymentPermit.InPayment.Header.PreviousPermitNumber() = xmlB2.InnerText.Trim

                                                    '23. Customs Remarks
                                                Case "cac:Remarks"
                                                    ' Only cbc:FreeText children create remarks. Each
                                                    ' one becomes its own HeaderRemarks row carrying the
                                                    ' job, CR and user keys and a sequence that starts
                                                    ' at 1.
                                                    For Each xmlHeaderRemark As XmlNode In xmlBaseChildIdentifier
                                                        xmlBaseTag = xmlHeaderRemark.Name
                                                        Select Case xmlBaseTag
                                                            Case "cbc:FreeText"
                                                                objHdrRemarks = New HeaderRemarks
                                                                objHdrRemarks.JobNumber = strJobNumber
                                                                objHdrRemarks.CRNumber = strCRNumber
                                                                objHdrRemarks.UserID = strUserID
                                                                ' For example, three cbc:FreeText children get
                                                                ' sequence numbers 1, 2 and 3. A second cac:Remarks
                                                                ' node starts again at 1, because the counter is
                                                                ' cleared after each node.
                                                                objHdrRemarks.SequenceNumber() = intOpt + 1
                                                                objHdrRemarks.Remarks() = xmlHeaderRemark.InnerText.Trim

                                                                objInPaymentPermit.InPayment.HeaderRemarks.Add(objHdrRemarks)
                                                                intOpt = intOpt + 1
                                                        End Select
                                                    Next
                                                    ' Cleared here so that the same counter can be
                                                    ' reused from 0 by the processing-code loop of the
                                                    ' customs procedure code block.
                                                    intOpt = 0

                                                Case "AdditionalRecipientID"
                                                    ' Fills the first empty slot among three recipient
                                                    ' fields, in order, and ignores any value after the
                                                    ' third. The tag has no namespace prefix, so it
                                                    ' matches only an element named exactly
                                                    ' AdditionalRecipientID.
                                                    If Len(objInPaymentPermit.InPayment.Header.AdditionalRecipientID1) <= 0 Then
                                                        objInPaymentPermit.InPayment.Header.AdditionalRecipientID1() = xmlB2.InnerText.Trim
                                                    ElseIf Len(objInPaymentPermit.InPayment.Header.AdditionalRecipientID2) <= 0 Then
                                                        objInPaymentPermit.InPayment.Header.AdditionalRecipientID2() = xmlB2.InnerText.Trim
                                                    ElseIf Len(objInPaymentPermit.InPayment.Header.AdditionalRecipientID3) <= 0 Then
                                                        objInPaymentPermit.InPayment.Header.AdditionalRecipientID3() = xmlB2.InnerText.Trim
                                                    End If

                                                Case "cbc:BankerGuaranteeCode"
                                                    objInPaymentPermit.InPayment.Header.BankerGuaranteeCode = xmlB2.InnerText.Trim

                                                Case "cac:CustomsProcedureCodeInformation"
                                                    ' One HeaderCustomsProcedureCode is appended per
                                                    ' node. It is then addressed by intHCPC, which only
                                                    ' matches the new entry if the collection was empty
                                                    ' when the header started, because the counter
                                                    ' begins at 0.
                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes.Add(New HeaderCustomsProcedureCode)
                                                    For Each xmlHeaderRemark As XmlNode In xmlBaseChildIdentifier
                                                        xmlBaseTag = xmlHeaderRemark.Name
                                                        If Not xmlBaseTag = "#text" Then
                                                            ' The key fields and SequenceNumber are written
                                                            ' again for every element child. Writing them
                                                            ' repeatedly gives the same values; the sequence is
                                                            ' the procedure code's position counted from 1.
                                                            objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).JobNumber = strJobNumber
                                                            objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).CRNumber = strCRNumber
                                                            objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).UserID = strUserID
                                                            objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).SequenceNumber = intHCPC + 1

                                                            Select Case xmlBaseTag
                                                                Case "cbc:CustomsProcedureCode"
                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).CustomsProcedureCode = xmlHeaderRemark.InnerText.Trim

                                                                Case "cac:CPCProcessingCode"

                                                                    ' Each cac:CPCProcessingCode adds a child entry
                                                                    ' under the current procedure code, indexed by
                                                                    ' intOpt. The child's SequenceNumber is copied from
                                                                    ' its parent, and AdditionalSequenceNumber numbers
                                                                    ' it within that parent.
                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes.Add(New HeaderCustomsProcessingCode)

                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).JobNumber = strJobNumber
                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).CRNumber = strCRNumber
                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).UserID = strUserID
                                                                    ' For example, if the second procedure code block
                                                                    ' holds two processing codes, both children get
                                                                    ' SequenceNumber 2, with AdditionalSequenceNumber 1
                                                                    ' and 2.
                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).SequenceNumber = objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).SequenceNumber
                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).AdditionalSequenceNumber = intOpt + 1

                                                                    ' Iterating an XmlNode directly walks its
                                                                    ' ChildNodes, so this visits the
                                                                    ' ProcessingCodeOne/Two/Three elements.
                                                                    For Each xmlHeaderRemark1 As XmlNode In xmlHeaderRemark
                                                                        xmlBaseTag = xmlHeaderRemark1.Name
                                                                        If Not xmlBaseTag = "#text" Then

                                                                            Select Case xmlBaseTag

                                                                                Case "cbc:ProcessingCodeOne"
                                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).ProcessingCodeOne = xmlHeaderRemark1.InnerText.Trim
                                                                                Case "cbc:ProcessingCodeTwo"
                                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).ProcessingCodeTwo = xmlHeaderRemark1.InnerText.Trim
                                                                                Case "cbc:ProcessingCodeThree"
                                                                                    objInPaymentPermit.InPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).ProcessingCodeThree = xmlHeaderRemark1.InnerText.Trim
                                                                            End Select
                                                                        End If
                                                                    Next
                                                                    ' Advances to the next processing-code slot inside
                                                                    ' the same procedure code block.
                                                                    intOpt = intOpt + 1

                                                            End Select
                                                        End If
                                                    Next
                                                    ' Moves on to the next procedure code and restarts
                                                    ' the processing-code numbering for it.
                                                    intHCPC = intHCPC + 1
                                                    intOpt = 0

                                                    '16.Date Submitted
                                                Case "cbc:SubmissionDatetime"
                                                    ' The submission time is read as fixed-width digits:
                                                    ' four for the year, then two each for month, day,
                                                    ' hour, minute and second (yyyyMMddHHmmss), and is
                                                    ' marked as local time. A value shorter than 14
                                                    ' characters makes Substring throw, non-digits make
                                                    ' Convert.ToInt32 throw, and an impossible month or
                                                    ' day makes the DateTime constructor throw.
                                                    objInPaymentPermit.InPayment.Header.SubmissionDatetime() = New System.DateTime( _
                                                                                Convert.ToInt32(xmlB2.InnerText.Trim.Substring(0, 4)) _
                                                                                , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(4, 2)) _
                                                                                , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(6, 2)) _
                                                                                , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(8, 2)) _
                                                                                , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(10, 2)) _
                                                                                , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

                                            End Select

                                        Next
                                        ' Both counters are cleared after the header, so the cargo
                                        ' section can reuse intHCPC from 0 as its
                                        ' transport-equipment index.
                                        intOpt = 0
                                        intHCPC = 0

                                        'Section Cargo Info
                                    Case "ipt:Cargo"
                                        ' Cargo children fill the single Cargo object of the
                                        ' InPayment, except cac:TransportEquipment, which appends
                                        ' list entries.
                                        For Each xmlB3 As XmlNode In xmlBaseChild
                                            xmlBaseChildIdentifier = xmlB3.ChildNodes
                                            xmlBaseTag = xmlB3.Name
                                            If Not xmlBaseTag = "#text" Then
                                                Select Case xmlBaseTag

                                                    Case "cbc:CargoPackingType"
                                                        ' Stored as the trimmed text of the whole element.
                                                        objInPaymentPermit.InPayment.Cargo.CargoPackingType = xmlB3.InnerText.Trim

                                                    Case "cac:ReleaseLocation"
                                                        ' Only the location code and the name/address are
                                                        ' taken from the release location; other children
                                                        ' are passed over.
                                                        For Each xmlCargoInfo3 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseTag = xmlCargoInfo3.Name
                                                            Select Case xmlBaseTag
                                                                '55.Release Location Code
                                                                Case "cbc:LocationCode"
                                                                    objInPaymentPermit.InPayment.Cargo.ReleaseLocationCode = xmlCargoInfo3.InnerText.Trim
                                                                Case "cbc:LocationName"
                                                                    '59.Release Location (Address +Warehouse/Port/Airport)
                                                                    objInPaymentPermit.InPayment.Cargo.ReleaseLocationNameAddress = xmlCargoInfo3.InnerText.Trim

                                                            End Select
                                                        Next
                                                        '70.Receipt Location Code
                                                    Case "cac:ReceiptLocation"
                                                        ' Works like the release location, but writes to the
                                                        ' receipt-location fields of Cargo.
                                                        For Each xmlCargoInfo10 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseTag = xmlCargoInfo10.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cbc:LocationCode"
                                                                        objInPaymentPermit.InPayment.Cargo.ReceiptLocationCode = xmlCargoInfo10.InnerText.Trim
                                                                    Case "cbc:LocationName"
                                                                        '178.Receipt Location Code Name
                                                                        objInPaymentPermit.InPayment.Cargo.ReceiptLocationNameAddress = xmlCargoInfo10.InnerText.Trim

                                                                End Select
                                                            End If
                                                        Next
                                                        '72.Storage Location Code
                                                    Case "cac:StorageLocation"
                                                        ' Only cbc:LocationCode is read from the storage
                                                        ' location.
                                                        For Each xmlCargoInfo11 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlCargoInfo11.ChildNodes
                                                            xmlBaseTag = xmlCargoInfo11.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cbc:LocationCode"
                                                                        objInPaymentPermit.InPayment.Cargo.StorageLocationCode = xmlCargoInfo11.InnerText.Trim

                                                                End Select
                                                            End If
                                                        Next

                                                    Case "cac:TransportEquipment"
                                                        ' Equipment entries are capped at 99. intHCPC was
                                                        ' set to 0 after the header, so the first equipment
                                                        ' uses index 0, and CargoTransportEquipments must be
                                                        ' empty on entry for the indexes to line up.
                                                        If intHCPC < 99 Then
                                                            objInPaymentPermit.InPayment.CargoTransportEquipments.Add(New CargoTransportEquipment)
                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).JobNumber = strJobNumber
                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).CRNumber = strCRNumber
                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).UserID = strUserID

                                                            For Each xmlCargoInfo11 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlCargoInfo11.ChildNodes
                                                                xmlBaseTag = xmlCargoInfo11.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:SequenceNumeric"
                                                                            ' The sequence number is taken from the XML rather
                                                                            ' than from the counter. A non-integer value throws
                                                                            ' a FormatException.
                                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).SequenceNumber = Convert.ToInt32(xmlCargoInfo11.InnerText.Trim)
                                                                        Case "cbc:EquipmentID"
                                                                            '96.Container Number
                                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).EquipmentID() = xmlCargoInfo11.InnerText.Trim

                                                                        ' The three code fields are blanked first and then
                                                                        ' refilled, so a short or empty code leaves no value
                                                                        ' from earlier in the slot.
                                                                        Case "cbc:SizeTypeCode"
                                                                            '98.Container Type And 99.Container Size
                                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).SizeTypeCode() = String.Empty
                                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).SizeCode() = String.Empty
                                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).TypeCode() = String.Empty

                                                                            ' Mid is 1-based and returns fewer characters, or
                                                                            ' "", when the text is short. For example, "ABCD"
                                                                            ' gives TypeCode "ABC" and SizeCode "D", while the
                                                                            ' full "ABCD" is kept in SizeTypeCode.
                                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).TypeCode() = Mid(xmlCargoInfo11.InnerText.Trim, 1, 3)
                                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).SizeCode() = Mid(xmlCargoInfo11.InnerText.Trim, 4, 5)

                                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).SizeTypeCode() = xmlCargoInfo11.InnerText.Trim

                                                                        Case "cbc:EquipmentWeightMeasureNumeric"
                                                                            '176.Container Gross Weight (Metric Tonne)
                                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).EquipmentWeightMeasureNumeric() = Convert.ToInt32(xmlCargoInfo11.InnerText.Trim)

                                                                        Case "cac:TransportEquipmentSeal"
                                                                            ' Each cbc:SealID overwrites the single seal field,
                                                                            ' so when several seals are listed only the last one
                                                                            ' is kept.
                                                                            For Each xmlCargoInfo12 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlCargoInfo12.ChildNodes
                                                                                xmlBaseTag = xmlCargoInfo12.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:SealID"
                                                                                            '97.Seal Number
                                                                                            objInPaymentPermit.InPayment.CargoTransportEquipments(intHCPC).TransportEquipmentSealID() = xmlCargoInfo12.InnerText.Trim
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' Moves to the next equipment slot only after this
                                                            ' equipment's children have all been read.
                                                            intHCPC = intHCPC + 1
                                                        End If

                                                        '100.Supply Indicator (Yes/No)
                                                    Case "cbc:SupplyIndicator"
                                                        ' Parsed with the same strict Convert.ToBoolean
                                                        ' rules used for the declaration indicator.
                                                        objInPaymentPermit.InPayment.Cargo.SupplyIndicator() = Convert.ToBoolean(xmlB3.InnerText.Trim)

                                                    ' A date-only value of at least eight digits in
                                                    ' yyyyMMdd form. Any time part after the first eight
                                                    ' characters is ignored.
                                                    Case "cbc:BlanketStartDate"
                                                        '158. Exhibition or Premises
                                                        objInPaymentPermit.InPayment.Cargo.ExhibitionTemporaryImportPeriodStart = New System.DateTime( _
                                                                        Convert.ToInt32(xmlB3.InnerText.Trim.Substring(0, 4)) _
                                                                        , Convert.ToInt32(xmlB3.InnerText.Trim.Substring(4, 2)) _
                                                                        , Convert.ToInt32(xmlB3.InnerText.Trim.Substring(6, 2)))

                                                End Select
                                            End If
                                        Next
                                        ' Cleared so that the item section can later use intHCPC
                                        ' from 0 as its index for CASC products.
                                        intHCPC = 0

                                    Case "ipt:Transport"
                                        ' One Transport is created for each ipt:Transport section
                                        ' and marked with Direction "IN". It is added to
                                        ' Transports inside the cac:InwardTransport case, after
                                        ' that node's children have filled it.
                                        objTransport = New Transport
                                        objTransport.JobNumber = strJobNumber
                                        objTransport.CRNumber = strCRNumber
                                        objTransport.UserID = strUserID
                                        objTransport.Direction = "IN"
                                        For Each xmlDeclarantInfo As XmlNode In xmlBaseChild
                                            xmlBaseChildIdentifier = xmlDeclarantInfo.ChildNodes
                                            xmlBaseTag = xmlDeclarantInfo.Name
                                            If Not xmlBaseTag = "#text" Then
                                                Select Case xmlBaseTag
                                                    'Inbound Transport
                                                    Case "cac:InwardTransport"
                                                        For Each xmlHeaderRemark As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlHeaderRemark.ChildNodes
                                                            xmlBaseTag = xmlHeaderRemark.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    ' Mode, conveyance reference and vessel name come
                                                                    ' from the nested cac:TransportMode; the bill number
                                                                    ' sits directly under cac:TransportMeans.
                                                                    Case "cac:TransportMeans"
                                                                        For Each xmlTransportMeans As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlTransportMeans.ChildNodes
                                                                            xmlBaseTag = xmlTransportMeans.Name
                                                                            ' No "#text" filter at this level. Text nodes match
                                                                            ' no case and are passed over.
                                                                            Select Case xmlBaseTag
                                                                                Case "cac:TransportMode"
                                                                                    For Each xmlTransportMode As XmlNode In xmlBaseChildMeasurement
                                                                                        xmlBaseChildIdentifier2 = xmlTransportMode.ChildNodes
                                                                                        xmlBaseTag = xmlTransportMode.Name

                                                                                        If Not xmlBaseTag = "#text" Then
                                                                                            Select Case xmlBaseTag
                                                                                                Case "cbc:ModeCode"
                                                                                                    '41.Mode of Transport (Inbound / Outbound)
                                                                                                    objTransport.TransportModeCode() = xmlTransportMode.InnerText.Trim
                                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                                    '46.Vessel Voyage/Flight/Wagon/Lorry/Truck
                                                                                                    objTransport.TransportID() = xmlTransportMode.InnerText.Trim
                                                                                                Case "cbc:TransportIdentifier"
                                                                                                    '47.Vessel Name/Aircraft/Train/Vehicle
                                                                                                    objTransport.VesselName() = xmlTransportMode.InnerText.Trim
                                                                                            End Select
                                                                                        End If
                                                                                    Next
                                                                                    '51.MAWB/OUCR/OBL/BL NUMBERS
                                                                                Case "cbc:MAWBOUCROBLNumber"
                                                                                    ' Stores the trimmed text of the whole element.
                                                                                    objTransport.MAWBOUCROBLNumber() = xmlTransportMeans.InnerText.Trim
                                                                            End Select
                                                                        Next

                                                                        '18.Date of Arrival
                                                                    Case "cbc:ArrivalDate"
                                                                        ' The arrival date is read as yyyyMMdd from the
                                                                        ' first eight characters. It has the same exception
                                                                        ' behaviour on short or non-numeric text as the
                                                                        ' other parsed dates.
                                                                        objTransport.ArrivalDate() = New System.DateTime( _
                                                                                                    Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(0, 4)) _
                                                                                                    , Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(4, 2)) _
                                                                                                    , Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(6, 2)))

                                                                        '36.Loading Port
                                                                    Case "cbc:LoadingPort"
                                                                        objTransport.LoadingPort() = xmlHeaderRemark.InnerText.Trim

                                                                End Select
                                                            End If
                                                        Next

                                                        ' Added after the loop, so the entry in the list
                                                        ' already holds every field read from this inward
                                                        ' transport.
                                                        objInPaymentPermit.InPayment.Transports.Add(objTransport)

                                                End Select
                                            End If
                                        Next

                                    ' Each recognised party element creates a new Party object.
                                    ' Its key is built from the job, CR and user values plus a
                                    ' two-letter type code; the same code is also stored in Type.
                                    ' The party is appended to Parties once its children have been
                                    ' read.
                                    Case "ipt:Party"
                                        For Each xmlPON As XmlNode In xmlBaseChild
                                            xmlBaseChildIdentifier = xmlPON.ChildNodes
                                            xmlBaseTag = xmlPON.Name
                                            If Not xmlBaseTag = "#text" Then
                                                Select Case xmlBaseTag
                                                    Case "cac:DeclarantParty"
                                                        ' The constructor receives the job, CR and user
                                                        ' strings joined together with "DT" appended; the
                                                        ' four properties below are then set separately.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "DT")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "DT"

                                                        For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlPON1.ChildNodes
                                                            xmlBaseTag = xmlPON1.Name

                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cac:PersonInformation"

                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name

                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    '14.IC /Company Registration No.
                                                                                    Case "cbc:CodeValue"
                                                                                        objParty.ICNumber = xmlPON2.InnerText.Trim
                                                                                    Case "cbc:Name"
                                                                                        '20.Name of Contact Person
                                                                                        If Len(objParty.Name1) <= 0 Then
                                                                                            If Len(xmlPON2.InnerText.Trim) > 0 Then
                                                                                                objParty.Name1 = xmlPON2.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    ' Read directly under the declarant party, not under
                                                                    ' cac:PersonInformation.
                                                                    Case "cbc:Telephone"
                                                                        '11.Telephone No.
                                                                        objParty.TelephoneNumber = xmlPON1.InnerText.Trim

                                                                End Select
                                                            End If
                                                        Next
                                                        objInPaymentPermit.InPayment.Parties.Add(objParty)

                                                    Case "cac:DeclaringAgentParty"
                                                        ' Same pattern as the declarant, with the type code
                                                        ' "AE". This party reads its identification and name
                                                        ' from cac:PartyIdentification and cac:PartyName.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "AE")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "AE"

                                                        For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlPON1.ChildNodes
                                                            xmlBaseTag = xmlPON1.Name

                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cac:PartyIdentification"

                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name

                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    '16 Declaring Agency CR No.
                                                                                    Case "cbc:ID"
                                                                                        ' Each cbc:ID overwrites PartyCRNumber, so the last
                                                                                        ' one listed is kept.
                                                                                        objParty.PartyCRNumber = xmlPON2.InnerText.Trim

                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    Case "cac:PartyName"
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name

                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    '15.Declaring Agent's Name
                                                                                    Case "cbc:Name"
                                                                                        ' The first cbc:Name goes into PartyName1, cut to 50
                                                                                        ' characters. A later cbc:Name goes into PartyName2:
                                                                                        ' whole if it is 50 characters or shorter, otherwise
                                                                                        ' only its characters 51 to 100.
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName1 = Mid(xmlPON2.InnerText.Trim, 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlPON2.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName2 = Mid(xmlPON2.InnerText.Trim, 51, 50)
                                                                                            Else
                                                                                                objParty.PartyName2 = xmlPON2.InnerText.Trim
                                                                                            End If
                                                                                        End If

                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInPaymentPermit.InPayment.Parties.Add(objParty)

                                                    Case "cac:FreightForwarderParty"
                                                        ' Freight forwarder, type code "FW". It is read the
                                                        ' same way as the declaring agent, with the same
                                                        ' 50-character name handling.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "FW")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "FW"

                                                        For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlPON1.ChildNodes
                                                            xmlBaseTag = xmlPON1.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name

                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    Case "cbc:ID"
                                                                                        '78.Freight Forwarder Business Reg. No.
                                                                                        objParty.PartyCRNumber = xmlPON2.InnerText.Trim

                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    Case "cac:PartyName"
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name
                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    Case "cbc:Name"
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName1 = Mid(xmlPON2.InnerText.Trim, 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlPON2.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName2 = Mid(xmlPON2.InnerText.Trim, 51, 50)
                                                                                            Else
                                                                                                objParty.PartyName2 = xmlPON2.InnerText.Trim
                                                                                            End If
                                                                                        End If

                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInPaymentPermit.InPayment.Parties.Add(objParty)
                                                    Case "cac:InwardCarrierAgentParty"
                                                        ' Inward carrier agent, type code "CG". It uses the
                                                        ' same identification and name handling as the
                                                        ' declaring agent.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "CG")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CG"

                                                        For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlPON1.ChildNodes
                                                            xmlBaseTag = xmlPON1.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name

                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag

                                                                                    Case "cbc:ID"
                                                                                        '79.FN/NRIC
                                                                                        objParty.PartyCRNumber = xmlPON2.InnerText.Trim

                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    Case "cac:PartyName"
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name
                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    Case "cbc:Name"
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName1 = Mid(xmlPON2.InnerText.Trim, 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlPON2.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlPON2.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName2 = Mid(xmlPON2.InnerText.Trim, 51, 50)
                                                                                            Else
                                                                                                objParty.PartyName2 = xmlPON2.InnerText.Trim
                                                                                            End If
                                                                                        End If

                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInPaymentPermit.InPayment.Parties.Add(objParty)
                                                    Case "cac:ImporterParty"
                                                        ' Importer, type code "IM". Its names are cut at 35
                                                        ' characters instead of 50.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "IM")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "IM"

                                                        For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlPON1.ChildNodes
                                                            xmlBaseTag = xmlPON1.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name

                                                                            ' Uses an exact name comparison instead of the
                                                                            ' "#text" filter. Text nodes never equal "cbc:ID",
                                                                            ' so the result is the same.
                                                                            If xmlBaseTag.Equals("cbc:ID") Then
                                                                                objParty.PartyCRNumber = xmlPON2.InnerText.Trim
                                                                            End If
                                                                        Next
                                                                    Case "cac:PartyName"
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name
                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    Case "cbc:Name"
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            ' With the 35-character limit, a 40-character first
                                                                                            ' name stores characters 1 to 35 in PartyName1. A
                                                                                            ' 40-character second name stores only its
                                                                                            ' characters 36 to 40 in PartyName2.
                                                                                            If Len(xmlPON2.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName1 = Mid(xmlPON2.InnerText.Trim, 1, 35)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlPON2.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlPON2.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName2 = Mid(xmlPON2.InnerText.Trim, 36, 35)
                                                                                            Else
                                                                                                objParty.PartyName2 = xmlPON2.InnerText.Trim
                                                                                            End If
                                                                                        End If

                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInPaymentPermit.InPayment.Parties.Add(objParty)


                                                    Case "cac:ClaimantParty"

                                                        ' Claimant, type code "CC". Its name can come from
                                                        ' two places, cac:PartyDetail and
                                                        ' cac:ClaimantInformation.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "CC")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CC"

                                                        For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlPON1.ChildNodes
                                                            xmlBaseTag = xmlPON1.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cac:PartyDetail"
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name

                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    ' Nested one level deeper than for the other
                                                                                    ' parties: cac:PartyDetail holds its own
                                                                                    ' cac:PartyIdentification and cac:PartyName.
                                                                                    Case "cac:PartyIdentification"
                                                                                        For Each xmlCargoInfo14 As XmlNode In xmlBaseChildMeasurement
                                                                                            xmlBaseChildIdentifier2 = xmlCargoInfo14.ChildNodes
                                                                                            xmlBaseTag = xmlCargoInfo14.Name

                                                                                            If xmlBaseTag.Equals("cbc:ID") Then
                                                                                                objParty.PartyCRNumber = xmlCargoInfo14.InnerText.Trim
                                                                                            End If
                                                                                        Next
                                                                                    Case "cac:PartyName"
                                                                                        For Each xmlCargoInfo14 As XmlNode In xmlBaseChildMeasurement
                                                                                            xmlBaseChildIdentifier2 = xmlCargoInfo14.ChildNodes
                                                                                            xmlBaseTag = xmlCargoInfo14.Name
                                                                                            If Not xmlBaseTag = "#text" Then
                                                                                                Select Case xmlBaseTag
                                                                                                    Case "cbc:Name"
                                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                                            If Len(xmlCargoInfo14.InnerText.Trim) > 50 Then
                                                                                                                objParty.PartyName1 = Mid(xmlCargoInfo14.InnerText.Trim, 1, 50)
                                                                                                            Else
                                                                                                                objParty.PartyName1 = xmlCargoInfo14.InnerText.Trim
                                                                                                            End If
                                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                            If Len(xmlCargoInfo14.InnerText.Trim) > 50 Then
                                                                                                                objParty.PartyName2 = Mid(xmlCargoInfo14.InnerText.Trim, 51, 50)
                                                                                                            Else
                                                                                                                objParty.PartyName2 = xmlCargoInfo14.InnerText.Trim
                                                                                                            End If
                                                                                                        End If
                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    Case "cac:ClaimantInformation"
                                                                        For Each xmlCargoInfo14 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlCargoInfo14.ChildNodes
                                                                            xmlBaseTag = xmlCargoInfo14.Name
                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    Case "cbc:CodeValue"
                                                                                        '160. IC/ID NUMBER
                                                                                        objParty.ICNumber = xmlCargoInfo14.InnerText.Trim
                                                                                    Case "cbc:Name"
                                                                                        '159.Name
                                                                                        If Len(objParty.PartyName1) <= 0 AndAlso Len(xmlCargoInfo14.InnerText.Trim) > 0 Then
                                                                                            objParty.PartyName1 = xmlCargoInfo14.InnerText.Trim
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInPaymentPermit.InPayment.Parties.Add(objParty)

                                                End Select
                                            End If
                                        Next

                                    Case "cac:Licence"
                                        ' Each accepted licence is addressed through Count - 1,
                                        ' that is the entry just added. Unlike the counter-indexed
                                        ' lists, this works even if Licences already held entries.
                                        If intLicence < 5 Then
                                            objInPaymentPermit.InPayment.Licences.Add(New Licence)
                                            objInPaymentPermit.InPayment.Licences(objInPaymentPermit.InPayment.Licences.Count - 1).JobNumber = strJobNumber
                                            objInPaymentPermit.InPayment.Licences(objInPaymentPermit.InPayment.Licences.Count - 1).CRNumber = strCRNumber
                                            objInPaymentPermit.InPayment.Licences(objInPaymentPermit.InPayment.Licences.Count - 1).UserID = strUserID
                                            ' InnerText of the whole cac:Licence element joins the
                                            ' text of all its descendants. So a licence with
                                            ' nested children stores their texts run together as
                                            ' one ID.
                                            objInPaymentPermit.InPayment.Licences(objInPaymentPermit.InPayment.Licences.Count - 1).IDNumber = xmlB1.InnerText.Trim
                                            objInPaymentPermit.InPayment.Licences(objInPaymentPermit.InPayment.Licences.Count - 1).SequenceNumber = intLicence + 1
                                        End If

                                        ' Incremented for every cac:Licence, including the ones
                                        ' skipped, so the cap counts licence nodes, not stored
                                        ' licences.
                                        intLicence = intLicence + 1

                                    Case "cac:SupportingDocumentReference"
                                        ' At most 10 supporting documents are kept. Sequence
                                        ' numbers run from 1 in the order of the nodes.
                                        If intSupportingDoc < 10 Then

                                            objSupportingDocRef = New SupportingDocRef
                                            objSupportingDocRef.JobNumber = strJobNumber
                                            objSupportingDocRef.CRNumber = strCRNumber
                                            objSupportingDocRef.UserID = strUserID
                                            objSupportingDocRef.SequenceNumber = intSupportingDoc + 1

                                            For Each xmlSupportingDocument As XmlNode In xmlBaseChild

                                                xmlBaseChildIdentifier = xmlSupportingDocument.ChildNodes
                                                xmlBaseTag = xmlSupportingDocument.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag

                                                        Case "cbc:DocumentID"
                                                            ' The document ID and file name are the only
                                                            ' children read; each later duplicate overwrites the
                                                            ' earlier one.
                                                            objSupportingDocRef.DocumentID = xmlSupportingDocument.InnerText.Trim

                                                            '46.Supporting document reference
                                                        Case "cbc:Filename"
                                                            objSupportingDocRef.FileName = xmlSupportingDocument.InnerText.Trim

                                                    End Select
                                                End If
                                            Next
                                            ' Added after the loop with whatever fields were
                                            ' found; a node with neither child still adds an empty
                                            ' reference.
                                            objInPaymentPermit.InPayment.SupportingDocRefs.Add(objSupportingDocRef)
                                            intSupportingDoc = intSupportingDoc + 1

                                        End If

                                    Case "cac:Invoice"

                                        ' A fresh Invoice is built for each cac:Invoice node. It
                                        ' gets the job, CR and user keys before its children are
                                        ' read.
                                        objInvoice = New Invoice
                                        objInvoice.JobNumber = strJobNumber
                                        objInvoice.CRNumber = strCRNumber
                                        objInvoice.UserID = strUserID

                                        If intInvoice < 20 Then
                                            For Each xmlInvoices As XmlNode In xmlBaseChild
                                                xmlBaseChildIdentifier = xmlInvoices.ChildNodes
                                                xmlBaseTag = xmlInvoices.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag
                                                        Case "cbc:InvoiceNumber"
                                                            objInvoice.InvoiceNumber = xmlInvoices.InnerText.Trim
                                                        Case "cbc:InvoiceDate"
                                                            ' yyyyMMdd date taken from the first eight
                                                            ' characters of the trimmed text.
                                                            objInvoice.InvoiceDate = New System.DateTime( _
                                                            Convert.ToInt32(xmlInvoices.InnerText.Trim.Substring(0, 4)) _
                                                            , Convert.ToInt32(xmlInvoices.InnerText.Trim.Substring(4, 2)) _
                                                            , Convert.ToInt32(xmlInvoices.InnerText.Trim.Substring(6, 2)))

                                                        Case "cac:SupplierManufacturerParty"
                                                            For Each xmlInvoicesSupplier As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlInvoicesSupplier.ChildNodes
                                                                xmlBaseTag = xmlInvoicesSupplier.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:CodeValue"
                                                                            '71.Supplier/Manufacturer JD No
                                                                            objInvoice.SupplierManufacturerCode = xmlInvoicesSupplier.InnerText.Trim
                                                                        Case "cbc:Name"
                                                                            '78.Supplier/Manufacturer Name
                                                                            If Len(objInvoice.SupplierManufacturerName1) <= 0 Then
                                                                                objInvoice.SupplierManufacturerName1 = xmlInvoicesSupplier.InnerText.Trim
                                                                            ElseIf Len(objInvoice.SupplierManufacturerName2) <= 0 Then
                                                                                objInvoice.SupplierManufacturerName2 = xmlInvoicesSupplier.InnerText.Trim
                                                                            End If
                                                                    End Select
                                                                End If
                                                            Next
                                                        Case "cbc:UnitPriceTermValue"
                                                            ' The text of cbc:UnitPriceTermValue is stored in
                                                            ' UnitPriceTermType.
                                                            objInvoice.UnitPriceTermType = xmlInvoices.InnerText.Trim
                                                        Case "cac:TotalInvoiceValue"
                                                            'Amount
                                                            For Each xmlInvoicesBreakDown As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlInvoicesBreakDown.ChildNodes
                                                                xmlBaseTag = xmlInvoicesBreakDown.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:Amount"
                                                                            objInvoice.TotalInvoiceAmount = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                            ' The currency is searched for among all attributes
                                                                            ' by name, so attribute order does not matter here,
                                                                            ' unlike the unitCode checks on items.
                                                                            For Each attributeinvoiceTotal As XmlAttribute In xmlInvoicesBreakDown.Attributes
                                                                                If attributeinvoiceTotal.Name = "currencyID" Then
                                                                                    objInvoice.TotalInvoiceCurrencyCode = attributeinvoiceTotal.Value
                                                                                End If
                                                                            Next
                                                                        Case "cbc:ExchangeRate"
                                                                            objInvoice.TotalInvoiceExchangeRate = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                    End Select
                                                                End If
                                                            Next
                                                        Case "cac:FreightCharge"
                                                            For Each xmlInvoicesBreakDown As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlInvoicesBreakDown.ChildNodes
                                                                xmlBaseTag = xmlInvoicesBreakDown.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:Amount"
                                                                            ' Freight charge: amount with currency, exchange
                                                                            ' rate and percentage, read the same way as the
                                                                            ' total invoice value.
                                                                            objInvoice.FreightChargeAmount = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                            For Each attributeinvoiceTotal As XmlAttribute In xmlInvoicesBreakDown.Attributes

                                                                                If attributeinvoiceTotal.Name = "currencyID" Then
                                                                                    objInvoice.FreightChargeCurrencyCode = attributeinvoiceTotal.Value
                                                                                End If
                                                                            Next
                                                                        Case "cbc:ExchangeRate"
                                                                            objInvoice.FreightChargeExchangeRate = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                        Case "cbc:ChargePercent"
                                                                            objInvoice.FreightChargePercent = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)

                                                                    End Select
                                                                End If
                                                            Next
                                                        Case "cac:InsuranceCharge"
                                                            For Each xmlInvoicesBreakDown As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlInvoicesBreakDown.ChildNodes
                                                                xmlBaseTag = xmlInvoicesBreakDown.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:Amount"
                                                                            ' Insurance charge fields, read the same way as the
                                                                            ' freight charge.
                                                                            objInvoice.InsuranceChargeAmount = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                            For Each attributeinvoiceTotal As XmlAttribute In xmlInvoicesBreakDown.Attributes

                                                                                If attributeinvoiceTotal.Name = "currencyID" Then
                                                                                    objInvoice.InsuranceChargeCurrencyCode = attributeinvoiceTotal.Value
                                                                                End If
                                                                            Next
                                                                        Case "cbc:ExchangeRate"
                                                                            objInvoice.InsuranceChargeExchangeRate = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                        Case "cbc:ChargePercent"
                                                                            objInvoice.InsuranceChargePercent = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)

                                                                    End Select
                                                                End If
                                                            Next
                                                        Case "cac:OtherTaxableCharge"
                                                            For Each xmlInvoicesBreakDown As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlInvoicesBreakDown.ChildNodes
                                                                xmlBaseTag = xmlInvoicesBreakDown.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:Amount"
                                                                            ' Other taxable charge fields, read the same way as
                                                                            ' the freight and insurance charges.
                                                                            objInvoice.OtherTaxableChargeAmount = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                            For Each attributeinvoiceTotal As XmlAttribute In xmlInvoicesBreakDown.Attributes
                                                                                If attributeinvoiceTotal.Name = "currencyID" Then
                                                                                    objInvoice.OtherTaxableChargeCurrencyCode = attributeinvoiceTotal.Value
                                                                                End If
                                                                            Next
                                                                        Case "cbc:ExchangeRate"
                                                                            objInvoice.OtherTaxableChargeExchangeRate = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                        Case "cbc:ChargePercent"
                                                                            objInvoice.OtherTaxableChargePercent = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)

                                                                    End Select
                                                                End If
                                                            Next

                                                    End Select
                                                End If
                                            Next
                                            ' Appended once the node's children have all been
                                            ' read.
                                            objInPaymentPermit.InPayment.Invoices.Add(objInvoice)
                                        End If

                                    Case "ipt:Item"
                                        If intPermitItem < 50 Then
                                            ' The new Item is addressed by intPermitItem. This
                                            ' assumes Items was empty when the method started, so
                                            ' the counter and the list position stay equal.
                                            objInPaymentPermit.InPayment.Items.Add(New Item)
                                            objInPaymentPermit.InPayment.Items(intPermitItem).JobNumber = strJobNumber
                                            objInPaymentPermit.InPayment.Items(intPermitItem).CRNumber = strCRNumber
                                            objInPaymentPermit.InPayment.Items(intPermitItem).UserID = strUserID

                                            For Each xmlItem As XmlNode In xmlBaseChild
                                                xmlBaseChildIdentifier = xmlItem.ChildNodes
                                                xmlBaseTag = xmlItem.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag

                                                        Case "cbc:ItemSequenceNumeric"
                                                            ' The sequence comes from the XML, not from the
                                                            ' counter. ItemNumber on child rows, by contrast, is
                                                            ' taken from intPermitItem + 1.
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).SequenceNumber = Convert.ToInt32(xmlItem.InnerText.Trim)
                                                        Case "cbc:ItemHarmonizedSystemCode"
                                                            '31.Commodity Code (6 Digit HSCode1)
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).HSCode() = xmlItem.InnerText.Trim

                                                        Case "cbc:GoodsDescription"
                                                            '31.Commodity Code Description (Descriptor1)
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions.Add(New ItemDescription)

                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).DescriptionType() = "GDS"
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).JobNumber() = strJobNumber
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).CRNumber() = strCRNumber
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).UserID() = strUserID
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).ItemNumber() = intPermitItem + 1

                                                            ' The slots are filled from one text. For example, a
                                                            ' 120-character description gives Description1 =
                                                            ' characters 1 to 50, Description2 = 51 to 100 and
                                                            ' Description3 = 101 to 120, and leaves the rest
                                                            ' empty.
                                                            If Len(objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description1) <= 0 Then
                                                                ' SequenceNumber is set to the same intDoc + 1 in
                                                                ' each slot block, so it ends up as the
                                                                ' description's position in the item.
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 50 Then
                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description1() = Mid(xmlItem.InnerText.Trim, 1, 50)
                                                                Else
                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description1() = xmlItem.InnerText.Trim
                                                                End If
                                                            End If

                                                            If Len(objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description2) <= 0 Then
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 51 Then
                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description2() = Mid(xmlItem.InnerText.Trim, 51, 50)
                                                                End If
                                                            End If

                                                            If Len(objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description3) <= 0 Then
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 101 Then
                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description3() = Mid(xmlItem.InnerText.Trim, 101, 50)
                                                                End If
                                                            End If

                                                            If Len(objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description4) <= 0 Then
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 151 Then
                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description4() = Mid(xmlItem.InnerText.Trim, 151, 50)
                                                                End If
                                                            End If

                                                            If Len(objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description5) <= 0 Then
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 201 Then
                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description5() = Mid(xmlItem.InnerText.Trim, 201, 50)
                                                                End If
                                                            End If

                                                            If Len(objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description6) <= 0 Then
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 251 Then
                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description6() = Mid(xmlItem.InnerText.Trim, 251, 50)
                                                                End If
                                                            End If

                                                            If Len(objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description7) <= 0 Then
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 301 Then
                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description7() = Mid(xmlItem.InnerText.Trim, 301, 50)
                                                                End If
                                                            End If

                                                            If Len(objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description8) <= 0 Then
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 351 Then
                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description8() = Mid(xmlItem.InnerText.Trim, 351, 50)
                                                                End If
                                                            End If

                                                            If Len(objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description9) <= 0 Then
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 401 Then
                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description9() = Mid(xmlItem.InnerText.Trim, 401, 50)
                                                                End If
                                                            End If

                                                            If Len(objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description10) <= 0 Then
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 451 Then
                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description10() = Mid(xmlItem.InnerText.Trim, 451, 50)
                                                                End If
                                                            End If

                                                            If Len(objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description11) <= 0 Then
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 501 Then
                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description11() = Mid(xmlItem.InnerText.Trim, 501, 50)
                                                                End If
                                                            End If

                                                            ' Moves to the next description slot of the item for
                                                            ' the next cbc:GoodsDescription.
                                                            intDoc = intDoc + 1
                                                        Case "cac:ItemQuantity"
                                                            '34.Statistical Quantity/UOM
                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlItem1.ChildNodes
                                                                xmlBaseTag = xmlItem1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:HarmonizedSystemQuantity"
                                                                            ' Quantities are parsed as Double with
                                                                            ' current-culture rules. The unit is stored only
                                                                            ' when the first attribute is named unitCode; a
                                                                            ' unitCode in any other position is ignored.
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ItemQuantity() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemUOM() = xmlItem1.Attributes(0).Value
                                                                            End If
                                                                        ' Total dutiable and dutiable quantities each keep
                                                                        ' their own value and unit.
                                                                        Case "cbc:TotalDutiableQuantity"
                                                                            '36.Dutiable /Chargeable Weight/UOM
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).TotalDutiableQuantity() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).TotalDutiableUOM() = xmlItem1.Attributes(0).Value
                                                                            End If
                                                                        Case "cbc:DutiableQuantity"
                                                                            '36.Dutiable /Chargeable Weight/UOM
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).DutiableQuantity() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).DutiableUOM() = xmlItem1.Attributes(0).Value
                                                                            End If
                                                                        Case "cbc:AlcoholPercent"
                                                                            ' The alcohol percentage has no unit attribute; only
                                                                            ' the number is stored.
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).AlcoholPercentQuantity = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                    End Select
                                                                End If

                                                            Next

                                                        Case "cbc:OriginCountry"
                                                            '37.Country of Origin (OO)
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).CountryOrigin() = xmlItem.InnerText.Trim
                                                        Case "cac:TransactionValue"
                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlItem1.ChildNodes
                                                                xmlBaseTag = xmlItem1.Name
                                                                ' No "#text" filter here; text nodes match no case
                                                                ' and are passed over.
                                                                Select Case xmlBaseTag
                                                                    Case "cbc:ItemCIFFOBValue"
                                                                        '38.CIF/FOB Value
                                                                        objInPaymentPermit.InPayment.Items(intPermitItem).CIFFOBAmount = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                    Case "cbc:LastSellingPriceValue"
                                                                        '39.Price Details – Last Selling Price
                                                                        objInPaymentPermit.InPayment.Items(intPermitItem).LastSellingPriceAmount = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                    Case "cac:UnitPriceValue"

                                                                        ' Looping over the XmlNode walks its children, so
                                                                        ' the amount and the exchange rate of the unit price
                                                                        ' are read from nested elements.
                                                                        For Each xmlItem1a As XmlNode In xmlItem1
                                                                            xmlBaseTag = xmlItem1a.Name
                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    Case "cbc:Amount"
                                                                                        '41.Statistical Unit Price (currency)
                                                                                        objInPaymentPermit.InPayment.Items(intPermitItem).UnitPriceAmount = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                        If xmlItem1a.Attributes(0).Name = "currencyID" Then
                                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).UnitPriceCurrencyCode = xmlItem1a.Attributes(0).Value
                                                                                        End If
                                                                                    Case "cbc:ExchangeRate"
                                                                                        '42.Statistical Unit Price (Exch.Rate)
                                                                                        objInPaymentPermit.InPayment.Items(intPermitItem).UnitPriceExchangeRate = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    Case "cac:OptionalItemCharge"
                                                                        '43. Dumping Duty Per – Unit (currency) 44.Dumping Duty Per – Unit (Exch.Rates)
                                                                        For Each xmlItem1a As XmlNode In xmlItem1
                                                                            Select Case xmlItem1a.Name
                                                                                Case "cbc:Amount"
                                                                                    ' The optional charge amount and its currency are
                                                                                    ' read in the same way as the unit price amount.
                                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).OptionalItemChargeAmount = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                    If xmlItem1a.Attributes(0).Name = "currencyID" Then
                                                                                        objInPaymentPermit.InPayment.Items(intPermitItem).OptionalItemChargeCurrencyCode = xmlItem1a.Attributes(0).Value
                                                                                    End If
                                                                                Case "cbc:ExchangeRate"
                                                                                    objInPaymentPermit.InPayment.Items(intPermitItem).OptionalItemChargeExchangeRate = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next
                                                        Case "cac:CASCProduct"
                                                            ' At most five CASC products are kept per item,
                                                            ' indexed by intHCPC. That counter was cleared after
                                                            ' the cargo section and is cleared again after each
                                                            ' item.
                                                            If intHCPC < 5 Then
                                                                objItemCASCProduct = New ItemCASCProduct
                                                                objItemCASCProduct.JobNumber() = strJobNumber
                                                                objItemCASCProduct.CRNumber() = strCRNumber
                                                                objItemCASCProduct.UserID = strUserID

                                                                objItemCASCProduct.ItemNumber() = intPermitItem + 1
                                                                ' Sequence numbers are the product's position within
                                                                ' the item. ItemNumber ties the product to the
                                                                ' item's position in the message.
                                                                objItemCASCProduct.SequenceNumber() = intHCPC + 1

                                                                For Each xmlItemHPCPC As XmlNode In xmlBaseChildIdentifier

                                                                    xmlBaseChildDetail = xmlItemHPCPC.ChildNodes
                                                                    xmlBaseTag = xmlItemHPCPC.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:CASCProductCode"
                                                                                '114.Controlled Item Code
                                                                                objItemCASCProduct.CASCProductCode() = xmlItemHPCPC.InnerText.Trim
                                                                            Case "cbc:CASCProductQuantity"
                                                                                '116.Quota Purchased/Import Qty/UOM
                                                                                objItemCASCProduct.CASCProductQuantity() = Convert.ToDouble(xmlItemHPCPC.InnerText.Trim)

                                                                                If xmlItemHPCPC.Attributes.Count > 0 AndAlso xmlItemHPCPC.Attributes(0).Name = "unitCode" Then
                                                                                    objItemCASCProduct.CASCProductUOM() = xmlItemHPCPC.Attributes(0).Value
                                                                                End If

                                                                            Case "cac:AdditionalCASCIdentification"
                                                                                ' Each additional identification is appended to the
                                                                                ' product being built and addressed by intHPCPC.
                                                                                ' That counter starts at 0 for each product, because
                                                                                ' it is cleared when the product is finished.
                                                                                If intHPCPC < 50 Then
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals.Add(New ItemCASCProductAdditional)
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).JobNumber() = strJobNumber
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).CRNumber() = strCRNumber
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).UserID() = strUserID

                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).ItemNumber() = intPermitItem + 1
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).SequenceNumber() = intHCPC + 1
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).AdditionalSequenceNumber() = intHPCPC + 1
                                                                                    ' Copies whatever product code has been read so far.
                                                                                    ' So cbc:CASCProductCode must come before
                                                                                    ' cac:AdditionalCASCIdentification in the node for
                                                                                    ' the code to carry over.
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).CASCProductCode = objItemCASCProduct.CASCProductCode.Trim

                                                                                    For Each xmlItemHPCPC1 As XmlNode In xmlBaseChildDetail

                                                                                        xmlBaseChildMeasurement = xmlItemHPCPC1.ChildNodes
                                                                                        xmlBaseTag = xmlItemHPCPC1.Name
                                                                                        If Not xmlBaseTag = "#text" Then
                                                                                            Select Case xmlBaseTag
                                                                                                Case "cbc:CASCCodeOne"
                                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).CASCCodeOne = xmlItemHPCPC1.InnerText.Trim
                                                                                                Case "cbc:CASCCodeTwo"
                                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).CASCCodeTwo = xmlItemHPCPC1.InnerText.Trim
                                                                                                Case "cbc:CASCCodeThree"
                                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).CASCCodeThree = xmlItemHPCPC1.InnerText.Trim

                                                                                            End Select
                                                                                        End If
                                                                                    Next
                                                                                    intHPCPC = intHPCPC + 1
                                                                                End If

                                                                            Case "cac:EndUseDescription"

                                                                                For Each xmlItemHPCPC1 As XmlNode In xmlBaseChildDetail

                                                                                    xmlBaseTag = xmlItemHPCPC1.Name

                                                                                    ' End-use lines are attached to the most recently
                                                                                    ' added additional identification. Only the first
                                                                                    ' non-empty line is kept in EndUseDescription1.
                                                                                    If xmlBaseTag.Equals("cbc:EndUseLine") Then
                                                                                        If Len(objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC - 1).EndUseDescription1) <= 0 Then
                                                                                            objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC - 1).EndUseDescription1 = xmlItemHPCPC1.InnerText.Trim
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                        End Select
                                                                    End If
                                                                Next

                                                                ' The product is appended only after all its
                                                                ' children have been read. Clearing intHPCPC here
                                                                ' makes the next product number its additional
                                                                ' entries from 1.
                                                                intHPCPC = 0
                                                                intHCPC = intHCPC + 1
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemCASCProducts.Add(objItemCASCProduct)
                                                            End If
                                                        Case "cbc:BrandName"
                                                            '50.Brand Of Cigarette
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).BrandName() = xmlItem.InnerText.Trim

                                                            '51.Model/Type
                                                        Case "cbc:ModelDescription"
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ModelDescription() = xmlItem.InnerText.Trim

                                                        Case "cbc:DangerousGoodsIndicator"
                                                            ' The comparison is exact, so only the lowercase
                                                            ' text "true" sets "Y". Any other value, including
                                                            ' "True", leaves the item's indicator as it was.
                                                            If xmlItem.InnerText.Trim = "true" Then
                                                                objInPaymentPermit.InPayment.Items(intPermitItem).DangerousGoodsIndicator() = "Y"
                                                            End If

                                                        Case "cac:PackingDescription"
                                                            '56/57. Outer (Qty/UOM)
                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseTag = xmlItem1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:OuterPackQuantity"
                                                                            ' Pack quantities are parsed as whole numbers, so
                                                                            ' fractional text raises a FormatException. Each
                                                                            ' quantity keeps its unit only when the first
                                                                            ' attribute is unitCode.
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).OuterPackQuantity = Convert.ToInt32(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).OuterPackUOM() = xmlItem1.Attributes(0).Value
                                                                            End If
                                                                        Case "cbc:InPackQuantity"

                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).InPackQuantity = Convert.ToInt32(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).InPackUOM() = xmlItem1.Attributes(0).Value
                                                                            End If

                                                                        Case "cbc:InnerPackQuantity"
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).InnerPackQuantity = Convert.ToInt32(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).InnerPackUOM() = xmlItem1.Attributes(0).Value
                                                                            End If

                                                                        Case "cbc:InmostPackQuantity"
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).InmostPackQuantity = Convert.ToInt32(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).InmostPackUOM() = xmlItem1.Attributes(0).Value
                                                                            End If

                                                                    End Select
                                                                End If
                                                            Next

                                                        Case "cac:ShippingMarksInformation"
                                                            ' The limit of 31 is checked once per
                                                            ' cac:ShippingMarksInformation node. Each
                                                            ' cbc:ShippingMarks child then appends a row,
                                                            ' numbered from 1 within the item.
                                                            If intSOC < 31 Then
                                                                For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseTag = xmlItem1.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:ShippingMarks"
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemMarksAndNumbers.Add(New ItemMarksAndNumbers)
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).JobNumber = strJobNumber
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).CRNumber = strCRNumber
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).UserID = strUserID
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).ItemNumber = intPermitItem + 1
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).SequenceNumber = intSOC + 1
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).MarksAndNumbers = xmlItem1.InnerText.Trim
                                                                                intSOC = intSOC + 1

                                                                        End Select
                                                                    End If

                                                                Next

                                                            End If

                                                        Case "cac:LotIdentification"

                                                            ' No "#text" filter here; current lot, previous lot
                                                            ' and marking are copied as trimmed strings.
                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseTag = xmlItem1.Name
                                                                Select Case xmlBaseTag
                                                                    Case "cbc:CurrentLotNumber"
                                                                        objInPaymentPermit.InPayment.Items(intPermitItem).CurrentLotNumber = xmlItem1.InnerText.Trim
                                                                    Case "cbc:PreviousLotNumber"
                                                                        objInPaymentPermit.InPayment.Items(intPermitItem).PreviousLotNumber = xmlItem1.InnerText.Trim

                                                                    Case "cbc:Marking"
                                                                        objInPaymentPermit.InPayment.Items(intPermitItem).Marking = xmlItem1.InnerText.Trim
                                                                End Select
                                                            Next

                                                        Case "cbc:InHAWBHUCRHBLNumber"
                                                            ' The inward house bill number is stored as-is; the
                                                            ' outward one below is handled the same way.
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).InHAWBHUCRHBLNumber = xmlItem.InnerText.Trim

                                                        Case "cbc:OutHAWBHUCRHBLNumber"
                                                            '57.HAWB/HUCR/House BL Number(Out)
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).OutHAWBHUCRHBLNumber = xmlItem.InnerText.Trim

                                                        Case "cbc:ItemInvoiceNumber"
                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ItemInvoiceNumber() = xmlItem.InnerText.Trim

                                                        Case "cac:MotorVehicle"

                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlItem1.ChildNodes
                                                                xmlBaseTag = xmlItem1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:EngineCapacity"
                                                                            '63.Engine Capacity (cc)
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).EngineCapacityValue = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInPaymentPermit.InPayment.Items(intPermitItem).EngineCapacityCode = xmlItem1.Attributes(0).Value
                                                                            End If

                                                                            '69.Original/First Registration Date
                                                                        Case "cbc:OriginalRegistrationDate"
                                                                            ' Registration date parsed as yyyyMMdd from the
                                                                            ' first eight characters.
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).OriginalRegistrationDate() = New System.DateTime( _
                                                                                                                    Convert.ToInt32(xmlItem1.InnerText.Trim.Substring(0, 4)) _
                                                                                                                    , Convert.ToInt32(xmlItem1.InnerText.Trim.Substring(4, 2)) _
                                                                                                                    , Convert.ToInt32(xmlItem1.InnerText.Trim.Substring(6, 2)))
                                                                    End Select
                                                                End If
                                                            Next

                                                        Case "cac:Tariff"

                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlItem1.ChildNodes
                                                                xmlBaseTag = xmlItem1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:PreferentialCode"
                                                                            '35. Preferential Code
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).PreferentialCode() = xmlItem1.InnerText.Trim

                                                                        Case "cac:GoodsAndServicesTax"

                                                                            For Each xmlItem1a As XmlNode In xmlBaseChildDetail

                                                                                xmlBaseTag = xmlItem1a.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:GoodsAndServicesTaxPercent"
                                                                                            '49. GST Of Charges (%)
                                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).GoodsServicesTaxPercent = Convert.ToInt32(xmlItem1a.InnerText.Trim)

                                                                                        Case "cbc:GoodsAndServicesTaxAmount"
                                                                                            '50.Amount Of GST Charges (RM)
                                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).GoodsServicesTaxAmount = Convert.ToDouble(xmlItem1a.InnerText.Trim)

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:ExciseDuty"

                                                                            For Each xmlItem1a As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseTag = xmlItem1a.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:DutyRate"
                                                                                            '45. Excise Duty (Rate)
                                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ExciseDutyRateValue() = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                        Case "cbc:DutyRateUnit"
                                                                                            '46.Excise Duty (UOM)
                                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ExciseDutyRateUOM() = xmlItem1a.InnerText.Trim
                                                                                        Case "cbc:DutyAmount"
                                                                                            '47.Amount of Excise Duty (Rm)
                                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ExciseDutyRateAmount() = Convert.ToDouble(xmlItem1a.InnerText.Trim)

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:CustomsDuty"

                                                                            For Each xmlItem1a As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseTag = xmlItem1a.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:DutyRate"
                                                                                            '43. Customs Duty (Rate)
                                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).CustomsDutyRateValue() = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                        Case "cbc:DutyRateUnit"
                                                                                            '44.Customs Duty (UOM)
                                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).CustomsDutyRateUOM() = xmlItem1a.InnerText.Trim
                                                                                        Case "cbc:DutyAmount"
                                                                                            '45.Amount of Customs Duty (Rm)
                                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).CustomsDutyRateAmount() = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:OtherTax"

                                                                            For Each xmlItem1a As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseTag = xmlItem1a.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:DutyRate"
                                                                                            '47. Import Duty (Rate)
                                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).OtherTaxRateValue() = Convert.ToDouble(xmlItem1a.InnerText.Trim)

                                                                                        Case "cbc:DutyRateUnit"
                                                                                            '48. Import Duty (UOM) TAX
                                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).OtherTaxRateUOM() = xmlItem1a.InnerText.Trim

                                                                                        Case "cbc:DutyAmount"
                                                                                            '49. Amount of Import Duty (Rm)
                                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).OtherTaxAmount() = Convert.ToDouble(xmlItem1a.InnerText.Trim)

                                                                                    End Select
                                                                                End If
                                                                            Next

                                                                    End Select
                                                                End If
                                                            Next

                                                        Case "cac:TariffRefund"
                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseTag = xmlItem1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:GoodsAndServicesTaxRefundAmount"
                                                                            ' Each refund amount is a direct child of
                                                                            ' cac:TariffRefund and is parsed as Double.
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).GoodsServicesTaxRefundAmount() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                        Case "cbc:ExciseDutyRefundAmount"
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).ExciseDutyRefundAmount() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                        Case "cbc:CustomsDutyRefundAmount"
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).CustomsDutyRefundAmount() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                        Case "cbc:OtherTaxRefundAmount"
                                                                            objInPaymentPermit.InPayment.Items(intPermitItem).OtherTaxRefundAmount() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                    End Select
                                                                End If
                                                            Next
                                                    End Select
                                                End If
                                            Next

                                            '2.Loop for CASC Products
                                            intHCPC = 0
                                            '3.Loop for Additional CASC Id
                                            intHPCPC = 0
                                            '4.Loop for Shipping Mark
                                            intSOC = 0
                                            '5. Loop for Item Description
                                            intDoc = 0

                                            ' Advances the item index only for accepted items;
                                            ' skipped items beyond 50 leave it at 50.
                                            intPermitItem = intPermitItem + 1
                                        End If

                                    ' The summary fills the single Summary object, with totals,
                                    ' pack counts, weights and tariff totals as given in the XML.
                                    ' Nothing here is checked against the items read earlier.
                                    Case "ipt:Summary"
                                        For Each xmlDeclarantInfo15 As XmlNode In xmlBaseChild
                                            xmlBaseChildIdentifier = xmlDeclarantInfo15.ChildNodes

                                            xmlBaseTag = xmlDeclarantInfo15.Name
                                            If Not xmlBaseTag = "#text" Then
                                                Select Case xmlBaseTag
                                                    Case "cbc:NumberOfItems"
                                                        ' Convert.ToInt32 requires a whole number here; the
                                                        ' totals below are parsed as Double.
                                                        objInPaymentPermit.InPayment.Summary.NumberOfItems() = Convert.ToInt32(xmlDeclarantInfo15.InnerText.Trim)
                                                    Case "cbc:TotalCIFFOBValue"
                                                        objInPaymentPermit.InPayment.Summary.TotalCIFFOBAmount() = Convert.ToDouble(xmlDeclarantInfo15.InnerText.Trim)

                                                    Case "cbc:TotalOuterPack"
                                                        objInPaymentPermit.InPayment.Summary.TotalOuterPackValue() = Convert.ToDouble(xmlDeclarantInfo15.InnerText.Trim)
                                                        ' As with the item quantities, the unit is stored
                                                        ' only when unitCode is the first attribute.
                                                        If xmlDeclarantInfo15.Attributes.Count > 0 AndAlso xmlDeclarantInfo15.Attributes(0).Name = "unitCode" Then
                                                            objInPaymentPermit.InPayment.Summary.TotalOuterPackUOM() = xmlDeclarantInfo15.Attributes(0).Value
                                                        End If

                                                    Case "cbc:TotalGrossWeight"
                                                        '120.Individual Total Gross Weight
                                                        objInPaymentPermit.InPayment.Summary.TotalGrossWeightValue() = Convert.ToDouble(xmlDeclarantInfo15.InnerText.Trim)

                                                        If xmlDeclarantInfo15.Attributes.Count > 0 AndAlso xmlDeclarantInfo15.Attributes(0).Name = "unitCode" Then
                                                            objInPaymentPermit.InPayment.Summary.TotalGrossWeightUOM() = xmlDeclarantInfo15.Attributes(0).Value
                                                        End If

                                                    Case "cac:TotalTariff"
                                                        For Each xmlDeclarantInfo15a As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseTag = xmlDeclarantInfo15a.Name
                                                            If Not xmlBaseTag = "#text" Then

                                                                Select Case xmlBaseTag
                                                                    Case "cbc:TotalGoodsAndServicesTaxAmount"
                                                                        '74.Total GST Charges (Rm)
                                                                        objInPaymentPermit.InPayment.Summary.TotalGoodsServicesTaxAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)

                                                                    Case "cbc:TotalExciseDutyAmount"
                                                                        '71.Excise Duty (Rm)
                                                                        objInPaymentPermit.InPayment.Summary.TotalExciseDutyAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)

                                                                    Case "cbc:TotalCustomsDutyAmount"
                                                                        '72.Customs Duty (Rm)
                                                                        objInPaymentPermit.InPayment.Summary.TotalCustomsDutyAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)

                                                                    Case "cbc:TotalOtherTaxAmount"
                                                                        '73.Other Charge (Rm)
                                                                        objInPaymentPermit.InPayment.Summary.TotalOtherTaxAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)
                                                                    Case "cbc:TotalAmountPayable"
                                                                        '182.Amount Payable (Rm)
                                                                        objInPaymentPermit.InPayment.Summary.TotalAmountPayable() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)
                                                                End Select
                                                            End If
                                                        Next

                                                    Case "cac:TotalTariffRefund"
                                                        For Each xmlDeclarantInfo15a As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseTag = xmlDeclarantInfo15a.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cbc:TotalGoodsAndServicesTaxRefundAmount"
                                                                        ' Refund totals are read in the same way as the
                                                                        ' tariff totals.
                                                                        objInPaymentPermit.InPayment.Summary.TotalGoodsServicesTaxRefundAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)
                                                                    Case "cbc:TotalExciseDutyRefundAmount"
                                                                        objInPaymentPermit.InPayment.Summary.TotalExciseDutyRefundAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)
                                                                    Case "cbc:TotalCustomsDutyRefundAmount"
                                                                        objInPaymentPermit.InPayment.Summary.TotalCustomsDutyRefundAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)
                                                                    Case "cbc:TotalOtherTaxRefundAmount"
                                                                        objInPaymentPermit.InPayment.Summary.TotalOtherTaxRefundAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)
                                                                End Select
                                                            End If
                                                        Next
                                                End Select
                                            End If
                                        Next
                                End Select
                            End If
                        Next

                        ' Clears the counters after the declaration so that the permit branch,
                        ' whether it comes later or in another call, starts its condition
                        ' numbering at 0.
                        intHCPC = 0
                        intPermitCondition = 0
                        intInvoice = 0
                        intPermitItem = 0

                    Case "cac:Permit"
                        ' Both condition collections are replaced before the permit's children are
                        ' read. Any conditions already on the object are dropped, and the
                        ' counter-based indexes below start at 0 in an empty collection.
                        objInPaymentPermit.Permit.SCApprovalConditions = New PermitApprovalConditions(strJobNumber, strCRNumber, strUserID, "SCA", False)
                        objInPaymentPermit.Permit.CAApprovalConditions = New PermitApprovalConditions(strJobNumber, strCRNumber, strUserID, "CAA", False)

                        For Each xmlPermit As XmlNode In xmlBaseList
                            xmlBaseChild = xmlPermit.ChildNodes
                            xmlBaseTag = xmlPermit.Name
                            If Not xmlBaseTag = "#text" Then
                                Select Case xmlBaseTag
                                    Case "cbc:PermitNumber"
                                        objInPaymentPermit.Permit.PermitNumber = xmlPermit.InnerText.Trim

                                    Case "cbc:CertificateNumber"
                                        objInPaymentPermit.Permit.CertificateNumber = xmlPermit.InnerText.Trim
                                    Case "cbc:OriginalApprovalDatetime"

                                        ' Full timestamp parsed from 14 fixed-width digits
                                        ' (yyyyMMddHHmmss) as local time, the same way as the
                                        ' submission time.
                                        objInPaymentPermit.Permit.OriginalApprovalDate() = New System.DateTime( _
                                                  Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(0, 4)) _
                                                , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(4, 2)) _
                                                , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(6, 2)) _
                                                , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(8, 2)) _
                                                , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(10, 2)) _
                                                , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    Case "cac:PermitValidityPeriod"
                                        For Each xmlPermit1 As XmlNode In xmlBaseChild
                                            xmlBaseTag = xmlPermit1.Name
                                            If Not xmlBaseTag = "#text" Then
                                                Select Case xmlBaseTag
                                                    Case "cbc:StartDate"
                                                        ' Start and end dates are read from the first eight
                                                        ' digits, yyyyMMdd, of each child of
                                                        ' cac:PermitValidityPeriod.
                                                        objInPaymentPermit.Permit.PermitValidityStartDate() = New System.DateTime( _
                                                            Convert.ToInt32(xmlPermit1.InnerText.Trim.Substring(0, 4)) _
                                                            , Convert.ToInt32(xmlPermit1.InnerText.Trim.Substring(4, 2)) _
                                                            , Convert.ToInt32(xmlPermit1.InnerText.Trim.Substring(6, 2)))
                                                    Case "cbc:EndDate"
                                                        objInPaymentPermit.Permit.PermitValidityEndDate() = New System.DateTime( _
                                                        Convert.ToInt32(xmlPermit1.InnerText.Trim.Substring(0, 4)) _
                                                        , Convert.ToInt32(xmlPermit1.InnerText.Trim.Substring(4, 2)) _
                                                        , Convert.ToInt32(xmlPermit1.InnerText.Trim.Substring(6, 2)))
                                                End Select
                                            End If
                                        Next

                                    Case "cbc:CAApprovalDatetime"
                                        ' CA approval timestamp, parsed from the same 14-digit
                                        ' layout.
                                        objInPaymentPermit.Permit.CAApprovalDateTime() = New System.DateTime( _
                                        Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(0, 4)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(4, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(6, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(8, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(10, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    Case "cbc:PermitApprovalDatetime"
                                        ' The permit approval time is stored twice: once as a full
                                        ' timestamp, and once below as a date-only value built
                                        ' from the first eight digits of the same text.
                                        objInPaymentPermit.Permit.PermitApprovalDateTime() = New System.DateTime( _
                                        Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(0, 4)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(4, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(6, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(8, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(10, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

                                        objInPaymentPermit.Permit.PermitApprovalDate() = New System.DateTime( _
                                            Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(0, 4)) _
                                            , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(4, 2)) _
                                            , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(6, 2)))
                                    Case "cac:CAApprovalCondition"
                                        ' CA conditions use intHCPC as their index, with a limit
                                        ' of 20. That counter is 0 here, because it is cleared
                                        ' after each top-level node and after the declaration.
                                        If intHCPC < 20 Then
                                            objInPaymentPermit.Permit.CAApprovalConditions.Add(New PermitApprovalCondition)
                                            objInPaymentPermit.Permit.CAApprovalConditions(intHCPC).JobNumber = strJobNumber
                                            objInPaymentPermit.Permit.CAApprovalConditions(intHCPC).CRNumber = strCRNumber
                                            objInPaymentPermit.Permit.CAApprovalConditions(intHCPC).UserID = strUserID
                                            ' Sequence numbers follow document order from 1, so
                                            ' the third cac:CAApprovalCondition gets 3.
                                            objInPaymentPermit.Permit.CAApprovalConditions(intHCPC).SequenceNumber = intHCPC + 1

                                            For Each xmlPermit1 As XmlNode In xmlBaseChild
                                                xmlBaseTag = xmlPermit1.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag
                                                        Case "cbc:AgencyCode"
                                                            objInPaymentPermit.Permit.CAApprovalConditions(intHCPC).AgencyCode() = xmlPermit1.InnerText.Trim

                                                        Case "cbc:ConditionCode"
                                                            objInPaymentPermit.Permit.CAApprovalConditions(intHCPC).ConditionCode() = xmlPermit1.InnerText.Trim

                                                        Case "cbc:ConditionDescription"
                                                            ' Descriptions longer than 512 characters are passed
                                                            ' through RemoveExtraSpaces. Shorter ones are stored
                                                            ' exactly as found, without Trim, unlike most fields
                                                            ' in this method.
                                                            If Len(xmlPermit1.InnerText) > 512 Then
                                                                objInPaymentPermit.Permit.CAApprovalConditions(intHCPC).ConditionCodeDescription1() = RemoveExtraSpaces(xmlPermit1.InnerText)
                                                            Else
                                                                objInPaymentPermit.Permit.CAApprovalConditions(intHCPC).ConditionCodeDescription1() = xmlPermit1.InnerText
                                                            End If
                                                    End Select
                                                End If
                                            Next

                                            intHCPC = intHCPC + 1
                                        End If

                                    Case "cac:SCApprovalCondition"
                                        ' SC conditions keep their own counter, so the CA and SC
                                        ' lists are numbered separately, each from 1 and each up
                                        ' to 20.
                                        If intPermitCondition < 20 Then
                                            objInPaymentPermit.Permit.SCApprovalConditions.Add(New PermitApprovalCondition)
                                            objInPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).JobNumber = strJobNumber
                                            objInPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).CRNumber = strCRNumber
                                            objInPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).UserID = strUserID
                                            objInPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).SequenceNumber = intPermitCondition + 1

                                            For Each xmlPermit1 As XmlNode In xmlBaseChild
                                                xmlBaseTag = xmlPermit1.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag
                                                        Case "cbc:AgencyCode"
                                                            objInPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).AgencyCode() = xmlPermit1.InnerText.Trim
                                                        Case "cbc:ConditionCode"
                                                            objInPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).ConditionCode() = xmlPermit1.InnerText.Trim
                                                        Case "cbc:ConditionDescription"
                                                            ' Same length rule as for the CA conditions: over
                                                            ' 512 characters goes through RemoveExtraSpaces,
                                                            ' anything shorter is stored untrimmed.
                                                            If Len(xmlPermit1.InnerText) > 512 Then
                                                                objInPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).ConditionCodeDescription1() = RemoveExtraSpaces(xmlPermit1.InnerText)
                                                            Else
                                                                objInPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).ConditionCodeDescription1() = xmlPermit1.InnerText
                                                            End If
                                                    End Select
                                                End If
                                            Next
                                            intPermitCondition = intPermitCondition + 1
                                        End If

                                End Select
                            End If
                        Next
                End Select
                ' Cleared after every top-level node so that the next ipt:Declaration or
                ' cac:Permit starts its indexes at 0.
                intHCPC = 0
                intPermitCondition = 0
            End If
        Next

        'update message status here to R
        CheckAndClearStatusMessage(strJobNumber, strCRNumber, strUserID)
        ' Runs only after the whole node list has been read and CheckAndClearStatusMessage has run
        ' for the same job, CR and user. So the permit object is complete when its message type is
        ' updated.
        objInPaymentPermit.Update_MessageType()

        ' A separate TradeNetMessage is built for the same keys. Its MessageType is set to
        ' "IPTPMT" before LoadRecord, and the loaded record is then changed and saved.
        objTradeNetMessage = New TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        objTradeNetMessage.MessageType = "IPTPMT"
        objTradeNetMessage.LoadRecord()

        Dim dt1 As DateTime = objTradeNetMessage.DateSubmitted

        objTradeNetMessage.DateSubmitted = dt1
        ' The stored message is updated: permit print indicator set, received time set to the
        ' local clock, and status "R", written back by Update.
        objTradeNetMessage.PermitPrintIndicator = True
        objTradeNetMessage.DateReceived = DateTime.Now

        objTradeNetMessage.MessageStatus = "R"
        objTradeNetMessage.Update()

        ' The header record for the same keys and message type is loaded and saved back through
        ' Update. This code makes no changes to it in between.
        Dim objTradeNetHeaderMessage As New Header(strJobNumber, strCRNumber, strUserID, True)
        objTradeNetHeaderMessage.MessageType = "IPTPMT"
        objTradeNetHeaderMessage.LoadRecord()

        objTradeNetHeaderMessage.Update()

        ' One audit entry under "Communication - In-Tray", recording the job number and the IPTPMT
        ' message type.
        Dim reports As New CalnoRix.Reports.Reports
        reports.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " & strJobNumber & "/" & "IPTPMT")
        reports = Nothing

        ' Passes the received interchange number from the saved message, the code "0" with
        ' "Success", the permit number, and the approval and validity dates. The dates are turned
        ' into text with CStr, which formats a DateTime according to the current culture.
        UpdatetPermitStatus(objTradeNetMessage.ReceivedInterchangeNumber, "0", "Success", objInPaymentPermit.Permit.PermitNumber, CStr(objInPaymentPermit.Permit.PermitApprovalDateTime) _
                             , CStr(objInPaymentPermit.Permit.PermitValidityStartDate), CStr(objInPaymentPermit.Permit.PermitValidityEndDate))

        ' Returns the message object as updated above, with status "R" and the received time set,
        ' not a fresh read from storage.
        Return objTradeNetMessage

    End Function

End Class
