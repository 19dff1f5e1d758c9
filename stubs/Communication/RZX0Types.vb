' Stand-in for the communication layer's structures and tables of the documentation launch (com.sap.bi.et.Communication.RZX0).
Namespace com.sap.bi.et.Communication.RZX0

    Public Class RSZX_IPAR_BDN_LAUNCH
        Public TLOGO As String
        Public OBJECT_NAME As String
        Public READ_ONLY As String
    End Class
    Public Class RSZX_IPAR_BDN_LAUNCHTable : Inherits RfcTable(Of RSZX_IPAR_BDN_LAUNCH) : End Class

    Public Class RSZX_EPAR_BDN_LAUNCH
    End Class
    Public Class RSZX_EPAR_BDN_LAUNCHTable : Inherits RfcTable(Of RSZX_EPAR_BDN_LAUNCH) : End Class

End Namespace
