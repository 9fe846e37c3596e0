Imports System.Xml
Imports System.Windows.Forms
Imports TradEConnectUC
Imports TradEConnectDC
Imports TradEPermit.UC

Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' Applies one inbound customs code-table message. xmlBase2 holds the message body's child
    ''' nodes. Records are saved one by one as they are read, and the header (cusCom) is saved
    ''' only after all of them, followed by the audit entry. Any exception that leaves the
    ''' parsing loop skips the header save, the prompt and the audit entry. Records saved before
    ''' the failure are not rolled back.
    ''' </summary>
    Private Shared Function saveCustomsCommonCodes(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strRecipientID As String, ByVal xmlBase2 As XmlNodeList) As TradEPermit.UC.TradeNetMessage


        Dim igr As Integer = 0
        ' cusCom gathers the message-level values for the whole call: the header fields, the
        ' joined remarks and the joined table names. Each record branch reads its release number
        ' and release dates at the moment that record is saved. A record therefore gets only the
        ' header values parsed before it in document order, and cusCom itself is stored once at
        ' the end.
        Dim cusCom As New CustomsCommonCodes
        ' These three flags come from the record's CTL field. They decide how the slash-separated
        ' CD and DES segments are shared out, and the CPDCODE branch copies them. They start False
        ' and go back to False only in the reset after a record whose table name matched.
        Dim importindicator, exportindicator, tpindicator As Boolean
        ' The two dates are shared by all records rather than declared per record. A record
        ' without one of these fields takes the value left by the reset. If the previous record's
        ' table name matched no case, the reset was skipped and that record's date carries over
        ' instead.
        Dim effectivedate, expirydate As DateTime
        ' hsuom holds the text of the last UOM field read in the current record. CHSCODE and
        ' CPDCODE records read it, and a non-blank value on a CPDCODE record also drives the
        ' unit-table check after that branch.
        Dim hsuom As String = ""
        ' chssearchDate1 carries a code, not a date. It holds the record's second cbc:Code or an
        ' HS field's text, whichever was read later. CPCCODE stores it as the procedure code and
        ' CPDCODE as the short code.
        Dim chssearchDate1 As String = ""
        ' The eleven chsseardesc variables hold the CHSCODE description cut into chunks. Only the
        ' CHSCODE branch fills them, and the reset clears them, so every record starts with all
        ' eleven empty.
        Dim chsseardesc1 As String = String.Empty
        Dim chsseardesc2 As String = String.Empty
        Dim chsseardesc3 As String = String.Empty
        Dim chsseardesc4 As String = String.Empty
        Dim chsseardesc5 As String = String.Empty
        Dim chsseardesc6 As String = String.Empty
        Dim chsseardesc7 As String = String.Empty
        Dim chsseardesc8 As String = String.Empty
        Dim chsseardesc9 As String = String.Empty
        Dim chsseardesc10 As String = String.Empty
        Dim chsseardesc11 As String = String.Empty
        ' IMIndic, EXIndic and TPIndic turn True when the record's IM, EX or TP field has
        ' non-blank text. Only the CHSCODE branch reads them, and the reset sets them back to
        ' False.
        Dim IMIndic As Boolean = False
        Dim EXIndic As Boolean = False
        Dim TPIndic As Boolean = False
        ' opcode holds the value of the record's OperationCode attribute. Each table branch
        ' matches ADD, UPD and DEL exactly and case-sensitively. Any other value, the empty string
        ' included, runs none of the three.
        Dim opcode As String = String.Empty
        ' refid holds the record's cbc:ReferenceID text. When a record carries several of them,
        ' the last one read is kept, and every operation except DEL copies it onto the saved
        ' object.
        Dim refid As String = String.Empty
        ' cnt is the record's key, taken from the first cbc:Code. Whether it is empty also tells
        ' the cbc:Code case whether this record has already supplied a code. That is why cnt must
        ' be cleared between records.
        Dim cnt As String = String.Empty
        ' pnt holds the record's description text. It is only ever assigned trimmed inner text or
        ' empty strings, so it is never Nothing, and the pnt.Length calls in the CHSCODE branch
        ' rely on that.
        Dim pnt As String = String.Empty
        ' xfield holds the first attribute value of the field being looked at. It is set in both
        ' passes over a record's fields, so its value after a record is read says nothing about
        ' which pass set it.
        Dim xfield As String = String.Empty
        Dim CtlEffct As String = String.Empty
        ' These three hold the trimmed text of the record's IM, EX and TP fields. The CHSCODE
        ' branch stores them even when blank, and they are cleared in the reset.
        Dim ImpCAnaD As String = String.Empty
        Dim ExpCAnaD As String = String.Empty
        Dim TPCAnaD As String = String.Empty
        Dim ctlValue1 As String = String.Empty
        ' CdType and descptr keep the whole CD and DES text before it is split. Only the split
        ' segments reach the saved objects, through the department and description variables
        ' below.
        Dim CdType As String = String.Empty
        Dim descptr As String = String.Empty
        ' The three department variables take CD segments, and the three description variables
        ' below take DES segments. A slot counts as free while its length is zero, and the sharing
        ' loops use exactly that test to choose where the next segment goes.
        Dim IMContDept As String = String.Empty
        Dim EXContDept As String = String.Empty
        Dim TPContDept As String = String.Empty
        Dim IMCDescp As String = String.Empty
        Dim EXCDescp As String = String.Empty
        Dim TPCDescp As String = String.Empty
        Dim cTypeName As String = String.Empty
        ' isEffective starts False for the call and can only turn True. It turns True when any
        ' record's EffectiveDate falls on or before today's local date, and it is read once, after
        ' the header has been saved.
        Dim isEffective As Boolean = False
        ' CR number and user are set before parsing so that the header carries them whatever
        ' the message contains.
        cusCom.CRNumber = strCRNumber
        ' The header also receives the joined table names and remarks during parsing. Its Save
        ' call is the last store this method makes, after every record branch has run.
        cusCom.UserID = strUserID


        ' Each node in xmlBase2 is handled once, in document order. Header elements set cusCom
        ' fields directly, and the two container elements are walked one level further. A header
        ' element placed after the records still reaches cusCom, but it is not copied onto records
        ' that were already saved.
        For Each childfound As XmlNode In xmlBase2

            ' childnodefound is the current node's child list. Only the cac:CustomsRemarks and
            ' cac:CustomsCommonCodeInformation cases walk it, and every other case reads the
            ' node's inner text instead.
            Dim childnodefound As XmlNodeList = childfound.ChildNodes
            Dim childnodefound1 As XmlNodeList
            ' childnodename is reused at every nesting level below, and inner loops overwrite it.
            ' Each Select reads it straight after it is set, so a later overwrite never changes a
            ' case that has already been chosen.
            Dim childnodename As String = childfound.Name

            ' Text nodes between elements are skipped. Other node types fall through the
            ' Select Case because their names match no element.
            If childnodename <> "#text" Then
                ' Element names are compared as written, prefix included, because XmlNode.Name
                ' returns the qualified name. A message that binds the same namespaces to other
                ' prefixes matches none of these cases, so nothing in it is read or saved.
                Select Case childnodename
                    Case "cbc:MessageReference"
                        ' MessageReference later replaces the job number on the returned message.
                        ' If the element is missing, that job number becomes whatever the property
                        ' holds when it has not been set.
                        cusCom.MessageReference = childfound.InnerText.Trim()

                    Case "cbc:IssuingAuthorityID"
                        ' A repeated header element overwrites the value read before it, so the
                        ' last occurrence in the message wins. This holds for each of the
                        ' single-valued header fields here.
                        cusCom.IssuingAuthorityID = childfound.InnerText.Trim()

                    Case "cbc:CommonAccessReference"
                        cusCom.CommonAccessReference = childfound.InnerText.Trim()

                    Case "cac:CustomsRemarks"
                        ' Only cbc:FreeText children are read. Any other child of
                        ' cac:CustomsRemarks is ignored.
                        For Each childfound1 As XmlNode In childnodefound
                            childnodefound1 = childfound1.ChildNodes
                            childnodename = childfound1.Name
                            If childnodename <> "#text" Then
                                Select Case childnodename
                                    Case "cbc:FreeText"
                                        ' Several cbc:FreeText remarks are joined with a
                                        ' single space in document order. Example: "A" then
                                        ' "B" gives "A B".
                                        If Len(cusCom.Remarks) = 0 Then
                                            ' Len returns 0 for a Nothing string as well as an
                                            ' empty one. The first remark is therefore stored
                                            ' directly whichever of the two Remarks holds at the
                                            ' start.
                                            cusCom.Remarks = childfound1.InnerText.Trim()
                                        Else
                                            Dim remarks As String = cusCom.Remarks
                                            cusCom.Remarks = remarks + " " + childfound1.InnerText.Trim()
                                        End If

                                End Select
                            End If

                        Next

                    Case "cbc:ReleaseNumber"
                        ' The release number is copied into every record saved after this point.
                        ' Records that come before cbc:ReleaseNumber in the message are saved with
                        ' whatever cusCom held before it was set.
                        cusCom.ReleaseNumber = childfound.InnerText.Trim()

                    Case "cbc:ReleaseDate"
                        ' ReleaseDate is read as yyyyMMdd: characters 0-3 give the year, 4-5
                        ' the month and 6-7 the day. Any characters after the eighth are
                        ' ignored. Fewer than eight characters, or non-digits, throw and end
                        ' the whole method.
                        cusCom.ReleaseDate = New Date(Convert.ToInt32(childfound.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(childfound.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(childfound.InnerText.Trim().Substring(6, 2)))
                    Case "cbc:PreviousReleaseNumber"
                        ' The country UPD branch and the ADD and UPD branches of PRTCODE, LOCCODE
                        ' and CPCCODE treat an empty previous release number as not given and skip
                        ' it. Country ADD, CHSCODE and CPDCODE copy it as it stands, empty or not.
                        cusCom.PreviousReleaseNumber = childfound.InnerText.Trim()
                    Case "cbc:PreviousReleaseDate"
                        ' Same yyyyMMdd layout and failure behaviour as ReleaseDate.
                        cusCom.PreviousReleaseDate = New Date(Convert.ToInt32(childfound.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(childfound.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(childfound.InnerText.Trim().Substring(6, 2)))

                    ' Table names and records are siblings inside this element and are read in a
                    ' single pass in document order. A record placed before any table name finds
                    ' cTypeName empty, matches no table and is neither saved nor reset.
                    Case "cac:CustomsCommonCodeInformation"
                        For Each childfound1 As XmlNode In childnodefound
                            childnodefound1 = childfound1.ChildNodes
                            childnodename = childfound1.Name
                            If childnodename <> "#text" Then
                                Select Case childnodename
                                    ' A new table name changes where every following record is
                                    ' routed. The records already read stay with the table that
                                    ' was current when they were saved.
                                    Case "cbc:CustomsCommonCodeTableName"
                                        ' cTypeName keeps its value from one record to the next
                                        ' until another table name appears, so consecutive records
                                        ' share one table. It is stored trimmed here and trimmed
                                        ' again when matched.
                                        cTypeName = childfound1.InnerText.Trim()
                                        ' Each table name in the message is appended with "/".
                                        ' Example: CTYCODE then PRTCODE gives
                                        ' "CTYCODE/PRTCODE". cTypeName keeps only the latest
                                        ' name, and records are routed by that name. A record
                                        ' therefore belongs to the last table name read before
                                        ' it.
                                        If Len(cusCom.CustomsCommonCodeTableName) <> 0 Then
                                            cusCom.CustomsCommonCodeTableName = cusCom.CustomsCommonCodeTableName + "/" + cTypeName
                                        Else
                                            cusCom.CustomsCommonCodeTableName = cTypeName
                                        End If
                                    ' Each record is read, routed to its table and saved before
                                    ' the container loop moves to its next child. A record's
                                    ' effects are therefore in storage before any later record or
                                    ' table name is read.
                                    Case "cac:Record"
                                        ' First pass over the record's fields, only for the
                                        ' CTL field. It sets the import, export and
                                        ' transhipment flags before the main pass below reads
                                        ' CD and DES. Those two fields share their
                                        ' slash-separated segments out by these flags, so CTL
                                        ' must be known first whatever order the fields arrive
                                        ' in.
                                        For i As Integer = 0 To childnodefound1.Count - 1
                                            Dim subnodefound As XmlNode
                                            subnodefound = childnodefound1.Item(i)
                                            Select Case subnodefound.Name
                                                Case "cbc:Field"
                                                    ' Only the first attribute of a field is read here.
                                                    ' A cbc:Field with no attributes throws from the
                                                    ' indexer.
                                                    xfield = subnodefound.Attributes(0).Value
                                                    ' Unlike the main pass, this test looks only at the
                                                    ' first attribute's value, whatever that attribute
                                                    ' is called. A CTL field whose first attribute has
                                                    ' another name is therefore skipped by the main pass
                                                    ' but still sets the flags here.
                                                    If xfield = "CTL" Then
                                                        ' ctlValue1 keeps the trimmed CTL text. Each CTL
                                                        ' field overwrites it, the main pass sets it again,
                                                        ' and the reset clears it.
                                                        ctlValue1 = Trim((subnodefound.InnerText))
                                                        Dim ctlValue2 As String = ctlValue1
                                                        ' Split on "/" always returns at least one segment.
                                                        ' An empty CTL gives a single empty segment, which
                                                        ' contains none of the markers and so sets no flag.
                                                        Dim ctlvalue3() As String = ctlValue2.Split("/"c)
                                                        ' Each segment sets at most one flag, checked in the
                                                        ' order IM, EX, TP. A segment containing both "IM"
                                                        ' and "EX" sets only the import flag. Example:
                                                        ' "IM/EX" sets import and export, while "IMEX" sets
                                                        ' only import.
                                                        For Each ctlvalue4 As String In ctlvalue3
                                                            ' String.Contains is ordinal and case-sensitive, so
                                                            ' lower-case markers such as "im" are not
                                                            ' recognised. A segment only needs to contain the
                                                            ' marker somewhere, so "XIMX" also sets the import
                                                            ' flag.
                                                            If ctlvalue4.Contains("IM") Then
                                                                importindicator = True
                                                            ElseIf ctlvalue4.Contains("EX") Then
                                                                exportindicator = True
                                                            ElseIf ctlvalue4.Contains("TP") Then
                                                                tpindicator = True
                                                            End If
                                                        Next
                                                    End If

                                            End Select
                                        Next

                                        ' The main pass walks the same children again in document
                                        ' order. The CTL flags are already known by now, so CD and
                                        ' DES are shared out correctly even when they come before
                                        ' CTL in the record.
                                        For Each childfound2 As XmlNode In childnodefound1
                                            childnodename = childfound2.Name
                                            If childnodename <> "#text" Then
                                                ' The operation code is read from the record's first
                                                ' attribute. A record must carry OperationCode as
                                                ' its first attribute, or opcode keeps its reset
                                                ' value (empty) and no add, update or delete case
                                                ' runs. The table's save flag is still set, so the
                                                ' reset still happens.
                                                If childfound1.Attributes(0).Name = "OperationCode" Then
                                                    ' This test is repeated for every non-text child,
                                                    ' with the same result each time. opcode is
                                                    ' therefore set before the first field is handled
                                                    ' and before the save branch below can run.
                                                    opcode = childfound1.Attributes(0).Value
                                                End If
                                                Select Case childnodename
                                                    Case "cbc:ReferenceID"
                                                        ' Any blank or missing ReferenceID leaves refid
                                                        ' empty, and every branch except DEL writes it onto
                                                        ' the object anyway.
                                                        refid = Trim(childfound2.InnerText)
                                                    Case "cbc:Code"
                                                        ' A record may hold two cbc:Code elements. The first
                                                        ' fills cnt and the second fills chssearchDate1.
                                                        ' This test runs before the assignment below, so the
                                                        ' first Code never reaches chssearchDate1. Both
                                                        ' values depend on cnt being emptied by the reset
                                                        ' after the previous record.
                                                        If Len(Trim(cnt)) <> 0 Then
                                                            ' The same CR, LF and tab removal as for the key is
                                                            ' applied to the second code. A third cbc:Code in
                                                            ' the same record replaces the second one, because
                                                            ' cnt is still non-empty when it arrives.
                                                            chssearchDate1 = Trim(childfound2.InnerText)

                                                            chssearchDate1 = chssearchDate1.Replace(vbCr, "")
                                                            chssearchDate1 = chssearchDate1.Replace(vbLf, "")
                                                            chssearchDate1 = chssearchDate1.Replace(vbTab, "")

                                                        End If
                                                        ' The first code of the record becomes the key (cnt)
                                                        ' for every table. CR, LF and tab characters are
                                                        ' removed as well as outer spaces, so a value like
                                                        ' "AB" followed by a line break and a tab is stored
                                                        ' as "AB".
                                                        If Len(Trim(cnt)) = 0 Then
                                                            ' Only the first cbc:Code of a record reaches this
                                                            ' assignment. Every later one is routed to
                                                            ' chssearchDate1 by the test above.
                                                            cnt = Trim(childfound2.InnerText)

                                                            cnt = cnt.Replace(vbCr, "")
                                                            cnt = cnt.Replace(vbLf, "")
                                                            cnt = cnt.Replace(vbTab, "")

                                                        End If
                                                    Case "cac:Description"
                                                        ' Looping over an XmlNode enumerates its child
                                                        ' nodes, so this walks the children of
                                                        ' cac:Description. Children other than cbc:FreeText
                                                        ' are ignored.
                                                        For Each childfound3 As XmlNode In childfound2
                                                            ' Reassigning childnodefound1 here does not disturb
                                                            ' the record loop above, because For Each reads its
                                                            ' collection once, when the loop starts. The next
                                                            ' record assigns the variable again before using it.
                                                            childnodefound1 = childfound3.ChildNodes
                                                            childnodename = childfound3.Name
                                                            If childnodename <> "#text" Then
                                                                Select Case childnodename
                                                                    Case "cbc:FreeText"
                                                                        ' When a description holds several FreeText
                                                                        ' elements, the last one wins.
                                                                        pnt = childfound3.InnerText.Trim()
                                                                End Select
                                                            End If
                                                        Next
                                                    Case "cbc:EffectiveDate"

                                                        ' EffectiveDate must be at least 14 digits laid out
                                                        ' as yyyyMMddHHmmss, read as local time. A shorter
                                                        ' value throws ArgumentOutOfRangeException from
                                                        ' Substring. Non-digits throw FormatException. An
                                                        ' impossible month or day throws from the Date
                                                        ' constructor. None of these are caught here.
                                                        effectivedate = New Date(Convert.ToInt32(childfound2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(childfound2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(childfound2.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(childfound2.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(childfound2.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(childfound2.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)

                                                        ' isEffective is never cleared in the per-record
                                                        ' reset. Once any record sets it, the restart prompt
                                                        ' is shown after the whole message has been saved.
                                                        If effectivedate.Date <= Date.Today Then
                                                            ' Only the date part is compared, against the local
                                                            ' date. Example: an EffectiveDate of today at
                                                            ' 23:59:59 still sets the flag, while any time
                                                            ' tomorrow does not, and such a record is saved with
                                                            ' no prompt.
                                                            isEffective = True
                                                        End If
                                                    ' Unlike EffectiveDate, the expiry date is never
                                                    ' compared with today. It has no effect on the
                                                    ' restart prompt and is only copied onto the saved
                                                    ' object.
                                                    Case "cbc:ExpiryDate"

                                                        ' ExpiryDate uses the same 14-digit yyyyMMddHHmmss
                                                        ' layout as EffectiveDate and fails the same ways.
                                                        expirydate = New Date(Convert.ToInt32(childfound2.InnerText.Trim().Substring(0, 4)), Convert.ToInt32(childfound2.InnerText.Trim().Substring(4, 2)), Convert.ToInt32(childfound2.InnerText.Trim().Substring(6, 2)), Convert.ToInt32(childfound2.InnerText.Trim().Substring(8, 2)), Convert.ToInt32(childfound2.InnerText.Trim().Substring(10, 2)), Convert.ToInt32(childfound2.InnerText.Trim().Substring(12, 2)), DateTimeKind.Local)

                                                    Case "cbc:Field"
                                                        ' Fields are recognised only when ID is their first
                                                        ' attribute. A field whose first attribute is
                                                        ' anything else is ignored, including CTL, CD and
                                                        ' DES.
                                                        If childfound2.Attributes(0).Name = "ID" Then

                                                            ' In this pass xfield is taken from an attribute
                                                            ' named ID, so it holds a field ID such as IM, UOM
                                                            ' or CD. Names that match no case below are read and
                                                            ' then ignored.
                                                            xfield = childfound2.Attributes(0).Value
                                                            Select Case xfield


                                                                Case "IM"
                                                                    ' The trimmed text is kept whether or not it is
                                                                    ' blank, but IMIndic turns True only for non-blank
                                                                    ' text. EX and TP below follow the same rule with
                                                                    ' their own variables.
                                                                    ImpCAnaD = childfound2.InnerText.Trim()
                                                                    If Len(Trim(ImpCAnaD)) <> 0 Then
                                                                        IMIndic = True
                                                                    End If
                                                                Case "EX"
                                                                    ExpCAnaD = childfound2.InnerText.Trim()
                                                                    If Len(Trim(ExpCAnaD)) <> 0 Then
                                                                        EXIndic = True
                                                                    End If

                                                                Case "TP"
                                                                    TPCAnaD = childfound2.InnerText.Trim()
                                                                    If Len(Trim(TPCAnaD)) <> 0 Then
                                                                        TPIndic = True
                                                                    End If

                                                                Case "UOM"
                                                                    ' A blank UOM field still overwrites an earlier unit
                                                                    ' in the same record with an empty string. The
                                                                    ' CHSCODE and CPDCODE branches then treat that
                                                                    ' record as having no unit.
                                                                    hsuom = childfound2.InnerText.Trim()

                                                                Case "HS"
                                                                    ' An HS field also fills chssearchDate1, and it
                                                                    ' replaces a value taken from a second cbc:Code if
                                                                    ' it comes later in the record. CPCCODE and CPDCODE
                                                                    ' read that shared value.
                                                                    chssearchDate1 = childfound2.InnerText.Trim()

                                                                Case "CTL"
                                                                    ctlValue1 = Trim((childfound2.InnerText))

                                                                    Dim ctlValue As String = ctlValue1

                                                                    Dim ctlvalue3() As String = ctlValue.Split("/"c)
                                                                    For Each ctlvalue4 As String In ctlvalue3


                                                                        ' Same parsing as the first pass over CTL. Running
                                                                        ' it again leaves the flags as they were, because it
                                                                        ' only ever sets them to True.
                                                                        If ctlvalue4.Contains("IM") Then
                                                                            importindicator = True
                                                                        ElseIf ctlvalue4.Contains("EX") Then
                                                                            exportindicator = True
                                                                        ElseIf ctlvalue4.Contains("TP") Then
                                                                            tpindicator = True
                                                                        End If

                                                                    Next

                                                                Case "CD"
                                                                    ' CD segments are not trimmed. Example: with CTL
                                                                    ' "IM/EX", the CD text "A / B" splits into "A " and
                                                                    ' " B". IMContDept gets "A " and EXContDept gets "
                                                                    ' B", outer spaces included.
                                                                    CdType = childfound2.InnerText.Trim()
                                                                    Dim cdvalue As String = CdType

                                                                    Dim cdvalue3() As String = cdvalue.Split("/"c)
                                                                    ' Each CD segment goes, in order, to the first
                                                                    ' flagged direction whose department is still empty.
                                                                    ' Example: CTL "IM/TP" and CD "A/B" give IMContDept
                                                                    ' = "A" and TPContDept = "B", and EXContDept stays
                                                                    ' empty. Segments beyond the number of flagged
                                                                    ' directions are dropped. With fewer segments, the
                                                                    ' later directions stay empty.
                                                                    For Each cdvalue4 As String In cdvalue3
                                                                        ' An empty segment does not hold a place, because
                                                                        ' the slot it was written to still has length zero.
                                                                        ' Example: with CTL "IM/EX" and CD "/B", "" goes to
                                                                        ' IMContDept, then "B" replaces it there, and
                                                                        ' EXContDept stays empty. A second CD field in the
                                                                        ' same record can only fill slots that are still
                                                                        ' empty.
                                                                        If importindicator AndAlso Len(IMContDept) = 0 Then
                                                                            IMContDept = cdvalue4
                                                                        ElseIf exportindicator AndAlso Len(EXContDept) = 0 Then
                                                                            EXContDept = cdvalue4
                                                                        ElseIf tpindicator AndAlso Len(TPContDept) = 0 Then
                                                                            TPContDept = cdvalue4
                                                                        End If
                                                                    Next

                                                                Case "DES"
                                                                    ' DES is split on "/" like CD. Its segments are not
                                                                    ' trimmed either.
                                                                    descptr = childfound2.InnerText.Trim()
                                                                    Dim descrptvalue As String = descptr

                                                                    Dim descrptvalue3() As String = descrptvalue.Split("/"c)
                                                                    ' DES is shared out the same way as CD. Example: CTL
                                                                    ' "IM/EX" and DES "X/Y" give IMCDescp = "X" and
                                                                    ' EXCDescp = "Y".
                                                                    For Each descrptvalue4 As String In descrptvalue3
                                                                        ' The rules for CD apply here unchanged, including
                                                                        ' an empty segment that does not use up a slot. The
                                                                        ' description slots fill independently of the
                                                                        ' department slots, so CD and DES can end up aligned
                                                                        ' differently when either has empty segments.
                                                                        If importindicator AndAlso Len(IMCDescp) = 0 Then
                                                                            IMCDescp = descrptvalue4
                                                                        ElseIf exportindicator AndAlso Len(EXCDescp) = 0 Then
                                                                            EXCDescp = descrptvalue4
                                                                        ElseIf tpindicator AndAlso Len(TPCDescp) = 0 Then
                                                                            TPCDescp = descrptvalue4
                                                                        End If
                                                                    Next
                                                            End Select

                                                            CtlEffct = childfound2.InnerText.Trim()
                                                        End If
                                                End Select
                                            End If
                                            ' A record is applied only once its last child node
                                            ' has been read, so every field of the record is
                                            ' gathered before anything is saved. The branch runs
                                            ' after the Select above, so the last field's value
                                            ' is already stored in the locals when the save
                                            ' runs.
                                            If childfound2.NextSibling Is Nothing Or childnodename = "cac:Record" Then
                                                ' save becomes True only when the table name matches
                                                ' a case below. The test above sits outside the
                                                ' text-node check, so a record that ends with a
                                                ' whitespace text node is still saved when that node
                                                ' is reached.
                                                Dim save As Boolean = False
                                                ' If no table name has been read yet, cTypeName is
                                                ' empty and no case matches. Names are compared
                                                ' case-sensitively, so "ctycode" is not CTYCODE.
                                                Select Case Trim(cTypeName)
                                                    ' Table names are matched exactly after trimming.
                                                    ' Any other name leaves save False, so nothing is
                                                    ' stored and the record's values are not reset.
                                                    Case "CTYCODE" '"COUNTRY"

                                                        ' save is set before the operation code is checked.
                                                        ' A record with an unknown opcode therefore still
                                                        ' gets the reset, so its values do not leak into the
                                                        ' next record.
                                                        save = True
                                                        ' country is assigned only inside the three
                                                        ' operation cases. For any other opcode it stays
                                                        ' Nothing and no member is called on it.
                                                        Dim country As TradEConnectUC.Country
                                                        Select Case opcode
                                                            Case "ADD"
                                                                country = New TradEConnectUC.Country()
                                                                ' The key comes from the record's first cbc:Code and
                                                                ' the name from its description. Example: cbc:Code
                                                                ' "AA" with FreeText "Name" under CTYCODE with ADD
                                                                ' saves a country with code AA and name Name.
                                                                country.CountryCode = cnt
                                                                country.CountryName = pnt
                                                                ' The release number and date come from cusCom as
                                                                ' parsed so far, not from the record itself.
                                                                country.ReleaseNumber = cusCom.ReleaseNumber
                                                                country.ReleaseDate = cusCom.ReleaseDate
                                                                country.PreviousReleaseNumber = cusCom.PreviousReleaseNumber
                                                                country.PreviousReleaseDate = cusCom.PreviousReleaseDate
                                                                country.ReferenceID = refid
                                                                ' These dates are the record's own when it carried
                                                                ' them. Otherwise they are the value left by the
                                                                ' reset, or the default Date value for the first
                                                                ' record.
                                                                country.EffectiveDate = effectivedate
                                                                country.ExpiryDate = expirydate
                                                                country.OperationCode = opcode
                                                                ' ADD has no fallback. A failing save leaves this
                                                                ' method, so later records, cusCom.Save and the
                                                                ' audit entry never run.
                                                                country.SaveCusCom()
                                                            Case "UPD"
                                                                ' UPD and DEL pass the key to the constructor and
                                                                ' then set the key property again, so the saved
                                                                ' object carries cnt either way.
                                                                country = New TradEConnectUC.Country(cnt)
                                                                country.CountryCode = cnt
                                                                ' An update with no description keeps the name the
                                                                ' object already holds instead of blanking it.
                                                                If Len(pnt) <> 0 Then
                                                                    country.CountryName = pnt
                                                                End If
                                                                ' The release number and date are overwritten on
                                                                ' every update, even when the message had no
                                                                ' cbc:ReleaseNumber or cbc:ReleaseDate.
                                                                country.ReleaseNumber = cusCom.ReleaseNumber
                                                                country.ReleaseDate = cusCom.ReleaseDate
                                                                If Len(cusCom.PreviousReleaseNumber) <> 0 Then
                                                                    country.PreviousReleaseNumber = cusCom.PreviousReleaseNumber
                                                                End If
                                                                ' The previous release date is copied only when it
                                                                ' differs from MinDate(). The previous release
                                                                ' number, just above, is copied only when it is
                                                                ' non-empty. When the message carried no previous
                                                                ' release, the update leaves those values as the
                                                                ' object already holds them. Country ADD copies both
                                                                ' without this check.
                                                                If cusCom.PreviousReleaseDate <> CalnoRix.Utilities.CalnoRixConstant.MinDate() Then
                                                                    country.PreviousReleaseDate = cusCom.PreviousReleaseDate
                                                                End If

                                                                ' The reference ID, both dates and the operation
                                                                ' code are overwritten on update, even when blank.
                                                                country.ReferenceID = refid
                                                                country.EffectiveDate = effectivedate
                                                                country.ExpiryDate = expirydate
                                                                country.OperationCode = opcode
                                                                ' For UPD, any exception from SaveCusCom, not only a
                                                                ' duplicate key, falls back to UpdateCusCom. If
                                                                ' UpdateCusCom also throws, the exception leaves
                                                                ' this method. Records already applied stay applied,
                                                                ' and the header save and the audit entry are
                                                                ' skipped.
                                                                Try
                                                                    country.SaveCusCom()
                                                                Catch ex As Exception
                                                                    country.UpdateCusCom()
                                                                End Try

                                                            Case "DEL"
                                                                ' A country DEL sends no name, release values or
                                                                ' reference ID. Those properties hold whatever the
                                                                ' object has after construction.
                                                                country = New TradEConnectUC.Country(cnt)
                                                                country.CountryCode = cnt
                                                                country.EffectiveDate = effectivedate
                                                                country.ExpiryDate = expirydate
                                                                country.OperationCode = opcode
                                                                ' DEL takes the same save-then-update fallback as
                                                                ' UPD. It sets only the key, the dates and the
                                                                ' operation code.
                                                                Try
                                                                    country.SaveCusCom()
                                                                Catch ex As Exception
                                                                    country.UpdateCusCom()
                                                                End Try

                                                        End Select
                                                        country = Nothing

                                                    Case "PRTCODE" '"PORT"

                                                        save = True
                                                        ' port is assigned only in the three operation
                                                        ' cases, as with country.
                                                        Dim port As TradEConnectUC.InternationalPort
                                                        Select Case opcode
                                                            Case "ADD"
                                                                port = New TradEConnectUC.InternationalPort
                                                                ' The port code is the record's key, and the port
                                                                ' name and PODescription both take the description
                                                                ' text.
                                                                port.PortCode = cnt
                                                                port.PortName = pnt
                                                                port.PODescription = pnt
                                                                port.ReleaseNumber = cusCom.ReleaseNumber
                                                                port.ReleaseDate = cusCom.ReleaseDate
                                                                ' Unlike country ADD, port ADD applies the same
                                                                ' previous-release checks as UPD. A message with no
                                                                ' previous release leaves those properties as the
                                                                ' new object holds them.
                                                                If Len(cusCom.PreviousReleaseNumber) <> 0 Then
                                                                    port.PreviousReleaseNumber = cusCom.PreviousReleaseNumber
                                                                End If
                                                                If cusCom.PreviousReleaseDate <> CalnoRix.Utilities.CalnoRixConstant.MinDate() Then
                                                                    port.PreviousReleaseDate = cusCom.PreviousReleaseDate
                                                                End If
                                                                port.ReferenceID = refid
                                                                port.EffectiveDate = effectivedate
                                                                port.ExpiryDate = expirydate
                                                                port.OperationCode = opcode
                                                                ' Port ADD has no fallback. A failing save ends the
                                                                ' method before any later record, the header save or
                                                                ' the audit entry.
                                                                port.SaveCusCom()
                                                            Case "UPD"
                                                                port = New TradEConnectUC.InternationalPort(cnt)

                                                                port.PortCode = cnt
                                                                ' A port's name and description come from the same
                                                                ' text, and both keep their current value when the
                                                                ' update carries no description.
                                                                If Len(pnt) <> 0 Then
                                                                    port.PortName = pnt
                                                                    port.PODescription = pnt
                                                                End If
                                                                ' As with countries, the release number and date are
                                                                ' overwritten unconditionally on update.
                                                                port.ReleaseNumber = cusCom.ReleaseNumber
                                                                port.ReleaseDate = cusCom.ReleaseDate
                                                                If Len(cusCom.PreviousReleaseNumber) <> 0 Then
                                                                    port.PreviousReleaseNumber = cusCom.PreviousReleaseNumber
                                                                End If
                                                                If cusCom.PreviousReleaseDate <> CalnoRix.Utilities.CalnoRixConstant.MinDate() Then
                                                                    port.PreviousReleaseDate = cusCom.PreviousReleaseDate
                                                                End If
                                                                port.ReferenceID = refid
                                                                port.EffectiveDate = effectivedate
                                                                port.ExpiryDate = expirydate
                                                                port.OperationCode = opcode
                                                                Try
                                                                    port.SaveCusCom()
                                                                Catch ex As Exception
                                                                    port.UpdateCusCom()
                                                                End Try
                                                            Case "DEL"
                                                                ' Port DEL carries only the key, the dates and the
                                                                ' operation code, and takes the same
                                                                ' save-then-update fallback as UPD.
                                                                port = New TradEConnectUC.InternationalPort(cnt)
                                                                port.PortCode = cnt
                                                                port.EffectiveDate = effectivedate
                                                                port.ExpiryDate = expirydate
                                                                port.OperationCode = opcode
                                                                Try
                                                                    port.SaveCusCom()
                                                                Catch ex As Exception
                                                                    port.UpdateCusCom()
                                                                End Try

                                                        End Select
                                                        port = Nothing

                                                    Case "LOCCODE" '"LOCATION"

                                                        save = True
                                                        ' location is assigned only in the three operation
                                                        ' cases.
                                                        Dim location As TradEConnectUC.SingaporePlace
                                                        Select Case opcode
                                                            Case "ADD"
                                                                location = New TradEConnectUC.SingaporePlace
                                                                ' For locations, the code fills both the short code
                                                                ' and the place code.
                                                                location.InhouseShortCode = cnt
                                                                location.PlaceCode = cnt
                                                                location.PlaceDescription = pnt
                                                                location.ReleaseNumber = cusCom.ReleaseNumber
                                                                location.ReleaseDate = cusCom.ReleaseDate
                                                                If Len(cusCom.PreviousReleaseNumber) <> 0 Then
                                                                    location.PreviousReleaseNumber = cusCom.PreviousReleaseNumber
                                                                End If
                                                                If cusCom.PreviousReleaseDate <> CalnoRix.Utilities.CalnoRixConstant.MinDate() Then
                                                                    location.PreviousReleaseDate = cusCom.PreviousReleaseDate
                                                                End If
                                                                location.ReferenceID = refid
                                                                location.EffectiveDate = effectivedate
                                                                location.ExpiryDate = expirydate
                                                                location.OperationCode = opcode
                                                                ' Location ADD has no fallback. An exception from
                                                                ' SaveCusCom ends the method.
                                                                location.SaveCusCom()
                                                            Case "UPD"
                                                                ' UPD sets PlaceCode but not InhouseShortCode,
                                                                ' unlike ADD. The short code is whatever the object
                                                                ' holds after construction with the key.
                                                                location = New TradEConnectUC.SingaporePlace(cnt)
                                                                location.PlaceCode = cnt
                                                                ' A location's place description is overwritten only
                                                                ' when the message supplies one.
                                                                If Len(pnt) > 0 Then
                                                                    location.PlaceDescription = pnt
                                                                End If
                                                                location.ReleaseNumber = cusCom.ReleaseNumber
                                                                location.ReleaseDate = cusCom.ReleaseDate
                                                                If Len(cusCom.PreviousReleaseNumber) <> 0 Then
                                                                    location.PreviousReleaseNumber = cusCom.PreviousReleaseNumber
                                                                End If
                                                                If cusCom.PreviousReleaseDate <> CalnoRix.Utilities.CalnoRixConstant.MinDate() Then
                                                                    location.PreviousReleaseDate = cusCom.PreviousReleaseDate
                                                                End If
                                                                location.ReferenceID = refid
                                                                location.EffectiveDate = effectivedate
                                                                location.ExpiryDate = expirydate
                                                                location.OperationCode = opcode
                                                                Try
                                                                    location.SaveCusCom()
                                                                Catch ex As Exception
                                                                    location.UpdateCusCom()
                                                                End Try
                                                            Case "DEL"
                                                                ' Location DEL also sets PlaceCode only, besides the
                                                                ' dates and the operation code.
                                                                location = New TradEConnectUC.SingaporePlace(cnt)
                                                                location.PlaceCode = cnt
                                                                location.EffectiveDate = effectivedate
                                                                location.ExpiryDate = expirydate
                                                                location.OperationCode = opcode
                                                                Try
                                                                    location.SaveCusCom()
                                                                Catch ex As Exception
                                                                    location.UpdateCusCom()
                                                                End Try

                                                        End Select
                                                        location = Nothing
                                                    ' One record may carry two codes here: cnt and
                                                    ' chssearchDate1.
                                                    Case "CPCCODE"

                                                        save = True
                                                        ' cpc is assigned only in the three operation cases.
                                                        Dim cpc As TradEConnectUC.CustomsProcedureCodeLinkHS
                                                        Select Case opcode
                                                            Case "ADD"
                                                                cpc = New TradEConnectUC.CustomsProcedureCodeLinkHS
                                                                cpc.InhouseShortCode = cnt
                                                                ' The procedure code comes from the record's second
                                                                ' code, or from an HS field. cnt is used for both
                                                                ' the short code and the additional procedure code.
                                                                cpc.CustomsProcedureCode = chssearchDate1
                                                                cpc.AdditionalProcedureCode = cnt
                                                                ' ADD writes the description even when it is empty.
                                                                ' UPD below writes it only when non-empty.
                                                                cpc.Description = pnt
                                                                cpc.ReleaseNumber = cusCom.ReleaseNumber
                                                                cpc.ReleaseDate = cusCom.ReleaseDate
                                                                If Len(cusCom.PreviousReleaseNumber) <> 0 Then
                                                                    cpc.PreviousReleaseNumber = cusCom.PreviousReleaseNumber
                                                                End If
                                                                If cusCom.PreviousReleaseDate <> CalnoRix.Utilities.CalnoRixConstant.MinDate() Then
                                                                    cpc.PreviousReleaseDate = cusCom.PreviousReleaseDate
                                                                End If
                                                                cpc.ReferenceID = refid
                                                                cpc.EffectiveDate = effectivedate
                                                                cpc.ExpiryDate = expirydate
                                                                cpc.OperationCode = opcode
                                                                ' ADD has no fallback for this table either. A
                                                                ' failing SaveCusCom ends the method.
                                                                cpc.SaveCusCom()
                                                            Case "UPD"
                                                                ' UPD passes cnt to the constructor and sets the
                                                                ' short code, the procedure code and the additional
                                                                ' procedure code again.
                                                                cpc = New TradEConnectUC.CustomsProcedureCodeLinkHS(cnt)
                                                                cpc.InhouseShortCode = cnt
                                                                ' The procedure code is overwritten even when
                                                                ' chssearchDate1 is empty. That happens when the
                                                                ' record had neither a second cbc:Code nor an HS
                                                                ' field.
                                                                cpc.CustomsProcedureCode = chssearchDate1

                                                                cpc.AdditionalProcedureCode = cnt
                                                                If Len(pnt) <> 0 Then
                                                                    cpc.Description = pnt
                                                                End If
                                                                cpc.ReleaseNumber = cusCom.ReleaseNumber
                                                                cpc.ReleaseDate = cusCom.ReleaseDate
                                                                If Len(cusCom.PreviousReleaseNumber) <> 0 Then
                                                                    cpc.PreviousReleaseNumber = cusCom.PreviousReleaseNumber
                                                                End If
                                                                If cusCom.PreviousReleaseDate <> CalnoRix.Utilities.CalnoRixConstant.MinDate() Then
                                                                    cpc.PreviousReleaseDate = cusCom.PreviousReleaseDate
                                                                End If
                                                                cpc.ReferenceID = refid
                                                                cpc.EffectiveDate = effectivedate
                                                                cpc.ExpiryDate = expirydate
                                                                cpc.OperationCode = opcode
                                                                Try
                                                                    cpc.SaveCusCom()
                                                                Catch ex As Exception
                                                                    cpc.UpdateCusCom()
                                                                End Try
                                                            Case "DEL"
                                                                ' Like CPDCODE DEL, this DEL carries the second code
                                                                ' as well as cnt. The country, port and location DEL
                                                                ' branches send only one code.
                                                                cpc = New TradEConnectUC.CustomsProcedureCodeLinkHS(cnt)
                                                                cpc.InhouseShortCode = cnt
                                                                cpc.CustomsProcedureCode = chssearchDate1

                                                                cpc.AdditionalProcedureCode = cnt
                                                                cpc.EffectiveDate = effectivedate
                                                                cpc.ExpiryDate = expirydate
                                                                cpc.OperationCode = opcode
                                                                Try
                                                                    cpc.SaveCusCom()
                                                                Catch ex As Exception
                                                                    cpc.UpdateCusCom()
                                                                End Try
                                                        End Select
                                                        cpc = Nothing
                                                    ' The description chunks below are cleared in the
                                                    ' reset after each record, so a short description
                                                    ' never keeps chunks from a longer previous one.
                                                    Case "CHSCODE"

                                                        ' The chunking below runs for every operation, DEL
                                                        ' included, although only ADD and UPD read the
                                                        ' chunks.
                                                        save = True

                                                        ' The description is cut into ten 50-character
                                                        ' chunks plus a final chunk of 24, so at most 524
                                                        ' characters are kept and the rest is dropped. Mid
                                                        ' is 1-based. Example: a 120-character description
                                                        ' gives chunk 1 = characters 1-50, chunk 2 = 51-100
                                                        ' and chunk 3 = 101-120, and chunks 4-11 stay empty.
                                                        If pnt.Length > 50 Then
                                                            ' When the requested length runs past the end, Mid
                                                            ' returns only what remains, and it returns an empty
                                                            ' string when the start lies beyond the end. A short
                                                            ' description therefore fills the early chunks and
                                                            ' leaves the rest empty.
                                                            chsseardesc1 = Mid(pnt, 1, 50)
                                                        Else
                                                            chsseardesc1 = pnt
                                                        End If
                                                        If pnt.Length > 50 Then
                                                            chsseardesc2 = Mid(pnt, 51, 50)
                                                        End If
                                                        If pnt.Length > 100 Then
                                                            chsseardesc3 = Mid(pnt, 101, 50)
                                                        End If
                                                        If pnt.Length > 150 Then
                                                            chsseardesc4 = Mid(pnt, 151, 50)
                                                        End If
                                                        If pnt.Length > 200 Then
                                                            chsseardesc5 = Mid(pnt, 201, 50)
                                                        End If
                                                        If pnt.Length > 250 Then
                                                            chsseardesc6 = Mid(pnt, 251, 50)
                                                        End If
                                                        If pnt.Length > 300 Then
                                                            chsseardesc7 = Mid(pnt, 301, 50)
                                                        End If
                                                        If pnt.Length > 350 Then
                                                            chsseardesc8 = Mid(pnt, 351, 50)
                                                        End If
                                                        If pnt.Length > 400 Then
                                                            chsseardesc9 = Mid(pnt, 401, 50)
                                                        End If

                                                        If pnt.Length > 450 Then
                                                            chsseardesc10 = Mid(pnt, 451, 50)
                                                        End If
                                                        If pnt.Length > 500 Then
                                                            ' Example: a 510-character description gives chunk
                                                            ' 10 = characters 451-500 and chunk 11 = 501-510. At
                                                            ' exactly 500 characters, chunk 11 stays empty.
                                                            chsseardesc11 = Mid(pnt, 501, 24)
                                                        End If


                                                        Dim chs As TradEConnectUC.HarmoniseSystemCode
                                                        Select Case opcode
                                                            Case "ADD"
                                                                chs = New TradEConnectUC.HarmoniseSystemCode

                                                                ' The key fills both the short code and the HS code.
                                                                ' The same holds for UPD and DEL below.
                                                                chs.InhouseShortCode = cnt
                                                                chs.HSCode = cnt
                                                                If Len(Trim(hsuom)) <> 0 Then
                                                                    chs.HSUOM = hsuom
                                                                Else
                                                                    ' On ADD a missing unit of measure is stored as "-".
                                                                    ' On UPD a missing unit is simply not assigned.
                                                                    chs.HSUOM = "-"
                                                                End If

                                                                ' HSType is the fixed text "O" on both ADD and UPD,
                                                                ' whatever the message contains.
                                                                chs.HSType = "O"
                                                                ' The eleven description chunks are assigned only
                                                                ' when the first chunk is not blank. An empty
                                                                ' description therefore leaves every description
                                                                ' property as the new object holds it.
                                                                If Len(Trim(chsseardesc1)) <> 0 Then
                                                                    ' Example: a 60-character description gives
                                                                    ' Description1 = characters 1-50 and Description2 =
                                                                    ' 51-60. Description3 to Description11 are set to
                                                                    ' empty strings, because the reset emptied those
                                                                    ' chunks.
                                                                    chs.Description1 = chsseardesc1
                                                                    chs.Description2 = chsseardesc2
                                                                    chs.Description3 = chsseardesc3
                                                                    chs.Description4 = chsseardesc4
                                                                    chs.Description5 = chsseardesc5
                                                                    chs.Description6 = chsseardesc6
                                                                    chs.Description7 = chsseardesc7
                                                                    chs.Description8 = chsseardesc8
                                                                    chs.Description9 = chsseardesc9
                                                                    chs.Description10 = chsseardesc10
                                                                    chs.Description11 = chsseardesc11
                                                                End If
                                                                ' IMIndic, EXIndic and TPIndic come from non-empty
                                                                ' IM, EX and TP fields. They are separate from
                                                                ' importindicator, exportindicator and tpindicator,
                                                                ' which come from CTL and are used only for CPDCODE.
                                                                ' The CA description fields are assigned even when
                                                                ' empty, but the indicators are assigned only when
                                                                ' True.
                                                                If IMIndic Then
                                                                    chs.ImportIndicator = IMIndic
                                                                End If

                                                                ' The CA description is written even when blank, so
                                                                ' an update can clear a stored value that an empty
                                                                ' IM field would not set.
                                                                chs.ImportCADescription = ImpCAnaD
                                                                If EXIndic Then
                                                                    chs.ExportIndicator = EXIndic
                                                                End If

                                                                chs.ExportCADescription = ExpCAnaD
                                                                If TPIndic Then
                                                                    chs.TranshipmentIndicator = TPIndic
                                                                End If
                                                                chs.TranshipmentCADescription = TPCAnaD
                                                                chs.ReleaseNumber = cusCom.ReleaseNumber
                                                                chs.ReleaseDate = cusCom.ReleaseDate
                                                                ' CHSCODE copies the previous release number and
                                                                ' date without the empty and MinDate() checks used
                                                                ' by the country UPD branch and by PRTCODE, LOCCODE
                                                                ' and CPCCODE.
                                                                chs.PreviousReleaseNumber = cusCom.PreviousReleaseNumber
                                                                chs.PreviousReleaseDate = cusCom.PreviousReleaseDate
                                                                chs.ReferenceID = refid
                                                                chs.EffectiveDate = effectivedate
                                                                chs.ExpiryDate = expirydate
                                                                chs.OperationCode = opcode
                                                                ' CHSCODE ADD has no fallback. An exception from
                                                                ' SaveCusCom ends the method.
                                                                chs.SaveCusCom()
                                                            Case "UPD"
                                                                ' Unlike the other tables, the UPD object here is
                                                                ' built without the code. Only the values set below
                                                                ' are carried into the save, or into the update with
                                                                ' "HSOnly".
                                                                chs = New TradEConnectUC.HarmoniseSystemCode

                                                                ' UPD fills both codes from cnt, as ADD does.
                                                                chs.InhouseShortCode = cnt
                                                                chs.HSCode = cnt
                                                                If Len(Trim(hsuom)) <> 0 Then
                                                                    chs.HSUOM = hsuom
                                                                End If
                                                                chs.HSType = "O"

                                                                If Len(Trim(chsseardesc1)) <> 0 Then
                                                                    chs.Description1 = chsseardesc1
                                                                    chs.Description2 = chsseardesc2
                                                                    chs.Description3 = chsseardesc3
                                                                    chs.Description4 = chsseardesc4
                                                                    chs.Description5 = chsseardesc5
                                                                    chs.Description6 = chsseardesc6
                                                                    chs.Description7 = chsseardesc7
                                                                    chs.Description8 = chsseardesc8
                                                                    chs.Description9 = chsseardesc9
                                                                    chs.Description10 = chsseardesc10
                                                                    chs.Description11 = chsseardesc11
                                                                End If
                                                                If IMIndic Then
                                                                    chs.ImportIndicator = IMIndic
                                                                End If

                                                                chs.ImportCADescription = ImpCAnaD
                                                                If EXIndic Then
                                                                    chs.ExportIndicator = EXIndic
                                                                End If

                                                                chs.ExportCADescription = ExpCAnaD
                                                                If TPIndic Then
                                                                    chs.TranshipmentIndicator = TPIndic
                                                                End If
                                                                chs.TranshipmentCADescription = TPCAnaD
                                                                chs.ReleaseNumber = cusCom.ReleaseNumber
                                                                chs.ReleaseDate = cusCom.ReleaseDate
                                                                chs.PreviousReleaseNumber = cusCom.PreviousReleaseNumber
                                                                chs.PreviousReleaseDate = cusCom.PreviousReleaseDate
                                                                chs.ReferenceID = refid
                                                                chs.EffectiveDate = effectivedate
                                                                chs.ExpiryDate = expirydate
                                                                chs.OperationCode = opcode
                                                                Try
                                                                    chs.SaveCusCom()
                                                                Catch ex As Exception
                                                                    ' On any exception from SaveCusCom, the update is
                                                                    ' done with "HSOnly". An exception from that call
                                                                    ' leaves this method.
                                                                    chs.UpdateCusCom("HSOnly")
                                                                End Try
                                                            Case "DEL"
                                                                ' DEL also builds the object without the key and
                                                                ' sets only the two codes, the dates and the
                                                                ' operation code. A failing save falls back to the
                                                                ' "HSOnly" update like UPD.
                                                                chs = New TradEConnectUC.HarmoniseSystemCode
                                                                chs.InhouseShortCode = cnt
                                                                chs.HSCode = cnt
                                                                chs.EffectiveDate = effectivedate
                                                                chs.ExpiryDate = expirydate
                                                                chs.OperationCode = opcode
                                                                Try
                                                                    chs.SaveCusCom()
                                                                Catch ex As Exception
                                                                    chs.UpdateCusCom("HSOnly")
                                                                End Try
                                                        End Select
                                                        chs = Nothing
                                                    ' The control flags, departments and descriptions
                                                    ' assigned here come from the CTL, CD and DES fields
                                                    ' shared out above.
                                                    Case "CPDCODE"
                                                        ' The CPDCODE branch starts with this save flag,
                                                        ' like every other table. The unit-table check after
                                                        ' its operation cases runs whatever opcode holds.
                                                        save = True
                                                        ' Each operation case declares its own
                                                        ' CASCProductLinkHS, so no object outlives its case
                                                        ' and none needs to be set to Nothing.
                                                        Select Case opcode
                                                            Case "ADD"

                                                                ' ADD builds the object without a key in the
                                                                ' constructor and sets every property from the
                                                                ' record.
                                                                Dim casc As New TradEConnectUC.CASCProductLinkHS
                                                                ' The short code comes from chssearchDate1, that is,
                                                                ' the HS field or the second cbc:Code. The product
                                                                ' code itself is cnt.
                                                                casc.InhouseShortCode = chssearchDate1

                                                                casc.CASCProductCode = cnt
                                                                ' The quantity is always the fixed text "0.0000",
                                                                ' whatever the message holds.
                                                                casc.CASCProductQuantity = "0.0000"
                                                                casc.CASCProductUOM = hsuom
                                                                casc.Description1 = pnt
                                                                ' Example: CTL "IM", CD "D1" and DES "T1" give
                                                                ' ImportIndicator True, IMControlDepartement D1 and
                                                                ' IMCDDescription T1. The export and transhipment
                                                                ' values are written as False and empty.
                                                                casc.ImportIndicator = importindicator
                                                                casc.IMControlDepartement = IMContDept
                                                                casc.IMCDDescription = IMCDescp
                                                                casc.ExportIndicator = exportindicator
                                                                casc.EXControlDepartement = EXContDept
                                                                casc.EXCDDescription = EXCDescp
                                                                casc.TranshipmentIndicator = tpindicator
                                                                casc.TPControlDepartement = TPContDept
                                                                casc.TPCDDescription = TPCDescp
                                                                casc.ReleaseNumber = cusCom.ReleaseNumber
                                                                casc.ReleaseDate = cusCom.ReleaseDate
                                                                ' The previous release values are copied without
                                                                ' checks, as in CHSCODE.
                                                                casc.PreviousReleaseNumber = cusCom.PreviousReleaseNumber
                                                                casc.PreviousReleaseDate = cusCom.PreviousReleaseDate
                                                                casc.ReferenceID = refid
                                                                casc.EffectiveDate = effectivedate
                                                                casc.ExpiryDate = expirydate
                                                                casc.OperationCode = opcode
                                                                ' ADD has no fallback. An exception from SaveCuscom
                                                                ' ends the method before the unit-table check below.
                                                                casc.SaveCuscom()
                                                            Case "UPD"
                                                                ' UPD also builds the object without a key in the
                                                                ' constructor. Only the two codes, the fixed
                                                                ' quantity and the values set below are on it when
                                                                ' saved.
                                                                Dim casc As New TradEConnectUC.CASCProductLinkHS
                                                                casc.InhouseShortCode = chssearchDate1
                                                                casc.CASCProductCode = cnt
                                                                casc.CASCProductQuantity = "0.0000"
                                                                ' UPD assigns each optional value only when the
                                                                ' message gave one. Blank fields and False flags are
                                                                ' skipped, while ADD assigns them all
                                                                ' unconditionally.
                                                                If Len(hsuom) <> 0 Then
                                                                    casc.CASCProductUOM = hsuom
                                                                End If
                                                                If Len(pnt) <> 0 Then
                                                                    casc.Description1 = pnt
                                                                End If
                                                                ' Example: on UPD, CTL "EX" with CD "D2" sets
                                                                ' ExportIndicator True and EXControlDepartement D2.
                                                                ' The import and transhipment properties stay as the
                                                                ' new object holds them.
                                                                If importindicator Then
                                                                    casc.ImportIndicator = importindicator
                                                                End If
                                                                If Len(IMContDept) <> 0 Then
                                                                    casc.IMControlDepartement = IMContDept
                                                                End If
                                                                If Len(IMCDescp) <> 0 Then
                                                                    casc.IMCDDescription = IMCDescp
                                                                End If

                                                                If exportindicator Then
                                                                    casc.ExportIndicator = exportindicator
                                                                End If
                                                                If Len(EXContDept) <> 0 Then
                                                                    casc.EXControlDepartement = EXContDept
                                                                End If
                                                                If Len(EXCDescp) <> 0 Then
                                                                    casc.EXCDDescription = EXCDescp
                                                                End If

                                                                If tpindicator Then
                                                                    casc.TranshipmentIndicator = tpindicator
                                                                End If
                                                                If Len(TPContDept) <> 0 Then
                                                                    casc.TPControlDepartement = TPContDept
                                                                End If
                                                                If Len(TPCDescp) <> 0 Then
                                                                    casc.TPCDDescription = TPCDescp
                                                                End If

                                                                ' The release values, the reference ID and both
                                                                ' dates are written on every update, even when
                                                                ' blank.
                                                                casc.ReleaseNumber = cusCom.ReleaseNumber
                                                                casc.ReleaseDate = cusCom.ReleaseDate
                                                                casc.PreviousReleaseNumber = cusCom.PreviousReleaseNumber
                                                                casc.PreviousReleaseDate = cusCom.PreviousReleaseDate
                                                                casc.ReferenceID = refid
                                                                casc.EffectiveDate = effectivedate
                                                                casc.ExpiryDate = expirydate
                                                                casc.OperationCode = opcode
                                                                Try
                                                                    casc.SaveCuscom()
                                                                Catch ex As Exception
                                                                    casc.UpdateCuscom()
                                                                End Try
                                                            Case "DEL"
                                                                ' DEL carries the short code from chssearchDate1
                                                                ' together with the product code cnt, and falls back
                                                                ' to UpdateCuscom like UPD.
                                                                Dim casc As New TradEConnectUC.CASCProductLinkHS
                                                                casc.InhouseShortCode = chssearchDate1

                                                                casc.CASCProductCode = cnt
                                                                casc.EffectiveDate = effectivedate
                                                                casc.ExpiryDate = expirydate
                                                                casc.OperationCode = opcode
                                                                Try
                                                                    casc.SaveCuscom()
                                                                Catch ex As Exception
                                                                    casc.UpdateCuscom()
                                                                End Try
                                                        End Select
                                                        ' After any CPDCODE record with a unit of measure,
                                                        ' the unit is added to the unit table with an empty
                                                        ' description when LoadRecord leaves UOMCode as
                                                        ' Nothing. This runs for DEL and for unknown
                                                        ' operation codes as well. Every exception here is
                                                        ' swallowed, so a failing unit lookup or save never
                                                        ' stops the rest of the message.
                                                        If Len(Trim(hsuom)) <> 0 Then
                                                            ' This check runs before the reset below, which is
                                                            ' why hsuom still holds the record's unit here.
                                                            Try
                                                                ' The lookup builds a unit object from the unit code
                                                                ' and loads it. UOMCode still being Nothing after
                                                                ' LoadRecord is taken to mean that no stored unit
                                                                ' matched.
                                                                Dim tUOM As New TradEConnectUC.UnitOfMeasurement(hsuom)
                                                                tUOM.LoadRecord()
                                                                If tUOM.UOMCode Is Nothing Then
                                                                    ' A fresh object is used for the insert rather than
                                                                    ' the one that was just loaded.
                                                                    tUOM = New TradEConnectUC.UnitOfMeasurement()
                                                                    tUOM.UOMCode = hsuom
                                                                    tUOM.UOMDescription = String.Empty
                                                                    tUOM.Save()
                                                                End If
                                                            Catch ex As Exception

                                                            End Try
                                                        End If
                                                End Select

                                                ' The reset runs only when the table name matched
                                                ' one of the cases above. A record from any other
                                                ' table leaves its values in place for the next
                                                ' record. A cnt left over this way sends the next
                                                ' record's first Code into chssearchDate1 instead of
                                                ' cnt.
                                                If save Then
                                                    ' The reset clears every per-record value, so the
                                                    ' next record starts from empty. It must come after
                                                    ' the table branch above, which reads these values.
                                                    cnt = ""
                                                    pnt = ""
                                                    chssearchDate1 = ""
                                                    hsuom = ""

                                                    chsseardesc1 = ""
                                                    chsseardesc2 = ""
                                                    chsseardesc3 = ""
                                                    chsseardesc4 = ""
                                                    chsseardesc5 = ""
                                                    chsseardesc6 = ""
                                                    chsseardesc7 = ""
                                                    chsseardesc8 = ""
                                                    chsseardesc9 = ""
                                                    chsseardesc10 = ""
                                                    chsseardesc11 = ""


                                                    save = False
                                                    ' The CHSCODE indicators go back to False here.
                                                    ' Otherwise one record's non-blank IM field would
                                                    ' mark the next record as well.
                                                    IMIndic = False
                                                    EXIndic = False
                                                    TPIndic = False
                                                    ' Clearing opcode means that a following record
                                                    ' without OperationCode as its first attribute runs
                                                    ' no operation, instead of repeating this record's.
                                                    opcode = String.Empty
                                                    refid = String.Empty
                                                    cnt = String.Empty
                                                    pnt = String.Empty
                                                    xfield = String.Empty
                                                    CtlEffct = String.Empty
                                                    ImpCAnaD = String.Empty
                                                    ExpCAnaD = String.Empty
                                                    TPCAnaD = String.Empty
                                                    ctlValue1 = String.Empty
                                                    CdType = String.Empty
                                                    descptr = String.Empty
                                                    ' The department and description slots must be
                                                    ' emptied here, because the sharing loops fill only
                                                    ' empty slots. Without this, the next record's
                                                    ' segments would skip the directions filled here and
                                                    ' land in later ones or be dropped.
                                                    IMContDept = String.Empty
                                                    EXContDept = String.Empty
                                                    TPContDept = String.Empty
                                                    IMCDescp = String.Empty
                                                    EXCDescp = String.Empty
                                                    TPCDescp = String.Empty
                                                    ' Effective and expiry dates return to MinDate()
                                                    ' after each applied record. A record without one of
                                                    ' those fields then gets MinDate() rather than the
                                                    ' previous record's date. Before the first record
                                                    ' they hold the default Date value instead.
                                                    effectivedate = CalnoRix.Utilities.CalnoRixConstant.MinDate()
                                                    expirydate = CalnoRix.Utilities.CalnoRixConstant.MinDate()
                                                    ' The flags must be False before the next record's
                                                    ' first pass, which only ever sets them to True.
                                                    importindicator = False
                                                    exportindicator = False
                                                    tpindicator = False

                                                End If
                                            End If
                                        Next


                                End Select
                            End If
                        Next
                End Select
            End If
        Next


        igr = 0

        ' The header is saved once, after every record has been applied. It includes the
        ' joined table names and remarks.
        cusCom.Save()

        ' The prompt is modal and blocks this call until it is dismissed. It is shown only
        ' after the header has been saved.
        If isEffective Then
            ' isEffective covers the whole message, so a call shows at most one prompt, however
            ' many records qualify.
            MessageBox.Show("New CUSCOM Codes updates are available.To take effect Please Restart the Application.", "CUSCOM Updates", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' The returned message is built from the caller's job number, CR number and user ID, with
        ' the fixed text "CUSCOM" and True.
        Dim tradeNetMessage As New TradEPermit.UC.TradeNetMessage(strJobNumber, strCRNumber, strUserID, "CUSCOM", True)

        ' The returned message's job number is replaced with the message reference.
        tradeNetMessage.JobNumber = cusCom.MessageReference


        ' A Reports object is created only for this one audit entry. It records the caller's CR
        ' number and user ID.
        Dim objAuditReports As New CalnoRix.Reports.Reports()
        ' The audit entry is written only when parsing and all saves have succeeded.
        objAuditReports.Write_Audit_Trail(strCRNumber, strUserID, "Communication - In-Tray", "Receive Document References : CUSCOM")
        objAuditReports = Nothing

        ' Only a run that reaches this point returns a message. Any earlier exception reaches the
        ' caller instead, after the records already saved.
        Return tradeNetMessage

    End Function


End Class
