Imports TradEPermit.UC
Imports System.Text

''' <summary>
''' Writes the transport section of a declaration: the prefix's Transport element around a
''' cac:InwardTransport (Direction "IN") and a cac:OutwardTransport (Direction "OU"), with the
''' elements the response readers read back under them.
''' </summary>
Public Class TransportXML

    ''' <summary>
    ''' Opens the section: "&lt;ipt:Transport&gt;" for "ipt". The code is checked like the siblings'.
    ''' </summary>
    Public Shared Function WriteTransportHeader(ByVal strCode As String) As String
        Return "<" & WriterText.CheckCode(strCode) & ":Transport>"
    End Function

    ''' <summary>
    ''' Closes the section opened by WriteTransportHeader.
    ''' </summary>
    Public Shared Function WriteTransportFooter(ByVal strCode As String) As String
        Return "</" & WriterText.CheckCode(strCode) & ":Transport>"
    End Function

    ''' <summary>
    ''' The cac:InwardTransport of each inward transport that holds a value; "" when there is none,
    ''' so callers write the section only when one of the directions is not empty. A certificate of
    ''' origin (coo) carries no inward transport, so it always gets "".
    ''' </summary>
    Public Shared Function WriteInTransport(ByVal objTransports As Transports, ByVal strCode As String) As String
        strCode = WriterText.CheckCode(strCode)
        If strCode = "coo" Then Return ""
        Return writeTransports(objTransports, "IN", strCode)
    End Function

    ''' <summary>
    ''' The cac:OutwardTransport of each outward transport that holds a value; "" when there is
    ''' none. An inward payment (ipt) carries no outward transport, so it always gets "". Only inp
    ''' carries the vessel location, and coo no additional vessel information.
    ''' </summary>
    Public Shared Function WriteOutTransport(ByVal objTransports As Transports, ByVal strCode As String) As String
        strCode = WriterText.CheckCode(strCode)
        If strCode = "ipt" Then Return ""
        Return writeTransports(objTransports, "OU", strCode)
    End Function

    ''' <summary>
    ''' The archive form of the inward transports: the archive keeps them as WriteInTransport
    ''' writes them, and the archive readers read them back the same way.
    ''' </summary>
    Public Shared Function WriteArchiveInTransport(ByVal objTransports As Transports, ByVal strCode As String) As String
        Return WriteInTransport(objTransports, strCode)
    End Function

    ''' <summary>
    ''' The archive form of the outward transports, as WriteOutTransport writes them.
    ''' </summary>
    Public Shared Function WriteArchiveOutTransport(ByVal objTransports As Transports, ByVal strCode As String) As String
        Return WriteOutTransport(objTransports, strCode)
    End Function

    ''' <summary>
    ''' The blocks of the transports of one direction ("IN" or "OU"); blank values are left out,
    ''' and a transport with no value at all gives no block.
    ''' </summary>
    Private Shared Function writeTransports(ByVal objTransports As Transports, ByVal strDirection As String, ByVal strCode As String) As String
        Dim strBuilder As New StringBuilder
        For Each objTransport As Transport In objTransports
            If Trim(objTransport.Direction).ToUpper = strDirection Then
                Dim strMeans As String = WriterText.Wrap("cac:TransportMode", WriterText.Element("cbc:ModeCode", objTransport.TransportModeCode) &
                                                      WriterText.Element("cbc:ConveyanceReferenceNumber", objTransport.TransportID) &
                                                      WriterText.Element("cbc:TransportIdentifier", objTransport.VesselName)) &
                                         WriterText.Element("cbc:MAWBOUCROBLNumber", objTransport.MAWBOUCROBLNumber)
                If strDirection = "IN" Then
                    strBuilder.Append(WriterText.Wrap("cac:InwardTransport", WriterText.Wrap("cac:TransportMeans", strMeans) &
                                                   WriterText.DateElement("cbc:ArrivalDate", objTransport.ArrivalDate) &
                                                   WriterText.Element("cbc:LoadingPort", objTransport.LoadingPort)))
                Else
                    If strCode = "inp" Then
                        strMeans = strMeans & WriterText.Wrap("cac:VesselLocation", WriterText.Element("cbc:LocationCode", objTransport.VesselLocationCode) &
                                                           WriterText.Element("cbc:LocationName", objTransport.VesselLocationName))
                    End If
                    Dim strVessel As String = ""
                    If strCode <> "coo" Then
                        strVessel = WriterText.Wrap("cac:AdditionalVesselInformation", WriterText.Element("cbc:VesselType", objTransport.VesselType) &
                                                 WriterText.NumberElement("cbc:NetRegisterTonnage", objTransport.NetRegisterTonnage, "0.###") &
                                                 WriterText.Element("cbc:VesselNationality", objTransport.VesselNationality) &
                                                 WriterText.Wrap("cac:TowingVessel", WriterText.Element("cbc:VesselID", objTransport.TowingVesselID) &
                                                              WriterText.Element("cbc:VesselName", objTransport.TowingVesselName)) &
                                                 WriterText.Element("cbc:LoadingNextPort", objTransport.LoadingNextPort) &
                                                 WriterText.Element("cbc:LoadingFinalPort", objTransport.LoadingFinalPort))
                    End If
                    strBuilder.Append(WriterText.Wrap("cac:OutwardTransport", WriterText.Wrap("cac:TransportMeans", strMeans) & strVessel &
                                                   WriterText.DateElement("cbc:DepartureDate", objTransport.DepartureDate) &
                                                   WriterText.Element("cbc:DischargePort", objTransport.DischargePort) &
                                                   WriterText.Element("cbc:FinalDestinationCountry", objTransport.FinalDestinationCountry)))
                End If
            End If
        Next
        Return strBuilder.ToString
    End Function

    ''' <summary>
    ''' Report form: a Transport element with one cac:InwardTransport and one cac:OutwardTransport,
    ''' each from the first transport of its direction, and every element always written (empty
    ''' when the value is blank or there is no transport of that direction) so the printed layout
    ''' stays fixed.
    ''' </summary>
    Public Shared Function WriteTransportReport(ByVal objTransports As Transports) As String
        Dim strBuilder As New StringBuilder
        Dim objInward As Transport = Nothing
        Dim objOutward As Transport = Nothing
        For Each objTransport As Transport In objTransports
            If objInward Is Nothing And Trim(objTransport.Direction).ToUpper = "IN" Then objInward = objTransport
            If objOutward Is Nothing And Trim(objTransport.Direction).ToUpper = "OU" Then objOutward = objTransport
        Next
        If objInward Is Nothing Then objInward = New Transport
        If objOutward Is Nothing Then objOutward = New Transport
        strBuilder.Append("<Transport><cac:InwardTransport>")
        strBuilder.Append(writeReportMeans(objInward))
        strBuilder.Append(WriterText.ReportElement("cbc:ArrivalDate", objInward.ArrivalDate))
        strBuilder.Append(WriterText.ReportElement("cbc:LoadingPort", objInward.LoadingPort))
        strBuilder.Append("</cac:InwardTransport><cac:OutwardTransport>")
        strBuilder.Append(writeReportMeans(objOutward))
        strBuilder.Append(WriterText.ReportElement("cbc:LocationCode", objOutward.VesselLocationCode))
        strBuilder.Append(WriterText.ReportElement("cbc:LocationName", objOutward.VesselLocationName))
        strBuilder.Append(WriterText.ReportElement("cbc:VesselType", objOutward.VesselType))
        strBuilder.Append(WriterText.ReportElement("cbc:NetRegisterTonnage", IIf(objOutward.NetRegisterTonnage > 0, Format(objOutward.NetRegisterTonnage, "0.###"), "")))
        strBuilder.Append(WriterText.ReportElement("cbc:VesselNationality", objOutward.VesselNationality))
        strBuilder.Append(WriterText.ReportElement("cbc:VesselID", objOutward.TowingVesselID))
        strBuilder.Append(WriterText.ReportElement("cbc:VesselName", objOutward.TowingVesselName))
        strBuilder.Append(WriterText.ReportElement("cbc:LoadingNextPort", objOutward.LoadingNextPort))
        strBuilder.Append(WriterText.ReportElement("cbc:LoadingFinalPort", objOutward.LoadingFinalPort))
        strBuilder.Append(WriterText.ReportElement("cbc:DepartureDate", objOutward.DepartureDate))
        strBuilder.Append(WriterText.ReportElement("cbc:DischargePort", objOutward.DischargePort))
        strBuilder.Append(WriterText.ReportElement("cbc:FinalDestinationCountry", objOutward.FinalDestinationCountry))
        strBuilder.Append("</cac:OutwardTransport></Transport>")
        Return strBuilder.ToString
    End Function

    ''' <summary>
    ''' Report form of the mode, voyage, vessel and MAWB/OUCR/OBL number of a transport.
    ''' </summary>
    Private Shared Function writeReportMeans(ByVal objTransport As Transport) As String
        Return WriterText.ReportElement("cbc:ModeCode", objTransport.TransportModeCode) &
               WriterText.ReportElement("cbc:ConveyanceReferenceNumber", objTransport.TransportID) &
               WriterText.ReportElement("cbc:TransportIdentifier", objTransport.VesselName) &
               WriterText.ReportElement("cbc:MAWBOUCROBLNumber", objTransport.MAWBOUCROBLNumber)
    End Function
End Class
