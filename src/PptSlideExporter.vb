' Drives a PowerPoint instance to turn one presentation into files for another program: a
' titles/backgrounds list, a notes list, and per-slide JPG/PNG images, plus a status code file
' when the run cannot start. cmdStart reads settings from MainModule, checks the PowerPoint
' version, and opens the presentation (re-saved as a version 7 copy on versions 8 and 9). It then
' calls SaveSlideImages, which runs PassExtractedTitle, then PassExtractedNotes, then the image
' exports. continueProcess carries success between those steps, and outfilename is shared by
' passData and PassExtractedTitle, so whichever writes last wins.
Imports Microsoft.VisualBasic.Compatibility
Imports Office = Microsoft.Office.Core

Friend Class PptSlideExporter
    Public MSPPT As Microsoft.Office.Interop.PowerPoint.Application
    ''' <summary>
    ''' Slide count of the open presentation, re-read after the version 7 copy is reopened; it is
    ''' the upper bound of the export loop and the progress bar maximum.
    ''' </summary>
    Public m_count As Short
    Public filename As String
    ''' <summary>
    ''' 1 exports only SLIDEn.jpg; 2 also exports SLIDEn.png and the two background images; any
    ''' other value exports nothing in the loop.
    ''' </summary>
    Public imagesIndex As Short
    Public maxWidth As Short
    Public maxHeight As Short
    Public outfilename As String
    Public notesOutFilename As String
    ''' <summary>
    ''' Set True or False by PassExtractedTitle and PassExtractedNotes, and set False by a failed
    ''' export; SaveSlideImages stops when it is False.
    ''' </summary>
    Public continueProcess As Boolean

    ''' <summary>
    ''' Multiplier on the computed export size, chosen per PowerPoint version in cmdStart and
    ''' reduced in SaveSlideImages when the absolute cap is hit.
    ''' </summary>
    Dim scale As Double
    ''' <summary>
    ''' Hard caps on export pixels, initialised to 3072x2304 in cmdStart and lowered to 960x720 for
    ''' version 12 build 6211.
    ''' </summary>
    Dim absMaxWidth As Integer
    Dim absMaxHeight As Integer
    ''' <summary>
    ''' Largest factor by which a slide's point size may be enlarged before scale is applied;
    ''' SaveSlideImages turns it into the minimum ratio 1/upscaleLimit.
    ''' </summary>
    Dim upscaleLimit As Double


    ''' <summary>
    ''' Sets up and runs one whole conversion; every early exit hides and closes Form1, and the
    ''' three refusal cases write a negative code through passData instead of exporting.
    ''' </summary>
    Sub cmdStart()

        ' With Resume Next, a failing COM call does not stop the routine, so later steps run on
        ' whatever state remains.
        On Error Resume Next
        Err.Clear()


        Dim build As Short
        Dim buildNo As String
        Dim spacePos As Short
        Dim vLen As Short
        Dim pptversion As Short
        Dim verStr As String
        Dim verName As String
        Dim resType As String
        Dim svPath As String
        Dim SplitString As String
        Dim warningMsg As String

        svPath = savepath
        filename = MainModule.filename
        resType = pptStr
        maxWidth = MainModule.maxWidth
        maxHeight = MainModule.maxHeight
        absMaxWidth = 3072
        absMaxHeight = 2304

        outfilename = svPath & "imagedat.tmp"
        notesOutFilename = svPath & "notesdat.tmp"

        ' The quality word is whatever follows the second space of pptStr, e.g. "a b Quality"
        ' gives spacePos 2, then 4, then "Quality"; with fewer than two spaces it stays
        ' "Smallest".
        verStr = "Smallest"
        SplitString = " "
        spacePos = InStr(1, resType, SplitString, CompareMethod.Text)
        If spacePos > 0 Then
            spacePos = InStr(spacePos + 1, resType, SplitString, CompareMethod.Text)
            If spacePos > 0 Then
                verStr = Mid(resType, (spacePos + 1))
            End If
        End If

        If verStr = "Smallest" Then imagesIndex = 1
        If verStr = "Quality" Then imagesIndex = 2

        MSPPT = New Microsoft.Office.Interop.PowerPoint.Application

        If MSPPT Is Nothing Then
            Form1.Hide()
            Form1.Form1_FormClosed(Nothing, New System.Windows.Forms.FormClosedEventArgs(CloseReason.FormOwnerClosing))
            passData(-1)
            Exit Sub
        End If
        ' A presentation already open in the instance makes the run stop with code -3 rather than
        ' touch it.
        If MSPPT.Presentations.Count > 0 Then
            Form1.Hide()
            Form1.Form1_FormClosed(Nothing, New System.Windows.Forms.FormClosedEventArgs(CloseReason.FormOwnerClosing))
            passData(-3)
            Exit Sub
        End If

        verStr = MSPPT.Version
        buildNo = MSPPT.Build


        build = MSPPT.Build


        ' Trailing characters are cut one at a time until the rest is numeric, e.g. "11.0x"
        ' becomes "11.0" and then 11; if nothing numeric remains, "0" is used and the version
        ' counts as below 8.
        If IsNumeric(verStr) Then
            pptversion = MSPPT.Version
        Else
            vLen = Len(verStr)
            Do While Not IsNumeric(verStr)
                verStr = Left(verStr, vLen - 1)
                vLen = Len(verStr)
                If vLen = 0 Then
                    Exit Do
                End If
            Loop
            If Len(verStr) = 0 Then
                verStr = "0"
            End If
            pptversion = verStr
        End If

        ' Versions below 9 are held to JPG-only export whatever quality was asked for.
        If pptversion < 9 Then imagesIndex = 1

        ' Below version 8 PowerPoint is quit and code -2 written before any file is opened.
        If pptversion < 8 Then
            MSPPT.Quit()
            Form1.Hide()
            Form1.Form1_FormClosed(Nothing, New System.Windows.Forms.FormClosedEventArgs(CloseReason.FormOwnerClosing))
            passData(-2)
            Exit Sub
        End If

        MSPPT.Activate()
        MSPPT.WindowState = Microsoft.Office.Interop.PowerPoint.PpWindowState.ppWindowMinimized

        Form1.Label1.Text = "Loading presentation: " & filename & "  Please Wait..."
        Form1.Refresh()
        ' Opens writable, titled and with a window, so later shape deletions and master changes
        ' act on this open copy.
        MSPPT.Presentations.Open(filename, Office.MsoTriState.msoFalse, Office.MsoTriState.msoFalse, Office.MsoTriState.msoTrue)
        m_count = MSPPT.ActivePresentation.Slides.Count
        SplitString = svPath & "temp.ppt"

        scale = 1
        upscaleLimit = 4.0 ' max guaranteed resolution

        ' Exceeding either cap resets both limits, e.g. 4000x600 becomes 3072x2304, not 3072x600.
        If maxWidth > absMaxWidth Or maxHeight > absMaxHeight Then
            maxWidth = absMaxWidth
            maxHeight = absMaxHeight
        End If

        verName = "Unknown"
        ' Version 12 before build 6211 exports at four times the computed size; build 6211 keeps
        ' scale 1 but limits upscaling to 1.3 and caps output at 960x720.
        If pptversion = 12 Then
            ' Office 2007 [Version 12] (if build <6211) deliver 640x480 so request is x4
            If build < 6211 Then
                scale = 4
            Else
                ' Office 2007 bad rendering fix: SP2 [Version 12 / build=6211]] 
                ' > deliver  640x480 so request must be x1.25 to get 800x600
                scale = 1
                If build = 6211 Then
                    upscaleLimit = 1.3
                    If absMaxWidth > 960 Then absMaxWidth = 960
                    If absMaxHeight > 720 Then absMaxHeight = 720
                End If

            End If

            verName = "2007 "
        End If
        ' Office 2003 [Version 11] deliver 800x600
        ' between 6616-6626 it ignores image size and delivers 640x480 so request gives x0.8
        ' from 6612-? it obeys image size and delivers 2133x1600 so request gives x 1.33
        If pptversion = 11 Then
            ' Version 11 exports at twice the computed size.
            scale = 2
            verName = "2003 "
        End If
        If pptversion = 10 Then
            'XP does not handle shapes correctly.
            verName = "XP "
        End If
        If pptversion = 9 Then
            'Bad vertical placement of auotshapes from UPGRADING 7.0 presentations.
            verName = "2000 "
        End If
        ' up to Office XP [Version 10] and does not render graphics correctly
        If pptversion = 8 Then
            verName = "97 "
        End If

        warningMsg = "Your Powerpoint " & verName & "(" & verStr & "." & buildNo & ") may not adequately handle." & vbCrLf & _
        "XP Powerpoint presentations; if you continue it may crash." & vbCrLf & _
        "Please upgrade your Powerpoint application to (9.0.3821) or higher." & vbCrLf & _
        "You can get the upgrade at http://office.microsoft.com/productupdates/maincatalog.aspx" & vbCrLf & _
        "Press Cancel to stop the conversion; OK to continue."

        ' Versions 8 and 9 work from a PowerPoint 7 format copy saved as temp.ppt in the save
        ' path; the original is closed and the copy reopened, so every later step reads the copy.
        If pptversion <= 9 Then
            If pptversion = 9 And build < 3821 Then
                ' Only version 9 builds below 3821 get this prompt; Cancel skips all export and
                ' goes straight to cleanup.
                Select Case MsgBox(warningMsg, vbOKCancel, "teldeFen! PowerPoint Converter Warning")
                    Case vbCancel
                        GoTo exitrtn
                End Select
            End If

            Form1.Label1.Text = "Converting Presentation: " & filename & "  Please Wait..."
            Form1.Refresh()
            MSPPT.ActivePresentation.SaveCopyAs(SplitString, Microsoft.Office.Interop.PowerPoint.PpSaveAsFileType.ppSaveAsPowerPoint7, Office.MsoTriState.msoTriStateMixed)
            MSPPT.Presentations(1).Close()
            MSPPT.Presentations.Open(SplitString, Office.MsoTriState.msoFalse, Office.MsoTriState.msoFalse, Office.MsoTriState.msoTrue)
            m_count = MSPPT.ActivePresentation.Slides.Count

        End If
        Form1.Label1.Text = filename & " contains " & m_count & " slides. Please Wait..."
        Form1.Refresh()
        SaveSlideImages(pptversion)

