' Drives a PowerPoint instance through COM to open one presentation and write its content into
' files under savepath: a title index, a notes file, one UTF-8 text file per slide that has text,
' and per-slide images. cmdStart wraps startImport, which reads the input path, sizes and quality
' keyword from MainModule, checks that PowerPoint started with no presentation open, and reads its
' version and build to pick a scale factor and size caps. For version 9 and older, startImport
' re-saves the input as temp.ppt before calling SaveSlideImages. SaveSlideImages runs the title,
' notes and text extractors in that order, stopping when any of them clears continueProcess, then
' computes one export size and exports each slide. Status and closing are reported only through
' public fields, and startup failures write a negative code to imagedat.tmp through passData.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Microsoft.VisualBasic.Compatibility
Imports System
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices.RuntimeEnvironment
Imports System.Windows.Forms
Imports System.ComponentModel.Component
Imports System.Text
''' <summary>
''' The label, progress and close fields are only written here and never read back, so they
''' exist for whoever holds this object.
''' </summary>
Friend Class SlideExporter
    Public PowerPointApp As PowerPoint.Application
    ''' <summary>
    ''' Slide count of the active presentation; it is re-read after the copy is reopened so that
    ''' loops over 1 to m_count match the open file.
    ''' </summary>
    Public m_count As Short
    Public filename As String
    ''' <summary>
    ''' 1 exports only a JPG per slide; 2 also exports a PNG plus shape-free JPG and PNG
    ''' backgrounds. It is set from the quality keyword and forced to 1 when the version is
    ''' below 9.
    ''' </summary>
    Public imagesIndex As Short
    ''' <summary>
    ''' Requested output box in pixels, copied from MainModule; both limits are replaced by the
    ''' absolute caps when either exceeds its cap, and a zero or negative value in either skips
    ''' scaling.
    ''' </summary>
    Public maxWidth As Short
    Public maxHeight As Short
    ''' <summary>
    ''' imagedat.tmp receives either one negative status code from passData or the title index
    ''' from PassExtractedTitle; both open it for Output, so the later writer replaces the
    ''' earlier one.
    ''' </summary>
    Public outfilename As String
    Public notesOutFilename As String
    Public textOutFilename As String
    ''' <summary>
    ''' Each extractor sets this True on success and False on error, and an error or cancel in
    ''' the slide loop also clears it; SaveSlideImages depends on the extractors setting it,
    ''' since startImport never does.
    ''' </summary>
    Public continueProcess As Boolean
    ''' <summary>
    ''' Only cleared in startImport; SaveSlideImages checks it before each slide and turns it
    ''' into continueProcess = False.
    ''' </summary>
    Public cancelProcess As Boolean
    Public label1Text As String
    Public label2Text As String
    Public setProgressBounds As Boolean
    Public progressSetting As Short
    Public closeMsg As FormClosedEventArgs
    Public closeForm As Boolean

    ''' <summary>
    ''' Multiplier applied on top of the fit-to-box size, chosen from the version and build;
    ''' SaveSlideImages may lower it when a cap is hit, e.g. 4 * 2304 / 2880 = 3.2.
    ''' </summary>
    Private scale As Double
    Private absMaxWidth As Integer
    Private absMaxHeight As Integer
    ''' <summary>
    ''' Largest enlargement over the slide's own size that the fit step allows; its reciprocal
    ''' becomes the floor for the size ratios. It is 4 normally and 1.3 for build 6211.
    ''' </summary>
    Private upscaleLimit As Double
    ''' <summary>
    ''' Runs the whole conversion and turns any exception that escapes startImport into a text
    ''' report at savepath &amp; "error.txt", overwriting any earlier report. It then stops
    ''' processing and sets the close request.
    ''' </summary>
    Sub cmdStart()
        Try
            startImport()

        Catch fileEx As FileNotFoundException
            ' The not-found case is caught first so that its report can include the missing
            ' file name; the general handler below records only the message and stack trace.
            Dim savefile As String = savepath & "error.txt"
            Dim message As String = "File not found " & fileEx.FileName & _
            " exception msg: " & fileEx.Message & vbNewLine
            message = message & " Exception trace: " & fileEx.StackTrace
            System.IO.File.WriteAllText(savefile, message)
            Me.continueProcess = False
            Me.closeForm = True
            Me.closeMsg = New FormClosedEventArgs(CloseReason.FormOwnerClosing)

        Catch ex As Exception

            Dim savefile As String = savepath & "error.txt"
            Dim message As String = " exception msg: " & ex.Message & vbNewLine
            message = message & " Exception trace: " & ex.StackTrace
            System.IO.File.WriteAllText(savefile, message)
            Me.continueProcess = False
            Me.closeForm = True
            Me.closeMsg = New FormClosedEventArgs(CloseReason.FormOwnerClosing)
        End Try

    End Sub

    ''' <summary>
    ''' Sets up paths, quality and version-dependent sizing, opens the presentation and hands
    ''' off to SaveSlideImages; each exit path sets closeForm and closeMsg.
    ''' </summary>
    Sub startImport()
        Me.closeForm = False
        Me.cancelProcess = False
        ' Under Resume Next a failing COM call is skipped and execution continues on the next
        ' line, so later steps still run if, for example, opening the presentation failed.
        On Error Resume Next
        Err.Clear()
        ' If files were still open shut down the ppt application
        Dim buildNo As String
        Dim lenString As Short
        Dim warningMsg As String
        Dim spacePos As Short

        filename = MainModule.filename
        Dim inPPTStr As String = MainModule.pptStr
        Dim quality As String
        maxWidth = MainModule.maxWidth
        maxHeight = MainModule.maxHeight
        ' Hard pixel caps for the exported image; build 6211 of version 12 lowers both below.
        absMaxWidth = 3072
        absMaxHeight = 2304

        outfilename = savepath & "imagedat.tmp"
        notesOutFilename = savepath & "notesdat.tmp"
        quality = "Smallest"

        ' The text after the second space of pptStr is the quality keyword; e.g. "x y Quality"
        ' gives "Quality" and imagesIndex 2. With fewer than two spaces the default "Smallest"
        ' stays, and any other keyword leaves imagesIndex at its previous value.
        spacePos = InStr(1, inPPTStr, " ", CompareMethod.Text)
        If spacePos > 0 Then
            spacePos = InStr(spacePos + 1, inPPTStr, " ", CompareMethod.Text)
            If spacePos > 0 Then
                quality = Mid$(inPPTStr, spacePos + 1)
            End If
        End If
        If quality = "Smallest" Then 'smallest
            imagesIndex = 1
        ElseIf quality = "Quality" Then 'quality
            imagesIndex = 2
        End If
        PowerPointApp = New PowerPoint.Application
        ' Open another copy of PowerPoint.
        If Not PowerPointApp Is Nothing Then
            ' A presentation already open in this instance is treated as busy: code -3 is
            ' written and nothing is exported.
            If PowerPointApp.Presentations.Count > 0 Then
                closeMsg = New FormClosedEventArgs(CloseReason.FormOwnerClosing)
                closeForm = True
                passData(-3)
                Exit Sub
            End If

            ' The version text is turned into a whole number; e.g. "12.0" is numeric and
            ' converts to 12.
            Dim verString As String = PowerPointApp.Version
            buildNo = PowerPointApp.Build
            Dim build As Short = PowerPointApp.Build
            Dim ver As Short
            If IsNumeric(verString) Then
                ver = PowerPointApp.Version
            Else
                ' For non-numeric text, characters are dropped from the right until the
                ' remainder is numeric; e.g. "11.0a" becomes "11.0" and thus 11. Text with no
                ' numeric prefix ends up empty, becomes 0, and fails the check below with code
                ' -2.
                lenString = Len(verString)
                Do While Not IsNumeric(verString)
                    verString = Left(verString, lenString - 1)
                    lenString = Len(verString)
                    If lenString = 0 Then
                        Exit Do
                    End If
                Loop
                If Len(verString) = 0 Then
                    verString = "0"
                End If
                ver = verString
            End If
            ' Versions below 9 get JPG only whatever quality was requested; below 8 the run
            ' stops with code -2 before the file is opened.
            If ver < 9 Then
                imagesIndex = 1
            End If
            If ver < 8 Then
                PowerPointApp.Quit()
                closeMsg = New FormClosedEventArgs(CloseReason.FormOwnerClosing)
                closeForm = True
                passData(-2)
                Exit Sub
            End If

            PowerPointApp.Activate()
            PowerPointApp.WindowState = Microsoft.Office.Interop.PowerPoint.PpWindowState.ppWindowMinimized
            label1Text = "Loading presentation: " & filename & "  Please Wait..."

            ' The arguments open the file not read-only, not untitled and with a window, so
            ' the shape deletions made later in SaveSlideImages act on this open presentation.
            PowerPointApp.Presentations.Open(filename, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)

            'convert setting for the current ppt version.
            m_count = PowerPointApp.ActivePresentation.Slides.Count
            Dim tempFile As String = savepath & "temp.ppt"
            scale = 1
            upscaleLimit = 4
            ' Both limits are replaced together, so the requested box takes the shape of the
            ' caps; this uses the caps before the build-specific lowering below, which takes
            ' effect only in SaveSlideImages.
            If (maxWidth > absMaxWidth) Or (maxHeight > absMaxHeight) Then
                maxWidth = absMaxWidth
                maxHeight = absMaxHeight
            End If
            Dim verName As String = "Unknown"
            ' Version 12 builds before 6211 start with scale 4, version 11 uses 2, and every
            ' other version keeps 1; verName only feeds the warning prompt.
            If ver = 12 Then
                ' 2007 
                If build < 6211 Then
                    scale = 4
                Else
                    scale = 1
                    If build = 6211 Then
                        ' restrict ppt 2007 upscale since it has a bug for groups in addition to subslide problems;
                        upscaleLimit = 1.3
                        If absMaxWidth > 960 Then
                            absMaxWidth = 960
                        End If
                        If absMaxHeight > 720 Then
                            absMaxHeight = 720
                        End If
                    End If
                End If
                verName = "2007 "
            End If
            If ver = 11 Then
                scale = 2
                verName = "2003 "
            End If
            If ver = 10 Then
                ' xp   do nothing;
                verName = "XP "
            End If
            If ver = 9 Then
                verName = "2000 "
            End If
            If ver = 8 Then
                verName = "97 "
            End If

            warningMsg = "Your Powerpoint " & verName & "(" & verString & "." & buildNo & _
            ") may not adequately handle." & vbCrLf & _
            "XP Powerpoint presentations; if you continue it may crash." & vbCrLf & _
            "Please upgrade your Powerpoint application to (9.0.3821) or higher." & vbCrLf & _
            "You can get the upgrade at http://office.microsoft.com/productupdates/maincatalog.aspx" & _
            vbCrLf & "Press Cancel to stop the conversion; OK to continue."
            ' Version 9 and older work on a copy saved with ppSaveAsPowerPoint7 as temp.ppt.
            ' The original is closed (it is Presentations(1), since none were open before),
            ' then the copy is opened and the slide count re-read.
            If ver <= 9 Then  ' if Powerpoint 2000 or older then
                ' Only version 9 below build 3821 gets the OK/Cancel warning; Cancel skips all
                ' exporting but still reaches Quit through Exit1.
                If (ver = 9) And (build < 3821) Then
                    Select Case MsgBox(warningMsg, MsgBoxStyle.OkCancel, "teldeFen! PowerPoint Converter Warning")
                        Case MsgBoxResult.Cancel
                            GoTo Exit1
                        Case MsgBoxResult.Ok
                            ' go ahead and continue processing 
                    End Select
                End If
                label1Text = "Converting Presentation: " & filename & "  Please Wait..."
                PowerPointApp.ActivePresentation.SaveCopyAs(tempFile, PowerPoint.PpSaveAsFileType.ppSaveAsPowerPoint7, MsoTriState.msoTriStateMixed)

                PowerPointApp.Presentations(1).Close()
                PowerPointApp.Presentations.Open(tempFile, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)
                m_count = PowerPointApp.ActivePresentation.Slides.Count
            End If
            label1Text = filename & " contains " & m_count & " slides. Please Wait..."
            SaveSlideImages(ver)
Exit1:
            ' Both a finished export and a Cancel reach this Quit.
            PowerPointApp.Quit()
            closeMsg = New FormClosedEventArgs(CloseReason.FormOwnerClosing)
            Me.closeForm = True
        Else
            ' Code -1 goes to imagedat.tmp when PowerPointApp is Nothing.
            closeMsg = New FormClosedEventArgs(CloseReason.FormOwnerClosing)
            closeForm = True
            passData(-1)
        End If
    End Sub


    ''' <summary>
    ''' Writes the three text outputs first, then computes one width/height pair that is used
    ''' for every slide's exports. The order matters: titles, notes and text are read before any
    ''' shape is deleted below, and each step must leave continueProcess True for the next one
    ''' to run.
    ''' </summary>
    Sub SaveSlideImages(ByVal version As Object)
        ' Resume Next lets each Export be followed by an Err.Number check, which shows a
        ' numbered message box and stops the run.
        On Error Resume Next
        Err.Clear()
        Dim i As Short
        Dim sldY As Short
        Dim sldX As Short
        Dim minRatio As Double
        Dim xRatio, yRatio As Double

        label2Text = "Exporting Slide titles"
        PassExtractedTitle()
        If Not continueProcess Then
            Exit Sub
        End If

        label2Text = "Exporting Slide notes"
        PassExtractedNotes()
        If Not continueProcess Then
            Exit Sub
        End If

        PassExtractedText()
        If Not continueProcess Then
            Exit Sub
        End If

        ' sldX receives the slide width and sldY the slide height, both in points;
        ' they become the export width and height.
        With PowerPointApp.ActivePresentation.PageSetup
            sldY = .SlideHeight
            sldX = .SlideWidth
        End With

        ' Without a positive box in both directions, the slide's point size is used as the
        ' pixel size.
        If (maxWidth > 0) And (maxHeight > 0) Then
            ' determine the scale to set slides to fit the 
            ' requested maximum width or height
            ' first remove the maximum scale limit as a constraint
            minRatio = 1 / upscaleLimit
            ' xRatio and yRatio are slide-to-box ratios, floored at 1/upscaleLimit to cap
            ' enlargement; e.g. a 720x540 slide in a 3072x2304 box gives 0.234 each, which is
            ' raised to 0.25 with limit 4, so the slide grows at most 4 times before scale is
            ' applied.
            xRatio = sldX / maxWidth
            yRatio = sldY / maxHeight
            If xRatio < minRatio Then
                xRatio = minRatio
            End If
            If yRatio < minRatio Then
                yRatio = minRatio
            End If
            ' The larger ratio marks the tighter side; e.g. a 720x540 slide in an 800x800 box
            ' gives 0.9 against 0.675, so width governs and the result is 800 by 600.
            If xRatio > yRatio Then
                ' we are constrained by width
                sldX = scale * (sldX / xRatio)
                ' When scale pushes the width past absMaxWidth, scale is cut so that the width
                ' lands on the cap, and the height then uses the reduced scale.
                If sldX > absMaxWidth Then
                    ' the absMaxWidth constrains being smaller
                    scale = scale * absMaxWidth / sldX
                    sldX = absMaxWidth ' 3072
                End If
                sldY = scale * (sldY / xRatio)
            Else
                ' we are constrained by height
                sldY = scale * (sldY / yRatio)
                ' The height case works the same way; e.g. with scale 4, a 720x540 slide and a
                ' 960x720 box, the height 4*720 = 2880 exceeds 2304, so scale becomes 3.2 and
                ' the width becomes 3.2*960 = 3072.
                If sldY > absMaxHeight Then
                    ' the absMaxHeight constrains being smaller
                    scale = scale * absMaxHeight / sldY
                    sldY = absMaxHeight ' 2304
                End If
                sldX = scale * (sldX / yRatio)
            End If

        End If
        ' Raised before the slide loop; progressSetting then carries the current slide number.
        setProgressBounds = True


        ' Each slide's full images are exported before the background step below deletes its
        ' shapes from the open presentation.
        For i = 1 To m_count And continueProcess
            If cancelProcess Then
                continueProcess = False
                Exit Sub
            End If
            progressSetting = i  'do this to avoid cross thread reference error from VisualBasic
            ' Both quality levels export the JPG; only level 2 adds the PNG.
            If imagesIndex = 1 Or imagesIndex = 2 Then ' jpg
                label2Text = "Exporting Slide" & i & ".jpg"
                With PowerPointApp.ActivePresentation.Slides(i)
                    .Export(savepath & "/SLIDE" & i & ".jpg", "jpg", sldX, sldY)
                    If Err.Number Then
                        MsgBox("1. " & Err.Description, MsgBoxStyle.Critical)
                        continueProcess = False
                        Exit Sub
                    End If
                End With
                If imagesIndex = 2 Then  'png
                    label2Text = "Exporting Slide" & i & ".png"
                    With PowerPointApp.ActivePresentation.Slides(i)
                        .Export(savepath & "SLIDE" & i & ".png", "png", sldX, sldY)
                        If Err.Number Then
                            MsgBox("2. " & Err.Description, MsgBoxStyle.Critical)
                            continueProcess = False
                            Exit Sub
                        End If
                    End With
                End If
            End If

            ' Deleting Shapes(1) until the count reaches zero empties the slide and leaves
            ' only its background for the SLIDEBG exports; index 1 is used each time because a
            ' deletion renumbers the remaining shapes.
            If imagesIndex = 2 Then 'server side png subslides
                While (PowerPointApp.ActivePresentation.Slides(i).Shapes.Count > 0)
                    PowerPointApp.ActivePresentation.Slides(i).Shapes(1).Delete()
                End While

                label2Text = "Exporting Slide Background" & i & ".png"
                With PowerPointApp.ActivePresentation.Slides(i)
                    .Export(savepath & "SLIDEBG" & i & ".PNG", "PNG", sldX, sldY)
                    If Err.Number Then
                        MsgBox("3. " & Err.Description, MsgBoxStyle.Critical)
                        continueProcess = False
                        Exit Sub
                    End If
                End With
                label2Text = "Exporting Slide Background" & i & ".jpg"
                With PowerPointApp.ActivePresentation.Slides(i)
                    .Export(savepath & "SLIDEBG" & i & ".JPG", "JPG", sldX, sldY)
                    If Err.Number Then
                        MsgBox("4. " & Err.Description, MsgBoxStyle.Critical)
                        continueProcess = False
                        Exit Sub
                    End If
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes one status code line to imagedat.tmp, replacing its contents; an error jumps to
    ''' l1, which closes the file and shows the error. The codes are -1 for no PowerPoint
    ''' object, -2 for a version below 8 or unreadable, and -3 for a presentation already open.
    ''' </summary>
    Private Sub passData(ByRef data As Short)
        On Error GoTo l1
        Dim dataFileNumber As Short
        dataFileNumber = FreeFile()   ' Get unused file number.
        FileOpen(dataFileNumber, outfilename, OpenMode.Output)

        Dim fileOpened As Boolean = True
        PrintLine(dataFileNumber, data)   ' Write ID value.

