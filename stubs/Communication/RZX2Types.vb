' Stand-in for the communication layer's structures and tables of the template RFCs (com.sap.bi.et.Communication.RZX2).
Namespace com.sap.bi.et.Communication.RZX2

    Public Class RSZW_TEMPLATE
        Public TMPLID As String
        Public TEXT As String
        Public TYPE As String
        Public ITEMLIB As String
        Public VARIABLESCREEN As String
        Public STATELESS As String
    End Class
    Public Class RSZW_TEMPLATETable : Inherits RfcTable(Of RSZW_TEMPLATE) : End Class

    Public Class RSZW_ITEM
        Public ITEMID As String
    End Class
    Public Class RSZW_ITEMTable : Inherits RfcTable(Of RSZW_ITEM) : End Class

    Public Class RSZW_ITEMATTR
        Public ITEMID As String
        Public ATTRNAME As String
        Public VALUE As String
    End Class
    Public Class RSZW_ITEMATTRTable : Inherits RfcTable(Of RSZW_ITEMATTR) : End Class

    Public Class RSZW_QUERYVIEW
        Public QUERYVIEWID As String
        Public INFOCUBE As String
    End Class
    Public Class RSZW_QUERYVIEWTable : Inherits RfcTable(Of RSZW_QUERYVIEW) : End Class

    Public Class RSZW_BLOBINFO
    End Class
    Public Class RSZW_BLOBINFOTable : Inherits RfcTable(Of RSZW_BLOBINFO) : End Class

    Public Class RSZW_BLOBDATA
    End Class
    Public Class RSZW_BLOBDATATable : Inherits RfcTable(Of RSZW_BLOBDATA) : End Class

    Public Class RSZW_IPAR_TMPLGET
        Public TMPLID As String
        Public FILENAME As String
        Public WITH_BLOBS As String
        Public ITEMLIB As String
        Public ENQUEUE_MODE As String
        Public AS_COPY As String
    End Class
    Public Class RSZW_IPAR_TMPLGETTable : Inherits RfcTable(Of RSZW_IPAR_TMPLGET) : End Class

    Public Class RSZW_EPAR_TMPLGET
    End Class
    Public Class RSZW_EPAR_TMPLGETTable : Inherits RfcTable(Of RSZW_EPAR_TMPLGET) : End Class

    Public Class RSZW_IPAR_TMPLINFOGET
        Public TMPLID As String
        Public CHECK_EXISTANCE As String
        Public READ_TMPLDATA As String
    End Class
    Public Class RSZW_IPAR_TMPLINFOGETTable : Inherits RfcTable(Of RSZW_IPAR_TMPLINFOGET) : End Class

    Public Class RSZW_EPAR_TMPLINFOGET
    End Class
    Public Class RSZW_EPAR_TMPLINFOGETTable : Inherits RfcTable(Of RSZW_EPAR_TMPLINFOGET) : End Class

    Public Class RSZW_IPAR_TMPLSET
        Public TMPLID As String
        Public FILENAME As String
        Public IS_NEW As String
        Public ROLE As String
        Public NODE As String
        Public DEQUEUE_MODE As String
        Public SAVEROLEREFONLY As String
        Public ENQUEUE_MODE As String
    End Class
    Public Class RSZW_IPAR_TMPLSETTable : Inherits RfcTable(Of RSZW_IPAR_TMPLSET) : End Class

    Public Class RSZW_EPAR_TMPLSET
    End Class
    Public Class RSZW_EPAR_TMPLSETTable : Inherits RfcTable(Of RSZW_EPAR_TMPLSET) : End Class

    Public Class RSZW_IPAR_OBJENQUEUE
        Public ENQUEUE_MODE As String
        Public OBJTYPE As String
        Public OBJID As String
    End Class
    Public Class RSZW_IPAR_OBJENQUEUETable : Inherits RfcTable(Of RSZW_IPAR_OBJENQUEUE) : End Class

    Public Class RSZW_IPAR_OBJDEQUEUE
        Public DEQUEUE_MODE As String
        Public OBJTYPE As String
        Public OBJID As String
    End Class
    Public Class RSZW_IPAR_OBJDEQUEUETable : Inherits RfcTable(Of RSZW_IPAR_OBJDEQUEUE) : End Class

End Namespace
