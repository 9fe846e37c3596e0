Namespace Global.TradEPermit.UC
    ''' <summary>
    ''' A licence of a declaration.
    ''' </summary>
    Public Class Licence
        Inherits DeclarationPart

        ''' <summary>The position of the row in its list, from 1.</summary>
        Public Property SequenceNumber As Integer
        ''' <summary>The licence number.</summary>
        Public Property IDNumber As String = ""

        ''' <summary>The table of the part.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_licence"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The licences of a declaration.
    ''' </summary>
    Public Class Licences
        Inherits PartList(Of Licence)

        ''' <summary>The table of the rows.</summary>
        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "ttec_ted_licence"
            End Get
        End Property
    End Class
End Namespace