l1:
        If fileOpened Then
            FileClose(dataFileNumber)
        End If
        If Err.Number Then
            MsgBox(Err.Description, MsgBoxStyle.Critical)
        End If
    End Sub
    ''' <summary>
    ''' Writes notes to notesdat.tmp: each body placeholder with text on a slide's notes page
    ''' becomes one entry from parseNotes. Slides without notes add nothing, and a page with two
    ''' such placeholders adds two entries.
    ''' </summary>
    Sub PassExtractedNotes()
        On Error GoTo l1
        Dim dataFileNumber As Integer
        dataFileNumber = FreeFile()   ' Get unused file number.
        FileOpen(dataFileNumber, notesOutFilename, OpenMode.Output)
        Dim fileOpened As Boolean = True

        Dim shape As Microsoft.Office.Interop.PowerPoint.Shape
        Dim slide As Microsoft.Office.Interop.PowerPoint.Slide
        For Each slide In PowerPointApp.ActivePresentation.Slides
            For Each shape In slide.NotesPage.Shapes
                If shape.Type = MsoShapeType.msoPlaceholder Then
                    If shape.PlaceholderFormat.Type = PowerPoint.PpPlaceholderType.ppPlaceholderBody Then
                        If shape.HasTextFrame Then
                            If shape.TextFrame.HasText Then
                                PrintLine(dataFileNumber, parseNotes(shape.TextFrame.TextRange.Text, slide.SlideNumber))
                            End If
                        End If
                    End If
                End If
            Next shape
        Next slide
        ' clean up.
l1:
        ' Reached both after success and through On Error, so the file is closed either way;
        ' only an error clears continueProcess.
        If fileOpened Then
            FileClose(dataFileNumber)
        End If
        If Err.Number Then
            MsgBox(Err.Description, MsgBoxStyle.Critical)
            continueProcess = False
            Exit Sub
        End If
        continueProcess = True
    End Sub
    ''' <summary>
    ''' Tags every line of a note with its slide number so the lines can be grouped after
    ''' splitting; e.g. "a" CRLF "b" for slide 2 gives "[2]a" CRLF "[2]b". A bare CR is the
    ''' fallback separator when the text has no CRLF, and text with neither gets only the
    ''' leading tag.
    ''' </summary>
    Function parseNotes(ByVal notes As String, ByVal num As Integer) As String
        If notes.Contains(vbCrLf) Then
            notes = Replace(notes, vbCrLf, vbCrLf & "[" & num & "]")
        Else
            notes = notes.Replace(vbCr, vbCr & "[" & num & "]")
        End If

        parseNotes = "[" & num & "]" & notes
    End Function
    Sub PassExtractedTitle()
        ' Write one line per slide in the format:  T 009 SLIDE ONE
        ' T means that the slide uses the master background;
        ' F means that the slide uses its own background.
        ' The three digits are the length of the slide title.
        ' A slide without a title gets "Slide" and its slide number instead.
        On Error GoTo l1
        Dim dataFileNumber As Short
        dataFileNumber = FreeFile()   ' Get unused file number.
        FileOpen(dataFileNumber, outfilename, OpenMode.Output)
        Dim fileOpened As Boolean = True

        Dim bgflag As String = ""
        Dim shape As Microsoft.Office.Interop.PowerPoint.Shape
        Dim slide As Microsoft.Office.Interop.PowerPoint.Slide
        Dim title As String
        Dim defTitle As String = "Slide"

        ' Runs before any export, so the images made later are produced with the master's
        ' slide number hidden.
        PowerPointApp.ActivePresentation.SlideMaster.HeadersFooters.SlideNumber.Visible = Core.MsoTriState.msoFalse

        ' The first line is the slide count, followed by one line per slide in slide order.
        PrintLine(dataFileNumber, PowerPointApp.ActivePresentation.Slides.Count)
        For Each slide In PowerPointApp.ActivePresentation.Slides
            title = ""
            ' Only the first title or centre-title placeholder counts: the GoTo leaves the
            ' shape loop there, so an empty first title yields the default even when a later
            ' one has text.
            For Each shape In slide.Shapes
                If shape.Type = MsoShapeType.msoPlaceholder Then
                    If shape.PlaceholderFormat.Type = PowerPoint.PpPlaceholderType.ppPlaceholderCenterTitle Or shape.PlaceholderFormat.Type = PowerPoint.PpPlaceholderType.ppPlaceholderTitle Then
                        If shape.TextFrame.HasText Then
                            title = shape.TextFrame.TextRange.Text
                        End If
                        GoTo Exit0
                    End If
                End If
            Next shape
Exit0:
            ' E.g. slide 3 with no title text gets "Slide3" with no space, so a slide with its
            ' own background writes "F 006 Slide3".
            If Len(title) = 0 Then
                title = defTitle & slide.SlideNumber
            End If
            If slide.FollowMasterBackground = MsoTriState.msoTrue Then
                bgflag = "T"
            Else
                bgflag = "F"
            End If
            ' Len counts every character of the raw title, including any line breaks, and
            ' Format pads it to three digits; e.g. "Intro" gives "T 005 Intro".
            PrintLine(dataFileNumber, bgflag & " " & VB6.Format(Len(title), "000") & " " & title)
        Next slide
l1:
        If fileOpened Then
            FileClose(dataFileNumber)
        End If
        If Err.Number Then
            MsgBox("5. " & Err.Description, MsgBoxStyle.Critical)
            continueProcess = False
            Exit Sub
        End If
        continueProcess = True
    End Sub
    ''' <summary>
    ''' Writes slideN.txt for each slide that has text. The file holds every paragraph of every
    ''' text-bearing shape in shape order, each followed by CRLF; slides with no text get no
    ''' file, and an existing file of the same name is replaced.
    ''' </summary>
    Sub PassExtractedText()
        On Error GoTo l1
        Dim i As Integer
        Dim shape As PowerPoint.Shape
        Dim slide As PowerPoint.Slide


        For i = 1 To m_count And continueProcess
            slide = PowerPointApp.ActivePresentation.Slides(i)
            Dim line As String
            line = Nothing
            For Each shape In slide.Shapes
                If shape.HasTextFrame Then
                    If shape.TextFrame.HasText Then
                        Dim textPara As PowerPoint.TextRange
                        For Each textPara In shape.TextFrame.TextRange.Paragraphs()
                            Dim instText As String = textPara.Text
                            If instText IsNot Nothing Then
                                line = line & instText & vbCrLf
                            End If
                        Next textPara
                    End If
                End If
            Next shape
            If line IsNot Nothing Then
                Dim path As String
                path = savepath & "slide" & i & ".txt"
                ' The file is UTF-8 without a byte order mark, and its first line is the
                ' literal text "UTF-8" ahead of the slide text.
                Dim content As Byte() = New UTF8Encoding().GetBytes("UTF-8" & vbCrLf & line)
                File.WriteAllBytes(path, content)
            End If
        Next

' On error the message is shown and continueProcess is cleared, which makes SaveSlideImages stop
' before any image is exported.
l1:         If Err.Number Then
            MsgBox(Err.Description, MsgBoxStyle.Critical)
            continueProcess = False
            Exit Sub
        End If
        continueProcess = True
    End Sub
End Class
