Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A party of a declaration (declarant, agent, importer, ...), one per type.
    ''' </summary>
    Public Class Party
        Inherits DeclarationPart

        ''' <summary>The two-letter type: DT, AE, FW, CG, IM, CA, EX, CN, CC, UC, MF or AH.</summary>
        Public Property Type As String = ""
        ''' <summary>The IC number of a person.</summary>
        Public Property ICNumber As String = ""
        ''' <summary>Line 1 of a person's name.</summary>
        Public Property Name1 As String = ""
        ''' <summary>Line 2 of a person's name.</summary>
        Public Property Name2 As String = ""
        ''' <summary>Line 3 of a person's name.</summary>
        Public Property Name3 As String = ""
        ''' <summary>The telephone number.</summary>
        Public Property TelephoneNumber As String = ""
        ''' <summary>The CR number of the party.</summary>
        Public Property PartyCRNumber As String = ""
        ''' <summary>Line 1 of the party's name.</summary>
        Public Property PartyName1 As String = ""
        ''' <summary>Line 2 of the party's name.</summary>
        Public Property PartyName2 As String = ""
        ''' <summary>Line 3 of the party's name.</summary>
        Public Property PartyName3 As String = ""
        ''' <summary>Line 1 of the address.</summary>
        Public Property PartyAddress1 As String = ""
        ''' <summary>Line 2 of the address.</summary>
        Public Property PartyAddress2 As String = ""
        ''' <summary>Line 3 of the address.</summary>
        Public Property PartyAddress3 As String = ""
        ''' <summary>The city.</summary>
        Public Property CityName As String = ""
        ''' <summary>The country subentity.</summary>
        Public Property CountrySubentity As String = ""
        ''' <summary>The country subentity code.</summary>
        Public Property CountrySubentityCode As String = ""
        ''' <summary>The postal code.</summary>
        Public Property PostalZone As String = ""
        ''' <summary>The country code.</summary>
        Public Property CountryCode As String = ""

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_party"
            End Get
        End Property

        Private mstrKey As String = ""

        ''' <summary>A party with no values.</summary>
        Public Sub New()
        End Sub

        ''' <summary>A party under its key: job number, CR number, user ID and type joined.</summary>
        Public Sub New(ByVal strKey As String)
            mstrKey = strKey
        End Sub

        ''' <summary>The key: job number, CR number, user ID and type joined (the given one until a type is set).</summary>
        Friend ReadOnly Property Key As String
            Get
                If Type = "" Then Return mstrKey
                Return JobNumber & CRNumber & UserID & Type
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The parties of a declaration.
    ''' </summary>
    Public Class Parties
        Inherits PartList(Of Party)

        ''' <summary>The table of the rows.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_party"
            End Get
        End Property

        ''' <summary>The column the rows are loaded in the order of.</summary>
        Protected Overrides ReadOnly Property OrderBy As String
            Get
                Return "Type"
            End Get
        End Property

        ''' <summary>
        ''' The party of the key (job number, CR number, user ID and type joined); a new empty
        ''' party when the list has none.
        ''' </summary>
        Public Function GetItem(ByVal strKey As String) As Party
            For Each objParty As Party In Me
                If objParty.Key = strKey Then Return objParty
            Next
            Return New Party(strKey)
        End Function
    End Class
End Namespace
