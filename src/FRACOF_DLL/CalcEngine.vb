' Simulates a fire under a composite floor panel and tracks how much load the panel can carry as
' it heats. An Analyse method sets the fire curve and calls main, which computes cold beam
' resistances, builds a grid of slab cells (TFIRE_setup, Geometry) and then steps time: TF_main
' heats the cells, beamtemp heats the internal beam, and at each print time BRE joins the membrane
' slab capacity to the hot beam capacity, calling RectFailure and CritTemperature for the edge
' beams. All state sits in class fields, so inputs must be set before an Analyse call. Results of
' the swapped mesh pass go to the members ending in 2.
Imports System.Math


Namespace FRACOF_DLL
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CalcEngine

#Region "CONSTANTS"
    Private Const EXC_MESSAGE1 As String = "Insufficient data."

    ''' <summary>
    ''' main sets it to zero and TF_main adds one per time step, so after a run it holds the step
    ''' count; the cellular pre-run in main resets it to zero before the real run.
    ''' </summary>
    Public Counter As Integer 'A public counter to keep track of the number of analysis loops passed through

    '-----------------DEFAULT VALUES FOR THE PARAMETERS-----------------
    Const kappa As Double = 0.9
    ''' <summary>
    ''' Factors of the cold load combination in main: leading variable action times 1.5, permanent
    ''' load plus slab weight times 1.35, other variable action times 1.5 times 0.7. Example: lead
    ''' 3, permanent 1, slab weight 2.5 and no other action give 4.5 + 4.725 = 9.225.
    ''' </summary>
    Const cold_imp_fac As Double = 1.5
    Const cold_perm_fac As Double = 1.35
    Const cold_var_act_fac_0 As Double = 0.7
    ''' <summary>
    ''' Weights permanent load plus slab weight in the fire combination; the two variable parts use
    ''' the inputs lead_var_fac and othr_var_fac instead.
    ''' </summary>
    Const hot_perm_fac As Double = 1.0
    Const gammaM_steel_cold As Double = 1.0
    Const gammaM_steel_hot As Double = 1.0
    Const gammaM_reinf_hot As Double = 1.0
    ''' <summary>
    ''' main divides 0.85·fck by gammaM_conc_hot for fc, used in every fire capacity, and by
    ''' gammaM_conc_cold for fcd. Example: fck 30 gives fc 25.5 and fcd 17.
    ''' </summary>
    Const gammaM_conc_hot As Double = 1.0
    Const gammaM_conc_cold As Double = 1.5
    ''' <summary>
    ''' gammaM_shear_cold and gammaM_steel_cold enter the shear connector ratio in Capacity and
    ''' CritTemperature as 1.25 over 1.0.
    ''' </summary>
    Const gammaM_shear_cold As Double = 1.25
    Const gammaM_shear_hot As Double = 1.0
    Const conc_fac As Double = 0.85
    Const Contop As Double = 9.0

#End Region

#Region "PUBLIC VARIABLES (USER INPUTS)"

    'Slab
    Public conctype As CONCRETE_TYPE_ENUM
    ''' <summary>
    ''' Depths are in mm. A deck_depth of zero makes TFIRE_setup build a uniform flat-slab grid and
    ''' makes main pick temperature cells from that grid.
    ''' </summary>
    Public slab_depth As Double
    Public deck_depth As Double
    Public deck_type As DECK_TYPE_ENUM
    ''' <summary>
    ''' Compartment and window dimensions; only AnalyseUsingParametricFire reads them, to form the
    ''' opening factor and the fire load per total area.
    ''' </summary>
    Public Lc As Double
    Public Bc As Double
    Public Hc As Double
    Public Hw As Double
    Public Lw As Double
    Public window_percent As Double

    ''' <summary>
    ''' Parametric fire inputs: qf is fire load per floor area, combustion_factor scales it, and
    ''' ParaFire divides opfac by Bfac and compares Bfac with 1160.
    ''' </summary>
    Public qf As Double
    Public Bfac As Double
    Public combustion_factor As Double

    'Fire
    Public growthrate As GROWTH_RATES_ENUM
    ''' <summary>
    ''' Spans are in metres (code multiplies them by 1000 to get mm). span1 is the span of the
    ''' internal beams: Capacity uses span1/4 as their effective width and MfiRd·8/span1 as their
    ''' line load.
    ''' </summary>
    Public span1 As Double
    Public span2 As Double
    Public fck As Double
    ''' <summary>
    ''' conclambda = 1 keeps one conductivity curve for normal-weight concrete in Conduct; any other
    ''' value switches curves between 140 and 160 °C.
    ''' </summary>
    Public conclambda As Integer
    ''' <summary>
    ''' Deck profile sizes in mm that TFIRE_setup turns into column widths; for a flat slab
    ''' deck_trug is the width of the modelled strip (deck_trug / 4 columns).
    ''' </summary>
    Public deck_trug As Double
    Public deck_top As Double
    Public deck_bot As Double
    Public deck_Stiff_height As Double
    ''' <summary>
    ''' mesh_axis is the depth of the mesh from the slab top in mm, compared with ytop. When
    ''' mesh_area_max equals mesh_area_min main makes one pass; otherwise a second pass swaps the
    ''' two bar directions.
    ''' </summary>
    Public mesh_axis As Double
    Public mesh_area_max As Double
    Public mesh_area_min As Double
    Public mesh_strength As Double
    Public flange As Double
    Public othr_var_fac As Double
    Public othr_var_act As Double
    Public lead_var_act As Double
    Public perm_cold_imp As Double
    Public cold_perm As Double
    Public lead_var_fac As Double
    ''' <summary>
    ''' time_limit is the run length in minutes; ParaFire replaces it at time zero of a parametric
    ''' run.
    ''' </summary>
    Public time_interval As Double
    Public time_limit As Double

    ''' <summary>
    ''' Beam section arrays are indexed by beam: 1 to 4 are the edge beams reported as sides A to D,
    ''' 5 is the internal beam heated by beamtemp. Index 0 is not read. Section sizes are in mm.
    ''' </summary>
    Public sy(5) As Double
    Public slab_weight As Double
    Public Bf(5) As Double
    Public Tf(5) As Double
    Public d_w(5) As Double
    Public tw(5) As Double
    Public h1(5) As Double
    Public h2(5) As Double
    Public bf1(5) As Double
    Public bf2(5) As Double
    Public tf1(5) As Double
    Public Tf2(5) As Double
    Public tw1(5) As Double
    Public tw2(5) As Double
    ''' <summary>
    ''' Per-part factors for beamtemp: Avf1 lower flange, Avw1 lower web, Avw2 upper web, Avf2 upper
    ''' flange; ksh(5) multiplies every part increment except the one driven by Tf(5).
    ''' </summary>
    Public Avf1(5) As Double
    Public Avw1(5) As Double
    Public Avw2(5) As Double
    Public Avf2(5) As Double
    Public ksh(5) As Double
    ''' <summary>
    ''' A positive a_0 selects the cellular layout: five strips in Capacity, web tees from hw1/hw2,
    ''' tw1/tw2, bf1/bf2, tf1/Tf2, a vertical gap of a_0 between the web strips, and the pre-run in
    ''' main. hcb is the overall depth that CritTemperature splits into two web strips.
    ''' </summary>
    Public a_0(5) As Double
    Public hcb(5) As Double
    Public hw1(5) As Double
    Public hw2(5) As Double
    ''' <summary>
    ''' sh_con(ib) is the factor u that scales the connector force limit in the capacity routines.
    ''' </summary>
    Public sh_con(5) As Double
    ''' <summary>
    ''' Number of internal beams: beam_width(5) = span2 / (numbeam + 1), and RectFailure subtracts
    ''' numbeam internal beam moments.
    ''' </summary>
    Public numbeam As Double

    ''' <summary>
    ''' CompoFlag adds the concrete flange strip to a beam; EdgeFlag halves the beam width and uses
    ''' span/8 as effective width. main forces index 5 to composite and not an edge.
    ''' </summary>
    Public CompoFlag(5) As Boolean
    Public EdgeFlag(5) As Boolean

    ''' <summary>
    ''' User fire points for TF_main: row 0 is the first point, rows 1 to UDFD_Count are searched.
    ''' Times are seconds, temperatures °C.
    ''' </summary>
    Public UDFD_Time_Step() As Double
    Public UDFD_Theta() As Double
    Public UDFD_Count As Long
    ''' <summary>
    ''' Keep the pair of fire points found by TF_main; when the current time lies past every point,
    ''' the pair found on an earlier step stays in use.
    ''' </summary>
    Private Temp_1 As Double
    Private Temp_2 As Double
    Private Time_1 As Double
    Private Time_2 As Double

#End Region

    ''' <summary>
    ''' Number of results stored for the first and second pass; main adds one before each store, so
    ''' the first result sits at index 1.
    ''' </summary>
    Public Count As Integer
    Public Count2 As Integer

    ''' <summary>
    ''' Results per print time, index 1 to Count. TimeIntervals is Integer, so each stored time in
    ''' minutes is rounded (20.6 becomes 21); temperatures are °C.
    ''' </summary>
    Public TimeIntervals() As Integer
    Public beam_temps() As Double
    Public upfl_temps() As Double
    Public upw_temps() As Double
    Public low_temps() As Double
    Public lofl_temps() As Double
    Public mesh_temps() As Double
    Public slabtop_temps() As Double
    Public slabbot_temps() As Double
    Public beam_hot_capacities() As Double
    Public cgb_ws() As Double
    Public slab_yields() As Double
    Public enhancements() As Double
    Public slabcaps() As Double
    Public total_plate_capacities() As Double
    Public ufs() As Double
    Public fire_temps() As Double

    Public TimeIntervals2() As Integer
    Public beam_temps2() As Double
    Public upfl_temps2() As Double
    Public upw_temps2() As Double
    Public low_temps2() As Double
    Public lofl_temps2() As Double
    Public mesh_temps2() As Double
    Public slabtop_temps2() As Double
    Public slabbot_temps2() As Double
    Public beam_hot_capacities2() As Double
    Public cgb_ws2() As Double
    Public slab_yields2() As Double
    Public enhancements2() As Double
    Public slabcaps2() As Double
    Public total_plate_capacities2() As Double
    Public ufs2() As Double
    Public fire_temps2() As Double

#Region "OTHER (READ ONLY) VARIABLES"

    ' Slab
    Public slabtop_temp As Double
    Public slabbot_temp As Double
    Public mesh_temp As Double

    ' Beam
    Private beam_temp As Double
    Private upfl_temp As Double
    Private upw_temp As Double
    Private low_temp As Double
    Private lofl_temp As Double
    Private beam_hot_capacity As Double

    ' BRE
    Private cgb As CGBClass
    Private slab_yield As Double
    Private enhancement As Double
    Private slabcap As Double
    Private total_plate_capacity As Double
    Private uf As Double

    'FRACOF
    Public extra As Double
    Public ufmax As Double

#Region "CRITICAL_TEMP"
    ''' <summary>
    ''' Per edge beam 1 to 4: LR is its load ratio, Theta_crit its critical temperature in °C; main
    ''' copies them into the Side fields after each pass.
    ''' </summary>
    Public LR(5) As Double
    Public Theta_crit(5) As Double

    Public SideALoadRatio As Double
    Public SideBLoadRatio As Double
    Public SideCLoadRatio As Double
    Public SideDLoadRatio As Double
    Public SideACriticalTemp As Double
    Public SideBCriticalTemp As Double
    Public SideCCriticalTemp As Double
    Public SideDCriticalTemp As Double

    Public SideALoadRatio2 As Double
    Public SideBLoadRatio2 As Double
    Public SideCLoadRatio2 As Double
    Public SideDLoadRatio2 As Double
    Public SideACriticalTemp2 As Double
    Public SideBCriticalTemp2 As Double
    Public SideCCriticalTemp2 As Double
    Public SideDCriticalTemp2 As Double
#End Region

    'TEMP
    Public factored_hot As Double
    ''' <summary>
    ''' True when the concrete compression limit, not the other bound, sets the membrane parameter
    ''' cgb.b in slab_resist_2.
    ''' </summary>
    Public COMPFAILURE As Boolean
#End Region

#Region "PRIVATE VARIABLES"

    ' Slab
    Private swt As Double
    Private mesh_cover As Double
    ''' <summary>
    ''' Set by Geometry from mesh_area_max and mesh_area_min according to the pass, so the second
    ''' pass swaps them.
    ''' </summary>
    Private mesh_area_long As Double
    Private mesh_area_short As Double
    Private mesh_axis_long As Double
    Private mesh_axis_short As Double
    ''' <summary>
    ''' layer and mesh_temp_fac come from Geometry and tell main which two cell rows bracket the
    ''' mesh and how to interpolate between them.
    ''' </summary>
    Private mesh_temp_fac As Double
    Private layer As Integer
    Private fc As Double
    Private Kr As Double

    ' Beam
    Private factored_cold As Double

    'FRACOF
    Private tim As Double

    'TFIRE variables
    Private talpha As Double
    Private tprint As Double
    Private test_print As Double

    Private rw5 As Double
    Private fname_Privates As Double
    Private fname_steel_temps As Double
    Private fname_slab_temps As Double


    Private fcd As Double
    Private Unfactored As Double
    Private Mshort, Mlong As Double
    Private ti_crit As Double

#Region "CRITICAL_BRE"
    Private beam_temp_crit As Double
    Private mesh_temp_crit As Double
    Private slabtop_temp_crit As Double
    Private slabbot_temp_crit As Double
    Private upfl_temp_crit As Double
    Private upw_temp_crit As Double
    Private low_temp_crit As Double
    Private lofl_temp_crit As Double
    Private beam_hot_capacity_crit As Double
    Private dis_crit As Double
    Private slab_yield_crit As Double
    Private enhancement_crit As Double
    Private slabcap_crit As Double
    Private total_plate_capacity_crit As Double
    Private UF_crit As Double
    Private extra_crit As Double
#End Region

    ''' <summary>
    ''' Cell temperatures in °C by cell number; TFIRE_setup resizes it for a flat slab.
    ''' </summary>
    Private temp(1000) As Double
    Private Mpshort As Double
    Private Nbshort As Double
    Private Mplong As Double
    Private Nblong As Double
    ''' <summary>
    ''' Shared loop counters used by many methods. The ktheta functions also write i, so none of
    ''' them may be called inside a loop that counts with i.
    ''' </summary>
    Private i As Integer
    Private j As Integer
    Private neg As Integer
    Private bb As Integer
    Private xn As Integer
    Private yn As Integer
    ''' <summary>
    ''' Number of cells, set by Gen as xn·yn.
    ''' </summary>
    Private ncells As Integer
    Private time_theta_max As Double
    Private side As Integer
    Private nv As Integer
    ''' <summary>
    ''' Neighbour codes Gen writes on the top, right, bottom and left edges of the grid; TF_main
    ''' reads 0 as no exchange, -1 as the ambient top and -9 as a fire-exposed side.
    ''' </summary>
    Private zt As Integer
    Private zr As Integer
    Private zb As Integer
    Private zl As Integer
    Private total As Double
    Private ll As Double
    Private ptime As Object
#End Region

    Private t As Double
    Private ttt As Double
    Private tttt As Double
    Private ratio As Double
    Private dtt As Double
    Private tt As Double
    Private tf4 As Double
    Private ts As Double
    Private con As Double
    Private crd As Double
    Private h As Double
    Private voidcon As Double
    Private eff As Double
    Private t2 As Double
    Private c2 As Double
    Private R As Double
    Private CS As Double
    ''' <summary>
    ''' Index of the opposite side (1 and 3, 2 and 4), set by TFIRE_setup and used by TF_main.
    ''' </summary>
    Private opp(4) As Integer

    ' dimension arrays
    Private x(1000) As Double
    ''' <summary>
    ''' x and y hold column widths and row heights, first in mm and in metres once TFIRE_setup
    ''' converts them; xc and yc hold positions from Gen.
    ''' </summary>
    Private y(1000) As Double
    ''' <summary>
    ''' Per cell: xx and yy (yy is the row centre depth from the top in mm, copied from ytop), ww
    ''' and dd width and height in metres.
    ''' </summary>
    Private xx(1000) As Double
    Private yy(1000) As Double
    Private xc(1000) As Double
    Private yc(1000) As Double
    Private ww(1000) As Double
    Private dd(1000) As Double
    ''' <summary>
    ''' sss holds the material code of each cell; typ maps a code to a material number (2 or 7) or,
    ''' if negative, to a boundary kind.
    ''' </summary>
    Private sss(1000) As Integer
    Private typ(1000) As Integer
    Private group(100) As Integer
    Private vg(200) As Double
    Private ftime(500) As Integer
    Private ttfire(500) As Double
    ''' <summary>
    ''' tc is the conductivity of each cell in W/m/K for the current step, hh the heat gained in the
    ''' step per metre of slab length.
    ''' </summary>
    Private tc(1000) As Double
    Private hh(1000) As Double
    ''' <summary>
    ''' Per cell: c(i,1) = dd/(2·ww) and c(i,2) = ww/(2·dd) are half-cell path over contact length
    ''' for vertical and horizontal exchange; c(i,3) = ww and c(i,4) = dd are those contact lengths.
    ''' </summary>
    Private c(1000, 4) As Double
    ''' <summary>
    ''' Neighbour of each cell on side 1 top, 2 right, 3 bottom, 4 left: a positive cell number or
    ''' one of the edge codes.
    ''' </summary>
    Private a(1000, 4) As Integer
    Private surfac(1000) As Double
    ''' <summary>
    ''' Emissivity by material number; Clear zeroes it and Initialize fills entries 1, 2, 5 and 7.
    ''' </summary>
    Private eec(10) As Double
    Private sur(1000, 4) As Integer
    Private wat(1000) As Double
    Private mass(1000) As Double
    ''' <summary>
    ''' rho is density in kg/m³ and mst moisture in percent by material number; TFIRE_setup sets the
    ''' values Htrans uses.
    ''' </summary>
    Private rho(10) As Double
    Private mst(10) As Double
    ''' <summary>
    ''' Picks the fire curve in TF_main: 1 standard, 2 or 3 user points, 4 parametric.
    ''' </summary>
    Private heating As Integer
    Private fire_equ As Integer
    Private fire_temp As Double
    Private fire_no As Double
    ''' <summary>
    ''' View factors that weight fire heat on sides coded -11 (top), -10 (side) and -12 (internal).
    ''' </summary>
    Private viewfac_top As Double
    Private viewfac_side As Double
    Private viewfac_internal As Double
    Private qtd As Double
    Private opfac As Double
    ''' <summary>
    ''' Minutes from the growth rate in Initialize; AnalyseUsingParametricFire turns it into hours
    ''' for ParaFire.
    ''' </summary>
    Private tlim As Double
    Private growth_rate As Double
    Private st As Double
    Private Lh As Double
    ''' <summary>
    ''' Depth in mm from the slab top to the centre of each cell row, indexed like y, filled before
    ''' y is turned into metres.
    ''' </summary>
    Private ytop(100) As Double
    Private fire_comment1 As Double
    Private fire_comment2 As Double
    Private fire_file As Double
    Private rwread As Integer
    Private cwread As Integer
    Private btype As Double
    Private fire_type As String
    ''' <summary>
    ''' Ratio of a web diagonal to its horizontal plus vertical steps, applied to sides coded -10
    ''' and -12.
    ''' </summary>
    Private slope_fac As Double
    Private sht As Double
    Private sprink As Boolean
    Private rhoc As Double

    ' material codes of the cells, row by row from the top, trapezoidal deck (13 cells per row)
    Private TrapMaterialCodes() As Double = New Double() { _
        22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, 22, 99, 88, 88, 88, _
        22, 22, 22, 22, 22, 22, 22, 22, 99, 88, 88, 88, 88, _
        22, 22, 22, 22, 22, 22, 22, 99, 88, 88, 88, 88, 88, _
        22, 22, 22, 22, 22, 22, 99, 88, 88, 88, 88, 88, 88, _
        22, 22, 22, 22, 22, 99, 88, 88, 88, 88, 88, 88, 88, _
        22, 22, 22, 22, 99, 88, 88, 88, 88, 88, 88, 88, 88, _
        22, 22, 22, 99, 88, 88, 88, 88, 88, 88, 88, 88, 88, _
        22, 22, 99, 88, 88, 88, 88, 88, 88, 88, 88, 88, 88, _
        22, 22, 99, 88, 88, 88, 88, 88, 88, 88, 88, 88, 88}

    ' material codes of the cells, row by row from the top, re-entrant deck (8 cells per row)
    Private DoveMaterialCodes() As Double = New Double() { _
        22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 22, 22, 22, 22, 22, 22, _
        22, 22, 77, 77, 77, 77, 77, 77, _
        22, 22, 22, 77, 77, 77, 77, 77, _
        22, 22, 22, 22, 77, 77, 77, 77, _
        22, 22, 22, 22, 22, 77, 77, 77, _
        22, 22, 22, 22, 22, 22, 77, 77, _
        22, 22, 22, 22, 22, 22, 22, 77}

    'BRE
    Dim Mb1 As Double
    Dim Mb2 As Double
    Dim Mb1Req As Double
    Dim Mb2Req As Double
    Dim Extwork1 As Double
    Dim Intwork1 As Double
    Dim Critical_load As Double
    Dim Intwork2 As Double
    Dim Intwork3 As Double
    Dim Intw1slab As Double
    Dim Intw1Beam As Double
    Dim ct1 As Double
    Dim ct2 As Double
    Dim Wtotalbeams As Double
    Dim Areab1 As Double
    Dim Areab2 As Double
    Dim Areab3 As Double
    Dim Areab4 As Double
    Dim ovrhe1 As Double
    Dim ovrhe2 As Double
    Dim ovrhe3 As Double
    Dim ovrhe4 As Double
    Dim CalculateSWT As Boolean
    Dim LoadFile As Boolean
    Dim LockSht As Boolean
    Dim PassWd As String
    Dim FirstPass As Boolean
    ''' <summary>
    ''' Load ratio factored_hot / factored_cold given to each edge beam on the first call of
    ''' CritTemperature.
    ''' </summary>
    Dim LoadLevel(4) As Double
    Dim BeamSize(5) As String
    ''' <summary>
    ''' Effective slab width and beam spacing per beam, in metres.
    ''' </summary>
    Dim eff_width(5) As Double
    Dim beam_width(5) As Double
    Dim BIndex(5) As Double
    ''' <summary>
    ''' Set True by Capacity; RectFailure then subtracts numbeam internal beam effective widths from
    ''' span2.
    ''' </summary>
    Dim HotBeamCompoFlag As Boolean
    ''' <summary>
    ''' MRd is the cold moment resistance per beam from ColdCapacity; MfiRd the hot one from
    ''' Capacity or CritTemperature, both in kNm.
    ''' </summary>
    Dim MRd(5) As Double
    Dim MfiRd(5) As Double

    ''' <summary>
    ''' Beam part temperatures in °C: index 5 is written each step by beamtemp, while
    ''' CritTemperature uses Theta_a(1 to 4) as trial uniform temperatures.
    ''' </summary>
    Private Theta_a(5) As Double
    Private Theta_f1(5) As Double
    Private Theta_w1(5) As Double
    Private Theta_w2(5) As Double
    Private Theta_f2(5) As Double

