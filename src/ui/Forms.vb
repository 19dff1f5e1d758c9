Imports com.sap.bi.et.common.BExControls

Namespace Global.com.sap.bi.et.wad.ui.Forms

    ''' <summary>Base form of the designer's dialogs.</summary>
    Public Class Form
        Inherits System.Windows.Forms.Form
    End Class

    Public Class Label
        Inherits System.Windows.Forms.Label
    End Class

    Public Class Button
        Inherits System.Windows.Forms.Button
    End Class

End Namespace

Namespace Global.com.sap.bi.et.wad.ui.Controls

    ''' <summary>
    ''' Text box that can restrict its input to a technical name and take its text from the user's
    ''' saved settings.
    ''' </summary>
    Public Class BExBCTextBox
        Inherits System.Windows.Forms.TextBox

        Private mRestrictionMode As IBExBCRestriction.BExBCRestrictionMode

        ''' <summary>TechnicalName: upper case letters, digits and "_" only.</summary>
        Public Property RestrictionMode() As IBExBCRestriction.BExBCRestrictionMode
            Get
                Return mRestrictionMode
            End Get
            Set(ByVal Value As IBExBCRestriction.BExBCRestrictionMode)
                mRestrictionMode = Value
                If Value = IBExBCRestriction.BExBCRestrictionMode.TechnicalName Then
                    CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
                    Text = Text.ToUpperInvariant()
                End If
            End Set
        End Property

        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
            If mRestrictionMode = IBExBCRestriction.BExBCRestrictionMode.TechnicalName _
                AndAlso Not (Char.IsLetterOrDigit(e.KeyChar) OrElse e.KeyChar = "_"c OrElse Char.IsControl(e.KeyChar)) Then
                e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub

        ''' <summary>
        ''' Sets the text to the user's saved setting (section, key) under
        ''' HKEY_CURRENT_USER\Software\com.sap.bi.et; empty when there is none.
        ''' </summary>
        Public Sub RegGetValue(ByVal iSection As String, ByVal iKey As String, ByVal iMode As BExControlsConst.EnumRegMode)
            Using lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\com.sap.bi.et\" & iSection)
                Text = If(lKey Is Nothing, "", CStr(lKey.GetValue(iKey, "")))
            End Using
        End Sub

    End Class

End Namespace
