' Stand-in for the communication layer's web parameter structure and table (com.sap.bi.et.Communication.RRXWS).
Namespace com.sap.bi.et.Communication.RRXWS

    Public Class RSWEBPUB_S_PARAMETER
        Public PARAMETER As String
        Public VALUE As String
    End Class
    Public Class RSWEBPUB_T_PARAMETER : Inherits RfcTable(Of RSWEBPUB_S_PARAMETER) : End Class

End Namespace