' Cleanup shared by the normal end and the Cancel path: PowerPoint is quit without saving the
' presentation from here.
exitrtn:
        Form1.Hide()
        MSPPT.Quit()
        Form1.Form1_FormClosed(Nothing, New System.Windows.Forms.FormClosedEventArgs(CloseReason.FormOwnerClosing))

    End Sub

    ''' <summary>
    ''' Titles and notes must succeed before any image is written; the export size is computed once
    ''' and reused for every slide.
    ''' </summary>
    Public Sub SaveSlideImages(ByVal version As Object)
        On Error Resume Next
        Err.Clear()

        Dim i As Short
        Dim sldY As Short
        Dim sldX As Short
        Dim xRatio As Double
        Dim yRatio As Double
        Dim minRatio As Double

        ' Get titles first
        Form1.Label2.Text = "Exporting Slide titles"
        Form1.Refresh()
        PassExtractedTitle()
        If Me.continueProcess = False Then Exit Sub

        ' Get Notes
        Form1.Label2.Text = "Exporting Slide notes"
        Form1.Refresh()
        PassExtractedNotes()
        If Me.continueProcess = False Then Exit Sub

        With MSPPT.ActivePresentation.PageSetup
            sldX = .SlideWidth
            sldY = .SlideHeight

            ' The ratio floor limits enlargement, e.g. upscaleLimit 1.3 with a 720-point width and
            ' 960-pixel limit gives 0.75, raised to 0.769, so about 936 pixels before scale.
            If maxWidth > 0 And maxHeight > 0 Then
                minRatio = 1 / upscaleLimit 'default 0.25
                xRatio = (sldX / maxWidth)
                yRatio = (sldY / maxHeight)
                If xRatio < minRatio Then xRatio = minRatio
                If yRatio < minRatio Then yRatio = minRatio
                ' The larger ratio decides the fit. E.g. a 720x540 slide with limits 800x600 gives
                ' ratios 0.9 and 0.9, so 800x600 at scale 1 and 1600x1200 at scale 2.
                If xRatio > yRatio Then
                    ' Scale and then check if the calculated width is > the allowed maximum
                    sldX = scale * (sldX / xRatio)
                    If sldX > absMaxWidth Then
                        scale = scale * absMaxWidth / sldX
                        sldX = absMaxWidth
                    End If
                    sldY = scale * (sldY / xRatio)
                Else
                    sldY = scale * (sldY / yRatio)
                    ' E.g. scale 4 gives a height of 2400, above 2304, so scale drops to 3.84 and
                    ' the width becomes 3.84*800 = 3072; only the height is checked on this
                    ' branch.
                    If sldY > absMaxHeight Then
                        scale = scale * absMaxHeight / sldY
                        sldY = absMaxHeight
                    End If
                    sldX = scale * (sldX / yRatio)
                End If

            End If
        End With

        Form1.ProgressBar1.Minimum = 1
        Form1.ProgressBar1.Maximum = m_count
        ' The bound is m_count when continueProcess is True (True is -1 in a bitwise And) and 0
        ' when False; it is read once, so stopping inside the loop relies on Exit Sub.
        For i = 1 To m_count And continueProcess
            Form1.ProgressBar1.Value = i

            If imagesIndex = 1 Or imagesIndex = 2 Then
                Form1.Label2.Text = "Exporting Slide" & i & ".jpg"
                Form1.Refresh()
                Dim slide1 As Microsoft.Office.Interop.PowerPoint.Slide = MSPPT.ActivePresentation.Slides(i)
                slide1.Export(savepath & "/SLIDE" & i & ".jpg", "jpg", sldX, sldY)   ' swap path del as required for safari
                ' Err is checked after each Export because of Resume Next; the numeric prefix 1 to
                ' 4 tells which of the four exports failed.
                If Err.Number <> 0 Then
                    MsgBox("1. " & Err.Description, MsgBoxStyle.Critical)
                    continueProcess = False
                    Exit Sub
                End If
                slide1 = Nothing

                If imagesIndex = 2 Then
                    Form1.Label2.Text = "Exporting Slide" & i & ".png"
                    Form1.Refresh()
                    Dim slide11 As Microsoft.Office.Interop.PowerPoint.Slide = MSPPT.ActivePresentation.Slides(i)
                    slide11.Export(savepath & "SLIDE" & i & ".png", "png", sldX, sldY)   ' swap path del as required for safari
                    If Err.Number <> 0 Then
                        MsgBox("2. " & Err.Description, MsgBoxStyle.Critical)
                        continueProcess = False
                        Exit Sub
                    End If
                    slide11 = Nothing

                End If

            End If


            ' Every shape is removed, always deleting the first, so the background exports show
            ' only the slide background; this must follow the full-slide exports, which need the
            ' shapes.
            If imagesIndex = 2 Then
                While MSPPT.ActivePresentation.Slides(i).Shapes.Count > 0
                    MSPPT.ActivePresentation.Slides(i).Shapes(1).Delete()
                End While

                Form1.Label2.Text = "Exporting Slide Background" & i & ".png"
                Form1.Refresh()
                Dim slide1 As Microsoft.Office.Interop.PowerPoint.Slide = MSPPT.ActivePresentation.Slides(i)
                slide1.Export(savepath & "SLIDEBG" & i & ".PNG", "PNG", sldX, sldY)   ' swap path del as required for safari
                If Err.Number <> 0 Then
                    MsgBox("3. " & Err.Description, MsgBoxStyle.Critical)
                    continueProcess = False
                    Exit Sub
                End If

                slide1 = Nothing

                Form1.Label2.Text = "Exporting Slide Background" & i & ".jpg"
                Form1.Refresh()
                Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = MSPPT.ActivePresentation.Slides(i)
                slide.Export(savepath & "SLIDEBG" & i & ".JPG", "JPG", sldX, sldY)   ' swap path del as required for safari
                If Err.Number <> 0 Then
                    MsgBox("4. " & Err.Description, MsgBoxStyle.Critical)
                    continueProcess = False
                    Exit Sub
                End If

                slide = Nothing

            End If
        Next i


    End Sub

    ''' <summary>
    ''' Writes one status code to outfilename, replacing its contents: -1 no PowerPoint instance, -2
    ''' version below 8, -3 a presentation already open.
    ''' </summary>
    Private Sub passData(ByRef data As Short)
        Dim nFile As Short

        On Error GoTo exitpoint


        nFile = FreeFile()

        FileOpen(nFile, outfilename, OpenMode.Output)
        Dim fileOpened As Boolean = True

        PrintLine(nFile, data)

