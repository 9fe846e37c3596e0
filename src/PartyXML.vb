''' <summary>
''' Builds XML text for the parties of one permit declaration from a TradEPermit.UC.Parties
''' collection, using cac: and cbc: element prefixes. Both builders fetch each party with GetItem
''' using the same key: the header's JobNumber, CRNumber and UserID joined with a two-letter suffix.
''' Both escape every field value by hand before appending it to a StringBuilder. WriteParty writes
''' only the parties and elements that have content and that belong to the message kind named by
''' strCode, inside a root element prefixed with that code. WritePartyReport writes every party and
''' every field, even when blank, inside a plain Party element, and masks the declarant's IC number
''' through ExtractLastFourDigitCodeValue.
''' </summary>
Public Class PartyXML

    ''' <summary>
    ''' Returns an XML fragment, not a document: there is no declaration and no namespace bindings.
    ''' It visits up to twelve party sections in a fixed order. Each section fetches its Party and
    ''' opens its element only if at least one of its tested fields is non-blank after trimming.
    ''' Inside the section, each child element is written only for a non-blank field. A field
    ''' holding only spaces therefore counts as empty everywhere, and a party with no content adds
    ''' nothing to the output.
    ''' </summary>
    Public Shared Function WriteParty(ByVal objParties As TradEPermit.UC.Parties, ByVal objHeader As TradEPermit.UC.Header, ByVal strCode As String) As String
        Dim iLen As Integer = 0
        Dim objParty As New TradEPermit.UC.Party
        Dim builder As New System.Text.StringBuilder()
        Dim sReturn As String

        ' The strCode checks that follow use plain string comparison, which is case-sensitive.
        ' Lower-casing here means "IPT" and "ipt" are treated alike, and the root element prefix
        ' is always written in lower case. A Nothing strCode fails here, before any validation.
        strCode = strCode.ToLower

        ' VB's And does not short-circuit, so all five comparisons run, which is harmless here.
        ' Any other code, including an empty string, raises a plain Exception before anything is
        ' appended, so callers never get a partial fragment.
        If strCode <> "ipt" And strCode <> "inp" And strCode <> "out" And strCode <> "tnp" And strCode <> "coo" Then
            Throw New Exception("strCode should be in ipt, inp, out, tnp, coo")
        End If

        ' Sections written per code: ipt gets Declarant, DeclaringAgent, FreightForwarder,
        ' InwardCarrierAgent, Importer and Claimant. inp adds OutwardCarrierAgent, Exporter and
        ' Consignee. out gets the first five plus OutwardCarrierAgent, Exporter, Consignee,
        ' EndUser and Manufacturer. tnp gets the first five plus OutwardCarrierAgent, Consignee,
        ' EndUser and HandlingAgent. coo gets Declarant, DeclaringAgent, FreightForwarder,
        ' Importer, OutwardCarrierAgent, Exporter, Consignee and Manufacturer.
        builder.Append("<" + strCode + ":Party>")

        ' The key is plain concatenation with no separator. For example, JobNumber "J1", CRNumber
        ' "C2" and UserID "U3" give "J1C2U3DT". The result is used without a Nothing check, so
        ' every key this method asks for must yield a Party whose string fields are not Nothing.
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "DT")


        ' VB's Or evaluates every operand, so Trim is called on all five fields even when the
        ' first is non-blank. A Nothing field in any of them throws. Name2 and Name3 can open the
        ' section, but neither is written below, so a declarant with only Name2 yields an empty
        ' PersonInformation element.
        If Len(objParty.ICNumber.Trim()) > 0 Or Len(objParty.Name1.Trim()) > 0 Or Len(objParty.Name2.Trim()) > 0 _
        Or Len(objParty.Name3.Trim()) > 0 Or Len(objParty.TelephoneNumber.Trim()) > 0 Then
            ' PersonInformation is opened and closed unconditionally inside the section. A
            ' declarant with only a telephone number still gets an empty PersonInformation element
            ' ahead of Telephone.
            builder.Append("<cac:DeclarantParty><cac:PersonInformation>")


            ' The IC number is trimmed before escaping, so the CodeValue carries no surrounding
            ' spaces. Escaping adds no whitespace, so the Trim at append time changes nothing
            ' further.
            If Len(objParty.ICNumber.Trim()) > 0 Then
                sReturn = objParty.ICNumber.Trim()
                ' The "&" must be replaced first. If it were replaced later, it would also rewrite
                ' the ampersand of the &quot;, &apos;, &lt; and &gt; already inserted, giving for
                ' example "&amp;lt;". Every field in this file is escaped in this same order.
                sReturn = sReturn.Replace("&", "&amp;")
                sReturn = sReturn.Replace("""", "&quot;")
                sReturn = sReturn.Replace("'", "&apos;")
                sReturn = sReturn.Replace("<", "&lt;")
                sReturn = sReturn.Replace(">", "&gt;")
                builder.Append("<cbc:CodeValue>" + Trim(sReturn) + "</cbc:CodeValue>")
            End If

            ' Name1 is escaped untrimmed and trimmed only when appended. Because the entities
            ' contain no spaces, the result matches trimming first. For example, "  A & B "
            ' becomes "A &amp; B".
            If Len(objParty.Name1.Trim()) > 0 Then
                sReturn = objParty.Name1
                sReturn = sReturn.Replace("&", "&amp;")
                sReturn = sReturn.Replace("""", "&quot;")
                sReturn = sReturn.Replace("'", "&apos;")
                sReturn = sReturn.Replace("<", "&lt;")
                sReturn = sReturn.Replace(">", "&gt;")
                builder.Append("<cbc:Name>" + Trim(sReturn) + "</cbc:Name>")
            End If

            ' PersonInformation is closed before Telephone, so the telephone element is a sibling
            ' of PersonInformation inside DeclarantParty, not a child of it.
            builder.Append("</cac:PersonInformation>")

            If Len(objParty.TelephoneNumber.Trim()) > 0 Then
                sReturn = objParty.TelephoneNumber
                sReturn = sReturn.Replace("&", "&amp;")
                sReturn = sReturn.Replace("""", "&quot;")
                sReturn = sReturn.Replace("'", "&apos;")
                sReturn = sReturn.Replace("<", "&lt;")
                sReturn = sReturn.Replace(">", "&gt;")
                builder.Append("<cbc:Telephone>" + Trim(sReturn) + "</cbc:Telephone>")
            End If

            builder.Append("</cac:DeclarantParty>")
        End If

        ' Each section fetches its own Party before using it, so clearing the local here has no
        ' effect on what later sections read.
        objParty = Nothing

        'DeclaringAgentParty
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "AE")
        ' The DeclaringAgent section uses the Party* fields, not the personal IC and Name fields
        ' used for the declarant. PartyName3 counts toward opening the section but is never
        ' written.
        If Len(objParty.PartyCRNumber.Trim()) > 0 Or Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
        Or Len(objParty.PartyName3.Trim()) > 0 Then
            builder.Append("<cac:DeclaringAgentParty>")
            ' The CR number goes inside PartyIdentification/ID. The same wrapping is used in every
            ' section below that writes a CR number.
            If (Len(objParty.PartyCRNumber.Trim()) > 0) Then
                sReturn = objParty.PartyCRNumber.Trim()
                sReturn = sReturn.Replace("&", "&amp;")
                sReturn = sReturn.Replace("""", "&quot;")
                sReturn = sReturn.Replace("'", "&apos;")
                sReturn = sReturn.Replace("<", "&lt;")
                sReturn = sReturn.Replace(">", "&gt;")
                builder.Append("<cac:PartyIdentification><cbc:ID>" + Trim(sReturn) + "</cbc:ID></cac:PartyIdentification>")
            End If

            ' PartyName is opened if any of the three names is non-blank, but only PartyName1 and
            ' PartyName2 are written. A party whose only name is PartyName3 yields an empty
            ' PartyName element.
            If Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
        Or Len(objParty.PartyName3.Trim()) > 0 Then
                builder.Append("<cac:PartyName>")

                If Len(objParty.PartyName1.Trim()) > 0 Then
                    sReturn = objParty.PartyName1.Trim()
                    sReturn = sReturn.Replace("&", "&amp;")
                    sReturn = sReturn.Replace("""", "&quot;")
                    sReturn = sReturn.Replace("'", "&apos;")
                    sReturn = sReturn.Replace("<", "&lt;")
                    sReturn = sReturn.Replace(">", "&gt;")
                    builder.Append("<cbc:Name>" + Trim(sReturn) + "</cbc:Name>")
                End If

                ' When both names are present, they appear as two consecutive Name elements in the
                ' one PartyName, with Name1 first. Readers must rely on order to tell them apart.
                If Len(objParty.PartyName2.Trim()) > 0 Then
                    sReturn = objParty.PartyName2
                    sReturn = sReturn.Replace("&", "&amp;")
                    sReturn = sReturn.Replace("""", "&quot;")
                    sReturn = sReturn.Replace("'", "&apos;")
                    sReturn = sReturn.Replace("<", "&lt;")
                    sReturn = sReturn.Replace(">", "&gt;")
                    builder.Append("<cbc:Name>" + Trim(sReturn) + "</cbc:Name>")
                End If

                builder.Append("</cac:PartyName>")
            End If
            ' The closing tag sits outside the inner If blocks, so the open and close tags stay
            ' balanced whichever children were written.
            builder.Append("</cac:DeclaringAgentParty>")
        End If
        objParty = Nothing

        'FreightForwarderParty
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "FW")


        ' FreightForwarder is written for every code and follows the same ID-then-PartyName layout
        ' as DeclaringAgent.
        If Len(objParty.PartyCRNumber.Trim()) > 0 Or _
          Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
          Or Len(objParty.PartyName3.Trim()) > 0 Then
            builder.Append("<cac:FreightForwarderParty>")
            'Forwarder ID
            If (Len(objParty.PartyCRNumber.Trim()) > 0) Then
                sReturn = objParty.PartyCRNumber.Trim()
                ' Trimming after the ampersand replacement changes nothing, since the value was
                ' trimmed just before and "&amp;" adds no spaces. The Trim at the end of this
                ' block is likewise a no-op.
                sReturn = sReturn.Replace("&", "&amp;").Trim()
                sReturn = sReturn.Replace("""", "&quot;")
                sReturn = sReturn.Replace("'", "&apos;")
                sReturn = sReturn.Replace("<", "&lt;")
                sReturn = sReturn.Replace(">", "&gt;")
                sReturn = sReturn.Trim()
                builder.Append("<cac:PartyIdentification><cbc:ID>" + sReturn + "</cbc:ID></cac:PartyIdentification>")
            End If

            If Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
        Or Len(objParty.PartyName3.Trim()) > 0 Then
                builder.Append("<cac:PartyName>")

                If Len(objParty.PartyName1.Trim()) > 0 Then
                    ' Unlike the other name fields, PartyName1 here is neither trimmed before
                    ' escaping nor at append time, so any leading or trailing spaces in it reach
                    ' the output as they stand. PartyName2 below is trimmed.
                    sReturn = objParty.PartyName1
                    sReturn = sReturn.Replace("&", "&amp;")
                    sReturn = sReturn.Replace("""", "&quot;")
                    sReturn = sReturn.Replace("'", "&apos;")
                    sReturn = sReturn.Replace("<", "&lt;")
                    sReturn = sReturn.Replace(">", "&gt;")
                    builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                End If

                If Len(objParty.PartyName2.Trim()) > 0 Then
                    sReturn = objParty.PartyName2
                    sReturn = sReturn.Replace("&", "&amp;")
                    sReturn = sReturn.Replace("""", "&quot;")
                    sReturn = sReturn.Replace("'", "&apos;")
                    sReturn = sReturn.Replace("<", "&lt;")
                    sReturn = sReturn.Replace(">", "&gt;")
                    sReturn = sReturn.Trim()
                    builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                End If

                builder.Append("</cac:PartyName>")
            End If

            builder.Append("</cac:FreightForwarderParty>")
        End If
        objParty = Nothing

        'InwardCarrierAgentParty
        If strCode <> "coo" Then

            ' Runs for ipt, inp, out and tnp. For coo the lookup is skipped entirely, so no party
            ' under the "CG" suffix is required then.
            objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "CG")
            ' Same four-field test as the agent sections above. A CR number on its own is enough
            ' to open the section and write only its PartyIdentification.
            If Len(objParty.PartyCRNumber.Trim()) > 0 Or Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
            Or Len(objParty.PartyName3.Trim()) > 0 Then
                builder.Append("<cac:InwardCarrierAgentParty>")

                If (Len(objParty.PartyCRNumber.Trim()) > 0) Then
                    sReturn = objParty.PartyCRNumber.Trim()
                    sReturn = sReturn.Replace("&", "&amp;")
                    sReturn = sReturn.Replace("""", "&quot;")
                    sReturn = sReturn.Replace("'", "&apos;")
                    sReturn = sReturn.Replace("<", "&lt;")
                    sReturn = sReturn.Replace(">", "&gt;")
                    ' The trailing Trim leaves the value unchanged, because the CR number was
                    ' already trimmed before escaping.
                    sReturn = sReturn.Trim()
                    builder.Append("<cac:PartyIdentification><cbc:ID>" + sReturn + "</cbc:ID></cac:PartyIdentification>")
                End If

                If Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
            Or Len(objParty.PartyName3.Trim()) > 0 Then
                    builder.Append("<cac:PartyName>")

                    If Len(objParty.PartyName1.Trim()) > 0 Then
                        sReturn = objParty.PartyName1
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                    End If

                    If Len(objParty.PartyName2.Trim()) > 0 Then
                        sReturn = objParty.PartyName2
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                    End If

                    builder.Append("</cac:PartyName>")
                End If

                ' This close is inside the content test, so with coo, or with no content, no
                ' InwardCarrierAgentParty element appears at all.
                builder.Append("</cac:InwardCarrierAgentParty>")
            End If
            objParty = Nothing
        End If
        'ImporterParty
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "IM")
        ' Importer is written for every code, between InwardCarrierAgent and the code-dependent
        ' OutwardCarrierAgent, Exporter and Consignee block.
        If Len(objParty.PartyCRNumber.Trim()) > 0 Or Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
        Or Len(objParty.PartyName3.Trim()) > 0 Then
            builder.Append("<cac:ImporterParty>")

            If Len(objParty.PartyCRNumber.Trim()) > 0 Then
                sReturn = objParty.PartyCRNumber.Trim()
                ' As in the FreightForwarder section, the extra Trims here and at the end of the
                ' block leave an already trimmed value unchanged.
                sReturn = sReturn.Replace("&", "&amp;").Trim()
                sReturn = sReturn.Replace("""", "&quot;")
                sReturn = sReturn.Replace("'", "&apos;")
                sReturn = sReturn.Replace("<", "&lt;")
                sReturn = sReturn.Replace(">", "&gt;")
                sReturn = sReturn.Trim()
                builder.Append("<cac:PartyIdentification><cbc:ID>" + sReturn + "</cbc:ID></cac:PartyIdentification>")
            End If


            If Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
            Or Len(objParty.PartyName3.Trim()) > 0 Then
                builder.Append("<cac:PartyName>")

                If Len(objParty.PartyName1.Trim()) > 0 Then
                    sReturn = objParty.PartyName1
                    sReturn = sReturn.Replace("&", "&amp;")
                    sReturn = sReturn.Replace("""", "&quot;")
                    sReturn = sReturn.Replace("'", "&apos;")
                    sReturn = sReturn.Replace("<", "&lt;")
                    sReturn = sReturn.Replace(">", "&gt;")
                    sReturn = sReturn.Trim()
                    builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                End If


                If Len(objParty.PartyName2.Trim()) > 0 Then
                    sReturn = objParty.PartyName2
                    sReturn = sReturn.Replace("&", "&amp;")
                    sReturn = sReturn.Replace("""", "&quot;")
                    sReturn = sReturn.Replace("'", "&apos;")
                    sReturn = sReturn.Replace("<", "&lt;")
                    sReturn = sReturn.Replace(">", "&gt;")
                    sReturn = sReturn.Trim()
                    builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                End If

                builder.Append("</cac:PartyName>")
            End If

            ' Importer has no PartyDetail or Address wrappers. Its ID and PartyName sit directly
            ' inside ImporterParty.
            builder.Append("</cac:ImporterParty>")
        End If


        objParty = Nothing

        'OutwardCarrierAgentParty
        If strCode <> "ipt" Then
            ' This block runs for inp, out, tnp and coo. It holds OutwardCarrierAgent, then
            ' Exporter, then Consignee, always in that order.
            objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "CA")
            If Len(objParty.PartyCRNumber.Trim()) > 0 Or Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
            Or Len(objParty.PartyName3.Trim()) > 0 Then
                ' OutwardCarrierAgent has the same layout as InwardCarrierAgent: an optional
                ' PartyIdentification, then an optional PartyName.
                builder.Append("<cac:OutwardCarrierAgentParty>")

                If (Len(objParty.PartyCRNumber.Trim()) > 0) Then
                    sReturn = objParty.PartyCRNumber.Trim()
                    sReturn = sReturn.Replace("&", "&amp;").Trim()
                    sReturn = sReturn.Replace("""", "&quot;")
                    sReturn = sReturn.Replace("'", "&apos;")
                    sReturn = sReturn.Replace("<", "&lt;")
                    sReturn = sReturn.Replace(">", "&gt;")
                    sReturn = sReturn.Trim()
                    builder.Append("<cac:PartyIdentification><cbc:ID>" + sReturn + "</cbc:ID></cac:PartyIdentification>")
                End If


                If Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
            Or Len(objParty.PartyName3.Trim()) > 0 Then
                    builder.Append("<cac:PartyName>")

                    If Len(objParty.PartyName1.Trim()) > 0 Then
                        sReturn = objParty.PartyName1
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                    End If


                    If Len(objParty.PartyName2.Trim()) > 0 Then
                        sReturn = objParty.PartyName2
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                    End If

                    builder.Append("</cac:PartyName>")
                End If

                builder.Append("</cac:OutwardCarrierAgentParty>")
            End If
            ' Clears the local before the Exporter lookup. When Exporter is skipped for tnp,
            ' Consignee fetches its own party anyway.
            objParty = Nothing

            'Exporter
            If (strCode <> "tnp") Then
                ' The exporter is looked up only for inp, out and coo. With tnp, the "EX" key is
                ' never read.
                objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "EX")
                ' Address lines can open the ExporterParty on their own. CityName, the country
                ' fields and PostalZone cannot, so an exporter with only a city writes nothing.
                If Len(objParty.PartyCRNumber.Trim()) > 0 Or Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
                Or Len(objParty.PartyName3.Trim()) > 0 _
                Or Len(objParty.PartyAddress1.Trim()) > 0 Or Len(objParty.PartyAddress2.Trim()) > 0 _
                Or Len(objParty.PartyAddress3.Trim()) > 0 Then
                    builder.Append("<cac:ExporterParty>")

                    ' Exporter nests its ID and names one level deeper, inside PartyDetail.
                    ' PartyDetail appears only when an ID or a name is present, so an address-only
                    ' exporter has none.
                    If Len(objParty.PartyCRNumber.Trim()) > 0 Or Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
                    Or Len(objParty.PartyName3.Trim()) > 0 Then
                        builder.Append("<cac:PartyDetail>")

                        If (Len(objParty.PartyCRNumber.Trim()) > 0) Then

                            sReturn = objParty.PartyCRNumber.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cac:PartyIdentification><cbc:ID>" + sReturn + "</cbc:ID></cac:PartyIdentification>")
                        End If

            ' Although it is indented less, this test is still inside the PartyDetail block, so
            ' the PartyName element is written within PartyDetail, after any PartyIdentification.
            If Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
            Or Len(objParty.PartyName3.Trim()) > 0 Then
                            builder.Append("<cac:PartyName>")

                            If Len(objParty.PartyName1.Trim()) > 0 Then
                                sReturn = objParty.PartyName1
                                sReturn = sReturn.Replace("&", "&amp;")
                                sReturn = sReturn.Replace("""", "&quot;")
                                sReturn = sReturn.Replace("'", "&apos;")
                                sReturn = sReturn.Replace("<", "&lt;")
                                sReturn = sReturn.Replace(">", "&gt;")
                                sReturn = sReturn.Trim()
                                builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                            End If

                            If Len(objParty.PartyName2.Trim()) > 0 Then
                                sReturn = objParty.PartyName2
                                sReturn = sReturn.Replace("&", "&amp;")
                                sReturn = sReturn.Replace("""", "&quot;")
                                sReturn = sReturn.Replace("'", "&apos;")
                                sReturn = sReturn.Replace("<", "&lt;")
                                sReturn = sReturn.Replace(">", "&gt;")
                                sReturn = sReturn.Trim()
                                builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                            End If

                            builder.Append("</cac:PartyName>")
                        End If

                        ' PartyDetail is closed before the address so that Address, or the bare
                        ' AddressLine for coo, follows it as a sibling inside ExporterParty.
                        builder.Append("</cac:PartyDetail>")
                    End If

                    ' All address output, including CityName, the country fields and PostalZone,
                    ' depends on at least one of the three address lines being non-blank.
                    If Len(objParty.PartyAddress1.Trim()) > 0 Or Len(objParty.PartyAddress2.Trim()) > 0 _
                    Or Len(objParty.PartyAddress3.Trim()) > 0 Then
                        ' For coo there is no Address wrapper, so AddressLine, CityName, the
                        ' country fields and PostalZone sit directly inside ExporterParty. The
                        ' matching close tag further down uses the same condition, which keeps the
                        ' tags balanced.
                        If strCode <> "coo" Then builder.Append("<cac:Address>")
                        ' AddressLine is opened before checking the individual lines. Because
                        ' PartyAddress3 is written only for coo, an exporter with only
                        ' PartyAddress3 and a code other than coo gets an empty AddressLine.
                        builder.Append("<cac:AddressLine>")

                        If Len(objParty.PartyAddress1.Trim()) > 0 Then
                            sReturn = objParty.PartyAddress1.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Line>" + sReturn + "</cbc:Line>")
                        End If

                        If Len(objParty.PartyAddress2.Trim()) > 0 Then
                            sReturn = objParty.PartyAddress2.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Line>" + sReturn + "</cbc:Line>")
                        End If

                        ' The third address line is written only for coo. For inp and out it still
                        ' counts toward opening the section and the address, but it never appears
                        ' in the output.
                        If strCode = "coo" Then
                            If Len(objParty.PartyAddress3.Trim()) > 0 Then
                                sReturn = objParty.PartyAddress3.Trim()
                                sReturn = sReturn.Replace("&", "&amp;")
                                sReturn = sReturn.Replace("""", "&quot;")
                                sReturn = sReturn.Replace("'", "&apos;")
                                sReturn = sReturn.Replace("<", "&lt;")
                                sReturn = sReturn.Replace(">", "&gt;")
                                sReturn = sReturn.Trim()
                                builder.Append("<cbc:Line>" + sReturn + "</cbc:Line>")
                            End If
                        End If

                        ' AddressLine is closed before the locality fields, so CityName and the
                        ' rest are its siblings, not its children.
                        builder.Append("</cac:AddressLine>")

                        ' The locality fields follow a fixed order: CityName,
                        ' CountrySubentityCode, CountrySubentity, PostalZone, CountryCode. Each
                        ' one is written only if non-blank.
                        If Len(objParty.CityName.Trim()) > 0 Then
                            sReturn = objParty.CityName.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:CityName>" + sReturn + "</cbc:CityName>")
                        End If

                        If Len(objParty.CountrySubentityCode.Trim()) > 0 Then
                            sReturn = objParty.CountrySubentityCode.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:CountrySubentityCode>" + sReturn + "</cbc:CountrySubentityCode>")
                        End If

                        If Len(objParty.CountrySubentity.Trim()) > 0 Then
                            sReturn = objParty.CountrySubentity.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:CountrySubentity>" + sReturn + "</cbc:CountrySubentity>")
                        End If

                        If Len(objParty.PostalZone.Trim()) > 0 Then
                            sReturn = objParty.PostalZone.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:PostalZone>" + sReturn + "</cbc:PostalZone>")
                        End If

                        If Len(objParty.CountryCode.Trim()) > 0 Then
                            sReturn = objParty.CountryCode.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:CountryCode>" + sReturn + "</cbc:CountryCode>")
                        End If

                        ' This close must keep the same condition as the opening Address tag
                        ' above. Changing one without the other would leave the fragment
                        ' unbalanced for coo or for the other codes.
                        If strCode <> "coo" Then builder.Append("</cac:Address>")
                    End If

                    builder.Append("</cac:ExporterParty>")
                End If
                objParty = Nothing
            End If
            'ConsigneeParty
            objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "CN")
            ' Consignee has no CR number in its test or its output. Only names and the three
            ' address lines decide whether the section appears.
            If Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
            Or Len(objParty.PartyName3.Trim()) > 0 _
            Or Len(objParty.PartyAddress1.Trim()) > 0 Or Len(objParty.PartyAddress2.Trim()) > 0 _
            Or Len(objParty.PartyAddress3.Trim()) > 0 Then
                ' Consignee has no PartyDetail level: PartyName sits directly in ConsigneeParty,
                ' unlike Exporter.
                builder.Append("<cac:ConsigneeParty>")

                If Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
                Or Len(objParty.PartyName3.Trim()) > 0 Then
                    builder.Append("<cac:PartyName>")

                    If Len(objParty.PartyName1.Trim()) > 0 Then
                        sReturn = objParty.PartyName1
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                    End If

                    If Len(objParty.PartyName2.Trim()) > 0 Then
                        sReturn = objParty.PartyName2
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                    End If

                    builder.Append("</cac:PartyName>")
                End If

                If Len(objParty.PartyAddress1.Trim()) > 0 Or Len(objParty.PartyAddress2.Trim()) > 0 _
                Or Len(objParty.PartyAddress3.Trim()) > 0 Then
                    ' Same rule as the Exporter: for coo, AddressLine and the locality fields go
                    ' straight into ConsigneeParty without an Address wrapper.
                    If strCode <> "coo" Then builder.Append("<cac:Address>")

                    builder.Append("<cac:AddressLine>")
                    If Len(objParty.PartyAddress1.Trim()) > 0 Then
                        sReturn = objParty.PartyAddress1.Trim()
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:Line>" + sReturn + "</cbc:Line>")
                    End If

                    If Len(objParty.PartyAddress2.Trim()) > 0 Then
                        sReturn = objParty.PartyAddress2.Trim()
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:Line>" + sReturn + "</cbc:Line>")
                    End If

                    ' As with the exporter, PartyAddress3 is written only for coo, even though it
                    ' can open the address block for any code.
                    If strCode = "coo" Then
                        If Len(objParty.PartyAddress3.Trim()) > 0 Then
                            sReturn = objParty.PartyAddress3.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Line>" + sReturn + "</cbc:Line>")
                        End If
                    End If

                    ' With a code other than coo and only PartyAddress3 set, this leaves an empty
                    ' AddressLine inside the Address element.
                    builder.Append("</cac:AddressLine>")

                    If Len(objParty.CityName.Trim()) > 0 Then
                        sReturn = objParty.CityName.Trim()
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:CityName>" + sReturn + "</cbc:CityName>")
                    End If

                    If Len(objParty.CountrySubentityCode.Trim()) > 0 Then
                        sReturn = objParty.CountrySubentityCode.Trim()
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:CountrySubentityCode>" + sReturn + "</cbc:CountrySubentityCode>")
                    End If

                    If Len(objParty.CountrySubentity.Trim()) > 0 Then
                        sReturn = objParty.CountrySubentity.Trim()
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:CountrySubentity>" + sReturn + "</cbc:CountrySubentity>")
                    End If

                    If Len(objParty.PostalZone.Trim()) > 0 Then
                        sReturn = objParty.PostalZone.Trim()
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:PostalZone>" + sReturn + "</cbc:PostalZone>")
                    End If

                    If Len(objParty.CountryCode.Trim()) > 0 Then
                        sReturn = objParty.CountryCode.Trim()
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:CountryCode>" + sReturn + "</cbc:CountryCode>")
                    End If

                    ' This close mirrors the opening condition at the start of the Consignee
                    ' address block. Both must change together.
                    If strCode <> "coo" Then builder.Append("</cac:Address>")
                End If

                builder.Append("</cac:ConsigneeParty>")
            End If

            objParty = Nothing
        End If

        'ClaimantParty
        If strCode <> "out" And strCode <> "tnp" And strCode <> "coo" Then
            ' Claimant is looked up only for ipt and inp, the two codes not excluded by the test
            ' above.
            objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "CC")

            ' Claimant is the only section that tests both the Party* company fields and the
            ' personal ICNumber and Name fields. Either group alone is enough to open
            ' ClaimantParty.
            If Len(objParty.PartyCRNumber.Trim()) > 0 Or Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
            Or Len(objParty.PartyName3.Trim()) > 0 Or Len(objParty.ICNumber.Trim()) > 0 Or Len(objParty.Name1.Trim) > 0 _
            Or Len(objParty.Name2.Trim) > 0 Or Len(objParty.Name3.Trim) > 0 Then

                builder.Append("<cac:ClaimantParty>")

                ' The company fields go into PartyDetail, which is written only when a CR number
                ' or a party name is present. The personal fields follow separately in
                ' ClaimantInformation.
                If Len(objParty.PartyCRNumber.Trim()) > 0 Or Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
                Or Len(objParty.PartyName3.Trim()) > 0 Then
                    builder.Append("<cac:PartyDetail>")
                    If (Len(objParty.PartyCRNumber.Trim()) > 0) Then
                        sReturn = objParty.PartyCRNumber.Trim()
                        ' The Trim after the ampersand replacement, and the one at the end of this
                        ' block, leave the already trimmed CR number unchanged.
                        sReturn = sReturn.Replace("&", "&amp;").Trim()
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cac:PartyIdentification><cbc:ID>" + sReturn + "</cbc:ID></cac:PartyIdentification>")
                    End If

                    If Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
                    Or Len(objParty.PartyName3.Trim()) > 0 Then
                        builder.Append("<cac:PartyName>")

                        If Len(objParty.PartyName1.Trim()) > 0 Then
                            sReturn = objParty.PartyName1
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                        End If

                        If Len(objParty.PartyName2.Trim()) > 0 Then
                            sReturn = objParty.PartyName2
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                        End If

                        builder.Append("</cac:PartyName>")
                    End If

                    builder.Append("</cac:PartyDetail>")
                End If

                ' Name2 and Name3 can open ClaimantInformation, but only the IC number and Name1
                ' are written. A claimant with only Name2 gets an empty ClaimantInformation
                ' element.
                If Len(objParty.ICNumber.Trim()) > 0 Or Len(objParty.Name1.Trim()) > 0 Or Len(objParty.Name2.Trim()) > 0 _
                Or Len(objParty.Name3.Trim()) > 0 Then
                    builder.Append("<cac:ClaimantInformation>")

                    If Len(objParty.ICNumber.Trim()) > 0 Then
                        sReturn = objParty.ICNumber.Trim()
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        ' Unlike the report builder, the IC number is written here in full,
                        ' without masking.
                        builder.Append("<cbc:CodeValue>" + sReturn + "</cbc:CodeValue>")
                    End If

                    If Len(objParty.Name1.Trim()) > 0 Then
                        sReturn = objParty.Name1
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                    End If

                    ' ClaimantInformation follows PartyDetail inside ClaimantParty, so the company
                    ' details come before the personal details when both are present.
                    builder.Append("</cac:ClaimantInformation>")
                End If

                builder.Append("</cac:ClaimantParty>")
            End If

            objParty = Nothing
        End If

        'EndUserParty
        If strCode <> "inp" And strCode <> "ipt" Then
            ' Together with the enclosing test, EndUser is written only for out and tnp.
            If (strCode <> "coo") Then
                objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "UC")
                ' The CR number and PartyAddress3 can open EndUserParty, but this section writes
                ' neither of them: there is no PartyIdentification here, and no third address
                ' line.
                If Len(objParty.PartyCRNumber.Trim()) > 0 Or Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
                Or Len(objParty.PartyName3.Trim()) > 0 Or Len(objParty.PartyAddress1.Trim()) > 0 Or Len(objParty.PartyAddress2.Trim()) > 0 _
                Or Len(objParty.PartyAddress3.Trim()) > 0 Then
                    builder.Append("<cac:EndUserParty>")

                    ' EndUser has no PartyDetail level: PartyName sits directly in EndUserParty,
                    ' like the consignee.
                    If Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
                    Or Len(objParty.PartyName3.Trim()) > 0 Then
                        builder.Append("<cac:PartyName>")

                        If Len(objParty.PartyName1.Trim()) > 0 Then
                            sReturn = objParty.PartyName1
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                        End If

                        If Len(objParty.PartyName2.Trim()) > 0 Then
                            sReturn = objParty.PartyName2
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                        End If

                        builder.Append("</cac:PartyName>")
                    End If

                    ' The Address wrapper is always used here, because coo never reaches this
                    ' section. An end user with only PartyAddress3 gets Address and AddressLine
                    ' elements with no Line children.
                    If Len(objParty.PartyAddress1.Trim()) > 0 Or Len(objParty.PartyAddress2.Trim()) > 0 _
                    Or Len(objParty.PartyAddress3.Trim()) > 0 Then
                        builder.Append("<cac:Address>")
                        builder.Append("<cac:AddressLine>")
                        If Len(objParty.PartyAddress1.Trim()) > 0 Then
                            sReturn = objParty.PartyAddress1.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Line>" + sReturn + "</cbc:Line>")
                        End If

                        If Len(objParty.PartyAddress2.Trim()) > 0 Then
                            sReturn = objParty.PartyAddress2.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Line>" + sReturn + "</cbc:Line>")
                        End If

                        builder.Append("</cac:AddressLine>")

                        ' The locality fields use the same order and the same non-blank rule as
                        ' the exporter and consignee addresses.
                        If Len(objParty.CityName.Trim()) > 0 Then
                            sReturn = objParty.CityName.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:CityName>" + sReturn + "</cbc:CityName>")
                        End If

                        If Len(objParty.CountrySubentityCode.Trim()) > 0 Then
                            sReturn = objParty.CountrySubentityCode.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:CountrySubentityCode>" + sReturn + "</cbc:CountrySubentityCode>")
                        End If

                        If Len(objParty.CountrySubentity.Trim()) > 0 Then
                            sReturn = objParty.CountrySubentity.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:CountrySubentity>" + sReturn + "</cbc:CountrySubentity>")
                        End If

                        If Len(objParty.PostalZone.Trim()) > 0 Then
                            sReturn = objParty.PostalZone.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:PostalZone>" + sReturn + "</cbc:PostalZone>")
                        End If

                        If Len(objParty.CountryCode.Trim()) > 0 Then
                            sReturn = objParty.CountryCode.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:CountryCode>" + sReturn + "</cbc:CountryCode>")
                        End If

                        ' Address is closed unconditionally, matching the unconditional opening
                        ' tag at the start of this address block.
                        builder.Append("</cac:Address>")
                    End If

                    builder.Append("</cac:EndUserParty>")
                End If

                objParty = Nothing
            End If


            'ManufacturerParty
            If (strCode <> "tnp") Then
                ' Together with the enclosing test, Manufacturer is written only for out and coo.
                objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "MF")
                If Len(objParty.PartyCRNumber.Trim()) > 0 Or Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
                Or Len(objParty.PartyName3.Trim()) > 0 Or Len(objParty.PartyAddress1.Trim()) > 0 Or Len(objParty.PartyAddress2.Trim()) > 0 _
                Or Len(objParty.PartyAddress3.Trim()) > 0 Then
                    builder.Append("<cac:ManufacturerParty>")

                    ' Manufacturer mirrors the Exporter layout: the ID and names inside
                    ' PartyDetail, then the address as a sibling.
                    If Len(objParty.PartyCRNumber.Trim()) > 0 Or Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
                    Or Len(objParty.PartyName3.Trim()) > 0 Then
                        builder.Append("<cac:PartyDetail>")

                        If (Len(objParty.PartyCRNumber.Trim()) > 0) Then
                            sReturn = objParty.PartyCRNumber.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cac:PartyIdentification><cbc:ID>" + sReturn + "</cbc:ID></cac:PartyIdentification>")
                        End If

                        If Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
                        Or Len(objParty.PartyName3.Trim()) > 0 Then
                            builder.Append("<cac:PartyName>")

                            If Len(objParty.PartyName1.Trim()) > 0 Then
                                sReturn = objParty.PartyName1
                                sReturn = sReturn.Replace("&", "&amp;")
                                sReturn = sReturn.Replace("""", "&quot;")
                                sReturn = sReturn.Replace("'", "&apos;")
                                sReturn = sReturn.Replace("<", "&lt;")
                                sReturn = sReturn.Replace(">", "&gt;")
                                sReturn = sReturn.Trim()
                                builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                            End If

                            If Len(objParty.PartyName2.Trim()) > 0 Then
                                sReturn = objParty.PartyName2
                                sReturn = sReturn.Replace("&", "&amp;")
                                sReturn = sReturn.Replace("""", "&quot;")
                                sReturn = sReturn.Replace("'", "&apos;")
                                sReturn = sReturn.Replace("<", "&lt;")
                                sReturn = sReturn.Replace(">", "&gt;")
                                sReturn = sReturn.Trim()
                                builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                            End If

                            builder.Append("</cac:PartyName>")
                        End If

                        builder.Append("</cac:PartyDetail>")
                    End If

                    If Len(objParty.PartyAddress1.Trim()) > 0 Or Len(objParty.PartyAddress2.Trim()) > 0 _
                    Or Len(objParty.PartyAddress3.Trim()) > 0 Then
                        ' Unlike Exporter and Consignee, the manufacturer always gets an Address
                        ' wrapper, even for coo.
                        builder.Append("<cac:Address>")
                        builder.Append("<cac:AddressLine>")

                        ' There is no third address line here for any code, although PartyAddress3
                        ' can open both ManufacturerParty and Address.
                        If Len(objParty.PartyAddress1.Trim()) > 0 Then
                            sReturn = objParty.PartyAddress1.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Line>" + sReturn + "</cbc:Line>")
                        End If

                        If Len(objParty.PartyAddress2.Trim()) > 0 Then
                            sReturn = objParty.PartyAddress2.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Line>" + sReturn + "</cbc:Line>")
                        End If

                        builder.Append("</cac:AddressLine>")

                        If Len(objParty.CityName.Trim()) > 0 Then
                            sReturn = objParty.CityName.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:CityName>" + sReturn + "</cbc:CityName>")
                        End If

                        If Len(objParty.CountrySubentityCode.Trim()) > 0 Then
                            sReturn = objParty.CountrySubentityCode.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:CountrySubentityCode>" + sReturn + "</cbc:CountrySubentityCode>")
                        End If

                        If Len(objParty.CountrySubentity.Trim()) > 0 Then
                            sReturn = objParty.CountrySubentity.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:CountrySubentity>" + sReturn + "</cbc:CountrySubentity>")
                        End If

                        If Len(objParty.PostalZone.Trim()) > 0 Then
                            sReturn = objParty.PostalZone.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:PostalZone>" + sReturn + "</cbc:PostalZone>")
                        End If

                        If Len(objParty.CountryCode.Trim()) > 0 Then
                            sReturn = objParty.CountryCode.Trim()
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:CountryCode>" + sReturn + "</cbc:CountryCode>")
                        End If

                        builder.Append("</cac:Address>")
                    End If


                    ' Closing inside the content test means an empty manufacturer adds no element
                    ' at all.
                    builder.Append("</cac:ManufacturerParty>")
                End If
                objParty = Nothing
            End If

            'HandlingAgentParty
            If strCode <> "out" And strCode <> "coo" Then
                ' Combined with the enclosing test, which already excludes ipt and inp,
                ' HandlingAgent is written only for tnp.
                objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "AH")
                If Len(objParty.PartyCRNumber.Trim()) > 0 Or Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
                Or Len(objParty.PartyName3.Trim()) > 0 Then
                    ' HandlingAgent uses the flat agent layout: PartyIdentification and PartyName
                    ' directly inside the element, with no PartyDetail or address.
                    builder.Append("<cac:HandlingAgentParty>")

                    If (Len(objParty.PartyCRNumber.Trim()) > 0) Then
                        sReturn = objParty.PartyCRNumber.Trim()
                        sReturn = sReturn.Replace("&", "&amp;")
                        sReturn = sReturn.Replace("""", "&quot;")
                        sReturn = sReturn.Replace("'", "&apos;")
                        sReturn = sReturn.Replace("<", "&lt;")
                        sReturn = sReturn.Replace(">", "&gt;")
                        sReturn = sReturn.Trim()
                        builder.Append("<cac:PartyIdentification><cbc:ID>" + sReturn + "</cbc:ID></cac:PartyIdentification>")
                    End If

                    If Len(objParty.PartyName1.Trim()) > 0 Or Len(objParty.PartyName2.Trim()) > 0 _
                    Or Len(objParty.PartyName3.Trim()) > 0 Then
                        builder.Append("<cac:PartyName>")

                        If Len(objParty.PartyName1.Trim()) > 0 Then
                            sReturn = objParty.PartyName1
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                        End If

                        If Len(objParty.PartyName2.Trim()) > 0 Then
                            sReturn = objParty.PartyName2
                            sReturn = sReturn.Replace("&", "&amp;")
                            sReturn = sReturn.Replace("""", "&quot;")
                            sReturn = sReturn.Replace("'", "&apos;")
                            sReturn = sReturn.Replace("<", "&lt;")
                            sReturn = sReturn.Replace(">", "&gt;")
                            sReturn = sReturn.Trim()
                            builder.Append("<cbc:Name>" + sReturn + "</cbc:Name>")
                        End If

                        builder.Append("</cac:PartyName>")
                    End If

                    builder.Append("</cac:HandlingAgentParty>")
                End If
                objParty = Nothing
            End If
        End If

        ' The closing root tag reuses the lower-cased strCode, so it always matches the opening
        ' tag written at the start.
        builder.Append("</" + strCode + ":Party>")

        Return builder.ToString()

    End Function

    ''' <summary>
    ''' Writes a fixed, flat layout for reporting. All twelve parties appear for every message kind,
    ''' in the same order as WriteParty, and each listed field is written even when blank. Name and
    ''' address parts use numbered tags such as Name1, Name2, Line1 and Line2 instead of repeated
    ''' Name and Line elements. IDs go directly in cbc:ID without PartyIdentification. Each GetItem
    ''' result is used without a Nothing check, so a Party with non-Nothing string fields must exist
    ''' for all twelve keys.
    ''' </summary>
    Public Shared Function WritePartyReport(ByVal objParties As TradEPermit.UC.Parties, ByVal objHeader As TradEPermit.UC.Header) As String
        Dim iLen As Integer = 0
        Dim objParty As New TradEPermit.UC.Party
        Dim builder As New System.Text.StringBuilder()
        Dim sTemp As String
        Dim sMain As String = ""
        Dim sSub As String = ""

        ' The root element has no prefix, unlike the code-prefixed root in WriteParty. The
        ' children still use cac: and cbc: without any namespace declaration.
        builder.Append("<Party>")

        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "DT")

        builder.Append("<cac:DeclarantParty>")

        ' The IC number is escaped before it is split, so the split below works on the escaped
        ' text.
        sTemp = objParty.ICNumber
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        ' For a blank IC number the split is skipped: sSub keeps its initial empty value and sTemp
        ' trims to nothing, so an empty CodeValue is written.
        If Len(sTemp.Trim()) <> 0 Then
            ' The split uses the untrimmed string. For example, "S1234567D" gives sMain "S1234567"
            ' and sSub "D". If the value ends with a space, that space becomes sSub and trims to
            ' empty, and the real last character is masked along with the rest.
            sMain = Trim(sTemp.Substring(0, sTemp.Length - 1))
            sSub = Trim(sTemp.Substring(sTemp.Length - 1, 1))
            ' Masking keeps the last four digits of sMain and turns every other character into
            ' "X". For example, "S1234567" becomes "XXXX4567", and the CodeValue is "XXXX4567D".
            ' The final character kept in sSub is never masked.
            sTemp = ExtractLastFourDigitCodeValue(sMain)
        End If
        ' sSub is appended after the masked part, so the CodeValue keeps the original length minus
        ' any trimmed spaces.
        builder.Append("<cbc:CodeValue>" & Trim(sTemp) + Trim(sSub) & "</cbc:CodeValue>")

        sTemp = objParty.Name1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        ' Name1 is written unconditionally. Name2, Name3 and any masking are not used for the
        ' declarant here.
        builder.Append("<cbc:Name1>" & Trim(sTemp) & "</cbc:Name1>")

        sTemp = objParty.TelephoneNumber
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Telephone>" & Trim(sTemp) & "</cbc:Telephone>")

        builder.Append("</cac:DeclarantParty>")

        objParty = Nothing

        'DeclaringAgentParty
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "AE")

        builder.Append("<cac:DeclaringAgentParty>")

        sTemp = objParty.PartyCRNumber
        ' Trimming between the escape steps gives the same text as trimming at the end, because
        ' the later replacements add no spaces.
        sTemp = sTemp.Replace("&", "&amp;").Trim()
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        ' The ID is written flat inside the party element, with no PartyIdentification wrapper.
        ' The same holds for every ID in this method.
        builder.Append("<cbc:ID>" & Trim(sTemp) & "</cbc:ID>")

        sTemp = objParty.PartyName1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        ' The name tags are numbered, so a report reader can pick Name1 and Name2 by tag instead
        ' of by position as in WriteParty.
        builder.Append("<cbc:Name1>" & Trim(sTemp) & "</cbc:Name1>")

        sTemp = objParty.PartyName2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name2>" & Trim(sTemp) & "</cbc:Name2>")

        builder.Append("</cac:DeclaringAgentParty>")

        objParty = Nothing

        ' FreightForwarder is written with the same three elements as DeclaringAgent.
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "FW")
        builder.Append("<cac:FreightForwarderParty>")

        sTemp = objParty.PartyCRNumber
        sTemp = sTemp.Replace("&", "&amp;").Trim()
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:ID>" & Trim(sTemp) & "</cbc:ID>")

        sTemp = objParty.PartyName1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name1>" & Trim(sTemp) & "</cbc:Name1>")

        sTemp = objParty.PartyName2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name2>" & Trim(sTemp) & "</cbc:Name2>")

        builder.Append("</cac:FreightForwarderParty>")
        objParty = Nothing

        ' Written for every call, including parties that WriteParty would skip for coo. A Party
        ' for the "CG" key must therefore exist even for those declarations.
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "CG")
        builder.Append("<cac:InwardCarrierAgentParty>")

        sTemp = objParty.PartyCRNumber
        sTemp = sTemp.Replace("&", "&amp;").Trim()
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:ID>" & Trim(sTemp) & "</cbc:ID>")

        sTemp = objParty.PartyName1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name1>" & Trim(sTemp) & "</cbc:Name1>")

        sTemp = objParty.PartyName2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name2>" & Trim(sTemp) & "</cbc:Name2>")

        builder.Append("</cac:InwardCarrierAgentParty>")
        objParty = Nothing

        ' Importer follows the same ID, Name1, Name2 layout as the agent sections.
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "IM")
        builder.Append("<cac:ImporterParty>")

        sTemp = objParty.PartyCRNumber
        sTemp = sTemp.Replace("&", "&amp;").Trim()
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:ID>" & Trim(sTemp) & "</cbc:ID>")

        sTemp = objParty.PartyName1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name1>" & Trim(sTemp) & "</cbc:Name1>")

        sTemp = objParty.PartyName2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name2>" & Trim(sTemp) & "</cbc:Name2>")

        builder.Append("</cac:ImporterParty>")
        objParty = Nothing

        ' OutwardCarrierAgent is written here even though WriteParty omits it for ipt.
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "CA")
        builder.Append("<cac:OutwardCarrierAgentParty>")

        sTemp = objParty.PartyCRNumber
        sTemp = sTemp.Replace("&", "&amp;").Trim()
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:ID>" & Trim(sTemp) & "</cbc:ID>")

        sTemp = objParty.PartyName1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name1>" & Trim(sTemp) & "</cbc:Name1>")

        sTemp = objParty.PartyName2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name2>" & Trim(sTemp) & "</cbc:Name2>")

        builder.Append("</cac:OutwardCarrierAgentParty>")
        objParty = Nothing


        'Exporter
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "EX")
        ' Exporter gets the fullest layout in the report: ID, two names, all three address lines
        ' and every locality field, each always present.
        builder.Append("<cac:ExporterParty>")

        sTemp = objParty.PartyCRNumber
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:ID>" & Trim(sTemp) & "</cbc:ID>")

        sTemp = objParty.PartyName1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name1>" & Trim(sTemp) & "</cbc:Name1>")

        sTemp = objParty.PartyName2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name2>" & Trim(sTemp) & "</cbc:Name2>")

        sTemp = objParty.PartyAddress1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        ' Address lines use numbered tags directly in the party element. There is no Address or
        ' AddressLine wrapper in the report, whatever the code.
        builder.Append("<cbc:Line1>" & Trim(sTemp) & "</cbc:Line1>")

        sTemp = objParty.PartyAddress2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Line2>" & Trim(sTemp) & "</cbc:Line2>")

        sTemp = objParty.PartyAddress3
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        ' Line3 is written for the exporter and consignee only. The end user and manufacturer
        ' sections below stop at Line2.
        builder.Append("<cbc:Line3>" & Trim(sTemp) & "</cbc:Line3>")

        sTemp = objParty.CityName
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CityName>" & Trim(sTemp) & "</cbc:CityName>")

        sTemp = objParty.CountrySubentityCode
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CountrySubentityCode>" & Trim(sTemp) & "</cbc:CountrySubentityCode>")

        sTemp = objParty.CountrySubentity
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CountrySubentity>" & Trim(sTemp) & "</cbc:CountrySubentity>")

        sTemp = objParty.PostalZone
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:PostalZone>" & Trim(sTemp) & "</cbc:PostalZone>")

        sTemp = objParty.CountryCode
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CountryCode>" & Trim(sTemp) & "</cbc:CountryCode>")

        builder.Append("</cac:ExporterParty>")
        objParty = Nothing

        'ConsigneeParty
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "CN")
        ' Consignee has no ID element, matching WriteParty, which never writes a consignee CR
        ' number either.
        builder.Append("<cac:ConsigneeParty>")

        sTemp = objParty.PartyName1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name1>" & Trim(sTemp) & "</cbc:Name1>")

        sTemp = objParty.PartyName2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name2>" & Trim(sTemp) & "</cbc:Name2>")

        sTemp = objParty.PartyAddress1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Line1>" & Trim(sTemp) & "</cbc:Line1>")

        sTemp = objParty.PartyAddress2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Line2>" & Trim(sTemp) & "</cbc:Line2>")

        sTemp = objParty.PartyAddress3
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Line3>" & Trim(sTemp) & "</cbc:Line3>")

        sTemp = objParty.CityName
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CityName>" & Trim(sTemp) & "</cbc:CityName>")

        sTemp = objParty.CountrySubentityCode
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CountrySubentityCode>" & Trim(sTemp) & "</cbc:CountrySubentityCode>")

        sTemp = objParty.CountrySubentity
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CountrySubentity>" & Trim(sTemp) & "</cbc:CountrySubentity>")

        sTemp = objParty.PostalZone
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:PostalZone>" & Trim(sTemp) & "</cbc:PostalZone>")

        sTemp = objParty.CountryCode
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CountryCode>" & Trim(sTemp) & "</cbc:CountryCode>")

        builder.Append("</cac:ConsigneeParty>")
        objParty = Nothing

        ' ClaimantParty
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "CC")
        ' Claimant combines the company fields and the personal fields in one flat element.
        builder.Append("<cac:ClaimantParty>")

        sTemp = objParty.PartyCRNumber
        sTemp = sTemp.Replace("&", "&amp;").Trim()
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:ID>" & Trim(sTemp) & "</cbc:ID>")

        sTemp = objParty.PartyName1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        ' The party names use Namep1 and Namep2. This keeps the tag Name1 free for the claimant's
        ' personal Name1 written below, so the two never share a tag.
        builder.Append("<cbc:Namep1>" & Trim(sTemp) & "</cbc:Namep1>")

        sTemp = objParty.PartyName2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Namep2>" & Trim(sTemp) & "</cbc:Namep2>")

        sTemp = objParty.ICNumber
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        ' The claimant's IC number is written in full. Only the declarant's IC number is masked in
        ' this report.
        builder.Append("<cbc:CodeValue>" & Trim(sTemp) & "</cbc:CodeValue>")

        sTemp = objParty.Name1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name1>" & Trim(sTemp) & "</cbc:Name1>")

        builder.Append("</cac:ClaimantParty>")
        objParty = Nothing

        'EndUserParty
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "UC")
        ' EndUser has no ID element and no Line3, like its section in WriteParty.
        builder.Append("<cac:EndUserParty>")

        sTemp = objParty.PartyName1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name1>" & Trim(sTemp) & "</cbc:Name1>")

        sTemp = objParty.PartyName2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name2>" & Trim(sTemp) & "</cbc:Name2>")

        sTemp = objParty.PartyAddress1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Line1>" & Trim(sTemp) & "</cbc:Line1>")

        sTemp = objParty.PartyAddress2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Line2>" & Trim(sTemp) & "</cbc:Line2>")

        sTemp = objParty.CityName
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CityName>" & Trim(sTemp) & "</cbc:CityName>")

        sTemp = objParty.CountrySubentityCode
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CountrySubentityCode>" & Trim(sTemp) & "</cbc:CountrySubentityCode>")

        sTemp = objParty.CountrySubentity
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CountrySubentity>" & Trim(sTemp) & "</cbc:CountrySubentity>")

        sTemp = objParty.PostalZone
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:PostalZone>" & Trim(sTemp) & "</cbc:PostalZone>")

        sTemp = objParty.CountryCode
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CountryCode>" & Trim(sTemp) & "</cbc:CountryCode>")


        builder.Append("</cac:EndUserParty>")
        objParty = Nothing

        'ManufacturerParty
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "MF")
        ' Manufacturer carries an ID, two names, two address lines and the locality fields. There
        ' is no Line3.
        builder.Append("<cac:ManufacturerParty>")

        sTemp = objParty.PartyCRNumber
        sTemp = sTemp.Replace("&", "&amp;").Trim()
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:ID>" & Trim(sTemp) & "</cbc:ID>")

        sTemp = objParty.PartyName1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name1>" & Trim(sTemp) & "</cbc:Name1>")

        sTemp = objParty.PartyName2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name2>" & Trim(sTemp) & "</cbc:Name2>")

        sTemp = objParty.PartyAddress1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Line1>" & Trim(sTemp) & "</cbc:Line1>")

        sTemp = objParty.PartyAddress2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Line2>" & Trim(sTemp) & "</cbc:Line2>")

        sTemp = objParty.CityName
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CityName>" & Trim(sTemp) & "</cbc:CityName>")

        sTemp = objParty.CountrySubentityCode
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CountrySubentityCode>" & Trim(sTemp) & "</cbc:CountrySubentityCode>")

        sTemp = objParty.CountrySubentity
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CountrySubentity>" & Trim(sTemp) & "</cbc:CountrySubentity>")

        sTemp = objParty.PostalZone
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:PostalZone>" & Trim(sTemp) & "</cbc:PostalZone>")

        sTemp = objParty.CountryCode
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:CountryCode>" & Trim(sTemp) & "</cbc:CountryCode>")

        builder.Append("</cac:ManufacturerParty>")
        objParty = Nothing


        'HandlingAgentParty
        objParty = objParties.GetItem(objHeader.JobNumber & objHeader.CRNumber & objHeader.UserID & "AH")
        ' HandlingAgent follows the agent layout: ID plus two names, with no address.
        builder.Append("<cac:HandlingAgentParty>")

        sTemp = objParty.PartyCRNumber
        sTemp = sTemp.Replace("&", "&amp;").Trim()
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:ID>" & Trim(sTemp) & "</cbc:ID>")

        sTemp = objParty.PartyName1
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name1>" & Trim(sTemp) & "</cbc:Name1>")

        sTemp = objParty.PartyName2
        sTemp = sTemp.Replace("&", "&amp;")
        sTemp = sTemp.Replace("""", "&quot;")
        sTemp = sTemp.Replace("'", "&apos;")
        sTemp = sTemp.Replace("<", "&lt;")
        sTemp = sTemp.Replace(">", "&gt;")
        builder.Append("<cbc:Name2>" & Trim(sTemp) & "</cbc:Name2>")

        builder.Append("</cac:HandlingAgentParty>")

        objParty = Nothing

        ' Closes the unprefixed root opened at the start of this method. Every child element above
        ' was opened and closed in pairs, so the fragment is balanced.
        builder.Append("</Party>")

        Return builder.ToString()

    End Function

    ''' <summary>
    ''' Scans sText from its last character back to its first and keeps only the four rightmost
    ''' digits, replacing every other character with "X" so the length is unchanged. A digit here is
    ''' any single character that IsNumeric accepts. For example, "AB12345" gives 5, 4, 3 and 2
    ''' kept, then 1, B and A masked, returning "XXX2345". Non-digits after the last digit are
    ''' masked too, so "123456Z" returns "XX3456X". An empty string, or Nothing, since VB's Len
    ''' treats Nothing as zero, returns an empty string.
    ''' </summary>
    Public Shared Function ExtractLastFourDigitCodeValue(ByVal sText As String) As String
        Dim iCount As Integer
        Dim iLen As Integer
        Dim i As Integer
        Dim s As String
        Dim sRev As String = String.Empty
        Dim sTemp As String
        iLen = Len(sText)
        ' Walking backward lets iCount count digits from the right, so the first four digits met
        ' are the ones kept.
        For i = iLen To 1 Step -1
            ' Mid is 1-based, which is why the loop runs from iLen down to 1 rather than from iLen
            ' - 1 to 0.
            s = Mid(sText, i, 1)
            If IsNumeric(s) Then
                ' iCount starts at zero as an Integer local, so it counts only the digits seen so
                ' far in this call.
                iCount = iCount + 1
                If iCount > 4 Then
                    ' s is a single character, so replacing its first character with "X" turns the
                    ' whole of s into "X". A fifth or later digit from the right is masked this
                    ' way.
                    sTemp = Replace(s, Left(s, 1), "X", 1, 1)
                Else
                    sTemp = Mid(sText, i, 1)
                    If IsNumeric(sTemp) Then
                        If CDbl(sTemp) < 0 Then Exit For
                    End If
                End If
            Else
                ' Letters, spaces and punctuation are masked whatever their position, including
                ' those to the right of the kept digits.
                sTemp = Replace(s, Left(s, 1), "X", 1, 1)
            End If
            ' Each new character is put in front of what has been built so far, which restores the
            ' original left-to-right order while scanning backward.
            sRev = sTemp & sRev
        Next
        ' The result has one character for each input character, so a caller can line it up with
        ' the unmasked text.
        ExtractLastFourDigitCodeValue = sRev
    End Function

End Class