#Region " Variables to be called by FRACOF "

    ''' <summary>
    ''' Edge beam moments required by RectFailure; main copies them to _1 after the first pass and
    ''' to _2 after each pass.
    ''' </summary>
    Public Mb1_Reqd As Double
    Public Mb2_Reqd As Double

    Public Mb1_Reqd_1 As Double
    Public Mb2_Reqd_1 As Double
    Public Mb1_Reqd_2 As Double
    Public Mb2_Reqd_2 As Double

    Private Bslab_span1 As Double
    Private Bslab_span2 As Double

    ''' <summary>
    ''' Strip description built by the capacity routines: material (1 steel, 2 concrete), cold
    ''' strength, temperature, top position in mm from the slab top, width and depth in mm.
    ''' </summary>
    Private opmm(5) As Double
    Private pycold(5) As Double
    Private Theta(5) As Double
    Private opyyy(5) As Double
    Private opwe(5) As Double
    Private opde(5) As Double
    ''' <summary>
    ''' Copies of the strip data given to mhot_GB and scratch arrays for forces and centroids; 20
    ''' slots must hold every strip plus the one split off at the neutral axis.
    ''' </summary>
    Private mat(20) As Double
    Private py(20) As Double
    Private YYm(20) As Double
    Private wwm(20) As Double
    Private ddm(20) As Double
    Private wm(20) As Double
    Private dm(20) As Double
    Private Ym(20) As Double
    Private ycm(20) As Double
    Private arm(20) As Double
    Private pm(20) As Double

#End Region

