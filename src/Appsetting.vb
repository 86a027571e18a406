''' <summary>
''' Holds application-wide settings, mostly as four-entry arrays whose position 0 to 3 follows the
''' order of DATATYPE_CONST: ADJUST, FUEL, IGNITION, IGNITION ADJUST. Reading the same slot from
''' each array gives one type's titles, file extension, bank numbers, step menus, colours, icon and
''' cell format, so adding or reordering a type means changing every array together. The accel pump
''' has its own scalar entries outside this indexing. igtocolor turns a value into a colour by
''' placing it between the COLOR_MIN and COLOR_MAX that ModelSetting holds for the type, then
''' running the resulting hue through an HSV-to-RGB conversion.
''' </summary>
Module Appsetting

    ''アプリケーション用定数''

    Public Const DATAFILENAME As String = "Enigma"
    Public Const DATAFILEVER As String = "2.0"

    ''' <summary>
    ''' This order fixes the meaning of index 0 to 3 in every per-type array below.
    ''' </summary>
    Public DATATYPE_CONST() As Object = {"ADJUST", "FUEL", "IGNITION", "IGNITION ADJUST"}
    Public Const DATATYPE_ACCELPUMP As String = "ACCELPUMP"

    ''' <summary>
    ''' Uses the same resource strings as ENIGMAMENU_TITLE, slot for slot.
    ''' </summary>
    Public MAP_NAME() As Object = {My.Resources.adjDataTitle, _
                                   My.Resources.fullDataTitle, _
                                   My.Resources.ignitionDataTitle, _
                                   My.Resources.ignitionAdjustDataTitle}

    ''' <summary>
    ''' File extensions in type order, so index 1 (FUEL) pairs with ".egf".
    ''' </summary>
    Public MAP_EXT() As Object = {".egm", _
                                  ".egf", _
                                  ".egi", _
                                  ".ega"}

    Public PUMP_NAME As Object = My.Resources.accelpumpform_title
    Public PUMP_EXT As Object = ".egp"

    Public MAPFORM_TITLE() As Object = {My.Resources.adjmapform_title, _
                                 My.Resources.fullmapform_title, _
                                 My.Resources.ignitionmapform_title, _
                                 My.Resources.ignitionadjustmapform_title}

    Public GRAPHFORM_TITLE() As Object = {My.Resources.adjgraphform_title, _
                                           My.Resources.fullgraphform_title, _
                                           My.Resources.ignitiongraphform_title, _
                                           My.Resources.ignitionadjustgraphform_title}

    Public ENIGMAMENU_TITLE() As Object = {My.Resources.adjDataTitle, _
                                           My.Resources.fullDataTitle, _
                                           My.Resources.ignitionDataTitle, _
                                           My.Resources.ignitionAdjustDataTitle}

    Public GRAPH_TITLE() As Object = {My.Resources.graph_adjust_title, _
                                       My.Resources.graph_full_title, _
                                       My.Resources.graph_ignition_title, _
                                       My.Resources.graph_ignition_adjust_title}

    ''' <summary>
    ''' The first two slots both point at the accel pump title, and the last two at dwell time
    ''' titles.
    ''' </summary>
    Public SUBFORM_TITLE() As Object = {My.Resources.accelpumpform_title, _
                                          My.Resources.accelpumpform_title, _
                                          My.Resources.dwelltimeform_title, _
                                             My.Resources.dwelltimeadjustform_title}

    Public SUBFORM_GRAPH() As Object = {My.Resources.accelpump_graph1, _
                                          My.Resources.accelpump_graph2, _
                                          My.Resources.dwelltime_graph, _
                                          My.Resources.dwelltimeadjust_graph}

    Public SUBFORM_GRAPH_X() As Object = {My.Resources.accelpump_graph1_x, _
                                          My.Resources.accelpump_graph2_x, _
                                          My.Resources.dwelltime_graph_x, _
                                          My.Resources.dwelltimeadjust_graph_x}

    Public SUBFORM_GRAPH_Y() As Object = {My.Resources.accelpump_graph1_y, _
                                          My.Resources.accelpump_graph2_y, _
                                          My.Resources.dwelltime_graph_y, _
                                          My.Resources.dwelltimeadjust_graph_y}

    ''' <summary>
    ''' True only at the two ignition slots, which are also the only types whose SUB step menus are
    ''' more than a single "0".
    ''' </summary>
    Public SUBFORM_FLAG() As Boolean = {False, False, True, True}

    ''' <summary>
    ''' Per-type starting values, in the same index order as DATATYPE_CONST, so FUEL starts at 10000
    ''' and IGNITION at 10.
    ''' </summary>
    Public INIT_DATA() As Decimal = {0, 10000, 10, 0}
    Public INIT_SUBDATA() As Decimal = {0, 0, 3.8, 0}

    Public MAP_BANK() As Integer = {1, 2, 10, 3}
    ''' <summary>
    ''' Differs from MAP_BANK only at the IGNITION slot, 12 instead of 10.
    ''' </summary>
    Public MAP_BANK_DEBUG() As Integer = {1, 2, 12, 3}
    Public MAP_POINTADJUST() As Integer = {2, 2, 10, 10}
    ''' <summary>
    ''' True for ADJUST and IGNITION ADJUST, the two adjust types.
    ''' </summary>
    Public MAP_SIGNFLAG() As Boolean = {True, False, False, True}
    Public PUMP_BANK As Integer = 4
    ''' <summary>
    ''' Paired with SPDRESOLUTION by index: 64 columns at 250 and 32 columns at 500 both span 16000,
    ''' so every type covers the same total range.
    ''' </summary>
    Public SPDCOLUM() As Integer = {64, 32, 32, 32}
    Public SPDRESOLUTION() As Integer = {250, 500, 500, 500}

    Public ZOOM_MAX() As Integer = {2, 1, 1, 1}

    Public INCREASEMENU_TEXT() As Object = {My.Resources.menu_increase, _
                                            My.Resources.menu_increase, _
                                            My.Resources.menu_advance, _
                                            My.Resources.menu_advance}

    Public DECREASEMENU_TEXT() As Object = {My.Resources.menu_decrease, _
                                            My.Resources.menu_decrease, _
                                            My.Resources.menu_retard, _
                                            My.Resources.menu_retard}

    ''' <summary>
    ''' Step labels carry their own sign, and each list runs from the largest step to the smallest.
    ''' </summary>
    Public increaseMenu_adj() As String = {"+2000", "+1000", "+500", "+200", "+100", _
                                      "+50", "+20", "+10", "+5", "+1"}

    Public increaseMenu_full() As String = {"+20000", "+10000", "+5000", "+2000", "+1000", _
                                      "+500", "+200", "+100", "+50", "+20", "+10", "+5", "+1"}

    Public increaseMenu_ign() As String = {"+20", "+10", "+5", _
                                      "+2", "+1", "+0.5", "+0.2", "+0.1"}

    Public increaseMenu_aign() As String = {"+10", "+5", _
                                      "+2", "+1", "+0.5", "+0.2", "+0.1"}

    Public decreaseMenu_adj() As String = {"-2000", "-1000", "-500", "-200", "-100", _
                                      "-50", "-20", "-10", "-5", "-1"}

    Public decreaseMenu_full() As String = {"-20000", "-10000", "-5000", "-2000", "-1000", _
                                      "-500", "-200", "-100", "-50", "-20", "-10", "-5", "-1"}

    Public decreaseMenu_ign() As String = {"-20", "-10", "-5", _
                                      "-2", "-1", "-0.5", "-0.2", "-0.1"}

    Public decreaseMenu_aign() As String = {"-10", "-5", _
                                      "-2", "-1", "-0.5", "-0.2", "-0.1"}

    ''' <summary>
    ''' Holds the per-type step lists in DATATYPE_CONST order, so index 2 yields increaseMenu_ign; a
    ''' new step must be added to both the increase and decrease lists of that type.
    ''' </summary>
    Public INCREASEMENU_VALUE() As Object = {increaseMenu_adj, increaseMenu_full, increaseMenu_ign, increaseMenu_aign}
    Public DECREASEMENU_VALUE() As Object = {decreaseMenu_adj, decreaseMenu_full, decreaseMenu_ign, decreaseMenu_aign}

    Public magnificationsMenu() As String = {"x2.0", "x1.5", "x1.25", "x1.2", _
                                             "x1.1", "x0.9", "x0.8", "x0.75", "x0.5"}

    Public SUB_INCREASEMENU_TEXT() As Object = {My.Resources.menu_increase, _
                                            My.Resources.menu_increase, _
                                            My.Resources.menu_long, _
                                            My.Resources.menu_expand}

    Public SUB_DECREASEMENU_TEXT() As Object = {My.Resources.menu_decrease, _
                                            My.Resources.menu_decrease, _
                                            My.Resources.menu_short, _
                                            My.Resources.menu_reduce}

    ''' <summary>
    ''' A single "0" entry keeps these slots present, so the SUB arrays line up by index with the
    ''' other per-type arrays.
    ''' </summary>
    Public SUB_increaseMenu_adj() As String = {"0"}
    Public SUB_increaseMenu_full() As String = {"0"}
    Public SUB_increaseMenu_ign() As String = {"+1", "+0.5", "+0.2", "+0.1"}

    Public SUB_increaseMenu_aign() As String = {"+10", "+5", _
                                      "+2", "+1", "+0.5", "+0.2", "+0.1"}

    Public SUB_decreaseMenu_adj() As String = {"0"}
    Public SUB_decreaseMenu_full() As String = {"0"}
    Public SUB_decreaseMenu_ign() As String = {"-1", "-0.5", "-0.2", "-0.1"}

    Public SUB_decreaseMenu_aign() As String = {"-10", "-5", _
                                      "-2", "-1", "-0.5", "-0.2", "-0.1"}

    Public SUB_INCREASEMENU_VALUE() As Object = {SUB_increaseMenu_adj, SUB_increaseMenu_full, SUB_increaseMenu_ign, SUB_increaseMenu_aign}
    Public SUB_DECREASEMENU_VALUE() As Object = {SUB_decreaseMenu_adj, SUB_decreaseMenu_full, SUB_decreaseMenu_ign, SUB_decreaseMenu_aign}

    ''' <summary>
    ''' One colour per type in DATATYPE_CONST order.
    ''' </summary>
    Public ToolStrpColor() As Color = {Color.FromArgb(&H0, &HAD, &HFF), _
                                       Color.FromArgb(&H5, &H0, &HFF), _
                                       Color.FromArgb(&HFF, &H0, &H9), _
                                       Color.FromArgb(&HFF, &H0, 119)}

    Public FormIcon() As Object = {My.Resources.injection_sub, _
                                   My.Resources.injection_full, _
                                   My.Resources.ignition_pro, _
                                   My.Resources.ignition_regurer}

    Public HeaderColor() As Color = {Color.PaleGoldenrod, _
                                     Color.PaleGoldenrod, _
                                     Color.PaleGoldenrod, _
                                     Color.PaleGoldenrod}

    Public RunHeaderColor() As Color = {Color.LightGray, _
                                        Color.LightGray, _
                                        Color.LightGray, _
                                        Color.LightGray}

    Public SelectedCellColor() As Color = {Color.Empty, _
                                        Color.Empty, _
                                        Color.Empty, _
                                        Color.Empty}

    Public RunCellColor() As Color = {Color.White, _
                                      Color.White, _
                                      Color.White, _
                                      Color.White}

    Public RunCellColorSub() As Color = {Color.LightGray, _
                                         Color.LightGray, _
                                         Color.LightGray, _
                                         Color.LightGray}

    ''' <summary>
    ''' .NET custom numeric formats: "####0.#" shows at most one decimal, so 12.34 gives "12.3" and
    ''' 5 gives "5", while "#0.0" always shows one, so 5 gives "5.0".
    ''' </summary>
    Public cellFormat() As String = {"####0.#", _
                                     "#####0.#", _
                                     "#0.0", _
                                     "#0.0"}

    Public tableSelectColor As Color = Color.White
    ''' <summary>
    ''' Maps num linearly onto a hue from 240 at MIN down to 0 at MAX. With saturation 255 this
    ''' gives pure blue at MIN and pure red at MAX, and saturation 0 gives white. MAX must differ
    ''' from MIN, because their difference is the divisor.
    ''' </summary>
    Public Function igtocolor(ByVal num As Decimal, ByVal saturation As Integer, ByVal datatype As Integer) As Color
        Dim s As Single, v As Single
        Dim i As Integer
        Dim f As Single
        Dim p, q, t As Integer
        Dim MIN As Integer
        Dim MAX As Integer
        MIN = ModelSetting.COLOR_MIN(datatype)
        MAX = ModelSetting.COLOR_MAX(datatype)


        ' v is passed as the alpha argument of FromArgb, so colours are always opaque, while l is
        ' the brightness every channel is scaled from.
        v = 255
        Dim l As Single = 255


        ' Math.Abs folds values below MIN back into the range. For MIN 0, MAX 40 and num 10, f =
        ' 240 - 0.25*240 = 180.
        f = 240 - ((Math.Abs((num - MIN)) / (MAX - MIN)) * 240)
        ' i is the 60-degree hue sector, so f = 180 gives sector 3. At exactly MIN, f = 240 gives
        ' sector 4. A value above MAX makes f negative, and VB Mod keeps that sign, so i falls to
        ' Case Else.
        i = Microsoft.VisualBasic.Int(Microsoft.VisualBasic.Int(Math.Floor(f / 60)) Mod 6)
        ' s is the position inside the sector, from 0 to just under 1. It is 0 whenever f is a
        ' multiple of 60.
        s = (f / 60) - (Math.Floor(f / 60))
        ' p is the lowest channel. At saturation 102, p = round(255 * 0.6) = 153, so no channel
        ' drops below 153 and the tint stays pale.
        p = Microsoft.VisualBasic.Int(Math.Round(l * (1 - (saturation / 255.0F))))
        q = Microsoft.VisualBasic.Int(Math.Round(l * (1 - ((saturation / 255.0F) * s))))
        t = Microsoft.VisualBasic.Int(Math.Round(l * (1 - ((saturation / 255.0F) * (1 - s)))))

        ' Each sector assigns l, p, q and t to red, green and blue in the standard HSV order. For
        ' sector 4 at saturation 255 with s = 0, t and p are 0, which gives (0, 0, 255).
        Select Case i
            Case 0
                Return Color.FromArgb(v, l, t, p)
            Case 1
                Return Color.FromArgb(v, q, l, p)
            Case 2
                Return Color.FromArgb(v, p, l, t)
            Case 3
                Return Color.FromArgb(v, p, q, l)
            Case 4
                Return Color.FromArgb(v, t, p, l)
            Case 5
                Return Color.FromArgb(v, l, p, q)
            ' Uses the same channel order as case 0, so values beyond MAX still come out in the
            ' red-to-orange range.
            Case Else
                Return Color.FromArgb(v, l, t, p)
        End Select
    End Function

    ''' <summary>
    ''' Saturation levels on the 0 to 255 scale igtocolor expects. 255 gives full colour, while 102
    ''' and 76 give progressively paler tints.
    ''' </summary>
    Public tableColor_saturation As Integer = 102
    Public graphColor_saturation As Integer = 102
    Public statusColor_saturation As Integer = 255
    Public nowColor_saturation As Integer = 76

End Module
