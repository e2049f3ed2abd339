''' <summary>
''' Form1's jobs, each through the real program, driven through its windows as a person would. All
''' tests share one display, so they stay in this one class and run one at a time.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' Keeps the lines of a written file that begin with prefix, in file order, so a test can check
    ''' one kind of key; for example prefix "DE" keeps both DEP= and DEST= but not DOF=.
    ''' </summary>
    Private Shared Function Lines(ByVal file As String, ByVal prefix As String) As String()
        Return Array.FindAll(IO.File.ReadAllLines(file), Function(line) line.StartsWith(prefix))
    End Function

    ''' <summary>
    ''' The main form must show on its own before Cancel is pressed, and Ended then waits up to 20
    ''' seconds for the process to exit.
    ''' </summary>
    <Fact>
    Public Sub StartShowsTheFormAndCancelEndsIt()
        Using run As New ProgramRun
            run.Start()
            Assert.NotNull(run.FindWindow(ProgramRun.MainTitle))
            run.Click("Cancel")
            Assert.True(run.Ended())
        End Using
    End Sub

    ''' <summary>
    ''' With no stored credentials the message box must show and the main form must not; a timeout
    ''' of 0 makes FindWindow search once without waiting.
    ''' </summary>
    <Fact>
    Public Sub WithoutCredentialsItSaysSoAndEndsBeforeTheFormShows()
        Using run As New ProgramRun(withCredentials:=False)
            run.Start()
            Assert.NotNull(run.FindWindow("NAIPS Flight Notification"))
            Assert.Null(run.FindWindow(ProgramRun.MainTitle, 0))
            run.Click("OK")
            Assert.True(run.Ended())
        End Using
    End Sub

    ''' <summary>
    ''' The expected file holds every key in order, including empty ones such as NUMDINGHY and
    ''' COVDINGHY; the closing line break in the literal stands for the line end after SARLOCN.
    ''' </summary>
    <Fact>
    Public Sub SingleStageWritesEveryLineInOrderCopiesItToTheDesktopAndNoEnds()
        Using run As New ProgramRun
            run.WriteNavLog()
            run.Start()
            run.Click("Continue")
            run.Click("No")
            Assert.True(run.Ended())
            Dim expected As String = "Details Ver2 nfw_3.3.1
FNT=DOMESTIC
STAGE=1
ACFTID=VHXYZ
RULES=V
FTYPE=G
NAC=1
ACFTTYPE=PA28
WAKE=L
EQUIP=S
SSR=C
DEP=YMMB
DOF=261220
ETD=0130
SPEED=N0120
LEVEL=A045
DEST=YBLT
EET=0055
ALT=YMAV
SEG=1
ATSCODE=DCT
SIGPT=ML
SEG=2
ATSCODE=DCT
SIGPT=3741S14435E
SEG=3
ATSCODE=DCT
REG=VHXYZ
SURVIVAL=PM
JACKETS=LF
NUMDINGHY=
CAPDINGHY=6
COLDINGHY=YELLOW
COVDINGHY=
END=0330
POB=3
ACFTCOL=RED
RMS=TEST FLIGHT
PIC=A PILOT
PHONE=0411111111
SARUNIT=CENSAR
SARFOR=ARRIVAL
SARLOCN=YBLT
"
            ' The literal has LF line ends, so they become CR LF to match the line ends the
            ' program writes.
            Assert.Equal(expected.Replace(vbLf, vbCrLf), IO.File.ReadAllText(run.DtlFile))
            Assert.Equal(IO.File.ReadAllText(run.DtlFile), IO.File.ReadAllText(run.DesktopFile))
        End Using
    End Sub

    ''' <summary>
    ''' Choosing bearing and distance changes only the second SIGPT: ML270030 from the routing
    ''' string replaces the lat/lon 3741S14435E of the point with no code, while the VOR leg keeps
    ''' ML.
    ''' </summary>
    <Fact>
    Public Sub BearingAndDistanceTakesAPointWithNoCodeFromTheRoutingString()
        Using run As New ProgramRun
            run.WriteNavLog()
            run.Start()
            run.Click("bearing and distance from nearest VOR")
            run.Click("Continue")
            run.Click("No")
            Assert.True(run.Ended())
            Assert.Equal({"SIGPT=ML", "SIGPT=ML270030"}, Lines(run.DtlFile, "SIGPT="))
        End Using
    End Sub

    ''' <summary>
    ''' The first run finds no earlier file for a later stage, so an OK box shows and a stage-1 file
    ''' is written; the second run appends STAGE=2 and the details again.
    ''' </summary>
    <Fact>
    Public Sub LaterStageWithNoFileSaysSoAndWritesOneStageThenAppendsTheNextStage()
        Using run As New ProgramRun
            run.WriteNavLog()
            run.Start()
            run.Click("a second or later stage")
            run.Click("Continue")
            run.Click("OK")
            run.Click("No")
            Assert.True(run.Ended())
            Dim firstStage As String = IO.File.ReadAllText(run.DtlFile)
            Assert.Equal({"STAGE=1"}, Lines(run.DtlFile, "STAGE="))

            run.Start()
            run.Click("a second or later stage")
            run.Click("Continue")
            run.Click("No")
            Assert.True(run.Ended())
            ' The repeated details start at ACFTID=, so the Details and FNT header lines and the
            ' STAGE line are not copied again.
            Dim details As String = firstStage.Substring(firstStage.IndexOf("ACFTID="))
            Assert.Equal(firstStage & "STAGE=2" & vbCrLf & details, IO.File.ReadAllText(run.DtlFile))
            Assert.Equal(IO.File.ReadAllText(run.DtlFile), IO.File.ReadAllText(run.DesktopFile))
        End Using
    End Sub

    ''' <summary>
    ''' With IsICAOAirportYN set to N, both ends go out as ZZZZ, their lat/lon go into ODE and ODS,
    ''' SARLOCN takes the arrival's lat/lon, and a TAS of 95 becomes SPEED=N0095.
    ''' </summary>
    <Fact>
    Public Sub PointsThatAreNotICAOAirportsGoOutAsZZZZWithTheirLatLonUntilTheNextRun()
        Using run As New ProgramRun
            run.WriteNavLog(icaoAirports:="N", tas:="95")
            run.Start()
            run.Click("Continue")
            run.Click("Yes")
            ' The box must not show within 3 seconds of Yes, and by then the file has already been
            ' written.
            Assert.Null(run.FindWindow("NAIPS Flight Notification", 3))
            Assert.Equal({"DEP=ZZZZ", "DEST=ZZZZ"}, Lines(run.DtlFile, "DE"))
            ' Only ODE and ODS start with O here, so the ICAO run below, which writes neither, is
            ' left with SARLOCN alone.
            Assert.Equal({"ODE=3759S14505E", "ODS=3735S14348E", "SARLOCN=3735S14348E"}, Lines(run.DtlFile, "O").Concat(Lines(run.DtlFile, "SARLOCN=")))
            Assert.Equal({"SPEED=N0095"}, Lines(run.DtlFile, "SPEED="))

            ' The form stays after Yes, so a second Continue converts a log with ICAO airports.
            run.WriteNavLog()
            run.Click("Continue")
            run.Click("No")
            Assert.True(run.Ended())
            Assert.Equal({"DEP=YMMB", "DEST=YBLT"}, Lines(run.DtlFile, "DE"))
            Assert.Equal({"SARLOCN=YBLT"}, Lines(run.DtlFile, "O").Concat(Lines(run.DtlFile, "SARLOCN=")))
        End Using
    End Sub

    ''' <summary>
    ''' Ended(1) waits one second for an exit that must not come, and the NAIPS output folder must
    ''' not have been created.
    ''' </summary>
    <Fact>
    Public Sub WithoutANavLogContinueSaysSoWritesNothingAndTheFormStays()
        Using run As New ProgramRun
            run.Start()
            run.Click("Continue")
            run.Click("OK")
            Assert.NotNull(run.FindWindow(ProgramRun.MainTitle))
            Assert.False(run.Ended(1))
            Assert.False(IO.Directory.Exists(IO.Path.GetDirectoryName(run.DtlFile)))
        End Using
    End Sub

    ''' <summary>
    ''' Yes opens the NIS login page; the sleep gives the page time to load and raise an error box
    ''' before the check that none shows and that the program still runs.
    ''' </summary>
    <Fact>
    Public Sub YesToLaunchNISOpensTheLoginPageWithoutAnError()
        Using run As New ProgramRun
            run.WriteNavLog()
            run.Start()
            run.Click("Continue")
            run.Click("Yes")
            Threading.Thread.Sleep(1000)
            Assert.Null(run.FindWindow("NAIPS Flight Notification", 3))
            Assert.False(run.Ended(0))
        End Using
    End Sub

End Class