#Region "CGB METHOD"

    ''' <summary>
    ''' Estimates the slab deflection cgb.w in mm for slab_resist_2 as a thermal bowing part over an
    ''' effective depth h plus a mechanical part from mesh strain, each capped. BRE calls it at each
    ''' print time, after main has set slabtop_temp and slabbot_temp.
    ''' </summary>
    Public Sub CGB01()
        h = slab_depth - deck_depth / 2.0
        ' Example with slab 130, deck 60, deck_trug 300, deck_top 100, deck_bot 120: 60/70 = 0.857
        ' is at most 1.5, so h = 70 + 0.5·60·320/300 = 102 mm, and 100 is not above 2·200 so that
        ' stays. A flat slab keeps h = slab_depth.
        If deck_depth > 0 Then
            If deck_depth / (slab_depth - deck_depth) <= 1.5 Then
                h = slab_depth - deck_depth + 0.5 * deck_depth * (deck_trug - deck_top + deck_bot) / deck_trug
            Else
                h = (slab_depth - deck_depth) * (1 + 0.75 * (deck_trug - deck_top + deck_bot) / deck_trug)
            End If
            If deck_top > 2 * (deck_trug - deck_top) Then
                h = slab_depth - deck_top
            End If
        End If
        ' Example with talpha 1.2e-5, 500 °C difference, L2 6 m and h 102: a = 0.006·36e6/19.2/102
        ' = 110.3 mm. With mesh strength 500 and L1 9 m, b = √(500/420000·3·81e6/8) = 190.2, below
        ' the cap 200, so w = 300.5, below the total cap of (9 + 6)·1000/30 = 500.
        Dim a, b As Double
        ' Total slab deflection due to the thermal gradient over the slab depth
        a = talpha * (slabbot_temp - slabtop_temp) * (cgb.L2 * 1000) ^ 2 / 19.2 / h
        ' Deflection due to the mesh elongation along the span
        ' Eq. A9 and A11 (CGB)
        b = Sqrt(mesh_strength / 2 / 210000 * 3 * (cgb.L1 * 1000) ^ 2 / 8)
        ' Limit on the mechanical deflection
        If b > cgb.L2 * 1000 / 30 Then b = cgb.L2 * 1000 / 30
        ' Total slab deflection Eq. A13 (CGB)
        cgb.w = a + b
        ' Limit on the total deflection
        If cgb.w > (span1 + span2) * 1000 / 30 Then
            cgb.w = (span1 + span2) * 1000 / 30
        End If

    End Sub

#End Region

#Region "INITIALIZE FROM TFIRE"

    ''' <summary>
    ''' Sets per-run constants and is called first by every Analyse method. It refills eec, which
    ''' Clear zeroes, sets talpha by concrete type and tlim in minutes by growth rate, and
    ''' re-creates the output arrays. The rho and mst values set here are replaced by TFIRE_setup
    ''' before Htrans reads them.
    ''' </summary>
    Private Sub Initialize()
        ' eec holds the surface emissivity by material type.
        eec(1) = 0.7
        eec(2) = 0.7
        eec(5) = 0.4
        eec(7) = 0.7
        rho(1) = 7850
        mst(1) = 0
        rho(2) = 2300
        mst(2) = 10
        rho(7) = 1850
        mst(7) = 10
        Lh = 2.755555E+6  ' heat that evaporates the cell water (J/kg)
        ' A conctype other than LW or NW leaves talpha and rhoc unchanged here; Concdata later
        ' treats any type but LW as NW.
        Select Case conctype
            Case CONCRETE_TYPE_ENUM.LW
                talpha = 8.0E-06
                rhoc = 19
            Case CONCRETE_TYPE_ENUM.NW
                talpha = 1.2E-05
                rhoc = 24
        End Select
        ' A growth rate other than these three leaves tlim at the zero Clear gave it.
        Select Case growthrate
            Case GROWTH_RATES_ENUM.Slow
                tlim = 25
            Case GROWTH_RATES_ENUM.Medium
                tlim = 20
            Case GROWTH_RATES_ENUM.Fast
                tlim = 15
        End Select
        CalculateSWT = True
        LoadFile = False
        FirstPass = True
        LockSht = True
        Count = 0
        Count2 = 0
        ' Each array gets slots 0 to 30 and the counters restart; main grows an array by one slot
        ' with ReDim Preserve for each result past 30.
        ReDim TimeIntervals(30)
        ReDim beam_temps(30)
        ReDim mesh_temps(30)
        ReDim upfl_temps(30)
        ReDim upw_temps(30)
        ReDim low_temps(30)
        ReDim lofl_temps(30)
        ReDim slabtop_temps(30)
        ReDim slabbot_temps(30)
        ReDim beam_hot_capacities(30)
        ReDim cgb_ws(30)
        ReDim slab_yields(30)
        ReDim enhancements(30)
        ReDim slabcaps(30)
        ReDim total_plate_capacities(30)
        ReDim ufs(30)
        ReDim fire_temps(30)
        ReDim TimeIntervals2(30)
        ReDim beam_temps2(30)
        ReDim mesh_temps2(30)
        ReDim upfl_temps2(30)
        ReDim upw_temps2(30)
        ReDim low_temps2(30)
        ReDim lofl_temps2(30)
        ReDim slabtop_temps2(30)
        ReDim slabbot_temps2(30)
        ReDim beam_hot_capacities2(30)
        ReDim cgb_ws2(30)
        ReDim slab_yields2(30)
        ReDim enhancements2(30)
        ReDim slabcaps2(30)
        ReDim total_plate_capacities2(30)
        ReDim ufs2(30)
        ReDim fire_temps2(30)
    End Sub

#End Region

#Region "CLASS SUB NEW & CLEAR"

    ''' <summary>
    ''' Calling Clear here means every field starts at zero and cgb exists before any input is set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Clear()
    End Sub

    ''' <summary>
    ''' Resets inputs and state to zero, since Nothing on a value type gives 0 or False, and makes a
    ''' new cgb. Inputs must be set again afterwards.
    ''' </summary>
    Public Sub Clear()

        ' Slab
        swt = Nothing
        mesh_strength = Nothing
        mesh_cover = Nothing
        mesh_area_long = Nothing
        mesh_area_short = Nothing
        mesh_area_max = Nothing
        mesh_area_min = Nothing
        mesh_axis_long = Nothing
        mesh_axis_short = Nothing
        mesh_axis = Nothing
        mesh_temp = Nothing
        mesh_temp_fac = Nothing
        layer = Nothing
        conctype = Nothing
        fc = Nothing
        fck = Nothing
        conclambda = Nothing
        growthrate = Nothing
        deck_depth = Nothing
        slab_depth = Nothing
        deck_Stiff_height = Nothing
        span1 = Nothing
        span2 = Nothing


        ' Beam
        factored_cold = Nothing
        factored_hot = Nothing
        lead_var_fac = Nothing
        othr_var_fac = Nothing
        othr_var_act = Nothing
        lead_var_act = Nothing

        'FRACOF
        tim = Nothing

        ' beam_width is cleared again further down with the other beam arrays.
        For i = 0 To UBound(beam_width)
            beam_width(i) = Nothing
        Next i

        talpha = Nothing
        tprint = Nothing
        test_print = Nothing
        rw5 = Nothing
        fname_Privates = Nothing
        fname_steel_temps = Nothing
        fname_slab_temps = Nothing
        fcd = Nothing
        Unfactored = Nothing
        Mshort = Nothing
        Mlong = Nothing
        beam_temp = Nothing
        upfl_temp = Nothing
        upw_temp_crit = Nothing
        low_temp = Nothing
        lofl_temp = Nothing
        slabtop_temp = Nothing
        slabbot_temp = Nothing
        beam_hot_capacity = Nothing
        extra = Nothing
        slab_yield = Nothing
        enhancement = Nothing
        uf = Nothing

        SideALoadRatio = Nothing
        SideBLoadRatio = Nothing
        SideCLoadRatio = Nothing
        SideDLoadRatio = Nothing
        SideACriticalTemp = Nothing
        SideBCriticalTemp = Nothing
        SideCCriticalTemp = Nothing
        SideDCriticalTemp = Nothing

        SideALoadRatio2 = Nothing
        SideBLoadRatio2 = Nothing
        SideCLoadRatio2 = Nothing
        SideDLoadRatio2 = Nothing
        SideACriticalTemp2 = Nothing
        SideBCriticalTemp2 = Nothing
        SideCCriticalTemp2 = Nothing
        SideDCriticalTemp2 = Nothing

        ti_crit = Nothing
        beam_temp_crit = Nothing
        upfl_temp_crit = Nothing
        upw_temp_crit = Nothing
        low_temp_crit = Nothing
        lofl_temp_crit = Nothing
        mesh_temp_crit = Nothing
        slabtop_temp_crit = Nothing
        slabbot_temp_crit = Nothing
        beam_hot_capacity_crit = Nothing
        dis_crit = Nothing
        slab_yield_crit = Nothing
        enhancement_crit = Nothing
        slabcap = Nothing
        slabcap_crit = Nothing
        total_plate_capacity_crit = Nothing
        UF_crit = Nothing
        extra_crit = Nothing

        total_plate_capacity = Nothing

        ' The cell arrays are cleared up to UBound, so this works whatever size TFIRE_setup last
        ' gave them for a flat slab.
        For i = 0 To UBound(temp)
            temp(i) = Nothing
        Next i

        deck_type = Nothing
        deck_trug = Nothing
        deck_top = Nothing
        deck_bot = Nothing
        time_limit = Nothing

        i = 0

        j = 0

        neg = 0
        bb = Nothing

        xn = Nothing
        yn = Nothing
        ncells = Nothing
        time_theta_max = Nothing

        side = Nothing
        nv = Nothing

        zt = Nothing
        zr = Nothing
        zb = Nothing
        zl = Nothing

        total = Nothing
        ll = Nothing

        t = Nothing

        ttt = Nothing

        tttt = Nothing
        ratio = Nothing
        dtt = Nothing

        tt = Nothing
        tf4 = Nothing
        ts = Nothing
        con = Nothing

        crd = Nothing
        h = Nothing
        voidcon = Nothing

        eff = Nothing
        t2 = Nothing

        c2 = Nothing
        R = Nothing
        CS = Nothing

        For i = 0 To UBound(sy)
            sy(i) = Nothing
        Next i

        For i = 0 To UBound(opp)
            opp(i) = Nothing
        Next i

        For i = 0 To UBound(x)
            x(i) = Nothing
        Next i

        For i = 0 To UBound(xx)
            xx(i) = Nothing
        Next i

        For i = 0 To UBound(y)
            y(i) = Nothing
        Next i

        For i = 0 To UBound(yy)
            yy(i) = Nothing
        Next i

        For i = 0 To UBound(xc)
            xc(i) = Nothing
        Next i

        For i = 0 To UBound(yc)
            yc(i) = Nothing
        Next i

        For i = 0 To UBound(ww)
            ww(i) = Nothing
        Next i

        For i = 0 To UBound(dd)
            dd(i) = Nothing
        Next i

        For i = 0 To UBound(sss)
            sss(i) = Nothing
        Next i

        For i = 0 To UBound(typ)
            typ(i) = Nothing
        Next i

        For i = 0 To UBound(group)
            group(i) = Nothing
        Next i

        For i = 0 To UBound(vg)
            vg(i) = Nothing
        Next i

        For i = 0 To UBound(ftime)
            ftime(i) = Nothing
        Next i

        For i = 0 To UBound(ttfire)
            ttfire(i) = Nothing
        Next i

        For i = 0 To UBound(tc)
            tc(i) = Nothing
        Next i

        For i = 0 To UBound(hh)
            hh(i) = Nothing
        Next i

        For i = 0 To UBound(c, 1)
            For j = 0 To UBound(c, 2)
                c(i, j) = Nothing
            Next j
        Next i

        For i = 0 To UBound(a, 1)
            For j = 0 To UBound(a, 2)
                a(i, j) = Nothing
            Next j
        Next i

        For i = 0 To UBound(surfac)
            surfac(i) = Nothing
        Next i


        ' eec, rho and mst are zeroed here; Initialize and TFIRE_setup refill the entries a run
        ' reads, so an Analyse method must run before any heat step.
        For i = 0 To UBound(eec)
            eec(i) = Nothing
        Next i

        For i = 0 To UBound(sur, 1)
            For j = 0 To UBound(sur, 2)
                sur(i, j) = Nothing
            Next j
        Next i

        For i = 0 To UBound(wat)
            wat(i) = Nothing
        Next i

        For i = 0 To UBound(mass)
            mass(i) = Nothing
        Next i

        For i = 0 To UBound(rho)
            rho(i) = Nothing
        Next i

        For i = 0 To UBound(mst)
            mst(i) = Nothing
        Next i

        heating = Nothing
        fire_equ = Nothing
        fire_temp = Nothing
        fire_no = Nothing
        viewfac_top = Nothing
        viewfac_side = Nothing
        viewfac_internal = Nothing
        qf = Nothing

        qtd = Nothing

        Lc = Nothing
        Bc = Nothing
        Hc = Nothing
        Hw = Nothing
        Lw = Nothing
        window_percent = Nothing
        opfac = Nothing
        Bfac = Nothing

        tlim = Nothing
        growth_rate = Nothing

        combustion_factor = Nothing

        st = Nothing

        Lh = Nothing
        flange = Nothing

        For i = 0 To UBound(ytop)
            ytop(i) = Nothing
        Next i

        fire_comment1 = Nothing
        fire_comment2 = Nothing
        fire_file = Nothing
        rwread = Nothing
        cwread = Nothing
        btype = Nothing
        ' Stays "0" until an Analyse method names the fire; main uses it to skip the finer print
        ' interval for the standard fire.
        fire_type = "0"
        slope_fac = Nothing
        sht = Nothing
        ufmax = Nothing

        sprink = Nothing
        rhoc = Nothing
        Mb1 = Nothing
        Mb2 = Nothing
        Mpshort = Nothing
        Nbshort = Nothing
        Mplong = Nothing
        Nblong = Nothing
        Mb1Req = Nothing
        Mb2Req = Nothing
        Extwork1 = Nothing
        Intwork1 = Nothing
        Critical_load = Nothing
        Intwork2 = Nothing
        Intwork3 = Nothing
        Intw1slab = Nothing
        Intw1Beam = Nothing
        ct1 = Nothing
        ct2 = Nothing
        Wtotalbeams = Nothing
        Areab1 = Nothing
        Areab2 = Nothing
        Areab3 = Nothing
        Areab4 = Nothing
        ovrhe1 = Nothing
        ovrhe2 = Nothing
        ovrhe3 = Nothing
        ovrhe4 = Nothing
        CalculateSWT = Nothing
        LoadFile = Nothing
        LockSht = Nothing
        PassWd = ""
        FirstPass = Nothing

        For i = 0 To UBound(LoadLevel)
            LoadLevel(i) = Nothing
        Next i

        For i = 0 To UBound(BeamSize)
            BeamSize(i) = ""
        Next i

        For i = 0 To UBound(Bf)
            Bf(i) = Nothing
        Next i

        For i = 0 To UBound(Tf)
            Tf(i) = Nothing
        Next i

        For i = 0 To UBound(d_w)
            d_w(i) = Nothing
        Next i

        For i = 0 To UBound(tw)
            tw(i) = Nothing
        Next i

        For i = 0 To UBound(Avf1)
            Avf1(i) = Nothing
        Next i

        For i = 0 To UBound(Avw1)
            Avw1(i) = Nothing
        Next i

        For i = 0 To UBound(Avw2)
            Avw2(i) = Nothing
        Next i

        For i = 0 To UBound(Avf2)
            Avf2(i) = Nothing
        Next i

        For i = 0 To UBound(ksh)
            ksh(i) = Nothing
        Next i

        For i = 0 To UBound(hcb)
            hcb(i) = Nothing
        Next i

        For i = 0 To UBound(a_0)
            a_0(i) = Nothing
        Next i

        For i = 0 To UBound(eff_width)
            eff_width(i) = Nothing
        Next i

        For i = 0 To UBound(beam_width)
            beam_width(i) = Nothing
        Next i

        For i = 0 To UBound(CompoFlag)
            CompoFlag(i) = False
        Next i

        For i = 0 To UBound(EdgeFlag)
            EdgeFlag(i) = False
        Next i

        For i = 0 To UBound(sh_con)
            sh_con(i) = Nothing
        Next i

        For i = 0 To UBound(BIndex)
            BIndex(i) = Nothing
        Next i

        numbeam = Nothing
        HotBeamCompoFlag = Nothing

        For i = 0 To UBound(MRd)
            MRd(i) = Nothing
        Next i

        For i = 0 To UBound(MfiRd)
            MfiRd(i) = Nothing
        Next i

        For i = 0 To UBound(LR)
            LR(i) = Nothing
        Next i

        For i = 0 To UBound(Theta_a)
            Theta_a(i) = Nothing
        Next i

        For i = 0 To UBound(Theta_f1)
            Theta_f1(i) = Nothing
        Next i

        For i = 0 To UBound(Theta_w1)
            Theta_w1(i) = Nothing
        Next i

        For i = 0 To UBound(Theta_w2)
            Theta_w2(i) = Nothing
        Next i

        For i = 0 To UBound(Theta_f2)
            Theta_f2(i) = Nothing
        Next i

        For i = 0 To UBound(Theta_crit)
            Theta_crit(i) = Nothing
        Next i

        Mb1_Reqd = Nothing
        Mb2_Reqd = Nothing

        For i = 0 To UBound(opmm)
            opmm(i) = Nothing
        Next i

        For i = 0 To UBound(pycold)
            pycold(i) = Nothing
        Next i

        For i = 0 To UBound(Theta)
            Theta(i) = Nothing
        Next i

        For i = 0 To UBound(opyyy)
            opyyy(i) = Nothing
        Next i

        For i = 0 To UBound(opwe)
            opwe(i) = Nothing
        Next i

        For i = 0 To UBound(opde)
            opde(i) = Nothing
        Next i

        For i = 0 To UBound(mat)
            mat(i) = Nothing
        Next i

        For i = 0 To UBound(py)
            py(i) = Nothing
        Next i

        For i = 0 To UBound(YYm)
            YYm(i) = Nothing
        Next i

        For i = 0 To UBound(wwm)
            wwm(i) = Nothing
        Next i

        For i = 0 To UBound(ddm)
            ddm(i) = Nothing
        Next i

        For i = 0 To UBound(wm)
            wm(i) = Nothing
        Next i

        For i = 0 To UBound(dm)
            dm(i) = Nothing
        Next i

        For i = 0 To UBound(Ym)
            Ym(i) = Nothing
        Next i

        For i = 0 To UBound(ycm)
            ycm(i) = Nothing
        Next i

        For i = 0 To UBound(arm)
            arm(i) = Nothing
        Next i

        For i = 0 To UBound(pm)
            pm(i) = Nothing
        Next i

        ' A new CGBClass drops every membrane value from the previous analysis.
        cgb = New CGBClass

        ' Same re-creation of the result arrays as Initialize, so results can be stored right
        ' after Clear.
        Count = 0
        Count2 = 0
        ReDim TimeIntervals(30)
        ReDim beam_temps(30)
        ReDim mesh_temps(30)
        ReDim upfl_temps(30)
        ReDim upw_temps(30)
        ReDim low_temps(30)
        ReDim lofl_temps(30)
        ReDim slabtop_temps(30)
        ReDim slabbot_temps(30)
        ReDim beam_hot_capacities(30)
        ReDim cgb_ws(30)
        ReDim slab_yields(30)
        ReDim enhancements(30)
        ReDim slabcaps(30)
        ReDim total_plate_capacities(30)
        ReDim ufs(30)
        ReDim fire_temps(30)
        ReDim TimeIntervals2(30)
        ReDim beam_temps2(30)
        ReDim mesh_temps2(30)
        ReDim upfl_temps2(30)
        ReDim upw_temps2(30)
        ReDim low_temps2(30)
        ReDim lofl_temps2(30)
        ReDim slabtop_temps2(30)
        ReDim slabbot_temps2(30)
        ReDim beam_hot_capacities2(30)
        ReDim cgb_ws2(30)
        ReDim slab_yields2(30)
        ReDim enhancements2(30)
        ReDim slabcaps2(30)
        ReDim total_plate_capacities2(30)
        ReDim ufs2(30)
        ReDim fire_temps2(30)

    End Sub

#End Region

#Region "ERASE OUTPUT ARRAYS MODULE"

    ''' <summary>
    ''' Releases the result arrays. main stores into them without creating them, so Initialize or
    ''' Clear must re-create them before the next run.
    ''' </summary>
    Sub EraseOutputArrays()

        TimeIntervals = Nothing
        beam_temps = Nothing
        upfl_temps = Nothing
        upw_temps = Nothing
        low_temps = Nothing
        lofl_temps = Nothing
        mesh_temps = Nothing
        slabtop_temps = Nothing
        slabbot_temps = Nothing
        beam_hot_capacities = Nothing
        cgb_ws = Nothing
        slab_yields = Nothing
        enhancements = Nothing
        slabcaps = Nothing
        total_plate_capacities = Nothing
        ufs = Nothing
        TimeIntervals2 = Nothing
        beam_temps2 = Nothing
        upfl_temps2 = Nothing
        upw_temps2 = Nothing
        low_temps2 = Nothing
        lofl_temps2 = Nothing
        mesh_temps2 = Nothing
        slabtop_temps2 = Nothing
        slabbot_temps2 = Nothing
        beam_hot_capacities2 = Nothing
        cgb_ws2 = Nothing
        slab_yields2 = Nothing
        enhancements2 = Nothing
        slabcaps2 = Nothing
        total_plate_capacities2 = Nothing
        ufs2 = Nothing

    End Sub

#End Region

#Region "FIRE MODULES"

    ''' <summary>
    ''' heating 1 makes TF_main use the standard fire curve with convection coefficient 25; the run
    ''' length is time_limit as set by the caller.
    ''' </summary>
    Public Sub AnalyseISOFire()
        Initialize()
        fire_type = "ISO"
        heating = 1
        main()
    End Sub

    ''' <summary>
    ''' heating 2 makes TF_main interpolate the UDFD points with convection coefficient 35, so
    ''' UDFD_Time_Step, UDFD_Theta and UDFD_Count must be filled first.
    ''' </summary>
    Public Sub AnalyseUDF()
        Initialize()
        fire_type = "UDF"
        heating = 2
        main()
    End Sub

    ''' <summary>
    ''' Parametric fire: the opening factor and the fire load per unit total area feed ParaFire,
    ''' which reads them again at the start of each run.
    ''' </summary>
    Public Sub AnalyseUsingParametricFire()
        Initialize()
        fire_type = "Parametric"
        ' Initialize has just set tlim in minutes from the growth rate; here it becomes hours, for
        ' example 20 becomes 0.333.
        tlim = tlim / 60
        ' Calculate Opening Factor m(1/2).
        Dim A_TOT, A_WALLS_AND_CEILING, A_FLOOR As Double
        ' Example: Lc 10, Bc 5, Hc 3 give walls and ceiling 90, floor 50 and total area 100 + 90 =
        ' 190; a 10 by 2 window 50% open gives 10 m² and opfac = 10·1.414/190 = 0.0744.
        A_WALLS_AND_CEILING = 2.0 * (Lc + Bc) * Hc
        A_FLOOR = Lc * Bc
        A_TOT = 2.0 * Lc * Bc + A_WALLS_AND_CEILING
        Dim A_WINDOW As Double
        A_WINDOW = Lw * Hw * window_percent / 100
        opfac = A_WINDOW * (Hw ^ 0.5) / A_TOT
        ' Fire load per total area: qf 500 over a 50 m² floor gives 500·50/190 = 131.6, then
        ' scaled by combustion_factor.
        qtd = qf * A_FLOOR / A_TOT
        qtd = qtd * combustion_factor
        ' heating 4 routes TF_main to ParaFire, which at time zero works out its constants from
        ' opfac, qtd, Bfac and tlim and replaces time_limit.
        heating = 4
        main()
    End Sub

    ''' <summary>
    ''' Runs the analysis for one or two mesh orientations. Each pass builds the cell grid, steps
    ''' the slab and beam temperatures forward, and at each print time stores temperatures,
    ''' capacities and utilisation; after each pass it copies the edge beam results into the Side
    ''' fields. The instability exception from TF_main passes out to the caller.
    ''' </summary>
    Sub main()
        Counter = 0
        Dim m As Double
        Dim BRESLAB_output_width As Double
        Dim t_cb_0 As Double = 1000000.0 'time from which the web post contribution is lost

        Dim ntr_tr, ntr_lr, ntr_lw, ntr_ue As Double
        ' Cells read for slab top and bottom temperatures. For the decks the first two are the
        ' first and last cells of the top row (xn·yn − xn + 1 and xn·yn: 183 and 195 for 13 by 15,
        ' 113 and 120 for 8 by 15), ntr_lw is the bottom-left cell and ntr_ue the cell above it.
        If deck_depth > 0 Then
            If deck_type = DECK_TYPE_ENUM.Trapezoidal Then
                ntr_tr = 183
                ntr_lr = 195

                ntr_lw = 1
                ntr_ue = 14
            Else
                ntr_tr = 113
                ntr_lr = 120

                ntr_lw = 1
                ntr_ue = 9
            End If
        Else
            ' Flat slab: with deck_trug 300 and slab_depth 120 there are 75 columns and 30 rows,
            ' so ntr_ue = 75 (bottom-right), ntr_lr = 2250 and ntr_tr = 2176, the ends of the top
            ' row.
            ntr_lw = 1
            ntr_ue = CInt(deck_trug / 4)
            ntr_lr = CInt(slab_depth / 4) * ntr_ue
            ntr_tr = ntr_lr - ntr_ue + 1
        End If

        ' The internal beam is always treated as composite and not as an edge beam.
        CompoFlag(5) = True
        EdgeFlag(5) = False

        fc = fck * conc_fac / gammaM_conc_hot
        fcd = fck * conc_fac / gammaM_conc_cold
        swt = slab_weight
        factored_cold = lead_var_act * cold_imp_fac + _
                        (cold_perm + swt) * cold_perm_fac + _
                        othr_var_act * cold_imp_fac * cold_var_act_fac_0

        ' Fire combination. Example: lead 3 with factor 0.5, no other action, permanent 1 plus
        ' slab weight 2.5 give 1.5 + 3.5 = 5.0.
        factored_hot = lead_var_act * lead_var_fac + _
                       othr_var_act * othr_var_fac + _
                       (cold_perm + swt) * hot_perm_fac

        Unfactored = lead_var_act + _
                     othr_var_act + _
                     (cold_perm + swt)

        Dim k As Double
        ' Example: factored_hot 5 and span1 9 give k = 5·9·1.4 = 63, which is subtracted from each
        ' beam's perimeter share to give extra.
        k = factored_hot * span1 * 2.8 / 2.0

        ' Cold resistances of all five beams are needed first: CritTemperature divides by MRd.
        ColdCapacity()

        rw5 = 0.0 ' not used
        'a test to determine the number of loops required for the BRE analysis
        Dim NUMBER_OF_STIMES As Integer

        ' Equal mesh areas make a second pass pointless, since swapping the directions changes
        ' nothing.
        If mesh_area_max = mesh_area_min Then
            NUMBER_OF_STIMES = 0
        Else
            NUMBER_OF_STIMES = 1
        End If
        Count = 0
        Count2 = 0

        Dim flat_slab As Boolean
        Dim dt As Double
        Dim print_interval As Double


        For it As Integer = 0 To NUMBER_OF_STIMES
            flat_slab = False
            If deck_depth = 0 Then flat_slab = True
            TFIRE_setup()
            'Now set deck_depth to zero temporarily after calling TFIRE setup if it was zero
            'This is to allow for using the parameters as was previously used before TFIRE_setup is called
            If flat_slab Then deck_depth = 0
            ' Geometry needs ytop and yn from TFIRE_setup to find the mesh layer, and it picks the
            ' bar direction for this pass.
            Geometry(it)


            ufmax = 0

            ' Time runs in seconds from zero; the fire starts at 293 K and the beam parts at 20
            ' °C.
            dt = 150 / 60
            ttt = 0

            tim = 0
            tprint = 0
            fire_temp = 293
            beam_temp = 20
            upfl_temp = 20
            upw_temp = 20
            low_temp = 20
            lofl_temp = 20


            ' Cellular beam pre-run: heats the beam until both the bottom flange and the lower web
            ' reach 600 degrees, and keeps that time in t_cb_0 (seconds). The loop ends on that
            ' condition, at the step where the run itself ends (t_cb_0 then keeps its default,
            ' beyond the run), or on the instability exception from TF_main. Everything is then
            ' reset and TFIRE_setup is called again, because Htrans puts every cell back to 20
            ' degrees.
            If a_0(5) > 0 Then
                Do
                    TF_main(tim, dt, neg)
                    beamtemp(dt)
                    If Theta_f1(5) >= 600 And Theta_w1(5) >= 600 Then
                        t_cb_0 = tim
                        Exit Do
                    End If
                    If tim / 60 >= time_limit Then Exit Do
                    dt = dt + 0.002
                    If tim / 60 > time_theta_max Then dt = 0.6
                    tim = tim + dt
                Loop
                ufmax = 0

                dt = 150 / 60
                ttt = 0

                tim = 0
                tprint = 0
                fire_temp = 293
                beam_temp = 20
                upfl_temp = 20
                upw_temp = 20
                low_temp = 20
                lofl_temp = 20
                Counter = 0
                TFIRE_setup()

            End If

            Do
                TF_main(tim, dt, neg)
                beamtemp(dt)

                ' tprint is the next print time in minutes; between print times only the heat
                ' steps run.
                If tim / 60 >= tprint Then
                    ' If it's time to process the results:
                    ttt = tim / 60
                    ' Top temperature is the mean of the two top-row cells chosen above.
                    slabtop_temp = (temp(ntr_tr) + temp(ntr_lr)) / 2.0
                    ' y(1) and y(2) are in metres here. Example for the trapezoidal deck with hy
                    ' 7.25 mm: 0.5·0.008/0.00925 = 0.432, so the result is T1 + 0.432·(T14 − T1).
                    slabbot_temp = temp(ntr_lw) + 0.5 * (temp(ntr_ue) - temp(ntr_lw)) * (0.01 - y(1)) / (y(1) + y(2))

                    Dim temp1, temp2, temp3, temp4, temp5, temp6 As Double

                    ' Both pairs restart at zero, so a mesh row not found by the scan yields 0 for
                    ' that side.
                    temp1 = 0
                    temp2 = 0
                    temp3 = 0

                    temp4 = 0
                    temp5 = 0
                    temp6 = 0

                    '# Calculating mesh temperatures
                    For i = 1 To ncells - 1

                        'Mesh temperature is interpolated between the layers above and below the mesh axis
                        If yy(i) = ytop(layer) Then
                            temp1 = temp(i)
                            temp2 = temp(i + 1)
                            temp3 = Max(temp1, temp2)
                        End If
                        If yy(i) = ytop(layer + 1) Then
                            temp4 = temp(i)
                            temp5 = temp(i + 1)
                            temp6 = Max(temp4, temp5)
                        End If
                    Next
                    ' Each matching cell overwrites the pair, so temp3 and temp6 come from the
                    ' last matching cell of each row and the cell after it. With mesh_temp_fac
                    ' 0.316 the mesh is 31.6% of the way from the lower row value toward the upper
                    ' one.
                    mesh_temp = temp3 + mesh_temp_fac * (temp6 - temp3)

                    ' BRE fills slabcap, total_plate_capacity and BRESLAB_output_width, which here
                    ' receives the internal beam line load MfiRd(5)·8/span1.
                    BRE(m, slabcap, total_plate_capacity, BRESLAB_output_width, t_cb_0)

                    ' ufmax is raised only after BRE returns, so the RectFailure gate inside
                    ' Capacity compares with the highest utilisation of earlier print times.
                    uf = factored_hot / total_plate_capacity
                    If uf > ufmax Then
                        ufmax = uf
                    End If

                    ' Example: 5·9·6 = 270 kN on the panel; with MfiRd(5) 200 the beam carries
                    ' 1600/9 = 177.8, leaving 92.2.
                    total = factored_hot * span1 * span2
                    Dim Remainder As Double
                    Remainder = total - BRESLAB_output_width

                    If Remainder < 0 Then
                        Remainder = 0
                    End If

                    ' The remainder is shared by perimeter length: 92.2·9/30 = 27.7 kN, and minus
                    ' k = 63 this is negative, so extra becomes 0.
                    Dim Load_Per_Beam As Double = Remainder * span1 / (2 * span1 + 2 * span2)
                    extra = Load_Per_Beam - k

                    If extra < 0 Then extra = 0

                    ' Pass 0 fills the plain arrays, pass 1 the arrays ending in 2.
                    If it = 0 Then
                        Count = Count + 1
                        If Count > 30 Then  'redim the arrays to hold more values
                            ReDim Preserve TimeIntervals(Count)
                            ReDim Preserve beam_temps(Count)
                            ReDim Preserve mesh_temps(Count)
                            ReDim Preserve upfl_temps(Count)
                            ReDim Preserve upw_temps(Count)
                            ReDim Preserve low_temps(Count)
                            ReDim Preserve lofl_temps(Count)
                            ReDim Preserve slabtop_temps(Count)
                            ReDim Preserve slabbot_temps(Count)
                            ReDim Preserve beam_hot_capacities(Count)
                            ReDim Preserve cgb_ws(Count)
                            ReDim Preserve slab_yields(Count)
                            ReDim Preserve enhancements(Count)
                            ReDim Preserve slabcaps(Count)
                            ReDim Preserve total_plate_capacities(Count)
                            ReDim Preserve ufs(Count)
                            ReDim Preserve fire_temps(Count)
                        End If
                        TimeIntervals(Count) = tim / 60
                        beam_temps(Count) = beam_temp
                        upfl_temps(Count) = upfl_temp
                        upw_temps(Count) = upw_temp
                        low_temps(Count) = low_temp
                        lofl_temps(Count) = lofl_temp
                        mesh_temps(Count) = mesh_temp
                        slabtop_temps(Count) = slabtop_temp
                        slabbot_temps(Count) = slabbot_temp
                        beam_hot_capacities(Count) = beam_hot_capacity
                        cgb_ws(Count) = cgb.w
                        slab_yields(Count) = slab_yield
                        enhancements(Count) = enhancement
                        slabcaps(Count) = slabcap
                        total_plate_capacities(Count) = total_plate_capacity
                        ufs(Count) = uf
                        ' fire_temp is in kelvin; subtracting 273 stores °C.
                        fire_temps(Count) = fire_temp - 273
                    Else
                        Count2 = Count2 + 1
                        If Count2 > 30 Then 'redim the arrays to hold more values
                            ReDim Preserve TimeIntervals2(Count2)
                            ReDim Preserve beam_temps2(Count2)
                            ReDim Preserve mesh_temps2(Count2)
                            ReDim Preserve upfl_temps2(Count2)
                            ReDim Preserve upw_temps2(Count2)
                            ReDim Preserve low_temps2(Count2)
                            ReDim Preserve lofl_temps2(Count2)
                            ReDim Preserve slabtop_temps2(Count2)
                            ReDim Preserve slabbot_temps2(Count2)
                            ReDim Preserve beam_hot_capacities2(Count2)
                            ReDim Preserve cgb_ws2(Count2)
                            ReDim Preserve slab_yields2(Count2)
                            ReDim Preserve enhancements2(Count2)
                            ReDim Preserve slabcaps2(Count2)
                            ReDim Preserve total_plate_capacities2(Count2)
                            ReDim Preserve ufs2(Count2)
                            ReDim Preserve fire_temps2(Count2)
                        End If
                        TimeIntervals2(Count2) = tim / 60
                        beam_temps2(Count2) = beam_temp
                        upfl_temps2(Count2) = upfl_temp
                        upw_temps2(Count2) = upw_temp
                        low_temps2(Count2) = low_temp
                        lofl_temps2(Count2) = lofl_temp
                        mesh_temps2(Count2) = mesh_temp
                        slabtop_temps2(Count2) = slabtop_temp
                        slabbot_temps2(Count2) = slabbot_temp
                        beam_hot_capacities2(Count2) = beam_hot_capacity
                        cgb_ws2(Count2) = cgb.w
                        slab_yields2(Count2) = slab_yield
                        enhancements2(Count2) = enhancement
                        slabcaps2(Count2) = slabcap
                        total_plate_capacities2(Count2) = total_plate_capacity
                        ufs2(Count2) = uf
                        fire_temps2(Count2) = fire_temp - 273
                    End If

                    ' The run ends right after the print step at time_limit has been stored.
                    If tprint = time_limit Then Exit Do

                    ' Print spacing in minutes: time_limit 60 gives Int(6) capped to 5, 8 gives 0
                    ' raised to 1, and 120 or more gives 10.
                    print_interval = Int((time_limit) / 10)
                    If print_interval < 1 Then print_interval = 1
                    If print_interval > 5 Then print_interval = 5
                    If time_limit >= 120 Then print_interval = 10
                    'refine the output interval when the utilisation is close to one
                    If (uf > 0.985 And uf < 1.015) And fire_type <> "ISO" Then
                        print_interval = 1
                    End If

                    tprint = tprint + print_interval
                    ' Capping at time_limit makes the last print time match time_limit exactly,
                    ' which the exit test above needs.
                    If tprint >= time_limit Then tprint = time_limit

                End If

                ' The step grows by 0.002 s, but with time_theta_max at the zero Clear leaves,
                ' every step from the third on is 0.6 s.
                dt = dt + 0.002
                If tim / 60 > time_theta_max Then dt = 0.6
                tim = tim + dt

            Loop

            ' Runs BRE again at the state of the last print step, so Mb1_Reqd, Mb2_Reqd, LR and
            ' Theta_crit are current when copied below.
            BRE(m, slabcap, total_plate_capacity, BRESLAB_output_width, t_cb_0)

            If it = 0 Then
                ' The first pass fills both result sets, so a run with a single pass reports the
                ' same values in both.
                Mb1_Reqd_1 = Mb1_Reqd
                Mb2_Reqd_1 = Mb2_Reqd
                Mb1_Reqd_2 = Mb1_Reqd
                Mb2_Reqd_2 = Mb2_Reqd

                SideALoadRatio = LR(1)
                SideBLoadRatio = LR(2)
                SideCLoadRatio = LR(3)
                SideDLoadRatio = LR(4)

                SideACriticalTemp = Theta_crit(1)
                SideBCriticalTemp = Theta_crit(2)
                SideCCriticalTemp = Theta_crit(3)
                SideDCriticalTemp = Theta_crit(4)

                SideALoadRatio2 = LR(1)
                SideBLoadRatio2 = LR(2)
                SideCLoadRatio2 = LR(3)
                SideDLoadRatio2 = LR(4)

                SideACriticalTemp2 = Theta_crit(1)
                SideBCriticalTemp2 = Theta_crit(2)
                SideCCriticalTemp2 = Theta_crit(3)
                SideDCriticalTemp2 = Theta_crit(4)

            Else
                Mb1_Reqd_2 = Mb1_Reqd
                Mb2_Reqd_2 = Mb2_Reqd

                SideALoadRatio2 = LR(1)
                SideBLoadRatio2 = LR(2)
                SideCLoadRatio2 = LR(3)
                SideDLoadRatio2 = LR(4)

                SideACriticalTemp2 = Theta_crit(1)
                SideBCriticalTemp2 = Theta_crit(2)
                SideCCriticalTemp2 = Theta_crit(3)
                SideDCriticalTemp2 = Theta_crit(4)

            End If
        Next 'it
    End Sub

#End Region

#Region "TFIRE"

    ''' <summary>
    ''' Builds the cell grid for one pass: column widths and row heights in mm, material codes, cell
    ''' sizes, neighbours, and starting temperatures, masses and water. Cells are numbered row by
    ''' row from the bottom, k = (row − 1)·xn + column, with row yn on top. main calls it at the
    ''' start of each pass and again after the cellular pre-run.
    ''' </summary>
    Sub TFIRE_setup()
        ' Setup fire
        opp(1) = 3
        opp(2) = 4
        opp(3) = 1
        opp(4) = 2
        st = 0.0000000567 ' Stefan-Boltzmann constant
        Lh = 2.755555E+6

        ' These replace the density and moisture set by Initialize; Htrans reads these values.
        rho(1) = 7850
        mst(1) = 0.0
        rho(2) = 2300
        mst(2) = 4
        rho(7) = 1850
        mst(7) = 4.0

        Dim y5 As Double
        Dim wx, wtop, hy As Double

        Dim n, nm, nmp As Integer

        ' Setup deck
        If deck_depth > 0 Then
            Select Case deck_type
                Case DECK_TYPE_ENUM.Trapezoidal
                    xn = 13
                    yn = 15
                    x(1) = deck_bot - 20
                    x(2) = 10
                    ' Example: deck_trug 300, deck_bot 120, deck_top 100 give wx = 80/16 = 5 mm
                    ' for the eight sloping-web columns and wtop = (100 − 20)/3 = 26.7 mm.
                    wx = (deck_trug - deck_bot - deck_top) / 16
                    x(3) = wx
                    x(4) = wx
                    x(5) = wx
                    x(6) = wx
                    x(7) = wx
                    x(8) = wx
                    x(9) = wx
                    x(10) = wx
                    x(11) = 10
                    wtop = (deck_top - 2 * x(11)) / 3
                    x(12) = wtop
                    x(13) = wtop
                    'vertical deck setup
                    hy = (deck_depth - 2) / 8
                    y(1) = 2
                    y(2) = hy
                    y(3) = hy
                    y(4) = hy
                    y(5) = hy
                    y(6) = hy
                    y(7) = hy
                    y(8) = hy
                    y(9) = hy
                    y(10) = 2
                    y(11) = 8
                    y5 = slab_depth - deck_depth
                    y(12) = (y5 - y(10) - y(11)) / 3
                    y(13) = 2 * y(12) - 12
                    y(14) = 10
                    y(15) = 2
                    ' Example: wx 5 and hy 7.25 give √77.6/12.25 = 0.719; TF_main multiplies fire
                    ' heat on -10 and -12 sides by it.
                    slope_fac = Sqrt(wx ^ 2 + hy ^ 2) / (wx + hy)
                    Dim Subtended_Angle_In_Radians As Double
                    ' Example: 60/180·2 = 0.667, atan gives 0.588 rad, and 1.176/3.14 = 0.375 is
                    ' the weight on the -11 top sides.
                    Subtended_Angle_In_Radians = 2.0 * Atan(deck_depth / (deck_trug - deck_bot) * 2.0)
                    viewfac_top = Subtended_Angle_In_Radians / 3.14
                    viewfac_side = 0.5

                    ' code material 22 temporarily
                    If conctype = CONCRETE_TYPE_ENUM.NW Then
                        ' Material number 2 or 7 selects density, moisture, emissivity,
                        ' conductivity and specific heat in the other routines.
                        typ(22) = 2
                    Else
                        typ(22) = 7
                    End If
                    'assign material codes
                    typ(99) = -10
                    typ(88) = -11
                Case DECK_TYPE_ENUM.Re_entrant
                    ' Example: deck_trug 200, deck_top 40, deck_bot 180 give x(2) = 40, wx = 1.8
                    ' and x(8) = 11, so the eight widths add up to 100, deck_trug / 2.
                    xn = 8
                    yn = 15
                    x(1) = 40
                    x(2) = (deck_trug - deck_top) / 2 - x(1)
                    wx = (deck_bot - deck_trug + deck_top - 2) / 2 / 5
                    x(3) = wx
                    x(4) = wx
                    x(5) = wx
                    x(6) = wx
                    x(7) = wx
                    x(8) = deck_trug / 2 - x(1) - x(2) - x(3) - x(4) - x(5) - x(6) - x(7)
                    'vertical deck setup
                    hy = (deck_depth - 2) / 5
                    ' The six bottom rows add up to deck_depth (2 + 5·hy) and the nine above to
                    ' the topping (2 + 8 + 5·y5 + 10 + 2).
                    y(1) = 2
                    y(2) = hy
                    y(3) = hy
                    y(4) = hy
                    y(5) = hy
                    y(6) = hy
                    y(7) = 2
                    y(8) = 8
                    y(14) = 10
                    y(15) = 2
                    y5 = (slab_depth - deck_depth - y(7) - y(8) - y(14) - y(15)) / 5
                    y(9) = y5
                    y(10) = y5
                    y(11) = y5
                    y(12) = y5
                    y(13) = y5
                    slope_fac = Sqrt(wx ^ 2 + hy ^ 2) / (wx + hy)
                    viewfac_internal = 0.3

                    ' code material 22 temporarily
                    If conctype = CONCRETE_TYPE_ENUM.NW Then
                        typ(22) = 2
                    Else
                        typ(22) = 7
                    End If
                    'assign material codes
                    typ(77) = -12
            End Select
        Else
            ' Integer assignment rounds deck_trug/4 and slab_depth/4; example 300 and 120 give 75
            ' by 30 = 2250 cells, more than the fixed arrays hold, so every cell array is resized
            ' to xn·yn.
            xn = deck_trug / 4.0 ' for non-composite
            yn = slab_depth / 4
            ReDim x(xn)
            ReDim y(yn)
            ReDim xx(xn * yn)
            ReDim yy(xn * yn)
            ReDim xc(xn * yn)
            ReDim yc(xn * yn)
            ReDim dd(xn * yn)
            ReDim ww(xn * yn)
            ReDim sss(xn * yn)
            ReDim tc(xn * yn)
            ReDim hh(xn * yn)
            ReDim surfac(xn * yn)
            ReDim wat(xn * yn)
            ReDim mass(xn * yn)
            ReDim typ(xn * yn)
            ReDim temp(xn * yn)
            For i = yn To 1 Step -1
                For j = 1 To xn
                    x(j) = 0.0
                    y(i) = 0.0
                    xx((i - 1) * xn + j) = 0.0
                    yy((i - 1) * xn + j) = 0.0
                    xc((i - 1) * xn + j) = 0.0
                    yc((i - 1) * xn + j) = 0.0
                    dd((i - 1) * xn + j) = 0.0
                    typ((i - 1) * xn + j) = 0
                    ww((i - 1) * xn + j) = 0.0
                    sss((i - 1) * xn + j) = 0
                    tc((i - 1) * xn + j) = 0.0
                    hh((i - 1) * xn + j) = 0.0
                    surfac((i - 1) * xn + j) = 0.0
                    wat((i - 1) * xn + j) = 0.0
                    mass((i - 1) * xn + j) = 0.0
                    temp((i - 1) * xn + j) = 0.0
                Next j
            Next i
            ReDim sur(xn * yn, 4)
            For i = 0 To UBound(sur, 1)
                For j = 0 To UBound(sur, 2)
                    sur(i, j) = 0
                Next j
            Next i
            ReDim a(xn * yn, 4)
            For i = 0 To UBound(a, 1)
                For j = 0 To UBound(a, 2)
                    a(i, j) = 0
                Next j
            Next i
            ReDim c(xn * yn, 4)
            For i = 0 To UBound(c, 1)
                For j = 0 To UBound(c, 2)
                    c(i, j) = 0.0
                Next j
            Next i
            ' Equal column widths across the strip, about 4 mm each.
            For n = 1 To xn
                x(n) = deck_trug / xn
            Next
            ' Rows grow thicker upward and add up to slab_depth. Example: yn 30, nm = 435 and (120
            ' − 60)/435 = 0.138 mm, so y(30) = 2 + 29·0.138 = 6.0 and the total is 60 + 60 = 120.
            y(1) = 2
            nm = 0
            For nmp = 1 To yn - 1
                nm = nm + nmp
            Next
            For n = 2 To yn
                y(n) = y(1) + (n - 1) * (slab_depth - yn * y(1)) / nm
            Next

            'code material 22 temporarily
            If conctype = CONCRETE_TYPE_ENUM.NW Then
                typ(22) = 2
            Else
                typ(22) = 7
            End If
        End If

        ' Example for the trapezoidal rows: y(15) = 2 gives 1, then 1 + 1 + 5 = 7 and 7 + 5 + 14 =
        ' 26 mm. This runs before y is turned into metres, so ytop stays in mm.
        ytop(yn) = y(yn) / 2.0
        For i = yn - 1 To 1 Step -1
            ytop(i) = ytop(i + 1) + y(i + 1) / 2.0 + y(i) / 2.0
        Next i
        ' Codes Gen writes for missing neighbours: top -1 (ambient), right and left 0 (no
        ' exchange), bottom -9 (fire).
        zt = -1
        zr = 0
        zb = -9
        zl = 0
        ' Widths and heights go to metres, so conduction, fluxes and cell masses are per metre of
        ' slab length.
        For i = 1 To yn
            y(i) = y(i) / 1000.0
        Next i

        If deck_depth > 0 Then
            For i = 1 To yn
                x(i) = x(i) / 1000.0
            Next i
        Else
            For i = 1 To xn
                x(i) = x(i) / 1000.0
            Next i
        End If

        ' Read cell details
        read_cell_details()

        ' Enter cell dimensions
        Cell_dims()

        ' Make matrix giving neighbors of cell
        Gen()

        ' Calculate heights
        Htrans()

    End Sub

#Region "read_cell_details"

    ''' <summary>
    ''' Gives each cell its material code: from the deck table in table order, top row first, or 22
    ''' everywhere for a flat slab. What a code does comes from typ, which TFIRE_setup fills for 22,
    ''' 77, 88 and 99; the list below describes the values.
    ''' </summary>
    Sub read_cell_details()
        'materials must be coded as follows
        '10           "Concrete composite with steel flange"
        '11           "Concrete composite with steel web"
        '12           "W.F. steel cross section"
        '13           "visible steel T - concrete composite with steel flange"
        '14           "concrete in deck rib"
        '15           "Normal weight concrete"
        '16           "light weight concrete"
        '17           "steel"
        '18           "dove shape side"
        '19           "conc composite with steel flange and small concrete area 100 mm above bottom"
        '20           "conc composite with steel flange and small concrete area 200 mm above bottom"
        '22           "concrete slab"
        '88           side with constant convection coefficient
        '99           side with fire
        'blank and 1 to 9          conducting only
        '0                        insulating material
        '-1                      radiating surface  -
        '-9                      non radiating surface
        '-10        side with composite fraction of constant and fire convection coefficients
        '-11        top with composite fraction of constant and fire convection coefficients

        Dim seq As Integer
        Dim k As Integer

        'initialize
        seq = 0
        For i = yn To 1 Step -1
            For j = 1 To xn
                ' Example with 13 columns: the top-left cell of 15 rows is k = 14·13 + 1 = 183 and
                ' takes the first table entry.
                k = (i - 1) * xn + j
                If deck_depth > 0 Then
                    If deck_type = DECK_TYPE_ENUM.Trapezoidal Then
                        sss(k) = TrapMaterialCodes(seq)
                    Else
                        sss(k) = DoveMaterialCodes(seq)
                    End If
                Else
                    sss(k) = 22
                End If
                seq = seq + 1
                'define view factors
                sur(k, 1) = 0
                sur(k, 2) = 0
                sur(k, 3) = 0
                sur(k, 4) = 0
            Next j
        Next i

    End Sub

