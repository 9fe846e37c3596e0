' Builds XML text for four kinds of permit status report and one customs exchange rate message by
' joining strings, not by using an XML writer. Each Write method takes populated objects and
' appends the header fields first. It then appends a repeated section for each list item, closes
' the root and returns the whole string. Most text fields pass through the same five-step escape
' chain before they are appended, so markup characters in values become entities. Each repeated
' section gets one set of empty placeholder elements when its list is empty, so the output keeps
' the same shape either way.
Imports TradEPermit.UC

''' <summary>
''' Holds only Shared functions, so callers use it without an instance. Each function builds its
''' result in its own local StringBuilder and keeps no state between calls.
''' </summary>
Public Class MessageXML

    ''' <summary>
    ''' Produces an ApprovalMessage root: the header identifiers, the status type and permit number,
    ''' then one ApprovalCondition per status message. Header, StatusHeader and StatusMessages are
    ''' used directly, so each must be set before the call. The cbc and cac prefixes are written as
    ''' plain text with no namespace declaration, so the string parses as namespaced XML only inside
    ''' a context that declares them.
    ''' </summary>
    Public Shared Function WriteApprovalMessageReport(ByVal objApprovalMessage As ApprovalMessage) As String
        ' A StringBuilder gathers the pieces so the many appends do not each copy the growing
        ' text, as repeated string concatenation would.
        Dim sXML As New Text.StringBuilder
        ' sXMLPart is reused for every field: each block overwrites it from its source property,
        ' escapes it and appends it, so no block carries over the previous field's value.
        Dim sXMLPart As String

        'MessageReference
        sXMLPart = objApprovalMessage.Header.MessageReference.Replace("&", "&amp;")
        ' The ampersand is escaped on the line above, before the other four characters. If it were
        ' escaped later, it would turn the &lt; just produced into &amp;lt;. Example: a<b&c
        ' becomes a&lt;b&amp;c. The field must not be Nothing, because calling Replace on Nothing
        ' throws NullReferenceException. The same holds for every text field passed through this
        ' chain below.
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        ' Quote and apostrophe are escaped even though the value lands in element text, where only
        ' & and < strictly need it; the escaped text is then also usable inside either kind of
        ' quoted attribute.
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        ' > is escaped as well, so the sequence ]]> cannot appear literally in element text.
        ' Example: x>y becomes x&gt;y.
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        ' The root opening tag is written together with the first field, so the closing tag
        ' appended at the end must stay matched to it.
        sXML.Append("<ApprovalMessage><cbc:MessageReference>" & sXMLPart & "</cbc:MessageReference>")
        'UCRID
        sXMLPart = objApprovalMessage.Header.UCRID.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        ' UniqueReferenceNumber is opened here and closed only with SequenceNumeric, so ID, Date
        ' and SequenceNumeric must keep this order to stay nested inside it.
        sXML.Append("<cac:UniqueReferenceNumber><cbc:ID>" & sXMLPart & "</cbc:ID>")
        'UCRDATE
        sXMLPart = objApprovalMessage.Header.UCRDate.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        ' UCRDate is handled as text and escaped like the others; its format is whatever the
        ' property already holds, since nothing here reformats it.
        sXML.Append("<cbc:Date>" & sXMLPart & "</cbc:Date>")
        'UCRSEQUENCENumeric
        sXMLPart = objApprovalMessage.Header.UCRSequence.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:SequenceNumeric>" & sXMLPart & "</cbc:SequenceNumeric></cac:UniqueReferenceNumber>")
        'ISSUING AUTHORITY ID
        sXMLPart = objApprovalMessage.Header.IssuingAuthorityID.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:IssuingAuthorityID>" & sXMLPart & "</cbc:IssuingAuthorityID>")
        'DECLARANTID
        sXMLPart = objApprovalMessage.Header.DeclarantID.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:DeclarantID>" & sXMLPart & "</cbc:DeclarantID>")
        'MESSAGE TYPE
        sXMLPart = objApprovalMessage.Header.MessageType.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        ' The header's MessageType value is written into the CommonAccessReference element.
        sXML.Append("<cbc:CommonAccessReference>" & sXMLPart & "</cbc:CommonAccessReference>")
        'STATUS HEADER
        'STATUS TYPE
        sXMLPart = objApprovalMessage.StatusHeader.StatusType.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        ' StatusType and PermitNumber come from StatusHeader, an object separate from Header, so
        ' both must be populated.
        sXML.Append("<cbc:StatusType>" & sXMLPart & "</cbc:StatusType>")
        'PERMIT NUMBER
        sXMLPart = objApprovalMessage.StatusHeader.PermitNumber.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:PermitNumber>" & sXMLPart & "</cbc:PermitNumber>")

        'Message Description
        For Each objApprovalMessageStatusMessages As StatusMessage In objApprovalMessage.StatusMessages
            'MessageDescription1
            sXMLPart = objApprovalMessageStatusMessages.MessageDescription1.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            ' Each status message becomes one ApprovalCondition holding two FreeText children,
            ' MessageDescription1 then MessageDescription2, in collection order. Three messages
            ' give three ApprovalCondition elements.
            sXML.Append("<cac:ApprovalCondition><cbc:FreeText>" & sXMLPart & "</cbc:FreeText>")
            'MessageDescription2
            sXMLPart = objApprovalMessageStatusMessages.MessageDescription2.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            ' The closing ApprovalCondition tag is appended together with the second FreeText, so
            ' the two blocks in this loop must stay paired.
            sXML.Append("<cbc:FreeText>" & sXMLPart & "</cbc:FreeText></cac:ApprovalCondition>")
        Next
        'to avoid merge error
        If objApprovalMessage.StatusMessages.Count < 1 Then
            ' With zero status messages, one ApprovalCondition with two empty FreeText children is
            ' written, giving the same element structure as a single message. Count is read
            ' directly, so StatusMessages must not be Nothing; the For Each above would already
            ' fail on it.
            sXML.Append("<cac:ApprovalCondition><cbc:FreeText></cbc:FreeText>")
            sXML.Append("<cbc:FreeText></cbc:FreeText></cac:ApprovalCondition>")
        End If


        ' The root is closed last, after every optional section, so any new element must be
        ' appended before this line.
        sXML.Append("</ApprovalMessage>")
        Return sXML.ToString

    End Function
    ''' <summary>
    ''' Uses the same header and status header layout as the approval report, under a
    ''' RejectionMessage root. It then writes one RejectionDetail per entry of the StatusMessage
    ''' collection. The property name is singular here, while the approval object uses
    ''' StatusMessages.
    ''' </summary>
    Public Shared Function WriteRejectionMessageReport(ByVal objRejectionMessage As RejectionMessage) As String
        Dim sXML As New Text.StringBuilder
        Dim sXMLPart As String

        'MessageReference
        sXMLPart = objRejectionMessage.Header.MessageReference.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<RejectionMessage><cbc:MessageReference>" & sXMLPart & "</cbc:MessageReference>")
        'UCRID
        sXMLPart = objRejectionMessage.Header.UCRID.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cac:UniqueReferenceNumber><cbc:ID>" & sXMLPart & "</cbc:ID>")
        'UCRDATE
        sXMLPart = objRejectionMessage.Header.UCRDate.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:Date>" & sXMLPart & "</cbc:Date>")
        'UCRSEQUENCENumeric
        sXMLPart = objRejectionMessage.Header.UCRSequence.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:SequenceNumeric>" & sXMLPart & "</cbc:SequenceNumeric></cac:UniqueReferenceNumber>")
        'ISSUING AUTHORITY ID
        sXMLPart = objRejectionMessage.Header.IssuingAuthorityID.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:IssuingAuthorityID>" & sXMLPart & "</cbc:IssuingAuthorityID>")
        'DECLARANTID
        sXMLPart = objRejectionMessage.Header.DeclarantID.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:DeclarantID>" & sXMLPart & "</cbc:DeclarantID>")
        'MESSAGE TYPE
        sXMLPart = objRejectionMessage.Header.MessageType.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:CommonAccessReference>" & sXMLPart & "</cbc:CommonAccessReference>")
        'STATUS HEADER
        'STATUS TYPE
        sXMLPart = objRejectionMessage.StatusHeader.StatusType.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:StatusType>" & sXMLPart & "</cbc:StatusType>")
        'PERMIT NUMBER
        sXMLPart = objRejectionMessage.StatusHeader.PermitNumber.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:PermitNumber>" & sXMLPart & "</cbc:PermitNumber>")

        'Message Description
        For Each objRejectionMessageDetail As StatusMessage In objRejectionMessage.StatusMessage
            'ErrorID
            sXMLPart = objRejectionMessageDetail.ErrorID.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            ' ErrorID opens the RejectionDetail element, and the ErrorSequenceNumeric append at
            ' the end of this iteration closes it.
            sXML.Append("<cac:RejectionDetail><cbc:ErrorID>" & sXMLPart & "</cbc:ErrorID>")
            'MessageDescription1
            sXMLPart = objRejectionMessageDetail.MessageDescription1.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            sXML.Append("<cbc:ErrorDescription>" & sXMLPart & "</cbc:ErrorDescription>")
            'MessageDescription2
            sXMLPart = objRejectionMessageDetail.MessageDescription2.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            ' MessageDescription2 uses the same ErrorDescription element name as
            ' MessageDescription1, so every detail has two ErrorDescription children told apart
            ' only by order. ErrorSequence is appended next without the escape chain, through the
            ' & operator's string conversion, and that append also closes RejectionDetail.
            sXML.Append("<cbc:ErrorDescription>" & sXMLPart & "</cbc:ErrorDescription>")
            'ErrorSequence
            sXML.Append("<cbc:ErrorSequenceNumeric>" & objRejectionMessageDetail.ErrorSequence & "</cbc:ErrorSequenceNumeric></cac:RejectionDetail>")

        Next
        'to avoid merge error
        If objRejectionMessage.StatusMessage.Count < 1 Then
            ' With no details, one RejectionDetail with all four children empty keeps the
            ' structure. ErrorSequenceNumeric is then empty text rather than a number.
            sXML.Append("<cac:RejectionDetail><cbc:ErrorID></cbc:ErrorID>")
            sXML.Append("<cbc:ErrorDescription></cbc:ErrorDescription>")
            sXML.Append("<cbc:ErrorDescription></cbc:ErrorDescription>")
            sXML.Append("<cbc:ErrorSequenceNumeric></cbc:ErrorSequenceNumeric></cac:RejectionDetail>")

        End If

        ' The root close must remain the final append, after the placeholder branch.
        sXML.Append("</RejectionMessage>")
        Return sXML.ToString

    End Function

    ''' <summary>
    ''' Writes an ErrorMessage root with a shorter header than the other reports. It has
    ''' MessageReference, the UniqueReferenceNumber group and CommonAccessReference, but no issuing
    ''' authority, declarant, status type or permit number. Each entry of StatusMessage then becomes
    ''' one ErrorDetail of five children.
    ''' </summary>
    Public Shared Function WriteErrorMessageReport(ByVal objErrorMessage As ErrorMessage) As String
        Dim sXML As New Text.StringBuilder
        Dim sXMLPart As String

        'MessageReference
        sXMLPart = objErrorMessage.Header.MessageReference.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<ErrorMessage><cbc:MessageReference>" & sXMLPart & "</cbc:MessageReference>")
        'UCRID
        sXMLPart = objErrorMessage.Header.UCRID.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cac:UniqueReferenceNumber><cbc:ID>" & sXMLPart & "</cbc:ID>")
        'UCRDATE
        sXMLPart = objErrorMessage.Header.UCRDate.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:Date>" & sXMLPart & "</cbc:Date>")
        'UCRSEQUENCENumeric
        sXMLPart = objErrorMessage.Header.UCRSequence.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:SequenceNumeric>" & sXMLPart & "</cbc:SequenceNumeric></cac:UniqueReferenceNumber>")
        'MESSAGE TYPE
        sXMLPart = objErrorMessage.Header.MessageType.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:CommonAccessReference>" & sXMLPart & "</cbc:CommonAccessReference>")


        'Message Description
        For Each objRejectionMessageDetail As StatusMessage In objErrorMessage.StatusMessage
            'ErrorID
            sXMLPart = objRejectionMessageDetail.ErrorID.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            ' ErrorID is written into an ErrorCode element here, whereas the rejection report
            ' writes it as ErrorID.
            sXML.Append("<cac:ErrorDetail><cbc:ErrorCode>" & sXMLPart & "</cbc:ErrorCode>")
            'MessageDescription1
            sXMLPart = objRejectionMessageDetail.MessageDescription1.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            ' Only MessageDescription1 is written in this report; MessageDescription2 is not read.
            sXML.Append("<cbc:ErrorDescription>" & sXMLPart & "</cbc:ErrorDescription>")
            'Error Trace 1
            sXMLPart = objRejectionMessageDetail.ErrorTrace1.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            ' The three trace properties become three ErrorTrace elements with one shared name, so
            ' their order, 1 then 2 then 3, is all that distinguishes them.
            sXML.Append("<cbc:ErrorTrace>" & sXMLPart & "</cbc:ErrorTrace>")
            'Error Trace 2
            sXMLPart = objRejectionMessageDetail.ErrorTrace2.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            sXML.Append("<cbc:ErrorTrace>" & sXMLPart & "</cbc:ErrorTrace>")
            'Error Trace 3
            sXMLPart = objRejectionMessageDetail.ErrorTrace3.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            ' The third trace append also closes ErrorDetail, so the five blocks of this loop must
            ' stay in this order.
            sXML.Append("<cbc:ErrorTrace>" & sXMLPart & "</cbc:ErrorTrace></cac:ErrorDetail>")


        Next
        'to avoid merge error
        If objErrorMessage.StatusMessage.Count < 1 Then
            ' The empty placeholder mirrors the loop exactly: ErrorCode, one ErrorDescription and
            ' three ErrorTrace elements, all empty.
            sXML.Append("<cac:ErrorDetail><cbc:ErrorCode></cbc:ErrorCode>")
            sXML.Append("<cbc:ErrorDescription></cbc:ErrorDescription>")
            sXML.Append("<cbc:ErrorTrace></cbc:ErrorTrace>")
            sXML.Append("<cbc:ErrorTrace></cbc:ErrorTrace>")
            sXML.Append("<cbc:ErrorTrace></cbc:ErrorTrace></cac:ErrorDetail>")

        End If


        sXML.Append("</ErrorMessage>")
        Return sXML.ToString

    End Function

    ''' <summary>
    ''' Writes a FeeMessage root: the full header, then the issue time and permit number from the
    ''' Permit object, a Licence list, one FeeDetail, a FeeDate and two remark lines. Unlike the
    ''' status reports, it also reads non-text values and uses sentinel checks to leave their
    ''' elements empty when they are unset.
    ''' </summary>
    Public Shared Function WriteFeeMessageReport(ByVal objFeeMessage As FeeMessage) As String
        Dim sXML As New Text.StringBuilder
        Dim sXMLPart As String

        'MessageReference
        sXMLPart = objFeeMessage.Header.MessageReference.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<FeeMessage><cbc:MessageReference>" & sXMLPart & "</cbc:MessageReference>")
        'UCRID
        sXMLPart = objFeeMessage.Header.UCRID.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cac:UniqueReferenceNumber><cbc:ID>" & sXMLPart & "</cbc:ID>")
        'UCRDATE
        sXMLPart = objFeeMessage.Header.UCRDate.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:Date>" & sXMLPart & "</cbc:Date>")
        'UCRSEQUENCENumeric
        sXMLPart = objFeeMessage.Header.UCRSequence.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:SequenceNumeric>" & sXMLPart & "</cbc:SequenceNumeric></cac:UniqueReferenceNumber>")
        'ISSUING AUTHORITY ID
        sXMLPart = objFeeMessage.Header.IssuingAuthorityID.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:IssuingAuthorityID>" & sXMLPart & "</cbc:IssuingAuthorityID>")
        'DECLARANTID
        sXMLPart = objFeeMessage.Header.DeclarantID.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:DeclarantID>" & sXMLPart & "</cbc:DeclarantID>")
        'MESSAGE TYPE
        sXMLPart = objFeeMessage.Header.MessageType.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:CommonAccessReference>" & sXMLPart & "</cbc:CommonAccessReference>")

        'ISSUEDATETIME
        If objFeeMessage.Permit.CAApprovalDateTime <> Nothing Then
            ' Comparing with Nothing tests for the property type's default value, and a match
            ' takes the else branch, which writes an empty IssueDateTime. Any other value is
            ' converted by the & operator without escaping; for a Date that conversion follows the
            ' current culture's settings.
            sXML.Append("<cbc:IssueDateTime>" & objFeeMessage.Permit.CAApprovalDateTime & "</cbc:IssueDateTime>")
        Else
            sXML.Append("<cbc:IssueDateTime></cbc:IssueDateTime>")
        End If
        'PERMIT NUMBER
        sXMLPart = objFeeMessage.Permit.PermitNumber.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        ' The permit number here comes from the Permit object, while the approval and rejection
        ' reports read it from StatusHeader.
        sXML.Append("<cbc:PermitNumber>" & sXMLPart & "</cbc:PermitNumber>")
        'LICENCE
        sXML.Append("<cac:Licence>")
        ' All licences share a single Licence wrapper, one ReferenceID (the licence number) per
        ' licence in list order. For example, three licences give three ReferenceID children.
        For Each objFeeMessageLicence As Licence In objFeeMessage.Licence
            'IDNumber
            sXMLPart = objFeeMessageLicence.IDNumber.Replace("&", "&amp;").Replace("""", "&quot;").Replace("'", "&apos;").Replace("<", "&lt;").Replace(">", "&gt;")
            ' The five replacements are chained in one expression but run in the same order as the
            ' separate-line blocks, with & first.
            sXML.Append("<cbc:ReferenceID>" & sXMLPart & "</cbc:ReferenceID>")
        Next
        ' An empty Licence list still yields one empty ReferenceID, so the Licence wrapper always
        ' has at least one child. The list itself must not be Nothing, since both the loop and
        ' Count use it.
        If objFeeMessage.Licence.Count < 1 Then
            sXML.Append("<cbc:ReferenceID></cbc:ReferenceID>")
        End If
        sXML.Append("</cac:Licence>")

        'FeeDetail
        'FeeCurrencyCode
        If objFeeMessage.FeeMessageDetail.FeeAmount <> 0 Then
            ' A zero amount counts as no fee: the else branch writes FeeAmount with an empty
            ' currencyID and empty content, dropping any currency code the object holds. For
            ' example, amount 0 with a code set still gives currencyID="". A non-zero amount goes
            ' through & conversion, and the currency code is placed inside the double-quoted
            ' attribute without the escape chain.
            sXML.Append("<cac:FeeDetail><cbc:FeeAmount currencyID=""" & objFeeMessage.FeeMessageDetail.FeeCurrencyCode & """>" & objFeeMessage.FeeMessageDetail.FeeAmount & "</cbc:FeeAmount></cac:FeeDetail>")
        Else
            sXML.Append("<cac:FeeDetail><cbc:FeeAmount currencyID=""""></cbc:FeeAmount></cac:FeeDetail>")
        End If
       
        ' A FeeDate equal to the shared minimum-date constant counts as unset and gives an empty
        ' FeeDate element. Any other value is written through & conversion.
        If objFeeMessage.FeeMessageDetail.FeeDate <> CalnoRix.Utilities.CalnoRixConstant.MinDate Then
            sXML.Append("<cbc:FeeDate>" & objFeeMessage.FeeMessageDetail.FeeDate & "</cbc:FeeDate>")
        Else
            sXML.Append("<cbc:FeeDate></cbc:FeeDate>")
        End If

        'FeeRemarks
        'FeeRemarks1
        sXMLPart = objFeeMessage.FeeMessageDetail.FeeRemarks1.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        ' Both remark lines share one Remarks element: FeeRemarks1 opens it and FeeRemarks2 closes
        ' it, so each must be a non-null string for the element to be complete.
        sXML.Append("<cac:Remarks><cbc:FreeText>" & sXMLPart & "</cbc:FreeText>")
        'FeeRemarks2
        sXMLPart = objFeeMessage.FeeMessageDetail.FeeRemarks2.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:FreeText>" & sXMLPart & "</cbc:FreeText></cac:Remarks>")

        ' Closing the root here ends the fee document after the remarks.
        sXML.Append("</FeeMessage>")
        Return sXML.ToString


    End Function

    ''' <summary>
    ''' Builds a CustomsExchangeRate message from four separate inputs instead of one message
    ''' object. The header supplies the identifiers, and one rate object is used only for its issue,
    ''' start and end dates. The rates list fills the ExchangeRate section, and the status messages
    ''' fill CustomsRemarks. Both rate parameters are ByRef but are only read here. The header part
    ''' leaves out the UniqueReferenceNumber group.
    ''' </summary>
    Public Shared Function WriteCustomsExchangeRate(ByRef objCurrencyExchangeRate As TradEConnectUC.CurrencyExchangeRate, ByRef objCurrencyExchangeRates As TradEConnectUC.CurrencyExchangeRates, _
                                        ByVal objHeader As Header, ByVal objStatusMessages As StatusMessages) As String
        Dim sXML As New Text.StringBuilder
        Dim sXMLPart As String

        '<CustomsExchangeRate>
        sXML.Append("<CustomsExchangeRate>")

        'MessageReference
        sXMLPart = objHeader.MessageReference.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        ' Unlike the other reports, the root was opened by its own append before this first field.
        sXML.Append("<cbc:MessageReference>" & sXMLPart & "</cbc:MessageReference>")

        'ISSUING AUTHORITY ID
        sXMLPart = objHeader.IssuingAuthorityID.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:IssuingAuthorityID>" & sXMLPart & "</cbc:IssuingAuthorityID>")
        'DECLARANTID
        sXMLPart = objHeader.DeclarantID.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:DeclarantID>" & sXMLPart & "</cbc:DeclarantID>")
        'MESSAGE TYPE
        sXMLPart = objHeader.MessageType.Replace("&", "&amp;")
        sXMLPart = sXMLPart.Replace("""", "&quot;")
        sXMLPart = sXMLPart.Replace("'", "&apos;")
        sXMLPart = sXMLPart.Replace("<", "&lt;")
        sXMLPart = sXMLPart.Replace(">", "&gt;")
        sXML.Append("<cbc:CommonAccessReference>" & sXMLPart & "</cbc:CommonAccessReference>")

        'ISSUEDATE
        If objCurrencyExchangeRate.IssueDate <> Nothing Then
            ' Each of the three dates is compared with Nothing, the type's default value, and an
            ' empty element is written when they are equal. Other values go through & conversion
            ' with no explicit format, so their text is whatever that conversion produces.
            sXML.Append("<cbc:IssueDate>" & objCurrencyExchangeRate.IssueDate & "</cbc:IssueDate>")
        Else
            sXML.Append("<cbc:IssueDate></cbc:IssueDate>")

        End If

        '<cac:EffectivePeriod>
        sXML.Append("<cac:EffectivePeriod>")
        '<cbc:StartDate>2006-03-04</cbc:StartDate>
        If objCurrencyExchangeRate.StartDate <> Nothing Then
            ' StartDate and EndDate sit inside one EffectivePeriod element, which is always
            ' written even when both dates are empty.
            sXML.Append("<cbc:StartDate>" & objCurrencyExchangeRate.StartDate & "</cbc:StartDate>")
        Else
            sXML.Append("<cbc:StartDate></cbc:StartDate>")

        End If
        '<cbc:EndDate>2006-03-04</cbc:EndDate>
        If objCurrencyExchangeRate.EndDate <> Nothing Then
            sXML.Append("<cbc:EndDate>" & objCurrencyExchangeRate.EndDate & "</cbc:EndDate>")
        Else
            sXML.Append("<cbc:EndDate></cbc:EndDate>")

        End If
        '</cac:EffectivePeriod>
        sXML.Append("</cac:EffectivePeriod>")

        '<cac:CustomsRemarks>
        '<cbc:FreeText>Country of origin is US</cbc:FreeText>
        '<cbc:FreeText>Unknown shipper</cbc:FreeText>
        '</cac:CustomsRemarks>
        sXML.Append("<cac:CustomsRemarks>")
        ' Each status message adds two FreeText children directly to the single CustomsRemarks
        ' element, with no wrapper per message, so two messages give four FreeText elements in a
        ' row.
        For Each objApprovalMessageStatusMessages As StatusMessage In objStatusMessages
            'MessageDescription1
            sXMLPart = objApprovalMessageStatusMessages.MessageDescription1.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            sXML.Append("<cbc:FreeText>" & sXMLPart & "</cbc:FreeText>")
            'MessageDescription2
            sXMLPart = objApprovalMessageStatusMessages.MessageDescription2.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            sXML.Append("<cbc:FreeText>" & sXMLPart & "</cbc:FreeText>")
        Next
        'to avoid merge error
        If objStatusMessages.Count < 1 Then
            ' With no messages, two empty FreeText children stand in for one message's worth of
            ' remarks.
            sXML.Append("<cbc:FreeText></cbc:FreeText>")
            sXML.Append("<cbc:FreeText></cbc:FreeText>")
        End If
        sXML.Append("</cac:CustomsRemarks>")

        '<cac:ExchangeRate>
        ' <cbc:CurrencyCode>GBP</cbc:CurrencyCode>
        ' <cbc:CurrencyDescription>British Pound Sterling</cbc:CurrencyDescription>
        ' <cbc:CurrencyExchangeRate>0.626115</cbc:CurrencyExchangeRate>
        ' <cbc:RateUnit>1</cbc:RateUnit>
        ' <cbc:CountryName>France</cbc:CountryName>
        ' </cac:ExchangeRate>
        sXML.Append("<cac:ExchangeRate>")
        ' All rates are written inside one ExchangeRate element as consecutive runs of five
        ' children, with no wrapper per rate. Two rates give ten children, and a reader can tell
        ' rates apart only by position.
        For Each objExchangeRate As TradEConnectUC.CurrencyExchangeRate In objCurrencyExchangeRates
            'Currency Code
            sXMLPart = objExchangeRate.CurrencyCode.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            sXML.Append("<cbc:CurrencyCode>" & sXMLPart & "</cbc:CurrencyCode>")

            'Currency Description
            sXMLPart = objExchangeRate.CurrencyDescription.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            sXML.Append("<cbc:CurrencyDescription>" & sXMLPart & "</cbc:CurrencyDescription>")

            'Currency Exchange Rate
            sXML.Append("<cbc:CurrencyExchangeRate>" & objExchangeRate.CurrencyExchangeRate & "</cbc:CurrencyExchangeRate>")

            'Unit Rate 
            sXML.Append("<cbc:RateUnit>" & objExchangeRate.UnitRate & "</cbc:RateUnit>")

            'Country Code
            sXMLPart = objExchangeRate.CountryCode.Replace("&", "&amp;")
            sXMLPart = sXMLPart.Replace("""", "&quot;")
            sXMLPart = sXMLPart.Replace("'", "&apos;")
            sXMLPart = sXMLPart.Replace("<", "&lt;")
            sXMLPart = sXMLPart.Replace(">", "&gt;")
            ' CountryCode is written into the CountryName element. The rate and unit values just
            ' before it are appended through & conversion without the escape chain.
            sXML.Append("<cbc:CountryName>" & sXMLPart & "</cbc:CountryName>")

        Next
        'to avoid merge error
        If objCurrencyExchangeRates.Count < 1 Then
            ' The empty placeholder has the same five elements as one rate, so the ExchangeRate
            ' element never comes out empty.
            sXML.Append("<cbc:CurrencyCode></cbc:CurrencyCode>")
            sXML.Append("<cbc:CurrencyDescription></cbc:CurrencyDescription>")
            sXML.Append("<cbc:CurrencyExchangeRate></cbc:CurrencyExchangeRate>")
            sXML.Append("<cbc:RateUnit></cbc:RateUnit>")
            sXML.Append("<cbc:CountryName></cbc:CountryName>")
        End If
        sXML.Append("</cac:ExchangeRate>")

        '</CustomsExchangeRate>
        sXML.Append("</CustomsExchangeRate>")
        ' The string is returned as built, with no XML declaration or namespace declarations
        ' added.
        Return sXML.ToString

    End Function


End Class
