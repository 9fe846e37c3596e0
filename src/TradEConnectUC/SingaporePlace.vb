Imports TradEPermit.UC

Namespace Global.TradEConnectUC
    ''' <summary>
    ''' A received local place code, staged in ttec_singapore_place_code_temp.
    ''' </summary>
    Public Class SingaporePlace
        Inherits CusComRecord

        ''' <summary>
        ''' An empty place.
        ''' </summary>
        Public Sub New()
            MyBase.New("ttec_singapore_place_code_temp", "InhouseShortCode")
        End Sub

        ''' <summary>
        ''' The place with the given short code, holding the values of the master code table when
        ''' it has the code.
        ''' </summary>
        Public Sub New(ByVal strInhouseShortCode As String)
            Me.New()
            InhouseShortCode = strInhouseShortCode
            DataAccess.Load(Me, "ttec_singapore_place_code", "InhouseShortCode")
        End Sub

        ''' <summary>The short code of the place.</summary>
        Public Property InhouseShortCode As String = ""
        ''' <summary>The place code.</summary>
        Public Property PlaceCode As String = ""
        ''' <summary>The place description.</summary>
        Public Property PlaceDescription As String = ""
    End Class
End Namespace