#End Region

    ''' <summary>
    ''' Gives each cell its column width and row height in metres and its row depth from ytop in mm.
    ''' </summary>
    Sub Cell_dims()
        'Enter cell dimensions

        Dim k As Integer
        For i = yn To 1 Step -1
            For j = 1 To xn
                k = (i - 1) * xn + j
                ww(k) = x(j)
                dd(k) = y(i)
                yy(k) = ytop(i)
            Next j
        Next i
    End Sub

    Sub Gen()
        'Make matrix giving neighbors of cell
        ' generates a(i,j)(4) matrix
        'working matrices are
        'opp         giving index reversal for opposite sides
        'xc, yc     giving coordinates of cell centers

        ' calculate x-coordinates of cell centers
        For i = 1 To xn
            ' xc(i) is the left edge of column i, summed from zero, and yc(i) the depth from the
            ' slab top to the upper edge of row i.
            If i = 1 Then
                xc(i) = 0
            Else
                xc(i) = xc(i - 1) + x(i - 1)
            End If
        Next i

        Dim ch, tch As Double
        ch = 0.0  ' calculations of y-coordinates of cell centers
        For i = 1 To yn
            ch = ch + y(i)
        Next i
        tch = ch
        For i = 1 To yn
            tch = tch - y(i)
            yc(i) = tch
        Next i

        ' locate neighbours
        ncells = 0
        ' Example with 13 by 15: cell 1 gets neighbours 14, 2, -9, 0; cell 195 gets -1, 0, 182,
        ' 194.
        For i = 1 To yn
            For j = 1 To xn
                ncells = ncells + 1
                If i = yn Then
                    a(ncells, 1) = zt
                Else
                    a(ncells, 1) = ncells + xn
                End If
                If j = xn Then
                    a(ncells, 2) = zr
                Else
                    a(ncells, 2) = ncells + 1
                End If
                If i = 1 Then
                    a(ncells, 3) = zb
                Else
                    a(ncells, 3) = ncells - xn
                End If
                If j = 1 Then
                    a(ncells, 4) = zl
                Else
                    a(ncells, 4) = ncells - 1
                End If
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Prepares each conducting cell: starting temperature 20 °C, conduction geometry, mass per
    ''' metre and water by depth. Cells of negative typ keep their values. It also halves the width
    ''' of cells with no left or right neighbour after mass and geometry are set.
    ''' </summary>
    Sub Htrans()
        Dim i, k As Integer
        For i = 1 To ncells
            If typ(sss(i)) > 0 Then
                temp(i) = 20.0
                k = typ(sss(i))
                ' Example: ww 0.005 and dd 0.00725 m give c(i,1) = 0.725 and c(i,2) = 0.345.
                c(i, 1) = 1.0 / (ww(i) * 2 / dd(i))
                c(i, 2) = 1.0 / (dd(i) * 2 / ww(i))
                c(i, 3) = ww(i)
                c(i, 4) = dd(i)
                ' Example: 0.005·0.00725·2300 = 0.0834 kg per metre for normal-weight concrete.
                mass(i) = ww(i) * dd(i) * rho(k)
                Dim w As Double
                ' Water fraction grows with depth from the top, never below half of mst. Example
                ' with mst 4 and slab 130: at 26 mm 0.04·0.2 = 0.008 is raised to 0.02; at 120 mm
                ' it is 0.037.
                w = mst(k) / 100.0 * yy(i) / slab_depth
                If w < mst(k) / 200.0 Then w = mst(k) / 200.0
                wat(i) = mass(i) * w
            End If
            ' A zero neighbour on the left or right halves the stored width; TF_main separately
            ' doubles the heat through the side opposite a zero neighbour.
            If a(i, 2) = 0 Or a(i, 4) = 0 Then
                ww(i) = ww(i) / 2
                If a(i, 4) = 0 Then xx(i) = xx(i) + ww(i)
            End If
            If a(i, 1) = 0 Or a(i, 3) = 0 Then
                dd(i) = dd(i) / 2.0
                If a(i, 1) = 0 Then yy(i) = yy(i) + dd(i)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Orders the spans so cgb.L1 is the longer one, chooses the bar areas for this pass and finds
    ''' the two cell rows around the mesh axis with the interpolation factor main uses for
    ''' mesh_temp.
    ''' </summary>
    Sub Geometry(ByRef rot As Integer)

        If span1 >= span2 Then
            cgb.L1 = span1
            cgb.L2 = span2
        Else
            cgb.L2 = span1
            cgb.L1 = span2
        End If
        ' rotate the direction of the bars
        If rot = 0 Then
            ' Pass 0 puts mesh_area_max along the long direction; pass 1 swaps them.
            mesh_area_long = mesh_area_max
            mesh_area_short = mesh_area_min
        Else
            mesh_area_long = mesh_area_min
            mesh_area_short = mesh_area_max
        End If

        ' Example: 142 short over 193 long gives Kr = 0.736.
        cgb.Kr = mesh_area_short / mesh_area_long

        ' Calculating the layers between which the mesh axis lies
        layer = yn
        Do
            If mesh_axis < ytop(layer) Then
                Exit Do
            Else
                layer = layer - 1
            End If
        Loop

        ' Example: (26 − 20)/(26 − 7) = 0.316, the weight main gives to the row above.
        mesh_temp_fac = (ytop(layer) - mesh_axis) / (ytop(layer) - ytop(layer + 1))
    End Sub

#Region "TF_main"
    ''' <summary>
    ''' Advances every conducting cell by one explicit step of dt seconds: fire temperature,
    ''' conductivities, heat through each side, then new temperatures with water evaporation at 100
    ''' °C. tim is not changed here; main advances it. Any cell outside 0 to 2000 °C raises an
    ''' exception.
    ''' </summary>
    Sub TF_main(ByRef tim As Double, ByRef dt As Double, ByRef neg As Double) 'RETURNS ALL VALUES THROUGH IT

        Counter = Counter + 1

        Dim i As Long
        Dim conv_coeff As Double 'convection coefficient of the fire
        Dim hint As Double
        Dim row As Integer
        Dim tinc, wloss, p As Double

        'Selects which fire to use, calculates fire temperature
        Select Case heating
            Case 1
                ' Natural log times 0.4343 is log10. Example at 600 s: 345·log10(81) = 658, so 951
                ' K.
                fire_temp = 293 + 345 * Log(8 * tim / 60 + 1) * 0.4343
                conv_coeff = 25
            Case 2, 3
                ' User defined fire
                If tim > time_limit * 60 Then
                    hint = time_limit * 60 - 0.001
                Else
                    hint = tim
                End If
                ' Finds the first point later than hint and interpolates from the one before it.
                ' Example: points (0 s, 20 °C) and (600 s, 700 °C) at 300 s give 20 + 0.5·680 =
                ' 360 °C, which is 633 K.
                For row = 1 To UDFD_Count
                    If hint < UDFD_Time_Step(row) Then

                        Temp_1 = UDFD_Theta(row - 1)
                        Temp_2 = UDFD_Theta(row)
                        Time_1 = UDFD_Time_Step(row - 1)
                        Time_2 = UDFD_Time_Step(row)

                        Exit For
                    End If
                Next
                conv_coeff = 35

                fire_temp = 273 + Temp_1 + (hint - Time_1) / (Time_2 - Time_1) * (Temp_2 - Temp_1)
            Case 4
                conv_coeff = 35
                ParaFire(tim, fire_temp)
        End Select

        ' The fourth power is formed once per step for every fire-exposed side.
        tf4 = fire_temp ^ 4.0

        ' All conductivities come from the start-of-step temperatures before any heat is summed.
        For i = 1 To ncells
            ' Calculate thermal conductivity of cells
            If typ(sss(i)) > 0 Then
                Conduct(temp(i), typ(sss(i)), tc(i), ttt)
            End If
        Next i


        ' Heat is only summed here and temperatures change in the next loop, so the result does
        ' not depend on the order of cells.
        For i = 1 To ncells
            hh(i) = 0
            ' Skip non temp cells
            If typ(sss(i)) < 0 Then GoTo 509
            t = temp(i)
            ts = t + 273.0

            ' Sides 1 and 3 exchange vertically through c(i,1) over width ww; sides 2 and 4
            ' horizontally through c(i,2) over height dd.
            For j = 1 To 4
                ' Set side, convection coefficent and thickness
                If j = 1 Or j = 3 Then
                    side = 1
                    con = c(i, 1)
                    crd = c(i, 3)
                Else
                    side = 2
                    con = c(i, 2)
                    crd = c(i, 4)
                End If

                ' Skip if no neighbor
                bb = a(i, j)
                If bb = 0 Then GoTo 508

                ' A neighbour cell of negative typ turns into that boundary code, so a cell next
                ' to a 99, 88 or 77 cell is heated as a fire-exposed side.
                If bb >= 0 Then bb = typ(sss(a(i, j)))

                ' Heat flux to surface
                Select Case bb
                    'Surface exposed to ambient
                    Case -1
                        ' Top surface: loses heat by radiation and by convection with a
                        ' coefficient of Contop (9) to surroundings at 20 degrees.
                        h = crd * (st * eff * ((20 + 273.0) ^ 4 - (ts ^ 4)) - Contop * (t - 20))

                    Case Is <= -9 '-11,-10,-12

                        'Surface exposed to the fire, weighted by the view factor of the side
                        Dim view_weight As Double
                        Dim materialvar As Integer
                        materialvar = typ(sss(i))
                        eff = eec(materialvar)
                        ' Weights: -10 uses slope_fac·0.5 (0.36 for slope_fac 0.719), -11 the top
                        ' view factor, -12 slope_fac·0.3, and -9 at the bottom takes the full
                        ' flux.
                        Select Case bb
                            Case -10
                                view_weight = slope_fac * viewfac_side
                            Case -11
                                view_weight = viewfac_top
                            Case -12
                                view_weight = slope_fac * viewfac_internal
                            Case Else
                                view_weight = 1
                        End Select
                        ' Example: fire 1000 K, cell 500 K, emissivity 0.7 and width 0.005 m give
                        ' (37209 + 35·500)·0.005 = 273.5 W/m, and 98 W/m after a 0.36 weight.
                        h = crd * (st * eff * (tf4 - ts ^ 4) + conv_coeff * (fire_temp - ts))
                        h = h * view_weight
                    Case Is > 0
                        'conduction between neighbouring cells
                        con = con / tc(i)
                        t2 = temp(a(i, j))
                        c2 = c(a(i, j), side) / tc(a(i, j))
                        If sur(i, j) = 0 Then
                            h = (t2 - t) / (con + c2)
                        Else
                            If sur(i, j) = -1 Then
                                h = 0.8 * crd * st * ((t2 + 273) ^ 4 - (t + 273) ^ 4)
                            Else
                                If sur(i, j) > 0 Then
                                    If sur(i, j) <= 1 Then
                                        'Input emissivity of dummy node
                                        h = h * sur(i, j)
                                    Else
                                        'Dummy node value is a view factor
                                        R = sur(i, j) * crd
                                        h = (t2 - t) / (con + c2 + 1 / R)
                                    End If
                                End If
                            End If
                        End If
                End Select

                ' Heat through side j counts twice when the opposite side has a zero neighbour.
                If a(i, opp(j)) = 0 Then h = h + h
                ' hh holds joules per metre for this step; the next loop turns it into a rise in
                ' temperature.
                hh(i) = hh(i) + h * dt

508:
            Next j

509:    Next i

        neg = 0

        ' Calculate new temperatures
        For i = 1 To ncells

            ' Boundary cells are not updated; every cell's heat total is reset after use.
            If typ(sss(i)) > 0 Then
                'only change cell if heat
                t = temp(i)

                ' A cell heats normally below 100 °C or once dry; otherwise the heat goes to
                ' evaporating its water.
                If wat(i) <= 0 Or t < 100 Then
                    Select Case typ(sss(i))
                        ' Steel specific heat in J/kg/K. Example: 700 °C gives 666 + 13002/38 =
                        ' 1008; at 736 °C the formula gives 7167, capped to 5000.
                        Case 1, 5 'steel
                            If t < 600 Then
                                CS = 425 + 0.773 * t - 0.00169 * t * t + 2.22E-06 * t * t * t
                            Else
                                If t < 735 Then
                                    CS = 666 - 13002 / (t - 738)
                                Else
                                    If t < 900 Then
                                        CS = 545 + 17820 / (t - 731)
                                    Else
                                        CS = 650
                                    End If
                                End If
                            End If
                            If CS > 5000 Then CS = 5000
                        ' Example: 300 °C gives 1000 + 100/2 = 1050 J/kg/K.
                        Case 2 'normal-weight concrete
                            If t < 100 Then
                                CS = 900
                            Else
                                If t < 200 Then
                                    CS = 900 + (t - 100)
                                Else
                                    If t < 400 Then
                                        CS = 1000 + (t - 200) / 2
                                    Else
                                        CS = 1100
                                    End If
                                End If
                            End If

                        Case 7 'lightweight concrete
                            CS = 840
                    End Select

                    ' Example: 59 J/m into 0.0834 kg/m at 900 J/kg/K raises the cell by 0.79 °C.
                    tinc = hh(i) / mass(i) / CS
                Else
                    '   moisture evaporation keeps the temperature constant at 100 C
                    wloss = hh(i) / Lh
                    If wloss <= wat(i) Then
                        wat(i) = wat(i) - wloss
                        tinc = 0
                    Else
                        ' Once the last water is gone in this step, only the heat left after
                        ' evaporating it raises the temperature.
                        p = hh(i) - wat(i) * Lh
                        tinc = p / mass(i) / CS
                        wat(i) = 0
                    End If
                End If
                temp(i) = t + tinc
                ' One cell out of range is enough to stop the whole run with the exception below.
                If temp(i) < 0 Or temp(i) > 2000 Then neg = 1
            End If
            hh(i) = 0
        Next i
        If neg = 1 Then Throw New SystemException("The thermal analysis is unstable.  This is normally caused by unusual dimensions or certain parametric fire conditions.  Please check data.")

    End Sub
#End Region

#Region "OLD PARAFIRE ROUTINE"
    ''' <summary>
    ''' Parametric fire in kelvin at time t in seconds. The Static values are worked out from
    ''' opfac, qtd, Bfac and tlim at time 0, where each run starts, and kept for the rest of the
    ''' run. That call also overwrites time_limit.
    ''' </summary>
    Sub ParaFire(ByRef t As Double, ByRef fire_temp As Double)

        ' fire_no      0 Standard, 1 fire bldg 2, 2 heavy_timber

        Static d, e, g, l, n, p, q, r, s As Double
        ' The Static values d, l, n, p, r and s are worked out at time zero and kept between
        ' calls; e keeps the last heating-phase temperature as the start of cooling.
        Dim t1, t2, t3, tt As Double

        If t = 0 Then
            t1 = 0.0002
            t2 = 0.0001

            'Compute effective time conv. value
            l = (opfac / Bfac) ^ 2 / (0.04 / 1160) ^ 2
            n = 0

            ' Compute t from t-hot
            g = t1 * qtd / opfac
            If g > tlim Then
                d = g
                p = d * l
            Else
                d = tlim
                ' When tlim governs, a second factor n is formed from 0.0001·qtd/tlim and
                ' corrected by q for large openings with low fire load and small Bfac.
                t2 = t2 * qtd / tlim
                'Make correction to compute t if near threshold
                If (opfac > 0.04 And qtd < 75 And Bfac < 1160) Then q = 1.0 + (opfac - 0.04) / 0.04 * (qtd - 75.0) / 75 * (1160 - Bfac) / 1160 Else q = 1.0

                n = (t2 / Bfac) ^ 2 / (0.04 / 1160) ^ 2 * q
                p = d * n
            End If

            ' Compute time_limit at which to end run
            time_limit = d * 60 * 2.2

            ' Compute time at max. gas temp. & correction factor
            s = t1 * qtd / opfac * l
            ' Above, time_limit becomes d·132 minutes: 0.354 h gives 46.7 min. With g governing, s
            ' = 1.224 and r = 1.
            If d = tlim Then
                r = tlim * l / s
            Else
                r = 1.0
            End If
        End If

        ' tt is scaled time in hours: seconds times the time factor over 3600.
        If d = tlim Then
            tt = t * n / 3600
        Else
            tt = t * l / 3600
        End If

        ' Heating curve example: tt = 0.5 gives t1 = 1 − 0.293 − 0.087 − 0.000 = 0.620 and 20 +
        ' 1325·0.620 = 841 °C.
        If tt <= p Then
            'Compute temp, heating phase

            t1 = 1.0 - 0.324 * Exp(-0.2 * tt) - 0.204 * Exp(-1.7 * tt) - 0.472 * Exp(-19 * tt)
            t3 = 20 + 1325 * t1
            e = t3
        Else
            'Compute temp, cooling phase

            tt = t * l / 3600
            ' Cooling rate per unit of tt: 625 when s is below 0.5, 250·(3 − s) up to 2, then 250.
            ' Example: s 1.224 gives 444.
            If s < 0.5 Then
                t3 = (e - 625 * (tt - s * r))
            Else
                If s < 2 Then
                    t3 = (e - 250 * (3 - s) * (tt - s * r))
                Else
                    t3 = e - 250 * (tt - s * r)
                End If
            End If
        End If


        'Convert temp. to absolute, and temperature to be returned

        If t3 < 20 Then t3 = 20

        ' Temperatures are floored at 20 °C and returned in kelvin.
        fire_temp = t3 + 273

    End Sub
