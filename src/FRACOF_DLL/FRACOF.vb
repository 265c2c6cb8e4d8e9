' Wraps a CalcEngine instance in a COM-visible class: callers set inputs one property at a time,
' run one of three analyses and read results back by property. The write-only input properties
' only store values in private fields; nothing reaches the engine until AnalyseUDF, AnalyseISOFire
' or AnalyseUsingParametricFire copies those fields into it. Each analysis then derives per-beam
' section factors, runs the engine and copies its result arrays and scalars back into private
' fields. The read-only properties serve those copies, so they hold meaningful data only after an
' analysis call, and Clear returns inputs and outputs to zero or to each enum's first member.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace FRACOF_DLL

    ''' <summary>
    ''' This Component Object Model (COM) class performs tasks to analyse fire resistance of composite floor using FRACOF method.
    ''' </summary>
    ''' <remarks></remarks>
    <ComClass(), ProgId("CALLAREL11.FRACOF")> Public Class FRACOF

#Region "--------------------ENUMERATIONS-------------------------------------"

#Region "Beam Section Type Enumeration "
        ''' <summary>
        ''' Represents the BEAM_SECTION_TYPE parameter which can be either UKB or UKC.
        ''' </summary>
        ''' <remarks></remarks>
        Enum BEAM_SECTION_TYPE_ENUM As Integer
            ''' <summary>
            ''' Beam section type is UKB.
            ''' </summary>
            ''' <remarks></remarks>
            UKB = 0
            ''' <summary>
            ''' Beam section type is UKC.
            ''' </summary>
            ''' <remarks></remarks>
            UKC = 1
        End Enum

#End Region

#Region "Concrete Type Enumeration"
        ''' <summary>
        ''' Represents the Concrete Type parameter which can be either Normal Weight or Light Weight
        ''' </summary>
        ''' <remarks></remarks>
        Enum CONCRETE_TYPE_ENUM As Integer
            ''' <summary>
            ''' Normal weight Concrete
            ''' </summary>
            ''' <remarks></remarks>
            NW = 0

            ''' <summary>
            ''' Light weight Concrete 
            ''' </summary>
            ''' <remarks></remarks>
            LW = 1
        End Enum
#End Region


#Region "Deck Type Enumeration"
        ''' <summary>
        ''' Represents the type of metal deck.
        ''' </summary>
        ''' <remarks></remarks>
        Enum DECK_TYPE_ENUM As Integer
            ''' <summary>
            ''' Metal deck type is trapezoidal.
            ''' </summary>
            ''' <remarks></remarks>
            Trapezoidal = 0

            ''' <summary>
            ''' Metal deck type is Re-entrant.
            ''' </summary>
            ''' <remarks></remarks>
            Re_entrant = 1

        End Enum
#End Region
#Region "Growth Rates Enumeration"
        ''' <summary>
        ''' Fire growth rate ( slow fire development , medium fire development or fast fire development)
        ''' </summary>
        ''' <remarks></remarks>
        Enum GROWTH_RATES_ENUM As Integer
            ''' <summary>
            ''' Slow rate of fire development
            ''' </summary>
            ''' <remarks></remarks>
            Slow
            ''' <summary>
            ''' Medium rate of fire development
            ''' </summary>
            ''' <remarks></remarks>
            Medium
            ''' <summary>
            ''' Fast rate of fire development
            ''' </summary>
            ''' <remarks></remarks>
            Fast
        End Enum
#End Region

#End Region

#Region "Error Messages"
        ''' <summary>
        ''' Messages used by the three enum setters when a value outside the named members arrives.
        ''' COM callers pass plain integers, so a value such as 2 for conc_type can reach a setter,
        ''' and it is rejected there.
        ''' </summary>
        Private Const ERR_MESSAGE1 As String = "The value of conctype should be either 0 - NW or 1 - LW"
        Private Const ERR_MESSAGE2 As String = "The value of deck_type should be either 0 - Trapezoidal or 1 - Re_entrant"
        Private Const ERR_MESSAGE3 As String = "The value of growthrate should be either 0 - Slow or 1 - Medium or 2 - fast"
        Private Const ERR_MESSAGE4 As String = "The value of x not supplied."
        ''' <summary>
        ''' Messages used by AnalyseUDF while it reads the data file. EXC_MESSAGE1 and EXC_MESSAGE3
        ''' get the offending line number or numbers appended; EXC_MESSAGE2 is used as it stands,
        ''' with no line number.
        ''' </summary>
        Private Const EXC_MESSAGE1 As String = "File contains wrong data in line: "
        Private Const EXC_MESSAGE2 As String = "All inputs must be positive."
        Private Const EXC_MESSAGE3 As String = "Data file must have ascending time steps. Please check lines: "
#End Region


        ''' <summary>
        ''' The calculation engine. It is created once in the constructor and reused by every
        ''' analysis call on this instance, so values written into it by one call, including the UDF
        ''' time and temperature arrays, stay there until a later call or Clear overwrites or erases
        ''' them.
        ''' </summary>
        Private cl As CalcEngine

        ''' <summary>
        ''' This Function Extracts and returns the Version Number of the Fracof in Human Readable Format.
        ''' </summary>
        ''' <value>Version Number</value>
        ''' <returns>String </returns>
        ''' <remarks></remarks>
        ReadOnly Property GetVersion() As String
            Get
                ' Reads the version attribute of the assembly that contains this class;
                ' Version.ToString formats it as four dot-separated numbers.
                Return GetType(FRACOF).Assembly.GetName().Version.ToString
            End Get
        End Property


        ''' <summary>
        ''' The engine must exist before Clear runs, because Clear writes cl.UDFD_Count and erases
        ''' the engine's UDF arrays and would fail on a Nothing reference.
        ''' </summary>
        Sub New()
            cl = New CalcEngine


            Clear()
        End Sub

#Region "Property Wrappers"
#Region "Beam Section properties"

#Region "Param(s) defined for UDF Analysis"

        ''' <summary>
        ''' Compartment geometry and opening inputs. Only AnalyseUDF and AnalyseUsingParametricFire
        ''' pass them to the engine; AnalyseISOFire leaves them out.
        ''' </summary>
        Private v_Lc As Double              ' length of compartment (window side) (m)
        Private v_Bc As Double              ' breadth of compartment (back side) (m)
        Private v_Hc As Double              ' height of compartment (m)
        Private v_HW As Double              ' window cut-off (m)
        Private v_Lw As Double              ' window cut-off length (m)
        Private v_window_percent As Double  ' percentage of window opening (%)

        ''' <summary>
        ''' Fire load inputs, sent by the same two analyses as the compartment geometry and reset to
        ''' 0 by Clear.
        ''' </summary>
        Private v_qf As Double              ' fire imposed load density   (MJ/m^2 floor area)
        Private v_Bfac As Double            ' thermal response factor (J/m^2.s^0.5.K)
        Private v_combustion_factor As Double ' combustion efficiency (USE 0.8)

        ''' <summary>
        ''' The growth_rate setter limits this to Slow, Medium or Fast, and Clear resets it to Slow,
        ''' the 0 member.
        ''' </summary>
        Private v_growth_rate As GROWTH_RATES_ENUM


#End Region

#Region "Constants which can be set only once "


        ''' <summary>
        ''' Stored as a Double and passed straight to cl.numbeam by all three analyses with no range
        ''' check.
        ''' </summary>
        Private v_numbeam As Double

        ''' <summary>
        ''' Only AnalyseISOFire sends this to the engine. AnalyseUDF derives the engine's time limit
        ''' from the last time in the data file instead, and AnalyseUsingParametricFire does not
        ''' assign cl.time_limit.
        ''' </summary>
        Private v_time_limit As Integer

#End Region
#Region "Beam Properties (for 5 beams)"
        ''' <summary>
        ''' Flange widths per beam. Sides A to D become engine index 1 to 4 and the Unprotected beam
        ''' becomes index 5; the same A–D/Unprotected to 1–5 mapping holds for every per-beam group
        ''' of fields below.
        ''' </summary>
        Private v_SideASectionWidth As Double
        Private v_SideBSectionWidth As Double
        Private v_SideCSectionWidth As Double
        Private v_SideDSectionWidth As Double
        Private v_UnprotectedSectionWidth As Double
        ''' <summary>
        ''' Top and bottom tee widths of the Unprotected beam. They are used only at index 5 and
        ''' only in the branches taken when a cell diameter is set; the uSec2Width property fills
        ''' Top and uSec1Width fills Bot.
        ''' </summary>
        Private v_UnprotectedTopWidth As Double
        Private v_UnprotectedBotWidth As Double


        ''' <summary>
        ''' Web thicknesses. For a solid web the analyses compute Avw1 as 2000 divided by this
        ''' value, so a zero thickness gives a Double infinity rather than an exception.
        ''' </summary>
        Private v_SideAWebThickness As Double
        Private v_SideBWebThickness As Double
        Private v_SideCWebThickness As Double
        Private v_SideDWebThickness As Double
        Private v_UnprotectedWebThickness As Double
        Private v_UnprotectedTopWebThickness As Double
        Private v_UnprotectedBotWebThickness As Double


        ''' <summary>
        ''' Flange thicknesses. They enter the flange section factors Avf1 and Avf2 and are
        ''' subtracted twice from the section depth to give the clear web depth d_w.
        ''' </summary>
        Private v_SideAFlangeThickness As Double
        Private v_SideBFlangeThickness As Double
        Private v_SideCFlangeThickness As Double
        Private v_SideDFlangeThickness As Double
        Private v_UnprotectedFlangeThickness As Double
        Private v_UnprotectedTopFlangeThickness As Double
        Private v_UnprotectedBotFlangeThickness As Double


        Private v_SideASectionDepth As Double 'This value is repeated as in some cases, the depth of side beam =depth of the corrugated flange +depth of flange of UB/UC
        'We are only using fourth beam as corrugated beam for though backward compatibility is maintained by using individual beams depth
        Private v_UnprotectedSectionDepth As Double
        ''' <summary>
        ''' Overall depths of sides B to D. As for side A, the analyses subtract two flange
        ''' thicknesses from each to get d_w.
        ''' </summary>
        Private v_SideBSectionDepth As Double
        Private v_SideCSectionDepth As Double
        Private v_SideDSectionDepth As Double
        ''' <summary>
        ''' Top and bottom tee depths of the Unprotected beam. The analyses set the engine's hcb(5)
        ''' to their sum and take the flange thickness and half the cell diameter off each to get
        ''' the tee web heights.
        ''' </summary>
        Private v_UnprotectedTopDepth As Double
        Private v_UnprotectedBotDepth As Double
        ''' <summary>
        ''' Cell diameter of the Unprotected beam. A value above zero switches index 5 from the
        ''' solid-web formulas to the tee formulas for the web factors and ksh; the flange factor
        ''' Avf2 switches only above 0.00001.
        ''' </summary>
        Private v_UnprotectedCellDiameter As Double
#End Region
        ''' <summary>
        ''' Steel strengths per beam, sent to the engine's sy array with the Unprotected beam at
        ''' index 5.
        ''' </summary>
        Private v_Unprotected_fy As Double
        Private v_SideA_fy As Double
        Private v_SideB_fy As Double
        Private v_SideC_fy As Double
        Private v_SideD_fy As Double

        ''' <summary>
        ''' Shear connection values. For sides A to D the analyses send these only when the matching
        ''' CompoFlag is True and send 0 otherwise, while v_ush_con is always sent for index 5.
        ''' </summary>
        Private v_ush_con As Double
        Private v_SideAsh_con As Double
        Private v_SideBsh_con As Double
        Private v_SideCsh_con As Double
        Private v_SideDsh_con As Double


        ''' <summary>
        ''' Edge flags for sides A to D. The analyses always set the engine's index 5 edge flag to
        ''' False.
        ''' </summary>
        Private v_SideAEdgeFlag As Boolean
        Private v_SideBEdgeFlag As Boolean
        Private v_SideCEdgeFlag As Boolean
        Private v_SideDEdgeFlag As Boolean


        ''' <summary>
        ''' Composite flags for sides A to D. They decide whether each side's shear connection or 0
        ''' is sent and are also passed on directly; index 5 is always marked composite.
        ''' </summary>
        Private v_SideACompoFlag As Boolean
        Private v_SideBCompoFlag As Boolean
        Private v_SideCCompoFlag As Boolean
        Private v_SideDCompoFlag As Boolean

#End Region
#Region "Slab Properties"
        ''' <summary>
        ''' Slab, deck, mesh and load-combination inputs. All three analyses pass these to the
        ''' engine field by field, with no checks beyond the enum setters.
        ''' </summary>
        Private v_span1 As Double
        Private v_slab_depth As Double
        Private v_span2 As Double                            'Orthogonal to span1
        ''' <summary>
        ''' Checked by the conc_type setter to be NW or LW; Clear resets it to NW.
        ''' </summary>
        Private v_conc_type As CONCRETE_TYPE_ENUM
        Private v_fck As Double
        ''' <summary>
        ''' An Integer, unlike the other slab inputs, and forwarded to cl.conclambda without any
        ''' checks.
        ''' </summary>
        Private v_conc_lambda As Integer
        Private v_deck_type As DECK_TYPE_ENUM
        Private v_deck_depth As Double
        ''' <summary>
        ''' The divisor in the deck_bot / deck_trug ratio that chooses between the four-face and
        ''' three-face section-factor formulas at the 0.85 threshold in each analysis.
        ''' </summary>
        Private v_deck_trug As Double
        Private v_deck_top As Double
        Private v_deck_bot As Double
        Private v_deck_stiff_height As Double
        ''' <summary>
        ''' Sent as cl.mesh_axis; the field name and setter name agree, unlike the tee-section
        ''' inputs.
        ''' </summary>
        Private v_mesh_axis As Double                            'reinf distance from axis
        ''' <summary>
        ''' Upper and lower mesh areas, passed unchanged to the engine's mesh_area_max and
        ''' mesh_area_min.
        ''' </summary>
        Private v_mesh_area_max As Double
        Private v_mesh_area_min As Double
        Private v_mesh_strength As Double
        Private v_slab_weight As Double
        ''' <summary>
        ''' Load-combination inputs. Each pair of act and fac values is sent as two separate engine
        ''' fields.
        ''' </summary>
        Private v_lead_var_act As Double
        Private v_lead_var_fac As Double
        Private v_cold_perm As Double
        Private v_othr_var_act As Double
        Private v_othr_var_fac As Double
