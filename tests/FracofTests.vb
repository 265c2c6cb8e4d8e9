''' <summary>
''' Each test drives FRACOF_DLL.FRACOF as a caller does: set the inputs, run a fire, read the
''' indexed results (entry 0 unused, 1 to time_intervals_count filled).
''' </summary>
Public Class FracofTests

    ''' <summary>
    ''' The example's panel: 9 x 6 m, a 130 mm slab on a 60 mm trapezoidal deck, A193 mesh, one
    ''' unprotected 305 UB in the middle and four composite 457 UB side beams.
    ''' </summary>
    Private Shared Function Panel(Optional ByVal f As FRACOF_DLL.FRACOF = Nothing) As FRACOF_DLL.FRACOF
        If f Is Nothing Then f = New FRACOF_DLL.FRACOF
        Example.Program.SetPanel(f)
        Return f
    End Function

    Private Shared Function Iso(ByVal f As FRACOF_DLL.FRACOF) As FRACOF_DLL.FRACOF
        f.AnalyseISOFire()
        Return f
    End Function

    Private Shared Function TempFile(ByVal text As String) As String
        Dim path As String = System.IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, text)
        Return path
    End Function

    ' Top, mesh and bottom of the slab start at 20 and are layered as the heat comes from below.
    Private Shared Sub AssertSlabLayered(ByVal f As FRACOF_DLL.FRACOF)
        Dim n As Integer = f.time_intervals_count
        Assert.Equal(20.0, f.slabtop_temp(1), 3)
        Assert.True(f.slabtop_temp(n) < f.mesh_temp(n) AndAlso f.mesh_temp(n) < f.slabbot_temp(n))
        Assert.True(f.slabbot_temp(n) < f.fire_temps(n))
    End Sub

    <Fact>
    Sub IsoFireReportsEveryFiveMinutesUpTo945Degrees()
        Dim f = Iso(Panel())
        Assert.Equal(13, f.time_intervals_count)
        Assert.Equal(0, f.time_intervals_count2)
        For i As Integer = 1 To 13
            Assert.Equal(5.0 * (i - 1), f.time_interval(i))
        Next
        Assert.Equal(20.0, f.fire_temps(1))
        Assert.Equal(945.0, f.fire_temps(13))
        For i As Integer = 2 To 13
            Assert.True(f.fire_temps(i) > f.fire_temps(i - 1))
            Assert.True(f.beam_temp(i) > f.beam_temp(i - 1))
            Assert.True(f.mesh_temp(i) > f.mesh_temp(i - 1))
            Assert.True(f.slabbot_temp(i) > f.slabbot_temp(i - 1))
        Next
        AssertSlabLayered(f)
        Assert.Equal(f.factored_hot / f.total_plate_capacity(13), f.uf(13), 6)
        Assert.InRange(f.SideALoadRatio, 0.01, 1.0)
        Assert.InRange(f.SideBLoadRatio, 0.01, 1.0)
        Assert.InRange(f.SideACriticalTemp, 400.0, 1200.0)
        Assert.InRange(f.SideBCriticalTemp, 400.0, 1200.0)
        ' The panel is symmetric: opposite sides carry the same.
        Assert.Equal(f.SideALoadRatio, f.SideCLoadRatio)
        Assert.Equal(f.SideBCriticalTemp, f.SideDCriticalTemp)
        Assert.True(f.Mb1_Reqd_1 > 0 AndAlso f.Mb2_Reqd_1 > 0)
        ' Side A's cold plastic moment, its shear connection at half the steel force, is 848.19 kNm
        ' by hand: the neutral axis cuts the top flange.
        Assert.Equal(848.19, f.Mb2_Reqd_1 / f.SideALoadRatio, 2)
    End Sub

    <Fact>
    Sub UserDefinedFireFollowsTheFile()
        ' Blank line, comma and tab separators are all read; 1800 s gives a 30 minute run.
        Dim path = TempFile("0 20" & vbLf & "540,300" & vbLf & vbLf & "1080" & vbTab & "320" & vbLf & "1800 340" & vbLf)
        Dim f = Panel()
        f.AnalyseUDF(path)
        ' 30 minutes gives outputs every 3 minutes: 0, 3, ... 30.
        Assert.Equal(11, f.time_intervals_count)
        Assert.Equal(30.0, f.time_interval(11))
        Assert.Equal(20.0, f.fire_temps(1))
        Assert.Equal(9.0, f.time_interval(4))
        Assert.Equal(300.0, f.fire_temps(4))
        Assert.Equal(18.0, f.time_interval(7))
        Assert.Equal(320.0, f.fire_temps(7))
        Assert.Equal(340.0, f.fire_temps(11))
        ' Between rows the fire is interpolated: 3 minutes is a third of the way to 300.
        Assert.Equal(113.0, f.fire_temps(2))
    End Sub

    <Fact>
    Sub UserDefinedFileErrors()
        Dim f = Panel()
        Dim message = Function(path As String) Assert.ThrowsAny(Of Exception)(Sub() f.AnalyseUDF(path)).Message
        Assert.Equal("File not found.", message("/no/such/fire.txt"))
        Assert.Equal("File contains wrong data in line: 2", message(TempFile("0 20" & vbLf & "60")))
        ' Blank lines are counted in the line number.
        Assert.Equal("File contains wrong data in line: 3", message(TempFile("0 20" & vbLf & vbLf & "hot 500")))
        Assert.Equal("All inputs must be positive.", message(TempFile("0 20" & vbLf & "60 -5")))
        Assert.Equal("Data file must have ascending time steps. Please check lines: 2,3", message(TempFile("0 20" & vbLf & "60 500" & vbLf & "60 600")))
    End Sub

    <Fact>
    Sub ParametricFireHeatsThenCoolsAndSmallLoadsFollowTheGrowthRate()
        ' A small fire load is fuel controlled: the fire peaks at the growth rate's limit (25 min
        ' slow, 15 min fast) and the run ends at 2.2 times that.
        Dim expected = {New Double() {0, 25, 55}, New Double() {2, 15, 33}}
        For Each e In expected
            Dim f = Panel()
            f.qf = 100
            f.growth_rate = CType(e(0), FRACOF_DLL.FRACOF.GROWTH_RATES_ENUM)
            f.AnalyseUsingParametricFire()
            Dim n As Integer = f.time_intervals_count
            Dim peak As Integer = 1
            For i As Integer = 2 To n
                If f.fire_temps(i) > f.fire_temps(peak) Then peak = i
            Next
            Assert.Equal(e(1), f.time_interval(peak))
            Assert.Equal(e(2), f.time_interval(n))
            Assert.True(f.fire_temps(peak) > f.fire_temps(1) AndAlso f.fire_temps(n) < f.fire_temps(peak))
        Next
    End Sub

    <Fact>
    Sub SecondParametricRunOnOneObjectFollowsItsOwnInputs()
        ' The first run's fire (qf 600, medium) must not carry over: qf 100, fast ends at 33 min.
        Dim reused = Panel()
        reused.AnalyseUsingParametricFire()
        Dim fresh = Panel()
        For Each f In {reused, fresh}
            f.qf = 100
            f.growth_rate = FRACOF_DLL.FRACOF.GROWTH_RATES_ENUM.Fast
            f.AnalyseUsingParametricFire()
        Next
        Assert.Equal(fresh.time_intervals_count, reused.time_intervals_count)
        Assert.Equal(33.0, reused.time_interval(reused.time_intervals_count))
        For i As Integer = 1 To fresh.time_intervals_count
            Assert.Equal(fresh.fire_temps(i), reused.fire_temps(i))
        Next
    End Sub

    <Fact>
    Sub ClearEmptiesTheResultsUntilTheNextRun()
        Dim f = Panel()
        ' A heavy mesh makes the concrete's compression the limit.
        f.mesh_area_max = 785 : f.mesh_area_min = 785
        Iso(f)
        Assert.True(f.COMPFAILURE)
        f.Clear()
        Assert.Equal(0, f.time_intervals_count)
        Assert.Equal(0.0, f.SideALoadRatio)
        For Each moment In {f.Mb1_Reqd_1, f.Mb2_Reqd_1, f.Mb1_Reqd_2, f.Mb2_Reqd_2}
            Assert.Equal(0.0, moment)
        Next
        Assert.False(f.COMPFAILURE)
        Assert.Throws(Of NullReferenceException)(Function() f.time_interval(1))
        Assert.Throws(Of NullReferenceException)(Function() f.fire_temps(1))
        Iso(Panel(f))
        Assert.Equal(13, f.time_intervals_count)
        Assert.Equal(945.0, f.fire_temps(13))
    End Sub

    <Fact>
    Sub GetVersionNamesTheAssembly()
        Assert.Equal(GetType(FRACOF_DLL.FRACOF).Assembly.GetName().Version.ToString, New FRACOF_DLL.FRACOF().GetVersion)
    End Sub

    <Fact>
    Sub EnumInputsRejectUndefinedValues()
        Dim f As New FRACOF_DLL.FRACOF
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() f.conc_type = CType(2, FRACOF_DLL.FRACOF.CONCRETE_TYPE_ENUM))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() f.deck_type = CType(-1, FRACOF_DLL.FRACOF.DECK_TYPE_ENUM))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() f.growth_rate = CType(3, FRACOF_DLL.FRACOF.GROWTH_RATES_ENUM))
    End Sub

    <Fact>
    Sub DifferentMeshAreasGiveASecondOrientation()
        Dim f = Panel()
        f.mesh_area_max = 252
        Iso(f)
        Assert.Equal(13, f.time_intervals_count2)
        Assert.Equal(60.0, f.time_interval2(13))
        Assert.Equal(f.fire_temps(13), f.fire_temps2(13))
        ' The second pass puts the smaller mesh in the long direction.
        Assert.True(f.total_plate_capacity2(13) < f.total_plate_capacity(13))
        Assert.NotEqual(f.Mb1_Reqd_1, f.Mb1_Reqd_2)
        Assert.NotEqual(f.SideBLoadRatio, f.SideBLoadRatio2)
    End Sub

    <Fact>
    Sub FlatSlabAndReEntrantDeckAreModelled()
        Dim flat = Panel()
        flat.deck_depth = 0
        flat.slab_depth = 120
        AssertSlabLayered(Iso(flat))
        Dim reentrant = Panel()
        reentrant.deck_type = FRACOF_DLL.FRACOF.DECK_TYPE_ENUM.Re_entrant
        reentrant.deck_depth = 51 : reentrant.deck_top = 100 : reentrant.deck_bot = 250
        AssertSlabLayered(Iso(reentrant))
    End Sub

    <Fact>
    Sub LightweightConcreteHeatsTheMeshFaster()
        Dim nw = Iso(Panel())
        Dim lw = Panel()
        lw.conc_type = FRACOF_DLL.FRACOF.CONCRETE_TYPE_ENUM.LW
        Iso(lw)
        Assert.True(lw.mesh_temp(13) > nw.mesh_temp(13))
    End Sub

    <Fact>
    Sub CellularBeamLosesItsLowerTeeAbove600Degrees()
        Dim f = Panel()
        f.uSecDiam = 400
        f.uSec1Depth = 300 : f.uSec1Width = 165 : f.uSec1FlangeThickness = 10.2 : f.uSec1WebThickness = 6
        f.uSec2Depth = 300 : f.uSec2Width = 165 : f.uSec2FlangeThickness = 10.2 : f.uSec2WebThickness = 6
        Iso(f)
        ' The lower web heats at its own, faster rate than the bottom flange.
        Assert.True(f.low_temp(2) > f.lofl_temp(2))
        ' By 15 minutes both lower parts are past 600 degrees and carry nothing.
        Assert.True(f.lofl_temp(4) > 600)
        Assert.True(f.beam_hot_capacity(4) < 0.1 * f.beam_hot_capacity(1))
        ' A user fire that stays at 400 degrees ends with the file, and the lower tee still carries.
        Dim path = TempFile("0 20" & vbLf & "600 400" & vbLf & "1800 400")
        Dim run As New Threading.Thread(Sub() f.AnalyseUDF(path)) With {.IsBackground = True}
        run.Start()
        Assert.True(run.Join(60000))
        Assert.Equal(30.0, f.time_interval(f.time_intervals_count))
        Assert.True(f.beam_hot_capacity(f.time_intervals_count) > 0.9 * f.beam_hot_capacity(1))
    End Sub

    <Fact>
    Sub EdgeAndNonCompositeSideBeamsCarryMore()
        Dim base = Iso(Panel())
        Dim f = Panel()
        f.SideAEdgeFlag = True
        f.SideBCompoFlag = False
        Iso(f)
        Assert.True(f.SideALoadRatio > base.SideALoadRatio)
        Assert.True(f.SideBLoadRatio > base.SideBLoadRatio)
        Assert.True(f.SideBCriticalTemp < base.SideBCriticalTemp)
        Assert.Equal(base.SideCLoadRatio, f.SideCLoadRatio, 2)
    End Sub

    <Fact>
    Sub ImpossibleDeckMakesTheThermalAnalysisUnstable()
        Dim f = Panel()
        f.deck_bot = 250   ' wider than the trough pitch less the top leaves
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() f.AnalyseISOFire())
        Assert.StartsWith("The thermal analysis is unstable.", ex.Message)
    End Sub

End Class