exitpoint:
        ' fileOpened is False when FileOpen fails, since its initializer line is skipped, so only
        ' a file actually opened is closed.
        If fileOpened Then FileClose(nFile)
        If Err.Number <> 0 Then
            MsgBox(Err.Description, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Writes the body placeholder text of each slide's notes page to notesOutFilename, one
    ''' parseNotes result per matching shape, and sets continueProcess from the outcome.
    ''' </summary>
    Public Sub PassExtractedNotes()
        Dim nFile As Integer
        On Error GoTo exitRoutine
        nFile = FreeFile()
        FileOpen(nFile, Me.notesOutFilename, OpenMode.Output)
        Dim fileOpened As Boolean = True
        Dim tShape As Microsoft.Office.Interop.PowerPoint.Shape
        Dim tSlide As Microsoft.Office.Interop.PowerPoint.Slide

        Dim outstr As String

        ' Check slide for notes
        For Each tSlide In Me.MSPPT.ActivePresentation.Slides

            ' check each slide for notes
            For Each tShape In tSlide.NotesPage.Shapes
                If tShape.Type = Office.MsoShapeType.msoPlaceholder Then
                    If tShape.PlaceholderFormat.Type = Microsoft.Office.Interop.PowerPoint.PpPlaceholderType.ppPlaceholderBody Then
                        If tShape.HasTextFrame Then
                            If tShape.TextFrame.HasText Then
                                outstr = parseNotes(tShape.TextFrame.TextRange.Text, tSlide.SlideNumber)
                                PrintLine(nFile, outstr)
                            End If
                        End If
                    End If
                End If
            Next
        Next
exitRoutine:
        If fileOpened Then FileClose(nFile)
        If Err.Number <> 0 Then
            MsgBox(Err.Description, MsgBoxStyle.Critical)
            Me.continueProcess = False
        Else
            Me.continueProcess = True
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' Tags every line with the slide number, e.g. notes "a" CR "b" for slide 3 give "[3]a" CR
    ''' "[3]b"; when CR LF appears anywhere, only CR LF breaks are tagged.
    ''' </summary>
    Public Function parseNotes(ByVal notes As String, ByVal num As Integer) As String
        Dim tstr As String
        If notes.Contains(vbCrLf) Then
            tstr = Replace(notes, vbCrLf, vbCrLf & "[" & num & "]")
        Else
            tstr = Replace(notes, vbCr, vbCr & "[" & num & "]")
        End If

        'add slidenumber in square brackets.
        Return "[" & num & "]" & tstr

    End Function

    ''' <summary>
    ''' Writes outfilename as the slide count followed by one line per slide: a T or F for whether
    ''' the slide follows the master background, a three-digit title length and the title, e.g. "T
    ''' 005 Intro".
    ''' </summary>
    Public Sub PassExtractedTitle()
        Dim nFile As Short

        On Error GoTo exitRoutine
        nFile = FreeFile()
        FileOpen(nFile, outfilename, OpenMode.Output)
        Dim tdata As String
        Dim fileOpened As Boolean = True
        Dim tShape As Microsoft.Office.Interop.PowerPoint.Shape
        Dim tSlide As Microsoft.Office.Interop.PowerPoint.Slide
        Dim backgrid As String
        Dim defaultTitle As String

        defaultTitle = "Slide"
        ' Slide numbers are hidden on the master in the open presentation, so they are also absent
        ' from the images exported afterwards.
        Me.MSPPT.ActivePresentation.SlideMaster.HeadersFooters.SlideNumber.Visible = Office.MsoTriState.msoFalse

        PrintLine(nFile, Me.MSPPT.ActivePresentation.Slides.Count)

        ' determine slide background
        For Each tSlide In Me.MSPPT.ActivePresentation.Slides
            ' check each slide for title

            tdata = ""
            ' Only the first title or centre-title placeholder is used; Exit For stops the search
            ' even when it is empty.
            For Each tShape In tSlide.Shapes
                If tShape.Type = Office.MsoShapeType.msoPlaceholder Then
                    If tShape.PlaceholderFormat.Type = Microsoft.Office.Interop.PowerPoint.PpPlaceholderType.ppPlaceholderCenterTitle Or _
                    tShape.PlaceholderFormat.Type = Microsoft.Office.Interop.PowerPoint.PpPlaceholderType.ppPlaceholderTitle Then
                        If tShape.TextFrame.HasText Then
                            tdata = tShape.TextFrame.TextRange.Text
                        End If
                        Exit For
                    End If
                End If
            Next
            ' An empty or missing title becomes "Slide" plus the slide number, e.g. "Slide7",
            ' length 006.
            If Len(tdata) = 0 Then
                tdata = defaultTitle & tSlide.SlideNumber
            End If

            If tSlide.FollowMasterBackground = Office.MsoTriState.msoTrue Then
                backgrid = "T"
            Else
                backgrid = "F"
            End If
            PrintLine(nFile, backgrid & " " & VB6.Format(Len(tdata), "000") & " " & tdata)
        Next
exitRoutine:
        If fileOpened Then FileClose(nFile)
        If Err.Number <> 0 Then
            MsgBox("5. " & Err.Description, MsgBoxStyle.Critical)
            Me.continueProcess = False

        Else
            Me.continueProcess = True
        End If

    End Sub


End Class
