Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A reason given for an amendment (qualifier AME) or an extension (EXT).
    ''' </summary>
    Public Class AmendmentReasons
        Inherits DeclarationPart

        ''' <summary>The position of the row in its list, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>AME for an amendment reason, EXT for an extension reason.</summary>
        Public Property Qualifier As String = ""
        ''' <summary>The text of the reason.</summary>
        Public Property Reason As String = ""

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_amendment_reasons"
            End Get
        End Property

        ''' <summary>A reason is keyed by the job, its qualifier and its sequence number.</summary>
        Protected Overrides ReadOnly Property KeyProperties As String()
            Get
                Return New String() {"JobNumber", "CRNumber", "UserID", "Qualifier", "SequenceNumber"}
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The reasons of one qualifier given for an amendment.
    ''' </summary>
    Public Class AmendmentReasonsS
        Inherits PartList(Of AmendmentReasons)

        ''' <summary>The table of the rows.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_amendment_reasons"
            End Get
        End Property

        Private ReadOnly mstrQualifier As String

        ''' <summary>A list of the reasons of a qualifier: AME amendment, EXT extension.</summary>
        Public Sub New(ByVal strQualifier As String)
            mstrQualifier = strQualifier
        End Sub

        ''' <summary>The job's rows of the list's qualifier.</summary>
        Protected Overrides Function KeyPairs(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String) As Object()
            Return New Object() {"Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID, "Qualifier", mstrQualifier}
        End Function

        ''' <summary>Replaces the job's reasons of the qualifier by the list.</summary>
        Public Overrides Sub Save(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            For Each objReason As AmendmentReasons In Me
                objReason.Qualifier = mstrQualifier
            Next
            MyBase.Save(strJobNumber, strCRNumber, strUserID)
        End Sub
    End Class
End Namespace
