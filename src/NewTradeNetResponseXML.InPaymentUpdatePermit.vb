Imports TradEPermit.UC
Imports CalnoRix.Utilities
Imports TradEConnectDC

Partial Public Class NewTradeNetResponseXML

	''' <summary>
	''' Reads the response nodes into objInPaymentUpdatePermit, which the caller passes ByRef and
	''' receives filled. It then saves the permit, marks the IPTUPT message as received, saves the
	''' header, writes an audit entry and returns the updated message.
	''' </summary>
	Private Shared Function saveInPaymentUpdatePermit(ByRef objInPaymentUpdatePermit As TradEPermit.UC.InPaymentUpdatePermit, _
												   ByVal strUserID As String, _
												   ByVal strJobNumber As String, _
												   ByVal strCRNumber As String, _
												   ByVal strRecipientID As String, _
												   ByVal xmlBase2 As System.Xml.XmlNodeList) As TradEPermit.UC.TradeNetMessage

		' These counters are shared across all sections. Each section uses some of them as list
		' indexes and resets them when it ends, so changing a reset point shifts the indexes used
		' by the next section.
		Dim intHBCountII As Integer = 0
		' intHBCountI indexes invoices in the Declaration. It advances for every cac:Invoice,
		' including the ones skipped past the cap of 20, so after the loop it counts all invoices
		' seen and not only those stored.
		Dim intHBCountI As Integer = 0
		' intHBCountRA is used only for refund approval conditions inside cac:Permit. It is
		' cleared after the RefundOnly and Permit sections.
		Dim intHBCountRA As Integer = 0
		' intHBCountS counts Declaration supporting documents and is never reset in this method,
		' so its cap of ten applies across the whole message rather than per Declaration.
		Dim intHBCountS As Integer = 0
		' intHBCountTS is shared by refund items in cac:RefundOnly and SC approval conditions in
		' cac:Permit. It is cleared at the end of the Declaration, RefundOnly and Permit sections,
		' so each of those starts it at 0.
		Dim intHBCountTS As Integer = 0
		' intHBCountLI starts at 1, not 0, and is never reset, so the licence limit counts
		' licences across the whole message.
		Dim intHBCountLI As Integer = 1
		' intHBCountR is the most reused index. Extension reasons, customs procedure codes,
		' transport equipment, transports, CASC products, refund supporting documents and CA
		' approval conditions all index with it. That is why every section that uses it sets it
		' back to 0 when it ends.
		Dim intHBCountR As Integer = 0
		' intHBCountCP indexes amendment reasons in the Update section and additional CASC
		' identifications inside an item's CASC product.
		Dim intHBCountCP As Integer = 0
		' intHBCountMN indexes shipping marks within the current item and is cleared when each
		' item ends.
		Dim intHBCountMN As Integer = 0
		' i1 indexes SCUpdateInformation entries within one Amendment block and is cleared when
		' that block ends.
		Dim i1 As Integer = 0
		' intDescSeq indexes the goods descriptions added to the current item.
		Dim intDescSeq As Integer = 0
		' intSHSeq has two uses. It numbers remarks within one cac:Remarks block, and it indexes
		' processing codes within one customs procedure code.
		Dim intSHSeq As Integer = 0

		' Holds the submission time read from the stored message so it can be written back before
		' the message is saved.
		Dim dtTran As Date
		' Created only for the audit entry written after parsing, and released right after that
		' call.
		Dim form_Reports As CalnoRix.Reports.Reports

		' Receives the stored header record for this job, which is loaded and saved again under
		' message type IPTUPT once parsing is done.
		Dim objOptHeaderR As TradEPermit.UC.Header
		' Reused for each party in the Declaration. A new Party object is created per party
		' element, so entries already added to Parties are not changed when the variable is
		' reassigned.
		Dim objParty As TradEPermit.UC.Party
		' Becomes the function's return value after it has been loaded, updated and saved.
		Dim objTradeNetMessage As TradEPermit.UC.TradeNetMessage
		' Shared by every nesting level. Each inner loop overwrites it, so every level reads the
		' node's Name again right before its own Select Case.
		Dim strNodeName As String

		' Each list holds the children of the node at the matching depth. It is taken before that
		' node's Select Case so the nested loop can walk it.
		Dim nList2, nList3, nList4, nList5, nList6, nList7 As System.Xml.XmlNodeList

		' Only cac:Update, ipt:Declaration, cac:RefundOnly and cac:Permit are handled at the top
		' level; other elements are skipped.
		For Each xmlNode1 As System.Xml.XmlNode In xmlBase2

			' Every top-level section below iterates these children of the current top-level
			' element.
			nList2 = xmlNode1.ChildNodes

			If xmlNode1.Name.Length > 0 Then
				strNodeName = xmlNode1.Name
				' Whitespace text nodes between elements are skipped.
				If Not strNodeName = "#text" Then
					' The Select matches the qualified name, prefix included. An element with the
					' same local name under a different prefix matches no case and is skipped.
					Select Case strNodeName

						' The Update section builds UpdateInPayment from scalar fields plus
						' optional cac:Refund and cac:Amendment blocks. Refund and Amendment are
						' reached through the new Update object created on the next line, so their
						' contents start from whatever that constructor provides.
						Case "cac:Update"
							' A fresh Update object replaces whatever UpdateInPayment held,
							' including a permit number copied in by an earlier cac:Permit
							' element. Only the last cac:Update in the message survives.
							objInPaymentUpdatePermit.UpdateInPayment = New TradEPermit.UC.Update(strJobNumber, strCRNumber, strUserID, False)
							For Each xmlNode2 As System.Xml.XmlNode In nList2
								' Grandchildren are cached here for the Refund and Amendment
								' loops.
								nList3 = xmlNode2.ChildNodes

								strNodeName = xmlNode2.Name
								If Not strNodeName = "#text" Then
									Select Case strNodeName
										' Text values throughout this method are trimmed with Trim
										' before they are stored, so whitespace around an
										' element's text in the XML is dropped.
										Case "cbc:UpdateIndicatorCode" : objInPaymentUpdatePermit.UpdateInPayment.UpdateIndicatorCode = xmlNode2.InnerText.Trim
										' Convert.ToInt32 throws on empty or non-numeric text, and
										' that aborts the whole parse.
										Case "cbc:UpdateRequestNumber" : objInPaymentUpdatePermit.UpdateInPayment.UpdateRequestNumber = Convert.ToInt32(xmlNode2.InnerText.Trim)
										' cbc:UpdatePermit fills UpdatePermitNumber. A cac:Permit
										' element that comes later in the message writes its
										' cbc:PermitNumber into the same field and replaces this
										' value.
										Case "cbc:UpdatePermit" : objInPaymentUpdatePermit.UpdateInPayment.UpdatePermitNumber = xmlNode2.InnerText.Trim
										Case "cbc:CertificateNumber" : objInPaymentUpdatePermit.UpdateInPayment.CertificateNumber = xmlNode2.InnerText.Trim
										Case "cbc:ReplacementPermitNumber" : objInPaymentUpdatePermit.UpdateInPayment.ReplacementPermitNumber = xmlNode2.InnerText.Trim
										' The job, CR number and user are stamped on the refund
										' before its children are read, so these keys are set even
										' when the Refund block has no children.
										Case "cac:Refund"
											objInPaymentUpdatePermit.UpdateInPayment.Refund.JobNumber = strJobNumber
											objInPaymentUpdatePermit.UpdateInPayment.Refund.CRNumber = strCRNumber
											objInPaymentUpdatePermit.UpdateInPayment.Refund.UserID = strUserID

											For Each xmlNode3 As System.Xml.XmlNode In nList3
												strNodeName = xmlNode3.Name
												If Not strNodeName = "#text" Then
													Select Case strNodeName
														' A repeated RefundReferenceNumber replaces the
														' earlier one, so only the last one in the block is
														' kept.
														Case "cbc:RefundReferenceNumber" : objInPaymentUpdatePermit.UpdateInPayment.Refund.RefundReferenceNumber = xmlNode3.InnerText.Trim
														' Setting ReasonCode here is what lets later
														' cbc:Reason elements be stored, because the Reason
														' branch tests whether ReasonCode is empty.
														Case "cbc:ReasonCode" : objInPaymentUpdatePermit.UpdateInPayment.Refund.ReasonCode = xmlNode3.InnerText.Trim

														Case "cbc:Reason"
															' A Reason is stored only after a ReasonCode has
															' been read in the same Refund, so ReasonCode must
															' come first. Up to four reasons fill Reason1 to
															' Reason4 in order, and a fifth is dropped.
															If Not objInPaymentUpdatePermit.UpdateInPayment.Refund.ReasonCode = "" Then
																' For example, after a ReasonCode, three Reason
																' elements A, B and C give Reason1 A, Reason2 B and
																' Reason3 C, and Reason4 stays empty. A Reason with
																' empty text stores an empty string, so that slot
																' still counts as free and the next Reason lands in
																' it.
																If Len(objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason1) = 0 Then
																	objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason1 = xmlNode3.InnerText.Trim
																ElseIf Len(objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason2) = 0 Then
																	objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason2 = xmlNode3.InnerText.Trim
																ElseIf Len(objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason3) = 0 Then
																	objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason3 = xmlNode3.InnerText.Trim
																ElseIf Len(objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason4) = 0 Then
																	objInPaymentUpdatePermit.UpdateInPayment.Refund.Reason4 = xmlNode3.InnerText.Trim
																End If
															End If

													End Select
												End If
											Next

										' As with Refund, the job, CR number and user are stamped
										' on the Amendment before any child is read.
										Case "cac:Amendment"

											objInPaymentUpdatePermit.UpdateInPayment.Amendment.JobNumber = strJobNumber
											objInPaymentUpdatePermit.UpdateInPayment.Amendment.CRNumber = strCRNumber
											objInPaymentUpdatePermit.UpdateInPayment.Amendment.UserID = strUserID

											For Each xmlNode3 As System.Xml.XmlNode In nList3
												' Children of each amendment element are cached for
												' the SCUpdateInformation loop.
												nList4 = xmlNode3.ChildNodes

												strNodeName = xmlNode3.Name
												If Not strNodeName = "#text" Then
													Select Case strNodeName
														' NumberOfAmendedFields is stored as given. The code
														' does not compare it with the number of
														' SCUpdateInformation entries actually read.
														Case "cbc:NumberOfAmendedFields" : objInPaymentUpdatePermit.UpdateInPayment.Amendment.NumberOfAmendedFields = Convert.ToInt32(xmlNode3.InnerText.Trim)

														Case "cac:SCUpdateInformation"
															' This inner loop has no #text check. Whitespace
															' nodes simply match no case and are passed over.
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																strNodeName = xmlNode4.Name
																Select Case strNodeName
																	Case "cbc:UpdateSummaryCode"

																		' Each UpdateSummaryCode appends one entry. i1 must
																		' equal the new entry's position, and SequenceNumber
																		' numbers the entries from 1.
																		objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations.Add(New TradEPermit.UC.UpdatePermitSCInformation)
																		' Worked example: with two UpdateSummaryCode
																		' elements, the first is written at index 0 with
																		' SequenceNumber 1 and the second at index 1 with
																		' SequenceNumber 2. i1 keeps counting across several
																		' SCUpdateInformation blocks in the same Amendment,
																		' because it is cleared only after the Amendment
																		' ends.
																		objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations(i1).JobNumber = strJobNumber
																		objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations(i1).CRNumber = strCRNumber
																		objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations(i1).UserID = strUserID
																		objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations(i1).SequenceNumber = i1 + 1
																		objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations(i1).UpdateSummaryCode1 = xmlNode4.InnerText.Trim

																		' An element with no attributes leaves UpdateType
																		' unset. The count test keeps the code from indexing
																		' an empty attribute collection.
																		If xmlNode4.Attributes.Count > 0 Then
																			' Only the first attribute is checked. UpdateType is
																			' set only when that attribute is named "type".
																			If xmlNode4.Attributes(0).Name = "type" Then
																				objInPaymentUpdatePermit.UpdateInPayment.Amendment.SCUpdateInformations(i1).UpdateType = xmlNode4.Attributes(0).Value.Trim
																			End If
																		End If

																		i1 += 1

																End Select
															Next

														' Unlike the declaration indicators, which use
														' Convert.ToBoolean, this flag accepts the letter
														' forms and never throws on unexpected text.
														Case "cbc:PermitValidityExtensionIndicator"
															' The comparison ignores case. Y, T or TRUE sets the
															' flag and N, F or FALSE clears it; any other text
															' leaves the flag as it was.
															If xmlNode3.InnerText.Trim.ToUpper = "Y" Or xmlNode3.InnerText.Trim.ToUpper = "T" Or xmlNode3.InnerText.Trim.ToUpper = "TRUE" Then
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.PermitValidityExtensionIndicator = True
															ElseIf xmlNode3.InnerText.Trim.ToUpper = "N" Or xmlNode3.InnerText.Trim.ToUpper = "F" Or xmlNode3.InnerText.Trim.ToUpper = "FALSE" Then
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.PermitValidityExtensionIndicator = False
															End If

														Case "cbc:ExtensionReason"
															' At most four extension reasons are kept, numbered
															' 1 to 4 with qualifier EXT; further ones are
															' dropped.
															If intHBCountR < 4 Then
																' The new entry is appended and then addressed by
																' intHBCountR. This works only when the counter
																' equals the list's last index, which assumes
																' ExtensionReasonsS is empty when the Amendment
																' starts.
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS.Add(New TradEPermit.UC.AmendmentReasons)
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS(intHBCountR).JobNumber = strJobNumber
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS(intHBCountR).CRNumber = strCRNumber
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS(intHBCountR).UserID = strUserID
																' Worked example: the third extension reason goes to
																' index 2 with SequenceNumber 3. A fifth reason
																' never reaches this line because of the cap.
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS(intHBCountR).SequenceNumber = intHBCountR + 1
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS(intHBCountR).Qualifier = "EXT"
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.ExtensionReasonsS(intHBCountR).Reason = xmlNode3.InnerText.Trim
																intHBCountR += 1
															End If

														Case "cbc:AmendmentReason"
															' At most four amendment reasons are kept, numbered
															' 1 to 4 with qualifier AME.
															If intHBCountCP < 4 Then
																' Extension and amendment reasons are kept in
																' separate lists with separate counters.
																' Interleaving the two kinds of element in the XML
																' therefore does not disturb either numbering.
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS.Add(New TradEPermit.UC.AmendmentReasons)
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS(intHBCountCP).JobNumber = strJobNumber
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS(intHBCountCP).CRNumber = strCRNumber
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS(intHBCountCP).UserID = strUserID
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS(intHBCountCP).SequenceNumber = intHBCountCP + 1
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS(intHBCountCP).Qualifier = "AME"
																objInPaymentUpdatePermit.UpdateInPayment.Amendment.AmendmentReasonsS(intHBCountCP).Reason = xmlNode3.InnerText.Trim
																intHBCountCP += 1
															End If

													End Select
												End If
											Next
											' These counters are reset after the Amendment block,
											' so the Declaration section can reuse intHBCountR and
											' intHBCountCP from 0.
											intHBCountR = 0
											intHBCountCP = 0
											' Clearing i1 here means a later Amendment, in another
											' cac:Update, restarts its SC update numbering at 0.
											i1 = 0

									End Select
								End If
							Next

						' The Declaration section fills InPayment from its child sections in
						' document order: header, cargo, transport, parties, licences, supporting
						' documents, invoices, items and summary. All of them share the counters
						' declared at the top of the method.
						Case "ipt:Declaration"
							For Each xmlNode2 As System.Xml.XmlNode In nList2
								nList3 = xmlNode2.ChildNodes

								strNodeName = xmlNode2.Name
								If Not strNodeName = "#text" Then
									Select Case strNodeName
										' Header fields go into the single InPayment.Header
										' object. Most scalar elements overwrite any earlier value
										' of the same name.
										Case "ipt:Header"
											For Each xmlNode3 As System.Xml.XmlNode In nList3
												nList4 = xmlNode3.ChildNodes
												strNodeName = xmlNode3.Name
												' DeclarantID is set from the recipient on every
												' header child, before the child is examined. By the
												' time cbc:IssuingAuthorityID is read, DeclarantID
												' already holds strRecipientID.
												objInPaymentUpdatePermit.InPayment.Header.DeclarantID = strRecipientID
												If Not strNodeName = "#text" Then
													Select Case strNodeName
														Case "cbc:MessageReference" : objInPaymentUpdatePermit.InPayment.Header.MessageReference = xmlNode3.InnerText.Trim

														' The UCR date and sequence are stored as text and
														' not parsed, so no format is enforced on them here.
														Case "cac:UniqueReferenceNumber"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																nList5 = xmlNode4.ChildNodes
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cbc:ID" : objInPaymentUpdatePermit.InPayment.Header.UCRID = xmlNode4.InnerText.Trim
																		Case "cbc:Date" : objInPaymentUpdatePermit.InPayment.Header.UCRDate = xmlNode4.InnerText.Trim
																		Case "cbc:SequenceNumeric" : objInPaymentUpdatePermit.InPayment.Header.UCRSequence = xmlNode4.InnerText.Trim
																	End Select
																End If
															Next

														Case "cbc:IssuingAuthorityID"
															' Because DeclarantID was just set from
															' strRecipientID, IssuingAuthorityID is stored only
															' when strRecipientID is empty.
															If Len(objInPaymentUpdatePermit.InPayment.Header.DeclarantID) <= 0 Then
																objInPaymentUpdatePermit.InPayment.Header.IssuingAuthorityID = xmlNode3.InnerText.Trim
															End If
														Case "cbc:CommonAccessReference"
															' The CommonAccessReference text becomes the message
															' type on both the message and the header.
															objInPaymentUpdatePermit.InPayment.TradeNetMessage.MessageType = xmlNode3.InnerText.Trim
															objInPaymentUpdatePermit.InPayment.Header.MessageType = xmlNode3.InnerText.Trim

														Case "cbc:DeclarationType" : objInPaymentUpdatePermit.InPayment.Header.DeclarationType = xmlNode3.InnerText.Trim

														Case "cbc:ApplicationType"
															' ApplicationType is kept only when no
															' DeclarationType has been read yet. This depends on
															' ApplicationType coming before DeclarationType in
															' the header.
															If Len(objInPaymentUpdatePermit.InPayment.Header.DeclarationType) <= 0 Then
																objInPaymentUpdatePermit.InPayment.Header.ApplicationType = xmlNode3.InnerText.Trim
															End If
														' Convert.ToBoolean accepts only "True" or "False"
														' in any letter case. Text such as "Y" or "1" throws
														' a FormatException.
														Case "cbc:DeclarationIndicator" : objInPaymentUpdatePermit.InPayment.Header.DeclarationIndicator = Convert.ToBoolean(xmlNode3.InnerText.Trim)
														' Stored as text. No lookup or format check is
														' applied to the previous permit number.
														Case "cbc:PreviousPermitNumber" : objInPaymentUpdatePermit.InPayment.Header.PreviousPermitNumber = xmlNode3.InnerText.Trim

														' Each cac:Remarks block can carry several
														' cbc:FreeText lines, and each becomes its own
														' HeaderRemarks entry at the end of the list.
														' Entries are addressed by Count - 1 rather than by
														' a counter, so remarks from several blocks build up
														' in one list.
														Case "cac:Remarks"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																strNodeName = xmlNode4.Name
																' This loop has no #text check. Only cbc:FreeText
																' matches, so whitespace nodes add nothing.
																Select Case strNodeName
																	Case "cbc:FreeText"
																		objInPaymentUpdatePermit.InPayment.HeaderRemarks.Add(New TradEPermit.UC.HeaderRemarks)

																		objInPaymentUpdatePermit.InPayment.HeaderRemarks(objInPaymentUpdatePermit.InPayment.HeaderRemarks.Count - 1).JobNumber = strJobNumber
																		objInPaymentUpdatePermit.InPayment.HeaderRemarks(objInPaymentUpdatePermit.InPayment.HeaderRemarks.Count - 1).CRNumber = strCRNumber
																		objInPaymentUpdatePermit.InPayment.HeaderRemarks(objInPaymentUpdatePermit.InPayment.HeaderRemarks.Count - 1).UserID = strUserID
																		objInPaymentUpdatePermit.InPayment.HeaderRemarks(objInPaymentUpdatePermit.InPayment.HeaderRemarks.Count - 1).Remarks = xmlNode4.InnerText.Trim

																		' Remark sequence numbers run from 1 within one
																		' cac:Remarks block and restart for the next block.
																		objInPaymentUpdatePermit.InPayment.HeaderRemarks(objInPaymentUpdatePermit.InPayment.HeaderRemarks.Count - 1).SequenceNumber = intSHSeq + 1
																		intSHSeq += 1
																End Select
															Next
															intSHSeq = 0

														' The first three recipient IDs fill slots 1 to 3 in
														' order; a fourth is ignored.
														Case "AdditionalRecipientID"
															' The match here is on the bare name
															' AdditionalRecipientID, while the refund header
															' matches cbc:AdditionalRecipientID. A prefixed
															' element in the declaration header falls through
															' this Select without being stored.
															If Len(objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID1) <= 0 Then
																objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID1 = xmlNode3.InnerText.Trim
															ElseIf Len(objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID2) <= 0 Then
																objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID2 = xmlNode3.InnerText.Trim
															ElseIf Len(objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID3) <= 0 Then
																objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID3 = xmlNode3.InnerText.Trim
															End If
														Case "cbc:BankerGuaranteeCode" : objInPaymentUpdatePermit.InPayment.Header.BankerGuaranteeCode = xmlNode3.InnerText.Trim
														' The text must hold at least 14 digits laid out as
														' YYYYMMDDhhmmss; anything shorter makes Substring
														' throw. Non-digit characters make Convert.ToInt32
														' throw. The result is tagged as local time.
														Case "cbc:SubmissionDatetime" : objInPaymentUpdatePermit.InPayment.Header.SubmissionDatetime = New DateTime(Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

														' Worked example: a block with one
														' CustomsProcedureCode and two CPCProcessingCode
														' children becomes procedure code index 0 with
														' SequenceNumber 1. Its processing codes both carry
														' SequenceNumber 1, with AdditionalSequenceNumber 1
														' and 2.
														Case "cac:CustomsProcedureCodeInformation"
															' Each CustomsProcedureCodeInformation adds one
															' procedure code, indexed by intHBCountR. Its
															' processing codes are indexed by intSHSeq, which
															' restarts at 0 for every procedure code.
															objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes.Add(New TradEPermit.UC.HeaderCustomsProcedureCode)
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																strNodeName = xmlNode4.Name

																If Not strNodeName = "#text" Then

																	' The parent's keys and SequenceNumber are written
																	' on every non-text child, each time with the same
																	' values. A block with no element children therefore
																	' leaves the new entry without keys.
																	objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).JobNumber = strJobNumber
																	objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).CRNumber = strCRNumber
																	objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).UserID = strUserID
																	objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).SequenceNumber = intHBCountR + 1

																	Select Case strNodeName
																		Case "cbc:CustomsProcedureCode"
																			objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).CustomsProcedureCode = xmlNode4.InnerText.Trim

																		Case "cac:CPCProcessingCode"
																			' The processing code is appended and then addressed
																			' by intSHSeq. Because the counter restarts at 0 for
																			' each procedure code, this assumes every new
																			' HeaderCustomsProcedureCode starts with an empty
																			' processing-code list.
																			objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).HeaderCustomsProcessingCodes.Add(New TradEPermit.UC.HeaderCustomsProcessingCode)

																			objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).HeaderCustomsProcessingCodes(intSHSeq).JobNumber = strJobNumber
																			objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).HeaderCustomsProcessingCodes(intSHSeq).CRNumber = strCRNumber
																			objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).HeaderCustomsProcessingCodes(intSHSeq).UserID = strUserID
																			' A processing code shares its parent's
																			' SequenceNumber. AdditionalSequenceNumber numbers
																			' it from 1 within that parent.
																			objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).HeaderCustomsProcessingCodes(intSHSeq).SequenceNumber = objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).SequenceNumber
																			objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).HeaderCustomsProcessingCodes(intSHSeq).AdditionalSequenceNumber = intSHSeq + 1

																			' A For Each over an XmlNode walks its child nodes,
																			' so this visits the same children as
																			' xmlNode4.ChildNodes.
																			For Each xmlNode5 As System.Xml.XmlNode In xmlNode4
																				strNodeName = xmlNode5.Name
																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						Case "cbc:ProcessingCodeOne" : objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).HeaderCustomsProcessingCodes(intSHSeq).ProcessingCodeOne = xmlNode5.InnerText.Trim
																						Case "cbc:ProcessingCodeTwo" : objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).HeaderCustomsProcessingCodes(intSHSeq).ProcessingCodeTwo = xmlNode5.InnerText.Trim
																						Case "cbc:ProcessingCodeThree" : objInPaymentUpdatePermit.InPayment.HeaderCustomsProcedureCodes(intHBCountR).HeaderCustomsProcessingCodes(intSHSeq).ProcessingCodeThree = xmlNode5.InnerText.Trim
																					End Select
																				End If
																			Next

																			intSHSeq += 1
																	End Select
																End If
															Next
															' The procedure-code index moves to the next entry
															' and the processing-code index restarts for it.
															intHBCountR += 1
															intSHSeq = 0
													End Select
												End If
											Next
											' Reset here so the Cargo, Transport and later
											' sections start their own indexes at 0.
											intHBCountR = 0
											intSHSeq = 0

										' Cargo scalar elements overwrite fields of the single
										' Cargo object. Each cac:TransportEquipment appends its
										' own list entry.
										Case "ipt:Cargo"
											For Each xmlNode3 As System.Xml.XmlNode In nList3
												nList4 = xmlNode3.ChildNodes
												strNodeName = xmlNode3.Name
												If Not strNodeName = "#text" Then
													Select Case strNodeName
														Case "cbc:CargoPackingType" : objInPaymentUpdatePermit.InPayment.Cargo.CargoPackingType = xmlNode3.InnerText.Trim

														' cbc:LocationName goes into the NameAddress field.
														' No separate address element is read for release or
														' receipt locations.
														Case "cac:ReleaseLocation"

															For Each xmlNode4 As System.Xml.XmlNode In nList4
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cbc:LocationCode" : objInPaymentUpdatePermit.InPayment.Cargo.ReleaseLocationCode = xmlNode4.InnerText.Trim
																		Case "cbc:LocationName" : objInPaymentUpdatePermit.InPayment.Cargo.ReleaseLocationNameAddress = xmlNode4.InnerText.Trim
																	End Select
																End If
															Next

														Case "cac:ReceiptLocation"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cbc:LocationCode" : objInPaymentUpdatePermit.InPayment.Cargo.ReceiptLocationCode = xmlNode4.InnerText.Trim
																		Case "cbc:LocationName" : objInPaymentUpdatePermit.InPayment.Cargo.ReceiptLocationNameAddress = xmlNode4.InnerText.Trim
																	End Select
																End If
															Next

														' Only the code is read for the storage location.
														' Any name element is ignored.
														Case "cac:StorageLocation"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cbc:LocationCode" : objInPaymentUpdatePermit.InPayment.Cargo.StorageLocationCode = xmlNode4.InnerText.Trim
																	End Select
																End If
															Next

														Case "cac:TransportEquipment"
															' Each TransportEquipment adds one entry, indexed by
															' intHBCountR. The index advances after the block
															' and is reset when the Cargo section ends.
															objInPaymentUpdatePermit.InPayment.CargoTransportEquipments.Add(New TradEPermit.UC.CargoTransportEquipment)
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																nList5 = xmlNode4.ChildNodes
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then

																	' Past 99 entries the new equipment is still added
																	' to the list, but its fields are not filled.
																	If intHBCountR < 99 Then
																		objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).JobNumber = strJobNumber
																		objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).CRNumber = strCRNumber
																		objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).UserID = strUserID
																		' With default numbering, the second
																		' TransportEquipment in the Cargo section is written
																		' at index 1 with SequenceNumber 2.
																		objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).SequenceNumber = intHBCountR + 1

																		Select Case strNodeName
																			Case "cbc:SequenceNumeric" : objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).SequenceNumber = Convert.ToInt32(xmlNode4.InnerText.Trim)
																			Case "cbc:EquipmentID" : objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).EquipmentID = xmlNode4.InnerText.Trim

																			Case "cbc:SizeTypeCode"
																				' The three fields are cleared first, so a short
																				' code leaves no part of an earlier value behind.
																				objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).SizeTypeCode = String.Empty
																				objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).SizeCode = String.Empty
																				objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).TypeCode = String.Empty

																				' The size/type code is split by position.
																				' Characters 1-3 go to TypeCode and characters 4-8
																				' go to SizeCode; for example, "ABCDE" gives
																				' TypeCode "ABC" and SizeCode "DE". Mid returns a
																				' shorter or empty string instead of throwing when
																				' the text is short.
																				objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).TypeCode = Mid(xmlNode4.InnerText.Trim, 1, 3)
																				' Worked example with longer text: for "ABCDEFGHIJ",
																				' TypeCode is "ABC" and SizeCode is "DEFGH".
																				' Characters past the eighth appear only in
																				' SizeTypeCode.
																				objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).SizeCode = Mid(xmlNode4.InnerText.Trim, 4, 5)
																				' SizeTypeCode keeps the full trimmed text whatever
																				' its length.
																				objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).SizeTypeCode = xmlNode4.InnerText.Trim

																			' The weight is parsed as a whole number, so text
																			' with a decimal point throws.
																			Case "cbc:EquipmentWeightMeasureNumeric" : objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).EquipmentWeightMeasureNumeric = Convert.ToInt32(xmlNode4.InnerText.Trim)

																			' Only one seal ID is kept per equipment. A second
																			' cbc:SealID in the same equipment replaces the
																			' first.
																			Case "cac:TransportEquipmentSeal"
																				For Each xmlNode5 As System.Xml.XmlNode In nList5
																					strNodeName = xmlNode5.Name
																					If Not strNodeName = "#text" Then
																						Select Case strNodeName
																							Case "cbc:SealID" : objInPaymentUpdatePermit.InPayment.CargoTransportEquipments(intHBCountR).TransportEquipmentSealID = xmlNode5.InnerText.Trim
																						End Select
																					End If
																				Next

																		End Select
																	End If
																End If
															Next
															intHBCountR += 1
														' Same rule as the declaration indicator: only
														' "True" or "False" is accepted.
														Case "cbc:SupplyIndicator" : objInPaymentUpdatePermit.InPayment.Cargo.SupplyIndicator = Convert.ToBoolean(xmlNode3.InnerText.Trim)
													End Select
												End If
											Next
											intHBCountR = 0

										' Transport entries are addressed through intHBCountR,
										' which is 0 on entry because the Header and Cargo
										' sections reset it when they end.
										Case "ipt:Transport"

											For Each xmlNode3 As System.Xml.XmlNode In nList3
												nList4 = xmlNode3.ChildNodes
												strNodeName = xmlNode3.Name
												If Not strNodeName = "#text" Then
													Select Case strNodeName
														Case "cac:InwardTransport"
															objInPaymentUpdatePermit.InPayment.Transports.Add(New TradEPermit.UC.Transport)
															objInPaymentUpdatePermit.InPayment.Transports(intHBCountR).JobNumber = strJobNumber
															objInPaymentUpdatePermit.InPayment.Transports(intHBCountR).CRNumber = strCRNumber
															objInPaymentUpdatePermit.InPayment.Transports(intHBCountR).UserID = strUserID
															' Transports read from InwardTransport are marked
															' with direction IN.
															objInPaymentUpdatePermit.InPayment.Transports(intHBCountR).Direction = "IN"

															For Each xmlNode4 As System.Xml.XmlNode In nList4
																nList5 = xmlNode4.ChildNodes
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then

																	Select Case strNodeName
																		Case "cac:TransportMeans"
																			' The TransportMeans children are switched without a
																			' #text check. Whitespace nodes match no case.
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name
																				Select Case strNodeName
																					Case "cac:TransportMode"
																						For Each xmlNode6 As System.Xml.XmlNode In nList6
																							nList7 = xmlNode6.ChildNodes
																							strNodeName = xmlNode6.Name
																							If Not strNodeName = "#text" Then
																								Select Case strNodeName
																									' The element-to-field mapping differs in name.
																									' ConveyanceReferenceNumber is stored as TransportID
																									' and TransportIdentifier as VesselName, so changes
																									' to the mapping must follow these lines rather than
																									' the field names.
																									Case "cbc:ModeCode" : objInPaymentUpdatePermit.InPayment.Transports(intHBCountR).TransportModeCode = xmlNode6.InnerText.Trim
																									Case "cbc:ConveyanceReferenceNumber" : objInPaymentUpdatePermit.InPayment.Transports(intHBCountR).TransportID = xmlNode6.InnerText.Trim
																									Case "cbc:TransportIdentifier" : objInPaymentUpdatePermit.InPayment.Transports(intHBCountR).VesselName = xmlNode6.InnerText.Trim
																								End Select
																							End If
																						Next

																					' The MAWB/OUCR/OBL number is read at the
																					' TransportMeans level, beside cac:TransportMode,
																					' not inside it.
																					Case "cbc:MAWBOUCROBLNumber" : objInPaymentUpdatePermit.InPayment.Transports(intHBCountR).MAWBOUCROBLNumber = xmlNode5.InnerText.Trim

																				End Select
																			Next

																		' Only the first eight characters, YYYYMMDD, are
																		' read, so a trailing time part is ignored. Text
																		' shorter than eight characters throws.
																		Case "cbc:ArrivalDate" : objInPaymentUpdatePermit.InPayment.Transports(intHBCountR).ArrivalDate = New Date(Convert.ToInt32(xmlNode4.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode4.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode4.InnerText.Trim.Substring(6, 2)))
																		Case "cbc:LoadingPort" : objInPaymentUpdatePermit.InPayment.Transports(intHBCountR).LoadingPort = xmlNode4.InnerText.Trim

																	End Select
																End If
															Next
													End Select
												End If
											Next
											intHBCountR = 0

										' Each recognised party element creates a new Party, fills
										' it from its children and appends it to Parties. The type
										' code is used both as the key suffix and as Type: DT for
										' the declarant, AE for the declaring agent, FW for the
										' freight forwarder, CG for the inward carrier agent, IM
										' for the importer and CC for the claimant.
										Case "ipt:Party"

											For Each xmlNode3 As System.Xml.XmlNode In nList3
												nList4 = xmlNode3.ChildNodes
												strNodeName = xmlNode3.Name
												If Not strNodeName = "#text" Then
													Select Case strNodeName
														Case "cac:DeclarantParty"
															' The party key joins the job number, CR number,
															' user ID and the two-letter type code. Each party
															' type therefore gets one key per job.
															objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "DT")
															objParty.JobNumber = strJobNumber
															objParty.CRNumber = strCRNumber
															objParty.UserID = strUserID
															objParty.Type = "DT"

															For Each xmlNode4 As System.Xml.XmlNode In nList4
																nList5 = xmlNode4.ChildNodes
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName

																		Case "cac:PersonInformation"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name
																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						' The declarant's cbc:CodeValue goes into ICNumber.
																						' A repeated one replaces the earlier value.
																						Case "cbc:CodeValue" : objParty.ICNumber = xmlNode5.InnerText.Trim
																						Case "cbc:Name"
																							' Only the first non-empty name is kept; later names
																							' are ignored.
																							If Len(objParty.Name1) <= 0 Then
																								If Len(xmlNode5.InnerText.Trim) > 0 Then
																									objParty.Name1 = xmlNode5.InnerText.Trim
																								End If
																							End If
																					End Select
																				End If
																			Next

																		Case "cbc:Telephone"
																			' The telephone is read directly under
																			' cac:DeclarantParty. The last one wins.
																			objParty.TelephoneNumber = xmlNode4.InnerText.Trim
																	End Select
																End If
															Next
															' The party is appended once, after all its children
															' are read. An empty DeclarantParty block still adds
															' a party that holds only its keys and type.
															objInPaymentUpdatePermit.InPayment.Parties.Add(objParty)

														' Agent, forwarder and carrier parties read
														' identification and name blocks, not person
														' information. Their IDs go into PartyCRNumber
														' rather than ICNumber.
														Case "cac:DeclaringAgentParty"
															objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "AE")
															objParty.JobNumber = strJobNumber
															objParty.CRNumber = strCRNumber
															objParty.UserID = strUserID
															objParty.Type = "AE"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																nList5 = xmlNode4.ChildNodes
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cac:PartyIdentification"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name
																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						' If several cbc:ID elements appear, the last one is
																						' kept.
																						Case "cbc:ID" : objParty.PartyCRNumber = xmlNode5.InnerText.Trim
																					End Select
																				End If
																			Next

																		Case "cac:PartyName"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name
																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						Case "cbc:Name"
																							' PartyName1 holds at most 50 characters of the
																							' first name.
																							If Len(objParty.PartyName1) <= 0 Then
																								' Worked example: a 120-character first name stores
																								' characters 1 to 50 in PartyName1. A first name of
																								' 50 characters or fewer is stored whole.
																								If Len(xmlNode5.InnerText.Trim) > 50 Then
																									objParty.PartyName1 = Mid(xmlNode5.InnerText.Trim, 1, 50)
																								Else
																									objParty.PartyName1 = xmlNode5.InnerText.Trim
																								End If
																							ElseIf Len(objParty.PartyName2) <= 0 Then
																								If Len(xmlNode5.InnerText.Trim) > 50 Then
																									objParty.PartyName2 = Mid(xmlNode5.InnerText.Trim, 51, 50)
																								Else
																									objParty.PartyName2 = xmlNode5.InnerText.Trim
																								End If
																							End If
																					End Select
																				End If

																			Next
																	End Select
																End If

															Next
															objInPaymentUpdatePermit.InPayment.Parties.Add(objParty)

														Case "cac:FreightForwarderParty"
															' Same identification and name handling as the
															' declaring agent, with type FW.
															objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "FW")
															objParty.JobNumber = strJobNumber
															objParty.CRNumber = strCRNumber
															objParty.UserID = strUserID
															objParty.Type = "FW"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																nList5 = xmlNode4.ChildNodes
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cac:PartyIdentification"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name
																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						Case "cbc:ID" : objParty.PartyCRNumber = xmlNode5.InnerText.Trim
																					End Select
																				End If

																			Next

																		Case "cac:PartyName"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name
																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						Case "cbc:Name"
																							If Len(objParty.PartyName1) <= 0 Then
																								If Len(xmlNode5.InnerText.Trim) > 50 Then
																									objParty.PartyName1 = Mid(xmlNode5.InnerText.Trim, 1, 50)
																								Else
																									objParty.PartyName1 = xmlNode5.InnerText.Trim
																								End If
																							ElseIf Len(objParty.PartyName2) <= 0 Then
																								If Len(xmlNode5.InnerText.Trim) > 50 Then
																									objParty.PartyName2 = Mid(xmlNode5.InnerText.Trim, 51, 50)
																								Else
																									objParty.PartyName2 = xmlNode5.InnerText.Trim
																								End If
																							End If
																					End Select
																				End If
																			Next
																	End Select
																End If

															Next
															objInPaymentUpdatePermit.InPayment.Parties.Add(objParty)

														Case "cac:InwardCarrierAgentParty"
															' Same identification and name handling as the
															' declaring agent, with type CG.
															objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "CG")
															objParty.JobNumber = strJobNumber
															objParty.CRNumber = strCRNumber
															objParty.UserID = strUserID
															objParty.Type = "CG"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																nList5 = xmlNode4.ChildNodes
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cac:PartyIdentification"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name
																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						Case "cbc:ID" : objParty.PartyCRNumber = xmlNode5.InnerText.Trim
																					End Select
																				End If

																			Next

																		Case "cac:PartyName"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name
																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						Case "cbc:Name"
																							If Len(objParty.PartyName1) <= 0 Then
																								If Len(xmlNode5.InnerText.Trim) > 50 Then
																									objParty.PartyName1 = Mid(xmlNode5.InnerText.Trim, 1, 50)
																								Else
																									objParty.PartyName1 = xmlNode5.InnerText.Trim
																								End If
																							ElseIf Len(objParty.PartyName2) <= 0 Then
																								If Len(xmlNode5.InnerText.Trim) > 50 Then
																									objParty.PartyName2 = Mid(xmlNode5.InnerText.Trim, 51, 50)
																								Else
																									objParty.PartyName2 = xmlNode5.InnerText.Trim
																								End If
																							End If
																					End Select
																				End If
																			Next
																	End Select
																End If

															Next
															objInPaymentUpdatePermit.InPayment.Parties.Add(objParty)

														' The importer uses the same structure as the agent
														' parties but a shorter name limit.
														Case "cac:ImporterParty"
															objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "IM")
															objParty.JobNumber = strJobNumber
															objParty.CRNumber = strCRNumber
															objParty.UserID = strUserID
															objParty.Type = "IM"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																nList5 = xmlNode4.ChildNodes
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cac:PartyIdentification"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name
																				' Only cbc:ID is matched, so text nodes need no
																				' separate check.
																				If strNodeName.Equals("cbc:ID") Then
																					objParty.PartyCRNumber = xmlNode5.InnerText.Trim
																				End If
																			Next

																		Case "cac:PartyName"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name

																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						Case "cbc:Name"
																							If Len(objParty.PartyName1) <= 0 Then
																								' Importer names are cut at 35 characters rather
																								' than the 50 used for the other parties.
																								If Len(xmlNode5.InnerText.Trim) > 35 Then
																									' Worked example: a 40-character first name keeps
																									' characters 1 to 35 in PartyName1, and the last
																									' five characters are dropped.
																									objParty.PartyName1 = Mid(xmlNode5.InnerText.Trim, 1, 35)
																								Else
																									objParty.PartyName1 = xmlNode5.InnerText.Trim
																								End If
																							ElseIf Len(objParty.PartyName2) <= 0 Then
																								If Len(xmlNode5.InnerText.Trim) > 35 Then
																									objParty.PartyName2 = Mid(xmlNode5.InnerText.Trim, 36, 35)
																								Else
																									objParty.PartyName2 = xmlNode5.InnerText.Trim
																								End If
																							End If
																					End Select
																				End If
																			Next
																	End Select
																End If
															Next
															objInPaymentUpdatePermit.InPayment.Parties.Add(objParty)

														' The claimant's identification and name sit one
														' level deeper, under cac:PartyDetail. Its IC number
														' and a fallback name come from
														' cac:ClaimantInformation.
														Case "cac:ClaimantParty"

															objParty = New TradEPermit.UC.Party(strJobNumber & strCRNumber & strUserID & "CC")
															objParty.JobNumber = strJobNumber
															objParty.CRNumber = strCRNumber
															objParty.UserID = strUserID
															objParty.Type = "CC"

															For Each xmlNode4 As System.Xml.XmlNode In nList4
																nList5 = xmlNode4.ChildNodes
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cac:PartyDetail"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name
																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						Case "cac:PartyIdentification"
																							For Each xmlNode6 As System.Xml.XmlNode In nList6
																								nList7 = xmlNode6.ChildNodes
																								strNodeName = xmlNode6.Name
																								If strNodeName.Equals("cbc:ID") Then
																									objParty.PartyCRNumber = xmlNode6.InnerText.Trim
																								End If
																							Next

																						Case "cac:PartyName"
																							For Each xmlNode6 As System.Xml.XmlNode In nList6
																								nList7 = xmlNode6.ChildNodes
																								strNodeName = xmlNode6.Name

																								If Not strNodeName = "#text" Then
																									Select Case strNodeName
																										Case "cbc:Name"
																											If Len(objParty.PartyName1) <= 0 Then
																												If Len(xmlNode6.InnerText.Trim) > 50 Then
																													objParty.PartyName1 = Mid(xmlNode6.InnerText.Trim, 1, 50)
																												Else
																													objParty.PartyName1 = xmlNode6.InnerText.Trim
																												End If
																											ElseIf Len(objParty.PartyName2) <= 0 Then
																												If Len(xmlNode6.InnerText.Trim) > 50 Then
																													objParty.PartyName2 = Mid(xmlNode6.InnerText.Trim, 51, 50)
																												Else
																													objParty.PartyName2 = xmlNode6.InnerText.Trim
																												End If
																											End If
																									End Select
																								End If
																							Next
																					End Select
																				End If
																			Next

																		Case "cac:ClaimantInformation"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name

																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						' ClaimantInformation's cbc:CodeValue is the
																						' claimant's only source for ICNumber.
																						Case "cbc:CodeValue" : objParty.ICNumber = xmlNode5.InnerText.Trim
																						Case "cbc:Name"
																							' This name fills PartyName1 only when PartyDetail
																							' has not already set it, and it is not cut to 50
																							' characters. Which name wins therefore depends on
																							' whether PartyDetail or ClaimantInformation comes
																							' first.
																							If Len(objParty.PartyName1) <= 0 Then
																								If Len(xmlNode5.InnerText.Trim) > 0 Then
																									objParty.PartyName1 = xmlNode5.InnerText.Trim
																								End If
																							End If
																					End Select
																				End If
																			Next

																	End Select
																End If
															Next
															objInPaymentUpdatePermit.InPayment.Parties.Add(objParty)
													End Select
												End If
											Next

										Case "cac:Licence"
											' The counter starts at 1, so the limit of 5 keeps at
											' most four licences. The counter still advances past
											' the limit.
											If intHBCountLI < 5 Then
												' Licences are appended and addressed by Count - 1,
												' so existing entries in the list do not affect
												' where this one is written.
												objInPaymentUpdatePermit.InPayment.Licences.Add(New TradEPermit.UC.Licence)
												objInPaymentUpdatePermit.InPayment.Licences(objInPaymentUpdatePermit.InPayment.Licences.Count - 1).JobNumber = strJobNumber
												objInPaymentUpdatePermit.InPayment.Licences(objInPaymentUpdatePermit.InPayment.Licences.Count - 1).CRNumber = strCRNumber
												objInPaymentUpdatePermit.InPayment.Licences(objInPaymentUpdatePermit.InPayment.Licences.Count - 1).UserID = strUserID
												' IDNumber takes the whole inner text of
												' cac:Licence, which joins the text of all its
												' descendants.
												objInPaymentUpdatePermit.InPayment.Licences(objInPaymentUpdatePermit.InPayment.Licences.Count - 1).IDNumber = xmlNode2.InnerText.Trim
												objInPaymentUpdatePermit.InPayment.Licences(objInPaymentUpdatePermit.InPayment.Licences.Count - 1).SequenceNumber = intHBCountLI + 1
											End If
											intHBCountLI += 1

										Case "cac:SupportingDocumentReference"
											' At most ten supporting documents are kept; further
											' ones are skipped without reading them.
											If intHBCountS < 10 Then
												' Each document is built as a standalone object and
												' appended after its fields are read. Invoices and
												' items work the other way: they are appended first
												' and then filled by index.
												Dim objSupDoc As New TradEPermit.UC.SupportingDocRef

												objSupDoc.JobNumber = strJobNumber
												objSupDoc.CRNumber = strCRNumber
												objSupDoc.UserID = strUserID
												' intHBCountS is never reset, so document numbering
												' continues across several Declaration sections in
												' one message.
												objSupDoc.SequenceNumber = intHBCountS + 1
												For Each xmlNode3 As System.Xml.XmlNode In nList3
													strNodeName = xmlNode3.Name
													If Not strNodeName = "#text" Then
														Select Case strNodeName
															Case "cbc:DocumentID" : objSupDoc.DocumentID = xmlNode3.InnerText.Trim
															Case "cbc:Filename" : objSupDoc.FileName = xmlNode3.InnerText.Trim
														End Select
													End If
												Next
												objInPaymentUpdatePermit.InPayment.SupportingDocRefs.Add(objSupDoc)
												intHBCountS += 1
											End If

										Case "cac:Invoice"
											' At most 20 invoices are filled. The counter still
											' advances for each skipped invoice and is reset when
											' the Declaration ends.
											If intHBCountI < 20 Then
												' The invoice is appended and then addressed by
												' intHBCountI. This assumes the Invoices list is
												' empty when the Declaration starts, so that the
												' counter equals the new entry's index.
												objInPaymentUpdatePermit.InPayment.Invoices.Add(New TradEPermit.UC.Invoice)
												objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).JobNumber = strJobNumber
												objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).CRNumber = strCRNumber
												objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).UserID = strUserID
												' Worked example: the fourth invoice is written at
												' index 3 with SequenceNumber 4.
												objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).SequenceNumber = intHBCountI + 1
												For Each xmlNode3 As System.Xml.XmlNode In nList3
													nList4 = xmlNode3.ChildNodes
													strNodeName = xmlNode3.Name
													If Not strNodeName = "#text" Then
														Select Case strNodeName
															Case "cbc:InvoiceNumber" : objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).InvoiceNumber = xmlNode3.InnerText.Trim
															' Same rule as the arrival date: only the first
															' eight characters are read as YYYYMMDD, and shorter
															' text throws.
															Case "cbc:InvoiceDate" : objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).InvoiceDate = New Date(Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(6, 2)))
															Case "cac:SupplierManufacturerParty"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	strNodeName = xmlNode4.Name
																	If Not strNodeName = "#text" Then
																		Select Case strNodeName
																			' A repeated supplier code replaces the earlier one.
																			Case "cbc:CodeValue" : objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).SupplierManufacturerCode = xmlNode4.InnerText.Trim
																			Case "cbc:Name"
																				' The first supplier name fills Name1 and the second
																				' fills Name2; any further names are ignored.
																				If Len(objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).SupplierManufacturerName1) <= 0 Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).SupplierManufacturerName1 = xmlNode4.InnerText.Trim
																				ElseIf Len(objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).SupplierManufacturerName2) <= 0 Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).SupplierManufacturerName2 = xmlNode4.InnerText.Trim
																				End If

																		End Select
																	End If
																Next

															Case "cbc:UnitPriceTermType" : objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).UnitPriceTermType = xmlNode3.InnerText.Trim

															Case "cac:TotalInvoiceValue"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	nList5 = xmlNode4.ChildNodes
																	strNodeName = xmlNode4.Name
																	If Not strNodeName = "#text" Then
																		Select Case strNodeName
																			Case "cbc:Amount"
																				If Len(xmlNode4.InnerText.Trim) Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).TotalInvoiceAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				Else
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).TotalInvoiceAmount = 0
																				End If

																				' The currency is taken from the currencyID
																				' attribute wherever it appears among the
																				' attributes.
																				For Each xmlAttr1 As System.Xml.XmlAttribute In xmlNode4.Attributes
																					If xmlAttr1.Name = "currencyID" Then
																						' The attribute value is stored as it appears,
																						' without Trim.
																						objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).TotalInvoiceCurrencyCode = xmlAttr1.Value
																					End If
																				Next
																			' The exchange rate follows the same
																			' empty-means-zero rule as the amount.
																			Case "cbc:ExchangeRate"
																				If Len(xmlNode4.InnerText.Trim) Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).TotalInvoiceExchangeRate = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				Else
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).TotalInvoiceExchangeRate = 0
																				End If
																		End Select
																	End If
																Next
															' FreightCharge, InsuranceCharge and
															' OtherTaxableCharge follow the TotalInvoiceValue
															' pattern and add a ChargePercent. Each numeric
															' element maps empty text to 0 and takes its
															' currency from a currencyID attribute.
															Case "cac:FreightCharge"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	strNodeName = xmlNode4.Name
																	If Not strNodeName = "#text" Then
																		Select Case strNodeName
																			Case "cbc:Amount"
																				If Len(xmlNode4.InnerText.Trim) Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).FreightChargeAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				Else
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).FreightChargeAmount = 0
																				End If

																				For Each xmlAttr1 As System.Xml.XmlAttribute In xmlNode4.Attributes
																					If xmlAttr1.Name = "currencyID" Then
																						objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).FreightChargeCurrencyCode = xmlAttr1.Value
																					End If
																				Next
																			Case "cbc:ExchangeRate"
																				If Len(xmlNode4.InnerText.Trim) Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).FreightChargeExchangeRate = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				Else
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).FreightChargeExchangeRate = 0
																				End If
																			Case "cbc:ChargePercent"
																				If Len(xmlNode4.InnerText.Trim) Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).FreightChargePercent = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				Else
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).FreightChargePercent = 0
																				End If
																		End Select
																	End If
																Next
															' Insurance charges use the same amount, currency,
															' rate and percent handling as freight charges,
															' writing to the Insurance fields.
															Case "cac:InsuranceCharge"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	strNodeName = xmlNode4.Name
																	If Not strNodeName = "#text" Then
																		Select Case strNodeName
																			Case "cbc:Amount"
																				If Len(xmlNode4.InnerText.Trim) Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).InsuranceChargeAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				Else
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).InsuranceChargeAmount = 0
																				End If

																				For Each xmlAttr1 As System.Xml.XmlAttribute In xmlNode4.Attributes
																					If xmlAttr1.Name = "currencyID" Then
																						objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).InsuranceChargeCurrencyCode = xmlAttr1.Value
																					End If
																				Next

																			Case "cbc:ExchangeRate"
																				If Len(xmlNode4.InnerText.Trim) Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).InsuranceChargeExchangeRate = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				Else
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).InsuranceChargeExchangeRate = 0
																				End If
																			Case "cbc:ChargePercent"
																				If Len(xmlNode4.InnerText.Trim) Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).InsuranceChargePercent = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				Else
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).InsuranceChargePercent = 0
																				End If
																		End Select
																	End If
																Next

															' Other taxable charges use the same handling again,
															' writing to the OtherTaxableCharge fields.
															Case "cac:OtherTaxableCharge"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	strNodeName = xmlNode4.Name

																	If Not strNodeName = "#text" Then
																		Select Case strNodeName
																			Case "cbc:Amount"
																				If Len(xmlNode4.InnerText.Trim) Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).OtherTaxableChargeAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				Else
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).OtherTaxableChargeAmount = 0
																				End If

																				For Each xmlAttr1 As System.Xml.XmlAttribute In xmlNode4.Attributes
																					If xmlAttr1.Name = "currencyID" Then
																						objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).OtherTaxableChargeCurrencyCode = xmlAttr1.Value
																					End If
																				Next

																			Case "cbc:ExchangeRate"
																				If Len(xmlNode4.InnerText.Trim) Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).OtherTaxableChargeExchangeRate = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				Else
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).OtherTaxableChargeExchangeRate = 0
																				End If
																			Case "cbc:ChargePercent"
																				If Len(xmlNode4.InnerText.Trim) Then
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).OtherTaxableChargePercent = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				Else
																					objInPaymentUpdatePermit.InPayment.Invoices(intHBCountI).OtherTaxableChargePercent = 0
																				End If
																		End Select
																	End If
																Next
														End Select
													End If
												Next
											End If
											intHBCountI += 1

										Case "ipt:Item"
											' At most 50 items are kept. SequenceNumber starts as
											' the position from 1 and is overridden by an explicit
											' cbc:ItemSequenceNumeric.
											If intHBCountII < 50 Then
												' Items are appended and addressed by intHBCountII.
												' This assumes Items is empty when the Declaration
												' starts, so that the counter equals the new entry's
												' index.
												objInPaymentUpdatePermit.InPayment.Items.Add(New TradEPermit.UC.Item)

												objInPaymentUpdatePermit.InPayment.Items(intHBCountII).JobNumber = strJobNumber
												objInPaymentUpdatePermit.InPayment.Items(intHBCountII).CRNumber = strCRNumber
												objInPaymentUpdatePermit.InPayment.Items(intHBCountII).UserID = strUserID
												objInPaymentUpdatePermit.InPayment.Items(intHBCountII).SequenceNumber = intHBCountII + 1
												For Each xmlNode3 As System.Xml.XmlNode In nList3
													nList4 = xmlNode3.ChildNodes
													strNodeName = xmlNode3.Name
													If Not strNodeName = "#text" Then
														Select Case strNodeName
															' An explicit item number replaces the default
															' position-based sequence.
															Case "cbc:ItemSequenceNumeric" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).SequenceNumber = Convert.ToInt32(xmlNode3.InnerText.Trim)
															' The HS code is stored as text with no format
															' check.
															Case "cbc:ItemHarmonizedSystemCode" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).HSCode = xmlNode3.InnerText.Trim
															Case "cbc:GoodsDescription"
																' Each GoodsDescription adds its own
																' ItemDescription, indexed by intDescSeq. That index
																' restarts at 0 for every item.
																objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions.Add(New TradEPermit.UC.ItemDescription)

																' The description's ItemNumber is the item's
																' position from 1, not any value from
																' cbc:ItemSequenceNumeric.
																objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).JobNumber = strJobNumber
																objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).CRNumber = strCRNumber
																objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).UserID = strUserID
																' Goods descriptions are tagged GDS. No other
																' DescriptionType is set in this method.
																objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).DescriptionType = "GDS"
																objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).ItemNumber = intHBCountII + 1

																If Len(objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description1) <= 0 Then
																	If Len(xmlNode3.InnerText.Trim) > 50 Then
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description1 = Mid(xmlNode3.InnerText.Trim, 1, 50)
																	Else
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description1 = xmlNode3.InnerText.Trim
																	End If
																ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description2) <= 0 Then
																	If Len(xmlNode3.InnerText.Trim) > 100 Then
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description2 = Mid(xmlNode3.InnerText.Trim, 51, 50)
																	Else
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description2 = xmlNode3.InnerText.Trim
																	End If
																ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description3) <= 0 Then
																	If Len(xmlNode3.InnerText.Trim) > 150 Then
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description3 = Mid(xmlNode3.InnerText.Trim, 101, 50)
																	Else
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description3 = xmlNode3.InnerText.Trim
																	End If
																ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description4) <= 0 Then
																	If Len(xmlNode3.InnerText.Trim) > 200 Then
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description4 = Mid(xmlNode3.InnerText.Trim, 151, 50)
																	Else
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description4 = xmlNode3.InnerText.Trim
																	End If
																ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description5) <= 0 Then
																	If Len(xmlNode3.InnerText.Trim) > 250 Then
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description5 = Mid(xmlNode3.InnerText.Trim, 201, 50)
																	Else
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description5 = xmlNode3.InnerText.Trim
																	End If
																ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description6) <= 0 Then
																	If Len(xmlNode3.InnerText.Trim) > 300 Then
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description6 = Mid(xmlNode3.InnerText.Trim, 251, 50)
																	Else
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description6 = xmlNode3.InnerText.Trim
																	End If
																ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description7) <= 0 Then
																	If Len(xmlNode3.InnerText.Trim) > 350 Then
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description7 = Mid(xmlNode3.InnerText.Trim, 301, 50)
																	Else
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description7 = xmlNode3.InnerText.Trim
																	End If
																ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description8) <= 0 Then
																	If Len(xmlNode3.InnerText.Trim) > 400 Then
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description8 = Mid(xmlNode3.InnerText.Trim, 351, 50)
																	Else
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description8 = xmlNode3.InnerText.Trim
																	End If
																ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description9) <= 0 Then
																	If Len(xmlNode3.InnerText.Trim) > 450 Then
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description9 = Mid(xmlNode3.InnerText.Trim, 401, 50)
																	Else
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description9 = xmlNode3.InnerText.Trim
																	End If
																ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description10) <= 0 Then
																	If Len(xmlNode3.InnerText.Trim) > 500 Then
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description10 = Mid(xmlNode3.InnerText.Trim, 451, 50)
																	Else
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description10 = xmlNode3.InnerText.Trim
																	End If
																ElseIf Len(objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description11) <= 0 Then
																	If Len(xmlNode3.InnerText.Trim) > 500 Then
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description11 = Mid(xmlNode3.InnerText.Trim, 501, 50)
																	Else
																		objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemDescriptions(intDescSeq).Description11 = xmlNode3.InnerText.Trim
																	End If
																End If

																intDescSeq += 1

															Case "cac:ItemQuantity"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	nList5 = xmlNode4.ChildNodes
																	strNodeName = xmlNode4.Name
																	If Not strNodeName = "#text" Then
																		Select Case strNodeName
																			Case "cbc:HarmonizedSystemQuantity"
																				objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemQuantity = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				' The unit is taken only when the element's first
																				' attribute is unitCode. An element without
																				' attributes cannot be handled here.
																				If xmlNode4.Attributes.Count > 0 AndAlso xmlNode4.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemUOM = xmlNode4.Attributes(0).Value
																			Case "cbc:TotalDutiableQuantity"
																				objInPaymentUpdatePermit.InPayment.Items(intHBCountII).TotalDutiableQuantity = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				If xmlNode4.Attributes.Count > 0 AndAlso xmlNode4.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intHBCountII).TotalDutiableUOM = xmlNode4.Attributes(0).Value
																			Case "cbc:DutiableQuantity"
																				objInPaymentUpdatePermit.InPayment.Items(intHBCountII).DutiableQuantity = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				If xmlNode4.Attributes.Count > 0 AndAlso xmlNode4.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intHBCountII).DutiableUOM = xmlNode4.Attributes(0).Value
																			Case "cbc:AlcoholPercent"
																				objInPaymentUpdatePermit.InPayment.Items(intHBCountII).AlcoholPercentQuantity = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		End Select
																	End If
																Next

															Case "cbc:OriginCountry" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).CountryOrigin = xmlNode3.InnerText.Trim

															' This loop has no #text check. Whitespace nodes
															' match no case and are passed over.
															Case "cac:TransactionValue"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	nList5 = xmlNode4.ChildNodes
																	strNodeName = xmlNode4.Name
																	Select Case strNodeName
																		Case "cbc:ItemCIFFOBValue"
																			' The CIF/FOB value and last selling price are plain
																			' numbers. No currency attribute is read for them.
																			objInPaymentUpdatePermit.InPayment.Items(intHBCountII).CIFFOBAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)

																		Case "cbc:LastSellingPriceValue"
																			objInPaymentUpdatePermit.InPayment.Items(intHBCountII).LastSellingPriceAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)

																		Case "cac:UnitPriceValue"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				strNodeName = xmlNode5.Name
																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						Case "cbc:Amount"
																							objInPaymentUpdatePermit.InPayment.Items(intHBCountII).UnitPriceAmount = Convert.ToDouble(xmlNode5.InnerText.Trim)
																							' As with quantities, only the first attribute is
																							' checked for currencyID.
																							If xmlNode5.Attributes(0).Name = "currencyID" Then objInPaymentUpdatePermit.InPayment.Items(intHBCountII).UnitPriceCurrencyCode = xmlNode5.Attributes(0).Value
																						Case "cbc:ExchangeRate"
																							objInPaymentUpdatePermit.InPayment.Items(intHBCountII).UnitPriceExchangeRate = Convert.ToDouble(xmlNode5.InnerText.Trim)
																					End Select
																				End If
																			Next

																		' The optional item charge has an amount, a currency
																		' and an exchange rate, stored on the item itself
																		' rather than as a list entry.
																		Case "cac:OptionalItemCharge"
																			For Each xmlNode5 As System.Xml.XmlNode In nList5
																				nList6 = xmlNode5.ChildNodes
																				strNodeName = xmlNode5.Name
																				If Not strNodeName = "#text" Then
																					Select Case strNodeName
																						Case "cbc:Amount"
																							objInPaymentUpdatePermit.InPayment.Items(intHBCountII).OptionalItemChargeAmount = Convert.ToDouble(xmlNode5.InnerText.Trim)
																							If xmlNode5.Attributes(0).Name = "currencyID" Then objInPaymentUpdatePermit.InPayment.Items(intHBCountII).OptionalItemChargeCurrencyCode = xmlNode5.Attributes(0).Value
																						Case "cbc:ExchangeRate" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).OptionalItemChargeExchangeRate = Convert.ToDouble(xmlNode5.InnerText.Trim)
																					End Select
																				End If
																			Next

																	End Select
																Next

															Case "cac:CASCProduct"
																' At most five CASC products are kept per item,
																' indexed by intHBCountR, which is reset when the
																' item ends.
																If intHBCountR < 5 Then
																	' ItemNumber on the product, and on each of its
																	' additional identifications, is the item's position
																	' from 1.
																	objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts.Add(New TradEPermit.UC.ItemCASCProduct)
																	objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).JobNumber = strJobNumber
																	objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).CRNumber = strCRNumber
																	objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).UserID = strUserID
																	objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).SequenceNumber = intHBCountR + 1
																	objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemNumber = intHBCountII + 1
																	For Each xmlNode4 As System.Xml.XmlNode In nList4
																		nList5 = xmlNode4.ChildNodes
																		strNodeName = xmlNode4.Name
																		If Not strNodeName = "#text" Then
																			Select Case strNodeName
																				Case "cbc:CASCProductCode" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).CASCProductCode = xmlNode4.InnerText.Trim
																				Case "cbc:CASCProductQuantity"
																					objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).CASCProductQuantity = Convert.ToDouble(xmlNode4.InnerText.Trim)
																					If xmlNode4.Attributes.Count > 0 AndAlso xmlNode4.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).CASCProductUOM = xmlNode4.Attributes(0).Value

																				Case "cac:AdditionalCASCIdentification"
																					' Up to 50 additional identifications are kept per
																					' CASC product. intHBCountCP is their index and
																					' restarts at 0 for each product.
																					If intHBCountCP < 50 Then
																						objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals.Add(New TradEPermit.UC.ItemCASCProductAdditional)
																						objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals(intHBCountCP).JobNumber = strJobNumber
																						objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals(intHBCountCP).CRNumber = strCRNumber
																						objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals(intHBCountCP).UserID = strUserID
																						' An additional identification carries its parent
																						' product's sequence number.
																						' AdditionalSequenceNumber numbers it within that
																						' product.
																						objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals(intHBCountCP).SequenceNumber = intHBCountR + 1
																						objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals(intHBCountCP).ItemNumber = intHBCountII + 1
																						objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals(intHBCountCP).AdditionalSequenceNumber = intHBCountCP + 1
																						' CASCCodeOne defaults to the product code and is
																						' replaced if the identification has its own
																						' cbc:CASCCodeOne. This relies on CASCProductCode
																						' having come earlier in the product.
																						objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals(intHBCountCP).CASCCodeOne = objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).CASCProductCode.Trim

																						For Each xmlNode5 As System.Xml.XmlNode In nList5
																							nList6 = xmlNode5.ChildNodes
																							strNodeName = xmlNode5.Name
																							If Not strNodeName = "#text" Then
																								Select Case strNodeName
																									Case "cbc:CASCCodeOne" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals(intHBCountCP).CASCCodeOne = xmlNode5.InnerText.Trim
																									Case "cbc:CASCCodeTwo" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals(intHBCountCP).CASCCodeTwo = xmlNode5.InnerText.Trim
																									Case "cbc:CASCCodeThree" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals(intHBCountCP).CASCCodeThree = xmlNode5.InnerText.Trim
																								End Select
																							End If
																						Next
																						intHBCountCP += 1
																					End If
																				' End-use lines are written into the most recently
																				' added additional identification, at index
																				' intHBCountCP - 1. A cac:EndUseDescription must
																				' therefore come after at least one
																				' cac:AdditionalCASCIdentification in the same
																				' product. The first non-empty line is kept and
																				' later lines are ignored.
																				Case "cac:EndUseDescription"
																					For Each xmlNode5 As System.Xml.XmlNode In nList5
																						strNodeName = xmlNode5.Name
																						If strNodeName.Equals("cbc:EndUseLine") Then
																							If Len(objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals(intHBCountCP - 1).EndUseDescription1) <= 0 Then
																								objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemCASCProducts(intHBCountR).ItemCASCProductAdditionals(intHBCountCP - 1).EndUseDescription1 = xmlNode5.InnerText.Trim
																							End If
																						End If
																					Next
																			End Select
																		End If
																	Next
																	' These two steps run only for a product that was
																	' kept. A sixth product skips the whole block, so
																	' neither counter changes.
																	intHBCountCP = 0
																	intHBCountR += 1
																End If
															Case "cbc:BrandName"
																objInPaymentUpdatePermit.InPayment.Items(intHBCountII).BrandName = xmlNode3.InnerText.Trim
															Case "cbc:ModelDescription" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ModelDescription = xmlNode3.InnerText.Trim
															Case "cbc:DangerousGoodsIndicator"

																' Only the exact lowercase text "true" sets the
																' indicator to "Y". Any other value leaves it
																' unchanged.
																If xmlNode3.InnerText.Trim = "true" Then
																	objInPaymentUpdatePermit.InPayment.Items(intHBCountII).DangerousGoodsIndicator = "Y"
																End If

															' Pack quantities and their units are stored on the
															' item for four levels: outer, in, inner and inmost.
															Case "cac:PackingDescription"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	strNodeName = xmlNode4.Name
																	If Not strNodeName = "#text" Then
																		Select Case strNodeName
																			Case "cbc:OuterPackQuantity"
																				' Pack quantities are parsed as whole numbers;
																				' decimal text throws.
																				objInPaymentUpdatePermit.InPayment.Items(intHBCountII).OuterPackQuantity = Convert.ToInt32(xmlNode4.InnerText.Trim)
																				' The unit is taken only from a first attribute
																				' named unitCode. Otherwise the UOM field is left as
																				' it was.
																				If xmlNode4.Attributes.Count > 0 AndAlso xmlNode4.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intHBCountII).OuterPackUOM = xmlNode4.Attributes(0).Value
																			Case "cbc:InPackQuantity"
																				objInPaymentUpdatePermit.InPayment.Items(intHBCountII).InPackQuantity = Convert.ToInt32(xmlNode4.InnerText.Trim)
																				If xmlNode4.Attributes.Count > 0 AndAlso xmlNode4.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intHBCountII).InPackUOM = xmlNode4.Attributes(0).Value
																			Case "cbc:InnerPackQuantity"
																				objInPaymentUpdatePermit.InPayment.Items(intHBCountII).InnerPackQuantity = Convert.ToInt32(xmlNode4.InnerText.Trim)
																				If xmlNode4.Attributes.Count > 0 AndAlso xmlNode4.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intHBCountII).InnerPackUOM = xmlNode4.Attributes(0).Value
																			Case "cbc:InmostPackQuantity"
																				objInPaymentUpdatePermit.InPayment.Items(intHBCountII).InmostPackQuantity = Convert.ToInt32(xmlNode4.InnerText.Trim)
																				If xmlNode4.Attributes.Count > 0 AndAlso xmlNode4.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intHBCountII).InmostPackUOM = xmlNode4.Attributes(0).Value
																		End Select
																	End If
																Next
															Case "cac:ShippingMarksInformation"

																' ShippingMarksInformation blocks are kept while the
																' item has fewer than 31 marks. The counter advances
																' once per mark.
																If intHBCountMN < 31 Then
																	' The cap is checked once per block, not per mark. A
																	' block entered with 30 marks adds all of its
																	' cbc:ShippingMarks, so the count can end above 31.
																	For Each xmlNode4 As System.Xml.XmlNode In nList4
																		strNodeName = xmlNode4.Name
																		If Not strNodeName = "#text" Then
																			Select Case strNodeName
																				Case "cbc:ShippingMarks"
																					objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemMarksAndNumbers.Add(New TradEPermit.UC.ItemMarksAndNumbers)
																					objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemMarksAndNumbers(intHBCountMN).JobNumber = strJobNumber
																					objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemMarksAndNumbers(intHBCountMN).CRNumber = strCRNumber
																					objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemMarksAndNumbers(intHBCountMN).UserID = strUserID
																					objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemMarksAndNumbers(intHBCountMN).ItemNumber = intHBCountII + 1
																					objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemMarksAndNumbers(intHBCountMN).SequenceNumber = intHBCountMN + 1
																					objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemMarksAndNumbers(intHBCountMN).MarksAndNumbers = xmlNode4.InnerText.Trim
																					intHBCountMN += 1
																			End Select
																		End If
																	Next
																End If
															' This loop has no #text check. Only the three named
															' elements match.
															Case "cac:LotIdentification"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	strNodeName = xmlNode4.Name
																	Select Case strNodeName
																		Case "cbc:CurrentLotNumber" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).CurrentLotNumber = xmlNode4.InnerText.Trim
																		Case "cbc:PreviousLotNumber" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).PreviousLotNumber = xmlNode4.InnerText.Trim
																		Case "cbc:Marking" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).Marking = xmlNode4.InnerText.Trim
																	End Select
																Next
															Case "cbc:InHAWBHUCRHBLNumber" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).InHAWBHUCRHBLNumber = xmlNode3.InnerText.Trim
															Case "cbc:OutHAWBHUCRHBLNumber" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).OutHAWBHUCRHBLNumber = xmlNode3.InnerText.Trim
															Case "cbc:ItemInvoiceNumber" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ItemInvoiceNumber = xmlNode3.InnerText.Trim

															' Engine capacity is a double with an optional
															' unitCode. The registration date takes the first
															' eight characters as YYYYMMDD, and shorter text
															' throws.
															Case "cac:MotorVehicle"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	strNodeName = xmlNode4.Name
																	If Not strNodeName = "#text" Then
																		Select Case strNodeName
																			Case "cbc:EngineCapacity"
																				objInPaymentUpdatePermit.InPayment.Items(intHBCountII).EngineCapacityValue = Convert.ToDouble(xmlNode4.InnerText.Trim)
																				If xmlNode4.Attributes.Count > 0 AndAlso xmlNode4.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Items(intHBCountII).EngineCapacityCode = xmlNode4.Attributes(0).Value
																			Case "cbc:OriginalRegistrationDate" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).OriginalRegistrationDate = New Date(Convert.ToInt32(xmlNode4.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode4.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode4.InnerText.Trim.Substring(6, 2)))

																		End Select
																	End If
																Next

															' GST, excise, customs and other tax each write to
															' their own item fields. Rate units are stored as
															' text, while rates and amounts are doubles.
															Case "cac:Tariff"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	nList5 = xmlNode4.ChildNodes
																	strNodeName = xmlNode4.Name
																	If Not strNodeName = "#text" Then
																		Select Case strNodeName
																			Case "cbc:PreferentialCode"
																				objInPaymentUpdatePermit.InPayment.Items(intHBCountII).PreferentialCode = xmlNode4.InnerText.Trim
																			Case "cac:GoodsAndServicesTax"
																				For Each xmlNode5 As System.Xml.XmlNode In nList5
																					strNodeName = xmlNode5.Name
																					If Not strNodeName = "#text" Then
																						Select Case strNodeName
																							Case "cbc:GoodsAndServicesTaxPercent"
																								' The tax percent is stored as a whole number, so a
																								' fractional percent in the text throws.
																								objInPaymentUpdatePermit.InPayment.Items(intHBCountII).GoodsServicesTaxPercent = Convert.ToInt32(xmlNode5.InnerText.Trim)
																							Case "cbc:GoodsAndServicesTaxAmount"
																								objInPaymentUpdatePermit.InPayment.Items(intHBCountII).GoodsServicesTaxAmount = Convert.ToDouble(xmlNode5.InnerText.Trim)
																						End Select
																					End If

																				Next

																			Case "cac:ExciseDuty"
																				For Each xmlNode5 As System.Xml.XmlNode In nList5
																					strNodeName = xmlNode5.Name
																					If Not strNodeName = "#text" Then
																						Select Case strNodeName
																							Case "cbc:DutyRate" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ExciseDutyRateValue = Convert.ToDouble(xmlNode5.InnerText.Trim)
																							Case "cbc:DutyRateUnit" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ExciseDutyRateUOM = xmlNode5.InnerText.Trim
																							Case "cbc:DutyAmount" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ExciseDutyRateAmount = Convert.ToDouble(xmlNode5.InnerText.Trim)
																						End Select
																					End If
																				Next

																			Case "cac:CustomsDuty"
																				For Each xmlNode5 As System.Xml.XmlNode In nList5
																					strNodeName = xmlNode5.Name
																					If Not strNodeName = "#text" Then
																						Select Case strNodeName
																							Case "cbc:DutyRate" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).CustomsDutyRateValue = Convert.ToDouble(xmlNode5.InnerText.Trim)
																							Case "cbc:DutyRateUnit" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).CustomsDutyRateUOM = xmlNode5.InnerText.Trim
																							Case "cbc:DutyAmount" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).CustomsDutyRateAmount = Convert.ToDouble(xmlNode5.InnerText.Trim)
																						End Select
																					End If
																				Next

																			Case "cac:OtherTax"
																				For Each xmlNode5 As System.Xml.XmlNode In nList5
																					strNodeName = xmlNode5.Name
																					If Not strNodeName = "#text" Then
																						Select Case strNodeName
																							Case "cbc:DutyRate" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).OtherTaxRateValue = Convert.ToDouble(xmlNode5.InnerText.Trim)
																							Case "cbc:DutyRateUnit" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).OtherTaxRateUOM = xmlNode5.InnerText.Trim
																							Case "cbc:DutyAmount" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).OtherTaxAmount = Convert.ToDouble(xmlNode5.InnerText.Trim)
																						End Select
																					End If
																				Next

																		End Select
																	End If
																Next
															' The four refund amounts are stored as doubles.
															' Empty text throws here, unlike invoice amounts.
															Case "cac:TariffRefund"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	strNodeName = xmlNode4.Name
																	If Not strNodeName = "#text" Then
																		Select Case strNodeName
																			Case "cbc:GoodsAndServicesTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).GoodsServicesTaxRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																			Case "cbc:ExciseDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).ExciseDutyRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																			Case "cbc:CustomsDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).CustomsDutyRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																			Case "cbc:OtherTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intHBCountII).OtherTaxRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		End Select
																	End If
																Next

														End Select
													End If
												Next

												' Per-item indexes are cleared so the next item's
												' descriptions, CASC products and marks start at 0.
												intHBCountR = 0
												intHBCountCP = 0
												intHBCountMN = 0
												intDescSeq = 0

												' intHBCountII advances only for items that are
												' kept. A 51st item is skipped entirely and its
												' children are never read.
												intHBCountII += 1
											End If

										' Summary totals are stored as given. The code does not
										' recompute them from the items or check NumberOfItems
										' against the items read.
										Case "ipt:Summary"
											For Each xmlNode3 As System.Xml.XmlNode In nList3
												nList4 = xmlNode3.ChildNodes
												strNodeName = xmlNode3.Name
												If Not strNodeName = "#text" Then
													Select Case strNodeName
														Case "cbc:NumberOfItems" : objInPaymentUpdatePermit.InPayment.Summary.NumberOfItems = Convert.ToInt32(xmlNode3.InnerText.Trim)
														Case "cbc:TotalCIFFOBValue" : objInPaymentUpdatePermit.InPayment.Summary.TotalCIFFOBAmount = Convert.ToDouble(xmlNode3.InnerText.Trim)
														Case "cbc:TotalOuterPack"
															' The total outer pack is parsed as a double, while
															' item pack quantities are parsed as Int32.
															objInPaymentUpdatePermit.InPayment.Summary.TotalOuterPackValue = Convert.ToDouble(xmlNode3.InnerText.Trim)
															If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Summary.TotalOuterPackUOM = xmlNode3.Attributes(0).Value
														Case "cbc:TotalGrossWeight"
															objInPaymentUpdatePermit.InPayment.Summary.TotalGrossWeightValue = Convert.ToDouble(xmlNode3.InnerText.Trim)
															If xmlNode3.Attributes.Count > 0 AndAlso xmlNode3.Attributes(0).Name = "unitCode" Then objInPaymentUpdatePermit.InPayment.Summary.TotalGrossWeightUOM = xmlNode3.Attributes(0).Value


														' The payable and tax totals each go into their own
														' Summary field. A repeated element replaces the
														' earlier value.
														Case "cac:TotalTariff"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cbc:TotalGoodsAndServicesTaxAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalGoodsServicesTaxAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		Case "cbc:TotalExciseDutyAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalExciseDutyAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		Case "cbc:TotalCustomsDutyAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalCustomsDutyAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		Case "cbc:TotalAmountPayable" : objInPaymentUpdatePermit.InPayment.Summary.TotalAmountPayable = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		Case "cbc:TotalOtherTaxAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalOtherTaxAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																	End Select
																End If
															Next

														Case "cac:TotalTariffRefund"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cbc:TotalGoodsAndServicesTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalGoodsServicesTaxRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		Case "cbc:TotalExciseDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalExciseDutyRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		Case "cbc:TotalCustomsDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalCustomsDutyRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		Case "cbc:TotalOtherTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalOtherTaxRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																	End Select
																End If
															Next
													End Select
												End If
											Next
									End Select
								End If
							Next
							' Declaration counters are cleared so RefundOnly and Permit can reuse
							' them from 0.
							intHBCountR = 0
							intHBCountTS = 0
							intHBCountI = 0
							intHBCountII = 0

						' RefundOnly fills the same InPayment object as the Declaration: the
						' header, one declarant party, supporting documents, refund items and the
						' refund summary.
						Case "cac:RefundOnly"

							' DeclarantID starts as the recipient ID. A later cbc:DeclarantID
							' element in the refund header overrides it.
							objInPaymentUpdatePermit.InPayment.Header.DeclarantID = strRecipientID
							For Each xmlNode2 As System.Xml.XmlNode In nList2
								nList3 = xmlNode2.ChildNodes
								strNodeName = xmlNode2.Name
								If Not strNodeName = "#text" Then
									Select Case strNodeName
										Case "cac:RefundHeader"
											For Each xmlNode3 As System.Xml.XmlNode In nList3
												nList4 = xmlNode3.ChildNodes
												strNodeName = xmlNode3.Name
												If Not strNodeName = "#text" Then
													Select Case strNodeName
														Case "cbc:MessageReference" : objInPaymentUpdatePermit.InPayment.Header.MessageReference = xmlNode3.InnerText.Trim

														Case "cac:UniqueReferenceNumber"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																strNodeName = xmlNode4.Name

																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cbc:ID" : objInPaymentUpdatePermit.InPayment.Header.UCRID = xmlNode4.InnerText.Trim
																		Case "cbc:Date" : objInPaymentUpdatePermit.InPayment.Header.UCRDate = xmlNode4.InnerText.Trim
																		Case "cbc:SequenceNumeric" : objInPaymentUpdatePermit.InPayment.Header.UCRSequence = xmlNode4.InnerText.Trim
																	End Select
																End If
															Next

														' Unlike the declaration header, the issuing
														' authority is stored here whatever DeclarantID
														' holds.
														Case "cbc:IssuingAuthorityID" : objInPaymentUpdatePermit.InPayment.Header.IssuingAuthorityID = xmlNode3.InnerText.Trim

														Case "cbc:DeclarantID" : objInPaymentUpdatePermit.InPayment.Header.DeclarantID = xmlNode3.InnerText.Trim

														Case "cbc:CommonAccessReference"
															' The message type is set to IPTUPT whatever the
															' element contains, unlike the Declaration branch,
															' which copies the element text.
															objInPaymentUpdatePermit.InPayment.Header.MessageType = "IPTUPT"
															objInPaymentUpdatePermit.InPayment.TradeNetMessage.MessageType = "IPTUPT"

														' Convert.ToBoolean here accepts only True or False
														' text in any letter case, as in the declaration
														' header.
														Case "cbc:DeclarationIndicator" : objInPaymentUpdatePermit.InPayment.Header.DeclarationIndicator = Convert.ToBoolean(xmlNode3.InnerText.Trim)
														Case "cbc:AdditionalRecipientID"
															' Testing = 0 here and <= 0 in the declaration
															' header has the same effect, since Len never
															' returns a negative value.
															If Len(objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID1) = 0 Then
																objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID1 = xmlNode3.InnerText.Trim
															ElseIf Len(objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID2) = 0 Then
																objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID2 = xmlNode3.InnerText.Trim
															ElseIf Len(objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID3) = 0 Then
																objInPaymentUpdatePermit.InPayment.Header.AdditionalRecipientID3 = xmlNode3.InnerText.Trim
															End If
													End Select
												End If
											Next

										Case "cac:DeclarantParty"
											' The refund declarant is always written at index 0.
											' This relies on Parties being empty before the
											' RefundOnly block; otherwise the first existing entry
											' is the one that gets filled.
											objInPaymentUpdatePermit.InPayment.Parties.Add(New TradEPermit.UC.Party)
											objInPaymentUpdatePermit.InPayment.Parties(0).JobNumber = strJobNumber
											objInPaymentUpdatePermit.InPayment.Parties(0).CRNumber = strCRNumber
											objInPaymentUpdatePermit.InPayment.Parties(0).UserID = strUserID
											objInPaymentUpdatePermit.InPayment.Parties(0).Type = "DT"

											For Each xmlNode3 As System.Xml.XmlNode In nList3
												nList4 = xmlNode3.ChildNodes
												strNodeName = xmlNode3.Name
												If Not strNodeName = "#text" Then
													Select Case strNodeName
														Case "cac:PersonInformation"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cbc:CodeValue" : objInPaymentUpdatePermit.InPayment.Parties(0).ICNumber = xmlNode4.InnerText.Trim
																		Case "cbc:Name"
																			' Name1 is set only while it is empty. Both branches
																			' store the trimmed text, so an empty first name
																			' leaves Name1 empty and a later name can still fill
																			' it.
																			If Len(objInPaymentUpdatePermit.InPayment.Parties(0).Name1) = 0 Then
																				If Len(xmlNode4.InnerText.Trim) > 0 Then
																					objInPaymentUpdatePermit.InPayment.Parties(0).Name1 = xmlNode4.InnerText.Trim
																				Else
																					objInPaymentUpdatePermit.InPayment.Parties(0).Name1 = xmlNode4.InnerText.Trim
																				End If
																			End If
																	End Select
																End If
															Next
														' The refund declarant's telephone goes into
														' Parties(0). The last one wins.
														Case "cbc:Telephone" : objInPaymentUpdatePermit.InPayment.Parties(0).TelephoneNumber = xmlNode3.InnerText.Trim
													End Select
												End If
											Next

										Case "cac:SupportingDocumentReference"
											' Refund supporting documents use intHBCountR, capped
											' at ten, and are numbered from 1.
											If intHBCountR < 10 Then
												objInPaymentUpdatePermit.InPayment.SupportingDocRefs.Add(New TradEPermit.UC.SupportingDocRef)
												' Refund documents are addressed by intHBCountR,
												' which assumes SupportingDocRefs is empty on entry.
												' Declaration documents are counted with intHBCountS
												' instead.
												objInPaymentUpdatePermit.InPayment.SupportingDocRefs(intHBCountR).JobNumber = strJobNumber
												objInPaymentUpdatePermit.InPayment.SupportingDocRefs(intHBCountR).CRNumber = strCRNumber
												objInPaymentUpdatePermit.InPayment.SupportingDocRefs(intHBCountR).UserID = strUserID
												objInPaymentUpdatePermit.InPayment.SupportingDocRefs(intHBCountR).SequenceNumber = intHBCountR + 1
												For Each xmlNode3 As System.Xml.XmlNode In nList3
													strNodeName = xmlNode3.Name
													If Not strNodeName = "#text" Then
														Select Case strNodeName
															Case "cbc:DocumentID" : objInPaymentUpdatePermit.InPayment.SupportingDocRefs(intHBCountR).DocumentID = xmlNode3.InnerText.Trim
															Case "cbc:Filename" : objInPaymentUpdatePermit.InPayment.SupportingDocRefs(intHBCountR).FileName = xmlNode3.InnerText.Trim
														End Select
													End If
												Next
												intHBCountR += 1
											End If

										Case "cac:RefundItem"

											' Refund items are indexed from 0 by intHBCountTS, so
											' this relies on Items being empty before the
											' RefundOnly block. At most 50 refund items are kept.
											If intHBCountTS < 50 Then
												objInPaymentUpdatePermit.InPayment.Items.Add(New TradEPermit.UC.Item)
												objInPaymentUpdatePermit.InPayment.Items(intHBCountTS).JobNumber = strJobNumber
												objInPaymentUpdatePermit.InPayment.Items(intHBCountTS).CRNumber = strCRNumber
												objInPaymentUpdatePermit.InPayment.Items(intHBCountTS).UserID = strUserID
												objInPaymentUpdatePermit.InPayment.Items(intHBCountTS).SequenceNumber = intHBCountTS + 1
												For Each xmlNode3 As System.Xml.XmlNode In nList3
													nList4 = xmlNode3.ChildNodes
													strNodeName = xmlNode3.Name
													If Not strNodeName = "#text" Then
														Select Case strNodeName
															' Refund items carry cbc:ItemSequenceNumber rather
															' than the cbc:ItemSequenceNumeric used in
															' declaration items.
															Case "cbc:ItemSequenceNumber" : objInPaymentUpdatePermit.InPayment.Items(intHBCountTS).SequenceNumber = Convert.ToInt32(xmlNode3.InnerText.Trim)
															' The refund item's HS code is stored as text, as in
															' declaration items.
															Case "cbc:ItemHarmonizedSystemCode" : objInPaymentUpdatePermit.InPayment.Items(intHBCountTS).HSCode = xmlNode3.InnerText.Trim

															' Refund items read only their tariff refund
															' amounts, into the same item fields that
															' declaration items use.
															Case "cac:TariffRefund"
																For Each xmlNode4 As System.Xml.XmlNode In nList4
																	strNodeName = xmlNode4.Name
																	If Not strNodeName = "#text" Then
																		Select Case strNodeName
																			Case "cbc:GoodsAndServicesTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intHBCountTS).GoodsServicesTaxRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																			Case "cbc:ExciseDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intHBCountTS).ExciseDutyRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																			Case "cbc:CustomsDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intHBCountTS).CustomsDutyRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																			Case "cbc:OtherTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Items(intHBCountTS).OtherTaxRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		End Select
																	End If

																Next
														End Select
													End If

												Next
												intHBCountTS += 1

											End If
										' The refund summary writes the same Summary fields as the
										' declaration summary's TotalTariffRefund block, so
										' whichever of the two comes later in the message wins.
										Case "cac:RefundSummary"

											For Each xmlNode3 As System.Xml.XmlNode In nList3
												nList4 = xmlNode3.ChildNodes
												strNodeName = xmlNode3.Name
												If Not strNodeName = "#text" Then
													Select Case strNodeName
														Case "cbc:NumberOfItems" : objInPaymentUpdatePermit.InPayment.Summary.NumberOfItems = Convert.ToInt32(xmlNode3.InnerText.Trim)

														Case "cac:TotalTariffRefund"
															For Each xmlNode4 As System.Xml.XmlNode In nList4
																strNodeName = xmlNode4.Name
																If Not strNodeName = "#text" Then
																	Select Case strNodeName
																		Case "cbc:TotalGoodsAndServicesTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalGoodsServicesTaxRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		Case "cbc:TotalExciseDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalExciseDutyRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		Case "cbc:TotalCustomsDutyRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalCustomsDutyRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																		Case "cbc:TotalOtherTaxRefundAmount" : objInPaymentUpdatePermit.InPayment.Summary.TotalOtherTaxRefundAmount = Convert.ToDouble(xmlNode4.InnerText.Trim)
																	End Select
																End If
															Next
													End Select
												End If
											Next
									End Select

								End If

							Next
							' Cleared so the Permit section's approval-condition indexes start at
							' 0.
							intHBCountR = 0
							intHBCountTS = 0
							intHBCountRA = 0

						' The Permit section fills the Permit object: permit and certificate
						' numbers, approval timestamps, the validity period and three lists of
						' approval conditions.
						Case "cac:Permit"

							' The keys are stamped before any child is read, so an empty
							' cac:Permit still carries the job, CR number and user.
							objInPaymentUpdatePermit.Permit.JobNumber = strJobNumber
							objInPaymentUpdatePermit.Permit.CRNumber = strCRNumber
							objInPaymentUpdatePermit.Permit.UserID = strUserID

							For Each xmlNode2 As System.Xml.XmlNode In nList2
								nList3 = xmlNode2.ChildNodes
								strNodeName = xmlNode2.Name
								If Not strNodeName = "#text" Then
									Select Case strNodeName
										Case "cbc:PermitNumber"
											objInPaymentUpdatePermit.Permit.PermitNumber = xmlNode2.InnerText.Trim
											' The permit number is also written into
											' UpdateInPayment. If a cac:Update element comes after
											' cac:Permit, the Update branch builds a new Update
											' object and this copied number is lost, so the order
											' of the top-level elements matters.
											objInPaymentUpdatePermit.UpdateInPayment.UpdatePermitNumber = xmlNode2.InnerText.Trim
										Case "cbc:CertificateNumber" : objInPaymentUpdatePermit.Permit.CertificateNumber = xmlNode2.InnerText.Trim

										' Same YYYYMMDDhhmmss layout as the submission time: 14
										' characters at least, read as local time.
										Case "cbc:OriginalApprovalDatetime" : objInPaymentUpdatePermit.Permit.OriginalApprovalDate = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

										' This loop reads only StartDate and EndDate. Other
										' children are ignored.
										Case "cac:PermitValidityPeriod"
											For Each xmlNode3 As System.Xml.XmlNode In nList3
												strNodeName = xmlNode3.Name
												If Not strNodeName = "#text" Then
													Select Case strNodeName
														' Start and end dates use only YYYYMMDD and carry no
														' time part, so both are set to midnight at the
														' start of the given day.
														Case "cbc:StartDate" : objInPaymentUpdatePermit.Permit.PermitValidityStartDate = New Date(Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(6, 2)))
														Case "cbc:EndDate" : objInPaymentUpdatePermit.Permit.PermitValidityEndDate = New Date(Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode3.InnerText.Trim.Substring(6, 2)))

													End Select
												End If
											Next

										' Same 14-character YYYYMMDDhhmmss layout as the original
										' approval time, tagged as local time.
										Case "cbc:CAApprovalDatetime" : objInPaymentUpdatePermit.Permit.CAApprovalDateTime = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)

										Case "cbc:PermitApprovalDatetime"
											objInPaymentUpdatePermit.Permit.PermitApprovalDateTime = New DateTime(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(8, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(10, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(12, 2)), DateTimeKind.Local)
											' The date-only copy takes the first eight characters
											' of the same approval timestamp.
											objInPaymentUpdatePermit.Permit.PermitApprovalDate = New Date(Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(0, 4)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(4, 2)), Convert.ToInt32(xmlNode2.InnerText.Trim.Substring(6, 2)))

										Case "cac:CAApprovalCondition"
											' CA, SC and refund conditions each have their own
											' counter and a cap of 20. CA and SC conditions are
											' both typed CAA; refund conditions are typed REF.
											If intHBCountR < 20 Then
												' The CA condition is appended and then addressed by
												' intHBCountR, which the RefundOnly section left at
												' 0. This assumes CAApprovalConditions is empty on
												' entry.
												objInPaymentUpdatePermit.Permit.CAApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
												objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).JobNumber = strJobNumber
												objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).CRNumber = strCRNumber
												objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).UserID = strUserID
												objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).SequenceNumber = intHBCountR + 1
												objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).ConditionType = "CAA"
												For Each xmlNode3 As System.Xml.XmlNode In nList3
													strNodeName = xmlNode3.Name
													If Not strNodeName = "#text" Then
														Select Case strNodeName
															Case "cbc:AgencyCode" : objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).AgencyCode = xmlNode3.InnerText.Trim
															Case "cbc:ConditionCode" : objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).ConditionCode = xmlNode3.InnerText.Trim
															Case "cbc:ConditionDescription"
																' Descriptions longer than 512 characters go through
																' RemoveExtraSpaces. Shorter ones are stored
																' untrimmed, unlike most fields here.
																If Len(xmlNode3.InnerText) > 512 Then
																	objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).ConditionCodeDescription1 = RemoveExtraSpaces(xmlNode3.InnerText)
																Else
																	objInPaymentUpdatePermit.Permit.CAApprovalConditions(intHBCountR).ConditionCodeDescription1 = xmlNode3.InnerText
																End If
														End Select
													End If
												Next
												intHBCountR += 1
											End If
										Case "cac:SCApprovalCondition"

											' SC conditions are indexed by intHBCountTS, which the
											' Declaration and RefundOnly sections reset. They are
											' typed CAA, the same as CA conditions.
											If intHBCountTS < 20 Then
												objInPaymentUpdatePermit.Permit.SCApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
												objInPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).JobNumber = strJobNumber
												objInPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).CRNumber = strCRNumber
												objInPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).UserID = strUserID
												objInPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).SequenceNumber = intHBCountTS + 1
												objInPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).ConditionType = "CAA"

												For Each xmlNode3 As System.Xml.XmlNode In nList3
													strNodeName = xmlNode3.Name
													If Not strNodeName = "#text" Then
														Select Case strNodeName
															Case "cbc:AgencyCode" : objInPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).AgencyCode = xmlNode3.InnerText.Trim
															Case "cbc:ConditionCode" : objInPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).ConditionCode = xmlNode3.InnerText.Trim
															Case "cbc:ConditionDescription"
																If Len(xmlNode3.InnerText) > 512 Then
																	objInPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).ConditionCodeDescription1 = RemoveExtraSpaces(xmlNode3.InnerText)
																Else
																	objInPaymentUpdatePermit.Permit.SCApprovalConditions(intHBCountTS).ConditionCodeDescription1 = xmlNode3.InnerText
																End If
														End Select
													End If

												Next
												intHBCountTS += 1
											End If
										Case "cac:RefundApprovalCondition"
											' Refund conditions use their own counter,
											' intHBCountRA, and are the only conditions typed REF.
											If intHBCountRA < 20 Then
												objInPaymentUpdatePermit.Permit.REApprovalConditions.Add(New TradEPermit.UC.PermitApprovalCondition)
												objInPaymentUpdatePermit.Permit.REApprovalConditions(intHBCountRA).JobNumber = strJobNumber
												objInPaymentUpdatePermit.Permit.REApprovalConditions(intHBCountRA).CRNumber = strCRNumber
												objInPaymentUpdatePermit.Permit.REApprovalConditions(intHBCountRA).UserID = strUserID
												objInPaymentUpdatePermit.Permit.REApprovalConditions(intHBCountRA).SequenceNumber = intHBCountRA + 1
												objInPaymentUpdatePermit.Permit.REApprovalConditions(intHBCountRA).ConditionType = "REF"
												For Each xmlNode3 As System.Xml.XmlNode In nList3
													strNodeName = xmlNode3.Name
													If Not strNodeName = "#text" Then
														Select Case strNodeName
															Case "cbc:AgencyCode" : objInPaymentUpdatePermit.Permit.REApprovalConditions(intHBCountRA).AgencyCode = xmlNode3.InnerText.Trim
															Case "cbc:ConditionCode" : objInPaymentUpdatePermit.Permit.REApprovalConditions(intHBCountRA).ConditionCode = xmlNode3.InnerText.Trim
															Case "cbc:ConditionDescription"
																If Len(xmlNode3.InnerText) > 512 Then
																	objInPaymentUpdatePermit.Permit.REApprovalConditions(intHBCountRA).ConditionCodeDescription1 = RemoveExtraSpaces(xmlNode3.InnerText)
																Else
																	objInPaymentUpdatePermit.Permit.REApprovalConditions(intHBCountRA).ConditionCodeDescription1 = xmlNode3.InnerText
																End If
														End Select
													End If
												Next
												intHBCountRA += 1
											End If
									End Select
								End If
							Next
							intHBCountR = 0
							intHBCountTS = 0
							intHBCountRA = 0
					End Select
				End If
			End If
		Next

		' The parsed permit is saved before the message status is changed.
		objInPaymentUpdatePermit.Update_MessageType()
		' The stored IPTUPT message record for this job, CR number and user is loaded so that only
		' the receipt fields change.
		objTradeNetMessage = New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, True)
		objTradeNetMessage.MessageType = "IPTUPT"
		objTradeNetMessage.LoadRecord()
		' The loaded submission time is written back unchanged, so the save keeps the original
		' submission time.
		dtTran = objTradeNetMessage.DateSubmitted
		objTradeNetMessage.DateSubmitted = dtTran
		objTradeNetMessage.PermitPrintIndicator = True
		' DateTime.Now is the local machine time, matching the Local kind used for the timestamps
		' parsed above.
		objTradeNetMessage.DateReceived = DateTime.Now
		' Status R marks the message as received, with DateReceived set to local time and the
		' permit flagged for printing.
		objTradeNetMessage.MessageStatus = "R"
		objTradeNetMessage.Update_MessageType()
		' The header record is loaded and saved again under message type IPTUPT after the message
		' update.
		objOptHeaderR = New TradEPermit.UC.Header(strJobNumber, strCRNumber, strUserID, True)
		objOptHeaderR.MessageType = "IPTUPT"
		objOptHeaderR.LoadRecord()
		objOptHeaderR.Update_MessageType()

		' A Reports instance is created just for this audit call and released right after it.
		form_Reports = New CalnoRix.Reports.Reports
		' The audit entry records the job number and message type as "job/IPTUPT".
		form_Reports.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : " & strJobNumber & "/" & "IPTUPT")
		form_Reports = Nothing
		' The caller receives the message record just saved, not the permit object.
		saveInPaymentUpdatePermit = objTradeNetMessage
	End Function


End Class
