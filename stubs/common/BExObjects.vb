' Stand-in for the front-end framework's object types and their type strings (com.sap.bi.et.common.BExObjects).
Namespace com.sap.bi.et.common.BExObjects

    Public Enum BExObjectType
        query
        view
        webtemplate
        webitem
        reustemplate
        report
        variable
    End Enum

    Public Class BExObjectConversions

        ' type strings in the order of BExObjectType
        Private Shared ReadOnly cTypeStrings As String() = {"QU", "QV", "HT", "WI", "RT", "RP", "VR"}

        Public Shared Function ObjType2ObjTypeString(ByVal iType As BExObjectType) As String
            Return cTypeStrings(CInt(iType))
        End Function

        Public Shared Function ObjTypeString2ObjectType(ByVal iString As String) As BExObjectType
            Dim lIndex As Integer = Array.IndexOf(cTypeStrings, iString)
            If lIndex < 0 Then Throw New ArgumentException("Unknown object type string '" & iString & "'")
            Return CType(lIndex, BExObjectType)
        End Function

    End Class

End Namespace
