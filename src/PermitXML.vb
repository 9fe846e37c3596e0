' Builds XML fragment strings for a Permit by appending literal tags and field values to a
' StringBuilder. Text fields are escaped by chained Replace calls, dates are formatted digit by
' digit, and a CalnoRixConstant.MinDate or DateTime.MinValue marker decides whether a date element
' is filled, left empty or left out. WritePermit and WritePermitArchive pick one of two layouts by
' message type. WritePermitReport lays out each condition's text over numbered lines and relies on
' WrapText to do the wrapping. The fragments use the coo, cac and cbc prefixes without declaring
' them, so the caller must place them inside a document that does.
Imports System.Text
Imports System.Text.RegularExpressions
Imports CalnoRix.Utilities
Imports TradEPermit.UC


''' <summary>
''' Holds only Shared functions and no fields, so calls share no state and each call starts from a
''' fresh StringBuilder.
''' </summary>
Public Class PermitXML

    ''' <summary>
    ''' strMessageType "COODCI" selects the certificate approval layout. Any other value, including
    ''' the default empty string, falls through to the full permit layout.
    ''' </summary>
    Public Shared Function WritePermit(ByVal objPermit As Permit, Optional ByVal strMessageType As String = "") As String
        Dim sXML As New StringBuilder()
        ' Assigning to the function name only gives the result an initial value; the Return at the
        ' end replaces it.
        WritePermit = ""

        Select Case strMessageType
            Case "COODCI"
                ' The Approval element closes before the condition loop, so the
                ' SCApprovalCondition elements follow it as siblings rather than nesting inside
                ' it.
                sXML.Append("<coo:Approval>")

                ' The ampersand must be replaced first. Otherwise the entities added by the later
                ' replacements would be escaped again, so "A<B" would come out as "A&amp;lt;B"
                ' instead of "A&lt;B". CertificateNumber must not be Nothing, because the instance
                ' Replace call on it would throw.
                Dim strCert As String = objPermit.CertificateNumber.Replace("&", "&amp;")
                strCert = strCert.Replace("""", "&quot;")
                strCert = strCert.Replace("'", "&apos;")
                strCert = strCert.Replace("<", "&lt;")
                strCert = strCert.Replace(">", "&gt;")
                sXML.Append("<cbc:CertificateNumber>" & strCert & "</cbc:CertificateNumber>")

                ' CalnoRixConstant.MinDate marks a date that was never set; such a date is written
                ' as an empty element.
                If objPermit.PermitApprovalDate <> CalnoRixConstant.MinDate Then
                    ' Builds an eight-digit year-month-day string with no separators. Year is
                    ' padded to four digits and month and day to two, so month 3 and day 5 give
                    ' "03" and "05".
                    sXML.Append("<cbc:CertificateApprovalDate>" & Format(objPermit.PermitApprovalDate.Year, "0000") & Format(objPermit.PermitApprovalDate.Month, "00") & Format(objPermit.PermitApprovalDate.Day, "00") & "</cbc:CertificateApprovalDate>")
                Else
                    ' Writing an empty element instead of leaving it out keeps the element present
                    ' in every certificate approval fragment.
                    sXML.Append("<cbc:CertificateApprovalDate></cbc:CertificateApprovalDate>")
                End If

                sXML.Append("</coo:Approval>")

                ' Only SC conditions are written in this layout; CA conditions on the permit are
                ' ignored. No ConditionCode element is written here.
                For Each SCCond As PermitApprovalCondition In objPermit.SCApprovalConditions
                    ' Permit SC Approval Conditions
                    sXML.Append("<cac:SCApprovalCondition>")
                    ' The agency code is a fixed literal here, whereas WritePermitArchive reads it
                    ' from the condition.
                    sXML.Append("<cbc:AgencyCode>SC</cbc:AgencyCode>")

                    ' Escaping comes before Trim, and Trim only strips surrounding whitespace, so
                    ' neither undoes the other. A Nothing description throws here, before the
                    ' Len(Trim()) test below can treat it as blank.
                    Dim strText As String = SCCond.ConditionCodeDescription1.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    ' Len(Trim()) is used as a Boolean: any nonzero length is True, and a blank or
                    ' whitespace-only description gives 0 and takes the empty-element branch.
                    If Len(Trim(SCCond.ConditionCodeDescription1)) Then
                        sXML.Append("<cbc:ConditionCodeDescription>" & strText & "</cbc:ConditionCodeDescription>")
                    Else
                        ' The empty element keeps four description elements per condition, so the
                        ' position of a description still identifies which of the four it was.
                        sXML.Append("<cbc:ConditionCodeDescription></cbc:ConditionCodeDescription>")
                    End If

                    strText = SCCond.ConditionCodeDescription2.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(SCCond.ConditionCodeDescription2)) Then
                        sXML.Append("<cbc:ConditionCodeDescription>" & strText & "</cbc:ConditionCodeDescription>")
                    Else
                        sXML.Append("<cbc:ConditionCodeDescription></cbc:ConditionCodeDescription>")
                    End If

                    strText = SCCond.ConditionCodeDescription3.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(SCCond.ConditionCodeDescription3)) Then
                        sXML.Append("<cbc:ConditionCodeDescription>" & strText & "</cbc:ConditionCodeDescription>")
                    Else
                        sXML.Append("<cbc:ConditionCodeDescription></cbc:ConditionCodeDescription>")
                    End If

                    strText = SCCond.ConditionCodeDescription4.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(SCCond.ConditionCodeDescription4)) Then
                        sXML.Append("<cbc:ConditionCodeDescription>" & strText & "</cbc:ConditionCodeDescription>")
                    Else
                        sXML.Append("<cbc:ConditionCodeDescription></cbc:ConditionCodeDescription>")
                    End If

                    sXML.Append("</cac:SCApprovalCondition>")
                Next

            ' The full permit layout covers the permit number, certificate, approval dates,
            ' validity period, approval date-times and the CA and SC condition lists, in that
            ' fixed order.
            Case Else
                sXML.Append("<cac:Permit>")


                ' PermitNumber is always written, even when empty, and must not be Nothing because
                ' the instance Replace call would throw.
                Dim strPermit As String = objPermit.PermitNumber.Replace("&", "&amp;")
                strPermit = strPermit.Replace("""", "&quot;")
                strPermit = strPermit.Replace("'", "&apos;")
                strPermit = strPermit.Replace("<", "&lt;")
                strPermit = strPermit.Replace(">", "&gt;")
                sXML.Append("<cbc:PermitNumber>" & strPermit & "</cbc:PermitNumber>")

                ' Unlike the COODCI branch, a blank certificate number leaves the element out. The
                ' VB Trim and Len functions treat Nothing as an empty string, so a Nothing
                ' certificate number skips this block instead of throwing.
                If Len(Trim(objPermit.CertificateNumber)) Then
                    Dim strCert As String = objPermit.CertificateNumber.Replace("&", "&amp;")
                    strCert = strCert.Replace("""", "&quot;")
                    strCert = strCert.Replace("'", "&apos;")
                    strCert = strCert.Replace("<", "&lt;")
                    strCert = strCert.Replace(">", "&gt;")
                    sXML.Append("<cbc:CertificateNumber>" & strCert & "</cbc:CertificateNumber>")
                End If

                If objPermit.PermitApprovalDate <> CalnoRixConstant.MinDate Then
                    sXML.Append("<cbc:PermitApprovalDate>" & Format(objPermit.PermitApprovalDate.Year, "0000") & Format(objPermit.PermitApprovalDate.Month, "00") & Format(objPermit.PermitApprovalDate.Day, "00") & "</cbc:PermitApprovalDate>")
                Else
                    sXML.Append("<cbc:PermitApprovalDate></cbc:PermitApprovalDate>")
                End If

                If objPermit.OriginalApprovalDate <> CalnoRixConstant.MinDate Then
                    ' Unlike the other dates, this one goes through VB's implicit Date-to-String
                    ' conversion, so its text follows the current culture's date and time format
                    ' rather than the fixed digit layout.
                    sXML.Append("<cbc:OriginalApprovalDatetime>" & objPermit.OriginalApprovalDate & "</cbc:OriginalApprovalDatetime>")
                Else
                    sXML.Append("<cbc:OriginalApprovalDatetime></cbc:OriginalApprovalDatetime>")
                End If

                ' The validity period wrapper is always written; when both dates hold the marker
                ' it contains two empty children.
                sXML.Append("<cac:PermitValidityPeriod>")

                If objPermit.PermitValidityStartDate <> CalnoRixConstant.MinDate Then
                    sXML.Append("<cbc:StartDate>" & Format(objPermit.PermitValidityStartDate.Year, "0000") & Format(objPermit.PermitValidityStartDate.Month, "00") & Format(objPermit.PermitValidityStartDate.Day, "00") & "</cbc:StartDate>")
                Else
                    sXML.Append("<cbc:StartDate></cbc:StartDate>")
                End If

                If objPermit.PermitValidityEndDate <> CalnoRixConstant.MinDate Then
                    sXML.Append("<cbc:EndDate>" & Format(objPermit.PermitValidityEndDate.Year, "0000") & Format(objPermit.PermitValidityEndDate.Month, "00") & Format(objPermit.PermitValidityEndDate.Day, "00") & "</cbc:EndDate>")
                Else
                    sXML.Append("<cbc:EndDate></cbc:EndDate>")
                End If

                sXML.Append("</cac:PermitValidityPeriod>")

                ' Date-and-time fields use DateTime.MinValue as their unset marker, not
                ' CalnoRixConstant.MinDate. A field holding MinDate passes this test and is
                ' written as a real value.
                If objPermit.CAApprovalDateTime <> System.DateTime.MinValue Then
                    ' Writes twelve digits: year, month, day, hour and minute. Hour comes from the
                    ' 24-hour Hour property and seconds are dropped, so hour 9 and minute 5 end
                    ' the string with "0905".
                    sXML.Append("<cbc:CAApprovalDatetime>" & Format(objPermit.CAApprovalDateTime.Year, "0000") & Format(objPermit.CAApprovalDateTime.Month, "00") & Format(objPermit.CAApprovalDateTime.Day, "00") & Format(objPermit.CAApprovalDateTime.Hour, "00") & Format(objPermit.CAApprovalDateTime.Minute, "00") & "</cbc:CAApprovalDatetime>")
                Else
                    sXML.Append("<cbc:CAApprovalDatetime></cbc:CAApprovalDatetime>")
                End If

                If objPermit.PermitApprovalDateTime <> System.DateTime.MinValue Then
                    ' Uses the same twelve-digit layout and the same DateTime.MinValue test as the
                    ' CA approval date-time above.
                    sXML.Append("<cbc:PermitApprovalDatetime>" & Format(objPermit.PermitApprovalDateTime.Year, "0000") & Format(objPermit.PermitApprovalDateTime.Month, "00") & Format(objPermit.PermitApprovalDateTime.Day, "00") & Format(objPermit.PermitApprovalDateTime.Hour, "00") & Format(objPermit.PermitApprovalDateTime.Minute, "00") & "</cbc:PermitApprovalDatetime>")
                Else
                    sXML.Append("<cbc:PermitApprovalDatetime></cbc:PermitApprovalDatetime>")
                End If

                Dim bCACodeExists As Boolean = False

                ' CA conditions are all written before any SC condition, and each is wrapped in
                ' its own CAApprovalCondition element.
                For Each CACond As PermitApprovalCondition In objPermit.CAApprovalConditions
                    ' Permit CA Approval Conditions
                    sXML.Append("<cac:CAApprovalCondition>")
                    ' The agency code is a fixed literal, as in the COODCI branch.
                    sXML.Append("<cbc:AgencyCode>CA</cbc:AgencyCode>")
                    sXML.Append("<cbc:ConditionCode>" & CACond.ConditionCode & "</cbc:ConditionCode>")

                    ' Each of the seven descriptions goes through the same escape-then-trim steps,
                    ' so a condition always yields exactly seven ConditionDescription elements,
                    ' filled or empty.
                    Dim strText As String = CACond.ConditionCodeDescription1.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(CACond.ConditionCodeDescription1)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    strText = CACond.ConditionCodeDescription2.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(CACond.ConditionCodeDescription2)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    strText = CACond.ConditionCodeDescription3.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(CACond.ConditionCodeDescription3)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    strText = CACond.ConditionCodeDescription4.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(CACond.ConditionCodeDescription4)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    ' Descriptions 5 to 7 appear only in the full permit layout; the COODCI branch
                    ' stops at four.
                    strText = CACond.ConditionCodeDescription5.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(CACond.ConditionCodeDescription5)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    strText = CACond.ConditionCodeDescription6.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(CACond.ConditionCodeDescription6)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    strText = CACond.ConditionCodeDescription7.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(CACond.ConditionCodeDescription7)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    sXML.Append("</cac:CAApprovalCondition>")
                Next

                ' Same shape as the CA loop, with a fixed SC agency code. Unlike the COODCI branch
                ' it writes ConditionCode, seven descriptions and the element name
                ' ConditionDescription instead of ConditionCodeDescription.
                For Each SCCond As PermitApprovalCondition In objPermit.SCApprovalConditions
                    ' Permit SC Approval Conditions
                    sXML.Append("<cac:SCApprovalCondition>")
                    sXML.Append("<cbc:AgencyCode>SC</cbc:AgencyCode>")
                    sXML.Append("<cbc:ConditionCode>" & SCCond.ConditionCode & "</cbc:ConditionCode>")

                    Dim strText As String = SCCond.ConditionCodeDescription1.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(SCCond.ConditionCodeDescription1)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    strText = SCCond.ConditionCodeDescription2.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(SCCond.ConditionCodeDescription2)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    strText = SCCond.ConditionCodeDescription3.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(SCCond.ConditionCodeDescription3)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    strText = SCCond.ConditionCodeDescription4.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(SCCond.ConditionCodeDescription4)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    strText = SCCond.ConditionCodeDescription5.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(SCCond.ConditionCodeDescription5)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    strText = SCCond.ConditionCodeDescription6.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(SCCond.ConditionCodeDescription6)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    strText = SCCond.ConditionCodeDescription7.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(SCCond.ConditionCodeDescription7)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    Else
                        sXML.Append("<cbc:ConditionDescription></cbc:ConditionDescription>")
                    End If

                    sXML.Append("</cac:SCApprovalCondition>")
                Next

                sXML.Append("</cac:Permit>")
        End Select
        ' Both branches close their own elements, so the returned string is a complete fragment
        ' with no enclosing root element.
        Return (sXML.ToString)

    End Function 'WritePermit


    ''' <summary>
    ''' Writes the archive form of a permit. Agency codes come from the conditions themselves, only
    ''' the first description of each condition is kept, date elements holding the marker are left
    ''' out entirely, and date-times carry seconds and the DateTime Kind.
    ''' </summary>
    Public Shared Function WritePermitArchive(ByVal objPermit As Permit, Optional ByVal strMessageType As String = "") As String
        Dim sXML As New StringBuilder()
        WritePermitArchive = ""

        Dim sAgencyCode As String = String.Empty
        Dim sConditionCode As String = String.Empty

        Select Case strMessageType
            Case "COODCI"
                ' The Approval element here uses the cac prefix, whereas WritePermit uses coo for
                ' the same element.
                sXML.Append("<cac:Approval>")

                Dim strCert As String = objPermit.CertificateNumber.Replace("&", "&amp;")
                strCert = strCert.Replace("""", "&quot;")
                strCert = strCert.Replace("'", "&apos;")
                strCert = strCert.Replace("<", "&lt;")
                strCert = strCert.Replace(">", "&gt;")
                sXML.Append("<cbc:CertificateNumber>" & strCert & "</cbc:CertificateNumber>")

                If objPermit.PermitApprovalDate <> CalnoRixConstant.MinDate Then
                    ' The year comes from DatePart without a width format, so it is written with
                    ' as many digits as it has, while month and day are padded to two.
                    sXML.Append("<cbc:CertificateApprovalDate>" & _
                                DatePart(DateInterval.Year, objPermit.PermitApprovalDate) & _
                                Format(DatePart(DateInterval.Month, objPermit.PermitApprovalDate), "00") & _
                                Format(DatePart(DateInterval.Day, objPermit.PermitApprovalDate), "00") & _
                                "</cbc:CertificateApprovalDate>")
                Else
                    sXML.Append("<cbc:CertificateApprovalDate></cbc:CertificateApprovalDate>")
                End If

                sXML.Append("</cac:Approval>")

                ' Each SC condition writes its own AgencyCode and ConditionCode, then at most one
                ' description.
                For Each SCCond As PermitApprovalCondition In objPermit.SCApprovalConditions
                    ' Permit SC Approval Conditions
                    sXML.Append("<cac:SCApprovalCondition>")
                    sXML.Append("<cbc:AgencyCode>" & SCCond.AgencyCode & "</cbc:AgencyCode>")
                    sXML.Append("<cbc:ConditionCode>" & SCCond.ConditionCode & "</cbc:ConditionCode>")

                    Dim strText As String = SCCond.ConditionCodeDescription1.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    ' A blank first description leaves the element out entirely instead of writing
                    ' an empty one as WritePermit does.
                    If Len(Trim(SCCond.ConditionCodeDescription1)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    End If

                    sXML.Append("</cac:SCApprovalCondition>")
                Next

            ' The full archive layout uses the same element order as the full WritePermit layout,
            ' but omits elements whose value is missing instead of writing them empty.
            Case Else
                sXML.Append("<cac:Permit>")

                Dim strPermit As String = objPermit.PermitNumber.Replace("&", "&amp;")
                strPermit = strPermit.Replace("""", "&quot;")
                strPermit = strPermit.Replace("'", "&apos;")
                strPermit = strPermit.Replace("<", "&lt;")
                strPermit = strPermit.Replace(">", "&gt;")
                sXML.Append("<cbc:PermitNumber>" & strPermit & "</cbc:PermitNumber>")

                ' As in WritePermit, a blank or Nothing certificate number skips the element.
                If Len(Trim(objPermit.CertificateNumber)) Then
                    Dim strCert As String = objPermit.CertificateNumber.Replace("&", "&amp;")
                    strCert = strCert.Replace("""", "&quot;")
                    strCert = strCert.Replace("'", "&apos;")
                    strCert = strCert.Replace("<", "&lt;")
                    strCert = strCert.Replace(">", "&gt;")
                    sXML.Append("<cbc:CertificateNumber>" & strCert & "</cbc:CertificateNumber>")
                End If

                ' A date holding the marker leaves no PermitApprovalDate element at all.
                If objPermit.PermitApprovalDate <> CalnoRixConstant.MinDate Then
                    sXML.Append("<cbc:PermitApprovalDate>" & _
                                Format(objPermit.PermitApprovalDate.Year, "0000") & _
                                Format(objPermit.PermitApprovalDate.Month, "00") & _
                                Format(objPermit.PermitApprovalDate.Day, "00") & _
                                "</cbc:PermitApprovalDate>")
                End If

                If objPermit.OriginalApprovalDate <> CalnoRixConstant.MinDate Then
                    ' Writes fourteen digits, from year down to seconds, then the Kind property.
                    ' Concatenating the DateTimeKind enum gives its numeric value, 0 for
                    ' Unspecified, 1 for Utc and 2 for Local, so a Utc time at 14:30:05 ends in
                    ' "1430051".
                    sXML.Append("<cbc:OriginalApprovalDatetime>" & _
                                Format(objPermit.OriginalApprovalDate.Year, "0000") & _
                                Format(objPermit.OriginalApprovalDate.Month, "00") & _
                                Format(objPermit.OriginalApprovalDate.Day, "00") & _
                                Format(objPermit.OriginalApprovalDate.Hour, "00") & _
                                Format(objPermit.OriginalApprovalDate.Minute, "00") & _
                                Format(objPermit.OriginalApprovalDate.Second, "00") & _
                                objPermit.OriginalApprovalDate.Kind & _
                                "</cbc:OriginalApprovalDatetime>")
                End If

                ' The wrapper is always written, so when both validity dates hold the marker it
                ' appears with no children.
                sXML.Append("<cac:PermitValidityPeriod>")

                If objPermit.PermitValidityStartDate <> CalnoRixConstant.MinDate Then
                    sXML.Append("<cbc:StartDate>" & _
                                Format(objPermit.PermitValidityStartDate.Year, "0000") & _
                                Format(objPermit.PermitValidityStartDate.Month, "00") & _
                                Format(objPermit.PermitValidityStartDate.Day, "00") & _
                                "</cbc:StartDate>")
                End If

                If objPermit.PermitValidityEndDate <> CalnoRixConstant.MinDate Then
                    sXML.Append("<cbc:EndDate>" & _
                                Format(objPermit.PermitValidityEndDate.Year, "0000") & _
                                Format(objPermit.PermitValidityEndDate.Month, "00") & _
                                Format(objPermit.PermitValidityEndDate.Day, "00") & _
                                "</cbc:EndDate>")
                End If

                sXML.Append("</cac:PermitValidityPeriod>")

                ' This field is skipped when it holds either marker, DateTime.MinValue or
                ' CalnoRixConstant.MinDate. PermitApprovalDateTime below checks only
                ' DateTime.MinValue.
                If Not objPermit.CAApprovalDateTime = Date.MinValue And _
                   Not objPermit.CAApprovalDateTime = CalnoRixConstant.MinDate Then
                    ' Uses the same fourteen digits plus Kind layout as OriginalApprovalDatetime.
                    sXML.Append("<cbc:CAApprovalDatetime>" & _
                                Format(objPermit.CAApprovalDateTime.Year, "0000") & _
                                Format(objPermit.CAApprovalDateTime.Month, "00") & _
                                Format(objPermit.CAApprovalDateTime.Day, "00") & _
                                Format(objPermit.CAApprovalDateTime.Hour, "00") & _
                                Format(objPermit.CAApprovalDateTime.Minute, "00") & _
                                Format(objPermit.CAApprovalDateTime.Second, "00") & _
                                objPermit.CAApprovalDateTime.Kind & _
                                "</cbc:CAApprovalDatetime>")
                End If

                ' A PermitApprovalDateTime that holds CalnoRixConstant.MinDate passes this test
                ' and is written with its digits.
                If objPermit.PermitApprovalDateTime <> Date.MinValue Then
                    sXML.Append("<cbc:PermitApprovalDatetime>" & _
                                Format(objPermit.PermitApprovalDateTime.Year, "0000") & _
                                Format(objPermit.PermitApprovalDateTime.Month, "00") & _
                                Format(objPermit.PermitApprovalDateTime.Day, "00") & _
                                Format(objPermit.PermitApprovalDateTime.Hour, "00") & _
                                Format(objPermit.PermitApprovalDateTime.Minute, "00") & _
                                Format(objPermit.PermitApprovalDateTime.Second, "00") & _
                                objPermit.PermitApprovalDateTime.Kind & _
                                "</cbc:PermitApprovalDatetime>")
                End If

                Dim bCACodeExists As Boolean = False

                ' CA conditions come before SC conditions. Each writes its agency code and
                ' condition code, then the first description only if it is not blank.
                For Each CACond As PermitApprovalCondition In objPermit.CAApprovalConditions
                    ' Permit CA Approval Conditions
                    sXML.Append("<cac:CAApprovalCondition>")
                    sXML.Append("<cbc:AgencyCode>" & CACond.AgencyCode & "</cbc:AgencyCode>")
                    sXML.Append("<cbc:ConditionCode>" & CACond.ConditionCode & "</cbc:ConditionCode>")

                    Dim strText As String = CACond.ConditionCodeDescription1.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(CACond.ConditionCodeDescription1)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    End If

                    sXML.Append("</cac:CAApprovalCondition>")
                Next

                ' Mirrors the CA loop for SC conditions, with the agency code taken from each
                ' condition.
                For Each SCCond As PermitApprovalCondition In objPermit.SCApprovalConditions
                    ' Permit SC Approval Conditions
                    sXML.Append("<cac:SCApprovalCondition>")
                    sXML.Append("<cbc:AgencyCode>" & SCCond.AgencyCode & "</cbc:AgencyCode>")
                    sXML.Append("<cbc:ConditionCode>" & SCCond.ConditionCode & "</cbc:ConditionCode>")

                    Dim strText As String = SCCond.ConditionCodeDescription1.Replace("&", "&amp;").Trim
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")
                    If Len(Trim(SCCond.ConditionCodeDescription1)) Then
                        sXML.Append("<cbc:ConditionDescription>" & strText & "</cbc:ConditionDescription>")
                    End If

                    sXML.Append("</cac:SCApprovalCondition>")
                Next

                ' Both branches close what they open, so the result is a self-contained fragment.
                sXML.Append("</cac:Permit>")

        End Select
        Return (sXML.ToString)

    End Function 'WritePermitArchive


    ''' <summary>
    ''' Writes the report form. A header Permit element with day/month/year dates is followed by one
    ''' group per CA, RE and SC condition, each holding a code and description lines numbered 1 to
    ''' 7. An empty condition list still yields one placeholder group, so every list appears at
    ''' least once.
    ''' </summary>
    Public Shared Function WritePermitReport(ByVal objPermit As Permit) As String

        ' nRow only drives the padding loops; nLine is the running line number that becomes the
        ' suffix of each description element name.
        Dim nRow As Integer
        Dim nLine As Integer
        Dim sXML As New StringBuilder()
        Dim strText As String
        Dim bCACodeExists As Boolean
        WritePermitReport = ""


        sXML.Append("<cac:Permit>")

        ' PermitNumber must not be Nothing, because the instance Replace call would throw.
        Dim strPermit As String = objPermit.PermitNumber.Replace("&", "&amp;")
        strPermit = strPermit.Replace("""", "&quot;")
        strPermit = strPermit.Replace("'", "&apos;")
        strPermit = strPermit.Replace("<", "&lt;")
        strPermit = strPermit.Replace(">", "&gt;")
        sXML.Append("<cbc:PermitNumber>" & strPermit & "</cbc:PermitNumber>")

        ' Unlike the other two writers, the certificate number is always written here, even when
        ' blank, so it must not be Nothing.
        Dim strCert As String = objPermit.CertificateNumber.Replace("&", "&amp;")
        strCert = strCert.Replace("""", "&quot;")
        strCert = strCert.Replace("'", "&apos;")
        strCert = strCert.Replace("<", "&lt;")
        strCert = strCert.Replace(">", "&gt;")
        sXML.Append("<cbc:CertificateNumber>" & strCert & "</cbc:CertificateNumber>")

        Dim objAppCondition As PermitApprovalCondition
        Dim arrayApCdL1 As ArrayList
        Dim strCDesc1 As String
        Dim objReApCondition As PermitApprovalCondition
        Dim arrayReApCdL1 As ArrayList
        Dim strReDesc1 As String
        Dim objScApCondition As PermitApprovalCondition
        Dim arrayScApCdL1 As ArrayList
        Dim strScDesc1 As String

        If objPermit.PermitApprovalDate <> CalnoRixConstant.MinDate Then
            ' Formats as day/month/year with slashes. Day and month are padded to two digits while
            ' the year comes from CStr unpadded, so day 5 and month 3 begin the text with
            ' "05/03/".
            sXML.Append("<cbc:PermitApprovalDate>" & Format(objPermit.PermitApprovalDate.Day, "00") & "/" & Format(objPermit.PermitApprovalDate.Month, "00") & "/" & CStr(objPermit.PermitApprovalDate.Year) & "</cbc:PermitApprovalDate>")
        Else
            sXML.Append("<cbc:PermitApprovalDate></cbc:PermitApprovalDate>")
        End If

        If objPermit.OriginalApprovalDate <> CalnoRixConstant.MinDate Then
            ' Uses the same culture-dependent implicit Date conversion as the equivalent element
            ' in WritePermit.
            sXML.Append("<cbc:OriginalApprovalDatetime>" & objPermit.OriginalApprovalDate & "</cbc:OriginalApprovalDatetime>")
        Else
            sXML.Append("<cbc:OriginalApprovalDatetime></cbc:OriginalApprovalDatetime>")
        End If

        If objPermit.PermitValidityStartDate <> CalnoRixConstant.MinDate Then
            sXML.Append("<cbc:StartDate>" & Format(objPermit.PermitValidityStartDate.Day, "00") & "/" & Format(objPermit.PermitValidityStartDate.Month, "00") & "/" & CStr(objPermit.PermitValidityStartDate.Year) & "</cbc:StartDate>")
        Else
            sXML.Append("<cbc:StartDate></cbc:StartDate>")
        End If

        If objPermit.PermitValidityEndDate <> CalnoRixConstant.MinDate Then
            sXML.Append("<cbc:EndDate>" & Format(objPermit.PermitValidityEndDate.Day, "00") & "/" & Format(objPermit.PermitValidityEndDate.Month, "00") & "/" & CStr(objPermit.PermitValidityEndDate.Year) & "</cbc:EndDate>")
        Else
            sXML.Append("<cbc:EndDate></cbc:EndDate>")
        End If

        If objPermit.CAApprovalDateTime <> System.DateTime.MinValue Then
            ' The date-time is converted implicitly with the current culture, and the element
            ' names here use a capital T (CAApprovalDateTime, PermitApprovalDateTime), unlike the
            ' other two writers.
            sXML.Append("<cbc:CAApprovalDateTime>" & objPermit.CAApprovalDateTime & "</cbc:CAApprovalDateTime>")
        Else
            sXML.Append("<cbc:CAApprovalDateTime></cbc:CAApprovalDateTime>")
        End If

        If objPermit.PermitApprovalDateTime <> System.DateTime.MinValue Then
            sXML.Append("<cbc:PermitApprovalDateTime>" & objPermit.PermitApprovalDateTime & "</cbc:PermitApprovalDateTime>")
        Else
            sXML.Append("<cbc:PermitApprovalDateTime></cbc:PermitApprovalDateTime>")
        End If

        bCACodeExists = False

        ' Permit closes before any condition group, so the condition groups follow it as siblings
        ' in the returned fragment.
        sXML.Append("</cac:Permit>")


        Dim strCAConditions As String = String.Empty
        ' A non-empty list produces one group per condition; an empty list produces the single
        ' placeholder group in the Else branch.
        If objPermit.CAApprovalConditions.Count > 0 Then
            ' Permit CA Approval Conditions
            For Each objAppCondition In objPermit.CAApprovalConditions
                ' The line number restarts for each condition, so every group numbers its
                ' description elements from 1.
                nLine = 0
                ' Each group is a cbc:CAApprovalConditions element holding one condition.
                sXML.Append("<cbc:CAApprovalConditions>")

                ' Only the first description is reported. When it is blank the CACode element is
                ' skipped as well, and the padding loop below fills all seven lines with empty
                ' elements.
                If Len(Trim(objAppCondition.ConditionCodeDescription1)) > 0 Then

                    ' Escaping runs on the untrimmed text; surrounding whitespace is dealt with
                    ' later by the whitespace collapse and by the wrapping.
                    strText = objAppCondition.ConditionCodeDescription1.Replace("&", "&amp;")
                    strText = strText.Replace("""", "&quot;")
                    ' "<BR>" is removed before "<" and ">" are escaped, because afterwards it
                    ' would read "&lt;BR&gt;" and no longer match. The match is case-sensitive, so
                    ' "<br>" or "<Br>" stays in and is escaped as ordinary text.
                    strText = strText.Replace("<BR>", "")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")

                    Dim CaCode As String = objAppCondition.ConditionCode

                    ' A run of three or more whitespace characters, including tabs and line
                    ' breaks, becomes one space, while a run of exactly two is kept. "A   B"
                    ' becomes "A B", but "A  B" is unchanged.
                    strText = Regex.Replace(strText, "\s{3,}", " ")

                    ' WrapText splits on single spaces, so these seven spaces become seven empty
                    ' words that each append one space. The first wrapped line therefore keeps a
                    ' seven-space indent.
                    strText = Space(7) & strText

                    arrayApCdL1 = New ArrayList
                    ' Lines are wrapped to 80 characters. Each entry of the returned list becomes
                    ' one numbered description element.
                    arrayApCdL1 = WrapText(strText, 80)
                    sXML.Append("<cbc:CACode>" & CaCode & "</cbc:CACode>")
                    For Each strCDesc1 In arrayApCdL1
                        ' Every wrapped line advances the number, even one that is skipped below
                        ' for being blank. More than seven wrapped lines give elements numbered 8
                        ' and up, and the padding loop then runs zero times.
                        nLine = nLine + 1
                        If Len(Trim(strCDesc1)) Then
                            ' A pipe in the text becomes a CR-LF line break inside the element.
                            ' This happens after wrapping, so each pipe still counted toward the
                            ' 80-character width.
                            strCDesc1 = strCDesc1.Replace("|", "" & vbCrLf)
                            sXML.Append("<cbc:CAConditionCodeDescription" & CStr(nLine) & ">" & strCDesc1 & "</cbc:CAConditionCodeDescription" & CStr(nLine) & ">")
                        End If
                    Next
                End If
                ' Pads the group to seven lines: the loop runs 7 - nLine times. Two wrapped lines
                ' give nLine 2, so nRow runs from 2 to 6 and adds empty elements 3 through 7.
                For nRow = nLine To 6
                    nLine = nLine + 1
                    sXML.Append("<cbc:CAConditionCodeDescription" & CStr(nLine) & "></cbc:CAConditionCodeDescription" & CStr(nLine) & ">")

                Next
                ' End of 1 code
                sXML.Append("</cbc:CAApprovalConditions>")
            Next

        Else
            ' no CA Approval Conditions
            sXML.Append("<cbc:CAApprovalConditions>")
            ' The placeholder group has an empty code and seven empty lines, so a consumer always
            ' finds the same element layout.
            sXML.Append("<cbc:CACode></cbc:CACode>")
            nRow = 0
            nLine = 0
            ' Always writes seven lines, numbered 1 to 7, to match the padded size of a real
            ' group.
            For nRow = 1 To 7
                nLine = nLine + 1
                sXML.Append("<cbc:CAConditionCodeDescription" & CStr(nLine) & "></cbc:CAConditionCodeDescription" & CStr(nLine) & ">")
            Next
            sXML.Append("</cbc:CAApprovalConditions>")
        End If

        ' end of CA conditions
        Dim sREConditions As String = String.Empty
        nRow = 0
        nLine = 0
        ' RE conditions follow the same steps as CA conditions and appear only in the report
        ' layout, not in the other two writers.
        If objPermit.REApprovalConditions.Count > 0 Then
            ' RE Approval Conditions

            For Each objReApCondition In objPermit.REApprovalConditions
                nLine = 0
                sXML.Append("<cbc:REApprovalConditions>")

                If Len(Trim(objReApCondition.ConditionCodeDescription1)) > 0 Then

                    strText = objReApCondition.ConditionCodeDescription1.Replace("&", "&amp;")
                    strText = strText.Replace("""", "&quot;")
                    ' As in the CA path, the uppercase "<BR>" marker is removed before the angle
                    ' brackets are escaped.
                    strText = strText.Replace("<BR>", "")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")

                    Dim ReCode As String = objReApCondition.ConditionCode



                    ' Same whitespace collapse, seven-space indent and 80-character wrap as the CA
                    ' path, so all three lists line up in the report.
                    strText = Regex.Replace(strText, "\s{3,}", " ")

                    strText = Space(7) & strText

                    arrayReApCdL1 = New ArrayList
                    arrayReApCdL1 = WrapText(strText, 80)
                    sXML.Append("<cbc:RECode>" & ReCode & "</cbc:RECode>")
                    For Each strReDesc1 In arrayReApCdL1


                        nLine = nLine + 1
                        If Len(Trim(strReDesc1)) Then
                            ' The pipe-to-line-break step runs after wrapping, as in the CA path.
                            strReDesc1 = strReDesc1.Replace("|", "" & vbCrLf)
                            sXML.Append("<cbc:REConditionCodeDescription" & CStr(nLine) & ">" & strReDesc1 & "</cbc:REConditionCodeDescription" & CStr(nLine) & ">")

                        End If
                    Next


                End If
                ' Pads each RE group to seven lines, in the same way as the CA padding loop.
                For nRow = nLine To 6
                    nLine = nLine + 1
                    sXML.Append("<cbc:REConditionCodeDescription" & CStr(nLine) & "></cbc:REConditionCodeDescription" & CStr(nLine) & ">")

                Next
                ' End of 1 code
                sXML.Append("</cbc:REApprovalConditions>")

            Next
        Else
            sXML.Append("<cbc:REApprovalConditions>")
            ' The empty RE list gives a placeholder group with an empty RECode and seven empty
            ' lines.
            sXML.Append("<cbc:RECode></cbc:RECode>")
            nRow = 0
            nLine = 0
            For nRow = 1 To 7
                nLine = nLine + 1
                sXML.Append("<cbc:REConditionCodeDescription" & CStr(nLine) & "></cbc:REConditionCodeDescription" & CStr(nLine) & ">")
            Next
            sXML.Append("</cbc:REApprovalConditions>")


        End If
        ' end of RE Approval Conditions
        Dim sSCConditions As String = String.Empty
        nRow = 0
        nLine = 0
        ' SC conditions come last and use the same per-condition group, wrapping and padding as CA
        ' and RE.
        If objPermit.SCApprovalConditions.Count > 0 Then
            ' SC Approval Conditions 
            For Each objScApCondition In objPermit.SCApprovalConditions
                nLine = 0
                sXML.Append("<cbc:SCApprovalConditions>")

                If Len(Trim(objScApCondition.ConditionCodeDescription1)) > 0 Then

                    strText = objScApCondition.ConditionCodeDescription1.Replace("&", "&amp;")
                    strText = strText.Replace("""", "&quot;")
                    strText = strText.Replace("<BR>", "")
                    strText = strText.Replace("'", "&apos;")
                    strText = strText.Replace("<", "&lt;")
                    strText = strText.Replace(">", "&gt;")


                    ' Holds the SC condition's own code, which is written to the SCCode element
                    ' below.
                    Dim strRECode As String = objScApCondition.ConditionCode

                    strText = Regex.Replace(strText, "\s{3,}", " ")

                    strText = Space(7) & strText

                    arrayScApCdL1 = New ArrayList
                    arrayScApCdL1 = WrapText(strText, 80)
                    sXML.Append("<cbc:SCCode>" & strRECode & "</cbc:SCCode>")
                    For Each strScDesc1 In arrayScApCdL1
                        nLine = nLine + 1
                        If Len(Trim(strScDesc1)) Then
                            strScDesc1 = strScDesc1.Replace("|", "" & vbCrLf)
                            sXML.Append("<cbc:SCConditionCodeDescription" & CStr(nLine) & ">" & strScDesc1 & "</cbc:SCConditionCodeDescription" & CStr(nLine) & ">")
                        End If
                    Next


                End If
                ' Pads each SC group to seven lines in the same way.
                For nRow = nLine To 6
                    nLine = nLine + 1
                    sXML.Append("<cbc:SCConditionCodeDescription" & CStr(nLine) & "></cbc:SCConditionCodeDescription" & CStr(nLine) & ">")

                Next
                ' End of 1 code
                sXML.Append("</cbc:SCApprovalConditions>")

            Next

            ' end of SCApprovalConditions
        Else
            sXML.Append("<cbc:SCApprovalConditions>")
            ' The empty SC list gives a placeholder group with an empty SCCode and seven empty
            ' lines.
            sXML.Append("<cbc:SCCode></cbc:SCCode>")
            nRow = 0
            nLine = 0
            For nRow = 1 To 7
                nLine = nLine + 1
                sXML.Append("<cbc:SCConditionCodeDescription" & CStr(nLine) & "></cbc:SCConditionCodeDescription" & CStr(nLine) & ">")
            Next
            sXML.Append("</cbc:SCApprovalConditions>")
        End If
        ' The fragment holds the Permit element followed by the CA, RE and SC groups, in that
        ' order.
        Return (sXML.ToString)

    End Function

    ''' <summary>
    ''' Splits CardMessage into lines of about StringWidth characters, preferring to break at a
    ''' space, and returns them as an ArrayList. The writers above do not call it; they use
    ''' WrapText.
    ''' </summary>
    Public Shared Function FormatStringWithBreaks(ByVal CardMessage As String, ByVal StringWidth As Short) As ArrayList


        Dim i As Int16
        Dim k As Int16
        Dim iStart As Int16
        Dim iBreak As Int16
        Dim tmpExtra As String
        ' The line buffer has fixed bounds 0 to 50, so a message cannot produce more than 51 lines
        ' here.
        Dim arr(50) As String
        Dim iLineCount As Int16
        Dim bBreak As Boolean
        Dim sRet As String
        Dim arrText As New ArrayList

        iStart = 0
        i = 0
        k = 0
        tmpExtra = String.Empty
        sRet = " "
        iLineCount = 0
        iBreak = 0
        bBreak = False

        ' A message no longer than StringWidth is returned unchanged as a single line.
        If CardMessage.Length > StringWidth Then
            iBreak = StringWidth
            For iStart = 0 To CardMessage.Trim.Length
                ' When the character at the break position is a space, the cut already falls on a
                ' word boundary and the Else branch takes the full width.
                If CardMessage.Substring(iStart + iBreak, 1) <> " " Then
                    ' Scans backward from the break position to the nearest space. Characters
                    ' passed over are collected in tmpExtra, and its length later shortens the
                    ' current line.
                    For i = iStart + iBreak To 0 Step -1
                        If CardMessage.Substring(i, 1) = " " Then
                            ' The line is cut short by the number of characters scanned back over,
                            ' so the partial word moves to the next line.
                            arr(iLineCount) = CardMessage.Substring(iStart, iBreak - tmpExtra.Length)
                            iLineCount += 1
                            For k = tmpExtra.Length To 0 Step -1
                                arr(iLineCount) += CardMessage.Substring(i, 1) 'Save word
                            Next
                            ' The next line starts after the shortened line, again by subtracting
                            ' the length of the scanned-back tail.
                            iStart += StringWidth - tmpExtra.Length
                            ' Stops once the remaining text fits within one more width; the final
                            ' line is taken after the loop.
                            If iStart + StringWidth + 1 >= CardMessage.Length Then
                                bBreak = True
                                Exit For
                            Else
                                tmpExtra = ""
                                Exit For
                            End If
                        Else
                            tmpExtra += CardMessage.Substring(i, 1)
                        End If
                    Next
                    If bBreak Then Exit For
                Else
                    'OOps that worked out too well.  Its really a new line
                    arr(iLineCount) += CardMessage.Substring(iStart, iBreak)
                    iLineCount += 1
                    iStart += StringWidth
                    If iStart + StringWidth + 1 >= CardMessage.Length Then Exit For
                End If
            Next
            ' The remainder after iStart + 1 becomes the last line.
            arr(iLineCount) = CardMessage.Substring(iStart + 1, CardMessage.Length - (iStart + 1))
        Else
            arr(iLineCount) = CardMessage
        End If
        sRet = String.Empty
        ' Lines are copied out in order from index 0 to iLineCount, so the list holds iLineCount +
        ' 1 entries.
        For i = 0 To iLineCount
            sRet += arr(i) & vbCrLf
            arrText.Add(arr(i))
        Next

        Return arrText

    End Function


    ''' <summary>
    ''' Trims both ends and collapses every run of spaces to a single space; other whitespace such
    ''' as tabs is left as it is.
    ''' </summary>
    Public Shared Function OneSpace(ByVal pstr As String) As String
        Dim n As Integer
        Dim tstr As String

        tstr = Trim(pstr)

        ' Remove the Double Spaces
        While InStr(tstr, "  ") > 0
            n = n + 1
            If Not (Mid(tstr, n, 1) = vbCrLf) And Not (Mid(tstr, n, 1) = vbCrLf) Then
                ' Each pass removes one space from the first double space, so a run of four spaces
                ' takes three passes to become one. The loop ends when no double space remains.
                tstr = Left(tstr, InStr(tstr, "  ") - 1) + Mid(tstr, InStr(tstr, "  ") + 1)
            End If
        End While

        Return tstr

    End Function 'OneSpace

    '  Split characters string of appropriate length into array - iSize
    Public Shared Function SplitBySize(ByVal strInput As String, ByVal iSize As Integer) As String()
        Dim strReturn() As String
        Dim iRow As Integer
        Dim iCurIn As Integer
        Dim iInputLen As Integer
        Dim iArrayLen As Integer

        ' strInput must not be Nothing, and iSize must be positive, because a zero size makes the
        ' integer Mod below throw.
        iInputLen = strInput.Length

        iArrayLen = CInt((iInputLen / iSize) + IIf((iInputLen Mod iSize) = 0, 0, 1))
        ReDim strReturn(iArrayLen)

        iRow = 0
        ' Steps through the string in iSize blocks using 1-based Mid. A length of 10 with size 4
        ' visits 0, 4 and 8, giving characters 1-4, 5-8 and 9-10. When the length is an exact
        ' multiple, the last step starts past the end and Mid returns an empty string.
        For iCurIn = 0 To iInputLen Step iSize
            strReturn(iRow) = Mid(strInput, iCurIn + 1, iSize)
            iRow = iRow + 1
        Next

        Return strReturn

    End Function

    ''' <summary>
    ''' Breaks Text into lines of at most LineLength characters at single spaces and returns them in
    ''' order. Words longer than a line are cut across lines. Most lines keep a trailing space from
    ''' the word appends.
    ''' </summary>
    Public Shared Function WrapText(ByVal Text As String, ByVal LineLength As Integer) As ArrayList

        Dim list As New ArrayList
        ' Splitting on a single space turns each extra space into an empty word, which later
        ' appends just one space. Leading indents and runs of spaces are therefore kept as they
        ' are.
        Dim words() As String = Text.Split(" "c)

        ' A single word longer than a line takes the fixed-width path; everything else goes
        ' through the word-by-word builder below.
        If (words.Length = 1) And (words(0).Length > LineLength) Then

            ' Line count is the whole number of lines plus one, and the text is padded to fill
            ' them. A length of 170 at width 80 gives 3 lines padded to 240 characters. A length
            ' of exactly 160 also gives 3, the last being all spaces, which WritePermitReport
            ' counts but does not write.
            Dim numlines As Integer = CInt(Int(Text.Length / LineLength) + 1)
            Text = Text.PadRight(numlines * LineLength)
            For ptr As Integer = 0 To numlines - 1
                Dim start As Integer = ptr * LineLength
                list.Add(Text.Substring(start, LineLength))
            Next

        Else

            Dim sb As New StringBuilder
            Dim thisword As String
            For Each thisword In words
                ' The test is strict, and the word is appended with a trailing space, so a line
                ' can reach exactly LineLength characters. A line holding 70 characters accepts a
                ' 9-character word, since 79 is less than 80, and ends at 80.
                If (sb.Length + thisword.Length) < LineLength Then
                    sb.Append(thisword & " ")

                ElseIf thisword.Length > LineLength Then
                    Dim word As String = thisword.Substring(0, LineLength - sb.Length)
                    sb.Append(word)
                    list.Add(sb.ToString)
                    sb = New StringBuilder

                    thisword = thisword.Substring(word.Length, thisword.Length - word.Length)
                    ' Counts the full-width slices plus one for the tail. A remainder of 170 at
                    ' width 80 gives 3 passes: two 80-character lines, then 10 characters carried
                    ' into the builder.
                    Dim numlines As Integer = CInt(Int(thisword.Length / LineLength) + 1)
                    For i As Integer = 1 To numlines
                        If i <> numlines Then
                            sb.Append(thisword.Substring(0, LineLength))
                            list.Add(sb.ToString)
                            sb = New StringBuilder
                            thisword = thisword.Substring(LineLength, thisword.Length - LineLength)
                        Else
                            sb.Append(thisword & " ")
                        End If
                    Next

                Else
                    ' A word that does not fit closes the current line and starts a new line with
                    ' itself.
                    list.Add(sb.ToString)
                    sb = New StringBuilder(thisword & " ")

                End If
            Next thisword

            ' Flushes the last partial line; the builder is empty only if nothing was appended
            ' since the last flush.
            If sb.Length > 0 Then list.Add(sb.ToString)

        End If

        Return list

    End Function

End Class 'PermitXML