#End Region
#Region "Output variables managed by the DLL"
        'The variables below are not for direct property access but are inputs to CalcEngine
        Private v_count As Integer
        ''' <summary>
        ''' Highest index of the second result set. Both counts are upper bounds, not lengths: each
        ''' result array runs from index 0 to its count.
        ''' </summary>
        Private v_count2 As Integer
        ''' <summary>
        ''' First-set result arrays, copied out of the engine after an analysis and each sized 0 to
        ''' v_count. They are separate arrays, so later changes to the engine's arrays do not reach
        ''' them until the next analysis reallocates them.
        ''' </summary>
        Private v_TimeIntervals() As Double

        ''' <summary>
        ''' Temperature series of the first result set, one entry per time index, filled by
        ''' Array.Copy from the engine's arrays of the same names.
        ''' </summary>
        Private v_beam_temps() As Double
        Private v_upfl_temps() As Double
        Private v_upw_temps() As Double
        Private v_low_temps() As Double
        Private v_lofl_temps() As Double
        Private v_mesh_temps() As Double
        Private v_slabtop_temps() As Double
        Private v_slabbot_temps() As Double


        ''' <summary>
        ''' Capacity and load series of the first result set, copied with the same 0 to v_count
        ''' indexing as the temperatures.
        ''' </summary>
        Private v_beam_hot_capacities() As Double
        Private v_cgb_ws() As Double
        Private v_slab_yields() As Double
        Private v_enhancements() As Double '-slabcaps/total_plate_capacites

        Private v_slabcaps() As Double
        Private v_total_plate_capacities() As Double
        Private v_ufs() As Double
        Private v_fire_temps() As Double
        'Call these arrays compartment 2 buy they store the values if two layers are present else empty
        Private v_TimeIntervals2() As Double

        ''' <summary>
        ''' Second-set result arrays. They are filled from the engine's arrays with a 2 suffix only
        ''' when cl.Count2 is above zero; otherwise they keep what they held before the call.
        ''' </summary>
        Private v_beam_temps2() As Double
        Private v_upfl_temps2() As Double
        Private v_upw_temps2() As Double
        Private v_low_temps2() As Double
        Private v_lofl_temps2() As Double
        Private v_mesh_temps2() As Double
        Private v_slabtop_temps2() As Double
        Private v_slabbot_temps2() As Double


        Private v_beam_hot_capacities2() As Double
        Private v_cgb_ws2() As Double
        Private v_slab_yields2() As Double
        Private v_enhancements2() As Double '-slabcaps/total_plate_capacites

        Private v_slabcaps2() As Double
        Private v_total_plate_capacities2() As Double
        Private v_ufs2() As Double
        Private v_fire_temps2() As Double
        ''' <summary>
        ''' Copied from cl.COMPFAILURE after each analysis; Clear resets it to False.
        ''' </summary>
        Private v_COMPFAILURE As Boolean

#End Region
#Region "Available only after analysis USING ANALYSE UDF"
        ''' <summary>
        ''' Copied from cl.extra after each analysis and reset to 0 by Clear.
        ''' </summary>
        Private v_extra As Double
        Private v_factored_hot As Double
        ''' <summary>
        ''' Load ratios per side, copied unchanged from the engine after each analysis.
        ''' </summary>
        Private v_SideALoadRatio As Double
        Private v_SideBLoadRatio As Double
        Private v_SideCLoadRatio As Double
        Private v_SideDLoadRatio As Double
        ''' <summary>
        ''' Critical temperatures per side, passed through nround before being stored, so they are
        ''' always whole numbers.
        ''' </summary>
        Private v_SideACriticalTemp As Double
        Private v_SideBCriticalTemp As Double
        Private v_SideCCriticalTemp As Double
        Private v_SideDCriticalTemp As Double

        ''' <summary>
        ''' Second-set load ratios and critical temperatures, copied the same way as the first set;
        ''' the temperatures are also rounded by nround.
        ''' </summary>
        Private v_SideALoadRatio2 As Double
        Private v_SideBLoadRatio2 As Double
        Private v_SideCLoadRatio2 As Double
        Private v_SideDLoadRatio2 As Double
        Private v_SideACriticalTemp2 As Double
        Private v_SideBCriticalTemp2 As Double
        Private v_SideCCriticalTemp2 As Double
        Private v_SideDCriticalTemp2 As Double


        ''' <summary>
        ''' Copied from cl.ufmax after each analysis and served by the ufmax property.
        ''' </summary>
        Private v_ufmax As Double
        Private v_Mb1_Reqd_1 As Double '- these two values (Mb1,Mb2) defines composite beams capacity requirement according to clause 4.4.4.4
        '                            '- Mb1(MB2) defines the min. section strength requirement for the minor(major) axis 'b' respectively
        Private v_Mb2_Reqd_1 As Double
        Private v_Mb1_Reqd_2 As Double '- these two values (Mb1,Mb2) defines composite beams capacity requirement according to clause 4.4.4.4
        '                            '- Mb1(MB2) defines the min. section strength requirement for the minor(major) axis 'b' respectively
        Private v_Mb2_Reqd_2 As Double

#End Region
#End Region

#Region "Input Properties"
        ''' <summary>
        ''' Each input setter below only stores its value and has no effect until an Analyse method
        ''' copies the fields into the engine. Only the three enum setters check their value.
        ''' </summary>
        WriteOnly Property numbeam() As Double
            Set(ByVal value As Double)
                v_numbeam = value
            End Set
        End Property

        ''' <summary>
        ''' Read by AnalyseISOFire only. It is an Integer, whereas AnalyseUDF computes the engine's
        ''' time limit from the file.
        ''' </summary>
        WriteOnly Property time_limit() As Integer
            Set(ByVal value As Integer)
                v_time_limit = value
            End Set
        End Property

        ''' <summary>
        ''' Flange width of the Unprotected beam, sent as cl.Bf(5) and used in Avf1 and the
        ''' solid-flange Avf2 forms.
        ''' </summary>
        WriteOnly Property USectionWidth() As Double
            Set(ByVal value As Double)
                v_UnprotectedSectionWidth = value
            End Set
        End Property

        ''' <summary>
        ''' Sets the bottom tee width, bf1 at index 5. The uSec1 properties fill the Bot fields and
        ''' the uSec2 properties fill the Top fields.
        ''' </summary>
        WriteOnly Property uSec1Width() As Double
            Set(ByVal value As Double)
                v_UnprotectedBotWidth = value
            End Set
        End Property

        ''' <summary>
        ''' Sets the top tee width, bf2 at index 5. It becomes the flange width in Avf2 when the
        ''' cell diameter is above 0.00001.
        ''' </summary>
        WriteOnly Property uSec2Width() As Double
            Set(ByVal value As Double)
                v_UnprotectedTopWidth = value
            End Set
        End Property

        ''' <summary>
        ''' Side A flange width, sent as cl.Bf(1). Sides B to D follow the same pattern at indices 2
        ''' to 4.
        ''' </summary>
        WriteOnly Property SideASectionWidth() As Double
            Set(ByVal value As Double)
                v_SideASectionWidth = value
            End Set
        End Property

        WriteOnly Property SideBSectionWidth() As Double
            Set(ByVal value As Double)
                v_SideBSectionWidth = value
            End Set
        End Property

        WriteOnly Property SideCSectionWidth() As Double
            Set(ByVal value As Double)
                v_SideCSectionWidth = value
            End Set
        End Property

        WriteOnly Property SideDSectionWidth() As Double
            Set(ByVal value As Double)
                v_SideDSectionWidth = value
            End Set
        End Property

        ''' <summary>
        ''' Solid web thickness of the Unprotected beam. It is used at index 5 when no cell diameter
        ''' is set, both for Avw1 and in the ksh formula.
        ''' </summary>
        WriteOnly Property UWebThickness() As Double
            Set(ByVal value As Double)
                v_UnprotectedWebThickness = value
            End Set
        End Property

        ''' <summary>
        ''' Bottom tee web thickness, tw1 at index 5. It pairs with the web height hw1 in Avw1 and
        ''' is subtracted in the cellular ksh denominator.
        ''' </summary>
        WriteOnly Property uSec1WebThickness() As Double
            Set(ByVal value As Double)
                v_UnprotectedBotWebThickness = value
            End Set
        End Property

        ''' <summary>
        ''' Top tee web thickness, tw2 at index 5, paired with hw2 in Avw2.
        ''' </summary>
        WriteOnly Property uSec2WebThickness() As Double
            Set(ByVal value As Double)
                v_UnprotectedTopWebThickness = value
            End Set
        End Property

        WriteOnly Property SideAWebThickness() As Double
            Set(ByVal value As Double)
                v_SideAWebThickness = value
            End Set
        End Property

        WriteOnly Property SideBWebThickness() As Double
            Set(ByVal value As Double)
                v_SideBWebThickness = value
            End Set
        End Property

        WriteOnly Property SideCWebThickness() As Double
            Set(ByVal value As Double)
                v_SideCWebThickness = value
            End Set
        End Property

        WriteOnly Property SideDWebThickness() As Double
            Set(ByVal value As Double)
                v_SideDWebThickness = value
            End Set
        End Property

        ''' <summary>
        ''' Flange thickness of the Unprotected beam. It is also subtracted twice from USectionDepth
        ''' to form d_w(5).
        ''' </summary>
        WriteOnly Property UFlangeThickness() As Double
            Set(ByVal value As Double)
                v_UnprotectedFlangeThickness = value
            End Set
        End Property

        ''' <summary>
        ''' Bottom tee flange thickness, tf1 at index 5. It is subtracted from the bottom tee depth
        ''' when hw1 is derived.
        ''' </summary>
        WriteOnly Property uSec1FlangeThickness() As Double
            Set(ByVal value As Double)
                v_UnprotectedBotFlangeThickness = value
            End Set
        End Property

        ''' <summary>
        ''' Top tee flange thickness, Tf2 at index 5. It is subtracted from the top tee depth for
        ''' hw2 and is the flange thickness in Avf2 for cellular beams.
        ''' </summary>
        WriteOnly Property uSec2FlangeThickness() As Double
            Set(ByVal value As Double)
                v_UnprotectedTopFlangeThickness = value
            End Set
        End Property

        WriteOnly Property SideAFlangeThickness() As Double
            Set(ByVal value As Double)
                v_SideAFlangeThickness = value
            End Set
        End Property

        WriteOnly Property SideBFlangeThickness() As Double
            Set(ByVal value As Double)
                v_SideBFlangeThickness = value
            End Set
        End Property

        WriteOnly Property SideCFlangeThickness() As Double
            Set(ByVal value As Double)
                v_SideCFlangeThickness = value
            End Set
        End Property

        WriteOnly Property SideDFlangeThickness() As Double
            Set(ByVal value As Double)
                v_SideDFlangeThickness = value
            End Set
        End Property

        ''' <summary>
        ''' Full depth of the Unprotected beam. The analyses use the depth minus two flange
        ''' thicknesses, for example 400 - 2 × 10 = 380.
        ''' </summary>
        WriteOnly Property USectionDepth() As Double
            Set(ByVal value As Double)
                v_UnprotectedSectionDepth = value
            End Set
        End Property

        ''' <summary>
        ''' Bottom tee depth, h1 at index 5. hcb(5) is set to h1 + h2.
        ''' </summary>
        WriteOnly Property uSec1Depth() As Double
            Set(ByVal value As Double)
                v_UnprotectedBotDepth = value
            End Set
        End Property

        ''' <summary>
        ''' Top tee depth, h2 at index 5, the starting point for hw2.
        ''' </summary>
        WriteOnly Property uSec2Depth() As Double
            Set(ByVal value As Double)
                v_UnprotectedTopDepth = value
            End Set
        End Property

        ''' <summary>
        ''' Cell diameter, a_0 at index 5. Half of it is taken off each tee depth when hw1 and hw2
        ''' are derived, so for a 400 cell each tee loses 200.
        ''' </summary>
        WriteOnly Property uSecDiam() As Double
            Set(ByVal value As Double)
                v_UnprotectedCellDiameter = value
            End Set
        End Property

        ''' <summary>
        ''' Side A overall depth. Like the other depths, it becomes d_w(1) only after two flange
        ''' thicknesses are removed.
        ''' </summary>
        WriteOnly Property SideASectionDepth() As Double
            Set(ByVal value As Double)
                v_SideASectionDepth = value
            End Set
        End Property

        WriteOnly Property SideBSectionDepth() As Double
            Set(ByVal value As Double)
                v_SideBSectionDepth = value
            End Set
        End Property

        WriteOnly Property SideCSectionDepth() As Double
            Set(ByVal value As Double)
                v_SideCSectionDepth = value
            End Set
        End Property

        WriteOnly Property SideDSectionDepth() As Double
            Set(ByVal value As Double)
                v_SideDSectionDepth = value
            End Set
        End Property

        ''' <summary>
        ''' Steel strength of the Unprotected beam, sent as sy(5).
        ''' </summary>
        WriteOnly Property USection_fy() As Double
            Set(ByVal value As Double)
                v_Unprotected_fy = value
            End Set
        End Property

        WriteOnly Property SideA_fy() As Double
            Set(ByVal value As Double)
                v_SideA_fy = value
            End Set
        End Property

        WriteOnly Property SideB_fy() As Double
            Set(ByVal value As Double)
                v_SideB_fy = value
            End Set
        End Property

        WriteOnly Property SideC_fy() As Double
            Set(ByVal value As Double)
                v_SideC_fy = value
            End Set
        End Property

        WriteOnly Property SideD_fy() As Double
            Set(ByVal value As Double)
                v_SideD_fy = value
            End Set
        End Property

        ''' <summary>
        ''' Shear connection of the Unprotected beam. It is sent as sh_con(5) regardless of any
        ''' composite flag.
        ''' </summary>
        WriteOnly Property ush_con() As Double
            Set(ByVal value As Double)
                v_ush_con = value
            End Set
        End Property

        ''' <summary>
        ''' Side A shear connection. It is read at analysis time and sent only if SideACompoFlag is
        ''' True then, so the order in which the two properties are set does not matter.
        ''' </summary>
        WriteOnly Property SideAsh_con() As Double
            Set(ByVal value As Double)
                v_SideAsh_con = value
            End Set
        End Property

        WriteOnly Property SideBsh_con() As Double
            Set(ByVal value As Double)
                v_SideBsh_con = value
            End Set
        End Property

        WriteOnly Property SideCsh_con() As Double
            Set(ByVal value As Double)
                v_SideCsh_con = value
            End Set
        End Property

        WriteOnly Property SideDsh_con() As Double
            Set(ByVal value As Double)
                v_SideDsh_con = value
            End Set
        End Property

        ''' <summary>
        ''' Side A edge flag, passed to cl.EdgeFlag(1) as given; sides B to D map to indices 2 to 4.
        ''' </summary>
        WriteOnly Property SideAEdgeFlag() As Boolean
            Set(ByVal value As Boolean)
                v_SideAEdgeFlag = value
            End Set
        End Property

        WriteOnly Property SideBEdgeFlag() As Boolean
            Set(ByVal value As Boolean)
                v_SideBEdgeFlag = value
            End Set
        End Property

        WriteOnly Property SideCEdgeFlag() As Boolean
            Set(ByVal value As Boolean)
                v_SideCEdgeFlag = value
            End Set
        End Property

        WriteOnly Property SideDEdgeFlag() As Boolean
            Set(ByVal value As Boolean)
                v_SideDEdgeFlag = value
            End Set
        End Property

        ''' <summary>
        ''' Side A composite flag. It also decides whether SideAsh_con or 0 reaches sh_con(1).
        ''' </summary>
        WriteOnly Property SideACompoFlag() As Boolean
            Set(ByVal value As Boolean)
                v_SideACompoFlag = value
            End Set
        End Property

        WriteOnly Property SideBCompoFlag() As Boolean
            Set(ByVal value As Boolean)
                v_SideBCompoFlag = value
            End Set
        End Property

        WriteOnly Property SideCCompoFlag() As Boolean
            Set(ByVal value As Boolean)
                v_SideCCompoFlag = value
            End Set
        End Property

        WriteOnly Property SideDCompoFlag() As Boolean
            Set(ByVal value As Boolean)
                v_SideDCompoFlag = value
            End Set
        End Property

        ''' <summary>
        ''' First slab span, passed to cl.span1. span2 is sent alongside it in every analysis.
        ''' </summary>
        WriteOnly Property span1() As Double
            Set(ByVal value As Double)
                v_span1 = value
            End Set
        End Property

        WriteOnly Property span2() As Double
            Set(ByVal value As Double)
                v_span2 = value
            End Set
        End Property

        WriteOnly Property slab_depth() As Double
            Set(ByVal value As Double)
                v_slab_depth = value
            End Set
        End Property

        ''' <summary>
        ''' Rejects any integer other than NW (0) or LW (1) with ArgumentOutOfRangeException before
        ''' storing, so a bad call leaves the previous concrete type in place.
        ''' </summary>
        WriteOnly Property conc_type() As CONCRETE_TYPE_ENUM
            Set(ByVal value As CONCRETE_TYPE_ENUM)
                If Not (value = CONCRETE_TYPE_ENUM.NW Or value = CONCRETE_TYPE_ENUM.LW) Then Throw New ArgumentOutOfRangeException(ERR_MESSAGE1)
                v_conc_type = value
            End Set
        End Property

        WriteOnly Property fck() As Double
            Set(ByVal value As Double)
                v_fck = value
            End Set
        End Property

        WriteOnly Property conc_lambda() As Integer
            Set(ByVal value As Integer)
                v_conc_lambda = value
            End Set
        End Property

        ''' <summary>
        ''' Accepts only Trapezoidal (0) or Re_entrant (1). On any other value the exception is
        ''' thrown and v_deck_type keeps its previous value.
        ''' </summary>
        WriteOnly Property deck_type() As DECK_TYPE_ENUM
            Set(ByVal value As DECK_TYPE_ENUM)
                If Not (value = DECK_TYPE_ENUM.Trapezoidal Or value = DECK_TYPE_ENUM.Re_entrant) Then Throw New ArgumentOutOfRangeException(ERR_MESSAGE2)
                v_deck_type = value
            End Set
        End Property

        ''' <summary>
        ''' A value of 0 or less makes every analysis treat the upper flange and web as having no
        ''' deck, so the three-face Avf2 and Avw2 forms are always used.
        ''' </summary>
        WriteOnly Property deck_depth() As Double
            Set(ByVal value As Double)
                v_deck_depth = value
            End Set
        End Property

        ''' <summary>
        ''' The trough value that divides deck_bot in the 0.85 ratio test. If it is zero, the Double
        ''' division gives infinity or NaN, which fails the "&lt; 0.85" test and selects the
        ''' three-face formulas.
        ''' </summary>
        WriteOnly Property deck_trug() As Double
            Set(ByVal value As Double)
                v_deck_trug = value
            End Set
        End Property

        WriteOnly Property deck_top() As Double
            Set(ByVal value As Double)
                v_deck_top = value
            End Set
        End Property

        ''' <summary>
        ''' The numerator of the deck_bot / deck_trug ratio. For example, 120 / 150 = 0.8 is below
        ''' 0.85 and selects the four-face Avf2 and Avw2 forms, while 135 / 150 = 0.9 selects the
        ''' three-face forms.
        ''' </summary>
        WriteOnly Property deck_bot() As Double
            Set(ByVal value As Double)
                v_deck_bot = value
            End Set
        End Property

        WriteOnly Property deck_stiff_height() As Double
            Set(ByVal value As Double)
                v_deck_stiff_height = value
            End Set
        End Property

        ''' <summary>
        ''' Sent as cl.mesh_axis with no checks.
        ''' </summary>
        WriteOnly Property mesh_axis() As Double
            Set(ByVal value As Double)
                v_mesh_axis = value
            End Set
        End Property

        ''' <summary>
        ''' Paired with mesh_area_min; both are passed to the engine unchanged.
        ''' </summary>
        WriteOnly Property mesh_area_max() As Double
            Set(ByVal value As Double)
                v_mesh_area_max = value
            End Set
        End Property

        WriteOnly Property mesh_area_min() As Double
            Set(ByVal value As Double)
                v_mesh_area_min = value
            End Set
        End Property

        WriteOnly Property mesh_strength() As Double
            Set(ByVal value As Double)
                v_mesh_strength = value
            End Set
        End Property

        WriteOnly Property slab_weight() As Double
            Set(ByVal value As Double)
                v_slab_weight = value
            End Set
        End Property

        WriteOnly Property lead_var_act() As Double
            Set(ByVal value As Double)
                v_lead_var_act = value
            End Set
        End Property

        WriteOnly Property lead_var_fac() As Double
            Set(ByVal value As Double)
                v_lead_var_fac = value
            End Set
        End Property

        WriteOnly Property cold_perm() As Double
            Set(ByVal value As Double)
                v_cold_perm = value
            End Set
        End Property

        WriteOnly Property othr_var_act() As Double
            Set(ByVal value As Double)
                v_othr_var_act = value
            End Set
        End Property

        WriteOnly Property othr_var_fac() As Double
            Set(ByVal value As Double)
                v_othr_var_fac = value
            End Set
        End Property

        ''' <summary>
        ''' Compartment length. Like the other compartment inputs down to growth_rate, it reaches
        ''' the engine only through AnalyseUDF or AnalyseUsingParametricFire.
        ''' </summary>
        WriteOnly Property Lc() As Double
            Set(ByVal value As Double)
                v_Lc = value
            End Set
        End Property

        WriteOnly Property Bc() As Double
            Set(ByVal value As Double)
                v_Bc = value
            End Set
        End Property

        WriteOnly Property Hc() As Double
            Set(ByVal value As Double)
                v_Hc = value
            End Set
        End Property

        WriteOnly Property Hw() As Double
            Set(ByVal value As Double)
                v_HW = value
            End Set
        End Property

        WriteOnly Property Lw() As Double
            Set(ByVal value As Double)
                v_Lw = value
            End Set
        End Property

        ''' <summary>
        ''' Opening percentage, stored as given and sent as cl.window_percent.
        ''' </summary>
        WriteOnly Property window_percent() As Double
            Set(ByVal value As Double)
                v_window_percent = value
            End Set
        End Property

        ''' <summary>
        ''' Fire load density, sent as cl.qf by the UDF and parametric analyses.
        ''' </summary>
        WriteOnly Property qf() As Double
            Set(ByVal value As Double)
                v_qf = value
            End Set
        End Property

        WriteOnly Property Bfac() As Double
            Set(ByVal value As Double)
                v_Bfac = value
            End Set
        End Property

        WriteOnly Property combustion_factor() As Double
            Set(ByVal value As Double)
                v_combustion_factor = value
            End Set
        End Property

        ''' <summary>
        ''' Accepts only Slow (0), Medium (1) or Fast (2). Any other integer raises
        ''' ArgumentOutOfRangeException and leaves the stored rate unchanged.
        ''' </summary>
        WriteOnly Property growth_rate() As GROWTH_RATES_ENUM
            Set(ByVal value As GROWTH_RATES_ENUM)
                If Not (value = GROWTH_RATES_ENUM.Slow Or value = GROWTH_RATES_ENUM.Medium Or value = GROWTH_RATES_ENUM.Fast) Then Throw New ArgumentOutOfRangeException(ERR_MESSAGE3)
                v_growth_rate = value
            End Set
        End Property