#End Region

#Region "Conduct "
    ''' <summary>
    ''' Sets lam in W/m/K from the cell temperature t in °C and the material number m.
    ''' </summary>
    Sub Conduct(ByRef t As Double, ByRef m As Double, ByRef lam As Double, ByRef ttt As Double)

        ' Calculate material thermal conductivity (W/m/C)
        Dim a As Single = CSng(t - 20)

        ' Example: 520 °C gives 54 − 0.033·500 = 37.5; the 27.3 floor is reached at 829 °C.
        Select Case m
            Case 1, 5
                'steel

                lam = 54.0 - 0.033 * a
                If lam < 27.3 Then lam = 27.3

            Case 2, 8
                'normal-weight concrete

                If conclambda = 1 Then
                    ' The three pieces meet: 1.678 at 140 °C and 1.157 at 160 °C from both sides.
                    lam = 2.0 - 0.2451 * (t / 100.0) + 0.0107 * (t / 100.0) ^ 2
                Else
                    If t <= 140 Then
                        lam = 2.0 - 0.2451 * (t / 100.0) + 0.0107 * (t / 100.0) ^ 2 ' value of the conductivity for temperatures up to 140 C
                    ElseIf t <= 160 Then
                        lam = -0.02604 * t + 5.324
                    Else

                        lam = 1.36 - 0.136 * (t / 100.0) + 0.0057 * (t / 100.0) ^ 2
                    End If

                End If

            ' Falls from 1.0 at 20 °C to the 0.5 floor at 820 °C.
            Case 7
                'lightweight concrete
                lam = 1.0F - a / 1600.0F
                If lam < 0.5 Then lam = 0.5

        End Select

    End Sub

#End Region

#End Region

#Region "BEAM TEMPERATURE CALCS"

    ''' <summary>
    ''' Advances each internal beam part by one step as a lumped mass: fire heat by radiation
    ''' (emissivity 0.7) and convection (25) times a section factor, over 600 J/kg/K and steel
    ''' density. fire_temp is in kelvin and the parts in °C; the results go to Theta_a and the
    ''' Theta_f/w arrays at index 5.
    ''' </summary>
    Sub beamtemp(ByRef dt As Double)
        Dim t1 As Double
        Dim t2 As Double

        ' Calculate temp for all the parts of the beam
        t1 = 2000 / Tf(5) / 600 / rho(1) * (st * 0.7 * (tf4 - (beam_temp + 273) ^ 4) + 25 * (fire_temp - 273 - beam_temp))
        ' Example: Tf 10 gives 200 m⁻¹; fire 1000 K and part 500 °C give 25520 + 5675 = 31195
        ' W/m², so 200·31195/(600·7850) = 1.32 °C/s, 0.79 °C in 0.6 s.
        beam_temp = beam_temp + (t1 * dt) 'Convection Heat Transfer
        Theta_a(5) = beam_temp

        'Lower flange temperature ('lower flange')
        t2 = Avf1(5) / 600 / rho(1) * (st * 0.7 * (tf4 - (lofl_temp + 273) ^ 4) + 25 * (fire_temp - 273 - lofl_temp))
        ' ksh(5) scales the increment of this part and of the web and upper flange parts.
        lofl_temp = lofl_temp + ksh(5) * t2 * dt
        Theta_f1(5) = lofl_temp

        ' Web temperature
        'Lower web temperature
        Dim t3 As Double

        ' Solid beams up to 500 mm deep move the lower web with the lower flange. Example: d_w 450
        ' plus two 15 mm flanges is 480, so t3 = t2.
        If a_0(5) > 0 OrElse (d_w(5) + 2 * Tf(5) > 500) Then
            t3 = Avw1(5) / 600 / rho(1) * (st * 0.7 * (tf4 - (low_temp + 273) ^ 4) + 25 * (fire_temp - 273 - low_temp))
        Else
            t3 = t2
        End If
        low_temp = low_temp + ksh(5) * t3 * dt
        Theta_w1(5) = low_temp

        'Upper web temperature
        Dim t4 As Double
        t4 = Avw2(5) / 600 / rho(1) * (st * 0.7 * (tf4 - (upw_temp + 273) ^ 4) + 25 * (fire_temp - 273 - upw_temp))
        upw_temp = upw_temp + ksh(5) * t4 * dt
        Theta_w2(5) = upw_temp

        'Upper flange temperature
        Dim t5 As Double

        t5 = Avf2(5) / 600 / rho(1) * (st * 0.7 * (tf4 - (upfl_temp + 273) ^ 4) + 25 * (fire_temp - 273 - upfl_temp))
        upfl_temp = upfl_temp + ksh(5) * t5 * dt
        Theta_f2(5) = upfl_temp

    End Sub

#End Region

#Region "BRE_Check_For_Slab"

    ''' <summary>
    ''' Runs the slab and beam checks for the current temperatures in a fixed order: expansion
    ''' coefficient, deflection, membrane slab capacity, then beam capacity and utilisation.
    ''' loadperbeam returns MfiRd(5)·8/span1.
    ''' </summary>
    Sub BRE(ByRef dis As Double, ByRef slabcap As Double, ByRef total_plate_capacity As Double, _
          ByRef loadperbeam As Double, ByVal t_cb_0 As Double)

        ' talpha must be set before CGB01 uses it.
        Concdata(talpha)
        CGB01()

        slabcap = slab_resist_2()
        Capacity(slabcap, total_plate_capacity, loadperbeam, tim, t_cb_0)

    End Sub

