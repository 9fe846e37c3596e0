Imports System.Xml
Imports CalnoRix.Reports
Imports CalnoRix.Utilities
Imports System.Data.SqlClient
Imports TradEPermit.UC

Partial Public Class NewTradeNetResponseXML

#Region "Save Inward Non Payment Relevant Permit"

    'Save into Archieve Permit Data Set
    Private Shared Function saveArchiveInNonPaymentPermit(ByRef objInNonPaymentPermit As InNonPaymentPermit, ByVal strUserID As String, ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strRecipientID As String, ByVal xmlBase2 As XmlNodeList) As TradeNetMessage

        ' This reads every top-level node of xmlBase2 into the permit passed in, then saves the
        ' permit. It then marks the INPPMT message record received, using the submitted and
        ' received times found in the message. Finally it saves the header, writes one audit entry
        ' and returns the updated message record. Top-level nodes whose names are not handled are
        ' skipped without error.
        Dim strInfoType As String
        Dim dtDateReceived As Date
        Dim dtDateSubmitted As Date

        ' Holds the position of the item being filled in Items. It is also the base for the item
        ' number, intItemNum + 1, written into every description, CASC product, CASC additional
        ' and shipping-mark row of that item. It moves only when an item is actually added, is
        ' tested against the cap of 50 and is cleared when the declaration ends.
        Dim intItemNum As Integer = 0
        ' Only the invoice block reads this value, as the limit test made before an invoice's
        ' children are read. The declaration-end reset is the only other place that writes it.
        Dim intInvNum As Integer = 0
        ' Counts the supporting document references kept, and supplies their sequence numbers as
        ' count + 1. None of the resets in this method touch it, so the count and the cap of 10
        ' run across the whole node list rather than per declaration. Example: three references
        ' give sequence numbers 1, 2 and 3, and an eleventh reference is skipped whole.
        Dim intDocRefNum As Integer = 0
        ' Index and numbering base for the SC approval conditions of a cac:Permit node. It is
        ' cleared after the declaration and after every top-level node. Each cac:Permit node
        ' therefore starts its SC list at index 0 and sequence number 1, which matches the fresh
        ' collection that node creates.
        Dim intPC As Integer = 0
        ' intAC is shared by several blocks: the header procedure codes, the cargo transport
        ' equipment, the CASC products of one item and the CA approval conditions. Each block uses
        ' it as the index of the element it has just added. That index points at the right element
        ' only when the list held exactly intAC entries before the Add. This is why intAC is set
        ' back to zero after the header, after the cargo, after each item, after the declaration
        ' and after every top-level node. Moving or dropping one of those resets shifts the
        ' indexes of whichever block runs next.
        Dim intAC As Integer = 0
        ' This counts additional CASC identifications within one CASC product. It is cleared after
        ' each product and after each item, so every product starts its additional sequence at 1.
        Dim intCASCAddNum As Integer = 0
        ' This counts shipping marks within one item. It is cleared after each item, so
        ' every item starts its numbering at 1.
        Dim intShipMNum As Integer = 0
        ' This is the index and numbering base for goods descriptions within the current item. It
        ' is cleared after each item.
        Dim intDescNum As Integer = 0
        ' intRemark numbers the free-text remarks inside one cac:Remarks element. It also numbers
        ' the processing codes inside one cac:CustomsProcedureCodeInformation element. Both uses
        ' start from zero because the counter is cleared when each of those elements ends and
        ' again when the header ends.
        Dim intRemark As Integer = 0
        ' The counter starts at 1, not 0. With the cap of 5 used below, only four licences are
        ' admitted: the counter takes the values 1, 2, 3 and 4 before reaching 5.
        Dim intLicNum As Integer = 1

        ' Created only after everything else has been saved, to write a single audit entry, and
        ' released right after that entry is written.
        Dim ObjReports As CalnoRix.Reports.Reports
        ' Used only at the end. The header row for the same job, CR number, user and message type
        ' is loaded and written back after the permit and the message record are saved. The parsed
        ' header data itself reaches storage through objInNonPaymentPermit, not through this
        ' variable.
        Dim objHeader As Header
        ' A new remark object is created for each cbc:FreeText, filled and added to HeaderRemarks.
        ' The variable only ever holds the most recent one, and earlier remarks stay in the list
        ' after it moves on.
        Dim objHeaderRemarks As HeaderRemarks
        ' Reassigned for every cac:Invoice node. Each object is added to Invoices once its
        ' children have been read, so earlier invoices remain in the list when the variable is
        ' pointed at a new one.
        Dim objInvoice As Invoice
        ' Holds the CASC product being built for the current item. It is added to the item's
        ' ItemCASCProducts only after all its children are read, so its additional identifications
        ' are attached to it before it joins the item.
        Dim objItemCASCProduct As TradEPermit.UC.ItemCASCProduct
        ' Shared by every party block. Each block assigns a new Party before filling it and adds
        ' it to Parties when the block ends, so the fields of one party never carry into the next.
        Dim objParty As Party
        ' A new reference is built for each kept cac:SupportingDocumentReference and added once
        ' its cbc:DocumentID and cbc:Filename children have been read.
        Dim objSupportingDocRef As SupportingDocRef
        ' The message record that is loaded at the end, stamped with the parsed dates and status
        ' "R", saved and then handed back to the caller.
        Dim objMessage As TradeNetMessage

        ' Loop through XML tree

        For Each node As XmlNode In xmlBase2

            ' One node list per nesting depth. Each depth's list is taken from the node at that
            ' depth just before its own loop, so an inner loop never disturbs the list an outer
            ' loop is walking. Being declared inside the loop, they begin as Nothing for every
            ' top-level node.
            Dim xmlTag As XmlNodeList
            Dim xmlElem2 As XmlNodeList
            Dim xmlElem3 As XmlNodeList
            Dim xmlElem4 As XmlNodeList
            Dim xmlElem5 As XmlNodeList
            Dim xmlElem6 As XmlNodeList
            ' The children of the top-level node. The declaration, original-date and permit
            ' branches each walk this list; top-level nodes of any other kind are not read at all.
            xmlTag = node.ChildNodes

            ' Every XmlNode has a non-empty name; text nodes are named "#text". This test
            ' therefore passes for every node, and the Select below alone decides whether a node
            ' is used.
            If node.Name.Length > 0 Then
                ' strInfoType is reused for the name at every nesting depth. Each Select Case
                ' evaluates it once on entry, so an inner loop that overwrites it does not change
                ' which outer case is running. Any code added after an inner loop that reads
                ' strInfoType would see an inner child's name, not the name that was matched here.
                strInfoType = node.Name
                ' Matching uses XmlNode.Name, the qualified name including its prefix, not the
                ' namespace URI. A message that binds the same namespaces to other prefixes
                ' matches none of the cases here or below. The permit then reaches the save step
                ' with nothing read from the message.
                Select Case strInfoType
                    ' The declaration's direct children are its sections: header, cargo,
                    ' transport, party, licence, supporting document references, invoices, items
                    ' and summary. Each section is read into objInNonPaymentPermit.InNonPayment as
                    ' it is met. The order of sections matters only where counters or "first value
                    ' wins" rules are involved.
                    Case "inp:Declaration"
                        For Each xmlNd1 As XmlNode In xmlTag
                            ' The child's own children are taken before the name test, so every
                            ' section case below can walk them through xmlElem2 without fetching
                            ' them again.
                            xmlElem2 = xmlNd1.ChildNodes
                            strInfoType = xmlNd1.Name
                            ' Text nodes carry the name "#text" rather than an element name.
                            ' Filtering them here keeps them out of the Select. Any other name
                            ' with no matching case falls through the Select and is ignored in the
                            ' same way.
                            If Not strInfoType = "#text" Then
                                ' Comment nodes, named "#comment", and whitespace nodes kept by a
                                ' whitespace-preserving load, named "#whitespace", pass the
                                ' "#text" filter above. They still match no case here and are
                                ' ignored.
                                Select Case strInfoType
                                    ' The header fills scalar fields of InNonPayment.Header and
                                    ' also builds two lists, HeaderRemarks and
                                    ' HeaderCustomsProcedureCodes. Their indexes come from
                                    ' intRemark and intAC, and both counters must be zero when the
                                    ' header starts for those indexes to line up with the list
                                    ' entries.
                                    Case "inp:Header"
                                        For Each xmlNd2 As XmlNode In xmlElem2
                                            xmlElem3 = xmlNd2.ChildNodes

                                            strInfoType = xmlNd2.Name
                                            ' This runs for every child of the header, before the
                                            ' child's name is matched. Once the header has any
                                            ' child at all, DeclarantID holds strRecipientID,
                                            ' whatever the message itself carries.
                                            objInNonPaymentPermit.InNonPayment.Header.DeclarantID = strRecipientID

                                            ' There is no "#text" filter at this depth. Text
                                            ' nodes, and children with names not listed below,
                                            ' fall through the Select without effect, apart from
                                            ' the DeclarantID write above.
                                            Select Case strInfoType
                                                Case "cbc:MessageReference"
                                                    ' The message reference is stored as trimmed text.
                                                    ' If the element repeats, the last value is the one
                                                    ' kept.
                                                    objInNonPaymentPermit.InNonPayment.Header.MessageReference = xmlNd2.InnerText.Trim
                                                ' The unique reference number is split into its ID,
                                                ' date and sequence children. The inner loop has no
                                                ' "#text" filter, because text nodes match none of
                                                ' the three names.
                                                Case "cac:UniqueReferenceNumber"
                                                    For Each xmlNd3 As XmlNode In xmlElem3
                                                        strInfoType = xmlNd3.Name
                                                        Select Case strInfoType
                                                            Case "cbc:ID"
                                                                objInNonPaymentPermit.InNonPayment.Header.UCRID = xmlNd3.InnerText.Trim
                                                            Case "cbc:Date"
                                                                ' The UCR date is assigned as trimmed text. It does
                                                                ' not go through the fixed-width year, month and day
                                                                ' parse that the other dates in this method use.
                                                                objInNonPaymentPermit.InNonPayment.Header.UCRDate = xmlNd3.InnerText.Trim
                                                            Case "cbc:SequenceNumeric"
                                                                ' The UCR sequence is assigned as text, not through
                                                                ' Convert.ToInt32 as the other numeric fields in
                                                                ' this method are.
                                                                objInNonPaymentPermit.InNonPayment.Header.UCRSequence = xmlNd3.InnerText.Trim
                                                        End Select
                                                    Next

                                                Case "cbc:IssuingAuthorityID"
                                                    ' DeclarantID has already been set from
                                                    ' strRecipientID by the time this runs. The issuing
                                                    ' authority is therefore stored only when
                                                    ' strRecipientID is empty or Nothing. Len of Nothing
                                                    ' is 0, so an unset value counts as empty.
                                                    If Len(objInNonPaymentPermit.InNonPayment.Header.DeclarantID) <= 0 Then
                                                        objInNonPaymentPermit.InNonPayment.Header.IssuingAuthorityID = xmlNd2.InnerText.Trim
                                                    End If

                                                Case "cbc:CommonAccessReference"
                                                    ' The common access reference is copied into both
                                                    ' the message type of the embedded TradeNet message
                                                    ' and the header's message type. The two therefore
                                                    ' always hold the same value after the load.
                                                    objInNonPaymentPermit.InNonPayment.TradeNetMessage.MessageType = xmlNd2.InnerText.Trim
                                                    objInNonPaymentPermit.InNonPayment.Header.MessageType = xmlNd2.InnerText.Trim

                                                Case "cbc:DeclarationType"
                                                    ' DeclarationType is read again by the
                                                    ' cbc:ApplicationType case. Renaming this field, or
                                                    ' moving where it is filled, changes which
                                                    ' application types are kept.
                                                    objInNonPaymentPermit.InNonPayment.Header.DeclarationType = xmlNd2.InnerText.Trim

                                                Case "cbc:ApplicationType"
                                                    ' This result depends on element order in the
                                                    ' header. If a non-empty cbc:DeclarationType came
                                                    ' earlier, the application type is not stored. If
                                                    ' the declaration type comes later, or is empty,
                                                    ' both values are kept.
                                                    If Len(objInNonPaymentPermit.InNonPayment.Header.DeclarationType) <= 0 Then
                                                        objInNonPaymentPermit.InNonPayment.Header.ApplicationType = xmlNd2.InnerText.Trim
                                                    End If

                                                Case "cbc:DeclarationIndicator"
                                                    ' Convert.ToBoolean on a string accepts only "true"
                                                    ' or "false", in any letter case, with surrounding
                                                    ' white space allowed. Text such as "1", "0", "Y" or
                                                    ' an empty element throws FormatException. That ends
                                                    ' the whole method before anything is saved.
                                                    objInNonPaymentPermit.InNonPayment.Header.DeclarationIndicator = Convert.ToBoolean(xmlNd2.InnerText.Trim)

                                                Case "cbc:PreviousPermitNumber"
                                                    ' The previous permit number is stored as trimmed
                                                    ' text, with no lookup of the earlier permit. A
                                                    ' repeated element keeps the last value.
                                                    objInNonPaymentPermit.InNonPayment.Header.PreviousPermitNumber = xmlNd2.InnerText.Trim

                                                ' Each cac:Remarks element contributes one
                                                ' HeaderRemarks row per cbc:FreeText child. The rows
                                                ' go straight into the permit's HeaderRemarks
                                                ' collection, in document order, across all
                                                ' cac:Remarks elements of the header.
                                                Case "cac:Remarks"
                                                    For Each xmlNd3 As XmlNode In xmlElem3
                                                        strInfoType = xmlNd3.Name
                                                        Select Case strInfoType
                                                            Case "cbc:FreeText"
                                                                ' A fresh object for each remark keeps every list
                                                                ' entry independent. Reusing a single object would
                                                                ' leave several entries of HeaderRemarks referring
                                                                ' to the same remark, all showing the last text
                                                                ' read.
                                                                objHeaderRemarks = New HeaderRemarks()
                                                                ' The same three parameter values, job number, CR
                                                                ' number and user ID, are copied into every row this
                                                                ' method builds: remarks, procedure codes,
                                                                ' equipment, transports, parties, licences,
                                                                ' references, invoices, items and their child rows.
                                                                objHeaderRemarks.JobNumber = strJobNumber
                                                                objHeaderRemarks.CRNumber = strCRNumber
                                                                objHeaderRemarks.UserID = strUserID
                                                                ' Remarks are numbered from 1 within their own
                                                                ' cac:Remarks element. Example: two cac:Remarks
                                                                ' elements with two and one cbc:FreeText children
                                                                ' give sequence numbers 1, 2 and then 1 again. This
                                                                ' is because the counter is cleared after each
                                                                ' element.
                                                                objHeaderRemarks.SequenceNumber = intRemark + 1
                                                                objHeaderRemarks.Remarks = xmlNd3.InnerText.Trim
                                                                objInNonPaymentPermit.InNonPayment.HeaderRemarks.Add(objHeaderRemarks)
                                                                ' The increment comes after the Add, so the next
                                                                ' cbc:FreeText in the same element gets the next
                                                                ' sequence number.
                                                                intRemark = intRemark + 1
                                                        End Select
                                                    Next
                                                    ' This reset must happen here and not only when the
                                                    ' header ends. The processing-code index in the next
                                                    ' header element reuses this counter and expects it
                                                    ' to start at zero.
                                                    intRemark = 0

                                                ' The name is matched exactly, with no namespace
                                                ' prefix, unlike the other header tags. An element
                                                ' sent with a prefix does not reach this case. The
                                                ' first three values fill the three recipient slots
                                                ' in order. A fourth value and any later ones are
                                                ' dropped.
                                                Case "AdditionalRecipientID"
                                                    ' Each recipient ID goes into the first slot that is
                                                    ' still empty, and Len counts Nothing as 0, so a
                                                    ' slot never set is free. An empty
                                                    ' AdditionalRecipientID element fills its slot with
                                                    ' an empty string, which still counts as free. The
                                                    ' next value then lands in that same slot instead of
                                                    ' the one after it.
                                                    If Len(objInNonPaymentPermit.InNonPayment.Header.AdditionalRecipientID1) <= 0 Then
                                                        objInNonPaymentPermit.InNonPayment.Header.AdditionalRecipientID1 = xmlNd2.InnerText.Trim
                                                    ElseIf Len(objInNonPaymentPermit.InNonPayment.Header.AdditionalRecipientID2) <= 0 Then
                                                        objInNonPaymentPermit.InNonPayment.Header.AdditionalRecipientID2 = xmlNd2.InnerText.Trim
                                                    ElseIf Len(objInNonPaymentPermit.InNonPayment.Header.AdditionalRecipientID3) <= 0 Then
                                                        objInNonPaymentPermit.InNonPayment.Header.AdditionalRecipientID3 = xmlNd2.InnerText.Trim
                                                    End If

                                                Case "cbc:BankerGuaranteeCode"
                                                    ' The banker guarantee code is stored as trimmed
                                                    ' text, and a repeated element keeps the last value.
                                                    objInNonPaymentPermit.InNonPayment.Header.BankerGuaranteeCode = xmlNd2.InnerText.Trim

                                                Case "cac:CustomsProcedureCodeInformation"
                                                    ' One procedure-code entry is added for each
                                                    ' cac:CustomsProcedureCodeInformation element,
                                                    ' before its children are read. intAC then addresses
                                                    ' that entry for the whole inner loop. Example: the
                                                    ' second such element in the header becomes index 1,
                                                    ' with sequence number 2.
                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes.Add(New HeaderCustomsProcedureCode)
                                                    For Each xmlNd3 As XmlNode In xmlElem3
                                                        strInfoType = xmlNd3.Name
                                                        If Not strInfoType = "#text" Then
                                                            ' These four fields are written again for every
                                                            ' non-text child of the element. The values do not
                                                            ' change between children, so repeating them leaves
                                                            ' the entry the same.
                                                            objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).JobNumber = strJobNumber
                                                            objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).CRNumber = strCRNumber
                                                            objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).UserID = strUserID
                                                            ' The sequence number comes from position, intAC +
                                                            ' 1, not from anything in the message.
                                                            objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).SequenceNumber = intAC + 1

                                                            Select Case strInfoType
                                                                Case "cbc:CustomsProcedureCode"
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).CustomsProcedureCode = xmlNd3.InnerText.Trim
                                                                Case "cac:CPCProcessingCode"
                                                                    ' Each cac:CPCProcessingCode adds its own
                                                                    ' processing-code row under the current procedure
                                                                    ' code. The row copies the parent's sequence number
                                                                    ' and takes an additional sequence counted from 1
                                                                    ' within that parent. Example: a second procedure
                                                                    ' code with two processing codes yields rows
                                                                    ' numbered 2/1 and 2/2.
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes.Add(New HeaderCustomsProcessingCode)
                                                                    ' intRemark addresses the processing code just
                                                                    ' added. It lines up because intRemark is zero when
                                                                    ' this cac:CustomsProcedureCodeInformation begins
                                                                    ' and rises by one per processing code. Example: the
                                                                    ' third processing code under one procedure code is
                                                                    ' written at index 2 and gets additional sequence
                                                                    ' number 3.
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).JobNumber = strJobNumber
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).CRNumber = strCRNumber
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).UserID = strUserID
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).SequenceNumber = objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).SequenceNumber
                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).AdditionalSequenceNumber = intRemark + 1

                                                                    ' Enumerating an XmlNode directly walks its child
                                                                    ' nodes, the same as going through ChildNodes.
                                                                    For Each xmlNd4 As XmlNode In xmlNd3
                                                                        ' Processing codes one, two and three each keep the
                                                                        ' last value seen in this cac:CPCProcessingCode. Any
                                                                        ' other child is ignored.
                                                                        strInfoType = xmlNd4.Name
                                                                        If Not strInfoType = "#text" Then
                                                                            Select Case strInfoType
                                                                                Case "cbc:ProcessingCodeOne"
                                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).ProcessingCodeOne = xmlNd4.InnerText.Trim
                                                                                Case "cbc:ProcessingCodeTwo"
                                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).ProcessingCodeTwo = xmlNd4.InnerText.Trim
                                                                                Case "cbc:ProcessingCodeThree"
                                                                                    objInNonPaymentPermit.InNonPayment.HeaderCustomsProcedureCodes(intAC).HeaderCustomsProcessingCodes(intRemark).ProcessingCodeThree = xmlNd4.InnerText.Trim
                                                                            End Select
                                                                        End If
                                                                    Next
                                                                    ' Advanced only after the processing code's children
                                                                    ' have been read, so all three code fields land on
                                                                    ' the same row.
                                                                    intRemark = intRemark + 1
                                                            End Select
                                                        End If
                                                    Next
                                                    ' Advanced once for each procedure-code element,
                                                    ' whatever it contained, because an entry was added
                                                    ' for every one. The counter and the list count
                                                    ' therefore stay equal, which keeps the index of the
                                                    ' next procedure code valid.
                                                    intAC = intAC + 1
                                                    ' Cleared here so the next procedure code numbers
                                                    ' its processing codes from 1 again.
                                                    intRemark = 0

                                                Case "cbc:SubmissionDatetime"
                                                    ' The value is read as fixed-width digits.
                                                    ' Characters 1 to 4 are the year, 5 to 6 the month,
                                                    ' 7 to 8 the day, then two digits each for hour,
                                                    ' minute and second. Anything after the fourteenth
                                                    ' character is ignored. Fewer than fourteen
                                                    ' characters make Substring throw
                                                    ' ArgumentOutOfRangeException. Non-digit text makes
                                                    ' Convert.ToInt32 throw FormatException, and an
                                                    ' impossible month, day or time makes the Date
                                                    ' constructor throw. The result is tagged as local
                                                    ' time; no time-zone conversion is applied.
                                                    objInNonPaymentPermit.InNonPayment.Header.SubmissionDatetime = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                            End Select
                                        Next
                                        intRemark = 0
                                        ' Both counters are cleared once the header is read. The
                                        ' cargo block reuses intAC as its equipment index and
                                        ' needs it to start from zero.
                                        intAC = 0
                                    ' The cargo section fills the single Cargo object and the
                                    ' CargoTransportEquipments list. intAC enters this block at
                                    ' zero and, inside it, is used only as the equipment index.
                                    Case "inp:Cargo"
                                        For Each xmlNd2 As XmlNode In xmlElem2
                                            xmlElem3 = xmlNd2.ChildNodes

                                            strInfoType = xmlNd2.Name
                                            If Not strInfoType = "#text" Then
                                                Select Case strInfoType
                                                    Case "cbc:CargoPackingType"
                                                        objInNonPaymentPermit.InNonPayment.Cargo.CargoPackingType = xmlNd2.InnerText.Trim

                                                    ' The release location has no "#text" filter; text
                                                    ' nodes match neither case and are ignored. A
                                                    ' repeated code or name keeps the last value.
                                                    Case "cac:ReleaseLocation"
                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            strInfoType = xmlNd3.Name
                                                            Select Case strInfoType
                                                                Case "cbc:LocationCode"
                                                                    objInNonPaymentPermit.InNonPayment.Cargo.ReleaseLocationCode = xmlNd3.InnerText.Trim
                                                                Case "cbc:LocationName"
                                                                    ' The location name is stored in the field for name
                                                                    ' and address. No separate address element is read
                                                                    ' for the release location.
                                                                    objInNonPaymentPermit.InNonPayment.Cargo.ReleaseLocationNameAddress = xmlNd3.InnerText.Trim
                                                            End Select
                                                        Next

                                                    ' The receipt location is read the same way as the
                                                    ' release location, into its own two fields.
                                                    Case "cac:ReceiptLocation"
                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cbc:LocationCode"
                                                                        objInNonPaymentPermit.InNonPayment.Cargo.ReceiptLocationCode = xmlNd3.InnerText.Trim
                                                                    Case "cbc:LocationName"
                                                                        objInNonPaymentPermit.InNonPayment.Cargo.ReceiptLocationNameAddress = xmlNd3.InnerText.Trim
                                                                End Select
                                                            End If
                                                        Next

                                                    ' Only the location code of the storage location is
                                                    ' read. Any other child of cac:StorageLocation is
                                                    ' ignored.
                                                    Case "cac:StorageLocation"
                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cbc:LocationCode"
                                                                        objInNonPaymentPermit.InNonPayment.Cargo.StorageLocationCode = xmlNd3.InnerText.Trim
                                                                End Select
                                                            End If
                                                        Next

                                                    Case "cac:TransportEquipment"
                                                        ' At most 99 transport equipment entries are kept,
                                                        ' at indexes 0 to 98. Later cac:TransportEquipment
                                                        ' elements are skipped whole and do not move the
                                                        ' counter.
                                                        If intAC < 99 Then
                                                            ' The new equipment is added before its children are
                                                            ' read and is then filled in place through intAC.
                                                            ' Example: after two equipment elements intAC is 2
                                                            ' and the list holds entries 0 and 1, so this Add
                                                            ' creates entry 2, which the lines below address.
                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments.Add(New CargoTransportEquipment)
                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).JobNumber = strJobNumber
                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).CRNumber = strCRNumber
                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).UserID = strUserID
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name
                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:SequenceNumeric"
                                                                            ' The sequence number comes from the message, not
                                                                            ' from the position in the list. Gaps or repeats in
                                                                            ' the message carry through to the saved rows.
                                                                            ' Convert.ToInt32 needs whole-number text; anything
                                                                            ' else throws and stops the method.
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).SequenceNumber = Convert.ToInt32(xmlNd3.InnerText.Trim)
                                                                        Case "cbc:EquipmentID"
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).EquipmentID = xmlNd3.InnerText.Trim
                                                                        ' All three code fields are cleared first. A second
                                                                        ' cbc:SizeTypeCode in the same equipment therefore
                                                                        ' replaces the earlier split completely rather than
                                                                        ' mixing old and new parts.
                                                                        Case "cbc:SizeTypeCode"
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).SizeTypeCode = String.Empty
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).SizeCode = String.Empty
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).TypeCode = String.Empty
                                                                            ' The combined code is split by position. The first
                                                                            ' three characters go to TypeCode, characters 4 to 8
                                                                            ' go to SizeCode, and SizeTypeCode keeps the whole
                                                                            ' value. Mid returns a shorter or empty string when
                                                                            ' the value is short, so a short code does not
                                                                            ' throw. Example: a five-character value "XXXYY"
                                                                            ' gives TypeCode "XXX" and SizeCode "YY".
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).TypeCode = Mid(xmlNd3.InnerText.Trim, 1, 3)
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).SizeCode = Mid(xmlNd3.InnerText.Trim, 4, 5)
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).SizeTypeCode = xmlNd3.InnerText.Trim

                                                                        Case "cbc:EquipmentWeightMeasureNumeric"
                                                                            ' The weight is parsed as an integer. Text with a
                                                                            ' fractional part, such as "1250.5", throws
                                                                            ' FormatException and stops the method before
                                                                            ' anything is saved.
                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).EquipmentWeightMeasureNumeric = Convert.ToInt32(xmlNd3.InnerText.Trim)
                                                                        Case "cac:TransportEquipmentSeal"
                                                                            For Each xmlNd4 As XmlNode In xmlElem4
                                                                                xmlElem5 = xmlNd4.ChildNodes
                                                                                strInfoType = xmlNd4.Name
                                                                                If Not strInfoType = "#text" Then
                                                                                    Select Case strInfoType
                                                                                        Case "cbc:SealID"
                                                                                            objInNonPaymentPermit.InNonPayment.CargoTransportEquipments(intAC).TransportEquipmentSealID = xmlNd3.InnerText.Trim
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' The counter moves only for equipment that was
                                                            ' actually added. It therefore stays equal to the
                                                            ' number of list entries, which keeps the next index
                                                            ' valid.
                                                            intAC = intAC + 1
                                                        End If

                                                    ' The supply indicator uses the same
                                                    ' Convert.ToBoolean rule as the header's declaration
                                                    ' indicator. Any text other than true or false
                                                    ' throws, and the method stops before anything is
                                                    ' saved.
                                                    Case "cbc:SupplyIndicator"
                                                        objInNonPaymentPermit.InNonPayment.Cargo.SupplyIndicator = Convert.ToBoolean(xmlNd2.InnerText.Trim)

                                                    Case "cac:ExhibitionTemporaryImportPeriod"
                                                        ' This walks the children of the period element
                                                        ' itself, since enumerating an XmlNode yields its
                                                        ' child nodes.
                                                        For Each xmlNd3 As XmlNode In xmlNd2
                                                            xmlElem5 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cbc:StartDate"
                                                                        ' Dates without a time use only the first eight
                                                                        ' characters: year (4), month (2) and day (2). Any
                                                                        ' time part after them is ignored. Text shorter than
                                                                        ' eight characters throws
                                                                        ' ArgumentOutOfRangeException from Substring.
                                                                        objInNonPaymentPermit.InNonPayment.Cargo.ExhibitionTemporaryImportPeriodStart = New Date(Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(6, 2)))
                                                                    Case "cbc:EndDate"
                                                                        ' The end date is stored in
                                                                        ' ExhibitionTemporaryImportPeriod, and the start
                                                                        ' date above in
                                                                        ' ExhibitionTemporaryImportPeriodStart.
                                                                        objInNonPaymentPermit.InNonPayment.Cargo.ExhibitionTemporaryImportPeriod = New Date(Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(6, 2)))
                                                                End Select
                                                            End If
                                                        Next

                                                    Case "cbc:BlanketStartDate"
                                                        ' This writes the same field as the exhibition start
                                                        ' date. If a cargo block carries both
                                                        ' cbc:BlanketStartDate and
                                                        ' cac:ExhibitionTemporaryImportPeriod, the one that
                                                        ' appears later in the block is kept.
                                                        objInNonPaymentPermit.InNonPayment.Cargo.ExhibitionTemporaryImportPeriodStart = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)))
                                                End Select

                                            End If
                                        Next
                                        ' Cleared after the cargo so that the item block starts
                                        ' its CASC product index from zero.
                                        intAC = 0

                                    Case "inp:Transport"
                                        'New Transport Block
                                        Dim objAdditionalTransport As New Transport
                                        ' The key fields and the direction "IN" are filled before
                                        ' any children are read. This object is the one added for
                                        ' the inward leg. An inp:Transport block with no
                                        ' cac:InwardTransport element adds no inward entry.
                                        objAdditionalTransport.JobNumber = strJobNumber
                                        objAdditionalTransport.CRNumber = strCRNumber
                                        objAdditionalTransport.UserID = strUserID
                                        objAdditionalTransport.Direction = "IN"

                                        ' The transport section holds cac:InwardTransport and
                                        ' cac:OutwardTransport children. Each of them adds one row
                                        ' to Transports when its loop ends, so a section with both
                                        ' yields two rows, one with direction "IN" and one with
                                        ' "OU".
                                        For Each xmlNd2 As XmlNode In xmlElem2
                                            xmlElem3 = xmlNd2.ChildNodes

                                            strInfoType = xmlNd2.Name
                                            If Not strInfoType = "#text" Then
                                                Select Case strInfoType
                                                    ' Inward transport fields come from
                                                    ' cac:TransportMeans, plus the arrival date and
                                                    ' loading port found directly at this level.
                                                    Case "cac:InwardTransport"
                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes

                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    ' Transport means holds the mode group and the
                                                                    ' cbc:MAWBOUCROBLNumber value. Its loop has no
                                                                    ' "#text" filter; text nodes fall through the Select
                                                                    ' without effect.
                                                                    Case "cac:TransportMeans"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            Select Case strInfoType
                                                                                Case "cac:TransportMode"
                                                                                    For Each xmlNd5 As XmlNode In xmlElem5
                                                                                        xmlElem6 = xmlNd5.ChildNodes
                                                                                        strInfoType = xmlNd5.Name
                                                                                        If Not strInfoType = "#text" Then
                                                                                            Select Case strInfoType
                                                                                                ' The message names and the field names differ here.
                                                                                                ' cbc:ConveyanceReferenceNumber goes to TransportID
                                                                                                ' and cbc:TransportIdentifier goes to VesselName, so
                                                                                                ' searching by one name will not find the other.
                                                                                                Case "cbc:ModeCode"
                                                                                                    objAdditionalTransport.TransportModeCode = xmlNd5.InnerText.Trim
                                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                                    objAdditionalTransport.TransportID = xmlNd5.InnerText.Trim
                                                                                                Case "cbc:TransportIdentifier"
                                                                                                    objAdditionalTransport.VesselName = xmlNd5.InnerText.Trim
                                                                                            End Select
                                                                                        End If
                                                                                    Next

                                                                                Case "cbc:MAWBOUCROBLNumber"
                                                                                    objAdditionalTransport.MAWBOUCROBLNumber = xmlNd4.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cbc:ArrivalDate"
                                                                        ' The arrival date uses the same eight-character
                                                                        ' year, month, day layout as the other plain dates
                                                                        ' in this method.
                                                                        objAdditionalTransport.ArrivalDate = New Date(Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(6, 2)))
                                                                    Case "cbc:LoadingPort"
                                                                        ' The loading port is stored as trimmed text. Only
                                                                        ' the inward leg reads a loading port at this level.
                                                                        objAdditionalTransport.LoadingPort = xmlNd3.InnerText.Trim

                                                                End Select
                                                            End If

                                                        Next
                                                        ' Added only after all inward children have been
                                                        ' read. By this point it holds the mode,
                                                        ' identifiers, arrival date and loading port taken
                                                        ' from the message.
                                                        objInNonPaymentPermit.InNonPayment.Transports.Add(objAdditionalTransport)
                                                    Case "cac:OutwardTransport"
                                                        ' A new object is created for the outward leg, with
                                                        ' its own key fields and the direction "OU". Its
                                                        ' values are built separately from the inward entry
                                                        ' already in the list.
                                                        objAdditionalTransport = New Transport
                                                        objAdditionalTransport.JobNumber = strJobNumber
                                                        objAdditionalTransport.CRNumber = strCRNumber
                                                        objAdditionalTransport.UserID = strUserID
                                                        ' The outward direction literal is the two letters
                                                        ' "OU", the same length as the inward "IN".
                                                        objAdditionalTransport.Direction = "OU"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes

                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    ' The outward transport means has the same mode
                                                                    ' group and cbc:MAWBOUCROBLNumber as the inward one,
                                                                    ' plus a vessel location that only this leg reads.
                                                                    Case "cac:TransportMeans"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            Select Case strInfoType
                                                                                Case "cac:TransportMode"
                                                                                    For Each xmlNd5 As XmlNode In xmlElem5
                                                                                        xmlElem6 = xmlNd5.ChildNodes
                                                                                        strInfoType = xmlNd5.Name
                                                                                        If Not strInfoType = "#text" Then
                                                                                            Select Case strInfoType
                                                                                                Case "cbc:ModeCode"
                                                                                                    objAdditionalTransport.TransportModeCode = xmlNd5.InnerText.Trim
                                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                                    objAdditionalTransport.TransportID = xmlNd5.InnerText.Trim
                                                                                                Case "cbc:TransportIdentifier"
                                                                                                    objAdditionalTransport.VesselName = xmlNd5.InnerText.Trim
                                                                                            End Select
                                                                                        End If
                                                                                    Next

                                                                                Case "cbc:MAWBOUCROBLNumber"
                                                                                    objAdditionalTransport.MAWBOUCROBLNumber = xmlNd4.InnerText.Trim

                                                                                ' The vessel location's code and name each keep the
                                                                                ' last value seen.
                                                                                Case "cac:VesselLocation"
                                                                                    For Each xmlNd5 As XmlNode In xmlElem5
                                                                                        xmlElem6 = xmlNd5.ChildNodes
                                                                                        strInfoType = xmlNd5.Name
                                                                                        If Not strInfoType = "#text" Then
                                                                                            Select Case strInfoType
                                                                                                Case "cbc:LocationCode"
                                                                                                    objAdditionalTransport.VesselLocationCode = xmlNd5.InnerText.Trim
                                                                                                Case "cbc:LocationName"
                                                                                                    objAdditionalTransport.VesselLocationName = xmlNd5.InnerText.Trim
                                                                                            End Select
                                                                                        End If
                                                                                    Next
                                                                            End Select
                                                                        Next

                                                                    ' Additional vessel information fills the vessel
                                                                    ' type, net register tonnage, nationality, towing
                                                                    ' vessel details and the next and final loading
                                                                    ' ports. Its loop has no "#text" filter, so text
                                                                    ' nodes match no case.
                                                                    Case "cac:AdditionalVesselInformation"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name

                                                                            Select Case strInfoType
                                                                                Case "cbc:VesselType"
                                                                                    objAdditionalTransport.VesselType = xmlNd4.InnerText.Trim
                                                                                Case "cbc:NetRegisterTonnage"
                                                                                    objAdditionalTransport.NetRegisterTonnage = Convert.ToDouble(xmlNd4.InnerText.Trim)
                                                                                Case "cbc:VesselNationality"
                                                                                    objAdditionalTransport.VesselNationality = xmlNd4.InnerText.Trim

                                                                                ' The towing vessel's children are read without a
                                                                                ' "#text" filter; text nodes match no case and are
                                                                                ' ignored.
                                                                                Case "cac:TowingVessel"
                                                                                    For Each xmlNd5 As XmlNode In xmlElem5

                                                                                        strInfoType = xmlNd5.Name
                                                                                        Select Case strInfoType
                                                                                            Case "cbc:ModeCode"
                                                                                                ' This writes the same TransportModeCode as
                                                                                                ' cbc:ModeCode under cac:TransportMode. If the
                                                                                                ' towing vessel comes later in the outward block,
                                                                                                ' its mode replaces the main transport mode; if it
                                                                                                ' comes earlier, the main mode replaces it.
                                                                                                objAdditionalTransport.TransportModeCode = xmlNd5.InnerText.Trim
                                                                                            Case "cbc:VesselID"
                                                                                                objAdditionalTransport.TowingVesselID = xmlNd5.InnerText.Trim
                                                                                            Case "cbc:VesselName"
                                                                                                objAdditionalTransport.TowingVesselName = xmlNd5.InnerText.Trim

                                                                                        End Select
                                                                                    Next

                                                                                Case "cbc:LoadingNextPort"
                                                                                    ' The next and final loading ports are stored as
                                                                                    ' trimmed text and keep the last value seen.
                                                                                    objAdditionalTransport.LoadingNextPort = xmlNd4.InnerText.Trim

                                                                                Case "cbc:LoadingFinalPort"
                                                                                    objAdditionalTransport.LoadingFinalPort = xmlNd4.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cbc:DepartureDate"
                                                                        ' The departure date is read from the first eight
                                                                        ' characters, as year, month and day. Shorter text
                                                                        ' throws and stops the method.
                                                                        objAdditionalTransport.DepartureDate = New Date(Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(6, 2)))

                                                                    Case "cbc:DischargePort"
                                                                        ' The discharge port and final destination country
                                                                        ' are stored as trimmed text; each keeps the last
                                                                        ' value seen.
                                                                        objAdditionalTransport.DischargePort = xmlNd3.InnerText.Trim

                                                                    Case "cbc:FinalDestinationCountry"
                                                                        objAdditionalTransport.FinalDestinationCountry = xmlNd3.InnerText.Trim

                                                                End Select
                                                            End If

                                                        Next
                                                        ' The outward entry is added once all its children,
                                                        ' including vessel details and ports, have been
                                                        ' read.
                                                        objInNonPaymentPermit.InNonPayment.Transports.Add(objAdditionalTransport)
                                                End Select
                                            End If

                                        Next

                                    ' Each recognised party element creates one Party, filled from
                                    ' its children and added to Parties when the element ends.
                                    ' Repeating a party element adds another Party with the same
                                    ' type and the same key, because the key depends only on the
                                    ' parameters and the type code.
                                    Case "inp:Party"
                                        For Each xmlNd2 As XmlNode In xmlElem2
                                            xmlElem3 = xmlNd2.ChildNodes

                                            strInfoType = xmlNd2.Name
                                            If Not strInfoType = "#text" Then
                                                Select Case strInfoType
                                                    Case "cac:DeclarantParty"
                                                        '-------------------------------
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "DT")
                                                        ' The key passed to the constructor is the job
                                                        ' number, CR number and user ID joined with no
                                                        ' separator, followed by the two-letter party type
                                                        ' also written to Type. Example: job "J1", CR "C2",
                                                        ' user "U3" and type "DT" give "J1C2U3DT". Every
                                                        ' party block below builds its key the same way with
                                                        ' its own type code.
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "DT"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes

                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    ' The declarant is read from person information and
                                                                    ' a telephone number. Most of the other party blocks
                                                                    ' read party identification and party name instead.
                                                                    Case "cac:PersonInformation"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:CodeValue"
                                                                                        ' If the person information repeats cbc:CodeValue,
                                                                                        ' the last value wins.
                                                                                        objParty.ICNumber = xmlNd4.InnerText.Trim
                                                                                    Case "cbc:Name"
                                                                                        ' Only the first non-empty name is kept; empty names
                                                                                        ' and any later names are ignored. Len of Nothing is
                                                                                        ' 0, so a name that was never set counts as empty.
                                                                                        If Len(objParty.Name1) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 0 Then
                                                                                                objParty.Name1 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    Case "cbc:Telephone"
                                                                        ' The telephone number is a direct child of the
                                                                        ' declarant party, not of cac:PersonInformation, and
                                                                        ' a repeated value keeps the last one.
                                                                        objParty.TelephoneNumber = xmlNd3.InnerText.Trim
                                                                End Select
                                                            End If
                                                        Next
                                                        ' The party is added only after all its children
                                                        ' have been read, so the list entry holds every
                                                        ' field set above.
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)
                                                        '------------------------
                                                    Case "cac:DeclaringAgentParty"
                                                        'Party Declaring Agent
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "AE")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "AE"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes

                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    ' The declaring agent's cbc:ID becomes
                                                                    ' PartyCRNumber; a repeated ID keeps the last value.
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name

                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:ID"
                                                                                        objParty.PartyCRNumber = xmlNd4.InnerText.Trim
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    ' Names are taken in document order and placed by
                                                                    ' the slot rule commented below.
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name

                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:Name"

                                                                                        ' The first cbc:Name fills PartyName1, cut to its
                                                                                        ' first 50 characters. A second name goes to
                                                                                        ' PartyName2, and a third or later name is dropped.
                                                                                        ' Example: a first name of 64 characters keeps
                                                                                        ' characters 1 to 50.
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            ' Only lengths above 50 are cut. Example: a first
                                                                                            ' name of exactly 50 characters is stored whole.
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName1 = Mid(xmlNd4.InnerText.Trim, 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName2 = Mid(xmlNd4.InnerText.Trim, 51, 50)
                                                                                            Else
                                                                                                objParty.PartyName2 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select

                                                            End If
                                                        Next
                                                        ' The agent is added whether or not any
                                                        ' identification or name was found. An empty party
                                                        ' element still adds a row carrying only its key
                                                        ' fields and type.
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)
                                                        '---------------
                                                    Case "cac:FreightForwarderParty"
                                                        '------------FreightForwarder
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "FW")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        ' The type code "FW" both ends the constructor key
                                                        ' and is stored in Type, so the two always match for
                                                        ' this party.
                                                        objParty.Type = "FW"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes

                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:ID"
                                                                                        ' If the identification repeats cbc:ID, the last
                                                                                        ' value wins.
                                                                                        objParty.PartyCRNumber = xmlNd4.InnerText.Trim
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:Name"

                                                                                        ' Same slot rule as the declaring agent: the first
                                                                                        ' name is cut to 50 characters, the second goes to
                                                                                        ' PartyName2, and later names are dropped.
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            ' Example: a first name of 51 characters keeps
                                                                                            ' characters 1 to 50 and drops the last one.
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName1 = Mid(xmlNd4.InnerText.Trim, 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If

                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then

                                                                                                objParty.PartyName2 = Mid(xmlNd4.InnerText.Trim, 51, 50)
                                                                                            Else
                                                                                                objParty.PartyName2 = xmlNd4.InnerText.Trim

                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)
                                                    ' The inward carrier agent has the same two-part
                                                    ' shape as the declaring agent and the freight
                                                    ' forwarder: identification first, then names.
                                                    Case "cac:InwardCarrierAgentParty"
                                                        'Party InwardCarrierAgentParty
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "CG")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CG"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes

                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:ID"
                                                                                        ' A repeated cbc:ID keeps the last value, as for the
                                                                                        ' other agents.
                                                                                        objParty.PartyCRNumber = xmlNd4.InnerText.Trim
                                                                                End Select
                                                                            End If
                                                                        Next

                                                                    Case "cac:PartyName"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:Name"
                                                                                        ' The inward carrier agent follows the 50-character
                                                                                        ' rule for its first name and keeps at most two
                                                                                        ' names.
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName1 = Mid(xmlNd4.InnerText.Trim, 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName2 = Mid(xmlNd4.InnerText.Trim, 51, 50)
                                                                                            Else
                                                                                                objParty.PartyName2 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next

                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)

                                                    ' The importer uses a 35-character name limit, and
                                                    ' its identification test below uses Equals rather
                                                    ' than a Select.
                                                    Case "cac:ImporterParty"
                                                        'Party Importer
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "IM")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "IM"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name

                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            ' This tests with Equals instead of the "#text"
                                                                            ' filter used elsewhere. A text node never equals
                                                                            ' "cbc:ID", so the result is the same.
                                                                            If strInfoType.Equals("cbc:ID") Then
                                                                                objParty.PartyCRNumber = xmlNd4.InnerText.Trim
                                                                            End If
                                                                        Next

                                                                    Case "cac:PartyName"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:Name"
                                                                                        ' Importer names are cut at 35 characters instead of
                                                                                        ' 50. Example: a first name of 40 characters keeps
                                                                                        ' characters 1 to 35.
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            ' Example: a first name of exactly 35 characters is
                                                                                            ' stored whole, while one of 36 characters keeps the
                                                                                            ' first 35.
                                                                                            If Len(xmlNd4.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName1 = Mid(xmlNd4.InnerText.Trim, 1, 35)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName2 = Mid(xmlNd4.InnerText.Trim, 36, 35)

                                                                                            Else
                                                                                                objParty.PartyName2 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)

                                                    ' The outward carrier agent reads identification and
                                                    ' names the same way as the importer block, but with
                                                    ' the 50-character limit of the agent blocks.
                                                    Case "cac:OutwardCarrierAgentParty"
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "CA")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CA"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name

                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyIdentification"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If strInfoType.Equals("cbc:ID") Then
                                                                                objParty.PartyCRNumber = xmlNd4.InnerText.Trim
                                                                            End If
                                                                        Next

                                                                    Case "cac:PartyName"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes

                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:Name"
                                                                                        ' The outward carrier agent uses the 50-character
                                                                                        ' limit for its first name and keeps at most two
                                                                                        ' names.
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName1 = Mid(xmlNd4.InnerText.Trim, 1, 50)
                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 50 Then
                                                                                                objParty.PartyName2 = Mid(xmlNd4.InnerText.Trim, 51, 50)

                                                                                            Else
                                                                                                objParty.PartyName2 = xmlNd4.InnerText.Trim
                                                                                            End If

                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)
                                                    ' The exporter nests its identification and name one
                                                    ' level deeper, inside cac:PartyDetail, and also
                                                    ' reads an address. Names use the 35-character
                                                    ' limit.
                                                    Case "cac:ExporterParty"
                                                        'Party Exporter
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "EX")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "EX"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    ' The party detail holds the identification and name
                                                                    ' groups for the exporter. Text nodes are filtered
                                                                    ' at both of its inner depths.
                                                                    Case "cac:PartyDetail"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes
                                                                            strInfoType = xmlNd4.Name

                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cac:PartyIdentification"
                                                                                        For Each xmlNd5 As XmlNode In xmlElem5

                                                                                            strInfoType = xmlNd5.Name
                                                                                            If Not strInfoType = "#text" Then
                                                                                                Select Case strInfoType
                                                                                                    Case "cbc:ID"
                                                                                                        objParty.PartyCRNumber = xmlNd4.InnerText.Trim
                                                                                                End Select
                                                                                            End If
                                                                                        Next
                                                                                    Case "cac:PartyName"
                                                                                        For Each xmlNd5 As XmlNode In xmlElem5
                                                                                            strInfoType = xmlNd5.Name
                                                                                            If Not strInfoType = "#text" Then
                                                                                                Select Case strInfoType
                                                                                                    Case "cbc:Name"
                                                                                                        ' The exporter's first name is cut to 35 characters,
                                                                                                        ' as for the importer. Example: a 30-character name
                                                                                                        ' is stored whole in PartyName1.
                                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                                            If Len(xmlNd5.InnerText.Trim) > 35 Then
                                                                                                                objParty.PartyName1 = Mid(xmlNd5.InnerText.Trim, 1, 35)
                                                                                                            Else
                                                                                                                objParty.PartyName1 = xmlNd5.InnerText.Trim
                                                                                                            End If
                                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                            If Len(xmlNd5.InnerText.Trim) > 35 Then
                                                                                                                objParty.PartyName2 = Mid(xmlNd5.InnerText.Trim, 36, 35)
                                                                                                            Else
                                                                                                                objParty.PartyName2 = xmlNd5.InnerText.Trim

                                                                                                            End If
                                                                                                        End If
                                                                                                End Select

                                                                                            End If
                                                                                        Next
                                                                                End Select

                                                                            End If
                                                                        Next

                                                                    ' The address loop has no "#text" filter, so text
                                                                    ' nodes match no case. Only two cbc:Line values are
                                                                    ' kept, in order, and a third line is dropped. The
                                                                    ' city name, subentity code, subentity name, postal
                                                                    ' zone and country code each keep the last value
                                                                    ' seen.
                                                                    Case "cac:AddressLine"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            strInfoType = xmlNd4.Name
                                                                            Select Case strInfoType
                                                                                Case "cbc:Line"
                                                                                    ' An empty cbc:Line leaves the slot still counting
                                                                                    ' as empty, so the next line lands in that same
                                                                                    ' slot. Example: lines "", "A", "B" give
                                                                                    ' PartyAddress1 "A" and PartyAddress2 "B".
                                                                                    If Len(objParty.PartyAddress1) <= 0 Then
                                                                                        objParty.PartyAddress1 = xmlNd4.InnerText.Trim
                                                                                    ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                        objParty.PartyAddress2 = xmlNd4.InnerText.Trim
                                                                                    End If

                                                                                Case "cbc:CityName"
                                                                                    objParty.CityName = xmlNd4.InnerText.Trim
                                                                                Case "cbc:CountrySubentityCode"
                                                                                    objParty.CountrySubentityCode = xmlNd4.InnerText.Trim
                                                                                Case "cbc:CountrySubentity"
                                                                                    objParty.CountrySubentity = xmlNd4.InnerText.Trim
                                                                                Case "cbc:PostalZone"
                                                                                    objParty.PostalZone = xmlNd4.InnerText.Trim
                                                                                Case "cbc:CountryCode"
                                                                                    objParty.CountryCode = xmlNd4.InnerText.Trim

                                                                            End Select

                                                                        Next
                                                                End Select

                                                            End If
                                                        Next
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)
                                                    ' The consignee has names and an address; no
                                                    ' identification element is read for it.
                                                    Case "cac:ConsigneeParty"
                                                        'New Party Consignee
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "CN")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CN"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyName"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes
                                                                            strInfoType = xmlNd4.Name

                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:Name"
                                                                                        ' The consignee keeps up to three names, with a
                                                                                        ' 35-character limit. The first name keeps
                                                                                        ' characters 1 to 35. A fourth name and any later
                                                                                        ' ones are dropped.
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            ' Example: a 20-character first name is stored whole
                                                                                            ' in PartyName1, and the next name goes to
                                                                                            ' PartyName2.
                                                                                            If Len(xmlNd4.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName1 = Mid(xmlNd4.InnerText.Trim, 1, 35)

                                                                                            Else
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If

                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName2 = Mid(xmlNd4.InnerText.Trim, 36, 35)

                                                                                            Else
                                                                                                objParty.PartyName2 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        ElseIf Len(objParty.PartyName3) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 35 Then
                                                                                                objParty.PartyName3 = Mid(xmlNd4.InnerText.Trim, 71, 35)

                                                                                            Else
                                                                                                objParty.PartyName3 = xmlNd4.InnerText.Trim
                                                                                            End If

                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next

                                                                    Case "cac:AddressLine"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            strInfoType = xmlNd4.Name
                                                                            Select Case strInfoType
                                                                                Case "cbc:Line"
                                                                                    ' Same address rule as the exporter: two lines at
                                                                                    ' most, and the other fields keep the last value
                                                                                    ' seen.
                                                                                    If Len(objParty.PartyAddress1) <= 0 Then
                                                                                        objParty.PartyAddress1 = xmlNd4.InnerText.Trim
                                                                                    ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                                        objParty.PartyAddress2 = xmlNd4.InnerText.Trim
                                                                                    End If
                                                                                Case "cbc:CityName"
                                                                                    objParty.CityName = xmlNd4.InnerText.Trim
                                                                                Case "cbc:CountrySubentityCode"
                                                                                    objParty.CountrySubentityCode = xmlNd4.InnerText.Trim
                                                                                Case "cbc:CountrySubentity"
                                                                                    objParty.CountrySubentity = xmlNd4.InnerText.Trim
                                                                                Case "cbc:PostalZone"
                                                                                    objParty.PostalZone = xmlNd4.InnerText.Trim
                                                                                Case "cbc:CountryCode"
                                                                                    objParty.CountryCode = xmlNd4.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)
                                                    ' The claimant combines a party detail, like the
                                                    ' exporter, with claimant information that holds a
                                                    ' code value and a name.
                                                    Case "cac:ClaimantParty"
                                                        'Party Claimant
                                                        objParty = New Party(strJobNumber + strCRNumber + strUserID + "CC")
                                                        objParty.JobNumber = strJobNumber
                                                        objParty.CRNumber = strCRNumber
                                                        objParty.UserID = strUserID
                                                        objParty.Type = "CC"

                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            xmlElem4 = xmlNd3.ChildNodes
                                                            strInfoType = xmlNd3.Name
                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cac:PartyDetail"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes
                                                                            strInfoType = xmlNd4.Name

                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cac:PartyIdentification"
                                                                                        For Each xmlNd5 As XmlNode In xmlElem5
                                                                                            xmlElem6 = xmlNd5.ChildNodes
                                                                                            strInfoType = xmlNd5.Name
                                                                                            If strInfoType.Equals("cbc:ID") Then
                                                                                                ' For the claimant, the ID sits inside
                                                                                                ' cac:PartyIdentification within cac:PartyDetail. If
                                                                                                ' the ID repeats, the last one wins.
                                                                                                objParty.PartyCRNumber = xmlNd5.InnerText.Trim
                                                                                            End If
                                                                                        Next
                                                                                    Case "cac:PartyName"
                                                                                        For Each xmlNd5 As XmlNode In xmlElem5
                                                                                            xmlElem6 = xmlNd5.ChildNodes
                                                                                            strInfoType = xmlNd5.Name
                                                                                            If Not strInfoType = "#text" Then
                                                                                                Select Case strInfoType
                                                                                                    Case "cbc:Name"
                                                                                                        ' Names found in the party detail use the
                                                                                                        ' 50-character limit. The first one fills
                                                                                                        ' PartyName1, so it takes priority over a
                                                                                                        ' cac:ClaimantInformation name that comes later.
                                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                                            If Len(xmlNd5.InnerText.Trim) > 50 Then
                                                                                                                objParty.PartyName1 = Mid(xmlNd5.InnerText.Trim, 1, 50)
                                                                                                            Else
                                                                                                                objParty.PartyName1 = xmlNd5.InnerText.Trim
                                                                                                            End If
                                                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                                            If Len(xmlNd5.InnerText.Trim) > 50 Then
                                                                                                                objParty.PartyName2 = Mid(xmlNd5.InnerText.Trim, 51, 50)
                                                                                                            Else
                                                                                                                objParty.PartyName2 = xmlNd5.InnerText.Trim
                                                                                                            End If
                                                                                                        End If
                                                                                                End Select
                                                                                            End If
                                                                                        Next

                                                                                End Select

                                                                            End If
                                                                        Next

                                                                    Case "cac:ClaimantInformation"
                                                                        For Each xmlNd4 As XmlNode In xmlElem4
                                                                            xmlElem5 = xmlNd4.ChildNodes
                                                                            strInfoType = xmlNd4.Name

                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:CodeValue"
                                                                                        ' The claimant's code value replaces any earlier one
                                                                                        ' in this party.
                                                                                        objParty.ICNumber = xmlNd4.InnerText.Trim
                                                                                    Case "cbc:Name"
                                                                                        ' This fills PartyName1 only while it is still
                                                                                        ' empty. If cac:PartyDetail supplied a name earlier
                                                                                        ' in the claimant party, this name is not stored. If
                                                                                        ' cac:ClaimantInformation comes first, its name is
                                                                                        ' the one kept. Only the first non-empty name
                                                                                        ' counts.
                                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                                            If Len(xmlNd4.InnerText.Trim) > 0 Then
                                                                                                objParty.PartyName1 = xmlNd4.InnerText.Trim
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                End Select
                                                            End If
                                                        Next
                                                        objInNonPaymentPermit.InNonPayment.Parties.Add(objParty)
                                                End Select
                                            End If
                                        Next

                                    ' Licences are direct children of the declaration, not of the
                                    ' header, and each licence element's whole text becomes its
                                    ' ID.
                                    Case "cac:Licence"
                                        'Licence
                                        If intLicNum < 5 Then
                                            objInNonPaymentPermit.InNonPayment.Licences.Add(New Licence)

                                            ' Count - 1 always reaches the entry just added,
                                            ' whatever the list held before. This differs from the
                                            ' counter-based indexes used for the other lists.
                                            objInNonPaymentPermit.InNonPayment.Licences(objInNonPaymentPermit.InNonPayment.Licences.Count - 1).JobNumber = strJobNumber
                                            objInNonPaymentPermit.InNonPayment.Licences(objInNonPaymentPermit.InNonPayment.Licences.Count - 1).CRNumber = strCRNumber
                                            objInNonPaymentPermit.InNonPayment.Licences(objInNonPaymentPermit.InNonPayment.Licences.Count - 1).UserID = strUserID
                                            ' InnerText joins the text of every descendant. If
                                            ' cac:Licence has child elements, their texts are
                                            ' concatenated with no separator before trimming.
                                            objInNonPaymentPermit.InNonPayment.Licences(objInNonPaymentPermit.InNonPayment.Licences.Count - 1).IDNumber = xmlNd1.InnerText.Trim
                                            objInNonPaymentPermit.InNonPayment.Licences(objInNonPaymentPermit.InNonPayment.Licences.Count - 1).SequenceNumber = intLicNum + 1
                                        End If
                                        ' This counts every licence element, including those
                                        ' beyond the cap.
                                        intLicNum = intLicNum + 1

                                    ' Supporting references are direct children of the
                                    ' declaration. The cap keeps the first ten in message order
                                    ' and skips the rest whole.
                                    Case "cac:SupportingDocumentReference" 'XML
                                        'Supporting Document Ref
                                        If intDocRefNum < 10 Then
                                            objSupportingDocRef = New SupportingDocRef()
                                            objSupportingDocRef.JobNumber = strJobNumber
                                            objSupportingDocRef.CRNumber = strCRNumber
                                            objSupportingDocRef.UserID = strUserID
                                            ' Example: the fourth reference kept gets sequence
                                            ' number 4.
                                            objSupportingDocRef.SequenceNumber = intDocRefNum + 1

                                            ' Only cbc:DocumentID and cbc:Filename are read, and a
                                            ' repeated child keeps the last value.
                                            For Each xmlNd2 As XmlNode In xmlElem2
                                                xmlElem3 = xmlNd2.ChildNodes

                                                strInfoType = xmlNd2.Name
                                                If Not strInfoType = "#text" Then
                                                    Select Case strInfoType
                                                        Case "cbc:DocumentID"
                                                            objSupportingDocRef.DocumentID = xmlNd2.InnerText.Trim
                                                        Case "cbc:Filename"
                                                            objSupportingDocRef.FileName = xmlNd2.InnerText.Trim
                                                    End Select
                                                End If
                                            Next
                                            objInNonPaymentPermit.InNonPayment.SupportingDocRefs.Add(objSupportingDocRef)
                                            ' The counter moves only when a reference was added,
                                            ' so it stays equal to the number kept.
                                            intDocRefNum = intDocRefNum + 1
                                        End If

                                    Case "cac:Invoice"
                                        'New Invoice Block
                                        objInvoice = New Invoice
                                        ' Each cac:Invoice builds its own invoice object, which
                                        ' carries the same job, CR and user key as the other rows.
                                        objInvoice.JobNumber = strJobNumber
                                        objInvoice.CRNumber = strCRNumber
                                        objInvoice.UserID = strUserID

                                        If intInvNum < 20 Then
                                            ' Invoice children cover the invoice number, date,
                                            ' supplier or manufacturer, unit price term and four
                                            ' money groups: total value, freight charge, insurance
                                            ' charge and other taxable charge.
                                            For Each xmlNd2 As XmlNode In xmlElem2
                                                xmlElem3 = xmlNd2.ChildNodes

                                                strInfoType = xmlNd2.Name
                                                If Not strInfoType = "#text" Then
                                                    Select Case strInfoType
                                                        Case "cbc:InvoiceNumber"
                                                            objInvoice.InvoiceNumber = xmlNd2.InnerText.Trim
                                                        Case "cbc:InvoiceDate"
                                                            ' The invoice date is taken from the first eight
                                                            ' characters, as year, month and day.
                                                            objInvoice.InvoiceDate = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)))
                                                        ' Supplier details are read from direct children: a
                                                        ' code value and up to two names.
                                                        Case "cac:SupplierManufacturerParty"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name
                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:CodeValue"
                                                                            ' A repeated cbc:CodeValue keeps the last value.
                                                                            objInvoice.SupplierManufacturerCode = xmlNd3.InnerText.Trim
                                                                        Case "cbc:Name"
                                                                            ' The first two supplier names fill name 1 and name
                                                                            ' 2 and are not shortened. A third name and any
                                                                            ' later ones are dropped.
                                                                            If Len(objInvoice.SupplierManufacturerName1) <= 0 Then
                                                                                objInvoice.SupplierManufacturerName1 = xmlNd3.InnerText.Trim
                                                                            ElseIf Len(objInvoice.SupplierManufacturerName2) <= 0 Then
                                                                                objInvoice.SupplierManufacturerName2 = xmlNd3.InnerText.Trim
                                                                            End If
                                                                    End Select

                                                                End If
                                                            Next
                                                        ' cbc:UnitPriceTermValue is stored in the field
                                                        ' named UnitPriceTermType; the element name and the
                                                        ' field name differ.
                                                        Case "cbc:UnitPriceTermValue"
                                                            objInvoice.UnitPriceTermType = xmlNd2.InnerText.Trim
                                                        ' The total invoice value holds an amount with its
                                                        ' currency attribute and an exchange rate.
                                                        Case "cac:TotalInvoiceValue"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name

                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:Amount"
                                                                            ' This amount follows the culture rule noted for
                                                                            ' tonnage. Empty or non-numeric text stops the
                                                                            ' method before anything is saved.
                                                                            objInvoice.TotalInvoiceAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            ' The currency is found by attribute name, so its
                                                                            ' position among the element's attributes does not
                                                                            ' matter. An element without that attribute leaves
                                                                            ' the currency unset rather than throwing.
                                                                            For Each xmlAttr1 As System.Xml.XmlAttribute In xmlNd3.Attributes
                                                                                ' Attribute names are compared as Name returns them,
                                                                                ' prefix included. An attribute sent as a prefixed
                                                                                ' currencyID would not match.
                                                                                If xmlAttr1.Name = "currencyID" Then
                                                                                    objInvoice.TotalInvoiceCurrencyCode = xmlAttr1.Value
                                                                                End If
                                                                            Next

                                                                        Case "cbc:ExchangeRate"
                                                                            objInvoice.TotalInvoiceExchangeRate = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                    End Select
                                                                End If
                                                            Next

                                                        ' The freight charge adds a percent to the amount,
                                                        ' currency and rate read for the total value. Each
                                                        ' of its three numbers throws on empty text.
                                                        Case "cac:FreightCharge"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name

                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:Amount"
                                                                            objInvoice.FreightChargeAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            For Each xmlAttr1 As System.Xml.XmlAttribute In xmlNd3.Attributes

                                                                                If xmlAttr1.Name = "currencyID" Then
                                                                                    objInvoice.FreightChargeCurrencyCode = xmlAttr1.Value
                                                                                End If
                                                                            Next
                                                                        Case "cbc:ExchangeRate"
                                                                            objInvoice.FreightChargeExchangeRate = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                        Case "cbc:ChargePercent"
                                                                            objInvoice.FreightChargePercent = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                    End Select

                                                                End If
                                                            Next

                                                        ' The insurance charge is read the same way as the
                                                        ' freight charge, into its own fields.
                                                        Case "cac:InsuranceCharge"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name

                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:Amount"
                                                                            objInvoice.InsuranceChargeAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            For Each xmlAttr1 As System.Xml.XmlAttribute In xmlNd3.Attributes
                                                                                If xmlAttr1.Name = "currencyID" Then
                                                                                    objInvoice.InsuranceChargeCurrencyCode = xmlAttr1.Value
                                                                                End If
                                                                            Next
                                                                        Case "cbc:ExchangeRate"
                                                                            objInvoice.InsuranceChargeExchangeRate = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                        Case "cbc:ChargePercent"

                                                                            objInvoice.InsuranceChargePercent = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                    End Select

                                                                End If
                                                            Next
                                                        ' Other taxable charges are read the same way as
                                                        ' freight and insurance, into their own fields.
                                                        Case "cac:OtherTaxableCharge"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name

                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:Amount"
                                                                            objInvoice.OtherTaxableChargeAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            For Each xmlAttr1 As System.Xml.XmlAttribute In xmlNd3.Attributes
                                                                                If xmlAttr1.Name = "currencyID" Then
                                                                                    objInvoice.OtherTaxableChargeCurrencyCode = xmlAttr1.Value
                                                                                End If
                                                                            Next
                                                                        Case "cbc:ExchangeRate"
                                                                            objInvoice.OtherTaxableChargeExchangeRate = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                        Case "cbc:ChargePercent"
                                                                            objInvoice.OtherTaxableChargePercent = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                    End Select
                                                                End If
                                                            Next

                                                    End Select
                                                End If

                                            Next
                                            ' The invoice is added only after all its children
                                            ' have been read, inside the same limit test that
                                            ' allowed them to be read.
                                            objInNonPaymentPermit.InNonPayment.Invoices.Add(objInvoice)
                                        End If

                                    ' Each inp:Item adds one Item while fewer than 50 have been
                                    ' added. Later items are skipped whole, along with all their
                                    ' child rows.
                                    Case "inp:Item" 'XML
                                        'Item 1
                                        If intItemNum < 50 Then
                                            ' The item is added before any child is read, so every
                                            ' child case below can write to Items(intItemNum)
                                            ' directly.
                                            objInNonPaymentPermit.InNonPayment.Items.Add(New Item)
                                            ' Items(intItemNum) reaches the entry just added only
                                            ' when Items held intItemNum entries before the Add.
                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).JobNumber = strJobNumber
                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).CRNumber = strCRNumber
                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).UserID = strUserID

                                            ' Item children fill scalar fields of the item and
                                            ' three child lists, descriptions, CASC products and
                                            ' shipping marks. The CASC products in turn carry
                                            ' their additional identifications.
                                            For Each xmlNd2 As XmlNode In xmlElem2
                                                xmlElem3 = xmlNd2.ChildNodes

                                                strInfoType = xmlNd2.Name

                                                If Not strInfoType = "#text" Then
                                                    Select Case strInfoType
                                                        Case "cbc:ItemSequenceNumeric"
                                                            ' The item sequence number is taken from the
                                                            ' message. The child rows built below (descriptions,
                                                            ' CASC products, shipping marks) take their item
                                                            ' number from the position in the list instead, as
                                                            ' intItemNum + 1. The two agree only when the
                                                            ' message numbers its items 1, 2, 3 in document
                                                            ' order.
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).SequenceNumber = Convert.ToInt32(xmlNd2.InnerText.Trim)
                                                        Case "cbc:ItemHarmonizedSystemCode"
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).HSCode = xmlNd2.InnerText.Trim
                                                        Case "cbc:GoodsDescription"
                                                            ' Each cbc:GoodsDescription becomes one description
                                                            ' row of type "GDS". Rows are numbered from 1 within
                                                            ' the item and carry the item's list position.
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions.Add(New ItemDescription)
                                                            ' The type literal "GDS" is set on every description
                                                            ' row this method builds.
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).DescriptionType = "GDS"
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).JobNumber = strJobNumber
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).CRNumber = strCRNumber
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).UserID = strUserID
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).ItemNumber = intItemNum + 1

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description1) <= 0 Then
                                                                ' The same sequence number, intDescNum + 1, is
                                                                ' written again before each of the eleven field
                                                                ' tests. Every write stores the same value, so each
                                                                ' row ends with one sequence number.
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                ' The description is spread over up to eleven
                                                                ' 50-character fields. Example: a 120-character
                                                                ' description gives Description1 characters 1 to 50,
                                                                ' Description2 characters 51 to 100 and Description3
                                                                ' characters 101 to 120. The remaining fields are
                                                                ' not set by this text. Text beyond character 550 is
                                                                ' not stored anywhere.
                                                                If Len(xmlNd2.InnerText.Trim) > 50 Then
                                                                    ' Example: a 30-character description is stored
                                                                    ' whole in Description1.
                                                                    objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description1 = Mid(xmlNd2.InnerText.Trim, 1, 50)
                                                                Else
                                                                    objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description1 = xmlNd2.InnerText.Trim
                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description2) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 51 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description2 = Mid(xmlNd2.InnerText.Trim, 51, 50)

                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description3) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 101 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description3 = Mid(xmlNd2.InnerText.Trim, 101, 50)

                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description4) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 151 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description4 = Mid(xmlNd2.InnerText.Trim, 151, 50)

                                                                End If
                                                            End If

                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description5) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 201 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description5 = Mid(xmlNd2.InnerText.Trim, 201, 50)

                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description6) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 251 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description6 = Mid(xmlNd2.InnerText.Trim, 251, 50)

                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description7) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 301 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description7 = Mid(xmlNd2.InnerText.Trim, 301, 50)

                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description8) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1

                                                                If Len(xmlNd2.InnerText.Trim) > 351 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description8 = Mid(xmlNd2.InnerText.Trim, 351, 50)

                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description9) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1
                                                                If Len(xmlNd2.InnerText.Trim) > 401 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description9 = Mid(xmlNd2.InnerText.Trim, 401, 50)

                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description10) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1
                                                                If Len(xmlNd2.InnerText.Trim) > 451 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description10 = Mid(xmlNd2.InnerText.Trim, 451, 50)

                                                                End If
                                                            End If
                                                            If Len(objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description11) <= 0 Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).SequenceNumber = intDescNum + 1
                                                                If Len(xmlNd2.InnerText.Trim) > 501 Then
                                                                    objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemDescriptions(intDescNum).Description11 = Mid(xmlNd2.InnerText.Trim, 501, 50)

                                                                End If
                                                            End If
                                                            ' The counter advances once for each description
                                                            ' element, so the next description gets the next row
                                                            ' and sequence number.
                                                            intDescNum = intDescNum + 1
                                                        Case "cac:ItemQuantity"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name
                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:HarmonizedSystemQuantity"
                                                                            ' Empty or non-numeric quantity text throws
                                                                            ' FormatException and stops the method before
                                                                            ' anything is saved.
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemQuantity = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            ' This reads only the first attribute of the
                                                                            ' element. The unit is stored only when unitCode is
                                                                            ' that first attribute; with any other attribute
                                                                            ' first, or none, the unit stays unset. Every
                                                                            ' unitCode read below follows the same rule; a
                                                                            ' currencyID read throws on an element with no
                                                                            ' attributes.
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemUOM = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                        Case "cbc:TotalDutiableQuantity"
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).TotalDutiableQuantity = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).TotalDutiableUOM = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                        Case "cbc:DutiableQuantity"
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).DutiableQuantity = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).DutiableUOM = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                        Case "cbc:AlcoholPercent"
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).AlcoholPercentQuantity = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                    End Select

                                                                End If
                                                            Next
                                                        Case "cbc:OriginCountry"
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).CountryOrigin = xmlNd2.InnerText.Trim
                                                        ' Transaction value has no "#text" filter at its own
                                                        ' depth; text nodes match no case.
                                                        Case "cac:TransactionValue"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name
                                                                Select Case strInfoType
                                                                    Case "cbc:ItemCIFFOBValue"
                                                                        objInNonPaymentPermit.InNonPayment.Items(intItemNum).CIFFOBAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                    Case "cbc:LastSellingPriceValue"
                                                                        objInNonPaymentPermit.InNonPayment.Items(intItemNum).LastSellingPriceAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                    ' The unit price group is walked by enumerating the
                                                                    ' node itself, which yields its children.
                                                                    Case "cac:UnitPriceValue"
                                                                        For Each xmlNd4 As XmlNode In xmlNd3
                                                                            strInfoType = xmlNd4.Name
                                                                            If Not strInfoType = "#text" Then
                                                                                Select Case strInfoType
                                                                                    Case "cbc:Amount"
                                                                                        objInNonPaymentPermit.InNonPayment.Items(intItemNum).UnitPriceAmount = Convert.ToDouble(xmlNd4.InnerText.Trim)
                                                                                        ' The unit price currency is read only from the
                                                                                        ' first attribute. This differs from the invoice
                                                                                        ' charges, which search the attributes by name.
                                                                                        If xmlNd4.Attributes(0).Name = "currencyID" Then
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).UnitPriceCurrencyCode = xmlNd4.Attributes(0).Value
                                                                                        End If
                                                                                    Case "cbc:ExchangeRate"
                                                                                        objInNonPaymentPermit.InNonPayment.Items(intItemNum).UnitPriceExchangeRate = Convert.ToDouble(xmlNd4.InnerText.Trim)
                                                                                End Select

                                                                            End If
                                                                        Next
                                                                End Select
                                                            Next

                                                        ' An optional item charge holds one amount with a
                                                        ' currency and an exchange rate.
                                                        Case "cac:OptionalItemCharge"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem5 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name
                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:Amount"
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).OptionalItemChargeAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes(0).Name = "currencyID" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).OptionalItemChargeCurrencyCode = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                        Case "cbc:ExchangeRate"
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).OptionalItemChargeExchangeRate = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                    End Select
                                                                End If
                                                            Next

                                                        ' At most five CASC products are kept per item,
                                                        ' numbered through intAC, which the item block
                                                        ' expects to be zero when the item starts. A sixth
                                                        ' product and any later ones are skipped whole.
                                                        Case "cac:CASCProduct"
                                                            'XML
                                                            'CASC Product and Additional CASC ID
                                                            If intAC < 5 Then
                                                                ' The product is a standalone object until the end
                                                                ' of its block. Items and equipment, by contrast,
                                                                ' are added first and then filled in place.
                                                                objItemCASCProduct = New ItemCASCProduct
                                                                objItemCASCProduct.JobNumber = strJobNumber
                                                                objItemCASCProduct.CRNumber = strCRNumber
                                                                objItemCASCProduct.UserID = strUserID
                                                                ' The product carries the item's list position,
                                                                ' intItemNum + 1.
                                                                objItemCASCProduct.ItemNumber = intItemNum + 1
                                                                ' The product's sequence number is its position
                                                                ' among the item's CASC products, counted from 1.
                                                                objItemCASCProduct.SequenceNumber = intAC + 1

                                                                For Each xmlNd3 As XmlNode In xmlElem3
                                                                    xmlElem4 = xmlNd3.ChildNodes

                                                                    strInfoType = xmlNd3.Name
                                                                    If Not strInfoType = "#text" Then
                                                                        Select Case strInfoType
                                                                            Case "cbc:CASCProductCode"
                                                                                objItemCASCProduct.CASCProductCode = xmlNd3.InnerText.Trim
                                                                            Case "cbc:CASCProductQuantity"
                                                                                ' Empty quantity text throws and stops the method
                                                                                ' before anything is saved.
                                                                                objItemCASCProduct.CASCProductQuantity = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                                If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                    objItemCASCProduct.CASCProductUOM = xmlNd3.Attributes(0).Value
                                                                                End If
                                                                            Case "cac:AdditionalCASCIdentification"
                                                                                ' At most 50 additional identifications are kept per
                                                                                ' CASC product. The counter is cleared after each
                                                                                ' product.
                                                                                If intCASCAddNum < 50 Then
                                                                                    ' Each identification is added before its codes are
                                                                                    ' read and is filled through intCASCAddNum. That
                                                                                    ' counter equals the list count at this point
                                                                                    ' because it starts at zero for each product.
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals.Add(New ItemCASCProductAdditional)
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).JobNumber = strJobNumber
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).CRNumber = strCRNumber
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).UserID = strUserID
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).ItemNumber = intItemNum + 1
                                                                                    ' The row repeats the product's sequence number,
                                                                                    ' intAC + 1. Example: the second identification of
                                                                                    ' the third product gets sequence number 3 and
                                                                                    ' additional sequence number 2.
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).SequenceNumber = intAC + 1
                                                                                    ' Each row carries three numbers: the item's list
                                                                                    ' position, the product's sequence number and its
                                                                                    ' own number counted from 1.
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).AdditionalSequenceNumber = intCASCAddNum + 1
                                                                                    ' This copies the product code read so far in this
                                                                                    ' product. cbc:CASCProductCode has to come before
                                                                                    ' cac:AdditionalCASCIdentification inside the
                                                                                    ' product for the copy to carry the right code. A
                                                                                    ' code appearing later in the product is not copied
                                                                                    ' back into rows already built.
                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).CASCProductCode = objItemCASCProduct.CASCProductCode.Trim
                                                                                    ' Codes one, two and three each keep the last value
                                                                                    ' seen in this identification.
                                                                                    For Each xmlNd4 As XmlNode In xmlElem4
                                                                                        xmlElem5 = xmlNd4.ChildNodes

                                                                                        strInfoType = xmlNd4.Name
                                                                                        If Not strInfoType = "#text" Then
                                                                                            Select Case strInfoType
                                                                                                Case "cbc:CASCCodeOne"
                                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).CASCCodeOne = xmlNd4.InnerText.Trim
                                                                                                Case "cbc:CASCCodeTwo"
                                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).CASCCodeTwo = xmlNd4.InnerText.Trim
                                                                                                Case "cbc:CASCCodeThree"
                                                                                                    objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum).CASCCodeThree = xmlNd4.InnerText.Trim
                                                                                            End Select
                                                                                        End If

                                                                                    Next
                                                                                    ' Advanced after the codes are read, so they land on
                                                                                    ' the row just added.
                                                                                    intCASCAddNum = intCASCAddNum + 1
                                                                                End If

                                                                            ' End-use lines go to the additional identification
                                                                            ' added most recently in this product. A line is
                                                                            ' stored only while that identification's first
                                                                            ' end-use field is still empty, so later lines are
                                                                            ' ignored.
                                                                            Case "cac:EndUseDescription"
                                                                                For Each xmlNd4 As XmlNode In xmlElem4
                                                                                    strInfoType = xmlNd4.Name
                                                                                    If strInfoType.Equals("cbc:EndUseLine") Then

                                                                                        If Len(objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum - 1).EndUseDescription1) <= 0 Then
                                                                                            objItemCASCProduct.ItemCASCProductAdditionals(intCASCAddNum - 1).EndUseDescription1 = xmlNd4.InnerText.Trim

                                                                                        End If
                                                                                    End If
                                                                                Next
                                                                        End Select

                                                                    End If
                                                                Next
                                                                intCASCAddNum = 0
                                                                intAC = intAC + 1
                                                                ' The product is added to the item only after all
                                                                ' its children have been read.
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemCASCProducts.Add(objItemCASCProduct)
                                                            End If

                                                        Case "cbc:BrandName"
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).BrandName = xmlNd2.InnerText.Trim
                                                        Case "cbc:ModelDescription"
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).ModelDescription = xmlNd2.InnerText.Trim
                                                        Case "cbc:DangerousGoodsIndicator"
                                                            ' Only the exact lowercase text "true" sets the
                                                            ' indicator, and it sets it to "Y". "True", "1" or
                                                            ' any other text leaves the field as it was. Nothing
                                                            ' in this method sets any other value.
                                                            If xmlNd2.InnerText.Trim = "true" Then
                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).DangerousGoodsIndicator = "Y"

                                                            End If
                                                        ' The packing description holds four pack levels,
                                                        ' each an integer count with an optional unit.
                                                        Case "cac:PackingDescription"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                strInfoType = xmlNd3.Name
                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:OuterPackQuantity"
                                                                            ' Pack quantities are parsed as integers. Text with
                                                                            ' a fractional part throws and stops the method.
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).OuterPackQuantity = Convert.ToInt32(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).OuterPackUOM = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                        Case "cbc:InPackQuantity"
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).InPackQuantity = Convert.ToInt32(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).InPackUOM = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                        Case "cbc:InnerPackQuantity"
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).InnerPackQuantity = Convert.ToInt32(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).InnerPackUOM = xmlNd3.Attributes(0).Value

                                                                            End If

                                                                        Case "cbc:InmostPackQuantity"
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).InmostPackQuantity = Convert.ToInt32(xmlNd3.InnerText.Trim)
                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).InmostPackUOM = xmlNd3.Attributes(0).Value

                                                                            End If
                                                                    End Select
                                                                End If
                                                            Next

                                                        Case "cac:ShippingMarksInformation"
                                                            ' cac:ShippingMarksInformation blocks are kept while
                                                            ' the item has fewer than 31 marks. The counter
                                                            ' counts each mark and is cleared after each item.
                                                            If intShipMNum < 31 Then
                                                                For Each xmlNd3 As XmlNode In xmlElem3
                                                                    strInfoType = xmlNd3.Name
                                                                    If Not strInfoType = "#text" Then
                                                                        Select Case strInfoType
                                                                            Case "cbc:ShippingMarks"

                                                                                ' Marks are added and then written through
                                                                                ' intShipMNum, which equals the item's mark count
                                                                                ' because it is cleared with each item. The cap is
                                                                                ' tested only when a block starts. Example: a block
                                                                                ' that begins with 30 marks and carries three more
                                                                                ' adds all three, ending at 33.
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers.Add(New ItemMarksAndNumbers)
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers(intShipMNum).JobNumber = strJobNumber
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers(intShipMNum).CRNumber = strCRNumber
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers(intShipMNum).UserID = strUserID
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers(intShipMNum).ItemNumber = intItemNum + 1
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers(intShipMNum).SequenceNumber = intShipMNum + 1
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemMarksAndNumbers(intShipMNum).MarksAndNumbers = xmlNd3.InnerText.Trim
                                                                                intShipMNum = intShipMNum + 1

                                                                        End Select

                                                                    End If
                                                                Next

                                                            End If

                                                        ' Lot identification has no "#text" filter. The
                                                        ' current lot, previous lot and marking each keep
                                                        ' the last value seen.
                                                        Case "cac:LotIdentification"
                                                            For Each xmlNd3 As XmlNode In xmlElem3

                                                                strInfoType = xmlNd3.Name
                                                                Select Case strInfoType
                                                                    Case "cbc:CurrentLotNumber"
                                                                        objInNonPaymentPermit.InNonPayment.Items(intItemNum).CurrentLotNumber = xmlNd3.InnerText.Trim
                                                                    Case "cbc:PreviousLotNumber"
                                                                        objInNonPaymentPermit.InNonPayment.Items(intItemNum).PreviousLotNumber = xmlNd3.InnerText.Trim
                                                                    Case "cbc:Marking"
                                                                        objInNonPaymentPermit.InNonPayment.Items(intItemNum).Marking = xmlNd3.InnerText.Trim

                                                                End Select

                                                            Next

                                                        ' The cbc:InHAWBHUCRHBLNumber and
                                                        ' cbc:OutHAWBHUCRHBLNumber values and the item
                                                        ' invoice number are stored as trimmed text.
                                                        Case "cbc:InHAWBHUCRHBLNumber"
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).InHAWBHUCRHBLNumber = xmlNd2.InnerText.Trim
                                                        Case "cbc:OutHAWBHUCRHBLNumber"
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).OutHAWBHUCRHBLNumber = xmlNd2.InnerText.Trim
                                                        Case "cbc:ItemInvoiceNumber"
                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).ItemInvoiceNumber = xmlNd2.InnerText.Trim

                                                        ' Motor vehicle details cover the engine capacity
                                                        ' with its unit and the original registration date.
                                                        Case "cac:MotorVehicle"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name
                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        Case "cbc:EngineCapacity"
                                                                            ' Empty capacity text throws and stops the method
                                                                            ' before anything is saved.
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).EngineCapacityValue = Convert.ToDouble(xmlNd3.InnerText.Trim)

                                                                            If xmlNd3.Attributes.Count > 0 AndAlso xmlNd3.Attributes(0).Name = "unitCode" Then
                                                                                objInNonPaymentPermit.InNonPayment.Items(intItemNum).EngineCapacityCode = xmlNd3.Attributes(0).Value
                                                                            End If


                                                                        Case "cbc:OriginalRegistrationDate"
                                                                            ' The registration date is taken from the first
                                                                            ' eight characters, as year, month and day.
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).OriginalRegistrationDate = New Date(Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(6, 2)))

                                                                    End Select
                                                                End If
                                                            Next
                                                        ' The tariff holds the preferential code and four
                                                        ' tax groups: goods and services tax, excise duty,
                                                        ' customs duty and other tax.
                                                        Case "cac:Tariff"
                                                            For Each xmlNd3 As XmlNode In xmlElem3
                                                                xmlElem4 = xmlNd3.ChildNodes
                                                                strInfoType = xmlNd3.Name

                                                                If Not strInfoType = "#text" Then
                                                                    Select Case strInfoType
                                                                        ' The label is matched exactly as written. Changing
                                                                        ' its spelling stops the preferential code from
                                                                        ' being read unless the incoming element name
                                                                        ' changes to match.
                                                                        Case "cbc:PerferentialCode"
                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).PreferentialCode = xmlNd3.InnerText.Trim
                                                                        Case "cac:GoodsAndServicesTax"
                                                                            For Each xmlNd4 As XmlNode In xmlElem4
                                                                                strInfoType = xmlNd4.Name
                                                                                If Not strInfoType = "#text" Then
                                                                                    Select Case strInfoType
                                                                                        Case "cbc:GoodsAndServicesTaxPercent"
                                                                                            ' The tax percent is parsed as an integer. A percent
                                                                                            ' with a fractional part throws FormatException and
                                                                                            ' stops the method.
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).GoodsServicesTaxPercent = Convert.ToInt32(xmlNd4.InnerText.Trim)
                                                                                        Case "cbc:GoodsAndServicesTaxAmount"
                                                                                            ' Unlike the percent, the tax amount is parsed as a
                                                                                            ' Double, so it may have a fractional part.
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).GoodsServicesTaxAmount = Convert.ToDouble(xmlNd4.InnerText.Trim)
                                                                                    End Select

                                                                                End If
                                                                            Next

                                                                        Case "cac:ExciseDuty"
                                                                            For Each xmlNd4 As XmlNode In xmlElem4
                                                                                strInfoType = xmlNd4.Name
                                                                                If Not strInfoType = "#text" Then
                                                                                    Select Case strInfoType
                                                                                        ' The excise, customs and other-tax groups share the
                                                                                        ' same three child names: rate, rate unit and
                                                                                        ' amount. Each group writes its own fields.
                                                                                        Case "cbc:DutyRate"

                                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).ExciseDutyRateValue = Convert.ToDouble(xmlNd4.InnerText.Trim)

                                                                                        Case "cbc:DutyRateUnit"
                                                                                            ' The rate unit is kept as text and is not parsed.
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).ExciseDutyRateUOM = xmlNd4.InnerText.Trim

                                                                                        Case "cbc:DutyAmount"
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).ExciseDutyRateAmount = Convert.ToDouble(xmlNd4.InnerText.Trim)

                                                                                    End Select

                                                                                End If
                                                                            Next

                                                                        Case "cac:CustomsDuty"
                                                                            For Each xmlNd4 As XmlNode In xmlElem4
                                                                                strInfoType = xmlNd4.Name
                                                                                If Not strInfoType = "#text" Then
                                                                                    Select Case strInfoType
                                                                                        Case "cbc:DutyRate"
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).CustomsDutyRateValue = Convert.ToDouble(xmlNd4.InnerText.Trim)

                                                                                        Case "cbc:DutyRateUnit"
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).CustomsDutyRateUOM = xmlNd4.InnerText.Trim
                                                                                        Case "cbc:DutyAmount"
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).CustomsDutyRateAmount = Convert.ToDouble(xmlNd4.InnerText.Trim)
                                                                                    End Select

                                                                                End If
                                                                            Next

                                                                        Case "cac:OtherTax"
                                                                            For Each xmlNd4 As XmlNode In xmlElem4
                                                                                strInfoType = xmlNd4.Name
                                                                                If Not strInfoType = "#text" Then
                                                                                    Select Case strInfoType
                                                                                        Case "cbc:DutyRate"
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).OtherTaxRateValue = Convert.ToDouble(xmlNd4.InnerText.Trim)
                                                                                        Case "cbc:DutyRateUnit"
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).OtherTaxRateUOM = xmlNd4.InnerText.Trim
                                                                                        Case "cbc:DutyAmount"
                                                                                            objInNonPaymentPermit.InNonPayment.Items(intItemNum).OtherTaxAmount = Convert.ToDouble(xmlNd4.InnerText.Trim)

                                                                                    End Select
                                                                                End If
                                                                            Next

                                                                    End Select
                                                                End If
                                                            Next
                                                    End Select
                                                End If
                                            Next
                                            ' All per-item counters are cleared here. The next
                                            ' item therefore starts its CASC products, additional
                                            ' IDs, shipping marks and descriptions at 1.
                                            ' intItemNum advances only for items that were added.
                                            intAC = 0
                                            intCASCAddNum = 0
                                            intShipMNum = 0
                                            intDescNum = 0
                                            intItemNum = intItemNum + 1
                                        End If

                                    ' The summary fills the single Summary object with totals as
                                    ' sent. None of them is recomputed from the items read above.
                                    Case "inp:Summary" 'XML
                                        'Summary
                                        For Each xmlNd2 As XmlNode In xmlElem2
                                            xmlElem3 = xmlNd2.ChildNodes

                                            strInfoType = xmlNd2.Name
                                            If Not strInfoType = "#text" Then
                                                Select Case strInfoType
                                                    Case "cbc:NumberOfItems"
                                                        ' The number is stored as sent. Because of the
                                                        ' 50-item cap above, Items can hold fewer entries
                                                        ' than this number.
                                                        objInNonPaymentPermit.InNonPayment.Summary.NumberOfItems = Convert.ToInt32(xmlNd2.InnerText.Trim)
                                                    Case "cbc:TotalCIFFOBValue"
                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalCIFFOBAmount = Convert.ToDouble(xmlNd2.InnerText.Trim)
                                                    Case "cbc:TotalOuterPack"
                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalOuterPackValue = Convert.ToDouble(xmlNd2.InnerText.Trim)
                                                        ' The unit is read from the first attribute only,
                                                        ' under the same rule as the item quantities.
                                                        If xmlNd2.Attributes.Count > 0 AndAlso xmlNd2.Attributes(0).Name = "unitCode" Then
                                                            objInNonPaymentPermit.InNonPayment.Summary.TotalOuterPackUOM = xmlNd2.Attributes(0).Value

                                                        End If
                                                    Case "cbc:TotalGrossWeight"
                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalGrossWeightValue = Convert.ToDouble(xmlNd2.InnerText.Trim)
                                                        If xmlNd2.Attributes.Count > 0 AndAlso xmlNd2.Attributes(0).Name = "unitCode" Then
                                                            objInNonPaymentPermit.InNonPayment.Summary.TotalGrossWeightUOM = xmlNd2.Attributes(0).Value
                                                        End If
                                                    ' The total tariff holds five amounts: one for each
                                                    ' tax or duty kind and the total payable.
                                                    Case "cac:TotalTariff"
                                                        For Each xmlNd3 As XmlNode In xmlElem3
                                                            strInfoType = xmlNd3.Name

                                                            If Not strInfoType = "#text" Then
                                                                Select Case strInfoType
                                                                    Case "cbc:TotalGoodsAndServicesTaxAmount"
                                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalGoodsServicesTaxAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                    Case "cbc:TotalExciseDutyAmount"
                                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalExciseDutyAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                    Case "cbc:TotalCustomsDutyAmount"
                                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalCustomsDutyAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                    Case "cbc:TotalOtherTaxAmount"
                                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalOtherTaxAmount = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                    Case "cbc:TotalAmountPayable"
                                                                        objInNonPaymentPermit.InNonPayment.Summary.TotalAmountPayable = Convert.ToDouble(xmlNd3.InnerText.Trim)
                                                                End Select
                                                            End If
                                                        Next
                                                End Select
                                            End If
                                        Next
                                End Select
                            End If
                        Next
                        ' intAC and intPC are also cleared by the reset after every top-level
                        ' node. The invoice and item counters are cleared only here.
                        intAC = 0
                        intPC = 0
                        intInvNum = 0
                        ' The declaration-level counters are cleared once the declaration is read,
                        ' so later top-level nodes start from zero.
                        intItemNum = 0

                    Case "cac:OriginalDateDetails"
                        ' These dates are kept in locals rather than in the permit. They are
                        ' written to the message record after the whole tree has been read.
                        For Each xmlNd2 As XmlNode In xmlTag
                            xmlElem3 = xmlNd2.ChildNodes
                            strInfoType = xmlNd2.Name
                            If Not strInfoType = "#text" Then
                                Select Case strInfoType
                                    Case "cbc:DateReceived"
                                        ' The received time uses the same fourteen-character
                                        ' layout as the submission time. When this element is
                                        ' missing, the local keeps the default Date value.
                                        dtDateReceived = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    ' Uses the same fourteen-character layout, and throws the same
                                    ' exceptions, as the received time.
                                    Case "cbc:DateSubmitted"
                                        dtDateSubmitted = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                End Select
                            End If
                        Next

                    Case "cac:Permit"
                        ' New condition collections replace any earlier ones each time a
                        ' cac:Permit node is met, so only the conditions of the last cac:Permit
                        ' node are kept. The loops below index these lists from zero with intAC
                        ' and intPC. That lines up only because the collections are new here and
                        ' both counters are cleared after every top-level node.
                        objInNonPaymentPermit.Permit.SCApprovalConditions = New PermitApprovalConditions(strJobNumber, strCRNumber, strUserID, "SCA", False)
                        ' The SC list gets type code "SCA" and the CA list "CAA". Both carry the
                        ' same job, CR and user key.
                        objInNonPaymentPermit.Permit.CAApprovalConditions = New PermitApprovalConditions(strJobNumber, strCRNumber, strUserID, "CAA", False)

                        ' Permit children sit directly under cac:Permit: numbers, dates, the
                        ' validity period and the two kinds of approval condition.
                        For Each xmlNd2 As XmlNode In xmlTag
                            xmlElem2 = xmlNd2.ChildNodes

                            strInfoType = xmlNd2.Name
                            If Not strInfoType = "#text" Then
                                Select Case strInfoType
                                    Case "cbc:PermitNumber"
                                        ' Permit and certificate numbers are stored as trimmed
                                        ' text and keep the last value seen.
                                        objInNonPaymentPermit.Permit.PermitNumber = xmlNd2.InnerText.Trim
                                    Case "cbc:CertificateNumber"
                                        objInNonPaymentPermit.Permit.CertificateNumber = xmlNd2.InnerText.Trim
                                    Case "cbc:PermitApprovalDate"
                                        ' The approval date takes the first eight characters as
                                        ' year, month and day. cbc:PermitApprovalDatetime below
                                        ' can replace it, depending on the order of the two
                                        ' elements.
                                        objInNonPaymentPermit.Permit.PermitApprovalDate = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)))
                                    Case "cbc:OriginalApprovalDatetime"
                                        ' The original approval keeps its time of day, unlike
                                        ' PermitApprovalDate, which holds the date only.
                                        objInNonPaymentPermit.Permit.OriginalApprovalDate = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    Case "cac:PermitValidityPeriod"
                                        ' The validity period's start and end use the same
                                        ' eight-character date layout, and text shorter than eight
                                        ' characters throws.
                                        For Each xmlNd3 As XmlNode In xmlElem2
                                            strInfoType = xmlNd3.Name
                                            If Not strInfoType = "#text" Then
                                                Select Case strInfoType
                                                    Case "cbc:StartDate"
                                                        objInNonPaymentPermit.Permit.PermitValidityStartDate = New Date(Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(6, 2)))
                                                    Case "cbc:EndDate"
                                                        objInNonPaymentPermit.Permit.PermitValidityEndDate = New Date(Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd3.InnerText.Trim.Substring(6, 2)))
                                                End Select
                                            End If
                                        Next
                                    Case "cbc:CAApprovalDatetime"
                                        ' The CA approval time keeps its time of day and is tagged
                                        ' as local time, like the other fourteen-character values.
                                        objInNonPaymentPermit.Permit.CAApprovalDateTime = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                    Case "cbc:PermitApprovalDatetime"
                                        objInNonPaymentPermit.Permit.PermitApprovalDateTime = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
                                        ' The date part of the approval date-time is also written
                                        ' to PermitApprovalDate, with the time set to midnight.
                                        ' This overwrites cbc:PermitApprovalDate when this element
                                        ' comes later in the permit. If cbc:PermitApprovalDate
                                        ' comes later, it overwrites this value instead.
                                        objInNonPaymentPermit.Permit.PermitApprovalDate = New Date(Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNd2.InnerText.Trim.Substring(6, 2)))
                                    Case "cac:CAApprovalCondition"
                                        ' At most 20 CA approval conditions are kept, numbered 1
                                        ' to 20 in message order. Later ones are skipped whole.
                                        If intAC < 20 Then
                                            ' Example: the third CA condition is written at index
                                            ' 2 and gets sequence number 3.
                                            objInNonPaymentPermit.Permit.CAApprovalConditions.Add(New PermitApprovalCondition)
                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intAC).JobNumber = strJobNumber
                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intAC).CRNumber = strCRNumber
                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intAC).UserID = strUserID
                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intAC).SequenceNumber = intAC + 1

                                            For Each xmlNd3 As XmlNode In xmlElem2
                                                strInfoType = xmlNd3.Name
                                                If Not strInfoType = "#text" Then
                                                    Select Case strInfoType
                                                        Case "cbc:AgencyCode"
                                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intAC).AgencyCode = xmlNd3.InnerText.Trim
                                                        Case "cbc:ConditionCode"
                                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intAC).ConditionCode = xmlNd3.InnerText.Trim
                                                        Case "cbc:ConditionDescription"
                                                            ' The description is saved untrimmed, unlike the
                                                            ' other fields. Leading and trailing spaces and line
                                                            ' breaks from the message are kept.
                                                            objInNonPaymentPermit.Permit.CAApprovalConditions(intAC).ConditionCodeDescription1 = xmlNd3.InnerText

                                                    End Select
                                                End If
                                            Next
                                            ' Advanced only for conditions that were kept, so an
                                            ' element past the cap does not change the numbering
                                            ' of the ones already kept.
                                            intAC = intAC + 1
                                        End If

                                    Case "cac:SCApprovalCondition"
                                        ' SC conditions use their own counter, intPC, and the same
                                        ' cap of 20. The two condition lists are therefore
                                        ' numbered independently.
                                        If intPC < 20 Then
                                            ' Example: two SC conditions that follow five CA
                                            ' conditions are numbered 1 and 2, not 6 and 7.
                                            objInNonPaymentPermit.Permit.SCApprovalConditions.Add(New PermitApprovalCondition)
                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPC).JobNumber = strJobNumber
                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPC).CRNumber = strCRNumber
                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPC).UserID = strUserID
                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPC).SequenceNumber = intPC + 1

                                            For Each xmlNd3 As XmlNode In xmlElem2
                                                strInfoType = xmlNd3.Name
                                                If Not strInfoType = "#text" Then
                                                    Select Case strInfoType
                                                        Case "cbc:AgencyCode"
                                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPC).AgencyCode = xmlNd3.InnerText.Trim
                                                        Case "cbc:ConditionCode"
                                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPC).ConditionCode = xmlNd3.InnerText.Trim
                                                        Case "cbc:ConditionDescription"
                                                            ' As with the CA conditions, the description is
                                                            ' saved untrimmed.
                                                            objInNonPaymentPermit.Permit.SCApprovalConditions(intPC).ConditionCodeDescription1 = xmlNd3.InnerText
                                                    End Select
                                                End If
                                            Next

                                            intPC = intPC + 1
                                        End If

                                End Select
                            End If
                        Next
                End Select

                ' Both counters are cleared after every top-level node. A cac:Permit node
                ' therefore starts its CA and SC condition indexes at zero, whichever node came
                ' before it. The declaration block leaves intAC at zero too, but this reset also
                ' covers the other node kinds.
                intAC = 0
                intPC = 0
            End If
        Next

        ' The permit is saved only after every node has been read. A number, date or boolean that
        ' fails to parse anywhere above throws before this point. In that case the permit is not
        ' saved, the message record is not marked received and no audit entry is written. An empty
        ' node list still reaches this point and saves the permit as it was passed in.
        objInNonPaymentPermit.Update()

        ' A fresh message object, keyed by the same job, CR number and user as every row built
        ' above.
        objMessage = New TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        ' The message record for this job, CR and user is loaded as message type "INPPMT". Values
        ' assigned after LoadRecord replace the ones read from the record.
        objMessage.MessageType = "INPPMT"
        objMessage.LoadRecord()

        ' dtDateSubmitted keeps the default Date value (Date.MinValue) when the message has no
        ' cbc:DateSubmitted. That case is stored as CalnoRixConstant.MinDate instead of the
        ' default.
        If dtDateSubmitted = Nothing Then
            objMessage.DateSubmitted = CalnoRixConstant.MinDate
        Else
            objMessage.DateSubmitted = dtDateSubmitted
        End If

        objMessage.PermitPrintIndicator() = objMessage.PermitPrintIndicator

        ' The received date is written exactly as parsed, with no substitution like the submitted
        ' date above. When the message has no cbc:DateReceived, the default Date value is stored.
        objMessage.DateReceived = dtDateReceived
        ' Status "R" records that the permit reply has been received.
        objMessage.MessageStatus = "R"
        ' Saves the message record with the new dates and status. It runs after the permit save,
        ' so if the permit save throws, the record is left unchanged.
        objMessage.Update()

        ' The header row is loaded and written back with no field changed in between, apart from
        ' the message type set before loading.
        objHeader = New Header(strJobNumber, strCRNumber, strUserID, True)
        objHeader.MessageType = "INPPMT"
        objHeader.LoadRecord()

        objHeader.Update()

        ' The audit entry is written last, after the saves, so it is written only when the permit,
        ' the message record and the header were all saved without an exception.
        ObjReports = New CalnoRix.Reports.Reports()
        ' The audit text joins the job number with the message type. Example: job "J100" gives
        ' "Save Document References : J100/INPPMT".
        ObjReports.Write_Audit_Trail(strCRNumber, strUserID, "Archive - Permit", "Save Document References : " & strJobNumber & "/INPPMT")
        ObjReports = Nothing

        ' The caller receives the message record with the dates and status set above.
        Return objMessage

    End Function
#End Region

End Class
