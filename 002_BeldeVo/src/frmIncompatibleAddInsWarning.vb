''' <summary>
''' Shows a warning listing the incompatible add-ins that were detected, one label per add-in. The
''' caller sets the three write-only flags before the form loads. Load then hides all three labels,
''' applies the shared theme, re-shows only the labels whose flags are True, and centres the form.
''' Pressing Escape or the exit button closes the form.
''' </summary>
Friend Class frmIncompatibleAddInsWarning
    Inherits System.Windows.Forms.Form

    Private m_IDTFound As Boolean
    Private m_QTHFound As Boolean
    Private m_YPFound As Boolean

    Private m_langStrings As Generic.Dictionary(Of String, String)

    Private Sub cmdExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Load reads these flags only once, so they must be set before the form is shown. Setting them
    ''' later changes nothing on screen.
    ''' </summary>
    Public WriteOnly Property IDTFound As Boolean
        Set(value As Boolean)
            m_IDTFound = value
        End Set
    End Property

    Public WriteOnly Property QTHFound As Boolean
        Set(value As Boolean)
            m_QTHFound = value
        End Set
    End Property

    Public WriteOnly Property YPFound As Boolean

        Set(value As Boolean)
            m_YPFound = value
        End Set

    End Property

    Private Sub frmIncompatibleAddInsWarning_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' All three labels start hidden, so a flag left False keeps its label out of view.
        lblInsertDateTime.Visible = False
        lblQuickTextHotkeys.Visible = False
        lblYouPerform.Visible = False
        ElnetoShared.CYSUtil.YSUtil_SetTheme(Me)

        If m_IDTFound = True Then lblInsertDateTime.Visible = True
        If m_QTHFound = True Then lblQuickTextHotkeys.Visible = True
        If m_YPFound = True Then lblYouPerform.Visible = True

        ElnetoShared.CYSUtil.YSUtil_CenterForm(Me)
    End Sub

    ''' <summary>
    ''' Each caption is looked up in m_langStrings through YSUtil_GetHelpForControl by its own
    ''' numeric key.
    ''' </summary>
    Private Sub SetControlsWithLocalStrings()
        Label1.Text = ElnetoShared.CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 27)
        lblInsertDateTime.Text = ElnetoShared.CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 28)
        lblQuickTextHotkeys.Text = ElnetoShared.CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 29)
        Label3.Text = ElnetoShared.CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 30)
        Label4.Text = ElnetoShared.CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 31)
        cmdExit.Text = ElnetoShared.CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 32)
        Frame1.Text = ElnetoShared.CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 68)
    End Sub

    Private Sub frmIncompatibleAddInsWarning_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Keys.Escape is 27, which matches Asc of the Esc character, so the comparison works on
        ' the character code.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        ' KeyPreview on the form lets this run even while a child control has focus.
        If KeyAscii = Keys.Escape Then
            Me.Close()
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        ' A zero character code is marked handled, so the form swallows it.
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
End Class
