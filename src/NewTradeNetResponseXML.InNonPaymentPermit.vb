Imports System.Xml
Imports TradEPermit.UC
Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Fills objInNonPaymentPermit in place from the top-level nodes in xmlBase2, then records the
    ''' reply as received and returns the reloaded INPPMT message. Only inp:Declaration and
    ''' cac:Permit nodes are read, and any other top-level node is walked past without effect.
    ''' Nothing in this method catches exceptions. A malformed number, boolean or date therefore
    ''' throws out of it with the permit only partly filled, before the message status, header,
    ''' audit trail and permit status are touched. Most child lists are addressed by local counters,
    ''' so those lists are expected to hold no entries on entry.
    ''' </summary>
    Private Shared Function saveInNonPaymentPermit(ByRef objInNonPaymentPermit As TradEPermit.UC.InNonPaymentPermit, ByVal strUserID As String _
                                               , ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strRecipientID As String _
                                               , ByVal xmlBase2 As System.Xml.XmlNodeList) As TradEPermit.UC.TradeNetMessage

        ' intPermitItem is both the cap counter for items and the index into Items for the item
        ' being filled. It is reset when the declaration ends.
        Dim intPermitItem As Int32 = 0
        ' intOpt numbers the header remarks and, separately, the processing codes under one
        ' customs procedure code. Each use resets it to zero when done.
        Dim intOpt As Int32 = 0
        ' intSOC indexes shipping marks within the current item and is reset after each item.
        Dim intSOC As Int32 = 0
        ' intDoc indexes goods descriptions within the current item and is reset after each item.
        Dim intDoc As Int32 = 0
        Dim intInvoice As Int32 = 0
        ' intSupportingDoc caps supporting documents at ten and supplies their 1-based sequence
        ' numbers.
        Dim intSupportingDoc As Int32 = 0
        ' intPermitCondition indexes SC approval conditions. It is reset after the declaration and
        ' after each top-level node, so each cac:Permit numbers its conditions from 1.
        Dim intPermitCondition As Int32 = 0

        ' intHCPC is shared by four unrelated lists: header customs procedure codes, cargo
        ' transport equipment, CASC products within one item, and CA approval conditions. Each use
        ' relies on it being zero when that section begins. That is why it is reset after the
        ' header, after the cargo section, after each item, after the declaration and after each
        ' top-level node. Reusing it elsewhere means adding a reset of the same kind.
        Dim intHCPC As Int32 = 0
        ' intHPCPC indexes the additional CASC identifications inside one CASC product and is
        ' reset to zero as each product closes.
        Dim intHPCPC As Int32 = 0
        ' intLicence starts at 1, not 0, so the cap of 5 further down admits at most four
        ' licences.
        Dim intLicence As Int32 = 1

        ' A new HeaderRemarks is created for each cbc:FreeText before it is filled and added. Rows
        ' already in HeaderRemarks therefore never change when later remarks are read, even though
        ' this one variable is reused for all of them.
        Dim objHdrRemarks As HeaderRemarks
        ' Holds the invoice being built for the current cac:Invoice element. It is replaced with a
        ' new Invoice at every such element, so each entry appended to Invoices is a separate
        ' object.
        Dim objInvoice As Invoice

        ' Holds the CASC product being read. It is filled from all of its children first and only
        ' then appended to the current item's ItemCASCProducts, so a product cut off by an
        ' exception never reaches the list.
        Dim objItemCASCProduct As ItemCASCProduct
        ' One variable serves every party type. Each party case assigns a new Party before filling
        ' it, so the object appended at the end of one case is not touched by the next case.
        Dim objParty As Party
        ' Created once for each accepted cac:SupportingDocumentReference and appended after its
        ' children are read.
        Dim objSupportingDocRef As SupportingDocRef

        ' Assigned only after the whole node list has been walked. It holds the reloaded message
        ' record that the method returns.
        Dim objTradeNetMessage As TradeNetMessage
        ' Shared by the inward and outward branches of one inp:Transport. Each branch appends the
        ' object it has just filled, so Transports gets one row for each of those transport
        ' elements met.
        Dim objTransport As Transport

        ' Reassigned at every nesting depth. A Select Case evaluates its expression once on entry,
        ' so an inner loop that overwrites this variable does not change which case the outer
        ' block is running.
        Dim xmlBaseTag As String
        ' Children of the current top-level node. Both the inp:Declaration branch and the
        ' cac:Permit branch walk this list.
        Dim xmlBaseList As XmlNodeList
        ' This and the lists below are scratch lists, one per nesting depth, reassigned at the top
        ' of each loop pass. No value in them carries over from one element to the next.
        Dim xmlBaseChild As XmlNodeList
        Dim xmlBaseChildDetail As XmlNodeList
        Dim xmlBaseChildMeasurement As XmlNodeList
        Dim xmlBaseChildIdentifier As XmlNodeList
        Dim xmlBaseChildIdentifier2 As XmlNodeList


        'Declaration Info
        For Each xmlB As XmlNode In xmlBase2

            ' Taken for every node, text nodes included. For a text node the list has no entries.
            xmlBaseList = xmlB.ChildNodes
            ' Every node has a non-empty Name, "#text" included, so this test lets all nodes
            ' through. Text nodes then match no case.
            If xmlB.Name.Length > 0 Then
                xmlBaseTag = xmlB.Name
                ' Tags are compared with XmlNode.Name, which includes the prefix. The reply must
                ' therefore use these exact prefixes (inp, cac, cbc), and the same element under
                ' another prefix is passed over. Text and comment nodes also reach these Select
                ' Case blocks and fall through, because no case matches their names.
                Select Case xmlBaseTag
                    'Declaration
                    Case "inp:Declaration"
                        ' Walks the sections of the declaration. Sections may come in any order,
                        ' but the shared counters are reset between them.
                        For Each xmlB1 As XmlNode In xmlBaseList
                            ' Children of the current section. Each section case below walks this
                            ' list, or reads the section's own text as with cac:Licence.
                            xmlBaseChild = xmlB1.ChildNodes
                            xmlBaseTag = xmlB1.Name
                            ' Whitespace between elements arrives as "#text" nodes and is skipped
                            ' here.
                            If Not xmlBaseTag = "#text" Then
                                Select Case xmlBaseTag
                                    'Section Header
                                    Case "inp:Header"
                                        ' Each header child is handled on its own. Repeated
                                        ' single-value elements simply overwrite earlier values.
                                        For Each xmlB2 As XmlNode In xmlBaseChild
                                            ' Children of the current header element. Only the
                                            ' cases with nested content read it:
                                            ' cac:UniqueReferenceNumber, cac:Remarks and
                                            ' cac:CustomsProcedureCodeInformation.
                                            xmlBaseChildIdentifier = xmlB2.ChildNodes
                                            xmlBaseTag = xmlB2.Name

                                            ' DeclarantID is overwritten with strRecipientID for
                                            ' every child of the header, before the tag is
                                            ' examined. Because of this, the IssuingAuthorityID
                                            ' branch below can only fire when strRecipientID is
                                            ' empty.
                                            objInNonPaymentPermit.InNonPayment.Header.DeclarantID() = strRecipientID

                                            Select Case xmlBaseTag
                                                '22.Customs Reference Number
                                                Case "cbc:MessageReference"
                                                    ' Plain header elements like this one take the
                                                    ' element's full text, trimmed at both ends. A
                                                    ' repeated element replaces the earlier value.
                                                    objInNonPaymentPermit.InNonPayment.Header.MessageReference() = xmlB2.InnerText.Trim
                                                Case "cac:UniqueReferenceNumber"
                                                    ' This loop has no text-node filter. Whitespace
                                                    ' nodes between the UCR children reach the Select
                                                    ' Case and match no case.
                                                    For Each xmlHeader As XmlNode In xmlBaseChildIdentifier
                                                        xmlBaseTag = xmlHeader.Name
                                                        Select Case xmlBaseTag
                                                            Case "cbc:ID"
                                                                ' A repeated cbc:ID inside cac:UniqueReferenceNumber
                                                                ' overwrites the earlier one, so the last one in
                                                                ' document order is kept.
                                                                objInNonPaymentPermit.InNonPayment.Header.UCRID() = xmlHeader.InnerText.Trim
                                                            Case "cbc:Date"
                                                                ' The UCR date is assigned the trimmed text
                                                                ' directly, without the positional year, month and
                                                                ' day reading that cbc:SubmissionDatetime goes
                                                                ' through below.
                                                                objInNonPaymentPermit.InNonPayment.Header.UCRDate() = xmlHeader.InnerText.Trim
                                                            Case "cbc:SequenceNumeric"
                                                                ' The sequence is assigned the trimmed text directly
                                                                ' as well, with no explicit numeric conversion in
                                                                ' this method.
                                                                objInNonPaymentPermit.InNonPayment.Header.UCRSequence() = xmlHeader.InnerText.Trim
                                                        End Select
                                                    Next
                                                    '1.Declarant Type
                                                Case "cbc:IssuingAuthorityID"
                                                    ' DeclarantID was set from strRecipientID just
                                                    ' above, so this test passes only when the recipient
                                                    ' ID passed in is empty. In every other case the
                                                    ' issuing authority in the reply is not stored.
                                                    If Len(objInNonPaymentPermit.InNonPayment.Header.DeclarantID) <= 0 Then
                                                        objInNonPaymentPermit.InNonPayment.Header.IssuingAuthorityID() = xmlB2.InnerText.Trim
                                                    End If
                                                    '2.Message Type
                                                Case "cbc:CommonAccessReference"
                                                    ' The message type is written both to the
                                                    ' TradeNetMessage held inside InNonPayment and to
                                                    ' the header, so the two carry the same value after
                                                    ' this element is read.
                                                    objInNonPaymentPermit.InNonPayment.TradeNetMessage.MessageType = xmlB2.InnerText.Trim
                                                    objInNonPaymentPermit.InNonPayment.Header.MessageType() = xmlB2.InnerText.Trim

                                                    '27.Declaration Type (Permit Type)
                                                Case "cbc:DeclarationType"
                                                    ' DeclarationType is also the field that the
                                                    ' cbc:ApplicationType case checks, so the order of
                                                    ' these two elements in the header decides whether
                                                    ' ApplicationType is stored.
                                                    objInNonPaymentPermit.InNonPayment.Header.DeclarationType() = xmlB2.InnerText.Trim

                                                    '60.Permit Type
                                                Case "cbc:ApplicationType"
                                                    ' ApplicationType is stored only while
                                                    ' DeclarationType is still empty, so the result
                                                    ' depends on element order. If cbc:DeclarationType
                                                    ' comes first, cbc:ApplicationType is skipped. If it
                                                    ' comes after, both are stored.
                                                    If Len(objInNonPaymentPermit.InNonPayment.Header.DeclarationType) <= 0 Then
                                                        objInNonPaymentPermit.InNonPayment.Header.ApplicationType() = xmlB2.InnerText.Trim
                                                    End If

                                                    '224.Declaration Indicator
                                                Case "cbc:DeclarationIndicator"
                                                    ' Convert.ToBoolean accepts only "true" or "false",
                                                    ' in any letter case and with surrounding
                                                    ' whitespace. "1", "Y" or an empty element throws
                                                    ' FormatException.
                                                    objInNonPaymentPermit.InNonPayment.Header.DeclarationIndicator() = Convert.ToBoolean(xmlB2.InnerText.Trim)

                                                    '238.Previous Permit Number
                                                Case "cbc:PreviousPermitNumber"
                                                    ' The previous permit number is stored as trimmed
                                                    ' text, and a repeat overwrites it.
                                                    objInNonPaymentPermit.InNonPayment.Header.PreviousPermitNumber() = xmlB2.InnerText.Trim

                                                    '23. Customs Remarks
                                                Case "cac:Remarks"
                                                    ' Only cbc:FreeText children become remarks. Each
                                                    ' one becomes its own HeaderRemarks row, with its
                                                    ' text trimmed.
                                                    For Each xmlHeaderRemark As XmlNode In xmlBaseChildIdentifier
                                                        ' The remarks loop has no text-node filter.
                                                        ' Whitespace nodes fall through the Select Case, so
                                                        ' they neither add a row nor advance intOpt.
                                                        xmlBaseTag = xmlHeaderRemark.Name
                                                        Select Case xmlBaseTag
                                                            Case "cbc:FreeText"
                                                                ' Each cbc:FreeText gets its own new HeaderRemarks.
                                                                ' For a cac:Remarks element with three cbc:FreeText
                                                                ' children, three rows are added with SequenceNumber
                                                                ' 1, 2 and 3.
                                                                objHdrRemarks = New HeaderRemarks
                                                                objHdrRemarks.JobNumber = strJobNumber
                                                                objHdrRemarks.CRNumber = strCRNumber
                                                                objHdrRemarks.UserID = strUserID
                                                                ' Remark sequence numbers are 1-based within one
                                                                ' cac:Remarks element. intOpt is reset after each
                                                                ' such element, so a second cac:Remarks block starts
                                                                ' numbering at 1 again.
                                                                objHdrRemarks.SequenceNumber() = intOpt + 1
                                                                objHdrRemarks.Remarks() = xmlHeaderRemark.InnerText.Trim

                                                                ' The row is appended after all of its fields are
                                                                ' set, so HeaderRemarks only ever holds complete
                                                                ' remark rows.
                                                                objInNonPaymentPermit.InNonPayment.HeaderRemarks.Add(objHdrRemarks)
                                                                intOpt = intOpt + 1
                                                        End Select
                                                    Next
                                                    intOpt = 0

                                                ' This tag has no namespace prefix, so it matches
                                                ' only an unprefixed element. Up to three values
                                                ' fill AdditionalRecipientID1 to 3 in order, and a
                                                ' fourth or later value is dropped.
                                                Case "AdditionalRecipientID"
                                                    If Len(objInNonPaymentPermit.InNonPayment.Header.AdditionalRecipientID1) <= 0 Then
                                                        objInNonPaymentPermit.InNonPayment.Header.AdditionalRecipientID1() = xmlB2.InnerText.Trim
                                                    ElseIf Len(objInNonPaymentPermit.InNonPayment.Header.AdditionalRecipientID2) <= 0 Then
                                                        objInNonPaymentPermit.InNonPayment.Header.AdditionalRecipientID2() = xmlB2.InnerText.Trim
                                                    ElseIf Len(objInNonPaymentPermit.InNonPayment.Header.AdditionalRecipientID3) <= 0 Then
                                                        objInNonPaymentPermit.InNonPayment.Header.AdditionalRecipientID3() = xmlB2.InnerText.Trim
                                                    End If

                                                Case "cbc:BankerGuaranteeCode"
                                                    ' Stored as trimmed text. A repeated element
                                                    ' overwrites the earlier value.
                                                    objInNonPaymentPermit.InNonPayment.Header.BankerGuaranteeCode = xmlB2.InnerText.Trim

                                                Case "cac:CustomsProcedureCodeInformation"
                                                    ' A procedure code entry is added before its
                                                    ' children are read, then addressed as
                                                    ' HeaderCustomsProcedureCodes(intHCPC). That index
                                                    ' points at the new entry only if the list had no
                                                    ' entries before the header was read.
                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes.Add(New HeaderCustomsProcedureCode)
                                                    ' Walks the children of one procedure code. Text
                                                    ' nodes are skipped before the entry's key fields
                                                    ' are written, so whitespace never touches the
                                                    ' entry.
                                                    For Each xmlHeaderRemark As XmlNode In xmlBaseChildIdentifier
                                                        xmlBaseTag = xmlHeaderRemark.Name
                                                        If Not xmlBaseTag = "#text" Then
                                                            ' The job number, CR number and user ID tie this
                                                            ' entry to the same keys that every other row built
                                                            ' by this method carries.
                                                            objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).JobNumber = strJobNumber
                                                            objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).CRNumber = strCRNumber
                                                            objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).UserID = strUserID
                                                            ' The job, CR, user and sequence fields are assigned
                                                            ' again, with the same values, for every non-text
                                                            ' child of the procedure code.
                                                            objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).SequenceNumber = intHCPC + 1

                                                            Select Case xmlBaseTag
                                                                Case "cbc:CustomsProcedureCode"
                                                                    ' A second cbc:CustomsProcedureCode in the same
                                                                    ' cac:CustomsProcedureCodeInformation overwrites the
                                                                    ' first, so each entry holds one code.
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).CustomsProcedureCode = xmlHeaderRemark.InnerText.Trim

                                                                Case "cac:CPCProcessingCode"

                                                                    ' A processing-code row is added to the current
                                                                    ' procedure code before its children are read, and
                                                                    ' then addressed by intOpt. intOpt counts the rows
                                                                    ' added under this procedure code since it began at
                                                                    ' zero. It therefore points at the new row provided
                                                                    ' that the procedure code's processing-code list
                                                                    ' held no entries when the procedure code was
                                                                    ' created.
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes.Add(New HeaderCustomsProcessingCode)

                                                                    ' Processing codes are numbered within their
                                                                    ' procedure code. For example, the second procedure
                                                                    ' code carrying two processing codes gets rows with
                                                                    ' SequenceNumber 2 and AdditionalSequenceNumber 1
                                                                    ' and 2.
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).JobNumber = strJobNumber
                                                                    ' Key fields are copied onto the processing-code row
                                                                    ' so that it carries the same job, CR and user as
                                                                    ' its parent procedure code.
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).CRNumber = strCRNumber
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).UserID = strUserID
                                                                    ' SequenceNumber is copied from the parent entry.
                                                                    ' The parent's value is already set here, because
                                                                    ' the assignments above run for the
                                                                    ' cac:CPCProcessingCode child itself before this
                                                                    ' case is reached.
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).SequenceNumber = objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).SequenceNumber
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).AdditionalSequenceNumber = intOpt + 1

                                                                    ' Enumerating an XmlNode directly walks its child
                                                                    ' nodes, the same as its ChildNodes list.
                                                                    For Each xmlHeaderRemark1 As XmlNode In xmlHeaderRemark
                                                                        ' Walks the three processing-code parts. Each one
                                                                        ' overwrites on repeat, and any other child passes
                                                                        ' over.
                                                                        xmlBaseTag = xmlHeaderRemark1.Name
                                                                        If Not xmlBaseTag = "#text" Then

                                                                            Select Case xmlBaseTag

                                                                                Case "cbc:ProcessingCodeOne"
                                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).ProcessingCodeOne = xmlHeaderRemark1.InnerText.Trim
                                                                                Case "cbc:ProcessingCodeTwo"
                                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).ProcessingCodeTwo = xmlHeaderRemark1.InnerText.Trim
                                                                                Case "cbc:ProcessingCodeThree"
                                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intHCPC).HeaderCustomsProcessingCodes(intOpt).ProcessingCodeThree = xmlHeaderRemark1.InnerText.Trim
                                                                            End Select
                                                                        End If
                                                                    Next
                                                                    ' Advances once per cac:CPCProcessingCode. The next
                                                                    ' processing code under the same procedure code
                                                                    ' therefore gets an AdditionalSequenceNumber one
                                                                    ' higher and lands on the next row.
                                                                    intOpt = intOpt + 1

                                                            End Select
                                                        End If
                                                    Next
                                                    ' intHCPC advances once per
                                                    ' cac:CustomsProcedureCodeInformation element.
                                                    ' intOpt goes back to zero so the next procedure
                                                    ' code numbers its processing codes from 1 again.
                                                    intHCPC = intHCPC + 1
                                                    intOpt = 0


                                                    '16.Date Submitted
                                                Case "cbc:SubmissionDatetime"
                                                    ' The text is read by fixed positions with no
                                                    ' separators: characters 0–3 year, 4–5 month, 6–7
                                                    ' day, 8–9 hour, 10–11 minute, 12–13 second.
                                                    ' Anything after the fourteenth character is
                                                    ' ignored. Fewer than 14 characters throws
                                                    ' ArgumentOutOfRangeException, and non-digits throw
                                                    ' FormatException. A month, day or time part out of
                                                    ' range throws from the DateTime constructor. The
                                                    ' value is marked as local time.
                                                    objInNonPaymentPermit.InNonPayment.Header.SubmissionDatetime() = New System.DateTime( _
                                                                                Convert.ToInt32(xmlB2.InnerText.Trim.Substring(0, 4)) _
                                                                                , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(4, 2)) _
                                                                                , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(6, 2)) _
                                                                                , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(8, 2)) _
                                                                                , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(10, 2)) _
                                                                                , Convert.ToInt32(xmlB2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

                                            End Select

                                        Next
                                        ' Clears the counters the header used, so the cargo
                                        ' section can reuse intHCPC as its transport equipment
                                        ' index from zero.
                                        intOpt = 0
                                        intHCPC = 0

                                        'Section Cargo Info
                                    Case "inp:Cargo"
                                        ' Walks the cargo children. Single-value fields overwrite
                                        ' on repeat, while cac:TransportEquipment adds a new row
                                        ' each time, up to its cap.
                                        For Each xmlB3 As XmlNode In xmlBaseChild
                                            xmlBaseChildIdentifier = xmlB3.ChildNodes
                                            xmlBaseTag = xmlB3.Name
                                            If Not xmlBaseTag = "#text" Then
                                                Select Case xmlBaseTag

                                                    Case "cbc:CargoPackingType"
                                                        ' The packing type is a direct child of inp:Cargo
                                                        ' and is stored as trimmed text.
                                                        objInNonPaymentPermit.InNonPayment.Cargo.CargoPackingType = xmlB3.InnerText.Trim

                                                    Case "cac:ReleaseLocation"
                                                        ' The release location loop has no text-node filter.
                                                        ' Whitespace nodes match no case. A repeated code or
                                                        ' name overwrites the earlier one.
                                                        For Each xmlCargoInfo3 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseTag = xmlCargoInfo3.Name
                                                            Select Case xmlBaseTag
                                                                '55.Release Location Code
                                                                Case "cbc:LocationCode"
                                                                    objInNonPaymentPermit.InNonPayment.Cargo.ReleaseLocationCode = xmlCargoInfo3.InnerText.Trim
                                                                Case "cbc:LocationName"
                                                                    '59.Release Location (Address +Warehouse/Port/Airport)
                                                                    objInNonPaymentPermit.InNonPayment.Cargo.ReleaseLocationNameAddress = xmlCargoInfo3.InnerText.Trim

                                                            End Select
                                                        Next
                                                        '70.Receipt Location Code
                                                    Case "cac:ReceiptLocation"
                                                        ' Receipt location children. Text nodes are skipped,
                                                        ' and code and name each overwrite on repeat.
                                                        For Each xmlCargoInfo10 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseTag = xmlCargoInfo10.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cbc:LocationCode"
                                                                        objInNonPaymentPermit.InNonPayment.Cargo.ReceiptLocationCode = xmlCargoInfo10.InnerText.Trim
                                                                    Case "cbc:LocationName"
                                                                        '178.Receipt Location Code Name
                                                                        objInNonPaymentPermit.InNonPayment.Cargo.ReceiptLocationNameAddress = xmlCargoInfo10.InnerText.Trim

                                                                End Select
                                                            End If
                                                        Next
                                                        '72.Storage Location Code
                                                    Case "cac:StorageLocation"
                                                        ' Only cbc:LocationCode is read under
                                                        ' cac:StorageLocation. A location name in this
                                                        ' element is passed over, unlike in the release and
                                                        ' receipt locations above.
                                                        For Each xmlCargoInfo11 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlCargoInfo11.ChildNodes
                                                            xmlBaseTag = xmlCargoInfo11.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cbc:LocationCode"
                                                                        objInNonPaymentPermit.InNonPayment.Cargo.StorageLocationCode = xmlCargoInfo11.InnerText.Trim

                                                                End Select
                                                            End If
                                                        Next

                                                    Case "cac:TransportEquipment"
                                                        ' intHCPC counts transport equipment here, capped at
                                                        ' 99 entries, and further cac:TransportEquipment
                                                        ' elements are ignored. The new entry is addressed
                                                        ' by intHCPC, so CargoTransportEquipments must have
                                                        ' no entries when the cargo section starts.
                                                        If intHCPC < 99 Then
                                                            ' The new entry is added and its keys set before its
                                                            ' children are read. If a child then throws, the
                                                            ' entry stays in the list only partly filled.
                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments.Add(New CargoTransportEquipment)
                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).JobNumber = strJobNumber
                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).CRNumber = strCRNumber
                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).UserID = strUserID

                                                            ' Children of one transport equipment element. Every
                                                            ' value lands on the entry at intHCPC, which is the
                                                            ' one just added.
                                                            For Each xmlCargoInfo11 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlCargoInfo11.ChildNodes
                                                                xmlBaseTag = xmlCargoInfo11.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:SequenceNumeric"
                                                                            ' The equipment sequence comes from the XML, not
                                                                            ' from intHCPC, so it keeps the numbering the reply
                                                                            ' uses. Convert.ToInt32 throws on text that is not a
                                                                            ' whole number.
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).SequenceNumber = Convert.ToInt32(xmlCargoInfo11.InnerText.Trim)
                                                                        Case "cbc:EquipmentID"
                                                                            '96.Container Number
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).EquipmentID() = xmlCargoInfo11.InnerText.Trim

                                                                        Case "cbc:SizeTypeCode"
                                                                            '98.Container Type And 99.Container Size
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).SizeTypeCode() = String.Empty
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).SizeCode() = String.Empty
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).TypeCode() = String.Empty

                                                                            ' The combined code is split by position. Characters
                                                                            ' 1–3 become TypeCode and characters 4–8 become
                                                                            ' SizeCode, while SizeTypeCode keeps the whole text.
                                                                            ' Mid does not throw on short input: for a
                                                                            ' five-character value "ABCDE", TypeCode is "ABC"
                                                                            ' and SizeCode is "DE".
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).TypeCode() = Mid(xmlCargoInfo11.InnerText.Trim, 1, 3)
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).SizeCode() = Mid(xmlCargoInfo11.InnerText.Trim, 4, 5)

                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).SizeTypeCode() = xmlCargoInfo11.InnerText.Trim

                                                                        ' The weight is parsed as a whole number. A value
                                                                        ' such as "12.5" throws FormatException, and one
                                                                        ' beyond the Int32 range throws OverflowException.
                                                                        Case "cbc:EquipmentWeightMeasureNumeric"
                                                                            '176.Container Gross Weight (Metric Tonne)
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).EquipmentWeightMeasureNumeric() = Convert.ToInt32(xmlCargoInfo11.InnerText.Trim)

                                                                        Case "cac:TransportEquipmentSeal"
                                                                            ' Each cbc:SealID overwrites the previous one. If
                                                                            ' the equipment carries several seals, in one
                                                                            ' cac:TransportEquipmentSeal or in several, only the
                                                                            ' last seal in document order is kept.
                                                                            For Each xmlCargoInfo12 As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseChildMeasurement = xmlCargoInfo12.ChildNodes
                                                                                xmlBaseTag = xmlCargoInfo12.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:SealID"
                                                                                            '97.Seal Number
                                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intHCPC).TransportEquipmentSealID() = xmlCargoInfo12.InnerText.Trim
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' The counter advances only inside the cap, so it
                                                            ' always equals the number of equipment entries
                                                            ' added.
                                                            intHCPC = intHCPC + 1
                                                        End If

                                                        '100.Supply Indicator (Yes/No)
                                                    Case "cbc:SupplyIndicator"
                                                        ' Same parsing rule as the declaration indicator:
                                                        ' only "true" or "false" is accepted, and other text
                                                        ' throws FormatException.
                                                        objInNonPaymentPermit.InNonPayment.Cargo.SupplyIndicator() = Convert.ToBoolean(xmlB3.InnerText.Trim)
                                                    Case "cac:ExhibitionTemporaryImportPeriod"

                                                        ' Start and end come from the same
                                                        ' cac:ExhibitionTemporaryImportPeriod element. Dates
                                                        ' are read by position as year (characters 0–3),
                                                        ' month (4–5) and day (6–7), and the rest of the
                                                        ' text is ignored. Shorter text throws
                                                        ' ArgumentOutOfRangeException.
                                                        For Each xmlCargoInfo11 As XmlNode In xmlB3
                                                            ' The period's children are walked through the
                                                            ' element itself, so only cbc:StartDate and
                                                            ' cbc:EndDate directly under it are read.
                                                            xmlBaseChildMeasurement = xmlCargoInfo11.ChildNodes
                                                            xmlBaseTag = xmlCargoInfo11.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cbc:StartDate"
                                                                        '156. Exhibition/Temporary Import Period Start
                                                                        objInNonPaymentPermit.InNonPayment.Cargo.ExhibitionTemporaryImportPeriodStart = New System.DateTime( _
                                                                                        Convert.ToInt32(xmlCargoInfo11.InnerText.Trim.Substring(0, 4)) _
                                                                                        , Convert.ToInt32(xmlCargoInfo11.InnerText.Trim.Substring(4, 2)) _
                                                                                        , Convert.ToInt32(xmlCargoInfo11.InnerText.Trim.Substring(6, 2)))
                                                                    ' The end date is stored in
                                                                    ' ExhibitionTemporaryImportPeriod, the property
                                                                    ' without "End" in its name.
                                                                    Case "cbc:EndDate"
                                                                        '156. Exhibition/Temporary Import Period End
                                                                        objInNonPaymentPermit.InNonPayment.Cargo.ExhibitionTemporaryImportPeriod = New System.DateTime( _
                                                                                        Convert.ToInt32(xmlCargoInfo11.InnerText.Trim.Substring(0, 4)) _
                                                                                        , Convert.ToInt32(xmlCargoInfo11.InnerText.Trim.Substring(4, 2)) _
                                                                                        , Convert.ToInt32(xmlCargoInfo11.InnerText.Trim.Substring(6, 2)))
                                                                End Select
                                                            End If
                                                        Next

                                                    ' Writes the same property as cbc:StartDate inside
                                                    ' cac:ExhibitionTemporaryImportPeriod, so whichever
                                                    ' of the two appears later in the cargo section
                                                    ' wins.
                                                    Case "cbc:BlanketStartDate"
                                                        '158. Exhibition or Premises
                                                        objInNonPaymentPermit.InNonPayment.Cargo.ExhibitionTemporaryImportPeriodStart = New System.DateTime( _
                                                                        Convert.ToInt32(xmlB3.InnerText.Trim.Substring(0, 4)) _
                                                                        , Convert.ToInt32(xmlB3.InnerText.Trim.Substring(4, 2)) _
                                                                        , Convert.ToInt32(xmlB3.InnerText.Trim.Substring(6, 2)))

                                                End Select
                                            End If
                                        Next
                                        ' Returns intHCPC to zero after cargo, so the equipment
                                        ' count does not carry into the CASC product numbering of
                                        ' the first item.
                                        intHCPC = 0

                                    Case "inp:Transport"
                                        ' This inbound transport object is created once per
                                        ' inp:Transport. It is added to Transports only when a
                                        ' cac:InwardTransport child is met. cac:OutwardTransport
                                        ' replaces objTransport, so cac:InwardTransport has to
                                        ' come before cac:OutwardTransport for the inbound values
                                        ' to land on the "IN" row.
                                        objTransport = New Transport
                                        objTransport.JobNumber = strJobNumber
                                        objTransport.CRNumber = strCRNumber
                                        objTransport.UserID = strUserID
                                        ' "IN" and "OU" are the direction codes stored on the
                                        ' inbound and outbound transport rows.
                                        objTransport.Direction = "IN"
                                        ' Walks the transport section. Only cac:InwardTransport
                                        ' and cac:OutwardTransport are read, and anything else
                                        ' under inp:Transport passes over.
                                        For Each xmlDeclarantInfo As XmlNode In xmlBaseChild
                                            xmlBaseChildIdentifier = xmlDeclarantInfo.ChildNodes
                                            xmlBaseTag = xmlDeclarantInfo.Name
                                            If Not xmlBaseTag = "#text" Then
                                                Select Case xmlBaseTag
                                                    'Inbound Transport
                                                    Case "cac:InwardTransport"
                                                        ' Children of the inward transport. Only transport
                                                        ' means, arrival date and loading port are read
                                                        ' here. The outward branch reads a wider set.
                                                        For Each xmlHeaderRemark As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlHeaderRemark.ChildNodes
                                                            xmlBaseTag = xmlHeaderRemark.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cac:TransportMeans"
                                                                        ' Children of cac:TransportMeans. The mode details
                                                                        ' sit one level deeper under cac:TransportMode,
                                                                        ' while the MAWB number sits directly here.
                                                                        For Each xmlTransportMeans As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlTransportMeans.ChildNodes
                                                                            xmlBaseTag = xmlTransportMeans.Name
                                                                            ' There is no "#text" filter at this level. Text
                                                                            ' nodes simply match no case.
                                                                            Select Case xmlBaseTag
                                                                                Case "cac:TransportMode"
                                                                                    ' Mode code, conveyance reference and transport
                                                                                    ' identifier each overwrite on repeat. The outward
                                                                                    ' branch writes the same three fields on its own
                                                                                    ' object.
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
                                                                                    ' The MAWB/OUCR/OBL number is taken from a direct
                                                                                    ' child of cac:TransportMeans, not from inside
                                                                                    ' cac:TransportMode.
                                                                                    objTransport.MAWBOUCROBLNumber() = xmlTransportMeans.InnerText.Trim
                                                                            End Select
                                                                        Next

                                                                        '18.Date of Arrival
                                                                    Case "cbc:ArrivalDate"
                                                                        ' Read by position as year, month and day from the
                                                                        ' first eight characters. Shorter text throws
                                                                        ' ArgumentOutOfRangeException, and non-digits throw
                                                                        ' FormatException.
                                                                        objTransport.ArrivalDate() = New System.DateTime( _
                                                                                                    Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(0, 4)) _
                                                                                                    , Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(4, 2)) _
                                                                                                    , Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(6, 2)))

                                                                        '36.Loading Port
                                                                    Case "cbc:LoadingPort"
                                                                        ' The loading port is a direct child of
                                                                        ' cac:InwardTransport. A repeat overwrites it.
                                                                        objTransport.LoadingPort() = xmlHeaderRemark.InnerText.Trim

                                                                End Select
                                                            End If
                                                        Next

                                                        ' If cac:InwardTransport appears twice, the same
                                                        ' object is filled again and added a second time.
                                                        objInNonPaymentPermit.InNonPayment.Transports.Add(objTransport)
                                                    Case "cac:OutwardTransport"
                                                        ' A fresh object, so outward values do not overwrite
                                                        ' the inbound row already added to Transports.
                                                        objTransport = New Transport
                                                        ' The outward row gets the same keys as the inward
                                                        ' row. Only Direction tells the two apart.
                                                        objTransport.JobNumber = strJobNumber
                                                        objTransport.CRNumber = strCRNumber
                                                        objTransport.UserID = strUserID
                                                        objTransport.Direction = "OU"


                                                        ' Children of the outward transport. Besides the
                                                        ' transport means, this branch reads additional
                                                        ' vessel information, departure date, discharge port
                                                        ' and final destination country.
                                                        For Each xmlHeaderRemark As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlHeaderRemark.ChildNodes
                                                            xmlBaseTag = xmlHeaderRemark.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cac:TransportMeans"
                                                                        ' Same structure as the inward branch, plus a
                                                                        ' cac:VesselLocation case for the departure
                                                                        ' location.
                                                                        For Each xmlTransportMeans As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlTransportMeans.ChildNodes
                                                                            xmlBaseTag = xmlTransportMeans.Name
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
                                                                                    ' As on the inward side, the MAWB/OUCR/OBL number is
                                                                                    ' a direct child of cac:TransportMeans.
                                                                                    objTransport.MAWBOUCROBLNumber() = xmlTransportMeans.InnerText.Trim
                                                                                    '167. OU-Imp.Aircraft/Train Location Type
                                                                                Case "cac:VesselLocation"
                                                                                    ' Location code and name under cac:VesselLocation.
                                                                                    ' Each overwrites on repeat, and text nodes are
                                                                                    ' skipped.
                                                                                    For Each xmlTransportMeans2 As XmlNode In xmlBaseChildMeasurement
                                                                                        xmlBaseChildIdentifier2 = xmlTransportMeans2.ChildNodes
                                                                                        xmlBaseTag = xmlTransportMeans2.Name
                                                                                        If Not xmlBaseTag = "#text" Then
                                                                                            Select Case xmlBaseTag
                                                                                                Case "cbc:LocationCode"
                                                                                                    '32.Departure Location Code
                                                                                                    objTransport.VesselLocationCode() = xmlTransportMeans2.InnerText.Trim
                                                                                                Case "cbc:LocationName"
                                                                                                    '33.Departure Location Name
                                                                                                    objTransport.VesselLocationName() = xmlTransportMeans2.InnerText.Trim
                                                                                            End Select
                                                                                        End If
                                                                                    Next
                                                                            End Select
                                                                        Next

                                                                    Case "cac:AdditionalVesselInformation"
                                                                        ' This loop has no text-node filter. Whitespace
                                                                        ' nodes reach the Select Case and match nothing.
                                                                        For Each xmlVesselInfo As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlVesselInfo.ChildNodes
                                                                            xmlBaseTag = xmlVesselInfo.Name

                                                                            Select Case xmlBaseTag
                                                                                Case "cbc:VesselType"
                                                                                    '4.Transport Means Details - Type of Vessel
                                                                                    objTransport.VesselType() = xmlVesselInfo.InnerText.Trim

                                                                                ' Parsed as Double with the current culture, so the
                                                                                ' decimal separator in the reply must match that
                                                                                ' culture. Empty text throws FormatException.
                                                                                Case "cbc:NetRegisterTonnage"
                                                                                    '5.Transport Means Details - NRT/SNR
                                                                                    objTransport.NetRegisterTonnage() = Convert.ToDouble(xmlVesselInfo.InnerText.Trim)

                                                                                Case "cbc:VesselNationality"
                                                                                    '6.Transport Means Details - Vessel Nationality
                                                                                    objTransport.VesselNationality() = xmlVesselInfo.InnerText.Trim

                                                                                Case "cac:TowingVessel"
                                                                                    ' Children of the towing vessel. There is no
                                                                                    ' text-node filter, and whitespace nodes simply
                                                                                    ' match no case.
                                                                                    For Each xmlTransportVessel As XmlNode In xmlBaseChildMeasurement
                                                                                        xmlBaseTag = xmlTransportVessel.Name

                                                                                        Select Case xmlBaseTag
                                                                                            Case "cbc:ModeCode"
                                                                                                ' The towing vessel's mode code writes the same
                                                                                                ' TransportModeCode as the one under
                                                                                                ' cac:TransportMode, so the later element in the
                                                                                                ' document decides the stored mode.
                                                                                                objTransport.TransportModeCode() = xmlTransportVessel.InnerText.Trim
                                                                                            ' Towing vessel ID and name are stored as trimmed
                                                                                            ' text, and a repeat overwrites them.
                                                                                            Case "cbc:VesselID"
                                                                                                '8.Transport Means Details -  Towing Vessel ID
                                                                                                objTransport.TowingVesselID() = xmlTransportVessel.InnerText.Trim
                                                                                            Case "cbc:VesselName"
                                                                                                '9.Transport Means Details -  Towing Vessel Name
                                                                                                objTransport.TowingVesselName() = xmlTransportVessel.InnerText.Trim
                                                                                        End Select
                                                                                    Next
                                                                                ' The next and final loading ports are read from
                                                                                ' inside cac:AdditionalVesselInformation, not as
                                                                                ' direct children of cac:OutwardTransport.
                                                                                Case "cbc:LoadingNextPort"
                                                                                    '22.Loading Next Port - Imports
                                                                                    objTransport.LoadingNextPort() = xmlVesselInfo.InnerText.Trim

                                                                                    '23.Loading Final Port – Imports
                                                                                Case "cbc:LoadingFinalPort"
                                                                                    objTransport.LoadingFinalPort() = xmlVesselInfo.InnerText.Trim


                                                                            End Select
                                                                        Next

                                                                    ' Same eight-character year, month and day layout as
                                                                    ' the arrival date.
                                                                    Case "cbc:DepartureDate"
                                                                        '50.Date of Departure/Expected Date of Time of Departure
                                                                        objTransport.DepartureDate() = New System.DateTime( _
                                                                                                    Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(0, 4)) _
                                                                                                    , Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(4, 2)) _
                                                                                                    , Convert.ToInt32(xmlHeaderRemark.InnerText.Trim.Substring(6, 2)))
                                                                    ' Discharge port and final destination country are
                                                                    ' direct children of cac:OutwardTransport, stored as
                                                                    ' trimmed text.
                                                                    Case "cbc:DischargePort"
                                                                        '131.Discharge Port/Destination Location Code
                                                                        objTransport.DischargePort() = xmlHeaderRemark.InnerText.Trim
                                                                    Case "cbc:FinalDestinationCountry"
                                                                        '65.Final Destination Country
                                                                        objTransport.FinalDestinationCountry() = xmlHeaderRemark.InnerText.Trim
                                                                End Select
                                                            End If
                                                        Next

                                                        ' The outward row is appended after all of its
                                                        ' children are read. Without a cac:OutwardTransport,
                                                        ' Transports holds only the inward row from this
                                                        ' section. With neither child, this section appends
                                                        ' nothing.
                                                        objInNonPaymentPermit.InNonPayment.Transports.Add(objTransport)

                                                End Select
                                            End If
                                        Next


                                    Case "inp:Party"
                                        ' Party section. Each recognised party element appends
                                        ' exactly one Party. An element with any other name
                                        ' appends nothing.
                                        For Each xmlPON As XmlNode In xmlBaseChild
                                            xmlBaseChildIdentifier = xmlPON.ChildNodes
                                            xmlBaseTag = xmlPON.Name
                                            If Not xmlBaseTag = "#text" Then
                                                Select Case xmlBaseTag
                                                    Case "cac:DeclarantParty"
                                                        ' The Party key is the job number, CR number, user
                                                        ' ID and two-letter party type run together with no
                                                        ' separator. Each party element builds a new Party
                                                        ' and appends it. A repeated element of one type
                                                        ' therefore yields two parties with the same key.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "DT")


                                                        ' The Type set here matches the two-letter suffix in
                                                        ' the Party key above, so key and Type agree for
                                                        ' every party this method builds.
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "DT"

                                                        ' The declarant reads only cac:PersonInformation and
                                                        ' cbc:Telephone. Other children pass over.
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
                                                                                        ' The IC or company registration number is taken
                                                                                        ' from cbc:CodeValue, and a repeat overwrites it.
                                                                                        objParty.ICNumber = xmlPON2.InnerText.Trim
                                                                                    Case "cbc:Name"
                                                                                        '20.Name of Contact Person
                                                                                        If Len(objParty.Name1) <= 0 Then
                                                                                            ' Only a non-empty name claims Name1. An empty first
                                                                                            ' cbc:Name leaves the slot open for a later one, and
                                                                                            ' once the slot is filled, later names are dropped.
                                                                                            If Len(xmlPON2.InnerText.Trim) > 0 Then
                                                                                                objParty.Name1 = xmlPON2.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    ' The telephone number is a direct child of the
                                                                    ' declarant party. A repeat overwrites it.
                                                                    Case "cbc:Telephone"
                                                                        '11.Telephone No.
                                                                        objParty.TelephoneNumber = xmlPON1.InnerText.Trim


                                                                End Select
                                                            End If
                                                        Next
                                                        ' Appended even when no child matched. An empty
                                                        ' declarant element therefore still yields a party
                                                        ' with only its keys and Type.
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)

                                                    Case "cac:DeclaringAgentParty"
                                                        ' Same key scheme as the declarant, with the suffix
                                                        ' AE.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "AE")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "AE"

                                                        ' The agent reads cac:PartyIdentification for its CR
                                                        ' number and cac:PartyName for up to two names.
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
                                                                                        ' The agency CR number comes from cbc:ID. With
                                                                                        ' several IDs, the last one in document order is
                                                                                        ' kept.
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
                                                                                        ' Agent names are limited to 50 characters. Only the
                                                                                        ' first two cbc:Name elements are used, and a third
                                                                                        ' is dropped.
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            ' A first name longer than 50 characters keeps only
                                                                                            ' its first 50. For a 60-character name, characters
                                                                                            ' 51 to 60 are dropped from PartyName1.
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
                                                        ' The agent party is appended after its children are
                                                        ' read, whether or not any of them matched.
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)

                                                    Case "cac:FreightForwarderParty"
                                                        ' Same key scheme, with the suffix FW. The structure
                                                        ' read below is the same as for the declaring agent.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "FW")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "FW"


                                                        ' The forwarder reads cac:PartyIdentification and
                                                        ' cac:PartyName. Other children pass over.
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
                                                                                    ' The business registration number comes from
                                                                                    ' cbc:ID, and the last one is kept.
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
                                                                                            ' Forwarder names follow the same 50-character cap
                                                                                            ' as agent names. For a 70-character first name,
                                                                                            ' PartyName1 gets characters 1 to 50.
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
                                                        ' Appended after its children are read.
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)
                                                    Case "cac:InwardCarrierAgentParty"
                                                        ' Same key scheme, with the suffix CG. Its
                                                        ' identification and names are read the same way as
                                                        ' the agent's.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "CG")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CG"


                                                        ' The inward carrier agent reads
                                                        ' cac:PartyIdentification and cac:PartyName.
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

                                                                                    ' The identifier from cbc:ID is stored in
                                                                                    ' PartyCRNumber. A repeat overwrites it.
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
                                                                                            ' Carrier names use the 50-character cap as well.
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
                                                        ' Appended after its children are read.
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)
                                                    Case "cac:ImporterParty"
                                                        ' Same key scheme, with the suffix IM.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "IM")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "IM"

                                                        ' The importer reads cac:PartyIdentification and
                                                        ' cac:PartyName, with names capped at 35 characters.
                                                        For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlPON1.ChildNodes
                                                            xmlBaseTag = xmlPON1.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cac:PartyIdentification"
                                                                        ' This ID loop has no text-node filter of its own.
                                                                        ' The Equals test below is what leaves text nodes
                                                                        ' aside.
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name

                                                                            ' Equals is an exact match on the prefixed name, so
                                                                            ' text nodes need no separate filter here.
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
                                                                                            ' Importer names use a 35-character limit instead of
                                                                                            ' the 50 used for agent, forwarder and carrier
                                                                                            ' names.
                                                                                            If Len(xmlPON2.InnerText.Trim) > 35 Then
                                                                                                ' For a 40-character first name, PartyName1 gets
                                                                                                ' characters 1 to 35 and characters 36 to 40 are
                                                                                                ' dropped.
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
                                                        ' Appended after its children are read.
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)
                                                    Case "cac:OutwardCarrierAgentParty"
                                                        ' Same key scheme, with the suffix CA for the
                                                        ' outward carrier agent.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "CA")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CA"

                                                        ' Reads cac:PartyIdentification and cac:PartyName
                                                        ' with the 50-character name cap used for the inward
                                                        ' carrier.
                                                        For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlPON1.ChildNodes
                                                            xmlBaseTag = xmlPON1.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name

                                                                            If xmlBaseTag.Equals("cbc:ID") Then
                                                                                '76.Carrier Business Reg. No.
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
                                                                                            ' For a 55-character first name, PartyName1 gets
                                                                                            ' characters 1 to 50.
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
                                                        ' Appended after its children are read.
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)
                                                    Case "cac:ExporterParty"
                                                        ' Same key scheme, with the suffix EX.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "EX")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "EX"

                                                        ' The exporter's identity and names sit one level
                                                        ' deeper, inside cac:PartyDetail. Its address comes
                                                        ' from cac:AddressLine, which the agent and carrier
                                                        ' parties do not read.
                                                        For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlPON1.ChildNodes
                                                            xmlBaseTag = xmlPON1.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cac:PartyDetail"
                                                                        ' Children of cac:PartyDetail. Text nodes are
                                                                        ' skipped, and only identification and name are
                                                                        ' read.
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name
                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    Case "cac:PartyIdentification"
                                                                                        For Each xmlPON3 As XmlNode In xmlBaseChildMeasurement
                                                                                            xmlBaseTag = xmlPON3.Name
                                                                                            If Not xmlBaseTag = "#text" Then
                                                                                                Select Case xmlBaseTag
                                                                                                    Case "cbc:ID"
                                                                                                        objParty.PartyCRNumber = xmlPON2.InnerText.Trim
                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                    Case "cac:PartyName"
                                                                                        ' Exporter names use the 35-character cap, like the
                                                                                        ' importer's.
                                                                                        For Each xmlPON3 As XmlNode In xmlBaseChildMeasurement

                                                                                            xmlBaseTag = xmlPON3.Name

                                                                                            If Not xmlBaseTag = "#text" Then
                                                                                                Select Case xmlBaseTag
                                                                                                    Case "cbc:Name"
                                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                                            ' For a 40-character first name, PartyName1 gets
                                                                                                            ' characters 1 to 35.
                                                                                                            If Len(xmlPON3.InnerText.Trim) > 35 Then
                                                                                                                objParty.PartyName1 = Mid(xmlPON3.InnerText.Trim, 1, 35)
                                                                                                            Else
                                                                                                                objParty.PartyName1 = xmlPON3.InnerText.Trim
                                                                                                            End If
                                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                            If Len(xmlPON3.InnerText.Trim) > 35 Then
                                                                                                                objParty.PartyName2 = Mid(xmlPON3.InnerText.Trim, 36, 35)
                                                                                                            Else
                                                                                                                objParty.PartyName2 = xmlPON3.InnerText.Trim
                                                                                                            End If
                                                                                                        End If
                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    Case "cac:AddressLine"
                                                                        ' This address loop has no text-node filter.
                                                                        ' Whitespace nodes reach the Select Case and match
                                                                        ' no case.
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseTag = xmlPON2.Name
                                                                            Select Case xmlBaseTag
                                                                                Case "cbc:Line"
                                                                                    ' The first two cbc:Line elements fill PartyAddress1
                                                                                    ' and PartyAddress2, and a third or later line is
                                                                                    ' dropped. Other address parts overwrite on repeat.
                                                                                    If Len(objParty.PartyAddress1) <= 0 Then
                                                                                        objParty.PartyAddress1 = xmlPON2.InnerText.Trim
                                                                                    ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                        objParty.PartyAddress2 = xmlPON2.InnerText.Trim
                                                                                    End If
                                                                                Case "cbc:CityName"
                                                                                    ' City, subentity code, subentity, postal zone and
                                                                                    ' country code each overwrite on repeat, so the last
                                                                                    ' value in document order is kept.
                                                                                    objParty.CityName = xmlPON2.InnerText.Trim
                                                                                Case "cbc:CountrySubentityCode"
                                                                                    objParty.CountrySubentityCode = xmlPON2.InnerText.Trim
                                                                                Case "cbc:CountrySubentity"
                                                                                    objParty.CountrySubentity = xmlPON2.InnerText.Trim
                                                                                Case "cbc:PostalZone"
                                                                                    '43.Exporter Postal Code
                                                                                    objParty.PostalZone = xmlPON2.InnerText.Trim
                                                                                Case "cbc:CountryCode"
                                                                                    objParty.CountryCode = xmlPON2.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        ' Appended after its children are read.
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)

                                                    Case "cac:ConsigneeParty"
                                                        ' Same key scheme, with the suffix CN.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "CN")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CN"


                                                        ' The consignee reads cac:PartyName and
                                                        ' cac:AddressLine. There is no case for
                                                        ' cac:PartyIdentification, so a consignee identifier
                                                        ' in the reply is not stored.
                                                        For Each xmlPON1 As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseChildDetail = xmlPON1.ChildNodes
                                                            xmlBaseTag = xmlPON1.Name
                                                            If Not xmlBaseTag = "#text" Then
                                                                Select Case xmlBaseTag
                                                                    Case "cac:PartyName"
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlPON2.ChildNodes
                                                                            xmlBaseTag = xmlPON2.Name
                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    Case "cbc:Name"
                                                                                        ' The consignee keeps up to three cbc:Name elements,
                                                                                        ' in PartyName1 to PartyName3, each limited to 35
                                                                                        ' characters.
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            ' For a 40-character first name, PartyName1 gets
                                                                                            ' characters 1 to 35.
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
                                                                                        ElseIf Len(objParty.PartyName3) <= 0 Then
                                                                                            If Len(xmlPON2.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName3 = Mid(xmlPON2.InnerText.Trim, 71, 35)
                                                                                            Else
                                                                                                objParty.PartyName3 = xmlPON2.InnerText.Trim
                                                                                            End If
                                                                                        End If

                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    Case "cac:AddressLine"
                                                                        ' Same address handling as the exporter: two address
                                                                        ' lines fill PartyAddress1 and 2, and a third line
                                                                        ' is dropped.
                                                                        For Each xmlPON2 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseTag = xmlPON2.Name
                                                                            Select Case xmlBaseTag
                                                                                Case "cbc:Line"
                                                                                    If Len(objParty.PartyAddress1) <= 0 Then
                                                                                        objParty.PartyAddress1 = xmlPON2.InnerText.Trim
                                                                                    ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                        objParty.PartyAddress2 = xmlPON2.InnerText.Trim
                                                                                    End If
                                                                                Case "cbc:CityName"
                                                                                    objParty.CityName = xmlPON2.InnerText.Trim
                                                                                Case "cbc:CountrySubentityCode"
                                                                                    objParty.CountrySubentityCode = xmlPON2.InnerText.Trim
                                                                                Case "cbc:CountrySubentity"
                                                                                    objParty.CountrySubentity = xmlPON2.InnerText.Trim
                                                                                Case "cbc:PostalZone"
                                                                                    objParty.PostalZone = xmlPON2.InnerText.Trim
                                                                                Case "cbc:CountryCode"
                                                                                    objParty.CountryCode = xmlPON2.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        ' Appended after its children are read.
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)

                                                    Case "cac:ClaimantParty"

                                                        ' Same key scheme, with the suffix CC.
                                                        objParty = New Party(strJobNumber & strCRNumber & strUserID & "CC")

                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CC"

                                                        ' The claimant reads cac:PartyDetail for
                                                        ' identification and names, and
                                                        ' cac:ClaimantInformation for an IC number and a
                                                        ' further name.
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
                                                                                    Case "cac:PartyIdentification"
                                                                                        ' This ID loop relies on the Equals test to pass
                                                                                        ' over text nodes. The last cbc:ID is kept.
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
                                                                                                            ' Claimant names read from cac:PartyDetail use the
                                                                                                            ' 50-character cap, not the 35 used for importer,
                                                                                                            ' exporter and consignee.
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
                                                                        ' Children of cac:ClaimantInformation. Text nodes
                                                                        ' are skipped.
                                                                        For Each xmlCargoInfo14 As XmlNode In xmlBaseChildDetail
                                                                            xmlBaseChildMeasurement = xmlCargoInfo14.ChildNodes
                                                                            xmlBaseTag = xmlCargoInfo14.Name
                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    ' The IC or ID number overwrites on repeat.
                                                                                    Case "cbc:CodeValue"
                                                                                        '160. IC/ID NUMBER
                                                                                        objParty.ICNumber = xmlCargoInfo14.InnerText.Trim
                                                                                    ' This name fills PartyName1 only when the slot is
                                                                                    ' still empty and the text is not. If
                                                                                    ' cac:PartyDetail came first and set PartyName1,
                                                                                    ' this name is dropped. If this element comes first,
                                                                                    ' the PartyDetail name moves on to PartyName2.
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
                                                        ' Appended after its children are read.
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)

                                                End Select
                                            End If
                                        Next


                                    ' cac:Licence is read as a direct child of inp:Declaration,
                                    ' alongside the sections, not inside one of them.
                                    Case "cac:Licence"
                                        ' intLicence starts at 1 and advances for every
                                        ' cac:Licence, including those past the cap. At most four
                                        ' licences are therefore added.
                                        If intLicence < 5 Then
                                            objInNonPaymentPermit.InNonPayment.Licences.Add(New Licence)
                                            ' Licence entries are addressed as the last element of
                                            ' the list rather than by a counter. This block
                                            ' therefore does not depend on the list starting with
                                            ' no entries.
                                            objInNonPaymentPermit.InNonPayment.Licences(objInNonPaymentPermit.InNonPayment.Licences.Count - 1).JobNumber = strJobNumber
                                            objInNonPaymentPermit.InNonPayment.Licences(objInNonPaymentPermit.InNonPayment.Licences.Count - 1).CRNumber = strCRNumber
                                            objInNonPaymentPermit.InNonPayment.Licences(objInNonPaymentPermit.InNonPayment.Licences.Count - 1).UserID = strUserID
                                            ' InnerText joins the text of all descendants. A
                                            ' licence element with child elements therefore stores
                                            ' their text run together, with whitespace only
                                            ' trimmed at the ends.
                                            objInNonPaymentPermit.InNonPayment.Licences(objInNonPaymentPermit.InNonPayment.Licences.Count - 1).IDNumber = xmlB1.InnerText.Trim
                                            objInNonPaymentPermit.InNonPayment.Licences(objInNonPaymentPermit.InNonPayment.Licences.Count - 1).SequenceNumber = intLicence + 1
                                        End If

                                        intLicence = intLicence + 1


                                    Case "cac:SupportingDocumentReference"
                                        ' At most ten supporting documents are kept. The counter
                                        ' advances only when one is added, so sequence numbers run
                                        ' from 1 to 10 without gaps.
                                        If intSupportingDoc < 10 Then

                                            ' A new object for each accepted document. Its keys
                                            ' come from the method arguments, and its sequence
                                            ' number comes from the count of documents accepted so
                                            ' far.
                                            objSupportingDocRef = New SupportingDocRef
                                            objSupportingDocRef.JobNumber = strJobNumber
                                            objSupportingDocRef.CRNumber = strCRNumber
                                            objSupportingDocRef.UserID = strUserID
                                            objSupportingDocRef.SequenceNumber = intSupportingDoc + 1

                                            ' Children of the supporting document element.
                                            ' Document ID and file name each overwrite on repeat,
                                            ' and text nodes are skipped.
                                            For Each xmlSupportingDocument As XmlNode In xmlBaseChild

                                                xmlBaseChildIdentifier = xmlSupportingDocument.ChildNodes
                                                xmlBaseTag = xmlSupportingDocument.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag

                                                        Case "cbc:DocumentID"
                                                            objSupportingDocRef.DocumentID = xmlSupportingDocument.InnerText.Trim


                                                            '46.Supporting document reference
                                                        Case "cbc:Filename"
                                                            objSupportingDocRef.FileName = xmlSupportingDocument.InnerText.Trim

                                                    End Select
                                                End If
                                            Next
                                            ' Appended after its children are read. The counter
                                            ' below then advances, so the next document gets the
                                            ' next sequence number.
                                            objInNonPaymentPermit.InNonPayment.SupportingDocRefs.Add(objSupportingDocRef)
                                            intSupportingDoc = intSupportingDoc + 1

                                        End If

                                    Case "cac:Invoice"

                                        ' The invoice object is built before the cap test and
                                        ' added only inside it.
                                        objInvoice = New Invoice
                                        ' The invoice carries the same job, CR and user keys as
                                        ' the other rows built by this method.
                                        objInvoice.JobNumber = strJobNumber
                                        objInvoice.CRNumber = strCRNumber
                                        objInvoice.UserID = strUserID

                                        If intInvoice < 20 Then
                                            ' Children of one cac:Invoice. Scalar fields overwrite
                                            ' on repeat, and charge blocks are read from their own
                                            ' child elements.
                                            For Each xmlInvoices As XmlNode In xmlBaseChild
                                                xmlBaseChildIdentifier = xmlInvoices.ChildNodes
                                                xmlBaseTag = xmlInvoices.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag
                                                        Case "cbc:InvoiceNumber"
                                                            ' The invoice number is stored as trimmed text.
                                                            objInvoice.InvoiceNumber = xmlInvoices.InnerText.Trim
                                                        Case "cbc:InvoiceDate"
                                                            ' Read by position as year, month and day from the
                                                            ' first eight characters. Shorter text throws
                                                            ' ArgumentOutOfRangeException.
                                                            objInvoice.InvoiceDate = New System.DateTime( _
                                                            Convert.ToInt32(xmlInvoices.InnerText.Trim.Substring(0, 4)) _
                                                            , Convert.ToInt32(xmlInvoices.InnerText.Trim.Substring(4, 2)) _
                                                            , Convert.ToInt32(xmlInvoices.InnerText.Trim.Substring(6, 2)))

                                                        Case "cac:SupplierManufacturerParty"
                                                            ' Children of the supplier or manufacturer block.
                                                            ' Text nodes are skipped.
                                                            For Each xmlInvoicesSupplier As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlInvoicesSupplier.ChildNodes
                                                                xmlBaseTag = xmlInvoicesSupplier.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        ' The supplier or manufacturer code overwrites on
                                                                        ' repeat.
                                                                        Case "cbc:CodeValue"
                                                                            '71.Supplier/Manufacturer JD No
                                                                            objInvoice.SupplierManufacturerCode = xmlInvoicesSupplier.InnerText.Trim
                                                                        Case "cbc:Name"
                                                                            '78.Supplier/Manufacturer Name
                                                                            If Len(objInvoice.SupplierManufacturerName1) <= 0 Then
                                                                                ' Only the first two supplier or manufacturer names
                                                                                ' are kept, and later ones are dropped.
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
                                                        ' The invoice total's amount, currency and exchange
                                                        ' rate come from child elements of this block.
                                                        Case "cac:TotalInvoiceValue"
                                                            'Amount
                                                            For Each xmlInvoicesBreakDown As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlInvoicesBreakDown.ChildNodes
                                                                xmlBaseTag = xmlInvoicesBreakDown.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:Amount"
                                                                            ' Parsed as Double with the current culture. Empty
                                                                            ' text throws FormatException.
                                                                            objInvoice.TotalInvoiceAmount = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                            ' The currency is found by attribute name anywhere
                                                                            ' in the attribute list. The item and summary
                                                                            ' quantities below differ: they look only at the
                                                                            ' first attribute.
                                                                            For Each attributeinvoiceTotal As XmlAttribute In xmlInvoicesBreakDown.Attributes
                                                                                ' Attributes are compared by XmlAttribute.Name,
                                                                                ' which includes any prefix, so the attribute must
                                                                                ' be named exactly currencyID.
                                                                                If attributeinvoiceTotal.Name = "currencyID" Then
                                                                                    objInvoice.TotalInvoiceCurrencyCode = attributeinvoiceTotal.Value
                                                                                End If
                                                                            Next
                                                                        Case "cbc:ExchangeRate"
                                                                            ' Exchange rates are parsed with the current
                                                                            ' culture, the same as the amounts.
                                                                            objInvoice.TotalInvoiceExchangeRate = Convert.ToDouble(xmlInvoicesBreakDown.InnerText.Trim)
                                                                    End Select
                                                                End If
                                                            Next
                                                        ' The freight charge follows the invoice total
                                                        ' pattern and adds a ChargePercent, which is also
                                                        ' parsed as Double.
                                                        Case "cac:FreightCharge"
                                                            For Each xmlInvoicesBreakDown As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlInvoicesBreakDown.ChildNodes
                                                                xmlBaseTag = xmlInvoicesBreakDown.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:Amount"
                                                                            ' The freight amount uses the same current-culture
                                                                            ' Double parsing as the invoice total.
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
                                                        ' The insurance charge has the same layout as the
                                                        ' freight charge: amount with its currency
                                                        ' attribute, exchange rate and percent.
                                                        Case "cac:InsuranceCharge"
                                                            For Each xmlInvoicesBreakDown As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlInvoicesBreakDown.ChildNodes
                                                                xmlBaseTag = xmlInvoicesBreakDown.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:Amount"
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
                                                        ' Other taxable charges use the same layout again.
                                                        ' Each of their values overwrites on repeat within
                                                        ' this invoice.
                                                        Case "cac:OtherTaxableCharge"
                                                            For Each xmlInvoicesBreakDown As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlInvoicesBreakDown.ChildNodes
                                                                xmlBaseTag = xmlInvoicesBreakDown.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:Amount"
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
                                            ' The invoice is appended after all of its children
                                            ' are read.
                                            objInNonPaymentPermit.InNonPayment.Invoices.Add(objInvoice)
                                        End If

                                    Case "inp:Item"
                                        ' Up to 50 items are read, and inp:Item elements beyond
                                        ' that are ignored. The new item is addressed by
                                        ' intPermitItem, which assumes Items had no entries when
                                        ' the declaration started.
                                        If intPermitItem < 50 Then
                                            ' The item is added before its children are read and
                                            ' then addressed by intPermitItem. If a child throws,
                                            ' the item stays in the list only partly filled.
                                            objInNonPaymentPermit.InNonPayment.Items.Add(New Item)
                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).JobNumber = strJobNumber
                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).CRNumber = strCRNumber
                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).UserID = strUserID

                                            ' Children of one item. Scalar fields overwrite on
                                            ' repeat, while descriptions, CASC products and
                                            ' shipping marks add rows.
                                            For Each xmlItem As XmlNode In xmlBaseChild
                                                xmlBaseChildIdentifier = xmlItem.ChildNodes
                                                xmlBaseTag = xmlItem.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag

                                                        Case "cbc:ItemSequenceNumeric"
                                                            ' The item's own SequenceNumber comes from the XML,
                                                            ' but ItemNumber on its child rows (descriptions,
                                                            ' CASC products, shipping marks) is intPermitItem +
                                                            ' 1. That is the item's position among the accepted
                                                            ' items. The two agree only when the reply numbers
                                                            ' its items 1, 2, 3 in document order.
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).SequenceNumber = Convert.ToInt32(xmlItem.InnerText.Trim)
                                                        ' The HS code is stored as trimmed text.
                                                        Case "cbc:ItemHarmonizedSystemCode"
                                                            '31.Commodity Code (6 Digit HSCode1)
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).HSCode() = xmlItem.InnerText.Trim

                                                        Case "cbc:GoodsDescription"
                                                            '31.Commodity Code Description (Descriptor1)
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions.Add(New ItemDescription)

                                                            ' Each cbc:GoodsDescription adds a new
                                                            ' ItemDescription and addresses it by intDoc. The
                                                            ' item's ItemDescriptions list must therefore have
                                                            ' no entries when the item starts. intDoc is reset
                                                            ' after each item.
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).DescriptionType() = "GDS"
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).JobNumber() = strJobNumber
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).CRNumber() = strCRNumber
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).UserID() = strUserID
                                                            ' The item number on the description row is the
                                                            ' position among accepted items, not the XML item
                                                            ' sequence.
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).ItemNumber() = intPermitItem + 1

                                                            ' The description is cut into 50-character slices
                                                            ' across Description1 to Description11, so at most
                                                            ' 550 characters are kept and the rest is dropped. A
                                                            ' 120-character text puts characters 1–50, 51–100
                                                            ' and 101–120 into the first three slots and leaves
                                                            ' the others empty. The entry was created just
                                                            ' above, so every empty-check passes and each slot
                                                            ' is considered.
                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description1) <= 0 Then
                                                                ' SequenceNumber is written again before every slot
                                                                ' check below. The value is intDoc + 1 each time, so
                                                                ' the repeats leave it unchanged.
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 50 Then
                                                                    ' For a 70-character description, Description1 gets
                                                                    ' characters 1 to 50.
                                                                    objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description1() = Mid(xmlItem.InnerText.Trim, 1, 50)
                                                                Else
                                                                    ' A description of 50 characters or fewer goes into
                                                                    ' Description1 whole.
                                                                    objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description1() = xmlItem.InnerText.Trim
                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description2) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 51 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description2() = Mid(xmlItem.InnerText.Trim, 51, 50)
                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description3) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 101 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description3() = Mid(xmlItem.InnerText.Trim, 101, 50)
                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description4) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 151 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description4() = Mid(xmlItem.InnerText.Trim, 151, 50)
                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description5) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 201 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description5() = Mid(xmlItem.InnerText.Trim, 201, 50)
                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description6) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 251 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description6() = Mid(xmlItem.InnerText.Trim, 251, 50)
                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description7) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 301 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description7() = Mid(xmlItem.InnerText.Trim, 301, 50)
                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description8) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 351 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description8() = Mid(xmlItem.InnerText.Trim, 351, 50)
                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description9) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 401 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description9() = Mid(xmlItem.InnerText.Trim, 401, 50)
                                                                End If
                                                            End If


                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description10) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 451 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description10() = Mid(xmlItem.InnerText.Trim, 451, 50)
                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description11) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).SequenceNumber() = intDoc + 1
                                                                If Len(xmlItem.InnerText.Trim) > 501 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemDescriptions(intDoc).Description11() = Mid(xmlItem.InnerText.Trim, 501, 50)
                                                                End If
                                                            End If

                                                            ' intDoc advances once per cbc:GoodsDescription, so
                                                            ' each description element gets its own row with its
                                                            ' own 1-based SequenceNumber.
                                                            intDoc = intDoc + 1
                                                        ' Quantities of the item. Each of the four values
                                                        ' below overwrites on repeat.
                                                        Case "cac:ItemQuantity"
                                                            '34.Statistical Quantity/UOM
                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlItem1.ChildNodes
                                                                xmlBaseTag = xmlItem1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        ' The statistical quantity and its unit. With
                                                                        ' several cbc:HarmonizedSystemQuantity elements, the
                                                                        ' last one decides both values.
                                                                        Case "cbc:HarmonizedSystemQuantity"
                                                                            ' Quantities are parsed as doubles with the current
                                                                            ' culture. Empty text throws FormatException.
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemQuantity() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                            ' Only the first attribute is checked. If unitCode
                                                                            ' is not the first attribute, or there is none, the
                                                                            ' UOM is left unset.
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemUOM() = xmlItem1.Attributes(0).Value
                                                                            End If
                                                                        ' The total dutiable quantity follows the same rule,
                                                                        ' with the unit read only from a first attribute
                                                                        ' named unitCode.
                                                                        Case "cbc:TotalDutiableQuantity"
                                                                            '36.Dutiable /Chargeable Weight/UOM
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).TotalDutiableQuantity() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).TotalDutiableUOM() = xmlItem1.Attributes(0).Value
                                                                            End If
                                                                        Case "cbc:DutiableQuantity"
                                                                            '36.Dutiable /Chargeable Weight/UOM
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).DutiableQuantity() = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).DutiableUOM() = xmlItem1.Attributes(0).Value
                                                                            End If
                                                                        Case "cbc:AlcoholPercent"
                                                                            ' The alcohol percentage is parsed as Double and
                                                                            ' carries no unit.
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).AlcoholPercentQuantity = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                    End Select
                                                                End If

                                                            Next

                                                        ' The country of origin is stored as trimmed text.
                                                        Case "cbc:OriginCountry"
                                                            '37.Country of Origin (OO)
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).CountryOrigin() = xmlItem.InnerText.Trim
                                                        Case "cac:TransactionValue"
                                                            ' This loop has no text-node filter. Whitespace
                                                            ' nodes reach the Select Case and match nothing.
                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlItem1.ChildNodes
                                                                xmlBaseTag = xmlItem1.Name
                                                                Select Case xmlBaseTag
                                                                    ' The CIF/FOB value is parsed as Double with the
                                                                    ' current culture.
                                                                    Case "cbc:ItemCIFFOBValue"
                                                                        '38.CIF/FOB Value
                                                                        objInNonPaymentPermit.InNonPayment.Items(intPermitItem).CIFFOBAmount = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                    Case "cbc:LastSellingPriceValue"
                                                                        '39.Price Details – Last Selling Price
                                                                        objInNonPaymentPermit.InNonPayment.Items(intPermitItem).LastSellingPriceAmount = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                    ' The unit price block carries an amount with a
                                                                    ' currency attribute and an exchange rate.
                                                                    Case "cac:UnitPriceValue"

                                                                        ' Enumerating the node walks its child nodes, the
                                                                        ' same as ChildNodes.
                                                                        For Each xmlItem1a As XmlNode In xmlItem1
                                                                            xmlBaseTag = xmlItem1a.Name
                                                                            If Not xmlBaseTag = "#text" Then
                                                                                Select Case xmlBaseTag
                                                                                    ' Unit price amount, parsed as Double.
                                                                                    Case "cbc:Amount"
                                                                                        '41.Statistical Unit Price (currency)
                                                                                        objInNonPaymentPermit.InNonPayment.Items(intPermitItem).UnitPriceAmount = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                        If xmlItem1a.Attributes(0).Name = "currencyID" Then
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).UnitPriceCurrencyCode = xmlItem1a.Attributes(0).Value
                                                                                        End If
                                                                                    ' The unit price exchange rate is parsed as Double
                                                                                    ' with the current culture.
                                                                                    Case "cbc:ExchangeRate"
                                                                                        '42.Statistical Unit Price (Exch.Rate)
                                                                                        objInNonPaymentPermit.InNonPayment.Items(intPermitItem).UnitPriceExchangeRate = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            Next
                                                        ' The optional charge carries an amount with a
                                                        ' currency attribute and an exchange rate. Text
                                                        ' nodes are skipped.
                                                        Case "cac:OptionalItemCharge"
                                                            '43. Dumping Duty Per – Unit (currency) 44.Dumping Duty Per – Unit (Exch.Rates)

                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildMeasurement = xmlItem1.ChildNodes
                                                                xmlBaseTag = xmlItem1.Name

                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:Amount"
                                                                            ' The optional charge amount is parsed as Double.
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).OptionalItemChargeAmount = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes(0).Name = "currencyID" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).OptionalItemChargeCurrencyCode = xmlItem1.Attributes(0).Value
                                                                            End If
                                                                        ' The optional charge exchange rate is parsed as
                                                                        ' Double.
                                                                        Case "cbc:ExchangeRate"
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).OptionalItemChargeExchangeRate = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                    End Select
                                                                End If
                                                            Next

                                                        Case "cac:CASCProduct"
                                                            ' intHCPC counts CASC products within the current
                                                            ' item here, capped at five per item. It is reset
                                                            ' after each item, so every item numbers its
                                                            ' products from 1.
                                                            If intHCPC < 5 Then
                                                                ' A new product object for each accepted
                                                                ' cac:CASCProduct, filled from its children before
                                                                ' it is attached to the item.
                                                                objItemCASCProduct = New ItemCASCProduct
                                                                objItemCASCProduct.JobNumber() = strJobNumber
                                                                objItemCASCProduct.CRNumber() = strCRNumber
                                                                objItemCASCProduct.UserID = strUserID

                                                                ' ItemNumber is the item's position among accepted
                                                                ' items, the same rule used for descriptions and
                                                                ' shipping marks.
                                                                objItemCASCProduct.ItemNumber() = intPermitItem + 1
                                                                ' Additional identifications inherit this product's
                                                                ' 1-based position as their SequenceNumber and
                                                                ' number themselves with AdditionalSequenceNumber.
                                                                objItemCASCProduct.SequenceNumber() = intHCPC + 1

                                                                ' Children of one CASC product. Text nodes are
                                                                ' skipped.
                                                                For Each xmlItemHPCPC As XmlNode In xmlBaseChildIdentifier

                                                                    xmlBaseChildDetail = xmlItemHPCPC.ChildNodes
                                                                    xmlBaseTag = xmlItemHPCPC.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            ' The controlled item code is stored as trimmed
                                                                            ' text. Additional identifications read after it
                                                                            ' copy this value.
                                                                            Case "cbc:CASCProductCode"
                                                                                '114.Controlled Item Code
                                                                                objItemCASCProduct.CASCProductCode() = xmlItemHPCPC.InnerText.Trim
                                                                            ' Parsed as Double with the current culture. The
                                                                            ' unit is taken only from a first attribute named
                                                                            ' unitCode.
                                                                            Case "cbc:CASCProductQuantity"
                                                                                '116.Quota Purchased/Import Qty/UOM
                                                                                objItemCASCProduct.CASCProductQuantity() = Convert.ToDouble(xmlItemHPCPC.InnerText.Trim)

                                                                                If xmlItemHPCPC.Attributes.Count > 0 AndAlso xmlItemHPCPC.Attributes(0).Name = "unitCode" Then
                                                                                    objItemCASCProduct.CASCProductUOM() = xmlItemHPCPC.Attributes(0).Value
                                                                                End If

                                                                            Case "cac:AdditionalCASCIdentification"
                                                                                ' At most 50 additional identifications are kept per
                                                                                ' product, and the counter advances only when one is
                                                                                ' added.
                                                                                If intHPCPC < 50 Then
                                                                                    ' The identification is added and then addressed by
                                                                                    ' intHPCPC. That index points at the new row because
                                                                                    ' the product object was created with this element's
                                                                                    ' loop still at its first accepted identification.
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals.Add(New ItemCASCProductAdditional)
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).JobNumber() = strJobNumber
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).CRNumber() = strCRNumber
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).UserID() = strUserID

                                                                                    ' Like the product, each identification carries the
                                                                                    ' item's position among accepted items.
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).ItemNumber() = intPermitItem + 1
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).SequenceNumber() = intHCPC + 1
                                                                                    ' For the second identification in the third product
                                                                                    ' of the first item, this row gets ItemNumber 1,
                                                                                    ' SequenceNumber 3 and AdditionalSequenceNumber 2.
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).AdditionalSequenceNumber() = intHPCPC + 1
                                                                                    ' Copies the product code read so far in this
                                                                                    ' cac:CASCProduct. cbc:CASCProductCode therefore has
                                                                                    ' to appear before cac:AdditionalCASCIdentification
                                                                                    ' in the reply for the additional row to carry the
                                                                                    ' code.
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC).CASCProductCode = objItemCASCProduct.CASCProductCode.Trim

                                                                                    ' The three CASC codes each overwrite on repeat
                                                                                    ' within one identification. Text nodes are skipped.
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
                                                                                    ' Advances only for accepted identifications, so
                                                                                    ' AdditionalSequenceNumber runs 1, 2, 3 without gaps
                                                                                    ' within a product.
                                                                                    intHPCPC = intHPCPC + 1
                                                                                End If

                                                                            Case "cac:EndUseDescription"

                                                                                For Each xmlItemHPCPC1 As XmlNode In xmlBaseChildDetail

                                                                                    xmlBaseTag = xmlItemHPCPC1.Name

                                                                                    If xmlBaseTag.Equals("cbc:EndUseLine") Then
                                                                                        If Len(objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC - 1).EndUseDescription1) <= 0 Then
                                                                                            objItemCASCProduct.ItemCASCProductAdditionals(intHPCPC - 1).EndUseDescription1 = xmlItemHPCPC1.InnerText.Trim
                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                        End Select
                                                                    End If
                                                                Next

                                                                ' intHPCPC goes back to zero before the next
                                                                ' product. intHCPC advances only for accepted
                                                                ' products, so product sequence numbers have no
                                                                ' gaps.
                                                                intHPCPC = 0
                                                                intHCPC = intHCPC + 1
                                                                ' The product is attached to the item after all of
                                                                ' its children are read, so products keep document
                                                                ' order.
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemCASCProducts.Add(objItemCASCProduct)
                                                            End If
                                                        ' The brand is stored as trimmed text, and a repeat
                                                        ' overwrites it.
                                                        Case "cbc:BrandName"
                                                            '50.Brand Of Cigarette
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).BrandName() = xmlItem.InnerText.Trim

                                                            '51.Model/Type
                                                        Case "cbc:ModelDescription"
                                                            ' The model description is stored as trimmed text.
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ModelDescription() = xmlItem.InnerText.Trim

                                                        Case "cbc:DangerousGoodsIndicator"
                                                            ' Only the text "true" sets "Y". Any other value
                                                            ' leaves DangerousGoodsIndicator as it was rather
                                                            ' than clearing it.
                                                            If xmlItem.InnerText.Trim = "true" Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).DangerousGoodsIndicator() = "Y"
                                                            End If

                                                        Case "cac:PackingDescription"
                                                            '56/57. Outer (Qty/UOM)
                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseTag = xmlItem1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:OuterPackQuantity"
                                                                            ' Pack quantities are parsed as whole numbers, and a
                                                                            ' value with a decimal part throws FormatException.
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).OuterPackQuantity = Convert.ToInt32(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).OuterPackUOM() = xmlItem1.Attributes(0).Value
                                                                            End If
                                                                        Case "cbc:InPackQuantity"

                                                                            ' Inner-level pack quantities follow the same
                                                                            ' whole-number parsing and unit rule as the outer
                                                                            ' pack.
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).InPackQuantity = Convert.ToInt32(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).InPackUOM() = xmlItem1.Attributes(0).Value
                                                                            End If

                                                                        Case "cbc:InnerPackQuantity"
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).InnerPackQuantity = Convert.ToInt32(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).InnerPackUOM() = xmlItem1.Attributes(0).Value
                                                                            End If

                                                                        Case "cbc:InmostPackQuantity"
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).InmostPackQuantity = Convert.ToInt32(xmlItem1.InnerText.Trim)
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).InmostPackUOM() = xmlItem1.Attributes(0).Value
                                                                            End If

                                                                    End Select
                                                                End If
                                                            Next

                                                        Case "cac:ShippingMarksInformation"
                                                            ' At most 31 shipping-marks entries are considered
                                                            ' per item. intSOC is reset after each item, so each
                                                            ' item numbers its marks from 1.
                                                            If intSOC < 31 Then
                                                                ' Children of one cac:ShippingMarksInformation. Each
                                                                ' cbc:ShippingMarks child adds its own row, and text
                                                                ' nodes are skipped.
                                                                For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                    xmlBaseTag = xmlItem1.Name
                                                                    If Not xmlBaseTag = "#text" Then
                                                                        Select Case xmlBaseTag
                                                                            Case "cbc:ShippingMarks"
                                                                                ' The row is added and then addressed by intSOC,
                                                                                ' which counts the marks rows added to this item so
                                                                                ' far.
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers.Add(New ItemMarksAndNumbers)
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).JobNumber = strJobNumber
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).CRNumber = strCRNumber
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).UserID = strUserID
                                                                                ' Like the other child rows, the marks row carries
                                                                                ' the item's position among accepted items as its
                                                                                ' ItemNumber.
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).ItemNumber = intPermitItem + 1
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).SequenceNumber = intSOC + 1
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemMarksAndNumbers(intSOC).MarksAndNumbers = xmlItem1.InnerText.Trim
                                                                                ' Advances once per cbc:ShippingMarks, so marks
                                                                                ' number 1, 2, 3 across all shipping-marks blocks of
                                                                                ' the same item.
                                                                                intSOC = intSOC + 1

                                                                        End Select
                                                                    End If

                                                                Next

                                                            End If

                                                        Case "cac:LotIdentification"

                                                            ' This loop has no text-node filter. Whitespace
                                                            ' nodes match no case. Lot numbers and marking each
                                                            ' overwrite on repeat.
                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseTag = xmlItem1.Name
                                                                Select Case xmlBaseTag
                                                                    Case "cbc:CurrentLotNumber"
                                                                        objInNonPaymentPermit.InNonPayment.Items(intPermitItem).CurrentLotNumber = xmlItem1.InnerText.Trim
                                                                    Case "cbc:PreviousLotNumber"
                                                                        objInNonPaymentPermit.InNonPayment.Items(intPermitItem).PreviousLotNumber = xmlItem1.InnerText.Trim

                                                                    Case "cbc:Marking"
                                                                        objInNonPaymentPermit.InNonPayment.Items(intPermitItem).Marking = xmlItem1.InnerText.Trim
                                                                End Select
                                                            Next

                                                        ' The inbound house bill number is a direct child of
                                                        ' the item, stored as trimmed text.
                                                        Case "cbc:InHAWBHUCRHBLNumber"
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).InHAWBHUCRHBLNumber = xmlItem.InnerText.Trim

                                                        Case "cbc:OutHAWBHUCRHBLNumber"
                                                            '57.HAWB/HUCR/House BL Number(Out)
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).OutHAWBHUCRHBLNumber = xmlItem.InnerText.Trim

                                                        Case "cbc:ItemInvoiceNumber"
                                                            ' The item's invoice number is stored as text. It is
                                                            ' not matched against the invoices read earlier.
                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ItemInvoiceNumber() = xmlItem.InnerText.Trim

                                                        Case "cac:MotorVehicle"

                                                            ' Motor vehicle details. Text nodes are skipped.
                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlItem1.ChildNodes
                                                                xmlBaseTag = xmlItem1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        Case "cbc:EngineCapacity"
                                                                            '63.Engine Capacity (cc)
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).EngineCapacityValue = Convert.ToDouble(xmlItem1.InnerText.Trim)
                                                                            ' The engine capacity unit is read only from a first
                                                                            ' attribute named unitCode, like the quantities.
                                                                            If xmlItem1.Attributes.Count > 0 AndAlso xmlItem1.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intPermitItem).EngineCapacityCode = xmlItem1.Attributes(0).Value
                                                                            End If


                                                                            '69.Original/First Registration Date
                                                                        Case "cbc:OriginalRegistrationDate"
                                                                            ' Same eight-character year, month and day layout as
                                                                            ' the other date fields.
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).OriginalRegistrationDate() = New System.DateTime( _
                                                                                                                    Convert.ToInt32(xmlItem1.InnerText.Trim.Substring(0, 4)) _
                                                                                                                    , Convert.ToInt32(xmlItem1.InnerText.Trim.Substring(4, 2)) _
                                                                                                                    , Convert.ToInt32(xmlItem1.InnerText.Trim.Substring(6, 2)))
                                                                    End Select
                                                                End If
                                                            Next


                                                        Case "cac:Tariff"

                                                            ' Tariff details. The preferential code is a direct
                                                            ' child, and each tax block has its own nested loop.
                                                            For Each xmlItem1 As XmlNode In xmlBaseChildIdentifier
                                                                xmlBaseChildDetail = xmlItem1.ChildNodes
                                                                xmlBaseTag = xmlItem1.Name
                                                                If Not xmlBaseTag = "#text" Then
                                                                    Select Case xmlBaseTag
                                                                        ' Matched by the element name exactly as spelled
                                                                        ' here, so the reply must use this spelling.
                                                                        Case "cbc:PerferentialCode"
                                                                            '35. Preferential Code
                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).PreferentialCode() = xmlItem1.InnerText.Trim


                                                                        Case "cac:GoodsAndServicesTax"

                                                                            For Each xmlItem1a As XmlNode In xmlBaseChildDetail

                                                                                xmlBaseTag = xmlItem1a.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        ' The GST percentage is parsed as a whole number, so
                                                                                        ' "7.5" throws FormatException. The GST amount below
                                                                                        ' is parsed as Double.
                                                                                        Case "cbc:GoodsAndServicesTaxPercent"
                                                                                            '49. GST Of Charges (%)
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).GoodsServicesTaxPercent = Convert.ToInt32(xmlItem1a.InnerText.Trim)

                                                                                        Case "cbc:GoodsAndServicesTaxAmount"
                                                                                            '50.Amount Of GST Charges (RM)
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).GoodsServicesTaxAmount = Convert.ToDouble(xmlItem1a.InnerText.Trim)

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:ExciseDuty"

                                                                            ' Excise duty rate, unit and amount. Rate and amount
                                                                            ' are Doubles, the unit stays as text, and each
                                                                            ' overwrites on repeat.
                                                                            For Each xmlItem1a As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseTag = xmlItem1a.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:DutyRate"
                                                                                            '45. Excise Duty (Rate)
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ExciseDutyRateValue() = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                        Case "cbc:DutyRateUnit"
                                                                                            '46.Excise Duty (UOM)
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ExciseDutyRateUOM() = xmlItem1a.InnerText.Trim
                                                                                        Case "cbc:DutyAmount"
                                                                                            '47.Amount of Excise Duty (Rm)
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).ExciseDutyRateAmount() = Convert.ToDouble(xmlItem1a.InnerText.Trim)

                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:CustomsDuty"

                                                                            ' Customs duty rate, unit and amount, read the same
                                                                            ' way as the excise duty.
                                                                            For Each xmlItem1a As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseTag = xmlItem1a.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:DutyRate"
                                                                                            '43. Customs Duty (Rate)
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).CustomsDutyRateValue() = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                        Case "cbc:DutyRateUnit"
                                                                                            '44.Customs Duty (UOM)
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).CustomsDutyRateUOM() = xmlItem1a.InnerText.Trim
                                                                                        Case "cbc:DutyAmount"
                                                                                            '45.Amount of Customs Duty (Rm)
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).CustomsDutyRateAmount() = Convert.ToDouble(xmlItem1a.InnerText.Trim)
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "cac:OtherTax"

                                                                            ' Other tax rate, unit and amount, read the same way
                                                                            ' as the customs and excise duties.
                                                                            For Each xmlItem1a As XmlNode In xmlBaseChildDetail
                                                                                xmlBaseTag = xmlItem1a.Name
                                                                                If Not xmlBaseTag = "#text" Then
                                                                                    Select Case xmlBaseTag
                                                                                        Case "cbc:DutyRate"
                                                                                            '47. Import Duty (Rate)
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).OtherTaxRateValue() = Convert.ToDouble(xmlItem1a.InnerText.Trim)

                                                                                        Case "cbc:DutyRateUnit"
                                                                                            '48. Import Duty (UOM) TAX
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).OtherTaxRateUOM() = xmlItem1a.InnerText.Trim

                                                                                        Case "cbc:DutyAmount"
                                                                                            '49. Amount of Import Duty (Rm)
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intPermitItem).OtherTaxAmount() = Convert.ToDouble(xmlItem1a.InnerText.Trim)

                                                                                    End Select
                                                                                End If
                                                                            Next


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

                                            ' Advances only for accepted items, so the next
                                            ' inp:Item is added at the next index and its child
                                            ' rows get ItemNumber one higher.
                                            intPermitItem = intPermitItem + 1
                                        End If

                                    Case "inp:Summary"
                                        ' Summary children. Each total overwrites on repeat, and
                                        ' text nodes are skipped.
                                        For Each xmlDeclarantInfo15 As XmlNode In xmlBaseChild
                                            xmlBaseChildIdentifier = xmlDeclarantInfo15.ChildNodes

                                            xmlBaseTag = xmlDeclarantInfo15.Name
                                            If Not xmlBaseTag = "#text" Then
                                                Select Case xmlBaseTag
                                                    Case "cbc:NumberOfItems"
                                                        ' The count is taken from the reply as given. It is
                                                        ' not compared with the items read above, which stop
                                                        ' at 50.
                                                        objInNonPaymentPermit.InNonPayment.Summary.NumberOfItems() = Convert.ToInt32(xmlDeclarantInfo15.InnerText.Trim)
                                                    Case "cbc:TotalCIFFOBValue"
                                                        ' Parsed as Double with the current culture.
                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalCIFFOBAmount() = Convert.ToDouble(xmlDeclarantInfo15.InnerText.Trim)

                                                    Case "cbc:TotalOuterPack"
                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalOuterPackValue() = Convert.ToDouble(xmlDeclarantInfo15.InnerText.Trim)
                                                        ' Only the first attribute is checked for unitCode.
                                                        If xmlDeclarantInfo15.Attributes.Count > 0 AndAlso xmlDeclarantInfo15.Attributes(0).Name = "unitCode" Then
                                                            objInNonPaymentPermit.InNonPayment.Summary.TotalOuterPackUOM() = xmlDeclarantInfo15.Attributes(0).Value
                                                        End If

                                                    ' The gross weight unit is read only from a first
                                                    ' attribute named unitCode.
                                                    Case "cbc:TotalGrossWeight"
                                                        '120.Individual Total Gross Weight
                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalGrossWeightValue() = Convert.ToDouble(xmlDeclarantInfo15.InnerText.Trim)

                                                        If xmlDeclarantInfo15.Attributes.Count > 0 AndAlso xmlDeclarantInfo15.Attributes(0).Name = "unitCode" Then
                                                            objInNonPaymentPermit.InNonPayment.Summary.TotalGrossWeightUOM() = xmlDeclarantInfo15.Attributes(0).Value
                                                        End If


                                                    Case "cac:TotalTariff"
                                                        ' Tariff totals. Each total is parsed as Double with
                                                        ' the current culture and overwrites on repeat.
                                                        For Each xmlDeclarantInfo15a As XmlNode In xmlBaseChildIdentifier
                                                            xmlBaseTag = xmlDeclarantInfo15a.Name
                                                            If Not xmlBaseTag = "#text" Then

                                                                Select Case xmlBaseTag
                                                                    Case "cbc:TotalGoodsAndServicesTaxAmount"
                                                                        '74.Total GST Charges (Rm)
                                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalGoodsServicesTaxAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)

                                                                    Case "cbc:TotalExciseDutyAmount"
                                                                        '71.Excise Duty (Rm)
                                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalExciseDutyAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)

                                                                    Case "cbc:TotalCustomsDutyAmount"
                                                                        '72.Customs Duty (Rm)
                                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalCustomsDutyAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)

                                                                    Case "cbc:TotalOtherTaxAmount"
                                                                        '73.Other Charge (Rm)
                                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalOtherTaxAmount() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)
                                                                    Case "cbc:TotalAmountPayable"
                                                                        '182.Amount Payable (Rm)
                                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalAmountPayable() = Convert.ToDouble(xmlDeclarantInfo15a.InnerText.Trim)
                                                                End Select
                                                            End If
                                                        Next

                                                End Select
                                            End If
                                        Next
                                End Select
                            End If
                        Next

                        ' Clears the shared counters when the declaration ends, so the cac:Permit
                        ' node read afterwards starts its condition indexes at zero.
                        intHCPC = 0
                        intPermitCondition = 0
                        intInvoice = 0
                        intPermitItem = 0

                    Case "cac:Permit"
                        ' Both condition lists are replaced with new collections. Conditions from
                        ' any earlier cac:Permit node are therefore dropped. The indexing below by
                        ' intHCPC and intPermitCondition expects these new collections to start
                        ' with no entries.
                        objInNonPaymentPermit.Permit.SCApprovalConditions = New PermitApprovalConditions(strJobNumber, strCRNumber, strUserID, "SCA", False)
                        objInNonPaymentPermit.Permit.CAApprovalConditions = New PermitApprovalConditions(strJobNumber, strCRNumber, strUserID, "CAA", False)

                        ' Children of cac:Permit. Text nodes are skipped, and only the cases below
                        ' are read.
                        For Each xmlPermit As XmlNode In xmlBaseList
                            xmlBaseChild = xmlPermit.ChildNodes
                            xmlBaseTag = xmlPermit.Name
                            If Not xmlBaseTag = "#text" Then
                                Select Case xmlBaseTag
                                    Case "cbc:PermitNumber"
                                        ' Permit values are read from the cac:Permit node, a
                                        ' sibling of inp:Declaration at the top level.
                                        objInNonPaymentPermit.Permit.PermitNumber = xmlPermit.InnerText.Trim

                                    Case "cbc:CertificateNumber"
                                        ' The certificate number is stored as trimmed text.
                                        objInNonPaymentPermit.Permit.CertificateNumber = xmlPermit.InnerText.Trim
                                    Case "cbc:OriginalApprovalDatetime"

                                        ' Same fixed 14-character layout as the submission time,
                                        ' marked as local time.
                                        objInNonPaymentPermit.Permit.OriginalApprovalDate() = New System.DateTime( _
                                                  Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(0, 4)) _
                                                , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(4, 2)) _
                                                , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(6, 2)) _
                                                , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(8, 2)) _
                                                , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(10, 2)) _
                                                , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    Case "cac:PermitValidityPeriod"
                                        ' Start and end dates of the validity period. Text nodes
                                        ' are skipped.
                                        For Each xmlPermit1 As XmlNode In xmlBaseChild
                                            xmlBaseTag = xmlPermit1.Name
                                            If Not xmlBaseTag = "#text" Then
                                                Select Case xmlBaseTag
                                                    Case "cbc:StartDate"
                                                        ' Validity dates are read by position as year, month
                                                        ' and day from the first eight characters.
                                                        objInNonPaymentPermit.Permit.PermitValidityStartDate() = New System.DateTime( _
                                                            Convert.ToInt32(xmlPermit1.InnerText.Trim.Substring(0, 4)) _
                                                            , Convert.ToInt32(xmlPermit1.InnerText.Trim.Substring(4, 2)) _
                                                            , Convert.ToInt32(xmlPermit1.InnerText.Trim.Substring(6, 2)))
                                                    ' Built without a DateTimeKind, so the value is at
                                                    ' midnight with Kind Unspecified. The CStr call at
                                                    ' the end therefore shows it as a date only.
                                                    Case "cbc:EndDate"
                                                        objInNonPaymentPermit.Permit.PermitValidityEndDate() = New System.DateTime( _
                                                        Convert.ToInt32(xmlPermit1.InnerText.Trim.Substring(0, 4)) _
                                                        , Convert.ToInt32(xmlPermit1.InnerText.Trim.Substring(4, 2)) _
                                                        , Convert.ToInt32(xmlPermit1.InnerText.Trim.Substring(6, 2)))
                                                End Select
                                            End If
                                        Next

                                    ' The CA approval time uses the same fixed 14-character layout
                                    ' and is marked Local.
                                    Case "cbc:CAApprovalDatetime"
                                        objInNonPaymentPermit.Permit.CAApprovalDateTime() = New System.DateTime( _
                                        Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(0, 4)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(4, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(6, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(8, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(10, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    Case "cbc:PermitApprovalDatetime"
                                        objInNonPaymentPermit.Permit.PermitApprovalDateTime() = New System.DateTime( _
                                        Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(0, 4)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(4, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(6, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(8, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(10, 2)) _
                                        , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

                                        ' The approval time is stored twice: once with its time of
                                        ' day, and once date-only at midnight.
                                        objInNonPaymentPermit.Permit.PermitApprovalDate() = New System.DateTime( _
                                            Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(0, 4)) _
                                            , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(4, 2)) _
                                            , Convert.ToInt32(xmlPermit.InnerText.Trim.Substring(6, 2)))
                                    Case "cac:CAApprovalCondition"
                                        ' intHCPC indexes CA conditions here, capped at 20. It
                                        ' starts from zero because of the resets after the
                                        ' declaration and after each top-level node.
                                        If intHCPC < 20 Then
                                            ' The condition is added to the new
                                            ' CAApprovalConditions collection and then addressed
                                            ' by intHCPC.
                                            objInNonPaymentPermit.Permit.CAApprovalConditions.Add(New PermitApprovalCondition)
                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intHCPC).JobNumber = strJobNumber
                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intHCPC).CRNumber = strCRNumber
                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intHCPC).UserID = strUserID
                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intHCPC).SequenceNumber = intHCPC + 1

                                            ' Children of one CA condition. Agency code and
                                            ' condition code are trimmed, while the description is
                                            ' handled as described below.
                                            For Each xmlPermit1 As XmlNode In xmlBaseChild
                                                xmlBaseTag = xmlPermit1.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag
                                                        Case "cbc:AgencyCode"
                                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intHCPC).AgencyCode() = xmlPermit1.InnerText.Trim

                                                        Case "cbc:ConditionCode"
                                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intHCPC).ConditionCode() = xmlPermit1.InnerText.Trim

                                                        Case "cbc:ConditionDescription"
                                                            ' Descriptions over 512 characters go through
                                                            ' RemoveExtraSpaces. Shorter ones are stored as they
                                                            ' arrive, untrimmed, unlike the other fields in this
                                                            ' method. The length test counts the raw text,
                                                            ' surrounding whitespace included.
                                                            If Len(xmlPermit1.InnerText) > 512 Then
                                                                ' RemoveExtraSpaces receives the raw, untrimmed
                                                                ' text.
                                                                objInNonPaymentPermit.Permit.CAApprovalConditions(intHCPC).ConditionCodeDescription1() = RemoveExtraSpaces(xmlPermit1.InnerText)
                                                            Else
                                                                objInNonPaymentPermit.Permit.CAApprovalConditions(intHCPC).ConditionCodeDescription1() = xmlPermit1.InnerText
                                                            End If
                                                    End Select
                                                End If
                                            Next

                                            ' Advances only inside the cap, so CA condition
                                            ' sequence numbers run from 1 without gaps.
                                            intHCPC = intHCPC + 1
                                        End If

                                    Case "cac:SCApprovalCondition"
                                        ' SC conditions are capped at 20 and numbered from 1 by
                                        ' intPermitCondition, independently of the CA conditions.
                                        If intPermitCondition < 20 Then
                                            ' The condition is added to the new
                                            ' SCApprovalConditions collection and addressed by
                                            ' intPermitCondition.
                                            objInNonPaymentPermit.Permit.SCApprovalConditions.Add(New PermitApprovalCondition)
                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).JobNumber = strJobNumber
                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).CRNumber = strCRNumber
                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).UserID = strUserID
                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).SequenceNumber = intPermitCondition + 1

                                            ' Children of one SC condition, read the same way as a
                                            ' CA condition: trimmed codes and a description that
                                            ' is left untrimmed.
                                            For Each xmlPermit1 As XmlNode In xmlBaseChild
                                                xmlBaseTag = xmlPermit1.Name
                                                If Not xmlBaseTag = "#text" Then
                                                    Select Case xmlBaseTag
                                                        Case "cbc:AgencyCode"
                                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).AgencyCode() = xmlPermit1.InnerText.Trim
                                                        Case "cbc:ConditionCode"
                                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).ConditionCode() = xmlPermit1.InnerText.Trim
                                                        Case "cbc:ConditionDescription"
                                                            If Len(xmlPermit1.InnerText) > 512 Then
                                                                objInNonPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).ConditionCodeDescription1() = RemoveExtraSpaces(xmlPermit1.InnerText)
                                                            Else
                                                                objInNonPaymentPermit.Permit.SCApprovalConditions(intPermitCondition).ConditionCodeDescription1() = xmlPermit1.InnerText
                                                            End If
                                                    End Select
                                                End If
                                            Next
                                            ' The counter advances only inside the cap, so it
                                            ' always equals the number of SC conditions added.
                                            intPermitCondition = intPermitCondition + 1
                                        End If

                                End Select
                            End If
                        Next
                End Select
                ' Reset after each top-level node, so a following cac:Permit indexes its
                ' conditions from zero.
                intHCPC = 0
                intPermitCondition = 0
            End If
        Next

        'update message status here to R
        CheckAndClearStatusMessage(strJobNumber, strCRNumber, strUserID)
        ' Reached only when every node parsed without an exception. The message type update
        ' follows the status check.
        objInNonPaymentPermit.Update_MessageType()


        ' Reloads the stored INPPMT message for this job, CR number and user before marking it
        ' received.
        objTradeNetMessage = New TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        ' The message type is set before LoadRecord, so the call runs with both the constructor's
        ' keys and this type already on the object.
        objTradeNetMessage.MessageType = "INPPMT"
        objTradeNetMessage.LoadRecord()

        ' DateSubmitted is read from the loaded record and assigned back unchanged. Only
        ' DateReceived takes the current local time.
        Dim dt1 As DateTime = objTradeNetMessage.DateSubmitted

        objTradeNetMessage.DateSubmitted = dt1
        ' The print indicator, received time and status are all set before the single Update call
        ' below.
        objTradeNetMessage.PermitPrintIndicator = True
        ' DateTime.Now gives local time with Kind Local.
        objTradeNetMessage.DateReceived = DateTime.Now

        objTradeNetMessage.MessageStatus = "R"
        ' A single Update carries the print indicator, received time and status set above. Fields
        ' not touched here go out as LoadRecord left them.
        objTradeNetMessage.Update()

        ' The header is loaded and written back, with no field changed in this method.
        Dim objTradeNetHeaderMessage As New Header(strJobNumber, strCRNumber, strUserID, True)
        ' The header uses the same keys and message type as the message record above.
        objTradeNetHeaderMessage.MessageType = "INPPMT"
        objTradeNetHeaderMessage.LoadRecord()

        objTradeNetHeaderMessage.Update()

        Dim reports As New CalnoRix.Reports.Reports
        ' The audit text joins the job number and message type with a slash. For job number "J1"
        ' it reads "Receive Document References : J1/INPPMT".
        reports.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " & strJobNumber & "/" & "INPPMT")
        ' Drops the local reference once the single audit entry is written. The object is not used
        ' again.
        reports = Nothing

        ' The dates are turned into text with CStr. That output follows the current culture and
        ' leaves out the time part when it is midnight, so the validity dates appear as dates
        ' only. The status code "0" and "Success" are passed whatever the parsed content held. If
        ' the reply had no cac:Permit node, the permit values passed here are whatever the permit
        ' object held before.
        UpdatetPermitStatus(objTradeNetMessage.ReceivedInterchangeNumber, "0", "Success", objInNonPaymentPermit.Permit.PermitNumber, CStr(objInNonPaymentPermit.Permit.PermitApprovalDateTime) _
                             , CStr(objInNonPaymentPermit.Permit.PermitValidityStartDate), CStr(objInNonPaymentPermit.Permit.PermitValidityEndDate))

        ' Returns the message record, not the permit. The caller gets the filled permit through
        ' the ByRef argument.
        Return objTradeNetMessage


    End Function

End Class
