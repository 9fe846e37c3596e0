Imports System.Xml
Imports CalnoRix.Utilities
Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Appends one row per recognised permit element from every response to dt, then sorts the
    ''' table and passes it through RemoveDuplicatePermit. Because dt is ByRef, the caller's
    ''' variable ends up pointing at the new table returned from ToTable, not the one passed in. An
    ''' empty list adds no rows but still sorts the table. A list that is Nothing fails at the For
    ''' Each. An exception part-way through leaves the rows from earlier responses in the table that
    ''' was passed in.
    ''' </summary>
    Public Shared Function CheckAndFilterOutboundMessageOrg(ByRef dt As DataTable, ByRef vstraTradeNetResponse As List(Of String)) As DataTable
        ' Each of the four values is gathered separately while one permit element is walked, and
        ' they are combined into a row only after that element is done. They start empty because
        ' the row test and every exit test treat an empty string as not found.
        Dim strJobNumber As String = ""
        ' The timestamp is built in two steps: first from the Date text, then by appending the
        ' padded sequence. It therefore holds only part of its value while the walk is still
        ' inside UniqueReferenceNumber.
        Dim strDateTimeStamp As String = ""
        ' Filled from CommonAccessReference. A row never needs it, but inside the header loops it
        ' is one of the two values that let the walk stop early.
        Dim strReceiverReference As String = ""
        ' Holds the PermitNumber text, or the CertificateNumber text for certificate-of-origin
        ' messages. Together with the timestamp, it decides whether a row is written and when the
        ' loop over the permit element's children may stop.
        Dim strPermit As String = ""
        ' Each entry is parsed as its own XML document. Rows from all entries go into the same
        ' table, in the order the responses appear in the list. The list itself is only read here.
        For Each strResponse As String In vstraTradeNetResponse

            ' There is one node list per nesting depth. nl holds the children of OutboundMessage,
            ' nl_1 those of the permit element, nl_2 those of a Declaration or permit container,
            ' nl_3 those of a Header, and nl_4 those of UniqueReferenceNumber. Each is reassigned
            ' for every node visited at its depth, so it always refers to the current node's
            ' children.
            Dim nl, nl_1, nl_2, nl_3, nl_4, nl_5 As XmlNodeList

            ' A new document is created for each response, so nodes from an earlier response can
            ' never be matched while a later one is walked.
            Dim xmlDoc As New System.Xml.XmlDocument
            ' This must be set before LoadXml, so that loading does not fetch any external DTD or
            ' entity the response refers to.
            xmlDoc.XmlResolver = Nothing
            ' An entry that is Nothing or is not well-formed XML makes LoadXml throw. Nothing here
            ' catches it, so one bad response stops the remaining ones from being read.
            xmlDoc.LoadXml(strResponse)
            ' GetElementsByTagName matches the qualified name, so only unprefixed OutboundMessage
            ' elements are found, at any depth. Each direct child of such an element is handled as
            ' one candidate row.
            Dim list As XmlNodeList = xmlDoc.GetElementsByTagName("OutboundMessage")
            ' A response can hold several OutboundMessage elements, and they are walked in
            ' document order, each with its own children. A response with no such element adds no
            ' rows and raises no error.
            For Each node As XmlNode In list
                ' ChildNodes includes text and comment nodes as well as elements. Those nodes
                ' reach the Select below and fall through it without setting any value.
                nl = node.ChildNodes
                ' One pass per child. The permit-type Select chooses how the child's descendants
                ' are read, and the row test after it decides, from what was found, whether this
                ' child becomes a row.
                For Each dn As XmlNode In nl
                    ' The list is taken before the Select, so whichever permit branch matches can
                    ' walk the element's own children.
                    nl_1 = dn.ChildNodes
                    ' The same variable is reused for names at every depth below. By the time a
                    ' branch overwrites it, the outer Select has already picked that branch, so
                    ' the overwrite does not change which branch runs.
                    Dim sItemName As String = dn.Name
                    ' Names are compared with their prefix, as written in the document, not by
                    ' namespace URI. A permit element that uses a different prefix for the same
                    ' namespace matches no Case and yields no row.
                    Select Case sItemName
                        ' Text and other non-element nodes between elements are skipped. Any
                        ' element name not listed below also falls through every Case without
                        ' effect.
                        Case "#text"
                            'nothing
                        Case "ipt:InPaymentPermit"
                            ' The permit element's children are read in document order.
                            ' Declaration supplies the timestamp, job number and reference, and
                            ' cac:Permit supplies the permit number. Children with other names are
                            ' passed over.
                            For Each nd As XmlNode In nl_1
                                ' The list is taken for every child, including text nodes, whose
                                ' own child list is simply empty.
                                nl_2 = nd.ChildNodes
                                If nd.Name.Length > 0 Then
                                    sItemName = nd.Name
                                    ' Only Declaration and cac:Permit are read at this level. The
                                    ' permit container keeps the cac: prefix in every branch
                                    ' except the certificate-of-origin one.
                                    Select Case sItemName
                                        Case "#text"
                                            'nothing
                                        Case "ipt:Declaration"
                                            ' Only the Header child is read. Any other element
                                            ' child of Declaration falls through without effect,
                                            ' and the scan moves on to the next one.
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "ipt:Header"
                                                        ' The Header's children are scanned for the
                                                        ' reference and for the UniqueReferenceNumber group.
                                                        ' Any other header child is passed over, but the
                                                        ' exit test at the bottom of this loop still runs on
                                                        ' each pass.
                                                        For Each nd_2 As XmlNode In nl_3
                                                            nl_4 = nd_2.ChildNodes
                                                            sItemName = nd_2.Name
                                                            Select Case sItemName
                                                                Case "#text"
                                                                    'nothing
                                                                Case "cbc:CommonAccessReference"
                                                                    ' The reference is taken from the header itself, not
                                                                    ' from inside UniqueReferenceNumber. It can
                                                                    ' therefore appear before or after that element.
                                                                    strReceiverReference = nd_2.InnerText.Trim
                                                                ' The job number, date and sequence all live inside
                                                                ' this element. A Header without it yields no
                                                                ' timestamp, and so no row comes from this permit
                                                                ' element.
                                                                Case "cac:UniqueReferenceNumber"
                                                                    ' This inner loop has no exit test, so every child
                                                                    ' is read. A repeated cbc:Date or cbc:ID replaces
                                                                    ' the earlier value, and a repeated
                                                                    ' cbc:SequenceNumeric appends a second four-digit
                                                                    ' group to the timestamp.
                                                                    For Each nd_3 As XmlNode In nl_4
                                                                        sItemName = nd_3.Name
                                                                        Select Case sItemName
                                                                            Case "#text"
                                                                                'nothing
                                                                            Case "cbc:ID"
                                                                                ' The job number is never checked before a row is
                                                                                ' added, so a message without cbc:ID still yields a
                                                                                ' row with an empty job number.
                                                                                strJobNumber = nd_3.InnerText.Trim
                                                                            ' The date text is kept as written, apart from
                                                                            ' trimming. It is not parsed, so its format passes
                                                                            ' straight into the timestamp column.
                                                                            Case "cbc:Date"
                                                                                strDateTimeStamp = nd_3.InnerText.Trim
                                                                            ' CInt rounds decimal text to the nearest whole
                                                                            ' number, and halves go to the even neighbour. So
                                                                            ' "2.5" becomes "0002" and "3.5" becomes "0004".
                                                                            ' Text such as " 9 " is trimmed first and gives
                                                                            ' "0009".
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' The four-digit sequence is appended to whatever
                                                                                ' the Date element set, so Date must come before
                                                                                ' SequenceNumeric in the document. If the sequence
                                                                                ' comes first, the later Date overwrites it and the
                                                                                ' sequence is lost. With Date text D and
                                                                                ' SequenceNumeric "7" the timestamp is D followed by
                                                                                ' "0007". A sequence of "12345" stays "12345",
                                                                                ' because the format pads but never truncates. If
                                                                                ' Date is missing, the timestamp is just the padded
                                                                                ' sequence. Text that CInt cannot convert, or that
                                                                                ' overflows an Integer, throws, and this aborts the
                                                                                ' whole call.
                                                                                strDateTimeStamp = strDateTimeStamp & Format(CInt(nd_3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next

                                                            End Select
                                                            ' Once both the timestamp and the reference are
                                                            ' known, the rest of the header is skipped. The
                                                            ' UniqueReferenceNumber loop always runs to its end,
                                                            ' so the sequence is still appended before this
                                                            ' check.
                                                            If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strReceiverReference) Then Exit For
                                                        Next
                                                End Select
                                                ' Only the timestamp is checked here. After the
                                                ' first Declaration child that produced a timestamp,
                                                ' later children, including a second Header, are
                                                ' ignored. A Header without UniqueReferenceNumber
                                                ' lets the scan go on.
                                                If Not String.IsNullOrEmpty(strDateTimeStamp) Then Exit For
                                            Next

                                        ' The permit container is a sibling of Declaration under
                                        ' the permit element. Either may come first, because the
                                        ' exit test at the end of the permit element loop waits
                                        ' until both values exist.
                                        Case "cac:Permit"
                                            ' The children of cac:Permit are scanned for
                                            ' PermitNumber, and any other child is passed over.
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "cbc:PermitNumber"
                                                        ' Trimmed text that is empty, such as whitespace
                                                        ' only, leaves the permit empty, and that counts the
                                                        ' same as not found.
                                                        strPermit = nd_1.InnerText.Trim
                                                End Select
                                                ' The first PermitNumber with non-empty trimmed text
                                                ' wins. An empty one is skipped, so a later
                                                ' PermitNumber can still supply the value.
                                                If Not String.IsNullOrEmpty(strPermit) Then Exit For
                                            Next

                                    End Select
                                End If
                                ' The permit element is left as soon as both values are known.
                                ' Because the check runs after each child, the Declaration and
                                ' cac:Permit children may come in either order. Whatever follows
                                ' the point where both are set is not read.
                                If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strPermit) Then Exit For
                            Next
                        ' This is the same walk as the in-payment branch, with the inp: prefix on
                        ' Declaration and Header. The permit container and the fields inside the
                        ' header keep their cac: and cbc: names.
                        Case "inp:InNonPaymentPermit"
                            For Each nd As XmlNode In nl_1
                                nl_2 = nd.ChildNodes
                                If nd.Name.Length > 0 Then
                                    sItemName = nd.Name
                                    Select Case sItemName
                                        Case "#text"
                                            'nothing
                                        Case "inp:Declaration"
                                            ' The Declaration's children are scanned for
                                            ' inp:Header. A Header with the ipt: prefix under this
                                            ' element matches nothing and is passed over.
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "inp:Header"
                                                        ' Header children are read in document order until
                                                        ' both the timestamp and the reference exist.
                                                        For Each nd_2 As XmlNode In nl_3
                                                            nl_4 = nd_2.ChildNodes
                                                            sItemName = nd_2.Name
                                                            Select Case sItemName
                                                                Case "#text"
                                                                    'nothing
                                                                Case "cbc:CommonAccessReference"
                                                                    strReceiverReference = nd_2.InnerText.Trim
                                                                ' The group's children are read in full before the
                                                                ' header-level exit test runs again.
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each nd_3 As XmlNode In nl_4
                                                                        sItemName = nd_3.Name
                                                                        Select Case sItemName
                                                                            Case "#text"
                                                                                'nothing
                                                                            Case "cbc:ID"
                                                                                ' The job number is taken as trimmed text and is
                                                                                ' neither checked nor converted, so it reaches the
                                                                                ' Job_Number column exactly as found.
                                                                                strJobNumber = nd_3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTimeStamp = nd_3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' Example: with Date text D and SequenceNumeric
                                                                                ' "15", CInt gives 15 and the format pads it, so the
                                                                                ' timestamp becomes D followed by "0015".
                                                                                strDateTimeStamp = strDateTimeStamp & Format(CInt(nd_3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next

                                                            End Select
                                                            ' Exit For leaves only this header loop. Control
                                                            ' then reaches the Declaration-level test below,
                                                            ' which also ends the Declaration scan, because by
                                                            ' then the timestamp is set.
                                                            If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strReceiverReference) Then Exit For
                                                        Next
                                                End Select
                                                ' Leaving the Declaration scan returns control to
                                                ' the permit element's children, where any child not
                                                ' yet read, such as a later cac:Permit, is still
                                                ' visited.
                                                If Not String.IsNullOrEmpty(strDateTimeStamp) Then Exit For
                                            Next

                                        Case "cac:Permit"
                                            ' Scans the permit container for its number, as in the
                                            ' in-payment branch.
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "cbc:PermitNumber"
                                                        strPermit = nd_1.InnerText.Trim
                                                End Select
                                                ' A PermitNumber whose text is whitespace only does
                                                ' not stop this scan, so a second PermitNumber in
                                                ' the same container can still supply the value.
                                                If Not String.IsNullOrEmpty(strPermit) Then Exit For
                                            Next

                                    End Select
                                End If
                                ' When this test passes, the rest of the permit element is skipped
                                ' and control reaches the row test after the outer Select.
                                If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strPermit) Then Exit For
                            Next
                        ' This is the same walk as the in-payment branch, except for where the
                        ' header exit check is placed.
                        Case "out:OutwardPermit"
                            ' Outward permits are read with the out: prefix on Declaration and
                            ' Header.
                            For Each nd As XmlNode In nl_1
                                nl_2 = nd.ChildNodes
                                If nd.Name.Length > 0 Then
                                    sItemName = nd.Name
                                    Select Case sItemName
                                        ' Text children of the permit element match this Case and
                                        ' are passed over. The empty body has the same effect as
                                        ' the bodies that hold only a comment elsewhere.
                                        Case "#text"
                                        Case "out:Declaration"
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "out:Header"
                                                        ' Every child of out:Header is visited here,
                                                        ' including any that come after a complete date and
                                                        ' reference.
                                                        For Each nd_2 As XmlNode In nl_3
                                                            nl_4 = nd_2.ChildNodes
                                                            sItemName = nd_2.Name
                                                            Select Case sItemName
                                                                Case "#text"
                                                                    'nothing
                                                                Case "cbc:CommonAccessReference"
                                                                    strReceiverReference = nd_2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    ' When a header holds two UniqueReferenceNumber
                                                                    ' groups, this loop runs once for each. The second
                                                                    ' group's Date restarts the timestamp, and its
                                                                    ' SequenceNumeric appends to that new value.
                                                                    For Each nd_3 As XmlNode In nl_4
                                                                        nl_5 = nd_3.ChildNodes
                                                                        sItemName = nd_3.Name
                                                                        Select Case sItemName
                                                                            Case "#text"
                                                                                'nothing
                                                                            Case "cbc:ID"
                                                                                strJobNumber = nd_3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTimeStamp = nd_3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' Leading zeros in the source do not change the
                                                                                ' result. A sequence text of "0042" is converted to
                                                                                ' 42 and padded back to "0042".
                                                                                strDateTimeStamp = strDateTimeStamp & Format(CInt(nd_3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                        ' Unlike the other branches, this check runs after
                                                        ' the header loop has finished, so every child of
                                                        ' out:Header is read. A later CommonAccessReference
                                                        ' or UniqueReferenceNumber therefore overwrites an
                                                        ' earlier one here. In the other branches the first
                                                        ' complete pair is kept.
                                                        If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strReceiverReference) Then Exit For
                                                End Select
                                                ' For an out:Header child, the test just above has
                                                ' already left this loop once both values were set.
                                                ' This test therefore only settles the case of a
                                                ' timestamp without a reference, and children that
                                                ' are not a Header.
                                                If Not String.IsNullOrEmpty(strDateTimeStamp) Then Exit For
                                            Next

                                        ' The permit container is read the same way as in the
                                        ' other permit branches.
                                        Case "cac:Permit"
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "cbc:PermitNumber"
                                                        strPermit = nd_1.InnerText.Trim
                                                End Select
                                                ' This stops at the first non-empty number, so a
                                                ' second PermitNumber is not read.
                                                If Not String.IsNullOrEmpty(strPermit) Then Exit For
                                            Next

                                    End Select
                                End If
                                ' This uses the same exit rule as the other branches: once the
                                ' timestamp and the permit both exist, the remaining children of
                                ' out:OutwardPermit are not visited.
                                If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strPermit) Then Exit For
                            Next
                        ' Transhipment movement permits use the tnp: prefix, and the walk and its
                        ' exit tests match the in-payment branch.
                        Case "tnp:TranshipmentMovementPermit"
                            For Each nd As XmlNode In nl_1
                                nl_2 = nd.ChildNodes
                                If nd.Name.Length > 0 Then
                                    sItemName = nd.Name
                                    Select Case sItemName
                                        Case "#text"
                                            'nothing
                                        Case "tnp:Declaration"
                                            ' Scans tnp:Declaration for its Header.
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "tnp:Header"
                                                        ' The header exit test is inside this loop, so the
                                                        ' first complete date and reference pair is kept.
                                                        For Each nd_2 As XmlNode In nl_3
                                                            nl_4 = nd_2.ChildNodes
                                                            sItemName = nd_2.Name
                                                            Select Case sItemName
                                                                Case "#text"
                                                                    'nothing
                                                                Case "cbc:CommonAccessReference"
                                                                    strReceiverReference = nd_2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    ' The ID, Date and SequenceNumeric children may
                                                                    ' appear in any order relative to ID. Only Date must
                                                                    ' come before SequenceNumeric.
                                                                    For Each nd_3 As XmlNode In nl_4
                                                                        sItemName = nd_3.Name
                                                                        Select Case sItemName
                                                                            Case "#text"
                                                                                'nothing
                                                                            Case "cbc:ID"
                                                                                strJobNumber = nd_3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTimeStamp = nd_3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' Example: Date D and sequence "123" give D followed
                                                                                ' by "0123".
                                                                                strDateTimeStamp = strDateTimeStamp & Format(CInt(nd_3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next

                                                            End Select
                                                            ' Leaves only the header loop. The Declaration test
                                                            ' below then ends the Declaration scan too.
                                                            If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strReceiverReference) Then Exit For
                                                        Next
                                                End Select
                                                If Not String.IsNullOrEmpty(strDateTimeStamp) Then Exit For
                                            Next

                                        Case "cac:Permit"
                                            ' Reads the number from cac:Permit, as the other
                                            ' permit-number branches do.
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "cbc:PermitNumber"
                                                        strPermit = nd_1.InnerText.Trim
                                                End Select
                                                If Not String.IsNullOrEmpty(strPermit) Then Exit For
                                            Next

                                    End Select
                                End If
                                ' Both values come from different children, Declaration and
                                ' cac:Permit, so this test usually passes only after both children
                                ' have been visited.
                                If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strPermit) Then Exit For
                            Next
                        ' Certificate-of-origin approvals use the same exit tests as the permit
                        ' branches, with the certificate number standing in for the permit number.
                        Case "coo:CertificateOfOriginApproval"
                            For Each nd As XmlNode In nl_1
                                nl_2 = nd.ChildNodes
                                If nd.Name.Length > 0 Then
                                    sItemName = nd.Name
                                    Select Case sItemName
                                        Case "#text"
                                        ' Certificate-of-origin messages keep their header under
                                        ' coo:OriginalApplication rather than a Declaration
                                        ' element. Their number is under coo:Approval rather than
                                        ' cac:Permit.
                                        Case "coo:OriginalApplication"
                                            ' The OriginalApplication's children are scanned for
                                            ' coo:Header, in the same way a Declaration is scanned
                                            ' in the other branches.
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "coo:Header"
                                                        ' The coo:Header fields use the same cbc: and cac:
                                                        ' names as the other headers, so the job number,
                                                        ' reference and timestamp are built the same way.
                                                        For Each nd_2 As XmlNode In nl_3
                                                            nl_4 = nd_2.ChildNodes
                                                            sItemName = nd_2.Name
                                                            Select Case sItemName
                                                                Case "#text"
                                                                    'nothing
                                                                Case "cbc:CommonAccessReference"
                                                                    strReceiverReference = nd_2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each nd_3 As XmlNode In nl_4
                                                                        sItemName = nd_3.Name
                                                                        Select Case sItemName
                                                                            Case "#text"
                                                                                'nothing
                                                                            Case "cbc:ID"
                                                                                strJobNumber = nd_3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTimeStamp = nd_3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' As elsewhere, a SequenceNumeric that CInt cannot
                                                                                ' convert raises an exception that ends the whole
                                                                                ' call, not just this message.
                                                                                strDateTimeStamp = strDateTimeStamp & Format(CInt(nd_3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next

                                                            End Select
                                                            ' Leaves the coo:Header loop once the timestamp and
                                                            ' the reference both exist.
                                                            If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strReceiverReference) Then Exit For
                                                        Next
                                                End Select
                                                ' Ends the OriginalApplication scan once a timestamp
                                                ' exists, whether or not a reference was found.
                                                If Not String.IsNullOrEmpty(strDateTimeStamp) Then Exit For
                                            Next

                                        Case "coo:Approval"
                                            ' The children of coo:Approval are scanned for
                                            ' CertificateNumber. No cbc:PermitNumber is looked for
                                            ' here.
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "cbc:CertificateNumber"
                                                        ' The certificate number is stored in the permit
                                                        ' field, so for certificate-of-origin messages the
                                                        ' Permit_Number column holds a certificate number.
                                                        ' It also drives the row check and the sort in the
                                                        ' same way.
                                                        strPermit = nd_1.InnerText.Trim
                                                End Select
                                                ' A coo:Approval whose CertificateNumber is empty or
                                                ' absent leaves the permit field empty, so even a
                                                ' complete header yields no row.
                                                If Not String.IsNullOrEmpty(strPermit) Then Exit For
                                            Next

                                    End Select
                                End If
                                ' The same exit rule applies with the certificate number in the
                                ' permit field. If coo:Approval comes first, the walk goes on
                                ' until OriginalApplication has given a timestamp.
                                If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strPermit) Then Exit For
                            Next

                        ' Update permits use the same Declaration and Header names as the matching
                        ' new permit type. Only the outer element name tells them apart, and both
                        ' end up as rows of the same shape.
                        Case "ipt:InPaymentUpdatePermit"
                            ' The body is the same as in the InPaymentPermit branch, so a change
                            ' to how one is read does not reach the other unless it is made in
                            ' both.
                            For Each nd As XmlNode In nl_1
                                nl_2 = nd.ChildNodes
                                If nd.Name.Length > 0 Then
                                    sItemName = nd.Name
                                    Select Case sItemName
                                        Case "#text"
                                        Case "ipt:Declaration"
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "ipt:Header"
                                                        ' The exit test sits inside this header loop, as in
                                                        ' the new in-payment branch, so the first complete
                                                        ' date and reference pair is kept.
                                                        For Each nd_2 As XmlNode In nl_3
                                                            nl_4 = nd_2.ChildNodes
                                                            sItemName = nd_2.Name
                                                            Select Case sItemName
                                                                Case "#text"
                                                                    'nothing
                                                                Case "cbc:CommonAccessReference"
                                                                    strReceiverReference = nd_2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    ' The group's children are read in full, so a
                                                                    ' repeated cbc:ID leaves the last one as the job
                                                                    ' number.
                                                                    For Each nd_3 As XmlNode In nl_4
                                                                        nl_5 = nd_3.ChildNodes
                                                                        sItemName = nd_3.Name
                                                                        Select Case sItemName
                                                                            Case "#text"
                                                                                'nothing
                                                                            Case "cbc:ID"
                                                                                strJobNumber = nd_3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTimeStamp = nd_3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' Example: Date D and SequenceNumeric "1" give D
                                                                                ' followed by "0001".
                                                                                strDateTimeStamp = strDateTimeStamp & Format(CInt(nd_3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                            If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strReceiverReference) Then Exit For
                                                        Next
                                                End Select
                                                ' Ends the scan of ipt:Declaration once a timestamp
                                                ' exists.
                                                If Not String.IsNullOrEmpty(strDateTimeStamp) Then Exit For
                                            Next

                                        ' The update permit carries its number in a cac:Permit
                                        ' container, the same as the new permit.
                                        Case "cac:Permit"
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "cbc:PermitNumber"
                                                        strPermit = nd_1.InnerText.Trim
                                                End Select
                                                If Not String.IsNullOrEmpty(strPermit) Then Exit For
                                            Next

                                    End Select
                                End If
                                ' After this test passes, no further children of the update permit
                                ' are read.
                                If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strPermit) Then Exit For
                            Next
                        ' The non-payment update permit is read with the inp: names, exactly as
                        ' the new non-payment branch.
                        Case "inp:InNonPaymentUpdatePermit"
                            For Each nd As XmlNode In nl_1
                                nl_2 = nd.ChildNodes
                                If nd.Name.Length > 0 Then
                                    sItemName = nd.Name
                                    Select Case sItemName
                                        Case "#text"
                                        Case "inp:Declaration"
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "inp:Header"
                                                        ' The header is scanned until both the timestamp and
                                                        ' the reference exist.
                                                        For Each nd_2 As XmlNode In nl_3
                                                            nl_4 = nd_2.ChildNodes
                                                            sItemName = nd_2.Name
                                                            Select Case sItemName
                                                                Case "#text"
                                                                    'nothing
                                                                Case "cbc:CommonAccessReference"
                                                                    strReceiverReference = nd_2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    ' All children of the group are read, so Date and
                                                                    ' SequenceNumeric combine as in the other branches.
                                                                    For Each nd_3 As XmlNode In nl_4
                                                                        nl_5 = nd_3.ChildNodes
                                                                        sItemName = nd_3.Name
                                                                        Select Case sItemName
                                                                            Case "#text"
                                                                                'nothing
                                                                            Case "cbc:ID"
                                                                                strJobNumber = nd_3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTimeStamp = nd_3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTimeStamp = strDateTimeStamp & Format(CInt(nd_3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                            ' Leaves only the header loop. The Declaration test
                                                            ' below ends the Declaration scan.
                                                            If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strReceiverReference) Then Exit For
                                                        Next
                                                End Select
                                                If Not String.IsNullOrEmpty(strDateTimeStamp) Then Exit For
                                            Next

                                        Case "cac:Permit"
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "cbc:PermitNumber"
                                                        strPermit = nd_1.InnerText.Trim
                                                End Select
                                                ' The first non-empty PermitNumber ends this scan.
                                                If Not String.IsNullOrEmpty(strPermit) Then Exit For
                                            Next

                                    End Select
                                End If
                                ' Once both values exist, the rest of the non-payment update
                                ' permit is skipped.
                                If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strPermit) Then Exit For
                            Next
                        ' Outward update permits check for a complete pair inside the header loop,
                        ' unlike the new outward branch. So when a header repeats its reference
                        ' fields, the two can keep different values.
                        Case "out:OutwardUpdatePermit"
                            For Each nd As XmlNode In nl_1
                                nl_2 = nd.ChildNodes
                                If nd.Name.Length > 0 Then
                                    sItemName = nd.Name
                                    Select Case sItemName
                                        Case "#text"
                                        Case "out:Declaration"
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "out:Header"
                                                        ' Because the exit test is inside this loop, header
                                                        ' children after the first complete date and
                                                        ' reference pair are not read.
                                                        For Each nd_2 As XmlNode In nl_3
                                                            nl_4 = nd_2.ChildNodes
                                                            sItemName = nd_2.Name
                                                            Select Case sItemName
                                                                Case "#text"
                                                                    'nothing
                                                                Case "cbc:CommonAccessReference"
                                                                    strReceiverReference = nd_2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    ' This group's children are read in full before the
                                                                    ' header loop's exit test is reached again.
                                                                    For Each nd_3 As XmlNode In nl_4
                                                                        nl_5 = nd_3.ChildNodes
                                                                        sItemName = nd_3.Name
                                                                        Select Case sItemName
                                                                            Case "#text"
                                                                                'nothing
                                                                            Case "cbc:ID"
                                                                                strJobNumber = nd_3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTimeStamp = nd_3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTimeStamp = strDateTimeStamp & Format(CInt(nd_3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                            ' Exit For here ends only the out:Header loop.
                                                            ' Control then reaches the Declaration test below.
                                                            If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strReceiverReference) Then Exit For
                                                        Next
                                                End Select
                                                ' A timestamp alone is enough to stop the
                                                ' Declaration scan.
                                                If Not String.IsNullOrEmpty(strDateTimeStamp) Then Exit For
                                            Next

                                        Case "cac:Permit"
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "cbc:PermitNumber"
                                                        strPermit = nd_1.InnerText.Trim
                                                End Select
                                                ' This reads only the first non-empty PermitNumber
                                                ' in the container.
                                                If Not String.IsNullOrEmpty(strPermit) Then Exit For
                                            Next

                                    End Select
                                End If
                                ' This exit test matches the other branches and leaves the outward
                                ' update permit once both values are set.
                                If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strPermit) Then Exit For
                            Next
                        ' Transhipment movement update permits use the tnp: names of the new
                        ' transhipment branch and produce rows of the same shape.
                        Case "tnp:TranshipmentMovementUpdatePermit"
                            For Each nd As XmlNode In nl_1
                                nl_2 = nd.ChildNodes
                                If nd.Name.Length > 0 Then
                                    sItemName = nd.Name
                                    Select Case sItemName
                                        Case "#text"
                                        Case "tnp:Declaration"
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "tnp:Header"
                                                        ' The header loop has its exit test inside it, so
                                                        ' the first complete pair is kept.
                                                        For Each nd_2 As XmlNode In nl_3
                                                            nl_4 = nd_2.ChildNodes
                                                            sItemName = nd_2.Name
                                                            Select Case sItemName
                                                                Case "#text"
                                                                    'nothing
                                                                Case "cbc:CommonAccessReference"
                                                                    strReceiverReference = nd_2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    ' Every child of the group is read, so a repeated
                                                                    ' cbc:Date restarts the timestamp.
                                                                    For Each nd_3 As XmlNode In nl_4
                                                                        nl_5 = nd_3.ChildNodes
                                                                        sItemName = nd_3.Name
                                                                        Select Case sItemName
                                                                            Case "#text"
                                                                                'nothing
                                                                            Case "cbc:ID"
                                                                                strJobNumber = nd_3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTimeStamp = nd_3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' Example: Date D and SequenceNumeric "9999" give D
                                                                                ' followed by "9999". A value of 10000 stays five
                                                                                ' digits.
                                                                                strDateTimeStamp = strDateTimeStamp & Format(CInt(nd_3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                            If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strReceiverReference) Then Exit For
                                                        Next
                                                End Select
                                                ' Ends the tnp:Declaration scan once a timestamp
                                                ' exists.
                                                If Not String.IsNullOrEmpty(strDateTimeStamp) Then Exit For
                                            Next

                                        Case "cac:Permit"
                                            For Each nd_1 As XmlNode In nl_2
                                                nl_3 = nd_1.ChildNodes
                                                sItemName = nd_1.Name
                                                Select Case sItemName
                                                    Case "#text"
                                                        'nothing
                                                    Case "cbc:PermitNumber"
                                                        strPermit = nd_1.InnerText.Trim
                                                End Select
                                                ' A blank PermitNumber does not stop the scan, so a
                                                ' later one can still supply the value.
                                                If Not String.IsNullOrEmpty(strPermit) Then Exit For
                                            Next

                                    End Select
                                End If
                                ' Example: a tnp: update permit whose header gives Date D and
                                ' SequenceNumeric "3", but whose cac:Permit has no PermitNumber,
                                ' has a timestamp of D followed by "0003" and an empty permit. The
                                ' row test below therefore adds no row.
                                If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strPermit) Then Exit For
                            Next
                    End Select
                    ' A row needs both a timestamp and a permit or certificate number. The job
                    ' number and the reference may still be empty strings. Children of
                    ' OutboundMessage that match no Case always leave both fields empty and add
                    ' nothing.
                    If Not String.IsNullOrEmpty(strDateTimeStamp) And Not String.IsNullOrEmpty(strPermit) Then
                        ' Values are added by position, so the caller's table must have its first
                        ' four columns in the order timestamp, job number, permit number,
                        ' reference. It must also have columns named Job_Number and Permit_Number
                        ' for the sorts below.
                        dt.Rows.Add(strDateTimeStamp, strJobNumber, strPermit, strReceiverReference)
                    End If

                    'initialize
                    strJobNumber = String.Empty
                    ' The fields are cleared after every child of OutboundMessage, whether or not
                    ' a row was added. Values found in one permit element therefore never combine
                    ' with values from the next, or from the next response.
                    strDateTimeStamp = String.Empty
                    ' Clearing the permit stops a number found in this element from satisfying the
                    ' next element's row test and exit tests.
                    strPermit = String.Empty
                    ' The reference must also be cleared. Otherwise the next element's header loop
                    ' could stop as soon as a timestamp appeared, before reading a
                    ' CommonAccessReference that comes after UniqueReferenceNumber.
                    strReceiverReference = String.Empty

                Next
            Next
        Next
        ' Within one job number, rows are ordered by permit number, descending.
        dt.DefaultView.Sort = "Job_Number Desc, Permit_Number Desc"
        ' ToTable builds a new DataTable with the rows in view order. Assigning it to dt is what
        ' makes the sort stick, since DefaultView.Sort alone leaves the stored row order
        ' unchanged.
        dt = dt.DefaultView.ToTable
        ' All rows in the new table are marked Unchanged, so none of them shows as Added to later
        ' change tracking.
        dt.AcceptChanges()

        ' The table is sorted just before this call, so rows that share a job number reach
        ' RemoveDuplicatePermit next to each other, with the highest permit number first.
        dt = RemoveDuplicatePermit(dt, "Job_Number")
        ' The table is sorted again after removal, so the returned order does not depend on the
        ' order RemoveDuplicatePermit leaves the rows in.
        dt.DefaultView.Sort = "Job_Number Desc, Permit_Number Desc"
        ' A second ToTable call creates another new table. This is the table that both the
        ' caller's variable and the return value end up referring to.
        dt = dt.DefaultView.ToTable
        ' Marks the copied rows Unchanged, as after the first sort.
        dt.AcceptChanges()
        ' The returned table is the same object that dt now holds, so callers may use either the
        ' return value or their ByRef variable.
        Return dt
    End Function


End Class
