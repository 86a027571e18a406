''' <summary>
''' Holds the model-specific settings that other code reads: feature flags and version thresholds,
''' per-table value and colour ranges, graph axis limits, TPS clamp bands, thermistor constants, a
''' default dwell table and idle bounds. The arrays are Public fields rather than constants, so
''' other code can overwrite their elements at run time.
''' </summary>
Module ModelSetting
#Region "Enigma固有"
    Public Const DEMO As Boolean = False
    Public Const MODE As Boolean = False                 'false:default TRUE:SED8J
    Public Const ENIGMA_NAME As String = "ENIGMA Fire+V"
    Public Const DATAMODEL As String = "CYGNUS_SED8J"
    Public Const CONNECTSTRING As String = "Yv06"
    Public Const USE_DIGITAL_IN As String = "none"         'normal:normal, SED8J=cygnus, W12E5=193E5, W12E13=193E13
    Public Const RPM_WARNING As Integer = 0
    Public Const HAS_TEMP_ALL As Boolean = True        '水温、油温、インマニ温度等温度関連機能があるか   false=無,true=有
    Public Const IGNORE_VERSION As Integer = 310         ' BinVerがこの数以上のときに機能有の処理とする。
    Public Const HAS_TEMP_VERSION As Integer = 200
    Public Const HAS_REPLACER_ALL As Boolean = False    'true    通常グラフに代わる機能があるか false=無,true=有　＊ＴールT
    Public Const HAS_REPLACER_VERSION As Integer = 999   '代わる機能のbinver
    '初期値限界値↓
    Public VALUE_MIN As Decimal() = {-7500D, 0D, 0D, -20D}             'ローカル　要素数は0からTAB_MAX-2　　テーブル数は
    Public COLOR_MIN As Decimal() = {-7500D, 0D, 0D, -20D}             'ローカル　　　　　　　　　　　　　　　　TabMax_DITAILE-1
    Public VALUE_MAX As Decimal() = {4000D, 24000D, 65D, 20D}
    Public COLOR_MAX As Decimal() = {4000D, 24000D, 60D, 20D}
    ' グラフメニューで縦軸が可変のグラフはシングル表示の時最大最小を決めておく
    Public SUBFORM_Y_MAX As Decimal() = {3276.7D, 3276.7D, 20D, 10D}
    ''' <summary>
    ''' SUBFORM_Y_MIN pairs with SUBFORM_Y_MAX by index, one min/max per graph.
    ''' </summary>
    Public SUBFORM_Y_MIN As Decimal() = {-3276.8D, -3276.8D, 0D, -10D}
#End Region
#Region "excel"
    Public Const SUBFULLRPM As Integer = 9000
    Public Const SUBFULLRPMHIS As Integer = 100
    Public Const REVLIMITHIS As Integer = 10
    Public Const SUBFULLOLD_VERSION As String = "20140119"
    Public Const SUBFULLRPM_OLD As Integer = 9300
#End Region

#Region "Adcリニアライザー"
    ''' <summary>
    ''' Both defaults use the 0 to 4095 ADC scale. 568 lies inside the low band (0 to 1535) and 3292
    ''' inside the high band (2560 to 4000).
    ''' </summary>
    Public Const INIT_TPS_LOW As Integer = 568
    Public Const INIT_TPS_HIGH As Integer = 3292

#End Region
#Region "温度計算"
    'TPS
    ' 5V=4095
    ' センサの電圧を計算前に制限する区分
    Public Const TPS_LOW_UNDER As Integer = 0
    ''' <summary>
    ''' The low and high bands do not overlap. A reading between 1535 and 2560 falls in neither
    ''' band.
    ''' </summary>
    Public Const TPS_LOW_UPPER As Integer = 1535
    Public Const TPS_HI_UNDER As Integer = 2560
    Public Const TPS_HI_UPPER As Integer = 4000
    ' サーミスタ用　基本値 R25=サーミスタ25°c時の抵抗値　B=材質定数  T0セ氏ゼロを絶対温度へ変換するための加算値 RS=直流３V(3V)の場合の抵抗値
    ' R25=2.2k  B=3470 RS=1K

    Public Const R25 As Single = 2173       '2173から0.216を変更
    ''' <summary>
    ''' The values in use are R25 2173, B 3428 and RS 800. These, not the figures in the note above,
    ''' are what any calculation receives.
    ''' </summary>
    Public Const B As Single = 3428
    Public Const T0 As Single = 273.15
    Public Const RS As Single = 800
    Public Const Vmax As Single = 4092
    ''' <summary>
    ''' This is a second series resistance, kept apart from RS (1000 against 800).
    ''' </summary>
    Public Const RS_engineStop As Single = 1000

#End Region


    'baseヘッダーから読み取り
    Public Const TEMPERATURE_TYPE As String = "Oil"

    'バージョンが上がると変更になる項目書き直し時注意！
    Public DWELL_INIT As Decimal() = {6.8D, 6.8D, 6.8D, 6.7D, _
     6.4D, 5.8D, 5.4D, 4.7D, _
     4.2D, 3.8D, 3.7D, 3.6D, _
     3.4D, 3.2D, 3.1D, 3D, _
     3.2D, 3.1D, 3D, 2.9D, _
     2.8D, 2.6D, 2.5D, 2.4D, _
     2.3D, 2.2D, 2.1D, 2D, _
     1.9D, 1.8D, 1.7D, 1.6D} '0=RPM10

    ''' <summary>
    ''' The idle window runs from -100 to 100, so it spans zero on both sides.
    ''' </summary>
    Public Const IDLE_LOW = -100 '旧バージョンのままだとだとアイドル=0が少しNAに入ってしまう。
    Public Const IDLE_HI = 100
    Public Const IDLE_SYNC As Boolean = False 'IDLE OPEN CLOSE 同期


End Module
