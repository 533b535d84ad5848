Imports ElnetoInterfaceEngine
Imports ElnetoShared

''' <summary>
''' Random Quotes' settings panel, shown by the engine's main window: the quotes file, quoting
''' on send, and the user name.
''' </summary>
Public Class UC1
    Inherits System.Windows.Forms.UserControl
    Implements IModulePropAPI

    ''' <summary>
    ''' Section name under the app title that holds all three settings. LoadValues and Apply must
    ''' use the same section and key names, or a saved value is never read back.
    ''' </summary>
    Private Const m_section As String = "RandomQuotes"
    ''' <summary>
    ''' Set by SetHost. While it is Nothing, an edit still marks the panel dirty, but no one is told
    ''' about the change.
    ''' </summary>
    Private m_host As Object
    Private m_dirty As Boolean
    ''' <summary>
    ''' True only while LoadValues fills the controls, so the TextChanged and CheckedChanged events
    ''' raised by that filling are not counted as user edits.
    ''' </summary>
    Private m_loading As Boolean
    Private WithEvents txtQuotesFile As New System.Windows.Forms.TextBox With {.Name = "txtQuotesFile"}
    Private WithEvents chkScanningEnabled As New System.Windows.Forms.CheckBox With {.Name = "chkScanningEnabled"}
    Private WithEvents txtUserName As New System.Windows.Forms.TextBox With {.Name = "txtUserName"}

    Public Sub New()
        Dim lblQuotesFile As New System.Windows.Forms.Label With {.Text = "Quotes file:", .Location = New System.Drawing.Point(8, 12), .AutoSize = True}
        Dim lblUserName As New System.Windows.Forms.Label With {.Text = "User name:", .Location = New System.Drawing.Point(8, 72), .AutoSize = True}
        txtQuotesFile.SetBounds(90, 8, 260, 20)
        chkScanningEnabled.Text = "Add a quote to each new e-mail as it is sent"
        chkScanningEnabled.SetBounds(8, 38, 340, 24)
        txtUserName.SetBounds(90, 68, 260, 20)
        Controls.AddRange(New System.Windows.Forms.Control() {lblQuotesFile, txtQuotesFile, chkScanningEnabled, lblUserName, txtUserName})
        Size = New System.Drawing.Size(360, 100)
    End Sub

    Private Sub UC1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadValues()
    End Sub

    Public Sub SetHost(ByVal host As Object) Implements IModulePropAPI.SetHost
        m_host = host
    End Sub

    Public Shadows Property Enabled() As Boolean Implements IModulePropAPI.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    Public ReadOnly Property Dirty() As Boolean Implements IModulePropAPI.Dirty
        Get
            Return m_dirty
        End Get
    End Property

    Public Sub LoadValues() Implements IModulePropAPI.LoadValues
        m_loading = True
        txtQuotesFile.Text = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "QuotesFile", My.Application.Info.DirectoryPath & "\quotes.txt")
        ' Only the exact stored string "1" checks the box. A missing key gives the default "0",
        ' and any other stored text also leaves the box unchecked.
        chkScanningEnabled.Checked = (GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ScanningEnabled", "0") = "1")
        txtUserName.Text = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "UserName", "")
        m_loading = False
        ' Cleared after the controls are filled, so a freshly loaded panel reports no changes even
        ' where a default was shown in place of a missing value.
        m_dirty = False
    End Sub

    Public Sub Apply() Implements IModulePropAPI.Apply
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "QuotesFile", txtQuotesFile.Text)
        ' Written as "1" or "0", the same form that LoadValues tests for.
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "ScanningEnabled", If(chkScanningEnabled.Checked, "1", "0"))
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "UserName", txtUserName.Text)
        m_dirty = False
    End Sub

    Public Function SendPropMessage(ByRef theMessage As String, ByRef theData As String) As String Implements IModulePropAPI.SendPropMessage
        Return ""
    End Function

    ''' <summary>
    ''' One handler serves all three controls. m_host is typed Object, so OnStatusChange is a
    ''' late-bound call that is resolved at run time.
    ''' </summary>
    Private Sub OnEdited(sender As Object, e As EventArgs) Handles txtQuotesFile.TextChanged, chkScanningEnabled.CheckedChanged, txtUserName.TextChanged
        If m_loading Then Return
        m_dirty = True
        If m_host IsNot Nothing Then m_host.OnStatusChange()
    End Sub
End Class