#End Region

#Region "Concdata"

    ''' <summary>
    ''' Sets talpha and rhoc from the concrete type; any type but LW gets the normal-weight values.
    ''' </summary>
    Sub Concdata(ByRef talpha As Double)
        'Concrete thermal expansion
        If conctype = CONCRETE_TYPE_ENUM.LW Then
            talpha = 0.000008
            rhoc = 19
        Else
            talpha = 0.000012
            rhoc = 24
        End If
    End Sub

#End Region

#Region "beam capacity"


    ''' <summary>
    ''' Works out the hot moment of the internal beam from the current part temperatures, its
    ''' equivalent load per area, and the panel utilisation. On the first call it gives the edge
    ''' beams their critical temperatures; when the beam alone is overloaded and utilisation reaches
    ''' a new high it calls RectFailure.
    ''' </summary>
    Sub Capacity(ByRef slabcap As Double, ByRef total_plate_capacity As Double, ByRef loadperbeam As Double, ByVal tim As Double, ByVal t_cb_0 As Double)

        Dim MM_nb As Double
        Dim Ny_b As Double
        Dim ac As Double
        Dim n As Integer
        Dim u As Double
        Dim TT As Double
        Dim ratio As Double
        Dim i_cap As Integer
        Dim ybar, m_partial As Double
        Dim LR_BP As Double

        ac = 20
        ' Example: span2 6 and one internal beam give a spacing of 3 m; the effective width is
        ' min(9/4, 3) = 2.25 m.
        beam_width(5) = span2 / (numbeam + 1)
        eff_width(5) = span1 / 4
        eff_width(5) = Min(eff_width(5), beam_width(5))

        u = sh_con(5)


        ' Strip 1 is the concrete above the deck, its width in mm, strength fc and temperature
        ' fixed at 20 °C.
        opmm(1) = 2
        pycold(1) = fc
        Theta(1) = ac
        opyyy(1) = 0.0
        opwe(1) = eff_width(5) * 1000
        opde(1) = slab_depth - deck_depth


        ' Solid beams use three steel strips at their own temperatures, cellular beams four, with
        ' the lower tee placed a_0 below the upper one.
        If a_0(5) <= 0 Then
            opmm(2) = 1
            pycold(2) = sy(5)
            Theta(2) = Theta_f2(5)
            opyyy(2) = slab_depth
            opwe(2) = Bf(5)
            opde(2) = Tf(5)
            n = 4
            opmm(3) = 1
            pycold(3) = sy(5)
            Theta(3) = Theta_w1(5)
            opyyy(3) = opyyy(2) + Tf(5)
            opwe(3) = tw(5)
            opde(3) = d_w(5)
            opmm(4) = 1
            pycold(4) = sy(5)
            Theta(4) = Theta_f1(5)
            opyyy(4) = opyyy(3) + d_w(5)
            opwe(4) = Bf(5)
            opde(4) = Tf(5)
        Else
            opmm(2) = 1
            pycold(2) = sy(5)
            Theta(2) = Theta_f2(5)
            opyyy(2) = slab_depth
            opwe(2) = bf2(5)
            opde(2) = Tf2(5)
            n = 5
            opmm(3) = 1
            pycold(3) = sy(5)
            Theta(3) = Theta_w2(5)
            opyyy(3) = opyyy(2) + opde(2)
            opwe(3) = tw2(5)
            opde(3) = hw2(5)
            opmm(4) = 1
            pycold(4) = sy(5)
            Theta(4) = Theta_w1(5)
            opyyy(4) = opyyy(3) + opde(3) + a_0(5)
            opwe(4) = tw1(5)
            opde(4) = hw1(5)
            opmm(5) = 1
            pycold(5) = sy(5)
            Theta(5) = Theta_f1(5)
            opyyy(5) = opyyy(4) + opde(4)
            opwe(5) = bf1(5)
            opde(5) = tf1(5)
        End If
        ' MM_nb is the concrete strip force and Ny_b the summed steel force, both in N.
        MM_nb = pycold(1) * opwe(1) * opde(1)
        Ny_b = 0.0
        For i = 2 To n
            Ny_b = Ny_b + pycold(i) * opwe(i) * opde(i)
        Next i
        Dim cold_temp As Double
        ' The connectors are taken at 80% of the top flange temperature.
        cold_temp = 0.8 * Theta_f2(5)


        ' Example: u 0.6, flange 500 °C (connectors 400 °C, factor 1.0, steel factor 0.78) give
        ' 0.6·1.25/0.78 = 0.96, below the cap of 1.
        ratio = u * ktheta_v(cold_temp) * gammaM_shear_cold / (ktheta_a(Theta_f2(5)) * gammaM_steel_cold)
        ratio = Min(1.0, ratio)
        TT = ratio * Min(Ny_b, MM_nb)


        For j = 1 To n
            mat(j) = opmm(j)
            If mat(j) <> 1 Then
                py(j) = pycold(j) * ktheta_c(Theta(j))
            Else
                ' For cellular beams the lower web tee and bottom flange use the ktheta_cb factors
                ' only while at or below 600 °C and before t_cb_0 seconds; otherwise they carry
                ' nothing.
                If j >= n - 1 AndAlso a_0(5) > 0 Then
                    If Theta(j) <= 600 AndAlso tim < t_cb_0 Then 'tim is in seconds
                        py(j) = pycold(j) * ktheta_cb(Theta(j))
                    Else
                        py(j) = 0.0
                    End If
                Else
                    py(j) = pycold(j) * ktheta_a(Theta(j))
                End If
            End If
            YYm(j) = opyyy(j)
            wwm(j) = opwe(j)
            ddm(j) = opde(j)
        Next j
        ' flag the case when the bottom flange of a cellular beam has lost its strength
        If n = 5 AndAlso py(n) = 0.0 Then
            i_cap = 1
        End If

        ' TT caps the concrete force, so the moment comes from partial shear connection.
        mhot_GB(n, TT, ybar, m_partial, i_cap)
        MfiRd(5) = m_partial

        HotBeamCompoFlag = True
        ' Equivalent load per area: MfiRd 200 kNm, spacing 3 m and span 9 m give 1600/3/81 = 6.58
        ' kN/m².
        beam_hot_capacity = MfiRd(5) * 8 / beam_width(5) / span1 / span1

        loadperbeam = MfiRd(5) * 8 / span1


        total_plate_capacity = slabcap + beam_hot_capacity
        ' LR_BP of 1 or more means the internal beam alone cannot carry the fire load.
        LR_BP = factored_hot / beam_hot_capacity

        uf = factored_hot / total_plate_capacity

        ' The first call fixes each edge beam load ratio at factored_hot / factored_cold and
        ' clears FirstPass, so later CritTemperature calls use the required moments instead.
        If FirstPass Then
            Dim ib As Integer
            For ib = 1 To 4
                LoadLevel(ib) = factored_hot / factored_cold
            Next
            CritTemperature()
            FirstPass = False
        End If
        ' The envelope is the smaller of the plate capacity and the applied load.
        If LR_BP >= 1 AndAlso uf > ufmax Then RectFailure(Min(total_plate_capacity, factored_hot))
    End Sub
#End Region

#Region "slab_resist_2"

    ''' <summary>
    ''' Returns the membrane-enhanced slab capacity per area: a yield-line load from the mesh
    ''' moments times an enhancement from the membrane parameter b and the deflection cgb.w. CGB01
    ''' must have set cgb.w and Geometry cgb.L1, cgb.L2 and cgb.Kr before this runs.
    ''' </summary>
    Function slab_resist_2() As Double

        ' slab_bend_2 supplies the moments and cgb.Tzero, d1, d2, g1, g2 used below.
        slab_bend_2(Mshort, Mlong)
        cgb.mu = Mshort / Mlong

        cgb.alpha_1 = 2 * cgb.g1 / (3 + cgb.g1)
        cgb.alpha_2 = 2 * cgb.g2 / (3 + cgb.g2)
        cgb.beta_1 = (1 - cgb.g1) / (3.0 + cgb.g1)
        cgb.beta_2 = (1 - cgb.g2) / (3.0 + cgb.g2)

        Dim aaa As Double
        ' a is at least 1, since Geometry puts the longer span in L1.
        cgb.a = cgb.L1 / cgb.L2
        Dim bbb As Double
        cgb.a_prime = cgb.a * cgb.mu ^ 0.5
        ' Example: a 1.5 and mu 1 give √3.444 − 0.667 = 1.189, aaa = 1.414, and N = 3·1.189/9 =
        ' 0.396.
        tt = Sqrt(3.0 + 1.0 / cgb.a_prime ^ 2) - 1 / cgb.a_prime
        aaa = tt ^ 2
        Dim c As Double
        c = cgb.L2 / 2.0 * tt
        'calculate dimensionless parameter
        cgb.N = c / cgb.L1

        ' Example with N 0.396 and a 1.5: 0.739/2.414 + 1 = 1.306.
        cgb.k = 4.0 * cgb.N * cgb.a ^ 2 * (1.0 - 2.0 * cgb.N) / (4.0 * cgb.N ^ 2 * cgb.a ^ 2 + 1) + 1

        ' Above, the yield-line load: Mlong 4.16, mu 1 and L2 6 give 24·4.16/36/1.414 = 1.96
        ' kN/m².
        bbb = 1 + cgb.k

        'Yield line load of the slab
        slab_yield = (Mlong * 24.0 * cgb.mu) / cgb.L2 ^ 2 / aaa

        cgb.AAA = 0.5 / bbb * (cgb.L2 ^ 2 / 8.0 / cgb.N - (cgb.L1 / 2.0 - cgb.N * cgb.L1) / cgb.N / cgb.L1 * ((cgb.N * cgb.L1) ^ 2 + cgb.L2 ^ 2 / 4.0) - 0.3333 / bbb * ((cgb.N * cgb.L1) ^ 2 + cgb.L2 ^ 2 / 4.0))
        cgb.BBB = 0.5 * cgb.k ^ 2 / bbb * (cgb.N * cgb.L1 ^ 2 / 2.0 - cgb.k / 3.0 / bbb * ((cgb.N * cgb.L1) ^ 2 + cgb.L2 ^ 2 / 4.0))
        cgb.CCC = cgb.L2 ^ 2 / 16.0 / cgb.N * (cgb.k - 1.0)
        cgb.DDD = cgb.L1 ^ 2 / 2.0 * (0.5 - cgb.N) ^ 2

        ' Whole depth Option
        'calculate membrane capacity

        Dim b_comp, b_ten As Double
        b_comp = cgb.L2 ^ 2 / (8.0 * cgb.Kr * (cgb.AAA + cgb.BBB + cgb.CCC - cgb.DDD))

        'calculate the limit set by the compressive failure of the concrete
        b_ten = 1.0 / (cgb.k * cgb.Kr * cgb.Tzero) * (fc * 1000.0 * 0.45 * (cgb.d1 + cgb.d2) / 2.0 - cgb.Tzero * (cgb.Kr + 1.0) / 2.0)

        ' The smaller of the two bounds becomes cgb.b.
        If b_comp < b_ten Then
            cgb.b = b_comp
            COMPFAILURE = False
        Else
            cgb.b = b_ten
            COMPFAILURE = True
        End If

        ' These terms scale with cgb.w, so a larger deflection raises the membrane enhancement.
        cgb.e1m = 4.0 * cgb.b / (3.0 + cgb.g1) * cgb.w / cgb.d1 * (1.0 - 2.0 * cgb.N + (cgb.N * (3.0 * cgb.k + 2.0) - cgb.N * cgb.k ^ 3) / (3.0 * bbb ^ 2))
        cgb.e2m = 4.0 * cgb.b * cgb.Kr / (3.0 + cgb.g2) * cgb.w / cgb.d2 * (2.0 + 3.0 * cgb.k - cgb.k ^ 3) / (6.0 * bbb ^ 2)
        cgb.e1b = 2.0 * cgb.N * (1.0 + cgb.alpha_1 * cgb.b / 2.0 * (cgb.k - 1) - cgb.beta_1 * cgb.b ^ 2 / 3.0 * (cgb.k ^ 2 - cgb.k + 1)) + (1 - 2.0 * cgb.N) * (1.0 - cgb.alpha_1 * cgb.b - cgb.beta_1 * cgb.b ^ 2)
        cgb.e2b = 1.0 + cgb.alpha_2 * cgb.b * cgb.Kr / 2.0 * (cgb.k - 1.0) - cgb.beta_2 * cgb.b ^ 2 * cgb.Kr / 3.0 * (cgb.k ^ 2 - cgb.k + 1.0)

        Dim e1, e2 As Double
        e1 = cgb.e1m + cgb.e1b
        e2 = cgb.e2m + cgb.e2b

        ' Blends the two directions by aspect ratio and moment ratio. Example: e1 2.0, e2 1.5, a
        ' 1.5 and mu 1 give 2 − 0.5/5.5 = 1.909, so a capacity of 1.909·1.96 = 3.74 kN/m².
        enhancement = e1 - (e1 - e2) / (1 + 2 * cgb.a ^ 2 * cgb.mu)
        slab_resist_2 = enhancement * slab_yield

    End Function
#End Region

