''' <summary>
''' One run of the real program, started as the README starts it (mono with MONO_IOMAP=all, the
''' host's registry settings under HOME), but in a temporary folder of its own that serves as HOME,
''' registry and storage root. It is driven through its windows with xdotool, on the display that
''' the tests run on.
''' </summary>
Public Class ProgramRun
    Implements IDisposable

    ''' <summary>
    ''' FindWindow anchors names with ^ and $, so this must be the whole title exactly.
    ''' </summary>
    Public Const MainTitle As String = "Australian Online Flight Notification v15"
    ''' <summary>
    ''' A fresh random folder for each run; it is HOME, the registry root and the storage root, and
    ''' Dispose deletes it whole.
    ''' </summary>
    Public ReadOnly Home As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    ''' <summary>
    ''' The .dtl output path, below the storage root that New writes to the registry.
    ''' </summary>
    Public ReadOnly DtlFile As String = IO.Path.Combine(Home, "MelriLix/GeneratedFlightDocs/NAIPS/MelriLix.dtl")
    Public ReadOnly DesktopFile As String = IO.Path.Combine(Home, "Desktop/MelriLix.dtl")
    ''' <summary>
    ''' Set by Start; FindWindow and Ended read it, so Start must come before either.
    ''' </summary>
    Private program As Process

    ''' <summary>
    ''' Writes the registry values in Mono's file layout before the program starts: a .NET install
    ''' root, the storage root as Home with a trailing slash, and, unless turned off, a username and
    ''' password.
    ''' </summary>
    Public Sub New(Optional ByVal withCredentials As Boolean = True)
        WriteKey("LocalMachine/software/microsoft/.netframework", "InstallRoot", "C:\Windows\Microsoft.NET\Framework\")
        WriteKey("CurrentUser/software/melrilix", "MelriLixUserStorageRoot", Home & "/")
        If withCredentials Then WriteKey("CurrentUser/software/wad/melrilix/auswxsettings", "ASAUsername", "pilot", "ASAPassword", "secret")
    End Sub

    ''' <summary>
    ''' Each key becomes a folder under .mono/registry holding one values.xml, with every value
    ''' stored as a string; a second call for the same key replaces that file.
    ''' </summary>
    Private Sub WriteKey(ByVal key As String, ByVal ParamArray namesAndValues() As String)
        Dim folder As String = IO.Path.Combine(Home, ".mono/registry", key)
        IO.Directory.CreateDirectory(folder)
        Dim values As XElement = <values/>
        ' Step 2 walks the pairs: index i is the name and i + 1 its value, so the count must be
        ' even.
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            values.Add(<value name=<%= namesAndValues(i) %> type="string"><%= namesAndValues(i + 1) %></value>)
        Next
        values.Save(IO.Path.Combine(folder, "values.xml"))
    End Sub

    ''' <summary>Writes a nav log of three legs: to a VOR, to a point with no code, to the arrival.</summary>
    Public Sub WriteNavLog(Optional ByVal icaoAirports As String = "Y", Optional ByVal tas As String = "120")
        ' The nav log sits in GeneratedFlightDocs, the parent of the NAIPS folder that DtlFile
        ' names.
        Dim folder As String = IO.Path.Combine(Home, "MelriLix/GeneratedFlightDocs")
        IO.Directory.CreateDirectory(folder)
        ' One AirportData element is embedded at departure, arrival and the last leg's point, so
        ' icaoAirports sets all three at once; LINQ to XML copies an element that already has a
        ' parent.
        Dim airportData As XElement = <DetailedObjectInfo><AirportData><IsICAOAirportYN><%= icaoAirports %></IsICAOAirportYN></AirportData></DetailedObjectInfo>
        Dim navLog As XElement =
            <NavLog>
                <META>
                    <AircraftIdentification>VHXYZ</AircraftIdentification>
                    <FlightRules>V</FlightRules>
                    <FlightType>G</FlightType>
                    <AircraftType>PA28</AircraftType>
                    <WakeTurbulence>L</WakeTurbulence>
                    <Equipment>S</Equipment>
                    <Transponder>C</Transponder>
                    <Departure><FriendlyShortname>YMMB</FriendlyShortname><WaypointType>airport</WaypointType><LatLonString>3759S14505E</LatLonString><%= airportData %></Departure>
                    <Arrival><FriendlyShortname>YBLT</FriendlyShortname><WaypointType>airport</WaypointType><LatLonString>3735S14348E</LatLonString><%= airportData %></Arrival>
                    <DOF>261220</DOF>
                    <ICAOETD Unit="HHMM" Value="0130"/>
                    <ICAOCruiseAltitude>A045</ICAOCruiseAltitude>
                    <ICAOTOTALEET Unit="HHMM" Value="0055"/>
                    <ICAOEndurance Unit="HHMM" Value="0330"/>
                    <RoutingString>YMMB DCT ML DCT ML270030</RoutingString>
                    <AircraftColorAndMarkings>RED</AircraftColorAndMarkings>
                    <FlightRemarks>TEST FLIGHT</FlightRemarks>
                    <PilotInCommand>A PILOT</PilotInCommand>
                    <PilotInCommandPhone>0411111111</PilotInCommandPhone>
                </META>
                <LIB><TAS Unit="kts" Value=<%= tas %>/><ALTERNATEIDENT>YMEN</ALTERNATEIDENT>
                    <ToPoint><FriendlyShortname>ML(MELBOURNE)</FriendlyShortname><WaypointType>vor</WaypointType><LatLonString>3749S14451E</LatLonString></ToPoint>
                </LIB>
                <LIB><TAS Unit="kts" Value=<%= tas %>/><ALTERNATEIDENT>YMEN</ALTERNATEIDENT>
                    <ToPoint><FriendlyShortname>MELTON</FriendlyShortname><WaypointType>userwaypoint</WaypointType><LatLonString>3741S14435E</LatLonString></ToPoint>
                </LIB>
                <LIB><TAS Unit="kts" Value=<%= tas %>/><ALTERNATEIDENT>YMAV</ALTERNATEIDENT>
                    <ToPoint><FriendlyShortname>YBLT</FriendlyShortname><WaypointType>airport</WaypointType><LatLonString>3735S14348E</LatLonString><%= airportData %></ToPoint>
                </LIB>
                <SUPPLEMENTARYINFORMATION>
                    <bSurvivalEquipment>1</bSurvivalEquipment><bSurvivalPolar>1</bSurvivalPolar><bSurvivalDesert>0</bSurvivalDesert><bSurvivalMaritime>1</bSurvivalMaritime>
                    <bRadio>0</bRadio><bRadioELBA>1</bRadioELBA><bRadioUHF>1</bRadioUHF><bRadioVHF>1</bRadioVHF>
                    <bJackets>1</bJackets><bJacketsLights>1</bJacketsLights><bJacketsFluores>1</bJacketsFluores><bJacketsUHF>0</bJacketsUHF><bJacketsVHF>0</bJacketsVHF>
                    <bDinghies>1</bDinghies><DinghiesNumber>0</DinghiesNumber><DinghiesCapacity>6</DinghiesCapacity><DinghiesCoverColor>YELLOW</DinghiesCoverColor><bDinghiesCover>0</bDinghiesCover>
                    <POB>3</POB>
                </SUPPLEMENTARYINFORMATION>
            </NavLog>
        ' Saving replaces any earlier log, so a test can write a different one between runs.
        navLog.Save(IO.Path.Combine(folder, "MelriLixNavLog.xml"))
    End Sub

    Public Sub Start()
        ' Runs the built exe from the test output folder under mono, quoting its path in case it
        ' holds spaces; nothing here waits for a window.
        Dim info As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NAIPSNotification.exe") & """")
        info.UseShellExecute = False
        ' These three variables point the program at this run's folder, and MONO_IOMAP=all lets
        ' its Windows-style paths resolve.
        info.EnvironmentVariables("HOME") = Home
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = IO.Path.Combine(Home, ".mono/registry")
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        program = Process.Start(info)
    End Sub

    ''' <summary>The id of the shown window with this whole name, or Nothing when none shows in time.</summary>
    Public Function FindWindow(ByVal name As String, Optional ByVal seconds As Integer = 20) As String
        ' Polls every 250 ms until a visible window matches or the deadline passes, and gives up
        ' at once if the program has exited; with 0 seconds it searches once.
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do
            ' The name goes into a regular expression, so characters with meaning in regular
            ' expressions act as such.
            Dim found As String = Xdotool("search --onlyvisible --name ""^" & name & "$""")
            ' xdotool prints one id per line; only the first is used.
            If found <> "" Then Return found.Split(CChar(vbLf))(0)
            If program.HasExited OrElse Now > deadline Then Return Nothing
            Threading.Thread.Sleep(250)
        Loop
    End Function

    ''' <summary>Clicks inside the shown window with this name, as a person would.</summary>
    Public Sub Click(ByVal name As String)
        ' Fails the test, naming the window, when it does not show within 20 seconds.
        Dim window As String = FindWindow(name)
        Assert.True(window IsNot Nothing, "no window " & name)
        ' A short pause gives the window time to settle before the click.
        Threading.Thread.Sleep(300)
        ' The click lands 10 pixels in from the window's top-left corner, so the named window must
        ' be the control to press itself.
        Xdotool("mousemove --window " & window & " 10 10 click 1")
    End Sub

    ''' <summary>
    ''' True once the program has exited within the given seconds; 0 checks without waiting.
    ''' </summary>
    Public Function Ended(Optional ByVal seconds As Integer = 20) As Boolean
        Return program.WaitForExit(seconds * 1000)
    End Function

    ''' <summary>
    ''' Reads all output before waiting for exit, so a full output pipe cannot stall the tool; an
    ''' empty result means no match.
    ''' </summary>
    Private Shared Function Xdotool(ByVal arguments As String) As String
        Dim info As New ProcessStartInfo("xdotool", arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using tool As Process = Process.Start(info)
            Dim output As String = tool.StandardOutput.ReadToEnd()
            tool.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ''' <summary>
    ''' A program still running is killed first so its folder can be deleted; Home is deleted even
    ''' when Start was never called.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If program IsNot Nothing AndAlso Not program.HasExited Then program.Kill()
        IO.Directory.Delete(Home, True)
    End Sub

End Class
