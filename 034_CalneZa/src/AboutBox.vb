Imports System
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports Microsoft.VisualBasic.ApplicationServices
Public NotInheritable Class AboutBox
    'Object of Type MyAssemblyInfo
    Private AssemblyInformation As MyAssemblyInfo
    ''' <summary>
    ''' Struct informations for About Form
    ''' </summary>
    ''' <remarks></remarks>
#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Filled by the constructors and read only in Load.
    ''' </summary>
    Public Structure MyAssemblyInfo
#Enable Warning IDE1006 ' Naming Styles
        Public Title As String
        Public AssemblyName As String
        Public ProductName As String
        Public AppVersion As String
        Public Copyright As String
        Public CompanyName As String
        Public Description As String
    End Structure
    ''' <summary>
    ''' Constructor using InfoInApplication
    ''' </summary>
    ''' <param name="InApplication_Info"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal InApplication_Info As AssemblyInfo)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        'segnalato da visual studio come errore ma non è vero
        ' Add any initialization after the InitializeComponent() call.
        Me.TextBoxLicense.Text = My.Resources.Disclaimer
        Me.LicenseAgreementGroupBox.Text = "Contoso Ltd " & Me.LicenseAgreementGroupBox.Text
        Me.LicenseAgreementGroupBox.Visible = True
        ' Row 7 is the only Percent row, so 100 means it takes all leftover height. Example: 335
        ' minus the fixed rows (10 + 5×21 + 10 + 31 = 156) leaves about 179 px for the licence
        ' box.
        Me.glayout.RowStyles(7).Height = 100
        ' Set all label text to be consistent with the assembly information
        ' Every assembly attribute should be assigned to the fields
        AssemblyInformation.AppVersion = InApplication_Info.Version.ToString
        AssemblyInformation.AssemblyName = InApplication_Info.AssemblyName
        AssemblyInformation.CompanyName = "Contoso Ltd"
        AssemblyInformation.Copyright = InApplication_Info.Copyright
        AssemblyInformation.Description = InApplication_Info.Description
        AssemblyInformation.ProductName = InApplication_Info.ProductName
        AssemblyInformation.Title = InApplication_Info.Title
    End Sub
    ''' <summary>
    ''' Constructor using Data for Information
    ''' </summary>
    ''' <param name="AssemblyName"></param>
    ''' <param name="Title"></param>
    ''' <param name="AppVersion"></param>
    ''' <param name="CompanyName"></param>
    ''' <param name="Copyright"></param>
    ''' <param name="Description"></param>
    ''' <param name="ProductName"></param>
    ''' <param name="ShowDisclaimer"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal AssemblyName As String, ByVal Title As String, ByVal AppVersion As String, ByVal CompanyName As String, ByVal Copyright As String, ByVal Description As String, ByVal ProductName As String, Optional ByVal ShowDisclaimer As Boolean = True)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        'segnalato da visual studio come errore ma non è vero
        ' Add any initialization after the InitializeComponent() call.
        Me.TextBoxLicense.Text = My.Resources.Disclaimer
        ' Gives a group box title like "<CompanyName> SOFTWARE END-USER LICENSE AGREEMENT".
        Me.LicenseAgreementGroupBox.Text = CompanyName & " " & Me.LicenseAgreementGroupBox.Text
        Me.LicenseAgreementGroupBox.Visible = True
        ' Row 7 is the only Percent row, so 100 means it takes all leftover height. Example: 335
        ' minus the fixed rows (10 + 5×21 + 10 + 31 = 156) leaves about 179 px for the licence
        ' box.
        Me.glayout.RowStyles(7).Height = 100

        ' Set all label text to be consistent with the assembly information
        ' Every assembly attribute should be assigned to the fields
        AssemblyInformation.AppVersion = AppVersion
        AssemblyInformation.AssemblyName = AssemblyName
        ' The stored company name is fixed whatever the caller passes. The label in Load uses the
        ' same literal, not this field.
        AssemblyInformation.CompanyName = "Contoso Ltd"
        AssemblyInformation.Copyright = Copyright
        AssemblyInformation.Description = Description
        AssemblyInformation.ProductName = ProductName
        AssemblyInformation.Title = Title
    End Sub

#Region "Event Form"
    ''' <summary>
    ''' Set text to be consistent with the assembly information
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub AboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set all label text to be consistent with the assembly information
        Dim string_tmp As String
        ' In VB a Nothing string equals "", so a missing title also falls back to the assembly
        ' name.
        If AssemblyInformation.Title <> "" Then
            string_tmp = Trim(AssemblyInformation.Title)
        Else
            ' Strips folder and extension, for example "C:\bin\Tool.exe" gives "Tool".
            string_tmp = Trim(Path.GetFileNameWithoutExtension(AssemblyInformation.AssemblyName))
        End If
        Me.Text = String.Format("About {0}", string_tmp)
        Me.LabelProductName.Text = Trim(AssemblyInformation.ProductName)
        ' With an empty AppVersion the label reads just "Version".
        Me.LabelVersion.Text = Trim(String.Format("Version {0}", AssemblyInformation.AppVersion))
        Me.LabelCopyright.Text = Trim(AssemblyInformation.Copyright)
        Me.LabelCompanyName.Text = Trim("Contoso Ltd")
        Me.TextBoxDescription.Text = Trim(AssemblyInformation.Description)
    End Sub
    ''' <summary>
    ''' Closes Window
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' OKButton.DialogResult is Cancel, so under ShowDialog the dialog returns Cancel.
        Me.Close()
    End Sub

    Private Sub AboutBox_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub
    ''' <summary>
    ''' Closes Window if Escape Key Pressed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub AboutBox_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' KeyPreview is True, so the form sees Escape even when the OK button or licence box has
        ' focus.
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub
#End Region


    Private Sub LabelCompanyName_Click(sender As Object, e As EventArgs) Handles LabelCompanyName.Click

    End Sub

    Private Sub LabelVersion_Click(sender As Object, e As EventArgs) Handles LabelVersion.Click

    End Sub

    Private Sub TextBoxLicense_TextChanged(sender As Object, e As EventArgs) Handles TextBoxLicense.TextChanged

    End Sub

    Private Sub Sfondo_Paint(sender As Object, e As PaintEventArgs) Handles Sfondo.Paint

    End Sub
End Class
