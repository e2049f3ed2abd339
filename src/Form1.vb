''' <summary>
''' Main form. Continue reads the nav log XML, writes the flight notification details to
''' MelriLix.dtl in the NAIPS folder, copies that file to the desktop and can open the NIS login
''' page. Every error path and every refusal ends the whole application rather than returning to the
''' form.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Win32 shell call that Form1_Load uses to open a web page with the default handler. The
    ''' returned handle is stored in hwnd and is not read anywhere else in this class.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As IntPtr

    ''' <summary>
    ''' Created by Button1_Click only when the user agrees to launch, and then navigated to the
    ''' login page.
    ''' </summary>
    Public Browser2 As Form2
    Public Browser3 As Form3
    ''' <summary>
    ''' Set True just before Browser2 is created and navigated to the login page. LoginToNIS clears
    ''' it before it fills the form.
    ''' </summary>
    Public Browser2IsLogin As Boolean
    ''' <summary>
    ''' Root folder built by GetParametersFromRegistry. Both the nav log that is read and the detail
    ''' file that is written sit under this root's GeneratedFlightDocs folder.
    ''' </summary>
    Public mivivoFoldername As String
    Dim LoginURL As String
    Dim NISUsername As String, NISPassword As String, NotificationURL As String
    ''' <summary>
    ''' Per-ToPoint tables, filled from index 1 in document order, so index 0 is never used. toname,
    ''' totype and toICAO share the segment index. isICAOYN is indexed by the airport's position
    ''' among airport ToPoints only.
    ''' </summary>
    Dim isICAOYN(50), toICAO(50), tolatlon(50), toname(50), totype(50)
    ''' <summary>
    ''' Late-bound fields shared by the event handlers. singlestage and launchNIS hold MsgBoxResult
    ''' values, and the COM file-system and XML objects are reached through these Object fields.
    ''' </summary>
    Dim dtlFolder, dtlFoldername, launchNIS, length, lib_total, singlestage, seg_limit, start, total_length, fso, date_txt, DTLFile, dtl_txt, err_txt, filesys, lineStr, objXMLDoc, route, sigpts, waypos, _
    depICAO, arrICAO As Object
    ''' <summary>
    ''' iStage holds the highest STAGE number read from an existing detail file. The value iSegment
    ''' has after the segment loop is reused for the closing SEG line.
    ''' </summary>
    Dim iAirport, iSegment, iStage, response As Integer
    Dim hwnd As Long
    Dim node_list, node_txt, xmlfilename, xml_node, xml_node2, xml_node3 As Object

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A missing InstallRoot value under the framework key is taken to mean the runtime is
        ' absent. The user is told, the download page is opened, and then the whole process ends.
        If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\.NETFramework", "InstallRoot", Nothing) Is Nothing Then
            response = MsgBox(".NET Framework not found!" & vbCr & vbCr & _
                              "NAIPS Online Notification requires Microsoft .NET 3.5 to be installed." & vbCr & vbCr & _
                              "A free download is available from" & _
                              " www.microsoft.com/net/Download.aspx", vbOKOnly + vbCritical, "NAIPS Flight Notification")
            hwnd = ShellExecute(hwnd, "open", "http://www.microsoft.com/net/Download.aspx", 1, 1, 1)
            ' Pauses five seconds before End terminates the process.
            Threading.Thread.Sleep(5000)
            End
        End If

        Me.Text = "Australian Online Flight Notification v15"
        ' Cancel means neither stage mode has been chosen yet. Button1_Click replaces it with Yes
        ' (new single-stage file) or No (append a stage) from the radio buttons.
        singlestage = MsgBoxResult.Cancel
        launchNIS = MsgBoxResult.Yes
        ' Significant-point mode: "latlon" writes coordinates for unnamed points, and "polar" cuts
        ' them out of the routing string.
        sigpts = "latlon"
        ' Both flags are recomputed from the nav log on every Button1 click. They decide the ZZZZ
        ' placeholder, the ODE/ODS lines and the SARLOCN source.
        depICAO = True
        arrICAO = True
        ' fso handles the detail-file folder and all detail-file I/O. Button1_Click creates a
        ' separate filesys object just to check for the nav log.
        fso = CreateObject("Scripting.FileSystemObject")          'return an automation reference to a file 

        'placeholders for now in case we move to a different login page in the future
        LoginURL = "https://www.airservicesaustralia.com/naips/Account/Logon"
        ' Read only by BrowseNotification.
        NotificationURL = "https://www.airservicesaustralia.com/naips/FlightNotification/ICAO/new"

        ' Ends the application when either credential is missing or empty, so the form is shown
        ' only once both are present.
        GetParametersFromRegistry()

    End Sub

    ''' <summary>
    ''' Builds MelriLix.dtl in a fixed order: header and stage line, then META fields, route
    ''' segments, supplementary items, endurance, POB and SAR details. A stage that is not the first
    ''' is appended below the stages already in the file.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' RadioButton1 selects a fresh single-stage file and RadioButton2 appends a stage. If
        ' neither is checked, the earlier value of singlestage is kept.
        If RadioButton1.Checked = True Then
            singlestage = MsgBoxResult.Yes
        ElseIf RadioButton2.Checked = True Then
            singlestage = MsgBoxResult.No
        End If
        ' RadioButton3 selects latlon and RadioButton4 selects polar. If neither is checked, the
        ' earlier mode is kept.
        If RadioButton3.Checked = True Then
            sigpts = "latlon"
        ElseIf RadioButton4.Checked = True Then
            sigpts = "polar"
        End If

        xmlfilename = mivivoFoldername & "\GeneratedFlightDocs\MelriLixNavLog.xml"
        filesys = CreateObject("Scripting.FileSystemObject")          'return an automation reference to a file 
        ' A missing nav log returns to the form instead of ending the application, so the user can
        ' generate the log and click again.
        If Not filesys.FileExists(xmlfilename) Then
            MsgBox("File " & xmlfilename & " not found...")
            Exit Sub
        End If

        'read the LIB meta data
        objXMLDoc = CreateObject("Microsoft.XMLDOM")
        ' Loading synchronously, with external resolution off, means the document is fully parsed
        ' when Load returns, so the LIB count on the next line can be taken straight away.
        objXMLDoc.async = False
        objXMLDoc.resolveExternals = False
        objXMLDoc.Load(xmlfilename)
        ' One LIB element exists per leg. This count sets seg_limit and selects the last leg's
        ' alternate.
        lib_total = objXMLDoc.getElementsByTagName("LIB").length

        If singlestage = MsgBoxResult.No Then
            'Stages solution

            'create the Details nfw file
            Try
                ' The folder path ends in a backslash, so file names are appended to it directly.
                dtlFoldername = mivivoFoldername & "\GeneratedFlightDocs\NAIPS\"
                ' Stays 0 if no STAGE line is found, so the appended stage would then be numbered
                ' 1.
                iStage = 0

                ' When the folder is absent it is created first. The file check that follows then
                ' chooses between appending to an existing file and starting a fresh one.
                If Err.Number <> 0 Or Not fso.FolderExists(dtlFoldername) Then
                    dtlFolder = fso.CreateFolder(dtlFoldername)
                    If fso.FileExists(dtlFoldername & "MelriLix.dtl") Then
                        ' Mode 1 is read-only. The file is scanned once only to find the last
                        ' stage number.
                        DTLFile = fso.OpenTextFile(dtlFoldername & "MelriLix.dtl", 1)  'open for reading
                        Do
                            lineStr = DTLFile.ReadLine
                            ' Every STAGE line overwrites iStage, so the last one in the file
                            ' wins. The number after "STAGE=" is read: "STAGE=3" gives 3, and the
                            ' new stage below is written as STAGE=4.
                            If Strings.Left(lineStr, 5) = "STAGE" Then iStage = Mid(lineStr, 7)
                        Loop Until DTLFile.AtEndOfStream
                        ' Closed and reopened because an FSO text stream keeps the mode it was
                        ' opened with.
                        DTLFile.Close()

                        ' Mode 8 appends. This STAGE line and every field line after it go below
                        ' the stages already in the file, without any new header.
                        DTLFile = fso.OpenTextFile(dtlFoldername & "MelriLix.dtl", 8)  'open for appending
                        ' In VB, + binds tighter than &. So iStage 3 gives "STAGE=4" rather than
                        ' "STAGE=31".
                        DTLFile.WriteLine("STAGE=" & iStage + 1)
                    Else
                        ' True allows overwriting. Only the header and stage 1 go into this new
                        ' file.
                        DTLFile = fso.CreateTextFile(dtlFoldername & "MelriLix.dtl", True)
                        err_txt = MsgBox("A NAIPS file with existing stages could not be found." & vbCr & _
                                         "A single stage file for this flightplan only, will be created.")
                        ' Switching to single-stage here makes the closing prompt report a
                        ' single-stage file instead of a stage count.
                        singlestage = MsgBoxResult.Yes
                        DTLFile.WriteLine("Details Ver2 nfw_3.3.1")
                        DTLFile.WriteLine("FNT=DOMESTIC")
                        DTLFile.WriteLine("STAGE=1")
                    End If
                ElseIf Not fso.FileExists(dtlFoldername & "MelriLix.dtl") Then
                    err_txt = MsgBox("A file with existing stages could not be found in the NAIPS default folder." & vbCr & _
                                         "A single stage file for this flightplan only, will be created.")
                    DTLFile = fso.CreateTextFile(dtlFoldername & "MelriLix.dtl", True)
                    singlestage = MsgBoxResult.Yes
                    DTLFile.WriteLine("Details Ver2 nfw_3.3.1")
                    DTLFile.WriteLine("FNT=DOMESTIC")
                    DTLFile.WriteLine("STAGE=1")
                Else
                    ' Both the folder and the file exist: the same scan-then-append as above, so
                    ' the new stage number is one past the last STAGE line.
                    DTLFile = fso.OpenTextFile(dtlFoldername & "MelriLix.dtl", 1)  'open for reading
                    Do
                        lineStr = DTLFile.ReadLine
                        If Strings.Left(lineStr, 5) = "STAGE" Then iStage = Mid(lineStr, 7)
                    Loop Until DTLFile.AtEndOfStream
                    DTLFile.Close()

                    DTLFile = fso.OpenTextFile(dtlFoldername & "MelriLix.dtl", 8)  'open for appending
                    DTLFile.WriteLine("STAGE=" & iStage + 1)
                End If
            Catch ex As Exception
                ' Any exception while opening or scanning the file ends the whole application.
                MsgBox("Error: NAIPS001, Contact MIVIVO Support", vbOKOnly, "NAIPS Flight Notification")
                End
            End Try

        ElseIf singlestage = MsgBoxResult.Yes Then
            'SINGLE STAGE SOLUTION
            Try
                dtlFoldername = mivivoFoldername & "\GeneratedFlightDocs\NAIPS\"
                If Err.Number <> 0 Or Not fso.FolderExists(dtlFoldername) Then
                    dtlFolder = fso.CreateFolder(dtlFoldername)
                End If
                ' Overwrite is True, so any stages already in the file are discarded in
                ' single-stage mode.
                DTLFile = fso.CreateTextFile(dtlFoldername & "MelriLix.dtl", True) 'write access
                DTLFile.WriteLine("Details Ver2 nfw_3.3.1")
                DTLFile.WriteLine("FNT=DOMESTIC")
                DTLFile.WriteLine("STAGE=1")

            Catch ex As Exception
                MsgBox("Error: NAIPS002, Contact MIVIVO Support", vbOKOnly, "NAIPS Flight Notification")
                End
            End Try

        End If


        ' Field lines follow the STAGE line in this fixed order. Each one is read from a path
        ' relative to the document element.
        xml_node = objXMLDoc.documentElement.selectSingleNode("META/AircraftIdentification")
        DTLFile.WriteLine("ACFTID=" & xml_node.Text)

        xml_node = objXMLDoc.documentElement.selectSingleNode("META/FlightRules")
        DTLFile.WriteLine("RULES=" & xml_node.Text)

        xml_node = objXMLDoc.documentElement.selectSingleNode("META/FlightType")
        DTLFile.WriteLine("FTYPE=" & xml_node.Text)

        ' Constant value, written without reading the nav log.
        DTLFile.WriteLine("NAC=1")                                      'NAC - mandatory 

        xml_node = objXMLDoc.documentElement.selectSingleNode("META/AircraftType")
        DTLFile.WriteLine("ACFTTYPE=" & xml_node.Text)

        xml_node = objXMLDoc.documentElement.selectSingleNode("META/WakeTurbulence")
        DTLFile.WriteLine("WAKE=" & xml_node.Text)

        xml_node = objXMLDoc.documentElement.selectSingleNode("META/Equipment")
        DTLFile.WriteLine("EQUIP=" & xml_node.Text)

        xml_node = objXMLDoc.documentElement.selectSingleNode("META/Transponder")
        DTLFile.WriteLine("SSR=" & xml_node.Text)

        'DEP AIRPORT
        'first check whether the DEP is an ICAO airport. If it is not, use ZZZZ
        xml_node = objXMLDoc.documentElement.selectSingleNode("META/Departure/FriendlyShortname")
        xml_node2 = objXMLDoc.documentElement.selectSingleNode("META/Departure/WaypointType")
        xml_node3 = objXMLDoc.documentElement.selectSingleNode("META/Departure/DetailedObjectInfo/AirportData/IsICAOAirportYN")

        ' The short name is used only for an airport flagged "Y". Anything else becomes ZZZZ, and
        ' the departure coordinates are then written later as ODE.
        If xml_node2.Text = "airport" And xml_node3.Text = "Y" Then
            depICAO = True
            DTLFile.WriteLine("DEP=" & xml_node.Text)
        Else
            depICAO = False
            DTLFile.WriteLine("DEP=ZZZZ")
        End If

        'DOF
        xml_node = objXMLDoc.documentElement.selectSingleNode("META/DOF")
        date_txt = xml_node.Text
        DTLFile.WriteLine("DOF=" & date_txt)

        'ETD if defined check the format - leave as HHMM, else leave blank
        xml_node = objXMLDoc.documentElement.selectSingleNode("META/ICAOETD")
        ' ETD is written only when the Unit attribute is exactly "HHMM". Otherwise no ETD line is
        ' emitted at all.
        node_txt = xml_node.getAttribute("Unit")
        If node_txt = "HHMM" Then
            node_txt = xml_node.getAttribute("Value")
            DTLFile.WriteLine("ETD=" & node_txt)
        End If

        'SPEED
        node_list = objXMLDoc.documentElement.selectNodes("LIB/TAS")
        ' Speed comes from the first LIB only. A unit other than "kts" leaves out the SPEED line.
        node_txt = node_list(0).getAttribute("Unit")
        If node_txt = "kts" Then
            node_txt = node_list(0).getAttribute("Value")
            ' Pads to four digits behind N: "95" gives N0095, "120" gives N0120 and "1000" gives
            ' N1000. Any other length writes an empty SPEED value.
            If Len(node_txt) = 2 Then
                node_txt = "N00" & node_txt
            ElseIf Len(node_txt) = 3 Then
                node_txt = "N0" & node_txt
            ElseIf Len(node_txt) = 4 Then
                node_txt = "N" & node_txt
            Else
                node_txt = ""
            End If
            DTLFile.WriteLine("SPEED=" & node_txt)
        End If


        'LEVEL
        xml_node = objXMLDoc.documentElement.selectSingleNode("META/ICAOCruiseAltitude")
        DTLFile.WriteLine("LEVEL=" & xml_node.Text)

        'DEST AIRPORT
        'first check whether the DEST is an ICAO airport. If it is not, use ZZZZ
        xml_node = objXMLDoc.documentElement.selectSingleNode("META/Arrival/FriendlyShortname")
        xml_node2 = objXMLDoc.documentElement.selectSingleNode("META/Arrival/WaypointType")
        xml_node3 = objXMLDoc.documentElement.selectSingleNode("META/Arrival/DetailedObjectInfo/AirportData/IsICAOAirportYN")

        ' Mirrors the departure check. arrICAO also decides whether SARLOCN gets a name or
        ' coordinates.
        If xml_node2.Text = "airport" And xml_node3.Text = "Y" Then
            arrICAO = True
            DTLFile.WriteLine("DEST=" & xml_node.Text)
        Else
            arrICAO = False
            DTLFile.WriteLine("DEST=ZZZZ")
        End If

        'TOTAL EET
        xml_node = objXMLDoc.documentElement.selectSingleNode("META/ICAOTOTALEET")
        node_txt = xml_node.getAttribute("Unit")
        ' Like ETD, EET is written only for an "HHMM" unit.
        If node_txt = "HHMM" Then
            node_txt = xml_node.getAttribute("Value")
            DTLFile.WriteLine("EET=" & node_txt)
        End If

        node_list = objXMLDoc.documentElement.selectNodes("LIB/ALTERNATEIDENT")
        ' The node list is zero-based, so index lib_total - 1 is the alternate of the last leg.
        ' With 4 LIB elements, item 3 is used.
        DTLFile.WriteLine("ALT=" & node_list(lib_total - 1).Text)

        node_list = objXMLDoc.documentElement.selectNodes("LIB/ToPoint/FriendlyShortname")
        ' Names are stored from index 1 so that toname(n) lines up with segment n.
        iSegment = 1
        For Each node As Object In node_list
            toname(iSegment) = node.Text
            iSegment = iSegment + 1
        Next

        ' Only airport ToPoints carry IsICAOAirportYN, so this list is shorter than the ToPoint
        ' list. Its entries are numbered by airport order, not segment order.
        node_list = objXMLDoc.documentElement.selectNodes("LIB/ToPoint/DetailedObjectInfo/AirportData/IsICAOAirportYN")
        iAirport = 0
        For Each node As Object In node_list
            iAirport = iAirport + 1
            isICAOYN(iAirport) = node.Text
        Next

        node_list = objXMLDoc.documentElement.selectNodes("LIB/ToPoint/WaypointType")
        ' Maps the airport-order flags onto segments. For types vor, airport, ndb, airport, toICAO
        ' becomes "-", isICAOYN(1), "-", isICAOYN(2).
        iSegment = 0
        iAirport = 0
        For Each node As Object In node_list
            iSegment = iSegment + 1
            totype(iSegment) = node.Text
            If node.Text = "airport" Then
                iAirport = iAirport + 1
                toICAO(iSegment) = isICAOYN(iAirport)
            Else
                toICAO(iSegment) = "-"
            End If

        Next

        ' The last leg's ToPoint is not written as a SIGPT. With 4 LIB elements, segments 1 to 3
        ' get SIGPT lines and SEG=4 is written alone after the loop.
        seg_limit = lib_total - 1

        Select Case sigpts
            Case "latlon"
                'read the lat/lon of each ToPoint
                node_list = objXMLDoc.documentElement.selectNodes("LIB/ToPoint/LatLonString")
                ' Starts at 1 to match the other segment tables.
                iSegment = 1
                For Each node As Object In node_list
                    tolatlon(iSegment) = node.Text
                    iSegment = iSegment + 1
                Next

                For iSegment = 1 To seg_limit

                    'specify the SIGPT: derive this from the ToPoint/ WaypointType
                    waypos = ""
                    If totype(iSegment) = "ndb" Then
                        ' Keeps only the text before the first "(" in the name, so "ABC(XYZ)"
                        ' gives "ABC". The same cut is used for VOR and IFR reporting points.
                        waypos = Strings.Left(toname(iSegment), InStr(1, toname(iSegment), "(") - 1)
                    ElseIf totype(iSegment) = "vor" Then
                        waypos = Strings.Left(toname(iSegment), InStr(1, toname(iSegment), "(") - 1)
                    ElseIf totype(iSegment) = "airport" And toICAO(iSegment) = "Y" Then
                        waypos = toname(iSegment)
                    ElseIf totype(iSegment) = "vfrreportingpoint" Then
                        waypos = toname(iSegment)
                    ElseIf totype(iSegment) = "ifrreportingpoint" Then
                        waypos = Strings.Left(toname(iSegment), InStr(1, toname(iSegment), "(") - 1)
                    Else
                        ' Every other type, including non-ICAO airports and user waypoints, falls
                        ' back to the ToPoint's lat/lon string.
                        waypos = tolatlon(iSegment)
                    End If

                    DTLFile.WriteLine("SEG=" & iSegment)
                    DTLFile.WriteLine("ATSCODE=DCT")
                    DTLFile.WriteLine("SIGPT=" & waypos)
                Next
            Case "polar"
                xml_node = objXMLDoc.documentElement.selectSingleNode("META/RoutingString")
                route = xml_node.Text
                total_length = Len(route)
                start = 1
                For iSegment = 1 To seg_limit
                    ' Each token is the text after a "DCT " separator. For "X DCT AB DCT CD" the
                    ' first pass finds DCT at 3, so start is 7 and length is 10-7-1=2, giving
                    ' "AB".
                    start = InStr(start, route, "DCT ") + 4
                    If iSegment <> seg_limit Then
                        length = InStr(start, route, "DCT ") - start - 1
                    Else
                        ' The last segment runs to the end of the string. In the example, start is
                        ' 14 and length is 15-14+1=2, giving "CD".
                        length = total_length - start + 1
                    End If
                    'specify the SIGPT: derive this from the ToPoint/ WaypointType
                    If totype(iSegment) = "ndb" Then
                        waypos = Strings.Left(toname(iSegment), InStr(1, toname(iSegment), "(") - 1)
                    ElseIf totype(iSegment) = "vor" Then
                        waypos = Strings.Left(toname(iSegment), InStr(1, toname(iSegment), "(") - 1)
                    ElseIf totype(iSegment) = "airport" And toICAO(iSegment) = "Y" Then
                        waypos = toname(iSegment)
                    ElseIf totype(iSegment) = "vfrreportingpoint" Then
                        waypos = toname(iSegment)
                    ElseIf totype(iSegment) = "ifrreportingpoint" Then
                        waypos = Strings.Left(toname(iSegment), InStr(1, toname(iSegment), "(") - 1)
                    Else
                        ' The route token is used only for types the name rules above do not
                        ' cover.
                        waypos = Mid(route, start, length)
                    End If

                    DTLFile.WriteLine("SEG=" & iSegment)
                    DTLFile.WriteLine("ATSCODE=DCT")
                    DTLFile.WriteLine("SIGPT=" & waypos)
                    ' Moves start past the token just read, so the next InStr finds the following
                    ' DCT.
                    start = start + length
                Next
        End Select

        ' When the For loop exits, iSegment is seg_limit + 1 in either mode. So this writes the
        ' closing segment number with an ATS code and no SIGPT.
        DTLFile.WriteLine("SEG=" & iSegment)
        DTLFile.WriteLine("ATSCODE=DCT")

        'Supplementary Information
        xml_node = objXMLDoc.documentElement.selectSingleNode("META/AircraftIdentification")
        ' REG repeats the aircraft identification used for ACFTID.
        DTLFile.WriteLine("REG=" & xml_node.Text)

        ' ODE and ODS are written only for ends that went out as ZZZZ, giving their coordinates
        ' instead.
        If Not depICAO Then
            xml_node = objXMLDoc.documentElement.selectSingleNode("META/Departure/LatLonString")
            DTLFile.WriteLine("ODE=" & xml_node.Text)
        End If

        If Not arrICAO Then
            xml_node = objXMLDoc.documentElement.selectSingleNode("META/Arrival/LatLonString")
            DTLFile.WriteLine("ODS=" & xml_node.Text)
        End If

        'bSurvivalEquipment
        xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bSurvivalEquipment")
        ' Letters are appended in the fixed order P, D, M, so polar plus maritime gives "PM". With
        ' the master flag off, no SURVIVAL line is written.
        If xml_node.Text = "1" Then
            dtl_txt = ""
            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bSurvivalPolar")
            If xml_node.Text = "1" Then dtl_txt = dtl_txt & "P"

            'desert
            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bSurvivalDesert")
            If xml_node.Text = "1" Then dtl_txt = dtl_txt & "D"

            'maritime
            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bSurvivalMaritime")
            If xml_node.Text = "1" Then dtl_txt = dtl_txt & "M"
            DTLFile.WriteLine("SURVIVAL=" & dtl_txt)

        End If

        xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bRadio")
        ' Same pattern, with letters in the order E, U, V. RADIOS is written only when bRadio is
        ' "1".
        If xml_node.Text = "1" Then
            dtl_txt = ""
            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bRadioELBA")
            If xml_node.Text = "1" Then dtl_txt = dtl_txt & "E"

            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bRadioUHF")
            If xml_node.Text = "1" Then dtl_txt = dtl_txt & "U"

            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bRadioVHF")
            If xml_node.Text = "1" Then dtl_txt = dtl_txt & "V"
            DTLFile.WriteLine("RADIOS=" & dtl_txt)
        End If

        xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bJackets")
        ' Letters in the order L, F, U, V. A master flag of "1" with no sub-flags set writes an
        ' empty JACKETS value.
        If xml_node.Text = "1" Then
            dtl_txt = ""
            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bJacketsLights")
            If xml_node.Text = "1" Then dtl_txt = dtl_txt & "L"

            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bJacketsFluores")
            If xml_node.Text = "1" Then dtl_txt = dtl_txt & "F"

            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bJacketsUHF")
            If xml_node.Text = "1" Then dtl_txt = dtl_txt & "U"

            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bJacketsVHF")
            If xml_node.Text = "1" Then dtl_txt = dtl_txt & "V"
            DTLFile.WriteLine("JACKETS=" & dtl_txt)
        End If

        xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bDinghies")
        If xml_node.Text = "1" Then
            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/DinghiesNumber")
            dtl_txt = xml_node.Text
            ' A dinghy count of "0" is written as an empty value.
            If dtl_txt = "0" Then dtl_txt = ""
            DTLFile.WriteLine("NUMDINGHY=" & dtl_txt)

            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/DinghiesCapacity")
            DTLFile.WriteLine("CAPDINGHY=" & xml_node.Text)

            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/DinghiesCoverColor")
            DTLFile.WriteLine("COLDINGHY=" & xml_node.Text)

            xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/bDinghiesCover")
            ' The cover flag becomes "Y" or an empty value.
            If xml_node.Text = "1" Then
                dtl_txt = "Y"
            Else
                dtl_txt = ""
            End If
            DTLFile.WriteLine("COVDINGHY=" & dtl_txt)
        End If

        'TOTAL ENDURANCE
        xml_node = objXMLDoc.documentElement.selectSingleNode("META/ICAOEndurance")
        ' Unlike ETD and EET, endurance is written from the Value attribute without checking its
        ' unit.
        node_txt = xml_node.getAttribute("Value")
        DTLFile.WriteLine("END=" & node_txt)

        'POB
        xml_node = objXMLDoc.documentElement.selectSingleNode("SUPPLEMENTARYINFORMATION/POB")
        DTLFile.WriteLine("POB=" & xml_node.Text)

        xml_node = objXMLDoc.documentElement.selectSingleNode("META/AircraftColorAndMarkings")
        DTLFile.WriteLine("ACFTCOL=" & xml_node.Text)

        xml_node = objXMLDoc.documentElement.selectSingleNode("META/FlightRemarks")
        DTLFile.WriteLine("RMS=" & xml_node.Text)

        xml_node = objXMLDoc.documentElement.selectSingleNode("META/PilotInCommand")
        DTLFile.WriteLine("PIC=" & xml_node.Text)

        xml_node = objXMLDoc.documentElement.selectSingleNode("META/PilotInCommandPhone")
        DTLFile.WriteLine("PHONE=" & xml_node.Text)

        ' The SAR unit and SARFOR are fixed values; only SARLOCN depends on the nav log.
        DTLFile.WriteLine("SARUNIT=CENSAR")

        'ARR or DEP AIRPORT
        DTLFile.WriteLine("SARFOR=ARRIVAL")

        ' An ICAO arrival uses its short name. Otherwise the arrival's lat/lon string is the SAR
        ' location.
        If arrICAO Then
            xml_node = objXMLDoc.documentElement.selectSingleNode("META/Arrival/FriendlyShortname")
            DTLFile.WriteLine("SARLOCN=" & xml_node.Text)
        Else
            xml_node = objXMLDoc.documentElement.selectSingleNode("META/Arrival/LatLonString")
            DTLFile.WriteLine("SARLOCN=" & xml_node.Text)
        End If

        ' Closed before the copy so that the copy picks up everything written.
        DTLFile.Close()

        ' Overwrites any earlier copy on the desktop. The copy in the NAIPS folder remains the one
        ' later stages append to.
        My.Computer.FileSystem.CopyFile(dtlFoldername & "MelriLix.dtl", _
                                    System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\MelriLix.dtl", True)

        If singlestage = MsgBoxResult.Yes Then
            launchNIS = MsgBox("A single-stage MelriLix.dtl has been created." & vbCr & vbCr & _
                               "Launch NIS?", vbYesNo, "NAIPS Flight Notification")
        ElseIf singlestage = MsgBoxResult.No Then
            ' iStage is the last stage already in the file, so with 3 existing stages this reports
            ' 4.
            launchNIS = MsgBox("MelriLix.dtl now has " & iStage + 1 & " stages." & vbCr & vbCr & _
                               "Launch NIS?", vbYesNo, "NAIPS Flight Notification")
        End If
        ' Declining the prompt ends the whole application.
        If launchNIS = MsgBoxResult.Yes Then
            ' The flag is set before the form exists, so it is already True when the login page
            ' starts to load.
            Browser2IsLogin = True
            Try
                Browser2 = New Form2
                Browser2.WebBrowser1.Url = New Uri(LoginURL)
                ' The browser form is created and navigated but hidden, not shown.
                Browser2.Hide()

            Catch ex As Exception
                ' A failure to create or navigate the browser ends the application; the desktop
                ' copy is already written.
                MsgBox("Unable to access NIS at this time. MelriLix.dtl has been saved to your Desktop for opening in NIS when it becomes available.", vbOKOnly, "NAIPS Flight Notification")
                End
            End Try
        Else
            End
        End If

    End Sub

    ''' <summary>
    ''' Ends the whole application immediately.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        End
    End Sub

    ''' <summary>
    ''' Called once from Form1_Load. It sets mivivoFoldername and the two credentials, and ends the
    ''' application if the credentials cannot be obtained.
    ''' </summary>
    Public Sub GetParametersFromRegistry()

        'get mivivo root from registry
        Try
            ' If the registry value is missing, Nothing & "MelriLix" gives just "MelriLix".
            mivivoFoldername = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\MelriLix", "MelriLixUserStorageRoot", Nothing) & _
                    "MelriLix"
            Dim wadmemstick As Integer = 0
            ' The match ignores case, so any folder path containing this marker selects the
            ' alternate settings key.
            wadmemstick = InStr(1, UCase(mivivoFoldername), "MELRILIXONU3")

            'use the memory stick settings if running from one, else use the default
            Dim path_mivivo_ini As String
            ' Only the key path changes; both branches read the same two value names.
            If wadmemstick > 0 Then
                path_mivivo_ini = "HKEY_CURRENT_USER\Software\WADMEMSTICK\MelriLix\AUSWXSettings"
            Else
                path_mivivo_ini = "HKEY_CURRENT_USER\Software\WAD\MelriLix\AUSWXSettings"
            End If
            ' GetValue returns Nothing when the key or the value is missing, because Nothing is
            ' passed as the default.
            NISUsername = My.Computer.Registry.GetValue(path_mivivo_ini, "ASAUsername", Nothing)
            NISPassword = My.Computer.Registry.GetValue(path_mivivo_ini, "ASAPassword", Nothing)
        Catch ex As Exception
            MsgBox("To submit a NAIPS Flight Notification online, you must first enter your NIS login credentials in File>Properties>WX", vbOKOnly, "NAIPS Flight Notification")
            End
        End Try

        ' VB string equality treats Nothing and "" as equal, so an empty credential ends the
        ' application just as a missing one does.
        If NISUsername = Nothing Or NISPassword = Nothing Then
            MsgBox("To submit a NAIPS Flight Notification online, you must first enter your NIS login credentials in File>Properties>WX", vbOKOnly, "NAIPS Flight Notification")
            End
        End If

    End Sub

    ''' <summary>
    ''' Requires Browser2 to have loaded the login page. The username and password inputs are found
    ''' by their name attribute, and every input whose value is "Submit" is clicked.
    ''' </summary>
    Public Sub LoginToNIS()
        Dim elems As HtmlElementCollection
        Dim elem, elem2, elem3 As HtmlElement
        Dim celem, celem2 As String

        Try

            ' Cleared first, so the flag is False from here on.
            Browser2IsLogin = False
            ' Each pass fetches the Input collection again, so the value set in one pass is
            ' present in the next pass's elements.
            elems = Browser2.WebBrowser1.Document.GetElementsByTagName("Input")
            For Each elem In elems
                celem = elem.GetAttribute("name").ToString
                If celem = "UserName" Then elem.SetAttribute("Value", NISUsername)

            Next

            elems = Browser2.WebBrowser1.Document.GetElementsByTagName("Input")
            For Each elem2 In elems
                celem2 = elem2.GetAttribute("name").ToString
                If celem2 = "Password" Then elem2.SetAttribute("Value", NISPassword)

            Next

            elems = Browser2.WebBrowser1.Document.GetElementsByTagName("Input")
            For Each elem3 In elems
                ' Equals is case-sensitive, so only a value of exactly "Submit" is clicked.
                If elem3.GetAttribute("value").Equals("Submit") Then
                    elem3.InvokeMember("click")
                End If
            Next

        Catch ex As Exception
            ' Any exception while filling or submitting the form ends the application.
            MsgBox("Unable to login to NIS with the credentials provided.", vbOKOnly, "Australia WX Manager")
            End
        End Try

    End Sub
    ''' <summary>
    ''' Opens a new visible browser form at the notification page. It does not read or change any
    ''' other field of this form.
    ''' </summary>
    Public Sub BrowseNotification()
        Try

            Browser3 = New Form3
            Browser3.WebBrowser1.Url = New Uri(NotificationURL)
            ' Refresh follows setting Url on the same control, before the form is shown.
            Browser3.WebBrowser1.Refresh()
            Browser3.Show()
        Catch ex As Exception
            ' Any failure ends the application; the detail file has already been copied to the
            ' desktop.
            MsgBox("Unable to access NIS at this time. MelriLix.dtl has been saved to your Desktop for opening in NIS when it becomes available.", vbOKOnly, "NAIPS Flight Notification")
            End
        End Try

    End Sub

End Class
