' A command-line helper that reads "-name:value" switches and carries out one action: setting an
' option on matching printers through WMI, reporting an XPS document's page count, rendering XPS
' pages to BMP files, or printing an XPS document split into groups by per-page color and quality
' settings. main parses the switches into module fields and hands them to doAction. doAction
' dispatches on the action and, for most actions, writes the result as the only content of the
' file named by -done. A long render can hand off to a fresh copy of the process that resumes at
' the next page. Every step reports progress through LogAction, which appends to a log file beside
' the executable.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Printing

Module cav6_printerhelp_sdk
    'prn_install prn_uninstall extract print

    Const csLogFile = "caprintlog.txt"
    ''' <summary>
    ''' Module-wide switch values: main fills them from the command line and doAction reads them;
    ''' doAction's optional arguments can also replace strSessionID and strData.
    ''' </summary>
    Dim strAction As String = ""
    Dim strInput As String = ""
    Dim strOutput As String = ""
    Dim strDone As String = ""
    Dim strData As String = ""
    Dim strSessionID As String = ""

    ''' <summary>
    ''' The WPF objects used below, RenderTargetBitmap and PrintDialog, need a single-threaded
    ''' apartment thread.
    ''' </summary>
    <STAThread()>
    Sub main()

        Dim arguments As ReadOnlyCollection(Of String) = My.Application.CommandLineArgs
        Dim str As String
        LogAction("Start: ")

        ' Start-up pause. If another process with the same name is still running, one more
        ' two-second wait follows. Such a process can be the one that has just launched this one
        ' during an extract restart.
        Threading.Thread.Sleep(2000)
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            LogAction("Wait...")
            Threading.Thread.Sleep(2000)
        End If
        For i = 0 To arguments.Count() - 1
            LogAction(" " & arguments(i))
        Next


        ' Each argument has the form -name:value and is split at the first colon. The name is
        ' matched case-insensitively and the value is kept whole, so "-input:C:\doc.xps" gives the
        ' name "-input" and the value "C:\doc.xps". Unknown names are ignored, and a repeated
        ' switch keeps its last value.
        For i = 0 To arguments.Count() - 1
            LogAction(" " & arguments(i))

            ' For an argument without a colon, InStr returns 0, so Left is asked for -1 characters
            ' and raises an exception, which ends the run before any action.
            str = LCase(Left(arguments(i), InStr(arguments(i), ":") - 1))
            Select Case str
                Case "-action"
                    strAction = Mid(arguments(i), InStr(arguments(i), ":") + 1)
                Case "-input"
                    strInput = Mid(arguments(i), InStr(arguments(i), ":") + 1)
                Case "-data"
                    strData = Mid(arguments(i), InStr(arguments(i), ":") + 1)
                Case "-output"
                    strOutput = Mid(arguments(i), InStr(arguments(i), ":") + 1)
                Case "-done"
                    strDone = Mid(arguments(i), InStr(arguments(i), ":") + 1)
                Case "-session"
                    strSessionID = Mid(arguments(i), InStr(arguments(i), ":") + 1)
            End Select

        Next
        LogAction(strAction)
        ' doAction matches action names exactly and case-sensitively; an unknown action does
        ' nothing.
        doAction(strAction, strInput, strOutput, strDone, strSessionID, strData)

        LogAction("End")

    End Sub
    ''' <summary>
    ''' Runs one action. The optional session and data values replace the module fields only when
    ''' they are non-empty, so a blank argument keeps what main parsed.
    ''' </summary>
    Sub doAction(ByVal strAction As String, ByVal strInput As String, ByVal strOutput As String, ByVal strDone As String, Optional ByVal _strSessionID As String = "", Optional ByVal _strData As String = "")
        Dim totalPages As Long

        If _strSessionID <> "" Then strSessionID = _strSessionID
        If _strData <> "" Then strData = _strData

        Select Case strAction

            Case "debug"
                ' Shows frmImpresor and blocks in its message loop until the form closes.
                Dim f As New frmImpresor
                Application.Run(f)

            Case "prn_install"
                ' The done file is deleted and recreated, so it holds only the value
                ' XPSInstallDriver returns.
                Dim result As String = XPSInstallDriver()
                If strDone <> "" Then
                    If File.Exists(strDone) Then File.Delete(strDone)
                    Dim oFicheroDone As New StreamWriter(strDone)
                    oFicheroDone.Write(result)
                    oFicheroDone.Close()
                    oFicheroDone.Dispose()
                End If

            Case "prn_uninstall"
                '#20130425 no se desinstala nunca el driver
            Case "prn_setup"
                ' Same work and the same done-file handling as prn_install.
                Dim result As String = XPSInstallDriver()
                If strDone <> "" Then
                    If File.Exists(strDone) Then File.Delete(strDone)
                    Dim oFicheroDone As New StreamWriter(strDone)
                    oFicheroDone.Write(result)
                    oFicheroDone.Close()
                    oFicheroDone.Dispose()
                End If

            Case "checkdotnet"
                If strDone <> "" Then
                    If File.Exists(strDone) Then File.Delete(strDone)
                    ' Opens the input document and reports its page count. If opening fails, the
                    ' exception leaves doAction after the old done file has already been deleted,
                    ' so no done file remains.
                    Dim result As String = testXps(strInput)
                    Dim oFicheroDone As New StreamWriter(strDone)
                    oFicheroDone.Write(result)
                    oFicheroDone.Close()
                    oFicheroDone.Dispose()
                End If


            Case "extract"
                totalPages = -1
                ' Val reads the leading number of -data, so a missing or non-numeric value starts
                ' at page 0 and "40" starts at page 40.
                Dim startPage = CLng(Val(strData))
                Dim pagesDone = xpsToBmp2(strInput, strOutput, totalPages, startPage)
                LogAction("xps res: " & pagesDone & ", " & totalPages & ", " & startPage)
                ' Restart rule: totalPages now holds the document page count and pagesDone the index
                ' after the last page rendered. A new process continues from pagesDone only when
                ' pages remain and this run made progress. For example, with start 0 and 40 of 120
                ' pages done, it restarts with -data:40. If the file is missing, both values are -1,
                ' the test fails and -1 is written.
                If (pagesDone < totalPages And startPage < pagesDone) Then
                    Dim Info As New ProcessStartInfo()
                    Info.FileName = Environment.GetCommandLineArgs()(0)
                    ' Empty values compare equal to Nothing, so those switches are left out.
                    Info.Arguments = IIf(strAction <> Nothing, " -action:" & strAction, Nothing) &
                        IIf(strInput <> Nothing, " -input:" & Chr(34) & strInput & Chr(34), Nothing) &
                        IIf(strOutput <> Nothing, " -output:" & Chr(34) & strOutput & Chr(34), Nothing) &
                        IIf(strDone <> Nothing, " -done:" & Chr(34) & strDone & Chr(34), Nothing) &
                        IIf(strSessionID <> Nothing, " -session:" & Chr(34) & strSessionID & Chr(34), Nothing) &
                        " -data:" & pagesDone
                    Info.UseShellExecute = False
                    Info.WindowStyle = ProcessWindowStyle.Hidden
                    Dim p As Process = Process.Start(Info)
                    LogAction("ReStart " & Info.Arguments)
                    ' Ends this process's message loop once the new process has the remaining
                    ' pages. This path writes no done file; the last process in the chain writes
                    ' it through the Else branch.
                    Application.Exit()
                Else
                    ' The done file receives the index after the last rendered page, or -1 when
                    ' the input file was missing.
                    If strDone <> "" Then
                        If File.Exists(strDone) Then File.Delete(strDone)
                        Dim oFicheroDone As New StreamWriter(strDone)
                        oFicheroDone.Write(pagesDone)
                        oFicheroDone.Close()
                        oFicheroDone.Dispose()
                    End If
                End If


            Case "print"
                ' The copy count comes from -data. A non-numeric or negative value gives 1, so "3"
                ' prints three times and "-2" prints once. A value of 0 passes through here, and
                ' xpsToPrinter raises it to 1.
                Dim nroCopias As Integer = 1
                If IsNumeric(strData) Then
                    nroCopias = CInt(strData)
                    If nroCopias < 0 Then nroCopias = 1
                End If
                ' result is the group counter returned by xpsToPrinter, and it is written
                ' unchanged to the done file.
                Dim result As Long = xpsToPrinter(strInput, strOutput, strDone, strSessionID, nroCopias)

                If strDone <> "" Then
                    If File.Exists(strDone) Then File.Delete(strDone)
                    Dim oFicheroDone As New StreamWriter(strDone)
                    oFicheroDone.Write(result)
                    oFicheroDone.Close()
                    oFicheroDone.Dispose()
                End If

        End Select

    End Sub
    ''' <summary>
    ''' Opens the document read-only and returns its page count as text; failures propagate to the
    ''' caller.
    ''' </summary>
    Private Function testXps(ByVal xpsFile As String) As String
        Dim xpsDoc As New System.Windows.Xps.Packaging.XpsDocument(xpsFile, IO.FileAccess.Read)
        Dim seq As System.Windows.Documents.FixedDocumentSequence = xpsDoc.GetFixedDocumentSequence()

        testXps = seq.DocumentPaginator.PageCount.ToString
        xpsDoc.Close()
    End Function
    ''' <summary>
    ''' Renders the pages from StartPage to the end into BMP files and sets totalPages to the
    ''' document's page count. It returns the index after the last page saved. pageCount starts at
    ''' StartPage, so a run that saves nothing returns StartPage, which doAction treats as no
    ''' progress. A missing input file returns -1 and leaves totalPages as it was.
    ''' </summary>
    Private Function xpsToBmp2(ByVal xpsFile As String, ByVal strOutFile As String, ByRef totalPages As Long, Optional ByVal StartPage As Long = 0) As Long
        If Not IO.File.Exists(xpsFile) Then Return -1
        Dim xpsDoc As New System.Windows.Xps.Packaging.XpsDocument(xpsFile, IO.FileAccess.Read)
        Dim seq As System.Windows.Documents.FixedDocumentSequence = xpsDoc.GetFixedDocumentSequence()
        Dim errStep As Integer
        Dim pageCount As Long = StartPage
        Dim enc As System.Windows.Media.Imaging.BitmapEncoder
        Dim renderBitmap As System.Windows.Media.Imaging.RenderTargetBitmap
        Dim startTime As DateTime = Now
        Dim height As Long
        Dim height_actual As Long
        Dim width As Long
        LogAction("xpsToBmp> ini")
        LogAction("xpsToBmp>pc : " & seq.DocumentPaginator.PageCount)
        totalPages = seq.DocumentPaginator.PageCount
        height_actual = 0
        ' Fixed bitmap width in pixels; each page's height follows its aspect ratio.
        width = 350 '<#20130301 calidad de impresion bases 350




        For i As Integer = StartPage To seq.DocumentPaginator.PageCount() - 1
            Try
                errStep = 0
                Dim pag As System.Windows.Documents.DocumentPage = seq.DocumentPaginator.GetPage(i)
                height = 0
                ' When a form is open, its title shows the elapsed seconds and the current page
                ' index.
                If Application.OpenForms.Count > 0 Then
                    Application.OpenForms(0).Text = DateDiff(DateInterval.Second, startTime, Now) & "Page: " & i
                End If
                errStep = 1
                ' The height scales the fixed width by the page's proportions. For example, an A4
                ' page of 793.7 by 1122.5 units gives 350 * 1122.5 / 793.7, about 495 pixels.
                height = CInt(width * pag.Size.Height / pag.Size.Width)
                ' A new bitmap is made only when the height changes, so a run of same-sized pages
                ' reuses one RenderTargetBitmap.
                If (height_actual <> height) Then
                    height_actual = height
                    renderBitmap = New System.Windows.Media.Imaging.RenderTargetBitmap(width, height_actual, 43, 43, System.Windows.Media.PixelFormats.Default)
                End If
                errStep = 4
                renderBitmap.Render(pag.Visual)

                errStep = 5

                enc = New System.Windows.Media.Imaging.BmpBitmapEncoder
                enc.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(renderBitmap))
                errStep = 7
                ' "%1" in the output name becomes the page index padded to three digits: page 7
                ' gives "007", page 1234 gives "1234".
                Dim filout As FileStream = New FileStream(strOutFile.Replace("%1", Format(i, "000")), FileMode.Create, FileAccess.Write)
                errStep = 8
                enc.Save(filout)
                errStep = 9
                filout.Close()
                errStep = 10
                ' pageCount advances only after the file is closed, so the returned index never
                ' counts a page whose save failed.
                pageCount = i + 1
                errStep = 11
                errStep = 12
                enc = Nothing
                filout = Nothing

            Catch ex As Exception
                ' If memory runs out while the first page of this run is being fetched (step 0),
                ' pageCount moves past that page, and a restart in doAction goes on from the next
                ' page with no bitmap for it. On a later page, pageCount stays at the failing
                ' page, so a restart retries it in a fresh process. Any other error also stops the
                ' loop at the page that failed.
                If ex.GetType().Name = "OutOfMemoryException" And errStep = 0 Then
                    If StartPage = i Then
                        pageCount = i + 1
                        enc = Nothing
                        LogAction("xpsToBmp> ERR OFM FP")
                        Exit For
                    Else
                        LogAction("xpsToBmp> ERR OFM L=" & errStep)
                    End If
                Else
                    LogAction("xpsToBmp> ERR " & ex.ToString & " L=" & errStep)
                End If
                Exit For
            End Try
        Next
        ' Runs an empty callback at the lowest dispatcher priority, which processes the dispatcher
        ' work already queued on this thread before the document is closed.
        System.Windows.Threading.Dispatcher.CurrentDispatcher.Invoke(System.Windows.Threading.DispatcherPriority.SystemIdle, New System.Windows.Threading.DispatcherOperationCallback(Function() Nothing), Nothing)
        LogAction("xpsToBmp> pc " & pageCount)
        LogAction("xpsToBmp> T: " & DateDiff(DateInterval.Second, startTime, Now))
        xpsDoc.Close()
        Return pageCount

    End Function

    ''' <summary>
    ''' Same rendering loop as xpsToBmp2, with three differences. pageCount starts at 0, so a run
    ''' that saves nothing returns 0. Each page's visual is also treated as a FixedPage and laid out
    ''' after rendering. Every exception, out of memory included, ends the loop the same way.
    ''' </summary>
    Private Function xpsToBmp(ByVal xpsFile As String, ByVal strOutFile As String, ByRef totalPages As Long, Optional ByVal StartPage As Long = 0) As Long
        If Not IO.File.Exists(xpsFile) Then Return -1
        Dim xpsDoc As New System.Windows.Xps.Packaging.XpsDocument(xpsFile, IO.FileAccess.Read)
        Dim seq As System.Windows.Documents.FixedDocumentSequence = xpsDoc.GetFixedDocumentSequence()
        Dim errStep As Integer
        Dim pageCount As Long = 0
        Dim enc As System.Windows.Media.Imaging.BitmapEncoder
        Dim renderBitmap As System.Windows.Media.Imaging.RenderTargetBitmap
        Dim startTime As DateTime = Now
        Dim height As Long
        Dim height_actual As Long
        Dim width As Long
        LogAction("xpsToBmp> ini")
        LogAction("xpsToBmp>pc : " & seq.DocumentPaginator.PageCount)
        totalPages = seq.DocumentPaginator.PageCount
        height_actual = 0
        For i As Integer = StartPage To seq.DocumentPaginator.PageCount() - 1
            Try
                errStep = 0
                Dim pag As System.Windows.Documents.DocumentPage = seq.DocumentPaginator.GetPage(i)
                height = 0
                width = 350
                If Application.OpenForms.Count > 0 Then
                    Application.OpenForms(0).Text = DateDiff(DateInterval.Second, startTime, Now) & "Page: " & i
                End If
                errStep = 1
                height = CInt(width * pag.Size.Height / pag.Size.Width)
                If (height_actual <> height) Then
                    height_actual = height
                    renderBitmap = New System.Windows.Media.Imaging.RenderTargetBitmap(width, height_actual, 43, 43, System.Windows.Media.PixelFormats.Default)

                End If
                errStep = 4
                Dim v As System.Windows.Media.Visual = pag.Visual
                ' The implicit conversion raises an exception if the page visual is not a
                ' FixedPage; the catch then logs step 4 and stops.
                Dim fp As System.Windows.Documents.FixedPage = v
                renderBitmap.Render(v)
                fp.UpdateLayout()
                fp = Nothing

                errStep = 5

                enc = New System.Windows.Media.Imaging.BmpBitmapEncoder
                enc.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(renderBitmap))
                errStep = 7
                Dim filout As FileStream = New FileStream(strOutFile.Replace("%1", Format(i, "000")), FileMode.Create, FileAccess.Write)
                errStep = 8
                enc.Save(filout)
                errStep = 9
                filout.Close()
                errStep = 10
                pageCount = i + 1
                errStep = 11
                errStep = 12
                enc = Nothing
                filout = Nothing

            Catch ex As Exception
                LogAction("xpsToBmp> ERR " & ex.ToString & " L=" & errStep)
                Exit For
            End Try
        Next
        System.Windows.Threading.Dispatcher.CurrentDispatcher.Invoke(System.Windows.Threading.DispatcherPriority.SystemIdle, New System.Windows.Threading.DispatcherOperationCallback(Function() Nothing), Nothing)
        LogAction("xpsToBmp> pc " & pageCount)
        LogAction("xpsToBmp> T: " & DateDiff(DateInterval.Second, startTime, Now))
        xpsDoc.Close()
        Return pageCount

    End Function
    ''' <summary>
    ''' Prints the document once per copy, splitting it into groups of pages that share a color and
    ''' quality setting. The settings come from a text file with the document's name and an .ini
    ''' extension. Each line holding "|" after its first character stands for the page numbered by
    ''' its line position plus one, with field 1 as color and field 2 as quality. Lines without "|"
    ''' are skipped but still use up a page number.
    ''' </summary>
    Private Function xpsToPrinter(ByVal xpsFile As String, ByVal strOutFile As String, ByVal strDone As String, ByVal strSessionID As String, Optional ByVal nroCopias As Long = 1) As Long
        Dim strFileInfo As String = IO.Path.ChangeExtension(xpsFile, ".ini")
        '<#20140801 declara clase
        Dim xpsUtils As XPSProcessingUtilities = New XPSProcessingUtilities()

        Dim strColor As String
        Dim strQuality As String

        Dim dataInfo() As String
        Dim strArrayPages() As String
        Dim blnSplit As Boolean
        Dim nroPareja = 0
        Dim x As Long
        Dim intPages() As Integer
        Dim intPos As Integer

        'variables para referencia
        Dim linea As Long
        If nroCopias < 1 Then nroCopias = 1
        For x = 1 To nroCopias
            strColor = ""
            strQuality = ""
            intPos = 0
            Try
                Dim myReader As StreamReader = New StreamReader(strFileInfo) 'ruta

                Try
                    Dim ArchivoTodo As String = myReader.ReadToEnd
                    strArrayPages = ArchivoTodo.Split(vbCrLf)


                Finally
                    myReader.Dispose()
                End Try
                linea = 0


                ' ReDim takes an upper bound, so the array gets one slot more than the count
                ' returned by getPageCount. intPos counts how many slots the current group uses.
                ReDim intPages(xpsUtils.getPageCount(xpsFile))
                linea = 1

                For k As Long = 0 To strArrayPages.GetUpperBound(0)
                    linea = 2
                    blnSplit = False
                    If strArrayPages(k).IndexOf("|") > 0 Then

                        linea = 3
                        dataInfo = strArrayPages(k).Split("|")
                        ' An empty setting means no group has started yet, so the first line only
                        ' records its values. A later change in either field ends the current
                        ' group.
                        If dataInfo(1) <> strColor Then
                            linea = 4
                            If strColor = "" Then
                                linea = 5
                                strColor = dataInfo(1)
                            Else
                                blnSplit = True
                            End If
                        End If

                        If dataInfo(2) <> strQuality Then
                            If strQuality = "" Then
                                strQuality = dataInfo(2)
                            Else
                                blnSplit = True
                            End If
                        End If
                        linea = 5
                        ' Example: lines "a|COLOR|NORMAL", "b|COLOR|NORMAL", "c|GRAY|HIGH". The
                        ' first two lines collect pages 1 and 2. The third changes both fields, so
                        ' pages 1 and 2 go to file _000.xps and print in color at normal quality,
                        ' and nroPareja becomes 1. Page 3 then starts a new group, which the final
                        ' block prints as _001.xps in grayscale at high quality.
                        If blnSplit Then
                            Dim intPagesTemp() As Integer = intPages.Clone
                            ' The group file sits next to the original: the document path without
                            ' its extension, plus "_" and nroPareja padded to three digits. An
                            ' existing file with that name is replaced.
                            Dim strTemp As String = IO.Path.ChangeExtension(xpsFile, Nothing) & "_" & Right("000" & nroPareja, 3) & ".xps"
                            LogAction(" cf1:" & strTemp)
                            linea = 6
                            ' The clone is cut to this group's intPos pages and then passed, with
                            ' the copied file, to RetainPagesFromXpsFile.
                            ReDim Preserve intPagesTemp(intPos - 1)
                            If File.Exists(strTemp) Then File.Delete(strTemp)
                            linea = 7
                            FileCopy(xpsFile, strTemp)
                            xpsUtils.RetainPagesFromXpsFile(strTemp, intPagesTemp)
                            LogAction(" xpsPrn:" & strTemp)
                            xpsPrint(strTemp, strOutFile, strSessionID, strColor = "COLOR", (strQuality <> "NORMAL"))

                            nroPareja = nroPareja + 1
                            linea = 8
                            intPos = 0
                            ' The line that caused the split becomes the first page of the new
                            ' group.
                            intPages(intPos) = k + 1
                            strColor = dataInfo(1)
                            strQuality = dataInfo(2)
                        Else

                            intPages(intPos) = k + 1 'indice en 0
                        End If
                        intPos = intPos + 1


                    End If
                Next
                linea = 9

                ' Prints the last group, which no later line closed.
                If intPos > 0 Then

                    linea = 10
                    Dim intPagesTemp() As Integer = intPages.Clone
                    Dim strTemp As String = IO.Path.ChangeExtension(xpsFile, Nothing) & "_" & Right("000" & nroPareja, 3) & ".xps"
                    LogAction(" cf2:" & strTemp)
                    linea = 11
                    ReDim Preserve intPagesTemp(intPos - 1)
                    If File.Exists(strTemp) Then File.Delete(strTemp)
                    linea = 12
                    FileCopy(xpsFile, strTemp)
                    xpsUtils.RetainPagesFromXpsFile(strTemp, intPagesTemp)
                    linea = 13
                    LogAction(" xpsPrn2:" & strTemp)
                    xpsPrint(strTemp, strOutFile, strSessionID, strColor = "COLOR", (strQuality <> "NORMAL"))

                    linea = 14


                End If

            Catch ex As Exception
                ' linea marks how far the copy got. A failure skips only the rest of that copy,
                ' and the loop goes on with the next one.
                LogAction("xps2prt err: c:" & x & "/" & nroCopias & " L:" & linea & " " & ex.Message)
            End Try
            ' With more than one copy, the counter also advances once per copy, so each copy's
            ' group files get new names. The returned value is therefore the number of splits,
            ' plus one per copy when there are several. One copy of the example above returns 1;
            ' two copies return 4.
            If nroCopias > 1 Then nroPareja = nroPareja + 1
        Next
        Return nroPareja
    End Function
    ''' <summary>
    ''' Prints one XPS file to the queue named by strOutFile on the local print server, starting
    ''' from the document's own print ticket. The copy count is forced to 1 because xpsToPrinter
    ''' repeats the print once per copy. Color and quality come from the two flags, and the job name
    ''' is "CAprn:" followed by the session ID. Errors are logged with the last step reached, and
    ''' the function returns True in every case.
    ''' </summary>
    Private Function xpsPrint(ByVal xpsFile As String, ByVal strOutFile As String, ByVal strSessionID As String, ByVal blnColor As Boolean, ByVal blnCalidadAlta As Boolean) As Boolean
        Dim errStep As Long
        errStep = 0
        Try

            errStep = 1
            Dim xpsDoc As System.Windows.Xps.Packaging.XpsDocument
            xpsDoc = New System.Windows.Xps.Packaging.XpsDocument(xpsFile, IO.FileAccess.Read)

            errStep = 2
            Dim pdS As New System.Windows.Controls.PrintDialog()

            errStep = 3
            pdS.PrintTicket = xpsDoc.FixedDocumentSequenceReader.PrintTicket
            LogAction("CopyCount = " & pdS.PrintTicket.CopyCount)
            pdS.PrintTicket.CopyCount = 1
            errStep = 4
            If blnColor Then
                errStep = 5
                pdS.PrintTicket.OutputColor = System.Printing.OutputColor.Color
            Else
                errStep = 6
                pdS.PrintTicket.OutputColor = System.Printing.OutputColor.Grayscale
            End If
            errStep = 7
            If blnCalidadAlta Then
                errStep = 8
                pdS.PrintTicket.OutputQuality = System.Printing.OutputQuality.High
                errStep = 9
                pdS.PrintTicket.PhotoPrintingIntent = System.Printing.PhotoPrintingIntent.PhotoBest
                errStep = 10
            Else
                errStep = 11
                pdS.PrintTicket.OutputQuality = System.Printing.OutputQuality.Automatic
                errStep = 12
                pdS.PrintTicket.PhotoPrintingIntent = System.Printing.PhotoPrintingIntent.None
            End If
            errStep = 13
            Dim printServer As PrintServer = New PrintServer()

            errStep = 14
            Dim mQueue As PrintQueue = New PrintQueue(printServer, strOutFile)

            errStep = 15
            pdS.PrintQueue = mQueue
            errStep = 16
            pdS.PrintDocument(xpsDoc.GetFixedDocumentSequence.DocumentPaginator, "CAprn:" & strSessionID)
            xpsDoc.Close()
            errStep = 17
        Catch ex As Exception
            LogAction("xpsPrint err: L: " & errStep & " " & ex.Message)
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Always reports "OK:XPS", since SetPrinterParameters swallows its own errors.
    ''' </summary>
    Function XPSInstallDriver() As String
        SetPrinterParameters()
        Return "OK:XPS"
    End Function
    ''' <summary>
    ''' Lists printers through WMI and sets KeepPrintedJobs to True on each printer whose lowercased
    ''' name contains a fixed substring. Put() runs for every printer, matched or not. A failure on
    ''' one printer is ignored, so the remaining printers are still processed.
    ''' </summary>
    Private Sub SetPrinterParameters()

        Dim query As String = "SELECT * FROM Win32_Printer"
        Dim searcher As New Management.ManagementObjectSearcher(query)
        Dim collection As Management.ManagementObjectCollection = searcher.Get()
        Try
            For Each prn As Management.ManagementObject In collection
                Try
                    Dim pName As String = ""
                    pName = prn.GetPropertyValue("Name").ToString
                    pName = pName.ToLower
                    If pName.IndexOf("elvanix") >= 0 Then
                        Dim pcolln As Management.PropertyDataCollection = prn.Properties
                        For Each prp As Management.PropertyData In pcolln
                            If prp.Name = "KeepPrintedJobs" Then
                                pcolln(prp.Name).Value = True
                            End If
                        Next
                    End If

                    'save any changes to the properties
                    prn.Put()

                Catch ex As Exception
                    'do nothing
                End Try
            Next

        Catch ex As Exception
            'do nothing
        End Try

    End Sub

    ''' <summary>
    ''' Appends one line with the version, thread ID, time and message to the log file. Removing the
    ''' lowercased executable name from the lowercased executable path leaves its folder, so
    ''' "C:\App\cav6printerhelp.exe" logs to "c:\app\caprintlog.txt". Any error is swallowed, so
    ''' logging never interrupts the caller.
    ''' </summary>
    Sub LogAction(ByVal str As String)

        Try
            Dim oFichero As New StreamWriter(Application.ExecutablePath.ToLower.Replace("cav6printerhelp.exe", "") & csLogFile, True)
            oFichero.WriteLine("caph v" & Application.ProductVersion & "T: " & System.Threading.Thread.CurrentThread.ManagedThreadId & " " & Now & ": " & str)
            oFichero.Close()
            oFichero.Dispose()
        Catch ex As Exception
        End Try
    End Sub

End Module
