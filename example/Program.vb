''' <summary>
''' Console runner that fills one floor panel's inputs on a FRACOF object, runs a fire analysis
''' chosen by the first argument, and prints the results as a table. SetPanel must run before any
''' Analyse call, because the analysis reads the inputs it sets. The tests call SetPanel too, so the
''' console run and the tests analyse the same panel. Results are read from 1-based arrays up to
''' their counts. A second table appears only when the analysis fills a second mesh orientation.
''' </summary>
Public Module Program

    ' One table row: time, fire, beam, mesh, slab top and bottom, capacity and utilisation.
    Const Row As String = "{0,6} {1,6:0} {2,6:0} {3,6:0} {4,6:0} {5,6:0} {6,9:0.00} {7,6:0.00}"

    Sub Main(ByVal args() As String)
        Dim f As New FRACOF.FRACOF_DLL.FRACOF
        ' The inputs go on before the analysis; a run on an object with no inputs set has nothing
        ' to work from.
        SetPanel(f)

        ' With no argument the ISO fire is used; any argument other than "iso" or "parametric" is
        ' treated as the path of a user-defined fire file.
        Dim fire As String = If(args.Length > 0, args(0), "iso")
        Try
            If fire = "iso" Then
                f.AnalyseISOFire()
            ElseIf fire = "parametric" Then
                f.AnalyseUsingParametricFire()
            Else
                f.AnalyseUDF(fire)
            End If
        Catch ex As Exception
            ' Failures such as a missing file, a malformed or non-ascending fire file, or an
            ' unstable thermal analysis arrive as exception messages; returning here stops the
            ' table from reading results that were never filled.
            Console.WriteLine(ex.Message)
            Return
        End Try

        Console.WriteLine("{0,6} {1,6} {2,6} {3,6} {4,6} {5,6} {6,9} {7,6}", "min", "fire", "beam", "mesh", "top", "bottom", "capacity", "uf")
        ' Entry 0 of every result array is unused, so rows run from 1; for the ISO fire the tests
        ' show 13 rows at 5-minute steps, from 0 to 60 minutes.
        For i As Integer = 1 To f.time_intervals_count
            Console.WriteLine(Row, f.time_interval(i), f.fire_temps(i), f.beam_temp(i), f.mesh_temp(i), f.slabtop_temp(i), f.slabbot_temp(i), f.total_plate_capacity(i), f.uf(i))
        Next
        Console.WriteLine("Side A: load ratio {0:0.000}, critical {1} C", f.SideALoadRatio, f.SideACriticalTemp)
        Console.WriteLine("Side B: load ratio {0:0.000}, critical {1} C", f.SideBLoadRatio, f.SideBCriticalTemp)
        Console.WriteLine("Side C: load ratio {0:0.000}, critical {1} C", f.SideCLoadRatio, f.SideCCriticalTemp)
        Console.WriteLine("Side D: load ratio {0:0.000}, critical {1} C", f.SideDLoadRatio, f.SideDCriticalTemp)
        Console.WriteLine("Mb1 required {0:0.0} kNm, Mb2 required {1:0.0} kNm, COMPFAILURE {2}", f.Mb1_Reqd_1, f.Mb2_Reqd_1, f.COMPFAILURE)
        ' The second count stays zero while mesh_area_max equals mesh_area_min, as in this panel;
        ' making them differ, for example 252 against 193, fills a second set of 13 rows.
        If f.time_intervals_count2 > 0 Then
            Console.WriteLine("Second mesh orientation:")
            For i As Integer = 1 To f.time_intervals_count2
                Console.WriteLine(Row, f.time_interval2(i), f.fire_temps2(i), f.beam_temp2(i), f.mesh_temp2(i), f.slabtop_temp2(i), f.slabbot_temp2(i), f.total_plate_capacity2(i), f.uf2(i))
            Next
            ' In this pass the smaller mesh lies in the long direction, so its plate capacities
            ' come out lower than the first table's.
            Console.WriteLine("Sides A to D: load ratios {0:0.000} {1:0.000} {2:0.000} {3:0.000}, critical {4} {5} {6} {7} C", f.SideALoadRatio2, f.SideBLoadRatio2, f.SideCLoadRatio2, f.SideDLoadRatio2, f.SideACriticalTemp2, f.SideBCriticalTemp2, f.SideCCriticalTemp2, f.SideDCriticalTemp2)
            Console.WriteLine("Mb1 required {0:0.0} kNm, Mb2 required {1:0.0} kNm", f.Mb1_Reqd_2, f.Mb2_Reqd_2)
        End If
    End Sub

    ''' <summary>
    ''' Sets the inputs of one floor panel; the tests use the same panel.
    ''' </summary>
    Public Sub SetPanel(ByVal f As FRACOF.FRACOF_DLL.FRACOF)
        ' Floor panel: spans in m, slab and deck in mm, mesh in mm²/m and N/mm², loads in kN/m².
        f.span1 = 9
        f.span2 = 6
        f.slab_depth = 130
        f.conc_type = FRACOF.FRACOF_DLL.FRACOF.CONCRETE_TYPE_ENUM.NW
        f.fck = 30
        f.deck_type = FRACOF.FRACOF_DLL.FRACOF.DECK_TYPE_ENUM.Trapezoidal
        f.deck_depth = 60
        f.deck_trug = 300
        f.deck_top = 120
        f.deck_bot = 150
        f.mesh_axis = 45
        ' Equal areas in both directions mean the analysis runs one mesh orientation only.
        f.mesh_area_max = 193
        f.mesh_area_min = 193
        f.mesh_strength = 500
        f.slab_weight = 2.5
        f.cold_perm = 1
        f.lead_var_act = 3.5
        f.lead_var_fac = 0.5
        ' The unprotected beam in the middle of the panel (section sizes in mm, fy in N/mm²).
        f.numbeam = 1
        f.USectionDepth = 303.4
        f.USectionWidth = 165
        f.UWebThickness = 6
        f.UFlangeThickness = 10.2
        f.USection_fy = 355
        f.ush_con = 0.6
        ' The four side beams, all composite and internal.
        f.SideASectionDepth = 453.4 : f.SideBSectionDepth = 453.4 : f.SideCSectionDepth = 453.4 : f.SideDSectionDepth = 453.4
        f.SideASectionWidth = 189.9 : f.SideBSectionWidth = 189.9 : f.SideCSectionWidth = 189.9 : f.SideDSectionWidth = 189.9
        f.SideAWebThickness = 8.5 : f.SideBWebThickness = 8.5 : f.SideCWebThickness = 8.5 : f.SideDWebThickness = 8.5
        f.SideAFlangeThickness = 12.7 : f.SideBFlangeThickness = 12.7 : f.SideCFlangeThickness = 12.7 : f.SideDFlangeThickness = 12.7
        f.SideA_fy = 355 : f.SideB_fy = 355 : f.SideC_fy = 355 : f.SideD_fy = 355
        f.SideACompoFlag = True : f.SideBCompoFlag = True : f.SideCCompoFlag = True : f.SideDCompoFlag = True
        f.SideAsh_con = 0.5 : f.SideBsh_con = 0.5 : f.SideCsh_con = 0.5 : f.SideDsh_con = 0.5
        ' Compartment (m), opening and fire load, read by the parametric fire.
        f.Lc = 10
        f.Bc = 8
        f.Hc = 3
        f.Hw = 2
        f.Lw = 5
        f.window_percent = 50
        ' The tests show that lowering this to 100 makes the parametric fire peak at a time set by
        ' growth_rate: 25 minutes for slow and 15 for fast.
        f.qf = 600
        f.Bfac = 1500
        f.combustion_factor = 0.8
        f.growth_rate = FRACOF.FRACOF_DLL.FRACOF.GROWTH_RATES_ENUM.Medium
        f.time_limit = 60
    End Sub

End Module