#Region "SLAB TEMP CALC"


    ''' <summary>
    ''' Works out the mesh moments per metre in both directions at the mesh temperature, with a
    ''' rectangular concrete block of depth force/1000/fc above the bars, and stores the mesh force,
    ''' effective depths and g factors in cgb.
    ''' </summary>
    Sub slab_bend_2(ByRef Mshort As Double, ByRef Mlong As Double)
        Dim x, y, conc_depth As Double

        ' Example: 193 area, strength 500 and a factor of 1 give 96500.
        x = mesh_area_long * mesh_strength * ktheta_s(mesh_temp)
        y = mesh_area_short * mesh_strength * ktheta_s(mesh_temp)

        'The force in the mesh, used for the membrane effect of reinforcement bars
        cgb.Tzero = x

        ' Example: 96500/1000/25.5 = 3.78 mm of concrete in compression.
        conc_depth = x / 1000 / fc
        Dim factor As Double
        factor = y / 1000 / fc
        Dim In_Plane_Conc_depth As Double
        In_Plane_Conc_depth = mesh_axis - conc_depth / 2
        cgb.d2 = In_Plane_Conc_depth + conc_depth / 2
        ' Equals 1 − 2·depth/d2: 1 − 7.57/45 = 0.832 for a 45 mm mesh axis.
        cgb.g2 = (cgb.d2 / 2 - conc_depth) / cgb.d2 * 2
        ' Example: 96500·(45 − 1.89)/1e6 = 4.16.
        Mlong = x * In_Plane_Conc_depth / 1000 ^ 2
        Dim In_Plane_Span_Conc_depth As Double
        In_Plane_Span_Conc_depth = mesh_axis - factor / 2
        cgb.d1 = In_Plane_Span_Conc_depth + factor / 2
        cgb.g1 = (cgb.d1 / 2 - factor) / cgb.d1 * 2
        Mshort = y * In_Plane_Span_Conc_depth / 1000 ^ 2

    End Sub

#End Region

#Region "ColdCapacity"

    ''' <summary>
    ''' Works out the cold moment resistance MRd of all five beams at 20 °C, with widths set by edge
    ''' position and direction and the concrete flange only on composite beams; the composite force
    ''' is limited by sh_con times the smaller of concrete and steel force.
    ''' </summary>
    Sub ColdCapacity()

        Dim n, ib, k As Integer
        Dim u, SumMb, ac As Double
        Dim beam_cap, cold_concrete_shear, ybar, m_partial As Double
        'for cold capacity, the thickness of slab doesn't change with intumescent coating
        'Calculate capacity of beam
        For ib = 1 To 5
            ac = 20.0
            Theta_a(ib) = 20.0
            ' Beams 1, 3 and 5 take spacing span2/(numbeam + 1) and width span1/4; beams 2 and 4
            ' take spacing span1 and width span2/4; an edge beam halves both terms.
            If ib = 1 Or ib = 3 Or ib = 5 Then
                ' For eff_width taking 1/8 of length
                If EdgeFlag(ib) Then
                    beam_width(ib) = span2 / (numbeam + 1) / 2
                    eff_width(ib) = span1 / 8
                ElseIf Not (EdgeFlag(ib)) Then
                    beam_width(ib) = span2 / (numbeam + 1)
                    eff_width(ib) = span1 / 4
                End If
                ' the effective width is limited by the beam spacing
                If eff_width(ib) > beam_width(ib) Then
                    eff_width(ib) = beam_width(ib)
                End If

            ElseIf ib = 2 Or ib = 4 Then
                If EdgeFlag(ib) Then
                    beam_width(ib) = span1 / 2
                    eff_width(ib) = span2 / 8
                ElseIf Not (EdgeFlag(ib)) Then
                    beam_width(ib) = span1
                    eff_width(ib) = span2 / 4
                End If
                ' the effective width is limited by the beam spacing
                If eff_width(ib) > beam_width(ib) Then
                    eff_width(ib) = beam_width(ib)
                End If

            End If
            u = sh_con(ib)
            If CompoFlag(ib) Then

                'setup composite section
                opmm(1) = 2
                pycold(1) = fc
                Theta(1) = ac
                opyyy(1) = 0.0
                opwe(1) = eff_width(ib) * 1000.0
                opde(1) = slab_depth - deck_depth
                If a_0(ib) <= 0 Then
                    opmm(2) = 1
                    pycold(2) = sy(ib)
                    Theta(2) = Theta_a(ib)
                    opyyy(2) = slab_depth
                    opwe(2) = Bf(ib)
                    opde(2) = Tf(ib)
                    n = 4
                    opmm(3) = 1
                    pycold(3) = sy(ib)
                    Theta(3) = Theta_a(ib)
                    opyyy(3) = opyyy(2) + opde(2)
                    opwe(3) = tw(ib)
                    opde(3) = d_w(ib)
                    opmm(4) = 1
                    pycold(4) = sy(ib)
                    Theta(4) = Theta_a(ib)
                    opyyy(4) = opyyy(3) + d_w(ib)
                    opwe(4) = Bf(ib)
                    opde(4) = Tf(ib)
                Else
                    opmm(2) = 1
                    pycold(2) = sy(ib)
                    Theta(2) = Theta_a(ib)
                    opyyy(2) = slab_depth
                    opwe(2) = bf2(ib)
                    opde(2) = Tf2(ib)
                    n = 5
                    opmm(3) = 1
                    pycold(3) = sy(ib)
                    Theta(3) = Theta_a(ib)
                    opyyy(3) = opyyy(2) + opde(2)
                    opwe(3) = tw2(ib)
                    opde(3) = hw2(ib)
                    opmm(4) = 1
                    pycold(4) = sy(ib)
                    Theta(4) = Theta_a(ib)
                    opyyy(4) = opyyy(3) + opde(3) + a_0(ib)
                    opwe(4) = tw1(ib)
                    opde(4) = hw1(ib)
                    opmm(5) = 1
                    pycold(5) = sy(ib)
                    Theta(5) = Theta_a(ib)
                    opyyy(5) = opyyy(4) + opde(4)
                    opwe(5) = bf1(ib)
                    opde(5) = tf1(ib)
                End If
            ElseIf Not (CompoFlag(ib)) Then

                'setup non-composite steel section
                If a_0(ib) <= 0 Then

                    opmm(1) = 1
                    pycold(1) = sy(ib)
                    Theta(1) = Theta_a(ib)
                    opyyy(1) = 0.0
                    opwe(1) = Bf(ib)
                    opde(1) = Tf(ib)
                    n = 3
                    opmm(2) = 1
                    pycold(2) = sy(ib)
                    Theta(2) = Theta_a(ib)
                    opyyy(2) = opyyy(1) + Tf(ib)
                    opwe(2) = tw(ib)
                    opde(2) = d_w(ib)
                    opmm(3) = 1
                    pycold(3) = sy(ib)
                    Theta(3) = Theta_a(ib)
                    opyyy(3) = opyyy(2) + d_w(ib)
                    opwe(3) = Bf(ib)
                    opde(3) = Tf(ib)
                Else
                    opmm(1) = 1
                    pycold(1) = sy(ib)
                    Theta(1) = Theta_a(ib)
                    opyyy(1) = 0.0
                    opwe(1) = bf2(ib)
                    opde(1) = Tf2(ib)
                    n = 4
                    opmm(2) = 1
                    pycold(2) = sy(ib)
                    Theta(2) = Theta_a(ib)
                    opyyy(2) = opyyy(1) + opde(1)
                    opwe(2) = tw2(ib)
                    opde(2) = hw2(ib)
                    opmm(3) = 1
                    pycold(3) = sy(ib)
                    Theta(3) = Theta_a(ib)
                    opyyy(3) = opyyy(2) + opde(2) + a_0(ib)
                    opwe(3) = tw1(ib)
                    opde(3) = hw1(ib)
                    opmm(4) = 1
                    pycold(4) = sy(ib)
                    Theta(4) = Theta_a(ib)
                    opyyy(4) = opyyy(3) + opde(3)
                    opwe(4) = bf1(ib)
                    opde(4) = tf1(ib)
                End If
            End If
            ' beam_cap keeps the force of the concrete strip.
            For k = 1 To n
                If opmm(k) <> 1 Then
                    beam_cap = pycold(k) * opwe(k) * opde(k)
                End If
            Next k
            SumMb = 0.0
            For i = 1 To n
                If opmm(i) = 1 Then
                    SumMb = SumMb + pycold(i) * opwe(i) * opde(i)
                End If
            Next i
            ' The connector limit is u times the weaker of steel and concrete.
            If SumMb < beam_cap Then ' steel section governs
                cold_concrete_shear = u * SumMb
            ElseIf SumMb > beam_cap Then  ' concrete flange governs
                cold_concrete_shear = u * beam_cap
            End If
            ' At 20 °C the ktheta clamps give factors of about 1, so these are full strengths.
            For j = 1 To n
                mat(j) = opmm(j)

                If mat(j) <> 1 Then  '  denotes concrete
                    py(j) = pycold(j) * ktheta_c(Theta(j))
                Else
                    py(j) = pycold(j) * ktheta_a(Theta(j))
                End If
                YYm(j) = opyyy(j)
                wwm(j) = opwe(j)
                ddm(j) = opde(j)
            Next j
            mhot_GB(n, cold_concrete_shear, ybar, m_partial, 0)
            MRd(ib) = m_partial

        Next ib


    End Sub
#End Region


#Region "THETA FUNCTIONS"

#Region "ktheta_c FUNCTION"
    ''' <summary>
    ''' Concrete strength factor: linear between values at 100 °C steps, with k(i) the value at
    ''' i·100 °C. Example: 250 °C gives 0.95 + (0.85 − 0.95)·0.5 = 0.90; anything up to 100 °C gives
    ''' about 1.
    ''' </summary>
    Function ktheta_c(ByRef t As Double) As Double
        Dim k(12) As Single
        ttt = t
        k(1) = 1.0
        k(2) = 0.95
        k(3) = 0.85
        k(4) = 0.75
        k(5) = 0.6
        k(6) = 0.45
        k(7) = 0.3
        k(8) = 0.15
        k(9) = 0.08
        k(10) = 0.04
        k(11) = 0.01
        k(12) = 0.0


        'linear interpolation between 100 degree intervals in the above table
        If ttt < 100.01 Then ttt = 100.01
        If ttt > 1200 Then ttt = 1199

        ' Int floors ttt/100 to pick the interval; the lower clamp keeps i at 1 or more.
        i = Int((ttt / 100.0))
        ktheta_c = k(i) + (k(i + 1) - k(i)) * (ttt - i * 100.0) / 100.0
    End Function
#End Region

#Region "ktheta_a FUNCTION"
    ''' <summary>
    ''' Steel strength factor, full up to 400 °C. Example: 550 °C gives 0.78 + (0.47 − 0.78)·0.5 =
    ''' 0.625.
    ''' </summary>
    Function ktheta_a(ByRef t As Double) As Double

        Dim k(12) As Single
        ttt = t
        k(1) = 1
        k(2) = 1
        k(3) = 1
        k(4) = 1
        k(5) = 0.78
        k(6) = 0.47
        k(7) = 0.23
        k(8) = 0.11
        k(9) = 0.06
        k(10) = 0.04
        k(11) = 0.02
        k(12) = 0
        'linear interpolation between 100 degree intervals in the above table
        If ttt < 100.01 Then ttt = 100.01
        If ttt > 1200 Then ttt = 1199

        i = Int(ttt / 100)
        ktheta_a = k(i) + (k(i + 1) - k(i)) * (ttt - i * 100) / 100
    End Function
#End Region

#Region "ktheta_cb FUNCTION"
    ''' <summary>
    ''' Factor for cellular beam strips: full up to 400 °C, 0.78 at 500 °C and zero from 600 °C.
    ''' Example: 450 °C gives 0.89 and 550 °C 0.39.
    ''' </summary>
    Function ktheta_cb(ByRef t As Double) As Double

        Dim k_cb(12) As Single

        ttt = t

        k_cb(1) = 1
        k_cb(2) = 1
        k_cb(3) = 1
        k_cb(4) = 1
        k_cb(5) = 0.78


        For i = 6 To 12
            k_cb(i) = 0
        Next i

        'linear interpolation between 100 degree intervals in the above table
        If ttt < 100.01 Then ttt = 100.01
        If ttt > 1200 Then ttt = 1199

        i = Int(ttt / 100)
        ktheta_cb = k_cb(i) + (k_cb(i + 1) - k_cb(i)) * (ttt - i * 100) / 100
    End Function
#End Region

#Region "ktheta_v FUNCTION"
    ''' <summary>
    ''' Factor for shear connectors, 1.25 up to 300 °C. Example: 350 °C gives 1.25 + (1 − 1.25)·0.5
    ''' = 1.125.
    ''' </summary>
    Function ktheta_v(ByRef t As Double) As Double

        Dim k(12) As Single
        ttt = t
        k(1) = 1.25
        k(2) = 1.25
        k(3) = 1.25
        k(4) = 1
        k(5) = 0.78
        k(6) = 0.47
        k(7) = 0.23
        k(8) = 0.11
        k(9) = 0.06
        k(10) = 0.04
        k(11) = 0.02
        k(12) = 0

        'linear interpolation between 100 degree intervals in the above table
        If ttt < 100.01 Then ttt = 100.01
        If ttt > 1200 Then ttt = 1199

        i = Int(ttt / 100)
        ktheta_v = k(i) + (k(i + 1) - k(i)) * (ttt - i * 100) / 100
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Plastic moment of N rectangular strips with the neutral axis found by bisection on force
    ''' balance. If pclimit is not zero and the concrete force exceeds it, the concrete strip is
    ''' made shallower and the search repeated; m_full keeps the first result and m_partial the
    ''' second. Strips cut by the axis are split into extra entries past N.
    ''' </summary>
    Sub mhot(ByRef N As Integer, ByRef m_full As Double, ByRef m_partial As Double, _
                   ByRef pclimit As Double, ByRef cent As Double, ByRef Conc_dep As Double, ByRef y_com_steel As Double, _
                   ByRef y_com_conc As Double, ByRef y_ten As Double, ByRef ften As Double, ByRef ybar As Double, _
                   ByRef fcom As Double, ByRef fcom_steel As Double, ByRef fconc As Double)

        ' Plastic moment of a section made of N rectangular strips
        ' YYm, wwm, ddm give the position, width and depth of each strip, measured from the top
        ' mat defines the material type i.e 1 = steel and 2 = concrete
        ' py gives the design stresses of the strips
        ' The neutral axis ybar is found by bisection

        Dim N1 As Integer
        Dim AREM(20) As Double
        Dim u, x, fcom_conc_ef, ycfc_oben, ycfs_oben, ycfs_unten, RUN_NUMBER, PCAY_yrefer As Double
        Dim pca(20) As Double
        Dim cmom_yrefer, dn1, tyr As Double
        Dim ydash(20) As Double
        Dim dmm1, ylow As Double

        RUN_NUMBER = 0
        m_full = 0
        m_partial = 0.0

        Do

            ' ylow and tyr are the top and bottom of the whole section; the search starts at the
            ' top with a step of half the depth.
            ylow = 10000.0
            tyr = 0.0
            For i = 1 To N
                If YYm(i) < ylow Then ylow = YYm(i)
                If YYm(i) + ddm(i) > tyr Then tyr = YYm(i) + ddm(i)

                If mat(i) = 0 Then
                    pca(i) = 0.00001  'this ensures that a tiny stress is calculated so that errors are avoided
                Else
                    pca(i) = py(i)
                End If
            Next i

            ybar = ylow
            u = (tyr - ylow) / 2.0
            x = u

            Do
                ' Stops when the step falls below 0.01 mm.
                If Abs(u) < 0.01 Then Exit Do
                ften = 0.0
                fcom = 0.0
                fconc = 0.0
                N1 = N
                For i = 1 To N
                    wm(i) = wwm(i)
                    dm(i) = ddm(i)
                    ydash(i) = YYm(i)
                    ycm(i) = ydash(i) + dm(i) / 2.0
                    AREM(i) = wm(i) * dm(i)
                Next i

                For j = 1 To N
                    pm(j) = AREM(j) * pca(j)

                    ' Strips wholly below the axis are in tension (negative force); concrete there
                    ' carries nothing.
                    If Abs(ybar - ycm(j)) > dm(j) / 2.0 Then

                        'the neutral axis does not pass through the strip
                        If ycm(j) > ybar Then
                            pm(j) = -pm(j)
                            If mat(j) = 1 Then
                                ften = ften + pm(j)
                            Else
                                pm(j) = 0.0
                            End If
                        Else
                            fcom = fcom + pm(j)
                            If Not (mat(j) = 1) Then fconc = fconc + pm(j)
                        End If

                    Else
                        'the neutral axis passes through the strip, which is split at this level
                        dmm1 = ycm(j) - dm(j) / 2.0
                        ' A strip cut by the axis becomes a compressed part above and, for steel
                        ' only, a tensile part below, both appended past N.
                        dn1 = dmm1 + dm(j)
                        N1 = N1 + 1
                        mat(N1) = mat(j)
                        ycm(N1) = dmm1 + (ybar - dmm1) / 2
                        pm(N1) = pm(j) * (ybar - dmm1) / dm(j)
                        wm(N1) = wm(j)
                        dm(N1) = dm(j) * pm(N1) / pm(j)
                        ydash(N1) = ycm(N1) - dm(N1) / 2.0

                        py(N1) = py(j)
                        fcom = fcom + pm(N1)
                        If Not (mat(j) = 1) Then 'a bisected non steel strip is in compression only
                            fconc = fconc + pm(j)
                        End If
                        If mat(j) = 1 Then
                            N1 = N1 + 1
                            mat(N1) = mat(j)
                            pm(N1) = -pm(j) * (dn1 - ybar) / dm(j)

                            wm(N1) = wm(j)
                            dm(N1) = -dm(j) * pm(N1) / pm(j)
                            ycm(N1) = dn1 - (dn1 - ybar) / 2.0
                            ydash(N1) = ycm(N1) - dm(N1) / 2.0

                            py(N1) = py(j)
                            ften = ften + pm(N1)
                        End If
                        pm(j) = 0.0
                    End If

                Next j

                ' More compression than tension moves the axis back up by half a step; the first
                ' step only moves down; otherwise the axis keeps moving down by halving steps.
                If -ften < fcom Then
                    ybar = ybar - u
                    u = u / 2.0
                    ybar = ybar + u
                ElseIf u = x Then
                    ybar = ybar + u
                Else
                    u = u / 2.0
                    ybar = ybar + u
                End If
            Loop

            ' Moment of all strip forces about the top, turned from N·mm into kNm.
            cmom_yrefer = 0.0

            For j = 1 To N1
                cmom_yrefer = cmom_yrefer + pm(j) * ycm(j)
            Next j
            cmom_yrefer = -cmom_yrefer / 1000000.0
            If RUN_NUMBER = 0 Then
                m_full = cmom_yrefer
                m_partial = cmom_yrefer
            End If
            If RUN_NUMBER = 1 Then
                m_partial = cmom_yrefer
            End If

            PCAY_yrefer = 0
            For i = 1 To N1
                If mat(i) = 2 And pm(i) <> 0 Then
                    PCAY_yrefer = pm(i)
                    Conc_dep = dm(i)
                End If
            Next i


            ' A second run happens only with a nonzero pclimit, and only if the concrete force was
            ' above it.
            If Not (pclimit <> 0 And RUN_NUMBER = 0) Then Exit Do
            RUN_NUMBER = 1

            'If the concrete force exceeds pclimit then reduce the concrete depth and repeat
            If Not (PCAY_yrefer > pclimit) Then Exit Do
            ' A depth that carries exactly pclimit at the strip's strength.
            ddm(1) = pclimit / (wwm(1) * py(1))

        Loop

        ften = 0.0
        fcom_steel = 0

        fcom_conc_ef = 0
        ycfs_unten = 0.0
        ycfs_oben = 0.0
        ycfc_oben = 0.0

        For i = 1 To N1
            If ycm(i) < ybar Then

                ' Compressive Steel
                If mat(i) = 1 Then
                    ycfs_oben = ycfs_oben + pm(i) * ycm(i)
                    fcom_steel = fcom_steel + pm(i)
                ElseIf mat(i) = 2 Then
                    ycfc_oben = ycfc_oben + pm(i) * ycm(i)
                    fcom_conc_ef = fcom_conc_ef + pm(i)
                End If


            Else
                ycfs_unten = ycfs_unten + pm(i) * ycm(i)
                ften = ften + pm(i)
            End If
        Next i


        If fconc > pclimit Then fconc = pclimit

        ' Setting a zero force to 1 keeps the centroid divisions finite.
        If fcom_steel = 0 Then fcom_steel = 1
        If fcom_conc_ef = 0 Then fcom_conc_ef = 1

        y_com_steel = ycfs_oben / fcom_steel
        y_com_conc = ycfc_oben / fcom_conc_ef
        y_ten = ycfs_unten / ften
        fcom = fcom_conc_ef ' only the compressive concrete is taken into account

        cent = ybar

    End Sub

#Region "mhot_GB"

    ''' <summary>
    ''' Plastic moment in kNm of the strips in YYm, wwm, ddm, py and mat. A concrete top strip
    ''' carries the smallest of pclimit, its own force and the whole steel force; the neutral axis
    ''' lies where the compression summed from the top reaches half the total force. The strip it
    ''' cuts is split and its tensile part appended after N.
    ''' </summary>
    Sub mhot_GB(ByVal N As Integer, ByVal pclimit As Double, ByRef ybar As Double, ByRef m_partial As Double, Optional ByVal i_cap As Integer = 0)

        Dim temp_sum As Double = 0.0
        Dim ytb As Double = 0.0
        Dim rmax As Double = 0.0

        ' Forces in N: area in mm² times strength in N/mm².
        For i = 1 To N
            wm(i) = wwm(i)
            dm(i) = ddm(i)
            Ym(i) = YYm(i) : ycm(i) = Ym(i) + dm(i) / 2.0
            arm(i) = wm(i) * dm(i)
            pm(i) = arm(i) * py(i)

        Next

        ybar = 0.0

        Dim cpartial As Double


        If Abs(mat(1) - 2.0) <= 0.0001 Then
            cpartial = arm(1) * py(1)
            For i = 2 To N
                temp_sum = temp_sum + arm(i) * py(i)
            Next i
            ' Example: concrete 2250 by 70 mm at 25.5 gives 4016 kN, steel 1500 kN and pclimit
            ' 1000 kN, so rmax = 1000 kN and the block is 1e6/(2250·25.5) = 17.4 mm deep.
            rmax = Min(Min(pclimit, cpartial), temp_sum)
            ytb = rmax / (wm(1) * py(1))
            ycm(1) = ytb / 2.0
            pm(1) = rmax
            ' Balance point: concrete plus compressed steel must equal the remaining tension, so
            ' the compression summed from the top is (1000 + 1500)/2 = 1250 kN, leaving 250 kN of
            ' steel in compression.
            temp_sum = 0.5 * (rmax + temp_sum)
            cpartial = rmax
            ybar = ytb
            If temp_sum > rmax Then
                'Neutral axis lies in the steel section
                For i = 2 To N
                    cpartial = cpartial + pm(i)
                    If cpartial > temp_sum - 0.0001 Then
                        pm(i) = pm(i) - (cpartial - temp_sum)
                        ytb = pm(i) / (wm(i) * py(i))
                        ycm(i) = Ym(i) + 0.5 * ytb
                        ybar = Ym(i) + ytb
                        If ytb < dm(i) + 0.0001 Then
                            ' split the strip at the neutral axis
                            N = N + 1
                            ' The part of the cut strip below the axis, in tension.
                            pm(N) = arm(i) * py(i) - pm(i)
                            ycm(N) = ybar + 0.5 * (dm(i) - ytb)
                        End If
                        Exit For
                    End If
                Next i
            End If
        Else


            ' Steel only: the axis sits where half of the total force lies above it.
            For i = 1 To N
                temp_sum = temp_sum + arm(i) * py(i)
            Next i

            temp_sum = 0.5 * temp_sum
            cpartial = 0.0
            ybar = 0.0
            For i = 1 To N
                cpartial = cpartial + pm(i)
                If cpartial > temp_sum - 0.0001 Then
                    pm(i) = pm(i) - (cpartial - temp_sum)

                    ytb = pm(i) / (wm(i) * py(i))
                    ycm(i) = Ym(i) + 0.5 * ytb
                    ybar = Ym(i) + ytb
                    If ytb < dm(i) - 0.0001 Then
                        N = N + 1

                        pm(N) = arm(i) * py(i) - pm(i)
                        ycm(N) = ybar + 0.5 * (dm(i) - ytb)
                    End If
                    Exit For
                End If

            Next i
        End If
        ' Forces below the axis add and those above subtract, giving the moment of the balanced
        ' couple.
        m_partial = 0.0
        For i = 1 To N
            If ycm(i) >= ybar Then
                m_partial = m_partial + pm(i) * ycm(i)
            Else
                m_partial = m_partial - pm(i) * ycm(i)
            End If
        Next i
        ' N·mm to kNm.
        m_partial = m_partial * 0.000001
    End Sub

#End Region


    ''' <summary>
    ''' Mesh steel factor. Example: 450 °C gives 0.94 + (0.67 − 0.94)·0.5 = 0.805.
    ''' </summary>
    Function ktheta_s(ByRef t As Double) As Double
        Dim k(12) As Single
        ttt = t
        k(1) = 1
        k(2) = 1
        k(3) = 1
        k(4) = 0.94
        k(5) = 0.67
        k(6) = 0.4
        k(7) = 0.12
        k(8) = 0.11
        k(9) = 0.08
        k(10) = 0.05
        k(11) = 0.03
        k(12) = 0
        'linear interpolation between 100 degree intervals in the above table
        If ttt < 100.01 Then ttt = 100.01
        If ttt > 1200 Then ttt = 1199

        i = Int(ttt / 100)
        ktheta_s = k(i) + (k(i + 1) - k(i)) * (ttt - i * 100) / 100
    End Function


