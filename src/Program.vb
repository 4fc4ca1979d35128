' The start: the first argument names the window, the rest are its inputs.
Module Program

    ''' <summary>
    ''' The first argument picks the window, and any inputs it needs come from args(1) on. With no
    ''' arguments the empty string falls through to Case Else, which prints the usage.
    ''' </summary>
    Sub Main(args As String())
        Application.EnableVisualStyles()
        Select Case If(args.Length > 0, args(0), "")
            Case "login"
                Application.Run(New LabFlow.LabDataProcessor.clsLogin())
            Case "signup"
                Application.Run(New Form1())
            Case "home"
                ' CInt converts args(1), so the home window needs a numeric user id. The id is set
                ' on the window before Application.Run shows it.
                Application.Run(New Miner.Home With {.LoggedInUserId = CInt(args(1))})
            Case "dashboard"
                Application.Run(New DashboardForm())
            Case "compliance"
                Application.Run(New ComplianceMonitorForm())
            Case "hero"
                Application.Run(New HeroPanel())
            Case "pages"
                Dim simulator As New PageReplacementSimulator()
                ' The simulator gets the reference text and the frame count before it is shown, as
                ' in: pages "7 0 1 2" 3.
                simulator.SetData(args(1), CInt(args(2)))
                Application.Run(simulator)
            Case "lab"
                ' Every argument after the name becomes a certification. Skip(2) yields none when
                ' only the name is given.
                RunLabExample(args(1), args.Skip(2))
            Case Else
                Console.WriteLine("Usage: DrataNor WINDOW [ARGS]")
                Console.WriteLine("  login                 the login window")
                Console.WriteLine("  signup                the sign-up window")
                Console.WriteLine("  home USERID           the futsal schedule, with one user's bookings and receipt")
                Console.WriteLine("  dashboard             the futsal booking dashboard")
                Console.WriteLine("  compliance            the labor ethics compliance monitor")
                Console.WriteLine("  hero                  the hero panel")
                Console.WriteLine("  pages ""REFS"" FRAMES   the page replacement simulator")
                Console.WriteLine("  lab NAME [CERT...]    the LabFlow example on the console")
        End Select
    End Sub

    ' The LabFlow example: an inspector runs every test in one session.
    Private Sub RunLabExample(name As String, certifications As IEnumerable(Of String))
        Dim inspector As New LabInspector(name, 1)
        For Each certification In certifications
            inspector.AddCertification(certification)
        Next
        Dim lab As New LabFlow()
        lab.StartSession(inspector)
        ' Each value of LabTestType is performed once, in the order Enum.GetValues returns them.
        For Each testType As LabFlow.LabTestType In [Enum].GetValues(GetType(LabFlow.LabTestType))
            lab.PerformTest(testType)
        Next
        ' The summary, the certification check, the average and the failed tests are all read
        ' after every test and before EndSession.
        lab.PrintSummary()
        Console.WriteLine("Inspector certified: " & lab.IsInspectorCertified(inspector))
        Console.WriteLine("Average result: " & lab.GetAverageResult())
        Console.WriteLine("Failed tests: " & String.Join(", ", lab.GetFailedTests()))
        Console.WriteLine(lab.GenerateXmlReport())
        lab.EndSession()
    End Sub

End Module
