Imports System.Text
Imports TradEPermit.UC

''' <summary>
''' Writes the amendment of an update for the update report, after the permit section. Like the
''' other report writers it writes every element, empty ones included, with the cac and cbc prefixes
''' that the report's root element declares.
''' </summary>
Public Class AmendmentXML

    ''' <summary>
    ''' The Amendment element: the number of amended fields, one SCUpdateInformation per summary code
    ''' entry, the validity extension indicator, then the extension reasons and the amendment reasons.
    ''' </summary>
    Public Shared Function WriteReportXML(ByVal objAmendment As Amendment) As String
        Dim sbDetails As New StringBuilder
        sbDetails.Append("<cac:Amendment>")
        sbDetails.Append("<cbc:NumberOfAmended>" & CStr(objAmendment.NumberOfAmendedFields) & "</cbc:NumberOfAmended>")
        For Each objSCIn As UpdatePermitSCInformation In objAmendment.SCUpdateInformations
            sbDetails.Append("<cac:SCUpdateInformation>")
            sbDetails.Append("<cbc:UpdateSummaryCode>" & WriterText.Escape(objSCIn.UpdateSummaryCode1) & "</cbc:UpdateSummaryCode>")
            sbDetails.Append("<cbc:UpdateSummaryCode>" & WriterText.Escape(objSCIn.UpdateSummaryCode2) & "</cbc:UpdateSummaryCode>")
            sbDetails.Append("<cbc:UpdateSummaryCode>" & WriterText.Escape(objSCIn.UpdateSummaryCode3) & "</cbc:UpdateSummaryCode>")
            sbDetails.Append("<cbc:UpdateSummaryCode>" & WriterText.Escape(objSCIn.UpdateSummaryCode4) & "</cbc:UpdateSummaryCode>")
            sbDetails.Append("<cbc:UpdateSummaryCode>" & WriterText.Escape(objSCIn.UpdateSummaryCode5) & "</cbc:UpdateSummaryCode>")
            sbDetails.Append("<cbc:UpdateType>" & WriterText.Escape(objSCIn.UpdateType) & "</cbc:UpdateType>")
            sbDetails.Append("</cac:SCUpdateInformation>")
        Next
        sbDetails.Append("<cbc:PermitValidityExtensionIndicator>" & CStr(objAmendment.PermitValidityExtensionIndicator).ToLower & "</cbc:PermitValidityExtensionIndicator>")
        For Each objReason As AmendmentReasons In objAmendment.ExtensionReasonsS
            sbDetails.Append("<cbc:ExtensionReason>" & WriterText.Escape(objReason.Reason) & "</cbc:ExtensionReason>")
        Next
        For Each objReason As AmendmentReasons In objAmendment.AmendmentReasonsS
            sbDetails.Append("<cbc:AmendmentReason>" & WriterText.Escape(objReason.Reason) & "</cbc:AmendmentReason>")
        Next
        sbDetails.Append("</cac:Amendment>")
        Return sbDetails.ToString()
    End Function
End Class
