Imports CalnoRix.Utilities
Imports TradEPermit.UC

Namespace Global.TradEConnectUC
    ''' <summary>
    ''' The header of a received code-table message, stored in ttec_customs_common_codes.
    ''' </summary>
    Public Class CustomsCommonCodes
        ''' <summary>The CR number of the company that received the message.</summary>
        Public Property CRNumber As String = ""
        ''' <summary>The user who received the message.</summary>
        Public Property UserID As String = ""
        ''' <summary>The message reference.</summary>
        Public Property MessageReference As String = ""
        ''' <summary>The issuing authority.</summary>
        Public Property IssuingAuthorityID As String = ""
        ''' <summary>The common access reference.</summary>
        Public Property CommonAccessReference As String = ""
        ''' <summary>The message's remarks.</summary>
        Public Property Remarks As String = ""
        ''' <summary>The release of the code tables.</summary>
        Public Property ReleaseNumber As String = ""
        ''' <summary>The date of the release.</summary>
        Public Property ReleaseDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The release before it.</summary>
        Public Property PreviousReleaseNumber As String = ""
        ''' <summary>The date of the release before it.</summary>
        Public Property PreviousReleaseDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The names of the code tables the message holds, joined with "/".</summary>
        Public Property CustomsCommonCodeTableName As String = ""

        ''' <summary>
        ''' Saves the header in place of the header with its message reference, CR number and user.
        ''' </summary>
        Public Sub Save()
            DataAccess.Save(Me, "ttec_customs_common_codes", "MessageReference", "CRNumber", "UserID")
        End Sub
    End Class
End Namespace
