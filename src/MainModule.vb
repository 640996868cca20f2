' Entry point that reads five quoted arguments from the command line into module fields shared
' with the progress window and converter, then shows the window modally. Values are taken strictly
' in order: save folder, presentation, options, maximum width, maximum height.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Module MainModule
	Public savepath As String
	Public filename As String
	Public pptStr As String
	Public _converter As New SlideExporter
	Public maxWidth, maxHeight As Short
    <STAThread()>
    Sub Main()

        Dim j As Short
        Dim k As Short
        Dim strCommand As String
        Dim slen As Short
        Dim l As Short
        Dim m As Short
        Dim q As Short
        Dim r As Short
        Dim strToFind As String
        Dim code As String

        ' Each value lies between a pair of quotes; if any quote is missing, Main exits without
        ' showing the window.
        strToFind = """" 'set this to find with quotes
        strCommand = Command()

        slen = Len(strCommand)
        q = InStr(1, strCommand, strToFind)
        If slen < q Or q = 0 Then Exit Sub
        j = InStr(q + 1, strCommand, strToFind)
        If slen < j Or j = 0 Then Exit Sub
        ' For the line "C:\out" "a.pptx" "x y Quality" "800" "600", q = 1 and j = 8, so Mid
        ' takes 6 characters, giving C:\out, and then a backslash is added.
        savepath = Mid(strCommand, q + 1, j - q - 1)
        If Not savepath.EndsWith("\") Then savepath = savepath & "\"
        r = InStr(j + 1, strCommand, strToFind)
        If slen < r Or r = 0 Then Exit Sub
        k = InStr(r + 1, strCommand, strToFind)
        If slen < k Or k = 0 Then Exit Sub
        filename = Mid(strCommand, r + 1, k - r - 1)
        l = InStr(k + 1, strCommand, strToFind)
        If slen < l Or l = 0 Then Exit Sub
        m = InStr(l + 1, strCommand, strToFind)
        If slen < m Or m = 0 Then Exit Sub
        pptStr = Mid(strCommand, l + 1, m - l - 1)
        Dim p As Short
        p = InStr(m + 1, strCommand, strToFind)
        If slen < p Or p = 0 Then Exit Sub
        Dim n As Short
        n = InStr(p + 1, strCommand, strToFind)
        If slen < n Or n = 0 Then Exit Sub
        code = Mid(strCommand, p + 1, n - p - 1)
        ' CShort throws on text that is not a number or on a value beyond the Short range.
        maxWidth = CShort(code)
        'maxHeight
        Dim o As Short
        o = InStr(n + 1, strCommand, strToFind)
        If slen < o Or o = 0 Then Exit Sub
        Dim s As Short
        s = InStr(o + 1, strCommand, strToFind)
        If slen < s Or s = 0 Then Exit Sub
        code = Mid(strCommand, o + 1, s - o - 1)
        maxHeight = CShort(code)

        VB6.ShowForm(Form1, 1)
    End Sub
End Module
