Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A customs procedure code of a declaration's header.
    ''' </summary>
    Public Class HeaderCustomsProcedureCode
        Inherits DeclarationPart

        ''' <summary>The position of the row in its list, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The customs procedure code.</summary>
        Public Property CustomsProcedureCode As String = ""
        ''' <summary>The additional procedure code.</summary>
        Public Property AdditionalProcedureCode As String = ""
        ''' <summary>The processing codes of this procedure code.</summary>
        Public Property HeaderCustomsProcessingCodes As New HeaderCustomsProcessingCodes

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_header_procedure_code"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The customs procedure codes of a declaration's header.
    ''' </summary>
    Public Class HeaderCustomsProcedureCodes
        Inherits PartList(Of HeaderCustomsProcedureCode)

        ''' <summary>The table of the rows.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_header_procedure_code"
            End Get
        End Property

        ''' <summary>Replaces the list by the job's codes, each with its processing codes.</summary>
        Public Overrides Sub LoadRecord(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            MyBase.LoadRecord(strJobNumber, strCRNumber, strUserID)
            For Each objCode As HeaderCustomsProcedureCode In Me
                objCode.HeaderCustomsProcessingCodes.AddRange(DataAccess.LoadAll(Of HeaderCustomsProcessingCode)("ttec_ted_header_processing_code", "Additional_Sequence_Number",
                    "Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID, "Sequence_Number", objCode.SequenceNumber))
            Next
        End Sub

        ''' <summary>Replaces the job's codes and processing codes by the list's.</summary>
        Public Overrides Sub Save(ByVal strJobNumber As String, ByVal strCRNumber As String, ByVal strUserID As String)
            MyBase.Save(strJobNumber, strCRNumber, strUserID)
            DataAccess.Delete("ttec_ted_header_processing_code", "Job_Number", strJobNumber, "CR_Number", strCRNumber, "User_ID", strUserID)
            For Each objCode As HeaderCustomsProcedureCode In Me
                For Each objProcessingCode As HeaderCustomsProcessingCode In objCode.HeaderCustomsProcessingCodes
                    objProcessingCode.JobNumber = strJobNumber
                    objProcessingCode.CRNumber = strCRNumber
                    objProcessingCode.UserID = strUserID
                    objProcessingCode.SequenceNumber = objCode.SequenceNumber
                    DataAccess.Insert(objProcessingCode, "ttec_ted_header_processing_code")
                Next
            Next
        End Sub
    End Class
End Namespace
