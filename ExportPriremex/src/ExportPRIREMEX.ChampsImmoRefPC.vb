' Declares, nested in ExportPRIREMEX, an interface of seven parameterless getters that each return
' a String, so callers can read the values these getters name without depending on the
' implementing type.
Partial Public Class ExportPRIREMEX

#Region "Interface"
    Public Interface ichamps_IMMO_REF_PC
#Region "Method"
        Function GetType_champ() As String
        Function GetRef_compte() As String
        Function GetTypePC() As String
        Function GetcompteAmortissement() As String
        Function GetcompteDotation() As String
        Function Getlibelle() As String
        Function GetCompte() As String

#End Region
    End Interface
#End Region

End Class
