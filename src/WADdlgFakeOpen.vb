' Dialog asking for the technical name and long text of an object of a given type. Run creates the
' form and preloads both text boxes from the per-user registry under WAD, using keys suffixed by
' the type. It overrides them with caller values, shows the form modally and, on OK, copies the
' entered values back through the ByRef arguments before disposing the form. Load sets the button
' captions and restricts the technical-name box to technical-name input.
Option Strict On
Option Explicit On

Imports com.sap.bi.et.common.BExObjects
Imports com.sap.bi.et.common.BExControls
Imports com.sap.bi.et.wad.WADconst

Public Class WADdlgFakeOpen
    Inherits com.sap.bi.et.wad.ui.Forms.Form


    Private mOSType As BExObjectType

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

    ' Implements all the Business Logic behind the "Open ... from BW" dialog.

    Public Property TechName() As String
        Get
            Return Me.txtTechName.Text
        End Get
        Set(ByVal Value As String)
            ' An empty value leaves the current text in place, so a value loaded from the registry
            ' survives an empty caller value.
            If Value <> String.Empty Then Me.txtTechName.Text = Value
        End Set
    End Property
    Public Property OSType() As BExObjectType
        Get
            Return Me.mOSType
        End Get
        Set(ByVal Value As BExObjectType)
            Me.mOSType = Value
        End Set
    End Property
    Public Property TextLG() As String
        Get
            Return Me.txtTextLG.Text
        End Get
        Set(ByVal Value As String)
            If Value <> String.Empty Then Me.txtTextLG.Text = Value
        End Set
    End Property

    Private Sub WADdlgFakeOpen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.btnOK.Text = WADR3Text.cOK
        Me.btnCancel.Text = WADR3Text.cCANCEL
        Me.txtTechName.RestrictionMode = IBExBCRestriction.BExBCRestrictionMode.TechnicalName

    End Sub

    Public Shared Function Run(ByVal iType As BExObjectType, ByRef cTechName As String, ByRef cText As String, ByVal iParentForm As System.Windows.Forms.Form) As Boolean
        Dim wadFakeOpen As New WADdlgFakeOpen
        wadFakeOpen.OSType = iType
        ' CType on the enum yields its numeric value as text, so each object type gets its own
        ' pair of registry keys.
        wadFakeOpen.txtTechName.RegGetValue("WAD", "OPEN_TECHNAME_" & CType(wadFakeOpen.mOSType, String), BExControlsConst.EnumRegMode.UserConfig)
        wadFakeOpen.txtTextLG.RegGetValue("WAD", "OPEN_TECHNAME_TEXT_" & CType(wadFakeOpen.mOSType, String), BExControlsConst.EnumRegMode.UserConfig)
        wadFakeOpen.Text = iType.ToString
        ' "%NV%" is handled like an empty name, keeping the stored value.
        If cTechName <> String.Empty AndAlso cTechName <> "%NV%" Then wadFakeOpen.TechName = cTechName
        If cText <> String.Empty Then wadFakeOpen.TextLG = cText
        ' Any result other than OK leaves cTechName and cText untouched and returns False.
        If WADconst.WADDialogStarter.ShowDialog(wadFakeOpen, iParentForm, Nothing, Nothing) = System.Windows.Forms.DialogResult.OK Then
            cText = wadFakeOpen.TextLG
            cTechName = wadFakeOpen.TechName
            wadFakeOpen.Dispose()

            Return True
        End If
        wadFakeOpen.Dispose()
        Return False
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Hiding ends the modal display without disposing the form, so Run can still read the text
        ' boxes afterwards.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub


End Class
