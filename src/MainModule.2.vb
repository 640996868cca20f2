' Main reads the command line as a run of double-quoted values, in order: save folder, file name,
' the pptStr value, maximum width and maximum height. It stores them in public module fields
' shared with the rest of the program. If any expected quote is missing, Main returns without
' showing anything. Otherwise it opens Form1 modally, and that form's timer starts the Converter.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.Compatibility
Module MainModule
	Public savepath As String
	Public filename As String
	Public pptStr As String
	Public maxWidth As Short
	Public maxHeight As Short
	
	
	Public Converter As New PptSlideExporter
	
	<STAThread()> _
	Public Sub Main()
		Dim strCommand, sep As String
		Dim len_Renamed, count1, count2, count3, count4, count5, count6, count7, count8, count10, count11 As Short
		
		sep = """"
		strCommand = Command()
		len_Renamed = Len(strCommand)
		count1 = InStr(1, strCommand, sep, CompareMethod.Text)
		' InStr returns 0 when no quote is found.
		If len_Renamed < count1 Or count1 = 0 Then
			Exit Sub
		End If
		count2 = InStr(count1 + 1, strCommand, sep, CompareMethod.Text)
		If len_Renamed < count2 Or count2 = 0 Then
			Exit Sub
		End If
		' For a command starting "C:\out", count1 is 1 and count2 is 8, so Mid takes 6 characters
		' from position 2, giving C:\out, which then becomes C:\out\.
		savepath = Mid(strCommand, count1 + 1, count2 - (count1) - 1)
		If Not savepath.EndsWith("\") Then
			savepath = savepath & "\"
		End If
		
		' Text between a closing quote and the next opening quote is skipped.
		count5 = InStr(count2 + 1, strCommand, sep, CompareMethod.Text)
		If len_Renamed < count5 Or count5 = 0 Then
			Exit Sub
		End If
		count3 = InStr(count5 + 1, strCommand, sep, CompareMethod.Text)
		If len_Renamed < count3 Or count3 = 0 Then
			Exit Sub
		End If
		filename = Mid(strCommand, count5 + 1, count3 - (count5) - 1)
		count10 = InStr(count3 + 1, strCommand, sep, CompareMethod.Text)
		If len_Renamed < count10 Or count10 = 0 Then
			Exit Sub
		End If
		
		count6 = InStr(count10 + 1, strCommand, sep, CompareMethod.Text)
		If len_Renamed < count6 Or count6 = 0 Then
			Exit Sub
		End If
		pptStr = Mid(strCommand, count10 + 1, count6 - (count10) - 1)
		count11 = InStr(count6 + 1, strCommand, sep, CompareMethod.Text)
		If len_Renamed < count11 Or count11 = 0 Then
			Exit Sub
		End If
		
		count7 = InStr(count11 + 1, strCommand, sep, CompareMethod.Text)
		If len_Renamed < count7 Or count7 = 0 Then
			Exit Sub
		End If
		Dim tempstr As String = Mid(strCommand, count11 + 1, count7 - (count11) - 1)
		' Text that is not a number within Short's range makes this conversion throw.
		maxWidth = CType(tempstr, Short)
		count8 = InStr(count7 + 1, strCommand, sep, CompareMethod.Text)
		If len_Renamed < count8 Or count8 = 0 Then
			Exit Sub
		End If
		
		count4 = InStr(count8 + 1, strCommand, sep, CompareMethod.Text)
		If len_Renamed < count4 Or count4 = 0 Then
			Exit Sub
		End If
		tempstr = Mid(strCommand, count8 + 1, count4 - (count8) - 1)
		maxHeight = CType(tempstr, Short)
		' Modal show keeps Main here until the form closes.
		VB6.ShowForm(vClassPPTConverter.Form1, VB6.FormShowConstants.Modal, Nothing)
	End Sub
End Module
