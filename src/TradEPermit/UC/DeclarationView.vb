Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' The Header... values that the reports read, worked out from the parts of a declaration:
    ''' its header, its parties (IM importer, EX exporter), its transports (Direction "IN" inward,
    ''' "OU" outward), its first item and its first invoice.
    ''' </summary>
    Public MustInherit Class DeclarationView
        ''' <summary>The declaration the values are read from.</summary>
        Protected MustOverride ReadOnly Property Declared As Declaration

        ''' <summary>The status of the declaration's TradeNet message.</summary>
        Public ReadOnly Property TradeNetMessageStatus As String
            Get
                Return Declared.TradeNetMessage.MessageStatus
            End Get
        End Property

        ''' <summary>The job number of the header.</summary>
        Public ReadOnly Property HeaderJobNumber As String
            Get
                Return Declared.Header.JobNumber
            End Get
        End Property

        ''' <summary>The user ID of the header.</summary>
        Public ReadOnly Property HeaderUserID As String
            Get
                Return Declared.Header.UserID
            End Get
        End Property

        ''' <summary>The message type of the header.</summary>
        Public ReadOnly Property HeaderMessageType As String
            Get
                Return Declared.Header.MessageType
            End Get
        End Property

        ''' <summary>The message reference of the header.</summary>
        Public ReadOnly Property HeaderMessageReference As String
            Get
                Return Declared.Header.MessageReference
            End Get
        End Property

        ''' <summary>The declaration type of the header.</summary>
        Public ReadOnly Property HeaderDeclarationType As String
            Get
                Return Declared.Header.DeclarationType
            End Get
        End Property

        ''' <summary>The previous permit number of the header.</summary>
        Public ReadOnly Property HeaderPreviousPermitNumber As String
            Get
                Return Declared.Header.PreviousPermitNumber
            End Get
        End Property

        ''' <summary>The permit number: none for a declaration not yet approved.</summary>
        Public Overridable ReadOnly Property HeaderPermitNumber As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>Line 1 of the importer's (IM) name.</summary>
        Public ReadOnly Property HeaderImporterName As String
            Get
                Return PartyOf("IM").PartyName1
            End Get
        End Property

        ''' <summary>Line 1 of the exporter's (EX) name.</summary>
        Public ReadOnly Property HeaderExporterName As String
            Get
                Return PartyOf("EX").PartyName1
            End Get
        End Property

        ''' <summary>Line 1 of the supplier or manufacturer name of the first invoice.</summary>
        Public ReadOnly Property HeaderSupplierManufacturerName As String
            Get
                If Declared.Invoices.Count = 0 Then Return ""
                Return Declared.Invoices(0).SupplierManufacturerName1
            End Get
        End Property

        ''' <summary>The vessel name of the inward transport.</summary>
        Public ReadOnly Property HeaderInVesselName As String
            Get
                Return TransportOf("IN").VesselName
            End Get
        End Property

        ''' <summary>The vessel name of the outward transport.</summary>
        Public ReadOnly Property HeaderOutVesselName As String
            Get
                Return TransportOf("OU").VesselName
            End Get
        End Property

        ''' <summary>The MAWB, OUCR or OBL number of the inward transport.</summary>
        Public ReadOnly Property HeaderInMAWBOUCROBLNumber As String
            Get
                Return TransportOf("IN").MAWBOUCROBLNumber
            End Get
        End Property

        ''' <summary>The MAWB, OUCR or OBL number of the outward transport.</summary>
        Public ReadOnly Property HeaderOutMAWBOUCROBLNumber As String
            Get
                Return TransportOf("OU").MAWBOUCROBLNumber
            End Get
        End Property

        ''' <summary>The inward HAWB, HUCR or HBL number of the first item.</summary>
        Public ReadOnly Property HeaderInHAWBHUCRHBLNumber As String
            Get
                If Declared.Items.Count = 0 Then Return ""
                Return Declared.Items(0).InHAWBHUCRHBLNumber
            End Get
        End Property

        ''' <summary>The outward HAWB, HUCR or HBL number of the first item.</summary>
        Public ReadOnly Property HeaderOutHAWBHUCRHBLNumber As String
            Get
                If Declared.Items.Count = 0 Then Return ""
                Return Declared.Items(0).OutHAWBHUCRHBLNumber
            End Get
        End Property

        ''' <summary>The declaration's party of the type; an empty party when it has none.</summary>
        Protected Function PartyOf(ByVal strType As String) As Party
            Return Declared.Parties.GetItem(Declared.Header.JobNumber & Declared.Header.CRNumber & Declared.Header.UserID & strType)
        End Function

        ''' <summary>The declaration's transport of the direction; an empty one when it has none.</summary>
        Protected Function TransportOf(ByVal strDirection As String) As Transport
            For Each objTransport As Transport In Declared.Transports
                If objTransport.Direction = strDirection Then Return objTransport
            Next
            Return New Transport
        End Function
    End Class
End Namespace
