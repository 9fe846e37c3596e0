' Builds XML header fragments by string concatenation into a StringBuilder, using a Header object,
' its remarks and, in two of the four methods, its customs procedure codes. WriteHeader and
' WriteHeader01 produce the submission form. Its outer element carries the caller's prefix,
' optional fields are written only when they have text, and remarks are grouped five to an
' element, or written as certificate lines when the message type starts with COO.
' WriteHeaderReport and WriteHeaderReport01 produce an unprefixed report form that writes every
' field. That form turns the message type into a readable title, looks up the declaration type
' description in XML files under the application folder, and queries the configured database for
' the declaring company's three name lines. All four functions are Shared and keep only local
' state, so they need no call order.
Imports TradEPermit.UC
Imports System
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Windows.Forms
Imports CalnoRix.Utilities
Imports TradEPermit

''' <summary>
''' Holds only Shared functions. Each call builds its output from its arguments and from the files
''' and database it reads, and keeps no fields between calls.
''' </summary>
Public Class HeaderXML


  ''' <summary>
  ''' Returns the submission header fragment. strCode must be exactly one of the five lower-case
  ''' prefixes checked below, and it becomes the prefix of the outer element, so "ipt" yields
  ''' &lt;ipt:Header&gt;...&lt;/ipt:Header&gt;. The cbc and cac prefixes used inside are not
  ''' declared here, so the result is only well-formed XML once it is placed inside an element that
  ''' declares all three prefixes.
  ''' </summary>
  Public Overloads Shared Function WriteHeader(ByVal objHeader As Header, ByVal objHeaderRemarksS As HeaderRemarksS,
                                               ByVal objHeaderCustomsProcedureCodes As HeaderCustomsProcedureCodes,
                                                ByVal strCode As String) As String
    ' Counts the remark slots used. It decides when the Remarks or
    ' CertificateAdditionalInformation groups open and close, and it is reset to 0 after the
    ' Remarks loop.
    Dim varCount As Integer
    Dim openFlag As Boolean
    Dim closeFlag As Boolean
    ' The whole fragment is built in this one StringBuilder by appending an opening tag, escaped
    ' text and a closing tag. No XML API checks the result, so the balance of elements depends
    ' only on the order of the appends below.
    Dim strOutput As New StringBuilder
    Dim strTemp As String
    ' Created only when procedure codes are written. It supplies the two prefixes that are joined
    ' in front of each additional procedure code.
    Dim objClord As CalnoRixData
    Dim DeclarationType As String
    Dim strMessageType As String
    varCount = 0

    ' The comparison is case-sensitive, so "IPT" or "Ipt" raises the exception before any output
    ' is built.
    If strCode <> "ipt" And strCode <> "inp" And strCode <> "out" And strCode <> "tnp" And strCode <> "coo" Then
      Throw New Exception("strCode should be in ipt, inp, out, tnp, coo")
    End If

    'Write Header
    strOutput.Append("<" & strCode & ":Header>")

    ' Len returns 0 for Nothing as well as for an empty string, so these checks also skip fields
    ' that were never set. A field that holds only spaces still passes and is written.
    If Len(objHeader.MessageReference) > 0 Then
      strTemp = objHeader.MessageReference
      ' The ampersand must be replaced first. Replacing it after the other four would turn each
      ' "&lt;", "&gt;", "&quot;" and "&apos;" already produced into "&amp;lt;" and so on. The same
      ' five replacements, in this order, are repeated for every text value in this file.
      strTemp = strTemp.Replace("&", "&amp;")
      strTemp = strTemp.Replace("""", "&quot;")
      strTemp = strTemp.Replace("'", "&apos;")
      strTemp = strTemp.Replace("<", "&lt;")
      strTemp = strTemp.Replace(">", "&gt;")
      strOutput.Append("<cbc:MessageReference>" & strTemp & "</cbc:MessageReference>")
    End If

    ' The UniqueReferenceNumber group is written when any one of its three parts has text. Each
    ' part inside is again written only if it has text, so the group can hold one, two or three
    ' children.
    If Len(objHeader.UCRID) > 0 Or Len(objHeader.UCRDate) > 0 Or Len(objHeader.UCRSequence) > 0 Then
      strOutput.Append("<cac:UniqueReferenceNumber>")

      If Len(objHeader.UCRID) > 0 Then
        strTemp = objHeader.UCRID
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strOutput.Append("<cbc:ID>" & strTemp & "</cbc:ID>")
      End If

      If Len(objHeader.UCRDate) > 0 Then
        strTemp = objHeader.UCRDate
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strOutput.Append("<cbc:Date>" & strTemp & "</cbc:Date>")
      End If

      If Len(objHeader.UCRSequence) > 0 Then
        strTemp = objHeader.UCRSequence
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        ' CInt converts the escaped text, and Format pads the number to at least four digits: "7"
        ' gives "0007" and "123" gives "0123", while "12345" stays "12345". Text that CInt cannot
        ' convert, such as "7A", raises an exception, and no fragment is returned.
        strOutput.Append("<cbc:SequenceNumeric>" & Format(CInt(strTemp), "0000") & "</cbc:SequenceNumeric>")
      End If

      strOutput.Append("</cac:UniqueReferenceNumber>")
    End If

    ' DeclarantID and IssuingAuthorityID are alternatives. When DeclarantID has text only
    ' DeclarantID is written, and IssuingAuthorityID is used only when DeclarantID is empty.
    If Len(objHeader.DeclarantID) > 0 Or Len(objHeader.IssuingAuthorityID) > 0 Then
      If Len(objHeader.DeclarantID) > 0 Then
        strTemp = objHeader.DeclarantID
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strOutput.Append("<cbc:DeclarantID>" & strTemp & "</cbc:DeclarantID>")
      Else
        strTemp = objHeader.IssuingAuthorityID
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strOutput.Append("<cbc:IssuingAuthorityID>" & strTemp & "</cbc:IssuingAuthorityID>")
      End If
    End If

    ' The whole message type goes out as CommonAccessReference. The later steps look only at its
    ' first three characters.
    If Len(objHeader.MessageType) > 0 Then
      strTemp = objHeader.MessageType
      strTemp = strTemp.Replace("&", "&amp;")
      strTemp = strTemp.Replace("""", "&quot;")
      strTemp = strTemp.Replace("'", "&apos;")
      strTemp = strTemp.Replace("<", "&lt;")
      strTemp = strTemp.Replace(">", "&gt;")
      strOutput.Append("<cbc:CommonAccessReference>" & strTemp & "</cbc:CommonAccessReference>")
    End If

    ' The same either-or rule applies here: DeclarationType takes precedence over ApplicationType,
    ' and only one of the two elements is written.
    If Len(objHeader.DeclarationType) > 0 Or Len(objHeader.ApplicationType) > 0 Then


      If Len(objHeader.DeclarationType) > 0 Then
        strTemp = objHeader.DeclarationType
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strOutput.Append("<cbc:DeclarationType>" & strTemp & "</cbc:DeclarationType>")
      Else
        strTemp = objHeader.ApplicationType
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strOutput.Append("<cbc:ApplicationType>" & strTemp & "</cbc:ApplicationType>")
      End If
    End If

    ' This element is always written. CStr of a Boolean gives "True" or "False", and ToLower turns
    ' these into the XML boolean forms "true" and "false".
    strOutput.Append("<cbc:DeclarationIndicator>" & CStr(objHeader.DeclarationIndicator).ToLower & "</cbc:DeclarationIndicator>")


    If Len(objHeader.PreviousPermitNumber) > 0 Then
      strTemp = objHeader.PreviousPermitNumber
      strTemp = strTemp.Replace("&", "&amp;")
      strTemp = strTemp.Replace("""", "&quot;")
      strTemp = strTemp.Replace("'", "&apos;")
      strTemp = strTemp.Replace("<", "&lt;")
      strTemp = strTemp.Replace(">", "&gt;")
      ' Trim runs after escaping, so leading and trailing spaces are dropped from the written
      ' value. The Len check above still lets a value made only of spaces through, and that value
      ' is written as an empty element.
      strTemp = strTemp.Trim
      strOutput.Append("<cbc:PreviousPermitNumber>" & strTemp & "</cbc:PreviousPermitNumber>")
    End If

    'Remarks 
    If Mid(objHeader.MessageType, 1, 3) <> "COO" Then

      ' Mid takes the first three characters of the message type. Any type that does not start
      ' with "COO" takes this branch, which writes the remarks as Remarks/FreeText and then the
      ' recipient and guarantee fields. The COO branch below writes neither of those fields.
      Dim i As Integer = 0
      Dim inserted As Boolean = False
      Dim insertedClosed As Boolean = False

      ' Remarks are placed in slots numbered by varCount, five slots to a <cac:Remarks> group.
      ' Only the first 26 non-blank remarks get a slot, and later ones are ignored. A blank remark
      ' writes nothing and uses no slot, so the grouping follows the count of non-blank remarks.
      For Each objHeaderRemarks As HeaderRemarks In objHeaderRemarksS
        If varCount < 26 Then
          ' A remark counts only if its text is not blank after trimming. A blank remark leaves
          ' varCount unchanged, so the next non-blank remark takes the same slot.
          If (Not objHeaderRemarks Is Nothing) And (Not objHeaderRemarks.Remarks.Trim.Equals("")) Then
            i = varCount Mod 5
            ' A group opens at slot 0, 5, 10, 15, 20 or 25. Opening a group sets inserted, which
            ' the check after the loop relies on.
            If varCount Mod 5 = 0 Or varCount = 0 Then
              strOutput.Append("<cac:Remarks>")
              inserted = True
            End If
            strTemp = objHeaderRemarks.Remarks
            strTemp = strTemp.Replace("&", "&amp;")
            strTemp = strTemp.Replace("""", "&quot;")
            strTemp = strTemp.Replace("'", "&apos;")
            strTemp = strTemp.Replace("<", "&lt;")
            strTemp = strTemp.Replace(">", "&gt;")
            ' Trim runs after escaping, so the FreeText holds the remark without leading or
            ' trailing spaces.
            strTemp = strTemp.Trim()
            If Len(strTemp.Trim()) <> 0 Then
              strOutput.Append("<cbc:FreeText>" & strTemp & "</cbc:FreeText>")
            End If

            ' A group closes here at the last slot of the group (4, 9, 14, 19 or 24).
            If varCount = 4 Or varCount = 9 Or varCount = 14 Or varCount = 19 Or varCount = 24 Then
              strOutput.Append("</cac:Remarks>")
              insertedClosed = True
            End If
            varCount = varCount + 1
          End If
        End If
      Next
      ' After the loop varCount holds the number of slots used. When it is 5, 10, 15, 20 or 25, the
      ' last group was already closed inside the loop. Otherwise one closing tag is added.
      ' Example: seven non-blank remarks open a group at slot 0, close it at slot 4, open another
      ' at slot 5 and leave varCount at 7, so this adds the second closing tag.
      If inserted = True Then
        If varCount = 5 Or varCount = 10 Or varCount = 15 Or varCount = 20 Or varCount = 25 Then
        Else
          strOutput.Append("</cac:Remarks>")
        End If
      End If
      ' The COO loop below runs only when this branch did not, so it starts from 0 in either case.
      varCount = 0

      ' Up to three AdditionalRecipientID elements are written, all with the same element name, in
      ' the order 1, 2, 3. An empty field is skipped, so the written elements do not show which
      ' numbered field each came from.
      If Len(objHeader.AdditionalRecipientID1) > 0 Then
        strTemp = objHeader.AdditionalRecipientID1
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strTemp = strTemp.Trim
        strOutput.Append("<cbc:AdditionalRecipientID>" & strTemp & "</cbc:AdditionalRecipientID>")
      End If

      If Len(objHeader.AdditionalRecipientID2) > 0 Then
        strTemp = objHeader.AdditionalRecipientID2
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strTemp = strTemp.Trim
        strOutput.Append("<cbc:AdditionalRecipientID>" & strTemp & "</cbc:AdditionalRecipientID>")
      End If

      If Len(objHeader.AdditionalRecipientID3) > 0 Then
        strTemp = objHeader.AdditionalRecipientID3
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strTemp = strTemp.Trim
        strOutput.Append("<cbc:AdditionalRecipientID>" & strTemp & "</cbc:AdditionalRecipientID>")
      End If

      ' BankerGuaranteeCode is written only for non-COO message types. The COO branch never writes
      ' it or any AdditionalRecipientID.
      If Len(objHeader.BankerGuaranteeCode) > 0 Then
        strTemp = objHeader.BankerGuaranteeCode
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strTemp = strTemp.Trim
        strOutput.Append("<cbc:BankerGuaranteeCode>" & strTemp & "</cbc:BankerGuaranteeCode>")
      End If
    End If

    ' The COO branch writes the same remarks with the same 26-slot limit and the same
    ' five-per-group grouping. Here they become Line elements inside
    ' CertificateAdditionalInformation groups.
    If Mid(objHeader.MessageType, 1, 3) = "COO" Then

      Dim i As Integer = 0
      Dim inserted As Boolean = False
      Dim insertedClosed As Boolean = False

      For Each objHeaderRemarks As HeaderRemarks In objHeaderRemarksS

        If varCount < 26 Then
          ' As in the Remarks loop, a blank remark takes no slot, so the group boundaries follow
          ' the count of non-blank remarks only.
          If (Not objHeaderRemarks Is Nothing) And (Not objHeaderRemarks.Remarks.Trim.Equals("")) Then
            i = varCount Mod 5
            If varCount Mod 5 = 0 Or varCount = 0 Then
              strOutput.Append("<cac:CertificateAdditionalInformation>")
              inserted = True
            End If
            strTemp = objHeaderRemarks.Remarks
            strTemp = strTemp.Replace("&", "&amp;")
            strTemp = strTemp.Replace("""", "&quot;")
            strTemp = strTemp.Replace("'", "&apos;")
            strTemp = strTemp.Replace("<", "&lt;")
            strTemp = strTemp.Replace(">", "&gt;")
            strTemp = strTemp.Trim
            If Len(strTemp.Trim()) <> 0 Then
              strOutput.Append("<cbc:Line>" & strTemp & "</cbc:Line>")
            End If
            If varCount = 4 Or varCount = 9 Or varCount = 14 Or varCount = 19 Or varCount = 24 Then
              strOutput.Append("</cac:CertificateAdditionalInformation>")
              insertedClosed = True
            End If
            varCount = varCount + 1
          End If
        End If
      Next
      ' Same closing rule as for Remarks: no extra closing tag when varCount is 5, 10, 15, 20 or
      ' 25.
      If inserted = True Then
        If varCount = 5 Or varCount = 10 Or varCount = 15 Or varCount = 20 Or varCount = 25 Then
        Else
          strOutput.Append("</cac:CertificateAdditionalInformation>")
        End If
      End If
    End If

    ' Both prefixes start empty. For a message type whose first three characters match none of the
    ' cases below, COO for example, each written CustomsProcedureCode holds only the additional
    ' code itself.
    DeclarationType = ""
    strMessageType = ""
    objClord = New CalnoRixData
    ' When the collection is empty, this block is skipped and no CustomsProcedureCodeInformation
    ' element appears at all.
    If objHeaderCustomsProcedureCodes.Count > 0 Then
      Select Case Mid(objHeader.MessageType, 1, 3)
        Case "IPT"
          ' GetDocTypeRef is called twice: once for the message type prefix against
          ' MessageType.xml, and once for the declaration type against the declaration-type file
          ' for that prefix. The two strings it returns are joined in front of every additional
          ' procedure code in the loop below.
          strMessageType = objClord.GetDocTypeRef(Mid(objHeader.MessageType, 1, 3),
                 CalnoRixRegReader.getXMLDirectory & "MessageType.xml", Nothing, 4)
          DeclarationType = objClord.GetDocTypeRef(objHeader.DeclarationType,
                CalnoRixRegReader.getXMLDirectory & "IPTDeclarationType.xml", Nothing, 2)
        Case "INP"
          strMessageType = objClord.GetDocTypeRef(Mid(objHeader.MessageType, 1, 3),
                CalnoRixRegReader.getXMLDirectory & "MessageType.xml", Nothing, 4)
          DeclarationType = objClord.GetDocTypeRef(objHeader.DeclarationType,
                CalnoRixRegReader.getXMLDirectory & "INPDeclarationType.xml", Nothing, 2)
        Case "TNP"
          strMessageType = objClord.GetDocTypeRef(Mid(objHeader.MessageType, 1, 3),
                CalnoRixRegReader.getXMLDirectory & "MessageType.xml", Nothing, 4)
          DeclarationType = objClord.GetDocTypeRef(objHeader.DeclarationType,
                CalnoRixRegReader.getXMLDirectory & "TNPDeclarationType.xml", Nothing, 2)
        Case "OUT"
          ' For OUT messages, the WithCOIndicator flag changes only the last argument of the
          ' message type lookup, 5 instead of 4. The declaration type lookup is the same either
          ' way.
          If objHeader.WithCOIndicator Then
            strMessageType = objClord.GetDocTypeRef(Mid(objHeader.MessageType, 1, 3),
                   CalnoRixRegReader.getXMLDirectory & "MessageType.xml", Nothing, 5)

          Else
            strMessageType = objClord.GetDocTypeRef(Mid(objHeader.MessageType, 1, 3),
                   CalnoRixRegReader.getXMLDirectory & "MessageType.xml", Nothing, 4)
          End If
          DeclarationType = objClord.GetDocTypeRef(objHeader.DeclarationType,
                CalnoRixRegReader.getXMLDirectory & "OUTDeclarationType.xml", Nothing, 2)
      End Select


      ' One CustomsProcedureCodeInformation element is written for each entry. An entry that has
      ' neither an additional code nor processing codes still gets the element, which is then
      ' empty.
      For Each objHeaderCustomsProcedureCode As HeaderCustomsProcedureCode In objHeaderCustomsProcedureCodes
        strOutput.Append("<cac:CustomsProcedureCodeInformation>")

        If Len(Trim(objHeaderCustomsProcedureCode.AdditionalProcedureCode.Trim)) > 0 Then
          strTemp = objHeaderCustomsProcedureCode.AdditionalProcedureCode
          strTemp = strTemp.Replace("&", "&amp;")
          strTemp = strTemp.Replace("""", "&quot;")
          strTemp = strTemp.Replace("'", "&apos;")
          strTemp = strTemp.Replace("<", "&lt;")
          strTemp = strTemp.Replace(">", "&gt;")
          ' The written value is the message type prefix, then the declaration type prefix, then
          ' the escaped additional code, joined with no separator.
          strOutput.Append("<cbc:CustomsProcedureCode>" & strMessageType & DeclarationType & strTemp & "</cbc:CustomsProcedureCode>")
        End If

        ' The CustomsProcedureCode text itself is not written in this method. A non-blank value
        ' only allows the entry's processing codes to be written.
        If Len(Trim(objHeaderCustomsProcedureCode.CustomsProcedureCode.Trim)) > 0 Then
          If objHeaderCustomsProcedureCode.HeaderCustomsProcessingCodes.Count > 0 Then
            For Each objHeaderCustomsProcessingCode As HeaderCustomsProcessingCode In objHeaderCustomsProcedureCode.HeaderCustomsProcessingCodes
              ' A processing group needs ProcessingCodeOne. An entry whose ProcessingCodeOne is
              ' blank writes nothing, even if codes two or three are set. Codes two and three are
              ' each optional inside a written group.
              If Len(Trim(objHeaderCustomsProcessingCode.ProcessingCodeOne.Trim)) > 0 Then
                strOutput.Append("<cac:CPCProcessingCode>")

                If Len(Trim(objHeaderCustomsProcessingCode.ProcessingCodeOne.Trim)) > 0 Then
                  strTemp = objHeaderCustomsProcessingCode.ProcessingCodeOne
                  strTemp = strTemp.Replace("&", "&amp;")
                  strTemp = strTemp.Replace("""", "&quot;")
                  strTemp = strTemp.Replace("'", "&apos;")
                  strTemp = strTemp.Replace("<", "&lt;")
                  strTemp = strTemp.Replace(">", "&gt;")
                  strOutput.Append("<cbc:ProcessingCodeOne>" & strTemp & "</cbc:ProcessingCodeOne>")
                End If

                If Len(Trim(objHeaderCustomsProcessingCode.ProcessingCodeTwo.Trim)) > 0 Then
                  strTemp = objHeaderCustomsProcessingCode.ProcessingCodeTwo
                  strTemp = strTemp.Replace("&", "&amp;")
                  strTemp = strTemp.Replace("""", "&quot;")
                  strTemp = strTemp.Replace("'", "&apos;")
                  strTemp = strTemp.Replace("<", "&lt;")
                  strTemp = strTemp.Replace(">", "&gt;")
                  strOutput.Append("<cbc:ProcessingCodeTwo>" & strTemp & "</cbc:ProcessingCodeTwo>")
                End If

                If Len(Trim(objHeaderCustomsProcessingCode.ProcessingCodeThree.Trim)) > 0 Then
                  strTemp = objHeaderCustomsProcessingCode.ProcessingCodeThree
                  strTemp = strTemp.Replace("&", "&amp;")
                  strTemp = strTemp.Replace("""", "&quot;")
                  strTemp = strTemp.Replace("'", "&apos;")
                  strTemp = strTemp.Replace("<", "&lt;")
                  strTemp = strTemp.Replace(">", "&gt;")
                  strOutput.Append("<cbc:ProcessingCodeThree>" & strTemp & "</cbc:ProcessingCodeThree>")
                End If

                strOutput.Append("</cac:CPCProcessingCode>")
              End If
            Next
          End If
        End If
        ' This closes the element after every entry and matches the open at the start of the loop,
        ' so opens and closes always pair.
        strOutput.Append("</cac:CustomsProcedureCodeInformation>")

      Next
    End If

    ' Closes the outer element with the same prefix that opened it.
    strOutput.Append("</" & strCode & ":Header>")
    Return strOutput.ToString

  End Function

  ''' <summary>
  ''' Builds the same submission header as WriteHeader, step for step. It takes no procedure codes,
  ''' so it never writes CustomsProcedureCodeInformation. The same strCode check, either-or rules,
  ''' 26-slot remark grouping and COO split apply.
  ''' </summary>
  Public Overloads Shared Function WriteHeader01(ByVal objHeader As Header, ByVal objHeaderRemarksS As HeaderRemarksS,
                                            ByVal strCode As String) As String
    Dim varCount As Integer
    Dim openFlag As Boolean
    Dim closeFlag As Boolean
    Dim strOutput As New StringBuilder
    Dim strTemp As String
    Dim DeclarationType As String
    varCount = 0

    ' This is the same case-sensitive prefix check as in WriteHeader. A wrong code raises the
    ' exception before anything is built.
    If strCode <> "ipt" And strCode <> "inp" And strCode <> "out" And strCode <> "tnp" And strCode <> "coo" Then
      Throw New Exception("strCode should be in ipt, inp, out, tnp, coo")
    End If

    'Write Header
    strOutput.Append("<" & strCode & ":Header>")

    If Len(objHeader.MessageReference) > 0 Then
      strTemp = objHeader.MessageReference
      strTemp = strTemp.Replace("&", "&amp;")
      strTemp = strTemp.Replace("""", "&quot;")
      strTemp = strTemp.Replace("'", "&apos;")
      strTemp = strTemp.Replace("<", "&lt;")
      strTemp = strTemp.Replace(">", "&gt;")
      strOutput.Append("<cbc:MessageReference>" & strTemp & "</cbc:MessageReference>")
    End If

    If Len(objHeader.UCRID) > 0 Or Len(objHeader.UCRDate) > 0 Or Len(objHeader.UCRSequence) > 0 Then
      strOutput.Append("<cac:UniqueReferenceNumber>")

      If Len(objHeader.UCRID) > 0 Then
        strTemp = objHeader.UCRID
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strOutput.Append("<cbc:ID>" & strTemp & "</cbc:ID>")
      End If

      If Len(objHeader.UCRDate) > 0 Then
        strTemp = objHeader.UCRDate
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strOutput.Append("<cbc:Date>" & strTemp & "</cbc:Date>")
      End If

      If Len(objHeader.UCRSequence) > 0 Then
        strTemp = objHeader.UCRSequence
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        ' The padding is the same as in WriteHeader: "42" becomes "0042", and text that CInt
        ' cannot convert raises an exception.
        strOutput.Append("<cbc:SequenceNumeric>" & Format(CInt(strTemp), "0000") & "</cbc:SequenceNumeric>")
      End If

      strOutput.Append("</cac:UniqueReferenceNumber>")
    End If

    ' DeclarantID takes precedence here too. IssuingAuthorityID is written only when DeclarantID
    ' is empty.
    If Len(objHeader.DeclarantID) > 0 Or Len(objHeader.IssuingAuthorityID) > 0 Then
      If Len(objHeader.DeclarantID) > 0 Then
        strTemp = objHeader.DeclarantID
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strOutput.Append("<cbc:DeclarantID>" & strTemp & "</cbc:DeclarantID>")
      Else
        strTemp = objHeader.IssuingAuthorityID
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strOutput.Append("<cbc:IssuingAuthorityID>" & strTemp & "</cbc:IssuingAuthorityID>")
      End If
    End If

    If Len(objHeader.MessageType) > 0 Then
      strTemp = objHeader.MessageType
      strTemp = strTemp.Replace("&", "&amp;")
      strTemp = strTemp.Replace("""", "&quot;")
      strTemp = strTemp.Replace("'", "&apos;")
      strTemp = strTemp.Replace("<", "&lt;")
      strTemp = strTemp.Replace(">", "&gt;")
      strOutput.Append("<cbc:CommonAccessReference>" & strTemp & "</cbc:CommonAccessReference>")
    End If

    If Len(objHeader.DeclarationType) > 0 Or Len(objHeader.ApplicationType) > 0 Then


      If Len(objHeader.DeclarationType) > 0 Then
        strTemp = objHeader.DeclarationType
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strOutput.Append("<cbc:DeclarationType>" & strTemp & "</cbc:DeclarationType>")
      Else
        strTemp = objHeader.ApplicationType
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strOutput.Append("<cbc:ApplicationType>" & strTemp & "</cbc:ApplicationType>")
      End If
    End If

    ' This element is always written, as "true" or "false".
    strOutput.Append("<cbc:DeclarationIndicator>" & CStr(objHeader.DeclarationIndicator).ToLower & "</cbc:DeclarationIndicator>")


    If Len(objHeader.PreviousPermitNumber) > 0 Then
      strTemp = objHeader.PreviousPermitNumber
      strTemp = strTemp.Replace("&", "&amp;")
      strTemp = strTemp.Replace("""", "&quot;")
      strTemp = strTemp.Replace("'", "&apos;")
      strTemp = strTemp.Replace("<", "&lt;")
      strTemp = strTemp.Replace(">", "&gt;")
      strTemp = strTemp.Trim
      strOutput.Append("<cbc:PreviousPermitNumber>" & strTemp & "</cbc:PreviousPermitNumber>")
    End If

    'Remarks 
    If Mid(objHeader.MessageType, 1, 3) <> "COO" Then

      ' Non-COO types get Remarks groups and then the recipient and guarantee fields. COO types
      ' get only the certificate lines below.
      Dim i As Integer = 0
      Dim inserted As Boolean = False
      Dim insertedClosed As Boolean = False

      ' Same slot scheme as in WriteHeader: at most 26 slots, five to a group, and blank remarks
      ' take no slot.
      For Each objHeaderRemarks As HeaderRemarks In objHeaderRemarksS
        If varCount < 26 Then
          If (Not objHeaderRemarks Is Nothing) And (Not objHeaderRemarks.Remarks.Trim.Equals("")) Then
            i = varCount Mod 5
            If varCount Mod 5 = 0 Or varCount = 0 Then
              strOutput.Append("<cac:Remarks>")
              inserted = True
            End If
            strTemp = objHeaderRemarks.Remarks
            strTemp = strTemp.Replace("&", "&amp;")
            strTemp = strTemp.Replace("""", "&quot;")
            strTemp = strTemp.Replace("'", "&apos;")
            strTemp = strTemp.Replace("<", "&lt;")
            strTemp = strTemp.Replace(">", "&gt;")
            strTemp = strTemp.Trim()
            If Len(strTemp.Trim()) <> 0 Then
              strOutput.Append("<cbc:FreeText>" & strTemp & "</cbc:FreeText>")
            End If

            If varCount = 4 Or varCount = 9 Or varCount = 14 Or varCount = 19 Or varCount = 24 Then
              strOutput.Append("</cac:Remarks>")
              insertedClosed = True
            End If
            varCount = varCount + 1
          End If
        End If
      Next
      ' No extra closing tag when varCount is 5, 10, 15, 20 or 25, because the loop already closed the
      ' last group.
      If inserted = True Then
        If varCount = 5 Or varCount = 10 Or varCount = 15 Or varCount = 20 Or varCount = 25 Then
        Else
          strOutput.Append("</cac:Remarks>")
        End If
      End If
      ' Reset before the recipient fields. The COO loop belongs to the other branch, so it also
      ' starts from 0.
      varCount = 0

      If Len(objHeader.AdditionalRecipientID1) > 0 Then
        strTemp = objHeader.AdditionalRecipientID1
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strTemp = strTemp.Trim
        strOutput.Append("<cbc:AdditionalRecipientID>" & strTemp & "</cbc:AdditionalRecipientID>")
      End If

      If Len(objHeader.AdditionalRecipientID2) > 0 Then
        strTemp = objHeader.AdditionalRecipientID2
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strTemp = strTemp.Trim
        strOutput.Append("<cbc:AdditionalRecipientID>" & strTemp & "</cbc:AdditionalRecipientID>")
      End If

      If Len(objHeader.AdditionalRecipientID3) > 0 Then
        strTemp = objHeader.AdditionalRecipientID3
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strTemp = strTemp.Trim
        strOutput.Append("<cbc:AdditionalRecipientID>" & strTemp & "</cbc:AdditionalRecipientID>")
      End If

      If Len(objHeader.BankerGuaranteeCode) > 0 Then
        strTemp = objHeader.BankerGuaranteeCode
        strTemp = strTemp.Replace("&", "&amp;")
        strTemp = strTemp.Replace("""", "&quot;")
        strTemp = strTemp.Replace("'", "&apos;")
        strTemp = strTemp.Replace("<", "&lt;")
        strTemp = strTemp.Replace(">", "&gt;")
        strTemp = strTemp.Trim
        strOutput.Append("<cbc:BankerGuaranteeCode>" & strTemp & "</cbc:BankerGuaranteeCode>")
      End If
    End If

    ' In the COO branch the remarks become Line elements in CertificateAdditionalInformation
    ' groups, five to a group and at most 26 in all.
    If Mid(objHeader.MessageType, 1, 3) = "COO" Then

      Dim i As Integer = 0
      Dim inserted As Boolean = False
      Dim insertedClosed As Boolean = False

      For Each objHeaderRemarks As HeaderRemarks In objHeaderRemarksS

        If varCount < 26 Then
          If (Not objHeaderRemarks Is Nothing) And (Not objHeaderRemarks.Remarks.Trim.Equals("")) Then
            i = varCount Mod 5
            If varCount Mod 5 = 0 Or varCount = 0 Then
              strOutput.Append("<cac:CertificateAdditionalInformation>")
              inserted = True
            End If
            strTemp = objHeaderRemarks.Remarks
            strTemp = strTemp.Replace("&", "&amp;")
            strTemp = strTemp.Replace("""", "&quot;")
            strTemp = strTemp.Replace("'", "&apos;")
            strTemp = strTemp.Replace("<", "&lt;")
            strTemp = strTemp.Replace(">", "&gt;")
            strTemp = strTemp.Trim
            If Len(strTemp.Trim()) <> 0 Then
              strOutput.Append("<cbc:Line>" & strTemp & "</cbc:Line>")
            End If
            If varCount = 4 Or varCount = 9 Or varCount = 14 Or varCount = 19 Or varCount = 24 Then
              strOutput.Append("</cac:CertificateAdditionalInformation>")
              insertedClosed = True
            End If
            varCount = varCount + 1
          End If
        End If
      Next
      If inserted = True Then
        If varCount = 5 Or varCount = 10 Or varCount = 15 Or varCount = 20 Or varCount = 25 Then
        Else
          strOutput.Append("</cac:CertificateAdditionalInformation>")
        End If
      End If
    End If

   

    ' No procedure code section comes before this closing tag, so the outer element ends right
    ' after the remarks or the recipient fields.
    strOutput.Append("</" & strCode & ":Header>")
    Return strOutput.ToString

  End Function

  ''' <summary>
  ''' Builds the report form of the header: an unprefixed Header element in which every field is
  ''' written, empty or not, followed by HeaderRemarks elements placed after the closing Header tag.
  ''' The message type becomes a readable title or stays as its code, and the declaration type is
  ''' replaced by its description from an XML file. The company names come from the configured
  ''' database by CR number, and the procedure codes become at least five numbered elements.
  ''' </summary>
  Public Overloads Shared Function WriteHeaderReport(ByVal objHeader As Header, ByVal objHeaderRemarksS As HeaderRemarksS, _
                                                 ByVal objHeaderCustomsProcedureCodes As HeaderCustomsProcedureCodes) As String

    ' Set once at least one HeaderRemarks element has been written. If it is still False at the
    ' end, one empty HeaderRemarks element is added.
    Dim saved As Boolean
    Dim sqlCommand As SqlClient.SqlCommand
    Dim sqlConn As SqlClient.SqlConnection

    Dim strOutput As New StringBuilder
    Dim strTemp As String
    Dim varCount As Integer = 0
    Dim varProcessCode As Integer
    ' Takes the number of procedure code elements written, which is where the padding loop starts.
    Dim varCount1 As Integer

    Dim sLargestProcessingCodeNo As String
    Dim sProcessCodeNumber As String
    Dim bIsInside As Boolean


    Dim RdDeclaringType As StreamReader
    Dim RdINPType As StreamReader
    Dim rdOutType As StreamReader
    Dim rdTNPType As StreamReader
    Dim XmlDoc As New XmlDocument()


    Dim DeclarationTypeDesc As String = ""
    Dim strMessageType As String
    Dim isPiped As Boolean = False


    ' All four declaration type files must exist under the XML folder of the startup path. Each
    ' StreamReader is opened here before the message type is known, so a missing file raises an
    ' exception even for a message type that would not use it.
    RdDeclaringType = New StreamReader(Convert.ToString(Application.StartupPath & "\XML\IPTDeclarationType.xml"))
    RdINPType = New StreamReader(Convert.ToString(Application.StartupPath & "\XML\INPDeclarationType.xml"))
    rdOutType = New StreamReader(Convert.ToString(Application.StartupPath & "\XML\OutDeclarationType.xml"))
    rdTNPType = New StreamReader(Convert.ToString(Application.StartupPath & "\XML\TNPDeclarationType.xml"))
    ' With no resolver set, Load does not fetch external resources such as a DTD that a file
    ' refers to.
    XmlDoc.XmlResolver = Nothing


    Dim sqliteConn As SQLite.SQLiteConnection
    Dim sqliteCommand As SQLite.SQLiteCommand

    sqlConn = Nothing
    sqlCommand = Nothing
    sqliteConn = Nothing
    sqliteCommand = Nothing


    'Write Header
    strOutput.Append("<Header>")

    'Message Reference
    strTemp = objHeader.MessageReference
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    ' Unlike WriteHeader, the report writes this and the other fields below even when their values
    ' are empty, so it always has the same set of elements.
    strOutput.Append("<cbc:MessageReference>" & strTemp & "</cbc:MessageReference>")

    'UCR ID
    strTemp = objHeader.UCRID
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strOutput.Append("<cbc:ID>" & strTemp & "</cbc:ID>")

    'UCR DATE
    strTemp = objHeader.UCRDate
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strOutput.Append("<cbc:Date>" & strTemp & "</cbc:Date>")

    'UCR Sequence Numeric
    strTemp = objHeader.UCRSequence
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    ' An empty or missing sequence becomes "0", which Format writes as "0000". Any other text must
    ' still be convertible by CInt.
    If String.IsNullOrEmpty(strTemp) Then
      strTemp = "0"
    End If
    strOutput.Append("<cbc:SequenceNumeric>" & Format(CInt(strTemp), "0000") & "</cbc:SequenceNumeric>")

    'Declarant ID
    strTemp = objHeader.DeclarantID
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    ' The report writes both DeclarantID and IssuingAuthorityID, not the either-or choice that
    ' WriteHeader makes.
    strOutput.Append("<cbc:DeclarantID>" & strTemp & "</cbc:DeclarantID>")

    'Issuing Authority ID
    strTemp = objHeader.IssuingAuthorityID
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strOutput.Append("<cbc:IssuingAuthorityID>" & strTemp & "</cbc:IssuingAuthorityID>")


    'Documents Type Reference
    strTemp = objHeader.MessageType
    ' The escaped message type is the Select Case key, so only the exact upper-case codes below
    ' match. For any other value, no case runs and DeclarationTypeDesc stays empty.
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")

    'Declaration Type
    Select Case strTemp
      Case "IPTPMT"
        strTemp = "IN-PAYMENT PERMIT"
        ' Load reads the stream, and only one case runs per call. The four IPT cases (PMT, UPT,
        ' DEC and UPD) all use this same reader.
        XmlDoc.Load(RdDeclaringType)

        ' The scan walks every DeclarationTypeData element, then its children, then their
        ' children. When a grandchild's text equals the header's DeclarationType, the text of the
        ' node right after that grandchild becomes the description. The scan does not stop at a
        ' match, so with duplicates the last one in document order wins. With no match, or with an
        ' empty DeclarationType, the description stays empty.
        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If (Not objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      ' The INP, OUT and TNP cases run the same three-level scan against their own files.
      Case "INPPMT"
        strTemp = "IN-NON-PAYMENT PERMIT"
        XmlDoc.Load(RdINPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "OUTPMT"
        strTemp = "OUT (WITH OR WITHOUT CERTIFICATE OF ORIGIN PERMIT)"
        XmlDoc.Load(rdOutType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "TNPPMT"
        strTemp = "TRANSHIPMENT/MOVEMENT PERMIT"
        XmlDoc.Load(rdTNPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      ' The certificate type reads no file, so its DeclarationType element is always empty.
      Case "COODCI"
        strTemp = "CERTIFICATE OF ORIGIN"

      Case "IPTUPT"
        strTemp = "IN-PAYMENT UPDATE PERMIT"
        XmlDoc.Load(RdDeclaringType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "INPUPT"
        strTemp = "IN-NON-PAYMENT UPDATE PERMIT"
        XmlDoc.Load(RdINPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "OUTUPT"
        strTemp = "OUT (WITH OR WITHOUT CERT OF ORIGIN UPDATE PERMIT)"
        XmlDoc.Load(rdOutType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "TNPUPT"
        strTemp = "TRANSHIPMENT/MOVEMENT UPDATE PERMIT"
        XmlDoc.Load(rdTNPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      ' For the DEC and UPD codes, CommonAccessReference keeps the code itself. Only the PMT and
      ' UPT codes and COODCI get a readable title.
      Case "IPTDEC"
        strTemp = "IPTDEC"
        XmlDoc.Load(RdDeclaringType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "INPDEC"
        strTemp = "INPDEC"
        XmlDoc.Load(RdINPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "OUTDEC"
        strTemp = "OUTDEC"
        XmlDoc.Load(rdOutType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "TNPDEC"
        strTemp = "TNPDEC"
        XmlDoc.Load(rdTNPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next


      Case "IPTUPD"
        strTemp = "IPTUPD"
        XmlDoc.Load(RdDeclaringType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "INPUPD"
        strTemp = "INPUPD"
        XmlDoc.Load(RdINPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "OUTUPD"
        strTemp = "OUTUPD"
        XmlDoc.Load(rdOutType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "TNPUPD"
        strTemp = "TNPUPD"
        XmlDoc.Load(rdTNPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

    End Select

    ' The chosen text is escaped here, after the Select Case. The fixed titles contain none of the
    ' five characters, so they pass through unchanged.
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")

    ' The description from the XML file is escaped only here, because the scan above stores the
    ' raw InnerText.
    DeclarationTypeDesc = DeclarationTypeDesc.Replace("&", "&amp;")
    DeclarationTypeDesc = DeclarationTypeDesc.Replace("""", "&quot;")
    DeclarationTypeDesc = DeclarationTypeDesc.Replace("'", "&apos;")
    DeclarationTypeDesc = DeclarationTypeDesc.Replace("<", "&lt;")
    DeclarationTypeDesc = DeclarationTypeDesc.Replace(">", "&gt;")

    strOutput.Append("<cbc:CommonAccessReference>" & strTemp & "</cbc:CommonAccessReference>")

    ' DeclarationType holds the looked-up description, never the raw DeclarationType code of the
    ' header.
    strOutput.Append("<cbc:DeclarationType>" & DeclarationTypeDesc & "</cbc:DeclarationType>")

    'Check Type
    strTemp = objHeader.ApplicationType
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strOutput.Append("<cbc:ApplicationType>" & strTemp & "</cbc:ApplicationType>")

    'Banker Guarantee Code
    strTemp = objHeader.BankerGuaranteeCode
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")

    'Declaration Indicator
    If objHeader.DeclarationIndicator Then
      ' True writes "true". False writes an empty element, not the "false" that WriteHeader
      ' writes.
      strOutput.Append("<cbc:DeclarationIndicator>" & CStr(objHeader.DeclarationIndicator).ToLower & "</cbc:DeclarationIndicator>")
    Else
      strOutput.Append("<cbc:DeclarationIndicator></cbc:DeclarationIndicator>")
    End If

    strOutput.Append("<cbc:PreviousPermitNumber>" & objHeader.PreviousPermitNumber.Trim & "</cbc:PreviousPermitNumber>")

    ' All three AdditionalRecipientID elements are written, empty or not, so the report always has
    ' exactly three, followed by BankerGuaranteeCode.
    strTemp = objHeader.AdditionalRecipientID1
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strTemp = strTemp.Trim
    strOutput.Append("<cbc:AdditionalRecipientID>" & strTemp & "</cbc:AdditionalRecipientID>")

    strTemp = objHeader.AdditionalRecipientID2
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strTemp = strTemp.Trim
    strOutput.Append("<cbc:AdditionalRecipientID>" & strTemp & "</cbc:AdditionalRecipientID>")

    strTemp = objHeader.AdditionalRecipientID3
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strTemp = strTemp.Trim
    strOutput.Append("<cbc:AdditionalRecipientID>" & strTemp & "</cbc:AdditionalRecipientID>")

    strTemp = objHeader.BankerGuaranteeCode
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strOutput.Append("<cbc:BankerGuaranteeCode>" & strTemp & "</cbc:BankerGuaranteeCode>")

    strOutput.Append("<cbc:JobNo>" & objHeader.JobNumber & "</cbc:JobNo>")
    ' This CR number is also the parameter value for the company name queries below.
    strOutput.Append("<cbc:CRNumber>" & objHeader.CRNumber & "</cbc:CRNumber>")

    'Get Company Name
    strMessageType = CalnoRixRegReader.getDatabaseType
    ' The database type decides the provider: "SQLEXPRESS" opens a SqlClient connection and
    ' "SQLite" opens a SQLite one. Both commands get a 120-second timeout and the CR number as
    ' their one named parameter, with Nothing replaced by an empty string through If. This lets
    ' the three queries below share one command. Any other database type opens no connection and
    ' runs no query.
    Select Case strMessageType
      Case "SQLEXPRESS"
        Dim strConn = CalnoRixRegReader.getConnString(strMessageType, "")
        sqlConn = New SqlClient.SqlConnection(strConn)
        sqlCommand = New SqlClient.SqlCommand
        sqlConn.Open()
        sqlCommand.Connection = sqlConn
        sqlCommand.CommandTimeout = 120
        sqlCommand.Parameters.AddWithValue("@CRNumber", If(objHeader.CRNumber, ""))
      Case "SQLite"
        Dim strConn = CalnoRixRegReader.getConnString(strMessageType, "")
        sqliteConn = New SQLite.SQLiteConnection(strConn)
        sqliteCommand = New SQLite.SQLiteCommand
        sqliteConn.Open()
        sqliteCommand.Connection = sqliteConn
        sqliteCommand.CommandTimeout = 120
        sqliteCommand.Parameters.AddWithValue("@CRNumber", If(objHeader.CRNumber, ""))
    End Select


    ' DeclarationTypeDesc now carries each company name line in turn. The declaration type
    ' description was already appended above, so nothing later reads it.
    If strMessageType = "SQLEXPRESS" Then
      sqlCommand.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
      ' ExecuteScalar reads the first column of the first matching row. A result that CStr leaves
      ' as Nothing leads to the empty element below.
      DeclarationTypeDesc = CStr(sqlCommand.ExecuteScalar)

    ElseIf strMessageType = "SQLite" Then
      sqliteCommand.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
      DeclarationTypeDesc = CStr(sqliteCommand.ExecuteScalar)
    End If

    If Not DeclarationTypeDesc Is Nothing Then
      ' Trim runs after the ampersand step but before the other steps. Escaping adds no spaces, so
      ' the result is the same as trimming first.
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("&", "&amp;").Trim
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("""", "&quot;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("'", "&apos;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("<", "&lt;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace(">", "&gt;")
      strOutput.Append("<cbc:DeclaringCompanyName1>" & DeclarationTypeDesc & "</cbc:DeclaringCompanyName1>")
    Else
      strOutput.Append("<cbc:DeclaringCompanyName1></cbc:DeclaringCompanyName1>")
    End If

    ' The same command and parameter are reused, with a new CommandText, for each of the three
    ' name lines.
    If strMessageType = "SQLEXPRESS" Then
      sqlCommand.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
      DeclarationTypeDesc = CStr(sqlCommand.ExecuteScalar)
    ElseIf strMessageType = "SQLite" Then
      sqliteCommand.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
      DeclarationTypeDesc = CStr(sqliteCommand.ExecuteScalar)
    End If

    If Not DeclarationTypeDesc Is Nothing Then
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("&", "&amp;").Trim
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("""", "&quot;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("'", "&apos;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("<", "&lt;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace(">", "&gt;")
      strOutput.Append("<cbc:DeclaringCompanyName2>" & DeclarationTypeDesc & "</cbc:DeclaringCompanyName2>")
    Else
      strOutput.Append("<cbc:DeclaringCompanyName2></cbc:DeclaringCompanyName2>")
    End If

    If strMessageType = "SQLEXPRESS" Then
      sqlCommand.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
      DeclarationTypeDesc = CStr(sqlCommand.ExecuteScalar)
    ElseIf strMessageType = "SQLite" Then
      sqliteCommand.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
      DeclarationTypeDesc = CStr(sqliteCommand.ExecuteScalar)
    End If


    ' The connection is closed after the third query, which has already stored its result, so the
    ' last name line can still be written after closing.
    If strMessageType = "SQLEXPRESS" Then
      sqlConn.Close()
    ElseIf strMessageType = "SQLite" Then
      sqliteConn.Close()
    End If

    If Not DeclarationTypeDesc Is Nothing Then
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("&", "&amp;").Trim
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("""", "&quot;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("'", "&apos;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("<", "&lt;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace(">", "&gt;")
      strOutput.Append("<cbc:DeclaringCompanyName3>" & DeclarationTypeDesc & "</cbc:DeclaringCompanyName3>")
    Else
      strOutput.Append("<cbc:DeclaringCompanyName3></cbc:DeclaringCompanyName3>")
    End If


    'Custom Procedure Code Info
    If objHeaderCustomsProcedureCodes.Count > 0 Then
      ' Here these two variables hold the additional code and its description, not message or
      ' declaration types.
      Dim sMessageType As String = ""
      Dim sDeclaringType As String = ""
      Dim clord As CalnoRixData = New CalnoRixData

      ' Unlike WriteHeader, all codes share one CustomsProcedureCodeInformation element and one
      ' CustomsProcedureCodes element. Each code becomes a numbered element such as
      ' CustomsProcedureCode1.
      strOutput.Append("<cac:CustomsProcedureCodeInformation>")
      strOutput.Append("<cac:CustomsProcedureCodes>")

      For Each objHeaderCustomsProcedureCode As HeaderCustomsProcedureCode In objHeaderCustomsProcedureCodes
        ' Each non-blank CustomsProcedureCode takes the next number. Only the ampersand is
        ' replaced before the length test and the lookup, and the other four replacements come
        ' after them.
        If Len(Trim(objHeaderCustomsProcedureCode.CustomsProcedureCode)) > 0 Then
          varCount = varCount + 1
          strTemp = objHeaderCustomsProcedureCode.CustomsProcedureCode
          strTemp = strTemp.Replace("&", "&amp;")

          ' A code of exactly seven characters is replaced by the description found for its last
          ' four characters, Substring(3, 4). For example, "ABC1234" is looked up by "1234". Codes
          ' of any other length are written as they are.
          If Len(Trim(strTemp)) = 7 Then
            strTemp = clord.GetDescription(strTemp.Substring(3, 4), CalnoRixRegReader.getXMLDirectory & "CustomsProcedureCodeDesc.xml", Nothing, 1)
          End If
          strTemp = strTemp.Replace("""", "&quot;")
          strTemp = strTemp.Replace("'", "&apos;")
          strTemp = strTemp.Replace("<", "&lt;")
          strTemp = strTemp.Replace(">", "&gt;")
          strOutput.Append("<cbc:CustomsProcedureCode" & CStr(varCount) & ">" & Trim(strTemp) & "</cbc:CustomsProcedureCode" & CStr(varCount) & ">")
        End If
        ' When the procedure code is blank, a non-blank additional code takes the number instead.
        ' It is written as its description, looked up by the full additional code and then
        ' trimmed. An entry with both codes blank writes nothing and takes no number.
        If Len(Trim(objHeaderCustomsProcedureCode.CustomsProcedureCode)) = 0 Then
          If Len(Trim(objHeaderCustomsProcedureCode.AdditionalProcedureCode)) > 0 Then
            varCount = varCount + 1

            sMessageType = objHeaderCustomsProcedureCode.AdditionalProcedureCode
            sDeclaringType = clord.GetDescription(sMessageType, CalnoRixRegReader.getXMLDirectory & "CustomsProcedureCodeDesc.xml", Nothing, 1)
            strOutput.Append("<cbc:CustomsProcedureCode" & CStr(varCount) & ">" & Trim(sDeclaringType) & "</cbc:CustomsProcedureCode" & CStr(varCount) & ">")
          End If
        End If
      Next

      ' Pads the list to at least five elements. With two codes written, j runs from 2 to 4 and
      ' adds CustomsProcedureCode3, 4 and 5. With five or more codes the loop does not run, and no
      ' empty elements are added.
      varCount1 = varCount
      For j As Integer = varCount1 To 4
        varCount = varCount + 1
        strOutput.Append("<cbc:CustomsProcedureCode" & CStr(varCount) & "></cbc:CustomsProcedureCode" & CStr(varCount) & ">")
      Next
      strOutput.Append("</cac:CustomsProcedureCodes>")
      strOutput.Append("</cac:CustomsProcedureCodeInformation>")

    Else
      ' With no procedure codes, the same structure is written with five empty numbered elements,
      ' so the report always has CustomsProcedureCode1 to CustomsProcedureCode5.
      strOutput.Append("<cac:CustomsProcedureCodeInformation>")
      strOutput.Append("<cac:CustomsProcedureCodes>")

      varProcessCode = 0
      varCount = 0

      For varCount1 = 1 To 5
        varCount = varCount + 1
        strOutput.Append("<cbc:CustomsProcedureCode" & CStr(varCount) & "></cbc:CustomsProcedureCode" & CStr(varCount) & ">")
      Next
      strOutput.Append("</cac:CustomsProcedureCodes>")
      strOutput.Append("</cac:CustomsProcedureCodeInformation>")
    End If


    ' Header is closed before the remarks, so the HeaderRemarks elements follow it as siblings,
    ' not as children.
    strOutput.Append("</Header>")

    saved = False
    ' A Nothing collection writes no remarks and leads to the single empty placeholder at the end.
    If Not objHeaderRemarksS Is Nothing Then

      ' With two or more remarks, each non-blank one gets its own HeaderRemarks element, in
      ' collection order and with no limit on their number, and blank ones are skipped. There is
      ' no grouping by five as in WriteHeader, and the text is escaped but not trimmed.
      If objHeaderRemarksS.Count > 1 Then
        For Each objHeaderRemarks As HeaderRemarks In objHeaderRemarksS
          If Len(Trim(objHeaderRemarks.Remarks)) <> 0 Then
            saved = True
            strOutput.Append("<cbc:HeaderRemarks>")
            strTemp = objHeaderRemarks.Remarks
            strTemp = strTemp.Replace("&", "&amp;")
            strTemp = strTemp.Replace("""", "&quot;")
            strTemp = strTemp.Replace("'", "&apos;")
            strTemp = strTemp.Replace("<", "&lt;")
            strTemp = strTemp.Replace(">", "&gt;")
            strOutput.Append("<cbc:FreeText>" & strTemp & "</cbc:FreeText>")
            strOutput.Append("</cbc:HeaderRemarks>")

          End If
        Next
      ElseIf objHeaderRemarksS.Count = 1 Then
        ' A single remark is written even when it is blank. It sets saved, so the placeholder
        ' below is not added in that case.
        For Each objHeaderRemarks As HeaderRemarks In objHeaderRemarksS
          saved = True
          strOutput.Append("<cbc:HeaderRemarks>")
          strTemp = objHeaderRemarks.Remarks
          strTemp = strTemp.Replace("&", "&amp;")
          strTemp = strTemp.Replace("""", "&quot;")
          strTemp = strTemp.Replace("'", "&apos;")
          strTemp = strTemp.Replace("<", "&lt;")
          strTemp = strTemp.Replace(">", "&gt;")
          strOutput.Append("<cbc:FreeText>" & strTemp & "</cbc:FreeText>")
          strOutput.Append("</cbc:HeaderRemarks>")
        Next
      End If
    End If

    ' Reached with saved still False when the collection is Nothing or empty, or when it holds two
    ' or more remarks that are all blank. The report then still has one HeaderRemarks element with
    ' empty FreeText.
    If saved = False Then
      strOutput.Append("<cbc:HeaderRemarks>")
      strOutput.Append("<cbc:FreeText></cbc:FreeText>")
      strOutput.Append("</cbc:HeaderRemarks>")
    End If

    Return strOutput.ToString
  End Function


  ''' <summary>
  ''' Builds the same report header as WriteHeaderReport, step for step. It takes no procedure codes
  ''' and writes no CustomsProcedureCodeInformation element at all, not even the five empty numbered
  ''' codes.
  ''' </summary>
  Public Overloads Shared Function WriteHeaderReport01(ByVal objHeader As Header, ByVal objHeaderRemarksS As HeaderRemarksS) As String

    Dim saved As Boolean
    Dim sqlCommand As SqlClient.SqlCommand
    Dim sqlConn As SqlClient.SqlConnection


    Dim strOutput As New StringBuilder
    Dim strTemp As String
    Dim varCount As Integer = 0


    Dim RdDeclaringType As StreamReader
    Dim RdINPType As StreamReader
    Dim rdOutType As StreamReader
    Dim rdTNPType As StreamReader
    Dim XmlDoc As New XmlDocument()


    Dim DeclarationTypeDesc As String = ""
    Dim strMessageType As String
    Dim isPiped As Boolean = False


    ' As in WriteHeaderReport, all four declaration type files must exist, because each one is
    ' opened here before the message type is looked at.
    RdDeclaringType = New StreamReader(Convert.ToString(Application.StartupPath & "\XML\IPTDeclarationType.xml"))
    RdINPType = New StreamReader(Convert.ToString(Application.StartupPath & "\XML\INPDeclarationType.xml"))
    rdOutType = New StreamReader(Convert.ToString(Application.StartupPath & "\XML\OutDeclarationType.xml"))
    rdTNPType = New StreamReader(Convert.ToString(Application.StartupPath & "\XML\TNPDeclarationType.xml"))
    XmlDoc.XmlResolver = Nothing


    Dim sqliteConn As SQLite.SQLiteConnection
    Dim sqliteCommand As SQLite.SQLiteCommand

    sqlConn = Nothing
    sqlCommand = Nothing
    sqliteConn = Nothing
    sqliteCommand = Nothing


    'Write Header
    strOutput.Append("<Header>")

    'Message Reference
    strTemp = objHeader.MessageReference
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strOutput.Append("<cbc:MessageReference>" & strTemp & "</cbc:MessageReference>")

    'UCR ID
    strTemp = objHeader.UCRID
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strOutput.Append("<cbc:ID>" & strTemp & "</cbc:ID>")

    'UCR DATE
    strTemp = objHeader.UCRDate
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strOutput.Append("<cbc:Date>" & strTemp & "</cbc:Date>")

    'UCR Sequence Numeric
    strTemp = objHeader.UCRSequence
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    ' An empty or missing sequence becomes "0" and is written as "0000".
    If String.IsNullOrEmpty(strTemp) Then
      strTemp = "0"
    End If
    strOutput.Append("<cbc:SequenceNumeric>" & Format(CInt(strTemp), "0000") & "</cbc:SequenceNumeric>")

    'Declarant ID
    strTemp = objHeader.DeclarantID
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strOutput.Append("<cbc:DeclarantID>" & strTemp & "</cbc:DeclarantID>")

    'Issuing Authority ID
    strTemp = objHeader.IssuingAuthorityID
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strOutput.Append("<cbc:IssuingAuthorityID>" & strTemp & "</cbc:IssuingAuthorityID>")


    'Documents Type Reference
    strTemp = objHeader.MessageType
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")

    'Declaration Type
    Select Case strTemp
      ' Each Case picks the CommonAccessReference text. Except for COODCI, it also loads the
      ' matching declaration type file and scans it for the header's DeclarationType, keeping the
      ' last match.
      Case "IPTPMT"
        strTemp = "IN-PAYMENT PERMIT"
        XmlDoc.Load(RdDeclaringType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If (Not objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "INPPMT"
        strTemp = "IN-NON-PAYMENT PERMIT"
        XmlDoc.Load(RdINPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "OUTPMT"
        strTemp = "OUT (WITH OR WITHOUT CERTIFICATE OF ORIGIN PERMIT)"
        XmlDoc.Load(rdOutType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "TNPPMT"
        strTemp = "TRANSHIPMENT/MOVEMENT PERMIT"
        XmlDoc.Load(rdTNPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      ' No file is read for the certificate type, so its description stays empty.
      Case "COODCI"
        strTemp = "CERTIFICATE OF ORIGIN"

      Case "IPTUPT"
        strTemp = "IN-PAYMENT UPDATE PERMIT"
        XmlDoc.Load(RdDeclaringType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "INPUPT"
        strTemp = "IN-NON-PAYMENT UPDATE PERMIT"
        XmlDoc.Load(RdINPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "OUTUPT"
        strTemp = "OUT (WITH OR WITHOUT CERT OF ORIGIN UPDATE PERMIT)"
        XmlDoc.Load(rdOutType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "TNPUPT"
        strTemp = "TRANSHIPMENT/MOVEMENT UPDATE PERMIT"
        XmlDoc.Load(rdTNPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "IPTDEC"
        strTemp = "IPTDEC"
        XmlDoc.Load(RdDeclaringType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "INPDEC"
        strTemp = "INPDEC"
        XmlDoc.Load(RdINPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "OUTDEC"
        strTemp = "OUTDEC"
        XmlDoc.Load(rdOutType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "TNPDEC"
        strTemp = "TNPDEC"
        XmlDoc.Load(rdTNPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next


      Case "IPTUPD"
        strTemp = "IPTUPD"
        XmlDoc.Load(RdDeclaringType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "INPUPD"
        strTemp = "INPUPD"
        XmlDoc.Load(RdINPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "OUTUPD"
        strTemp = "OUTUPD"
        XmlDoc.Load(rdOutType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

      Case "TNPUPD"
        strTemp = "TNPUPD"
        XmlDoc.Load(rdTNPType)

        For Each nodePT As XmlNode In XmlDoc.GetElementsByTagName("DeclarationTypeData")
          For Each nodePT1 As XmlNode In nodePT
            For Each nodePT2 As XmlNode In nodePT1
              If Not (objHeader.DeclarationType = "") And (objHeader.DeclarationType = nodePT2.InnerText) Then
                DeclarationTypeDesc = nodePT2.NextSibling.InnerText
              End If
            Next
          Next
        Next

    End Select

    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")

    DeclarationTypeDesc = DeclarationTypeDesc.Replace("&", "&amp;")
    DeclarationTypeDesc = DeclarationTypeDesc.Replace("""", "&quot;")
    DeclarationTypeDesc = DeclarationTypeDesc.Replace("'", "&apos;")
    DeclarationTypeDesc = DeclarationTypeDesc.Replace("<", "&lt;")
    DeclarationTypeDesc = DeclarationTypeDesc.Replace(">", "&gt;")

    strOutput.Append("<cbc:CommonAccessReference>" & strTemp & "</cbc:CommonAccessReference>")

    strOutput.Append("<cbc:DeclarationType>" & DeclarationTypeDesc & "</cbc:DeclarationType>")

    'Check Type
    strTemp = objHeader.ApplicationType
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strOutput.Append("<cbc:ApplicationType>" & strTemp & "</cbc:ApplicationType>")

    'Banker Guarantee Code
    strTemp = objHeader.BankerGuaranteeCode
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")

    'Declaration Indicator
    If objHeader.DeclarationIndicator Then
      ' Writes "true" or an empty element. False never appears as text.
      strOutput.Append("<cbc:DeclarationIndicator>" & CStr(objHeader.DeclarationIndicator).ToLower & "</cbc:DeclarationIndicator>")
    Else
      strOutput.Append("<cbc:DeclarationIndicator></cbc:DeclarationIndicator>")
    End If

    strOutput.Append("<cbc:PreviousPermitNumber>" & objHeader.PreviousPermitNumber.Trim & "</cbc:PreviousPermitNumber>")

    strTemp = objHeader.AdditionalRecipientID1
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strTemp = strTemp.Trim
    strOutput.Append("<cbc:AdditionalRecipientID>" & strTemp & "</cbc:AdditionalRecipientID>")

    strTemp = objHeader.AdditionalRecipientID2
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strTemp = strTemp.Trim
    strOutput.Append("<cbc:AdditionalRecipientID>" & strTemp & "</cbc:AdditionalRecipientID>")

    strTemp = objHeader.AdditionalRecipientID3
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strTemp = strTemp.Trim
    strOutput.Append("<cbc:AdditionalRecipientID>" & strTemp & "</cbc:AdditionalRecipientID>")

    strTemp = objHeader.BankerGuaranteeCode
    strTemp = strTemp.Replace("&", "&amp;")
    strTemp = strTemp.Replace("""", "&quot;")
    strTemp = strTemp.Replace("'", "&apos;")
    strTemp = strTemp.Replace("<", "&lt;")
    strTemp = strTemp.Replace(">", "&gt;")
    strOutput.Append("<cbc:BankerGuaranteeCode>" & strTemp & "</cbc:BankerGuaranteeCode>")

    strOutput.Append("<cbc:JobNo>" & objHeader.JobNumber & "</cbc:JobNo>")
    ' The CR number written here is the value that the company name queries use as their
    ' parameter.
    strOutput.Append("<cbc:CRNumber>" & objHeader.CRNumber & "</cbc:CRNumber>")


    'Get Company Name
    strMessageType = CalnoRixRegReader.getDatabaseType
    ' The provider choice, the timeout and the handling of the parameter are the same as in
    ' WriteHeaderReport. Any other database type opens no connection and runs no query.
    Select Case strMessageType
      Case "SQLEXPRESS"
        Dim strConn = CalnoRixRegReader.getConnString(strMessageType, "")
        sqlConn = New SqlClient.SqlConnection(strConn)
        sqlCommand = New SqlClient.SqlCommand
        sqlConn.Open()
        sqlCommand.Connection = sqlConn
        sqlCommand.CommandTimeout = 120
        sqlCommand.Parameters.AddWithValue("@CRNumber", If(objHeader.CRNumber, ""))
      Case "SQLite"
        Dim strConn = CalnoRixRegReader.getConnString(strMessageType, "")
        sqliteConn = New SQLite.SQLiteConnection(strConn)
        sqliteCommand = New SQLite.SQLiteCommand
        sqliteConn.Open()
        sqliteCommand.Connection = sqliteConn
        sqliteCommand.CommandTimeout = 120
        sqliteCommand.Parameters.AddWithValue("@CRNumber", If(objHeader.CRNumber, ""))
    End Select


    If strMessageType = "SQLEXPRESS" Then
      sqlCommand.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
      DeclarationTypeDesc = CStr(sqlCommand.ExecuteScalar)

    ElseIf strMessageType = "SQLite" Then
      sqliteCommand.CommandText = "SELECT Company_Name_1 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
      DeclarationTypeDesc = CStr(sqliteCommand.ExecuteScalar)
    End If

    If Not DeclarationTypeDesc Is Nothing Then
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("&", "&amp;").Trim
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("""", "&quot;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("'", "&apos;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("<", "&lt;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace(">", "&gt;")
      strOutput.Append("<cbc:DeclaringCompanyName1>" & DeclarationTypeDesc & "</cbc:DeclaringCompanyName1>")
    Else
      strOutput.Append("<cbc:DeclaringCompanyName1></cbc:DeclaringCompanyName1>")
    End If

    If strMessageType = "SQLEXPRESS" Then
      sqlCommand.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
      DeclarationTypeDesc = CStr(sqlCommand.ExecuteScalar)
    ElseIf strMessageType = "SQLite" Then
      sqliteCommand.CommandText = "SELECT Company_Name_2 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
      DeclarationTypeDesc = CStr(sqliteCommand.ExecuteScalar)
    End If

    If Not DeclarationTypeDesc Is Nothing Then
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("&", "&amp;").Trim
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("""", "&quot;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("'", "&apos;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("<", "&lt;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace(">", "&gt;")
      strOutput.Append("<cbc:DeclaringCompanyName2>" & DeclarationTypeDesc & "</cbc:DeclaringCompanyName2>")
    Else
      strOutput.Append("<cbc:DeclaringCompanyName2></cbc:DeclaringCompanyName2>")
    End If

    If strMessageType = "SQLEXPRESS" Then
      sqlCommand.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
      DeclarationTypeDesc = CStr(sqlCommand.ExecuteScalar)
    ElseIf strMessageType = "SQLite" Then
      sqliteCommand.CommandText = "SELECT Company_Name_3 FROM ttec_party WHERE Company_CR_Number = @CRNumber"
      DeclarationTypeDesc = CStr(sqliteCommand.ExecuteScalar)
    End If


    ' Closed after the third query, whose result is already held in DeclarationTypeDesc.
    If strMessageType = "SQLEXPRESS" Then
      sqlConn.Close()
    ElseIf strMessageType = "SQLite" Then
      sqliteConn.Close()
    End If

    If Not DeclarationTypeDesc Is Nothing Then
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("&", "&amp;").Trim
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("""", "&quot;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("'", "&apos;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace("<", "&lt;")
      DeclarationTypeDesc = DeclarationTypeDesc.Replace(">", "&gt;")
      strOutput.Append("<cbc:DeclaringCompanyName3>" & DeclarationTypeDesc & "</cbc:DeclaringCompanyName3>")
    Else
      strOutput.Append("<cbc:DeclaringCompanyName3></cbc:DeclaringCompanyName3>")
    End If


    ' Closed before the remarks, so the HeaderRemarks elements follow Header as siblings. This
    ' method has no procedure code section between the company names and this tag.
    strOutput.Append("</Header>")

    saved = False
    If Not objHeaderRemarksS Is Nothing Then

      ' The rule is the same as in WriteHeaderReport: with two or more remarks only the non-blank
      ' ones are written, one element each.
      If objHeaderRemarksS.Count > 1 Then
        For Each objHeaderRemarks As HeaderRemarks In objHeaderRemarksS
          If Len(Trim(objHeaderRemarks.Remarks)) <> 0 Then
            saved = True
            strOutput.Append("<cbc:HeaderRemarks>")
            strTemp = objHeaderRemarks.Remarks
            strTemp = strTemp.Replace("&", "&amp;")
            strTemp = strTemp.Replace("""", "&quot;")
            strTemp = strTemp.Replace("'", "&apos;")
            strTemp = strTemp.Replace("<", "&lt;")
            strTemp = strTemp.Replace(">", "&gt;")
            strOutput.Append("<cbc:FreeText>" & strTemp & "</cbc:FreeText>")
            strOutput.Append("</cbc:HeaderRemarks>")

          End If
        Next
      ElseIf objHeaderRemarksS.Count = 1 Then
        ' A lone remark is written even if it is blank, and it sets saved.
        For Each objHeaderRemarks As HeaderRemarks In objHeaderRemarksS
          saved = True
          strOutput.Append("<cbc:HeaderRemarks>")
          strTemp = objHeaderRemarks.Remarks
          strTemp = strTemp.Replace("&", "&amp;")
          strTemp = strTemp.Replace("""", "&quot;")
          strTemp = strTemp.Replace("'", "&apos;")
          strTemp = strTemp.Replace("<", "&lt;")
          strTemp = strTemp.Replace(">", "&gt;")
          strOutput.Append("<cbc:FreeText>" & strTemp & "</cbc:FreeText>")
          strOutput.Append("</cbc:HeaderRemarks>")
        Next
      End If
    End If

    ' Adds a placeholder so the result always ends with at least one HeaderRemarks element.
    If saved = False Then
      strOutput.Append("<cbc:HeaderRemarks>")
      strOutput.Append("<cbc:FreeText></cbc:FreeText>")
      strOutput.Append("</cbc:HeaderRemarks>")
    End If

    Return strOutput.ToString
  End Function

End Class