#Region "CritTemperature"

    ''' <summary>
    ''' Finds for each edge beam the uniform steel temperature at which its hot moment over its cold
    ''' moment MRd meets its load ratio, with the concrete kept at 20 °C. The search steps from 400
    ''' °C by 100 °C, halving the step at each reversal, until within 0.5% or at the 1200 °C cap.
    ''' </summary>
    Public Sub CritTemperature()


        Dim dth As Double
        Dim l1, bb As Double
        Dim N As Integer
        Dim connector_fac As Double
        Dim ratio_k As Double
        Dim zz As Integer
        Dim uf As Double
        Dim SumMb As Double
        Dim ybar, m_partial As Double


        For zz = 1 To 4

            'This routine calculates the critical temperature of each edge beam
            'output in Theta_crit(zz)

            If Not (FirstPass) Then

                ' Beams 1 and 3 are loaded by Mb2_Reqd, beams 2 and 4 by Mb1_Reqd; the ratio is
                ' capped at 1 for the search.
                If zz = 1 Or zz = 3 Then
                    LR(zz) = Mb2_Reqd / MRd(zz)
                ElseIf zz = 2 Or zz = 4 Then
                    LR(zz) = Mb1_Reqd / MRd(zz)
                End If

                If LR(zz) > 1 Then LR(zz) = 1

            ElseIf FirstPass Then
                LR(zz) = LoadLevel(zz)
            End If


            ' Example with a load ratio of 0.5: the starting uf of 1 gives 2, so the temperature
            ' rises to 500; if uf then falls to 0.42 the ratio 0.84 reverses the direction with a
            ' 50 °C step, and so on.
            dth = 100.0

            Theta_a(zz) = 400.0


            uf = 1.0
            ratio_k = -1.0

            ' A load ratio of zero makes uf/LR infinite, so the search climbs to the cap.
            Do Until uf / LR(zz) > 0.995 And uf / LR(zz) < 1.005 OrElse Theta_a(zz) >= 1199.9

                If uf / LR(zz) < 1 Then
                    If ratio_k = -1 Then dth = dth / 2.0
                    ratio_k = 1
                    Theta_a(zz) = Theta_a(zz) - dth

                Else
                    If uf / LR(zz) > 1 Then
                        If ratio_k = 1 Then dth = dth / 2.0
                        Theta_a(zz) = Theta_a(zz) + dth
                        ratio_k = -1
                    End If
                End If
                If Theta_a(zz) > 1199.9 Then Theta_a(zz) = 1199.9

                l1 = Max(20, 0.4 * Theta_a(zz))

                bb = sh_con(zz)

                If CompoFlag(zz) Then

                    opmm(1) = 2
                    pycold(1) = fc
                    Theta(1) = 20.0
                    opyyy(1) = 0.0
                    opwe(1) = eff_width(zz) * 1000.0
                    opde(1) = slab_depth - deck_depth
                    opmm(2) = 1
                    pycold(2) = sy(zz)
                    Theta(2) = Theta_a(zz)

                    opyyy(2) = slab_depth
                    opwe(2) = Bf(zz)
                    opde(2) = Tf(zz)


                    If a_0(zz) <= 0 Then
                        N = 4
                        opmm(3) = 1
                        pycold(3) = sy(zz)
                        Theta(3) = Theta_a(zz)
                        opyyy(3) = opyyy(2) + Tf(zz)
                        opwe(3) = tw(zz)
                        opde(3) = d_w(zz)
                        opmm(4) = 1
                        pycold(4) = sy(zz)
                        Theta(4) = Theta_a(zz)
                        opyyy(4) = opyyy(3) + d_w(zz)
                        opwe(4) = Bf(zz)
                        opde(4) = Tf(zz)
                    Else
                        N = 5
                        opmm(3) = 1
                        pycold(3) = sy(zz)
                        Theta(3) = Theta_a(zz)
                        opyyy(3) = opyyy(2) + opde(2)
                        opwe(3) = tw(zz)
                        ' Cellular edge beams split hcb less two flanges and the opening into two
                        ' equal web strips.
                        opde(3) = (hcb(zz) - 2 * Tf(zz) - a_0(zz)) / 2
                        opmm(4) = 1
                        pycold(4) = sy(zz)
                        Theta(4) = Theta_a(zz)
                        opyyy(4) = opyyy(3) + opde(3) + a_0(zz)
                        opwe(4) = tw(zz)
                        opde(4) = opde(3)

                        opmm(5) = 1
                        pycold(5) = sy(zz)
                        Theta(5) = Theta_a(zz)

                        opyyy(5) = opyyy(4) + opde(4)

                        opwe(5) = Bf(zz)

                        opde(5) = Tf(zz)
                    End If

                ElseIf Not (CompoFlag(zz)) Then


                    opmm(1) = 1
                    pycold(1) = sy(zz)
                    Theta(1) = Theta_a(zz)

                    opyyy(1) = 0.0
                    opwe(1) = Bf(zz)
                    opde(1) = Tf(zz)

                    If a_0(zz) <= 0 Then
                        N = 3
                        opmm(2) = 1
                        pycold(2) = sy(zz)
                        Theta(2) = Theta_a(zz)
                        opyyy(2) = opyyy(1) + Tf(zz)
                        opwe(2) = tw(zz)
                        opde(2) = d_w(zz)
                        opmm(3) = 1
                        pycold(3) = sy(zz)
                        Theta(3) = Theta_a(zz)
                        opyyy(3) = opyyy(2) + d_w(zz)
                        opwe(3) = Bf(zz)
                        opde(3) = Tf(zz)
                    Else
                        N = 4
                        opmm(2) = 1
                        pycold(2) = sy(zz)
                        Theta(2) = Theta_a(zz)
                        opyyy(2) = opyyy(1) + opde(1)
                        opwe(2) = tw(zz)
                        opde(2) = (hcb(zz) - 2 * Tf(zz) - a_0(zz)) / 2
                        opmm(3) = 1
                        pycold(3) = sy(zz)
                        Theta(3) = Theta_a(zz)
                        opyyy(3) = opyyy(2) + opde(2) + a_0(zz)
                        opwe(3) = tw(zz)
                        opde(3) = opde(2)
                        opmm(4) = 1
                        pycold(4) = sy(zz)
                        Theta(4) = Theta_a(zz)

                        opyyy(4) = opyyy(3) + opde(3)
                        opwe(4) = Bf(zz)

                        opde(4) = Tf(zz)
                    End If

                End If

                ' SumMb keeps the concrete strip force and SumMb1 the total steel force.
                For j = 1 To N
                    If opmm(j) <> 1 Then
                        SumMb = pycold(j) * opwe(j) * opde(j)
                    End If
                Next j
                Dim SumMb1 As Double

                SumMb1 = 0
                For i = 1 To N
                    If opmm(i) = 1 Then
                        SumMb1 = SumMb1 + pycold(i) * opwe(i) * opde(i)
                    End If

                Next i

                ' The connector factor uses 80% of the steel temperature, as in Capacity.
                l1 = Max(20, 0.8 * Theta_a(zz))
                connector_fac = ktheta_v(l1)
                bb = Min(1.0, bb * connector_fac * gammaM_shear_cold / (ktheta_a(Theta_a(zz)) * gammaM_steel_cold))

                l1 = bb * Min(SumMb1, SumMb)

                For j = 1 To N
                    mat(j) = opmm(j)
                    If mat(j) <> 1 Then
                        py(j) = pycold(j) * ktheta_c(Theta(j))
                    Else
                        py(j) = pycold(j) * ktheta_a(Theta(j))
                    End If

                    YYm(j) = opyyy(j)
                    wwm(j) = opwe(j)
                    ddm(j) = opde(j)

                Next


                mhot_GB(N, l1, ybar, m_partial, 0)
                MfiRd(zz) = m_partial
                ' Hot over cold moment, capped at 1.
                uf = MfiRd(zz) / MRd(zz)
                If uf > 1 Then uf = 1

            Loop


            ' The ratio is formed again without the cap, so values above 1 show in LR and the Side
            ' fields.
            If Not (FirstPass) Then

                If zz = 1 Or zz = 3 Then
                    LR(zz) = Mb2_Reqd / MRd(zz)
                ElseIf zz = 2 Or zz = 4 Then
                    LR(zz) = Mb1_Reqd / MRd(zz)

                End If

            End If

            If Theta_a(zz) >= 1199.9 Then Theta_a(zz) = 1200

            ' When the ratio was capped at 1, the first check passes with uf 1 and leaves 400 °C;
            ' such a beam with an uncapped ratio above 1 is reported at 20 °C below.
            Theta_crit(zz) = Theta_a(zz)

            'in case the load ratio is more than 1
            If Abs(Theta_crit(zz) - 400) <= 0.0001 AndAlso LR(zz) > 1 Then Theta_crit(zz) = 20

        Next ' For zz = 1 To 4


    End Sub

#End Region

#Region "FRACOF MODULES"

#Region "RectFailure"
    ''' <summary>
    ''' Moments the edge beams must carry for the panel to hold Envelope_Load: the panel load less
    ''' the mesh moments. Critical temperatures follow from them. SpanMinusSideBeams and
    ''' L_Minus_Half_Beam_Flange are the spans less the slab widths acting with composite edge
    ''' beams.
    ''' </summary>
    Public Sub RectFailure(ByRef Envelope_Load As Double)


        ' Example: span1 9 with composite side 2 not at an edge and effective width 1.5 gives 9 −
        ' 0.75 = 8.25; a non-composite side 4 leaves it.
        Dim SpanMinusSideBeams As Double = span1
        Dim L_Minus_Half_Beam_Flange As Double

        If CompoFlag(2) = True And EdgeFlag(2) = False Then
            SpanMinusSideBeams = SpanMinusSideBeams - (eff_width(2) / 2)
        ElseIf CompoFlag(2) = True And EdgeFlag(2) = True Then
            SpanMinusSideBeams = SpanMinusSideBeams - eff_width(2)
        ElseIf CompoFlag(2) = False Then
            SpanMinusSideBeams = SpanMinusSideBeams
        End If
        If CompoFlag(4) = True And EdgeFlag(4) = False Then
            SpanMinusSideBeams = SpanMinusSideBeams - (eff_width(4) / 2)
        ElseIf CompoFlag(4) = True And EdgeFlag(4) = True Then
            SpanMinusSideBeams = SpanMinusSideBeams - eff_width(4)
        ElseIf CompoFlag(4) = False Then
            SpanMinusSideBeams = SpanMinusSideBeams
        End If

        ' Example: span2 6 less one internal beam width of 2.25 gives 3.75 before the sides 1 and
        ' 3 reductions.
        If HotBeamCompoFlag = True Then
            L_Minus_Half_Beam_Flange = span2 - numbeam * eff_width(5)
        ElseIf HotBeamCompoFlag = False Then
            L_Minus_Half_Beam_Flange = span2
        End If

        If CompoFlag(1) = True And EdgeFlag(1) = False Then
            L_Minus_Half_Beam_Flange = L_Minus_Half_Beam_Flange - (eff_width(1) / 2)
        ElseIf CompoFlag(1) = True And EdgeFlag(1) = True Then
            L_Minus_Half_Beam_Flange = L_Minus_Half_Beam_Flange - eff_width(1)
        ElseIf CompoFlag(1) = False Then
            L_Minus_Half_Beam_Flange = L_Minus_Half_Beam_Flange
        End If
        If CompoFlag(3) = True And EdgeFlag(3) = False Then
            L_Minus_Half_Beam_Flange = L_Minus_Half_Beam_Flange - (eff_width(3) / 2)
        ElseIf CompoFlag(3) = True And EdgeFlag(3) = True Then
            L_Minus_Half_Beam_Flange = L_Minus_Half_Beam_Flange - eff_width(3)
        ElseIf CompoFlag(3) = False Then
            L_Minus_Half_Beam_Flange = L_Minus_Half_Beam_Flange
        End If

        'define summation terms for required top and bottom beams
        'take into account edge effect on span

        If EdgeFlag(2) = True And EdgeFlag(4) = True Then
            ' Divided by 16 when both opposite sides are edge beams, otherwise by 12. Example:
            ' load 5, span1 9, span2 6, Mshort 10 and SpanMinusSideBeams 9 give (1620 - 720) / 12
            ' = 75 kNm.
            Mb1_Reqd = (Envelope_Load * span1 * span2 ^ 2 - 8 * Mshort * SpanMinusSideBeams) / 16
        ElseIf EdgeFlag(2) = False Or EdgeFlag(4) = False Then
            ' With at most one edge beam on sides 2 and 4 the remaining moment is shared with
            ' divisor 12.
            Mb1_Reqd = (Envelope_Load * span1 * span2 ^ 2 - 8 * Mshort * SpanMinusSideBeams) / 12
        End If
        If EdgeFlag(1) = True And EdgeFlag(3) = True Then

            ' The internal beams' hot moments are subtracted too. Example with divisor 12: (5·81·6
            ' − 8·4.16·3.75 − 8·200·1)/12 = (2430 − 124.8 − 1600)/12 = 58.8 kNm.
            Mb2_Reqd = (Envelope_Load * span1 ^ 2 * span2 - 8 * Mlong * L_Minus_Half_Beam_Flange - _
             8 * MfiRd(5) * numbeam) / 16

        ElseIf EdgeFlag(1) = False Or EdgeFlag(3) = False Then

            Mb2_Reqd = (Envelope_Load * span1 ^ 2 * span2 - 8 * Mlong * L_Minus_Half_Beam_Flange - _
            8 * MfiRd(5) * numbeam) / 12
        End If

        ' Negative demands mean the mesh and internal beams alone carry the envelope.
        If Mb1_Reqd < 0 Then Mb1_Reqd = 0
        If Mb2_Reqd < 0 Then Mb2_Reqd = 0

        ' FirstPass is already False here, so CritTemperature works from these required moments.
        CritTemperature()

    End Sub
#End Region
#End Region

End Class
End Namespace
