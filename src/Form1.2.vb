' Form that Main shows modally; its timer's first tick switches the timer off and hands control to
' the shared Converter's cmdStart.
Option Strict Off
Option Explicit On
Imports Microsoft.Office.Interop.PowerPoint
Friend Class Form1
	Inherits System.Windows.Forms.Form
	
	Private Sub Form_Terminate()
		Me.Close()
	End Sub
	
	Public Sub Form1_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		Me.Close()
	End Sub
	
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		' Disabled before the call so no later tick can start the conversion again.
		Timer1.Enabled = False
		Converter.cmdStart()
	End Sub
	
	Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
	End Sub
End Class
