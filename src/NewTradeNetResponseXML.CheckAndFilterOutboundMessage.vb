' Turns a list of XML response strings into rows of a caller-supplied DataTable, with at most one
' row for each permit or certificate element directly under an OutboundMessage element. Each such
' element is walked through nested child loops that fill four string accumulators: the cbc:Date
' text with a padded SequenceNumeric suffix, an ID, a permit or certificate number, and a common
' access reference. A row is added only when the date string and the number are both set, and the
' accumulators are cleared after every OutboundMessage child. The table is then sorted descending,
' copied, passed to RemoveDuplicatePermit keyed on Job_Number, and sorted and copied again.
Imports System.Data.SQLite
Imports System.Xml
Imports System.Data.OleDb
Imports TradEConnect.BLL
Imports TradEConnect.DAL
Imports TradEConnect.DataSet
Imports TradEConnect.DAO
Imports CALNORIX.BLL.UTILITY
Imports System.Web.UI.WebControls
Partial Public Class NewTradeNetResponseXML
    ''' <summary>
    ''' Requires dt to have at least four columns that take, by position, the date-and-sequence
    ''' string, the ID, the permit or certificate number and the common access reference. It also
    ''' needs columns named Job_Number and Permit_Number for the sort. With fewer columns Rows.Add
    ''' throws, and a missing sort column makes the Sort assignment throw. Because dt is ByRef and
    ''' is reassigned to new tables, the caller's variable ends up on the returned table. The table
    ''' first passed in keeps the raw, unsorted rows. The list of strings is only read, never
    ''' changed.
    ''' </summary>
    Public Shared Function CheckAndFilterOutboundMessage(ByRef dt As DataTable,
                                                         ByRef vstraTradeNetResponse As List(Of String)) As DataTable
        ' Holds the qualified name (prefix:local) of the node being tested, not a namespace URI.
        ' Every nesting level overwrites it before its own Select, so after an inner loop it no
        ' longer names the outer node, which is why each level reads Name() again.
        Dim strNamespace As String = ""
        ' Receives the text of cbc:ID inside a UniqueReferenceNumber. It is written into the row
        ' but is not required for one, so a row can carry an empty string here.
        Dim strFunctionCode As String = ""
        ' Built from cbc:Date followed by the four-digit padded cbc:SequenceNumeric. Together with
        ' strPermitNumber it decides whether a row is emitted, and it drives most of the early
        ' exits from the nested loops.
        Dim strDateTime As String = ""
        ' Receives cbc:PermitNumber, or cbc:CertificateNumber for certificate-of-origin approvals.
        ' A non-empty value is the second of the two conditions for emitting a row.
        Dim strPermitNumber As String = ""
        ' Receives cbc:CommonAccessReference from a Header or RefundHeader. It is optional for the
        ' row, but inside Declaration-style headers it also takes part in the early exit test.
        Dim strOutboundCommonAccessReference As String = ""
        ' Each string is parsed on its own, but the accumulators are declared outside this loop.
        ' Sharing them is only correct because they are cleared after every OutboundMessage child,
        ' so nothing carries over from one string to the next.
        For Each strTradeNetResponse As String In vstraTradeNetResponse
            Dim xmlTradeNetResponse As New XmlDocument
            ' LoadXml throws XmlException for an empty or malformed string, and that ends the
            ' whole call. Rows already added from earlier strings stay in the caller's original
            ' table, but the sort and RemoveDuplicatePermit steps never run.
            xmlTradeNetResponse.LoadXml(strTradeNetResponse)
            ' GetElementsByTagName compares against the qualified Name and searches the whole
            ' document in document order. Only unprefixed OutboundMessage elements are found, at
            ' any depth, and a string without one adds no rows.
            Dim xndTradeNetResponseRoot As XmlNodeList = xmlTradeNetResponse.GetElementsByTagName("OutboundMessage")

            ' A single response string may hold several OutboundMessage elements. Each is handled
            ' the same way and can add several rows.
            For Each xndTradeNetResponseRoot0 As XmlNode In xndTradeNetResponseRoot
                Dim xndTradeNetResponseRoot0List As XmlNodeList = xndTradeNetResponseRoot0.ChildNodes
                ' Each direct child of OutboundMessage is a candidate for exactly one row.
                ' Children whose names match none of the cases below, including text nodes, leave
                ' the accumulators empty and so add nothing.
                For Each _Node0 As XmlNode In xndTradeNetResponseRoot0List
                    Dim xndTradeNetResponseRootList As XmlNodeList = _Node0.ChildNodes
                    strNamespace = _Node0.Name()

                    ' Matching uses the literal prefix:local string, so a document that binds the
                    ' same namespace URI to a different prefix matches no case. Nine element names
                    ' are recognised. Eight share a RefundOnly / Declaration / cac:Permit layout;
                    ' the certificate-of-origin approval uses OriginalApplication and Approval
                    ' instead.
                    Select Case strNamespace.Trim
                        ' Scans the permit's children in document order. Three child kinds
                        ' contribute values, and scanning stops at the first child after which
                        ' both the date string and the permit number are set, so later children
                        ' are not read.
                        Case "ipt:InPaymentPermit"
                            ' Trace: a permit whose children are cac:Permit (number P1), then
                            ' ipt:Declaration with a Header holding CommonAccessReference R and a
                            ' UniqueReferenceNumber with ID F, Date 123 and SequenceNumeric 7. The
                            ' Permit child sets P1, and the end-of-child check fails because the
                            ' date is still empty. The Header then yields R, F and 1230007, the
                            ' exits fire, and the loop ends with all four values set.
                            For Each _Node As XmlNode In xndTradeNetResponseRootList
                                Dim xndTradeNetResponseProductList As XmlNodeList = _Node.ChildNodes

                                ' Every XmlNode reports a non-empty Name (text nodes report
                                ' #text), so this test admits all children. Nodes with
                                ' unrecognised names simply match no case below.
                                If _Node.Name.Length > 0 Then
                                    strNamespace = _Node.Name()
                                    Select Case strNamespace.Trim
                                        ' Unlike the Declaration branch, the RefundOnly walk has
                                        ' no early exit. Every RefundHeader and every child of it
                                        ' is read, so its last values stand unless a later branch
                                        ' overwrites them.
                                        Case "cac:RefundOnly"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    ' Only RefundHeader children of RefundOnly are read;
                                                    ' any other RefundOnly content is ignored.
                                                    Case "cac:RefundHeader"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                ' InnerText joins all descendant text, so any nested
                                                                ' markup inside the reference would be flattened
                                                                ' into one trimmed string.
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                ' The three reference fields are read in document
                                                                ' order, and that order matters for how the date
                                                                ' string is built.
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            ' A repeated cbc:ID overwrites the earlier one, so
                                                                            ' the last value read is kept.
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            ' This is an assignment, not an append: a cbc:Date
                                                                            ' replaces whatever the string held, including a
                                                                            ' sequence suffix already added. With
                                                                            ' SequenceNumeric 7 read before Date 123, the result
                                                                            ' is just 123, not 1230007.
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' CInt then Format pads to at least four digits.
                                                                                ' Date 123 followed by SequenceNumeric 7 gives
                                                                                ' 1230007, and 12345 is kept whole as 12345. A
                                                                                ' non-numeric or empty sequence makes CInt throw
                                                                                ' InvalidCastException, which aborts the whole call.
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                End Select
                                            Next
                                        ' Reads the Declaration's Header for the same three
                                        ' reference fields as RefundHeader, but with early exits
                                        ' once enough has been found.
                                        Case "ipt:Declaration"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()

                                                Select Case strNamespace.Trim
                                                    ' Only the ipt:Header child is examined. Other
                                                    ' Declaration children pass through without effect,
                                                    ' though each still triggers the date check after
                                                    ' it.
                                                    Case "ipt:Header"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                            ' Exit Select leaves the innermost enclosing Select,
                                                            ' the one testing for ipt:Header, which also
                                                            ' abandons the rest of the Header's children. The
                                                            ' test runs after each Header child. If a RefundOnly
                                                            ' block earlier in the permit already set the date
                                                            ' and reference, the Header is left after its first
                                                            ' child. For example, a first child
                                                            ' cbc:CommonAccessReference replaces the reference,
                                                            ' and the UniqueReferenceNumber that follows is
                                                            ' never read.
                                                            If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strOutboundCommonAccessReference))) Then
                                                                Exit Select
                                                            End If
                                                        Next
                                                End Select
                                                ' This Exit Select targets the Select on the permit
                                                ' child's name, ending the Declaration loop as soon
                                                ' as the date string is non-empty. A date left over
                                                ' from an earlier RefundOnly sibling satisfies it
                                                ' too, so the Declaration can be abandoned after its
                                                ' first child, before its Header is reached.
                                                If (Not String.IsNullOrEmpty(strDateTime)) Then
                                                    Exit Select
                                                End If
                                            Next
                                        ' Pulls the permit number out of the cac:Permit child; no
                                        ' other field of that element is read.
                                        Case "cac:Permit"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    ' Uses trimmed inner text. A PermitNumber holding
                                                    ' only whitespace leaves the value empty, and no row
                                                    ' is emitted unless another cac:Permit later in the
                                                    ' permit supplies one.
                                                    Case "cbc:PermitNumber"
                                                        strPermitNumber = _Node1.InnerText.Trim
                                                End Select
                                                ' Exit For stops at the first non-empty permit
                                                ' number. If a second cac:Permit is reached while
                                                ' the date is still empty, it is left after its
                                                ' first child and replaces the number only if that
                                                ' first child is itself a PermitNumber.
                                                If (Not String.IsNullOrEmpty(strPermitNumber)) Then
                                                    Exit For
                                                End If
                                            Next
                                    End Select
                                End If
                                ' Exit For leaves the loop over the permit's children once both
                                ' required values exist. Children after that point, such as a
                                ' later RefundOnly, contribute nothing, so the reference and ID
                                ' can stay empty even when present further down.
                                If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strPermitNumber))) Then
                                    Exit For
                                End If
                            Next
                        ' Follows the same three-branch walk as the ipt:InPaymentPermit case, with
                        ' inp:Declaration and inp:Header in place of the ipt: names.
                        ' cac:RefundOnly and cac:Permit are matched by the same shared names.
                        Case "inp:InNonPaymentPermit"
                            ' Trace with Declaration first: inp:Declaration sets the date, but the
                            ' check after it fails because the permit number is still empty.
                            ' Scanning goes on to cac:Permit, and once its PermitNumber is read,
                            ' the check at the end of that child ends the loop.
                            For Each _Node As XmlNode In xndTradeNetResponseRootList
                                Dim xndTradeNetResponseProductList As XmlNodeList = _Node.ChildNodes

                                If _Node.Name.Length > 0 Then
                                    strNamespace = _Node.Name()
                                    Select Case strNamespace.Trim
                                        ' Refund data is read here without any exit. When both a
                                        ' RefundOnly and a Declaration are present, the later one
                                        ' in the document decides the reference values, within the
                                        ' limits of the Declaration's exits.
                                        Case "cac:RefundOnly"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cac:RefundHeader"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    ' Trim removes the surrounding whitespace and line
                                                                    ' breaks that pretty-printed XML leaves around the
                                                                    ' text.
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' A SequenceNumeric with no Date before it still
                                                                                ' counts. Sequence 7 alone yields 0007, which is
                                                                                ' non-empty and satisfies the row condition.
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                End Select
                                            Next
                                        ' Matched only under the exact inp:Declaration name; an
                                        ' ipt:Declaration inside this permit would not be
                                        ' recognised here.
                                        Case "inp:Declaration"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()

                                                Select Case strNamespace.Trim
                                                    Case "inp:Header"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    ' If the Header holds more than one
                                                                    ' CommonAccessReference, the last one read before an
                                                                    ' exit wins.
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' Rounding follows CInt before padding. A sequence
                                                                                ' of 7.5 becomes 8 and 6.5 becomes 6 (round half to
                                                                                ' even), giving 0008 and 0006.
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                            ' VB's And is not short-circuiting, so both
                                                            ' IsNullOrEmpty calls run every time. They have no
                                                            ' side effects, so the result is the same as with
                                                            ' AndAlso.
                                                            If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strOutboundCommonAccessReference))) Then
                                                                Exit Select
                                                            End If
                                                        Next
                                                End Select
                                                ' Stops the Declaration scan at the first child
                                                ' after which a date string exists. Declaration
                                                ' children listed after a date-bearing Header are
                                                ' never looked at.
                                                If (Not String.IsNullOrEmpty(strDateTime)) Then
                                                    Exit Select
                                                End If
                                            Next
                                        ' The inp: prefix does not apply here; cac:Permit and
                                        ' cbc:PermitNumber keep the same names for every permit
                                        ' kind.
                                        Case "cac:Permit"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cbc:PermitNumber"
                                                        strPermitNumber = _Node1.InnerText.Trim
                                                End Select
                                                If (Not String.IsNullOrEmpty(strPermitNumber)) Then
                                                    Exit For
                                                End If
                                            Next
                                    End Select
                                End If
                                ' Checked after every child of the permit, including ones that
                                ' matched no case, so the loop ends as soon as the second required
                                ' value appears.
                                If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strPermitNumber))) Then
                                    Exit For
                                End If
                            Next
                        ' Outward permits use out:Declaration and out:Header, and their early exit
                        ' inside the Declaration is placed differently from the other permit
                        ' kinds.
                        Case "out:OutwardPermit"
                            ' Trace: if cac:Permit and out:Declaration together supply both values
                            ' before a cac:RefundOnly child, the loop ends before RefundOnly is
                            ' read. Its RefundHeader reference then never reaches the row.
                            For Each _Node As XmlNode In xndTradeNetResponseRootList
                                Dim xndTradeNetResponseProductList As XmlNodeList = _Node.ChildNodes

                                If _Node.Name.Length > 0 Then
                                    strNamespace = _Node.Name()
                                    Select Case strNamespace.Trim
                                        Case "cac:RefundOnly"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cac:RefundHeader"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' A value beyond Integer range, such as 3000000000,
                                                                                ' makes CInt throw OverflowException. A negative
                                                                                ' sequence such as -7 formats as -0007.
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                End Select
                                            Next
                                        Case "out:Declaration"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()

                                                Select Case strNamespace.Trim
                                                    Case "out:Header"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        Dim xndTradeNetResponsePreProduct1011List As XmlNodeList = _Node3.ChildNodes
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                        ' This check sits after the Header loop rather than
                                                        ' inside it, so the whole Header is read first. Exit
                                                        ' For here leaves the loop over Declaration
                                                        ' children, not the Header loop. Once the Header
                                                        ' yields both date and reference, no further
                                                        ' Declaration child is examined.
                                                        If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strOutboundCommonAccessReference))) Then
                                                            Exit For
                                                        End If
                                                End Select
                                                ' Reached only when the check above did not fire; a
                                                ' date without a reference still ends the
                                                ' Declaration scan here.
                                                If (Not String.IsNullOrEmpty(strDateTime)) Then
                                                    Exit Select
                                                End If
                                            Next
                                        Case "cac:Permit"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cbc:PermitNumber"
                                                        ' cbc:PermitNumber is matched only as a direct child
                                                        ' of cac:Permit; a number nested one level deeper
                                                        ' would not be found.
                                                        strPermitNumber = _Node1.InnerText.Trim
                                                End Select
                                                If (Not String.IsNullOrEmpty(strPermitNumber)) Then
                                                    Exit For
                                                End If
                                            Next
                                    End Select
                                End If
                                ' After this exit, the outward permit's row, if any, is written
                                ' using the four accumulators as they stand.
                                If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strPermitNumber))) Then
                                    Exit For
                                End If
                            Next
                        ' Transhipment movement permits use the same layout with tnp:Declaration
                        ' and tnp:Header, and the same in-loop Exit Select form as the payment
                        ' permit.
                        Case "tnp:TranshipmentMovementPermit"
                            ' Trace with no Declaration: RefundOnly sets the reference, ID and
                            ' date from its RefundHeader, and a following cac:Permit supplies the
                            ' number. The permit still yields a full row, since the row needs only
                            ' the date and the number.
                            For Each _Node As XmlNode In xndTradeNetResponseRootList
                                Dim xndTradeNetResponseProductList As XmlNodeList = _Node.ChildNodes

                                If _Node.Name.Length > 0 Then
                                    strNamespace = _Node.Name()
                                    Select Case strNamespace.Trim
                                        Case "cac:RefundOnly"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cac:RefundHeader"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                ' Source zeros survive only through CInt and Format.
                                                                                ' A SequenceNumeric of 0042 becomes 42 and is padded
                                                                                ' back to 0042, while 00042 is reduced to 0042 as
                                                                                ' well.
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                End Select
                                            Next
                                        Case "tnp:Declaration"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()

                                                Select Case strNamespace.Trim
                                                    ' Header values are read the same way as
                                                    ' RefundHeader values; the two walks differ only in
                                                    ' their exit checks.
                                                    Case "tnp:Header"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                            ' The reference tested here can only come from this
                                                            ' permit, because all accumulators were cleared
                                                            ' after the previous OutboundMessage child.
                                                            If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strOutboundCommonAccessReference))) Then
                                                                Exit Select
                                                            End If
                                                        Next
                                                End Select
                                                If (Not String.IsNullOrEmpty(strDateTime)) Then
                                                    Exit Select
                                                End If
                                            Next
                                        Case "cac:Permit"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cbc:PermitNumber"
                                                        strPermitNumber = _Node1.InnerText.Trim
                                                End Select
                                                If (Not String.IsNullOrEmpty(strPermitNumber)) Then
                                                    Exit For
                                                End If
                                            Next
                                    End Select
                                End If
                                If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strPermitNumber))) Then
                                    Exit For
                                End If
                            Next
                        ' Certificate-of-origin approvals have no RefundOnly or cac:Permit branch.
                        ' The header fields come from coo:OriginalApplication and the number from
                        ' coo:Approval.
                        Case "coo:CertificateOfOriginApproval"
                            ' Trace: coo:OriginalApplication whose coo:Header gives Date 55 and
                            ' SequenceNumeric 3 sets 550003, and a later coo:Approval with
                            ' CertificateNumber C9 sets the number. The check after Approval then
                            ' ends the loop, and the row holds 550003 and C9.
                            For Each _Node As XmlNode In xndTradeNetResponseRootList
                                Dim xndTradeNetResponseProductList As XmlNodeList = _Node.ChildNodes

                                If _Node.Name.Length > 0 Then
                                    strNamespace = _Node.Name()
                                    Select Case strNamespace.Trim
                                        ' Plays the role that Declaration plays for permits, with
                                        ' the same two exits: one after each Header child and one
                                        ' after each OriginalApplication child.
                                        Case "coo:OriginalApplication"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "coo:Header"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                            If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strOutboundCommonAccessReference))) Then
                                                                Exit Select
                                                            End If
                                                        Next
                                                End Select
                                                If (Not String.IsNullOrEmpty(strDateTime)) Then
                                                    Exit Select
                                                End If
                                            Next
                                        ' The certificate number is taken only from the Approval
                                        ' element's direct children.
                                        Case "coo:Approval"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    ' Stored in the same variable as a permit number, so
                                                    ' for this kind the third value passed to Rows.Add
                                                    ' is the certificate number.
                                                    Case "cbc:CertificateNumber"
                                                        strPermitNumber = _Node1.InnerText.Trim
                                                End Select
                                                If (Not String.IsNullOrEmpty(strPermitNumber)) Then
                                                    Exit For
                                                End If
                                            Next
                                    End Select
                                End If
                                ' Without a CertificateNumber the approval yields no row, even
                                ' when the application header supplied a date.
                                If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strPermitNumber))) Then
                                    Exit For
                                End If
                            Next

                        ' Update forms of the payment permit repeat the payment walk under their
                        ' own root name, keeping the ipt:Declaration and ipt:Header names of the
                        ' original permit.
                        Case "ipt:InPaymentUpdatePermit"
                            ' An update permit with no cac:Permit child never sets the number, so
                            ' whatever its Declaration supplies is discarded when the accumulators
                            ' are cleared.
                            For Each _Node As XmlNode In xndTradeNetResponseRootList
                                Dim xndTradeNetResponseProductList As XmlNodeList = _Node.ChildNodes

                                If _Node.Name.Length > 0 Then
                                    strNamespace = _Node.Name()
                                    Select Case strNamespace.Trim
                                        Case "cac:RefundOnly"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cac:RefundHeader"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                End Select
                                            Next
                                        Case "ipt:Declaration"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()

                                                Select Case strNamespace.Trim
                                                    Case "ipt:Header"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        Dim xndTradeNetResponsePreProduct1011List As XmlNodeList = _Node3.ChildNodes
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                            ' As in the payment permit, the Header can be left
                                                            ' after any child once date and reference are both
                                                            ' set.
                                                            If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strOutboundCommonAccessReference))) Then
                                                                Exit Select
                                                            End If
                                                        Next
                                                End Select
                                                If (Not String.IsNullOrEmpty(strDateTime)) Then
                                                    Exit Select
                                                End If
                                            Next
                                        Case "cac:Permit"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cbc:PermitNumber"
                                                        strPermitNumber = _Node1.InnerText.Trim
                                                End Select
                                                If (Not String.IsNullOrEmpty(strPermitNumber)) Then
                                                    Exit For
                                                End If
                                            Next
                                    End Select
                                End If
                                ' Ends the scan of the update permit's children under the same
                                ' two-value condition as every other permit kind.
                                If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strPermitNumber))) Then
                                    Exit For
                                End If
                            Next

                        ' Non-payment update permits reuse the inp: Declaration and Header names
                        ' of the non-payment permit.
                        Case "inp:InNonPaymentUpdatePermit"
                            ' Trace: a Header whose UniqueReferenceNumber carries SequenceNumeric
                            ' 12 but no Date gives the date string 0012. That is enough, with a
                            ' permit number, to emit a row.
                            For Each _Node As XmlNode In xndTradeNetResponseRootList
                                Dim xndTradeNetResponseProductList As XmlNodeList = _Node.ChildNodes

                                If _Node.Name.Length > 0 Then
                                    strNamespace = _Node.Name()
                                    Select Case strNamespace.Trim
                                        Case "cac:RefundOnly"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cac:RefundHeader"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                End Select
                                            Next
                                        Case "inp:Declaration"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()

                                                Select Case strNamespace.Trim
                                                    Case "inp:Header"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        Dim xndTradeNetResponsePreProduct1011List As XmlNodeList = _Node3.ChildNodes
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                            If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strOutboundCommonAccessReference))) Then
                                                                Exit Select
                                                            End If
                                                        Next
                                                End Select
                                                ' Any Declaration child after the one that produced
                                                ' a date string is skipped, including a second
                                                ' Header.
                                                If (Not String.IsNullOrEmpty(strDateTime)) Then
                                                    Exit Select
                                                End If
                                            Next
                                        Case "cac:Permit"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cbc:PermitNumber"
                                                        strPermitNumber = _Node1.InnerText.Trim
                                                End Select
                                                If (Not String.IsNullOrEmpty(strPermitNumber)) Then
                                                    Exit For
                                                End If
                                            Next
                                    End Select
                                End If
                                ' Once this fires, remaining children such as a trailing
                                ' RefundOnly are not read for this update permit.
                                If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strPermitNumber))) Then
                                    Exit For
                                End If
                            Next
                        ' Outward update permits reuse out:Declaration and out:Header. Unlike
                        ' out:OutwardPermit, they test for an early exit after each Header child
                        ' with Exit Select.
                        Case "out:OutwardUpdatePermit"
                            For Each _Node As XmlNode In xndTradeNetResponseRootList
                                Dim xndTradeNetResponseProductList As XmlNodeList = _Node.ChildNodes

                                If _Node.Name.Length > 0 Then
                                    strNamespace = _Node.Name()
                                    Select Case strNamespace.Trim
                                        Case "cac:RefundOnly"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cac:RefundHeader"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                End Select
                                            Next
                                        Case "out:Declaration"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()

                                                Select Case strNamespace.Trim
                                                    Case "out:Header"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        Dim xndTradeNetResponsePreProduct1011List As XmlNodeList = _Node3.ChildNodes
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                            ' Here the check sits inside the Header loop, so the
                                                            ' Header can be left before its
                                                            ' UniqueReferenceNumber when date and reference were
                                                            ' already set. The out:OutwardPermit walk never does
                                                            ' this.
                                                            If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strOutboundCommonAccessReference))) Then
                                                                Exit Select
                                                            End If
                                                        Next
                                                End Select
                                                If (Not String.IsNullOrEmpty(strDateTime)) Then
                                                    Exit Select
                                                End If
                                            Next
                                        ' Number extraction for outward update permits is the same
                                        ' as for outward permits.
                                        Case "cac:Permit"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cbc:PermitNumber"
                                                        strPermitNumber = _Node1.InnerText.Trim
                                                End Select
                                                If (Not String.IsNullOrEmpty(strPermitNumber)) Then
                                                    Exit For
                                                End If
                                            Next
                                    End Select
                                End If
                                If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strPermitNumber))) Then
                                    Exit For
                                End If
                            Next
                        ' Transhipment update permits use the same tnp: names as the transhipment
                        ' permit.
                        Case "tnp:TranshipmentMovementUpdatePermit"
                            ' Trace: a tnp:Header with children CommonAccessReference, then two
                            ' UniqueReferenceNumber elements. After the first one both date and
                            ' reference are set, so the Exit Select fires and the second
                            ' UniqueReferenceNumber is never read.
                            For Each _Node As XmlNode In xndTradeNetResponseRootList
                                Dim xndTradeNetResponseProductList As XmlNodeList = _Node.ChildNodes

                                If _Node.Name.Length > 0 Then
                                    strNamespace = _Node.Name()
                                    Select Case strNamespace.Trim
                                        Case "cac:RefundOnly"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cac:RefundHeader"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                        Next
                                                End Select
                                            Next
                                        Case "tnp:Declaration"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()

                                                Select Case strNamespace.Trim
                                                    Case "tnp:Header"
                                                        For Each _Node2 As XmlNode In xndTradeNetResponseProduct2List
                                                            Dim xndTradeNetResponsePreProduct1010List As XmlNodeList = _Node2.ChildNodes
                                                            strNamespace = _Node2.Name()

                                                            Select Case strNamespace.Trim
                                                                Case "cbc:CommonAccessReference"
                                                                    strOutboundCommonAccessReference = _Node2.InnerText.Trim
                                                                Case "cac:UniqueReferenceNumber"
                                                                    For Each _Node3 As XmlNode In xndTradeNetResponsePreProduct1010List
                                                                        Dim xndTradeNetResponsePreProduct1011List As XmlNodeList = _Node3.ChildNodes
                                                                        strNamespace = _Node3.Name()
                                                                        Select Case strNamespace.Trim
                                                                            Case "cbc:ID"
                                                                                strFunctionCode = _Node3.InnerText.Trim
                                                                            Case "cbc:Date"
                                                                                strDateTime = _Node3.InnerText.Trim
                                                                            Case "cbc:SequenceNumeric"
                                                                                strDateTime &= Format(CInt(_Node3.InnerText.Trim), "0000")
                                                                        End Select
                                                                    Next
                                                            End Select
                                                            ' The reference taken from the Header replaces any
                                                            ' value an earlier RefundOnly supplied for this
                                                            ' permit.
                                                            If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strOutboundCommonAccessReference))) Then
                                                                Exit Select
                                                            End If
                                                        Next
                                                End Select
                                                If (Not String.IsNullOrEmpty(strDateTime)) Then
                                                    Exit Select
                                                End If
                                            Next
                                        Case "cac:Permit"
                                            For Each _Node1 As XmlNode In xndTradeNetResponseProductList
                                                Dim xndTradeNetResponseProduct2List As XmlNodeList = _Node1.ChildNodes
                                                strNamespace = _Node1.Name()
                                                Select Case strNamespace.Trim
                                                    Case "cbc:PermitNumber"
                                                        strPermitNumber = _Node1.InnerText.Trim
                                                End Select
                                                If (Not String.IsNullOrEmpty(strPermitNumber)) Then
                                                    Exit For
                                                End If
                                            Next
                                    End Select
                                End If
                                ' Last permit kind in the Select; after it, control falls to the
                                ' row check whether or not any case matched.
                                If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strPermitNumber))) Then
                                    Exit For
                                End If
                            Next
                    End Select
                    ' Runs once for each OutboundMessage child, matched or not. A row needs only
                    ' the date string and the number; the ID and common access reference may be
                    ' empty. A permit that supplied a number but no Date or SequenceNumeric is
                    ' dropped without a row.
                    If (Not String.IsNullOrEmpty(strDateTime) And (Not String.IsNullOrEmpty(strPermitNumber))) Then
                        ' Rows.Add with these four values fills the first four columns by
                        ' position. More values than columns throws ArgumentException, and any
                        ' further columns take their default values.
                        dt.Rows.Add(strDateTime, strFunctionCode, strPermitNumber, strOutboundCommonAccessReference)
                    End If
                    ' Clearing all four after every child, whether or not a row was added, keeps
                    ' values from one permit, or from a previous string, out of the next one.
                    ' strNamespace needs no reset because it is reassigned before each test.
                    strFunctionCode = String.Empty
                    strDateTime = String.Empty
                    strPermitNumber = String.Empty
                    strOutboundCommonAccessReference = String.Empty
                Next
            Next
        Next

        ' DataView sorting follows the column types of dt: Desc on a string column orders by text,
        ' on a numeric column by number. A sort naming a missing column throws.
        dt.DefaultView.Sort = "Job_Number Desc, Permit_Number Desc"
        ' ToTable copies the view's rows, in sorted order, into a new table with the same columns.
        ' Assigning it to the ByRef dt also replaces the caller's reference.
        dt = dt.DefaultView.ToTable
        ' Resets the RowState of every copied row to Unchanged, so the table no longer reports
        ' them as newly added.
        dt.AcceptChanges()
        ' RemoveDuplicatePermit receives rows already ordered by Job_Number then Permit_Number
        ' descending, with Job_Number as its key argument; its returned table replaces dt.
        dt = RemoveDuplicatePermit(dt, "Job_Number")
        ' Sorting again puts the final result in the same descending order, whatever row order
        ' RemoveDuplicatePermit returns.
        dt.DefaultView.Sort = "Job_Number Desc, Permit_Number Desc"
        ' A second copy, again replacing dt, makes the returned table's physical row order match
        ' the sort instead of relying on its DefaultView.
        dt = dt.DefaultView.ToTable
        ' Leaves every row of the returned table Unchanged, the same state it had after the first
        ' copy.
        dt.AcceptChanges()

        ' At this point the returned table and the caller's ByRef dt are the same object.
        Return dt
    End Function

End Class
