Imports System.Xml
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TradEPermit.UC
Imports System.Math
Imports CalnoRix.Utilities
Imports System.Xml.Schema
Imports TradEPermit
Imports CalnoRix.UI
Imports CalnoRix.Reports
Imports CalnoRix.Workflows
Imports CrystalDecisions.Shared

Partial Public Class NewTradeNetResponseXML

#Region "Save To Table"

    ''' <summary>
    ''' Walks the top-level nodes of an approved transhipment movement permit and copies their
    ''' values into objTranshipmentMovementPermit, which the caller sees filled because it is passed
    ''' ByRef. Element names are matched exactly as written, prefix included, so a document that
    ''' binds the same namespaces to other prefixes matches none of the cases. Any exception from a
    ''' conversion leaves the method before the message record, header, audit trail or permit status
    ''' are touched, but values already copied into the permit object stay there. Returns the stored
    ''' TNPPMT message record after it has been marked as received.
    ''' </summary>
    Private Shared Function saveTranshipmentMovementPermit(ByRef objTranshipmentMovementPermit As TradEPermit.UC.TranshipmentMovementPermit, ByVal strUserID As String, ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strRecipientID As String, ByVal xmlBase2 As XmlNodeList) As TradEPermit.UC.TradeNetMessage

        ' Holds the stored message record that is loaded, updated and returned at the end. It is
        ' created only after the whole document has been read, so a conversion error during the
        ' read leaves the method before this record exists.
        Dim objTradeNetMessage As TradEPermit.UC.TradeNetMessage
        ' A header record loaded from storage after parsing. It is separate from
        ' TranshipmentMovement.Header, which the parse below fills from the document.
        Dim objHeader As TradEPermit.UC.Header
        ' Reused for every party element. Each branch assigns a new Party before filling it, so
        ' the entries added to Parties never share one object.
        Dim objParty As TradEPermit.UC.Party
        ' Built fresh for each supporting document that passes the limit check, then appended to
        ' SupportingDocRefs once its children are read.
        Dim objSupportingDocRef As TradEPermit.UC.SupportingDocRef
        ' indexItem is the position of the item being filled, indexLicence counts every Licence
        ' element seen, indexRemarks numbers the SC approval conditions and indexSupportingDocRef
        ' counts the documents kept.
        Dim indexItem, indexLicence, indexRemarks, indexSupportingDocRef As Integer
        ' Each variable holds the children of the node at one nesting depth. childNodes belongs to
        ' the top-level node, childNodes2 to its child, and so on down the tree.
        Dim childNodes, childNodes2, childNodes3, childNodes4, childNodes5, childNodes6 As XmlNodeList
        ' One shared index for several lists: procedure codes, transport equipment, transports,
        ' CASC products within an item, and CA approval conditions. Each section relies on it
        ' being 0 when the section starts.
        Dim subItemIndex As Integer
        ' Counts remark texts and processing codes inside the parent element currently being read.
        ' It is set back to 0 after each parent.
        Dim subElementIndex As Integer
        ' Counts the additional identifications of the CASC product being read. It is the position
        ' used to address the record just added to ItemCASCProductAdditionals.
        Dim addCISCount As Integer
        ' Counts the GoodsDescription elements of the current item. It is used both as the list
        ' position and, plus one, as the description's SequenceNumber.
        Dim descCount As Integer
        ' Position in ItemMarksAndNumbers for the current item, and the base of each mark's
        ' SequenceNumber.
        Dim marksCount As Integer
        ' Receives DateSubmitted from the stored message record after LoadRecord.
        Dim submittedDate As Date

        ' Used only to write one audit trail entry after the message and header have been saved.
        Dim objReports As Reports

        ' The zero-based counters start at 0, so the first Add into each list lands at position 0,
        ' which is the index the code then uses to address it.
        subItemIndex = 0
        indexItem = 0
        indexSupportingDocRef = 0
        indexRemarks = 0
        addCISCount = 0
        descCount = 0
        marksCount = 0
        subElementIndex = 0
        ' The only counter that starts at 1. Both the licence limit test and the licence
        ' SequenceNumber are written against this starting value.
        indexLicence = 1

        ' xmlBase2 is the child list of the permit element handed over by saveOutboundMessage. It
        ' must not be Nothing. If it is empty, no fields are filled, but the message record,
        ' header, audit trail and permit status below are still written.
        For Each node1 As XmlNode In xmlBase2
            ' The children are taken before the name check so that the Declaration and Permit
            ' branches can walk them directly.
            childNodes = node1.ChildNodes

            ' Guards the Select. A node whose name matches no case, such as a comment node, passes
            ' through without any effect.
            If node1.Name.Length > 0 Then
                ' Only two top-level names do any work: the Declaration and the Permit. Because
                ' the shared counters are reset after each of them, the two may appear in either
                ' order.
                Select Case node1.Name
                    ' Whitespace between elements arrives as "#text" nodes. The empty cases at
                    ' each level skip them so they never fall into another branch.
                    Case "#text"

                    ' Header, cargo, transport, parties, licences, supporting documents, items and
                    ' summary are all children of Declaration and are read in document order. The
                    ' shared counters carry from one section to the next only until the reset
                    ' after each section.
                    Case "tnp:Declaration"
                        ' Walks the sections inside the Declaration. A section with a name not
                        ' listed below is skipped, along with everything inside it.
                        For Each node2 As XmlNode In childNodes
                            ' Taken once per section so the nested loops below can read the
                            ' section's own children.
                            childNodes2 = node2.ChildNodes

                            ' Each case fills one part of TranshipmentMovement. That object and
                            ' its lists must already exist on the permit passed in, because this
                            ' method only adds to them and never creates them.
                            Select Case node2.Name
                                Case ("#text")

                                ' Writes into TranshipmentMovement.Header. A header element that
                                ' appears twice is applied twice: single fields take the later
                                ' value and list fields get more entries.
                                Case "tnp:Header"
                                    ' Walks the header's direct children in document order.
                                    ' Several rules below depend on this order, because they test
                                    ' fields set by earlier children.
                                    For Each node3 As XmlNode In childNodes2
                                        ' Kept so that the composite header elements, such as the
                                        ' reference number, remarks and procedure codes, can loop
                                        ' over their own children.
                                        childNodes3 = node3.ChildNodes
                                        ' This runs for every child of the header, whitespace
                                        ' nodes included, so DeclarantID always ends up as
                                        ' strRecipientID and no value in the document can set it.
                                        ' The IssuingAuthorityID rule below depends on this
                                        ' assignment coming first.
                                        objTranshipmentMovementPermit.TranshipmentMovement.Header.DeclarantID = strRecipientID
                                        ' Picks the header field by the element's exact name.
                                        ' Header elements not listed here are dropped without an
                                        ' error.
                                        Select Case node3.Name
                                            Case "#text"

                                            ' Plain text copy; a repeated element overwrites the
                                            ' earlier value.
                                            Case "cbc:MessageReference"
                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.MessageReference = node3.InnerText.Trim
                                            ' This is the element saveOutboundMessage also reads
                                            ' to build the job number. Here its three parts are
                                            ' kept separately on the header and are not joined.
                                            Case "cac:UniqueReferenceNumber"
                                                For Each node4 As XmlNode In childNodes3
                                                    Select Case node4.Name
                                                        Case "#text"

                                                        ' The ID part is copied trimmed; it is the same text
                                                        ' the caller uses as the CR number.
                                                        Case "cbc:ID"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.UCRID = node4.InnerText.Trim
                                                        ' The date part is copied as received, without being
                                                        ' parsed, so an ill-formed value does not stop the
                                                        ' read here.
                                                        Case "cbc:Date"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.UCRDate = node4.InnerText.Trim
                                                        ' The raw trimmed text is assigned. None of the
                                                        ' four-digit padding used when the caller builds the
                                                        ' job number is applied, so "7" is stored here as
                                                        ' sent.
                                                        Case "cbc:SequenceNumeric"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Header.UCRSequence = node4.InnerText.Trim
                                                    End Select
                                                Next
                                            Case "cbc:IssuingAuthorityID"
                                                ' DeclarantID is assigned from strRecipientID on
                                                ' every header child before this check runs. The
                                                ' issuing authority is therefore stored only when
                                                ' strRecipientID is empty, whatever the document
                                                ' order.
                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Header.DeclarantID) <= 0 Then
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Header.IssuingAuthorityID = node3.InnerText.Trim
                                                End If
                                            Case "cbc:CommonAccessReference"
                                                ' The access reference is stored as the message type
                                                ' on both the message embedded in the permit and its
                                                ' header.
                                                objTranshipmentMovementPermit.TranshipmentMovement.TradeNetMessage.MessageType = node3.InnerText.Trim
                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.MessageType = node3.InnerText.Trim
                                            ' The declaration type is set whenever the element
                                            ' appears, and it is also the value the
                                            ' ApplicationType rule tests.
                                            Case "cbc:DeclarationType"
                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.DeclarationType = node3.InnerText.Trim
                                            Case "cbc:ApplicationType"
                                                ' ApplicationType is kept only if no DeclarationType
                                                ' has been read yet, so the result depends on
                                                ' element order. If DeclarationType comes first,
                                                ' ApplicationType is dropped; if it comes after,
                                                ' both are stored.
                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Header.DeclarationType) <= 0 Then
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Header.ApplicationType = node3.InnerText.Trim
                                                End If
                                            Case "cbc:DeclarationIndicator"
                                                ' Convert.ToBoolean accepts only "true" or "false",
                                                ' in any letter case. Anything else, such as "1" or
                                                ' "Y", throws FormatException and ends the whole
                                                ' read.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.DeclarationIndicator = Convert.ToBoolean(node3.InnerText.Trim)
                                            ' Copied as sent; there is no check that the earlier
                                            ' permit exists.
                                            Case "cbc:PreviousPermitNumber"
                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.PreviousPermitNumber = node3.InnerText.Trim
                                            ' Each FreeText child adds one remark. Whitespace and
                                            ' other children match no case and are passed over
                                            ' without adding a record.
                                            Case "cac:Remarks"
                                                ' Loops over the children of this Remarks element
                                                ' only; subElementIndex counts the texts found in
                                                ' it.
                                                For Each node4 As XmlNode In childNodes3
                                                    Select Case node4.Name
                                                        Case "cbc:FreeText"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks.Add(New TradEPermit.UC.HeaderRemarks())
                                                            ' The record just added is always addressed as Count
                                                            ' - 1, so this works whatever the list already held.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks.Count - 1).JobNumber = strJobNumber
                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks.Count - 1).CRNumber = strCRNumber
                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks.Count - 1).UserID = strUserID
                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks.Count - 1).Remarks = node4.InnerText.Trim
                                                            ' Remark sequence numbers restart at 1 for every
                                                            ' Remarks element because subElementIndex is reset
                                                            ' after each one. Two Remarks elements with two
                                                            ' texts each give 1, 2, 1, 2.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks(objTranshipmentMovementPermit.TranshipmentMovement.HeaderRemarks.Count - 1).SequenceNumber = subElementIndex + 1
                                                            subElementIndex = subElementIndex + 1
                                                    End Select
                                                Next
                                                subElementIndex = 0
                                            ' Matched without a namespace prefix, unlike the other
                                            ' header elements. Up to three recipients go into the
                                            ' first empty slot of AdditionalRecipientID1 to 3; a
                                            ' fourth and later occurrences are ignored.
                                            Case "AdditionalRecipientID"
                                                ' Len returns 0 for Nothing as well as for an empty
                                                ' string, so a slot that was never set counts as
                                                ' free.
                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Header.AdditionalRecipientID1) <= 0 Then
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Header.AdditionalRecipientID1 = node3.InnerText.Trim
                                                ElseIf Len(objTranshipmentMovementPermit.TranshipmentMovement.Header.AdditionalRecipientID2) <= 0 Then
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Header.AdditionalRecipientID2 = node3.InnerText.Trim
                                                ElseIf Len(objTranshipmentMovementPermit.TranshipmentMovement.Header.AdditionalRecipientID3) <= 0 Then
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Header.AdditionalRecipientID3 = node3.InnerText.Trim
                                                End If
                                            ' Copied as sent; a repeated element overwrites the
                                            ' earlier value.
                                            Case "cbc:BankerGuaranteeCode"
                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.BankerGuaranteeCode = node3.InnerText.Trim
                                            Case "cac:CustomsProcedureCodeInformation"
                                                ' Adds one procedure-code record per element,
                                                ' addressed by subItemIndex. The index matches the
                                                ' new record only while it equals the list's Count
                                                ' before the Add. That holds because the header
                                                ' starts at 0 and the counter is reset after the
                                                ' header; a list that already held entries would
                                                ' make the index point at an older record.
                                                objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes.Add(New TradEPermit.UC.HeaderCustomsProcedureCode())
                                                ' Walks the children of one procedure-code element.
                                                ' The new record must already be in the list before
                                                ' this loop, because every child writes to it by
                                                ' index.
                                                For Each node4 As XmlNode In childNodes3
                                                    Select Case node4.Name
                                                        ' Whitespace between the children is skipped so that
                                                        ' it does not reach Case Else and stamp the key
                                                        ' fields.
                                                        Case ("#text")

                                                        Case Else
                                                            ' The key fields are written for each non-whitespace
                                                            ' child, so a procedure-code element with no element
                                                            ' children is still added but keeps none of these
                                                            ' values.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).JobNumber = strJobNumber
                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).CRNumber = strCRNumber
                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).UserID = strUserID
                                                            objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).SequenceNumber = (subItemIndex + 1)
                                                            ' A second Select picks the field after the key
                                                            ' fields have been written. An unknown child still
                                                            ' marks the record's keys but sets no code.
                                                            Select Case node4.Name
                                                                ' A repeated CustomsProcedureCode child within one
                                                                ' element overwrites the earlier code on the same
                                                                ' record.
                                                                Case "cbc:CustomsProcedureCode"
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).CustomsProcedureCode = node4.InnerText.Trim
                                                                Case "cac:CPCProcessingCode"
                                                                    ' Processing codes are addressed with
                                                                    ' subElementIndex, which counts within the current
                                                                    ' procedure code. Each one repeats its parent's
                                                                    ' SequenceNumber and numbers itself from 1 in
                                                                    ' AdditionalSequenceNumber. For example, a second
                                                                    ' procedure code with two processing codes gives the
                                                                    ' pairs (2,1) and (2,2).
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes.Add(New TradEPermit.UC.HeaderCustomsProcessingCode())
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).JobNumber = strJobNumber
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).CRNumber = strCRNumber
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).UserID = strUserID
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).SequenceNumber = objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).SequenceNumber
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).AdditionalSequenceNumber = (subElementIndex + 1)
                                                                    ' Reads the up to three processing code parts of
                                                                    ' this CPCProcessingCode element into the record
                                                                    ' just added.
                                                                    For Each node5 As XmlNode In node4.ChildNodes
                                                                        Select Case node5.Name
                                                                            Case "#text"

                                                                            ' Each part is stored trimmed; a part that is
                                                                            ' missing leaves its field as the new record had it.
                                                                            Case "cbc:ProcessingCodeOne"
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).ProcessingCodeOne = node5.InnerText.Trim
                                                                            Case "cbc:ProcessingCodeTwo"
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).ProcessingCodeTwo = node5.InnerText.Trim
                                                                            Case "cbc:ProcessingCodeThree"
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.HeaderCustomsProcedureCodes(subItemIndex).HeaderCustomsProcessingCodes(subElementIndex).ProcessingCodeThree = node5.InnerText.Trim
                                                                        End Select
                                                                    Next
                                                                    ' Advances only after the processing code's own
                                                                    ' children have been read, so all three parts land
                                                                    ' on the same record.
                                                                    subElementIndex = subElementIndex + 1
                                                            End Select
                                                    End Select
                                                Next
                                                ' Moves to the next procedure code and restarts the
                                                ' processing-code count, keeping both indexes equal
                                                ' to the lengths of their lists.
                                                subItemIndex = subItemIndex + 1
                                                ' Without this reset, the next procedure code's
                                                ' first processing code would be addressed past the
                                                ' end of its new, empty list.
                                                subElementIndex = 0
                                            Case "cbc:SubmissionDatetime"
                                                ' Expects a 14-digit local timestamp laid out as
                                                ' yyyyMMddHHmmss: the year in characters 0 to 3,
                                                ' then two characters each for month, day, hour,
                                                ' minute and second. Text shorter than 14 characters
                                                ' throws ArgumentOutOfRangeException from Substring,
                                                ' and non-digits throw FormatException. Impossible
                                                ' values such as month 13 throw from the DateTime
                                                ' constructor. Characters after the fourteenth are
                                                ' ignored.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Header.SubmissionDatetime = New DateTime(Convert.ToInt32(node3.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node3.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node3.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(node3.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(node3.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(node3.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)


                                        End Select
                                    Next
                                    ' subItemIndex and subElementIndex are shared by several
                                    ' sections. They are reset here so the cargo section indexes
                                    ' its own list from 0.
                                    subItemIndex = 0
                                    subElementIndex = 0
                                ' Cargo holds one record of single values plus a list of transport
                                ' equipment. A repeated single-value element overwrites the
                                ' earlier one, so the last in the document wins.
                                Case "tnp:Cargo"
                                    ' Cargo fields are single values on
                                    ' TranshipmentMovement.Cargo, except TransportEquipment, which
                                    ' appends records.
                                    For Each node3 As XmlNode In childNodes2
                                        ' Kept for the location and equipment elements, which read
                                        ' their own children.
                                        childNodes3 = node3.ChildNodes

                                        Select Case node3.Name
                                            Case "#text"

                                            ' Copied as sent; a later occurrence overwrites an
                                            ' earlier one.
                                            Case "cbc:CargoPackingType"
                                                objTranshipmentMovementPermit.TranshipmentMovement.Cargo.CargoPackingType = node3.InnerText.Trim
                                            ' The location code and name go into the release code
                                            ' and name-and-address fields. Other children of the
                                            ' location are ignored.
                                            Case "cac:ReleaseLocation"
                                                For Each node4 As XmlNode In childNodes3
                                                    Select Case node4.Name
                                                        Case "#text"

                                                        Case "cbc:LocationCode"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Cargo.ReleaseLocationCode = node4.InnerText.Trim
                                                        Case "cbc:LocationName"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Cargo.ReleaseLocationNameAddress = node4.InnerText.Trim
                                                    End Select
                                                Next
                                            ' Same layout as the release location, written to the
                                            ' receipt fields.
                                            Case "cac:ReceiptLocation"
                                                For Each node4 As XmlNode In childNodes3
                                                    Select Case node4.Name
                                                        Case "#text"

                                                        Case "cbc:LocationCode"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Cargo.ReceiptLocationCode = node4.InnerText.Trim
                                                        Case "cbc:LocationName"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Cargo.ReceiptLocationNameAddress = node4.InnerText.Trim
                                                    End Select
                                                Next
                                            ' Only the code is read for the storage location; a
                                            ' location name child is ignored.
                                            Case "cac:StorageLocation"
                                                For Each node4 As XmlNode In childNodes3
                                                    Select Case node4.Name
                                                        Case "#text"

                                                        Case "cbc:LocationCode"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Cargo.StorageLocationCode = node4.InnerText.Trim
                                                    End Select
                                                Next
                                            Case "cac:TransportEquipment"
                                                ' At most 99 equipment records are kept. Once
                                                ' subItemIndex reaches 99, further
                                                ' TransportEquipment elements are skipped without
                                                ' being counted or read.
                                                If subItemIndex < 99 Then
                                                    ' subItemIndex addresses the record just added, so
                                                    ' it matches the list position only while
                                                    ' CargoTransportEquipments starts empty.
                                                    objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments.Add(New TradEPermit.UC.CargoTransportEquipment())
                                                    ' Each equipment record carries the job, CR and user
                                                    ' key of the permit so it can be stored beside it.
                                                    objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).JobNumber = strJobNumber
                                                    objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).CRNumber = strCRNumber
                                                    objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).UserID = strUserID

                                                    ' Reads this equipment element's children into the
                                                    ' record just added, in document order.
                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cbc:SequenceNumeric"
                                                                ' The sequence number is taken from the document
                                                                ' rather than the position in the list, so gaps or
                                                                ' repeats in the source are kept. Non-integer text
                                                                ' throws FormatException.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).SequenceNumber = Convert.ToInt32(node4.InnerText.Trim)
                                                            ' A repeated EquipmentID inside one equipment
                                                            ' element overwrites the earlier one.
                                                            Case "cbc:EquipmentID"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).EquipmentID = node4.InnerText.Trim
                                                            Case "cbc:SizeTypeCode"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).SizeTypeCode = String.Empty
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).SizeCode = String.Empty
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).TypeCode = String.Empty

                                                                ' Splits the combined code: characters 1 to 3 become
                                                                ' TypeCode and up to five characters from character
                                                                ' 4 become SizeCode, while SizeTypeCode keeps the
                                                                ' whole text. Mid returns only what is available, so
                                                                ' a 5-character code "AAABB" gives TypeCode "AAA"
                                                                ' and SizeCode "BB". A code of three characters or
                                                                ' fewer leaves SizeCode empty.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).TypeCode = Mid(node4.InnerText.Trim, 1, 3)
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).SizeCode = Mid(node4.InnerText.Trim, 4, 5)
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).SizeTypeCode = node4.InnerText.Trim
                                                            Case "cbc:EquipmentWeightMeasureNumeric"
                                                                ' Weight is parsed as a whole number. Text with a
                                                                ' decimal part, such as "1250.5", throws
                                                                ' FormatException.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).EquipmentWeightMeasureNumeric = Convert.ToInt32(node4.InnerText.Trim)
                                                            ' Only the seal ID is read. With several seals or
                                                            ' SealID children, the last one read is the one kept
                                                            ' on the record.
                                                            Case "cac:TransportEquipmentSeal"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:SealID"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.CargoTransportEquipments(subItemIndex).TransportEquipmentSealID = node5.InnerText.Trim
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next

                                                    ' Advances only for equipment actually added, which
                                                    ' keeps the index equal to the list length.
                                                    subItemIndex = subItemIndex + 1
                                                End If

                                            Case "cbc:RemovalStartDate"
                                                ' Expects an 8-digit yyyyMMdd date, and anything
                                                ' after the eighth character is ignored. Shorter
                                                ' text throws from Substring. The result has an
                                                ' unspecified DateTimeKind, unlike the header
                                                ' timestamps, which are marked local.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Cargo.RemovalStartDate = New Date(Convert.ToInt32(node3.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node3.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node3.InnerText.Trim().Substring(6, 2)))
                                        End Select
                                    Next
                                    ' Reset so the transport section indexes its own list from 0.
                                    subItemIndex = 0
                                ' Inward and outward movements are read into
                                ' TranshipmentMovement.Transports, which starts this section with
                                ' subItemIndex at 0.
                                Case "tnp:Transport"
                                    ' Walks the transport section's children; any name other than
                                    ' the two directions is ignored.
                                    For Each node3 As XmlNode In childNodes2
                                        childNodes3 = node3.ChildNodes

                                        Select Case node3.Name
                                            Case "#text"

                                            Case "cac:InwardTransport"
                                                ' Inward and outward transports share one list and
                                                ' one index in document order, so the list may hold
                                                ' IN and OU records in any mix. Direction is the
                                                ' only field that tells them apart. The index is
                                                ' reset when the transport section ends.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Transports.Add(New TradEPermit.UC.Transport())
                                                ' The key fields are set right after the Add, before
                                                ' any child is read, so the record has them even if
                                                ' the element has no children.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).JobNumber = strJobNumber
                                                objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).CRNumber = strCRNumber
                                                objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).UserID = strUserID
                                                ' The direction code is fixed by which element is
                                                ' being read, not taken from the document.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).Direction = "IN"

                                                For Each node4 As XmlNode In childNodes3
                                                    childNodes4 = node4.ChildNodes

                                                    Select Case node4.Name
                                                        Case "#text"

                                                        ' TransportMeans holds the mode details and the
                                                        ' master bill number for the inward record.
                                                        Case "cac:TransportMeans"
                                                            ' Whitespace at this level matches no case and is
                                                            ' passed over.
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    ' The three mode values sit one level deeper, inside
                                                                    ' TransportMode.
                                                                    Case "cac:TransportMode"
                                                                        For Each node6 As XmlNode In childNodes5
                                                                            childNodes6 = node6.ChildNodes

                                                                            Select Case node6.Name
                                                                                Case "#text"

                                                                                ' Copied trimmed into TransportModeCode; for inward
                                                                                ' transports nothing else writes this field.
                                                                                Case "cbc:ModeCode"
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).TransportModeCode = node6.InnerText.Trim
                                                                                ' The conveyance reference is stored as the
                                                                                ' transport ID.
                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).TransportID = node6.InnerText.Trim
                                                                                ' The transport identifier is stored as the vessel
                                                                                ' name.
                                                                                Case "cbc:TransportIdentifier"
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).VesselName = node6.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    ' The master bill number sits beside TransportMode
                                                                    ' inside TransportMeans; a later occurrence
                                                                    ' overwrites an earlier one.
                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).MAWBOUCROBLNumber = node5.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cbc:ArrivalDate"
                                                            ' Same 8-character yyyyMMdd layout as the removal
                                                            ' start date; shorter text throws before the
                                                            ' transport record is complete.
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).ArrivalDate = New Date(Convert.ToInt32(node4.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node4.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node4.InnerText.Trim().Substring(6, 2)))

                                                        ' The loading port is read only for inward
                                                        ' transports; the outward branch reads a discharge
                                                        ' port instead.
                                                        Case "cbc:LoadingPort"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).LoadingPort = node4.InnerText.Trim
                                                    End Select
                                                Next
                                                ' Advances past the inward record just filled so the
                                                ' next inward or outward element gets its own entry.
                                                subItemIndex = subItemIndex + 1

                                            ' Same record shape as the inward case, marked "OU".
                                            ' It also reads vessel details, departure date,
                                            ' discharge port and final destination, and it reads
                                            ' no arrival date or loading port.
                                            Case "cac:OutwardTransport"
                                                objTranshipmentMovementPermit.TranshipmentMovement.Transports.Add(New TradEPermit.UC.Transport())
                                                objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).JobNumber = strJobNumber
                                                objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).CRNumber = strCRNumber
                                                objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).UserID = strUserID
                                                objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).Direction = "OU"

                                                ' Reads this outward element's children into the
                                                ' record addressed by subItemIndex.
                                                For Each node4 As XmlNode In childNodes3
                                                    childNodes4 = node4.ChildNodes

                                                    Select Case node4.Name
                                                        Case "#text"

                                                        ' Same TransportMeans layout as in the inward
                                                        ' branch, written to this record's mode, ID, vessel
                                                        ' name and bill number fields.
                                                        Case "cac:TransportMeans"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes
                                                                Select Case node5.Name
                                                                    Case "cac:TransportMode"
                                                                        For Each node6 As XmlNode In childNodes5
                                                                            childNodes6 = node6.ChildNodes

                                                                            Select Case node6.Name
                                                                                Case "#text"

                                                                                Case "cbc:ModeCode"
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).TransportModeCode = node6.InnerText.Trim
                                                                                Case "cbc:ConveyanceReferenceNumber"
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).TransportID = node6.InnerText.Trim
                                                                                Case "cbc:TransportIdentifier"
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).VesselName = node6.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    Case "cbc:MAWBOUCROBLNumber"
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).MAWBOUCROBLNumber = node5.InnerText.Trim
                                                                End Select
                                                            Next
                                                        ' Extra vessel details that appear only under
                                                        ' outward transport.
                                                        Case "cac:AdditionalVesselInformation"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes
                                                                Select Case node5.Name
                                                                    Case "cbc:VesselType"
                                                                        ' Copied as sent; a later VesselType overwrites an
                                                                        ' earlier one.
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).VesselType = node5.InnerText.Trim
                                                                    Case "cbc:NetRegisterTonnage"
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).NetRegisterTonnage = Convert.ToDouble(node5.InnerText.Trim)
                                                                    Case "cbc:VesselNationality"
                                                                        ' Copied trimmed; single value per transport.
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).VesselNationality = node5.InnerText.Trim
                                                                    ' Reads the towing vessel's mode code, ID and name.
                                                                    ' Whitespace children match no case.
                                                                    Case "cac:TowingVessel"
                                                                        For Each node6 As XmlNode In childNodes5
                                                                            Select Case node6.Name
                                                                                Case "cbc:ModeCode"
                                                                                    ' The towing vessel's mode code goes into the same
                                                                                    ' TransportModeCode as the one under TransportMeans,
                                                                                    ' so whichever of the two comes later in the
                                                                                    ' document is kept.
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).TransportModeCode = node6.InnerText.Trim
                                                                                Case "cbc:VesselID"
                                                                                    ' The towing vessel ID and name have fields of their
                                                                                    ' own, unlike its mode code.
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).TowingVesselID = node6.InnerText.Trim
                                                                                Case "cbc:VesselName"
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).TowingVesselName = node6.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    ' Next and final loading ports are plain text and a
                                                                    ' repeat overwrites.
                                                                    Case "cbc:LoadingNextPort"
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).LoadingNextPort = node5.InnerText.Trim
                                                                    Case "cbc:LoadingFinalPort"
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).LoadingFinalPort = node5.InnerText.Trim
                                                                End Select
                                                            Next
                                                        ' Same yyyyMMdd layout as the arrival date. Text
                                                        ' shorter than eight characters throws
                                                        ' ArgumentOutOfRangeException and ends the whole
                                                        ' read.
                                                        Case "cbc:DepartureDate"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).DepartureDate = New Date(Convert.ToInt32(node4.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node4.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node4.InnerText.Trim().Substring(6, 2)))
                                                        ' Stored as sent; it is read only for outward
                                                        ' transports.
                                                        Case "cbc:DischargePort"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).DischargePort = node4.InnerText.Trim
                                                        ' The final destination country is copied trimmed.
                                                        Case "cbc:FinalDestinationCountry"
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Transports(subItemIndex).FinalDestinationCountry = node4.InnerText.Trim
                                                    End Select
                                                Next
                                        End Select
                                    Next
                                    ' Reset so later sections that reuse subItemIndex start from
                                    ' 0.
                                    subItemIndex = 0
                                ' Each party element builds a fresh Party and appends it once its
                                ' children are read. The two-letter Type both labels the record
                                ' and ends its key.
                                Case "tnp:Party"
                                    ' Every recognised party element appends exactly one Party.
                                    ' Names not listed below are ignored.
                                    For Each node3 As XmlNode In childNodes2
                                        ' Kept so each party branch can walk its own children.
                                        childNodes3 = node3.ChildNodes

                                        Select Case node3.Name
                                            Case "#text"

                                            Case "cac:DeclarantParty"
                                                ' The party key is the plain concatenation of job
                                                ' number, CR number, user ID and the two-letter
                                                ' party type. For example, job "J1", CR "C2" and
                                                ' user "U3" give "J1C2U3DT". Each party element
                                                ' builds its own object, so a type that appears
                                                ' twice is added twice with the same key.
                                                objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "DT")
                                                ' The key fields are repeated on the object so that
                                                ' each stored party row carries the permit's job, CR
                                                ' and user.
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                ' Type repeats the suffix used in the key; the two
                                                ' have to stay equal if either is changed.
                                                objParty.Type = "DT"

                                                For Each node4 As XmlNode In childNodes3
                                                    childNodes4 = node4.ChildNodes

                                                    Select Case node4.Name
                                                        Case "#text"

                                                        ' For the declarant, the person's code value and
                                                        ' name are read here rather than the party
                                                        ' identification used by the other party types.
                                                        Case "cac:PersonInformation"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    ' The code value is stored as the IC number; a
                                                                    ' repeat overwrites.
                                                                    Case "cbc:CodeValue"
                                                                        objParty.ICNumber = node5.InnerText.Trim
                                                                    Case "cbc:Name"
                                                                        ' Only the first non-empty name is kept. An empty
                                                                        ' name does not take the slot, and later names are
                                                                        ' ignored.
                                                                        If Len(objParty.Name1) <= 0 Then
                                                                            If Len(node5.InnerText.Trim()) > 0 Then
                                                                                objParty.Name1 = node5.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        ' The telephone number sits directly under the
                                                        ' party, not under PersonInformation.
                                                        Case "cbc:Telephone"
                                                            objParty.TelephoneNumber = node4.InnerText.Trim
                                                    End Select
                                                Next
                                                ' The party is appended even when none of its
                                                ' children matched, so an empty element still
                                                ' produces a record with only its key fields and
                                                ' type.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)

                                            ' Declaring agent, keyed and typed "AE". Its
                                            ' registration number comes from
                                            ' PartyIdentification/ID and its names from PartyName.
                                            Case "cac:DeclaringAgentParty"
                                                objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "AE")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "AE"

                                                For Each node4 As XmlNode In childNodes3
                                                    childNodes4 = node4.ChildNodes

                                                    Select Case node4.Name
                                                        Case "#text"

                                                        ' Only the ID child is read, and it is stored as the
                                                        ' party's CR number.
                                                        Case "cac:PartyIdentification"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = node5.InnerText.Trim
                                                                End Select
                                                            Next
                                                        ' Names are spread over the two name slots by the
                                                        ' rule that follows.
                                                        Case "cac:PartyName"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    Case "cbc:Name"
                                                                        ' Party names fill two slots in turn. The first Name
                                                                        ' element goes to PartyName1, cut to its first 50
                                                                        ' characters, the second goes to PartyName2, and any
                                                                        ' further Name elements are ignored.
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            ' A 60-character first name keeps characters 1 to 50
                                                                            ' in PartyName1. A name of 50 characters or fewer is
                                                                            ' stored whole.
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = node5.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = node5.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)

                                            ' Freight forwarder, keyed and typed "FW"; it is read
                                            ' the same way as the declaring agent.
                                            Case "cac:FreightForwarderParty"
                                                objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "FW")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "FW"

                                                For Each node4 As XmlNode In childNodes3
                                                    childNodes4 = node4.ChildNodes

                                                    Select Case node4.Name
                                                        Case "#text"

                                                        ' The ID child is stored as PartyCRNumber; a repeat
                                                        ' overwrites.
                                                        Case "cac:PartyIdentification"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = node5.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes
                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    Case "cbc:Name"
                                                                        ' The same two-slot name rule and 50-character limit
                                                                        ' as the declaring agent.
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = node5.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = node5.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)

                                            ' Inward carrier agent, keyed and typed "CG", read
                                            ' with the same identification and name layout.
                                            Case "cac:InwardCarrierAgentParty"
                                                objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "CG")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "CG"

                                                For Each node4 As XmlNode In childNodes3
                                                    childNodes4 = node4.ChildNodes
                                                    Select Case node4.Name
                                                        Case "#text"

                                                        Case "cac:PartyIdentification"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    ' Stored trimmed as the agent's CR number.
                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = node5.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    Case "cbc:Name"
                                                                        ' Same slot rule and 50-character limit as the other
                                                                        ' agents.
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = node5.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = node5.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)

                                            ' Importer, keyed and typed "IM". It has the same
                                            ' identification and name layout, but a shorter name
                                            ' limit.
                                            Case "cac:ImporterParty"
                                                objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "IM")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "IM"

                                                For Each node4 As XmlNode In childNodes3
                                                    childNodes4 = node4.ChildNodes

                                                    Select Case node4.Name
                                                        Case "#text"

                                                        Case "cac:PartyIdentification"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                ' There is no "#text" case at this level, but
                                                                ' whitespace matches no case and has no effect.
                                                                Select Case node5.Name
                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = node5.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            ' Importer names use a limit of 35 characters per
                                                                            ' slot instead of the 50 used for other parties. A
                                                                            ' 40-character importer name keeps only its first 35
                                                                            ' characters in PartyName1.
                                                                            If Len(node5.InnerText.Trim) > 35 Then
                                                                                objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 35)
                                                                            Else
                                                                                objParty.PartyName1 = node5.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 35 Then
                                                                                objParty.PartyName2 = Mid(node5.InnerText.Trim, 36, 35)
                                                                            Else
                                                                                objParty.PartyName2 = node5.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)

                                            ' Outward carrier agent, keyed and typed "CA", with
                                            ' the 50-character name limit.
                                            Case "cac:OutwardCarrierAgentParty"
                                                objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "CA")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "CA"

                                                For Each node4 As XmlNode In childNodes3
                                                    childNodes4 = node4.ChildNodes

                                                    Select Case node4.Name
                                                        Case "#text"

                                                        Case "cac:PartyIdentification"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = node5.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes
                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    Case "cbc:Name"
                                                                        ' A 70-character first name keeps characters 1 to 50
                                                                        ' in PartyName1.
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = node5.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = node5.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)

                                            ' Exporter, keyed and typed "EX". It is the only party
                                            ' here whose identification and name are nested in
                                            ' PartyDetail, and it also reads an address.
                                            Case "cac:ExporterParty"
                                                objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "EX")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "EX"

                                                For Each node4 As XmlNode In childNodes3
                                                    childNodes4 = node4.ChildNodes
                                                    Select Case node4.Name
                                                        Case "#text"

                                                        ' For exporters, identification and name sit one
                                                        ' level deeper, inside PartyDetail, while the
                                                        ' address lines sit directly under the party.
                                                        Case "cac:PartyDetail"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    Case "cac:PartyIdentification"
                                                                        For Each node6 As XmlNode In childNodes5
                                                                            Select Case node6.Name
                                                                                Case "#text"

                                                                                Case "cbc:ID"
                                                                                    objParty.PartyCRNumber = node5.InnerText.Trim
                                                                            End Select
                                                                        Next
                                                                    ' Names inside PartyDetail follow the same two-slot
                                                                    ' rule and 50-character limit as the agents.
                                                                    Case "cac:PartyName"
                                                                        For Each node6 As XmlNode In childNodes5
                                                                            Select Case node6.Name
                                                                                Case "#text"

                                                                                Case "cbc:Name"
                                                                                    If Len(objParty.PartyName1) <= 0 Then
                                                                                        If Len(node6.InnerText.Trim) > 50 Then
                                                                                            objParty.PartyName1 = Mid(node6.InnerText.Trim, 1, 50)
                                                                                        Else
                                                                                            objParty.PartyName1 = node6.InnerText.Trim
                                                                                        End If
                                                                                    ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                                        If Len(node6.InnerText.Trim) > 50 Then
                                                                                            objParty.PartyName2 = Mid(node6.InnerText.Trim, 51, 50)
                                                                                        Else
                                                                                            objParty.PartyName2 = node6.InnerText.Trim
                                                                                        End If
                                                                                    End If
                                                                            End Select
                                                                        Next
                                                                End Select
                                                            Next
                                                        ' The address lines and the city, region, postal and
                                                        ' country values are all read from AddressLine's
                                                        ' children.
                                                        Case "cac:AddressLine"
                                                            For Each node5 As XmlNode In childNodes4
                                                                Select Case node5.Name
                                                                    Case "cbc:Line"
                                                                        ' Only the first two address lines are stored; a
                                                                        ' third and later lines are ignored. City, region,
                                                                        ' postal zone and country take the last value seen.
                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                            objParty.PartyAddress1 = node5.InnerText.Trim
                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                            objParty.PartyAddress2 = node5.InnerText.Trim
                                                                        End If
                                                                    ' City and the other single address values take the
                                                                    ' last one read.
                                                                    Case "cbc:CityName"
                                                                        objParty.CityName = node5.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objParty.CountrySubentityCode = node5.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objParty.CountrySubentity = node5.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objParty.PostalZone = node5.InnerText.Trim
                                                                    ' The country code is stored as sent, with no check
                                                                    ' against a code list.
                                                                    Case "cbc:CountryCode"
                                                                        objParty.CountryCode = node5.InnerText.Trim
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                ' The exporter is appended after both PartyDetail
                                                ' and AddressLine have been read, whichever order
                                                ' they come in.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                            ' Consignee and end-user parties carry no
                                            ' identification element; only names and address are
                                            ' read.
                                            Case "cac:ConsigneeParty"
                                                ' Consignee, keyed and typed "CN".
                                                objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "CN")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "CN"

                                                For Each node4 As XmlNode In childNodes3
                                                    childNodes4 = node4.ChildNodes

                                                    Select Case node4.Name
                                                        Case "#text"

                                                        Case "cac:PartyName"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    Case "cbc:Name"
                                                                        ' A 55-character consignee name keeps characters 1
                                                                        ' to 50 in PartyName1.
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = node5.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = node5.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        ' The same address rules as the exporter: two lines
                                                        ' at most, and the last value for city, region,
                                                        ' postal zone and country.
                                                        Case "cac:AddressLine"
                                                            For Each node5 As XmlNode In childNodes4
                                                                Select Case node5.Name
                                                                    Case "cbc:Line"
                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                            objParty.PartyAddress1 = node5.InnerText.Trim
                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                            objParty.PartyAddress2 = node5.InnerText.Trim
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        objParty.CityName = node5.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objParty.CountrySubentityCode = node5.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objParty.CountrySubentity = node5.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objParty.PostalZone = node5.InnerText.Trim
                                                                    Case "cbc:CountryCode"
                                                                        objParty.CountryCode = node5.InnerText.Trim
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                            ' End user, keyed and typed "UC". It has the same name
                                            ' and address layout as the consignee.
                                            Case "cac:EndUserParty"
                                                objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "UC")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "UC"
                                                For Each node4 As XmlNode In childNodes3
                                                    childNodes4 = node4.ChildNodes
                                                    Select Case node4.Name
                                                        Case "#text"

                                                        Case "cac:PartyName"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = node5.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = node5.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                        ' The address is read as for the consignee.
                                                        Case "cac:AddressLine"
                                                            For Each node5 As XmlNode In childNodes4
                                                                Select Case node5.Name
                                                                    Case "cbc:Line"
                                                                        If Len(objParty.PartyAddress1) <= 0 Then
                                                                            objParty.PartyAddress1 = node5.InnerText.Trim
                                                                        ElseIf Len(objParty.PartyAddress2) <= 0 Then
                                                                            objParty.PartyAddress2 = node5.InnerText.Trim
                                                                        End If
                                                                    Case "cbc:CityName"
                                                                        objParty.CityName = node5.InnerText.Trim
                                                                    Case "cbc:CountrySubentityCode"
                                                                        objParty.CountrySubentityCode = node5.InnerText.Trim
                                                                    Case "cbc:CountrySubentity"
                                                                        objParty.CountrySubentity = node5.InnerText.Trim
                                                                    Case "cbc:PostalZone"
                                                                        objParty.PostalZone = node5.InnerText.Trim
                                                                    Case "cbc:CountryCode"
                                                                        objParty.CountryCode = node5.InnerText.Trim
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                            ' Handling agent, keyed and typed "AH". It reads
                                            ' identification and names like the other agents and
                                            ' has no address.
                                            Case "cac:HandlingAgentParty"
                                                objParty = New TradEPermit.UC.Party(strJobNumber + strCRNumber + strUserID + "AH")
                                                objParty.JobNumber = strJobNumber
                                                objParty.CRNumber = strCRNumber
                                                objParty.UserID = strUserID
                                                objParty.Type = "AH"

                                                For Each node4 As XmlNode In childNodes3
                                                    childNodes4 = node4.ChildNodes

                                                    Select Case node4.Name
                                                        Case "#text"

                                                        Case "cac:PartyIdentification"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes

                                                                Select Case node5.Name
                                                                    ' Stored trimmed as the handling agent's CR number.
                                                                    Case "cbc:ID"
                                                                        objParty.PartyCRNumber = node5.InnerText.Trim
                                                                End Select
                                                            Next
                                                        Case "cac:PartyName"
                                                            For Each node5 As XmlNode In childNodes4
                                                                childNodes5 = node5.ChildNodes
                                                                Select Case node5.Name
                                                                    Case "#text"

                                                                    Case "cbc:Name"
                                                                        If Len(objParty.PartyName1) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName1 = Mid(node5.InnerText.Trim, 1, 50)
                                                                            Else
                                                                                objParty.PartyName1 = node5.InnerText.Trim
                                                                            End If
                                                                        ElseIf Len(objParty.PartyName2) <= 0 Then
                                                                            If Len(node5.InnerText.Trim) > 50 Then
                                                                                objParty.PartyName2 = Mid(node5.InnerText.Trim, 51, 50)
                                                                            Else
                                                                                objParty.PartyName2 = node5.InnerText.Trim
                                                                            End If
                                                                        End If
                                                                End Select
                                                            Next
                                                    End Select
                                                Next
                                                objTranshipmentMovementPermit.TranshipmentMovement.Parties.Add(objParty)
                                        End Select
                                    Next
                                ' Licences are direct children of the declaration. indexLicence
                                ' starts at 1, so the check lets through at most four licences,
                                ' and the counter still advances for skipped ones. IDNumber takes
                                ' the element's InnerText, which joins the text of all its
                                ' descendants.
                                Case "cac:Licence"
                                    ' The test uses the count of Licence elements seen so far, so
                                    ' the fifth and later licences are dropped no matter what they
                                    ' contain.
                                    If indexLicence < 5 Then
                                        ' The new licence is addressed as Count - 1, so its
                                        ' position does not depend on indexLicence.
                                        objTranshipmentMovementPermit.TranshipmentMovement.Licences.Add(New TradEPermit.UC.Licence())
                                        objTranshipmentMovementPermit.TranshipmentMovement.Licences(objTranshipmentMovementPermit.TranshipmentMovement.Licences.Count - 1).JobNumber = strJobNumber
                                        objTranshipmentMovementPermit.TranshipmentMovement.Licences(objTranshipmentMovementPermit.TranshipmentMovement.Licences.Count - 1).CRNumber = strCRNumber
                                        objTranshipmentMovementPermit.TranshipmentMovement.Licences(objTranshipmentMovementPermit.TranshipmentMovement.Licences.Count - 1).UserID = strUserID
                                        objTranshipmentMovementPermit.TranshipmentMovement.Licences(objTranshipmentMovementPermit.TranshipmentMovement.Licences.Count - 1).IDNumber = node2.InnerText.Trim
                                        objTranshipmentMovementPermit.TranshipmentMovement.Licences(objTranshipmentMovementPermit.TranshipmentMovement.Licences.Count - 1).SequenceNumber = indexLicence + 1
                                    End If
                                    indexLicence = indexLicence + 1
                                Case "cac:SupportingDocumentReference"
                                    ' At most ten supporting documents are kept, numbered 1 to 10
                                    ' in document order. Later ones are skipped without advancing
                                    ' the counter.
                                    If indexSupportingDocRef < 10 Then
                                        ' A new document object for each kept reference; its
                                        ' number comes from the count of documents already kept.
                                        objSupportingDocRef = New TradEPermit.UC.SupportingDocRef()
                                        objSupportingDocRef.JobNumber = strJobNumber
                                        objSupportingDocRef.CRNumber = strCRNumber
                                        objSupportingDocRef.UserID = strUserID
                                        objSupportingDocRef.SequenceNumber = indexSupportingDocRef + 1

                                        ' Reads the reference's document ID and file name. Other
                                        ' children are ignored, and a repeat overwrites.
                                        For Each node3 As XmlNode In childNodes2
                                            Select Case node3.Name
                                                Case "#text"

                                                Case "cbc:DocumentID"
                                                    objSupportingDocRef.DocumentID = node3.InnerText.Trim
                                                Case "cbc:Filename"
                                                    objSupportingDocRef.FileName = node3.InnerText.Trim
                                            End Select
                                        Next

                                        ' Appended even when neither child was found, so an empty
                                        ' reference still takes one of the ten places.
                                        objTranshipmentMovementPermit.TranshipmentMovement.SupportingDocRefs.Add(objSupportingDocRef)
                                        indexSupportingDocRef += 1
                                    End If
                                Case "tnp:Item"
                                    ' At most 50 goods items are read. Further Item elements are
                                    ' skipped entirely, including their descriptions, quantities
                                    ' and products. indexItem addresses the item just added, so it
                                    ' assumes Items starts empty.
                                    If indexItem < 50 Then
                                        ' The new item gets the permit's key fields before any of
                                        ' its children are read.
                                        objTranshipmentMovementPermit.TranshipmentMovement.Items.Add(New TradEPermit.UC.Item())
                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).JobNumber = strJobNumber
                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).CRNumber = strCRNumber
                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).UserID = strUserID

                                        ' Walks the item's children in document order; the
                                        ' per-item counters used below were set back to 0 at the
                                        ' end of the previous item.
                                        For Each node3 As XmlNode In childNodes2
                                            childNodes3 = node3.ChildNodes
                                            Select Case node3.Name
                                                Case "#text"

                                                Case "cbc:ItemSequenceNumeric"
                                                    ' The item's SequenceNumber comes from the document,
                                                    ' while the child records below use indexItem + 1 as
                                                    ' ItemNumber. The two agree only when the document
                                                    ' numbers its items 1, 2, 3 and so on, in order.
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).SequenceNumber = Convert.ToInt32(node3.InnerText.Trim)
                                                ' The HS code is stored as text; a repeat
                                                ' overwrites.
                                                Case "cbc:ItemHarmonizedSystemCode"
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).HSCode = node3.InnerText.Trim
                                                Case "cbc:GoodsDescription"
                                                    ' Each GoodsDescription element adds one description
                                                    ' record, numbered from 1 within the item by
                                                    ' descCount, and spreads its trimmed text over
                                                    ' Description1 to Description11 in 50-character
                                                    ' slices. A 120-character text puts characters 1 to
                                                    ' 50, 51 to 100 and 101 to 120 into the first three
                                                    ' slots. Text beyond character 550 is not stored.
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions.Add(New TradEPermit.UC.ItemDescription())
                                                    ' Every description read here is typed "GDS"; no
                                                    ' other description type is produced by this method.
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).DescriptionType = "GDS"
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).JobNumber = strJobNumber
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).CRNumber = strCRNumber
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).UserID = strUserID
                                                    ' ItemNumber is the item's position plus one, not
                                                    ' the SequenceNumber read from the document.
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).ItemNumber = indexItem + 1
                                                    ' Len returns 0 for Nothing as well as for an empty
                                                    ' string, so each slot of the newly added
                                                    ' description passes its test.
                                                    If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description1) <= 0 Then
                                                        ' SequenceNumber is written inside each slot test
                                                        ' with the same descCount + 1, so its final value
                                                        ' does not depend on how many slots get filled.
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                        ' Description1 holds at most the first 50
                                                        ' characters; shorter text is stored whole.
                                                        If Len(node3.InnerText.Trim) > 50 Then
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description1 = Mid(node3.InnerText.Trim, 1, 50)
                                                        Else
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description1 = node3.InnerText.Trim
                                                        End If
                                                    End If
                                                    If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description2) <= 0 Then
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                        ' Each later slot is filled only when the trimmed
                                                        ' text is longer than the number in this test. Mid
                                                        ' then takes up to 50 characters from that slot's
                                                        ' starting position.
                                                        If Len(node3.InnerText.Trim) > 51 Then
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description2 = Mid(node3.InnerText.Trim, 51, 50)
                                                        End If
                                                    End If
                                                    ' For a 160-character text, the third slot takes
                                                    ' characters 101 to 150 and the fourth takes 151 to
                                                    ' 160.
                                                    If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description3) <= 0 Then
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                        If Len(node3.InnerText.Trim) > 101 Then
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description3 = Mid(node3.InnerText.Trim, 101, 50)
                                                        End If
                                                    End If
                                                    ' Reached by texts longer than 151 characters; a
                                                    ' 180-character text puts characters 151 to 180
                                                    ' here.
                                                    If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description4) <= 0 Then
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                        If Len(node3.InnerText.Trim) > 151 Then
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description4 = Mid(node3.InnerText.Trim, 151, 50)
                                                        End If
                                                    End If
                                                    ' A 230-character text puts characters 201 to 230
                                                    ' into the fifth slot and leaves the sixth to
                                                    ' eleventh empty.
                                                    If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description5) <= 0 Then
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                        If Len(node3.InnerText.Trim) > 201 Then
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description5 = Mid(node3.InnerText.Trim, 201, 50)
                                                        End If
                                                    End If
                                                    ' A 280-character text puts characters 251 to 280
                                                    ' into the sixth slot.
                                                    If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description6) <= 0 Then
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                        If Len(node3.InnerText.Trim) > 251 Then
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description6 = Mid(node3.InnerText.Trim, 251, 50)
                                                        End If
                                                    End If
                                                    ' A 320-character text puts characters 301 to 320
                                                    ' into the seventh slot.
                                                    If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description7) <= 0 Then
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                        If Len(node3.InnerText.Trim) > 301 Then
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description7 = Mid(node3.InnerText.Trim, 301, 50)
                                                        End If
                                                    End If
                                                    ' A 380-character text puts characters 351 to 380
                                                    ' into the eighth slot.
                                                    If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description8) <= 0 Then
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                        If Len(node3.InnerText.Trim) > 351 Then
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description8 = Mid(node3.InnerText.Trim, 351, 50)
                                                        End If
                                                    End If
                                                    ' A 430-character text puts characters 401 to 430
                                                    ' into the ninth slot.
                                                    If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description9) <= 0 Then
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                        If Len(node3.InnerText.Trim) > 401 Then
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description9 = Mid(node3.InnerText.Trim, 401, 50)
                                                        End If
                                                    End If
                                                    ' A 470-character text puts characters 451 to 470
                                                    ' into the tenth slot.
                                                    If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description10) <= 0 Then
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                        If Len(node3.InnerText.Trim) > 451 Then
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description10 = Mid(node3.InnerText.Trim, 451, 50)
                                                        End If
                                                    End If
                                                    ' The last slot; a 600-character text puts
                                                    ' characters 501 to 550 here and drops the rest.
                                                    If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description11) <= 0 Then
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).SequenceNumber = descCount + 1
                                                        If Len(node3.InnerText.Trim) > 501 Then
                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemDescriptions(descCount).Description11 = Mid(node3.InnerText.Trim, 501, 50)
                                                        End If
                                                    End If
                                                    ' Moves to the next description position within this
                                                    ' item, so a second GoodsDescription gets
                                                    ' SequenceNumber 2.
                                                    descCount = descCount + 1
                                                ' Quantities sit one level down inside ItemQuantity;
                                                ' each known child sets one value on the item.
                                                Case "cac:ItemQuantity"
                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cbc:HarmonizedSystemQuantity"
                                                                ' The quantity is read as a double. The unit comes
                                                                ' from the first attribute, and only when that
                                                                ' attribute is named unitCode.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemQuantity = Convert.ToDouble(node4.InnerText.Trim)
                                                                ' Only the first attribute is examined, so a unitCode
                                                                ' listed after another attribute is not picked up,
                                                                ' and an element without attributes keeps no unit.
                                                                If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemUOM = node4.Attributes.Item(0).Value
                                                                End If
                                                            ' Parsed and given a unit the same way as the HS
                                                            ' quantity, written to the total dutiable fields.
                                                            Case "cbc:TotalDutiableQuantity"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).TotalDutiableQuantity = Convert.ToDouble(node4.InnerText.Trim)
                                                                If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).TotalDutiableUOM = node4.Attributes.Item(0).Value
                                                                End If
                                                            ' Same parse and unit rule, written to the dutiable
                                                            ' quantity fields.
                                                            Case "cbc:DutiableQuantity"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).DutiableQuantity = Convert.ToDouble(node4.InnerText.Trim)
                                                                If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).DutiableUOM = node4.Attributes.Item(0).Value
                                                                End If
                                                            ' The alcohol percentage is parsed as a double and
                                                            ' no unit is read for it.
                                                            Case "cbc:AlcoholPercent"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).AlcoholPercentQuantity = Convert.ToDouble(node4.InnerText.Trim)
                                                        End Select
                                                    Next
                                                ' The origin country is copied as text; a repeat
                                                ' overwrites.
                                                Case "cbc:OriginCountry"
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).CountryOrigin = node3.InnerText.Trim

                                                ' Monetary values are read as plain doubles; only
                                                ' the unit price and optional charge carry a
                                                ' currency, read from their Amount element.
                                                Case "cac:TransactionValue"
                                                    For Each node4 As XmlNode In childNodes3
                                                        childNodes4 = node4.ChildNodes

                                                        Select Case node4.Name
                                                            ' Parsed as a double with the current culture; a
                                                            ' value with a thousands separator or other
                                                            ' non-numeric text throws FormatException.
                                                            Case "cbc:ItemCIFFOBValue"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).CIFFOBAmount = Convert.ToDouble(node4.InnerText.Trim)
                                                            ' Same parse rule, written to the last selling
                                                            ' price.
                                                            Case "cbc:LastSellingPriceValue"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).LastSellingPriceAmount = Convert.ToDouble(node4.InnerText.Trim)
                                                            Case "cac:UnitPriceValue"
                                                                ' Enumerating an XmlNode directly yields its child
                                                                ' nodes, the same set as node4.ChildNodes.
                                                                For Each node5 As XmlNode In node4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:Amount"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).UnitPriceAmount = Convert.ToDouble(node5.InnerText.Trim)
                                                                            ' Unlike a unit, the currency needs an attribute on
                                                                            ' the element, and only the first one is examined,
                                                                            ' by the name currencyID.
                                                                            If node5.Attributes.Item(0).Name = "currencyID" Then
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).UnitPriceCurrencyCode = node5.Attributes.Item(0).Value
                                                                            End If
                                                                        ' The exchange rate is parsed as a double and has no
                                                                        ' currency attribute to read.
                                                                        Case "cbc:ExchangeRate"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).UnitPriceExchangeRate = Convert.ToDouble(node5.InnerText.Trim)
                                                                    End Select
                                                                Next
                                                            ' Same layout as the unit price, written to the
                                                            ' optional charge's amount, currency and rate.
                                                            Case "cac:OptionalItemCharge"
                                                                For Each node5 As XmlNode In childNodes4
                                                                    childNodes5 = node5.ChildNodes

                                                                    Select Case node5.Name
                                                                        Case "#text"

                                                                        Case "cbc:Amount"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).OptionalItemChargeAmount = Convert.ToDouble(node5.InnerText.Trim)
                                                                            If node5.Attributes.Item(0).Name = "currencyID" Then
                                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).OptionalItemChargeCurrencyCode = node5.Attributes.Item(0).Value
                                                                            End If
                                                                        ' Parsed with the current culture like the other
                                                                        ' amounts.
                                                                        Case "cbc:ExchangeRate"
                                                                            objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).OptionalItemChargeExchangeRate = Convert.ToDouble(node5.InnerText.Trim)
                                                                    End Select
                                                                Next
                                                        End Select
                                                    Next
                                                Case "cac:CASCProduct"
                                                    ' At most five CASC products per item. subItemIndex
                                                    ' is reused here as the product index and is reset
                                                    ' to 0 when the item ends, so products are numbered
                                                    ' from 1 within each item.
                                                    If subItemIndex < 5 Then
                                                        ' The new product is addressed by subItemIndex,
                                                        ' which equals the product list's length while the
                                                        ' list starts empty for the item.
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts.Add(New TradEPermit.UC.ItemCASCProduct())
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).JobNumber = strJobNumber
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).CRNumber = strCRNumber
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).UserID = strUserID
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).SequenceNumber = subItemIndex + 1
                                                        ' Ties the product to the item's position, not to
                                                        ' the document's ItemSequenceNumeric.
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemNumber = indexItem + 1

                                                        ' Reads the product's children in document order
                                                        ' into the record just added.
                                                        For Each node4 As XmlNode In childNodes3
                                                            childNodes4 = node4.ChildNodes

                                                            Select Case node4.Name
                                                                Case "#text"

                                                                ' A repeated code overwrites, and only the code
                                                                ' present when an identification is read is copied
                                                                ' into it.
                                                                Case "cbc:CASCProductCode"
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).CASCProductCode = node4.InnerText.Trim
                                                                ' Parsed as a double; the unit is read only from a
                                                                ' first attribute named unitCode.
                                                                Case "cbc:CASCProductQuantity"
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).CASCProductQuantity = Convert.ToDouble(node4.InnerText.Trim)
                                                                    If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).CASCProductUOM = node4.Attributes.Item(0).Value
                                                                    End If
                                                                Case "cac:AdditionalCASCIdentification"
                                                                    ' At most 50 additional identifications are read for
                                                                    ' a product, counted by addCISCount.
                                                                    If addCISCount < 50 Then
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals.Add(New TradEPermit.UC.ItemCASCProductAdditional())
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).JobNumber = strJobNumber
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).CRNumber = strCRNumber
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).UserID = strUserID
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).ItemNumber = indexItem + 1
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).SequenceNumber = subItemIndex + 1
                                                                        ' The identification repeats its product's number
                                                                        ' and counts itself. The third identification of the
                                                                        ' second product gets SequenceNumber 2 and
                                                                        ' AdditionalSequenceNumber 3.
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).AdditionalSequenceNumber = addCISCount + 1
                                                                        ' Copies the product code read so far.
                                                                        ' CASCProductCode must come before
                                                                        ' AdditionalCASCIdentification within the product
                                                                        ' for the copy to hold that product's code.
                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).CASCProductCode = objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).CASCProductCode.Trim
                                                                        ' Reads the three code parts of this identification;
                                                                        ' parts that are missing stay as the new record had
                                                                        ' them.
                                                                        For Each node5 As XmlNode In childNodes4
                                                                            childNodes5 = node5.ChildNodes

                                                                            ' Whitespace is filtered with an If here instead of
                                                                            ' a "#text" case; the effect is the same.
                                                                            If node5.Name <> "#text" Then
                                                                                Select Case node5.Name
                                                                                    Case "cbc:CASCCodeOne"
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).CASCCodeOne = node5.InnerText.Trim
                                                                                    Case "cbc:CASCCodeTwo"
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).CASCCodeTwo = node5.InnerText.Trim
                                                                                    Case "cbc:CASCCodeThree"
                                                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount).CASCCodeThree = node5.InnerText.Trim
                                                                                End Select
                                                                            End If
                                                                        Next
                                                                        ' Advances after all three code parts are read, so
                                                                        ' they land on the same identification.
                                                                        addCISCount = addCISCount + 1
                                                                    End If
                                                                ' End-use lines are written to the identification
                                                                ' added most recently for this product. A later line
                                                                ' is stored only while the first description field
                                                                ' is still empty.
                                                                Case "cac:EndUseDescription"
                                                                    For Each node5 As XmlNode In childNodes4
                                                                        Select Case node5.Name
                                                                            Case "cbc:EndUseLine"
                                                                                If Len(objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount - 1).EndUseDescription1) <= 0 Then
                                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemCASCProducts(subItemIndex).ItemCASCProductAdditionals(addCISCount - 1).EndUseDescription1 = node5.InnerText.Trim
                                                                                End If
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                        ' Restarts the additional-identification count so
                                                        ' the next product numbers its own entries from 1.
                                                        addCISCount = 0
                                                        ' Moves to the next product position; the limit test
                                                        ' above then allows at most five products per item.
                                                        subItemIndex = subItemIndex + 1
                                                    End If
                                                ' Brand and model are single text values per item; a
                                                ' repeat overwrites.
                                                Case "cbc:BrandName"
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).BrandName = node3.InnerText.Trim
                                                Case "cbc:ModelDescription"
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ModelDescription = node3.InnerText.Trim
                                                Case "cbc:DangerousGoodsIndicator"
                                                    ' Only the exact lower-case text "true" sets the
                                                    ' indicator to "Y". "false", "True" or "1" leave
                                                    ' whatever value the item already had.
                                                    If node3.InnerText.Trim = "true" Then
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).DangerousGoodsIndicator = "Y"
                                                    End If
                                                ' Each pack level has its own quantity and unit; a
                                                ' repeated level overwrites.
                                                Case "cac:PackingDescription"
                                                    For Each node4 As XmlNode In childNodes3

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cbc:OuterPackQuantity"
                                                                ' Pack quantities are whole numbers, and fractional
                                                                ' text throws FormatException. The unit follows the
                                                                ' same first-attribute rule as the item quantities.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).OuterPackQuantity = Convert.ToInt32(node4.InnerText.Trim)
                                                                If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).OuterPackUOM = node4.Attributes.Item(0).Value
                                                                End If
                                                            ' Whole-number parse, with the unit read from a
                                                            ' first attribute named unitCode.
                                                            Case "cbc:InPackQuantity"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).InPackQuantity = Convert.ToInt32(node4.InnerText.Trim)
                                                                If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).InPackUOM = node4.Attributes.Item(0).Value
                                                                End If
                                                            ' Same rules, written to the inner pack fields.
                                                            Case "cbc:InnerPackQuantity"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).InnerPackQuantity = Convert.ToInt32(node4.InnerText.Trim)
                                                                If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).InnerPackUOM = node4.Attributes.Item(0).Value
                                                                End If
                                                            ' Same rules, written to the inmost pack fields.
                                                            Case "cbc:InmostPackQuantity"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).InmostPackQuantity = Convert.ToInt32(node4.InnerText.Trim)
                                                                If node4.Attributes.Count > 0 AndAlso node4.Attributes.Item(0).Name = "unitCode" Then
                                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).InmostPackUOM = node4.Attributes.Item(0).Value
                                                                End If
                                                        End Select
                                                    Next
                                                ' Each ShippingMarks child adds one marks record for
                                                ' the current item.
                                                Case "cac:ShippingMarksInformation"
                                                    For Each node4 As XmlNode In childNodes3

                                                        Select Case node4.Name
                                                            Case "#text"

                                                            Case "cbc:ShippingMarks"
                                                                ' Each shipping mark becomes its own record, with
                                                                ' ItemNumber taken from the item's position and
                                                                ' SequenceNumber from marksCount.
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers.Add(New TradEPermit.UC.ItemMarksAndNumbers())
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers(marksCount).JobNumber = strJobNumber
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers(marksCount).CRNumber = strCRNumber
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers(marksCount).UserID = strUserID
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers(marksCount).ItemNumber = indexItem + 1
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers(marksCount).SequenceNumber = marksCount + 1
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).ItemMarksAndNumbers(marksCount).MarksAndNumbers = node4.InnerText.Trim
                                                        End Select
                                                        marksCount = marksCount + 1
                                                    Next
                                                ' Lot numbers and marking are single values per
                                                ' item; a repeated element overwrites the earlier
                                                ' one.
                                                Case "cac:LotIdentification"
                                                    ' Reads the current and previous lot numbers and the
                                                    ' marking. Whitespace matches no case.
                                                    For Each node4 As XmlNode In childNodes3

                                                        Select Case node4.Name
                                                            Case "cbc:CurrentLotNumber"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).CurrentLotNumber = node4.InnerText.Trim
                                                            Case "cbc:PreviousLotNumber"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).PreviousLotNumber = node4.InnerText.Trim
                                                            Case "cbc:Marking"
                                                                objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).Marking = node4.InnerText.Trim
                                                        End Select
                                                    Next

                                                ' The inward and outward master and house bill
                                                ' numbers are plain text fields per item; a repeat
                                                ' overwrites.
                                                Case "cbc:InMAWBOUCROBLNumber"
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).InMAWBOUCROBLNumber = node3.InnerText.Trim

                                                Case "cbc:OutMAWBOUCROBLNumber"
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).OutMAWBOUCROBLNumber = node3.InnerText.Trim

                                                ' The house bill numbers are kept separately from
                                                ' the master bill numbers read from the transport
                                                ' section.
                                                Case "cbc:InHAWBHUCRHBLNumber"
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).InHAWBHUCRHBLNumber = node3.InnerText.Trim

                                                Case "cbc:OutHAWBHUCRHBLNumber"
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).OutHAWBHUCRHBLNumber = node3.InnerText.Trim
                                                Case "cbc:EngineCapacity"
                                                    ' Engine capacity is read as a double. The unit code
                                                    ' is kept only if it is the element's first
                                                    ' attribute.
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).EngineCapacityValue = Convert.ToDouble(node3.InnerText.Trim)

                                                    If node3.Attributes.Count > 0 AndAlso node3.Attributes.Item(0).Name = "unitCode" Then
                                                        objTranshipmentMovementPermit.TranshipmentMovement.Items(indexItem).EngineCapacityCode = node3.Attributes.Item(0).Value
                                                    End If
                                            End Select
                                        Next
                                        ' Moves to the next item and restarts every per-item
                                        ' counter. Each item's descriptions, products, marks and
                                        ' additional identifications are then numbered from 1.
                                        indexItem = indexItem + 1
                                        subItemIndex = 0
                                        marksCount = 0
                                        descCount = 0
                                        addCISCount = 0
                                    End If
                                ' Summary totals are stored as sent. Their unit codes follow the
                                ' same first-attribute rule as the item quantities.
                                Case "tnp:Summary"
                                    For Each node3 As XmlNode In childNodes2
                                        childNodes3 = node3.ChildNodes

                                        Select Case node3.Name
                                            Case "#text"

                                            Case "cbc:NumberOfItems"
                                                ' NumberOfItems is stored as sent and is not
                                                ' compared with the items actually read, which stop
                                                ' at 50.
                                                objTranshipmentMovementPermit.TranshipmentMovement.Summary.NumberOfItems = Convert.ToInt32(node3.InnerText.Trim)
                                            ' The total value is parsed as a double and no
                                            ' currency is read.
                                            Case "cbc:TotalCIFFOBValue"
                                                objTranshipmentMovementPermit.TranshipmentMovement.Summary.TotalCIFFOBAmount = Convert.ToDouble(node3.InnerText.Trim)
                                            ' The outer pack total is parsed as a double here,
                                            ' while the item pack quantities are whole numbers.
                                            Case "cbc:TotalOuterPack"
                                                objTranshipmentMovementPermit.TranshipmentMovement.Summary.TotalOuterPackValue = Convert.ToDouble(node3.InnerText.Trim)
                                                If node3.Attributes.Count > 0 AndAlso node3.Attributes.Item(0).Name = "unitCode" Then
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Summary.TotalOuterPackUOM = node3.Attributes.Item(0).Value
                                                End If
                                            ' The gross weight takes its unit from a first
                                            ' attribute named unitCode.
                                            Case "cbc:TotalGrossWeight"
                                                objTranshipmentMovementPermit.TranshipmentMovement.Summary.TotalGrossWeightValue = Convert.ToDouble(node3.InnerText.Trim)
                                                If node3.Attributes.Count > 0 AndAlso node3.Attributes.Item(0).Name = "unitCode" Then
                                                    objTranshipmentMovementPermit.TranshipmentMovement.Summary.TotalGrossWeightUOM = node3.Attributes.Item(0).Value
                                                End If
                                        End Select
                                    Next

                            End Select
                        Next
                        ' Resets the shared counters because the permit section reuses them:
                        ' subItemIndex for CA conditions and indexRemarks for SC conditions. This
                        ' lets that section start from 0 even when the declaration came first.
                        subItemIndex = 0
                        indexRemarks = 0
                        indexItem = 0
                    ' Permit details sit beside the Declaration rather than inside it.
                    ' PermitNumber, the approval timestamp and the validity dates read here are
                    ' what is finally reported with the permit status.
                    Case "cac:Permit"
                        ' Walks the permit's children. Whitespace and unknown names have no
                        ' effect.
                        For Each node2 As XmlNode In childNodes
                            childNodes2 = node2.ChildNodes
                            Select Case node2.Name
                                Case "#text"

                                ' This number is the one passed to UpdatetPermitStatus at the end;
                                ' a repeat overwrites.
                                Case "cbc:PermitNumber"
                                    objTranshipmentMovementPermit.Permit.PermitNumber = node2.InnerText.Trim
                                ' The certificate number is copied as text and is not used again
                                ' in this method.
                                Case "cbc:CertificateNumber"
                                    objTranshipmentMovementPermit.Permit.CertificateNumber = node2.InnerText.Trim
                                Case "cbc:OriginalApprovalDatetime"
                                    ' Same 14-character yyyyMMddHHmmss layout and failure cases as
                                    ' the submission timestamp; the value is marked as local time.
                                    objTranshipmentMovementPermit.Permit.OriginalApprovalDate = New DateTime(Convert.ToInt32(node2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                ' Start and end dates use the yyyyMMdd layout. If the period is
                                ' absent, the status report below is given whatever these
                                ' properties already held.
                                Case "cac:PermitValidityPeriod"
                                    For Each node3 As XmlNode In childNodes2
                                        Select Case node3.Name
                                            Case "#text"

                                            ' Text shorter than eight characters throws
                                            ' ArgumentOutOfRangeException and ends the read before
                                            ' any record is saved.
                                            Case "cbc:StartDate"
                                                objTranshipmentMovementPermit.Permit.PermitValidityStartDate = New Date(Convert.ToInt32(node3.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node3.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node3.InnerText.Trim().Substring(6, 2)))
                                            Case "cbc:EndDate"
                                                objTranshipmentMovementPermit.Permit.PermitValidityEndDate = New Date(Convert.ToInt32(node3.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node3.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node3.InnerText.Trim().Substring(6, 2)))
                                        End Select
                                    Next
                                ' Uses the same 14-character layout and local kind as the other
                                ' approval timestamps.
                                Case "cbc:CAApprovalDatetime"
                                    objTranshipmentMovementPermit.Permit.CAApprovalDateTime = New DateTime(Convert.ToInt32(node2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                Case "cbc:PermitApprovalDatetime"
                                    objTranshipmentMovementPermit.Permit.PermitApprovalDateTime = New DateTime(Convert.ToInt32(node2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)
                                    ' The approval timestamp is stored twice: once with its time,
                                    ' and once as the date alone built from its first eight
                                    ' characters.
                                    objTranshipmentMovementPermit.Permit.PermitApprovalDate = New Date(Convert.ToInt32(node2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(node2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(node2.InnerText.Trim().Substring(6, 2)))
                                Case "cac:CAApprovalCondition"
                                    ' At most 20 CA approval conditions, numbered 1 to 20 in
                                    ' document order. subItemIndex must equal the list's Count,
                                    ' which holds because it was reset after the declaration.
                                    If subItemIndex < 20 Then
                                        ' The new condition gets its key fields and a number equal
                                        ' to its position plus one before its children are read.
                                        objTranshipmentMovementPermit.Permit.CAApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition())
                                        objTranshipmentMovementPermit.Permit.CAApprovalConditions(subItemIndex).JobNumber = strJobNumber
                                        objTranshipmentMovementPermit.Permit.CAApprovalConditions(subItemIndex).CRNumber = strCRNumber
                                        objTranshipmentMovementPermit.Permit.CAApprovalConditions(subItemIndex).UserID = strUserID
                                        objTranshipmentMovementPermit.Permit.CAApprovalConditions(subItemIndex).SequenceNumber = subItemIndex + 1

                                        ' Reads agency code, condition code and description into
                                        ' this condition; a repeated child overwrites.
                                        For Each node3 As XmlNode In childNodes2
                                            Select Case node3.Name
                                                Case "#text"

                                                ' Agency and condition codes are stored trimmed,
                                                ' unlike the description.
                                                Case "cbc:AgencyCode"
                                                    objTranshipmentMovementPermit.Permit.CAApprovalConditions(subItemIndex).AgencyCode = node3.InnerText.Trim
                                                Case "cbc:ConditionCode"
                                                    objTranshipmentMovementPermit.Permit.CAApprovalConditions(subItemIndex).ConditionCode = node3.InnerText.Trim
                                                Case "cbc:ConditionDescription"
                                                    ' Descriptions longer than 512 characters go through
                                                    ' RemoveExtraSpaces. Shorter ones are stored exactly
                                                    ' as received, without the Trim applied to other
                                                    ' fields, so any surrounding whitespace is kept.
                                                    If Len(node3.InnerText) > 512 Then
                                                        objTranshipmentMovementPermit.Permit.CAApprovalConditions(subItemIndex).ConditionCodeDescription1 = RemoveExtraSpaces(node3.InnerText)
                                                    Else
                                                        objTranshipmentMovementPermit.Permit.CAApprovalConditions(subItemIndex).ConditionCodeDescription1 = node3.InnerText
                                                    End If
                                            End Select
                                        Next
                                        ' Advances after the children are read, so the next
                                        ' condition is added at the next position.
                                        subItemIndex = subItemIndex + 1
                                    End If
                                Case "cac:SCApprovalCondition"
                                    ' At most 20 SC approval conditions, numbered from 1 with
                                    ' indexRemarks, which counts independently of the CA
                                    ' conditions.
                                    If indexRemarks < 20 Then
                                        ' This constructor already receives the key fields, and
                                        ' the three lines after it set them again on the record
                                        ' just added.
                                        objTranshipmentMovementPermit.Permit.SCApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition(strJobNumber, strCRNumber, strUserID))
                                        objTranshipmentMovementPermit.Permit.SCApprovalConditions(indexRemarks).JobNumber = strJobNumber
                                        objTranshipmentMovementPermit.Permit.SCApprovalConditions(indexRemarks).CRNumber = strCRNumber
                                        objTranshipmentMovementPermit.Permit.SCApprovalConditions(indexRemarks).UserID = strUserID
                                        objTranshipmentMovementPermit.Permit.SCApprovalConditions(indexRemarks).SequenceNumber = indexRemarks + 1

                                        For Each node3 As XmlNode In childNodes2
                                            Select Case node3.Name
                                                Case "#text"

                                                Case "cbc:AgencyCode"
                                                    ' Same trimmed copy as for the CA conditions.
                                                    objTranshipmentMovementPermit.Permit.SCApprovalConditions(indexRemarks).AgencyCode = node3.InnerText.Trim
                                                Case "cbc:ConditionCode"
                                                    objTranshipmentMovementPermit.Permit.SCApprovalConditions(indexRemarks).ConditionCode = node3.InnerText.Trim
                                                Case "cbc:ConditionDescription"
                                                    If Len(node3.InnerText) > 512 Then
                                                        objTranshipmentMovementPermit.Permit.SCApprovalConditions(indexRemarks).ConditionCodeDescription1 = RemoveExtraSpaces(node3.InnerText)
                                                    Else
                                                        objTranshipmentMovementPermit.Permit.SCApprovalConditions(indexRemarks).ConditionCodeDescription1 = node3.InnerText
                                                    End If
                                            End Select
                                        Next
                                        ' Counts only SC conditions, so CA and SC conditions each
                                        ' number themselves from 1.
                                        indexRemarks = indexRemarks + 1
                                    End If
                            End Select
                        Next
                        ' Reset after the permit section so a following Declaration element starts
                        ' its indexes from 0.
                        subItemIndex = 0
                        indexRemarks = 0

                End Select
            End If
        Next

        ' Everything from here on runs only after the whole document has been read without an
        ' exception. A conversion failure above leaves the stored message, header, audit trail and
        ' permit status unchanged.
        CheckAndClearStatusMessage(strJobNumber, strCRNumber, strUserID)

        ' Runs on the filled permit object before the stored message record is touched.
        objTranshipmentMovementPermit.Update_MessageType()

        objTradeNetMessage = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
        ' The message record is looked up under the fixed type TNPPMT, independent of the
        ' CommonAccessReference value read from the header.
        objTradeNetMessage.MessageType = "TNPPMT"
        ' MessageType is set before LoadRecord so that the record loaded is the one keyed by job,
        ' CR, user and TNPPMT.
        objTradeNetMessage.LoadRecord()
        submittedDate = objTradeNetMessage.DateSubmitted
        objTradeNetMessage.DateSubmitted = submittedDate
        ' Marks the stored message as received now, with status R, and allows the permit to be
        ' printed.
        objTradeNetMessage.PermitPrintIndicator = True
        objTradeNetMessage.DateReceived = DateTime.Now
        objTradeNetMessage.MessageStatus = "R"
        ' A single save after all four fields are set writes the printable flag, the receipt time
        ' and the R status together.
        objTradeNetMessage.Update()

        ' The header is looked up with the same job, CR and user key and the same TNPPMT type as
        ' the message record, then saved again.
        objHeader = New TradEPermit.UC.Header(strJobNumber, strCRNumber, strUserID, True)
        objHeader.MessageType = "TNPPMT"
        objHeader.LoadRecord()
        objHeader.Update()

        ' Created only for the audit entry and released straight after it.
        objReports = New Reports()
        ' The audit text joins the job number and the message type; for job "J1" it reads "Receive
        ' Document References : J1/TNPPMT".
        objReports.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " + strJobNumber + "/" + "TNPPMT")
        ' The object is not used again after the audit entry is written.
        objReports = Nothing

        ' Records the permit as successful under the received interchange number of the message
        ' just saved, with result code "0". The dates are turned into text with CStr, which uses
        ' the current culture's format and omits the time of day when it is midnight, so the
        ' validity dates normally carry the date alone.
        UpdatetPermitStatus(objTradeNetMessage.ReceivedInterchangeNumber, "0", "Success", objTranshipmentMovementPermit.Permit.PermitNumber, CStr(objTranshipmentMovementPermit.Permit.PermitApprovalDateTime), CStr(objTranshipmentMovementPermit.Permit.PermitValidityStartDate), CStr(objTranshipmentMovementPermit.Permit.PermitValidityEndDate))

        ' saveOutboundMessage adds this record to the collection it returns for the whole file.
        Return objTradeNetMessage

    End Function
#End Region

End Class
