Imports System.IO
Imports Xunit

' Each test starts acad.exe with both plug-ins on a copy of the sample drawing, types the commands
' and answers, and checks what it printed and the drawing it saved.
Public Class CommandTests
    ''' <summary>
    ''' The drawing as the last Run saved it, loaded as XML; each test reads it only after calling
    ''' Run, which replaces it.
    ''' </summary>
    Private drawing As XElement

    ''' <summary>
    ''' Copies Sample.xml to a temporary file so that every test starts from the same drawing, feeds
    ''' all of the input to the host at once, returns everything the host printed, and leaves the
    ''' saved drawing in drawing.
    ''' </summary>
    Private Function Run(input As String) As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim file As String = Path.GetTempFileName()
        IO.File.Copy(Path.Combine(folder, "Sample.xml"), file, True)
        ' The host runs under mono in the test folder, so acad.exe and both plug-in dlls are found
        ' there by their bare names.
        Dim start As New ProcessStartInfo("mono", "acad.exe """ & file & """ Civil3D2011DEMOSample.dll COMInteropVBdotNet.dll") With
            {.WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using host As Process = Process.Start(start)
            host.StandardInput.Write(input)
            ' Closing standard input makes the host read Nothing at its prompt, which ends its
            ' command loop so that it saves the drawing and exits; without this, ReadToEnd would
            ' wait forever.
            host.StandardInput.Close()
            ' Output is read to the end before waiting, so the host never blocks on a full output
            ' pipe.
            Dim output As String = host.StandardOutput.ReadToEnd()
            host.WaitForExit()
            ' Loaded only after the host has exited, by which time it has written the drawing back
            ' to the same file.
            drawing = XElement.Load(file)
            IO.File.Delete(file)
            Return output
        End Using
    End Function

    ''' <summary>
    ''' Matches on the Name attribute among the top-level elements named after the kind; a COGO
    ''' point, for example, is saved as CogoPoint.
    ''' </summary>
    Private Function Objects(kind As String, name As String) As IEnumerable(Of XElement)
        Return drawing.Elements(kind).Where(Function(e) e.@Name = name)
    End Function

    <Fact>
    Public Sub HelloCountsTheDrawingAndCommandNamesIgnoreCase()
        ' "nope" is no command, so the host prints it upper-cased and goes on; lower-case "hello"
        ' still runs, because the command table ignores case.
        Dim output As String = Run("nope" & vbLf & "hello" & vbLf)
        Assert.Contains("Unknown command ""NOPE"".", output)
        Assert.Contains("Hello World !", output)
        Assert.Contains("Product Type : Civil3D", output)
        Assert.Contains("has 2  Surfaces", output)
        Assert.Contains("has 1  Sites", output)
        Assert.Contains("has 1  Alignments", output)
    End Sub

    <Fact>
    Public Sub PsdSettingsTurnsDrivingDirectionLeftToRightOnce()
        ' Run twice: the first run changes the sample's RightToLeft to LeftToRight, and the second
        ' finds that it is already set.
        Dim output As String = Run("PSDSETTINGS" & vbLf & "PSDSETTINGS" & vbLf)
        Assert.Contains("Default Driving Direction Settings :  RightToLeft", output)
        Assert.Contains("Is Now Set To:  LeftToRight", output)
        Assert.Contains("Is Already Set To:  LeftToRight", output)
        ' The descendant axis takes the first DrivingDirection element anywhere in the saved
        ' drawing.
        Assert.Equal("LeftToRight", drawing...<DrivingDirection>.@Value)
    End Sub

    <Fact>
    Public Sub PsfSettingsSetsDesignSpeedTo200()
        Dim output As String = Run("PSFSETTINGS" & vbLf)
        Assert.Contains("Current Design Speed Value is  :  50", output)
        Assert.Contains("After Change Design Speed Value is  :  200", output)
        Assert.Equal("200", drawing...<DesignSpeed>.@Value)
    End Sub

    <Fact>
    Public Sub PscrAlstCreatesTheDemoStyle()
        Run("PSCRALST" & vbLf)
        ' Single fails if the command added the style twice or not at all.
        Dim style As XElement = Objects("AlignmentStyle", "Demo_Alignment_Style").Single()
        Assert.Equal("true", style.@EnableRadiusSnap)
        Assert.Equal("0.05", style.@RadiusSnapValue)
        Dim shown = style.<DisplayStyle>.Select(Function(s) s.@Type & " " & s.@View & " " & s.@Visible & " " &
                                                  s.<Color>.@Red & "," & s.<Color>.@Green & "," & s.<Color>.@Blue)
        ' Display styles are saved in the order in which the command first asked for them; the
        ' bottom curve has no Color element, so its three colour parts are empty.
        Assert.Equal({"AlignmentBottomCurve Model false ,,", "AlignmentBottomCurve Plan false ,,",
                      "AlignmentCurve Model true 58,191,13", "AlignmentCurve Plan true 58,191,13",
                      "Centerline Model true 0,0,255", "Centerline Plan true 0,0,255"}, shown)
    End Sub

    <Fact>
    Public Sub PscrAlignTurnsThePickedPolylineIntoTestAlignment()
        ' The polyline is picked by typing its handle, 7.
        Run("PSCRALIGN" & vbLf & "7" & vbLf)
        Dim alignment As XElement = Objects("Alignment", "Test_Alignment").Single()
        Assert.Equal({"Site 1", "0", "Design Style", "All Labels", "true"},
                     {alignment.@Site, alignment.@Layer, alignment.@Style, alignment.@LabelSet, alignment.@AddCurvesBetweenTangents})
        Assert.Equal(3, alignment.<Vertex>.Count())
        ' The picked polyline must be gone from the saved drawing, not just copied into the
        ' alignment.
        Assert.Empty(drawing.<Polyline>.Where(Function(p) p.@Handle = "7"))
    End Sub

    <Fact>
    Public Sub PscrAlignCancelledOrNotOnAPolylineAddsNothing()
        ' "x" is no handle, so the first pick is cancelled; handle 1 exists but is not a polyline,
        ' so Alignment.Create throws and the second run reports it.
        Dim output As String = Run("PSCRALIGN" & vbLf & "x" & vbLf & "PSCRALIGN" & vbLf & "1" & vbLf)
        Assert.Contains("Exiting! Try Again !", output)
        Assert.Contains("Exception Message is  : The object picked is not a polyline", output)
        ' Only the sample's one alignment remains and both surfaces survive, because Create checks
        ' the pick before it removes or adds anything.
        Assert.Equal(1, drawing.<Alignment>.Count())
        Assert.Equal(2, drawing.<Surface>.Count())
    End Sub

    <Fact>
    Public Sub PscrCgAsksAgainForAnEmptyAnswerThenAddsThePoint()
        ' The empty line after PSCRCG is not accepted, so the prompt is printed again before
        ' 1.5,2,3 is taken.
        Dim output As String = Run("PSCRCG" & vbLf & vbLf & "1.5,2,3" & vbLf)
        ' Splitting on the prompt gives one piece more than it has occurrences, so 3 pieces mean 2
        ' prompts.
        Assert.Equal(2, output.Split({"Select the Location to create the COGO Point"}, StringSplitOptions.None).Length - 1)
        Dim point As XElement = Objects("CogoPoint", "Base Point").Single()
        Assert.Equal({"DevCamp DEMO ", "10", "1.5", "2", "3"},
                     {point.@RawDescription, point.@Number, point.<Location>.@X, point.<Location>.@Y, point.<Location>.@Z})
    End Sub

    <Fact>
    Public Sub PscrAlBuildsTheSitelessHighwayWithDesignSpeeds()
        ' Handle 8 is the polyline picked; the alignment goes into no site, so its Site is
        ' expected to be empty.
        Run("PSCRAL" & vbLf & "8" & vbLf)
        Dim alignment As XElement = Objects("Alignment", "CL State Highway").Single()
        Assert.Equal({"", "0", "Design Style", "All Labels", "true", "true"},
                     {alignment.@Site, alignment.@Layer, alignment.@Style, alignment.@LabelSet,
                      alignment.@AddCurvesBetweenTangents, alignment.@UseDesignSpeed})
        ' Station, speed and comment of each design speed, in the order in which they were added.
        Assert.Equal({"0 60 This is a Straightway", "200 40 Start of curve", "301 70 End of Curve and Starting of Straightway"},
                     alignment.<DesignSpeed>.Select(Function(s) s.@Station & " " & s.@Value & " " & s.@Comment))
        Assert.Empty(drawing.<Polyline>.Where(Function(p) p.@Handle = "8"))
    End Sub

    <Fact>
    Public Sub PscrAlNotOnAPolylineAddsNothing()
        ' Handle 9 is not a polyline, so the command prints the error and the sample keeps its one
        ' alignment.
        Dim output As String = Run("PSCRAL" & vbLf & "9" & vbLf)
        Assert.Contains("Error : The object picked is not a polyline", output)
        Assert.Equal(1, drawing.<Alignment>.Count())
    End Sub
End Class
