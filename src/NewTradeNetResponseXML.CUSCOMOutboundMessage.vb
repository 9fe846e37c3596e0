' Reads in-tray response files as raw text, cuts them into fragments by searching for opening and
' closing tags, and parses each fragment as its own XML document. The CUSCOM path takes a group ID
' and recipient from each TradenetResponse, hands every CustomsCommonCode element to
' saveCustomsCommonCodes, collects the results in the caller's TradeNetMessages, and then calls
' PerformCUSCOMUpdates once. Two lookup methods scan a code list file for a Code followed by its
' Description and return that description. The remaining helpers split a string into fixed-size
' pieces and delete a stored STATUS message whose status type is CQR or AQR.
Option Strict Off
Option Explicit On

Imports TradEPermit.UC
Imports TradEPermit.Shared
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms
Imports TradEConnect.DC
Imports System.Data.SQLite

Partial Public Class NewTradeNetResponseXML

    ''' <summary>
    ''' objRecvMessages is ByRef and optional. When it is omitted a new collection is created.
    ''' Otherwise new results are appended to the caller's collection, and that same object is
    ''' returned.
    ''' </summary>
    Public Shared Function saveCUSCOMOutboundMessage(ByVal strUserID As String, ByVal strCommunicationDirectory As String, ByVal strRecvXMLFile As String, Optional ByVal strCompanyRegNumber As String = "", Optional ByRef objRecvMessages As TradEPermit.UC.TradeNetMessages = Nothing) As TradEPermit.UC.TradeNetMessages
        If objRecvMessages Is Nothing Then objRecvMessages = New TradEPermit.UC.TradeNetMessages("", "", False)
        Dim objParty As TradEPermit.UC.Party = Nothing
        Dim strMessageType As String


        Dim strContents As String

        Dim strUniqueRefNo As String = ""
        Dim objCommHeader As New Object
        Dim strMessageContents As New List(Of String)


        Dim strGroupID As String = ""

        ' On a read failure the error is shown in a message box and the content becomes empty. No
        ' blocks are then found, but PerformCUSCOMUpdates still runs and the collection is
        ' returned without new entries.
        Try
            Dim objreader As StreamReader = New StreamReader(strRecvXMLFile)
            strContents = objreader.ReadToEnd()
            objreader.Close()
        Catch ex As Exception
            MessageBox.Show("Error at NewTradeNetResponseXML_saveCUSCOMOutboundMessage: " & ex.Message, "Communication - In-Tray", MessageBoxButtons.OK, MessageBoxIcon.Error)
            strContents = ""
        End Try


        ' 19 is the length of "</TradenetResponse>", so each substring runs from the opening tag
        ' through the end of the closing tag, and the remaining text starts just after it. A file
        ' holding two responses yields two entries, and text outside them is dropped.
        Dim istartCountAdd As Integer = 19
        While strContents.IndexOf("<TradenetResponse") > (-1)
            strMessageContents.Add(strContents.Substring(strContents.IndexOf("<TradenetResponse"), strContents.IndexOf("</TradenetResponse>") + istartCountAdd - strContents.IndexOf("<TradenetResponse")))
            strContents = strContents.Substring(strContents.IndexOf("</TradenetResponse>") + istartCountAdd)
        End While
        Dim strRecipientID As String = ""
        Dim strMessage As String
        Dim objNodeList As XmlNodeList, xmlMessageHeader As XmlNodeList
        For Each strMessage In strMessageContents
            Dim xmlDocMessage As XmlDocument = New XmlDocument
            xmlDocMessage.LoadXml(strMessage)
            Dim objNode As XmlNode


            ' The group ID is the Date text followed by SequenceNumeric padded to four digits; for
            ' example, sequence "7" appends "0007". These values live in variables declared
            ' outside the loop, so a block without this element keeps the previous block's values.
            xmlMessageHeader = xmlDocMessage.GetElementsByTagName("cac:UniqueReferenceNumber")
            If xmlMessageHeader.Count > 0 Then
                For Each objNode In xmlMessageHeader(0).ChildNodes
                    strMessageType = objNode.Name
                    Select Case strMessageType
                        Case "cbc:ID"
                            strUniqueRefNo = objNode.InnerText.Trim
                        Case "cbc:Date"
                            strGroupID = objNode.InnerText.Trim
                        Case "cbc:SequenceNumeric"
                            strGroupID &= Format(CInt(objNode.InnerText.Trim), "0000")
                    End Select
                Next
            End If

            ' Only the direct children of the first TradenetResponse element are scanned, and the
            ' last RecipientID found there is kept.
            xmlMessageHeader = xmlDocMessage.GetElementsByTagName("TradenetResponse")

            For Each objNode In xmlMessageHeader(0).ChildNodes
                strMessageType = objNode.Name
                Select Case strMessageType
                    Case "cbc:RecipientID"
                        strRecipientID = objNode.InnerText.Trim
                End Select
            Next


            ' Each child of every OutboundMessage is checked by name, and only
            ' com:CustomsCommonCode is handled. Its child nodes are passed together with the group
            ' ID, company number, user ID and recipient, and the entry that comes back is added to
            ' the results.
            objNodeList = xmlDocMessage.GetElementsByTagName("OutboundMessage")


            For Each objNode In objNodeList
                Dim objmessageContents As XmlNodeList = objNode.ChildNodes

                For Each objChildNode As XmlNode In objmessageContents
                    Dim objChildNodeList As XmlNodeList = objChildNode.ChildNodes
                    strMessageType = objChildNode.Name

                    ' "#text" nodes are the text between elements; they are skipped before the
                    ' name match.
                    If strMessageType <> "#text" Then
                        Select Case strMessageType
                            Case "com:CustomsCommonCode"
                                objRecvMessages.Add(saveCustomsCommonCodes(strGroupID, strCompanyRegNumber, strUserID, strRecipientID, objChildNodeList))
                        End Select
                    End If
                Next

            Next


        Next
        ' Runs once, after all blocks have been processed, not once per code.
        PerformCUSCOMUpdates()
        Return objRecvMessages
    End Function

    ''' <summary>
    ''' Returns the Description of the first UpdateIndicator entry whose Code equals strUpdateCode,
    ''' or an empty string if none matches or reading fails inside the Try. The reader is opened
    ''' before the Try, so an unopenable path raises to the caller. The match is tested when
    ''' Description is read, so Code must come before Description within an entry.
    ''' </summary>
    Public Shared Function CLNConditionCode(ByVal strFolPath As String, ByVal strUpdateCode As String) As String
        Dim objreader As StreamReader = New StreamReader(strFolPath)
        Dim strContents As String
        Dim strMessageType As String
        Dim strProductsQty As String = ""
        Dim strGroupID As String = ""
        Dim strUniqueRefNo As String = ""
        Dim objCommHeader As New Object
        Dim strMessageContents As New List(Of String)
        strMessageType = ""
        Dim strElement As String

        Dim strCode As String = ""
        Dim strDescription As String = ""

        Try
            strContents = objreader.ReadToEnd()
            ' Escaped markup is turned back into real tags so the IndexOf search below can
            ' find the elements. "&amp;" is left as it is.
            strContents = strContents.Replace("&quot;", Chr(34)).Replace("&apos;", "'").Replace("&lt;", "<").Replace("&gt;", ">").Replace("&#37;", "%")
            strContents = strContents.Trim()
            objreader.Close()
        Catch ex As Exception
            strContents = ""
        End Try
        ' 22 is the length of "</UpdateIndicatorData>", so each block is cut from its opening tag
        ' through its closing tag.
        Dim istartCountAdd As Integer = 22
        While strContents.IndexOf("<UpdateIndicatorData") > (-1)
            strMessageContents.Add(strContents.Substring(strContents.IndexOf("<UpdateIndicatorData"), strContents.IndexOf("</UpdateIndicatorData>") + istartCountAdd - strContents.IndexOf("<UpdateIndicatorData")))
            strContents = strContents.Substring(strContents.IndexOf("</UpdateIndicatorData>") + istartCountAdd)
        End While
        Dim blnMatchedRecordFound As Boolean = False
        For Each strMessage As String In strMessageContents
            Dim xmlDocMessage As XmlDocument = New XmlDocument
            xmlDocMessage.LoadXml(strMessage)
            Dim objNodeList As XmlNodeList
            Dim ptDeclarationDetails As XmlNodeList
            Dim objNode As XmlNode
            Dim objChildNodeList As XmlNodeList
            ptDeclarationDetails = xmlDocMessage.GetElementsByTagName("UpdateIndicator")
            For Each objNode In ptDeclarationDetails
                objNodeList = objNode.ChildNodes
                For Each objChildNode As XmlNode In objNodeList
                    objChildNodeList = objChildNode.ChildNodes
                    strElement = objChildNode.Name

                    If strElement <> "#text" Then
                        Select Case strElement
                            Case "Code"
                                strCode = objChildNode.InnerText.Trim
                            Case "Description"
                                strDescription = objChildNode.InnerText.Trim
                                ' strCode holds the last Code seen, even one from an earlier
                                ' entry. With entries (A, First) and (B, Second) and strUpdateCode
                                ' "B", "First" is read but not matched; "Second" matches and is
                                ' returned.
                                If strCode = strUpdateCode Then
                                    blnMatchedRecordFound = True
                                    Exit For
                                End If
                        End Select

                    End If
                Next
                If blnMatchedRecordFound Then
                    ' The Exit For in the Select only leaves the child loop, so this flag is
                    ' needed to stop scanning further entries and blocks.
                    Exit For
                End If
            Next
            If blnMatchedRecordFound Then Exit For
        Next
        Return If(blnMatchedRecordFound, strDescription, "")
    End Function

    ''' <summary>
    ''' Works like CLNConditionCode, but over ReasonForCancellationData blocks and their
    ''' ReasonForCancellation entries. It returns the Description that follows the matching Code, or
    ''' an empty string.
    ''' </summary>
    Public Shared Function CLNReason(ByVal strFolPath As String, ByVal strCNLReasonCode As String) As String
        Dim objreader As StreamReader = New StreamReader(strFolPath)
        Dim strContents As String
        Dim strMessageType As String
        Dim strProductsQty As String = ""
        Dim strGroupID As String = ""
        Dim strUniqueRefNo As String = ""
        Dim objCommHeader As New Object
        Dim strMessageContents As New List(Of String)
        strMessageType = ""
        Dim strElement As String

        Dim strCode As String = ""
        Dim strDescription As String = ""

        Try
            strContents = objreader.ReadToEnd()
            strContents = strContents.Replace("&quot;", Chr(34)).Replace("&apos;", "'").Replace("&lt;", "<").Replace("&gt;", ">").Replace("&#37;", "%")
            strContents = strContents.Trim()
            objreader.Close()
        Catch ex As Exception
            strContents = ""
        End Try
        ' 28 is the length of "</ReasonForCancellationData>".
        Dim istartCountAdd As Integer = 28
        While strContents.IndexOf("<ReasonForCancellationData") > (-1)
            strMessageContents.Add(strContents.Substring(strContents.IndexOf("<ReasonForCancellationData"), strContents.IndexOf("</ReasonForCancellationData>") + istartCountAdd - strContents.IndexOf("<ReasonForCancellationData")))
            strContents = strContents.Substring(strContents.IndexOf("</ReasonForCancellationData>") + istartCountAdd)
        End While
        Dim blnMatchedRecordFound As Boolean = False
        For Each strMessage As String In strMessageContents
            Dim xmlDocMessage As XmlDocument = New XmlDocument
            xmlDocMessage.LoadXml(strMessage)
            Dim objNodeList As XmlNodeList
            Dim ptDeclarationDetails As XmlNodeList
            Dim objNode As XmlNode
            Dim objChildNodeList As XmlNodeList
            ptDeclarationDetails = xmlDocMessage.GetElementsByTagName("ReasonForCancellation")
            For Each objNode In ptDeclarationDetails
                objNodeList = objNode.ChildNodes
                For Each objChildNode As XmlNode In objNodeList
                    objChildNodeList = objChildNode.ChildNodes
                    strElement = objChildNode.Name

                    If strElement <> "#text" Then
                        Select Case strElement
                            Case "Code"
                                strCode = objChildNode.InnerText.Trim
                            Case "Description"
                                strDescription = objChildNode.InnerText.Trim
                                If strCode = strCNLReasonCode Then
                                    blnMatchedRecordFound = True
                                    Exit For
                                End If
                        End Select

                    End If
                Next
                If blnMatchedRecordFound Then
                    Exit For
                End If
            Next
            If blnMatchedRecordFound Then Exit For
        Next
        Return If(blnMatchedRecordFound, strDescription, "")
    End Function

    ''' <summary>
    ''' Cuts strInput into pieces of iSize characters using Mid, which is 1-based, hence start + 1.
    ''' iSize must be above zero. The array is returned through the function-name variable.
    ''' </summary>
    Public Shared Function SplitBySize(ByVal strInput As String, ByVal iSize As Integer) As String()

        Dim input_len As Integer = strInput.Length
        ' "/" is floating division, and its result is rounded back to Integer before one more slot
        ' is added for a remainder. For length 10 and size 4, 2.5 rounds to 2, and adding 1 gives
        ' 3.
        Dim returnSize As Integer = input_len / iSize + IIf(input_len Mod iSize <> 0, 1, 0)
        ' ReDim takes an upper bound, so the array has returnSize + 1 slots. In the length-10
        ' example that is four slots: starts 0, 4 and 8 fill "abcd", "efgh" and "ij", and the last
        ' slot stays Nothing. When the length divides evenly, as with 8 and 4, start still reaches
        ' 8, and Mid returns an empty string for the last slot.
        ReDim SplitBySize(returnSize)
        Dim index As Integer = 0
        For start As Integer = 0 To input_len Step iSize
            SplitBySize.SetValue(Mid(strInput, start + 1, iSize), index)
            index += 1
        Next start
    End Function


    ''' <summary>
    ''' Loads the STATUS record for the job and CR number and deletes it only when its status type
    ''' is CQR or AQR. Returns True whenever no exception occurs, whether or not anything was
    ''' deleted, and False if loading or deleting throws.
    ''' </summary>
    Private Shared Function CheckAndClearStatusMessage(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String) As Boolean
        Try
            Dim objRejectionMessage As New RejectionMessage(strJobNumber, strCRNumber, strUserID, "STATUS")
            objRejectionMessage.LoadRecord(strJobNumber, strCRNumber, strUserID)
            If objRejectionMessage.Header.MessageType = "STATUS" AndAlso (objRejectionMessage.StatusHeader.StatusType = "CQR" Or objRejectionMessage.StatusHeader.StatusType = "AQR") Then
                objRejectionMessage.Delete()
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
