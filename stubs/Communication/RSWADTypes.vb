' Stand-in for the communication layer's message structure and table (com.sap.bi.et.Communication.RSWAD).
Namespace com.sap.bi.et.Communication.RSWAD

    Public Class BICS_PROV_S_MESSAGE
        Public MESSAGE As String
    End Class
    Public Class BICS_PROV_T_MESSAGE : Inherits RfcTable(Of BICS_PROV_S_MESSAGE) : End Class

End Namespace
