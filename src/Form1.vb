' Progress window that starts the slide conversion and mirrors its state. Timer1 fires once,
' queues the converter's cmdStart on a thread pool thread and switches on TimerForm, whose ticks
' copy the converter's labels, progress count and close flag into the controls. Cancelling, by the
' button or by closing the window early, raises the converter's cancel flag and creates
' canceled.tmp in the save folder.
Option Strict Off
Option Explicit On
Friend Class Form1
	Inherits System.Windows.Forms.Form
	
	
	Private Sub Form_Terminate()
		
		
		Me.Close()
	End Sub
	Public Sub Form1_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		' When the converter has not finished, closing the window counts as a cancel.
		If _converter.closeForm Then
			Me.Close()
		Else
			cancelLoad()
		End If
	End Sub
	
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
		Timer1.Enabled = False
		System.Threading.ThreadPool.QueueUserWorkItem(AddressOf _converter.cmdStart)
		TimerForm.Enabled = True
	End Sub
	
	Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
		
		
	End Sub
	Private Sub cancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelBtn.Click
		
		
		
		cancelLoad()
	End Sub
	Private Sub cancelLoad()
		_converter.cancelProcess = True
		System.IO.File.Create(savepath & "\canceled.tmp").Close()
	End Sub
	Private Sub TimerForm_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerForm.Tick
		If _converter.setProgressBounds Then
			ProgressBar1.Minimum = 1
			ProgressBar1.Maximum = _converter.m_count
			_converter.setProgressBounds = False
			
		End If
		Label1.Text = _converter.label1Text
		Label2.Text = _converter.label2Text
		' Zero is skipped, since the bar's minimum is 1.
		If _converter.progressSetting > 0 Then
			ProgressBar1.Value = _converter.progressSetting
		End If
		If _converter.closeForm Then
			Me.Hide()
			Call Form1_FormClosed(Nothing, _converter.closeMsg)
		End If
	End Sub
End Class