#End Region

#Region "Output Properties"
        ''' <summary>
        ''' The highest valid index of the first result set, not its length: the arrays hold count +
        ''' 1 entries, at indices 0 to count. It is 0 after Clear.
        ''' </summary>
        ReadOnly Property time_intervals_count() As Integer
            Get
                Return v_count
            End Get
        End Property

        ''' <summary>
        ''' The highest index of the second result set. A value of 0 means the last analysis did not
        ''' fill the arrays with a 2 suffix.
        ''' </summary>
        ReadOnly Property time_intervals_count2() As Integer
            Get
                Return v_count2
            End Get
        End Property

        ''' <summary>
        ''' An indexed read of the copied array. An index above time_intervals_count raises
        ''' IndexOutOfRangeException; a read before any analysis, or after Clear erased the arrays,
        ''' raises NullReferenceException because the array is Nothing.
        ''' </summary>
        ReadOnly Property time_interval(ByVal Index As Integer) As Double
            Get
                Return v_TimeIntervals(Index)
            End Get
        End Property

        ''' <summary>
        ''' Reads the second time series; valid indices are 0 to time_intervals_count2.
        ''' </summary>
        ReadOnly Property time_interval2(ByVal Index As Integer) As Double
            Get
                Return v_TimeIntervals2(Index)
            End Get
        End Property

        ''' <summary>
        ''' Follows the same indexing rule as time_interval: valid indices are 0 to
        ''' time_intervals_count.
        ''' </summary>
        ReadOnly Property beam_temp(ByVal Index As Integer) As Double
            Get
                Return v_beam_temps(Index)
            End Get
        End Property

        ReadOnly Property upfl_temp(ByVal Index As Integer) As Double
            Get
                Return v_upfl_temps(Index)
            End Get
        End Property

        ReadOnly Property upw_temp(ByVal Index As Integer) As Double
            Get
                Return v_upw_temps(Index)
            End Get
        End Property

        ReadOnly Property low_temp(ByVal Index As Integer) As Double
            Get
                Return v_low_temps(Index)
            End Get
        End Property

        ReadOnly Property lofl_temp(ByVal Index As Integer) As Double
            Get
                Return v_lofl_temps(Index)
            End Get
        End Property

        ReadOnly Property mesh_temp(ByVal Index As Integer) As Double
            Get
                Return v_mesh_temps(Index)
            End Get
        End Property

        ReadOnly Property slabtop_temp(ByVal Index As Integer) As Double
            Get
                Return v_slabtop_temps(Index)
            End Get
        End Property

        ReadOnly Property slabbot_temp(ByVal Index As Integer) As Double
            Get
                Return v_slabbot_temps(Index)
            End Get
        End Property

        ''' <summary>
        ''' Another first-set series with the same 0 to time_intervals_count indexing.
        ''' </summary>
        ReadOnly Property beam_hot_capacity(ByVal Index As Integer) As Double
            Get
                Return v_beam_hot_capacities(Index)
            End Get
        End Property

        ReadOnly Property cgb_w(ByVal Index As Integer) As Double
            Get
                Return v_cgb_ws(Index)
            End Get
        End Property

        ReadOnly Property slab_yield(ByVal Index As Integer) As Double
            Get
                Return v_slab_yields(Index)
            End Get
        End Property

        ''' <summary>
        ''' Reads the copied enhancements array; index limits are the same as for the other
        ''' first-set outputs.
        ''' </summary>
        ReadOnly Property enhancement(ByVal Index As Integer) As Double
            Get
                Return v_enhancements(Index)
            End Get
        End Property

        ReadOnly Property slabcap(ByVal Index As Integer) As Double
            Get
                Return v_slabcaps(Index)
            End Get
        End Property

        ReadOnly Property total_plate_capacity(ByVal Index As Integer) As Double
            Get
                Return v_total_plate_capacities(Index)
            End Get
        End Property

        ReadOnly Property uf(ByVal Index As Integer) As Double
            Get
                Return v_ufs(Index)
            End Get
        End Property

        ''' <summary>
        ''' Fire temperatures at indices 1 to count are rounded to whole numbers by nround after
        ''' each analysis; index 0 is returned exactly as the engine gave it.
        ''' </summary>
        ReadOnly Property fire_temps(ByVal Index As Integer) As Double
            Get
                Return v_fire_temps(Index)
            End Get
        End Property

        ''' <summary>
        ''' Reads the second result set; valid indices are 0 to time_intervals_count2.
        ''' </summary>
        ReadOnly Property beam_temp2(ByVal Index As Integer) As Double
            Get
                Return v_beam_temps2(Index)
            End Get
        End Property

        ReadOnly Property upfl_temp2(ByVal Index As Integer) As Double
            Get
                Return v_upfl_temps2(Index)
            End Get
        End Property

        ReadOnly Property upw_temp2(ByVal Index As Integer) As Double
            Get
                Return v_upw_temps2(Index)
            End Get
        End Property

        ReadOnly Property low_temp2(ByVal Index As Integer) As Double
            Get
                Return v_low_temps2(Index)
            End Get
        End Property

        ReadOnly Property lofl_temp2(ByVal Index As Integer) As Double
            Get
                Return v_lofl_temps2(Index)
            End Get
        End Property

        ReadOnly Property mesh_temp2(ByVal Index As Integer) As Double
            Get
                Return v_mesh_temps2(Index)
            End Get
        End Property

        ReadOnly Property slabtop_temp2(ByVal Index As Integer) As Double
            Get
                Return v_slabtop_temps2(Index)
            End Get
        End Property

        ReadOnly Property slabbot_temp2(ByVal Index As Integer) As Double
            Get
                Return v_slabbot_temps2(Index)
            End Get
        End Property

        ReadOnly Property beam_hot_capacity2(ByVal Index As Integer) As Double
            Get
                Return v_beam_hot_capacities2(Index)
            End Get
        End Property

        ReadOnly Property cgb_w2(ByVal Index As Integer) As Double
            Get
                Return v_cgb_ws2(Index)
            End Get
        End Property

        ReadOnly Property slab_yield2(ByVal Index As Integer) As Double
            Get
                Return v_slab_yields2(Index)
            End Get
        End Property

        ReadOnly Property enhancement2(ByVal Index As Integer) As Double
            Get
                Return v_enhancements2(Index)
            End Get
        End Property

        ReadOnly Property slabcap2(ByVal Index As Integer) As Double
            Get
                Return v_slabcaps2(Index)
            End Get
        End Property

        ReadOnly Property total_plate_capacity2(ByVal Index As Integer) As Double
            Get
                Return v_total_plate_capacities2(Index)
            End Get
        End Property

        ReadOnly Property uf2(ByVal Index As Integer) As Double
            Get
                Return v_ufs2(Index)
            End Get
        End Property

        ''' <summary>
        ''' Second-set fire temperatures, rounded by nround at indices 1 to count2, with index 0
        ''' left unrounded.
        ''' </summary>
        ReadOnly Property fire_temps2(ByVal Index As Integer) As Double
            Get
                Return v_fire_temps2(Index)
            End Get
        End Property

        ''' <summary>
        ''' Copied unchanged from cl.factored_hot after an analysis; it is 0 after Clear.
        ''' </summary>
        ReadOnly Property factored_hot() As Double
            Get
                Return v_factored_hot
            End Get
        End Property

        ''' <summary>
        ''' Copied from the engine without rounding.
        ''' </summary>
        ReadOnly Property ufmax() As Double
            Get
                Return v_ufmax
            End Get
        End Property

        ''' <summary>
        ''' Load ratios are stored as the engine returns them, with no rounding.
        ''' </summary>
        ReadOnly Property SideALoadRatio() As Double
            Get
                Return v_SideALoadRatio
            End Get
        End Property

        ReadOnly Property SideBLoadRatio() As Double
            Get
                Return v_SideBLoadRatio
            End Get
        End Property

        ReadOnly Property SideCLoadRatio() As Double
            Get
                Return v_SideCLoadRatio
            End Get
        End Property

        ReadOnly Property SideDLoadRatio() As Double
            Get
                Return v_SideDLoadRatio
            End Get
        End Property

        ''' <summary>
        ''' A whole number produced by nround from cl.SideACriticalTemp; for example, 612.46 becomes
        ''' 613.
        ''' </summary>
        ReadOnly Property SideACriticalTemp() As Double
            Get
                Return v_SideACriticalTemp
            End Get
        End Property

        ReadOnly Property SideBCriticalTemp() As Double
            Get
                Return v_SideBCriticalTemp
            End Get
        End Property

        ReadOnly Property SideCCriticalTemp() As Double
            Get
                Return v_SideCCriticalTemp
            End Get
        End Property

        ReadOnly Property SideDCriticalTemp() As Double
            Get
                Return v_SideDCriticalTemp
            End Get
        End Property

        ReadOnly Property SideALoadRatio2() As Double
            Get
                Return v_SideALoadRatio2
            End Get
        End Property

        ReadOnly Property SideBLoadRatio2() As Double
            Get
                Return v_SideBLoadRatio2
            End Get
        End Property

        ReadOnly Property SideCLoadRatio2() As Double
            Get
                Return v_SideCLoadRatio2
            End Get
        End Property

        ReadOnly Property SideDLoadRatio2() As Double
            Get
                Return v_SideDLoadRatio2
            End Get
        End Property

        ''' <summary>
        ''' Second-set critical temperatures, also passed through nround.
        ''' </summary>
        ReadOnly Property SideACriticalTemp2() As Double
            Get
                Return v_SideACriticalTemp2
            End Get
        End Property

        ReadOnly Property SideBCriticalTemp2() As Double
            Get
                Return v_SideBCriticalTemp2
            End Get
        End Property

        ReadOnly Property SideCCriticalTemp2() As Double
            Get
                Return v_SideCCriticalTemp2
            End Get
        End Property

        ReadOnly Property SideDCriticalTemp2() As Double
            Get
                Return v_SideDCriticalTemp2
            End Get
        End Property

        ''' <summary>
        ''' The value of the engine's COMPFAILURE after the last analysis; it is False after Clear.
        ''' </summary>
        ReadOnly Property COMPFAILURE() As Boolean
            Get
                Return v_COMPFAILURE
            End Get
        End Property

        ''' <summary>
        ''' Copied from cl.Mb1_Reqd_1. The other three Mb properties come from the engine's matching
        ''' fields.
        ''' </summary>
        ReadOnly Property Mb1_Reqd_1() As Double
            Get
                Return v_Mb1_Reqd_1
            End Get
        End Property

        ReadOnly Property Mb2_Reqd_1() As Double
            Get
                Return v_Mb2_Reqd_1
            End Get
        End Property

        ReadOnly Property Mb1_Reqd_2() As Double
            Get
                Return v_Mb1_Reqd_2
            End Get
        End Property

        ReadOnly Property Mb2_Reqd_2() As Double
            Get
                Return v_Mb2_Reqd_2
            End Get
        End Property
#End Region

#Region "--------------------SUB/FUNCTIONS WRAPPER------------------------------"
        'ANALYSIS FUNCTIONS

        ''' <summary>
        ''' Begins analysis of composite floor - UDF Fire , using the values of passed as arguement. This subroutine also extracts the values for each time intervals and the fire temperature time from the files. 
        ''' </summary>
        ''' <param name="FilePath">String : Full path to the UDF FIle</param>
        ''' <remarks>The class Output function makes use of the Data generated as values of time_step and fire temperature time. Users of the DLL are advised to handle the exceptions generated by this function appropriately.</remarks>
        Sub AnalyseUDF(ByVal FilePath As String)
            ' The pair parsed from the current line. GetNumbers writes both by reference and sets
            ' them to 0 first.
            Dim UDFTempTheta, UDFTempTimeStep As Double
            ' This check runs first, so a missing path gives a plain "File not found." exception
            ' before any engine state is touched.
            If Not My.Computer.FileSystem.FileExists(FilePath) Then
                Throw New System.Exception("File not found.")
            End If
            ' Starts the engine's UDF series empty. The arrays are grown line by line below, and
            ' index 0 is filled with a zero origin when the first data line is accepted.
            cl.UDFD_Count = 0
            Dim ErrorMessage As String = ""
            ' The physical line number, including blank lines, used in the error messages.
            Dim LineCount As Int64 = 0
            Using stream As New StreamReader(FilePath)
                Dim line As String
                ' A post-test loop: the read that returns Nothing at end of file still passes
                ' through the body once before the While test ends the loop.
                Do
                    LineCount += 1
                    line = stream.ReadLine()
                    ' RetVal 1 means a blank line, 2 means fewer than two tokens or a non-numeric
                    ' token, and 0 means both numbers were parsed.
                    Dim RetVal As Integer = GetNumbers(line, UDFTempTimeStep, UDFTempTheta)
                    ' Blank lines are skipped and leave the series and its count unchanged.
                    If RetVal = 1 Then
                        'BLANK LINE
                    ElseIf RetVal = 2 Then
                        ' A line like "abc" or "60" stops the read with the physical line number
                        ' appended.
                        ErrorMessage = EXC_MESSAGE1 & LineCount  'NOT 2 NUMBERS
                    ElseIf UDFTempTimeStep < 0 Or UDFTempTheta < 0 Then
                        ' Both values must be zero or more; for example, "-5 100" stops the read
                        ' with EXC_MESSAGE2, which carries no line number.
                        ErrorMessage = EXC_MESSAGE2 'BOTH NUMBER SHOULD BE +VE
                    Else
                        'Everything fine!

                        cl.UDFD_Count += 1
                        ' Grows both arrays by one while keeping earlier entries, so after n
                        ' accepted lines each array holds n + 1 entries, at indices 0 to n.
                        ReDim Preserve cl.UDFD_Time_Step(0 To cl.UDFD_Count)
                        ReDim Preserve cl.UDFD_Theta(0 To cl.UDFD_Count)
                        cl.UDFD_Time_Step(cl.UDFD_Count) = UDFTempTimeStep
                        cl.UDFD_Theta(cl.UDFD_Count) = UDFTempTheta
                        ' From the second accepted line on, times must strictly increase. For
                        ' example, "60 200" followed by "60 300" fails because 60 <= 60.
                        If cl.UDFD_Count > 1 Then
                            If cl.UDFD_Time_Step(cl.UDFD_Count) <= cl.UDFD_Time_Step(cl.UDFD_Count - 1) Then
                                ' The message names the current line and the physical line just
                                ' before it.
                                ErrorMessage = EXC_MESSAGE3 & (LineCount - 1).ToString & "," & LineCount.ToString
                            End If
                        Else
                            ' On the first accepted line, index 0 becomes a (0, 0) origin. For
                            ' example, lines "60 200" and "120 400" give Time_Step {0, 60, 120},
                            ' Theta {0, 200, 400} and UDFD_Count 2.
                            cl.UDFD_Time_Step(0) = 0
                            cl.UDFD_Theta(0) = 0
                        End If
                    End If
                    ' Any error discards the partly read series before throwing, so the engine
                    ' never keeps half a file. The Using block also disposes the reader as the
                    ' exception leaves it.
                    If ErrorMessage <> "" Then
                        cl.UDFD_Count = 0
                        Erase cl.UDFD_Time_Step
                        Erase cl.UDFD_Theta
                        stream.Close()
                        Throw New System.Exception(ErrorMessage)
                    End If

                Loop While line IsNot Nothing
                stream.Close()
            End Using

            ' Everything below runs inside Try, so any failure, including one inside the engine,
            ' clears the UDF series before the error is raised again.
            Try
                ' The engine's time limit is the last time in the series divided by 60; with the
                ' trace above, 120 / 60 = 2.
                cl.time_limit = cl.UDFD_Time_Step(cl.UDFD_Count) / 60
                ' Compartment inputs, which AnalyseISOFire does not send.
                cl.Lc = v_Lc
                cl.Bc = v_Bc
                cl.Hc = v_Hc

                cl.Hw = v_HW
                cl.Lw = v_Lw
                cl.window_percent = v_window_percent

                ' Fire load, thermal response and combustion factors, copied as stored.
                cl.qf = v_qf
                cl.Bfac = v_Bfac
                cl.combustion_factor = v_combustion_factor

                cl.growthrate = v_growth_rate

                ' Slab, deck, mesh and load-combination inputs, copied the same way by all three
                ' analyses.
                cl.span1 = v_span1
                cl.span2 = v_span2
                cl.slab_depth = v_slab_depth
                cl.conctype = v_conc_type
                cl.fck = v_fck
                cl.conclambda = v_conc_lambda
                cl.deck_type = v_deck_type
                cl.deck_depth = v_deck_depth
                cl.deck_trug = v_deck_trug
                cl.deck_top = v_deck_top
                cl.deck_bot = v_deck_bot
                cl.deck_Stiff_height = v_deck_stiff_height
                cl.mesh_axis = v_mesh_axis
                cl.mesh_area_max = v_mesh_area_max
                cl.mesh_area_min = v_mesh_area_min
                cl.mesh_strength = v_mesh_strength
                cl.slab_weight = v_slab_weight
                cl.lead_var_act = v_lead_var_act
                cl.cold_perm = v_cold_perm
                cl.othr_var_act = v_othr_var_act
                cl.lead_var_fac = v_lead_var_fac
                cl.othr_var_fac = v_othr_var_fac


                ' Per-beam section data: sides A to D go to engine indices 1 to 4 and the
                ' Unprotected beam goes to 5.
                cl.numbeam = v_numbeam
                cl.Bf(1) = v_SideASectionWidth
                cl.Bf(2) = v_SideBSectionWidth
                cl.Bf(3) = v_SideCSectionWidth
                cl.Bf(4) = v_SideDSectionWidth
                cl.Bf(5) = v_UnprotectedSectionWidth
                cl.tw(1) = v_SideAWebThickness
                cl.tw(2) = v_SideBWebThickness
                cl.tw(3) = v_SideCWebThickness
                cl.tw(4) = v_SideDWebThickness
                cl.tw(5) = v_UnprotectedWebThickness
                cl.Tf(1) = v_SideAFlangeThickness
                cl.Tf(2) = v_SideBFlangeThickness
                cl.Tf(3) = v_SideCFlangeThickness
                cl.Tf(4) = v_SideDFlangeThickness
                cl.Tf(5) = v_UnprotectedFlangeThickness
                ' The clear web depth is the overall depth minus two flange thicknesses; for
                ' example, 400 - 2 × 10 = 380.
                cl.d_w(1) = v_SideASectionDepth - 2 * v_SideAFlangeThickness
                cl.d_w(2) = v_SideBSectionDepth - 2 * v_SideBFlangeThickness
                cl.d_w(3) = v_SideCSectionDepth - 2 * v_SideCFlangeThickness
                cl.d_w(4) = v_SideDSectionDepth - 2 * v_SideDFlangeThickness
                cl.d_w(5) = v_UnprotectedSectionDepth - 2 * v_UnprotectedFlangeThickness

                ' Tee data exists only at index 5. Indices 1 to 4 are zeroed in the loop below, so
                ' they always follow the solid-section formulas.
                cl.h1(5) = v_UnprotectedBotDepth
                cl.h2(5) = v_UnprotectedTopDepth
                cl.bf1(5) = v_UnprotectedBotWidth
                cl.bf2(5) = v_UnprotectedTopWidth
                cl.tf1(5) = v_UnprotectedBotFlangeThickness
                cl.Tf2(5) = v_UnprotectedTopFlangeThickness
                cl.tw1(5) = v_UnprotectedBotWebThickness
                cl.tw2(5) = v_UnprotectedTopWebThickness
                cl.a_0(5) = v_UnprotectedCellDiameter             'It is diameter of a circle which can be inscribed
                ' The combined depth of the two tees, for example 300 + 300 = 600.
                cl.hcb(5) = cl.h1(5) + cl.h2(5)


                ' Steel strengths, using the same index mapping.
                cl.sy(1) = v_SideA_fy
                cl.sy(2) = v_SideB_fy
                cl.sy(3) = v_SideC_fy
                cl.sy(4) = v_SideD_fy
                cl.sy(5) = v_Unprotected_fy

                ' Derives, for each of the five beams, the flange factors Avf1 and Avf2, the web
                ' factors and the factor ksh that the engine uses. It must run after Bf, Tf, tw,
                ' d_w and the index-5 tee data are set.
                For i = 1 To 5
                    If i < 5 Then
                        ' Clears any tee data at indices 1 to 4 so that their a_0 is 0 and every
                        ' later test takes the solid-section branch.
                        cl.a_0(i) = 0
                        cl.tf1(i) = 0
                        cl.Tf2(i) = 0
                        cl.bf1(i) = 0
                        cl.bf2(i) = 0
                        cl.h1(i) = 0
                        cl.h2(i) = 0
                    End If



                    'Calculate Avf1
                    cl.Avf1(i) = 2000.0# * (cl.Bf(i) + cl.Tf(i)) / (cl.Bf(i) * cl.Tf(i))
                    'Calculate Avf2
                    If cl.deck_depth > 0 Then 'Concrete is above the tension flange of the beam

                        ' Avf1 above is 1000 × perimeter / area of a Bf by Tf rectangle; for
                        ' example, Bf 200 and Tf 10 give 2000 × 210 / 2000 = 210. This test sends
                        ' beams 1 to 4, and beam 5 without a cell above 0.00001, to the
                        ' solid-flange forms of Avf2.
                        If Not ((i >= 5) AndAlso (cl.a_0(i) > 0.00001)) Then

                            ' Chooses by deck profile: below 0.85, all four faces of the upper
                            ' flange count; otherwise one face of width Bf is left out. A zero
                            ' deck_trug makes the ratio infinite or NaN, which fails this test.
                            If (cl.deck_bot / cl.deck_trug < 0.85) Then
                                ' The four-face form, equal to Avf1: 210 for the 200 × 10 flange.
                                cl.Avf2(i) = 2000.0# * (cl.Bf(i) + cl.Tf(i)) / (cl.Bf(i) * cl.Tf(i))
                            Else
                                ' The three-face form, which is the perimeter minus one width:
                                ' 1000 × (200 + 20) / 2000 = 110 for the same flange.
                                cl.Avf2(i) = 1000.0# * (cl.Bf(i) + 2 * cl.Tf(i)) / (cl.Bf(i) * cl.Tf(i))
                            End If
                        Else
                            ' For a cellular beam 5, the same choice is applied to the top tee
                            ' flange (bf2 by Tf2) instead of the full-section flange.
                            If (cl.deck_bot / cl.deck_trug < 0.85) Then
                                ' Four-face form for the top tee flange; for example, bf2 150 and
                                ' Tf2 10 give 2000 × 160 / 1500 ≈ 213.3.
                                cl.Avf2(i) = 2000.0# * (cl.bf2(i) + cl.Tf2(i)) / (cl.bf2(i) * cl.Tf2(i))
                            Else
                                ' Three-face form for the top tee flange; for example, 1000 × 170
                                ' / 1500 ≈ 113.3 for the same tee.
                                cl.Avf2(i) = 1000.0# * (cl.bf2(i) + 2 * cl.Tf2(i)) / (cl.bf2(i) * cl.Tf2(i))
                            End If
                        End If
                    Else
                        'Because deck_depth=0 => consider top openning without any concrete on it.
                        If cl.a_0(i) <= 0.00001 Then
                            ' With no deck, a solid flange always takes the three-face form.
                            cl.Avf2(i) = 1000.0# * (cl.Bf(i) + 2 * cl.Tf(i)) / (cl.Bf(i) * cl.Tf(i))
                        Else
                            ' With no deck, a cellular beam 5 takes the three-face form on the top
                            ' tee flange.
                            cl.Avf2(i) = 1000.0# * (cl.bf2(i) + 2 * cl.Tf2(i)) / (cl.bf2(i) * cl.Tf2(i))
                        End If
                    End If
                    'End of Calculation of Avf2

                    'calculation of avw
                    If (cl.a_0(i) > 0) Then   'Only beam 5 can have an opening
                        ' The web height of the bottom tee between the cell's mid-depth and the
                        ' flange; for example, h1 300, tf1 12 and a_0 400 give 300 - 12 - 200 =
                        ' 88. Only index 5 reaches this branch, since indices 1 to 4 have a_0 = 0.
                        cl.hw1(i) = cl.h1(5) - cl.tf1(5) - 0.5 * cl.a_0(5) 'distance from neutral axis(which is at mid of a_0) to the inner face of tension flange
                        ' Both-side perimeter over area of that web strip; with hw1 88 and tw1 8
                        ' this is 2000 × 96 / 704 ≈ 272.7.
                        cl.Avw1(i) = 2000.0# * (cl.hw1(i) + cl.tw1(i)) / (cl.hw1(i) * cl.tw1(i))
                        ' The matching web height for the top tee, computed from the top tee's
                        ' depth and flange.
                        cl.hw2(i) = cl.h2(5) - cl.Tf2(5) - 0.5 * cl.a_0(5) 'distance from neutral axis(which is at mid of a_0) to the inner face of bottom flange
                        'calculation of Avw2

                        If cl.deck_depth > 0 Then     'deck details are defined
                            ' The same 0.85 deck test used for Avf2, applied here to the top tee
                            ' web.
                            If (cl.deck_bot / cl.deck_trug < 0.85) Then
                                ' Four-face web form; for example, hw2 88 and tw2 8 give the same
                                ' ≈ 272.7 as the bottom tee.
                                cl.Avw2(i) = 2000.0# * (cl.hw2(i) + cl.tw2(i)) / (cl.hw2(i) * cl.tw2(i))
                            Else
                                ' Three-face web form, which is the perimeter minus one tw edge:
                                ' 1000 × 184 / 704 ≈ 261.4 for hw2 88 and tw2 8.
                                cl.Avw2(i) = 1000.0# * (2 * cl.hw2(i) + cl.tw2(i)) / (cl.hw2(i) * cl.tw2(i))
                            End If
                        Else                        'If deck depth is not defined at all=> there is no deck
                            ' With no deck, the top tee web always uses the three-face form.
                            cl.Avw2(i) = 1000.0# * (2 * cl.hw2(i) + cl.tw2(i)) / (cl.hw2(i) * cl.tw2(i))
                        End If
                        'calculation of ksh
                        cl.ksh(i) = 0.9 * (cl.tf1(i) + cl.Tf2(i) + 0.5 * cl.bf1(i) + Math.Sqrt((cl.hw1(i) + cl.hw2(i) + cl.a_0(i)) ^ 2.0# + 0.25 * (cl.bf1(i) - cl.bf2(i)) ^ 2.0#)) / (cl.hw1(i) + cl.hw2(i) + cl.a_0(i) + cl.bf1(i) + 0.5 * cl.bf2(i) + cl.tf1(i) + cl.Tf2(i) - cl.tw1(i))
                        'End of calculation of ksh
                    Else
                        ' For a solid web, Avw1 is 2000 / tw, the both-side web factor without the
                        ' 2000 / depth term; for example, tw 8 gives 250.
                        cl.Avw1(i) = 2000.0# / cl.tw(i)

                        ' Only the Unprotected beam gets a computed ksh; sides A to D are fixed at
                        ' 1.
                        If i = 5 Then
                            ' For example, Bf 200, Tf 10, d_w 380 and tw 8 give 0.9 × 500 / 692 ≈
                            ' 0.650.
                            cl.ksh(i) = 0.9 * (2 * cl.Tf(i) + 0.5 * cl.Bf(i) + cl.d_w(i)) / (cl.d_w(i) + 1.5 * cl.Bf(i) + 2 * cl.Tf(i) - cl.tw(i))
                        Else
                            cl.ksh(i) = 1.0#

                        End If
                    End If
                    ' Caps ksh at 1, whichever formula produced it.
                    If cl.ksh(i) > 1.0# Then cl.ksh(i) = 1.0#     'This already gives below NULL

                Next
                ' Shear connection is sent only for composite sides. A non-composite side gets 0,
                ' whatever its sh_con property holds.
                If v_SideACompoFlag = True Then 'composite action is present
                    cl.sh_con(1) = v_SideAsh_con
                Else
                    cl.sh_con(1) = 0.0#
                End If
                If v_SideBCompoFlag = True Then
                    cl.sh_con(2) = v_SideBsh_con
                Else
                    cl.sh_con(2) = 0.0#
                End If
                If v_SideCCompoFlag = True Then
                    cl.sh_con(3) = v_SideCsh_con
                Else
                    cl.sh_con(3) = 0.0#
                End If
                If v_SideDCompoFlag = True Then
                    cl.sh_con(4) = v_SideDsh_con
                Else
                    cl.sh_con(4) = 0.0#
                End If
                ' Beam 5 always gets its shear connection value, is never an edge beam and is
                ' always composite.
                cl.sh_con(5) = v_ush_con
                cl.EdgeFlag(1) = v_SideAEdgeFlag
                cl.EdgeFlag(2) = v_SideBEdgeFlag
                cl.EdgeFlag(3) = v_SideCEdgeFlag
                cl.EdgeFlag(4) = v_SideDEdgeFlag
                cl.EdgeFlag(5) = False
                cl.CompoFlag(1) = v_SideACompoFlag
                cl.CompoFlag(2) = v_SideBCompoFlag
                cl.CompoFlag(3) = v_SideCCompoFlag
                cl.CompoFlag(4) = v_SideDCompoFlag
                cl.CompoFlag(5) = True
                ' Sets the engine's counter to zero right before the run.
                cl.Counter = 0
                ' Runs the engine on the user-defined fire series loaded above; every input must
                ' already be in cl at this point.
                cl.AnalyseUDF()
                ' Reads the engine's result counts. Each result set is copied only when its count
                ' is above 0, so when a count is 0 the matching local arrays keep whatever they
                ' held before this call.
                v_count = cl.Count
                v_count2 = cl.Count2
                If v_count > 0 Then
                    ' Allocates fresh arrays of count + 1 entries, then Array.Copy takes indices 0
                    ' to count from the engine's arrays; for example, a count of 3 copies 4 values
                    ' into each array.
                    ReDim v_TimeIntervals(0 To v_count)
                    ReDim v_beam_temps(0 To v_count)
                    ReDim v_upfl_temps(0 To v_count)
                    ReDim v_upw_temps(0 To v_count)
                    ReDim v_low_temps(0 To v_count)
                    ReDim v_lofl_temps(0 To v_count)
                    ReDim v_mesh_temps(0 To v_count)
                    ReDim v_slabtop_temps(0 To v_count)
                    ReDim v_slabbot_temps(0 To v_count)
                    ReDim v_beam_hot_capacities(0 To v_count)
                    ReDim v_cgb_ws(0 To v_count)
                    ReDim v_slab_yields(0 To v_count)
                    ReDim v_enhancements(0 To v_count)
                    ReDim v_slabcaps(0 To v_count)
                    ReDim v_total_plate_capacities(0 To v_count)
                    ReDim v_ufs(0 To v_count)
                    ReDim v_fire_temps(0 To v_count)
                    Array.Copy(cl.TimeIntervals, v_TimeIntervals, v_count + 1)
                    Array.Copy(cl.beam_temps, v_beam_temps, v_count + 1)
                    Array.Copy(cl.upfl_temps, v_upfl_temps, v_count + 1)
                    Array.Copy(cl.upw_temps, v_upw_temps, v_count + 1)
                    Array.Copy(cl.low_temps, v_low_temps, v_count + 1)
                    Array.Copy(cl.lofl_temps, v_lofl_temps, v_count + 1)
                    Array.Copy(cl.mesh_temps, v_mesh_temps, v_count + 1)
                    Array.Copy(cl.slabtop_temps, v_slabtop_temps, v_count + 1)
                    Array.Copy(cl.slabbot_temps, v_slabbot_temps, v_count + 1)
                    Array.Copy(cl.beam_hot_capacities, v_beam_hot_capacities, v_count + 1)
                    Array.Copy(cl.cgb_ws, v_cgb_ws, v_count + 1)
                    Array.Copy(cl.slab_yields, v_slab_yields, v_count + 1)
                    Array.Copy(cl.enhancements, v_enhancements, v_count + 1)
                    Array.Copy(cl.slabcaps, v_slabcaps, v_count + 1)
                    Array.Copy(cl.total_plate_capacities, v_total_plate_capacities, v_count + 1)
                    Array.Copy(cl.ufs, v_ufs, v_count + 1)
                    Array.Copy(cl.fire_temps, v_fire_temps, v_count + 1)
                End If
                ' The second result set is handled the same way when cl.Count2 is above 0.
                If v_count2 > 0 Then
                    ReDim v_TimeIntervals2(0 To v_count2)
                    ReDim v_beam_temps2(0 To v_count2)
                    ReDim v_upfl_temps2(0 To v_count2)
                    ReDim v_upw_temps2(0 To v_count2)
                    ReDim v_low_temps2(0 To v_count2)
                    ReDim v_lofl_temps2(0 To v_count2)
                    ReDim v_mesh_temps2(0 To v_count2)
                    ReDim v_slabtop_temps2(0 To v_count2)
                    ReDim v_slabbot_temps2(0 To v_count2)
                    ReDim v_beam_hot_capacities2(0 To v_count2)
                    ReDim v_cgb_ws2(0 To v_count2)
                    ReDim v_slab_yields2(0 To v_count2)
                    ReDim v_enhancements2(0 To v_count2)
                    ReDim v_slabcaps2(0 To v_count2)
                    ReDim v_total_plate_capacities2(0 To v_count2)
                    ReDim v_ufs2(0 To v_count2)
                    ReDim v_fire_temps2(0 To v_count2)
                    Array.Copy(cl.TimeIntervals2, v_TimeIntervals2, v_count2 + 1)
                    Array.Copy(cl.beam_temps2, v_beam_temps2, v_count2 + 1)
                    Array.Copy(cl.upfl_temps2, v_upfl_temps2, v_count2 + 1)
                    Array.Copy(cl.upw_temps2, v_upw_temps2, v_count2 + 1)
                    Array.Copy(cl.low_temps2, v_low_temps2, v_count2 + 1)
                    Array.Copy(cl.lofl_temps2, v_lofl_temps2, v_count2 + 1)
                    Array.Copy(cl.mesh_temps2, v_mesh_temps2, v_count2 + 1)
                    Array.Copy(cl.slabtop_temps2, v_slabtop_temps2, v_count2 + 1)
                    Array.Copy(cl.slabbot_temps2, v_slabbot_temps2, v_count2 + 1)
                    Array.Copy(cl.beam_hot_capacities2, v_beam_hot_capacities2, v_count2 + 1)
                    Array.Copy(cl.cgb_ws2, v_cgb_ws2, v_count2 + 1)
                    Array.Copy(cl.slab_yields2, v_slab_yields2, v_count2 + 1)
                    Array.Copy(cl.enhancements2, v_enhancements2, v_count2 + 1)
                    Array.Copy(cl.slabcaps2, v_slabcaps2, v_count2 + 1)
                    Array.Copy(cl.total_plate_capacities2, v_total_plate_capacities2, v_count2 + 1)
                    Array.Copy(cl.ufs2, v_ufs2, v_count2 + 1)
                    Array.Copy(cl.fire_temps2, v_fire_temps2, v_count2 + 1)

                End If

                ' Rounds fire temperatures from index 1 on; index 0 stays as copied.
                For i As Integer = 1 To v_count
                    v_fire_temps(i) = nround(v_fire_temps(i))
                Next
                For i As Integer = 1 To v_count2
                    v_fire_temps2(i) = nround(v_fire_temps2(i))
                Next
                ' Scalar results: load ratios, ufmax and factored_hot are copied unchanged, and
                ' critical temperatures are rounded by nround.
                v_extra = cl.extra
                v_ufmax = cl.ufmax
                v_factored_hot = cl.factored_hot                                     ' 4.4.3.4 page 16  3.31 (with kappa=1.0)
                v_SideALoadRatio = cl.SideALoadRatio
                v_SideBLoadRatio = cl.SideBLoadRatio
                v_SideCLoadRatio = cl.SideCLoadRatio
                v_SideDLoadRatio = cl.SideDLoadRatio
                v_SideACriticalTemp = nround(cl.SideACriticalTemp)
                v_SideBCriticalTemp = nround(cl.SideBCriticalTemp)
                v_SideCCriticalTemp = nround(cl.SideCCriticalTemp)
                v_SideDCriticalTemp = nround(cl.SideDCriticalTemp)
                v_SideALoadRatio2 = cl.SideALoadRatio2
                v_SideBLoadRatio2 = cl.SideBLoadRatio2
                v_SideCLoadRatio2 = cl.SideCLoadRatio2
                v_SideDLoadRatio2 = cl.SideDLoadRatio2
                v_SideACriticalTemp2 = nround(cl.SideACriticalTemp2)
                v_SideBCriticalTemp2 = nround(cl.SideBCriticalTemp2)
                v_SideCCriticalTemp2 = nround(cl.SideCCriticalTemp2)
                v_SideDCriticalTemp2 = nround(cl.SideDCriticalTemp2)
                v_COMPFAILURE = cl.COMPFAILURE

                v_Mb1_Reqd_1 = cl.Mb1_Reqd_1
                v_Mb2_Reqd_1 = cl.Mb2_Reqd_1
                v_Mb1_Reqd_2 = cl.Mb1_Reqd_2
                v_Mb2_Reqd_2 = cl.Mb2_Reqd_2

            Catch ex As Exception
                ' On any failure the UDF series is discarded, so the next AnalyseUDF call rebuilds
                ' it from the file.
                cl.UDFD_Count = 0
                Erase cl.UDFD_Theta
                Erase cl.UDFD_Time_Step
                ' Raises the error again through the VB Err object, which the Catch has filled
                ' from the exception, keeping its number, source and description.
                Err.Raise(Err.Number, Err.Source, Err.Description)
            End Try

        End Sub

        ''' <summary>
        ''' Begins the ISO Fire analysis of a two way composite floor system. The UDF File is NOT required for this fucntion. The Declared functions are called when this fucntions terminates. This functions sets the time_interval_count and time_interval_count2 properly so that long array values can be read in. The values of times and fire tempertures are extracted, however other associated values must be read sperated.
        ''' </summary>
        ''' <remarks>The class Output function makes use of the Data generated as values of time_step and fire temperature time. Users of the DLL are advised to handle the exceptions generated by this function appropriately.</remarks>
        Sub AnalyseISOFire()
            ' No data file and no compartment or fire-load inputs are sent; the time limit comes
            ' from the time_limit property instead. The section-factor derivation and result
            ' copying match AnalyseUDF step for step.
            Try
                ' The Integer time limit set through the time_limit property; it is 0 unless that
                ' property was set on this instance.
                cl.time_limit = v_time_limit
                cl.span1 = v_span1
                cl.span2 = v_span2
                cl.slab_depth = v_slab_depth
                cl.conctype = v_conc_type
                cl.fck = v_fck
                cl.conclambda = v_conc_lambda
                cl.deck_type = v_deck_type
                cl.deck_depth = v_deck_depth
                cl.deck_trug = v_deck_trug
                cl.deck_top = v_deck_top
                cl.deck_bot = v_deck_bot
                cl.deck_Stiff_height = v_deck_stiff_height
                cl.mesh_axis = v_mesh_axis
                cl.mesh_area_max = v_mesh_area_max
                cl.mesh_area_min = v_mesh_area_min
                cl.mesh_strength = v_mesh_strength
                cl.slab_weight = v_slab_weight
                cl.lead_var_act = v_lead_var_act
                cl.cold_perm = v_cold_perm
                cl.othr_var_act = v_othr_var_act
                cl.lead_var_fac = v_lead_var_fac
                cl.othr_var_fac = v_othr_var_fac

                ' Per-beam data, mapped A to D → 1 to 4 and Unprotected → 5 as in the UDF
                ' analysis.
                cl.numbeam = v_numbeam
                cl.Bf(1) = v_SideASectionWidth
                cl.Bf(2) = v_SideBSectionWidth
                cl.Bf(3) = v_SideCSectionWidth
                cl.Bf(4) = v_SideDSectionWidth
                cl.Bf(5) = v_UnprotectedSectionWidth
                cl.tw(1) = v_SideAWebThickness
                cl.tw(2) = v_SideBWebThickness
                cl.tw(3) = v_SideCWebThickness
                cl.tw(4) = v_SideDWebThickness
                cl.tw(5) = v_UnprotectedWebThickness
                cl.Tf(1) = v_SideAFlangeThickness
                cl.Tf(2) = v_SideBFlangeThickness
                cl.Tf(3) = v_SideCFlangeThickness
                cl.Tf(4) = v_SideDFlangeThickness
                cl.Tf(5) = v_UnprotectedFlangeThickness
                ' The clear web depth; for example, a depth of 250 with flanges of 8 gives 250 - 2
                ' × 8 = 234.
                cl.d_w(1) = v_SideASectionDepth - 2 * v_SideAFlangeThickness
                cl.d_w(2) = v_SideBSectionDepth - 2 * v_SideBFlangeThickness
                cl.d_w(3) = v_SideCSectionDepth - 2 * v_SideCFlangeThickness
                cl.d_w(4) = v_SideDSectionDepth - 2 * v_SideDFlangeThickness
                cl.d_w(5) = v_UnprotectedSectionDepth - 2 * v_UnprotectedFlangeThickness

                cl.h1(5) = v_UnprotectedBotDepth
                cl.h2(5) = v_UnprotectedTopDepth
                cl.bf1(5) = v_UnprotectedBotWidth
                cl.bf2(5) = v_UnprotectedTopWidth
                cl.tf1(5) = v_UnprotectedBotFlangeThickness
                cl.Tf2(5) = v_UnprotectedTopFlangeThickness
                cl.tw1(5) = v_UnprotectedBotWebThickness
                cl.tw2(5) = v_UnprotectedTopWebThickness
                cl.a_0(5) = v_UnprotectedCellDiameter             'It is diameter of a circle which can be inscribed
                ' The combined tee depth, for example 250 + 250 = 500.
                cl.hcb(5) = cl.h1(5) + cl.h2(5)


                cl.sy(1) = v_SideA_fy
                cl.sy(2) = v_SideB_fy
                cl.sy(3) = v_SideC_fy
                cl.sy(4) = v_SideD_fy
                cl.sy(5) = v_Unprotected_fy

                ' The same per-beam derivation of Avf1, Avf2, Avw1, Avw2 and ksh as in AnalyseUDF.
                ' A change to this block has to be made in all three analyses to keep their
                ' results consistent.
                For i = 1 To 5
                    If i < 5 Then
                        ' Zeroes the tee data of sides A to D so their a_0 is 0 and only index 5
                        ' can take the cellular branches.
                        cl.a_0(i) = 0
                        cl.tf1(i) = 0
                        cl.Tf2(i) = 0
                        cl.bf1(i) = 0
                        cl.bf2(i) = 0
                        cl.h1(i) = 0
                        cl.h2(i) = 0
                    End If

                    'Calculate Avf1
                    cl.Avf1(i) = 2000.0# * (cl.Bf(i) + cl.Tf(i)) / (cl.Bf(i) * cl.Tf(i))
                    'Calculate Avf2
                    If cl.deck_depth > 0 Then

                        ' Only a cellular beam 5 skips the solid-flange Avf2 forms; the cell
                        ' threshold here is 0.00001.
                        If Not ((i >= 5) AndAlso (cl.a_0(i) > 0.00001)) Then

                            ' For example, deck_bot 120 and deck_trug 150 give 0.8, which is below
                            ' 0.85, so the four-face form is used.
                            If (cl.deck_bot / cl.deck_trug < 0.85) Then
                                ' Four-face form; for example, Bf 180 and Tf 12 give 2000 × 192 /
                                ' 2160 ≈ 177.8.
                                cl.Avf2(i) = 2000.0# * (cl.Bf(i) + cl.Tf(i)) / (cl.Bf(i) * cl.Tf(i))
                            Else
                                ' Three-face form; for the same Bf 180 and Tf 12 flange, 1000 ×
                                ' 204 / 2160 ≈ 94.4.
                                cl.Avf2(i) = 1000.0# * (cl.Bf(i) + 2 * cl.Tf(i)) / (cl.Bf(i) * cl.Tf(i))
                            End If
                        Else
                            If (cl.deck_bot / cl.deck_trug < 0.85) Then
                                ' Four-face form on the top tee flange of a cellular beam 5.
                                cl.Avf2(i) = 2000.0# * (cl.bf2(i) + cl.Tf2(i)) / (cl.bf2(i) * cl.Tf2(i))
                            Else
                                cl.Avf2(i) = 1000.0# * (cl.bf2(i) + 2 * cl.Tf2(i)) / (cl.bf2(i) * cl.Tf2(i))
                            End If
                        End If
                    Else
                        'Because deck_depth=0 => consider top openning without any concrete on it.
                        If cl.a_0(i) <= 0.00001 Then
                            ' With no deck, a solid flange (every beam whose a_0 is at most
                            ' 0.00001) uses the three-face form.
                            cl.Avf2(i) = 1000.0# * (cl.Bf(i) + 2 * cl.Tf(i)) / (cl.Bf(i) * cl.Tf(i))
                        Else
                            ' With no deck, a cellular beam 5 uses the three-face form on its top
                            ' tee flange.
                            cl.Avf2(i) = 1000.0# * (cl.bf2(i) + 2 * cl.Tf2(i)) / (cl.bf2(i) * cl.Tf2(i))
                        End If
                    End If
                    'End of Calculation of Avf2

                    'calculation of avw
                    If (cl.a_0(i) > 0) Then   'Only beam 5 can have an opening
                        ' For example, h1 250, tf1 10 and a_0 300 give 250 - 10 - 150 = 90.
                        cl.hw1(i) = cl.h1(5) - cl.tf1(5) - 0.5 * cl.a_0(5) 'distance from neutral axis(which is at mid of a_0) to the inner face of tension flange
                        ' With hw1 90 and tw1 7, this gives 2000 × 97 / 630 ≈ 307.9.
                        cl.Avw1(i) = 2000.0# * (cl.hw1(i) + cl.tw1(i)) / (cl.hw1(i) * cl.tw1(i))
                        ' The top tee web height, derived the same way from h2 and Tf2.
                        cl.hw2(i) = cl.h2(5) - cl.Tf2(5) - 0.5 * cl.a_0(5) 'distance from neutral axis(which is at mid of a_0) to the inner face of bottom flange
                        'calculation of Avw2

                        If cl.deck_depth > 0 Then     'deck details are defined
                            ' The deck ratio decides whether the top tee web counts four faces or
                            ' three.
                            If (cl.deck_bot / cl.deck_trug < 0.85) Then
                                cl.Avw2(i) = 2000.0# * (cl.hw2(i) + cl.tw2(i)) / (cl.hw2(i) * cl.tw2(i))
                            Else
                                ' For example, hw2 90 and tw2 7 give 1000 × 187 / 630 ≈ 296.8.
                                cl.Avw2(i) = 1000.0# * (2 * cl.hw2(i) + cl.tw2(i)) / (cl.hw2(i) * cl.tw2(i))
                            End If
                        Else                        'If deck depth is not defined at all=> there is no deck
                            ' With no deck, the top tee web takes the three-face form.
                            cl.Avw2(i) = 1000.0# * (2 * cl.hw2(i) + cl.tw2(i)) / (cl.hw2(i) * cl.tw2(i))
                        End If
                        'calculation of ksh
                        cl.ksh(i) = 0.9 * (cl.tf1(i) + cl.Tf2(i) + 0.5 * cl.bf1(i) + Math.Sqrt((cl.hw1(i) + cl.hw2(i) + cl.a_0(i)) ^ 2.0# + 0.25 * (cl.bf1(i) - cl.bf2(i)) ^ 2.0#)) / (cl.hw1(i) + cl.hw2(i) + cl.a_0(i) + cl.bf1(i) + 0.5 * cl.bf2(i) + cl.tf1(i) + cl.Tf2(i) - cl.tw1(i))
                        'End of calculation of ksh
                    Else
                        ' For example, tw 7 gives 2000 / 7 ≈ 285.7.
                        cl.Avw1(i) = 2000.0# / cl.tw(i)

                        If i = 5 Then
                            ' ksh for a solid Unprotected beam; the next check caps the result at
                            ' 1.
                            cl.ksh(i) = 0.9 * (2 * cl.Tf(i) + 0.5 * cl.Bf(i) + cl.d_w(i)) / (cl.d_w(i) + 1.5 * cl.Bf(i) + 2 * cl.Tf(i) - cl.tw(i))
                        Else
                            ' Sides A to D keep ksh = 1.
                            cl.ksh(i) = 1

                        End If
                    End If
                    ' Limits ksh to at most 1.
                    If cl.ksh(i) > 1.0# Then cl.ksh(i) = 1.0#     'This already gives below NULL


                Next
                ' As in AnalyseUDF, only composite sides pass their shear connection; the others
                ' get 0.
                If v_SideACompoFlag = True Then 'composite action is present
                    cl.sh_con(1) = v_SideAsh_con
                Else
                    cl.sh_con(1) = 0.0#
                End If
                If v_SideBCompoFlag = True Then
                    cl.sh_con(2) = v_SideBsh_con
                Else
                    cl.sh_con(2) = 0.0#
                End If
                If v_SideCCompoFlag = True Then
                    cl.sh_con(3) = v_SideCsh_con
                Else
                    cl.sh_con(3) = 0.0#
                End If
                If v_SideDCompoFlag = True Then
                    cl.sh_con(4) = v_SideDsh_con
                Else
                    cl.sh_con(4) = 0.0#
                End If
                ' Index 5 always gets v_ush_con, no edge flag and the composite flag.
                cl.sh_con(5) = v_ush_con
                cl.EdgeFlag(1) = v_SideAEdgeFlag
                cl.EdgeFlag(2) = v_SideBEdgeFlag
                cl.EdgeFlag(3) = v_SideCEdgeFlag
                cl.EdgeFlag(4) = v_SideDEdgeFlag
                cl.EdgeFlag(5) = False
                cl.CompoFlag(1) = v_SideACompoFlag
                cl.CompoFlag(2) = v_SideBCompoFlag
                cl.CompoFlag(3) = v_SideCCompoFlag
                cl.CompoFlag(4) = v_SideDCompoFlag
                cl.CompoFlag(5) = True
                cl.Counter = 0
                ' Runs the engine's ISO analysis with the values just loaded.
                cl.AnalyseISOFire()
                ' Result counts. A count of 0 leaves the matching local arrays unchanged from
                ' before the call.
                v_count = cl.Count
                v_count2 = cl.Count2
                ' Copies indices 0 to v_count of each first-set engine array into newly sized
                ' local arrays.
                If v_count > 0 Then
                    ReDim v_TimeIntervals(0 To v_count)
                    ReDim v_beam_temps(0 To v_count)
                    ReDim v_upfl_temps(0 To v_count)
                    ReDim v_upw_temps(0 To v_count)
                    ReDim v_low_temps(0 To v_count)
                    ReDim v_lofl_temps(0 To v_count)
                    ReDim v_mesh_temps(0 To v_count)
                    ReDim v_slabtop_temps(0 To v_count)
                    ReDim v_slabbot_temps(0 To v_count)
                    ReDim v_beam_hot_capacities(0 To v_count)
                    ReDim v_cgb_ws(0 To v_count)
                    ReDim v_slab_yields(0 To v_count)
                    ReDim v_enhancements(0 To v_count)
                    ReDim v_slabcaps(0 To v_count)
                    ReDim v_total_plate_capacities(0 To v_count)
                    ReDim v_ufs(0 To v_count)
                    ReDim v_fire_temps(0 To v_count)
                    Array.Copy(cl.TimeIntervals, v_TimeIntervals, v_count + 1)
                    Array.Copy(cl.beam_temps, v_beam_temps, v_count + 1)
                    Array.Copy(cl.upfl_temps, v_upfl_temps, v_count + 1)
                    Array.Copy(cl.upw_temps, v_upw_temps, v_count + 1)
                    Array.Copy(cl.low_temps, v_low_temps, v_count + 1)
                    Array.Copy(cl.lofl_temps, v_lofl_temps, v_count + 1)
                    Array.Copy(cl.mesh_temps, v_mesh_temps, v_count + 1)
                    Array.Copy(cl.slabtop_temps, v_slabtop_temps, v_count + 1)
                    Array.Copy(cl.slabbot_temps, v_slabbot_temps, v_count + 1)
                    Array.Copy(cl.beam_hot_capacities, v_beam_hot_capacities, v_count + 1)
                    Array.Copy(cl.cgb_ws, v_cgb_ws, v_count + 1)
                    Array.Copy(cl.slab_yields, v_slab_yields, v_count + 1)
                    Array.Copy(cl.enhancements, v_enhancements, v_count + 1)
                    Array.Copy(cl.slabcaps, v_slabcaps, v_count + 1)
                    Array.Copy(cl.total_plate_capacities, v_total_plate_capacities, v_count + 1)
                    Array.Copy(cl.ufs, v_ufs, v_count + 1)
                    Array.Copy(cl.fire_temps, v_fire_temps, v_count + 1)
                End If
                ' Second result set, copied only when cl.Count2 is above 0.
                If v_count2 > 0 Then
                    ReDim v_TimeIntervals2(0 To v_count2)
                    ReDim v_beam_temps2(0 To v_count2)
                    ReDim v_upfl_temps2(0 To v_count2)
                    ReDim v_upw_temps2(0 To v_count2)
                    ReDim v_low_temps2(0 To v_count2)
                    ReDim v_lofl_temps2(0 To v_count2)
                    ReDim v_mesh_temps2(0 To v_count2)
                    ReDim v_slabtop_temps2(0 To v_count2)
                    ReDim v_slabbot_temps2(0 To v_count2)
                    ReDim v_beam_hot_capacities2(0 To v_count2)
                    ReDim v_cgb_ws2(0 To v_count2)
                    ReDim v_slab_yields2(0 To v_count2)
                    ReDim v_enhancements2(0 To v_count2)
                    ReDim v_slabcaps2(0 To v_count2)
                    ReDim v_total_plate_capacities2(0 To v_count2)
                    ReDim v_ufs2(0 To v_count2)
                    ReDim v_fire_temps2(0 To v_count2)
                    Array.Copy(cl.TimeIntervals2, v_TimeIntervals2, v_count2 + 1)
                    Array.Copy(cl.beam_temps2, v_beam_temps2, v_count2 + 1)
                    Array.Copy(cl.upfl_temps2, v_upfl_temps2, v_count2 + 1)
                    Array.Copy(cl.upw_temps2, v_upw_temps2, v_count2 + 1)
                    Array.Copy(cl.low_temps2, v_low_temps2, v_count2 + 1)
                    Array.Copy(cl.lofl_temps2, v_lofl_temps2, v_count2 + 1)
                    Array.Copy(cl.mesh_temps2, v_mesh_temps2, v_count2 + 1)
                    Array.Copy(cl.slabtop_temps2, v_slabtop_temps2, v_count2 + 1)
                    Array.Copy(cl.slabbot_temps2, v_slabbot_temps2, v_count2 + 1)
                    Array.Copy(cl.beam_hot_capacities2, v_beam_hot_capacities2, v_count2 + 1)
                    Array.Copy(cl.cgb_ws2, v_cgb_ws2, v_count2 + 1)
                    Array.Copy(cl.slab_yields2, v_slab_yields2, v_count2 + 1)
                    Array.Copy(cl.enhancements2, v_enhancements2, v_count2 + 1)
                    Array.Copy(cl.slabcaps2, v_slabcaps2, v_count2 + 1)
                    Array.Copy(cl.total_plate_capacities2, v_total_plate_capacities2, v_count2 + 1)
                    Array.Copy(cl.ufs2, v_ufs2, v_count2 + 1)
                    Array.Copy(cl.fire_temps2, v_fire_temps2, v_count2 + 1)

                End If

                ' Rounds the first-set fire temperatures at indices 1 to v_count.
                For i As Integer = 1 To v_count
                    v_fire_temps(i) = nround(v_fire_temps(i))
                Next

                For i As Integer = 1 To v_count2
                    v_fire_temps2(i) = nround(v_fire_temps2(i))
                Next
                ' Scalars copied after the run; only the critical temperatures are rounded.
                v_extra = cl.extra
                v_factored_hot = cl.factored_hot                                     ' 4.4.3.4 page 16  3.31 (with kappa=1.0)
                v_ufmax = cl.ufmax
                v_SideALoadRatio = cl.SideALoadRatio
                v_SideBLoadRatio = cl.SideBLoadRatio
                v_SideCLoadRatio = cl.SideCLoadRatio
                v_SideDLoadRatio = cl.SideDLoadRatio
                v_SideACriticalTemp = nround(cl.SideACriticalTemp)
                v_SideBCriticalTemp = nround(cl.SideBCriticalTemp)
                v_SideCCriticalTemp = nround(cl.SideCCriticalTemp)
                v_SideDCriticalTemp = nround(cl.SideDCriticalTemp)
                v_SideALoadRatio2 = cl.SideALoadRatio2
                v_SideBLoadRatio2 = cl.SideBLoadRatio2
                v_SideCLoadRatio2 = cl.SideCLoadRatio2
                v_SideDLoadRatio2 = cl.SideDLoadRatio2
                v_SideACriticalTemp2 = nround(cl.SideACriticalTemp2)
                v_SideBCriticalTemp2 = nround(cl.SideBCriticalTemp2)
                v_SideCCriticalTemp2 = nround(cl.SideCCriticalTemp2)
                v_SideDCriticalTemp2 = nround(cl.SideDCriticalTemp2)
                v_COMPFAILURE = cl.COMPFAILURE
                v_Mb1_Reqd_1 = cl.Mb1_Reqd_1
                v_Mb2_Reqd_1 = cl.Mb2_Reqd_1
                v_Mb1_Reqd_2 = cl.Mb1_Reqd_2
                v_Mb2_Reqd_2 = cl.Mb2_Reqd_2
            Catch ex As Exception
                ' Throws the caught exception again; unlike AnalyseUDF, no engine state is cleared
                ' first.
                Throw ex

            End Try
        End Sub

        ''' <summary>
        ''' Rounds to a whole number in two steps: first to one decimal with Math.Round, then up
        ''' when that tenth is 0.5 or more. For example, 612.46 → 612.5 → 613, where a direct round
        ''' would give 612; 612.44 → 612.4 → 612; and 2.5 → 3. Negative inputs always truncate
        ''' toward zero, for example -3.7 → -3, because td is then never positive.
        ''' </summary>
        Private Function nround(ByVal val As Double) As Double
            ' The whole part, taken toward zero; for example, 612.46 gives 612.
            Dim tn As Double = Math.Truncate(val)
            ' The fraction after rounding to one decimal; for example, 612.5 - 612 = 0.5.
            Dim td As Double = Math.Round(val, 1) - tn
            If td >= 0.5 Then
                Return tn + 1
            Else
                Return tn
            End If

        End Function

        ''' <summary>
        ''' Begins the parametric fire analysis of a two way composite floor system. The UDF File is NOT required for this fucntion. The Declared functions are called when this fucntions terminates.
        '''  This functions sets the time_interval_count and time_interval_count2 properly so that long array values can be read
        ''' The values of times and fire tempertures are extracted, however other associated values must be read sperated.
        ''' </summary>
        ''' <remarks>The class Output function makes use of the Data generated as values of time_step and fire temperature time. Users of the DLL are advised to handle the exceptions generated by this function appropriately.</remarks>

        Sub AnalyseUsingParametricFire()
            ' Sends compartment and fire-load inputs like AnalyseUDF but reads no file and does
            ' not assign cl.time_limit here. The section-factor derivation and result copying
            ' match the other two analyses.
            Try
                ' Compartment dimensions and openings.
                cl.Lc = v_Lc
                cl.Bc = v_Bc
                cl.Hc = v_Hc

                cl.Hw = v_HW
                cl.Lw = v_Lw
                cl.window_percent = v_window_percent

                ' Fire load, thermal response and combustion factors.
                cl.qf = v_qf
                cl.Bfac = v_Bfac
                cl.combustion_factor = v_combustion_factor

                ' Growth rate, already limited by its setter to the three enum members.
                cl.growthrate = v_growth_rate
                cl.span1 = v_span1
                cl.span2 = v_span2
                cl.slab_depth = v_slab_depth
                cl.conctype = v_conc_type
                cl.fck = v_fck
                cl.conclambda = v_conc_lambda
                cl.deck_type = v_deck_type
                cl.deck_depth = v_deck_depth
                cl.deck_trug = v_deck_trug
                cl.deck_top = v_deck_top
                cl.deck_bot = v_deck_bot
                cl.deck_Stiff_height = v_deck_stiff_height
                cl.mesh_axis = v_mesh_axis
                cl.mesh_area_max = v_mesh_area_max
                cl.mesh_area_min = v_mesh_area_min
                cl.mesh_strength = v_mesh_strength
                cl.slab_weight = v_slab_weight
                cl.lead_var_act = v_lead_var_act
                cl.cold_perm = v_cold_perm
                cl.othr_var_act = v_othr_var_act
                cl.lead_var_fac = v_lead_var_fac
                cl.othr_var_fac = v_othr_var_fac

                ' Per-beam data: sides A to D go to indices 1 to 4 and the Unprotected beam to 5.
                cl.numbeam = v_numbeam
                cl.Bf(1) = v_SideASectionWidth
                cl.Bf(2) = v_SideBSectionWidth
                cl.Bf(3) = v_SideCSectionWidth
                cl.Bf(4) = v_SideDSectionWidth
                cl.Bf(5) = v_UnprotectedSectionWidth
                cl.tw(1) = v_SideAWebThickness
                cl.tw(2) = v_SideBWebThickness
                cl.tw(3) = v_SideCWebThickness
                cl.tw(4) = v_SideDWebThickness
                cl.tw(5) = v_UnprotectedWebThickness
                cl.Tf(1) = v_SideAFlangeThickness
                cl.Tf(2) = v_SideBFlangeThickness
                cl.Tf(3) = v_SideCFlangeThickness
                cl.Tf(4) = v_SideDFlangeThickness
                cl.Tf(5) = v_UnprotectedFlangeThickness
                ' The clear web depth; for example, 500 - 2 × 16 = 468.
                cl.d_w(1) = v_SideASectionDepth - 2 * v_SideAFlangeThickness
                cl.d_w(2) = v_SideBSectionDepth - 2 * v_SideBFlangeThickness
                cl.d_w(3) = v_SideCSectionDepth - 2 * v_SideCFlangeThickness
                cl.d_w(4) = v_SideDSectionDepth - 2 * v_SideDFlangeThickness
                cl.d_w(5) = v_UnprotectedSectionDepth - 2 * v_UnprotectedFlangeThickness

                ' Tee data for the Unprotected beam only; it matters only when its cell diameter
                ' is above zero.
                cl.h1(5) = v_UnprotectedBotDepth
                cl.h2(5) = v_UnprotectedTopDepth
                cl.bf1(5) = v_UnprotectedBotWidth
                cl.bf2(5) = v_UnprotectedTopWidth
                cl.tf1(5) = v_UnprotectedBotFlangeThickness
                cl.Tf2(5) = v_UnprotectedTopFlangeThickness
                cl.tw1(5) = v_UnprotectedBotWebThickness
                cl.tw2(5) = v_UnprotectedTopWebThickness
                cl.a_0(5) = v_UnprotectedCellDiameter             'It is diameter of a circle which can be inscribed
                ' The combined tee depth h1 + h2.
                cl.hcb(5) = cl.h1(5) + cl.h2(5)

                cl.sy(1) = v_SideA_fy
                cl.sy(2) = v_SideB_fy
                cl.sy(3) = v_SideC_fy
                cl.sy(4) = v_SideD_fy
                cl.sy(5) = v_Unprotected_fy
                ' The third copy of the per-beam derivation; any change must match the loops in
                ' AnalyseUDF and AnalyseISOFire.
                For i = 1 To 5
                    If i < 5 Then
                        ' Forces the solid-section branches for sides A to D.
                        cl.a_0(i) = 0
                        cl.tf1(i) = 0
                        cl.Tf2(i) = 0
                        cl.bf1(i) = 0
                        cl.bf2(i) = 0
                        cl.h1(i) = 0
                        cl.h2(i) = 0
                    End If
                    'Calculate Avf1
                    cl.Avf1(i) = 2000.0# * (cl.Bf(i) + cl.Tf(i)) / (cl.Bf(i) * cl.Tf(i))
                    'Calculate Avf2
                    If cl.deck_depth > 0 Then

                        ' Beams 1 to 4, and beam 5 with a cell of at most 0.00001, use the full
                        ' flange Bf by Tf.
                        If Not ((i >= 5) AndAlso (cl.a_0(i) > 0.00001)) Then

                            ' The deck ratio test; for example, 100 / 125 = 0.8 is below 0.85, so
                            ' all four flange faces count.
                            If (cl.deck_bot / cl.deck_trug < 0.85) Then
                                ' For example, Bf 190 and Tf 14 give 2000 × 204 / 2660 ≈ 153.4.
                                cl.Avf2(i) = 2000.0# * (cl.Bf(i) + cl.Tf(i)) / (cl.Bf(i) * cl.Tf(i))
                            Else
                                ' For example, Bf 190 and Tf 14 give 1000 × 218 / 2660 ≈ 82.0.
                                cl.Avf2(i) = 1000.0# * (cl.Bf(i) + 2 * cl.Tf(i)) / (cl.Bf(i) * cl.Tf(i))
                            End If
                        Else
                            ' For a cellular beam 5 the deck test is applied to the top tee
                            ' flange.
                            If (cl.deck_bot / cl.deck_trug < 0.85) Then
                                cl.Avf2(i) = 2000.0# * (cl.bf2(i) + cl.Tf2(i)) / (cl.bf2(i) * cl.Tf2(i))
                            Else
                                cl.Avf2(i) = 1000.0# * (cl.bf2(i) + 2 * cl.Tf2(i)) / (cl.bf2(i) * cl.Tf2(i))
                            End If
                        End If
                    Else
                        'Because deck_depth=0 => consider top openning without any concrete on it.
                        If cl.a_0(i) <= 0.00001 Then
                            ' With no deck, a solid flange uses the three-face form.
                            cl.Avf2(i) = 1000.0# * (cl.Bf(i) + 2 * cl.Tf(i)) / (cl.Bf(i) * cl.Tf(i))
                        Else
                            ' With no deck, the top tee flange of a cellular beam 5 uses the
                            ' three-face form.
                            cl.Avf2(i) = 1000.0# * (cl.bf2(i) + 2 * cl.Tf2(i)) / (cl.bf2(i) * cl.Tf2(i))
                        End If
                    End If
                    'End of Calculation of Avf2

                    'calculation of avw
                    If (cl.a_0(i) > 0) Then   'Only beam 5 can have an opening
                        ' The bottom tee web height, for example 320 - 15 - 175 = 130 for h1 320,
                        ' tf1 15 and a_0 350.
                        cl.hw1(i) = cl.h1(5) - cl.tf1(5) - 0.5 * cl.a_0(5) 'distance from neutral axis(which is at mid of a_0) to the inner face of tension flange
                        ' With hw1 130 and tw1 10, this gives 2000 × 140 / 1300 ≈ 215.4.
                        cl.Avw1(i) = 2000.0# * (cl.hw1(i) + cl.tw1(i)) / (cl.hw1(i) * cl.tw1(i))
                        ' The top tee web height from h2, Tf2 and half the cell.
                        cl.hw2(i) = cl.h2(5) - cl.Tf2(5) - 0.5 * cl.a_0(5) 'distance from neutral axis(which is at mid of a_0) to the inner face of bottom flange
                        'calculation of Avw2

                        If cl.deck_depth > 0 Then     'deck details are defined
                            ' The same 0.85 test, deciding whether the top tee web counts four
                            ' faces or three.
                            If (cl.deck_bot / cl.deck_trug < 0.85) Then
                                cl.Avw2(i) = 2000.0# * (cl.hw2(i) + cl.tw2(i)) / (cl.hw2(i) * cl.tw2(i))
                            Else
                                ' For example, hw2 130 and tw2 10 give 1000 × 270 / 1300 ≈ 207.7.
                                cl.Avw2(i) = 1000.0# * (2 * cl.hw2(i) + cl.tw2(i)) / (cl.hw2(i) * cl.tw2(i))
                            End If
                        Else                        'If deck depth is not defined at all=> there is no deck
                            ' With no deck, the top tee web takes the three-face form.
                            cl.Avw2(i) = 1000.0# * (2 * cl.hw2(i) + cl.tw2(i)) / (cl.hw2(i) * cl.tw2(i))
                        End If
                        'calculation of ksh
                        cl.ksh(i) = 0.9 * (cl.tf1(i) + cl.Tf2(i) + 0.5 * cl.bf1(i) + Math.Sqrt((cl.hw1(i) + cl.hw2(i) + cl.a_0(i)) ^ 2.0# + 0.25 * (cl.bf1(i) - cl.bf2(i)) ^ 2.0#)) / (cl.hw1(i) + cl.hw2(i) + cl.a_0(i) + cl.bf1(i) + 0.5 * cl.bf2(i) + cl.tf1(i) + cl.Tf2(i) - cl.tw1(i))
                        'End of calculation of ksh
                    Else
                        ' For example, tw 10 gives 2000 / 10 = 200.
                        cl.Avw1(i) = 2000.0# / cl.tw(i)

                        If i = 5 Then
                            ' ksh for a solid Unprotected beam, capped at 1 just below.
                            cl.ksh(i) = 0.9 * (2 * cl.Tf(i) + 0.5 * cl.Bf(i) + cl.d_w(i)) / (cl.d_w(i) + 1.5 * cl.Bf(i) + 2 * cl.Tf(i) - cl.tw(i))
                        Else
                            ' Sides A to D use ksh = 1.
                            cl.ksh(i) = 1

                        End If
                    End If
                    ' Keeps ksh at most 1.
                    If cl.ksh(i) > 1.0# Then cl.ksh(i) = 1.0#     'This already gives below NULL


                Next
                ' Non-composite sides send 0 shear connection.
                If v_SideACompoFlag = True Then 'composite action is present
                    cl.sh_con(1) = v_SideAsh_con
                Else
                    cl.sh_con(1) = 0.0#
                End If
                If v_SideBCompoFlag = True Then
                    cl.sh_con(2) = v_SideBsh_con
                Else
                    cl.sh_con(2) = 0.0#
                End If
                If v_SideCCompoFlag = True Then
                    cl.sh_con(3) = v_SideCsh_con
                Else
                    cl.sh_con(3) = 0.0#
                End If
                If v_SideDCompoFlag = True Then
                    cl.sh_con(4) = v_SideDsh_con
                Else
                    cl.sh_con(4) = 0.0#
                End If
                ' Index 5 always takes the Unprotected shear connection, no edge flag and the
                ' composite flag.
                cl.sh_con(5) = v_ush_con
                cl.EdgeFlag(1) = v_SideAEdgeFlag
                cl.EdgeFlag(2) = v_SideBEdgeFlag
                cl.EdgeFlag(3) = v_SideCEdgeFlag
                cl.EdgeFlag(4) = v_SideDEdgeFlag
                cl.EdgeFlag(5) = False
                cl.CompoFlag(1) = v_SideACompoFlag
                cl.CompoFlag(2) = v_SideBCompoFlag
                cl.CompoFlag(3) = v_SideCCompoFlag
                cl.CompoFlag(4) = v_SideDCompoFlag
                cl.CompoFlag(5) = True
                cl.Counter = 0
                ' Runs the engine's parametric analysis with the values loaded above.
                cl.AnalyseUsingParametricFire()
                ' Result counts. Each result set is copied only when its count is above 0.
                v_count = cl.Count
                v_count2 = cl.Count2
                ' Copies indices 0 to v_count of each first-set engine array.
                If v_count > 0 Then
                    ReDim v_TimeIntervals(0 To v_count)
                    ReDim v_beam_temps(0 To v_count)
                    ReDim v_upfl_temps(0 To v_count)
                    ReDim v_upw_temps(0 To v_count)
                    ReDim v_low_temps(0 To v_count)
                    ReDim v_lofl_temps(0 To v_count)
                    ReDim v_mesh_temps(0 To v_count)
                    ReDim v_slabtop_temps(0 To v_count)
                    ReDim v_slabbot_temps(0 To v_count)
                    ReDim v_beam_hot_capacities(0 To v_count)
                    ReDim v_cgb_ws(0 To v_count)
                    ReDim v_slab_yields(0 To v_count)
                    ReDim v_enhancements(0 To v_count)
                    ReDim v_slabcaps(0 To v_count)
                    ReDim v_total_plate_capacities(0 To v_count)
                    ReDim v_ufs(0 To v_count)
                    ReDim v_fire_temps(0 To v_count)
                    Array.Copy(cl.TimeIntervals, v_TimeIntervals, v_count + 1)
                    Array.Copy(cl.beam_temps, v_beam_temps, v_count + 1)
                    Array.Copy(cl.upfl_temps, v_upfl_temps, v_count + 1)
                    Array.Copy(cl.upw_temps, v_upw_temps, v_count + 1)
                    Array.Copy(cl.low_temps, v_low_temps, v_count + 1)
                    Array.Copy(cl.lofl_temps, v_lofl_temps, v_count + 1)
                    Array.Copy(cl.mesh_temps, v_mesh_temps, v_count + 1)
                    Array.Copy(cl.slabtop_temps, v_slabtop_temps, v_count + 1)
                    Array.Copy(cl.slabbot_temps, v_slabbot_temps, v_count + 1)
                    Array.Copy(cl.beam_hot_capacities, v_beam_hot_capacities, v_count + 1)
                    Array.Copy(cl.cgb_ws, v_cgb_ws, v_count + 1)
                    Array.Copy(cl.slab_yields, v_slab_yields, v_count + 1)
                    Array.Copy(cl.enhancements, v_enhancements, v_count + 1)
                    Array.Copy(cl.slabcaps, v_slabcaps, v_count + 1)
                    Array.Copy(cl.total_plate_capacities, v_total_plate_capacities, v_count + 1)
                    Array.Copy(cl.ufs, v_ufs, v_count + 1)
                    Array.Copy(cl.fire_temps, v_fire_temps, v_count + 1)
                End If
                ' Copies the second result set when cl.Count2 is above 0.
                If v_count2 > 0 Then
                    ReDim v_TimeIntervals2(0 To v_count2)
                    ReDim v_beam_temps2(0 To v_count2)
                    ReDim v_upfl_temps2(0 To v_count2)
                    ReDim v_upw_temps2(0 To v_count2)
                    ReDim v_low_temps2(0 To v_count2)
                    ReDim v_lofl_temps2(0 To v_count2)
                    ReDim v_mesh_temps2(0 To v_count2)
                    ReDim v_slabtop_temps2(0 To v_count2)
                    ReDim v_slabbot_temps2(0 To v_count2)
                    ReDim v_beam_hot_capacities2(0 To v_count2)
                    ReDim v_cgb_ws2(0 To v_count2)
                    ReDim v_slab_yields2(0 To v_count2)
                    ReDim v_enhancements2(0 To v_count2)
                    ReDim v_slabcaps2(0 To v_count2)
                    ReDim v_total_plate_capacities2(0 To v_count2)
                    ReDim v_ufs2(0 To v_count2)
                    ReDim v_fire_temps2(0 To v_count2)
                    Array.Copy(cl.TimeIntervals2, v_TimeIntervals2, v_count2 + 1)
                    Array.Copy(cl.beam_temps2, v_beam_temps2, v_count2 + 1)
                    Array.Copy(cl.upfl_temps2, v_upfl_temps2, v_count2 + 1)
                    Array.Copy(cl.upw_temps2, v_upw_temps2, v_count2 + 1)
                    Array.Copy(cl.low_temps2, v_low_temps2, v_count2 + 1)
                    Array.Copy(cl.lofl_temps2, v_lofl_temps2, v_count2 + 1)
                    Array.Copy(cl.mesh_temps2, v_mesh_temps2, v_count2 + 1)
                    Array.Copy(cl.slabtop_temps2, v_slabtop_temps2, v_count2 + 1)
                    Array.Copy(cl.slabbot_temps2, v_slabbot_temps2, v_count2 + 1)
                    Array.Copy(cl.beam_hot_capacities2, v_beam_hot_capacities2, v_count2 + 1)
                    Array.Copy(cl.cgb_ws2, v_cgb_ws2, v_count2 + 1)
                    Array.Copy(cl.slab_yields2, v_slab_yields2, v_count2 + 1)
                    Array.Copy(cl.enhancements2, v_enhancements2, v_count2 + 1)
                    Array.Copy(cl.slabcaps2, v_slabcaps2, v_count2 + 1)
                    Array.Copy(cl.total_plate_capacities2, v_total_plate_capacities2, v_count2 + 1)
                    Array.Copy(cl.ufs2, v_ufs2, v_count2 + 1)
                    Array.Copy(cl.fire_temps2, v_fire_temps2, v_count2 + 1)

                End If
                ' Rounds the first-set fire temperatures from index 1.
                For i As Integer = 1 To v_count
                    v_fire_temps(i) = nround(v_fire_temps(i))
                Next
                For i As Integer = 1 To v_count2
                    v_fire_temps2(i) = nround(v_fire_temps2(i))
                Next
                ' Copies the scalar results; the critical temperatures pass through nround.
                v_extra = cl.extra
                v_ufmax = cl.ufmax
                v_factored_hot = cl.factored_hot                                     ' 4.4.3.4 page 16  3.31 (with kappa=1.0)
                v_SideALoadRatio = cl.SideALoadRatio
                v_SideBLoadRatio = cl.SideBLoadRatio
                v_SideCLoadRatio = cl.SideCLoadRatio
                v_SideDLoadRatio = cl.SideDLoadRatio
                v_SideACriticalTemp = nround(cl.SideACriticalTemp)
                v_SideBCriticalTemp = nround(cl.SideBCriticalTemp)
                v_SideCCriticalTemp = nround(cl.SideCCriticalTemp)
                v_SideDCriticalTemp = nround(cl.SideDCriticalTemp)
                v_SideALoadRatio2 = cl.SideALoadRatio2
                v_SideBLoadRatio2 = cl.SideBLoadRatio2
                v_SideCLoadRatio2 = cl.SideCLoadRatio2
                v_SideDLoadRatio2 = cl.SideDLoadRatio2
                v_SideACriticalTemp2 = nround(cl.SideACriticalTemp2)
                v_SideBCriticalTemp2 = nround(cl.SideBCriticalTemp2)
                v_SideCCriticalTemp2 = nround(cl.SideCCriticalTemp2)
                v_SideDCriticalTemp2 = nround(cl.SideDCriticalTemp2)
                v_COMPFAILURE = cl.COMPFAILURE
                v_Mb1_Reqd_1 = cl.Mb1_Reqd_1
                v_Mb2_Reqd_1 = cl.Mb2_Reqd_1
                v_Mb1_Reqd_2 = cl.Mb1_Reqd_2
                v_Mb2_Reqd_2 = cl.Mb2_Reqd_2
            Catch ex As Exception
                ' Throws the caught exception again without clearing any engine state.
                Throw ex

            End Try
        End Sub

        ''' <summary>
        ''' Resets the internal properties of the DLL to their default values.
        ''' </summary>
        ''' <remarks>This function can be called repeatedly when the user wishes to change the Fracof analysis module. A call to 'Clear' function also clears the time steps and temperatures read from the UDF file, so stale data is not reused.
        ''' </remarks>

        Sub Clear()

            ' Slab, deck, mesh and load inputs go back to 0, and the concrete and deck types go
            ' back to their 0 members, NW and Trapezoidal.
            v_span1 = 0
            v_slab_depth = 0
            v_span2 = 0
            v_conc_type = CONCRETE_TYPE_ENUM.NW
            v_fck = 0
            v_conc_lambda = 0
            v_deck_type = DECK_TYPE_ENUM.Trapezoidal
            v_deck_depth = 0
            v_deck_trug = 0
            v_deck_top = 0
            v_deck_bot = 0
            v_deck_stiff_height = 0
            v_mesh_axis = 0
            v_mesh_area_max = 0
            v_mesh_area_min = 0
            v_mesh_strength = 0
            v_slab_weight = 0
            v_lead_var_act = 0
            v_lead_var_fac = 0
            v_cold_perm = 0
            v_othr_var_act = 0
            v_othr_var_fac = 0



            ' Compartment, fire-load and per-beam section inputs go back to 0.
            v_Lc = 0
            v_Bc = 0
            v_Hc = 0
            v_HW = 0
            v_Lw = 0
            v_window_percent = 0
            v_qf = 0
            v_Bfac = 0
            v_combustion_factor = 0
            v_numbeam = 0
            v_UnprotectedSectionWidth = 0
            v_UnprotectedTopWidth = 0
            v_UnprotectedBotWidth = 0
            v_SideASectionWidth = 0
            v_SideBSectionWidth = 0
            v_SideCSectionWidth = 0
            v_SideDSectionWidth = 0
            v_UnprotectedWebThickness = 0
            v_SideAWebThickness = 0
            v_SideBWebThickness = 0
            v_SideCWebThickness = 0
            v_SideDWebThickness = 0
            v_UnprotectedFlangeThickness = 0
            v_UnprotectedTopFlangeThickness = 0
            v_UnprotectedBotFlangeThickness = 0
            v_SideAFlangeThickness = 0
            v_SideBFlangeThickness = 0
            v_SideCFlangeThickness = 0
            v_SideDFlangeThickness = 0
            v_UnprotectedSectionDepth = 0
            v_UnprotectedTopDepth = 0
            v_UnprotectedBotDepth = 0
            v_UnprotectedCellDiameter = 0
            v_SideASectionDepth = 0
            v_SideBSectionDepth = 0
            v_SideCSectionDepth = 0
            v_SideDSectionDepth = 0

            v_Unprotected_fy = 0
            v_SideA_fy = 0
            v_SideB_fy = 0
            v_SideC_fy = 0
            v_SideD_fy = 0

            v_ush_con = 0
            v_SideAsh_con = 0
            v_SideBsh_con = 0
            v_SideCsh_con = 0
            v_SideDsh_con = 0

            ' With all side flags off, an analysis run right after Clear treats every side as
            ' non-composite and sends 0 shear connection for A to D.
            v_SideAEdgeFlag = False
            v_SideBEdgeFlag = False
            v_SideCEdgeFlag = False
            v_SideDEdgeFlag = False


            v_SideACompoFlag = False
            v_SideBCompoFlag = False
            v_SideCCompoFlag = False
            v_SideDCompoFlag = False


            ' Slow is member 0.
            v_growth_rate = GROWTH_RATES_ENUM.Slow

            ' Drops any UDF series the engine holds, so a later AnalyseUDF starts from a freshly
            ' read file.
            cl.UDFD_Count = 0
            Erase cl.UDFD_Time_Step
            Erase cl.UDFD_Theta

            ' Scalar results and both counts go back to 0, so count-based reads see no time steps.
            v_extra = 0
            v_factored_hot = 0
            v_ufmax = 0
            v_SideALoadRatio = 0
            v_SideBLoadRatio = 0
            v_SideCLoadRatio = 0
            v_SideDLoadRatio = 0
            v_SideACriticalTemp = 0
            v_SideBCriticalTemp = 0
            v_SideCCriticalTemp = 0
            v_SideDCriticalTemp = 0
            v_SideALoadRatio2 = 0
            v_SideBLoadRatio2 = 0
            v_SideCLoadRatio2 = 0
            v_SideDLoadRatio2 = 0
            v_SideACriticalTemp2 = 0
            v_SideBCriticalTemp2 = 0
            v_SideCCriticalTemp2 = 0
            v_SideDCriticalTemp2 = 0
            v_count = 0
            v_count2 = 0
            v_Mb1_Reqd_1 = 0
            v_Mb2_Reqd_1 = 0

            ' The second orientation's moments and the compression failure flag are reset too.
            v_Mb1_Reqd_2 = 0
            v_Mb2_Reqd_2 = 0
            v_COMPFAILURE = False

            ' Releases the result arrays; the indexed output properties then raise until the next
            ' analysis fills them again.
            EraseOutputArrays()  'Earlier output arrays from the last run is cleared.

        End Sub

        ''' <summary>
        ''' Sets every first-set and second-set result array to Nothing; only Clear calls this.
        ''' </summary>
        Private Sub EraseOutputArrays()
            Erase v_TimeIntervals

            Erase v_beam_temps
            Erase v_upfl_temps
            Erase v_upw_temps
            Erase v_low_temps
            Erase v_lofl_temps
            Erase v_mesh_temps
            Erase v_slabtop_temps
            Erase v_slabbot_temps


            Erase v_beam_hot_capacities
            Erase v_cgb_ws
            Erase v_slab_yields
            Erase v_enhancements

            Erase v_slabcaps
            Erase v_total_plate_capacities
            Erase v_ufs
            Erase v_fire_temps
            Erase v_TimeIntervals2

            Erase v_beam_temps2
            Erase v_upfl_temps2
            Erase v_upw_temps2
            Erase v_low_temps2
            Erase v_lofl_temps2
            Erase v_mesh_temps2
            Erase v_slabtop_temps2
            Erase v_slabbot_temps2


            Erase v_beam_hot_capacities2
            Erase v_cgb_ws2
            Erase v_slab_yields2
            Erase v_enhancements2

            Erase v_slabcaps2
            Erase v_total_plate_capacities2
            Erase v_ufs2
            Erase v_fire_temps2
        End Sub

        ''' <summary>
        ''' Parses the first two numbers of a data line. Tabs and commas become spaces, the line is
        ''' trimmed, runs of spaces collapse to one and the text is split. It returns 1 for an empty
        ''' result, 2 for fewer than two tokens or a non-numeric first or second token, and
        ''' otherwise 0 with both numbers set; extra tokens are ignored. For example, "60,200" → "60
        ''' 200" → 60 and 200 with result 0, "abc" → 2, and "60 200 5" → 0 with the 5 dropped.
        ''' </summary>
        Private Function GetNumbers(ByVal Line As String, ByRef Number1 As Double, ByRef Number2 As Double) As Integer
            ' returns 1 if Blank
            ' returns 2 if cound not find two numebrs
            Dim RetVal As Integer = 0
            ' Both outputs are reset first, so a rejected line leaves them at 0.
            Number1 = 0
            Number2 = 0
            Line = Replace(Line, vbTab, " ")
            Line = Replace(Line, ",", " ")
            Line = Trim(Line)
            ' True while the previous character was not a space. A space is appended only then, so
            ' a run of spaces collapses to one.
            Dim SpcPrsnt As Boolean = False
            Dim p As String = ""
            For i As Int64 = 1 To Line.Length
                ' Mid is 1-based, matching the loop's range of 1 to Length.
                Dim c As String = Mid(Line, i, 1)
                If c = " " Then
                    If SpcPrsnt Then
                        p = p & " "
                        SpcPrsnt = False
                    End If

                Else
                    p = p & c
                    SpcPrsnt = True
                End If
            Next
            ' Nothing is left after trimming: the line was blank or held only tabs, commas and
            ' spaces.
            If p = "" Then
                RetVal = 1
                Return RetVal
            End If

            Dim SubStr() As String
            SubStr = Split(p, " ")
            ' A single token such as "60" is rejected.
            If SubStr.Length < 2 Then
                RetVal = 2
                Return RetVal
            ElseIf Not IsNumeric(SubStr(0)) Or Not IsNumeric(SubStr(1)) Then
                ' A non-numeric first or second token gives result 2, and both numbers stay 0.
                RetVal = 2
            Else
                ' Reached only after IsNumeric has accepted both tokens; any tokens beyond the
                ' second are ignored.
                Number1 = CDbl(SubStr(0))
                Number2 = CDbl(SubStr(1))

            End If
            Return RetVal
        End Function

#End Region
    End Class
End Namespace
