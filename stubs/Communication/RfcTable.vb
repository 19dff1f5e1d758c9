' Stand-in for the communication layer's RFC tables: the common base of every ...Table type.
Imports System.Collections.Generic

Namespace com.sap.bi.et.Communication

    ''' <summary>A table of rows of one structure: Add, Count, Clear, indexer and For Each come from List.</summary>
    Public Class RfcTable(Of T As New)
        Inherits List(Of T)

        ''' <summary>A new empty row of the table's structure; the caller fills it and adds it.</summary>
        Public Function CreateNewRow() As T
            Return New T
        End Function

    End Class

End Namespace
