' Provides a license-key entry form with six boxes of up to four characters each, styled with a
' drawn background and emblem. Per-box helpers watch for a pasted whole key and hand back its six
' regex groups, which fill every box at once. Keystrokes are filtered to uppercase letters, digits
' and editing shortcuts, and a full box moves focus onward. The verify button joins the boxes with
' dashes and passes the key to SetKey, and the returned status decides whether to save the key and
' switch forms, show an error, or exit.
Option Explicit On 
Option Strict On
Option Compare Binary

Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace cc
Public Class RegistrationForm

	''' <summary>
	''' Each helper wraps one key box and raises OnPasteKey, which PasteKey handles for all six.
	''' </summary>
	Private WithEvents tbp1 As TextBoxPaste
	Private WithEvents tbp2 As TextBoxPaste
	Private WithEvents tbp3 As TextBoxPaste
	Private WithEvents tbp4 As TextBoxPaste
	Private WithEvents tbp5 As TextBoxPaste
	Private WithEvents tbp6 As TextBoxPaste

	Public Sub New()
		InitializeComponent()
		' Double buffering with user painting lets the Paint handlers draw over the background
		' without flicker.
		Me.SetStyle(ControlStyles.DoubleBuffer, True)
		Me.SetStyle(ControlStyles.AllPaintingInWmPaint, False)
		Me.SetStyle(ControlStyles.ResizeRedraw, True)
		Me.SetStyle(ControlStyles.UserPaint, True)
	End Sub
	''' <summary>
	''' The background is built from the current size, so it must run after InitializeComponent has
	''' sized the form.
	''' </summary>
	Private Sub RegistrationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Me.BackgroundImage = frmBackground(Me.Width, Me.Height)
		tbp1 = New TextBoxPaste(Part1)
		tbp2 = New TextBoxPaste(Part2)
		tbp3 = New TextBoxPaste(Part3)
		tbp4 = New TextBoxPaste(Part4)
		tbp5 = New TextBoxPaste(Part5)
		tbp6 = New TextBoxPaste(Part6)
	End Sub
	''' <summary>
	''' Groups(1) to Groups(6) are read by index, so the match must supply at least six groups. The
	''' caret ends after the fourth character of the last box.
	''' </summary>
	Private Sub PasteKey(ByVal Groups As GroupCollection) Handles tbp1.OnPasteKey, tbp2.OnPasteKey, tbp3.OnPasteKey, tbp4.OnPasteKey, tbp5.OnPasteKey, tbp6.OnPasteKey
		Part1.Text = Groups(1).Value
		Part2.Text = Groups(2).Value
		Part3.Text = Groups(3).Value
		Part4.Text = Groups(4).Value
		Part5.Text = Groups(5).Value
		Part6.Text = Groups(6).Value
		Part6.Focus()
		Part6.Select(4, 0)
	End Sub
	Private Sub Part1to6_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Part1.KeyPress, Part2.KeyPress, Part3.KeyPress, Part4.KeyPress, Part5.KeyPress, Part6.KeyPress
		' filterKey returns True to drop a key. CBool turns the Object result into the Handled
		' flag.
		e.Handled = CBool(filterKey(e))
	End Sub
	Private Sub Part1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Part1.KeyUp
		' Focus moves only when the box is full, the caret is at its end and the next box is
		' empty. This keeps edits inside an earlier box from jumping ahead.
		If Part1.Text.Length = 4 And Part1.SelectionStart = 4 And Part2.Text.Length = 0 Then
			Part2.Focus()
		End If
	End Sub
	Private Sub Part2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Part2.KeyUp
		If Part2.Text.Length = 4 And Part2.SelectionStart = 4 And Part3.Text.Length = 0 Then
			Part3.Focus()
		End If
	End Sub
	Private Sub Part3_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Part3.KeyUp
		If Part3.Text.Length = 4 And Part3.SelectionStart = 4 And Part4.Text.Length = 0 Then
			Part4.Focus()
		End If
	End Sub
	Private Sub Part4_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Part4.KeyUp
		If Part4.Text.Length = 4 And Part4.SelectionStart = 4 And Part5.Text.Length = 0 Then
			Part5.Focus()
		End If
	End Sub
	Private Sub Part5_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Part5.KeyUp
		If Part5.Text.Length = 4 And Part5.SelectionStart = 4 And Part6.Text.Length = 0 Then
			Part6.Focus()
		End If
	End Sub
	''' <summary>
	''' Allowed keys are uppercase letters, digits, backspace (8) and Ctrl+V (22). Ctrl+C, Ctrl+X
	''' and Ctrl+Z (3, 24, 26) also fall through to Return False and are kept.
	''' </summary>
	Private Function filterKey(ByVal e As KeyPressEventArgs) As Object
		Select Case Asc(e.KeyChar)
			Case 65 To 90
			Case 48 To 57
			Case 8, 22
			Case 3, 24, 26
			' Lowercase letters are resent as uppercase and the original is dropped. For example,
			' 'a' (97) becomes 'A' (65).
			Case 97 To 122
				SendKeys.Send(Chr(Asc(e.KeyChar) - 32))
				Return True
			Case Else
				Return True
		End Select
		Return False
	End Function
	Private Sub RegistrationForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		' Closing this form brings back the main form.
		AppContext.MainForm.Show()
	End Sub
	Private Sub RegistrationForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
		e.Graphics.DrawImage(Resources.GetImage("armor"), New Point(8, 8))
	End Sub

	Private Sub RegistrationForm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
		Me.Part1.Select()
	End Sub

	Private Sub cmdVer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVer.Click
		' Inputs are disabled and DoEvents repaints them before SetKey blocks, so no second click
		' or edit slips in meanwhile.
		cmdVer.Enabled = False
		Part1.Enabled = False
		Part2.Enabled = False
		Part3.Enabled = False
		Part4.Enabled = False
		Part5.Enabled = False
		Part6.Enabled = False
		Application.DoEvents()
		Dim newkey As String
		Dim serial As AppAPI.AuthStatus
		' The key is built as six parts joined by dashes, for example
		' "ABCD-EFGH-IJKL-MNOP-QRST-UVWX".
		newkey = String.Concat(Part1.Text, "-", Part2.Text, "-", Part3.Text, "-", Part4.Text, "-", Part5.Text, "-", Part6.Text)
		serial = myAPI.SetKey(newkey)
		Select Case serial
			Case AppAPI.AuthStatus.FAILED_SERIAL
				MsgBox("The key provided appears to be invalid. Please check you entry and try again.", MsgBoxStyle.Critical, "Invalid Key")
			Case AppAPI.AuthStatus.FAILED_HDD_KEY
				' When the status is FAILED_HDD_KEY, the key is still saved and set before
				' switching to the badkey form.
				myAppSettings.setValue("key", newkey)
				Me.Visible = False
				myAPI.ProductKey = newkey
				AppContext.SwitchTo(New badkey(), False)
			Case AppAPI.AuthStatus.FRAUD
				MsgBox("The license key you entered and/or your computer has been fraud listed. You must contact support to activate your software. Cookie Crumble will now exit.")
				Application.Exit()
			Case AppAPI.AuthStatus.AUTHORIZED
				myAppSettings.setValue("key", newkey)
				Me.Visible = False
				MsgBox("Thank you for registering your copy of Cookie Crumble!", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "Key Accepted")
				AppContext.SwitchTo(New Form1, True)
		End Select
		' Controls are re-enabled after every status, including ones the Select does not match and
		' cases where the form was hidden.
		cmdVer.Enabled = True
		Part1.Enabled = True
		Part2.Enabled = True
		Part3.Enabled = True
		Part4.Enabled = True
		Part5.Enabled = True
		Part6.Enabled = True

	End Sub

	Private Sub cmdVer_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles cmdVer.Paint
		DrawXPButton(sender, e)
	End Sub


End Class
End Namespace
