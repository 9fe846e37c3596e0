Namespace Global.CalnoRix.Utilities
    ''' <summary>
    ''' Constants shared by the product.
    ''' </summary>
    Public NotInheritable Class CalnoRixConstant
        ''' <summary>
        ''' The date that stands for "no date".
        ''' </summary>
        Public Shared ReadOnly Property MinDate As Date = New Date(1900, 1, 1)
    End Class
End Namespace
