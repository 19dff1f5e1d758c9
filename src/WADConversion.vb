Namespace Global.com.sap.bi.et.wad.WADConversion

    ''' <summary>The formats a template can be written in or read from, with their file filters.</summary>
    Public Class WADOutputFormat
        Public Enum EnumFormats
            HTML
            XML
            Text
        End Enum

        Private Shared ReadOnly smFilters() As String = {"HTML files (*.htm)|*.htm", "XML files (*.xml)|*.xml", "Text files (*.txt)|*.txt"}
        Private Shared ReadOnly smExtensions() As String = {"htm", "xml", "txt"}

        ''' <summary>The filters of all formats, in the order of EnumFormats.</summary>
        Public Shared ReadOnly Property FilterStrings() As String
            Get
                Return String.Join("|", smFilters)
            End Get
        End Property

        ''' <summary>The 0-based position of the format's filter in FilterStrings.</summary>
        Public Shared Function FilterIndex(ByVal iFormat As EnumFormats) As Integer
            Return CInt(iFormat)
        End Function

        Public Shared Function FilterIndex2OutputFormat(ByVal iIndex As Integer) As EnumFormats
            Return CType(iIndex, EnumFormats)
        End Function

        Public Shared Function FileExtension(ByVal iFormat As EnumFormats) As String
            Return smExtensions(iFormat)
        End Function
    End Class

End Namespace
