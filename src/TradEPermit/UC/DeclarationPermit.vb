Imports CalnoRix.Utilities

Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A permit received for a job: the approved declaration (for an update permit with its
    ''' update part) and its Permit, all saved under the job's keys, with the Header... values
    ''' the reports read.
    ''' </summary>
    Public MustInherit Class DeclarationPermit(Of T As Declaration)
        Inherits DeclarationView

        ''' <summary>The approved declaration.</summary>
        Protected ReadOnly mobjDeclaration As T
        ''' <summary>The update part of an update permit; Nothing for the others.</summary>
        Protected mobjUpdate As Update

        ''' <summary>The permit granted, with its approval conditions.</summary>
        Public Property Permit As Permit

        ''' <summary>The permit of the job with the declaration given.</summary>
        Protected Sub New(ByVal objDeclaration As T)
            mobjDeclaration = objDeclaration
            Permit = New Permit(objDeclaration.Header.JobNumber, objDeclaration.Header.CRNumber, objDeclaration.Header.UserID)
        End Sub

        ''' <summary>The approved declaration.</summary>
        Protected Overrides ReadOnly Property Declared As Declaration
            Get
                Return mobjDeclaration
            End Get
        End Property

        ''' <summary>The permit number.</summary>
        Public Overrides ReadOnly Property HeaderPermitNumber As String
            Get
                Return Permit.PermitNumber
            End Get
        End Property

        ''' <summary>The permit's approval date, dd/MM/yyyy; empty when unset.</summary>
        Public ReadOnly Property HeaderApprovalDate As String
            Get
                Return DateText(Permit.PermitApprovalDate)
            End Get
        End Property

        ''' <summary>The permit's certificate number.</summary>
        Public ReadOnly Property HeaderCertificateNumber As String
            Get
                Return Permit.CertificateNumber
            End Get
        End Property

        ''' <summary>The arrival date of the inward transport, dd/MM/yyyy; empty when unset.</summary>
        Public ReadOnly Property HeaderArrivalDate As String
            Get
                Return DateText(TransportOf("IN").ArrivalDate)
            End Get
        End Property

        ''' <summary>The GST percent of the first item.</summary>
        Public ReadOnly Property HeaderGSTRate As String
            Get
                If Declared.Items.Count = 0 Then Return ""
                Return Declared.Items(0).GoodsServicesTaxPercent.ToString()
            End Get
        End Property

        ''' <summary>Line 1 of the importer's (IM) name.</summary>
        Public ReadOnly Property HeaderImporterPartyName1 As String
            Get
                Return PartyOf("IM").PartyName1
            End Get
        End Property

        ''' <summary>Line 2 of the importer's (IM) name.</summary>
        Public ReadOnly Property HeaderImporterPartyName2 As String
            Get
                Return PartyOf("IM").PartyName2
            End Get
        End Property

        ''' <summary>Line 3 of the importer's (IM) name.</summary>
        Public ReadOnly Property HeaderImporterPartyName3 As String
            Get
                Return PartyOf("IM").PartyName3
            End Get
        End Property

        ''' <summary>Line 1 of the exporter's (EX) name.</summary>
        Public ReadOnly Property HeaderExporterPartyName1 As String
            Get
                Return PartyOf("EX").PartyName1
            End Get
        End Property

        ''' <summary>Line 2 of the exporter's (EX) name.</summary>
        Public ReadOnly Property HeaderExporterPartyName2 As String
            Get
                Return PartyOf("EX").PartyName2
            End Get
        End Property

        ''' <summary>Line 3 of the exporter's (EX) name.</summary>
        Public ReadOnly Property HeaderExporterPartyName3 As String
            Get
                Return PartyOf("EX").PartyName3
            End Get
        End Property

        ''' <summary>Line 1 of the inward carrier agent's (CG) name.</summary>
        Public ReadOnly Property HeaderInCarrierAgentName1 As String
            Get
                Return PartyOf("CG").PartyName1
            End Get
        End Property

        ''' <summary>Line 2 of the inward carrier agent's (CG) name.</summary>
        Public ReadOnly Property HeaderInCarrierAgentName2 As String
            Get
                Return PartyOf("CG").PartyName2
            End Get
        End Property

        ''' <summary>Line 3 of the inward carrier agent's (CG) name.</summary>
        Public ReadOnly Property HeaderInCarrierAgentName3 As String
            Get
                Return PartyOf("CG").PartyName3
            End Get
        End Property

        ''' <summary>Line 1 of the outward carrier agent's (CA) name.</summary>
        Public ReadOnly Property HeaderOutCarrierAgentName1 As String
            Get
                Return PartyOf("CA").PartyName1
            End Get
        End Property

        ''' <summary>Line 2 of the outward carrier agent's (CA) name.</summary>
        Public ReadOnly Property HeaderOutCarrierAgentName2 As String
            Get
                Return PartyOf("CA").PartyName2
            End Get
        End Property

        ''' <summary>Line 3 of the outward carrier agent's (CA) name.</summary>
        Public ReadOnly Property HeaderOutCarrierAgentName3 As String
            Get
                Return PartyOf("CA").PartyName3
            End Get
        End Property

        ''' <summary>The origin country of the first item.</summary>
        Public ReadOnly Property HeaderInCountryOfOrigin As String
            Get
                If Declared.Items.Count = 0 Then Return ""
                Return Declared.Items(0).CountryOrigin
            End Get
        End Property

        ''' <summary>The final destination country of the outward transport.</summary>
        Public ReadOnly Property HeaderOutCountryOfDestination As String
            Get
                Return TransportOf("OU").FinalDestinationCountry
            End Get
        End Property

        ''' <summary>The loading port of the inward transport.</summary>
        Public ReadOnly Property HeaderInPortOfLoading As String
            Get
                Return TransportOf("IN").LoadingPort
            End Get
        End Property

        ''' <summary>The loading port of the inward transport.</summary>
        Public ReadOnly Property HeaderLoadingPort As String
            Get
                Return TransportOf("IN").LoadingPort
            End Get
        End Property

        ''' <summary>The discharge port of the outward transport.</summary>
        Public ReadOnly Property HeaderOutPortOfDischarge As String
            Get
                Return TransportOf("OU").DischargePort
            End Get
        End Property

        ''' <summary>The voyage or flight number of the inward transport.</summary>
        Public ReadOnly Property HeaderInVesselFlightNumber As String
            Get
                Return TransportOf("IN").TransportID
            End Get
        End Property

        ''' <summary>The voyage or flight number of the inward transport.</summary>
        Public ReadOnly Property HeaderVesselFlightNumber As String
            Get
                Return TransportOf("IN").TransportID
            End Get
        End Property

        ''' <summary>The voyage or flight number of the outward transport.</summary>
        Public ReadOnly Property HeaderOutVesselFlightNumber As String
            Get
                Return TransportOf("OU").TransportID
            End Get
        End Property

        ''' <summary>The MAWB or OBL number of the inward transport.</summary>
        Public ReadOnly Property HeaderInMAWBOBL As String
            Get
                Return HeaderInMAWBOUCROBLNumber
            End Get
        End Property

        ''' <summary>The MAWB or OBL number of the inward transport.</summary>
        Public ReadOnly Property HeaderOBLMAWB As String
            Get
                Return HeaderInMAWBOUCROBLNumber
            End Get
        End Property

        ''' <summary>The MAWB or OBL number of the outward transport.</summary>
        Public ReadOnly Property HeaderOutMAWBOBL As String
            Get
                Return HeaderOutMAWBOUCROBLNumber
            End Get
        End Property

        ''' <summary>The inward HAWB or HBL number of the first item.</summary>
        Public ReadOnly Property HeaderInHAWBHBL As String
            Get
                Return HeaderInHAWBHUCRHBLNumber
            End Get
        End Property

        ''' <summary>The outward HAWB or HBL number of the first item.</summary>
        Public ReadOnly Property HeaderOutHAWBHBL As String
            Get
                Return HeaderOutHAWBHUCRHBLNumber
            End Get
        End Property

        ''' <summary>The code of the cargo's receipt location.</summary>
        Public ReadOnly Property HeaderPlaceOfReceipt As String
            Get
                Return Declared.Cargo.ReceiptLocationCode
            End Get
        End Property

        ''' <summary>The code of the cargo's release location.</summary>
        Public ReadOnly Property HeaderPlaceOfRelease As String
            Get
                Return Declared.Cargo.ReleaseLocationCode
            End Get
        End Property

        ''' <summary>The summary's number of items.</summary>
        Public ReadOnly Property HeaderTotalNumberOfItems As String
            Get
                Return Declared.Summary.NumberOfItems.ToString()
            End Get
        End Property

        ''' <summary>The summary's total CIF/FOB value, two decimals.</summary>
        Public ReadOnly Property HeaderTotalCIFFOB As String
            Get
                Return AmountText(Declared.Summary.TotalCIFFOBAmount)
            End Get
        End Property

        ''' <summary>The summary's total GST, two decimals.</summary>
        Public ReadOnly Property HeaderTotalGST As String
            Get
                Return AmountText(Declared.Summary.TotalGoodsServicesTaxAmount)
            End Get
        End Property

        ''' <summary>The summary's total excise duty, two decimals.</summary>
        Public ReadOnly Property HeaderTotalExciseDutyAmount As String
            Get
                Return AmountText(Declared.Summary.TotalExciseDutyAmount)
            End Get
        End Property

        ''' <summary>The summary's total customs duty, two decimals.</summary>
        Public ReadOnly Property HeaderTotalCustomsDutyAmount As String
            Get
                Return AmountText(Declared.Summary.TotalCustomsDutyAmount)
            End Get
        End Property

        ''' <summary>The summary's total amount payable, two decimals.</summary>
        Public ReadOnly Property HeaderTotalAmountPaid As String
            Get
                Return AmountText(Declared.Summary.TotalAmountPayable)
            End Get
        End Property

        ''' <summary>A date as dd/MM/yyyy; empty for MinDate.</summary>
        Private Shared Function DateText(ByVal dteValue As Date) As String
            If dteValue = CalnoRixConstant.MinDate Then Return ""
            Return dteValue.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>An amount with two decimals and a point.</summary>
        Private Shared Function AmountText(ByVal dblValue As Double) As String
            Return dblValue.ToString("0.00", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Loads the declaration of the job under the message type and its other parts.</summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String, ByVal strMessageType As String)
            mobjDeclaration.LoadRecord(strJobNumber, strCRNumber, strUserID, strMessageType)
            LoadParts(strJobNumber, strCRNumber, strUserID)
        End Sub

        ''' <summary>Loads the permit of the job under the message type it was made with.</summary>
        Public Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            LoadRecord(strJobNumber, strCRNumber, strUserID, mobjDeclaration.Header.MessageType)
        End Sub

        ''' <summary>Loads the parts beside the declaration: the permit and any update part.</summary>
        Private Sub LoadParts(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            Permit.JobNumber = strJobNumber
            Permit.CRNumber = strCRNumber
            Permit.UserID = strUserID
            Permit.LoadRecord()
            If mobjUpdate IsNot Nothing Then mobjUpdate.LoadRecord(strJobNumber, strCRNumber, strUserID)
        End Sub

        ''' <summary>Saves the declaration (the header under its message type) and the other parts.</summary>
        Public Sub Update()
            mobjDeclaration.Update()
            SaveParts()
        End Sub

        ''' <summary>Saves the declaration (the header as the job's only one) and the other parts.</summary>
        Public Sub Update_MessageType()
            mobjDeclaration.Update_MessageType()
            SaveParts()
        End Sub

        ''' <summary>Saves the permit and any update part under the job's keys.</summary>
        Private Sub SaveParts()
            Permit.JobNumber = mobjDeclaration.Header.JobNumber
            Permit.CRNumber = mobjDeclaration.Header.CRNumber
            Permit.UserID = mobjDeclaration.Header.UserID
            Permit.Update()
            If mobjUpdate IsNot Nothing Then
                mobjUpdate.JobNumber = Permit.JobNumber
                mobjUpdate.CRNumber = Permit.CRNumber
                mobjUpdate.UserID = Permit.UserID
                mobjUpdate.Update()
            End If
        End Sub
    End Class
End Namespace
