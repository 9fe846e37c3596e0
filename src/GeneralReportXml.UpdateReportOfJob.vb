' Builds a one-record XML update report for a job's permit and writes it to UpdateReport.xml in
' the directory returned by the registry reader, replacing any earlier file. The message type
' picks one of four permit loaders, which loads the record for the job, CR number and user. Permit
' and summary figures are copied into local strings only when the loaded permit number is longer
' than one character. Otherwise, and for an unmatched message type, the defaults stay: Status and
' Update read "Not Approved" and the other permit fields are empty. The strings are then joined
' into markup and written to disk in one write.
Imports System.IO
Imports System.Text
Imports TradEPermit.UC

Partial Public Class GeneralReportXml

#Region "Update Report"

    ''' <summary>
    ''' Returns nothing; the file on disk is the result. Any exception from loading, building or
    ''' writing reaches the caller through the rethrow at the end.
    ''' </summary>
    Public Overloads Shared Sub WriteUpdateXML(ByVal strJobNumber As String, _
                                    strCRNumber As String, _
                                    strUserID As String, _
                                    strMessageType As String)
        ' Every field starts with a default, so the XML always carries every element. When no
        ' permit is found, ApprovalDate, PermitNo and the totals are written as empty elements,
        ' and Status and Update as "Not Approved".
        Dim strApprovalDate As String = ""
        Dim strPermitNumber As String = ""
        Dim strPermitStatus As String = "Not Approved"
        Dim strUpdate As String = "Not Approved"
        Dim strReferenceFrom As String = ""
        Dim strTotCustomsDuty As String = ""
        Dim strTotExciseDuty As String = ""
        Dim strTotGST As String = ""
        Dim strTotCIFFOB As String = ""
        Dim strTotAmtPaid As String = ""
        Dim strPermitDeclarationType As String = ""
        Try

            ' A message type other than these four codes skips loading entirely. The file is still
            ' written, with the defaults and the given code in MessageType.
            Select Case strMessageType
                Case "IPTUPD"
                    'Load In Payment
                    Dim objInPayment As New InPaymentUpdatePermit(strJobNumber, strCRNumber, strUserID)
                    ' The loader gets the same three keys in its constructor and again in
                    ' LoadRecord. The Permit and header values are read only after this call.
                    objInPayment.LoadRecord(strJobNumber, strCRNumber, strUserID)
                    ' A permit number of length 0 or 1 counts as no approved permit. For example,
                    ' "" or "X" keeps "Not Approved", while any number of two or more characters
                    ' marks the job approved. If PermitNumber is Nothing, .Length throws and the
                    ' exception reaches the caller.
                    If objInPayment.Permit.PermitNumber.Length > 1 Then
                        strPermitDeclarationType = objInPayment.InPayment.HeaderDeclarationType
                        strApprovalDate = objInPayment.Permit.PermitApprovalDate.ToString
                        strPermitNumber = objInPayment.Permit.PermitNumber
                        strPermitStatus = "Approved"
                        strUpdate = "Approved"
                        ' The header's previous permit number is carried into ReferenceFrom. It is
                        ' the only header value besides the declaration type that goes into the
                        ' report.
                        strReferenceFrom = objInPayment.InPayment.HeaderPreviousPermitNumber
                        strTotCustomsDuty = objInPayment.InPayment.Summary.TotalCustomsDutyAmount.ToString
                        strTotExciseDuty = objInPayment.InPayment.Summary.TotalExciseDutyAmount.ToString
                        strTotGST = objInPayment.InPayment.Summary.TotalGoodsServicesTaxAmount.ToString
                        strTotCIFFOB = objInPayment.InPayment.Summary.TotalCIFFOBAmount.ToString
                        strTotAmtPaid = objInPayment.InPayment.Summary.TotalAmountPayable.ToString
                        objInPayment = Nothing
                    End If
                ' Same steps as the IPTUPD branch, run against the non-payment loader and its
                ' InNonPayment header and summary.
                Case "INPUPD"
                    'Load In Non Payment
                    Dim objInNonPayment As New InNonPaymentUpdatePermit(strJobNumber, strCRNumber, strUserID)
                    objInNonPayment.LoadRecord(strJobNumber, strCRNumber, strUserID)
                    If objInNonPayment.Permit.PermitNumber.Length > 1 Then
                        strPermitDeclarationType = objInNonPayment.InNonPayment.HeaderDeclarationType
                        strApprovalDate = objInNonPayment.Permit.PermitApprovalDate.ToString
                        strPermitNumber = objInNonPayment.Permit.PermitNumber
                        strPermitStatus = "Approved"
                        strUpdate = "Approved"
                        strReferenceFrom = objInNonPayment.InNonPayment.HeaderPreviousPermitNumber
                        strTotCustomsDuty = objInNonPayment.InNonPayment.Summary.TotalCustomsDutyAmount.ToString
                        strTotExciseDuty = objInNonPayment.InNonPayment.Summary.TotalExciseDutyAmount.ToString
                        strTotGST = objInNonPayment.InNonPayment.Summary.TotalGoodsServicesTaxAmount.ToString
                        strTotCIFFOB = objInNonPayment.InNonPayment.Summary.TotalCIFFOBAmount.ToString
                        strTotAmtPaid = objInNonPayment.InNonPayment.Summary.TotalAmountPayable.ToString
                        objInNonPayment = Nothing
                    End If
                ' Same steps again, with the outward loader and its Outward header and summary.
                Case "OUTUPD"
                    'Load Outward
                    Dim objOutward As New OutwardUpdatePermit(strJobNumber, strCRNumber, strUserID)
                    objOutward.LoadRecord(strJobNumber, strCRNumber, strUserID)
                    If objOutward.Permit.PermitNumber.Length > 1 Then
                        strPermitDeclarationType = objOutward.Outward.HeaderDeclarationType
                        strApprovalDate = objOutward.Permit.PermitApprovalDate.ToString
                        strPermitNumber = objOutward.Permit.PermitNumber
                        strPermitStatus = "Approved"
                        strUpdate = "Approved"
                        strReferenceFrom = objOutward.Outward.HeaderPreviousPermitNumber
                        strTotCustomsDuty = objOutward.Outward.Summary.TotalCustomsDutyAmount.ToString
                        strTotExciseDuty = objOutward.Outward.Summary.TotalExciseDutyAmount.ToString
                        strTotGST = objOutward.Outward.Summary.TotalGoodsServicesTaxAmount.ToString
                        strTotCIFFOB = objOutward.Outward.Summary.TotalCIFFOBAmount.ToString
                        strTotAmtPaid = objOutward.Outward.Summary.TotalAmountPayable.ToString
                        objOutward = Nothing
                    End If
                ' Same steps for the transhipment movement loader and its TranshipmentMovement
                ' header and summary.
                Case "TNPUPD"
                    'Load Transhipment Movement
                    Dim objTNP As New TranshipmentMovementUpdatePermit(strJobNumber, strCRNumber, strUserID)
                    objTNP.LoadRecord(strJobNumber, strCRNumber, strUserID)
                    If objTNP.Permit.PermitNumber.Length > 1 Then
                        strPermitDeclarationType = objTNP.TranshipmentMovement.HeaderDeclarationType
                        strApprovalDate = objTNP.Permit.PermitApprovalDate.ToString
                        strPermitNumber = objTNP.Permit.PermitNumber
                        strPermitStatus = "Approved"
                        strUpdate = "Approved"
                        strReferenceFrom = objTNP.TranshipmentMovement.HeaderPreviousPermitNumber
                        strTotCustomsDuty = objTNP.TranshipmentMovement.Summary.TotalCustomsDutyAmount.ToString
                        strTotExciseDuty = objTNP.TranshipmentMovement.Summary.TotalExciseDutyAmount.ToString
                        strTotGST = objTNP.TranshipmentMovement.Summary.TotalGoodsServicesTaxAmount.ToString
                        strTotCIFFOB = objTNP.TranshipmentMovement.Summary.TotalCIFFOBAmount.ToString
                        strTotAmtPaid = objTNP.TranshipmentMovement.Summary.TotalAmountPayable.ToString
                        objTNP = Nothing
                    End If
            End Select

            'Start Write Out To xml
            Dim stb As New StringBuilder
            ' Values that may hold markup characters are escaped before they are concatenated
            ' into the markup. The file always holds
            ' exactly one UpdateReport inside UpdateReports, in this element order.
            stb.Append("<UpdateReports><UpdateReport>")
            stb.Append("<JobNumber>" & System.Security.SecurityElement.Escape(strJobNumber) & "</JobNumber>")
            stb.Append("<MessageType>" & strMessageType & "</MessageType>")
            stb.Append("<DeclarationType>" & System.Security.SecurityElement.Escape(strPermitDeclarationType) & "</DeclarationType>")
            stb.Append("<ApprovalDate>" & strApprovalDate & "</ApprovalDate>")
            stb.Append("<PermitNo>" & strPermitNumber & "</PermitNo>")
            ' Status and Update always carry the same text, because every branch sets both
            ' together and both share the same default.
            stb.Append("<Status>" & strPermitStatus & "</Status>")
            stb.Append("<Update>" & strUpdate & "</Update>")
            stb.Append("<ReferenceFrom>" & System.Security.SecurityElement.Escape(strReferenceFrom) & "</ReferenceFrom>")
            ' Each total is the summary amount's ToString text, or an empty element when no permit
            ' was loaded.
            stb.Append("<TOTCustomsDuty>" & strTotCustomsDuty & "</TOTCustomsDuty>")
            stb.Append("<TOTExciseDutyAmt>" & strTotExciseDuty & "</TOTExciseDutyAmt>")
            stb.Append("<TOTGSTAmt>" & strTotGST & "</TOTGSTAmt>")
            stb.Append("<TOTCIFFOB>" & strTotCIFFOB & "</TOTCIFFOB>")
            stb.Append("<TOTAmtPaid>" & strTotAmtPaid & "</TOTAmtPaid>")
            stb.Append("</UpdateReport></UpdateReports>")


            ' The directory string and the file name are joined by plain concatenation, so the
            ' directory value must end with a path separator for the file to land inside that
            ' directory.
            Dim strPath As String = CalnoRix.Utilities.CalnoRixRegReader.getDatabaseDirectory & "UpdateReport.xml"
            ' Removing an existing report means the file only ever holds the latest job's single
            ' report and never mixes it with earlier ones.
            If File.Exists(strPath) = True Then
                File.Delete(strPath)
            End If
            ' A StreamWriter opened on a path writes UTF-8 text, and Close flushes the builder's
            ' content to disk.
            Dim objFiles As New StreamWriter(strPath)
            objFiles.Write(stb)
            objFiles.Close()

        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its original stack trace, so callers
            ' see where the failure actually happened.
            Throw
        Finally

        End Try
    End Sub

#End Region

End Class
