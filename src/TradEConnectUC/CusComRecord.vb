Imports System.Reflection
Imports CalnoRix.Utilities
Imports TradEPermit.UC

Namespace Global.TradEConnectUC
    ''' <summary>
    ''' A code record of a received code-table message, kept in its staging table until its
    ''' effective date. The staging columns are named as the update jobs read them: the release,
    ''' reference, date and operation values and the procedure codes keep the property's name, a
    ''' few short forms differ, every other property is named as DataAccess.ColumnName gives. Every
    ''' public property of a record is a column.
    ''' </summary>
    Public MustInherit Class CusComRecord
        Private ReadOnly mstrTable As String
        Private ReadOnly mstrKeyProperties() As String

        ''' <summary>
        ''' A record of the given staging table, whose rows the given key properties tell apart.
        ''' </summary>
        Protected Sub New(ByVal strTable As String, ByVal ParamArray strKeyProperties() As String)
            mstrTable = strTable
            mstrKeyProperties = strKeyProperties
        End Sub

        ''' <summary>The release of the code table that brought the record.</summary>
        Public Property ReleaseNumber As String = ""
        ''' <summary>The date of that release.</summary>
        Public Property ReleaseDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The release before it.</summary>
        Public Property PreviousReleaseNumber As String = ""
        ''' <summary>The date of the release before it.</summary>
        Public Property PreviousReleaseDate As Date = CalnoRixConstant.MinDate
        ''' <summary>The reference of the record in its release.</summary>
        Public Property ReferenceID As String = ""
        ''' <summary>When the record takes effect.</summary>
        Public Property EffectiveDate As Date = CalnoRixConstant.MinDate
        ''' <summary>When the record expires.</summary>
        Public Property ExpiryDate As Date = CalnoRixConstant.MinDate
        ''' <summary>ADD, UPD or DEL.</summary>
        Public Property OperationCode As String = ""

        ''' <summary>
        ''' The staging column of a property.
        ''' </summary>
        Private Shared Function columnName(ByVal strProperty As String) As String
            Select Case strProperty
                Case "ReleaseNumber", "ReleaseDate", "PreviousReleaseNumber", "PreviousReleaseDate", "ReferenceID", "EffectiveDate", "ExpiryDate", "OperationCode", "CustomsProcedureCode", "AdditionalProcedureCode"
                    Return strProperty
                Case "HSUOM"
                    Return "HS_UOM"
                Case "ImportCADescription"
                    Return "IM_CA_Description"
                Case "ExportCADescription"
                    Return "EX_CA_Description"
                Case "TranshipmentCADescription"
                    Return "TP_CA_Description"
                Case "IMCDDescription", "EXCDDescription", "TPCDDescription"
                    Return strProperty.Substring(0, 2) & "_CD_Description"
            End Select
            Return DataAccess.ColumnName(strProperty)
        End Function

        ''' <summary>
        ''' Inserts the record as a new staging row; fails when a row with its keys is staged.
        ''' </summary>
        Public Sub SaveCusCom()
            Dim lstPairs As New List(Of Object)
            Dim strColumns As String = ""
            For Each objProperty As PropertyInfo In Me.GetType().GetProperties()
                strColumns = strColumns & IIf(strColumns = "", "", ", ").ToString() & columnName(objProperty.Name)
                lstPairs.Add(columnName(objProperty.Name))
                lstPairs.Add(objProperty.GetValue(Me, Nothing))
            Next
            DataAccess.Execute("INSERT INTO " & mstrTable & " (" & strColumns & ") VALUES (@" & strColumns.Replace(", ", ", @") & ")", lstPairs.ToArray())
        End Sub

        ''' <summary>
        ''' Replaces the staged row with the record's keys by the record.
        ''' </summary>
        Public Sub UpdateCusCom()
            Dim lstPairs As New List(Of Object)
            For Each strKey As String In mstrKeyProperties
                lstPairs.Add(columnName(strKey))
                lstPairs.Add(Me.GetType().GetProperty(strKey).GetValue(Me, Nothing))
            Next
            DataAccess.Delete(mstrTable, lstPairs.ToArray())
            SaveCusCom()
        End Sub
    End Class
End Namespace
