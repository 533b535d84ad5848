Imports ElnetoShared

Friend Class frmChooseHotkey
	'PURPOSE: FrmChooseHotkey is a fully reusable dialog.  It allows the user
	'to view an event name and an existing hotkey button (if any), and then
	'either allows the user to cancel the dialog or choose a new hotkey or 'clear'
	'a hotkey (set no hotkey for the event).
	Private m_callerRegistryName As String 'Registry name of the caller.
	''' <summary>
	''' This holds the caller's keystroke until OK replaces it after validation.
	''' </summary>
	Private m_hotkeyChosen As HookLibrary.KeyStroke
	''' <summary>
	''' This is the caller's own collection, used only for the duplicate check.
	''' </summary>
	Private m_takenHotkeys As System.Collections.ObjectModel.Collection(Of Object)
	Private m_langStrings As Dictionary(Of String, String) 'Language strings for the message files.
	Private m_dlgResult As DialogResult
	
	Private Sub chkCtrl_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkCtrl.CheckStateChanged
		UpdatePreview()
	End Sub
	
	Private Sub chkAlt_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAlt.CheckStateChanged
		UpdatePreview()
	End Sub
	
	Private Sub chkShft_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkShft.CheckStateChanged
		UpdatePreview()
	End Sub
	
	Private Sub cboHotKey_DropDownClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboHotkey.DropDownClosed
		UpdatePreview()
	End Sub
	
	Private Sub cboHotkey_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboHotkey.SelectedIndexChanged
		UpdatePreview()
	End Sub
	
	Private Sub UpdatePreview()
		'Display the current hotkey menu string
		Dim keystrokeWanted As HookLibrary.KeyStroke
		keystrokeWanted = New HookLibrary.KeyStroke
		
		'Simulate a hotkey press.  First, build the KeyStroke from the boxes and the combo.
		keystrokeWanted.Alt = chkAlt.Checked
		keystrokeWanted.Ctrl = chkCtrl.Checked
		keystrokeWanted.Shift = chkShft.Checked
		Dim kcHotkey As KeysConverter
		kcHotkey = New KeysConverter
		' The combo text is parsed, not the selected item, so typed text goes through the same
		' conversion.
		If cboHotkey.Text <> "" Then keystrokeWanted.KeyCode = kcHotkey.ConvertFromString(cboHotkey.Text)
		
		lblHotkey.Text = CYSUtil.YSUtil_GetHotkeyDisplayText(keystrokeWanted)
		lblHotkey.Refresh()
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		m_dlgResult = System.Windows.Forms.DialogResult.Cancel
		Close()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		Const MB_OK As Short = 0
		Dim newHotkeyKeyStroke As HookLibrary.KeyStroke
		Dim validateKeyPress As Boolean
		Dim strErrMsg As String
		
		validateKeyPress = True
		m_dlgResult = System.Windows.Forms.DialogResult.Ignore 'Not important what this is, this is an
		'control-scope variable instead of a procedure-scope variable.
		'IT MUST BE IGNORE, not OK, or
		'the user could click OK then quickly hit Cancel and get away with
		'choosing a hotkey.  The hotkey doesn't really get chosen until
		'the user clicks "OK" and passes validation and exits the dialog
		'(the message about hotkey choosing is NOT cancel-able).
		'Should NOT be cancel either, this is being left as ignore;.
		
		newHotkeyKeyStroke = New HookLibrary.KeyStroke
		
		'Simulate a hotkey press.  First, build the KeyStroke from the boxes and the combo.
		
		newHotkeyKeyStroke.Alt = chkAlt.Checked
		newHotkeyKeyStroke.Ctrl = chkCtrl.Checked
		newHotkeyKeyStroke.Shift = chkShft.Checked
		Dim kcHotkey As KeysConverter
		kcHotkey = New KeysConverter
		If cboHotkey.Text <> "" Then newHotkeyKeyStroke.KeyCode = kcHotkey.ConvertFromString(cboHotkey.Text)
		
		'Validate that the user chose at least ctrl or shift or alt, not the letter alone.
		If Not newHotkeyKeyStroke.Alt And Not newHotkeyKeyStroke.Ctrl And Not newHotkeyKeyStroke.Shift Then
			' Only A to Z are rejected without a modifier; a function key such as F5 may be used
			' alone.
			If newHotkeyKeyStroke.KeyCode >= System.Windows.Forms.Keys.A And newHotkeyKeyStroke.KeyCode <= System.Windows.Forms.Keys.Z Then
				strErrMsg = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 83) & vbCr & vbCr & CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 84)
				MsgBox(strErrMsg, MB_OK, CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 82))
				validateKeyPress = False
			End If
		End If
		
		If validateKeyPress = True Then ' If validation passed
			' The duplicate check runs only after the modifier rule passes, so the user sees at
			' most one message per click.
			If IsHotkeyTaken(newHotkeyKeyStroke) = True Then 'This hotkey is already taken.
				strErrMsg = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 85) & vbCr & vbCr & CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 86)
				MsgBox(strErrMsg, MB_OK, CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 87))
				' Returning here keeps the dialog open with m_dlgResult still Ignore, so a later
				' Cancel or close cannot pass the rejected keystroke to the caller.
				Exit Sub
			End If
			
			'Done validating.  Return the hotkey.
			m_hotkeyChosen = newHotkeyKeyStroke
			
			m_dlgResult = System.Windows.Forms.DialogResult.OK
			Close()
		End If
	End Sub
	
	''' <summary>
	''' Shows the dialog modally and returns m_dlgResult, not the ShowDialog result. OK means
	''' ioHotkey now holds the new keystroke. Cancel, or a close through the title bar, leaves
	''' ioHotkey as passed in; that close returns Ignore if a failed OK came first. Every item in
	''' takenHotkeys must be a CUIElement.
	''' </summary>
	Public Function ShowChooseHotkey(ByRef callerRegistryName As String, ByRef ioHotkey As HookLibrary.KeyStroke, ByRef takenHotkeys As System.Collections.ObjectModel.Collection(Of Object)) As System.Windows.Forms.DialogResult
		'PURPOSE: RETURNS NEW HOTKEY.
		
		m_callerRegistryName = callerRegistryName
		CYSUtil.YSUtil_LoadLanguageStrings(m_langStrings, "ElnetoSoftware")
		' This overwrites lblHotkey with a language string, so it must run before the preview is
		' drawn at the end of setup.
		SetControlsWithLocalStrings()
		' The combo must be filled before FindStringExact below. Items are Keys names, so Keys.F7
		' is found as "F7".
		InitializeComboBox()
		
		'Set the currently selected combo item to nothing.
		cboHotkey.SelectedIndex = -1
		
		m_hotkeyChosen = ioHotkey
		m_takenHotkeys = takenHotkeys 'Save a ptr to the collection.
		
		'Draw the current hotkey, if any, and the event name in the listbox label.
		
		If m_hotkeyChosen.Shift = True Then chkShft.CheckState = System.Windows.Forms.CheckState.Checked
		' The boxes are only ever checked here, never cleared, so this relies on a fresh form
		' where all three start unchecked. Each change fires UpdatePreview before the key is
		' selected, and the label is set again once the key is in place.
		If m_hotkeyChosen.Ctrl = True Then chkCtrl.CheckState = System.Windows.Forms.CheckState.Checked
		If m_hotkeyChosen.Alt = True Then chkAlt.CheckState = System.Windows.Forms.CheckState.Checked
		
		Dim hotkeyIndex As Integer
		' A key that is not in the list gives -1 and leaves the combo blank.
		hotkeyIndex = cboHotkey.FindStringExact(m_hotkeyChosen.KeyCode.ToString())
		If hotkeyIndex < 0 Then hotkeyIndex = -1
		cboHotkey.SelectedIndex = hotkeyIndex
		lblHotkey.Text = CYSUtil.YSUtil_GetHotkeyDisplayText(m_hotkeyChosen)
		
		'Show the form modally
		CYSUtil.YSUtil_CenterForm(Me)
		' The buttons record the outcome in m_dlgResult, and that field, not the return value of
		' ShowDialog, decides what is returned.
		Me.ShowDialog()
		
		'No values are returned in ioHotkey if the user clicked Cancel.
		If m_dlgResult = System.Windows.Forms.DialogResult.OK Then
			ioHotkey = m_hotkeyChosen
		End If
		
		' The caller's collection is only needed while the dialog is open.
		m_takenHotkeys = Nothing
		ShowChooseHotkey = m_dlgResult
	End Function
	
	Private Function IsHotkeyTaken(ByRef keystrokeWanted As HookLibrary.KeyStroke) As Boolean
		IsHotkeyTaken = False
		
		Dim i As Integer
		For i = 0 To m_takenHotkeys.Count - 1
			' The cast throws if an item is not a CUIElement. The scan stops at the first match,
			' and an empty collection means no conflict.
			If CType(m_takenHotkeys(i), CUIElement).Hotkey.IsMatch(keystrokeWanted) Then
				IsHotkeyTaken = True
				Exit For
			End If
		Next 
	End Function
	
	Private Sub InitializeComboBox()
		'Purpose: Loads hotkeys into the combo box.
		
		Dim kHotkey As System.Windows.Forms.Keys
		
		'create some keys for the users convenience to use in hotkeys
		kHotkey = System.Windows.Forms.Keys.A
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.B
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.C
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.D
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.E
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.F
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.G
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.H
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.I
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.J
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.K
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.L
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.M
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.N
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.O
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.P
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.Q
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.R
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.S
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.T
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.U
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.V
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.W
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.X
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.Y
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.Z
		cboHotkey.Items.Add(kHotkey.ToString())
		
		kHotkey = System.Windows.Forms.Keys.F1
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.F2
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.F3
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.F4
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.F5
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.F6
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.F7
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.F8
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.F9
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.F10
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.F11
		cboHotkey.Items.Add(kHotkey.ToString())
		kHotkey = System.Windows.Forms.Keys.F12
		cboHotkey.Items.Add(kHotkey.ToString())
	End Sub
	
	Private Sub SetControlsWithLocalStrings()
		'Purpose: Loads local strings into the controls on this form.
		Me.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 132)
		
		Me.Frame1.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 16)
		Me.chkCtrl.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 17)
		Me.Label10.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 18)
		Me.lblHotkey.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 19)
		Me.cmdOk.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 20)
		Me.cmdCancel.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 21)
		
		Me.chkShft.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 100)
		Me.chkAlt.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 101)
	End Sub
	
	Private Sub frmChooseHotkey_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		' KeyPreview lets the form see Escape before any control does, and going through
		' cmdCancel_Click records Cancel.
		If KeyAscii = Keys.Escape Then
			cmdCancel_Click(cmdCancel, New System.EventArgs())
		End If 
		eventArgs.KeyChar = Chr(KeyAscii)
		' A character code of 0 is marked handled so it goes no further.
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub frmChooseHotkey_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		CYSUtil.YSUtil_SetTheme(Me)
	End Sub
End Class
