' Stand-in for the front-end framework's control constants, open-history table and message list
' (com.sap.bi.et.common.BExControls, .BExOH, .BExMsg).
Imports System.Data

Namespace com.sap.bi.et.common.BExControls

    Public Interface IBExBCRestriction
        Enum BExBCRestrictionMode
            None
            TechnicalName
        End Enum
    End Interface

    Public Class BExControlsConst
        Public Enum EnumRegMode
            UserConfig
        End Enum
    End Class

End Namespace

Namespace com.sap.bi.et.common.BExOH

    Public Class BExOHdtsOpenHistory

        ''' <summary>The open history: one row per object (technical name, object type, text).</summary>
        Public Class dtaBExOHDataTable
            Inherits DataTable

            Public Sub New()
                MyBase.New("dtaBExOH")
                Columns.Add("TECHNAME", GetType(String))
                Columns.Add("OBJTYPE", GetType(Integer))
                Columns.Add("DESCRIPTION", GetType(String))
            End Sub

            Public Function NewdtaBExOHRow() As dtaBExOHRow
                Return CType(NewRow(), dtaBExOHRow)
            End Function

            Public Sub AdddtaBExOHRow(ByVal iRow As dtaBExOHRow)
                Rows.Add(iRow)
            End Sub

            Protected Overrides Function NewRowFromBuilder(ByVal iBuilder As DataRowBuilder) As DataRow
                Return New dtaBExOHRow(iBuilder)
            End Function

            Protected Overrides Function GetRowType() As Type
                Return GetType(dtaBExOHRow)
            End Function
        End Class

        Public Class dtaBExOHRow
            Inherits DataRow

            Friend Sub New(ByVal iBuilder As DataRowBuilder)
                MyBase.New(iBuilder)
            End Sub

            Public Property TECHNAME() As String
                Get
                    Return CStr(Me("TECHNAME"))
                End Get
                Set(ByVal iValue As String)
                    Me("TECHNAME") = iValue
                End Set
            End Property

            Public Property OBJTYPE() As Integer
                Get
                    Return CInt(Me("OBJTYPE"))
                End Get
                Set(ByVal iValue As Integer)
                    Me("OBJTYPE") = iValue
                End Set
            End Property

            Public Property DESCRIPTION() As String
                Get
                    Return CStr(Me("DESCRIPTION"))
                End Get
                Set(ByVal iValue As String)
                    Me("DESCRIPTION") = iValue
                End Set
            End Property
        End Class

    End Class

End Namespace

Namespace com.sap.bi.et.common.BExMsg

    ''' <summary>Messages handed back by a service call.</summary>
    Public Class BExMessages
        Inherits List(Of String)
    End Class

End Namespace
